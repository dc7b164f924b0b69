Option Strict On

Imports System.Collections

Namespace App.SharePointFiles
''' <summary>
''' Holds ListItemInfo entries for one RemoteItem. The owner is fixed at construction, and only
''' Friend code can add entries.
''' </summary>
Public Class FileCollection
    Inherits CollectionBase

    ' Member variables
    Private m_ownerDoc As RemoteItem

    Friend Sub New(ByVal oDoc As RemoteItem)
        m_ownerDoc = oDoc
    End Sub


    Public ReadOnly Property Source() As RemoteItem
        Get
            Return m_ownerDoc
        End Get
    End Property
    Friend Function AddItem(ByVal oHeader As ListItemInfo) As Integer

        Return Me.InnerList.Add(oHeader)
    End Function

End Class
End Namespace
