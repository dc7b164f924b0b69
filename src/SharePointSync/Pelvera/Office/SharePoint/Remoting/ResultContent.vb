Imports System.Xml

Namespace Pelvera.Office.SharePoint.Remoting

    ''' <summary>
    ''' The XML a web-service operation returns: the first element inside its Result element.
    ''' </summary>
    Friend Module ResultContent

        Friend Function [Of](ByVal result As Object) As XmlNode
            Dim node As XmlNode = TryCast(result, XmlNode)
            If node Is Nothing OrElse Not node.LocalName.EndsWith("Result", StringComparison.Ordinal) Then Return node
            For Each child As XmlNode In node.ChildNodes
                If child.NodeType = XmlNodeType.Element Then Return child
            Next
            Return Nothing
        End Function

    End Module

End Namespace
