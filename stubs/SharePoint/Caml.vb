' Stand-in for a SharePoint server (stubs/SharePoint): the CAML Where filter of GetListItems, evaluated on the store.
Imports System.Globalization

Namespace SharePointStub

    ''' <summary>Evaluates a CAML Query's Where clause (And, Or, Eq, Neq, Gt, Geq, Lt, Leq, Contains, BeginsWith, IsNull, IsNotNull) against an item.</summary>
    Friend Module Caml

        Friend Function Matches(ByVal list As XmlElement, ByVal item As XmlElement, ByVal query As XmlElement) As Boolean
            If query Is Nothing Then Return True
            Dim where As XmlElement = If(query.LocalName = "Where", query, DirectCast(query.SelectSingleNode(".//*[local-name()='Where']"), XmlElement))
            If where Is Nothing Then Return True
            For Each child As XmlNode In where.ChildNodes
                If TypeOf child Is XmlElement Then Return Evaluate(list, item, DirectCast(child, XmlElement))
            Next
            Return True
        End Function

        Private Function Evaluate(ByVal list As XmlElement, ByVal item As XmlElement, ByVal node As XmlElement) As Boolean
            Dim children As New List(Of XmlElement)
            For Each child As XmlNode In node.ChildNodes
                If TypeOf child Is XmlElement Then children.Add(DirectCast(child, XmlElement))
            Next
            Select Case node.LocalName
                Case "And" : Return Evaluate(list, item, children(0)) AndAlso Evaluate(list, item, children(1))
                Case "Or" : Return Evaluate(list, item, children(0)) OrElse Evaluate(list, item, children(1))
            End Select
            Dim fieldRef As XmlElement = children.Find(Function(c) c.LocalName = "FieldRef")
            Dim valueNode As XmlElement = children.Find(Function(c) c.LocalName = "Value")
            ' A 2010 site's list view threshold: a list of more items may be filtered only on ID or an indexed column.
            Dim threshold As Integer = CInt(Val(Store.Site.GetAttribute("ListViewThreshold")))
            If threshold > 0 AndAlso list.SelectNodes("Item").Count > threshold AndAlso fieldRef.GetAttribute("Name") <> "ID" AndAlso list.SelectSingleNode("Fields/Field[@Name='" & fieldRef.GetAttribute("Name") & "' and @Indexed='TRUE']") Is Nothing Then Throw New SoapFaultException("The attempted operation is prohibited because it exceeds the list view threshold enforced by the administrator.", "0x80070024")
            Dim actual As String = Store.FieldValue(list, item, fieldRef.GetAttribute("Name"))
            If actual.Contains(";#") AndAlso Not fieldRef.GetAttribute("LookupId").Equals("TRUE", StringComparison.OrdinalIgnoreCase) Then actual = actual.Substring(actual.IndexOf(";#") + 2)
            If actual.Contains(";#") Then actual = actual.Substring(0, actual.IndexOf(";#"))
            Dim expected As String = If(valueNode Is Nothing, "", valueNode.InnerText)
            Dim type As String = If(valueNode Is Nothing, "Text", valueNode.GetAttribute("Type"))
            Select Case node.LocalName
                Case "IsNull" : Return actual = ""
                Case "IsNotNull" : Return actual <> ""
                Case "Contains" : Return actual.IndexOf(expected, StringComparison.OrdinalIgnoreCase) >= 0
                Case "BeginsWith" : Return actual.StartsWith(expected, StringComparison.OrdinalIgnoreCase)
            End Select
            Dim order As Integer = Compare(actual, expected, type)
            Select Case node.LocalName
                Case "Eq" : Return order = 0
                Case "Neq" : Return order <> 0
                Case "Gt" : Return order > 0
                Case "Geq" : Return order >= 0
                Case "Lt" : Return order < 0
                Case "Leq" : Return order <= 0
            End Select
            ' CAML elements other than the twelve handled above, such as In or Membership, end in
            ' this fault in this stub, whereas SharePoint evaluates them.
            Throw New SoapFaultException("One or more field types are not installed properly. Unknown CAML element " & node.LocalName & ".", "0x80070057")
        End Function

        Private Function Compare(ByVal actual As String, ByVal expected As String, ByVal type As String) As Integer
            Dim a, b As Double
            Dim x, y As DateTime
            If (type = "Counter" OrElse type = "Number" OrElse type = "Integer" OrElse type = "Lookup") AndAlso Double.TryParse(actual, NumberStyles.Any, CultureInfo.InvariantCulture, a) AndAlso Double.TryParse(expected, NumberStyles.Any, CultureInfo.InvariantCulture, b) Then Return a.CompareTo(b)
            ' DateTime values are compared with their time of day whatever the Value element's
            ' IncludeTimeValue attribute says; SharePoint compares only the date part unless
            ' IncludeTimeValue is TRUE.
            If type = "DateTime" AndAlso DateTime.TryParse(actual, CultureInfo.InvariantCulture, DateTimeStyles.AdjustToUniversal, x) AndAlso DateTime.TryParse(expected, CultureInfo.InvariantCulture, DateTimeStyles.AdjustToUniversal, y) Then Return x.CompareTo(y)
            Return String.Compare(actual, expected, StringComparison.OrdinalIgnoreCase)
        End Function

    End Module

End Namespace
