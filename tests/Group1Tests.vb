''' <summary>問題A: Form11 and the sheets and forms it opens.</summary>
Public Class Group1Tests
    ''' <summary>Checks one variant of problem type t against the numbers in its texts.</summary>
    Friend Shared Sub Agrees(t As Integer, x As Item)
        ' Each case rebuilds the answers of one variant from the numbers read out of its heading
        ' or sub-question texts and compares them with the stored answers. A change to the
        ' generator's wording or to its answers fails here.
        Select Case t
            Case 1
                ' Each coin has two faces and each janken hand three shapes, so 3 players give 3 ^
                ' 3 = 27 ways.
                Equal(Ways(2 ^ Nums(x.Part(1))(0)), x.Answer(1), "coins")
                Equal(Ways(3 ^ Nums(x.Part(2))(0)), x.Answer(2), "janken")
                Dim n = Nums(x.Part(3))
                ' Only the second and fourth numbers of the text are multiplied; the others are
                ' skipped.
                Equal(Ways(n(1) * n(3)), x.Answer(3), "two cards")
            Case 2
                Equal(Ways(Fact(Nums(x.Part(1))(1))), x.Answer(1), "all cards")
                Dim d = Nums(x.Part(2))
                ' This counts ordered picks of d(3) cards from d(1) cards: 5 cards and 3 picks
                ' give 120 \ 2 = 60.
                Equal(Ways(Fact(d(1)) \ Fact(d(1) - d(3))), x.Answer(2), "some cards")
                Dim j = Nums(x.Part(3))
                ' The ordered picks for the first row are multiplied by the j(4)! orders of the
                ' second row.
                Equal(Ways((Fact(j(1)) \ Fact(j(1) - j(3))) * Fact(j(4))), x.Answer(3), "two rows")
            Case 3
                Dim a = Nums(x.Heading)(0)
                Equal("1通り", x.Answer(1), "all one face")
                Equal(Ways(a), x.Answer(2), "one coin")
                Equal(Ways(Comb(a, Nums(x.Part(3))(0))), x.Answer(3), "b coins")
            Case 4
                Dim h = Nums(x.Heading)
                ' The range runs from the first heading number to the second, inclusive: 1 and 4
                ' give four values starting at 1.
                Dim all = Numbers(Enumerable.Range(h(0), h(1) - h(0) + 1))
                ' even holds the remainder to match: 0 when the text asks for 偶数, and 1 otherwise.
                Dim even = If(x.Part(2).Contains("偶数"), 0, 1)
                Equal(Ways(all.Count), x.Answer(1), "orders")
                Equal(Ways(all.Where(Function(n) n Mod 2 = even).Count), x.Answer(2), "parity")
                Dim c = Nums(x.Part(3))(1)
                Equal(Ways(all.Where(Function(n) n Mod c = 0).Count), x.Answer(3), "multiples")
            Case 5, 6
                Dim all = Numbers(Nums(x.Heading).Take(4))
                Equal(Ways(all.Count), x.Answer(1), "numbers")
                Equal(Ways(all.Where(Function(n) n Mod 2 = 0).Count), x.Answer(2), "even")
                Dim c = Nums(x.Part(3))(0)
                Equal(Ways(all.Where(Function(n) n > c).Count), x.Answer(3), "greater")
        End Select
    End Sub

    ''' <summary>Checks that no text of the sub-questions cols repeats within the set.</summary>
    Private Shared Sub NoRepeats(f As Object, ParamArray cols() As Integer)
        For Each c In cols
            ' Variant v of sub-question c is stored at index 10 * c + v, so c = 2 compares
            ' mondai(21) to mondai(26). Fewer than six distinct texts means two variants repeat.
            Equal(6, Enumerable.Range(10 * c + 1, 6).Select(Function(i) CStr(f.mondai(i))).Distinct().Count(), "six different (" & c & ")")
        Next
    End Sub

    Public Sub Problem1()
        MakeSet(Forms.Form11, 1, AddressOf Agrees)
        ' All three sub-questions of problem 1 must differ between the six variants.
        NoRepeats(Forms.Form11, 1, 2, 3)
    End Sub

    Public Sub Problem2()
        MakeSet(Forms.Form11, 2, AddressOf Agrees)
        ' For problem 2, only sub-questions 2 and 3 are checked for repeats.
        NoRepeats(Forms.Form11, 2, 3)
    End Sub

    Public Sub Problem3()
        MakeSet(Forms.Form11, 3, AddressOf Agrees)
    End Sub

    ''' <summary>問題4, then 値表示 lists its numbers, 答え writes the answers, and they copy.</summary>
    Public Sub Problem4ValuesAndAnswers()
        Dim f = Forms.Form11
        MakeSet(f, 4, AddressOf Agrees)
        ' Button10 toggles the value list: it is hidden at first, shown after one click and hidden
        ' again after the next.
        IsTrue(f.Button10.Visible AndAlso Not f.RichTextBox1.Visible, "values hidden")
        f.Button10.PerformClick()
        IsTrue(f.RichTextBox1.Visible, "values shown")
        ' Splitting on "/" gives one piece more than there are separators, hence the minus one;
        ' the separator count must equal mkota(2).
        Equal(f.mkota(2), Ways(f.RichTextBox1.Text.Split("/"c).Count - 1), "listed numbers")
        f.Button10.PerformClick()
        IsTrue(Not f.RichTextBox1.Visible, "values hidden again")
        AnswersAndCopy(f)
    End Sub

    Public Sub Problem5()
        MakeSet(Forms.Form11, 5, AddressOf Agrees)
    End Sub

    Public Sub Problem6()
        MakeSet(Forms.Form11, 6, AddressOf Agrees)
    End Sub

    Public Sub SheetsLoadAndPrint()
        Generator.SheetsLoadAndPrint(Forms.Form11, 3, "Form12 Form13", AddressOf Agrees)
    End Sub

    Public Sub SelectionFeedsSheets()
        ' Slot k gets type types(k - 1), so slot 1 holds problem 6, and its layout is the sixth
        ' character of "111111".
        Generator.SelectionFeedsSheets(Forms.Form11, {6, 1, 4, 2, 5, 3}, "111111", "Form15 Form16 Form17", AddressOf Agrees)
    End Sub

    Public Sub SelectionWithEmptySlotIsRefused()
        Generator.SelectionWithEmptySlotIsRefused(Forms.Form15, "Form16 Form17")
    End Sub

    Public Sub CatalogueListsSix()
        Forms.Form11.Show()
        Forms.Form11.Button11.PerformClick()
        ' Button11 opens Form14, whose text must list problems 1 to 6 and no 問題7.
        Catalogue(Forms.Form14.RichTextBox1.Text, 6)
    End Sub

    ''' <summary>A click on the preview asks, copies and says so.</summary>
    Public Sub PictureCopies()
        MakeSet(Forms.Form11, 1, AddressOf Agrees)
        Copies(Forms.Form11.PictureBox1)
    End Sub
End Class
