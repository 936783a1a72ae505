' Lays out a printable worksheet page. At load it copies question text, vertical offsets and
' monkotas strings from Form21 and picks a bold or regular font set from Form21.RadioButton1. It
' then paints up to six problems, in two columns of three, onto the 1300×1935 bitmap img through
' its Graphics g. Each text block goes through gyou2, which reads a markup of marker characters
' for tall brackets, small digits, radicals, arcs and stacked fractions, moving a pixel cursor and
' wrapping by a character budget. The finished page is shrunk into canvas for PictureBox1, whose
' click can copy it to the clipboard, and Button1 prints img. gyou23 and kakko draw the same way
' onto img3 through g3, and Zukei1 renders a line grid into pic that one layout stamps onto the
' page.
Imports System.Drawing.Drawing2D
Imports System.Drawing.Printing
Imports System.Text
Imports System.Windows.Forms.VisualStyles.VisualStyleElement

''' <summary>
''' Keeps every bitmap, Graphics, font and pen in form fields, so the load handler, gyou2, gyou23,
''' kakko, gkakko and Zukei1 all draw onto shared surfaces that stay bound to their bitmaps for the
''' life of the form. The fonttype fields must be set by the load handler before gyou2 or gyou23
''' run, since both draw with them.
''' </summary>
Public Class Form23

    ''' <summary>
    ''' Counts the bytes stTarget takes in Shift_JIS. gyou2 and gyou23 compare this with the
    ''' character count to tell single-byte characters (one byte each) from multi-byte ones, which
    ''' they give double width.
    ''' </summary>
    Public Shared Function LenB(ByVal stTarget As String) As Integer
        Return System.Text.Encoding.GetEncoding("Shift_JIS").GetByteCount(stTarget)
    End Function
    ''' <summary>
    ''' Returns the last iLength characters, or the whole string when iLength exceeds its length;
    ''' for example sRight("abcde", 2) gives "de" and sRight("ab", 5) gives "ab".
    ''' </summary>
    Public Shared Function sRight(ByVal stTarget As String, ByVal iLength As Integer) As String
        If iLength <= stTarget.Length Then
            Return stTarget.Substring(stTarget.Length - iLength)
        Else
            Return stTarget
        End If
    End Function
    ''' <summary>
    ''' Returns the first iLength characters, or the whole string when iLength exceeds its length;
    ''' for example sLeft("abcde", 2) gives "ab".
    ''' </summary>
    Public Shared Function sLeft(ByVal stTarget As String, ByVal iLength As Integer) As String
        If iLength <= stTarget.Length Then
            Return stTarget.Substring(0, iLength)
        Else
            Return stTarget
        End If
    End Function
    ''' <summary>
    ''' Builds a new PrintDocument on each click and wires pd_PrintPage to it. Both dialogs share
    ''' that document, so the margins set here and any edits made in page setup reach the
    ''' PrintPageEventArgs.
    ''' </summary>
    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click

        Dim pd As New PrintDocument
        AddHandler pd.PrintPage, AddressOf pd_PrintPage
        Dim prdlg As New PrintDialog
        prdlg.Document = pd
        Dim psdlg As New PageSetupDialog
        psdlg.Document = pd
        ' PageSettings margins are in hundredths of an inch, so 150 starts each side at 1.5 inches
        ' before the user changes them in the page-setup dialog.
        psdlg.PageSettings.Margins.Top = 150
        psdlg.PageSettings.Margins.Bottom = 150
        psdlg.PageSettings.Margins.Right = 150
        psdlg.PageSettings.Margins.Left = 150
        ' Printing happens only when the print dialog and then the page-setup dialog both return
        ' OK; cancelling either one drops the job without printing.
        If prdlg.ShowDialog = DialogResult.OK Then
            If psdlg.ShowDialog = DialogResult.OK Then
                pd.Print()
            End If
        End If
    End Sub
    ''' <summary>
    ''' Draws the whole of img stretched to the margin rectangle, so the 1300×1935 page is scaled to
    ''' fill whatever area the margins leave, without keeping its aspect ratio.
    ''' </summary>
    Private Sub pd_PrintPage(sender As Object, e As PrintPageEventArgs)
        Dim rect As Rectangle = e.MarginBounds

        e.Graphics.DrawImage(img, rect)

        ' Ends the job after this single page.
        e.HasMorePages = False
    End Sub

    Dim memoryImage As Bitmap
    ''' <summary>
    ''' Preview surface shown in PictureBox1. The load handler draws img onto it through gc at
    ''' 610×908, about 0.47 of full size in both directions.
    ''' </summary>
    Public canvas As Bitmap = New Bitmap(610, 908)
    Public gc As Graphics = Graphics.FromImage(canvas)
    Dim img As Bitmap = New Bitmap(1300, 1935) ' 問題のページ
    ''' <summary>
    ''' g is the drawing target of the load handler, gyou2 and gkakko; everything printed and
    ''' previewed is painted here.
    ''' </summary>
    Dim g As Graphics = Graphics.FromImage(img)
    Dim img2 As Bitmap = New Bitmap(600, 600) ' 作問用
    ''' <summary>
    ''' gyou2 and gyou23 each declare a local g2 that hides this field inside those methods.
    ''' </summary>
    Dim g2 As Graphics = Graphics.FromImage(img2)
    Dim img3 As Bitmap = New Bitmap(300, 600) ' 作問用
    ''' <summary>
    ''' g3 draws onto img3; gyou23 and kakko write here, not onto the page bitmap.
    ''' </summary>
    Dim g3 As Graphics = Graphics.FromImage(img3)
    Dim img4 As Bitmap = New Bitmap(600, 600) ' 作問用
    Dim g4 As Graphics = Graphics.FromImage(img4)
    ''' <summary>
    ''' pic is overwritten by each Zukei1 call and then copied onto the page, so it has to be
    ''' redrawn before each DrawImage that should show a new grid.
    ''' </summary>
    Dim pic As Bitmap = New Bitmap(600, 600)
    Dim pg As Graphics = Graphics.FromImage(pic)
    ''' <summary>
    ''' These fonts are fixed when the form is built. fonttype1 to fonttype3 later point either at
    ''' the bold set fntb, fnttb and fntccb or at the regular set fnt, fntt and fntcc.
    ''' </summary>
    Dim fntcm As Font = New Font("Times New Roman", 23)
    Dim fnts As Font = New Font("ＭＳ Ｐ明朝", 16)
    Dim fnt As Font = New Font("ＭＳ 明朝", 20)
    Dim fntn As Font = New Font("ＭＳ 明朝", 20, FontStyle.Italic)
    Dim fnti As Font = New Font("ＭＳ 明朝", 20, FontStyle.Italic)
    Dim fntc As Font = New Font("Times New Roman", 26)
    Dim fntcc As Font = New Font("Times New Roman", 22, FontStyle.Italic)
    Dim fntccb As Font = New Font("Times New Roman", 22, FontStyle.Bold Or FontStyle.Italic)
    Dim fntg As Font = New Font("ＭＳ 明朝", 16)
    Dim fntgi As Font = New Font("ＭＳ 明朝", 16, FontStyle.Italic)
    Dim fntge As Font = New Font("Times New Roman", 16, FontStyle.Italic)
    Dim fntb As Font = New Font("ＭＳ 明朝", 20, FontStyle.Bold)
    Dim fnttb As Font = New Font("ＭＳ Ｐゴシック", 12, FontStyle.Bold)
    Dim fnt1 As Font = New Font("ＭＳ Ｐゴシック", 20)
    Dim fntt As Font = New Font("ＭＳ Ｐゴシック", 12)
    Dim fnte As Font = New Font("Times New Roman", 32, FontStyle.Italic)
    ''' <summary>
    ''' pen1b draws the radical overlines, fraction bars, arcs and the column divider; pen2b draws
    ''' the Zukei1 grid.
    ''' </summary>
    Dim pen1b As Pen = New Pen(Color.Black, 1)
    Dim pen2b As Pen = New Pen(Color.Black, 2)
    Dim pen3b As Pen = New Pen(Color.Black, 3)
    Dim pen4b As Pen = New Pen(Color.Black, 4)
    Dim hpen As Pen = New Pen(Color.Black, 1)
    Dim npen As Pen = New Pen(Color.Black, 1)
    Dim pen1r As Pen = New Pen(Color.Red, 1)
    Dim rnd As System.Random = New System.Random
    ''' <summary>
    ''' These arrays are used from index 1, and the load handler fills indices 1 to 100 from Form21.
    ''' moniti holds vertical offsets: 1 for a problem heading, 2 to 4 for sub-questions (1) to (3),
    ''' and 5 to 7 for the monkotas text under each of them.
    ''' </summary>
    Public moniti(100) As Integer
    Public monkotas(100) As String
    ''' <summary>
    ''' mondai is sized to 121, but only 1 to 100 are filled. Problem n keeps its heading at index n
    ''' and its sub-question k at 10·k + n.
    ''' </summary>
    Public mondai(121) As String

    ''' <summary>
    ''' monnum selects the layout in the load handler's Select Case.
    ''' </summary>
    Public monnum As Integer
    ''' <summary>
    ''' fonttype1 is the main text font, fonttype2 the small digit font and fonttype3 the italic
    ''' font for Latin letters. All three are Nothing until the load handler assigns them.
    ''' </summary>
    Dim fonttype1 As Font
    Dim fonttype2 As Font
    Dim fonttype3 As Font

    ''' <summary>
    ''' Runs once when the form loads. It copies the data, clears img, draws the chosen layout, then
    ''' adds the divider and the scaled preview. posplus is the horizontal shift of the right
    ''' column, while posx, despite its name, is the vertical shift of each of the three rows.
    ''' </summary>
    Private Sub Form23_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' A checked Form21.RadioButton1 selects the bold font set; otherwise the regular set is
        ' used.
        If Form21.RadioButton1.Checked Then
            fonttype1 = fntb
            fonttype2 = fnttb
            fonttype3 = fntccb
        Else
            fonttype1 = fnt
            fonttype2 = fntt
            fonttype3 = fntcc
        End If
        Dim posy As New Integer
        Dim posplus As New Integer
        Dim posx As New Integer
        ' Copies elements 1 to 100 into this form's own arrays, so drawing below reads local
        ' copies except where layout 6 reads Form21.monkotas directly.
        For i = 1 To 100
            moniti(i) = Form21.moniti(i)
            monkotas(i) = Form21.monkotas(i)
            za(i) = Form21.za(i)
        Next
        For i = 1 To 100
            mondai(i) = Form21.mondai(i)
        Next
        ' A new Bitmap starts fully transparent, so the page is filled white before anything is
        ' drawn on it.
        g.FillRectangle(Brushes.White, 0, 0, img.Width, img.Height) ' 作業用
        monnum = Form21.monnum
        ' Layouts 1, 3 and 4 draw three numbered sub-questions per problem, and 2, 5 and 6 draw
        ' one question with one monkotas line. Any other value leaves the page blank apart from
        ' the divider.
        Select Case monnum
            Case 1
                posplus = 653
                posy = 60
                ' Three rows per column: j picks a row offset of 0, 645 or 1290 px. The left
                ' column shows problems 1 to 3 and the right column, 653 px across, shows problems
                ' 4 to 6.
                For j = 1 To 3
                    Select Case j
                        Case 1
                            posx = 0
                        Case 2
                            posx = 645
                        Case 3
                            posx = 1290
                    End Select
                    ' The full-width number is drawn 13 px below moniti(1). gyou2 adds 12 to its
                    ' own y, so the number and the heading text line up within a pixel.
                    g.DrawString(StrConv(j.ToString, VbStrConv.Wide) & ".", fnt, Brushes.Black, 0, moniti(1) + 13 + posx)
                    g.DrawString("(1)", fnt, Brushes.Black, 20, moniti(2) + 13 + posx)
                    g.DrawString("(2)", fnt, Brushes.Black, 20, moniti(3) + 13 + posx)
                    g.DrawString("(3)", fnt, Brushes.Black, 20, moniti(4) + 13 + posx)
                    ' Headings wrap at 20 full-width characters, sub-questions and monkotas lines
                    ' at 18. For example, with j = 2 sub-question (3) reads mondai(32) at y =
                    ' moniti(4) + 645, and its monkotas(32) sits at moniti(7) + 645.
                    Call gyou2(20, moniti(1) + posx, mondai(j), 20)
                    Call gyou2(50, moniti(2) + posx, mondai(10 + j), 18)
                    Call gyou2(50, moniti(5) + posx, monkotas(10 + j), 18)
                    Call gyou2(50, moniti(3) + posx, mondai(20 + j), 18)
                    Call gyou2(50, moniti(6) + posx, monkotas(20 + j), 18)
                    Call gyou2(50, moniti(4) + posx, mondai(30 + j), 18)
                    Call gyou2(50, moniti(7) + posx, monkotas(30 + j), 18)

                    g.DrawString(StrConv((j + 3).ToString, VbStrConv.Wide) & ".", fnt, Brushes.Black, 0 + posplus, moniti(1) + 13 + posx)
                    g.DrawString("(1)", fnt, Brushes.Black, 20 + posplus, moniti(2) + 13 + posx)
                    g.DrawString("(2)", fnt, Brushes.Black, 20 + posplus, moniti(3) + 13 + posx)
                    g.DrawString("(3)", fnt, Brushes.Black, 20 + posplus, moniti(4) + 13 + posx)
                    ' The right column adds 3 to every index, so j = 2 gives problem 5, with
                    ' heading mondai(5) and sub-question (1) at mondai(15).
                    Call gyou2(20 + posplus, moniti(1) + posx, mondai(3 + j), 20)
                    Call gyou2(50 + posplus, moniti(2) + posx, mondai(13 + j), 18)
                    Call gyou2(50 + posplus, moniti(5) + posx, monkotas(13 + j), 18)
                    Call gyou2(50 + posplus, moniti(3) + posx, mondai(23 + j), 18)
                    Call gyou2(50 + posplus, moniti(6) + posx, monkotas(23 + j), 18)
                    Call gyou2(50 + posplus, moniti(4) + posx, mondai(33 + j), 18)
                    Call gyou2(50 + posplus, moniti(7) + posx, monkotas(33 + j), 18)
                Next
            Case 2
                posplus = 653
                posy = 60
                For j = 1 To 3
                    Select Case j
                        Case 1
                            posx = 0
                        Case 2
                            posx = 645
                        Case 3
                            posx = 1290
                    End Select
                    ' Single-question layout: only heading mondai(j) and monkotas(j) are drawn,
                    ' with no (1) to (3) labels.
                    g.DrawString(StrConv(j.ToString, VbStrConv.Wide) & ".", fnt, Brushes.Black, 0, moniti(1) + 13 + posx)
                    Call gyou2(20, moniti(1) + posx, mondai(j), 20)
                    Call gyou2(50, moniti(5) + posx, monkotas(j), 18)

                    g.DrawString(StrConv((j + 3).ToString, VbStrConv.Wide) & ".", fnt, Brushes.Black, 0 + posplus, moniti(1) + 13 + posx)
                    Call gyou2(20 + posplus, moniti(1) + posx, mondai(3 + j), 20)
                    Call gyou2(50 + posplus, moniti(5) + posx, monkotas(3 + j), 18)
                Next
            ' Layouts 3 and 4 draw exactly what layout 1 draws.
            Case 3, 4
                posplus = 653
                posy = 60
                For j = 1 To 3
                    Select Case j
                        Case 1
                            posx = 0
                        Case 2
                            posx = 645
                        Case 3
                            posx = 1290
                    End Select
                    g.DrawString(StrConv(j.ToString, VbStrConv.Wide) & ".", fnt, Brushes.Black, 0, moniti(1) + 13 + posx)
                    g.DrawString("(1)", fnt, Brushes.Black, 20, moniti(2) + 13 + posx)
                    g.DrawString("(2)", fnt, Brushes.Black, 20, moniti(3) + 13 + posx)
                    g.DrawString("(3)", fnt, Brushes.Black, 20, moniti(4) + 13 + posx)
                    Call gyou2(20, moniti(1) + posx, mondai(j), 20)
                    Call gyou2(50, moniti(2) + posx, mondai(10 + j), 18)
                    Call gyou2(50, moniti(5) + posx, monkotas(10 + j), 18)
                    Call gyou2(50, moniti(3) + posx, mondai(20 + j), 18)
                    Call gyou2(50, moniti(6) + posx, monkotas(20 + j), 18)
                    Call gyou2(50, moniti(4) + posx, mondai(30 + j), 18)
                    Call gyou2(50, moniti(7) + posx, monkotas(30 + j), 18)

                    g.DrawString(StrConv((j + 3).ToString, VbStrConv.Wide) & ".", fnt, Brushes.Black, 0 + posplus, moniti(1) + 13 + posx)
                    g.DrawString("(1)", fnt, Brushes.Black, 20 + posplus, moniti(2) + 13 + posx)
                    g.DrawString("(2)", fnt, Brushes.Black, 20 + posplus, moniti(3) + 13 + posx)
                    g.DrawString("(3)", fnt, Brushes.Black, 20 + posplus, moniti(4) + 13 + posx)
                    Call gyou2(20 + posplus, moniti(1) + posx, mondai(3 + j), 20)
                    Call gyou2(50 + posplus, moniti(2) + posx, mondai(13 + j), 18)
                    Call gyou2(50 + posplus, moniti(5) + posx, monkotas(13 + j), 18)
                    Call gyou2(50 + posplus, moniti(3) + posx, mondai(23 + j), 18)
                    Call gyou2(50 + posplus, moniti(6) + posx, monkotas(23 + j), 18)
                    Call gyou2(50 + posplus, moniti(4) + posx, mondai(33 + j), 18)
                    Call gyou2(50 + posplus, moniti(7) + posx, monkotas(33 + j), 18)
                Next
            ' Draws the same as layout 2.
            Case 5
                posplus = 653
                posy = 60
                For j = 1 To 3
                    Select Case j
                        Case 1
                            posx = 0
                        Case 2
                            posx = 645
                        Case 3
                            posx = 1290
                    End Select
                    g.DrawString(StrConv(j.ToString, VbStrConv.Wide) & ".", fnt, Brushes.Black, 0, moniti(1) + 13 + posx)
                    Call gyou2(20, moniti(1) + posx, mondai(j), 20)
                    Call gyou2(50, moniti(5) + posx, monkotas(j), 18)

                    g.DrawString(StrConv((j + 3).ToString, VbStrConv.Wide) & ".", fnt, Brushes.Black, 0 + posplus, moniti(1) + 13 + posx)
                    Call gyou2(20 + posplus, moniti(1) + posx, mondai(3 + j), 20)
                    Call gyou2(50 + posplus, moniti(5) + posx, monkotas(3 + j), 18)
                Next
            Case 6
                posplus = 653
                posy = 60
                For j = 1 To 3
                    Select Case j
                        Case 1
                            posx = 0
                        Case 2
                            posx = 645
                        Case 3
                            posx = 1290
                    End Select
                    ' The grid's column and row counts are parsed from monkotas entries 10 + j and
                    ' 20 + j, and Integer.Parse throws a FormatException if either is not an
                    ' integer. The grid is stamped before the text because pic is an opaque white
                    ' 600×600 square that would cover anything already drawn there.
                    Call Zukei1(Integer.Parse(Form21.monkotas(10 + j)), Integer.Parse(Form21.monkotas(20 + j)))
                    g.DrawImage(pic, 0, posx)
                    g.DrawString(StrConv(j.ToString, VbStrConv.Wide) & ".", fnt, Brushes.Black, 0, moniti(1) + 13 + posx)
                    Call gyou2(20, moniti(1) + posx, mondai(j), 20)
                    Call gyou2(50, moniti(5) + posx, monkotas(j), 18)

                    ' The right-column grid reads entries 13 + j and 23 + j, which belong to
                    ' problem j + 3.
                    Call Zukei1(Integer.Parse(Form21.monkotas(13 + j)), Integer.Parse(Form21.monkotas(23 + j)))
                    g.DrawImage(pic, posplus, posx)
                    g.DrawString(StrConv((j + 3).ToString, VbStrConv.Wide) & ".", fnt, Brushes.Black, 0 + posplus, moniti(1) + 13 + posx)
                    Call gyou2(20 + posplus, moniti(1) + posx, mondai(3 + j), 20)
                    Call gyou2(50 + posplus, moniti(5) + posx, monkotas(3 + j), 18)
                Next


        End Select

        ' Vertical divider at x = 650, just left of where the right column starts at 653 px.
        g.DrawLine(pen1b, 650, 50, 650, 1910)
        ' Scales the full page down into the preview; printing still draws from img at full size.
        gc.DrawImage(img, 0, 0, 610, 908)
        PictureBox1.Image = canvas
    End Sub
    ''' <summary>
    ''' Draws a tall left brace on img3. It renders { in fntc on a 30×60 white tile, then stretches
    ''' the tile to 30 px wide and bai px tall at (xx − 10, yy − 13); bai = 120 doubles the tile's
    ''' height. The tile is disposed on every call.
    ''' </summary>
    Public Sub kakko(xx As Integer, yy As Integer, bai As Integer)
        Dim bmA As New Bitmap(30, 60)
        Dim gA As Graphics = Graphics.FromImage(bmA)
        gA.FillRectangle(Brushes.White, 0, 0, 30, 60)
        gA.DrawString("{", fntc, Brushes.Black, 0, 0)
        g3.DrawImage(bmA, xx - 10, yy - 13, 30, bai)
        gA.Dispose()
        bmA.Dispose()
    End Sub
    ''' <summary>
    ''' Same as kakko, but draws onto the page bitmap through g.
    ''' </summary>
    Public Sub gkakko(xx As Integer, yy As Integer, bai As Integer)
        Dim bmA As New Bitmap(30, 60)
        Dim gA As Graphics = Graphics.FromImage(bmA)
        gA.FillRectangle(Brushes.White, 0, 0, 30, 60)
        gA.DrawString("{", fntc, Brushes.Black, 0, 0)
        g.DrawImage(bmA, xx - 10, yy - 13, 30, bai)
        gA.Dispose()
        bmA.Dispose()
    End Sub
    ''' <summary>
    ''' Draws the marked-up text st onto img from (xx, yy), wrapping every su full-width characters.
    ''' mlng is the pixel cursor on the current line and moji counts half-width units on it. Each
    ''' pass handles the first character of st and then removes it. Multi-character constructs
    ''' consume their body early and pad st with spaces to keep it long enough for the remaining
    ''' passes, which then draw only blanks.
    ''' </summary>
    Public Sub gyou2(xx As Integer, yy As Integer, st As String, su As Integer)
        ' Scratch tile for tall brackets. It is refilled white before each use and stretched to
        ' twice its height onto the page.
        Dim bm2 As New Bitmap(50, 100)
        Dim g2 As Graphics = Graphics.FromImage(bm2)
        Dim mlng As New Integer
        ' rootson is switched by the Þ and Ý markers and by the ß and á denominator markers; while
        ' it is True, plain denominator characters sit 4 px lower.
        Dim rootson As Boolean


        Dim nscham As Integer 'nscham:移動距離
        Dim moji As Integer
        Dim stn As String
        Dim k As Integer
        Dim htti As String
        Dim hj As String
        Dim posx As Integer 'cosや指数の文字の幅を除いた位置
        Dim fontpos As Integer   'フォントのの高さをもとに戻す高さ
        Dim posposx As New Integer   'フォントのの高さをもとに戻す幅
        Dim hasamidlng As New Integer  'はさみうちの開始位置幅
        Dim plusy As New Integer
        Dim xpos As Integer
        Dim rootlng As Integer '根号の中の文字数
        Dim bunlng As Integer '分数の線の長さ
        Dim xs As Integer
        rootson = False

        ' Line pitch: each wrap moves yy down 40 px.
        Dim gyoupic As Integer = 40
        Dim addlng As New Integer
        ' The 12 px shift is applied once, and every later glyph position is measured from this
        ' adjusted yy.
        yy = 12 + yy

        mlng = 0
        moji = 0
        ' st.Length is read once when the loop starts, so padding added inside the loop adds no
        ' passes; it only keeps st from running short.
        For i = 1 To st.Length
            ' Þ and Ý only set rootson. They draw nothing, do not move the cursor and do not count
            ' toward the wrap, though they still use up a pass.
            If Microsoft.VisualBasic.Left(st, 1) = "Þ" Then
                rootson = True
            ElseIf Microsoft.VisualBasic.Left(st, 1) = "Ý" Then
                rootson = False
            ElseIf Microsoft.VisualBasic.Left(st, 1) >= "a" And Microsoft.VisualBasic.Left(st, i) < "{" Then
                g.DrawString(Microsoft.VisualBasic.Left(st, 1), fonttype3, Brushes.Black, xx + mlng, yy - 6 + 2)
                If Microsoft.VisualBasic.Left(st, 1) = "m" Or Microsoft.VisualBasic.Left(st, 1) = "w" Then
                    mlng = mlng + 22
                Else
                    mlng = mlng + 15
                End If
                moji = moji + 1
            ElseIf Microsoft.VisualBasic.Left(st, 1) = "~" Then
                g.DrawString("3", fonttype2, Brushes.Black, xx + mlng + 3, yy)
                mlng = mlng + 12
                moji = moji + 1
            ElseIf Microsoft.VisualBasic.Left(st, 1) = "Í" Then
                g2.FillRectangle(Brushes.White, 0, 0, 50, 100)
                g2.DrawString("(", fonttype1, Brushes.Black, -7, 0)
                g.DrawImage(bm2, xx + mlng + 5, yy - 12, 50, 200)
                mlng = mlng + 11
                moji = moji + 1
            ElseIf Microsoft.VisualBasic.Left(st, 1) = "Ì" Then
                g2.FillRectangle(Brushes.White, 0, 0, 50, 100)
                g2.DrawString(")", fonttype1, Brushes.Black, -4, 0)
                g.DrawImage(bm2, xx + mlng + 3, yy - 12, 50, 200)
                mlng = mlng + 14 - 5 + 3
                moji = moji + 1
            ElseIf Microsoft.VisualBasic.Left(st, 1) = "Ú" Then
                g2.FillRectangle(Brushes.White, 0, 0, 50, 100)
                g2.DrawString("{", fonttype1, Brushes.Black, -7, 0)
                g.DrawImage(bm2, xx + mlng + 5, yy - 12, 50, 200)
                mlng = mlng + 11
                moji = moji + 1
            ElseIf Microsoft.VisualBasic.Left(st, 1) = "Ù" Then
                g2.FillRectangle(Brushes.White, 0, 0, 50, 100)
                g2.DrawString("}", fonttype1, Brushes.Black, -4, 0)
                g.DrawImage(bm2, xx + mlng + 3, yy - 12, 50, 200)
                mlng = mlng + 14 - 5 + 3
                moji = moji + 1
            ElseIf Microsoft.VisualBasic.Left(st, 1) = "&" Then
                ' Drops the opening marker and pads, so k is the closing marker's index, which
                ' equals the body length. The body is then removed, and the closing marker is
                ' dropped by the usual removal at the end of the pass.
                st = st.Remove(0, 1) & "   "
                k = st.IndexOf("&")
                htti = Microsoft.VisualBasic.Left(st, k)
                stn = ""
                For i2 = 1 To htti.Length + 2
                    stn = stn & " "
                Next
                st = st.Remove(0, k) & stn
                g.DrawString("√", fonttype1, Brushes.Black, xx + mlng + 3, yy)
                g.DrawString(htti, fonttype1, Brushes.Black, xx + mlng + 3 + 19, yy)
                mlng = mlng + htti.Length * 16 + 24
                moji = moji + htti.Length + 1
                g.DrawLine(pen1b, xx + mlng - htti.Length * 16, yy + 1, xx + mlng, yy + 1)
            ElseIf Microsoft.VisualBasic.Left(st, 1) = "@" Then
                st = st.Remove(0, 1) & "   "
                k = st.IndexOf("@")
                htti = Microsoft.VisualBasic.Left(st, k)
                stn = ""
                For i2 = 1 To htti.Length + 2
                    stn = stn & " "
                Next
                st = st.Remove(0, k) & stn
                g.DrawString(htti, fonttype1, Brushes.Black, xx + mlng + 3, yy)
                mlng = mlng + htti.Length * 16
                moji = moji + htti.Length
            ElseIf Microsoft.VisualBasic.Left(st, 1) = "¢" Then
                st = st.Remove(0, 1) & "   "
                k = st.IndexOf("¢")
                htti = Microsoft.VisualBasic.Left(st, k)
                stn = ""
                For i2 = 1 To htti.Length + 2
                    stn = stn & " "
                Next
                st = st.Remove(0, k) & stn
                g.DrawString(htti, fonttype1, Brushes.Black, xx + mlng + 3, yy)
                mlng = mlng + htti.Length * 16
                moji = moji + htti.Length
                g.DrawArc(pen1b, xx + mlng - htti.Length * 8 - 8, yy - 2, 24, 10, 185, 170)

            ElseIf Microsoft.VisualBasic.Left(st, 1) = "Æ" Then
                g.DrawString("+", fonttype1, Brushes.Black, xx + mlng + 3, yy - 2)
                g.DrawString("-", fonttype1, Brushes.Black, xx + mlng + 3, yy + 8)
                mlng = mlng + 17
                moji = moji + 1
            ElseIf Microsoft.VisualBasic.Left(st, 1) = "^" Then
                g.DrawString("2", fonttype2, Brushes.Black, xx + mlng + 3, yy)
                mlng = mlng + 12
                moji = moji + 1

            ElseIf Microsoft.VisualBasic.Left(st, 1) = "Ò" Then
                ' Ò and Ó draw a small 2 or 3 12 px higher than ^ and ~ do, with the same 12 px
                ' advance.
                g.DrawString("2", fonttype2, Brushes.Black, xx + mlng + 3, yy - 12)
                mlng = mlng + 12
                moji = moji + 1

            ElseIf Microsoft.VisualBasic.Left(st, 1) = "Ó" Then
                g.DrawString("3", fonttype2, Brushes.Black, xx + mlng + 3, yy - 12)
                mlng = mlng + 12
                moji = moji + 1
            ElseIf Microsoft.VisualBasic.Left(st, 1) = "#" Then
                st = st.Remove(0, 1) & "  "
                k = st.IndexOf("/")
                htti = Microsoft.VisualBasic.Left(st, k)
                ' Each removal appends spaces, one of them full-width, so st keeps enough
                ' characters for the passes that remain after the fraction.
                st = st.Remove(0, k + 1) & "                   　  "
                k = st.IndexOf("#")
                hj = Microsoft.VisualBasic.Left(st, k)
                st = st.Remove(0, k) & "                    　 "
                mlng = mlng + 2
                ' A numerator of 0 prints just 0, and a denominator of 1 prints the numerator as a
                ' whole number, so #0/5# and #7/1# get no fraction bar.
                If htti = "0" Then
                    g.DrawString("0", fonttype1, Brushes.Black, xx + mlng, yy)
                    mlng = mlng + 15
                    moji = moji + 1
                ElseIf hj = "1" Then
                    g.DrawString(htti, fonttype1, Brushes.Black, xx + mlng, yy)
                    mlng = mlng + htti.Length * 15
                    moji = moji + htti.ToString.Length
                Else
                    ' Stacked form where the numerator is shorter. xs is half the 14 px glyph
                    ' width times the length difference and centres the numerator. For example,
                    ' #1/12# gives xs = 7, puts the 1 at 12 px past the cursor, gives bunlng =
                    ' 2·13 + 5 = 31 and a bar from +5 to +44, and raises mlng by 43 and moji by 3.
                    If htti.ToString.Length < hj.ToString.Length Then
                        xs = (hj.ToString.Length - htti.ToString.Length) * 7
                        posx = xx + mlng + 5
                        hasamidlng = 0
                        fontpos = 0
                        posposx = 0
                        addlng = 0
                        plusy = 0
                        For j = 0 To htti.Length - 1
                            ' A √ in the numerator records xpos, where the overline starts, and
                            ' sets fontpos to 6 and plusy to 2. rootlng counts characters from the
                            ' √ to the end; with no + or − after the √, the overline spans 15 px
                            ' per such character, less 7.
                            If htti.Substring(j, 1) = "√" Then
                                g.DrawString("√", fonttype1, Brushes.Black, posx + xs, yy - 12)

                                hasamidlng = posx + 15 + 5
                                posx = posx + 15 + 2
                                fontpos = 6
                                plusy = 2
                                xpos = posx

                                rootlng = htti.Length - htti.IndexOf("√")
                            ElseIf htti.Substring(j, 1) = "Æ" Then
                                g.DrawString("+", fonttype1, Brushes.Black, posx + xs, yy - 14)
                                g.DrawString("-", fonttype1, Brushes.Black, posx + xs, yy - 4)
                                posx = posx + 14
                            ElseIf htti.Substring(j, 1) = "^" Then
                                g.DrawString("2", fonttype2, Brushes.Black, posx + xs + 4, yy - 12)
                                posx = posx + 10
                            Else
                                If htti.Substring(j, 1) >= "a" And htti.Substring(j, 1) <= "z" Then
                                    g.DrawString(htti.Substring(j, 1), fonttype3, Brushes.Black, posx + xs, yy - 12 - 5 + 2)
                                Else
                                    g.DrawString(htti.Substring(j, 1), fonttype1, Brushes.Black, posx + xs, yy - 12)
                                End If
                                posx = posx + 14
                            End If
                            ' Once a √ has been seen, each later + or − moves posposx to 5 px past
                            ' that sign's start. The overline therefore ends at the last such sign
                            ' instead of running across every term.
                            If fontpos = 6 Then
                                If htti.Substring(j, 1) = "+" Or htti.Substring(j, 1) = "-" Then
                                    posposx = posx + 5 - 14
                                End If
                            End If
                        Next

                        ' This overline is drawn whenever the numerator holds a √.
                        If htti.IndexOf("√") >= 0 Then
                            g.DrawLine(pen1b, xpos + xs, yy - 11, If(posposx > 0, posposx + xs, xpos + xs + 15 * rootlng - 7), yy - 11)
                        End If

                        ' Denominator glyphs are placed 15 px apart, 23 px below the numerator
                        ' row. ß and á draw a √ with a 10 or 25 px overline and set rootson, which
                        ' lowers every later plain denominator character by 4 px for the rest of
                        ' the call.
                        For j = 0 To hj.ToString.Length - 1
                            If hj.Substring(j, 1) >= "a" And hj.Substring(j, 1) <= "z" Then
                                g.DrawString(hj.Substring(j, 1), fonttype3, Brushes.Black, xx + mlng + 5 + 15 * j, 23 + yy - 12 - 5 + 2)
                            ElseIf hj.Substring(j, 1) = "^" Then
                                g.DrawString("2", fonttype2, Brushes.Black, xx + mlng + 5 + 15 * j, 23 + yy - 12 + 2)
                            ElseIf hj.Substring(j, 1) = "ß" Then
                                g.DrawString("√", fonttype1, Brushes.Black, xx + mlng + 5 + 15 * j, 23 + yy - 8)
                                rootson = True
                                g.DrawLine(pen1b, xx + mlng + 15 + 15 * (j + 1), 25 + yy - 9, xx + mlng + 15 + 15 * (j + 1) + 10, 25 + yy - 9) 'ß
                            ElseIf hj.Substring(j, 1) = "á" Then
                                g.DrawString("√", fonttype1, Brushes.Black, xx + mlng + 5 + 15 * j, 23 + yy - 8)
                                rootson = True
                                g.DrawLine(pen1b, xx + mlng + 15 + 15 * (j + 1), 25 + yy - 9, xx + mlng + 15 + 15 * (j + 1) + 25, 25 + yy - 9)
                            Else
                                If rootson = False Then
                                    g.DrawString(hj.Substring(j, 1), fonttype1, Brushes.Black, xx + mlng + 5 + 15 * j, 23 + yy - 12)
                                Else
                                    g.DrawString(hj.Substring(j, 1), fonttype1, Brushes.Black, xx + mlng + 5 + 15 * j, 23 + yy - 8)
                                End If
                            End If
                        Next
                        ' The bar length comes from the denominator, the longer part: 13 px per
                        ' character plus 5.
                        bunlng = hj.ToString.Length * 13 + 5
                        g.DrawLine(pen1b, xx + mlng + 5, 25 + yy - 12, xx + mlng + bunlng + 13, 25 + yy - 12)
                        mlng = mlng + bunlng + 7 + 5
                        moji = moji + hj.ToString.Length + 1
                    Else
                        ' Stacked form where the numerator is at least as long. The numerator
                        ' starts at the cursor unshifted, and xs plus plusy (2 when the numerator
                        ' holds a √) shifts the denominator right to centre it.
                        xs = (htti.ToString.Length - hj.ToString.Length) * 7
                        posx = xx + mlng + 5
                        hasamidlng = 0
                        fontpos = 0
                        posposx = 0
                        addlng = 0
                        plusy = 0
                        For j = 0 To htti.Length - 1
                            If htti.Substring(j, 1) = "√" Then
                                g.DrawString("√", fonttype1, Brushes.Black, posx, yy - 12)

                                hasamidlng = posx + 15 + 5
                                posx = posx + 15 + 2
                                fontpos = 6
                                plusy = 2
                            ElseIf htti.Substring(j, 1) = "Æ" Then
                                g.DrawString("+", fonttype1, Brushes.Black, posx, yy - 14)
                                g.DrawString("-", fonttype1, Brushes.Black, posx, yy - 4)
                                posx = posx + 14
                            ElseIf htti.Substring(j, 1) = "^" Then
                                g.DrawString("2", fonttype2, Brushes.Black, posx + 4, yy - 12)
                                posx = posx + 10
                            Else
                                If htti.Substring(j, 1) >= "a" And htti.Substring(j, 1) <= "z" Then
                                    g.DrawString(htti.Substring(j, 1), fonttype3, Brushes.Black, posx, yy - 12 - 5 + 2)
                                Else
                                    g.DrawString(htti.Substring(j, 1), fonttype1, Brushes.Black, posx, yy - 12)
                                End If
                                posx = posx + 14
                            End If
                            If fontpos = 6 Then
                                If htti.Substring(j, 1) = "+" Or htti.Substring(j, 1) = "-" Then
                                    posposx = posx + 5 - 14
                                End If
                            End If
                        Next
                        ' The radical overline runs from hasamidlng, 20 px right of where the √
                        ' was drawn. It ends at posposx when a + or − followed the √, otherwise at
                        ' 5 px past the numerator's last advance.
                        If fontpos = 6 Then
                            addlng = posx + 5
                            If addlng > posposx And posposx > 0 Then
                                g.DrawLine(pen1b, hasamidlng, yy - 11, posposx, yy - 11)
                            Else
                                g.DrawLine(pen1b, hasamidlng, yy - 11, addlng, yy - 11)
                            End If
                        End If
                        For j = 0 To hj.Length - 1
                            If hj.Substring(j, 1) >= "a" And hj.Substring(j, 1) <= "z" Then
                                g.DrawString(hj.Substring(j, 1), fonttype3, Brushes.Black, xx + mlng + 5 + xs + plusy + 15 * j, 23 + yy - 12 - 5 + 2)
                            ElseIf hj.Substring(j, 1) = "^" Then
                                g.DrawString("2", fonttype2, Brushes.Black, xx + mlng + 5 + xs + plusy + 15 * j, 23 + yy - 12 + 2)
                            ElseIf hj.Substring(j, 1) = "ß" Then
                                g.DrawString("√", fonttype1, Brushes.Black, xx + mlng + 5 + xs + plusy + 15 * j, 23 + yy - 8)
                                rootson = True
                                g.DrawLine(pen1b, xx + mlng + 15 + xs + plusy + 15 * (j + 1), 25 + yy - 9, xx + mlng + 15 + xs + plusy + 15 * (j + 1) + 10, 25 + yy - 9) 'ß
                            ElseIf hj.Substring(j, 1) = "á" Then
                                g.DrawString("√", fonttype1, Brushes.Black, xx + mlng + 5 + xs + plusy + 15 * j, 23 + yy - 8)
                                rootson = True
                                g.DrawLine(pen1b, xx + mlng + 15 + xs + plusy + 15 * (j + 1), 25 + yy - 9, xx + mlng + 15 + xs + plusy + 15 * (j + 1) + 25, 25 + yy - 9)
                            Else
                                If rootson = False Then
                                    g.DrawString(hj.Substring(j, 1), fonttype1, Brushes.Black, xx + mlng + 5 + xs + plusy + 15 * j, 23 + yy - 12)
                                Else
                                    g.DrawString(hj.Substring(j, 1), fonttype1, Brushes.Black, xx + mlng + 5 + xs + plusy + 15 * j, 23 + yy - 8)
                                End If
                            End If
                        Next
                        ' The bar follows the numerator at 14 px per character plus 5, lengthened
                        ' by fontpos when there is a √. For example, #3/2# gives xs = 7, bunlng =
                        ' 19 and a bar from +5 to +26, and raises mlng by 26, or 28 with the
                        ' earlier gap.
                        bunlng = htti.ToString.Length * 14 + 5
                        g.DrawLine(pen1b, xx + mlng + 5, 25 + yy - 12, xx + mlng + bunlng + 7 + fontpos, 25 + yy - 12)
                        mlng = mlng + bunlng + 7 + 5 + fontpos - 5
                        moji = moji + htti.ToString.Length + 1
                    End If
                End If
            Else
                ' Any other character is drawn in fonttype1, with its width set by its Shift_JIS
                ' size. A single-byte character takes 14 px and one unit, ° takes 12 px and two
                ' units, and any other multi-byte character takes 28 px and two units, so one
                ' full-width character counts as two half-width ones.
                g.DrawString(Microsoft.VisualBasic.Left(st, 1), fonttype1, Brushes.Black, xx + mlng, yy)
                If Microsoft.VisualBasic.Left(st, 1).Length = LenB(Microsoft.VisualBasic.Left(st, 1)) Then
                    mlng = mlng + 14
                    moji = moji + 1
                ElseIf Microsoft.VisualBasic.Left(st, 1) = "°" Then
                    mlng = mlng + 12
                    moji = moji + 2
                Else
                    mlng = mlng + 28
                    moji = moji + 2
                End If
            End If
            ' Wrap test: su full-width characters equal 2·su units, and the pixel limit is 27·su.
            ' With su = 18 the line breaks after 36 units or once mlng passes 486 px.
            If moji >= su * 2 Or mlng > 27 * su Then
                ' Mid(st, 2, 1) is the character after the one just drawn. A following comma or
                ' full stop is drawn at the end of this line instead of starting the next one. The
                ' append and Remove drop the current character so that the end-of-pass Remove
                ' drops the punctuation, and the added space keeps the length.
                If Mid(st, 2, 1) = "。" Or Mid(st, 2, 1) = "，" Or Mid(st, 2, 1) = "," Or Mid(st, 2, 1) = "｡" Then
                    g.DrawString(Mid(st, 2, 1), fonttype1, Brushes.Black, xx + mlng, yy)
                    st = st & " "
                    st = st.Remove(0, 1)
                End If
                nscham = mlng
                moji = 0
                ' The next line starts 40 px lower, back at the original xx.
                yy = yy + gyoupic
                mlng = 0
            End If
            st = st.Remove(0, 1)
        Next
        g2.Dispose()
        bm2.Dispose()
    End Sub
    ''' <summary>
    ''' Uses the same markup, widths and wrapping as gyou2 but paints onto img3 through g3. It has
    ''' no Þ, Ý, ß or á handling, so denominators always sit at the standard offset. Its letter
    ''' branch accepts only a to z, and in the shorter-numerator fraction the overline starts 3 px
    ''' left of hasamidlng, shifted by xs.
    ''' </summary>
    Public Sub gyou23(xx As Integer, yy As Integer, st As String, su As Integer)
        Dim bm2 As New Bitmap(50, 100)
        Dim g2 As Graphics = Graphics.FromImage(bm2)

        Dim mlng As New Integer
        Dim nscham As Integer 'nscham:移動距離
        Dim moji As Integer
        Dim stn As String
        Dim k As Integer
        Dim htti As String
        Dim hj As String
        Dim posx As Integer 'cosや指数の文字の幅を除いた位置
        Dim fontpos As Integer   'フォントのの高さをもとに戻す高さ
        Dim posposx As New Integer   'フォントのの高さをもとに戻す幅
        Dim hasamidlng As New Integer  'はさみうちの開始位置幅
        Dim plusy As New Integer
        Dim bunlng As Integer '分数の線の長さ
        Dim xs As Integer
        Dim gyoupic As Integer = 40
        Dim addlng As New Integer
        ' As in gyou2, the 12 px shift is applied once, and the loop bound below is fixed from
        ' st's starting length.
        yy = 12 + yy
        mlng = 0
        moji = 0
        For i = 1 To st.Length

            If Microsoft.VisualBasic.Left(st, 1) >= "a" And Microsoft.VisualBasic.Left(st, 1) <= "z" Then
                g3.DrawString(Microsoft.VisualBasic.Left(st, 1), fonttype3, Brushes.Black, xx + mlng, yy - 6 + 2)
                If Microsoft.VisualBasic.Left(st, 1) = "m" Or Microsoft.VisualBasic.Left(st, 1) = "w" Then
                    mlng = mlng + 22
                Else
                    mlng = mlng + 15
                End If
                moji = moji + 1
            ElseIf Microsoft.VisualBasic.Left(st, 1) = "~" Then
                g3.DrawString("3", fonttype2, Brushes.Black, xx + mlng + 3, yy)
                mlng = mlng + 12
                moji = moji + 1
            ElseIf Microsoft.VisualBasic.Left(st, 1) = "Í" Then
                g2.FillRectangle(Brushes.White, 0, 0, 50, 100)
                g2.DrawString("(", fonttype1, Brushes.Black, -7, 0)
                g3.DrawImage(bm2, xx + mlng + 5, yy - 12, 50, 200)
                mlng = mlng + 11
                moji = moji + 1
            ElseIf Microsoft.VisualBasic.Left(st, 1) = "Ì" Then
                g2.FillRectangle(Brushes.White, 0, 0, 50, 100)
                g2.DrawString(")", fonttype1, Brushes.Black, -4, 0)
                g3.DrawImage(bm2, xx + mlng + 3, yy - 12, 50, 200)
                mlng = mlng + 14 - 5 + 3
                moji = moji + 1
            ElseIf Microsoft.VisualBasic.Left(st, 1) = "Ú" Then
                g2.FillRectangle(Brushes.White, 0, 0, 50, 100)
                g2.DrawString("{", fonttype1, Brushes.Black, -7, 0)
                g3.DrawImage(bm2, xx + mlng + 5, yy - 12, 50, 200)
                mlng = mlng + 11
                moji = moji + 1
            ElseIf Microsoft.VisualBasic.Left(st, 1) = "Ù" Then
                g2.FillRectangle(Brushes.White, 0, 0, 50, 100)
                g2.DrawString("}", fonttype1, Brushes.Black, -4, 0)
                g3.DrawImage(bm2, xx + mlng + 3, yy - 12, 50, 200)
                mlng = mlng + 14 - 5 + 3
                moji = moji + 1
            ElseIf Microsoft.VisualBasic.Left(st, 1) = "&" Then
                st = st.Remove(0, 1) & "   "
                k = st.IndexOf("&")
                htti = Microsoft.VisualBasic.Left(st, k)
                stn = ""
                For i2 = 1 To htti.Length + 2
                    stn = stn & " "
                Next
                st = st.Remove(0, k) & stn
                g3.DrawString("√", fonttype1, Brushes.Black, xx + mlng + 3, yy)
                g3.DrawString(htti, fonttype1, Brushes.Black, xx + mlng + 3 + 19, yy)
                mlng = mlng + htti.Length * 16 + 24
                moji = moji + htti.Length + 1
                g3.DrawLine(pen1b, xx + mlng - htti.Length * 16, yy + 1, xx + mlng, yy + 1)
            ElseIf Microsoft.VisualBasic.Left(st, 1) = "@" Then
                st = st.Remove(0, 1) & "   "
                k = st.IndexOf("@")
                htti = Microsoft.VisualBasic.Left(st, k)
                stn = ""
                For i2 = 1 To htti.Length + 2
                    stn = stn & " "
                Next
                st = st.Remove(0, k) & stn
                g3.DrawString(htti, fonttype1, Brushes.Black, xx + mlng + 3, yy)
                mlng = mlng + htti.Length * 16
                moji = moji + htti.Length
            ElseIf Microsoft.VisualBasic.Left(st, 1) = "¢" Then
                st = st.Remove(0, 1) & "   "
                k = st.IndexOf("¢")
                htti = Microsoft.VisualBasic.Left(st, k)
                stn = ""
                For i2 = 1 To htti.Length + 2
                    stn = stn & " "
                Next
                st = st.Remove(0, k) & stn
                g3.DrawString(htti, fonttype1, Brushes.Black, xx + mlng + 3, yy)
                mlng = mlng + htti.Length * 16
                moji = moji + htti.Length
                g3.DrawArc(pen1b, xx + mlng - htti.Length * 8 - 8, yy - 2, 24, 10, 185, 170)
            ElseIf Microsoft.VisualBasic.Left(st, 1) = "Æ" Then
                g3.DrawString("+", fonttype1, Brushes.Black, xx + mlng + 3, yy - 2)
                g3.DrawString("-", fonttype1, Brushes.Black, xx + mlng + 3, yy + 8)
                mlng = mlng + 17
                moji = moji + 1
            ElseIf Microsoft.VisualBasic.Left(st, 1) = "^" Then
                g3.DrawString("2", fonttype2, Brushes.Black, xx + mlng + 3, yy)
                mlng = mlng + 12
                moji = moji + 1
            ElseIf Microsoft.VisualBasic.Left(st, 1) = "Ò" Then
                g3.DrawString("2", fonttype2, Brushes.Black, xx + mlng + 3, yy - 12)
                mlng = mlng + 12
                moji = moji + 1
            ElseIf Microsoft.VisualBasic.Left(st, 1) = "Ó" Then
                g3.DrawString("3", fonttype2, Brushes.Black, xx + mlng + 3, yy - 12)
                mlng = mlng + 12
                moji = moji + 1
            ElseIf Microsoft.VisualBasic.Left(st, 1) = "#" Then
                st = st.Remove(0, 1) & "  "
                k = st.IndexOf("/")
                htti = Microsoft.VisualBasic.Left(st, k)
                st = st.Remove(0, k + 1) & "                   　  "
                k = st.IndexOf("#")
                hj = Microsoft.VisualBasic.Left(st, k)
                st = st.Remove(0, k) & "                    　 "
                mlng = mlng + 2
                If htti = "0" Then
                    g3.DrawString("0", fonttype1, Brushes.Black, xx + mlng, yy)
                    mlng = mlng + 15
                    moji = moji + 1
                ElseIf hj = "1" Then
                    g3.DrawString(htti, fonttype1, Brushes.Black, xx + mlng, yy)
                    mlng = mlng + htti.Length * 15
                    moji = moji + htti.ToString.Length
                Else
                    If htti.ToString.Length < hj.ToString.Length Then
                        xs = (hj.ToString.Length - htti.ToString.Length) * 7
                        posx = xx + mlng + 5
                        hasamidlng = 0
                        fontpos = 0
                        posposx = 0
                        addlng = 0
                        plusy = 0
                        For j = 0 To htti.Length - 1
                            If htti.Substring(j, 1) = "√" Then
                                g3.DrawString("√", fonttype1, Brushes.Black, posx + xs, yy - 12)
                                hasamidlng = posx + 15 + 5
                                posx = posx + 15 + 2
                                fontpos = 6
                                plusy = 2
                            ElseIf htti.Substring(j, 1) = "Æ" Then
                                g3.DrawString("+", fonttype1, Brushes.Black, posx + xs, yy - 14)
                                g3.DrawString("-", fonttype1, Brushes.Black, posx + xs, yy - 4)
                                posx = posx + 14
                            ElseIf htti.Substring(j, 1) = "^" Then
                                g3.DrawString("2", fonttype2, Brushes.Black, posx + xs + 4, yy - 12)
                                posx = posx + 10
                            Else
                                If htti.Substring(j, 1) >= "a" And htti.Substring(j, 1) <= "z" Then
                                    g3.DrawString(htti.Substring(j, 1), fonttype3, Brushes.Black, posx + xs, yy - 12 - 5 + 2)
                                Else
                                    g3.DrawString(htti.Substring(j, 1), fonttype1, Brushes.Black, posx + xs, yy - 12)
                                End If
                                posx = posx + 14
                            End If
                            If fontpos = 6 Then
                                If htti.Substring(j, 1) = "+" Or htti.Substring(j, 1) = "-" Then
                                    posposx = posx + 5 - 14
                                End If
                            End If
                        Next
                        ' The overline starts at hasamidlng − 3 + xs. With no later + or −, it
                        ' spans 15 px for each character from the √ to the end of the numerator,
                        ' less 7.
                        If htti.IndexOf("√") >= 0 Then
                            g3.DrawLine(pen1b, hasamidlng - 3 + xs, yy - 11, If(posposx > 0, posposx + xs, hasamidlng - 3 + xs + 15 * (htti.Length - htti.IndexOf("√")) - 7), yy - 11)
                        End If
                        For j = 0 To hj.ToString.Length - 1
                            If hj.Substring(j, 1) >= "a" And hj.Substring(j, 1) <= "z" Then
                                g3.DrawString(hj.Substring(j, 1), fonttype3, Brushes.Black, xx + mlng + 5 + 15 * j, 23 + yy - 12 - 5 + 2)
                            ElseIf hj.Substring(j, 1) = "^" Then
                                g3.DrawString("2", fonttype2, Brushes.Black, xx + mlng + 5 + 15 * j, 23 + yy - 12 + 2)
                            Else
                                g3.DrawString(hj.Substring(j, 1), fonttype1, Brushes.Black, xx + mlng + 5 + 15 * j, 23 + yy - 12)
                            End If
                        Next
                        bunlng = hj.ToString.Length * 13 + 5
                        g3.DrawLine(pen1b, xx + mlng + 5, 25 + yy - 12, xx + mlng + bunlng + 13, 25 + yy - 12)
                        mlng = mlng + bunlng + 7 + 5
                        moji = moji + hj.ToString.Length + 1
                    Else
                        xs = (htti.ToString.Length - hj.ToString.Length) * 7
                        posx = xx + mlng + 5
                        hasamidlng = 0
                        fontpos = 0
                        posposx = 0
                        addlng = 0
                        plusy = 0
                        For j = 0 To htti.Length - 1
                            If htti.Substring(j, 1) = "√" Then
                                g3.DrawString("√", fonttype1, Brushes.Black, posx, yy - 12)
                                hasamidlng = posx + 15 + 5
                                posx = posx + 15 + 2
                                fontpos = 6
                                plusy = 2
                            ElseIf htti.Substring(j, 1) = "Æ" Then
                                g3.DrawString("+", fonttype1, Brushes.Black, posx, yy - 14)
                                g3.DrawString("-", fonttype1, Brushes.Black, posx, yy - 4)
                                posx = posx + 14
                            ElseIf htti.Substring(j, 1) = "^" Then
                                g3.DrawString("2", fonttype2, Brushes.Black, posx + 4, yy - 12)
                                posx = posx + 10
                            Else
                                If htti.Substring(j, 1) >= "a" And htti.Substring(j, 1) <= "z" Then
                                    g3.DrawString(htti.Substring(j, 1), fonttype3, Brushes.Black, posx, yy - 12 - 5 + 2)
                                Else
                                    g3.DrawString(htti.Substring(j, 1), fonttype1, Brushes.Black, posx, yy - 12)
                                End If
                                posx = posx + 14
                            End If
                            If fontpos = 6 Then
                                If htti.Substring(j, 1) = "+" Or htti.Substring(j, 1) = "-" Then
                                    posposx = posx + 5 - 14
                                End If
                            End If
                        Next
                        If fontpos = 6 Then
                            addlng = posx + 5
                            If addlng > posposx And posposx > 0 Then
                                g3.DrawLine(pen1b, hasamidlng, yy - 11, posposx, yy - 11)
                            Else
                                g3.DrawLine(pen1b, hasamidlng, yy - 11, addlng, yy - 11)
                            End If
                        End If
                        For j = 0 To hj.Length - 1
                            If hj.Substring(j, 1) >= "a" And hj.Substring(j, 1) <= "z" Then
                                g3.DrawString(hj.Substring(j, 1), fonttype3, Brushes.Black, xx + mlng + 5 + xs + plusy + 15 * j, 23 + yy - 12 - 5 + 2)
                            ElseIf hj.Substring(j, 1) = "^" Then
                                g3.DrawString("2", fonttype2, Brushes.Black, xx + mlng + 5 + xs + plusy + 15 * j, 23 + yy - 12 + 2)
                            Else
                                g3.DrawString(hj.Substring(j, 1), fonttype1, Brushes.Black, xx + mlng + 5 + xs + plusy + 15 * j, 23 + yy - 12)
                            End If
                        Next
                        bunlng = htti.ToString.Length * 14 + 5 '分数の筆算
                        g3.DrawLine(pen1b, xx + mlng + 5, 25 + yy - 12, xx + mlng + bunlng + 7 + fontpos, 25 + yy - 12)
                        mlng = mlng + bunlng + 7 + 5 + fontpos - 5
                        moji = moji + htti.ToString.Length + 1
                    End If
                End If
            Else
                g3.DrawString(Microsoft.VisualBasic.Left(st, 1), fonttype1, Brushes.Black, xx + mlng, yy)
                If Microsoft.VisualBasic.Left(st, 1).Length = LenB(Microsoft.VisualBasic.Left(st, 1)) Then
                    mlng = mlng + 14
                    moji = moji + 1
                ElseIf Microsoft.VisualBasic.Left(st, 1) = "°" Then
                    mlng = mlng + 12
                    moji = moji + 2
                Else
                    mlng = mlng + 28
                    moji = moji + 2
                End If
            End If
            ' Same wrap rule as gyou2: 2·su units or 27·su pixels, with a following comma or full
            ' stop kept at the end of the line.
            If moji >= su * 2 Or mlng > 27 * su Then
                If Mid(st, 2, 1) = "。" Or Mid(st, 2, 1) = "，" Or Mid(st, 2, 1) = "," Or Mid(st, 2, 1) = "｡" Then
                    g3.DrawString(Mid(st, 2, 1), fonttype1, Brushes.Black, xx + mlng, yy)
                    st = st & " "
                    st = st.Remove(0, 1)
                End If
                nscham = mlng
                moji = 0
                yy = yy + gyoupic
                mlng = 0
            End If
            st = st.Remove(0, 1)
        Next
        g2.Dispose()
        bm2.Dispose()
    End Sub
    ''' <summary>
    ''' Filled from Form21.za, indices 1 to 100, during load.
    ''' </summary>
    Public za(100) As String
    ''' <summary>
    ''' Asks before copying. The clipboard receives canvas, the 610×908 preview, not the full-size
    ''' page. Passing True to SetDataObject keeps the image on the clipboard after the application
    ''' exits.
    ''' </summary>
    Private Sub PictureBox1_MouseClick(sender As Object, e As MouseEventArgs) Handles PictureBox1.MouseClick

        Dim result As DialogResult = MessageBox.Show("クリックボードにコピーしますか？",
                                             "",
                                             MessageBoxButtons.YesNo,
                                             MessageBoxIcon.Information)
        If result = System.Windows.Forms.DialogResult.Yes Then
            With PictureBox1
                If .Image IsNot Nothing Then
                    'クリップボードにコピーする
                    Clipboard.SetDataObject(.Image, True)
                End If
            End With
            MessageBox.Show("クリックボードにコピーしました。")
        End If
    End Sub
    ''' <summary>
    ''' Redraws pic as a grid of x1 vertical and x2 horizontal lines, 70 px apart across and 50 px
    ''' apart down, with its top-left corner at (100, 200). It labels the left end of the bottom
    ''' line as the start and the top-right corner as the end. For example, x1 = 4 and x2 = 3 give
    ''' horizontal lines at y = 200, 250 and 300 from x = 100 to 310, and vertical lines at x = 100,
    ''' 170, 240 and 310.
    ''' </summary>
    Public Sub Zukei1(x1 As Integer, x2 As Integer)

        ' pic is reused for every row and both columns and is stamped opaque onto the page, so it
        ' is cleared first to remove the previous grid.
        pg.FillRectangle(Brushes.White, 0, 0, 600, 600)
        ' If x1 or x2 is 0 or less, the matching loop draws nothing, but the labels are still
        ' placed from the same formulas.
        For i1 = 0 To x2 - 1
            pg.DrawLine(pen2b, 100, 200 + 50 * i1, 100 + 70 * (x1 - 1), 200 + 50 * i1)
        Next
        For i1 = 0 To x1 - 1
            pg.DrawLine(pen2b, 100 + 70 * i1, 200, 100 + 70 * i1, 200 + 50 * (x2 - 1))
        Next
        pg.DrawString("出発", fnt, Brushes.Black, 40, 200 + 50 * (x2 - 1))
        pg.DrawString("終点", fnt, Brushes.Black, 100 + 70 * (x1 - 1), 180)
    End Sub
End Class
