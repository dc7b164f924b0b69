Imports System.IO
Imports App.SharePointFiles
Imports SharePointSync

''' <summary>
''' Job 3, the lookup cache of a field: on a SharePoint 2010 site whose lookup list holds more items than the list
''' view threshold, the stand-in refuses to filter that list on its shown column, so the field collects the lookup
''' list's items into a local cache and resolves values there.
''' </summary>
Public Class LookupCacheTests

    Private Const Site As String = "<Site Url=""/sites/demo"" Version=""14.0.4762.1000"" ListViewThreshold=""3""><Web ID=""{6B1D4C2A-1F0E-4C59-9A1B-3E8D7C6B5A40}"" Title=""Demo"" Url="""" Language=""1033"" Locale=""1033"">" &
        "<List ID=""{3C1E8F7A-2B6D-4E0C-9F15-7A2D4B8C6E01}"" Title=""Tasks"" Url=""Lists/Tasks"" ServerTemplate=""100"" BaseType=""0""><Fields>" &
        "<Field ID=""{fa564e0f-0c70-4ab9-b863-0177e6ddd247}"" Name=""Title"" DisplayName=""Title"" Type=""Text"" />" &
        "<Field ID=""{4cd4a9d8-23d0-4d7c-8d1d-61c8a7c4b0a3}"" Name=""Project"" DisplayName=""Project"" Type=""Lookup"" List=""{5E2F9A8B-3C7D-4F1E-8A26-8B3E5C9D7F02}"" ShowField=""Title"" /></Fields></List>" &
        "<List ID=""{5E2F9A8B-3C7D-4F1E-8A26-8B3E5C9D7F02}"" Title=""Projects"" Url=""Lists/Projects"" ServerTemplate=""100"" BaseType=""0""><Fields>" &
        "<Field ID=""{1d22ea11-1e32-424e-89ab-9fedbadb6ce1}"" Name=""ID"" DisplayName=""ID"" Type=""Counter"" />" &
        "<Field ID=""{fa564e0f-0c70-4ab9-b863-0177e6ddd247}"" Name=""Title"" DisplayName=""Title"" Type=""Text"" /></Fields>" &
        "<Item ID=""1"" Title=""Launch"" /><Item ID=""2"" Title=""Hiring"" /><Item ID=""3"" Title=""Move"" /><Item ID=""4"" Title=""Audit"" /></List></Web></Site>"

    <Fact>
    Public Sub ResolvesLookupValuesThroughTheCache()
        Dim folder As String = Path.Combine(Path.GetTempPath(), "lookup-cache-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(folder)
        File.WriteAllText(Path.Combine(folder, "site.xml"), Site)
        Using standIn As New StandInFixture(Path.Combine(folder, "site.xml"))
            Dim client As New SharePointRequestClient(standIn.SiteUrl, Nothing)
            Dim web As ServerConnection = client.RequestCollector.GetWeb(standIn.SiteUrl)
            web.Lists(New Guid("5E2F9A8B-3C7D-4F1E-8A26-8B3E5C9D7F02")).ListViewThreshold = 3
            Dim project As FieldDefinition = web.Lists(New Guid("3C1E8F7A-2B6D-4E0C-9F15-7A2D4B8C6E01")).Fields("Project")
            project.SetChangeCollector(folder)

            ' The cache alone answers: the first value is collected, the next ones are read back.
            Dim id As String = Nothing
            Assert.Equal(String.Empty, project.GetFieldValueOrError("Hiring", id))
            Assert.Equal("2", id)
            Dim converted As String = Nothing
            Dim target As String = Nothing
            project.BuildFieldValue("Audit", converted, target)
            Assert.Equal("4", converted)
            project.ReleaseCollectors()
        End Using
        Directory.Delete(folder, True)
    End Sub

End Class
