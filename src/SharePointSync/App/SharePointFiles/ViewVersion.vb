Option Strict On
Option Explicit On
Imports System.Xml
Imports App.Embedded
Imports SharePointSync
Imports Pelvera.Office.SharePoint.Remoting


Namespace App.SharePointFiles
''' <summary>
''' Class that represents the SharePoint site version and site type.
''' </summary>
Public Class SiteInfo

	Private _Major As Integer
	Private _Minor As Integer
	Private _build As Integer
	Private _revision As Integer

	''' <summary>
	''' Creates a new instance of the specified version number.
	''' </summary>
	''' <param name="major">The major version number.</param>
	''' <param name="minor">The minor version number.</param>
	''' <param name="build">The build version number.</param>
	''' <param name="revision">The revision number.</param>
	Public Sub New(ByVal major As Integer, ByVal minor As Integer, ByVal build As Integer, ByVal revision As Integer)
		_Major = major
		_Minor = minor
		_build = build
		_revision = revision
	End Sub

	''' <summary>
	''' Gets the major version number of SharePoint.
	''' </summary>
	Public ReadOnly Property MajorVersion() As Integer
		Get
			Return _Major
		End Get
	End Property

	''' <summary>
	''' Gets the minor version number of SharePoint.
	''' </summary>
	Public ReadOnly Property MinorVersion() As Integer
		Get
			Return _Minor
		End Get
	End Property

	''' <summary>
	''' Gets the build number of SharePoint.
	''' </summary>
	Public ReadOnly Property BuildNumber() As Integer
		Get
			Return _build
		End Get
	End Property

	''' <summary>
	''' Gets the revision number of SharePoint.
	''' </summary>
	Public ReadOnly Property Revision() As Integer
		Get
			Return _revision
		End Get
	End Property

	''' <summary>
	''' Gets the SharePoint system version
	''' </summary>
	Public ReadOnly Property VersionType() As SPVersionType
		Get
			Select Case _Major
				Case 6
					Return SPVersionType.WSS_Version_2
				Case 11
					Return SPVersionType.SPS_2003
				Case 12
					Return SPVersionType.WSS_Version_3
				Case 14
					Return SPVersionType.SFS_Version_4
			End Select
			' Any other major number returns Nothing, which for an enum is its zero value.
			Return Nothing
		End Get
	End Property

	''' <summary>
	''' Returns the version of the SharePoint site.
	''' </summary>
	''' <returns>The version number of the site.</returns>
	Public Overrides Function ToString() As String
		' The four parts are passed in the order major, minor, build, revision.
		Return String.Format(StringTable.VersionFormat(), _Major, _Minor, _build, _revision)
	End Function

	''' <summary>
	''' Gets the version family of the SharePoint site.
	''' </summary>
	Public ReadOnly Property VersionFamily() As SPVersionFamily
		Get
			' Every major number other than 12 and 14 falls into the 2003 family, including 6, 11
			' and, for example, 15.
			If _Major = 12 Then
				Return SPVersionFamily.SharePoint2007
			ElseIf _Major = 14 Then
				Return SPVersionFamily.SharePoint2010
			Else
				Return SPVersionFamily.SharePoint2003
			End If
		End Get
	End Property

	''' <summary>
	''' Sites default to the Site type until set from within the assembly.
	''' </summary>
	Private _siteType As SPSiteType = SPSiteType.Site
	''' <summary>
	''' Gets or sets the site type
	''' </summary>
	Public Property SiteType() As SPSiteType
		Get
			Return _siteType
		End Get
		Friend Set(ByVal value As SPSiteType)
			_siteType = value
		End Set
	End Property

End Class
End Namespace


