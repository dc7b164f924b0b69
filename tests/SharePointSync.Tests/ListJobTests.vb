Imports App.SharePointFiles
Imports Pelvera.Office.SharePoint.Remoting.RequestManagement
Imports Pelvera.Office.SharePoint.Remoting.Schema
Imports SharePointSync

''' <summary>
''' The list jobs (item batches, content types, fields, views) run against the stand-in's site.xml; each test
''' changes only what it reads back.
''' </summary>
<Collection("StandIn")>
Public Class ListJobTests

    Private Shared ReadOnly Tasks As New Guid("3C1E8F7A-2B6D-4E0C-9F15-7A2D4B8C6E01")
    Private Shared ReadOnly Projects As New Guid("5E2F9A8B-3C7D-4F1E-8A26-8B3E5C9D7F02")
    Private Shared ReadOnly Readings As New Guid("4D6E8FA0-1B2C-4D3E-8F40-5A6B7C8D9E07")

    Private ReadOnly _site As StandInFixture
    Private ReadOnly _client As SharePointRequestClient
    Private ReadOnly _web As ServerConnection

    Public Sub New(ByVal site As StandInFixture)
        _site = site
        _client = New SharePointRequestClient(site.SiteUrl, Nothing)
        _web = _client.RequestCollector.GetWeb(site.SiteUrl)
    End Sub

    Private Function Item(ByVal relativeUrl As String) As RemoteListItem
        Dim type As RemoteObjectType
        Return CType(_client.RequestCollector.ResolveObjectByUrl(_site.SiteUrl & "/" & relativeUrl, type), RemoteListItem)
    End Function

    ''' <summary>Job 7: an item's fields are updated through a batch and read back; a field the list lacks is refused.</summary>
    <Fact>
    Public Sub UpdatesItemsThroughBatches()
        Dim task As RemoteListItem = Item("Lists/Tasks/4_.000")
        task.SetParameter("Priority", "(1) High")
        task.SetParameter("PercentComplete", "0.75")
        Assert.True(task.UpdateFields())

        Dim again As RemoteListItem = Item("Lists/Tasks/4_.000")
        Assert.Equal("(1) High", again("Priority"))
        Assert.Equal("0.75", again("PercentComplete"))

        again.SetParameter("Colour", "red")
        Assert.Throws(Of AreaException)(Function() again.UpdateFields())

        ' An item with nothing set sends nothing, so the server makes no new version of it.
        Assert.True(Item("Lists/Tasks/5_.000").UpdateFields())
        Assert.Equal(New Version(1, 0), Item("Lists/Tasks/5_.000").Version)
    End Sub

    ''' <summary>
    ''' Job 8: the root web's content types are loaded, compared with those of the Projects web, and the missing
    ''' ones are created there with their description, group and field links; creating them a second time is refused
    ''' and adds nothing.
    ''' </summary>
    <Fact>
    Public Sub CopiesContentTypesToAnotherWeb()
        Dim source As New ContentTypeCollection(_web)
        source.Load()
        Assert.Equal(New String() {"Item", "Document", "Task"}, source.Cast(Of ContentTypeInfo)().Select(Function(t) t.Name).ToArray())
        Assert.Equal(New String() {"Title", "StartDate"}, source("Task").LinkFieldNames.ToArray())

        Dim projects As ServerConnection = _client.RequestCollector.GetWeb(_site.SiteUrl & "/projects")
        Dim target As New ContentTypeCollection(projects)
        target.Load()
        Dim missing As List(Of ContentTypeInfo) = ContentTypeCollection.FindMissing(source, target)
        Assert.Equal(3, missing.Count)
        Assert.Equal(3, target.BuildUpdateCommands(missing).Split(New String() {Environment.NewLine}, StringSplitOptions.RemoveEmptyEntries).Length)

        Dim copied As New ContentTypeCollection(projects)
        copied.Load()
        Assert.Empty(ContentTypeCollection.FindMissing(source, copied))
        Assert.StartsWith("0x0100", copied("Task").Id)
        ' Each copy keeps its description, its group (Document's is not that of its parent Item) and its field links.
        For Each type As ContentTypeInfo In source
            Assert.Equal(New String() {type.Description, type.Group}, New String() {copied(type.Name).Description, copied(type.Name).Group})
            Assert.Equal(type.LinkFieldNames, copied(type.Name).LinkFieldNames)
        Next
        Assert.Equal(String.Empty, target.BuildUpdateCommands(missing))
    End Sub

    ''' <summary>
    ''' Job 9: the Tasks fields give their schema, two are copied to Projects in one call, convert and check
    ''' import values (numbers, a choice, a user and a lookup resolved against the site's users and the Projects
    ''' list); text that is no number is refused with a message.
    ''' </summary>
    <Fact>
    Public Sub ConvertsAndResolvesFieldValues()
        Dim taskList As ListContext = _web.Lists(Tasks)
        Dim priority As FieldDefinition = taskList.Fields("Priority")
        Assert.Equal(New String() {"(1) High", "(2) Normal", "(3) Low"}, priority.Choices.Cast(Of String)().ToArray())
        Assert.Contains("Priority", priority.GetCreateSchema().ToString() & priority.CreateSchemaXml)
        Dim update As FieldUpdateSchema = CType(priority.GetUpdateSchema(priority, RemoteObjectCopyType.Equivalent), FieldUpdateSchema)
        Assert.Equal(New String() {"Priority", "How urgent the task is", "Base Columns", "Choice"}, New String() {update.DisplayName, update.Description, update.Group, update.Type})
        Assert.Equal(priority.Choices.Cast(Of String)(), update.Choices)
        Dim copy As New MethodDescriptor()
        copy.Methods.Add(New FieldCreateMethodSchema With {.ID = "1", .Field = taskList.Fields("PercentComplete").GetCreateSchema()})
        copy.Methods.Add(New FieldCreateMethodSchema With {.ID = "2", .Field = taskList.Fields("Project").GetCreateSchema()})
        Assert.Equal(2, _client.RequestCollector.UpdateListFromMethod(_site.SiteUrl, Projects.ToString(), String.Empty, copy).NewMethods.Count)

        Dim converted As String = Nothing
        Dim target As String = Nothing
        Dim percent As FieldDefinition = taskList.Fields("PercentComplete")
        Assert.Equal(String.Empty, percent.BuildFieldValue("0.25", converted, target))
        Assert.Equal("0.25", converted)
        Dim reading As FieldDefinition = _web.Lists(Readings).Fields("Value")
        Assert.Equal(String.Empty, reading.BuildFieldValue("007", converted, target))
        Assert.Equal("7", converted)
        Assert.NotEqual(String.Empty, reading.BuildFieldValue("seven", converted, target))

        taskList.Fields("AssignedTo").BuildFieldValue("DEMO\bob", converted, target)
        Assert.Equal("2", converted)
        taskList.Fields("Project").BuildFieldValue("Launch", converted, target)
        Assert.Equal("1", converted)
    End Sub

    Private Function Views(ByVal list As ListContext) As ViewInfoCollection
        Dim result As New ViewInfoCollection(_site.SiteUrl, list)
        _client.ExecuteRequest(RequestType.CollectViews, result, False)
        Return result
    End Function

    ''' <summary>
    ''' Job 10: the views of Tasks are read with their fields, compared with those of Projects, the missing ones
    ''' created there and one updated; creating a view whose name is taken is refused.
    ''' </summary>
    <Fact>
    Public Sub CopiesAndUpdatesViews()
        Dim source As ViewInfoCollection = Views(_web.Lists(Tasks))
        Dim highPriority As ViewInfo = source("High Priority")
        Assert.Equal(New String() {"Title", "Priority"}, highPriority.Fields.Cast(Of FieldDefinition)().Select(Function(f) f.Name).ToArray())
        Assert.Equal(30, highPriority.RowLimit)

        Dim projectList As ListContext = _web.Lists(Projects)
        Dim target As ViewInfoCollection = Views(projectList)
        Dim missing As List(Of ViewInfo) = ViewInfoCollection.FindMissing(source, target)
        Assert.Equal(New String() {"All Tasks", "High Priority"}, missing.Select(Function(v) v.Name).ToArray())
        ' A view that cannot be read (its collection knows the list by id alone) is passed over, and the views
        ' after it are still created.
        Dim unread As New ViewInfoCollection(_site.SiteUrl, Tasks)
        _client.ExecuteRequest(RequestType.CollectViews, unread, False)
        missing.Insert(0, unread("High Priority"))
        target.CreateViews(missing)

        Dim copied As ViewInfoCollection = Views(projectList)
        Assert.Empty(ViewInfoCollection.FindMissing(source, copied))
        Assert.Equal("All Tasks", copied.DefaultView.Name)

        copied("High Priority").UpdateRemote(source("All Tasks"))
        ' The view now names the four fields of All Tasks; Projects itself defines only Title of them.
        Dim updated As ViewInfo = Views(projectList)("High Priority")
        Assert.Contains("<FieldRef Name=""AssignedTo"" />", updated.ViewXml)
        Assert.Equal(New String() {"Title"}, updated.Fields.Cast(Of FieldDefinition)().Select(Function(f) f.Name).ToArray())

        Assert.Throws(Of AreaException)(Function() copied.CreateView(highPriority))
    End Sub

End Class
