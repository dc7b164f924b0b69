''' <summary>
''' The search schema of a site, read from its search metadata: the scopes a search may be limited
''' to (GetManagedProperties) and the managed properties with their data types
''' (GetPropertyDefinitions).
''' </summary>
Public Class SearchSchema

    Private ReadOnly _managedProperties As New List(Of ManagedProperty)
    Private ReadOnly _propertyDefinitions As New List(Of PropertyDefinition)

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
