''' <summary>問題F: Form61 and the sheets and forms it opens.</summary>
Public Class Group6Tests
    Friend Shared Sub Agrees(t As Integer, x As Item)
        Dim h = Nums(x.Heading)
        Select Case t
            Case 1
                ' Ａ, Ｂ and Ｃ draw in turn from n lots with k winners, which makes n(n-1)(n-2)
                ' ordered draws. With n = 5 and k = 2, Ａ alone wins in 2 * 3 * 2 = 12 of 60.
                Dim n = h(0), k = h(1), all = n * (n - 1) * (n - 2)
                Equal(Frac(k * (n - k) * (n - k - 1), all), x.Answer(1), "Ａ alone wins")
                ' Ｃ wins with the same k/n as the first drawer.
                Equal(Frac(k, n), x.Answer(2), "Ｃ wins")
                Equal(Frac((n - k) * (n - k - 1) * (n - k - 2), all), x.Answer(3), "all lose")
            Case 2
                Dim n = h(1), k = Nums(x.Part(2))(1)
                ' These are the unordered pairs i < j of cards 1 to n, Comb(n, 2) of them.
                Dim pairs = From i In Enumerable.Range(1, n) From j In Enumerable.Range(1, n) Where i < j Select {i, j}
                Equal(Frac(pairs.Count(Function(p) (p(0) + p(1)) Mod 2 = 0), Comb(n, 2)), x.Answer(1), "even sum")
                Equal(Frac(pairs.Count(Function(p) p(0) * p(1) Mod k = 0), Comb(n, 2)), x.Answer(2), "product")
                ' There are (n + 1) \ 2 odd cards; n = 5 has 1, 3 and 5, so 3 of 10 pairs are both
                ' odd.
                Equal(Frac(Comb((n + 1) \ 2, 2), Comb(n, 2)), x.Answer(3), "both odd")
            Case 3
                ' The vertex letters before の頂点 are counted by dropping its three characters:
                ' ＡＢＣＤＥの頂点 has length 8, so n = 5.
                Dim n = Text.RegularExpressions.Regex.Match(x.Heading, "[Ａ-Ｆ]+の頂点").Length - 3
                ' The piece starts at Ａ and moves one letter per step, wrapping at n; with n = 5,
                ' 6 moves land on Ｂ.
                Dim vertex = Function(moves As Integer) "ＡＢＣＤＥＦ"(moves Mod n)
                Equal(Frac(Enumerable.Range(1, 6).Count(Function(d) vertex(d) = "Ｂ"c), 6), x.Answer(1), "Ｂ after one")
                Equal(Frac(Dice().Count(Function(d) vertex(d(0) + d(1)) = "Ａ"c), 36), x.Answer(2), "Ａ after two")
                Equal(Frac(Dice().Count(Function(d) vertex(d(0) + d(1)) = "Ｃ"c), 36), x.Answer(3), "Ｃ after two")
            Case 4
                Dim k = Nums(x.Part(3))(0)
                ' The two dice give x and y: y = x holds in 6 of 36 outcomes and y > x in 15.
                Equal("#1/6#", x.Answer(1), "on y = x")
                Equal("#5/12#", x.Answer(2), "y > x")
                Equal(Frac(Dice().Count(Function(d) d(0) + d(1) = k), 36), x.Answer(3), "on x + y = k")
            Case 5
                ' Nobody gets their own in 2 of 6, 9 of 24 and 44 of 120 arrangements for 3, 4 and
                ' 5 people, indexed by h(0) - 3.
                Equal({"#1/3#", "#3/8#", "#11/30#"}(h(0) - 3), x.Answer(0), "nobody gets their own")
            Case 6
                ' k is the heading's last number, the count of 2-steps.
                Dim n = h(0), k = h(h.Length - 1)
                ' With k 2-steps the climb has n - 2k 1-steps, n - k moves in all, and chooses
                ' which moves are 2-steps; n = 5 and k = 2 give Comb(3, 2) = 3.
                Equal(Ways(Comb(n - k, k)), x.Answer(0), "ways with k 2-steps")
                Equal(n.ToString(), x.Answer(1), "steps")
        End Select
    End Sub

    Public Sub Problem1()
        MakeSet(Forms.Form61, 1, AddressOf Agrees)
    End Sub

    Public Sub Problem2()
        MakeSet(Forms.Form61, 2, AddressOf Agrees)
    End Sub

    Public Sub Problem3()
        MakeSet(Forms.Form61, 3, AddressOf Agrees)
    End Sub

    Public Sub Problem4()
        MakeSet(Forms.Form61, 4, AddressOf Agrees)
    End Sub

    ''' <summary>問題5, whose 値表示 lists the exchanges, then 答え and the copy of the answers.</summary>
    Public Sub Problem5ValuesAndAnswers()
        Dim f = Forms.Form61
        MakeSet(f, 5, AddressOf Agrees)
        f.Button10.PerformClick()
        Dim listed = f.RichTextBox1.Text.Split({" / "}, StringSplitOptions.None)
        ' Position i of each listed exchange must not hold the letter at position i of ＡＢＣＤＥ.
        IsTrue(listed.All(Function(r) Enumerable.Range(0, r.Length).All(Function(i) r(i) <> "ＡＢＣＤＥ"(i))), "nobody gets their own")
        AnswersAndCopy(f)
    End Sub

    Public Sub Problem6()
        MakeSet(Forms.Form61, 6, AddressOf Agrees)
    End Sub

    ''' <summary>The question sheet takes 細字 from Form61, and the sheets draw its stairs.</summary>
    Public Sub SheetsLoadAndPrint()
        Forms.Form61.Show()
        ' RadioButton2 is set before the sheets open, so Form62 is first drawn in 細字. RadioButton1
        ' and a second Button8 click redraw it, and it must then carry more ink.
        Forms.Form61.RadioButton2.Checked = True
        Generator.SheetsLoadAndPrint(Forms.Form61, 6, "Form62 Form63", AddressOf Agrees)
        Dim thin = Ink(Forms.Form62.PictureBox1.Image)
        Forms.Form61.RadioButton1.Checked = True
        Forms.Form61.Button8.PerformClick()
        IsTrue(Ink(Forms.Form62.PictureBox1.Image) > thin, "太字 inks more than 細字")
    End Sub

    Public Sub SelectionFeedsSheets()
        Generator.SelectionFeedsSheets(Forms.Form61, {6, 5, 1, 2, 3, 4}, 確率印刷.Form61.zakei, "Form65 Form66 Form67", AddressOf Agrees)
    End Sub

    Public Sub SelectionWithEmptySlotIsRefused()
        Generator.SelectionWithEmptySlotIsRefused(Forms.Form65, "Form66 Form67")
    End Sub

    Public Sub CatalogueListsSix()
        Forms.Form61.Show()
        Forms.Form61.Button11.PerformClick()
        Catalogue(Forms.Form64.RichTextBox1.Text, 6)
    End Sub
End Class
