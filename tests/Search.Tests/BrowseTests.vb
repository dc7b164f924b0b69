Imports System.IO
Imports MainForm = App.Proxy.MainForm
Imports Xunit

''' <summary>The stand-in serving BrowseSite.xml, whose list and views bear the names the main window browses.</summary>
Public Class BrowseSite
    Inherits StandIn

    Public Sub New()
        MyBase.New(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "BrowseSite.xml"))
    End Sub
End Class

''' <summary>
''' Browsing from the main window: File, Open and the preview's refresh button list the items of the
''' list their strings name, in the view each names, read from the SharePoint stand-in.
''' </summary>
Public Class BrowseTests
    Inherits MainWindowOnSite(Of BrowseSite)

    Public Sub New(ByVal site As BrowseSite)
        MyBase.New(site)
    End Sub

    Private Shared Function ListedUrls(ByVal form As MainForm) As String()
        Return form.FileListView.Items.Cast(Of ListViewItem)().Select(Function(i) CStr(i.Tag.GetType().GetField("itemValue").GetValue(i.Tag))).ToArray()
    End Function

    <Fact>
    Public Sub OpenAndRefreshListTheNamedListsItems()
        Using form As New MainForm()
            form.Show()
            form.FileOpenMenuItem.PerformClick()
            Assert.Equal({"a.txt", "b.txt"}, ListedNames(form))
            Assert.Equal({Site.SiteUrl & "/Browsed/a.txt", Site.SiteUrl & "/Browsed/b.txt"}, ListedUrls(form))
            form.PreviewRefreshButton.PerformClick()
            Assert.Equal({"a.txt", "b.txt"}, ListedNames(form))
        End Using
    End Sub

    <Fact>
    Public Sub AWebWithoutTheListLeavesTheFileListEmptyAndLogs()
        Dim log As String = Path.Combine(DataFolder, "app.log")
        Logging.LogManager.GetInstance().ErrorLogPath = log
        Using form As New MainForm()
            form.Show()
            form.FileOpenMenuItem.PerformClick()
            Assert.NotEmpty(form.FileListView.Items)
            MainForm.SiteUrl = Site.SiteUrl & "/projects"
            form.FileOpenMenuItem.PerformClick()
            Assert.Empty(form.FileListView.Items)
        End Using
        Assert.Contains("BrowseListItems" & vbTab & "LoadString019", File.ReadAllText(log))
    End Sub

End Class
