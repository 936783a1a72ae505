Imports System.Reflection

''' <summary>
''' Runs every public Sub of the public classes whose names end in Tests, one after another on this
''' STA thread, as the program runs its forms. Names given as arguments pick the tests to run.
''' </summary>
Module Runner
    Declare Sub EndProcess Lib "libc" Alias "_exit" (status As Integer)

    <STAThread>
    Function Main(args As String()) As Integer
        Dim passed, failed As Integer
        For Each t As Type In GetType(Runner).Assembly.GetTypes().OrderBy(Function(x) x.Name)
            If Not (t.IsPublic AndAlso t.Name.EndsWith("Tests")) Then Continue For
            For Each m As MethodInfo In t.GetMethods(BindingFlags.Public Or BindingFlags.Instance Or BindingFlags.DeclaredOnly)
                Dim name As String = t.Name + "." + m.Name
                If args.Length > 0 AndAlso Not args.Any(Function(a) name.Contains(a)) Then Continue For
                Try
                    m.Invoke(Activator.CreateInstance(t), Nothing)
                    passed += 1
                    Console.WriteLine("PASS " + name)
                Catch ex As TargetInvocationException
                    failed += 1
                    Console.WriteLine("FAIL " + name + ": " + ex.InnerException.ToString())
                Finally
                    Ui.CloseAll()
                End Try
            Next
        Next
        Console.WriteLine(passed.ToString() + " passed, " + failed.ToString() + " failed")
        ' Mono would now run the finalizers of the forms' Graphics and Bitmaps in any order, and
        ' libgdiplus can crash on a Graphics whose Bitmap went first; the run ends here instead.
        Console.Out.Flush()
        EndProcess(If(failed = 0, 0, 1))
        Return 0
    End Function
End Module
