''' <summary>
''' Builds a printable worksheet page from the arrays held by Form41 and shows a reduced preview of
''' it. On load it picks a regular or bold font set and copies Form41's positions and texts. It then
''' fills numbered cells in a grid of three rows and two columns on the 1300×1935 bitmap img,
''' sending every string through gyou2. gyou2 reads single-character markers for fractions, root
''' signs, stretched brackets, small digits and grouped text, and wraps lines by width. One layout
''' first copies a staircase figure from Zukei2 into each cell. The finished img is shrunk onto
''' canvas for PictureBox1; clicking the preview copies it to the clipboard, and Button1 prints img
''' at full size.
''' </summary>
Public Class Form43
    Dim memoryImage As Bitmap
    ''' <summary>
    ''' Preview bitmap shown in PictureBox1 and copied to the clipboard. 610×908 is img's 1300×1935
    ''' scaled by about 0.469 on both axes, so the preview keeps the page's aspect ratio.
    ''' </summary>
    Public canvas As New Bitmap(610, 908)
    ''' <summary>
    ''' Drawn on only once, at the end of Form43_Load, when the finished img is scaled onto canvas.
    ''' </summary>
    Public gc As Graphics = Graphics.FromImage(canvas)

    ''' <summary>
    ''' The full-size page. gyou2 and gkakko draw straight onto it through g, Form43_Load copies the
    ''' staircase figures onto it, and pd_PrintPage prints it. It is filled white at the start of
    ''' Form43_Load, before any cell is drawn.
    ''' </summary>
    Dim img As New Bitmap(1300, 1935)
    Dim g As Graphics = Graphics.FromImage(img)
    Dim img2 As New Bitmap(600, 600)
    Dim g2 As Graphics = Graphics.FromImage(img2)
    ''' <summary>
    ''' Target of gyou23 and kakko. Form43_Load never copies it onto img, so nothing drawn here
    ''' reaches the preview or the printout through the code in this class.
    ''' </summary>
    Dim img3 As New Bitmap(300, 600)
    Dim g3 As Graphics = Graphics.FromImage(img3)

    Dim img4 As New Bitmap(600, 600)
    Dim g4 As Graphics = Graphics.FromImage(img4)
    ''' <summary>
    ''' Scratch bitmap for the figures drawn by Zukei1 and Zukei2. Each of them fills it white
    ''' first, so every call replaces the previous figure instead of adding to it.
    ''' </summary>
    Dim pic As New Bitmap(600, 600)
    Dim pg As Graphics = Graphics.FromImage(pic)

    ''' <summary>
    ''' Fixed fonts. Form43_Load copies one of two triples from these into fonttype1, fonttype2 and
    ''' fonttype3, which are the fonts gyou2 and gyou23 actually use for body text, small digits and
    ''' lowercase letters.
    ''' </summary>
    Dim fntcm As New Font("Times New Roman", 23)
    Dim fnts As New Font("ＭＳ Ｐ明朝", 16)
    Dim fnt As New Font("ＭＳ 明朝", 20)
    Dim fntn As New Font("ＭＳ 明朝", 20, FontStyle.Italic)
    Dim fnti As New Font("ＭＳ 明朝", 20, FontStyle.Italic)

    Dim fntc As New Font("Times New Roman", 26)
    Dim fntcc As New Font("Times New Roman", 22, FontStyle.Italic)
    Dim fntccb As New Font("Times New Roman", 22, FontStyle.Bold Or FontStyle.Italic)
    Dim fntg As New Font("ＭＳ 明朝", 16)
    Dim fntgi As New Font("ＭＳ 明朝", 16, FontStyle.Italic)
    Dim fntge As New Font("Times New Roman", 16, FontStyle.Italic)
    Dim fntb As New Font("ＭＳ 明朝", 20, FontStyle.Bold)
    Dim fnttb As New Font("ＭＳ Ｐゴシック", 12, FontStyle.Bold)
    Dim fnt1 As New Font("ＭＳ Ｐゴシック", 20)

    Dim fntt As New Font("ＭＳ Ｐゴシック", 12)
    Dim fnte As New Font("Times New Roman", 32, FontStyle.Italic)
    ''' <summary>
    ''' pen1b draws every overbar, fraction bar, arc and the column divider; pen2b draws the lines
    ''' of the Zukei figures.
    ''' </summary>
    Dim pen1b As New Pen(Color.Black, 1)
    Dim pen2b As New Pen(Color.Black, 2)
    Dim pen3b As New Pen(Color.Black, 3)
    Dim pen4b As New Pen(Color.Black, 4)
    Dim hpen As New Pen(Color.Black, 1)
    Dim npen As New Pen(Color.Black, 1)
    Dim pen1r As New Pen(Color.Red, 1)
    Dim rnd As New Random()
    ''' <summary>
    ''' Vertical offsets inside a cell, copied from Form41 for indices 1 to 100. The layouts in
    ''' Form43_Load read entries 1 to 7: 1 for the heading text, 2 to 4 for the three sub-items and
    ''' 5 to 7 for the texts drawn under them.
    ''' </summary>
    Public moniti(100) As Integer
    ''' <summary>
    ''' Second set of texts copied from Form41. Layouts 1 to 8 draw them under the matching mondai
    ''' entries, and in layout 7 entries 11 to 16 are also parsed as step counts.
    ''' </summary>
    Public monkotas(100) As String
    ''' <summary>
    ''' Declared with indices 0 to 121, but Form43_Load fills only 1 to 100. Any other entry stays
    ''' Nothing.
    ''' </summary>
    Public mondai(121) As String
    ''' <summary>
    ''' Copied from Form41 in Form43_Load and used only there, to choose which layout is drawn.
    ''' </summary>
    Public monnum As Integer
    ''' <summary>
    ''' The three fonts gyou2 and gyou23 draw with. They stay Nothing until Form43_Load sets them,
    ''' so those methods must not be called before the load has run.
    ''' </summary>
    Dim fonttype1 As Font
    Dim fonttype2 As Font
    Dim fonttype3 As Font
    Public za(100) As String



    ''' <summary>
    ''' Counts the bytes the string takes in Shift_JIS. gyou2 and gyou23 compare this with the
    ''' string's length to tell single-byte characters (equal, for example "a" gives 1) from
    ''' double-byte ones (for example a kanji gives 2 for one character).
    ''' </summary>
    Public Shared Function LenB(ByVal stTarget As String) As Integer
        Return System.Text.Encoding.GetEncoding("Shift_JIS").GetByteCount(stTarget)
    End Function
    ''' <summary>
    ''' Returns the last iLength characters, or the whole string when iLength is larger than its
    ''' length. For example, ("abcd", 2) gives "cd" and ("ab", 5) gives "ab". A negative length
    ''' makes Substring throw.
    ''' </summary>
    Public Shared Function sRight(ByVal stTarget As String, ByVal iLength As Integer) As String
        If iLength > stTarget.Length Then
            Return stTarget
        End If
        Return stTarget.Substring(stTarget.Length - iLength)
    End Function
    ''' <summary>
    ''' Returns the first iLength characters, or the whole string when iLength is larger than its
    ''' length. For example, ("abcd", 2) gives "ab". A negative length makes Substring throw.
    ''' </summary>
    Public Shared Function sLeft(ByVal stTarget As String, ByVal iLength As Integer) As String
        If iLength > stTarget.Length Then
            Return stTarget
        End If
        Return stTarget.Substring(0, iLength)
    End Function

    ''' <summary>
    ''' Prints the full-size img, not the reduced canvas, so the printout keeps the page's full
    ''' resolution.
    ''' </summary>
    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        '印刷ドキュメントを取得
        Dim pd As New System.Drawing.Printing.PrintDocument()
        'PrintPageイベントハンドラを追加
        AddHandler pd.PrintPage, AddressOf pd_PrintPage
        '印刷ダイアログ
        Dim pdialog As New System.Windows.Forms.PrintDialog()
        ' Both dialogs share pd, so the printer picked in the first dialog and the margins set in
        ' the second apply to the same job.
        pdialog.Document = pd

        'Printerの設定する場合
        Dim psdialog As New System.Windows.Forms.PageSetupDialog()
        ' Setting Document makes PageSettings refer to the document's default page settings. The
        ' margins set below therefore become the defaults the user sees, and they are in
        ' hundredths of an inch, so 150 means 1.5 inches.
        psdialog.Document = pd
        '余白を150に設定する
        psdialog.PageSettings.Margins.Top = 150
        psdialog.PageSettings.Margins.Bottom = 150
        psdialog.PageSettings.Margins.Right = 150
        psdialog.PageSettings.Margins.Left = 150

        'OKボタンがクリックされたとき[印刷]をクリックする
        If pdialog.ShowDialog() = DialogResult.OK Then
            If psdialog.ShowDialog() = DialogResult.OK Then
                pd.Print()
            End If
        End If

    End Sub

    ''' <summary>
    ''' Stretches img to fill e.MarginBounds exactly, so the printed aspect ratio follows the page's
    ''' margin rectangle, not the 1300×1935 ratio of img. Setting HasMorePages to False ends the job
    ''' after this one page.
    ''' </summary>
    Private Sub pd_PrintPage(ByVal sender As Object, ByVal e As System.Drawing.Printing.PrintPageEventArgs)
        Dim grec As Rectangle = e.MarginBounds
        '画像を印刷する([grec]は印刷する範囲）
        e.Graphics.DrawImage(img, grec)
        '印刷ページ終了
        e.HasMorePages = False
    End Sub
    ''' <summary>
    ''' Draws a "{" rendered in fntc onto g3, stretched to bai pixels high. The glyph is drawn on a
    ''' white 30×60 scratch bitmap, which is then scaled into a 30-wide box at (xx-10, yy-13). For
    ''' example, bai = 120 doubles the glyph's height. The white background covers everything under
    ''' that box.
    ''' </summary>
    Sub kakko(xx As Integer, yy As Integer, bai As Integer)
        Dim img5 As New Bitmap(30, 60)
        Dim g5 As Graphics = Graphics.FromImage(img5)
        g5.FillRectangle(Brushes.White, 0, 0, 30, 60)
        g5.DrawString("{", fntc, Brushes.Black, 0, 0)
        ' Only the height is scaled; the width stays 30. The offsets of -10 and -13 place the
        ' brace's top left a little up and left of (xx, yy).
        g3.DrawImage(img5, xx - 10, yy - 13, 30, bai)
        g5.Dispose()
        img5.Dispose()

    End Sub

    ''' <summary>
    ''' Same as kakko, but draws the stretched brace on the page bitmap img through g.
    ''' </summary>
    Sub gkakko(xx As Integer, yy As Integer, bai As Integer)
        Dim img5 As New Bitmap(30, 60)
        Dim g5 As Graphics = Graphics.FromImage(img5)
        g5.FillRectangle(Brushes.White, 0, 0, 30, 60)
        g5.DrawString("{", fntc, Brushes.Black, 0, 0)
        g.DrawImage(img5, xx - 10, yy - 13, 30, bai)
        g5.Dispose()
        img5.Dispose()

    End Sub
    ''' <summary>
    ''' Draws st on the page from (xx, yy+12), one character per loop turn, reading marker
    ''' characters as layout commands. hh1 is the pixel offset from xx and hh2 counts width units, 1
    ''' for each narrow character and 2 for each wide one. A line wraps to 40 px lower once hh2
    ''' reaches 2*su or hh1 exceeds 27*su. For su = 18 that is 36 units or 486 px; eighteen wide
    ''' characters give 36 units, so the line breaks after the 18th.
    ''' </summary>
    Sub gyou2(xx As Integer, yy As Integer, st As String, su As Integer)
        Dim img5 As New Bitmap(50, 100)
        Dim g5 As Graphics = Graphics.FromImage(img5)
        ' Chooses the vertical position of fraction denominators: yy+11 when False and yy+15 when
        ' True. The "Þ" marker, "ß" and "á" set it to True, and only "Ý" clears it, so it stays
        ' set for the rest of the call.
        Dim saku As Boolean = False

        ' Line height: each wrap moves yy down by this many pixels.
        Dim hh5 As Integer = 40
        ' Every y position below is relative to this shifted yy. The cell labels in Form43_Load
        ' are drawn at moniti(k)+13 so that they line up with text drawn here.
        yy = 12 + yy
        Dim hh1 As Integer = 0
        Dim hh2 As Integer = 0
        Dim hh7 As Integer = 0, hh8 As Integer = 0
        Dim gt762 As Integer = 0, gt763 As Integer = 0
        ' The loop count is fixed at the original length. Group markers consume several characters
        ' in one turn and pad st with spaces, so st never runs out before the last turn. The
        ' leftover turns draw the invisible padding and still advance hh1 and hh2.
        Dim hh9 As Integer = st.Length()
        For hh3 As Integer = 1 To hh9

            ' "Þ" and "Ý" draw nothing and do not advance, but they still pass through the wrap
            ' test below and are consumed like any other character.
            If Strings.Left(st, 1) = "Þ" Then
                saku = True
            Else
                If Strings.Left(st, 1) = "Ý" Then
                    saku = False
                Else
                    ' Characters that pass this range test are drawn in fonttype3, 4 px above the
                    ' line's top, with their own advance widths.
                    If Strings.Left(st, 1) >= "a" And Strings.Left(st, hh3) < "{" Then
                        g.DrawString(Strings.Left(st, 1), fonttype3, Brushes.Black, xx + hh1, (yy - 6) + 2)
                        ' "m" and "w" get 22 px and other letters 15 px. Each still counts as one
                        ' width unit.
                        If Strings.Left(st, 1) = "m" Or Strings.Left(st, 1) = "w" Then
                            hh1 += 22
                        Else
                            hh1 += 15
                        End If
                        hh2 += 1
                    Else
                        ' "~" draws a small "3" in fonttype2 at the line's top, like "^" does with
                        ' "2", and advances 12 px.
                        If Strings.Left(st, 1) = "~" Then
                            g.DrawString("3", fonttype2, Brushes.Black, xx + hh1 + 3, yy)
                            hh1 += 12
                            hh2 += 1
                        Else
                            ' The bracket markers draw a glyph on a cleared white 50×100 scratch
                            ' bitmap and stretch it to 50×200, doubling its height to span
                            ' two-line content such as fractions. The opaque white box covers
                            ' 50×200 px of the page from yy-12 downwards, including anything drawn
                            ' there earlier.
                            If Strings.Left(st, 1) = "Í" Then
                                g5.FillRectangle(Brushes.White, 0, 0, 50, 100)
                                g5.DrawString("(", fonttype1, Brushes.Black, -7, 0)
                                ' Opening glyphs are drawn 7 px further left in the scratch bitmap
                                ' and placed at +5, while closing glyphs are drawn at -4 and
                                ' placed at +3. This puts the visible stroke of each close to the
                                ' text beside it.
                                g.DrawImage(img5, xx + hh1 + 5, yy - 12, 50, 200)
                                hh1 += 11
                                hh2 += 1
                            Else
                                ' Closing parenthesis marker. It advances 12 px, written as 14 - 5
                                ' + 3, against 11 px for the opening one.
                                If Strings.Left(st, 1) = "Ì" Then
                                    g5.FillRectangle(Brushes.White, 0, 0, 50, 100)
                                    g5.DrawString(")", fonttype1, Brushes.Black, -4, 0)
                                    g.DrawImage(img5, xx + hh1 + 3, yy - 12, 50, 200)
                                    hh1 += 14 - 5 + 3
                                    hh2 += 1
                                Else
                                    ' Opening brace marker, drawn and advanced in the same way as
                                    ' the opening parenthesis marker "Í".
                                    If Strings.Left(st, 1) = "Ú" Then
                                        g5.FillRectangle(Brushes.White, 0, 0, 50, 100)
                                        g5.DrawString("{", fonttype1, Brushes.Black, -7, 0)
                                        g.DrawImage(img5, xx + hh1 + 5, yy - 12, 50, 200)

                                        hh1 += 11
                                        hh2 += 1
                                    Else
                                        ' Closing brace marker, handled like the closing
                                        ' parenthesis marker "Ì".
                                        If Strings.Left(st, 1) = "Ù" Then
                                            g5.FillRectangle(Brushes.White, 0, 0, 50, 100)
                                            g5.DrawString("}", fonttype1, Brushes.Black, -4, 0)
                                            g.DrawImage(img5, xx + hh1 + 3, yy - 12, 50, 200)

                                            hh1 += 14 - 5 + 3
                                            hh2 += 1
                                        Else
                                            ' "&text&" draws a root sign, then the text 19 px to
                                            ' its right, then an overline above the text. For
                                            ' "&x+1&=0", junbi is "x+1", hh1 grows by 3*16+24 =
                                            ' 72, hh2 by 4, and st becomes "&=0" plus 8 spaces.
                                            ' The closing "&" is removed at the end of this loop
                                            ' turn.
                                            If Strings.Left(st, 1) = "&" Then
                                                ' Dropping the opening marker and appending three
                                                ' spaces keeps st long enough for the remaining loop
                                                ' turns.
                                                st = st.Remove(0, 1) & "   "
                                                ' Without a closing "&", IndexOf returns -1 and
                                                ' Strings.Left throws on the negative length.
                                                Dim aa As Integer = st.IndexOf("&")
                                                Dim junbi As String = Strings.Left(st, aa)
                                                Dim pt As String = ""
                                                For i As Integer = 1 To junbi.Length + 2
                                                    pt &= " "
                                                Next
                                                ' Leaves the closing marker at the front of st, so
                                                ' the wrap test reads the character after the group
                                                ' and the final Remove drops the marker. The padding
                                                ' of junbi.Length+2 spaces makes up for the
                                                ' characters consumed without a loop turn.
                                                st = st.Remove(0, aa) & pt
                                                g.DrawString("√", fonttype1, Brushes.Black, xx + hh1 + 3, yy)
                                                g.DrawString(junbi, fonttype1, Brushes.Black, xx + hh1 + 3 + 19, yy)
                                                hh1 += junbi.Length * 16 + 24
                                                hh2 += junbi.Length + 1
                                                ' The overline spans the last junbi.Length*16 px of
                                                ' the advance, starting about 2 px after where the
                                                ' text began, at the top edge of the text (yy+1).
                                                g.DrawLine(pen1b, xx + hh1 - junbi.Length * 16, yy + 1, xx + hh1, yy + 1)

                                            Else
                                                ' "@text@" draws the whole group as one string in
                                                ' fonttype1 at 16 px per character. Letters inside
                                                ' it therefore skip the fonttype3 branch, and
                                                ' markers inside it are drawn as plain characters.
                                                If Strings.Left(st, 1) = "@" Then
                                                    st = st.Remove(0, 1) & "   "
                                                    Dim aa As Integer = st.IndexOf("@")
                                                    Dim junbi As String = Strings.Left(st, aa)
                                                    Dim pt As String = ""
                                                    For i As Integer = 1 To junbi.Length + 2
                                                        pt &= " "
                                                    Next
                                                    st = st.Remove(0, aa) & pt
                                                    g.DrawString(junbi, fonttype1, Brushes.Black, xx + hh1 + 3, yy)
                                                    hh1 += junbi.Length * 16
                                                    hh2 += junbi.Length
                                                Else
                                                    ' "¢text¢" draws the group like "@" and then adds an
                                                    ' arc above it. For a two-character group, the arc's
                                                    ' 24-px box starts 5 px after the text's start and
                                                    ' ends where the group's advance ends.
                                                    If Strings.Left(st, 1) = "¢" Then
                                                        st = st.Remove(0, 1) & "   "
                                                        Dim aa As Integer = st.IndexOf("¢")
                                                        Dim junbi As String = Strings.Left(st, aa)
                                                        Dim pt As String = ""
                                                        For i As Integer = 1 To junbi.Length + 2
                                                            pt &= " "
                                                        Next
                                                        st = st.Remove(0, aa) & pt
                                                        g.DrawString(junbi, fonttype1, Brushes.Black, xx + hh1 + 3, yy)
                                                        hh1 += junbi.Length * 16
                                                        hh2 += junbi.Length
                                                        ' GDI+ measures angles clockwise from the x axis, so
                                                        ' a 170° sweep from 185° traces the upper half of
                                                        ' the flat 24×10 ellipse. That gives an arch over
                                                        ' the text.
                                                        g.DrawArc(pen1b, xx + hh1 - junbi.Length * 8 - 8, yy - 2, 24, 10, 185, 170)


                                                    Else
                                                        ' Overlaps "+" drawn 2 px up with "-" drawn 8 px
                                                        ' down to build a single plus-minus sign, 17 px
                                                        ' wide.
                                                        If Strings.Left(st, 1) = "Æ" Then

                                                            g.DrawString("+", fonttype1, Brushes.Black, xx + hh1 + 3, yy - 2)
                                                            g.DrawString("-", fonttype1, Brushes.Black, xx + hh1 + 3, yy + 8)
                                                            hh1 += 17
                                                            hh2 += 1
                                                        Else
                                                            ' "^" draws a small "2" at the line's top. "Ò" and
                                                            ' "Ó" below draw "2" and "3" 12 px higher. All three
                                                            ' advance 12 px and count one unit.
                                                            If Strings.Left(st, 1) = "^" Then
                                                                g.DrawString("2", fonttype2, Brushes.Black, xx + hh1 + 3, yy)
                                                                hh1 += 12
                                                                hh2 += 1
                                                            Else
                                                                If Strings.Left(st, 1) = "Ò" Then
                                                                    g.DrawString("2", fonttype2, Brushes.Black, xx + hh1 + 3, yy - 12)
                                                                    hh1 += 12
                                                                    hh2 += 1
                                                                Else
                                                                    If Strings.Left(st, 1) = "Ó" Then
                                                                        g.DrawString("3", fonttype2, Brushes.Black, xx + hh1 + 3, yy - 12)
                                                                        hh1 += 12
                                                                        hh2 += 1
                                                                    Else
                                                                        ' "#numerator/denominator#" draws a stacked
                                                                        ' fraction. The numerator sits at yy-12, the
                                                                        ' denominator at yy+11 (yy+15 when saku is set) and
                                                                        ' the bar at yy+13. The narrower part is shifted
                                                                        ' right by 7 px per character of length difference
                                                                        ' so that the two parts are centred.
                                                                        If Strings.Left(st, 1) = "#" Then

                                                                            st = st.Remove(0, 1) & "  "
                                                                            ' Parses the group. For "#1/x+2#", jou is "1" and ge
                                                                            ' is "x+2", and st is left starting at the closing
                                                                            ' "#". A missing "/" or closing "#" gives -1 and
                                                                            ' makes Strings.Left throw.
                                                                            Dim aa As Integer = st.IndexOf("/")
                                                                            Dim jou As String = Strings.Left(st, aa)
                                                                            ' The padding includes a full-width space. If a
                                                                            ' leftover loop turn draws it, LenB counts it as two
                                                                            ' bytes, so it advances 28 px and two units.
                                                                            st = st.Remove(0, aa + 1) & "                   　  "
                                                                            aa = st.IndexOf("#")
                                                                            Dim ge As String = Strings.Left(st, aa)
                                                                            st = st.Remove(0, aa) & "                    　 "

                                                                            ' Every fraction, including the "0" and
                                                                            ' denominator-1 cases, starts 2 px further right.
                                                                            hh1 += 2
                                                                            ' A numerator of "0" draws only "0" and skips the
                                                                            ' denominator. A denominator of "1" draws the
                                                                            ' numerator inline at 15 px per character.
                                                                            If jou = "0" Then
                                                                                g.DrawString("0", fonttype1, Brushes.Black, xx + hh1, yy)
                                                                                hh1 += 15
                                                                                hh2 += 1
                                                                            Else
                                                                                If ge = "1" Then
                                                                                    g.DrawString(jou, fonttype1, Brushes.Black, xx + hh1, yy)
                                                                                    hh1 += jou.Length * 15
                                                                                    hh2 += jou.ToString().Length
                                                                                Else
                                                                                    ' Denominator longer than numerator: the numerator
                                                                                    ' is shifted by sa5a and the denominator starts at
                                                                                    ' the fraction's left edge.
                                                                                    If jou.ToString().Length < ge.ToString().Length Then
                                                                                        ' Example: jou "1" and ge "x+2" give (3-1)*7 = 14,
                                                                                        ' so the numerator is drawn 14 px right of the
                                                                                        ' fraction's left edge.
                                                                                        Dim sa5a As Integer = (ge.ToString().Length - jou.ToString().Length) * 7

                                                                                        ' gt10 is the numerator's pen position, kept without
                                                                                        ' sa5a. gt11 marks where the root overbar starts,
                                                                                        ' gt12 becomes 6 once a root sign is seen, gt13
                                                                                        ' marks where the overbar ends at a sign, and gt5a1
                                                                                        ' becomes 2 once a root sign is seen.
                                                                                        Dim gt10 As Integer = xx + hh1 + 5, gt11 As Integer = 0, gt12 As Integer = 0, gt13 As Integer = 0, gt5a1 As Integer = 0, gt5a2 As Integer = 0
                                                                                        For ka As Integer = 0 To jou.Length - 1
                                                                                            ' A "√" inside the numerator advances 17 px and
                                                                                            ' records where its overbar starts: gt762 is the pen
                                                                                            ' position after the sign.
                                                                                            If jou.Substring(ka, 1) = "√" Then
                                                                                                g.DrawString("√", fonttype1, Brushes.Black, gt10 + sa5a, yy - 12)
                                                                                                gt11 = gt10 + 15 + 5
                                                                                                gt10 += 15 + 2
                                                                                                gt12 = 6
                                                                                                gt5a1 = 2
                                                                                                gt762 = gt10
                                                                                                ' gt763 counts the characters from the first "√" to
                                                                                                ' the end of the numerator, and the default overbar
                                                                                                ' length below uses it.
                                                                                                gt763 = jou.Length - jou.IndexOf("√")
                                                                                            Else
                                                                                                ' Plus-minus inside the numerator, built from "+"
                                                                                                ' and "-" drawn 10 px apart, 14 px wide.
                                                                                                If jou.Substring(ka, 1) = "Æ" Then
                                                                                                    g.DrawString("+", fonttype1, Brushes.Black, gt10 + sa5a, yy - 14)
                                                                                                    g.DrawString("-", fonttype1, Brushes.Black, gt10 + sa5a, yy - 4)
                                                                                                    gt10 += 14
                                                                                                Else
                                                                                                    If jou.Substring(ka, 1) = "^" Then
                                                                                                        g.DrawString("2", fonttype2, Brushes.Black, gt10 + sa5a + 4, yy - 12)
                                                                                                        gt10 += 10
                                                                                                    Else
                                                                                                        ' Lowercase letters in the numerator use fonttype3,
                                                                                                        ' 3 px higher than other numerator characters.
                                                                                                        ' Everything except "^" advances 14 px.
                                                                                                        If jou.Substring(ka, 1) >= "a" And jou.Substring(ka, 1) <= "z" Then
                                                                                                            g.DrawString(jou.Substring(ka, 1), fonttype3, Brushes.Black, gt10 + sa5a, yy - 12 - 5 + 2)
                                                                                                        Else
                                                                                                            g.DrawString(jou.Substring(ka, 1), fonttype1, Brushes.Black, gt10 + sa5a, yy - 12)
                                                                                                        End If
                                                                                                        gt10 += 14
                                                                                                    End If
                                                                                                End If
                                                                                                ' After a root sign, each "+" or "-" moves the
                                                                                                ' overbar's end to 5 px into that sign's cell, so
                                                                                                ' the bar stops before the terms that follow. The
                                                                                                ' last such sign wins.
                                                                                                If gt12 = 6 Then
                                                                                                    If jou.Substring(ka, 1) = "+" Or jou.Substring(ka, 1) = "-" Then
                                                                                                        gt13 = gt10 + 5 - 14
                                                                                                    End If
                                                                                                End If

                                                                                            End If
                                                                                        Next
                                                                                        ' Example: jou "√2+1" with ge five characters long
                                                                                        ' gives sa5a = 7. The bar runs from S+24 to S+43 (S
                                                                                        ' = xx+hh1+5), covering "2" and stopping inside "+".
                                                                                        ' With no sign after the root, it ends 15 px per
                                                                                        ' character from gt763, less 7 px.
                                                                                        If jou.IndexOf("√") >= 0 Then
                                                                                            g.DrawLine(pen1b, gt762 + sa5a, yy - 11, If(gt13 > 0, gt13 + sa5a, gt762 + sa5a + 15 * gt763 - 7), yy - 11)
                                                                                        End If

                                                                                        ' Denominator characters sit at a fixed 15-px pitch
                                                                                        ' from the fraction's left edge. Lowercase letters
                                                                                        ' use fonttype3 and "^" draws a small "2".
                                                                                        For ka2 As Integer = 0 To ge.Length - 1

                                                                                            If ge.Substring(ka2, 1) >= "a" And ge.Substring(ka2, 1) <= "z" Then

                                                                                                g.DrawString(ge.Substring(ka2, 1), fonttype3, Brushes.Black, xx + hh1 + 5 + 15 * ka2, 23 + yy - 12 - 5 + 2)

                                                                                            Else
                                                                                                If ge.Substring(ka2, 1) = "^" Then
                                                                                                    g.DrawString("2", fonttype2, Brushes.Black, xx + hh1 + 5 + 15 * ka2, 23 + yy - 12 + 2)
                                                                                                Else
                                                                                                    ' "ß" and "á" inside a denominator draw a root sign
                                                                                                    ' 4 px lower and set saku. They also draw a short
                                                                                                    ' overbar of 10 or 25 px starting 10 px into the
                                                                                                    ' next character's slot.
                                                                                                    If ge.Substring(ka2, 1) = "ß" Then
                                                                                                        g.DrawString("√", fonttype1, Brushes.Black, xx + hh1 + 5 + 15 * ka2, 23 + yy - 8)
                                                                                                        saku = True
                                                                                                        g.DrawLine(pen1b, xx + hh1 + 15 + 15 * (ka2 + 1), 25 + yy - 9, xx + hh1 + 15 + 15 * (ka2 + 1) + 10, 25 + yy - 9)

                                                                                                    Else
                                                                                                        If ge.Substring(ka2, 1) = "á" Then
                                                                                                            g.DrawString("√", fonttype1, Brushes.Black, xx + hh1 + 5 + 15 * ka2, 23 + yy - 8)
                                                                                                            saku = True
                                                                                                            g.DrawLine(pen1b, xx + hh1 + 15 + 15 * (ka2 + 1), 25 + yy - 9, xx + hh1 + 15 + 15 * (ka2 + 1) + 25, 25 + yy - 9)
                                                                                                        Else
                                                                                                            ' Plain denominator characters drop 4 px when saku
                                                                                                            ' is set, to line up with a root sign drawn lower in
                                                                                                            ' the same or an earlier denominator.
                                                                                                            If saku = False Then
                                                                                                                g.DrawString(ge.Substring(ka2, 1), fonttype1, Brushes.Black, xx + hh1 + 5 + 15 * ka2, 23 + yy - 12)
                                                                                                            Else
                                                                                                                g.DrawString(ge.Substring(ka2, 1), fonttype1, Brushes.Black, xx + hh1 + 5 + 15 * ka2, 23 + yy - 8)
                                                                                                            End If
                                                                                                        End If
                                                                                                    End If
                                                                                                End If
                                                                                            End If
                                                                                        Next

                                                                                        ' Example: ge "x+2" gives hh7 = 3*13+5 = 44. The bar
                                                                                        ' runs from 5 to 57 px past hh1, hh1 then grows by
                                                                                        ' 56 and hh2 by 4.
                                                                                        hh7 = ge.ToString().Length * 13 + 5
                                                                                        g.DrawLine(pen1b, xx + hh1 + 5, 25 + yy - 12, xx + hh1 + hh7 + 13, 25 + yy - 12)

                                                                                        hh1 += hh7 + 7 + 5
                                                                                        hh2 += ge.ToString().Length + 1
                                                                                    Else
                                                                                        ' Numerator at least as long as the denominator: the
                                                                                        ' numerator starts at the left edge and the
                                                                                        ' denominator is shifted right by sa5a.
                                                                                        Dim sa5a As Integer = (jou.ToString().Length - ge.ToString().Length) * 7

                                                                                        Dim gt10 As Integer = xx + hh1 + 5, gt11 As Integer = 0, gt12 As Integer = 0, gt13 As Integer = 0, gt5a1 As Integer = 0, gt5a2 = 0
                                                                                        For ka As Integer = 0 To jou.Length - 1
                                                                                            ' Same root-sign handling as in the other branch,
                                                                                            ' but gt11, 20 px past the sign's start, is used
                                                                                            ' directly as the overbar's start, without sa5a.
                                                                                            If jou.Substring(ka, 1) = "√" Then
                                                                                                g.DrawString("√", fonttype1, Brushes.Black, gt10, yy - 12)
                                                                                                gt11 = gt10 + 15 + 5
                                                                                                gt10 += 15 + 2
                                                                                                gt12 = 6
                                                                                                gt5a1 = 2
                                                                                            Else
                                                                                                If jou.Substring(ka, 1) = "Æ" Then
                                                                                                    g.DrawString("+", fonttype1, Brushes.Black, gt10, yy - 14)
                                                                                                    g.DrawString("-", fonttype1, Brushes.Black, gt10, yy - 4)
                                                                                                    gt10 += 14
                                                                                                Else
                                                                                                    If jou.Substring(ka, 1) = "^" Then
                                                                                                        g.DrawString("2", fonttype2, Brushes.Black, gt10 + 4, yy - 12)
                                                                                                        gt10 += 10
                                                                                                    Else
                                                                                                        If jou.Substring(ka, 1) >= "a" And jou.Substring(ka, 1) <= "z" Then
                                                                                                            g.DrawString(jou.Substring(ka, 1), fonttype3, Brushes.Black, gt10, yy - 12 - 5 + 2)
                                                                                                        Else
                                                                                                            g.DrawString(jou.Substring(ka, 1), fonttype1, Brushes.Black, gt10, yy - 12)
                                                                                                        End If
                                                                                                        gt10 += 14
                                                                                                    End If
                                                                                                End If
                                                                                                If gt12 = 6 Then
                                                                                                    If jou.Substring(ka, 1) = "+" Or jou.Substring(ka, 1) = "-" Then
                                                                                                        gt13 = gt10 + 5 - 14
                                                                                                    End If
                                                                                                End If

                                                                                            End If
                                                                                        Next

                                                                                        ' The overbar runs from gt11 to a recorded sign if
                                                                                        ' one lies before the numerator's end, or else to 5
                                                                                        ' px past the last numerator character.
                                                                                        If gt12 = 6 Then
                                                                                            gt5a2 = gt10 + 5
                                                                                            If gt5a2 > gt13 And gt13 > 0 Then
                                                                                                g.DrawLine(pen1b, gt11, yy - 11, gt13, yy - 11)
                                                                                            Else
                                                                                                g.DrawLine(pen1b, gt11, yy - 11, gt5a2, yy - 11)
                                                                                            End If
                                                                                        End If
                                                                                        ' gt5a1 moves the denominator a further 2 px right
                                                                                        ' when the numerator held a root sign, so it stays
                                                                                        ' centred under the wider numerator.
                                                                                        For ka2 As Integer = 0 To ge.Length - 1

                                                                                            If ge.Substring(ka2, 1) >= "a" And ge.Substring(ka2, 1) <= "z" Then
                                                                                                g.DrawString(ge.Substring(ka2, 1), fonttype3, Brushes.Black, xx + hh1 + 5 + sa5a + gt5a1 + 15 * ka2, 23 + yy - 12 - 5 + 2)
                                                                                            Else
                                                                                                If ge.Substring(ka2, 1) = "^" Then
                                                                                                    g.DrawString("2", fonttype2, Brushes.Black, xx + hh1 + 5 + sa5a + gt5a1 + 15 * ka2, 23 + yy - 12 + 2)
                                                                                                Else
                                                                                                    If ge.Substring(ka2, 1) = "ß" Then
                                                                                                        g.DrawString("√", fonttype1, Brushes.Black, xx + hh1 + 5 + sa5a + gt5a1 + 15 * ka2, 23 + yy - 8)
                                                                                                        saku = True
                                                                                                        g.DrawLine(pen1b, xx + hh1 + 15 + sa5a + gt5a1 + 15 * (ka2 + 1), 25 + yy - 9, xx + hh1 + 15 + sa5a + gt5a1 + 15 * (ka2 + 1) + 10, 25 + yy - 9)

                                                                                                    Else
                                                                                                        If ge.Substring(ka2, 1) = "á" Then
                                                                                                            g.DrawString("√", fonttype1, Brushes.Black, xx + hh1 + 5 + sa5a + gt5a1 + 15 * ka2, 23 + yy - 8)
                                                                                                            saku = True
                                                                                                            g.DrawLine(pen1b, xx + hh1 + 15 + sa5a + gt5a1 + 15 * (ka2 + 1), 25 + yy - 9, xx + hh1 + 15 + sa5a + gt5a1 + 15 * (ka2 + 1) + 25, 25 + yy - 9)
                                                                                                        Else
                                                                                                            If saku = False Then
                                                                                                                g.DrawString(ge.Substring(ka2, 1), fonttype1, Brushes.Black, xx + hh1 + 5 + sa5a + gt5a1 + 15 * ka2, 23 + yy - 12)
                                                                                                            Else
                                                                                                                g.DrawString(ge.Substring(ka2, 1), fonttype1, Brushes.Black, xx + hh1 + 5 + sa5a + gt5a1 + 15 * ka2, 23 + yy - 8)
                                                                                                            End If
                                                                                                        End If
                                                                                                    End If
                                                                                                End If
                                                                                            End If
                                                                                        Next
                                                                                        ' Example: jou "√3" and ge "2". sa5a is 7, hh7 =
                                                                                        ' 2*14+5 = 33, the bar runs from 5 to 46 px (33+7+6
                                                                                        ' for the root), and hh1 grows by 46.
                                                                                        hh7 = jou.ToString().Length * 14 + 5
                                                                                        g.DrawLine(pen1b, xx + hh1 + 5, 25 + yy - 12, xx + hh1 + hh7 + 7 + gt12, 25 + yy - 12)

                                                                                        ' The trailing +5 and -5 cancel, so the advance is
                                                                                        ' the bar's length plus the 6-px root allowance when
                                                                                        ' there is one.
                                                                                        hh1 += hh7 + 7 + 5 + gt12 - 5
                                                                                        hh2 += jou.ToString().Length + 1
                                                                                    End If
                                                                                End If
                                                                            End If
                                                                        Else
                                                                            ' Any other character is drawn in fonttype1 at the
                                                                            ' line's top.
                                                                            g.DrawString(Strings.Left(st, 1), fonttype1, Brushes.Black, xx + hh1, yy)
                                                                            ' One Shift_JIS byte means a narrow character: 14 px
                                                                            ' and one unit. Two bytes means a wide character: 28
                                                                            ' px and two units.
                                                                            If Strings.Left(st, 1).Length = LenB(Strings.Left(st, 1)) Then
                                                                                hh1 += 14
                                                                                hh2 += 1
                                                                            Else
                                                                                ' "°" is double-byte, so it still counts two units
                                                                                ' but advances only 12 px.
                                                                                If Strings.Left(st, 1) = "°" Then
                                                                                    hh1 += 12
                                                                                Else
                                                                                    hh1 += 28
                                                                                End If
                                                                                hh2 += 2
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
            ' The wrap test runs after every character or whole group, so a group is never split
            ' and a line may run past the limit by that group's width.
            If hh2 >= su * 2 Or hh1 > 27 * su Then
                ' st still starts with the character just drawn, so Mid(st, 2, 1) is the next one.
                ' A following full stop or comma is drawn at the end of the line instead of
                ' starting the next line.
                If Mid(st, 2, 1) = "。" Or Mid(st, 2, 1) = "，" Or Mid(st, 2, 1) = "," Or Mid(st, 2, 1) = "｡" Then
                    g.DrawString(Mid(st, 2, 1), fonttype1, Brushes.Black, xx + hh1, yy)
                    ' Appending a space before removing the punctuation keeps st's length in step
                    ' with the loop count.
                    st &= " "
                    st = st.Remove(0, 1)
                End If
                Dim okuri As Integer = hh1
                hh2 = 0
                ' The next line restarts at xx with both counters cleared, so xx acts as the left
                ' margin for every wrapped line.
                yy += hh5
                hh1 = 0
            End If
            ' Consumes the current character, or the closing marker left by a group.
            st = st.Remove(0, 1)
        Next
        ' The scratch bitmap and its Graphics are per call, and are released here once the text is
        ' done.
        g5.Dispose()
        img5.Dispose()
    End Sub


    ''' <summary>
    ''' Draws st onto img3 through g3 with the same markers, sizes and wrapping as gyou2. It has no
    ''' "Þ"/"Ý" markers, no saku, and no "ß"/"á" handling in denominators, so every denominator
    ''' character sits at yy+11.
    ''' </summary>
    Sub gyou23(xx As Integer, yy As Integer, st As String, su As Integer)
        Dim img5 As New Bitmap(50, 100)
        Dim g5 As Graphics = Graphics.FromImage(img5)

        Dim hh5 As Integer = 40
        yy = 12 + yy
        Dim hh1 As Integer = 0
        Dim hh2 As Integer = 0
        Dim hh7 As Integer = 0, hh8 As Integer = 0
        Dim hh9 As Integer = st.Length()
        For hh3 As Integer = 1 To hh9
            ' Unlike gyou2, this test checks only the first character against the range "a" to
            ' "z".
            If Strings.Left(st, 1) >= "a" And Strings.Left(st, 1) <= "z" Then
                g3.DrawString(Strings.Left(st, 1), fonttype3, Brushes.Black, xx + hh1, (yy - 6) + 2)
                If Strings.Left(st, 1) = "m" Or Strings.Left(st, 1) = "w" Then
                    hh1 += 22
                Else
                    hh1 += 15
                End If
                hh2 += 1
            Else
                If Strings.Left(st, 1) = "~" Then
                    g3.DrawString("3", fonttype2, Brushes.Black, xx + hh1 + 3, yy)
                    hh1 += 12
                    hh2 += 1
                Else
                    If Strings.Left(st, 1) = "Í" Then
                        g5.FillRectangle(Brushes.White, 0, 0, 50, 100)
                        g5.DrawString("(", fonttype1, Brushes.Black, -7, 0)
                        g3.DrawImage(img5, xx + hh1 + 5, yy - 12, 50, 200)
                        hh1 += 11
                        hh2 += 1
                    Else
                        If Strings.Left(st, 1) = "Ì" Then
                            g5.FillRectangle(Brushes.White, 0, 0, 50, 100)
                            g5.DrawString(")", fonttype1, Brushes.Black, -4, 0)
                            g3.DrawImage(img5, xx + hh1 + 3, yy - 12, 50, 200)
                            hh1 += 14 - 5 + 3
                            hh2 += 1
                        Else
                            If Strings.Left(st, 1) = "Ú" Then
                                g5.FillRectangle(Brushes.White, 0, 0, 50, 100)
                                g5.DrawString("{", fonttype1, Brushes.Black, -7, 0)
                                g3.DrawImage(img5, xx + hh1 + 5, yy - 12, 50, 200)

                                hh1 += 11
                                hh2 += 1
                            Else
                                If Strings.Left(st, 1) = "Ù" Then
                                    g5.FillRectangle(Brushes.White, 0, 0, 50, 100)
                                    g5.DrawString("}", fonttype1, Brushes.Black, -4, 0)
                                    g3.DrawImage(img5, xx + hh1 + 3, yy - 12, 50, 200)

                                    hh1 += 14 - 5 + 3
                                    hh2 += 1
                                Else
                                    ' Root-sign group, same layout and consumption rules as in
                                    ' gyou2; a missing closing "&" also throws here.
                                    If Strings.Left(st, 1) = "&" Then
                                        st = st.Remove(0, 1) & "   "
                                        Dim aa As Integer = st.IndexOf("&")
                                        Dim junbi As String = Strings.Left(st, aa)
                                        Dim pt As String = ""
                                        For i As Integer = 1 To junbi.Length + 2
                                            pt &= " "
                                        Next
                                        st = st.Remove(0, aa) & pt
                                        g3.DrawString("√", fonttype1, Brushes.Black, xx + hh1 + 3, yy)
                                        g3.DrawString(junbi, fonttype1, Brushes.Black, xx + hh1 + 3 + 19, yy)
                                        hh1 += junbi.Length * 16 + 24
                                        hh2 += junbi.Length + 1
                                        g3.DrawLine(pen1b, xx + hh1 - junbi.Length * 16, yy + 1, xx + hh1, yy + 1)

                                    Else
                                        ' Plain group, drawn as one string at 16 px per character
                                        ' like in gyou2.
                                        If Strings.Left(st, 1) = "@" Then
                                            st = st.Remove(0, 1) & "   "
                                            Dim aa As Integer = st.IndexOf("@")
                                            Dim junbi As String = Strings.Left(st, aa)
                                            Dim pt As String = ""
                                            For i As Integer = 1 To junbi.Length + 2
                                                pt &= " "
                                            Next
                                            st = st.Remove(0, aa) & pt
                                            g3.DrawString(junbi, fonttype1, Brushes.Black, xx + hh1 + 3, yy)
                                            hh1 += junbi.Length * 16
                                            hh2 += junbi.Length
                                        Else
                                            ' Group with an arc over it, with the same arc
                                            ' geometry as gyou2.
                                            If Strings.Left(st, 1) = "¢" Then
                                                st = st.Remove(0, 1) & "   "
                                                Dim aa As Integer = st.IndexOf("¢")
                                                Dim junbi As String = Strings.Left(st, aa)
                                                Dim pt As String = ""
                                                For i As Integer = 1 To junbi.Length + 2
                                                    pt &= " "
                                                Next
                                                st = st.Remove(0, aa) & pt
                                                g3.DrawString(junbi, fonttype1, Brushes.Black, xx + hh1 + 3, yy)
                                                hh1 += junbi.Length * 16
                                                hh2 += junbi.Length
                                                g3.DrawArc(pen1b, xx + hh1 - junbi.Length * 8 - 8, yy - 2, 24, 10, 185, 170)


                                            Else
                                                If Strings.Left(st, 1) = "Æ" Then

                                                    g3.DrawString("+", fonttype1, Brushes.Black, xx + hh1 + 3, yy - 2)
                                                    g3.DrawString("-", fonttype1, Brushes.Black, xx + hh1 + 3, yy + 8)
                                                    hh1 += 17
                                                    hh2 += 1
                                                Else
                                                    If Strings.Left(st, 1) = "^" Then
                                                        g3.DrawString("2", fonttype2, Brushes.Black, xx + hh1 + 3, yy)
                                                        hh1 += 12
                                                        hh2 += 1
                                                    Else
                                                        If Strings.Left(st, 1) = "Ò" Then
                                                            g3.DrawString("2", fonttype2, Brushes.Black, xx + hh1 + 3, yy - 12)
                                                            hh1 += 12
                                                            hh2 += 1
                                                        Else
                                                            If Strings.Left(st, 1) = "Ó" Then
                                                                g3.DrawString("3", fonttype2, Brushes.Black, xx + hh1 + 3, yy - 12)
                                                                hh1 += 12
                                                                hh2 += 1
                                                            Else
                                                                If Strings.Left(st, 1) = "#" Then

                                                                    ' Fraction group, parsed and padded exactly as in
                                                                    ' gyou2. A missing "/" or closing "#" throws.
                                                                    st = st.Remove(0, 1) & "  "
                                                                    Dim aa As Integer = st.IndexOf("/")
                                                                    Dim jou As String = Strings.Left(st, aa)
                                                                    st = st.Remove(0, aa + 1) & "                   　  "
                                                                    aa = st.IndexOf("#")
                                                                    Dim ge As String = Strings.Left(st, aa)
                                                                    st = st.Remove(0, aa) & "                    　 "

                                                                    hh1 += 2
                                                                    If jou = "0" Then
                                                                        g3.DrawString("0", fonttype1, Brushes.Black, xx + hh1, yy)
                                                                        hh1 += 15
                                                                        hh2 += 1
                                                                    Else
                                                                        If ge = "1" Then
                                                                            g3.DrawString(jou, fonttype1, Brushes.Black, xx + hh1, yy)
                                                                            hh1 += jou.Length * 15
                                                                            hh2 += jou.ToString().Length
                                                                        Else
                                                                            If jou.ToString().Length < ge.ToString().Length Then
                                                                                Dim sa5a As Integer = (ge.ToString().Length - jou.ToString().Length) * 7

                                                                                Dim gt10 As Integer = xx + hh1 + 5, gt11 As Integer = 0, gt12 As Integer = 0, gt13 As Integer = 0, gt5a1 As Integer = 0, gt5a2 As Integer = 0
                                                                                For ka As Integer = 0 To jou.Length - 1
                                                                                    If jou.Substring(ka, 1) = "√" Then
                                                                                        g3.DrawString("√", fonttype1, Brushes.Black, gt10 + sa5a, yy - 12)
                                                                                        gt11 = gt10 + 15 + 5
                                                                                        gt10 += 15 + 2
                                                                                        gt12 = 6
                                                                                        gt5a1 = 2
                                                                                    Else
                                                                                        If jou.Substring(ka, 1) = "Æ" Then
                                                                                            g3.DrawString("+", fonttype1, Brushes.Black, gt10 + sa5a, yy - 14)
                                                                                            g3.DrawString("-", fonttype1, Brushes.Black, gt10 + sa5a, yy - 4)
                                                                                            gt10 += 14
                                                                                        Else
                                                                                            If jou.Substring(ka, 1) = "^" Then
                                                                                                g3.DrawString("2", fonttype2, Brushes.Black, gt10 + sa5a + 4, yy - 12)
                                                                                                gt10 += 10
                                                                                            Else
                                                                                                If jou.Substring(ka, 1) >= "a" And jou.Substring(ka, 1) <= "z" Then
                                                                                                    g3.DrawString(jou.Substring(ka, 1), fonttype3, Brushes.Black, gt10 + sa5a, yy - 12 - 5 + 2)
                                                                                                Else
                                                                                                    g3.DrawString(jou.Substring(ka, 1), fonttype1, Brushes.Black, gt10 + sa5a, yy - 12)
                                                                                                End If
                                                                                                gt10 += 14
                                                                                            End If
                                                                                        End If
                                                                                        If gt12 = 6 Then
                                                                                            If jou.Substring(ka, 1) = "+" Or jou.Substring(ka, 1) = "-" Then
                                                                                                gt13 = gt10 + 5 - 14
                                                                                            End If
                                                                                        End If

                                                                                    End If
                                                                                Next
                                                                                If jou.IndexOf("√") >= 0 Then
                                                                                    ' gt11 - 3 equals the pen position just after the
                                                                                    ' root sign, which is the same start point gyou2
                                                                                    ' gets from gt762.
                                                                                    g3.DrawLine(pen1b, gt11 - 3 + sa5a, yy - 11, If(gt13 > 0, gt13 + sa5a, gt11 - 3 + sa5a + 15 * (jou.Length - jou.IndexOf("√")) - 7), yy - 11)
                                                                                End If
                                                                                For ka2 As Integer = 0 To ge.Length - 1

                                                                                    If ge.Substring(ka2, 1) >= "a" And ge.Substring(ka2, 1) <= "z" Then

                                                                                        g3.DrawString(ge.Substring(ka2, 1), fonttype3, Brushes.Black, xx + hh1 + 5 + 15 * ka2, 23 + yy - 12 - 5 + 2)

                                                                                    Else
                                                                                        If ge.Substring(ka2, 1) = "^" Then
                                                                                            g3.DrawString("2", fonttype2, Brushes.Black, xx + hh1 + 5 + 15 * ka2, 23 + yy - 12 + 2)
                                                                                        Else
                                                                                            ' Every other denominator character, "ß" and "á"
                                                                                            ' included, is drawn plainly in fonttype1.
                                                                                            g3.DrawString(ge.Substring(ka2, 1), fonttype1, Brushes.Black, xx + hh1 + 5 + 15 * ka2, 23 + yy - 12)
                                                                                        End If
                                                                                    End If
                                                                                Next

                                                                                hh7 = ge.ToString().Length * 13 + 5
                                                                                g3.DrawLine(pen1b, xx + hh1 + 5, 25 + yy - 12, xx + hh1 + hh7 + 13, 25 + yy - 12)

                                                                                hh1 += hh7 + 7 + 5
                                                                                hh2 += ge.ToString().Length + 1
                                                                            Else
                                                                                Dim sa5a As Integer = (jou.ToString().Length - ge.ToString().Length) * 7

                                                                                Dim gt10 As Integer = xx + hh1 + 5, gt11 As Integer = 0, gt12 As Integer = 0, gt13 As Integer = 0, gt5a1 As Integer = 0, gt5a2 = 0
                                                                                For ka As Integer = 0 To jou.Length - 1
                                                                                    If jou.Substring(ka, 1) = "√" Then
                                                                                        g3.DrawString("√", fonttype1, Brushes.Black, gt10, yy - 12)
                                                                                        gt11 = gt10 + 15 + 5
                                                                                        gt10 += 15 + 2
                                                                                        gt12 = 6
                                                                                        gt5a1 = 2
                                                                                    Else
                                                                                        If jou.Substring(ka, 1) = "Æ" Then
                                                                                            g3.DrawString("+", fonttype1, Brushes.Black, gt10, yy - 14)
                                                                                            g3.DrawString("-", fonttype1, Brushes.Black, gt10, yy - 4)
                                                                                            gt10 += 14
                                                                                        Else
                                                                                            If jou.Substring(ka, 1) = "^" Then
                                                                                                g3.DrawString("2", fonttype2, Brushes.Black, gt10 + 4, yy - 12)
                                                                                                gt10 += 10
                                                                                            Else
                                                                                                If jou.Substring(ka, 1) >= "a" And jou.Substring(ka, 1) <= "z" Then
                                                                                                    g3.DrawString(jou.Substring(ka, 1), fonttype3, Brushes.Black, gt10, yy - 12 - 5 + 2)
                                                                                                Else
                                                                                                    g3.DrawString(jou.Substring(ka, 1), fonttype1, Brushes.Black, gt10, yy - 12)
                                                                                                End If
                                                                                                gt10 += 14
                                                                                            End If
                                                                                        End If
                                                                                        If gt12 = 6 Then
                                                                                            If jou.Substring(ka, 1) = "+" Or jou.Substring(ka, 1) = "-" Then
                                                                                                gt13 = gt10 + 5 - 14
                                                                                            End If
                                                                                        End If

                                                                                    End If
                                                                                Next

                                                                                If gt12 = 6 Then
                                                                                    gt5a2 = gt10 + 5
                                                                                    If gt5a2 > gt13 And gt13 > 0 Then
                                                                                        g3.DrawLine(pen1b, gt11, yy - 11, gt13, yy - 11)
                                                                                    Else
                                                                                        g3.DrawLine(pen1b, gt11, yy - 11, gt5a2, yy - 11)
                                                                                    End If
                                                                                End If
                                                                                For ka2 As Integer = 0 To ge.Length - 1

                                                                                    If ge.Substring(ka2, 1) >= "a" And ge.Substring(ka2, 1) <= "z" Then
                                                                                        g3.DrawString(ge.Substring(ka2, 1), fonttype3, Brushes.Black, xx + hh1 + 5 + sa5a + gt5a1 + 15 * ka2, 23 + yy - 12 - 5 + 2)
                                                                                    Else
                                                                                        If ge.Substring(ka2, 1) = "^" Then
                                                                                            g3.DrawString("2", fonttype2, Brushes.Black, xx + hh1 + 5 + sa5a + gt5a1 + 15 * ka2, 23 + yy - 12 + 2)
                                                                                        Else

                                                                                            g3.DrawString(ge.Substring(ka2, 1), fonttype1, Brushes.Black, xx + hh1 + 5 + sa5a + gt5a1 + 15 * ka2, 23 + yy - 12)

                                                                                        End If
                                                                                    End If
                                                                                Next

                                                                                hh7 = jou.ToString().Length * 14 + 5
                                                                                g3.DrawLine(pen1b, xx + hh1 + 5, 25 + yy - 12, xx + hh1 + hh7 + 7 + gt12, 25 + yy - 12)

                                                                                hh1 += hh7 + 7 + 5 + gt12 - 5
                                                                                hh2 += jou.ToString().Length + 1
                                                                            End If
                                                                        End If
                                                                    End If
                                                                Else
                                                                    ' Plain characters are sized by LenB exactly as in
                                                                    ' gyou2.
                                                                    g3.DrawString(Strings.Left(st, 1), fonttype1, Brushes.Black, xx + hh1, yy)
                                                                    If Strings.Left(st, 1).Length = LenB(Strings.Left(st, 1)) Then
                                                                        hh1 += 14
                                                                        hh2 += 1
                                                                    Else
                                                                        If Strings.Left(st, 1) = "°" Then
                                                                            hh1 += 12
                                                                        Else
                                                                            hh1 += 28
                                                                        End If
                                                                        hh2 += 2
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
            ' Wraps on the same 2*su unit and 27*su pixel limits, with the same
            ' trailing-punctuation handling as gyou2.
            If hh2 >= su * 2 Or hh1 > 27 * su Then
                If Mid(st, 2, 1) = "。" Or Mid(st, 2, 1) = "，" Or Mid(st, 2, 1) = "," Or Mid(st, 2, 1) = "｡" Then
                    g3.DrawString(Mid(st, 2, 1), fonttype1, Brushes.Black, xx + hh1, yy)
                    st &= " "
                    st = st.Remove(0, 1)
                End If
                Dim okuri As Integer = hh1
                hh2 = 0
                yy += hh5
                hh1 = 0
            End If
            st = st.Remove(0, 1)
        Next
        g5.Dispose()
        img5.Dispose()
    End Sub


    ''' <summary>
    ''' Asks first and copies PictureBox1.Image only after Yes. After Form43_Load that image is
    ''' canvas, the 610×908 preview, not the full-size img.
    ''' </summary>
    Private Sub PictureBox1_MouseClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles PictureBox1.MouseClick


        Dim btn As DialogResult = MessageBox.Show("クリックボードにコピーしますか？", "", MessageBoxButtons.YesNo, MessageBoxIcon.Information)
        If btn = DialogResult.Yes Then
            With PictureBox1
                'コピーする
                If Not .Image Is Nothing Then
                    ' The True argument keeps the image on the clipboard after the application
                    ' exits.
                    Clipboard.SetDataObject(.Image, True)
                End If
            End With
            MessageBox.Show("クリックボードにコピーしました。")
        End If
    End Sub
    ''' <summary>
    ''' Draws a grid on pic with x1 vertical and x2 horizontal lines, 70 px and 50 px apart, from
    ''' (100, 200), and labels the bottom-left and top-right corners. Example: x1 = 4 and x2 = 3
    ''' give verticals at x 100 to 310 and horizontals at y 200 to 300.
    ''' </summary>
    Sub Zukei1(x1 As Integer, x2 As Integer)

        pg.FillRectangle(Brushes.White, 0, 0, 600, 600)

        For ge1 As Integer = 0 To x2 - 1
            ' Each horizontal line spans all x1 columns, from x 100 to 100+70*(x1-1).
            pg.DrawLine(pen2b, 100, 200 + 50 * ge1, 100 + 70 * (x1 - 1), 200 + 50 * ge1)
        Next
        For ge2 As Integer = 0 To x1 - 1
            pg.DrawLine(pen2b, 100 + 70 * ge2, 200, 100 + 70 * ge2, 200 + 50 * (x2 - 1))
        Next

        ' One label is drawn left of the bottom-left corner and the other just above the top-right
        ' corner.
        pg.DrawString("出発", fnt, Brushes.Black, 40, 200 + 50 * (x2 - 1))
        pg.DrawString("終点", fnt, Brushes.Black, 100 + 70 * (x1 - 1), 180)

    End Sub
    ''' <summary>
    ''' Draws a staircase of x1 steps on pic, going down and to the left from a landing at (500 to
    ''' 540, 200). Each step is a 20-px riser and a 40-px tread. Example: x1 = 3 puts risers at x
    ''' 500, 460 and 420, and the floor at y 260 from x 370 to 380.
    ''' </summary>
    Sub Zukei2(x1 As Integer)

        pg.FillRectangle(Brushes.White, 0, 0, 600, 600)

        pg.DrawLine(pen2b, 500, 200, 540, 200)

        ' Step ge1 drops from y 200+20*ge1 and then runs left 40 px. With more than 12 steps the
        ' last treads pass x 0 and are clipped by pic's edge.
        For ge1 As Integer = 0 To x1 - 1
            pg.DrawLine(pen2b, 500 - 40 * ge1, 200 + ge1 * 20, 500 - 40 * ge1, 220 + ge1 * 20)
            pg.DrawLine(pen2b, 500 - 40 * ge1, 220 + ge1 * 20, 500 - 40 * (ge1 + 1), 220 + ge1 * 20)
        Next
        ' Extends the bottom tread 10 px further left as the floor, and the label is placed at
        ' that line's left end.
        pg.DrawLine(pen2b, 500 - 40 * (x1 - 1) - 50, 220 + (x1 - 1) * 20, 500 - 40 * (x1), 220 + (x1 - 1) * 20)
        pg.DrawString("床", fnt, Brushes.Black, 500 - 40 * (x1 - 1) - 50, 220 + (x1 - 1) * 20)

    End Sub
    ''' <summary>
    ''' Builds the whole page once, when the form loads. The arrays and the layout number are read
    ''' from Form41 at this point, so later changes there do not reach this form.
    ''' </summary>
    Private Sub Form43_Load(sender As Object, e As EventArgs) Handles Me.Load
        ' RadioButton1 selects the bold triple: bold body font, bold small-digit font and
        ' bold-italic letters. Otherwise the regular body font, small-digit font and italic
        ' letters are used.
        If Form41.RadioButton1.Checked = True Then
            fonttype1 = fntb
            fonttype2 = fnttb
            fonttype3 = fntccb
        Else
            fonttype1 = fnt
            fonttype2 = fntt
            fonttype3 = fntcc
        End If

        ' Copies indices 1 to 100 only, leaving index 0 unset, and the 100-entry copy of mondai
        ' below leaves 101 to 121 unset as well.
        For ge As Integer = 1 To 100
            moniti(ge) = Form41.moniti(ge)
            monkotas(ge) = Form41.monkotas(ge)
            za(ge) = Form41.za(ge)
        Next
        For ge As Integer = 1 To 100
            mondai(ge) = Form41.mondai(ge)
        Next

        ' Clears the whole page to white, because every layout draws only its marks and relies on
        ' this background.
        g.FillRectangle(Brushes.White, 0, 0, img.Width, img.Height)
        monnum = Form41.monnum


        ' Values 1 to 6 share one layout, 7 adds the staircase figure and 8 draws text only. Any
        ' other value leaves just the blank page and the divider.
        Select Case monnum

            Case 1 To 6
                Dim sa1 As Integer = 653
                Dim sa4 As Integer = 60
                ' Each turn of ge fills one row holding two cells: cell ge at the left (x 0) and
                ' cell ge+3 at the right (x 653).
                For ge As Integer = 1 To 3
                    Dim sa2 As Integer, sa3 As Integer

                    ' Rows start 645 px apart, at y 0, 645 and 1290, leaving room for three rows
                    ' in img's 1935-px height.
                    Select Case ge
                        Case 1
                            sa2 = 0
                            sa3 = 0
                        Case 2
                            sa2 = 645
                            sa3 = 0
                        Case 3
                            sa2 = 1290
                            sa3 = 0

                    End Select
                    ' StrConv with vbWide turns the cell number into a full-width digit before the
                    ' full stop is added.
                    g.DrawString(StrConv(ge.ToString(), vbWide) & ".", fnt, Brushes.Black, 0, moniti(1) + 13 + sa2)
                    g.DrawString("(1)", fnt, Brushes.Black, 20, moniti(2) + 13 + sa2)
                    g.DrawString("(2)", fnt, Brushes.Black, 20, moniti(3) + 13 + sa2)
                    g.DrawString("(3)", fnt, Brushes.Black, 20, moniti(4) + 13 + sa2)


                    ' The left cell uses mondai(ge) for its heading and mondai(10+ge), (20+ge) and
                    ' (30+ge) for the sub-items, each followed by the monkotas entry with the same
                    ' index. For ge = 2 these are mondai 2, 12, 22 and 32 with monkotas 12, 22 and
                    ' 32.
                    gyou2(20, moniti(1) + sa2, mondai(ge), 20)
                    gyou2(50, moniti(2) + sa2, mondai(10 + ge), 18)
                    gyou2(50, moniti(5) + sa2, monkotas(10 + ge), 18)
                    gyou2(50, moniti(3) + sa2, mondai(20 + ge), 18)
                    gyou2(50, moniti(6) + sa2, monkotas(20 + ge), 18)
                    gyou2(50, moniti(4) + sa2, mondai(30 + ge), 18)
                    gyou2(50, moniti(7) + sa2, monkotas(30 + ge), 18)

                    ' The right cell of the same row is numbered ge+3, so the row shows 1 and 4,
                    ' then 2 and 5, then 3 and 6.
                    g.DrawString(StrConv((ge + 3).ToString(), vbWide) & ".", fnt, Brushes.Black, 0 + sa1, moniti(1) + 13 + sa2)
                    g.DrawString("(1)", fnt, Brushes.Black, 20 + sa1, moniti(2) + 13 + sa2)
                    g.DrawString("(2)", fnt, Brushes.Black, 20 + sa1, moniti(3) + 13 + sa2)
                    g.DrawString("(3)", fnt, Brushes.Black, 20 + sa1, moniti(4) + 13 + sa2)
                    ' The right cell's indices are 3 higher. For ge = 2 these are mondai 5, 15, 25
                    ' and 35 with monkotas 15, 25 and 35.
                    gyou2(20 + sa1, moniti(1) + sa2, mondai(3 + ge), 20)
                    gyou2(50 + sa1, moniti(2) + sa2, mondai(13 + ge), 18)
                    gyou2(50 + sa1, moniti(5) + sa2, monkotas(13 + ge), 18)
                    gyou2(50 + sa1, moniti(3) + sa2, mondai(23 + ge), 18)
                    gyou2(50 + sa1, moniti(6) + sa2, monkotas(23 + ge), 18)
                    gyou2(50 + sa1, moniti(4) + sa2, mondai(33 + ge), 18)
                    gyou2(50 + sa1, moniti(7) + sa2, monkotas(33 + ge), 18)

                Next
            ' Each staircase is drawn into pic and copied onto the page before the text. pic is
            ' opaque white over 600×600 and would erase any text drawn first. The step count is
            ' parsed from Form41.monkotas, and a value that is not an integer makes Integer.Parse
            ' throw and stops the load.
            Case 7
                Dim sa1 As Integer = 653
                Dim sa4 As Integer = 60
                For ge As Integer = 1 To 3
                    Dim sa2 As Integer, sa3 As Integer

                    Select Case ge
                        Case 1
                            sa2 = 0
                            sa3 = 0
                        Case 2
                            sa2 = 645
                            sa3 = 0
                        Case 3
                            sa2 = 1290
                            sa3 = 0

                    End Select
                    ' The left figure's step count is Form41.monkotas(10+ge) and the right one's
                    ' is Form41.monkotas(13+ge), so cells 1 to 6 read entries 11 to 16.
                    Zukei2(Integer.Parse(Form41.monkotas(10 + ge)))
                    ' pic is copied at its full 600×600 size, so the left figure covers x 0 to 600
                    ' and the right one x 653 to 1253, each from the row's top.
                    g.DrawImage(pic, 0, sa2)
                    g.DrawString(StrConv(ge.ToString(), vbWide) & ".", fnt, Brushes.Black, 0, moniti(1) + 13 + sa2)

                    ' In this layout the text under the heading comes from monkotas(ge) and
                    ' monkotas(3+ge), entries 1 to 6, separate from the 11 to 16 that hold the
                    ' step counts.
                    gyou2(20, moniti(1) + sa2, mondai(ge), 20)
                    gyou2(50, moniti(5) + sa2, monkotas(ge), 18)

                    Zukei2(Integer.Parse(Form41.monkotas(13 + ge)))
                    g.DrawImage(pic, sa1, sa2)
                    g.DrawString(StrConv((ge + 3).ToString(), vbWide) & ".", fnt, Brushes.Black, 0 + sa1, moniti(1) + 13 + sa2)

                    gyou2(20 + sa1, moniti(1) + sa2, mondai(3 + ge), 20)
                    gyou2(50 + sa1, moniti(5) + sa2, monkotas(3 + ge), 18)

                Next
            ' Same cell numbering and text sources as layout 7, with no figure drawn.
            Case 8
                Dim sa1 As Integer = 653
                Dim sa4 As Integer = 60

                For ge As Integer = 1 To 3
                    Dim sa2 As Integer, sa3 As Integer

                    Select Case ge
                        Case 1
                            sa2 = 0
                            sa3 = 0
                        Case 2
                            sa2 = 645
                            sa3 = 0
                        Case 3
                            sa2 = 1290
                            sa3 = 0

                    End Select
                    g.DrawString(StrConv(ge.ToString(), vbWide) & ".", fnt, Brushes.Black, 0, moniti(1) + 13 + sa2)

                    gyou2(20, moniti(1) + sa2, mondai(ge), 20)
                    gyou2(50, moniti(5) + sa2, monkotas(ge), 18)

                    g.DrawString(StrConv((ge + 3).ToString(), vbWide) & ".", fnt, Brushes.Black, 0 + sa1, moniti(1) + 13 + sa2)

                    gyou2(20 + sa1, moniti(1) + sa2, mondai(3 + ge), 20)
                    gyou2(50 + sa1, moniti(5) + sa2, monkotas(3 + ge), 18)

                Next
        End Select
        ' The column divider, at x 650 between the left cells and the right cells at 653, is drawn
        ' after all cells so that nothing covers it.
        g.DrawLine(pen1b, 650, 50, 650, 1910)
        ' Shrinks the finished page to the preview size; this is the only step that writes to
        ' canvas.
        gc.DrawImage(img, 0, 0, 610, 908)
        ' The preview shows canvas, and the clipboard copy in PictureBox1_MouseClick takes this
        ' same reduced image.
        PictureBox1.Image = canvas


    End Sub
End Class
