''' <summary>
''' The flow fields offered for aggregation, read from settings\fifull.xml.
''' </summary>
Public Class FieldsInfo
    Public Fields As New List(Of FieldInfo)
End Class

Public Class FieldInfo
    Public Type As TemplateType
    Public Name As String
    Public Description As String
    ''' <summary>SQL type of the column that receives the field.</summary>
    Public DataType As String
End Class
