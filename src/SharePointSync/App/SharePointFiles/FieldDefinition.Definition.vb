Imports System.Collections.Specialized
Imports System.Xml
Imports SharePointSync

Namespace App.SharePointFiles

    ''' <summary>
    ''' The reading of a column's Field element: the schema attributes, its choices and its lookup
    ''' target, and the copy a clone starts from.
    ''' </summary>
    Partial Public Class FieldDefinition

        ''' <summary>
        ''' Set to the local time at the end of each ReadDefinition call, so a clone gets its own
        ''' read time, not the source's.
        ''' </summary>
        Private m_TimeVerified As DateTime

        ''' <summary>A copy of source, read again from the same definition.</summary>
        Friend Sub New(ByVal source As FieldDefinition)
            Me.ResetFields()
            Me.m_List = source.m_List
            Me.m_ParentList = source.m_ParentList
            Me.m_Context = source.m_Context
            Me.m_DefinitionXml = source.m_DefinitionXml
            Me.m_OverrideXml = source.m_OverrideXml
            ' The clone reads the stored XML again instead of copying the parsed fields, so the
            ' override is applied afresh. Collectors, cached access results, m_LookupField and
            ' FillInChoice are not carried over and start from their defaults.
            Me.ReadDefinition(source.m_DefinitionXml)
        End Sub

        ''' <summary>The time the definition was read.</summary>
        Public ReadOnly Property TimeVerified() As DateTime Implements IRemoteItem.TimeVerified
            Get
                Return Me.m_TimeVerified
            End Get
        End Property

        ''' <summary>
        ''' Reads the Field element into the column's members. Where an override definition is
        ''' set, its attributes take the place of the definition's.
        ''' </summary>
        Private Sub ReadDefinition(ByVal definition As XmlElement)
            Dim source As XmlElement = definition
            If Me.m_OverrideXml IsNot Nothing Then
                ' The clone keeps override attributes out of the stored m_DefinitionXml.
                ' SetAttribute replaces a same-named attribute or adds a new one, so DisplayName A
                ' in the definition and B in the override gives Title B.
                source = CType(definition.Clone(), XmlElement)
                For Each attribute As XmlAttribute In Me.m_OverrideXml.Attributes
                    source.SetAttribute(attribute.Name, attribute.Value)
                Next
            End If

            Me.m_Name = GetAttributeValue("Name", source)
            Me.m_StaticName = GetAttributeValue("StaticName", source)
            Me.m_Title = GetAttributeValue("DisplayName", source)
            ' SchemaTitle starts equal to Title.
            Me.m_SchemaTitle = Me.m_Title
            Me.m_Type = GetAttributeValue("Type", source)
            Me.m_Description = GetAttributeValue("Description", source)
            Me.m_Group = GetAttributeValue("Group", source)
            Me.m_Required = GetBooleanAttribute("Required", source)
            Me.m_ReadOnly = GetBooleanAttribute("ReadOnly", source)
            Me.m_IsHidden = GetBooleanAttribute("Hidden", source)
            Me.m_Indexed = GetBooleanAttribute("Indexed", source)
            ' Unlike GetBooleanAttribute, which defaults to False, these three flags default to
            ' True. Only an explicit FALSE, in any case, turns them off, and an absent attribute
            ' leaves them True.
            Me.m_Sortable = Not GetAttributeValue("Sortable", source).Equals("FALSE", StringComparison.OrdinalIgnoreCase)
            Me.m_Filterable = Not GetAttributeValue("Filterable", source).Equals("FALSE", StringComparison.OrdinalIgnoreCase)
            Me.m_FromBaseType = GetBooleanAttribute("FromBaseType", source)
            Me.m_EnforceUnique = GetBooleanAttribute("EnforceUniqueValues", source)
            Me.m_ShowInDisplayForm = Not GetAttributeValue("ShowInDisplayForm", source).Equals("FALSE", StringComparison.OrdinalIgnoreCase)
            Me.m_AllowFillIn = GetBooleanAttribute("FillInChoice", source)
            Me.m_ListId = GetAttributeValue("List", source)
            Me.m_ShowField = GetAttributeValue("ShowField", source)
            ' LookupList always mirrors ListId. HasLookupList and the lookup queries depend on it.
            Me.m_LookupList = Me.m_ListId
            Me.m_RelationshipDeleteBehavior = GetAttributeValue("RelationshipDeleteBehavior", source)
            ' On a failed parse TryParse writes Guid.Empty. ChangeCollector uses this value as the
            ' column's cache folder name.
            Guid.TryParse(GetAttributeValue("ID", source), Me.m_ListGuid)

            ' GetElementsByTagName searches all descendants and the first Default wins. Without
            ' one, the empty string from ResetFields stays.
            Dim defaultValue As XmlNodeList = source.GetElementsByTagName("Default")
            If defaultValue.Count > 0 Then Me.m_DefaultValue = defaultValue(0).InnerText

            Dim choices As XmlNodeList = source.GetElementsByTagName("CHOICE")
            Me.m_HasChoices = choices.Count > 0
            ' Choices stays Nothing for a column with no CHOICE elements.
            If Me.m_HasChoices Then
                Me.m_Choices = New StringCollection()
                For Each choice As XmlNode In choices
                    Me.m_Choices.Add(choice.InnerText)
                Next
            End If

            ' Holds the merged XML, so it includes any override attributes.
            Me.m_CreateSchemaXml = source.OuterXml
            Me.m_TimeVerified = DateTime.Now
        End Sub

    End Class

End Namespace
