''' <summary>
''' What the tests need of the screen: the program's default forms, a pump for pending window
''' messages, and an answer to the next message box.
''' </summary>
Friend Module Ui
    Public ReadOnly Property Forms As 確率印刷.My.MyProject.MyForms
        Get
            Return 確率印刷.My.MyProject.Forms
        End Get
    End Property

    Public Sub Pump()
        Application.DoEvents()
    End Sub

    Public Sub CloseAll()
        For Each f As Form In Application.OpenForms.Cast(Of Form)().ToList()
            f.Close()
        Next
        Pump()
    End Sub
End Module

''' <summary>
''' Answers the message boxes that the next action shows, in order, and keeps their captions and
''' texts.
''' </summary>
Friend Class Boxes
    Implements IDisposable
    Public ReadOnly Seen As New List(Of String)
    Private ReadOnly answers As Queue(Of DialogResult)
    Private WithEvents timer As New Timer With {.Interval = 50}

    Public Sub New(ParamArray answers() As DialogResult)
        Me.answers = New Queue(Of DialogResult)(answers)
        timer.Start()
    End Sub

    Private Sub Tick(sender As Object, e As EventArgs) Handles timer.Tick
        For Each f As Form In Application.OpenForms.Cast(Of Form)().ToList()
            If f.Modal AndAlso answers.Count > 0 Then
                Dim text As Reflection.FieldInfo = f.GetType().GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
                Seen.Add(f.Text + "|" + If(text Is Nothing, f.GetType().Name, CStr(text.GetValue(f))))
                f.DialogResult = answers.Dequeue()
            End If
        Next
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        timer.Dispose()
    End Sub
End Class

