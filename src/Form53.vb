' Builds a worksheet image of six numbered problems in two columns and three rows, shows a scaled
' copy of it, and can print it or copy it to the clipboard. On load the form picks a regular or
' bold font set, copies problem strings and vertical offsets from Form51, and lets gyou2 lay each
' string onto the full-size bitmap img. gyou2 reads marker characters in a string as fractions,
' square roots, tall brackets, exponents and other math layout. For one layout Zukei3 draws a grid
' into the scratch bitmap pic, which is copied into img before the next figure overwrites it.
' gyou23, kakko and gkakko apply the same drawing to img3 or img. The finished img is scaled into
' canvas for PictureBox1 and stretched into the page margins when printed; gyou2 needs the
' fonttype fields set in Load, so it cannot run before the form has loaded.
Option Strict On
Imports System.Drawing.Printing
Imports VB = Microsoft.VisualBasic

Public Class Form53
    Dim memoryImage As Bitmap
    '
    Dim img As Bitmap = New Bitmap(1300, 1935)                      '説明部
    ''' <summary>
    ''' Full-size sheet of 1300 by 1935 pixels: gyou2, gkakko and Form53_Load draw on it through g,
    ''' pd_PrintPage prints it, and Load scales it into canvas for display.
    ''' </summary>
    Dim g As Graphics = Graphics.FromImage(img)
    Dim img2 As Bitmap = New Bitmap(600, 600)                   '反復問題問題部
    Dim g2 As Graphics = Graphics.FromImage(img2)
    '
    Dim img3 As Bitmap = New Bitmap(300, 600)                   'Ａ図　
    ''' <summary>
    ''' Second drawing surface, 300 by 600 pixels, written through g3 by kakko and gyou23.
    ''' </summary>
    Dim g3 As Graphics = Graphics.FromImage(img3)
    Dim img4 As Bitmap = New Bitmap(600, 600)                   '設問問題筆算部
    Dim g4 As Graphics = Graphics.FromImage(img4)
    '
    Dim pic As Bitmap = New Bitmap(600, 600)
    ''' <summary>
    ''' Scratch surface for the Zukei figures. Each Zukei method starts by filling it white, so a
    ''' figure must be copied elsewhere, as Load does with g.DrawImage(pic, ...), before the next
    ''' Zukei call erases it.
    ''' </summary>
    Dim pg As Graphics = Graphics.FromImage(pic)
    '
    Dim fntcm As Font = New Font("Times New Roman", 23)
    ''' <summary>
    ''' gyou2 and gyou23 advance by fixed pixel counts per character instead of measuring text, so
    ''' their spacing depends on these point sizes; changing a size here moves glyphs against those
    ''' fixed advances.
    ''' </summary>
    Dim fnts As Font = New Font("ＭＳ Ｐ明朝", 16)
    Dim fnt As Font = New Font("ＭＳ 明朝", 20)
    Dim fntn As Font = New Font("ＭＳ 明朝", 20, FontStyle.Italic)
    Dim fnti As Font = New Font("ＭＳ 明朝", 20, FontStyle.Italic)
    Dim fntc As Font = New Font("Times New Roman", 26)
    Dim fntcc As Font = New Font("Times New Roman", 22, FontStyle.Italic)
    Dim fntccb As Font = New Font("Times New Roman", 22, FontStyle.Italic Or FontStyle.Bold)
    Dim fntg As Font = New Font("ＭＳ 明朝", 16)
    Dim fntgi As Font = New Font("ＭＳ 明朝", 16, FontStyle.Italic)
    Dim fntge As Font = New Font("Times New Roman", 16, FontStyle.Italic)
    Dim fntb As Font = New Font("ＭＳ 明朝", 20, FontStyle.Bold)
    Dim fnttb As Font = New Font("ＭＳ Ｐゴシック", 12, (FontStyle.Bold))
    Dim fnt1 As Font = New Font("ＭＳ Ｐゴシック", 20)
    Dim fntt As Font = New Font("ＭＳ Ｐゴシック", 12)
    Dim fnte As Font = New Font("Times New Roman", 32, FontStyle.Italic)
    '
    Dim pen1b As Pen = New Pen(Color.Black, 1)
    Dim pen2b As Pen = New Pen(Color.Black, 2)
    Dim pen3b As Pen = New Pen(Color.Black, 3)
    Dim pen4b As Pen = New Pen(Color.Black, 4)
    Dim hpen As Pen = New Pen(Color.Black, 1)
    Dim npen As Pen = New Pen(Color.Black, 1)                   '中点の印
    Dim pen1r As Pen = New Pen(Color.Red, 1)
    '
    Dim rnd As New Random()
    '
    Public moniti(100) As Integer
    ''' <summary>
    ''' Load fills moniti, za, monkotas and mondai from the same-named Form51 arrays for indexes 1
    ''' to 100 and leaves index 0 alone. moniti holds the vertical offsets of a problem's heading,
    ''' subquestion and follow-up rows, and mondai and monkotas hold the marked-up strings that
    ''' gyou2 draws.
    ''' </summary>
    Public za(100) As String
    Public monkotas(100) As String
    ''' <summary>
    ''' Load does not fill indexes 101 to 121, so they stay Nothing. gyou2 reads st.Length first, so
    ''' passing one of those entries raises NullReferenceException.
    ''' </summary>
    Public mondai(121) As String
    ''' <summary>
    ''' Copied from Form51 in Load. The values 1 to 4, 5 and 6 select the three layouts; any other
    ''' value leaves only the centre divider on the sheet.
    ''' </summary>
    Public monnum As Integer                                '問題数
    ''' <summary>
    ''' fonttype1 is used for body text, fonttype2 for small exponent digits and fonttype3 for
    ''' italic Latin letters. Form53_Load assigns all three from either the bold or the regular set;
    ''' they are Nothing until then, and drawing with them earlier fails.
    ''' </summary>
    Dim fonttype1 As Font           '従来はfnt
    Dim fonttype2 As Font           '従来はfntt
    Dim fonttype3 As Font           '従来はfntcc
    ''' <summary>
    ''' Display copy of img: 610 by 908 is img's 1300 by 1935 scaled by about 0.469 on both axes, so
    ''' the aspect ratio is kept when Load draws img into it.
    ''' </summary>
    Public canvas As Bitmap = New Bitmap(610, 908)              'PictureBox1.Image用
    Public gc As Graphics = Graphics.FromImage(canvas)
    '
    Public Shared Function LenB(ByVal stTarget As String) As Integer
        '引数
        '　stTarget：文字数を調査する文字列
        '戻り値
        '　文字列の文字数
        '-------------------------------------------------------
        '文字列の文字数を返す
        '-------------------------------------------------------
        '「Shift_JIS」コードページを取得
        Dim sjisEnc As System.Text.Encoding =
            System.Text.Encoding.GetEncoding("Shift_JIS")
        'バイト数を調査
        Return sjisEnc.GetByteCount(stTarget)
    End Function
    ''' <summary>
    ''' Returns the last iLength characters, counted as String characters rather than Shift_JIS
    ''' bytes because it uses Substring. sRight("abcde", 2) gives "de", and a too-large iLength
    ''' returns the whole string, so sRight("abc", 5) gives "abc". A negative iLength makes
    ''' Substring throw ArgumentOutOfRangeException.
    ''' </summary>
    Public Shared Function sRight(ByVal stTarget As String, ByVal iLength As Integer) As String
        '[機能]
        '   stTarget文字列の右からiLengthバイト分返す。
        '[引数]
        '   stTarget    切り取り元の文字列
        '   iLength     返したい文字列の長さ
        '[戻り値]
        '   stTargetの右からiLengthバイト分を返す。
        If iLength <= stTarget.Length Then
            sRight = stTarget.Substring(stTarget.Length - iLength)
        Else
            sRight = stTarget
        End If
    End Function
    ''' <summary>
    ''' Counterpart of sRight from the start of the string: sLeft("abcde", 2) gives "ab", a
    ''' too-large iLength returns stTarget unchanged, and a negative one makes Substring throw
    ''' ArgumentOutOfRangeException. Like sRight, it counts String characters.
    ''' </summary>
    Public Shared Function sLeft(ByVal stTarget As String, ByVal iLength As Integer) As String

        '[機能]
        '   stTarget文字列の左からiLengthバイト分返す。
        '[引数]
        '   stTarget    切り取り元の文字列
        '   iLength     返したい文字列の長さ
        '[戻り値]
        '   stTargetの左からiLengthバイト分を返す。

        If iLength <= stTarget.Length Then
            sLeft = stTarget.Substring(0, iLength)
        Else
            sLeft = stTarget
        End If
    End Function

    ''' <summary>
    ''' Prints img. Both dialogs share one PrintDocument, so the printer choice and the page
    ''' settings reach the same job. Printing starts only if the print dialog and then the page
    ''' setup dialog both return OK.
    ''' </summary>
    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        '
        Dim pd As Printing.PrintDocument = New Printing.PrintDocument
        ' pd_PrintPage draws the page. The handler is attached to this new document only, so each
        ' click builds a fresh print job.
        AddHandler pd.PrintPage, AddressOf pd_PrintPage
        '
        Dim PrintDialog1 As PrintDialog = New PrintDialog()
        PrintDialog1.Document = pd
        Dim PageSetupDialog1 As PageSetupDialog = New PageSetupDialog()
        PageSetupDialog1.Document = pd
        ' Margins are in hundredths of an inch, so 150 gives 1.5 inches on each side. They are set
        ' before the page setup dialog opens, so the dialog shows them as starting values, and
        ' MarginBounds in pd_PrintPage is derived from them.
        PageSetupDialog1.PageSettings.Margins.Top = 150
        PageSetupDialog1.PageSettings.Margins.Bottom = 150
        PageSetupDialog1.PageSettings.Margins.Right = 150
        PageSetupDialog1.PageSettings.Margins.Left = 150
        '印刷ダイアログを表示する
        If PrintDialog1.ShowDialog() = DialogResult.OK Then
            'ページ設定ダイアログを表示する
            If PageSetupDialog1.ShowDialog() = DialogResult.OK Then
                '印刷する
                pd.Print()
            End If
        End If
    End Sub
    Private Sub pd_PrintPage(ByVal sender As Object, ByVal e As PrintPageEventArgs)
        '
        Dim zone As Rectangle = e.MarginBounds
        ' DrawImage with a Rectangle stretches img to fill the margin area exactly, so img's
        ' 1300:1935 proportions survive only when the margin box has the same shape.
        e.Graphics.DrawImage(img, zone)
        ' The whole sheet goes on one page, so printing ends after this call.
        e.HasMorePages = False
    End Sub
    ''' <summary>
    ''' Draws a "{" stretched to height bai on g3, with its top-left corner at (xx - 10, yy - 13).
    ''' The glyph is drawn once at natural size into a 30 by 60 tile and the tile is then scaled, so
    ''' bai = 120 doubles the brace height while the width stays 30.
    ''' </summary>
    Sub kakko(xx As Integer, yy As Integer, bai As Integer)
        '{　グラフ=>表,2=>回（縦二行）
        Dim img5 As Bitmap = New Bitmap(30, 60)
        Dim g5 As Graphics = Graphics.FromImage(img5)
        ' The tile is filled white before the glyph is drawn, so the stamped tile covers whatever
        ' was already under its rectangle.
        g5.FillRectangle(Brushes.White, 0, 0, 30, 60)
        g5.DrawString("{", fntc, Brushes.Black, 0, 0)
        g3.DrawImage(img5, xx - 10, yy - 13, 30, bai)
        g5.Dispose()
        img5.Dispose()
    End Sub
    ''' <summary>
    ''' Same brace stamp as kakko, but drawn onto the main sheet through g, so it appears on img and
    ''' therefore on the printed page and the display copy.
    ''' </summary>
    Sub gkakko(xx As Integer, yy As Integer, bai As Integer)
        '{　グラフ=>表,2=>回（縦二行）
        Dim img5 As Bitmap = New Bitmap(30, 60)
        Dim g5 As Graphics = Graphics.FromImage(img5)
        g5.FillRectangle(Brushes.White, 0, 0, 30, 60)
        g5.DrawString("{", fntc, Brushes.Black, 0, 0)
        g.DrawImage(img5, xx - 10, yy - 13, 30, bai)
        g5.Dispose()
        img5.Dispose()
    End Sub
    Sub gyou2(xx As Integer, yy As Integer, st As String, su As Integer)
        ' i is the pixel offset from xx on the current line. j counts width in half-width units,
        ' with a full-width character adding 2, so the wrap test can use either measure. tama, ha,
        ' kusi, yasu, saif, yp1, yp3, x and sp are working values for fraction layout.
        Dim i, j, d, e, f, Li, ha, tama, kusi, yasu, saif, yp, yp1, yp3, x, sp As Integer
        Dim stq As String
        Dim sten, stpp1, stpq As String
        Dim img5 As Bitmap = New Bitmap(50, 100)
        Dim g5 As Graphics = Graphics.FromImage(img5)
        Dim roota As Boolean = False
        ' Each wrap moves yy down by d, so the lines of one string are 40 pixels apart. A fraction
        ' spans from about yy - 12 to yy + 13, which fits within one line step.
        d = 40 ''行幅
        ''書込
        yy = 12 + yy
        i = 0 '幅
        j = 0 '字数：数
        ' The loop bound is evaluated once on entry, so the loop runs exactly the original length.
        ' Each pass removes the first character at the bottom, and each multi-character token
        ' appends padding spaces so st still has characters left for the remaining passes. Those
        ' padding spaces are drawn as blanks after the real text.
        For q = 1 To st.Length       '' st.Lengthは、文字Strの長さを 数値で返す
            ' Þ and Ý are switches that draw nothing and do not move i or j. Þ sets roota, which
            ' drops later denominator characters by 4 pixels, from yy + 11 to yy + 15; Ý clears
            ' it.
            If VB.Left(st, 1) = "Þ" Then
                ''全角数字の前に「0」を予め記号で置くことにより
                ''半角文字に置き換える療法ではみだし前置を可能とした
                ''しかし、選択などは見辛いため、もっと工夫を要するかも
                roota = True
            ElseIf VB.Left(st, 1) = "Ý" Then
                roota = False
            ElseIf VB.Left(st, 1) >= "a" And VB.Left(st, q) < "{" Then
                g.DrawString(VB.Left(st, 1), fonttype3, Brushes.Black, xx + i, yy - 6 + 2)
                If VB.Left(st, 1) = "m" Or VB.Left(st, 1) = "w" Then
                    i = i + 22
                Else
                    i = i + 15 - 0
                End If
                j = j + 1
            ElseIf VB.Left(st, 1) = "~" Then '分子に3を書いて、分母へ伸びる★点
                g.DrawString("3", fonttype2, Brushes.Black, xx + i + 3, yy)
                i = i + 12
                j = j + 1
            ElseIf VB.Left(st, 1) = "Í" Then
                ''「(」の延長
                g5.FillRectangle(Brushes.White, 0, 0, 50, 100)
                ' Í, Ì, Ú and Ù draw (, ), { and } at double height. The glyph is drawn into the
                ' 50 by 100 tile g5 and then stamped stretched to 50 by 200, starting 12 pixels
                ' above the line, so the bracket reaches past a fraction's denominator. Because
                ' the tile is filled white, anything already under the 50 by 200 area is covered,
                ' while text drawn afterwards lands on top.
                g5.DrawString("(", fonttype1, Brushes.Black, -7, 0)
                g.DrawImage(img5, xx + i + 5, yy - 12, 50, 200)
                i = i + 11
                j = j + 1
            ElseIf VB.Left(st, 1) = "Ì" Then
                ''「)」の延長
                g5.FillRectangle(Brushes.White, 0, 0, 50, 100)
                g5.DrawString(")", fonttype1, Brushes.Black, -4, 0)
                g.DrawImage(img5, xx + i + 3, yy - 12, 50, 200)
                ' Closing brackets advance 12 pixels (14 - 5 + 3) and opening ones 11; each counts
                ' one half-width unit.
                i = i + 14 - 5 + 3
                j = j + 1
            ElseIf VB.Left(st, 1) = "Ú" Then
                ''「{」の延長
                g5.FillRectangle(Brushes.White, 0, 0, 50, 100)
                g5.DrawString("{", fonttype1, Brushes.Black, -7, 0)
                g.DrawImage(img5, xx + i + 5, yy - 12, 50, 200)
                i = i + 11
                j = j + 1
            ElseIf VB.Left(st, 1) = "Ù" Then
                ''「}」の延長
                g5.FillRectangle(Brushes.White, 0, 0, 50, 100)
                g5.DrawString("}", fonttype1, Brushes.Black, -4, 0)
                g.DrawImage(img5, xx + i + 3, yy - 12, 50, 200)
                i = i + 14 - 5 + 3
                j = j + 1
            ElseIf VB.Left(st, 1) = "&" Then
                ' &...& draws a square root. The opening & is dropped and the text up to the next
                ' & becomes stq, and both are replaced by trailing spaces; the closing & is
                ' removed at the bottom of this pass. If there is no closing &, IndexOf returns -1
                ' and VB.Left raises ArgumentException.
                st = st.Remove(0, 1) & "   " '先頭を捨て、要素数を増す
                f = st.IndexOf("&")
                stq = VB.Left(st, f)
                sten = ""
                ' sten holds stq.Length + 2 spaces. Together with the three spaces added above, st
                ' grows by more than the f + 2 characters this token uses up in one pass, so the
                ' fixed pass count stays within st.
                For n = 1 To stq.Length + 2
                    sten = sten & " "
                Next
                st = st.Remove(0, f) & sten
                g.DrawString("√", fonttype1, Brushes.Black, xx + i + 3, yy)    '平方根のルートの図形を書く
                g.DrawString(stq, fonttype1, Brushes.Black, xx + i + 3 + 19, yy)   'ルートの中の数字
                ' Example: for &12&, stq is "12". The radical sits at xx + i + 3 and the digits 19
                ' pixels further right, i grows by 2 × 16 + 24 = 56 and j by 3, and the overline
                ' covers the 32 pixels ending at the new i, along the top of the digits.
                i = i + (stq.Length * 16) + 24
                j = j + stq.Length + 1
                g.DrawLine(pen1b, xx + i - (stq.Length * 16), yy + 1, xx + i, yy + 1)

            ElseIf VB.Left(st, 1) = "@" Then   '漢代を前提に置く必要もあることから符号を計画
                ' @...@ draws the enclosed text in one DrawString call instead of one character at
                ' a time. It advances 16 pixels and one half-width unit per character, whatever
                ' the glyph's real width, and parses and pads the markers as in the & case.
                st = st.Remove(0, 1) & "   " '先頭を捨て、要素数を増す
                f = st.IndexOf("@")
                stq = VB.Left(st, f)
                sten = ""
                For n = 1 To stq.Length + 2
                    sten = sten & " "
                Next
                st = st.Remove(0, f) & sten
                g.DrawString(stq, fonttype1, Brushes.Black, xx + i + 3, yy)   '漢代の数字
                i = i + (stq.Length * 16)
                j = j + stq.Length
            ElseIf VB.Left(st, 1) = "¢" Then   '漢代を前提に置く必要もあることから符号を計画
                ' ¢...¢ is laid out like @...@ and then adds an arc: a segment of a 24 by 10
                ' ellipse, starting at 185 degrees and sweeping 170 degrees, which is its upper
                ' half, with its box starting at yy - 2. Example: for ¢AB¢ the run is 32 pixels
                ' wide and the arc box starts 24 pixels left of the new i, so the arc's centre is
                ' 4 pixels right of the run's midpoint.
                st = st.Remove(0, 1) & "   " '先頭を捨て、要素数を増す
                f = st.IndexOf("¢")
                stq = VB.Left(st, f)
                sten = ""
                For n = 1 To stq.Length + 2
                    sten = sten & " "
                Next
                st = st.Remove(0, f) & sten
                g.DrawString(stq, fonttype1, Brushes.Black, xx + i + 3, yy)   '漢代の数字
                i = i + (stq.Length * 16)
                j = j + stq.Length
                g.DrawArc(pen1b, xx + i - (stq.Length * 8) - 8, yy - 2, 24, 10, 185, 170) 'グラフの
            ElseIf VB.Left(st, 1) = "Æ" Then   '漢代を前提に置く必要もあることから符号を計画
                ' Æ builds a plus-minus sign from a + drawn 2 pixels high and a - drawn 8 pixels
                ' low in the same column, then advances 17 pixels.
                g.DrawString("+", fonttype1, Brushes.Black, xx + i + 3, yy - 2)   '+の図形を書く
                g.DrawString("-", fonttype1, Brushes.Black, xx + i + 3, yy + 8)   '-の図形を書く
                i = i + 17
                j = j + 1
            ElseIf VB.Left(st, 1) = "^" Then
                ' ^ draws a small 2 in fonttype2 at the line's top-left point; because the font is
                ' smaller, the digit sits in the upper part of the line. It advances 12 pixels.
                g.DrawString("2", fonttype2, Brushes.Black, xx + i + 3, yy)   '2乗の指数を書く
                i = i + 12
                j = j + 1
            ElseIf VB.Left(st, 1) = "Ò" Then
                ' Ò and Ó draw 2 and 3 another 12 pixels higher than ^ and ~, level with fraction
                ' numerators.
                g.DrawString("2", fonttype2, Brushes.Black, xx + i + 3, yy - 12)   '2乗の指数を書く
                i = i + 12
                j = j + 1
            ElseIf VB.Left(st, 1) = "Ó" Then
                g.DrawString("3", fonttype2, Brushes.Black, xx + i + 3, yy - 12)   '3乗の指数を書く
                i = i + 12
                j = j + 1
            ElseIf VB.Left(st, 1) = "#" Then
                ' #num/den# draws a fraction. After the # is dropped, the text before / becomes
                ' stpq (the numerator) and the text up to the next # becomes stpp1 (the
                ' denominator). Each cut is followed by padding so the loop still has characters
                ' to consume, and the closing # is removed at the end of this pass. A missing / or
                ' closing # makes IndexOf return -1 and VB.Left raise ArgumentException.
                st = st.Remove(0, 1) & "  " ' 先頭を捨て、要素数をひとつ増す
                f = st.IndexOf("/")
                stpq = VB.Left(st, f)                           '上　分子
                st = st.Remove(0, f + 1) & "                   　  " '先頭を捨て、要素数をひとつ増す
                f = st.IndexOf("#")
                stpp1 = VB.Left(st, f)                          '分母
                st = st.Remove(0, f) & "                    　 " '末尾をひとつ増し、先頭にリターンする
                i = i + 2
                ' A numerator of exactly "0" turns the whole fraction into a single 0 on the text
                ' line, whatever the denominator.
                If stpq = "0" Then
                    g.DrawString("0", fonttype1, Brushes.Black, xx + i, yy)    ' 図の表示
                    i = i + 15
                    j = j + 1
                Else
                    ' A denominator of exactly "1" prints the numerator inline at 15 pixels per
                    ' character with no bar; for example, #12/1# takes 30 pixels and 2 units.
                    If stpp1 = "1" Then
                        g.DrawString(stpq, fonttype1, Brushes.Black, xx + i, yy)    ' 図の表示
                        i = i + stpq.ToString.Length * 15
                        j = j + stpq.ToString.Length
                    Else
                        ' Numerator shorter than denominator: the numerator is shifted right by ha
                        ' so it is centred over the denominator, which starts at xx + i + 5.
                        If stpq.ToString.Length < stpp1.ToString.Length Then
                            ' ha is half the length difference at 14 pixels per character; a
                            ' 1-character numerator over a 3-character denominator gets ha = 14.
                            ha = (stpp1.ToString.Length - stpq.ToString.Length) * 7
                            tama = xx + i + 5
                            kusi = 0
                            yasu = 0
                            yp3 = 0
                            saif = 0
                            yp1 = 0
                            ' Numerator characters go on the upper row at yy - 12. tama is the
                            ' running x position: it grows by 14 for an ordinary character, 17
                            ' after a radical and 10 after a small 2.
                            For yp = 0 To stpq.Length - 1
                                ' A √ in the numerator draws the radical and records x, where its
                                ' overline starts, and sp, the number of characters from the √ to
                                ' the end of the numerator. Setting kusi = 6 and saif = 2 records
                                ' that a radical was seen.
                                If stpq.Substring(yp, 1) = "√" Then
                                    g.DrawString("√", fonttype1, Brushes.Black, tama + ha, yy - 12)   '負の図形を書く
                                    yasu = tama + 15 + 5
                                    tama = tama + 15 + 2
                                    kusi = 6 'kusi:負だったことを認識
                                    saif = 2
                                    x = tama
                                    sp = stpq.Length - stpq.IndexOf("√")
                                ElseIf stpq.Substring(yp, 1) = "Æ" Then
                                    g.DrawString("+", fonttype1, Brushes.Black, tama + ha, yy - 14)   '+の図形を書く
                                    g.DrawString("-", fonttype1, Brushes.Black, tama + ha, yy - 4)   '-の図形を書く
                                    tama = tama + 14        '**
                                ElseIf stpq.Substring(yp, 1) = "^" Then
                                    g.DrawString("2", fonttype2, Brushes.Black, tama + ha + 4, yy - 12)   '2乗の指数を書く
                                    tama = tama + 10
                                Else
                                    If stpq.Substring(yp, 1) >= "a" And stpq.Substring(yp, 1) <= "z" Then
                                        g.DrawString(stpq.Substring(yp, 1), fonttype3, Brushes.Black, tama + ha, yy - 12 - 5 + 2) ' 題を記入
                                    Else
                                        g.DrawString(stpq.Substring(yp, 1), fonttype1, Brushes.Black, tama + ha, yy - 12) ' 題を記入
                                    End If
                                    tama = tama + 14
                                End If
                                '「-」を感知
                                If kusi = 6 Then
                                    ' After a radical, each + or - sets yp1 to 5 pixels into that
                                    ' operator's slot (tama - 9). The overline then stops at the
                                    ' last + or - in the numerator instead of running to its end.
                                    If stpq.Substring(yp, 1) = "+" Or stpq.Substring(yp, 1) = "-" Then
                                        yp1 = tama + 5 - 14    '同じ文字列終点の座標
                                    End If
                                End If
                            Next
                            If stpq.IndexOf("√") >= 0 Then
                                ' The overline is drawn at yy - 11, from x + ha to yp1 + ha. If no
                                ' operator follows the radical, it ends at 15 pixels per covered
                                ' character minus 7. For numerator 1+√3 the √ is at index 2, so sp
                                ' = 2 and the line is 23 pixels long.
                                g.DrawLine(pen1b, x + ha, yy - 11, If(yp1 > 0, yp1 + ha, x + ha + (15 * sp) - 7), yy - 11) '同じ文字列の線分
                            End If
                            ' Denominator characters go on the lower row at yy + 11, 15 pixels
                            ' apart from xx + i + 5. Letters use fonttype3 raised 3 pixels, and ^
                            ' draws a small 2.
                            For yp = 0 To stpp1.Length - 1
                                If stpp1.Substring(yp, 1) >= "a" And stpp1.Substring(yp, 1) <= "z" Then
                                    g.DrawString(stpp1.Substring(yp, 1), fonttype3, Brushes.Black, xx + i + 5 + (15 * yp), 23 + yy - 12 - 5 + 2) ' 題を記入
                                Else
                                    If stpp1.Substring(yp, 1) = "^" Then
                                        g.DrawString("2", fonttype2, Brushes.Black, xx + i + 5 + (15 * yp), 23 + yy - 12 + 2)   '2乗の指数を書く
                                    Else
                                        ' ß and á draw a radical in the denominator 4 pixels lower
                                        ' than usual, with an overline starting one slot to its
                                        ' right that is 10 pixels long for ß and 25 for á. Both
                                        ' set roota, which stays True for the rest of this gyou2
                                        ' call.
                                        If stpp1.Substring(yp, 1) = "ß" Then
                                            g.DrawString("√", fonttype1, Brushes.Black, xx + i + 5 + (15 * yp), 23 + yy - 8)   '　分母下の平方根の図形を書く　}
                                            roota = True
                                            g.DrawLine(pen1b, xx + i + 15 + (15 * (yp + 1)), 25 + yy - 9, xx + i + 15 + (15 * (yp + 1)) + 10, 25 + yy - 9) 'ルートの中の線分
                                        Else
                                            If stpp1.Substring(yp, 1) = "á" Then
                                                g.DrawString("√", fonttype1, Brushes.Black, xx + i + 5 + (15 * yp), 23 + yy - 8)   '　分母下の平方根の図形を書く　}
                                                roota = True
                                                g.DrawLine(pen1b, xx + i + 15 + (15 * (yp + 1)), 25 + yy - 9, xx + i + 15 + (15 * (yp + 1)) + 25, 25 + yy - 9) 'ルートの中の線分
                                            Else
                                                ' While roota is set, by Þ or by an earlier ß or á,
                                                ' denominator characters drop from yy + 11 to yy +
                                                ' 15 so they sit under the radical's overline.
                                                If roota = False Then
                                                    g.DrawString(stpp1.Substring(yp, 1), fonttype1, Brushes.Black, xx + i + 5 + (15 * yp), 23 + yy - 12) ' 1字
                                                Else
                                                    g.DrawString(stpp1.Substring(yp, 1), fonttype1, Brushes.Black, xx + i + 5 + (15 * yp), 23 + yy - 8) ' 1字
                                                End If
                                            End If
                                        End If
                                    End If
                                End If
                            Next
                            ' The bar runs at yy + 13, between the rows, from xx + i + 5 to xx + i
                            ' + Li + 13. Example: for #1/12#, Li = 2 × 13 + 5 = 31, so the bar is
                            ' 39 pixels long, i grows by 43 on top of the 2 added earlier, and j
                            ' grows by 3.
                            Li = stpp1.ToString.Length * 13 + 5          '分母の長さ
                            g.DrawLine(pen1b, xx + i + 5, 25 + yy - 12, xx + i + Li + 13, 25 + yy - 12) '分母の見えていない部分
                            i = i + Li + 7 + 5
                            j = j + stpp1.ToString.Length + 1
                        Else
                            ' Numerator at least as long as the denominator: the numerator starts
                            ' unshifted at xx + i + 5, and ha = 7 pixels per extra numerator
                            ' character moves the denominator right instead, so #ab/c# puts c 7
                            ' pixels further in.
                            ha = (stpq.ToString.Length - stpp1.ToString.Length) * 7
                            tama = xx + i + 5
                            kusi = 0
                            yasu = 0
                            yp3 = 0
                            saif = 0
                            yp1 = 0
                            For yp = 0 To stpq.Length - 1
                                If stpq.Substring(yp, 1) = "√" Then
                                    g.DrawString("√", fonttype1, Brushes.Black, tama, yy - 12)   '負の図形を書く
                                    yasu = tama + 15 + 5
                                    tama = tama + 15 + 2
                                    kusi = 6 'kusi:負だったことを認識
                                    saif = 2
                                ElseIf stpq.Substring(yp, 1) = "Æ" Then
                                    g.DrawString("+", fonttype1, Brushes.Black, tama, yy - 14)   '+の図形を書く
                                    g.DrawString("-", fonttype1, Brushes.Black, tama, yy - 4)   '-の図形を書く
                                    tama = tama + 14        '**
                                ElseIf stpq.Substring(yp, 1) = "^" Then
                                    g.DrawString("2", fonttype2, Brushes.Black, tama + 4, yy - 12)   '2乗の指数を書く
                                    tama = tama + 10
                                Else
                                    If stpq.Substring(yp, 1) >= "a" And stpq.Substring(yp, 1) <= "z" Then
                                        g.DrawString(stpq.Substring(yp, 1), fonttype3, Brushes.Black, tama, yy - 12 - 5 + 2) ' 題を記入
                                    Else
                                        g.DrawString(stpq.Substring(yp, 1), fonttype1, Brushes.Black, tama, yy - 12) ' 題を記入
                                    End If
                                    tama = tama + 14
                                End If
                                '「-」を感知
                                If kusi = 6 Then
                                    If stpq.Substring(yp, 1) = "+" Or stpq.Substring(yp, 1) = "-" Then
                                        yp1 = tama + 5 - 14    '同じ文字列終点の座標
                                    End If
                                End If
                            Next
                            ' If the numerator held a radical, yp3 marks 5 pixels past the end of
                            ' the numerator. The overline runs from yasu, 3 pixels right of the
                            ' end of the radical's slot, to yp1 when a + or - followed the radical
                            ' and lies before yp3, and otherwise to yp3.
                            If kusi = 6 Then
                                yp3 = tama + 5    '同じ文字列終点の座標
                                If yp3 > yp1 And yp1 > 0 Then
                                    g.DrawLine(pen1b, yasu, yy - 11, yp1, yy - 11)
                                Else
                                    g.DrawLine(pen1b, yasu, yy - 11, yp3, yy - 11)
                                End If
                            End If
                            ' Denominator positions add ha for centring and saif, which moves them
                            ' 2 more pixels right when the numerator contains a radical.
                            For yp = 0 To stpp1.Length - 1
                                If stpp1.Substring(yp, 1) >= "a" And stpp1.Substring(yp, 1) <= "z" Then
                                    g.DrawString(stpp1.Substring(yp, 1), fonttype3, Brushes.Black, xx + i + 5 + ha + saif + (15 * yp), 23 + yy - 12 - 5 + 2) ' 題を記入
                                Else
                                    If stpp1.Substring(yp, 1) = "^" Then
                                        g.DrawString("2", fonttype2, Brushes.Black, xx + i + 5 + ha + saif + (15 * yp), 23 + yy - 12 + 2)   '2乗の指数を書く
                                    Else
                                        If stpp1.Substring(yp, 1) = "ß" Then
                                            g.DrawString("√", fonttype1, Brushes.Black, xx + i + 5 + ha + saif + (15 * yp), 23 + yy - 8)   '　分母下の平方根の図形を書く　}
                                            roota = True
                                            g.DrawLine(pen1b, xx + i + 15 + ha + saif + (15 * (yp + 1)), 25 + yy - 9, xx + i + 15 + ha + saif + (15 * (yp + 1)) + 10, 25 + yy - 9) 'ルートの中の線分
                                        Else
                                            If stpp1.Substring(yp, 1) = "á" Then
                                                g.DrawString("√", fonttype1, Brushes.Black, xx + i + 5 + ha + saif + (15 * yp), 23 + yy - 8)   '　分母下の平方根の図形を書く　}
                                                roota = True
                                                g.DrawLine(pen1b, xx + i + 15 + ha + saif + (15 * (yp + 1)), 25 + yy - 9, xx + i + 15 + ha + saif + (15 * (yp + 1)) + 25, 25 + yy - 9) 'ルートの中の線分
                                            Else
                                                If roota = False Then
                                                    g.DrawString(stpp1.Substring(yp, 1), fonttype1, Brushes.Black, xx + i + 5 + ha + saif + (15 * yp), 23 + yy - 12) ' 1字
                                                Else
                                                    g.DrawString(stpp1.Substring(yp, 1), fonttype1, Brushes.Black, xx + i + 5 + ha + saif + (15 * yp), 23 + yy - 8) ' 1字
                                                End If
                                            End If
                                        End If
                                    End If
                                End If
                            Next
                            ' In this branch the bar length comes from the numerator: Li = 14
                            ' pixels per numerator character + 5, and the bar and the advance both
                            ' grow by kusi (6) when a radical is present. Example: for #ab/c#, Li
                            ' = 33, the bar ends at xx + i + 40, i grows by 40 and j by 3.
                            Li = (stpq.ToString.Length * 14) + 5          '分母の長さ
                            g.DrawLine(pen1b, xx + i + 5, 25 + yy - 12, xx + i + Li + 7 + kusi, 25 + yy - 12) '分母の見えていない部分
                            i = i + Li + 7 + 5 + kusi - 5
                            j = j + stpq.ToString.Length + 1
                        End If
                    End If
                End If
            Else
                ' Any other character is drawn in fonttype1 on the text line, and its width is
                ' chosen from its Shift_JIS byte count, given by LenB.
                g.DrawString(VB.Left(st, 1), fonttype1, Brushes.Black, xx + i, yy) 'ひとつの字を画面に書く=iは次に書く場所の計算
                ' One byte means half-width: advance 14 pixels and one unit, as for 7 or +. Two
                ' bytes means full-width: advance 28 pixels and two units, as for あ.
                If VB.Left(st, 1).Length = LenB(VB.Left(st, 1)) Then
                    i = i + 14
                    j = j + 1
                Else
                    ' ° is two bytes in Shift_JIS but advances only 12 pixels, while still
                    ' counting two units toward the wrap limit.
                    If VB.Left(st, 1) = "°" Then
                        ''VB.Left(st, 1) 文字列の左端から数えて長さ数値(文字数)の文字列を返す（長さは全角で数える）
                        i = i + 12
                    Else
                        i = i + 28
                    End If
                    j = j + 2
                End If
            End If
            ' Wrap test after each character: the line ends when j reaches su × 2 half-width units
            ' or i passes 27 × su pixels. With su = 18, a line ends at 36 units or once i exceeds
            ' 486 pixels, whichever comes first.
            If j >= (su * 2) Or i > (27 * su) Then
                ' Mid(st, 2, 1) is the character after the one just drawn, which is still at the
                ' front of st. If it is one of these four punctuation marks, it is drawn at the
                ' end of the current line instead of starting the next one. It is then removed,
                ' and a space is appended to keep the pass count covered.
                If Mid(st, 2, 1) = "。" Or Mid(st, 2, 1) = "，" Or Mid(st, 2, 1) = "," Or Mid(st, 2, 1) = "｡" Then '、 記号に当該したとき
                    g.DrawString(Mid(st, 2, 1), fonttype1, Brushes.Black, xx + i, yy)
                    st = st & " "
                    st = st.Remove(0, 1)
                End If
                e = i '幅の後部
                j = 0
                ' Next line: yy moves down 40 pixels and both width counters restart.
                yy = yy + d ''行高さ 
                i = 0 'リセット
            End If
            ' Removes the character handled in this pass, or the closing marker of a token, so the
            ' next pass starts at the following character.
            st = st.Remove(0, 1)
        Next
        g5.Dispose()
        img5.Dispose()
    End Sub
    '
    ''//////////////////////////////////////////////////////////////////////////////////////////
    ''//////////////////////////////////////////////////////////////////////////////////////////
    ''//////////////////////////////////////////////////////////////////////////////////////////
    Sub gyou23(xx As Integer, yy As Integer, st As String, su As Integer)
        ' gyou23 follows gyou2's layout rules but draws onto img3 through g3. It has no Þ or Ý
        ' switches, so those characters are drawn as ordinary text, and it tests lower-case
        ' letters with an explicit a-to-z range. Its denominators have no ß or á radicals and no
        ' lowered row, so every denominator character sits at yy + 11. Line height, wrap limits,
        ' token syntax and padding are the same, and it also needs fonttype1 to fonttype3 to be
        ' set.
        Dim i, j, d, e, f, Li, ha, tama, kusi, yasu, saif, yp, yp1, yp3 As Integer
        Dim stq As String
        Dim sten, stpp1, stpq As String
        Dim img5 As Bitmap = New Bitmap(50, 100)
        Dim g5 As Graphics = Graphics.FromImage(img5)
        d = 40 ''行幅
        ''書込
        yy = 12 + yy
        i = 0 '幅
        j = 0 '字数：数
        For q = 1 To st.Length       '' st.Lengthは、文字Strの長さを 数値で返す
            If VB.Left(st, 1) >= "a" And VB.Left(st, 1) <= "z" Then  '半角のの計算
                g3.DrawString(VB.Left(st, 1), fonttype3, Brushes.Black, xx + i, yy - 6 + 2)
                If VB.Left(st, 1) = "m" Or VB.Left(st, 1) = "w" Then
                    i = i + 22
                Else
                    i = i + 15 - 0
                End If
                j = j + 1
            ElseIf VB.Left(st, 1) = "~" Then '分子に3を書いて、分母へ伸びる★点
                g3.DrawString("3", fonttype2, Brushes.Black, xx + i + 3, yy)
                i = i + 12
                j = j + 1
            ElseIf VB.Left(st, 1) = "Í" Then
                ''「(」の延長
                g5.FillRectangle(Brushes.White, 0, 0, 50, 100)
                g5.DrawString("(", fonttype1, Brushes.Black, -7, 0)
                g3.DrawImage(img5, xx + i + 5, yy - 12, 50, 200)
                i = i + 11
                j = j + 1
            ElseIf VB.Left(st, 1) = "Ì" Then
                ''「)」の延長
                g5.FillRectangle(Brushes.White, 0, 0, 50, 100)
                g5.DrawString(")", fonttype1, Brushes.Black, -4, 0)
                g3.DrawImage(img5, xx + i + 3, yy - 12, 50, 200)
                i = i + 14 - 5 + 3
                j = j + 1
            ElseIf VB.Left(st, 1) = "Ú" Then
                ''「{」の延長
                g5.FillRectangle(Brushes.White, 0, 0, 50, 100)
                g5.DrawString("{", fonttype1, Brushes.Black, -7, 0)
                g3.DrawImage(img5, xx + i + 5, yy - 12, 50, 200)
                i = i + 11
                j = j + 1
            ElseIf VB.Left(st, 1) = "Ù" Then
                ''「}」の延長
                g5.FillRectangle(Brushes.White, 0, 0, 50, 100)
                g5.DrawString("}", fonttype1, Brushes.Black, -4, 0)
                g3.DrawImage(img5, xx + i + 3, yy - 12, 50, 200)
                i = i + 14 - 5 + 3
                j = j + 1
            ElseIf VB.Left(st, 1) = "&" Then
                st = st.Remove(0, 1) & "   " '先頭を捨て、要素数を増す
                f = st.IndexOf("&")
                stq = VB.Left(st, f)
                sten = ""
                For n = 1 To stq.Length + 2
                    sten = sten & " "
                Next
                st = st.Remove(0, f) & sten
                g3.DrawString("√", fonttype1, Brushes.Black, xx + i + 3, yy)    '平方根のルートの図形を書く
                g3.DrawString(stq, fonttype1, Brushes.Black, xx + i + 3 + 19, yy)   'ルートの中の数字
                i = i + (stq.Length * 16) + 24
                j = j + stq.Length + 1
                g3.DrawLine(pen1b, xx + i - (stq.Length * 16), yy + 1, xx + i, yy + 1)

            ElseIf VB.Left(st, 1) = "@" Then   '漢代を前提に置く必要もあることから符号を計画
                st = st.Remove(0, 1) & "   " '先頭を捨て、要素数を増す
                f = st.IndexOf("@")
                stq = VB.Left(st, f)
                sten = ""
                For n = 1 To stq.Length + 2
                    sten = sten & " "
                Next
                st = st.Remove(0, f) & sten
                g3.DrawString(stq, fonttype1, Brushes.Black, xx + i + 3, yy)   '漢代の数字
                i = i + (stq.Length * 16)
                j = j + stq.Length
            ElseIf VB.Left(st, 1) = "¢" Then   '漢代を前提に置く必要もあることから符号を計画
                st = st.Remove(0, 1) & "   " '先頭を捨て、要素数を増す
                f = st.IndexOf("¢")
                stq = VB.Left(st, f)
                sten = ""
                For n = 1 To stq.Length + 2
                    sten = sten & " "
                Next
                st = st.Remove(0, f) & sten
                g3.DrawString(stq, fonttype1, Brushes.Black, xx + i + 3, yy)   '漢代の数字
                i = i + (stq.Length * 16)
                j = j + stq.Length
                g3.DrawArc(pen1b, xx + i - (stq.Length * 8) - 8, yy - 2, 24, 10, 185, 170) 'グラフの
            ElseIf VB.Left(st, 1) = "Æ" Then   '漢代を前提に置く必要もあることから符号を計画
                g3.DrawString("+", fonttype1, Brushes.Black, xx + i + 3, yy - 2)   '+の図形を書く
                g3.DrawString("-", fonttype1, Brushes.Black, xx + i + 3, yy + 8)   '-の図形を書く
                i = i + 17
                j = j + 1
            ElseIf VB.Left(st, 1) = "^" Then
                g3.DrawString("2", fonttype2, Brushes.Black, xx + i + 3, yy)   '2乗の指数を書く
                i = i + 12
                j = j + 1
            ElseIf VB.Left(st, 1) = "Ò" Then
                g3.DrawString("2", fonttype2, Brushes.Black, xx + i + 3, yy - 12)   '2乗の指数を書く
                i = i + 12
                j = j + 1
            ElseIf VB.Left(st, 1) = "Ó" Then
                g3.DrawString("3", fonttype2, Brushes.Black, xx + i + 3, yy - 12)   '3乗の指数を書く
                i = i + 12
                j = j + 1
            ElseIf VB.Left(st, 1) = "#" Then
                st = st.Remove(0, 1) & "  " ' 先頭を捨て、要素数をひとつ増す
                f = st.IndexOf("/")
                stpq = VB.Left(st, f)                           '上　分子
                st = st.Remove(0, f + 1) & "                   　  " '先頭を捨て、要素数をひとつ増す
                f = st.IndexOf("#")
                stpp1 = VB.Left(st, f)                          '分母
                st = st.Remove(0, f) & "                    　 " '末尾をひとつ増し、先頭にリターンする
                i = i + 2
                If stpq = "0" Then
                    g3.DrawString("0", fonttype1, Brushes.Black, xx + i, yy)    ' 図の表示
                    i = i + 15
                    j = j + 1
                Else
                    If stpp1 = "1" Then
                        g3.DrawString(stpq, fonttype1, Brushes.Black, xx + i, yy)    ' 図の表示
                        i = i + stpq.ToString.Length * 15
                        j = j + stpq.ToString.Length
                    Else
                        If stpq.ToString.Length < stpp1.ToString.Length Then
                            ha = (stpp1.ToString.Length - stpq.ToString.Length) * 7
                            tama = xx + i + 5
                            kusi = 0
                            yasu = 0
                            yp3 = 0
                            saif = 0
                            yp1 = 0
                            For yp = 0 To stpq.Length - 1
                                If stpq.Substring(yp, 1) = "√" Then
                                    g3.DrawString("√", fonttype1, Brushes.Black, tama + ha, yy - 12)   '負の図形を書く
                                    yasu = tama + 15 + 5
                                    tama = tama + 15 + 2
                                    kusi = 6 'kusi:負だったことを認識
                                    saif = 2
                                ElseIf stpq.Substring(yp, 1) = "Æ" Then
                                    g3.DrawString("+", fonttype1, Brushes.Black, tama + ha, yy - 14)   '+の図形を書く
                                    g3.DrawString("-", fonttype1, Brushes.Black, tama + ha, yy - 4)   '-の図形を書く
                                    tama = tama + 14        '**
                                ElseIf stpq.Substring(yp, 1) = "^" Then
                                    g3.DrawString("2", fonttype2, Brushes.Black, tama + ha + 4, yy - 12)   '2乗の指数を書く
                                    tama = tama + 10
                                Else
                                    If stpq.Substring(yp, 1) >= "a" And stpq.Substring(yp, 1) <= "z" Then
                                        g3.DrawString(stpq.Substring(yp, 1), fonttype3, Brushes.Black, tama + ha, yy - 12 - 5 + 2) ' 題を記入
                                    Else
                                        g3.DrawString(stpq.Substring(yp, 1), fonttype1, Brushes.Black, tama + ha, yy - 12) ' 題を記入
                                    End If
                                    tama = tama + 14
                                End If
                                '「-」を感知
                                If kusi = 6 Then
                                    If stpq.Substring(yp, 1) = "+" Or stpq.Substring(yp, 1) = "-" Then
                                        yp1 = tama + 5 - 14    '同じ文字列終点の座標
                                    End If
                                End If
                            Next
                            If stpq.IndexOf("√") >= 0 Then
                                ' The overline starts at yasu - 3 + ha, the same point as x + ha
                                ' in gyou2, and ends by the same rule.
                                g3.DrawLine(pen1b, yasu - 3 + ha, yy - 11, If(yp1 > 0, yp1 + ha, yasu - 3 + ha + 15 * (stpq.Length - stpq.IndexOf("√")) - 7), yy - 11)
                            End If
                            ' Here a denominator character is a letter, a small 2 for ^, or is
                            ' drawn as is on the lower row; ß and á get no special treatment.
                            For yp = 0 To stpp1.Length - 1
                                If stpp1.Substring(yp, 1) >= "a" And stpp1.Substring(yp, 1) <= "z" Then
                                    g3.DrawString(stpp1.Substring(yp, 1), fonttype3, Brushes.Black, xx + i + 5 + (15 * yp), 23 + yy - 12 - 5 + 2) ' 題を記入
                                Else
                                    If stpp1.Substring(yp, 1) = "^" Then
                                        g3.DrawString("2", fonttype2, Brushes.Black, xx + i + 5 + (15 * yp), 23 + yy - 12 + 2)   '2乗の指数を書く
                                    Else
                                        g3.DrawString(stpp1.Substring(yp, 1), fonttype1, Brushes.Black, xx + i + 5 + (15 * yp), 23 + yy - 12) ' 1字
                                    End If
                                End If
                            Next
                            Li = stpp1.ToString.Length * 13 + 5          '分母の長さ
                            g3.DrawLine(pen1b, xx + i + 5, 25 + yy - 12, xx + i + Li + 13, 25 + yy - 12) '分母の見えていない部分
                            i = i + Li + 7 + 5
                            j = j + stpp1.ToString.Length + 1
                        Else
                            ha = (stpq.ToString.Length - stpp1.ToString.Length) * 7
                            tama = xx + i + 5
                            kusi = 0
                            yasu = 0
                            yp3 = 0
                            saif = 0
                            yp1 = 0
                            For yp = 0 To stpq.Length - 1
                                If stpq.Substring(yp, 1) = "√" Then
                                    g3.DrawString("√", fonttype1, Brushes.Black, tama, yy - 12)   '負の図形を書く
                                    yasu = tama + 15 + 5
                                    tama = tama + 15 + 2
                                    kusi = 6 'kusi:負だったことを認識
                                    saif = 2
                                ElseIf stpq.Substring(yp, 1) = "Æ" Then
                                    g3.DrawString("+", fonttype1, Brushes.Black, tama, yy - 14)   '+の図形を書く
                                    g3.DrawString("-", fonttype1, Brushes.Black, tama, yy - 4)   '-の図形を書く
                                    tama = tama + 14        '**
                                ElseIf stpq.Substring(yp, 1) = "^" Then
                                    g3.DrawString("2", fonttype2, Brushes.Black, tama + 4, yy - 12)   '2乗の指数を書く
                                    tama = tama + 10
                                Else
                                    If stpq.Substring(yp, 1) >= "a" And stpq.Substring(yp, 1) <= "z" Then
                                        g3.DrawString(stpq.Substring(yp, 1), fonttype3, Brushes.Black, tama, yy - 12 - 5 + 2) ' 題を記入
                                    Else
                                        g3.DrawString(stpq.Substring(yp, 1), fonttype1, Brushes.Black, tama, yy - 12) ' 題を記入
                                    End If
                                    tama = tama + 14
                                End If
                                '「-」を感知
                                If kusi = 6 Then
                                    If stpq.Substring(yp, 1) = "+" Or stpq.Substring(yp, 1) = "-" Then
                                        yp1 = tama + 5 - 14    '同じ文字列終点の座標
                                    End If
                                End If
                            Next
                            If kusi = 6 Then
                                yp3 = tama + 5    '同じ文字列終点の座標
                                If yp3 > yp1 And yp1 > 0 Then
                                    g3.DrawLine(pen1b, yasu, yy - 11, yp1, yy - 11)
                                Else
                                    g3.DrawLine(pen1b, yasu, yy - 11, yp3, yy - 11)
                                End If
                            End If
                            For yp = 0 To stpp1.Length - 1
                                If stpp1.Substring(yp, 1) >= "a" And stpp1.Substring(yp, 1) <= "z" Then
                                    g3.DrawString(stpp1.Substring(yp, 1), fonttype3, Brushes.Black, xx + i + 5 + ha + saif + (15 * yp), 23 + yy - 12 - 5 + 2) ' 題を記入
                                Else
                                    If stpp1.Substring(yp, 1) = "^" Then
                                        g3.DrawString("2", fonttype2, Brushes.Black, xx + i + 5 + ha + saif + (15 * yp), 23 + yy - 12 + 2)   '2乗の指数を書く
                                    Else
                                        g3.DrawString(stpp1.Substring(yp, 1), fonttype1, Brushes.Black, xx + i + 5 + ha + saif + (15 * yp), 23 + yy - 12) ' 1字
                                    End If
                                End If
                            Next
                            Li = (stpq.ToString.Length * 14) + 5          '分母の長さ
                            g3.DrawLine(pen1b, xx + i + 5, 25 + yy - 12, xx + i + Li + 7 + kusi, 25 + yy - 12) '分母の見えていない部分
                            i = i + Li + 7 + 5 + kusi - 5
                            j = j + stpq.ToString.Length + 1
                        End If
                    End If
                End If
            Else
                g3.DrawString(VB.Left(st, 1), fonttype1, Brushes.Black, xx + i, yy) 'ひとつの字を画面に書く=iは次に書く場所の計算
                If VB.Left(st, 1).Length = LenB(VB.Left(st, 1)) Then
                    i = i + 14
                    j = j + 1
                Else
                    If VB.Left(st, 1) = "°" Then
                        ''VB.Left(st, 1) 文字列の左端から数えて長さ数値(文字数)の文字列を返す（長さは全角で数える）
                        i = i + 12
                    Else
                        i = i + 28
                    End If
                    j = j + 2
                End If
            End If
            ' Same wrap and hanging-punctuation rule as gyou2: su × 2 half-width units or 27 × su
            ' pixels.
            If j >= (su * 2) Or i > (27 * su) Then
                If Mid(st, 2, 1) = "。" Or Mid(st, 2, 1) = "，" Or Mid(st, 2, 1) = "," Or Mid(st, 2, 1) = "｡" Then '、 記号に当該したとき
                    g3.DrawString(Mid(st, 2, 1), fonttype1, Brushes.Black, xx + i, yy)
                    st = st & " "
                    st = st.Remove(0, 1)
                End If
                e = i '幅の後部
                j = 0
                yy = yy + d ''行高さ 
                i = 0 'リセット
            End If
            st = st.Remove(0, 1)
        Next
        g5.Dispose()
        img5.Dispose()
    End Sub
    ''' <summary>
    ''' Offers to copy the displayed image. On Yes, PictureBox1.Image, which is canvas (the scaled
    ''' copy rather than the full-size img), goes to the clipboard.
    ''' </summary>
    Private Sub PictureBox1_MouseClick(sender As Object, e As MouseEventArgs) Handles PictureBox1.MouseClick
        ' クリックしたとき メッセージボックスを表示する
        Dim result As DialogResult =
        MessageBox.Show("クリックボードにコピーしますか？",
                        "",
                        MessageBoxButtons.YesNo,
                        MessageBoxIcon.Information)
        'はい
        If result = DialogResult.Yes Then
            With Me.PictureBox1
                If .Image IsNot Nothing Then
                    ' Passing True keeps the data on the clipboard after the application exits.
                    Clipboard.SetDataObject(.Image, True)
                End If
            End With
            ' This confirmation is shown on Yes even when Image is Nothing and nothing was copied.
            MessageBox.Show("クリックボードにコピーしました。")
        End If
    End Sub
    Sub Zukei1(x1 As Integer, x2 As Integer)
        '-----------------------------------------------------------------------------
        '主図形の作成
        pg.FillRectangle(Brushes.White, 0, 0, 600, 600)
        For i = 0 To x2 - 1         '行数
            pg.DrawLine(pen2b, 100, 200 + (50 * i), 100 + (70 * (x1 - 1)), 200 + (50 * i))
        Next
        For j = 0 To x1 - 1
            pg.DrawLine(pen2b, 100 + (70 * j), 200, 100 + (70 * j), 200 + (50 * (x2 - 1)))
        Next
        pg.DrawString("出発", fnt, Brushes.Black, 40, 200 + (50 * (x2 - 1)))       ' 出発場所
        pg.DrawString("終点", fnt, Brushes.Black, 100 + (70 * (x1 - 1)), 180) ' 終点場所
    End Sub
    ''' <summary>
    ''' Draws a staircase on pic that descends to the left from a landing running from (500, 200) to
    ''' (540, 200). Each of the x1 steps is a 20-pixel drop at x = 500 - 40x followed by a 40-pixel
    ''' run to the left. Example: x1 = 3 drops at x 500, 460 and 420 and ends at (380, 260).
    ''' </summary>
    Sub Zukei2(x1 As Integer)
        '-----------------------------------------------------------------------------
        '主図形の作成
        pg.FillRectangle(Brushes.White, 0, 0, 600, 600)
        pg.DrawLine(pen2b, 500, 200, (500 + 40), 200)
        For x = 0 To x1 - 1
            pg.DrawLine(pen2b, (500 - (40 * x)), 200 + (x * 20), (500 - (40 * x)), 200 + (20) + (x * 20))
            pg.DrawLine(pen2b, (500 - (40 * x)), 200 + (20) + (x * 20), (500 - (40 * (x + 1))), 200 + (20) + (x * 20))
        Next
        ' The floor segment runs from 50 pixels left of the last drop to the end of the last run,
        ' from 370 to 380 at y = 260 when x1 = 3, and 床 is written from its left end.
        pg.DrawLine(pen2b, (500 - (40 * (x1 - 1)) - 50), 200 + (20) + ((x1 - 1) * 20), (500 - (40 * x1)), 200 + (20) + ((x1 - 1) * 20))
        pg.DrawString("床", fnt, Brushes.Black, 500 - (40 * (x1 - 1)) - 50, 200 + (20) + ((x1 - 1) * 20))
    End Sub
    ''' <summary>
    ''' Same grid and labels as Zukei1, plus a point Ａ at grid column x4 and row x5, both counted
    ''' from 1 at the top-left corner. For example, x4 = 2 and x5 = 3 put the 8-pixel dot at (170,
    ''' 300) with the label drawn from its centre.
    ''' </summary>
    Sub Zukei3(x1 As Integer, x2 As Integer, x4 As Integer, x5 As Integer)
        '-----------------------------------------------------------------------------
        '主図形の作成
        pg.FillRectangle(Brushes.White, 0, 0, 600, 600)
        For i = 0 To x2 - 1         '行数
            pg.DrawLine(pen2b, 100, 200 + (50 * i), 100 + (70 * (x1 - 1)), 200 + (50 * i))
        Next
        For j = 0 To x1 - 1
            pg.DrawLine(pen2b, 100 + (70 * j), 200, 100 + (70 * j), 200 + (50 * (x2 - 1)))
        Next
        pg.FillEllipse(Brushes.Black, (100 + (70 * (x4 - 1))) - 4, (200 + (50 * (x5 - 1))) - 4, 8, 8)
        pg.DrawString("Ａ", fnt, Brushes.Black, 100 + (70 * (x4 - 1)), 200 + (50 * (x5 - 1)))       'Ａ点　部分
        pg.DrawString("出発", fnt, Brushes.Black, 40, 200 + (50 * (x2 - 1)))       ' 出発場所
        pg.DrawString("終点", fnt, Brushes.Black, 100 + (70 * (x1 - 1)), 180) ' 終点場所
    End Sub
    ''' <summary>
    ''' Builds the whole sheet when the form opens: it picks fonts, copies data from Form51, clears
    ''' img, draws the problems for the layout in monnum, adds the divider and publishes the scaled
    ''' copy. The fonttype fields and the arrays must both be set before the first gyou2 call.
    ''' </summary>
    Private Sub Form53_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' RadioButton1 on Form51 selects the bold variants of the three fonts; otherwise the
        ' regular ones are used.
        If Form51.RadioButton1.Checked = True Then
            fonttype1 = fntb
            fonttype2 = fnttb
            fonttype3 = fntccb
        Else
            fonttype1 = fnt
            fonttype2 = fntt
            fonttype3 = fntcc
        End If
        '-----------------------------------------------------------------------------
        '説明部の作成
        Dim tama As Integer
        ' Only indexes 1 to 100 are copied. The layouts below read at most index 36 of mondai and
        ' monkotas and index 7 of moniti.
        For i = 1 To 100
            moniti(i) = Form51.moniti(i)
            monkotas(i) = Form51.monkotas(i)
            za(i) = Form51.za(i)
        Next
        For m = 1 To 100
            mondai(m) = Form51.mondai(m)
        Next
        ' A new Bitmap starts fully transparent; filling it white gives the sheet an opaque
        ' background for display, printing and the clipboard copy.
        g.FillRectangle(Brushes.White, 0, 0, img.Width, img.Height)
        monnum = Form51.monnum
        ' Each layout places six problems: three rows at y offsets 0, 645 and 1290 (tama) and two
        ' columns at x 0 and k = 653, numbered 1 to 3 on the left and 4 to 6 on the right.
        Select Case monnum
            Case 1 To 4                         '問題が
                Dim k, kk As Integer    '　従来の数字をｘ２行に追加配置
                ' k is the x offset of the right column, 3 pixels past the divider drawn at x =
                ' 650.
                k = 653
                kk = 60
                For j = 1 To 3    'もんだい　右隅
                    Select Case j
                        Case 1
                            tama = 0
                        Case 2
                            tama = 645
                        Case 3
                            tama = 1290
                    End Select
                    ' Problem numbers are turned into full-width digits by StrConv with
                    ' VbStrConv.Wide, so 1 becomes １. They are drawn at moniti(1) + 13, on the
                    ' same row as the heading text that gyou2 draws at moniti(1) + 12.
                    g.DrawString(StrConv(j.ToString, VbStrConv.Wide) & ".", fnt, Brushes.Black, 0, moniti(1) + 13 + tama)    '問題番号
                    g.DrawString("(1)", fnt, Brushes.Black, 20, moniti(2) + 13 + tama)
                    g.DrawString("(2)", fnt, Brushes.Black, 20, moniti(3) + 13 + tama)
                    g.DrawString("(3)", fnt, Brushes.Black, 20, moniti(4) + 13 + tama)
                    ' In layouts 1 to 4, problem n (1 to 6) uses mondai(n) as its heading at 20
                    ' full-width characters per line. mondai(10 + n), (20 + n) and (30 + n) are
                    ' subquestions (1) to (3) at moniti(2) to moniti(4), each followed by the
                    ' monkotas entry with the same index at moniti(5) to moniti(7), at 18
                    ' characters per line. Example: problem 5 (j = 2, right column, second row)
                    ' reads mondai(5), mondai(15), monkotas(15), mondai(25), monkotas(25),
                    ' mondai(35) and monkotas(35).
                    gyou2(20, moniti(1) + tama, mondai(j), 20)
                    gyou2(50, moniti(2) + tama, mondai(10 + j), 18)       '全ての反復問題
                    gyou2(50, moniti(5) + tama, monkotas(10 + j), 18)       '全ての反復問題
                    gyou2(50, moniti(3) + tama, mondai(20 + j), 18)    '全ての反復問題
                    gyou2(50, moniti(6) + tama, monkotas(20 + j), 18)       '全ての反復問題
                    gyou2(50, moniti(4) + tama, mondai(30 + j), 18)    '反復問題
                    gyou2(50, moniti(7) + tama, monkotas(30 + j), 18)       '全ての反復問題
                    ' Right column: the same calls shifted right by k, with every index raised by
                    ' 3.
                    g.DrawString(StrConv((j + 3).ToString, VbStrConv.Wide) & ".", fnt, Brushes.Black, 0 + k, moniti(1) + 13 + tama)    '問題番号
                    g.DrawString("(1)", fnt, Brushes.Black, 20 + k, moniti(2) + 13 + tama)
                    g.DrawString("(2)", fnt, Brushes.Black, 20 + k, moniti(3) + 13 + tama)
                    g.DrawString("(3)", fnt, Brushes.Black, 20 + k, moniti(4) + 13 + tama)
                    gyou2(20 + k, moniti(1) + tama, mondai(3 + j), 20)
                    gyou2(50 + k, moniti(2) + tama, mondai(13 + j), 18)
                    gyou2(50 + k, moniti(5) + tama, monkotas(13 + j), 18)
                    gyou2(50 + k, moniti(3) + tama, mondai(23 + j), 18)
                    gyou2(50 + k, moniti(6) + tama, monkotas(23 + j), 18)       '全ての反復問題
                    gyou2(50 + k, moniti(4) + tama, mondai(33 + j), 18)
                    gyou2(50 + k, moniti(7) + tama, monkotas(33 + j), 18)
                Next
            ' Layout 5 draws only the heading and one follow-up line per problem, from mondai(n)
            ' and monkotas(n) at moniti(1) and moniti(5).
            Case 5                      '謎が上に来るタイプ
                Dim k, kk As Integer
                k = 653
                kk = 60
                For j = 1 To 3
                    Select Case j
                        Case 1
                            tama = 0
                        Case 2
                            tama = 645
                        Case 3
                            tama = 1290
                    End Select
                    g.DrawString(StrConv(j.ToString, VbStrConv.Wide) & ".", fnt, Brushes.Black, 0, moniti(1) + 13 + tama)    '問題番号
                    gyou2(20, moniti(1) + tama, mondai(j), 20)
                    gyou2(50, moniti(5) + tama, monkotas(j), 18)
                    g.DrawString(StrConv((j + 3).ToString, VbStrConv.Wide) & ".", fnt, Brushes.Black, 0 + k, moniti(1) + 13 + tama)    '問題番号
                    gyou2(20 + k, moniti(1) + tama, mondai(3 + j), 20)
                    gyou2(50 + k, moniti(5) + tama, monkotas(3 + j), 18)
                Next
            ' Layout 6 is layout 5 with a Zukei3 grid behind each problem.
            Case 6                                  'オーブジェクトを図形で表示
                Dim k, kk As Integer
                k = 653
                kk = 60
                For j = 1 To 3
                    Select Case j
                        Case 1
                            tama = 0
                        Case 2
                            tama = 645
                        Case 3
                            tama = 1290
                    End Select
                    ' The grid's columns, rows, Ａ column and Ａ row come from Form51.monkotas(10 +
                    ' n), (20 + n), (30 + n) and Form51.mondai(10 + n). Integer.Parse throws
                    ' FormatException if any of these is not a whole number.
                    Zukei3(Integer.Parse(Form51.monkotas(10 + j)), Integer.Parse(Form51.monkotas(20 + j)), Integer.Parse(Form51.monkotas(30 + j)), Integer.Parse(Form51.mondai(10 + j)))
                    ' pic is copied onto img before the text is drawn and before the next Zukei3
                    ' call wipes it. The 600 by 600 figure fits inside the 645-pixel row step and
                    ' the 653-pixel column step.
                    g.DrawImage(pic, 0, tama)
                    g.DrawString(StrConv(j.ToString, VbStrConv.Wide) & ".", fnt, Brushes.Black, 0, moniti(1) + 13 + tama)    '問題番号
                    gyou2(20, moniti(1) + tama, mondai(j), 20)
                    gyou2(50, moniti(5) + tama, monkotas(j), 18)
                    Zukei3(Integer.Parse(Form51.monkotas(13 + j)), Integer.Parse(Form51.monkotas(23 + j)), Integer.Parse(Form51.monkotas(33 + j)), Integer.Parse(Form51.mondai(13 + j)))
                    g.DrawImage(pic, k, tama)
                    g.DrawString(StrConv((j + 3).ToString, VbStrConv.Wide) & ".", fnt, Brushes.Black, 0 + k, moniti(1) + 13 + tama)    '問題番号
                    gyou2(20 + k, moniti(1) + tama, mondai(3 + j), 20)
                    gyou2(50 + k, moniti(5) + tama, monkotas(3 + j), 18)
                Next
        End Select

        ' The divider between the two columns runs down nearly the full 1935-pixel height of the
        ' sheet.
        g.DrawLine(pen1b, 650, 50, 650, 1910)         ' 中央での線分
        ' Scales the finished sheet into canvas at 610 by 908. This must come after all drawing on
        ' img, because later changes to img do not reach canvas.
        gc.DrawImage(img, 0, 0, 610, 908)       '説明部
        ' PictureBox1 shows canvas, which is also what a click copies to the clipboard.
        PictureBox1.Image = canvas
    End Sub

End Class
