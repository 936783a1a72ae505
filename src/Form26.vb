' Builds a printable answer page. On load it picks fonts from a choice on Form21 and copies
' problem data from Form25's arrays, then lays out up to six problem slots on the 1300 by 1935
' bitmap img, which PictureBox1 shows. Each slot's text goes through gyou2, which reads a
' marked-up string one character per pass, turns markers into exponents, stretched brackets,
' roots, vectors and stacked fractions, and wraps lines by width. For layout code 4 it first
' pastes a grid that Zukei1 draws into the scratch bitmap pic. Clicking the picture offers to copy
' it to the clipboard, and Button1 prints it through pd_PrintPage, scaled to the page margins.
' gyou23 and kakko draw the same kind of content onto img3, and gkakko stretches a brace onto img.
Imports System.Drawing.Printing  '必要

Public Class Form26
    Inherits System.Windows.Forms.Form

    Dim memoryImage As Bitmap
    '
    '定義
    '
    Public canvas As New Bitmap(1300, 1935) '解答（教科書）
    Public gc As Graphics = Graphics. _
        FromImage(canvas)
    ''' <summary>
    ''' The answer page. Load clears it, then Load, gyou2 and gkakko draw into it through g, and
    ''' PictureBox1 shows this same bitmap, so printing and clipboard copies take it.
    ''' </summary>
    Dim img As New Bitmap(1300, 1935) '解答
    Dim g As Graphics = Graphics. _
        FromImage(img)
    Dim img2 As New Bitmap(600, 600) '解説
    Dim g2 As Graphics = Graphics. _
        FromImage(img2)
    ''' <summary>
    ''' Target of gyou23 and kakko, which both draw through g3 rather than g.
    ''' </summary>
    Dim img3 As New Bitmap(300, 600) 'Åのやつ
    Dim g3 As Graphics = Graphics. _
        FromImage(img3)
    Dim img4 As New Bitmap(600, 600) 'Åのやつ
    Dim g4 As Graphics = Graphics. _
        FromImage(img4)
    ''' <summary>
    ''' Scratch image for Zukei1. Zukei1 wipes it to white on every call, so Load can paste it onto
    ''' the page and reuse it for another slot.
    ''' </summary>
    Dim pic As New Bitmap(600, 600)
    Dim pg As Graphics = Graphics. _
        FromImage(pic)
    '
    '定義フォント
    '
    Dim fntcm As Font = New Font("Times New Roman", 23)
    ''' <summary>
    ''' Load copies three of these fonts into fonttype1, fonttype2 and fonttype3. fntc is the brace
    ''' font of kakko and gkakko, and fnt draws the problem numbers, the sub-part labels and the
    ''' grid labels.
    ''' </summary>
    Dim fnts As Font = New Font("ＭＳ Ｐ明朝", 16)
    Dim fnt As Font = New Font("ＭＳ 明朝", 20)
    Dim fntb As Font = New Font("ＭＳ 明朝", 20, System.Drawing.FontStyle.Bold)
    Dim fntn As Font = New Font("ＭＳ 明朝", 20, System.Drawing.FontStyle.Italic)
    Dim fnti As Font = New Font("ＭＳ 明朝", 20, System.Drawing.FontStyle.Italic)
    Dim fntc As Font = New Font("Times New Roman", 26)
    Dim fntcc As Font = New Font("Times New Roman", 22, System.Drawing.FontStyle.Italic)
    Dim fntccb As Font = New Font("Times New Roman", 22, System.Drawing.FontStyle.Bold Or System.Drawing.FontStyle.Italic)
    Dim fntg As Font = New Font("ＭＳ 明朝", 16)
    Dim fntgi As Font = New Font("ＭＳ 明朝", 16, System.Drawing.FontStyle.Italic)
    Dim fntge As Font = New Font("Times New Roman", 16, System.Drawing.FontStyle.Italic)
    Dim fnt1 As Font = New Font("ＭＳ Ｐゴシック", 20)
    Dim fntt As Font = New Font("ＭＳ Ｐゴシック", 12)
    Dim fnttb As Font = New Font("ＭＳ Ｐゴシック", 12, System.Drawing.FontStyle.Bold)
    Dim fnte As Font = New Font("Times New Roman", 32, System.Drawing.FontStyle.Italic)
    '
    '定義ペン
    '
    Dim pen1b As Pen = New Pen(Color.Black, 1)
    ''' <summary>
    ''' pen1b, declared just above, draws every fraction bar, root overline and vector arc in gyou2
    ''' and gyou23. pen2b draws the grid lines in Zukei1.
    ''' </summary>
    Dim pen2b As Pen = New Pen(Color.Black, 2)
    Dim pen3b As Pen = New Pen(Color.Black, 3)
    Dim pen4b As Pen = New Pen(Color.Black, 4)
    Dim hpen As Pen = New Pen(Color.Black, 1)
    Dim npen As Pen = New Pen(Color.Black, 1)
    Dim pen1r As Pen = New Pen(Color.Red, 1)
    Dim rnd As Random = New Random
    '
    Public moniti(100) As Integer
    ''' <summary>
    ''' Load fills moniti, monkotas, za and mondai from Form25's arrays of the same names at indexes
    ''' 1 to 100. For problem i, entries i, 10+i, 20+i and 30+i hold the main text and its sub-parts
    ''' (1) to (3), and moniti holds each one's vertical offset within its slot.
    ''' </summary>
    Public monkotas(100) As String
    Public mondai(120) As String
    Public monnum As Integer
    ''' <summary>
    ''' Set once in Load: fonttype1 for ordinary characters, brackets and fraction parts, fonttype2
    ''' for the small exponent digits, and fonttype3 for italic Latin letters. gyou2 and gyou23 draw
    ''' with them, so neither may run before Load has set them.
    ''' </summary>
    Dim fonttype1 As Font
    Dim fonttype2 As Font
    Dim fonttype3 As Font
    ''' <summary>
    ''' Layout code per problem slot, held as text and matched against numbers in Load's Select
    ''' Case.
    ''' </summary>
    Public za(100) As String
    '
    '印刷ボタン
    '
    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        Dim pd As New PrintDocument()

        ' PrintPageイベントハンドラ
        AddHandler pd.PrintPage, AddressOf _
            pd_PrintPage

        ' PrintDialogオブジェクトを生成する
        Dim prev_dialog As New PrintDialog()

        ' PrintDocumentを指定する
        prev_dialog.Document = pd

        ' PageSetupDialogオブジェクトを生成する
        Dim page_setup As New PageSetupDialog()

        ' PrintDocumentを指定する
        page_setup.Document = pd

        '余白を設定する
        page_setup.PageSettings.Margins.Top = 150
        page_setup.PageSettings.Margins.Bottom = 150
        page_setup.PageSettings.Margins.Right = 150
        page_setup.PageSettings.Margins.Left = 150

        ' ダイアログを表示し、OKの時は印刷する
        If prev_dialog.ShowDialog() = _
            DialogResult.OK Then
            ' The page setup dialog only appears after the print dialog returns OK, so cancelling
            ' either dialog prints nothing.
            If page_setup.ShowDialog() = _
                DialogResult.OK Then
                pd.Print()
            End If
        End If

    End Sub
    ''' <summary>
    ''' Draws PictureBox1's image stretched to the margin rectangle, so each axis is scaled
    ''' separately. For an 850 by 1100 page with 150 margins the box is 550 by 800, so the 1300 by
    ''' 1935 page shrinks by about 0.42 across and 0.41 down.
    ''' </summary>
    Private Sub pd_PrintPage(ByVal sender As Object, ByVal e As System.Drawing.Printing.PrintPageEventArgs)

        ' マージンの範囲を取得
        Dim margin As Rectangle = e.MarginBounds

        ' ページに合わせて印刷する
        e.Graphics.DrawImage(PictureBox1.Image, margin)
        ' Only one page is produced, since the whole image fits onto this page.
        e.HasMorePages = False

    End Sub
    ''' <summary>
    ''' Draws a "{" in fntc on a white 30 by 60 scratch bitmap, then stretches it onto img3 with its
    ''' top-left at (xx-10, yy-13), 30 wide and bai tall. bai therefore sets the brace height: bai
    ''' 120 doubles the glyph. The white background also covers whatever lay under that box, and the
    ''' scratch bitmap is made and disposed on every call.
    ''' </summary>
    Public Sub kakko(ByVal xx As Integer, ByVal yy As Integer, ByVal bai As Integer)
        Dim img As New Bitmap(30, 60)
        Dim g As Graphics = Graphics. _
            FromImage(img)
        g.FillRectangle(Brushes.White, 0, 0, 30, 60)
        g.DrawString("{", fntc, Brushes.Black, 0, 0)
        g3.DrawImage(img, xx - 10, yy - 13, 30, bai)
        g.Dispose()
        img.Dispose()
    End Sub
    ''' <summary>
    ''' Same brace as kakko, but drawn onto the answer page img instead of img3.
    ''' </summary>
    Public Sub gkakko(ByVal xx As Integer, ByVal yy As Integer, ByVal bai As Integer)
        Dim img As New Bitmap(30, 60)
        Dim g As Graphics = Graphics. _
            FromImage(img)
        g.FillRectangle(Brushes.White, 0, 0, 30, 60)
        g.DrawString("{", fntc, Brushes.Black, 0, 0)
        ' The local g hides the form field of the same name, so Me.g is needed to reach the answer
        ' page.
        Me.g.DrawImage(img, xx - 10, yy - 13, 30, bai)
        g.Dispose()
        img.Dispose()
    End Sub
    ''' <summary>
    ''' Counts the bytes the string takes in Shift_JIS. gyou2 and gyou23 compare this with the
    ''' string length to tell half-width characters (1 byte, as for A) from full-width ones (2
    ''' bytes, as for あ).
    ''' </summary>
    Public Shared Function LenB(ByVal stTarget As String) As Integer
        Return System.Text.Encoding.GetEncoding("Shift_JIS").GetByteCount(stTarget)
    End Function
    ''' <summary>
    ''' Returns the last iLength characters, or the whole string when it is shorter: sRight("abcde",
    ''' 2) is "de", and sRight("ab", 5) is "ab".
    ''' </summary>
    Public Shared Function sRight(ByVal stTarget As String, ByVal _
        iLength As Integer) As String
        ' stTargetがiLengthより長ければ
        If iLength <= stTarget.Length Then
            ' 右側からiLength分だけ返す
            Return stTarget.Substring(stTarget.Length - iLength)
        Else
            ' 文字数が少なければ全体を返す
            Return stTarget
        End If
    End Function
    ''' <summary>
    ''' Returns the first iLength characters, or the whole string when it is shorter: sLeft("abcde",
    ''' 2) is "ab", and sLeft("ab", 5) is "ab".
    ''' </summary>
    Public Shared Function sLeft(ByVal stTarget As String, ByVal _
            iLength As Integer) As String
        ' stTargetがiLengthより長ければ
        If iLength <= stTarget.Length Then
            ' 左からiLength文字を返す
            Return stTarget.Substring(0, iLength)
        Else
            ' 文字数が少なければ全体を返す
            Return stTarget
        End If
    End Function
    '
    Public Sub gyou2(ByVal xx As Integer, ByVal yy As Integer, ByVal st As String, ByVal su As Integer)
        ' Lays out the marked-up string st on the answer page through g, starting at (xx, yy).
        ' Each pass takes the first character of st and draws it, or the construct it opens. The
        ' pass then moves the pen right by adding to xx1 in pixels, adds a width count to yy1 (1
        ' for half-width, 2 for full-width), and finally removes that first character. When yy1
        ' reaches 2*su or xx1 passes 27*su, xx1 and yy1 return to 0 and yy drops by ee.
        Dim xx1, yy1, ee, yy2, hh, hh1, hh2, hh3, hh4, hh5, hh6, hh7, hh8 As Integer
        Dim iti, xx2, flag1, flag2, flag3, flag4 As Integer
        Dim s1, s2, st1, st2 As String
        Dim timg As New Bitmap(50, 100)
        Dim tg As Graphics = Graphics. _
            FromImage(timg)
        Dim ss As Boolean = False

        ' ee is the line pitch for wraps. yy is moved 12 down first because fraction numerators
        ' are drawn at yy-12, which puts them at the caller's y and the fraction bar at y+13.
        ee = 40
        yy = 12 + yy
        xx1 = 0
        yy1 = 0
        ' The pass count is fixed at st's starting length. Constructs that eat several characters
        ' in one pass append spaces to st, so the later Remove(0, 1) calls never run out of text.
        ' The extra passes draw those spaces as blanks, which still advance xx1 and yy1.
        For i = 1 To st.Length
            '
            If Microsoft.VisualBasic.Left(st, 1) = "Þ" Then
                ' ss only matters inside fractions. While it is True, plain denominator characters
                ' are drawn 4 pixels lower. Þ sets it and Ý clears it, and neither marker draws
                ' anything or advances the pen.
                ss = True
                '
            ElseIf Microsoft.VisualBasic.Left(st, 1) = "Ý" Then
                ss = False
                '
            ElseIf Microsoft.VisualBasic.Left(st, 1) >= "a" And Microsoft.VisualBasic.Left(st, i) < "{" Then
                ' Lowercase Latin letters use the italic fonttype3, 4 pixels higher than plain
                ' text. m and w are wide and advance 22 pixels; other letters advance 15.
                g.DrawString(Microsoft.VisualBasic.Left(st, 1), fonttype3, Brushes.Black, xx + xx1, yy - 6 + 2)
                If Microsoft.VisualBasic.Left(st, 1) = "m" Or Microsoft.VisualBasic.Left(st, 1) = "w" Then
                    xx1 = xx1 + 22
                Else
                    xx1 = xx1 + 15
                End If

                yy1 = yy1 + 1
                '
            ElseIf Microsoft.VisualBasic.Left(st, 1) = "~" Then
                '　3乗
                g.DrawString("3", fonttype2, Brushes.Black, xx + xx1 + 3, yy)
                xx1 = xx1 + 12
                yy1 = yy1 + 1
                '
            ElseIf Microsoft.VisualBasic.Left(st, 1) = "¡" Then
                '　4乗
                g.DrawString("4", fonttype2, Brushes.Black, xx + xx1 + 3, yy)
                xx1 = xx1 + 12
                yy1 = yy1 + 1
                '
            ElseIf Microsoft.VisualBasic.Left(st, 1) = "Í" Then
                '　(
                tg.FillRectangle(Brushes.White, 0, 0, 50, 100)
                tg.DrawString("(", fonttype1, Brushes.Black, -7, 0)
                ' The bracket is drawn on the 50 by 100 scratch image, shifted left to trim the
                ' glyph's side space, then stretched to 50 by 200 so it stands twice as tall as
                ' the text. The white fill also blanks what lies under that area.
                g.DrawImage(timg, xx + xx1 + 5, yy - 12, 50, 200)
                xx1 = xx1 + 11
                yy1 = yy1 + 1
                '
            ElseIf Microsoft.VisualBasic.Left(st, 1) = "Ì" Then
                '　)
                tg.FillRectangle(Brushes.White, 0, 0, 50, 100)
                tg.DrawString(")", fonttype1, Brushes.Black, -4, 0)
                g.DrawImage(timg, xx + xx1 + 3, yy - 12, 50, 200)
                ' Closing brackets advance 12 pixels; opening ones advance 11.
                xx1 = xx1 + 14 - 5 + 3
                yy1 = yy1 + 1
                '
            ElseIf Microsoft.VisualBasic.Left(st, 1) = "Ú" Then
                '　{
                tg.FillRectangle(Brushes.White, 0, 0, 50, 100)
                tg.DrawString("{", fonttype1, Brushes.Black, -7, 0)
                g.DrawImage(timg, xx + xx1 + 5, yy - 12, 50, 200)
                xx1 = xx1 + 11
                yy1 = yy1 + 1
                '
            ElseIf Microsoft.VisualBasic.Left(st, 1) = "Ù" Then
                '　}
                tg.FillRectangle(Brushes.White, 0, 0, 50, 100)
                tg.DrawString("}", fonttype1, Brushes.Black, -4, 0)
                g.DrawImage(timg, xx + xx1 + 3, yy - 12, 50, 200)
                xx1 = xx1 + 14 - 5 + 3
                yy1 = yy1 + 1
                '
            ElseIf Microsoft.VisualBasic.Left(st, 1) = "&" Then
                '　√
                st = st.Remove(0, 1) + "   "
                ' Root: the text up to the next & becomes s1, and st is cut so it starts at that
                ' closing &, which the end-of-pass Remove drops. For &3& this draws √ then 3,
                ' advances xx1 by 1*16+24 = 40, and leaves six spaces in st for the two remaining
                ' passes. If the closing & is missing, IndexOf returns -1 and Left throws.
                iti = st.IndexOf("&")
                s1 = Microsoft.VisualBasic.Left(st, iti)
                s2 = ""
                For j = 1 To s1.Length + 2
                    s2 = s2 + " "
                Next
                st = st.Remove(0, iti) + s2
                g.DrawString("√", fonttype1, Brushes.Black, xx + xx1 + 3, yy)
                g.DrawString(s1, fonttype1, Brushes.Black, xx + xx1 + 3 + 19, yy)
                xx1 = xx1 + s1.Length * 16 + 24
                yy1 = yy1 + s1.Length + 1
                ' The overline covers the last s1.Length*16 pixels of the advance, so it spans the
                ' radicand but not the √ sign, and runs along the top of the text at yy+1.
                g.DrawLine(pen1b, xx + xx1 - s1.Length * 16, yy + 1, xx + xx1, yy + 1)
                '
            ElseIf Microsoft.VisualBasic.Left(st, 1) = "@" Then
                '　根ではない
                st = st.Remove(0, 1) + "   "
                ' @...@ draws its body as plain text with no sign or bar, advancing 16 pixels per
                ' character. Its cutting and padding match the root case.
                iti = st.IndexOf("@")
                s1 = Microsoft.VisualBasic.Left(st, iti)
                s2 = ""
                For j = 1 To s1.Length + 2
                    s2 = s2 + " "
                Next
                st = st.Remove(0, iti) + s2
                g.DrawString(s1, fonttype1, Brushes.Black, xx + xx1 + 3, yy)
                xx1 = xx1 + s1.Length * 16
                yy1 = yy1 + s1.Length
                '
            ElseIf Microsoft.VisualBasic.Left(st, 1) = "¢" Then
                '　ベクトル
                st = st.Remove(0, 1) + "   "
                iti = st.IndexOf("¢")
                s1 = Microsoft.VisualBasic.Left(st, iti)
                s2 = ""
                For j = 1 To s1.Length + 2
                    s2 = s2 + " "
                Next
                st = st.Remove(0, iti) + s2
                g.DrawString(s1, fonttype1, Brushes.Black, xx + xx1 + 3, yy)
                xx1 = xx1 + s1.Length * 16
                yy1 = yy1 + s1.Length
                ' GDI+ measures angles clockwise from the x axis, so a 170-degree sweep from 185
                ' degrees traces the upper half of a 24 by 10 ellipse. Its left edge, at the new
                ' xx1 minus half the body width minus 8, puts the arc roughly over the middle of
                ' the body.
                g.DrawArc(pen1b, xx + xx1 - s1.Length * 8 - 8, yy - 2, 24, 10, 185, 170)
                '
            ElseIf Microsoft.VisualBasic.Left(st, 1) = "Æ" Then
                'プラマイ
                g.DrawString("+", fonttype1, Brushes.Black, xx + xx1 + 3, yy - 2)
                ' ± is built by stacking a + and a - 10 pixels apart in the same column, and
                ' advances 17 pixels.
                g.DrawString("-", fonttype1, Brushes.Black, xx + xx1 + 3, yy + 8)
                xx1 = xx1 + 17
                yy1 = yy1 + 1
                '　2乗
                '
            ElseIf Microsoft.VisualBasic.Left(st, 1) = "^" Then
                g.DrawString("2", fonttype2, Brushes.Black, xx + xx1 + 3, yy)
                xx1 = xx1 + 12
                yy1 = yy1 + 1
                '
            ElseIf Microsoft.VisualBasic.Left(st, 1) = "Ò" Then
                '　2乗
                g.DrawString("2", fonttype2, Brushes.Black, xx + xx1 + 3, yy - 12)
                ' Ò and Ó draw the same small digits as ^ and ~, but 12 pixels higher.
                xx1 = xx1 + 12
                yy1 = yy1 + 1
                '
            ElseIf Microsoft.VisualBasic.Left(st, 1) = "Ó" Then
                '　3乗
                g.DrawString("3", fonttype2, Brushes.Black, xx + xx1 + 3, yy - 12)
                xx1 = xx1 + 12
                yy1 = yy1 + 1
                '
            ElseIf Microsoft.VisualBasic.Left(st, 1) = "#" Then
                '　分数
                st = st.Remove(0, 1) + "  "
                ' Fraction #num/den#: the text before / becomes s1, and the text from there to the
                ' closing # becomes s2. st is left starting at that #, which the end-of-pass
                ' Remove drops, and is padded with spaces so the remaining passes have text to
                ' consume. Both / and the closing # are required: if either is missing, IndexOf
                ' gives -1 and Left throws.
                iti = st.IndexOf("/")
                s1 = Microsoft.VisualBasic.Left(st, iti)
                st = st.Remove(0, iti + 1) + "                   　  "
                iti = st.IndexOf("#")
                s2 = Microsoft.VisualBasic.Left(st, iti)
                st = st.Remove(0, iti) + "                    　 "
                xx1 = xx1 + 2
                ' A zero numerator is drawn as a lone 0, and a denominator of 1 shows only the
                ' numerator, both inline with no bar. All other fractions stack the numerator
                ' above the denominator and shift the shorter one right by hh, 7 pixels per
                ' character of difference, to centre it.
                If s1 = "0" Then
                    g.DrawString("0", fonttype1, Brushes.Black, xx + xx1, yy)
                    xx1 = xx1 + 15
                    yy1 = yy1 + 1
                ElseIf s2 = "1" Then
                    g.DrawString(s1, fonttype1, Brushes.Black, xx + xx1, yy)
                    xx1 = xx1 + s1.Length * 15
                    yy1 = yy1 + s1.ToString.Length
                ElseIf s1.ToString.Length < s2.ToString.Length Then
                    '
                    '分子が短いとき
                    hh = (s2.ToString.Length - s1.ToString.Length) * 7
                    ' Example #1/12#: hh = (2-1)*7 = 7, so the numerator starts 12 pixels into the
                    ' fraction. With hh1 = 2*13+5 = 31, the bar runs from xx1+5 to xx1+44, and xx1
                    ' then advances by 31+12 = 43.
                    xx2 = xx + xx1 + 5
                    flag1 = 0
                    flag2 = 0
                    flag3 = 0
                    flag4 = 0
                    hh4 = 0
                    For ii = 0 To s1.Length - 1
                        ' A √ inside the numerator records where its overline starts (hh5, just
                        ' after the sign) and how many characters follow it (hh6). flag1 = 6 marks
                        ' that a root was seen.
                        If s1.Substring(ii, 1) = "√" Then
                            g.DrawString("√", fonttype1, Brushes.Black, xx2 + hh, yy - 12)
                            flag2 = xx2 + 15 + 5
                            xx2 = xx2 + 15 + 2
                            flag1 = 6
                            flag4 = 2
                            hh5 = xx2
                            hh6 = s1.Length - s1.IndexOf("√")
                        ElseIf s1.Substring(ii, 1) = "Æ" Then
                            'プラマイ
                            g.DrawString("+", fonttype1, Brushes.Black, xx2 + hh, yy - 14)
                            g.DrawString("-", fonttype1, Brushes.Black, xx2 + hh, yy - 4)
                            xx2 = xx2 + 14
                        ElseIf s1.Substring(ii, 1) = "^" Then
                            g.DrawString("2", fonttype2, Brushes.Black, xx2 + hh + 4, yy - 12)
                            xx2 = xx2 + 10
                        Else
                            If s1.Substring(ii, 1) >= "a" And s1.Substring(ii, 1) <= "z" Then
                                g.DrawString(s1.Substring(ii, 1), fonttype3, Brushes.Black, xx2 + hh, yy - 12 - 5 + 2)
                            Else
                                g.DrawString(s1.Substring(ii, 1), fonttype1, Brushes.Black, xx2 + hh, yy - 12)
                            End If
                            xx2 = xx2 + 14
                        End If
                        ' After a root, a later + or - sets hh4, which ends the overline just
                        ' before that sign. Without one, the overline runs to the end of the
                        ' numerator.
                        If flag1 = 6 Then
                            If s1.Substring(ii, 1) = "+" Or s1.Substring(ii, 1) = "-" Then
                                hh4 = xx2 + 5 - 14
                            End If
                        End If
                    Next
                    If s1.IndexOf("√") >= 0 Then
                        ' The overline sits at yy-11, one pixel below the numerator's top, and is
                        ' shifted by hh like the numerator. With no + or - it ends 15*hh6-7 pixels
                        ' after its start.
                        g.DrawLine(pen1b, hh5 + hh, yy - 11, If(hh4 > 0, hh4 + hh, hh5 + hh + 15 * hh6 - 7), yy - 11) '線を引く
                    End If
                    For jj = 0 To s2.Length - 1
                        If s2.Substring(jj, 1) >= "a" And s2.Substring(jj, 1) <= "z" Then
                            g.DrawString(s2.Substring(jj, 1), fonttype3, Brushes.Black, xx + xx1 + 5 + 15 * jj, 23 + yy - 12 - 5 + 2)
                        ElseIf s2.Substring(jj, 1) = "^" Then
                            g.DrawString("2", fonttype2, Brushes.Black, xx + xx1 + 5 + 15 * jj, 23 + yy - 12 + 2)
                        ElseIf s2.Substring(jj, 1) = "ß" Then
                            ' ß and á put a √ into the denominator with a 10- or 25-pixel
                            ' overline. They also set ss, so every later plain denominator
                            ' character drops 4 pixels to sit under that overline, in this
                            ' fraction and in later ones, until a Ý clears it.
                            g.DrawString("√", fonttype1, Brushes.Black, xx + xx1 + 5 + 15 * jj, 23 + yy - 8)
                            ss = True
                            g.DrawLine(pen1b, xx + xx1 + 15 + 15 * (jj + 1), 25 + yy - 9, xx + xx1 + 15 + 15 * (jj + 1) + 10, 25 + yy - 9)
                        ElseIf s2.Substring(jj, 1) = "á" Then
                            g.DrawString("√", fonttype1, Brushes.Black, xx + xx1 + 5 + 15 * jj, 23 + yy - 8)
                            ss = True
                            g.DrawLine(pen1b, xx + xx1 + 15 + 15 * (jj + 1), 25 + yy - 9, xx + xx1 + 15 + 15 * (jj + 1) + 25, 25 + yy - 9)
                        Else
                            If ss = False Then
                                g.DrawString(s2.Substring(jj, 1), fonttype1, Brushes.Black, xx + xx1 + 5 + 15 * jj, 23 + yy - 12)
                            Else
                                g.DrawString(s2.Substring(jj, 1), fonttype1, Brushes.Black, xx + xx1 + 5 + 15 * jj, 23 + yy - 8)
                            End If
                        End If
                    Next
                    hh1 = s2.ToString.Length * 13 + 5
                    g.DrawLine(pen1b, xx + xx1 + 5, 25 + yy - 12, xx + xx1 + hh1 + 13, 25 + yy - 12)
                    xx1 = xx1 + hh1 + 7 + 5
                    yy1 = yy1 + s2.ToString.Length + 1
                Else
                    '
                    '分母が短いとき
                    hh = (s1.ToString.Length - s2.ToString.Length) * 7
                    ' Denominator no longer than the numerator: the numerator starts at the
                    ' fraction's left, and the denominator is shifted right by hh, plus flag4 = 2
                    ' when the numerator has a root. Example #12/5#: hh = 7, and with hh1 = 2*14+5
                    ' = 33 the bar runs from xx1+5 to xx1+40, after which xx1 advances by 40.
                    xx2 = xx + xx1 + 5
                    flag1 = 0
                    flag2 = 0
                    flag3 = 0
                    flag4 = 0
                    hh4 = 0
                    For ii = 0 To s1.Length - 1
                        If s1.Substring(ii, 1) = "√" Then
                            g.DrawString("√", fonttype1, Brushes.Black, xx2, yy - 12)
                            flag2 = xx2 + 15 + 5
                            xx2 = xx2 + 15 + 2
                            flag1 = 6
                            flag4 = 2
                        ElseIf s1.Substring(ii, 1) = "Æ" Then
                            'プラマイ
                            g.DrawString("+", fonttype1, Brushes.Black, xx2, yy - 14)
                            g.DrawString("-", fonttype1, Brushes.Black, xx2, yy - 4)
                            xx2 = xx2 + 14
                        ElseIf s1.Substring(ii, 1) = "^" Then
                            g.DrawString("2", fonttype2, Brushes.Black, xx2 + 4, yy - 12)
                            xx2 = xx2 + 10
                        Else
                            If s1.Substring(ii, 1) >= "a" And s1.Substring(ii, 1) <= "z" Then
                                g.DrawString(s1.Substring(ii, 1), fonttype3, Brushes.Black, xx2, yy - 12 - 5 + 2)
                            Else
                                g.DrawString(s1.Substring(ii, 1), fonttype1, Brushes.Black, xx2, yy - 12)
                            End If
                            xx2 = xx2 + 14
                        End If
                        If flag1 = 6 Then
                            If s1.Substring(ii, 1) = "+" Or s1.Substring(ii, 1) = "-" Then
                                hh4 = xx2 + 5 - 14
                            End If
                        End If
                    Next
                    ' The overline runs from just after the √ (flag2) to the first + or - after it
                    ' (hh4), or otherwise to 5 pixels past the numerator's end (flag3).
                    If flag1 = 6 Then
                        flag3 = xx2 + 5
                        If flag3 > hh4 And hh4 > 0 Then
                            g.DrawLine(pen1b, flag2, yy - 11, hh4, yy - 11) '線を引く
                        Else
                            g.DrawLine(pen1b, flag2, yy - 11, flag3, yy - 11) '線を引く
                        End If
                    End If
                    For jj = 0 To s2.Length - 1
                        If s2.Substring(jj, 1) >= "a" And s2.Substring(jj, 1) <= "z" Then
                            g.DrawString(s2.Substring(jj, 1), fonttype3, Brushes.Black, xx + xx1 + 5 + hh + flag4 + 15 * jj, 23 + yy - 12 - 5 + 2)
                        ElseIf s2.Substring(jj, 1) = "^" Then
                            g.DrawString("2", fonttype2, Brushes.Black, xx + xx1 + 5 + hh + flag4 + 15 * jj, 23 + yy - 12 + 2)
                        ElseIf s2.Substring(jj, 1) = "ß" Then
                            g.DrawString("√", fonttype1, Brushes.Black, xx + xx1 + 5 + hh + flag4 + 15 * jj, 23 + yy - 8)
                            ss = True
                            g.DrawLine(pen1b, xx + xx1 + 15 + hh + flag4 + 15 * (jj + 1), 25 + yy - 9, xx + xx1 + 15 + hh + flag4 + 15 * (jj + 1) + 10, 25 + yy - 9)
                        ElseIf s2.Substring(jj, 1) = "á" Then
                            g.DrawString("√", fonttype1, Brushes.Black, xx + xx1 + 5 + hh + flag4 + 15 * jj, 23 + yy - 8)
                            ss = True
                            g.DrawLine(pen1b, xx + xx1 + 15 + hh + flag4 + 15 * (jj + 1), 25 + yy - 9, xx + xx1 + 15 + hh + flag4 + 15 * (jj + 1) + 25, 25 + yy - 9)
                        Else
                            If ss = False Then
                                g.DrawString(s2.Substring(jj, 1), fonttype1, Brushes.Black, xx + xx1 + 5 + hh + flag4 + 15 * jj, 23 + yy - 12)
                            Else
                                g.DrawString(s2.Substring(jj, 1), fonttype1, Brushes.Black, xx + xx1 + 5 + hh + flag4 + 15 * jj, 23 + yy - 8)
                            End If
                        End If
                    Next
                    ' flag1, which is 6 when the numerator has a root, widens both the bar and the
                    ' advance by 6 pixels.
                    hh1 = s1.ToString.Length * 14 + 5
                    g.DrawLine(pen1b, xx + xx1 + 5, 25 + yy - 12, xx + xx1 + hh1 + 7 + flag1, 25 + yy - 12)
                    xx1 = xx1 + hh1 + 7 + 5 + flag1 - 5
                    yy1 = yy1 + s1.ToString.Length + 1
                End If
            Else
                ' Any other character is drawn in fonttype1. If LenB equals Length, the character
                ' takes one Shift_JIS byte, so it is half-width: it advances 14 pixels and counts
                ' 1 unit. Double-byte characters advance 28 pixels and count 2.
                g.DrawString(Microsoft.VisualBasic.Left(st, 1), fonttype1, Brushes.Black, xx + xx1, yy)
                If Microsoft.VisualBasic.Left(st, 1).Length = LenB(Microsoft.VisualBasic.Left(st, 1)) Then
                    xx1 = xx1 + 14
                    yy1 = yy1 + 1
                ElseIf Microsoft.VisualBasic.Left(st, 1) = "°" Then
                    xx1 = xx1 + 12
                    yy1 = yy1 + 2
                Else
                    xx1 = xx1 + 28
                    yy1 = yy1 + 2
                End If
            End If
            '
            If yy1 >= su * 2 Or xx1 > 27 * su Then
                ' Mid(st, 2, 1) is the character after the current one. If it is a full stop or
                ' comma, it is drawn at the end of this line and dropped from st, so the next line
                ' never starts with it. The appended space keeps st long enough for the remaining
                ' passes.
                If Mid(st, 2, 1) = "。" Or Mid(st, 2, 1) = "，" Or Mid(st, 2, 1) = "," Or Mid(st, 2, 1) = "｡" Then
                    g.DrawString(Mid(st, 2, 1), fonttype1, Brushes.Black, xx + xx1, yy)
                    st = st + " "
                    st = st.Remove(0, 1)
                End If
                yy2 = xx1
                yy1 = 0
                yy = yy + ee
                xx1 = 0
            End If
            '
            st = st.Remove(0, 1)
            '
        Next
        '
        tg.Dispose()
        timg.Dispose()
    End Sub
    '
    Public Sub gyou23(ByVal xx As Integer, ByVal yy As Integer, ByVal st As String, ByVal su As Integer)
        ' Same layout rules as gyou2, but drawn onto img3 through g3. It has no ss state and no Þ,
        ' Ý, ß or á handling, so those characters are drawn as ordinary text. Its fraction
        ' denominators draw every character other than a to z plainly in fonttype1.
        Dim xx1, yy1, ee, yy2, hh, hh1, hh2, hh3, hh4, hh5, hh6, hh7, hh8 As Integer
        Dim iti, xx2, flag1, flag2, flag3, flag4 As Integer
        Dim s1, s2, st1, st2 As String
        ' This local img and g hide the form fields of the same names. Here g is only the 50 by
        ' 100 scratch for stretched brackets, and all page drawing goes through g3.
        Dim img As New Bitmap(50, 100)
        Dim g As Graphics = Graphics. _
            FromImage(img)

        ee = 40
        yy = 12 + yy
        xx1 = 0
        yy1 = 0
        '
        For i = 1 To st.Length
            '
            If Microsoft.VisualBasic.Left(st, 1) >= "a" And Microsoft.VisualBasic.Left(st, 1) <= "z" Then
                g3.DrawString(Microsoft.VisualBasic.Left(st, 1), fonttype3, Brushes.Black, xx + xx1, yy - 6 + 2)
                If Microsoft.VisualBasic.Left(st, 1) = "m" Or Microsoft.VisualBasic.Left(st, 1) = "w" Then
                    xx1 = xx1 + 22
                Else
                    xx1 = xx1 + 15
                End If
                yy1 = yy1 + 1
                '
            ElseIf Microsoft.VisualBasic.Left(st, 1) = "~" Then
                '　3乗
                g3.DrawString("3", fonttype2, Brushes.Black, xx + xx1 + 3, yy)
                xx1 = xx1 + 12
                yy1 = yy1 + 1
                '
            ElseIf Microsoft.VisualBasic.Left(st, 1) = "¡" Then
                '　4乗
                g3.DrawString("4", fonttype2, Brushes.Black, xx + xx1 + 3, yy)
                xx1 = xx1 + 12
                yy1 = yy1 + 1
                '
            ElseIf Microsoft.VisualBasic.Left(st, 1) = "Í" Then
                '　(
                g.FillRectangle(Brushes.White, 0, 0, 50, 100)
                g.DrawString("(", fonttype1, Brushes.Black, -7, 0)
                ' Same stretch as in gyou2: the bracket is doubled vertically, from 100 to 200
                ' pixels.
                g3.DrawImage(img, xx + xx1 + 5, yy - 12, 50, 200)
                xx1 = xx1 + 11
                yy1 = yy1 + 1
                '
            ElseIf Microsoft.VisualBasic.Left(st, 1) = "Ì" Then
                '　)
                g.FillRectangle(Brushes.White, 0, 0, 50, 100)
                g.DrawString(")", fonttype1, Brushes.Black, -4, 0)
                g3.DrawImage(img, xx + xx1 + 3, yy - 12, 50, 200)
                xx1 = xx1 + 14 - 5 + 3
                yy1 = yy1 + 1
                '
            ElseIf Microsoft.VisualBasic.Left(st, 1) = "Ú" Then
                '　{
                g.FillRectangle(Brushes.White, 0, 0, 50, 100)
                g.DrawString("{", fonttype1, Brushes.Black, -7, 0)
                g3.DrawImage(img, xx + xx1 + 5, yy - 12, 50, 200)
                xx1 = xx1 + 11
                yy1 = yy1 + 1
                '
            ElseIf Microsoft.VisualBasic.Left(st, 1) = "Ù" Then
                '　}
                g.FillRectangle(Brushes.White, 0, 0, 50, 100)
                g.DrawString("}", fonttype1, Brushes.Black, -4, 0)
                g3.DrawImage(img, xx + xx1 + 3, yy - 12, 50, 200)
                xx1 = xx1 + 14 - 5 + 3
                yy1 = yy1 + 1
                '
            ElseIf Microsoft.VisualBasic.Left(st, 1) = "&" Then
                '　√
                st = st.Remove(0, 1) + "   "
                iti = st.IndexOf("&")
                s1 = Microsoft.VisualBasic.Left(st, iti)
                s2 = ""
                For j = 1 To s1.Length + 2
                    s2 = s2 + " "
                Next
                st = st.Remove(0, iti) + s2
                g3.DrawString("√", fonttype1, Brushes.Black, xx + xx1 + 3, yy)
                g3.DrawString(s1, fonttype1, Brushes.Black, xx + xx1 + 3 + 19, yy)
                xx1 = xx1 + s1.Length * 16 + 24
                yy1 = yy1 + s1.Length + 1
                g3.DrawLine(pen1b, xx + xx1 - s1.Length * 16, yy + 1, xx + xx1, yy + 1)
                '
            ElseIf Microsoft.VisualBasic.Left(st, 1) = "@" Then
                '　根ではない
                st = st.Remove(0, 1) + "   "
                iti = st.IndexOf("@")
                s1 = Microsoft.VisualBasic.Left(st, iti)
                s2 = ""
                For j = 1 To s1.Length + 2
                    s2 = s2 + " "
                Next
                st = st.Remove(0, iti) + s2
                g3.DrawString(s1, fonttype1, Brushes.Black, xx + xx1 + 3, yy)
                xx1 = xx1 + s1.Length * 16
                yy1 = yy1 + s1.Length
                '
            ElseIf Microsoft.VisualBasic.Left(st, 1) = "¢" Then
                '　ベクトル
                st = st.Remove(0, 1) + "   "
                iti = st.IndexOf("¢")
                s1 = Microsoft.VisualBasic.Left(st, iti)
                s2 = ""
                For j = 1 To s1.Length + 2
                    s2 = s2 + " "
                Next
                st = st.Remove(0, iti) + s2
                g3.DrawString(s1, fonttype1, Brushes.Black, xx + xx1 + 3, yy)
                xx1 = xx1 + s1.Length * 16
                yy1 = yy1 + s1.Length
                g3.DrawArc(pen1b, xx + xx1 - s1.Length * 8 - 8, yy - 2, 24, 10, 185, 170)
                '
            ElseIf Microsoft.VisualBasic.Left(st, 1) = "Æ" Then
                'プラマイ
                g3.DrawString("+", fonttype1, Brushes.Black, xx + xx1 + 3, yy - 2)
                g3.DrawString("-", fonttype1, Brushes.Black, xx + xx1 + 3, yy + 8)
                xx1 = xx1 + 17
                yy1 = yy1 + 1
                '　2乗
                '
            ElseIf Microsoft.VisualBasic.Left(st, 1) = "^" Then
                g3.DrawString("2", fonttype2, Brushes.Black, xx + xx1 + 3, yy)
                xx1 = xx1 + 12
                yy1 = yy1 + 1
                '
            ElseIf Microsoft.VisualBasic.Left(st, 1) = "Ò" Then
                '　2乗
                g3.DrawString("2", fonttype2, Brushes.Black, xx + xx1 + 3, yy - 12)
                xx1 = xx1 + 12
                yy1 = yy1 + 1
                '
            ElseIf Microsoft.VisualBasic.Left(st, 1) = "Ó" Then
                '　3乗
                g3.DrawString("3", fonttype2, Brushes.Black, xx + xx1 + 3, yy - 12)
                xx1 = xx1 + 12
                yy1 = yy1 + 1
                '
            ElseIf Microsoft.VisualBasic.Left(st, 1) = "#" Then
                '　分数
                st = st.Remove(0, 1) + "  "
                ' Fraction parsing, centring and bar widths follow gyou2, and the same rule about
                ' a missing / or closing # applies.
                iti = st.IndexOf("/")
                s1 = Microsoft.VisualBasic.Left(st, iti)
                st = st.Remove(0, iti + 1) + "                   　  "
                iti = st.IndexOf("#")
                s2 = Microsoft.VisualBasic.Left(st, iti)
                st = st.Remove(0, iti) + "                    　 "
                xx1 = xx1 + 2
                If s1 = "0" Then
                    g3.DrawString("0", fonttype1, Brushes.Black, xx + xx1, yy)
                    xx1 = xx1 + 15
                    yy1 = yy1 + 1
                ElseIf s2 = "1" Then
                    g3.DrawString(s1, fonttype1, Brushes.Black, xx + xx1, yy)
                    xx1 = xx1 + s1.Length * 15
                    yy1 = yy1 + s1.ToString.Length
                ElseIf s1.ToString.Length < s2.ToString.Length Then
                    '
                    '分子が短いとき
                    hh = (s2.ToString.Length - s1.ToString.Length) * 7
                    xx2 = xx + xx1 + 5
                    flag1 = 0
                    flag2 = 0
                    flag3 = 0
                    flag4 = 0
                    hh4 = 0
                    For ii = 0 To s1.Length - 1
                        If s1.Substring(ii, 1) = "√" Then
                            g3.DrawString("√", fonttype1, Brushes.Black, xx2 + hh, yy - 12)
                            flag2 = xx2 + 15 + 5
                            xx2 = xx2 + 15 + 2
                            flag1 = 6
                            flag4 = 2
                            hh5 = xx2
                            hh6 = s1.Length - s1.IndexOf("√")
                        ElseIf s1.Substring(ii, 1) = "Æ" Then
                            'プラマイ
                            g3.DrawString("+", fonttype1, Brushes.Black, xx2 + hh, yy - 14)
                            g3.DrawString("-", fonttype1, Brushes.Black, xx2 + hh, yy - 4)
                            xx2 = xx2 + 14
                        ElseIf s1.Substring(ii, 1) = "^" Then
                            g3.DrawString("2", fonttype2, Brushes.Black, xx2 + hh + 4, yy - 12)
                            xx2 = xx2 + 10
                        Else
                            If s1.Substring(ii, 1) >= "a" And s1.Substring(ii, 1) <= "z" Then
                                g3.DrawString(s1.Substring(ii, 1), fonttype3, Brushes.Black, xx2 + hh, yy - 12 - 5 + 2)
                            Else
                                g3.DrawString(s1.Substring(ii, 1), fonttype1, Brushes.Black, xx2 + hh, yy - 12)
                            End If
                            xx2 = xx2 + 14
                        End If
                        If flag1 = 6 Then
                            If s1.Substring(ii, 1) = "+" Or s1.Substring(ii, 1) = "-" Then
                                hh4 = xx2 + 5 - 14
                            End If
                        End If
                    Next
                    If s1.IndexOf("√") >= 0 Then
                        g3.DrawLine(pen1b, hh5 + hh, yy - 11, If(hh4 > 0, hh4 + hh, hh5 + hh + 15 * hh6 - 7), yy - 11) '線を引く
                    End If
                    For jj = 0 To s2.Length - 1
                        If s2.Substring(jj, 1) >= "a" And s2.Substring(jj, 1) <= "z" Then
                            g3.DrawString(s2.Substring(jj, 1), fonttype3, Brushes.Black, xx + xx1 + 5 + 15 * jj, 23 + yy - 12 - 5 + 2)
                        Else
                            g3.DrawString(s2.Substring(jj, 1), fonttype1, Brushes.Black, xx + xx1 + 5 + 15 * jj, 23 + yy - 12)
                        End If
                    Next
                    hh1 = s2.ToString.Length * 13 + 5
                    g3.DrawLine(pen1b, xx + xx1 + 5, 25 + yy - 12, xx + xx1 + hh1 + 13, 25 + yy - 12)
                    xx1 = xx1 + hh1 + 7 + 5
                    yy1 = yy1 + s2.ToString.Length + 1
                Else
                    '
                    '分母が短いとき
                    hh = (s1.ToString.Length - s2.ToString.Length) * 7
                    xx2 = xx + xx1 + 5
                    flag1 = 0
                    flag2 = 0
                    flag3 = 0
                    flag4 = 0
                    hh4 = 0
                    For ii = 0 To s1.Length - 1
                        If s1.Substring(ii, 1) = "√" Then
                            g3.DrawString("√", fonttype1, Brushes.Black, xx2, yy - 12)
                            flag2 = xx2 + 15 + 5
                            xx2 = xx2 + 15 + 2
                            flag1 = 6
                            flag4 = 2
                        ElseIf s1.Substring(ii, 1) = "Æ" Then
                            'プラマイ
                            g3.DrawString("+", fonttype1, Brushes.Black, xx2, yy - 14)
                            g3.DrawString("-", fonttype1, Brushes.Black, xx2, yy - 4)
                            xx2 = xx2 + 14
                        ElseIf s1.Substring(ii, 1) = "^" Then
                            g3.DrawString("2", fonttype2, Brushes.Black, xx2 + 4, yy - 12)
                            xx2 = xx2 + 10
                        Else
                            If s1.Substring(ii, 1) >= "a" And s1.Substring(ii, 1) <= "z" Then
                                g3.DrawString(s1.Substring(ii, 1), fonttype3, Brushes.Black, xx2, yy - 12 - 5 + 2)
                            Else
                                g3.DrawString(s1.Substring(ii, 1), fonttype1, Brushes.Black, xx2, yy - 12)
                            End If
                            xx2 = xx2 + 14
                        End If
                        If flag1 = 6 Then
                            If s1.Substring(ii, 1) = "+" Or s1.Substring(ii, 1) = "-" Then
                                hh4 = xx2 + 5 - 14
                            End If
                        End If
                    Next
                    If flag1 = 6 Then
                        flag3 = xx2 + 5
                        If flag3 > hh4 And hh4 > 0 Then
                            g3.DrawLine(pen1b, flag2, yy - 11, hh4, yy - 11) '線を引く
                        Else
                            g3.DrawLine(pen1b, flag2, yy - 11, flag3, yy - 11) '線を引く
                        End If
                    End If
                    For jj = 0 To s2.Length - 1
                        If s2.Substring(jj, 1) >= "a" And s2.Substring(jj, 1) <= "z" Then
                            g3.DrawString(s2.Substring(jj, 1), fonttype3, Brushes.Black, xx + xx1 + 5 + hh + flag4 + 15 * jj, 23 + yy - 12 - 5 + 2)
                        Else
                            g3.DrawString(s2.Substring(jj, 1), fonttype1, Brushes.Black, xx + xx1 + 5 + hh + flag4 + 15 * jj, 23 + yy - 12)
                        End If
                    Next
                    hh1 = s1.ToString.Length * 14 + 5
                    g3.DrawLine(pen1b, xx + xx1 + 5, 25 + yy - 12, xx + xx1 + hh1 + 7 + flag1, 25 + yy - 12)
                    xx1 = xx1 + hh1 + 7 + 5 + flag1 - 5
                    yy1 = yy1 + s1.ToString.Length + 1
                End If
            Else
                g3.DrawString(Microsoft.VisualBasic.Left(st, 1), fonttype1, Brushes.Black, xx + xx1, yy)
                If Microsoft.VisualBasic.Left(st, 1).Length = LenB(Microsoft.VisualBasic.Left(st, 1)) Then
                    xx1 = xx1 + 14
                    yy1 = yy1 + 1
                Else
                    If Microsoft.VisualBasic.Left(st, 1) = "°" Then
                        xx1 = xx1 + 12
                    Else
                        xx1 = xx1 + 28
                    End If
                    yy1 = yy1 + 2
                End If
            End If
            '
            '
            If yy1 >= su * 2 Or xx1 > 27 * su Then
                If Mid(st, 2, 1) = "。" Or Mid(st, 2, 1) = "，" Or Mid(st, 2, 1) = "," Or Mid(st, 2, 1) = "｡" Then
                    g3.DrawString(Mid(st, 2, 1), fonttype1, Brushes.Black, xx + xx1, yy)
                    st = st + " "
                    st = st.Remove(0, 1)
                End If
                yy2 = xx1
                yy1 = 0
                yy = yy + ee
                xx1 = 0
            End If
            st = st.Remove(0, 1)
        Next

        g.Dispose()
        img.Dispose()
    End Sub
    ''' <summary>
    ''' Asks before copying. Passing True to SetDataObject keeps the image on the clipboard after
    ''' the program exits.
    ''' </summary>
    Private Sub PictureBox1_MouseClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles PictureBox1.MouseClick
        Dim result As DialogResult = MessageBox.Show("クリックボードにコピーしますか？", "",
                             MessageBoxButtons.YesNo,
                             MessageBoxIcon.Information)
        If result = DialogResult.Yes Then

            With PictureBox1
                If Not .Image Is Nothing Then
                    System.Windows.Forms.Clipboard.SetDataObject(.Image, True)
                End If
            End With
            MessageBox.Show("クリックボードにコピーしました。")

        End If

    End Sub
    Sub Zukei1(ByVal x1 As Integer, ByVal x2 As Integer)
        ' pic is shared across calls, so it is wiped before each drawing.
        pg.FillRectangle(Brushes.White, 0, 0, 600, 600)
        For i = 0 To x2 - 1
            pg.DrawLine(pen2b, 100, 200 + 50 * i, 100 + 70 * (x1 - 1), 200 + 50 * i)
        Next
        For j = 0 To x1 - 1
            pg.DrawLine(pen2b, 100 + 70 * j, 200, 100 + 70 * j, 200 + 50 * (x2 - 1))
        Next
        pg.DrawString("出発", fnt, Brushes.Black, 40, 200 + 50 * (x2 - 1))
        pg.DrawString("終点", fnt, Brushes.Black, 100 + 70 * (x1 - 1), 180)
    End Sub
    '
    '既存問題のロード
    '
    Private Sub Form26_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        '
        Dim incc, gomi1, gomi2, ii, ii1, ii2, kas1, kas2, gyouhaba, gyousuu, hh1, hh2, monnum, kk, kakai, kas3, kas4, kas5, yy, yy1, yy2, yy3, yy4, yy5, yy6, hh, jj As Integer
        Dim flag1, flag2, flag3, flag4 As Boolean
        Dim xx As Integer
        Dim s1 As String

        '
        If Form21.RadioButton1.Checked = True Then
            ' A checked RadioButton1 on Form21 selects the bold set: bold text, bold exponents and
            ' bold italic letters. Otherwise the regular set is used, with italic letters. This
            ' must come before any gyou2 call below.
            fonttype1 = fntb
            fonttype2 = fnttb
            fonttype3 = fntccb
        Else
            fonttype1 = fnt
            fonttype2 = fntt
            fonttype3 = fntcc
        End If
        ' Only indexes 1 to 100 are copied, so index 0 keeps its default.
        For jj = 1 To 100
            moniti(jj) = Form25.moniti(jj)
            monkotas(jj) = Form25.monkotas(jj)
            za(jj) = Form25.za(jj)
        Next
        ' mondai holds 121 entries, but only 1 to 100 are copied; the slot loop reads at most
        ' index 36, which is 30+6.
        For kk = 1 To 100
            mondai(kk) = Form25.mondai(kk)
        Next
        ' Paints the whole 1300 by 1935 page white first, since a new bitmap's pixels start
        ' transparent.
        g.FillRectangle(Brushes.White, 0, 0, img.Width, img.Height)
        ' Slots 1 to 3 fill the left column at x 0 and slots 4 to 6 the right column at x 653,
        ' each at y 0, 645 or 1290. This gives a two-column page of three rows.
        For i = 1 To 6
            Select Case i
                Case 1
                    yy1 = 0
                    xx = 0
                Case 2
                    yy1 = 0
                    xx = 645
                Case 3
                    yy1 = 0
                    xx = 1290
                Case 4
                    yy1 = 653
                    xx = 0
                Case 5
                    yy1 = 653
                    xx = 645
                Case 6
                    yy1 = 653
                    xx = 1290
            End Select
            ' Codes 1 and 2 draw a problem with three sub-parts, code 3 a single text, and code 4
            ' a grid figure with text. Any other number leaves the slot blank.
            Select Case za(i)
                Case 1 To 2
                    ' Draws the problem number as a full-width digit and a period, 13 pixels below
                    ' the slot's moniti offset so it lines up with gyou2's text, which gyou2
                    ' shifts 12 pixels down.
                    g.DrawString(StrConv(i.ToString, VbStrConv.Wide, 0) & ".", fnt, Brushes.Black, 0 + yy1, moniti(i) + 13 + xx)
                    g.DrawString("(1)", fnt, Brushes.Black, 20 + yy1, moniti(10 + i) + 13 + xx)
                    g.DrawString("(2)", fnt, Brushes.Black, 20 + yy1, moniti(20 + i) + 13 + xx)
                    g.DrawString("(3)", fnt, Brushes.Black, 20 + yy1, moniti(30 + i) + 13 + xx)
                    ' Main text starts at x+20 and wraps with su 20, which is 40 units or 540
                    ' pixels. Sub-parts start at x+50 with su 18, which is 36 units or 486 pixels.
                    ' Both wrap limits therefore fall left of the divider at x 650, and left of
                    ' the page edge in the right column.
                    gyou2(20 + yy1, moniti(i) + xx, mondai(i), 20)
                    gyou2(50 + yy1, moniti(10 + i) + xx, mondai(10 + i), 18)
                    gyou2(50 + yy1, moniti(20 + i) + xx, mondai(20 + i), 18)
                    gyou2(50 + yy1, moniti(30 + i) + xx, mondai(30 + i), 18)
                Case 3
                    g.DrawString(StrConv(i.ToString, VbStrConv.Wide, 0) & ".", fnt, Brushes.Black, 0 + yy1, moniti(i) + 13 + xx)
                    gyou2(20 + yy1, moniti(i) + xx, mondai(i), 20)
                Case 4
                    ' monkotas(i+10) and monkotas(i+20) give the grid's column and row counts, and
                    ' Integer.Parse throws on text that is not a whole number. The grid is pasted
                    ' at the slot's corner before the text, so the text is drawn over it.
                    Zukei1(Integer.Parse(monkotas(i + 10)), Integer.Parse(monkotas(i + 20)))
                    g.DrawImage(pic, yy1, xx)
                    g.DrawString(StrConv(i.ToString, VbStrConv.Wide, 0) & ".", fnt, Brushes.Black, 0 + yy1, moniti(i) + 13 + xx)
                    gyou2(20 + yy1, moniti(i) + xx, mondai(i), 20)

            End Select
        Next
        ' Divider between the two columns, at x 650 from y 50 to 1910.
        g.DrawLine(pen1b, 650, 50, 650, 1910)
        ' The PictureBox holds img itself, so printing and copying use exactly the page drawn
        ' here.
        PictureBox1.Image = img
    End Sub
End Class
