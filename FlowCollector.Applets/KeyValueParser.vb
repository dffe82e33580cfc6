''' <summary>
''' Parses '|'-separated text into alternating keys and values held in Pairs.
''' </summary>
Friend NotInheritable Class KeyValueParser

    Public Source As String

    Public Pairs As Dictionary(Of String, String)

    Public Sub New(ByVal text As String)
        Pairs = New Dictionary(Of String, String)()
        Dim separators As Char() = New Char(0) {}
        separators(0) = "|"c
        Dim parts As String() = text.Split(separators)
        ' An odd count, as in "a|1|b", leaves Pairs empty, while "a|1|b|2" yields a→1 and b→2.
        If parts.Length Mod 2 = 0 Then
            For index As Integer = 0 To parts.Length - 1 Step 2
                ' A repeated key makes Add throw ArgumentException.
                Pairs.Add(parts(index), parts(index + 1))
            Next
        End If
    End Sub
End Class
