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
