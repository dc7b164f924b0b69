' A typed list of the child areas of one parent AreaInfo, filled through the ICollect callback.
' AreaGuid and Url expose the parent's identity through that interface. OnCollect turns each
' result into a child AreaInfo and appends it. Because add is private, the list only grows through
' OnCollect.
Namespace App.SharePointFiles
    Public Class AreaInfoCollection : Inherits System.Collections.CollectionBase : Implements SharePointSync.ICollect
        Private _area As AreaInfo

        Friend Sub New(ByVal area As AreaInfo)
            Me._area = area
        End Sub

        Default Public ReadOnly Property Item(ByVal index As Integer) As AreaInfo
            Get
                ' An index outside 0 to Count-1 throws ArgumentOutOfRangeException from the inner
                ' list.
                Return DirectCast(InnerList(index), AreaInfo)
            End Get
        End Property

        Private Overloads Function add(ByVal area As AreaInfo) As Integer
            Return InnerList.Add(area)
        End Function

#Region "Implementation of the ICollect"
        Public ReadOnly Property AreaGuid() As System.Guid Implements SharePointSync.ICollect.AreaGuid
            Get
                Return Me._area.AreaGuid
            End Get
        End Property

        Public ReadOnly Property Url() As String Implements SharePointSync.ICollect.Url
            Get
                Return Me._area.Url
            End Get
        End Property

        ''' <summary>
        ''' Each call adds one child, and a non-ItemReference result throws InvalidCastException.
        ''' The child gets its own web by its Url but shares the parent's client.
        ''' </summary>
        Public Sub OnCollect(ByVal result As SharePointSync.ResultBase) Implements SharePointSync.ICollect.OnCollect
            Dim areaResult As SharePointSync.ItemReference = DirectCast(result, SharePointSync.ItemReference)
            Dim web As ServerConnection = Me.ParentArea.Owner.RequestCollector.GetWeb(areaResult.Url, Nothing)
            ' Area object.
            Dim childArea As New AreaInfo(Me.ParentArea.Owner, web, areaResult)

            Me.add(childArea)
        End Sub
#End Region

#Region "Properties"
        ''' <summary>
        ''' When this collection is built by AreaInfo.SubAreas, ParentArea is that area, so children
        ''' reuse its Owner client.
        ''' </summary>
        Public ReadOnly Property ParentArea() As AreaInfo
            Get
                Return Me._area
            End Get
        End Property
#End Region
    End Class
End Namespace
