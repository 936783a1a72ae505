' Builds a six-problem worksheet on a large bitmap, shows a scaled copy in PictureBox1, and lets
' the user print the full-size sheet or copy the shown copy to the clipboard. On load, the form
' copies text, answer strings and y-positions from Form45 and picks a bold or regular font set
' from a radio button there. It then places each problem in one of six cells, arranged in two
' columns of three. Strings are drawn by gyou2, which reads marker characters as brackets,
' superscripts, roots and stacked fractions, and wraps lines against a width budget. Zukei1 and
' Zukei2 draw a figure into the shared pic bitmap, which the load handler stamps into the cell
' before any text.
Imports System.Drawing.Drawing2D
Imports System.Drawing.Printing
Imports System.Windows.Forms

Public Class Form47
  Private memoryImage As Bitmap
  ''' <summary>
  ''' Display-sized copy of the sheet, drawn through gc. 610x908 is img scaled by about 0.469 on
  ''' both axes (1300*0.469 ≈ 610, 1935*0.469 ≈ 908), so the aspect ratio is kept.
  ''' </summary>
  Public canvas As New Bitmap(610, 908)
  Public gc As Graphics = Graphics.FromImage(canvas)

  ''' <summary>
  ''' Full-resolution sheet that gyou2, gkakko and the load handler draw on through g; pd_PrintPage
  ''' prints this bitmap, not canvas.
  ''' </summary>
  Dim img As New Bitmap(1300, 1935)
  Dim g As Graphics = Graphics.FromImage(img)

  Dim img2 As New Bitmap(600, 600)
  Dim g2 As Graphics = Graphics.FromImage(img2)

  ''' <summary>
  ''' Target surface for gyou23 and kakko, drawn through g3.
  ''' </summary>
  Dim img3 As New Bitmap(300, 600)
  Dim g3 As Graphics = Graphics.FromImage(img3)

  Dim img4 As New Bitmap(600, 600)
  Dim g4 As Graphics = Graphics.FromImage(img4)

  ''' <summary>
  ''' Scratch surface for Zukei1 and Zukei2. Each of them clears all 600x600 to white before
  ''' drawing, so only the latest figure survives here.
  ''' </summary>
  Dim pic As New Bitmap(600, 600)
  Dim pg As Graphics = Graphics.FromImage(pic)

  ''' <summary>
  ''' Fixed fonts; the load handler copies one bold set or one regular set of them into fonttype1 to
  ''' fonttype3.
  ''' </summary>
  Dim fntcm As New Font("Times New Roman", 23, FontStyle.Regular)
  Dim fnts As New Font("ＭＳ Ｐ明朝", 16, FontStyle.Regular)
  Dim fnt As New Font("ＭＳ 明朝", 20)
  Dim fntn As New Font("ＭＳ 明朝", 20, FontStyle.Italic)
  Dim fnti As New Font("ＭＳ 明朝", 20, FontStyle.Italic)
  Dim fntc As New Font("Times New Roman", 26)
  Dim fntcc As New Font("Times New Roman", 22, FontStyle.Italic)
  Dim fntccb As New Font("Times New Roman", 22, FontStyle.Bold Or FontStyle.Italic)
  Dim fntg As New Font("ＭＳ 明朝", 16, FontStyle.Regular)
  Dim fntgi As New Font("ＭＳ 明朝", 16, FontStyle.Italic)
  Dim fntge As New Font("Times New Roman", 16, FontStyle.Italic)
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
  ''' All arrays are filled from index 1 upward by the load handler. moniti holds y offsets within a
  ''' cell; mondai and monkotas hold strings passed to gyou2, and monkotas also holds the integer
  ''' counts for the figures.
  ''' </summary>
  Public moniti(100) As Integer, monkotas(100), mondai(121) As String, monnum As Integer
  ''' <summary>
  ''' fonttype1 draws ordinary glyphs, fonttype2 draws the small superscript digits, and fonttype3
  ''' draws the italic letters a to z. They stay Nothing until Form47_Load runs, and gyou2 and
  ''' gyou23 read fonttype2.GetHeight on entry.
  ''' </summary>
  Dim fonttype1 As Font, fonttype2 As Font, fonttype3 As Font
  ''' <summary>
  ''' Per-problem layout selector, read by the Select Case in Form47_Load.
  ''' </summary>
  Public za(100) As String

  ''' <summary>
  ''' Counts the bytes the string takes in Shift_JIS. gyou2 compares this with Length to tell
  ''' half-width characters from full-width ones: "A" gives 1 byte for 1 character, while a kana
  ''' gives 2 bytes for 1 character.
  ''' </summary>
  Public Shared Function LenB(ByVal stTarget As String) As Integer

    Return System.Text.Encoding.GetEncoding("Shift_JIS").
            GetByteCount(stTarget)

  End Function
  ''' <summary>
  ''' Returns the last iLength characters, or the whole string when iLength exceeds its length; for
  ''' example, sRight("abcde", 2) gives "de".
  ''' </summary>
  Public Shared Function sRight(ByVal stTarget As String, ByVal iLength As Integer) As String

    If iLength > stTarget.Length Then
      Return stTarget
    End If

    Return stTarget.Substring(stTarget.Length - iLength)

  End Function
  ''' <summary>
  ''' Returns the first iLength characters, or the whole string when iLength exceeds its length; for
  ''' example, sLeft("abcde", 2) gives "ab".
  ''' </summary>
  Public Shared Function sLeft(ByVal stTarget As String, ByVal iLength As Integer) As String

    If iLength > stTarget.Length Then
      Return stTarget
    End If

    Return stTarget.Substring(0, iLength)

  End Function

  ''' <summary>
  ''' Shows the printer dialog and then the page-setup dialog. Printing happens only if both return
  ''' OK; cancelling either one prints nothing.
  ''' </summary>
  Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
    Dim pdoc As New PrintDocument
    AddHandler pdoc.PrintPage, AddressOf pd_PrintPage

    'プリンタの設定をするダイアログボックス
    Dim pdlg As New PrintDialog
    pdlg.Document = pdoc
    'ページ設定ダイアログボックス
    Dim psdlg As New PageSetupDialog
    psdlg.Document = pdoc
    ' PageSettings margins are in hundredths of an inch, so 150 gives 1.5-inch margins. They are
    ' set before the page-setup dialog opens, so it starts with these values.
    psdlg.PageSettings.Margins.Top = 150
    psdlg.PageSettings.Margins.Bottom = 150
    psdlg.PageSettings.Margins.Right = 150
    psdlg.PageSettings.Margins.Left = 150

    If pdlg.ShowDialog() = Windows.Forms.DialogResult.OK Then
      If psdlg.ShowDialog() = Windows.Forms.DialogResult.OK Then
        pdoc.Print()
      End If
    End If
  End Sub

  ''' <summary>
  ''' Prints one page: the whole img is stretched to fill the margin rectangle, so its shape follows
  ''' the page rather than the bitmap.
  ''' </summary>
  Private Sub pd_PrintPage(ByVal sender As System.Object, _
  ByVal e As System.Drawing.Printing.PrintPageEventArgs)

    Dim rectImage As Rectangle = e.MarginBounds

    '描画する
    e.Graphics.DrawImage(img, rectImage)

    '印刷するページが複数あるか
    e.HasMorePages = False

  End Sub

  ''' <summary>
  ''' Renders "{" on a 30x60 white tile, then stretches the tile onto g3 at width 30 and height bai.
  ''' The -10/-13 shift moves the glyph's visible stroke onto (xx, yy). The local img3 hides the
  ''' field of the same name, so the field is only the destination, through g3.
  ''' </summary>
  Sub kakko(xx As Integer, yy As Integer, bai As Integer)
    Dim img3 As New Bitmap(30, 60)
    Dim g33 As Graphics = Graphics.FromImage(img3)
    g33.FillRectangle(Brushes.White, 0, 0, 30, 60)
    g33.DrawString("{", fntc, Brushes.Black, 0, 0)
    g3.DrawImage(img3, xx - 10, yy - 13, 30, bai)

    g33.Dispose()
    img3.Dispose()
  End Sub

  ''' <summary>
  ''' Same tall brace as kakko, but drawn onto the main sheet through g.
  ''' </summary>
  Sub gkakko(xx As Integer, yy As Integer, bai As Integer)
    Dim img33 As New Bitmap(30, 60)
    Dim g33 As Graphics = Graphics.FromImage(img33)
    g33.FillRectangle(Brushes.White, 0, 0, 30, 60)
    g33.DrawString("{", fntc, Brushes.Black, 0, 0)
    g.DrawImage(img33, xx - 10, yy - 13, 30, bai)

    g33.Dispose()
    img33.Dispose()
  End Sub

  ''' <summary>
  ''' Draws st at (xx, yy) on the main sheet, one character per pass. aa is the x advance within the
  ''' current line and br counts cells, where a half-width character is 1 and a full-width one is 2.
  ''' su is the line width in full-width characters. Multi-character constructs (&amp;..&amp;, @..@,
  ''' ¢..¢, #a/b#) cut their body out of st and append spaces, so st still has characters left for
  ''' every remaining pass of the fixed-count loop.
  ''' </summary>
  Sub gyou2(xx As Integer, yy As Integer, st As String, su As Integer)
    Dim img33 As New Bitmap(50, 100)
    Dim g33 As Graphics = Graphics.FromImage(img33)

    Dim br, ue As Integer

    Dim aa, dy As Integer
    Dim wx1, wx2 As String
    Dim bb As Integer

    Dim gai, zib, gew, gewz, gewz1, gewz2, gewz10, gexz As Integer
    Dim gew1, gew2 As String
    Dim zix, kas As Integer
    Dim flag As Boolean = False

    ' Line pitch for wrapped lines; yy is moved down 12 px so the given yy marks the top of the
    ' text rather than its first baseline.
    dy = 40
    yy = 12 + yy
    aa = 0
    br = 0
    Debug.Print(fonttype2.GetHeight)

    ' The loop count is fixed by the string's starting length; st itself is consumed from the
    ' front by the Remove at the end of each pass.
    For i = 1 To st.Length

      ' Þ and Ý switch flag on and off. Inside a fraction's denominator, flag drops plain
      ' characters 4 px lower (yy - 8 instead of yy - 12). Neither marker is drawn or counted.
      If Strings.Left(st, 1) = "Þ" Then
        flag = True
      ElseIf Strings.Left(st, 1) = "Ý" Then
        flag = False

      ElseIf Strings.Left(st, 1) >= "a" And Strings.Left(st, i) < "{" Then
        g.DrawString(Strings.Left(st, 1), fonttype3, Brushes.Black, xx + aa, yy - 6 + 2)
        ' Italic m and w get a 22 px advance; other letters get 15 px.
        If Strings.Left(st, 1) = "m" Or Strings.Left(st, 1) = "w" Then
          aa += 22
        Else
          aa += 15
        End If

        br += 1

      ElseIf Strings.Left(st, 1) = "~" Then
        g.DrawString("3", fonttype2, Brushes.Black, xx + aa + 3, yy)
        aa += 12
        br += 1

      ElseIf Strings.Left(st, 1) = "Í" Then
        g33.FillRectangle(Brushes.White, 0, 0, 50, 100)
        g33.DrawString("(", fonttype1, Brushes.Black, -7, 0)
        g.DrawImage(img33, xx + aa + 5, yy - 12, 50, 200)

        aa += 14 - 3
        br += 1

      ElseIf Strings.Left(st, 1) = "Ì" Then
        g33.FillRectangle(Brushes.White, 0, 0, 50, 100)
        g33.DrawString(")", fonttype1, Brushes.Black, -4, 0)
        g.DrawImage(img33, xx + aa + 3, yy - 12, 50, 200)
        aa += 14 - 5 + 3
        br += 1

      ElseIf Strings.Left(st, 1) = "Ú" Then
        g33.FillRectangle(Brushes.White, 0, 0, 50, 100)
        g33.DrawString("{", fonttype1, Brushes.Black, -7, 0)
        g.DrawImage(img33, xx + aa + 5, yy - 12, 50, 200)

        aa += 14 - 3
        br += 1

      ElseIf Strings.Left(st, 1) = "Ù" Then
        g33.FillRectangle(Brushes.White, 0, 0, 50, 100)
        g33.DrawString("}", fonttype1, Brushes.Black, -4, 0)
        g.DrawImage(img33, xx + aa + 3, yy - 12, 50, 200)
        aa += 14 - 5 + 3
        br += 1

      ElseIf Strings.Left(st, 1) = "&" Then

        st = st.Remove(0, 1) + "   "
        zix = st.IndexOf("&")
        wx1 = Strings.Left(st, zix)
        wx2 = ""
        For kas = 1 To wx1.Length + 2
          wx2 += " "
        Next
        ' st now starts with the closing & and ends with wx1.Length + 2 extra spaces; the Remove
        ' at the end of the pass drops that &.
        st = st.Remove(0, zix) + wx2

        g.DrawString("√", fonttype1, Brushes.Black, xx + aa + 3, yy)
        g.DrawString(wx1, fonttype1, Brushes.Black, xx + aa + 3 + 19, yy)
        aa += wx1.Length * 16 + 24
        br += wx1.Length + 1
        g.DrawLine(pen1b, xx + aa - wx1.Length * 16, yy + 1, xx + aa, yy + 1)

      ElseIf Strings.Left(st, 1) = "@" Then
        st = st.Remove(0, 1) + "   "
        zix = st.IndexOf("@")
        wx1 = Strings.Left(st, zix)
        wx2 = ""
        For kas = 1 To wx1.Length + 2
          wx2 += " "
        Next
        st = st.Remove(0, zix) + wx2
        g.DrawString(wx1, fonttype1, Brushes.Black, xx + aa + 3, yy)
        aa += wx1.Length * 16
        br += wx1.Length

      ElseIf Strings.Left(st, 1) = "¢" Then

        st = st.Remove(0, 1) + "   "
        zix = st.IndexOf("¢")
        wx1 = Strings.Left(st, zix)
        wx2 = ""
        For kas = 1 To wx1.Length + 2
          wx2 += " "
        Next

        st = st.Remove(0, zix) + wx2
        g.DrawString(wx1, fonttype1, Brushes.Black, xx + aa + 3, yy)
        aa += wx1.Length * 16
        br += wx1.Length


        g.DrawArc(pen1b, xx + aa - wx1.Length * 8 - 8, yy - 2, 24, 10, 185, 170)
      ElseIf Strings.Left(st, 1) = "Æ" Then

        g.DrawString("+", fonttype1, Brushes.Black, xx + aa + 3, yy - 2)
        g.DrawString("-", fonttype1, Brushes.Black, xx + aa + 3, yy + 8)
        aa += 17

        br += 1

      ElseIf Strings.Left(st, 1) = "^" Then

        g.DrawString("2", fonttype2, Brushes.Black, xx + aa + 3, yy)
        aa += 12
        br += 1

      ElseIf Strings.Left(st, 1) = "Ò" Then

        g.DrawString("2", fonttype2, Brushes.Black, xx + aa + 3, yy - 12)
        aa += 12
        br += 1

      ElseIf Strings.Left(st, 1) = "Ó" Then

        g.DrawString("3", fonttype2, Brushes.Black, xx + aa + 3, yy - 12)
        aa += 12
        br += 1

      ElseIf Strings.Left(st, 1) = "#" Then


        st = st.Remove(0, 1) + "  "
        zix = st.IndexOf("/")
        gew1 = Strings.Left(st, zix)

        st = st.Remove(0, zix + 1) + "                   　  "
        zix = st.IndexOf("#")
        gew2 = Strings.Left(st, zix)
        st = st.Remove(0, zix) + "                    　 "

        aa += 2
        If gew1 = "0" Then
          g.DrawString("0", fonttype1, Brushes.Black, xx + aa, yy)
          aa += 15
          br += 1

        ElseIf gew2 = "1" Then

          g.DrawString(gew1, fonttype1, Brushes.Black, xx + aa, yy)
          aa += gew1.Length * 15
          br += gew1.ToString.Length

        Else

          ' Denominator longer: the numerator is shifted right by gewz, which is 7 px (half a 14
          ' px character) per character of length difference. For "1/12", gewz = 7.
          If gew1.ToString.Length < gew2.ToString.Length Then
            gewz = (gew2.ToString.Length - gew1.ToString.Length) * 7
            gewz1 = xx + aa + 5

            zib = 0
            ue = 0
            gexz = 0
            zix = 0
            kas = 0
            For s1 = 0 To gew1.Length - 1

              ' A √ in the numerator records where the overline starts (gewz10) and sets zib and
              ' zix, which widen the bar and shift the denominator. gai counts the characters from
              ' the √ to the end and is used to estimate the overline length when no sign follows.
              If gew1.Substring(s1, 1) = "√" Then
                g.DrawString("√", fonttype1, Brushes.Black, gewz1 + gewz, yy - 12)
                ue = gewz1 + 15 + 5
                gewz1 = gewz1 + 15 + 2

                zib = 6
                zix = 2
                gewz10 = gewz1
                gai = gew1.Length - gew1.IndexOf("√")

              ElseIf gew1.Substring(s1, 1) = "Æ" Then
                g.DrawString("+", fonttype1, Brushes.Black, gewz1 + gewz, yy - 14)
                g.DrawString("-", fonttype1, Brushes.Black, gewz1 + gewz, yy - 4)
                gewz1 += 14

              ElseIf gew1.Substring(s1, 1) = "^" Then
                g.DrawString("2", fonttype2, Brushes.Black, gewz1 + gewz + 4, yy - 12)
                gewz1 = gewz1 + 10

              ElseIf gew1.Substring(s1, 1) >= "a" And gew1.Substring(s1, 1) <= "z" Then
                g.DrawString(gew1.Substring(s1, 1), fonttype3, Brushes.Black, gewz1 + gewz, yy - 12 - 5 + 2)
                gewz1 = gewz1 + 14

              Else
                g.DrawString(gew1.Substring(s1, 1), fonttype1, Brushes.Black, gewz1 + gewz, yy - 12)
                gewz1 = gewz1 + 14
              End If

              ' After a root, each + or - sets kas to just past that sign. Because every sign
              ' overwrites kas, the overline stops at the last sign in the numerator.
              If zib = 6 Then
                If gew1.Substring(s1, 1) = "+" Or gew1.Substring(s1, 1) = "-" Then
                  kas = gewz1 + 5 - 14
                End If
              End If

            Next


            If gew1.IndexOf("√") >= 0 Then
              g.DrawLine(pen1b, gewz10 + gewz, yy - 11, If(kas > 0, kas + gewz, gewz10 + gewz + 15 * gai - 7), yy - 11)
            End If


            ' Denominator characters sit at a fixed 15 px pitch. ß and á draw a √ with a 10 px or
            ' 25 px overline and set flag, which stays on until a Ý marker, so later plain
            ' characters are drawn 4 px lower.
            For gewz2 = 0 To gew2.Length - 1


              If gew2.Substring(gewz2, 1) >= "a" And gew2.Substring(gewz2, 1) <= "z" Then
                g.DrawString(gew2.Substring(gewz2, 1), fonttype3, Brushes.Black, xx + aa + 5 + 15 * (gewz2), 23 + yy - 12 - 5 + 2)

              ElseIf gew2.Substring(gewz2, 1) = "^" Then
                g.DrawString("2", fonttype2, Brushes.Black, xx + aa + 5 + 15 * (gewz2), 23 + yy - 12 + 2)

              ElseIf gew2.Substring(gewz2, 1) = "ß" Then
                g.DrawString("√", fonttype1, Brushes.Black, xx + aa + 5 + 15 * (gewz2), 23 + yy - 8)
                flag = True
                g.DrawLine(pen1b, xx + aa + 15 + 15 * (gewz2 + 1), 25 + yy - 9, xx + aa + 15 + 15 * (gewz2 + 1) + 10, 25 + yy - 9)

              ElseIf gew2.Substring(gewz2, 1) = "á" Then
                g.DrawString("√", fonttype1, Brushes.Black, xx + aa + 5 + 15 * (gewz2), 23 + yy - 8)
                flag = True
                g.DrawLine(pen1b, xx + aa + 15 + 15 * (gewz2 + 1), 25 + yy - 9, xx + aa + 15 + 15 * (gewz2 + 1) + 25, 25 + yy - 9)

              Else

                If flag = False Then
                  g.DrawString(gew2.Substring(gewz2, 1), fonttype1, Brushes.Black, xx + aa + 5 + 15 * (gewz2), 23 + yy - 12)

                Else
                  g.DrawString(gew2.Substring(gewz2, 1), fonttype1, Brushes.Black, xx + aa + 5 + 15 * (gewz2), 23 + yy - 8)

                End If

              End If

            Next

            ' The bar length comes from the denominator: 13 px per character plus 5. For "12", gew
            ' = 31, so the bar runs from xx+aa+5 to xx+aa+44 and aa grows by 43.
            gew = (gew2.ToString.Length * 13) + 5
            g.DrawLine(pen1b, xx + aa + 5, 25 + yy - 12, xx + aa + gew + 13, 25 + yy - 12)

            aa += gew + 7 + 5
            br += gew2.ToString.Length + 1

          Else
            gewz = (gew1.ToString.Length - gew2.ToString.Length) * 7
            gewz1 = xx + aa + 5

            zib = 0
            ue = 0
            gexz = 0
            zix = 0
            kas = 0
            For s1 = 0 To gew1.Length - 1

              If gew1.Substring(s1, 1) = "√" Then
                g.DrawString("√", fonttype1, Brushes.Black, gewz1, yy - 12)
                ue = gewz1 + 15 + 5
                gewz1 = gewz1 + 15 + 2

                zib = 6
                zix = 2
              ElseIf gew1.Substring(s1, 1) = "Æ" Then
                g.DrawString("+", fonttype1, Brushes.Black, gewz1, yy - 14)
                g.DrawString("-", fonttype1, Brushes.Black, gewz1, yy - 4)
                gewz1 = gewz1 + 14

              ElseIf gew1.Substring(s1, 1) = "^" Then
                g.DrawString("2", fonttype2, Brushes.Black, gewz1 + 4, yy - 12)
                gewz1 = gewz1 + 10

              ElseIf gew1.Substring(s1, 1) >= "a" And gew1.Substring(s1, 1) <= "z" Then
                g.DrawString(gew1.Substring(s1, 1), fonttype3, Brushes.Black, gewz1, yy - 12 - 5 + 2)
                gewz1 = gewz1 + 14

              Else
                g.DrawString(gew1.Substring(s1, 1), fonttype1, Brushes.Black, gewz1, yy - 12)
                gewz1 = gewz1 + 14
              End If

              If zib = 6 Then
                If gew1.Substring(s1, 1) = "+" Or gew1.Substring(s1, 1) = "-" Then
                  kas = gewz1 + 5 - 14
                End If
              End If

            Next

            ' Numerator overline: it ends at the last sign (kas) when one lies before the text
            ' end, and otherwise 5 px past the last numerator character.
            If zib = 6 Then
              gexz = gewz1 + 5
              If gexz > kas And kas > 0 Then
                g.DrawLine(pen1b, ue, yy - 11, kas, yy - 11)

              Else
                g.DrawLine(pen1b, ue, yy - 11, gexz, yy - 11)
              End If
            End If

            For gewz2 = 0 To gew2.Length - 1


              If gew2.Substring(gewz2, 1) >= "a" And gew2.Substring(gewz2, 1) <= "z" Then
                g.DrawString(gew2.Substring(gewz2, 1), fonttype3, Brushes.Black, xx + aa + 5 + gewz + zix + 15 * (gewz2), 23 + yy - 12 - 5 + 2)

              ElseIf gew2.Substring(gewz2, 1) = "^" Then
                g.DrawString("2", fonttype2, Brushes.Black, xx + aa + 5 + gewz + zix + 15 * (gewz2), 23 + yy - 12 + 2)

              ElseIf gew2.Substring(gewz2, 1) = "ß" Then
                g.DrawString("√", fonttype1, Brushes.Black, xx + aa + 5 + gewz + zix + 15 * (gewz2), 23 + yy - 8)
                flag = True
                g.DrawLine(pen1b, xx + aa + 15 + gewz + zix + 15 * (gewz2 + 1), 25 + yy - 9, xx + aa + 15 + gewz + zix + 15 * (gewz2 + 1) + 10, 25 + yy - 9)

              ElseIf gew2.Substring(gewz2, 1) = "á" Then
                g.DrawString("√", fonttype1, Brushes.Black, xx + aa + 5 + gewz + zix + 15 * (gewz2), 23 + yy - 8)
                flag = True
                g.DrawLine(pen1b, xx + aa + 15 + gewz + zix + 15 * (gewz2 + 1), 25 + yy - 9, xx + aa + 15 + gewz + zix + 15 * (gewz2 + 1) + 25, 25 + yy - 9)

              Else

                If flag = False Then
                  g.DrawString(gew2.Substring(gewz2, 1), fonttype1, Brushes.Black, xx + aa + 5 + gewz + zix + 15 * (gewz2), 23 + yy - 12)
                Else
                  g.DrawString(gew2.Substring(gewz2, 1), fonttype1, Brushes.Black, xx + aa + 5 + gewz + zix + 15 * (gewz2), 23 + yy - 8)

                End If

              End If

            Next

            ' The bar length comes from the numerator: 14 px per character plus 5, plus 6 when it
            ' holds a root. For "√3/2", gew = 33, the bar reaches xx+aa+46, and aa grows by 46.
            gew = (gew1.ToString.Length * 14) + 5
            g.DrawLine(pen1b, xx + aa + 5, 25 + yy - 12, xx + aa + gew + 7 + zib, 25 + yy - 12)

            aa += gew + 7 + 5 + zib - 5
            br += gew1.ToString.Length + 1
          End If
        End If


      Else
        g.DrawString(Strings.Left(st, 1), fonttype1, Brushes.Black, xx + aa, yy)
        If Strings.Left(st, 1).Length = LenB(Strings.Left(st, 1)) Then
          aa += 14
          br += 1
        Else
          If Strings.Left(st, 1) = "°" Then
            aa += 12
          Else
            aa += 28
          End If

          br += 2
        End If

      End If

      ' Wraps when the cell count or the pixel advance passes the line limit. With su = 18, that
      ' happens at 36 cells or past 486 px. Punctuation that would start the next line is drawn at
      ' the end of this line instead and dropped from st. A space is appended so st keeps enough
      ' characters for the remaining passes.
      If br >= su * 2 Or aa > 27 * su Then
        If Mid(st, 2, 1) = "。" Or Mid(st, 2, 1) = "，" Or Mid(st, 2, 1) = "," Or Mid(st, 2, 1) = "｡" Then

          g.DrawString(Mid(st, 2, 1), fonttype1, Brushes.Black, xx + aa, yy)
          st += " "
          st = st.Remove(0, 1)

        End If

        bb = aa
        br = 0
        yy = yy + dy
        aa = 0

      End If

      ' Consumes the character handled in this pass.
      st = st.Remove(0, 1)


    Next

    g33.Dispose()
    img33.Dispose()

  End Sub


  ''' <summary>
  ''' Same layout engine as gyou2, but it draws onto img3 through g3. It does not treat Þ, Ý, ß or á
  ''' specially, and in denominators only letters and ^ get special glyphs. Its callers must pass su
  ''' and coordinates sized for the 300x600 surface.
  ''' </summary>
  Sub gyou23(xx As Integer, yy As Integer, st As String, su As Integer)
    Dim img33 As New Bitmap(50, 100)
    Dim g33 As Graphics = Graphics.FromImage(img33)

    Dim br, ue As Integer

    Dim aa, dy As Integer
    Dim wx1, wx2 As String
    Dim bb As Integer

    Dim zib, gew, gewz, gewz1, gewz2, gexz As Integer
    Dim gew1, gew2 As String
    Dim zix, kas As Integer

    dy = 40
    yy = 12 + yy
    aa = 0
    br = 0
    Debug.Print(fonttype2.GetHeight)

    For i = 1 To st.Length

      If Strings.Left(st, 1) >= "a" And Strings.Left(st, 1) <= "z" Then
        g3.DrawString(Strings.Left(st, 1), fonttype3, Brushes.Black, xx + aa, yy - 6 + 2)
        If Strings.Left(st, 1) = "m" Or Strings.Left(st, 1) = "w" Then
          aa += 22
        Else
          aa += 15
        End If

        br += 1
      ElseIf Strings.Left(st, 1) = "~" Then
        g3.DrawString("3", fonttype2, Brushes.Black, xx + aa + 3, yy)
        aa += 12
        br += 1

      ElseIf Strings.Left(st, 1) = "Í" Then
        g33.FillRectangle(Brushes.White, 0, 0, 50, 100)
        g33.DrawString("(", fonttype1, Brushes.Black, -7, 0)
        g3.DrawImage(img33, xx + aa + 5, yy - 12, 50, 200)

        aa += 14 - 3
        br += 1

      ElseIf Strings.Left(st, 1) = "Ì" Then
        g33.FillRectangle(Brushes.White, 0, 0, 50, 100)
        g33.DrawString(")", fonttype1, Brushes.Black, -4, 0)
        g3.DrawImage(img33, xx + aa + 3, yy - 12, 50, 200)
        aa += 14 - 5 + 3
        br += 1

      ElseIf Strings.Left(st, 1) = "Ú" Then
        g33.FillRectangle(Brushes.White, 0, 0, 50, 100)
        g33.DrawString("{", fonttype1, Brushes.Black, -7, 0)
        g3.DrawImage(img33, xx + aa + 5, yy - 12, 50, 200)

        aa += 14 - 3
        br += 1

      ElseIf Strings.Left(st, 1) = "Ù" Then
        g33.FillRectangle(Brushes.White, 0, 0, 50, 100)
        g33.DrawString("}", fonttype1, Brushes.Black, -4, 0)
        g3.DrawImage(img33, xx + aa + 3, yy - 12, 50, 200)
        aa += 14 - 5 + 3
        br += 1

      ElseIf Strings.Left(st, 1) = "&" Then

        st = st.Remove(0, 1) + "   "
        zix = st.IndexOf("&")
        wx1 = Strings.Left(st, zix)
        wx2 = ""
        For kas = 1 To wx1.Length + 2
          wx2 += " "
        Next
        st = st.Remove(0, zix) + wx2

        g3.DrawString("√", fonttype1, Brushes.Black, xx + aa + 3, yy)
        g3.DrawString(wx1, fonttype1, Brushes.Black, xx + aa + 3 + 19, yy)
        aa += wx1.Length * 16 + 24
        br += wx1.Length + 1
        g3.DrawLine(pen1b, xx + aa - wx1.Length * 16, yy + 1, xx + aa, yy + 1)

      ElseIf Strings.Left(st, 1) = "@" Then
        st = st.Remove(0, 1) + "   "
        zix = st.IndexOf("@")
        wx1 = Strings.Left(st, zix)
        wx2 = ""
        For kas = 1 To wx1.Length + 2
          wx2 += " "
        Next
        st = st.Remove(0, zix) + wx2
        g3.DrawString(wx1, fonttype1, Brushes.Black, xx + aa + 3, yy)
        aa += wx1.Length * 16
        br += wx1.Length

      ElseIf Strings.Left(st, 1) = "¢" Then

        st = st.Remove(0, 1) + "   "
        zix = st.IndexOf("¢")
        wx1 = Strings.Left(st, zix)
        wx2 = ""
        For kas = 1 To wx1.Length + 2
          wx2 += " "
        Next

        st = st.Remove(0, zix) + wx2
        g3.DrawString(wx1, fonttype1, Brushes.Black, xx + aa + 3, yy)
        aa += wx1.Length * 16
        br += wx1.Length


        g3.DrawArc(pen1b, xx + aa - wx1.Length * 8 - 8, yy - 2, 24, 10, 185, 170)
      ElseIf Strings.Left(st, 1) = "Æ" Then

        g3.DrawString("+", fonttype1, Brushes.Black, xx + aa + 3, yy - 2)
        g3.DrawString("-", fonttype1, Brushes.Black, xx + aa + 3, yy + 8)
        aa += 17

        br += 1

      ElseIf Strings.Left(st, 1) = "^" Then

        g3.DrawString("2", fonttype2, Brushes.Black, xx + aa + 3, yy)
        aa += 12
        br += 1

      ElseIf Strings.Left(st, 1) = "Ò" Then

        g3.DrawString("2", fonttype2, Brushes.Black, xx + aa + 3, yy - 12)
        aa += 12
        br += 1

      ElseIf Strings.Left(st, 1) = "Ó" Then

        g3.DrawString("3", fonttype2, Brushes.Black, xx + aa + 3, yy - 12)
        aa += 12
        br += 1

      ElseIf Strings.Left(st, 1) = "#" Then


        st = st.Remove(0, 1) + "  "
        zix = st.IndexOf("/")
        gew1 = Strings.Left(st, zix)

        st = st.Remove(0, zix + 1) + "                   　  "
        zix = st.IndexOf("#")
        gew2 = Strings.Left(st, zix)
        st = st.Remove(0, zix) + "                    　 "

        aa += 2
        If gew1 = "0" Then
          g3.DrawString("0", fonttype1, Brushes.Black, xx + aa, yy)
          aa += 15
          br += 1

        ElseIf gew2 = "1" Then

          g3.DrawString(gew1, fonttype1, Brushes.Black, xx + aa, yy)
          aa += gew1.Length * 15
          br += gew1.ToString.Length

        Else

          If gew1.ToString.Length < gew2.ToString.Length Then
            gewz = (gew2.ToString.Length - gew1.ToString.Length) * 7
            gewz1 = xx + aa + 5

            zib = 0
            ue = 0
            gexz = 0
            zix = 0
            kas = 0
            For s1 = 0 To gew1.Length - 1

              If gew1.Substring(s1, 1) = "√" Then
                g3.DrawString("√", fonttype1, Brushes.Black, gewz1 + gewz, yy - 12)
                ue = gewz1 + 15 + 5
                gewz1 = gewz1 + 15 + 2

                zib = 6
                zix = 2
              ElseIf gew1.Substring(s1, 1) = "Æ" Then
                g3.DrawString("+", fonttype1, Brushes.Black, gewz1 + gewz, yy - 14)
                g3.DrawString("-", fonttype1, Brushes.Black, gewz1 + gewz, yy - 4)
                gewz1 += 14

              ElseIf gew1.Substring(s1, 1) = "^" Then
                g3.DrawString("2", fonttype2, Brushes.Black, gewz1 + gewz + 4, yy - 12)
                gewz1 = gewz1 + 10

              ElseIf gew1.Substring(s1, 1) >= "a" And gew1.Substring(s1, 1) <= "z" Then
                g3.DrawString(gew1.Substring(s1, 1), fonttype3, Brushes.Black, gewz1 + gewz, yy - 12 - 5 + 2)
                gewz1 = gewz1 + 14

              Else
                g3.DrawString(gew1.Substring(s1, 1), fonttype1, Brushes.Black, gewz1 + gewz, yy - 12)
                gewz1 = gewz1 + 14
              End If

              If zib = 6 Then
                If gew1.Substring(s1, 1) = "+" Or gew1.Substring(s1, 1) = "-" Then
                  kas = gewz1 + 5 - 14
                End If
              End If

            Next
            ' Here the numerator overline starts from ue shifted by gewz, rather than from the
            ' glyph position stored in gyou2.
            If gew1.IndexOf("√") >= 0 Then
            g3.DrawLine(pen1b, ue - 3 + gewz, yy - 11, If(kas > 0, kas + gewz, ue - 3 + gewz + 15 * (gew1.Length - gew1.IndexOf("√")) - 7), yy - 11)
            End If


            For gewz2 = 0 To gew2.Length - 1


              If gew2.Substring(gewz2, 1) >= "a" And gew2.Substring(gewz2, 1) <= "z" Then
                g3.DrawString(gew2.Substring(gewz2, 1), fonttype3, Brushes.Black, xx + aa + 5 + 15 * (gewz2), 23 + yy - 12 - 5 + 2)

              ElseIf gew2.Substring(gewz2, 1) = "^" Then
                g3.DrawString("2", fonttype2, Brushes.Black, xx + aa + 5 + 15 * (gewz2), 23 + yy - 12 + 2)


              Else
                g3.DrawString(gew2.Substring(gewz2, 1), fonttype1, Brushes.Black, xx + aa + 5 + 15 * (gewz2), 23 + yy - 12)

              End If

            Next

            gew = (gew2.ToString.Length * 13) + 5
            g3.DrawLine(pen1b, xx + aa + 5, 25 + yy - 12, xx + aa + gew + 13, 25 + yy - 12)

            aa += gew + 7 + 5
            br += gew2.ToString.Length + 1

          Else
            gewz = (gew1.ToString.Length - gew2.ToString.Length) * 7
            gewz1 = xx + aa + 5

            zib = 0
            ue = 0
            gexz = 0
            zix = 0
            kas = 0
            For s1 = 0 To gew1.Length - 1

              If gew1.Substring(s1, 1) = "√" Then
                g3.DrawString("√", fonttype1, Brushes.Black, gewz1, yy - 12)
                ue = gewz1 + 15 + 5
                gewz1 = gewz1 + 15 + 2

                zib = 6
                zix = 2
              ElseIf gew1.Substring(s1, 1) = "Æ" Then
                g3.DrawString("+", fonttype1, Brushes.Black, gewz1, yy - 14)
                g3.DrawString("-", fonttype1, Brushes.Black, gewz1, yy - 4)
                gewz1 = gewz1 + 14

              ElseIf gew1.Substring(s1, 1) = "^" Then
                g3.DrawString("2", fonttype2, Brushes.Black, gewz1 + 4, yy - 12)
                gewz1 = gewz1 + 10

              ElseIf gew1.Substring(s1, 1) >= "a" And gew1.Substring(s1, 1) <= "z" Then
                g3.DrawString(gew1.Substring(s1, 1), fonttype3, Brushes.Black, gewz1, yy - 12 - 5 + 2)
                gewz1 = gewz1 + 14

              Else
                g3.DrawString(gew1.Substring(s1, 1), fonttype1, Brushes.Black, gewz1, yy - 12)
                gewz1 = gewz1 + 14
              End If

              If zib = 6 Then
                If gew1.Substring(s1, 1) = "+" Or gew1.Substring(s1, 1) = "-" Then
                  kas = gewz1 + 5 - 14
                End If
              End If

            Next

            If zib = 6 Then
              gexz = gewz1 + 5
              If gexz > kas And kas > 0 Then
                g3.DrawLine(pen1b, ue, yy - 11, kas, yy - 11)

              Else
                g3.DrawLine(pen1b, ue, yy - 11, gexz, yy - 11)
              End If
            End If

            For gewz2 = 0 To gew2.Length - 1


              If gew2.Substring(gewz2, 1) >= "a" And gew2.Substring(gewz2, 1) <= "z" Then
                g3.DrawString(gew2.Substring(gewz2, 1), fonttype3, Brushes.Black, xx + aa + 5 + gewz + zix + 15 * (gewz2), 23 + yy - 12 - 5 + 2)

              ElseIf gew2.Substring(gewz2, 1) = "^" Then
                g3.DrawString("2", fonttype2, Brushes.Black, xx + aa + 5 + gewz + zix + 15 * (gewz2), 23 + yy - 12 + 2)


              Else
                g3.DrawString(gew2.Substring(gewz2, 1), fonttype1, Brushes.Black, xx + aa + 5 + gewz + zix + 15 * (gewz2), 23 + yy - 12)

              End If

            Next

            gew = (gew1.ToString.Length * 14) + 5
            g3.DrawLine(pen1b, xx + aa + 5, 25 + yy - 12, xx + aa + gew + 7 + zib, 25 + yy - 12)

            aa += gew + 7 + 5 + zib - 5
            br += gew1.ToString.Length + 1
          End If
        End If


      Else
        g3.DrawString(Strings.Left(st, 1), fonttype1, Brushes.Black, xx + aa, yy)
        If Strings.Left(st, 1).Length = LenB(Strings.Left(st, 1)) Then
          aa += 14
          br += 1
        Else
          If Strings.Left(st, 1) = "°" Then
            aa += 12
          Else
            aa += 28
          End If

          br += 2
        End If

      End If

      If br >= su * 2 Or aa > 27 * su Then
        If Mid(st, 2, 1) = "。" Or Mid(st, 2, 1) = "，" Or Mid(st, 2, 1) = "," Or Mid(st, 2, 1) = "｡" Then

          g3.DrawString(Mid(st, 2, 1), fonttype1, Brushes.Black, xx + aa, yy)
          st += " "
          st = st.Remove(0, 1)

        End If

        bb = aa
        br = 0
        yy = yy + dy
        aa = 0

      End If

      st = st.Remove(0, 1)


    Next

    g33.Dispose()
    img33.Dispose()

  End Sub

  ''' <summary>
  ''' After a Yes answer, copies the displayed image (the 610x908 canvas, not the full-size sheet)
  ''' to the clipboard. The True argument keeps the data available after the program exits.
  ''' </summary>
  Private Sub PictureBox1_MouseClick(sender As Object, e As Windows.Forms.MouseEventArgs) Handles PictureBox1.MouseClick
    Dim msgrt As DialogResult

    msgrt = MessageBox.Show("クリックボードにコピーしますか？", "", _
               MessageBoxButtons.YesNo, MessageBoxIcon.Information)

    If msgrt = System.Windows.Forms.DialogResult.Yes Then
      With PictureBox1
        If .Image IsNot Nothing Then
          Clipboard.SetDataObject(.Image, True)
        End If
      End With
      MessageBox.Show("クリックボードにコピーしました。")

    End If
  End Sub
  Sub Zukei1(x1 As Integer, x2 As Integer)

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
  ''' Draws x1 steps going down and to the left from (500, 200), each one 20 px lower and 40 px
  ''' further left, followed by a short end segment and a label. For x1 = 3, the risers are at x
  ''' 500, 460 and 420, and the end segment runs from x 370 to 380 at y 260.
  ''' </summary>
  Sub Zukei2(x1 As Integer)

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
  ''' The font set must be chosen before any gyou2 call, because gyou2 reads fonttype1 to fonttype3.
  ''' Only indices 1 to 100 are copied, so mondai entries above 100 stay Nothing.
  ''' </summary>
  Private Sub Form47_Load(sender As Object, e As EventArgs) Handles MyBase.Load
    Dim i, a, b As Integer

    If Form45.RadioButton1.Checked Then
      fonttype1 = fntb
      fonttype2 = fnttb
      fonttype3 = fntccb
    Else
      fonttype1 = fnt
      fonttype2 = fntt
      fonttype3 = fntcc
    End If

    For i = 1 To 100
      moniti(i) = Form45.moniti(i)
      monkotas(i) = Form45.monkotas(i)
      za(i) = Form45.za(i)
    Next

    For i = 1 To 100
      mondai(i) = Form45.mondai(i)
    Next

    ' The whole sheet is cleared first, so cells whose za value matches no Case stay blank.
    g.FillRectangle(Brushes.White, 0, 0, img.Width, img.Height)
    ' Cells 1 to 3 fill the left column from top to bottom (y 0, 645, 1290), and cells 4 to 6 fill
    ' the right column at x 653.
    For i = 1 To 6

      Select Case i
        Case 1
          a = 0
          b = 0
        Case 2
          a = 0
          b = 645
        Case 3
          a = 0
          b = 1290
        Case 4
          a = 653
          b = 0
        Case 5
          a = 653
          b = 645
        Case 6
          a = 653
          b = 1290
      End Select

      ' Case 1 to 2 draws a numbered heading, then three sub-items (1) to (3). Their text comes
      ' from mondai(10+i..30+i) at moniti(10+i..30+i), and their answers come from
      ' monkotas(10+i..30+i) at moniti(40+i..60+i). Case 3 draws one question and one answer line.
      Select Case za(i)
        Case 1 To 2
          ' StrConv with vbWide turns the problem number into a full-width digit before the period
          ' is added.
          g.DrawString(StrConv(i.ToString, vbWide) + ".", fnt, Brushes.Black, 0 + a, moniti(i) + 13 + b)
          g.DrawString("(1)", fnt, Brushes.Black, 20 + a, moniti(10 + i) + 13 + b)
          g.DrawString("(2)", fnt, Brushes.Black, 20 + a, moniti(20 + i) + 13 + b)
          g.DrawString("(3)", fnt, Brushes.Black, 20 + a, moniti(30 + i) + 13 + b)

          gyou2(20 + a, moniti(i) + b, mondai(i), 20)
          gyou2(50 + a, moniti(10 + i) + b, mondai(10 + i), 18)
          gyou2(50 + a, moniti(40 + i) + b, monkotas(10 + i), 18)

          gyou2(50 + a, moniti(20 + i) + b, mondai(20 + i), 18)
          gyou2(50 + a, moniti(50 + i) + b, monkotas(20 + i), 18)


          gyou2(50 + a, moniti(30 + i) + b, mondai(30 + i), 18)
          gyou2(50 + a, moniti(60 + i) + b, monkotas(30 + i), 18)

        Case 3
          g.DrawString(StrConv(i.ToString, vbWide) + ".", fnt, Brushes.Black, 0 + a, moniti(i) + 13 + b)

          gyou2(20 + a, moniti(i) + b, mondai(i), 20)
          gyou2(50 + a, moniti(40 + i) + b, monkotas(i), 18)

        ' The figure is stamped at the cell origin before the text. Because pic is an opaque
        ' 600x600 white block, text drawn earlier in that area would be covered. monkotas(i+10)
        ' and monkotas(i+20) must hold integer text, or Integer.Parse throws.
        Case 4

          Zukei1(Integer.Parse(monkotas(i + 10)), Integer.Parse(monkotas(i + 20)))
          g.DrawImage(pic, a, b)

          g.DrawString(StrConv(i.ToString, vbWide) + ".", fnt, Brushes.Black, 0 + a, moniti(i) + 13 + b)

          gyou2(20 + a, moniti(i) + b, mondai(i), 20)
          gyou2(50 + a, moniti(40 + i) + b, monkotas(i), 18)

        Case 5
          Zukei2(Integer.Parse(monkotas(i + 10)))
          g.DrawImage(pic, a, b)
          g.DrawString(StrConv(i.ToString, vbWide) + ".", fnt, Brushes.Black, 0 + a, moniti(i) + 13 + b)

          gyou2(20 + a, moniti(i) + b, mondai(i), 20)
          gyou2(50 + a, moniti(40 + i) + b, monkotas(i), 18)

      End Select

    Next

    ' Vertical rule in the 3 px gap between the left cells and the right column, which starts at x
    ' 653.
    g.DrawLine(pen1b, 650, 50, 650, 1910)

    ' Shrinks the finished sheet into canvas for display. Printing still uses the full-size img.
    gc.DrawImage(img, 0, 0, 610, 908)
    PictureBox1.Image = canvas
  End Sub
End Class
