' Builds a page of up to six math problems and shows it in PictureBox1. On load it copies item
' positions, layout codes, figure sizes and problem strings from Form45's arrays, and picks bold
' or regular fonts from Form41.RadioButton1. It then draws each section into the 1300x1935 bitmap
' img through g: headings directly, marked-up problem text through gyou2, and grid or staircase
' figures that Zukei1 or Zukei2 render into the shared 600x600 scratch pic before it is stamped
' onto the page. gyou2 walks its string one character at a time, reads single marker characters as
' exponents, stacked fractions, roots, tall brackets and verbatim runs, and wraps lines by a width
' budget. The finished image can be printed on one page or copied to the clipboard, and
' fonttype1–3 must be set by Form46_Load before any text routine runs.
Imports System.Text
Imports System.Drawing.Drawing2D
Public Class Form46
    Dim memoryImage As Bitmap
    Public canvas As New Bitmap(1300, 1935) 'メモリ上のキャンバス
    Public gc As Graphics = Graphics.FromImage(canvas) 'キャンバスを描くGraphics
    ''' <summary>
    ''' The page itself: Form46_Load clears it to white, draws every section into it through g, and
    ''' assigns it to PictureBox1, which the print and clipboard handlers read back.
    ''' </summary>
    Dim img As Bitmap = New Bitmap(1300, 1935) 'グラフィック領域
    Dim g As Graphics = Graphics.FromImage(img)           'グラフィック領域への描画
    Dim img2 As Bitmap = New Bitmap(600, 600) 'グラフィック領域
    Dim g2 As Graphics = Graphics.FromImage(img2)           'グラフィック領域への描画
    ''' <summary>
    ''' Field img3/g3 is the drawing target of gyou23 and kakko. gyou2 declares locals with the same
    ''' names, so inside gyou2 these names mean its 50x100 scratch, not this bitmap.
    ''' </summary>
    Dim img3 As Bitmap = New Bitmap(300, 600) 'グラフィック領域
    Dim g3 As Graphics = Graphics.FromImage(img3)           'グラフィック領域への描画
    Dim img4 As Bitmap = New Bitmap(600, 600) 'グラフィック領域
    Dim g4 As Graphics = Graphics.FromImage(img4)           'グラフィック領域への描画
    ''' <summary>
    ''' Scratch for figures: Zukei1 and Zukei2 first repaint it fully white and then draw, and
    ''' Form46_Load copies it onto the page, so each figure call overwrites the previous figure.
    ''' </summary>
    Dim pic As New Bitmap(600, 600)
    Dim pg As Graphics = Graphics.FromImage(pic)
    Dim fntcm As New Font("Times New Roman", 23)
    Dim fnts As New Font("ＭＳ Ｐ明朝", 16)
    Dim fnt As New Font("ＭＳ 明朝", 20)
    Dim fntb As New Font("ＭＳ 明朝", 20, FontStyle.Bold)
    Dim fntn As New Font("ＭＳ 明朝", 20, FontStyle.Italic)
    Dim fnti As New Font("ＭＳ 明朝", 20, FontStyle.Italic)
    Dim fntc As New Font("Times New Roman", 26)
    Dim fntcc As New Font("Times New Roman", 22, FontStyle.Italic)
    Dim fntccb As New Font("Times New Roman", 22, FontStyle.Bold Or FontStyle.Italic)
    Dim fntg As New Font("ＭＳ 明朝", 16)
    Dim fntgi As New Font("ＭＳ 明朝", 16, FontStyle.Italic)
    Dim fntge As New Font("Times New Roman", 16, FontStyle.Italic)
    Dim fnt1 As New Font("ＭＳ Ｐゴシック", 20)
    Dim fntt As New Font("ＭＳ Ｐゴシック", 12)
    Dim fnttb As New Font("ＭＳ Ｐゴシック", 12, FontStyle.Bold)
    Dim fnte As New Font("Times New Roman", 32, FontStyle.Italic)
    ''' <summary>
    ''' pen1b draws every fraction bar, root overline and arc in the text routines; pen2b draws the
    ''' figure lines.
    ''' </summary>
    Dim pen1b As New Pen(Color.Black, 1)
    Dim pen2b As New Pen(Color.Black, 2)
    Dim pen3b As New Pen(Color.Black, 3)
    Dim pen4b As New Pen(Color.Black, 4)
    Dim hpen As New Pen(Color.Black, 1)
    Dim npen As New Pen(Color.Black, 1)
    Dim pen1r As New Pen(Color.Red, 1)
    Dim rnd As New Random

    ''' <summary>
    ''' Per-item vertical offsets copied from Form45: index k is the y of section k's heading, and
    ''' 10+k, 20+k and 30+k are the y of its sub-items (1) to (3). Only indices 1..100 are filled.
    ''' </summary>
    Public moniti(100) As Integer
    ''' <summary>
    ''' Strings copied from Form45; entries k+10 and k+20 are parsed as integers to size the figure
    ''' for section k.
    ''' </summary>
    Public monkotas(100) As String
    ''' <summary>
    ''' Problem strings in gyou2 markup; the array has 121 slots but only 1..100 are copied.
    ''' </summary>
    Public mondai(120) As String
    Public monnum As Integer
    ''' <summary>
    ''' Fonts used by gyou2 and gyou23: fonttype1 for normal glyphs, fonttype2 for small digits,
    ''' fonttype3 for italic Latin letters. They stay Nothing until Form46_Load assigns them.
    ''' </summary>
    Dim fonttype1 As Font
    Dim fonttype2 As Font
    Dim fonttype3 As Font
    ''' <summary>
    ''' Layout code per section, copied from Form45 and matched against numeric cases in
    ''' Form46_Load.
    ''' </summary>
    Public za(100) As String
    ''' <summary>
    ''' Counts the bytes in Shift_JIS, so a single character gives 1 when half-width and 2 when
    ''' full-width. gyou2 and gyou23 use this to choose a 14 px or 28 px advance.
    ''' </summary>
    Public Shared Function LenB(ByVal stTarget As String) As Integer
        Return System.Text.Encoding.GetEncoding("Shift_JIS").GetByteCount(stTarget)
    End Function

    ''' <summary>
    ''' 文字列の右側から文字数分の文字列を取り出す
    ''' </summary>
    ''' <param name="stTarget">対象</param>
    ''' <param name="iLength">文字数</param>
    ''' <returns>取り出した文字列</returns>
    Public Shared Function sRight(ByVal stTarget As String, ByVal iLength As Integer) As String
        ' A count larger than the length returns the whole string. For example, sRight("abc", 2) =
        ' "bc" and sRight("abc", 5) = "abc". A negative count makes Substring throw.
        If Not iLength > stTarget.Length Then
            Return stTarget.Substring(stTarget.Length - iLength)
        Else
            Return stTarget
        End If
    End Function

    ''' <summary>
    ''' 文字列の左側から文字数分の文字列を取り出す
    ''' </summary>
    ''' <param name="stTarget">対象</param>
    ''' <param name="iLength">文字数</param>
    ''' <returns>取り出した文字列</returns>
    Public Shared Function sLeft(ByVal stTarget As String, ByVal iLength As Integer) As String
        ' sLeft("abc", 2) = "ab", and a count past the end returns the string unchanged. A
        ' negative count makes Substring throw.
        If Not iLength > stTarget.Length Then
            Return stTarget.Substring(0, iLength)
        Else
            Return stTarget
        End If
    End Function
    ''' <summary>
    ''' Prints the displayed page. The print dialog picks the printer, and the page setup dialog can
    ''' then change the margins. Printing happens only if both dialogs return OK, and pd_PrintPage
    ''' renders the single page.
    ''' </summary>
    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click

        Dim pd As New System.Drawing.Printing.PrintDocument
        '印刷イベント設定
        AddHandler pd.PrintPage, AddressOf pd_PrintPage

        Dim pdlg As New PrintDialog
        pdlg.Document = pd

        Dim psdg As New PageSetupDialog
        psdg.Document = pd
        ' Margins are in hundredths of an inch, so 150 means 1.5 inch on each side as the dialog's
        ' starting values. These values set the MarginBounds that pd_PrintPage fills.
        psdg.PageSettings.Margins.Top = 150
        psdg.PageSettings.Margins.Bottom = 150
        psdg.PageSettings.Margins.Right = 150
        psdg.PageSettings.Margins.Left = 150
        'プリンタ設定ダイアログ表示
        '設定された場合のみ実行
        If pdlg.ShowDialog() = System.Windows.Forms.DialogResult.OK Then
            If psdg.ShowDialog = DialogResult.OK Then
                '印刷を実行
                pd.Print()
            End If
        End If
    End Sub
    ''' <summary>
    ''' Stretches the whole PictureBox image into the margin rectangle, so the 1300x1935 page is
    ''' scaled to fit without keeping its aspect ratio. Printing always stops after one page.
    ''' PictureBox1.Image must already be set, which Form46_Load does.
    ''' </summary>
    Private Sub pd_PrintPage(ByVal sender As System.Object, ByVal e As System.Drawing.Printing.PrintPageEventArgs)
        Dim rectangle As Rectangle = e.MarginBounds
        e.Graphics.DrawImage(Me.PictureBox1.Image, rectangle)
        e.HasMorePages = False
    End Sub
    ''' <summary>
    ''' Renders a { in fntc into a white 30x60 bitmap and stretches it to 30 px wide and bai px tall
    ''' onto the field g3. It is shifted 10 px left and 13 px up from (xx, yy) so the glyph lines up
    ''' with the anchor. The local img3/g3 shadow the fields, which is why the target is written
    ''' Me.g3.
    ''' </summary>
    Sub kakko(ByVal xx As Integer, ByVal yy As Integer, ByVal bai As Integer)
        Dim img3 As Bitmap = New Bitmap(30, 60) 'グラフィック領域
        Dim g3 As Graphics = Graphics.FromImage(img3)           'グラフィック領域への描画
        g3.FillRectangle(Brushes.White, 0, 0, 30, 60)
        g3.DrawString("{", fntc, Brushes.Black, 0, 0)

        Me.g3.DrawImage(img3, xx - 10, yy - 13, 30, bai)

        g3.Dispose()
        img3.Dispose()
    End Sub
    ''' <summary>
    ''' Same as kakko, but the stretched brace lands on the page graphics g. The scratch is opaque
    ''' white, so the whole 30-by-bai rectangle covers whatever was drawn under it.
    ''' </summary>
    Sub gkakko(ByVal xx As Integer, ByVal yy As Integer, ByVal bai As Integer)
        Dim img3 As Bitmap = New Bitmap(30, 60) 'グラフィック領域
        Dim g3 As Graphics = Graphics.FromImage(img3)           'グラフィック領域への描画
        g3.FillRectangle(Brushes.White, 0, 0, 30, 60)
        g3.DrawString("{", fntc, Brushes.Black, 0, 0)

        g.DrawImage(img3, xx - 10, yy - 13, 30, bai)

        g3.Dispose()
        img3.Dispose()
    End Sub
    ''' <summary>
    ''' Lays out one marked-up problem string on the page g, starting at (xx, yy+12). It consumes st
    ''' from the front: each pass looks at the first character, draws it or the construct it opens,
    ''' advances the pen offset len1 in pixels and the width counter space1 in half-width units,
    ''' then removes one character. su is the line width in full-width characters. Requires
    ''' fonttype1–3 to be set.
    ''' </summary>
    Sub gyou2(ByVal xx As Integer, ByVal yy As Integer, ByVal st As String, ByVal su As Integer)  '2行書き用
        Dim img3 As Bitmap = New Bitmap(50, 100) 'グラフィック領域
        Dim g3 As Graphics = Graphics.FromImage(img3)           'グラフィック領域への描画

        ' Set by Þ and by a root marker in a denominator, and cleared by Ý. While it is set, plain
        ' denominator characters are drawn 4 px lower to clear the root.
        Dim gyou As Boolean = False
        Dim i, j, sp, sp3, len, len1, len2, len3, sp1, sp2, sp4, space1, space2, wk1 As Integer
        Dim lq, lr, wk2 As String
        ' Line pitch: each wrap moves yy down 40 px.
        sp3 = 40
        yy = 12 + yy
        len1 = 0
        space1 = 0
        Dim w1, len11 As Integer
        ' The loop bound is fixed at the starting length, while st shrinks by one each pass and
        ' loses whole runs in the multi-character branches. Those branches append spaces so st
        ' never runs empty before the loop ends; the padding is drawn as blank advance after the
        ' real text.
        For i = 1 To st.Length
            ' Þ and Ý only toggle the flag. They draw nothing and do not advance, but each still
            ' uses up a pass.
            If Microsoft.VisualBasic.Left(st, 1) = "Þ" Then
                gyou = True
            ElseIf Microsoft.VisualBasic.Left(st, 1) = "Ý" Then

                gyou = False
            ElseIf Microsoft.VisualBasic.Left(st, 1) >= "a" And Microsoft.VisualBasic.Left(st, i) < "{" Then  '[a/b]****
                g.DrawString(Microsoft.VisualBasic.Left(st, 1), fonttype3, Brushes.Black, xx + len1, yy - 6 + 2)
                If Microsoft.VisualBasic.Left(st, 1) = "m" Or Microsoft.VisualBasic.Left(st, 1) = "w" Then
                    len1 = len1 + 22
                Else
                    len1 = len1 + 15
                End If
                space1 = space1 + 1
            ElseIf Microsoft.VisualBasic.Left(st, 1) = "~" Then
                g.DrawString("3", fonttype2, Brushes.Black, xx + len1 + 3, yy)
                len1 = len1 + 12
                space1 = space1 + 1
            ElseIf Microsoft.VisualBasic.Left(st, 1) = "¡" Then   'º
                g.DrawString("4", fonttype2, Brushes.Black, xx + len1 + 3, yy)
                len1 = len1 + 12
                space1 = space1 + 1
            ElseIf Microsoft.VisualBasic.Left(st, 1) = "Í" Then   '＜ Í Ì
                g3.FillRectangle(Brushes.White, 0, 0, 50, 100)
                g3.DrawString("(", fonttype1, Brushes.Black, -7, 0)
                g.DrawImage(img3, xx + len1 + 5, yy - 12, 50, 200)
                len1 = len1 + 11
                space1 = space1 + 1
            ElseIf Microsoft.VisualBasic.Left(st, 1) = "Ì" Then   '＜
                g3.FillRectangle(Brushes.White, 0, 0, 50, 100)
                g3.DrawString(")", fonttype1, Brushes.Black, -4, 0)
                g.DrawImage(img3, xx + len1 + 3, yy - 12, 50, 200)
                ' Closing brackets advance 12 px (14-5+3), against 11 px for opening ones, and sit
                ' slightly further right in the scratch.
                len1 = len1 + 14 - 5 + 3
                space1 = space1 + 1
            ElseIf Microsoft.VisualBasic.Left(st, 1) = "Ú" Then   '＜ Í Ì
                g3.FillRectangle(Brushes.White, 0, 0, 50, 100)
                g3.DrawString("{", fonttype1, Brushes.Black, -7, 0)
                g.DrawImage(img3, xx + len1 + 5, yy - 12, 50, 200)
                len1 = len1 + 11
                space1 = space1 + 1
            ElseIf Microsoft.VisualBasic.Left(st, 1) = "Ù" Then   '＜
                g3.FillRectangle(Brushes.White, 0, 0, 50, 100)
                g3.DrawString("}", fonttype1, Brushes.Black, -4, 0)
                g.DrawImage(img3, xx + len1 + 3, yy - 12, 50, 200)
                len1 = len1 + 14 - 5 + 3
                space1 = space1 + 1
            ElseIf Microsoft.VisualBasic.Left(st, 1) = "&" Then
                st = st.Remove(0, 1) & "   "
                len = st.IndexOf("&")
                lr = Microsoft.VisualBasic.Left(st, len)
                wk2 = ""
                For j = 1 To lr.Length + 2
                    wk2 += " "
                Next
                ' Adds lr.Length+2 spaces for the lr characters cut out here, keeping enough
                ' characters for the passes the fixed For bound still runs.
                st = st.Remove(0, len) & wk2

                g.DrawString("√", fonttype1, Brushes.Black, xx + len1 + 3, yy)
                g.DrawString(lr, fonttype1, Brushes.Black, xx + len1 + 3 + 19, yy)
                len1 = len1 + lr.Length * 16 + 24
                space1 = space1 + lr.Length + 1
                g.DrawLine(pen1b, xx + len1 - lr.Length * 16, yy + 1, xx + len1, yy + 1)
            ElseIf Microsoft.VisualBasic.Left(st, 1) = "@" Then
                st = st.Remove(0, 1) & "   "
                len = st.IndexOf("@")
                lr = Microsoft.VisualBasic.Left(st, len)
                wk2 = ""
                For j = 1 To lr.Length + 2
                    wk2 += " "
                Next
                st = st.Remove(0, len) & wk2

                g.DrawString(lr, fonttype1, Brushes.Black, xx + len1 + 3, yy)
                len1 = len1 + lr.Length * 16
                space1 = space1 + lr.Length
            ElseIf Microsoft.VisualBasic.Left(st, 1) = "¢" Then
                st = st.Remove(0, 1) & "   "
                len = st.IndexOf("¢")
                lr = Microsoft.VisualBasic.Left(st, len)
                wk2 = ""
                For j = 1 To lr.Length + 2
                    wk2 += " "
                Next
                st = st.Remove(0, len) & wk2
                g.DrawString(lr, fonttype1, Brushes.Black, xx + len1 + 3, yy)
                len1 = len1 + lr.Length * 16
                space1 = space1 + lr.Length
                g.DrawArc(pen1b, xx + len1 - lr.Length * 8 - 8, yy - 2, 24, 10, 185, 170)
            ElseIf Microsoft.VisualBasic.Left(st, 1) = "Æ" Then    '...............*****
                g.DrawString("+", fonttype1, Brushes.Black, xx + len1 + 3, yy - 2)
                g.DrawString("-", fonttype1, Brushes.Black, xx + len1 + 3, yy + 8)
                len1 = len1 + 17
                space1 = space1 + 1
            ElseIf Microsoft.VisualBasic.Left(st, 1) = "^" Then    '[2/5]
                g.DrawString("2", fonttype2, Brushes.Black, xx + len1 + 3, yy)
                len1 = len1 + 12
                space1 = space1 + 1
            ElseIf Microsoft.VisualBasic.Left(st, 1) = "Ò" Then    '[2/5]
                g.DrawString("2", fonttype2, Brushes.Black, xx + len1 + 3, yy - 12)
                len1 = len1 + 12
                space1 = space1 + 1
            ElseIf Microsoft.VisualBasic.Left(st, 1) = "Ó" Then    '[3/7]
                g.DrawString("3", fonttype2, Brushes.Black, xx + len1 + 3, yy - 12)
                len1 = len1 + 12
                space1 = space1 + 1

            ElseIf Microsoft.VisualBasic.Left(st, 1) = "#" Then
                st = st.Remove(0, 1) & "  "
                len = st.IndexOf("/")
                lq = Microsoft.VisualBasic.Left(st, len)
                st = st.Remove(0, len + 1) & "                   　  "
                len = st.IndexOf("#")
                lr = Microsoft.VisualBasic.Left(st, len)
                st = st.Remove(0, len) & "                    　 "

                ' A numerator of 0 prints only 0 on the text row, and a denominator of 1 prints
                ' only the numerator. So #0/5# and #3/1# stay one line high.
                len1 = len1 + 2
                If lq = "0" Then   ''0-3x一行
                    g.DrawString("0", fonttype1, Brushes.Black, xx + len1, yy)
                    len1 = len1 + 15
                    space1 = space1 + 1
                ElseIf lr = "1" Then
                    g.DrawString(lq, fonttype1, Brushes.Black, xx + len1, yy)
                    len1 = len1 + lq.Length * 15
                    space1 = space1 + lq.ToString.Length
                Else
                    ' Numerator shorter than the denominator: the numerator shifts right by len2 =
                    ' 7 px per missing character to center it. It sits 12 px above yy, the
                    ' denominator 11 px below, and the bar 13 px below. Example, #1/12#: len2 = 7,
                    ' len = 2*13+5 = 31, the bar runs from xx+len1+5 to xx+len1+44, and len1 then
                    ' grows by 43.
                    If lq.ToString.Length < lr.ToString.Length Then ' ６どり  
                        len2 = (lr.ToString.Length - lq.ToString.Length) * 7
                        wk1 = xx + len1 + 5
                        sp1 = 0
                        sp2 = 0
                        sp4 = 0
                        space2 = 0
                        sp = 0
                        For j = 0 To lq.Length - 1
                            ' A √ in the numerator records where its overline starts (w1, sp2) and
                            ' how many characters follow from it (len11). It also sets sp1 = 6,
                            ' which later code uses as the has-root marker.
                            If lq.Substring(j, 1) = "√" Then
                                g.DrawString("√", fonttype1, Brushes.Black, wk1 + len2, yy - 12)
                                sp2 = wk1 + 15 + 5
                                wk1 = wk1 + 15 + 2
                                sp1 = 6
                                space2 = 2
                                w1 = wk1
                                len11 = lq.Length - lq.IndexOf("√")
                            ElseIf lq.Substring(j, 1) = "Æ" Then
                                g.DrawString("+", fonttype1, Brushes.Black, wk1 + len2, yy - 14)
                                g.DrawString("-", fonttype1, Brushes.Black, wk1 + len2, yy - 4)
                                wk1 = wk1 + 14
                            ElseIf lq.Substring(j, 1) = "^" Then
                                g.DrawString("2", fonttype2, Brushes.Black, wk1 + len2 + 4, yy - 12)
                                wk1 = wk1 + 10
                            Else
                                If lq.Substring(j, 1) >= "a" And lq.Substring(j, 1) <= "z" Then
                                    g.DrawString(lq.Substring(j, 1), fonttype3, Brushes.Black, wk1 + len2, yy - 12 - 5 + 2)
                                Else
                                    g.DrawString(lq.Substring(j, 1), fonttype1, Brushes.Black, wk1 + len2, yy - 12)
                                End If
                                wk1 = wk1 + 14
                            End If
                            ' After a root, each + or - moves sp4 to just before that sign, so sp4
                            ' ends at the last such sign and the overline stops there. With no
                            ' sign, sp4 stays 0.
                            If sp1 = 6 Then
                                If lq.Substring(j, 1) = "+" Or lq.Substring(j, 1) = "-" Then
                                    sp4 = wk1 + 5 - 14
                                End If
                            End If
                        Next
                        ' Overline on the row just above the numerator: it ends at sp4 if a sign
                        ' was found, otherwise it runs 15 px per character from the √ onward,
                        ' minus 7.
                        If lq.IndexOf("√") >= 0 Then
                            g.DrawLine(pen1b, w1 + len2, yy - 11, If(sp4 > 0, sp4 + len2, w1 + len2 + 15 * len11 - 7), yy - 11)
                        End If
                        ' Denominator characters step a fixed 15 px from xx+len1+5. ß and á draw a
                        ' √ followed by a 10 px or 25 px overline, and set gyou so later plain
                        ' characters drop 4 px.
                        For j = 0 To lr.Length - 1
                            If lr.Substring(j, 1) >= "a" And lr.Substring(j, 1) <= "z" Then
                                g.DrawString(lr.Substring(j, 1), fonttype3, Brushes.Black, xx + len1 + 5 + 15 * j, 23 + yy - 12 - 5 + 2)
                            ElseIf lr.Substring(j, 1) = "^" Then
                                g.DrawString("2", fonttype2, Brushes.Black, xx + len1 + 5 + 15 * j, 23 + yy - 12 + 2)

                            ElseIf lr.Substring(j, 1) = "ß" Then
                                g.DrawString("√", fonttype1, Brushes.Black, xx + len1 + 5 + 15 * j, 23 + yy - 8)
                                gyou = True
                                g.DrawLine(pen1b, xx + len1 + 15 + 15 * (j + 1), 25 + yy - 9, xx + len1 + 15 + 15 * (j + 1) + 10, 25 + yy - 9)
                            ElseIf lr.Substring(j, 1) = "á" Then
                                g.DrawString("√", fonttype1, Brushes.Black, xx + len1 + 5 + 15 * j, 23 + yy - 8)
                                gyou = True
                                g.DrawLine(pen1b, xx + len1 + 15 + 15 * (j + 1), 25 + yy - 9, xx + len1 + 15 + 15 * (j + 1) + 25, 25 + yy - 9)
                            Else
                                If gyou = False Then
                                    g.DrawString(lr.Substring(j, 1), fonttype1, Brushes.Black, xx + len1 + 5 + 15 * j, 23 + yy - 12)
                                Else
                                    g.DrawString(lr.Substring(j, 1), fonttype1, Brushes.Black, xx + len1 + 5 + 15 * j, 23 + yy - 8)
                                End If
                            End If
                        Next
                        len = lr.ToString.Length * 13 + 5
                        g.DrawLine(pen1b, xx + len1 + 5, 25 + yy - 12, xx + len1 + len + 13, 25 + yy - 12)
                        len1 = len1 + len + 7 + 5
                        space1 = space1 + lr.ToString.Length + 1
                    Else
                        len2 = (lq.ToString.Length - lr.ToString.Length) * 7
                        wk1 = xx + len1 + 5
                        sp1 = 0
                        sp2 = 0
                        sp4 = 0
                        space2 = 0
                        sp = 0
                        For j = 0 To lq.Length - 1
                            If lq.Substring(j, 1) = "√" Then
                                g.DrawString("√", fonttype1, Brushes.Black, wk1, yy - 12)
                                sp2 = wk1 + 15 + 5
                                wk1 = wk1 + 15 + 2
                                sp1 = 6
                                space2 = 2
                            ElseIf lq.Substring(j, 1) = "Æ" Then
                                g.DrawString("+", fonttype1, Brushes.Black, wk1, yy - 14)
                                g.DrawString("-", fonttype1, Brushes.Black, wk1, yy - 4)
                                wk1 = wk1 + 14
                            ElseIf lq.Substring(j, 1) = "^" Then
                                g.DrawString("2", fonttype2, Brushes.Black, wk1 + 4, yy - 12)
                                wk1 = wk1 + 10
                            Else
                                If lq.Substring(j, 1) >= "a" And lq.Substring(j, 1) <= "z" Then
                                    g.DrawString(lq.Substring(j, 1), fonttype3, Brushes.Black, wk1, yy - 12 - 5 + 2)
                                Else
                                    g.DrawString(lq.Substring(j, 1), fonttype1, Brushes.Black, wk1, yy - 12)
                                End If
                                wk1 = wk1 + 14
                            End If
                            If sp1 = 6 Then
                                If lq.Substring(j, 1) = "+" Or lq.Substring(j, 1) = "-" Then
                                    sp4 = wk1 + 5 - 14
                                End If
                            End If
                        Next
                        ' The overline ends at sp4 when a sign after the root comes before the end
                        ' position sp; otherwise it runs to 5 px past the last numerator glyph.
                        If sp1 = 6 Then
                            sp = wk1 + 5
                            If sp > sp4 And sp4 > 0 Then
                                g.DrawLine(pen1b, sp2, yy - 11, sp4, yy - 11)
                            Else
                                g.DrawLine(pen1b, sp2, yy - 11, sp, yy - 11)
                            End If
                        End If
                        For j = 0 To lr.Length - 1
                            If lr.Substring(j, 1) >= "a" And lr.Substring(j, 1) <= "z" Then
                                g.DrawString(lr.Substring(j, 1), fonttype3, Brushes.Black, xx + len1 + 5 + len2 + space2 + 15 * j, 23 + yy - 12 - 5 + 2)
                            ElseIf lr.Substring(j, 1) = "^" Then
                                g.DrawString("2", fonttype2, Brushes.Black, xx + len1 + 5 + len2 + space2 + 15 * j, 23 + yy - 12 + 2)

                            ElseIf lr.Substring(j, 1) = "ß" Then
                                g.DrawString("√", fonttype1, Brushes.Black, xx + len1 + 5 + len2 + space2 + 15 * j, 23 + yy - 8)
                                gyou = True
                                g.DrawLine(pen1b, xx + len1 + 15 + len2 + space2 + 15 * (j + 1), 25 + yy - 9, xx + len1 + 15 + len2 + space2 + 15 * (j + 1) + 10, 25 + yy - 9)
                            ElseIf lr.Substring(j, 1) = "á" Then
                                g.DrawString("√", fonttype1, Brushes.Black, xx + len1 + 5 + len2 + space2 + 15 * j, 23 + yy - 8)
                                gyou = True
                                g.DrawLine(pen1b, xx + len1 + 15 + len2 + space2 + 15 * (j + 1), 25 + yy - 9, xx + len1 + 15 + len2 + space2 + 15 * (j + 1) + 25, 25 + yy - 9)

                            Else
                                If gyou = False Then
                                    g.DrawString(lr.Substring(j, 1), fonttype1, Brushes.Black, xx + len1 + 5 + len2 + space2 + 15 * j, 23 + yy - 12)
                                Else
                                    g.DrawString(lr.Substring(j, 1), fonttype1, Brushes.Black, xx + len1 + 5 + len2 + space2 + 15 * j, 23 + yy - 8)
                                End If
                            End If
                        Next
                        len = lq.ToString.Length * 14 + 5
                        g.DrawLine(pen1b, xx + len1 + 5, 25 + yy - 12, xx + len1 + len + 7 + sp1, 25 + yy - 12)
                        len1 = len1 + len + 7 + 5 + sp1 - 5
                        space1 = space1 + lq.ToString.Length + 1
                    End If
                End If
            Else            '[toku/kotu] [～a][a～][b/b]ß   *****
                g.DrawString(Microsoft.VisualBasic.Left(st, 1), fonttype1, Brushes.Black, xx + len1, yy)
                If Microsoft.VisualBasic.Left(st, 1).Length = LenB(Microsoft.VisualBasic.Left(st, 1)) Then
                    len1 = len1 + 14
                    space1 = space1 + 1
                Else
                    If Microsoft.VisualBasic.Left(st, 1) = "°" Then
                        len1 = len1 + 12
                    Else
                        len1 = len1 + 28
                    End If
                    space1 = space1 + 2
                End If
            End If

            ' Wraps when the unit count reaches twice su or len1 passes 27 px per character; with
            ' su = 20 that is 40 units or more than 540 px. If the next character (position 2,
            ' since the current one is still first) is a period or comma, it is drawn at the end
            ' of this line and skipped, so no line starts with it. The added space keeps the
            ' length the fixed loop bound needs.
            If space1 >= su * 2 Or len1 > 27 * su Then
                If Mid(st, 2, 1) = "。" Or Mid(st, 2, 1) = "，" Or Mid(st, 2, 1) = "," Or Mid(st, 2, 1) = "｡" Then
                    g.DrawString(Mid(st, 2, 1), fonttype1, Brushes.Black, xx + len1, yy)
                    st = st & " " '。がx行の時にとりのけ
                    st = st.Remove(0, 1)
                End If
                len3 = len1
                space1 = 0
                yy = yy + sp3
                len1 = 0
            End If
            ' Drops the character just handled, or the closing marker of a multi-character
            ' construct.
            st = st.Remove(0, 1)
        Next
        g3.Dispose()
        img3.Dispose()
    End Sub
    ''' <summary>
    ''' Same layout engine as gyou2, but it draws onto the field g3 (300x600) and uses its own
    ''' 50x100 scratch, img5/g5, for tall brackets. It has no Þ/Ý flag handling and no ß/á roots in
    ''' denominators, and its letter test is bounded by z, so every denominator character is drawn
    ''' either as a letter or as a plain glyph.
    ''' </summary>
    Sub gyou23(ByVal xx As Integer, ByVal yy As Integer, ByVal st As String, ByVal su As Integer)  '2行書き用
        Dim img5 As Bitmap = New Bitmap(50, 100) 'グラフィック領域
        Dim g5 As Graphics = Graphics.FromImage(img5)           'グラフィック領域への描画
        Dim i, j, sp, sp3, len, len1, len2, len3, sp1, sp2, sp4, space1, space2, wk1 As Integer
        Dim lq, lr, wk2 As String
        sp3 = 40
        yy = 12 + yy
        len1 = 0
        space1 = 0
        For i = 1 To st.Length
            If Microsoft.VisualBasic.Left(st, 1) >= "a" And Microsoft.VisualBasic.Left(st, 1) <= "z" Then  '[a/b]****
                g3.DrawString(Microsoft.VisualBasic.Left(st, 1), fonttype3, Brushes.Black, xx + len1, yy - 6 + 2)
                If Microsoft.VisualBasic.Left(st, 1) = "m" Or Microsoft.VisualBasic.Left(st, 1) = "w" Then
                    len1 = len1 + 22
                Else
                    len1 = len1 + 15
                End If
                space1 = space1 + 1
            ElseIf Microsoft.VisualBasic.Left(st, 1) = "~" Then
                g3.DrawString("3", fonttype2, Brushes.Black, xx + len1 + 3, yy)
                len1 = len1 + 12
                space1 = space1 + 1

            ElseIf Microsoft.VisualBasic.Left(st, 1) = "¡" Then   'º
                g3.DrawString("4", fonttype2, Brushes.Black, xx + len1 + 3, yy)
                len1 = len1 + 12
                space1 = space1 + 1

            ElseIf Microsoft.VisualBasic.Left(st, 1) = "Í" Then   '＜ Í Ì
                g5.FillRectangle(Brushes.White, 0, 0, 50, 100)
                g5.DrawString("(", fonttype1, Brushes.Black, -7, 0)
                g3.DrawImage(img5, xx + len1 + 5, yy - 12, 50, 200)
                len1 = len1 + 11
                space1 = space1 + 1
            ElseIf Microsoft.VisualBasic.Left(st, 1) = "Ì" Then   '＜
                g5.FillRectangle(Brushes.White, 0, 0, 50, 100)
                g5.DrawString(")", fonttype1, Brushes.Black, -4, 0)
                g3.DrawImage(img5, xx + len1 + 3, yy - 12, 50, 200)
                len1 = len1 + 14 - 5 + 3
                space1 = space1 + 1
            ElseIf Microsoft.VisualBasic.Left(st, 1) = "Ú" Then   '＜ Í Ì
                g5.FillRectangle(Brushes.White, 0, 0, 50, 100)
                g5.DrawString("{", fonttype1, Brushes.Black, -7, 0)
                g3.DrawImage(img5, xx + len1 + 5, yy - 12, 50, 200)
                len1 = len1 + 11
                space1 = space1 + 1
            ElseIf Microsoft.VisualBasic.Left(st, 1) = "Ù" Then   '＜
                g5.FillRectangle(Brushes.White, 0, 0, 50, 100)
                g5.DrawString("}", fonttype1, Brushes.Black, -4, 0)
                g3.DrawImage(img5, xx + len1 + 3, yy - 12, 50, 200)
                len1 = len1 + 14 - 5 + 3
                space1 = space1 + 1
            ElseIf Microsoft.VisualBasic.Left(st, 1) = "&" Then    'g3
                st = st.Remove(0, 1) & "   "
                len = st.IndexOf("&")
                lr = Microsoft.VisualBasic.Left(st, len)
                wk2 = ""
                For j = 1 To lr.Length + 2
                    wk2 += " "
                Next
                st = st.Remove(0, len) & wk2

                g3.DrawString("√", fonttype1, Brushes.Black, xx + len1 + 3, yy)
                g3.DrawString(lr, fonttype1, Brushes.Black, xx + len1 + 3 + 19, yy)
                len1 = len1 + lr.Length * 16 + 24
                space1 = space1 + lr.Length + 1
                g3.DrawLine(pen1b, xx + len1 - lr.Length * 16, yy + 1, xx + len1, yy + 1)
            ElseIf Microsoft.VisualBasic.Left(st, 1) = "@" Then    'g3
                st = st.Remove(0, 1) & "   "
                len = st.IndexOf("@")
                lr = Microsoft.VisualBasic.Left(st, len)
                wk2 = ""
                For j = 1 To lr.Length + 2
                    wk2 += " "
                Next
                st = st.Remove(0, len) & wk2
                g3.DrawString(lr, fonttype1, Brushes.Black, xx + len1 + 3, yy)
                len1 = len1 + lr.Length * 16
                space1 = space1 + lr.Length
            ElseIf Microsoft.VisualBasic.Left(st, 1) = "¢" Then    'g3
                st = st.Remove(0, 1) & "   "
                len = st.IndexOf("¢")
                lr = Microsoft.VisualBasic.Left(st, len)
                wk2 = ""
                For j = 1 To lr.Length + 2
                    wk2 += " "
                Next
                st = st.Remove(0, len) & wk2
                g3.DrawString(lr, fonttype1, Brushes.Black, xx + len1 + 3, yy)
                len1 = len1 + lr.Length * 16
                space1 = space1 + lr.Length
                g3.DrawArc(pen1b, xx + len1 - lr.Length * 8 - 8, yy - 2, 24, 10, 185, 170)
            ElseIf Microsoft.VisualBasic.Left(st, 1) = "Æ" Then    '...............*****
                g3.DrawString("+", fonttype1, Brushes.Black, xx + len1 + 3, yy - 2)
                g3.DrawString("-", fonttype1, Brushes.Black, xx + len1 + 3, yy + 8)
                len1 = len1 + 17
                space1 = space1 + 1
            ElseIf Microsoft.VisualBasic.Left(st, 1) = "^" Then    '[2/5]
                g3.DrawString("2", fonttype2, Brushes.Black, xx + len1 + 3, yy)
                len1 = len1 + 12
                space1 = space1 + 1
            ElseIf Microsoft.VisualBasic.Left(st, 1) = "Ò" Then    '[2/5]
                g3.DrawString("2", fonttype2, Brushes.Black, xx + len1 + 3, yy - 12)
                len1 = len1 + 12
                space1 = space1 + 1
            ElseIf Microsoft.VisualBasic.Left(st, 1) = "Ó" Then    '[3/7]
                g3.DrawString("3", fonttype2, Brushes.Black, xx + len1 + 3, yy - 12)
                len1 = len1 + 12
                space1 = space1 + 1
            ElseIf Microsoft.VisualBasic.Left(st, 1) = "#" Then
                st = st.Remove(0, 1) & "  "
                len = st.IndexOf("/")
                lq = Microsoft.VisualBasic.Left(st, len)
                st = st.Remove(0, len + 1) & "                   　  "
                len = st.IndexOf("#")
                lr = Microsoft.VisualBasic.Left(st, len)
                st = st.Remove(0, len) & "                    　 "
                len1 = len1 + 2
                If lq = "0" Then   ''0-3x一行
                    g3.DrawString("0", fonttype1, Brushes.Black, xx + len1, yy)
                    len1 = len1 + 15
                    space1 = space1 + 1
                ElseIf lr = "1" Then
                    g3.DrawString(lq, fonttype1, Brushes.Black, xx + len1, yy)
                    len1 = len1 + lq.Length * 15
                    space1 = space1 + lq.ToString.Length
                Else
                    If lq.ToString.Length < lr.ToString.Length Then ' ６どり  
                        len2 = (lr.ToString.Length - lq.ToString.Length) * 7
                        wk1 = xx + len1 + 5
                        sp1 = 0
                        sp2 = 0
                        sp4 = 0
                        space2 = 0
                        sp = 0
                        For j = 0 To lq.Length - 1
                            If lq.Substring(j, 1) = "√" Then
                                g3.DrawString("√", fonttype1, Brushes.Black, wk1 + len2, yy - 12)
                                sp2 = wk1 + 15 + 5
                                wk1 = wk1 + 15 + 2
                                sp1 = 6
                                space2 = 2
                            ElseIf lq.Substring(j, 1) = "Æ" Then
                                g3.DrawString("+", fonttype1, Brushes.Black, wk1 + len2, yy - 14)
                                g3.DrawString("-", fonttype1, Brushes.Black, wk1 + len2, yy - 4)
                                wk1 = wk1 + 14
                            ElseIf lq.Substring(j, 1) = "^" Then
                                g3.DrawString("2", fonttype2, Brushes.Black, wk1 + len2 + 4, yy - 12)
                                wk1 = wk1 + 10
                            Else
                                If lq.Substring(j, 1) >= "a" And lq.Substring(j, 1) <= "z" Then
                                    g3.DrawString(lq.Substring(j, 1), fonttype3, Brushes.Black, wk1 + len2, yy - 12 - 5 + 2)
                                Else
                                    g3.DrawString(lq.Substring(j, 1), fonttype1, Brushes.Black, wk1 + len2, yy - 12)
                                End If
                                wk1 = wk1 + 14
                            End If
                            If sp1 = 6 Then
                                If lq.Substring(j, 1) = "+" Or lq.Substring(j, 1) = "-" Then
                                    sp4 = wk1 + 5 - 14
                                End If
                            End If
                        Next
                        ' sp2 - 3 equals the w1 position gyou2 uses, so this overline matches
                        ' gyou2's: it ends at sp4 or extends 15 px per character from the √
                        ' onward, minus 7.
                        If lq.IndexOf("√") >= 0 Then
                            g3.DrawLine(pen1b, sp2 - 3 + len2, yy - 11, If(sp4 > 0, sp4 + len2, sp2 - 3 + len2 + 15 * (lq.Length - lq.IndexOf("√")) - 7), yy - 11)
                        End If
                        For j = 0 To lr.Length - 1
                            If lr.Substring(j, 1) >= "a" And lr.Substring(j, 1) <= "z" Then
                                g3.DrawString(lr.Substring(j, 1), fonttype3, Brushes.Black, xx + len1 + 5 + 15 * j, 23 + yy - 12 - 5 + 2)
                            Else
                                g3.DrawString(lr.Substring(j, 1), fonttype1, Brushes.Black, xx + len1 + 5 + 15 * j, 23 + yy - 12)
                            End If
                        Next
                        len = lr.ToString.Length * 13 + 5
                        g3.DrawLine(pen1b, xx + len1 + 5, 25 + yy - 12, xx + len1 + len + 13, 25 + yy - 12)
                        len1 = len1 + len + 7 + 5
                        space1 = space1 + lr.ToString.Length + 1
                    Else
                        len2 = (lq.ToString.Length - lr.ToString.Length) * 7
                        wk1 = xx + len1 + 5
                        sp1 = 0
                        sp2 = 0
                        sp4 = 0
                        space2 = 0
                        sp = 0
                        For j = 0 To lq.Length - 1
                            If lq.Substring(j, 1) = "√" Then
                                g3.DrawString("√", fonttype1, Brushes.Black, wk1, yy - 12)
                                sp2 = wk1 + 15 + 5
                                wk1 = wk1 + 15 + 2
                                sp1 = 6
                                space2 = 2
                            ElseIf lq.Substring(j, 1) = "Æ" Then
                                g3.DrawString("+", fonttype1, Brushes.Black, wk1, yy - 14)
                                g3.DrawString("-", fonttype1, Brushes.Black, wk1, yy - 4)
                                wk1 = wk1 + 14
                            ElseIf lq.Substring(j, 1) = "^" Then
                                g3.DrawString("2", fonttype2, Brushes.Black, wk1 + 4, yy - 12)
                                wk1 = wk1 + 10
                            Else
                                If lq.Substring(j, 1) >= "a" And lq.Substring(j, 1) <= "z" Then
                                    g3.DrawString(lq.Substring(j, 1), fonttype3, Brushes.Black, wk1, yy - 12 - 5 + 2)
                                Else
                                    g3.DrawString(lq.Substring(j, 1), fonttype1, Brushes.Black, wk1, yy - 12)
                                End If
                                wk1 = wk1 + 14
                            End If
                            If sp1 = 6 Then
                                If lq.Substring(j, 1) = "+" Or lq.Substring(j, 1) = "-" Then
                                    sp4 = wk1 + 5 - 14
                                End If
                            End If
                        Next
                        If sp1 = 6 Then
                            sp = wk1 + 5
                            If sp > sp4 And sp4 > 0 Then
                                g3.DrawLine(pen1b, sp2, yy - 11, sp4, yy - 11)
                            Else
                                g3.DrawLine(pen1b, sp2, yy - 11, sp, yy - 11)
                            End If
                        End If
                        For j = 0 To lr.Length - 1
                            If lr.Substring(j, 1) >= "a" And lr.Substring(j, 1) <= "z" Then
                                g3.DrawString(lr.Substring(j, 1), fonttype3, Brushes.Black, xx + len1 + 5 + len2 + space2 + 15 * j, 23 + yy - 12 - 5 + 2)
                            Else
                                g3.DrawString(lr.Substring(j, 1), fonttype1, Brushes.Black, xx + len1 + 5 + len2 + space2 + 15 * j, 23 + yy - 12)
                            End If
                        Next
                        len = lq.ToString.Length * 14 + 5
                        g3.DrawLine(pen1b, xx + len1 + 5, 25 + yy - 12, xx + len1 + len + 7 + sp1, 25 + yy - 12)
                        len1 = len1 + len + 7 + 5 + sp1 - 5
                        space1 = space1 + lq.ToString.Length + 1
                    End If
                End If
            Else
                g3.DrawString(Microsoft.VisualBasic.Left(st, 1), fonttype1, Brushes.Black, xx + len1, yy)
                If Microsoft.VisualBasic.Left(st, 1).Length = LenB(Microsoft.VisualBasic.Left(st, 1)) Then
                    len1 = len1 + 14
                    space1 = space1 + 1
                Else
                    If Microsoft.VisualBasic.Left(st, 1) = "°" Then
                        len1 = len1 + 12
                    Else
                        len1 = len1 + 28
                    End If
                    space1 = space1 + 2
                End If
            End If

            ' Same wrap rule as gyou2; with su = 18 the limits are 36 units or 486 px.
            If space1 >= su * 2 Or len1 > 27 * su Then
                If Mid(st, 2, 1) = "。" Or Mid(st, 2, 1) = "，" Or Mid(st, 2, 1) = "," Or Mid(st, 2, 1) = "｡" Then
                    g3.DrawString(Mid(st, 2, 1), fonttype1, Brushes.Black, xx + len1, yy)
                    st = st & " " '。がx行の時にとりのけ
                    st = st.Remove(0, 1)
                End If
                len3 = len1
                space1 = 0
                yy = yy + sp3
                len1 = 0
            End If
            st = st.Remove(0, 1)
        Next

        g5.Dispose()
        img5.Dispose()
    End Sub
    ''' <summary>
    ''' Asks before copying. SetDataObject with True keeps the image on the clipboard after the
    ''' program exits. The completion message appears after Yes even when no image is set.
    ''' </summary>
    Private Sub PictureBox1_MouseClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles PictureBox1.MouseClick
        '表示されているイメージをクリップボードにコピーする
        Dim dRes As DialogResult = MessageBox.Show("クリックボードにコピーしますか？", "", _
               MessageBoxButtons.YesNo, _
               MessageBoxIcon.Information)
        If dRes = Windows.Forms.DialogResult.Yes Then
            With Me.PictureBox1
                If .Image IsNot Nothing Then
                    'クリップボードへコピー
                    Clipboard.SetDataObject(.Image, True)
                End If
            End With
            MessageBox.Show("クリックボードにコピーしました。")
        End If
    End Sub

    Public Sub Zukei1(ByVal x1 As Integer, ByVal x2 As Integer) 'x1 横、x2 縦
        Dim i, j As Integer
        pg.FillRectangle(Brushes.White, 0, 0, 600, 600)
        For j = 0 To x2 - 1
            pg.DrawLine(pen2b, 100, 200 + 50 * j, 100 + 70 * (x1 - 1), 200 + 50 * j)
        Next
        For i = 0 To x1 - 1
            pg.DrawLine(pen2b, 100 + 70 * i, 200, 100 + 70 * i, 200 + 50 * (x2 - 1))
        Next
        pg.DrawString("出発", fnt, Brushes.Black, 40, 200 + 50 * (x2 - 1))
        pg.DrawString("終点", fnt, Brushes.Black, 100 + 70 * (x1 - 1), 180)
    End Sub
    ''' <summary>
    ''' Draws a staircase of x1 steps into pic, starting from a 40 px landing at y 200 and
    ''' descending to the left. Each step drops 20 px at x = 500 - 40j and then runs 40 px left. A
    ''' last segment reaches 10 px past the lowest tread, where the label 床 is drawn. Example, x1 =
    ''' 3: risers at x 500, 460 and 420, the lowest tread ends at x 380 on y 260, the extra segment
    ''' runs from 370 to 380, and the label sits at (370, 260).
    ''' </summary>
    Public Sub Zukei2(ByVal x1 As Integer)
        Dim j As Integer
        pg.FillRectangle(Brushes.White, 0, 0, 600, 600)
        pg.DrawLine(pen2b, 500, 200, 540, 200)
        For j = 0 To x1 - 1
            pg.DrawLine(pen2b, 500 - 40 * j, 200 + j * 20, 500 - 40 * j, 220 + j * 20)
            pg.DrawLine(pen2b, 500 - 40 * j, 220 + j * 20, 500 - 40 * (j + 1), 220 + j * 20)
        Next
        pg.DrawLine(pen2b, 500 - 40 * (x1 - 1) - 50, 220 + (x1 - 1) * 20, 500 - 40 * x1, 220 + (x1 - 1) * 20)
        pg.DrawString("床", fnt, Brushes.Black, 500 - 40 * (x1 - 1) - 50, 220 + (x1 - 1) * 20)
    End Sub

    ''' <summary>
    ''' Performs the whole render: choose fonts, copy Form45's data, clear the page, draw the six
    ''' sections, draw the divider, then hand img to PictureBox1. Form45's arrays must already hold
    ''' the data, since only their current contents are copied.
    ''' </summary>
    Private Sub Form46_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' RadioButton1 on Form41 selects the bold set (fntb, fnttb, fntccb); otherwise the regular
        ' weights are used.
        If Form41.RadioButton1.Checked = True Then
            fonttype1 = fntb
            fonttype2 = fnttb
            fonttype3 = fntccb
        Else
            fonttype1 = fnt
            fonttype2 = fntt
            fonttype3 = fntcc
        End If
        Dim i, j, k, l, sp As Integer

        For i = 1 To 100
            moniti(i) = Form45.moniti(i)
            monkotas(i) = Form45.monkotas(i)
            za(i) = Form45.za(i)
        Next
        For j = 1 To 100
            mondai(j) = Form45.mondai(j)
        Next
        g.FillRectangle(Brushes.White, 0, 0, img.Width, img.Height)
        ' Sections are laid out in two columns of three: k = 1–3 at x 0 and k = 4–6 at x 653, with
        ' vertical offsets of 0, 645 and 1290. moniti supplies the y position within each section.
        For k = 1 To 6
            Select Case k
                Case 1 : sp = 0 : l = 0
                Case 2 : sp = 0 : l = 645
                Case 3 : sp = 0 : l = 1290
                Case 4 : sp = 653 : l = 0
                Case 5 : sp = 653 : l = 645
                Case 6 : sp = 653 : l = 1290
            End Select
            ' za(k) is a String matched against numeric cases; a code outside 1–5 leaves the
            ' section blank.
            Select Case za(k)
                ' Codes 1–2 draw a heading plus three sub-items, (1) to (3). The labels sit at
                ' moniti + 13 while gyou2 adds 12 to its y, so label and text line up within 1 px.
                ' The heading wraps at 20 characters, and the sub-items wrap at 18, starting 50 px
                ' in.
                Case 1 To 2
                    g.DrawString(StrConv(k.ToString, VbStrConv.Wide) + ".", fnt, Brushes.Black, 0 + sp, moniti(k) + 13 + l)
                    g.DrawString("(1)", fnt, Brushes.Black, 20 + sp, moniti(10 + k) + 13 + l)
                    g.DrawString("(2)", fnt, Brushes.Black, 20 + sp, moniti(20 + k) + 13 + l)
                    g.DrawString("(3)", fnt, Brushes.Black, 20 + sp, moniti(30 + k) + 13 + l)
                    gyou2(20 + sp, moniti(k) + l, mondai(k), 20)
                    gyou2(50 + sp, moniti(10 + k) + l, mondai(10 + k), 18)
                    gyou2(50 + sp, moniti(20 + k) + l, mondai(20 + k), 18)
                    gyou2(50 + sp, moniti(30 + k) + l, mondai(30 + k), 18)

                Case 3
                    g.DrawString(StrConv(k.ToString, VbStrConv.Wide) + ".", fnt, Brushes.Black, 0 + sp, moniti(k) + 13 + l)
                    gyou2(20 + sp, moniti(k) + l, mondai(k), 20)
                ' Code 4 draws a grid figure sized by monkotas(k+10) columns and monkotas(k+20)
                ' rows; Integer.Parse throws on empty or non-numeric text. The opaque 600x600 pic
                ' is drawn first so the heading and text end up on top of it.
                Case 4
                    Zukei1(Integer.Parse(monkotas(k + 10)), Integer.Parse(monkotas(k + 20)))
                    g.DrawImage(pic, sp, l)
                    g.DrawString(StrConv(k.ToString, VbStrConv.Wide) + ".", fnt, Brushes.Black, 0 + sp, moniti(k) + 13 + l)
                    gyou2(20 + sp, moniti(k) + l, mondai(k), 20)

                ' Code 5 draws a staircase with monkotas(k+10) steps, placed before the text for
                ' the same reason.
                Case 5
                    Zukei2(Integer.Parse(monkotas(k + 10)))
                    g.DrawImage(pic, sp, l)
                    g.DrawString(StrConv(k.ToString, VbStrConv.Wide) + ".", fnt, Brushes.Black, 0 + sp, moniti(k) + 13 + l)
                    gyou2(20 + sp, moniti(k) + l, mondai(k), 20)


            End Select
        Next
        ' The column divider is drawn after all sections, so no opaque figure image can paint over
        ' it.
        g.DrawLine(pen1b, 650, 50, 650, 1910)
        ' PictureBox1 holds img itself, which the print and clipboard handlers read.
        PictureBox1.Image = img
    End Sub
End Class
