''' <summary>問題C: Form31 and the sheets and forms it opens.</summary>
Public Class Group3Tests
    Friend Shared Sub Agrees(t As Integer, x As Item)
        Dim h = Nums(x.Heading)
        Select Case t
            Case 1
                Dim n = h(0)
                ' With n = 3 coins, all heads is 1/8, exactly one head is 3/8, and at least one
                ' tail is 7/8, the complement of all heads.
                Equal(Frac(1, 2 ^ n), x.Answer(1), "all heads")
                Equal(Frac(n, 2 ^ n), x.Answer(2), "one head")
                Equal(Frac(2 ^ n - 1, 2 ^ n), x.Answer(3), "a tail")
            Case 2
                Dim k = Nums(x.Part(1))(0), m = Nums(x.Part(2))(0), a = Nums(x.Part(3))(0)
                ' Faces 1 to 6 hold 6 \ k multiples of k, so k = 4 leaves only 4. At least m
                ' leaves 7 - m faces, so m = 5 gives 5 and 6.
                Equal(Frac(6 \ k, 6), x.Answer(1), "multiple")
                Equal(Frac(7 - m, 6), x.Answer(2), "at least")
                Equal(Frac(a, 6), x.Answer(3), "at most")
            Case 3
                Dim s = Nums(x.Part(1))(0)
                Dim odd = x.Part(3).Contains("奇数")
                Equal(Frac(Dice().Count(Function(d) d(0) + d(1) = s), 36), x.Answer(1), "sum")
                Equal(Frac(1, 6), x.Answer(2), "doubles")
                ' An odd product needs both dice odd, 3 * 3 = 9 of 36; an even product takes the
                ' other 27.
                Equal(Frac(If(odd, 9, 27), 36), x.Answer(3), "product")
            Case 4
                Dim n = h(1), k = Nums(x.Part(2))(0)
                ' Primes up to n are counted from 2, 3, 5 and 7 only; n = 8 counts all four.
                Dim primes = {2, 3, 5, 7}.Count(Function(p) p <= n)
                ' h(1) is the top card n, with n \ 2 even cards, so 9 cards give 4.
                Equal(Frac(n \ 2, n), x.Answer(1), "even")
                Equal(Frac(n \ k, n), x.Answer(2), "multiple")
                Equal(Frac(primes, n), x.Answer(3), "prime")
            Case 5
                Dim fib = {1, 1}.ToList()
                ' fib(s) counts the climbs of s stairs by 1 or 2 steps: fib(0) = fib(1) = 1, and 4
                ' stairs run 1, 1, 2, 3, 5, which gives 5.
                While fib.Count <= h(0)
                    fib.Add(fib(fib.Count - 1) + fib(fib.Count - 2))
                End While
                Equal(Ways(fib(h(0))), x.Answer(0), "ways up")
                Equal(h(0).ToString(), x.Answer(1), "steps")
            Case 6
                ' Red balls are taken over all balls of the three colours in the heading.
                Equal(Frac(h(0), h(0) + h(1) + h(2)), x.Answer(0), "red")
        End Select
    End Sub

    Public Sub Problem1()
        MakeSet(Forms.Form31, 1, AddressOf Agrees)
    End Sub

    Public Sub Problem2()
        MakeSet(Forms.Form31, 2, AddressOf Agrees)
    End Sub

    Public Sub Problem3()
        MakeSet(Forms.Form31, 3, AddressOf Agrees)
    End Sub

    Public Sub Problem4()
        MakeSet(Forms.Form31, 4, AddressOf Agrees)
    End Sub

    ''' <summary>問題5, whose 値表示 lists the ways up, then 答え and the copy of the answers.</summary>
    Public Sub Problem5ValuesAndAnswers()
        Dim f = Forms.Form31
        MakeSet(f, 5, AddressOf Agrees)
        f.Button10.PerformClick()
        IsTrue(f.RichTextBox1.Visible, "values shown")
        Dim listed = f.RichTextBox1.Text.Split({" / "}, StringSplitOptions.None)
        ' The list splits on " / " into ways. Their distinct count must equal mkota(1), and every
        ' way must sum to mkota(2) with no move over 2.
        Equal(f.mkota(1), Ways(listed.Distinct().Count()), "listed ways")
        IsTrue(listed.All(Function(w) Nums(w).Sum() = Integer.Parse(f.mkota(2)) AndAlso Nums(w).All(Function(s) s <= 2)), "ways of 1 or 2 steps")
        AnswersAndCopy(f)
    End Sub

    Public Sub Problem6()
        MakeSet(Forms.Form31, 6, AddressOf Agrees)
    End Sub

    Public Sub SheetsLoadAndPrint()
        Generator.SheetsLoadAndPrint(Forms.Form31, 5, "Form32 Form33", AddressOf Agrees)
    End Sub

    Public Sub SelectionFeedsSheets()
        Generator.SelectionFeedsSheets(Forms.Form31, {5, 6, 1, 2, 3, 4}, 確率印刷.Form31.zakei, "Form35 Form36 Form37", AddressOf Agrees)
    End Sub

    Public Sub SelectionWithEmptySlotIsRefused()
        Generator.SelectionWithEmptySlotIsRefused(Forms.Form35, "Form36 Form37")
    End Sub

    Public Sub CatalogueListsSix()
        Forms.Form31.Show()
        Forms.Form31.Button11.PerformClick()
        Catalogue(Forms.Form34.RichTextBox1.Text, 6)
    End Sub
End Class
