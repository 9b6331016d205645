' Holds the configuration tool's shared state and helpers. InitVars builds the caption from
' branding, sets the feature flags from the partner id and command line, and then binds gSession,
' whose events are handled in this module. A disconnect is shown on gfrmMain's thread, "-STATE"
' monitor updates go to gfrmMain.State_Updated, and the CONNECT response goes to
' gfrmLoad.Connected, so these handlers assume both forms already exist. GetPicture maps item
' names to images, preferring branding over built-in resources, and QT passes text to the UI
' library's translator. CurrentDomain_AssemblyResolve lets dependencies that cannot otherwise be
' found load from the application folder.
Imports System.DirectoryServices
Imports UCClient
Imports UCClientUi

Module basUCConfig
#Region "Global variables"
    ''' <summary>
    ''' Default caption only; InitVars overwrites it.
    ''' </summary>
    Public gProductName As String = "Go Connect - Configuration"
    Public gServer As String = "127.0.0.1"
    Public gEnterpriseId As String = ""
    Public gDepartments As Entities
    Public gTenants As Entities
    Public WithEvents gSession As Session
    Public gLocConn As OleDb.OleDbConnection
    Public gCurrPath As String
    Public gfrmLoad As frmLoad
    Public gfrmMain As frmMain
    Public gfrmWeb As New frmWeb
    Public Branding As UCClient.Interfaces.IBranding = Nothing
    Public gxABs As dbPacket = Nothing
    Public gDefaultCountry As String = ""
    Public gDefaultLanguage As String = ""
    Public gBeta As Boolean = False
    Public gHasCalendar As Boolean = False
    Public gHasPresence As Boolean = True
    Public gHasMessaging As Boolean = True
    Public gShowTenants As Boolean = False
    Public gTenantId As String = ""
    Public gTapiConfig As Boolean = False
    Public gUseServiceRelease As Boolean = False
#End Region

    ''' <summary>
    ''' Matches the signature of frmLoad.Connected so that the CONNECT result can be posted to that
    ''' form with BeginInvoke.
    ''' </summary>
    Public Delegate Sub Delegate_Connected(ByVal Result As dbResult)

    Public Sub InitVars()
        On Error GoTo ErrHandler
        ' Falls back to "Go Connect" when branding has no SuiteDisplayName.
        Common.gAppDisplayName = libBranding.GetBrandingText("SuiteDisplayName", "Go Connect")
        ' The separator depends on the display name's last character. For example, "Go Connect"
        ' gives "Go Connect - Configuration", while a name such as "X+" gives "X+ Configuration",
        ' where the last word is the translated text.
        gProductName = Common.gAppDisplayName & IIf(Right(Common.gAppDisplayName, 1) = "+", " ", " - ") & QT("Configuration")
        ' A ConfigCaption branding entry, if present, replaces the whole caption built above.
        gProductName = libBranding.GetBrandingText("ConfigCaption", gProductName)

        ' Case-insensitive substring test on the whole command line, so "-BETA" or "-beta2" also
        ' switch beta on.
        gBeta = InStr(Command(), "-beta", CompareMethod.Text) > 0
        ' The partner id is upper-cased, so matching ignores case, and an empty id falls to Case
        ' Else.
        Select Case UCase(libBranding.GetBrandingText("PartnerId", ""))
            Case "PANASONIC", "SAMSUNG", "AASTRA", "PLUS", "SPLICECOM", "LG", "ZYCOO"
                gHasCalendar = True
            Case "XARIOS"
                gHasMessaging = False
                gHasPresence = False
            Case Else
                ' Other partners get the calendar only in beta, and presence and messaging keep
                ' their True defaults.
                gHasCalendar = gBeta
        End Select


        ' Command line argument to view tenants
        If InStr(Command(), "-TenantMaster", CompareMethod.Text) > 0 Then
            ' Because this runs after the partner Select, tenant-master mode turns the calendar
            ' off even for partners that enabled it.
            gTenantId = "*"
            gHasCalendar = False
        End If

        ' InitVars can run before the loading form exists, so the caption is set only when it
        ' does.
        If gfrmLoad IsNot Nothing Then
            gfrmLoad.Text = gProductName & ": " & QT("Loading")
        End If

        ' Assigning the WithEvents field attaches the Handles gSession handlers below, and no
        ' session events reach them before this line runs.
        gSession = UCClientUI.UCClientUi.Session
        ' The trailing backslash lets callers append file names directly.
        gCurrPath = My.Application.Info.DirectoryPath & "\"
        Exit Sub
ErrHandler:
        Common.DealError(Err.Description & "  @  basUCConfig.InitVars")
        Resume Next
    End Sub

#Region "Manage pictures"
    Public Const MaxNameLen As Integer = 255

    ''' <summary>
    ''' Returns Nothing for an empty name. Otherwise it returns the branding image of that exact
    ''' name, then a fixed mapping, then a resource of that name.
    ''' </summary>
    Public Function GetPicture(ByVal sName As String) As Bitmap
        On Error GoTo ErrHandler
        If Len(sName) = 0 Then Return Nothing

        ' Checking branding first lets a brand override any built-in image simply by using the
        ' same name.
        Dim bTmp As Bitmap = libBranding.GetBrandingImage(sName)
        If Not bTmp Is Nothing Then
            Return bTmp
        End If

        ' Names are compared upper-cased, so "user" and "User" both give User24. Some names
        ' redirect to a differently named branding image, for example "PBX" to "EquipmentEP24".
        Select Case UCase(sName)
            Case "ENTERPRISE" : Return My.Resources.Enterprise24
            Case "SITE" : Return libBranding.GetBrandingImage("Site16")
            Case "LICENSING" : Return My.Resources.License16
            Case "TAPIOPTIONS" : Return My.Resources.License16
            Case "SECURITY" : Return My.Resources.ClientSecurity24
            Case "TENANT" : Return My.Resources.Tenant32
            Case "USER" : Return My.Resources.User24
            Case "GROUP" : Return My.Resources.Group24
            Case "POLICY" : Return My.Resources.Policy24
            Case "EQUIPMENT" : Return My.Resources.Services24
            Case "PBX" : Return libBranding.GetBrandingImage("EquipmentEP24")
            Case "ADVANCED" : Return My.Resources.EquipmentEP24A
            Case "REC" : Return libBranding.GetBrandingImage("EquipmentER24")
            Case "DEVICESDE" : Return libBranding.GetBrandingImage("DeviceDE16")
            Case "DEVICESDP" : Return My.Resources.DeviceDP16
            Case "DEVICESDT" : Return My.Resources.DeviceDT16
            Case "DEVICESDG" : Return My.Resources.DeviceDG16
            Case "DEVICESDA" : Return My.Resources.DeviceDA16
            Case "DEVICESDS" : Return My.Resources.DeviceDS16
            Case "DEVICESDV" : Return My.Resources.DeviceDV16
            Case "DEVICESDF" : Return My.Resources.DeviceDF16
            Case "AB" : Return My.Resources.ServiceSA24
            Case "MESSAGING" : Return My.Resources.ServiceSM24
            Case "FEDERATION" : Return My.Resources.ServiceSF24
            Case "GEOLOCATION" : Return My.Resources.GeoLocation24
            Case "AVAILABILITY" : Return My.Resources.Availability24
            Case "ONLINE" : Return My.Resources.ServiceSO24
            Case "OCS" : Return My.Resources.ServiceSG24
            Case "PARTNER" : Return My.Resources.Services24
            Case "AD" : Return My.Resources.ServiceSD24
            Case "CALENDAR" : Return My.Resources.CalendarInt24
            Case "RULES" : Return libBranding.GetBrandingImage("Rule16")
            Case "MATCHING" : Return My.Resources.ServiceSC24
            Case "ARCHIVE" : Return My.Resources.ServiceSB24
            Case "DEPLOYMENT" : Return My.Resources.Deployment24
            Case "COMPUTERS" : Return My.Resources.Computer16
            Case "MOBILES" : Return My.Resources.Mobile16
            Case "PACKAGES" : Return My.Resources.Software16
            Case "USERPROFILES" : Return My.Resources.UserProfile16
            Case "ACTIVITY" : Return My.Resources.Activity24
            Case "CALLS" : Return libBranding.GetBrandingImage("Call16")
            Case "CALLHISTORY" : Return libBranding.GetBrandingImage("CallHistory16")
            Case "SESSIONS" : Return libBranding.GetBrandingImage("Session16")
            ' Unmapped names are looked up in the resources exactly as passed, without the
            ' upper-casing used above.
            Case Else : Return My.Resources.ResourceManager.GetObject(sName)
        End Select
        Exit Function
ErrHandler:
        Common.DealError(Err.Description & "  @  basUCConfig.GetPicture")
        Resume Next
    End Function
#End Region

    Private Sub gSession_AsyncEvent(ByVal sEventCategory As String, ByVal sEventName As String, ByVal xPacket As dbPacket) Handles gSession.AsyncEvent
        On Error GoTo ErrHandler
        Select Case sEventName
            Case "DISCONNECTED"
                ' Session events arrive off the UI thread, so the same call is re-queued on
                ' gfrmMain's thread, where InvokeRequired is False and the Else branch shows the
                ' message. BeginInvoke does not wait, so the session thread is not held by the
                ' message box. All events other than DISCONNECTED are ignored.
                If gfrmMain.InvokeRequired Then
                    gfrmMain.BeginInvoke(New gSession_AsyncEvent_Delegate(AddressOf gSession_AsyncEvent), New Object() {sEventCategory, sEventName, xPacket})
                Else
                    gfrmMain.Text = gProductName & ": " & QT("Disconnected")
                    MsgBox(QT("Connection to the server has been lost."), MsgBoxStyle.OkOnly, Common.gAppDisplayName)
                End If
        End Select
        Exit Sub
ErrHandler:
        Common.DealError(Err.Description & "  @  basUCConfig.gSession_AsyncEvent")
        Resume Next
    End Sub
    Private Delegate Sub gSession_AsyncEvent_Delegate(ByVal sEventCategory As String, ByVal sEventName As String, ByVal xPacket As dbPacket)

    Private Sub gSession_AsyncMonitor(ByVal sMonitorId As String, ByVal sEventName As String, ByVal xPacket As dbPacket) Handles gSession.AsyncMonitor
        On Error GoTo ErrHandler
        ' Only ids ending in "-STATE" are handled, and the part before the first hyphen is passed
        ' on. For example, "1234-STATE" gives "1234" and "a-b-STATE" gives "a".
        If Right(sMonitorId, 6) = "-STATE" Then
            gfrmMain.State_Updated(Left(sMonitorId, InStr(sMonitorId, "-") - 1), xPacket.SubPacket("Values", True))
        End If
        Exit Sub
ErrHandler:
        Common.DealError(Err.Description & "  @  basUCConfig.gSession_AsyncMonitor")
        Resume Next
    End Sub

    Private Sub gSession_AsyncResponse(ByVal sRequestId As String, ByVal Result As dbResult) Handles gSession.AsyncResponse
        On Error GoTo ErrHandler
        ' The reply to frmLoad's "CONNECT" request goes to frmLoad.Connected on the form's thread.
        If sRequestId = "CONNECT" Then
            ' BeginInvoke queues the call and returns at once, so the session thread does not wait
            ' on the form. Responses to other request ids are dropped here.
            gfrmLoad.BeginInvoke(New Delegate_Connected(AddressOf gfrmLoad.Connected), Result)
        End If
        Exit Sub
ErrHandler:
        Common.DealError(Err.Description & "  @  basUCConfig.gSession_AsyncResponse")
        Resume Next
    End Sub

    ''' <summary>
    ''' Loads the requested assembly from the executable's folder as "&lt;simple name&gt;.dll".
    ''' Returning Nothing when that file is absent lets resolution fail in the runtime's usual way.
    ''' </summary>
    Public Function CurrentDomain_AssemblyResolve(ByVal sender As Object, ByVal args As System.ResolveEventArgs) As System.Reflection.Assembly
        On Error Resume Next
        ' Appending "," guarantees that a comma is found. "UCClient, Version=..., Culture=neutral"
        ' and a plain "UCClient" both give "UCClient".
        Dim strName As String = Mid(args.Name, 1, InStr(args.Name & ",", ",", CompareMethod.Text) - 1)
        If Not Common.Exist(My.Application.Info.DirectoryPath & "\" & strName & ".dll") Then Return Nothing
        Return System.Reflection.Assembly.LoadFile(My.Application.Info.DirectoryPath & "\" & strName & ".dll")
    End Function

    ''' <summary>
    ''' One location entry whose fields are filled by the caller; ToString supplies its display text
    ''' and the Name setter stores a translated name.
    ''' </summary>
    Public Class Location
        Public Id As Integer
        Public Code As String
        Public LocalName As String
        Public Prefix As String
        Public DialingRule As String
        Public OverlayCode As String
        Private m_Name As String

#Region "Overriding functions"
        Public Overrides Function ToString() As String
            ' For example, Code "X1", Name "North" and LocalName "Nord" give "X1 - North (Nord)".
            ' An empty LocalName, or one equal to the name, gives "X1 - North".
            If Len(LocalName) > 0 AndAlso LocalName <> m_Name Then
                Return Code & " - " & m_Name & " (" & LocalName & ")"
            Else
                Return Code & " - " & m_Name
            End If
        End Function
#End Region
#Region "Manage hidden properties "
        Public Property Name
            Get
                Return m_Name
            End Get

            Set(value)
                ' The name is translated under a "Location:" key, so location names have their own
                ' translation entries.
                m_Name = QT("Location:" & value)
                ' If the result still starts with the 9-character "Location:" prefix, it is
                ' treated as untranslated and the raw value is stored instead.
                If Left(m_Name, 9) = "Location:" Then
                    m_Name = value
                End If
            End Set
        End Property
#End Region
    End Class

#Region "Manage translations"
    ''' <summary>
    ''' Passes the accelerator flag and the two substitution parameters straight through to the UI
    ''' library's Translate.
    ''' </summary>
    Public Function QT(ByVal sText As String, Optional ByVal bAccelerator As Boolean = False, Optional ByVal sP1 As String = "", Optional ByVal sP2 As String = "") As String
        Return UCClientUI.UCClientUi.Translate(sText, bAccelerator, sP1, sP2)
    End Function
#End Region


End Module
