' Pending: TaskRunner.vb (the export through SharePointSync) joins the build when 003 builds.
Partial Class TaskRunner
End Class