Friend Module Jobs
    ''' <summary>The number of pixels of an image that are not white or empty.</summary>
    Public Function Ink(img As Image) As Integer
        Dim bmp As New Bitmap(img)
        Dim n As Integer
        For y As Integer = 0 To bmp.Height - 1 Step 2
            For x As Integer = 0 To bmp.Width - 1 Step 2
                Dim c = bmp.GetPixel(x, y)
                If c.A > 0 AndAlso c.ToArgb() <> Color.White.ToArgb() Then n += 1
            Next
        Next
        Return n
    End Function

    ''' <summary>Picks problem types(k) in slot k+1 of a selection form.</summary>
    Public Sub Choose(form As Form, types() As Integer)
        For k As Integer = 0 To types.Length - 1
            CType(form.Controls("ComboBox" + (k + 1).ToString()), ComboBox).SelectedIndex = types(k) - 1
        Next
    End Sub

    ''' <summary>印刷 with OK in the print dialog and page setup; a PDF lands in ~/PDF.</summary>
    Public Sub Prints(button As Button)
        Dim dir = IO.Path.Combine(Environment.GetEnvironmentVariable("HOME"), "PDF")
        Dim before = If(IO.Directory.Exists(dir), IO.Directory.GetFiles(dir).Length, 0)
        Using b As New Boxes(DialogResult.OK, DialogResult.OK)
            button.PerformClick()
            Equal(2, b.Seen.Count, "print dialogs")
        End Using
        Dim until = DateTime.Now.AddSeconds(30)
        While (Not IO.Directory.Exists(dir) OrElse IO.Directory.GetFiles(dir).Length = before) AndAlso DateTime.Now < until
            Threading.Thread.Sleep(200)
        End While
        Equal(before + 1, IO.Directory.GetFiles(dir).Length, "printed PDFs")
    End Sub

    ''' <summary>A click on the picture asks, copies and says so.</summary>
    Public Sub Copies(box As PictureBox)
        Using b As New Boxes(DialogResult.Yes, DialogResult.OK)
            GetType(Control).GetMethod("OnMouseClick", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(box, {New MouseEventArgs(MouseButtons.Left, 1, 5, 5, 0)})
            Equal("|クリックボードにコピーしますか？,|クリックボードにコピーしました。", String.Join(",", b.Seen))
        End Using
    End Sub

    ''' <summary>A catalogue lists 問題1 to 問題n, each with a heading.</summary>
    Public Sub Catalogue(text As String, n As Integer)
        For t As Integer = 1 To n
            IsTrue(text.Contains("問題" + t.ToString() + vbLf + "　"), "example " + t.ToString())
        Next
        IsTrue(Not text.Contains("問題" + (n + 1).ToString()), "no more than " + n.ToString())
    End Sub
End Module

''' <summary>
''' The jobs every generator form FormN1 shares with the forms it opens, driven as a user would.
''' </summary>
Friend Module Generator
    ''' <summary>The button of problem t: Button1-6, then Button12 and 13 for 問題7 and 8.</summary>
    Public Function ProblemButton(f As Form, t As Integer) As Button
        Return Btn(f, "Button" + If(t <= 6, t, t + 5).ToString())
    End Function

    ''' <summary>A form's controls by name, as late binding sees only public members.</summary>
    Public Function Btn(f As Form, name As String) As Button
        Return CType(f.Controls(name), Button)
    End Function

    ''' <summary>The default instance of a form that the last action opened.</summary>
    Public Function Opened(name As String) As Object
        Dim f = CallByName(Forms, name, CallType.Get)
        IsTrue(f.Visible, name + " open")
        Return f
    End Function

    ''' <summary>Whether any of the named forms is open.</summary>
    Public Function Shown(names As String) As Boolean
        Return Application.OpenForms.Cast(Of Form)().Any(Function(f) names.Split().Contains(f.Name))
    End Function

    Public Function Pic(f As Form, name As String) As PictureBox
        Return CType(f.Controls(name), PictureBox)
    End Function

    ''' <summary>Makes the set of problem t and checks each of its six variants.</summary>
    Public Sub MakeSet(f As Object, t As Integer, agrees As Action(Of Integer, Item))
        f.Show()
        ProblemButton(f, t).PerformClick()
        Equal(t, f.monnum, "monnum")
        For v As Integer = 1 To 6
            agrees(t, New Item(f.mondai, f.monkotas, v))
        Next
    End Sub

    ''' <summary>
    ''' 同6題印刷 refuses without a problem, then opens both sheets on the set of problem t; they
    ''' read the set and print.
    ''' </summary>
    Public Sub SheetsLoadAndPrint(f As Object, t As Integer, sheets As String, agrees As Action(Of Integer, Item))
        Dim q, a As Object
        f.Show()
        Using b As New Boxes(DialogResult.OK)
            Btn(f, "Button8").PerformClick()
            Equal("エラー|問題が選ばれていません。", b.Seen.Single())
        End Using
        IsTrue(Not Shown(sheets), "no sheet without a problem")
        MakeSet(f, t, agrees)
        Btn(f, "Button8").PerformClick()
        q = Opened(sheets.Split()(0))
        a = Opened(sheets.Split()(1))
        Equal(t, q.monnum, "question sheet type")
        For i As Integer = 1 To 36
            Equal(f.mondai(i), q.mondai(i), "question " + i.ToString())
            Equal(f.monkotas(i), a.monkotas(i), "answer " + i.ToString())
        Next
        For i As Integer = 1 To 7
            Equal(f.moniti(i), a.moniti(i), "place " + i.ToString())
        Next
        IsTrue(Ink(Pic(q, "PictureBox1").Image) > 0 AndAlso Ink(Pic(a, "PictureBox1").Image) > 0, "sheets drawn")
        Prints(Btn(q, "Button1"))
        Prints(Btn(a, "Button1"))
    End Sub

    ''' <summary>
    ''' 選択印刷 with the given types: each slot agrees and takes its type's layout, and the sheets
    ''' read the slots. sheets names the selection form, its question sheet and any answer sheet.
    ''' </summary>
    Public Sub SelectionFeedsSheets(f As Object, types() As Integer, layouts As String, sheets As String, agrees As Action(Of Integer, Item))
        f.Show()
        Btn(f, "Button9").PerformClick()
        Dim s As Object = Opened(sheets.Split()(0))
        Choose(s, types)
        Btn(s, "Button1").PerformClick()
        Dim q As Object = Opened(sheets.Split()(1))
        Dim a As Object = If(sheets.Split().Length > 2, Opened(sheets.Split()(2)), Nothing)
        For k As Integer = 1 To 6
            agrees(types(k - 1), New Item(s.mondai, s.monkotas, k))
            Equal(layouts(types(k - 1) - 1).ToString(), s.za(k), "layout of slot " + k.ToString())
            Equal(s.za(k), q.za(k), "question sheet layout")
            For j As Integer = 0 To 3
                Equal(s.mondai(10 * j + k), q.mondai(10 * j + k), "question sheet")
                If a IsNot Nothing Then Equal(s.monkotas(10 * j + k), a.monkotas(10 * j + k), "answer sheet")
            Next
        Next
        IsTrue(Ink(Pic(q, "PictureBox1").Image) > 0, "sheet drawn")
    End Sub

    ''' <summary>選択印刷 with an empty slot shows the error and opens no sheet.</summary>
    Public Sub SelectionWithEmptySlotIsRefused(s As Object, sheets As String)
        s.Show()
        Choose(s, {1, 2, 3, 4, 5})
        Using b As New Boxes(DialogResult.OK)
            Btn(s, "Button1").PerformClick()
            Equal("エラー|問題が選ばれていません。", b.Seen.Single())
        End Using
        IsTrue(Not Shown(sheets), "no sheet")
    End Sub

    ''' <summary>答え writes the answers of the preview, and the answer picture copies.</summary>
    Public Sub AnswersAndCopy(f As Object)
        Dim before = Ink(Pic(f, "PictureBox3").Image)
        Btn(f, "Button7").PerformClick()
        IsTrue(Ink(Pic(f, "PictureBox3").Image) > before, "answers drawn")
        Copies(Pic(f, "PictureBox3"))
    End Sub
End Module
