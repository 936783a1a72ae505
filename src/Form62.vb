' Builds a printable worksheet page from problem data held by Form61 and lets the user print it or
' copy it to the clipboard. On load the form picks one of two font sets, copies Form61's position,
' text and per-problem arrays, and lays out six numbered problems in three rows and two columns on
' the 1300x1935 bitmap img through its Graphics g. Each problem's text goes through gyou2, which
' draws a string one character at a time, reads inline marker characters for fractions, roots,
' powers, stretched brackets and arcs, and wraps lines by a width budget; gyou23 does the same
' onto the smaller img3. The Zukei routines draw figures into the shared 600x600 pic, which the
' loader copies onto img for one layout. The finished img becomes PictureBox1.Image, and both
' printing and clipboard copying work from that image.
Imports System.Drawing.Printing

Public Class Form62

    Dim memoryImage As Bitmap
    Public canvas As New Bitmap(1300, 1935)  '全体
    Public gc As Graphics = Graphics.FromImage(canvas)

    ''' <summary>
    ''' Page bitmap that the loader clears, fills and hands to PictureBox1. gyou2 and gkakko draw
    ''' through g, so they change this page directly and must run after it has been cleared.
    ''' </summary>
    Dim img As Bitmap = New Bitmap(1300, 1935)
    Dim g As Graphics = Graphics.FromImage(img)
    Dim img2 As Bitmap = New Bitmap(600, 600)
    Dim g2 As Graphics = Graphics.FromImage(img2)
    ''' <summary>
    ''' Narrow 300x600 scratch page; gyou23 and kakko draw on it through g3 instead of on the main
    ''' page.
    ''' </summary>
    Dim img3 As Bitmap = New Bitmap(300, 600)
    Dim g3 As Graphics = Graphics.FromImage(img3)
    Dim img4 As Bitmap = New Bitmap(600, 600)
    Dim g4 As Graphics = Graphics.FromImage(img4)

    ''' <summary>
    ''' Figure buffer shared by the Zukei routines. Each one first paints it white, so it holds only
    ''' the latest figure until the caller copies it onto img.
    ''' </summary>
    Dim pic As Bitmap = New Bitmap(600, 600)
    Dim pg As Graphics = Graphics.FromImage(pic)

    ''' <summary>
    ''' Fonts and pens are created once per form and reused by every drawing call. fonttype1 to
    ''' fonttype3 are later set to point at some of these fonts.
    ''' </summary>
    Dim fntcm As New System.Drawing.Font("Times New Roman", 23.0!)  '図形計量
    Dim fnts As New System.Drawing.Font("ＭＳ Ｐ明朝", 16.0!)
    Dim fnt As New System.Drawing.Font("ＭＳ 明朝", 20.0!)  'フォント設定
    Dim fntb As New System.Drawing.Font("ＭＳ 明朝", 20.0!, FontStyle.Bold)
    Dim fntn As New System.Drawing.Font("ＭＳ 明朝", 20.0!, FontStyle.Italic)  '予備イ
    Dim fnti As New System.Drawing.Font("ＭＳ 明朝", 20.0!, FontStyle.Italic)  'イタリック
    Dim fntc As New System.Drawing.Font("Times New Roman", 26.0!)
    Dim fntcc As New System.Drawing.Font("Times New Roman", 22.0!, FontStyle.Italic)  'アルファベット
    Dim fntccb As New System.Drawing.Font("Times New Roman", 22.0!, FontStyle.Italic Or FontStyle.Bold)   'ボールド
    Dim fntg As New System.Drawing.Font("ＭＳ 明朝", 16.0!)
    Dim fntgi As New System.Drawing.Font("ＭＳ 明朝", 16.0!, FontStyle.Italic)
    Dim fntge As New System.Drawing.Font("Times New Roman", 16.0!, FontStyle.Italic)
    Dim fnt1 As New System.Drawing.Font("ＭＳ Ｐゴシック", 20.0!)
    Dim fntt As New System.Drawing.Font("ＭＳ Ｐゴシック", 12.0!)
    Dim fnttb As New System.Drawing.Font("ＭＳ Ｐゴシック", 12.0!, FontStyle.Bold)   'ボールド
    Dim fnte As New System.Drawing.Font("Times New Roman", 32.0!, FontStyle.Italic)

    ''' <summary>
    ''' Pen widths are in pixels: pen1b draws fraction bars, root overlines and arcs, and pen2b
    ''' draws the figure lines.
    ''' </summary>
    Dim pen1b As New Pen(Color.Black, 1)
    Dim pen2b As New Pen(Color.Black, 2)
    Dim pen3b As New Pen(Color.Black, 3)
    Dim pen4b As New Pen(Color.Black, 4)

    Dim hpen As New Pen(Color.Black, 1)  '補助
    Dim npen As New Pen(Color.Black, 1)  '補助
    Dim pen1r As New Pen(Color.Red, 1)  '赤
    Private rnd As New System.Random()

    ''' <summary>
    ''' Per-problem data copied from Form61 in Form62_Load, used from index 1 upward. moniti holds
    ''' the vertical offsets of the heading and the three sub-question rows inside one problem
    ''' block, mondai holds the marked-up texts, and monnum selects the layout.
    ''' </summary>
    Public moniti(100) As Integer
    Public monkotas(100) As String
    Public mondai(120) As String
    Public monnum As Integer

    ''' <summary>
    ''' Active font set chosen in Form62_Load: fonttype1 for ordinary text, fonttype2 for the small
    ''' raised or lowered digits, and fonttype3 for Latin letters. gyou2 and gyou23 read these, so
    ''' they must not run before the load handler has set them.
    ''' </summary>
    Private fonttype1 As System.Drawing.Font
    Private fonttype2 As System.Drawing.Font
    Private fonttype3 As System.Drawing.Font

    Public za(100) As String

    ''' <summary>
    ''' Counts the string's bytes in Shift_JIS, where single-byte characters take 1 byte and
    ''' Japanese full-width characters take 2 ("A" gives 1, "あ" gives 2). gyou2 and gyou23 compare
    ''' this with Length to tell half-width characters from full-width ones.
    ''' </summary>
    Public Shared Function LenB(ByVal stTarget As String) As Integer
        Return System.Text.Encoding.GetEncoding("Shift_JIS").
                   GetByteCount(stTarget)
    End Function
    ''' <summary>
    ''' Returns the last iLength characters, or the whole string when iLength is larger:
    ''' sRight("abcde", 2) gives "de", and sRight("ab", 5) gives "ab". A negative length makes
    ''' Substring throw.
    ''' </summary>
    Public Shared Function sRight(ByVal stTarget As String,
                  ByVal iLength As Integer) As String
        If iLength <= stTarget.Length Then
            Return stTarget.Substring(stTarget.Length - iLength)
        Else
            Return stTarget
        End If
    End Function
    ''' <summary>
    ''' Returns the first iLength characters, or the whole string when iLength exceeds its length:
    ''' sLeft("abcde", 2) gives "ab".
    ''' </summary>
    Public Shared Function sLeft(ByVal stTarget As String,
                  ByVal iLength As Integer) As String
        If iLength <= stTarget.Length Then
            Return stTarget.Substring(0, iLength)
        Else
            Return stTarget
        End If
    End Function

    ''' <summary>
    ''' Prints the page now shown in PictureBox1. The user picks a printer first and the margins
    ''' second, and pd_PrintPage draws the image.
    ''' </summary>
    Private Sub Button1_Click(ByVal sender As System.Object,
       ByVal e As System.EventArgs) Handles Button1.Click

        Dim pd As New PrintDocument()
        'PrintPageイベントハンドラの追加
        AddHandler pd.PrintPage, AddressOf pd_PrintPage

        '印刷するプリンタを選択するダイアログボックスを表示する
        Dim dlg As New PrintDialog()
        dlg.Document = pd
        '余白を設定するダイアログボックスを表示する
        Dim dlg2 As New PageSetupDialog()
        dlg2.Document = pd
        ' PageSettings margins are in hundredths of an inch, so 150 leaves 1.5 inches on every
        ' side. They are set before the dialog opens so that it starts from these values.
        dlg2.PageSettings.Margins.Top = 150 '省略時100
        dlg2.PageSettings.Margins.Bottom = 150  '省略時100
        dlg2.PageSettings.Margins.Right = 150
        dlg2.PageSettings.Margins.Left = 150

        ' Cancelling either dialog returns before Print, so nothing is sent to the printer. The
        ' printer dialog is shown before the margin dialog.
        If dlg.ShowDialog() <> DialogResult.OK Then
            Return
        End If
        If dlg2.ShowDialog() <> DialogResult.OK Then
            Return
        End If

        '印刷する
        pd.Print()

    End Sub

    ''' <summary>
    ''' Scales the whole PictureBox1 image into the margin rectangle, stretching it to that
    ''' rectangle's shape, and ends the job after one page.
    ''' </summary>
    Private Sub pd_PrintPage(ByVal sender As Object,
            ByVal e As PrintPageEventArgs)

        '印刷する長方形領域
        Dim rect As Rectangle = e.MarginBounds
        'イメージの描画
        e.Graphics.DrawImage(PictureBox1.Image, rect)
        'PrintPageイベントを発生させない
        e.HasMorePages = False

    End Sub

    ''' <summary>
    ''' Draws a "{" into a 30x60 tile and stretches it onto g3 at 30 px wide and bai px high,
    ''' shifted 10 px left and 13 px up from (xx, yy); bai = 120 doubles the glyph's height. The
    ''' tile's white background also covers whatever lies under it.
    ''' </summary>
    Sub kakko(ByVal xx As Integer, ByVal yy As Integer, ByVal bai As Integer)
        Dim img44 As Bitmap = New Bitmap(30, 60)
        Dim g44 As Graphics = Graphics.FromImage(img44)
        g44.FillRectangle(Brushes.White, 0, 0, 30, 60)
        g44.DrawString("{", fntc, Brushes.Black, 0, 0)
        g3.DrawImage(img44, xx - 10, yy - 13, 30, bai)
        g44.Dispose()
        img44.Dispose()
    End Sub
    ''' <summary>
    ''' Same stretched brace as kakko, but drawn on the main page through g rather than on img3.
    ''' </summary>
    Sub gkakko(ByVal xx As Integer, ByVal yy As Integer, ByVal bai As Integer)
        Dim img44 As Bitmap = New Bitmap(30, 60)
        Dim g44 As Graphics = Graphics.FromImage(img44)
        g44.FillRectangle(Brushes.White, 0, 0, 30, 60)
        g44.DrawString("{", fntc, Brushes.Black, 0, 0)
        g.DrawImage(img44, xx - 10, yy - 13, 30, bai)
        g44.Dispose()
        img44.Dispose()
    End Sub
    ''' <summary>
    ''' Renders st on the page through g, starting 12 px below yy, and wraps after about su
    ''' full-width characters. For every input character it either draws it, or parses a delimited
    ''' construct and draws that, then advances the pen x (zengw) and a width count in half-width
    ''' units (zengw2). st is consumed from the front as it goes.
    ''' </summary>
    Sub gyou2(ByVal xx As Integer, ByVal yy As Integer, ByVal st As String, ByVal su As Integer)
        '■複数行 
        Dim i As Integer '全体用
        ' Fraction layout state: okuri becomes 6 once the numerator holds a √ and widens the bar
        ' by that much. okuri2 is the x where the root's overline starts, okuri3 the x where a
        ' following + or - cuts it short, okuri1 the numerator's end, and okuri4 a 2 px shift of
        ' the denominator after a root.
        Dim okuri As Integer
        Dim okuri1 As Integer
        Dim okuri2 As Integer
        Dim okuri3 As Integer
        Dim okuri4 As Integer

        ' 50x100 scratch tile for bracket glyphs, reused by every bracket case, which is why each
        ' case repaints it white before drawing.
        Dim img34 As Bitmap = New Bitmap(50, 100)
        Dim g34 As Graphics = Graphics.FromImage(img34)
        Dim lnn As Integer
        Dim lnn2 As Integer
        ' zengw is the pixel offset from xx on the current line and zengw2 the same width counted
        ' in half-width units; both restart at 0 on each wrapped line.
        Dim zengw As Integer
        Dim zengw1 As Integer
        Dim zengw2 As Integer
        Dim offset As Integer
        Dim offset2 As Integer
        Dim kk As String
        Dim zz As Integer

        Dim zz1 As String
        Dim zz2 As String
        Dim zz3 As Integer

        ' Set and cleared by marker characters in the main text and set by the radical markers in
        ' a denominator. It is read only while drawing denominators, where it drops plain
        ' characters 4 px lower.
        Dim rui As Boolean = False
        ' Line height: each wrap moves yy down 40 px.
        i = 40
        yy = 12 + yy
        zengw = 0  '全角幅
        zengw2 = 0  '全角幅

        ' The loop count is st's length at entry and does not change. Every pass removes at least
        ' one character, and the constructs that consume more pad st with spaces, so the string
        ' never runs out before the loop ends. The extra spaces are drawn as blanks.
        For x1 = 1 To st.Length '全体文字数
            ' Marker characters only switch rui; they draw nothing and do not advance the pen.
            If Microsoft.VisualBasic.Left(st, 1) = "Þ" Then 'ルビ開始指定文字
                rui = True
            ElseIf Microsoft.VisualBasic.Left(st, 1) = "Ý" Then 'ルビ終了指定文字
                rui = False
            ElseIf Microsoft.VisualBasic.Left(st, 1) >= "a" And Microsoft.VisualBasic.Left(st, x1) < "{" Then
                ' Latin letters use fonttype3, drawn 4 px higher than plain text, and advance 15
                ' px, or 22 px for the wider m and w. Each counts as one half-width unit.
                g.DrawString(Microsoft.VisualBasic.Left(st, 1), fonttype3, Brushes.Black, xx + zengw, yy - 6 + 2)
                If Microsoft.VisualBasic.Left(st, 1) = "m" Or Microsoft.VisualBasic.Left(st, 1) = "w" Then
                    zengw = zengw + 22
                Else
                    zengw = zengw + 15 'アルファベット
                End If
                zengw2 = zengw2 + 1 'アルファベット
            ElseIf Microsoft.VisualBasic.Left(st, 1) = "~" Then
                g.DrawString("3", fonttype2, Brushes.Black, xx + zengw + 3, yy)
                zengw = zengw + 12 '全角 
                zengw2 = zengw2 + 1 '全角 

            ElseIf Microsoft.VisualBasic.Left(st, 1) = "¡" Then
                g.DrawString("4", fonttype2, Brushes.Black, xx + zengw + 3, yy)
                zengw = zengw + 12 '全角 
                zengw2 = zengw2 + 1 '全角 

            ElseIf Microsoft.VisualBasic.Left(st, 1) = "Í" Then
                ' Draws the bracket into the tile, then stretches the tile to 50x200 starting 12
                ' px above the line, so the bracket appears twice as tall and reaches into the
                ' following line. The tile's white fill also covers anything already drawn under
                ' that 50x200 area.
                g34.FillRectangle(Brushes.White, 0, 0, 50, 100)
                g34.DrawString("(", fonttype1, Brushes.Black, -7, 0)
                g.DrawImage(img34, xx + zengw + 5, yy - 12, 50, 200)
                zengw = zengw + 11 '全角
                zengw2 = zengw2 + 1 '全角 
            ElseIf Microsoft.VisualBasic.Left(st, 1) = "Ì" Then
                g34.FillRectangle(Brushes.White, 0, 0, 50, 100)
                g34.DrawString(")", fonttype1, Brushes.Black, -4, 0)
                g.DrawImage(img34, xx + zengw + 3, yy - 12, 50, 200)
                ' Closing brackets advance 12 px and opening ones 11 px.
                zengw = zengw + 14 - 5 + 3 '全角
                zengw2 = zengw2 + 1 '全角 
            ElseIf Microsoft.VisualBasic.Left(st, 1) = "Ú" Then
                g34.FillRectangle(Brushes.White, 0, 0, 50, 100)
                g34.DrawString("{", fonttype1, Brushes.Black, -7, 0)
                g.DrawImage(img34, xx + zengw + 5, yy - 12, 50, 200)
                zengw = zengw + 11 '全角
                zengw2 = zengw2 + 1 '全角 
            ElseIf Microsoft.VisualBasic.Left(st, 1) = "Ù" Then
                g34.FillRectangle(Brushes.White, 0, 0, 50, 100)
                g34.DrawString("}", fonttype1, Brushes.Black, -4, 0)
                g.DrawImage(img34, xx + zengw + 3, yy - 12, 50, 200)
                zengw = zengw + 14 - 5 + 3 '全角
                zengw2 = zengw2 + 1 '全角 

            ElseIf Microsoft.VisualBasic.Left(st, 1) = "&" Then
                ' "&text&" is a square root. The opening & is dropped, text runs up to the next &,
                ' and the text is removed so that the closing & is left at the front for the
                ' removal at the end of the pass. A closing & must follow, because IndexOf returns
                ' -1 otherwise.
                st = st.Remove(0, 1) & "   "
                zz = st.IndexOf("&")
                zz1 = Microsoft.VisualBasic.Left(st, zz)
                kk = ""
                For k1 = 1 To zz1.Length + 2
                    kk = kk & " "
                Next k1
                st = st.Remove(0, zz) & kk
                ' The √ glyph is drawn first and the radicand 19 px to its right.
                g.DrawString("√", fonttype1, Brushes.Black, xx + zengw + 3, yy)
                g.DrawString(zz1, fonttype1, Brushes.Black, xx + zengw + 3 + 19, yy)
                ' The pen advances 16 px per radicand character plus 24. For "&3&" it advances 40
                ' px, and the overline drawn next covers the last 16 px, above the "3".
                zengw = zengw + zz1.Length * 16 + 24
                zengw2 = zengw2 + zz1.Length + 1
                g.DrawLine(pen1b, xx + zengw - zz1.Length * 16, yy + 1, xx + zengw, yy + 1)
            ElseIf Microsoft.VisualBasic.Left(st, 1) = "@" Then
                ' "@text@" draws the enclosed text as one string without per-character handling,
                ' advancing 16 px per character.
                st = st.Remove(0, 1) & "   "
                zz = st.IndexOf("@")
                zz1 = Microsoft.VisualBasic.Left(st, zz)
                kk = ""
                For k1 = 1 To zz1.Length + 2
                    kk = kk & " "
                Next k1
                st = st.Remove(0, zz) & kk
                g.DrawString(zz1, fonttype1, Brushes.Black, xx + zengw + 3, yy)
                zengw = zengw + zz1.Length * 16
                zengw2 = zengw2 + zz1.Length
            ElseIf Microsoft.VisualBasic.Left(st, 1) = "¢" Then '⌒
                ' Parses the text between two "¢" characters the same way as "@" and then adds an
                ' arc over it.
                st = st.Remove(0, 1) & "   "
                zz = st.IndexOf("¢")
                zz1 = Microsoft.VisualBasic.Left(st, zz)
                kk = ""
                For k1 = 1 To zz1.Length + 2
                    kk = kk & " "
                Next k1
                st = st.Remove(0, zz) & kk
                g.DrawString(zz1, fonttype1, Brushes.Black, xx + zengw + 3, yy)
                zengw = zengw + zz1.Length * 16
                zengw2 = zengw2 + zz1.Length
                ' The arc is the top part of a 24x10 ellipse, starting at 185 degrees and sweeping
                ' 170, with its box beginning half the text width plus 8 px back from the new pen
                ' position, which puts it near the middle of the text.
                g.DrawArc(pen1b, xx + zengw - zz1.Length * 8 - 8, yy - 2, 24, 10, 185, 170)
            ElseIf Microsoft.VisualBasic.Left(st, 1) = "Æ" Then '複合数
                g.DrawString("+", fonttype1, Brushes.Black, xx + zengw + 3, yy - 2)
                g.DrawString("-", fonttype1, Brushes.Black, xx + zengw + 3, yy + 8)
                zengw = zengw + 17 '全角
                zengw2 = zengw2 + 1
            ElseIf Microsoft.VisualBasic.Left(st, 1) = "^" Then 'べき乗
                g.DrawString("2", fonttype2, Brushes.Black, xx + zengw + 3, yy)
                zengw = zengw + 12 '全角 
                zengw2 = zengw2 + 1 '全角 
            ElseIf Microsoft.VisualBasic.Left(st, 1) = "Ò" Then 'べき乗
                g.DrawString("2", fonttype2, Brushes.Black, xx + zengw + 3, yy - 12)
                zengw = zengw + 12 '全角 
                zengw2 = zengw2 + 1 '全角 
            ElseIf Microsoft.VisualBasic.Left(st, 1) = "Ó" Then 'べき乗
                g.DrawString("3", fonttype2, Brushes.Black, xx + zengw + 3, yy - 12)
                zengw = zengw + 12 '全角 
                zengw2 = zengw2 + 1 '全角 
            ElseIf Microsoft.VisualBasic.Left(st, 1) = "#" Then
                ' "#num/den#" is a fraction. zz1 takes the text before "/", and zz2 the text after
                ' it up to the closing "#", which is left at the front of st. st is padded with
                ' spaces at each step so the loop's fixed count still fits.
                st = st.Remove(0, 1) & "  "
                zz = st.IndexOf("/")
                zz1 = Microsoft.VisualBasic.Left(st, zz)
                st = st.Remove(0, zz + 1) & "                   " & "　  "
                zz = st.IndexOf("#")
                zz2 = Microsoft.VisualBasic.Left(st, zz)
                st = st.Remove(0, zz) & "                    " & "　 "

                ' Adds a 2 px gap before any fraction form.
                zengw = zengw + 2 '全角
                '文字によりバーを移動

                If zz1 = "0" Then
                    ' A numerator of exactly "0" is drawn as a single inline 0, and the
                    ' denominator is ignored.
                    g.DrawString("0", fonttype1, Brushes.Black, xx + zengw, yy)
                    zengw = zengw + 15 '全角
                    zengw2 = zengw2 + 1
                ElseIf zz2 = "1" Then
                    g.DrawString(zz1, fonttype1, Brushes.Black, xx + zengw, yy)
                    zengw = zengw + zz1.Length * 15 '全角
                    zengw2 = zengw2 + zz1.ToString.Length
                ElseIf zz1.ToString.Length < zz2.ToString.Length Then '分子の桁数が少ない場合
                    ' The numerator is shorter than the denominator, so it is shifted right by 7
                    ' px per missing character to centre it. With "1" over "12" the offset is 7.
                    offset = (zz2.ToString.Length - zz1.ToString.Length) * 7
                    lnn = xx + zengw + 5 '開始位置
                    okuri1 = 0
                    okuri2 = 0
                    okuri3 = 0
                    okuri4 = 0
                    okuri = 0
                    ' Draws the numerator 12 px above the line, one character at a time, at 14 px
                    ' per character. A "^" advances only 10 px, and a √ advances 17 px and
                    ' switches on root tracking.
                    For i1 = 0 To zz1.Length - 1
                        If zz1.Substring(i1, 1) = "√" Then
                            g.DrawString("√", fonttype1, Brushes.Black, lnn + offset, yy - 12)
                            okuri2 = lnn + 15 + 5 '左から始まる線の長さ
                            lnn = lnn + 15 + 2 '戻り始点
                            okuri = 6 '戻り長さ
                            okuri4 = 2
                            lnn2 = lnn
                            ' zz3 counts the characters from the √ to the end of the numerator, √
                            ' included. For "√3" it is 2, which gives an overline of 15*2-7 = 23
                            ' px.
                            zz3 = zz1.Length - zz1.IndexOf("√")
                        ElseIf zz1.Substring(i1, 1) = "Æ" Then
                            g.DrawString("+", fonttype1, Brushes.Black, lnn + offset, yy - 14)
                            g.DrawString("-", fonttype1, Brushes.Black, lnn + offset, yy - 4)
                            lnn = lnn + 14
                        ElseIf zz1.Substring(i1, 1) = "^" Then 'べき乗
                            g.DrawString("2", fonttype2, Brushes.Black, lnn + offset + 4, yy - 12)
                            lnn = lnn + 10 '全角 
                        Else
                            If zz1.Substring(i1, 1) >= "a" And zz1.Substring(i1, 1) <= "z" Then
                                g.DrawString(zz1.Substring(i1, 1), fonttype3, Brushes.Black, lnn + offset, yy - 12 - 5 + 2)
                            Else
                                g.DrawString(zz1.Substring(i1, 1), fonttype1, Brushes.Black, lnn + offset, yy - 12)
                            End If
                            lnn = lnn + 14
                        End If
                        ' After a root, a + or - sets okuri3 to 5 px past that sign's start, and
                        ' the overline then ends there instead of at the numerator's end.
                        If okuri = 6 Then
                            If zz1.Substring(i1, 1) = "+" Or zz1.Substring(i1, 1) = "-" Then
                                okuri3 = lnn + 5 - 14 '線の終点
                            End If
                        End If
                    Next
                    ' In this branch the overline is drawn whenever the numerator holds a √. It spans
                    ' 15 px per character from the √ onward, less 7.
                    ' A + or - after the root ends it there instead.
                    If zz1.IndexOf("√") >= 0 Then
                        g.DrawLine(pen1b, lnn2 + offset, yy - 11, If(okuri3 > 0, okuri3 + offset, lnn2 + offset + 15 * zz3 - 7), yy - 11)
                    End If
                    ' The denominator is drawn 11 px below the line at 15 px per character,
                    ' starting from the fraction's left edge with no centring offset.
                    For i1 = 0 To zz2.Length - 1
                        If zz2.Substring(i1, 1) >= "a" And zz2.Substring(i1, 1) <= "z" Then
                            g.DrawString(zz2.Substring(i1, 1), fonttype3, Brushes.Black, xx + zengw + 5 + 15 * i1, 23 + yy - 12 - 5 + 2)
                        ElseIf zz2.Substring(i1, 1) = "^" Then 'べき乗
                            g.DrawString("2", fonttype2, Brushes.Black, xx + zengw + 5 + 15 * i1, 23 + yy - 12 + 2)
                        ElseIf zz2.Substring(i1, 1) = "ß" Then
                            g.DrawString("√", fonttype1, Brushes.Black, xx + zengw + 5 + 15 * i1, 23 + yy - 8)
                            rui = True
                            g.DrawLine(pen1b, xx + zengw + 15 + 15 * (i1 + 1), 25 + yy - 9, xx + zengw + 15 + 15 * (i1 + 1) + 10, 25 + yy - 9)
                        ElseIf zz2.Substring(i1, 1) = "á" Then
                            g.DrawString("√", fonttype1, Brushes.Black, xx + zengw + 5 + 15 * i1, 23 + yy - 8)
                            rui = True
                            g.DrawLine(pen1b, xx + zengw + 15 + 15 * (i1 + 1), 25 + yy - 9, xx + zengw + 15 + 15 * (i1 + 1) + 25, 25 + yy - 9)
                        Else
                            If rui = False Then
                                g.DrawString(zz2.Substring(i1, 1), fonttype1, Brushes.Black, xx + zengw + 5 + 15 * i1, 23 + yy - 12)
                            Else
                                g.DrawString(zz2.Substring(i1, 1), fonttype1, Brushes.Black, xx + zengw + 5 + 15 * i1, 23 + yy - 8)
                            End If
                        End If
                    Next
                    ' The bar runs from 5 px in to offset2 + 13. For "1" over "12", offset2 =
                    ' 2*13+5 = 31, so the bar spans 39 px and the pen advances 43 px plus 3 units.
                    offset2 = zz2.ToString.Length * 13 + 5
                    g.DrawLine(pen1b, xx + zengw + 5, 25 + yy - 12, xx + zengw + offset2 + 13, 25 + yy - 12)
                    '分母表示
                    zengw = zengw + offset2 + 7 + 5
                    zengw2 = zengw2 + zz2.ToString.Length + 1
                Else
                    ' The numerator is at least as long as the denominator, so here the
                    ' denominator is the one shifted right by 7 px per missing character.
                    offset = (zz1.ToString.Length - zz2.ToString.Length) * 7
                    lnn = xx + zengw + 5 '開始位置
                    okuri1 = 0
                    okuri2 = 0
                    okuri3 = 0
                    okuri4 = 0
                    okuri = 0
                    '分子表示
                    For i1 = 0 To zz1.Length - 1
                        ' Unlike the shorter-numerator branch, the numerator here starts at the
                        ' fraction's left edge with no offset.
                        If zz1.Substring(i1, 1) = "√" Then
                            g.DrawString("√", fonttype1, Brushes.Black, lnn, yy - 12)
                            okuri2 = lnn + 15 + 5 '左から始まる線の長さ
                            lnn = lnn + 15 + 2 '戻り始点
                            okuri = 6 '戻り長さ
                            okuri4 = 2
                        ElseIf zz1.Substring(i1, 1) = "Æ" Then
                            g.DrawString("+", fonttype1, Brushes.Black, lnn, yy - 14)
                            g.DrawString("-", fonttype1, Brushes.Black, lnn, yy - 4)
                            lnn = lnn + 14
                        ElseIf zz1.Substring(i1, 1) = "^" Then 'べき乗
                            g.DrawString("2", fonttype2, Brushes.Black, lnn + 4, yy - 12)
                            lnn = lnn + 10 '全角 
                        Else
                            If zz1.Substring(i1, 1) >= "a" And zz1.Substring(i1, 1) <= "z" Then
                                g.DrawString(zz1.Substring(i1, 1), fonttype3, Brushes.Black, lnn, yy - 12 - 5 + 2)
                            Else
                                g.DrawString(zz1.Substring(i1, 1), fonttype1, Brushes.Black, lnn, yy - 12)
                            End If
                            lnn = lnn + 14
                        End If
                        If okuri = 6 Then
                            If zz1.Substring(i1, 1) = "+" Or zz1.Substring(i1, 1) = "-" Then
                                okuri3 = lnn + 5 - 14 '線の終点
                            End If
                        End If
                    Next
                    ' With a root, the overline runs from okuri2 (20 px right of the √) to 5 px
                    ' past the numerator's end, or to okuri3 when a sign follows the root. For
                    ' "√2" the √ sits at L and the 2 at L+17, so the line spans L+20 to L+36.
                    If okuri = 6 Then
                        okuri1 = lnn + 5
                        If okuri1 > okuri3 And okuri3 > 0 Then
                            g.DrawLine(pen1b, okuri2, yy - 11, okuri3, yy - 11)
                        Else
                            g.DrawLine(pen1b, okuri2, yy - 11, okuri1, yy - 11) '戻り線
                        End If
                    End If
                    '分母表示
                    For i1 = 0 To zz2.Length - 1
                        ' okuri4 pushes every denominator character a further 2 px right when the
                        ' numerator holds a root.
                        If zz2.Substring(i1, 1) >= "a" And zz2.Substring(i1, 1) <= "z" Then
                            g.DrawString(zz2.Substring(i1, 1), fonttype3, Brushes.Black, xx + zengw + 5 + offset + okuri4 + 15 * i1, 23 + yy - 12 - 5 + 2)
                        ElseIf zz2.Substring(i1, 1) = "^" Then 'べき乗
                            g.DrawString("2", fonttype2, Brushes.Black, xx + zengw + 5 + offset + okuri4 + 15 * i1, 23 + yy - 12 + 2)
                        ElseIf zz2.Substring(i1, 1) = "ß" Then
                            g.DrawString("√", fonttype1, Brushes.Black, xx + zengw + 5 + offset + okuri4 + 15 * i1, 23 + yy - 8)
                            rui = True
                            g.DrawLine(pen1b, xx + zengw + 15 + offset + okuri4 + 15 * (i1 + 1), 25 + yy - 9, xx + zengw + 15 + offset + okuri4 + 15 * (i1 + 1) + 10, 25 + yy - 9)
                        ElseIf zz2.Substring(i1, 1) = "á" Then
                            g.DrawString("√", fonttype1, Brushes.Black, xx + zengw + 5 + offset + okuri4 + 15 * i1, 23 + yy - 8)
                            rui = True
                            g.DrawLine(pen1b, xx + zengw + 15 + offset + okuri4 + 15 * (i1 + 1), 25 + yy - 9, xx + zengw + 15 + offset + okuri4 + 15 * (i1 + 1) + 25, 25 + yy - 9)
                        Else
                            If rui = False Then
                                g.DrawString(zz2.Substring(i1, 1), fonttype1, Brushes.Black, xx + zengw + 5 + offset + okuri4 + 15 * i1, 23 + yy - 12)
                            Else
                                g.DrawString(zz2.Substring(i1, 1), fonttype1, Brushes.Black, xx + zengw + 5 + offset + okuri4 + 15 * i1, 23 + yy - 8)
                            End If
                        End If
                    Next
                    ' The bar width comes from the numerator length: offset2 = len*14+5. For "12"
                    ' over "3", offset2 is 33, the bar spans 5 to 40 px, and the denominator is
                    ' centred 7 px in.
                    offset2 = zz1.ToString.Length * 14 + 5
                    g.DrawLine(pen1b, xx + zengw + 5, 25 + yy - 12, xx + zengw + offset2 + 7 + okuri, 25 + yy - 12)
                    ' Advances past the bar. okuri - 5 adds 1 px after a root and takes 5 px back
                    ' otherwise, so "12/3" moves the pen 40 px.
                    zengw = zengw + offset2 + 7 + 5 + okuri - 5
                    zengw2 = zengw2 + zz1.ToString.Length + 1
                End If

            Else
                ' Any other character is drawn in fonttype1. It advances 14 px and 1 unit when
                ' Shift_JIS stores it in one byte, and otherwise 28 px and 2 units, except "°",
                ' which advances only 12 px.
                g.DrawString(Microsoft.VisualBasic.Left(st, 1), fonttype1, Brushes.Black, xx + zengw, yy)
                If Microsoft.VisualBasic.Left(st, 1).Length = LenB(Microsoft.VisualBasic.Left(st, 1)) Then  '半角
                    zengw = zengw + 14
                    zengw2 = zengw2 + 1
                Else
                    If Microsoft.VisualBasic.Left(st, 1) = "°" Then  'や　※　記号では発生
                        zengw = zengw + 12
                    Else
                        zengw = zengw + 28 '全角 
                    End If
                    zengw2 = zengw2 + 2
                End If
            End If
            '改行処理
            If zengw2 >= su * 2 Or zengw > 27 * su Then
                ' Mid(st, 2, 1) is the character after the current one. If it is one of these four
                ' punctuation marks, it is drawn at the end of the current line and dropped from
                ' st, with a space appended to keep the length, so it does not start the next
                ' line.
                If (Mid(st, 2, 1) = "。" Or Mid(st, 2, 1) = "，" Or Mid(st, 2, 1) = "," Or Mid(st, 2, 1) = "｡") Then
                    g.DrawString(Mid(st, 2, 1), fonttype1, Brushes.Black, xx + zengw, yy)
                    st = st & " "
                    st = st.Remove(0, 1)
                End If
                ' zengw1 keeps the finished line's width.
                zengw1 = zengw
                zengw2 = 0
                yy = yy + i
                zengw = 0  '全角幅
            End If
            ' Drops the character just handled, or the closing delimiter that a construct left at
            ' the front.
            st = st.Remove(0, 1) '最初から１文字を消す
        Next x1
        ' The scratch tile is disposed here; the page surface g stays open for later calls.
        g34.Dispose()
        img34.Dispose()
    End Sub


    ''' <summary>
    ''' Same renderer and markers as gyou2, but it draws on img3 through g3. It has no rui markers,
    ''' and its denominators only tell letters from other characters, so "^", "ß" and "á" print as
    ''' plain characters there.
    ''' </summary>
    Sub gyou23(ByVal xx As Integer, ByVal yy As Integer, ByVal st As String, ByVal su As Integer)
        '■複数行 
        Dim i As Integer '全体用
        Dim okuri As Integer
        Dim okuri1 As Integer
        Dim okuri2 As Integer
        Dim okuri3 As Integer
        Dim okuri4 As Integer

        Dim img34 As Bitmap = New Bitmap(50, 100)
        Dim g34 As Graphics = Graphics.FromImage(img34)
        Dim lnn As Integer
        Dim zengw As Integer
        Dim zengw1 As Integer
        Dim zengw2 As Integer
        Dim offset As Integer
        Dim offset2 As Integer
        Dim kk As String
        Dim zz As Integer

        Dim zz1 As String
        Dim zz2 As String

        i = 40
        yy = 12 + yy
        zengw = 0  '全角幅
        zengw2 = 0  '全角幅
        For x1 = 1 To st.Length '全体文字数
            ' Only a to z count as Latin letters here, drawn in fonttype3 at 15 px (22 px for m
            ' and w).
            If Microsoft.VisualBasic.Left(st, 1) >= "a" And Microsoft.VisualBasic.Left(st, 1) <= "z" Then
                g3.DrawString(Microsoft.VisualBasic.Left(st, 1), fonttype3, Brushes.Black, xx + zengw, yy - 6 + 2)
                If Microsoft.VisualBasic.Left(st, 1) = "m" Or Microsoft.VisualBasic.Left(st, 1) = "w" Then
                    zengw = zengw + 22
                Else
                    zengw = zengw + 15 'アルファベット
                End If
                zengw2 = zengw2 + 1 'アルファベット
            ElseIf Microsoft.VisualBasic.Left(st, 1) = "~" Then
                g3.DrawString("3", fonttype2, Brushes.Black, xx + zengw + 3, yy)
                zengw = zengw + 12 '全角 
                zengw2 = zengw2 + 1 '全角 

            ElseIf Microsoft.VisualBasic.Left(st, 1) = "¡" Then
                g3.DrawString("4", fonttype2, Brushes.Black, xx + zengw + 3, yy)
                zengw = zengw + 12 '全角 
                zengw2 = zengw2 + 1 '全角 
            ElseIf Microsoft.VisualBasic.Left(st, 1) = "Í" Then
                g34.FillRectangle(Brushes.White, 0, 0, 50, 100)
                g34.DrawString("(", fonttype1, Brushes.Black, -7, 0)
                g3.DrawImage(img34, xx + zengw + 5, yy - 12, 50, 200)
                zengw = zengw + 11 '全角
                zengw2 = zengw2 + 1 '全角 
            ElseIf Microsoft.VisualBasic.Left(st, 1) = "Ì" Then
                g34.FillRectangle(Brushes.White, 0, 0, 50, 100)
                g34.DrawString(")", fonttype1, Brushes.Black, -4, 0)
                g3.DrawImage(img34, xx + zengw + 3, yy - 12, 50, 200)
                zengw = zengw + 14 - 5 + 3 '全角
                zengw2 = zengw2 + 1 '全角 
            ElseIf Microsoft.VisualBasic.Left(st, 1) = "Ú" Then
                g34.FillRectangle(Brushes.White, 0, 0, 50, 100)
                g34.DrawString("{", fonttype1, Brushes.Black, -7, 0)
                g3.DrawImage(img34, xx + zengw + 5, yy - 12, 50, 200)
                zengw = zengw + 11 '全角
                zengw2 = zengw2 + 1 '全角 
            ElseIf Microsoft.VisualBasic.Left(st, 1) = "Ù" Then
                g34.FillRectangle(Brushes.White, 0, 0, 50, 100)
                g34.DrawString("}", fonttype1, Brushes.Black, -4, 0)
                g3.DrawImage(img34, xx + zengw + 3, yy - 12, 50, 200)
                zengw = zengw + 14 - 5 + 3 '全角
                zengw2 = zengw2 + 1 '全角 

            ElseIf Microsoft.VisualBasic.Left(st, 1) = "&" Then
                st = st.Remove(0, 1) & "   "
                zz = st.IndexOf("&")
                zz1 = Microsoft.VisualBasic.Left(st, zz)
                kk = ""
                For k1 = 1 To zz1.Length + 2
                    kk = kk & " "
                Next k1
                st = st.Remove(0, zz) & kk
                g3.DrawString("√", fonttype1, Brushes.Black, xx + zengw + 3, yy)
                g3.DrawString(zz1, fonttype1, Brushes.Black, xx + zengw + 3 + 19, yy)
                zengw = zengw + zz1.Length * 16 + 24
                zengw2 = zengw2 + zz1.Length + 1
                g3.DrawLine(pen1b, xx + zengw - zz1.Length * 16, yy + 1, xx + zengw, yy + 1)
            ElseIf Microsoft.VisualBasic.Left(st, 1) = "@" Then
                st = st.Remove(0, 1) & "   "
                zz = st.IndexOf("@")
                zz1 = Microsoft.VisualBasic.Left(st, zz)
                kk = ""
                For k1 = 1 To zz1.Length + 2
                    kk = kk & " "
                Next k1
                st = st.Remove(0, zz) & kk
                g3.DrawString(zz1, fonttype1, Brushes.Black, xx + zengw + 3, yy)
                zengw = zengw + zz1.Length * 16
                zengw2 = zengw2 + zz1.Length
            ElseIf Microsoft.VisualBasic.Left(st, 1) = "¢" Then '⌒
                st = st.Remove(0, 1) & "   "
                zz = st.IndexOf("¢")
                zz1 = Microsoft.VisualBasic.Left(st, zz)
                kk = ""
                For k1 = 1 To zz1.Length + 2
                    kk = kk & " "
                Next k1
                st = st.Remove(0, zz) & kk
                g3.DrawString(zz1, fonttype1, Brushes.Black, xx + zengw + 3, yy)
                zengw = zengw + zz1.Length * 16
                zengw2 = zengw2 + zz1.Length
                g3.DrawArc(pen1b, xx + zengw - zz1.Length * 8 - 8, yy - 2, 24, 10, 185, 170)
            ElseIf Microsoft.VisualBasic.Left(st, 1) = "Æ" Then '複合数
                g3.DrawString("+", fonttype1, Brushes.Black, xx + zengw + 3, yy - 2)
                g3.DrawString("-", fonttype1, Brushes.Black, xx + zengw + 3, yy + 8)
                zengw = zengw + 17 '全角
                zengw2 = zengw2 + 1
            ElseIf Microsoft.VisualBasic.Left(st, 1) = "^" Then 'べき乗
                g3.DrawString("2", fonttype2, Brushes.Black, xx + zengw + 3, yy)
                zengw = zengw + 12 '全角 
                zengw2 = zengw2 + 1 '全角 
            ElseIf Microsoft.VisualBasic.Left(st, 1) = "Ò" Then 'べき乗
                g3.DrawString("2", fonttype2, Brushes.Black, xx + zengw + 3, yy - 12)
                zengw = zengw + 12 '全角 
                zengw2 = zengw2 + 1 '全角 
            ElseIf Microsoft.VisualBasic.Left(st, 1) = "Ó" Then 'べき乗
                g3.DrawString("3", fonttype2, Brushes.Black, xx + zengw + 3, yy - 12)
                zengw = zengw + 12 '全角 
                zengw2 = zengw2 + 1 '全角 
            ElseIf Microsoft.VisualBasic.Left(st, 1) = "#" Then
                st = st.Remove(0, 1) & "  "
                zz = st.IndexOf("/")
                zz1 = Microsoft.VisualBasic.Left(st, zz)
                st = st.Remove(0, zz + 1) & "                   " & "　  "
                zz = st.IndexOf("#")
                zz2 = Microsoft.VisualBasic.Left(st, zz)
                st = st.Remove(0, zz) & "                    " & "　 "

                zengw = zengw + 2 '全角
                '文字によりバーを移動

                If zz1 = "0" Then
                    g3.DrawString("0", fonttype1, Brushes.Black, xx + zengw, yy)
                    zengw = zengw + 15 '全角
                    zengw2 = zengw2 + 1
                ElseIf zz2 = "1" Then
                    g3.DrawString(zz1, fonttype1, Brushes.Black, xx + zengw, yy)
                    zengw = zengw + zz1.Length * 15 '全角
                    zengw2 = zengw2 + zz1.ToString.Length
                ElseIf zz1.ToString.Length < zz2.ToString.Length Then '分子の桁数が少ない場合
                    offset = (zz2.ToString.Length - zz1.ToString.Length) * 7
                    lnn = xx + zengw + 5 '開始位置
                    okuri1 = 0
                    okuri2 = 0
                    okuri3 = 0
                    okuri4 = 0
                    okuri = 0
                    For i1 = 0 To zz1.Length - 1
                        If zz1.Substring(i1, 1) = "√" Then
                            g3.DrawString("√", fonttype1, Brushes.Black, lnn + offset, yy - 12)
                            okuri2 = lnn + 15 + 5 '左から始まる線の長さ
                            lnn = lnn + 15 + 2 '戻り始点
                            okuri = 6 '戻り長さ
                            okuri4 = 2
                        ElseIf zz1.Substring(i1, 1) = "Æ" Then
                            g3.DrawString("+", fonttype1, Brushes.Black, lnn + offset, yy - 14)
                            g3.DrawString("-", fonttype1, Brushes.Black, lnn + offset, yy - 4)
                            lnn = lnn + 14
                        ElseIf zz1.Substring(i1, 1) = "^" Then 'べき乗
                            g3.DrawString("2", fonttype2, Brushes.Black, lnn + offset + 4, yy - 12)
                            lnn = lnn + 10 '全角 
                        Else
                            If zz1.Substring(i1, 1) >= "a" And zz1.Substring(i1, 1) <= "z" Then
                                g3.DrawString(zz1.Substring(i1, 1), fonttype3, Brushes.Black, lnn + offset, yy - 12 - 5 + 2)
                            Else
                                g3.DrawString(zz1.Substring(i1, 1), fonttype1, Brushes.Black, lnn + offset, yy - 12)
                            End If
                            lnn = lnn + 14
                        End If
                        If okuri = 6 Then
                            If zz1.Substring(i1, 1) = "+" Or zz1.Substring(i1, 1) = "-" Then
                                okuri3 = lnn + 5 - 14 '線の終点
                            End If
                        End If
                    Next
                    If zz1.IndexOf("√") >= 0 Then
                        ' The root overline starts at okuri2 - 3 plus the centring offset, which
                        ' is 3 px left of where the longer-numerator branch starts it. Its length
                        ' follows the same 15-px-per-character-minus-7 rule, and it ends at a
                        ' following sign if there is one.
                        g3.DrawLine(pen1b, okuri2 - 3 + offset, yy - 11, If(okuri3 > 0, okuri3 + offset, okuri2 - 3 + offset + 15 * (zz1.Length - zz1.IndexOf("√")) - 7), yy - 11)
                    End If
                    ' Denominator characters are placed 15 px apart from the fraction's left edge,
                    ' letters 4 px higher in fonttype3.
                    For i1 = 0 To zz2.Length - 1
                        If zz2.Substring(i1, 1) >= "a" And zz2.Substring(i1, 1) <= "z" Then
                            g3.DrawString(zz2.Substring(i1, 1), fonttype3, Brushes.Black, xx + zengw + 5 + 15 * i1, 23 + yy - 12 - 5 + 2)
                        Else
                            g3.DrawString(zz2.Substring(i1, 1), fonttype1, Brushes.Black, xx + zengw + 5 + 15 * i1, 23 + yy - 12)
                        End If
                    Next
                    offset2 = zz2.ToString.Length * 13 + 5
                    g3.DrawLine(pen1b, xx + zengw + 5, 25 + yy - 12, xx + zengw + offset2 + 13, 25 + yy - 12)
                    '分母表示
                    zengw = zengw + offset2 + 7 + 5
                    zengw2 = zengw2 + zz2.ToString.Length + 1
                Else
                    offset = (zz1.ToString.Length - zz2.ToString.Length) * 7
                    lnn = xx + zengw + 5 '開始位置
                    okuri1 = 0
                    okuri2 = 0
                    okuri3 = 0
                    okuri4 = 0
                    okuri = 0
                    '分子表示
                    For i1 = 0 To zz1.Length - 1
                        If zz1.Substring(i1, 1) = "√" Then
                            g3.DrawString("√", fonttype1, Brushes.Black, lnn, yy - 12)
                            okuri2 = lnn + 15 + 5 '左から始まる線の長さ
                            lnn = lnn + 15 + 2 '戻り始点
                            okuri = 6 '戻り長さ
                            okuri4 = 2
                        ElseIf zz1.Substring(i1, 1) = "Æ" Then
                            g3.DrawString("+", fonttype1, Brushes.Black, lnn, yy - 14)
                            g3.DrawString("-", fonttype1, Brushes.Black, lnn, yy - 4)
                            lnn = lnn + 14
                        ElseIf zz1.Substring(i1, 1) = "^" Then 'べき乗
                            g3.DrawString("2", fonttype2, Brushes.Black, lnn + 4, yy - 12)
                            lnn = lnn + 10 '全角 
                        Else
                            If zz1.Substring(i1, 1) >= "a" And zz1.Substring(i1, 1) <= "z" Then
                                g3.DrawString(zz1.Substring(i1, 1), fonttype3, Brushes.Black, lnn, yy - 12 - 5 + 2)
                            Else
                                g3.DrawString(zz1.Substring(i1, 1), fonttype1, Brushes.Black, lnn, yy - 12)
                            End If
                            lnn = lnn + 14
                        End If
                        If okuri = 6 Then
                            If zz1.Substring(i1, 1) = "+" Or zz1.Substring(i1, 1) = "-" Then
                                okuri3 = lnn + 5 - 14 '線の終点
                            End If
                        End If
                    Next
                    ' Root overline for the longer-numerator case, built exactly as in gyou2 from
                    ' okuri1, okuri2 and okuri3.
                    If okuri = 6 Then
                        okuri1 = lnn + 5
                        If okuri1 > okuri3 And okuri3 > 0 Then
                            g3.DrawLine(pen1b, okuri2, yy - 11, okuri3, yy - 11)
                        Else
                            g3.DrawLine(pen1b, okuri2, yy - 11, okuri1, yy - 11) '戻り線
                        End If
                    End If
                    '分母表示
                    For i1 = 0 To zz2.Length - 1
                        If zz2.Substring(i1, 1) >= "a" And zz2.Substring(i1, 1) <= "z" Then
                            g3.DrawString(zz2.Substring(i1, 1), fonttype3, Brushes.Black, xx + zengw + 5 + offset + okuri4 + 15 * i1, 23 + yy - 12 - 5 + 2)
                        Else
                            g3.DrawString(zz2.Substring(i1, 1), fonttype1, Brushes.Black, xx + zengw + 5 + offset + okuri4 + 15 * i1, 23 + yy - 12)
                        End If
                    Next
                    offset2 = zz1.ToString.Length * 14 + 5
                    g3.DrawLine(pen1b, xx + zengw + 5, 25 + yy - 12, xx + zengw + offset2 + 7 + okuri, 25 + yy - 12)
                    zengw = zengw + offset2 + 7 + 5 + okuri - 5
                    zengw2 = zengw2 + zz1.ToString.Length + 1
                End If

            Else
                g3.DrawString(Microsoft.VisualBasic.Left(st, 1), fonttype1, Brushes.Black, xx + zengw, yy)
                If Microsoft.VisualBasic.Left(st, 1).Length = LenB(Microsoft.VisualBasic.Left(st, 1)) Then  '半角
                    zengw = zengw + 14
                    zengw2 = zengw2 + 1
                Else
                    If Microsoft.VisualBasic.Left(st, 1) = "°" Then  'や　※　記号では発生
                        zengw = zengw + 12
                    Else
                        zengw = zengw + 28 '全角 
                    End If
                    zengw2 = zengw2 + 2
                End If
            End If
            '改行処理
            If zengw2 >= su * 2 Or zengw > 27 * su Then
                If (Mid(st, 2, 1) = "。" Or Mid(st, 2, 1) = "，" Or Mid(st, 2, 1) = "," Or Mid(st, 2, 1) = "｡") Then
                    g3.DrawString(Mid(st, 2, 1), fonttype1, Brushes.Black, xx + zengw, yy)
                    st = st & " "
                    st = st.Remove(0, 1)
                End If
                zengw1 = zengw
                zengw2 = 0
                yy = yy + i
                zengw = 0  '全角幅
            End If
            st = st.Remove(0, 1) '最初から１文字を消す
        Next x1
        g34.Dispose()
        img34.Dispose()
    End Sub


    ''' <summary>
    ''' Asks before copying the displayed page to the clipboard.
    ''' </summary>
    Private Sub PictureBox1_MouseClick(ByVal sender As System.Object,
        ByVal e As System.Windows.Forms.MouseEventArgs) Handles PictureBox1.MouseClick

        'クリップボードにコピー
        Dim s As DialogResult = MessageBox.Show("クリックボードにコピーしますか？", "", MessageBoxButtons.YesNo, MessageBoxIcon.Asterisk)
        If s = DialogResult.Yes Then
            With PictureBox1
                If .Image IsNot Nothing Then
                    ' Passing True keeps the image on the clipboard after the application exits.
                    Clipboard.SetDataObject(.Image, True)
                End If
            End With
            MessageBox.Show("クリックボードにコピーしました。")
        End If
    End Sub

    ''' <summary>
    ''' Draws an x1-column by x2-row street grid into pic, with columns 70 px apart and rows 50 px
    ''' apart from (100, 200). For x1 = 4 and x2 = 3, lines sit at x = 100, 170, 240 and 310 and at
    ''' y = 200, 250 and 300. "出発" is placed at the bottom-left corner and "終点" above the top-right
    ''' corner.
    ''' </summary>
    Sub Zukei1(ByVal x1 As Integer, ByVal x2 As Integer)
        pg.FillRectangle(Brushes.White, 0, 0, 600, 600)
        For x = 0 To x2 - 1
            pg.DrawLine(pen2b, 100, 200 + 50 * x, 100 + 70 * (x1 - 1), 200 + 50 * x)
        Next
        For x = 0 To x1 - 1
            pg.DrawLine(pen2b, 100 + 70 * x, 200, 100 + 70 * x, 200 + 50 * (x2 - 1))
        Next
        pg.DrawString("出発", fnt, Brushes.Black, 40, 200 + 50 * (x2 - 1))
        pg.DrawString("終点", fnt, Brushes.Black, 100 + 70 * (x1 - 1), 180)

    End Sub
    ''' <summary>
    ''' Draws a staircase of x1 steps going down and left from (500, 200): a 40 px top tread, then
    ''' each step drops 20 px and moves 40 px left, and a 50 px floor line is labelled "床". For x1 =
    ''' 3 the risers are at x = 500, 460 and 420, and the floor lies at y = 260.
    ''' </summary>
    Sub Zukei2(ByVal x1 As Integer)
        pg.FillRectangle(Brushes.White, 0, 0, 600, 600)
        pg.DrawLine(pen2b, 500, 200, 500 + 40, 200)
        For x = 0 To x1 - 1
            pg.DrawLine(pen2b, 500 - 40 * x, 200 + x * 20, 500 - 40 * x, 220 + x * 20)
            pg.DrawLine(pen2b, 500 - 40 * x, 220 + x * 20, 500 - 40 * (x + 1), 220 + x * 20)
        Next
        pg.DrawLine(pen2b, 500 - 40 * (x1 - 1) - 50, 220 + (x1 - 1) * 20, 500 - 40 * x1, 220 + (x1 - 1) * 20)
        pg.DrawString("床", fnt, Brushes.Black, 500 - 40 * (x1 - 1) - 50, 220 + (x1 - 1) * 20)
    End Sub
    ''' <summary>
    ''' Same grid as Zukei1, with a marked point A at column x4 and row x5, both counted from 1 and
    ''' with rows counted from the top.
    ''' </summary>
    Sub Zukei3(x1 As Integer, x2 As Integer, x4 As Integer, x5 As Integer)
        pg.FillRectangle(Brushes.White, 0, 0, 600, 600)
        For x = 0 To x2 - 1
            pg.DrawLine(pen2b, 100, 200 + 50 * x, 100 + 70 * (x1 - 1), 200 + 50 * x)
        Next
        For x = 0 To x1 - 1
            pg.DrawLine(pen2b, 100 + 70 * x, 200, 100 + 70 * x, 200 + 50 * (x2 - 1))
        Next
        ' A filled 8 px dot centred on the grid point: x4 = 2 and x5 = 3 put it at (170, 300).
        pg.FillEllipse(Brushes.Black, 100 + (x4 - 1) * 70 - 4, 200 + 50 * (x5 - 1) - 4, 8, 8)
        pg.DrawString("Ａ", fnt, Brushes.Black, 100 + (x4 - 1) * 70, 200 + 50 * (x5 - 1))

        pg.DrawString("出発", fnt, Brushes.Black, 40, 200 + 50 * (x2 - 1))
        pg.DrawString("終点", fnt, Brushes.Black, 100 + 70 * (x1 - 1), 180)
    End Sub

    ''' <summary>
    ''' The font set comes from Form61's choice and must be in place before any gyou2 call below.
    ''' </summary>
    Private Sub Form62_Load(sender As Object, e As EventArgs) Handles Me.Load

        ' Picks the bold set or the plain-and-italic set from Form61's radio button, before any
        ' text is drawn.
        If Form61.RadioButton1.Checked = True Then '通常
            fonttype1 = fntb
            fonttype2 = fnttb
            fonttype3 = fntccb   'ボールド

        Else   '教科書体
            fonttype1 = fnt
            fonttype2 = fntt
            fonttype3 = fntcc  'アルファベットイタリック

        End If

        ' Copies entries 1 to 100 from Form61; index 0 and mondai's slots above 100 are not filled
        ' here.
        For i = 1 To 100
            moniti(i) = Form61.moniti(i)
            monkotas(i) = Form61.monkotas(i)
            za(i) = Form61.za(i)
        Next i

        For i = 1 To 100
            mondai(i) = Form61.mondai(i)
        Next i
        ' monnum picks the layout below; a value outside 1 to 6 leaves the page blank apart from
        ' the divider.
        monnum = Form61.monnum

        'ページの印刷領域白表示
        Dim k As Integer
        Dim kaigyou As Integer
        Dim offset As Integer  '2行合わせ用

        ' Clears the whole page to white so that text from earlier drawing does not show through.
        g.FillRectangle(Brushes.White, 0, 0, img.Width, img.Height)

        '■基本設定
        Select Case monnum
            ' Six problems are laid out: left column k = 1 to 3 and right column k + 3. Problem n
            ' takes its heading from mondai(n) and its sub-questions (1) to (3) from mondai(10+n),
            ' mondai(20+n) and mondai(30+n), at the heights in moniti(1) to moniti(4).
            Case 1 To 4
                ' The right column starts 653 px in, just right of the divider at 650.
                offset = 653
                For k = 1 To 3
                    ' Rows start 645 px apart, and three rows fill the 1935 px page height
                    ' exactly.
                    Select Case k
                        Case 1
                            kaigyou = 0
                        Case 2
                            kaigyou = 645
                        Case 3
                            kaigyou = 1290
                    End Select
                    ' Labels sit 13 px below the row position, level with the text, which gyou2
                    ' draws 12 px below yy.
                    g.DrawString(StrConv(k.ToString, VbStrConv.Wide) & ".", fnt, Brushes.Black, 0, moniti(1) + 13 + kaigyou)
                    g.DrawString("(1)", fnt, Brushes.Black, 20, moniti(2) + 13 + kaigyou)
                    g.DrawString("(2)", fnt, Brushes.Black, 20, moniti(3) + 13 + kaigyou)
                    g.DrawString("(3)", fnt, Brushes.Black, 20, moniti(4) + 13 + kaigyou)
                    ' Headings wrap with su = 20 (540 px from x = 20) and sub-questions with su =
                    ' 18 (486 px from x = 50), so the left column's text ends before the divider
                    ' at x = 650.
                    gyou2(20, moniti(1) + kaigyou, mondai(k), 20)
                    gyou2(50, moniti(2) + kaigyou, mondai(10 + k), 18)
                    gyou2(50, moniti(3) + kaigyou, mondai(20 + k), 18)
                    gyou2(50, moniti(4) + kaigyou, mondai(30 + k), 18)
                    ' Right-column problems are numbered 4 to 6 and read mondai(3+k) and onward.
                    g.DrawString(StrConv((k + 3).ToString, VbStrConv.Wide) & ".", fnt, Brushes.Black, 0 + offset, moniti(1) + 13 + kaigyou)
                    g.DrawString("(1)", fnt, Brushes.Black, 20 + offset, moniti(2) + 13 + kaigyou)
                    g.DrawString("(2)", fnt, Brushes.Black, 20 + offset, moniti(3) + 13 + kaigyou)
                    g.DrawString("(3)", fnt, Brushes.Black, 20 + offset, moniti(4) + 13 + kaigyou)
                    gyou2(20 + offset, moniti(1) + kaigyou, mondai(3 + k), 20)
                    gyou2(50 + offset, moniti(2) + kaigyou, mondai(13 + k), 18)
                    gyou2(50 + offset, moniti(3) + kaigyou, mondai(23 + k), 18)
                    gyou2(50 + offset, moniti(4) + kaigyou, mondai(33 + k), 18)
                Next
            ' Only headings, with no sub-questions.
            Case 5
                offset = 653
                For k = 1 To 3
                    Select Case k
                        Case 1
                            kaigyou = 0
                        Case 2
                            kaigyou = 645
                        Case 3
                            kaigyou = 1290
                    End Select
                    g.DrawString(StrConv(k.ToString, VbStrConv.Wide) & ".", fnt, Brushes.Black, 0, moniti(1) + 13 + kaigyou)
                    gyou2(20, moniti(1) + kaigyou, mondai(k), 20)
                    g.DrawString(StrConv((k + 3).ToString, VbStrConv.Wide) & ".", fnt, Brushes.Black, 0 + offset, moniti(1) + 13 + kaigyou)
                    gyou2(20 + offset, moniti(1) + kaigyou, mondai(3 + k), 20)

                Next


            ' Each problem gets a staircase figure under its heading.
            Case 6
                offset = 653
                For k = 1 To 3
                    Select Case k
                        Case 1
                            kaigyou = 0
                        Case 2
                            kaigyou = 645
                        Case 3
                            kaigyou = 1290
                    End Select
                    ' The step count is read from Form61's own monkotas(10+n) and must parse as an
                    ' integer, or Integer.Parse throws.
                    Zukei2(Integer.Parse(Form61.monkotas(10 + k)))
                    ' The figure is copied in before the heading text so that the text is drawn
                    ' over its white background.
                    g.DrawImage(pic, 0, kaigyou)
                    g.DrawString(StrConv(k.ToString, VbStrConv.Wide) & ".", fnt, Brushes.Black, 0, moniti(1) + 13 + kaigyou)
                    gyou2(20, moniti(1) + kaigyou, mondai(k), 20)
                    Zukei2(Integer.Parse(Form61.monkotas(13 + k)))
                    g.DrawImage(pic, offset, kaigyou)
                    g.DrawString(StrConv((k + 3).ToString, VbStrConv.Wide) & ".", fnt, Brushes.Black, 0 + offset, moniti(1) + 13 + kaigyou)
                    gyou2(20 + offset, moniti(1) + kaigyou, mondai(3 + k), 20)
                Next
        End Select

        ' Vertical divider between the two columns, drawn last so nothing covers it.
        g.DrawLine(pen1b, 650, 50, 650, 1910)

        'PictureBox1に描画する
        PictureBox1.Image = img

    End Sub

End Class
