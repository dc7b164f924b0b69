''' <summary>
''' The trial period of the licence read: the days since its start and the days it allows.
''' Without a licence both are 0.
''' </summary>
Public NotInheritable Class TrialInfo

    Public Shared Function GetElapsedDays() As Integer
        Dim started As Date
        If Not Date.TryParse(Support.ProductInfo.LicenseValue("TrialStart"), Globalization.CultureInfo.InvariantCulture, Globalization.DateTimeStyles.None, started) Then Return 0
        Return Math.Max(0, CInt((Date.Today - started.Date).TotalDays))
    End Function

    Public Shared Function GetAllowedDays() As Integer
        Dim days As Integer
        Integer.TryParse(Support.ProductInfo.LicenseValue("TrialDays"), days)
        Return days
    End Function

End Class
