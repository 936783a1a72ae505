''' <summary>問題E: Form51 and the sheets and forms it opens.</summary>
Public Class Group5Tests
    Friend Shared Sub Agrees(t As Integer, x As Item)
        Dim h = Nums(x.Heading)
        Select Case t
            Case 1
                ' This uses the same pair counting as group 4's first problem, with boys and girls
                ' in place of red and white.
                Dim all = Comb(h(0) + h(1), 2)
                Equal(Frac(Comb(h(0), 2), all), x.Answer(1), "two boys")
                Equal(Frac(h(0) * h(1), all), x.Answer(2), "one of each")
                Equal(Frac(all - Comb(h(0), 2), all), x.Answer(3), "a girl")
            Case 2
                ' Each p from 0 to 7 is one subset of the three values in h, and bit i takes h(i).
                ' With 10, 50 and 100, p = 5 (binary 101) sums to 110, and p = 0 is the empty
                ' subset behind the fixed 1/8.
                Dim sums = From p In Enumerable.Range(0, 8) Select Enumerable.Range(0, 3).Sum(Function(i) If((p >> i) Mod 2 = 1, h(i), 0))
                Dim least = Nums(x.Part(1))(0), just = Nums(x.Part(2))(0)
                Equal(Frac(sums.Count(Function(s) s >= least), 8), x.Answer(1), "at least")
                Equal(Frac(sums.Count(Function(s) s = just), 8), x.Answer(2), "exactly")
                Equal("#1/8#", x.Answer(3), "nothing")
            Case 3
                Dim k = Nums(x.Part(1))(0)
                Equal(Frac(Dice().Count(Function(d) (d(0) + d(1)) Mod k = 0), 36), x.Answer(1), "sum")
                Equal(Frac(Dice().Count(Function(d) d(0) * d(1) Mod k = 0), 36), x.Answer(2), "product")
                ' Counting b as a multiple of a: a = 1 gives 6, a = 2 gives 3, a = 3 gives 2, and
                ' a = 4, 5 and 6 give one each. That is 14 of 36, or 7/18.
                Equal("#7/18#", x.Answer(3), "b a multiple of a")
            Case 4
                ' Balls are returned, so both draws range over all balls, (r + w) squared
                ' outcomes.
                Dim all = (h(0) + h(1)) ^ 2
                Equal(Frac(h(0) ^ 2, all), x.Answer(1), "red twice")
                Equal(Frac(h(0) * h(1), all), x.Answer(2), "red then white")
                Equal(Frac(h(0) ^ 2 + h(1) ^ 2, all), x.Answer(3), "same colour")
            Case 5
                ' Two named people among h(0) in a row stand together with 2/h(0), so 5 people
                ' give 2/5.
                Equal(Frac(2, h(0)), x.Answer(0), "side by side")
            Case 6
                ' Ａ sits in column c, read from the fourth answer, and in row r, read from the
                ' first sub-question text.
                Dim x1 = h(0), x2 = h(1), c = Integer.Parse(x.Answer(3)), r = Integer.Parse(x.Part(1))
                ' Column 1 with row x2 and column x1 with row 1 are the corners where routes begin
                ' and end, so Ａ may be at neither.
                IsTrue(Not (c = 1 AndAlso r = x2) AndAlso Not (c = x1 AndAlso r = 1), "Ａ is not the start or the end")
                ' Routes through Ａ multiply the ways from the start to Ａ by the ways from Ａ to the
                ' end.
                Equal(Ways(Steps(c - 1, x2 - r) * Steps(x1 - c, r - 1)), x.Answer(0), "ways through Ａ")
                ' The two street counts are compared joined into one string.
                Equal(x1.ToString() + x2.ToString(), x.Answer(1) + x.Answer(2), "streets")
        End Select
    End Sub

    Public Sub Problem1()
        MakeSet(Forms.Form51, 1, AddressOf Agrees)
    End Sub

    Public Sub Problem2()
        MakeSet(Forms.Form51, 2, AddressOf Agrees)
    End Sub

    Public Sub Problem3()
        MakeSet(Forms.Form51, 3, AddressOf Agrees)
    End Sub

    Public Sub Problem4()
        MakeSet(Forms.Form51, 4, AddressOf Agrees)
    End Sub

    ''' <summary>問題5, whose 値表示 lists the orders, then 答え and the copy of the answers.</summary>
    Public Sub Problem5ValuesAndAnswers()
        Dim f = Forms.Form51
        MakeSet(f, 5, AddressOf Agrees)
        f.Button10.PerformClick()
        Dim listed = f.RichTextBox1.Text.Split({" / "}, StringSplitOptions.None)
        ' Each order has one character per person, so four letters must give 4! = 24 distinct
        ' orders.
        Equal(CInt(Fact(listed(0).Length)), listed.Distinct().Count(), "every order once")
        AnswersAndCopy(f)
    End Sub

    Public Sub Problem6()
        MakeSet(Forms.Form51, 6, AddressOf Agrees)
    End Sub

    Public Sub SheetsLoadAndPrint()
        Generator.SheetsLoadAndPrint(Forms.Form51, 6, "Form52 Form53", AddressOf Agrees)
    End Sub

    Public Sub SelectionFeedsSheets()
        Generator.SelectionFeedsSheets(Forms.Form51, {6, 5, 1, 2, 3, 4}, 確率印刷.Form51.zakei, "Form55 Form56 Form57", AddressOf Agrees)
    End Sub

    Public Sub SelectionWithEmptySlotIsRefused()
        Generator.SelectionWithEmptySlotIsRefused(Forms.Form55, "Form56 Form57")
    End Sub

    Public Sub CatalogueListsSix()
        Forms.Form51.Show()
        Forms.Form51.Button11.PerformClick()
        Catalogue(Forms.Form54.RichTextBox1.Text, 6)
    End Sub
End Class
