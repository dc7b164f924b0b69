' Holds the list items found in one remote folder and keeps that folder as Source. Items are added
' only from inside the assembly through AddItem, which returns the new item's index.
Option Strict On

Imports System.Collections

Namespace App.SharePointFiles
Public Class FileCollection
    Inherits CollectionBase

    ' Member variables
    Private m_folder As RemoteItem

    Friend Sub New(ByVal folder As RemoteItem)
        m_folder = folder
    End Sub


    Public ReadOnly Property Source() As RemoteItem
        Get
            Return m_folder
        End Get
    End Property
    Friend Function AddItem(ByVal item As ListItemInfo) As Integer

        Return Me.InnerList.Add(item)
    End Function

End Class
End Namespace
