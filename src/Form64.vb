Public Class Form64
    ''' <summary>
    ''' Lists one fresh example of each problem type. The examples come from a Form61 that is never
    ''' shown, so an open Form61 keeps its own set.
    ''' </summary>
    Private Sub Form64_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Dim f As New Form61
        Dim st As String = ""
        For t As Integer = 1 To Form61.zakei.Length
            f.kakuritu(t)
            st = st + "問題" + t.ToString() + vbLf + f.monst(1) + vbLf
            If Form61.zakei(t - 1) = "1" Then
                For j As Integer = 1 To 3
                    st = st + "(" + j.ToString() + ")" + f.monst(j + 1) + vbLf
                Next
            End If
            st = st + vbLf
        Next
        f.Dispose()
        RichTextBox1.Text = st
    End Sub
End Class
