' Builds a printable worksheet page of six numbered problems from arrays held by Form65, shows a
' reduced copy in PictureBox1, and can print the full page or copy the preview to the clipboard.
' Form67_Load copies the problem data and picks a regular or bold font set. For each of six slots
' it may paint a figure (Zukei1, Zukei2 or Zukei3 draw into pic), then lays out text with gyou2,
' which reads an inline markup for fractions, roots, exponents and brackets. All of this lands on
' the 1300×1935 bitmap img through the shared Graphics g. Load then scales img onto canvas for
' display, and pd_PrintPage stretches the same img into the printed margins.
Imports System.Drawing.Printing

Public Class Form67
    Dim memoryImage As Bitmap
    ''' <summary>
    ''' Screen copy of the page: 610×908 keeps the aspect ratio of img at about 0.47 scale (610/1300
    ''' ≈ 908/1935), and Load assigns it to PictureBox1.
    ''' </summary>
    Public canvas As New Bitmap(610, 908)
    Public gc As Graphics = Graphics.FromImage(canvas)
    ''' <summary>
    ''' Full-size page that every slot is drawn on; 1935 is three rows of 645 px. Printing uses this
    ''' bitmap rather than canvas, so print output keeps the full resolution.
    ''' </summary>
    Dim img As New Bitmap(1300, 1935)
    Dim g As Graphics = Graphics.FromImage(img)
    Dim img2 As New Bitmap(600, 600)
    Dim g2 As Graphics = Graphics.FromImage(img2)
    ''' <summary>
    ''' Drawing surface for gyou23 and kakko, separate from the page img.
    ''' </summary>
    Dim img3 As New Bitmap(300, 600)
    Dim g3 As Graphics = Graphics.FromImage(img3)
    Dim img4 As New Bitmap(600, 600)
    Dim g4 As Graphics = Graphics.FromImage(img4)
    ''' <summary>
    ''' Scratch bitmap for the Zukei figures; each Zukei call clears it to white before drawing, and
    ''' Load then pastes it into a slot of img.
    ''' </summary>
    Dim pic As New Bitmap(600, 600)
    Dim pg As Graphics = Graphics.FromImage(pic)

    Dim fntcm As New Font("Times New Roman", 23)
    Dim fnts As New Font("ＭＳ Ｐ明朝", 16)
    Dim fnt As New Font("ＭＳ 明朝", 20)
    Dim fntn As New Font("ＭＳ 明朝", 20, FontStyle.Italic)
    Dim fnti As New Font("ＭＳ 明朝", 20, FontStyle.Italic)
    Dim fntc As New Font("Times New Roman", 26)
    Dim fntcc As New Font("Times New Roman", 22, FontStyle.Italic)
    Dim fntccb As New Font("Times New Roman", 22, FontStyle.Bold Or FontStyle.Italic)
    Dim fntg As New Font("ＭＳ 明朝", 16) '図形用
    Dim fntgi As New Font("ＭＳ 明朝", 16, FontStyle.Italic) '図形用
    Dim fntge As New Font("Times New Roman", 16, FontStyle.Italic) '図形用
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
    ''' Vertical offsets within a slot, indexed 10k + i for slot i: the heading uses moniti(i),
    ''' sub-items moniti(10+i) to moniti(30+i), and the companion monkotas lines moniti(40+i) to
    ''' moniti(60+i).
    ''' </summary>
    Public moniti(100) As Integer
    Public monkotas(100) As String
    ''' <summary>
    ''' Problem text in the gyou2 markup; declared with indices 0 to 121, but Load fills only 1 to
    ''' 100.
    ''' </summary>
    Public mondai(121) As String
    Public monnum As Integer
    ''' <summary>
    ''' Assigned in Load. fonttype1 is the body font, fonttype2 the small font for exponent digits
    ''' and fonttype3 the italic Latin font for letters. They stay Nothing until Load runs, so gyou2
    ''' or gyou23 called earlier would pass Nothing to DrawString and fail.
    ''' </summary>
    Dim fonttype1 As Font
    Dim fonttype2 As Font
    Dim fonttype3 As Font

    ''' <summary>
    ''' Per-slot layout selector matched against numbers in Load: 1 or 2 gives three sub-items, 3 a
    ''' single item, 4 to 6 a figure plus text.
    ''' </summary>
    Public za(100) As String
    '****************************************************************************************


    Shared Function LenB(ByVal stTarget As String) As Integer
        Return System.Text.Encoding.GetEncoding("Shift_JIS").GetByteCount(stTarget)
    End Function


    ''' <summary>
    ''' Returns the last iLength characters, or the whole string when it is shorter: sRight("12345",
    ''' 2) gives "45" and sRight("ab", 5) gives "ab". A negative iLength passes the test and makes
    ''' Substring throw.
    ''' </summary>
    Shared Function sRight(ByVal stTarget As String, ByVal iLength As Integer) As String

        If iLength <= stTarget.Length Then
            Return stTarget.Substring(stTarget.Length - iLength)
        Else
            Return stTarget
        End If

    End Function
    ''' <summary>
    ''' Returns the first iLength characters, or the whole string when it is shorter: sLeft("12345",
    ''' 2) gives "12". A negative iLength passes the test and makes Substring throw.
    ''' </summary>
    Shared Function sLeft(ByVal stTarget As String, ByVal iLength As Integer) As String

        If iLength <= stTarget.Length Then
            Return stTarget.Substring(0, iLength)
        Else
            Return stTarget
        End If

    End Function
    ''' <summary>
    ''' Printing runs only if the print dialog and then the page setup dialog are both confirmed.
    ''' Both dialogs share one PrintDocument, so the printer and page settings chosen in them apply
    ''' to the Print call.
    ''' </summary>
    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        Dim myPrintData As New PrintDocument
        AddHandler myPrintData.PrintPage,
            New PrintPageEventHandler(AddressOf pd_PrintPage)

        'プリントダイアログ作成
        Dim myPrintDialog As New PrintDialog
        myPrintDialog.Document = myPrintData

        '印刷設定ダイアログ作成
        Dim myPrintSetting As New PageSetupDialog
        myPrintSetting.Document = myPrintData
        ' Margins are in hundredths of an inch, so 150 means 1.5 inches on each side. They are set
        ' on the document's default page settings before the setup dialog opens, so they are its
        ' starting values and the user may still change them.
        myPrintSetting.PageSettings.Margins.Top = 150
        myPrintSetting.PageSettings.Margins.Bottom = 150
        myPrintSetting.PageSettings.Margins.Right = 150
        myPrintSetting.PageSettings.Margins.Left = 150


        'プリントダイアログ表示       
        If myPrintDialog.ShowDialog = DialogResult.OK Then
            '印刷設定ダイアログ表示
            If myPrintSetting.ShowDialog = DialogResult.OK Then
                '印刷
                myPrintData.Print()
            End If
        End If
    End Sub
    ''' <summary>
    ''' Draws the whole of img scaled into the margin rectangle, with width and height scaled
    ''' independently to fill it. Setting HasMorePages to False makes the output a single page.
    ''' </summary>
    Private Sub pd_PrintPage(sender As Object, e As PrintPageEventArgs)
        Dim w As New Rectangle
        w = e.MarginBounds
        e.Graphics.DrawImage(img, w)
        e.HasMorePages = False

    End Sub
    ''' <summary>
    ''' Renders one '{' in fntc on a white 30×60 tile and draws the tile onto img3 30 px wide and
    ''' bai px tall, so bai sets the brace height: 60 keeps it unscaled and 120 doubles it. The −10
    ''' and −13 offsets place the glyph relative to (xx, yy), and the white tile covers whatever lay
    ''' beneath it.
    ''' </summary>
    Public Sub kakko(ByVal xx As Integer, ByVal yy As Integer, ByVal bai As Integer)
        Dim ka As New Bitmap(30, 60)
        Dim ga As Graphics = Graphics.FromImage(ka)
        ga.FillRectangle(Brushes.White, 0, 0, 30, 60)
        ga.DrawString("{", fntc, Brushes.Black, 0, 0)
        g3.DrawImage(ka, xx - 10, yy - 13, 30, bai)
        ga.Dispose()
        ka.Dispose()
    End Sub
    ''' <summary>
    ''' Same as kakko but draws the brace onto the page img through g.
    ''' </summary>
    Public Sub gkakko(ByVal xx As Integer, ByVal yy As Integer, ByVal bai As Integer)
        Dim ka As New Bitmap(30, 60)
        Dim ga As Graphics = Graphics.FromImage(ka)
        ga.FillRectangle(Brushes.White, 0, 0, 30, 60)
        ga.DrawString("{", fntc, Brushes.Black, 0, 0)
        g.DrawImage(ka, xx - 10, yy - 13, 30, bai)
        ga.Dispose()
        ka.Dispose()
    End Sub

    ''' <summary>
    ''' Draws st onto the page img from (xx, yy), wrapping by width, and treats certain single
    ''' characters as layout markers. Each pass of the loop reads the first character of st and
    ''' removes it at the bottom. Branches that consume a whole delimited group in one pass pad st
    ''' with spaces, so the remaining passes still find characters and draw blank advances. ad is
    ''' the x offset in pixels; sp is the line width in half-width units.
    ''' </summary>
    Sub gyou2(ByVal xx As Integer, ByVal yy As Integer, ByVal st As String, ByVal su As Integer)
        Dim ad As Integer
        Dim sp As Integer
        Dim gyoukan As Integer
        Dim i As Integer
        Dim ys As String
        Dim yss As String
        Dim xx2 As Integer
        Dim yy2 As Integer
        Dim syou As Integer
        Dim teban As Integer
        Dim index As Integer
        Dim Wk As String
        Dim Spc As String
        Dim Wkx As Integer
        Dim Sp1 As Integer
        Dim Sp2 As Integer
        Dim Sp3 As Integer
        Dim Wk2 As Integer
        Dim x As Integer

        ' The local g shadows the field. Bare g draws on this 50×100 scratch tile used for
        ' stretched brackets, while Me.g draws on the page.
        Dim bmp As New Bitmap(50, 100)
        Dim g As Graphics = Graphics.FromImage(bmp)
        Dim bun As Integer
        ' Set by the Þ marker and cleared by Ý, and also set by a ß or á root in a denominator.
        ' While it is set, denominator characters are drawn 4 px lower, and it stays set for the
        ' rest of this call.
        Dim footnext As Boolean = False

        ' Line pitch is 40 px, and text is drawn 12 px below the given yy; Load draws its slot
        ' numbers at +13 to line up with it.
        gyoukan = 40
        yy = 12 + yy
        ad = 0
        sp = 0

        ' The bound is evaluated once when the loop starts, so the number of passes equals the
        ' original length of st no matter how st is edited inside.
        For i = 1 To st.Length
            ' Þ and Ý only toggle footnext; they draw nothing and add nothing to ad or sp.
            If Microsoft.VisualBasic.Left(st, 1) = "Þ" Then
                footnext = True
            ElseIf Microsoft.VisualBasic.Left(st, 1) = "Ý" Then
                footnext = False
            ElseIf Microsoft.VisualBasic.Left(st, 1) >= "a" And Microsoft.VisualBasic.Left(st, i) < "{" Then
                Me.g.DrawString(Microsoft.VisualBasic.Left(st, 1), fonttype3, Brushes.Black, xx + ad, yy - 6 + 2)
                If Microsoft.VisualBasic.Left(st, 1) = "m" Or Microsoft.VisualBasic.Left(st, 1) = "w" Then
                    ad = ad + 22
                Else
                    ad = ad + 15
                End If
                sp = sp + 1
            ElseIf Microsoft.VisualBasic.Left(st, 1) = "~" Then
                Me.g.DrawString("3", fonttype2, Brushes.Black, xx + ad + 3, yy)
                ad = ad + 12
                sp = sp + 1
            ElseIf Microsoft.VisualBasic.Left(st, 1) = "Í" Then
                g.FillRectangle(Brushes.White, 0, 0, 50, 100)
                g.DrawString("(", fonttype1, Brushes.Black, -7, 0)
                Me.g.DrawImage(bmp, xx + ad + 5, yy - 12, 50, 200)
                ad = ad + 14 - 3
                sp = sp + 1
            ElseIf Microsoft.VisualBasic.Left(st, 1) = "Ì" Then
                g.FillRectangle(Brushes.White, 0, 0, 50, 100)
                g.DrawString(")", fonttype1, Brushes.Black, -4, 0)
                Me.g.DrawImage(bmp, xx + ad + 3, yy - 12, 50, 200)
                ad = ad + 14 - 5 + 3
                sp = sp + 1
            ElseIf Microsoft.VisualBasic.Left(st, 1) = "Ú" Then
                g.FillRectangle(Brushes.White, 0, 0, 50, 100)
                g.DrawString("{", fonttype1, Brushes.Black, -7, 0)
                Me.g.DrawImage(bmp, xx + ad + 5, yy - 12, 50, 200)
                ad = ad + 14 - 3
                sp = sp + 1
            ElseIf Microsoft.VisualBasic.Left(st, 1) = "Ù" Then
                g.FillRectangle(Brushes.White, 0, 0, 50, 100)
                g.DrawString("}", fonttype1, Brushes.Black, -4, 0)
                Me.g.DrawImage(bmp, xx + ad + 3, yy - 12, 50, 200)
                ad = ad + 14 - 5 + 3
                sp = sp + 1
            ElseIf Microsoft.VisualBasic.Left(st, 1) = "&" Then
                '縦線ルート**********************************************
                st = st.Remove(0, 1) & "   "
                ' Once the leading & is dropped, the text up to the next & is the radicand. For st
                ' = "&3&x" this gives Wk = "3" and leaves "&x" plus padding; the remaining & is
                ' removed at the loop bottom. With no closing &, IndexOf returns −1 and Left
                ' throws.
                index = st.IndexOf("&")
                Wk = Microsoft.VisualBasic.Left(st, index)
                ' Spc holds Wk.Length + 2 spaces, so st stays at least as long as the passes still
                ' to run, because this one pass consumes Wk and both markers.
                Spc = ""
                For bun = 1 To Wk.Length + 2
                    Spc = Spc & " "
                Next
                st = st.Remove(0, index) & Spc
                Me.g.DrawString("√", fonttype1, Brushes.Black, xx + ad + 3, yy)
                Me.g.DrawString(Wk, fonttype1, Brushes.Black, xx + ad + 3 + 19, yy)
                ' The root sign takes 24 px and each radicand character 16 px. The overline then
                ' runs from the radicand start to the new ad, 1 px below yy: for Wk = "3" it spans
                ' xx+ad−16 to xx+ad.
                ad = ad + (Wk.Length * 16) + 24
                sp = sp + Wk.Length + 1
                Me.g.DrawLine(pen1b, xx + ad - Wk.Length * 16, yy + 1, xx + ad, yy + 1)
                '*******************************************************************
            ElseIf Microsoft.VisualBasic.Left(st, 1) = "@" Then
                ' Text between @ markers is drawn as one string, advancing 16 px per character,
                ' with the same padding scheme as the & branch.
                st = st.Remove(0, 1) & "   "
                index = st.IndexOf("@")
                Wk = Microsoft.VisualBasic.Left(st, index)
                Spc = ""
                For bun = 1 To Wk.Length + 2
                    Spc = Spc & " "
                Next
                st = st.Remove(0, index) & Spc
                Me.g.DrawString(Wk, fonttype1, Brushes.Black, xx + ad + 3, yy)
                ad = ad + (Wk.Length * 16)
                sp = sp + Wk.Length
            ElseIf Microsoft.VisualBasic.Left(st, 1) = "¢" Then
                ' Same extraction and drawing as the @ group, followed by an arc over the text.
                st = st.Remove(0, 1) & "   "
                index = st.IndexOf("¢")
                Wk = Microsoft.VisualBasic.Left(st, index)
                Spc = ""
                For bun = 1 To Wk.Length + 2
                    Spc = Spc & " "
                Next
                st = st.Remove(0, index) & Spc
                Me.g.DrawString(Wk, fonttype1, Brushes.Black, xx + ad + 3, yy)
                ad = ad + (Wk.Length * 16)
                sp = sp + Wk.Length
                ' The arc is the upper part of a 24×10 ellipse (start 185°, sweep 170°), centred
                ' over the group. With ad starting at 0 and Wk = "AB", the text starts at 3 and ad
                ' ends at 32, so the ellipse spans 8 to 32 with its centre at 20, near the text's
                ' middle at 19.
                Me.g.DrawArc(pen1b, xx + ad - Wk.Length * 8 - 8, yy - 2, 24, 10, 185, 170)
            ElseIf Microsoft.VisualBasic.Left(st, 1) = "Æ" Then
                ' Stacks + over − 10 px apart as one symbol that is 17 px wide.
                Me.g.DrawString("+", fonttype1, Brushes.Black, xx + ad + 3, yy - 2)
                Me.g.DrawString("-", fonttype1, Brushes.Black, xx + ad + 3, yy + 8)
                ad = ad + 17
                sp = sp + 1
            ElseIf Microsoft.VisualBasic.Left(st, 1) = "^" Then
                Me.g.DrawString("2", fonttype2, Brushes.Black, xx + ad + 3, yy)
                ad = ad + 12
                sp = sp + 1
            ElseIf Microsoft.VisualBasic.Left(st, 1) = "Ò" Then
                Me.g.DrawString("2", fonttype2, Brushes.Black, xx + ad + 3, yy - 12)
                ad = ad + 12
                sp = sp + 1
            ElseIf Microsoft.VisualBasic.Left(st, 1) = "Ó" Then
                Me.g.DrawString("3", fonttype2, Brushes.Black, xx + ad + 3, yy - 12)
                ad = ad + 12
                sp = sp + 1
            ElseIf Microsoft.VisualBasic.Left(st, 1) = "#" Then
                ' A fraction is written #numerator/denominator#. The numerator runs up to /, and
                ' the denominator up to the closing #, which the loop bottom removes. Each removal
                ' is followed by padding so later passes read spaces. A missing / or # gives
                ' IndexOf −1, and Left throws.
                st = st.Remove(0, 1) & "  "
                index = st.IndexOf("/")
                ys = Microsoft.VisualBasic.Left(st, index)
                st = st.Remove(0, index + 1) & "                   　  "
                index = st.IndexOf("#")
                yss = Microsoft.VisualBasic.Left(st, index)
                st = st.Remove(0, index) & "                    　 "
                ' A numerator of exactly "0" draws only 0, and a denominator of exactly "1" draws
                ' only the numerator, so neither case shows a fraction bar.
                ad = ad + 2
                If ys = "0" Then
                    '分子０の時****************************************
                    Me.g.DrawString("0", fonttype1, Brushes.Black, xx + ad, yy)
                    ad = ad + 15
                    sp = sp + 1
                    '*************************************************
                ElseIf yss = "1" Then
                    '分母に１があるとき**********************************
                    Me.g.DrawString(ys, fonttype1, Brushes.Black, xx + ad, yy)
                    ad = ad + ys.Length * 15
                    sp = sp + ys.ToString.Length
                    '*************************************************
                Else

                    ' When the denominator is longer, syou shifts the numerator right by 7 px per
                    ' character of difference, half a character width, to centre it: ys = "1" over
                    ' yss = "12" gives 7 px.
                    If ys.ToString.Length < yss.ToString.Length Then

                        syou = (yss.ToString.Length - ys.ToString.Length) * 7
                        xx2 = xx + ad + 5
                        teban = 0
                        Wkx = 0
                        Sp1 = 0
                        Sp3 = 0
                        Sp2 = 0
                        ' Numerator characters are drawn 12 px above the line's text y. A √ takes
                        ' 17 px and sets teban to 6; after that, a literal + or − records Sp2 five
                        ' px into that sign, which is where the root overline stops.
                        For yy2 = 0 To ys.Length - 1
                            If ys.Substring(yy2, 1) = "√" Then
                                Me.g.DrawString("√", fonttype1, Brushes.Black, xx2 + syou, yy - 12)
                                Wkx = xx2 + 15 + 5
                                xx2 = xx2 + 15 + 2
                                teban = 6
                                Sp3 = 2
                                Wk2 = xx2
                                ' x counts characters from the √ to the numerator end, the √
                                ' included: ys = "1+√2" gives 4 − 2 = 2.
                                x = ys.Length - ys.IndexOf("√")
                            ElseIf ys.Substring(yy2, 1) = "Æ" Then
                                Me.g.DrawString("+", fonttype1, Brushes.Black, xx2 + syou, yy - 14)
                                Me.g.DrawString("-", fonttype1, Brushes.Black, xx2 + syou, yy - 4)
                                xx2 = xx2 + 14
                            ElseIf ys.Substring(yy2, 1) = "^" Then
                                Me.g.DrawString("2", fonttype2, Brushes.Black, xx2 + syou + 4, yy - 12)
                                xx2 = xx2 + 10
                            ElseIf ys.Substring(yy2, 1) >= "a" And ys.Substring(yy2, 1) <= "z" Then
                                Me.g.DrawString(ys.Substring(yy2, 1), fonttype3, Brushes.Black, xx2 + syou, yy - 12 - 5 + 2)
                                xx2 = xx2 + 14
                            Else
                                Me.g.DrawString(ys.Substring(yy2, 1), fonttype1, Brushes.Black, xx2 + syou, yy - 12)
                                xx2 = xx2 + 14
                            End If
                            If teban = 6 Then
                                If ys.Substring(yy2, 1) = "+" Or ys.Substring(yy2, 1) = "-" Then
                                    Sp2 = xx2 + 5 - 14
                                End If
                            End If

                        Next
                        ' The overline over a numerator root is drawn whenever the numerator holds a √. Its
                        ' length is 15 px per character counted from the √ to the numerator end, less 7.
                        ' A + or - after the root ends it there instead.
                        If ys.IndexOf("√") >= 0 Then
                            Me.g.DrawLine(pen1b, Wk2 + syou, yy - 11, If(Sp2 > 0, Sp2 + syou, Wk2 + syou + (15 * x - 7)), yy - 11)
                        End If
                        ' Denominator characters are spaced 15 px apart from xx+ad+5 and drawn 11
                        ' px below the line's text y, or 15 px below while footnext is set. ß and
                        ' á draw a root with a 10 px or 25 px overline and set footnext.
                        For yy2 = 0 To yss.Length - 1

                            If yss.Substring(yy2, 1) >= "a" And yss.Substring(yy2, 1) <= "z" Then
                                Me.g.DrawString(yss.Substring(yy2, 1), fonttype3, Brushes.Black, xx + ad + 5 + (15 * yy2), 23 + yy - 12 - 5 + 2)
                            ElseIf yss.Substring(yy2, 1) = "^" Then
                                Me.g.DrawString("2", fonttype2, Brushes.Black, xx + ad + 5 + (15 * yy2), 23 + yy - 12 + 2)
                            ElseIf yss.Substring(yy2, 1) = "ß" Then
                                Me.g.DrawString("√", fonttype1, Brushes.Black, xx + ad + 5 + (15 * yy2), 23 + yy - 8)
                                footnext = True
                                Me.g.DrawLine(pen1b, xx + ad + 15 + (15 * (yy2 + 1)), 25 + yy - 9, xx + ad + 15 + (15 * (yy2 + 1)) + 10, 25 + yy - 9)
                            ElseIf yss.Substring(yy2, 1) = "á" Then
                                Me.g.DrawString("√", fonttype1, Brushes.Black, xx + ad + 5 + (15 * yy2), 23 + yy - 8)
                                footnext = True
                                Me.g.DrawLine(pen1b, xx + ad + 15 + (15 * (yy2 + 1)), 25 + yy - 9, xx + ad + 15 + (15 * (yy2 + 1)) + 25, 25 + yy - 9)
                            Else
                                If footnext = False Then
                                    Me.g.DrawString(yss.Substring(yy2, 1), fonttype1, Brushes.Black, xx + ad + 5 + (15 * yy2), 23 + yy - 12)
                                Else
                                    Me.g.DrawString(yss.Substring(yy2, 1), fonttype1, Brushes.Black, xx + ad + 5 + (15 * yy2), 23 + yy - 8)
                                End If
                            End If
                        Next
                        ' Here the bar is sized from the denominator, at 13 px per character plus
                        ' 5: yss = "12" gives 31, a bar from xx+ad+5 to xx+ad+44, and an advance
                        ' of 43. sp adds the denominator length plus one.
                        syou = yss.ToString.Length * 13 + 5
                        Me.g.DrawLine(pen1b, xx + ad + 5, 25 + yy - 12, xx + ad + syou + 13, 25 + yy - 12)
                        ad = ad + syou + 7 + 5
                        sp = sp + yss.ToString.Length + 1
                        '*************************************************


                    Else
                        ' When the numerator is at least as long, it starts unshifted at xx+ad+5
                        ' and syou shifts the denominator instead: ys = "12" over yss = "5" moves
                        ' the 5 right by 7 px.
                        syou = (ys.ToString.Length - yss.ToString.Length) * 7

                        xx2 = xx + ad + 5
                        teban = 0
                        Wkx = 0
                        Sp1 = 0
                        Sp3 = 0
                        Sp2 = 0
                        For yy2 = 0 To ys.Length - 1
                            If ys.Substring(yy2, 1) = "√" Then
                                Me.g.DrawString("√", fonttype1, Brushes.Black, xx2, yy - 12)
                                Wkx = xx2 + 15 + 5
                                xx2 = xx2 + 15 + 2
                                teban = 6
                                Sp3 = 2
                            ElseIf ys.Substring(yy2, 1) = "Æ" Then
                                Me.g.DrawString("+", fonttype1, Brushes.Black, xx2, yy - 14)
                                Me.g.DrawString("-", fonttype1, Brushes.Black, xx2, yy - 4)
                                xx2 = xx2 + 14
                            ElseIf ys.Substring(yy2, 1) = "^" Then
                                Me.g.DrawString("2", fonttype2, Brushes.Black, xx2 + 4, yy - 12)
                                xx2 = xx2 + 10
                            ElseIf ys.Substring(yy2, 1) >= "a" And ys.Substring(yy2, 1) <= "z" Then
                                Me.g.DrawString(ys.Substring(yy2, 1), fonttype3, Brushes.Black, xx2, yy - 12 - 5 + 2)
                                xx2 = xx2 + 14
                            Else
                                Me.g.DrawString(ys.Substring(yy2, 1), fonttype1, Brushes.Black, xx2, yy - 12)
                                xx2 = xx2 + 14
                            End If
                            If teban = 6 Then
                                If ys.Substring(yy2, 1) = "+" Or ys.Substring(yy2, 1) = "-" Then
                                    Sp2 = xx2 + 5 - 14
                                End If
                            End If

                        Next

                        ' The root overline starts 3 px past the √'s advance. It ends at Sp1, 5 px
                        ' past the numerator end, or at Sp2 when a sign after the √ comes before
                        ' that.
                        If teban = 6 Then
                            Sp1 = xx2 + 5
                            If Sp1 > Sp2 And Sp2 > 0 Then
                                Me.g.DrawLine(pen1b, Wkx, yy - 11, Sp2, yy - 11)
                            Else
                                Me.g.DrawLine(pen1b, Wkx, yy - 11, Sp1, yy - 11)
                            End If
                        End If

                        ' Sp3 adds 2 px to every denominator position when the numerator holds a
                        ' root.
                        For yy2 = 0 To yss.Length - 1

                            If yss.Substring(yy2, 1) >= "a" And yss.Substring(yy2, 1) <= "z" Then
                                Me.g.DrawString(yss.Substring(yy2, 1), fonttype3, Brushes.Black, xx + ad + 5 + syou + Sp3 + (15 * yy2), 23 + yy - 12 - 5 + 2)
                            ElseIf yss.Substring(yy2, 1) = "^" Then
                                Me.g.DrawString("2", fonttype2, Brushes.Black, xx + ad + 5 + syou + Sp3 + (15 * yy2), 23 + yy - 12 + 2)
                            ElseIf yss.Substring(yy2, 1) = "ß" Then
                                Me.g.DrawString("√", fonttype1, Brushes.Black, xx + ad + 5 + syou + Sp3 + (15 * yy2), 23 + yy - 8)
                                footnext = True
                                Me.g.DrawLine(pen1b, xx + ad + 15 + syou + Sp3 + (15 * (yy2 + 1)), 25 + yy - 9, xx + ad + 15 + syou + Sp3 + (15 * (yy2 + 1)) + 10, 25 + yy - 9)
                            ElseIf yss.Substring(yy2, 1) = "á" Then
                                Me.g.DrawString("√", fonttype1, Brushes.Black, xx + ad + 5 + syou + Sp3 + (15 * yy2), 23 + yy - 8)
                                footnext = True
                                Me.g.DrawLine(pen1b, xx + ad + 15 + syou + Sp3 + (15 * (yy2 + 1)), 25 + yy - 9, xx + ad + 15 + syou + Sp3 + (15 * (yy2 + 1)) + 25, 25 + yy - 9)
                            Else
                                If footnext = False Then
                                    Me.g.DrawString(yss.Substring(yy2, 1), fonttype1, Brushes.Black, xx + ad + 5 + syou + Sp3 + (15 * yy2), 23 + yy - 12)
                                Else
                                    Me.g.DrawString(yss.Substring(yy2, 1), fonttype1, Brushes.Black, xx + ad + 5 + syou + Sp3 + (15 * yy2), 23 + yy - 8)
                                End If
                            End If
                        Next
                        ' Here the bar is sized from the numerator, at 14 px per character plus 5,
                        ' and a root lengthens it by teban = 6. ys = "12" without a root gives
                        ' syou 33, a bar from xx+ad+5 to xx+ad+40, and an advance of 40.
                        syou = ys.ToString.Length * 14 + 5
                        Me.g.DrawLine(pen1b, xx + ad + 5, 25 + yy - 12, xx + ad + syou + 7 + teban, 25 + yy - 12)
                        ad = ad + (syou) + 7 + 5 + teban - 5
                        sp = sp + ys.ToString.Length + 1
                    End If
                End If
            Else
                ' Any other character is drawn in the body font. When its Shift_JIS byte count
                ' equals its length, it advances 14 px and counts 1 toward sp. Otherwise it
                ' advances 28 px and counts 2, except the degree sign, which advances only 12 px
                ' but still counts 2.
                Me.g.DrawString(Microsoft.VisualBasic.Left(st, 1), fonttype1, Brushes.Black, xx + ad, yy)
                If Microsoft.VisualBasic.Left(st, 1).Length = LenB(Microsoft.VisualBasic.Left(st, 1)) Then
                    ad = ad + 14
                    sp = sp + 1
                Else
                    If Microsoft.VisualBasic.Left(st, 1) = "°" Then
                        ad = ad + 12
                    Else
                        ad = ad + 28
                    End If
                    sp = sp + 2
                End If
            End If


            ' Wraps when the line holds 2 × su half-width units or is wider than 27 px per unit of
            ' su: su = 20 gives 40 units or 540 px, and su = 18 gives 36 units or 486 px.
            If sp >= su * 2 Or ad > 27 * su Then
                ' A comma or full stop that would begin the next line is drawn at the end of this
                ' one instead. The Remove here drops the current character, so the removal at the
                ' loop bottom takes the punctuation. The appended space keeps st long enough for
                ' the fixed pass count.
                If Mid(st, 2, 1) = "。" Or Mid(st, 2, 1) = "，" Or Mid(st, 2, 1) = "," Or Mid(st, 2, 1) = "｡" Then
                    Me.g.DrawString(Mid(st, 2, 1), fonttype1, Brushes.Black, xx + ad, yy)
                    st = st & " "
                    st = st.Remove(0, 1)
                End If
                xx2 = ad
                sp = 0
                yy = yy + gyoukan
                ad = 0
            End If
            st = st.Remove(0, 1)
        Next
        ' Disposes only the scratch tile and its Graphics; the page's Me.g stays open for further
        ' calls.
        g.Dispose()
        bmp.Dispose()
    End Sub
    '***************************************************************************************
    Sub gyou23(ByVal xx As Integer, ByVal yy As Integer, ByVal st As String, ByVal su As Integer)
        ' gyou23 follows gyou2 step for step but draws on img3 through g3. It has no Þ or Ý
        ' markers and no ß or á denominator roots, and it tests letters as a to z.
        Dim ad As Integer
        Dim sp As Integer
        Dim gyoukan As Integer
        Dim i As Integer
        Dim ys As String
        Dim yss As String
        Dim xx2 As Integer
        Dim yy2 As Integer
        Dim syou As Integer
        Dim teban As Integer
        Dim index As Integer
        Dim Wk As String
        Dim Spc As String
        Dim Wkx As Integer
        Dim Sp1 As Integer
        Dim Sp2 As Integer
        Dim Sp3 As Integer
        ' The local g again shadows the field, so bare g is the bracket scratch tile and Me.g3 the
        ' drawing target.
        Dim bmp As New Bitmap(50, 100)
        Dim g As Graphics = Graphics.FromImage(bmp)
        Dim bun As Integer

        gyoukan = 40
        yy = 12 + yy
        ad = 0
        sp = 0

        For i = 1 To st.Length
            ' Lowercase a to z are drawn in the italic Latin font; m and w advance 22 px, and the
            ' other letters 15 px.
            If Microsoft.VisualBasic.Left(st, 1) >= "a" And Microsoft.VisualBasic.Left(st, 1) <= "z" Then
                Me.g3.DrawString(Microsoft.VisualBasic.Left(st, 1), fonttype3, Brushes.Black, xx + ad, yy - 6 + 2)
                If Microsoft.VisualBasic.Left(st, 1) = "m" Or Microsoft.VisualBasic.Left(st, 1) = "w" Then
                    ad = ad + 22
                Else
                    ad = ad + 15
                End If
                sp = sp + 1
            ElseIf Microsoft.VisualBasic.Left(st, 1) = "~" Then
                Me.g3.DrawString("3", fonttype2, Brushes.Black, xx + ad + 3, yy)
                ad = ad + 12
                sp = sp + 1
            ElseIf Microsoft.VisualBasic.Left(st, 1) = "Í" Then
                g.FillRectangle(Brushes.White, 0, 0, 50, 100)
                g.DrawString("(", fonttype1, Brushes.Black, -7, 0)
                Me.g3.DrawImage(bmp, xx + ad + 5, yy - 12, 50, 200)
                ad = ad + 14 - 3
                sp = sp + 1
            ElseIf Microsoft.VisualBasic.Left(st, 1) = "Ì" Then
                g.FillRectangle(Brushes.White, 0, 0, 50, 100)
                g.DrawString(")", fonttype1, Brushes.Black, -4, 0)
                Me.g3.DrawImage(bmp, xx + ad + 3, yy - 12, 50, 200)
                ad = ad + 14 - 5 + 3
                sp = sp + 1
            ElseIf Microsoft.VisualBasic.Left(st, 1) = "Ú" Then
                g.FillRectangle(Brushes.White, 0, 0, 50, 100)
                g.DrawString("{", fonttype1, Brushes.Black, -7, 0)
                Me.g3.DrawImage(bmp, xx + ad + 5, yy - 12, 50, 200)
                ad = ad + 14 - 3
                sp = sp + 1
            ElseIf Microsoft.VisualBasic.Left(st, 1) = "Ù" Then
                g.FillRectangle(Brushes.White, 0, 0, 50, 100)
                g.DrawString("}", fonttype1, Brushes.Black, -4, 0)
                Me.g3.DrawImage(bmp, xx + ad + 3, yy - 12, 50, 200)
                ad = ad + 14 - 5 + 3
                sp = sp + 1
            ElseIf Microsoft.VisualBasic.Left(st, 1) = "&" Then
                '縦線ルート**********************************************
                st = st.Remove(0, 1) & "   "
                ' Uses the same radicand extraction and padding as gyou2: the text between the &
                ' markers is drawn after a √ with an overline.
                index = st.IndexOf("&")
                Wk = Microsoft.VisualBasic.Left(st, index)
                Spc = ""
                For bun = 1 To Wk.Length + 2
                    Spc = Spc & " "
                Next
                st = st.Remove(0, index) & Spc
                Me.g3.DrawString("√", fonttype1, Brushes.Black, xx + ad + 3, yy)
                Me.g3.DrawString(Wk, fonttype1, Brushes.Black, xx + ad + 3 + 19, yy)
                ad = ad + (Wk.Length * 16) + 24
                sp = sp + Wk.Length + 1
                Me.g3.DrawLine(pen1b, xx + ad - Wk.Length * 16, yy + 1, xx + ad, yy + 1)
                '*******************************************************************
            ElseIf Microsoft.VisualBasic.Left(st, 1) = "@" Then
                st = st.Remove(0, 1) & "   "
                index = st.IndexOf("@")
                Wk = Microsoft.VisualBasic.Left(st, index)
                Spc = ""
                For bun = 1 To Wk.Length + 2
                    Spc = Spc & " "
                Next
                st = st.Remove(0, index) & Spc
                Me.g3.DrawString(Wk, fonttype1, Brushes.Black, xx + ad + 3, yy)
                ad = ad + (Wk.Length * 16)
                sp = sp + Wk.Length
            ElseIf Microsoft.VisualBasic.Left(st, 1) = "¢" Then
                st = st.Remove(0, 1) & "   "
                index = st.IndexOf("¢")
                Wk = Microsoft.VisualBasic.Left(st, index)
                Spc = ""
                For bun = 1 To Wk.Length + 2
                    Spc = Spc & " "
                Next
                st = st.Remove(0, index) & Spc
                Me.g3.DrawString(Wk, fonttype1, Brushes.Black, xx + ad + 3, yy)
                ad = ad + (Wk.Length * 16)
                sp = sp + Wk.Length
                Me.g3.DrawArc(pen1b, xx + ad - Wk.Length * 8 - 8, yy - 2, 24, 10, 185, 170)
            ElseIf Microsoft.VisualBasic.Left(st, 1) = "Æ" Then
                Me.g3.DrawString("+", fonttype1, Brushes.Black, xx + ad + 3, yy - 2)
                Me.g3.DrawString("-", fonttype1, Brushes.Black, xx + ad + 3, yy + 8)
                ad = ad + 17
                sp = sp + 1
            ElseIf Microsoft.VisualBasic.Left(st, 1) = "^" Then
                Me.g3.DrawString("2", fonttype2, Brushes.Black, xx + ad + 3, yy)
                ad = ad + 12
                sp = sp + 1
            ElseIf Microsoft.VisualBasic.Left(st, 1) = "Ò" Then
                Me.g3.DrawString("2", fonttype2, Brushes.Black, xx + ad + 3, yy - 12)
                ad = ad + 12
                sp = sp + 1
            ElseIf Microsoft.VisualBasic.Left(st, 1) = "Ó" Then
                Me.g3.DrawString("3", fonttype2, Brushes.Black, xx + ad + 3, yy - 12)
                ad = ad + 12
                sp = sp + 1
            ElseIf Microsoft.VisualBasic.Left(st, 1) = "#" Then
                ' Uses the same #numerator/denominator# parsing and padding as gyou2, with the 0
                ' and 1 shortcuts.
                st = st.Remove(0, 1) & "  "
                index = st.IndexOf("/")
                ys = Microsoft.VisualBasic.Left(st, index)
                st = st.Remove(0, index + 1) & "                   　  "
                index = st.IndexOf("#")
                yss = Microsoft.VisualBasic.Left(st, index)
                st = st.Remove(0, index) & "                    　 "
                ad = ad + 2
                If ys = "0" Then
                    '分子０の時****************************************
                    Me.g3.DrawString("0", fonttype1, Brushes.Black, xx + ad, yy)
                    ad = ad + 15
                    sp = sp + 1
                    '*************************************************
                ElseIf yss = "1" Then
                    '分母に１があるとき**********************************
                    Me.g3.DrawString(ys, fonttype1, Brushes.Black, xx + ad, yy)
                    ad = ad + ys.Length * 15
                    sp = sp + ys.ToString.Length
                    '*************************************************
                Else

                    If ys.ToString.Length < yss.ToString.Length Then

                        syou = (yss.ToString.Length - ys.ToString.Length) * 7
                        xx2 = xx + ad + 5
                        teban = 0
                        Wkx = 0
                        Sp1 = 0
                        Sp3 = 0
                        Sp2 = 0
                        For yy2 = 0 To ys.Length - 1
                            If ys.Substring(yy2, 1) = "√" Then
                                Me.g3.DrawString("√", fonttype1, Brushes.Black, xx2 + syou, yy - 12)
                                Wkx = xx2 + 15 + 5
                                xx2 = xx2 + 15 + 2
                                teban = 6
                                Sp3 = 2
                            ElseIf ys.Substring(yy2, 1) = "Æ" Then
                                Me.g3.DrawString("+", fonttype1, Brushes.Black, xx2 + syou, yy - 14)
                                Me.g3.DrawString("-", fonttype1, Brushes.Black, xx2 + syou, yy - 4)
                                xx2 = xx2 + 14
                            ElseIf ys.Substring(yy2, 1) = "^" Then
                                Me.g3.DrawString("2", fonttype2, Brushes.Black, xx2 + syou + 4, yy - 12)
                                xx2 = xx2 + 10
                            ElseIf ys.Substring(yy2, 1) >= "a" And ys.Substring(yy2, 1) <= "z" Then
                                Me.g3.DrawString(ys.Substring(yy2, 1), fonttype3, Brushes.Black, xx2 + syou, yy - 12 - 5 + 2)
                                xx2 = xx2 + 14
                            Else
                                Me.g3.DrawString(ys.Substring(yy2, 1), fonttype1, Brushes.Black, xx2 + syou, yy - 12)
                                xx2 = xx2 + 14
                            End If
                            If teban = 6 Then
                                If ys.Substring(yy2, 1) = "+" Or ys.Substring(yy2, 1) = "-" Then
                                    Sp2 = xx2 + 5 - 14
                                End If
                            End If

                        Next
                        ' Wkx − 3 equals the x just after the √'s advance, the same start that
                        ' gyou2 stores in Wk2. The end follows the same Sp2 or 15 px-per-character
                        ' rule.
                        If ys.IndexOf("√") >= 0 Then
                            Me.g3.DrawLine(pen1b, Wkx - 3 + syou, yy - 11, If(Sp2 > 0, Sp2 + syou, Wkx - 3 + syou + 15 * (ys.Length - ys.IndexOf("√")) - 7), yy - 11)
                        End If

                        ' Denominators here have only the letter, ^ and plain cases, always 11 px
                        ' below the line's text y.
                        For yy2 = 0 To yss.Length - 1

                            If yss.Substring(yy2, 1) >= "a" And yss.Substring(yy2, 1) <= "z" Then
                                Me.g3.DrawString(yss.Substring(yy2, 1), fonttype3, Brushes.Black, xx + ad + 5 + (15 * yy2), 23 + yy - 12 - 5 + 2)
                            ElseIf yss.Substring(yy2, 1) = "^" Then
                                Me.g3.DrawString("2", fonttype2, Brushes.Black, xx + ad + 5 + (15 * yy2), 23 + yy - 12 + 2)
                            Else
                                Me.g3.DrawString(yss.Substring(yy2, 1), fonttype1, Brushes.Black, xx + ad + 5 + (15 * yy2), 23 + yy - 12)
                            End If
                        Next
                        syou = yss.ToString.Length * 13 + 5
                        Me.g3.DrawLine(pen1b, xx + ad + 5, 25 + yy - 12, xx + ad + syou + 13, 25 + yy - 12)
                        ad = ad + syou + 7 + 5
                        sp = sp + yss.ToString.Length + 1
                        '*************************************************


                    Else
                        syou = (ys.ToString.Length - yss.ToString.Length) * 7

                        xx2 = xx + ad + 5
                        teban = 0
                        Wkx = 0
                        Sp1 = 0
                        Sp3 = 0
                        Sp2 = 0
                        For yy2 = 0 To ys.Length - 1
                            If ys.Substring(yy2, 1) = "√" Then
                                Me.g3.DrawString("√", fonttype1, Brushes.Black, xx2, yy - 12)
                                Wkx = xx2 + 15 + 5
                                xx2 = xx2 + 15 + 2
                                teban = 6
                                Sp3 = 2
                            ElseIf ys.Substring(yy2, 1) = "Æ" Then
                                Me.g3.DrawString("+", fonttype1, Brushes.Black, xx2, yy - 14)
                                Me.g3.DrawString("-", fonttype1, Brushes.Black, xx2, yy - 4)
                                xx2 = xx2 + 14
                            ElseIf ys.Substring(yy2, 1) = "^" Then
                                Me.g3.DrawString("2", fonttype2, Brushes.Black, xx2 + 4, yy - 12)
                                xx2 = xx2 + 10
                            ElseIf ys.Substring(yy2, 1) >= "a" And ys.Substring(yy2, 1) <= "z" Then
                                Me.g3.DrawString(ys.Substring(yy2, 1), fonttype3, Brushes.Black, xx2, yy - 12 - 5 + 2)
                                xx2 = xx2 + 14
                            Else
                                Me.g3.DrawString(ys.Substring(yy2, 1), fonttype1, Brushes.Black, xx2, yy - 12)
                                xx2 = xx2 + 14
                            End If
                            If teban = 6 Then
                                If ys.Substring(yy2, 1) = "+" Or ys.Substring(yy2, 1) = "-" Then
                                    Sp2 = xx2 + 5 - 14
                                End If
                            End If

                        Next

                        If teban = 6 Then
                            Sp1 = xx2 + 5
                            If Sp1 > Sp2 And Sp2 > 0 Then
                                Me.g3.DrawLine(pen1b, Wkx, yy - 11, Sp2, yy - 11)
                            Else
                                Me.g3.DrawLine(pen1b, Wkx, yy - 11, Sp1, yy - 11)
                            End If
                        End If

                        For yy2 = 0 To yss.Length - 1

                            If yss.Substring(yy2, 1) >= "a" And yss.Substring(yy2, 1) <= "z" Then
                                Me.g3.DrawString(yss.Substring(yy2, 1), fonttype3, Brushes.Black, xx + ad + 5 + syou + Sp3 + (15 * yy2), 23 + yy - 12 - 5 + 2)
                            ElseIf yss.Substring(yy2, 1) = "^" Then
                                Me.g3.DrawString("2", fonttype2, Brushes.Black, xx + ad + 5 + syou + Sp3 + (15 * yy2), 23 + yy - 12 + 2)
                            Else
                                Me.g3.DrawString(yss.Substring(yy2, 1), fonttype1, Brushes.Black, xx + ad + 5 + syou + Sp3 + (15 * yy2), 23 + yy - 12)
                            End If
                        Next
                        syou = ys.ToString.Length * 14 + 5
                        Me.g3.DrawLine(pen1b, xx + ad + 5, 25 + yy - 12, xx + ad + syou + 7 + teban, 25 + yy - 12)
                        ad = ad + (syou) + 7 + 5 + teban - 5
                        sp = sp + ys.ToString.Length + 1
                    End If
                End If
            Else
                Me.g3.DrawString(Microsoft.VisualBasic.Left(st, 1), fonttype1, Brushes.Black, xx + ad, yy)
                If Microsoft.VisualBasic.Left(st, 1).Length = LenB(Microsoft.VisualBasic.Left(st, 1)) Then
                    ad = ad + 14
                    sp = sp + 1
                Else
                    If Microsoft.VisualBasic.Left(st, 1) = "°" Then
                        ad = ad + 12
                    Else
                        ad = ad + 28
                    End If
                    sp = sp + 2
                End If
            End If


            ' Uses the same wrap rule and hanging comma or full stop as gyou2.
            If sp >= su * 2 Or ad > 27 * su Then
                If Mid(st, 2, 1) = "。" Or Mid(st, 2, 1) = "，" Or Mid(st, 2, 1) = "," Or Mid(st, 2, 1) = "｡" Then
                    Me.g3.DrawString(Mid(st, 2, 1), fonttype1, Brushes.Black, xx + ad, yy)
                    st = st & " "
                    st = st.Remove(0, 1)
                End If
                xx2 = ad
                sp = 0
                yy = yy + gyoukan
                ad = 0
            End If
            st = st.Remove(0, 1)
        Next
        g.Dispose()
        bmp.Dispose()
    End Sub

    ''' <summary>
    ''' Clicking the preview asks for confirmation and then puts PictureBox1's image on the
    ''' clipboard; the True argument asks for the data to stay after the program exits. That image
    ''' is canvas, the reduced screen copy, not the full-size img.
    ''' </summary>
    Private Sub PictureBox1_MouseClick(sender As Object, e As MouseEventArgs) Handles PictureBox1.MouseClick
        ' ダイアログ表示　OK押下 
        Dim result As DialogResult = MessageBox.Show(
        "クリックボードにコピーしますか？", "",
        MessageBoxButtons.YesNo, MessageBoxIcon.Information)
        If result = DialogResult.Yes Then
            With PictureBox1
                If .Image IsNot Nothing Then
                    'クリップボードにコピー
                    Clipboard.SetDataObject(.Image, True)
                End If
            End With
            MessageBox.Show("クリックボードにコピーしました。")
        End If
    End Sub
    ''' <summary>
    ''' Draws a grid of x1 columns by x2 rows of lines on pic, with its top-left corner at (100,
    ''' 200), 70 px between columns and 50 px between rows. 出発 labels the bottom row at its left,
    ''' and 終点 sits above the top-right corner. x1 = 4, x2 = 3 gives horizontal lines from x 100 to
    ''' 310 at y 200, 250 and 300.
    ''' </summary>
    Public Sub Zukei1(ByVal x1 As Integer, ByVal x2 As Integer)
        Dim bx, by As Integer
        pg.FillRectangle(Brushes.White, 0, 0, 600, 600)
        For by = 0 To x2 - 1
            pg.DrawLine(pen2b, 100, 200 + 50 * by, 100 + 70 * (x1 - 1), 200 + 50 * by)
        Next
        For bx = 0 To x1 - 1
            pg.DrawLine(pen2b, 100 + 70 * bx, 200, 100 + 70 * bx, 200 + 50 * (x2 - 1))
        Next
        pg.DrawString("出発", fnt, Brushes.Black, 40, 200 + 50 * (x2 - 1))
        pg.DrawString("終点", fnt, Brushes.Black, 100 + 70 * (x1 - 1), 180)

    End Sub
    ''' <summary>
    ''' Draws x1 steps going down to the left from a 40 px landing at x 500 to 540, y 200. Each step
    ''' drops 20 px and runs 40 px left, then a 10 px stub extends the lowest tread and 床 is written
    ''' at its left end. x1 = 3 ends the treads at x 380, y 260, draws the stub from 370 to 380, and
    ''' places the label at (370, 260).
    ''' </summary>
    Public Sub Zukei2(ByVal x1 As Integer)
        Dim bx, by As Integer
        pg.FillRectangle(Brushes.White, 0, 0, 600, 600)
        pg.DrawLine(pen2b, 500, 200, 540, 200)
        For bx = 0 To x1 - 1
            pg.DrawLine(pen2b, 500 - 40 * bx, 200 + (bx * 20), 500 - 40 * bx, 220 + (bx * 20))
            pg.DrawLine(pen2b, 500 - 40 * bx, 220 + (bx * 20), 500 - 40 * (bx + 1), 220 + (bx * 20))
        Next
        pg.DrawLine(pen2b, 500 - 40 * (x1 - 1) - 50, 220 + (x1 - 1) * 20, 500 - 40 * x1, 220 + (x1 - 1) * 20)
        pg.DrawString("床", fnt, Brushes.Black, 500 - 40 * (x1 - 1) - 50, 220 + (x1 - 1) * 20)

    End Sub
    ''' <summary>
    ''' Draws the same grid as Zukei1 plus an 8 px dot and the label Ａ at column x4 and row x5, both
    ''' counted from 1 at the top-left: x4 = 2, x5 = 3 centres the dot at (170, 300).
    ''' </summary>
    Public Sub Zukei3(ByVal x1 As Integer, ByVal x2 As Integer, ByVal x4 As Integer, ByVal x5 As Integer)
        Dim bx, by As Integer
        pg.FillRectangle(Brushes.White, 0, 0, 600, 600)
        For by = 0 To x2 - 1
            pg.DrawLine(pen2b, 100, 200 + 50 * by, 100 + 70 * (x1 - 1), 200 + 50 * by)
        Next
        For bx = 0 To x1 - 1
            pg.DrawLine(pen2b, 100 + 70 * bx, 200, 100 + 70 * bx, 200 + 50 * (x2 - 1))
        Next
        pg.FillEllipse(Brushes.Black, 100 + ((x4 - 1) * 70) - 4, 200 + (50 * (x5 - 1)) - 4, 8, 8)
        pg.DrawString("Ａ", fnt, Brushes.Black, 100 + ((x4 - 1) * 70), 200 + (50 * (x5 - 1)))
        pg.DrawString("出発", fnt, Brushes.Black, 40, 200 + 50 * (x2 - 1))
        pg.DrawString("終点", fnt, Brushes.Black, 100 + 70 * (x1 - 1), 180)
    End Sub

    ''' <summary>
    ''' Builds the whole page once when the form loads. The font set follows Form65.RadioButton1:
    ''' bold when it is checked, regular otherwise.
    ''' </summary>
    Private Sub Form67_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        If Form65.RadioButton1.Checked Then
            fonttype1 = fntb
            fonttype2 = fnttb
            fonttype3 = fntccb
        Else
            fonttype1 = fnt
            fonttype2 = fntt
            fonttype3 = fntcc
        End If


        ' Copies only indices 1 to 100; element 0, and mondai entries above 100, keep their
        ' defaults.
        For i = 1 To 100
            moniti(i) = Form65.moniti(i)
            monkotas(i) = Form65.monkotas(i)
            za(i) = Form65.za(i)
        Next
        For i = 1 To 100
            mondai(i) = Form65.mondai(i)
        Next

        Dim xx As Integer
        Dim yy As Integer
        ' img is cleared to white once, before any slot is drawn.
        g.FillRectangle(Brushes.White, 0, 0, img.Width, img.Height)
        ' Six slots in two columns of three: x is 0 or 653 and y is 0, 645 or 1290, and every
        ' offset below is added to the slot origin.
        For i = 1 To 6
            Select Case i
                Case 1
                    xx = 0
                    yy = 0
                Case 2
                    xx = 0
                    yy = 645
                Case 3
                    xx = 0
                    yy = 1290
                Case 4
                    xx = 653
                    yy = 0
                Case 5
                    xx = 653
                    yy = 645
                Case 6
                    xx = 653
                    yy = 1290
            End Select

            ' The string za(i) is matched against the numeric cases, and a value that matches none
            ' of them leaves the slot blank.
            Select Case za(i)
                Case 1 To 2
                    ' StrConv with vbWide turns the slot number into full-width digits, so 1
                    ' becomes １. The +13 lines it up with gyou2's text, which is drawn 12 px below
                    ' its y.
                    Me.g.DrawString(StrConv(i.ToString, vbWide, 0) & ".", fnt, Brushes.Black, 0 + xx, moniti(i) + 13 + yy)

                    ' Sub-item k of slot i uses index 10k + i for its offset and text, and its
                    ' companion monkotas(10k + i) sits at moniti(10(k + 3) + i). For slot 2,
                    ' sub-item 1 reads mondai(12) at moniti(12) and monkotas(12) at moniti(42).
                    Me.g.DrawString("(1)", fnt, Brushes.Black, 20 + xx, moniti(10 + i) + 13 + yy)
                    Me.g.DrawString("(2)", fnt, Brushes.Black, 20 + xx, moniti(20 + i) + 13 + yy)
                    Me.g.DrawString("(3)", fnt, Brushes.Black, 20 + xx, moniti(30 + i) + 13 + yy)
                    ' Slot headings start at x 20 and wrap with su = 20; sub-items start at x 50
                    ' and wrap with 18, so lines stay within the 650 px column.
                    gyou2(20 + xx, moniti(i) + yy, mondai(i), 20)
                    gyou2(50 + xx, moniti(10 + i) + yy, mondai(10 + i), 18)
                    gyou2(50 + xx, moniti(40 + i) + yy, monkotas(10 + i), 18)
                    gyou2(50 + xx, moniti(20 + i) + yy, mondai(20 + i), 18)
                    gyou2(50 + xx, moniti(50 + i) + yy, monkotas(20 + i), 18)
                    gyou2(50 + xx, moniti(30 + i) + yy, mondai(30 + i), 18)
                    gyou2(50 + xx, moniti(60 + i) + yy, monkotas(30 + i), 18)
                Case 3
                    Me.g.DrawString(StrConv(i.ToString, vbWide, 0) & ".", fnt, Brushes.Black, 0 + xx, moniti(i) + 13 + yy)
                    gyou2(20 + xx, moniti(i) + yy, mondai(i), 20)
                    ' Layout 3 has no sub-items; the slot's own monkotas(i) goes at moniti(40 +
                    ' i).
                    gyou2(50 + xx, moniti(40 + i) + yy, monkotas(i), 18)
                Case 4
                    ' Figure layouts read their numbers as text from monkotas(10 + i) onward, so a
                    ' non-numeric entry makes Integer.Parse throw. The figure is pasted before the
                    ' text because pic is entirely white and would cover anything drawn before it.
                    Zukei1(Integer.Parse(monkotas(i + 10)), Integer.Parse(monkotas(i + 20)))
                    Me.g.DrawImage(pic, xx, yy)
                    Me.g.DrawString(StrConv(i.ToString, vbWide, 0) & ".", fnt, Brushes.Black, 0 + xx, moniti(i) + 13 + yy)
                    gyou2(20 + xx, moniti(i) + yy, mondai(i), 20)
                    gyou2(50 + xx, moniti(40 + i) + yy, monkotas(i), 18)
                Case 5
                    Zukei2(Integer.Parse(monkotas(i + 10)))
                    Me.g.DrawImage(pic, xx, yy)
                    Me.g.DrawString(StrConv(i.ToString, vbWide, 0) & ".", fnt, Brushes.Black, 0 + xx, moniti(i) + 13 + yy)
                    gyou2(20 + xx, moniti(i) + yy, mondai(i), 20)
                    gyou2(50 + xx, moniti(40 + i) + yy, monkotas(i), 18)
                Case 6
                    ' The fourth figure parameter, the row for Ａ, comes from mondai(10 + i) rather
                    ' than from monkotas.
                    Zukei3(Integer.Parse(monkotas(10 + i)), Integer.Parse(monkotas(20 + i)), Integer.Parse(monkotas(30 + i)), Integer.Parse(mondai(10 + i)))
                    Me.g.DrawImage(pic, xx, yy)
                    Me.g.DrawString(StrConv(i.ToString, vbWide, 0) & ".", fnt, Brushes.Black, 0 + xx, moniti(i) + 13 + yy)
                    gyou2(20 + xx, moniti(i) + yy, mondai(i), 20)
                    gyou2(50 + xx, moniti(40 + i) + yy, monkotas(i), 18)
            End Select

        Next
        ' A vertical rule between the two columns, from y 50 to 1910.
        g.DrawLine(pen1b, 650, 50, 650, 1910)
        ' Scales the finished page onto canvas for the PictureBox; img itself stays full size for
        ' printing.
        gc.DrawImage(img, 0, 0, 610, 908)
        PictureBox1.Image = canvas
    End Sub
End Class
