''' <summary>
''' The search schema of a site, read from its search metadata: the scopes a search may be limited
''' to (GetManagedProperties) and the managed properties with their data types
''' (GetPropertyDefinitions).
''' </summary>
Public Class SearchSchema
    Implements SharePointSync.IItemCollector

    Private ReadOnly _managedProperties As New List(Of ManagedProperty)
    Private ReadOnly _propertyDefinitions As New List(Of PropertyDefinition)

    ''' <summary>
    ''' Takes the metadata rows the library collects: a property row becomes a PropertyDefinition
    ''' (a type name without namespace, such as String, is read as a System type), a scope row a
    ''' ManagedProperty.
    ''' </summary>
    Public Sub OnCollect(ByVal result As SharePointSync.ResultBase) Implements SharePointSync.IItemCollector.OnCollect
        If TypeOf result Is Search.SearchMetadataRow Then
            Dim row As Search.SearchMetadataRow = CType(result, Search.SearchMetadataRow)
            Dim typeName As String = If(row.Type.Contains("."), row.Type, "System." & row.Type)
            _propertyDefinitions.Add(New PropertyDefinition(row.Name, If(Type.GetType(typeName), GetType(Object))))
        ElseIf TypeOf result Is Search.SearchScopeRow Then
            _managedProperties.Add(New ManagedProperty(CType(result, Search.SearchScopeRow).Name))
        End If
    End Sub

    Public Function GetManagedProperties() As List(Of ManagedProperty)
        Return _managedProperties
    End Function

    Public Function GetPropertyDefinitions() As List(Of PropertyDefinition)
        Return _propertyDefinitions
    End Function

End Class

''' <summary>
''' A name the scope of a search may be set to.
''' </summary>
Public Class ManagedProperty

    Private ReadOnly _name As String

    Public Sub New(ByVal name As String)
        _name = name
    End Sub

    Public Function GetName() As String
        Return _name
    End Function

End Class

''' <summary>
''' A managed property of the search schema: its name and the .NET type of its values.
''' </summary>
Public Class PropertyDefinition

    Private ReadOnly _name As String
    Private ReadOnly _propertyType As Type

    Public Sub New(ByVal name As String, ByVal propertyType As Type)
        _name = name
        _propertyType = propertyType
    End Sub

    Public Function GetName() As String
        Return _name
    End Function

    Public Function GetPropertyType() As Type
        Return _propertyType
    End Function

End Class
