Imports System.Collections.Generic
Imports System.Reflection

Namespace Support

    ''' <summary>
    ''' The product's name and version, and the licence that <see cref="LicenseGate.Initialize"/> read
    ''' from the licence file. Every licence value is empty until a licence was read and activated,
    ''' which is the unregistered state.
    ''' </summary>
    Public NotInheritable Class ProductInfo

#Region "Fields"
        Private Shared _productName As String
        Private Shared _productLongName As String
        Private Shared _productVersion As String
        Private Shared ReadOnly _license As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
#End Region

#Region "Product"
        Public Shared ReadOnly Property ProductName As String
            Get
                If _productName Is Nothing Then SetVersion()
                Return _productName
            End Get
        End Property

        Public Shared ReadOnly Property ProductLongName As String
            Get
                If _productLongName Is Nothing Then SetVersion()
                Return _productLongName
            End Get
        End Property

        Public Shared ReadOnly Property ProductVersion As String
            Get
                If _productVersion Is Nothing Then SetVersion()
                Return _productVersion
            End Get
        End Property

        ''' <summary>The title shown in window captions.</summary>
        Public Shared ReadOnly Property ProductTitle As String
            Get
                Return ProductLongName
            End Get
        End Property

        ''' <summary>The version as it follows the product name in a banner, with its leading space.</summary>
        Public Shared Function GetVersion() As String
            Return " " & ProductVersion
        End Function

        Public Shared Function ErrorCaption() As String
            Return ProductName
        End Function

        ''' <summary>Takes name, long name and version from the program file's version information.</summary>
        Public Shared Sub SetVersion(ByVal versionInfo As FileVersionInfo)
            SetVersion()
            If Not String.IsNullOrEmpty(versionInfo.ProductName) Then _productName = versionInfo.ProductName
            If Not String.IsNullOrEmpty(versionInfo.FileDescription) Then _productLongName = versionInfo.FileDescription
            If Not String.IsNullOrEmpty(versionInfo.ProductVersion) Then _productVersion = versionInfo.ProductVersion
        End Sub

        ''' <summary>Takes name and version from the program's assembly.</summary>
        Public Shared Sub SetVersion()
            Dim program As Assembly = If(Assembly.GetEntryAssembly(), Assembly.GetExecutingAssembly())
            Dim name As AssemblyName = program.GetName()
            _productName = name.Name
            _productLongName = name.Name
            _productVersion = name.Version.ToString()
        End Sub
#End Region

#Region "Licence"
        Public Shared ReadOnly Property LicenseType As String
            Get
                Return LicenseValue("LicenseType")
            End Get
        End Property

        Public Shared ReadOnly Property LicensedProduct As String
            Get
                Return LicenseValue("Product")
            End Get
        End Property

        Public Shared ReadOnly Property SerialNumber As String
            Get
                Return LicenseValue("SerialNumber")
            End Get
        End Property

        Public Shared ReadOnly Property LicenseKey As String
            Get
                Return LicenseValue("LicenseKey")
            End Get
        End Property

        Public Shared ReadOnly Property LicenseCount As String
            Get
                Return LicenseValue("Count")
            End Get
        End Property

        Public Shared ReadOnly Property LicenseEdition As String
            Get
                Return LicenseValue("Edition")
            End Get
        End Property

        Public Shared ReadOnly Property EditionName As String
            Get
                Return LicenseEdition
            End Get
        End Property

        ''' <summary>True when the licence read names an expiry date that has passed.</summary>
        Public Shared ReadOnly Property IsExpired As Boolean
            Get
                Dim expires As Date
                Return Date.TryParse(LicenseValue("Expires"), Globalization.CultureInfo.InvariantCulture, Globalization.DateTimeStyles.None, expires) AndAlso expires < Date.Today
            End Get
        End Property

        ''' <summary>A value of the licence read, or Nothing.</summary>
        Friend Shared Function LicenseValue(ByVal name As String) As String
            LicenseGate.EnsureInitialized()
            Dim value As String = Nothing
            _license.TryGetValue(name, value)
            Return value
        End Function

        ''' <summary>
        ''' Reads the licence file: one "name=value" a line. Its values are kept only when
        ''' <see cref="LicenseRegistration"/> activates its serial number and key. Returns why
        ''' nothing was kept, or Nothing when the licence stands.
        ''' </summary>
        Friend Shared Function Load(ByVal licenseFilePath As String) As String
            _license.Clear()
            Gauges.Licensing.EvalType = Pelvera.Windows.Application.Usage.EvalTypeEnum.None
            If String.IsNullOrEmpty(licenseFilePath) OrElse Not File.Exists(licenseFilePath) Then
                Return "No licence file: " & licenseFilePath
            End If
            Dim values As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
            For Each line As String In File.ReadAllLines(licenseFilePath)
                Dim separator As Integer = line.IndexOf("="c)
                If separator > 0 Then values(line.Substring(0, separator).Trim()) = line.Substring(separator + 1).Trim()
            Next
            Dim serial As String = Nothing, key As String = Nothing
            values.TryGetValue("SerialNumber", serial)
            values.TryGetValue("LicenseKey", key)
            If Not LicenseRegistration.Activate(serial, key) Then
                Return "The licence in " & licenseFilePath & " is not activated"
            End If
            For Each pair As KeyValuePair(Of String, String) In values
                _license(pair.Key) = pair.Value
            Next
            Dim evalType As Integer
            If Integer.TryParse(LicenseValue("EvalType"), evalType) Then Gauges.Licensing.EvalType = CType(evalType, Pelvera.Windows.Application.Usage.EvalTypeEnum)
            Return Nothing
        End Function
#End Region

    End Class

End Namespace
