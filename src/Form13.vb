Imports System.Object
Imports System
Imports System.Drawing
Imports System.Drawing.Drawing2D
''' <summary>
''' Form13 turns the problem data copied from Form11 into a worksheet page of six problems, drawn
''' once in Form13_Load onto the full-size bitmap img. Printing stretches img onto the paper. The
''' PictureBox shows canvas, a scaled copy of img, and clicking it can put that copy on the
''' clipboard. gyou2 does the text layout on img through g. kakko, gkakko and gyou23 use the same
''' drawing steps on other surfaces.
''' </summary>
Public Class Form13
    Dim memoryImage As Bitmap
    ''' <summary>
    ''' canvas matches the 610×908 PictureBox. img is scaled onto it at about 0.469 on both axes
    ''' (1300→610, 1935→908), so the preview keeps the page's proportions.
    ''' </summary>
    Public canvas As New Bitmap(610, 908)
    ''' <summary>
    ''' gc is used only in Form13_Load, where the finished page is painted down to 610×908 in one
    ''' DrawImage. canvas then becomes PictureBox1.Image, so it is also the bitmap the click handler
    ''' copies.
    ''' </summary>
    Public gc As Graphics = Graphics.FromImage(canvas)
    ''' <summary>
    ''' This is the full-resolution page. Printing uses it, while the preview and the clipboard get
    ''' the reduced canvas.
    ''' </summary>
    Dim img As New Bitmap(1300, 1935)
    ''' <summary>
    ''' g draws on the page image img. gyou2 and the label and divider calls in Form13_Load use it,
    ''' and gkakko reaches it as Me.g. kakko, gkakko and gyou23 each declare a local named g, so
    ''' inside those methods the bare name means their own scratch surface and not this field.
    ''' </summary>
    Dim g As Graphics = Graphics.FromImage(img)
    Dim img2 As New Bitmap(600, 600)
    Dim g2 As Graphics = Graphics.FromImage(img2)
    Dim img3 As New Bitmap(300, 600)
    ''' <summary>
    ''' g3 draws on img3, the 300×600 target of kakko and gyou23. GDI+ clips whatever is drawn
    ''' outside a bitmap's bounds, so layout from those methods that runs past 300 px across or 600
    ''' px down is lost without any error.
    ''' </summary>
    Dim g3 As Graphics = Graphics.FromImage(img3)
    Dim img4 As New Bitmap(600, 600)
    Dim g4 As Graphics = Graphics.FromImage(img4)
    Dim pic As New Bitmap(600, 600)
    Dim pg As Graphics = Graphics.FromImage(pic)
    Dim fntcm As New Font("Times New Roman", 23)
    Dim fnts As New Font("ＭＳ Ｐ明朝", 16)
    ''' <summary>
    ''' fnt is the regular main font. It becomes fonttype1 when the second font option is chosen,
    ''' and the problem and part labels in Form13_Load use it whichever option is set.
    ''' </summary>
    Dim fnt As New Font("ＭＳ 明朝", 20)
    Dim fntn As New Font("ＭＳ 明朝", 20, FontStyle.Italic)
    Dim fnti As New Font("ＭＳ 明朝", 20, FontStyle.Italic)
    ''' <summary>
    ''' fntc is the brace font for kakko and gkakko. Its 26 pt glyph is drawn into a 30×60 bitmap
    ''' that is then stretched, so the brace's final height comes from the bai argument and not from
    ''' this size.
    ''' </summary>
    Dim fntc As New Font("Times New Roman", 26)
    ''' <summary>
    ''' fntcc is the regular set's fonttype3, the italic face that gyou2 and gyou23 use for
    ''' lowercase letters. fntccb is its bold and italic counterpart in the bold set.
    ''' </summary>
    Dim fntcc As New Font("Times New Roman", 22, FontStyle.Italic)
    Dim fntccb As New Font("Times New Roman", 22, FontStyle.Bold Or FontStyle.Italic)
    Dim fntg As New Font("ＭＳ 明朝", 16)
    Dim fntgi As New Font("ＭＳ 明朝", 16, FontStyle.Italic)
    Dim fntge As New Font("Times New Roman", 16, FontStyle.Italic)
    ''' <summary>
    ''' fntb is fonttype1 in the bold set. It draws ordinary characters, root signs, bracket glyphs
    ''' and the parts of fractions.
    ''' </summary>
    Dim fntb As New Font("ＭＳ 明朝", 20, FontStyle.Bold)
    ''' <summary>
    ''' fnttb and fntt are the bold and regular fonttype2. At 12 pt, against the 20 pt main fonts,
    ''' they draw the small exponent digits 2 and 3.
    ''' </summary>
    Dim fnttb As New Font("ＭＳ Ｐゴシック", 12, FontStyle.Bold)
    Dim fnt1 As New Font("ＭＳ Ｐゴシック", 20)
    Dim fntt As New Font("ＭＳ Ｐゴシック", 12)
    Dim fnte As New Font("Times New Roman", 32, FontStyle.Italic)
    ''' <summary>
    ''' Every line and arc drawn in this class uses this 1 px black pen: root overlines, fraction
    ''' bars, the arc over ¢ bodies and the column divider.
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
    ''' Only indexes 1 to 100 are filled, and index 0 is never used.
    ''' </summary>
    Public moniti(100) As Integer
    ''' <summary>
    ''' monkotas holds answer strings, copied from Form11 for indexes 1 to 100. Form13_Load reads
    ''' monkotas(10k+n) for problem n, part k, and lays it out at moniti(4+k).
    ''' </summary>
    Public monkotas(100) As String
    ''' <summary>
    ''' mondai runs from index 0 to 121, but Form13_Load copies only 1 to 100. Of those it reads 1
    ''' to 6 as stems and 11 to 16, 21 to 26 and 31 to 36 as parts.
    ''' </summary>
    Public mondai(121) As String
    ''' <summary>
    ''' monnum is copied from Form11 at load and only selects whether the problem blocks are laid
    ''' out at all.
    ''' </summary>
    Public monnum As Integer
    ''' <summary>
    ''' Form13_Load sets fonttype1, fonttype2 and fonttype3 together before any layout runs.
    ''' fonttype1 draws ordinary text, roots, brackets and fraction parts, fonttype2 draws the small
    ''' exponents, and fonttype3 draws lowercase letters.
    ''' </summary>
    Dim fonttype1 As Font
    Dim fonttype2 As Font
    Dim fonttype3 As Font
    ''' <summary>
    ''' za is copied from Form11 for indexes 1 to 100 at load, together with moniti and monkotas.
    ''' </summary>
    Public za(100) As String
    ''' <summary>
    ''' This gives the Shift_JIS byte count: 1 for half-width and 2 for full-width characters.
    ''' Characters Shift_JIS cannot encode are replaced with a single-byte "?", so they count as
    ''' half-width.
    ''' </summary>
    Public Shared Function LenB(ByVal stTarget As String) As Integer

        ' Callers pass one character and compare this count with its Length of 1, so a result of 1
        ' means narrow and 2 means wide. For example, "A" gives 1 and "あ" gives 2. Half-width
        ' katakana also give 1 under Shift_JIS. The encoding is looked up again on every call.
        Return System.Text.Encoding.GetEncoding("Shift_JIS").GetByteCount(stTarget)
    End Function

    ''' <summary>
    ''' This returns the last iLength characters, or the whole string when iLength exceeds its
    ''' length. A negative iLength or a null string throws.
    ''' </summary>
    Public Shared Function sRight(ByVal stTarget As String, ByVal iLength As Integer) As String

        ' When iLength equals the length, this branch runs and Substring(0) returns the whole
        ' string. An iLength of 0 gives Substring(Length), which is an empty string.
        If (iLength <= stTarget.Length) Then
            ' For example, sRight("abcde", 2) starts at index 5 - 2 = 3 and returns "de".
            Return stTarget.Substring(stTarget.Length - iLength)

        Else
            Return stTarget

        End If
    End Function

    ''' <summary>
    ''' This returns the first iLength characters, or the whole string when iLength exceeds its
    ''' length. A negative iLength or a null string throws.
    ''' </summary>
    Public Shared Function sLeft(ByVal stTarget As String, ByVal iLength As Integer) As String

        ' For example, sLeft("abcde", 2) returns "ab", and sLeft("abc", 5) takes the Else branch
        ' and returns "abc" unchanged.
        If (iLength <= stTarget.Length) Then
            Return stTarget.Substring(0, iLength)

        Else
            Return stTarget
        End If
    End Function
    ''' <summary>
    ''' Both dialogs share printdoc. Cancelling either one prints nothing, and the page setup dialog
    ''' opens only after the print dialog is confirmed.
    ''' </summary>
    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        ' A new PrintDocument is built on each click. The AddHandler below therefore attaches
        ' pd_PrintPage exactly once to that document, and handlers do not pile up across clicks.
        Dim printdoc As New Printing.PrintDocument()
        ' pd_PrintPage is the only code that puts content on the printed page. Print raises it
        ' once, and it then reports that no more pages follow.
        AddHandler printdoc.PrintPage, AddressOf pd_PrintPage
        Dim prtDialog As New PrintDialog()
        ' Both dialogs point at the same printdoc. The printer chosen here and the paper and
        ' margins chosen in the page setup dialog all apply to the one Print call.
        prtDialog.Document = printdoc
        Dim psd As New PageSetupDialog
        psd.Document = printdoc
        ' Margins are in hundredths of an inch, so 150 is 1.5 inches on each side. These are only
        ' the starting values the user can change in the page setup dialog.
        psd.PageSettings.Margins.Top = 150
        psd.PageSettings.Margins.Bottom = 150
        psd.PageSettings.Margins.Right = 150
        psd.PageSettings.Margins.Left = 150
        ' The page setup dialog opens only after OK here. Cancel ends the click at once, with no
        ' page setup and no printing.
        If (prtDialog.ShowDialog() = System.Windows.Forms.DialogResult.OK) Then

            If (psd.ShowDialog() = System.Windows.Forms.DialogResult.OK) Then
                ' Print raises PrintPage, and pd_PrintPage stretches img into the margin
                ' rectangle. img was finished in Form13_Load, so nothing is laid out again for
                ' printing.
                printdoc.Print()
            End If
        End If
    End Sub
    ''' <summary>
    ''' e.MarginBounds is in hundredths of an inch. A4 is 827×1169 in those units, so margins of 150
    ''' on every side leave 527×869 for the 1300×1935 image. That is a scale of about 0.405 across
    ''' and 0.449 down, so the print comes out slightly taller than the image's proportions.
    ''' </summary>
    Private Sub pd_PrintPage(ByVal sender As Object, ByVal e As Printing.PrintPageEventArgs)
        ' 余白の内側の領域を取得する
        Dim rectMargin = e.MarginBounds

        ' DrawImage with a rectangle stretches the 1300×1935 page to fill the margin area. The
        ' printed aspect ratio therefore follows the paper size and margins, not the image.
        e.Graphics.DrawImage(img, rectMargin)

        e.HasMorePages = False ' 印刷するページは１ページのみ
    End Sub
    ''' <summary>
    ''' This draws a stretched "{" onto img3, while gkakko draws the same brace onto the page image.
    ''' </summary>
    Public Sub kakko(ByVal xx As Integer, ByVal yy As Integer, ByVal bai As Integer)
        ' kakko builds its own 30×60 bitmap and graphics object on every call. These locals hide
        ' the img and g fields, so nothing here touches the page image.
        Dim img As New Bitmap(30, 60)
        Dim g As Graphics = Graphics.FromImage(img)

        ' A new bitmap starts transparent, so this fill gives the brace a white background before
        ' the glyph is drawn.
        g.FillRectangle(Brushes.White, 0, 0, 30, 60)
        ' fntc draws the glyph at the scratch's top-left corner. Any part of it beyond 30×60 is
        ' cut off before the image is scaled.
        g.DrawString("{", fntc, Brushes.Black, 0, 0)
        ' The 30×60 brace image is stretched to 30 px wide and bai px tall. Its top-left is moved
        ' 10 px left and 13 px up from (xx, yy). The image is opaque white, so it covers what lies
        ' beneath.
        g3.DrawImage(img, xx - 10, yy - 13, 30, bai)
        ' The graphics object is released before the bitmap it draws on. Both are created again on
        ' the next call.
        g.Dispose()
        img.Dispose()

    End Sub
    ''' <summary>
    ''' gkakko follows kakko's steps, with the same 10 px and 13 px shift and the same stretch, but
    ''' paints onto the page image. For example, gkakko(100, 200, 120) covers x from 90 to 120 and y
    ''' from 187 to 307 on img.
    ''' </summary>
    Public Sub gkakko(ByVal xx As Integer, ByVal yy As Integer, ByVal bai As Integer)
        Dim img As New Bitmap(30, 60)
        Dim g As Graphics = Graphics.FromImage(img)

        ' As in kakko, this fill gives the transparent scratch a white background before the brace
        ' glyph is drawn.
        g.FillRectangle(Brushes.White, 0, 0, 30, 60)
        g.DrawString("{", fntc, Brushes.Black, 0, 0)
        ' The local g hides the field, so Me.g is needed to draw on the page image.
        Me.g.DrawImage(img, xx - 10, yy - 13, 30, bai)
        ' Only the locals are disposed here. The page field g stays usable for later drawing.
        g.Dispose()
        img.Dispose()

    End Sub
    ''' <summary>
    ''' This lays out one marked-up string on the page image img, starting at (xx, yy + 12) and
    ''' wrapping every su full-width characters. fonttype1, fonttype2 and fonttype3 must be set
    ''' before the call, because DrawString throws on a null font.
    ''' </summary>
    Public Sub gyou2(ByVal xx As Integer, ByVal yy As Integer, ByVal st As String, ByVal su As Integer)
        ' sa is the pen's pixel offset from xx on the current line, and su2 is the width used so
        ' far on that line in half-width units. Both go back to 0 at each line break. m, v, w, x,
        ' px, b, c, d, fugo and num4 are working values of the root and fraction branches and keep
        ' their values between passes, which is why those branches reset them.
        Dim sa, su2, hei, len, m, n, v, w, x, px, b, c, d, num, num2, num3, num4, fugo As Integer
        Dim sans, stk, sts As String
        ' img5 is a 50×100 scratch for the tall bracket glyphs. It is created once per call,
        ' reused for every bracket in the string and disposed at the end.
        Dim img5 As New Bitmap(50, 100)
        Dim g5 As Graphics = Graphics.FromImage(img5)
        ' onna starts False on every call, so a denominator root from an earlier call does not
        ' lower this call's denominators.
        Dim onna As Boolean = False

        hei = 40
        ' Every vertical position below is relative to this shifted yy. Numerators sit at yy-12,
        ' the main text at yy, denominators at yy+11 and fraction bars at yy+13.
        yy = 12 + yy

        ' sa and su2 start at 0, so the first character is drawn at xx itself.
        sa = 0
        su2 = 0

        ' The loop runs a fixed number of times, set by the length st has on entry, and each pass
        ' strips the first character at the bottom. Every multi-character construct below removes
        ' its body in one pass and appends spaces, so st never runs out before the count does. The
        ' trailing spaces are laid out like any half-width character.
        For i = 1 To st.Length
            ' "Þ" and "Ý" switch onna on and off. onna affects only how low denominator characters
            ' sit, and it lasts to the end of this call unless cleared.
            If Strings.Left(st, 1) = "Þ" Then
                onna = True
            Else
                If Strings.Left(st, 1) = "Ý" Then
                    onna = False
                Else
                    ' Lowercase letters are drawn in the italic font fonttype3 and raised 4 px.
                    ' "m" and "w" are wider, so they advance 22 px and the rest advance 15.
                    If Strings.Left(st, 1) >= "a" And Strings.Left(st, i) < "{" Then
                        g.DrawString(Strings.Left(st, 1), fonttype3, Brushes.Black, xx + sa, yy - 6 + 2)
                        If Strings.Left(st, 1) = "m" Or Strings.Left(st, 1) = "w" Then
                            sa = sa + 22
                        Else
                            sa = sa + 15
                        End If

                        ' A lowercase letter counts one unit whatever its pixel advance.
                        su2 = su2 + 1
                    Else
                        ' "~", "^", "Ò" and "Ó" draw a small 3 or 2 in fonttype2. "Ò" and "Ó" sit
                        ' 12 px higher than the other two.
                        If Strings.Left(st, 1) = "~" Then
                            g.DrawString("3", fonttype2, Brushes.Black, xx + sa + 3, yy)
                            ' "~" and "^" each advance 12 px and count one unit. That is narrower
                            ' than the 14 px of a plain half-width character.
                            sa = sa + 12
                            su2 = su2 + 1
                        Else
                            If Strings.Left(st, 1) = "Í" Then
                                ' The scratch bitmap is reused for every bracket, so it is cleared
                                ' to white first. It is then stretched from 50×100 to 50×200,
                                ' drawing the bracket twice as tall so it spans a stacked
                                ' fraction. The white scratch is opaque, so anything already drawn
                                ' inside that 50×200 area is painted over.
                                g5.FillRectangle(Brushes.White, 0, 0, 50, 100)
                                ' The stretch below changes only the height, from 100 to 200,
                                ' while the width stays 50. The glyph therefore keeps its width
                                ' and doubles its height. The x of -7 shifts the glyph 7 px left
                                ' within the scratch.
                                g5.DrawString("(", fonttype1, Brushes.Black, -7, 0)
                                ' Placed at yy-12, the 200 px image reaches down to yy+188, so its
                                ' white area covers the space of the next wrapped lines at 40 px
                                ' each. Text drawn later lands on top of it. Only what img already
                                ' held inside that 50×200 area is lost.
                                g.DrawImage(img5, xx + sa + 5, yy - 12, 50, 200)
                                ' The advance is 11 px, far less than the 50 px image width, so
                                ' the glyphs that follow are drawn inside the bracket image's
                                ' white area, on top of it.
                                sa = sa + 11
                                su2 = su2 + 1
                            Else
                                ' "Ì" closes the bracket. It draws ")" at x -4 in the scratch and
                                ' places the image 3 px right of the pen, where the opening
                                ' bracket uses 5.
                                If Strings.Left(st, 1) = "Ì" Then
                                    g5.FillRectangle(Brushes.White, 0, 0, 50, 100)
                                    g5.DrawString(")", fonttype1, Brushes.Black, -4, 0)
                                    g.DrawImage(img5, xx + sa + 3, yy - 12, 50, 200)
                                    ' This is the advance after a closing bracket, 12 px in all.
                                    sa = sa + 14 - 5 + 3
                                    su2 = su2 + 1
                                Else
                                    ' "Ú" and "Ù" repeat the bracket steps with "{" and "}" in
                                    ' place of "(" and ")". They use the same offsets, stretch and
                                    ' advances.
                                    If Strings.Left(st, 1) = "Ú" Then
                                        g5.FillRectangle(Brushes.White, 0, 0, 50, 100)
                                        g5.DrawString("{", fonttype1, Brushes.Black, -7, 0)
                                        g.DrawImage(img5, xx + sa + 5, yy - 12, 50, 200)
                                        sa = sa + 11
                                        su2 = su2 + 1
                                    Else
                                        If Strings.Left(st, 1) = "Ù" Then
                                            g5.FillRectangle(Brushes.White, 0, 0, 50, 100)
                                            g5.DrawString("}", fonttype1, Brushes.Black, -4, 0)
                                            g.DrawImage(img5, xx + sa + 3, yy - 12, 50, 200)
                                            sa = sa + 14 - 5 + 3
                                            su2 = su2 + 1
                                        Else
                                            If Strings.Left(st, 1) = "&" Then
                                                ' "&body&" draws √ followed by the body, with a rule
                                                ' over the body. The closing "&" must be present:
                                                ' IndexOf gives -1 without it, and Strings.Left
                                                ' throws on a negative length. After the Remove, st
                                                ' starts with the closing marker, which the Remove
                                                ' at the bottom of the loop then drops.
                                                st = st.Remove(0, 1) + "   "
                                                ' IndexOf searches the whole remaining string, so
                                                ' the first "&" after the opener ends the body. A
                                                ' root body therefore cannot contain "&".
                                                w = st.IndexOf("&")
                                                ' stk is the body between the two markers. "&&"
                                                ' gives an empty body, which still draws the √,
                                                ' advances 24 px and counts one unit.
                                                stk = Strings.Left(st, w)
                                                sts = ""
                                                ' sts here is only padding: stk.Length + 2 spaces,
                                                ' one for each consumed body character plus two
                                                ' more.
                                                For j = 1 To stk.Length + 2
                                                    sts = sts + " "
                                                Next
                                                ' For example, with st = "&2&x", st becomes "&x"
                                                ' followed by six spaces here. The Remove at the
                                                ' bottom of the loop drops the "&", and the next
                                                ' pass draws "x".
                                                st = st.Remove(0, w) + sts

                                                ' The sign and the body are both drawn on the main
                                                ' line at yy in fonttype1. Lowercase letters in the
                                                ' body are not switched to fonttype3.
                                                g.DrawString("√", fonttype1, Brushes.Black, xx + sa + 3, yy)
                                                g.DrawString(stk, fonttype1, Brushes.Black, xx + sa + 3 + 19, yy)
                                                ' Advance is 16 px per body character plus 24 for
                                                ' the sign. For example, "&2&" adds 40 to sa and 2
                                                ' to su2.
                                                sa = sa + stk.Length * 16 + 24
                                                su2 = su2 + stk.Length + 1
                                                ' The rule starts stk.Length × 16 px back from the
                                                ' new sa, so it covers the body but not the sign.
                                                ' For "&2&" from sa = 0, it runs from xx+24 to xx+40
                                                ' at yy+1, near the top of the text box.
                                                g.DrawLine(pen1b, xx + sa - stk.Length * 16, yy + 1, xx + sa, yy + 1)
                                            Else
                                                ' "@body@" draws the body in one DrawString. Its
                                                ' characters are not interpreted as markers, and the
                                                ' advance is 16 px per character.
                                                If Strings.Left(st, 1) = "@" Then
                                                    st = st.Remove(0, 1) + "   "
                                                    ' The closing "@" is found the same way as the
                                                    ' root's closing "&". Without it, Strings.Left gets
                                                    ' -1 and throws.
                                                    w = st.IndexOf("@")
                                                    stk = Strings.Left(st, w)
                                                    sts = ""
                                                    For j = 1 To stk.Length + 2
                                                        sts = sts + " "
                                                    Next
                                                    ' After this Remove, st starts with the closing "@",
                                                    ' which the Remove at the bottom of the loop drops.
                                                    st = st.Remove(0, w) + sts

                                                    g.DrawString(stk, fonttype1, Brushes.Black, xx + sa + 3, yy)
                                                    sa = sa + stk.Length * 16
                                                    ' su2 counts one unit per body character here, even
                                                    ' for full-width characters. The plain-character
                                                    ' branch counts those as two.
                                                    su2 = su2 + stk.Length
                                                Else
                                                    ' "¢body¢" draws the body with a small arc over it.
                                                    ' The arc runs from 185° through 170°, so it bows
                                                    ' upward near the body's middle.
                                                    If Strings.Left(st, 1) = "¢" Then
                                                        st = st.Remove(0, 1) + "   "
                                                        ' The closing "¢" must be present, for the same
                                                        ' reason as the other bracketed constructs.
                                                        w = st.IndexOf("¢")
                                                        stk = Strings.Left(st, w)
                                                        sts = ""
                                                        For j = 1 To stk.Length + 2
                                                            sts = sts + " "
                                                        Next
                                                        st = st.Remove(0, w) + sts

                                                        g.DrawString(stk, fonttype1, Brushes.Black, xx + sa + 3, yy)
                                                        sa = sa + stk.Length * 16
                                                        su2 = su2 + stk.Length
                                                        ' For "¢AB¢" from sa = 0, sa becomes 32. The arc's
                                                        ' 24×10 box then spans x from xx+8 to xx+32 and y
                                                        ' from yy-2 to yy+8, centred at xx+20, near the
                                                        ' middle of the body drawn from xx+3.
                                                        g.DrawArc(pen1b, xx + sa - stk.Length * 8 - 8, yy - 2, 24, 10, 185, 170)
                                                    Else
                                                        ' "Æ" stacks "+" over "-" in a single 17 px cell.
                                                        If Strings.Left(st, 1) = "Æ" Then
                                                            g.DrawString("+", fonttype1, Brushes.Black, xx + sa + 3, yy - 2)
                                                            g.DrawString("-", fonttype1, Brushes.Black, xx + sa + 3, yy + 8)
                                                            sa = sa + 17
                                                            ' The stacked sign counts as one unit, like a
                                                            ' half-width character.
                                                            su2 = su2 + 1
                                                        Else
                                                            If Strings.Left(st, 1) = "^" Then
                                                                g.DrawString("2", fonttype2, Brushes.Black, xx + sa + 3, yy)
                                                                sa = sa + 12
                                                                su2 = su2 + 1
                                                            Else
                                                                If Strings.Left(st, 1) = "Ò" Then
                                                                    g.DrawString("2", fonttype2, Brushes.Black, xx + sa + 3, yy - 12)
                                                                    sa = sa + 12
                                                                    su2 = su2 + 1
                                                                Else
                                                                    If Strings.Left(st, 1) = "Ó" Then
                                                                        g.DrawString("3", fonttype2, Brushes.Black, xx + sa + 3, yy - 12)
                                                                        sa = sa + 12
                                                                        su2 = su2 + 1
                                                                    Else
                                                                        ' "#numerator/denominator#" is a stacked fraction.
                                                                        ' Both the "/" and the closing "#" must follow, or
                                                                        ' Strings.Left gets -1 and throws. The padding added
                                                                        ' at each cut keeps the pass count and the string
                                                                        ' length in step.
                                                                        If Strings.Left(st, 1) = "#" Then
                                                                            ' Trace for "#1/2#x". After this step st is "1/2#x"
                                                                            ' plus two spaces, and stk becomes "1". The next
                                                                            ' Remove leaves "2#x" plus padding, and sts becomes
                                                                            ' "2". After the last Remove, st starts with "#x".
                                                                            ' The bottom Remove drops "#", the next pass draws
                                                                            ' "x", and the remaining four passes draw padding
                                                                            ' spaces.
                                                                            st = st.Remove(0, 1) + "  "
                                                                            ' The first "/" anywhere in the rest of st ends the
                                                                            ' numerator, so a numerator cannot contain "/".
                                                                            w = st.IndexOf("/")
                                                                            stk = Strings.Left(st, w)
                                                                            st = st.Remove(0, w + 1) + "                   　  "
                                                                            ' The first "#" after the slash ends the
                                                                            ' denominator, so a denominator cannot contain "#".
                                                                            w = st.IndexOf("#")
                                                                            sts = Strings.Left(st, w)
                                                                            st = st.Remove(0, w) + "                    　 "
                                                                            ' This 2 px gap comes before every fraction,
                                                                            ' including the "0" and "/1" cases below.
                                                                            sa = sa + 2
                                                                            ' A numerator of exactly "0" is drawn as a single 0,
                                                                            ' and the denominator is not drawn at all.
                                                                            If stk = "0" Then
                                                                                g.DrawString("0", fonttype1, Brushes.Black, xx + sa, yy)
                                                                                sa = sa + 15
                                                                                su2 = su2 + 1
                                                                            Else
                                                                                ' A denominator of exactly "1" drops the bar, and
                                                                                ' the numerator is drawn inline at the normal
                                                                                ' baseline.
                                                                                If sts = "1" Then
                                                                                    ' For "#3/1#", only "3" is drawn on the main line,
                                                                                    ' at 15 px per character.
                                                                                    g.DrawString(stk, fonttype1, Brushes.Black, xx + sa, yy)
                                                                                    sa = sa + stk.Length * 15
                                                                                    ' su2 counts one unit per numerator character,
                                                                                    ' however wide each one is.
                                                                                    su2 = su2 + stk.ToString.Length

                                                                                Else
                                                                                    ' The branch depends on which part is longer. If the
                                                                                    ' numerator is strictly shorter, the denominator
                                                                                    ' sets the width. Equal lengths take the other
                                                                                    ' branch.
                                                                                    If stk.ToString.Length < sts.ToString.Length Then
                                                                                        ' This centring shift is 7 px, half a 14 px cell,
                                                                                        ' per extra denominator character. For example, 1
                                                                                        ' over 36 gives m = 7.
                                                                                        m = (sts.ToString.Length - stk.ToString.Length) * 7
                                                                                        ' px is the numerator's pen position, starting 5 px
                                                                                        ' right of the gap. m is added only when each
                                                                                        ' character is drawn, so the numerator is centred
                                                                                        ' over the longer denominator while px itself
                                                                                        ' advances from the left.
                                                                                        px = xx + sa + 5
                                                                                        ' These locals are shared by every fraction in the
                                                                                        ' string, so they are zeroed here. Otherwise a root
                                                                                        ' or sign seen in an earlier fraction would shift
                                                                                        ' this one.
                                                                                        v = 0
                                                                                        b = 0
                                                                                        c = 0
                                                                                        fugo = 0
                                                                                        d = 0
                                                                                        For j = 0 To stk.Length - 1
                                                                                            ' A root sign in the numerator is drawn on the
                                                                                            ' numerator row and moves px by 17. A plain
                                                                                            ' character moves it by 14.
                                                                                            If stk.Substring(j, 1) = "√" Then
                                                                                                g.DrawString("√", fonttype1, Brushes.Black, px + m, yy - 12)
                                                                                                ' b is the overline start used by the other branch.
                                                                                                ' This branch starts its overline from w instead.
                                                                                                b = px + 15 + 5
                                                                                                px = px + 15 + 2
                                                                                                ' v = 6 records that the numerator holds a root.
                                                                                                ' That widens the bar and the advance by 6 px in the
                                                                                                ' other branch.
                                                                                                v = 6
                                                                                                fugo = 2
                                                                                                ' w held an index while st was being cut. Here it is
                                                                                                ' reused as the pen position just after the root
                                                                                                ' sign, where the overline begins before the m
                                                                                                ' shift.
                                                                                                w = px
                                                                                                ' x is the number of characters from the first root
                                                                                                ' sign to the end of the numerator, the sign
                                                                                                ' included. For "√3", x is 2, so with no later sign
                                                                                                ' the overline runs from w+m to w+m+23.
                                                                                                x = stk.Length - stk.IndexOf("√")
                                                                                            Else
                                                                                                ' "Æ" in the numerator stacks "+" at yy-14 over "-"
                                                                                                ' at yy-4 and advances 14 px.
                                                                                                If stk.Substring(j, 1) = "Æ" Then
                                                                                                    g.DrawString("+", fonttype1, Brushes.Black, px + m, yy - 14)
                                                                                                    g.DrawString("-", fonttype1, Brushes.Black, px + m, yy - 4)
                                                                                                    px = px + 14
                                                                                                Else
                                                                                                    If stk.Substring(j, 1) = "^" Then
                                                                                                        ' The exponent 2 is shifted 4 px right and advances
                                                                                                        ' only 10 px.
                                                                                                        g.DrawString("2", fonttype2, Brushes.Black, px + m + 4, yy - 12)
                                                                                                        px = px + 10
                                                                                                    Else
                                                                                                        ' Lowercase letters in the numerator use fonttype3
                                                                                                        ' at yy-15, 3 px above the other numerator
                                                                                                        ' characters.
                                                                                                        If stk.Substring(j, 1) >= "a" And stk.Substring(j, 1) <= "z" Then
                                                                                                            g.DrawString(stk.Substring(j, 1), fonttype3, Brushes.Black, px + m, yy - 12 - 5 + 2)
                                                                                                        Else
                                                                                                            g.DrawString(stk.Substring(j, 1), fonttype1, Brushes.Black, px + m, yy - 12)
                                                                                                        End If
                                                                                                        ' Plain and lowercase numerator characters both
                                                                                                        ' advance 14 px.
                                                                                                        px = px + 14
                                                                                                    End If
                                                                                                End If
                                                                                                If v = 6 Then
                                                                                                    ' d ends up just left of the last "+" or "-" after
                                                                                                    ' the root sign, so the root's overline can stop
                                                                                                    ' before that sign.
                                                                                                    If stk.Substring(j, 1) = "+" Or stk.Substring(j, 1) = "-" Then d = px + 5 - 14
                                                                                                End If
                                                                                            End If
                                                                                        Next

                                                                                        ' This overline is drawn whenever the numerator holds
                                                                                        ' a root sign. It starts just
                                                                                        ' right of the sign and spans 15 px per character
                                                                                        ' from the sign to the end, minus 7.
                                                                                        ' A + or - after the root ends it there instead.
                                                                                        If stk.IndexOf("√") >= 0 Then
                                                                                            g.DrawLine(pen1b, w + m, yy - 11, If(d > 0, d + m, w + m + 15 * x - 7), yy - 11)
                                                                                        End If

                                                                                        ' The denominator is the longer part here, so it
                                                                                        ' starts at xx+sa+5 with no m shift and steps 15 px
                                                                                        ' per character. For "#1/36#", m is 7, the numerator
                                                                                        ' "1" is drawn at xx+sa+12, and "3" and "6" at
                                                                                        ' xx+sa+5 and xx+sa+20.
                                                                                        For j = 0 To sts.Length - 1
                                                                                            If sts.Substring(j, 1) >= "a" And sts.Substring(j, 1) <= "z" Then
                                                                                                ' Lowercase denominator letters sit at yy+8, 3 px
                                                                                                ' above the other denominator characters at yy+11.
                                                                                                g.DrawString(sts.Substring(j, 1), fonttype3, Brushes.Black, xx + sa + 5 + 15 * j, 23 + yy - 12 - 5 + 2)
                                                                                            Else

                                                                                                If sts.Substring(j, 1) = "^" Then
                                                                                                    ' An exponent 2 in the denominator sits at yy+13, 2
                                                                                                    ' px below the denominator row.
                                                                                                    g.DrawString("2", fonttype2, Brushes.Black, xx + sa + 5 + 15 * j, 23 + yy - 12 + 2)
                                                                                                Else
                                                                                                    ' For a denominator "ß3", at j = 0 the √ is drawn at
                                                                                                    ' xx+sa+5, and its 10 px overline runs from xx+sa+30
                                                                                                    ' to xx+sa+40 at yy+16.
                                                                                                    If sts.Substring(j, 1) = "ß" Then
                                                                                                        g.DrawString("√", fonttype1, Brushes.Black, xx + sa + 5 + 15 * j, 23 + yy - 8)
                                                                                                        onna = True
                                                                                                        ' "ß" and "á" draw a root in the denominator with an
                                                                                                        ' overline of 10 or 25 px. They also set onna, which
                                                                                                        ' drops every later denominator character 4 px lower
                                                                                                        ' (yy-8 instead of yy-12) until a "Ý" clears it.
                                                                                                        g.DrawLine(pen1b, xx + sa + 15 + 15 * (j + 1), 25 + yy - 9, xx + sa + 15 + 15 * (j + 1) + 10, 25 + yy - 9)
                                                                                                    Else
                                                                                                        ' "á" differs from "ß" only in its 25 px overline.
                                                                                                        If sts.Substring(j, 1) = "á" Then
                                                                                                            g.DrawString("√", fonttype1, Brushes.Black, xx + sa + 5 + 15 * j, 23 + yy - 8)
                                                                                                            onna = True
                                                                                                            g.DrawLine(pen1b, xx + sa + 15 + 15 * (j + 1), 25 + yy - 9, xx + sa + 15 + 15 * (j + 1) + 25, 25 + yy - 9)
                                                                                                        Else
                                                                                                            ' onna is checked per character. Characters before a
                                                                                                            ' "ß" or "á" in the same denominator stay at yy+11,
                                                                                                            ' and those after it drop to yy+15.
                                                                                                            If onna = False Then
                                                                                                                g.DrawString(sts.Substring(j, 1), fonttype1, Brushes.Black, xx + sa + 5 + 15 * j, 23 + yy - 12)
                                                                                                            Else
                                                                                                                g.DrawString(sts.Substring(j, 1), fonttype1, Brushes.Black, xx + sa + 5 + 15 * j, 23 + yy - 8)
                                                                                                            End If
                                                                                                        End If
                                                                                                    End If
                                                                                                End If
                                                                                            End If
                                                                                        Next

                                                                                        ' Bar width comes from the denominator at 13 px per
                                                                                        ' character. For example, "36" gives num4 = 31, a
                                                                                        ' bar from xx+sa+5 to xx+sa+44, and an advance of
                                                                                        ' 43.
                                                                                        num4 = sts.ToString.Length * 13 + 5
                                                                                        g.DrawLine(pen1b, xx + sa + 5, 25 + yy - 12, xx + sa + num4 + 13, 25 + yy - 12)
                                                                                        sa = sa + num4 + 7 + 5
                                                                                        ' A fraction counts as its longer part plus one unit
                                                                                        ' toward the line-break limit.
                                                                                        su2 = su2 + sts.ToString.Length + 1
                                                                                    Else
                                                                                        ' Equal lengths land in this branch with m = 0. For
                                                                                        ' "#12/5#", m is 7, so the denominator "5" is drawn
                                                                                        ' at xx+sa+12, under the middle of the two numerator
                                                                                        ' digits at xx+sa+5 and xx+sa+19.
                                                                                        m = (stk.ToString.Length - sts.ToString.Length) * 7
                                                                                        ' The numerator is the longer part here, so it is
                                                                                        ' drawn straight from px with no m shift.
                                                                                        px = xx + sa + 5
                                                                                        v = 0
                                                                                        b = 0
                                                                                        c = 0
                                                                                        fugo = 0
                                                                                        d = 0
                                                                                        For j = 0 To stk.Length - 1
                                                                                            If stk.Substring(j, 1) = "√" Then
                                                                                                ' b is set 20 px past the sign's x while px moves
                                                                                                ' only 17. The overline therefore begins 3 px past
                                                                                                ' the x where the next character is drawn.
                                                                                                g.DrawString("√", fonttype1, Brushes.Black, px, yy - 12)
                                                                                                b = px + 15 + 5
                                                                                                px = px + 15 + 2
                                                                                                v = 6
                                                                                                fugo = 2
                                                                                            Else
                                                                                                If stk.Substring(j, 1) = "Æ" Then
                                                                                                    g.DrawString("+", fonttype1, Brushes.Black, px, yy - 14)
                                                                                                    g.DrawString("-", fonttype1, Brushes.Black, px, yy - 4)
                                                                                                    px = px + 14
                                                                                                Else
                                                                                                    If stk.Substring(j, 1) = "^" Then
                                                                                                        g.DrawString("2", fonttype2, Brushes.Black, px + 4, yy - 12)
                                                                                                        px = px + 10
                                                                                                    Else
                                                                                                        If stk.Substring(j, 1) >= "a" And stk.Substring(j, 1) <= "z" Then
                                                                                                            g.DrawString(stk.Substring(j, 1), fonttype3, Brushes.Black, px, yy - 12 - 5 + 2)
                                                                                                        Else
                                                                                                            g.DrawString(stk.Substring(j, 1), fonttype1, Brushes.Black, px, yy - 12)
                                                                                                        End If
                                                                                                        px = px + 14
                                                                                                    End If
                                                                                                End If
                                                                                                If v = 6 Then
                                                                                                    ' d is taken 9 px left of the pen after a "+" or
                                                                                                    ' "-", which is 5 px past where that sign was drawn.
                                                                                                    ' If several signs follow the root, the last one
                                                                                                    ' sets d.
                                                                                                    If stk.Substring(j, 1) = "+" Or stk.Substring(j, 1) = "-" Then d = px + 5 - 14

                                                                                                End If
                                                                                            End If
                                                                                        Next
                                                                                        ' The root overline starts 20 px after the sign. It
                                                                                        ' stops at d when a sign was found after the root,
                                                                                        ' otherwise 5 px past the last numerator character.
                                                                                        If v = 6 Then
                                                                                            ' c is 5 px past the end of the numerator. For "√3"
                                                                                            ' from a start px0, b is px0+20, px ends at px0+31
                                                                                            ' and c is px0+36, so the overline spans 16 px.
                                                                                            c = px + 5

                                                                                            ' d is above 0 only if a sign followed the root.
                                                                                            ' Because px only grows, such a d always lies below
                                                                                            ' c, and the overline then stops at the sign.
                                                                                            If c > d And d > 0 Then

                                                                                                g.DrawLine(pen1b, b, yy - 11, d, yy - 11)
                                                                                            Else
                                                                                                g.DrawLine(pen1b, b, yy - 11, c, yy - 11)
                                                                                            End If
                                                                                        End If

                                                                                        For j = 0 To sts.Length - 1
                                                                                            If sts.Substring(j, 1) >= "a" And sts.Substring(j, 1) <= "z" Then
                                                                                                ' The denominator is shifted by m to centre it under
                                                                                                ' the longer numerator, and by fugo (2) more when
                                                                                                ' the numerator holds a root.
                                                                                                g.DrawString(sts.Substring(j, 1), fonttype3, Brushes.Black, xx + sa + 5 + m + fugo + 15 * j, 23 + yy - 12 - 5 + 2)
                                                                                            Else

                                                                                                If sts.Substring(j, 1) = "^" Then
                                                                                                    g.DrawString("2", fonttype2, Brushes.Black, xx + sa + 5 + m + fugo + 15 * j, 23 + yy - 12 + 2)
                                                                                                Else
                                                                                                    If sts.Substring(j, 1) = "ß" Then
                                                                                                        g.DrawString("√", fonttype1, Brushes.Black, xx + sa + 5 + m + fugo + 15 * j, 23 + yy - 8)
                                                                                                        onna = True
                                                                                                        g.DrawLine(pen1b, xx + sa + 15 + m + fugo + 15 * (j + 1), 25 + yy - 9, xx + sa + 15 + m + fugo + 15 * (j + 1) + 10, 25 + yy - 9)
                                                                                                    Else
                                                                                                        If sts.Substring(j, 1) = "á" Then
                                                                                                            g.DrawString("√", fonttype1, Brushes.Black, xx + sa + 5 + m + fugo + 15 * j, 23 + yy - 8)
                                                                                                            onna = True
                                                                                                            g.DrawLine(pen1b, xx + sa + 15 + m + fugo + 15 * (j + 1), 25 + yy - 9, xx + sa + 15 + m + fugo + 15 * (j + 1) + 25, 25 + yy - 9)
                                                                                                        Else
                                                                                                            If onna = False Then
                                                                                                                g.DrawString(sts.Substring(j, 1), fonttype1, Brushes.Black, xx + sa + 5 + m + fugo + 15 * j, 23 + yy - 12)
                                                                                                            Else
                                                                                                                g.DrawString(sts.Substring(j, 1), fonttype1, Brushes.Black, xx + sa + 5 + m + fugo + 15 * j, 23 + yy - 8)
                                                                                                            End If

                                                                                                        End If
                                                                                                    End If
                                                                                                End If
                                                                                            End If
                                                                                        Next
                                                                                        ' Bar width here comes from the numerator at 14 px
                                                                                        ' per character, plus v. For example, "12" over "5"
                                                                                        ' with no root gives num4 = 33, a bar from +5 to
                                                                                        ' +40, and an advance of 40.
                                                                                        num4 = stk.ToString.Length * 14 + 5
                                                                                        g.DrawLine(pen1b, xx + sa + 5, 25 + yy - 12, xx + sa + num4 + 7 + v, 25 + yy - 12)
                                                                                        sa = sa + num4 + 7 + 5 + v - 5

                                                                                        su2 = su2 + stk.ToString.Length + 1
                                                                                    End If
                                                                                End If
                                                                            End If
                                                                        Else
                                                                            ' Everything not matched above is drawn here on the
                                                                            ' main line at yy in fonttype1. That includes
                                                                            ' uppercase letters, digits, spaces and the padding
                                                                            ' the constructs append.
                                                                            g.DrawString(Strings.Left(st, 1), fonttype1, Brushes.Black, xx + sa, yy)
                                                                            ' LenB is 1 for a half-width character, which
                                                                            ' advances 14 px and counts 1 unit. A full-width
                                                                            ' character advances 28 px and counts 2 units.
                                                                            If Strings.Left(st, 1).Length = LenB(Strings.Left(st, 1)) Then
                                                                                sa = sa + 14
                                                                                su2 = su2 + 1
                                                                            Else
                                                                                ' The degree sign lands in the two-byte branch but
                                                                                ' is given a narrow 12 px advance.
                                                                                If Strings.Left(st, 1) = "°" Then
                                                                                    ' "°" counts 2 units while advancing only 12 px.
                                                                                    sa = sa + 12
                                                                                Else
                                                                                    ' A full-width "あ" adds 28 px and 2 units. With su =
                                                                                    ' 18, seventeen of them reach 476 px and 34 units,
                                                                                    ' and the eighteenth gives 504 px and 36 units, so
                                                                                    ' the line breaks after it.
                                                                                    sa = sa + 28
                                                                                End If
                                                                                su2 = su2 + 2
                                                                            End If
                                                                        End If
                                                                    End If
                                                                End If
                                                            End If
                                                        End If
                                                    End If
                                                End If
                                            End If
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    End If
                End If

            End If
            ' The break check runs after every character or construct, so a fraction or root can
            ' run past the limit before the line breaks. su2 counts half-width units and sa counts
            ' pixels. With su = 18, the line breaks after 36 units or past 486 px.
            If su2 >= su * 2 Or sa > 27 * su Then

                ' If the next character is one of these punctuation marks, it is drawn at the end
                ' of the current line so that a line never starts with it. The appended space
                ' keeps the length in step with the loop count. The Remove puts the mark first,
                ' and the Remove below then drops it.
                If Mid(st, 2, 1) = "。" Or Mid(st, 2, 1) = "，" Or Mid(st, 2, 1) = "," Or Mid(st, 2, 1) = "｡" Then
                    g.DrawString(Mid(st, 2, 1), fonttype1, Brushes.Black, xx + sa, yy)
                    st = st + " "
                    st = st.Remove(0, 1)
                End If
                len = sa
                ' Counting starts over for the new line. A construct that ran past the limit
                ' carries no overflow into it.
                su2 = 0
                ' Each wrapped line is hei = 40 px below the previous one.
                yy = yy + hei

                ' The new line starts back at xx, with no indent.
                sa = 0


            End If

            ' For a plain string such as "ab", the two passes draw "a" and then "b", and st is
            ' empty when the loop ends.
            st = st.Remove(0, 1)

        Next

        ' The scratch graphics is released before its bitmap, once per call.
        g5.Dispose()
        img5.Dispose()
    End Sub
    ''' <summary>
    ''' This uses the same markup and layout as gyou2 but draws onto img3 through g3. "Þ", "Ý", "ß"
    ''' and "á" are not recognised here, so they are drawn as literal characters.
    ''' </summary>
    Public Sub gyou23(ByVal xx As Integer, ByVal yy As Integer, ByVal st As String, ByVal su As Integer)
        ' These locals play the same roles as in gyou2. sa and su2 are the line's pixel offset and
        ' unit count.
        Dim sa, su2, hei, len, m, n, v, w, x, px, b, c, d, num, num2, num3, num4, fugo As Integer
        Dim sans, stk, sts As String
        ' This img is the 50×100 bracket scratch, as in gyou2, and it hides the page field of the
        ' same name.
        Dim img As New Bitmap(50, 100)
        ' This local g is the bracket scratch. It hides the page graphics field, so nothing in
        ' this method draws on img.
        Dim g As Graphics = Graphics.FromImage(img)

        hei = 40
        ' The same 12 px shift as gyou2, so equal arguments give equal coordinates in both
        ' methods, on different bitmaps.
        yy = 12 + yy

        sa = 0
        su2 = 0

        For i = 1 To st.Length
            ' The test is the range "a" to "z", compared as strings.
            If Strings.Left(st, 1) >= "a" And Strings.Left(st, 1) <= "z" Then
                ' Lowercase letters go to g3 in fonttype3, 4 px above the line, with the same
                ' advances of 22 and 15 px as in gyou2.
                g3.DrawString(Strings.Left(st, 1), fonttype3, Brushes.Black, xx + sa, yy - 6 + 2)
                If Strings.Left(st, 1) = "m" Or Strings.Left(st, 1) = "w" Then
                    sa = sa + 22
                Else
                    sa = sa + 15
                End If

                su2 = su2 + 1
            Else
                ' From here on, each marker has the same meaning, offsets and advances as in
                ' gyou2, with every drawing call sent to g3.
                If Strings.Left(st, 1) = "~" Then
                    g3.DrawString("3", fonttype2, Brushes.Black, xx + sa + 3, yy)
                    sa = sa + 12
                    su2 = su2 + 1
                Else
                    If Strings.Left(st, 1) = "Í" Then
                        ' The scratch is stretched from 50×100 to 50×200 onto img3. A bracket
                        ' placed below yy = 412 therefore runs past the 600 px bottom of img3 and
                        ' is clipped.
                        g.FillRectangle(Brushes.White, 0, 0, 50, 100)
                        g.DrawString("(", fonttype1, Brushes.Black, -7, 0)
                        g3.DrawImage(img, xx + sa + 5, yy - 12, 50, 200)
                        sa = sa + 11
                        su2 = su2 + 1
                    Else
                        If Strings.Left(st, 1) = "Ì" Then
                            g.FillRectangle(Brushes.White, 0, 0, 50, 100)
                            g.DrawString(")", fonttype1, Brushes.Black, -4, 0)
                            g3.DrawImage(img, xx + sa + 3, yy - 12, 50, 200)
                            sa = sa + 14 - 5 + 3
                            su2 = su2 + 1
                        Else
                            If Strings.Left(st, 1) = "Ú" Then
                                g.FillRectangle(Brushes.White, 0, 0, 50, 100)
                                g.DrawString("{", fonttype1, Brushes.Black, -7, 0)
                                g3.DrawImage(img, xx + sa + 5, yy - 12, 50, 200)
                                sa = sa + 11
                                su2 = su2 + 1
                            Else
                                If Strings.Left(st, 1) = "Ù" Then
                                    g.FillRectangle(Brushes.White, 0, 0, 50, 100)
                                    g.DrawString("}", fonttype1, Brushes.Black, -4, 0)
                                    g3.DrawImage(img, xx + sa + 3, yy - 12, 50, 200)
                                    sa = sa + 14 - 5 + 3
                                    su2 = su2 + 1
                                Else
                                    If Strings.Left(st, 1) = "&" Then
                                        ' "&body&" works as in gyou2. The closing "&" is required,
                                        ' and the padding keeps the pass count in step with st.
                                        st = st.Remove(0, 1) + "   "
                                        w = st.IndexOf("&")
                                        stk = Strings.Left(st, w)
                                        sts = ""
                                        For j = 1 To stk.Length + 2
                                            sts = sts + " "
                                        Next
                                        st = st.Remove(0, w) + sts

                                        g3.DrawString("√", fonttype1, Brushes.Black, xx + sa + 3, yy)
                                        g3.DrawString(stk, fonttype1, Brushes.Black, xx + sa + 3 + 19, yy)
                                        sa = sa + stk.Length * 16 + 24
                                        su2 = su2 + stk.Length + 1
                                        g3.DrawLine(pen1b, xx + sa - stk.Length * 16, yy + 1, xx + sa, yy + 1)
                                    Else
                                        If Strings.Left(st, 1) = "@" Then
                                            ' "@body@" is cut and padded as in gyou2, and its body
                                            ' is drawn in one DrawString without reading markers.
                                            st = st.Remove(0, 1) + "   "
                                            w = st.IndexOf("@")
                                            stk = Strings.Left(st, w)
                                            sts = ""
                                            For j = 1 To stk.Length + 2
                                                sts = sts + " "
                                            Next
                                            st = st.Remove(0, w) + sts

                                            g3.DrawString(stk, fonttype1, Brushes.Black, xx + sa + 3, yy)
                                            sa = sa + stk.Length * 16
                                            su2 = su2 + stk.Length
                                        Else
                                            If Strings.Left(st, 1) = "¢" Then
                                                st = st.Remove(0, 1) + "   "
                                                w = st.IndexOf("¢")
                                                stk = Strings.Left(st, w)
                                                sts = ""
                                                For j = 1 To stk.Length + 2
                                                    sts = sts + " "
                                                Next
                                                st = st.Remove(0, w) + sts

                                                g3.DrawString(stk, fonttype1, Brushes.Black, xx + sa + 3, yy)
                                                sa = sa + stk.Length * 16
                                                su2 = su2 + stk.Length
                                                g3.DrawArc(pen1b, xx + sa - stk.Length * 8 - 8, yy - 2, 24, 10, 185, 170)
                                            Else
                                                If Strings.Left(st, 1) = "Æ" Then
                                                    g3.DrawString("+", fonttype1, Brushes.Black, xx + sa + 3, yy - 2)
                                                    g3.DrawString("-", fonttype1, Brushes.Black, xx + sa + 3, yy + 8)
                                                    sa = sa + 17
                                                    su2 = su2 + 1
                                                Else
                                                    If Strings.Left(st, 1) = "^" Then
                                                        g3.DrawString("2", fonttype2, Brushes.Black, xx + sa + 3, yy)
                                                        sa = sa + 12
                                                        su2 = su2 + 1
                                                    Else
                                                        If Strings.Left(st, 1) = "Ò" Then
                                                            g3.DrawString("2", fonttype2, Brushes.Black, xx + sa + 3, yy - 12)
                                                            sa = sa + 12
                                                            su2 = su2 + 1
                                                        Else
                                                            If Strings.Left(st, 1) = "Ó" Then
                                                                g3.DrawString("3", fonttype2, Brushes.Black, xx + sa + 3, yy - 12)
                                                                sa = sa + 12
                                                                su2 = su2 + 1
                                                            Else
                                                                ' "#numerator/denominator#" is parsed exactly as in
                                                                ' gyou2. Both "/" and the closing "#" must follow,
                                                                ' or Strings.Left throws.
                                                                If Strings.Left(st, 1) = "#" Then
                                                                    st = st.Remove(0, 1) + "  "
                                                                    w = st.IndexOf("/")
                                                                    stk = Strings.Left(st, w)
                                                                    st = st.Remove(0, w + 1) + "                   　  "
                                                                    w = st.IndexOf("#")
                                                                    sts = Strings.Left(st, w)
                                                                    st = st.Remove(0, w) + "                    　 "
                                                                    sa = sa + 2
                                                                    ' The "0" numerator and "1" denominator cases behave
                                                                    ' as in gyou2.
                                                                    If stk = "0" Then
                                                                        g3.DrawString("0", fonttype1, Brushes.Black, xx + sa, yy)
                                                                        sa = sa + 15
                                                                        su2 = su2 + 1
                                                                    Else
                                                                        If sts = "1" Then
                                                                            g3.DrawString(stk, fonttype1, Brushes.Black, xx + sa, yy)
                                                                            sa = sa + stk.Length * 15
                                                                            su2 = su2 + stk.ToString.Length

                                                                        Else
                                                                            ' The shorter-numerator branch follows gyou2's,
                                                                            ' including the root overline in the numerator.
                                                                            If stk.ToString.Length < sts.ToString.Length Then
                                                                                m = (sts.ToString.Length - stk.ToString.Length) * 7
                                                                                px = xx + sa + 5
                                                                                v = 0
                                                                                b = 0
                                                                                c = 0
                                                                                fugo = 0
                                                                                d = 0
                                                                                For j = 0 To stk.Length - 1
                                                                                    If stk.Substring(j, 1) = "√" Then
                                                                                        g3.DrawString("√", fonttype1, Brushes.Black, px + m, yy - 12)
                                                                                        b = px + 15 + 5
                                                                                        px = px + 15 + 2
                                                                                        v = 6
                                                                                        fugo = 2
                                                                                        w = px
                                                                                        x = stk.Length - stk.IndexOf("√")
                                                                                    Else
                                                                                        If stk.Substring(j, 1) = "Æ" Then
                                                                                            g3.DrawString("+", fonttype1, Brushes.Black, px + m, yy - 14)
                                                                                            g3.DrawString("-", fonttype1, Brushes.Black, px + m, yy - 4)
                                                                                            px = px + 14
                                                                                        Else
                                                                                            If stk.Substring(j, 1) = "^" Then
                                                                                                g3.DrawString("2", fonttype2, Brushes.Black, px + m + 4, yy - 12)
                                                                                                px = px + 10
                                                                                            Else
                                                                                                If stk.Substring(j, 1) >= "a" And stk.Substring(j, 1) <= "z" Then
                                                                                                    g3.DrawString(stk.Substring(j, 1), fonttype3, Brushes.Black, px + m, yy - 12 - 5 + 2)
                                                                                                Else
                                                                                                    g3.DrawString(stk.Substring(j, 1), fonttype1, Brushes.Black, px + m, yy - 12)
                                                                                                End If
                                                                                                px = px + 14
                                                                                            End If
                                                                                        End If
                                                                                        If v = 6 Then
                                                                                            If stk.Substring(j, 1) = "+" Or stk.Substring(j, 1) = "-" Then d = px + 5 - 14
                                                                                        End If
                                                                                    End If
                                                                                Next
                                                                                If stk.IndexOf("√") >= 0 Then
                                                                                    g3.DrawLine(pen1b, w + m, yy - 11, If(d > 0, d + m, w + m + 15 * x - 7), yy - 11)
                                                                                End If
                                                                                ' This denominator loop has no root markers and no
                                                                                ' onna state, so every character other than a
                                                                                ' lowercase letter or "^" is drawn at yy+11. "ß",
                                                                                ' for example, is drawn as itself.
                                                                                For j = 0 To sts.Length - 1
                                                                                    If sts.Substring(j, 1) >= "a" And sts.Substring(j, 1) <= "z" Then
                                                                                        g3.DrawString(sts.Substring(j, 1), fonttype3, Brushes.Black, xx + sa + 5 + 15 * j, 23 + yy - 12 - 5 + 2)
                                                                                    Else

                                                                                        If sts.Substring(j, 1) = "^" Then
                                                                                            g3.DrawString("2", fonttype2, Brushes.Black, xx + sa + 5 + 15 * j, 23 + yy - 12 + 2)
                                                                                        Else
                                                                                            g3.DrawString(sts.Substring(j, 1), fonttype1, Brushes.Black, xx + sa + 5 + 15 * j, 23 + yy - 12)
                                                                                        End If
                                                                                    End If
                                                                                Next

                                                                                ' The bar and the advance use gyou2's formula. A
                                                                                ' denominator of "36" gives a bar from xx+sa+5 to
                                                                                ' xx+sa+44 and a 43 px advance.
                                                                                num4 = sts.ToString.Length * 13 + 5
                                                                                g3.DrawLine(pen1b, xx + sa + 5, 25 + yy - 12, xx + sa + num4 + 13, 25 + yy - 12)
                                                                                sa = sa + num4 + 7 + 5
                                                                                su2 = su2 + sts.ToString.Length + 1
                                                                            Else
                                                                                ' Equal lengths give m = 0 here too.
                                                                                m = (stk.ToString.Length - sts.ToString.Length) * 7
                                                                                px = xx + sa + 5
                                                                                v = 0
                                                                                b = 0
                                                                                c = 0
                                                                                fugo = 0
                                                                                d = 0
                                                                                For j = 0 To stk.Length - 1
                                                                                    If stk.Substring(j, 1) = "√" Then
                                                                                        g3.DrawString("√", fonttype1, Brushes.Black, px, yy - 12)
                                                                                        b = px + 15 + 5
                                                                                        px = px + 15 + 2
                                                                                        v = 6
                                                                                        fugo = 2
                                                                                    Else
                                                                                        If stk.Substring(j, 1) = "Æ" Then
                                                                                            g3.DrawString("+", fonttype1, Brushes.Black, px, yy - 14)
                                                                                            g3.DrawString("-", fonttype1, Brushes.Black, px, yy - 4)
                                                                                            px = px + 14
                                                                                        Else
                                                                                            If stk.Substring(j, 1) = "^" Then
                                                                                                g3.DrawString("2", fonttype2, Brushes.Black, px + 4, yy - 12)
                                                                                                px = px + 10
                                                                                            Else
                                                                                                If stk.Substring(j, 1) >= "a" And stk.Substring(j, 1) <= "z" Then
                                                                                                    g3.DrawString(stk.Substring(j, 1), fonttype3, Brushes.Black, px, yy - 12 - 5 + 2)
                                                                                                Else
                                                                                                    g3.DrawString(stk.Substring(j, 1), fonttype1, Brushes.Black, px, yy - 12)
                                                                                                End If
                                                                                                px = px + 14
                                                                                            End If
                                                                                        End If
                                                                                        If v = 6 Then
                                                                                            If stk.Substring(j, 1) = "+" Or stk.Substring(j, 1) = "-" Then d = px + 5 - 14

                                                                                        End If
                                                                                    End If
                                                                                Next
                                                                                ' The numerator's overline ends at d or c by the
                                                                                ' same rule as in gyou2.
                                                                                If v = 6 Then
                                                                                    c = px + 5

                                                                                    If c > d And d > 0 Then

                                                                                        g3.DrawLine(pen1b, b, yy - 11, d, yy - 11)
                                                                                    Else
                                                                                        g3.DrawLine(pen1b, b, yy - 11, c, yy - 11)
                                                                                    End If
                                                                                End If

                                                                                ' Denominator characters are shifted by m and fugo
                                                                                ' as in gyou2, again with no "ß", "á" or onna
                                                                                ' handling.
                                                                                For j = 0 To sts.Length - 1
                                                                                    If sts.Substring(j, 1) >= "a" And sts.Substring(j, 1) <= "z" Then
                                                                                        g3.DrawString(sts.Substring(j, 1), fonttype3, Brushes.Black, xx + sa + 5 + m + fugo + 15 * j, 23 + yy - 12 - 5 + 2)
                                                                                    Else

                                                                                        If sts.Substring(j, 1) = "^" Then
                                                                                            g3.DrawString("2", fonttype2, Brushes.Black, xx + sa + 5 + m + fugo + 15 * j, 23 + yy - 12 + 2)
                                                                                        Else
                                                                                            g3.DrawString(sts.Substring(j, 1), fonttype1, Brushes.Black, xx + sa + 5 + m + fugo + 15 * j, 23 + yy - 12)
                                                                                        End If
                                                                                    End If
                                                                                Next

                                                                                ' For "12" over "5" with no root, num4 is 33 and sa
                                                                                ' grows by 40, as in gyou2.
                                                                                num4 = stk.ToString.Length * 14 + 5
                                                                                g3.DrawLine(pen1b, xx + sa + 5, 25 + yy - 12, xx + sa + num4 + 7 + v, 25 + yy - 12)
                                                                                sa = sa + num4 + 7 + 5 + v - 5

                                                                                su2 = su2 + stk.ToString.Length + 1
                                                                            End If
                                                                        End If
                                                                    End If
                                                                Else
                                                                    ' Plain characters, spaces and padding are drawn on
                                                                    ' the main line of img3.
                                                                    g3.DrawString(Strings.Left(st, 1), fonttype1, Brushes.Black, xx + sa, yy)
                                                                    If Strings.Left(st, 1).Length = LenB(Strings.Left(st, 1)) Then
                                                                        sa = sa + 14
                                                                        su2 = su2 + 1
                                                                    Else
                                                                        If Strings.Left(st, 1) = "°" Then
                                                                            sa = sa + 12
                                                                        Else
                                                                            sa = sa + 28
                                                                        End If
                                                                        su2 = su2 + 2
                                                                    End If
                                                                End If
                                                            End If
                                                        End If
                                                    End If
                                                End If
                                            End If
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    End If
                End If
            End If
            ' With su = 10, the break comes after 20 units or once sa passes 270 px. img3 is 300
            ' px wide.
            If su2 >= su * 2 Or sa > 27 * su Then
                If Mid(st, 2, 1) = "。" Or Mid(st, 2, 1) = "，" Or Mid(st, 2, 1) = "," Or Mid(st, 2, 1) = "｡" Then
                    g3.DrawString(Mid(st, 2, 1), fonttype1, Brushes.Black, xx + sa, yy)
                    st = st + " "
                    st = st.Remove(0, 1)
                End If
                len = sa
                su2 = 0
                ' Each wrap moves down 40 px on img3 as well. Starting from the shifted yy of 12,
                ' line tops fall at 12, 52 and so on, and fifteen of them start inside the 600 px
                ' height.
                yy = yy + hei
                sa = 0
            End If
            st = st.Remove(0, 1)

        Next

        ' Only the scratch is disposed. img3 and g3 remain for later calls.
        g.Dispose()
        img.Dispose()
    End Sub

    ''' <summary>
    ''' This copies the reduced preview image, not the full-resolution page. With copy set to True,
    ''' the image stays on the clipboard after the application exits.
    ''' </summary>
    Private Sub PictureBox1_MouseClick(sender As Object, e As MouseEventArgs) Handles PictureBox1.MouseClick
        ' Answering No closes the question and leaves the clipboard unchanged.
        Dim result As DialogResult = MessageBox.Show("クリックボードにコピーしますか？", "", MessageBoxButtons.YesNo, MessageBoxIcon.Information)
        If result = DialogResult.Yes Then
            With PictureBox1

                ' Form13_Load sets PictureBox1.Image to canvas, so once the form has loaded this
                ' test finds an image.
                If Not (.Image Is Nothing) Then

                    Clipboard.SetDataObject(.Image, True)
                End If

            End With
            MessageBox.Show("クリックボードにコピーしました。")

        End If

    End Sub
    ''' <summary>
    ''' The order of steps matters. The fonts must be chosen before gyou2 runs, the data copied
    ''' before it is read, the page filled white before drawing, and the page finished before it is
    ''' scaled into canvas.
    ''' </summary>
    Private Sub Form13_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Dim x, y, x1, y1, x2, y2, wx, wy, yy, su, step1, step2, q1, q2, q3, q4, q5, q6, q7, p1, p2, p3, ryu As Integer
        Dim c1, c2, c3, st, ta, ko, ss As String

        ' Form11 here is the default instance. The choices and problem data are read from it, so
        ' it must be the instance the user filled in. The first option selects the bold font set,
        ' the other the regular set.
        If Form11.RadioButton1.Checked = True Then
            ' The bold set pairs fntb for text with fnttb for exponents and fntccb for lowercase
            ' letters.
            fonttype1 = fntb
            fonttype2 = fnttb
            fonttype3 = fntccb
        Else
            ' The regular set uses fnt, fntt and fntcc in the same three roles.
            fonttype1 = fnt
            fonttype2 = fntt
            fonttype3 = fntcc
        End If
        ' The arrays are copied and not shared. Changes made in Form11 after this form loads do
        ' not reach it.
        For i = 1 To 100
            ' Form11.moniti, monkotas and za must each have an index 100, or this loop throws.
            moniti(i) = Form11.moniti(i)
            monkotas(i) = Form11.monkotas(i)
            za(i) = Form11.za(i)
        Next
        For i = 1 To 100
            ' Every entry that the layout passes to gyou2 must be a string and not Nothing,
            ' because gyou2 reads st.Length on entry.
            mondai(i) = Form11.mondai(i)
        Next
        ' A new Bitmap starts fully transparent, so the page is filled white before drawing.
        ' Without this, the print and the preview would not have a white background.
        g.FillRectangle(Brushes.White, 0, 0, img.Width, img.Height)
        ' monnum is read after the page is filled, so even a page with no layout is white.
        monnum = Form11.monnum
        ' Only values 1 to 6 lay out problems. Any other value leaves a blank page with just the
        ' divider.
        Select Case monnum
            ' Any value from 1 to 6 gives the same layout of all six problems. The value does not
            ' limit how many are drawn.
            Case 1 To 6
                ' step1 = 653 is the right column's x offset. For example, problem 4's stem starts
                ' at x = 20 + 653 = 673.
                step1 = 653
                step2 = 60
                ' This lays out three rows of two problems. Row j is shifted down by su = 0, 645
                ' or 1290 px, and the right column is shifted right by step1 = 653.
                For j = 1 To 3
                    Select Case j
                        Case 1
                            ' The row offsets 0, 645 and 1290 split the 1935 px page into three
                            ' equal bands, since 3 × 645 = 1935.
                            su = 0
                        Case 2
                            su = 645
                        Case 3
                            su = 1290
                    End Select
                    ' Labels sit at moniti + 13 so they line up with the 12 px offset gyou2 adds
                    ' to its yy.
                    g.DrawString(Strings.StrConv(j.ToString, VbStrConv.Wide) + ".", fnt, Brushes.Black, 0, moniti(1) + 13 + su)
                    ' Part labels sit at x 20, while gyou2 lays out the parts from x 50, which
                    ' leaves 30 px for "(1)".
                    g.DrawString("(1)", fnt, Brushes.Black, 20, moniti(2) + 13 + su)
                    g.DrawString("(2)", fnt, Brushes.Black, 20, moniti(3) + 13 + su)
                    g.DrawString("(3)", fnt, Brushes.Black, 20, moniti(4) + 13 + su)

                    ' Problem n (1 to 6), part k (1 to 3) is mondai(10k+n), and its answer is
                    ' monkotas(10k+n). mondai(n) is the stem. Within a block, moniti(1) is the
                    ' stem's y, moniti(2 to 4) the parts' y and moniti(5 to 7) the answers' y.
                    ' Stems wrap at 20 full-width characters and parts at 18.
                    gyou2(20, moniti(1) + su, mondai(j), 20)
                    ' For j = 1, part (1) is mondai(11) at y moniti(2), and its answer
                    ' monkotas(11) is laid out at moniti(5) with the same 18-character wrap.
                    gyou2(50, moniti(2) + su, mondai(10 + j), 18)
                    gyou2(50, moniti(5) + su, monkotas(10 + j), 18)
                    gyou2(50, moniti(3) + su, mondai(20 + j), 18)
                    gyou2(50, moniti(6) + su, monkotas(20 + j), 18)
                    gyou2(50, moniti(4) + su, mondai(30 + j), 18)
                    gyou2(50, moniti(7) + su, monkotas(30 + j), 18)


                    ' The right column's labels use j + 3, so row 1 reads "４." at x 653.
                    g.DrawString(Strings.StrConv((j + 3).ToString, VbStrConv.Wide) + ".", fnt, Brushes.Black, 0 + step1, moniti(1) + 13 + su)
                    g.DrawString("(1)", fnt, Brushes.Black, 20 + step1, moniti(2) + 13 + su)
                    g.DrawString("(2)", fnt, Brushes.Black, 20 + step1, moniti(3) + 13 + su)
                    g.DrawString("(3)", fnt, Brushes.Black, 20 + step1, moniti(4) + 13 + su)
                    ' The right column holds problems 4 to 6, hence the +3 on every index. For
                    ' example, problem 5 part (2) is mondai(25) at moniti(3)+645, with its answer
                    ' monkotas(25) at moniti(6)+645.
                    gyou2(20 + step1, moniti(1) + su, mondai(3 + j), 20)
                    gyou2(50 + step1, moniti(2) + su, mondai(13 + j), 18)
                    gyou2(50 + step1, moniti(5) + su, monkotas(13 + j), 18)
                    gyou2(50 + step1, moniti(3) + su, mondai(23 + j), 18)
                    gyou2(50 + step1, moniti(6) + su, monkotas(23 + j), 18)
                    gyou2(50 + step1, moniti(4) + su, mondai(33 + j), 18)
                    gyou2(50 + step1, moniti(7) + su, monkotas(33 + j), 18)
                Next

        End Select
        ' This vertical divider sits between the columns, just left of the right column's x offset
        ' of 653.
        g.DrawLine(pen1b, 650, 50, 650, 1910)
        ' Scaling happens here at load only. Nothing redraws canvas afterwards, so the preview
        ' does not change.
        gc.DrawImage(img, 0, 0, 610, 908)
        ' PictureBox1 shows canvas, the 610×908 copy. The full 1300×1935 img is left for printing.
        PictureBox1.Image = canvas

    End Sub
End Class
