''' <summary>問題A: Form11 and the sheets and forms it opens.</summary>
Public Class Group1Tests
    ''' <summary>Checks one variant of problem type t against the numbers in its texts.</summary>
    Friend Shared Sub Agrees(t As Integer, x As Item)
        Select Case t
            Case 1
                Equal(Ways(2 ^ Nums(x.Part(1))(0)), x.Answer(1), "coins")
                Equal(Ways(3 ^ Nums(x.Part(2))(0)), x.Answer(2), "janken")
                Dim n = Nums(x.Part(3))
                Equal(Ways(n(1) * n(3)), x.Answer(3), "two cards")
            Case 2
                Equal(Ways(Fact(Nums(x.Part(1))(1))), x.Answer(1), "all cards")
                Dim d = Nums(x.Part(2))
                Equal(Ways(Fact(d(1)) \ Fact(d(1) - d(3))), x.Answer(2), "some cards")
                Dim j = Nums(x.Part(3))
                Equal(Ways((Fact(j(1)) \ Fact(j(1) - j(3))) * Fact(j(4))), x.Answer(3), "two rows")
            Case 3
                Dim a = Nums(x.Heading)(0)
                Equal("1通り", x.Answer(1), "all one face")
                Equal(Ways(a), x.Answer(2), "one coin")
                Equal(Ways(Comb(a, Nums(x.Part(3))(0))), x.Answer(3), "b coins")
            Case 4
                Dim h = Nums(x.Heading)
                Dim all = Numbers(Enumerable.Range(h(0), h(1) - h(0) + 1))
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

    Private Shared Function Problem(t As Integer) As 確率印刷.Form11
        Dim f = Forms.Form11
        f.Show()
        CType(f.Controls("Button" + t.ToString()), Button).PerformClick()
        Equal(t, f.monnum, "monnum")
        For v As Integer = 1 To 6
            Agrees(t, New Item(f.mondai, f.monkotas, v))
        Next
        Return f
    End Function

    Public Sub Problem1()
        Problem(1)
    End Sub

    Public Sub Problem2()
        Problem(2)
    End Sub

    Public Sub Problem3()
        Problem(3)
    End Sub

    Public Sub Problem5()
        Problem(5)
    End Sub

    Public Sub Problem6()
        Problem(6)
    End Sub


    ''' <summary>問題4, then 値表示 lists its numbers and 答え writes the answers.</summary>
    Public Sub Problem4ValuesAndAnswers()
        Dim f = Problem(4)
        IsTrue(f.Button10.Visible AndAlso Not f.RichTextBox1.Visible, "values hidden")
        f.Button10.PerformClick()
        IsTrue(f.RichTextBox1.Visible, "values shown")
        Equal(f.mkota(2), Ways(f.RichTextBox1.Text.Split("/"c).Count - 1), "listed numbers")
        f.Button10.PerformClick()
        IsTrue(Not f.RichTextBox1.Visible, "values hidden again")
        Dim before = Ink(f.PictureBox3.Image)
        f.Button7.PerformClick()
        IsTrue(Ink(f.PictureBox3.Image) > before, "answers drawn")
    End Sub

    ''' <summary>同6題印刷: Form12 and Form13 load the set of Form11 and print it.</summary>
    Public Sub SheetsLoadAndPrint()
        Dim f = Problem(3)
        f.Button8.PerformClick()
        Dim q = Forms.Form12, a = Forms.Form13
        IsTrue(q.Visible AndAlso a.Visible, "sheets open")
        Equal(f.monnum, q.monnum, "question sheet type")
        For i As Integer = 1 To 36
            Equal(f.mondai(i), q.mondai(i), "question " + i.ToString())
            Equal(f.monkotas(i), a.monkotas(i), "answer " + i.ToString())
        Next
        IsTrue(Ink(q.PictureBox1.Image) > 0 AndAlso Ink(a.PictureBox1.Image) > 0, "sheets drawn")
        Prints(q.Button1)
        Prints(a.Button1)
    End Sub

    Public Sub PrintWithoutProblemIsRefused()
        Dim f = Forms.Form11
        f.Show()
        Using b As New Boxes(DialogResult.OK)
            f.Button8.PerformClick()
            Equal("エラー|問題が選ばれていません。", b.Seen.Single())
        End Using
        IsTrue(Not Forms.Form12.Visible, "no sheet")
    End Sub

    ''' <summary>選択印刷: Form15 with mixed types feeds Form16 and Form17.</summary>
    Public Sub SelectionFeedsSheets()
        Forms.Form11.Show()
        Forms.Form11.Button9.PerformClick()
        Dim s = Forms.Form15
        Dim types = {6, 1, 4, 2, 5, 3}
        Choose(s, types)
        s.RadioButton2.Checked = True
        s.Button1.PerformClick()
        For k As Integer = 1 To 6
            Agrees(types(k - 1), New Item(s.mondai, s.monkotas, k))
            Equal("1", s.za(k), "layout")
            Equal(s.mondai(10 + k), Forms.Form16.mondai(10 + k), "question sheet")
            Equal(s.monkotas(30 + k), Forms.Form17.monkotas(30 + k), "answer sheet")
            Equal(s.moniti(40 + k), Forms.Form17.moniti(40 + k), "answer place")
        Next
        IsTrue(Forms.Form16.Visible AndAlso Forms.Form17.Visible, "sheets open")
    End Sub

    Public Sub SelectionWithEmptySlotIsRefused()
        Dim s = Forms.Form15
        s.Show()
        Choose(s, {1, 2, 3, 4, 5})
        Using b As New Boxes(DialogResult.OK)
            s.Button1.PerformClick()
            Equal("エラー|問題が選ばれていません。", b.Seen.Single())
        End Using
        IsTrue(Not Forms.Form16.Visible AndAlso Not Forms.Form17.Visible, "no sheets")
    End Sub

    ''' <summary>問題表示 lists one example of each of the six types.</summary>
    Public Sub CatalogueListsSix()
        Forms.Form11.Show()
        Forms.Form11.Button11.PerformClick()
        Catalogue(Forms.Form14.RichTextBox1.Text, 6)
    End Sub

    Public Sub PictureCopies()
        Forms.Form11.Show()
        Problem(1)
        Copies(Forms.Form11.PictureBox1)
    End Sub
End Class
