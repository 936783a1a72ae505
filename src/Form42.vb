' Lays out a printable two-column worksheet of six math problems on a 1300×1935 bitmap and shows
' it in PictureBox1. On load it copies problem texts, vertical positions and figure parameters
' from Form41, picks bold or regular fonts from Form41's radio button, and then branches on the
' problem type in monnum. For each problem it draws the number and calls gyou2, which typesets
' text with inline markup for fractions, roots, exponents, tall brackets and line wrapping. For
' type 7, Zukei2 first draws a staircase into a separate 600×600 bitmap that is stamped onto the
' page before the text. The print button scales the finished image into the page margins, and
' clicking the picture copies it to the clipboard.
Imports System
Imports System.Text
Imports System.Drawing.Printing

Public Class Form42

    Dim memoryImage As Bitmap    'メモリイメージ
    Public canvas As New Bitmap(1300, 1935)  '描画用イメージ
    Public gc As Graphics = Graphics.FromImage(canvas)
    ''' <summary>
    ''' Page bitmap that Form42_Load composes. It is 1300 wide for two columns split at x 650 and
    ''' 1935 tall for three problem bands spaced 645 px apart.
    ''' </summary>
    Dim img As New Bitmap(1300, 1935)
    Dim g As Graphics = Graphics.FromImage(img)
    Dim img2 As New Bitmap(600, 600)
    Dim g2 As Graphics = Graphics.FromImage(img2)
    ''' <summary>
    ''' Target of gyou23 and kakko. It is a separate bitmap, so those routines never draw on the
    ''' page image img.
    ''' </summary>
    Dim img3 As New Bitmap(300, 600)
    Dim g3 As Graphics = Graphics.FromImage(img3)
    Dim img4 As New Bitmap(600, 600)
    Dim g4 As Graphics = Graphics.FromImage(img4)
    ''' <summary>
    ''' Scratch figure bitmap. Zukei1 and Zukei2 white-fill it and redraw it on every call, so any
    ''' copy onto the page must be taken before the next call.
    ''' </summary>
    Dim pic As New Bitmap(600, 600)
    Dim pg As Graphics = Graphics.FromImage(pic)
    '文字設定
    Dim fntcm As New Font("Times New Roman", 23)
    Dim fnts As New Font("ＭＳ Ｐ明朝", 16)
    Dim fnt As New Font("ＭＳ 明朝", 20)
    Dim fntb As New Font("ＭＳ 明朝", 20, FontStyle.Bold)
    Dim fntn As New Font("ＭＳ 明朝", 20, FontStyle.Italic)
    Dim fnti As New Font("ＭＳ 明朝", 20, FontStyle.Italic)
    Dim fntc As New Font("Times New Roman", 26)
    Dim fntcc As New Font("Times New Roman", 22, FontStyle.Italic)
    Dim fntccb As New Font("Times New Roman", 22, FontStyle.Italic Or FontStyle.Bold)
    Dim fntg As New Font("ＭＳ 明朝", 16)
    Dim fntgi As New Font("ＭＳ 明朝", 16, FontStyle.Italic)
    Dim fntge As New Font("Times New Roman", 16, FontStyle.Italic)
    Dim fnt1 As New Font("ＭＳ Ｐゴシック", 20)
    Dim fntt As New Font("ＭＳ Ｐゴシック", 12)
    Dim fnttb As New Font("ＭＳ Ｐゴシック", 12, FontStyle.Bold)
    Dim fnte As New Font("Times New Roman", 32, FontStyle.Italic)
    'ペン設定
    Dim pen1b As New Pen(Color.Black, 1)
    Dim pen2b As New Pen(Color.Black, 2)
    Dim pen3b As New Pen(Color.Black, 3)
    Dim pen4b As New Pen(Color.Black, 4)
    Dim hpen As New Pen(Color.Black, 1)
    Dim npen As New Pen(Color.Black, 1)
    Dim pen1r As New Pen(Color.Red, 1)
    Dim rnd As New System.Random()
    ''' <summary>
    ''' Indexes 1 to 100 are filled from Form41 in Load. moniti(1) to moniti(4) give the vertical
    ''' offsets, inside a 645-px band, of a problem's lead line and its three sub-items.
    ''' </summary>
    Public moniti(100) As Integer
    Public monkotas(100) As String
    ''' <summary>
    ''' Problem texts in gyou2 markup. Load copies only indexes 1 to 100. The layout reads index k
    ''' for the lead text of problem k and 10+k, 20+k and 30+k for its sub-items.
    ''' </summary>
    Public mondai(120) As String
    ''' <summary>
    ''' Problem type copied from Form41; it chooses the layout branch in Form42_Load.
    ''' </summary>
    Public monnum As Integer
    ''' <summary>
    ''' Assigned in Form42_Load before any drawing. fonttype1 is body text, fonttype2 holds the
    ''' small superscript digits and fonttype3 holds italic Latin letters. gyou2 and gyou23 pass
    ''' these to DrawString, so they must run after Load.
    ''' </summary>
    Dim fonttype1 As Font
    Dim fonttype2 As Font
    Dim fonttype3 As Font
    Public za(100) As String

    ''' <summary>
    ''' Counts Shift_JIS bytes. The typesetters compare this count with the character count to tell
    ''' one-byte, half-width characters (14-px cell) from two-byte, full-width ones (28-px cell).
    ''' For example, "a" gives 1 and a kanji gives 2.
    ''' </summary>
    Public Shared Function LenB(stTarget As String) As Integer
        Return System.Text.Encoding.GetEncoding("Shift_JIS").GetByteCount(stTarget)
    End Function

    ''' <summary>
    ''' Returns the last iLength characters, or the whole string when iLength exceeds its length.
    ''' For example, sRight("abcde", 2) gives "de" and sRight("ab", 5) gives "ab". A negative length
    ''' makes Substring throw ArgumentOutOfRangeException.
    ''' </summary>
    Public Shared Function sRight(ByVal stTarget As String, ByVal iLength As Integer) As String
        If iLength > stTarget.Length Then
            Return stTarget
        Else
            Return stTarget.Substring(stTarget.Length - iLength)
        End If
    End Function

    ''' <summary>
    ''' Returns the first iLength characters, or the whole string when iLength exceeds its length.
    ''' For example, sLeft("abcde", 2) gives "ab". A negative length makes Substring throw
    ''' ArgumentOutOfRangeException.
    ''' </summary>
    Public Shared Function sLeft(ByVal stTarget As String, ByVal iLength As Integer) As String
        If iLength > stTarget.Length Then
            Return stTarget
        Else
            Return stTarget.Substring(0, iLength)
        End If
    End Function

    ''' <summary>
    ''' Opens the printer dialog first, then page setup, both bound to the same PrintDocument.
    ''' Printing starts only if both are confirmed with OK. pd_PrintPage is attached before Print,
    ''' so that handler renders the one page.
    ''' </summary>
    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        Dim pd As New Printing.PrintDocument()
        AddHandler pd.PrintPage, New PrintPageEventHandler(AddressOf pd_PrintPage)
        Dim pdialog As New PrintDialog()
        pdialog.Document = pd

        Dim page_sdialog As New PageSetupDialog()
        page_sdialog.Document = pd
        ' Margins are in hundredths of an inch, so 150 means 1.5 inches per side. They are set
        ' before the setup dialog opens, so the dialog shows them as its starting values.
        page_sdialog.PageSettings.Margins.Top = 150
        page_sdialog.PageSettings.Margins.Bottom = 150
        page_sdialog.PageSettings.Margins.Right = 150
        page_sdialog.PageSettings.Margins.Left = 150
        '------------------------------------------------
        'プリンタの選択オープン
        If pdialog.ShowDialog() = DialogResult.OK Then
            'ページセットのオープン
            If page_sdialog.ShowDialog() = DialogResult.OK Then
                '印刷実行
                pd.Print()
            End If
        End If
    End Sub
    '------------------------------------------------
    '印刷処理
    '------------------------------------------------
    Private Sub pd_PrintPage(ByVal sender As Object, ByVal e As Printing.PrintPageEventArgs)

        ' Stretches the picture box image, which Form42_Load sets to img, into MarginBounds. The
        ' 1300×1935 page fills the margin rectangle without keeping its aspect ratio. HasMorePages
        ' False ends the job after this single page.
        Dim bt As Rectangle
        bt = e.MarginBounds

        e.Graphics.DrawImage(Me.PictureBox1.Image, bt)
        e.HasMorePages = False
    End Sub

    ''' <summary>
    ''' Renders one "{" in fntc into a white 30×60 scratch bitmap, then stretches it to 30 wide and
    ''' bai tall on img3 at (xx−10, yy−13). bai therefore sets the brace height: for example, 120
    ''' doubles the 60-px source.
    ''' </summary>
    Sub kakko(xx As Integer, yy As Integer, bai As Integer)
        Dim img5 As New Bitmap(30, 60)
        Dim g5 As Graphics = Graphics.FromImage(img5)
        ' The opaque white fill is copied too, so the stretched block paints white over whatever
        ' lies beneath it.
        g5.FillRectangle(Brushes.White, 0, 0, 30, 60)
        g5.DrawString("{", fntc, Brushes.Black, 0, 0)
        g3.DrawImage(img5, xx - 10, yy - 13, 30, bai)
        g5.Dispose()
        img5.Dispose()
    End Sub

    ''' <summary>
    ''' Same brace rendering as kakko, but drawn onto the page bitmap img through g instead of img3.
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
    ''' Typesets st on img from (xx, yy+12), handling the leading character on each pass and
    ''' dropping it at the end. tt is the pen offset in pixels and ss counts half-width units for
    ''' wrapping at su full-width characters. Plain characters use fonttype1. Marker characters
    ''' produce superscripts, tall brackets, radicals, arcs, ± or stacked fractions, and paired
    ''' markers consume their enclosed text in one pass. Every opening &amp;, @, ¢ and # needs its
    ''' closing mark, and # needs a /, or the negative length from IndexOf makes Left throw.
    ''' </summary>
    Sub gyou2(xx As Integer, yy As Integer, st As String, su As Integer)
        Dim tt As Integer
        Dim ss As Integer
        Dim hh As Integer
        Dim uu As Integer
        Dim fcou As Integer
        Dim img5 As New Bitmap(50, 100)
        Dim g5 As Graphics = Graphics.FromImage(img5)
        Dim fra As Boolean = False
        Dim st1 As String
        Dim st2 As String
        Dim sp As String
        Dim hh2 As Integer
        Dim hh3 As Integer
        Dim hh4 As Integer
        Dim hh6 As Integer
        Dim hh7 As Integer
        Dim hh8 As Integer
        Dim hh9 As Integer
        Dim hhz As Integer
        Dim hhz1 As Integer
        Dim ff As Integer
        ' Line pitch: each wrap moves the baseline 40 px down.
        uu = 40
        ' Shifts the first line down 12 px. Form42_Load draws the problem labels at moniti + 13 so
        ' they line up with this start.
        yy += 12
        tt = 0
        ss = 0
        ' The pass count is fixed from the starting length. Text removed in bulk by a paired
        ' marker is therefore replaced with appended spaces, which later passes draw as blank
        ' half-width cells.
        For i1 As Integer = 1 To st.Length
            ' Þ and Ý draw nothing and take no width. They only toggle fra, which moves later
            ' plain fraction-denominator characters from yy+11 down to yy+15.
            If Microsoft.VisualBasic.Left(st, 1) = "Þ" Then
                fra = True
            ElseIf Microsoft.VisualBasic.Left(st, 1) = "Ý" Then
                fra = False
            ElseIf Microsoft.VisualBasic.Left(st, 1) >= "a" And Microsoft.VisualBasic.Left(st, i1) < "{" Then
                g.DrawString(Microsoft.VisualBasic.Left(st, 1), fonttype3, Brushes.Black, xx + tt, yy - 6 + 2)
                If Microsoft.VisualBasic.Left(st, 1) = "m" Or Microsoft.VisualBasic.Left(st, 1) = "w" Then
                    tt += 22
                Else
                    tt += 15
                End If
                ss += 1
            ElseIf Microsoft.VisualBasic.Left(st, 1) = "~" Then
                g.DrawString("3", fonttype2, Brushes.Black, xx + tt + 3, yy)
                tt += 12
                ss += 1
            ElseIf Microsoft.VisualBasic.Left(st, 1) = "¡" Then
                g.DrawString("4", fonttype2, Brushes.Black, xx + tt + 3, yy)
                tt += 12
                ss += 1
            ElseIf Microsoft.VisualBasic.Left(st, 1) = "Í" Then
                g5.FillRectangle(Brushes.White, 0, 0, 50, 100)
                g5.DrawString("(", fonttype1, Brushes.Black, -7, 0)
                g.DrawImage(img5, xx + tt + 5, yy - 12, 50, 200)
                tt += 11
                ss += 1
            ElseIf Microsoft.VisualBasic.Left(st, 1) = "Ì" Then
                g5.FillRectangle(Brushes.White, 0, 0, 50, 100)
                g5.DrawString(")", fonttype1, Brushes.Black, -4, 0)
                g.DrawImage(img5, xx + tt + 3, yy - 12, 50, 200)
                ' A closing bracket advances 14 − 5 + 3 = 12 px.
                tt += 14 - 5 + 3
                ss += 1
            ElseIf Microsoft.VisualBasic.Left(st, 1) = "Ú" Then
                g5.FillRectangle(Brushes.White, 0, 0, 50, 100)
                g5.DrawString("{", fonttype1, Brushes.Black, -7, 0)
                g.DrawImage(img5, xx + tt + 5, yy - 12, 50, 200)
                tt += 11
                ss += 1
            ElseIf Microsoft.VisualBasic.Left(st, 1) = "Ù" Then
                g5.FillRectangle(Brushes.White, 0, 0, 50, 100)
                g5.DrawString("}", fonttype1, Brushes.Black, -4, 0)
                g.DrawImage(img5, xx + tt + 3, yy - 12, 50, 200)
                tt += 14 - 5 + 3
                ss += 1
            ElseIf Microsoft.VisualBasic.Left(st, 1) = "&" Then
                ' Drops the opening & and pads with three spaces. fcou then indexes the closing &
                ' in the shortened string.
                st = st.Remove(0, 1) + "   "
                fcou = st.IndexOf("&")
                st1 = Microsoft.VisualBasic.Left(st, fcou)
                sp = ""
                ' st1.Length+2 spaces replace the text cut in bulk, so the fixed-count loop still
                ' has characters for the passes that text would have used.
                For fc As Integer = 1 To st1.Length + 2
                    sp = sp + " "
                Next
                ' After the cut the closing & comes first, and the end-of-pass Remove discards it.
                st = st.Remove(0, fcou) + sp
                g.DrawString("√", fonttype1, Brushes.Black, xx + tt + 3, yy)
                g.DrawString(st1, fonttype1, Brushes.Black, xx + tt + 3 + 19, yy)
                tt += st1.Length * 16 + 24
                ss += st1.Length + 1
                g.DrawLine(pen1b, xx + tt - st1.Length * 16, yy + 1, xx + tt, yy + 1)
            ElseIf Microsoft.VisualBasic.Left(st, 1) = "@" Then
                st = st.Remove(0, 1) + "   "
                fcou = st.IndexOf("@")
                st1 = Microsoft.VisualBasic.Left(st, fcou)
                sp = ""
                For fc As Integer = 1 To st1.Length + 2
                    sp = sp + " "
                Next
                st = st.Remove(0, fcou) + sp
                g.DrawString(st1, fonttype1, Brushes.Black, xx + tt + 3, yy)
                tt += st1.Length * 16
                ss += st1.Length
            ElseIf Microsoft.VisualBasic.Left(st, 1) = "¢" Then
                st = st.Remove(0, 1) + "   "
                fcou = st.IndexOf("¢")
                st1 = Microsoft.VisualBasic.Left(st, fcou)
                sp = ""
                For fc As Integer = 1 To st1.Length + 2
                    sp = sp + " "
                Next
                st = st.Remove(0, fcou) + sp
                g.DrawString(st1, fonttype1, Brushes.Black, xx + tt + 3, yy)
                tt += st1.Length * 16
                ss += st1.Length
                g.DrawArc(pen1b, xx + tt - st1.Length * 8 - 8, yy - 2, 24, 10, 185, 170)
            ElseIf Microsoft.VisualBasic.Left(st, 1) = "Æ" Then
                g.DrawString("+", fonttype1, Brushes.Black, xx + tt + 3, yy - 2)
                g.DrawString("-", fonttype1, Brushes.Black, xx + tt + 3, yy + 8)
                tt += 17
                ss += 1
            ElseIf Microsoft.VisualBasic.Left(st, 1) = "^" Then
                g.DrawString("2", fonttype2, Brushes.Black, xx + tt + 3, yy)
                tt += 12
                ss += 1
            ElseIf Microsoft.VisualBasic.Left(st, 1) = "Ò" Then
                g.DrawString("2", fonttype2, Brushes.Black, xx + tt + 3, yy - 12)
                tt += 12
                ss += 1
            ElseIf Microsoft.VisualBasic.Left(st, 1) = "Ó" Then
                g.DrawString("3", fonttype2, Brushes.Black, xx + tt + 3, yy - 12)
                tt += 12
                ss += 1
            ElseIf Microsoft.VisualBasic.Left(st, 1) = "#" Then
                st = st.Remove(0, 1) + "  "
                fcou = st.IndexOf("/")
                st1 = Microsoft.VisualBasic.Left(st, fcou)
                st = st.Remove(0, fcou + 1) + "                   　  "
                fcou = st.IndexOf("#")
                ' The closing # stays first in st, so the end-of-pass Remove drops it.
                st2 = Microsoft.VisualBasic.Left(st, fcou)
                st = st.Remove(0, fcou) + "                    　 "
                tt += 2
                ' A numerator of 0 prints just 0, and a denominator of 1 prints the numerator
                ' inline at 15 px per character. Otherwise a bar is drawn, and the shorter part is
                ' shifted to centre it.
                If st1 = "0" Then
                    g.DrawString("0", fonttype1, Brushes.Black, xx + tt, yy)
                    tt += 15
                    ss += 1
                ElseIf st2 = "1" Then
                    g.DrawString(st1, fonttype1, Brushes.Black, xx + tt, yy)
                    tt += st1.Length * 15
                    ss += st1.ToString().Length
                ElseIf st1.ToString().Length < st2.ToString().Length Then
                    hhz1 = (st2.ToString().Length - st1.ToString().Length) * 7
                    hh = xx + tt + 5
                    hh2 = 0
                    hh3 = 0
                    hh7 = 0
                    hh6 = 0
                    hh8 = 0
                    For f As Integer = 0 To st1.Length - 1
                        ' A √ in the numerator records hhz as the overline start and ff as the
                        ' character count from the √ to the end. hh2 = 6 marks that a root is
                        ' open, so a later + or − can end the overline.
                        If st1.Substring(f, 1) = "√" Then
                            g.DrawString("√", fonttype1, Brushes.Black, hh + hhz1, yy - 12)
                            hh3 = hh + 15 + 5
                            hh = hh + 15 + 2
                            hh2 = 6
                            hh6 = 2
                            hhz = hh
                            ff = st1.Length - st1.IndexOf("√")
                        Else
                            If st1.Substring(f, 1) = "Æ" Then
                                g.DrawString("+", fonttype1, Brushes.Black, hh + hhz1, yy - 14)
                                g.DrawString("-", fonttype1, Brushes.Black, hh + hhz1, yy - 4)
                                hh = hh + 14
                            ElseIf st1.Substring(f, 1) = "^" Then
                                g.DrawString("2", fonttype2, Brushes.Black, hh + hhz1 + 4, yy - 12)
                                hh = hh + 10
                            Else
                                If st1.Substring(f, 1) >= "a" And st1.Substring(f, 1) <= "z" Then
                                    g.DrawString(st1.Substring(f, 1), fonttype3, Brushes.Black, hh + hhz1, yy - 12 - 5 + 2)
                                Else
                                    g.DrawString(st1.Substring(f, 1), fonttype1, Brushes.Black, hh + hhz1, yy - 12)
                                End If
                                hh = hh + 14
                            End If
                            ' After a root, each + or − sets hh8 to 5 px into that sign, so the
                            ' overline stops at the last such sign instead of running to the end.
                            If hh2 = 6 Then
                                If st1.Substring(f, 1) = "+" Or st1.Substring(f, 1) = "-" Then
                                    hh8 = hh + 5 - 14
                                End If
                            End If
                        End If
                    Next
                    If st1.IndexOf("√") >= 0 Then
                        ' Overline at yy−11, ending at hh8 if a sign set it. Otherwise its length
                        ' is 15 px per character from the √ less 7: for numerator √3, ff is 2 and
                        ' the line spans 23 px.
                        g.DrawLine(pen1b, hhz + hhz1, yy - 11, If(hh8 > 0, hh8 + hhz1, hhz + hhz1 + 15 * ff - 7), yy - 11)
                    End If
                    For f As Integer = 0 To st2.Length - 1
                        If st2.Substring(f, 1) >= "a" And st2.Substring(f, 1) <= "z" Then
                            g.DrawString(st2.Substring(f, 1), fonttype3, Brushes.Black, xx + tt + 5 + 15 * f, 23 + yy - 12 - 5 + 2)
                        ElseIf st2.Substring(f, 1) = "^" Then
                            g.DrawString("2", fonttype2, Brushes.Black, xx + tt + 5 + 15 * f, 23 + yy - 12 + 2)
                        ElseIf st2.Substring(f, 1) = "ß" Then
                            g.DrawString("√", fonttype1, Brushes.Black, xx + tt + 5 + 15 * f, 23 + yy - 8)
                            fra = True
                            g.DrawLine(pen1b, xx + tt + 15 + 15 * (f + 1), 25 + yy - 9, xx + tt + 15 + 15 * (f + 1) + 10, 25 + yy - 9)
                        ElseIf st2.Substring(f, 1) = "á" Then
                            g.DrawString("√", fonttype1, Brushes.Black, xx + tt + 5 + 15 * f, 23 + yy - 8)
                            fra = True
                            g.DrawLine(pen1b, xx + tt + 15 + 15 * (f + 1), 25 + yy - 9, xx + tt + 15 + 15 * (f + 1) + 25, 25 + yy - 9)
                        Else
                            If fra = False Then
                                g.DrawString(st2.Substring(f, 1), fonttype1, Brushes.Black, xx + tt + 5 + 15 * f, 23 + yy - 12)
                            Else
                                g.DrawString(st2.Substring(f, 1), fonttype1, Brushes.Black, xx + tt + 5 + 15 * f, 23 + yy - 8)
                            End If
                        End If
                    Next
                    ' Bar length follows the denominator at 13 px per character plus 5.
                    hh9 = st2.ToString().Length * 13 + 5
                    g.DrawLine(pen1b, xx + tt + 5, 25 + yy - 12, xx + tt + hh9 + 13, 25 + yy - 12)
                    tt += hh9 + 7 + 5
                    ss += st2.ToString().Length + 1
                Else

                    ' Numerator not shorter: the denominator is shifted right by hhz1, plus hh6 =
                    ' 2 after a root. The bar is sized by the numerator at 14 px per character,
                    ' plus hh2. For example, #1/2# gives hhz1 0 and a bar from +5 to +26; tt
                    ' advances 26 after the initial 2, and ss grows by 2.
                    hhz1 = (st1.ToString().Length - st2.ToString().Length) * 7
                    hh = xx + tt + 5
                    hh2 = 0
                    hh3 = 0
                    hh7 = 0
                    hh6 = 0
                    hh8 = 0
                    For f As Integer = 0 To st1.Length - 1
                        ' hh3 marks where the overline starts, 20 px past the √. hh2 widens the
                        ' bar by 6 px and hh6 shifts the denominator 2 px.
                        If st1.Substring(f, 1) = "√" Then
                            g.DrawString("√", fonttype1, Brushes.Black, hh, yy - 12)
                            hh3 = hh + 15 + 5
                            hh = hh + 15 + 2
                            hh2 = 6
                            hh6 = 2
                        Else
                            If st1.Substring(f, 1) = "Æ" Then
                                g.DrawString("+", fonttype1, Brushes.Black, hh, yy - 14)
                                g.DrawString("-", fonttype1, Brushes.Black, hh, yy - 4)
                                hh = hh + 14
                            ElseIf st1.Substring(f, 1) = "^" Then
                                g.DrawString("2", fonttype2, Brushes.Black, hh + 4, yy - 12)
                                hh = hh + 10
                            Else
                                If st1.Substring(f, 1) >= "a" And st1.Substring(f, 1) <= "z" Then
                                    g.DrawString(st1.Substring(f, 1), fonttype3, Brushes.Black, hh, yy - 12 - 5 + 2)
                                Else
                                    g.DrawString(st1.Substring(f, 1), fonttype1, Brushes.Black, hh, yy - 12)
                                End If
                                hh = hh + 14
                            End If
                            If hh2 = 6 Then
                                If st1.Substring(f, 1) = "+" Or st1.Substring(f, 1) = "-" Then
                                    hh8 = hh + 5 - 14
                                End If
                            End If
                        End If
                    Next
                    ' The root's overline runs from hh3 to 5 px past the last numerator character.
                    ' If a + or − after the √ set an earlier hh8, it stops there instead.
                    If hh2 = 6 Then
                        hh7 = hh + 5
                        If hh7 > hh8 And hh8 > 0 Then
                            g.DrawLine(pen1b, hh3, yy - 11, hh8, yy - 11)
                        Else
                            g.DrawLine(pen1b, hh3, yy - 11, hh7, yy - 11)
                        End If
                    End If

                    For f As Integer = 0 To st2.Length - 1
                        If st2.Substring(f, 1) >= "a" And st2.Substring(f, 1) <= "z" Then
                            g.DrawString(st2.Substring(f, 1), fonttype3, Brushes.Black, xx + tt + 5 + hhz1 + hh6 + 15 * f, 23 + yy - 12 - 5 + 2)
                        ElseIf st2.Substring(f, 1) = "^" Then
                            g.DrawString("2", fonttype2, Brushes.Black, xx + tt + 5 + hhz1 + hh6 + 15 * f, 23 + yy - 12 + 2)
                        ElseIf st2.Substring(f, 1) = "ß" Then
                            g.DrawString("√", fonttype1, Brushes.Black, xx + tt + 5 + hhz1 + hh6 + 15 * f, 23 + yy - 8)
                            fra = True

                            g.DrawLine(pen1b, xx + tt + 15 + hhz1 + hh6 + 15 * (f + 1), 25 + yy - 9, xx + tt + 15 + hhz1 + hh6 + 15 * (f + 1) + 10, 25 + yy - 9)
                        ElseIf st2.Substring(f, 1) = "á" Then
                            g.DrawString("√", fonttype1, Brushes.Black, xx + tt + 5 + hhz1 + hh6 + 15 * f, 23 + yy - 8)
                            fra = True

                            g.DrawLine(pen1b, xx + tt + 15 + hhz1 + hh6 + 15 * (f + 1), 25 + yy - 9, xx + tt + 15 + hhz1 + hh6 + 15 * (f + 1) + 25, 25 + yy - 9)

                        Else
                            If fra = False Then
                                g.DrawString(st2.Substring(f, 1), fonttype1, Brushes.Black, xx + tt + 5 + hhz1 + hh6 + 15 * f, 23 + yy - 12)
                            Else
                                g.DrawString(st2.Substring(f, 1), fonttype1, Brushes.Black, xx + tt + 5 + hhz1 + hh6 + 15 * f, 23 + yy - 8)
                            End If
                        End If
                    Next
                    hh9 = st1.ToString().Length * 14 + 5
                    g.DrawLine(pen1b, xx + tt + 5, 25 + yy - 12, xx + tt + hh9 + 7 + hh2, 25 + yy - 12)
                    tt += hh9 + 7 + 5 + hh2 - 5
                    ss += st1.ToString().Length + 1
                End If

            Else
                ' Other characters: one-byte ones (by LenB) take 14 px and 1 unit, two-byte ones
                ' take 28 px and 2 units, and a two-byte ° is given 12 px but still counts 2
                ' units.
                g.DrawString(Microsoft.VisualBasic.Left(st, 1), fonttype1, Brushes.Black, xx + tt, yy)
                If Microsoft.VisualBasic.Left(st, 1).Length = LenB(Microsoft.VisualBasic.Left(st, 1)) Then
                    tt += 14
                    ss += 1
                Else
                    If Microsoft.VisualBasic.Left(st, 1) = "°" Then
                        tt += 12
                    Else
                        tt += 28
                    End If
                    ss += 2
                End If
            End If
            ' Wraps when ss reaches 2×su units or tt passes 27 px per full-width slot; with su 20,
            ' that is 40 units or beyond 540 px. If the next character is 。, ，, , or ｡, it is
            ' drawn at the end of this line and removed first, so no line starts with it. The
            ' appended space keeps the pass count balanced.
            If ss >= su * 2 Or tt > 27 * su Then
                If Mid(st, 2, 1) = "。" Or Mid(st, 2, 1) = "，" Or Mid(st, 2, 1) = "," Or Mid(st, 2, 1) = "｡" Then
                    g.DrawString(Mid(st, 2, 1), fonttype1, Brushes.Black, xx + tt, yy)
                    st = st + " "
                    st = st.Remove(0, 1)
                End If
                hh4 = tt
                ss = 0
                ' The next line starts 40 px lower, back at xx.
                yy += uu
                tt = 0
            End If
            st = st.Remove(0, 1)
        Next
        ' The scratch bitmap and its Graphics are released once after the loop. The page graphics
        ' g stay open for later calls.
        g5.Dispose()
        img5.Dispose()
    End Sub

    ''' <summary>
    ''' Same typesetting as gyou2, drawn onto img3 instead of the page. There are no Þ/Ý toggles.
    ''' The letter test here checks the single leading character for a to z. Fraction denominators
    ''' handle letters only and draw every other character plainly, with no ^, ß or á handling.
    ''' </summary>
    Sub gyou23(xx As Integer, yy As Integer, st As String, su As Integer)
        Dim tt As Integer
        Dim ss As Integer
        Dim hh As Integer
        Dim uu As Integer
        Dim fcou As Integer
        Dim img5 As New Bitmap(50, 100)
        Dim g5 As Graphics = Graphics.FromImage(img5)
        Dim st1 As String
        Dim st2 As String
        Dim sp As String
        Dim hh2 As Integer
        Dim hh3 As Integer
        Dim hh4 As Integer
        Dim hh6 As Integer
        Dim hh7 As Integer
        Dim hh8 As Integer
        Dim hh9 As Integer
        Dim hhz1 As Integer
        uu = 40
        yy += 12
        tt = 0
        ss = 0
        ' Same contract as gyou2: the pass count is fixed from the starting length, and padding
        ' spaces replace text cut in bulk by paired markers.
        For i1 As Integer = 1 To st.Length
            If Microsoft.VisualBasic.Left(st, 1) >= "a" And Microsoft.VisualBasic.Left(st, 1) <= "z" Then
                g3.DrawString(Microsoft.VisualBasic.Left(st, 1), fonttype3, Brushes.Black, xx + tt, yy - 6 + 2)
                If Microsoft.VisualBasic.Left(st, 1) = "m" Or Microsoft.VisualBasic.Left(st, 1) = "w" Then
                    tt += 22
                Else
                    tt += 15
                End If
                ss += 1
            ElseIf Microsoft.VisualBasic.Left(st, 1) = "~" Then
                g3.DrawString("3", fonttype2, Brushes.Black, xx + tt + 3, yy)
                tt += 12
                ss += 1
            ElseIf Microsoft.VisualBasic.Left(st, 1) = "¡" Then
                g3.DrawString("4", fonttype2, Brushes.Black, xx + tt + 3, yy)
                tt += 12
                ss += 1
            ElseIf Microsoft.VisualBasic.Left(st, 1) = "Í" Then
                g5.FillRectangle(Brushes.White, 0, 0, 50, 100)
                g5.DrawString("(", fonttype1, Brushes.Black, -7, 0)
                g3.DrawImage(img5, xx + tt + 5, yy - 12, 50, 200)
                tt += 11
                ss += 1
            ElseIf Microsoft.VisualBasic.Left(st, 1) = "Ì" Then
                g5.FillRectangle(Brushes.White, 0, 0, 50, 100)
                g5.DrawString(")", fonttype1, Brushes.Black, -4, 0)
                g3.DrawImage(img5, xx + tt + 3, yy - 12, 50, 200)
                tt += 14 - 5 + 3
                ss += 1
            ElseIf Microsoft.VisualBasic.Left(st, 1) = "Ú" Then
                g5.FillRectangle(Brushes.White, 0, 0, 50, 100)
                g5.DrawString("{", fonttype1, Brushes.Black, -7, 0)
                g3.DrawImage(img5, xx + tt + 5, yy - 12, 50, 200)
                tt += 11
                ss += 1
            ElseIf Microsoft.VisualBasic.Left(st, 1) = "Ù" Then
                g5.FillRectangle(Brushes.White, 0, 0, 50, 100)
                g5.DrawString("}", fonttype1, Brushes.Black, -4, 0)
                g3.DrawImage(img5, xx + tt + 3, yy - 12, 50, 200)
                tt += 14 - 5 + 3
                ss += 1
            ElseIf Microsoft.VisualBasic.Left(st, 1) = "&" Then
                st = st.Remove(0, 1) + "   "
                fcou = st.IndexOf("&")
                st1 = Microsoft.VisualBasic.Left(st, fcou)
                sp = ""
                For fc As Integer = 1 To st1.Length + 2
                    sp = sp + " "
                Next
                st = st.Remove(0, fcou) + sp
                g3.DrawString("√", fonttype1, Brushes.Black, xx + tt + 3, yy)
                g3.DrawString(st1, fonttype1, Brushes.Black, xx + tt + 3 + 19, yy)
                tt += st1.Length * 16 + 24
                ss += st1.Length + 1
                g3.DrawLine(pen1b, xx + tt - st1.Length * 16, yy + 1, xx + tt, yy + 1)
            ElseIf Microsoft.VisualBasic.Left(st, 1) = "@" Then
                st = st.Remove(0, 1) + "   "
                fcou = st.IndexOf("@")
                st1 = Microsoft.VisualBasic.Left(st, fcou)
                sp = ""
                For fc As Integer = 1 To st1.Length + 2
                    sp = sp + " "
                Next
                st = st.Remove(0, fcou) + sp
                g3.DrawString(st1, fonttype1, Brushes.Black, xx + tt + 3, yy)
                tt += st1.Length * 16
                ss += st1.Length
            ElseIf Microsoft.VisualBasic.Left(st, 1) = "¢" Then
                st = st.Remove(0, 1) + "   "
                fcou = st.IndexOf("¢")
                st1 = Microsoft.VisualBasic.Left(st, fcou)
                sp = ""
                For fc As Integer = 1 To st1.Length + 2
                    sp = sp + " "
                Next
                st = st.Remove(0, fcou) + sp
                g3.DrawString(st1, fonttype1, Brushes.Black, xx + tt + 3, yy)
                tt += st1.Length * 16
                ss += st1.Length
                g3.DrawArc(pen1b, xx + tt - st1.Length * 8 - 8, yy - 2, 24, 10, 185, 170)
            ElseIf Microsoft.VisualBasic.Left(st, 1) = "Æ" Then
                g3.DrawString("+", fonttype1, Brushes.Black, xx + tt + 3, yy - 2)
                g3.DrawString("-", fonttype1, Brushes.Black, xx + tt + 3, yy + 8)
                tt += 17
                ss += 1
            ElseIf Microsoft.VisualBasic.Left(st, 1) = "^" Then
                g3.DrawString("2", fonttype2, Brushes.Black, xx + tt + 3, yy)
                tt += 12
                ss += 1
            ElseIf Microsoft.VisualBasic.Left(st, 1) = "Ò" Then
                g3.DrawString("2", fonttype2, Brushes.Black, xx + tt + 3, yy - 12)
                tt += 12
                ss += 1
            ElseIf Microsoft.VisualBasic.Left(st, 1) = "Ó" Then
                g3.DrawString("3", fonttype2, Brushes.Black, xx + tt + 3, yy - 12)
                tt += 12
                ss += 1
            ElseIf Microsoft.VisualBasic.Left(st, 1) = "#" Then
                st = st.Remove(0, 1) + "  "
                fcou = st.IndexOf("/")
                st1 = Microsoft.VisualBasic.Left(st, fcou)
                st = st.Remove(0, fcou + 1) + "                   　  "
                fcou = st.IndexOf("#")
                st2 = Microsoft.VisualBasic.Left(st, fcou)
                st = st.Remove(0, fcou) + "                    　 "
                tt += 2
                If st1 = "0" Then
                    g3.DrawString("0", fonttype1, Brushes.Black, xx + tt, yy)
                    tt += 15
                    ss += 1
                ElseIf st2 = "1" Then
                    g3.DrawString(st1, fonttype1, Brushes.Black, xx + tt, yy)
                    tt += st1.Length * 15
                    ss += st1.ToString().Length
                ElseIf st1.ToString().Length < st2.ToString().Length Then
                    hhz1 = (st2.ToString().Length - st1.ToString().Length) * 7
                    hh = xx + tt + 5
                    hh2 = 0
                    hh3 = 0
                    hh7 = 0
                    hh6 = 0
                    hh8 = 0
                    For f As Integer = 0 To st1.Length - 1
                        If st1.Substring(f, 1) = "√" Then
                            g3.DrawString("√", fonttype1, Brushes.Black, hh + hhz1, yy - 12)
                            hh3 = hh + 15 + 5
                            hh = hh + 15 + 2
                            hh2 = 6
                            hh6 = 2
                        Else
                            If st1.Substring(f, 1) = "Æ" Then
                                g3.DrawString("+", fonttype1, Brushes.Black, hh + hhz1, yy - 14)
                                g3.DrawString("-", fonttype1, Brushes.Black, hh + hhz1, yy - 4)
                                hh = hh + 14
                            ElseIf st1.Substring(f, 1) = "^" Then
                                g3.DrawString("2", fonttype2, Brushes.Black, hh + hhz1 + 4, yy - 12)
                                hh = hh + 10
                            Else
                                If st1.Substring(f, 1) >= "a" And st1.Substring(f, 1) <= "z" Then
                                    g3.DrawString(st1.Substring(f, 1), fonttype3, Brushes.Black, hh + hhz1, yy - 12 - 5 + 2)
                                Else
                                    g3.DrawString(st1.Substring(f, 1), fonttype1, Brushes.Black, hh + hhz1, yy - 12)
                                End If
                                hh = hh + 14
                            End If
                            If hh2 = 6 Then
                                If st1.Substring(f, 1) = "+" Or st1.Substring(f, 1) = "-" Then
                                    hh8 = hh + 5 - 14
                                End If
                            End If
                        End If
                    Next
                    If st1.IndexOf("√") >= 0 Then
                        ' The overline starts 3 px before hh3, which is 20 px past the √. It ends
                        ' at hh8 when a sign set it; otherwise it runs 15 px per character from
                        ' the √, less 7.
                        g3.DrawLine(pen1b, hh3 - 3 + hhz1, yy - 11, If(hh8 > 0, hh8 + hhz1, hh3 - 3 + hhz1 + 15 * (st1.Length - st1.IndexOf("√")) - 7), yy - 11)
                    End If
                    For f As Integer = 0 To st2.Length - 1
                        If st2.Substring(f, 1) >= "a" And st2.Substring(f, 1) <= "z" Then
                            g3.DrawString(st2.Substring(f, 1), fonttype3, Brushes.Black, xx + tt + 5 + 15 * f, 23 + yy - 12 - 5 + 2)
                        Else
                            g3.DrawString(st2.Substring(f, 1), fonttype1, Brushes.Black, xx + tt + 5 + 15 * f, 23 + yy - 12)
                        End If
                    Next
                    hh9 = st2.ToString().Length * 13 + 5
                    g3.DrawLine(pen1b, xx + tt + 5, 25 + yy - 12, xx + tt + hh9 + 13, 25 + yy - 12)
                    tt += hh9 + 7 + 5
                    ss += st2.ToString().Length + 1
                Else
                    hhz1 = (st1.ToString().Length - st2.ToString().Length) * 7
                    hh = xx + tt + 5
                    hh2 = 0
                    hh3 = 0
                    hh7 = 0
                    hh6 = 0
                    hh8 = 0
                    For f As Integer = 0 To st1.Length - 1
                        If st1.Substring(f, 1) = "√" Then
                            g3.DrawString("√", fonttype1, Brushes.Black, hh, yy - 12)
                            hh3 = hh + 15 + 5
                            hh = hh + 15 + 2
                            hh2 = 6
                            hh6 = 2
                        Else
                            If st1.Substring(f, 1) = "Æ" Then
                                g3.DrawString("+", fonttype1, Brushes.Black, hh, yy - 14)
                                g3.DrawString("-", fonttype1, Brushes.Black, hh, yy - 4)
                                hh = hh + 14
                            ElseIf st1.Substring(f, 1) = "^" Then
                                g3.DrawString("2", fonttype2, Brushes.Black, hh + 4, yy - 12)
                                hh = hh + 10
                            Else
                                If st1.Substring(f, 1) >= "a" And st1.Substring(f, 1) <= "z" Then
                                    g3.DrawString(st1.Substring(f, 1), fonttype3, Brushes.Black, hh, yy - 12 - 5 + 2)
                                Else
                                    g3.DrawString(st1.Substring(f, 1), fonttype1, Brushes.Black, hh, yy - 12)
                                End If
                                hh = hh + 14
                            End If
                            If hh2 = 6 Then
                                If st1.Substring(f, 1) = "+" Or st1.Substring(f, 1) = "-" Then
                                    hh8 = hh + 5 - 14
                                End If
                            End If
                        End If
                    Next
                    If hh2 = 6 Then
                        hh7 = hh + 5
                        If hh7 > hh8 And hh8 > 0 Then
                            g3.DrawLine(pen1b, hh3, yy - 11, hh8, yy - 11)
                        Else
                            g3.DrawLine(pen1b, hh3, yy - 11, hh7, yy - 11)
                        End If
                    End If
                    For f As Integer = 0 To st2.Length - 1
                        If st2.Substring(f, 1) >= "a" And st2.Substring(f, 1) <= "z" Then
                            g3.DrawString(st2.Substring(f, 1), fonttype3, Brushes.Black, xx + tt + 5 + hhz1 + hh6 + 15 * f, 23 + yy - 12 - 5 + 2)
                        Else
                            g3.DrawString(st2.Substring(f, 1), fonttype1, Brushes.Black, xx + tt + 5 + hhz1 + hh6 + 15 * f, 23 + yy - 12)
                        End If
                    Next
                    hh9 = st1.ToString().Length * 14 + 5
                    g3.DrawLine(pen1b, xx + tt + 5, 25 + yy - 12, xx + tt + hh9 + 7 + hh2, 25 + yy - 12)
                    tt += hh9 + 7 + 5 + hh2 - 5
                    ss += st1.ToString().Length + 1
                End If

            Else
                g3.DrawString(Microsoft.VisualBasic.Left(st, 1), fonttype1, Brushes.Black, xx + tt, yy)
                If Microsoft.VisualBasic.Left(st, 1).Length = LenB(Microsoft.VisualBasic.Left(st, 1)) Then
                    tt += 14
                    ss += 1
                Else
                    If Microsoft.VisualBasic.Left(st, 1) = "°" Then
                        tt += 12
                    Else
                        tt += 28
                    End If
                    ss += 2
                End If
            End If
            ' Same wrap rule as gyou2: 2×su units or 27×su pixels, with trailing 。，, or ｡ pulled
            ' onto the current line.
            If ss >= su * 2 Or tt > 27 * su Then
                If Mid(st, 2, 1) = "。" Or Mid(st, 2, 1) = "，" Or Mid(st, 2, 1) = "," Or Mid(st, 2, 1) = "｡" Then
                    g3.DrawString(Mid(st, 2, 1), fonttype1, Brushes.Black, xx + tt, yy)
                    st = st + " "
                    st = st.Remove(0, 1)
                End If
                hh4 = tt
                ss = 0
                yy += uu
                tt = 0
            End If
            st = st.Remove(0, 1)
        Next
        g5.Dispose()
        img5.Dispose()
    End Sub

    ''' <summary>
    ''' Asks Yes/No before copying. On Yes, the image is placed on the clipboard with copy True, so
    ''' it stays there after the program exits. The confirmation message appears on Yes whether or
    ''' not an image exists.
    ''' </summary>
    Private Sub PictureBox1_MouseClick(sender As Object, e As MouseEventArgs) Handles PictureBox1.MouseClick
        Dim bikou1 As DialogResult =
        MessageBox.Show("クリックボードにコピーしますか？", "", MessageBoxButtons.YesNo,
        MessageBoxIcon.Information)
        If bikou1 = Windows.Forms.DialogResult.Yes Then
            With PictureBox1
                If Not .Image Is Nothing Then
                    Clipboard.SetDataObject(.Image, True)
                End If
            End With
            MessageBox.Show("クリックボードにコピーしました。")
        End If
    End Sub

    ''' <summary>
    ''' White-fills the figure bitmap and draws x1 vertical and x2 horizontal lines, spaced 70 and
    ''' 50 px, from (100, 200). It labels 出発 at the bottom-left and 終点 at the top-right. For
    ''' example, 3 and 2 give horizontals at y 200 and 250, spanning x 100 to 240.
    ''' </summary>
    Sub Zukei1(x1 As Integer, x2 As Integer)
        pg.FillRectangle(Brushes.White, 0, 0, 600, 600)
        For i As Integer = 0 To x2 - 1
            pg.DrawLine(pen2b, 100, 200 + 50 * i, 100 + 70 * (x1 - 1), 200 + 50 * i)
        Next
        For i As Integer = 0 To x1 - 1
            pg.DrawLine(pen2b, 100 + 70 * i, 200, 100 + 70 * i, 200 + 50 * (x2 - 1))
        Next
        pg.DrawString("出発", fnt, Brushes.Black, 40, 200 + 50 * (x2 - 1))
        pg.DrawString("終点", fnt, Brushes.Black, 100 + 70 * (x1 - 1), 180)
    End Sub

    ''' <summary>
    ''' Draws a staircase of x1 steps descending leftward from a landing at x 500–540, y 200. Each
    ''' step drops 20 px, then runs 40 px left. A final segment extends the floor 10 px past the
    ''' last tread, and 床 is written at its left end. For example, 2 gives risers at x 500 and 460
    ''' and a floor at y 240 reaching x 410.
    ''' </summary>
    Sub Zukei2(x1 As Integer)
        pg.FillRectangle(Brushes.White, 0, 0, 600, 600)
        pg.DrawLine(pen2b, 500, 200, 540, 200)
        For i As Integer = 0 To x1 - 1
            pg.DrawLine(pen2b, 500 - 40 * i, 200 + i * 20, 500 - 40 * i, 220 + i * 20)
            pg.DrawLine(pen2b, 500 - 40 * i, 220 + i * 20, 500 - 40 * (i + 1), 220 + i * 20)
        Next
        pg.DrawLine(pen2b, 500 - 40 * (x1 - 1) - 50, 220 + (x1 - 1) * 20, 500 - 40 * (x1), 220 + (x1 - 1) * 20)
        pg.DrawString("床", fnt, Brushes.Black, 500 - 40 * (x1 - 1) - 50, 220 + (x1 - 1) * 20)
    End Sub


    ''' <summary>
    ''' Copies Form41's data before layout, because the drawing below reads these local arrays.
    ''' Index 0 of each array is left unset.
    ''' </summary>
    Private Sub Form42_Load(sender As Object, e As EventArgs) Handles MyBase.Load

        ' Bold fonts when Form41.RadioButton1 is checked, regular ones otherwise. They must be
        ' assigned before any gyou2 call below.
        If Form41.RadioButton1.Checked = True Then
            fonttype1 = fntb
            fonttype2 = fnttb
            fonttype3 = fntccb
        Else
            fonttype1 = fnt
            fonttype2 = fntt
            fonttype3 = fntcc
        End If

        For i As Integer = 1 To 100
            moniti(i) = Form41.moniti(i)
            monkotas(i) = Form41.monkotas(i)
            za(i) = Form41.za(i)
        Next
        For i As Integer = 1 To 100
            mondai(i) = Form41.mondai(i)
        Next
        monnum = Form41.monnum
        ' img is cleared once here, and every branch then draws over white.
        g.FillRectangle(Brushes.White, 0, 0, img.Width, img.Height)

        ' Only types 1 to 8 draw problems. Any other monnum leaves a blank page with just the
        ' column divider.
        Select Case monnum
            ' Six problems in a 2×3 grid: bands at offsets 0, 645 and 1290, the left column at x 0
            ' for problems 1–3 and the right at x 653 for 4–6. Problem k uses mondai(k) as its
            ' lead, wrapped at 20. Its sub-items (1) to (3) come from mondai(10+k), mondai(20+k)
            ' and mondai(30+k), indented to x 50 and wrapped at 18.
            Case 1 To 6
                Dim rr As Integer
                For i As Integer = 1 To 3
                    Select Case i
                        Case = 1
                            rr = 0
                        Case = 2
                            rr = 645
                        Case = 3
                            rr = 1290
                    End Select
                    ' StrConv with vbWide makes the problem number full-width. The +13 lines the
                    ' label up with gyou2's +12 first line.
                    g.DrawString(StrConv(i.ToString, vbWide) + ".", fnt, Brushes.Black, 0, moniti(1) + 13 + rr)
                    g.DrawString(("(1)"), fnt, Brushes.Black, 20, moniti(2) + 13 + rr)
                    g.DrawString(("(2)"), fnt, Brushes.Black, 20, moniti(3) + 13 + rr)
                    g.DrawString(("(3)"), fnt, Brushes.Black, 20, moniti(4) + 13 + rr)
                    ' For i = 2, rr is 645, so problem 2's lead starts at moniti(1)+645+12.
                    gyou2(20, moniti(1) + rr, mondai(i), 20)
                    gyou2(50, moniti(2) + rr, mondai(10 + i), 18)
                    gyou2(50, moniti(3) + rr, mondai(20 + i), 18)
                    gyou2(50, moniti(4) + rr, mondai(30 + i), 18)
                    Dim rr1 As Integer = 653
                    ' rr1 = 653 moves to the right column, where problems are numbered i + 3.
                    g.DrawString(StrConv((i + 3).ToString, vbWide) + ".", fnt, Brushes.Black, 0 + rr1, moniti(1) + 13 + rr)
                    g.DrawString(("(1)"), fnt, Brushes.Black, 20 + rr1, moniti(2) + 13 + rr)
                    g.DrawString(("(2)"), fnt, Brushes.Black, 20 + rr1, moniti(3) + 13 + rr)
                    g.DrawString(("(3)"), fnt, Brushes.Black, 20 + rr1, moniti(4) + 13 + rr)
                    gyou2(20 + rr1, moniti(1) + rr, mondai(3 + i), 20)
                    gyou2(50 + rr1, moniti(2) + rr, mondai(13 + i), 18)
                    gyou2(50 + rr1, moniti(3) + rr, mondai(23 + i), 18)
                    gyou2(50 + rr1, moniti(4) + rr, mondai(33 + i), 18)
                Next

            ' Each problem's staircase is drawn into pic and copied to its band's top-left corner,
            ' then the text is drawn over it. Drawing text first would let the white 600×600 block
            ' erase it. pic is reused, so each DrawImage must run before the next Zukei2 call
            ' repaints it.
            Case = 7
                Dim rr As Integer
                For i As Integer = 1 To 3
                    Select Case i
                        Case = 1
                            rr = 0
                        Case = 2
                            rr = 645
                        Case = 3
                            rr = 1290
                    End Select
                    ' Step counts come from Form41.monkotas(11) to (16); text that is not a number
                    ' makes Integer.Parse throw FormatException.
                    Zukei2(Integer.Parse(Form41.monkotas(10 + i)))
                    g.DrawImage(pic, 0, rr)
                    g.DrawString(StrConv(i.ToString, vbWide) + ".", fnt, Brushes.Black, 0, moniti(1) + 13 + rr)
                    gyou2(20, moniti(1) + rr, mondai(i), 20)
                    ' The right column's step counts come from Form41.monkotas(14) to (16).
                    Zukei2(Integer.Parse(Form41.monkotas(13 + i)))
                    Dim rr1 As Integer = 653
                    g.DrawImage(pic, rr1, rr)
                    g.DrawString(StrConv((i + 3).ToString, vbWide) + ".", fnt, Brushes.Black, 0 + rr1, moniti(1) + 13 + rr)
                    gyou2(20 + rr1, moniti(1) + rr, mondai(3 + i), 20)
                Next

            ' Lead text only: the problem number and one wrapped paragraph each, with no
            ' sub-items.
            Case = 8
                Dim rr As Integer
                For i As Integer = 1 To 3
                    Select Case i
                        Case = 1
                            rr = 0
                        Case = 2
                            rr = 645
                        Case = 3
                            rr = 1290
                    End Select
                    g.DrawString(StrConv(i.ToString, vbWide) + ".", fnt, Brushes.Black, 0, moniti(1) + 13 + rr)
                    gyou2(20, moniti(1) + rr, mondai(i), 20)
                    Dim rr1 As Integer = 653
                    g.DrawString(StrConv((i + 3).ToString, vbWide) + ".", fnt, Brushes.Black, 0 + rr1, moniti(1) + 13 + rr)
                    gyou2(20 + rr1, moniti(1) + rr, mondai(3 + i), 20)
                Next


        End Select
        ' Vertical rule between the columns at x 650, just left of the right column's 653 origin.
        g.DrawLine(pen1b, 650, 50, 650, 1910)
        ' The picture box holds img itself. Printing and the clipboard copy both take the page
        ' from here.
        PictureBox1.Image = img

    End Sub
End Class
