Imports System.Xml

Namespace App.SharePointFiles

    Partial Public Class ViewInfo

        ''' <summary>
        ''' A view known only by the summary a view collection carries: its display name, its id,
        ''' and whether it is paged and the default view. Its other details load on first read.
        ''' </summary>
        Friend Sub New(ByVal name As String, ByVal id As String, ByVal isPaged As Boolean, ByVal isDefault As Boolean, ByVal listinfo As ListContext)
            InitializeProperties()
            _listinfo = listinfo
            _ViewName = name
            _ViewGuid = New Guid(id)
            _IsPaged = isPaged
            _IsDefault = isDefault
        End Sub

        ''' <summary>
        ''' Reads a View element: its attributes, row limit, query and fields, and keeps its XML.
        ''' </summary>
        Private Sub PopulateViewDetails(ByVal viewElement As XmlElement)
            If viewElement Is Nothing Then Return
            If viewElement.HasAttribute("DisplayName") Then _ViewName = GetAttribute("DisplayName", viewElement)
            If viewElement.HasAttribute("Name") Then _ViewGuid = New Guid(GetAttribute("Name", viewElement))
            _ViewType = GetAttribute("Type", viewElement)
            _ViewUrl = GetAttribute("Url", viewElement)
            _IsDefault = GetAttributeBoolValue("DefaultView", viewElement)
            _IsHidden = GetAttributeBoolValue("Hidden", viewElement)
            _IsReadOnly = GetAttributeBoolValue("ReadOnly", viewElement)
            _MobileView = GetAttributeBoolValue("MobileView", viewElement)
            _Filter = GetAttribute("Filter", viewElement)

            Dim rowLimit As XmlElement = viewElement.Item("RowLimit")
            If rowLimit IsNot Nothing Then
                Integer.TryParse(rowLimit.InnerText, _Row)
                _IsPaged = GetAttributeBoolValue("Paged", rowLimit)
            End If

            _query = New CamlQuery()
            Dim query As XmlElement = viewElement.Item("Query")
            If query IsNot Nothing Then _query.Query = query.InnerXml

            _ViewFields = New ViewFieldCollection(Me)
            Dim viewFields As XmlElement = viewElement.Item("ViewFields")
            If viewFields IsNot Nothing AndAlso Owner IsNot Nothing Then
                _query.ViewFields = viewFields.InnerXml
                For Each fieldRef As XmlElement In viewFields.GetElementsByTagName("FieldRef")
                    Dim field As FieldDefinition = Owner.Fields(GetAttribute("Name", fieldRef))
                    If field IsNot Nothing Then _ViewFields.Add(CType(field.Clone(), FieldDefinition))
                Next
            End If

            _ViewXml = viewElement.OuterXml
        End Sub

    End Class

End Namespace
