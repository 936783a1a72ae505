' Builds a printable worksheet image of up to six problems from data held by Form31, shows it in
' PictureBox1, and can print it or copy it to the clipboard. On load the form copies Form31's
' position and text arrays and picks a bold or regular font set from Form31's first radio button.
' It then lays the problems out in two columns and three bands, calling gyou2 for each text. gyou2
' parses an inline markup of marker characters for fractions, roots, exponents, brackets and
' underlines, and it wraps lines. Zukei1 and Zukei2 draw diagrams into a shared scratch bitmap
' that the load handler copies onto the page. gyou23 and kakko use the same markup and bracket
' drawing, but they target the smaller img3 surface.
Imports System.Drawing.Drawing2D
Imports System.Drawing.Printing

Public Class Form32


    Public canvas As New Bitmap(1300, 1935)
    Public gc As Graphics = Graphics.FromImage(canvas)
    Dim memoryImage As Bitmap 'Bitmap

    ''' <summary>
    ''' img is the page that the load handler fills and hands to PictureBox1, and g draws into it;
    ''' gyou2 and gkakko write through g. Its 1300×1935 size holds two columns 653 px apart and
    ''' three bands 645 px apart.
    ''' </summary>
    Dim img As New Bitmap(1300, 1935)
    Dim g As Graphics = Graphics.FromImage(img)
    Dim img2 As New Bitmap(600, 600)
    Dim g2 As Graphics = Graphics.FromImage(img2)
    ''' <summary>
    ''' img3 is the 300×600 surface that gyou23 and kakko draw into through g3.
    ''' </summary>
    Dim img3 As New Bitmap(300, 600)
    Dim g3 As Graphics = Graphics.FromImage(img3)
    Dim img4 As New Bitmap(600, 600)
    Dim g4 As Graphics = Graphics.FromImage(img4)

    ''' <summary>
    ''' pic is a scratch surface for Zukei1 and Zukei2, and each call clears it to white first. The
    ''' caller must copy it onto the page before the next diagram call overwrites it.
    ''' </summary>
    Dim pic As New Bitmap(600, 600)
    Dim pg As Graphics = Graphics.FromImage(pic)

    ''' <summary>
    ''' Fonts for labels, body text, italic letters and small exponent digits. The load handler
    ''' assigns three of them to fonttype1 to fonttype3.
    ''' </summary>
    Dim fntcm As New Font("Times New Roman", 23)
    Private fnts As New Font("ＭＳ Ｐ明朝", 16)
    Private fnt As New Font("ＭＳ 明朝", 20)
    Private fntb As New Font("ＭＳ 明朝", 20, FontStyle.Bold)
    Private fntn As New Font("ＭＳ 明朝", 20, FontStyle.Italic)
    Private fnti As New Font("ＭＳ 明朝", 20, FontStyle.Italic)
    Private fntc As New Font("Times New Roman", 26)
    Private fntcc As New Font("Times New Roman", 22, FontStyle.Italic)
    Private fntccb As New Font("Times New Roman", 22, FontStyle.Bold Or FontStyle.Italic)
    Private fntg As New Font("ＭＳ 明朝", 16) '空白の行のフォント
    Private fntgi As New Font("ＭＳ 明朝", 16, FontStyle.Italic)
    Private fntge As New Font("Times New Roman", 16, FontStyle.Italic)
    Private fnt1 As New Font("ＭＳ Ｐゴシック", 20)
    Private fntt As New Font("ＭＳ Ｐゴシック", 12)
    Private fnttb As New Font("ＭＳ Ｐゴシック", 12, FontStyle.Bold)
    Private fnte As New Font("Times New Roman", 32, FontStyle.Italic)

    ''' <summary>
    ''' pen1b draws fraction bars, root overbars, underlines and the column divider; pen2b draws the
    ''' diagram lines.
    ''' </summary>
    Private pen1b As New Pen(Color.Black, 1)
    Private pen2b As New Pen(Color.Black, 2)
    Private pen3b As New Pen(Color.Black, 3)
    Private pen4b As New Pen(Color.Black, 4)
    Private hpen As New Pen(Color.Black, 1)
    Private npen As New Pen(Color.Black, 1)
    Private pen1r As New Pen(Color.Red, 1)

    Private rnd As New Random()

    ''' <summary>
    ''' These arrays mirror Form31's and are filled on load for indexes 1 to 100 only. moniti holds
    ''' vertical row positions, mondai the marked-up problem texts, and monnum the layout choice.
    ''' </summary>
    Public moniti(100) As Integer
    Public monkotas(100) As String
    Public mondai(120) As String
    Public monnum As Integer
    ''' <summary>
    ''' fonttype1 is the main text font, fonttype2 the small font for exponent digits and fonttype3
    ''' the italic font for lower-case letters. All three are Nothing until Form32_Load sets them,
    ''' so gyou2 and gyou23 need that to have run first.
    ''' </summary>
    Dim fonttype1 As Font
    Dim fonttype2 As Font
    Dim fonttype3 As Font
    Public za(100) As String

    ''' <summary>
    ''' Counts the bytes of the text in Shift_JIS, where half-width characters take 1 byte and
    ''' full-width ones take 2. gyou2 compares this with the character count to choose a 14 or 28 px
    ''' advance; for example "A" gives 1 and a kanji gives 2.
    ''' </summary>
    Public Shared Function LenB(ByVal stTarget As String) As Integer
        LenB = System.Text.Encoding.GetEncoding("Shift_JIS").GetByteCount(stTarget)
    End Function
    ''' <summary>
    ''' Returns the last iLength characters, or the whole string when iLength exceeds its length;
    ''' for example "abcde" with 2 gives "de". A negative iLength makes Substring throw.
    ''' </summary>
    Public Shared Function sRight(ByVal stTarget As String, ByVal iLength As Integer) As String
        If iLength > stTarget.Length Then
            sRight = stTarget
        Else
            sRight = stTarget.Substring(stTarget.Length - iLength)
        End If
    End Function

    ''' <summary>
    ''' Returns the first iLength characters, or the whole string when iLength exceeds its length;
    ''' for example "abcde" with 2 gives "ab". A negative iLength makes Substring throw.
    ''' </summary>
    Public Shared Function sLeft(ByVal stTarget As String, ByVal iLength As Integer) As String
        If iLength > stTarget.Length Then
            sLeft = stTarget
        Else
            sLeft = stTarget.Substring(0, iLength)
        End If
    End Function
    ''' <summary>
    ''' Shows the printer dialog and then the page setup dialog, and prints only when both return
    ''' OK. Cancelling either one prints nothing.
    ''' </summary>
    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        Dim pd As New PrintDocument()
        AddHandler pd.PrintPage, New PrintPageEventHandler(AddressOf pd_PrintPage)

        'プリントドキュメントにプリンタの設定を割り当てる
        Dim dlg As New PrintDialog()
        dlg.Document = pd

        '印刷ページの設定
        Dim pdi As New PageSetupDialog()
        pdi.Document = pd
        ' The margins are set after Document is assigned, so the page setup dialog opens showing
        ' them. PageSettings margins are in hundredths of an inch, so 150 means 1.5 inches on each
        ' side.
        pdi.PageSettings.Margins.Top = 150
        pdi.PageSettings.Margins.Bottom = 150
        pdi.PageSettings.Margins.Right = 150
        pdi.PageSettings.Margins.Left = 150

        If dlg.ShowDialog() = DialogResult.OK Then
            If pdi.ShowDialog() = DialogResult.OK Then


                pd.Print()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Draws the picture box image stretched to the margin rectangle, so the page shape, not the
    ''' bitmap's, sets the aspect ratio. Setting HasMorePages to False ends the job after this one
    ''' page.
    ''' </summary>
    Private Sub pd_PrintPage(ByVal sender As Object, ByVal e As PrintPageEventArgs)

        Dim r As Rectangle = e.MarginBounds
        e.Graphics.DrawImage(PictureBox1.Image, r)

        e.HasMorePages = False
    End Sub


    ''' <summary>
    ''' Draws a brace into img3 by rendering it into a 30×60 white tile and stretching that tile to
    ''' height bai. The -10, -13 offset places the glyph near (xx, yy), and the tile's white
    ''' background covers whatever lies under it.
    ''' </summary>
    Public Sub kakko(xx As Integer, yy As Integer, bai As Integer)
        Dim img As New Bitmap(30, 60)
        Dim g As Graphics = Graphics.FromImage(img)
        g.FillRectangle(Brushes.White, 0, 0, 30, 60)
        g.DrawString("{", fntc, Brushes.Black, 0, 0)
        g3.DrawImage(img, xx - 10, yy - 13, 30, bai)
        g.Dispose()
        img.Dispose()
    End Sub

    ''' <summary>
    ''' Does the same as kakko but draws onto the page bitmap. The local g hides the field g, which
    ''' is why the final draw goes through Me.g.
    ''' </summary>
    Public Sub gkakko(xx As Integer, yy As Integer, bai As Integer)
        Dim img As New Bitmap(30, 60)
        Dim g As Graphics = Graphics.FromImage(img)
        g.FillRectangle(Brushes.White, 0, 0, 30, 60)
        g.DrawString("{", fntc, Brushes.Black, 0, 0)
        Me.g.DrawImage(img, xx - 10, yy - 13, 30, bai)
        g.Dispose()
        img.Dispose()
    End Sub

    ''' <summary>
    ''' Renders the marked-up text st onto the page, starting at (xx, yy), and consumes st one
    ''' character at a time from the front. aa is the pen's x offset in px, bb counts width in
    ''' half-width units, and hh is the 40 px line pitch. Each pass handles st's first character, or
    ''' a whole group for &amp;, @, ¢ and #, then advances aa and bb, wraps when needed and removes
    ''' one character. The loop count is fixed at the starting length, so handlers that consume
    ''' several characters pad st with spaces; the padding runs as blank passes at the end.
    ''' </summary>
    Public Sub gyou2(xx As Integer, yy As Integer, st As String, su As Integer) '0-9までの数字の上下幅は13
        Dim aa As Integer
        Dim hh As Integer
        Dim ss As Integer
        Dim bb As Integer
        Dim cc As Integer
        Dim kk As String
        Dim mm As String
        Dim ii As Integer
        Dim jj As Integer
        Dim n1 As Integer
        Dim n2 As Integer
        Dim n3 As Integer
        Dim ww As Integer
        Dim zz As Integer
        Dim n4 As Integer
        Dim tt As String
        Dim uu As String
        ' kimg is a 50×100 scratch tile reused for bracket glyphs. Each bracket branch clears it,
        ' draws the glyph and stretches it to 50×200 on the page, so brackets come out twice as
        ' tall as the text.
        Dim kimg As New Bitmap(50, 100)
        Dim kg As Graphics = Graphics.FromImage(kimg)
        ' Once set, shita makes later plain denominator characters drop from yy-12 to yy-8. It
        ' persists across fractions within one call.
        Dim shita As Boolean = False 'アンダーバーがあればアンダーバー下げる
        hh = 40
        ' The 12 px shift is applied once, so every row, the first included, sits 12 px below the
        ' given yy.
        yy = 12 + yy
        aa = 0
        bb = 0

        For i As Integer = 1 To st.Length


            ' These two markers only toggle shita; they draw nothing and add no width.
            If Strings.Left(st, 1) = "Þ" Then
                shita = True
            ElseIf Strings.Left(st, 1) = "Ý" Then
                shita = False
            ElseIf Strings.Left(st, 1) >= "a" And Strings.Left(st, i) < "{" Then
                ' Lower-case letters use the italic fonttype3 drawn 4 px higher. The wide m and w
                ' advance 22 px and the other letters 15 px.
                g.DrawString(Strings.Left(st, 1), fonttype3, Brushes.Black, xx + aa, yy - 6 + 2)
                If Strings.Left(st, 1) = "m" Or Strings.Left(st, 1) = "w" Then
                    aa = aa + 22
                Else
                    aa = aa + 15 '0～9までの文字送り幅
                End If
                bb = bb + 1
            ElseIf Strings.Left(st, 1) = "~" Then
                g.DrawString("3", fonttype2, Brushes.Black, xx + aa + 3, yy)
                aa = aa + 12
                bb = bb + 1
            ElseIf Strings.Left(st, 1) = "¡" Then
                g.DrawString("4", fonttype2, Brushes.Black, xx + aa + 3, yy)
                aa = aa + 12
                bb = bb + 1
            ElseIf Strings.Left(st, 1) = "Í" Then
                kg.FillRectangle(Brushes.White, 0, 0, 50, 100)
                kg.DrawString("(", fonttype1, Brushes.Black, -7, 0)
                g.DrawImage(kimg, xx + aa + 5, yy - 12, 50, 200)
                aa = aa + 11
                bb = bb + 1
            ElseIf Strings.Left(st, 1) = "Ì" Then
                kg.FillRectangle(Brushes.White, 0, 0, 50, 100)
                kg.DrawString(")", fonttype1, Brushes.Black, -4, 0)
                g.DrawImage(kimg, xx + aa + 3, yy - 12, 50, 200)
                aa = aa + 14 - 5 + 3
                bb = bb + 1
            ElseIf Strings.Left(st, 1) = "Ú" Then
                kg.FillRectangle(Brushes.White, 0, 0, 50, 100)
                kg.DrawString("{", fonttype1, Brushes.Black, -7, 0)
                g.DrawImage(kimg, xx + aa + 5, yy - 12, 50, 200)
                aa = aa + 11
                bb = bb + 1
            ElseIf Strings.Left(st, 1) = "Ù" Then
                kg.FillRectangle(Brushes.White, 0, 0, 50, 100)
                kg.DrawString("}", fonttype1, Brushes.Black, -4, 0)
                g.DrawImage(kimg, xx + aa + 3, yy - 12, 50, 200)
                aa = aa + 14 - 5 + 3
                bb = bb + 1

            ElseIf Strings.Left(st, 1) = "&" Then 'レ点て下線　ビット演算で処理
                st = st.Remove(0, 1) & "   " '最後は無ければ余分なスペースを４つ追加する。　/後のスペースはフォントにより調整する
                cc = st.IndexOf("&") '/までの位置検索
                tt = Strings.Left(st, cc) '0～cc-1までの数字が切り出される
                uu = ""
                For i1 As Integer = 1 To tt.Length + 2
                    uu = uu & " "
                Next

                ' st now starts with the closing marker, which the end-of-pass Remove drops. The
                ' tt.Length + 2 spaces added here, plus the 3 added earlier, stand in for the
                ' characters skipped.
                st = st.Remove(0, cc)
                st = st & uu
                g.DrawString("√", fonttype1, Brushes.Black, xx + aa + 3, yy)
                g.DrawString(tt, fonttype1, Brushes.Black, xx + aa + 3 + 19, yy)
                aa = aa + tt.Length * 16 + 24
                bb = bb + tt.Length + 1
                g.DrawLine(pen1b, xx + aa - tt.Length * 16, yy + 1, xx + aa, yy + 1)
            ElseIf Strings.Left(st, 1) = "@" Then 'アンダーバー
                ' Uses the same extraction as &, but draws only the enclosed text and advances 16
                ' px per character, with no line or sign.
                st = st.Remove(0, 1) & "   " '最後は無ければ余分なスペースを４つ追加する。　/後のスペースはフォントにより調整する
                cc = st.IndexOf("@") '/までの位置検索
                tt = Strings.Left(st, cc) '0～cc-1までの数字が切り出される
                uu = ""
                For i1 As Integer = 1 To tt.Length + 2
                    uu = uu & " "
                Next

                st = st.Remove(0, cc)
                st = st & uu
                g.DrawString(tt, fonttype1, Brushes.Black, xx + aa + 3, yy)
                aa = aa + tt.Length * 16
                bb = bb + tt.Length
            ElseIf Strings.Left(st, 1) = "¢" Then '既約分母印
                ' Uses the same extraction, then draws the text and a 24×10 arc from 185° sweeping
                ' 170°, which passes through the top of its box and so arches above the text.
                ' Example: tt = "12" puts the arc box 8 to 32 px past the group's start, over the
                ' text's middle.
                st = st.Remove(0, 1) & "   " '最後は無ければ余分なスペースを４つ追加する。　/後のスペースはフォントにより調整する
                cc = st.IndexOf("¢") '/までの位置検索
                tt = Strings.Left(st, cc) '0～cc-1までの数字が切り出される
                uu = ""
                For i1 As Integer = 1 To tt.Length + 2
                    uu = uu & " "
                Next

                st = st.Remove(0, cc)
                st = st & uu
                g.DrawString(tt, fonttype1, Brushes.Black, xx + aa + 3, yy)
                aa = aa + tt.Length * 16
                bb = bb + tt.Length
                g.DrawArc(pen1b, xx + aa - tt.Length * 8 - 8, yy - 2, 24, 10, 185, 170)
            ElseIf Strings.Left(st, 1) = "Æ" Then
                ' Stacks + and - 10 px apart to form a single plus-minus sign 17 px wide.
                g.DrawString("+", fonttype1, Brushes.Black, xx + aa + 3, yy - 2)
                g.DrawString("-", fonttype1, Brushes.Black, xx + aa + 3, yy + 8)
                aa = aa + 17
                bb = bb + 1
            ElseIf Strings.Left(st, 1) = "^" Then
                ' ^ draws a small 2 on the text row, while Ò and Ó draw small 2 and 3 raised 12
                ' px. Each advances 12 px.
                g.DrawString("2", fonttype2, Brushes.Black, xx + aa + 3, yy)
                aa = aa + 12
                bb = bb + 1
            ElseIf Strings.Left(st, 1) = "Ò" Then
                g.DrawString("2", fonttype2, Brushes.Black, xx + aa + 3, yy - 12)
                aa = aa + 12
                bb = bb + 1
            ElseIf Strings.Left(st, 1) = "Ó" Then
                g.DrawString("3", fonttype2, Brushes.Black, xx + aa + 3, yy - 12)
                aa = aa + 12
                bb = bb + 1

            ElseIf Strings.Left(st, 1) = "#" Then '商関連
                'UGGLUの前処理
                st = st.Remove(0, 1) & "  " '最後は無ければ余分なスペースを２つ追加する。　/後のスペースはフォントにより調整する
                ' The group is "#numerator/denominator#": mm is the text before /, and kk is the
                ' text up to the closing #. Both separators are required, since IndexOf returning
                ' -1 makes Strings.Left throw. Example: "#3/4#" gives mm = "3" and kk = "4".
                cc = st.IndexOf("/") '/までの位置検索
                mm = Strings.Left(st, cc) '0～cc-1までの数字が切り出される
                st = st.Remove(0, cc + 1) & "                   　  " '最後に無ければ！で止まる
                cc = st.IndexOf("#") '#までの位置検索
                kk = Strings.Left(st, cc) '0～cc-1までの数字が切り出される
                st = st.Remove(0, cc) & "                    　 "

                ' An mm of "0" prints a plain 0, and a kk of "1" prints mm inline, so neither
                ' draws a bar. The 0 test runs first, so "0/1" also prints 0. Other fractions are
                ' stacked, with the numerator at yy-12 and the denominator 23 px lower.
                aa = aa + 2
                If mm = "0" Then
                    g.DrawString("0", fonttype1, Brushes.Black, xx + aa, yy)
                    aa = aa + 15
                    bb = bb + 1
                ElseIf kk = "1" Then
                    g.DrawString(mm, fonttype1, Brushes.Black, xx + aa, yy)
                    aa = aa + mm.Length * 15
                    bb = bb + mm.ToString.Length
                Else
                    If mm.ToString.Length < kk.ToString.Length Then 'kk(分母が長い時)
                        ' When the denominator is longer, the numerator shifts right by 7 px per
                        ' character of difference so that it is centred. Example: mm = "1" and kk
                        ' = "12" give n1 = 7. ii is the numerator cursor, n3 and ww mark where the
                        ' root's overbar starts, and n2 = 6 flags that a root was seen.
                        n1 = (kk.ToString.Length - mm.ToString.Length) * 7
                        ii = xx + aa + 5
                        n2 = 0
                        n3 = 0
                        n4 = 0
                        zz = 0
                        jj = 0
                        For i1 As Integer = 0 To mm.Length - 1
                            If mm.Substring(i1, 1) = "√" Then
                                g.DrawString("√", fonttype1, Brushes.Black, ii + n1, yy - 12)
                                n3 = ii + 15 + 5
                                ii = ii + 15 + 2
                                n2 = 6
                                zz = 2
                                ww = ii
                                n4 = mm.Length - mm.IndexOf("√")
                            ElseIf mm.Substring(i1, 1) = "Æ" Then 'プラマイの表示
                                g.DrawString("+", fonttype1, Brushes.Black, ii + n1, yy - 14)
                                g.DrawString("-", fonttype1, Brushes.Black, ii + n1, yy - 4)
                                ii = ii + 14
                            ElseIf mm.Substring(i1, 1) = "^" Then
                                g.DrawString("2", fonttype2, Brushes.Black, ii + n1 + 4, yy - 12)
                                ii = ii + 10
                            ElseIf mm.Substring(i1, 1) >= "a" And mm.Substring(i1, 1) <= "z" Then
                                g.DrawString(mm.Substring(i1, 1), fonttype3, Brushes.Black, ii + n1, yy - 12 - 5 + 2)
                                ii = ii + 14
                            Else
                                g.DrawString(mm.Substring(i1, 1), fonttype1, Brushes.Black, ii + n1, yy - 12)
                                ii = ii + 14
                            End If
                            ' After a root, a + or - in the numerator sets jj to that sign's x
                            ' plus 5, so the overbar stops there instead of running to the end.
                            If n2 = 6 Then
                                If mm.Substring(i1, 1) = "+" Or mm.Substring(i1, 1) = "-" Then
                                    jj = ii + 5 - 14
                                End If
                            End If
                        Next
                        '冪でないときはこう表す（－が大きい時は難）
                        If mm.IndexOf("√") >= 0 Then
                            ' The overbar starts at ww, just after the root sign. It runs 15 px
                            ' per character from the root to the end of mm, less 7. Example: mm =
                            ' "1√3" gives n4 = 2 and a 23 px bar.
                            ' A + or - after the root ends it there instead.
                            g.DrawLine(pen1b, ww + n1, yy - 11, If(jj > 0, jj + n1, ww + n1 + 15 * n4 - 7), yy - 11)
                        End If
                        ' Denominator characters sit 15 px apart from aa+5, 23 px below the
                        ' numerator row. ß and á draw a root with a 10 or 25 px overbar starting
                        ' 25 px to its right, and they set shita so the following digits drop 4 px
                        ' under that bar.
                        For i1 As Integer = 0 To kk.Length - 1
                            If kk.Substring(i1, 1) >= "a" And kk.Substring(i1, 1) <= "z" Then
                                g.DrawString(kk.Substring(i1, 1), fonttype3, Brushes.Black, xx + aa + 5 + 15 * i1, 23 + yy - 12 - 5 + 2)
                            ElseIf kk.Substring(i1, 1) = "^" Then
                                g.DrawString("2", fonttype2, Brushes.Black, xx + aa + 5 + 15 * i1, 23 + yy - 12 + 2)
                            ElseIf kk.Substring(i1, 1) = "ß" Then
                                g.DrawString("√", fonttype1, Brushes.Black, xx + aa + 5 + 15 * i1, 23 + yy - 8)
                                shita = True
                                g.DrawLine(pen1b, xx + aa + 15 + 15 * (i1 + 1), 25 + yy - 9, xx + aa + 15 + 15 * (i1 + 1) + 10, 25 + yy - 9)
                            ElseIf kk.Substring(i1, 1) = "á" Then
                                g.DrawString("√", fonttype1, Brushes.Black, xx + aa + 5 + 15 * i1, 23 + yy - 8)
                                shita = True
                                g.DrawLine(pen1b, xx + aa + 15 + 15 * (i1 + 1), 25 + yy - 9, xx + aa + 15 + 15 * (i1 + 1) + 25, 25 + yy - 9)
                            Else
                                If shita = False Then
                                    g.DrawString(kk.Substring(i1, 1), fonttype1, Brushes.Black, xx + aa + 5 + 15 * i1, 23 + yy - 12)
                                Else

                                    g.DrawString(kk.Substring(i1, 1), fonttype1, Brushes.Black, xx + aa + 5 + 15 * i1, 23 + yy - 8)
                                End If
                            End If
                        Next
                        ' The bar spans 13 px per denominator character plus 13, and aa moves past
                        ' it plus a gap. Example: kk = "12" gives cc = 31, a bar from aa+5 to
                        ' aa+44, aa growing by 43 and bb by 3.
                        cc = kk.ToString.Length * 13 + 5
                        g.DrawLine(pen1b, xx + aa + 5, 25 + yy - 12, xx + aa + cc + 13, 25 + yy - 12)
                        aa = aa + cc + 7 + 5
                        bb = bb + kk.ToString.Length + 1
                    Else 'mmの方が長い場合
                        ' Here the numerator is at least as long. It is drawn unshifted, and n1
                        ' instead shifts the denominator right to centre it; zz adds 2 px more
                        ' when the numerator holds a root. Example: mm = "12" and kk = "5" give n1
                        ' = 7.
                        n1 = (mm.ToString.Length - kk.ToString.Length) * 7
                        ii = xx + aa + 5
                        n2 = 0
                        n3 = 0
                        n4 = 0
                        zz = 0
                        jj = 0
                        For i1 As Integer = 0 To mm.Length - 1
                            If mm.Substring(i1, 1) = "√" Then
                                g.DrawString("√", fonttype1, Brushes.Black, ii, yy - 12)
                                n3 = ii + 15 + 5
                                ii = ii + 15 + 2
                                n2 = 6
                                zz = 2
                            ElseIf mm.Substring(i1, 1) = "Æ" Then 'プラマイの表示
                                g.DrawString("+", fonttype1, Brushes.Black, ii, yy - 14)
                                g.DrawString("-", fonttype1, Brushes.Black, ii, yy - 4)
                                ii = ii + 14
                            ElseIf mm.Substring(i1, 1) = "^" Then
                                g.DrawString("2", fonttype2, Brushes.Black, ii + 4, yy - 12)
                                ii = ii + 10
                            ElseIf mm.Substring(i1, 1) >= "a" And mm.Substring(i1, 1) <= "z" Then
                                g.DrawString(mm.Substring(i1, 1), fonttype3, Brushes.Black, ii, yy - 12 - 5 + 2)
                                ii = ii + 14
                            Else
                                g.DrawString(mm.Substring(i1, 1), fonttype1, Brushes.Black, ii, yy - 12)
                                ii = ii + 14
                            End If
                            If n2 = 6 Then
                                If mm.Substring(i1, 1) = "+" Or mm.Substring(i1, 1) = "-" Then
                                    jj = ii + 5 - 14
                                End If
                            End If
                        Next

                        ' With a root, the overbar runs from n3, 20 px past the root sign's x, to
                        ' 5 px past the numerator's end. If a + or - followed the root, it runs
                        ' only to jj.
                        If n2 = 6 Then
                            n4 = ii + 5 '業者算の業者の最後の位置
                            If n4 > jj And jj > 0 Then
                                g.DrawLine(pen1b, n3, yy - 11, jj, yy - 11)
                            Else
                                g.DrawLine(pen1b, n3, yy - 11, n4, yy - 11)
                            End If
                        End If
                        ' These denominator rules match the shorter-numerator case, except that
                        ' every x is shifted by n1 + zz.
                        For i1 As Integer = 0 To kk.Length - 1
                            If kk.Substring(i1, 1) >= "a" And kk.Substring(i1, 1) <= "z" Then
                                g.DrawString(kk.Substring(i1, 1), fonttype3, Brushes.Black, xx + aa + 5 + n1 + zz + 15 * i1, 23 + yy - 12 - 5 + 2)
                            ElseIf kk.Substring(i1, 1) = "^" Then
                                g.DrawString("2", fonttype2, Brushes.Black, xx + aa + 5 + n1 + zz + 15 * i1, 23 + yy - 12 + 2)
                            ElseIf kk.Substring(i1, 1) = "ß" Then
                                g.DrawString("√", fonttype1, Brushes.Black, xx + aa + 5 + n1 + zz + 15 * i1, 23 + yy - 8)
                                shita = True
                                g.DrawLine(pen1b, xx + aa + 15 + n1 + zz + 15 * (i1 + 1), 25 + yy - 9, xx + aa + 15 + n1 + zz + 15 * (i1 + 1) + 10, 25 + yy - 9)
                            ElseIf kk.Substring(i1, 1) = "á" Then
                                g.DrawString("√", fonttype1, Brushes.Black, xx + aa + 5 + n1 + zz + 15 * i1, 23 + yy - 8)
                                shita = True
                                g.DrawLine(pen1b, xx + aa + 15 + n1 + zz + 15 * (i1 + 1), 25 + yy - 9, xx + aa + 15 + n1 + zz + 15 * (i1 + 1) + 25, 25 + yy - 9)
                            Else

                                If shita = False Then
                                    g.DrawString(kk.Substring(i1, 1), fonttype1, Brushes.Black, xx + aa + 5 + n1 + zz + 15 * i1, 23 + yy - 12)
                                Else
                                    g.DrawString(kk.Substring(i1, 1), fonttype1, Brushes.Black, xx + aa + 5 + n1 + zz + 15 * i1, 23 + yy - 8)
                                End If

                            End If
                        Next
                        ' The bar length comes from the numerator: 14 px per character plus 5,
                        ' plus n2 when a root widened it. Example: mm = "12" and kk = "5" with no
                        ' root give cc = 33, a bar from aa+5 to aa+40, aa growing by 40 and bb by
                        ' 3.
                        cc = mm.ToString.Length * 14 + 5
                        g.DrawLine(pen1b, xx + aa + 5, 25 + yy - 12, xx + aa + cc + 7 + n2, 25 + yy - 12)
                        aa = aa + cc + 7 + 5 + n2 - 5
                        bb = bb + mm.ToString.Length + 1
                    End If
                End If
            Else
                ' Any other character uses fonttype1. It takes 14 px and one unit when it is one
                ' Shift_JIS byte, otherwise 28 px and two units. The degree sign is two bytes
                ' there, so it takes the second branch and is narrowed to 12 px.
                g.DrawString(Strings.Left(st, 1), fonttype1, Brushes.Black, xx + aa, yy)
                If Strings.Left(st, 1).Length = LenB(Strings.Left(st, 1)) Then
                    aa = aa + 14 '漢字の文字送り幅
                    bb = bb + 1
                Else
                    If Strings.Left(st, 1) = "°" Then
                        aa = aa + 12
                    Else
                        aa = aa + 28 '漢字の文字送り幅
                    End If
                    bb = bb + 2
                End If
            End If
            ' A line wraps when bb reaches 2·su units or aa passes 27·su px; for example su = 20
            ' wraps at 40 units or past 540 px. If the next character is a full stop or comma, it
            ' is drawn at the end of this line. Then the added space and one extra Remove consume
            ' it, so the next line never starts with it.
            If bb >= su * 2 Or aa > 27 * su Then 'この二行は句読点が行替えにならないようにする
                If Mid(st, 2, 1) = "。" Or Mid(st, 2, 1) = "，" Or Mid(st, 2, 1) = "," Or Mid(st, 2, 1) = "｡" Then
                    g.DrawString(Mid(st, 2, 1), fonttype1, Brushes.Black, xx + aa, yy)
                    st = st & " " '<<演算処理分の一文字減る
                    st = st.Remove(0, 1) '改行された後の最初に句読点があればそれは削除
                End If

                ' yy moves down one pitch, and aa and bb reset so the next row starts again at xx.
                ss = aa
                bb = 0
                yy = yy + hh
                aa = 0
            End If

            ' Every pass drops exactly one character. Group handlers leave their closing marker at
            ' the front for this Remove to take.
            st = st.Remove(0, 1)
        Next
        kg.Dispose()
        kimg.Dispose()
    End Sub

    ''' <summary>
    ''' Runs the same markup engine as gyou2 but draws into img3 through g3. It has no shita
    ''' markers, and its letter test checks a to z directly. Its denominators only tell letters,
    ''' which use fonttype3, from everything else, which uses fonttype1, so they draw no root
    ''' markers and no dropped digits.
    ''' </summary>
    Public Sub gyou23(xx As Integer, yy As Integer, st As String, su As Integer) '0-9までの数字の上下幅は13 defaultでやる
        Dim aa As Integer
        Dim hh As Integer
        Dim ss As Integer
        Dim bb As Integer
        Dim cc As Integer
        Dim kk As String
        Dim mm As String
        Dim ii As Integer
        Dim jj As Integer
        Dim n1 As Integer
        Dim n2 As Integer
        Dim n3 As Integer
        Dim zz As Integer
        Dim n4 As Integer
        Dim tt As String
        Dim uu As String
        ' kimg serves as the bracket tile here just as in gyou2, and it is stretched to 50×200
        ' onto img3.
        Dim kimg As New Bitmap(50, 100)
        Dim kg As Graphics = Graphics.FromImage(kimg)
        hh = 40
        yy = 12 + yy
        aa = 0
        bb = 0

        For i As Integer = 1 To st.Length

            If Strings.Left(st, 1) >= "a" And Strings.Left(st, 1) <= "z" Then
                g3.DrawString(Strings.Left(st, 1), fonttype3, Brushes.Black, xx + aa, yy - 6 + 2)
                If Strings.Left(st, 1) = "m" Or Strings.Left(st, 1) = "w" Then
                    aa = aa + 22
                Else
                    aa = aa + 15 '0～9までの文字送り幅
                End If
                bb = bb + 1
            ElseIf Strings.Left(st, 1) = "~" Then
                g3.DrawString("3", fonttype2, Brushes.Black, xx + aa + 3, yy)
                aa = aa + 12
                bb = bb + 1
            ElseIf Strings.Left(st, 1) = "¡" Then
                g3.DrawString("4", fonttype2, Brushes.Black, xx + aa + 3, yy)
                aa = aa + 12
                bb = bb + 1
            ElseIf Strings.Left(st, 1) = "Í" Then
                kg.FillRectangle(Brushes.White, 0, 0, 50, 100)
                kg.DrawString("(", fonttype1, Brushes.Black, -7, 0)
                g3.DrawImage(kimg, xx + aa + 5, yy - 12, 50, 200)
                aa = aa + 11
                bb = bb + 1
            ElseIf Strings.Left(st, 1) = "Ì" Then
                kg.FillRectangle(Brushes.White, 0, 0, 50, 100)
                kg.DrawString(")", fonttype1, Brushes.Black, -4, 0)
                g3.DrawImage(kimg, xx + aa + 3, yy - 12, 50, 200)
                aa = aa + 14 - 5 + 3
                bb = bb + 1
            ElseIf Strings.Left(st, 1) = "Ú" Then
                kg.FillRectangle(Brushes.White, 0, 0, 50, 100)
                kg.DrawString("{", fonttype1, Brushes.Black, -7, 0)
                g3.DrawImage(kimg, xx + aa + 5, yy - 12, 50, 200)
                aa = aa + 11
                bb = bb + 1
            ElseIf Strings.Left(st, 1) = "Ù" Then
                kg.FillRectangle(Brushes.White, 0, 0, 50, 100)
                kg.DrawString("}", fonttype1, Brushes.Black, -4, 0)
                g3.DrawImage(kimg, xx + aa + 3, yy - 12, 50, 200)
                aa = aa + 14 - 5 + 3
                bb = bb + 1

            ElseIf Strings.Left(st, 1) = "&" Then 'レ点て下線　ビット演算で処理
                ' This & group draws a root sign, the enclosed text and a line under its last
                ' tt.Length·16 px, then pads st as gyou2 does. A closing & is required.
                st = st.Remove(0, 1) & "   " '最後は無ければ余分なスペースを４つ追加する。　/後のスペースはフォントにより調整する
                cc = st.IndexOf("&") '/までの位置検索
                tt = Strings.Left(st, cc) '0～cc-1までの数字が切り出される
                uu = ""
                For i1 As Integer = 1 To tt.Length + 2
                    uu = uu & " "
                Next

                st = st.Remove(0, cc)
                st = st & uu
                g3.DrawString("√", fonttype1, Brushes.Black, xx + aa + 3, yy)
                g3.DrawString(tt, fonttype1, Brushes.Black, xx + aa + 3 + 19, yy)
                aa = aa + tt.Length * 16 + 24
                bb = bb + tt.Length + 1
                g3.DrawLine(pen1b, xx + aa - tt.Length * 16, yy + 1, xx + aa, yy + 1)
            ElseIf Strings.Left(st, 1) = "@" Then 'アンダーバー
                ' The @ and ¢ groups follow gyou2: @ draws the enclosed text only, and ¢ adds an
                ' upper arc over the text's middle.
                st = st.Remove(0, 1) & "   " '最後は無ければ余分なスペースを４つ追加する。　/後のスペースはフォントにより調整する
                cc = st.IndexOf("@") '/までの位置検索
                tt = Strings.Left(st, cc) '0～cc-1までの数字が切り出される
                uu = ""
                For i1 As Integer = 1 To tt.Length + 2
                    uu = uu & " "
                Next

                st = st.Remove(0, cc)
                st = st & uu
                g3.DrawString(tt, fonttype1, Brushes.Black, xx + aa + 3, yy)
                aa = aa + tt.Length * 16
                bb = bb + tt.Length
            ElseIf Strings.Left(st, 1) = "¢" Then '既約分母印
                st = st.Remove(0, 1) & "   " '最後は無ければ余分なスペースを４つ追加する。　/後のスペースはフォントにより調整する
                cc = st.IndexOf("¢") '/までの位置検索
                tt = Strings.Left(st, cc) '0～cc-1までの数字が切り出される
                uu = ""
                For i1 As Integer = 1 To tt.Length + 2
                    uu = uu & " "
                Next

                st = st.Remove(0, cc)
                st = st & uu
                g3.DrawString(tt, fonttype1, Brushes.Black, xx + aa + 3, yy)
                aa = aa + tt.Length * 16
                bb = bb + tt.Length
                g3.DrawArc(pen1b, xx + aa - tt.Length * 8 - 8, yy - 2, 24, 10, 185, 170)
            ElseIf Strings.Left(st, 1) = "Æ" Then

                g3.DrawString("+", fonttype1, Brushes.Black, xx + aa + 3, yy - 2)
                g3.DrawString("-", fonttype1, Brushes.Black, xx + aa + 3, yy + 8)
                aa = aa + 17
                bb = bb + 1
            ElseIf Strings.Left(st, 1) = "^" Then
                g3.DrawString("2", fonttype2, Brushes.Black, xx + aa + 3, yy)
                aa = aa + 12
                bb = bb + 1
            ElseIf Strings.Left(st, 1) = "Ò" Then
                g3.DrawString("2", fonttype2, Brushes.Black, xx + aa + 3, yy - 12)
                aa = aa + 12
                bb = bb + 1
            ElseIf Strings.Left(st, 1) = "Ó" Then
                g3.DrawString("3", fonttype2, Brushes.Black, xx + aa + 3, yy - 12)
                aa = aa + 12
                bb = bb + 1

            ElseIf Strings.Left(st, 1) = "#" Then '商関連
                'UGGLUの前処理
                st = st.Remove(0, 1) & "  " '最後は無ければ余分なスペースを２つ追加する。　/後のスペースはフォントにより調整する
                ' mm and kk are split at / and at the closing #, and st keeps that # for the
                ' end-of-pass Remove. Both separators must be present.
                cc = st.IndexOf("/") '/までの位置検索
                mm = Strings.Left(st, cc) '0～cc-1までの数字が切り出される
                st = st.Remove(0, cc + 1) & "                   　  " '最後に無ければ！で止まる
                cc = st.IndexOf("#") '#までの位置検索
                kk = Strings.Left(st, cc) '0～cc-1までの数字が切り出される
                st = st.Remove(0, cc) & "                    　 "

                aa = aa + 2
                If mm = "0" Then
                    g3.DrawString("0", fonttype1, Brushes.Black, xx + aa, yy)
                    aa = aa + 15
                    bb = bb + 1
                ElseIf kk = "1" Then
                    g3.DrawString(mm, fonttype1, Brushes.Black, xx + aa, yy)
                    aa = aa + mm.Length * 15
                    bb = bb + mm.ToString.Length
                Else
                    If mm.ToString.Length < kk.ToString.Length Then 'kk(分母が長い時)
                        n1 = (kk.ToString.Length - mm.ToString.Length) * 7
                        ii = xx + aa + 5
                        n2 = 0
                        n3 = 0
                        n4 = 0
                        zz = 0
                        jj = 0
                        For i1 As Integer = 0 To mm.Length - 1
                            If mm.Substring(i1, 1) = "√" Then
                                g3.DrawString("√", fonttype1, Brushes.Black, ii + n1, yy - 12)
                                n3 = ii + 15 + 5
                                ii = ii + 15 + 2
                                n2 = 6
                                zz = 2
                            ElseIf mm.Substring(i1, 1) = "Æ" Then 'プラマイの表示
                                g3.DrawString("+", fonttype1, Brushes.Black, ii + n1, yy - 14)
                                g3.DrawString("-", fonttype1, Brushes.Black, ii + n1, yy - 4)
                                ii = ii + 14
                            ElseIf mm.Substring(i1, 1) = "^" Then
                                g3.DrawString("2", fonttype2, Brushes.Black, ii + n1 + 4, yy - 12)
                                ii = ii + 10
                            ElseIf mm.Substring(i1, 1) >= "a" And mm.Substring(i1, 1) <= "z" Then
                                g3.DrawString(mm.Substring(i1, 1), fonttype3, Brushes.Black, ii + n1, yy - 12 - 5 + 2)
                                ii = ii + 14
                            Else
                                g3.DrawString(mm.Substring(i1, 1), fonttype1, Brushes.Black, ii + n1, yy - 12)
                                ii = ii + 14
                            End If
                            If n2 = 6 Then
                                If mm.Substring(i1, 1) = "+" Or mm.Substring(i1, 1) = "-" Then
                                    jj = ii + 5 - 14
                                End If
                            End If
                        Next
                        ' The overbar starts 17 px past the root sign's drawn x, matching gyou2.
                        ' It runs 15 px per character from the root to mm's end, less 7, unless a
                        ' + or - after the root set jj.
                        If mm.IndexOf("√") >= 0 Then
                            g3.DrawLine(pen1b, n3 - 3 + n1, yy - 11, If(jj > 0, jj + n1, n3 - 3 + n1 + 15 * (mm.Length - mm.IndexOf("√")) - 7), yy - 11)
                        End If

                        For i1 As Integer = 0 To kk.Length - 1
                            If kk.Substring(i1, 1) >= "a" And kk.Substring(i1, 1) <= "z" Then
                                g3.DrawString(kk.Substring(i1, 1), fonttype3, Brushes.Black, xx + aa + 5 + 15 * i1, 23 + yy - 12 - 5 + 2)
                            Else
                                g3.DrawString(kk.Substring(i1, 1), fonttype1, Brushes.Black, xx + aa + 5 + 15 * i1, 23 + yy - 12)
                            End If
                        Next
                        ' Bar and advance for a longer denominator: for example kk = "12" gives a
                        ' 39 px bar and aa growing by 43.
                        cc = kk.ToString.Length * 13 + 5
                        g3.DrawLine(pen1b, xx + aa + 5, 25 + yy - 12, xx + aa + cc + 13, 25 + yy - 12)
                        aa = aa + cc + 7 + 5
                        bb = bb + kk.ToString.Length + 1
                    Else 'mmの方が長い場合
                        n1 = (mm.ToString.Length - kk.ToString.Length) * 7
                        ii = xx + aa + 5
                        n2 = 0
                        n3 = 0
                        n4 = 0
                        zz = 0
                        jj = 0
                        For i1 As Integer = 0 To mm.Length - 1
                            If mm.Substring(i1, 1) = "√" Then
                                g3.DrawString("√", fonttype1, Brushes.Black, ii, yy - 12)
                                n3 = ii + 15 + 5
                                ii = ii + 15 + 2
                                n2 = 6
                                zz = 2
                            ElseIf mm.Substring(i1, 1) = "Æ" Then 'プラマイの表示
                                g3.DrawString("+", fonttype1, Brushes.Black, ii, yy - 14)
                                g3.DrawString("-", fonttype1, Brushes.Black, ii, yy - 4)
                                ii = ii + 14
                            ElseIf mm.Substring(i1, 1) = "^" Then
                                g3.DrawString("2", fonttype2, Brushes.Black, ii + 4, yy - 12)
                                ii = ii + 10
                            ElseIf mm.Substring(i1, 1) >= "a" And mm.Substring(i1, 1) <= "z" Then
                                g3.DrawString(mm.Substring(i1, 1), fonttype3, Brushes.Black, ii, yy - 12 - 5 + 2)
                                ii = ii + 14
                            Else
                                g3.DrawString(mm.Substring(i1, 1), fonttype1, Brushes.Black, ii, yy - 12)
                                ii = ii + 14
                            End If
                            If n2 = 6 Then
                                If mm.Substring(i1, 1) = "+" Or mm.Substring(i1, 1) = "-" Then
                                    jj = ii + 5 - 14
                                End If
                            End If
                        Next

                        If n2 = 6 Then
                            n4 = ii + 5 '業者算の業者の最後の位置
                            If n4 > jj And jj > 0 Then
                                g3.DrawLine(pen1b, n3, yy - 11, jj, yy - 11)
                            Else
                                g3.DrawLine(pen1b, n3, yy - 11, n4, yy - 11)
                            End If
                        End If
                        For i1 As Integer = 0 To kk.Length - 1
                            If kk.Substring(i1, 1) >= "a" And kk.Substring(i1, 1) <= "z" Then
                                g3.DrawString(kk.Substring(i1, 1), fonttype3, Brushes.Black, xx + aa + 5 + n1 + zz + 15 * i1, 23 + yy - 12 - 5 + 2)
                            Else
                                g3.DrawString(kk.Substring(i1, 1), fonttype1, Brushes.Black, xx + aa + 5 + n1 + zz + 15 * i1, 23 + yy - 12)
                            End If
                        Next
                        ' Bar and advance for a numerator at least as long: for example mm = "12"
                        ' with no root gives a bar to aa+40 and aa growing by 40.
                        cc = mm.ToString.Length * 14 + 5
                        g3.DrawLine(pen1b, xx + aa + 5, 25 + yy - 12, xx + aa + cc + 7 + n2, 25 + yy - 12)
                        aa = aa + cc + 7 + 5 + n2 - 5
                        bb = bb + mm.ToString.Length + 1
                    End If
                End If
            Else
                g3.DrawString(Strings.Left(st, 1), fonttype1, Brushes.Black, xx + aa, yy)
                If Strings.Left(st, 1).Length = LenB(Strings.Left(st, 1)) Then
                    aa = aa + 14 '漢字の文字送り幅
                    bb = bb + 1
                Else
                    If Strings.Left(st, 1) = "°" Then
                        aa = aa + 12
                    Else
                        aa = aa + 28 '漢字の文字送り幅
                    End If
                    bb = bb + 2
                End If
            End If
            ' Wraps at 2·su units or 27·su px and pulls a trailing full stop or comma onto the
            ' current line, as gyou2 does.
            If bb >= su * 2 Or aa > 27 * su Then 'この二行は句読点が行替えにならないようにする
                If Mid(st, 2, 1) = "。" Or Mid(st, 2, 1) = "，" Or Mid(st, 2, 1) = "," Or Mid(st, 2, 1) = "｡" Then
                    g3.DrawString(Mid(st, 2, 1), fonttype1, Brushes.Black, xx + aa, yy)
                    st = st & " " '<<演算処理分の一文字減る
                    st = st.Remove(0, 1) '改行された後の最初に句読点があればそれは削除
                End If

                ss = aa
                bb = 0
                yy = yy + hh
                aa = 0
            End If

            st = st.Remove(0, 1)
        Next
        kg.Dispose()
        kimg.Dispose()
    End Sub
    ''' <summary>
    ''' Asks for confirmation, then copies the current image with copy set to True, so the data
    ''' stays on the clipboard after the application exits.
    ''' </summary>
    Private Sub PictureBox1_MouseClick(sender As Object, e As MouseEventArgs) Handles PictureBox1.MouseClick
        Dim result As DialogResult =
            MessageBox.Show("クリックボードにコピーしますか？", "",
        MessageBoxButtons.YesNo, MessageBoxIcon.Information)
        If result = System.Windows.Forms.DialogResult.Yes Then
            With PictureBox1
                If Not .Image Is Nothing Then
                    Windows.Forms.Clipboard.SetDataObject(.Image, True)
                End If
            End With
            MessageBox.Show("クリックボードにコピーしました。")
        End If

    End Sub

    ''' <summary>
    ''' Draws an x1 by x2 grid of 2 px lines into pic, with columns 70 px apart and rows 50 px apart
    ''' starting at (100, 200). One label goes left of the bottom-left corner and one above the
    ''' top-right corner. Example: x1 = 3 and x2 = 2 give rows 140 px long and columns 50 px tall.
    ''' </summary>
    Public Sub Zukei1(x1 As Integer, x2 As Integer)
        pg.FillRectangle(Brushes.White, 0, 0, 600, 600)
        For i = 0 To x2 - 1
            pg.DrawLine(pen2b, 100, 200 + 50 * i, 100 + 70 * (x1 - 1), 200 + 50 * i)
        Next
        For i = 0 To x1 - 1
            pg.DrawLine(pen2b, 100 + 70 * i, 200, 100 + 70 * i, 200 + 50 * (x2 - 1))
        Next
        pg.DrawString("出発", fnt, Brushes.Black, 40, 200 + 50 * (x2 - 1))
        pg.DrawString("終点", fnt, Brushes.Black, 100 + 70 * (x1 - 1), 180)
    End Sub

    ''' <summary>
    ''' Draws a staircase of x1 steps into pic. It starts with a 40 px landing at (500, 200), and
    ''' each step drops 20 px and then runs a 40 px tread to the left. A short segment and the floor
    ''' label continue left from the last tread at the same height. Example: x1 = 3 ends the last
    ''' tread at x = 380, y = 260, with the segment from 370 to 380.
    ''' </summary>
    Public Sub Zukei2(x1 As Integer)
        pg.FillRectangle(Brushes.White, 0, 0, 600, 600)
        pg.DrawLine(pen2b, 500, 200, 540, 200)
        For i = 0 To x1 - 1
            pg.DrawLine(pen2b, 500 - 40 * i, 200 + i * 20, 500 - 40 * i, 220 + i * 20)
            pg.DrawLine(pen2b, 500 - 40 * i, 220 + i * 20, 500 - 40 * (i + 1), 220 + i * 20)
        Next
        pg.DrawLine(pen2b, 500 - 40 * (x1 - 1) - 50, 220 + (x1 - 1) * 20, 500 - 40 * x1, 220 + (x1 - 1) * 20)
        pg.DrawString("床", fnt, Brushes.Black, 500 - 40 * (x1 - 1) - 50, 220 + (x1 - 1) * 20)
    End Sub

    ''' <summary>
    ''' Reads Form31's state directly, so Form31 must already hold its data. The fonts are chosen
    ''' first because every gyou2 call below depends on fonttype1 to fonttype3.
    ''' </summary>
    Private Sub Form32_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        If Form31.RadioButton1.Checked = True Then
            fonttype1 = fntb
            fonttype2 = fnttb
            fonttype3 = fntccb
        Else
            fonttype1 = fnt
            fonttype2 = fntt
            fonttype3 = fntcc
        End If

        Dim x0 As Integer
        Dim zure As Integer

        ' Only indexes 1 to 100 are copied; index 0 and mondai 101 to 120 stay at their defaults.
        For k = 1 To 100
            moniti(k) = Form31.moniti(k)
            monkotas(k) = Form31.monkotas(k)
            za(k) = Form31.za(k)
        Next

        For i = 1 To 100
            mondai(i) = Form31.mondai(i)
        Next
        monnum = Form31.monnum

        ' Clears the whole page to white before anything is drawn, so the image starts with no
        ' earlier content.
        g.FillRectangle(Brushes.White, 0, 0, img.Width, img.Height)

        ' monnum selects the layout: 1 to 4 print six problems each with three numbered sub-items,
        ' 5 prints six problems each over a staircase diagram, and 6 prints six single-text
        ' problems. Any other value leaves only the divider on the page.
        Select Case monnum
            Case 1 To 4
                ' zure is the right column's x offset and x0 the top of each of the three bands
                ' (0, 645, 1290). Problem k sits at the left of band k and problem k + 3 at the
                ' right.
                zure = 653 '左右の列
                For k = 1 To 3 '三行

                    Select Case k
                        Case 1
                            x0 = 0
                        Case 2
                            x0 = 645
                        Case 3
                            x0 = 1290
                    End Select
                    ' Numbers are converted to full-width with StrConv. Labels sit 13 px below the
                    ' row position, in line with gyou2's own 12 px shift. mondai is indexed in
                    ' tens: k is left problem k's main text, and 10 + k, 20 + k and 30 + k are its
                    ' sub-items. Example: k = 2 draws mondai 2, 12, 22 and 32 on the left and 5,
                    ' 15, 25 and 35 on the right.
                    g.DrawString(StrConv(k.ToString, VbStrConv.Wide) & ".", fnt, Brushes.Black, 0, moniti(1) + 13 + x0)
                    g.DrawString("(1)", fnt, Brushes.Black, 20, moniti(2) + 13 + x0)
                    g.DrawString("(2)", fnt, Brushes.Black, 20, moniti(3) + 13 + x0)
                    g.DrawString("(3)", fnt, Brushes.Black, 20, moniti(4) + 13 + x0)
                    ' Main texts start at x 20 and wrap at su 20, while sub-items start at x 50
                    ' after their "(n)" label and wrap at su 18.
                    gyou2(20, moniti(1) + x0, mondai(k), 20)
                    gyou2(50, moniti(2) + x0, mondai(10 + k), 18)
                    gyou2(50, moniti(3) + x0, mondai(20 + k), 18)
                    gyou2(50, moniti(4) + x0, mondai(30 + k), 18)

                    g.DrawString(StrConv((k + 3).ToString, VbStrConv.Wide) & ".", fnt, Brushes.Black, 0 + zure, moniti(1) + 13 + x0)
                    g.DrawString("(1)", fnt, Brushes.Black, 20 + zure, moniti(2) + 13 + x0)
                    g.DrawString("(2)", fnt, Brushes.Black, 20 + zure, moniti(3) + 13 + x0)
                    g.DrawString("(3)", fnt, Brushes.Black, 20 + zure, moniti(4) + 13 + x0)
                    gyou2(20 + zure, moniti(1) + x0, mondai(3 + k), 20)
                    gyou2(50 + zure, moniti(2) + x0, mondai(13 + k), 18)
                    gyou2(50 + zure, moniti(3) + x0, mondai(23 + k), 18)
                    gyou2(50 + zure, moniti(4) + x0, mondai(33 + k), 18)

                Next
            Case 5
                zure = 653 '左右の列
                For k = 1 To 3 '三行
                    Select Case k
                        Case 1
                            x0 = 0
                        Case 2
                            x0 = 645
                        Case 3
                            x0 = 1290
                    End Select

                    ' Each step count comes from Form31.monkotas 11 to 16 parsed as an integer,
                    ' which throws if the text is not a number. The diagram is copied onto the
                    ' page before the next Zukei2 call clears pic. It is drawn before the text, so
                    ' its white background does not cover the problem.
                    Zukei2(Integer.Parse(Form31.monkotas(k + 10)))
                    g.DrawImage(pic, 0, x0)
                    g.DrawString(StrConv(k.ToString, VbStrConv.Wide) & ".", fnt, Brushes.Black, 0, moniti(1) + 13 + x0)
                    gyou2(20, moniti(1) + x0, mondai(k), 20)

                    Zukei2(Integer.Parse(Form31.monkotas(k + 13)))
                    g.DrawImage(pic, zure, x0)
                    g.DrawString(StrConv((k + 3).ToString, VbStrConv.Wide) & ".", fnt, Brushes.Black, 0 + zure, moniti(1) + 13 + x0)
                    gyou2(20 + zure, moniti(1) + x0, mondai(3 + k), 20)

                Next
            Case 6
                zure = 653 '左右の列
                For k = 1 To 3 '三行

                    Select Case k
                        Case 1
                            x0 = 0
                        Case 2
                            x0 = 645
                        Case 3
                            x0 = 1290
                    End Select
                    ' Layout 6 draws only the number label and the main text for each of the six
                    ' problems.
                    g.DrawString(StrConv(k.ToString, VbStrConv.Wide) & ".", fnt, Brushes.Black, 0, moniti(1) + 13 + x0)
                    gyou2(20, moniti(1) + x0, mondai(k), 20)
                    g.DrawString(StrConv((k + 3).ToString, VbStrConv.Wide) & ".", fnt, Brushes.Black, 0 + zure, moniti(1) + 13 + x0)
                    gyou2(20 + zure, moniti(1) + x0, mondai(3 + k), 20)
                Next
        End Select
        ' Draws the divider between the two columns, just left of the right column's 653 px
        ' offset, after all the problems.
        g.DrawLine(pen1b, 650, 50, 650, 1910)

        ' The page bitmap itself is assigned, so printing and clipboard copying both use this same
        ' image.
        PictureBox1.Image = img ’最後にこれで画面に出力

    End Sub
End Class
