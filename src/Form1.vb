''' <summary>
''' Acts as a launcher that puts itself at the screen's top-left corner and opens other forms, each
''' button closing and then reshowing its target so the target comes back as a new default instance.
''' </summary>
Public Class Form1
    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        ' Closing a shown default instance disposes it, so the next Show builds a new form instead
        ' of restoring the old state.
        Form11.Close()
        Form11.Show()
    End Sub
    Private Sub Button2_Click(sender As Object, e As EventArgs) Handles Button2.Click
        Form21.Close()
        Form21.Show()
    End Sub
    Private Sub Button3_Click(sender As Object, e As EventArgs) Handles Button3.Click
        Form31.Close()
        Form31.Show()
    End Sub
    Private Sub Button4_Click(sender As Object, e As EventArgs) Handles Button4.Click
        Form41.Close()
        Form41.Show()

    End Sub
    Private Sub Button5_Click(sender As Object, e As EventArgs) Handles Button5.Click
        Form51.Close()
        Form51.Show()
    End Sub
    Private Sub Button6_Click(sender As Object, e As EventArgs) Handles Button6.Click
        Form61.Close()
        Form61.Show()
    End Sub
    Private Sub Button7_Click(sender As Object, e As EventArgs) Handles Button7.Click
        ' Form64 is shown without a Close, so an already-open copy keeps its state; the other five
        ' are reopened fresh, with Form14 shown last.
        Form64.Show()
        Form54.Close()
        Form54.Show()
        Form44.Close()
        Form44.Show()
        Form34.Close()
        Form34.Show()
        Form24.Close()
        Form24.Show()
        Form14.Close()
        Form14.Show()
    End Sub
    Private Sub Form1_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Me.Top = 0
        Me.Left = 0
    End Sub
End Class
