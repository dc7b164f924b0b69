Imports System.ComponentModel
Imports System.IO
Imports System.Net
Imports System.Security
Imports System.Xml
Imports Pelvera.Office.SharePoint.Remoting

''' <summary>
''' The window of a run: it exports the documents of the task's scope from its SharePoint site
''' into the run folder, each with its metadata, shows the progress and records the final status
''' in the run history. A run that is not interactive closes the window when it ends.
''' </summary>
Public Class TaskRunner

#Region "Variables"
    Private Const LogSource As String = "TaskRunner"
    Private m_client As SharePointSync.SharePointRequestClient
    Private m_failed As Boolean
#End Region

#Region "Window"
    Private Sub OnRunnerShown(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Shown
        Me.Text = TaskName
        Worker.RunWorkerAsync()
    End Sub

    Private Sub OnRunnerClosing(ByVal sender As Object, ByVal e As FormClosingEventArgs) Handles Me.FormClosing
        ' The run ends with its history row, so the window stays until the export is done.
        e.Cancel = Worker.IsBusy
    End Sub

    Private Sub OnCloseClick(ByVal sender As Object, ByVal e As EventArgs) Handles CloseRunnerButton.Click
        Me.Close()
    End Sub

    Private Sub OnDoWork(ByVal sender As Object, ByVal e As DoWorkEventArgs) Handles Worker.DoWork
        e.Result = ExportTask()
    End Sub

    Private Sub OnProgressChanged(ByVal sender As Object, ByVal e As ProgressChangedEventArgs) Handles Worker.ProgressChanged
        RunProgress.Value = e.ProgressPercentage
        StatusLabel.Text = CStr(e.UserState)
    End Sub

    Private Sub OnWorkCompleted(ByVal sender As Object, ByVal e As RunWorkerCompletedEventArgs) Handles Worker.RunWorkerCompleted
        Dim statusText As String
        If e.Error IsNot Nothing Then
            m_failed = True
            ' A SOAP fault of the server carries its reason in the detail.
            Dim fault As System.Web.Services.Protocols.SoapException = TryCast(e.Error, System.Web.Services.Protocols.SoapException)
            statusText = If(fault IsNot Nothing AndAlso fault.Detail IsNot Nothing, fault.Detail.InnerText, e.Error.Message)
            Logging.LoggerFactory.Current().WriteToLog(LogSource, "ExportTask", e.Error)
        Else
            statusText = CStr(e.Result)
        End If
        RecordTaskHistory(statusText, m_failed)
        StatusLabel.Text = statusText
        CloseRunnerButton.Enabled = True
        If Not Interactive Then Me.Close()
    End Sub
#End Region

#Region "Export"
    ''' <summary>
    ''' Collects the documents of the task's scope, then writes each of them and its metadata into
    ''' the run folder. Returns the final status; a document that fails marks the run failed.
    ''' </summary>
    Private Function ExportTask() As String
        Dim settings As Pelvera.XPlica.Exporting.Model.TaskSettings = Pelvera.XPlica.Exporting.Model.TaskSettings.CreateInstance(TaskName, StringResources.StringAt1948Len14())
        m_client = New SharePointSync.SharePointRequestClient(settings.SiteUrl, Credentials)
        If WebRequest.DefaultWebProxy IsNot Nothing AndAlso SecondaryCredentials IsNot Nothing Then WebRequest.DefaultWebProxy.Credentials = SecondaryCredentials

        Dim documents As New List(Of KeyValuePair(Of String, XmlElement))
        For Each webUrl As String In CollectWebs(settings)
            If String.IsNullOrEmpty(settings.ListName) Then
                For Each listName As String In CollectLibraries(webUrl)
                    CollectDocuments(webUrl, listName, Nothing, documents)
                Next
            Else
                CollectDocuments(webUrl, settings.ListName, settings.FolderUrl, documents)
            End If
        Next

        Dim exported As Integer = 0
        For index As Integer = 0 To documents.Count - 1
            If WriteDocument(documents(index).Key, documents(index).Value) Then exported += 1
            Worker.ReportProgress(CInt((index + 1) * 100 / documents.Count), StripLookupId(documents(index).Value.GetAttribute("ows_FileLeafRef")))
        Next
        m_failed = exported < documents.Count
        Return String.Format("{0} of {1} documents exported", exported, documents.Count)
    End Function

    ''' <summary>
    ''' The site of the task, and for a site-collection task every site below it as well.
    ''' </summary>
    Private Function CollectWebs(ByVal settings As Pelvera.XPlica.Exporting.Model.TaskSettings) As List(Of String)
        Dim webs As New List(Of String) From {settings.SiteUrl.TrimEnd("/"c)}
        If settings.TaskType = "SiteCollBulk" Then AddSubWebs(webs(0), webs)
        Return webs
    End Function

    Private Sub AddSubWebs(ByVal webUrl As String, ByVal webs As List(Of String))
        Using service As New WebManagement.Webs()
            Prepare(service, webUrl, SharePointSync.SharePointRequestClient.ManagementType.Web)
            For Each web As XmlElement In service.GetWebCollection().SelectNodes("//*[local-name()='Web']")
                webs.Add(web.GetAttribute("Url").TrimEnd("/"c))
                AddSubWebs(webs(webs.Count - 1), webs)
            Next
        End Using
    End Sub

    ''' <summary>
    ''' The visible document libraries of a site.
    ''' </summary>
    Private Function CollectLibraries(ByVal webUrl As String) As List(Of String)
        Dim libraries As New List(Of String)
        Using service As New ListManagement.Lists()
            Prepare(service, webUrl, SharePointSync.SharePointRequestClient.ManagementType.List)
            For Each list As XmlElement In service.GetListCollection().SelectNodes("//*[local-name()='List']")
                If list.GetAttribute("BaseType") = "1" AndAlso Not String.Equals(list.GetAttribute("Hidden"), "True", StringComparison.OrdinalIgnoreCase) Then
                    libraries.Add(list.GetAttribute("Title"))
                End If
            Next
        End Using
        Return libraries
    End Function

    ''' <summary>
    ''' Adds every document (not folder) of the list, or of the folder within it, page by page.
    ''' </summary>
    Private Sub CollectDocuments(ByVal webUrl As String, ByVal listName As String, ByVal folderUrl As String, ByVal documents As List(Of KeyValuePair(Of String, XmlElement)))
        Dim request As New XmlDocument()
        Dim queryOptions As XmlElement = request.CreateElement("QueryOptions")
        Dim position As String = Nothing
        Using service As New ListManagement.Lists()
            Prepare(service, webUrl, SharePointSync.SharePointRequestClient.ManagementType.List)
            Do
                queryOptions.InnerXml = "<ViewAttributes Scope=""Recursive"" />"
                If Not String.IsNullOrEmpty(folderUrl) Then queryOptions.InnerXml &= "<Folder>" & SecurityElement.Escape(folderUrl) & "</Folder>"
                If position IsNot Nothing Then queryOptions.InnerXml &= "<Paging ListItemCollectionPositionNext=""" & SecurityElement.Escape(position) & """ />"
                Dim result As XmlNode = service.GetListItems(listName, Nothing, Nothing, Nothing, Nothing, queryOptions, Nothing)
                For Each row As XmlElement In result.SelectNodes("//*[local-name()='row']")
                    If Not row.GetAttribute("ows_FSObjType").EndsWith("#1") Then documents.Add(New KeyValuePair(Of String, XmlElement)(webUrl, row))
                Next
                Dim data As XmlElement = CType(result.SelectSingleNode("//*[local-name()='data']"), XmlElement)
                position = If(data IsNot Nothing AndAlso data.HasAttribute("ListItemCollectionPositionNext"), data.GetAttribute("ListItemCollectionPositionNext"), Nothing)
            Loop While position IsNot Nothing
        End Using
    End Sub

    ''' <summary>
    ''' Downloads one document to its server-relative path under the run folder and writes its
    ''' list row beside it as metadata. A failure is logged and gives False.
    ''' </summary>
    Private Function WriteDocument(ByVal webUrl As String, ByVal row As XmlElement) As Boolean
        Dim fileRef As String = StripLookupId(row.GetAttribute("ows_FileRef"))
        Try
            Dim target As String = Path.Combine(OutputFolder, fileRef.TrimStart("/"c).Replace("/"c, Path.DirectorySeparatorChar))
            Directory.CreateDirectory(Path.GetDirectoryName(target))
            Dim request As HttpWebRequest = CType(WebRequest.Create(New Uri(New Uri(webUrl), "/" & fileRef.TrimStart("/"c))), HttpWebRequest)
            request.Credentials = m_client.Credentials
            m_client.ApplyFormsCookie(request)
            Using response As WebResponse = request.GetResponse(), content As Stream = response.GetResponseStream(), output As FileStream = File.Create(target)
                content.CopyTo(output)
            End Using
            File.WriteAllText(target & ".xml", row.OuterXml)
            Return True
        Catch ex As Exception
            Logging.LoggerFactory.Current().WriteToLog(LogSource, "WriteDocument", fileRef, ex.Message)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' A lookup value reads "id;#value"; this gives the value.
    ''' </summary>
    Private Shared Function StripLookupId(ByVal value As String) As String
        Dim position As Integer = value.IndexOf(";#")
        Return If(position < 0, value, value.Substring(position + 2))
    End Function

    Private Sub Prepare(ByVal service As System.Web.Services.Protocols.SoapHttpClientProtocol, ByVal webUrl As String, ByVal type As SharePointSync.SharePointRequestClient.ManagementType)
        service.Url = SharePointSync.SharePointRequestClient.BuildManagementUrl(webUrl, type)
        service.Credentials = m_client.Credentials
        m_client.ApplyFormsCookie(service)
    End Sub
#End Region

End Class
