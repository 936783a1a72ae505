' Lays out a sheet of six numbered problems in two columns of three rows and shows, prints or
' copies it. The sheet is drawn at full size into the 1300×1935 bitmap img, scaled into the
' 610×908 canvas shown in PictureBox1, and printed from img. On load, the form copies problem
' strings, answer strings and vertical offsets from Form61 and picks a bold or a regular font
' trio. It then calls gyou2 for every string, which reads an inline markup one character at a time
' and draws it. The markup covers roots, stacked fractions, superscripts, plus-minus, tall
' brackets and line wrapping. Printing and clipboard copy only read images that Form63_Load has
' already filled, so loading must come first.
Imports System.Drawing.Printing
Imports System.Text.Encoding

Public Class Form63

    Private memoryImage As Bitmap
    ''' <summary>
    ''' Display bitmap, shown in PictureBox1 and copied to the clipboard. Form63_Load scales the
    ''' 1300×1935 sheet into it, and 1300:1935 and 610:908 differ by under 0.01%, so the layout is
    ''' not visibly squashed (about 0.469 scale on both axes).
    ''' </summary>
    Public canvas As New Bitmap(610, 908)
    ''' <summary>
    ''' Graphics bound to canvas, used once by Form63_Load for the scaled copy. gyou2 declares a
    ''' local Integer with the same name, which hides this field inside that method.
    ''' </summary>
    Public gc As Graphics = Graphics.FromImage(canvas)
    ''' <summary>
    ''' Full-resolution sheet. Form63_Load, gyou2, gkakko and the pasted figures all draw on it
    ''' through g, and pd_PrintPage prints this bitmap rather than the smaller canvas. Its 1935-px
    ''' height is exactly three rows of 645 px, matching the row offsets used in Form63_Load.
    ''' </summary>
    Private img As New Bitmap(1300, 1935)
    ''' <summary>
    ''' Shared drawing surface for img. Every gyou2 call adds to it, so nothing is erased between
    ''' calls except the white fill at the start of Form63_Load.
    ''' </summary>
    Private g As Graphics = Graphics.FromImage(img)
    Private img2 As New Bitmap(600, 600)
    Private g2 As Graphics = Graphics.FromImage(img2)
    ''' <summary>
    ''' Second surface written by kakko and gyou23 through g3. Nothing in this class copies img3
    ''' into img or canvas.
    ''' </summary>
    Private img3 As New Bitmap(300, 600)
    Private g3 As Graphics = Graphics.FromImage(img3)
    Private img4 As New Bitmap(600, 600)
    Private g4 As Graphics = Graphics.FromImage(img4)
    ''' <summary>
    ''' Scratch surface for the Zukei figures. Each Zukei method first paints the whole 600×600 area
    ''' white, so every call replaces the previous figure instead of adding to it.
    ''' </summary>
    Private pic As New Bitmap(600, 600)
    Private pg As Graphics = Graphics.FromImage(pic)

    Private fntcm As New Font("Times New Roman", 23)
    Private fnts As New Font("ＭＳ Ｐ明朝", 16)
    Private fnt As New Font("ＭＳ 明朝", 20)
    Private fntn As New Font("ＭＳ 明朝", 20, FontStyle.Italic)
    Private fnti As New Font("ＭＳ 明朝", 20, FontStyle.Italic)
    ''' <summary>
    ''' Font for the brace glyph that kakko and gkakko render into a 30×60 cell before stretching
    ''' it.
    ''' </summary>
    Private fntc As New Font("Times New Roman", 26)
    Private fntcc As New Font("Times New Roman", 22, FontStyle.Italic)
    Private fntccb As New Font("Times New Roman", 22, FontStyle.Bold Or FontStyle.Italic)
    Private fntg As New Font("ＭＳ 明朝", 16)
    Private fntgi As New Font("ＭＳ 明朝", 16, FontStyle.Italic)
    Private fntge As New Font("Times New Roman", 16, FontStyle.Italic)
    ''' <summary>
    ''' fntb, fnttb and fntccb make up the trio Form63_Load assigns when Form61.RadioButton1 is
    ''' checked. Otherwise fnt, fntt and fntcc are used.
    ''' </summary>
    Private fntb As New Font("ＭＳ 明朝", 20, FontStyle.Bold)
    Private fnttb As New Font("ＭＳ Ｐゴシック", 12, FontStyle.Bold)
    Private fnt1 As New Font("ＭＳ Ｐゴシック", 20)
    Private fntt As New Font("ＭＳ Ｐゴシック", 12)
    Private fnte As New Font("Times New Roman", 32, FontStyle.Italic)

    ''' <summary>
    ''' pen1b, 1 px, draws every fraction bar, root overbar and arc in gyou2 and gyou23. The 2-px
    ''' pen2b draws the lines of the Zukei figures.
    ''' </summary>
    Private pen1b As New System.Drawing.Pen(Color.Black, 1)
    Private pen2b As New System.Drawing.Pen(Color.Black, 2)
    Private pen3b As New System.Drawing.Pen(Color.Black, 3)
    Private pen4b As New System.Drawing.Pen(Color.Black, 4)
    Private hpen As New Pen(Color.Black, 1)
    Private npen As New Pen(Color.Black, 1)
    Private pen1r As New Pen(Color.Red, 1)
    Private rnd As New Random()

    ''' <summary>
    ''' Vertical offsets in pixels, relative to the top of a 645-px row. As Form63_Load uses them,
    ''' index 1 is the problem heading, 2 to 4 are sub-items (1) to (3), and 5 to 7 are the rows
    ''' that receive monkotas strings. Only indexes 1 to 100 are filled from Form61; index 0 keeps
    ''' its default of 0.
    ''' </summary>
    Public moniti(100) As Integer
    ''' <summary>
    ''' Strings drawn on the moniti(5) to moniti(7) rows. Index 10*n + p belongs to problem p, with
    ''' n = 1..3 for the sub-items. Layouts 5 and 6 use n = 0, so monkotas(p) itself.
    ''' </summary>
    Public monkotas(100) As String
    ''' <summary>
    ''' Problem texts in gyou2 markup. mondai(p) is the heading of problem p, and mondai(10*n + p)
    ''' is its sub-item n. Form63_Load copies only indexes 1 to 100, so 101 to 121 stay Nothing.
    ''' </summary>
    Public mondai(121) As String
    ''' <summary>
    ''' Layout selector copied from Form61 in Form63_Load. 1 to 4 share one layout, 5 and 6 have
    ''' their own, and any other value draws no problem text.
    ''' </summary>
    Public monnum As Integer
    ''' <summary>
    ''' Main face for ordinary characters, brackets, roots and fraction parts in gyou2 and gyou23.
    ''' It stays Nothing until Form63_Load assigns it, so the renderers need the load handler to
    ''' have run first.
    ''' </summary>
    Private fonttype1 As Font
    ''' <summary>
    ''' Small face for the superscript digits drawn for ^, ~, Ò and Ó.
    ''' </summary>
    Private fonttype2 As Font
    ''' <summary>
    ''' Face for the lowercase letters, an italic Times New Roman in both trios. It sets variables
    ''' apart from the Mincho text around them.
    ''' </summary>
    Private fonttype3 As Font
    ''' <summary>
    ''' Copied from Form61 in Form63_Load alongside the other arrays, indexes 1 to 100.
    ''' </summary>
    Public za(100) As String

    ''' <summary>
    ''' Counts the bytes of a string in Shift_JIS, where half-width ASCII takes 1 byte and
    ''' full-width kana and kanji take 2. For example, LenB("a") is 1 and LenB("あ") is 2. gyou2 and
    ''' gyou23 compare this with Length for a single character to decide whether it is narrow (14
    ''' px, 1 unit) or wide (28 px, 2 units).
    ''' </summary>
    Public Shared Function LenB(ByVal stTarget As String) As Integer
        ' 指定された文字列のバイト数を返す
        Return GetEncoding("Shift_JIS").GetByteCount(stTarget)
    End Function
    ''' <summary>
    ''' Returns the last iLength characters, or the whole string when iLength is larger than its
    ''' length. For example, sRight("abcde", 2) gives "de" and sRight("ab", 5) gives "ab". A
    ''' negative iLength passes the test and makes Substring throw ArgumentOutOfRangeException, and
    ''' a Nothing string throws on .Length.
    ''' </summary>
    Public Shared Function sRight(stTarget As String, iLength As Integer) As String

        If iLength <= stTarget.Length Then

            '抽出
            sRight = stTarget.Substring(stTarget.Length - iLength)

        Else
            '対象文字列をそのまま返す
            sRight = stTarget

        End If

    End Function
    ''' <summary>
    ''' Returns the first iLength characters, or the whole string when iLength is larger. For
    ''' example, sLeft("abcde", 2) gives "ab". A negative iLength reaches Substring(0, iLength),
    ''' which throws ArgumentOutOfRangeException.
    ''' </summary>
    Public Shared Function sLeft(stTarget As String, iLength As Integer) As String

        If iLength <= stTarget.Length Then

            '抽出
            sLeft = stTarget.Substring(0, iLength)

        Else
            '対象文字列をそのまま返す
            sLeft = stTarget

        End If

    End Function
    ''' <summary>
    ''' Prints the sheet after two dialogs: first the printer choice, then page setup. The print
    ''' starts only if both return OK. Cancelling either one ends the click with nothing sent to the
    ''' printer.
    ''' </summary>
    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        ' A fresh PrintDocument is made on every click, so pd_PrintPage is attached exactly once
        ' per print job.
        Dim pd As New System.Drawing.Printing.PrintDocument()
        '印刷するときに呼び出されるイベントハンドラを追加
        AddHandler pd.PrintPage, AddressOf pd_PrintPage

        'プリンタ選択ダイアログを作成する
        Dim dlg As New System.Windows.Forms.PrintDialog()
        'PrintDocumentオブジェクトを指定する
        dlg.Document = pd
        ' The page-setup dialog shares the same PrintDocument as the printer dialog, so the chosen
        ' printer and the margins edited here both apply to pd.Print.
        Dim psdlg As New System.Windows.Forms.PageSetupDialog
        psdlg.Document = pd
        ' PageSettings margins are in hundredths of an inch, so 150 on each side means 1.5 inches.
        ' They are set before ShowDialog, so the dialog opens with these values and the user may
        ' still change them.
        psdlg.PageSettings.Margins.Top = 150
        psdlg.PageSettings.Margins.Bottom = 150
        psdlg.PageSettings.Margins.Right = 150
        psdlg.PageSettings.Margins.Left = 150

        'ダイアログを表示する
        If dlg.ShowDialog() = System.Windows.Forms.DialogResult.OK Then
            ' Nested inside the printer-dialog check, so page setup is only offered after a
            ' printer has been accepted.
            If psdlg.ShowDialog() = Windows.Forms.DialogResult.OK Then
                '印刷
                pd.Print()
            End If
        End If
    End Sub
    ''' <summary>
    ''' Draws the whole full-resolution sheet img into the page's margin rectangle. DrawImage with a
    ''' rectangle stretches the image to fill it exactly, so the printed aspect follows the margins,
    ''' not the 1300:1935 bitmap. HasMorePages is False, so every job is a single page.
    ''' </summary>
    Private Sub pd_PrintPage(ByVal sender As Object, ByVal e As System.Drawing.Printing.PrintPageEventArgs)

        '印刷する領域を計算する

        'e.Graphics.PrintableAreaではなくてSystem.Drawing.Printing.PrintPageEventArgs.MarginBoundsを

        Dim marginBounds As System.Drawing.Rectangle = e.MarginBounds

        '印刷する
        e.Graphics.DrawImage(img, marginBounds)

        ' Check for more pages, default value is false
        e.HasMorePages = False

    End Sub

    ''' <summary>
    ''' Draws a brace on img3 whose height is set by bai. The brace is rendered once into a 30×60
    ''' white cell and then stretched to 30 × bai at (xx - 10, yy - 13). For example, bai = 120
    ''' doubles the glyph's height, and bai = 30 halves it.
    ''' </summary>
    Sub kakko(xx As Integer, yy As Integer, bai As Integer)
        Dim imgk As New Bitmap(30, 60)
        Dim gk As Graphics = Graphics.FromImage(imgk)
        ' The cell is filled white because a new Bitmap starts transparent. This makes the
        ' stretched cell opaque, so it also blanks whatever was under its 30 × bai footprint on
        ' img3.
        gk.FillRectangle(Brushes.White, 0, 0, 30, 60)
        gk.DrawString("{", fntc, Brushes.Black, 0, 0)
        ' The -10 and -13 offsets move the brace cell up and to the left of the caller's point.
        g3.DrawImage(imgk, xx - 10, yy - 13, 30, bai)
        gk.Dispose()
        imgk.Dispose()
    End Sub
    ''' <summary>
    ''' Same brace drawing as kakko, but the result goes to the main sheet through g instead of
    ''' img3.
    ''' </summary>
    Sub gkakko(xx As Integer, yy As Integer, bai As Integer)
        Dim imgk As New Bitmap(30, 60)
        Dim gk As Graphics = Graphics.FromImage(imgk)
        gk.FillRectangle(Brushes.White, 0, 0, 30, 60)
        gk.DrawString("{", fntc, Brushes.Black, 0, 0)
        ' The white cell is opaque here as well, so it overwrites a 30 × bai area of the sheet at
        ' (xx - 10, yy - 13).
        g.DrawImage(imgk, xx - 10, yy - 13, 30, bai)
        gk.Dispose()
        imgk.Dispose()
    End Sub
    Sub gyou2(xx As Integer, yy As Integer, st As String, su As Integer)
        Dim imgk As New Bitmap(50, 100)
        Dim gk As Graphics = Graphics.FromImage(imgk)
        ' j is the horizontal pixel offset within the current line. i counts width units, with
        ' narrow characters as 1 and wide ones as 2, for the wrap test. ac, bc, cc, dc, ec, fc, oh
        ' and gc are work values for the fraction layout. counth and counto position the root
        ' overbar in a shorter numerator.
        Dim i, k, jj, j, ish, oh, ac, bc, ec, fc, cc, dc, gc, counth, counto As Integer
        Dim a, b As String, ta, tb As String
        Dim zt As Boolean
        ' zt lowers later denominator characters by 4 px (23 + yy - 8 instead of 23 + yy - 12). Þ
        ' sets it, Ý clears it, and a root marker inside a denominator also sets it. It is never
        ' cleared at the end of a fraction, so once set it applies to every later denominator in
        ' this call.
        zt = False
        ' Line pitch: each wrap moves yy down by 40 px.
        jj = 40
        ' The internal baseline is 12 px below the caller's y, so a numerator drawn at yy - 12
        ' lands exactly on the y that was passed in.
        yy = 12 + yy
        j = 0
        i = 0

        ' The loop limit is read once from the starting length, so the number of passes stays
        ' fixed even though st is shortened and padded inside the loop. With st = "ab", there are
        ' 2 passes no matter how st changes.
        For k = 1 To st.Length
            ' Þ and Ý are pure switches. They draw nothing and do not move j or i, so they take no
            ' width.
            If Microsoft.VisualBasic.Left(st, 1) = "Þ" Then
                zt = True
            Else
                If Microsoft.VisualBasic.Left(st, 1) = "Ý" Then
                    zt = False
                Else
                    ' Characters that pass this range test are drawn in fonttype3, 4 px above the
                    ' default baseline (yy - 6 + 2). m and w are given 22 px because they are
                    ' wider, and every other letter gets 15 px.
                    If Microsoft.VisualBasic.Left(st, 1) >= "a" And Microsoft.VisualBasic.Left(st, k) < "{" Then
                        g.DrawString(Microsoft.VisualBasic.Left(st, 1), fonttype3, Brushes.Black, xx + j, yy - 6 + 2)       '文字の表示
                        If Microsoft.VisualBasic.Left(st, 1) = "m" Or Microsoft.VisualBasic.Left(st, 1) = "w" Then
                            j = j + 22
                        Else
                            j = j + 15
                        End If
                        i = i + 1
                    Else
                        ' ~ draws a small 3 on the text baseline and ^ draws a small 2 on it,
                        ' while Ò and Ó raise the same digits 12 px. Each of these advances j by
                        ' 12 and i by 1.
                        If Microsoft.VisualBasic.Left(st, 1) = "~" Then
                            g.DrawString("3", fonttype2, Brushes.Black, xx + j + 3, yy)
                            j = j + 12
                            i = i + 1
                        Else
                            ' Í, Ì, Ú and Ù draw (, ), { and } at double height. Each glyph is
                            ' rendered into the 50×100 scratch cell, and DrawImage stretches the
                            ' cell to 50×200, doubling the glyph vertically so it can span a
                            ' stacked fraction.
                            If Microsoft.VisualBasic.Left(st, 1) = "Í" Then
                                gk.FillRectangle(Brushes.White, 0, 0, 50, 100)
                                gk.DrawString("(", fonttype1, Brushes.Black, -7, 0)
                                ' The scratch cell is refilled white for every bracket. Because it
                                ' is opaque, the stretched 50×200 image blanks that area of the
                                ' sheet, and characters drawn after it are laid on top.
                                g.DrawImage(imgk, xx + j + 5, yy - 12, 50, 200)
                                j = j + 11
                                i = i + 1
                            Else
                                If Microsoft.VisualBasic.Left(st, 1) = "Ì" Then
                                    gk.FillRectangle(Brushes.White, 0, 0, 50, 100)
                                    gk.DrawString(")", fonttype1, Brushes.Black, -4, 0)      '文字の表示 ビー文字（）
                                    g.DrawImage(imgk, xx + j + 3, yy - 12, 50, 200)
                                    ' Closing brackets advance 14 - 5 + 3 = 12 px, while opening
                                    ' brackets advance 11. The glyph is also placed 2 px further
                                    ' left (offset 3 instead of 5) and drawn from -4 instead of -7
                                    ' in the cell.
                                    j = j + 14 - 5 + 3
                                    i = i + 1
                                Else
                                    If Microsoft.VisualBasic.Left(st, 1) = "Ú" Then
                                        gk.FillRectangle(Brushes.White, 0, 0, 50, 100)
                                        gk.DrawString("{", fonttype1, Brushes.Black, -7, 0)      '文字の表示 ビー文字（｛）
                                        g.DrawImage(imgk, xx + j + 5, yy - 12, 50, 200)
                                        j = j + 11
                                        i = i + 1
                                    Else
                                        If Microsoft.VisualBasic.Left(st, 1) = "Ù" Then
                                            gk.FillRectangle(Brushes.White, 0, 0, 50, 100)
                                            gk.DrawString("}", fonttype1, Brushes.Black, -4, 0)      '文字の表示 ビー文字（）
                                            g.DrawImage(imgk, xx + j + 3, yy - 12, 50, 200)
                                            j = j + 14 - 5 + 3
                                            i = i + 1
                                        Else
                                            ' &text& draws a root: a √ sign, then the enclosed
                                            ' text, then an overbar. For st = "&3&x", the first
                                            ' Remove gives "3&x   ", fc is 1 and ta is "3". st
                                            ' becomes "&x" plus padding, and the closing & is
                                            ' removed at the bottom of the pass, so x is read
                                            ' next.
                                            If Microsoft.VisualBasic.Left(st, 1) = "&" Then
                                                st = st.Remove(0, 1) & "   "
                                                ' A missing closing & makes IndexOf return -1, and
                                                ' Left with a negative length then throws
                                                ' ArgumentException. Every opening & therefore needs
                                                ' a partner.
                                                fc = st.IndexOf("&")
                                                ta = Microsoft.VisualBasic.Left(st, fc)
                                                tb = ""
                                                For l = 1 To ta.Length + 2
                                                    tb = tb + " "
                                                Next
                                                ' The cut keeps the closing marker at the front so
                                                ' the Remove at the end of the pass consumes it. The
                                                ' ta.Length + 2 padding spaces make up for the
                                                ' characters this pass swallowed.
                                                st = st.Remove(0, fc) & tb
                                                g.DrawString("√", fonttype1, Brushes.Black, xx + j + 3, yy)
                                                g.DrawString(ta, fonttype1, Brushes.Black, xx + j + 3 + 19, yy)
                                                ' Width is 16 px per enclosed character plus 24 for
                                                ' the sign. With ta = "3", j grows by 40 and i by 2.
                                                j = j + (ta.Length * 16) + 24
                                                i = i + ta.Length + 1

                                                ' The overbar spans only the enclosed text: the last
                                                ' 16 × length pixels before the new j, 1 px below
                                                ' yy. With ta = "3", it runs from j_old + 24 to
                                                ' j_old + 40, just over the digit drawn at j_old +
                                                ' 22.
                                                g.DrawLine(pen1b, xx + j - (ta.Length * 16), yy + 1, xx + j, yy + 1)
                                            Else
                                                ' @text@ draws the enclosed text as one block at 16
                                                ' px per character. It has no decoration, and it
                                                ' uses the same cut-and-pad scheme as the root
                                                ' token.
                                                If Microsoft.VisualBasic.Left(st, 1) = "@" Then
                                                    st = st.Remove(0, 1) & "   "
                                                    fc = st.IndexOf("@")
                                                    ta = Microsoft.VisualBasic.Left(st, fc)
                                                    tb = ""
                                                    For l = 1 To ta.Length + 2
                                                        tb = tb + " "
                                                    Next
                                                    st = st.Remove(0, fc) & tb
                                                    g.DrawString(ta, fonttype1, Brushes.Black, xx + j + 3, yy)
                                                    j = j + (ta.Length * 16)
                                                    i = i + ta.Length
                                                Else
                                                    ' ¢text¢ draws the text like @ and then adds a small
                                                    ' arc above it. The same rule about a missing
                                                    ' closing marker applies here.
                                                    If Microsoft.VisualBasic.Left(st, 1) = "¢" Then
                                                        st = st.Remove(0, 1) & "   "
                                                        fc = st.IndexOf("¢")
                                                        ta = Microsoft.VisualBasic.Left(st, fc)
                                                        tb = ""
                                                        For l = 1 To ta.Length + 2
                                                            tb = tb + " "
                                                        Next
                                                        st = st.Remove(0, fc) & tb
                                                        g.DrawString(ta, fonttype1, Brushes.Black, xx + j + 3, yy)
                                                        j = j + (ta.Length * 16)
                                                        i = i + ta.Length
                                                        ' The arc's 24×10 box starts 24 px left of the new j
                                                        ' when ta has two characters. This is j - 2·8 - 8,
                                                        ' which puts it near the text's middle. With y
                                                        ' pointing down, a 185° start and 170° sweep trace
                                                        ' the upper half of the ellipse.
                                                        g.DrawArc(pen1b, xx + j - (ta.Length * 8) - 8, yy - 2, 24, 10, 185, 170)
                                                    Else
                                                        ' Æ stacks + over -, 10 px apart, and takes 17 px
                                                        ' and 1 unit.
                                                        If Microsoft.VisualBasic.Left(st, 1) = "Æ" Then               '文字の表示 
                                                            g.DrawString("+", fonttype1, Brushes.Black, xx + j + 3, yy - 2)
                                                            g.DrawString("-", fonttype1, Brushes.Black, xx + j + 3, yy + 8)
                                                            j = j + 17
                                                            i = i + 1
                                                        Else
                                                            If Microsoft.VisualBasic.Left(st, 1) = "^" Then
                                                                g.DrawString("2", fonttype2, Brushes.Black, xx + j + 3, yy)
                                                                j = j + 12
                                                                i = i + 1
                                                            Else
                                                                If Microsoft.VisualBasic.Left(st, 1) = "Ò" Then
                                                                    g.DrawString("2", fonttype2, Brushes.Black, xx + j + 3, yy - 12)
                                                                    j = j + 12
                                                                    i = i + 1
                                                                Else
                                                                    If Microsoft.VisualBasic.Left(st, 1) = "Ó" Then
                                                                        g.DrawString("3", fonttype2, Brushes.Black, xx + j + 3, yy - 12)
                                                                        j = j + 12
                                                                        i = i + 1
                                                                    Else
                                                                        ' #a/b# draws a fraction with numerator a and
                                                                        ' denominator b. For "#1/12#", a becomes "1" and b
                                                                        ' becomes "12". The closing # is left at the front
                                                                        ' of st, and the Remove at the end of the pass
                                                                        ' consumes it.
                                                                        If Microsoft.VisualBasic.Left(st, 1) = "#" Then
                                                                            st = st.Remove(0, 1) & "  "
                                                                            ' Both a / and a closing # must follow, or IndexOf
                                                                            ' returns -1 and Left throws ArgumentException.
                                                                            ish = st.IndexOf("/")
                                                                            a = Microsoft.VisualBasic.Left(st, ish)
                                                                            ' The long padding, which includes one full-width
                                                                            ' space, keeps the string longer than the passes
                                                                            ' still to come. Those trailing spaces later go
                                                                            ' through the default branch and advance j like
                                                                            ' ordinary characters.
                                                                            st = st.Remove(0, ish + 1) + "                   　  "
                                                                            ish = st.IndexOf("#")
                                                                            b = Microsoft.VisualBasic.Left(st, ish)
                                                                            st = st.Remove(0, ish) + "                    　 "
                                                                            ' Every fraction starts 2 px after the previous
                                                                            ' character, whichever of the cases below is taken.
                                                                            j = j + 2
                                                                            ' A numerator of exactly "0" draws a single 0 and
                                                                            ' ignores the denominator. For example, "#0/5#"
                                                                            ' shows only 0, 15 px wide.
                                                                            If a = "0" Then
                                                                                g.DrawString("0", fonttype1, Brushes.Black, xx + j, yy)
                                                                                j = j + 15
                                                                                i = i + 1
                                                                            Else
                                                                                ' A denominator of exactly "1" draws the numerator
                                                                                ' inline at 15 px per character, with no bar.
                                                                                ' "#x/1#" shows x in fonttype1, not in the italic
                                                                                ' letter face.
                                                                                If b = "1" Then
                                                                                    g.DrawString(a, fonttype1, Brushes.Black, xx + j, yy)
                                                                                    j = j + ((a.Length) * 15)
                                                                                    i = i + (a.ToString.Length)
                                                                                Else
                                                                                    ' A strictly shorter numerator is centred over the
                                                                                    ' denominator. Equal lengths fall through to the
                                                                                    ' Else branch below.
                                                                                    If a.ToString.Length < b.ToString.Length Then
                                                                                        ' About 7 px, half of a 14-px character, is the
                                                                                        ' centring shift per extra denominator character.
                                                                                        ' For "#1/12#", oh is 7, so the 1 sits 7 px right of
                                                                                        ' the denominator's start.
                                                                                        oh = (b.ToString.Length - a.ToString.Length) * 7
                                                                                        ac = xx + j + 5
                                                                                        bc = 0
                                                                                        cc = 0
                                                                                        dc = 0
                                                                                        ec = 0
                                                                                        fc = 0
                                                                                        For jk = 0 To a.Length - 1
                                                                                            ' Inside a numerator, √ begins a root. cc and counth
                                                                                            ' mark where the overbar starts, and bc = 6 widens
                                                                                            ' the fraction bar by 6 px. ec = 2 is set as well,
                                                                                            ' but only the other branch reads it.
                                                                                            If a.Substring(jk, 1) = "√" Then
                                                                                                g.DrawString("√", fonttype1, Brushes.Black, ac + oh, yy - 12)
                                                                                                cc = ac + 15 + 5
                                                                                                ac = ac + 15 + 2
                                                                                                bc = 6
                                                                                                ec = 2
                                                                                                counth = ac
                                                                                                ' counto counts the characters from the √ to the end
                                                                                                ' of the numerator, the √ included. The overbar
                                                                                                ' length below is based on it.
                                                                                                counto = a.Length - a.IndexOf("√")
                                                                                            Else
                                                                                                If a.Substring(jk, 1) = "Æ" Then    ' プラスマイナス
                                                                                                    g.DrawString("+", fonttype1, Brushes.Black, ac + oh, yy - 14)
                                                                                                    g.DrawString("-", fonttype1, Brushes.Black, ac + oh, yy - 4)
                                                                                                    ac = ac + 14
                                                                                                Else
                                                                                                    If a.Substring(jk, 1) = "^" Then
                                                                                                        g.DrawString("2", fonttype2, Brushes.Black, ac + oh + 4, yy - 12)
                                                                                                        ac = ac + 10
                                                                                                    Else
                                                                                                        ' Lowercase letters in the numerator are drawn 3 px
                                                                                                        ' higher in fonttype3. Every other character is
                                                                                                        ' drawn at yy - 12 in fonttype1, and both advance ac
                                                                                                        ' by 14.
                                                                                                        If a.Substring(jk, 1) >= "a" And a.Substring(jk, 1) <= "z" Then   ' 数式
                                                                                                            g.DrawString(a.Substring(jk, 1), fonttype3, Brushes.Black, ac + oh, yy - 12 - 5 + 2)
                                                                                                        Else
                                                                                                            g.DrawString(a.Substring(jk, 1), fonttype1, Brushes.Black, ac + oh, yy - 12)
                                                                                                        End If
                                                                                                        ac = ac + 14
                                                                                                    End If
                                                                                                End If
                                                                                                ' Once a root has been seen, a later + or - marks
                                                                                                ' where the overbar stops. fc becomes the sign's
                                                                                                ' left edge plus 5, and the last such sign wins.
                                                                                                If bc = 6 Then
                                                                                                    If a.Substring(jk, 1) = "+" Or a.Substring(jk, 1) = "-" Then
                                                                                                        fc = ac + 5 - 14
                                                                                                    End If
                                                                                                End If
                                                                                            End If
                                                                                        Next
                                                                                        If a.IndexOf("√") >= 0 Then
                                                                                            ' The overbar is 15 px per character from the √
                                                                                            ' onward, minus 7. With a="2√3", counto is 2 and the
                                                                                            ' bar is 23 px long.
                                                                                            ' A + or - after the root ends it there instead.
                                                                                            g.DrawLine(pen1b, counth + oh, yy - 11, If(fc > 0, fc + oh, counth + oh + (15 * counto) - 7), yy - 11)
                                                                                        End If
                                                                                        ' Each denominator character is drawn 15 px apart
                                                                                        ' from xx + j + 5, 11 px below the baseline (23 + yy
                                                                                        ' - 12). The fraction bar sits between the two parts
                                                                                        ' at yy + 13.
                                                                                        For kc = 0 To b.Length - 1
                                                                                            '   線      ルート     数式        ｘ2
                                                                                            If b.Substring(kc, 1) >= "a" And b.Substring(kc, 1) <= "z" Then
                                                                                                ' Letters in the denominator are raised 3 px, to yy
                                                                                                ' + 8, and drawn in fonttype3. ^ draws a small 2 at
                                                                                                ' yy + 13.
                                                                                                g.DrawString(b.Substring(kc, 1), fonttype3, Brushes.Black, xx + j + 5 + (15 * kc), 23 + yy - 12 - 5 + 2)
                                                                                            Else
                                                                                                If b.Substring(kc, 1) = "^" Then
                                                                                                    g.DrawString("2", fonttype2, Brushes.Black, xx + j + 5 + (15 * kc), 23 + yy - 12 + 2)
                                                                                                Else
                                                                                                    ' ß and á put a root sign in the denominator and set
                                                                                                    ' zt. With kc = 0, the overbar starts at xx + j + 30
                                                                                                    ' and is 10 px long for ß or 25 px long for á.
                                                                                                    If b.Substring(kc, 1) = "ß" Then
                                                                                                        g.DrawString("√", fonttype1, Brushes.Black, xx + j + 5 + (15 * kc), 23 + yy - 8)
                                                                                                        zt = True
                                                                                                        g.DrawLine(pen1b, xx + j + 15 + (15 * (kc + 1)), 25 + yy - 9, xx + j + 15 + (15 * (kc + 1)) + 10, 25 + yy - 9)
                                                                                                    Else
                                                                                                        If b.Substring(kc, 1) = "á" Then
                                                                                                            g.DrawString("√", fonttype1, Brushes.Black, xx + j + 5 + (15 * kc), 23 + yy - 8)
                                                                                                            zt = True
                                                                                                            g.DrawLine(pen1b, xx + j + 15 + (15 * (kc + 1)), 25 + yy - 9, xx + j + 15 + (15 * (kc + 1)) + 25, 25 + yy - 9)
                                                                                                        Else
                                                                                                            ' zt chooses the vertical position of plain
                                                                                                            ' denominator characters: yy + 11 normally, or 4 px
                                                                                                            ' lower after a root marker or Þ.
                                                                                                            If zt = False Then
                                                                                                                g.DrawString(b.Substring(kc, 1), fonttype1, Brushes.Black, xx + j + 5 + (15 * kc), 23 + yy - 12)
                                                                                                            Else
                                                                                                                g.DrawString(b.Substring(kc, 1), fonttype1, Brushes.Black, xx + j + 5 + (15 * kc), 23 + yy - 8)
                                                                                                            End If
                                                                                                        End If
                                                                                                    End If
                                                                                                End If
                                                                                            End If
                                                                                        Next
                                                                                        ' The bar is 13 px per denominator character plus 5.
                                                                                        ' For "#1/12#", gc is 31, the bar runs from xx + j +
                                                                                        ' 5 to xx + j + 44, and j then grows by 43.
                                                                                        gc = b.ToString.Length * 13 + 5
                                                                                        g.DrawLine(pen1b, xx + j + 5, 25 + yy - 12, xx + j + gc + 13, 25 + yy - 12)
                                                                                        j = j + gc + 7 + 5
                                                                                        ' A stacked fraction counts as its denominator's
                                                                                        ' length plus 1 in width units. For "#1/12#", i
                                                                                        ' grows by 3.
                                                                                        i = i + b.ToString.Length + 1
                                                                                    Else
                                                                                        ' Here the numerator is at least as long, so the
                                                                                        ' denominator is the part that is shifted right by
                                                                                        ' oh. With equal lengths, oh is 0.
                                                                                        oh = (a.ToString.Length - b.ToString.Length) * 7
                                                                                        ac = xx + j + 5
                                                                                        bc = 0
                                                                                        cc = 0
                                                                                        dc = 0
                                                                                        ec = 0
                                                                                        fc = 0
                                                                                        For jk = 0 To a.Length - 1
                                                                                            ' The numerator starts at ac with no oh shift. A √
                                                                                            ' sets cc to 20 px past its left edge, and ec = 2
                                                                                            ' pushes the denominator 2 px right.
                                                                                            If a.Substring(jk, 1) = "√" Then
                                                                                                g.DrawString("√", fonttype1, Brushes.Black, ac, yy - 12)
                                                                                                cc = ac + 15 + 5
                                                                                                ac = ac + 15 + 2
                                                                                                bc = 6
                                                                                                ec = 2
                                                                                            Else
                                                                                                If a.Substring(jk, 1) = "Æ" Then    ' プラスマイナス
                                                                                                    g.DrawString("+", fonttype1, Brushes.Black, ac, yy - 14)
                                                                                                    g.DrawString("-", fonttype1, Brushes.Black, ac, yy - 4)
                                                                                                    ac = ac + 14
                                                                                                Else
                                                                                                    If a.Substring(jk, 1) = "^" Then
                                                                                                        g.DrawString("2", fonttype2, Brushes.Black, ac + 4, yy - 12)
                                                                                                        ac = ac + 10
                                                                                                    Else
                                                                                                        If a.Substring(jk, 1) >= "a" And a.Substring(jk, 1) <= "z" Then  ' 数式
                                                                                                            g.DrawString(a.Substring(jk, 1), fonttype3, Brushes.Black, ac, yy - 12 - 5 + 2)
                                                                                                        Else
                                                                                                            g.DrawString(a.Substring(jk, 1), fonttype1, Brushes.Black, ac, yy - 12)
                                                                                                        End If
                                                                                                        ac = ac + 14
                                                                                                    End If
                                                                                                End If
                                                                                                If bc = 6 Then
                                                                                                    If a.Substring(jk, 1) = "+" Or a.Substring(jk, 1) = "-" Then
                                                                                                        fc = ac + 5 - 14
                                                                                                    End If
                                                                                                End If
                                                                                            End If
                                                                                        Next
                                                                                        ' Overbar for a root in a long numerator. For a =
                                                                                        ' "2√3" starting at X = xx + j, the √ is drawn at X
                                                                                        ' + 19, cc is X + 39, and the 3 ends at ac = X + 50,
                                                                                        ' so dc is X + 55 and the bar runs from X + 39 to X
                                                                                        ' + 55.
                                                                                        If bc = 6 Then
                                                                                            dc = ac + 5
                                                                                            ' A + or - after the root stops the bar at fc, but
                                                                                            ' only when fc lies left of the natural end dc.
                                                                                            If dc > fc And fc > 0 Then
                                                                                                g.DrawLine(pen1b, cc, yy - 11, fc, yy - 11)
                                                                                            Else
                                                                                                g.DrawLine(pen1b, cc, yy - 11, dc, yy - 11)
                                                                                            End If
                                                                                        End If
                                                                                        ' The denominator is shifted right by oh + ec. For a
                                                                                        ' = "2√3" and b = "4", oh is 14 and ec is 2, so the
                                                                                        ' 4 is drawn at X + 21.
                                                                                        For kc = 0 To b.Length - 1
                                                                                            '   線      ルート     数式        ｘ2
                                                                                            If b.Substring(kc, 1) >= "a" And b.Substring(kc, 1) <= "z" Then
                                                                                                g.DrawString(b.Substring(kc, 1), fonttype3, Brushes.Black, xx + j + 5 + oh + ec + (15 * kc), 23 + yy - 12 - 5 + 2)
                                                                                            Else
                                                                                                If b.Substring(kc, 1) = "^" Then
                                                                                                    g.DrawString("2", fonttype2, Brushes.Black, xx + j + 5 + oh + ec + (15 * kc), 23 + yy - 12 + 2)
                                                                                                Else
                                                                                                    If b.Substring(kc, 1) = "ß" Then
                                                                                                        g.DrawString("√", fonttype1, Brushes.Black, xx + j + 5 + oh + ec + (15 * kc), 23 + yy - 8)
                                                                                                        zt = True
                                                                                                        g.DrawLine(pen1b, xx + j + 15 + oh + ec + (15 * (kc + 1)), 25 + yy - 9, xx + j + 15 + oh + ec + (15 * (kc + 1)) + 10, 25 + yy - 9)
                                                                                                    Else
                                                                                                        If b.Substring(kc, 1) = "á" Then
                                                                                                            g.DrawString("√", fonttype1, Brushes.Black, xx + j + 5 + oh + ec + (15 * kc), 23 + yy - 8)
                                                                                                            zt = True
                                                                                                            g.DrawLine(pen1b, xx + j + 15 + oh + ec + (15 * (kc + 1)), 25 + yy - 9, xx + j + 15 + oh + ec + (15 * (kc + 1)) + 25, 25 + yy - 9)
                                                                                                        Else
                                                                                                            If zt = False Then
                                                                                                                g.DrawString(b.Substring(kc, 1), fonttype1, Brushes.Black, xx + j + 5 + oh + ec + (15 * kc), 23 + yy - 12)
                                                                                                            Else
                                                                                                                g.DrawString(b.Substring(kc, 1), fonttype1, Brushes.Black, xx + j + 5 + oh + ec + (15 * kc), 23 + yy - 8)
                                                                                                            End If
                                                                                                        End If
                                                                                                    End If
                                                                                                End If
                                                                                            End If
                                                                                        Next
                                                                                        ' The bar is 14 px per numerator character plus 5,
                                                                                        ' lengthened by bc when there is a root. For a =
                                                                                        ' "2√3", gc is 47 and the bar runs from X + 5 to X +
                                                                                        ' 60.
                                                                                        gc = a.ToString.Length * 14 + 5
                                                                                        g.DrawLine(pen1b, xx + j + 5, 25 + yy - 12, xx + j + gc + 7 + bc, 25 + yy - 12)
                                                                                        ' The +5 and -5 cancel out, so j grows by gc + 7 +
                                                                                        ' bc, which is 60 for "2√3". i grows by the
                                                                                        ' numerator length plus 1, which is 4.
                                                                                        j = j + gc + 7 + 5 + bc - 5
                                                                                        i = i + a.ToString.Length + 1
                                                                                    End If
                                                                                End If
                                                                            End If
                                                                        Else
                                                                            ' Default branch: any other character is drawn as-is
                                                                            ' on the baseline, and its width comes from its
                                                                            ' Shift_JIS byte count.
                                                                            g.DrawString(Microsoft.VisualBasic.Left(st, 1), fonttype1, Brushes.Black, xx + j, yy)
                                                                            ' A single-byte character takes 14 px and 1 unit.
                                                                            ' Anything else takes 28 px and 2 units, so a
                                                                            ' full-width kana counts twice toward the wrap
                                                                            ' limit.
                                                                            If Microsoft.VisualBasic.Left(st, 1).Length = LenB(Microsoft.VisualBasic.Left(st, 1)) Then
                                                                                j = j + (14)
                                                                                i = i + 1
                                                                            Else
                                                                                ' When the degree sign reaches this branch, it
                                                                                ' advances only 12 px but still counts 2 units.
                                                                                If Microsoft.VisualBasic.Left(st, 1) = "°" Then
                                                                                    j = j + 12
                                                                                Else
                                                                                    j = j + 28
                                                                                End If
                                                                                i = i + 2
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
            ' Wraps when the units reach twice su or the pixel offset goes past 27 px per
            ' full-width character. With su = 18, that is 36 units or more than 486 px.
            If i >= su * 2 Or j > 27 * su Then
                ' Mid(st, 2, 1) is the character after the current one, which has not yet been
                ' removed. A full-width or half-width comma or period there is drawn at the end of
                ' this line, so the next line never starts with punctuation.
                If Mid(st, 2, 1) = "。" Or Mid(st, 2, 1) = "，" Or Mid(st, 2, 1) = "," Or Mid(st, 2, 1) = "｡" Then
                    g.DrawString(Mid(st, 2, 1), fonttype1, Brushes.Black, xx + j, yy)
                    ' The appended space keeps the length in step with the remaining passes, since
                    ' this pass removes two characters: the current one here and the punctuation
                    ' at the Remove below.
                    st &= " "
                    st = st.Remove(0, 1)
                End If
                ac = j
                i = 0
                yy = yy + jj
                j = 0
            End If
            ' Consumes the character handled in this pass, leaving the next one at the front for
            ' the following Left(st, 1).
            st = st.Remove(0, 1)
        Next
        gk.Dispose()
        imgk.Dispose()
    End Sub
    ''' <summary>
    ''' Works like gyou2 but draws into img3 through g3, and its markup is smaller. It has no Þ or Ý
    ''' switches and no root markers in the denominator, so all denominator characters sit at one
    ''' height. Its lowercase test checks a–z on the single leading character.
    ''' </summary>
    Sub gyou23(xx As Integer, yy As Integer, st As String, su As Integer)
        ' These locals hide the img and g fields, so inside this method g is only the 50×100
        ' bracket scratch cell. Every visible stroke goes to g3.
        Dim img As New Bitmap(50, 100)
        Dim g As Graphics = Graphics.FromImage(img)
        Dim i, k, jj, j, ish, oh, ac, bc, ec, fc, cc, dc, gc As Integer
        Dim a, b As String, ta, tb As String
        jj = 40
        yy = 12 + yy
        j = 0
        i = 0

        For k = 1 To st.Length
            ' Lowercase letters are raised 4 px and drawn in fonttype3. m and w advance 22 px and
            ' the others 15, the same as in gyou2.
            If Microsoft.VisualBasic.Left(st, 1) >= "a" And Microsoft.VisualBasic.Left(st, 1) <= "z" Then
                g3.DrawString(Microsoft.VisualBasic.Left(st, 1), fonttype3, Brushes.Black, xx + j, yy - 6 + 2)       '文字の表示
                If Microsoft.VisualBasic.Left(st, 1) = "m" Or Microsoft.VisualBasic.Left(st, 1) = "w" Then
                    j = j + 22
                Else
                    j = j + 15
                End If
                i = i + 1
            Else
                If Microsoft.VisualBasic.Left(st, 1) = "~" Then
                    g3.DrawString("3", fonttype2, Brushes.Black, xx + j + 3, yy)
                    j = j + 12
                    i = i + 1
                Else
                    If Microsoft.VisualBasic.Left(st, 1) = "Í" Then
                        g.FillRectangle(Brushes.White, 0, 0, 50, 100)
                        g.DrawString("(", fonttype1, Brushes.Black, -7, 0)
                        g3.DrawImage(img, xx + j + 5, yy - 12, 50, 200)
                        j = j + 11
                        i = i + 1
                    Else
                        If Microsoft.VisualBasic.Left(st, 1) = "Ì" Then
                            g.FillRectangle(Brushes.White, 0, 0, 50, 100)
                            g.DrawString(")", fonttype1, Brushes.Black, -4, 0)      '文字の表示 ビー文字（）
                            g3.DrawImage(img, xx + j + 3, yy - 12, 50, 200)
                            j = j + 14 - 5 + 3
                            i = i + 1
                        Else
                            If Microsoft.VisualBasic.Left(st, 1) = "Ú" Then
                                g.FillRectangle(Brushes.White, 0, 0, 50, 100)
                                g.DrawString("{", fonttype1, Brushes.Black, -7, 0)      '文字の表示 ビー文字（｛）
                                g3.DrawImage(img, xx + j + 5, yy - 12, 50, 200)
                                j = j + 11
                                i = i + 1
                            Else
                                If Microsoft.VisualBasic.Left(st, 1) = "Ù" Then
                                    g.FillRectangle(Brushes.White, 0, 0, 50, 100)
                                    g.DrawString("}", fonttype1, Brushes.Black, -4, 0)      '文字の表示 ビー文字（）
                                    g3.DrawImage(img, xx + j + 3, yy - 12, 50, 200)
                                    j = j + 14 - 5 + 3
                                    i = i + 1
                                Else
                                    If Microsoft.VisualBasic.Left(st, 1) = "&" Then
                                        st = st.Remove(0, 1) & "   "
                                        fc = st.IndexOf("&")
                                        ta = Microsoft.VisualBasic.Left(st, fc)
                                        tb = ""
                                        For l = 1 To ta.Length + 2
                                            tb = tb + " "
                                        Next
                                        st = st.Remove(0, fc) & tb
                                        g3.DrawString("√", fonttype1, Brushes.Black, xx + j + 3, yy)
                                        g3.DrawString(ta, fonttype1, Brushes.Black, xx + j + 3 + 19, yy)
                                        j = j + (ta.Length * 16) + 24
                                        i = i + ta.Length + 1

                                        g3.DrawLine(pen1b, xx + j - (ta.Length * 16), yy + 1, xx + j, yy + 1)
                                    Else
                                        If Microsoft.VisualBasic.Left(st, 1) = "@" Then
                                            st = st.Remove(0, 1) & "   "
                                            fc = st.IndexOf("@")
                                            ta = Microsoft.VisualBasic.Left(st, fc)
                                            tb = ""
                                            For l = 1 To ta.Length + 2
                                                tb = tb + " "
                                            Next
                                            st = st.Remove(0, fc) & tb
                                            g3.DrawString(ta, fonttype1, Brushes.Black, xx + j + 3, yy)
                                            j = j + (ta.Length * 16)
                                            i = i + ta.Length
                                        Else
                                            If Microsoft.VisualBasic.Left(st, 1) = "¢" Then
                                                st = st.Remove(0, 1) & "   "
                                                fc = st.IndexOf("¢")
                                                ta = Microsoft.VisualBasic.Left(st, fc)
                                                tb = ""
                                                For l = 1 To ta.Length + 2
                                                    tb = tb + " "
                                                Next
                                                st = st.Remove(0, fc) & tb
                                                g3.DrawString(ta, fonttype1, Brushes.Black, xx + j + 3, yy)
                                                j = j + (ta.Length * 16)
                                                i = i + ta.Length
                                                g3.DrawArc(pen1b, xx + j - (ta.Length * 8) - 8, yy - 2, 24, 10, 185, 170)
                                            Else
                                                If Microsoft.VisualBasic.Left(st, 1) = "Æ" Then               '文字の表示 
                                                    g3.DrawString("+", fonttype1, Brushes.Black, xx + j + 3, yy - 2)
                                                    g3.DrawString("-", fonttype1, Brushes.Black, xx + j + 3, yy + 8)
                                                    j = j + 17
                                                    i = i + 1
                                                Else
                                                    If Microsoft.VisualBasic.Left(st, 1) = "^" Then
                                                        g3.DrawString("2", fonttype2, Brushes.Black, xx + j + 3, yy)
                                                        j = j + 12
                                                        i = i + 1
                                                    Else
                                                        If Microsoft.VisualBasic.Left(st, 1) = "Ò" Then
                                                            g3.DrawString("2", fonttype2, Brushes.Black, xx + j + 3, yy - 12)
                                                            j = j + 12
                                                            i = i + 1
                                                        Else
                                                            If Microsoft.VisualBasic.Left(st, 1) = "Ó" Then
                                                                g3.DrawString("3", fonttype2, Brushes.Black, xx + j + 3, yy - 12)
                                                                j = j + 12
                                                                i = i + 1
                                                            Else
                                                                ' The #a/b# fraction follows the same rules as in
                                                                ' gyou2: a / and a closing # must follow, "0" alone
                                                                ' draws 0, and a denominator of "1" draws the
                                                                ' numerator inline.
                                                                If Microsoft.VisualBasic.Left(st, 1) = "#" Then
                                                                    st = st.Remove(0, 1) & "  "
                                                                    ish = st.IndexOf("/")
                                                                    a = Microsoft.VisualBasic.Left(st, ish)
                                                                    st = st.Remove(0, ish + 1) + "                   　  "
                                                                    ish = st.IndexOf("#")
                                                                    b = Microsoft.VisualBasic.Left(st, ish)
                                                                    st = st.Remove(0, ish) + "                    　 "
                                                                    j = j + 2
                                                                    If a = "0" Then
                                                                        g3.DrawString("0", fonttype1, Brushes.Black, xx + j, yy)
                                                                        j = j + 15
                                                                        i = i + 1
                                                                    Else
                                                                        If b = "1" Then
                                                                            g3.DrawString(a, fonttype1, Brushes.Black, xx + j, yy)
                                                                            j = j + ((a.Length) * 15)
                                                                            i = i + (a.ToString.Length)
                                                                        Else
                                                                            If a.ToString.Length < b.ToString.Length Then
                                                                                oh = (b.ToString.Length - a.ToString.Length) * 7
                                                                                ac = xx + j + 5
                                                                                bc = 0
                                                                                cc = 0
                                                                                dc = 0
                                                                                ec = 0
                                                                                fc = 0
                                                                                For jk = 0 To a.Length - 1
                                                                                    If a.Substring(jk, 1) = "√" Then
                                                                                        g3.DrawString("√", fonttype1, Brushes.Black, ac + oh, yy - 12)
                                                                                        cc = ac + 15 + 5
                                                                                        ac = ac + 15 + 2
                                                                                        bc = 6
                                                                                        ec = 2
                                                                                    Else
                                                                                        If a.Substring(jk, 1) = "Æ" Then    ' プラスマイナス
                                                                                            g3.DrawString("+", fonttype1, Brushes.Black, ac + oh, yy - 14)
                                                                                            g3.DrawString("-", fonttype1, Brushes.Black, ac + oh, yy - 4)
                                                                                            ac = ac + 14
                                                                                        Else
                                                                                            If a.Substring(jk, 1) = "^" Then
                                                                                                g3.DrawString("2", fonttype2, Brushes.Black, ac + oh + 4, yy - 12)
                                                                                                ac = ac + 10
                                                                                            Else
                                                                                                If a.Substring(jk, 1) >= "a" And a.Substring(jk, 1) <= "z" Then   ' 数式
                                                                                                    g3.DrawString(a.Substring(jk, 1), fonttype3, Brushes.Black, ac + oh, yy - 12 - 5 + 2)
                                                                                                Else
                                                                                                    g3.DrawString(a.Substring(jk, 1), fonttype1, Brushes.Black, ac + oh, yy - 12)
                                                                                                End If
                                                                                                ac = ac + 14
                                                                                            End If
                                                                                        End If
                                                                                        If bc = 6 Then
                                                                                            If a.Substring(jk, 1) = "+" Or a.Substring(jk, 1) = "-" Then
                                                                                                fc = ac + 5 - 14
                                                                                            End If
                                                                                        End If
                                                                                    End If
                                                                                Next
                                                                                ' cc - 3 equals the position right after the √ (cc
                                                                                ' is the √'s left edge + 20 and the advance is 17),
                                                                                ' so this bar starts where gyou2's counth does. The
                                                                                ' length also matches: 15 px per character from the
                                                                                ' √ on, minus 7, unless a later sign stops it at fc.
                                                                                If a.IndexOf("√") >= 0 Then
                                                                                    g3.DrawLine(pen1b, cc - 3 + oh, yy - 11, If(fc > 0, fc + oh, cc - 3 + oh + 15 * (a.Length - a.IndexOf("√")) - 7), yy - 11)
                                                                                End If

                                                                                ' Without ß or á handling, every plain denominator
                                                                                ' character here sits at yy + 11. Letters go to yy +
                                                                                ' 8 and ^ to yy + 13.
                                                                                For kc = 0 To b.Length - 1
                                                                                    '   線      ルート     数式        ｘ2
                                                                                    If b.Substring(kc, 1) >= "a" And b.Substring(kc, 1) <= "z" Then
                                                                                        g3.DrawString(b.Substring(kc, 1), fonttype3, Brushes.Black, xx + j + 5 + (15 * kc), 23 + yy - 12 - 5 + 2)
                                                                                    Else
                                                                                        If b.Substring(kc, 1) = "^" Then
                                                                                            g3.DrawString("2", fonttype2, Brushes.Black, xx + j + 5 + (15 * kc), 23 + yy - 12 + 2)
                                                                                        Else
                                                                                            g3.DrawString(b.Substring(kc, 1), fonttype1, Brushes.Black, xx + j + 5 + (15 * kc), 23 + yy - 12)
                                                                                        End If
                                                                                    End If
                                                                                Next
                                                                                gc = b.ToString.Length * 13 + 5
                                                                                g3.DrawLine(pen1b, xx + j + 5, 25 + yy - 12, xx + j + gc + 13, 25 + yy - 12)
                                                                                j = j + gc + 7 + 5
                                                                                i = i + b.ToString.Length + 1
                                                                            Else
                                                                                oh = (a.ToString.Length - b.ToString.Length) * 7
                                                                                ac = xx + j + 5
                                                                                bc = 0
                                                                                cc = 0
                                                                                dc = 0
                                                                                ec = 0
                                                                                fc = 0
                                                                                For jk = 0 To a.Length - 1
                                                                                    If a.Substring(jk, 1) = "√" Then
                                                                                        g3.DrawString("√", fonttype1, Brushes.Black, ac, yy - 12)
                                                                                        cc = ac + 15 + 5
                                                                                        ac = ac + 15 + 2
                                                                                        bc = 6
                                                                                        ec = 2
                                                                                    Else
                                                                                        If a.Substring(jk, 1) = "Æ" Then    ' プラスマイナス
                                                                                            g3.DrawString("+", fonttype1, Brushes.Black, ac, yy - 14)
                                                                                            g3.DrawString("-", fonttype1, Brushes.Black, ac, yy - 4)
                                                                                            ac = ac + 14
                                                                                        Else
                                                                                            If a.Substring(jk, 1) = "^" Then
                                                                                                g3.DrawString("2", fonttype2, Brushes.Black, ac + 4, yy - 12)
                                                                                                ac = ac + 10
                                                                                            Else
                                                                                                If a.Substring(jk, 1) >= "a" And a.Substring(jk, 1) <= "z" Then   ' 数式
                                                                                                    g3.DrawString(a.Substring(jk, 1), fonttype3, Brushes.Black, ac, yy - 12 - 5 + 2)
                                                                                                Else
                                                                                                    g3.DrawString(a.Substring(jk, 1), fonttype1, Brushes.Black, ac, yy - 12)
                                                                                                End If
                                                                                                ac = ac + 14
                                                                                            End If
                                                                                        End If
                                                                                        If bc = 6 Then
                                                                                            If a.Substring(jk, 1) = "+" Or a.Substring(jk, 1) = "-" Then
                                                                                                fc = ac + 5 - 14
                                                                                            End If
                                                                                        End If
                                                                                    End If
                                                                                Next

                                                                                If bc = 6 Then
                                                                                    dc = ac + 5
                                                                                    If dc > fc And fc > 0 Then
                                                                                        g3.DrawLine(pen1b, cc, yy - 11, fc, yy - 11)
                                                                                    Else
                                                                                        g3.DrawLine(pen1b, cc, yy - 11, dc, yy - 11)
                                                                                    End If
                                                                                End If
                                                                                For kc = 0 To b.Length - 1
                                                                                    '   線      ルート     数式        ｘ2
                                                                                    If b.Substring(kc, 1) >= "a" And b.Substring(kc, 1) <= "z" Then
                                                                                        g3.DrawString(b.Substring(kc, 1), fonttype3, Brushes.Black, xx + j + 5 + oh + ec + (15 * kc), 23 + yy - 12 - 5 + 2)
                                                                                    Else
                                                                                        If b.Substring(kc, 1) = "^" Then
                                                                                            g3.DrawString("2", fonttype2, Brushes.Black, xx + j + 5 + oh + ec + (15 * kc), 23 + yy - 12 + 2)
                                                                                        Else
                                                                                            g3.DrawString(b.Substring(kc, 1), fonttype1, Brushes.Black, xx + j + 5 + oh + ec + (15 * kc), 23 + yy - 12)
                                                                                        End If
                                                                                    End If
                                                                                Next
                                                                                gc = a.ToString.Length * 14 + 5
                                                                                g3.DrawLine(pen1b, xx + j + 5, 25 + yy - 12, xx + j + gc + 7 + bc, 25 + yy - 12)
                                                                                j = j + gc + 7 + 5 + bc - 5
                                                                                i = i + a.ToString.Length + 1
                                                                            End If
                                                                        End If
                                                                    End If
                                                                Else
                                                                    ' Width rule as in gyou2: a single-byte Shift_JIS
                                                                    ' character is 14 px and 1 unit, the degree sign is
                                                                    ' 12 px, and other wide characters are 28 px. Wide
                                                                    ' characters, the degree sign included, count 2
                                                                    ' units.
                                                                    g3.DrawString(Microsoft.VisualBasic.Left(st, 1), fonttype1, Brushes.Black, xx + j, yy)
                                                                    If Microsoft.VisualBasic.Left(st, 1).Length = LenB(Microsoft.VisualBasic.Left(st, 1)) Then
                                                                        j = j + (14)
                                                                        i = i + 1
                                                                    Else
                                                                        If Microsoft.VisualBasic.Left(st, 1) = "°" Then
                                                                            j = j + 12
                                                                        Else
                                                                            j = j + 28
                                                                        End If
                                                                        i = i + 2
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

            ' Same wrap test and punctuation pull-up as gyou2. Lines are 40 px apart and restart
            ' at j = 0.
            If i >= su * 2 Or j > 27 * su Then
                If Mid(st, 2, 1) = "。" Or Mid(st, 2, 1) = "，" Or Mid(st, 2, 1) = "," Or Mid(st, 2, 1) = "｡" Then
                    g3.DrawString(Mid(st, 2, 1), fonttype1, Brushes.Black, xx + j, yy)
                    st &= " "
                    st = st.Remove(0, 1)
                End If
                ac = j
                i = 0
                yy = yy + jj
                j = 0
            End If
            ' Removes the character handled in this pass, so the fixed loop count lines up with
            ' the shrinking string.
            st = st.Remove(0, 1)
        Next
        g.Dispose()
        img.Dispose()
    End Sub
    ''' <summary>
    ''' After a Yes answer, puts the picture box's current image, the canvas filled by Form63_Load,
    ''' on the clipboard. The True argument keeps the data on the clipboard after the program exits.
    ''' </summary>
    Private Sub PictureBox1_MouseClick(sender As Object, e As MouseEventArgs) Handles PictureBox1.MouseClick

        Dim r As New DialogResult
        r = MessageBox.Show("クリックボードにコピーしますか？", "", MessageBoxButtons.YesNo, MessageBoxIcon.Information)
        If r = Windows.Forms.DialogResult.Yes Then
            With PictureBox1
                If Not .Image Is Nothing Then
                    'クリップボードに画像を設定
                    Clipboard.SetDataObject(.Image, True)
                End If

            End With

            MessageBox.Show("クリックボードにコピーしました。")
        End If
    End Sub
    Public Sub Zukei1(x1 As Integer, x2 As Integer)
        pg.FillRectangle(Brushes.White, 0, 0, 600, 600)
        For i = 0 To x2 - 1
            pg.DrawLine(pen2b, 100, 200 + (50 * i), 100 + (70 * (x1 - 1)), 200 + (50 * i))
        Next
        For i = 0 To x1 - 1
            pg.DrawLine(pen2b, 100 + (70 * i), 200, 100 + (70 * i), 200 + (50 * (x2 - 1)))
        Next
        ' The start label sits left of the bottom row at (40, 200 + 50·(x2 - 1)). The end label
        ' sits 20 px above the top-right corner, which is (310, 180) for x1 = 4.
        pg.DrawString("出発", fnt, Brushes.Black, 40, 200 + (50 * (x2 - 1)))
        pg.DrawString("終点", fnt, Brushes.Black, 100 + (70 * (x1 - 1)), 180)
    End Sub
    ''' <summary>
    ''' Draws a staircase that steps down to the left, with x1 steps, and a short floor with a
    ''' label. Each step is a 20-px riser at x = 500 - 40i followed by a 40-px tread leftwards,
    ''' starting under a 40-px top landing from 500 to 540 at y = 200.
    ''' </summary>
    Public Sub Zukei2(x1 As Integer)
        pg.FillRectangle(Brushes.White, 0, 0, 600, 600)
        pg.DrawLine(pen2b, 500, 200, 540, 200)
        For i = 0 To x1 - 1
            pg.DrawLine(pen2b, 500 - (40 * i), 200 + (i * 20), 500 - (40 * i), 220 + (i * 20))
            pg.DrawLine(pen2b, 500 - (40 * i), 220 + (i * 20), 500 - (40 * (i + 1)), 220 + (i * 20))
        Next
        ' The floor line continues 10 px past the last tread and the label is placed there. For x1
        ' = 3, the last tread ends at (380, 260), the floor runs from x = 370 to 380, and the
        ' label sits at (370, 260).
        pg.DrawLine(pen2b, 500 - (40 * (x1 - 1)) - 50, 220 + ((x1 - 1) * 20), 500 - (40 * (x1)), 220 + ((x1 - 1) * 20))
        pg.DrawString("床", fnt, Brushes.Black, 500 - (40 * (x1 - 1)) - 50, 220 + ((x1 - 1) * 20))
    End Sub
    ''' <summary>
    ''' Draws the same grid as Zukei1 and marks the node in column x4 and row x5 with a dot labelled
    ''' Ａ. Both indexes are 1-based from the top-left; x4 = 2 and x5 = 3 put the dot's centre at
    ''' (170, 300).
    ''' </summary>
    Public Sub Zukei3(x1 As Integer, x2 As Integer, x4 As Integer, x5 As Integer)
        pg.FillRectangle(Brushes.White, 0, 0, 600, 600)
        For i = 0 To x2 - 1
            pg.DrawLine(pen2b, 100, 200 + (50 * i), 100 + (70 * (x1 - 1)), 200 + (50 * i))
        Next
        For i = 0 To x1 - 1
            pg.DrawLine(pen2b, 100 + (70 * i), 200, 100 + (70 * i), 200 + (50 * (x2 - 1)))
        Next
        ' An 8×8 ellipse offset by 4 px on each axis, so it is centred on the grid node.
        pg.FillEllipse(Brushes.Black, 100 + ((x4 - 1) * 70) - 4, 200 + (50 * (x5 - 1)) - 4, 8, 8)
        pg.DrawString("Ａ", fnt, Brushes.Black, 100 + ((x4 - 1) * 70), 200 + (50 * (x5 - 1)))
        pg.DrawString("出発", fnt, Brushes.Black, 40, 200 + (50 * (x2 - 1)))
        pg.DrawString("終点", fnt, Brushes.Black, 100 + (70 * (x1 - 1)), 180)
    End Sub
    ''' <summary>
    ''' Builds the sheet: it picks the fonts, copies the data from Form61, paints img white, draws
    ''' the chosen layout, adds the column divider, and scales the result into canvas for
    ''' PictureBox1. The renderers depend on this order, because the fonttype fields are Nothing
    ''' until the first step runs.
    ''' </summary>
    Private Sub Form63_Load(sender As Object, e As EventArgs) Handles MyBase.Load

        ' Form61.RadioButton1 switches between the bold trio and the regular trio. The choice
        ' applies to everything gyou2 draws afterwards.
        If Form61.RadioButton1.Checked Then
            fonttype1 = fntb
            fonttype2 = fnttb
            fonttype3 = fntccb

        Else
            fonttype1 = fnt
            fonttype2 = fntt
            fonttype3 = fntcc

        End If
        Dim i, j As Integer, k As Integer
        ' Only indexes 1 to 100 are copied. Every index Form63_Load reads later falls in this
        ' range, from mondai(1) to mondai(36) and moniti(1) to moniti(7).
        For k = 1 To 100
            moniti(k) = Form61.moniti(k)
            monkotas(k) = Form61.monkotas(k)
            za(k) = Form61.za(k)
        Next

        For k = 1 To 100
            mondai(k) = Form61.mondai(k)
        Next
        ' A new Bitmap starts transparent, so the white fill gives the sheet its paper background
        ' before any text is drawn.
        g.FillRectangle(Brushes.White, 0, 0, img.Width, img.Height)
        Dim ye As Integer
        monnum = Form61.monnum

        ' Layouts 1 to 4 draw a heading and three sub-items, each with a monkotas row. Layout 5
        ' draws a heading and one monkotas row. Layout 6 adds a staircase figure behind that. Any
        ' other value draws nothing, so only the divider appears.
        Select Case monnum
            Case 1 To 4
                ye = 653
                Dim xx As Integer = 60
                For i = 1 To 3

                    ' Each of the three rows is 645 px tall, and 3 × 645 = 1935, the full height
                    ' of img. j is the row's top edge.
                    Select Case i
                        Case 1
                            j = 0
                        Case 2
                            j = 645
                        Case 3
                            j = 1290
                    End Select
                    ' Problem numbers are full-width digits followed by a period, drawn 13 px
                    ' below the heading offset. The left column holds problems 1 to 3, and the
                    ' right column, shifted by ye = 653, holds 4 to 6.
                    g.DrawString(StrConv(i.ToString, VbStrConv.Wide) + ".", fnt, Brushes.Black, 0, moniti(1) + 13 + j)
                    g.DrawString("(1)", fnt, Brushes.Black, 20, moniti(2) + 13 + j)
                    g.DrawString("(2)", fnt, Brushes.Black, 20, moniti(3) + 13 + j)
                    g.DrawString("(3)", fnt, Brushes.Black, 20, moniti(4) + 13 + j)
                    ' Headings wrap at 20 full-width characters from x = 20. Sub-items start at x
                    ' = 50 and wrap at 18, so a full line ends near 50 + 486 px, within the 653-px
                    ' column.
                    gyou2(20, moniti(1) + j, mondai(i), 20)
                    ' Problem p's sub-item n is mondai(10·n + p), and its answer row is
                    ' monkotas(10·n + p) at moniti(4 + n). For problem 2, sub-item (1) is
                    ' mondai(12), and its monkotas row is monkotas(12) at moniti(5).
                    gyou2(50, moniti(2) + j, mondai(10 + i), 18)
                    gyou2(50, moniti(5) + j, monkotas(10 + i), 18)
                    gyou2(50, moniti(3) + j, mondai(20 + i), 18)
                    gyou2(50, moniti(6) + j, monkotas(20 + i), 18)
                    gyou2(50, moniti(4) + j, mondai(30 + i), 18)
                    gyou2(50, moniti(7) + j, monkotas(30 + i), 18)

                    ' The right column repeats the same drawing with p = i + 3. In the middle row,
                    ' i = 2, this is problem 5, which uses mondai(5), 15, 25 and 35.
                    g.DrawString(StrConv((i + 3).ToString, VbStrConv.Wide) + ".", fnt, Brushes.Black, 0 + ye, moniti(1) + 13 + j)
                    g.DrawString("(1)", fnt, Brushes.Black, 20 + ye, moniti(2) + 13 + j)
                    g.DrawString("(2)", fnt, Brushes.Black, 20 + ye, moniti(3) + 13 + j)
                    g.DrawString("(3)", fnt, Brushes.Black, 20 + ye, moniti(4) + 13 + j)
                    gyou2(20 + ye, moniti(1) + j, mondai(3 + i), 20)
                    gyou2(50 + ye, moniti(2) + j, mondai(13 + i), 18)
                    gyou2(50 + ye, moniti(5) + j, monkotas(13 + i), 18)
                    gyou2(50 + ye, moniti(3) + j, mondai(23 + i), 18)
                    gyou2(50 + ye, moniti(6) + j, monkotas(23 + i), 18)
                    gyou2(50 + ye, moniti(4) + j, mondai(33 + i), 18)
                    gyou2(50 + ye, moniti(7) + j, monkotas(33 + i), 18)
                Next
            ' Only the heading and monkotas(p) are drawn, with monkotas(p) on the moniti(5) row.
            Case 5
                ye = 653
                Dim xx As Integer = 60

                For i = 1 To 3

                    Select Case i
                        Case 1
                            j = 0
                        Case 2
                            j = 645
                        Case 3
                            j = 1290

                    End Select
                    g.DrawString(StrConv(i.ToString, VbStrConv.Wide) + ".", fnt, Brushes.Black, 0, moniti(1) + 13 + j)
                    gyou2(20, moniti(1) + j, mondai(i), 20)
                    gyou2(50, moniti(5) + j, monkotas(i), 18)

                    g.DrawString(StrConv((i + 3).ToString, VbStrConv.Wide) + ".", fnt, Brushes.Black, 0 + ye, moniti(1) + 13 + j)
                    gyou2(20 + ye, moniti(1) + j, mondai(3 + i), 20)
                    gyou2(50 + ye, moniti(5) + j, monkotas(3 + i), 18)
                Next
            ' Like layout 5, with a staircase figure under each problem.
            Case 6
                ye = 653
                Dim xx As Integer = 60

                For i = 1 To 3

                    Select Case i
                        Case 1
                            j = 0
                        Case 2
                            j = 645
                        Case 3
                            j = 1290

                    End Select
                    ' The step count comes from Form61.monkotas(10 + p) parsed as an integer. Text
                    ' that is not a number makes Integer.Parse throw FormatException and stops the
                    ' load. Zukei2 clears pic first, so each problem gets only its own figure.
                    Zukei2(Integer.Parse(Form61.monkotas(10 + i)))
                    ' The figure is pasted at the row's top-left corner before the problem text,
                    ' so the text drawn next is laid over the figure's white background instead of
                    ' being hidden by it.
                    g.DrawImage(pic, 0, j)
                    g.DrawString(StrConv(i.ToString, VbStrConv.Wide) + ".", fnt, Brushes.Black, 0, moniti(1) + 13 + j)
                    gyou2(20, moniti(1) + j, mondai(i), 20)
                    gyou2(50, moniti(5) + j, monkotas(i), 18)
                    Zukei2(Integer.Parse(Form61.monkotas(13 + i)))
                    g.DrawImage(pic, ye, j)
                    g.DrawString(StrConv((i + 3).ToString, VbStrConv.Wide) + ".", fnt, Brushes.Black, 0 + ye, moniti(1) + 13 + j)
                    gyou2(20 + ye, moniti(1) + j, mondai(3 + i), 20)
                    gyou2(50 + ye, moniti(5) + j, monkotas(3 + i), 18)
                Next
            Case Else

        End Select



        ' Vertical rule between the columns at x = 650, 3 px before the right column's origin of
        ' 653. It runs from y = 50 to 1910.
        g.DrawLine(pen1b, 650, 50, 650, 1910)


        ' Scales the full 1300×1935 sheet down into the 610×908 display bitmap. The same img,
        ' unscaled, is what pd_PrintPage later prints.
        gc.DrawImage(img, 0, 0, 610, 908)
        ' The box holds the canvas bitmap object, so PictureBox1_MouseClick copies this same
        ' image.
        PictureBox1.Image = canvas


    End Sub


End Class
