''' <summary>
''' Stands where the hidden-string decoder was: no decoder, each id gives its own decimal text, so hidden keys stay distinct.
''' </summary>
Friend NotInheritable Class StringResolver
    Public Shared Function ResolveString(ByVal id As Integer) As String
        Return id.ToString(Globalization.CultureInfo.InvariantCulture)
    End Function
End Class
