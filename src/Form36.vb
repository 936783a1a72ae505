' Builds a worksheet page image of up to six numbered problems in two columns, shows it in
' PictureBox1, and lets the user print it or copy it to the clipboard. On load the form copies
' problem texts, vertical positions, figure parameters and layout codes from Form35, and picks a
' regular or bold font set from Form31.RadioButton1. For each problem slot it computes a panel
' offset. It may draw a figure with Zukei1 or Zukei2 into the pic scratch bitmap and copy it onto
' the page. It then renders the text with gyou2, which turns a marked-up string into glyphs,
' roots, fractions and superscripts and wraps the lines. gyou2 and gyou23 draw with the fonttype
' fields that Form36_Load assigns, so they must run after it.
Imports System.Drawing.Printing
Imports System.Math
Public Class Form36
    Dim memoryImage As Bitmap               '背景用ビットマップ
    Public canvas As New Bitmap(1300, 1935)  'キャンパス
    Public gc As Graphics = Graphics.FromImage(canvas)  'グラフィックスオブジェクト
    ''' <summary>
    ''' Main page surface. gyou2, gkakko and Form36_Load draw on it through g, and Form36_Load hands
    ''' it to PictureBox1, which makes it the image that is printed and copied.
    ''' </summary>
    Dim img As New Bitmap(1300, 1935)
    Dim g As Graphics = Graphics.FromImage(img)
    Dim img2 As New Bitmap(600, 600)
    Dim g2 As Graphics = Graphics.FromImage(img2)
    ''' <summary>
    ''' Secondary surface. gyou23 draws on it, and so does kakko through Me.g3. gyou2 declares a
    ''' local img3/g3 pair that hides these fields inside that method.
    ''' </summary>
    Dim img3 As New Bitmap(300, 600)
    Dim g3 As Graphics = Graphics.FromImage(img3)
    Dim img4 As New Bitmap(600, 600)
    Dim g4 As Graphics = Graphics.FromImage(img4)
    ''' <summary>
    ''' Scratch surface for figures. Zukei1 and Zukei2 clear it to white and draw on it, and
    ''' Form36_Load then copies it onto the page at the panel origin, so each figure replaces the
    ''' one before.
    ''' </summary>
    Dim pic As New Bitmap(600, 600)
    Dim pg As Graphics = Graphics.FromImage(pic)

    ''' <summary>
    ''' Form36_Load copies the bold trio (fntb, fnttb, fntccb) or the regular trio (fnt, fntt,
    ''' fntcc) into fonttype1..3. The other fonts here serve labels or are not referenced by the
    ''' drawing routines.
    ''' </summary>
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
    '線の設定
    Dim pen1b As New Pen(Color.Black, 1)
    ''' <summary>
    ''' pen1b (1px black) draws every root overbar, fraction bar, arc and the column divider. pen2b
    ''' draws the figure lines in Zukei1 and Zukei2.
    ''' </summary>
    Dim pen2b As Pen = New Pen(Color.Black, 2)
    Dim pen3b As Pen = New Pen(Color.Black, 3)
    Dim pen4b As Pen = New Pen(Color.Black, 4)
    Dim hpen As Pen = New Pen(Color.Black, 1)
    Dim npen As Pen = New Pen(Color.Black, 1)
    Dim pen1r As Pen = New Pen(Color.Red, 1)
    Dim rnd As New Random()

    ''' <summary>
    ''' Vertical position of each text block, indexed like mondai. Slot i holds the main problem and
    ''' 10+i, 20+i, 30+i hold its three sub-questions. Form36_Load adds the panel's vertical offset
    ''' to it.
    ''' </summary>
    Public moniti(100) As Integer
    ''' <summary>
    ''' Figure parameters kept as strings. Form36_Load parses entries i+10 and i+20 with
    ''' Integer.Parse, so a non-numeric entry raises FormatException there.
    ''' </summary>
    Public monkotas(100) As String
    ''' <summary>
    ''' Marked-up text of each problem, passed to gyou2. The array is declared to index 120, but
    ''' Form36_Load fills only indices 1 to 100 from Form35.
    ''' </summary>
    Public mondai(120) As String
    Public monnum As Integer

    ''' <summary>
    ''' These fonts stay Nothing until Form36_Load assigns them. fonttype1 draws normal glyphs,
    ''' fonttype2 draws small superscript digits and fonttype3 draws the glyphs that take the letter
    ''' branch.
    ''' </summary>
    Private fonttype1 As Font
    Private fonttype2 As Font
    Private fonttype3 As Font
    ''' <summary>
    ''' Returns the Shift_JIS byte count of a string. gyou2 and gyou23 compare it with the character
    ''' count: one byte per character means half-width, and anything more is treated as full-width
    ''' (2 bytes per character in Shift_JIS).
    ''' </summary>
    Public Shared Function LenB(ByVal stTarget As String) As Integer
        Return (System.Text.Encoding.GetEncoding("Shift_JIS").GetByteCount(stTarget))
    End Function

    '//=====================================================
    '//指定文字数の右側を返す
    Public Shared Function sRight(ByVal stTarget As String, ByVal iLength As Integer) As String
        ' Returns the last iLength characters, or the whole string when iLength is larger than its
        ' length. For example, sRight("abcde", 2) gives "de". A negative iLength makes Substring
        ' throw, and a Nothing string fails at .Length.
        If (iLength <= stTarget.Length) Then
            Return stTarget.Substring(stTarget.Length - iLength)
        Else
            Return stTarget
        End If
    End Function

    '//=====================================================
    '//指定文字数の左側を返す  
    Public Shared Function sLeft(ByVal stTarget As String, ByVal iLength As Integer) As String
        ' Returns the first iLength characters, or the whole string when iLength is larger than
        ' its length. For example, sLeft("abcde", 2) gives "ab". A negative iLength makes
        ' Substring throw.
        If (iLength <= stTarget.Length) Then
            Return stTarget.Substring(0, iLength)
        Else
            Return stTarget
        End If
    End Function

    ''' <summary>
    ''' Layout code for each problem slot, copied from Form35. Form36_Load uses it in a Select Case,
    ''' so it is converted to a number before being compared with 1 To 2, 3, 4 and 5. A value
    ''' outside these draws nothing for that slot.
    ''' </summary>
    Public za(100) As String

    ''' <summary>
    ''' Sets up a one-page print job of the current page image. The PrintPage handler is attached
    ''' before any dialog opens, and the same PrintDocument is shared by both dialogs, so the
    ''' printer choice and the page setup apply to the same job.
    ''' </summary>
    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        Dim pd As New PrintDocument()
        AddHandler pd.PrintPage, New System.Drawing.Printing.PrintPageEventHandler(AddressOf Me.pd_PrintPage)
        Dim dialog As New PrintDialog()
        dialog.Document = pd
        Dim setupDialog As New PageSetupDialog()
        setupDialog.Document = pd
        ' Margins are in hundredths of an inch, so 150 gives a 1.5-inch margin on every side. They
        ' are set on the page setup dialog's PageSettings before it is shown, so they are the
        ' defaults the user sees.
        setupDialog.PageSettings.Margins.Top = 150
        setupDialog.PageSettings.Margins.Bottom = 150
        setupDialog.PageSettings.Margins.Right = 150
        setupDialog.PageSettings.Margins.Left = 150
        ' The printer dialog comes first and the page setup second. Cancelling either one skips
        ' pd.Print, so nothing is printed unless both return OK.
        If dialog.ShowDialog() = DialogResult.OK Then
            If setupDialog.ShowDialog() = DialogResult.OK Then
                pd.Print()
            End If
        End If
    End Sub
    ''' <summary>
    ''' Draws the picture box image into the page's margin rectangle and reports that there are no
    ''' more pages, so each Print call produces exactly one page.
    ''' </summary>
    Private Sub pd_PrintPage(ByVal sender As Object, ByVal e As System.Drawing.Printing.PrintPageEventArgs)
        Dim marginBounds = e.MarginBounds
        ' DrawImage with a target rectangle stretches the bitmap to fill MarginBounds, so the
        ' 1300x1935 page is scaled to the margins without keeping its aspect ratio. If
        ' PictureBox1.Image is Nothing, this call throws.
        e.Graphics.DrawImage(PictureBox1.Image, marginBounds)
        e.HasMorePages = False
    End Sub

    ''' <summary>
    ''' Draws a tall "{" onto the secondary surface. The brace is rendered into a small white
    ''' scratch bitmap and then stretched to height bai, with its top-left at (xx-10, yy-13) and a
    ''' fixed width of 30.
    ''' </summary>
    Sub kakko(xx As Integer, yy As Integer, bai As Integer)
        Dim img3 As New Bitmap(30, 60)
        Dim g3 As Graphics = Graphics.FromImage(img3)
        g3.FillRectangle(Brushes.White, 0, 0, 30, 60)
        g3.DrawString("{", fntc, Brushes.Black, 0, 0)
        ' Me.g3 is needed here because the local g3 hides the field. The local is the scratch
        ' surface and the field is the destination. With bai = 120, the 60px-high scratch image is
        ' stretched to twice its height.
        Me.g3.DrawImage(img3, xx - 10, yy - 13, 30, bai)
        g3.Dispose()
        img3.Dispose()
    End Sub
    ''' <summary>
    ''' Does the same as kakko, but the stretched brace goes onto the main page surface g instead of
    ''' the secondary one.
    ''' </summary>
    Sub gkakko(xx As Integer, yy As Integer, bai As Integer)
        Dim img3 As New Bitmap(30, 60)
        Dim g3 As Graphics = Graphics.FromImage(img3)
        g3.FillRectangle(Brushes.White, 0, 0, 30, 60)
        g3.DrawString("{", fntc, Brushes.Black, 0, 0)
        ' The scratch image is filled white before the brace is drawn, so the stretched patch also
        ' paints a 30 x bai white box over whatever was already at that place on the page.
        g.DrawImage(img3, xx - 10, yy - 13, 30, bai)
        g3.Dispose()
        img3.Dispose()
    End Sub
    ''' <summary>
    ''' Renders a marked-up string onto the main page starting at (xx, yy), wrapping after about su
    ''' full-width characters. Each pass of the loop handles the first character of st and then
    ''' removes it. Multi-character tokens are cut out inside their branch and replaced by padding
    ''' spaces, so st never runs out before the fixed number of passes ends. t is the pen's x offset
    ''' within the line and tt counts half-width units used.
    ''' </summary>
    Sub gyou2(ByVal xx As Integer, yy As Integer, ByVal st As String, ByVal su As Integer)
        '印刷する文字列・開始行数・行数を指定してください
        Dim img3 As New Bitmap(50, 100)
        ' The scratch surface for brackets is local and hides the form-level img3/g3 inside this
        ' method. Bare g3 here means the 50x100 scratch, not the secondary page surface.
        Dim g3 As Graphics = Graphics.FromImage(img3)
        ' Set by the "Þ" marker and cleared by "Ý". It is also set by the "ß" and "á" root markers
        ' inside a denominator. While True, later denominator characters are drawn 4px lower, and
        ' it stays True across characters and fractions until a "Ý" is read.
        Dim flg As Boolean = False
        Dim t, tt, i, DD, n As Integer
        Dim mozi1, mozi2 As String
        Dim mozi3 As Integer, mozi4 As Integer, mozi5 As Integer, mozi As Integer
        Dim mozi3kari As Integer, mozi4kari As Integer, a As String, d As String
        Dim T4 As Integer
        Dim t3 As Integer
        Dim kakometsuki As Integer

        ' T4 is the line pitch. Each wrap moves yy down 40px. The extra 12 on yy puts the baseline
        ' below the given top, which leaves room for numerators drawn at yy-12 above it.
        T4 = 40
        yy = 12 + yy
        t = 0
        tt = 0
        Dim su1 As Integer
        Dim kari As Integer
        ' The number of loop passes is fixed by the original length. Tokens that cut out several
        ' characters leave space padding behind, so the last passes draw spaces that still advance
        ' t and tt.
        Dim len1 As Integer = st.Length
        For j As Integer = 1 To len1
            ' "Þ" and "Ý" draw nothing and do not advance the pen. They only switch flg, which
            ' lowers the characters of a later denominator.
            If Strings.Left(st, 1) = "Þ" Then
                flg = True
            Else
                If Strings.Left(st, 1) = "Ý" Then
                    flg = False
                Else
                    ' Characters that take this branch are drawn in fonttype3, 4px below the
                    ' baseline (yy-6+2). "m" and "w" advance 22px and every other character 15px,
                    ' and each counts as one half-width unit.
                    If Strings.Left(st, 1) >= "a" And Strings.Left(st, j) < "{" Then
                        g.DrawString(Strings.Left(st, 1), fonttype3, Brushes.Black, xx + t, (yy - 6) + 2)
                        If Strings.Left(st, 1) = "m" Or Strings.Left(st, 1) = "w" Then
                            t += 22
                        Else
                            t += 15
                        End If
                        tt += 1
                    Else
                        ' "~" and "¡" draw a small "3" or "4" in fonttype2 at the baseline
                        ' position, placed just after the previous glyph, and advance 12px.
                        If Strings.Left(st, 1) = "~" Then
                            g.DrawString("3", fonttype2, Brushes.Black, xx + t + 3, yy)
                            t = t + 12
                            tt = tt + 1
                        Else
                            If Strings.Left(st, 1) = "¡" Then
                                g.DrawString("4", fonttype2, Brushes.Black, xx + t + 3, yy)
                                t = t + 12
                                tt = tt + 1
                            Else
                                ' "Í" draws "(" into the white 50x100 scratch and pastes it
                                ' stretched to 50x200, twice as tall, so the parenthesis spans a
                                ' stacked fraction. It is pasted 12px above the baseline.
                                If Strings.Left(st, 1) = "Í" Then
                                    g3.FillRectangle(Brushes.White, 0, 0, 50, 100)
                                    g3.DrawString("(", fonttype1, Brushes.Black, -7, 0)
                                    ' The destination size of 50x200 against the 50x100 source is
                                    ' what doubles the height. The -7 offset used when drawing the
                                    ' glyph into the scratch pulls the glyph to its left edge.
                                    g.DrawImage(img3, xx + t + 5, yy - 12, 50, 200)
                                    t = t + 11
                                    tt = tt + 1
                                Else
                                    If Strings.Left(st, 1) = "Ì" Then
                                        g3.FillRectangle(Brushes.White, 0, 0, 50, 100)
                                        g3.DrawString(")", fonttype1, Brushes.Black, -4, 0)
                                        g.DrawImage(img3, xx + t + 3, yy - 12, 50, 200)
                                        ' A closing bracket advances 14-5+3 = 12px, one pixel more
                                        ' than an opening bracket's 11. "Ú" and "Ù" do the same
                                        ' for "{" and "}".
                                        t = t + 14 - 5 + 3
                                        tt = tt + 1
                                    Else
                                        If Strings.Left(st, 1) = "Ú" Then
                                            g3.FillRectangle(Brushes.White, 0, 0, 50, 100)
                                            g3.DrawString("{", fonttype1, Brushes.Black, -7, 0)
                                            g.DrawImage(img3, xx + t + 5, yy - 12, 50, 200)
                                            t = t + 11
                                            tt = tt + 1
                                        Else
                                            If Strings.Left(st, 1) = "Ù" Then
                                                g3.FillRectangle(Brushes.White, 0, 0, 50, 100)
                                                g3.DrawString("}", fonttype1, Brushes.Black, -4, 0)
                                                g.DrawImage(img3, xx + t + 3, yy - 12, 50, 200)
                                                t = t + 14 - 5 + 3
                                                tt = tt + 1
                                            Else
                                                ' "&...&" is a square root. Both markers are
                                                ' stripped and the content a is drawn after a √
                                                ' sign. The overbar runs over exactly the content's
                                                ' width, one pixel below yy.
                                                If Strings.Left(st, 1) = "&" Then
                                                    ' The three spaces keep st long enough if the
                                                    ' closing "&" is near the end. IndexOf then finds
                                                    ' the closing marker, and if it is missing, i is -1
                                                    ' and Strings.Left/Remove fail.
                                                    st = st.Remove(0, 1) + "   "
                                                    i = st.IndexOf("&")
                                                    a = Strings.Left(st, i)
                                                    d = ""
                                                    For l As Integer = 1 To a.Length + 2
                                                        d = d + " "
                                                    Next
                                                    ' This cuts out the content but leaves the closing
                                                    ' marker at the front, so the st.Remove(0, 1) at the
                                                    ' end of the pass removes it. The padding of
                                                    ' a.Length+2 spaces makes up for what was removed.
                                                    st = st.Remove(0, i) + d
                                                    g.DrawString("√", fonttype1, Brushes.Black, xx + t + 3, yy)
                                                    g.DrawString(a, fonttype1, Brushes.Black, xx + t + 3 + 19, yy)
                                                    ' Example with a = "3" and t = 0 before the token: √
                                                    ' at xx+3, "3" at xx+22, t becomes 16+24 = 40, and
                                                    ' the overbar runs from xx+24 to xx+40. tt grows by
                                                    ' the content length plus one.
                                                    t = t + a.Length * 16 + 24
                                                    tt = tt + a.Length + 1
                                                    g.DrawLine(pen1b, xx + t - a.Length * 16, yy + 1, xx + t, yy + 1)
                                                Else
                                                    ' "@...@" draws its content as one string in
                                                    ' fonttype1, advancing a flat 16px per character.
                                                    ' Unlike the default branch, it does not tell
                                                    ' half-width characters from full-width ones.
                                                    If Strings.Left(st, 1) = "@" Then
                                                        st = st.Remove(0, 1) + "   "
                                                        i = st.IndexOf("@")
                                                        a = Strings.Left(st, i)
                                                        d = ""
                                                        For l As Integer = 1 To a.Length + 2
                                                            d = d + " "
                                                        Next
                                                        st = st.Remove(0, i) + d
                                                        g.DrawString(a, fonttype1, Brushes.Black, xx + t + 3, yy)
                                                        t = t + a.Length * 16
                                                        tt = tt + a.Length
                                                    Else
                                                        ' "¢...¢" draws its content like "@" and then adds a
                                                        ' small upper arc above it. The arc is a 24x10
                                                        ' rectangle, starting at 185° and sweeping 170°,
                                                        ' which gives the top half of the ellipse.
                                                        If Strings.Left(st, 1) = "¢" Then
                                                            st = st.Remove(0, 1) + "   "
                                                            i = st.IndexOf("¢")
                                                            a = Strings.Left(st, i)
                                                            d = ""
                                                            For l As Integer = 1 To a.Length + 2
                                                                d = d + " "
                                                            Next
                                                            st = st.Remove(0, i) + d
                                                            g.DrawString(a, fonttype1, Brushes.Black, xx + t + 3, yy)
                                                            t = t + a.Length * 16
                                                            tt = tt + a.Length
                                                            ' Example with a = "AB" and t = 0 before the token:
                                                            ' t becomes 32 and the arc box starts at xx+32-16-8
                                                            ' = xx+8. Its centre is then at xx+20, close to the
                                                            ' middle of the text drawn from xx+3.
                                                            g.DrawArc(pen1b, xx + t - a.Length * 8 - 8, yy - 2, 24, 10, 185, 170)
                                                        Else
                                                            ' "Æ" stacks a "+" 2px above the baseline and a "-"
                                                            ' 8px below it to form a plus-minus sign, advancing
                                                            ' 17px.
                                                            If Strings.Left(st, 1) = "Æ" Then
                                                                g.DrawString("+", fonttype1, Brushes.Black, xx + t + 3, yy - 2)
                                                                g.DrawString("-", fonttype1, Brushes.Black, xx + t + 3, yy + 8)
                                                                t = t + 17
                                                                tt = tt + 1
                                                            Else
                                                                ' "^" draws a small "2" at the baseline position.
                                                                ' "Ò" and "Ó" draw a "2" or "3" raised 12px as an
                                                                ' exponent. Each advances 12px and counts as one
                                                                ' unit.
                                                                If Strings.Left(st, 1) = "^" Then
                                                                    g.DrawString("2", fonttype2, Brushes.Black, xx + t + 3, yy)
                                                                    t = t + 12
                                                                    tt = tt + 1
                                                                Else
                                                                    If Strings.Left(st, 1) = "Ò" Then
                                                                        g.DrawString("2", fonttype2, Brushes.Black, xx + t + 3, yy - 12)
                                                                        t = t + 12
                                                                        tt = tt + 1
                                                                    Else
                                                                        If Strings.Left(st, 1) = "Ó" Then
                                                                            g.DrawString("3", fonttype2, Brushes.Black, xx + t + 3, yy - 12)
                                                                            t = t + 12
                                                                            tt = tt + 1
                                                                        Else
                                                                            ' "#num/den#" is a fraction. The numerator is the
                                                                            ' text before "/" and the denominator is the text up
                                                                            ' to the closing "#". A missing "/" or "#" makes
                                                                            ' IndexOf return -1, and the Left/Remove calls then
                                                                            ' fail.
                                                                            If Strings.Left(st, 1) = "#" Then
                                                                                ' The long padding strings added here and below keep
                                                                                ' st at least as long as the remaining loop passes,
                                                                                ' so the removals at the end of each pass never run
                                                                                ' past an empty string.
                                                                                st = st.Remove(0, 1) + "  "
                                                                                i = st.IndexOf("/")
                                                                                mozi1 = Strings.Left(st, i)
                                                                                st = st.Remove(0, i + 1) + "                   　  "
                                                                                i = st.IndexOf("#")
                                                                                mozi2 = Strings.Left(st, i)
                                                                                ' The closing "#" is left at the front of st so the
                                                                                ' removal at the end of the pass takes it away. The
                                                                                ' two-pixel nudge to t spaces the fraction off the
                                                                                ' glyph before it.
                                                                                st = st.Remove(0, i) + "                    　 "
                                                                                t = t + 2
                                                                                ' A numerator of "0" prints only "0" inline and
                                                                                ' ignores the denominator. A denominator of "1"
                                                                                ' prints the numerator inline with no bar, at 15px
                                                                                ' per character.
                                                                                If mozi1 = "0" Then
                                                                                    g.DrawString("0", fonttype1, Brushes.Black, xx + t, yy)
                                                                                    t = t + 15
                                                                                    tt = tt + 1
                                                                                Else
                                                                                    If mozi2 = "1" Then
                                                                                        g.DrawString(mozi1, fonttype1, Brushes.Black, xx + t, yy)
                                                                                        t = t + mozi1.Length * 15
                                                                                        tt = tt + mozi1.ToString.Length
                                                                                    Else
                                                                                        ' The numerator is shorter, so it is centred over
                                                                                        ' the denominator. DD is half the difference in
                                                                                        ' width, at about 14px per character.
                                                                                        If mozi1.ToString.Length < mozi2.ToString.Length Then
                                                                                            ' Example with "3" over "12": DD = (2-1)*7 = 7, so
                                                                                            ' the numerator starts 7px right of xx+t+5 and sits
                                                                                            ' over the middle of the two-digit denominator.
                                                                                            DD = (mozi2.ToString.Length - mozi1.ToString.Length) * 7

                                                                                            mozi3 = xx + t + 5 '開始点3（√の開始x座標）
                                                                                            mozi3kari = 0
                                                                                            mozi4kari = 0


                                                                                            mozi4 = 0
                                                                                            kari = 0
                                                                                            mozi5 = 0
                                                                                            ' mozi3 is the numerator's running x position before
                                                                                            ' DD is added. Its characters are drawn 12px above
                                                                                            ' the baseline, and each case advances mozi3 by its
                                                                                            ' own width.
                                                                                            For n = 0 To mozi1.Length - 1
                                                                                                ' When a √ appears in the numerator, the root
                                                                                                ' overbar starts just after the sign (su1), and kari
                                                                                                ' becomes 2. mozi3kari becomes 6, which marks that a
                                                                                                ' root has been seen, so later "+" or "-" signs can
                                                                                                ' end the overbar early.
                                                                                                If mozi1.Substring(n, 1) = "√" Then
                                                                                                    g.DrawString("√", fonttype1, Brushes.Black, mozi3 + DD, yy - 12)
                                                                                                    mozi4kari = mozi3 + 15 + 5 '開始点4（√の終了x座標）
                                                                                                    mozi3 = mozi3 + 15 + 2
                                                                                                    mozi3kari = 6
                                                                                                    kari = 2
                                                                                                    su1 = mozi3
                                                                                                    ' kakometsuki is the number of characters from the √
                                                                                                    ' to the end of the numerator, used when no sign
                                                                                                    ' ends the bar. For "√2" it is 2, so the bar runs
                                                                                                    ' 15*2-7 = 23px from su1+DD.
                                                                                                    kakometsuki = mozi1.Length - mozi1.IndexOf("√")
                                                                                                Else
                                                                                                    If mozi1.Substring(n, 1) = "Æ" Then
                                                                                                        g.DrawString("+", fonttype1, Brushes.Black, mozi3 + DD, yy - 14)
                                                                                                        g.DrawString("-", fonttype1, Brushes.Black, mozi3 + DD, yy - 4)
                                                                                                        mozi3 = mozi3 + 14
                                                                                                    Else
                                                                                                        If mozi1.Substring(n, 1) = "^" Then
                                                                                                            g.DrawString("2", fonttype2, Brushes.Black, mozi3 + DD + 4, yy - 12)
                                                                                                            mozi3 = mozi3 + 10
                                                                                                        Else
                                                                                                            If mozi1.Substring(n, 1) >= "a" And mozi1.Substring(n, 1) <= "z" Then
                                                                                                                g.DrawString(mozi1.Substring(n, 1), fonttype3, Brushes.Black, mozi3 + DD, (yy - 12 - 5 + 2))
                                                                                                            Else
                                                                                                                g.DrawString(mozi1.Substring(n, 1), fonttype1, Brushes.Black, mozi3 + DD, yy - 12)
                                                                                                            End If
                                                                                                            mozi3 = mozi3 + 14
                                                                                                        End If
                                                                                                    End If
                                                                                                End If
                                                                                                ' Once a root has been seen, a "+" or "-" sets mozi5
                                                                                                ' to about 9px before the current position, which is
                                                                                                ' where that sign was drawn. The overbar then stops
                                                                                                ' before the sign instead of covering the rest of
                                                                                                ' the numerator.
                                                                                                If mozi3kari = 6 Then
                                                                                                    If mozi1.Substring(n, 1) = "+" Or mozi1.Substring(n, 1) = "-" Then
                                                                                                        mozi5 = mozi3 + 5 - 14
                                                                                                    End If
                                                                                                End If
                                                                                            Next

                                                                                            ' The overbar is drawn at yy-11, just above the
                                                                                            ' numerator glyphs. It ends at mozi5 when a sign cut
                                                                                            ' it short, and otherwise after the kakometsuki
                                                                                            ' characters.
                                                                                            If mozi1.IndexOf("√") >= 0 Then
                                                                                                g.DrawLine(pen1b, su1 + DD, yy - 11, If(mozi5 > 0, mozi5 + DD, su1 + DD + 15 * kakometsuki - 7), yy - 11)
                                                                                            End If


                                                                                            ' Denominator characters sit at a 15px pitch
                                                                                            ' starting at xx+t+5, 11px below the baseline,
                                                                                            ' without DD because the denominator is the wider
                                                                                            ' part.
                                                                                            For m As Integer = 0 To mozi2.Length - 1
                                                                                                If mozi2.Substring(m, 1) >= "a" And mozi2.Substring(m, 1) <= "z" Then
                                                                                                    g.DrawString(mozi2.Substring(m, 1), fonttype3, Brushes.Black, (xx + t + 5 + 15 * m), (23 + yy - 12 - 5 + 2))
                                                                                                Else
                                                                                                    If mozi2.Substring(m, 1) = "^" Then
                                                                                                        g.DrawString("2", fonttype2, Brushes.Black, xx + t + 5 + 15 * m, (23 + yy - 12 + 2))
                                                                                                    Else
                                                                                                        ' "ß" and "á" inside a denominator draw a √ and a
                                                                                                        ' short overbar, 10px or 25px long. They also set
                                                                                                        ' flg, so every later denominator character drops
                                                                                                        ' 4px to sit under that bar.
                                                                                                        If mozi2.Substring(m, 1) = "ß" Then
                                                                                                            g.DrawString("√", fonttype1, Brushes.Black, xx + t + 5 + 15 * m, (23 + yy - 8))
                                                                                                            flg = True
                                                                                                            g.DrawLine(pen1b, xx + t + 15 + 15 * (m + 1), 25 + yy - 9, xx + t + 15 + 15 * (m + 1) + 10, 25 + yy - 9)
                                                                                                        Else
                                                                                                            If mozi2.Substring(m, 1) = "á" Then
                                                                                                                g.DrawString("√", fonttype1, Brushes.Black, xx + t + 5 + 15 * m, (23 + yy - 8))
                                                                                                                flg = True
                                                                                                                g.DrawLine(pen1b, xx + t + 15 + 15 * (m + 1), 25 + yy - 9, xx + t + 15 + 15 * (m + 1) + 25, 25 + yy - 9)
                                                                                                            Else
                                                                                                                If flg = False Then
                                                                                                                    g.DrawString(mozi2.Substring(m, 1), fonttype1, Brushes.Black, xx + t + 5 + 15 * m, (23 + yy - 12))
                                                                                                                Else
                                                                                                                    g.DrawString(mozi2.Substring(m, 1), fonttype1, Brushes.Black, xx + t + 5 + 15 * m, (23 + yy - 8))
                                                                                                                End If
                                                                                                            End If
                                                                                                        End If
                                                                                                    End If
                                                                                                End If
                                                                                            Next
                                                                                            ' The fraction bar width comes from the denominator.
                                                                                            ' With "12", mozi = 2*13+5 = 31, so the bar runs
                                                                                            ' from xx+t+5 to xx+t+44 at yy+13, and t advances
                                                                                            ' 43.
                                                                                            mozi = mozi2.ToString.Length * 13 + 5
                                                                                            g.DrawLine(pen1b, xx + t + 5, (25 + yy - 12), xx + t + mozi + 13, (25 + yy - 12))
                                                                                            t = t + mozi + 7 + 5
                                                                                            tt = tt + mozi2.ToString.Length + 1
                                                                                        Else
                                                                                            ' The numerator is the same length or longer, so the
                                                                                            ' denominator is shifted right by DD instead. kari
                                                                                            ' adds 2px more when the numerator holds a root.
                                                                                            DD = (mozi1.ToString.Length - mozi2.ToString.Length) * 7
                                                                                            mozi3 = xx + t + 5 '開始点3（√の開始x座標）

                                                                                            mozi3kari = 0
                                                                                            mozi4kari = 0


                                                                                            mozi4 = 0
                                                                                            kari = 0
                                                                                            mozi5 = 0
                                                                                            For n = 0 To mozi1.Length - 1
                                                                                                If mozi1.Substring(n, 1) = "√" Then
                                                                                                    ' In this branch the numerator starts at mozi3 with
                                                                                                    ' no DD shift, because it is the widest part.
                                                                                                    g.DrawString("√", fonttype1, Brushes.Black, mozi3, yy - 12)
                                                                                                    mozi4kari = mozi3 + 15 + 5 '開始点4（√の終了x座標）
                                                                                                    mozi3 = mozi3 + 15 + 2
                                                                                                    mozi3kari = 6
                                                                                                    kari = 2
                                                                                                Else
                                                                                                    If mozi1.Substring(n, 1) = "Æ" Then
                                                                                                        g.DrawString("+", fonttype1, Brushes.Black, mozi3, yy - 14)
                                                                                                        g.DrawString("-", fonttype1, Brushes.Black, mozi3, yy - 4)
                                                                                                        mozi3 = mozi3 + 14
                                                                                                    Else
                                                                                                        If mozi1.Substring(n, 1) = "^" Then
                                                                                                            g.DrawString("2", fonttype2, Brushes.Black, mozi3 + 4, yy - 12)
                                                                                                            mozi3 = mozi3 + 10
                                                                                                        Else
                                                                                                            If mozi1.Substring(n, 1) >= "a" And mozi1.Substring(n, 1) <= "z" Then
                                                                                                                g.DrawString(mozi1.Substring(n, 1), fonttype3, Brushes.Black, mozi3, (yy - 12 - 5 + 2))
                                                                                                            Else
                                                                                                                g.DrawString(mozi1.Substring(n, 1), fonttype1, Brushes.Black, mozi3, yy - 12)
                                                                                                            End If
                                                                                                            mozi3 = mozi3 + 14
                                                                                                        End If
                                                                                                    End If
                                                                                                End If

                                                                                                If mozi3kari = 6 Then
                                                                                                    If mozi1.Substring(n, 1) = "+" Or mozi1.Substring(n, 1) = "-" Then
                                                                                                        mozi5 = mozi3 + 5 - 14
                                                                                                    End If
                                                                                                End If
                                                                                            Next
                                                                                            ' mozi4 is 5px past the last numerator glyph. The
                                                                                            ' overbar runs from mozi4kari, just after the √, to
                                                                                            ' mozi5 when a sign came after the root, and
                                                                                            ' otherwise to mozi4.
                                                                                            If mozi3kari = 6 Then
                                                                                                mozi4 = mozi3 + 5
                                                                                                If mozi4 > mozi5 And mozi5 > 0 Then
                                                                                                    g.DrawLine(pen1b, mozi4kari, yy - 11, mozi5, yy - 11)
                                                                                                Else
                                                                                                    g.DrawLine(pen1b, mozi4kari, yy - 11, mozi4, yy - 11)
                                                                                                End If
                                                                                            End If
                                                                                            ' Example with "√3" over "2": DD = 7 and kari = 2,
                                                                                            ' so the "2" is drawn at xx+t+14, under the middle
                                                                                            ' of the root expression.
                                                                                            For m As Integer = 0 To mozi2.Length - 1
                                                                                                If mozi2.Substring(m, 1) >= "a" And mozi2.Substring(m, 1) <= "z" Then
                                                                                                    g.DrawString(mozi2.Substring(m, 1), fonttype3, Brushes.Black, xx + t + 5 + DD + kari + 15 * m, (23 + yy - 12 - 5 + 2))
                                                                                                Else
                                                                                                    If mozi2.Substring(m, 1) = "^" Then
                                                                                                        g.DrawString("2", fonttype2, Brushes.Black, xx + t + 5 + DD + kari + 15 * m, (23 + yy - 12 + 2))
                                                                                                    Else
                                                                                                        If mozi2.Substring(m, 1) = "ß" Then
                                                                                                            g.DrawString("√", fonttype1, Brushes.Black, xx + t + 5 + DD + kari + 15 * m, (23 + yy - 8))
                                                                                                            flg = True
                                                                                                            g.DrawLine(pen1b, xx + t + 15 + DD + kari + 15 * (m + 1), 25 + yy - 9, xx + t + 15 + DD + kari + 15 * (m + 1) + 10, 25 + yy - 9)
                                                                                                        Else
                                                                                                            If mozi2.Substring(m, 1) = "á" Then
                                                                                                                g.DrawString("√", fonttype1, Brushes.Black, xx + t + 5 + DD + kari + 15 * m, (23 + yy - 8))
                                                                                                                flg = True
                                                                                                                g.DrawLine(pen1b, xx + t + 15 + DD + kari + 15 * (m + 1), 25 + yy - 9, xx + t + 15 + DD + kari + 15 * (m + 1) + 25, 25 + yy - 9)
                                                                                                            Else
                                                                                                                If flg = False Then
                                                                                                                    g.DrawString(mozi2.Substring(m, 1), fonttype1, Brushes.Black, xx + t + 5 + DD + kari + 15 * m, (23 + yy - 12))
                                                                                                                Else
                                                                                                                    g.DrawString(mozi2.Substring(m, 1), fonttype1, Brushes.Black, xx + t + 5 + DD + kari + 15 * m, (23 + yy - 8))
                                                                                                                End If
                                                                                                            End If
                                                                                                        End If
                                                                                                    End If
                                                                                                End If
                                                                                            Next
                                                                                            ' Example with "√3" over "2": mozi = 2*14+5 = 33,
                                                                                            ' the bar runs from xx+t+5 to xx+t+46 (33+7+6), and
                                                                                            ' t advances 46. Without a root, mozi3kari is 0 and
                                                                                            ' the bar is 6px shorter.
                                                                                            mozi = mozi1.ToString.Length * 14 + 5
                                                                                            g.DrawLine(pen1b, xx + t + 5, (25 + yy - 12), xx + t + mozi + 7 + mozi3kari, (25 + yy - 12))
                                                                                            t = t + mozi + 7 + 5 + mozi3kari - 5
                                                                                            tt = tt + mozi1.ToString.Length + 1
                                                                                        End If
                                                                                    End If
                                                                                End If
                                                                            Else
                                                                                ' Any other character is drawn in fonttype1 at the
                                                                                ' baseline. Its advance and unit count depend on
                                                                                ' whether it takes one byte or more in Shift_JIS.
                                                                                g.DrawString(Strings.Left(st, 1), fonttype1, Brushes.Black, xx + t, yy)
                                                                                ' A single-byte character advances 14px and counts 1
                                                                                ' unit. A multi-byte one, such as a kana, advances
                                                                                ' 28px and counts 2 units, except "°", which
                                                                                ' advances only 12px but still counts 2.
                                                                                If Strings.Left(st, 1).Length = LenB(Strings.Left(st, 1)) Then
                                                                                    t = t + 14
                                                                                    tt = tt + 1
                                                                                Else
                                                                                    If Strings.Left(st, 1) = "°" Then
                                                                                        t = t + 12
                                                                                    Else
                                                                                        t = t + 28
                                                                                    End If
                                                                                    tt = tt + 2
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
            End If
            ' A line wraps when tt reaches twice su, or when t passes 27px per full-width
            ' character. With su = 20, that is 40 half-width units or more than 540px. The check
            ' runs after each token, so a wide token can push past the limit before the wrap.
            If tt >= su * 2 Or t > 27 * su Then
                ' If the next character is a full stop or comma, it is drawn at the end of the
                ' current line instead of starting the new one. The current character is removed
                ' here and the punctuation at the end of the pass, and the appended space keeps
                ' the length in step.
                If Mid(st, 2, 1) = "。" Or Mid(st, 2, 1) = "，" Or Mid(st, 2, 1) = "," Or Mid(st, 2, 1) = "｡" Then
                    g.DrawString(Mid(st, 2, 1), fonttype1, Brushes.Black, xx + t, yy)
                    st = st + " "
                    st = st.Remove(0, 1)
                End If


                t3 = t
                tt = 0
                ' Moving to the next line resets the pen to xx, clears the unit count and moves
                ' the baseline down by the 40px pitch.
                yy = yy + T4
                t = 0
            End If
            ' Each pass removes exactly one character here. Tokens that handled several characters
            ' have already cut out their content and left their closing marker first in st.
            st = st.Remove(0, 1)
        Next
        g3.Dispose()
        img3.Dispose()
    End Sub
    ''' <summary>
    ''' Does the same markup rendering as gyou2, but onto the secondary surface (the form-level g3),
    ''' using a local img5/g5 scratch. It has no "Þ"/"Ý" flag handling, and its denominators handle
    ''' only letters and plain characters.
    ''' </summary>
    Sub gyou23(ByVal xx As Integer, yy As Integer, ByVal st As String, ByVal su As Integer)
        '印刷する文字列・開始行数・行数を指定してください
        Dim img5 As New Bitmap(50, 100)
        ' A separate name, g5, is needed here because bare g3 in this method means the form-level
        ' secondary surface, which is the drawing target.
        Dim g5 As Graphics = Graphics.FromImage(img5)
        Dim t, tt, i, DD, n As Integer
        Dim mozi1, mozi2 As String
        Dim mozi3 As Integer, mozi4 As Integer, mozi5 As Integer, mozi As Integer
        Dim mozi3kari As Integer, mozi4kari As Integer, a As String, d As String
        Dim T4 As Integer
        Dim t3 As Integer
        T4 = 40
        yy = 12 + yy
        t = 0
        tt = 0
        Dim kari As Integer
        Dim len1 As Integer = st.Length
        For j As Integer = 1 To len1
            ' Unlike gyou2, the letter test is a plain "a" to "z" range check on the first
            ' character. It uses the same fonttype3 drawing and the same 22/15px advance widths.
            If Strings.Left(st, 1) >= "a" And Strings.Left(st, 1) <= "z" Then
                g3.DrawString(Strings.Left(st, 1), fonttype3, Brushes.Black, xx + t, (yy - 6) + 2)
                If Strings.Left(st, 1) = "m" Or Strings.Left(st, 1) = "w" Then
                    t += 22
                Else
                    t += 15
                End If
                tt = tt + 1
            Else
                If Strings.Left(st, 1) = "~" Then
                    g3.DrawString("3", fonttype2, Brushes.Black, xx + t + 3, yy)
                    t = t + 12
                    tt = tt + 1
                Else
                    If Strings.Left(st, 1) = "¡" Then
                        g3.DrawString("4", fonttype2, Brushes.Black, xx + t + 3, yy)
                        t = t + 12
                        tt = tt + 1
                    Else
                        If Strings.Left(st, 1) = "Í" Then
                            g5.FillRectangle(Brushes.White, 0, 0, 50, 100)
                            g5.DrawString("(", fonttype1, Brushes.Black, -7, 0)
                            ' Brackets are stretched from the scratch to 50x200, as in gyou2. The
                            ' white scratch background is pasted onto the secondary surface.
                            g3.DrawImage(img5, xx + t + 5, yy - 12, 50, 200)
                            t = t + 11
                            tt = tt + 1
                        Else
                            If Strings.Left(st, 1) = "Ì" Then
                                g5.FillRectangle(Brushes.White, 0, 0, 50, 100)
                                g5.DrawString(")", fonttype1, Brushes.Black, -4, 0)
                                g3.DrawImage(img5, xx + t + 3, yy - 12, 50, 200)
                                t = t + 14 - 5 + 3
                                tt = tt + 1
                            Else
                                If Strings.Left(st, 1) = "Ú" Then
                                    g5.FillRectangle(Brushes.White, 0, 0, 50, 100)
                                    g5.DrawString("{", fonttype1, Brushes.Black, -7, 0)
                                    g3.DrawImage(img5, xx + t + 5, yy - 12, 50, 200)
                                    t = t + 11
                                    tt = tt + 1
                                Else
                                    If Strings.Left(st, 1) = "Ù" Then
                                        g5.FillRectangle(Brushes.White, 0, 0, 50, 100)
                                        g5.DrawString("}", fonttype1, Brushes.Black, -4, 0)
                                        g3.DrawImage(img5, xx + t + 3, yy - 12, 50, 200)
                                        t = t + 14 - 5 + 3
                                        tt = tt + 1
                                    Else
                                        ' The "&", "@" and "¢" tokens use the same stripping and
                                        ' padding logic as in gyou2, so the fixed loop count stays
                                        ' in step with st.
                                        If Strings.Left(st, 1) = "&" Then
                                            st = st.Remove(0, 1) + "   "
                                            i = st.IndexOf("&")
                                            a = Strings.Left(st, i)
                                            d = ""
                                            For l As Integer = 1 To a.Length + 2
                                                d = d + " "
                                            Next
                                            st = st.Remove(0, i) + d
                                            g3.DrawString("√", fonttype1, Brushes.Black, xx + t + 3, yy)
                                            g3.DrawString(a, fonttype1, Brushes.Black, xx + t + 3 + 19, yy)
                                            t = t + a.Length * 16 + 24
                                            tt = tt + a.Length + 1
                                            g3.DrawLine(pen1b, xx + t - a.Length * 16, yy + 1, xx + t, yy + 1)
                                        Else
                                            If Strings.Left(st, 1) = "@" Then
                                                st = st.Remove(0, 1) + "   "
                                                i = st.IndexOf("@")
                                                a = Strings.Left(st, i)
                                                d = ""
                                                For l As Integer = 1 To a.Length + 2
                                                    d = d + " "
                                                Next
                                                st = st.Remove(0, i) + d
                                                g3.DrawString(a, fonttype1, Brushes.Black, xx + t + 3, yy)
                                                t = t + a.Length * 16
                                                tt = tt + a.Length
                                            Else
                                                If Strings.Left(st, 1) = "¢" Then
                                                    st = st.Remove(0, 1) + "   "
                                                    i = st.IndexOf("¢")
                                                    a = Strings.Left(st, i)
                                                    d = ""
                                                    For l As Integer = 1 To a.Length + 2
                                                        d = d + " "
                                                    Next
                                                    st = st.Remove(0, i) + d
                                                    g3.DrawString(a, fonttype1, Brushes.Black, xx + t + 3, yy)
                                                    t = t + a.Length * 16
                                                    tt = tt + a.Length
                                                    g3.DrawArc(pen1b, xx + t - a.Length * 8 - 8, yy - 2, 24, 10, 185, 170)
                                                Else
                                                    If Strings.Left(st, 1) = "Æ" Then
                                                        g3.DrawString("+", fonttype1, Brushes.Black, xx + t + 3, yy - 2)
                                                        g3.DrawString("-", fonttype1, Brushes.Black, xx + t + 3, yy + 8)
                                                        t = t + 17
                                                        tt = tt + 1
                                                    Else
                                                        If Strings.Left(st, 1) = "^" Then
                                                            g3.DrawString("2", fonttype2, Brushes.Black, xx + t + 3, yy)
                                                            t = t + 12
                                                            tt = tt + 1
                                                        Else
                                                            If Strings.Left(st, 1) = "Ò" Then
                                                                g3.DrawString("2", fonttype2, Brushes.Black, xx + t + 3, yy - 12)
                                                                t = t + 12
                                                                tt = tt + 1
                                                            Else
                                                                If Strings.Left(st, 1) = "Ó" Then
                                                                    g3.DrawString("3", fonttype2, Brushes.Black, xx + t + 3, yy - 12)
                                                                    t = t + 12
                                                                    tt = tt + 1
                                                                Else
                                                                    ' Fraction parsing is the same as in gyou2: a "0"
                                                                    ' numerator or a "1" denominator collapses to inline
                                                                    ' text, and otherwise the shorter part is centred
                                                                    ' with DD = 7px per character of difference.
                                                                    If Strings.Left(st, 1) = "#" Then
                                                                        st = st.Remove(0, 1) + "  "
                                                                        i = st.IndexOf("/")
                                                                        mozi1 = Strings.Left(st, i)
                                                                        st = st.Remove(0, i + 1) + "                   　  "
                                                                        i = st.IndexOf("#")
                                                                        mozi2 = Strings.Left(st, i)
                                                                        st = st.Remove(0, i) + "                    　 "
                                                                        t = t + 2
                                                                        If mozi1 = "0" Then
                                                                            g3.DrawString("0", fonttype1, Brushes.Black, xx + t, yy)
                                                                            t = t + 15
                                                                            tt = tt + 1
                                                                        Else
                                                                            If mozi2 = "1" Then
                                                                                g3.DrawString(mozi1, fonttype1, Brushes.Black, xx + t, yy)
                                                                                t = t + mozi1.Length * 15
                                                                                tt = tt + mozi1.ToString.Length
                                                                            Else
                                                                                If mozi1.ToString.Length < mozi2.ToString.Length Then
                                                                                    DD = (mozi2.ToString.Length - mozi1.ToString.Length) * 7
                                                                                    mozi3 = xx + t + 5 '開始点3（√の開始x座標）
                                                                                    mozi3kari = 0
                                                                                    mozi4kari = 0

                                                                                    mozi4 = 0
                                                                                    kari = 0
                                                                                    mozi5 = 0
                                                                                    For n = 0 To mozi1.Length - 1
                                                                                        If mozi1.Substring(n, 1) = "√" Then
                                                                                            g3.DrawString("√", fonttype1, Brushes.Black, mozi3 + DD, yy - 12)
                                                                                            mozi4kari = mozi3 + 15 + 5 '開始点4（√の終了x座標）
                                                                                            mozi3 = mozi3 + 15 + 2
                                                                                            mozi3kari = 6
                                                                                            kari = 2
                                                                                        Else
                                                                                            If mozi1.Substring(n, 1) = "Æ" Then
                                                                                                g3.DrawString("+", fonttype1, Brushes.Black, mozi3 + DD, yy - 14)
                                                                                                g3.DrawString("-", fonttype1, Brushes.Black, mozi3 + DD, yy - 4)
                                                                                                mozi3 = mozi3 + 14
                                                                                            Else
                                                                                                If mozi1.Substring(n, 1) = "^" Then
                                                                                                    g3.DrawString("2", fonttype2, Brushes.Black, mozi3 + DD + 4, yy - 12)
                                                                                                    mozi3 = mozi3 + 10
                                                                                                Else
                                                                                                    If mozi1.Substring(n, 1) >= "a" And mozi1.Substring(n, 1) <= "z" Then
                                                                                                        g3.DrawString(mozi1.Substring(n, 1), fonttype3, Brushes.Black, mozi3 + DD, yy - 12 - 5 + 2)
                                                                                                    Else
                                                                                                        g3.DrawString(mozi1.Substring(n, 1), fonttype1, Brushes.Black, mozi3 + DD, yy - 12)
                                                                                                    End If
                                                                                                    mozi3 = mozi3 + 14
                                                                                                End If
                                                                                            End If
                                                                                        End If
                                                                                        If mozi3kari = 6 Then
                                                                                            If mozi1.Substring(n, 1) = "+" Or mozi1.Substring(n, 1) = "-" Then
                                                                                                mozi5 = mozi3 + 5 - 14
                                                                                            End If
                                                                                        End If
                                                                                    Next
                                                                                    If mozi1.IndexOf("√") >= 0 Then
                                                                                        ' Here the overbar starts at mozi4kari-3+DD, which
                                                                                        ' is 17px past the √, matching gyou2's su1. It ends
                                                                                        ' at the first sign after the root or after the
                                                                                        ' remaining characters counted from the √.
                                                                                        g3.DrawLine(pen1b, mozi4kari - 3 + DD, yy - 11, If(mozi5 > 0, mozi5 + DD, mozi4kari - 3 + DD + 15 * (mozi1.Length - mozi1.IndexOf("√")) - 7), yy - 11)
                                                                                    End If

                                                                                    ' Denominator characters here are either letters in
                                                                                    ' fonttype3 or plain fonttype1 glyphs at a 15px
                                                                                    ' pitch. No root markers or superscripts are
                                                                                    ' handled.
                                                                                    For m As Integer = 0 To mozi2.Length - 1
                                                                                        If mozi2.Substring(m, 1) >= "a" And mozi2.Substring(m, 1) <= "z" Then
                                                                                            g3.DrawString(mozi2.Substring(m, 1), fonttype3, Brushes.Black, (xx + t + 5 + 15 * m), (23 + yy - 12 - 5 + 2))
                                                                                        Else
                                                                                            g3.DrawString(mozi2.Substring(m, 1), fonttype1, Brushes.Black, xx + t + 5 + 15 * m, 23 + yy - 12)
                                                                                        End If
                                                                                    Next
                                                                                    mozi = mozi2.ToString.Length * 13 + 5
                                                                                    g3.DrawLine(pen1b, xx + t + 5, 25 + yy - 12, xx + t + mozi + 13, (25 + yy - 12))
                                                                                    t = t + mozi + 7 + 5
                                                                                    tt = tt + mozi2.ToString.Length + 1
                                                                                Else
                                                                                    DD = (mozi1.ToString.Length - mozi2.ToString.Length) * 7
                                                                                    mozi3 = xx + t + 5 '開始点3（√の開始x座標）
                                                                                    mozi3kari = 0
                                                                                    mozi4kari = 0
                                                                                    mozi4 = 0
                                                                                    kari = 0
                                                                                    mozi5 = 0
                                                                                    For n = 0 To mozi1.Length - 1
                                                                                        If mozi1.Substring(n, 1) = "√" Then
                                                                                            g3.DrawString("√", fonttype1, Brushes.Black, mozi3, yy - 12)
                                                                                            mozi4kari = mozi3 + 15 + 5 '開始点4（√の終了x座標）
                                                                                            mozi3 = mozi3 + 15 + 2
                                                                                            mozi3kari = 6
                                                                                            kari = 2
                                                                                        Else
                                                                                            If mozi1.Substring(n, 1) = "Æ" Then
                                                                                                g3.DrawString("+", fonttype1, Brushes.Black, mozi3, yy - 14)
                                                                                                g3.DrawString("-", fonttype1, Brushes.Black, mozi3, yy - 4)
                                                                                                mozi3 = mozi3 + 14
                                                                                            Else
                                                                                                If mozi1.Substring(n, 1) = "^" Then
                                                                                                    g3.DrawString("2", fonttype2, Brushes.Black, mozi3 + 4, yy - 12)
                                                                                                    mozi3 = mozi3 + 10
                                                                                                Else
                                                                                                    If mozi1.Substring(n, 1) >= "a" And mozi1.Substring(n, 1) <= "z" Then
                                                                                                        g3.DrawString(mozi1.Substring(n, 1), fonttype3, Brushes.Black, mozi3, yy - 12 - 5 + 2)
                                                                                                    Else
                                                                                                        g3.DrawString(mozi1.Substring(n, 1), fonttype1, Brushes.Black, mozi3, yy - 12)
                                                                                                    End If
                                                                                                    mozi3 = mozi3 + 14
                                                                                                End If
                                                                                            End If
                                                                                        End If

                                                                                        If mozi3kari = 6 Then
                                                                                            If mozi1.Substring(n, 1) = "+" Or mozi1.Substring(n, 1) = "-" Then
                                                                                                mozi5 = mozi3 + 5 - 14
                                                                                            End If
                                                                                        End If
                                                                                    Next

                                                                                    ' In the longer-numerator case, the overbar end rule
                                                                                    ' is the same as in gyou2: it stops at mozi5 when a
                                                                                    ' sign came after the root, and otherwise 5px past
                                                                                    ' the numerator.
                                                                                    If mozi3kari = 6 Then
                                                                                        mozi4 = mozi3 + 5
                                                                                        If mozi4 > mozi5 And mozi5 > 0 Then
                                                                                            g3.DrawLine(pen1b, mozi4kari, yy - 11, mozi5, yy - 11)
                                                                                        Else
                                                                                            g3.DrawLine(pen1b, mozi4kari, yy - 11, mozi4, yy - 11)
                                                                                        End If
                                                                                    End If
                                                                                    For m As Integer = 0 To mozi2.Length - 1
                                                                                        If mozi2.Substring(m, 1) >= "a" And mozi2.Substring(m, 1) <= "z" Then
                                                                                            g3.DrawString(mozi2.Substring(m, 1), fonttype3, Brushes.Black, xx + t + 5 + DD + kari + 15 * m, (23 + yy - 12 - 5 + 2))
                                                                                        Else
                                                                                            g3.DrawString(mozi2.Substring(m, 1), fonttype1, Brushes.Black, xx + t + 5 + DD + kari + 15 * m, 23 + yy - 12)
                                                                                        End If
                                                                                    Next
                                                                                    mozi = mozi1.ToString.Length * 14 + 5
                                                                                    g3.DrawLine(pen1b, xx + t + 5, 25 + yy - 12, xx + t + mozi + 7 + mozi3kari, 25 + yy - 12)
                                                                                    t = t + mozi + 7 + 5 + mozi3kari - 5
                                                                                    tt = tt + mozi1.ToString.Length + 1
                                                                                End If
                                                                            End If
                                                                        End If
                                                                    Else
                                                                        ' The default branch uses the same Shift_JIS width
                                                                        ' rule: 14px for one byte, 28px for more, and 12px
                                                                        ' for "°".
                                                                        g3.DrawString(Strings.Left(st, 1), fonttype1, Brushes.Black, xx + t, yy)
                                                                        If Strings.Left(st, 1).Length = LenB(Strings.Left(st, 1)) Then
                                                                            t = t + 14
                                                                            tt = tt + 1
                                                                        Else
                                                                            If Strings.Left(st, 1) = "°" Then
                                                                                t = t + 12
                                                                            Else
                                                                                t = t + 28
                                                                            End If
                                                                            tt = tt + 2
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
            ' The wrap rule matches gyou2: wrap at 2*su half-width units or past 27*su pixels,
            ' keeping a trailing full stop or comma on the line it ends.
            If tt >= su * 2 Or t > 27 * su Then
                If Mid(st, 2, 1) = "。" Or Mid(st, 2, 1) = "，" Or Mid(st, 2, 1) = "," Or Mid(st, 2, 1) = "｡" Then
                    g3.DrawString(Mid(st, 2, 1), fonttype1, Brushes.Black, xx + t, yy)
                    st = st + " "
                    st = st.Remove(0, 1)
                End If
                t3 = t
                tt = 0
                yy = yy + T4
                t = 0
            End If
            st = st.Remove(0, 1)
        Next
        ' Only the local scratch is disposed. The secondary surface g3 belongs to the form and
        ' stays usable.
        g5.Dispose()
        img5.Dispose()
    End Sub

    ''' <summary>
    ''' Asks before copying. Passing True to SetDataObject keeps the image on the clipboard after
    ''' the application exits.
    ''' </summary>
    Private Sub PictureBox1_MouseClick(sender As Object, e As MouseEventArgs) Handles PictureBox1.MouseClick
        Dim result As DialogResult = MessageBox.Show("クリックボードにコピーしますか？",
                   "",
                   MessageBoxButtons.YesNo,
                   MessageBoxIcon.Information)
        '何が選択されたか調べる
        If result = DialogResult.Yes Then
            With PictureBox1
                If Not .Image Is Nothing Then
                    'クリップボードに画像をコピー
                    Clipboard.SetDataObject(.Image, True)
                End If
            End With
            ' The confirmation is shown whenever Yes was chosen, even when the picture box had no
            ' image and nothing was copied.
            MessageBox.Show("クリックボードにコピーしました。")
        End If
    End Sub
    Sub Zukei1(ByVal x1 As Integer, ByVal x2 As Integer)
        pg.FillRectangle(Brushes.White, 0, 0, 600, 600)
        For i As Integer = 0 To x2 - 1
            pg.DrawLine(pen2b, 100, 200 + 50 * i, 100 + 70 * (x1 - 1), 200 + 50 * i)
        Next
        For i As Integer = 0 To x1 - 1
            pg.DrawLine(pen2b, 100 + 70 * i, 200, 100 + 70 * i, 200 + 50 * (x2 - 1))
        Next
        ' Example with x1 = 4 and x2 = 3: horizontal lines at y 200, 250 and 300 spanning x 100 to
        ' 310, and vertical lines at x 100, 170, 240 and 310. "出発" goes at (40,300) and "終点" at
        ' (310,180).
        pg.DrawString("出発", fnt, Brushes.Black, 40, 200 + 50 * (x2 - 1))
        pg.DrawString("終点", fnt, Brushes.Black, 100 + 70 * (x1 - 1), 180)
    End Sub
    ''' <summary>
    ''' Draws x1 steps going down and to the left on the cleared figure scratch. Each step is a 20px
    ''' riser followed by a 40px tread, below a 40px top ledge from x 500 to 540 at y 200.
    ''' </summary>
    Sub Zukei2(ByVal x1 As Integer)
        pg.FillRectangle(Brushes.White, 0, 0, 600, 600)
        pg.DrawLine(pen2b, 500, 200, 540, 200)
        For i As Integer = 0 To x1 - 1
            pg.DrawLine(pen2b, 500 - 40 * i, 200 + i * 20, 500 - 40 * i, 220 + i * 20)
            pg.DrawLine(pen2b, 500 - 40 * i, 220 + i * 20, 500 - 40 * (i + 1), 220 + i * 20)
        Next
        ' The floor segment and the "床" label go at the level of the last tread. With x1 = 3, that
        ' is y = 260, with the line from x 370 to 380 and the label at (370,260).
        pg.DrawLine(pen2b, 500 - 40 * (x1 - 1) - 50, 220 + (x1 - 1) * 20, 500 - 40 * x1, 220 + (x1 - 1) * 20)
        pg.DrawString("床", fnt, Brushes.Black, 500 - 40 * (x1 - 1) - 50, 220 + (x1 - 1) * 20)
    End Sub


    ''' <summary>
    ''' Chooses the font set, copies the problem data from Form35, then draws each of the six slots
    ''' onto a white page. Finally it adds the column divider and shows the page in PictureBox1.
    ''' </summary>
    Private Sub Form36_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' The fonttype fields must be set before any gyou2 call below, because DrawString rejects
        ' a Nothing font.
        If Form31.RadioButton1.Checked = True Then
            fonttype1 = fntb
            fonttype2 = fnttb
            fonttype3 = fntccb
        Else
            fonttype1 = fnt
            fonttype2 = fntt
            fonttype3 = fntcc
        End If
        Dim xk, yk As Integer
        ' Only indices 1 to 100 are copied, so index 0 and mondai beyond 100 keep whatever they
        ' held before.
        For k As Integer = 1 To 100
            moniti(k) = Form35.moniti(k)
            monkotas(k) = Form35.monkotas(k)
            za(k) = Form35.za(k)
        Next
        For k As Integer = 1 To 100
            mondai(k) = Form35.mondai(k)
        Next
        ' The page is cleared to white first, so loading again does not leave drawing from an
        ' earlier run.
        g.FillRectangle(Brushes.White, 0, 0, img.Width, img.Height)
        ' The panel offsets are used the other way round from their names: yk is the horizontal
        ' offset (0 or 653) and xk the vertical one (0, 645 or 1290). Slots 1 to 3 stack down the
        ' left column and slots 4 to 6 down the right column.
        For i As Integer = 1 To 6
            Select Case i
                Case 1
                    yk = 0
                    xk = 0
                Case 2
                    yk = 0
                    xk = 0 + 645
                Case 3
                    yk = 0
                    xk = 0 + 1290
                Case 4
                    yk = 0 + 653
                    xk = 0
                Case 5
                    yk = 0 + 653
                    xk = 0 + 645
                Case 6
                    yk = 0 + 653
                    xk = 0 + 1290
            End Select
            ' The slot's layout code decides what is drawn. Codes 1 and 2 draw the main text and
            ' three labelled sub-questions, 3 draws the text alone, and 4 and 5 draw a figure
            ' first and then the text.
            Select Case za(i)
                Case 1 To 2
                    ' StrConv with Wide turns the slot number into its full-width digit, so slot 1
                    ' is labelled "１.". The label sits 13px below the text's stored position,
                    ' close to the first baseline.
                    g.DrawString(StrConv(i.ToString, VbStrConv.Wide, 0) + ".", fnt, Brushes.Black, 0 + yk, moniti(i) + 13 + xk)
                    g.DrawString("(1)", fnt, Brushes.Black, 20 + yk, moniti(10 + i) + 13 + xk)
                    g.DrawString("(2)", fnt, Brushes.Black, 20 + yk, moniti(20 + i) + 13 + xk)
                    g.DrawString("(3)", fnt, Brushes.Black, 20 + yk, moniti(30 + i) + 13 + xk)
                    ' The main text wraps at 20 full-width characters, starting 20px into the
                    ' panel. Sub-questions start at 50px and wrap at 18, under their "(1)" to
                    ' "(3)" labels at 20px.
                    gyou2(20 + yk, moniti(i) + xk, mondai(i), 20)
                    gyou2(50 + yk, moniti(10 + i) + xk, mondai(10 + i), 18)
                    gyou2(50 + yk, moniti(20 + i) + xk, mondai(20 + i), 18)
                    gyou2(50 + yk, moniti(30 + i) + xk, mondai(30 + i), 18)
                Case 3
                    g.DrawString(StrConv(i.ToString, VbStrConv.Wide, 0) + ".", fnt, Brushes.Black, 0 + yk, moniti(i) + 13 + xk)
                    gyou2(20 + yk, moniti(i) + xk, mondai(i), 20)
                Case 4
                    ' The grid size comes from monkotas entries i+10 and i+20. Both must parse as
                    ' integers or Integer.Parse throws and the load stops.
                    Zukei1(Integer.Parse(monkotas(i + 10)), Integer.Parse(monkotas(i + 20)))
                    ' The 600x600 figure is pasted at the panel's top-left before the text is
                    ' drawn, so the text is drawn on top of the figure's white background.
                    g.DrawImage(pic, yk, xk)
                    g.DrawString(StrConv(i.ToString, VbStrConv.Wide, 0) + ".", fnt, Brushes.Black, 0 + yk, moniti(i) + 13 + xk)
                    gyou2(20 + yk, moniti(i) + xk, mondai(i), 20)
                Case 5
                    Zukei2(Integer.Parse(monkotas(i + 10)))
                    g.DrawImage(pic, yk, xk)
                    g.DrawString(StrConv(i.ToString, VbStrConv.Wide, 0) + ".", fnt, Brushes.Black, 0 + yk, moniti(i) + 13 + xk)
                    gyou2(20 + yk, moniti(i) + xk, mondai(i), 20)
            End Select
        Next
        ' The vertical divider at x = 650 runs between the left and right columns, from y 50 to
        ' 1910.
        g.DrawLine(pen1b, 650, 50, 650, 1910)
        ' The picture box shows the img bitmap itself, so anything drawn on g later also changes
        ' what is displayed, printed and copied.
        PictureBox1.Image = img
    End Sub

End Class
