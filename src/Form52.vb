''' <summary>
''' Lays out a printable problem sheet as a bitmap, shows it in PictureBox1, and lets the user print
''' it or copy it to the clipboard. On load, the form copies font choice, vertical offsets, problem
''' texts and counts from Form51, then fills the 1300x1935 page bitmap img through its Graphics g.
''' The layout is two columns of three blocks, chosen by monnum. Each problem string goes through
''' gyou2, a character-by-character renderer. Its single-character markers and paired delimiters
''' produce fractions, roots, stacked signs, small digits and tall brackets, and it wraps lines by
''' width. Zukei3 draws grid diagrams into the scratch bitmap pic, which is then copied onto the
''' page. gyou23 and kakko do the same rendering into the smaller img3 through g3.
''' </summary>
Public Class Form52
    Dim memoryImage As Bitmap 'メモリ上の描画先
    ''' <summary>
    ''' Public page-sized bitmap and its Graphics, kept alongside img/g with the same 1300x1935
    ''' size.
    ''' </summary>
    Public canvas As New Bitmap(1300, 1935)
    Public gc As Graphics = Graphics.FromImage(canvas)
    ''' <summary>
    ''' Main page bitmap. gyou2, gkakko and Form52_Load draw into it through g, and it becomes
    ''' PictureBox1.Image at the end of loading.
    ''' </summary>
    Dim img As New Bitmap(1300, 1935)
    Dim g As Graphics = Graphics.FromImage(img)
    Dim img2 As New Bitmap(600, 600)
    Dim g2 As Graphics = Graphics.FromImage(img2)
    ''' <summary>
    ''' 300x600 side bitmap; gyou23 and kakko draw into it through g3.
    ''' </summary>
    Dim img3 As New Bitmap(300, 600)
    Dim g3 As Graphics = Graphics.FromImage(img3)
    Dim img4 As New Bitmap(600, 600)
    Dim g4 As Graphics = Graphics.FromImage(img4)
    ''' <summary>
    ''' 600x600 scratch bitmap for diagrams. Zukei1–3 clear it to white and redraw it each call, so
    ''' its content must be copied (g.DrawImage) before the next diagram call.
    ''' </summary>
    Dim pic As New Bitmap(600, 600)
    Dim pg As Graphics = Graphics.FromImage(pic)
    Dim fntcm As New Font("Times New Roman", 23) '図形
    Dim fnts As New Font("ＭＳ Ｐ明朝", 16) '図形
    Dim fnt As New Font("ＭＳ 明朝", 20)
    Dim fntb As New Font("ＭＳ 明朝", 20, FontStyle.Bold)
    Dim fntn As New Font("ＭＳ 明朝", 20, FontStyle.Italic) '図形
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
    Dim pen1b As Pen = New Pen(Color.Black, 1)
    Dim pen2b As Pen = New Pen(Color.Black, 2)
    Dim pen3b As Pen = New Pen(Color.Black, 3)
    Dim pen4b As Pen = New Pen(Color.Black, 4)
    Dim hpen As Pen = New Pen(Color.Black, 1)
    Dim npen As Pen = New Pen(Color.Black, 1)
    Dim pen1r As Pen = New Pen(Color.Red, 1)
    Dim rnd As New Random
    Public moniti(100) As Integer
    Public monkotas(100) As String
    Public mondai(120) As String
    Public monnum As Integer
    ''' <summary>
    ''' fonttype1 (body text), fonttype2 (small digits) and fonttype3 (italic Latin letters) are
    ''' assigned only in Form52_Load. gyou2 and gyou23 depend on them, so they must not run before
    ''' the form has loaded.
    ''' </summary>
    Dim fonttype1 As Font
    Dim fonttype2 As Font
    Dim fonttype3 As Font
    Public za(100) As String
    ''' <summary>
    ''' Counts bytes in Shift_JIS, so a character that is one byte there gives LenB = Length and one
    ''' that is two bytes gives twice its Length; gyou2/gyou23 use this to tell half-width from
    ''' full-width glyphs when advancing.
    ''' </summary>
    Public Shared Function LenB(ByVal stTarget As String) As Integer
        Return System.Text.Encoding.GetEncoding("Shift_JIS").GetByteCount(stTarget)
    End Function
    ''' <summary>
    ''' Returns the last iLength characters, or the whole string when iLength exceeds its length
    ''' (for example sRight("abc", 5) = "abc"). A negative iLength makes Substring throw.
    ''' </summary>
    Public Shared Function sRight(ByVal stTarget As String, ByVal iLength As Integer) As String
        If iLength <= stTarget.Length Then
            Return stTarget.Substring(stTarget.Length - iLength)
        Else
            Return stTarget
        End If
    End Function


    ''' <summary>
    ''' Returns the first iLength characters, or the whole string when it is shorter. A negative
    ''' iLength makes Substring throw.
    ''' </summary>
    Public Shared Function sLeft(ByVal stTarget As String, ByVal iLength As Integer) As String
        If iLength <= stTarget.Length Then
            Return stTarget.Substring(0, iLength)
        Else
            Return stTarget
        End If
    End Function

    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        'PrintDocumentオブジェクトの作成
        Dim pd As New Printing.PrintDocument
        ' Each page is produced by pd_PrintPage, which prints only the current PictureBox1 image.
        AddHandler pd.PrintPage, AddressOf pd_PrintPage

        'PrintDialogオブジェクトの作成
        Dim pdlg As New PrintDialog

        ' The print dialog comes first, then page setup; printing starts only if both return OK.
        pdlg.Document = pd

        '印刷のためのページ設定ダイアログボックスを作成する
        'PageSetupDialogオブジェクトの作成
        Dim psdlg As New PageSetupDialog
        '印刷するドキュメントのプロパティを取得
        psdlg.Document = pd
        '余白を設定する
        psdlg.PageSettings.Margins.Top = 150
        ' PageSettings.Margins are in hundredths of an inch, so 150 gives 1.5-inch margins that
        ' the user can still change in the page setup dialog.
        psdlg.PageSettings.Margins.Bottom = 150
        psdlg.PageSettings.Margins.Right = 150
        psdlg.PageSettings.Margins.Left = 150
        'ダイアログボックスを表示する
        If pdlg.ShowDialog() = DialogResult.OK Then
            If psdlg.ShowDialog() = DialogResult.OK Then
                '印刷の実行
                pd.Print()
            End If
        End If

    End Sub


    ''' <summary>
    ''' Draws PictureBox1.Image stretched into the margin rectangle. The 1300x1935 image is scaled
    ''' to that rectangle's size rather than printed at pixel size, and the document always ends
    ''' after one page.
    ''' </summary>
    Private Sub pd_PrintPage(ByVal sender As Object, _
        ByVal e As System.Drawing.Printing.PrintPageEventArgs)

        'Marginsを設定すること
        Dim m As Rectangle = e.MarginBounds

        '縮小表示して印刷
        e.Graphics.DrawImage(PictureBox1.Image, m)

        'まだ印刷するページがあるか設定
        e.HasMorePages = False
    End Sub

    ''' <summary>
    ''' Draws a "{" glyph into a 30x60 white tile, then stretches it to 30 wide by bai tall onto g3.
    ''' The tile is placed 10 px left and 13 px above (xx, yy) so the brace's visible stroke lines
    ''' up with the given point.
    ''' </summary>
    Sub kakko(xx As Integer, yy As Integer, bai As Integer)

        Dim img As New Bitmap(30, 60)
        Dim g As Graphics = Graphics.FromImage(img)
        g.FillRectangle(Brushes.White, 0, 0, 30, 60)
        g.DrawString("{", fntc, Brushes.Black, 0, 0)
        ' The tile is opaque white, so it also blanks anything already underneath its 30xbai area.
        g3.DrawImage(img, xx - 10, yy - 13, 30, bai)

        g.Dispose()
        img.Dispose()
    End Sub
    ''' <summary>
    ''' Same as kakko, but it draws the stretched brace onto the main page through g instead of g3.
    ''' </summary>
    Sub gkakko(xx As Integer, yy As Integer, bai As Integer)

        Dim kimg As New Bitmap(30, 60)
        Dim kg As Graphics = Graphics.FromImage(kimg)
        kg.FillRectangle(Brushes.White, 0, 0, 30, 60)
        kg.DrawString("{", fntc, Brushes.Black, 0, 0)
        g.DrawImage(kimg, xx - 10, yy - 13, 30, bai)

        kg.Dispose()
        kimg.Dispose()
    End Sub
    ''' <summary>
    ''' Renders st at (xx, yy) on the page one character at a time, with x offset i in pixels and a
    ''' width count j in half-width units. The first character is read and the string is shifted
    ''' left by one on every pass. Markers switch to special drawings, and paired delimiters
    ''' (&amp;…&amp;, @…@, ¢…¢, #num/den#) consume several characters in one pass. The loop count is
    ''' fixed at the start, so those cases append spaces to keep st long enough that the final
    ''' Remove never runs on an empty string; the spare passes draw blanks.
    ''' </summary>
    Sub gyou2(xx As Integer, yy As Integer, st As String, su As Integer)
        Dim i, j, title, kaigyou, title2, title3, k, tate, bunsu, n1, ss2, ruto As Integer
        Dim num, num2, sss As String
        Dim flag As Boolean
        Dim kimg As New Bitmap(50, 100)
        Dim kg As Graphics = Graphics.FromImage(kimg)
        ' flag persists across the whole string. Þ, ß and á set it and Ý clears it; it is read
        ' only when drawing plain fraction-denominator characters, shifting them 4 px lower.
        flag = False
        ' Each wrapped line starts 40 px below the previous one.
        kaigyou = 40
        yy = 12 + yy
        i = 0 'xの位置
        j = 0 '文字数
        For m = 1 To st.Length
            If Strings.Left(st, 1) = "Þ" Then
                flag = True
            ElseIf Strings.Left(st, 1) = "Ý" Then
                flag = False
            ElseIf Strings.Left(st, 1) >= "a" And Strings.Left(st, m) < "{" Then
                ' Latin letters use the italic fonttype3, raised 4 px to align with body text. m
                ' and w are wider, so they advance 22 px instead of 15, and each counts as one
                ' width unit.
                g.DrawString(Strings.Left(st, 1), fonttype3, Brushes.Black, xx + i, yy - 6 + 2)
                If Strings.Left(st, 1) = "m" Or Strings.Left(st, 1) = "w" Then
                    i = i + 22
                Else
                    i = i + 15
                End If
                j += 1
            ElseIf Strings.Left(st, 1) = "~" Then
                ' ~ and ¡ draw a small "3" and "4" in fonttype2 at the text baseline, advancing 12
                ' px.
                g.DrawString("3", fonttype2, Brushes.Black, xx + i + 3, yy)
                i = i + 12
                j += 1
            ElseIf Strings.Left(st, 1) = "¡" Then
                g.DrawString("4", fonttype2, Brushes.Black, xx + i + 3, yy)
                i = i + 12
                j += 1

                '半角文字
            ElseIf Strings.Left(st, 1) = "Í" Then
                ' Í, Ì, Ú and Ù draw "(", ")", "{" and "}" into the 50x100 scratch tile kimg. The
                ' tile is drawn at 50x200, doubling its height, so the bracket spans tall content
                ' such as fractions. Its white background covers what is under it, so brackets
                ' must be drawn before the content to their right.
                kg.FillRectangle(Brushes.White, 0, 0, 50, 100)
                kg.DrawString("(", fonttype1, Brushes.Black, -7, 0)
                g.DrawImage(kimg, xx + i + 5, yy - 12, 50, 200)
                i = i + 11
                j += 1
            ElseIf Strings.Left(st, 1) = "Ì" Then
                kg.FillRectangle(Brushes.White, 0, 0, 50, 100)
                kg.DrawString(")", fonttype1, Brushes.Black, -4, 0)
                g.DrawImage(kimg, xx + i + 3, yy - 12, 50, 200)
                ' Net advance is 12 px for closing brackets, against 11 for opening ones.
                i = i + 14 - 2 - 3 + 3
                j += 1
            ElseIf Strings.Left(st, 1) = "Ú" Then
                kg.FillRectangle(Brushes.White, 0, 0, 50, 100)
                kg.DrawString("{", fonttype1, Brushes.Black, -7, 0)
                g.DrawImage(kimg, xx + i + 5, yy - 12, 50, 200)
                i = i + 11
                j += 1
            ElseIf Strings.Left(st, 1) = "Ù" Then
                kg.FillRectangle(Brushes.White, 0, 0, 50, 100)
                kg.DrawString("}", fonttype1, Brushes.Black, -4, 0)
                g.DrawImage(kimg, xx + i + 3, yy - 12, 50, 200)
                i = i + 14 - 2 - 3 + 3
                j += 1

            ElseIf Strings.Left(st, 1) = "&" Then
                ' &text& draws √ followed by text, with a line over text at yy+1. For "2": √ at
                ' i+3, "2" at i+22, i grows by 1*16+24 = 40, and the line runs from the new i−16
                ' to i. The closing & is left at the front of st and is removed by the Remove at
                ' the end of the pass.
                st = st.Remove(0, 1) + "   "
                title2 = st.IndexOf("&")
                num = Strings.Left(st, title2)
                sss = ""
                For n1 = 1 To num.Length + 2
                    sss = sss + " "
                Next
                ' Removes the enclosed text and pads by its length plus 2. That exceeds the
                ' characters consumed, so later passes still have something to remove.
                st = st.Remove(0, title2) + sss
                g.DrawString("√", fonttype1, Brushes.Black, xx + i + 3, yy)
                g.DrawString(num, fonttype1, Brushes.Black, xx + i + 3 + 19, yy)
                i = i + num.Length * 16 + 24
                j += num.Length + 1
                g.DrawLine(pen1b, xx + i - num.Length * 16, yy + 1, xx + i, yy + 1)

            ElseIf Strings.Left(st, 1) = "@" Then
                ' @text@ draws the enclosed text as one string and advances 16 px per character,
                ' without the per-character width rules of the default branch.
                st = st.Remove(0, 1) + "   "
                title2 = st.IndexOf("@")
                num = Strings.Left(st, title2)
                sss = ""
                For n1 = 1 To num.Length + 2
                    sss = sss + " "
                Next
                st = st.Remove(0, title2) + sss
                g.DrawString(num, fonttype1, Brushes.Black, xx + i + 3, yy)
                i = i + num.Length * 16
                j = j + num.Length
            ElseIf Strings.Left(st, 1) = "¢" Then
                ' ¢text¢ draws the text like @…@, then adds a 24x10 arc above it. The arc runs
                ' from 185° through 170°, centred about half a text-width back from the new i.
                st = st.Remove(0, 1) + "   "
                title2 = st.IndexOf("¢")
                num = Strings.Left(st, title2)
                sss = ""
                For n1 = 1 To num.Length + 2
                    sss = sss + " "
                Next
                st = st.Remove(0, title2) + sss
                g.DrawString(num, fonttype1, Brushes.Black, xx + i + 3, yy)
                i = i + num.Length * 16
                j = j + num.Length
                g.DrawArc(pen1b, xx + i - num.Length * 8 - 8, yy - 2, 24, 10, 185, 170)
            ElseIf Strings.Left(st, 1) = "Æ" Then
                ' Æ stacks "+" over "-", 10 px apart, in a 17 px slot.
                g.DrawString("+", fonttype1, Brushes.Black, xx + i + 3, yy - 2)
                g.DrawString("-", fonttype1, Brushes.Black, xx + i + 3, yy + 8)
                i = i + 17
                j += 1

            ElseIf Strings.Left(st, 1) = "^" Then
                ' ^ draws a small "2" on the baseline, while Ò and Ó below draw "2" and "3" 12 px
                ' higher.
                g.DrawString("2", fonttype2, Brushes.Black, xx + i + 3, yy)
                i = i + 12
                j += 1

            ElseIf Strings.Left(st, 1) = "Ò" Then
                g.DrawString("2", fonttype2, Brushes.Black, xx + i + 3, yy - 12)
                i = i + 12
                j += 1

            ElseIf Strings.Left(st, 1) = "Ó" Then
                g.DrawString("3", fonttype2, Brushes.Black, xx + i + 3, yy - 12)
                i = i + 12
                j += 1
            ElseIf Strings.Left(st, 1) = "#" Then
                ' #num/den# is a fraction. num is everything before "/" and num2 everything up to
                ' the closing "#". Each cut is followed by padding longer than the consumed text
                ' so the fixed-count loop can finish. The closing # is removed at the end of the
                ' pass.
                st = st.Remove(0, 1) + "  "
                title2 = st.IndexOf("/")
                num = Strings.Left(st, title2)
                st = st.Remove(0, title2 + 1) + "                   　  "
                title2 = st.IndexOf("#")
                num2 = Strings.Left(st, title2)
                st = st.Remove(0, title2) + "                    　 "
                i += 2

                ' A numerator of "0" prints just 0, and a denominator of "1" prints only the
                ' numerator; neither case draws a bar.
                If num = "0" Then
                    g.DrawString("0", fonttype1, Brushes.Black, xx + i, yy)
                    i += 15
                    j += 1
                ElseIf num2 = "1" Then
                    g.DrawString(num, fonttype1, Brushes.Black, xx + i, yy)
                    i = i + num.Length * 15
                    j = j + num.ToString.Length
                ElseIf num.ToString.Length < num2.ToString.Length Then
                    tate = (num2.ToString.Length - num.ToString.Length) * 7
                    title = xx + i + 5
                    ruto = 0
                    title3 = 0
                    k = 0
                    bunsu = 0
                    title2 = 0


                    For t = 0 To num.Length - 1
                        ' √ inside a numerator draws the glyph and skips 17 px. ss2 marks where
                        ' the overline starts, and n1 counts characters from √ to the end of num,
                        ' which gives the default overline length.
                        If num.Substring(t, 1) = "√" Then
                            g.DrawString("√", fonttype1, Brushes.Black, title + tate, yy - 12)

                            title3 = title + 15 + 5
                            title = title + 15 + 2
                            ruto = 6
                            bunsu = 2
                            ss2 = title
                            n1 = num.Length - num.IndexOf("√")
                            Continue For
                        End If

                        If num.Substring(t, 1) = "Æ" Then
                            g.DrawString("+", fonttype1, Brushes.Black, title + tate, yy - 14)
                            g.DrawString("-", fonttype1, Brushes.Black, title + tate, yy - 4)
                            title = title + 14
                        ElseIf num.Substring(t, 1) = "^" Then
                            g.DrawString("2", fonttype2, Brushes.Black, title + tate + 4, yy - 12)
                            title = title + 10
                        ElseIf num.Substring(t, 1) >= "a" And num.Substring(t, 1) <= "z" Then
                            g.DrawString(num.Substring(t, 1), fonttype3, Brushes.Black, title + tate, yy - 12 - 5 + 2)
                            title = title + 14
                        Else
                            g.DrawString(num.Substring(t, 1), fonttype1, Brushes.Black, title + tate, yy - 12)
                            title = title + 14
                        End If
                        ' After a root, the position of the last + or − is kept in title2 so the
                        ' overline stops before that sign instead of covering the whole remainder.
                        If ruto = 6 Then
                            If num.Substring(t, 1) = "+" Or num.Substring(t, 1) = "-" Then
                                title2 = title + 5 - 14

                            End If
                        End If
                    Next
                    If num.IndexOf("√") >= 0 Then
                        ' The overline ends at title2 if a sign was found, otherwise at ss2 +
                        ' 15*n1 − 7, all shifted by tate.
                        g.DrawLine(pen1b, ss2 + tate, yy - 11, If(title2 > 0, title2 + tate, ss2 + tate + 15 * n1 - 7), yy - 11)
                    End If

                    ' Denominator characters are spaced 15 px apart. Latin letters use fonttype3,
                    ' ^ gives a small 2, and ß / á draw √ with a 10 px or 25 px overline and set
                    ' flag.
                    For t = 0 To num2.Length - 1
                        If num2.Substring(t, 1) >= "a" And num2.Substring(t, 1) <= "z" Then
                            g.DrawString(num2.Substring(t, 1), fonttype3, Brushes.Black, xx + i + 5 + 15 * t, 23 + yy - 12 - 5 + 2)
                        ElseIf num2.Substring(t, 1) = "^" Then
                            g.DrawString("2", fonttype2, Brushes.Black, xx + i + 5 + 15 * t, 23 + yy - 12 + 2)
                        ElseIf num2.Substring(t, 1) = "ß" Then
                            g.DrawString("√", fonttype1, Brushes.Black, xx + i + 5 + 15 * t, 23 + yy - 8)
                            flag = True
                            g.DrawLine(pen1b, xx + i + 15 + 15 * (t + 1), 25 + yy - 9, xx + i + 15 + 15 * (t + 1) + 10, 25 + yy - 9)
                        ElseIf num2.Substring(t, 1) = "á" Then
                            g.DrawString("√", fonttype1, Brushes.Black, xx + i + 5 + 15 * t, 23 + yy - 8)
                            flag = True
                            g.DrawLine(pen1b, xx + i + 15 + 15 * (t + 1), 25 + yy - 9, xx + i + 15 + 15 * (t + 1) + 25, 25 + yy - 9)
                        Else
                            If flag = False Then
                                g.DrawString(num2.Substring(t, 1), fonttype1, Brushes.Black, xx + i + 5 + 15 * t, 23 + yy - 12)

                            Else
                                g.DrawString(num2.Substring(t, 1), fonttype1, Brushes.Black, xx + i + 5 + 15 * t, 23 + yy - 8)
                            End If

                        End If
                    Next
                    ' The bar length comes from the denominator width at 13 px per character. j
                    ' counts the denominator length plus one for the fraction.
                    ss2 = num2.ToString.Length * 13 + 5
                    g.DrawLine(pen1b, xx + i + 5, 25 + yy - 12, xx + i + ss2 + 13, 25 + yy - 12)
                    i = i + ss2 + 7 + 5
                    j = j + num2.ToString.Length + 1
                Else
                    ' Numerator at least as long: tate now centres the denominator under it, and
                    ' bunsu shifts the denominator 2 px more when the numerator holds a root. ruto
                    ' adds 6 px to the bar and to the advance in that case.
                    tate = (num.ToString.Length - num2.ToString.Length) * 7
                    title = xx + i + 5
                    ruto = 0
                    title3 = 0
                    k = 0
                    bunsu = 0
                    title2 = 0
                    For t = 0 To num.Length - 1
                        If num.Substring(t, 1) = "√" Then
                            g.DrawString("√", fonttype1, Brushes.Black, title, yy - 12)
                            title3 = title + 15 + 5

                            title = title + 15 + 2
                            ruto = 6
                            bunsu = 2
                        ElseIf num.Substring(t, 1) = "Æ" Then
                            g.DrawString("+", fonttype1, Brushes.Black, title, yy - 14)
                            g.DrawString("-", fonttype1, Brushes.Black, title, yy - 4)
                            title = title + 14
                        ElseIf num.Substring(t, 1) = "^" Then
                            g.DrawString("2", fonttype2, Brushes.Black, title + 4, yy - 12)
                            title = title + 10
                        Else
                            If num.Substring(t, 1) >= "a" And num.Substring(t, 1) <= "z" Then
                                g.DrawString(num.Substring(t, 1), fonttype3, Brushes.Black, title, yy - 12 - 5 + 2)
                            Else
                                g.DrawString(num.Substring(t, 1), fonttype1, Brushes.Black, title, yy - 12)
                            End If

                            title = title + 14
                        End If
                        If ruto = 6 Then
                            If num.Substring(t, 1) = "+" Or num.Substring(t, 1) = "-" Then
                                title2 = title + 5 - 14
                            End If
                        End If
                    Next

                    ' Numerator root overline: it runs from title3 (just right of √) to the last +
                    ' or − position if one precedes the end, else to the end of the numerator plus
                    ' 5 px.
                    If ruto = 6 Then
                        title = title + 5
                        If title > title2 And title2 > 0 Then
                            g.DrawLine(pen1b, title3, yy - 11, title2, yy - 11)
                        Else
                            g.DrawLine(pen1b, title3, yy - 11, title, yy - 11)
                        End If
                    End If

                    For t = 0 To num2.Length - 1
                        If num2.Substring(t, 1) >= "a" And num2.Substring(t, 1) <= "z" Then
                            g.DrawString(num2.Substring(t, 1), fonttype3, Brushes.Black, xx + i + 5 + tate + bunsu + 15 * t, 23 + yy - 12 - 5 + 2)
                        ElseIf num2.Substring(t, 1) = "^" Then
                            g.DrawString("2", fonttype2, Brushes.Black, xx + i + 5 + tate + bunsu + 15 * t, 23 + yy - 12 + 2)
                        ElseIf num2.Substring(t, 1) = "ß" Then
                            g.DrawString("√", fonttype1, Brushes.Black, xx + i + 5 + tate + bunsu + 15 * t, 23 + yy - 8)
                            flag = True
                            g.DrawLine(pen1b, xx + i + 15 + tate + bunsu + 15 * (t + 1), 25 + yy - 9, xx + i + 15 + tate + bunsu + 15 * (t + 1) + 10, 25 + yy - 9)
                        ElseIf num2.Substring(t, 1) = "á" Then
                            g.DrawString("√", fonttype1, Brushes.Black, xx + i + 5 + tate + bunsu + 15 * t, 23 + yy - 8)
                            flag = True
                            g.DrawLine(pen1b, xx + i + 15 + tate + bunsu + 15 * (t + 1), 25 + yy - 9, xx + i + 15 + tate + bunsu + 15 * (t + 1) + 25, 25 + yy - 9)
                        Else
                            If flag = False Then
                                g.DrawString(num2.Substring(t, 1), fonttype1, Brushes.Black, xx + i + 5 + tate + bunsu + 15 * t, 23 + yy - 12)
                            Else
                                g.DrawString(num2.Substring(t, 1), fonttype1, Brushes.Black, xx + i + 5 + tate + bunsu + 15 * t, 23 + yy - 8)
                            End If
                        End If
                    Next
                    ' Bar length is 14 px per numerator character plus 5. For "12"/"3" without a
                    ' root, ss2 = 33, the bar ends at i+40 and i advances 35.
                    ss2 = num.ToString.Length * 14 + 5
                    g.DrawLine(pen1b, xx + i + 5, 25 + yy - 12, xx + i + ss2 + 7 + ruto, 25 + yy - 12)
                    i = i + ss2 + 7 + 5 + ruto - 5
                    j = j + num.ToString.Length + 1
                End If
            Else
                ' Default branch: a character that is one byte in Shift_JIS advances 14 px and 1
                ' unit. Any wider character advances 28 px and 2 units, except "°", which advances
                ' 12 px.
                g.DrawString(Strings.Left(st, 1), fonttype1, Brushes.Black, xx + i, yy)
                If Strings.Left(st, 1).Length = LenB(Strings.Left(st, 1)) Then
                    i = i + 14
                    j += 1
                Else
                    If Strings.Left(st, 1) = "°" Then
                        i = i + 12
                    Else
                        i = i + 28
                    End If

                    j = j + 2
                End If
            End If
            ' Wraps once j reaches 2*su units or i passes 27*su px. For su = 20 that is 40 units
            ' or 540 px.
            If j >= su * 2 Or i > 27 * su Then
                ' If the next character is a closing punctuation mark, it is drawn at the end of
                ' the current line instead of starting the next one. Appending a space and
                ' removing the current character here, then removing the punctuation below, skips
                ' it without shortening st.
                If Mid(st, 2, 1) = "。" Or Mid(st, 2, 1) = "，" Or Mid(st, 2, 1) = "," Or Mid(st, 2, 1) = "｡" Then
                    g.DrawString(Mid(st, 2, 1), fonttype1, Brushes.Black, xx + i, yy)
                    st = st + " "
                    st = st.Remove(0, 1)
                End If
                n1 = i
                j = 0
                yy = yy + kaigyou
                i = 0
            End If
            ' Drops the character just handled, and for delimiter cases their closing marker, so
            ' Strings.Left(st, 1) is the next character on the following pass.
            st = st.Remove(0, 1)
        Next
        kg.Dispose()
        kimg.Dispose()
    End Sub
    ''' <summary>
    ''' Same renderer as gyou2 but drawn onto g3 (img3) instead of the page. It has no Þ/Ý markers
    ''' and no flag, and its denominators handle only Latin letters and plain characters. The same
    ''' padding and wrapping rules keep the fixed-count loop within the string.
    ''' </summary>
    Sub gyou23(xx As Integer, yy As Integer, st As String, su As Integer)
        Dim i, j, title, kaigyou, title2, title3, k, tate, bunsu, n1, ss2, ruto As Integer
        Dim num, num2, sss As String
        Dim kimg As New Bitmap(50, 100)
        Dim kg As Graphics = Graphics.FromImage(kimg)
        kaigyou = 40
        yy = 12 + yy
        i = 0 'xの位置
        j = 0 '文字数
        For m = 1 To st.Length
            ' Lowercase Latin letters in italic fonttype3, with m and w wider than the rest.
            If Strings.Left(st, 1) >= "a" And Strings.Left(st, 1) <= "z" Then
                g3.DrawString(Strings.Left(st, 1), fonttype3, Brushes.Black, xx + i, yy - 6 + 2)
                If Strings.Left(st, 1) = "m" Or Strings.Left(st, 1) = "w" Then
                    i = i + 22
                Else
                    i = i + 15
                End If
                j += 1
            ElseIf Strings.Left(st, 1) = "~" Then
                g3.DrawString("3", fonttype2, Brushes.Black, xx + i + 3, yy)
                i = i + 12
                j += 1
            ElseIf Strings.Left(st, 1) = "¡" Then
                g3.DrawString("4", fonttype2, Brushes.Black, xx + i + 3, yy)
                i = i + 12
                j += 1
                '半角文字
            ElseIf Strings.Left(st, 1) = "Í" Then
                ' Bracket markers stretch a 50x100 tile to double height on g3; the tile's white
                ' background covers earlier drawing there.
                kg.FillRectangle(Brushes.White, 0, 0, 50, 100)
                kg.DrawString("(", fonttype1, Brushes.Black, -7, 0)
                g3.DrawImage(kimg, xx + i + 5, yy - 12, 50, 200)
                i = i + 11
                j += 1
            ElseIf Strings.Left(st, 1) = "Ì" Then
                kg.FillRectangle(Brushes.White, 0, 0, 50, 100)
                kg.DrawString(")", fonttype1, Brushes.Black, -4, 0)
                g3.DrawImage(kimg, xx + i + 3, yy - 12, 50, 200)
                i = i + 14 - 2 - 3 + 3
                j += 1
            ElseIf Strings.Left(st, 1) = "Ú" Then
                kg.FillRectangle(Brushes.White, 0, 0, 50, 100)
                kg.DrawString("{", fonttype1, Brushes.Black, -7, 0)
                g3.DrawImage(kimg, xx + i + 5, yy - 12, 50, 200)
                i = i + 11
                j += 1
            ElseIf Strings.Left(st, 1) = "Ù" Then
                kg.FillRectangle(Brushes.White, 0, 0, 50, 100)
                kg.DrawString("}", fonttype1, Brushes.Black, -4, 0)
                g3.DrawImage(kimg, xx + i + 3, yy - 12, 50, 200)
                i = i + 14 - 2 - 3 + 3
                j += 1

            ElseIf Strings.Left(st, 1) = "&" Then
                ' &text& draws a root with overline; the padding exceeds what is consumed, so the
                ' loop cannot run out of characters.
                st = st.Remove(0, 1) + "   "
                title2 = st.IndexOf("&")
                num = Strings.Left(st, title2)
                sss = ""
                For n1 = 1 To num.Length + 2
                    sss = sss + " "
                Next
                st = st.Remove(0, title2) + sss
                g3.DrawString("√", fonttype1, Brushes.Black, xx + i + 3, yy)
                g3.DrawString(num, fonttype1, Brushes.Black, xx + i + 3 + 19, yy)
                i = i + num.Length * 16 + 24
                j += num.Length + 1
                g3.DrawLine(pen1b, xx + i - num.Length * 16, yy + 1, xx + i, yy + 1)
            ElseIf Strings.Left(st, 1) = "@" Then
                ' @text@ draws the enclosed text as a single string at 16 px per character.
                st = st.Remove(0, 1) + "   "
                title2 = st.IndexOf("@")
                num = Strings.Left(st, title2)
                sss = ""
                For n1 = 1 To num.Length + 2
                    sss = sss + " "
                Next
                st = st.Remove(0, title2) + sss
                g3.DrawString(num, fonttype1, Brushes.Black, xx + i + 3, yy)
                i = i + num.Length * 16
                j = j + num.Length
            ElseIf Strings.Left(st, 1) = "¢" Then
                ' ¢text¢ draws the text and an arc above it, placed as in gyou2.
                st = st.Remove(0, 1) + "   "
                title2 = st.IndexOf("¢")
                num = Strings.Left(st, title2)
                sss = ""
                For n1 = 1 To num.Length + 2
                    sss = sss + " "
                Next
                st = st.Remove(0, title2) + sss
                g3.DrawString(num, fonttype1, Brushes.Black, xx + i + 3, yy)
                i = i + num.Length * 16
                j = j + num.Length
                g3.DrawArc(pen1b, xx + i - num.Length * 8 - 8, yy - 2, 24, 10, 185, 170)
            ElseIf Strings.Left(st, 1) = "Æ" Then
                g3.DrawString("+", fonttype1, Brushes.Black, xx + i + 3, yy - 2)
                g3.DrawString("-", fonttype1, Brushes.Black, xx + i + 3, yy + 8)
                i = i + 17
                j += 1

            ElseIf Strings.Left(st, 1) = "^" Then
                g3.DrawString("2", fonttype2, Brushes.Black, xx + i + 3, yy)
                i = i + 12
                j += 1

            ElseIf Strings.Left(st, 1) = "Ò" Then
                g3.DrawString("2", fonttype2, Brushes.Black, xx + i + 3, yy - 12)
                i = i + 12
                j += 1

            ElseIf Strings.Left(st, 1) = "Ó" Then
                g3.DrawString("3", fonttype2, Brushes.Black, xx + i + 3, yy - 12)
                i = i + 12
                j += 1
            ElseIf Strings.Left(st, 1) = "#" Then
                ' #num/den# fraction, split and padded exactly as in gyou2.
                st = st.Remove(0, 1) + "  "
                title2 = st.IndexOf("/")
                num = Strings.Left(st, title2)
                st = st.Remove(0, title2 + 1) + "                   　  "
                title2 = st.IndexOf("#")
                num2 = Strings.Left(st, title2)
                st = st.Remove(0, title2) + "                    　 "
                i += 2
                ' "0" numerator or "1" denominator prints a single value without a bar.
                If num = "0" Then
                    g3.DrawString("0", fonttype1, Brushes.Black, xx + i, yy)
                    i += 15
                    j += 1
                ElseIf num2 = "1" Then
                    g3.DrawString(num, fonttype1, Brushes.Black, xx + i, yy)
                    i = i + num.Length * 15
                    j = j + num.ToString.Length
                ElseIf num.ToString.Length < num2.ToString.Length Then
                    ' Shorter numerator is centred by 7 px per character of difference; the bar
                    ' width follows the denominator at 13 px per character.
                    tate = (num2.ToString.Length - num.ToString.Length) * 7

                    title = xx + i + 5
                    ruto = 0
                    title3 = 0
                    k = 0
                    bunsu = 0
                    title2 = 0


                    For t = 0 To num.Length - 1
                        If num.Substring(t, 1) = "√" Then
                            g3.DrawString("√", fonttype1, Brushes.Black, title + tate, yy - 12)

                            title3 = title + 15 + 5
                            title = title + 15 + 2
                            ss2 = title
                            n1 = num.Length - num.IndexOf("√")
                            ruto = 6
                            bunsu = 2
                        ElseIf num.Substring(t, 1) = "Æ" Then
                            g3.DrawString("+", fonttype1, Brushes.Black, title + tate, yy - 14)
                            g3.DrawString("-", fonttype1, Brushes.Black, title + tate, yy - 4)
                            title = title + 14
                        ElseIf num.Substring(t, 1) = "^" Then
                            g3.DrawString("2", fonttype2, Brushes.Black, title + tate + 4, yy - 12)
                            title = title + 10
                        Else
                            If num.Substring(t, 1) >= "a" And num.Substring(t, 1) <= "z" Then
                                g3.DrawString(num.Substring(t, 1), fonttype3, Brushes.Black, title + tate, yy - 12 - 5 + 2)
                            Else
                                g3.DrawString(num.Substring(t, 1), fonttype1, Brushes.Black, title + tate, yy - 12)
                            End If

                            title = title + 14
                        End If
                        If ruto = 6 Then
                            If num.Substring(t, 1) = "+" Or num.Substring(t, 1) = "-" Then
                                title2 = title + 5 - 14

                            End If
                        End If
                    Next
                    ' Root overline stops at the last + or − after √ if any, otherwise it runs n1
                    ' characters from the root.
                    If num.IndexOf("√") >= 0 Then
                        g3.DrawLine(pen1b, ss2 + tate, yy - 11, If(title2 > 0, title2 + tate, ss2 + tate + 15 * n1 - 7), yy - 11)
                    End If

                    For t = 0 To num2.Length - 1
                        If num2.Substring(t, 1) >= "a" And num2.Substring(t, 1) <= "z" Then
                            g3.DrawString(num2.Substring(t, 1), fonttype3, Brushes.Black, xx + i + 5 + 15 * t, 23 + yy - 12 - 5 + 2)
                        Else
                            g3.DrawString(num2.Substring(t, 1), fonttype1, Brushes.Black, xx + i + 5 + 15 * t, 23 + yy - 12)
                        End If
                    Next
                    ' Bar from i+5 to i+ss2+13; i advances ss2+12.
                    ss2 = num2.ToString.Length * 13 + 5
                    g3.DrawLine(pen1b, xx + i + 5, 25 + yy - 12, xx + i + ss2 + 13, 25 + yy - 12)
                    i = i + ss2 + 7 + 5
                    j = j + num2.ToString.Length + 1
                Else
                    ' Longer or equal numerator: the denominator is centred with tate and shifted
                    ' by bunsu when a root is present.
                    tate = (num.ToString.Length - num2.ToString.Length) * 7

                    title = xx + i + 5
                    ruto = 0
                    title3 = 0
                    k = 0
                    bunsu = 0
                    title2 = 0
                    For t = 0 To num.Length - 1
                        If num.Substring(t, 1) = "√" Then
                            g3.DrawString("√", fonttype1, Brushes.Black, title, yy - 12)
                            title3 = title + 15 + 5

                            title = title + 15 + 2
                            ruto = 6
                            bunsu = 2
                        ElseIf num.Substring(t, 1) = "Æ" Then
                            g3.DrawString("+", fonttype1, Brushes.Black, title, yy - 14)
                            g3.DrawString("-", fonttype1, Brushes.Black, title, yy - 4)
                            title = title + 14
                        ElseIf num.Substring(t, 1) = "^" Then
                            g3.DrawString("2", fonttype2, Brushes.Black, title + 4, yy - 12)
                            title = title + 10
                        Else
                            If num.Substring(t, 1) >= "a" And num.Substring(t, 1) <= "z" Then
                                g3.DrawString(num.Substring(t, 1), fonttype3, Brushes.Black, title, yy - 12 - 5 + 2)
                            Else
                                g3.DrawString(num.Substring(t, 1), fonttype1, Brushes.Black, title, yy - 12)
                            End If

                            title = title + 14
                        End If
                        If ruto = 6 Then
                            If num.Substring(t, 1) = "+" Or num.Substring(t, 1) = "-" Then
                                title2 = title + 5 - 14
                            End If
                        End If
                    Next

                    ' Overline ends at the last sign after √ when one lies before the end;
                    ' otherwise it runs to the end of the numerator.
                    If ruto = 6 Then
                        title = title + 5
                        If title > title2 And title2 > 0 Then
                            g3.DrawLine(pen1b, title3, yy - 11, title2, yy - 11)
                        Else
                            g3.DrawLine(pen1b, title3, yy - 11, title, yy - 11)
                        End If
                    End If


                    For t = 0 To num2.Length - 1
                        If num2.Substring(t, 1) >= "a" And num2.Substring(t, 1) <= "z" Then
                            g3.DrawString(num2.Substring(t, 1), fonttype3, Brushes.Black, xx + i + 5 + tate + bunsu + 15 * t, 23 + yy - 12 - 5 + 2)
                        Else
                            g3.DrawString(num2.Substring(t, 1), fonttype1, Brushes.Black, xx + i + 5 + tate + bunsu + 15 * t, 23 + yy - 12)
                        End If
                    Next
                    ' Bar width follows the numerator at 14 px per character, plus ruto when a
                    ' root appears.
                    ss2 = num.ToString.Length * 14 + 5
                    g3.DrawLine(pen1b, xx + i + 5, 25 + yy - 12, xx + i + ss2 + 7 + ruto, 25 + yy - 12)
                    i = i + ss2 + 7 + 5 + ruto - 5
                    j = j + num.ToString.Length + 1


                End If
            Else
                ' Single-byte characters take 14 px and 1 unit, wider ones 28 px and 2 units, and
                ' "°" takes 12 px.
                g3.DrawString(Strings.Left(st, 1), fonttype1, Brushes.Black, xx + i, yy)
                If Strings.Left(st, 1).Length = LenB(Strings.Left(st, 1)) Then
                    i = i + 14
                    j += 1
                Else
                    If Strings.Left(st, 1) = "°" Then
                        i = i + 12
                    Else
                        i = i + 28
                    End If

                    j = j + 2
                End If
            End If
            ' Wrap threshold is 2*su width units or 27*su px, and a trailing punctuation mark is
            ' kept on the current line.
            If j >= su * 2 Or i > 27 * su Then
                If Mid(st, 2, 1) = "。" Or Mid(st, 2, 1) = "，" Or Mid(st, 2, 1) = "," Or Mid(st, 2, 1) = "｡" Then
                    g3.DrawString(Mid(st, 2, 1), fonttype1, Brushes.Black, xx + i, yy)
                    st = st + " "
                    st = st.Remove(0, 1)
                End If
                n1 = i
                j = 0
                yy = yy + kaigyou
                i = 0
            End If
            st = st.Remove(0, 1)
        Next
        kg.Dispose()
        kimg.Dispose()
    End Sub

    ''' <summary>
    ''' After a Yes answer, copies the shown image with copy = True so the clipboard keeps it after
    ''' the program exits. The confirmation message appears on Yes whether or not an image is
    ''' present.
    ''' </summary>
    Private Sub PictureBox1_MouseClick(sender As Object, e As MouseEventArgs) Handles PictureBox1.MouseClick
        Dim ret = MessageBox.Show("クリックボードにコピーしますか？", "", MessageBoxButtons.YesNo, MessageBoxIcon.Information)

        If ret = DialogResult.Yes Then
            With PictureBox1
                If Not .Image Is Nothing Then
                    Clipboard.SetDataObject(.Image, True)
                End If
            End With

            MessageBox.Show("クリックボードにコピーしました。")
            Exit Sub
        End If
    End Sub

    ''' <summary>
    ''' Draws a grid of x1 columns 70 px apart and x2 rows 50 px apart with its top-left at (100,
    ''' 200). 出発 labels the bottom-left corner and 終点 the top-right. With x1 = 4 and x2 = 3 the
    ''' lines span 210x100 px.
    ''' </summary>
    Sub Zukei1(x1 As Integer, x2 As Integer)
        pg.FillRectangle(Brushes.White, 0, 0, 600, 600)
        ' Values below 1 give empty loops but still negative-width label positions; the grid
        ' assumes x1 and x2 are at least 1.
        For k = 0 To x2 - 1
            pg.DrawLine(pen2b, 100, 200 + 50 * k, 100 + 70 * (x1 - 1), 200 + 50 * k)
        Next
        For k = 0 To x1 - 1
            pg.DrawLine(pen2b, 100 + 70 * k, 200, 100 + 70 * k, 200 + 50 * (x2 - 1))
        Next
        pg.DrawString("出発", fnt, Brushes.Black, 40, 200 + 50 * (x2 - 1))
        pg.DrawString("終点", fnt, Brushes.Black, 100 + 70 * (x1 - 1), 180)
    End Sub

    ''' <summary>
    ''' Draws a staircase of x1 steps going down and left from (500, 200), each 40 px wide and 20 px
    ''' high. A 50 px floor segment labelled 床 extends past the last step.
    ''' </summary>
    Sub Zukei2(x1 As Integer)
        pg.FillRectangle(Brushes.White, 0, 0, 600, 600)
        pg.DrawLine(pen2b, 500, 200, 540, 200)

        For k = 0 To x1 - 1
            pg.DrawLine(pen2b, 500 - 40 * k, 200 + k * 20, 500 - 40 * k, 220 + k * 20)
            pg.DrawLine(pen2b, 500 - 40 * k, 220 + k * 20, 500 - 40 * (k + 1), 220 + k * 20)

        Next
        ' The floor line starts 50 px left of the last step's x and ends 40*x1 px left of 500, so
        ' for x1 = 3 it spans x 370 to 380.
        pg.DrawLine(pen2b, 500 - 40 * (x1 - 1) - 50, 220 + (x1 - 1) * 20, 500 - 40 * (x1), 220 + (x1 - 1) * 20)
        pg.DrawString("床", fnt, Brushes.Black, 500 - 40 * (x1 - 1) - 50, 220 + (x1 - 1) * 20)
    End Sub
    ''' <summary>
    ''' The grid as in Zukei1, plus a black 8 px dot labelled Ａ at column x4 and row x5, both
    ''' counted from 1. Rows count down from the top line at y = 200, so x5 = 1 is the 終点 row.
    ''' </summary>
    Sub Zukei3(x1 As Integer, x2 As Integer, x4 As Integer, x5 As Integer)
        pg.FillRectangle(Brushes.White, 0, 0, 600, 600)
        For k = 0 To x2 - 1
            pg.DrawLine(pen2b, 100, 200 + 50 * k, 100 + 70 * (x1 - 1), 200 + 50 * k)
        Next
        For k = 0 To x1 - 1
            pg.DrawLine(pen2b, 100 + 70 * k, 200, 100 + 70 * k, 200 + 50 * (x2 - 1))
        Next
        pg.FillEllipse(Brushes.Black, 100 + (x4 - 1) * 70 - 4, 200 + 50 * (x5 - 1) - 4, 8, 8)
        pg.DrawString("Ａ", fnt, Brushes.Black, 100 + (x4 - 1) * 70, 200 + 50 * (x5 - 1))
        pg.DrawString("出発", fnt, Brushes.Black, 40, 200 + 50 * (x2 - 1))
        pg.DrawString("終点", fnt, Brushes.Black, 100 + 70 * (x1 - 1), 180)
    End Sub

    Private Sub Form52_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' Radio button 1 on Form51 selects the bold font set, otherwise the regular one. This must
        ' happen before any gyou2 call below.
        If Form51.RadioButton1.Checked Then
            fonttype1 = fntb
            fonttype2 = fnttb
            fonttype3 = fntccb
        Else
            fonttype1 = fnt
            fonttype2 = fntt
            fonttype3 = fntcc
        End If
        ' Copies entries 1 to 100 from Form51. Index 0 is never copied, and mondai indices 101–120
        ' stay empty.
        For n = 1 To 100
            moniti(n) = 確率印刷.Form51.moniti(n)
            monkotas(n) = 確率印刷.Form51.monkotas(n)
            za(n) = 確率印刷.Form51.za(n)
        Next
        For j = 1 To 100
            mondai(j) = 確率印刷.Form51.mondai(j)
        Next
        monnum = 確率印刷.Form51.monnum

        ' Clears the page to white before anything is drawn onto it.
        g.FillRectangle(Brushes.White, 0, 0, img.Width, img.Height)


        ' monnum picks the layout: 1–4 problems with three subparts each, 5 statements only, 6
        ' statements with grid diagrams. Other values leave the page blank apart from the divider.
        Select Case monnum
            Case 1 To 4
                Dim num As Integer
                ' Three rows of blocks at page offsets 0, 645 and 1290, with a left and a right
                ' column. Left problem m uses mondai(m) and its subparts mondai(10+m), (20+m),
                ' (30+m). Right problem m+3 uses mondai(3+m) and (13+m), (23+m), (33+m).
                For m = 1 To 3
                    Select Case m
                        Case 1
                            num = 0
                        Case 2
                            num = 619 + 32 - 6
                        Case 3
                            num = 1290
                    End Select
                    ' moniti(1)…(4) are the vertical offsets within a block for the statement and
                    ' the three subparts. The labels sit 13 px lower, matching the 12 px shift
                    ' gyou2 applies to its text.
                    g.DrawString(StrConv(m.ToString, VbStrConv.Wide) + ".", fnt, Brushes.Black, 0, moniti(1) + 13 + num)
                    g.DrawString("(1)", fnt, Brushes.Black, 20, moniti(2) + 13 + num)
                    g.DrawString("(2)", fnt, Brushes.Black, 20, moniti(3) + 13 + num)
                    g.DrawString("(3)", fnt, Brushes.Black, 20, moniti(4) + 13 + num)
                    ' Statements wrap at su = 20 and subparts at su = 18, leaving room for the (n)
                    ' labels at x = 20.
                    gyou2(20, moniti(1) + num, mondai(m), 20)
                    gyou2(50, moniti(2) + num, mondai(10 + m), 18)
                    gyou2(50, moniti(3) + num, mondai(20 + m), 18)
                    gyou2(50, moniti(4) + num, mondai(30 + m), 18)

                    ' The right column repeats the left layout 653 px further right, past the
                    ' divider at x = 650.
                    g.DrawString(StrConv((m + 3).ToString, VbStrConv.Wide) + ".", fnt, Brushes.Black, 0 + 653, moniti(1) + 13 + num)
                    g.DrawString("(1)", fnt, Brushes.Black, 20 + 653, moniti(2) + 13 + num)
                    g.DrawString("(2)", fnt, Brushes.Black, 20 + 653, moniti(3) + 13 + num)
                    g.DrawString("(3)", fnt, Brushes.Black, 20 + 653, moniti(4) + 13 + num)
                    gyou2(20 + 653, moniti(1) + num, mondai(3 + m), 20)
                    gyou2(50 + 653, moniti(2) + num, mondai(13 + m), 18)
                    gyou2(50 + 653, moniti(3) + num, mondai(23 + m), 18)
                    gyou2(50 + 653, moniti(4) + num, mondai(33 + m), 18)
                Next
            Case 5
                Dim num As Integer
                For m = 1 To 3
                    Select Case m
                        Case 1
                            num = 0
                        Case 2
                            num = 619 + 32 - 6
                        Case 3
                            num = 1290
                    End Select
                    g.DrawString(StrConv(m.ToString, VbStrConv.Wide) + ".", fnt, Brushes.Black, 0, moniti(1) + 13 + num)

                    gyou2(20, moniti(1) + num, mondai(m), 20)

                    g.DrawString(StrConv((m + 3).ToString, VbStrConv.Wide) + ".", fnt, Brushes.Black, 0 + 653, moniti(1) + 13 + num)
                    gyou2(20 + 653, moniti(1) + num, mondai(3 + m), 20)
                Next
            Case 6
                Dim num As Integer
                For m = 1 To 3
                    Select Case m
                        Case 1
                            num = 0
                        Case 2
                            num = 619 + 32 - 6
                        Case 3
                            num = 1290
                    End Select
                    ' Grid size and the point's column come from Form51.monkotas(10+m), (20+m) and
                    ' (30+m), and the point's row from Form51.mondai(10+m). Integer.Parse throws
                    ' if any of them is not a whole number.
                    Zukei3(Integer.Parse(Form51.monkotas(10 + m)), Integer.Parse(Form51.monkotas(20 + m)), Integer.Parse(Form51.monkotas(30 + m)), Integer.Parse(Form51.mondai(10 + m)))
                    ' pic is redrawn by every Zukei3 call, so it is copied onto the page right
                    ' away, at the block's top-left, before the next diagram replaces it.
                    g.DrawImage(pic, 0, num)
                    g.DrawString(StrConv(m.ToString, VbStrConv.Wide) + ".", fnt, Brushes.Black, 0, moniti(1) + 13 + num)
                    gyou2(20, moniti(1) + num, mondai(m), 20)
                    ' Right-column diagram for problem m+3, taking its values from the 13+m, 23+m
                    ' and 33+m entries.
                    Zukei3(Integer.Parse(Form51.monkotas(13 + m)), Integer.Parse(Form51.monkotas(23 + m)), Integer.Parse(Form51.monkotas(33 + m)), Integer.Parse(Form51.mondai(13 + m)))
                    g.DrawImage(pic, 0 + 653, num)
                    g.DrawString(StrConv((m + 3).ToString, VbStrConv.Wide) + ".", fnt, Brushes.Black, 0 + 653, moniti(1) + 13 + num)
                    gyou2(20 + 653, moniti(1) + num, mondai(3 + m), 20)
                Next
        End Select
        ' The vertical divider between the two columns covers the page from y = 50 to 1910.
        g.DrawLine(pen1b, 650, 50, 650, 1910)


        ' The finished page is shown here; printing and clipboard copying both use
        ' PictureBox1.Image.
        PictureBox1.Image = img
    End Sub
End Class
