''' <summary>
''' Generates probability exercises of six kinds, keeps a set of six variants of the chosen kind,
''' and renders them as bitmaps. A type button calls mon, which runs kakuritu for that type
''' repeatedly, drawing again when a text repeats, and files each variant's heading, parts and
''' answers into mondai and monkotas. The last generator output stays in monst, mkota and itist and
''' is previewed on img through gyou2, with Zukei2's staircase under layout "5". Button7 draws that
''' variant's answers on img3 through gyou23, and Button8 rebuilds the set before reopening Form32
''' and Form33. syoki and Button10 share b10 to fold the value list in and out.
''' </summary>
Public Class Form31
    ''' <summary>
    ''' Question canvas, 1300 by 600. mon clears it, draws the preview on it through gyou2 and
    ''' assigns it to PictureBox1, and every drawing call in gyou2 lands here through g.
    ''' </summary>
    Dim img As New Bitmap(1300, 600)
    Dim g As Graphics = Graphics.FromImage(img)
    ''' <summary>
    ''' Answer canvas for PictureBox3. gyou23 writes it through g3, and mon and Button7 clear it.
    ''' </summary>
    Dim img3 As New Bitmap(300, 600)
    Dim g3 As Graphics = Graphics.FromImage(img3)

    ''' <summary>
    ''' Figure buffer that Zukei2 fills. mon copies it onto img at the origin before it draws the
    ''' text of a stairs problem.
    ''' </summary>
    Dim pic As New Bitmap(600, 600)
    Dim pg As Graphics = Graphics.FromImage(pic)

    ''' <summary>
    ''' fnt carries ordinary characters, fractions and brackets, fntcc the letters a to z, and fntt
    ''' the small exponent digits 2, 3 and 4.
    ''' </summary>
    Dim fnt As New Font("ＭＳ 明朝", 20)
    Dim fntcc As New Font("Times New Roman", 22, FontStyle.Italic)
    Dim fntt As New Font("ＭＳ Ｐゴシック", 12)

    ''' <summary>
    ''' pen1b draws fraction bars, root overlines and arcs in the text, and pen2b the staircase
    ''' lines.
    ''' </summary>
    Dim pen1b As New Pen(Color.Black, 1)
    Dim pen2b As New Pen(Color.Black, 2)

    ''' <summary>
    ''' One generator shared by every kakuritu3x routine, so the repeated calls inside mon give
    ''' different draws.
    ''' </summary>
    Dim rnd As New Random

    ''' <summary>
    ''' Holds a set of six variants. mondai(v) and monkotas(v) hold the heading and single answer of
    ''' variant v (1 to 6), and mondai(10j+v) and monkotas(10j+v) hold part j and its answer. For
    ''' example, part 2 of variant 4 sits at index 24. moniti(1) to moniti(7) copy itist.
    ''' </summary>
    Public moniti(100) As Integer
    Public monkotas(100) As String
    Public mondai(120) As String
    ''' <summary>
    ''' Type (1 to 6) of the current set. It stays 0 until a type button runs mon, and Button7 and
    ''' Button8 test for that.
    ''' </summary>
    Public monnum As Integer
    Public za(100) As String
    ''' <summary>
    ''' Output of the latest generator run. monst(1) is the heading and monst(2)-(4) the parts,
    ''' mkota(1) is the single answer and mkota(2)-(4) the part answers, and itist(1)-(7) are y
    ''' positions. Each generator overwrites only the entries it uses.
    ''' </summary>
    Public mkota(4) As String
    Public monst(4) As String
    Public itist(8) As Integer

    ''' <summary>
    ''' gyou2 and gyou23 compare this with the length of a one-character string. An equal value
    ''' marks a half-width character (14 px advance); a larger one marks a full-width character (28
    ''' px).
    ''' </summary>
    Public Shared Function LenB(ByVal stTarget As String) As Integer
        Return System.Text.Encoding.GetEncoding("Shift_JIS").GetByteCount(stTarget)
        '日本語=2, 半角英数=1
    End Function

    Sub gyou2(xx As Integer, yy As Integer, st As String, su As Integer)
        Dim img As New Bitmap(50, 100)
        Dim ig As Graphics = Graphics.FromImage(img)
        Dim i As Integer
        Dim len, pos As Integer
        Dim bun, ss, ss1, ss2, ss3 As String
        Dim y, x As Integer
        Dim ppos As Integer
        Dim moveset As Boolean = False
        Dim lastx, frs, k, imax, overh, xr, len1, xhihuku, hcount As Integer
        Dim s1, s2, s3, s4 As String
        Dim shita, count, ccount, ss4, max As Integer
        Dim ccount2, comi1max, comi1, imax2 As Integer

        ' y is the line pitch. The +12 makes the caller's yy a row top, with the text sitting 12
        ' px below it.
        y = 40
        yy += 12
        i = 0
        count = 0
        ' The number of passes is fixed from the original length. The markup branches that swallow
        ' several characters pad st so that it outlasts the passes still to come.
        Dim ln As Integer = st.Length
        For ii As Integer = 1 To ln
            ' Þ sets moveset and Ý clears it, which moves the plain denominator characters of
            ' later fractions 4 px down. Neither draws anything or moves the pen.
            If Microsoft.VisualBasic.Left(st, 1) = "Þ" Then
                moveset = True
            ElseIf Microsoft.VisualBasic.Left(st, 1) = "Ý" Then
                moveset = False
            ElseIf Microsoft.VisualBasic.Left(st, 1) >= "a" And Microsoft.VisualBasic.Left(st, ii) < "{" Then
                g.DrawString(Microsoft.VisualBasic.Left(st, 1), fntcc, Brushes.Black, xx + i, yy - 6 + 2)
                If Microsoft.VisualBasic.Left(st, 1) = "m" Or Microsoft.VisualBasic.Left(st, 1) = "w" Then
                    i = i + 22
                Else
                    i = i + 15
                End If
                count = count + 1
            ElseIf Microsoft.VisualBasic.Left(st, 1) = "~" Then
                g.DrawString("3", fntt, Brushes.Black, xx + i + 3, yy)
                i = i + 12
                count = count + 1
            ElseIf Microsoft.VisualBasic.Left(st, 1) = "¡" Then
                g.DrawString("4", fntt, Brushes.Black, xx + i + 3, yy)
                i = i + 12
                count = count + 1
            ElseIf Microsoft.VisualBasic.Left(st, 1) = "Í" Then
                ig.FillRectangle(Brushes.White, 0, 0, 50, 100)
                ig.DrawString("(", fnt, Brushes.Black, -7, 0)
                g.DrawImage(img, xx + i + 5, yy - 12, 50, 200)
                i = i + 11
                count = count + 1
            ElseIf Microsoft.VisualBasic.Left(st, 1) = "Ì" Then
                ig.FillRectangle(Brushes.White, 0, 0, 50, 100)
                ig.DrawString(")", fnt, Brushes.Black, -4, 0)
                g.DrawImage(img, xx + i + 3, yy - 12, 50, 200)
                i = i + 14 - 5 + 3
                count = count + 1
            ElseIf Microsoft.VisualBasic.Left(st, 1) = "Ú" Then
                ig.FillRectangle(Brushes.White, 0, 0, 50, 100)
                ig.DrawString("{", fnt, Brushes.Black, -7, 0)
                g.DrawImage(img, xx + i + 5, yy - 12, 50, 200)
                i = i + 11
                count = count + 1
            ElseIf Microsoft.VisualBasic.Left(st, 1) = "Ù" Then
                ig.FillRectangle(Brushes.White, 0, 0, 50, 100)
                ig.DrawString("}", fnt, Brushes.Black, -4, 0)
                g.DrawImage(img, xx + i + 3, yy - 12, 50, 200)
                i = i + 14 - 5 + 3
                count = count + 1
            ElseIf Microsoft.VisualBasic.Left(st, 1) = "&" Then
                ' Drops the opening mark and pads with three spaces. Once the body is cut below,
                ' the closing & is left at the front, where the removal at the end of the pass
                ' takes it.
                st = st.Remove(0, 1) + "   "
                ppos = st.IndexOf("&")
                ss = Microsoft.VisualBasic.Left(st, ppos)
                ss1 = ""
                ' One space per body character plus two replaces what is cut, so the passes still
                ' to come find characters.
                For ks As Integer = 1 To ss.Length + 2
                    ss1 = ss1 + " "
                Next
                st = st.Remove(0, ppos) + ss1
                g.DrawString("√", fnt, Brushes.Black, xx + i + 3, yy)
                g.DrawString(ss, fnt, Brushes.Black, xx + i + 3 + 19, yy)
                i = i + ss.Length * 16 + 24
                count = count + ss.Length + 1
                g.DrawLine(pen1b, xx + i - ss.Length * 16, yy + 1, xx + i, yy + 1)
            ElseIf Microsoft.VisualBasic.Left(st, 1) = "@" Then
                st = st.Remove(0, 1) + "   "
                ppos = st.IndexOf("@")
                ss = Microsoft.VisualBasic.Left(st, ppos)
                ss1 = ""
                For ks As Integer = 1 To ss.Length + 2
                    ss1 = ss1 + " "
                Next
                st = st.Remove(0, ppos) + ss1
                g.DrawString(ss, fnt, Brushes.Black, xx + i + 3, yy)
                i = i + ss.Length * 16
                count = count + ss.Length
            ElseIf Microsoft.VisualBasic.Left(st, 1) = "¢" Then
                st = st.Remove(0, 1) + "   "
                ppos = st.IndexOf("¢")
                ss = Microsoft.VisualBasic.Left(st, ppos)
                ss1 = ""
                For ks As Integer = 1 To ss.Length + 2
                    ss1 = ss1 + " "
                Next
                st = st.Remove(0, ppos) + ss1
                g.DrawString(ss, fnt, Brushes.Black, xx + i + 3, yy)
                i = i + ss.Length * 16
                count = count + ss.Length
                g.DrawArc(pen1b, xx + i - ss.Length * 8 - 8, yy - 2, 24, 10, 185, 170)
            ElseIf Microsoft.VisualBasic.Left(st, 1) = "Æ" Then
                g.DrawString("+", fnt, Brushes.Black, xx + i + 3, yy - 2)
                g.DrawString("-", fnt, Brushes.Black, xx + i + 3, yy + 8)
                i = i + 17
                count = count + 1
            ElseIf Microsoft.VisualBasic.Left(st, 1) = "^" Then
                g.DrawString("2", fntt, Brushes.Black, xx + i + 3, yy)
                i = i + 12
                count = count + 1
            ElseIf Microsoft.VisualBasic.Left(st, 1) = "Ò" Then
                g.DrawString("2", fntt, Brushes.Black, xx + i + 3, yy - 12)
                i = i + 12
                count = count + 1
            ElseIf Microsoft.VisualBasic.Left(st, 1) = "Ó" Then
                g.DrawString("3", fntt, Brushes.Black, xx + i + 3, yy - 12)
                i = i + 12
                count = count + 1
            ElseIf Microsoft.VisualBasic.Left(st, 1) = "#" Then
                ' The slash and the closing # are both required. The padding keeps st longer than
                ' the passes left, and the closing # stays at the front for the removal at the end
                ' of the pass.
                st = st.Remove(0, 1) + "  "
                pos = st.IndexOf("/")
                ss1 = Microsoft.VisualBasic.Left(st, pos)
                st = st.Remove(0, pos + 1) + "                   　  "
                pos = st.IndexOf("#")
                ss2 = Microsoft.VisualBasic.Left(st, pos)
                st = st.Remove(0, pos) + "                    　 "
                ' Leaves a 2 px gap before the fraction or number.
                i = i + 2
                If ss1 = "0" Then
                    g.DrawString("0", fnt, Brushes.Black, xx + i, yy)
                    i = i + 15
                    count = count + 1
                Else
                    If ss2 = "1" Then
                        g.DrawString(ss1, fnt, Brushes.Black, xx + i, yy)
                        i = i + ss1.Length * 15
                        count = count + ss1.ToString.Length
                    Else
                        ' When the numerator is shorter, the bar follows the denominator, with max
                        ' = 13 per denominator character + 5. For #3/10#, 3 moves 7 px right, 1
                        ' and 0 sit 15 px apart, the bar runs from i+5 to i+44, and i grows by 43
                        ' more.
                        If ss1.ToString.Length < ss2.ToString.Length Then
                            xhihuku = (ss2.ToString.Length - ss1.ToString.Length) * 7
                            x = xx + i + 5
                            lastx = 0
                            frs = 0
                            k = 0
                            overh = 0
                            imax = 0
                            For j As Integer = 0 To ss1.Length - 1
                                ' A √ in the numerator takes 17 px and sets lastx = 6 and overh =
                                ' 2. xr stores where the radicand starts, and len1 stores how many
                                ' characters run from √ to the end, for the overline drawn after
                                ' the loop.
                                If ss1.Substring(j, 1) = "√" Then
                                    g.DrawString("√", fnt, Brushes.Black, x + xhihuku, yy - 12)
                                    frs = x + 15 + 5
                                    x = x + 15 + 2
                                    lastx = 6
                                    overh = 2
                                    xr = x
                                    len1 = ss1.Length - ss1.IndexOf("√")
                                ElseIf ss1.Substring(j, 1) = "Æ" Then
                                    g.DrawString("+", fnt, Brushes.Black, x + xhihuku, yy - 14)
                                    g.DrawString("-", fnt, Brushes.Black, x + xhihuku, yy - 4)
                                    x = x + 14
                                Else
                                    If ss1.Substring(j, 1) = "^" Then
                                        g.DrawString("2", fntt, Brushes.Black, x + xhihuku + 4, yy - 12)
                                        x = x + 10
                                    Else
                                        If ss1.Substring(j, 1) >= "a" And ss1.Substring(j, 1) <= "z" Then
                                            g.DrawString(ss1.Substring(j, 1), fntcc, Brushes.Black, x + xhihuku, yy - 12 - 5 + 2)
                                        Else
                                            g.DrawString(ss1.Substring(j, 1), fnt, Brushes.Black, x + xhihuku, yy - 12)
                                        End If
                                        x = x + 14
                                    End If
                                End If
                                ' After a √, each + or - moves imax to 5 px past that sign's left
                                ' edge, so the overline stops at the last such sign. With no sign,
                                ' imax stays 0.
                                If lastx = 6 Then
                                    If ss1.Substring(j, 1) = "+" Or ss1.Substring(j, 1) = "-" Then
                                        imax = x + 5 - 14
                                    End If
                                End If
                            Next
                            ' Draws the radicand's overline: to imax when a sign followed the
                            ' root, otherwise 15 px per character from √ to the end, minus 7.
                            If ss1.IndexOf("√") >= 0 Then
                                g.DrawLine(pen1b, xr + xhihuku, yy - 11, If(imax > 0, imax + xhihuku, xr + xhihuku + 15 * len1 - 7), yy - 11)
                            End If
                            ' shita puts the denominator 23 px below the numerator row.
                            shita = 23
                            For ck As Integer = 0 To ss2.Length - 1
                                If ss2.Substring(ck, 1) >= "a" And ss2.Substring(ck, 1) <= "z" Then
                                    g.DrawString(ss2.Substring(ck, 1), fntcc, Brushes.Black, xx + i + 5 + 15 * ck, shita + yy - 12 - 5 + 2)
                                Else
                                    If ss2.Substring(ck, 1) = "^" Then
                                        g.DrawString("2", fntt, Brushes.Black, xx + i + 5 + 15 * ck, shita + yy - 12 + 2)
                                    ElseIf ss2.Substring(ck, 1) = "ß" Then
                                        g.DrawString("√", fnt, Brushes.Black, xx + i + 5 + 15 * ck, shita + yy - 8)
                                        moveset = True
                                        g.DrawLine(pen1b, xx + i + 15 + 15 * (ck + 1), shita + 2 + yy - 9, xx + i + 15 + 15 * (ck + 1) + 10, shita + 2 + yy - 9)
                                    ElseIf ss2.Substring(ck, 1) = "á" Then
                                        g.DrawString("√", fnt, Brushes.Black, xx + i + 5 + 15 * ck, shita + yy - 8)
                                        moveset = True
                                        g.DrawLine(pen1b, xx + i + 15 + 15 * (ck + 1), shita + 2 + yy - 9, xx + i + 15 + 15 * (ck + 1) + 25, shita + 2 + yy - 9)
                                    Else
                                        If moveset = False Then
                                            g.DrawString(ss2.Substring(ck, 1), fnt, Brushes.Black, xx + i + 5 + 15 * ck, shita + yy - 12)
                                        Else
                                            g.DrawString(ss2.Substring(ck, 1), fnt, Brushes.Black, xx + i + 5 + 15 * ck, shita + yy - 8)
                                        End If
                                    End If
                                End If
                            Next
                            ' The bar width comes from the denominator: 2 characters give max =
                            ' 31.
                            max = ss2.ToString.Length * 13 + 5
                            g.DrawLine(pen1b, xx + i + 5, shita + 2 + yy - 12, xx + i + max + 13, shita + 2 + yy - 12)
                            i = i + max + 7 + 5
                            count = count + ss2.ToString.Length + 1
                        Else
                            xhihuku = (ss1.ToString.Length - ss2.ToString.Length) * 7
                            x = xx + i + 5
                            lastx = 0
                            frs = 0
                            k = 0
                            overh = 0
                            imax = 0
                            For j As Integer = 0 To ss1.Length - 1
                                If ss1.Substring(j, 1) = "√" Then
                                    g.DrawString("√", fnt, Brushes.Black, x, yy - 12)
                                    frs = x + 15 + 5
                                    x = x + 15 + 2
                                    lastx = 6
                                    overh = 2
                                ElseIf ss1.Substring(j, 1) = "Æ" Then
                                    g.DrawString("+", fnt, Brushes.Black, x, yy - 14)
                                    g.DrawString("-", fnt, Brushes.Black, x, yy - 4)
                                    x = x + 14
                                Else
                                    If ss1.Substring(j, 1) = "^" Then
                                        g.DrawString("2", fntt, Brushes.Black, x + 4, yy - 12)
                                        x = x + 10
                                    Else
                                        If ss1.Substring(j, 1) >= "a" And ss1.Substring(j, 1) <= "z" Then
                                            g.DrawString(ss1.Substring(j, 1), fntcc, Brushes.Black, x, yy - 12 - 5 + 2)
                                        Else
                                            g.DrawString(ss1.Substring(j, 1), fnt, Brushes.Black, x, yy - 12)
                                        End If
                                        x = x + 14
                                    End If
                                End If
                                If lastx = 6 Then
                                    If ss1.Substring(j, 1) = "+" Or ss1.Substring(j, 1) = "-" Then
                                        imax = x + 5 - 14
                                    End If
                                End If
                            Next
                            ' The root overline starts just right of √ (frs). It ends at imax when
                            ' a + or - followed the root, otherwise at the end of the numerator
                            ' (xr).
                            If lastx = 6 Then
                                xr = x + 5
                                If xr > imax And imax > 0 Then
                                    g.DrawLine(pen1b, frs, yy - 11, imax, yy - 11)
                                Else
                                    g.DrawLine(pen1b, frs, yy - 11, xr, yy - 11)
                                End If
                            End If
                            shita = 23
                            For ck As Integer = 0 To ss2.Length - 1
                                If ss2.Substring(ck, 1) >= "a" And ss2.Substring(ck, 1) <= "z" Then
                                    g.DrawString(ss2.Substring(ck, 1), fntcc, Brushes.Black, xx + i + 5 + xhihuku + overh + 15 * ck, shita + yy - 12 - 5 + 2)
                                Else
                                    If ss2.Substring(ck, 1) = "^" Then
                                        g.DrawString("2", fntt, Brushes.Black, xx + i + 5 + xhihuku + overh + 15 * ck, shita + yy - 12 + 2)
                                    ElseIf ss2.Substring(ck, 1) = "ß" Then
                                        g.DrawString("√", fnt, Brushes.Black, xx + i + 5 + xhihuku + overh + 15 * ck, shita + yy - 8)
                                        moveset = True
                                        g.DrawLine(pen1b, xx + i + 15 + xhihuku + overh + 15 * (ck + 1), shita + 2 + yy - 9, xx + i + 15 + xhihuku + overh + 15 * (ck + 1) + 10, shita + 2 + yy - 9)
                                    ElseIf ss2.Substring(ck, 1) = "á" Then
                                        g.DrawString("√", fnt, Brushes.Black, xx + i + 5 + xhihuku + overh + 15 * ck, shita + yy - 8)
                                        moveset = True
                                        g.DrawLine(pen1b, xx + i + 15 + xhihuku + overh + 15 * (ck + 1), shita + 2 + yy - 9, xx + i + 15 + xhihuku + overh + 15 * (ck + 1) + 25, shita + 2 + yy - 9)
                                    Else
                                        If moveset = False Then
                                            g.DrawString(ss2.Substring(ck, 1), fnt, Brushes.Black, xx + i + 5 + xhihuku + overh + 15 * ck, shita + yy - 12)
                                        Else
                                            g.DrawString(ss2.Substring(ck, 1), fnt, Brushes.Black, xx + i + 5 + xhihuku + overh + 15 * ck, shita + yy - 8)
                                        End If
                                    End If
                                End If
                            Next
                            ' lastx, which is 6 after a root, adds 6 px to both the bar and the
                            ' advance.
                            max = ss1.ToString.Length * 14 + 5
                            g.DrawLine(pen1b, xx + i + 5, shita + 2 + yy - 12, xx + i + max + 7 + lastx, shita + 2 + yy - 12)
                            i = i + max + 7 + 5 + lastx - 5
                            count = count + ss1.ToString.Length + 1
                        End If
                    End If
                End If
            Else
                ' Any other character is drawn in fnt. A half-width one advances 14 px and counts
                ' 1, a full-width one 28 px and counts 2, and ° advances only 12 px while still
                ' counting 2.
                g.DrawString(Microsoft.VisualBasic.Left(st, 1), fnt, Brushes.Black, xx + i, yy)
                If Microsoft.VisualBasic.Left(st, 1).Length = LenB(Microsoft.VisualBasic.Left(st, 1)) Then
                    i = i + 14
                    count = count + 1

                Else
                    If Microsoft.VisualBasic.Left(st, 1) = "°" Then
                        i = i + 12
                    Else
                        i = i + 28
                    End If
                    count = count + 2
                End If
            End If
            ' Wraps when count reaches twice su or the pen passes 27 px per unit of su; su = 20
            ' wraps at count 40 or beyond 540 px. A following 。，,｡ is drawn at the end of this
            ' line so it does not start the next. The current character is removed here, with a
            ' space appended to keep the length, and the removal at the end of the pass drops the
            ' mark.
            If count >= (su * 2) Or i > (27 * su) Then
                If Mid(st, 2, 1) = "。" Or Mid(st, 2, 1) = "，" Or Mid(st, 2, 1) = "," Or Mid(st, 2, 1) = "｡" Then
                    g.DrawString(Mid(st, 2, 1), fnt, Brushes.Black, xx + i, yy)
                    st = st + " "
                    st = st.Remove(0, 1)
                End If
                lastx = i
                count = 0
                yy = yy + y
                i = 0
            End If
            ' Consumes the character handled in this pass; the markup branches left their closing
            ' mark here for this step.
            st = st.Remove(0, 1)
        Next
        ig.Dispose()
        img.Dispose()
    End Sub

    ''' <summary>
    ''' Typesets like gyou2 but onto the answer canvas g3, for Button7. It has no Þ, Ý, ß or á
    ''' handling, so those characters go through the plain-character branch, and its fraction
    ''' padding is longer. Widths, wrapping and punctuation follow gyou2's rules.
    ''' </summary>
    Sub gyou23(xx As Integer, yy As Integer, st As String, su As Integer)
        Dim img As New Bitmap(50, 100)
        Dim ig As Graphics = Graphics.FromImage(img)
        Dim len, pos As Integer
        Dim bun, ss, ss1, ss2, ss3 As String
        Dim y, x As Integer
        Dim ppos As Integer
        Dim lastx, frs, k, imax, overh, xr, len1, xhihuku, hcount As Integer
        Dim s1, s2, s3, s4 As String
        Dim shita, count, ccount, ss4, max As Integer
        Dim ccount2, comi1max, comi1, imax2 As Integer

        y = 40
        yy += 12
        Dim i As Integer = 0
        count = 0
        ' The loop bound is taken from st.Length once, at entry. The padding in the markup
        ' branches keeps st from running empty before the loop ends.
        For ii As Integer = 1 To st.Length
            ' Letters a to z are drawn in italic, m and w at 22 px and the others at 15, as in
            ' gyou2.
            If Microsoft.VisualBasic.Left(st, 1) >= "a" And Microsoft.VisualBasic.Left(st, ii) < "{" Then
                g3.DrawString(Microsoft.VisualBasic.Left(st, 1), fntcc, Brushes.Black, xx + i, yy - 6 + 2)
                If Microsoft.VisualBasic.Left(st, 1) = "m" Or Microsoft.VisualBasic.Left(st, 1) = "w" Then
                    i = i + 22
                Else
                    i = i + 15
                End If
                count = count + 1
            ElseIf Microsoft.VisualBasic.Left(st, 1) = "~" Then
                g3.DrawString("3", fntt, Brushes.Black, xx + i + 3, yy)
                i = i + 12
                count = count + 1
            ElseIf Microsoft.VisualBasic.Left(st, 1) = "¡" Then
                g3.DrawString("4", fntt, Brushes.Black, xx + i + 3, yy)
                i = i + 12
                count = count + 1
            ElseIf Microsoft.VisualBasic.Left(st, 1) = "Í" Then
                ig.FillRectangle(Brushes.White, 0, 0, 50, 100)
                ig.DrawString("(", fnt, Brushes.Black, -7, 0)
                g3.DrawImage(img, xx + i + 5, yy - 12, 50, 200)
                i = i + 11
                count = count + 1
            ElseIf Microsoft.VisualBasic.Left(st, 1) = "Ì" Then
                ig.FillRectangle(Brushes.White, 0, 0, 50, 100)
                ig.DrawString(")", fnt, Brushes.Black, -4, 0)
                g3.DrawImage(img, xx + i + 3, yy - 12, 50, 200)
                i = i + 14 - 5 + 3
                count = count + 1
            ElseIf Microsoft.VisualBasic.Left(st, 1) = "Ú" Then
                ig.FillRectangle(Brushes.White, 0, 0, 50, 100)
                ig.DrawString("{", fnt, Brushes.Black, -7, 0)
                g3.DrawImage(img, xx + i + 5, yy - 12, 50, 200)
                i = i + 11
                count = count + 1
            ElseIf Microsoft.VisualBasic.Left(st, 1) = "Ù" Then
                ig.FillRectangle(Brushes.White, 0, 0, 50, 100)
                ig.DrawString("}", fnt, Brushes.Black, -4, 0)
                g3.DrawImage(img, xx + i + 3, yy - 12, 50, 200)
                i = i + 14 - 5 + 3
                count = count + 1
            ElseIf Microsoft.VisualBasic.Left(st, 1) = "&" Then
                st = st.Remove(0, 1) + "   "
                ppos = st.IndexOf("&")
                ss = Microsoft.VisualBasic.Left(st, ppos)
                ss1 = ""
                For ks As Integer = 1 To ss.Length + 2
                    ss1 = ss1 + " "
                Next
                st = st.Remove(0, ppos) + ss1
                g3.DrawString("√", fnt, Brushes.Black, xx + i + 3, yy)
                g3.DrawString(ss, fnt, Brushes.Black, xx + i + 3 + 19, yy)
                i = i + ss.Length * 16 + 24
                count = count + ss.Length + 1
                g3.DrawLine(pen1b, xx + i - ss.Length * 16, yy + 1, xx + i, yy + 1)
            ElseIf Microsoft.VisualBasic.Left(st, 1) = "@" Then
                st = st.Remove(0, 1) + "   "
                ppos = st.IndexOf("@")
                ss = Microsoft.VisualBasic.Left(st, ppos)
                ss1 = ""
                For ks As Integer = 1 To ss.Length + 2
                    ss1 = ss1 + " "
                Next
                st = st.Remove(0, ppos) + ss1
                g3.DrawString(ss, fnt, Brushes.Black, xx + i + 3, yy)
                i = i + ss.Length * 16
                count = count + ss.Length
            ElseIf Microsoft.VisualBasic.Left(st, 1) = "¢" Then
                st = st.Remove(0, 1) + "   "
                ppos = st.IndexOf("¢")
                ss = Microsoft.VisualBasic.Left(st, ppos)
                ss1 = ""
                For ks As Integer = 1 To ss.Length + 2
                    ss1 = ss1 + " "
                Next
                st = st.Remove(0, ppos) + ss1
                g3.DrawString(ss, fnt, Brushes.Black, xx + i + 3, yy)
                i = i + ss.Length * 16
                count = count + ss.Length
                g3.DrawArc(pen1b, xx + i - ss.Length * 8 - 8, yy - 2, 24, 10, 185, 170)
            ElseIf Microsoft.VisualBasic.Left(st, 1) = "Æ" Then
                g3.DrawString("+", fnt, Brushes.Black, xx + i + 3, yy - 2)
                g3.DrawString("-", fnt, Brushes.Black, xx + i + 3, yy + 8)
                i = i + 17
                count = count + 1
            ElseIf Microsoft.VisualBasic.Left(st, 1) = "^" Then
                g3.DrawString("2", fntt, Brushes.Black, xx + i + 3, yy)
                i = i + 12
                count = count + 1
            ElseIf Microsoft.VisualBasic.Left(st, 1) = "Ò" Then
                g3.DrawString("2", fntt, Brushes.Black, xx + i + 3, yy - 12)
                i = i + 12
                count = count + 1
            ElseIf Microsoft.VisualBasic.Left(st, 1) = "Ó" Then
                g3.DrawString("3", fntt, Brushes.Black, xx + i + 3, yy - 12)
                i = i + 12
                count = count + 1
            ElseIf Microsoft.VisualBasic.Left(st, 1) = "#" Then
                ' Longer padding than gyou2's, for the same reason: st must outlast the passes
                ' left after the fraction body is cut.
                st = st.Remove(0, 1) + "  "
                pos = st.IndexOf("/")
                ss1 = Microsoft.VisualBasic.Left(st, pos)
                st = st.Remove(0, pos + 1) + "                                       　  "
                pos = st.IndexOf("#")
                ss2 = Microsoft.VisualBasic.Left(st, pos)
                st = st.Remove(0, pos) + "                                    　 "

                i = i + 2
                ' #0/1# shows 0, and a denominator of 1 shows the numerator alone, as in gyou2.
                If ss1 = "0" Then
                    g3.DrawString("0", fnt, Brushes.Black, xx + i, yy)
                    i = i + 15
                    count = count + 1
                Else
                    If ss2 = "1" Then
                        g3.DrawString(ss1, fnt, Brushes.Black, xx + i, yy)
                        i = i + ss1.Length * 15
                        count = count + ss1.ToString.Length
                    Else
                        If ss1.ToString.Length < ss2.ToString.Length Then
                            xhihuku = (ss2.ToString.Length - ss1.ToString.Length) * 7
                            x = xx + i + 5
                            lastx = 0
                            frs = 0
                            k = 0
                            overh = 0
                            imax = 0
                            For j As Integer = 0 To ss1.Length - 1
                                ' A root in the numerator records frs, xr and len1 so the overline
                                ' after the loop can reach the last + or - sign or the end of the
                                ' radicand.
                                If ss1.Substring(j, 1) = "√" Then
                                    g3.DrawString("√", fnt, Brushes.Black, x + xhihuku, yy - 12)
                                    frs = x + 15 + 5
                                    x = x + 15 + 2
                                    lastx = 6
                                    overh = 2
                                    xr = x
                                    len1 = ss1.Length - ss1.IndexOf("√")
                                Else
                                    If ss1.Substring(j, 1) = "Æ" Then
                                        g3.DrawString("+", fnt, Brushes.Black, x + xhihuku, yy - 14)
                                        g3.DrawString("-", fnt, Brushes.Black, x + xhihuku, yy - 4)
                                        x = x + 14
                                    Else
                                        If ss1.Substring(j, 1) = "^" Then
                                            g3.DrawString("2", fntt, Brushes.Black, x + xhihuku + 4, yy - 12 + 2)
                                            x = x + 10
                                        Else
                                            If ss1.Substring(j, 1) >= "a" And ss1.Substring(j, 1) <= "z" Then
                                                g3.DrawString(ss1.Substring(j, 1), fntcc, Brushes.Black, x + xhihuku, yy - 12 - 5 + 2)
                                            Else
                                                g3.DrawString(ss1.Substring(j, 1), fnt, Brushes.Black, x + xhihuku, yy - 12)
                                            End If
                                            x = x + 14
                                        End If
                                    End If
                                End If
                                If lastx = 6 Then
                                    If ss1.Substring(j, 1) = "+" Or ss1.Substring(j, 1) = "-" Then
                                        imax = x + 5 - 14
                                    End If
                                End If
                            Next
                            If ss1.IndexOf("√") >= 0 Then
                                g3.DrawLine(pen1b, xr + xhihuku, yy - 11, If(imax > 0, imax + xhihuku, xr + xhihuku + 15 * len1 - 7), yy - 11)
                            End If
                            shita = 23
                            For ck As Integer = 0 To ss2.Length - 1
                                If ss2.Substring(ck, 1) >= "a" And ss2.Substring(ck, 1) <= "z" Then
                                    g3.DrawString(ss2.Substring(ck, 1), fntcc, Brushes.Black, xx + i + 5 + 15 * ck, shita + yy - 12 - 5 + 2)
                                Else
                                    If ss2.Substring(ck, 1) = "^" Then
                                        g3.DrawString("2", fntt, Brushes.Black, xx + i + 5 + 15 * ck, shita + yy - 12 + 2)
                                    Else
                                        g3.DrawString(ss2.Substring(ck, 1), fnt, Brushes.Black, xx + i + 5 + 15 * ck, shita + yy - 12)
                                    End If
                                End If
                            Next
                            ' For #3/10#, max = 31, so the bar runs from i+5 to i+44.
                            max = ss2.ToString.Length * 13 + 5
                            g3.DrawLine(pen1b, xx + i + 5, shita + 2 + yy - 12, xx + i + max + 13, shita + 2 + yy - 12)
                            i = i + max + 7 + 5
                            count = count + ss2.ToString.Length + 1
                        Else
                            xhihuku = (ss1.ToString.Length - ss2.ToString.Length) * 7
                            x = xx + i + 5
                            lastx = 0
                            frs = 0
                            k = 0
                            overh = 0
                            imax = 0
                            For j As Integer = 0 To ss1.Length - 1
                                If ss1.Substring(j, 1) = "√" Then
                                    g3.DrawString("√", fnt, Brushes.Black, x, yy - 12)
                                    frs = x + 15 + 5
                                    x = x + 15 + 2
                                    lastx = 6
                                    overh = 2
                                Else
                                    If ss1.Substring(j, 1) = "Æ" Then
                                        g3.DrawString("+", fnt, Brushes.Black, x, yy - 14)
                                        g3.DrawString("-", fnt, Brushes.Black, x, yy - 4)
                                        x = x + 14
                                    Else
                                        If ss1.Substring(j, 1) = "^" Then
                                            g3.DrawString("2", fntt, Brushes.Black, x + 4, yy - 12)
                                            x = x + 10
                                        Else
                                            If ss1.Substring(j, 1) >= "a" And ss1.Substring(j, 1) <= "z" Then
                                                g3.DrawString(ss1.Substring(j, 1), fntcc, Brushes.Black, x, yy - 12 - 5 + 2)
                                            Else
                                                g3.DrawString(ss1.Substring(j, 1), fnt, Brushes.Black, x, yy - 12)
                                            End If
                                            x = x + 14
                                        End If
                                    End If
                                End If
                                If lastx = 6 Then
                                    If ss1.Substring(j, 1) = "+" Or ss1.Substring(j, 1) = "-" Then
                                        imax = x + 5 - 14
                                    End If
                                End If
                            Next
                            If lastx = 6 Then
                                xr = x + 5
                                If xr > imax And imax > 0 Then
                                    g3.DrawLine(pen1b, frs, yy - 11, imax, yy - 11)
                                Else
                                    g3.DrawLine(pen1b, frs, yy - 11, xr, yy - 11)
                                End If
                            End If
                            shita = 23
                            For ck As Integer = 0 To ss2.Length - 1
                                If ss2.Substring(ck, 1) >= "a" And ss2.Substring(ck, 1) <= "z" Then
                                    g3.DrawString(ss2.Substring(ck, 1), fntcc, Brushes.Black, xx + i + 5 + xhihuku + overh + 15 * ck, shita + yy - 12 - 5 + 2)
                                Else
                                    If ss2.Substring(ck, 1) = "^" Then
                                        g3.DrawString("2", fntt, Brushes.Black, xx + i + 5 + xhihuku + overh + 15 * ck, shita + yy - 12 + 2)
                                    Else
                                        g3.DrawString(ss2.Substring(ck, 1), fnt, Brushes.Black, xx + i + 5 + xhihuku + overh + 15 * ck, shita + yy - 12)
                                    End If
                                End If
                            Next
                            max = ss1.ToString.Length * 14 + 5
                            g3.DrawLine(pen1b, xx + i + 5, shita + 2 + yy - 12, xx + i + max + 7 + lastx, shita + 2 + yy - 12)
                            i = i + max + 7 + 5 + lastx - 5
                            count = count + ss1.ToString.Length + 1
                        End If
                    End If
                End If
            Else
                ' Half-width characters advance 14 px and count 1; full-width ones advance 28 px
                ' (12 for °) and count 2.
                g3.DrawString(Microsoft.VisualBasic.Left(st, 1), fnt, Brushes.Black, xx + i, yy)
                If Microsoft.VisualBasic.Left(st, 1).Length = LenB(Microsoft.VisualBasic.Left(st, 1)) Then
                    i = i + 14
                    count = count + 1
                Else
                    If Microsoft.VisualBasic.Left(st, 1) = "°" Then
                        i = i + 12
                    Else
                        i = i + 28
                    End If
                    count = count + 2
                End If
            End If
            ' Same wrap rule as gyou2. Button7 passes su = 18, so a line breaks at count 36 or
            ' past 486 px.
            If count >= (su * 2) Or i > (27 * su) Then
                If Mid(st, 2, 1) = "。" Or Mid(st, 2, 1) = "，" Or Mid(st, 2, 1) = "," Or Mid(st, 2, 1) = "｡" Then
                    g3.DrawString(Mid(st, 2, 1), fnt, Brushes.Black, xx + i, yy)
                    st = st + " "
                    st = st.Remove(0, 1)
                End If
                count = 0
                yy = yy + y
                i = 0
            End If
            ' Consumes the handled character, or the closing mark a markup branch left in front.
            st = st.Remove(0, 1)
        Next
        ig.Dispose()
        img.Dispose()
    End Sub

    ''' <summary>
    ''' Resets the value list before each new problem: the window shrinks to 655 so the RichTextBox
    ''' is out of view, and Button10 is hidden until a problem that lists its cases shows it.
    ''' </summary>
    Sub syoki()
        ' Empties the list so that a type without cases to show does not keep the previous type's
        ' cases.
        RichTextBox1.Text = ""
        RichTextBox1.Hide()
        Me.Height = 655
        Button10.Hide()
        Button10.Text = "値表示"
        b10 = False
    End Sub

    ''' <summary>
    ''' Staircase of x1 steps into pic, each 40 px wide and 20 px high, from the top at right down
    ''' to the floor (床) at left, as Form32 draws it.
    ''' </summary>
    Public Sub Zukei2(x1 As Integer)
        ' Blanks the whole buffer so a shorter staircase keeps nothing of a longer earlier one.
        pg.FillRectangle(Brushes.White, 0, 0, 600, 600)
        ' Top landing, 40 px long, from x = 500 to 540 at y = 200.
        pg.DrawLine(pen2b, 500, 200, 540, 200)
        ' Step i has a 20 px riser at x = 500 - 40i and a 40 px tread to its left. For x1 = 3, the
        ' risers stand at 500, 460 and 420, and the last tread ends at x = 380, y = 260.
        For i = 0 To x1 - 1
            pg.DrawLine(pen2b, 500 - 40 * i, 200 + i * 20, 500 - 40 * i, 220 + i * 20)
            pg.DrawLine(pen2b, 500 - 40 * i, 220 + i * 20, 500 - 40 * (i + 1), 220 + i * 20)
        Next
        ' The floor stub and the 床 label start 50 px left of the last riser. For x1 = 3, the stub
        ' runs from 370 to 380 at y = 260.
        pg.DrawLine(pen2b, 500 - 40 * (x1 - 1) - 50, 220 + (x1 - 1) * 20, 500 - 40 * x1, 220 + (x1 - 1) * 20)
        pg.DrawString("床", fnt, Brushes.Black, 500 - 40 * (x1 - 1) - 50, 220 + (x1 - 1) * 20)
    End Sub

    ''' <summary>
    ''' k/n reduced, in the #numerator/denominator# markup that gyou2 draws as a fraction. For
    ''' example, bunsu(6, 36) = "#1/6#".
    ''' </summary>
    Function bunsu(k As Integer, n As Integer) As String
        ' Euclid's algorithm leaves gcd(n, k) in a. k = 0 skips the loop, so a = n and the result
        ' is #0/1#. k = n gives #1/1#. gyou2 prints both as a single number.
        Dim a As Integer = n, b As Integer = k
        Do While b <> 0
            Dim r As Integer = a Mod b
            a = b
            b = r
        Loop
        Return "#" + (k \ a).ToString() + "/" + (n \ a).ToString() + "#"
    End Function

    ''' <summary>
    ''' Adds to ways every way up the last n steps with moves of 1 to maxstep steps, each written
    ''' as its moves joined by "+" after the moves already in mae. For example, n = 3 and maxstep = 2
    ''' give 1+1+1, 1+2 and 2+1.
    ''' </summary>
    Sub noboru(n As Integer, maxstep As Integer, mae As String, ways As List(Of String))
        ' All steps are used, so mae is one complete way.
        If n = 0 Then
            ways.Add(mae)
            Exit Sub
        End If
        ' Moves larger than the steps left are not tried. Moves are tried from 1 upward, so ways
        ' starting with 1 come first. With maxstep = 2, the count runs 1, 2, 3, 5, 8 as n grows,
        ' giving 34 ways for n = 8.
        For s As Integer = 1 To Math.Min(maxstep, n)
            ' The first move is written without a leading +.
            noboru(n - s, maxstep, If(mae = "", "", mae + "+") + s.ToString(), ways)
        Next
    End Sub

    ''' <summary>
    ''' n coins, n from 2 to 4: the 2^n outcomes are listed as bit patterns (1 = 表) and counted:
    ''' all heads, exactly one head, and at least one tail. For example, 3 coins give 1/8, 3/8 and
    ''' 7/8.
    ''' </summary>
    Sub kakuritu31()
        syoki()
        ' Random.Next excludes its upper bound, so n is 2, 3 or 4 and all is 4, 8 or 16.
        Dim n As Integer = rnd.Next(2, 5)
        Dim all As Integer = 2 ^ n
        Dim zen, hitotu, ura As Integer
        ' Bit i of p stands for coin i, and a set bit means heads. Over all p this gives zen = 1,
        ' hitotu = n and ura = all - 1, so n = 4 gives 1/16, 1/4 and 15/16.
        For p As Integer = 0 To all - 1
            Dim omote As Integer = 0
            For i As Integer = 0 To n - 1
                If (p >> i) Mod 2 = 1 Then omote = omote + 1
            Next
            If omote = n Then zen = zen + 1
            If omote = 1 Then hitotu = hitotu + 1
            If omote < n Then ura = ura + 1
        Next
        ' mkota(1) stays empty because this type answers in three parts (layout "1").
        mkota(1) = ""
        mkota(2) = bunsu(zen, all)
        mkota(3) = bunsu(hitotu, all)
        mkota(4) = bunsu(ura, all)
        monst(1) = "　" + n.ToString() + "枚の硬貨を同時に投げるとき，次の確率を求めなさい。"
        monst(2) = "　すべて表が出る確率"
        monst(3) = "　ちょうど1枚だけ表が出る確率"
        monst(4) = "　少なくとも1枚は裏が出る確率"
        ' Row tops of the heading and the three parts, then three more y values, each 50 px below
        ' its part.
        itist(1) = 0
        itist(2) = 80
        itist(3) = 200
        itist(4) = 320
        itist(5) = 130
        itist(6) = 250
        itist(7) = 370
    End Sub

    ''' <summary>
    ''' One die: the faces 1 to 6 are counted for a multiple of k (2 or 3), at least m (2 to 5) and
    ''' at most a (1 to 5). For example, k = 3, m = 5 and a = 2 give 1/3, 1/3 and 1/3.
    ''' </summary>
    Sub kakuritu32()
        syoki()
        ' k is 2 or 3, m is 2 to 5 and a is 1 to 5, so no count is 0 or 6. For k = 2, m = 4 and a
        ' = 1, the faces are 2, 4, 6 for the first, 4, 5, 6 for the second and 1 for the third,
        ' giving 1/2, 1/2 and 1/6.
        Dim k As Integer = rnd.Next(2, 4)
        Dim m As Integer = rnd.Next(2, 6)
        Dim a As Integer = rnd.Next(1, 6)
        Dim bai, ijou, ika As Integer
        For me1 As Integer = 1 To 6
            If me1 Mod k = 0 Then bai = bai + 1
            If me1 >= m Then ijou = ijou + 1
            If me1 <= a Then ika = ika + 1
        Next
        mkota(1) = ""
        mkota(2) = bunsu(bai, 6)
        mkota(3) = bunsu(ijou, 6)
        mkota(4) = bunsu(ika, 6)
        monst(1) = "　1つのさいころを投げるとき，次の確率を求めなさい。"
        monst(2) = "　" + k.ToString() + "の倍数の目が出る確率"
        monst(3) = "　" + m.ToString() + "以上の目が出る確率"
        monst(4) = "　" + a.ToString() + "以下の目が出る確率"
        itist(1) = 0
        itist(2) = 80
        itist(3) = 200
        itist(4) = 320
        itist(5) = 130
        itist(6) = 250
        itist(7) = 370
    End Sub

    ''' <summary>
    ''' Two dice, large and small: of the 36 cases, those whose sum is s (3 to 11), those with the
    ''' same faces, and those whose product is odd, or even, at random. The 値表示 list shows the
    ''' cases of the sum.
    ''' </summary>
    Sub kakuritu33()
        syoki()
        Button10.Show()
        ' s is 3 to 11, and a coin flip picks an odd or an even product.
        Dim s As Integer = rnd.Next(3, 12)
        Dim kisu As Boolean = rnd.Next(0, 2) < 1
        Dim wa, onaji, seki As Integer
        Dim wst As String = ""
        For a As Integer = 1 To 6
            For b As Integer = 1 To 6
                ' Each ordered pair (large, small) is one case, and the pairs for the sum are also
                ' listed for the 値表示 box. s = 7 lists six pairs, (1,6) through (6,1), so 1/6. Same
                ' faces always give 6/36 = 1/6; an odd product gives 9/36 = 1/4 and an even one
                ' 27/36 = 3/4.
                If a + b = s Then
                    wa = wa + 1
                    wst = wst + "(" + a.ToString() + "," + b.ToString() + ") "
                End If
                If a = b Then onaji = onaji + 1
                If ((a * b) Mod 2 = 1) = kisu Then seki = seki + 1
            Next
        Next
        RichTextBox1.Text = "和が" + s.ToString() + "：" + wst
        mkota(1) = ""
        mkota(2) = bunsu(wa, 36)
        mkota(3) = bunsu(onaji, 36)
        mkota(4) = bunsu(seki, 36)
        monst(1) = "　大小2つのさいころを同時に投げるとき，次の確率を求めなさい。"
        monst(2) = "　出た目の数の和が" + s.ToString() + "になる確率"
        monst(3) = "　2つとも同じ目が出る確率"
        monst(4) = "　出た目の数の積が" + If(kisu, "奇数", "偶数") + "になる確率"
        itist(1) = 0
        itist(2) = 80
        itist(3) = 200
        itist(4) = 320
        itist(5) = 130
        itist(6) = 250
        itist(7) = 370
    End Sub

    ''' <summary>
    ''' Cards 1 to n, n from 5 to 10, one drawn: the even cards, the multiples of k (3 or 4) and
    ''' the primes are counted. For example, n = 10 and k = 3 give 1/2, 3/10 and 2/5.
    ''' </summary>
    Sub kakuritu34()
        syoki()
        ' n is 5 to 10, and k is 3 or 4.
        Dim n As Integer = rnd.Next(5, 11)
        Dim k As Integer = rnd.Next(3, 5)
        Dim gu, bai, sosu As Integer
        For c As Integer = 1 To n
            If c Mod 2 = 0 Then gu = gu + 1
            If c Mod k = 0 Then bai = bai + 1
            ' A card is prime when it has exactly two divisors, so 1 is left out. For n = 7 and k
            ' = 4, the answers are 3/7, 1/7 and 4/7.
            Dim warikire As Integer = 0
            For d As Integer = 1 To c
                If c Mod d = 0 Then warikire = warikire + 1
            Next
            If warikire = 2 Then sosu = sosu + 1
        Next
        mkota(1) = ""
        mkota(2) = bunsu(gu, n)
        mkota(3) = bunsu(bai, n)
        mkota(4) = bunsu(sosu, n)
        monst(1) = "　1から" + n.ToString() + "までの数字を1つずつ書いた" + n.ToString() + "枚のカードから1枚を引くとき，次の確率を求めなさい。"
        monst(2) = "　偶数のカードを引く確率"
        monst(3) = "　" + k.ToString() + "の倍数のカードを引く確率"
        monst(4) = "　素数のカードを引く確率"
        ' Rows sit 120 px apart from 120 on, with each answer y 50 px below its part.
        itist(1) = 0
        itist(2) = 120
        itist(3) = 240
        itist(4) = 360
        itist(5) = 170
        itist(6) = 290
        itist(7) = 410
    End Sub

    ''' <summary>
    ''' n steps, n from 3 to 8, climbed 1 or 2 at a time: the ways are listed and counted, and the
    ''' 値表示 list shows them. mkota(2) keeps n for Zukei2.
    ''' </summary>
    Sub kakuritu35()
        syoki()
        Button10.Show()
        ' n is 3 to 8. With moves of 1 or 2 this gives 3 to 34 ways, all shown in the list joined
        ' by " / ".
        Dim n As Integer = rnd.Next(3, 9)
        Dim ways As New List(Of String)
        noboru(n, 2, "", ways)
        RichTextBox1.Text = String.Join(" / ", ways)
        ' The only answer goes in mkota(1). mkota(2) holds n as digits because mon parses it for
        ' the staircase, and mkota(3) and mkota(4) are blanked.
        mkota(1) = ways.Count.ToString() + "通り"
        mkota(2) = n.ToString()
        mkota(3) = ""
        mkota(4) = ""
        monst(1) = "　下の図のような" + n.ToString() + "段の階段を，1段または2段ずつ上るとき，上り方は何通りあるか求めなさい。"
        ' Only itist(1) and itist(5) are set. The other entries keep what the previous generator
        ' left, and mon copies them as well.
        itist(1) = 0
        itist(5) = 420
    End Sub

    ''' <summary>
    ''' A bag of a red, b white and c blue balls, 1 to 5 each: one ball is red with probability
    ''' a/(a+b+c).
    ''' </summary>
    Sub kakuritu36()
        syoki()
        ' Each count is 1 to 5, so the total is 3 to 15. For a = 2, b = 3 and c = 1, the answer is
        ' 2/6, written #1/3#.
        Dim a As Integer = rnd.Next(1, 6)
        Dim b As Integer = rnd.Next(1, 6)
        Dim c As Integer = rnd.Next(1, 6)
        mkota(1) = bunsu(a, a + b + c)
        monst(1) = "　袋の中に赤玉" + a.ToString() + "個，白玉" + b.ToString() + "個，青玉" + c.ToString() + "個が入っている。この中から1個取り出すとき，赤玉である確率を求めなさい。"
        itist(1) = 0
        itist(5) = 150
    End Sub

    ''' <summary>
    ''' The layout of each problem type, as the selection sheets read za: "1" heading and parts
    ''' (1)-(3), "3" heading and one answer, "4" street grid, "5" stairs, "6" grid with Ａ, each of
    ''' the figures with one answer. Form34 and Form35 read it too.
    ''' </summary>
    Public Const zakei As String = "111153"

    ''' <summary>
    ''' Makes one variant of problem type t into monst, mkota and itist.
    ''' </summary>
    Sub kakuritu(t As Integer)
        ' A t outside 1 to 6 matches no case and leaves monst, mkota and itist as they were.
        Select Case t
            Case 1
                kakuritu31()
            Case 2
                kakuritu32()
            Case 3
                kakuritu33()
            Case 4
                kakuritu34()
            Case 5
                kakuritu35()
            Case 6
                kakuritu36()
        End Select
    End Sub

    ''' <summary>
    ''' Builds a six-variant set of problem type t and previews the last variant. A variant whose
    ''' texts repeat an earlier one of the set is drawn again, up to 50 times, since some types have
    ''' only a few different texts.
    ''' </summary>
    Sub mon(t As Integer)
        ' Recorded for Button7 and Button8, which read it later.
        monnum = t
        ' Blanks the answer panel so that answers from an earlier set do not stand beside the new
        ' preview.
        g3.FillRectangle(Brushes.White, 0, 0, 300, 600)
        PictureBox3.Image = img3
        Dim seen As New List(Of String)
        For v As Integer = 1 To 6
            Dim dd As String = ""
            ' Up to 50 draws per variant. If every draw repeats an earlier text, the last one is
            ' kept anyway. kakuritu31 has only three headings (n = 2, 3, 4), so three of its six
            ' variants are repeats.
            For k As Integer = 1 To 50
                kakuritu(t)
                ' The key joins all four texts, so variants whose parts differ only in their
                ' numbers count as different.
                dd = monst(1) + "/" + monst(2) + "/" + monst(3) + "/" + monst(4)
                If Not seen.Contains(dd) Then Exit For
            Next
            ' Added even when it is a repeat; seen serves only this check.
            seen.Add(dd)
            mondai(v) = monst(1)
            monkotas(v) = mkota(1)
            For j As Integer = 1 To 3
                mondai(10 * j + v) = monst(j + 1)
                monkotas(10 * j + v) = mkota(j + 1)
            Next
        Next
        ' Positions come from the last run. Each generator writes the same values on every run, so
        ' they fit all six variants.
        For i As Integer = 1 To 7
            moniti(i) = itist(i)
        Next
        ' Clears the 600 by 600 area at the origin of img before the new preview.
        g.FillRectangle(Brushes.White, 0, 0, 600, 600)
        ' Layout "5" draws the staircase first, from the n kept in mkota(2), so the text lands on
        ' top of it.
        If zakei(t - 1) = "5" Then
            Zukei2(Integer.Parse(mkota(2)))
            g.DrawImage(pic, 0, 0)
        End If
        ' Problem number in full-width digits, such as ３., 13 px down so it sits level with
        ' gyou2's first line, which starts 12 px below the row top.
        g.DrawString(StrConv(t.ToString(), VbStrConv.Wide) + ".", fnt, Brushes.Black, 0, itist(1) + 13)
        ' The heading starts at x = 20 with 20 full-width characters per line. The parts start at
        ' x = 50 with 18, after their (j) labels.
        gyou2(20, itist(1), monst(1), 20)
        If zakei(t - 1) = "1" Then
            For j As Integer = 1 To 3
                g.DrawString("(" + j.ToString() + ")", fnt, Brushes.Black, 20, itist(j + 1) + 13)
                gyou2(50, itist(j + 1), monst(j + 1), 18)
            Next
        End If
        PictureBox1.Image = img
    End Sub

    ''' <summary>
    ''' Each of Button1 to Button6 builds and previews a set of its own type.
    ''' </summary>
    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        mon(1)
    End Sub

    Private Sub Button2_Click(sender As Object, e As EventArgs) Handles Button2.Click
        mon(2)
    End Sub

    Private Sub Button3_Click(sender As Object, e As EventArgs) Handles Button3.Click
        mon(3)
    End Sub

    Private Sub Button4_Click(sender As Object, e As EventArgs) Handles Button4.Click
        mon(4)
    End Sub

    Private Sub Button5_Click(sender As Object, e As EventArgs) Handles Button5.Click
        mon(5)
    End Sub

    Private Sub Button6_Click(sender As Object, e As EventArgs) Handles Button6.Click
        mon(6)
    End Sub

    ''' <summary>
    ''' Regenerates the current problem's set, then reopens Form32 and Form33.
    ''' </summary>
    Private Sub Button8_Click(sender As Object, e As EventArgs) Handles Button8.Click
        ' monnum is 0 until a type button has run.
        If monnum = 0 Then
            MessageBox.Show("問題が選ばれていません。", "エラー", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Exit Sub
        End If
        mon(monnum)
        ' Closing each form and showing it again brings it up anew after the set has changed.
        Form32.Close()
        Form32.Show()
        Form33.Close()
        Form33.Show()
    End Sub

    ''' <summary>
    ''' Writes the answers of the previewed variant: (1)-(3), or the one answer.
    ''' </summary>
    Private Sub Button7_Click(sender As Object, e As EventArgs) Handles Button7.Click
        ' Clears the left 230 px of the 300 px answer canvas. Part rows are 60 px apart from y =
        ' 20; for 3 coins, row 1 reads (1) followed by the fraction 1/8.
        g3.FillRectangle(Brushes.White, 0, 0, 230, 600)
        ' With monnum at 0, nothing is drawn and the blank canvas is shown.
        If monnum > 0 AndAlso zakei(monnum - 1) = "1" Then
            gyou23(0, 20, "(1)" + mkota(2), 18)
            gyou23(0, 20 + 1 * 60, "(2)" + mkota(3), 18)
            gyou23(0, 20 + 2 * 60, "(3)" + mkota(4), 18)
        ElseIf monnum > 0 Then
            gyou23(0, 20, mkota(1), 18)
        End If
        PictureBox3.Image = img3
    End Sub

    Private Sub PictureBox1_MouseClick(sender As Object, e As MouseEventArgs) Handles PictureBox1.MouseClick
        ' Asks before copying the preview bitmap to the clipboard. SetDataObject with True keeps
        ' the data after the program exits.
        Dim r As DialogResult = MessageBox.Show("クリックボードにコピーしますか？", "", MessageBoxButtons.YesNo, MessageBoxIcon.Information)

        'メッセージボックスを表示する
        'クリックボードにコピーする
        If (r = System.Windows.Forms.DialogResult.Yes) Then
            With PictureBox1
                If Not (.Image Is Nothing) Then
                    Clipboard.SetDataObject(.Image, True)
                End If
            End With
            MessageBox.Show("クリックボードにコピーしました。")
        End If
    End Sub

    ''' <summary>
    ''' Works like the PictureBox1 handler, for the answer bitmap.
    ''' </summary>
    Private Sub PictureBox3_MouseClick(sender As Object, e As MouseEventArgs) Handles PictureBox3.MouseClick
        Dim r As DialogResult = MessageBox.Show("クリックボードにコピーしますか？", "", MessageBoxButtons.YesNo, MessageBoxIcon.Information)

        'メッセージボックスを表示する
        'クリックボードにコピーする
        If (r = System.Windows.Forms.DialogResult.Yes) Then
            With PictureBox3
                If Not (.Image Is Nothing) Then
                    Clipboard.SetDataObject(.Image, True)
                End If
            End With
            MessageBox.Show("クリックボードにコピーしました。")
        End If
    End Sub

    ''' <summary>
    ''' Closing this form also closes the two forms that Button8 opens.
    ''' </summary>
    Private Sub Form31_Closed(sender As Object, e As EventArgs) Handles MyBase.Closed
        Form32.Close()
        Form33.Close()
    End Sub

    ''' <summary>
    ''' True while the value list is shown. syoki sets it back to False along with the window
    ''' height.
    ''' </summary>
    Dim b10 As Boolean
    Private Sub Button10_Click(sender As Object, e As EventArgs) Handles Button10.Click
        If b10 = False Then
            ' Growing the window to 998 by 803 brings RichTextBox1 into view. Collapsing restores
            ' only the height, so the width stays at 998.
            Me.Width = 998
            Me.Height = 803
            RichTextBox1.Show()
            Button10.Text = "値非表示"
            b10 = True
        Else
            Me.Height = 655
            RichTextBox1.Hide()
            Button10.Text = "値表示"
            b10 = False
        End If
    End Sub

    ''' <summary>
    ''' Starts with the list and Button10 hidden until a type that lists cases shows them.
    ''' </summary>
    Private Sub Form31_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        syoki()
    End Sub

    Private Sub Button9_Click(sender As Object, e As EventArgs) Handles Button9.Click
        ' Button9 and Button11 reopen Form35 and Form34 the same way Button8 reopens its forms.
        Form35.Close()
        Form35.Show()
    End Sub

    Private Sub Button11_Click(sender As Object, e As EventArgs) Handles Button11.Click
        Form34.Close()
        Form34.Show()
    End Sub
End Class
