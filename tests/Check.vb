Imports System.Text.RegularExpressions

''' <summary>
''' One variant as the sheets read it: heading, parts (1)-(3), the single answer (index 0) and
''' the answers of (1)-(3).
''' </summary>
Friend Class Item
    Public Heading As String
    Public Part(3) As String
    Public Answer(3) As String

    ''' <summary>Variant or slot v of a generator's or a selection form's arrays.</summary>
    Public Sub New(mondai() As String, monkotas() As String, v As Integer)
        Heading = mondai(v)
        Answer(0) = monkotas(v)
        For j As Integer = 1 To 3
            Part(j) = mondai(10 * j + v)
            Answer(j) = monkotas(10 * j + v)
        Next
    End Sub
End Class

''' <summary>
''' Counting done the plain way, to hold the program's answers against.
''' </summary>
Friend Module Check
    ''' <summary>The half-width whole numbers in s, in order.</summary>
    Public Function Nums(s As String) As Integer()
        Return Regex.Matches(s, "[0-9]+").Cast(Of Match)().Select(Function(m) Integer.Parse(m.Value)).ToArray()
    End Function

    Public Sub Equal(expected As Object, actual As Object, Optional what As String = "")
        If Not Object.Equals(expected, actual) Then
            Throw New Exception(what + " expected <" + Convert.ToString(expected) + "> but was <" + Convert.ToString(actual) + ">")
        End If
    End Sub

    Public Sub IsTrue(condition As Boolean, what As String)
        If Not condition Then Throw New Exception(what)
    End Sub

    Public Function Fact(n As Integer) As Long
        Return If(n <= 1, 1L, n * Fact(n - 1))
    End Function

    Public Function Comb(n As Integer, k As Integer) As Long
        Return Fact(n) \ Fact(k) \ Fact(n - k)
    End Function

    ''' <summary>"n通り" for a count n.</summary>
    Public Function Ways(n As Long) As String
        Return n.ToString() + "通り"
    End Function

    ''' <summary>A probability k/n as the sheets write it: reduced, in #k/n# markup.</summary>
    Public Function Frac(k As Long, n As Long) As String
        Dim a As Long = n, b As Long = k
        While b <> 0
            Dim r As Long = a Mod b
            a = b
            b = r
        End While
        Return "#" + (k \ a).ToString() + "/" + (n \ a).ToString() + "#"
    End Function

    ''' <summary>Every order of the given cards, each read left to right as one number.</summary>
    Public Function Orders(cards As IEnumerable(Of Integer)) As List(Of String)
        Dim all As New List(Of String)
        Dim list = cards.ToList()
        If list.Count = 0 Then
            all.Add("")
            Return all
        End If
        For i As Integer = 0 To list.Count - 1
            Dim rest = list.Take(i).Concat(list.Skip(i + 1))
            For Each tail As String In Orders(rest)
                all.Add(list(i).ToString() + tail)
            Next
        Next
        Return all
    End Function

    ''' <summary>The different numbers the cards make, leading zero not allowed.</summary>
    Public Function Numbers(cards As IEnumerable(Of Integer)) As List(Of Integer)
        Return Orders(cards).Where(Function(s) Not s.StartsWith("0")).Distinct().Select(Function(s) Integer.Parse(s)).ToList()
    End Function
End Module

Friend Module Counting
    ''' <summary>The 36 throws of a large and a small die.</summary>
    Public Function Dice() As IEnumerable(Of Integer())
        Dim all As New List(Of Integer())
        For a As Integer = 1 To 6
            For b As Integer = 1 To 6
                all.Add({a, b})
            Next
        Next
        Return all
    End Function

    ''' <summary>The shortest ways on a street grid that go right steps right and up steps up.</summary>
    Public Function Steps(right As Integer, up As Integer) As Long
        If right = 0 OrElse up = 0 Then Return 1
        Return Steps(right - 1, up) + Steps(right, up - 1)
    End Function
End Module
