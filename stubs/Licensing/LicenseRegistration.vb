' Stand-in for the licence activation service, which cannot be reached here: every activation is
' refused, so no serial number or key ever makes a licence stand. Compiled into the support library VssLic.

''' <summary>Registers the product through the activation service (a stand-in that always refuses).</summary>
Public NotInheritable Class LicenseRegistration

    ''' <summary>
    ''' Runs the registration. The activation is refused, so the licence stays as it was and the
    ''' answer is False.
    ''' </summary>
    Public Shared Function Register(ByVal interactive As Boolean, ByVal activateOnline As Boolean) As Boolean
        Return Activate(Support.ProductInfo.SerialNumber, Support.ProductInfo.LicenseKey)
    End Function

    ''' <summary>Asks the activation service to accept a serial number and key: always refused.</summary>
    Public Shared Function Activate(ByVal serialNumber As String, ByVal licenseKey As String) As Boolean
        Logging.LogManager.GetInstance().WriteToLog("LicenseRegistration", "Activate", "The activation service refused the licence")
        Return False
    End Function

End Class
