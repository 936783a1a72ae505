''' <summary>問題D: Form41 and the sheets and forms it opens.</summary>
Public Class Group4Tests
    Friend Shared Sub Agrees(t As Integer, x As Item)
        Dim h = Nums(x.Heading)
        Select Case t
            Case 1
                ' all counts unordered pairs from h(0) red and h(1) white. With 3 red and 2 white
                ' there are 10 pairs: 3 are both red, 6 are mixed, and 10 - 3 = 7 hold a white
                ' one.
                Dim all = Comb(h(0) + h(1), 2)
                Equal(Frac(Comb(h(0), 2), all), x.Answer(1), "both red")
                Equal(Frac(h(0) * h(1), all), x.Answer(2), "one of each")
                Equal(Frac(all - Comb(h(0), 2), all), x.Answer(3), "a white one")
            Case 2
                Dim n = h(0), k = h(1)
                Equal(Frac(k, n), x.Answer(1), "Ａ wins")
                Equal(Frac(k, n), x.Answer(2), "Ｂ wins")
                ' Ａ and Ｂ draw in turn without return, so each wins alone with k/n but both with
                ' k(k-1) over n(n-1); 2 winners of 5 give 2/20.
                Equal(Frac(k * (k - 1), n * (n - 1)), x.Answer(3), "both win")
            Case 3
                Dim n = h(1), k = Nums(x.Part(3))(0)
                ' Two-digit numbers are made from cards 1 to n without repeating a card; n = 4
                ' gives 12 numbers, such as 12, 13, 14 and 21.
                Dim all = From i In Enumerable.Range(1, n) From j In Enumerable.Range(1, n) Where i <> j Select 10 * i + j
                Equal(Ways(n * (n - 1)), x.Answer(1), "numbers")
                Equal(Frac(all.Count(Function(v) v Mod 2 = 0), n * (n - 1)), x.Answer(2), "even")
                Equal(Frac(all.Count(Function(v) v Mod k = 0), n * (n - 1)), x.Answer(3), "multiple")
            Case 4
                Dim n = h(0)
                ' Each of n people has three hands, 3 ^ n in all. Ａ alone wins with 1/3 for two
                ' players and with 3 of 27, or 1/9, for three.
                Equal(Ways(3 ^ n), x.Answer(1), "hands")
                Equal("#1/3#", x.Answer(2), "draw")
                Equal(If(n = 2, "#1/3#", "#1/9#"), x.Answer(3), "Ａ alone wins")
            Case 5
                Dim pairs = Comb(h(0), 2)
                Equal(Ways(pairs), x.Answer(1), "pairs")
                ' Ａ is in h(0) - 1 of the pairs, and in only one pair with Ｂ.
                Equal(Frac(h(0) - 1, pairs), x.Answer(2), "Ａ chosen")
                Equal(Frac(1, pairs), x.Answer(3), "Ａ and Ｂ chosen")
            Case 6
                Dim s = Nums(x.Part(1))(0), d = Nums(x.Part(2))(0)
                Equal(Frac(Dice().Count(Function(v) v(0) + v(1) >= s), 36), x.Answer(1), "sum")
                Equal(Frac(Dice().Count(Function(v) Math.Abs(v(0) - v(1)) = d), 36), x.Answer(2), "difference")
                ' The larger die shows more in 15 of 36 outcomes, which is 5/12.
                Equal("#5/12#", x.Answer(3), "large die more")
            Case 7
                ' ways(s) counts the climbs of s stairs by 1, 2 or 3 steps; each term is the sum
                ' of the three before it: 1, 1, 2, 4, 7.
                Dim ways = {1, 1, 2}.ToList()
                While ways.Count <= h(0)
                    ways.Add(ways(ways.Count - 1) + ways(ways.Count - 2) + ways(ways.Count - 3))
                End While
                Equal(ways(h(0)).ToString() + "通り", x.Answer(0), "ways up")
                Equal(h(0).ToString(), x.Answer(1), "steps")
            Case 8
                ' Comb(h(1), h(2)) of the 2 ^ h(1) outcomes show h(2) heads, so 4 coins and 2
                ' heads give 6/16.
                Equal(Frac(Comb(h(1), h(2)), 2 ^ h(1)), x.Answer(0), "k heads")
        End Select
    End Sub

    Public Sub Problem1()
        MakeSet(Forms.Form41, 1, AddressOf Agrees)
    End Sub

    Public Sub Problem2()
        MakeSet(Forms.Form41, 2, AddressOf Agrees)
    End Sub

    Public Sub Problem3()
        MakeSet(Forms.Form41, 3, AddressOf Agrees)
    End Sub

    Public Sub Problem4()
        MakeSet(Forms.Form41, 4, AddressOf Agrees)
    End Sub

    Public Sub Problem5()
        MakeSet(Forms.Form41, 5, AddressOf Agrees)
    End Sub

    Public Sub Problem6()
        MakeSet(Forms.Form41, 6, AddressOf Agrees)
    End Sub

    ''' <summary>問題7, whose 値表示 lists the ways up, then 答え and the copy of the answers.</summary>
    Public Sub Problem7ValuesAndAnswers()
        Dim f = Forms.Form41
        MakeSet(f, 7, AddressOf Agrees)
        f.Button10.PerformClick()
        Dim listed = f.RichTextBox1.Text.Split({" / "}, StringSplitOptions.None)
        Equal(f.mkota(1), Ways(listed.Distinct().Count()), "listed ways")
        ' Every listed way must sum to mkota(2) with moves of at most 3, and the distinct ways
        ' must number mkota(1).
        IsTrue(listed.All(Function(w) Nums(w).Sum() = Integer.Parse(f.mkota(2)) AndAlso Nums(w).All(Function(s) s <= 3)), "ways of 1 to 3 steps")
        AnswersAndCopy(f)
    End Sub

    Public Sub Problem8()
        MakeSet(Forms.Form41, 8, AddressOf Agrees)
    End Sub

    ''' <summary>The sheets of a stairs set draw group 4's own step counts.</summary>
    Public Sub SheetsLoadAndPrint()
        Forms.Form31.Show()
        ' A Form31 set is made first, so the sheets opened from Form41 must match Form41's set and
        ' not one left by Form31.
        Forms.Form31.Button1.PerformClick()
        Generator.SheetsLoadAndPrint(Forms.Form41, 7, "Form42 Form43", AddressOf Agrees)
    End Sub

    Public Sub SelectionFeedsSheets()
        ' layouts(types(k - 1) - 1) reads the seventh and eighth characters of zakei for slots 1
        ' and 2, so zakei needs eight characters.
        Generator.SelectionFeedsSheets(Forms.Form41, {7, 8, 1, 4, 6, 3}, 確率印刷.Form41.zakei, "Form45 Form46 Form47", AddressOf Agrees)
    End Sub

    Public Sub SelectionWithEmptySlotIsRefused()
        Generator.SelectionWithEmptySlotIsRefused(Forms.Form45, "Form46 Form47")
    End Sub

    Public Sub CatalogueListsEight()
        Forms.Form41.Show()
        Forms.Form41.Button11.PerformClick()
        ' Form44 must list problems 1 to 8 and no 問題9.
        Catalogue(Forms.Form44.RichTextBox1.Text, 8)
    End Sub
End Class
