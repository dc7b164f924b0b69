Imports App.SharePointFiles
Imports Pelvera.Office.SharePoint.Remoting.RequestManagement
Imports SharePointSync

''' <summary>
''' The document and item jobs run against the stand-in's site.xml: report.txt (version 2.0 over 1.0) and
''' notes.txt in Shared Documents, and the Tasks items with their versions and attachments.
''' </summary>
<Collection("StandIn")>
Public Class DocumentJobTests

    Private ReadOnly _site As StandInFixture
    Private ReadOnly _client As SharePointRequestClient

    Public Sub New(ByVal site As StandInFixture)
        _site = site
        _client = New SharePointRequestClient(site.SiteUrl, Nothing)
    End Sub

    Private Shared ReadOnly Tasks As New Guid("3C1E8F7A-2B6D-4E0C-9F15-7A2D4B8C6E01")

    Private Function Resolve(Of T As IRemoteItem)(ByVal relativeUrl As String) As T
        Dim type As RemoteObjectType
        Return CType(_client.RequestCollector.ResolveObjectByUrl(_site.SiteUrl & "/" & relativeUrl, type), T)
    End Function

    ''' <summary>Job 4: the versions of a document and of a list item, newest first; an item the list lacks is refused.</summary>
    <Fact>
    Public Sub ReadsVersionHistory()
        Dim report As ListItemInfo = Resolve(Of ListItemInfo)("Shared Documents/report.txt")
        Dim versions As FileVersionCollector = report.FileVersions
        ' Every version with its own size and URL, the current one first (2.0, or 3.0 once job 6 has checked it in).
        Assert.Equal(report.Version.Major, versions.Count)
        Assert.Equal(report.Version, versions(0).FileVersion)
        Assert.Equal(CInt(report.Size), versions(0).Size)
        Assert.Equal(report.FullUrl, versions(0).Url)
        Dim first As DocumentInfo = versions(versions.Count - 1)
        Assert.Equal(New Object() {New Version(1, 0), 29, _site.SiteUrl & "/_vti_history/512/Shared Documents/report.txt", "first draft"}, New Object() {first.FileVersion, first.Size, first.Url, first.Name})

        Dim history As XmlElement = _client.RequestCollector.GetVersions(_site.SiteUrl, Tasks, 1, "Title")
        Assert.Equal(New String() {"Plan the launch", "Plan launch", "Launch"}, history.ChildNodes.Cast(Of XmlElement)().Select(Function(v) v.GetAttribute("Title")).ToArray())
        ' A document the library does not hold has no versions.
        Assert.Equal(0, New ListItemInfo("missing.txt", "Shared Documents/missing.txt", report.Folder, report.List).FileVersions.Count)
        ' Each row of the version list holds its own version's fields only: the first draft's comment stays on 1.0.
        Dim rows As List(Of Hashtable) = _client.Authenticator.GetRecordList(_site.SiteUrl, "Shared Documents/report.txt")
        Assert.All(rows.Where(Function(r) "first draft".Equals(r("vti_sourcecontrolcheckincomment"))), Sub(r) Assert.Equal("V1.0", r("vti_sourcecontrolversion")))
    End Sub

    ''' <summary>Job 5: the attachments of a task are listed and one is deleted; deleting it twice is refused.</summary>
    <Fact>
    Public Sub ListsAndDeletesAttachments()
        Dim task As RemoteListItem = Resolve(Of RemoteListItem)("Lists/Tasks/1_.000")
        Dim attachments As AttachmentCollector = task.Attachments
        Dim urls As String() = Enumerable.Range(0, attachments.Count).Select(Function(i) attachments(i)).ToArray()
        Assert.Equal(New String() {_site.SiteUrl & "/Lists/Tasks/Attachments/1/agenda.txt", _site.SiteUrl & "/Lists/Tasks/Attachments/1/budget.csv"}, urls)

        _client.RequestCollector.DeleteAttachment(_site.SiteUrl, Tasks.ToString(), "1", urls(0))
        Assert.Equal(1, Resolve(Of RemoteListItem)("Lists/Tasks/1_.000").Attachments.Count)
        Assert.Throws(Of AreaException)(Function() _client.RequestCollector.DeleteAttachment(_site.SiteUrl, Tasks.ToString(), "1", urls(0)))
    End Sub

    Private Shared Function ReadAll(ByVal content As IO.Stream) As String
        Return New IO.StreamReader(content).ReadToEnd()
    End Function

    ''' <summary>
    ''' Job 6: documents through the RPC client: metadata, download, save metadata, upload, move, rename, delete,
    ''' check-out, undo check-out and check-in. Checking in a document nobody checked out is refused.
    ''' </summary>
    <Fact>
    Public Sub HandlesDocumentsThroughRpc()
        Dim notes As ListItemInfo = Resolve(Of ListItemInfo)("Shared Documents/notes.txt")
        Assert.True(notes.Exists)
        Assert.Equal(New Version(1, 0), notes.Version)
        Assert.Equal(29L, notes.Size)
        ' A download reads the version from its reply header.
        Assert.True(notes.WriteTo(New IO.BinaryWriter(New IO.MemoryStream()), ApplicationProtocolLayerType.HttpRpc))

        Assert.Throws(Of Exception)(Function() notes.CheckIn("nothing to check in"))

        notes.SetProperty("Region", "SW|North")
        Assert.True(notes.Save())
        Assert.Equal("North", Resolve(Of ListItemInfo)("Shared Documents/notes.txt").ServerValues("Region"))

        Dim upload As ListItemInfo = New ListItemInfo("plan.txt", "Shared Documents/plan.txt", notes.Folder, notes.List)
        Assert.True(upload.Upload(New IO.MemoryStream(System.Text.Encoding.UTF8.GetBytes("A new plan")), "plan.txt", True))
        ' A check-in comment of two lines leaves the document's metadata readable.
        Assert.True(upload.Attributes.CheckOut())
        Assert.True(upload.CheckIn("Drafted" & vbLf & "by Bob"))
        Assert.Equal(New Version(2, 0), Resolve(Of ListItemInfo)("Shared Documents/plan.txt").Version)
        Assert.Equal(2, _client.Authenticator.GetRecordDictionary(_site.SiteUrl, "Shared Documents/plan.txt").Count)
        Assert.Equal("A new plan", ReadAll(Resolve(Of ListItemInfo)("Shared Documents/plan.txt").OpenStream()))

        Assert.True(upload.MoveTo("Shared Documents/Archive/plan.txt"))
        Dim moved As ListItemInfo = Resolve(Of ListItemInfo)("Shared Documents/Archive/plan.txt")
        Assert.True(moved.Rename("plan-2008.txt"))
        Dim renamed As ListItemInfo = Resolve(Of ListItemInfo)("Shared Documents/Archive/plan-2008.txt")
        Assert.Equal("Notes of the kick-off meeting", ReadAll(notes.OpenStream()))
        Assert.True(renamed.Delete())
        Assert.Null(Resolve(Of ListItemInfo)("Shared Documents/Archive/plan-2008.txt"))

        Dim report As ListItemInfo = Resolve(Of ListItemInfo)("Shared Documents/report.txt")
        Assert.True(report.Attributes.CheckOut())
        Assert.True(report.DiscardCheckOut())
        Assert.True(report.Attributes.CheckOut())
        Assert.True(report.CheckIn("reviewed"))
        Dim checkedIn As ListItemInfo = Resolve(Of ListItemInfo)("Shared Documents/report.txt")
        Assert.Equal(New Version(3, 0), checkedIn.Version)
        Assert.Equal("reviewed", checkedIn.CheckInComment)
    End Sub

End Class