Namespace App.SharePointFiles
''' <summary>
''' Represents the information about the SharePoint list and library views.
''' </summary>
Partial Public Class ViewInfo
	Private _ViewName As String
	Private _ViewGuid As System.Guid
	Private _ViewType As String
	Private _ViewUrl As String
	Private _IsDefault As Boolean
	Private _IsHidden As Boolean
	Private _IsReadOnly As Boolean
	Private _StartIndex As Integer
	Private _Row As Integer
	Private _IsPaged As Boolean
	Private _MobileView As Boolean
	Private _Filter As String
	Private _IsSubscribed As Boolean
	Private _IsCollapsed As Boolean
	Private _query As CamlQuery
	Private _ViewFields As ViewFieldCollection
	Private _listinfo As ListContext
	Private _ViewXml As String

	Friend Sub New(ByVal viewElement As XmlElement, ByVal listinfo As ListContext)
		' InitializeProperties clears _listinfo, so it must run before the owner is assigned;
		' swapping these two lines would leave Owner as Nothing. PopulateViewDetails runs last so
		' it can overwrite the defaults.
		InitializeProperties()
		Me._listinfo = listinfo
		PopulateViewDetails(viewElement)
	End Sub

	''' <summary>
	''' The view name.
	''' </summary>
	Public ReadOnly Property Name() As String
		Get
			Return _ViewName
		End Get
	End Property

	''' <summary>
	''' Get the view guid of the view.
	''' </summary>
	Public ReadOnly Property Id() As System.Guid
		Get
			Return _ViewGuid
		End Get
	End Property

	''' <summary>
	''' Gets the view type.
	''' </summary>
	Public ReadOnly Property Type() As String
		Get
			Return _ViewType
		End Get
	End Property

	''' <summary>
	''' Gets the url of the view.
	''' </summary>
	Public ReadOnly Property Url() As String
		Get
			Return _ViewUrl
		End Get
	End Property

	''' <summary>
	''' Returns True if this is the default view of the list/library.
	''' </summary>
	Public ReadOnly Property IsDefault() As Boolean
		Get
			Return _IsDefault
		End Get
	End Property

	''' <summary>
	''' Gets whether this view is hidden or not.
	''' </summary>
	Public ReadOnly Property IsHidden() As Boolean
		Get
			Return _IsHidden
		End Get
	End Property

	''' <summary>
	''' Gets whether the view is read only.
	''' </summary>
	Public ReadOnly Property IsReadOnly() As Boolean
		Get
			Return _IsReadOnly
		End Get
	End Property

	''' <summary>
	''' Gets the start index of the view.
	''' </summary>
	Public ReadOnly Property StartIndex() As Integer
		Get
			Return _StartIndex
		End Get
	End Property

	''' <summary>
	''' Gets the number of rows displayed per page in a view.
	''' </summary>
	Public ReadOnly Property RowLimit() As Integer
		Get
			Return _Row
		End Get
	End Property

	''' <summary>
	''' Gets whether the view is displayed in pages.
	''' </summary>
	Public ReadOnly Property IsPaged() As Boolean
		Get
			Return _IsPaged
		End Get
	End Property

	''' <summary>
	''' Checks whether the view is mobile view.
	''' </summary>
	Public ReadOnly Property IsMobile() As Boolean
		Get
			Return _MobileView
		End Get
	End Property

	''' <summary>
	''' Gets the filter of the view.
	''' </summary>
	Public ReadOnly Property Filter() As String
		Get
			Return _Filter
		End Get
	End Property

	''' <summary>
	''' Gets whether the view is subscribed.
	''' </summary>
	Public ReadOnly Property IsSubscribed() As Boolean
		Get
			Return _IsSubscribed
		End Get
	End Property

	''' <summary>
	''' Gets whether the view is collapsed.
	''' </summary>
	Public ReadOnly Property IsCollapsed() As Boolean
		Get
			Return _IsCollapsed
		End Get
	End Property

	''' <summary>
	''' Gets the query of the view, loading the view details when needed.
	''' </summary>
	Public ReadOnly Property Query() As CamlQuery
		Get
			If Me._query Is Nothing Then
				' Loads from the server only while _query is Nothing, and needs Owner and its
				' Context to be set. If the loaded details still leave it Nothing, every read
				' calls the server again.
				Dim element As XmlElement = CType(Me.Owner.Connection.RequestManager.RequestCollector.GetView(Me.Owner.Connection.WebUrl, Me.Owner.ListGuid, Me.Id), XmlElement)
				Me.PopulateViewDetails(element)
			End If
			Return Me._query
		End Get
	End Property

	''' <summary>
	''' Gets the properties/columns of the view, loading the view details when needed.
	''' </summary>
	Public ReadOnly Property Fields() As ViewFieldCollection
		Get
			If Me._ViewFields Is Nothing Then
				Dim element As XmlElement = CType(Me.Owner.Connection.RequestManager.RequestCollector.GetView(Me.Owner.Connection.WebUrl, Me.Owner.ListGuid, Me.Id), XmlElement)
				Me.PopulateViewDetails(element)
			End If
			Return Me._ViewFields
		End Get
	End Property

	''' <summary>
	''' Gets the xml of the view, loading the view details when needed.
	''' </summary>
	Public ReadOnly Property ViewXml() As String
		Get
			If Me._ViewXml Is Nothing Then
				Dim element As XmlElement = CType(Me.Owner.Connection.RequestManager.RequestCollector.GetView(Me.Owner.Connection.WebUrl, Me.Owner.ListGuid, Me.Id), XmlElement)
				Me.PopulateViewDetails(element)
			End If
			Return Me._ViewXml
		End Get
	End Property

	''' <summary>
	''' Gets the list that owns this view.
	''' </summary>
	Public ReadOnly Property Owner() As ListContext
		Get
			Return _listinfo
		End Get
	End Property

	''' <summary>
	''' Sets all the properties to its initial value.
	''' </summary>
	Private Sub InitializeProperties()
		_ViewName = String.Empty
		_ViewGuid = System.Guid.Empty
		_ViewType = String.Empty
		_ViewUrl = String.Empty
		_IsReadOnly = False
		_IsDefault = False
		_IsHidden = False
		_StartIndex = 0
		' RowLimit reads 100 until the view details set another value. _query and _ViewXml stay
		' Nothing so their properties load from the server on first read.
		_Row = 100
		_IsPaged = False
		_ViewFields = Nothing
		_listinfo = Nothing
	End Sub

	Private Function GetAttribute(ByVal key As String, ByVal element As XmlElement) As String
		Dim value As String = String.Empty
		' An absent attribute gives an empty string rather than Nothing.
		If element.HasAttribute(key) Then
			value = element.Attributes(key).Value
		End If
		Return value
	End Function

	Private Function GetAttributeBoolValue(ByVal key As String, ByVal element As XmlElement) As Boolean
		Dim value As Boolean = False
		If element.HasAttribute(key) Then
			Dim result As String = element.Attributes(key).Value
			' The comparison ignores case; an absent attribute or any other text gives False.
			value = String.Compare(result, StringTable.TrueText(), True) = 0
		End If
		Return value
	End Function

	''' <summary>
	''' Updates this view on the server with the settings of the given view.
	''' </summary>
	''' <param name="view">The view whose settings are applied.</param>
	Public Sub UpdateRemote(ByVal view As ViewInfo)
		Dim viewdescriptor As Pelvera.Office.SharePoint.Remoting.Schema.ViewDescriptor
		Dim viewfield As String = String.Empty
		Dim viewsuccess As Boolean = True
		Try
			viewdescriptor = New Pelvera.Office.SharePoint.Remoting.Schema.ViewDescriptor()
			' Only fields, paging, default flag and type are sent; the query of the given view is
			' not. Reading view.Fields may call the server to load that view's details.
			For Each viewFeild As FieldDefinition In view.Fields
				viewdescriptor.ViewFields.Add(New Pelvera.Office.SharePoint.Remoting.Schema.ViewLinkFieldSchema(viewFeild.Name))
			Next viewFeild
			viewdescriptor.RowLimit.Paged = view.IsPaged
			viewdescriptor.MakeViewDefault = view.IsDefault
			viewdescriptor.Type = view.Type
		Catch ex As Exception
			viewsuccess = False
			LogHost.LoggerProvider.GetInstance().WriteToLog(StringTable.ViewInfoSource(), StringTable.UpdateViewFailed(), ex.Message)
			Throw
		Finally
			' The remote update runs only when the descriptor was built without error; a failure
			' is logged, the server is left untouched and the error reaches the caller. Errors
			' thrown by SetView itself are not caught here and reach the caller too.
			If viewsuccess Then
				Me._listinfo.Connection.RequestManager.RequestCollector.UpdateView(Me._listinfo.Connection.WebUrl, Me._listinfo.ListGuid.ToString(), Me.Id.ToString(), viewdescriptor)
			End If
		End Try
	End Sub
