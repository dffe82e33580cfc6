Imports System.Xml
Imports System.Xml.Serialization

Namespace Global.QuataRo.Shared.Components.General
    ''' <summary>
    ''' A dictionary that XmlSerializer can write and read: one item element per entry holding key and value.
    ''' </summary>
    <XmlRoot("dictionary")>
    Public Class SerializableDictionary(Of TKey, TValue)
        Inherits Dictionary(Of TKey, TValue)
        Implements IXmlSerializable

        Public Function GetSchema() As Schema.XmlSchema Implements IXmlSerializable.GetSchema
            ' Returning Nothing is what IXmlSerializable expects here, so no schema is described.
            Return Nothing
        End Function

        Public Sub ReadXml(ByVal reader As XmlReader) Implements IXmlSerializable.ReadXml
            ' The root names make each key and value its own element named key or value. ReadXml
            ' and WriteXml must use the same names.
            Dim keys As New XmlSerializer(GetType(TKey), New XmlRootAttribute("key"))
            Dim values As New XmlSerializer(GetType(TValue), New XmlRootAttribute("value"))
            ' This is read before Read moves off the start element. An empty dictionary element
            ' has no end element, so reading on would consume the caller's next node.
            Dim empty As Boolean = reader.IsEmptyElement
            reader.Read()
            If empty Then Return
            ' Items are read until the dictionary's end element. Add throws on a repeated key, so
            ' XML with a duplicate key fails to load.
            While reader.NodeType <> XmlNodeType.EndElement
                reader.ReadStartElement("item")
                Dim key = CType(keys.Deserialize(reader), TKey)
                Add(key, CType(values.Deserialize(reader), TValue))
                reader.ReadEndElement()
                ' This skips whitespace between items, so the loop test sees the next item or the
                ' end element.
                reader.MoveToContent()
            End While
            ' The dictionary's own end element is consumed, which leaves the reader just after it
            ' for the caller.
            reader.ReadEndElement()
        End Sub

        ''' <summary>
        ''' No outer element is written here; XmlSerializer writes the dictionary element around
        ''' this output.
        ''' </summary>
        Public Sub WriteXml(ByVal writer As XmlWriter) Implements IXmlSerializable.WriteXml
            Dim keys As New XmlSerializer(GetType(TKey), New XmlRootAttribute("key"))
            Dim values As New XmlSerializer(GetType(TValue), New XmlRootAttribute("value"))
            ' An empty namespace list keeps the serializers from adding xsi and xsd declarations
            ' to every key and value element.
            Dim ns As New XmlSerializerNamespaces({XmlQualifiedName.Empty})
            For Each pair As KeyValuePair(Of TKey, TValue) In Me
                writer.WriteStartElement("item")
                keys.Serialize(writer, pair.Key, ns)
                values.Serialize(writer, pair.Value, ns)
                writer.WriteEndElement()
            Next
        End Sub
    End Class
End Namespace
