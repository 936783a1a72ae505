Public Class Form65
    ''' <summary>
    ''' Slot s (1 to 6) keeps its heading in mondai(s) and part j in mondai(10j+s), with answers in
    ''' monkotas at the same indexes. moniti(s) and moniti(10j+s) are the y of heading and parts,
    ''' moniti(30+10j+s) the y of answer j, and za(s) the layout. A figure keeps its numbers where
    ''' the answers of the parts would be. Form66 and Form67 read these.
    ''' </summary>
    Public moniti(100) As Integer
    Public monkotas(100) As String
    Public mondai(120) As String
    Public za(100) As String

    ''' <summary>
    ''' Makes one variant per slot on a Form61 that is never shown, so an open Form61 keeps its
    ''' set, then reopens the question sheet Form66 and the answer sheet Form67.
    ''' </summary>
    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        Dim slots() As ComboBox = {ComboBox1, ComboBox2, ComboBox3, ComboBox4, ComboBox5, ComboBox6}
        For Each cb As ComboBox In slots
            If cb.SelectedIndex < 0 Then
                MessageBox.Show("問題が選ばれていません。", "エラー", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Exit Sub
            End If
        Next
        Dim f As New Form61
        For s As Integer = 1 To 6
            Dim t As Integer = slots(s - 1).SelectedIndex + 1
            f.kakuritu(t)
            mondai(s) = f.monst(1)
            monkotas(s) = f.mkota(1)
            moniti(s) = f.itist(1)
            For j As Integer = 1 To 3
                mondai(10 * j + s) = f.monst(j + 1)
                monkotas(10 * j + s) = f.mkota(j + 1)
                moniti(10 * j + s) = f.itist(j + 1)
                moniti(30 + 10 * j + s) = f.itist(j + 4)
            Next
            za(s) = Form61.zakei(t - 1).ToString()
        Next
        f.Dispose()
        Form66.Close()
        Form66.Show()
        Form67.Close()
        Form67.Show()
    End Sub
End Class
