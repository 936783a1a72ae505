' Builds a two-column worksheet image of six problems, which the user can print or copy to the
' clipboard. On load, the form copies problem texts, vertical offsets, figure sizes and layout
' codes from Form65, and picks a regular or bold font set from Form61. It then lays each problem
' into one of six panels of the shared bitmap img through its Graphics g. Problem text is a small
' markup language that gyou2 walks one character at a time, drawing fractions, roots, exponents,
' stretched brackets and wrapped lines, while Zukei1 to Zukei3 paint grid and staircase figures
' into the scratch bitmap pic before it is pasted onto a panel. The finished img becomes
' PictureBox1's image, which the print and click handlers read, so both depend on Load having run.
Option Explicit On
Public Class Form66
    Inherits System.Windows.Forms.Form
    Dim memoryImage As Bitmap
    Public canvas As New Bitmap(1300, 1935)
    Public gc As Graphics = Graphics.FromImage(canvas)
    ''' <summary>
    ''' img is the page every panel is drawn on and the image later shown in PictureBox1; g draws on
    ''' it, and gyou2, gkakko and Load all write through g in one 1300 by 1935 pixel coordinate
    ''' space.
    ''' </summary>
    Dim img As New Bitmap(1300, 1935)
    Dim g As Graphics = Graphics.FromImage(img)
    Dim img2 As New Bitmap(600, 600)
    Dim g2 As Graphics = Graphics.FromImage(img2)
    ''' <summary>
    ''' img3 with g3 is a separate 300 by 600 surface; kakko and gyou23 draw there instead of on
    ''' img.
    ''' </summary>
    Dim img3 As New Bitmap(300, 600)
    Dim g3 As Graphics = Graphics.FromImage(img3)
    Dim img4 As New Bitmap(600, 600)
    Dim g4 As Graphics = Graphics.FromImage(img4)
    ''' <summary>
    ''' pic is a 600 by 600 scratch surface shared by the Zukei methods; each of them fills it white
    ''' first, so a previous panel's figure never carries over.
    ''' </summary>
    Dim pic As New Bitmap(600, 600)
    Dim pg As Graphics = Graphics.FromImage(pic)
    'フォントの設定
    Dim fntcm As New Font("Times New Roman", 23)
    Dim fnts As New Font("ＭＳ Ｐ明朝", 16)
    Dim fnt As New Font("ＭＳ 明朝", 20)
    Dim fntb As New Font("ＭＳ 明朝", 20, FontStyle.Bold)
    Dim fntn As New Font("ＭＳ 明朝", 20, FontStyle.Italic)
    Dim fnti As New Font("ＭＳ 明朝", 20, FontStyle.Italic)
    ''' <summary>
    ''' fntc is used only for the braces drawn by kakko and gkakko.
    ''' </summary>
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
    'ペンの設定
    Dim pen1b As New Pen(Color.Black, 1)
    ''' <summary>
    ''' pen2b draws the figure lines in the Zukei methods, while pen1b draws overlines, fraction
    ''' bars, arcs and the column divider.
    ''' </summary>
    Dim pen2b As New Pen(Color.Black, 2)
    Dim pen3b As New Pen(Color.Black, 3)
    Dim pen4b As New Pen(Color.Black, 4)
    Dim hpen As New Pen(Color.Black, 1)
    Dim npen As New Pen(Color.Black, 1)
    Dim pen1r As New Pen(Color.Red, 1)
    Dim rnd As New Random
    ''' <summary>
    ''' Filled in Load from Form65 for indices 1 to 100: moniti holds a y offset per slot, mondai
    ''' its markup text, monkotas figure sizes as numeric strings, and za the layout code of each
    ''' panel. Slot sg is a panel's heading problem, and slots 10 + sg, 20 + sg and 30 + sg hold its
    ''' sub-items or figure parameters.
    ''' </summary>
    Public moniti(100) As Integer
    Public monkotas(100) As String
    Public mondai(120) As String
    Public monnum As Integer
    ''' <summary>
    ''' The fonts the text routines draw with: fonttype1 for ordinary characters and brackets,
    ''' fonttype2 for small exponent digits, and fonttype3 for Latin letters. They stay Nothing
    ''' until Load assigns them, so gyou2 and gyou23 must not run earlier.
    ''' </summary>
    Dim fonttype1 As Font
    Dim fonttype2 As Font
    Dim fonttype3 As Font
    Public za(100) As String
    ''' <summary>
    ''' Counts the bytes a string takes in Shift_JIS, so a half-width character gives 1 and a
    ''' full-width one gives 2. gyou2 compares this with the character count to tell narrow glyphs
    ''' from wide ones: "A" gives 1 against a length of 1, while "あ" gives 2.
    ''' </summary>
    Public Shared Function LenB(ByVal stTarget As String) As Integer
        Return System.Text.Encoding.GetEncoding("Shift_JIS").GetByteCount(stTarget)
    End Function
    ''' <summary>
    ''' Returns the last iLength characters, or the whole string when iLength exceeds its length:
    ''' sRight("abcde", 2) is "de" and sRight("ab", 5) is "ab". A negative iLength passes the check
    ''' and makes Substring throw.
    ''' </summary>
    Public Shared Function sRight(ByVal stTarget As String, ByVal iLength As Integer) As String
        If iLength <= stTarget.Length Then
            Return stTarget.Substring(stTarget.Length - iLength)
        End If
        Return stTarget
    End Function
    ''' <summary>
    ''' Returns the first iLength characters, or the whole string when iLength exceeds its length,
    ''' so sLeft("abcde", 2) is "ab". A negative iLength passes the check and makes Substring throw.
    ''' </summary>
    Public Shared Function sLeft(ByVal stTarget As String, ByVal iLength As Integer) As String
        If iLength <= stTarget.Length Then
            Return stTarget.Substring(0, iLength)
        End If
        Return stTarget
    End Function

    ''' <summary>
    ''' Shows the printer dialog first, then page setup, and prints only if both return OK. The
    ''' margins are set in hundredths of an inch, so 150 gives 1.5 inches on every side, and they
    ''' are set before page setup opens so the dialog starts from them.
    ''' </summary>
    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        'プリントドキュメントオブジェクトを作成
        Dim pd As New System.Drawing.Printing.PrintDocument
        ' PrintPage is wired before Print is called, so the page is produced by pd_PrintPage.
        AddHandler pd.PrintPage, AddressOf pd_PrintPage
        '印刷対象を選択するダイアログを表示する
        Dim pdlg As New System.Windows.Forms.PrintDialog()
        pdlg.Document = pd
        '印刷のための設定
        Dim psdlg As New System.Windows.Forms.PageSetupDialog()
        psdlg.Document = pd
        psdlg.PageSettings.Margins.Top = 150
        psdlg.PageSettings.Margins.Bottom = 150
        psdlg.PageSettings.Margins.Right = 150
        psdlg.PageSettings.Margins.Left = 150
        If pdlg.ShowDialog() = DialogResult.OK Then
            '対象のプリンタと用紙の設定を選択するダイアログを表示する
            If psdlg.ShowDialog() = DialogResult.OK Then
                pd.Print()
            End If
        End If
    End Sub
    '印刷時；用紙にあったように拡大する
    Private Sub pd_PrintPage(ByVal sender As System.Object, ByVal e As System.Drawing.Printing.PrintPageEventArgs)
        ' DrawImage with a rectangle stretches the whole image into the margin box, so the printed
        ' shape follows the paper's margins rather than the bitmap's 1300 by 1935 proportions.
        ' HasMorePages is False, so each print gives one page.
        Dim marginBounds As Rectangle = e.MarginBounds
        '用紙に印刷するイメージを描画する
        e.Graphics.DrawImage(Me.PictureBox1.Image, marginBounds)
        e.HasMorePages = False
    End Sub
    ''' <summary>
    ''' Draws a vertically stretched curly brace onto img3. The brace is rendered into a 30 by 60
    ''' white bitmap, then scaled to 30 wide by bai tall at (xx - 10, yy - 13), so bai = 120 doubles
    ''' its height. Because the scratch bitmap is filled white, its whole box covers whatever g3
    ''' already held there.
    ''' </summary>
    Public Sub kakko(xx As Integer, yy As Integer, bai As Integer)
        Dim img5 As New Bitmap(30, 60)
        Dim g5 As Graphics = Graphics.FromImage(img5)
        g5.FillRectangle(Brushes.White, 0, 0, 30, 60)
        g5.DrawString("{", fntc, Brushes.Black, 0, 0)
        g3.DrawImage(img5, xx - 10, yy - 13, 30, bai)
        g5.Dispose()
        img5.Dispose()
    End Sub
    ''' <summary>
    ''' Same stretched brace as kakko, with the same offsets and opaque white box, but drawn onto
    ''' the main page through g.
    ''' </summary>
    Public Sub gkakko(xx As Integer, yy As Integer, bai As Integer)
        Dim img5 As New Bitmap(30, 60)
        Dim g5 As Graphics = Graphics.FromImage(img5)
        g5.FillRectangle(Brushes.White, 0, 0, 30, 60)
        g5.DrawString("{", fntc, Brushes.Black, 0, 0)
        g.DrawImage(img5, xx - 10, yy - 13, 30, bai)
        g5.Dispose()
        img5.Dispose()
    End Sub
    Public Sub gyou2(ByVal xx As Integer, ByVal yy As Integer, ByVal st As String, ByVal su As Integer)
        Dim str As String
        Dim su1 As Integer
        Dim i As Integer
        Dim ka As Integer
        Dim kb As Integer
        Dim c As Integer
        Dim e As Integer
        Dim w1 As Integer
        Dim f As Integer
        Dim n1 As Integer
        Dim p1 As Integer
        Dim p2 As Integer
        Dim p3 As Integer = 0
        Dim p4 As Integer = 0
        Dim p5 As Integer = 0
        Dim p6 As Integer
        Dim p7 As Integer
        Dim fuc As String
        Dim sss As String
        Dim sdan As String
        Dim b As Integer
        Dim img5 As New Bitmap(50, 100)
        Dim g5 As Graphics = Graphics.FromImage(img5)

        ' kai only affects denominators. Once set by Þ or by a root marker in a denominator, later
        ' denominator characters are drawn 4 pixels lower, and it stays set until Ý clears it.
        Dim kai As Boolean = 0
        c = 40
        yy = 12 + yy
        i = 0
        ka = 0
        ' The bound is read once from the original length, and each pass removes one character at
        ' its end. Tokens that consume several characters therefore leave surplus passes, and the
        ' spaces the token branches append keep st long enough for them. Those spaces reach the
        ' final branch and are drawn as blank 14-pixel characters.
        For su1 = 1 To st.Length
            ' Þ and Ý draw nothing and do not move the pen; they only switch kai on and off.
            If Strings.Left(st, 1) = "Þ" Then
                kai = 1
            ElseIf Strings.Left(st, 1) = "Ý" Then
                kai = 0
            ElseIf Strings.Left(st, 1) >= "a" And Strings.Left(st, su1) < "{" Then
                ' Letters here use fonttype3 raised 4 pixels, with m and w advancing 22 pixels and
                ' other letters 15.
                g.DrawString(Strings.Left(st, 1), fonttype3, Brushes.Black, xx + i, yy - 6 + 2)
                If Strings.Left(st, 1) = "m" Or Strings.Left(st, 1) = "w" Then
                    i = i + 22
                Else
                    i = i + 15
                End If
                ka = ka + 1
            ElseIf Strings.Left(st, 1) = "~" Then
                ' ~ and ¡ draw a small 3 or 4 in fonttype2 just after the previous glyph and
                ' advance only 12 pixels.
                g.DrawString("3", fonttype2, Brushes.Black, xx + i + 3, yy)
                i = i + 12
                ka = ka + 1
            ElseIf Strings.Left(st, 1) = "¡" Then
                g.DrawString("4", fonttype2, Brushes.Black, xx + i + 3, yy)
                i = i + 12
                ka = ka + 1
            ElseIf Strings.Left(st, 1) = "Í" Then
                ' Í, Ì, Ú and Ù draw enlarged parentheses or braces. The glyph goes into the 50 by
                ' 100 scratch bitmap, which is stretched to 50 by 200, doubling its height, and
                ' placed 12 pixels above the line. Refilling with white clears the previous glyph,
                ' and the pasted box is opaque, so it covers earlier drawing on img inside that
                ' area.
                g5.FillRectangle(Brushes.White, 0, 0, 50, 100)
                g5.DrawString("(", fonttype1, Brushes.Black, -7, 0)
                g.DrawImage(img5, xx + i + 5, yy - 12, 50, 200)
                i = i + 11
                ka = ka + 1
            ElseIf Strings.Left(st, 1) = "Ì" Then
                g5.FillRectangle(Brushes.White, 0, 0, 50, 100)
                g5.DrawString(")", fonttype1, Brushes.Black, -4, 0)
                g.DrawImage(img5, xx + i + 3, yy - 12, 50, 200)
                ' The closing marks advance 12 pixels (14 - 5 + 3), one more than the 11 of the
                ' opening ones.
                i = i + 14 - 5 + 3
                ka = ka + 1
            ElseIf Strings.Left(st, 1) = "Ú" Then
                g5.FillRectangle(Brushes.White, 0, 0, 50, 100)
                g5.DrawString("{", fonttype1, Brushes.Black, -7, 0)
                g.DrawImage(img5, xx + i + 5, yy - 12, 50, 200)
                i = i + 11
                ka = ka + 1
            ElseIf Strings.Left(st, 1) = "Ù" Then
                g5.FillRectangle(Brushes.White, 0, 0, 50, 100)
                g5.DrawString("}", fonttype1, Brushes.Black, -4, 0)
                g.DrawImage(img5, xx + i + 3, yy - 12, 50, 200)
                i = i + 14 - 5 + 3
                ka = ka + 1
            ElseIf Strings.Left(st, 1) = "&" Then
                st = st.Remove(0, 1) + "   "
                f = st.IndexOf("&")
                fuc = Strings.Left(st, f)
                sdan = ""
                For sp As Integer = 1 To fuc.Length + 2
                    sdan = sdan + " "
                Next
                st = st.Remove(0, f) + sdan
                g.DrawString("√", fonttype1, Brushes.Black, xx + i + 3, yy)
                g.DrawString(fuc, fonttype1, Brushes.Black, xx + i + 3 + 19, yy)
                ' For fuc = "2" the pen moves 1 * 16 + 24 = 40 pixels, and the overline then spans
                ' the last 16 of them, above the text drawn 22 pixels after the old pen position.
                i = i + fuc.Length * 16 + 24
                ka = ka + fuc.Length + 1
                g.DrawLine(pen1b, xx + i - fuc.Length * 16, yy + 1, xx + i, yy + 1)
            ElseIf Strings.Left(st, 1) = "@" Then
                st = st.Remove(0, 1) + "   "
                f = st.IndexOf("@")
                fuc = Strings.Left(st, f)
                sdan = ""
                For sp As Integer = 1 To fuc.Length + 2
                    sdan = sdan + " "
                Next
                st = st.Remove(0, f) + sdan
                g.DrawString(fuc, fonttype1, Brushes.Black, xx + i + 3, yy)
                i = i + fuc.Length * 16
                ka = ka + fuc.Length
            ElseIf Strings.Left(st, 1) = "¢" Then
                st = st.Remove(0, 1) + "   "
                f = st.IndexOf("¢")
                fuc = Strings.Left(st, f)
                sdan = ""
                For sp As Integer = 1 To fuc.Length + 2
                    sdan = sdan + " "
                Next
                st = st.Remove(0, f) + sdan
                g.DrawString(fuc, fonttype1, Brushes.Black, xx + i + 3, yy)
                i = i + fuc.Length * 16
                ka = ka + fuc.Length
                ' The arc's left edge sits 8 pixels left of the text's midpoint: for three
                ' characters i has just grown by 48, so the arc starts 24 + 8 = 32 pixels back
                ' from the pen.
                g.DrawArc(pen1b, xx + i - fuc.Length * 8 - 8, yy - 2, 24, 10, 185, 170)
            ElseIf Strings.Left(st, 1) = "Æ" Then
                ' Æ stacks a plus over a minus at the same x, 10 pixels apart vertically, and
                ' advances 17 pixels.
                g.DrawString("+", fonttype1, Brushes.Black, xx + i + 3, yy - 2)
                g.DrawString("-", fonttype1, Brushes.Black, xx + i + 3, yy + 8)
                i = i + 17
                ka = ka + 1
            ElseIf Strings.Left(st, 1) = "^" Then
                ' ^ draws a small 2 in fonttype2 at the same top y as normal text, so it sits high
                ' in the line. Ò and Ó below draw a 2 or 3 a further 12 pixels higher.
                g.DrawString("2", fonttype2, Brushes.Black, xx + i + 3, yy)
                i = i + 12
                ka = ka + 1
            ElseIf Strings.Left(st, 1) = "Ò" Then
                g.DrawString("2", fonttype2, Brushes.Black, xx + i + 3, yy - 12)
                i = i + 12
                ka = ka + 1
            ElseIf Strings.Left(st, 1) = "Ó" Then
                g.DrawString("3", fonttype2, Brushes.Black, xx + i + 3, yy - 12)
                i = i + 12
                ka = ka + 1
            ElseIf Strings.Left(st, 1) = "#" _
                    Then
                ' #numerator/denominator# draws a fraction. The numerator runs up to the first /,
                ' the denominator up to the next #, and the closing # stays in st for the pass's
                ' final Remove. The appended space runs keep st longer than the passes still to
                ' come. A # with no / or no closing # after it makes IndexOf return -1 and
                ' Strings.Left throw.
                st = st.Remove(0, 1) + "  "
                f = st.IndexOf("/")
                str = Strings.Left(st, f)
                st = st.Remove(0, f + 1) + "                   　  "
                f = st.IndexOf("#")
                sss = Strings.Left(st, f)
                st = st.Remove(0, f) + "                    　 "
                i = i + 2
                ' A numerator of 0 prints a lone 0, and a denominator of 1 prints the numerator
                ' inline at 15 pixels per character; neither uses the stacked layout. So #0/5#
                ' shows 0 and #3/1# shows 3.
                If str = "0" Then
                    g.DrawString("0", fonttype1, Brushes.Black, xx + i, yy)
                    i = i + 15
                    ka = ka + 1
                ElseIf sss = "1" Then
                    g.DrawString(str, fonttype1, Brushes.Black, xx + i, yy)
                    i = i + str.Length * 15
                    ka = ka + str.ToString.Length
                ElseIf str.ToString.Length < sss.ToString.Length Then
                    w1 = (sss.ToString.Length - str.ToString.Length) * 7
                    p1 = xx + i + 5
                    p2 = 0
                    p3 = 0
                    p4 = 0
                    p5 = 0
                    p6 = 0
                    For b = 0 To str.Length - 1
                        ' A root in the numerator records p7, the x just after the sign, and n1,
                        ' the number of characters from the root to the end, for the overline
                        ' drawn after the loop. p2 = 6 marks that a root was seen.
                        If str.Substring(b, 1) = "√" Then
                            g.DrawString("√", fonttype1, Brushes.Black, p1 + w1, yy - 12)
                            p3 = p1 + 15 + 5
                            p1 = p1 + 15 + 2
                            p2 = 6
                            p5 = 2
                            p7 = p1
                            n1 = str.Length - str.IndexOf("√")
                        ElseIf str.Substring(b, 1) = "Æ" Then
                            g.DrawString("+", fonttype1, Brushes.Black, p1 + w1, yy - 14)
                            g.DrawString("-", fonttype1, Brushes.Black, p1 + w1, yy - 4)
                            p1 = p1 + 14
                        ElseIf str.Substring(b, 1) = "^" Then
                            g.DrawString("2", fonttype2, Brushes.Black, p1 + w1 + 4, yy - 12)
                            p1 = p1 + 10
                        Else
                            If str.Substring(b, 1) >= "a" And str.Substring(b, 1) <= "z" Then
                                g.DrawString(str.Substring(b, 1), fonttype3, Brushes.Black, p1 + w1, yy - 12 - 5 + 2)
                            Else
                                g.DrawString(str.Substring(b, 1), fonttype1, Brushes.Black, p1 + w1, yy - 12)
                            End If
                            p1 = p1 + 14
                        End If
                        ' Only signs after a root set p6, and a later sign overwrites an earlier
                        ' one, so the last + or - found decides where the overline ends. p6 lands
                        ' 5 pixels right of that sign's left edge.
                        If p2 = 6 Then
                            If str.Substring(b, 1) = "+" Or str.Substring(b, 1) = "-" Then
                                p6 = p1 + 5 - 14
                            End If
                        End If
                    Next
                    ' In this branch the overline is drawn whenever the numerator holds a root.
                    ' Its length comes from the number of characters from the
                    ' root to the end.
                    ' A + or - after the root ends it there instead.
                    If str.IndexOf("√") >= 0 Then
                        ' With numerator √3 and no sign after it, n1 = 2 and the overline runs 15
                        ' * 2 - 7 = 23 pixels from p7 + w1.
                        g.DrawLine(pen1b, p7 + w1, yy - 11, If(p6 > 0, p6 + w1, p7 + w1 + 15 * n1 - 7), yy - 11)
                    End If
                    ' Denominator characters advance a fixed 15 pixels each from the fraction's
                    ' left edge, since w1 only moves the numerator in this branch. ß and á draw a
                    ' root sign with an overline of 10 or 25 pixels starting 25 pixels right of
                    ' the sign, and they set kai, which drops every later denominator character by
                    ' 4 pixels.
                    For b = 0 To sss.Length - 1
                        If sss.Substring(b, 1) >= "a" And sss.Substring(b, 1) <= "z" Then
                            g.DrawString(sss.Substring(b, 1), fonttype3, Brushes.Black, xx + i + 5 + 15 * b, 23 + yy - 12 - 5 + 2)
                        Else
                            If sss.Substring(b, 1) = "^" Then
                                g.DrawString("2", fonttype2, Brushes.Black, xx + i + 5 + 15 * b, 23 + yy - 12 + 2)
                            Else
                                If sss.Substring(b, 1) = "ß" Then
                                    g.DrawString("√", fonttype1, Brushes.Black, xx + i + 5 + 15 * b, 23 + yy - 8)
                                    kai = 1
                                    g.DrawLine(pen1b, xx + i + 15 + 15 * (b + 1), 25 + yy - 9, xx + i + 15 + 15 * (b + 1) + 10, 25 + yy - 9)
                                ElseIf sss.Substring(b, 1) = "á" Then
                                    g.DrawString("√", fonttype1, Brushes.Black, xx + i + 5 + 15 * b, 23 + yy - 8)
                                    kai = 1
                                    g.DrawLine(pen1b, xx + i + 15 + 15 * (b + 1), 25 + yy - 9, xx + i + 15 + 15 * (b + 1) + 25, 25 + yy - 9)

                                Else
                                    If kai = 0 Then
                                        g.DrawString(sss.Substring(b, 1), fonttype1, Brushes.Black, xx + i + 5 + 15 * b, 23 + yy - 12)
                                    Else
                                        g.DrawString(sss.Substring(b, 1), fonttype1, Brushes.Black, xx + i + 5 + 15 * b, 23 + yy - 8)
                                    End If
                                End If
                            End If
                        End If
                    Next
                    ' The bar is 13 pixels per denominator character plus 5, and it is drawn 8
                    ' pixels longer than kb. Two characters give kb = 31 and a bar from xx + i + 5
                    ' to xx + i + 44. The pen then moves kb + 12 = 43 pixels, and ka counts the
                    ' denominator plus one.
                    kb = sss.ToString.Length * 13 + 5
                    '分数の横線

                    g.DrawLine(pen1b, xx + i + 5, 25 + yy - 12, xx + i + kb + 13, 25 + yy - 12)
                    i = i + kb + 7 + 5
                    ka = ka + sss.ToString.Length + 1
                Else
                    ' When the numerator is at least as long, w1 centres the denominator instead
                    ' and the numerator starts at the fraction's left edge; #12/3# gives w1 = 7.
                    w1 = (str.ToString.Length - sss.ToString.Length) * 7
                    p1 = xx + i + 5
                    p2 = 0
                    p3 = 0
                    p4 = 0
                    p5 = 0
                    p6 = 0
                    For b = 0 To str.Length - 1
                        If str.Substring(b, 1) = "√" Then
                            g.DrawString("√", fonttype1, Brushes.Black, p1, yy - 12)
                            p3 = p1 + 15 + 5
                            p1 = p1 + 15 + 2
                            p2 = 6
                            p5 = 2
                        ElseIf str.Substring(b, 1) = "Æ" Then
                            g.DrawString("+", fonttype1, Brushes.Black, p1, yy - 14)
                            g.DrawString("-", fonttype1, Brushes.Black, p1, yy - 4)
                            p1 = p1 + 14
                        ElseIf str.Substring(b, 1) = "^" Then
                            g.DrawString("2", fonttype2, Brushes.Black, p1 + 4, yy - 12)
                            p1 = p1 + 10
                        Else
                            If str.Substring(b, 1) >= "a" And str.Substring(b, 1) <= "z" Then
                                g.DrawString(str.Substring(b, 1), fonttype3, Brushes.Black, p1, yy - 12 - 5 + 2)
                            Else
                                g.DrawString(str.Substring(b, 1), fonttype1, Brushes.Black, p1, yy - 12)
                            End If
                            p1 = p1 + 14
                        End If
                        If p2 = 6 Then
                            If str.Substring(b, 1) = "+" Or str.Substring(b, 1) = "-" Then
                                p6 = p1 + 5 - 14
                            End If
                        End If
                    Next
                    ' When the numerator holds a root, the overline runs from p3, 20 pixels right
                    ' of where the sign was drawn, to p4, 5 pixels past the end of the numerator.
                    ' If a sign after the root lies before p4, it ends at p6 instead.
                    If p2 = 6 Then
                        p4 = p1 + 5
                        If p4 > p6 And p6 > 0 Then
                            g.DrawLine(pen1b, p3, yy - 11, p6, yy - 11)
                        Else
                            g.DrawLine(pen1b, p3, yy - 11, p4, yy - 11)
                        End If
                    End If
                    ' Denominator x adds w1 for centring and p5, which shifts it 2 more pixels
                    ' when the numerator holds a root.
                    For b = 0 To sss.Length - 1
                        If sss.Substring(b, 1) >= "a" And sss.Substring(b, 1) <= "z" Then
                            g.DrawString(sss.Substring(b, 1), fonttype3, Brushes.Black, xx + i + 5 + w1 + p5 + 15 * b, 23 + yy - 12 - 5 + 2)
                        Else
                            If sss.Substring(b, 1) = "^" Then
                                g.DrawString("2", fonttype2, Brushes.Black, xx + i + 5 + w1 + p5 + 15 * b, 23 + yy - 12 + 2)
                            Else
                                If sss.Substring(b, 1) = "ß" Then
                                    g.DrawString("√", fonttype1, Brushes.Black, xx + i + 5 + w1 + p5 + 15 * b, 23 + yy - 8)
                                    kai = 1
                                    g.DrawLine(pen1b, xx + i + 15 + w1 + p5 + 15 * (b + 1), 25 + yy - 9, xx + i + 15 + w1 + p5 + 15 * (b + 1) + 10, 25 + yy - 9)
                                Else
                                    If sss.Substring(b, 1) = "á" Then
                                        g.DrawString("√", fonttype1, Brushes.Black, xx + i + 5 + w1 + p5 + 15 * b, 23 + yy - 8)
                                        kai = 1
                                        g.DrawLine(pen1b, xx + i + 15 + w1 + p5 + 15 * (b + 1), 25 + yy - 9, xx + i + 15 + w1 + p5 + 15 * (b + 1) + 25, 25 + yy - 9)
                                    Else
                                        If kai = 0 Then
                                            g.DrawString(sss.Substring(b, 1), fonttype1, Brushes.Black, xx + i + 5 + w1 + p5 + 15 * b, 23 + yy - 12)
                                        Else
                                            g.DrawString(sss.Substring(b, 1), fonttype1, Brushes.Black, xx + i + 5 + w1 + p5 + 15 * b, 23 + yy - 8)
                                        End If

                                    End If
                                End If
                            End If
                        End If
                    Next
                    ' The bar follows the numerator at 14 pixels per character plus 5, and p2 adds
                    ' 6 more after a root. For #√2/3#, kb = 33, the bar ends at xx + i + 46, and
                    ' the pen moves 33 + 7 + 5 + 6 - 5 = 46.
                    kb = str.ToString.Length * 14 + 5
                    '分数の横線

                    g.DrawLine(pen1b, xx + i + 5, 25 + yy - 12, xx + i + kb + 7 + p2, 25 + yy - 12)
                    i = i + kb + 7 + 5 + p2 - 5
                    ka = ka + str.ToString.Length + 1

                End If

            Else
                ' Any other character is drawn in fonttype1. If its length equals its Shift_JIS
                ' byte count it is half-width and advances 14 pixels and 1 unit. A wide character
                ' advances 28 pixels and 2 units, except °, which in that case advances only 12
                ' pixels while still counting 2 units.
                g.DrawString(Strings.Left(st, 1), fonttype1, Brushes.Black, xx + i, yy)
                If Strings.Left(st, 1).Length = LenB(Strings.Left(st, 1)) Then
                    i = i + 14
                    ka = ka + 1
                Else
                    If Strings.Left(st, 1) = "°" Then
                        i = i + 12
                    Else
                        i = i + 28
                    End If
                    ka = ka + 2
                End If
            End If
            ' The wrap test runs after each character. If the next character is one of the four
            ' period or comma forms listed, it is drawn at the end of the current line and removed
            ' along with the current one, so it never starts a new line. The appended space keeps
            ' st long enough for the remaining passes.
            If ka >= (su * 2) Or i > 27 * su Then
                If Mid(st, 2, 1) = "。" Or Mid(st, 2, 1) = "，" Or Mid(st, 2, 1) = "," Or Mid(st, 2, 1) = "｡" Then
                    g.DrawString(Mid(st, 2, 1), fonttype1, Brushes.Black, xx + i, yy)
                    st = st + " "
                    st = st.Remove(0, 1)
                End If
                e = i
                ka = 0
                ' The pen drops c = 40 pixels and both counters restart for the next line.
                yy = yy + c
                i = 0
            End If
            st = st.Remove(0, 1)
        Next
        g5.Dispose()
        img5.Dispose()
    End Sub
    ''' <summary>
    ''' Uses the same markup, fixed pass count, padding and wrap rules as gyou2, but draws onto img3
    ''' through g3. It has no Þ or Ý switch and no root or exponent markers in denominators, so
    ''' every denominator character that is not a letter is drawn as it stands, at one height.
    ''' </summary>
    Public Sub gyou23(ByVal xx As Integer, ByVal yy As Integer, ByVal st As String, ByVal su As Integer)
        Dim str As String
        Dim su1 As Integer
        Dim i As Integer
        Dim ka As Integer
        Dim kb As Integer
        Dim c As Integer
        Dim e As Integer
        Dim w1 As Integer
        Dim f As Integer
        Dim p1 As Integer
        Dim p2 As Integer
        Dim p3 As Integer = 0
        Dim p4 As Integer = 0
        Dim p5 As Integer = 0
        Dim p6 As Integer
        Dim fuc As String
        Dim sss As String
        Dim sdan As String
        Dim b As Integer
        Dim img5 As New Bitmap(50, 100)
        Dim g5 As Graphics = Graphics.FromImage(img5)

        c = 40
        yy = 12 + yy
        i = 0
        ka = 0
        For su1 = 1 To st.Length
            ' Lowercase a to z use fonttype3 raised 4 pixels; m and w take 22 pixels and other
            ' letters 15.
            If Strings.Left(st, 1) >= "a" And Strings.Left(st, 1) <= "z" Then
                g3.DrawString(Strings.Left(st, 1), fonttype3, Brushes.Black, xx + i, yy - 6 + 2)
                If Strings.Left(st, 1) = "m" Or Strings.Left(st, 1) = "w" Then
                    i = i + 22
                Else
                    i = i + 15
                End If
                ka = ka + 1
            ElseIf Strings.Left(st, 1) = "~" Then
                g3.DrawString("3", fonttype2, Brushes.Black, xx + i + 3, yy)
                i = i + 12
                ka = ka + 1
            ElseIf Strings.Left(st, 1) = "¡" Then
                g3.DrawString("4", fonttype2, Brushes.Black, xx + i + 3, yy)
                i = i + 12
                ka = ka + 1
            ElseIf Strings.Left(st, 1) = "Í" Then
                g5.FillRectangle(Brushes.White, 0, 0, 50, 100)
                g5.DrawString("(", fonttype1, Brushes.Black, -7, 0)
                ' The opaque 50 by 200 box pasted here covers earlier drawing on img3 in that
                ' area, as in gyou2.
                g3.DrawImage(img5, xx + i + 5, yy - 12, 50, 200)
                i = i + 11
                ka = ka + 1
            ElseIf Strings.Left(st, 1) = "Ì" Then
                g5.FillRectangle(Brushes.White, 0, 0, 50, 100)
                g5.DrawString(")", fonttype1, Brushes.Black, -4, 0)
                g3.DrawImage(img5, xx + i + 3, yy - 12, 50, 200)
                i = i + 14 - 5 + 3
                ka = ka + 1
            ElseIf Strings.Left(st, 1) = "Ú" Then
                g5.FillRectangle(Brushes.White, 0, 0, 50, 100)
                g5.DrawString("{", fonttype1, Brushes.Black, -7, 0)
                g3.DrawImage(img5, xx + i + 5, yy - 12, 50, 200)
                i = i + 11
                ka = ka + 1
            ElseIf Strings.Left(st, 1) = "Ù" Then
                g5.FillRectangle(Brushes.White, 0, 0, 50, 100)
                g5.DrawString("}", fonttype1, Brushes.Black, -4, 0)
                g3.DrawImage(img5, xx + i + 3, yy - 12, 50, 200)
                i = i + 14 - 5 + 3
                ka = ka + 1
            ElseIf Strings.Left(st, 1) = "&" Then
                st = st.Remove(0, 1) + "   "
                f = st.IndexOf("&")
                fuc = Strings.Left(st, f)
                sdan = ""
                For sp As Integer = 1 To fuc.Length + 2
                    sdan = sdan + " "
                Next
                ' The closing & stays at the front for the pass's final Remove, and the added
                ' spaces make up for the characters the token consumed.
                st = st.Remove(0, f) + sdan
                g3.DrawString("√", fonttype1, Brushes.Black, xx + i + 3, yy)
                g3.DrawString(fuc, fonttype1, Brushes.Black, xx + i + 3 + 19, yy)
                i = i + fuc.Length * 16 + 24
                ka = ka + fuc.Length + 1
                g3.DrawLine(pen1b, xx + i - fuc.Length * 16, yy + 1, xx + i, yy + 1)
            ElseIf Strings.Left(st, 1) = "@" Then
                st = st.Remove(0, 1) + "   "
                f = st.IndexOf("@")
                fuc = Strings.Left(st, f)
                sdan = ""
                For sp As Integer = 1 To fuc.Length + 2
                    sdan = sdan + " "
                Next
                st = st.Remove(0, f) + sdan
                g3.DrawString(fuc, fonttype1, Brushes.Black, xx + i + 3, yy)
                i = i + fuc.Length * 16
                ka = ka + fuc.Length
            ElseIf Strings.Left(st, 1) = "¢" Then
                st = st.Remove(0, 1) + "   "
                f = st.IndexOf("¢")
                fuc = Strings.Left(st, f)
                sdan = ""
                For sp As Integer = 1 To fuc.Length + 2
                    sdan = sdan + " "
                Next
                st = st.Remove(0, f) + sdan
                g3.DrawString(fuc, fonttype1, Brushes.Black, xx + i + 3, yy)
                i = i + fuc.Length * 16
                ka = ka + fuc.Length
                g3.DrawArc(pen1b, xx + i - fuc.Length * 8 - 8, yy - 2, 24, 10, 185, 170)
            ElseIf Strings.Left(st, 1) = "Æ" Then
                g3.DrawString("+", fonttype1, Brushes.Black, xx + i + 3, yy - 2)
                g3.DrawString("-", fonttype1, Brushes.Black, xx + i + 3, yy + 8)
                i = i + 17
                ka = ka + 1
            ElseIf Strings.Left(st, 1) = "^" Then
                g3.DrawString("2", fonttype2, Brushes.Black, xx + i + 3, yy)
                i = i + 12
                ka = ka + 1
            ElseIf Strings.Left(st, 1) = "Ò" Then
                g3.DrawString("2", fonttype2, Brushes.Black, xx + i + 3, yy - 12)
                i = i + 12
                ka = ka + 1
            ElseIf Strings.Left(st, 1) = "Ó" Then
                g3.DrawString("3", fonttype2, Brushes.Black, xx + i + 3, yy - 12)
                i = i + 12
                ka = ka + 1
            ElseIf Strings.Left(st, 1) = "#" Then
                ' The fraction token is split as in gyou2: numerator before the /, denominator
                ' before the closing #, with space padding covering the surplus passes.
                st = st.Remove(0, 1) + "  "
                f = st.IndexOf("/")
                str = Strings.Left(st, f)
                st = st.Remove(0, f + 1) + "                   　  "
                f = st.IndexOf("#")
                sss = Strings.Left(st, f)
                st = st.Remove(0, f) + "                    　 "
                i = i + 2
                If str = "0" Then
                    g3.DrawString("0", fonttype1, Brushes.Black, xx + i, yy)
                    i = i + 15
                    ka = ka + 1
                ElseIf sss = "1" Then
                    g3.DrawString(str, fonttype1, Brushes.Black, xx + i, yy)
                    i = i + str.Length * 15
                    ka = ka + str.ToString.Length

                ElseIf str.ToString.Length < sss.ToString.Length Then
                    ' Here w1 centres the shorter numerator over the denominator, 7 pixels per
                    ' character of difference.
                    w1 = (sss.ToString.Length - str.ToString.Length) * 7
                    p1 = xx + i + 5
                    p2 = 0
                    p3 = 0
                    p4 = 0
                    p5 = 0
                    p6 = 0
                    For b = 0 To str.Length - 1
                        If str.Substring(b, 1) = "√" Then
                            g3.DrawString("√", fonttype1, Brushes.Black, p1 + w1, yy - 12)
                            p3 = p1 + 15 + 5
                            p1 = p1 + 15 + 2
                            p2 = 6
                            p5 = 2
                        ElseIf str.Substring(b, 1) = "Æ" Then
                            g3.DrawString("+", fonttype1, Brushes.Black, p1 + w1, yy - 14)
                            g3.DrawString("-", fonttype1, Brushes.Black, p1 + w1, yy - 4)
                            p1 = p1 + 14
                        ElseIf str.Substring(b, 1) = "^" Then
                            g3.DrawString("2", fonttype2, Brushes.Black, p1 + w1 + 4, yy - 12)
                            p1 = p1 + 10
                        Else
                            If str.Substring(b, 1) >= "a" And str.Substring(b, 1) <= "z" Then
                                g3.DrawString(str.Substring(b, 1), fonttype3, Brushes.Black, p1 + w1, yy - 12 - 5 + 2)
                            Else
                                g3.DrawString(str.Substring(b, 1), fonttype1, Brushes.Black, p1 + w1, yy - 12)
                            End If
                            p1 = p1 + 14
                        End If
                        If p2 = 6 Then
                            If str.Substring(b, 1) = "+" Or str.Substring(b, 1) = "-" Then
                                p6 = p1 + 5 - 14
                            End If
                        End If
                    Next
                    If str.IndexOf("√") >= 0 Then
                        ' The overline ends at the last + or - after the root if there is one;
                        ' otherwise it spans 15 pixels per character from the root to the end of
                        ' the numerator, minus 7.
                        g3.DrawLine(pen1b, p3 - 3 + w1, yy - 11, If(p6 > 0, p6 + w1, p3 - 3 + w1 + 15 * (str.Length - str.IndexOf("√")) - 7), yy - 11)
                    End If
                    For b = 0 To sss.Length - 1
                        If sss.Substring(b, 1) >= "a" And sss.Substring(b, 1) <= "z" Then
                            g3.DrawString(sss.Substring(b, 1), fonttype3, Brushes.Black, xx + i + 5 + 15 * b, 23 + yy - 12 - 5 + 2)
                        Else
                            g3.DrawString(sss.Substring(b, 1), fonttype1, Brushes.Black, xx + i + 5 + 15 * b, 23 + yy - 12)

                        End If
                    Next
                    ' A three-character denominator gives kb = 44, a bar from xx + i + 5 to xx + i
                    ' + 57, and a pen advance of 56.
                    kb = sss.ToString.Length * 13 + 5
                    '分数の横線

                    g3.DrawLine(pen1b, xx + i + 5, 25 + yy - 12, xx + i + kb + 13, 25 + yy - 12)
                    i = i + kb + 7 + 5
                    ka = ka + sss.ToString.Length + 1
                Else
                    ' When the numerator is at least as long, it starts at the fraction's left
                    ' edge and w1 centres the denominator under it.
                    w1 = (str.ToString.Length - sss.ToString.Length) * 7
                    p1 = xx + i + 5
                    p2 = 0
                    p3 = 0
                    p4 = 0
                    p5 = 0
                    p6 = 0
                    For b = 0 To str.Length - 1
                        If str.Substring(b, 1) = "√" Then
                            g3.DrawString("√", fonttype1, Brushes.Black, p1, yy - 12)
                            p3 = p1 + 15 + 5
                            p1 = p1 + 15 + 2
                            p2 = 6
                            p5 = 2
                        ElseIf str.Substring(b, 1) = "Æ" Then
                            g3.DrawString("+", fonttype1, Brushes.Black, p1, yy - 14)
                            g3.DrawString("-", fonttype1, Brushes.Black, p1, yy - 4)
                            p1 = p1 + 14
                        ElseIf str.Substring(b, 1) = "^" Then
                            g3.DrawString("2", fonttype2, Brushes.Black, p1 + 4, yy - 12)
                            p1 = p1 + 10
                        Else
                            If str.Substring(b, 1) >= "a" And str.Substring(b, 1) <= "z" Then
                                g3.DrawString(str.Substring(b, 1), fonttype3, Brushes.Black, p1, yy - 12 - 5 + 2)

                            Else
                                g3.DrawString(str.Substring(b, 1), fonttype1, Brushes.Black, p1, yy - 12)
                            End If
                            p1 = p1 + 14
                        End If
                        If p2 = 6 Then
                            If str.Substring(b, 1) = "+" Or str.Substring(b, 1) = "-" Then
                                p6 = p1 + 5 - 14
                            End If
                        End If
                    Next
                    ' The overline runs from p3 to p4, or to p6 when a sign after the root comes
                    ' first.
                    If p2 = 6 Then
                        p4 = p1 + 5
                        If p4 > p6 And p6 > 0 Then
                            g3.DrawLine(pen1b, p3, yy - 11, p6, yy - 11)
                        Else
                            g3.DrawLine(pen1b, p3, yy - 11, p4, yy - 11)
                        End If
                    End If
                    For b = 0 To sss.Length - 1
                        If sss.Substring(b, 1) >= "a" And sss.Substring(b, 1) <= "z" Then
                            g3.DrawString(sss.Substring(b, 1), fonttype3, Brushes.Black, xx + i + 5 + w1 + p5 + 15 * b, 23 + yy - 12 - 5 + 2)
                        Else
                            g3.DrawString(sss.Substring(b, 1), fonttype1, Brushes.Black, xx + i + 5 + w1 + p5 + 15 * b, 23 + yy - 12)
                        End If
                    Next
                    ' For #12/3# with no root, kb = 33, the bar ends at xx + i + 40, and the pen
                    ' advances 40.
                    kb = str.ToString.Length * 14 + 5
                    '分数の横線

                    g3.DrawLine(pen1b, xx + i + 5, 25 + yy - 12, xx + i + kb + 7 + p2, 25 + yy - 12)
                    i = i + kb + 7 + 5 + p2 - 5
                    ka = ka + str.ToString.Length + 1

                End If

            Else
                g3.DrawString(Strings.Left(st, 1), fonttype1, Brushes.Black, xx + i, yy)
                ' The Shift_JIS byte count again splits narrow glyphs (14 pixels, 1 unit) from
                ' wide ones (28 pixels, 2 units).
                If Strings.Left(st, 1).Length = LenB(Strings.Left(st, 1)) Then
                    i = i + 14
                    ka = ka + 1
                Else
                    If Strings.Left(st, 1) = "°" Then
                        i = i + 12
                    Else
                        i = i + 28
                    End If
                    ka = ka + 2
                End If

            End If
            ' Same wrap limits as gyou2: su * 2 half-width units or 27 * su pixels, with trailing
            ' period or comma forms kept on the line being closed.
            If ka >= (su * 2) Or i > 27 * su Then
                If Mid(st, 2, 1) = "。" Or Mid(st, 2, 1) = "，" Or Mid(st, 2, 1) = "," Or Mid(st, 2, 1) = "｡" Then
                    g3.DrawString(Mid(st, 2, 1), fonttype1, Brushes.Black, xx + i, yy)
                    st = st + " "
                    st = st.Remove(0, 1)
                End If
                e = i
                ka = 0
                yy = yy + c
                i = 0
            End If

            st = st.Remove(0, 1)
        Next
        g5.Dispose()
        img5.Dispose()
    End Sub
    ''' <summary>
    ''' Asks for confirmation, then puts the PictureBox image on the clipboard; passing True keeps
    ''' the data available after the application exits.
    ''' </summary>
    Private Sub PictureBox1_MouseClick(sender As Object, e As MouseEventArgs) Handles PictureBox1.MouseClick
        Dim result As DialogResult = MessageBox.Show("クリックボードにコピーしますか？", "", MessageBoxButtons.YesNo, MessageBoxIcon.Information)

        If result = DialogResult.Yes Then
            With PictureBox1
                If .Image IsNot Nothing Then
                    Clipboard.SetDataObject(.Image, True)
                End If
            End With
            MessageBox.Show("クリックボードにコピーしました。")
        End If
    End Sub
    Public Sub Zukei1(ByVal x1 As Integer, x2 As Integer)
        pg.FillRectangle(Brushes.White, 0, 0, 600, 600)
        For i As Integer = 0 To x2 - 1
            pg.DrawLine(pen2b, 100, 200 + 50 * i, 100 + 70 * (x1 - 1), 200 + 50 * i)
        Next
        For i As Integer = 0 To x1 - 1
            pg.DrawLine(pen2b, 100 + 70 * i, 200, 100 + 70 * i, 200 + 50 * (x2 - 1))
        Next
        pg.DrawString("出発", fnt, Brushes.Black, 40, 200 + 50 * (x2 - 1))
        pg.DrawString("終点", fnt, Brushes.Black, 100 + 70 * (x1 - 1), 180)
    End Sub
    ''' <summary>
    ''' Draws x1 steps into pic, descending leftwards from a 40-pixel landing at (500, 200), each a
    ''' 20-pixel riser and a 40-pixel tread. A final segment extends the bottom tread 10 pixels
    ''' further left, where 床 is written. With x1 = 3 the risers stand at x 500, 460 and 420, the
    ''' bottom is at y 260, and the label is at (370, 260).
    ''' </summary>
    Public Sub Zukei2(ByVal x1 As Integer)
        pg.FillRectangle(Brushes.White, 0, 0, 600, 600)
        pg.DrawLine(pen2b, 500, 200, 540, 200)
        For i As Integer = 0 To x1 - 1
            pg.DrawLine(pen2b, 500 - 40 * i, 200 + i * 20, 500 - 40 * i, 220 + i * 20)
            pg.DrawLine(pen2b, 500 - 40 * i, 220 + i * 20, 500 - 40 * (i + 1), 220 + i * 20)
        Next
        pg.DrawLine(pen2b, 500 - 40 * (x1 - 1) - 50, 220 + (x1 - 1) * 20, 500 - 40 * (x1), 220 + (x1 - 1) * 20)
        pg.DrawString("床", fnt, Brushes.Black, 500 - 40 * (x1 - 1) - 50, 220 + (x1 - 1) * 20)
    End Sub
    ''' <summary>
    ''' Draws the Zukei1 lattice plus an 8-pixel dot, labelled Ａ, centred on the grid point in
    ''' column x4 and row x5. Both are counted from 1 at the left and top, so x4 = 2, x5 = 3 puts
    ''' the dot at (170, 300).
    ''' </summary>
    Public Sub Zukei3(ByVal x1 As Integer, x2 As Integer, x4 As Integer, x5 As Integer)
        pg.FillRectangle(Brushes.White, 0, 0, 600, 600)
        For i As Integer = 0 To x2 - 1
            pg.DrawLine(pen2b, 100, 200 + 50 * i, 100 + 70 * (x1 - 1), 200 + 50 * i)
        Next
        For i As Integer = 0 To x1 - 1
            pg.DrawLine(pen2b, 100 + 70 * i, 200, 100 + 70 * i, 200 + 50 * (x2 - 1))
        Next
        pg.FillEllipse(Brushes.Black, 100 + (x4 - 1) * 70 - 4, 200 + 50 * (x5 - 1) - 4, 8, 8)
        pg.DrawString("Ａ", fnt, Brushes.Black, 100 + (x4 - 1) * 70, 200 + 50 * (x5 - 1))
        pg.DrawString("出発", fnt, Brushes.Black, 40, 200 + 50 * (x2 - 1))
        pg.DrawString("終点", fnt, Brushes.Black, 100 + 70 * (x1 - 1), 180)
    End Sub
    Private Sub Form66_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' The font set has to be chosen before any text is drawn, because gyou2 reads these three
        ' fields.
        If Form61.RadioButton1.Checked Then
            fonttype1 = fntb
            fonttype2 = fnttb
            fonttype3 = fntccb
        Else
            fonttype1 = fnt
            fonttype2 = fntt
            fonttype3 = fntcc
        End If
        ' Only indices 1 to 100 are copied, so index 0 and mondai slots 101 to 120 keep their
        ' defaults.
        For i As Integer = 1 To 100
            moniti(i) = Form65.moniti(i)
            monkotas(i) = Form65.monkotas(i)
            za(i) = Form65.za(i)
        Next
        For i As Integer = 1 To 100
            mondai(i) = Form65.mondai(i)
        Next
        ' Clears the whole page to white before the six panels are laid out.
        g.FillRectangle(Brushes.White, 0, 0, img.Width, img.Height)
        ' Each panel is placed by offset, with pdd2 as the x shift and pdd1 as the y shift.
        ' Problems 1 to 3 fill the left column at y 0, 645 and 1290, and problems 4 to 6 the right
        ' column at x 653; the divider at x 650 is drawn after the loop.
        For sg As Integer = 1 To 6
            Dim pdd1 As Integer
            Dim pdd2 As Integer
            Select Case sg
                Case 1
                    pdd2 = 0
                    pdd1 = 0
                Case 2
                    pdd2 = 0
                    pdd1 = 645

                Case 3
                    pdd2 = 0
                    pdd1 = 1290
                Case 4
                    pdd2 = 653
                    pdd1 = 0

                Case 5
                    pdd2 = 653
                    pdd1 = 645
                Case 6
                    pdd2 = 653
                    pdd1 = 1290
            End Select
            ' za(sg) picks the panel layout, and a value matching none of the cases leaves the
            ' panel blank. Layouts 1 and 2 add three numbered sub-items, whose y offsets and texts
            ' come from slots 10 + sg, 20 + sg and 30 + sg, indented 30 pixels and wrapped at su =
            ' 18.
            Select Case za(sg)
                Case 1 To 2
                    ' The heading is the panel number as a full-width digit, drawn at moniti + 13
                    ' so it lines up with gyou2's first line, which starts 12 pixels below moniti.
                    g.DrawString(StrConv(sg.ToString, VbStrConv.Wide) & ".", fnt, Brushes.Black, 0 + pdd2, moniti(sg) + 13 + pdd1)
                    g.DrawString("(1)", fnt, Brushes.Black, 20 + pdd2, moniti(10 + sg) + 13 + pdd1)
                    g.DrawString("(2)", fnt, Brushes.Black, 20 + pdd2, moniti(20 + sg) + 13 + pdd1)
                    g.DrawString("(3)", fnt, Brushes.Black, 20 + pdd2, moniti(30 + sg) + 13 + pdd1)
                    gyou2(20 + pdd2, moniti(sg) + pdd1, mondai(sg), 20)
                    gyou2(50 + pdd2, moniti(10 + sg) + pdd1, mondai(10 + sg), 18)
                    gyou2(50 + pdd2, moniti(20 + sg) + pdd1, mondai(20 + sg), 18)
                    gyou2(50 + pdd2, moniti(30 + sg) + pdd1, mondai(30 + sg), 18)
                Case 3
                    g.DrawString(StrConv(sg.ToString, VbStrConv.Wide) & ".", fnt, Brushes.Black, 0 + pdd2, moniti(sg) + 13 + pdd1)
                    gyou2(20 + pdd2, moniti(sg) + pdd1, mondai(sg), 20)
                Case 4
                    ' Integer.Parse turns the monkotas strings into figure sizes and throws on
                    ' text that is not a plain integer. pic is pasted at the panel origin before
                    ' the text, because its opaque white 600 by 600 square would cover anything
                    ' drawn there first.
                    Zukei1(Integer.Parse(monkotas(sg + 10)), Integer.Parse(monkotas(sg + 20)))
                    g.DrawImage(pic, pdd2, pdd1)
                    g.DrawString(StrConv(sg.ToString, VbStrConv.Wide) & ".", fnt, Brushes.Black, 0 + pdd2, moniti(sg) + 13 + pdd1)
                    gyou2(20 + pdd2, moniti(sg) + pdd1, mondai(sg), 20)

                Case 5
                    Zukei2(Integer.Parse(monkotas(sg + 10)))
                    g.DrawImage(pic, pdd2, pdd1)
                    g.DrawString(StrConv(sg.ToString, VbStrConv.Wide) & ".", fnt, Brushes.Black, 0 + pdd2, moniti(sg) + 13 + pdd1)
                    gyou2(20 + pdd2, moniti(sg) + pdd1, mondai(sg), 20)

                Case 6
                    ' Layout 6 takes the dot's row from mondai(10 + sg) rather than monkotas, so
                    ' that slot must hold a plain integer.
                    Zukei3(Integer.Parse(monkotas(10 + sg)), Integer.Parse(monkotas(20 + sg)), Integer.Parse(monkotas(30 + sg)), Integer.Parse(mondai(10 + sg)))
                    g.DrawImage(pic, pdd2, pdd1)
                    g.DrawString(StrConv(sg.ToString, VbStrConv.Wide) & ".", fnt, Brushes.Black, 0 + pdd2, moniti(sg) + 13 + pdd1)
                    gyou2(20 + pdd2, moniti(sg) + pdd1, mondai(sg), 20)

            End Select
        Next
        ' The divider is drawn last, and the finished img is handed to PictureBox1, which the
        ' print and clipboard handlers read.
        g.DrawLine(pen1b, 650, 50, 650, 1910)
        PictureBox1.Image = img

    End Sub
End Class
