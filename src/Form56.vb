' Builds a six-problem worksheet as one 1300×1935 bitmap, shows it in PictureBox1, and can print
' that image or copy it to the clipboard. On load it copies per-problem offsets, texts, parameters
' and layout kinds from Form55, picks the font set from Form51.RadioButton1, and places each
' problem in a grid of two columns and three rows of cells. Problem text goes through gyou2, a
' small typesetter that reads marker characters for fractions, roots, powers, brackets and
' plus-minus signs and wraps lines by width. Figure problems are first drawn by the Zukei routines
' into the shared scratch bitmap pic and then copied into their cell. The fonts in fonttype1 to
' fonttype3 must be set before any text is laid out, and printing uses whatever image PictureBox1
' holds at that moment.
Imports System.Drawing.Printing
Imports System.DBNull
Public Class Form56
    Dim memoryImage As Bitmap
    Public canvas As New Bitmap(1300, 1935)
    Public gc As Graphics = Graphics.FromImage(canvas)
    ''' <summary>
    ''' The page bitmap: Load draws every problem here through g and then hands it to PictureBox1,
    ''' which is what printing and clipboard copy read.
    ''' </summary>
    Dim img As New Bitmap(1300, 1935)
    Dim g As Graphics = Graphics.FromImage(img)
    Dim img2 As New Bitmap(600, 600)
    Dim g2 As Graphics = Graphics.FromImage(img2)
    ''' <summary>
    ''' Smaller drawing surface that kakko and gyou23 draw into through g3, using the same layout
    ''' rules that gyou2 applies to the page.
    ''' </summary>
    Dim img3 As New Bitmap(300, 600)
    Dim g3 As Graphics = Graphics.FromImage(img3)
    Dim img4 As New Bitmap(600, 600)
    Dim g4 As Graphics = Graphics.FromImage(img4)
    ''' <summary>
    ''' Scratch figure bitmap. Each Zukei routine clears it to white and redraws it, so Load must
    ''' copy it into the page before the next Zukei call overwrites it.
    ''' </summary>
    Dim pic As New Bitmap(600, 600)
    Dim pg As Graphics = Graphics.FromImage(pic)

    ''' <summary>
    ''' Font pool. Load copies one main font, one small font and one italic Latin font from here
    ''' into fonttype1 to fonttype3; sizes are in points.
    ''' </summary>
    Dim fntcm As New System.Drawing.Font("Times New Roman", 23)
    Dim fnts As New System.Drawing.Font("ＭＳ Ｐ明朝", 16)
    Dim fnt As New System.Drawing.Font("ＭＳ 明朝", 20)
    Dim fntb As New System.Drawing.Font("ＭＳ 明朝", 20, FontStyle.Bold)
    Dim fntn As New System.Drawing.Font("ＭＳ 明朝", 20, FontStyle.Italic)
    Dim fnti As New System.Drawing.Font("ＭＳ 明朝", 20, FontStyle.Italic)
    Dim fntc As New System.Drawing.Font("Times New Roman", 26)
    Dim fntcc As New System.Drawing.Font("Times New Roman", 22, FontStyle.Italic)
    Dim fntccb As New System.Drawing.Font("Times New Roman", 22, FontStyle.Bold Or FontStyle.Italic)
    Dim fntg As New System.Drawing.Font("ＭＳ 明朝", 16)
    Dim fntgi As New System.Drawing.Font("ＭＳ 明朝", 16, FontStyle.Italic)
    Dim fntge As New System.Drawing.Font("Times New Roman", 16, FontStyle.Italic)
    Dim fnt1 As New System.Drawing.Font("ＭＳ Ｐゴシック", 20)
    Dim fntt As New System.Drawing.Font("ＭＳ Ｐゴシック", 12)
    Dim fnttb As New System.Drawing.Font("ＭＳ Ｐゴシック", 12, FontStyle.Bold)
    Dim fnte As New System.Drawing.Font("Times New Roman", 32, FontStyle.Italic)

    ''' <summary>
    ''' pen1b draws fraction bars, root overlines and arcs in the text layout; pen2b draws the lines
    ''' of the figures.
    ''' </summary>
    Dim pen1b As New Pen(Color.Black, 1)
    Dim pen2b As New Pen(Color.Black, 2)
    Dim pen3b As New Pen(Color.Black, 3)
    Dim pen4b As New Pen(Color.Black, 4)
    Dim hpen As New Pen(Color.Black, 1)
    Dim npen As New Pen(Color.Black, 1)
    Dim pen1r As New Pen(Color.Red, 1)
    Dim rnd As New System.Random()
    ''' <summary>
    ''' Vertical offset of each text block. Index n is problem n's main text, and 10+n, 20+n and
    ''' 30+n are its sub-items (1) to (3). Load fills indexes 1 to 100.
    ''' </summary>
    Public moniti(100) As Integer
    ''' <summary>
    ''' Figure parameters stored as text. Load reads indexes 10+n, 20+n and 30+n with Integer.Parse,
    ''' so those entries must hold integer text or loading throws a FormatException.
    ''' </summary>
    Public monkotas(100) As String
    ''' <summary>
    ''' Problem texts in gyou2 markup, indexed like moniti. Load copies only indexes 1 to 100; index
    ''' 10+n also serves as a numeric parameter for the grid-with-point figure.
    ''' </summary>
    Public mondai(120) As String
    ''' <summary>
    ''' fonttype1 is the main text font, fonttype2 the small font for raised digits, and fonttype3
    ''' the italic font for Latin letters. Load assigns all three before any layout call.
    ''' </summary>
    Dim fonttype1 As Font
    Dim fonttype2 As Font
    Dim fonttype3 As Font
    ''' <summary>
    ''' Load's loop declares its own monnum, so running that loop leaves this field unchanged.
    ''' </summary>
    Public monnum As Integer
    ''' <summary>
    ''' Layout kind per problem. The values are strings but are matched against numeric Select Case
    ''' ranges in Load, so each must convert to a number.
    ''' </summary>
    Public za(100) As String

    ''' <summary>
    ''' Byte count of the string in Shift_JIS. gyou2 compares it with the character count to tell
    ''' half-width characters (1 byte, e.g. "A" gives 1) from full-width ones (2 bytes, e.g. "あ"
    ''' gives 2).
    ''' </summary>
    Public Shared Function LenB(ByVal stTarget As String) As Integer
        Return System.Text.Encoding.GetEncoding("Shift_JIS").GetByteCount(stTarget)
    End Function
    ''' <summary>
    ''' Returns the last iLength characters, or the whole string when iLength is larger, e.g.
    ''' sRight("abc", 5) gives "abc". A negative iLength makes Substring throw.
    ''' </summary>
    Public Shared Function sRight(ByVal stTarget As String, ByVal iLength As Integer) As String
        '文字列を右から取得
        If iLength <= stTarget.Length Then
            Return stTarget.Substring(stTarget.Length - iLength)
        Else
            Return stTarget
        End If
    End Function

    ''' <summary>
    ''' Returns the first iLength characters, or the whole string when iLength exceeds its length,
    ''' e.g. sLeft("abc", 2) gives "ab".
    ''' </summary>
    Public Shared Function sLeft(ByVal stTarget As String, ByVal iLength As Integer) As String
        '文字列を左から取得
        If iLength <= stTarget.Length Then
            Return stTarget.Substring(0, iLength)
        Else
            Return stTarget
        End If
    End Function

    ''' <summary>
    ''' Shows the print dialog and then the page setup dialog for the same PrintDocument, and prints
    ''' only if both return OK. pd_PrintPage does the drawing.
    ''' </summary>
    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        ''PrintDocument印刷用オブジェクトの作成
        Dim pd As New PrintDocument()
        ''イベント・ハンドラの追加
        AddHandler pd.PrintPage, New PrintPageEventHandler(AddressOf pd_PrintPage)
        ''印刷ダイアログの作成
        Dim dgPrint As New PrintDialog()
        ''ダイアログが印刷ダイアログで開くよう設定
        dgPrint.Document = pd
        ''「ページ設定」ダイアログボックス作成
        Dim dgSetting As New PageSetupDialog
        dgSetting.Document = pd
        ' Margins are in hundredths of an inch, so 150 means 1.5 inches on each side. They are set
        ' before the setup dialog opens, so it starts with these values.
        dgSetting.PageSettings.Margins.Top = 150
        dgSetting.PageSettings.Margins.Bottom = 150
        dgSetting.PageSettings.Margins.Right = 150
        dgSetting.PageSettings.Margins.Left = 150
        'OKがおされたら
        If dgPrint.ShowDialog() = Windows.Forms.DialogResult.OK Then
            'ページ設定
            If dgSetting.ShowDialog() = Windows.Forms.DialogResult.OK Then
                '印刷の実行
                pd.Print()
            End If
        End If

    End Sub
    ''' <summary>
    ''' Stretches the whole worksheet image into the margin rectangle on a single page, so the
    ''' 1300×1935 proportions follow the shape of that rectangle. PictureBox1.Image must already be
    ''' set by Load, or DrawImage throws.
    ''' </summary>
    Private Sub pd_PrintPage(ByVal sender As System.Object, ByVal e As PrintPageEventArgs)
        ''余白の範囲に印刷する
        Dim rtPict As Rectangle = e.MarginBounds
        e.Graphics.DrawImage(PictureBox1.Image, rtPict)
        ''複数のページがある場合はTrueを設定
        e.HasMorePages = False
    End Sub
    ''' <summary>
    ''' Draws a "{" brace scaled to height bai on g3. The glyph is rendered into a white 30×60 tile,
    ''' which is then stretched to 30×bai. The −10/−13 shift moves the tile so the glyph sits near
    ''' (xx, yy).
    ''' </summary>
    Sub kakko(ByVal xx As Integer, ByVal yy As Integer, ByVal bai As Integer) 'かっこの作製
        ' These locals hide the img2 and g2 fields, so the tile is private to each call and is
        ' disposed at the end of it.
        Dim img2 As New Bitmap(30, 60)
        Dim g2 As Graphics = Graphics.FromImage(img2)
        g2.FillRectangle(Brushes.White, 0, 0, 30, 60)
        g2.DrawString("{", fntc, Brushes.Black, 0, 0)
        g3.DrawImage(img2, xx - 10, yy - 13, 30, bai)
        g2.Dispose()
        img2.Dispose()
    End Sub

    ''' <summary>
    ''' Same as kakko, but draws the stretched brace onto the page surface g instead of g3.
    ''' </summary>
    Sub gkakko(ByVal xx As Integer, ByVal yy As Integer, ByVal bai As Integer) 'かっこの作製
        Dim img2 As New Bitmap(30, 60)
        Dim g2 As Graphics = Graphics.FromImage(img2)
        g2.FillRectangle(Brushes.White, 0, 0, 30, 60)
        g2.DrawString("{", fntc, Brushes.Black, 0, 0)
        g.DrawImage(img2, xx - 10, yy - 13, 30, bai)
        g2.Dispose()
        img2.Dispose()
    End Sub
    ''' <summary>
    ''' Typesets st on the page starting at (xx, yy). Each pass reads the first character of st and
    ''' then removes it. s1 is the pen's x offset in pixels, and s2 counts width units: 1 for a
    ''' half-width character, 2 for a full-width one. The line wraps once s2 reaches 2×su or s1
    ''' passes 27×su, moving down 40 px each time. The loop count is fixed at the length st has on
    ''' entry, so constructs that consume several characters append padding spaces to keep enough
    ''' characters for the remaining passes.
    ''' </summary>
    Sub gyou2(ByVal xx As Integer, ByVal yy As Integer, ByVal st As String, ByVal su As Integer)
        Dim img11 As New Bitmap(50, 100)
        Dim g11 As Graphics = Graphics.FromImage(img11)
        Dim fla As Boolean = False
        Dim i1, i2, i4, s1, s2, s3, s4, s5, lef, lef2, lef4, lef5, i5, stl As Integer
        Dim spst1, spst2, spst3, spst4, spst5 As String
        i2 = 40
        yy += 12
        s1 = 0
        s2 = 0
        For j = 1 To st.Length
            ' Þ and Ý draw nothing and advance nothing. They only switch fla, which lowers plain
            ' denominator characters by 4 px when True.
            If Microsoft.VisualBasic.Left(st, 1) = "Þ" Then
                fla = True
            ElseIf Microsoft.VisualBasic.Left(st, 1) = "Ý" Then
                fla = False
            ElseIf Microsoft.VisualBasic.Left(st, 1) >= "a" And Microsoft.VisualBasic.Left(st, j) < "{" Then
                ' Lowercase Latin letters use the italic fonttype3 and advance 15 px, or 22 px for
                ' the wider m and w.
                g.DrawString(Microsoft.VisualBasic.Left(st, 1), fonttype3, Brushes.Black, xx + s1, yy - 6 + 2)
                If Microsoft.VisualBasic.Left(st, 1) = "m" Or Microsoft.VisualBasic.Left(st, 1) = "w" Then
                    s1 += 22
                Else
                    s1 += 15
                End If
                s2 += 1
            ElseIf Microsoft.VisualBasic.Left(st, 1) = "~" Then
                ' ~ and ¡ draw a small 3 or 4 in fonttype2 at the text line's top. ^ does the same
                ' with 2, while Ò and Ó draw their digit 12 px higher.
                g.DrawString("3", fonttype2, Brushes.Black, xx + s1 + 3, yy)
                s1 += 12
                s2 += 1
            ElseIf Microsoft.VisualBasic.Left(st, 1) = "¡" Then
                g.DrawString("4", fonttype2, Brushes.Black, xx + s1 + 3, yy)
                s1 += 12
                s2 += 1
            ElseIf Microsoft.VisualBasic.Left(st, 1) = "Í" Then
                ' Brackets (Í, Ì, Ú, Ù draw (, ), { and }) are rendered into the white 50×100 tile
                ' and drawn into a 50×200 box. This doubles their height so they span taller
                ' content such as fractions. The white tile also covers whatever lies beneath it.
                g11.FillRectangle(Brushes.White, 0, 0, 50, 100)
                g11.DrawString("(", fonttype1, Brushes.Black, -7, 0)
                g.DrawImage(img11, xx + s1 + 5, yy - 12, 50, 200)
                s1 += 11
                s2 += 1
            ElseIf Microsoft.VisualBasic.Left(st, 1) = "Ì" Then
                g11.FillRectangle(Brushes.White, 0, 0, 50, 100)
                g11.DrawString(")", fonttype1, Brushes.Black, -4, 0)
                g.DrawImage(img11, xx + s1 + 3, yy - 12, 50, 200)
                s1 += 14 - 5 + 3
                s2 += 1
            ElseIf Microsoft.VisualBasic.Left(st, 1) = "Ú" Then
                g11.FillRectangle(Brushes.White, 0, 0, 50, 100)
                g11.DrawString("{", fonttype1, Brushes.Black, -7, 0)
                g.DrawImage(img11, xx + s1 + 5, yy - 12, 50, 200)
                s1 += 11
                s2 += 1
            ElseIf Microsoft.VisualBasic.Left(st, 1) = "Ù" Then
                g11.FillRectangle(Brushes.White, 0, 0, 50, 100)
                g11.DrawString("}", fonttype1, Brushes.Black, -4, 0)
                g.DrawImage(img11, xx + s1 + 3, yy - 12, 50, 200)
                s1 += 14 - 5 + 3
                s2 += 1
            ElseIf Microsoft.VisualBasic.Left(st, 1) = "&" Then
                ' &text& draws a root: √, then the text 19 px to its right, then an overline over
                ' the last len×16 px of the advance. For "&ab&" the advance is 2×16+24 = 56 px. A
                ' closing & must follow, or IndexOf returns −1 and Left fails.
                st = st.Remove(0, 1) + "   "
                lef = st.IndexOf("&")
                spst2 = Microsoft.VisualBasic.Left(st, lef)
                spst3 = ""
                For i8 As Integer = 1 To spst2.Length + 2
                    spst3 += " "
                Next
                ' After this Remove, st starts with the closing marker, which the removal at the
                ' end of the pass drops. The spaces appended here and above keep st long enough
                ' for the fixed pass count, and the leftover passes draw them as 14 px blanks.
                st = st.Remove(0, lef) + spst3
                g.DrawString("√", fonttype1, Brushes.Black, xx + s1 + 3, yy)
                g.DrawString(spst2, fonttype1, Brushes.Black, xx + s1 + 3 + 19, yy)
                s1 += spst2.Length * 16 + 24
                s2 += spst2.Length + 1
                g.DrawLine(pen1b, xx + s1 - spst2.Length * 16, yy + 1, xx + s1, yy + 1)
            ElseIf Microsoft.VisualBasic.Left(st, 1) = "@" Then
                ' @text@ draws the enclosed run as one string in fonttype1 and advances 16 px per
                ' character, without interpreting any markers inside it.
                st = st.Remove(0, 1) + "   "
                lef = st.IndexOf("@")
                spst2 = Microsoft.VisualBasic.Left(st, lef)
                spst3 = ""
                For i8 As Integer = 1 To spst2.Length + 2
                    spst3 += " "
                Next
                st = st.Remove(0, lef) + spst3
                g.DrawString(spst2, fonttype1, Brushes.Black, xx + s1 + 3, yy)
                s1 += spst2.Length * 16
                s2 += spst2.Length
            ElseIf Microsoft.VisualBasic.Left(st, 1) = "¢" Then
                ' ¢text¢ draws the run like @ and adds a 24×10 arc over it. The arc spans 185° to
                ' 355° (GDI+ angles run clockwise), so it is the upper half of the ellipse,
                ' centred near the middle of the run.
                st = st.Remove(0, 1) + "   "
                lef = st.IndexOf("¢")
                spst2 = Microsoft.VisualBasic.Left(st, lef)
                spst3 = ""
                For i8 As Integer = 1 To spst2.Length + 2
                    spst3 += " "
                Next
                st = st.Remove(0, lef) + spst3
                g.DrawString(spst2, fonttype1, Brushes.Black, xx + s1 + 3, yy)
                s1 += spst2.Length * 16
                s2 += spst2.Length
                g.DrawArc(pen1b, xx + s1 - spst2.Length * 8 - 8, yy - 2, 24, 10, 185, 170)
            ElseIf Microsoft.VisualBasic.Left(st, 1) = "Æ" Then
                ' Æ stacks "+" over "-", 10 px apart, to form a plus-minus sign and advances 17
                ' px.
                g.DrawString("+", fonttype1, Brushes.Black, xx + s1 + 3, yy - 2)
                g.DrawString("-", fonttype1, Brushes.Black, xx + s1 + 3, yy + 8)
                s1 += 17
                s2 += 1
            ElseIf Microsoft.VisualBasic.Left(st, 1) = "^" Then
                g.DrawString("2", fonttype2, Brushes.Black, xx + s1 + 3, yy)
                s1 += 12
                s2 += 1
            ElseIf Microsoft.VisualBasic.Left(st, 1) = "Ò" Then
                g.DrawString("2", fonttype2, Brushes.Black, xx + s1 + 3, yy - 12)
                s1 += 12
                s2 += 1
            ElseIf Microsoft.VisualBasic.Left(st, 1) = "Ó" Then
                g.DrawString("3", fonttype2, Brushes.Black, xx + s1 + 3, yy - 12)
                s1 += 12
                s2 += 1
            ElseIf Microsoft.VisualBasic.Left(st, 1) = "#" Then
                ' #num/den# is a fraction. The numerator is taken up to "/" and the denominator up
                ' to the closing "#". Both separators must be present, or IndexOf gives −1 and
                ' Left throws. The padding keeps st longer than the passes that remain.
                st = st.Remove(0, 1) + "  "
                lef = st.IndexOf("/")
                spst2 = Microsoft.VisualBasic.Left(st, lef)
                st = st.Remove(0, lef + 1) + "                   　  "
                lef = st.IndexOf("#")
                spst3 = Microsoft.VisualBasic.Left(st, lef)
                st = st.Remove(0, lef) + "                    　 "
                s1 += 2
                ' A numerator of exactly "0" is drawn as a lone 0, and a denominator of exactly
                ' "1" draws only the numerator, so neither produces a stacked fraction.
                If spst2 = "0" Then
                    g.DrawString("0", fonttype1, Brushes.Black, xx + s1, yy)
                    s1 += 15
                    s2 += 1
                ElseIf spst3 = "1" Then
                    g.DrawString(spst2, fonttype1, Brushes.Black, xx + s1, yy)
                    s1 += spst2.Length * 15
                    s2 += spst2.ToString.Length
                Else
                    ' Denominator longer: the numerator is shifted right by i4 = 7 px per extra
                    ' character to centre it. For "#1/12#", i4 = 7, the bar is 2×13+5 = 31 px, and
                    ' the pen advances 31+12 = 43 px with 3 width units.
                    If spst2.ToString.Length < spst3.ToString.Length Then
                        i4 = (spst3.ToString.Length - spst2.ToString.Length) * 7
                        lef2 = xx + s1 + 5
                        s3 = 0
                        s4 = 0
                        lef5 = 0
                        s5 = 0
                        lef4 = 0
                        For q As Integer = 0 To spst2.Length - 1
                            ' A √ in the numerator records where its overline starts (stl) and how
                            ' many characters follow it (i5). The overline ends at lef4, just past
                            ' the last + or − that follows the root, or else spans about 15 px per
                            ' remaining character.
                            If spst2.Substring(q, 1) = "√" Then
                                g.DrawString("√", fonttype1, Brushes.Black, lef2 + i4, yy - 12)
                                s4 = lef2 + 15 + 5
                                lef2 += 15 + 2
                                s3 = 6
                                s5 = 2
                                stl = lef2
                                i5 = spst2.Length - spst2.IndexOf("√")
                            ElseIf spst2.Substring(q, 1) = "Æ" Then
                                g.DrawString("+", fonttype1, Brushes.Black, lef2 + i4, yy - 14)
                                g.DrawString("-", fonttype1, Brushes.Black, lef2 + i4, yy - 4)
                                lef2 += 14
                            ElseIf spst2.Substring(q, 1) = "^" Then
                                g.DrawString("2", fonttype2, Brushes.Black, lef2 + i4 + 4, yy - 12)
                                lef2 += 10
                            ElseIf spst2.Substring(q, 1) >= "a" And spst2.Substring(q, 1) <= "z" Then
                                g.DrawString(spst2.Substring(q, 1), fonttype3, Brushes.Black, lef2 + i4, yy - 12 - 5 + 2)
                                lef2 += 14
                            Else
                                g.DrawString(spst2.Substring(q, 1), fonttype1, Brushes.Black, lef2 + i4, yy - 12)
                                lef2 += 14
                            End If
                            If s3 = 6 Then
                                If spst2.Substring(q, 1) = "+" Or spst2.Substring(q, 1) = "-" Then
                                    lef4 = lef2 + 5 - 14
                                End If
                            End If
                        Next
                        If spst2.IndexOf("√") >= 0 Then
                            g.DrawLine(pen1b, stl + i4, yy - 11, If(lef4 > 0, lef4 + i4, stl + i4 + 15 * i5 - 7), yy - 11)
                        End If
                        For r As Integer = 0 To spst3.Length - 1
                            If spst3.Substring(r, 1) >= "a" And spst3.Substring(r, 1) <= "z" Then
                                ' The denominator row sits 23 px below the numerator, and the bar
                                ' is drawn between them at yy+13. ß and á add a root with a 10 px
                                ' or 25 px overline and set fla, which lowers the plain characters
                                ' after them.
                                g.DrawString(spst3.Substring(r, 1), fonttype3, Brushes.Black, xx + s1 + 5 + 15 * r, 23 + yy - 12 - 5 + 2)
                            ElseIf spst3.Substring(r, 1) = "^" Then
                                g.DrawString("2", fonttype2, Brushes.Black, xx + s1 + 5 + 15 * r, 23 + yy - 12 + 2)
                            ElseIf spst3.Substring(r, 1) = "ß" Then
                                g.DrawString("√", fonttype1, Brushes.Black, xx + s1 + 5 + 15 * r, 23 + yy - 8)
                                fla = True
                                g.DrawLine(pen1b, xx + s1 + 15 + 15 * (r + 1), 25 + yy - 9, xx + s1 + 15 + 15 * (r + 1) + 10, 25 + yy - 9)
                            ElseIf spst3.Substring(r, 1) = "á" Then
                                g.DrawString("√", fonttype1, Brushes.Black, xx + s1 + 5 + 15 * r, 23 + yy - 8)
                                fla = True
                                g.DrawLine(pen1b, xx + s1 + 15 + 15 * (r + 1), 25 + yy - 9, xx + s1 + 15 + 15 * (r + 1) + 25, 25 + yy - 9)
                            Else
                                If fla = False Then
                                    g.DrawString(spst3.Substring(r, 1), fonttype1, Brushes.Black, xx + s1 + 5 + 15 * r, 23 + yy - 12)
                                Else
                                    g.DrawString(spst3.Substring(r, 1), fonttype1, Brushes.Black, xx + s1 + 5 + 15 * r, 23 + yy - 8)
                                End If
                            End If
                        Next
                        i1 = spst3.ToString.Length * 13 + 5
                        g.DrawLine(pen1b, xx + s1 + 5, 25 + yy - 12, xx + s1 + i1 + 13, 25 + yy - 12)
                        s1 += i1 + 7 + 5
                        s2 += spst3.ToString.Length + 1
                    Else
                        ' Numerator as long or longer: here i4 shifts the denominator instead. s3
                        ' adds 6 px of width when the numerator contains √, and s5 shifts the
                        ' denominator 2 px further.
                        i4 = (spst2.ToString.Length - spst3.ToString.Length) * 7
                        lef2 = xx + s1 + 5
                        s3 = 0
                        s4 = 0
                        lef5 = 0
                        s5 = 0
                        lef4 = 0
                        For q As Integer = 0 To spst2.Length - 1
                            If spst2.Substring(q, 1) = "√" Then
                                g.DrawString("√", fonttype1, Brushes.Black, lef2, yy - 12)
                                s4 = lef2 + 15 + 5
                                lef2 += 15 + 2
                                s3 = 6
                                s5 = 2
                            ElseIf spst2.Substring(q, 1) = "Æ" Then
                                g.DrawString("+", fonttype1, Brushes.Black, lef2, yy - 14)
                                g.DrawString("-", fonttype1, Brushes.Black, lef2, yy - 4)
                                lef2 += 14
                            ElseIf spst2.Substring(q, 1) = "^" Then
                                g.DrawString("2", fonttype2, Brushes.Black, lef2 + 4, yy - 12)
                                lef2 += 10
                            ElseIf spst2.Substring(q, 1) >= "a" And spst2.Substring(q, 1) <= "z" Then
                                g.DrawString(spst2.Substring(q, 1), fonttype3, Brushes.Black, lef2, yy - 12 - 5 + 2)
                                lef2 += 14
                            Else
                                g.DrawString(spst2.Substring(q, 1), fonttype1, Brushes.Black, lef2, yy - 12)
                                lef2 += 14
                            End If
                            If s3 = 6 Then
                                If spst2.Substring(q, 1) = "+" Or spst2.Substring(q, 1) = "-" Then
                                    lef4 = lef2 + 5 - 14
                                End If
                            End If
                        Next
                        ' Overline for a root in the numerator. It stops at the last + or − after
                        ' the root when one lies within the drawn run, otherwise it extends to
                        ' just past the end of the numerator.
                        If s3 = 6 Then
                            lef5 = lef2 + 5
                            If lef5 > lef4 And lef4 > 0 Then
                                g.DrawLine(pen1b, s4, yy - 11, lef4, yy - 11)
                            Else
                                g.DrawLine(pen1b, s4, yy - 11, lef5, yy - 11)
                            End If
                        End If
                        For r As Integer = 0 To spst3.Length - 1
                            If spst3.Substring(r, 1) >= "a" And spst3.Substring(r, 1) <= "z" Then
                                g.DrawString(spst3.Substring(r, 1), fonttype3, Brushes.Black, xx + s1 + 5 + i4 + s5 + 15 * r, 23 + yy - 12 - 5 + 2)
                            ElseIf spst3.Substring(r, 1) = "^" Then
                                g.DrawString("2", fonttype2, Brushes.Black, xx + s1 + 5 + i4 + s5 + 15 * r, 23 + yy - 12 + 2)
                            ElseIf spst3.Substring(r, 1) = "ß" Then
                                g.DrawString("√", fonttype1, Brushes.Black, xx + s1 + 5 + i4 + s5 + 15 * r, 23 + yy - 8)
                                fla = True
                                g.DrawLine(pen1b, xx + s1 + 15 + i4 + s5 + 15 * (r + 1), 25 + yy - 9, xx + s1 + 15 + i4 + s5 + 15 * (r + 1) + 10, 25 + yy - 9)
                            ElseIf spst3.Substring(r, 1) = "á" Then
                                g.DrawString("√", fonttype1, Brushes.Black, xx + s1 + 5 + i4 + s5 + 15 * r, 23 + yy - 8)
                                fla = True
                                g.DrawLine(pen1b, xx + s1 + 15 + i4 + s5 + 15 * (r + 1), 25 + yy - 9, xx + s1 + 15 + i4 + s5 + 15 * (r + 1) + 25, 25 + yy - 9)
                            Else
                                If fla = False Then
                                    g.DrawString(spst3.Substring(r, 1), fonttype1, Brushes.Black, xx + s1 + 5 + i4 + s5 + 15 * r, 23 + yy - 12)
                                Else
                                    g.DrawString(spst3.Substring(r, 1), fonttype1, Brushes.Black, xx + s1 + 5 + i4 + s5 + 15 * r, 23 + yy - 8)
                                End If
                            End If
                        Next
                        ' Bar and advance follow the numerator width: 14 px per character plus 5.
                        ' For "#12/5#" the bar is 33 px, and the pen advances 33+7+s3 px.
                        i1 = spst2.ToString.Length * 14 + 5
                        g.DrawLine(pen1b, xx + s1 + 5, 25 + yy - 12, xx + s1 + i1 + 7 + s3, 25 + yy - 12)
                        s1 += i1 + 7 + 5 + s3 - 5
                        s2 += spst2.ToString.Length + 1
                    End If
                End If
            Else
                ' Every other character is drawn in fonttype1. Single-byte characters advance 14
                ' px and 1 unit, double-byte ones 28 px and 2 units. The degree sign, when it
                ' reaches this branch, advances only 12 px but still counts 2 units.
                g.DrawString(Microsoft.VisualBasic.Left(st, 1), fonttype1, Brushes.Black, xx + s1, yy)
                If Microsoft.VisualBasic.Left(st, 1).Length = LenB(Microsoft.VisualBasic.Left(st, 1)) Then
                    s1 += 14
                    s2 += 1
                Else
                    If Microsoft.VisualBasic.Left(st, 1) = "°" Then
                        s1 += 12
                    Else
                        s1 += 28
                    End If
                    s2 += 2
                End If
            End If
            ' With su = 20 the line breaks at 40 units or past 540 px, and with su = 18 at 36
            ' units or past 486 px. If the next character is a comma or full stop, it is drawn at
            ' the end of this line, so it never starts the next one.
            If s2 >= su * 2 Or s1 > 27 * su Then
                If Microsoft.VisualBasic.Mid(st, 2, 1) = "。" Or Microsoft.VisualBasic.Mid(st, 2, 1) = "，" Or Microsoft.VisualBasic.Mid(st, 2, 1) = "," Or Microsoft.VisualBasic.Mid(st, 2, 1) = "｡" Then
                    g.DrawString(Microsoft.VisualBasic.Mid(st, 2, 1), fonttype1, Brushes.Black, xx + s1, yy)
                    ' Appending one space and removing the current character brings the
                    ' punctuation to the front, where the removal at the end of the pass drops it.
                    ' Both characters are used up in one pass, and the added space keeps the pass
                    ' count covered.
                    st += " "
                    st = st.Remove(0, 1)
                End If
                lef = s1
                s2 = 0
                yy += i2
                s1 = 0
            End If
            st = st.Remove(0, 1)
        Next
        g11.Dispose()
        img11.Dispose()
    End Sub
    ''' <summary>
    ''' Same typesetter as gyou2, drawing onto g3 instead of the page. It has no Þ/Ý switch, and its
    ''' denominators handle only lowercase letters and plain characters, with no ^ or root markers.
    ''' </summary>
    Sub gyou23(ByVal xx As Integer, ByVal yy As Integer, ByVal st As String, ByVal su As Integer)
        Dim img11 As New Bitmap(50, 100)
        Dim g11 As Graphics = Graphics.FromImage(img11)
        Dim i1, i2, i4, s1, s2, s3, s4, s5, lef, lef2, lef4, lef5, i5, stl As Integer
        Dim spst1, spst2, spst3, spst4, spst5 As String
        i2 = 40
        yy += 12
        s1 = 0
        s2 = 0
        For j = 1 To st.Length
            If Microsoft.VisualBasic.Left(st, 1) >= "a" And Microsoft.VisualBasic.Left(st, 1) <= "z" Then
                g3.DrawString(Microsoft.VisualBasic.Left(st, 1), fonttype3, Brushes.Black, xx + s1, yy - 6 + 2)
                If Microsoft.VisualBasic.Left(st, 1) = "m" Or Microsoft.VisualBasic.Left(st, 1) = "w" Then
                    s1 += 22
                Else
                    s1 += 15
                End If
                s2 += 1
            ElseIf Microsoft.VisualBasic.Left(st, 1) = "~" Then
                g3.DrawString("3", fonttype2, Brushes.Black, xx + s1 + 3, yy)
                s1 += 12
                s2 += 1
            ElseIf Microsoft.VisualBasic.Left(st, 1) = "¡" Then
                g3.DrawString("4", fonttype2, Brushes.Black, xx + s1 + 3, yy)
                s1 += 12
                s2 += 1
            ElseIf Microsoft.VisualBasic.Left(st, 1) = "Í" Then
                g11.FillRectangle(Brushes.White, 0, 0, 50, 100)
                g11.DrawString("(", fonttype1, Brushes.Black, -7, 0)
                g3.DrawImage(img11, xx + s1 + 5, yy - 12, 50, 200)
                s1 += 11
                s2 += 1
            ElseIf Microsoft.VisualBasic.Left(st, 1) = "Ì" Then
                g11.FillRectangle(Brushes.White, 0, 0, 50, 100)
                g11.DrawString(")", fonttype1, Brushes.Black, -4, 0)
                g3.DrawImage(img11, xx + s1 + 3, yy - 12, 50, 200)
                s1 += 14 - 5 + 3
                s2 += 1
            ElseIf Microsoft.VisualBasic.Left(st, 1) = "Ú" Then
                g11.FillRectangle(Brushes.White, 0, 0, 50, 100)
                g11.DrawString("{", fonttype1, Brushes.Black, -7, 0)
                g3.DrawImage(img11, xx + s1 + 5, yy - 12, 50, 200)
                s1 += 11
                s2 += 1
            ElseIf Microsoft.VisualBasic.Left(st, 1) = "Ù" Then
                g11.FillRectangle(Brushes.White, 0, 0, 50, 100)
                g11.DrawString("}", fonttype1, Brushes.Black, -4, 0)
                g3.DrawImage(img11, xx + s1 + 3, yy - 12, 50, 200)
                s1 += 14 - 5 + 3
                s2 += 1
            ElseIf Microsoft.VisualBasic.Left(st, 1) = "&" Then
                st = st.Remove(0, 1) + "   "
                lef = st.IndexOf("&")
                spst2 = Microsoft.VisualBasic.Left(st, lef)
                spst3 = ""
                For i8 As Integer = 1 To spst2.Length + 2
                    spst3 += " "
                Next
                st = st.Remove(0, lef) + spst3
                g3.DrawString("√", fonttype1, Brushes.Black, xx + s1 + 3, yy)
                g3.DrawString(spst2, fonttype1, Brushes.Black, xx + s1 + 3 + 19, yy)
                s1 += spst2.Length * 16 + 24
                s2 += spst2.Length + 1
                g3.DrawLine(pen1b, xx + s1 - spst2.Length * 16, yy + 1, xx + s1, yy + 1)
            ElseIf Microsoft.VisualBasic.Left(st, 1) = "@" Then
                st = st.Remove(0, 1) + "   "
                lef = st.IndexOf("@")
                spst2 = Microsoft.VisualBasic.Left(st, lef)
                spst3 = ""
                For i8 As Integer = 1 To spst2.Length + 2
                    spst3 += " "
                Next
                st = st.Remove(0, lef) + spst3
                g3.DrawString(spst2, fonttype1, Brushes.Black, xx + s1 + 3, yy)
                s1 += spst2.Length * 16
                s2 += spst2.Length
            ElseIf Microsoft.VisualBasic.Left(st, 1) = "¢" Then
                st = st.Remove(0, 1) + "   "
                lef = st.IndexOf("¢")
                spst2 = Microsoft.VisualBasic.Left(st, lef)
                spst3 = ""
                For i8 As Integer = 1 To spst2.Length + 2
                    spst3 += " "
                Next
                st = st.Remove(0, lef) + spst3
                g3.DrawString(spst2, fonttype1, Brushes.Black, xx + s1 + 3, yy)
                s1 += spst2.Length * 16
                s2 += spst2.Length
                g3.DrawArc(pen1b, xx + s1 - spst2.Length * 8 - 8, yy - 2, 24, 10, 185, 170)
            ElseIf Microsoft.VisualBasic.Left(st, 1) = "Æ" Then
                g3.DrawString("+", fonttype1, Brushes.Black, xx + s1 + 3, yy - 2)
                g3.DrawString("-", fonttype1, Brushes.Black, xx + s1 + 3, yy + 8)
                s1 += 17
                s2 += 1
            ElseIf Microsoft.VisualBasic.Left(st, 1) = "^" Then
                g3.DrawString("2", fonttype2, Brushes.Black, xx + s1 + 3, yy)
                s1 += 12
                s2 += 1
            ElseIf Microsoft.VisualBasic.Left(st, 1) = "Ò" Then
                g3.DrawString("2", fonttype2, Brushes.Black, xx + s1 + 3, yy - 12)
                s1 += 12
                s2 += 1
            ElseIf Microsoft.VisualBasic.Left(st, 1) = "Ó" Then
                g3.DrawString("3", fonttype2, Brushes.Black, xx + s1 + 3, yy - 12)
                s1 += 12
                s2 += 1
            ElseIf Microsoft.VisualBasic.Left(st, 1) = "#" Then
                st = st.Remove(0, 1) + "  "
                lef = st.IndexOf("/")
                spst2 = Microsoft.VisualBasic.Left(st, lef)
                st = st.Remove(0, lef + 1) + "                   　  "
                lef = st.IndexOf("#")
                spst3 = Microsoft.VisualBasic.Left(st, lef)
                st = st.Remove(0, lef) + "                    　 "
                s1 += 2
                If spst2 = "0" Then
                    g3.DrawString("0", fonttype1, Brushes.Black, xx + s1, yy)
                    s1 += 15
                    s2 += 1
                ElseIf spst3 = "1" Then
                    g3.DrawString(spst2, fonttype1, Brushes.Black, xx + s1, yy)
                    s1 += spst2.Length * 15
                    s2 += spst2.ToString.Length
                Else
                    If spst2.ToString.Length < spst3.ToString.Length Then
                        i4 = (spst3.ToString.Length - spst2.ToString.Length) * 7
                        lef2 = xx + s1 + 5
                        s3 = 0
                        s4 = 0
                        lef5 = 0
                        s5 = 0
                        lef4 = 0
                        For q As Integer = 0 To spst2.Length - 1
                            If spst2.Substring(q, 1) = "√" Then
                                g3.DrawString("√", fonttype1, Brushes.Black, lef2 + i4, yy - 12)
                                s4 = lef2 + 15 + 5
                                lef2 += 15 + 2
                                s3 = 6
                                s5 = 2
                                stl = lef2
                                i5 = spst2.Length - spst2.IndexOf("√")
                            ElseIf spst2.Substring(q, 1) = "Æ" Then
                                g3.DrawString("+", fonttype1, Brushes.Black, lef2 + i4, yy - 14)
                                g3.DrawString("-", fonttype1, Brushes.Black, lef2 + i4, yy - 4)
                                lef2 += 14
                            ElseIf spst2.Substring(q, 1) = "^" Then
                                g3.DrawString("2", fonttype2, Brushes.Black, lef2 + i4 + 4, yy - 12)
                                lef2 += 10
                            ElseIf spst2.Substring(q, 1) >= "a" And spst2.Substring(q, 1) <= "z" Then
                                g3.DrawString(spst2.Substring(q, 1), fonttype3, Brushes.Black, lef2 + i4, yy - 12 - 5 + 2)
                                lef2 += 14
                            Else
                                g3.DrawString(spst2.Substring(q, 1), fonttype1, Brushes.Black, lef2 + i4, yy - 12)
                                lef2 += 14
                            End If
                            If s3 = 6 Then
                                If spst2.Substring(q, 1) = "+" Or spst2.Substring(q, 1) = "-" Then
                                    lef4 = lef2 + 5 - 14
                                End If
                            End If
                        Next
                        If spst2.IndexOf("√") >= 0 Then
                            g3.DrawLine(pen1b, stl + i4, yy - 11, If(lef4 > 0, lef4 + i4, stl + i4 + 15 * i5 - 7), yy - 11)
                        End If
                        For r As Integer = 0 To spst3.Length - 1
                            If spst3.Substring(r, 1) >= "a" And spst3.Substring(r, 1) <= "z" Then
                                g3.DrawString(spst3.Substring(r, 1), fonttype3, Brushes.Black, xx + s1 + 5 + 15 * r, 23 + yy - 12 - 5 + 2)
                            Else
                                g3.DrawString(spst3.Substring(r, 1), fonttype1, Brushes.Black, xx + s1 + 5 + 15 * r, 23 + yy - 12)
                            End If
                        Next
                        i1 = spst3.ToString.Length * 13 + 5
                        g3.DrawLine(pen1b, xx + s1 + 5, 25 + yy - 12, xx + s1 + i1 + 13, 25 + yy - 12)
                        s1 += i1 + 7 + 5
                        s2 += spst3.ToString.Length + 1
                    Else
                        i4 = (spst2.ToString.Length - spst3.ToString.Length) * 7
                        lef2 = xx + s1 + 5
                        s3 = 0
                        s4 = 0
                        lef5 = 0
                        s5 = 0
                        lef4 = 0
                        For q As Integer = 0 To spst2.Length - 1
                            If spst2.Substring(q, 1) = "√" Then
                                g3.DrawString("√", fonttype1, Brushes.Black, lef2, yy - 12)
                                s4 = lef2 + 15 + 5
                                lef2 += 15 + 2
                                s3 = 6
                                s5 = 2
                            ElseIf spst2.Substring(q, 1) = "Æ" Then
                                g3.DrawString("+", fonttype1, Brushes.Black, lef2, yy - 14)
                                g3.DrawString("-", fonttype1, Brushes.Black, lef2, yy - 4)
                                lef2 += 14
                            ElseIf spst2.Substring(q, 1) = "^" Then
                                g3.DrawString("2", fonttype2, Brushes.Black, lef2 + 4, yy - 12)
                                lef2 += 10
                            ElseIf spst2.Substring(q, 1) >= "a" And spst2.Substring(q, 1) <= "z" Then
                                g3.DrawString(spst2.Substring(q, 1), fonttype3, Brushes.Black, lef2, yy - 12 - 5 + 2)
                                lef2 += 14
                            Else
                                g3.DrawString(spst2.Substring(q, 1), fonttype1, Brushes.Black, lef2, yy - 12)
                                lef2 += 14
                            End If
                            If s3 = 6 Then
                                If spst2.Substring(q, 1) = "+" Or spst2.Substring(q, 1) = "-" Then
                                    lef4 = lef2 + 5 - 14
                                End If
                            End If
                        Next
                        If s3 = 6 Then
                            lef5 = lef2 + 5
                            If lef5 > lef4 And lef4 > 0 Then
                                g3.DrawLine(pen1b, s4, yy - 11, lef4, yy - 11)
                            Else
                                g3.DrawLine(pen1b, s4, yy - 11, lef5, yy - 11)
                            End If
                        End If
                        For r As Integer = 0 To spst3.Length - 1
                            If spst3.Substring(r, 1) >= "a" And spst3.Substring(r, 1) <= "z" Then
                                g3.DrawString(spst3.Substring(r, 1), fonttype3, Brushes.Black, xx + s1 + 5 + i4 + s5 + 15 * r, 23 + yy - 12 - 5 + 2)
                            Else
                                g3.DrawString(spst3.Substring(r, 1), fonttype1, Brushes.Black, xx + s1 + 5 + i4 + s5 + 15 * r, 23 + yy - 12)
                            End If
                        Next
                        i1 = spst2.ToString.Length * 14 + 5
                        g3.DrawLine(pen1b, xx + s1 + 5, 25 + yy - 12, xx + s1 + i1 + 7 + s3, 25 + yy - 12)
                        s1 += i1 + 7 + 5 + s3 - 5
                        s2 += spst2.ToString.Length + 1
                    End If
                End If
            Else
                g3.DrawString(Microsoft.VisualBasic.Left(st, 1), fonttype1, Brushes.Black, xx + s1, yy)
                If Microsoft.VisualBasic.Left(st, 1).Length = LenB(Microsoft.VisualBasic.Left(st, 1)) Then
                    s1 += 14
                    s2 += 1
                Else
                    If Microsoft.VisualBasic.Left(st, 1) = "°" Then
                        s1 += 12
                    Else
                        s1 += 28
                    End If
                    s2 += 2
                End If
            End If
            ' Same wrap rule as gyou2: 2×su width units or 27×su pixels, with trailing punctuation
            ' kept on the line it follows.
            If s2 >= su * 2 Or s1 > 27 * su Then
                If Microsoft.VisualBasic.Mid(st, 2, 1) = "。" Or Microsoft.VisualBasic.Mid(st, 2, 1) = "，" Or Microsoft.VisualBasic.Mid(st, 2, 1) = "," Or Microsoft.VisualBasic.Mid(st, 2, 1) = "｡" Then
                    g3.DrawString(Microsoft.VisualBasic.Mid(st, 2, 1), fonttype1, Brushes.Black, xx + s1, yy)
                    st += " "
                    st = st.Remove(0, 1)
                End If
                lef = s1
                s2 = 0
                yy += i2
                s1 = 0
            End If
            st = st.Remove(0, 1)
        Next
        g11.Dispose()
        img11.Dispose()
    End Sub
    ''' <summary>
    ''' After a Yes/No confirmation, puts PictureBox1's image on the clipboard. Passing True to
    ''' SetDataObject keeps the data on the clipboard after the application exits.
    ''' </summary>
    Private Sub PictureBox1_MouseClick(sender As Object, e As MouseEventArgs) Handles PictureBox1.MouseClick
        Dim result As DialogResult = MessageBox.Show("クリックボードにコピーしますか？",
                                                        "",
                                                        MessageBoxButtons.YesNo,
                                                        MessageBoxIcon.Information)
        If result = DialogResult.Yes Then

            Dim pb As PictureBox = PictureBox1 'PictureBoxを取得
            If pb.Image IsNot Nothing Then
                Clipboard.SetDataObject(pb.Image, True) 'クリップボードに図をコピーする
            End If
            pb = Nothing
            MessageBox.Show("クリックボードにコピーしました。") 'メッセージボックスを表示

        End If
    End Sub
    ''' <summary>
    ''' Draws a grid of x1 columns by x2 rows of points into pic, 70 px apart across and 50 px down,
    ''' starting at (100, 200). The bottom-left and top-right corners get labels. For x1=4, x2=3 the
    ''' lines span x 100–310 and y 200–300.
    ''' </summary>
    Sub Zukei1(ByVal x1 As Integer, ByVal x2 As Integer)
        pg.FillRectangle(Brushes.White, 0, 0, 600, 600)
        For n = 0 To x2 - 1
            pg.DrawLine(pen2b, 100, 200 + 50 * n, 100 + 70 * (x1 - 1), 200 + 50 * n)
        Next
        For n = 0 To x1 - 1
            pg.DrawLine(pen2b, 100 + 70 * n, 200, 100 + 70 * n, 200 + 50 * (x2 - 1))
        Next
        pg.DrawString("出発", fnt, Brushes.Black, 40, 200 + 50 * (x2 - 1))
        pg.DrawString("終点", fnt, Brushes.Black, 100 + 70 * (x1 - 1), 180)

    End Sub

    ''' <summary>
    ''' Draws a staircase of x1 steps that descends leftward from a 40 px landing at (500–540, 200).
    ''' Each step is a 20 px riser plus a 40 px tread. For x1=3 the risers are at x 500, 460 and
    ''' 420, and a short floor segment from x 370 to 380 at y 260 carries the label.
    ''' </summary>
    Sub Zukei2(ByVal x1 As Integer)
        pg.FillRectangle(Brushes.White, 0, 0, 600, 600)
        pg.DrawLine(pen2b, 500, 200, 540, 200)
        For n = 0 To x1 - 1
            pg.DrawLine(pen2b, 500 - 40 * n, 200 + n * 20, 500 - 40 * n, 220 + n * 20)
            pg.DrawLine(pen2b, 500 - 40 * n, 220 + n * 20, 500 - 40 * (n + 1), 220 + n * 20)
        Next
        pg.DrawLine(pen2b, 500 - 40 * (x1 - 1) - 50, 220 + (x1 - 1) * 20, 500 - 40 * x1, 220 + (x1 - 1) * 20)
        pg.DrawString("床", fnt, Brushes.Black, 500 - 40 * (x1 - 1) - 50, 220 + (x1 - 1) * 20)

    End Sub

    ''' <summary>
    ''' Same grid as Zukei1, plus an 8 px dot and the label Ａ at grid point (x4, x5). Columns count
    ''' from 1 at the left and rows from 1 at the top, so (1, 1) is (100, 200).
    ''' </summary>
    Sub Zukei3(ByVal x1 As Integer, ByVal x2 As Integer, ByVal x4 As Integer, ByVal x5 As Integer)
        pg.FillRectangle(Brushes.White, 0, 0, 600, 600)
        For n = 0 To x2 - 1
            pg.DrawLine(pen2b, 100, 200 + 50 * n, 100 + 70 * (x1 - 1), 200 + 50 * n)
        Next
        For n = 0 To x1 - 1
            pg.DrawLine(pen2b, 100 + 70 * n, 200, 100 + 70 * n, 200 + 50 * (x2 - 1))
        Next
        pg.FillEllipse(Brushes.Black, 100 + (x4 - 1) * 70 - 4, 200 + 50 * (x5 - 1) - 4, 8, 8)
        pg.DrawString("Ａ", fnt, Brushes.Black, 100 + (x4 - 1) * 70, 200 + 50 * (x5 - 1))
        pg.DrawString("出発", fnt, Brushes.Black, 40, 200 + 50 * (x2 - 1))
        pg.DrawString("終点", fnt, Brushes.Black, 100 + 70 * (x1 - 1), 180)

    End Sub

    ''' <summary>
    ''' Copies data from Form55, picks fonts, clears the page and lays out six problems before
    ''' showing the result. Every gyou2 call relies on fonttype1 to fonttype3 being assigned first.
    ''' </summary>
    Private Sub Form56_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Dim i1, ik, j1, i2, j2, j3, x2, x3, x4, x5 As Integer
        ' Checked selects the bold set (bold Mincho, bold small Gothic, bold italic Times);
        ' otherwise the regular set is used.
        If Form51.RadioButton1.Checked = True Then
            fonttype1 = fntb
            fonttype2 = fnttb
            fonttype3 = fntccb
        Else
            fonttype1 = fnt
            fonttype2 = fntt
            fonttype3 = fntcc
        End If
        ' Only indexes 1 to 100 are copied. Index 0 and mondai entries above 100 stay Nothing.
        For i2 = 1 To 100
            moniti(i2) = Form55.moniti(i2)
            monkotas(i2) = Form55.monkotas(i2)
            za(i2) = Form55.za(i2)
        Next

        For i3 = 1 To 100
            mondai(i3) = Form55.mondai(i3)
        Next

        ' Clearing the page to white first, so glyphs and lines are drawn on an opaque background.
        g.FillRectangle(Brushes.White, 0, 0, img.Width, img.Height)

        For monnum As Integer = 1 To 6
            ' j2 is the column's x offset (0 or 653) and j3 the row's y offset (0, 645 or 1290).
            ' Problems 1–3 fill the left column top to bottom, and 4–6 the right column.
            Select Case monnum
                Case 1
                    j2 = 0
                    j3 = 0
                Case 2
                    j2 = 0
                    j3 = 645
                Case 3
                    j2 = 0
                    j3 = 1290
                Case 4
                    j2 = 653
                    j3 = 0
                Case 5
                    j2 = 653
                    j3 = 645
                Case 6
                    j2 = 653
                    j3 = 1290
            End Select
            ' The layout is chosen by za, not by the problem number. Values 1–2 give a main text
            ' plus sub-items (1)–(3), value 3 gives text only, and values 4–6 give a figure
            ' followed by text.
            Select Case za(monnum)
                Case 1 To 2
                    ' StrConv with Wide turns the number into its full-width form, e.g. "1"
                    ' becomes "１", followed by ".". It is placed 13 px below the block offset
                    ' because gyou2 starts its text 12 px lower.
                    g.DrawString(StrConv(monnum.ToString, VbStrConv.Wide) + ".", fnt, Brushes.Black, 0 + j2, moniti(monnum) + 13 + j3)
                    g.DrawString("(1)", fnt, Brushes.Black, 20 + j2, moniti(10 + monnum) + 13 + j3)
                    g.DrawString("(2)", fnt, Brushes.Black, 20 + j2, moniti(20 + monnum) + 13 + j3)
                    g.DrawString("(3)", fnt, Brushes.Black, 20 + j2, moniti(30 + monnum) + 13 + j3)
                    gyou2(20 + j2, moniti(monnum) + j3, mondai(monnum), 20)
                    ' Sub-item texts are indented to x+50 and wrap at su = 18 (36 units or 486
                    ' px), narrower than the main text's su = 20.
                    gyou2(50 + j2, moniti(10 + monnum) + j3, mondai(10 + monnum), 18)
                    gyou2(50 + j2, moniti(20 + monnum) + j3, mondai(20 + monnum), 18)
                    gyou2(50 + j2, moniti(30 + monnum) + j3, mondai(30 + monnum), 18)
                Case 3
                    g.DrawString(StrConv(monnum.ToString, VbStrConv.Wide) + ".", fnt, Brushes.Black, 0 + j2, moniti(monnum) + 13 + j3)
                    gyou2(20 + j2, moniti(monnum) + j3, mondai(monnum), 20)
                Case 4
                    ' The figure is drawn and copied into the cell before the heading and text,
                    ' because the opaque 600×600 pic covers that area. Text drawn afterwards lies
                    ' on top of the figure.
                    Zukei1(Integer.Parse(monkotas(monnum + 10)), Integer.Parse(monkotas(monnum + 20)))
                    g.DrawImage(pic, j2, j3)
                    g.DrawString(StrConv(monnum.ToString, VbStrConv.Wide) + ".", fnt, Brushes.Black, 0 + j2, moniti(monnum) + 13 + j3)
                    gyou2(20 + j2, moniti(monnum) + j3, mondai(monnum), 20)
                Case 5
                    Zukei2(Integer.Parse(monkotas(monnum + 10)))
                    g.DrawImage(pic, j2, j3)
                    g.DrawString(StrConv(monnum.ToString, VbStrConv.Wide) + ".", fnt, Brushes.Black, 0 + j2, moniti(monnum) + 13 + j3)
                    gyou2(20 + j2, moniti(monnum) + j3, mondai(monnum), 20)
                Case 6
                    ' The point's row is read from mondai(10+n), not monkotas, so that text entry
                    ' must hold an integer.
                    Zukei3(Integer.Parse(monkotas(10 + monnum)), Integer.Parse(monkotas(20 + monnum)), Integer.Parse(monkotas(30 + monnum)), Integer.Parse(mondai(10 + monnum)))
                    g.DrawImage(pic, j2, j3)
                    g.DrawString(StrConv(monnum.ToString, VbStrConv.Wide) + ".", fnt, Brushes.Black, 0 + j2, moniti(monnum) + 13 + j3)
                    gyou2(20 + j2, moniti(monnum) + j3, mondai(monnum), 20)
            End Select
        Next
        ' Vertical divider between the two columns, just left of the right column's x offset of
        ' 653.
        g.DrawLine(pen1b, 650, 50, 650, 1910)
        ' From here on, printing and clipboard copy use this page image.
        PictureBox1.Image = img

    End Sub

End Class
