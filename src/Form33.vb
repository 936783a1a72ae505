' Builds a worksheet of six numbered problems as one 1300×1935 bitmap, shows a scaled copy in
' PictureBox1, and can print the sheet or copy the preview to the clipboard. On load the form
' copies problem texts, vertical offsets and a layout number from Form31, picks a bold or regular
' font set, and draws three horizontal bands of two problems each, with staircase figures for
' layout 5. All marked-up text goes through gyou2, which reads inline marker characters and draws
' fractions, radicals, small raised digits, stretched brackets and wrapped lines onto the shared
' Graphics g. Printing and the preview both read the finished img. gyou23 and kakko do the same
' kind of drawing onto the smaller img3.
Imports System.Drawing.Imaging
Imports System.Data.Odbc
Imports System.Text
Imports System.Drawing
Imports System.Drawing.Drawing2D
Imports System.Drawing.Printing
Imports System.Windows.Forms
''' <summary>
''' Drawing state lives in form-level bitmaps and their Graphics objects, created with the form and
''' never recreated here, so every drawing routine adds onto the same surfaces; img is cleared only
''' at the start of Form33_Load.
''' </summary>
Public Class Form33
    Dim memoryImage As Bitmap
    ''' <summary>
    ''' Preview surface shown in PictureBox1, with gc as its Graphics. 610×908 keeps img's
    ''' proportions (1300/1935 and 610/908 both round to 0.672), so the downscale at the end of
    ''' Form33_Load does not distort the sheet.
    ''' </summary>
    Public canvas As New Bitmap(610, 908)
    Public gc As Graphics = Graphics.FromImage(canvas)
    ''' <summary>
    ''' Full-resolution sheet that Form33_Load, gyou2 and gkakko draw into through g. pd_PrintPage
    ''' prints this bitmap, not the preview, so print detail comes from these 1300×1935 pixels.
    ''' Three bands of 645 pixels fill its height exactly (3 × 645 = 1935).
    ''' </summary>
    Dim img As New Bitmap(1300, 1935)
    Dim g As Graphics = Graphics.FromImage(img)
    Dim img2 As New Bitmap(600, 600)
    Dim g2 As Graphics = Graphics.FromImage(img2)
    ''' <summary>
    ''' Second, narrower surface with its own Graphics g3; kakko and gyou23 draw here instead of on
    ''' img.
    ''' </summary>
    Dim img3 As New Bitmap(300, 600)
    Dim g3 As Graphics = Graphics.FromImage(img3)
    Dim img4 As New Bitmap(600, 600)
    Dim g4 As Graphics = Graphics.FromImage(img4)
    ''' <summary>
    ''' Scratch canvas for line figures. Zukei1 and Zukei2 wipe it to white and redraw, and the
    ''' layout-5 branch of Form33_Load stamps it onto img right after each call, before the next
    ''' figure overwrites it.
    ''' </summary>
    Dim pic As New Bitmap(600, 600)
    Dim pg As Graphics = Graphics.FromImage(pic)
    ''' <summary>
    ''' Font table. Form33_Load copies one of two trios into fonttype1 (body text), fonttype2 (small
    ''' digits) and fonttype3 (italic Latin letters): fntb, fnttb and fntccb when
    ''' Form31.RadioButton1 is checked, otherwise fnt, fntt and fntcc. fnt is also used directly for
    ''' problem numbers, sub-item labels and figure captions.
    ''' </summary>
    Dim fntcm As New Font("Times New Roman", 23)
    Dim fnts As New Font("ＭＳ Ｐ明朝", 16)
    Dim fnt As New Font("ＭＳ 明朝", 20)
    Dim fntn As New Font("ＭＳ 明朝", 20, FontStyle.Italic)
    Dim fnti As New Font("ＭＳ 明朝", 20, FontStyle.Italic)
    ''' <summary>
    ''' fntc sizes the single brace glyph that kakko and gkakko render before stretching it.
    ''' </summary>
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
    ''' pen1b draws fraction bars, radical overlines and arcs in the text routines; pen2b draws the
    ''' line figures in Zukei1 and Zukei2.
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
    ''' Per-problem data copied from Form31 on load, indices 1 to 100 only, so slot 0 keeps its
    ''' default. moniti holds vertical offsets within a band: in Form33_Load entry 1 places the
    ''' problem stem, entries 2 to 4 the three sub-items, and entries 5 to 7 the monkotas texts.
    ''' </summary>
    Public moniti() As Integer = New Integer(100) {}
    Public monkotas() As String = New String(100) {}
    ''' <summary>
    ''' mondai has slots up to 121, but Form33_Load copies only 1 to 100 and reads at most index 36
    ''' (33 + 3), so higher slots stay Nothing.
    ''' </summary>
    Public mondai() As String = New String(121) {}
    ''' <summary>
    ''' Layout selector copied from Form31.monnum. Values 1 to 4, 5 and 6 each choose a branch in
    ''' Form33_Load; any other value leaves the sheet blank except for the column divider.
    ''' </summary>
    Public monnum As Integer
    ''' <summary>
    ''' Active fonts for gyou2 and gyou23. They are Nothing until Form33_Load assigns them, so those
    ''' routines must not run before the load handler.
    ''' </summary>
    Dim fonttype1 As Font
    Dim fonttype2 As Font
    Dim fonttype3 As Font
    Public za() As String = New String(100) {}
    ''' <summary>
    ''' Counts the bytes stTarget takes in Shift_JIS. gyou2 and gyou23 compare this with the
    ''' character count to tell half-width characters (one byte) from full-width ones (two bytes);
    ''' for example "A" gives 1 and a kanji gives 2.
    ''' </summary>
    Public Shared Function LenB(stTarget As String) As Integer
        Return System.Text.Encoding.GetEncoding("Shift_JIS").GetByteCount(stTarget)
    End Function
    ''' <summary>
    ''' Returns the last iLength characters, or the whole string when it is shorter: sRight("abcde",
    ''' 2) is "de" and sRight("ab", 5) is "ab". An iLength of 0 yields an empty string.
    ''' </summary>
    Public Shared Function sRight(stTarget As String, iLength As Integer) As String
        If iLength <= stTarget.Length Then
            Return stTarget.Substring(stTarget.Length - iLength)
        Else
            Return stTarget
        End If
    End Function
    ''' <summary>
    ''' Returns the first iLength characters, or the whole string when it is shorter: sLeft("abcde",
    ''' 2) is "ab". An iLength of 0 yields an empty string.
    ''' </summary>
    Public Shared Function sLeft(stTarget As String, iLength As Integer) As String
        If iLength <= stTarget.Length Then
            Return stTarget.Substring(0, iLength)
        Else
            Return stTarget
        End If
    End Function

    ''' <summary>
    ''' Prints the sheet. The PrintPage handler is attached first, then the print dialog and the
    ''' page-setup dialog share the same PrintDocument, so both the printer choice and the margins
    ''' reach pd.
    ''' </summary>
    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        Dim pd As PrintDocument = New PrintDocument
        'PrintPageイベントのハンドラを登録
        AddHandler pd.PrintPage, AddressOf pd_PrintPage
        'PrintDialogオブジェクトの作成
        Dim dlg As PrintDialog = New PrintDialog()
        'ドキュメントの指定
        dlg.Document = pd
        'PageSetupDialogオブジェクトの作成
        Dim dlg2 As New PageSetupDialog
        'ドキュメントの指定
        dlg2.Document = pd
        'マージンの取得や設定をする
        dlg2.PageSettings.Margins.Top = 150
        ' Margins are in hundredths of an inch, so 150 gives 1.5 inches per side. They are set
        ' before the page-setup dialog opens, so it starts from these values and the user may
        ' still change them.
        dlg2.PageSettings.Margins.Bottom = 150
        dlg2.PageSettings.Margins.Right = 150
        dlg2.PageSettings.Margins.Left = 150

        'ダイアログを表示する
        If dlg.ShowDialog() = DialogResult.OK Then
            ' The print dialog comes first and the page-setup dialog second; cancelling either one
            ' skips printing entirely.
            If dlg2.ShowDialog() = DialogResult.OK Then
                pd.Print()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Draws the whole sheet on one page; nothing is split across pages.
    ''' </summary>
    Private Sub pd_PrintPage(ByVal sender As Object, ByVal e As System.Drawing.Printing.PrintPageEventArgs)

        ' MarginBounds is the page area inside the margins chosen above. DrawImage stretches the
        ' 1300×1935 img to fill that rectangle, so width and height scale separately when the
        ' rectangle's proportions differ from 0.672.
        Dim rec As Rectangle = e.MarginBounds
        e.Graphics.DrawImage(img, rec)
        e.HasMorePages = False '印刷するページがさらにあるか
    End Sub
    ''' <summary>
    ''' Draws a brace on img3 stretched to height bai. The glyph is rendered at fixed size into a
    ''' 30×60 white tile, then scaled to 30 wide by bai tall and placed 10 pixels left of and 13
    ''' pixels above (xx, yy). The tile is opaque, so its white background covers whatever lay under
    ''' that rectangle.
    ''' </summary>
    Sub kakko(xx As Integer, yy As Integer, bai As Integer)
        Dim img As New Bitmap(30, 60)
        Dim g2 As Graphics = Graphics.FromImage(img)
        g2.FillRectangle(Brushes.White, 0, 0, 30, 60)
        g2.DrawString("{", fntc, Brushes.Black, 0, 0)
        ' bai is the final height in pixels; for example 120 doubles the 60-pixel tile vertically
        ' while the width stays 30.
        g3.DrawImage(img, xx - 10, yy - 13, 30, bai)
        g2.Dispose()
        img.Dispose()
    End Sub
    ''' <summary>
    ''' Same brace drawing as kakko, but onto the main sheet through g.
    ''' </summary>
    Sub gkakko(xx As Integer, yy As Integer, bai As Integer)
        Dim img As New Bitmap(30, 60)
        Dim g2 As Graphics = Graphics.FromImage(img)
        g2.FillRectangle(Brushes.White, 0, 0, 30, 60)
        g2.DrawString("{", fntc, Brushes.Black, 0, 0)
        g.DrawImage(img, xx - 10, yy - 13, 30, bai)
        g2.Dispose()
        img.Dispose()
    End Sub

    Sub gyou2(xx As Integer, yy As Integer, st As String, su As Integer)
        Dim img As New Bitmap(50, 100)
        Dim g7 As Graphics = Graphics.FromImage(img)
        Dim yil As Integer
        Dim flg As Boolean = False
        ' CR is the line pitch in pixels added to yy at each wrap.
        Dim CR As Integer = 40
        Dim ok1 As String
        Dim ok2 As String
        Dim ok5, ok13, ok15 As Integer
        ' Text is drawn 12 pixels below the given y, which leaves room above for numerators and
        ' raised digits drawn at yy − 12.
        yy = 12 + yy
        yil = 0
        Dim yi = 0
        ' The pass count is fixed at the starting length, and every pass ends by removing the
        ' leading character of st, so the character being handled is always at position 1. Group
        ' markers eat several characters in one pass and append spaces so st never runs out; the
        ' spare passes at the end draw those spaces.
        For loop1 = 1 To st.Length
            ' Þ and Ý only switch flg on and off and draw nothing. flg lowers plain characters in
            ' fraction denominators by 4 pixels, so text between the two markers lines up with a
            ' radical drawn in a denominator.
            If Strings.Left(st, 1) = "Þ" Then
                flg = True
            Else
                If Strings.Left(st, 1) = "Ý" Then
                    flg = False
                Else
                    ' Letter branch: taken when the current character sorts at or after "a" and
                    ' the first loop1 characters of st sort before "{". The character is drawn in
                    ' fonttype3, 4 pixels higher than body text, and counts one unit.
                    If Strings.Left(st, 1) >= "a" And Strings.Left(st, loop1) < "{" Then
                        g.DrawString(Strings.Left(st, 1), fonttype3, Brushes.Black, xx + yil, yy - 6 + 2)
                        ' "m" and "w" get 22 pixels of advance instead of 15, giving those wider
                        ' letters more room.
                        If Strings.Left(st, 1) = "m" Or Strings.Left(st, 1) = "w" Then
                            yil = yil + 22
                        Else
                            yil = yil + 15
                        End If
                        yi = yi + 1
                    Else
                        ' ~ draws the digit 3 in the small fonttype2 at the body text's top edge,
                        ' so it sits high like an exponent, and advances 12 pixels.
                        If Strings.Left(st, 1) = "~" Then
                            g.DrawString("3", fonttype2, Brushes.Black, xx + yil + 3, yy)
                            yil = yil + 12
                            yi = yi + 1
                        Else
                            ' Í, Ì, Ú and Ù draw tall brackets. The glyph is drawn into the 50×100
                            ' white scratch bitmap and stretched to 50×200, doubling its height.
                            ' Opening marks sit 5 pixels right of the pen and advance 11; closing
                            ' marks sit 3 pixels right and advance 12 (14 − 5 + 3). The scratch
                            ' bitmap is opaque, so the 50×200 area it covers is painted white.
                            If Strings.Left(st, 1) = "Í" Then
                                g7.FillRectangle(Brushes.White, 0, 0, 50, 100)
                                g7.DrawString("(", fonttype1, Brushes.Black, -7, 0)
                                g.DrawImage(img, xx + yil + 5, yy - 12, 50, 200)
                                yil = yil + 11
                                yi = yi + 1
                            Else
                                If Strings.Left(st, 1) = "Ì" Then
                                    g7.FillRectangle(Brushes.White, 0, 0, 50, 100)
                                    g7.DrawString(")", fonttype1, Brushes.Black, -4, 0)
                                    g.DrawImage(img, xx + yil + 3, yy - 12, 50, 200)
                                    yil = yil + 14 - 5 + 3
                                    yi = yi + 1
                                Else
                                    If Strings.Left(st, 1) = "Ú" Then
                                        g7.FillRectangle(Brushes.White, 0, 0, 50, 100)
                                        g7.DrawString("{", fonttype1, Brushes.Black, -7, 0)
                                        g.DrawImage(img, xx + yil + 5, yy - 12, 50, 200)
                                        yil = yil + 11
                                        yi = yi + 1
                                    Else
                                        If Strings.Left(st, 1) = "Ù" Then
                                            g7.FillRectangle(Brushes.White, 0, 0, 50, 100)
                                            g7.DrawString("}", fonttype1, Brushes.Black, -4, 0)
                                            g.DrawImage(img, xx + yil + 3, yy - 12, 50, 200)
                                            yil = yil + 14 - 5 + 3
                                            yi = yi + 1
                                        Else
                                            ' &text& draws a radical. The marker is dropped, the
                                            ' text up to the next & becomes ok2, and st is cut so
                                            ' the closing & is the character removed at the end of
                                            ' this pass. A closing & must be present; without it
                                            ' IndexOf returns −1 and Strings.Left rejects a
                                            ' negative length.
                                            If Strings.Left(st, 1) = "&" Then
                                                ' This pass consumes ok2.Length + 2 characters but
                                                ' counts as one loop pass, so 3 spaces here and
                                                ' ok2.Length + 2 spaces below are appended to keep
                                                ' st from running out; they are later drawn as
                                                ' blanks.
                                                st = st.Remove(0, 1) + "   "
                                                Dim index As Integer = st.IndexOf("&")
                                                ok2 = Strings.Left(st, index)
                                                Dim spc As String = ""
                                                For i As Integer = 1 To ok2.Length + 2
                                                    spc = spc + " "
                                                Next
                                                st = st.Remove(0, index) + spc
                                                ' The √ goes 3 pixels right of the pen and the
                                                ' radicand 19 pixels further. The pen then moves
                                                ' ok2.Length × 16 + 24 and the overline covers the
                                                ' last ok2.Length × 16 of that; for a 2-character
                                                ' radicand the pen moves 56 pixels and the line runs
                                                ' from offset 24 to 56.
                                                g.DrawString("√", fonttype1, Brushes.Black, xx + yil + 3, yy)
                                                g.DrawString(ok2, fonttype1, Brushes.Black, xx + yil + 3 + 19, yy)
                                                yil = yil + ok2.Length * 16 + 24
                                                yi = yi + ok2.Length + 1
                                                g.DrawLine(pen1b, xx + yil - ok2.Length * 16, yy + 1, xx + yil, yy + 1)
                                            Else
                                                ' @text@ draws the enclosed text in a single
                                                ' DrawString call at 16 pixels per character, so no
                                                ' line break can fall inside it; parsing and padding
                                                ' work as in the & branch.
                                                If Strings.Left(st, 1) = "@" Then
                                                    st = st.Remove(0, 1) + "   "
                                                    Dim index As Integer = st.IndexOf("@")
                                                    ok2 = Strings.Left(st, index)
                                                    Dim spc As String = ""
                                                    For i As Integer = 1 To ok2.Length + 2
                                                        spc = spc + " "
                                                    Next
                                                    st = st.Remove(0, index) + spc
                                                    g.DrawString(ok2, fonttype1, Brushes.Black, xx + yil + 3, yy)
                                                    yil = yil + ok2.Length * 16
                                                    yi = yi + ok2.Length
                                                Else
                                                    ' ¢text¢ draws the text with a small arc above it.
                                                    ' After the pen advances ok2.Length × 16, the 24×10
                                                    ' ellipse box starts ok2.Length × 8 + 8 pixels back,
                                                    ' and the 185° to 355° sweep is its upper half. For
                                                    ' a 2-character text the box spans offsets 8 to 32,
                                                    ' near the middle of the 32-pixel text.
                                                    If Strings.Left(st, 1) = "¢" Then
                                                        st = st.Remove(0, 1) + "   "
                                                        Dim index As Integer = st.IndexOf("¢")
                                                        ok2 = Strings.Left(st, index)
                                                        Dim spc As String = ""
                                                        For i As Integer = 1 To ok2.Length + 2
                                                            spc = spc + " "
                                                        Next
                                                        st = st.Remove(0, index) + spc
                                                        g.DrawString(ok2, fonttype1, Brushes.Black, xx + yil + 3, yy)
                                                        yil = yil + ok2.Length * 16
                                                        yi = yi + ok2.Length
                                                        g.DrawArc(pen1b, xx + yil - ok2.Length * 8 - 8, yy - 2, 24, 10, 185, 170)
                                                    Else
                                                        ' Æ builds a plus-minus sign from a "+" and a "-"
                                                        ' drawn 10 pixels below it, advancing 17 pixels.
                                                        If Strings.Left(st, 1) = "Æ" Then
                                                            g.DrawString("+", fonttype1, Brushes.Black, xx + yil + 3, yy - 2)
                                                            g.DrawString("-", fonttype1, Brushes.Black, xx + yil + 3, yy + 8)
                                                            yil = yil + 17
                                                            yi = yi + 1
                                                        Else
                                                            ' ^ draws a small 2 at the body text's top edge,
                                                            ' like an exponent, and advances 12 pixels.
                                                            If Strings.Left(st, 1) = "^" Then
                                                                g.DrawString("2", fonttype2, Brushes.Black, xx + yil + 3, yy)
                                                                yil = yil + 12
                                                                yi = yi + 1
                                                            Else
                                                                ' Ò and Ó draw a small 2 or 3 a further 12 pixels
                                                                ' up, level with fraction numerators.
                                                                If Strings.Left(st, 1) = "Ò" Then
                                                                    g.DrawString("2", fonttype2, Brushes.Black, xx + yil + 3, yy - 12)
                                                                    yil = yil + 12
                                                                    yi = yi + 1
                                                                Else
                                                                    If Strings.Left(st, 1) = "Ó" Then
                                                                        g.DrawString("3", fonttype2, Brushes.Black, xx + yil + 3, yy - 12)
                                                                        yil = yil + 12
                                                                        yi = yi + 1
                                                                    Else
                                                                        ' #num/den# draws a stacked fraction. The marker is
                                                                        ' dropped, the text before / becomes ok1, the text
                                                                        ' after it up to the next # becomes ok2, and st is
                                                                        ' cut so the closing # is removed at the end of the
                                                                        ' pass. The numerator row is at yy − 12, the
                                                                        ' denominator 23 pixels lower and the bar at yy +
                                                                        ' 13; both / and the closing # must be present.
                                                                        If Strings.Left(st, 1) = "#" Then
                                                                            st = st.Remove(0, 1) + "  "
                                                                            Dim index As Integer = st.IndexOf("/")
                                                                            ok1 = Strings.Left(st, index)
                                                                            ' Long space padding, including a full-width space,
                                                                            ' refills st for the characters this pass consumes,
                                                                            ' as in the & branch.
                                                                            st = st.Remove(0, index + 1) + "                   　  "
                                                                            index = st.IndexOf("#")
                                                                            ok2 = Strings.Left(st, index)
                                                                            st = st.Remove(0, index) + "                    　 "
                                                                            yil = yil + 2
                                                                            ' A numerator of "0" is drawn as a plain 0 and the
                                                                            ' denominator is ignored, so #0/1# also prints 0.
                                                                            ' Otherwise a denominator of "1" draws the numerator
                                                                            ' inline at normal height, so #5/1# prints just 5.
                                                                            If ok1 = "0" Then
                                                                                g.DrawString("0", fonttype1, Brushes.Black, xx + yil, yy)
                                                                                yil = yil + 15
                                                                                yi = yi + 1
                                                                            Else
                                                                                If ok2 = "1" Then
                                                                                    g.DrawString(ok1, fonttype1, Brushes.Black, xx + yil, yy)
                                                                                    ' With a denominator of 1 the numerator advances 15
                                                                                    ' pixels and one unit per character.
                                                                                    yil = yil + ok1.Length * 15
                                                                                    yi = yi + ok1.ToString.Length
                                                                                Else
                                                                                    ' Numerator shorter than denominator: the bar is
                                                                                    ' sized from the denominator and the numerator is
                                                                                    ' shifted right by del to centre it. Lengths include
                                                                                    ' marker characters, so √ counts as one.
                                                                                    If ok1.ToString.Length < ok2.ToString.Length Then
                                                                                        ' In VB, -- is two unary minus signs, so del is the
                                                                                        ' length difference times 7: a 1-character numerator
                                                                                        ' over a 3-character denominator gives del = 14,
                                                                                        ' half of two 14-pixel character steps.
                                                                                        Dim del As Integer = --(ok2.ToString.Length - ok1.ToString.Length) * 7
                                                                                        Dim x As Integer = xx + yil + 5
                                                                                        ' ok5 becomes 6 once a √ appears in the numerator.
                                                                                        ' ok6 and ok13 record where the radicand starts,
                                                                                        ' ok15 how many characters run from the √ to the
                                                                                        ' end, and ok7 where a later + or - sign starts, so
                                                                                        ' the overline can end there.
                                                                                        ok5 = 0
                                                                                        Dim ok6 As Integer = 0
                                                                                        Dim ok7 As Integer = 0
                                                                                        Dim ok11 As Integer = 0
                                                                                        ok13 = 0
                                                                                        For loop2 = 0 To ok1.Length - 1
                                                                                            ' A √ in the numerator is drawn at the pen and moves
                                                                                            ' it 17 pixels; the radicand starts at the new
                                                                                            ' position.
                                                                                            If ok1.Substring(loop2, 1) = "√" Then
                                                                                                g.DrawString("√", fonttype1, Brushes.Black, x + del, yy - 12)
                                                                                                ok6 = x + 15 + 5
                                                                                                x = x + 15 + 2
                                                                                                ok5 = 6
                                                                                                ok11 = 2
                                                                                                ok13 = x
                                                                                                ok15 = ok1.Length - ok1.IndexOf("√")
                                                                                            Else
                                                                                                ' Æ, ^ and letters inside the numerator follow the
                                                                                                ' inline rules on the numerator row, advancing 14,
                                                                                                ' 10 and 14 pixels.
                                                                                                If ok1.Substring(loop2, 1) = "Æ" Then
                                                                                                    g.DrawString("+", fonttype1, Brushes.Black, x + del, yy - 14)
                                                                                                    g.DrawString("-", fonttype1, Brushes.Black, x + del, yy - 4)
                                                                                                    x = x + 14
                                                                                                Else
                                                                                                    If ok1.Substring(loop2, 1) = "^" Then
                                                                                                        g.DrawString("2", fonttype2, Brushes.Black, x + del + 4, yy - 12)
                                                                                                        x = x + 10
                                                                                                    Else
                                                                                                        If ok1.Substring(loop2, 1) >= "a" And ok1.Substring(loop2, 1) <= "z" Then
                                                                                                            g.DrawString(ok1.Substring(loop2, 1), fonttype3, Brushes.Black, x + del, yy - 12 - 5 + 2)
                                                                                                        Else
                                                                                                            ' Other numerator characters use fonttype1 at yy −
                                                                                                            ' 12; letters use fonttype3 and sit 3 pixels higher.
                                                                                                            g.DrawString(ok1.Substring(loop2, 1), fonttype1, Brushes.Black, x + del, yy - 12)
                                                                                                        End If
                                                                                                        x = x + 14
                                                                                                    End If
                                                                                                End If
                                                                                            End If
                                                                                            ' After a √, each literal + or - marks the overline
                                                                                            ' end. x has already moved 14 past the sign, so ok7
                                                                                            ' = x − 9 lands 5 pixels into it; only the last such
                                                                                            ' sign counts.
                                                                                            If ok5 = 6 Then
                                                                                                If ok1.Substring(loop2, 1) = "+" Or ok1.Substring(loop2, 1) = "-" Then
                                                                                                    ok7 = x + 5 - 14
                                                                                                End If
                                                                                            End If
                                                                                        Next
                                                                                        ' Overline over the radicand at yy − 11. It ends at
                                                                                        ' the recorded sign, or else spans 15 pixels per
                                                                                        ' character from the √ onward minus 7: for ok1 =
                                                                                        ' "√3", ok15 = 2 and the line runs 23 pixels from
                                                                                        ' the radicand start, both ends shifted by del.
                                                                                        If ok1.IndexOf("√") >= 0 Then
                                                                                            g.DrawLine(pen1b, ok13 + del, yy - 11, If(ok7 > 0, ok7 + del, ok13 + del + 15 * ok15 - 7), yy - 11)
                                                                                        End If
                                                                                        ' Denominator characters sit on a fixed 15-pixel
                                                                                        ' grid from the fraction's left edge, 23 pixels
                                                                                        ' below the numerator row.
                                                                                        For loop2 = 0 To ok2.Length - 1
                                                                                            If ok2.Substring(loop2, 1) >= "a" And ok2.Substring(loop2, 1) <= "z" Then
                                                                                                g.DrawString(ok2.Substring(loop2, 1), fonttype3, Brushes.Black, xx + yil + 5 + 15 * loop2, 23 + yy - 12 - 5 + 2)
                                                                                            Else
                                                                                                If ok2.Substring(loop2, 1) = "^" Then
                                                                                                    g.DrawString("2", fonttype2, Brushes.Black, xx + yil + 5 + 15 * loop2, 23 + yy - 12 + 2)
                                                                                                Else
                                                                                                    ' ß and á draw a √ in the denominator, 4 pixels
                                                                                                    ' below plain denominator text, with an overline 10
                                                                                                    ' or 25 pixels long starting one grid step later.
                                                                                                    ' Both set flg, so later denominator characters drop
                                                                                                    ' 4 pixels to sit under that line; flg stays set for
                                                                                                    ' the rest of this call unless a later Ý clears it.
                                                                                                    If ok2.Substring(loop2, 1) = "ß" Then
                                                                                                        g.DrawString("√", fonttype1, Brushes.Black, xx + yil + 5 + 15 * loop2, 23 + yy - 8)
                                                                                                        flg = True
                                                                                                        g.DrawLine(pen1b, xx + yil + 15 + 15 * (loop2 + 1), 25 + yy - 9, xx + yil + 15 + 15 * (loop2 + 1) + 10, 25 + yy - 9)
                                                                                                    Else
                                                                                                        If ok2.Substring(loop2, 1) = "á" Then
                                                                                                            g.DrawString("√", fonttype1, Brushes.Black, xx + yil + 5 + 15 * loop2, 23 + yy - 8)
                                                                                                            flg = True
                                                                                                            g.DrawLine(pen1b, xx + yil + 15 + 15 * (loop2 + 1), 25 + yy - 9, xx + yil + 15 + 15 * (loop2 + 1) + 25, 25 + yy - 9)
                                                                                                        Else
                                                                                                            If flg = False Then
                                                                                                                g.DrawString(ok2.Substring(loop2, 1), fonttype1, Brushes.Black, xx + yil + 5 + 15 * loop2, 23 + yy - 12)
                                                                                                            Else
                                                                                                                g.DrawString(ok2.Substring(loop2, 1), fonttype1, Brushes.Black, xx + yil + 5 + 15 * loop2, 23 + yy - 8)
                                                                                                            End If
                                                                                                        End If
                                                                                                    End If
                                                                                                End If
                                                                                            End If
                                                                                        Next
                                                                                        ' Bar length comes from the denominator: aa = length
                                                                                        ' × 13 + 5, the bar runs from offset 5 to aa + 13,
                                                                                        ' and the pen moves aa + 12. For a 2-character
                                                                                        ' denominator aa = 31, the bar spans 5 to 44 and the
                                                                                        ' pen moves 43; the fraction adds length + 1 units
                                                                                        ' toward the wrap limit.
                                                                                        Dim aa As Integer = ok2.ToString.Length * 13 + 5
                                                                                        g.DrawLine(pen1b, xx + yil + 5, 25 + yy - 12, xx + yil + aa + 13, 25 + yy - 12)
                                                                                        yil = yil + aa + 7 + 5
                                                                                        yi = yi + ok2.ToString.Length + 1
                                                                                    Else
                                                                                        ' Numerator at least as long as the denominator: the
                                                                                        ' numerator starts at the left edge and the
                                                                                        ' denominator shifts right by del, plus ok11 = 2
                                                                                        ' when the numerator holds a √. Equal lengths give
                                                                                        ' del = 0.
                                                                                        Dim del As Integer = --(ok1.ToString.Length - ok2.ToString.Length) * 7
                                                                                        Dim x As Integer = xx + yil + 5
                                                                                        ok5 = 0
                                                                                        Dim ok6 As Integer = 0
                                                                                        Dim ok7 As Integer = 0
                                                                                        Dim ok11 As Integer = 0
                                                                                        ok13 = 0
                                                                                        For loop2 = 0 To ok1.Length - 1
                                                                                            If ok1.Substring(loop2, 1) = "√" Then
                                                                                                g.DrawString("√", fonttype1, Brushes.Black, x, yy - 12)
                                                                                                ok6 = x + 15 + 5
                                                                                                x = x + 15 + 2
                                                                                                ok5 = 6
                                                                                                ok11 = 2
                                                                                            Else
                                                                                                If ok1.Substring(loop2, 1) = "Æ" Then
                                                                                                    g.DrawString("+", fonttype1, Brushes.Black, x, yy - 14)
                                                                                                    g.DrawString("-", fonttype1, Brushes.Black, x, yy - 4)
                                                                                                    x = x + 14
                                                                                                Else
                                                                                                    If ok1.Substring(loop2, 1) = "^" Then
                                                                                                        g.DrawString("2", fonttype2, Brushes.Black, x + 4, yy - 12)
                                                                                                        x = x + 10
                                                                                                    Else
                                                                                                        If ok1.Substring(loop2, 1) >= "a" And ok1.Substring(loop2, 1) <= "z" Then
                                                                                                            g.DrawString(ok1.Substring(loop2, 1), fonttype3, Brushes.Black, x, yy - 12 - 5 + 2)
                                                                                                        Else
                                                                                                            g.DrawString(ok1.Substring(loop2, 1), fonttype1, Brushes.Black, x, yy - 12)
                                                                                                        End If
                                                                                                        x = x + 14
                                                                                                    End If
                                                                                                End If
                                                                                            End If
                                                                                            If ok5 = 6 Then
                                                                                                If ok1.Substring(loop2, 1) = "+" Or ok1.Substring(loop2, 1) = "-" Then
                                                                                                    ok7 = x + 5 - 14
                                                                                                End If
                                                                                            End If
                                                                                        Next
                                                                                        ' With a √ in the numerator, the overline starts at
                                                                                        ' ok6 and runs to 5 pixels past the last numerator
                                                                                        ' character, or stops at the last + or - found after
                                                                                        ' the √ when that sign lies before the end.
                                                                                        If ok5 = 6 Then
                                                                                            ok13 = x + 5
                                                                                            If ok13 > ok7 And ok7 > 0 Then
                                                                                                g.DrawLine(pen1b, ok6, yy - 11, ok7, yy - 11)
                                                                                            Else
                                                                                                g.DrawLine(pen1b, ok6, yy - 11, ok13, yy - 11)
                                                                                            End If
                                                                                        End If
                                                                                        ' Denominator characters use the 15-pixel grid
                                                                                        ' shifted by del and ok11; ß, á and flg act as in
                                                                                        ' the shorter-numerator branch.
                                                                                        For loop2 = 0 To ok2.Length - 1
                                                                                            If ok2.Substring(loop2, 1) >= "a" And ok2.Substring(loop2, 1) <= "z" Then
                                                                                                g.DrawString(ok2.Substring(loop2, 1), fonttype3, Brushes.Black, xx + yil + 5 + del + ok11 + 15 * loop2, 23 + yy - 12 - 5 + 2)
                                                                                            Else
                                                                                                If ok2.Substring(loop2, 1) = "^" Then
                                                                                                    g.DrawString("2", fonttype2, Brushes.Black, xx + yil + 5 + del + ok11 + 15 * loop2, 23 + yy - 12 + 2)
                                                                                                Else
                                                                                                    If ok2.Substring(loop2, 1) = "ß" Then
                                                                                                        g.DrawString("√", fonttype1, Brushes.Black, xx + yil + 5 + del + ok11 + 15 * loop2, 23 + yy - 8)
                                                                                                        flg = True
                                                                                                        g.DrawLine(pen1b, xx + yil + 15 + del + ok11 + 15 * (loop2 + 1), 25 + yy - 9, xx + yil + 15 + del + ok11 + 15 * (loop2 + 1) + 10, 25 + yy - 9)
                                                                                                    Else
                                                                                                        If ok2.Substring(loop2, 1) = "á" Then
                                                                                                            g.DrawString("√", fonttype1, Brushes.Black, xx + yil + 5 + del + ok11 + 15 * loop2, 23 + yy - 8)
                                                                                                            flg = True
                                                                                                            g.DrawLine(pen1b, xx + yil + 15 + del + ok11 + 15 * (loop2 + 1), 25 + yy - 9, xx + yil + 15 + del + ok11 + 15 * (loop2 + 1) + 25, 25 + yy - 9)
                                                                                                        Else
                                                                                                            If flg = False Then
                                                                                                                g.DrawString(ok2.Substring(loop2, 1), fonttype1, Brushes.Black, xx + yil + 5 + del + ok11 + 15 * loop2, 23 + yy - 12)
                                                                                                            Else
                                                                                                                g.DrawString(ok2.Substring(loop2, 1), fonttype1, Brushes.Black, xx + yil + 5 + del + ok11 + 15 * loop2, 23 + yy - 8)
                                                                                                            End If
                                                                                                        End If
                                                                                                    End If
                                                                                                End If
                                                                                            End If
                                                                                        Next
                                                                                        ' Bar length follows the numerator: aa = length × 14
                                                                                        ' + 5 and the bar reaches aa + 7 + ok5, so a √
                                                                                        ' widens it by 6. For "15" over "4" without √, del =
                                                                                        ' 7, aa = 33, the bar spans offsets 5 to 40, the
                                                                                        ' denominator starts at 12 and the pen moves 40.
                                                                                        Dim aa As Integer = ok1.ToString.Length * 14 + 5
                                                                                        g.DrawLine(pen1b, xx + yil + 5, 25 + yy - 12, xx + yil + aa + 7 + ok5, 25 + yy - 12)
                                                                                        yil = yil + aa + 7 + 5 + ok5 - 5
                                                                                        yi = yi + ok1.ToString.Length + 1
                                                                                    End If
                                                                                End If
                                                                            End If
                                                                        Else
                                                                            ' Any other character is drawn in fonttype1 at the
                                                                            ' pen. Its advance follows its Shift_JIS byte count:
                                                                            ' one byte means half-width, 14 pixels and 1 unit;
                                                                            ' more bytes mean full-width, 28 pixels and 2 units,
                                                                            ' except the degree sign, which takes 12 pixels but
                                                                            ' still counts 2.
                                                                            g.DrawString(Strings.Left(st, 1), fonttype1, Brushes.Black, xx + yil, yy)
                                                                            If Strings.Left(st, 1).Length = LenB(Strings.Left(st, 1)) Then
                                                                                yil = yil + 14
                                                                                yi = yi + 1
                                                                            Else
                                                                                If Strings.Left(st, 1) = "°" Then
                                                                                    yil = yil + 12
                                                                                Else
                                                                                    yil = yil + 28
                                                                                End If
                                                                                yi = yi + 2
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
            ' Line-break check after every pass. With su = 18 a line ends once 36 units are used
            ' or the pen is past 486 pixels; the next line starts 40 pixels lower at the left
            ' margin.
            If yi >= su * 2 Or yil > 27 * su Then
                ' If the next character is a comma or full stop (full- or half-width), it is drawn
                ' at the end of the current line so it never opens a new one. Removing the current
                ' character here and the punctuation at the end of the pass skips both, and the
                ' appended space keeps st long enough for the remaining passes.
                If Mid(st, 2, 1) = "。" Or Mid(st, 2, 1) = "，" Or Mid(st, 2, 1) = "," Or Mid(st, 2, 1) = "｡" Then
                    g.DrawString(Mid(st, 2, 1), fonttype1, Brushes.Black, xx + yil, yy)
                    st = st + " "
                    st = st.Remove(0, 1)
                End If
                Dim xy As Integer = yil
                yi = 0
                yy = yy + CR
                yil = 0
            End If
            ' Drops the character just handled, or a group's closing marker, so the next pass sees
            ' the following character at position 1.
            st = st.Remove(0, 1)
        Next
        ' Only the local scratch bitmap and its Graphics are released; g and img stay alive for
        ' later drawing.
        g7.Dispose()
        img.Dispose()
    End Sub
    ''' <summary>
    ''' Same markup renderer as gyou2 but drawing onto img3 through g3. It has no Þ/Ý switch and no
    ''' ß or á handling in denominators, so those characters are drawn as ordinary text, and its
    ''' letter test checks the single current character against a to z.
    ''' </summary>
    Sub gyou23(xx As Integer, yy As Integer, st As String, su As Integer)
        Dim img As New Bitmap(50, 100)
        Dim g7 As Graphics = Graphics.FromImage(img)
        Dim yil As Integer
        Dim CR As Integer = 40
        Dim ok1 As String
        Dim ok2 As String
        Dim ok5, ok13 As Integer
        yy = 12 + yy
        yil = 0
        Dim yi = 0
        For loop1 = 1 To st.Length
            If Strings.Left(st, 1) >= "a" And Strings.Left(st, 1) <= "z" Then
                g3.DrawString(Strings.Left(st, 1), fonttype3, Brushes.Black, xx + yil, yy - 6 + 2)
                If Strings.Left(st, 1) = "m" Or Strings.Left(st, 1) = "w" Then
                    yil = yil + 22
                Else
                    yil = yil + 15
                End If
                yi = yi + 1
            Else
                If Strings.Left(st, 1) = "~" Then
                    g3.DrawString("3", fonttype2, Brushes.Black, xx + yil + 3, yy)
                    yil = yil + 12
                    yi = yi + 1
                Else
                    ' Bracket markers behave as in gyou2, drawing onto img3.
                    If Strings.Left(st, 1) = "Í" Then
                        g7.FillRectangle(Brushes.White, 0, 0, 50, 100)
                        g7.DrawString("(", fonttype1, Brushes.Black, -7, 0)
                        g3.DrawImage(img, xx + yil + 5, yy - 12, 50, 200)
                        yil = yil + 11
                        yi = yi + 1
                    Else
                        If Strings.Left(st, 1) = "Ì" Then
                            g7.FillRectangle(Brushes.White, 0, 0, 50, 100)
                            g7.DrawString(")", fonttype1, Brushes.Black, -4, 0)
                            g3.DrawImage(img, xx + yil + 3, yy - 12, 50, 200)
                            yil = yil + 14 - 5 + 3
                            yi = yi + 1
                        Else
                            If Strings.Left(st, 1) = "Ú" Then
                                g7.FillRectangle(Brushes.White, 0, 0, 50, 100)
                                g7.DrawString("{", fonttype1, Brushes.Black, -7, 0)
                                g3.DrawImage(img, xx + yil + 5, yy - 12, 50, 200)
                                yil = yil + 11
                                yi = yi + 1
                            Else
                                If Strings.Left(st, 1) = "Ù" Then
                                    g7.FillRectangle(Brushes.White, 0, 0, 50, 100)
                                    g7.DrawString("}", fonttype1, Brushes.Black, -4, 0)
                                    g3.DrawImage(img, xx + yil + 3, yy - 12, 50, 200)
                                    yil = yil + 14 - 5 + 3
                                    yi = yi + 1
                                Else
                                    ' The &, @ and ¢ groups are parsed, padded and measured
                                    ' exactly as in gyou2.
                                    If Strings.Left(st, 1) = "&" Then
                                        st = st.Remove(0, 1) + "   "
                                        Dim index As Integer = st.IndexOf("&")
                                        ok2 = Strings.Left(st, index)
                                        Dim spc As String = ""
                                        For i As Integer = 1 To ok2.Length + 2
                                            spc = spc + " "
                                        Next
                                        st = st.Remove(0, index) + spc
                                        g3.DrawString("√", fonttype1, Brushes.Black, xx + yil + 3, yy)
                                        g3.DrawString(ok2, fonttype1, Brushes.Black, xx + yil + 3 + 19, yy)
                                        yil = yil + ok2.Length * 16 + 24
                                        yi = yi + ok2.Length + 1
                                        g3.DrawLine(pen1b, xx + yil - ok2.Length * 16, yy + 1, xx + yil, yy + 1)
                                    Else
                                        If Strings.Left(st, 1) = "@" Then
                                            st = st.Remove(0, 1) + "   "
                                            Dim index As Integer = st.IndexOf("@")
                                            ok2 = Strings.Left(st, index)
                                            Dim spc As String = ""
                                            For i As Integer = 1 To ok2.Length + 2
                                                spc = spc + " "
                                            Next
                                            st = st.Remove(0, index) + spc
                                            g3.DrawString(ok2, fonttype1, Brushes.Black, xx + yil + 3, yy)
                                            yil = yil + ok2.Length * 16
                                            yi = yi + ok2.Length
                                        Else
                                            If Strings.Left(st, 1) = "¢" Then
                                                st = st.Remove(0, 1) + "   "
                                                Dim index As Integer = st.IndexOf("¢")
                                                ok2 = Strings.Left(st, index)
                                                Dim spc As String = ""
                                                For i As Integer = 1 To ok2.Length + 2
                                                    spc = spc + " "
                                                Next
                                                st = st.Remove(0, index) + spc
                                                g3.DrawString(ok2, fonttype1, Brushes.Black, xx + yil + 3, yy)
                                                yil = yil + ok2.Length * 16
                                                yi = yi + ok2.Length
                                                g3.DrawArc(pen1b, xx + yil - ok2.Length * 8 - 8, yy - 2, 24, 10, 185, 170)
                                            Else
                                                If Strings.Left(st, 1) = "Æ" Then
                                                    g3.DrawString("+", fonttype1, Brushes.Black, xx + yil + 3, yy - 2)
                                                    g3.DrawString("-", fonttype1, Brushes.Black, xx + yil + 3, yy + 8)
                                                    yil = yil + 17
                                                    yi = yi + 1
                                                Else
                                                    If Strings.Left(st, 1) = "^" Then
                                                        g3.DrawString("2", fonttype2, Brushes.Black, xx + yil + 3, yy)
                                                        yil = yil + 12
                                                        yi = yi + 1
                                                    Else
                                                        If Strings.Left(st, 1) = "Ò" Then
                                                            g3.DrawString("2", fonttype2, Brushes.Black, xx + yil + 3, yy - 12)
                                                            yil = yil + 12
                                                            yi = yi + 1
                                                        Else
                                                            If Strings.Left(st, 1) = "Ó" Then
                                                                g3.DrawString("3", fonttype2, Brushes.Black, xx + yil + 3, yy - 12)
                                                                yil = yil + 12
                                                                yi = yi + 1
                                                            Else
                                                                ' Fraction parsing, offsets, bar widths and padding
                                                                ' follow gyou2's # branch.
                                                                If Strings.Left(st, 1) = "#" Then
                                                                    st = st.Remove(0, 1) + "  "
                                                                    Dim index As Integer = st.IndexOf("/")
                                                                    ok1 = Strings.Left(st, index)
                                                                    st = st.Remove(0, index + 1) + "                   　  "
                                                                    index = st.IndexOf("#")
                                                                    ok2 = Strings.Left(st, index)
                                                                    st = st.Remove(0, index) + "                    　 "
                                                                    yil = yil + 2
                                                                    If ok1 = "0" Then
                                                                        g3.DrawString("0", fonttype1, Brushes.Black, xx + yil, yy)
                                                                        yil = yil + 15
                                                                        yi = yi + 1
                                                                    Else
                                                                        If ok2 = "1" Then
                                                                            g3.DrawString(ok1, fonttype1, Brushes.Black, xx + yil, yy)
                                                                            yil = yil + ok1.Length * 15
                                                                            yi = yi + ok1.ToString.Length
                                                                        Else
                                                                            ' The numerator is centred over a longer denominator
                                                                            ' by del, as in gyou2.
                                                                            If ok1.ToString.Length < ok2.ToString.Length Then
                                                                                Dim del As Integer = --(ok2.ToString.Length - ok1.ToString.Length) * 7
                                                                                Dim x As Integer = xx + yil + 5
                                                                                ok5 = 0
                                                                                Dim ok6 As Integer = 0
                                                                                Dim ok7 As Integer = 0
                                                                                Dim ok11 As Integer = 0
                                                                                ok13 = 0
                                                                                For loop2 = 0 To ok1.Length - 1
                                                                                    If ok1.Substring(loop2, 1) = "√" Then
                                                                                        g3.DrawString("√", fonttype1, Brushes.Black, x + del, yy - 12)
                                                                                        ok6 = x + 15 + 5
                                                                                        x = x + 15 + 2
                                                                                        ok5 = 6
                                                                                        ok11 = 2
                                                                                    Else
                                                                                        If ok1.Substring(loop2, 1) = "Æ" Then
                                                                                            g3.DrawString("+", fonttype1, Brushes.Black, x + del, yy - 14)
                                                                                            g3.DrawString("-", fonttype1, Brushes.Black, x + del, yy - 4)
                                                                                            x = x + 14
                                                                                        Else
                                                                                            If ok1.Substring(loop2, 1) = "^" Then
                                                                                                g3.DrawString("2", fonttype2, Brushes.Black, x + del + 4, yy - 12)
                                                                                                x = x + 10
                                                                                            Else
                                                                                                If ok1.Substring(loop2, 1) >= "a" And ok1.Substring(loop2, 1) <= "z" Then
                                                                                                    g3.DrawString(ok1.Substring(loop2, 1), fonttype3, Brushes.Black, x + del, yy - 12 - 5 + 2)
                                                                                                Else
                                                                                                    g3.DrawString(ok1.Substring(loop2, 1), fonttype1, Brushes.Black, x + del, yy - 12)
                                                                                                End If
                                                                                                x = x + 14
                                                                                            End If
                                                                                        End If
                                                                                    End If
                                                                                    If ok5 = 6 Then
                                                                                        If ok1.Substring(loop2, 1) = "+" Or ok1.Substring(loop2, 1) = "-" Then
                                                                                            ok7 = x + 5 - 14
                                                                                        End If
                                                                                    End If
                                                                                Next
                                                                                ' ok6 − 3 equals the position right after the √
                                                                                ' step, the same start gyou2 records in ok13, so
                                                                                ' this overline matches gyou2's.
                                                                                If ok1.IndexOf("√") >= 0 Then
                                                                                    g3.DrawLine(pen1b, ok6 - 3 + del, yy - 11, If(ok7 > 0, ok7 + del, ok6 - 3 + del + 15 * (ok1.Length - ok1.IndexOf("√")) - 7), yy - 11)
                                                                                End If
                                                                                ' Denominator characters here cover only letters, ^
                                                                                ' and plain text, on the 15-pixel grid.
                                                                                For loop2 = 0 To ok2.Length - 1
                                                                                    If ok2.Substring(loop2, 1) >= "a" And ok2.Substring(loop2, 1) <= "z" Then
                                                                                        g3.DrawString(ok2.Substring(loop2, 1), fonttype3, Brushes.Black, xx + yil + 5 + 15 * loop2, 23 + yy - 12 - 5 + 2)
                                                                                    Else
                                                                                        If ok2.Substring(loop2, 1) = "^" Then
                                                                                            g3.DrawString("2", fonttype2, Brushes.Black, xx + yil + 5 + 15 * loop2, 23 + yy - 12 + 2)
                                                                                        Else
                                                                                            g3.DrawString(ok2.Substring(loop2, 1), fonttype1, Brushes.Black, xx + yil + 5 + 15 * loop2, 23 + yy - 12)
                                                                                        End If
                                                                                    End If
                                                                                Next
                                                                                Dim aa As Integer = ok2.ToString.Length * 13 + 5
                                                                                g3.DrawLine(pen1b, xx + yil + 5, 25 + yy - 12, xx + yil + aa + 13, 25 + yy - 12)
                                                                                yil = yil + aa + 7 + 5
                                                                                yi = yi + ok2.ToString.Length + 1
                                                                            Else
                                                                                Dim del As Integer = --(ok1.ToString.Length - ok2.ToString.Length) * 7
                                                                                Dim x As Integer = xx + yil + 5
                                                                                ok5 = 0
                                                                                Dim ok6 As Integer = 0
                                                                                Dim ok7 As Integer = 0
                                                                                Dim ok11 As Integer = 0
                                                                                ok13 = 0
                                                                                For loop2 = 0 To ok1.Length - 1
                                                                                    If ok1.Substring(loop2, 1) = "√" Then
                                                                                        g3.DrawString("√", fonttype1, Brushes.Black, x, yy - 12)
                                                                                        ok6 = x + 15 + 5
                                                                                        x = x + 15 + 2
                                                                                        ok5 = 6
                                                                                        ok11 = 2
                                                                                    Else
                                                                                        If ok1.Substring(loop2, 1) = "Æ" Then
                                                                                            g3.DrawString("+", fonttype1, Brushes.Black, x, yy - 14)
                                                                                            g3.DrawString("-", fonttype1, Brushes.Black, x, yy - 4)
                                                                                            x = x + 14
                                                                                        Else
                                                                                            If ok1.Substring(loop2, 1) = "^" Then
                                                                                                g3.DrawString("2", fonttype2, Brushes.Black, x + 4, yy - 12)
                                                                                                x = x + 10
                                                                                            Else
                                                                                                If ok1.Substring(loop2, 1) >= "a" And ok1.Substring(loop2, 1) <= "z" Then
                                                                                                    g3.DrawString(ok1.Substring(loop2, 1), fonttype3, Brushes.Black, x, yy - 12 - 5 + 2)
                                                                                                Else
                                                                                                    g3.DrawString(ok1.Substring(loop2, 1), fonttype1, Brushes.Black, x, yy - 12)
                                                                                                End If
                                                                                                x = x + 14
                                                                                            End If
                                                                                        End If
                                                                                    End If
                                                                                    If ok5 = 6 Then
                                                                                        If ok1.Substring(loop2, 1) = "+" Or ok1.Substring(loop2, 1) = "-" Then
                                                                                            ok7 = x + 5 - 14
                                                                                        End If
                                                                                    End If
                                                                                Next
                                                                                ' Overline rule as in gyou2's longer-numerator
                                                                                ' branch.
                                                                                If ok5 = 6 Then
                                                                                    ok13 = x + 5
                                                                                    If ok13 > ok7 And ok7 > 0 Then
                                                                                        g3.DrawLine(pen1b, ok6, yy - 11, ok7, yy - 11)
                                                                                    Else
                                                                                        g3.DrawLine(pen1b, ok6, yy - 11, ok13, yy - 11)
                                                                                    End If
                                                                                End If
                                                                                For loop2 = 0 To ok2.Length - 1
                                                                                    If ok2.Substring(loop2, 1) >= "a" And ok2.Substring(loop2, 1) <= "z" Then
                                                                                        g3.DrawString(ok2.Substring(loop2, 1), fonttype3, Brushes.Black, xx + yil + 5 + del + ok11 + 15 * loop2, 23 + yy - 12 - 5 + 2)
                                                                                    Else
                                                                                        If ok2.Substring(loop2, 1) = "^" Then
                                                                                            g3.DrawString("2", fonttype2, Brushes.Black, xx + yil + 5 + del + ok11 + 15 * loop2, 23 + yy - 12 + 2)
                                                                                        Else
                                                                                            g3.DrawString(ok2.Substring(loop2, 1), fonttype1, Brushes.Black, xx + yil + 5 + del + ok11 + 15 * loop2, 23 + yy - 12)
                                                                                        End If
                                                                                    End If
                                                                                Next
                                                                                ' Bar and pen advance as in gyou2: length × 14 + 5,
                                                                                ' plus 6 when the numerator holds a √.
                                                                                Dim aa As Integer = ok1.ToString.Length * 14 + 5
                                                                                g3.DrawLine(pen1b, xx + yil + 5, 25 + yy - 12, xx + yil + aa + 7 + ok5, 25 + yy - 12)
                                                                                yil = yil + aa + 7 + 5 + ok5 - 5
                                                                                yi = yi + ok1.ToString.Length + 1
                                                                            End If
                                                                        End If
                                                                    End If
                                                                Else
                                                                    ' Default character handling matches gyou2: the
                                                                    ' Shift_JIS byte count picks a 14- or 28-pixel
                                                                    ' advance, with 12 pixels for the degree sign.
                                                                    g3.DrawString(Strings.Left(st, 1), fonttype1, Brushes.Black, xx + yil, yy)
                                                                    If Strings.Left(st, 1).Length = LenB(Strings.Left(st, 1)) Then
                                                                        yil = yil + 14
                                                                        yi = yi + 1
                                                                    Else
                                                                        If Strings.Left(st, 1) = "°" Then
                                                                            yil = yil + 12
                                                                        Else
                                                                            yil = yil + 28
                                                                        End If
                                                                        yi = yi + 2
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
            ' Same wrap and trailing-punctuation rule as gyou2.
            If yi >= su * 2 Or yil > 27 * su Then
                If Mid(st, 2, 1) = "。" Or Mid(st, 2, 1) = "，" Or Mid(st, 2, 1) = "," Or Mid(st, 2, 1) = "｡" Then
                    g3.DrawString(Mid(st, 2, 1), fonttype1, Brushes.Black, xx + yil, yy)
                    st = st + " "
                    st = st.Remove(0, 1)
                End If
                Dim xy As Integer = yil
                yi = 0
                yy = yy + CR
                yil = 0
            End If
            st = st.Remove(0, 1)
        Next
        g7.Dispose()
        img.Dispose()
    End Sub
    ''' <summary>
    ''' Clicking the preview asks for confirmation and, on Yes, puts the preview bitmap (the scaled
    ''' canvas, not the full-size img) on the clipboard.
    ''' </summary>
    Private Sub PictureBox1_MouseClick(sender As Object, e As MouseEventArgs) Handles PictureBox1.MouseClick
        Dim number As DialogResult = MessageBox.Show("クリックボードにコピーしますか？", "",
      MessageBoxButtons.YesNo, MessageBoxIcon.Information)
        If number = DialogResult.Yes Then
            Dim pct As System.Windows.Forms.PictureBox = PictureBox1
            If Not pct.Image Is Nothing Then
                ' The second argument True keeps the data on the clipboard after the application
                ' exits.
                System.Windows.Forms.Clipboard.SetDataObject(pct.Image, True)
            End If
            MessageBox.Show("クリックボードにコピーしました。")
        End If
    End Sub
    ''' <summary>
    ''' Draws a grid of x1 vertical and x2 horizontal lines on pic, columns 70 pixels apart and rows
    ''' 50 apart, from (100, 200). One label goes left of the bottom row and another above the right
    ''' end of the top row; for x1 = 4 and x2 = 3 the grid spans x 100 to 310 and y 200 to 300.
    ''' </summary>
    Sub Zukei1(x1 As Integer, x2 As Integer)
        ' pic is wiped first because it is shared between figure calls.
        pg.FillRectangle(Brushes.White, 0, 0, 600, 600)
        Dim i As Integer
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
    ''' Draws a staircase of x1 steps on pic, going down and to the left from a 40-pixel landing at
    ''' (500, 200); each step drops 20 pixels, then runs 40 to the left. The bottom tread is
    ''' extended 10 more pixels and labelled below that end. For x1 = 3 the drops are at x 500, 460
    ''' and 420, the floor is at y 260, and the extension runs from 380 to 370.
    ''' </summary>
    Sub Zukei2(x1 As Integer)
        pg.FillRectangle(Brushes.White, 0, 0, 600, 600)
        Dim i As Integer

        pg.DrawLine(pen2b, 500, 200, 540, 200)
        For i = 0 To x1 - 1
            pg.DrawLine(pen2b, 500 - 40 * i, 200 + i * 20, 500 - 40 * i, 220 + i * 20)
            pg.DrawLine(pen2b, 500 - 40 * i, 220 + i * 20, 500 - 40 * (i + 1), 220 + i * 20)
        Next
        pg.DrawLine(pen2b, 500 - 40 * (x1 - 1) - 50, 220 + (x1 - 1) * 20, 500 - 40 * (x1), 220 + (x1 - 1) * 20)
        pg.DrawString("床", fnt, Brushes.Black, 500 - 40 * (x1 - 1) - 50, 220 + (x1 - 1) * 20)
    End Sub

    ''' <summary>
    ''' Builds the sheet once when the form loads. Form31 must already hold the data, since
    ''' everything is read from it here.
    ''' </summary>
    Private Sub Form33_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Dim i As Integer
        Dim yoko1, yoko, yoko2 As Integer
        ' The radio button on Form31 chooses bold or regular fonts for all marked-up text; problem
        ' numbers and labels always use fnt.
        If Form31.RadioButton1.Checked = True Then
            fonttype1 = fntb
            fonttype2 = fnttb
            fonttype3 = fntccb
        Else
            fonttype1 = fnt
            fonttype2 = fntt
            fonttype3 = fntcc
        End If

        ' Copies indices 1 to 100 only, so Form31's arrays must have at least 101 entries.
        For i = 1 To 100
            moniti(i) = Form31.moniti(i)
            monkotas(i) = Form31.monkotas(i)
            za(i) = Form31.za(i)
        Next

        ' mondai is copied in a separate loop over the same 1 to 100 range.
        For i = 1 To 100
            mondai(i) = Form31.mondai(i)
        Next

        ' The sheet is cleared to white once, before any text or figure is drawn.
        g.FillRectangle(Brushes.White, 0, 0, img.Width, img.Height)
        monnum = Form31.monnum
        ' monnum picks the layout. Each listed branch draws six problems, numbered 1 to 3 in the
        ' left column and 4 to 6 in the right one at x = 653.
        Select Case monnum
            Case 1 To 4

                yoko = 653
                yoko2 = 60
                ' Three bands stacked 645 pixels apart (0, 645, 1290); band i holds problem i on
                ' the left and problem i + 3 on the right.
                For i = 1 To 3
                    Select Case i
                        Case 1
                            yoko1 = 0
                        Case 2
                            yoko1 = 645
                        Case 3
                            yoko1 = 1290
                    End Select

                    ' StrConv with Wide turns the digit full-width. The label sits at offset + 13
                    ' while gyou2 adds 12 to its y, so labels and text line up within a pixel.
                    g.DrawString(StrConv(i.ToString, VbStrConv.Wide, 0) + ".", fnt, Brushes.Black, 0, moniti(1) + 13 + yoko1)
                    g.DrawString("(1)", fnt, Brushes.Black, 20, moniti(2) + 13 + yoko1)
                    g.DrawString("(2)", fnt, Brushes.Black, 20, moniti(3) + 13 + yoko1)
                    g.DrawString("(3)", fnt, Brushes.Black, 20, moniti(4) + 13 + yoko1)
                    ' The stem mondai(i) wraps at 20 full-width characters; sub-items start at x =
                    ' 50, right of their labels, and wrap at 18. Sub-item k of problem i comes
                    ' from mondai(10k + i), and the matching monkotas(10k + i) is drawn at
                    ' moniti(k + 4).
                    gyou2(20, moniti(1) + yoko1, mondai(i), 20)
                    gyou2(50, moniti(2) + yoko1, mondai(10 + i), 18)
                    gyou2(50, moniti(5) + yoko1, monkotas(10 + i), 18)
                    gyou2(50, moniti(3) + yoko1, mondai(20 + i), 18)
                    gyou2(50, moniti(6) + yoko1, monkotas(20 + i), 18)
                    gyou2(50, moniti(4) + yoko1, mondai(30 + i), 18)
                    gyou2(50, moniti(7) + yoko1, monkotas(30 + i), 18)
                    g.DrawString(StrConv((i + 3).ToString, VbStrConv.Wide, 0) + ".", fnt, Brushes.Black, 0 + yoko, moniti(1) + 13 + yoko1)
                    g.DrawString("(1)", fnt, Brushes.Black, 20 + yoko, moniti(2) + 13 + yoko1)
                    g.DrawString("(2)", fnt, Brushes.Black, 20 + yoko, moniti(3) + 13 + yoko1)
                    g.DrawString("(3)", fnt, Brushes.Black, 20 + yoko, moniti(4) + 13 + yoko1)
                    ' Right column: same layout shifted by yoko, reading index + 3, so problem 5
                    ' uses mondai(5), mondai(15), mondai(25) and mondai(35).
                    gyou2(20 + yoko, moniti(1) + yoko1, mondai(3 + i), 20)
                    gyou2(50 + yoko, moniti(2) + yoko1, mondai(13 + i), 18)
                    gyou2(50 + yoko, moniti(5) + yoko1, monkotas(13 + i), 18)
                    gyou2(50 + yoko, moniti(3) + yoko1, mondai(23 + i), 18)
                    gyou2(50 + yoko, moniti(6) + yoko1, monkotas(23 + i), 18)
                    gyou2(50 + yoko, moniti(4) + yoko1, mondai(33 + i), 18)
                    gyou2(50 + yoko, moniti(7) + yoko1, monkotas(33 + i), 18)
                Next
            ' Layout 5: each problem gets a staircase figure behind its text, plus the stem and
            ' one monkotas text at moniti(5).
            Case 5

                yoko = 653
                yoko2 = 60
                For i = 1 To 3
                    Select Case i
                        Case 1
                            yoko1 = 0
                        Case 2
                            yoko1 = 645
                        Case 3
                            yoko1 = 1290
                    End Select

                    ' The step count comes from Form31.monkotas(10 + i) for the left problem and
                    ' (13 + i) for the right, read from Form31 directly rather than the local
                    ' copy; Integer.Parse throws if the entry is not a whole number.
                    Zukei2(Integer.Parse(Form31.monkotas(10 + i)))
                    ' pic is stamped before the text so the text lands on top; its opaque 600×600
                    ' area covers the top of this band's column.
                    g.DrawImage(pic, 0, yoko1)
                    g.DrawString(StrConv(i.ToString, VbStrConv.Wide, 0) + ".", fnt, Brushes.Black, 0, moniti(1) + 13 + yoko1)
                    gyou2(20, moniti(1) + yoko1, mondai(i), 20)
                    ' The monkotas text uses the problem's own index i, while the step count came
                    ' from index 10 + i.
                    gyou2(50, moniti(5) + yoko1, monkotas(i), 18)
                    Zukei2(Integer.Parse(Form31.monkotas(13 + i)))
                    g.DrawImage(pic, yoko, yoko1)
                    g.DrawString(StrConv((i + 3).ToString, VbStrConv.Wide, 0) + ".", fnt, Brushes.Black, 0 + yoko, moniti(1) + 13 + yoko1)
                    gyou2(20 + yoko, moniti(1) + yoko1, mondai(3 + i), 20)
                    gyou2(50 + yoko, moniti(5) + yoko1, monkotas(3 + i), 18)
                Next
            ' Layout 6: stem and one monkotas text per problem, with no sub-items or figures.
            Case 6

                yoko = 653
                yoko2 = 60
                For i = 1 To 3
                    Select Case i
                        Case 1
                            yoko1 = 0
                        Case 2
                            yoko1 = 645
                        Case 3
                            yoko1 = 1290
                    End Select
                    g.DrawString(StrConv(i.ToString, VbStrConv.Wide, 0) + ".", fnt, Brushes.Black, 0, moniti(1) + 13 + yoko1)
                    gyou2(20, moniti(1) + yoko1, mondai(i), 20)
                    gyou2(50, moniti(5) + yoko1, monkotas(i), 18)
                    g.DrawString(StrConv((i + 3).ToString, VbStrConv.Wide, 0) + ".", fnt, Brushes.Black, 0 + yoko, moniti(1) + 13 + yoko1)
                    gyou2(20 + yoko, moniti(1) + yoko1, mondai(3 + i), 20)
                    gyou2(50 + yoko, moniti(5) + yoko1, monkotas(3 + i), 18)
                Next
        End Select
        ' Vertical divider between the columns at x = 650, just left of the right column's start
        ' at 653.
        g.DrawLine(pen1b, 650, 50, 650, 1910)
        ' Scales the finished sheet by about 0.47 into the 610×908 canvas, which becomes the
        ' preview; img keeps full resolution for printing.
        gc.DrawImage(img, 0, 0, 610, 908)
        PictureBox1.Image = canvas


    End Sub
End Class
