Imports System.IO
Imports System.Xml
Imports System.Xml.Serialization

Namespace SerializationHelpers

    ''' <summary>
    ''' XmlSerializer round trip between a schema object and the XML a web service takes or returns.
    ''' </summary>
    Public NotInheritable Class XmlConverter(Of T)

        Private Sub New()
        End Sub

        ''' <summary>
        ''' Serializes value and returns the element named elementName: the root itself when the name
        ''' is empty or names the root, otherwise the first element below it with that name.
        ''' </summary>
        Public Shared Function ToXmlElement(ByVal value As T, ByVal elementName As String) As XmlElement
            Dim document As New XmlDocument()
            Dim names As New XmlSerializerNamespaces()
            names.Add(String.Empty, String.Empty)
            Using writer As XmlWriter = document.CreateNavigator().AppendChild()
                Dim serializer As New XmlSerializer(GetType(T))
                serializer.Serialize(writer, value, names)
            End Using
            Dim root As XmlElement = document.DocumentElement
            If String.IsNullOrEmpty(elementName) OrElse root.LocalName = elementName Then Return root
            For Each element As XmlElement In root.GetElementsByTagName(elementName)
                Return element
            Next
            Return Nothing
        End Function

        ''' <summary>
        ''' Reads a reply element into a schema object. The element's namespace is taken as the
        ''' default namespace of the schema types, so replies in the service namespace are read too.
        ''' </summary>
        Public Shared Function ToObject(ByVal node As XmlNode) As T
            If node Is Nothing Then Return Nothing
            Dim root As New XmlRootAttribute(node.LocalName)
            root.Namespace = node.NamespaceURI
            Dim serializer As New XmlSerializer(GetType(T), Nothing, New Type() {}, root, node.NamespaceURI)
            Using reader As New XmlNodeReader(node)
                Return CType(serializer.Deserialize(reader), T)
            End Using
        End Function

    End Class

End Namespace
