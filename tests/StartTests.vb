''' <summary>The start: part.exe runs with Form1, the menu of the six groups.</summary>
Public Class StartTests
    ''' <summary>The README's start command keeps running, on Form1 as its main form.</summary>
    Public Sub ProgramStartsOnForm1()
        Dim app As New 確率印刷.My.MyApplication()
        Dim flags = Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance
        app.GetType().GetMethod("OnCreateMainForm", flags).Invoke(app, Nothing)
        Dim main = app.GetType().GetProperty("MainForm", flags).GetValue(app)
        IsTrue(TypeOf main Is 確率印刷.Form1, "main form is Form1")
        Dim exe = GetType(確率印刷.Form1).Assembly.Location
        Using p = Process.Start(New ProcessStartInfo("mono", """" + exe + """") With {.UseShellExecute = False, .RedirectStandardError = True})
            Dim ran = Not p.WaitForExit(5000)
            If ran Then p.Kill()
            IsTrue(ran, "part.exe ended at once: " + If(ran, "", p.StandardError.ReadToEnd()))
        End Using
    End Sub

    ''' <summary>問題A–F open the six generators, and 問題表示 the six catalogues.</summary>
    Public Sub MenuOpensGeneratorsAndCatalogues()
        Dim menu = Forms.Form1
        menu.Show()
        For n As Integer = 1 To 6
            Btn(menu, "Button" + n.ToString()).PerformClick()
            Opened("Form" + n.ToString() + "1")
        Next
        Btn(menu, "Button7").PerformClick()
        For n As Integer = 1 To 6
            IsTrue(CType(Opened("Form" + n.ToString() + "4"), Form).Controls("RichTextBox1").Text.StartsWith("問題1"), "catalogue " + n.ToString())
        Next
    End Sub
End Class
