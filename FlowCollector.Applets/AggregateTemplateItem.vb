' Describes one template field offered for aggregation. The constructor wraps a TemplateType and
' derives a version label from a shared list of TemplateV5Fields values plus three extra codes.
' The item also carries display text, a target column with its type, an aggregation rule and a
' free Tag. Equality and hashing use only the field, so items that differ only in other properties
' count as the same.
Imports FlowCollector.Aggregator.Standalone

Public Class AggregateTemplateItem
  Private _flowfield As TemplateType
  Private _version As String
  Private _displayname As String
  Private _description As String
  Private _targetcolumn As String
  Private _targetcolumntype As String
  Private _aggregationruletype As AggregationType
  Private _tag As Object
  ''' <summary>
  ''' Filled once, by the first constructor call, with every TemplateV5Fields value, then reused by
  ''' all later instances.
  ''' </summary>
  Private Shared _ValidFields As List(Of Integer)

  Public Sub New(ByVal Fieldtype As TemplateType)
    MyBase.new()
    _flowfield = Fieldtype

    If _ValidFields Is Nothing Then
      _ValidFields = New List(Of Integer)

      Dim n As Array = [Enum].GetValues(GetType(TemplateV5Fields))
      For Each type As System.Object In n
        _ValidFields.Add(type)
      Next
    End If

    ' The version is set only here, so assigning FlowField later leaves Version unchanged. For
    ' example, field 130 gives "V5", 100 (if absent from the list) gives "V9 standard", and 200
    ' gives "V9 Enterprise".
    If _ValidFields.Contains(FlowField) Or FlowField = 65000 Or FlowField = 130 Or FlowField = 131 Then
      _version = "V5"
    Else
      If FlowField < 128 Then
        _version = "V9 standard"
      Else
        _version = "V9 Enterprise"
      End If
    End If


  End Sub

  Public Property FlowField() As TemplateType
    Get
      Return Me._flowfield
    End Get
    Set(ByVal Value As TemplateType)
      Me._flowfield = Value
    End Set
  End Property

  Public Property Version() As String
    Get
      Return Me._version
    End Get
    Set(ByVal Value As String)
      Me._version = Value
    End Set
  End Property

  Public Property DisplayName() As String
    Get
      Return Me._displayname
    End Get
    Set(ByVal Value As String)
      Me._displayname = Value
    End Set
  End Property

  Public Property Description() As String
    Get
      Return Me._description
    End Get
    Set(ByVal Value As String)
      Me._description = Value
    End Set
  End Property

  Public Property TargetColumn() As String
    Get
      Return Me._targetcolumn
    End Get
    Set(ByVal Value As String)
      Me._targetcolumn = Value
    End Set
  End Property

  Public Property TargetColumnType() As String
    Get
      Return Me._targetcolumntype
    End Get
    Set(ByVal Value As String)
      Me._targetcolumntype = Value
    End Set
  End Property

  Public Property AggregationRuleType() As AggregationType
    Get
      Return Me._aggregationruletype
    End Get
    Set(ByVal Value As AggregationType)
      Me._aggregationruletype = Value
    End Set
  End Property

  Public Property Tag() As Object
    Get
      Return Me._tag
    End Get
    Set(ByVal Value As Object)
      Me._tag = Value
    End Set
  End Property

  Public Overrides Function ToString() As String

    ' Gives text such as "V5 [Bytes]"; a DisplayName of Nothing leaves the brackets empty.
    Return String.Format("{0} [{1}]", Me.Version, Me.DisplayName)

  End Function

  Public Overrides Function Equals(ByVal obj As Object) As Boolean
    Dim fi As AggregateTemplateItem = CType(obj, AggregateTemplateItem)

    ' Only the field is compared; the name, column and rule are ignored.
    Return _flowfield.Equals(fi._flowfield)

  End Function

  Public Overrides Function GetHashCode() As Integer
    ' Hashes the same field that Equals compares, so equal items share a hash code.
    Return Me.FlowField.GetHashCode
  End Function

End Class
