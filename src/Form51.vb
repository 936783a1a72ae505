''' <summary>
''' Generates random probability problems of six types, previews one variant as an image and writes
''' its answers as a second image. A type button calls mon, which calls kakuritu again and again.
''' kakuritu hands off to one of kakuritu51 to kakuritu56; each of these calls syoki and then fills
''' monst with texts, mkota with answers and itist with y positions. mon copies six variants into
''' mondai, monkotas and moniti, then lays out the last one with the markup renderer gyou2, adding
''' the street grid from Zukei3 for the figure type. Button7 renders that variant's answers with
''' gyou23, and Button8 checks that a type has been chosen, regenerates it and reopens Form52 and
''' Form53.
''' </summary>
Public Class Form51
    ''' <summary>
    ''' Question canvas: mon and gyou2 draw on it through g, and PictureBox1 shows it; mon clears
    ''' only its left 600 by 600 pixels.
    ''' </summary>
    Dim img As New Bitmap(1300, 600)
    Dim g As Graphics = Graphics.FromImage(img)
    ''' <summary>
    ''' Answer canvas drawn by gyou23 through g3 for Button7, and shown in PictureBox3.
    ''' </summary>
    Dim img3 As New Bitmap(300, 600)
    Dim g3 As Graphics = Graphics.FromImage(img3)

    ''' <summary>
    ''' Scratch canvas for the street grid of Zukei3, which mon pastes onto img for the figure type.
    ''' </summary>
    Dim pic As New Bitmap(600, 600)
    Dim pg As Graphics = Graphics.FromImage(pic)

    ''' <summary>
    ''' Body font for text and fractions; fntcc sets lowercase letters a to z in italic, and fntt is
    ''' the small face for raised digits such as squares.
    ''' </summary>
    Dim fnt As New Font("ＭＳ 明朝", 20)
    Dim fntcc As New Font("Times New Roman", 22, FontStyle.Italic)
    Dim fntt As New Font("ＭＳ Ｐゴシック", 12)

    Dim pen1b As New Pen(Color.Black, 1)
    Dim pen2b As New Pen(Color.Black, 2)

    ''' <summary>
    ''' One generator shared by every type, so the repeated calls inside mon give different
    ''' variants.
    ''' </summary>
    Dim rnd As New Random

    ''' <summary>
    ''' Set of six variants built by mon: heading v in mondai(v), part j in mondai(10j+v), answers
    ''' in monkotas at the same indexes, and moniti(1) to moniti(7) copied from itist.
    ''' </summary>
    Public moniti(100) As Integer
    Public monkotas(100) As String
    Public mondai(120) As String
    ''' <summary>
    ''' Current problem type, 0 until a type button runs mon; Button7 and Button8 both test it.
    ''' </summary>
    Public monnum As Integer
    Public za(100) As String
    ''' <summary>
    ''' Output of one kakuritu call at indexes 1 to 4, index 0 never written: mkota(1) is the single
    ''' answer and mkota(2) to mkota(4) the answers of parts (1) to (3) or figure numbers; monst
    ''' holds the heading and part texts the same way. itist(1) is the heading y, itist(2) to
    ''' itist(4) the part ys, itist(5) to itist(7) the answer ys.
    ''' </summary>
    Public mkota(4) As String
    Public monst(4) As String
    Public itist(8) As Integer

    ''' <summary>
    ''' gyou2 and gyou23 treat a character whose byte count equals its length as half-width and
    ''' everything else as full-width.
    ''' </summary>
    Public Shared Function LenB(ByVal stTarget As String) As Integer
        Return System.Text.Encoding.GetEncoding("Shift_JIS").GetByteCount(stTarget)
        '日本語=2, 半角英数=1
    End Function

    ''' <summary>
    ''' Draws markup text st onto img at (xx, yy), wrapping about every su full-width characters. It
    ''' makes one pass per character of the original string, and each pass consumes the first
    ''' character of st. Markup that eats several characters in one pass therefore pads st with
    ''' spaces, so st stays long enough for the remaining passes; those spaces come out as blanks at
    ''' the end. i is the pen's x offset within the line in pixels, and count the line's width in
    ''' half-width units.
    ''' </summary>
    Sub gyou2(xx As Integer, yy As Integer, st As String, su As Integer)
        ' Scratch bitmap for tall brackets; inside this method the name img means this local,
        ' while g still draws on the field bitmap.
        Dim img As New Bitmap(50, 100)
        Dim ig As Graphics = Graphics.FromImage(img)
        Dim i As Integer
        Dim len, pos As Integer
        Dim bun, ss, ss1, ss2, ss3 As String
        Dim y, x As Integer
        Dim ppos As Integer
        ' Set by Þ and cleared by Ý, and also set by a root inside a denominator; while it is set,
        ' later denominator characters sit 4 px lower.
        Dim moveset As Boolean = False
        Dim lastx, frs, k, imax, overh, xr, len1, xhihuku, hcount As Integer
        Dim s1, s2, s3, s4 As String
        Dim shita, count, ccount, ss4, max As Integer
        Dim ccount2, comi1max, comi1, imax2 As Integer

        ' Line pitch of 40 px; the 12 px shift puts the text below the given top, which is why mon
        ' draws its labels at top+13.
        y = 40
        yy += 12
        i = 0
        count = 0
        Dim ln As Integer = st.Length
        For ii As Integer = 1 To ln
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
                ' Drops the opening mark and pads; after the next Remove, st begins at the closing
                ' mark, which the Remove at the end of the pass consumes.
                st = st.Remove(0, 1) + "   "
                ppos = st.IndexOf("&")
                ss = Microsoft.VisualBasic.Left(st, ppos)
                ss1 = ""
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
                st = st.Remove(0, 1) + "  "
                pos = st.IndexOf("/")
                ss1 = Microsoft.VisualBasic.Left(st, pos)
                st = st.Remove(0, pos + 1) + "                   　  "
                pos = st.IndexOf("#")
                ss2 = Microsoft.VisualBasic.Left(st, pos)
                st = st.Remove(0, pos) + "                    　 "
                i = i + 2
                ' A zero numerator prints 0 alone, which is what bunsu's #0/1# gives for no cases.
                If ss1 = "0" Then
                    g.DrawString("0", fnt, Brushes.Black, xx + i, yy)
                    i = i + 15
                    count = count + 1
                Else
                    ' A denominator of 1 prints the numerator as a whole number, so #1/1# becomes
                    ' 1.
                    If ss2 = "1" Then
                        g.DrawString(ss1, fnt, Brushes.Black, xx + i, yy)
                        i = i + ss1.Length * 15
                        count = count + ss1.ToString.Length
                    Else
                        ' Numerator shorter than denominator: the numerator moves right by
                        ' xhihuku, 7 px per missing character, so it sits centred. For #1/10#,
                        ' xhihuku = 7, the bar ends at 31+13 px, and i moves on 43 after the 2 px
                        ' lead.
                        If ss1.ToString.Length < ss2.ToString.Length Then
                            xhihuku = (ss2.ToString.Length - ss1.ToString.Length) * 7
                            x = xx + i + 5
                            lastx = 0
                            frs = 0
                            k = 0
                            overh = 0
                            imax = 0
                            For j As Integer = 0 To ss1.Length - 1
                                ' A root in the numerator: the √ takes 17 px, overh shifts the
                                ' denominator 2 px right and lastx widens the bar by 6. len1
                                ' counts the characters from the √ to the end, which gives the
                                ' length of its overline.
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
                                ' After a root, a + or - marks where the root's overline stops, so
                                ' a sign after the root stays outside the overline.
                                If lastx = 6 Then
                                    If ss1.Substring(j, 1) = "+" Or ss1.Substring(j, 1) = "-" Then
                                        imax = x + 5 - 14
                                    End If
                                End If
                            Next
                            If ss1.IndexOf("√") >= 0 Then
                                ' Overline from just after the √ to that sign, or 15 px per
                                ' character to the end of the numerator when no sign follows.
                                g.DrawLine(pen1b, xr + xhihuku, yy - 11, If(imax > 0, imax + xhihuku, xr + xhihuku + 15 * len1 - 7), yy - 11)
                            End If
                            ' The denominator baseline is 23 px below the numerator, with the bar
                            ' between them at yy+13.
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
                            ' Bar width follows the denominator: 13 px per character plus 5.
                            max = ss2.ToString.Length * 13 + 5
                            g.DrawLine(pen1b, xx + i + 5, shita + 2 + yy - 12, xx + i + max + 13, shita + 2 + yy - 12)
                            i = i + max + 7 + 5
                            count = count + ss2.ToString.Length + 1
                        Else
                            ' Denominator no longer than numerator: the numerator starts at the
                            ' left and the denominator is shifted by xhihuku. For #13/25#, xhihuku
                            ' = 0, max = 2×14+5 = 33, and i moves on 40 after the 2 px lead.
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
                            ' The root's overline runs from after the √ to the first sign that
                            ' follows it, if there is one, or else to 5 px past the numerator.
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
                            ' Bar width follows the numerator: 14 px per character plus 5, plus 6
                            ' when the numerator holds a root.
                            max = ss1.ToString.Length * 14 + 5
                            g.DrawLine(pen1b, xx + i + 5, shita + 2 + yy - 12, xx + i + max + 7 + lastx, shita + 2 + yy - 12)
                            i = i + max + 7 + 5 + lastx - 5
                            count = count + ss1.ToString.Length + 1
                        End If
                    End If
                End If
            Else
                ' Any other character: a half-width one advances 14 px and counts 1, a full-width
                ' one 28 px and counts 2; ° is full-width by byte count but advances only 12 px.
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
            ' Wraps once count reaches 2su or the pen passes 27su px; with su = 20 that is 40
            ' half-width units or 540 px.
            If count >= (su * 2) Or i > (27 * su) Then
                ' A closing 。, ，, or ｡ due next is drawn at the end of this line rather than
                ' starting the next one. Removing the current character here and padding with a
                ' space lets the end-of-pass Remove consume the mark.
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
            ' Consumes the character just handled, or the closing mark of a multi-character
            ' markup.
            st = st.Remove(0, 1)
        Next
        ig.Dispose()
        img.Dispose()
    End Sub

    ''' <summary>
    ''' The same renderer as gyou2, but it draws on img3 for the answer pane and pads longer after a
    ''' fraction. It has no Þ or Ý toggles and no roots in denominators, so every denominator
    ''' character sits at one height. A square in a shorter numerator is drawn 2 px lower than in
    ''' gyou2. Keep the two methods in step when changing the markup.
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
        For ii As Integer = 1 To st.Length
            ' Letters, exponents, brackets, roots and runs follow the same rules and widths as in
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
                ' Fraction parsing as in gyou2; the longer padding keeps st long enough for the
                ' passes that remain.
                st = st.Remove(0, 1) + "  "
                pos = st.IndexOf("/")
                ss1 = Microsoft.VisualBasic.Left(st, pos)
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
                                            ' A square in a shorter numerator sits 2 px lower here
                                            ' than in gyou2.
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
                            ' Denominator: letters in italic, ^ as a small 2, and everything else
                            ' at one height, since this method keeps no moveset.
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
            ' Same wrap rule and punctuation carry as gyou2.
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
    ''' Resets the value list before each new problem: the window shrinks to 655 so the RichTextBox
    ''' is out of view, and Button10 is hidden until a problem that lists its cases shows it.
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
    ''' Computes a!/(b!(a−b)!) with three factorial loops; for combi(5, 2) that is 120 / 2 / 6 = 10.
    ''' a &lt; b returns 0. The factorials are Integer, so a must stay at or below 12; kakuritu56
    ''' passes at most 9.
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
        ' / divides as Double and the result converts back to Integer; the result is exact because
        ' b!(a−b)! divides a!.
        z = ans / x / y
        combi = z
    End Function

    ''' <summary>
    ''' Street grid into pic as Zukei1 draws it in Form52, with the point Ａ at column x4 from the
    ''' left and row x5 from the top.
    ''' </summary>
    Sub Zukei3(x1 As Integer, x2 As Integer, x4 As Integer, x5 As Integer)
        ' Draws x2 horizontal streets 50 px apart from y 200 and x1 vertical streets 70 px apart
        ' from x 100; with x1 = 4 and x2 = 3 the grid spans 210 by 100 px.
        pg.FillRectangle(Brushes.White, 0, 0, 600, 600)
        For k = 0 To x2 - 1
            pg.DrawLine(pen2b, 100, 200 + 50 * k, 100 + 70 * (x1 - 1), 200 + 50 * k)
        Next
        For k = 0 To x1 - 1
            pg.DrawLine(pen2b, 100 + 70 * k, 200, 100 + 70 * k, 200 + 50 * (x2 - 1))
        Next
        ' An 8 px dot centred on the crossing of column x4 and row x5, with Ａ just below and to
        ' the right of it.
        pg.FillEllipse(Brushes.Black, 100 + (x4 - 1) * 70 - 4, 200 + 50 * (x5 - 1) - 4, 8, 8)
        pg.DrawString("Ａ", fnt, Brushes.Black, 100 + (x4 - 1) * 70, 200 + 50 * (x5 - 1))
        ' 出発 labels the bottom-left corner and 終点 the top-right one, the two ends whose paths
        ' kakuritu56 counts.
        pg.DrawString("出発", fnt, Brushes.Black, 40, 200 + 50 * (x2 - 1))
        pg.DrawString("終点", fnt, Brushes.Black, 100 + 70 * (x1 - 1), 180)
    End Sub

    ''' <summary>
    ''' k/n reduced, in the #numerator/denominator# markup that gyou2 draws as a fraction. For
    ''' example, bunsu(6, 36) = "#1/6#".
    ''' </summary>
    Function bunsu(k As Integer, n As Integer) As String
        ' Euclid's algorithm leaves the greatest common divisor of n and k in a. For bunsu(10, 16)
        ' the pairs run 16,10 → 10,6 → 6,4 → 4,2 → 2,0, so a = 2 and the result is #5/8#. With k =
        ' 0 the loop never runs, a = n, and the result is #0/1#.
        Dim a As Integer = n, b As Integer = k
        Do While b <> 0
            Dim r As Integer = a Mod b
            a = b
            b = r
        Loop
        Return "#" + (k \ a).ToString() + "/" + (n \ a).ToString() + "#"
    End Function

    ''' <summary>
    ''' m boys and f girls, 2 to 4 each, two chosen by lot: every pair is listed and counted for
    ''' two boys, one of each, and at least one girl.
    ''' </summary>
    Sub kakuritu51()
        syoki()
        Dim m As Integer = rnd.Next(2, 5)
        Dim f As Integer = rnd.Next(2, 5)
        Dim all, dan, hitori, jo As Integer
        ' People 1 to m are boys and the rest girls, and each pair i < j is counted once, so all =
        ' C(m+f, 2).
        For i As Integer = 1 To m + f - 1
            For j As Integer = i + 1 To m + f
                all = all + 1
                ' Since i < j, j ≤ m means both are boys and j > m means at least one girl. With m
                ' = 2 and f = 3: all = 10, dan = 1, hitori = 6, jo = 9, giving #1/10#, #3/5# and
                ' #9/10#.
                If j <= m Then dan = dan + 1
                If i <= m And j > m Then hitori = hitori + 1
                If j > m Then jo = jo + 1
            Next
        Next
        ' The single answer is empty because this type's answers belong to parts (1) to (3).
        mkota(1) = ""
        mkota(2) = bunsu(dan, all)
        mkota(3) = bunsu(hitori, all)
        mkota(4) = bunsu(jo, all)
        monst(1) = "　男子" + m.ToString() + "人，女子" + f.ToString() + "人の中から，くじで2人の係を選ぶとき，次の確率を求めなさい。"
        monst(2) = "　2人とも男子が選ばれる確率"
        monst(3) = "　男子と女子が1人ずつ選ばれる確率"
        monst(4) = "　少なくとも1人は女子が選ばれる確率"
        ' Heading at y 0, parts at 80, 200 and 320, answers at 130, 250 and 370.
        itist(1) = 0
        itist(2) = 80
        itist(3) = 200
        itist(4) = 320
        itist(5) = 130
        itist(6) = 250
        itist(7) = 370
    End Sub

    ''' <summary>
    ''' Three coins of different amounts, three of 10, 50, 100 and 500 yen, tossed together: the 8
    ''' outcomes are listed with the sum of the coins that show 表, and counted for a sum of at least
    ''' T, exactly P (both sums that can occur) and 0 yen.
    ''' </summary>
    Sub kakuritu52()
        syoki()
        ' The three coins left stay in ascending order, and each is larger than the sum of the
        ' smaller ones. So all 8 sums differ, and the exactly-P count is always 1.
        Dim kouka As New List(Of Integer)({10, 50, 100, 500})
        kouka.RemoveAt(rnd.Next(0, 4))
        Dim goukei(7) As Integer
        ' Bit i of p says whether coin i shows 表; p runs over all 8 outcomes.
        For p As Integer = 0 To 7
            For i As Integer = 0 To 2
                If (p >> i) Mod 2 = 1 Then goukei(p) = goukei(p) + kouka(i)
            Next
        Next
        ' T and P are sums of outcomes 1 to 7, never 0, so each is a sum that occurs. With coins
        ' 10, 50 and 100 and T = 100, the sums 100, 110, 150 and 160 qualify, giving #1/2#.
        Dim tt As Integer = goukei(rnd.Next(1, 8))
        Dim pp As Integer = goukei(rnd.Next(1, 8))
        Dim ijou, tyoudo, zero As Integer
        For p As Integer = 0 To 7
            If goukei(p) >= tt Then ijou = ijou + 1
            If goukei(p) = pp Then tyoudo = tyoudo + 1
            ' Only p = 0 has a sum of 0, so this answer is always #1/8#.
            If goukei(p) = 0 Then zero = zero + 1
        Next
        mkota(1) = ""
        mkota(2) = bunsu(ijou, 8)
        mkota(3) = bunsu(tyoudo, 8)
        mkota(4) = bunsu(zero, 8)
        monst(1) = "　" + kouka(0).ToString() + "円，" + kouka(1).ToString() + "円，" + kouka(2).ToString() + "円の硬貨が1枚ずつある。この3枚を同時に投げ，表が出た硬貨の金額の合計を考えるとき，次の確率を求めなさい。"
        monst(2) = "　合計が" + tt.ToString() + "円以上になる確率"
        monst(3) = "　合計がちょうど" + pp.ToString() + "円になる確率"
        monst(4) = "　合計が0円になる確率"
        itist(1) = 0
        itist(2) = 160
        itist(3) = 280
        itist(4) = 400
        itist(5) = 210
        itist(6) = 330
        itist(7) = 450
    End Sub

    ''' <summary>
    ''' Two dice, a on the large and b on the small one: of the 36 cases, those where a+b and a×b
    ''' are multiples of k (3 to 6), and those where b is a multiple of a.
    ''' </summary>
    Sub kakuritu53()
        syoki()
        Dim k As Integer = rnd.Next(3, 7)
        Dim wa, seki, bai As Integer
        For a As Integer = 1 To 6
            For b As Integer = 1 To 6
                ' With k = 3 there are 12 such sums and 20 such products: 36 minus the 4×4 cases
                ' where neither die shows 3 or 6. That gives #1/3# and #5/9#.
                If (a + b) Mod k = 0 Then wa = wa + 1
                If (a * b) Mod k = 0 Then seki = seki + 1
                ' This count does not depend on k: 6+3+2+1+1+1 = 14 cases, always #7/18#.
                If b Mod a = 0 Then bai = bai + 1
            Next
        Next
        mkota(1) = ""
        mkota(2) = bunsu(wa, 36)
        mkota(3) = bunsu(seki, 36)
        mkota(4) = bunsu(bai, 36)
        monst(1) = "　大小2つのさいころを同時に投げ，大きいさいころの出た目の数をa，小さいさいころの出た目の数をbとするとき，次の確率を求めなさい。"
        monst(2) = "　a＋bが" + k.ToString() + "の倍数になる確率"
        monst(3) = "　a×bが" + k.ToString() + "の倍数になる確率"
        monst(4) = "　bがaの倍数になる確率"
        itist(1) = 0
        itist(2) = 160
        itist(3) = 280
        itist(4) = 400
        itist(5) = 210
        itist(6) = 330
        itist(7) = 450
    End Sub

    ''' <summary>
    ''' a red and b white balls, 1 to 4 each; one is taken, put back, and one taken again. Every
    ''' ordered pair of balls is counted for red twice, red then white, and the same colour twice.
    ''' </summary>
    Sub kakuritu54()
        syoki()
        Dim a As Integer = rnd.Next(1, 5)
        Dim b As Integer = rnd.Next(1, 5)
        Dim all, aka, akasiro, onaji As Integer
        ' Ordered draws with replacement: all = (a+b)², aka = a², akasiro = a·b and onaji = a²+b².
        ' With a = 2 and b = 3 the answers are #4/25#, #6/25# and #13/25#.
        For i As Integer = 1 To a + b
            For j As Integer = 1 To a + b
                all = all + 1
                If i <= a And j <= a Then aka = aka + 1
                If i <= a And j > a Then akasiro = akasiro + 1
                If (i <= a) = (j <= a) Then onaji = onaji + 1
            Next
        Next
        mkota(1) = ""
        mkota(2) = bunsu(aka, all)
        mkota(3) = bunsu(akasiro, all)
        mkota(4) = bunsu(onaji, all)
        monst(1) = "　袋の中に赤玉" + a.ToString() + "個，白玉" + b.ToString() + "個が入っている。この袋から玉を1個取り出し，色を調べてからもとにもどして，もう1回取り出すとき，次の確率を求めなさい。"
        monst(2) = "　2回とも赤玉である確率"
        monst(3) = "　1回目が赤玉で，2回目が白玉である確率"
        monst(4) = "　2回とも同じ色の玉である確率"
        ' Heading at y 0, parts at 160, 280 and 440, answers at 210, 370 and 490.
        itist(1) = 0
        itist(2) = 160
        itist(3) = 280
        itist(4) = 440
        itist(5) = 210
        itist(6) = 370
        itist(7) = 490
    End Sub

    ''' <summary>
    ''' n people Ａ, Ｂ, Ｃ, …, n from 3 to 5, stand in a row: every order is listed and those with
    ''' Ａ and Ｂ side by side counted; the 値表示 list shows the orders.
    ''' </summary>
    Sub kakuritu55()
        syoki()
        ' Only this type shows the 値表示 button; syoki hid it.
        Button10.Show()
        Dim n As Integer = rnd.Next(3, 6)
        Dim hito As String = "ＡＢＣＤＥ".Substring(0, n)
        ' Each round extends every partial order by each person not yet in it, so after n rounds
        ' narabi holds all n! orders, 6 for n = 3.
        Dim narabi As New List(Of String)({""})
        For i As Integer = 1 To n
            Dim tugi As New List(Of String)
            For Each r As String In narabi
                For Each c As Char In hito
                    If Not r.Contains(c) Then tugi.Add(r + c)
                Next
            Next
            narabi = tugi
        Next
        ' Orders with Ａ and Ｂ one place apart number 2·(n−1)!, so the answer is 2/n; n = 3 gives 4
        ' of 6, #2/3#.
        Dim tonari As Integer = narabi.Where(Function(r) Math.Abs(r.IndexOf("Ａ"c) - r.IndexOf("Ｂ"c)) = 1).Count()
        RichTextBox1.Text = String.Join(" / ", narabi)
        mkota(1) = bunsu(tonari, narabi.Count)
        monst(1) = "　" + String.Join("，", hito.Select(Function(h) h.ToString())) + "の" + n.ToString() + "人が，くじで順番を決めて1列に並ぶとき，ＡとＢがとなり合う確率を求めなさい。"
        itist(1) = 0
        ' Only the heading position and one answer position are set, since this type has no parts.
        itist(5) = 150
    End Sub

    ''' <summary>
    ''' x1 vertical streets (3 to 6) and x2 horizontal streets (3 to 5) with the point Ａ at column c
    ''' from the left and row r from the top, never the start or the end: the shortest ways through
    ''' Ａ are the ways from the start to Ａ times the ways from Ａ to the end. mkota(2) to mkota(4)
    ''' keep x1, x2 and c, and monst(2) keeps r, for Zukei3.
    ''' </summary>
    Sub kakuritu56()
        syoki()
        Dim x1 As Integer = rnd.Next(3, 7)
        Dim x2 As Integer = rnd.Next(3, 6)
        Dim c, r As Integer
        ' Draws again until Ａ is neither the start, bottom-left at c = 1 and r = x2, nor the end,
        ' top-right at c = x1 and r = 1.
        Do
            c = rnd.Next(1, x1 + 1)
            r = rnd.Next(1, x2 + 1)
        Loop While (c = 1 And r = x2) Or (c = x1 And r = 1)
        ' From the start to Ａ takes c−1 steps right and x2−r up; from Ａ to the end takes x1−c
        ' right and r−1 up. With x1 = 4, x2 = 3, c = 2 and r = 2: combi(2, 1) = 2 and combi(3, 2)
        ' = 3, so 6通り.
        Dim made As Integer = combi(c - 1 + x2 - r, c - 1)
        Dim kara As Integer = combi(x1 - c + r - 1, x1 - c)
        mkota(1) = (made * kara).ToString() + "通り"
        ' c is kept only in mkota(4), outside the texts mon compares, so two variants that differ
        ' only in c count as repeats there.
        mkota(2) = x1.ToString()
        mkota(3) = x2.ToString()
        mkota(4) = c.ToString()
        monst(2) = r.ToString()
        monst(3) = ""
        monst(4) = ""
        monst(1) = "　下の図のように，縦に" + x1.ToString() + "本，横に" + x2.ToString() + "本の道がある。出発から点Ａを通って終点まで遠回りせずに行く道順は何通りあるか求めなさい。"
        itist(1) = 0
        ' An answer y of 460 lies below the grid, which ends no lower than y 400.
        itist(5) = 460
    End Sub

    ''' <summary>
    ''' The layout of each problem type, as the selection sheets read za: "1" heading and parts
    ''' (1)-(3), "3" heading and one answer, "4" street grid, "5" stairs, "6" grid with Ａ, each of
    ''' the figures with one answer. Form54 and Form55 read it too.
    ''' </summary>
    Public Const zakei As String = "111136"

    ''' <summary>
    ''' Makes one variant of problem type t into monst, mkota and itist.
    ''' </summary>
    Sub kakuritu(t As Integer)
        ' A t outside 1 to 6 leaves monst, mkota and itist as they were.
        Select Case t
            Case 1
                kakuritu51()
            Case 2
                kakuritu52()
            Case 3
                kakuritu53()
            Case 4
                kakuritu54()
            Case 5
                kakuritu55()
            Case 6
                kakuritu56()
        End Select
    End Sub

    ''' <summary>
    ''' Builds a six-variant set of problem type t and previews the last variant. A variant whose
    ''' texts repeat an earlier one of the set is drawn again, up to 50 times, since some types have
    ''' only a few different texts.
    ''' </summary>
    Sub mon(t As Integer)
        monnum = t
        ' Clears the answer pane so the previous set's answers do not stay beside the new preview.
        g3.FillRectangle(Brushes.White, 0, 0, 300, 600)
        PictureBox3.Image = img3
        Dim seen As New List(Of String)
        For v As Integer = 1 To 6
            Dim dd As String = ""
            ' Draws up to 50 times for a text not yet in the set; after the 50th draw the variant
            ' is kept even if it repeats. kakuritu53's texts depend only on k and kakuritu55's
            ' only on n, so they have 4 and 3 texts and a set of six must repeat.
            For k As Integer = 1 To 50
                kakuritu(t)
                dd = monst(1) + "/" + monst(2) + "/" + monst(3) + "/" + monst(4)
                If Not seen.Contains(dd) Then Exit For
            Next
            ' The key joins all four texts, so answers or figure numbers alone never make a
            ' variant new.
            seen.Add(dd)
            mondai(v) = monst(1)
            monkotas(v) = mkota(1)
            For j As Integer = 1 To 3
                mondai(10 * j + v) = monst(j + 1)
                monkotas(10 * j + v) = mkota(j + 1)
            Next
        Next
        ' Each type writes fixed values into itist, so the last variant's positions serve the
        ' whole set.
        For i As Integer = 1 To 7
            moniti(i) = itist(i)
        Next
        ' mkota, monst and itist still hold the sixth variant, which is the one previewed and the
        ' one Button7 answers.
        g.FillRectangle(Brushes.White, 0, 0, 600, 600)
        If zakei(t - 1) = "6" Then
            ' The grid numbers come from where kakuritu56 stored them: x1, x2 and c in mkota, r in
            ' monst(2).
            Zukei3(Integer.Parse(mkota(2)), Integer.Parse(mkota(3)), Integer.Parse(mkota(4)), Integer.Parse(monst(2)))
            g.DrawImage(pic, 0, 0)
        End If
        ' Type number in full-width digits, for example ３., drawn 13 px below the heading's top to
        ' match gyou2's 12 px shift.
        g.DrawString(StrConv(t.ToString(), VbStrConv.Wide) + ".", fnt, Brushes.Black, 0, itist(1) + 13)
        ' The heading wraps at 20 full-width characters; parts wrap at 18 and start at x 50, after
        ' their (j) labels.
        gyou2(20, itist(1), monst(1), 20)
        If zakei(t - 1) = "1" Then
            For j As Integer = 1 To 3
                g.DrawString("(" + j.ToString() + ")", fnt, Brushes.Black, 20, itist(j + 1) + 13)
                gyou2(50, itist(j + 1), monst(j + 1), 18)
            Next
        End If
        PictureBox1.Image = img
    End Sub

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
    ''' Regenerates the current problem's set, then reopens Form52 and Form53.
    ''' </summary>
    Private Sub Button8_Click(sender As Object, e As EventArgs) Handles Button8.Click
        ' 0 means no type button has been pressed since the form opened.
        If monnum = 0 Then
            MessageBox.Show("問題が選ばれていません。", "エラー", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Exit Sub
        End If
        mon(monnum)
        ' Closing the default instance first makes Show open a new one built after the
        ' regeneration above.
        Form52.Close()
        Form52.Show()
        Form53.Close()
        Form53.Show()
    End Sub

    ''' <summary>
    ''' Writes the answers of the previewed variant: (1)-(3), or the one answer.
    ''' </summary>
    Private Sub Button7_Click(sender As Object, e As EventArgs) Handles Button7.Click
        ' Clears only the left 230 px of the 300 px pane.
        g3.FillRectangle(Brushes.White, 0, 0, 230, 600)
        If monnum > 0 AndAlso zakei(monnum - 1) = "1" Then
            ' Part answers go 60 px apart; one-answer types write mkota(1) alone.
            gyou23(0, 20, "(1)" + mkota(2), 18)
            gyou23(0, 20 + 1 * 60, "(2)" + mkota(3), 18)
            gyou23(0, 20 + 2 * 60, "(3)" + mkota(4), 18)
        ElseIf monnum > 0 Then
            gyou23(0, 20, mkota(1), 18)
        End If
        PictureBox3.Image = img3
    End Sub

    Private Sub PictureBox1_MouseClick(sender As Object, e As MouseEventArgs) Handles PictureBox1.MouseClick
        Dim r As DialogResult = MessageBox.Show("クリックボードにコピーしますか？", "", MessageBoxButtons.YesNo, MessageBoxIcon.Information)

        'メッセージボックスを表示する
        'クリックボードにコピーする
        If (r = System.Windows.Forms.DialogResult.Yes) Then
            With PictureBox1
                If Not (.Image Is Nothing) Then
                    ' Passing True keeps the image on the clipboard after the program exits.
                    Clipboard.SetDataObject(.Image, True)
                End If
            End With
            MessageBox.Show("クリックボードにコピーしました。")
        End If
    End Sub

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
    ''' Closing this form also closes the two sheets that Button8 opens.
    ''' </summary>
    Private Sub Form51_Closed(sender As Object, e As EventArgs) Handles MyBase.Closed
        Form52.Close()
        Form53.Close()
    End Sub

    ''' <summary>
    ''' True while the value list is shown; syoki resets it together with the window height.
    ''' </summary>
    Dim b10 As Boolean
    Private Sub Button10_Click(sender As Object, e As EventArgs) Handles Button10.Click
        If b10 = False Then
            ' Enlarges the window so the RichTextBox below the preview comes into view; hiding
            ' restores height 655 and leaves the width as it is.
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

    Private Sub Form51_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' Starts with the value list and its button hidden.
        syoki()
    End Sub

    Private Sub Button9_Click(sender As Object, e As EventArgs) Handles Button9.Click
        ' Reopens Form55 as a new default instance; Button11 does the same for Form54.
        Form55.Close()
        Form55.Show()
    End Sub

    Private Sub Button11_Click(sender As Object, e As EventArgs) Handles Button11.Click
        Form54.Close()
        Form54.Show()
    End Sub
End Class