End Class

''' <summary>
''' Represents the collection of ViewInfo objects.
''' </summary>
Public Class ViewInfoCollection
	Inherits CollectionBase
	Implements ICrawlSink

	Private _Url As String
	Private _ListGuid As System.Guid
	Private _Defaultview As ViewInfo
	Private _readonly As Boolean

	''' <summary>
	''' The parent SharePoint list object.
	''' </summary>
	Private _listobject As ListContext

	''' <summary>
	''' Creates a view collection for the list with the given url and guid.
	''' </summary>
	Public Sub New(ByVal url As String, ByVal listGuid As System.Guid)
		_Url = url
		_ListGuid = listGuid
	End Sub

	''' <summary>
	''' Creates a view collection for the given list.
	''' </summary>
	Public Sub New(ByVal url As String, ByVal listObject As ListContext)
		_Url = url
		_ListGuid = listObject.ListGuid
		Me._listobject = listObject
	End Sub

	''' <summary>
	''' Adds a view for each collected result.
	''' </summary>
	''' <param name="result">The collected result.</param>
	Public Sub OnCollect(ByVal result As ResultBase) Implements ICrawlSink.OnCollect
		Dim newView As ViewInfo = Nothing
		Dim web As WebInfo
		Dim listData As ListXml
		If TypeOf result Is WebInfo Then
			web = CType(result, WebInfo)
			newView = New ViewInfo(web.Url, web.WebId.ToString(), web.IsRoot, web.IsHidden, _listobject)
		ElseIf TypeOf result Is ListXml Then
			listData = CType(result, ListXml)
			newView = New ViewInfo(listData.Element, _listobject)
		End If
		If newView IsNot Nothing Then
			' When more than one collected view is marked default, the last one collected becomes
			' DefaultView.
			If newView.IsDefault Then
				_Defaultview = newView
			End If
			InnerList.Add(newView)
		End If
	End Sub

	''' <summary>
	''' Gets the guid of the list.
	''' </summary>
	Public ReadOnly Property ListGuid() As System.Guid
		Get
			Return _ListGuid
		End Get
	End Property

	''' <summary>
	''' Gets the url of the list.
	''' </summary>
	Public ReadOnly Property Url() As String Implements ICrawlSink.Url
		Get
			Return _Url
		End Get
	End Property

	''' <summary>
	''' Returns the ViewInfo at the specified index.
	''' </summary>
	''' <param name="index">The position of the view.</param>
	''' <returns>A ViewInfo object.</returns>
	Default Public Overloads ReadOnly Property Item(ByVal index As Integer) As ViewInfo
		Get
			Return CType(InnerList(index), ViewInfo)
		End Get
	End Property

	''' <summary>
	''' Gets the view from view collection with the view name.
	''' </summary>
	''' <param name="name">The view name.</param>
	''' <returns>A ViewInfo object</returns>
	Default Public Overloads ReadOnly Property Item(ByVal name As String) As ViewInfo
		Get
			Dim View As ViewInfo = Nothing
			For Each _tempView As ViewInfo In InnerList
				' Names match ignoring case under the invariant culture; the first match wins and
				' Nothing is returned when none matches.
				If String.Equals(_tempView.Name, name, StringComparison.InvariantCultureIgnoreCase) Then
					View = _tempView
					Exit For
				End If
			Next
			Return View
		End Get
	End Property

	''' <summary>
	''' Gets the view from view collection with view guid.
	''' </summary>
	''' <param name="viewID">The view guid.</param>
	''' <returns>A viewInfo object</returns>
	Default Public Overloads ReadOnly Property Item(ByVal viewID As System.Guid) As ViewInfo
		Get
			Dim View As ViewInfo = Nothing
			For Each _tempView As ViewInfo In InnerList
				' The first view with this guid wins; Nothing is returned when none matches.
				If _tempView.Id.Equals(viewID) Then
					View = _tempView
					Exit For
				End If
			Next
			Return View
		End Get
	End Property

	''' <summary>
	''' Checks whether the view exits in a view collection or not.
	''' </summary>
	''' <param name="viewID">The view guid.</param>
	''' <returns>A boolean value</returns>
	Public Function ContainsId(ByVal viewID As System.Guid) As Boolean
		Dim checkview As Boolean = False
		For Each _tempView As ViewInfo In InnerList
			If _tempView.Id.Equals(viewID) Then
				checkview = True
				Exit For
			End If
		Next
		Return checkview
	End Function

	''' <summary>
	''' Gets the default view of the view collection.
	''' </summary>
	''' <returns>A ViewInfo object</returns>
	Public ReadOnly Property DefaultView() As ViewInfo
		Get
			Return _Defaultview
		End Get
	End Property

	''' <summary>
	''' Finds the view matching the given view by guid, or else by name.
	''' </summary>
	''' <param name="view">The view to look for.</param>
	''' <returns>The matching ViewInfo object, or Nothing.</returns>
	Public Function FindExisting(ByVal view As ViewInfo) As ViewInfo
		Dim viewName As String
		Dim viewId As System.Guid
		Dim viewfound As ViewInfo = Nothing
		viewName = String.Empty
		viewId = System.Guid.Empty
		Try
			viewName = view.Name
			viewId = view.Id
			' The guid is tried first, then the name, ignoring case. A view whose guid differs but
			' whose name matches still counts as existing.
			viewfound = Me.Item(viewId)
			If viewfound Is Nothing Then
				viewfound = Me.Item(viewName)
			End If
		Catch ex As Exception
			LogHost.LoggerProvider.GetInstance().WriteToLog(StringTable.ViewCollectionSource(), StringTable.FindViewFailed(), New Object() {viewName, viewId, ex.Message})
		End Try
		Return viewfound
	End Function

	''' <summary>
	''' Gets the views of the source collection that are missing in the destination collection.
	''' </summary>
	''' <param name="sourceView">The source views.</param>
	''' <param name="destinationView">The destination views.</param>
	''' <returns>A list of the missing views.</returns>
	Public Shared Function FindMissing(ByVal sourceView As ViewInfoCollection, ByVal destinationView As ViewInfoCollection) As System.Collections.Generic.List(Of ViewInfo)
		Dim newviews As System.Collections.Generic.List(Of ViewInfo) = Nothing
		' The list is created before the loop, so an error part way through still returns the
		' views found up to that point. A Nothing source gives an empty list.
		Try
			newviews = New System.Collections.Generic.List(Of ViewInfo)()
			For Each filterView As ViewInfo In sourceView
				Dim viewfound As ViewInfo = Nothing
				Try
					viewfound = destinationView.FindExisting(filterView)
					If viewfound Is Nothing Then
						newviews.Add(filterView)
					End If
				Catch ex As Exception
					LogHost.LoggerProvider.GetInstance().WriteToLog(StringTable.ViewCollectionSource(), StringTable.FindMissingFailed(), New Object() {StringTable.FindMissingContext(), ex.Message})
				End Try
			Next filterView
		Catch ex As Exception
			LogHost.LoggerProvider.GetInstance().WriteToLog(StringTable.ViewCollectionSource(), StringTable.FindMissingFailed(), ex.Message)
		End Try
		Return newviews
	End Function

	''' <summary>
	''' Creates views for a SharePoint List.
	''' </summary>
	''' <param name="views">The views which have to be created.</param>
	''' <returns>A XmlElement view</returns>
	Public Function CreateViews(ByVal views As System.Collections.Generic.List(Of ViewInfo)) As XmlElement
		Dim viewdescriptor As Pelvera.Office.SharePoint.Remoting.Schema.ViewDescriptor
		Dim retresult As XmlElement = Nothing
		Dim viewfield As String = String.Empty
		Dim viewsuccess As Boolean = True
		If Not views Is Nothing Then
			Try
				For Each view As ViewInfo In views
					' A view whose descriptor fails is skipped alone; the next one is built afresh.
					viewsuccess = True
					Try

						viewdescriptor = New Pelvera.Office.SharePoint.Remoting.Schema.ViewDescriptor()
						For Each viewFeild As FieldDefinition In view.Fields
							viewdescriptor.ViewFields.Add(New Pelvera.Office.SharePoint.Remoting.Schema.ViewLinkFieldSchema(viewFeild.Name))
						Next viewFeild
						viewdescriptor.RowLimit.Paged = view.IsPaged
						viewdescriptor.MakeViewDefault = view.IsDefault
						viewdescriptor.Type = view.Type

					Catch ex As Exception
						viewsuccess = False
						LogHost.LoggerProvider.GetInstance().WriteToLog(StringTable.ViewCollectionSource(), StringTable.CreateViewsFailed(), ex.Message)
					Finally
						If viewsuccess Then
							' Requires the collection to be built with a ListContext. The query of
							' each view is not sent. Only the element of the last created view is
							' returned; with a Nothing or empty list the result is Nothing. An error
							' of the server call ends the loop and reaches the caller.
							retresult = Me._listobject.Connection.RequestManager.RequestCollector.AddView(Me._listobject.Connection.WebUrl, Me._listobject.ListGuid.ToString(), view.Name, viewdescriptor)
						End If
					End Try
				Next view
			Catch ex As Exception
				viewsuccess = False
				LogHost.LoggerProvider.GetInstance().WriteToLog(StringTable.ViewCollectionSource(), StringTable.CreateViewsFailed(), ex.Message)
				Throw
			End Try
		End If
		Return retresult
	End Function

	''' <summary>
	''' Creates a view for a list.
	''' </summary>
	''' <param name="view">The view which has to be created.</param>
	''' <returns>A XmlNode view</returns>
	Public Function CreateView(ByVal view As ViewInfo) As XmlNode
		Dim _tempdescriptor As Pelvera.Office.SharePoint.Remoting.Schema.ViewDescriptor
		Dim _tempview As String
		Dim _viewsuccess As Boolean
		Dim _viewresult As XmlElement = Nothing
		_tempview = String.Empty
		_viewsuccess = True
		Try

			_tempdescriptor = New Pelvera.Office.SharePoint.Remoting.Schema.ViewDescriptor()
			For Each _viewfieldTemp As FieldDefinition In view.Fields
				_tempdescriptor.ViewFields.Add(New Pelvera.Office.SharePoint.Remoting.Schema.ViewLinkFieldSchema(_viewfieldTemp.Name))
			Next _viewfieldTemp
			_tempdescriptor.RowLimit.Paged = view.IsPaged
			_tempdescriptor.MakeViewDefault = view.IsDefault
			_tempdescriptor.Type = view.Type
			' Unlike CreateViews and UpdateRemote, the query of the source view is also sent.
			' Reading Query may call the server to load the view details.
			_tempdescriptor.Query = view.Query.Query
		Catch ex As Exception
			_viewsuccess = False
			LogHost.LoggerProvider.GetInstance().WriteToLog(StringTable.ViewCollectionSource(), StringTable.CreateViewFailed(), ex.Message)
		Finally
			If _viewsuccess Then
				_viewresult = Me._listobject.Connection.RequestManager.RequestCollector.AddView(_listobject.Connection.WebUrl, _listobject.ListGuid.ToString(), view.Name, _tempdescriptor)
			End If
		End Try
		Return _viewresult
	End Function
End Class

''' <summary>
''' Represents the collection of fields shown in a view.
''' </summary>
Public Class ViewFieldCollection
	Inherits CollectionBase

	Private _view As ViewInfo

	Friend Sub New(ByVal view As ViewInfo)
		_view = view
	End Sub

	''' <summary>
	''' Adds a field to the view.
	''' </summary>
	Public Sub Add(ByVal field As FieldDefinition)
		InnerList.Add(field)
	End Sub

	''' <summary>
	''' Adds a copy of the list field with the given name to the view.
	''' </summary>
	Public Sub Add(ByVal name As String)
		' Requires View and its Owner; the field is looked up by name in the owning list.
		Dim field As FieldDefinition = View.Owner.Fields(name)
		InnerList.Add(field.Clone())
	End Sub

	''' <summary>
	''' Removes a field from the view.
	''' </summary>
	Public Sub Remove(ByVal field As FieldDefinition)
		InnerList.Remove(field)
	End Sub

	''' <summary>
	''' Removes the field with the given name from the view.
	''' </summary>
	Public Sub Remove(ByVal name As String)
		Dim foundField As FieldDefinition = Nothing
		For Each tempField As FieldDefinition In InnerList
			' This comparison is case-sensitive, unlike the view name lookup.
			If String.Compare(tempField.Name, name) = 0 Then
				foundField = tempField
				Exit For
			End If
		Next
		' When no field matches, Nothing is passed on, and ArrayList.Remove leaves the list
		' unchanged unless it holds a Nothing entry.
		Remove(foundField)
	End Sub

	''' <summary>
	''' Removes all fields from the view.
	''' </summary>
	Public Sub RemoveAll()
		InnerList.Clear()
	End Sub

	''' <summary>
	''' Gets the view that owns these fields.
	''' </summary>
	Public ReadOnly Property View() As ViewInfo
		Get
			Return _view
		End Get
	End Property

	''' <summary>
	''' Returns the field at the specified index.
	''' </summary>
	Default Public Overloads ReadOnly Property Item(ByVal index As Integer) As FieldDefinition
		Get
			Return CType(InnerList(index), FieldDefinition)
		End Get
	End Property

	''' <summary>
	''' Returns the field with the given name.
	''' </summary>
	Default Public Overloads ReadOnly Property Item(ByVal name As String) As FieldDefinition
		Get
			Dim foundField As FieldDefinition = Nothing
			For Each tempField As FieldDefinition In InnerList
				' Case-sensitive; the first match wins and Nothing is returned when none matches.
				If String.Compare(tempField.Name, name) = 0 Then
					foundField = tempField
					Exit For
				End If
			Next
			Return foundField
		End Get
	End Property
End Class
End Namespace
