' Builds a printable sheet of six numbered problems on the 1300×1935 bitmap img, copying each
' problem's text, vertical offsets and layout code from Form55 when the form loads. Load first
' picks the bold or regular set of three fonts into fonttype1–fonttype3, which gyou2 and gyou23
' read, so neither renderer may run before that choice. For each problem Load may stamp a grid or
' staircase figure that Zukei1–Zukei3 drew into the scratch bitmap pic, then passes strings to
' gyou2. gyou2 walks each string one character at a time, expands marker characters into
' fractions, roots, exponents and stretched brackets, and wraps at a width given in units. The
' finished sheet is scaled into canvas for PictureBox1; clicking the picture copies that preview
' to the clipboard, and Button1 prints img stretched into the page margins.
Imports System.Text
Imports System.Drawing.Drawing2D
Imports System.Drawing.Imaging
Imports System.Runtime.InteropServices
Imports System.Drawing.Printing

''' <summary>
''' Every bitmap, Graphics object, font and pen below is created once with the form and reused by
''' every drawing call, so each method draws onto shared surfaces rather than returning images.
''' </summary>
Public Class Form57

    Dim memoryImage As Bitmap
    ''' <summary>
    ''' Preview surface: 610/1300 and 908/1935 are both about 0.469, so img shrinks into it with its
    ''' proportions kept.
    ''' </summary>
    Public canvas As New Bitmap(610, 908)
    ''' <summary>
    ''' Drawn into only once, at the end of Load, when the full sheet is copied down to preview
    ''' size.
    ''' </summary>
    Public gc As Graphics = Graphics.FromImage(canvas)

    ''' <summary>
    ''' Full-resolution sheet. Load lays it out as two columns starting at x 0 and 653 and three
    ''' rows starting at y 0, 645 and 1290; 1290 + 645 = 1935 gives exactly the bitmap height.
    ''' </summary>
    Dim img As New Bitmap(1300, 1935)
    ''' <summary>
    ''' Target of gyou2, gkakko and Load, so everything they draw lands on img.
    ''' </summary>
    Dim g As Graphics = Graphics.FromImage(img)
    Dim img2 As New Bitmap(600, 600)
    Dim g2 As Graphics = Graphics.FromImage(img2)
    ''' <summary>
    ''' Target surface of gyou23 and kakko; it is only 300×600, so anything they draw beyond that
    ''' area is clipped away by GDI+.
    ''' </summary>
    Dim img3 As New Bitmap(300, 600)
    Dim g3 As Graphics = Graphics.FromImage(img3)
    Dim img4 As New Bitmap(600, 600)
    Dim g4 As Graphics = Graphics.FromImage(img4)
    ''' <summary>
    ''' Scratch area for one figure at a time. Each Zukei method clears it to white before drawing,
    ''' and Load pastes the whole 600×600 square onto img at the problem's cell origin.
    ''' </summary>
    Dim pic As New Bitmap(600, 600)
    Dim pg As Graphics = Graphics.FromImage(pic)

    ''' <summary>
    ''' Load copies either fntb, fnttb and fntccb or fnt, fntt and fntcc into fonttype1–fonttype3.
    ''' The renderers use fonttype1 for ordinary glyphs, fonttype2 for small exponent digits and
    ''' fonttype3 for italic letters.
    ''' </summary>
    Dim fntcm As New Font("Times New Roman", 23) ' フォントの設定
    Dim fnts As New Font("ＭＳ Ｐ明朝", 16) ' フォントの設定
    Dim fnt As New Font("ＭＳ 明朝", 20) ' フォントの設定
    Dim fntn As New Font("ＭＳ 明朝", 20, FontStyle.Italic) ' フォントの設定
    Dim fnti As New Font("ＭＳ 明朝", 20, FontStyle.Italic) ' フォントの設定
    Dim fntc As New Font("Times New Roman", 26) ' フォントの設定
    Dim fntcc As New Font("Times New Roman", 22, FontStyle.Italic) ' フォントの設定
    Dim fntccb As New Font("Times New Roman", 22, FontStyle.Bold Or FontStyle.Italic) ' フォントの設定
    Dim fntg As New Font("ＭＳ 明朝", 16) ' フォントの設定
    Dim fntgi As New Font("ＭＳ 明朝", 16, FontStyle.Italic) ' フォントの設定
    Dim fntge As New Font("Times New Roman", 16, FontStyle.Italic) ' フォントの設定
    Dim fntb As New Font("ＭＳ 明朝", 20, FontStyle.Bold) ' フォントの設定
    Dim fnttb As New Font("ＭＳ Ｐゴシック", 12, FontStyle.Bold) ' フォントの設定
    Dim fnt1 As New Font("ＭＳ Ｐゴシック", 20) ' フォントの設定
    Dim fntt As New Font("ＭＳ Ｐゴシック", 12) ' フォントの設定
    Dim fnte As New Font("Times New Roman", 32, FontStyle.Italic) ' フォントの設定

    ''' <summary>
    ''' pen1b draws fraction bars, root overlines and arcs in the renderers; pen2b draws the figure
    ''' lines in the Zukei methods.
    ''' </summary>
    Dim pen1b As Pen = New Pen(System.Drawing.Color.Black, 1)
    Dim pen2b As Pen = New Pen(System.Drawing.Color.Black, 2)
    Dim pen3b As Pen = New Pen(System.Drawing.Color.Black, 3)
    Dim pen4b As Pen = New Pen(System.Drawing.Color.Black, 4)
    Dim hpen As Pen = New Pen(System.Drawing.Color.Black, 1)
    Dim npen As Pen = New Pen(System.Drawing.Color.Black, 1)
    Dim pen1r As Pen = New Pen(System.Drawing.Color.Red, 1)

    Dim rnd As New System.Random()

    ''' <summary>
    ''' Vertical offsets per slot, copied for indices 1–100. Slot lp holds problem lp, slots 10+lp
    ''' to 30+lp hold its sub-items, and slots 40+lp to 60+lp hold the secondary text lines.
    ''' </summary>
    Public moniti(100) As Integer
    ''' <summary>
    ''' Secondary text per slot, drawn under a problem or sub-item; in the figure layouts some
    ''' entries are instead parsed as integers giving grid or step counts.
    ''' </summary>
    Public monkotas(100) As String
    ''' <summary>
    ''' Declared with indices 0–121, but Load fills only 1–100.
    ''' </summary>
    Public mondai(121) As String
    Public monnum As Integer
    ''' <summary>
    ''' The three active fonts stay Nothing until Load assigns them, so a renderer called earlier
    ''' would pass Nothing to DrawString.
    ''' </summary>
    Dim fonttype1 As Font
    Dim fonttype2 As Font
    Dim fonttype3 As Font
    ''' <summary>
    ''' Layout code per problem. Load compares it against numeric Case values, so with implicit
    ''' conversion each used entry must hold text that converts to a number, or the comparison
    ''' throws.
    ''' </summary>
    Public za(100) As String

    ''' <summary>
    ''' Counts bytes in Shift_JIS: "A" gives 1 and "あ" gives 2. The renderers compare this with the
    ''' character count to tell half-width characters from full-width ones.
    ''' </summary>
    Public Shared Function LenB(ByVal stTarget As String) As Integer
        Return System.Text.Encoding.GetEncoding("Shift_JIS").GetByteCount(stTarget)
    End Function

    ''' <summary>
    ''' Returns the last iLength characters, or the whole string when iLength is larger: "abcde",2
    ''' gives "de" and "ab",5 gives "ab". A negative iLength makes Substring throw.
    ''' </summary>
    Public Shared Function sRight(ByVal stTarget As String, ByVal iLength As Integer) As String
        If Not iLength > stTarget.Length Then
            sRight = stTarget.Substring(stTarget.Length - iLength)
        Else
            sRight = stTarget
        End If
    End Function

    ''' <summary>
    ''' Returns the first iLength characters, or the whole string when iLength is larger: "abcde",2
    ''' gives "ab". A negative iLength makes Substring throw.
    ''' </summary>
    Public Shared Function sLeft(ByVal stTarget As String, ByVal iLength As Integer) As String
        If Not iLength > stTarget.Length Then
            sLeft = stTarget.Substring(0, iLength)
        Else
            sLeft = stTarget
        End If
    End Function

    'プリントボタンをクリックでプリントされる
    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        'プリント文書オブジェクト作成
        'プリント文書オブジェクト作成
        Dim pd As New System.Drawing.Printing.PrintDocument
        'イベントハンドラ追加
        AddHandler pd.PrintPage, _
            New System.Drawing.Printing.PrintPageEventHandler(AddressOf pd_PrintPage)

        'プリントダイアログ
        Dim pdlg As New System.Windows.Forms.PrintDialog
        'プリントダイアログオブジェクトにプリント文書オブジェクトを関連づけIM
        pdlg.Document = pd
        'ページ設定ダイアログオブジェクト
        Dim pgdlg As New System.Windows.Forms.PageSetupDialog
        'ページ設定ダイアログオブジェクトにプリント文書オブジェクトを関連づける
        pgdlg.Document = pd
        'ページ設定ダイアログオブジェクトに規定値（余白の単位1/100インチ指定 0.01インチ=0.254mm）
        pgdlg.PageSettings.Margins.Top = 150
        ' 150 hundredths is 1.5 inches per side. These are only defaults: the page setup dialog
        ' shown after the print dialog can change them, and cancelling either dialog skips
        ' printing.
        pgdlg.PageSettings.Margins.Bottom = 150
        pgdlg.PageSettings.Margins.Right = 150
        pgdlg.PageSettings.Margins.Left = 150

        'プリントダイアログ表示
        If pdlg.ShowDialog() = System.Windows.Forms.DialogResult.OK Then
            'ページ設定ダイアログ表示
            If pgdlg.ShowDialog() = System.Windows.Forms.DialogResult.OK Then
                'プリント開始
                pd.Print()
            End If
        End If
    End Sub

    'プリント
    Private Sub pd_PrintPage(ByVal sender As Object, ByVal e As System.Drawing.Printing.PrintPageEventArgs)

        ' MarginBounds is the page minus the margins, in hundredths of an inch.
        Dim mm1 As System.Drawing.Rectangle
        'マージン
        mm1 = e.MarginBounds
        ' Stretches img to the margin rectangle, so the print takes the rectangle's proportions
        ' rather than img's 1300:1935. On A4 with 1.5-inch margins the area is about 527×869, a
        ' slightly narrower ratio.
        e.Graphics.DrawImage(img, mm1)

        '次のページがあるか確認
        e.HasMorePages = False
    End Sub

    ''' <summary>
    ''' Draws "{" into a 30×60 white tile, then stretches the tile onto img3 at a fixed width of 30
    ''' and a height of bai. The offsets −10 and −13 align the brace with the text origin, and the
    ''' white tile hides whatever lies under it.
    ''' </summary>
    Sub kakko(ByVal xx As Integer, ByVal yy As Integer, ByVal bai As Integer) '年 大括弧の処理
        Dim img33 As New Bitmap(30, 60)
        Dim g33 As Graphics = Graphics.FromImage(img33)
        g33.FillRectangle(Brushes.White, 0, 0, 30, 60)
        g33.DrawString("{", fntc, Brushes.Black, 0, 0)

        g3.DrawImage(img33, xx - 10, yy - 13, 30, bai)
        g33.Dispose()
        img33.Dispose()
    End Sub

    ''' <summary>
    ''' Same brace drawing as kakko, but onto the main sheet img through g.
    ''' </summary>
    Sub gkakko(ByVal xx As Integer, ByVal yy As Integer, ByVal bai As Integer) '年 大括弧の処理
        Dim img33 As New Bitmap(30, 60)
        Dim g33 As Graphics = Graphics.FromImage(img33)
        g33.FillRectangle(Brushes.White, 0, 0, 30, 60)
        g33.DrawString("{", fntc, Brushes.Black, 0, 0)

        g.DrawImage(img33, xx - 10, yy - 13, 30, bai)
        g33.Dispose()
        img33.Dispose()
    End Sub
    ''' <summary>
    ''' Renders st on img starting at (xx,yy) by consuming the string from the front, and advances x
    ''' in pixels and y in half-width units. A line wraps once y reaches 2·su or x passes 27·su;
    ''' with su = 20 that is 40 units or 540 px, and the next line starts 40 px lower.
    ''' </summary>
    Sub gyou2(ByVal xx As Integer, ByVal yy As Integer, ByVal st As String, ByVal su As Integer) '問題

        Dim i As Integer
        Dim j As Integer
        Dim dyy As Integer = 40
        ' The 12 px shift makes a fraction numerator, drawn at yy−12, sit at the caller's y, with
        ' the denominator at yy+11 and the bar at yy+13.
        yy = 12 + yy
        Dim x As Integer
        Dim y As Integer
        Dim not1 As Integer
        Dim sx As Integer
        Dim sy As Integer
        Dim ss As String
        ' Scratch tile for brackets; it is pasted at 50×200, so each bracket is drawn twice its
        ' font height.
        Dim img33 As New Bitmap(50, 100)
        Dim g33 As Graphics = Graphics.FromImage(img33)
        Dim bun As Integer
        Dim bun1 As Integer
        ' Set by the Þ marker and cleared by Ý. It is read only when drawing plain
        ' fraction-denominator characters, which drop 4 px (yy+15 instead of yy+11) while it is
        ' on, and it stays on across later fractions until cleared.
        Dim subscript As Boolean '下付き
        Dim k As Integer
        Dim l As Integer
        Dim l1 As Integer
        Dim lp As Integer
        Dim s22 As String
        Dim s23 As String
        Dim s24 As Integer
        Dim ma As Integer
        Dim ma1 As Integer
        Dim wa As Integer
        Dim wa1 As Integer
        Dim res As Integer
        subscript = False
        x = 0
        y = 0
        ' VB evaluates the upper bound once, so the loop runs for the original length. Each pass
        ' removes the current character at the end; multi-character tokens also remove their
        ' payload and append spaces so later Left and Remove calls stay in range, and the spare
        ' passes just draw those spaces.
        For i = 1 To st.Length
            ' Marker characters draw nothing and move neither x nor y.
            If Microsoft.VisualBasic.Left(st, 1) = "Þ" Then
                subscript = True
            ElseIf Microsoft.VisualBasic.Left(st, 1) = "Ý" Then
                subscript = False
            ElseIf Microsoft.VisualBasic.Left(st, 1) >= "a" And Microsoft.VisualBasic.Left(st, i) < "{" Then
                ' Letters are drawn in the italic letter font 4 px above the baseline, and take 22
                ' px for the wide m and w and 15 px otherwise.
                g.DrawString(Microsoft.VisualBasic.Left(st, 1), fonttype3, Brushes.Black, xx + x, yy - 6 + 2)
                '縦幅入れる
                If Microsoft.VisualBasic.Left(st, 1) = "m" Or Microsoft.VisualBasic.Left(st, 1) = "w" Then
                    x = x + 22
                Else
                    x = x + 15
                End If
                y = y + 1
            ElseIf Microsoft.VisualBasic.Left(st, 1) = "~" Then
                ' The small digit is drawn on the baseline here. The Ò and Ó cases below draw the
                ' same small 2 or 3 raised 12 px.
                g.DrawString("3", fonttype2, Brushes.Black, xx + x + 3, yy)
                x = x + 12
                y = y + 1
            ElseIf Microsoft.VisualBasic.Left(st, 1) = "Í" Then
                'ALTかっこ
                g33.FillRectangle(Brushes.White, 0, 0, 50, 100)
                g33.DrawString("(", fonttype1, Brushes.Black, -7, 0)
                g.DrawImage(img33, xx + x + 5, yy - 12, 50, 200)
                x = x + 11
                y = y + 1
            ElseIf Microsoft.VisualBasic.Left(st, 1) = "Ì" Then
                'ALTかっこ
                g33.FillRectangle(Brushes.White, 0, 0, 50, 100)
                g33.DrawString(")", fonttype1, Brushes.Black, -4, 0)
                g.DrawImage(img33, xx + x + 3, yy - 12, 50, 200)
                ' Closing brackets advance 14−5+3 = 12 px, one px more than opening ones.
                x = x + 14 - 5 + 3
                y = y + 1
            ElseIf Microsoft.VisualBasic.Left(st, 1) = "Ú" Then
                'ALTかっこ
                g33.FillRectangle(Brushes.White, 0, 0, 50, 100)
                g33.DrawString("{", fonttype1, Brushes.Black, -7, 0)
                g.DrawImage(img33, xx + x + 5, yy - 12, 50, 200)
                x = x + 11
                y = y + 1
            ElseIf Microsoft.VisualBasic.Left(st, 1) = "Ù" Then
                'ALTかっこ
                g33.FillRectangle(Brushes.White, 0, 0, 50, 100)
                g33.DrawString("}", fonttype1, Brushes.Black, -4, 0)
                g.DrawImage(img33, xx + x + 3, yy - 12, 50, 200)
                x = x + 14 - 5 + 3
                y = y + 1
            ElseIf Microsoft.VisualBasic.Left(st, 1) = "&" Then
                ' Square root group &…&: the payload runs up to the closing marker, and if that
                ' marker is missing, IndexOf gives −1 and Left throws. The closing marker is left
                ' at the front of st for the final Remove. For "&12&" the payload is "12", x grows
                ' by 2·16+24 = 56, y by 3, and the overline covers the last 32 px.
                st = st.Remove(0, 1) + "   "
                ma = st.IndexOf("&")
                s22 = Microsoft.VisualBasic.Left(st, ma)
                s23 = ""
                For lp = 1 To s22.Length + 2
                    s23 = s23 + " "
                Next
                st = st.Remove(0, ma) + s23
                g.DrawString("√", fonttype1, Brushes.Black, xx + x + 3, yy)
                g.DrawString(s22, fonttype1, Brushes.Black, xx + x + 3 + 19, yy)
                x = x + (s22.Length * 16) + 24
                y = y + s22.Length + 1
                g.DrawLine(pen1b, xx + x - (s22.Length * 16), yy + 1, xx + x, yy + 1)
            ElseIf Microsoft.VisualBasic.Left(st, 1) = "@" Then
                ' Group @…@ is drawn as one string at 16 px per character. The wrap test runs only
                ' after the whole group, so a group is never split across lines.
                st = st.Remove(0, 1) + "   "
                ma = st.IndexOf("@")
                s22 = Microsoft.VisualBasic.Left(st, ma)
                s23 = ""
                For lp = 1 To s22.Length + 2
                    s23 = s23 + " "
                Next
                st = st.Remove(0, ma) + s23
                g.DrawString(s22, fonttype1, Brushes.Black, xx + x + 3, yy)
                x = x + s22.Length * 16
                y = y + s22.Length
            ElseIf Microsoft.VisualBasic.Left(st, 1) = "¢" Then
                ' Same as the @ group, plus an arc over it. The arc's box starts len·8+8 px left
                ' of the new x and is 24 px wide, so it centres about 4 px right of the group's
                ' midpoint, which matches the 3 px drawing offset. Angles 185–355 give the upper
                ' half because GDI+ measures angles clockwise.
                st = st.Remove(0, 1) + "   "
                ma = st.IndexOf("¢")
                s22 = Microsoft.VisualBasic.Left(st, ma)
                s23 = ""
                For lp = 1 To s22.Length + 2
                    s23 = s23 + " "
                Next
                st = st.Remove(0, ma) + s23
                g.DrawString(s22, fonttype1, Brushes.Black, xx + x + 3, yy)
                x = x + s22.Length * 16
                y = y + s22.Length
                g.DrawArc(pen1b, xx + x - s22.Length * 8 - 8, yy - 2, 24, 10, 185, 170)
            ElseIf Microsoft.VisualBasic.Left(st, 1) = "Æ" Then
                ' Plus and minus drawn 10 px apart form a stacked ± that is 17 px wide.
                g.DrawString("+", fonttype1, Brushes.Black, xx + x + 3, yy - 2)
                g.DrawString("-", fonttype1, Brushes.Black, xx + x + 3, yy + 8)
                x = x + 17
                y = y + 1
            ElseIf Microsoft.VisualBasic.Left(st, 1) = "^" Then
                g.DrawString("2", fonttype2, Brushes.Black, xx + x + 3, yy)
                x = x + 12
                y = y + 1
            ElseIf Microsoft.VisualBasic.Left(st, 1) = "Ò" Then
                g.DrawString("2", fonttype2, Brushes.Black, xx + x + 3, yy - 12)
                x = x + 12
                y = y + 1
            ElseIf Microsoft.VisualBasic.Left(st, 1) = "Ó" Then
                g.DrawString("3", fonttype2, Brushes.Black, xx + x + 3, yy - 12)
                x = x + 12
                y = y + 1
            ElseIf Microsoft.VisualBasic.Left(st, 1) = "#" Then
                '分数
                st = st.Remove(0, 1) + "  "
                bun = st.IndexOf("/")
                s22 = Microsoft.VisualBasic.Left(st, bun)
                st = st.Remove(0, bun + 1) + "                   　  "
                bun = st.IndexOf("#")
                s23 = Microsoft.VisualBasic.Left(st, bun)
                st = st.Remove(0, bun) + "                    　 "
                x = x + 2
                ' A numerator of "0" is drawn as a lone 0, and a denominator of "1" draws the
                ' numerator alone, with no bar.
                If s22 = "0" Then
                    g.DrawString("0", fonttype1, Brushes.Black, xx + x, yy)
                    x = x + 15
                    y = y + 1
                ElseIf s23 = "1" Then
                    g.DrawString(s22, fonttype1, Brushes.Black, xx + x, yy)
                    x = x + s22.Length * 15
                    y = y + s22.ToString.Length
                Else
                    If s22.ToString.Length < s23.ToString.Length Then
                        ' The numerator is shorter, so it shifts right by 7 px per missing
                        ' character to centre over the denominator. For "#1/12#", sx = 7, the bar
                        ' runs from x+5 to x+44, and x advances 43.
                        sx = (s23.ToString.Length - s22.ToString.Length) * 7
                        sy = xx + x + 5
                        not1 = 0
                        wa = 0
                        wa1 = 0
                        bun1 = 0
                        ma1 = 0
                        For l = 0 To s22.Length - 1
                            ' A root in the numerator draws the radical and records s24, where the
                            ' overline starts, and l1, the character count from the √ to the end,
                            ' which sets the overline length when no sign follows.
                            If s22.Substring(l, 1) = "√" Then
                                g.DrawString("√", fonttype1, Brushes.Black, sy + sx, yy - 12)
                                wa = sy + 15 + 5
                                sy = sy + 15 + 2
                                not1 = 6
                                bun1 = 2
                                s24 = sy
                                l1 = s22.Length - s22.IndexOf("√")
                            ElseIf s22.Substring(l, 1) = "Æ" Then
                                g.DrawString("+", fonttype1, Brushes.Black, sy + sx, yy - 14)
                                g.DrawString("-", fonttype1, Brushes.Black, sy + sx, yy - 4)
                                sy = sy + 14
                            ElseIf s22.Substring(l, 1) = "^" Then
                                g.DrawString("2", fonttype2, Brushes.Black, sy + sx + 4, yy - 12)
                                sy = sy + 10
                            ElseIf (s22.Substring(l, 1) >= "a" And s22.Substring(l, 1) <= "z") Then
                                g.DrawString(s22.Substring(l, 1), fonttype3, Brushes.Black, sy + sx, yy - 12 - 5 + 2)
                                sy = sy + 14
                            Else
                                g.DrawString(s22.Substring(l, 1), fonttype1, Brushes.Black, sy + sx, yy - 12)
                                sy = sy + 14
                            End If
                            ' After a root, each + or − resets ma1 to 5 px into that sign's cell,
                            ' so the overline stops at the last such sign rather than running to
                            ' the end of the numerator.
                            If not1 = 6 Then
                                If s22.Substring(l, 1) = "+" Or s22.Substring(l, 1) = "-" Then
                                    ma1 = sy + 5 - 14
                                End If
                            End If
                        Next l
                        If s22.IndexOf("√") >= 0 Then
                            g.DrawLine(pen1b, s24 + sx, yy - 11, If(ma1 > 0, ma1 + sx, s24 + sx + 15 * l1 - 7), yy - 11)
                        End If

                        For l = 0 To s23.Length - 1
                            If s23.Substring(l, 1) >= "a" And s23.Substring(l, 1) <= "z" Then
                                ' Denominator characters sit at a fixed 15 px pitch from x+5, one
                                ' row below the numerator.
                                g.DrawString(s23.Substring(l, 1), fonttype3, Brushes.Black, xx + x + 5 + 15 * l, 23 + yy - 12 - 5 + 2)
                            ElseIf s23.Substring(l, 1) = "^" Then
                                g.DrawString("2", fonttype2, Brushes.Black, xx + x + 5 + 15 * l, 23 + yy - 12 + 2)
                            ElseIf s23.Substring(l, 1) = "ß" Then
                                ' ß and á draw a radical in the denominator with an overline 10 or
                                ' 25 px long starting 25 px right of the glyph, and they switch
                                ' subscript on, so the denominator characters after them drop 4
                                ' px.
                                g.DrawString("√", fonttype1, Brushes.Black, xx + x + 5 + 15 * l, 23 + yy - 8)
                                subscript = True
                                g.DrawLine(pen1b, xx + x + 15 + 15 * (l + 1), 25 + yy - 9, xx + x + 15 + 15 * (l + 1) + 10, 25 + yy - 9)
                            ElseIf s23.Substring(l, 1) = "á" Then
                                g.DrawString("√", fonttype1, Brushes.Black, xx + x + 5 + 15 * l, 23 + yy - 8)
                                subscript = True
                                g.DrawLine(pen1b, xx + x + 15 + 15 * (l + 1), 25 + yy - 9, xx + x + 15 + 15 * (l + 1) + 25, 25 + yy - 9)
                            Else
                                If subscript = False Then
                                    g.DrawString(s23.Substring(l, 1), fonttype1, Brushes.Black, xx + x + 5 + 15 * l, 23 + yy - 12)
                                Else
                                    g.DrawString(s23.Substring(l, 1), fonttype1, Brushes.Black, xx + x + 5 + 15 * l, 23 + yy - 8)
                                End If
                            End If
                        Next
                        ' The bar is 13 px per denominator character plus 5, and extends 13 px
                        ' past that.
                        sx = (s23.ToString.Length * 13) + 5
                        g.DrawLine(pen1b, xx + x + 5, 25 + yy - 12, xx + x + sx + 7 + 6, 25 + yy - 12)
                        x = x + sx + 7 + 5
                        y = y + s23.ToString.Length + 1
                    Else
                        ' The numerator is at least as long, so the denominator shifts by sx plus
                        ' bun1 (2 after a root). For "#12/5#" the denominator moves 7 px, the bar
                        ' runs from x+5 to x+40, and x advances 40.
                        sx = (s22.ToString.Length - s23.ToString.Length) * 7
                        sy = xx + x + 5
                        not1 = 0
                        wa = 0
                        wa1 = 0
                        bun1 = 0
                        ma1 = 0
                        For l = 0 To s22.Length - 1
                            If s22.Substring(l, 1) = "√" Then
                                g.DrawString("√", fonttype1, Brushes.Black, sy, yy - 12)
                                wa = sy + 15 + 5
                                sy = sy + 14 + 3
                                not1 = 6
                                bun1 = 2
                            ElseIf s22.Substring(l, 1) = "Æ" Then
                                g.DrawString("+", fonttype1, Brushes.Black, sy, yy - 14)
                                g.DrawString("-", fonttype1, Brushes.Black, sy, yy - 4)
                                sy = sy + 14
                            ElseIf s22.Substring(l, 1) = "^" Then
                                g.DrawString("2", fonttype2, Brushes.Black, sy + 4, yy - 12)
                                sy = sy + 10
                            ElseIf s22.Substring(l, 1) >= "a" And s22.Substring(l, 1) <= "z" Then
                                g.DrawString(s22.Substring(l, 1), fonttype3, Brushes.Black, sy, yy - 12 - 5 + 2)
                                sy = sy + 14
                            Else
                                g.DrawString(s22.Substring(l, 1), fonttype1, Brushes.Black, sy, yy - 12)
                                sy = sy + 14
                            End If
                            If not1 = 6 Then
                                If s22.Substring(l, 1) = "+" Or s22.Substring(l, 1) = "-" Then
                                    ma1 = sy + 5 - 14
                                End If
                            End If
                        Next l
                        ' The overline starts at wa, just after the radical, and ends at the last
                        ' sign after the root if there is one before the end, otherwise at sy+5.
                        If not1 = 6 Then
                            ma = sy + 5
                            If ma > ma1 And ma1 > 0 Then
                                g.DrawLine(pen1b, wa, yy - 11, ma1, yy - 11)
                            Else
                                g.DrawLine(pen1b, wa, yy - 11, ma, yy - 11)
                            End If
                        End If

                        For l = 0 To s23.Length - 1
                            If s23.Substring(l, 1) >= "a" And s23.Substring(l, 1) <= "z" Then
                                g.DrawString(s23.Substring(l, 1), fonttype3, Brushes.Black, xx + x + 5 + sx + bun1 + 15 * l, 23 + yy - 12 - 5 + 2)
                            ElseIf s23.Substring(l, 1) = "^" Then
                                g.DrawString("2", fonttype2, Brushes.Black, xx + x + 5 + sx + bun1 + 15 * l, 23 + yy - 12 + 2)
                            ElseIf s23.Substring(l, 1) = "ß" Then
                                g.DrawString("√", fonttype1, Brushes.Black, xx + x + 5 + sx + bun1 + 15 * l, 23 + yy - 8)
                                subscript = True
                                g.DrawLine(pen1b, xx + x + 15 + sx + bun1 + 15 * (l + 1), 25 + yy - 9, xx + x + 15 + sx + bun1 + 15 * (l + 1) + 10, 25 + yy - 9)
                            ElseIf s23.Substring(l, 1) = "á" Then
                                g.DrawString("√", fonttype1, Brushes.Black, xx + x + 5 + sx + bun1 + 15 * l, 23 + yy - 8)
                                subscript = True
                                g.DrawLine(pen1b, xx + x + 15 + sx + bun1 + 15 * (l + 1), 25 + yy - 9, xx + x + 15 + sx + bun1 + 15 * (l + 1) + 25, 25 + yy - 9)
                            Else
                                If subscript = False Then
                                    g.DrawString(s23.Substring(l, 1), fonttype1, Brushes.Black, xx + x + 5 + sx + bun1 + 15 * l, 23 + yy - 12)
                                Else
                                    g.DrawString(s23.Substring(l, 1), fonttype1, Brushes.Black, xx + x + 5 + sx + bun1 + 15 * l, 23 + yy - 8)
                                End If
                            End If
                        Next
                        ' The bar grows by not1 (6) when the numerator holds a root, so it still
                        ' covers the widened numerator.
                        sx = (s22.ToString.Length * 14) + 5
                        g.DrawLine(pen1b, xx + x + 5, 25 + yy - 12, xx + x + sx + 7 + not1, 25 + yy - 12)
                        x = x + sx + 7 + 5 + not1 - 5
                        y = y + s22.ToString.Length + 1
                    End If
                End If
            Else
                ' Ordinary character: a single-byte one in Shift_JIS takes 14 px and 1 unit; a
                ' double-byte one takes 28 px and 2 units, except ° which takes only 12 px but
                ' still counts 2 units.
                g.DrawString(Microsoft.VisualBasic.Left(st, 1), fonttype1, Brushes.Black, xx + x, yy)

                If Microsoft.VisualBasic.Left(st, 1).Length = LenB(Microsoft.VisualBasic.Left(st, 1)) Then
                    x = x + 14   '全角文字はマイナス把握
                    y = y + 1
                Else
                    If Microsoft.VisualBasic.Left(st, 1) = "°" Then
                        x = x + 12
                    Else
                        x = x + 28   '全角文字はマイナス把握
                    End If
                    y = y + 2
                End If
            End If
            ' With su = 18, a wrap happens once y reaches 36 units or x passes 486 px. The test
            ' runs after whole tokens, so fractions and groups stay on one line.
            If (y >= su * 2 Or x > 27 * su) Then
                ' A period or comma that would start the next line is drawn at the end of this one
                ' instead. Removing the current character here leaves the punctuation at the
                ' front, and the Remove below then drops it; the added space keeps the length.
                If Mid(st, 2, 1) = "。" Or Mid(st, 2, 1) = "，" Or Mid(st, 2, 1) = "," Or Mid(st, 2, 1) = "｡" Then
                    g.DrawString(Mid(st, 2, 1), fonttype1, Brushes.Black, xx + x, yy)
                    st = st + " "
                    st = st.Remove(0, 1)
                End If
                sx = x
                y = 0
                yy = yy + dyy
                x = 0
            End If
            ' Consumes the character or closing marker just handled.
            st = st.Remove(0, 1)
        Next
        g33.Dispose()
        img33.Dispose()
    End Sub

    ''' <summary>
    ''' Uses the same character rules as gyou2 but draws onto img3 through g3. It has no Þ and Ý
    ''' markers and no ß and á denominator radicals, so denominator characters are never lowered
    ''' here.
    ''' </summary>
    Sub gyou23(ByVal xx As Integer, ByVal yy As Integer, ByVal st As String, ByVal su As Integer) '問題

        Dim i As Integer
        Dim j As Integer
        Dim dyy As Integer = 40
        yy = 12 + yy
        Dim x As Integer
        Dim y As Integer
        Dim not1 As Integer
        Dim sx As Integer
        Dim sy As Integer
        Dim ss As String
        Dim img33 As New Bitmap(50, 100)
        Dim g33 As Graphics = Graphics.FromImage(img33)
        Dim bun As Integer
        Dim bun1 As Integer
        Dim subscript As Boolean '下付き
        Dim k As Integer
        Dim l As Integer
        Dim l1 As Integer
        Dim lp As Integer
        Dim s22 As String
        Dim s23 As String
        Dim s24 As String
        Dim ma As Integer
        Dim ma1 As Integer
        Dim wa As Integer
        Dim wa1 As Integer
        Dim res As Integer
        x = 0
        y = 0
        ' As in gyou2, the pass count is fixed at the starting length, and the spaces appended by
        ' tokens fill the spare passes.
        For i = 1 To st.Length
            ' Only a to z reach the italic letter branch here.
            If (Microsoft.VisualBasic.Left(st, 1) >= "a" And Microsoft.VisualBasic.Left(st, 1) <= "z") Then
                g3.DrawString(Microsoft.VisualBasic.Left(st, 1), fonttype3, Brushes.Black, xx + x, yy - 6 + 2)
                '縦幅入れる
                If Microsoft.VisualBasic.Left(st, 1) = "m" Or Microsoft.VisualBasic.Left(st, 1) = "w" Then
                    x = x + 22
                Else
                    x = x + 15
                End If
                y = y + 1
            ElseIf Microsoft.VisualBasic.Left(st, 1) = "~" Then
                g3.DrawString("3", fonttype2, Brushes.Black, xx + x + 3, yy)
                x = x + 12
                y = y + 1
            ElseIf Microsoft.VisualBasic.Left(st, 1) = "Í" Then
                'ALTかっこ
                g33.FillRectangle(Brushes.White, 0, 0, 50, 100)
                g33.DrawString("(", fonttype1, Brushes.Black, -7, 0)
                g3.DrawImage(img33, xx + x + 5, yy - 12, 50, 200)
                x = x + 11
                y = y + 1
            ElseIf Microsoft.VisualBasic.Left(st, 1) = "Ì" Then
                'ALTかっこ
                g33.FillRectangle(Brushes.White, 0, 0, 50, 100)
                g33.DrawString(")", fonttype1, Brushes.Black, -4, 0)
                g3.DrawImage(img33, xx + x + 3, yy - 12, 50, 200)
                x = x + 14 - 5 + 3
                y = y + 1
            ElseIf Microsoft.VisualBasic.Left(st, 1) = "Ú" Then
                'ALTかっこ
                g33.FillRectangle(Brushes.White, 0, 0, 50, 100)
                g33.DrawString("{", fonttype1, Brushes.Black, -7, 0)
                g3.DrawImage(img33, xx + x + 5, yy - 12, 50, 200)
                x = x + 11
                y = y + 1
            ElseIf Microsoft.VisualBasic.Left(st, 1) = "Ù" Then
                'ALTかっこ
                g33.FillRectangle(Brushes.White, 0, 0, 50, 100)
                g33.DrawString("}", fonttype1, Brushes.Black, -4, 0)
                g3.DrawImage(img33, xx + x + 3, yy - 12, 50, 200)
                x = x + 14 - 5 + 3
                y = y + 1
            ElseIf Microsoft.VisualBasic.Left(st, 1) = "&" Then
                st = st.Remove(0, 1) + "   "
                ma = st.IndexOf("&")
                s22 = Microsoft.VisualBasic.Left(st, ma)
                s23 = ""
                For lp = 1 To s22.Length + 2
                    s23 = s23 + " "
                Next
                st = st.Remove(0, ma) + s23
                g3.DrawString("√", fonttype1, Brushes.Black, xx + x + 3, yy)
                g3.DrawString(s22, fonttype1, Brushes.Black, xx + x + 3 + 19, yy)
                x = x + (s22.Length * 16) + 24
                y = y + s22.Length + 1
                g3.DrawLine(pen1b, xx + x - (s22.Length * 16), yy + 1, xx + x, yy + 1)
            ElseIf Microsoft.VisualBasic.Left(st, 1) = "@" Then
                st = st.Remove(0, 1) + "   "
                ma = st.IndexOf("@")
                s22 = Microsoft.VisualBasic.Left(st, ma)
                s23 = ""
                For lp = 1 To s22.Length + 2
                    s23 = s23 + " "
                Next
                st = st.Remove(0, ma) + s23
                g3.DrawString(s22, fonttype1, Brushes.Black, xx + x + 3, yy)
                x = x + s22.Length * 16
                y = y + s22.Length
            ElseIf Microsoft.VisualBasic.Left(st, 1) = "¢" Then
                st = st.Remove(0, 1) + "   "
                ma = st.IndexOf("¢")
                s22 = Microsoft.VisualBasic.Left(st, ma)
                s23 = ""
                For lp = 1 To s22.Length + 2
                    s23 = s23 + " "
                Next
                st = st.Remove(0, ma) + s23
                g3.DrawString(s22, fonttype1, Brushes.Black, xx + x + 3, yy)
                x = x + s22.Length * 16
                y = y + s22.Length
                g3.DrawArc(pen1b, xx + x - s22.Length * 8 - 8, yy - 2, 24, 10, 185, 170)
            ElseIf Microsoft.VisualBasic.Left(st, 1) = "Æ" Then
                g3.DrawString("+", fonttype1, Brushes.Black, xx + x + 3, yy - 2)
                g3.DrawString("-", fonttype1, Brushes.Black, xx + x + 3, yy + 8)
                x = x + 17
                y = y + 1
            ElseIf Microsoft.VisualBasic.Left(st, 1) = "^" Then
                g3.DrawString("2", fonttype2, Brushes.Black, xx + x + 3, yy)
                x = x + 12
                y = y + 1
            ElseIf Microsoft.VisualBasic.Left(st, 1) = "Ò" Then
                g3.DrawString("2", fonttype2, Brushes.Black, xx + x + 3, yy - 12)
                x = x + 12
                y = y + 1
            ElseIf Microsoft.VisualBasic.Left(st, 1) = "Ó" Then
                g3.DrawString("3", fonttype2, Brushes.Black, xx + x + 3, yy - 12)
                x = x + 12
                y = y + 1
            ElseIf Microsoft.VisualBasic.Left(st, 1) = "#" Then
                ' Parses #num/den# exactly as gyou2 does, with the same dependence on "/" and a
                ' closing "#" being present.
                st = st.Remove(0, 1) + "  "
                bun = st.IndexOf("/")
                s22 = Microsoft.VisualBasic.Left(st, bun)
                st = st.Remove(0, bun + 1) + "                   　  "
                bun = st.IndexOf("#")
                s23 = Microsoft.VisualBasic.Left(st, bun)
                st = st.Remove(0, bun) + "                    　 "
                x = x + 2
                If s22 = "0" Then
                    g3.DrawString("0", fonttype1, Brushes.Black, xx + x, yy)
                    x = x + 15
                    y = y + 1
                ElseIf s23 = "1" Then
                    g3.DrawString(s22, fonttype1, Brushes.Black, xx + x, yy)
                    x = x + s22.Length * 15
                    y = y + s22.ToString.Length
                Else
                    If s22.ToString.Length < s23.ToString.Length Then
                        sx = (s23.ToString.Length - s22.ToString.Length) * 7
                        sy = xx + x + 5
                        not1 = 0
                        wa = 0
                        wa1 = 0
                        bun1 = 0
                        ma1 = 0
                        For l = 0 To s22.Length - 1
                            If s22.Substring(l, 1) = "√" Then
                                g3.DrawString("√", fonttype1, Brushes.Black, sy + sx, yy - 12)
                                wa = sy + 15 + 5
                                sy = sy + 14 + 3
                                not1 = 6
                                bun1 = 2
                            ElseIf s22.Substring(l, 1) = "Æ" Then
                                g3.DrawString("+", fonttype1, Brushes.Black, sy + sx, yy - 14)
                                g3.DrawString("-", fonttype1, Brushes.Black, sy + sx, yy - 4)
                                sy = sy + 14
                            ElseIf s22.Substring(l, 1) = "^" Then
                                g3.DrawString("2", fonttype2, Brushes.Black, sy + sx + 4, yy - 12)
                                sy = sy + 10
                            ElseIf (s22.Substring(l, 1) >= "a" And s22.Substring(l, 1) <= "z") Then
                                g3.DrawString(s22.Substring(l, 1), fonttype3, Brushes.Black, sy + sx, yy - 12 - 5 + 2)
                                sy = sy + 14
                            Else
                                g3.DrawString(s22.Substring(l, 1), fonttype1, Brushes.Black, sy + sx, yy - 12)
                                sy = sy + 14
                            End If
                            If not1 = 6 Then
                                If s22.Substring(l, 1) = "+" Or s22.Substring(l, 1) = "-" Then
                                    ma1 = sy + 5 - 14
                                End If
                            End If
                        Next l
                        If s22.IndexOf("√") >= 0 Then
                            ' The overline starts 3 px before wa plus the centring shift, and ends
                            ' at the last sign after the root or at 15 px per character from the √
                            ' onward, less 7.
                            g3.DrawLine(pen1b, wa - 3 + sx, yy - 11, If(ma1 > 0, ma1 + sx, wa - 3 + sx + 15 * (s22.Length - s22.IndexOf("√")) - 7), yy - 11)
                        End If

                        ' Denominator characters here keep a fixed vertical position, since this
                        ' method has no subscript shift.
                        For l = 0 To s23.Length - 1
                            If s23.Substring(l, 1) >= "a" And s23.Substring(l, 1) <= "z" Then
                                g3.DrawString(s23.Substring(l, 1), fonttype3, Brushes.Black, xx + x + 5 + 15 * l, 23 + yy - 12 - 5 + 2)
                            ElseIf s23.Substring(l, 1) = "^" Then
                                g3.DrawString("2", fonttype2, Brushes.Black, xx + x + 5 + 15 * l, 23 + yy - 12 + 2)
                            Else
                                g3.DrawString(s23.Substring(l, 1), fonttype1, Brushes.Black, xx + x + 5 + 15 * l, 23 + yy - 12)
                            End If
                        Next
                        sx = (s23.ToString.Length * 13) + 5
                        g3.DrawLine(pen1b, xx + x + 5, 25 + yy - 12, xx + x + sx + 7 + 6, 25 + yy - 12)
                        x = x + sx + 7 + 5
                        y = y + s23.ToString.Length + 1
                    Else
                        sx = (s22.ToString.Length - s23.ToString.Length) * 7
                        sy = xx + x + 5
                        not1 = 0
                        wa = 0
                        wa1 = 0
                        bun1 = 0
                        ma1 = 0
                        For l = 0 To s22.Length - 1
                            If s22.Substring(l, 1) = "√" Then
                                g3.DrawString("√", fonttype1, Brushes.Black, sy, yy - 12)
                                wa = sy + 15 + 5
                                sy = sy + 14 + 3
                                not1 = 6
                                bun1 = 2
                            ElseIf s22.Substring(l, 1) = "Æ" Then
                                g3.DrawString("+", fonttype1, Brushes.Black, sy, yy - 14)
                                g3.DrawString("-", fonttype1, Brushes.Black, sy, yy - 4)
                                sy = sy + 14
                            ElseIf s22.Substring(l, 1) = "^" Then
                                g3.DrawString("2", fonttype2, Brushes.Black, sy + 4, yy - 12)
                                sy = sy + 10
                            ElseIf s22.Substring(l, 1) >= "a" And s22.Substring(l, 1) <= "z" Then
                                g3.DrawString(s22.Substring(l, 1), fonttype3, Brushes.Black, sy, yy - 12 - 5 + 2)
                                sy = sy + 14
                            Else
                                g3.DrawString(s22.Substring(l, 1), fonttype1, Brushes.Black, sy, yy - 12)
                                sy = sy + 14
                            End If
                            If not1 = 6 Then
                                If s22.Substring(l, 1) = "+" Or s22.Substring(l, 1) = "-" Then
                                    ma1 = sy + 5 - 14
                                End If
                            End If
                        Next l
                        If not1 = 6 Then
                            ma = sy + 5
                            If ma > ma1 And ma1 > 0 Then
                                g3.DrawLine(pen1b, wa, yy - 11, ma1, yy - 11)
                            Else
                                g3.DrawLine(pen1b, wa, yy - 11, ma, yy - 11)
                            End If
                        End If

                        For l = 0 To s23.Length - 1
                            If s23.Substring(l, 1) >= "a" And s23.Substring(l, 1) <= "z" Then
                                g3.DrawString(s23.Substring(l, 1), fonttype3, Brushes.Black, xx + x + 5 + sx + bun1 + 15 * l, 23 + yy - 12 - 5 + 2)
                            ElseIf s23.Substring(l, 1) = "^" Then
                                g3.DrawString("2", fonttype2, Brushes.Black, xx + x + 5 + sx + bun1 + 15 * l, 23 + yy - 12 + 2)
                            Else
                                g3.DrawString(s23.Substring(l, 1), fonttype1, Brushes.Black, xx + x + 5 + sx + bun1 + 15 * l, 23 + yy - 12)
                            End If
                        Next
                        sx = (s22.ToString.Length * 14) + 5
                        g3.DrawLine(pen1b, xx + x + 5, 25 + yy - 12, xx + x + sx + 7 + not1, 25 + yy - 12)
                        x = x + sx + 7 + 5 + not1 - 5
                        y = y + s22.ToString.Length + 1
                    End If
                End If
            Else
                g3.DrawString(Microsoft.VisualBasic.Left(st, 1), fonttype1, Brushes.Black, xx + x, yy)

                If Microsoft.VisualBasic.Left(st, 1).Length = LenB(Microsoft.VisualBasic.Left(st, 1)) Then
                    x = x + 14   '全角文字はマイナス把握
                    y = y + 1
                Else
                    If Microsoft.VisualBasic.Left(st, 1) = "°" Then
                        x = x + 12
                    Else
                        x = x + 28   '全角文字はマイナス把握
                    End If
                    y = y + 2
                End If
            End If
            ' Same wrap and period rule as gyou2, applied to img3.
            If (y >= su * 2 Or x > 27 * su) Then
                If Mid(st, 2, 1) = "。" Or Mid(st, 2, 1) = "，" Or Mid(st, 2, 1) = "," Or Mid(st, 2, 1) = "｡" Then
                    g3.DrawString(Mid(st, 2, 1), fonttype1, Brushes.Black, xx + x, yy)
                    st = st + " "
                    st = st.Remove(0, 1)
                End If
                sx = x
                y = 0
                yy = yy + dyy
                x = 0
            End If
            st = st.Remove(0, 1)
        Next
        g33.Dispose()
        img33.Dispose()
    End Sub

    '図形をクリックするとクリップボードに移動する
    Private Sub PictureBox1_MouseClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles PictureBox1.MouseClick
        Dim rc As DialogResult = MessageBox.Show( _
        "クリックボードにコピーしますか？", "", _
         MessageBoxButtons.YesNo, _
        MessageBoxIcon.Information)
        ' Copies PictureBox1.Image, which Load sets to the reduced canvas rather than the
        ' full-size img. Passing True keeps the data on the clipboard after the program exits.
        If rc = DialogResult.Yes Then
            With PictureBox1
                If .Image IsNot Nothing Then
                    Clipboard.SetDataObject(.Image, True)
                End If
            End With
            MessageBox.Show("クリックボードにコピーしました。")
        End If
    End Sub
    '図形処理
    Sub Zukei1(ByVal x1 As Integer, ByVal x2 As Integer) '図形の作成
        Dim i As Integer
        ' Clearing pic stops the previous problem's figure from showing through the new one.
        pg.FillRectangle(Brushes.White, 0, 0, 600, 600)
        For i = 0 To x2 - 1
            pg.DrawLine(pen2b, 100, 200 + 50 * i, 100 + 70 * (x1 - 1), 200 + 50 * i)
        Next
        For i = 0 To x1 - 1
            pg.DrawLine(pen2b, 100 + 70 * i, 200, 100 + 70 * i, 200 + 50 * (x2 - 1))
        Next
        pg.DrawString("出発", fnt, Brushes.Black, 40, 200 + 50 * (x2 - 1))
        pg.DrawString("終点", fnt, Brushes.Black, 100 + 70 * (x1 - 1), 180)
    End Sub

    ''' <summary>
    ''' Draws x1 steps down to the left from a 40 px landing at (500,200), each 20 px down and 40 px
    ''' across, then a short floor segment and its label. With 3 steps the last tread ends at
    ''' (380,260), and the floor runs from 370 to 380.
    ''' </summary>
    Sub Zukei2(ByVal x1 As Integer) '図形の作成
        Dim i As Integer
        pg.FillRectangle(Brushes.White, 0, 0, 600, 600)
        pg.DrawLine(pen2b, 500, 200, 540, 200)
        For i = 0 To x1 - 1
            pg.DrawLine(pen2b, 500 - 40 * i, 200 + i * 20, 500 - 40 * i, 220 + i * 20)
            pg.DrawLine(pen2b, 500 - 40 * i, 220 + i * 20, 500 - 40 * (i + 1), 220 + i * 20)
        Next
        pg.DrawLine(pen2b, 500 - 40 * (x1 - 1) - 50, 220 + (x1 - 1) * 20, 500 - 40 * x1, 220 + (x1 - 1) * 20)
        pg.DrawString("床", fnt, Brushes.Black, 500 - 40 * (x1 - 1) - 50, 220 + (x1 - 1) * 20)
    End Sub

    ''' <summary>
    ''' Draws the same lattice as Zukei1 and adds a dot marked Ａ at column x4, row x5 (both counted
    ''' from 1). The 8 px dot centres on the point: 2 and 3 give (170,300).
    ''' </summary>
    Sub Zukei3(ByVal x1 As Integer, ByVal x2 As Integer, ByVal x4 As Integer, ByVal x5 As Integer) '図形の作成
        Dim i As Integer
        pg.FillRectangle(Brushes.White, 0, 0, 600, 600)
        For i = 0 To x2 - 1
            pg.DrawLine(pen2b, 100, 200 + 50 * i, 100 + 70 * (x1 - 1), 200 + 50 * i)
        Next
        For i = 0 To x1 - 1
            pg.DrawLine(pen2b, 100 + 70 * i, 200, 100 + 70 * i, 200 + 50 * (x2 - 1))
        Next
        pg.FillEllipse(Brushes.Black, 100 + (x4 - 1) * 70 - 4, 200 + 50 * (x5 - 1) - 4, 8, 8)
        pg.DrawString("Ａ", fnt, Brushes.Black, 100 + (x4 - 1) * 70, 200 + 50 * (x5 - 1))
        pg.DrawString("出発", fnt, Brushes.Black, 40, 200 + 50 * (x2 - 1))
        pg.DrawString("終点", fnt, Brushes.Black, 100 + 70 * (x1 - 1), 180)
    End Sub

    Private Sub Form57_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim lp As Integer
        Dim lp1 As Integer
        Dim tate1 As Integer
        Dim tate2 As Integer
        Dim yoko As Integer
        Dim sinsuu As Integer
        Dim suul As Integer
        Dim suu4 As Integer
        Dim ss As String
        Dim sii As Boolean
        Dim yoko1 As Integer
        Dim type1() As Integer
        Dim moji As Integer
        ' Reads another form's radio button and arrays through its default instance, so Form55
        ' must already hold the data, with at least 100 entries in each array.
        If Form55.RadioButton1.Checked Then
            fonttype1 = fntb
            fonttype2 = fnttb
            fonttype3 = fntccb
        Else
            fonttype1 = fnt
            fonttype2 = fntt
            fonttype3 = fntcc
        End If

        For lp = 1 To 100
            moniti(lp) = Form55.moniti(lp)
            monkotas(lp) = Form55.monkotas(lp)
            za(lp) = Form55.za(lp)
        Next
        For lp = 1 To 100
            mondai(lp) = Form55.mondai(lp)
        Next

        ' A new Bitmap starts fully transparent, so the sheet is filled white before anything is
        ' drawn on it.
        g.FillRectangle(Brushes.White, 0, 0, img.Width, img.Height)

        ' Problems 1–3 fill the left column and 4–6 the right, with rows 645 px apart.
        For lp = 1 To 6
            Select Case lp
                Case 1
                    yoko = 0
                    tate1 = 0
                Case 2
                    yoko = 0
                    tate1 = 645
                Case 3
                    yoko = 0
                    tate1 = 645 + 645
                Case 4
                    yoko = 647 + 6
                    tate1 = 0
                Case 5
                    yoko = 647 + 6
                    tate1 = 645
                Case 6
                    yoko = 647 + 6
                    tate1 = 645 + 645
            End Select
            ' The layout code decides whether a problem has sub-items, a single secondary line, or
            ' one of three figures.
            Select Case za(lp)
                Case 1 To 2  '計算記号が無い場合
                    ' StrConv Wide turns the number into full-width digits, so 1 becomes "１". The
                    ' extra 13 px matches the 12 px shift inside gyou2.
                    g.DrawString(StrConv(lp.ToString, VbStrConv.Wide) + ".", fnt, Brushes.Black, 0 + yoko, moniti(lp) + 13 + tate1)
                    g.DrawString("(1)", fnt, Brushes.Black, 0 + 20 + yoko, moniti(10 + lp) + 13 + tate1)
                    g.DrawString("(2)", fnt, Brushes.Black, 0 + 20 + yoko, moniti(20 + lp) + 13 + tate1)
                    g.DrawString("(3)", fnt, Brushes.Black, 0 + 20 + yoko, moniti(30 + lp) + 13 + tate1)
                    ' The main text wraps at su 20. Sub-items (1)–(3) come from slots 10+lp to
                    ' 30+lp, indented 30 px more, and are each followed by their secondary text at
                    ' moniti(40+lp) to moniti(60+lp).
                    gyou2(0 + 20 + yoko, moniti(lp) + tate1, mondai(lp), 20)
                    gyou2(0 + 20 + 30 + yoko, moniti(10 + lp) + tate1, mondai(10 + lp), 18)
                    gyou2(0 + 20 + 30 + yoko, moniti(40 + lp) + tate1, monkotas(10 + lp), 18)
                    gyou2(0 + 20 + 30 + yoko, moniti(20 + lp) + tate1, mondai(20 + lp), 18)
                    gyou2(0 + 20 + 30 + yoko, moniti(50 + lp) + tate1, monkotas(20 + lp), 18)
                    gyou2(0 + 20 + 30 + yoko, moniti(30 + lp) + tate1, mondai(30 + lp), 18)
                    gyou2(0 + 20 + 30 + yoko, moniti(60 + lp) + tate1, monkotas(30 + lp), 18)

                Case 3  '計算記号がある場合
                    g.DrawString(StrConv(lp.ToString, VbStrConv.Wide) + ".", fnt, Brushes.Black, 0 + yoko, moniti(lp) + 13 + tate1)
                    gyou2(0 + 20 + yoko, moniti(lp) + tate1, mondai(lp), 20)
                    ' Only one secondary line, from monkotas(lp) at offset slot 40+lp.
                    gyou2(0 + 20 + 30 + yoko, moniti(10 + 30 + lp) + tate1, monkotas(lp), 18)
                Case 4  '図形（矩形）がある場合
                    ' Integer.Parse throws on text that is not a whole number. The figure is
                    ' pasted before the problem's text so that its opaque white square cannot hide
                    ' that text.
                    Zukei1(Integer.Parse(monkotas(10 + lp)), Integer.Parse(monkotas(20 + lp))) '図形を生成  1：横の数
                    g.DrawImage(pic, yoko, tate1)
                    g.DrawString(StrConv(lp.ToString, VbStrConv.Wide) + ".", fnt, Brushes.Black, 0 + yoko, moniti(lp) + 13 + tate1)
                    gyou2(0 + 20 + yoko, moniti(lp) + tate1, mondai(lp), 20)
                    gyou2(0 + 20 + 30 + yoko, moniti(40 + lp) + tate1, monkotas(lp), 18)
                Case 5  '図形（煉瓦）がある場合
                    ' The step count comes from monkotas(10+lp).
                    Zukei2(Integer.Parse(monkotas(10 + lp))) '図形を生成  1：横の数
                    g.DrawImage(pic, yoko, tate1)
                    g.DrawString(StrConv(lp.ToString, VbStrConv.Wide) + ".", fnt, Brushes.Black, 0 + yoko, moniti(lp) + 13 + tate1)
                    gyou2(0 + 20 + yoko, moniti(lp) + tate1, mondai(lp), 20)
                    gyou2(0 + 20 + 30 + yoko, moniti(lp + 40) + tate1, monkotas(lp), 18)
                Case 6  '図形（矩形）がある場合
                    ' Columns and rows come from monkotas(10+lp) and monkotas(20+lp), the dot's
                    ' column from monkotas(30+lp), and its row from mondai(10+lp).
                    Zukei3(Integer.Parse(monkotas(10 + lp)), Integer.Parse(monkotas(20 + lp)), Integer.Parse(monkotas(30 + lp)), Integer.Parse(mondai(10 + lp))) '図形を生成  1：横の数
                    g.DrawImage(pic, yoko, tate1)
                    g.DrawString(StrConv(lp.ToString, VbStrConv.Wide) + ".", fnt, Brushes.Black, 0 + yoko, moniti(lp) + 13 + tate1)
                    gyou2(0 + 20 + yoko, moniti(lp) + tate1, mondai(lp), 20)
                    gyou2(0 + 20 + 30 + yoko, moniti(lp + 40) + tate1, monkotas(lp), 18)
            End Select
        Next
        ' Divider in the 3 px gap between the left column, which ends near 650, and the right
        ' column, which starts at 653.
        g.DrawLine(pen1b, 650, 50, 650, 1910)

        '画像を描画したPictureBoxを作成する
        gc.DrawImage(img, 0, 0, 610, 908)
        ' The preview shows only the copy drawn into canvas, so later drawing on img would not
        ' appear until img is drawn into canvas again.
        PictureBox1.Image = canvas
    End Sub
End Class
