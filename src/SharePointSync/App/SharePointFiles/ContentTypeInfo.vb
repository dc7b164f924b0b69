Imports System.Xml

Namespace App.SharePointFiles

    ''' <summary>
    ''' One content type of a list or web, read from its definition element.
    ''' </summary>
    Public Class ContentTypeInfo
        Private ReadOnly _id As String
        Private ReadOnly _name As String
        ''' <summary>
        ''' May be Nothing; Description, Group and LinkFieldNames then return empty values.
        ''' </summary>
        Private ReadOnly _definition As XmlElement

        ''' <summary>
        ''' The loaders pass the id from the summary listing and the definition from a separate
        ''' fetch by name.
        ''' </summary>
        Friend Sub New(ByVal id As String, ByVal name As String, ByVal definition As XmlElement)
            _id = id
            _name = name
            _definition = definition
        End Sub

        Public ReadOnly Property Id() As String
            Get
                Return _id
            End Get
        End Property

        Public ReadOnly Property Name() As String
            Get
                Return _name
            End Get
        End Property

        Public ReadOnly Property Description() As String
            Get
                ' GetAttribute gives an empty string for an absent attribute, so that looks the
                ' same as a Nothing definition.
                Return If(_definition Is Nothing, String.Empty, _definition.GetAttribute("Description"))
            End Get
        End Property

        Public ReadOnly Property Group() As String
            Get
                Return If(_definition Is Nothing, String.Empty, _definition.GetAttribute("Group"))
            End Get
        End Property

        ''' <summary>The names of the fields the content type links (its FieldRef elements).</summary>
        Public ReadOnly Property LinkFieldNames() As List(Of String)
            Get
                ' Built anew on each read; edits to the returned list do not persist.
                Dim names As New List(Of String)()
                If _definition IsNot Nothing Then
                    ' Searches all descendants in document order; BuildUpdateCommands numbers the
                    ' fields 1, 2, 3 in this order.
                    For Each fieldRef As XmlElement In _definition.GetElementsByTagName("FieldRef")
                        ' A FieldRef without a Name attribute adds an empty string.
                        names.Add(fieldRef.GetAttribute("Name"))
                    Next
                End If
                Return names
            End Get
        End Property
    End Class

End Namespace
