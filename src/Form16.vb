''' <summary>
''' Lays out up to six marked-up problems, each with three sub-items, on one 1300x1935 bitmap in a
''' grid of two columns and three rows, shows it in PictureBox1, and lets the user print it or copy
''' it to the clipboard. On load the form takes the font weight from a radio button on Form11 and
''' copies problem texts and vertical offsets from Form15. It then calls gyou2 once for each text.
''' gyou2 reads its string one character at a time, treats certain marker characters as commands for
''' small digits, radicals, stacked fractions and tall brackets, moves a pixel cursor to the right,
''' and wraps to a new 40-pixel line at a width limit. gyou23 and kakko do the same kind of drawing
''' on the smaller img3 surface through g3, and gkakko draws on img through g.
''' </summary>
Public Class Form16
    Dim memoryImage As Bitmap
    Public canvas As Bitmap = New Bitmap(1300, 1935)
    Public gc As Graphics = Graphics.FromImage(canvas)
    ''' <summary>
    ''' Page bitmap that Form16_Load paints through g and then hands to PictureBox1. Its 1300-pixel
    ''' width holds two columns split by the rule drawn at x=650.
    ''' </summary>
    Dim img As Bitmap = New Bitmap(1300, 1935)
    Dim g As Graphics = Graphics.FromImage(img)
    Dim img2 As Bitmap = New Bitmap(600, 600)
    Dim g2 As Graphics = Graphics.FromImage(img2)
    ''' <summary>
    ''' Narrow surface that only gyou23 and kakko draw on, through g3.
    ''' </summary>
    Dim img3 As Bitmap = New Bitmap(300, 600)
    Dim g3 As Graphics = Graphics.FromImage(img3)
    Dim img4 As Bitmap = New Bitmap(600, 600)
    Dim g4 As Graphics = Graphics.FromImage(img4)
    Dim pic As Bitmap = New Bitmap(600, 600)
    Dim pg As Graphics = Graphics.FromImage(pic)
    ''' <summary>
    ''' fntc is used for the brace glyph in kakko and gkakko, and fnt for the problem numbers and
    ''' labels. The other working fonts reach the drawing routines through fonttype1 to fonttype3.
    ''' </summary>
    Dim fntcm As Font = New Font("Times New Roman", 23)
    Dim fnts As Font = New Font("ＭＳ Ｐ明朝", 16)
    Dim fnt As Font = New Font("ＭＳ 明朝", 20)
    Dim fntb As Font = New Font("ＭＳ 明朝", 20, FontStyle.Bold)
    Dim fntn As Font = New Font("ＭＳ 明朝", 20, FontStyle.Italic)
    Dim fnti As Font = New Font("ＭＳ 明朝", 20, FontStyle.Italic)
    Dim fntc As Font = New Font("Times New Roman", 26)
    Dim fntcc As Font = New Font("Times New Roman", 22, FontStyle.Italic)
    Dim fntccb As Font = New Font("Times New Roman", 22, FontStyle.Bold Or FontStyle.Italic)
    Dim fntg As Font = New Font("ＭＳ 明朝", 16)
    Dim fntgi As Font = New Font("ＭＳ 明朝", 16, FontStyle.Italic)
    Dim fntge As Font = New Font("Times New Roman", 16, FontStyle.Italic)
    Dim fnt1 As Font = New Font("ＭＳ Ｐゴシック", 20)
    Dim fntt As Font = New Font("ＭＳ Ｐゴシック", 12)
    Dim fnttb As Font = New Font("ＭＳ Ｐゴシック", 12, FontStyle.Bold)
    Dim fnte As Font = New Font("Times New Roman", 32, FontStyle.Italic)
    ''' <summary>
    ''' pen1b draws every fraction bar, overline, radical bar and arc in this class.
    ''' </summary>
    Dim pen1b As Pen = New Pen(Color.Black, 1)
    Dim pen2b As Pen = New Pen(Color.Black, 2)
    Dim pen3b As Pen = New Pen(Color.Black, 3)
    Dim pen4b As Pen = New Pen(Color.Black, 4)
    Dim hpen As Pen = New Pen(Color.Black, 1)
    Dim npen As Pen = New Pen(Color.Black, 1)
    Dim pen1r As Pen = New Pen(Color.Red, 1)
    Dim rnd As New Random
    ''' <summary>
    ''' Arrays are read from index 1, and Form16_Load never fills index 0. moniti(n) is the vertical
    ''' offset of item n inside its row and mondai(n) is its marked-up text. Items 1 to 6 are the
    ''' main problems, and 10+k, 20+k and 30+k are the three sub-items of problem k.
    ''' </summary>
    Public moniti(100) As Integer
    Public monkotas(100) As String
    Public mondai(120) As String
    Public monnum As Integer
    ''' <summary>
    ''' Form16_Load sets these once, and gyou2 and gyou23 need them set before they run. fonttype1
    ''' draws ordinary characters and brackets, fonttype2 draws the small digits, and fonttype3
    ''' draws lowercase letters in italic.
    ''' </summary>
    Dim fonttype1 As Font
    Dim fonttype2 As Font
    Dim fonttype3 As Font
    Public za(100) As String

    ''' <summary>
    ''' Counts bytes under Shift_JIS encoding. gyou2 and gyou23 compare this with the character
    ''' count to tell half-width from full-width characters: "a" gives 1 byte for 1 character, while
    ''' a kana gives 2.
    ''' </summary>
    Shared Function LenB(stTarget As String) As Integer
        Return System.Text.Encoding.GetEncoding("Shift_JIS").GetByteCount(stTarget)
    End Function

    '取り出す文字列が元の文字列より長かった場合は元の文字列を返す
    Public Shared Function sRight(stTarget As String, iLength As Integer) As String
        ' Example: sRight("abcde", 2) returns "de", and sRight("ab", 5) returns "ab" unchanged.
        If iLength <= stTarget.Length Then
            Return stTarget.Substring(stTarget.Length - iLength)
        End If
        Return stTarget
    End Function

    '取り出す文字列が元の文字列より長かった場合は元の文字列を返す
    Public Shared Function sLeft(stTarget As String, iLength As Integer) As String
        ' Example: sLeft("abcde", 2) returns "ab", and sLeft("ab", 5) returns "ab" unchanged.
        If iLength <= stTarget.Length Then
            Return stTarget.Substring(0, iLength)
        End If
        Return stTarget
    End Function
    ''' <summary>
    ''' Builds a one-page print job drawn by pd_PrintPage. The print dialog and the page setup
    ''' dialog share the same PrintDocument, so the printer and page choices both apply to it, and
    ''' printing starts only when both dialogs return OK.
    ''' </summary>
    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        Dim pd = New Printing.PrintDocument
        AddHandler pd.PrintPage, AddressOf Me.pd_PrintPage
        Dim printDialog = New PrintDialog
        printDialog.Document = pd
        Dim pageDialog = New PageSetupDialog
        pageDialog.Document = pd
        ' Margin values are in hundredths of an inch, so each margin starts at 1.5 inches. The
        ' page setup dialog can still change them.
        pageDialog.PageSettings.Margins.Top = 150
        pageDialog.PageSettings.Margins.Bottom = 150
        pageDialog.PageSettings.Margins.Right = 150
        pageDialog.PageSettings.Margins.Left = 150

        ' The printer is chosen first, so the page setup dialog that follows shows paper sizes for
        ' that printer.
        If (printDialog.ShowDialog = Windows.Forms.DialogResult.OK) Then
            If pageDialog.ShowDialog = Windows.Forms.DialogResult.OK Then
                pd.Print()

            End If
        End If
    End Sub
    ''' <summary>
    ''' The whole page image is stretched to fill the margin rectangle. The 1300x1935 bitmap is
    ''' therefore scaled to the paper, and its aspect ratio is kept only when the margin box happens
    ''' to have the same proportions.
    ''' </summary>
    Private Sub pd_PrintPage(ByVal sender As Object, ByVal e As Drawing.Printing.PrintPageEventArgs)
        Dim rectangle As Rectangle = e.MarginBounds
        e.Graphics.DrawImage(PictureBox1.Image, rectangle)
        ' Everything fits on a single page, so the job ends after this call.
        e.HasMorePages = False
    End Sub

    ''' <summary>
    ''' Draws a vertically stretched curly brace on g3. The glyph is rendered on a white 30x60 tile,
    ''' and the tile is drawn at (xx-10, yy-13) scaled to 30 wide and bai tall. For example, bai=120
    ''' doubles the glyph's height. The white tile also blanks whatever lay under that 30-pixel
    ''' strip.
    ''' </summary>
    Sub kakko(ByVal xx As Integer, ByVal yy As Integer, ByVal bai As Integer)
        Dim img5 As Bitmap = New Bitmap(30, 60)
        Dim g5 As Graphics = Graphics.FromImage(img5)
        g5.FillRectangle(Brushes.White, 0, 0, 30, 60)
        g5.DrawString("{", fntc, Brushes.Black, 0, 0)
        g3.DrawImage(img5, xx - 10, yy - 13, 30, bai)
        ' A new tile is made on every call, so it is released here.
        g5.Dispose()
        img5.Dispose()
    End Sub


    ''' <summary>
    ''' Does the same as kakko but draws onto g, the page bitmap shown in PictureBox1.
    ''' </summary>
    Sub gkakko(ByVal xx As Integer, ByVal yy As Integer, ByVal bai As Integer)
        Dim img5 As Bitmap = New Bitmap(30, 60)
        Dim g5 As Graphics = Graphics.FromImage(img5)
        g5.FillRectangle(Brushes.White, 0, 0, 30, 60)
        g5.DrawString("{", fntc, Brushes.Black, 0, 0)
        g.DrawImage(img5, xx - 10, yy - 13, 30, bai)
        g5.Dispose()
        img5.Dispose()
    End Sub

    ''' <summary>
    ''' Draws marked-up string st on g starting at (xx, yy). s is the horizontal cursor in pixels
    ''' and su1 counts width in half-width units, where a full-width character counts 2. su sets the
    ''' wrap limit. Each pass handles the first character of st, or a whole delimited group, then
    ''' advances s and su1, checks for a wrap, and finally removes one character from the front of
    ''' st.
    ''' </summary>
    Sub gyou2(ByVal xx As Integer, ByVal yy As Integer, ByVal st As String, ByVal su As Integer)
        Dim s, su1, kanma, kanmas, hiss, hi2, gyou, gyous, go, pkanma, pmoji, hankaku As Integer
        Dim pc, pm, pc1, ps As String
        ' Reusable 50x100 scratch tile for the tall bracket glyphs. It is repainted white before
        ' each use.
        Dim img5 As Bitmap = New Bitmap(50, 100)
        Dim g5 As Graphics = Graphics.FromImage(img5)
        ' When True, denominator characters of a fraction are drawn 4 pixels lower (yy-8 instead
        ' of yy-12). The Þ and Ý markers switch it on and off, and the ß and á denominator markers
        ' switch it on.
        Dim mae As Boolean = False
        ' Line pitch: each wrap moves yy down 40 pixels.
        gyou = 40
        yy = 12 + yy
        s = 0
        su1 = 0
        Dim KE1, KE2 As Integer
        Dim i As Integer
        ' The number of passes is fixed at the original length of st. Group markers consume
        ' several characters in one pass but append spaces, so st always has characters left to
        ' remove. The extra passes at the end draw only those blanks.
        For i = 1 To st.Length
            ' Þ and Ý only switch mae. They take up no width, so s and su1 stay unchanged.
            If Strings.Left(st, 1) = "Þ" Then
                mae = True
            ElseIf Strings.Left(st, 1) = "Ý" Then
                mae = False
            ElseIf Strings.Left(st, 1) >= "a" And Strings.Left(st, i) < "{" Then
                g.DrawString(Strings.Left(st, 1), fonttype3, Brushes.Black, xx + s, yy - 6 + 2)
                If Strings.Left(st, 1) = "m" Or Strings.Left(st, 1) = "w" Then
                    s = s + 22
                Else
                    s = s + 15
                End If
                su1 = su1 + 1
            ElseIf Strings.Left(st, 1) = "~" Then
                ' ~, ¡ and ^ draw the small digits 3, 4 and 2 in fonttype2 at the line's own top.
                ' Each takes 12 pixels and one unit.
                g.DrawString("3", fonttype2, Brushes.Black, xx + s + 3, yy)
                s = s + 12
                su1 = su1 + 1
            ElseIf Strings.Left(st, 1) = "¡" Then
                g.DrawString("4", fonttype2, Brushes.Black, xx + s + 3, yy)
                s = s + 12
                su1 = su1 + 1
            ElseIf Strings.Left(st, 1) = "Í" Then
                ' Tall bracket: the glyph is drawn at normal size on the scratch tile, and the
                ' tile is then drawn at 50x200, twice its height, starting 12 pixels above the
                ' line. This lets it span both rows of a fraction. Opening brackets advance 11
                ' pixels and closing ones 12.
                g5.FillRectangle(Brushes.White, 0, 0, 50, 100)
                g5.DrawString("(", fonttype1, Brushes.Black, -7, 0)
                g.DrawImage(img5, xx + s + 5, yy - 12, 50, 200)
                s = s + 11
                su1 = su1 + 1
            ElseIf Strings.Left(st, 1) = "Ì" Then
                g5.FillRectangle(Brushes.White, 0, 0, 50, 100)
                g5.DrawString(")", fonttype1, Brushes.Black, -4, 0)
                g.DrawImage(img5, xx + s + 3, yy - 12, 50, 200)
                s = s + 14 - 5 + 3
                su1 = su1 + 1
            ElseIf Strings.Left(st, 1) = "Ú" Then
                g5.FillRectangle(Brushes.White, 0, 0, 50, 100)
                g5.DrawString("{", fonttype1, Brushes.Black, -7, 0)
                g.DrawImage(img5, xx + s + 5, yy - 12, 50, 200)
                s = s + 11
                su1 = su1 + 1
            ElseIf Strings.Left(st, 1) = "Ù" Then
                g5.FillRectangle(Brushes.White, 0, 0, 50, 100)
                g5.DrawString("}", fonttype1, Brushes.Black, -4, 0)
                g.DrawImage(img5, xx + s + 3, yy - 12, 50, 200)
                s = s + 14 - 5 + 3
                su1 = su1 + 1
            ElseIf Strings.Left(st, 1) = "&" Then
                ' Radical group &text&. The closing & must appear later in st, because its index
                ' gives the length of the enclosed text pm. The √ is drawn, then pm 19 pixels to
                ' its right, and s advances 16 pixels per character plus 24. Example: for pm="2",
                ' s grows by 40 and the overline runs over the last 16 of those pixels, at yy+1.
                st = st.Remove(0, 1) & "   "
                go = st.IndexOf("&")
                pm = Strings.Left(st, go)
                ps = ""
                For gyous = 1 To pm.Length + 2
                    ps = ps & " "
                Next
                ' st now starts at the closing &, which the removal at the end of this pass
                ' discards. Appending ps keeps enough characters for the remaining passes.
                st = st.Remove(0, go) & ps
                g.DrawString("√", fonttype1, Brushes.Black, xx + s + 3, yy)
                g.DrawString(pm, fonttype1, Brushes.Black, xx + s + 3 + 19, yy)
                s = s + pm.Length * 16 + 24
                su1 = su1 + pm.Length + 1
                g.DrawLine(pen1b, xx + s - pm.Length * 16, yy + 1, xx + s, yy + 1)
            ElseIf Strings.Left(st, 1) = "@" Then
                ' Group @text@ draws the enclosed text as one string in a single pass. The wrap
                ' check runs only after the whole group, so the group is never split across lines.
                ' Width is 16 pixels per character.
                st = st.Remove(0, 1) & "   "
                go = st.IndexOf("@")
                pm = Strings.Left(st, go)
                ps = ""
                For gyous = 1 To pm.Length + 2
                    ps = ps & " "
                Next
                st = st.Remove(0, go) & ps
                g.DrawString(pm, fonttype1, Brushes.Black, xx + s + 3, yy)
                s = s + pm.Length * 16
                su1 = su1 + pm.Length
            ElseIf Strings.Left(st, 1) = "¢" Then
                ' Group ¢text¢ draws the text like @ and adds a small arc. Angles from 185 through
                ' 355 trace the upper half of a 24x10 ellipse, centred near the text's middle.
                ' Example: for pm="AB" starting at s0, s becomes s0+32 and the arc spans s0+8 to
                ' s0+32.
                st = st.Remove(0, 1) & "   "
                go = st.IndexOf("¢")
                pm = Strings.Left(st, go)
                ps = ""
                For gyous = 1 To pm.Length + 2
                    ps = ps & " "
                Next
                st = st.Remove(0, go) & ps
                g.DrawString(pm, fonttype1, Brushes.Black, xx + s + 3, yy)
                s = s + pm.Length * 16
                su1 = su1 + pm.Length
                g.DrawArc(pen1b, xx + s - pm.Length * 8 - 8, yy - 2, 24, 10, 185, 170)
            ElseIf Strings.Left(st, 1) = "Æ" Then
                ' Æ stacks + over - in a cell 17 pixels wide.
                g.DrawString("+", fonttype1, Brushes.Black, xx + s + 3, yy - 2)
                g.DrawString("-", fonttype1, Brushes.Black, xx + s + 3, yy + 8)
                s = s + 17
                su1 = su1 + 1
            ElseIf Strings.Left(st, 1) = "^" Then
                ' ^ draws the small 2 level with the line. Ò and Ó below draw 2 and 3 twelve
                ' pixels higher.
                g.DrawString("2", fonttype2, Brushes.Black, xx + s + 3, yy)
                s = s + 12
                su1 = su1 + 1
            ElseIf Strings.Left(st, 1) = "Ò" Then
                g.DrawString("2", fonttype2, Brushes.Black, xx + s + 3, yy - 12)
                s = s + 12
                su1 = su1 + 1
            ElseIf Strings.Left(st, 1) = "Ó" Then
                g.DrawString("3", fonttype2, Brushes.Black, xx + s + 3, yy - 12)
                s = s + 12
                su1 = su1 + 1
            ElseIf Strings.Left(st, 1) = "#" Then
                ' Fraction group #numerator/denominator#. pc becomes the text before /, and pc1
                ' the text up to the closing #. The padding appended at each step keeps st long
                ' enough for the fixed pass count. A / and a closing # must both follow, or
                ' IndexOf returns -1 and Left fails.
                st = st.Remove(0, 1) & "  "
                kanma = st.IndexOf("/")
                pc = Strings.Left(st, kanma)
                st = st.Remove(0, kanma + 1) & "                   　  "
                kanma = st.IndexOf("#")
                pc1 = Strings.Left(st, kanma)
                st = st.Remove(0, kanma) & "                    　 "

                ' A 2-pixel gap is left before the fraction.
                s = s + 2
                ' A numerator of "0" prints a plain 0, and a denominator of "1" prints the
                ' numerator inline. Neither case draws a bar.
                If pc = "0" Then
                    g.DrawString("0", fonttype1, Brushes.Black, xx + s, yy)
                    s = s + 15
                    su1 = su1 + 1
                ElseIf pc1 = "1" Then
                    g.DrawString(pc, fonttype1, Brushes.Black, xx + s, yy)
                    s = s + pc.Length * 15
                    su1 = su1 + pc.ToString.Length
                ElseIf pc.ToString.Length < pc1.ToString.Length Then
                    ' The denominator is longer, so the numerator shifts right by 7 pixels per
                    ' extra denominator character to centre it. Example: pc="1" and pc1="123"
                    ' gives hiss=14.
                    hiss = (pc1.ToString.Length - pc.ToString.Length) * 7
                    hi2 = xx + s + 5
                    pkanma = 0
                    kanmas = 0
                    pmoji = 0
                    gyous = 0
                    go = 0
                    Dim k1 As Integer
                    For k1 = 0 To pc.Length - 1
                        If pc.Substring(k1, 1) = "√" Then
                            g.DrawString("√", fonttype1, Brushes.Black, hi2 + hiss, yy - 12)
                            kanmas = hi2 + 15 + 5
                            hi2 = hi2 + 15 + 2
                            pkanma = 6
                            gyous = 2
                            KE1 = hi2
                            KE2 = pc.Length - pc.IndexOf("√")
                        ElseIf pc.Substring(k1, 1) = "Æ" Then
                            g.DrawString("+", fonttype1, Brushes.Black, hi2 + hiss, yy - 14)
                            g.DrawString("-", fonttype1, Brushes.Black, hi2 + hiss, yy - 4)
                            hi2 = hi2 + 14
                        ElseIf pc.Substring(k1, 1) = "^" Then
                            g.DrawString("2", fonttype2, Brushes.Black, hi2 + hiss + 4, yy - 12)
                            hi2 = hi2 + 10
                        Else
                            ' Numerator characters go one row up at yy-12, 14 pixels apart. A √
                            ' makes the following characters part of an overline: KE1 marks where
                            ' the bar starts and KE2 counts characters from √ to the end. go
                            ' records the position of the last + or - after the √.
                            If pc.Substring(k1, 1) >= "a" And pc.Substring(k1, 1) <= "z" Then
                                g.DrawString(pc.Substring(k1, 1), fonttype3, Brushes.Black, hi2 + hiss, yy - 12 - 5 + 2)
                            Else
                                g.DrawString(pc.Substring(k1, 1), fonttype1, Brushes.Black, hi2 + hiss, yy - 12)
                            End If
                            hi2 = hi2 + 14
                        End If
                        If pkanma = 6 Then
                            If pc.Substring(k1, 1) = "+" Or pc.Substring(k1, 1) = "-" Then go = hi2 + 5 - 14
                        End If
                    Next
                    ' The overline stops at the last + or - when there is one. Otherwise it runs
                    ' 15 pixels per character from the √ onward, minus 7. Example: pc="√3" gives
                    ' KE2=2 and a bar 23 pixels long.
                    If pc.IndexOf("√") >= 0 Then
                        g.DrawLine(pen1b, KE1 + hiss, yy - 11, If(go > 0, go + hiss, KE1 + hiss + 15 * KE2 - 7), yy - 11)
                    End If
                    Dim i1 As Integer
                    ' Denominator characters sit 23 pixels below the numerator, 15 pixels apart. ß
                    ' and á draw a √ with a 10- or 25-pixel bar and set mae, so the characters
                    ' that follow drop 4 pixels.
                    For i1 = 0 To pc1.Length - 1
                        If pc1.Substring(i1, 1) >= "a" And pc1.Substring(i1, 1) <= "z" Then
                            g.DrawString(pc1.Substring(i1, 1), fonttype3, Brushes.Black, xx + s + 5 + 15 * i1, 23 + yy - 12 - 5 + 2)
                        ElseIf pc1.Substring(i1, 1) = "^" Then
                            g.DrawString("2", fonttype2, Brushes.Black, xx + s + 5 + 15 * i1, 23 + yy - 12 + 2)
                        ElseIf pc1.Substring(i1, 1) = "ß" Then
                            g.DrawString("√", fonttype1, Brushes.Black, xx + s + 5 + 15 * i1, 23 + yy - 8)
                            mae = True
                            g.DrawLine(pen1b, xx + s + 15 + 15 * (i1 + 1), 25 + yy - 9, xx + s + 15 + 15 * (i1 + 1) + 10, 25 + yy - 9)
                        ElseIf pc1.Substring(i1, 1) = "á" Then
                            g.DrawString("√", fonttype1, Brushes.Black, xx + s + 5 + 15 * i1, 23 + yy - 8)
                            mae = True
                            g.DrawLine(pen1b, xx + s + 15 + 15 * (i1 + 1), 25 + yy - 9, xx + s + 15 + 15 * (i1 + 1) + 25, 25 + yy - 9)
                        Else
                            If mae = False Then
                                g.DrawString(pc1.Substring(i1, 1), fonttype1, Brushes.Black, xx + s + 5 + 15 * i1, 23 + yy - 12)
                            Else
                                g.DrawString(pc1.Substring(i1, 1), fonttype1, Brushes.Black, xx + s + 5 + 15 * i1, 23 + yy - 8)
                            End If
                        End If
                    Next
                    ' The fraction bar is 13 pixels per denominator character plus 5. Example:
                    ' pc1="12" gives pmoji=31, a bar from s+5 to s+44, and s grows by 43.
                    pmoji = pc1.ToString.Length * 13 + 5
                    g.DrawLine(pen1b, xx + s + 5, 25 + yy - 12, xx + s + pmoji + 13, 25 + yy - 12)
                    ' The whole fraction counts as one unit more than the denominator length for
                    ' the su1 wrap limit.
                    s = s + pmoji + 7 + 5
                    su1 = su1 + pc1.ToString.Length + 1
                Else
                    ' The numerator is at least as long, so the denominator shifts by hiss. It
                    ' shifts 2 more pixels (gyous) when the numerator holds a √, to stay under the
                    ' radicand.
                    hiss = (pc.ToString.Length - pc1.ToString.Length) * 7
                    hi2 = xx + s + 5
                    pkanma = 0
                    kanmas = 0
                    pmoji = 0
                    gyous = 0
                    go = 0
                    Dim k3 As Integer
                    For k3 = 0 To pc.Length - 1
                        If pc.Substring(k3, 1) = "√" Then
                            g.DrawString("√", fonttype1, Brushes.Black, hi2, yy - 12)
                            kanmas = hi2 + 15 + 5
                            hi2 = hi2 + 15 + 2
                            pkanma = 6
                            gyous = 2

                        ElseIf pc.Substring(k3, 1) = "Æ" Then
                            g.DrawString("+", fonttype1, Brushes.Black, hi2, yy - 14)
                            g.DrawString("-", fonttype1, Brushes.Black, hi2, yy - 4)
                            hi2 = hi2 + 14
                        ElseIf pc.Substring(k3, 1) = "^" Then
                            g.DrawString("2", fonttype2, Brushes.Black, hi2 + 4, yy - 12)
                            hi2 = hi2 + 10
                        ElseIf pc.Substring(k3, 1) >= "a" And pc.Substring(k3, 1) <= "z" Then
                            g.DrawString(pc.Substring(k3, 1), fonttype3, Brushes.Black, hi2, yy - 12 - 5 + 2)
                            hi2 = hi2 + 14
                        Else
                            g.DrawString(pc.Substring(k3, 1), fonttype1, Brushes.Black, hi2, yy - 12)
                            hi2 = hi2 + 14
                        End If

                        If pkanma = 6 Then
                            If pc.Substring(k3, 1) = "+" Or pc.Substring(k3, 1) = "-" Then go = hi2 + 5 - 14
                        End If
                    Next
                    ' The overline runs from just past the √ to the end of the numerator, or stops
                    ' earlier at a + or - that follows the √.
                    If pkanma = 6 Then
                        kanma = hi2 + 5
                        If kanma > go And go > 0 Then
                            g.DrawLine(pen1b, kanmas, yy - 11, go, yy - 11)
                        Else
                            g.DrawLine(pen1b, kanmas, yy - 11, kanma, yy - 11)
                        End If
                    End If
                    Dim i1 As Integer
                    For i1 = 0 To pc1.Length - 1
                        If pc1.Substring(i1, 1) >= "a" And pc1.Substring(i1, 1) <= "z" Then
                            g.DrawString(pc1.Substring(i1, 1), fonttype3, Brushes.Black, xx + s + 5 + hiss + gyous + 15 * i1, 23 + yy - 12 - 5 + 2)
                        ElseIf pc1.Substring(i1, 1) = "^" Then
                            g.DrawString("2", fonttype2, Brushes.Black, xx + s + 5 + hiss + gyous + 15 * i1, 23 + yy - 12 + 2)
                        ElseIf pc1.Substring(i1, 1) = "ß" Then
                            g.DrawString("√", fonttype1, Brushes.Black, xx + s + 5 + hiss + gyous + 15 * i1, 23 + yy - 8)
                            mae = True
                            g.DrawLine(pen1b, xx + s + 15 + hiss + gyous + 15 * (i1 + 1), 25 + yy - 9, xx + s + 15 + hiss + gyous + 15 * (i1 + 1) + 10, 25 + yy - 9)
                        ElseIf pc1.Substring(i1, 1) = "á" Then
                            g.DrawString("√", fonttype1, Brushes.Black, xx + s + 5 + hiss + gyous + 15 * i1, 23 + yy - 8)
                            mae = True
                            g.DrawLine(pen1b, xx + s + 15 + hiss + gyous + 15 * (i1 + 1), 25 + yy - 9, xx + s + 15 + hiss + gyous + 15 * (i1 + 1) + 25, 25 + yy - 9)
                        Else
                            If mae = False Then
                                g.DrawString(pc1.Substring(i1, 1), fonttype1, Brushes.Black, xx + s + 5 + hiss + gyous + 15 * i1, 23 + yy - 12)
                            Else
                                g.DrawString(pc1.Substring(i1, 1), fonttype1, Brushes.Black, xx + s + 5 + hiss + gyous + 15 * i1, 23 + yy - 8)
                            End If
                        End If
                    Next
                    ' Here the bar width follows the numerator at 14 pixels per character plus 5,
                    ' and extends 6 more pixels (pkanma) when the numerator has a √. Example:
                    ' pc="12" and pc1="3" gives pmoji=33, a bar from s+5 to s+40, and s grows by
                    ' 40.
                    pmoji = pc.ToString.Length * 14 + 5
                    g.DrawLine(pen1b, xx + s + 5, 25 + yy - 12, xx + s + pmoji + 7 + pkanma, 25 + yy - 12)
                    s = s + pmoji + 7 + 5 + pkanma - 5
                    su1 = su1 + pc.ToString.Length + 1
                End If
            Else
                ' Any other character is drawn in fonttype1. Its width class comes from LenB:
                ' single-byte characters take 14 pixels and one unit, and double-byte characters
                ' take 28 pixels and two units.
                g.DrawString(Strings.Left(st, 1), fonttype1, Brushes.Black, xx + s, yy)
                If Strings.Left(st, 1).Length = LenB(Strings.Left(st, 1)) Then
                    s = s + 14
                    su1 = su1 + 1
                Else
                    ' ° is double-byte under Shift_JIS and lands in this branch, but it is narrow,
                    ' so it advances only 12 pixels.
                    If Strings.Left(st, 1) = "°" Then
                        s = s + 12
                    Else
                        s = s + 28
                    End If
                    su1 = su1 + 2
                End If
            End If
            ' A line wraps when su1 reaches 2*su units or s passes 27*su pixels. With su=18 that
            ' is 36 units or more than 486 pixels, and with su=20 it is 40 units or 540 pixels.
            If su1 >= su * 2 Or s > 27 * su Then
                ' A period or comma that would begin the next line is drawn at the end of this
                ' line instead. Dropping the current character here means the removal at the end
                ' of the pass discards the punctuation. The appended space keeps the pass count
                ' covered.
                If Mid$(st, 2, 1) = "。" Or Mid$(st, 2, 1) = "，" Or Mid$(st, 2, 1) = "," Or Mid$(st, 2, 1) = "｡" Then
                    g.DrawString(Mid$(st, 2, 1), fonttype1, Brushes.Black, xx + s, yy)
                    st = st & " "
                    st = st.Remove(0, 1)
                End If
                hankaku = s
                su1 = 0
                ' The next line starts 40 pixels lower at the left edge xx, and its unit count
                ' restarts from zero.
                yy = yy + gyou
                s = 0
            End If
            ' This removal is what steps the loop through st. Every branch above leaves the
            ' current character, or a group's closing marker, at the front of st for it.
            st = st.Remove(0, 1)
        Next
        g5.Dispose()
        img5.Dispose()

    End Sub


    ''' <summary>
    ''' Runs the same parsing, advancing and wrapping as gyou2, but draws onto g3. It has no Þ/Ý
    ''' switches and no ß/á denominator radicals, so mae is never used and denominators sit at one
    ''' height.
    ''' </summary>
    Sub gyou23(ByVal xx As Integer, ByVal yy As Integer, ByVal st As String, ByVal su As Integer)
        Dim s, su1, kanma, kanmas, hiss, hi2, gyou, gyous, go, pkanma, pmoji, hankaku As Integer
        Dim pc, pm, pc1, ps As String
        Dim img5 As Bitmap = New Bitmap(50, 100)
        Dim g5 As Graphics = Graphics.FromImage(img5)

        gyou = 40
        yy = 12 + yy
        s = 0
        su1 = 0
        Dim i As Integer
        For i = 1 To st.Length
            ' Lowercase letters are detected by the range a to z and drawn raised in italic
            ' fonttype3, with m and w wider.
            If Strings.Left(st, 1) >= "a" And Strings.Left(st, 1) <= "z" Then
                g3.DrawString(Strings.Left(st, 1), fonttype3, Brushes.Black, xx + s, yy - 6 + 2)
                If Strings.Left(st, 1) = "m" Or Strings.Left(st, 1) = "w" Then
                    s = s + 22
                Else
                    s = s + 15
                End If
                su1 = su1 + 1
            ElseIf Strings.Left(st, 1) = "~" Then
                g3.DrawString("3", fonttype2, Brushes.Black, xx + s + 3, yy)
                s = s + 12
                su1 = su1 + 1
            ElseIf Strings.Left(st, 1) = "¡" Then
                g3.DrawString("4", fonttype2, Brushes.Black, xx + s + 3, yy)
                s = s + 12
                su1 = su1 + 1
            ElseIf Strings.Left(st, 1) = "Í" Then
                g5.FillRectangle(Brushes.White, 0, 0, 50, 100)
                g5.DrawString("(", fonttype1, Brushes.Black, -7, 0)
                g3.DrawImage(img5, xx + s + 5, yy - 12, 50, 200)
                s = s + 11
                su1 = su1 + 1
            ElseIf Strings.Left(st, 1) = "Ì" Then
                g5.FillRectangle(Brushes.White, 0, 0, 50, 100)
                g5.DrawString(")", fonttype1, Brushes.Black, -4, 0)
                g3.DrawImage(img5, xx + s + 3, yy - 12, 50, 200)
                s = s + 14 - 5 + 3
                su1 = su1 + 1
            ElseIf Strings.Left(st, 1) = "Ú" Then
                g5.FillRectangle(Brushes.White, 0, 0, 50, 100)
                g5.DrawString("{", fonttype1, Brushes.Black, -7, 0)
                g3.DrawImage(img5, xx + s + 5, yy - 12, 50, 200)
                s = s + 11
                su1 = su1 + 1
            ElseIf Strings.Left(st, 1) = "Ù" Then
                g5.FillRectangle(Brushes.White, 0, 0, 50, 100)
                g5.DrawString("}", fonttype1, Brushes.Black, -4, 0)
                g3.DrawImage(img5, xx + s + 3, yy - 12, 50, 200)
                s = s + 14 - 5 + 3
                su1 = su1 + 1
            ElseIf Strings.Left(st, 1) = "&" Then
                st = st.Remove(0, 1) & "   "
                go = st.IndexOf("&")
                pm = Strings.Left(st, go)
                ps = ""
                For gyous = 1 To pm.Length + 2
                    ps = ps & " "
                Next
                st = st.Remove(0, go) & ps
                g3.DrawString("√", fonttype1, Brushes.Black, xx + s + 3, yy)
                g3.DrawString(pm, fonttype1, Brushes.Black, xx + s + 3 + 19, yy)
                s = s + pm.Length * 16 + 24
                su1 = su1 + pm.Length + 1
                g3.DrawLine(pen1b, xx + s - pm.Length * 16, yy + 1, xx + s, yy + 1)
            ElseIf Strings.Left(st, 1) = "@" Then
                st = st.Remove(0, 1) & "   "
                go = st.IndexOf("@")
                pm = Strings.Left(st, go)
                ps = ""
                For gyous = 1 To pm.Length + 2
                    ps = ps & " "
                Next
                st = st.Remove(0, go) & ps
                g3.DrawString(pm, fonttype1, Brushes.Black, xx + s + 3, yy)
                s = s + pm.Length * 16
                su1 = su1 + pm.Length
            ElseIf Strings.Left(st, 1) = "¢" Then
                st = st.Remove(0, 1) & "   "
                go = st.IndexOf("¢")
                pm = Strings.Left(st, go)
                ps = ""
                For gyous = 1 To pm.Length + 2
                    ps = ps & " "
                Next
                st = st.Remove(0, go) & ps
                g3.DrawString(pm, fonttype1, Brushes.Black, xx + s + 3, yy)
                s = s + pm.Length * 16
                su1 = su1 + pm.Length
                g3.DrawArc(pen1b, xx + s - pm.Length * 8 - 8, yy - 2, 24, 10, 185, 170)
            ElseIf Strings.Left(st, 1) = "Æ" Then
                g3.DrawString("+", fonttype1, Brushes.Black, xx + s + 3, yy - 2)
                g3.DrawString("-", fonttype1, Brushes.Black, xx + s + 3, yy + 8)
                s = s + 17
                su1 = su1 + 1
            ElseIf Strings.Left(st, 1) = "^" Then
                g3.DrawString("2", fonttype2, Brushes.Black, xx + s + 3, yy)
                s = s + 12
                su1 = su1 + 1
            ElseIf Strings.Left(st, 1) = "Ò" Then
                g3.DrawString("2", fonttype2, Brushes.Black, xx + s + 3, yy - 12)
                s = s + 12
                su1 = su1 + 1
            ElseIf Strings.Left(st, 1) = "Ó" Then
                g3.DrawString("3", fonttype2, Brushes.Black, xx + s + 3, yy - 12)
                s = s + 12
                su1 = su1 + 1
            ElseIf Strings.Left(st, 1) = "#" Then
                ' Fraction group #numerator/denominator#, parsed and padded exactly as in gyou2.
                st = st.Remove(0, 1) & "  "
                kanma = st.IndexOf("/")
                pc = Strings.Left(st, kanma)
                st = st.Remove(0, kanma + 1) & "                   　  "
                kanma = st.IndexOf("#")
                pc1 = Strings.Left(st, kanma)
                st = st.Remove(0, kanma) & "                    　 "

                s = s + 2
                If pc = "0" Then
                    g3.DrawString("0", fonttype1, Brushes.Black, xx + s, yy)
                    s = s + 15
                    su1 = su1 + 1
                ElseIf pc1 = "1" Then
                    g3.DrawString(pc, fonttype1, Brushes.Black, xx + s, yy)
                    s = s + pc.Length * 15
                    su1 = su1 + pc.ToString.Length
                ElseIf pc.ToString.Length < pc1.ToString.Length Then
                    hiss = (pc1.ToString.Length - pc.ToString.Length) * 7
                    hi2 = xx + s + 5
                    pkanma = 0
                    kanmas = 0
                    pmoji = 0
                    gyous = 0
                    go = 0
                    Dim k1 As Integer
                    For k1 = 0 To pc.Length - 1
                        If pc.Substring(k1, 1) = "√" Then
                            g3.DrawString("√", fonttype1, Brushes.Black, hi2 + hiss, yy - 12)
                            kanmas = hi2 + 15 + 5
                            hi2 = hi2 + 15 + 2
                            pkanma = 6
                            gyous = 2
                        ElseIf pc.Substring(k1, 1) = "Æ" Then
                            g3.DrawString("+", fonttype1, Brushes.Black, hi2 + hiss, yy - 14)
                            g3.DrawString("-", fonttype1, Brushes.Black, hi2 + hiss, yy - 4)
                            hi2 = hi2 + 14
                        ElseIf pc.Substring(k1, 1) = "^" Then
                            g3.DrawString("2", fonttype2, Brushes.Black, hi2 + hiss + 4, yy - 12)
                            hi2 = hi2 + 10
                        Else
                            If pc.Substring(k1, 1) >= "a" And pc.Substring(k1, 1) <= "z" Then
                                g3.DrawString(pc.Substring(k1, 1), fonttype3, Brushes.Black, hi2 + hiss, yy - 12 - 5 + 2)
                            Else
                                g3.DrawString(pc.Substring(k1, 1), fonttype1, Brushes.Black, hi2 + hiss, yy - 12)
                            End If
                            hi2 = hi2 + 14
                        End If
                        If pkanma = 6 Then
                            If pc.Substring(k1, 1) = "+" Or pc.Substring(k1, 1) = "-" Then go = hi2 + 5 - 14
                        End If
                    Next
                    ' Unlike gyou2, the overline in the longer-denominator case is measured from
                    ' kanmas and go and shifted by hiss, in the same way as the other branch but
                    ' offset to follow the centred numerator.
                    If pkanma = 6 Then
                        kanma = hi2 + 5
                        If kanma > go And go > 0 Then
                            g3.DrawLine(pen1b, kanmas + hiss, yy - 11, go + hiss, yy - 11)
                        Else
                            g3.DrawLine(pen1b, kanmas + hiss, yy - 11, kanma + hiss, yy - 11)
                        End If
                    End If
                    Dim i1 As Integer
                    For i1 = 0 To pc1.Length - 1
                        If pc1.Substring(i1, 1) >= "a" And pc1.Substring(i1, 1) <= "z" Then
                            g3.DrawString(pc1.Substring(i1, 1), fonttype3, Brushes.Black, xx + s + 5 + 15 * i1, 23 + yy - 12 - 5 + 2)
                        Else
                            g3.DrawString(pc1.Substring(i1, 1), fonttype1, Brushes.Black, xx + s + 5 + 15 * i1, 23 + yy - 12)
                        End If
                    Next
                    ' Bar width and cursor advance follow the denominator length: 13 pixels per
                    ' character plus 5, then s grows by pmoji+12.
                    pmoji = pc1.ToString.Length * 13 + 5
                    g3.DrawLine(pen1b, xx + s + 5, 25 + yy - 12, xx + s + pmoji + 13, 25 + yy - 12)
                    s = s + pmoji + 7 + 5
                    su1 = su1 + pc1.ToString.Length + 1
                Else
                    ' The numerator is at least as long, so the denominator is shifted by hiss
                    ' plus gyous (2 when the numerator holds a √).
                    hiss = (pc.ToString.Length - pc1.ToString.Length) * 7
                    hi2 = xx + s + 5
                    pkanma = 0
                    kanmas = 0
                    pmoji = 0
                    gyous = 0
                    go = 0
                    Dim k3 As Integer
                    For k3 = 0 To pc.Length - 1
                        If pc.Substring(k3, 1) = "√" Then
                            g3.DrawString("√", fonttype1, Brushes.Black, hi2, yy - 12)
                            kanmas = hi2 + 15 + 5
                            hi2 = hi2 + 15 + 2
                            pkanma = 6
                            gyous = 2
                        ElseIf pc.Substring(k3, 1) = "Æ" Then
                            g3.DrawString("+", fonttype1, Brushes.Black, hi2, yy - 14)
                            g3.DrawString("-", fonttype1, Brushes.Black, hi2, yy - 4)
                            hi2 = hi2 + 14
                        ElseIf pc.Substring(k3, 1) = "^" Then
                            g3.DrawString("2", fonttype2, Brushes.Black, hi2 + 4, yy - 12)
                            hi2 = hi2 + 10
                        ElseIf pc.Substring(k3, 1) >= "a" And pc.Substring(k3, 1) <= "z" Then
                            g3.DrawString(pc.Substring(k3, 1), fonttype3, Brushes.Black, hi2, yy - 12 - 5 + 2)
                            hi2 = hi2 + 14
                        Else
                            g3.DrawString(pc.Substring(k3, 1), fonttype1, Brushes.Black, hi2, yy - 12)
                            hi2 = hi2 + 14
                        End If

                        If pkanma = 6 Then
                            If pc.Substring(k3, 1) = "+" Or pc.Substring(k3, 1) = "-" Then go = hi2 + 5 - 14
                        End If
                    Next
                    If pkanma = 6 Then
                        kanma = hi2 + 5
                        If kanma > go And go > 0 Then
                            g3.DrawLine(pen1b, kanmas, yy - 11, go, yy - 11)
                        Else
                            g3.DrawLine(pen1b, kanmas, yy - 11, kanma, yy - 11)
                        End If
                    End If
                    Dim i1 As Integer
                    For i1 = 0 To pc1.Length - 1
                        If pc1.Substring(i1, 1) >= "a" And pc1.Substring(i1, 1) <= "z" Then
                            g3.DrawString(pc1.Substring(i1, 1), fonttype3, Brushes.Black, xx + s + 5 + hiss + gyous + 15 * i1, 23 + yy - 12 - 5 + 2)
                        Else
                            g3.DrawString(pc1.Substring(i1, 1), fonttype1, Brushes.Black, xx + s + 5 + hiss + gyous + 15 * i1, 23 + yy - 12)
                        End If
                    Next
                    pmoji = pc.ToString.Length * 14 + 5
                    g3.DrawLine(pen1b, xx + s + 5, 25 + yy - 12, xx + s + pmoji + 7 + pkanma, 25 + yy - 12)
                    s = s + pmoji + 7 + 5 + pkanma - 5
                    su1 = su1 + pc.ToString.Length + 1
                End If
            Else
                g3.DrawString(Strings.Left(st, 1), fonttype1, Brushes.Black, xx + s, yy)
                If Strings.Left(st, 1).Length = LenB(Strings.Left(st, 1)) Then
                    s = s + 14
                    su1 = su1 + 1
                Else
                    If Strings.Left(st, 1) = "°" Then
                        s = s + 12
                    Else
                        s = s + 28
                    End If
                    su1 = su1 + 2
                End If
            End If
            ' Same wrap rule as gyou2: 2*su units or more than 27*su pixels. A trailing period or
            ' comma is pulled onto the current line.
            If su1 >= su * 2 Or s > 27 * su Then
                If Mid$(st, 2, 1) = "。" Or Mid$(st, 2, 1) = "，" Or Mid$(st, 2, 1) = "," Or Mid$(st, 2, 1) = "｡" Then
                    g3.DrawString(Mid$(st, 2, 1), fonttype1, Brushes.Black, xx + s, yy)
                    st = st & " "
                    st = st.Remove(0, 1)
                End If
                hankaku = s
                su1 = 0
                yy = yy + gyou
                s = 0
            End If
            st = st.Remove(0, 1)
        Next

        g5.Dispose()
        img5.Dispose()
    End Sub

    ''' <summary>
    ''' Asks whether to copy the shown page image. On Yes, the image is placed on the clipboard with
    ''' the copy flag set, so the data stays available after the application exits.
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

    ''' <summary>
    ''' Builds the page: chooses fonts, copies item data from Form15, whitens the bitmap, draws the
    ''' three rows of two problems each, then adds the column divider.
    ''' </summary>
    Private Sub Form16_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Dim i, j As Integer
        ' A checked RadioButton1 on Form11 selects the bold set for ordinary text, small digits
        ' and letters. Otherwise the regular set is used.
        If Form11.RadioButton1.Checked = True Then
            fonttype1 = fntb
            fonttype2 = fnttb
            fonttype3 = fntccb
        Else
            fonttype1 = fnt
            fonttype2 = fntt
            fonttype3 = fntcc
        End If
        ' Indices 1 to 100 are copied, and index 0 is left unset. Only items 1 to 6, 11 to 16, 21
        ' to 26 and 31 to 36 are drawn below.
        For i = 1 To 100
            moniti(i) = Form15.moniti(i)
            monkotas(i) = Form15.monkotas(i)
            za(i) = Form15.za(i)
        Next i
        For j = 1 To 100
            mondai(j) = Form15.mondai(j)
        Next
        ' A new Bitmap starts fully transparent, so it is painted white first. Without this, the
        ' copied or printed image would have no background behind the text.
        g.FillRectangle(Brushes.White, 0, 0, img.Width, img.Height)
        Dim hankaku, tatetokei As Integer
        ' x offset of the right column: 3 pixels past the divider at x=650.
        hankaku = 653
        ' birei picks the row, and tatetokei is that row's top: 0, 645 or 1290. Row 3 therefore
        ' has the last 645 pixels of the 1935-pixel page.
        For birei = 1 To 3
            Select Case birei
                Case = 1
                    tatetokei = 0
                Case = 2
                    tatetokei = 0 + 645
                Case = 3
                    tatetokei = 0 + 1290
            End Select
            ' The problem number is turned into full-width digits with a period, for example 1
            ' becomes "１.". Labels sit 13 pixels below the item's offset, and gyou2 adds 12 to its
            ' own y, so label and text line up within a pixel.
            g.DrawString(StrConv(birei.ToString, VbStrConv.Wide, 0) & ".", fnt, Brushes.Black, 0, moniti(birei) + 13 + tatetokei)
            g.DrawString("(1)", fnt, Brushes.Black, 20, moniti(10 + birei) + 13 + tatetokei)
            g.DrawString("(2)", fnt, Brushes.Black, 20, moniti(20 + birei) + 13 + tatetokei)
            g.DrawString("(3)", fnt, Brushes.Black, 20, moniti(30 + birei) + 13 + tatetokei)

            ' Main problem text starts at x=20 and wraps at su=20. Sub-items start at x=50 and
            ' wrap at su=18, leaving room for the (1) to (3) labels.
            gyou2(20, moniti(birei) + tatetokei, mondai(birei), 20)
            gyou2(50, moniti(10 + birei) + tatetokei, mondai(10 + birei), 18)
            gyou2(50, moniti(20 + birei) + tatetokei, mondai(20 + birei), 18)
            gyou2(50, moniti(30 + birei) + tatetokei, mondai(30 + birei), 18)


            ' The right column shows problems 4 to 6 at the same row tops. Example: problem 5
            ' (birei=2) has its number at x=653 and y=moniti(5)+13+645, and its sub-items read
            ' moniti(15), moniti(25) and moniti(35).
            g.DrawString(StrConv((birei + 3).ToString, VbStrConv.Wide, 0) & ".", fnt, Brushes.Black, 0 + hankaku, moniti(birei + 3) + 13 + tatetokei)
            g.DrawString("(1)", fnt, Brushes.Black, 20 + hankaku, moniti(13 + birei) + 13 + tatetokei)
            g.DrawString("(2)", fnt, Brushes.Black, 20 + hankaku, moniti(23 + birei) + 13 + tatetokei)
            g.DrawString("(3)", fnt, Brushes.Black, 20 + hankaku, moniti(33 + birei) + 13 + tatetokei)

            gyou2(20 + hankaku, moniti(3 + birei) + tatetokei, mondai(3 + birei), 20)
            gyou2(50 + hankaku, moniti(13 + birei) + tatetokei, mondai(13 + birei), 18)
            gyou2(50 + hankaku, moniti(23 + birei) + tatetokei, mondai(23 + birei), 18)
            gyou2(50 + hankaku, moniti(33 + birei) + tatetokei, mondai(33 + birei), 18)

        Next birei

        ' Vertical rule between the two columns, running from y=50 to y=1910.
        g.DrawLine(pen1b, 650, 50, 650, 1910)
        ' Once the image is assigned, printing and clipboard copy both use this page.
        PictureBox1.Image = img
    End Sub

End Class
