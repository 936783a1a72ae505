' Builds a printable sheet of the six problems that Form11 holds. The sheet is a 1300×1935 bitmap
' shown in PictureBox1, and it can be printed as one page or copied to the clipboard. Form12_Load
' copies Form11's problem arrays and its font choice into fields. It then calls gyou2 for every
' heading and part. gyou2 reads a small language of marker characters and draws the result onto
' the shared Graphics g, wrapping lines as it goes. Button1_Click runs the print and page setup
' dialogs, and pd_PrintPage scales PictureBox1.Image into the margins.
Imports System.Drawing.Drawing2D
Public Class Form12
    ''' <summary>
    ''' img is the whole sheet, and g draws on it for the form's lifetime. Its height is 1935 = 3 ×
    ''' 645, the row spacing Form12_Load uses. PictureBox1 is given img itself, so the printed and
    ''' copied image is this bitmap.
    ''' </summary>
    Dim img As New Bitmap(1300, 1935), g As Graphics = Graphics.FromImage(img)

    ''' <summary>
    ''' There are two font sets of the same sizes, one plain and one bold. Form12_Load copies one
    ''' set into fonttype1 (body text, 20), fonttype2 (small digits, 12) and fonttype3 (italic
    ''' letters, 22).
    ''' </summary>
    Dim fnt As New Font("ＭＳ 明朝", 20)
    Dim fntb As New Font("ＭＳ 明朝", 20, FontStyle.Bold)
    Dim fntcc As New Font("Times New Roman", 22, FontStyle.Italic)
    Dim fntccb As New Font("Times New Roman", 22, FontStyle.Bold Or FontStyle.Italic)
    Dim fntt As New Font("ＭＳ Ｐゴシック", 12)
    Dim fnttb As New Font("ＭＳ Ｐゴシック", 12, FontStyle.Bold)

    ''' <summary>
    ''' One-pixel pen for root overlines, fraction bars, arcs and the column divider.
    ''' </summary>
    Dim pen1b As New Pen(Color.Black, 1)

    ''' <summary>
    ''' Copies of Form11's arrays, filled by Form12_Load. moniti(1) is the y of a heading and
    ''' moniti(2)-(4) the y of parts (1)-(3). The heading of slot s is in mondai(s) and its part j
    ''' in mondai(10j+s).
    ''' </summary>
    Public moniti(100) As Integer
    Public monkotas(100) As String
    Public mondai(120) As String
    Public monnum As Integer
    ''' <summary>
    ''' These stay Nothing until Form12_Load picks a font set, so gyou2 can only draw after the form
    ''' has loaded.
    ''' </summary>
    Dim fonttype1 As Font, fonttype2 As Font, fonttype3 As Font

    Public za(100) As String

    ''' <summary>
    ''' Returns the Shift_JIS byte count: 1 for a half-width character, 2 for a full-width one.
    ''' gyou2 compares it with the character count to pick a 14 px or 28 px advance.
    ''' </summary>
    Public Shared Function LenB(ByVal stTarget As String) As Integer
        Return System.Text.Encoding.GetEncoding("Shift_JIS").GetByteCount(stTarget)
    End Function

    ''' <summary>
    ''' The print dialog opens first, then page setup. The sheet is printed only when both are
    ''' confirmed, and cancelling either one prints nothing.
    ''' </summary>
    Private Sub Button1_Click(sender As System.Object, e As System.EventArgs) Handles Button1.Click


        Dim Doc As New System.Drawing.Printing.PrintDocument
        ' The handler is attached to this new PrintDocument only, so each click makes a separate
        ' one-page job.
        AddHandler Doc.PrintPage, AddressOf Me.pd_PrintPage

        Dim pDlg As New System.Windows.Forms.PrintDialog
        pDlg.Document = Doc

        Dim spDlg As New PageSetupDialog
        spDlg.Document = Doc


        ' Margins are in hundredths of an inch, so 150 gives 1.5 inch on each side. Because
        ' spDlg.Document is Doc, these are Doc's default page settings, and the dialog shows them
        ' as starting values the user can still change.
        spDlg.PageSettings.Margins.Top = 150
        spDlg.PageSettings.Margins.Bottom = 150
        spDlg.PageSettings.Margins.Right = 150
        spDlg.PageSettings.Margins.Left = 150

        If (pDlg.ShowDialog() = Windows.Forms.DialogResult.OK) Then
            If (spDlg.ShowDialog() = Windows.Forms.DialogResult.OK) Then
                Doc.Print()
            End If
        End If
    End Sub
    Private Sub pd_PrintPage(ByVal sender As Object, ByVal e As System.Drawing.Printing.PrintPageEventArgs)

        ' The whole sheet is stretched into the margin rectangle, so its 1300×1935 shape is scaled
        ' to whatever the margins leave.
        Dim MbRect As Rectangle = e.MarginBounds
        e.Graphics.DrawImage(Me.PictureBox1.Image, MbRect)

        ' One page only: the job ends after this call.
        e.HasMorePages = False
    End Sub

    ''' <summary>
    ''' Draws st at (xx, yy) on g, one marker or character per pass. k is the pixel offset within
    ''' the line and i the width units: 1 for a letter or half-width character, 2 for a full-width
    ''' one. A new line starts 40 px lower once i reaches su*2 or k passes 27*su; for su = 20 that
    ''' is 40 units or more than 540 px. Marker characters select special drawings, and any other
    ''' character is drawn as it is.
    ''' </summary>
    Public Sub gyou2(xx As Integer, yy As Integer, st As String, su As Integer)
        ' img3 is a scratch bitmap for tall brackets and is disposed when the method ends.
        Dim img3 = New Bitmap(50, 100), g3 As Graphics = Graphics.FromImage(img3)
        Dim j As Integer, i As Integer, k As Integer, buncnt As Integer, ch As Integer, chc As Integer, ch2 As Integer, s As Integer, bunshort As Integer
        Dim s1 As String, s2 As String, stt As String, sstt As String, kjt As Boolean = False
        Dim fx As Integer, lx As Integer
        Dim stp As Integer
        Dim x1 As Integer, x2 As Integer
        Dim h As Integer, ch1 As Integer, chcc1 As Integer, ib1 As Integer
        stp = 40
        ' Text is drawn 12 px below the given y, so callers pass the top of the line. Fraction
        ' numerators draw back at yy - 12.
        yy = 12 + yy
        k = 0
        i = 0
        ' The bound is read once, so the loop runs st's starting length times while st loses one
        ' character from the front per pass. Branches that take a whole run at once pad st with
        ' spaces, so later passes still find a character. Those spaces draw as blanks at the end
        ' of the line.
        For j = 1 To st.Length
            ' Þ and Ý switch kjt, which lowers ordinary denominator characters by 4 px. The
            ' markers themselves draw nothing and advance nothing.
            If Strings.Left(st, 1) = "Þ" Then
                kjt = True
            ElseIf Strings.Left(st, 1) = "Ý" Then
                kjt = False
            ElseIf Strings.Left(st, 1) >= "a" And Strings.Left(st, j) < "{" Then
                ' Letters use the italic fonttype3, 4 px above the line's y. m and w advance 22 px
                ' and other letters 15 px.
                g.DrawString(Strings.Left(st, 1), fonttype3, Brushes.Black, xx + k, yy - 6 + 2)
                If Strings.Left(st, 1) = "m" Or Strings.Left(st, 1) = "w" Then
                    k += 22
                Else
                    k += 15
                End If
                i += 1
            ElseIf Strings.Left(st, 1) = "~" Then
                ' ~ and ¡ draw a small 3 or 4 at line height, while Ò and Ó further down draw a 2
                ' or 3 raised 12 px. Each of them advances 12 px and one unit.
                g.DrawString("3", fonttype2, Brushes.Black, xx + k + 3, yy)
                k += 12
                i += 1
            ElseIf Strings.Left(st, 1) = "¡" Then
                g.DrawString("4", fonttype2, Brushes.Black, xx + k + 3, yy)
                k += 12
                i += 1
            ElseIf Strings.Left(st, 1) = "Í" Then
                ' The bracket is drawn into img3, and img3 is then stretched from 50×100 to
                ' 50×200, so the bracket reaches twice the height to span a stacked fraction. img3
                ' is filled white first, so the copy paints a white 50×200 block, and anything
                ' drawn after it lies on top.
                g3.FillRectangle(Brushes.White, 0, 0, 50, 100)
                g3.DrawString("(", fonttype1, Brushes.Black, -7, 0)
                g.DrawImage(img3, xx + k + 5, yy - 12, 50, 200)
                k += 11
                i += 1
            ElseIf Strings.Left(st, 1) = "Ì" Then
                g3.FillRectangle(Brushes.White, 0, 0, 50, 100)
                g3.DrawString(")", fonttype1, Brushes.Black, -4, 0)
                g.DrawImage(img3, xx + k + 3, yy - 12, 50, 200)
                ' 14 - 5 + 3 = 12 px for a closing bracket, against 11 px for an opening one.
                k += 14 - 5 + 3
                i += 1
            ElseIf Strings.Left(st, 1) = "Ú" Then
                g3.FillRectangle(Brushes.White, 0, 0, 50, 100)
                g3.DrawString("{", fonttype1, Brushes.Black, -7, 0)
                g.DrawImage(img3, xx + k + 5, yy - 12, 50, 200)
                k += 11
                i += 1
            ElseIf Strings.Left(st, 1) = "Ù" Then
                g3.FillRectangle(Brushes.White, 0, 0, 50, 100)
                g3.DrawString("}", fonttype1, Brushes.Black, -4, 0)
                g.DrawImage(img3, xx + k + 3, yy - 12, 50, 200)
                k += 14 - 5 + 3
                i += 1
            ElseIf Strings.Left(st, 1) = "&" Then
                ' &text& draws a root sign and then the text with an overline. Example: for &12&,
                ' k grows by 2*16 + 24 = 56 and i by 3, and the overline covers the last 32 px,
                ' the text's width. The closing & stays at the front of st for the removal at the
                ' end of the pass.
                st = st.Remove(0, 1)
                st += "   "
                ' A closing & is required. Without one, fx is -1 and Strings.Left throws an
                ' ArgumentException.
                fx = st.IndexOf("&")
                stt = Strings.Left(st, fx)
                sstt = ""
                For bunshort = 1 To stt.Length + 2
                    sstt += " "
                Next
                st = st.Remove(0, fx)
                st += sstt
                g.DrawString("√", fonttype1, Brushes.Black, xx + k + 3, yy)
                g.DrawString(stt, fonttype1, Brushes.Black, xx + k + 3 + 19, yy)
                k += stt.Length * 16 + 24
                i += stt.Length + 1
                g.DrawLine(pen1b, xx + k - stt.Length * 16, yy + 1, xx + k, yy + 1)
            ElseIf Strings.Left(st, 1) = "@" Then
                ' @text@ draws the run in one call at 16 px per character, with no other mark.
                st = st.Remove(0, 1)
                st += "   "
                fx = st.IndexOf("@")
                stt = Strings.Left(st, fx)
                sstt = ""
                For bunshort = 1 To stt.Length + 2
                    sstt += " "
                Next
                st = st.Remove(0, fx)
                st += sstt
                g.DrawString(stt, fonttype1, Brushes.Black, xx + k + 3, yy)
                k += stt.Length * 16
                i += stt.Length
            ElseIf Strings.Left(st, 1) = "¢" Then
                ' ¢text¢ draws the run like @text@ and adds an arc.
                st = st.Remove(0, 1)
                st += "   "
                fx = st.IndexOf("¢")
                stt = Strings.Left(st, fx)
                sstt = ""
                For bunshort = 1 To stt.Length + 2
                    sstt += " "
                Next
                st = st.Remove(0, fx)
                st += sstt
                g.DrawString(stt, fonttype1, Brushes.Black, xx + k + 3, yy)
                k += stt.Length * 16
                i += stt.Length
                ' The arc sweeps 185° to 355°, the upper half of a 24×10 ellipse, since GDI+
                ' angles run clockwise. Its left edge is len*8 + 8 px back from the end. For 2
                ' characters the run is 32 px wide and the arc covers 8 to 32 px from its start.
                g.DrawArc(pen1b, xx + k - stt.Length * 8 - 8, yy - 2, 24, 10, 185, 170)
            ElseIf Strings.Left(st, 1) = "Æ" Then
                ' Æ stacks + over a - drawn 10 px lower, in one 17 px slot.
                g.DrawString("+", fonttype1, Brushes.Black, xx + k + 3, yy - 2)
                g.DrawString("-", fonttype1, Brushes.Black, xx + k + 3, yy + 8)
                k += 17
                i += 1
            ElseIf Strings.Left(st, 1) = "^" Then
                g.DrawString("2", fonttype2, Brushes.Black, xx + k + 3, yy)
                k += 12
                i += 1
            ElseIf Strings.Left(st, 1) = "Ò" Then
                g.DrawString("2", fonttype2, Brushes.Black, xx + k + 3, yy - 12)
                k += 12
                i += 1
            ElseIf Strings.Left(st, 1) = "Ó" Then
                g.DrawString("3", fonttype2, Brushes.Black, xx + k + 3, yy - 12)
                k += 12
                i += 1
            ElseIf Strings.Left(st, 1) = "#" Then
                ' #a/b# is a fraction. A numerator of 0 draws a plain 0, and a denominator of 1
                ' draws the numerator inline at 15 px per character. Otherwise the numerator goes
                ' 12 px up, the denominator 11 px down, and a bar is drawn at yy + 13.
                st = st.Remove(0, 1)
                st += "  "
                fx = st.IndexOf("/")
                s1 = Strings.Left(st, fx)
                st = st.Remove(0, fx + 1)
                st += "                   " & "　" & "  "
                fx = st.IndexOf("#")
                s2 = Strings.Left(st, fx)
                st = st.Remove(0, fx)
                st += "                    " & "　" & " "
                k += 2
                If s1 = "0" Then
                    g.DrawString("0", fonttype1, Brushes.Black, xx + k, yy)
                    k += 15
                    i += 1
                ElseIf s2 = "1" Then
                    g.DrawString(s1, fonttype1, Brushes.Black, xx + k, yy)
                    k += s1.Length * 15
                    i += s1.ToString.Length
                Else
                    ' Longer denominator: the numerator is shifted right by ch, 7 px per extra
                    ' denominator character (half of the 14 px step). Example: 3/10 gives ch = 7;
                    ' the bar runs from 5 to 44 px past xx + k, k then grows by 43 and i by 3.
                    If s1.ToString.Length < s2.ToString.Length Then
                        ch = (s2.ToString.Length - s1.ToString.Length) * 7
                        ch2 = xx + k + 5
                        buncnt = 0
                        chc = 0
                        ib1 = 0
                        ch1 = 0
                        chcc1 = 0
                        For s = 0 To s1.Length - 1
                            If s1.Substring(s, 1) = "√" Then
                                g.DrawString("√", fonttype1, Brushes.Black, ch2 + ch, yy - 12)
                                ch1 = ch2 + 15 + 5
                                ch2 = ch2 + 15 + 2
                                buncnt = 6
                                ib1 = 2
                                x1 = ch2
                                x2 = s1.Length - s1.IndexOf("√")
                            ElseIf s1.Substring(s, 1) = "Æ" Then
                                g.DrawString("+", fonttype1, Brushes.Black, ch2 + ch, yy - 14)
                                g.DrawString("-", fonttype1, Brushes.Black, ch2 + ch, yy - 4)
                                ch2 = ch2 + 14
                            ElseIf s1.Substring(s, 1) = "^" Then
                                g.DrawString("2", fonttype2, Brushes.Black, ch2 + ch + 4, yy - 12)
                                ch2 = ch2 + 10
                            Else
                                If s1.Substring(s, 1) >= "a" And s1.Substring(s, 1) <= "z" Then
                                    g.DrawString(s1.Substring(s, 1), fonttype3, Brushes.Black, ch2 + ch, yy - 12 - 5 + 2)
                                Else
                                    g.DrawString(s1.Substring(s, 1), fonttype1, Brushes.Black, ch2 + ch, yy - 12)
                                End If
                                ch2 = ch2 + 14
                            End If
                            If buncnt = 6 Then
                                ' After a root, each later + or - overwrites chcc1, so the last
                                ' such sign is the one that counts.
                                If s1.Substring(s, 1) = "+" Or s1.Substring(s, 1) = "-" Then chcc1 = ch2 + 5 - 14
                            End If
                        Next
                        ' The overline is drawn whenever the numerator holds a root. x2 counts the
                        ' characters from the root to the end, at 15 px each.
                        ' A + or - after the root ends it there instead.
                        If s1.IndexOf("√") >= 0 Then
                            g.DrawLine(pen1b, x1 + ch, yy - 11, If(chcc1 > 0, chcc1 + ch, x1 + ch + 15 * x2 - 7), yy - 11)
                        End If
                        ' Denominator characters sit on a fixed 15 px grid. ß and á draw a root
                        ' with a 10 px or 25 px overline and set kjt, so every later ordinary
                        ' denominator character in this call is drawn 4 px lower.
                        For s = 0 To s2.Length - 1
                            If s2.Substring(s, 1) >= "a" And s2.Substring(s, 1) <= "z" Then
                                g.DrawString(s2.Substring(s, 1), fonttype3, Brushes.Black, xx + k + 5 + 15 * s, 23 + yy - 12 - 5 + 2)
                            ElseIf s2.Substring(s, 1) = "^" Then
                                g.DrawString("2", fonttype2, Brushes.Black, xx + k + 5 + 15 * s, 23 + yy - 12 + 2)
                            ElseIf s2.Substring(s, 1) = "ß" Then
                                g.DrawString("√", fonttype1, Brushes.Black, xx + k + 5 + 15 * s, 23 + yy - 8)
                                kjt = True
                                g.DrawLine(pen1b, xx + k + 15 + 15 * (s + 1), 25 + yy - 9, xx + k + 15 + 15 * (s + 1) + 10, 25 + yy - 9)
                            ElseIf s2.Substring(s, 1) = "á" Then
                                g.DrawString("√", fonttype1, Brushes.Black, xx + k + 5 + 15 * s, 23 + yy - 8)
                                kjt = True
                                g.DrawLine(pen1b, xx + k + 15 + 15 * (s + 1), 25 + yy - 9, xx + k + 15 + 15 * (s + 1) + 25, 25 + yy - 9)
                            Else
                                If kjt = False Then
                                    g.DrawString(s2.Substring(s, 1), fonttype1, Brushes.Black, xx + k + 5 + 15 * s, 23 + yy - 12)
                                Else
                                    g.DrawString(s2.Substring(s, 1), fonttype1, Brushes.Black, xx + k + 5 + 15 * s, 23 + yy - 8)
                                End If
                            End If
                        Next
                        lx = s2.ToString.Length * 13 + 5
                        g.DrawLine(pen1b, xx + k + 5, 25 + yy - 12, xx + k + lx + 13, 25 + yy - 12)
                        k += lx + 7 + 5
                        i += s2.ToString.Length + 1
                    Else
                        ' Numerator at least as long: the numerator starts at the left and the
                        ' denominator is shifted right by ch + ib1. Example: 1+√3 over 2 gives ch
                        ' = 21, with the denominator 28 px past xx + k. The root sets buncnt = 6
                        ' and ib1 = 2, and the overline runs from 53 to 69 px. The bar ends at 74
                        ' px, k grows by 74 and i by 5.
                        ch = (s1.ToString.Length - s2.ToString.Length) * 7
                        ch2 = xx + k + 5
                        buncnt = 0
                        chc = 0
                        ib1 = 0
                        ch1 = 0
                        chcc1 = 0
                        For s = 0 To s1.Length - 1
                            If s1.Substring(s, 1) = "√" Then
                                g.DrawString("√", fonttype1, Brushes.Black, ch2, yy - 12)
                                ch1 = ch2 + 15 + 5
                                ch2 = ch2 + 15 + 2
                                buncnt = 6
                                ib1 = 2
                            ElseIf s1.Substring(s, 1) = "Æ" Then
                                g.DrawString("+", fonttype1, Brushes.Black, ch2, yy - 14)
                                g.DrawString("-", fonttype1, Brushes.Black, ch2, yy - 4)
                                ch2 = ch2 + 14
                            ElseIf s1.Substring(s, 1) = "^" Then
                                g.DrawString("2", fonttype2, Brushes.Black, ch2 + 4, yy - 12)
                                ch2 = ch2 + 10
                            Else
                                If s1.Substring(s, 1) >= "a" And s1.Substring(s, 1) <= "z" Then
                                    g.DrawString(s1.Substring(s, 1), fonttype3, Brushes.Black, ch2, yy - 12 - 5 + 2)
                                Else
                                    g.DrawString(s1.Substring(s, 1), fonttype1, Brushes.Black, ch2, yy - 12)
                                End If
                                ch2 = ch2 + 14
                            End If
                            If buncnt = 6 Then
                                If s1.Substring(s, 1) = "+" Or s1.Substring(s, 1) = "-" Then chcc1 = ch2 + 5 - 14
                            End If
                        Next
                        ' The overline starts 20 px past the root sign and ends 5 px past the last
                        ' numerator character, or at the last + or - after the root; chcc1, when
                        ' set, is always left of chc.
                        If buncnt = 6 Then
                            chc = ch2 + 5
                            If chc > chcc1 And chcc1 > 0 Then
                                g.DrawLine(pen1b, ch1, yy - 11, chcc1, yy - 11)
                            Else
                                g.DrawLine(pen1b, ch1, yy - 11, chc, yy - 11)
                            End If
                        End If
                        For s = 0 To s2.Length - 1
                            If s2.Substring(s, 1) >= "a" And s2.Substring(s, 1) <= "z" Then
                                g.DrawString(s2.Substring(s, 1), fonttype3, Brushes.Black, xx + k + 5 + ch + ib1 + 15 * s, 23 + yy - 12 - 5 + 2)
                            ElseIf s2.Substring(s, 1) = "^" Then
                                g.DrawString("2", fonttype2, Brushes.Black, xx + k + 5 + ch + ib1 + 15 * s, 23 + yy - 12 + 2)
                            ElseIf s2.Substring(s, 1) = "ß" Then
                                g.DrawString("√", fonttype1, Brushes.Black, xx + k + 5 + ch + ib1 + 15 * s, 23 + yy - 8)
                                kjt = True
                                g.DrawLine(pen1b, xx + k + 15 + ch + ib1 + 15 * (s + 1), 25 + yy - 9, xx + k + 15 + ch + ib1 + 15 * (s + 1) + 10, 25 + yy - 9)
                            ElseIf s2.Substring(s, 1) = "á" Then
                                g.DrawString("√", fonttype1, Brushes.Black, xx + k + 5 + ch + ib1 + 15 * s, 23 + yy - 8)
                                kjt = True
                                g.DrawLine(pen1b, xx + k + 15 + ch + ib1 + 15 * (s + 1), 25 + yy - 9, xx + k + 15 + ch + ib1 + 15 * (s + 1) + 25, 25 + yy - 9)
                            Else
                                If kjt = False Then
                                    g.DrawString(s2.Substring(s, 1), fonttype1, Brushes.Black, xx + k + 5 + ch + ib1 + 15 * s, 23 + yy - 12)
                                Else
                                    g.DrawString(s2.Substring(s, 1), fonttype1, Brushes.Black, xx + k + 5 + ch + ib1 + 15 * s, 23 + yy - 8)
                                End If
                            End If
                        Next
                        lx = s1.ToString.Length * 14 + 5
                        g.DrawLine(pen1b, xx + k + 5, 25 + yy - 12, xx + k + lx + 7 + buncnt, 25 + yy - 12)
                        k += lx + 7 + 5 + buncnt - 5
                        i += s1.ToString.Length + 1
                    End If
                End If
            Else
                ' Other characters: a byte count equal to the length means a half-width character,
                ' 14 px and 1 unit. Anything else takes 28 px and 2 units, except ° at 12 px.
                g.DrawString(Strings.Left(st, 1), fonttype1, Brushes.Black, xx + k, yy)
                If Strings.Left(st, 1).Length = LenB(Strings.Left(st, 1)) Then
                    k += 14
                    i += 1
                Else
                    If Strings.Left(st, 1) = "°" Then
                        k += 12
                    Else
                        k += 28
                    End If
                    i += 2
                End If
            End If
            If i >= su * 2 Or k > 27 * su Then
                ' If the next character is 。，, or ｡ it is drawn at the end of this line instead of
                ' starting the next. st gains a space and loses its first character here, so the
                ' removal below takes the punctuation and the pass count still matches.
                If Mid(st, 2, 1) = "。" Or Mid(st, 2, 1) = "，" Or Mid(st, 2, 1) = "," Or Mid(st, 2, 1) = "｡" Then
                    g.DrawString(Mid(st, 2, 1), fonttype1, Brushes.Black, xx + k, yy)
                    st += " "
                    st = st.Remove(0, 1)
                End If
                h = k
                i = 0
                yy += stp
                k = 0
            End If
            st = st.Remove(0, 1)
        Next
        g3.Dispose()
        img3.Dispose()
    End Sub
    ''' <summary>
    ''' Copies the image only after a Yes. The True argument keeps it on the clipboard after the
    ''' program exits.
    ''' </summary>
    Private Sub PictureBox1_MouseClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles PictureBox1.MouseClick
        Dim ans As DialogResult = MessageBox.Show("クリックボードにコピーしますか？", "", MessageBoxButtons.YesNo, MessageBoxIcon.Information)
        If ans = DialogResult.Yes Then
            Dim pb As PictureBox = Me.PictureBox1
            If (Not pb.Image Is Nothing) Then
                Clipboard.SetDataObject(pb.Image, True)
            End If
            pb = Nothing

            MessageBox.Show("クリックボードにコピーしました。")
        End If
    End Sub
    Private Sub Form12_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' RadioButton1 on Form11 selects bold fonts for the whole sheet.
        If Form11.RadioButton1.Checked Then
            fonttype1 = fntb
            fonttype2 = fnttb
            fonttype3 = fntccb
        Else
            fonttype1 = fnt
            fonttype2 = fntt
            fonttype3 = fntcc
        End If

        Dim x As Integer, xx As Integer
        ' Indexes 1 to 100 are copied, and index 0 is neither filled nor read here.
        For i = 1 To 100
            moniti(i) = Form11.moniti(i)
            monkotas(i) = Form11.monkotas(i)
            za(i) = Form11.za(i)
        Next
        For i = 1 To 100
            mondai(i) = Form11.mondai(i)
        Next
        monnum = Form11.monnum
        ' img lives as long as the form, so it is cleared before each layout.
        g.FillRectangle(Brushes.White, 0, 0, img.Width, img.Height)

        ' Every problem of group 1 has a heading and parts (1)-(3); the answers are on Form13.
        Select Case monnum
            ' Two columns of three rows: problems 1-3 at x 0 and 4-6 at x 653, with each row 645
            ' px below the one above. Example: row 2 on the right is problem 5, with heading
            ' mondai(5) and parts mondai(15), (25) and (35), all drawn from moniti + 645.
            Case 1 To 6
                xx = 653
                For i = 1 To 3
                    Select Case i
                        Case 1
                            x = 0
                        Case 2
                            x = 645
                        Case 3
                            x = 1290
                    End Select
                    ' Labels sit 13 px below the row y, level with gyou2's text, which starts 12
                    ' px below it. Headings wrap at 20 units and parts at 18, since parts start 30
                    ' px further right.
                    g.DrawString(StrConv(i.ToString, VbStrConv.Wide) & ".", fnt, Brushes.Black, 0, moniti(1) + 13 + x)
                    g.DrawString("(1)", fnt, Brushes.Black, 20, moniti(2) + 13 + x)
                    g.DrawString("(2)", fnt, Brushes.Black, 20, moniti(3) + 13 + x)
                    g.DrawString("(3)", fnt, Brushes.Black, 20, moniti(4) + 13 + x)
                    gyou2(20, moniti(1) + x, mondai(i), 20)
                    gyou2(50, moniti(2) + x, mondai(10 + i), 18)
                    gyou2(50, moniti(3) + x, mondai(20 + i), 18)
                    gyou2(50, moniti(4) + x, mondai(30 + i), 18)

                    g.DrawString(StrConv((i + 3).ToString, VbStrConv.Wide) & ".", fnt, Brushes.Black, 0 + xx, moniti(1) + 13 + x)
                    g.DrawString("(1)", fnt, Brushes.Black, 20 + xx, moniti(2) + 13 + x)
                    g.DrawString("(2)", fnt, Brushes.Black, 20 + xx, moniti(3) + 13 + x)
                    g.DrawString("(3)", fnt, Brushes.Black, 20 + xx, moniti(4) + 13 + x)
                    gyou2(20 + xx, moniti(1) + x, mondai(3 + i), 20)
                    gyou2(50 + xx, moniti(2) + x, mondai(13 + i), 18)
                    gyou2(50 + xx, moniti(3) + x, mondai(23 + i), 18)
                    gyou2(50 + xx, moniti(4) + x, mondai(33 + i), 18)
                Next
        End Select

        ' Divider between the columns. A monnum outside 1 to 6 leaves only this line on a white
        ' sheet.
        g.DrawLine(pen1b, 650, 50, 650, 1910)
        PictureBox1.Image = img
    End Sub
End Class
