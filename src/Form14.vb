Public Class Form14
    ''' <summary>
    ''' Lists one fresh example of each problem type. The examples come from a Form11 that is never
    ''' shown, so an open Form11 keeps its own set.
    ''' </summary>
    Private Sub Form14_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Dim f As New Form11
        Dim st As String = ""
        For t As Integer = 1 To 6
            Select Case t
                Case 1
                    f.kakuritu11()
                Case 2
                    f.kakuritu12()
                Case 3
                    f.kakuritu13()
                Case 4
                    f.kakuritu14()
                Case 5
                    f.kakuritu15()
                Case 6
                    f.kakuritu16()
            End Select
            st = st + "問題" + t.ToString() + vbLf + f.monst(1) + vbLf
            For j As Integer = 1 To 3
                st = st + "(" + j.ToString() + ")" + f.monst(j + 1) + vbLf
            Next
            st = st + vbLf
        Next
        f.Dispose()
        RichTextBox1.Text = st
    End Sub
End Class
