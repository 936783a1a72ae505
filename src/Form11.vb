''' <summary>
''' Generates randomized counting-problem worksheets in Japanese and renders them as bitmaps. The
''' problem types are the product rule, powers, permutations, combinations and arrangements of digit
''' cards. A button calls one of mon1 to mon6, and that routine calls the matching kakuritu11 to
''' kakuritu16 generator repeatedly. Each generator fills the shared monst (question text), mkota
''' (answers) and itist (vertical positions) arrays, and the mon routine files distinct variants
''' into mondai and monkotas at offsets 1–6, 11–16, 21–26 and 31–36. The last generated set is drawn
''' into img by gyou2, a small typesetter that turns marker characters into fractions, roots and
''' exponents. Button7 then draws that set's answers into img3 with gyou23, so it needs monnum and
''' mkota set by an earlier mon call.
''' </summary>
Public Class Form11
    Public canvas As New Bitmap(1300, 1935)
    Public gc As Graphics = Graphics.FromImage(canvas)
    Public kotacan1 As Bitmap = New Bitmap(600, 600)
    Dim gc1 As Graphics = Graphics.FromImage(kotacan1)
    Public g4can1 As Bitmap = New Bitmap(600, 50)
    Dim g4c1 As Graphics = Graphics.FromImage(g4can1)

    ''' <summary>
    ''' Question page: gyou2, gkakko and every mon routine draw into this bitmap through g, and
    ''' PictureBox1 shows it. The mon routines clear only its left 600 by 600 area.
    ''' </summary>
    Dim img As New Bitmap(1300, 600)
    Dim g As Graphics = Graphics.FromImage(img)
    Dim img2 As New Bitmap(600, 600)
    Dim g2 As Graphics = Graphics.FromImage(img2)
    ''' <summary>
    ''' Answer panel shown in PictureBox3. g3 is the target of gyou23 and kakko. Every kakuritu
    ''' generator wipes it, so answers from an earlier set do not stay beside new questions.
    ''' </summary>
    Dim img3 As New Bitmap(300, 600)
    Dim g3 As Graphics = Graphics.FromImage(img3)
    Dim img4 As New Bitmap(600, 600)
    Dim g4 As Graphics = Graphics.FromImage(img4)

    Dim pic As New Bitmap(600, 600)
    Dim pg As Graphics = Graphics.FromImage(pic)

    ''' <summary>
    ''' fnt is the body font for Japanese text and digits. fntcc is the italic face for lowercase
    ''' letters and fntt the small face for exponents. fntc is the large face that kakko stretches
    ''' into braces.
    ''' </summary>
    Dim fntcm As New Font("Times New Roman", 23)
    Dim fnts As New Font("ＭＳ Ｐ明朝", 16)
    Dim fnt As New Font("ＭＳ 明朝", 20)
    Dim fntn As New Font("ＭＳ 明朝", 20, FontStyle.Bold)
    Dim fnti As New Font("ＭＳ 明朝", 20, FontStyle.Italic)
    Dim fntc As New Font("Times New Roman", 26)
    Dim fntcc As New Font("Times New Roman", 22, FontStyle.Italic)
    Dim fntg As New Font("ＭＳ 明朝", 16)
    Dim fntgi As New Font("ＭＳ 明朝", 16, FontStyle.Italic)
    Dim fntge As New Font("Times New Roman", 16, FontStyle.Italic)
    Dim fnt1 As New Font("ＭＳ Ｐゴシック", 20)
    Dim fntt As New Font("ＭＳ Ｐゴシック", 12)
    Dim fnte As New Font("Times New Roman", 32, FontStyle.Italic)

    ''' <summary>
    ''' pen1b draws every fraction bar, root overline and arc in the two typesetters.
    ''' </summary>
    Dim pen1b As New Pen(Color.Black, 1)
    Dim pen2b As New Pen(Color.Black, 2)
    Dim pen3b As New Pen(Color.Black, 3)
    Dim pen4b As New Pen(Color.Black, 4)
    Dim hpen As New Pen(Color.Black, 1)
    Dim npen As New Pen(Color.Black, 1)
    Dim pen1r As New Pen(Color.Red, 1)

    ''' <summary>
    ''' One Random is shared by all generators, so the retry loops in the mon routines keep getting
    ''' fresh values from call to call.
    ''' </summary>
    Dim rnd As New Random

    ''' <summary>
    ''' Copy of itist(1..7), taken by each mon routine.
    ''' </summary>
    Public moniti(100) As Integer
    ''' <summary>
    ''' Answer strings, filed at the same index as their question text in mondai.
    ''' </summary>
    Public monkotas(100) As String
    ''' <summary>
    ''' Slots 1–6 hold the heading text. Slots 11–16, 21–26 and 31–36 hold the six variants of
    ''' sub-questions (1), (2) and (3).
    ''' </summary>
    Public mondai(120) As String
    ''' <summary>
    ''' Problem set of the last mon call, 1 to 6; it stays 0 until one runs. Button8 and Button7
    ''' branch on it.
    ''' </summary>
    Public monnum As Integer
    Public dai As String
    Public kota As String
    Public dai1 As String
    Public dai2 As String
    Public zan1 As String
    Public zan2 As String
    Public za(100) As String
    ''' <summary>
    ''' Indices 2 to 4 hold the answers to sub-questions (1) to (3) of the latest generator call,
    ''' each ending in 通り. Indices 0 and 1 are never set.
    ''' </summary>
    Public mkota(4) As String
    ''' <summary>
    ''' monst(1) is the heading and monst(2..4) the three sub-questions, all written in the markup
    ''' that gyou2 reads.
    ''' </summary>
    Public monst(4) As String
    ''' <summary>
    ''' itist(1..4) is the top y of the heading and of the three sub-questions on the question page.
    ''' itist(5..7) are only passed on through moniti.
    ''' </summary>
    Public itist(8) As Integer

    ''' <summary>
    ''' Counts bytes in Shift_JIS so the typesetters can tell half-width characters (1 byte) from
    ''' full-width ones (2 bytes). For example "a" gives 1 and "通" gives 2, so Length equals LenB
    ''' only for all half-width text.
    ''' </summary>
    Public Shared Function LenB(ByVal stTarget As String) As Integer
        Return System.Text.Encoding.GetEncoding("Shift_JIS").GetByteCount(stTarget)
        '日本語=2, 半角英数=1
    End Function

    ''' <summary>
    ''' Returns the last iLength characters. A length past the end returns the whole string, a
    ''' negative length makes Substring throw, and a Nothing argument throws on .Length.
    ''' </summary>
    Shared Function sRight(ByVal stTarget As String, ByVal iLength As Integer) As String
        If iLength > stTarget.Length Then
            Return stTarget
        Else
            Return stTarget.Substring(stTarget.Length - iLength)
        End If
    End Function

    ''' <summary>
    ''' Returns the first iLength characters, with the same edge cases as sRight.
    ''' </summary>
    Shared Function sLeft(ByVal stTarget As String, ByVal iLength As Integer) As String
        If iLength > stTarget.Length Then
            Return stTarget
        Else
            Return stTarget.Substring(0, iLength)
        End If
    End Function

    ''' <summary>
    ''' Renders "{" in the large font into a white 30 by 60 scratch bitmap. It then stretches the
    ''' bitmap onto the answer panel at width 30 and height bai, so the brace can span several
    ''' lines. The -10 and -13 offsets line the glyph up with text drawn at (xx, yy).
    ''' </summary>
    Sub kakko(xx As Integer, yy As Integer, bai As Integer)
        Dim img As New Bitmap(30, 60)
        Dim g As Graphics = Graphics.FromImage(img)
        g.FillRectangle(Brushes.White, 0, 0, 30, 60)
        g.DrawString("{", fntc, Brushes.Black, 0, 0)
        g3.DrawImage(img, xx - 10, yy - 13, 30, bai)
        g.Dispose()
        img.Dispose()
    End Sub

    ''' <summary>
    ''' Draws the same stretched brace as kakko, but on the question page. Me.g is needed there
    ''' because the local g names the scratch bitmap's Graphics.
    ''' </summary>
    Sub gkakko(xx As Integer, yy As Integer, bai As Integer)
        Dim img As New Bitmap(30, 60)
        Dim g As Graphics = Graphics.FromImage(img)
        g.FillRectangle(Brushes.White, 0, 0, 30, 60)
        g.DrawString("{", fntc, Brushes.Black, 0, 0)
        Me.g.DrawImage(img, xx - 10, yy - 13, 30, bai)
        g.Dispose()
        img.Dispose()
    End Sub

    ''' <summary>
    ''' Typesets st at (xx, yy) on the question page with line wrapping. Each pass looks only at the
    ''' first character of st. It draws that character, advances the pen offset i in pixels and the
    ''' width tally count (1 per half-width unit, 2 per full-width character), then strips it.
    ''' Marker characters expand into italic letters, small exponents, roots, arcs, fractions and
    ''' tall brackets. su sets the line width: a line wraps after 2*su units or 27*su pixels.
    ''' </summary>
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

        ' Line pitch: each wrap moves down 40 px.
        y = 40
        ' Text sits 12 px below the given y, which is why callers place labels at y + 13.
        yy += 12
        i = 0
        count = 0
        Dim ln As Integer = st.Length
        ' The pass count is fixed from the original length. Marker branches that swallow a whole
        ' span pad st with spaces so it never runs empty before the loop ends. Without the
        ' padding, the Remove at the bottom would throw on an empty string. The padding spaces
        ' draw as blanks.
        For ii As Integer = 1 To ln
            ' Þ and Ý turn moveset on and off without drawing or moving the pen. moveset only
            ' lowers later fraction denominators by 4 px.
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
                ' ~ draws a small 3 level with the text line, taking 12 px and one unit.
                g.DrawString("3", fntt, Brushes.Black, xx + i + 3, yy)
                i = i + 12
                count = count + 1
            ElseIf Microsoft.VisualBasic.Left(st, 1) = "¡" Then
                ' ¡ draws a small 4 the same way as ~.
                g.DrawString("4", fntt, Brushes.Black, xx + i + 3, yy)
                i = i + 12
                count = count + 1
            ElseIf Microsoft.VisualBasic.Left(st, 1) = "Í" Then
                ' Bracket markers draw their glyph into the 50 by 100 scratch bitmap, cleared to
                ' white so the previous bracket is gone. The bitmap is then stretched to 50 by
                ' 200, doubling its height so it can enclose a fraction.
                ig.FillRectangle(Brushes.White, 0, 0, 50, 100)
                ig.DrawString("(", fnt, Brushes.Black, -7, 0)
                g.DrawImage(img, xx + i + 5, yy - 12, 50, 200)
                i = i + 11
                count = count + 1
            ElseIf Microsoft.VisualBasic.Left(st, 1) = "Ì" Then
                ig.FillRectangle(Brushes.White, 0, 0, 50, 100)
                ig.DrawString(")", fnt, Brushes.Black, -4, 0)
                g.DrawImage(img, xx + i + 3, yy - 12, 50, 200)
                ' Closing brackets advance 12 px, opening ones 11 px.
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
                ' & span: the text up to the next & is drawn after a root sign with an overline.
                ' After the opening marker is dropped, ppos finds the closing marker and ss takes
                ' the radicand.
                st = st.Remove(0, 1) + "   "
                ppos = st.IndexOf("&")
                ss = Microsoft.VisualBasic.Left(st, ppos)
                ss1 = ""
                For ks As Integer = 1 To ss.Length + 2
                    ss1 = ss1 + " "
                Next
                ' st is cut back to start at the closing &, which the bottom Remove drops.
                ' ss.Length + 2 spaces are added to keep the length up.
                st = st.Remove(0, ppos) + ss1
                g.DrawString("√", fnt, Brushes.Black, xx + i + 3, yy)
                g.DrawString(ss, fnt, Brushes.Black, xx + i + 3 + 19, yy)
                ' Example: ss = "3" advances i by 40 and count by 2, and the overline covers the
                ' last 16 px, over the radicand.
                i = i + ss.Length * 16 + 24
                count = count + ss.Length + 1
                g.DrawLine(pen1b, xx + i - ss.Length * 16, yy + 1, xx + i, yy + 1)
            ElseIf Microsoft.VisualBasic.Left(st, 1) = "@" Then
                ' @ span: the enclosed text is drawn as one run at 16 px per character. The wrap
                ' test only runs after the whole run, so the run stays on one line.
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
                ' ¢ span: drawn like @, then marked with an arc.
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
                ' The arc is 24 by 10 px, starts at 185 degrees and sweeps 170, which is the upper
                ' half in screen coordinates. Its left edge is len*8 + 8 px back from the pen,
                ' roughly over the run's middle. For ss = "AB", i grew by 32 and the arc starts 24
                ' px back.
                g.DrawArc(pen1b, xx + i - ss.Length * 8 - 8, yy - 2, 24, 10, 185, 170)
            ElseIf Microsoft.VisualBasic.Left(st, 1) = "Æ" Then
                ' Æ stacks + over - to form a plus-minus sign in a 17 px cell.
                g.DrawString("+", fnt, Brushes.Black, xx + i + 3, yy - 2)
                g.DrawString("-", fnt, Brushes.Black, xx + i + 3, yy + 8)
                i = i + 17
                count = count + 1
            ElseIf Microsoft.VisualBasic.Left(st, 1) = "^" Then
                ' ^ draws a small 2 level with the text line.
                g.DrawString("2", fntt, Brushes.Black, xx + i + 3, yy)
                i = i + 12
                count = count + 1
            ElseIf Microsoft.VisualBasic.Left(st, 1) = "Ò" Then
                ' Ò and Ó draw a small 2 or 3 raised 12 px above the text line.
                g.DrawString("2", fntt, Brushes.Black, xx + i + 3, yy - 12)
                i = i + 12
                count = count + 1
            ElseIf Microsoft.VisualBasic.Left(st, 1) = "Ó" Then
                g.DrawString("3", fntt, Brushes.Black, xx + i + 3, yy - 12)
                i = i + 12
                count = count + 1
            ElseIf Microsoft.VisualBasic.Left(st, 1) = "#" Then
                ' Fraction marker #num/den#. ss1 takes the numerator up to "/" and ss2 the
                ' denominator up to the closing #. st is left starting at the closing #, which the
                ' bottom Remove drops. The spaces added at each cut keep the string long enough
                ' for the remaining passes.
                st = st.Remove(0, 1) + "  "
                pos = st.IndexOf("/")
                ss1 = Microsoft.VisualBasic.Left(st, pos)
                st = st.Remove(0, pos + 1) + "                   　  "
                pos = st.IndexOf("#")
                ss2 = Microsoft.VisualBasic.Left(st, pos)
                st = st.Remove(0, pos) + "                    　 "
                ' A 2 px gap comes before every fraction.
                i = i + 2
                ' A numerator of exactly "0" prints just 0. A denominator of "1" prints the
                ' numerator inline at 15 px per character. No bar is drawn in either case.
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
                        ' Denominator longer: xhihuku shifts the numerator right by 7 px per extra
                        ' character to centre it. For 1/10, xhihuku is 7. The numerator sits 12 px
                        ' above the text line and the denominator 23 px below that.
                        If ss1.ToString.Length < ss2.ToString.Length Then
                            xhihuku = (ss2.ToString.Length - ss1.ToString.Length) * 7
                            x = xx + i + 5
                            lastx = 0
                            frs = 0
                            k = 0
                            overh = 0
                            imax = 0
                            For j As Integer = 0 To ss1.Length - 1
                                ' A root sign in the numerator sets several values. frs marks
                                ' where its overline begins. lastx = 6 flags that a root is
                                ' present and widens the bar. overh = 2 nudges the denominator
                                ' right. xr records where the radicand starts.
                                If ss1.Substring(j, 1) = "√" Then
                                    g.DrawString("√", fnt, Brushes.Black, x + xhihuku, yy - 12)
                                    frs = x + 15 + 5
                                    x = x + 15 + 2
                                    lastx = 6
                                    overh = 2
                                    xr = x
                                    ' len1 counts the characters from the first root sign to the
                                    ' end of the numerator.
                                    len1 = ss1.Length - ss1.IndexOf("√")
                                ElseIf ss1.Substring(j, 1) = "Æ" Then
                                    g.DrawString("+", fnt, Brushes.Black, x + xhihuku, yy - 14)
                                    g.DrawString("-", fnt, Brushes.Black, x + xhihuku, yy - 4)
                                    x = x + 14
                                Else
                                    ' ^ in the numerator is a small 2 taking 10 px. Other
                                    ' characters take 14 px, with lowercase letters in italic.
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
                                ' After a root, a + or - ends the radicand. imax is set 5 px into
                                ' that sign's cell so the overline stops there; for √3+1 the bar
                                ' covers the 3 and ends just inside the +.
                                If lastx = 6 Then
                                    If ss1.Substring(j, 1) = "+" Or ss1.Substring(j, 1) = "-" Then
                                        imax = x + 5 - 14
                                    End If
                                End If
                            Next
                            If ss1.IndexOf("√") >= 0 Then
                                ' The overline runs from just after the root to imax when a sign
                                ' cut it short. Otherwise it runs 15 px per character of len1,
                                ' less 7. Both ends are shifted by xhihuku like the numerator;
                                ' with len1 = 2 the bar is 23 px.
                                g.DrawLine(pen1b, xr + xhihuku, yy - 11, If(imax > 0, imax + xhihuku, xr + xhihuku + 15 * len1 - 7), yy - 11)
                            End If
                            ' Vertical offset of the denominator below the numerator.
                            shita = 23
                            ' Denominator characters are laid on a fixed 15 px grid from the
                            ' fraction's left edge. They need no centring here because the
                            ' denominator is the longer part.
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
                            ' The bar width follows the denominator: max is 13 px per character
                            ' plus 5. For 1/10, max is 31, the bar is 39 px, the pen advances 43
                            ' px and count grows by 3.
                            max = ss2.ToString.Length * 13 + 5
                            g.DrawLine(pen1b, xx + i + 5, shita + 2 + yy - 12, xx + i + max + 13, shita + 2 + yy - 12)
                            i = i + max + 7 + 5
                            count = count + ss2.ToString.Length + 1
                        Else
                            ' Numerator at least as long: xhihuku now shifts the denominator right
                            ' instead, and overh adds 2 px more when a root is present.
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
                            ' With a root, the overline runs from frs to the end of the numerator
                            ' (x + 5). It stops at imax instead when a + or - inside the root came
                            ' earlier.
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
                            ' max is 14 px per numerator character plus 5, and the bar and the pen
                            ' step both grow by lastx (6 with a root). Example 12/5: xhihuku 7,
                            ' max 33, bar from 5 to 40 px, i grows by 40 and count by 3.
                            max = ss1.ToString.Length * 14 + 5
                            g.DrawLine(pen1b, xx + i + 5, shita + 2 + yy - 12, xx + i + max + 7 + lastx, shita + 2 + yy - 12)
                            i = i + max + 7 + 5 + lastx - 5
                            count = count + ss1.ToString.Length + 1
                        End If
                    End If
                End If
            Else
                ' Any other character is drawn in the body font. If its Shift_JIS byte count
                ' equals its length it is half-width: 14 px and 1 unit. Otherwise it is
                ' full-width: 28 px and 2 units, except that ° is given only 12 px.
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
            ' The wrap test runs after each character. With su = 18, a line ends after 36 units
            ' (18 full-width characters) or once the pen passes 486 px.
            If count >= (su * 2) Or i > (27 * su) Then
                ' A full stop or comma that would start the next line is drawn at the end of this
                ' one instead.
                If Mid(st, 2, 1) = "。" Or Mid(st, 2, 1) = "，" Or Mid(st, 2, 1) = "," Or Mid(st, 2, 1) = "｡" Then
                    g.DrawString(Mid(st, 2, 1), fnt, Brushes.Black, xx + i, yy)
                    ' Removing the current character here makes the punctuation the first
                    ' character, which the bottom Remove then drops. The added space keeps the
                    ' length unchanged.
                    st = st + " "
                    st = st.Remove(0, 1)
                End If
                lastx = i
                count = 0
                ' The next line starts 40 px lower, with the pen back at the left margin and the
                ' unit tally cleared.
                yy = yy + y
                i = 0
            End If
            st = st.Remove(0, 1)
        Next
        ' The scratch bitmap used for brackets is freed only after the loop, because each bracket
        ' branch redraws into it.
        ig.Dispose()
        img.Dispose()
    End Sub

    ''' <summary>
    ''' Typesets text onto the answer panel through g3, with the same per-character loop, markers,
    ''' widths and wrap rule as gyou2. Unlike gyou2 it has no Þ/Ý switch and no ß/á roots in
    ''' denominators. It pads more spaces at each fraction cut. A numerator ^ sits 2 px lower when
    ''' the denominator is longer.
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
        ' One character of st is consumed per pass, and span padding keeps st from running empty
        ' before the fixed pass count ends.
        For ii As Integer = 1 To st.Length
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
                ' & span: radicand drawn after a root sign with an overline over its last
                ' ss.Length * 16 px, as in gyou2.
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
                st = st.Remove(0, 1) + "  "
                pos = st.IndexOf("/")
                ss1 = Microsoft.VisualBasic.Left(st, pos)
                ' The padding is longer than gyou2's at each fraction cut. The extra spaces only
                ' add blank passes after the text.
                st = st.Remove(0, pos + 1) + "                                       　  "
                pos = st.IndexOf("#")
                ss2 = Microsoft.VisualBasic.Left(st, pos)
                st = st.Remove(0, pos) + "                                    　 "

                i = i + 2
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
                        ' Denominator longer: the numerator is centred with 7 px per extra
                        ' character, exactly as on the question page.
                        If ss1.ToString.Length < ss2.ToString.Length Then
                            xhihuku = (ss2.ToString.Length - ss1.ToString.Length) * 7
                            x = xx + i + 5
                            lastx = 0
                            frs = 0
                            k = 0
                            overh = 0
                            imax = 0
                            For j As Integer = 0 To ss1.Length - 1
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
                            max = ss2.ToString.Length * 13 + 5
                            g3.DrawLine(pen1b, xx + i + 5, shita + 2 + yy - 12, xx + i + max + 13, shita + 2 + yy - 12)
                            i = i + max + 7 + 5
                            count = count + ss2.ToString.Length + 1
                        Else
                            ' Numerator at least as long: the denominator is shifted right
                            ' instead, with 2 px more after a root.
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
            ' Button7 calls this with su = 18, so an answer line wraps after 36 units or 486 px.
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
            st = st.Remove(0, 1)
        Next
        ig.Dispose()
        img.Dispose()
    End Sub

    ''' <summary>
    ''' Resets the form to its compact state before each new problem. It empties and hides the value
    ''' list, sets the height to 655, hides Button10 and resets its caption and the b10 flag. Only
    ''' kakuritu14 to kakuritu16, which call Button10.Show afterwards, offer the value list.
    ''' </summary>
    Sub syoki()
        RichTextBox1.Text = ""
        RichTextBox1.Hide()
        Me.Height = 655
        Button10.Hide()
        Button10.Text = "値表示"
        b10 = False
    End Sub

    ''' <summary>
    ''' Computes a!/(a-b)!, the number of ordered ways to pick b of a. Both factorials are formed in
    ''' full in Integer, so a must stay at 12 or below; 13! is past Integer.MaxValue. The / division
    ''' is floating point and is converted back to Integer. Example permu(5,2) = 120/6 = 20, and
    ''' permu(a,a) = a!. Returns 0 when b &gt; a.
    ''' </summary>
    Function permu(ByVal a As Integer, ByVal b As Integer) As Integer 'a個から重複なくb個取る場合
        Dim ans, x, y As Integer
        If a < b Then
            permu = 0
            Exit Function
        End If
        ans = 1
        For i As Integer = 1 To a
            ans = ans * i
        Next
        y = 1
        For i As Integer = 1 To (a - b)
            y = y * i
        Next
        x = ans / y
        permu = x
    End Function

    ''' <summary>
    ''' Computes a!/(b!(a-b)!) by the same full-factorial method, with the same limit of 12 for a.
    ''' Example combi(6,3) = 720/6/6 = 20. Returns 0 when b &gt; a.
    ''' </summary>
    Function combi(ByVal a As Integer, ByVal b As Integer) As Integer 'a個からb個取るときの組み合わせの数
        Dim ans, x, y, z As Integer
        If a < b Then
            combi = 0
            Exit Function
        End If
        ans = 1
        For i As Integer = 1 To a
            ans = ans * i
        Next
        x = 1
        For i As Integer = 1 To b
            x = x * i
        Next
        y = 1
        For i As Integer = 1 To (a - b)
            y = y * i
        Next
        z = ans / x / y
        combi = z
    End Function

    ''' <summary>
    ''' Builds problem set 1, three product-rule counts: d coins give 2^d outcomes, e players of
    ''' rock-paper-scissors give 3^e, and a red and b blue cards give a*b pairs. The card question
    ''' is in monst(4) and mkota(4), so it is labelled (3).
    ''' </summary>
    Sub kakuritu11()
        syoki()
        monnum = 1
        ' Clears the answer panel so answers from the previous set vanish with it.
        g3.FillRectangle(Brushes.White, 0, 0, PictureBox3.Width, PictureBox3.Height)
        PictureBox3.Image = img3
        Dim a, b, c, d, e, f, q, k, l, m, n, o, p As Integer
        ' The upper bounds of Next are exclusive: a and b run 3 to 10, d 2 to 9 and e 2 to 8. The
        ' largest answer is 3^8 = 6561.
        a = rnd.Next(3, 11)
        b = rnd.Next(3, 11)
        mkota(4) = (a * b).ToString() + "通り"
        d = rnd.Next(2, 10)
        ' ^ yields a Double, and its ToString prints whole values without a decimal point; 2^9
        ' gives "512".
        mkota(2) = (2 ^ d).ToString() + "通り"
        e = rnd.Next(2, 9)
        mkota(3) = (3 ^ e).ToString() + "通り"
        monst(1) = "　それぞれ何通りあるか求めなさい。"
        monst(4) = "　1から" + a.ToString() + "まで数字を書いた赤いカードと，1から" + b.ToString() + "まで数字を書いた青いカードがある。両方よくきってから，それぞれ1枚を引くとき"
        monst(2) = "　" + d.ToString() + "枚の硬貨を投げるとき"
        monst(3) = "　" + e.ToString() + "人でじゃんけんをしたとき"
        ' Vertical layout of the heading and the three sub-questions on the question page. Entries
        ' 5 to 7 only pass on to moniti.
        itist(1) = 0
        itist(2) = 40
        itist(3) = 190
        itist(4) = 340
        itist(5) = 110
        itist(6) = 260
        itist(7) = 530
    End Sub

    ''' <summary>
    ''' Builds problem set 2, arrangements of numbered cards. Sub-question (1) lays all a cards in a
    ''' row (a!). Sub-question (2) orders e of d cards (d!/(d-e)!). Sub-question (3) orders k of j
    ''' cards followed by l cards (j!/(j-k)! times l!).
    ''' </summary>
    Sub kakuritu12()
        syoki()
        monnum = 2
        g3.FillRectangle(Brushes.White, 0, 0, PictureBox3.Width, PictureBox3.Height)
        PictureBox3.Image = img3
        Dim a, b, c, d, e, f, g, h, i, j, k, l, m, n, o, p, q As Integer
        ' a is 2 to 5, so the first answer is at most 120.
        a = rnd.Next(2, 6)
        b = 1
        For i = 1 To a
            b = b * i
        Next
        mkota(2) = b.ToString() + "通り"
        Dim x, y As Integer
        ' e is drawn below d, so the first draw always ends this loop. d runs 3 to 6.
        Do
            d = rnd.Next(3, 7)
            e = rnd.Next(2, d)
        Loop Until d > e
        f = 1
        For i = 1 To d
            f = f * i
        Next
        h = 1
        For i = 1 To d - e
            h = h * i
        Next
        ' i is reused as the result d!/(d-e)!; for d = 5 and e = 2 it is 120/6 = 20.
        i = f / h
        mkota(3) = i.ToString() + "通り"
        ' k is drawn from 2 up to d - 1, using d from the previous question. j and k are both
        ' redrawn until k is below j.
        Do
            j = rnd.Next(3, 7)
            k = rnd.Next(2, d)
        Loop Until j > k
        l = rnd.Next(2, 4)
        m = 1
        For q = 1 To j
            m = m * q
        Next
        n = 1
        For q = 1 To j - k
            n = n * q
        Next
        o = m / n
        p = 1
        For q = 1 To l
            p = p * q
        Next
        ' q is reused as the product. Example j = 4, k = 2, l = 3: o = 24/2 = 12, p = 6, answer
        ' 72.
        q = p * o
        mkota(4) = q.ToString() + "通り"
        monst(1) = "　それぞれ何通りあるか求めなさい。"
        monst(2) = "　1から" + a.ToString() + "まで数字を書いた" + a.ToString() + "枚のカードを左からすべて並べて数字をつくるとき"
        monst(3) = "　1から" + d.ToString() + "まで数字を書いた" + d.ToString() + "枚のカードから" + e.ToString() + "枚選び左から並べて数字をつくるとき"
        monst(4) = "　1から" + j.ToString() + "まで数字を書いた" + j.ToString() + "枚のカードから" + k.ToString() + "枚，その後ろに異なる数字が書いた" + l.ToString() + "枚のカードをそれぞれ左から並べ数字をつくるとき"
        itist(1) = 0
        itist(2) = 40
        itist(3) = 190
        itist(4) = 380
        itist(5) = 130
        itist(6) = 320
        itist(7) = 550
    End Sub

    ''' <summary>
    ''' Builds problem set 3, tosses of a coins counted by outcome. All coins one face has 1 way,
    ''' exactly one coin showing a face has a ways, and exactly b coins has combi(a, b) ways. The
    ''' face, 表 or 裏, is picked at random per sub-question and does not change the count.
    ''' </summary>
    Sub kakuritu13()
        syoki()
        monnum = 3
        g3.FillRectangle(Brushes.White, 0, 0, PictureBox3.Width, PictureBox3.Height)
        PictureBox3.Image = img3
        Dim a, b, c, d, e, f, g As Integer
        ' a runs 3 to 9, which keeps combi well inside its factorial limit.
        a = rnd.Next(3, 10)
        mkota(2) = "1通り"
        mkota(3) = a.ToString() + "通り"
        ' When a > 3, b stays within 2 to a - 2, so it never repeats the all or exactly-one case.
        ' With a = 3 the range 1 to 1 forces b = 1. Example a = 6: b is 2 to 4, and combi(6, 3) =
        ' 20.
        If a > 3 Then
            b = rnd.Next(2, a - 1)
        Else
            b = rnd.Next(1, a - 1)
        End If
        mkota(4) = combi(a, b).ToString() + "通り"
        Dim x, y, z As String
        ' Next(0, 2) returns 0 or 1, so each face is chosen with even odds.
        If rnd.Next(0, 2) < 1 Then
            x = "表"
        Else
            x = "裏"
        End If
        If rnd.Next(0, 2) < 1 Then
            y = "表"
        Else
            y = "裏"
        End If
        If rnd.Next(0, 2) < 1 Then
            z = "表"
        Else
            z = "裏"
        End If
        monst(1) = "　" + a.ToString() + "枚の硬貨を投げるとき，(1)～(3)はそれぞれ何通りあるか求めなさい。"
        monst(2) = "　硬貨がすべて" + x + "になる"
        monst(3) = "　1枚だけが" + y + "になる"
        monst(4) = "　" + b.ToString() + "枚だけが" + z + "になる"
        itist(1) = 0
        itist(2) = 80
        itist(3) = 200
        itist(4) = 350
        itist(5) = 130
        itist(6) = 270
        itist(7) = 410
    End Sub

    ''' <summary>
    ''' Builds problem set 4. a consecutive digit cards starting at 1 + zahihuku are laid out in
    ''' every order. The answers are counted from that list: the total a!, the evens or the odds,
    ''' and the multiples of c.
    ''' </summary>
    Sub kakuritu14()
        syoki()
        Button10.Show()
        monnum = 4
        g3.FillRectangle(Brushes.White, 0, 0, PictureBox3.Width, PictureBox3.Height)
        PictureBox3.Image = img3
        Dim a, b, c, d, e, f, q, o, p As Integer
        Dim r, s, j, t, zahihuku, no, sg As Integer
        Dim shu(200) As Integer
        Dim ss As String
        ' zahihuku runs 0 to 4, so the largest card is at most 5 + 4 = 9 and every card stays a
        ' single digit.
        zahihuku = rnd.Next(0, 5)
        a = rnd.Next(3, 6)
        ' Nested loops with distinctness checks write every ordering, in ascending order, into
        ' shu(1..a!). For a = 3 and zahihuku = 0 they give 123, 132, 213, 231, 312, 321.
        Select Case a
            Case 3
                j = 1
                For i As Integer = (1 + zahihuku) To (3 + zahihuku)
                    For k As Integer = (1 + zahihuku) To (3 + zahihuku)
                        If k <> i Then
                            For l As Integer = (1 + zahihuku) To (3 + zahihuku)
                                If l <> i And l <> k Then
                                    s = i * 100 + k * 10 + l
                                    shu(j) = s
                                    j = j + 1
                                End If
                            Next
                        End If
                    Next
                Next
                ' c, the divisor in sub-question (3), is 3 to 6 for three or four cards and fixed
                ' at 5 for five.
                c = rnd.Next(3, 7)
            Case 4
                j = 1
                For i As Integer = (1 + zahihuku) To (4 + zahihuku)
                    For k As Integer = (1 + zahihuku) To (4 + zahihuku)
                        If k <> i Then
                            For l As Integer = (1 + zahihuku) To (4 + zahihuku)
                                If l <> i And l <> k Then
                                    For m As Integer = (1 + zahihuku) To (4 + zahihuku)
                                        If m <> i And m <> k And m <> l Then
                                            s = i * 1000 + k * 100 + l * 10 + m
                                            shu(j) = s
                                            j = j + 1
                                        End If
                                    Next
                                End If
                            Next
                        End If
                    Next
                Next
                c = rnd.Next(3, 7)
            Case 5
                j = 1
                For i As Integer = (1 + zahihuku) To (5 + zahihuku)
                    For k As Integer = (1 + zahihuku) To (5 + zahihuku)
                        If k <> i Then
                            For l As Integer = (1 + zahihuku) To (5 + zahihuku)
                                If l <> i And l <> k Then
                                    For m As Integer = (1 + zahihuku) To (5 + zahihuku)
                                        If m <> i And m <> k And m <> l Then
                                            For n As Integer = (1 + zahihuku) To (5 + zahihuku)
                                                If n <> i And n <> k And n <> l And n <> m Then
                                                    s = i * 10000 + k * 1000 + l * 100 + m * 10 + n
                                                    shu(j) = s
                                                    j = j + 1
                                                End If
                                            Next
                                        End If
                                    Next
                                End If
                            Next
                        End If
                    Next
                Next
                c = 5
        End Select
        ' b is a!, so 6, 24 or 120, which fits in shu(200).
        b = permu(a, a)
        mkota(2) = b.ToString() + "通り"
        d = 0
        For i As Integer = 1 To b
            If shu(i) Mod 2 = 0 Then
                d = d + 1
            End If
        Next
        ' The question asks for evens or for odds at random. The odd count is the total minus the
        ' even count d.
        If rnd.Next(0, 2) < 1 Then
            ss = "偶数"
            mkota(3) = d.ToString() + "通り"
        Else
            ss = "奇数"
            mkota(3) = (b - d).ToString() + "通り"
        End If
        ' Example: cards 1, 2, 3 with c = 3. Every arrangement has digit sum 6, so all 6 count.
        e = 0
        For i As Integer = 1 To b
            If shu(i) Mod c = 0 Then
                e = e + 1
            End If
        Next
        mkota(4) = e.ToString() + "通り"
        ' The full list, separated by " / ", is kept in RichTextBox1 for Button10 to reveal.
        RichTextBox1.Text = ""
        For i As Integer = 1 To b
            RichTextBox1.Text = RichTextBox1.Text + shu(i).ToString + " / "
        Next
        monst(1) = "　" + (1 + zahihuku).ToString() + "～" + (a + zahihuku).ToString() + "まで数字が書いているカード" + a.ToString() + "枚について以下の問いに答えなさい。"
        monst(2) = "　" + a.ToString() + "枚のカードを左からすべて並べてできる数字は何通りか求めなさい。"
        monst(3) = "　" + a.ToString() + "枚のカードを左からすべて並べてできる数字で" + ss + "は何通りか求めなさい。"
        monst(4) = "　" + a.ToString() + "枚のカードを左からすべて並べてできる数字で" + c.ToString() + "の倍数は何通りか求めなさい。"
        itist(1) = 0
        itist(2) = 80
        itist(3) = 240
        itist(4) = 400
        itist(5) = 180
        itist(6) = 330
        itist(7) = 550
    End Sub

    ''' <summary>
    ''' Builds problem set 5. Four digit cards from one of 16 fixed sets form 4-digit numbers. The
    ''' generator lists every valid arrangement, then counts the total, the even ones and those
    ''' above a random threshold c.
    ''' </summary>
    Sub kakuritu15()
        syoki()
        Button10.Show()
        monnum = 5
        g3.FillRectangle(Brushes.White, 0, 0, PictureBox3.Width, PictureBox3.Height)
        PictureBox3.Image = img3
        Dim a As String
        Dim b, c, d, e, f, h, i, j, k, l, m, n, o As Integer
        Dim shu(200) As Integer
        Dim s, t As Integer
        Dim su(4) As Integer
        ' Each set holds four different digits, so comparing card values in the loops below is
        ' enough to tell cards apart.
        Select Case rnd.Next(0, 16)
            Case 0
                su(1) = 1
                su(2) = 2
                su(3) = 3
                su(4) = 5
            Case 1
                su(1) = 1
                su(2) = 2
                su(3) = 4
                su(4) = 5
            Case 2
                su(1) = 1
                su(2) = 3
                su(3) = 6
                su(4) = 7
            Case 3
                su(1) = 2
                su(2) = 3
                su(3) = 6
                su(4) = 8
            Case 4
                su(1) = 4
                su(2) = 5
                su(3) = 6
                su(4) = 7
            Case 5
                su(1) = 3
                su(2) = 4
                su(3) = 8
                su(4) = 9
            Case 6
                su(1) = 0
                su(2) = 1
                su(3) = 2
                su(4) = 3
            Case 7
                su(1) = 0
                su(2) = 2
                su(3) = 3
                su(4) = 5
            Case 8
                su(1) = 1
                su(2) = 2
                su(3) = 8
                su(4) = 9
            Case 9
                su(1) = 2
                su(2) = 3
                su(3) = 7
                su(4) = 5
            Case 10
                su(1) = 3
                su(2) = 5
                su(3) = 6
                su(4) = 7
            Case 11
                su(1) = 3
                su(2) = 5
                su(3) = 6
                su(4) = 8
            Case 12
                su(1) = 4
                su(2) = 5
                su(3) = 6
                su(4) = 9
            Case 13
                su(1) = 3
                su(2) = 4
                su(3) = 7
                su(4) = 9
            Case 14
                su(1) = 0
                su(2) = 3
                su(3) = 8
                su(4) = 9
            Case 15
                su(1) = 0
                su(2) = 2
                su(3) = 4
                su(4) = 7
        End Select
        ' The card list as the heading shows it, for example "0,1,2,3".
        a = su(1).ToString() + "," + su(2).ToString() + "," + su(3).ToString() + "," + su(4).ToString()
        ' Permutation loops as in kakuritu14, except that 0 is never put first. A set containing 0
        ' therefore gives 3*3*2*1 = 18 numbers instead of 24. j ends one past the last filled
        ' slot.
        j = 1
        For i = 1 To 4
            If su(i) <> 0 Then
                For k = 1 To 4
                    If su(k) <> su(i) Then
                        For l = 1 To 4
                            If su(l) <> su(i) And su(l) <> su(k) Then
                                For m = 1 To 4
                                    If su(m) <> su(i) And su(m) <> su(k) And su(m) <> su(l) Then
                                        t = su(i) * 1000 + su(k) * 100 + su(l) * 10 + su(m)
                                        shu(j) = t
                                        j = j + 1
                                    End If
                                Next
                            End If
                        Next
                    End If
                Next
            End If
        Next
        ' j - 1 is the number of arrangements written.
        mkota(2) = (j - 1).ToString() + "通り"
        b = 0
        For i = 1 To j - 1
            If shu(i) Mod 2 = 0 Then
                b = b + 1
            End If
        Next
        mkota(3) = b.ToString + "通り"
        ' The threshold takes random digits from the set, repeats allowed, and is redrawn until
        ' its first digit is not 0. Only numbers strictly greater than it are counted.
        Do
            c = su(rnd.Next(1, 5)) * 1000
            c = c + su(rnd.Next(1, 5)) * 100
            c = c + su(rnd.Next(1, 5)) * 10
            c = c + su(rnd.Next(1, 5))
        Loop Until c >= 1000
        e = 0
        For i = 1 To j - 1
            If shu(i) > c Then
                e = e + 1
            End If
        Next
        mkota(4) = e.ToString() + "通り"
        RichTextBox1.Text = ""
        For i = 1 To j - 1
            RichTextBox1.Text = RichTextBox1.Text + shu(i).ToString + " / "
            ' A line break after every tenth number keeps the value list readable.
            If i Mod 10 = 0 Then
                RichTextBox1.Text = RichTextBox1.Text + vbLf
            End If
        Next
        monst(1) = "　" + a + "の数字が書いているカード4枚を使い，左から並べて4桁の数字をつくるとき，次の問いに答えなさい。"
        monst(2) = "　４桁の数字は何通りつくることができるか求めなさい。"
        monst(3) = "　偶数は何通りか求めなさい。"
        monst(4) = "　" + c.ToString() + "より大きい数字は何通りか求めなさい。"
        itist(1) = 0
        itist(2) = 120
        itist(3) = 300
        itist(4) = 440
        itist(5) = 230
        itist(6) = 370
        itist(7) = 550
    End Sub

    ''' <summary>
    ''' Builds problem set 6, like set 5 except that card su(2) is replaced by a copy of yubi. The
    ''' heading may then show the same digit twice, and equal numbers must be counted once.
    ''' </summary>
    Sub kakuritu16()
        syoki()
        Button10.Show()
        monnum = 6
        g3.FillRectangle(Brushes.White, 0, 0, PictureBox3.Width, PictureBox3.Height)
        PictureBox3.Image = img3
        Dim a As String
        Dim b, c, d, e, f, h, i, j, k, l, m, n, o As Integer
        Dim shu(30) As Integer
        Dim s, t As Integer
        Dim su(4) As Integer
        Dim shuage(30) As String
        Dim yubi, deban, wari(30) As Integer
        ' The digit sets with their yubi values; case 0, for example, gives cards 1, 1, 3, 5.
        Select Case rnd.Next(0, 8)
            Case 0
                su(1) = 1
                su(2) = 2
                su(3) = 3
                su(4) = 5
                yubi = 1
            Case 1
                su(1) = 1
                su(2) = 2
                su(3) = 4
                su(4) = 5
                yubi = 4
            Case 2
                su(1) = 1
                su(2) = 3
                su(3) = 6
                su(4) = 7
                yubi = 1
            Case 3
                su(1) = 2
                su(2) = 3
                su(3) = 6
                su(4) = 8
                yubi = 6
            Case 4
                su(1) = 4
                su(2) = 5
                su(3) = 6
                su(4) = 7
                yubi = 4
            Case 5
                su(1) = 3
                su(2) = 4
                su(3) = 8
                su(4) = 9
                yubi = 3
            Case 6
                su(1) = 0
                su(2) = 1
                su(3) = 2
                su(4) = 3
                yubi = 2
            Case 7
                su(1) = 0
                su(2) = 2
                su(3) = 3
                su(4) = 5
                yubi = 2
            Case 8
                su(1) = 1
                su(2) = 2
                su(3) = 8
                su(4) = 9
                yubi = 8
            Case 9
                su(1) = 2
                su(2) = 3
                su(3) = 7
                su(4) = 5
                yubi = 7
            Case 10
                su(1) = 3
                su(2) = 5
                su(3) = 6
                su(4) = 7
                yubi = 6
            Case 11
                su(1) = 3
                su(2) = 5
                su(3) = 6
                su(4) = 8
                yubi = 6
            Case 12
                su(1) = 4
                su(2) = 5
                su(3) = 6
                su(4) = 9
                yubi = 6
            Case 13
                su(1) = 3
                su(2) = 4
                su(3) = 7
                su(4) = 9
                yubi = 7
            Case 14
                su(1) = 0
                su(2) = 3
                su(3) = 8
                su(4) = 9
                yubi = 8
            Case 15
                su(1) = 0
                su(2) = 2
                su(3) = 4
                su(4) = 7
                yubi = 4
        End Select
        ' The heading shows yubi in place of su(2).
        a = su(1).ToString() + "," + yubi.ToString() + "," + su(3).ToString() + "," + su(4).ToString()
        ' Resets the shu slots to 0 before they are filled.
        For i = 0 To 25
            shu(i) = Nothing
        Next
        j = 1
        ' Arrangements are first built from the four distinct digits, with no 0 in front.
        For i = 1 To 4
            If su(i) <> 0 Then
                For k = 1 To 4
                    If su(k) <> su(i) Then
                        For l = 1 To 4
                            If su(l) <> su(i) And su(l) <> su(k) Then
                                For m = 1 To 4
                                    If su(m) <> su(i) And su(m) <> su(k) And su(m) <> su(l) Then
                                        t = su(i) * 1000 + su(k) * 100 + su(l) * 10 + su(m)
                                        shu(j) = t
                                        j = j + 1
                                    End If
                                Next
                            End If
                        Next
                    End If
                Next
            End If
        Next
        ' Each number is rewritten with su(2)'s digit replaced by yubi, then parsed back. When
        ' yubi equals another card this creates duplicates; in case 0, 1235 and 2135 both become
        ' 1135.
        For i = 1 To j - 1
            shuage(i) = shu(i).ToString
            shuage(i) = shuage(i).Replace(su(2).ToString, (yubi.ToString))
        Next
        For i = 1 To j - 1
            shu(i) = Integer.Parse(shuage(i))
        Next
        Dim w As Integer
        deban = 0
        ' f finds the first 4-digit number, which seeds wari(1).
        f = 1
        For i = 1 To j - 1
            If shu(i) >= 1000 Then
                wari(1) = shu(i)
                f = i
                Exit For
            End If
        Next
        ' w counts the distinct numbers in wari. Each following shu value is compared with
        ' wari(1..f), where unfilled slots are still 0 and cannot match a 4-digit value. A value
        ' not seen yet is appended. The loop ends once shu(j - 1) has been checked.
        w = 1
        Do
            deban = 0
            h = 0
            Do
                deban = deban + 1
                If shu(f + 1) = wari(deban) Then
                    h = h + 1
                End If
            Loop Until deban >= f
            If h = 0 And shu(f + 1) >= 1000 Then
                w = w + 1
                wari(w) = shu(f + 1)
            End If
            f = f + 1
        Loop Until f = j - 1
        ' Example case 0: 24 arrangements collapse to 12 distinct numbers (4!/2!).
        b = w
        RichTextBox1.Text = ""
        For i = 1 To b
            RichTextBox1.Text = RichTextBox1.Text + wari(i).ToString + " / "
            If i Mod 10 = 0 Then
                RichTextBox1.Text = RichTextBox1.Text + vbLf
            End If
        Next
        mkota(2) = b.ToString() + "通り"

        ' Evens are counted over the distinct list only.
        d = 0
        For i = 1 To b
            If wari(i) Mod 2 = 0 Then
                d = d + 1
            End If
        Next
        mkota(3) = d.ToString() + "通り"
        ' The threshold's first digit comes from su(2) or su(3), because Next(2, 4) returns 2 or
        ' 3. The other digits come from any card. It is redrawn until it has four digits.
        Do
            e = su(rnd.Next(2, 4)) * 1000
            e = e + su(rnd.Next(1, 5)) * 100
            e = e + su(rnd.Next(1, 5)) * 10
            e = e + su(rnd.Next(1, 5))
        Loop Until e >= 1000
        f = 0
        For i = 1 To b
            If wari(i) > e Then
                f = f + 1
            End If
        Next
        mkota(4) = f.ToString() + "通り"

        monst(1) = "　" + a + "の数字が書いているカード4枚を使い，左から並べて4桁の数字をつくるとき，次の問いに答えなさい。"
        monst(2) = "　4桁の数字は何通りつくることができるか求めなさい。"
        monst(3) = "　偶数は何通りか求めなさい。"
        monst(4) = "　" + e.ToString() + "より大きい数字は何通りか求めなさい。"
        itist(1) = 0
        itist(2) = 120
        itist(3) = 300
        itist(4) = 440
        itist(5) = 230
        itist(6) = 370
        itist(7) = 550
    End Sub


    ''' <summary>
    ''' Builds six variants of problem set 1 in three blocks. Each block calls kakuritu11 until it
    ''' gets a sub-question text not already stored in that block, then files the text with its
    ''' answer. Every call regenerates all three questions, so a variant's (1), (2) and (3) come
    ''' from different draws. The page shown is the last draw's full set.
    ''' </summary>
    Sub mon1()
        monnum = 1
        ' Clears the question page and the answer panel before generating.
        g.FillRectangle(Brushes.White, 0, 0, 600, 600)
        g3.FillRectangle(Brushes.White, 0, 0, 300, 600)
        PictureBox3.Image = img3
        Dim x As Integer
        ' q = 6 variants per sub-question.
        Dim q As Integer = 120 \ 20
        For i As Integer = 1 To q
            mondai(i) = ""
        Next
        ' Heading slots 1 to 6 all hold the same fixed heading text.
        For i As Integer = 1 To 6
            mondai(i) = "　それぞれ何通りあるか求めなさい。"
        Next
        monkotas(1) = ""
        For i As Integer = 1 To 7
            moniti(i) = itist(i)
        Next
        ' x walks slots 11 to 16. The inner loop compares with slots 11 to x - 1, the ones already
        ' filled in this run.
        x = 10
        For k As Integer = 1 To q
            x = x + 1
            Dim dd, hh As String
            Dim f As Boolean
            '問題作成
            Do
                hh = ""
                dd = ""
                f = False
                ' Retried until monst(2) is new. d has 8 possible values, so six distinct texts
                ' are always reachable.
                kakuritu11()
                dd = monst(2)
                hh = mkota(2)
                '同じ問題がでたか？
                For l As Integer = 11 To x - 1
                    If dd = mondai(l) Then
                        f = True  '同じ問題だった=true
                    End If
                Next
            Loop Until f = False '同じ問題ではない=false
            ' Question and answer share the index, so monkotas(x) answers mondai(x).
            mondai(x) = dd
            monkotas(x) = hh
        Next
        ' Block for sub-question (2), slots 21 to 26, taken from monst(3). e has 7 possible
        ' values.
        x = 20
        For k As Integer = 1 To q
            x = x + 1
            Dim dd, hh As String
            Dim f As Boolean
            '問題作成
            Do
                hh = ""
                dd = ""
                f = False
                kakuritu11()
                dd = monst(3)
                hh = mkota(3)
                '同じ問題がでたか？
                For l As Integer = 21 To x - 1
                    If dd = mondai(l) Then
                        f = True  '同じ問題だった=true
                    End If
                Next
            Loop Until f = False '同じ問題ではない=false
            mondai(x) = dd
            monkotas(x) = hh
        Next
        ' Block for sub-question (3), slots 31 to 36, taken from the card question.
        x = 30
        For k As Integer = 1 To q
            x = x + 1
            Dim dd, hh As String
            Dim f As Boolean
            '問題作成
            Do
                hh = ""
                dd = ""
                f = False
                kakuritu11()
                dd = monst(4)
                hh = mkota(4)
                '同じ問題がでたか？
                For l As Integer = 31 To x - 1
                    If dd = mondai(l) Then
                        f = True  '同じ問題だった=true
                    End If
                Next
            Loop Until f = False '同じ問題ではない=false
            mondai(x) = dd
            monkotas(x) = hh
        Next
        ' Draws the page. The problem number and labels go at itist + 13 to match the 12 px that
        ' gyou2 adds. The heading wraps at su 20 and the sub-questions at su 18, starting from x =
        ' 50.
        g.FillRectangle(Brushes.White, 0, 0, 600, 600)
        g.DrawString("１.", fnt, Brushes.Black, 0, itist(1) + 13)
        g.DrawString("(1)", fnt, Brushes.Black, 20, itist(2) + 13)
        g.DrawString("(2)", fnt, Brushes.Black, 20, itist(3) + 13)
        g.DrawString("(3)", fnt, Brushes.Black, 20, itist(4) + 13)
        gyou2(20, itist(1), monst(1), 20)
        gyou2(50, itist(2), monst(2), 18)
        gyou2(50, itist(3), monst(3), 18)
        gyou2(50, itist(4), monst(4), 18)
        PictureBox1.Image = img
    End Sub

    ''' <summary>
    ''' Builds set 2 with the same three-block scheme as mon1, using kakuritu12.
    ''' </summary>
    Sub mon2()
        monnum = 2
        g.FillRectangle(Brushes.White, 0, 0, 600, 600)
        g3.FillRectangle(Brushes.White, 0, 0, 300, 600)
        PictureBox3.Image = img3
        Dim x As Integer
        Dim q As Integer = 120 \ 20
        For i As Integer = 1 To q
            mondai(i) = ""
        Next
        For i As Integer = 1 To 6
            mondai(i) = "　それぞれ何通りあるか求めなさい。"
        Next
        monkotas(1) = ""
        For i As Integer = 1 To 7
            moniti(i) = itist(i)
        Next
        x = 10
        For k As Integer = 1 To q
            x = x + 1
            Dim dd, hh As String
            Dim f As Boolean
            '問題作成
            Do
                hh = ""
                dd = ""
                f = False
                kakuritu12()
                dd = monst(2)
                hh = mkota(2)
                '同じ問題がでたか？
                For l As Integer = 11 To q - 1
                    If dd = mondai(l) Then
                        f = True  '同じ問題だった=true
                    End If
                Next
            Loop Until f = False '同じ問題ではない=false
            mondai(x) = dd
            monkotas(x) = hh
        Next
        x = 20
        For k As Integer = 1 To q
            x = x + 1
            Dim dd, hh As String
            Dim f As Boolean
            '問題作成
            Do
                hh = ""
                dd = ""
                f = False
                ' d and e allow 10 distinct texts for sub-question (2), enough for six.
                kakuritu12()
                dd = monst(3)
                hh = mkota(3)
                '同じ問題がでたか？
                For l As Integer = 21 To x - 1
                    If dd = mondai(l) Then
                        f = True  '同じ問題だった=true
                    End If
                Next
            Loop Until f = False '同じ問題ではない=false
            mondai(x) = dd
            monkotas(x) = hh
        Next
        x = 30
        For k As Integer = 1 To q
            x = x + 1
            Dim dd, hh As String
            Dim f As Boolean
            '問題作成
            Do
                hh = ""
                dd = ""
                f = False
                kakuritu12()
                dd = monst(4)
                hh = mkota(4)
                '同じ問題がでたか？
                For l As Integer = 31 To x - 1
                    If dd = mondai(l) Then
                        f = True  '同じ問題だった=true
                    End If
                Next
            Loop Until f = False '同じ問題ではない=false
            mondai(x) = dd
            monkotas(x) = hh
        Next
        g.FillRectangle(Brushes.White, 0, 0, 600, 600)
        g.DrawString("２.", fnt, Brushes.Black, 0, itist(1) + 13)
        g.DrawString("(1)", fnt, Brushes.Black, 20, itist(2) + 13)
        g.DrawString("(2)", fnt, Brushes.Black, 20, itist(3) + 13)
        g.DrawString("(3)", fnt, Brushes.Black, 20, itist(4) + 13)
        gyou2(20, itist(1), monst(1), 20)
        gyou2(50, itist(2), monst(2), 18)
        gyou2(50, itist(3), monst(3), 18)
        gyou2(50, itist(4), monst(4), 18)
        PictureBox1.Image = img
    End Sub

    ''' <summary>
    ''' Sets 3 to 6 keep each draw whole. The loop redraws until the heading monst(1) differs from
    ''' the stored headings. It then files the heading, all three sub-questions and their answers
    ''' from that one draw at x, x + 10, x + 20 and x + 30.
    ''' </summary>
    Sub mon3()
        monnum = 3
        g.FillRectangle(Brushes.White, 0, 0, 600, 600)
        g3.FillRectangle(Brushes.White, 0, 0, 300, 600)
        PictureBox3.Image = img3
        Dim x As Integer
        Dim q As Integer = 120 \ 20
        For i As Integer = 1 To q
            mondai(i) = ""
        Next
        For i As Integer = 1 To 7
            moniti(i) = itist(i)
        Next
        x = 0
        For k As Integer = 1 To q
            x = x + 1
            Dim dd, hh As String
            Dim f As Boolean
            '問題作成
            Do
                hh = ""
                dd = ""
                f = False
                ' The set 3 heading depends only on a, which has 7 values, so six distinct
                ' headings exist.
                kakuritu13()
                dd = monst(1)
                '同じ問題がでたか？
                For l As Integer = 1 To q - 1
                    If dd = mondai(l) Then
                        f = True  '同じ問題だった=true
                    End If
                Next
            Loop Until f = False '同じ問題ではない=false
            mondai(x) = dd
            mondai(10 + x) = monst(2)
            mondai(20 + x) = monst(3)
            mondai(30 + x) = monst(4)
            monkotas(x + 10) = mkota(2)
            monkotas(x + 20) = mkota(3)
            monkotas(x + 30) = mkota(4)
        Next
        g.FillRectangle(Brushes.White, 0, 0, 600, 600)
        g.DrawString("３.", fnt, Brushes.Black, 0, itist(1) + 13)
        g.DrawString("(1)", fnt, Brushes.Black, 20, itist(2) + 13)
        g.DrawString("(2)", fnt, Brushes.Black, 20, itist(3) + 13)
        g.DrawString("(3)", fnt, Brushes.Black, 20, itist(4) + 13)
        gyou2(20, itist(1), monst(1), 20)
        gyou2(50, itist(2), monst(2), 18)
        gyou2(50, itist(3), monst(3), 18)
        gyou2(50, itist(4), monst(4), 18)
        PictureBox1.Image = img
    End Sub

    ''' <summary>
    ''' Builds set 4 like mon3, using kakuritu14. Its heading varies with zahihuku and a, 15
    ''' combinations.
    ''' </summary>
    Sub mon4()
        monnum = 4
        g.FillRectangle(Brushes.White, 0, 0, 600, 600)
        g3.FillRectangle(Brushes.White, 0, 0, 300, 600)
        PictureBox3.Image = img3
        Dim x As Integer
        Dim q As Integer = 120 \ 20
        For i As Integer = 1 To q
            mondai(i) = ""
        Next
        For i As Integer = 1 To 7
            moniti(i) = itist(i)
        Next
        x = 0
        For k As Integer = 1 To q
            x = x + 1
            Dim dd, hh As String
            Dim f As Boolean
            '問題作成
            Do
                hh = ""
                dd = ""
                f = False
                ' Each call also refills RichTextBox1 and shows Button10, so the value list
                ' belongs to the last draw.
                kakuritu14()
                dd = monst(1)
                '同じ問題がでたか？
                For l As Integer = 1 To q - 1
                    If dd = mondai(l) Then
                        f = True  '同じ問題だった=true
                    End If
                Next
            Loop Until f = False '同じ問題ではない=false
            mondai(x) = dd
            mondai(10 + x) = monst(2)
            mondai(20 + x) = monst(3)
            mondai(30 + x) = monst(4)
            monkotas(x + 10) = mkota(2)
            monkotas(x + 20) = mkota(3)
            monkotas(x + 30) = mkota(4)
        Next
        g.FillRectangle(Brushes.White, 0, 0, 600, 600)
        g.DrawString("４.", fnt, Brushes.Black, 0, itist(1) + 13)
        g.DrawString("(1)", fnt, Brushes.Black, 20, itist(2) + 13)
        g.DrawString("(2)", fnt, Brushes.Black, 20, itist(3) + 13)
        g.DrawString("(3)", fnt, Brushes.Black, 20, itist(4) + 13)
        gyou2(20, itist(1), monst(1), 20)
        gyou2(50, itist(2), monst(2), 18)
        gyou2(50, itist(3), monst(3), 18)
        gyou2(50, itist(4), monst(4), 18)
        PictureBox1.Image = img
    End Sub

    ''' <summary>
    ''' Builds set 5 like mon3, using kakuritu15. The heading names one of 16 card sets.
    ''' </summary>
    Sub mon5()
        monnum = 5
        g.FillRectangle(Brushes.White, 0, 0, 600, 600)
        g3.FillRectangle(Brushes.White, 0, 0, 300, 600)
        PictureBox3.Image = img3
        Dim x As Integer
        Dim q As Integer = 120 \ 20
        For i As Integer = 1 To q
            mondai(i) = ""
        Next
        For i As Integer = 1 To 7
            moniti(i) = itist(i)
        Next
        x = 0
        For k As Integer = 1 To q
            x = x + 1
            Dim dd, hh As String
            Dim f As Boolean
            '問題作成
            Do
                hh = ""
                dd = ""
                f = False
                kakuritu15()
                dd = monst(1)
                '同じ問題がでたか？
                For l As Integer = 1 To q - 1
                    If dd = mondai(l) Then
                        f = True  '同じ問題だった=true
                    End If
                Next
            Loop Until f = False '同じ問題ではない=false
            mondai(x) = dd
            mondai(10 + x) = monst(2)
            mondai(20 + x) = monst(3)
            mondai(30 + x) = monst(4)
            monkotas(x + 10) = mkota(2)
            monkotas(x + 20) = mkota(3)
            monkotas(x + 30) = mkota(4)
        Next
        g.FillRectangle(Brushes.White, 0, 0, 600, 600)
        g.DrawString("５.", fnt, Brushes.Black, 0, itist(1) + 13)
        g.DrawString("(1)", fnt, Brushes.Black, 20, itist(2) + 13)
        g.DrawString("(2)", fnt, Brushes.Black, 20, itist(3) + 13)
        g.DrawString("(3)", fnt, Brushes.Black, 20, itist(4) + 13)
        gyou2(20, itist(1), monst(1), 20)
        gyou2(50, itist(2), monst(2), 18)
        gyou2(50, itist(3), monst(3), 18)
        gyou2(50, itist(4), monst(4), 18)
        PictureBox1.Image = img
    End Sub

    ''' <summary>
    ''' Builds set 6 like mon3, using kakuritu16.
    ''' </summary>
    Sub mon6()
        monnum = 6
        g.FillRectangle(Brushes.White, 0, 0, 600, 600)
        g3.FillRectangle(Brushes.White, 0, 0, 300, 600)
        PictureBox3.Image = img3
        Dim x As Integer
        Dim q As Integer = 120 \ 20
        For i As Integer = 1 To q
            mondai(i) = ""
        Next
        For i As Integer = 1 To 7
            moniti(i) = itist(i)
        Next
        x = 0
        For k As Integer = 1 To q
            x = x + 1
            Dim dd, hh As String
            Dim f As Boolean
            '問題作成
            Do
                hh = ""
                dd = ""
                f = False
                kakuritu16()
                dd = monst(1)
                '同じ問題がでたか？
                For l As Integer = 1 To q - 1
                    If dd = mondai(l) Then
                        f = True  '同じ問題だった=true
                    End If
                Next
            Loop Until f = False '同じ問題ではない=false
            mondai(x) = dd
            mondai(10 + x) = monst(2)
            mondai(20 + x) = monst(3)
            mondai(30 + x) = monst(4)
            monkotas(x + 10) = mkota(2)
            monkotas(x + 20) = mkota(3)
            monkotas(x + 30) = mkota(4)
        Next
        g.FillRectangle(Brushes.White, 0, 0, 600, 600)
        g.DrawString("６.", fnt, Brushes.Black, 0, itist(1) + 13)
        g.DrawString("(1)", fnt, Brushes.Black, 20, itist(2) + 13)
        g.DrawString("(2)", fnt, Brushes.Black, 20, itist(3) + 13)
        g.DrawString("(3)", fnt, Brushes.Black, 20, itist(4) + 13)
        gyou2(20, itist(1), monst(1), 20)
        gyou2(50, itist(2), monst(2), 18)
        gyou2(50, itist(3), monst(3), 18)
        gyou2(50, itist(4), monst(4), 18)
        PictureBox1.Image = img
    End Sub

    ''' <summary>
    ''' Buttons 1 to 6 each build the matching problem set and draw it.
    ''' </summary>
    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        mon1()
    End Sub

    Private Sub Button2_Click(sender As Object, e As EventArgs) Handles Button2.Click
        mon2()
    End Sub

    Private Sub Button3_Click(sender As Object, e As EventArgs) Handles Button3.Click
        mon3()
    End Sub

    Private Sub Button4_Click(sender As Object, e As EventArgs) Handles Button4.Click
        mon4()
    End Sub

    Private Sub Button5_Click(sender As Object, e As EventArgs) Handles Button5.Click
        mon5()
    End Sub

    Private Sub Button6_Click(sender As Object, e As EventArgs) Handles Button6.Click
        mon6()
    End Sub

    ''' <summary>
    ''' Regenerates the current problem set. Before any set is built monnum is 0, so an error box
    ''' appears instead.
    ''' </summary>
    Private Sub Button8_Click(sender As Object, e As EventArgs) Handles Button8.Click
        If monnum = 0 Then
            MessageBox.Show("問題が選ばれていません。", "エラー", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Exit Sub
        End If
        Select Case monnum
            Case 1
                mon1()
            Case 2
                mon2()
            Case 3
                mon3()
            Case 4
                mon4()
            Case 5
                mon5()
            Case 6
                mon6()
        End Select
        ' Form12 and Form13 are closed and shown again after the new set is stored, so each opens
        ' anew.
        Form12.Close()
        Form12.Show()
        Form13.Close()
        Form13.Show()
    End Sub

    ''' <summary>
    ''' Clears the left 230 px of the answer panel, then draws the three answers of the latest draw,
    ''' 60 px apart from y = 20. With monnum 0 nothing is drawn.
    ''' </summary>
    Private Sub Button7_Click(sender As Object, e As EventArgs) Handles Button7.Click
        g3.FillRectangle(Brushes.White, 0, 0, 230, 600)
        Dim kotae As String = ""
        Select Case monnum
            Case 1, 2, 3, 4, 5, 6
                gyou23(0, 20, "(1)" + mkota(2), 18)
                gyou23(0, 20 + 1 * 60, "(2)" + mkota(3), 18)
                gyou23(0, 20 + 2 * 60, "(3)" + mkota(4), 18)
        End Select
        PictureBox3.Image = img3
    End Sub

    ''' <summary>
    ''' Offers to copy the question page to the clipboard. Passing True to SetDataObject keeps the
    ''' image there after the program exits.
    ''' </summary>
    Private Sub PictureBox1_MouseClick(sender As Object, e As MouseEventArgs) Handles PictureBox1.MouseClick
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
    ''' Offers to copy the answer panel to the clipboard in the same way.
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
    ''' Closes the two companion forms together with this one.
    ''' </summary>
    Private Sub Form11_Closed(sender As Object, e As EventArgs) Handles MyBase.Closed
        Form12.Close()
        Form13.Close()
    End Sub

    ''' <summary>
    ''' Tracks whether the value list is open; syoki resets it to closed.
    ''' </summary>
    Dim b10 As Boolean
    ''' <summary>
    ''' Toggles the value list. Opening enlarges the form to 998 by 803 to show RichTextBox1.
    ''' Closing restores only the height of 655.
    ''' </summary>
    Private Sub Button10_Click(sender As Object, e As EventArgs) Handles Button10.Click
        If b10 = False Then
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
    ''' The form starts in the compact state, with the value list and its button hidden.
    ''' </summary>
    Private Sub Form11_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        syoki()
    End Sub

    ''' <summary>
    ''' Closes Form15, then shows it again.
    ''' </summary>
    Private Sub Button9_Click(sender As Object, e As EventArgs) Handles Button9.Click
        Form15.Close()
        Form15.Show()
    End Sub

    ''' <summary>
    ''' Closes Form14, then shows it again.
    ''' </summary>
    Private Sub Button11_Click(sender As Object, e As EventArgs) Handles Button11.Click
        Form14.Close()
        Form14.Show()
    End Sub
End Class
