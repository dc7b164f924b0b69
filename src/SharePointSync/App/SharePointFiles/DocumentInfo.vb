' Describes one version of a list item's file, built from an XML element and a table of custom
' properties, and lets callers read that version's metadata or fetch its content. The constructor
' resets every field, stores the owning item, copies the property table and then parses the
' element's attributes. The parse needs the owner already set because the date culture, time-zone
' bias and user lookup all go through it. Content requests go to the owning item or, for the
' HttpWeb layer, to the site's authenticator with the stored URL. Title, Label and Path are read
' lazily from the copied table and cached, and Dispose empties that table.
Option Strict On

Imports System.Collections
Imports System.IO
Imports System.Xml
Imports App.Embedded
Imports Pelvera.Office.SharePoint.Remoting

Namespace App.SharePointFiles
Public Class DocumentInfo
    Implements IDisposable

    ' Member variables
    Private m_name As String
    ''' <summary>
    ''' Parsed creation time shifted by the list's time-zone bias, or the current UTC time when it
    ''' could not be read; Modified returns it.
    ''' </summary>
    Private m_created As Date
    ''' <summary>
    ''' Account name from the element, replaced by the site's display name when that lookup
    ''' succeeds.
    ''' </summary>
    Private m_creator As String

    ''' <summary>
    ''' Owning list item; content reads and the culture, time-zone and user lookups in LoadData all
    ''' go through it.
    ''' </summary>
    Private m_ownerDoc As ListItemInfo
    ''' <summary>
    ''' Stays 0.0 from Init when the version attribute cannot be parsed.
    ''' </summary>
    Private m_version As Version
    ''' <summary>
    ''' Zero when the attribute is missing or not a valid integer.
    ''' </summary>
    Private m_size As Integer
    Private m_path As String

    ''' <summary>
    ''' Nothing when no table was given or the clone failed.
    ''' </summary>
    Private m_customProps As Hashtable

    ''' <summary>
    ''' Nothing means not looked up yet; an empty string means the lookup threw.
    ''' </summary>
    Private m_title As String = Nothing
    Private m_label As String = Nothing
    Private m_docPath As String = Nothing

    ''' <summary>
    ''' Init clears the owner too, so the owner must be assigned after Init and before LoadData,
    ''' which reads the list and site through it.
    ''' </summary>
    Friend Sub New(ByVal node As XmlElement, ByVal propertyTable As Hashtable, ByVal ownerItem As ListItemInfo)
        Init()

        ' set the owner document
        Me.m_ownerDoc = ownerItem

        SetProps(propertyTable)
        LoadData(node)
    End Sub


    Public ReadOnly Property Name() As String
        Get
            Return m_name
        End Get
    End Property


    Public ReadOnly Property Modified() As Date
        Get
            Return m_created
        End Get
    End Property


    Public ReadOnly Property Author() As String
        Get
            Return m_creator
        End Get
    End Property


    Public ReadOnly Property Owner() As ListItemInfo
        Get
            Return m_ownerDoc
        End Get
    End Property


    Public ReadOnly Property FileVersion() As Version
        Get
            Return m_version
        End Get
    End Property


    Public ReadOnly Property Size() As Integer
        Get
            Return m_size
        End Get
    End Property


    Public ReadOnly Property Url() As String
        Get
            Return m_path
        End Get
    End Property


    Public ReadOnly Property Properties() As Hashtable
        Get
            Return m_customProps
        End Get
    End Property


    Public Function OpenStream() As Stream
        Return (m_ownerDoc.OpenStream(m_version.ToString()))
    End Function

    ''' <summary>
    ''' HttpRpc makes the same call as OpenStream and HttpWeb passes the layer on to the owner. Any
    ''' other layer gets an empty MemoryStream at position 0, so callers read zero bytes rather than
    ''' receive Nothing.
    ''' </summary>
    Public Function OpenStreamForProtocol(ByVal AppCommProtoLayer As RequestManagement.ApplicationProtocolLayerType) As Stream
        Dim oStream As New MemoryStream()
        If AppCommProtoLayer = RequestManagement.ApplicationProtocolLayerType.HttpRpc Then
            Return (m_ownerDoc.OpenStream(m_version.ToString()))
        ElseIf AppCommProtoLayer = RequestManagement.ApplicationProtocolLayerType.HttpWeb Then
            Return (m_ownerDoc.OpenStream(m_version.ToString(), RequestManagement.ApplicationProtocolLayerType.HttpWeb))
        Else
            oStream.Position = 0
            Return oStream
        End If
    End Function

    ''' <summary>
    ''' HttpWeb downloads the stored URL through the site's authenticator, and every other layer
    ''' asks the owning item to write this version. The Boolean comes straight from whichever call
    ''' is made.
    ''' </summary>
    Public Function WriteTo(ByVal writer As BinaryWriter, ByVal AppCommProtoLayer As RequestManagement.ApplicationProtocolLayerType) As Boolean
        If AppCommProtoLayer = RequestManagement.ApplicationProtocolLayerType.HttpWeb Then
            Return (m_ownerDoc.Site.RequestManager.Authenticator.DownloadToWriter(m_path, writer))
        Else
            Return (m_ownerDoc.WriteTo(m_version.ToString(), writer))
        End If

    End Function

    ''' <summary>
    ''' On first read, looks up the key from StringTable.DecodedText383 in the copied table and
    ''' caches the value. When the table is absent or lacks the key, m_title stays Nothing, so the
    ''' lookup repeats on every read. When a stored value is Nothing, ToString throws; the error is
    ''' logged and an empty string is cached.
    ''' </summary>
    Public ReadOnly Property Title() As String
        Get
            If m_title Is Nothing Then
                Dim props As Hashtable = m_customProps
                Try

                    If props IsNot Nothing _
                    AndAlso props.ContainsKey(StringTable.DecodedText383()) = True Then
                        m_title = props(StringTable.DecodedText383()).ToString()
                    End If

                Catch ex As System.Exception
                    LogHost.LoggerProvider.GetLogger().WriteToLog(StringTable.DecodeText32440x26(), StringTable.DecodedText384(), ex.Message)
                    m_title = ""
                Finally
                    props = Nothing
                End Try

            End If


            Return m_title

        End Get
    End Property

    ''' <summary>
    ''' Same lazy lookup and caching as Title, keyed by StringTable.LabelKeyText.
    ''' </summary>
    Public ReadOnly Property Label() As String
        Get
            If m_label Is Nothing Then
                Dim props As Hashtable = m_customProps
                Try

                    If props IsNot Nothing _
                    AndAlso props.ContainsKey(StringTable.LabelKeyText()) = True Then
                        m_label = props(StringTable.LabelKeyText()).ToString()
                    End If

                Catch ex As System.Exception
                    LogHost.LoggerProvider.GetLogger().WriteToLog(StringTable.DecodeText32440x26(), StringTable.DecodedText382(), ex.Message)
                    m_label = ""
                Finally
                    props = Nothing
                End Try

            End If

            Return m_label

        End Get
    End Property

    ''' <summary>
    ''' Same lazy lookup as Title, keyed by StringTable.DecodedText381; this value comes from the
    ''' property table and is separate from Url, which comes from the XML element.
    ''' </summary>
    Public ReadOnly Property Path() As String
        Get
            If m_docPath Is Nothing Then
                Dim props As Hashtable = m_customProps
                Try

                    If props IsNot Nothing _
                    AndAlso props.ContainsKey(StringTable.DecodedText381()) = True Then
                        m_docPath = props(StringTable.DecodedText381()).ToString()
                    End If

                Catch ex As System.Exception
                    LogHost.LoggerProvider.GetLogger().WriteToLog(StringTable.DecodeText32440x26(), StringTable.DecodedText382(), ex.Message)
                    m_docPath = ""
                Finally
                    props = Nothing
                End Try

            End If

            Return m_docPath

        End Get
    End Property

    ''' <summary>
    ''' Gives every field a defined value first, so if LoadData fails part-way, the fields it has
    ''' not reached hold empty strings, zero size and version 0.0.
    ''' </summary>
    Private Sub Init()
        m_name = String.Empty
        m_created = Nothing
        m_creator = String.Empty
        m_ownerDoc = Nothing
        m_version = New Version(0, 0)
        m_size = 0
        m_path = String.Empty

        m_customProps = Nothing
    End Sub



    ''' <summary>
    ''' Reads name, creation time, creator, version, size and URL in that order. An exception that
    ''' the inner handlers do not catch is logged and ends the load, so later attributes keep their
    ''' Init values.
    ''' </summary>
    Private Sub LoadData(ByVal node As XmlElement)
        Try
            m_name = GetAttributeValue(StringTable.DecodedText375(), node)

            '' If CreationTime is not present then set the Modified to current DateTime
            Dim created As String = GetAttributeValue(StringTable.DecodedText376(), node)
            ' A missing or unparseable time, or a locale that cannot be found, falls back to the
            ' current UTC time; the rest of the version is still read.
            If created IsNot Nothing AndAlso created <> String.Empty Then
                Try
                    Dim culInfo As New System.Globalization.CultureInfo _
                        (Me.m_ownerDoc.List.LanguageId, False)
                    ' The list's language sets the parse culture. The bias is added in minutes, so
                    ' a bias of -300 turns 15:00 into 10:00.
                    If System.DateTime.TryParse(created, culInfo, Globalization.DateTimeStyles.None, m_created) = True Then
                        '' Convert the UTC Time as per the user timezone
                        m_created = m_created.AddMinutes(Me.Owner.List.TimeZoneBias)
                    Else
                        m_created = System.DateTime.UtcNow
                    End If
                Catch ex As Exception
                    m_created = System.DateTime.UtcNow
                    LogHost.LoggerProvider.GetLogger().WriteToLog(StringTable.DecodeText32440x26(), StringTable.LoadFailedText(), ex.Message)
                End Try
            Else
                m_created = System.DateTime.UtcNow
            End If


            m_creator = GetAttributeValue(StringTable.DecodedText377(), node)

            ' Names that do not contain the given text are replaced by the site's display name for
            ' that user; when the site cannot be asked, the name read stays.
            If Not m_creator.Contains(StringTable.DecodedText378()) = True Then
                Try
                    m_creator = m_ownerDoc.Site.ResolveUserName _
                        (m_creator, RequestManagement.UserNameQueryType.DisplayName)
                Catch ex As Exception
                    LogHost.LoggerProvider.GetLogger().WriteToLog(StringTable.DecodeText32440x26(), StringTable.LoadFailedText(), ex.Message)
                End Try
            End If


            Dim strVer As String = GetAttributeValue(StringTable.DecodedText370(), node)
            ' GetAttributeValue never returns Nothing, so StartsWith is safe to call here. When
            ' the text begins with the value from StringTable.DecodedText371, exactly one
            ' character is removed before parsing.
            If strVer.StartsWith(StringTable.DecodedText371()) = True Then
                m_version = VersionParser.Parse(strVer.Substring(1))
            Else
                m_version = VersionParser.Parse(strVer)
            End If
            m_size = GetAttributeValueAsInt32(StringTable.DecodedText379(), node)
            m_path = GetAttributeValue(StringTable.DecodedText380(), node)
        Catch ex As Exception
            LogHost.LoggerProvider.GetLogger().WriteToLog _
             (StringTable.DecodeText32440x26(), _
              StringTable.LoadFailedText(), _
              ex.Message, ex.StackTrace)
        End Try
    End Sub


    Private Sub SetProps(ByVal propertyTable As Hashtable)
        Try
            If propertyTable IsNot Nothing Then
                ' Clone is shallow, so keys added or removed later in the caller's table are not
                ' seen here, but both tables share the value objects.
                m_customProps = DirectCast(propertyTable.Clone(), Hashtable)
            Else
                m_customProps = Nothing
            End If
        Catch ex As Exception
            LogHost.LoggerProvider.GetLogger().WriteToLog _
            (StringTable.DecodeText32440x26(), _
             StringTable.DecodedText374(), _
             ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Returns String.Empty rather than Nothing when the attribute is absent, so callers can use
    ''' string methods on the result without checks.
    ''' </summary>
    Private Function GetAttributeValue(ByVal attrName As String, ByVal node As XmlElement) As String
        Dim value As String = String.Empty
        If node.HasAttribute(attrName) = True Then
            value = node.Attributes(attrName).Value
        End If
        Return value
    End Function


    ''' <summary>
    ''' A missing attribute gives an empty string, which Convert.ToInt32 rejects, so the result is
    ''' 0. Text such as "abc" or "99999999999" also gives 0.
    ''' </summary>
    Private Function GetAttributeValueAsInt32(ByVal attrName As String, ByVal node As XmlElement) As Int32
        Dim val As String = String.Empty
        Dim temp As Int32 = 0
        If node.HasAttribute(attrName) = True Then
            val = node.Attributes(attrName).Value
        End If

        Try
            temp = Convert.ToInt32(val)
        Catch ex As Exception
            temp = 0
        End Try
        Return temp
    End Function

#Region "IDisposable Members"

    ''' <summary>
    ''' Clears the table only when called through Dispose(). Title, Label and Path values cached
    ''' earlier survive, but a property not yet cached then finds no table and returns Nothing.
    ''' </summary>
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        If Not m_disposed Then
            If disposing Then
                If (m_customProps IsNot Nothing) Then
                    m_customProps.Clear()
                    m_customProps = Nothing
                End If

            End If
        End If

        m_disposed = True
    End Sub

    Private m_disposed As Boolean = False

    Public Sub Dispose() Implements IDisposable.Dispose
        Me.Dispose(True)
        ' tell the .NET garbage collector not to call Object.Finalize
        GC.SuppressFinalize(Me)
    End Sub

#End Region

End Class
End Namespace
