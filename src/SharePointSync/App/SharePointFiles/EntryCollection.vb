Imports SharePointSync

Namespace App.SharePointFiles
	Public Class EntryCollection
		Inherits CollectionBase
		Implements ICrawlSink

		' Fields
		Private _parent As ServerConnection

		' Methods
		Public Sub New(ByVal parent As ServerConnection)
			Me._parent = parent
		End Sub

		Default Public ReadOnly Property Item(ByVal index As Integer) As ServerConnection
			Get
				' Only OnCollect adds to the list, so every item is a ServerConnection.
				Return DirectCast(Me.InnerList.Item(index), ServerConnection)
			End Get
		End Property

		Public ReadOnly Property Parent() As ServerConnection
			Get
				Return Me._parent
			End Get
		End Property

		Private Function Add(ByVal entry As ServerConnection) As Integer

			Return MyBase.InnerList.Add(entry)

		End Function

		''' <summary>
		''' Interface override to parse a collected result. Converts the collected result into an entry of this collection
		''' </summary>
		Public Sub OnCollect(ByVal result As ResultBase) Implements ICrawlSink.OnCollect

			' Any result that is not a MovePair makes this cast throw, so only move pairs can be
			' collected.
			Dim oResult As MovePair = CType(result, MovePair)
			' Each new entry takes this collection's parent as its own parent.
			Add(New ServerConnection(oResult.Source, oResult.Target, _parent))

		End Sub

		''' <summary>
		''' URL of the parent connection
		''' </summary>
		Public ReadOnly Property Url() As String Implements ICrawlSink.Url
			Get
				Return Me._parent.WebUrl
			End Get
		End Property

	End Class

End Namespace
