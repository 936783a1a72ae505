' Builds a printable sheet of up to six maths problems from data held on Form35 and shows it,
' scaled down, in PictureBox1. On load the form copies Form35's position, problem, answer and type
' arrays and picks a bold or regular font set. For each slot it draws a number, sub-item labels
' and marked-up text through gyou2 onto the 1300×1935 bitmap img, pasting any lattice or staircase
' figure from Zukei1/Zukei2 first. gyou2, and its twin gyou23 that targets img3, reads a string
' one character at a time and turns marker characters into roots, fractions, superscripts, tall
' brackets and arcs, wrapping lines by a width budget. Button1 prints img inside the page margins,
' and clicking the picture copies the shown image to the clipboard.
Imports System.Drawing.Drawing2D

Public Class Form37

    Dim memoryImage As Bitmap                   ' 表示用画像
    ''' <summary>
    ''' Display-size copy of the sheet. Form37_Load shrinks img into it through gc and assigns it to
    ''' PictureBox1, so the clipboard copy comes from this bitmap.
    ''' </summary>
    Public canvas As New Bitmap(610, 908)
    Public gc As Graphics = Graphics.FromImage(canvas)
    ''' <summary>
    ''' Full-resolution working sheet. gyou2, gkakko and the load routine draw on it through g, and
    ''' pd_PrintPage prints from it rather than from canvas.
    ''' </summary>
    Dim img As New Bitmap(1300, 1935)
    Dim g As Graphics = Graphics.FromImage(img)
    Dim img2 As New Bitmap(600, 600)
    Dim g2 As Graphics = Graphics.FromImage(img2)
    ''' <summary>
    ''' Target of kakko and gyou23 through the field g3. Those methods declare locals with the same
    ''' names, so they reach this bitmap only through Me.g3 or the unshadowed g3.
    ''' </summary>
    Dim img3 As New Bitmap(300, 600)
    Dim g3 As Graphics = Graphics.FromImage(img3)
    Dim img4 As New Bitmap(600, 600)
    Dim g4 As Graphics = Graphics.FromImage(img4)
    ''' <summary>
    ''' Scratch bitmap for figures. Zukei1 and Zukei2 clear it to white and redraw it on each call,
    ''' and the load routine then pastes it onto img.
    ''' </summary>
    Dim pic As New Bitmap(600, 600)
    Dim pg As Graphics = Graphics.FromImage(pic)
    Dim fntcm As New Font("Times New Roman", 23)
    Dim fnts As New Font("ＭＳ Ｐ明朝", 16)      'フォント作成
    Dim fnt As New Font("ＭＳ 明朝", 20)        'フォント作成
    Dim fntn As New Font("ＭＳ 明朝", 20, FontStyle.Italic)        'フォント作成
    Dim fnti As New Font("ＭＳ 明朝", 20, FontStyle.Italic)        'フォント作成
    Dim fntc As New Font("Times New Roman", 26)  'フォント作成
    Dim fntcc As New Font("Times New Roman", 22, FontStyle.Italic)  'フォント作成
    Dim fntccb As New Font("Times New Roman", 22, FontStyle.Bold Or FontStyle.Italic)        'フォント作成
    Dim fntg As New Font("ＭＳ 明朝", 16)        'フォント作成
    Dim fntgi As New Font("ＭＳ 明朝", 16, FontStyle.Italic)        'フォント作成
    Dim fntge As New Font("Times New Roman", 16, FontStyle.Italic)  'フォント作成
    Dim fntb As New Font("ＭＳ 明朝", 20, FontStyle.Bold)        'フォント作成
    Dim fnttb As New Font("ＭＳ Ｐゴシック", 12, FontStyle.Bold)        'フォント作成
    Dim fnt1 As New Font("ＭＳ Ｐゴシック", 20)        'フォント作成
    Dim fntt As New Font("ＭＳ Ｐゴシック", 12)        'フォント作成
    Dim fnte As New Font("Times New Roman", 32, FontStyle.Italic)        'フォント作成

    Dim pen1b As New Pen(Color.Black, 1)               'ペン作成
    Dim pen2b As New Pen(Color.Black, 2)               'ペン作成
    Dim pen3b As New Pen(Color.Black, 3)               'ペン作成
    Dim pen4b As New Pen(Color.Black, 4)               'ペン作成
    Dim hpen As New Pen(Color.Black, 1)                'ペン作成
    Dim npen As New Pen(Color.Black, 1)                'ペン作成
    Dim pen1r As New Pen(Color.Red, 1)                 'ペン作成

    Dim rnd As New Random                       '数値用変数
    ''' <summary>
    ''' moniti holds y offsets within a slot, indexed by slot plus 0, 10, 20 or 30 for problem rows
    ''' and plus 40, 50 or 60 for answer rows. monkotas and mondai hold the answer and problem
    ''' strings under the same indices. All are filled from Form35 in Form37_Load.
    ''' </summary>
    Public moniti(100) As Integer                      'MDIで使用する変数
    Public monkotas(100) As String                     'MDIで使用する変数
    Public mondai(121) As String                     'MDIで使用する変数
    Public monnum As Integer                    'MDIで使用する変数

    ''' <summary>
    ''' Chosen in Form37_Load: fonttype1 for normal text, fonttype2 for small digits and fonttype3
    ''' for italic variables. gyou2 and gyou23 pass them to DrawString, so those methods must run
    ''' only after Load has set them.
    ''' </summary>
    Dim fonttype1 As Font
    Dim fonttype2 As Font
    Dim fonttype3 As Font

    ''' <summary>
    ''' Counts bytes under Shift_JIS. Callers compare this with the character count to tell a
    ''' one-byte (half-width) character from a two-byte (full-width) one.
    ''' </summary>
    Shared Function LenB(ByVal stTarget As String) As Integer
        Return System.Text.Encoding.GetEncoding("Shift_JIS").GetByteCount(stTarget)
    End Function

    ''' <summary>
    ''' Returns the last iLength characters, or the whole string when it is shorter. A negative
    ''' iLength makes Substring throw.
    ''' </summary>
    Shared Function sRight(ByVal stTarget As String, ByVal iLength As Integer) As String
        If iLength <= stTarget.Length Then
            Return stTarget.Substring(stTarget.Length - iLength)
        Else
            Return stTarget
        End If
    End Function

    ''' <summary>
    ''' Returns the first iLength characters, or the whole string when it is shorter. A negative
    ''' iLength makes Substring throw.
    ''' </summary>
    Shared Function sLeft(ByVal stTarget As String, ByVal iLength As Integer) As String
        If iLength <= stTarget.Length Then
            Return stTarget.Substring(0, iLength)
        Else
            Return stTarget
        End If
    End Function

    ''' <summary>
    ''' Prints one page. The print dialog and the page-setup dialog share one PrintDocument, and
    ''' cancelling either one ends the method without printing.
    ''' </summary>
    Private Sub Button1_Click(sender As System.Object, e As System.EventArgs) Handles Button1.Click

        ' PrintDocumentオブジェクトの作成 
        Dim pd As New Printing.PrintDocument
        ' イベントハンドラの指定 
        AddHandler pd.PrintPage, AddressOf pd_PrintPage
        ' PrintDialogを表示して、ユーザーが印刷キャンセルしたら中止 
        Dim prdlg As New PrintDialog
        prdlg.Document = pd
        ' PageSetupDialogを表示して、ユーザーがページ設定をキャンセルしたら中止 
        Dim psdlg As New PageSetupDialog
        psdlg.Document = pd
        '余白を設定する
        psdlg.PageSettings.Margins.Top = 150
        psdlg.PageSettings.Margins.Bottom = 150
        psdlg.PageSettings.Margins.Right = 150
        psdlg.PageSettings.Margins.Left = 150
        If prdlg.ShowDialog() = DialogResult.OK Then
            If psdlg.ShowDialog() = DialogResult.OK Then
                'PrintDocumentを印刷 
                pd.Print()
            Else
                Exit Sub
            End If
        Else
            Exit Sub
        End If

    End Sub

    ''' <summary>
    ''' Stretches the whole of img into the margin rectangle. The image is not fitted to its aspect
    ''' ratio, so the page shape decides any distortion.
    ''' </summary>
    Private Sub pd_PrintPage(ByVal sender As Object, ByVal e As Printing.PrintPageEventArgs)

        Dim rect As Rectangle = e.MarginBounds
        e.Graphics.DrawImage(img, rect)

        ' Every call produces exactly one page.
        e.HasMorePages = False

    End Sub
    ''' <summary>
    ''' Draws a "{" into a 30×60 scratch bitmap, then stretches it to 30 wide and bai high on the
    ''' field bitmap img3. The -10/-13 offsets place the glyph's top-left relative to (xx, yy).
    ''' </summary>
    Public Sub kakko(xx As Integer, yy As Integer, bai As Integer)
        Dim img3 As New Bitmap(30, 60)
        Dim g3 As Graphics = Graphics.FromImage(img3)
        g3.FillRectangle(Brushes.White, 0, 0, 30, 60)
        g3.DrawString("{", fntc, Brushes.Black, 0, 0)
        ' Me.g3 is the field's Graphics. The unqualified g3 in this method is the local scratch
        ' surface, which is disposed below.
        Me.g3.DrawImage(img3, xx - 10, yy - 13, 30, bai)
        g3.Dispose()
        img3.Dispose()
    End Sub
    ''' <summary>
    ''' Same as kakko, but pastes the stretched brace onto the main sheet img through g.
    ''' </summary>
    Public Sub gkakko(xx As Integer, yy As Integer, bai As Integer)
        Dim img3 As New Bitmap(30, 60)
        Dim g3 As Graphics = Graphics.FromImage(img3)
        g3.FillRectangle(Brushes.White, 0, 0, 30, 60)
        g3.DrawString("{", fntc, Brushes.Black, 0, 0)
        g.DrawImage(img3, xx - 10, yy - 13, 30, bai)
        g3.Dispose()
        img3.Dispose()
    End Sub
    Public Sub gyou2(xx As Integer, yy As Integer, st As String, su As Integer)

        'カッコ対応文字列型ボックス
        Dim img4 As New Bitmap(50, 100)                 '50×100ビットマップを作り
        Dim g4 As Graphics = Graphics.FromImage(img4)   'そこにグラフィックオブジェクトを作る

        'ルート対応文字列型ボックス
        Dim len45 As Integer

        'ルート対応文字列型ボックス
        Dim len3 As Integer                             '文字数
        Dim len4 As Integer                             '文字数
        Dim len6 As Integer                             'ルートカウンター
        Dim len9 As Integer                             'ルートカウンター
        Dim xx1 As Integer
        Dim lx1 As Integer                             'ルート横座標
        Dim lx2 As Integer                             'ルートシフト
        Dim lx3 As Integer                             'ルートシフト
        Dim string1 As String                           'カッコ内文字列
        Dim string2 As String                           'カッコ前文字列
        Dim s1 As String                                'カッコ内文字列
        Dim s2 As String                                'カッコ内＋カッコ前文字列
        Dim ruut As Boolean

        Dim len1 As Integer                             '文字数
        Dim len2 As Integer                             '文字数
        Dim yy1 As Integer
        Dim pitch As Integer
        Dim syo As Integer
        Dim sai As Integer
        '変数の定義

        yy1 = yy
        ruut = False
        pitch = 40
        ' Every drawing in this method sits 12 px below the yy the caller passes, and the negative
        ' offsets below are measured from this shifted line.
        yy = 12 + yy
        len1 = 0
        len2 = 0

        syo = 0
        sai = 0
        ' The loop bound is fixed to the starting length. Each pass removes the first character of
        ' st, and the branches that consume several characters pad st with spaces so that the
        ' remaining passes still find characters and Remove(0, 1) never runs on an empty string.
        ' The surplus passes draw those spaces, which only advance the cursor.
        For i = 1 To st.Length

            ' Þ and Ý draw nothing and take no width. They switch ruut, which lowers fraction
            ' denominators by 4 px until it is switched off again. The flag carries across later
            ' fractions in the same call.
            If Strings.Left(st, 1) = "Þ" Then
                ruut = True
            ElseIf Strings.Left(st, 1) = "Ý" Then
                ruut = False

            ElseIf Strings.Left(st, 1) >= "a" And Strings.Left(st, i) < "{" Then
                g.DrawString(Strings.Left(st, 1), fonttype3, Brushes.Black, xx + len1, yy - 6 + 2)
                If Strings.Left(st, 1) = "m" Or Strings.Left(st, 1) = "w" Then
                    len1 = len1 + 22
                Else
                    len1 = len1 + 15
                End If
                len2 = len2 + 1

            ElseIf Strings.Left(st, 1) = "~" Then
                g.DrawString("3", fonttype2, Brushes.Black, xx + len1 + 3, yy)
                len1 = len1 + 12
                len2 = len2 + 1
            ElseIf Strings.Left(st, 1) = "Í" Then
                g4.FillRectangle(Brushes.White, 0, 0, 50, 100)
                g4.DrawString("(", fonttype1, Brushes.Black, -7, 0)
                g.DrawImage(img4, xx + len1 + 5, yy - 12, 50, 200)
                len1 = len1 + 11
                len2 = len2 + 1

            ElseIf Strings.Left(st, 1) = "Ì" Then
                g4.FillRectangle(Brushes.White, 0, 0, 50, 100)
                g4.DrawString(")", fonttype1, Brushes.Black, -4, 0)
                g.DrawImage(img4, xx + len1 + 3, yy - 12, 50, 200)
                len1 = len1 + 14 - 5 + 3
                len2 = len2 + 1

            ElseIf Strings.Left(st, 1) = "Ú" Then
                g4.FillRectangle(Brushes.White, 0, 0, 50, 100)
                g4.DrawString("{", fonttype1, Brushes.Black, -7, 0)
                g.DrawImage(img4, xx + len1 + 5, yy - 12, 50, 200)
                len1 = len1 + 11
                len2 = len2 + 1

            ElseIf Strings.Left(st, 1) = "Ù" Then
                g4.FillRectangle(Brushes.White, 0, 0, 50, 100)
                g4.DrawString("}", fonttype1, Brushes.Black, -4, 0)
                g.DrawImage(img4, xx + len1 + 3, yy - 12, 50, 200)
                len1 = len1 + 14 - 5 + 3
                len2 = len2 + 1

            ElseIf Strings.Left(st, 1) = "&" Then
                ' Removing the opening mark and the content (len3 + 1 characters) in one pass is
                ' offset by these three spaces plus len3 + 2 more, so the fixed pass count never
                ' runs past the string. The closing mark stays at the front and is removed by the
                ' loop's own Remove.
                st = st.Remove(0, 1) + "   "
                len3 = st.IndexOf("&")
                string1 = Strings.Left(st, len3)
                s1 = ""
                For i1 As Integer = 1 To string1.Length + 2
                    s1 = s1 + " "
                Next
                st = st.Remove(0, len3) + s1
                g.DrawString("√", fonttype1, Brushes.Black, xx + len1 + 3, yy)
                g.DrawString(string1, fonttype1, Brushes.Black, xx + len1 + 3 + 19, yy)
                len1 = len1 + string1.Length * 16 + 24
                len2 = len2 + string1.Length + 1
                g.DrawLine(pen1b, xx + len1 - string1.Length * 16, yy + 1, xx + len1, yy + 1)

            ElseIf Strings.Left(st, 1) = "@" Then
                st = st.Remove(0, 1) + "   "
                len3 = st.IndexOf("@")
                string1 = Strings.Left(st, len3)
                s1 = ""
                For i1 As Integer = 1 To string1.Length + 2
                    s1 = s1 + " "
                Next
                st = st.Remove(0, len3) + s1
                g.DrawString(string1, fonttype1, Brushes.Black, xx + len1 + 3, yy)
                len1 = len1 + string1.Length * 16
                len2 = len2 + string1.Length


            ElseIf Strings.Left(st, 1) = "¢" Then
                st = st.Remove(0, 1) + "   "
                len3 = st.IndexOf("¢")
                string1 = Strings.Left(st, len3)
                s1 = ""
                For i1 As Integer = 1 To string1.Length + 2
                    s1 = s1 + " "
                Next
                st = st.Remove(0, len3) + s1
                g.DrawString(string1, fonttype1, Brushes.Black, xx + len1 + 3, yy)
                len1 = len1 + string1.Length * 16
                len2 = len2 + string1.Length
                ' The arc is the upper part (185° to 355°) of a 24×10 ellipse whose box starts 8
                ' px left of the text's horizontal midpoint. For a 2-character content that is 24
                ' px left of the cursor.
                g.DrawArc(pen1b, xx + len1 - string1.Length * 8 - 8, yy - 2, 24, 10, 185, 170)

            ElseIf Strings.Left(st, 1) = "Æ" Then
                g.DrawString("+", fonttype1, Brushes.Black, xx + len1 + 3, yy - 2)
                g.DrawString("-", fonttype1, Brushes.Black, xx + len1 + 3, yy + 8)
                len1 = len1 + 17
                len2 = len2 + 1

            ElseIf Strings.Left(st, 1) = "^" Then
                g.DrawString("2", fonttype2, Brushes.Black, xx + len1 + 3, yy)
                len1 = len1 + 12
                len2 = len2 + 1

            ElseIf Strings.Left(st, 1) = "Ò" Then
                g.DrawString("2", fonttype2, Brushes.Black, xx + len1 + 3, yy - 12)
                len1 = len1 + 12
                len2 = len2 + 1

            ElseIf Strings.Left(st, 1) = "Ó" Then
                g.DrawString("3", fonttype2, Brushes.Black, xx + len1 + 3, yy - 12)
                len1 = len1 + 12
                len2 = len2 + 1

            ElseIf Strings.Left(st, 1) = "#" Then
                st = st.Remove(0, 1) + "  "
                len3 = st.IndexOf("/")
                string1 = Strings.Left(st, len3)
                ' The extra padding covers the characters taken by the numerator, the slash and
                ' the denominator in this single pass.
                st = st.Remove(0, len3 + 1) + "                   　  "
                len3 = st.IndexOf("#")
                string2 = Strings.Left(st, len3)
                st = st.Remove(0, len3) + "                    　 "
                len1 = len1 + 2

                ' A numerator of "0" is drawn as a bare 0 and the denominator is ignored. A
                ' denominator of "1" prints the numerator inline.
                If string1 = "0" Then
                    g.DrawString("0", fonttype1, Brushes.Black, xx + len1, yy)
                    len1 = len1 + 15
                    len2 = len2 + 1
                ElseIf string2 = "1" Then
                    g.DrawString(string1, fonttype1, Brushes.Black, xx + len1, yy)
                    len1 = len1 + string1.Length * 15
                    len2 = len2 + string1.ToString.Length
                Else
                    ' Case where the numerator is shorter than the denominator. len4 is half the
                    ' width difference at 14 px per character, so the numerator is centred over
                    ' the denominator. For "#1/12#", len4 = 7, the bar runs from +5 to +44 px, and
                    ' len1 grows by 43 besides the initial 2.
                    If string1.ToString.Length < string2.ToString.Length Then
                        '上余分なし√下あり
                        '分子分母比較（分母の方が長い場合）
                        len4 = (string2.ToString.Length - string1.ToString.Length) * 7   '余分な長さ
                        len6 = xx + len1 + 5    '基準点
                        lx1 = 0    'ルート横座標1
                        lx2 = 0    'ルート横規定値
                        lx3 = 0    'ルート横座標2
                        syo = 0    'シフト数(√=6)(+,-=2)
                        sai = 0
                        '（分子）前分
                        For j = 0 To string1.Length - 1
                            ' A √ in the numerator records where its overline starts (xx1) and how
                            ' many characters from the √ to the end the line covers (len9).
                            If string1.Substring(j, 1) = "√" Then
                                g.DrawString("√", fonttype1, Brushes.Black, len6 + len4, yy - 12)
                                lx1 = len6 + 15 + 5            'ルート基準点を保存
                                len6 = len6 + 15 + 2            '+2
                                lx2 = 6                    'ルート横規定値に順序番号代入
                                syo = 2
                                xx1 = len6
                                len9 = string1.Length - string1.IndexOf("√")
                            ElseIf string1.Substring(j, 1) = "Æ" Then
                                g.DrawString("+", fonttype1, Brushes.Black, len6 + len4, yy - 14)
                                g.DrawString("-", fonttype1, Brushes.Black, len6 + len4, yy - 4)
                                len6 = len6 + 14
                            ElseIf string1.Substring(j, 1) = "^" Then
                                g.DrawString("2", fonttype2, Brushes.Black, len6 + len4 + 4, yy - 12)
                                len6 = len6 + 10
                            Else
                                If string1.Substring(j, 1) >= "a" And string1.Substring(j, 1) <= "z" Then
                                    g.DrawString(string1.Substring(j, 1), fonttype3, Brushes.Black, len6 + len4, yy - 12 - 5 + 2)
                                Else
                                    g.DrawString(string1.Substring(j, 1), fonttype1, Brushes.Black, len6 + len4, yy - 12)
                                End If
                                len6 = len6 + 14
                            End If
                            ' After a √, a + or - ends the radicand. sai keeps the x where that
                            ' sign starts, so the overline stops there instead of running to the
                            ' end of the numerator.
                            If lx2 = 6 Then
                                If string1.Substring(j, 1) = "+" Or string1.Substring(j, 1) = "-" Then
                                    sai = len6 + 5 - 14        'ルート後座標
                                End If
                            End If
                        Next
                        '（分母）前分
                        If string1.IndexOf("√") >= 0 Then
                            g.DrawLine(pen1b, xx1 + len4, yy - 11, If(sai > 0, sai + len4, xx1 + len4 + 15 * len9 - 7), yy - 11)
                        End If
                        ' Denominator characters sit on a fixed 15 px grid, 23 px below the
                        ' numerator's row. Letters are raised 3 px and ^ becomes a small 2.
                        For j = 0 To string2.Length - 1
                            If string2.Substring(j, 1) >= "a" And string2.Substring(j, 1) <= "z" Then
                                g.DrawString(string2.Substring(j, 1), fonttype3, Brushes.Black, xx + len1 + 5 + 15 * j, 23 + yy - 12 - 5 + 2)
                            ElseIf string2.Substring(j, 1) = "^" Then
                                g.DrawString("2", fonttype2, Brushes.Black, xx + len1 + 5 + 15 * j, 23 + yy - 12 + 2)
                            ElseIf string2.Substring(j, 1) = "ß" Then
                                g.DrawString("√", fonttype1, Brushes.Black, xx + len1 + 5 + 15 * j, 23 + yy - 8)
                                ruut = True
                                g.DrawLine(pen1b, xx + len1 + 15 + 15 * (j + 1), 25 + yy - 9, xx + len1 + 15 + 15 * (j + 1) + 10, 25 + yy - 9)
                            ElseIf string2.Substring(j, 1) = "á" Then
                                g.DrawString("√", fonttype1, Brushes.Black, xx + len1 + 5 + 15 * j, 23 + yy - 8)
                                ruut = True
                                g.DrawLine(pen1b, xx + len1 + 15 + 15 * (j + 1), 25 + yy - 9, xx + len1 + 15 + 15 * (j + 1) + 25, 25 + yy - 9)
                            Else
                                '（分母）後分
                                If ruut = False Then
                                    g.DrawString(string2.Substring(j, 1), fonttype1, Brushes.Black, xx + len1 + 5 + 15 * j, 23 + yy - 12)
                                Else
                                    g.DrawString(string2.Substring(j, 1), fonttype1, Brushes.Black, xx + len1 + 5 + 15 * j, 23 + yy - 8)
                                End If
                            End If
                        Next
                        ' The bar width depends only on the denominator: 13 px per character plus
                        ' 5, drawn 13 px below yy. len2 advances by the denominator length plus
                        ' one.
                        syo = string2.ToString.Length * 13 + 5
                        '（分母）ルート後
                        g.DrawLine(pen1b, xx + len1 + 5, 25 + yy - 12, xx + len1 + syo + 13, 25 + yy - 12)
                        len1 = len1 + syo + 7 + 5
                        len2 = len2 + string2.ToString.Length + 1
                    Else
                        '上余分あり√下なし
                        '分子分母比較（分子の方が長い場合）
                        len4 = (string1.ToString.Length - string2.ToString.Length) * 7   '余分な長さ
                        len6 = xx + len1 + 5    '基準点
                        lx1 = 0    'ルート横座標1
                        lx2 = 0    'ルート横規定値
                        lx3 = 0    'ルート横座標2
                        syo = 0    'シフト数(√=6)(+,-=2)
                        sai = 0

                        '（分子）前分
                        For j = 0 To string1.Length - 1
                            If string1.Substring(j, 1) = "√" Then
                                g.DrawString("√", fonttype1, Brushes.Black, len6, yy - 12)
                                lx1 = len6 + 15 + 5            'ルート基準点を保存
                                len6 = len6 + 15 + 2            '+2
                                lx2 = 6                    'ルート横規定値に順序番号代入
                                syo = 2
                            ElseIf string1.Substring(j, 1) = "Æ" Then
                                g.DrawString("+", fonttype1, Brushes.Black, len6, yy - 14)
                                g.DrawString("-", fonttype1, Brushes.Black, len6, yy - 4)
                                len6 = len6 + 14
                            ElseIf string1.Substring(j, 1) = "^" Then
                                g.DrawString("2", fonttype2, Brushes.Black, len6 + 4, yy - 12)
                                len6 = len6 + 10
                            Else
                                If string1.Substring(j, 1) >= "a" And string1.Substring(j, 1) <= "z" Then
                                    g.DrawString(string1.Substring(j, 1), fonttype3, Brushes.Black, len6, yy - 12 - 5 + 2)
                                Else
                                    g.DrawString(string1.Substring(j, 1), fonttype1, Brushes.Black, len6, yy - 12)
                                End If
                                len6 = len6 + 14
                            End If
                            If lx2 = 6 Then
                                If string1.Substring(j, 1) = "+" Or string1.Substring(j, 1) = "-" Then
                                    sai = len6 + 5 - 14        'ルート後座標
                                End If
                            End If
                        Next
                        ' The overline runs from just after the √ to the end of the numerator
                        ' (lx3), unless a + or - found after the √ gives an earlier end point in
                        ' sai.
                        If lx2 = 6 Then
                            lx3 = len6 + 5                    'ルート後座標
                            If lx3 > sai And sai > 0 Then
                                g.DrawLine(pen1b, lx1, yy - 11, sai, yy - 11)
                            Else
                                g.DrawLine(pen1b, lx1, yy - 11, lx3, yy - 11)
                            End If
                        End If
                        '（分母）前分
                        For j = 0 To string2.Length - 1
                            If string2.Substring(j, 1) >= "a" And string2.Substring(j, 1) <= "z" Then
                                g.DrawString(string2.Substring(j, 1), fonttype3, Brushes.Black, xx + len1 + 5 + len4 + syo + 15 * j, 23 + yy - 12 - 5 + 2)
                            ElseIf string2.Substring(j, 1) = "^" Then
                                g.DrawString("2", fonttype2, Brushes.Black, xx + len1 + 5 + len4 + syo + 15 * j, 23 + yy - 12 + 2)
                            ElseIf string2.Substring(j, 1) = "ß" Then
                                g.DrawString("√", fonttype1, Brushes.Black, xx + len1 + 5 + len4 + syo + 15 * j, 23 + yy - 8)
                                ruut = True
                                g.DrawLine(pen1b, xx + len1 + 15 + len4 + syo + 15 * (j + 1), 25 + yy - 9, xx + len1 + 15 + len4 + syo + 15 * (j + 1) + 10, 25 + yy - 9)
                            ElseIf string2.Substring(j, 1) = "á" Then
                                g.DrawString("√", fonttype1, Brushes.Black, xx + len1 + 5 + len4 + syo + 15 * j, 23 + yy - 8)
                                ruut = True
                                g.DrawLine(pen1b, xx + len1 + 15 + len4 + syo + 15 * (j + 1), 25 + yy - 9, xx + len1 + 15 + len4 + syo + 15 * (j + 1) + 25, 25 + yy - 9)
                            Else
                                '（分母）後分
                                If ruut = False Then
                                    g.DrawString(string2.Substring(j, 1), fonttype1, Brushes.Black, xx + len1 + 5 + len4 + syo + 15 * j, 23 + yy - 12)
                                Else
                                    g.DrawString(string2.Substring(j, 1), fonttype1, Brushes.Black, xx + len1 + 5 + len4 + syo + 15 * j, 23 + yy - 8)
                                End If
                            End If
                        Next
                        ' The bar is sized from the numerator at 14 px per character, and lx2 adds
                        ' 6 px when the numerator holds a root.
                        syo = string1.ToString.Length * 14 + 5
                        '（分母）ルート後
                        g.DrawLine(pen1b, xx + len1 + 5, 25 + yy - 12, xx + len1 + syo + 7 + lx2, 25 + yy - 12)
                        len1 = len1 + syo + 7 + 5 + lx2 - 5
                        len2 = len2 + string1.ToString.Length + 1
                    End If
                End If
            Else

                ' Any other character is drawn in fonttype1. A one-byte Shift_JIS character counts
                ' as 1 unit and 14 px, a two-byte one as 2 units and 28 px, except ° which takes
                ' only 12 px.
                g.DrawString(Strings.Left(st, 1), fonttype1, Brushes.Black, xx + len1, yy)
                If Strings.Left(st, 1).Length = LenB(Strings.Left(st, 1)) Then
                    len1 = len1 + 14
                    len2 = len2 + 1
                Else
                    If Strings.Left(st, 1) = "°" Then
                        len1 = len1 + 12
                    Else
                        len1 = len1 + 28
                    End If
                    len2 = len2 + 2
                End If
            End If


            ' Wrap test. For su = 18 a line ends after 36 half-width units or beyond 486 px. If
            ' the next character is a comma or full stop, it is drawn at the end of the current
            ' line instead of starting the next one.
            If len2 >= su * 2 Or len1 > 27 * su Then
                If Strings.Mid(st, 2, 1) = "。" Or Strings.Mid(st, 2, 1) = "，" Or Strings.Mid(st, 2, 1) = "," Or Strings.Mid(st, 2, 1) = "｡" Then
                    g.DrawString(Strings.Mid(st, 2, 1), fonttype1, Brushes.Black, xx + len1, yy)
                    ' The hung punctuation is removed here together with the current character by
                    ' the loop's Remove. The appended space gives back the pass that the
                    ' punctuation would have used.
                    st = st + " "
                    st = st.Remove(0, 1)
                End If
                len45 = len1
                len2 = 0
                yy = yy + pitch    '40はグリッドの大きさ
                len1 = 0
            End If
            ' Removes the character just handled, or the closing mark of a delimited marker, so
            ' the next pass starts on the next character.
            st = st.Remove(0, 1)
        Next i

        ' Only the scratch bracket surface is disposed. g belongs to the form and stays open.
        g4.Dispose()
        img4.Dispose()
    End Sub

    ''' <summary>
    ''' Same markup engine as gyou2, but it draws onto the field bitmap img3 through g3. It has no
    ''' Þ/Ý switch, tests letters directly against a to z, and has no roots inside denominators, so
    ''' ruut stays False here.
    ''' </summary>
    Public Sub gyou23(xx As Integer, yy As Integer, st As String, su As Integer)

        'カッコ対応文字列型ボックス
        Dim img4 As New Bitmap(50, 100)                 '50×100ビットマップを作り
        Dim g4 As Graphics = Graphics.FromImage(img4)   'そこにグラフィックオブジェクトを作る

        'ルート対応文字列型ボックス
        Dim len45 As Integer

        'ルート対応文字列型ボックス
        Dim len3 As Integer                             '文字数
        Dim len4 As Integer                             '文字数
        Dim len6 As Integer                             'ルートカウンター
        Dim len9 As Integer                             'ルートカウンター
        Dim lx1 As Integer                             'ルート横座標
        Dim lx2 As Integer                             'ルートシフト
        Dim lx3 As Integer                             'ルートシフト
        Dim string1 As String                           'カッコ内文字列
        Dim string2 As String                           'カッコ前文字列
        Dim s1 As String                                'カッコ内文字列
        Dim s2 As String                                'カッコ内＋カッコ前文字列
        Dim ruut As Boolean

        Dim len1 As Integer                             '文字数
        Dim len2 As Integer                             '文字数
        Dim yy1 As Integer
        Dim pitch As Integer                            '文字間隔
        Dim syo As Integer
        Dim sai As Integer
        '変数の定義

        yy1 = yy
        pitch = 40
        yy = 12 + yy
        len1 = 0
        len2 = 0

        syo = 0
        sai = 0
        For i = 1 To st.Length

            If Strings.Left(st, 1) >= "a" And Strings.Left(st, 1) <= "z" Then
                g3.DrawString(Strings.Left(st, 1), fonttype3, Brushes.Black, xx + len1, yy - 6 + 2)
                If Strings.Left(st, 1) = "m" Or Strings.Left(st, 1) = "w" Then
                    len1 = len1 + 22
                Else
                    len1 = len1 + 15
                End If
                len2 = len2 + 1

            ElseIf Strings.Left(st, 1) = "~" Then
                g3.DrawString("3", fonttype2, Brushes.Black, xx + len1 + 3, yy)
                len1 = len1 + 12
                len2 = len2 + 1

            ElseIf Strings.Left(st, 1) = "Í" Then
                g4.FillRectangle(Brushes.White, 0, 0, 50, 100)
                g4.DrawString("(", fonttype1, Brushes.Black, -7, 0)
                g3.DrawImage(img4, xx + len1 + 5, yy - 12, 50, 200)
                len1 = len1 + 11
                len2 = len2 + 1

            ElseIf Strings.Left(st, 1) = "Ì" Then
                g4.FillRectangle(Brushes.White, 0, 0, 50, 100)
                g4.DrawString(")", fonttype1, Brushes.Black, -4, 0)
                g3.DrawImage(img4, xx + len1 + 3, yy - 12, 50, 200)
                len1 = len1 + 14 - 5 + 3
                len2 = len2 + 1

            ElseIf Strings.Left(st, 1) = "Ú" Then
                g4.FillRectangle(Brushes.White, 0, 0, 50, 100)
                g4.DrawString("{", fonttype1, Brushes.Black, -7, 0)
                g3.DrawImage(img4, xx + len1 + 5, yy - 12, 50, 200)
                len1 = len1 + 11
                len2 = len2 + 1

            ElseIf Strings.Left(st, 1) = "Ù" Then
                g4.FillRectangle(Brushes.White, 0, 0, 50, 100)
                g4.DrawString("}", fonttype1, Brushes.Black, -4, 0)
                g3.DrawImage(img4, xx + len1 + 3, yy - 12, 50, 200)
                len1 = len1 + 14 - 5 + 3
                len2 = len2 + 1

            ElseIf Strings.Left(st, 1) = "&" Then
                st = st.Remove(0, 1) + "   "
                len3 = st.IndexOf("&")
                string1 = Strings.Left(st, len3)
                s1 = ""
                For i1 As Integer = 1 To string1.Length + 2
                    s1 = s1 + " "
                Next
                st = st.Remove(0, len3) + s1
                g3.DrawString("√", fonttype1, Brushes.Black, xx + len1 + 3, yy)
                g3.DrawString(string1, fonttype1, Brushes.Black, xx + len1 + 3 + 19, yy)
                len1 = len1 + string1.Length * 16 + 24
                len2 = len2 + string1.Length + 1
                g3.DrawLine(pen1b, xx + len1 - string1.Length * 16, yy + 1, xx + len1, yy + 1)

            ElseIf Strings.Left(st, 1) = "@" Then
                st = st.Remove(0, 1) + "   "
                len3 = st.IndexOf("@")
                string1 = Strings.Left(st, len3)
                s1 = ""
                For i1 As Integer = 1 To string1.Length + 2
                    s1 = s1 + " "
                Next
                st = st.Remove(0, len3) + s1
                g3.DrawString(string1, fonttype1, Brushes.Black, xx + len1 + 3, yy)
                len1 = len1 + string1.Length * 16
                len2 = len2 + string1.Length


            ElseIf Strings.Left(st, 1) = "¢" Then
                st = st.Remove(0, 1) + "   "
                len3 = st.IndexOf("¢")
                string1 = Strings.Left(st, len3)
                s1 = ""
                For i1 As Integer = 1 To string1.Length + 2
                    s1 = s1 + " "
                Next
                st = st.Remove(0, len3) + s1
                g3.DrawString(string1, fonttype1, Brushes.Black, xx + len1 + 3, yy)
                len1 = len1 + string1.Length * 16
                len2 = len2 + string1.Length
                g3.DrawArc(pen1b, xx + len1 - string1.Length * 8 - 8, yy - 2, 24, 10, 185, 170)

            ElseIf Strings.Left(st, 1) = "Æ" Then
                g3.DrawString("+", fonttype1, Brushes.Black, xx + len1 + 3, yy - 2)
                g3.DrawString("-", fonttype1, Brushes.Black, xx + len1 + 3, yy + 8)
                len1 = len1 + 17
                len2 = len2 + 1

            ElseIf Strings.Left(st, 1) = "^" Then
                g3.DrawString("2", fonttype2, Brushes.Black, xx + len1 + 3, yy)
                len1 = len1 + 12
                len2 = len2 + 1

            ElseIf Strings.Left(st, 1) = "Ò" Then
                g3.DrawString("2", fonttype2, Brushes.Black, xx + len1 + 3, yy - 12)
                len1 = len1 + 12
                len2 = len2 + 1

            ElseIf Strings.Left(st, 1) = "Ó" Then
                g3.DrawString("3", fonttype2, Brushes.Black, xx + len1 + 3, yy - 12)
                len1 = len1 + 12
                len2 = len2 + 1

            ElseIf Strings.Left(st, 1) = "#" Then
                st = st.Remove(0, 1) + "  "
                len3 = st.IndexOf("/")
                string1 = Strings.Left(st, len3)
                st = st.Remove(0, len3 + 1) + "                   　  "
                len3 = st.IndexOf("#")
                string2 = Strings.Left(st, len3)
                st = st.Remove(0, len3) + "                    　 "
                len1 = len1 + 2

                If string1 = "0" Then
                    g3.DrawString("0", fonttype1, Brushes.Black, xx + len1, yy)
                    len1 = len1 + 15
                    len2 = len2 + 1
                ElseIf string2 = "1" Then
                    g3.DrawString(string1, fonttype1, Brushes.Black, xx + len1, yy)
                    len1 = len1 + string1.Length * 15
                    len2 = len2 + string1.ToString.Length
                Else
                    If string1.ToString.Length < string2.ToString.Length Then
                        '上余分なし√下あり
                        '分子分母比較（分母の方が長い場合）
                        len4 = (string2.ToString.Length - string1.ToString.Length) * 7   '余分な長さ
                        len6 = xx + len1 + 5    '基準点
                        lx1 = 0    'ルート横座標1
                        lx2 = 0    'ルート横規定値
                        lx3 = 0    'ルート横座標2
                        syo = 0    'シフト数(√=6)(+,-=2)
                        sai = 0
                        '（分子）前分
                        For j = 0 To string1.Length - 1
                            If string1.Substring(j, 1) = "√" Then
                                g3.DrawString("√", fonttype1, Brushes.Black, len6 + len4, yy - 12)
                                lx1 = len6 + 15 + 5            'ルート基準点を保存
                                len6 = len6 + 15 + 2            '+2
                                lx2 = 6                    'ルート横規定値に順序番号代入
                                syo = 2
                                len9 = string1.Length - string1.IndexOf("√")
                            ElseIf string1.Substring(j, 1) = "Æ" Then
                                g3.DrawString("+", fonttype1, Brushes.Black, len6 + len4, yy - 14)
                                g3.DrawString("-", fonttype1, Brushes.Black, len6 + len4, yy - 4)
                                len6 = len6 + 14
                            ElseIf string1.Substring(j, 1) = "^" Then
                                g3.DrawString("2", fonttype2, Brushes.Black, len6 + len4 + 4, yy - 12)
                                len6 = len6 + 10
                            Else
                                If string1.Substring(j, 1) >= "a" And string1.Substring(j, 1) <= "z" Then
                                    g3.DrawString(string1.Substring(j, 1), fonttype3, Brushes.Black, len6 + len4, yy - 12 - 5 + 2)
                                Else
                                    g3.DrawString(string1.Substring(j, 1), fonttype1, Brushes.Black, len6 + len4, yy - 12)
                                End If
                                len6 = len6 + 14
                            End If
                            If lx2 = 6 Then
                                If string1.Substring(j, 1) = "+" Or string1.Substring(j, 1) = "-" Then
                                    sai = len6 + 5 - 14        'ルート後座標
                                End If
                            End If
                        Next
                        If string1.IndexOf("√") >= 0 Then
                            ' The numerator overline starts at lx1 - 3, measured from the √'s
                            ' position, rather than at a separately saved x.
                            g3.DrawLine(pen1b, lx1 - 3 + len4, yy - 11, If(sai > 0, sai + len4, lx1 - 3 + len4 + 15 * len9 - 7), yy - 11)
                        End If
                        '（分母）前分
                        For j = 0 To string2.Length - 1
                            If string2.Substring(j, 1) >= "a" And string2.Substring(j, 1) <= "z" Then
                                g3.DrawString(string2.Substring(j, 1), fonttype3, Brushes.Black, xx + len1 + 5 + 15 * j, 23 + yy - 12 - 5 + 2)
                            ElseIf string2.Substring(j, 1) = "^" Then
                                g3.DrawString("2", fonttype2, Brushes.Black, xx + len1 + 5 + 15 * j, 23 + yy - 12 + 2)
                            Else
                                g3.DrawString(string2.Substring(j, 1), fonttype1, Brushes.Black, xx + len1 + 5 + 15 * j, 23 + yy - 12)
                            End If
                        Next
                        syo = string2.ToString.Length * 13 + 5
                        '（分母）ルート後
                        g3.DrawLine(pen1b, xx + len1 + 5, 25 + yy - 12, xx + len1 + syo + 13, 25 + yy - 12)
                        len1 = len1 + syo + 7 + 5
                        len2 = len2 + string2.ToString.Length + 1
                    Else
                        '上余分あり√下なし
                        '分子分母比較（分子の方が長い場合）
                        len4 = (string1.ToString.Length - string2.ToString.Length) * 7   '余分な長さ
                        len6 = xx + len1 + 5    '基準点
                        lx1 = 0    'ルート横座標1
                        lx2 = 0    'ルート横規定値
                        lx3 = 0    'ルート横座標2
                        syo = 0    'シフト数(√=6)(+,-=2)
                        sai = 0

                        '（分子）前分
                        For j = 0 To string1.Length - 1
                            If string1.Substring(j, 1) = "√" Then
                                g3.DrawString("√", fonttype1, Brushes.Black, len6, yy - 12)
                                lx1 = len6 + 15 + 5            'ルート基準点を保存
                                len6 = len6 + 15 + 2            '+2
                                lx2 = 6                    'ルート横規定値に順序番号代入
                                syo = 2
                            ElseIf string1.Substring(j, 1) = "Æ" Then
                                g3.DrawString("+", fonttype1, Brushes.Black, len6, yy - 14)
                                g3.DrawString("-", fonttype1, Brushes.Black, len6, yy - 4)
                                len6 = len6 + 14
                            ElseIf string1.Substring(j, 1) = "^" Then
                                g3.DrawString("2", fonttype2, Brushes.Black, len6 + 4, yy - 12)
                                len6 = len6 + 10
                            Else
                                If string1.Substring(j, 1) >= "a" And string1.Substring(j, 1) <= "z" Then
                                    g3.DrawString(string1.Substring(j, 1), fonttype3, Brushes.Black, len6, yy - 12 - 5 + 2)
                                Else
                                    g3.DrawString(string1.Substring(j, 1), fonttype1, Brushes.Black, len6, yy - 12)
                                End If
                                len6 = len6 + 14
                            End If
                            If lx2 = 6 Then
                                If string1.Substring(j, 1) = "+" Or string1.Substring(j, 1) = "-" Then
                                    sai = len6 + 5 - 14        'ルート後座標
                                End If
                            End If
                        Next
                        If lx2 = 6 Then
                            lx3 = len6 + 5                    'ルート後座標
                            If lx3 > sai And sai > 0 Then
                                g3.DrawLine(pen1b, lx1, yy - 11, sai, yy - 11)
                            Else
                                g3.DrawLine(pen1b, lx1, yy - 11, lx3, yy - 11)
                            End If
                        End If
                        '（分母）前分
                        For j = 0 To string2.Length - 1
                            If string2.Substring(j, 1) >= "a" And string2.Substring(j, 1) <= "z" Then
                                g3.DrawString(string2.Substring(j, 1), fonttype3, Brushes.Black, xx + len1 + 5 + len4 + syo + 15 * j, 23 + yy - 12 - 5 + 2)
                            ElseIf string2.Substring(j, 1) = "^" Then
                                g3.DrawString("2", fonttype2, Brushes.Black, xx + len1 + 5 + len4 + syo + 15 * j, 23 + yy - 12 + 2)
                            Else
                                g3.DrawString(string2.Substring(j, 1), fonttype1, Brushes.Black, xx + len1 + 5 + len4 + syo + 15 * j, 23 + yy - 12)
                            End If
                        Next
                        syo = string1.ToString.Length * 14 + 5
                        '（分母）ルート後
                        g3.DrawLine(pen1b, xx + len1 + 5, 25 + yy - 12, xx + len1 + syo + 7 + lx2, 25 + yy - 12)
                        len1 = len1 + syo + 7 + 5 + lx2 - 5
                        len2 = len2 + string1.ToString.Length + 1
                    End If
                End If
            Else

                g3.DrawString(Strings.Left(st, 1), fonttype1, Brushes.Black, xx + len1, yy)
                If Strings.Left(st, 1).Length = LenB(Strings.Left(st, 1)) Then
                    len1 = len1 + 14
                    len2 = len2 + 1
                Else
                    If Strings.Left(st, 1) = "°" Then
                        len1 = len1 + 12
                    Else
                        len1 = len1 + 28
                    End If
                    len2 = len2 + 2
                End If
            End If


            ' The wrap and punctuation-hanging rules are the same as in gyou2, with su as the
            ' width in full-width characters.
            If len2 >= su * 2 Or len1 > 27 * su Then
                If Strings.Mid(st, 2, 1) = "。" Or Strings.Mid(st, 2, 1) = "，" Or Strings.Mid(st, 2, 1) = "," Or Strings.Mid(st, 2, 1) = "｡" Then
                    g3.DrawString(Strings.Mid(st, 2, 1), fonttype1, Brushes.Black, xx + len1, yy)
                    st = st + " "
                    st = st.Remove(0, 1)
                End If
                len45 = len1
                len2 = 0
                yy = yy + pitch    '40はグリッドの大きさ
                len1 = 0
            End If
            st = st.Remove(0, 1)
        Next i

        g4.Dispose()
        img4.Dispose()
    End Sub

    ''' <summary>
    ''' After a Yes answer, puts the picture box image on the clipboard. The True argument keeps the
    ''' data there after the application exits.
    ''' </summary>
    Private Sub PictureBox1_MouseClick(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles PictureBox1.MouseClick

        If MessageBox.Show("クリックボードにコピーしますか？", "", MessageBoxButtons.YesNo, MessageBoxIcon.Information) = DialogResult.Yes Then
            With PictureBox1
                If Not .Image Is Nothing Then
                    Clipboard.SetDataObject(.Image, True)
                End If
            End With
            MessageBox.Show("クリックボードにコピーしました。")
        End If

    End Sub

    Public Sub Zukei1(x1 As Integer, x2 As Integer)

        Dim i As Integer

        pg.FillRectangle(Brushes.White, 0, 0, 600, 600)

        For i = 0 To x2 - 1
            pg.DrawLine(pen2b, 100, 200 + 50 * i, 100 + 70 * (x1 - 1), 200 + 50 * i)
        Next
        For i = 0 To x1 - 1
            pg.DrawLine(pen2b, 100 + 70 * i, 200, 100 + 70 * i, 200 + 50 * (x2 - 1))
        Next
        ' The start label sits left of the bottom-left corner and the end label just above the
        ' top-right corner.
        pg.DrawString("出発", fnt, Brushes.Black, 40, 200 + 50 * (x2 - 1))
        pg.DrawString("終点", fnt, Brushes.Black, 100 + 70 * (x1 - 1), 180)


    End Sub

    ''' <summary>
    ''' Draws a staircase of x1 steps descending to the left from a 40 px landing at (500, 200).
    ''' Each step is a 20 px riser then a 40 px tread.
    ''' </summary>
    Public Sub Zukei2(x1 As Integer)

        Dim i As Integer

        pg.FillRectangle(Brushes.White, 0, 0, 600, 600)

        pg.DrawLine(pen2b, 500, 200, 540, 200)
        For i = 0 To x1 - 1
            pg.DrawLine(pen2b, 500 - 40 * i, 200 + i * 20, 500 - 40 * i, 220 + i * 20)
            pg.DrawLine(pen2b, 500 - 40 * i, 220 + i * 20, 500 - 40 * (i + 1), 220 + i * 20)
        Next
        ' The floor line continues the last tread 10 px further left. For x1 = 3 it runs from 370
        ' to 380 at y 260, and the floor label starts at x 370.
        pg.DrawLine(pen2b, 500 - 40 * (x1 - 1) - 50, 220 + (x1 - 1) * 20, 500 - 40 * x1, 220 + (x1 - 1) * 20)
        pg.DrawString("床", fnt, Brushes.Black, 500 - 40 * (x1 - 1) - 50, 220 + (x1 - 1) * 20)


    End Sub

    ''' <summary>
    ''' Problem type per slot, copied from Form35. It holds text but is compared with numbers in
    ''' Form37_Load, so each used entry must convert to a number.
    ''' </summary>
    Public za(100) As String
    ''' <summary>
    ''' Copies the problem data from Form35, then renders up to six slots onto img and shows the
    ''' result in PictureBox1. Everything is drawn during Load, so the sheet reflects Form35's state
    ''' when this form opens.
    ''' </summary>
    Private Sub Form37_Load(sender As Object, e As EventArgs) Handles MyBase.Load

        Dim megumi As String            '個別文字列
        Dim nbun As Integer             '分子
        Dim dbun As Integer             '分母
        Dim yx As Integer
        Dim tx As Integer
        Dim num As Integer
        Dim x1 As Integer
        Dim x2 As Integer
        Dim x3 As Integer
        Dim x4 As Integer
        Dim ax1 As Integer
        Dim ax2 As Integer
        Dim ax3 As Integer
        Dim ax4 As Integer
        Dim ay1 As Integer
        Dim ay2 As Integer
        Dim ay3 As Integer
        Dim ay4 As Integer
        Dim i As Integer
        Dim i1 As Integer


        ' The radio button picks the bold font set. The choice must be made before any gyou2 call,
        ' because the drawing calls read these fields.
        If Form35.RadioButton1.Checked = True Then
            fonttype1 = fntb
            fonttype2 = fnttb
            fonttype3 = fntccb
        Else
            fonttype1 = fnt
            fonttype2 = fntt
            fonttype3 = fntcc
        End If

        ' Elements 1 to 100 are copied. Index 0 and mondai's entries above 100 are left unset.
        For i = 1 To 100
            moniti(i) = Form35.moniti(i)
            monkotas(i) = Form35.monkotas(i)
            za(i) = Form35.za(i)
        Next i
        For i1 = 1 To 100
            mondai(i1) = Form35.mondai(i1)
        Next i1

        ' Starts from a white sheet so that nothing from an earlier render remains.
        g.FillRectangle(Brushes.White, 0, 0, img.Width, img.Height)

        ' Slots 1 to 3 fill the left column and slots 4 to 6 the right: x3 is 0 or 653, and x4
        ' steps down by 645 px per row.
        For i2 = 1 To 6
            Select Case i2
                Case 1
                    x3 = 0
                    x4 = 0
                Case 2
                    x3 = 0
                    x4 = 0 + 645
                Case 3
                    x3 = 0
                    x4 = 0 + 1290
                Case 4
                    x3 = 0 + 653
                    x4 = 0
                Case 5
                    x3 = 0 + 653
                    x4 = 0 + 645
                Case 6
                    x3 = 0 + 653
                    x4 = 0 + 1290
            End Select

            ' The type chooses the layout: 1 or 2 draws a statement with three sub-questions and
            ' their answers, 3 draws a statement with one answer, and 4 and 5 add a lattice or
            ' staircase figure. Any other value leaves the slot blank.
            Select Case za(i2)
                Case 1 To 2
                    ' The slot number is converted to a full-width digit and drawn 13 px below the
                    ' statement's y, matching the 12 px shift inside gyou2.
                    g.DrawString(StrConv(i2.ToString, VbStrConv.Wide) & ".", fnt, Brushes.Black, 0 + x3, moniti(i2) + 13 + x4)
                    g.DrawString("(1)", fnt, Brushes.Black, 20 + x3, moniti(10 + i2) + 13 + x4)
                    g.DrawString("(2)", fnt, Brushes.Black, 20 + x3, moniti(20 + i2) + 13 + x4)
                    g.DrawString("(3)", fnt, Brushes.Black, 20 + x3, moniti(30 + i2) + 13 + x4)
                    ' The statement line is 20 units wide. Sub-questions use mondai(10/20/30 +
                    ' slot), and their answers use monkotas with the same offsets at y positions
                    ' moniti(40/50/60 + slot), all 18 units wide.
                    gyou2(20 + x3, moniti(i2) + x4, mondai(i2), 20)
                    gyou2(50 + x3, moniti(10 + i2) + x4, mondai(10 + i2), 18)
                    gyou2(50 + x3, moniti(40 + i2) + x4, monkotas(10 + i2), 18)
                    gyou2(50 + x3, moniti(20 + i2) + x4, mondai(20 + i2), 18)
                    gyou2(50 + x3, moniti(50 + i2) + x4, monkotas(20 + i2), 18)
                    gyou2(50 + x3, moniti(30 + i2) + x4, mondai(30 + i2), 18)
                    gyou2(50 + x3, moniti(60 + i2) + x4, monkotas(30 + i2), 18)
                Case 3
                    g.DrawString(StrConv(i2.ToString, VbStrConv.Wide) & ".", fnt, Brushes.Black, 0 + x3, moniti(i2) + 13 + x4)
                    gyou2(20 + x3, moniti(i2) + x4, mondai(i2), 20)
                    gyou2(50 + x3, moniti(40 + i2) + x4, monkotas(i2), 18)
                ' The figure is pasted before the text because pic's white 600×600 background
                ' would otherwise cover the text already drawn in this slot.
                Case 4
                    ' The grid size comes from the answer strings at slot+10 and slot+20.
                    ' Integer.Parse throws if either is not a whole number.
                    Zukei1(Integer.Parse(monkotas(i2 + 10)), Integer.Parse(monkotas(i2 + 20)))
                    g.DrawImage(pic, x3, x4)
                    g.DrawString(StrConv(i2.ToString, VbStrConv.Wide) & ".", fnt, Brushes.Black, 0 + x3, moniti(i2) + 13 + x4)
                    gyou2(20 + x3, moniti(i2) + x4, mondai(i2), 20)
                    gyou2(50 + x3, moniti(40 + i2) + x4, monkotas(i2), 18)
                Case 5
                    ' The step count comes from the answer string at slot+10 and must parse as an
                    ' integer.
                    Zukei2(Integer.Parse(monkotas(i2 + 10)))
                    g.DrawImage(pic, x3, x4)
                    g.DrawString(StrConv(i2.ToString, VbStrConv.Wide) & ".", fnt, Brushes.Black, 0 + x3, moniti(i2) + 13 + x4)
                    gyou2(20 + x3, moniti(i2) + x4, mondai(i2), 20)
                    gyou2(50 + x3, moniti(40 + i2) + x4, monkotas(i2), 18)
            End Select
        Next i2
        ' Vertical rule between the two columns, drawn in the gap between x 600 and 653.
        g.DrawLine(pen1b, 650, 50, 650, 1910)
        ' 1300×1935 scaled to 610×908 is about 0.469 in both directions, so the preview keeps the
        ' sheet's proportions.
        gc.DrawImage(img, 0, 0, 610, 908)
        PictureBox1.Image = canvas

    End Sub
End Class
