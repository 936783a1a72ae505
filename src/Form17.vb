' Builds a two-column sheet of six numbered problems on a 1300×1935 bitmap, shows a scaled copy in
' PictureBox1, and lets the user print the full-size sheet or copy the preview to the clipboard.
' On load the form copies problem texts and their y positions from Form15 and picks a bold or
' regular font set from Form15's RadioButton1. It then calls gyou2 once per text. gyou2 reads a
' small inline markup for fractions, roots, tall brackets, superscripts and runs, and draws it
' onto the shared Graphics g with its own line wrapping. The fonttype fields and the copied arrays
' must be set before any gyou2 call, and Form17_Load does them in that order. gyou23 and kakko
' draw the same kinds of content onto g3 instead, and gkakko draws a brace onto g.
Imports System.Drawing.Printing
Public Class Form17
    Dim memoryImage As Bitmap
    ''' <summary>
    ''' Preview surface shown in PictureBox1. 610×908 is the 1300×1935 sheet scaled by the same
    ''' factor (about 0.469) on both axes, so the preview keeps the sheet's proportions.
    ''' </summary>
    Public canvas As New Bitmap(610, 908)
    Public gc As Graphics = Graphics.FromImage(canvas)
    ''' <summary>
    ''' Full-resolution sheet. Form17_Load, gyou2 and gkakko draw here through g, and pd_PrintPage
    ''' prints this bitmap rather than the smaller canvas.
    ''' </summary>
    Dim img As New System.Drawing.Bitmap(1300, 1935)
    Dim g As Graphics = Graphics.FromImage(img)
    Dim img2 As New System.Drawing.Bitmap(600, 600)
    Dim g2 As Graphics = Graphics.FromImage(img2)
    ''' <summary>
    ''' Target surface of gyou23 and kakko through g3. Form17_Load draws nothing on it.
    ''' </summary>
    Dim img3 As New System.Drawing.Bitmap(300, 600)
    Dim g3 As Graphics = Graphics.FromImage(img3)
    Dim img4 As New System.Drawing.Bitmap(600, 600)
    Dim g4 As Graphics = Graphics.FromImage(img4)
    Dim pic As New System.Drawing.Bitmap(600, 600)
    Dim pg As Graphics = Graphics.FromImage(pic)
    Dim fntcm As New Font("Times New Roman", 23)
    Dim fnts As New Font("ＭＳ Ｐ明朝", 16)
    Dim fnt As New Font("ＭＳ 明朝", 20)
    Dim fntn As New Font("ＭＳ 明朝", 20, FontStyle.Italic)
    Dim fnti As New Font("ＭＳ 明朝", 20, FontStyle.Italic)
    Dim fntc As New Font("Times New Roman", 26)
    Dim fntcc As New Font("Times New Roman", 22, FontStyle.Italic)
    Dim fntccb As New Font("Times New Roman", 22, FontStyle.Italic Or FontStyle.Bold)
    Dim fntg As New Font("ＭＳ 明朝", 16)
    Dim fntgi As New Font("ＭＳ 明朝", 16, FontStyle.Italic)
    Dim fntge As New Font("Times New Roman", 16, FontStyle.Italic)
    Dim fntb As New Font("ＭＳ 明朝", 20, FontStyle.Bold)
    Dim fnttb As New Font("ＭＳ Ｐゴシック", 12, FontStyle.Bold)
    Dim fnt1 As New Font("ＭＳ Ｐゴシック", 20)
    Dim fntt As New Font("ＭＳ Ｐゴシック", 12)
    Dim fnte As New Font("Times New Roman", 32, FontStyle.Italic)
    Dim pen1b As New Pen(Color.Black, 1)
    Dim pen2b As New Pen(Color.Black, 2)
    Dim pen3b As New Pen(Color.Black, 3)
    Dim pen4b As New Pen(Color.Black, 4)
    Dim hpen As New Pen(Color.Black, 1)
    Dim npen As New Pen(Color.Black, 1)
    Dim pen1r As New Pen(Color.Red, 1)
    Dim rnd As New Random
    ''' <summary>
    ''' Filled from Form15 in Form17_Load, indices 1 to 100 only. moniti holds y coordinates on the
    ''' sheet, indexed to line up with the texts in mondai and monkotas; Form17_Load shows the
    ''' mapping.
    ''' </summary>
    Public moniti(100) As Integer
    Public monkotas(100) As String
    Public mondai(121) As String
    Public monnum As Integer
    ''' <summary>
    ''' Active fonts for gyou2 and gyou23: fonttype1 for body text and symbols, fonttype2 for the
    ''' small superscript digits, fonttype3 for Latin letters. They stay Nothing until Form17_Load
    ''' assigns them, so DrawString would fail if the drawing routines ran first.
    ''' </summary>
    Dim fonttype1 As Font
    Dim fonttype2 As Font
    Dim fonttype3 As Font
    Public za(100) As String
    ''' <summary>
    ''' Byte length of the string in Shift_JIS. gyou2 and gyou23 compare it with the character count
    ''' to tell a single-byte (half-width) character from a double-byte (full-width) one; "A" gives
    ''' 1, equal to its Length, while "あ" gives 2.
    ''' </summary>
    Public Shared Function LenB(ByVal stTarget As String) As Integer
        LenB = System.Text.Encoding.GetEncoding("Shift_JIS").GetByteCount(stTarget)
    End Function

    ''' <summary>
    ''' Returns the last iLength characters, or the whole string when iLength is larger than its
    ''' length. For example, sRight("abc", 5) gives "abc" instead of an exception from Substring.
    ''' </summary>
    Public Shared Function sRight(ByVal stTarget As String, ByVal iLength As Integer) As String

        If iLength <= stTarget.Length Then
            sRight = stTarget.Substring(stTarget.Length - iLength)
        Else
            sRight = stTarget
        End If
    End Function

    ''' <summary>
    ''' Returns the first iLength characters, with the same guard: sLeft("abc", 2) gives "ab", and
    ''' sLeft("abc", 9) returns "abc" unchanged.
    ''' </summary>
    Public Shared Function sLeft(ByVal stTarget As String, ByVal iLength As Integer) As String

        If iLength <= stTarget.Length Then
            sLeft = stTarget.Substring(0, iLength)
        Else
            sLeft = stTarget
        End If
    End Function
    ''' <summary>
    ''' Each click creates a fresh PrintDocument and fresh dialogs, so margins or printer choices
    ''' from an earlier click are not carried over.
    ''' </summary>
    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        Dim mydoc As New System.Drawing.Printing.PrintDocument '印刷物作成
        ' pd_PrintPage supplies the page content when Print runs.
        AddHandler mydoc.PrintPage, AddressOf pd_PrintPage '「印刷」ボタンクリック時の処理をデリゲートする
        Dim pdialog As New PrintDialog '印刷ダイアログ作成
        pdialog.Document = mydoc 'ダイアログの関連付け

        Dim psd As New PageSetupDialog 'ページ設定ダイアログ作成
        psd.Document = mydoc '関連付け
        ' PageSettings margins are in hundredths of an inch, so 150 means 1.5-inch margins. They
        ' are set before the page setup dialog opens, so it starts with these values and the user
        ' can still change them.
        psd.PageSettings.Margins.Top = 150 '上マージン
        psd.PageSettings.Margins.Bottom = 150 '下マージン
        psd.PageSettings.Margins.Right = 150 '右マージン
        psd.PageSettings.Margins.Left = 150 '左マージン

        ' Page setup appears only after the print dialog is accepted; both dialogs must return OK
        ' for Print to run, and cancelling either ends the click with nothing printed.
        If pdialog.ShowDialog() = DialogResult.OK Then    '印刷ダイアログ表示
            If psd.ShowDialog() = DialogResult.OK Then    'ページ設定ダイアログ表示
                mydoc.Print()                            'OKボタンをクリックしたら印刷
            End If
        End If
    End Sub

    ''' <summary>
    ''' Draws the whole 1300×1935 sheet stretched to fill the margin rectangle, so the printed size
    ''' follows the paper and margins, not the pixel count. Setting HasMorePages to False ends the
    ''' job after this single page.
    ''' </summary>
    Private Sub pd_PrintPage(ByVal sender As Object, ByVal e As System.Drawing.Printing.PrintPageEventArgs)
        Dim marginBounds As Rectangle = e.MarginBounds  '印刷可能エリア取得

        e.Graphics.DrawImage(img, marginBounds)             '印刷
        e.HasMorePages = False
    End Sub
    ''' <summary>
    ''' Draws a stretched left brace on g3. "{" is rendered into a white 30×60 scratch bitmap, then
    ''' drawn at (xx-10, yy-13) with width 30 and height bai, so bai sets the brace height in
    ''' pixels. The white fill also covers whatever lies under that 30-pixel-wide box.
    ''' </summary>
    Sub kakko(xx As Integer, yy As Integer, bai As Integer)

        Dim img As New Bitmap(30, 60)
        Dim g As Graphics = Graphics.FromImage(img)
        g.FillRectangle(Brushes.White, 0, 0, 30, 60)
        g.DrawString("{", fntc, Brushes.Black, 0, 0)
        g3.DrawImage(img, xx - 10, yy - 13, 30, bai)


        ' The scratch objects are disposed on each call; the target Graphics is a field and stays
        ' open.
        g.Dispose()
        img.Dispose()
    End Sub
    ''' <summary>
    ''' Same brace as kakko, drawn onto the full sheet instead of img3.
    ''' </summary>
    Sub gkakko(xx As Integer, yy As Integer, bai As Integer)

        Dim img As New Bitmap(30, 60)
        Dim g As Graphics = Graphics.FromImage(img)
        g.FillRectangle(Brushes.White, 0, 0, 30, 60)
        g.DrawString("{", fntc, Brushes.Black, 0, 0)
        ' The local g shadows the field of the same name, so Me. is needed here to reach the
        ' sheet; a bare g would draw the brace back onto its own scratch bitmap.
        Me.g.DrawImage(img, xx - 10, yy - 13, 30, bai)


        g.Dispose()
        img.Dispose()
    End Sub
    Sub gyou2(xx As Integer, yy As Integer, st As String, su As Integer)
        Dim min1, min2, min3, min4, min5, min6, msum1, msum2, msum3, msum5, msum4, msum6, msum7, min7 As Integer
        Dim moji1, moji2, moji3, moji4 As String
        ' Scratch 50×100 bitmap for the tall brackets. A bracket is drawn into it at normal size
        ' and then stretched to 50×200 on the sheet, which doubles its height.
        Dim img As New Bitmap(50, 100)
        Dim gg As Graphics = Graphics.FromImage(img)
        ' Set by the marker Þ, or by ß or á inside a fraction's denominator, and cleared by Ý.
        ' While set, later denominator characters are drawn 4 px lower, and the setting carries
        ' across fractions for the rest of this call.
        Dim kaso = False
        min4 = 40
        ' Text is drawn 12 px below the y it is given; Form17_Load places its labels at y+13 to
        ' stay level with this.
        yy = 12 + yy
        min1 = 0
        min2 = 0

        For i = 1 To st.Length
            ' Þ and Ý are mode switches only. They draw nothing and advance neither min1 nor min2,
            ' but each still uses up one loop pass.
            If Strings.Left(st, 1) = "Þ" Then
                kaso = True
            ElseIf Strings.Left(st, 1) = "Ý" Then
                kaso = False
            ElseIf Strings.Left(st, 1) >= "a" And Strings.Left(st, i) < "{" Then
                ' Latin letters use fonttype3, drawn 4 px higher than body text. "m" and "w" are
                ' wider and get 22 px; other letters get 15.
                g.DrawString(Strings.Left(st, 1), fonttype3, Brushes.Black, xx + min1, yy - 6 + 2)
                If Strings.Left(st, 1) = "m" Or Strings.Left(st, 1) = "w" Then
                    min1 = min1 + 22
                Else
                    min1 = min1 + 15
                End If
                min2 = min2 + 1
            ElseIf Strings.Left(st, 1) = "~" Then
                ' ~ draws a small 3 and ^ a small 2 on the body line, while Ò and Ó draw 2 and 3
                ' raised by 12 px. Each advances 12 px and counts one unit.
                g.DrawString("3", fonttype2, Brushes.Black, xx + min1 + 3, yy)
                min1 = min1 + 12
                min2 = min2 + 1
            ElseIf Strings.Left(st, 1) = "Í" Then
                ' Í, Ì, Ú and Ù draw (, ), { and } at double height through the scratch bitmap;
                ' the white fill first clears the previous bracket. Opening brackets advance 11 px
                ' and closing ones 12 (14-5+3).
                gg.FillRectangle(Brushes.White, 0, 0, 50, 100)
                gg.DrawString("(", fonttype1, Brushes.Black, -7, 0)
                g.DrawImage(img, xx + min1 + 5, yy - 12, 50, 200)
                min1 = min1 + 11
                min2 = min2 + 1
            ElseIf Strings.Left(st, 1) = "Ì" Then
                gg.FillRectangle(Brushes.White, 0, 0, 50, 100)
                gg.DrawString(")", fonttype1, Brushes.Black, -4, 0)
                g.DrawImage(img, xx + min1 + 3, yy - 12, 50, 200)
                min1 = min1 + 14 - 5 + 3
                min2 = min2 + 1
            ElseIf Strings.Left(st, 1) = "Ú" Then
                gg.FillRectangle(Brushes.White, 0, 0, 50, 100)
                gg.DrawString("{", fonttype1, Brushes.Black, -7, 0)
                g.DrawImage(img, xx + min1 + 5, yy - 12, 50, 200)
                min1 = min1 + 11
                min2 = min2 + 1
            ElseIf Strings.Left(st, 1) = "Ù" Then
                gg.FillRectangle(Brushes.White, 0, 0, 50, 100)
                gg.DrawString("}", fonttype1, Brushes.Black, -4, 0)
                g.DrawImage(img, xx + min1 + 3, yy - 12, 50, 200)
                min1 = min1 + 14 - 5 + 3
                min2 = min2 + 1

            ElseIf Strings.Left(st, 1) = "&" Then
                ' &text& draws a square root. The radicand is cut out and st is left starting at
                ' the closing &, which the Remove at the bottom drops. Because several characters
                ' are used up in one pass, spaces (3 here, plus the radicand length plus 2) are
                ' appended so st stays non-empty for the remaining passes; without them
                ' Remove(0,1) would throw on an empty string. The spaces are later drawn as
                ' trailing blanks.
                st = st.Remove(0, 1) & "   "
                min3 = st.IndexOf("&")
                moji1 = Strings.Left(st, min3)
                moji2 = ""
                For mi = 1 To moji1.Length + 2
                    moji2 = moji2 & " "
                Next
                st = st.Remove(0, min3) & moji2
                g.DrawString("√", fonttype1, Brushes.Black, xx + min1 + 3, yy)
                g.DrawString(moji1, fonttype1, Brushes.Black, xx + min1 + 3 + 19, yy)
                ' Example: &12& gives moji1 = "12", so min1 grows by 2*16+24 = 56 px and min2 by
                ' 3. The bar then covers the last 32 px, over the radicand.
                min1 = min1 + moji1.Length * 16 + 24
                min2 = min2 + moji1.Length + 1
                g.DrawLine(pen1b, xx + min1 - moji1.Length * 16, yy + 1, xx + min1, yy + 1)

            ElseIf Strings.Left(st, 1) = "@" Then
                ' @text@ draws the enclosed text as a single run at 16 px per character, using the
                ' same cut-and-pad steps as the root.
                st = st.Remove(0, 1) & "   "
                min3 = st.IndexOf("@")
                moji1 = Strings.Left(st, min3)
                moji2 = ""
                For mi = 1 To moji1.Length + 2
                    moji2 = moji2 & " "
                Next
                st = st.Remove(0, min3) & moji2
                g.DrawString(moji1, fonttype1, Brushes.Black, xx + min1 + 3, yy)
                min1 = min1 + moji1.Length * 16
                min2 = min2 + moji1.Length
            ElseIf Strings.Left(st, 1) = "¢" Then
                ' ¢text¢ draws the run and then a 170-degree arc, 24 px wide, above it. The arc's
                ' left edge sits at the run's end minus half its width (len*8) minus 8, which
                ' places the arc around the run's midpoint.
                st = st.Remove(0, 1) & "   "
                min3 = st.IndexOf("¢")
                moji1 = Strings.Left(st, min3)
                moji2 = ""
                For mi = 1 To moji1.Length + 2
                    moji2 = moji2 & " "
                Next
                st = st.Remove(0, min3) & moji2
                g.DrawString(moji1, fonttype1, Brushes.Black, xx + min1 + 3, yy)
                min1 = min1 + moji1.Length * 16
                min2 = min2 + moji1.Length
                g.DrawArc(pen1b, xx + min1 - moji1.Length * 8 - 8, yy - 2, 24, 10, 185, 170)
            ElseIf Strings.Left(st, 1) = "Æ" Then
                ' Æ stacks + over a - drawn 10 px lower, giving a 17 px plus-minus sign.
                g.DrawString("+", fonttype1, Brushes.Black, xx + min1 + 3, yy - 2)
                g.DrawString("-", fonttype1, Brushes.Black, xx + min1 + 3, yy + 8)
                min1 = min1 + 17
                min2 = min2 + 1
            ElseIf Strings.Left(st, 1) = "^" Then
                g.DrawString("2", fonttype2, Brushes.Black, xx + min1 + 3, yy)
                min1 = min1 + 12
                min2 = min2 + 1
            ElseIf Strings.Left(st, 1) = "Ò" Then
                g.DrawString("2", fonttype2, Brushes.Black, xx + min1 + 3, yy - 12)
                min1 = min1 + 12
                min2 = min2 + 1
            ElseIf Strings.Left(st, 1) = "Ó" Then
                g.DrawString("3", fonttype2, Brushes.Black, xx + min1 + 3, yy - 12)
                min1 = min1 + 12
                min2 = min2 + 1
            ElseIf Strings.Left(st, 1) = "#" Then
                ' #num/den# draws a fraction. The first cut takes moji1 up to the /, and the
                ' second takes moji2 up to the closing #, leaving st at that # for the bottom
                ' Remove. The half-width and full-width spaces appended after each cut stand in
                ' for the passes that the consumed characters would have used.
                st = st.Remove(0, 1) & "  "
                min3 = st.IndexOf("/")
                moji1 = Strings.Left(st, min3)
                st = st.Remove(0, min3 + 1) & "                   　  "
                min3 = st.IndexOf("#")
                moji2 = Strings.Left(st, min3)
                st = st.Remove(0, min3) & "                    　 "

                ' Leaves a 2 px gap before any of the three fraction layouts.
                min1 = min1 + 2
                ' A numerator of "0" collapses to a plain 0, so #0/5# shows just 0.
                If moji1 = "0" Then
                    g.DrawString("0", fonttype1, Brushes.Black, xx + min1, yy)
                    min1 = min1 + 15
                    min2 = min2 + 1

                ElseIf moji2 = "1" Then
                    ' A denominator of "1" draws the numerator inline with no bar, 15 px per
                    ' character; for example, #3/1# shows 3.
                    g.DrawString(moji1, fonttype1, Brushes.Black, xx + min1, yy)
                    min1 = min1 + moji1.Length * 15
                    min2 = min2 + moji1.ToString.Length
                    '上の行の分数が下の行より短い場合
                ElseIf moji1.ToString.Length < moji2.ToString.Length Then
                    'msum1は上の行分数を短くする長さ
                    msum1 = (moji2.ToString.Length - moji1.ToString.Length) * 7
                    ' Example: #1/12# gives msum1 = (2-1)*7 = 7, so the 1 sits 7 px right of the
                    ' denominator's start. msum3 tracks the numerator's x from xx+min1+5 without
                    ' that shift, and msum1 is added at each draw.
                    msum3 = xx + min1 + 5
                    ' These are method locals shared by every fraction in st, so they are reset
                    ' for each fraction. Once a √ appears in the numerator, msum4 becomes 6 and
                    ' msum2 becomes 2, and msum7 records where a following + or - begins.
                    msum4 = 0
                    msum5 = 0
                    msum6 = 0
                    msum2 = 0
                    msum7 = 0
                    For qi = 0 To moji1.Length - 1
                        ' For a √ inside the numerator, min5 keeps the x just past the sign, where
                        ' its overline starts. min6 is the number of characters from the √ to the
                        ' end of the numerator, used for the overline length when no sign follows.
                        If moji1.Substring(qi, 1) = "√" Then
                            g.DrawString("√", fonttype1, Brushes.Black, msum3 + msum1, yy - 12)
                            msum5 = msum3 + 15 + 5
                            msum3 = msum3 + 15 + 2
                            msum4 = 6
                            msum2 = 2
                            min5 = msum3
                            min6 = moji1.Length - moji1.IndexOf("√")
                        ElseIf moji1.Substring(qi, 1) = "Æ" Then
                            g.DrawString("+", fonttype1, Brushes.Black, msum3 + msum1, yy - 14)
                            g.DrawString("-", fonttype1, Brushes.Black, msum3 + msum1, yy - 4)
                            msum3 = msum3 + 14

                        ElseIf moji1.Substring(qi, 1) = "^" Then
                            g.DrawString("2", fonttype2, Brushes.Black, msum3 + msum1 + 4, yy - 12)
                            msum3 = msum3 + 10
                        ElseIf moji1.Substring(qi, 1) >= "a" And moji1.Substring(qi, 1) <= "z" Then
                            g.DrawString(moji1.Substring(qi, 1), fonttype3, Brushes.Black, msum3 + msum1, yy - 12 - 5 + 2)
                            msum3 = msum3 + 14
                        Else
                            g.DrawString(moji1.Substring(qi, 1), fonttype1, Brushes.Black, msum3 + msum1, yy - 12)
                            msum3 = msum3 + 14
                        End If
                        ' Only after a √: each later + or - overwrites msum7 with that sign's own
                        ' x plus 5 (msum3 has already moved 14 px past it), so the overline stops
                        ' just before the last such sign.
                        If msum4 = 6 Then
                            If moji1.Substring(qi, 1) = "+" Or moji1.Substring(qi, 1) = "-" Then
                                msum7 = msum3 + 5 - 14
                            End If
                        End If
                    Next
                    If moji1.IndexOf("√") >= 0 Then
                        ' Root overline: it runs from min5 to the recorded sign, or else about 15
                        ' px per character from the √ onward, minus 7. For example, a numerator √3
                        ' with min5 = 100 and no sign gives min6 = 2 and an end at 100+30-7 = 123,
                        ' before the msum1 shift.
                        g.DrawLine(pen1b, min5 + msum1, yy - 11, If(msum7 > 0, msum7 + msum1, min5 + msum1 + 15 * min6 - 7), yy - 11)
                    End If
                    '
                    '下の行が長い場合
                    '
                    For qi = 0 To moji2.Length - 1
                        ' Denominator: one character per 15 px, on a row 23 px below the
                        ' numerator. Letters again use fonttype3, and ^ draws a small 2.
                        If moji2.Substring(qi, 1) >= "a" And moji2.Substring(qi, 1) <= "z" Then
                            g.DrawString(moji2.Substring(qi, 1), fonttype3, Brushes.Black, xx + min1 + 5 + 15 * qi, 23 + yy - 12 - 5 + 2)
                        ElseIf moji2.Substring(qi, 1) = "^" Then
                            g.DrawString("2", fonttype2, Brushes.Black, xx + min1 + 5 + 15 * qi, 23 + yy - 12 + 2)
                        ElseIf moji2.Substring(qi, 1) = "ß" Then
                            g.DrawString("√", fonttype1, Brushes.Black, xx + min1 + 5 + 15 * qi, 23 + yy - 8)
                            kaso = True
                            g.DrawLine(pen1b, xx + min1 + 15 + 15 * (qi + 1), 25 + yy - 9, xx + min1 + 15 + 15 * (qi + 1) + 10, 25 + yy - 9)
                        ElseIf moji2.Substring(qi, 1) = "á" Then
                            g.DrawString("√", fonttype1, Brushes.Black, xx + min1 + 5 + 15 * qi, 23 + yy - 8)
                            kaso = True
                            g.DrawLine(pen1b, xx + min1 + 15 + 15 * (qi + 1), 25 + yy - 9, xx + min1 + 15 + 15 * (qi + 1) + 25, 25 + yy - 9)
                        Else
                            If kaso = False Then
                                g.DrawString(moji2.Substring(qi, 1), fonttype1, Brushes.Black, xx + min1 + 5 + 15 * qi, 23 + yy - 12)
                            Else
                                g.DrawString(moji2.Substring(qi, 1), fonttype1, Brushes.Black, xx + min1 + 5 + 15 * qi, 23 + yy - 8)
                            End If
                        End If
                    Next

                    ' Here the bar and the advance follow the denominator's length. For #1/12#,
                    ' min7 = 2*13+5 = 31, the bar runs from +5 to +44 (39 px), min1 grows by 43 on
                    ' top of the 2 px gap, and min2 grows by 3.
                    min7 = moji2.ToString.Length * 13 + 5
                    g.DrawLine(pen1b, xx + min1 + 5, 25 + yy - 12, xx + min1 + min7 + 13, 25 + yy - 12)
                    min1 = min1 + min7 + 7 + 5
                    min2 = min2 + moji2.ToString.Length + 1
                    '
                    '上の行が長い場合
                    '
                Else
                    'msum1は下の行分数を短くする長さ
                    msum1 = (moji1.ToString.Length - moji2.ToString.Length) * 7
                    ' This branch is also taken when both parts have the same length, in which
                    ' case msum1 is 0. The numerator starts unshifted, and the denominator moves
                    ' right by msum1, plus msum2 (2 px) when the numerator holds a √.
                    msum3 = xx + min1 + 5
                    msum4 = 0
                    msum5 = 0
                    msum6 = 0
                    msum2 = 0
                    msum7 = 0
                    For qi = 0 To moji1.Length - 1
                        ' Same √ tracking as the other branch, except that msum5 marks the
                        ' overline start 20 px right of the √'s x, and msum3 ends the loop at the
                        ' numerator's right edge.
                        If moji1.Substring(qi, 1) = "√" Then
                            g.DrawString("√", fonttype1, Brushes.Black, msum3, yy - 12)
                            msum5 = msum3 + 15 + 5
                            msum3 = msum3 + 15 + 2
                            msum4 = 6
                            msum2 = 2
                        ElseIf moji1.Substring(qi, 1) = "Æ" Then
                            g.DrawString("+", fonttype1, Brushes.Black, msum3, yy - 14)
                            g.DrawString("-", fonttype1, Brushes.Black, msum3, yy - 4)
                            msum3 = msum3 + 14

                        ElseIf moji1.Substring(qi, 1) = "^" Then
                            g.DrawString("2", fonttype2, Brushes.Black, msum3 + 4, yy - 12)
                            msum3 = msum3 + 10
                        ElseIf moji1.Substring(qi, 1) >= "a" And moji1.Substring(qi, 1) <= "z" Then
                            g.DrawString(moji1.Substring(qi, 1), fonttype3, Brushes.Black, msum3, yy - 12 - 5 + 2)
                            msum3 = msum3 + 14
                        Else
                            g.DrawString(moji1.Substring(qi, 1), fonttype1, Brushes.Black, msum3, yy - 12)
                            msum3 = msum3 + 14
                        End If
                        If msum4 = 6 Then
                            If moji1.Substring(qi, 1) = "+" Or moji1.Substring(qi, 1) = "-" Then
                                msum7 = msum3 + 5 - 14
                            End If
                        End If
                    Next
                    ' The overline ends at the last + or - after the √ when one was seen and lies
                    ' left of msum6 (the numerator's end plus 5); otherwise it runs to msum6.
                    If msum4 = 6 Then
                        msum6 = msum3 + 5
                        If msum6 > msum7 And msum7 > 0 Then
                            g.DrawLine(pen1b, msum5, yy - 11, msum7, yy - 11)
                        Else
                            g.DrawLine(pen1b, msum5, yy - 11, msum6, yy - 11)
                        End If
                    End If
                    ' Same denominator rules as the other branch, with every x shifted by msum1 +
                    ' msum2.
                    For qi = 0 To moji2.Length - 1
                        If moji2.Substring(qi, 1) >= "a" And moji2.Substring(qi, 1) <= "z" Then
                            g.DrawString(moji2.Substring(qi, 1), fonttype3, Brushes.Black, xx + min1 + 5 + msum1 + msum2 + 15 * qi, 23 + yy - 12 - 5 + 2)
                        ElseIf moji2.Substring(qi, 1) = "^" Then
                            g.DrawString("2", fonttype2, Brushes.Black, xx + min1 + 5 + msum1 + msum2 + 15 * qi, 23 + yy - 12 + 2)
                        ElseIf moji2.Substring(qi, 1) = "ß" Then
                            g.DrawString("√", fonttype1, Brushes.Black, xx + min1 + 5 + msum1 + msum2 + 15 * qi, 23 + yy - 8)
                            kaso = True
                            g.DrawLine(pen1b, xx + min1 + 15 + msum1 + msum2 + 15 * (qi + 1), 25 + yy - 9, xx + min1 + 15 + msum1 + msum2 + 15 * (qi + 1) + 10, 25 + yy - 9)
                        ElseIf moji2.Substring(qi, 1) = "á" Then
                            g.DrawString("√", fonttype1, Brushes.Black, xx + min1 + 5 + msum1 + msum2 + 15 * qi, 23 + yy - 8)
                            kaso = True
                            g.DrawLine(pen1b, xx + min1 + 15 + msum1 + msum2 + 15 * (qi + 1), 25 + yy - 9, xx + min1 + 15 + msum1 + msum2 + 15 * (qi + 1) + 25, 25 + yy - 9)
                        Else
                            If kaso = False Then
                                g.DrawString(moji2.Substring(qi, 1), fonttype1, Brushes.Black, xx + min1 + 5 + msum1 + msum2 + 15 * qi, 23 + yy - 12)
                            Else
                                g.DrawString(moji2.Substring(qi, 1), fonttype1, Brushes.Black, xx + min1 + 5 + msum1 + msum2 + 15 * qi, 23 + yy - 8)
                            End If
                        End If
                    Next
                    ' Here the numerator sets the width, and msum4 adds 6 px when a root widened
                    ' it. For #12/3#, min7 = 33, the bar runs from +5 to +40, and min1 grows by 40
                    ' on top of the 2 px gap.
                    min7 = moji1.ToString.Length * 14 + 5
                    g.DrawLine(pen1b, xx + min1 + 5, 25 + yy - 12, xx + min1 + min7 + 7 + msum4, 25 + yy - 12)
                    min1 = min1 + min7 + 7 + 5 + msum4 - 5
                    min2 = min2 + moji1.ToString.Length + 1
                End If

            Else
                ' Any other character uses the body font. It gets 14 px and one unit when it is
                ' single-byte in Shift_JIS, and 28 px and two units otherwise. ° reaches its own
                ' branch only when it is not single-byte; it is drawn narrow (12 px) but still
                ' counts two units.
                g.DrawString(Strings.Left(st, 1), fonttype1, Brushes.Black, xx + min1, yy)
                If Strings.Left(st, 1).Length = LenB(Strings.Left(st, 1)) Then
                    min1 = min1 + 14
                    min2 = min2 + 1
                ElseIf Strings.Left(st, 1) = "°" Then
                    min1 = min1 + 12
                    min2 = min2 + 2
                Else
                    min1 = min1 + 28
                    min2 = min2 + 2
                End If
            End If

            ' Line-break test, run after every pass. Mid(st, 2, 1) is the character after the one
            ' just handled, because st still starts with the current one. A following 。, ，, "," or
            ' ｡ is drawn at the end of this line instead of opening the next. Appending a space
            ' and removing the current character lets the Remove below drop the punctuation, and
            ' the space makes up for the pass it no longer needs.
            If min2 >= su * 2 Or min1 > 27 * su Then
                If Mid(st, 2, 1) = "。" Or Mid(st, 2, 1) = "，" Or Mid(st, 2, 1) = "," Or Mid(st, 2, 1) = "｡" Then
                    g.DrawString(Mid(st, 2, 1), fonttype1, Brushes.Black, xx + min1, yy)
                    st = st & " "
                    st = st.Remove(0, 1)
                End If
                msum1 = min1
                ' Starts a new line min4 (40) px lower, back at the left edge xx.
                min2 = 0
                yy = yy + min4
                min1 = 0
            End If
            ' Consumes the character handled in this pass; for cut constructs this is the closing
            ' marker.
            st = st.Remove(0, 1)
        Next
        gg.Dispose()
        img.Dispose()
    End Sub
    ''' <summary>
    ''' Same markup, widths and wrapping as gyou2, but drawn on g3. It has no Þ/Ý switch and no ß/á
    ''' roots in denominators. Within a fraction it keeps the sign position in min7 and the bar
    ''' width in min5, where gyou2 uses msum7 and min7.
    ''' </summary>
    Sub gyou23(xx As Integer, yy As Integer, st As String, su As Integer)
        Dim min1, min2, min3, min4, min5, min6, msum1, msum2, msum3, msum5, msum4, msum6, min7 As Integer
        Dim moji1, moji2, moji3, moji4 As String
        Dim img As New Bitmap(50, 100)
        Dim gg As Graphics = Graphics.FromImage(img)
        min4 = 40
        yy = 12 + yy
        min1 = 0
        min2 = 0

        For i = 1 To st.Length
            ' Any character from "a" to "z" by string comparison counts as a Latin letter here.
            If Strings.Left(st, 1) >= "a" And Strings.Left(st, 1) <= "z" Then
                g3.DrawString(Strings.Left(st, 1), fonttype3, Brushes.Black, xx + min1, yy - 6 + 2)
                If Strings.Left(st, 1) = "m" Or Strings.Left(st, 1) = "w" Then
                    min1 = min1 + 22
                Else
                    min1 = min1 + 15
                End If
                min2 = min2 + 1
            ElseIf Strings.Left(st, 1) = "~" Then
                g3.DrawString("3", fonttype2, Brushes.Black, xx + min1 + 3, yy)
                min1 = min1 + 12
                min2 = min2 + 1
            ElseIf Strings.Left(st, 1) = "Í" Then
                gg.FillRectangle(Brushes.White, 0, 0, 50, 100)
                gg.DrawString("(", fonttype1, Brushes.Black, -7, 0)
                g3.DrawImage(img, xx + min1 + 5, yy - 12, 50, 200)
                min1 = min1 + 11
                min2 = min2 + 1
            ElseIf Strings.Left(st, 1) = "Ì" Then
                gg.FillRectangle(Brushes.White, 0, 0, 50, 100)
                gg.DrawString(")", fonttype1, Brushes.Black, -4, 0)
                g3.DrawImage(img, xx + min1 + 3, yy - 12, 50, 200)
                min1 = min1 + 14 - 5 + 3
                min2 = min2 + 1
            ElseIf Strings.Left(st, 1) = "Ú" Then
                gg.FillRectangle(Brushes.White, 0, 0, 50, 100)
                gg.DrawString("{", fonttype1, Brushes.Black, -7, 0)
                g3.DrawImage(img, xx + min1 + 5, yy - 12, 50, 200)
                min1 = min1 + 11
                min2 = min2 + 1
            ElseIf Strings.Left(st, 1) = "Ù" Then
                gg.FillRectangle(Brushes.White, 0, 0, 50, 100)
                gg.DrawString("}", fonttype1, Brushes.Black, -4, 0)
                g3.DrawImage(img, xx + min1 + 3, yy - 12, 50, 200)
                min1 = min1 + 14 - 5 + 3
                min2 = min2 + 1

            ElseIf Strings.Left(st, 1) = "&" Then
                ' The same padding applies as in gyou2: the radicand's characters leave with this
                ' one pass, and the appended spaces keep Remove(0,1) from running on an empty
                ' string in the passes still to come.
                st = st.Remove(0, 1) & "   "
                min3 = st.IndexOf("&")
                moji1 = Strings.Left(st, min3)
                moji2 = ""
                For mi = 1 To moji1.Length + 2
                    moji2 = moji2 & " "
                Next
                st = st.Remove(0, min3) & moji2
                g3.DrawString("√", fonttype1, Brushes.Black, xx + min1 + 3, yy)
                g3.DrawString(moji1, fonttype1, Brushes.Black, xx + min1 + 3 + 19, yy)
                min1 = min1 + moji1.Length * 16 + 24
                min2 = min2 + moji1.Length + 1
                g3.DrawLine(pen1b, xx + min1 - moji1.Length * 16, yy + 1, xx + min1, yy + 1)
            ElseIf Strings.Left(st, 1) = "@" Then
                st = st.Remove(0, 1) & "   "
                min3 = st.IndexOf("@")
                moji1 = Strings.Left(st, min3)
                moji2 = ""
                For mi = 1 To moji1.Length + 2
                    moji2 = moji2 & " "
                Next
                st = st.Remove(0, min3) & moji2
                g3.DrawString(moji1, fonttype1, Brushes.Black, xx + min1 + 3, yy)
                min1 = min1 + moji1.Length * 16
                min2 = min2 + moji1.Length
            ElseIf Strings.Left(st, 1) = "¢" Then
                st = st.Remove(0, 1) & "   "
                min3 = st.IndexOf("¢")
                moji1 = Strings.Left(st, min3)
                moji2 = ""
                For mi = 1 To moji1.Length + 2
                    moji2 = moji2 & " "
                Next
                st = st.Remove(0, min3) & moji2
                g3.DrawString(moji1, fonttype1, Brushes.Black, xx + min1 + 3, yy)
                min1 = min1 + moji1.Length * 16
                min2 = min2 + moji1.Length
                ' Example: ¢AB¢ with min1 = 0 beforehand leaves min1 = 32, and the arc spans x
                ' from xx+8 to xx+32, centred a few pixels right of the run's middle.
                g3.DrawArc(pen1b, xx + min1 - moji1.Length * 8 - 8, yy - 2, 24, 10, 185, 170)
            ElseIf Strings.Left(st, 1) = "Æ" Then
                g3.DrawString("+", fonttype1, Brushes.Black, xx + min1 + 3, yy - 2)
                g3.DrawString("-", fonttype1, Brushes.Black, xx + min1 + 3, yy + 8)
                min1 = min1 + 17
                min2 = min2 + 1
            ElseIf Strings.Left(st, 1) = "^" Then
                g3.DrawString("2", fonttype2, Brushes.Black, xx + min1 + 3, yy)
                min1 = min1 + 12
                min2 = min2 + 1
            ElseIf Strings.Left(st, 1) = "Ò" Then
                g3.DrawString("2", fonttype2, Brushes.Black, xx + min1 + 3, yy - 12)
                min1 = min1 + 12
                min2 = min2 + 1
            ElseIf Strings.Left(st, 1) = "Ó" Then
                g3.DrawString("3", fonttype2, Brushes.Black, xx + min1 + 3, yy - 12)
                min1 = min1 + 12
                min2 = min2 + 1
            ElseIf Strings.Left(st, 1) = "#" Then
                st = st.Remove(0, 1) & "  "
                min3 = st.IndexOf("/")
                moji1 = Strings.Left(st, min3)
                st = st.Remove(0, min3 + 1) & "                   　  "
                min3 = st.IndexOf("#")
                moji2 = Strings.Left(st, min3)
                st = st.Remove(0, min3) & "                    　 "

                min1 = min1 + 2
                If moji1 = "0" Then
                    g3.DrawString("0", fonttype1, Brushes.Black, xx + min1, yy)
                    min1 = min1 + 15
                    min2 = min2 + 1

                ElseIf moji2 = "1" Then
                    g3.DrawString(moji1, fonttype1, Brushes.Black, xx + min1, yy)
                    min1 = min1 + moji1.Length * 15
                    min2 = min2 + moji1.ToString.Length
                    '上の行の分数が下の行より短い場合
                ElseIf moji1.ToString.Length < moji2.ToString.Length Then
                    'msum1は上の行分数を短くする長さ
                    msum1 = (moji2.ToString.Length - moji1.ToString.Length) * 7
                    msum3 = xx + min1 + 5
                    msum4 = 0
                    msum5 = 0
                    msum6 = 0
                    msum2 = 0
                    min7 = 0
                    For qi = 0 To moji1.Length - 1
                        If moji1.Substring(qi, 1) = "√" Then
                            g3.DrawString("√", fonttype1, Brushes.Black, msum3 + msum1, yy - 12)
                            msum5 = msum3 + 15 + 5
                            msum3 = msum3 + 15 + 2
                            msum4 = 6
                            msum2 = 2
                            min5 = msum3
                            min6 = moji1.Length - moji1.IndexOf("√")
                        ElseIf moji1.Substring(qi, 1) = "Æ" Then
                            g3.DrawString("+", fonttype1, Brushes.Black, msum3 + msum1, yy - 14)
                            g3.DrawString("-", fonttype1, Brushes.Black, msum3 + msum1, yy - 4)
                            msum3 = msum3 + 14

                        ElseIf moji1.Substring(qi, 1) = "^" Then
                            g3.DrawString("2", fonttype2, Brushes.Black, msum3 + msum1 + 4, yy - 12)
                            msum3 = msum3 + 10
                        ElseIf moji1.Substring(qi, 1) >= "a" And moji1.Substring(qi, 1) <= "z" Then
                            g3.DrawString(moji1.Substring(qi, 1), fonttype3, Brushes.Black, msum3 + msum1, yy - 12 - 5 + 2)
                            msum3 = msum3 + 14
                        Else
                            g3.DrawString(moji1.Substring(qi, 1), fonttype1, Brushes.Black, msum3 + msum1, yy - 12)
                            msum3 = msum3 + 14
                        End If
                        If msum4 = 6 Then
                            If moji1.Substring(qi, 1) = "+" Or moji1.Substring(qi, 1) = "-" Then
                                min7 = msum3 + 5 - 14
                            End If
                        End If
                    Next
                    If moji1.IndexOf("√") >= 0 Then
                        g3.DrawLine(pen1b, min5 + msum1, yy - 11, If(min7 > 0, min7 + msum1, min5 + msum1 + 15 * min6 - 7), yy - 11)
                    End If
                    '
                    '下の行が長い場合
                    '
                    For qi = 0 To moji2.Length - 1
                        ' Unlike gyou2, this denominator has no root symbols and no lowered mode,
                        ' so every non-letter character is drawn on the same row.
                        If moji2.Substring(qi, 1) >= "a" And moji2.Substring(qi, 1) <= "z" Then
                            g3.DrawString(moji2.Substring(qi, 1), fonttype3, Brushes.Black, xx + min1 + 5 + 15 * qi, 23 + yy - 12 - 5 + 2)
                        ElseIf moji2.Substring(qi, 1) = "^" Then
                            g3.DrawString("2", fonttype2, Brushes.Black, xx + min1 + 5 + 15 * qi, 23 + yy - 12 + 2)
                        Else
                            g3.DrawString(moji2.Substring(qi, 1), fonttype1, Brushes.Black, xx + min1 + 5 + 15 * qi, 23 + yy - 12)
                        End If
                    Next

                    min5 = moji2.ToString.Length * 13 + 5
                    g3.DrawLine(pen1b, xx + min1 + 5, 25 + yy - 12, xx + min1 + min5 + 13, 25 + yy - 12)
                    min1 = min1 + min5 + 7 + 5
                    min2 = min2 + moji2.ToString.Length + 1
                    '
                    '上の行が長い場合
                    '
                Else
                    'msum1は下の行分数を短くする長さ
                    msum1 = (moji1.ToString.Length - moji2.ToString.Length) * 7
                    msum3 = xx + min1 + 5
                    msum4 = 0
                    msum5 = 0
                    msum6 = 0
                    msum2 = 0
                    min7 = 0
                    For qi = 0 To moji1.Length - 1
                        If moji1.Substring(qi, 1) = "√" Then
                            g3.DrawString("√", fonttype1, Brushes.Black, msum3, yy - 12)
                            msum5 = msum3 + 15 + 5
                            msum3 = msum3 + 15 + 2
                            msum4 = 6
                            msum2 = 2
                        ElseIf moji1.Substring(qi, 1) = "Æ" Then
                            g3.DrawString("+", fonttype1, Brushes.Black, msum3, yy - 14)
                            g3.DrawString("-", fonttype1, Brushes.Black, msum3, yy - 4)
                            msum3 = msum3 + 14

                        ElseIf moji1.Substring(qi, 1) = "^" Then
                            g3.DrawString("2", fonttype2, Brushes.Black, msum3 + 4, yy - 12)
                            msum3 = msum3 + 10
                        ElseIf moji1.Substring(qi, 1) >= "a" And moji1.Substring(qi, 1) <= "z" Then
                            g3.DrawString(moji1.Substring(qi, 1), fonttype3, Brushes.Black, msum3, yy - 12 - 5 + 2)
                            msum3 = msum3 + 14
                        Else
                            g3.DrawString(moji1.Substring(qi, 1), fonttype1, Brushes.Black, msum3, yy - 12)
                            msum3 = msum3 + 14
                        End If
                        If msum4 = 6 Then
                            If moji1.Substring(qi, 1) = "+" Or moji1.Substring(qi, 1) = "-" Then
                                min7 = msum3 + 5 - 14
                            End If
                        End If
                    Next
                    If msum4 = 6 Then
                        msum6 = msum3 + 5
                        If msum6 > min7 And min7 > 0 Then
                            g3.DrawLine(pen1b, msum5, yy - 11, min7, yy - 11)
                        Else
                            g3.DrawLine(pen1b, msum5, yy - 11, msum6, yy - 11)
                        End If
                    End If
                    For qi = 0 To moji2.Length - 1
                        If moji2.Substring(qi, 1) >= "a" And moji2.Substring(qi, 1) <= "z" Then
                            g3.DrawString(moji2.Substring(qi, 1), fonttype3, Brushes.Black, xx + min1 + 5 + msum1 + msum2 + 15 * qi, 23 + yy - 12 - 5 + 2)
                        ElseIf moji2.Substring(qi, 1) = "^" Then
                            g3.DrawString("2", fonttype2, Brushes.Black, xx + min1 + 5 + msum1 + msum2 + 15 * qi, 23 + yy - 12 + 2)
                        Else
                            g3.DrawString(moji2.Substring(qi, 1), fonttype1, Brushes.Black, xx + min1 + 5 + msum1 + msum2 + 15 * qi, 23 + yy - 12)
                        End If
                    Next
                    min5 = moji1.ToString.Length * 14 + 5
                    g3.DrawLine(pen1b, xx + min1 + 5, 25 + yy - 12, xx + min1 + min5 + 7 + msum4, 25 + yy - 12)
                    min1 = min1 + min5 + 7 + 5 + msum4 - 5
                    min2 = min2 + moji1.ToString.Length + 1
                End If

            Else
                g3.DrawString(Strings.Left(st, 1), fonttype1, Brushes.Black, xx + min1, yy)
                If Strings.Left(st, 1).Length = LenB(Strings.Left(st, 1)) Then
                    min1 = min1 + 14
                    min2 = min2 + 1
                ElseIf Strings.Left(st, 1) = "°" Then
                    min1 = min1 + 12
                    min2 = min2 + 2
                Else
                    min1 = min1 + 28
                    min2 = min2 + 2
                End If
            End If

            ' With su = 20, a line ends at 40 units or once min1 passes 540 px. For example, 19
            ' full-width characters (38 units, 532 px) followed by one Latin letter reach 39 units
            ' and 547 px, which forces the break.
            If min2 >= su * 2 Or min1 > 27 * su Then
                If Mid(st, 2, 1) = "。" Or Mid(st, 2, 1) = "，" Or Mid(st, 2, 1) = "," Or Mid(st, 2, 1) = "｡" Then
                    g3.DrawString(Mid(st, 2, 1), fonttype1, Brushes.Black, xx + min1, yy)
                    st = st & " "
                    st = st.Remove(0, 1)
                End If
                msum1 = min1
                min2 = 0
                yy = yy + min4
                min1 = 0
            End If
            st = st.Remove(0, 1)
        Next
        gg.Dispose()
        img.Dispose()
    End Sub
    ''' <summary>
    ''' Asks whether to copy the preview. Passing True to SetDataObject keeps the image on the
    ''' clipboard after the application exits. After Form17_Load, the image here is canvas, the
    ''' 610×908 preview, not the full sheet.
    ''' </summary>
    Private Sub PictureBox1_MouseClick(sender As Object, e As MouseEventArgs) Handles PictureBox1.MouseClick
        Dim r As DialogResult = MessageBox.Show("クリックボードにコピーしますか？", "", MessageBoxButtons.YesNo, MessageBoxIcon.Information)
        If r = System.Windows.Forms.DialogResult.Yes Then
            With PictureBox1
                If (.Image IsNot Nothing) Then
                    Clipboard.SetDataObject(.Image, True)
                End If
            End With
            MessageBox.Show("クリックボードにコピーしました。")
        End If
    End Sub

    ''' <summary>
    ''' Builds the sheet once when the form loads: fonts first, then the copied data, a white
    ''' background, six problems in two columns, the divider, and finally the scaled preview.
    ''' </summary>
    Private Sub Form17_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Dim min2, min3, min4 As Integer
        ' Form15's RadioButton1 selects the bold set (bold MS Mincho, bold MS P Gothic, bold
        ' italic Times New Roman); otherwise the regular set is used.
        If Form15.RadioButton1.Checked = True Then
            fonttype1 = fntb
            fonttype2 = fnttb
            fonttype3 = fntccb
        Else
            fonttype1 = fnt
            fonttype2 = fntt
            fonttype3 = fntcc
        End If
        ' Copied element by element from Form15's default instance, indices 1 to 100 only; index 0
        ' and mondai(101) to mondai(121) keep their initial Nothing.
        For j = 1 To 100
            moniti(j) = Form15.moniti(j)
            monkotas(j) = Form15.monkotas(j)
            za(j) = Form15.za(j)
        Next
        For j = 1 To 100
            mondai(j) = Form15.mondai(j)
        Next
        ' A new bitmap starts fully transparent, so this white fill gives the printed and copied
        ' image an opaque background.
        g.FillRectangle(Brushes.White, 0, 0, img.Width, img.Height)
        ' 653 puts the right column just past the divider drawn at x = 650.
        min3 = 653
        min4 = 60
        ' Each k covers one band of the sheet: k = 1, 2, 3 place problems 1 to 3 on the left and 4
        ' to 6 on the right, at y offsets 0, 645 and 1290 added to the stored moniti positions.
        For k = 1 To 3
            Select Case k
                Case 1
                    min2 = 0
                Case 2
                    min2 = 645
                Case 3
                    min2 = 1290
            End Select
            ' Labels are drawn 13 px below the stored y because gyou2 draws text 12 px below its
            ' y, so each label sits level with the first line of its text. StrConv makes the digit
            ' full-width; k = 2 gives "２.".
            g.DrawString(StrConv(k.ToString, VbStrConv.Wide, 0) + ".", fnt, Brushes.Black, 0, moniti(k) + 13 + min2)
            g.DrawString("(1)", fnt, Brushes.Black, 20, moniti(10 + k) + 13 + min2)
            g.DrawString("(2)", fnt, Brushes.Black, 20, moniti(20 + k) + 13 + min2)
            g.DrawString("(3)", fnt, Brushes.Black, 20, moniti(30 + k) + 13 + min2)
            ' Index layout for problem n (n = k on the left): mondai(n) is the stem at moniti(n),
            ' wrapped at 20 units. mondai(10+n), mondai(20+n) and mondai(30+n) are parts (1) to
            ' (3) at the matching moniti slots. monkotas(10+n), monkotas(20+n) and monkotas(30+n)
            ' go at moniti(40+n), moniti(50+n) and moniti(60+n). All parts are wrapped at 18 units
            ' and indented to x = 50, past the part labels.
            gyou2(20, moniti(k) + min2, mondai(k), 20)
            gyou2(50, moniti(10 + k) + min2, mondai(10 + k), 18)
            gyou2(50, moniti(40 + k) + min2, monkotas(10 + k), 18)
            gyou2(50, moniti(20 + k) + min2, mondai(20 + k), 18)
            gyou2(50, moniti(50 + k) + min2, monkotas(20 + k), 18)
            gyou2(50, moniti(30 + k) + min2, mondai(30 + k), 18)
            gyou2(50, moniti(60 + k) + min2, monkotas(30 + k), 18)
            ' The right column repeats the same calls with n = k+3 and every x shifted by min3.
            g.DrawString(StrConv((k + 3).ToString, VbStrConv.Wide, 0) + ".", fnt, Brushes.Black, 0 + min3, moniti(3 + k) + 13 + min2)
            g.DrawString("(1)", fnt, Brushes.Black, 20 + min3, moniti(13 + k) + 13 + min2)
            g.DrawString("(2)", fnt, Brushes.Black, 20 + min3, moniti(23 + k) + 13 + min2)
            g.DrawString("(3)", fnt, Brushes.Black, 20 + min3, moniti(33 + k) + 13 + min2)
            gyou2(20 + min3, moniti(3 + k) + min2, mondai(3 + k), 20)
            gyou2(50 + min3, moniti(13 + k) + min2, mondai(13 + k), 18)
            gyou2(50 + min3, moniti(43 + k) + min2, monkotas(13 + k), 18)
            gyou2(50 + min3, moniti(23 + k) + min2, mondai(23 + k), 18)
            gyou2(50 + min3, moniti(53 + k) + min2, monkotas(23 + k), 18)
            gyou2(50 + min3, moniti(33 + k) + min2, mondai(33 + k), 18)
            gyou2(50 + min3, moniti(63 + k) + min2, monkotas(33 + k), 18)

        Next
        ' Vertical divider between the columns, from y = 50 to y = 1910.
        g.DrawLine(pen1b, 650, 50, 650, 1910)
        ' The sheet is scaled onto canvas only after all drawing is done; anything drawn on img
        ' later would not appear in PictureBox1 unless this step is repeated.
        gc.DrawImage(img, 0, 0, 610, 908)
        PictureBox1.Image = canvas
    End Sub
End Class
