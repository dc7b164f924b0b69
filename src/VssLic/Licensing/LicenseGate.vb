Namespace Support

    ''' <summary>
    ''' The licence check a program passes before it works: Initialize reads the licence file and
    ''' IsLicensed tells whether it holds an activated licence that has not expired.
    ''' </summary>
    Public NotInheritable Class LicenseGate

        ''' <summary>The licence file's name in the settings folder, read there unless a program names another path.</summary>
        Public Const LicenseFileName As String = "License.lic"

        Private Shared _initialized As Boolean
        Private Shared _refusal As String

        ''' <summary>The licence support is part of this library, so a program may always go on to the check.</summary>
        Public Shared Function CanStart() As Boolean
            Return True
        End Function

        Public Shared Sub Initialize(ByVal licenseFilePath As String)
            _initialized = True
            _refusal = ProductInfo.Load(licenseFilePath)
        End Sub

        ''' <summary>Reads the licence file of the settings folder when no program named one.</summary>
        Friend Shared Sub EnsureInitialized()
            If Not _initialized Then Initialize(TaskDatabase.GetSettingsFolder() & LicenseFileName)
        End Sub

        ''' <summary>True only for an activated licence that has not expired; else logs why not.</summary>
        Public Shared Function IsLicensed() As Boolean
            EnsureInitialized()
            Dim reason As String = _refusal
            If reason Is Nothing AndAlso String.IsNullOrEmpty(ProductInfo.LicenseType) Then reason = "The licence names no type"
            If reason Is Nothing AndAlso ProductInfo.IsExpired Then reason = "The licence has expired"
            If reason Is Nothing Then Return True
            Dim logger As Logging.LogWriter = Logging.LoggerFactory.Current()
            If logger IsNot Nothing Then logger.WriteToLog("LicenseGate", "IsLicensed", reason)
            Return False
        End Function

    End Class

End Namespace
