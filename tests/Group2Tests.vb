''' <summary>問題B: Form21 and the sheets and forms it opens.</summary>
Public Class Group2Tests
    Friend Shared Sub Agrees(t As Integer, x As Item)
        ' h holds the heading's numbers; each case reads h(0) as its own count of people, teams,
        ' sides or streets.
        Dim h = Nums(x.Heading)
        Select Case t
            Case 1
                ' Chair and vice-chair are ordered, so 5 people give 5 * 4 = 20; an unordered two
                ' gives Comb(5, 2) = 10.
                Equal(Ways(h(0) * (h(0) - 1)), x.Answer(1), "chair and vice-chair")
                Equal(Ways(Comb(h(0), 2)), x.Answer(2), "two")
                Equal(Ways(Comb(h(0), 3)), x.Answer(3), "three")
            Case 2
                ' Problems 2, 5 and 6 keep their single answer at index 0; a league of 6 teams
                ' expects "15試合".
                Equal(Comb(h(0), 2).ToString() + "試合", x.Answer(0), "round robin")
            Case 3
                Dim n = h(0), diagonals = 0
                For a As Integer = 0 To n - 1
                    ' b starts at a + 2 to skip neighbours, and the first and last vertex also
                    ' form a side. A pentagon counts (0,2), (0,3), (1,3), (1,4) and (2,4), which
                    ' gives 5 diagonals.
                    For b As Integer = a + 2 To n - 1
                        If Not (a = 0 AndAlso b = n - 1) Then diagonals += 1
                    Next
                Next
                Equal(diagonals.ToString() + "本", x.Answer(1), "diagonals")
                Equal(Comb(n, 3).ToString() + "個", x.Answer(2), "triangles")
                Equal(Comb(n, 4).ToString() + "個", x.Answer(3), "quadrilaterals")
            Case 4
                Dim s = Nums(x.Part(2))(0), k = Nums(x.Part(3))(0)
                ' Two dice give 6 * 6 = 36 outcomes; the sum and product counts walk every pair
                ' from Dice.
                Equal("36通り", x.Answer(1), "all")
                Equal(Ways(Dice().Count(Function(d) d(0) + d(1) = s)), x.Answer(2), "sum")
                Equal(Ways(Dice().Count(Function(d) d(0) * d(1) Mod k = 0)), x.Answer(3), "product")
            Case 5
                ' Two of h(0) boys are chosen without order, times one of h(1) girls.
                Equal(Ways(Comb(h(0), 2) * h(1)), x.Answer(0), "two boys and a girl")
            Case 6
                ' Each street count minus one gives the blocks walked in that direction.
                Equal(Ways(Steps(h(0) - 1, h(1) - 1)), x.Answer(0), "ways")
                Equal(h(0).ToString(), x.Answer(1), "vertical streets")
                Equal(h(1).ToString(), x.Answer(2), "horizontal streets")
        End Select
    End Sub

    Public Sub Problem1()
        MakeSet(Forms.Form21, 1, AddressOf Agrees)
    End Sub

    Public Sub Problem2()
        MakeSet(Forms.Form21, 2, AddressOf Agrees)
    End Sub

    Public Sub Problem3()
        MakeSet(Forms.Form21, 3, AddressOf Agrees)
    End Sub

    ''' <summary>問題4, whose 値表示 lists the cases, then 答え and the copy of the answers.</summary>
    Public Sub Problem4ValuesAndAnswers()
        Dim f = Forms.Form21
        MakeSet(f, 4, AddressOf Agrees)
        f.Button10.PerformClick()
        IsTrue(f.RichTextBox1.Visible, "values shown")
        Dim lines = f.RichTextBox1.Text.Split(CChar(vbLf))
        ' The count of "(" characters on the first listed line must equal mkota(3), and on the
        ' second line mkota(4).
        Equal(f.mkota(3), Ways(lines(0).Split("("c).Length - 1), "listed sums")
        Equal(f.mkota(4), Ways(lines(1).Split("("c).Length - 1), "listed products")
        AnswersAndCopy(f)
    End Sub

    Public Sub Problem5()
        MakeSet(Forms.Form21, 5, AddressOf Agrees)
    End Sub

    Public Sub Problem6()
        MakeSet(Forms.Form21, 6, AddressOf Agrees)
    End Sub

    Public Sub SheetsLoadAndPrint()
        Generator.SheetsLoadAndPrint(Forms.Form21, 6, "Form22 Form23", AddressOf Agrees)
    End Sub

    Public Sub SelectionFeedsSheets()
        ' Layouts come from Form21.zakei, which has one character per problem type.
        Generator.SelectionFeedsSheets(Forms.Form21, {6, 1, 2, 3, 4, 5}, 確率印刷.Form21.zakei, "Form25 Form26", AddressOf Agrees)
    End Sub

    Public Sub SelectionWithEmptySlotIsRefused()
        Generator.SelectionWithEmptySlotIsRefused(Forms.Form25, "Form26")
    End Sub

    Public Sub CatalogueListsSix()
        Forms.Form21.Show()
        Forms.Form21.Button11.PerformClick()
        Catalogue(Forms.Form24.RichTextBox1.Text, 6)
    End Sub
End Class
