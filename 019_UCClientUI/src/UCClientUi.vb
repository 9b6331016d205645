Option Strict Off
Option Explicit On

Imports System.Threading
Imports System.ComponentModel
Imports Microsoft.Win32

Imports System.IO
Imports System.IO.Compression
Imports System.Text
Imports System.Net
Imports System.Security.Principal
Imports System.Data.OleDb
Imports System.DirectoryServices
Imports UCClient

Partial Public Module UCClientUi

#Region "UC Client Ui"
    Public Touch As Boolean = False

    ''' <summary>
    ''' Turned on by Initialize when the command line contains "-debug" in any letter case. The test
    ''' is a substring match, so any switch that contains this text also turns it on.
    ''' </summary>
    Public DebugMode As Boolean = False
    ''' <summary>
    ''' Both flags are read again on every Initialize_Async pass, from User\Interface\Lync (default
    ''' "1") and User\Interface\LyncExperimental (default "0"). A settings change therefore takes
    ''' effect on the next pass.
    ''' </summary>
    Public UpdateLync As Boolean = False
    Public UpdateLync2 As Boolean = False

    ''' <summary>
    ''' Read from User\Availability on every Initialize_Async pass. The default state "WEBINAR" is
    ''' one of the values SetAvailability keeps unchanged.
    ''' </summary>
    Public gMeetingDetection As Boolean = False
    Public gMeetingState As String = "WEBINAR"

    ''' <summary>
    ''' Read on every pass and passed straight to OfficeIntegration.RegisterForPresence. Quit passes
    ''' False to undo the registration.
    ''' </summary>
    Public gOfficePresence As Boolean = False
    Public gPbxAvailability As Boolean = False

    ''' <summary>
    ''' Created on the first Initialize_Async pass and kept for all later passes.
    ''' </summary>
    Public gAccounts As AccountManagement = Nothing
    ''' <summary>
    ''' Declared WithEvents so that gSession_AsyncEvent receives server events. The login and
    ''' selection helpers return NOSESSION until it reports Connected.
    ''' </summary>
    Public WithEvents gSession As Session = New Session
    Public gTranslate As New Translation()
    ''' <summary>
    ''' Shared device from Device.GetInstance. SetAvailability writes the normalised availability to
    ''' it, and its PeerEvent is wired to devCommon_PeerEvent.
    ''' </summary>
    Public WithEvents devCommon As Device = Device.GetInstance
    ''' <summary>
    ''' Replaced by the ADDRESSBOOK entities each time Initialize_Async connects successfully.
    ''' </summary>
    Public gAddressBooks As New dbPacket
    Public RingTimer As RingTimerClass = New RingTimerClass

    ''' <summary>
    ''' Server address of the current connection. Initialize_Async compares it with Machine\Server
    ''' to decide whether to unload the device and disconnect before connecting again.
    ''' </summary>
    Public UCServer As String = ""
    ''' <summary>
    ''' Login mode used on connect: Machine\UserMode (default "NT"), unless branding supplies its
    ''' own UserMode. The PBX, SIMPLE and NONE modes each build different credentials in
    ''' Initialize_Async.
    ''' </summary>
    Public gUserMode As String = ""
    Public gProfile As String = ""
    ''' <summary>
    ''' Root of the device configuration paths, read from Machine\DeviceMode. For "USER" the main
    ''' device sits at \USER\Devices\MainDevice.
    ''' </summary>
    Public gDeviceMode As String = "USER"
    ''' <summary>
    ''' Taken from gSession.CommonDevice in Initialize, then initialised and loaded by
    ''' Initialize_Async from the devices under the current device mode.
    ''' </summary>
    Public WithEvents gDevice As Interfaces.IDevice = Nothing

    ''' <summary>
    ''' Set by InitializeUI on the UI thread; ghfrmDial holds the window handle as an Integer. Quit
    ''' closes the form and sets gfrmDial back to Nothing.
    ''' </summary>
    Public gfrmDial As frmDial
    Public ghfrmDial As Integer

    Public gTrayMenu As TrayMenu = Nothing
    Public gHomePage As ctlHomePagePhoto = Nothing


    ''' <summary>
    ''' Connection to ContactCache.mdb in the roaming application data folder, opened by Initialize.
    ''' The cache lookup and update lock on this object so that threads don't use it at the same
    ''' time.
    ''' </summary>
    Public gContactCache As OleDbConnection
    ''' <summary>
    ''' Overwritten after each device load from Machine\NoTransparency, falling back to
    ''' User\NoTransparency and then to "1".
    ''' </summary>
    Public gNoTransparency As Boolean = True
    Public gxAddins As dbPacket = Nothing

    ''' <summary>
    ''' Handed to the device as its InvokeForm property during Initialize_Async.
    ''' </summary>
    Public gInvokeForm As Form = Nothing

    Public gfrmVideo As New frmVideo
    ''' <summary>
    ''' Read by InitRegistry from the PreviewWidth value under HKEY_LOCAL_MACHINE\Software\UC. It
    ''' stays 0 when the value is missing.
    ''' </summary>
    Public gPreviewWidth As Integer = 0

    Friend m_ActiveThreads As String = ","
    ''' <summary>
    ''' Filled by GetADUser from the Windows account. When the directory lookup finds the account,
    ''' it also gets contact details, a Trusted flag and a Settings subpacket. It is passed to the
    ''' device as ADUser.
    ''' </summary>
    Public gADUser As New dbPacket("User")
    ''' <summary>
    ''' Caption for the consult action: the translated "Consult", or the translated "Announce" for
    ''' one partner branding. Both initialisers set it after the translator is built.
    ''' </summary>
    Public trConsult As String = "Consult"

    ''' <summary>
    ''' Replaced by the device's Capabilities property after each load. CalcCallActions reads its
    ''' Answer value with a default of "1", so a missing entry still allows answering.
    ''' </summary>
    Private m_Capabilities As dbPacket = New dbPacket
    ''' <summary>
    ''' Cleared at the start of every Initialize_Async pass. It is set only when a pass ends with a
    ''' loaded device and either first-party mode or a connected session.
    ''' </summary>
    Private m_Ready As Boolean = False
    ''' <summary>
    ''' Product name from the initialisers. While it is empty, a DISCONNECTED event schedules no
    ''' reconnect.
    ''' </summary>
    Private m_ProductName As String = ""
    ''' <summary>
    ''' Licence resource, upper-cased. When none is given it is the first entry of the branding
    ''' ClientLicenses list. Reinitialize compares it with the configured mode to decide whether to
    ''' reset fully.
    ''' </summary>
    Private m_Resource As String

    ''' <summary>
    ''' Read from the FirstParty setting on each pass, or forced by the "-demo1" switch. In
    ''' first-party mode no server connection is attempted.
    ''' </summary>
    Private m_FirstParty As Boolean = False
    ''' <summary>
    ''' Set when the server rejects the login with NOPERMISSION or INVALIDUSER; from then on,
    ''' DISCONNECTED events schedule no new attempts. Configure clears it again after its dialog
    ''' closes.
    ''' </summary>
    Private m_NoRetry As Boolean = False

    ''' <summary>
    ''' Milliseconds. Used as the balloon tip display time and as the step of the Initialize_Async
    ''' retry delay, which grows 5000, 10000, 15000 and then stays at 15000.
    ''' </summary>
    Public Const BalloonTimeOut As Integer = 5000

    ''' <summary>
    ''' Two players keep separate sound locations for the ringing tone and for other sounds.
    ''' PlaySound picks sndRinging only for SoundType.Ringing.
    ''' </summary>
    Private sndRinging As New System.Media.SoundPlayer
    Private sndOther As New System.Media.SoundPlayer
    ''' <summary>
    ''' Reused by PlayRecording until it is closed. A form that is no longer Created is replaced.
    ''' </summary>
    Private gfrmPlayer As frmPlayer
    ''' <summary>
    ''' Guards the CalendarTimer loop. It is set before the first queueing so that only one loop
    ''' starts, and the loop stops re-queueing once it is False.
    ''' </summary>
    Private bUseCalendarTimer As Boolean = False
    ''' <summary>
    ''' Cache for PeerPicture, keyed by the combined state string. Every caller with the same key
    ''' receives the same Bitmap object, so callers must not dispose it or draw on it.
    ''' </summary>
    Private PeerPics As New Dictionary(Of String, Bitmap)
    ''' <summary>
    ''' Last value produced by the %RANDOM% token, so that %LASTRANDOM% can repeat it.
    ''' </summary>
    Private iLastRandom As Integer = 0

    Public Delegate Sub Delegate_ListUpdated(ByVal sEntityId As String, ByVal Packet As dbPacket, ByVal sChanges As String)
    Public Delegate Sub Delegate_ItemUpdated(ByVal sEntityId As String, ByVal Packet As dbPacket, ByVal sChanges As String)
    Public Delegate Sub Delegate_Added(ByVal sEntityId As String, ByVal _Entity As UCClient.Entity)
    Public Delegate Sub Delegate_Removed(ByVal sEntityId As String)
    ''' <summary>
    ''' Delegate_Quit lets Quit marshal itself onto the dial form's thread.
    ''' </summary>
    Public Delegate Sub Delegate_NoArgs()
    Public Delegate Sub Delegate_Quit()

    ''' <summary>
    ''' PlaySound sends Ringing to the ringing player, and every other value, Message included, to
    ''' the second player.
    ''' </summary>
    Public Enum SoundType
        Ringing = 1
        Message = 2
    End Enum
#End Region

    ''' <summary>
    ''' Moves add-in names to the "Addins." form. A Filename such as AddinTapi.dll becomes
    ''' Addins.Tapi.dll. A ShortName such as AddinTapi.Device has its whole prefix up to the first
    ''' dot replaced, giving Addins.Device. The ShortName ADDINCRM.ACT forces the Filename
    ''' Addins.Act.Dll. Both passes test the values read before the loop.
    ''' </summary>
    Public Sub FixAddinName(ByVal xDevice As dbPacket)
        On Error GoTo HandleError

        Dim sFilename As String = xDevice("Filename")
        Dim sShortName As String = xDevice("ShortName")
        Dim i As Integer

        ' The first dot must sit after position 7, so there must be at least two characters
        ' between "Addin" and the dot. A name already converted, such as Addins.Tapi.dll, has its
        ' dot at position 7 and is left alone, so calling this again changes nothing.
        For i = 1 To 2
            If i = 1 Then
                If UCase(sShortName) = "ADDINCRM.ACT" Then

                    xDevice("Filename") = "Addins.Act.Dll"
                ElseIf InStr(sFilename, ".") > 7 AndAlso UCase(Left(sFilename, 5)) = "ADDIN" Then

                    xDevice("Filename") = "Addins." & Mid(sFilename, 6)
                End If
            Else
                If InStr(sShortName, ".") > 7 AndAlso UCase(Left(sShortName, 5)) = "ADDIN" Then

                    xDevice("ShortName") = Replace(sShortName, Left(sShortName, InStr(sShortName, ".")), "Addins.")
                End If
            End If
        Next

        Exit Sub
' On any error, DealError records the message tagged with the routine's location, and Resume Next
' continues with the following statement. The same pattern runs through the module: failures are
' logged and execution carries on instead of raising to the caller.
HandleError:
        DealError(Err.Description & " @ frmConfig.FixAddinName")
        Resume Next
    End Sub


    ''' <summary>
    ''' Must run on the dial form's thread; a call from another thread re-enters itself through
    ''' Invoke and waits for it. The UI-thread pass stops office presence, releases the three
    ''' hotkeys registered against the form handle, then closes the form. With no dial form, nothing
    ''' happens.
    ''' </summary>
    Public Sub Quit()
        On Error GoTo HandleError

        If Not gfrmDial Is Nothing Then
            If gfrmDial.InvokeRequired Then
                gfrmDial.Invoke(New Delegate_Quit(AddressOf Quit))
            Else
                OfficeIntegration.RegisterForPresence(False)

                UnregisterHotKey(gfrmDial.Handle, frmDial.hkDial)
                UnregisterHotKey(gfrmDial.Handle, frmDial.hkAnswer)
                UnregisterHotKey(gfrmDial.Handle, frmDial.hkHangup)

                gfrmDial.Close()
                gfrmDial = Nothing
            End If
        End If

        Exit Sub
HandleError:
        DealError(Err.Description & " @ UCClientUi.Quit")
        Resume Next
    End Sub


    ''' <summary>
    ''' Queues the dial on the thread pool and returns at once. Only a failure to queue is caught
    ''' here.
    ''' </summary>
    Public Sub LyncDial(ByVal sContact As String)
        On Error GoTo HandleError

        ThreadPool.QueueUserWorkItem(AddressOf modLync.LyncDial_Async, sContact)

        Exit Sub
HandleError:
        DealError(Err.Description & "  @  basInterface.LyncDial")
        Resume Next
    End Sub


    ' alias for folks who prefer it for short text in code :)
    Friend Function QT(ByVal sText As String, Optional ByVal bAccelerator As Boolean = False, Optional ByVal sP1 As String = "", Optional ByVal sP2 As String = "") As String
        Return Translate(sText, bAccelerator, sP1, sP2)
    End Function

    ''' <summary>
    ''' sP1 and sP2 supply values for placeholders in the text, as in QT("Could not change &lt;1&gt;
    ''' setting.", False, "TAPI").
    ''' </summary>
    Public Function Translate(ByVal sText As String, Optional ByVal bAccelerator As Boolean = False, Optional ByVal sP1 As String = "", Optional ByVal sP2 As String = "") As String
        On Error GoTo HandleError

        Return gTranslate.Translate(sText, bAccelerator, sP1, sP2)

        Exit Function
HandleError:
        DealError(Err.Description & "  @  UCClientUi.Translate")
        Resume Next
    End Function

    Public Sub Translate(ByVal comp As Component)
        On Error GoTo HandleError

        gTranslate.TranslateComponent(comp)

        Exit Sub
HandleError:
        DealError(Err.Description & "  @  UCClientUi.Translate2")
        Resume Next
    End Sub

    ''' <summary>
    ''' Maps an entity type and a state to an icon. A "devUC." prefix is dropped first, so
    ''' "devUC.Call" with "RINGING" gives the ringing image. Type and state are compared without
    ''' regard to case, and nearly every branch returns a clone, so the caller owns the image it
    ''' receives.
    ''' </summary>
    Public Function EntityPicture(ByVal sEntity As String, ByVal sState As String, Optional ByVal iSize As Integer = 0) As Image
        On Error GoTo HandleError

        If UCase(Left(sEntity, 6)) = "DEVUC." Then
            sEntity = Mid(sEntity, 7)
        End If


        Select Case UCase(sEntity)
            Case "CALL", "CONNECTION"
                Select Case UCase(sState)
                    Case "BUSY" ' same as connected
                        Return resConnected32.Clone
                    Case "DISCONNECTED" ' same as connected
                        Return resConnected32.Clone
                    Case "UNKNOWN" ' same as connected
                        Return resConnected32.Clone
                    Case "COMPLETED"
                        Return resCompleted32.Clone
                    Case "CONFERENCED"
                        Return resConferenced32.Clone
                    Case "CONNECTED"
                        Return resConnected32.Clone
                    Case "DIALING"
                        Return resDialing32.Clone
                    Case "DIALTONE"
                        Return resDialtone32.Clone
                    Case "HELD"
                        Return resHeld32.Clone
                    Case "HELDXFER"
                        Return resHeld32.Clone
                    Case "NETWORK"
                        Return resNetwork32.Clone
                    Case "PARKED"
                        Return resHeld32.Clone
                    Case "RINGBACK"
                        Return resRingback32.Clone
                    Case "RINGING"
                        Return resRinging32.Clone
                    Case Else
                        Return resBlank.Clone
                End Select
            Case "MESSAGE", "MESSAGESTATE"
                If IsTrue(sState) Then
                    Return resMailOn.Clone
                Else
                    Return resMailOff.Clone
                End If
            Case "DIRECTION", "DIRECTIONSTATE"
                ' Only the first letter counts: "Inbound" and "I" both give the inbound arrow, and
                ' "N" gives the internal one.
                Select Case UCase(Left(sState, 1))
                    Case "I"
                        Return resDirectionIn.Clone
                    Case "O"
                        Return resDirectionOut.Clone
                    Case "N"
                        Return resDirectionInt.Clone
                    Case Else
                        Return resBlank.Clone
                End Select
            Case "FORWARD", "FORWARDSTATE"
                ' Any value other than "OFF" or empty, such as a forwarding number, shows the
                ' forward-all icon.
                If UCase(sState) = "OFF" Or (Len(sState) = 0) Then
                    Return resForwardNone16.Clone
                Else
                    Return resForwardAll16.Clone
                End If
            Case "AGENT", "AGENTSTATE"
                Select Case UCase(sState)
                    Case "AVAILABLE"
                        Return resAvailable32.Clone
                    Case "BREAK"
                        Return resBreak32.Clone
                    Case "BUSY"
                        Return resBusyCall32.Clone
                    Case "LOGGEDOUT"
                        Return resLoggedOut32.Clone
                    Case "UNKNOWN" ' same as logged out
                        Return resLoggedOut32.Clone
                    Case "WRAPUP"
                        Return resWrapup32.Clone
                    Case Else
                        Return resLoggedOut32.Clone
                End Select
            Case "DND", "DNDSTATE"
                If IsTrue(sState) Then
                    Return resDnd16.Clone
                Else
                    Return resBlank.Clone
                End If
            Case "CONTACT"
                Select Case UCase(sState)
                    Case "CA"
                        Return resDeviceDA16.Clone
                    Case "CU"
                        Return resUser16.Clone
                    Case "CI"
                        Return resDeviceDE16.Clone
                    Case "CE"
                        Return resContact16.Clone
                    Case "NOMONITOR"
                        Return resCircleBullet
                    Case Else
                        Return resContactNew16.Clone
                End Select
            Case "USER", "USERSTATE", "PASSPORTMEMBER"
                Select Case UCase(sState)
                    Case "OFFLINE"
                        Return resUserGrey.Clone
                    Case "ONLINE", "ONHOOK"
                        Return resUserGreen.Clone
                    Case "OFFHOOK"
                        Return resUserRed.Clone
                    Case "RINGING"
                        Return resUserRed.Clone
                    Case "HELD"
                        Return resUserYellow.Clone
                    Case "MISSING"
                        Return resUserTrans.Clone
                    Case Else
                        Return resUserGrey.Clone
                End Select
            Case "COMPUTER", "EQUIPMENT", "PACKAGE"
                Return resBlank.Clone

            Case "POLICY", "USERPROFILE"
                Return resBlank.Clone

            Case "PROFILE", "PROFILESTATE"
                Select Case UCase(sState)
                    Case "AVAILABLE"
                        Return resBlank.Clone
                    Case "BUSY"
                        Return resBusy16.Clone
                    Case "AWAY"
                        Return resAway16.Clone
                    Case "BREAK"
                        Return resBreak16.Clone
                    Case "HOLIDAY"
                        Return resHoliday16.Clone
                    Case "IDLE"
                        Return resIdle16.Clone
                    Case "NOTWORKTIME"
                        Return resNotWorktime16.Clone
                    Case "TRAVELING"
                        Return resTraveling16.Clone
                    Case "UNAVAILABLE"
                        Return resUnavailable16.Clone
                    Case Else
                        Return resBlank.Clone
                End Select
            ' Unrecognised types get a presence circle; iSize 32 picks the larger set. An empty
            ' state gives a transparent or blank image, and an unknown non-empty state gives grey.
            Case Else
                If iSize = 32 Then
                    Select Case UCase(sState)
                        Case "OFFHOOK"
                            Return resCircleRed32.Clone
                        Case "ONHOOK"
                            Return resCircleGreen32.Clone
                        Case "RINGING"
                            Return resCircleRed32.Clone
                        Case "HELD"
                            Return resCircleYellow32.Clone
                        Case "MISSING"
                            Return resCircleTrans32.Clone
                        Case Else
                            If Len(sState) = 0 Then
                                Return resCircleTrans32.Clone
                            Else
                                Return resCircleGrey32.Clone
                            End If
                    End Select
                Else
                    Select Case UCase(sState)
                        Case "OFFHOOK"
                            Return resCircleRed.Clone
                        Case "ONHOOK"
                            Return resCircleGreen.Clone
                        Case "RINGING"
                            Return resCircleRed.Clone
                        Case "HELD"
                            Return resCircleYellow.Clone
                        Case "MISSING"
                            Return resCircleTrans.Clone
                        Case "NOMONITOR"
                            Return resCircleBullet.Clone
                        Case "NOCALLS"
                            Return resCircleBullet.Clone
                        Case Else
                            If Len(sState) = 0 Then
                                Return resBlank.Clone
                            Else
                                Return resCircleGrey.Clone
                            End If
                    End Select
                End If
        End Select

        Return Nothing

        Exit Function
HandleError:
        DealError(Err.Description & "  @  UCClientUi.EntityPicture")
        Resume Next
    End Function

    ''' <summary>
    ''' Looks up an object by name in the project resources. ResourceManager.GetObject returns
    ''' Nothing for an unknown name.
    ''' </summary>
    Public Function GetResource(ByVal sName As String) As Object
        On Error GoTo HandleError

        Return My.Resources.ResourceManager.GetObject(sName)

        Exit Function
HandleError:
        DealError(Err.Description & "  @  UCClientUI.GetResource")
        Resume Next
    End Function

    ''' <summary>
    ''' DisplayName wins when present. Otherwise ContactName (falling back to Contact) and
    ''' CompanyName (falling back to Company) are joined: "Front desk" and "Head office" give "Front
    ''' desk, Head office". If only one is set it is returned as it is, and if neither is set the
    ''' result is "".
    ''' </summary>
    Public Function GetDisplayName(ByVal Contact As dbPacket) As String
        Dim sName As String
        Dim sContactName As String
        Dim sCompanyName As String

        On Error GoTo HandleError

        If Contact.HasValue("DisplayName") Then
            Return Contact("DisplayName")
        End If

        sContactName = Contact.Value("ContactName", Contact.Value("Contact"))
        sCompanyName = Contact.Value("CompanyName", Contact.Value("Company"))

        If Len(sContactName) > 0 And Len(sCompanyName) > 0 Then
            sName = sContactName & ", " & sCompanyName

            Return sName
        ElseIf Len(sContactName) > 0 Then
            sName = sContactName

            Return sName
        Else
            sName = sCompanyName

            Return sName
        End If


        Exit Function
HandleError:
        DealError(Err.Description & "  @  UCClientUI.GetDisplayName")
        Resume Next
    End Function
    ''' <summary>A host's own page files (the web console's folder); without them HtmlFile reads the resources.</summary>
    Public HtmlFileHost As Func(Of String, String)
    ''' <summary>
    ''' When this is unset, HtmlExist reports every page as present and GetHtmlFile reads the
    ''' embedded resources.
    ''' </summary>
    Public HtmlExistHost As Func(Of String, Boolean)

    ''' <summary>
    ''' Without a host this returns True for any name, including names GetHtmlFile can't find; the
    ''' caller then receives "".
    ''' </summary>
    Friend Function HtmlExist(sFilename As String) As Boolean
        On Error GoTo HandleError
        If HtmlExistHost IsNot Nothing Then Return HtmlExistHost(sFilename)

        Return True

        Exit Function
HandleError:
        DealError(Err.Description & "  @  HtmlExist")
        Resume Next
    End Function

    ''' <summary>
    ''' Without a host, the resource is looked up under the upper-cased file name, so "index.html"
    ''' is read from the INDEX.HTML resource. A missing resource gives "".
    ''' </summary>
    Friend Function GetHtmlFile(sFilename As String) As String
        On Error GoTo HandleError


        Dim ores As Object
        If HtmlFileHost IsNot Nothing Then Return HtmlFileHost(sFilename)

        ores = My.Resources.ResourceManager.GetObject(UCase(sFilename))
        If ores Is Nothing Then Return ""

        Return ores.ToString


        Exit Function
HandleError:
        DealError(Err.Description & "  @  GetHtmlFile")
        Resume Next
    End Function


    ''' <summary>
    ''' Returns text of the form Contact(&lt;id&gt;,ClassType=&lt;type&gt;,ForeignId=&lt;id&gt;),
    ''' which GetParam can read back key by key. The leading id has no key.
    ''' </summary>
    Private Function ContactAction(ByVal xContact As dbPacket) As String
        ' ------------------------------------------------------------
        ' Work out the action to perform on the specified connection
        ' ------------------------------------------------------------
        On Error GoTo HandleError

        Return "Contact(" & xContact("id") & ",ClassType=" & xContact("ClassType") & ",ForeignId=" & xContact("ForeignId") & ")"


        Exit Function
HandleError:
        DealError(Err.Description & "  @  Common.ContactAction")
        Resume Next
    End Function

    ''' <summary>
    ''' Edges are inclusive, so rectangles that only touch count as overlapping. For example, r1 at
    ''' (0,0) with size 10x10 has Right 10, and an r2 whose Left is 10 matches.
    ''' </summary>
    Friend Function CheckOverlap(r1 As Rectangle, r2 As Rectangle) As Boolean
        On Error GoTo HandleError

        If r1.Right >= r2.Left And r1.Left <= r2.Right And r1.Bottom >= r2.Top And r1.Top <= r2.Bottom Then Return True


        Return False

        Exit Function
HandleError:
        DealError(Err.Description & "  @  Common.CheckOverlap")
        Resume Next
    End Function

    ''' <summary>
    ''' Compares the screen bounds of two forms through the Rectangle overload.
    ''' </summary>
    Friend Function CheckOverlap(f1 As Form, f2 As Form) As Boolean
        On Error GoTo HandleError

        Return CheckOverlap(New Rectangle(f1.Left, f1.Top, f1.Width, f1.Height),
                            New Rectangle(f2.Left, f2.Top, f2.Width, f2.Height))

        Exit Function
HandleError:
        DealError(Err.Description & "  @  Common.CheckOverlap")
        Resume Next
    End Function

    Private Sub devCommon_PeerEvent(ByVal Packet As dbPacket) Handles devCommon.PeerEvent
        On Error GoTo HandleError

        Exit Sub
HandleError:
        DealError(Err.Description & "  @  UCClientUi.devCommon_PeerEvent")
        Resume Next
    End Sub

    ''' <summary>
    ''' Returns a comma-separated list of action captions for the state. A RINGING call offers
    ''' Answer only when the device's Answer capability isn't false, so a device reporting "0"
    ''' leaves just "Deflect". Unknown states fall back to "Hangup".
    ''' </summary>
    Private Function CalcCallActions(ByVal sState As String) As String
        '---------------------------------------------------------------
        ' Compute the available actions based on the call state
        '---------------------------------------------------------------
        On Error GoTo HandleError

        Select Case UCase(sState)
            Case "DIALBACK"
                Return "Answer,Hangup"
            Case "COMPLETED"
                Return "Edit call"
            Case "CONFERENCED", "CONNECTED"
                Return "Hold,Hangup,Consult,Transfer,Conference,Send digits"
            Case "DIALTONE"
                Return "Make call,Hangup"
            Case "DISCONNECTED"
                Return "Hangup"
            Case "HELD"
                Return "Unhold,Make call"
            Case "RINGING"
                If IsFalse(CStr(m_Capabilities.Value("Answer", "1"))) Then
                    Return "Deflect"
                Else
                    Return "Answer,Deflect"
                End If
            Case "HELDXFER"
                Return "Cancel,Hangup"
            Case Else
                Return "Hangup"
        End Select

        Exit Function
HandleError:
        DealError(Err.Description & "  @  UCClientUi.CalcCallActions")
        Resume Next
    End Function


    ''' <summary>
    ''' An empty file name fails at once with a translated message. Load reads the file
    ''' synchronously and Play starts playback without waiting. If Load fails, the handler writes
    ''' the error into sError and the result is False. The result tests sError as a whole, so the
    ''' caller must pass it in empty.
    ''' </summary>
    Public Function PlaySound(ByVal sType As SoundType, ByVal sFilename As String, ByRef sError As String) As Boolean
        '-------------------------------------------------------------------------
        ' sType = Ringing/Text
        ' Return true if the sound is playing
        '-------------------------------------------------------------------------
        On Error GoTo HandleError

        If Len(sFilename) = 0 Then
            sError = QT("No file was selected.")

            Return False
        End If

        Select Case sType
            Case SoundType.Ringing
                sndRinging.SoundLocation = sFilename
                sndRinging.Load()
                sndRinging.Play()
            Case Else
                sndOther.SoundLocation = sFilename
                sndOther.Load()
                sndOther.Play()
        End Select

        Return Len(sError) = 0

        Exit Function
HandleError:
        sError = Err.Description

        DealError(sError & "  @  basInterface.PlaySound")

        Resume Next
    End Function

    ''' <summary>
    ''' Resolves by simple name only: "Addins.Tapi, Version=..., Culture=neutral" becomes
    ''' Addins.Tapi, which is looked for as Addins.Tapi.dll in the application folder. Returning
    ''' Nothing lets the runtime's normal failure happen. Because of On Error Resume Next, no
    ''' exception raised here reaches the runtime.
    ''' </summary>
    Public Function CurrentDomain_AssemblyResolve(sender As Object, args As ResolveEventArgs) As System.Reflection.Assembly
        On Error Resume Next

        Dim sName As String = Mid(args.Name, 1, InStr(args.Name & ",", ",", CompareMethod.Text) - 1)

        If Not Exist(My.Application.Info.DirectoryPath & "\" & sName & ".dll") Then Return Nothing

        Return System.Reflection.Assembly.LoadFile(My.Application.Info.DirectoryPath & "\" & sName & ".dll")
    End Function

    Public ReadOnly Property Session() As Session
        Get
            Return gSession
        End Get
    End Property

    Public ReadOnly Property Resources() As System.Resources.ResourceManager
        Get
            Return My.Resources.ResourceManager
        End Get
    End Property

    ''' <summary>
    ''' Thin wrapper; the result comes straight from gSession.Connect.
    ''' </summary>
    Public Function Connect(ByVal sServer As String) As dbResult
        On Error GoTo HandleError

        Return gSession.Connect(sServer)

        Exit Function
HandleError:
        DealError(Err.Description & "  @  UiSession.Connect")
        Resume Next
    End Function
    ''' <summary>
    ''' Makes up to three attempts. Credentials passed in are tried once through gSession.Login and
    ''' then cleared, so the remaining attempts go through the login dialog. An ABORTED result from
    ''' the dialog ends the loop at once, and three failures give INVALIDUSER.
    ''' </summary>
    Public Function Login(ByVal sApplication As String, ByVal sUser As String, ByVal sPassword As String) As dbResult
        On Error GoTo HandleError

        Dim frmLoginDlg As New frmLogin
        Dim xResult As dbResult
        Dim iAttempt As Integer

        ' The session must exist and already be connected; this method never connects by itself.
        If gSession Is Nothing Then
            Return New dbResult("FAILURE", "NOSESSION")
        End If

        If Not gSession.Connected Then
            Return New dbResult("FAILURE", "NOSESSION")
        End If


        For iAttempt = 1 To 3
            If Len(sUser) = 0 Then
                xResult = frmLoginDlg.AttemptLogin(sApplication)

                If xResult.Success Then
                    Return xResult
                ElseIf xResult.ErrorCode = "ABORTED" Then
                    Return xResult
                End If
            Else
                xResult = gSession.Login(sApplication, sUser, sPassword)

                If xResult.Success Then
                    Return xResult
                End If

                sUser = ""
                sPassword = ""
            End If
        Next iAttempt

        Return New dbResult("FAILURE", "INVALIDUSER")

        Exit Function
HandleError:
        DealError(Err.Description & "  @  UiSession.Connect")
        Resume Next
    End Function

    ''' <summary>
    ''' Connects first and returns that result if it fails. Each of up to three attempts calls
    ''' AutoConnect, with the resource defaulting to "ADMINISTRATOR". A message box reports each of
    ''' the first two failures; after the third, the last AutoConnect result is returned.
    ''' </summary>
    Public Function AutoLogin(ByVal sServer As String, ByVal sApplication As String, ByVal sUser As String, ByVal sPassword As String, ByVal sResource As String) As dbResult
        Dim frmLoginDlg As New frmLogin
        Dim xResult As dbResult

        On Error GoTo HandleError


        xResult = Connect(sServer)

        If xResult.Success Then
            Dim iAttempt As Integer

            For iAttempt = 1 To 3
                ' ------------------------------------------------------------------
                ' First time - don't ask user if the user/password was specified
                ' After that, always ask user for user and password if none were specified
                ' ------------------------------------------------------------------
                If Len(sUser) = 0 Or (iAttempt > 1) Then
                    ' The dialog mirrors the translator's right-to-left setting.
                    If Not (gTranslate Is Nothing) Then frmLoginDlg.RightToLeft = gTranslate.RightToLeft
                    If Not (gTranslate Is Nothing) Then frmLoginDlg.RightToLeftLayout = CBool(gTranslate.RightToLeft)
                    ' Cancelling returns FAILURE with the code NOERROR rather than a connection
                    ' error.
                    frmLoginDlg.ShowDialog()
                    If frmLoginDlg.DialogResult = DialogResult.Cancel Then
                        Return New dbResult("FAILURE", "NOERROR")
                    End If
                    sUser = frmLoginDlg.txtUser.Text
                    sPassword = frmLoginDlg.txtPassword.Text
                Else
                    ' Supplied credentials are copied into the dialog. If the first attempt fails,
                    ' the same dialog instance then opens with them already filled in.
                    frmLoginDlg.txtUser.Text = sUser
                    frmLoginDlg.txtPassword.Text = sPassword
                End If

                xResult = gSession.AutoConnect(sServer, sApplication, sUser, sPassword, IIf(Len(sResource) > 0, sResource, "ADMINISTRATOR"))

                If xResult.Success Then
                    Return xResult
                End If

                If iAttempt < 3 Then
                    MsgBox(QT("Could not connect to server") & ": " & sServer & vbCrLf & vbCrLf & xResult.ErrorText, MsgBoxStyle.Critical, gAppDisplayName)
                End If
            Next
        End If


        Return xResult

        Exit Function
HandleError:
        DealError(Err.Description & "  @  UiSession.Connect")
        Resume Next
    End Function

    ''' <summary>
    ''' Returns NOSESSION unless connected; otherwise it returns whatever the group dialog's
    ''' AttemptSelect returns.
    ''' </summary>
    Public Function SelectGroup(ByVal sCaption As String) As dbResult
        On Error GoTo HandleError

        Dim frmSelectDlg As New frmSelectGroup
        Dim xResult As dbResult

        ' ------------------------------------------------------------------
        ' Make sure we are ready
        ' ------------------------------------------------------------------
        If gSession Is Nothing Then
            Return New dbResult("FAILURE", "NOSESSION")
        End If

        If Not gSession.Connected Then
            Return New dbResult("FAILURE", "NOSESSION")
        End If

        xResult = frmSelectDlg.AttemptSelect(sCaption, True)
        Return xResult

        Exit Function
HandleError:
        DealError(Err.Description & "  @  UiSession.SelectGroup")
        Resume Next
    End Function

    ''' <summary>
    ''' Shorthand for a single-choice selection with no field list that isn't kept updated.
    ''' </summary>
    Public Function SelectEntity(ByVal sEntity As String, ByVal sCaption As String, ByVal Filter As dbFilter) As dbResult
        On Error GoTo HandleError

        Return SelectEntity(sEntity, sCaption, Filter, Nothing, False, False)

        Exit Function
HandleError:
        DealError(Err.Description & "  @  UiSession.SelectEntity")
        Resume Next
    End Function

    ''' <summary>
    ''' Same session guard as SelectGroup; the dialog builds the result.
    ''' </summary>
    Public Function SelectEntity(ByVal sEntity As String, ByVal sCaption As String, ByVal Filter As dbFilter, ByVal Fields As dbFields, ByVal bAllowMultiple As Boolean, ByVal bKeepUpdated As Boolean) As dbResult
        On Error GoTo HandleError

        Dim frmSelectDlg As New frmSelectEntity
        Dim xResult As dbResult

        ' ------------------------------------------------------------------
        ' Make sure we are ready
        ' ------------------------------------------------------------------
        If gSession Is Nothing Then
            Return New dbResult("FAILURE", "NOSESSION")
        End If

        If Not gSession.Connected Then
            Return New dbResult("FAILURE", "NOSESSION")
        End If

        xResult = frmSelectDlg.AttemptSelect(sEntity, sCaption, Filter, Fields, bAllowMultiple, bKeepUpdated)
        Return xResult

        Exit Function
HandleError:
        DealError(Err.Description & "  @  UiSession.SelectEntity")
        Resume Next
    End Function

    ''' <summary>
    ''' Runs the configuration in a fresh AppDomain, with the assembly resolver attached there too.
    ''' The static cfgSafe is set only while a configuration is open, so a second call that arrives
    ''' meanwhile activates the open one and returns DUPLICATE. Afterwards the domain is unloaded
    ''' and a garbage collection is forced.
    ''' </summary>
    Private Function Configure_beta(ByVal sCaption As String, ByVal xConfig As dbPacket, ByVal Device As Interfaces.IDevice) As dbResult
        Static appDomainSetup1 As System.AppDomain = Nothing
        Static cfgSafe As safeConfig = Nothing
        Dim xResult As dbResult

        On Error GoTo HandleError

        ' ------------------------------------------------------------------
        ' Make sure we are ready
        ' ------------------------------------------------------------------
        If cfgSafe Is Nothing Then
            appDomainSetup1 = AppDomain.CreateDomain(String.Empty)
            AddHandler appDomainSetup1.AssemblyResolve, AddressOf CurrentDomain_AssemblyResolve

            cfgSafe = appDomainSetup1.CreateInstanceFromAndUnwrap(Reflection.Assembly.GetExecutingAssembly().Location, GetType(safeConfig).FullName)
            xResult = cfgSafe.AttemptConfigure(sCaption, xConfig)

            cfgSafe = Nothing
            AppDomain.Unload(appDomainSetup1)
            GC.Collect()

            Return xResult
        Else
            cfgSafe.Activate()

            Return New dbResult("FAILURE", "DUPLICATE")
        End If

        Exit Function
HandleError:
        DealError(Err.Description & "  @  UiSession.Configure")
        Resume Next
    End Function

    ''' <summary>
    ''' The "-configbeta" switch routes the call to the AppDomain variant. Otherwise a static form
    ''' reference allows only one configuration dialog. While it exists, another call brings its
    ''' window to the front using the saved handle and returns DUPLICATE.
    ''' </summary>
    Public Function Configure(ByVal sCaption As String, ByVal xConfig As dbPacket) As dbResult
        Static frmConfigDlg As frmConfig = Nothing
        Static hDevice As Integer = 0
        Dim xResult As dbResult

        On Error GoTo HandleError

        If InStr(Command(), "-configbeta", CompareMethod.Text) <> 0 Then
            Return Configure_beta(sCaption, xConfig, Device)
        End If

        ' ------------------------------------------------------------------
        ' Make sure we are ready
        ' ------------------------------------------------------------------
        If frmConfigDlg Is Nothing Then
            frmConfigDlg = New frmConfig
            hDevice = CInt(frmConfigDlg.Handle)

            xResult = frmConfigDlg.AttemptConfigure(sCaption, xConfig)
            frmConfigDlg.Dispose()
            frmConfigDlg = Nothing
            ' Clearing m_NoRetry lets a later DISCONNECTED event schedule a reconnect again after
            ' a rejected login had stopped retries.
            m_NoRetry = False

            Return xResult
        Else
            SetForegroundWindow(hDevice)

            Return New dbResult("FAILURE", "DUPLICATE")
        End If

        Exit Function
HandleError:
        DealError(Err.Description & "  @  UiSession.Configure")
        Resume Next
    End Function

    ''' <summary>
    ''' Runs the dialling-detection dialog and returns its result.
    ''' </summary>
    Public Function ConfigureDialing(ByVal sCaption As String, ByVal xConfig As dbPacket) As dbResult
        On Error GoTo HandleError

        Dim frmDlg As New frmDialDetect
        Dim xResult As dbResult

        xResult = frmDlg.AttemptConfigure(sCaption, xConfig)

        Return xResult

HandleError:
        DealError(Err.Description & "  @  UiSession.ConfigureDialing")
        Resume Next
    End Function

    ''' <summary>
    ''' Shorthand for a single-choice peer selection with no filter.
    ''' </summary>
    Public Function SelectPeers(ByVal sPeerType As String) As dbResult
        On Error GoTo HandleError

        Return SelectPeers(sPeerType, Nothing, False)

        Exit Function
HandleError:
        DealError(Err.Description & "  @  UiSession.SelectPeers")
        Resume Next
    End Function

    ''' <summary>
    ''' Same session guard as SelectGroup, applied before the peer dialog opens.
    ''' </summary>
    Public Function SelectPeers(ByVal sPeerType As String, ByVal Filter As dbFilter, ByVal bAllowMultiple As Boolean) As dbResult
        On Error GoTo HandleError

        Dim frmSelectDlg As New frmSelectPeers
        Dim xResult As dbResult

        ' ------------------------------------------------------------------
        ' Make sure we are ready
        ' ------------------------------------------------------------------
        If gSession Is Nothing Then
            Return New dbResult("FAILURE", "NOSESSION")
        End If

        If Not gSession.Connected Then
            Return New dbResult("FAILURE", "NOSESSION")
        End If

        xResult = frmSelectDlg.AttemptSelect(sPeerType, Filter, bAllowMultiple)
        Return xResult

        Exit Function
HandleError:
        DealError(Err.Description & "  @  UiSession.SelectPeers")
        Resume Next
    End Function

    ''' <summary>
    ''' Opens a modeless call window owned by frmParent. No result value is set.
    ''' </summary>
    Public Function ShowCall(ByVal CallId As String, ByVal frmParent As Form) As dbResult
        Dim frmVarDlg As frmCall

        On Error GoTo HandleError

        frmVarDlg = New frmCall
        frmVarDlg.Id = CallId
        frmVarDlg.Show(frmParent)

        Exit Function
HandleError:
        DealError(Err.Description & "  @  UiSession.ShowCall")
        Resume Next
    End Function

    ''' <summary>
    ''' Fetches the call and plays the first connection that has a recording file name. A name
    ''' containing a dot goes to the built-in player. "#DEMO#" opens Demo.wav from the application
    ''' folder in the media player. Any other non-empty name is handed to the external recorder
    ''' player. Empty names are skipped, and if none is left a message says no recording was found.
    ''' </summary>
    Public Function PlayRecording(ByVal CallId As String) As dbResult
        Dim xResult As dbResult
        Dim xConnection As dbPacket

        On Error GoTo HandleError

        xResult = gSession.dbCommand("SESSION", "GetCall", New dbPacket("Packet", "CallId=" & CallId))

        If xResult.Success Then
            For Each xConnection In xResult.Packet.SubPacket("Call\Connections", False).SubPackets
                Dim sFilename As String = xConnection.Value("Filename")

                If InStr(sFilename, ".") > 0 Then
                    ' One player form is kept; it is recreated only when the old one no longer
                    ' exists.
                    If (gfrmPlayer Is Nothing) OrElse Not gfrmPlayer.Created Then
                        gfrmPlayer = New frmPlayer
                    End If
                    ' A FilenameFormat already on the connection is kept; the default pattern is
                    ' used only when none is set.
                    xConnection.Value("FilenameFormat") = xConnection.Value("FilenameFormat", "%A-%2n- %1T %2T - From %1g To %U - %1F - %2o - $$$ - %1Px%B")

                    gfrmPlayer.PlayConnection(xConnection)

                    Return New dbResult("SUCCESS")
                ElseIf sFilename = "#DEMO#" Then
                    sFilename = My.Application.Info.DirectoryPath & "\Demo.wav"
                    System.Diagnostics.Process.Start("WMPlayer.exe", """" & sFilename & """")

                    Return New dbResult("SUCCESS")
                ElseIf Len(sFilename) > 0 Then
                    Dim sPath As String

                    ' The player's install folder is read from the registry, with a built-in path
                    ' as the default.
                    sPath = My.Computer.Registry.GetValue("HKEY_LOCAL_MACHINE\SOFTWARE\Retell\Sense", "clientInstallFolder", "C:\Program Files\Retell\SenseCalls\Bin\")
                    ' The player takes its account on its command line; the account is a setting, the built-in one by default.
                    sFilename = "-c" & sFilename & " -u" & GetSetting("Machine\RecorderUser", "admin") & " -p" & GetSetting("Machine\RecorderPassword", "<RECORDER_PASSWORD>")

                    System.Diagnostics.Process.Start(sPath & "bin\SensePlayer.exe", sFilename)

                    Return New dbResult("SUCCESS")
                End If
            Next xConnection

            MsgBox("No recording found", MsgBoxStyle.Exclamation, gAppDisplayName)
        Else
            MsgBox(xResult.ErrorText, MsgBoxStyle.Exclamation, gAppDisplayName)
        End If

        Exit Function
HandleError:
        DealError(Err.Description & "  @  UiSession.PlayRecording")
        Resume Next
    End Function

    ''' <summary>
    ''' Opens the contact form for an id and returns the form so that the caller can keep working
    ''' with it.
    ''' </summary>
    Public Function ShowContact_Deprecated(ByVal ContactId As String, ByVal frmParent As Form) As frmContact_Deprecated
        On Error GoTo HandleError

        Dim frmDlg As New frmContact_Deprecated
        frmDlg.Id = ContactId
        frmDlg.Show(frmParent)

        Return frmDlg

        Exit Function
HandleError:
        DealError(Err.Description & "  @  UiSession.ShowContact")
        Resume Next
    End Function

    ''' <summary>
    ''' Same as the id overload, but fills the form from packet data the caller already holds.
    ''' </summary>
    Public Function ShowContact_Deprecated(ByVal xContactData As dbPacket, ByVal frmParent As Form) As frmContact_Deprecated
        On Error GoTo HandleError

        Dim frmDlg As New frmContact_Deprecated

        frmDlg.Packet = xContactData
        frmDlg.Show(frmParent)

        Return frmDlg

        Exit Function
HandleError:
        DealError(Err.Description & "  @  UiSession.ShowContact")
        Resume Next
    End Function

    ''' <summary>
    ''' Sets up the names, branding, translator, assembly resolver and image depth, but neither
    ''' connects nor creates any form. The configured language is the fallback for the branding
    ''' Language value. Note that this reads "Language" at the top level of xConfig, whereas
    ''' Initialize reads "User\Language".
    ''' </summary>
    Public Sub InitializeLocal(ByVal sProductName As String, ByVal xConfig As dbPacket)
        On Error GoTo HandleError

        m_ProductName = sProductName
        ' gAppName drops the spaces, so "My Phone" becomes "MyPhone". It names the application
        ' data folders used by the contact cache and by package downloads.
        gAppName = Replace(sProductName, " ", "")
        gAppDisplayName = sProductName

        LoadBranding()

        gTranslate = New Translation(sProductName, GetBrandingText("Language", xConfig.Value("Language", "")))
        trConsult = QT("Consult")
        If GetBrandingText("PartnerId", "") = "VALVAREN" Then trConsult = QT("Announce")

        AddHandler AppDomain.CurrentDomain.AssemblyResolve, AddressOf CurrentDomain_AssemblyResolve

        ' Images in the shared list are kept at 32-bit depth, which preserves their alpha
        ' transparency.
        Global.UCClientUI.Resources.gImageList.ColorDepth = ColorDepth.Depth32Bit

        Exit Sub
HandleError:
        DealError(Err.Description & "  @  UiSession.InitializeLocal")
        Resume Next
    End Sub
    ''' <summary>
    ''' Must run on the UI thread. Reading Handle creates the window on the calling thread, and
    ''' Invoke and the hotkeys registered against that handle depend on this. The form is then moved
    ''' to a 1x1 rectangle and published as gfrmDial.
    ''' </summary>
    Public Sub InitializeUI()
        On Error GoTo HandleError

        Dim frmDialUi As New frmDial

        ' ---------------------------------------------------------------
        ' Must sit in the UI thread
        ' ---------------------------------------------------------------
        ghfrmDial = CInt(frmDialUi.Handle)
        frmDialUi.MoveWindow(New IntPtr(-1), New Rectangle(1, 1, 1, 1), False)
        gfrmDial = frmDialUi

        Exit Sub
HandleError:
        DealError(Err.Description & "  @  UiSession.InitializeUI")
        Resume Next
    End Sub

    ''' <summary>
    ''' Start-up runs in this order: branding; the directory user, whose settings are merged into
    ''' xConfig; TLS; the settings file; the licence resource; the translator; the contact cache;
    ''' then the device. Legacy configurations stop after the registry setup. Otherwise the UI,
    ''' dialling, hotkeys and recording are set up, and Initialize_Async completes the connection.
    ''' </summary>
    Public Sub Initialize(ByVal sProductName As String, ByVal sResource As String, ByVal xConfig As dbPacket, ByVal bWait As Boolean)
        '---------------------------------------------------------------------------------
        ' sProductName = The display name of the product
        ' sResource = The license resource to use
        ' xConfig=The configuration settings
        ' bWait=If true, then wait for the startup task to run
        '---------------------------------------------------------------------------------
        Dim sFilename As String

        On Error GoTo HandleError

        If Not BrandingLoaded Then LoadBranding()
        Global.UCClientUI.Resources.LoadBrandingRes()

        ' The directory user is read before anything else uses xConfig, so AddAdSettings can lay
        ' its Settings over the configuration first.
        GetADUser()
        AddAdSettings(xConfig)

        ' ------------------------------------------------------------------
        ' upgrade to TLS security
        ' ------------------------------------------------------------------
        ServicePointManager.SecurityProtocol = CType(SecurityProtocolType.Tls Or SecurityProtocolType.Tls11 Or SecurityProtocolType.Tls12, SecurityProtocolType)

        m_ProductName = sProductName
        gAppName = Replace(sProductName, " ", "")

        gAppDisplayName = m_ProductName
        LoadSettingsFile(GetBrandingText("SettingsName", sProductName))

        m_Resource = UCase(sResource)
        DebugMode = (InStr(Command(), "-debug", CompareMethod.Text) > 0)

        ' ------------------------------------------------------------------
        ' If resource is not specified, 
        ' then assign the first account that has a valid client license
        ' ------------------------------------------------------------------
        If Len(m_Resource) = 0 Then
            ' For a list such as "CLIENT,AGENT" only "CLIENT" is kept. Appending a comma makes a
            ' single entry work too.
            m_Resource = GetBrandingText("ClientLicenses", "CLIENT")
            m_Resource = Left(m_Resource, InStr(m_Resource & ",", ",") - 1)
        End If

        If xConfig Is Nothing Then
            xConfig = New dbPacket
        End If

        ' The configured User\Language is used only when branding gives no Language value.
        gTranslate = New Translation(sProductName, GetBrandingText("Language", xConfig.Value("User\Language", "")))
        trConsult = QT("Consult")
        If GetBrandingText("PartnerId", "") = "VALVAREN" Then trConsult = QT("Announce")

        AddHandler AppDomain.CurrentDomain.AssemblyResolve, AddressOf CurrentDomain_AssemblyResolve

        Global.UCClientUI.Resources.gImageList.ColorDepth = ColorDepth.Depth32Bit

        ' The cache lives in the roaming application data folder, in a subfolder named after
        ' gAppName, as ContactCache.mdb.
        sFilename = Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) & "\" & gAppName & "\ContactCache.mdb"

        If File.Exists(sFilename) Then
            ' A 64-bit process needs the ACE provider, because Jet 4.0 is available only to 32-bit
            ' processes.
            If Environment.Is64BitProcess Then
                gContactCache = New OleDbConnection("Provider=Microsoft.Ace.OLEDB.12.0;Data source=" & sFilename)
            Else
                gContactCache = New OleDbConnection("Provider=Microsoft.Jet.OLEDB.4.0;Data source=" & sFilename)
            End If
            If Not (gContactCache Is Nothing) Then gContactCache.Open()

            ' On every start, an existing cache is purged of entries added more than 60 days ago.
            ContactCacheClear(DateAdd(DateInterval.Day, -60, Now))
        Else
            Dim bInfo As Byte()

            ' A new cache is written out from the template database embedded in the resources.
            ' MkDir runs under Resume Next, so a folder that already exists doesn't stop the
            ' method.
            bInfo = My.Resources.ContactCache

            On Error Resume Next
            MkDir(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) & "\" & gAppName)
            On Error GoTo HandleError

            Dim fstr As New FileStream(sFilename, FileMode.Create)
            fstr.Write(bInfo, 0, bInfo.Length)
            fstr.Close()

            If Environment.Is64BitProcess Then
                gContactCache = New OleDbConnection("Provider=Microsoft.Ace.OLEDB.12.0;Data source=" & sFilename)
            Else
                gContactCache = New OleDbConnection("Provider=Microsoft.Jet.OLEDB.4.0;Data source=" & sFilename)
            End If
            If Not (gContactCache Is Nothing) Then gContactCache.Open()
        End If

        ' The device is taken from the session before the Legacy check because both branches use
        ' it.
        gDevice = gSession.CommonDevice

        ' Legacy start-up only registers the URL handlers and hands translation and branding to
        ' the device. No form is created and no connection is started.
        If IsTrue(xConfig.Value("Legacy")) Then
            InitRegistry()

            gDevice.SetProperty("Translation", gTranslate)
            gDevice.SetProperty("Branding", Branding)

            Exit Sub
        Else
            ' The dial form must exist before RegisterHotkeys is called on it.
            InitializeUI()
            LoadDialing(xConfig.SubPacket("User\Dialing", False))
            gfrmDial.RegisterHotkeys(xConfig.SubPacket("User\Hotkey", False))
            LoadRecording(xConfig.SubPacket("User\Recording", False))
        End If

        ' With bWait set, the first pass runs on this thread, including its retry delay of at
        ' least five seconds if it fails. Otherwise it runs on the thread pool.
        If bWait Then
            Initialize_Async(xConfig)
        Else
            ThreadPool.QueueUserWorkItem(AddressOf Initialize_Async, xConfig)
        End If

        Exit Sub
HandleError:
        DealError(Err.Description & "  @  UiSession.Initialize")
        Resume Next
    End Sub

    ''' <summary>
    ''' Reloads the settings. In first-party mode it tags xConfig with FirstParty so that the next
    ''' pass keeps that mode. Otherwise a full reset (disconnect and device unload) happens when the
    ''' Reinitialize flag is set or when the resource under &lt;DeviceMode&gt;\Mode differs from
    ''' m_Resource, for example moving from CLIENT to AGENT. Dialling, hotkeys and recording are
    ''' always reloaded, and Initialize_Async is queued.
    ''' </summary>
    Public Sub Reinitialize(ByVal xConfig As dbPacket)
        '---------------------------------------------------------------------------------
        ' xConfig=The configuration settings
        ' First Party, just load settings
        ' Three Party, completely reset everything
        '---------------------------------------------------------------------------------
        Dim bDoInit As Boolean
        Dim sDeviceMode As String

        On Error GoTo HandleError

        ' Here the device mode defaults to "MACHINE", unlike Initialize_Async, where it defaults
        ' to "USER".
        sDeviceMode = xConfig.Value("Machine\DeviceMode", "MACHINE")
        bDoInit = IsTrue(xConfig.Value("Reinitialize"))

        If m_FirstParty Then
            xConfig("FirstParty") = "1"
        Else
            If m_Resource <> xConfig.Value(sDeviceMode & "\Mode", m_Resource) Then
                bDoInit = True
            End If
        End If

        If bDoInit Then
            m_Resource = xConfig.Value(sDeviceMode & "\Mode", m_Resource)

            gSession.Disconnect()
            gDevice.Unload()
        End If

        LoadDialing(xConfig.SubPacket("User\Dialing", False))
        gfrmDial.RegisterHotkeys(xConfig.SubPacket("User\Hotkey", False))
        LoadRecording(xConfig.SubPacket("User\Recording", False))

        ThreadPool.QueueUserWorkItem(AddressOf Initialize_Async, xConfig)

        Exit Sub
HandleError:
        DealError(Err.Description & "  @  UiSession.Reinitialize")
        Resume Next
    End Sub

    ''' <summary>
    ''' Performs one pass of connecting and loading the device; a failed pass sleeps and queues
    ''' another pass with the same state. Three statics persist across passes: the retry delay, the
    ''' failed-pass counter that decides which balloon tips appear, and whether any pass has ever
    ''' succeeded. xConfig is also published as the combined, machine and user settings.
    ''' </summary>
    Private Sub Initialize_Async(ByVal state As Object)
        ' -------------------------------------------
        ' The sub executed to finish of the initialization
        ' -------------------------------------------
        Static iBalloontimeout As Integer = BalloonTimeOut
        Static iLoginAttempt As Integer = 0
        Static bFirstSuccess As Boolean = False

        Dim sServer As String = ""
        Dim sPassword As String = ""

        Dim xResult As dbResult = New dbResult("SUCCESS")
        Dim xConfig As dbPacket

        On Error GoTo HandleError


        xConfig = state

        m_Ready = False
        xCombinedSettings = xConfig

        xMachineSettings = xCombinedSettings.SubPacket("Machine", True)
        xUserSettings = xCombinedSettings.SubPacket("User", True)

        If gAccounts Is Nothing Then
            gAccounts = New AccountManagement
        End If

        ' Preview options are applied only when the tray menu exists and Operator isn't set.
        If gTrayMenu IsNot Nothing Then
            If IsFalse(xConfig.Value("Operator", "0")) Then
                gTrayMenu.PreviewCalls = IsTrue(xConfig.Value("User\Interface\Preview"))
                gTrayMenu.PreviewMessages = IsTrue(xConfig.Value("User\Interface\PreviewMessage"))
            End If
        End If

        UpdateLync = IsTrue(xConfig.Value("User\Interface\Lync", "1"))
        UpdateLync2 = IsTrue(xConfig.Value("User\Interface\LyncExperimental", "0"))

        gMeetingDetection = IsTrue(xConfig.Value("User\Availability\MeetingDetect", "0"))
        gMeetingState = xConfig.Value("User\Availability\MeetingState", "WEBINAR")
        gOfficePresence = IsTrue(xConfig.Value("User\Availability\OfficePresence", "0"))
        gPbxAvailability = IsTrue(xConfig.Value("User\Availability\PbxAvailability", "0"))

        OfficeIntegration.RegisterForPresence(gOfficePresence)

        If UCServer <> xConfig.Value("Machine\Server", "127.0.0.1") Then
            ' -------------------------------------------------------------------
            ' When the server changes then disconnect from the existing server first
            ' -------------------------------------------------------------------
            If gSession IsNot Nothing Then
                If gSession.Connected Then
                    If Not (gDevice Is Nothing) Then
                        gDevice.Unload()
                    End If
                    gSession.Disconnect()
                End If
            End If
        End If

        gDeviceMode = xConfig.Value("Machine\DeviceMode", "USER")

        m_FirstParty = IsTrue(xConfig.Value("FirstParty"))

        ' "-demo1" forces first-party mode. One particular branding Device value instead forces
        ' third-party mode with its own fixed resource, and takes the server from the main
        ' device's Server value.
        If InStr(Command(), "-demo1", CompareMethod.Text) > 0 Then
            m_FirstParty = True
        ElseIf UCase(GetBrandingText("Device", "devUC")) = "DEVNFON" Then
            m_FirstParty = False
            m_Resource = "NFON"
            xConfig("Machine\Server") = xConfig.Value(gDeviceMode & "\Devices\MainDevice\Server")
        End If

        ' In first-party mode, or when the session is already connected, the connect step is
        ' skipped entirely.
        If m_FirstParty Then
            ' -------------------------------------------------------
            ' First party - just connected directly to the local machine
            ' -------------------------------------------------------
        ElseIf gSession.Connected Then
            ' --------------------------------------------------------------------------------
            ' Nothing
            ' --------------------------------------------------------------------------------
        Else
            ' --------------------------------------------------------------------------------
            ' Connect to the server
            ' --------------------------------------------------------------------------------
            UCServer = xConfig.Value("Machine\Server")
            If IsTrue(xConfig.Value("Demo")) Then
                UCServer = "127.0.0.1"
                xConfig.Value("Machine\Server") = QT("Demonstration")
            End If

            gUserMode = xConfig.Value("Machine\UserMode", "NT")
            gUserMode = GetBrandingText("UserMode", gUserMode)

            ' The credentials depend on the user mode. PBX sends "$" plus the main device, for
            ' example "$201", or "$customer\device" for the branding above. SIMPLE sends the
            ' stored username and password. NONE sends "#" for both. Other modes, such as NT, send
            ' empty credentials.
            If gUserMode = "PBX" Then
                If UCase(GetBrandingText("Device", "devUC")) = "DEVNFON" Then
                    sServer = "$" & xConfig.Value(gDeviceMode & "\Devices\MainDevice\Customer") & "\" & xConfig.Value(gDeviceMode & "\Devices\MainDevice\Device")
                Else
                    sServer = "$" & xConfig.Value(gDeviceMode & "\Devices\MainDevice\Device")
                End If
            End If

            If UCase(gUserMode) = "SIMPLE" Then
                sServer = xConfig.Value("User\Username")
                sPassword = xConfig.Value("User\Password")
            End If

            If UCase(gUserMode) = "NONE" Then
                xResult = gSession.AutoConnect(UCServer, m_ProductName, "#", "#", m_Resource)
            Else
                xResult = gSession.AutoConnect(UCServer, m_ProductName, sServer, sPassword, m_Resource)
            End If

            ' A rejected login ends retrying: a balloon explains the failure, m_NoRetry is set,
            ' and the pass exits without queuing another.
            If (xResult.ErrorCode = "NOPERMISSION") Or (xResult.ErrorCode = "INVALIDUSER") Then
                gTrayMenu.TrayIcon.ShowBalloonTip(BalloonTimeOut,
                                                  m_ProductName,
                                                  QT("Could not connect to the server") & IIf(Len(UCServer) > 0, ": " & UCServer, "") & vbCrLf & QT(xResult.ErrorText),
                                                  ToolTipIcon.Warning)

                ' ----------------------------------------------------------------
                ' Give up
                ' ----------------------------------------------------------------
                m_NoRetry = True

                Exit Sub
            Else
                ' iLoginAttempt is 0 on the first pass after start-up or after a success. So the
                ' "lost" or "could not connect" balloon appears only on the second failure in a
                ' row, not on every retry. "Restored" appears when a success comes with the
                ' counter above 1, that is, after at least two failed passes.
                If Not xResult.Success And iLoginAttempt = 1 Then
                    If bFirstSuccess Then
                        gTrayMenu.TrayIcon.ShowBalloonTip(BalloonTimeOut, m_ProductName, QT("Connection to the server has been lost.") & " " & QT("The software will run in the background and continue to try to connect."), ToolTipIcon.Warning)
                        gTrayMenu.Tag = ""
                    Else
                        If Not gTrayMenu Is Nothing Then
                            gTrayMenu.TrayIcon.ShowBalloonTip(BalloonTimeOut, m_ProductName, QT("Could not connect to the server") & IIf(Len(UCServer) > 0, ": " & UCServer, "") & ". " & QT("The software will run in the background and continue to try to connect."), ToolTipIcon.Warning)
                            gTrayMenu.Tag = ""
                        End If
                    End If
                ElseIf xResult.Success And iLoginAttempt > 1 Then
                    gTrayMenu.TrayIcon.ShowBalloonTip(BalloonTimeOut, m_ProductName, QT("Connection to the server has been restored."), ToolTipIcon.Info)
                    gTrayMenu.Tag = ""
                End If
            End If
        End If

        ' A failed connect skips all device setup and falls through to the retry at the end.
        If xResult.Success = False Then
            ' ----------------------------------------------------------------
            ' Don't bother to initialize if we failed to connect
            ' ----------------------------------------------------------------
        Else
            xResult = gSession.dbGet("ADDRESSBOOK", New dbFilter("All"))
            gAddressBooks = xResult.Entities.Packet

            ' "-demo1" also contains "-demo", so both demo blocks apply to it: the first sets the
            ' main device's short name, which the second block then matches.
            If InStr(Command(), "-demo1", CompareMethod.Text) > 0 Then
                xConfig.Value("Machine\Devices\MainDevice\ShortName") = "DEVEQUIPMENT.DEVICE"
            End If

            If InStr(Command(), "-demo", CompareMethod.Text) > 0 Then
                If UCase(xConfig.Value("Machine\Devices\MainDevice\ShortName")) = "DEVEQUIPMENT.DEVICE" Then
                    xConfig.Value("Machine\Devices\MainDevice\Equipment") = "torviniaDemo"
                    xConfig.Value("Machine\Devices\MainDevice\Device") = xConfig.Value("Machine\Devices\MainDevice\User", xConfig.Value("Machine\Devices\MainDevice\Device"))
                End If
            End If

            ' The server's user record overrides device numbers. DeskDevice replaces the main
            ' device. SoftDevice turns the Second device into a SIP device with its own password;
            ' failing that, SecondDevice fills the Second device. MobileDevice fills the Third
            ' device. A slot created here gets a new id and starts disabled; an existing slot
            ' keeps its Disabled value.
            If (gSession IsNot Nothing) AndAlso (gSession.User IsNot Nothing) Then
                If Len(gSession.User.Value("DeskDevice")) > 0 Then
                    xConfig.Value("\" & gDeviceMode & "\Devices\MainDevice\Device") = gSession.User.Value("DeskDevice")
                End If

                If Len(gSession.User.Value("SoftDevice")) > 0 Then
                    If Not xConfig.HasSubPacket("\" & gDeviceMode & "\Devices\Second") Then
                        xConfig.Value("\" & gDeviceMode & "\Devices\Second\Id") = GetGuid()
                        xConfig.Value("\" & gDeviceMode & "\Devices\Second\Disabled") = "1"
                    End If

                    xConfig.Value("\" & gDeviceMode & "\Devices\Second\ShortName") = "devSIP.Device"
                    xConfig.Value("\" & gDeviceMode & "\Devices\Second\Device") = gSession.User.Value("SoftDevice")
                    xConfig.Value("\" & gDeviceMode & "\Devices\Second\Password") = gSession.User.Value("SoftPassword", xConfig.Value("\" & gDeviceMode & "\Devices\Second\Password"))
                ElseIf Len(gSession.User.Value("SecondDevice")) > 0 Then
                    ' ----------------------------------------------------------------------------------
                    ' Assume we are biased towards 3CX functionality
                    ' ----------------------------------------------------------------------------------
                    If Not xConfig.HasSubPacket("\" & gDeviceMode & "\Devices\Second") Then
                        xConfig.Value("\" & gDeviceMode & "\Devices\Second\Id") = GetGuid()
                        xConfig.Value("\" & gDeviceMode & "\Devices\Second\Disabled") = "1"
                    End If
                    If Len(xConfig.Value("\" & gDeviceMode & "\Devices\Second\ShortName")) = 0 Then
                        xConfig.Value("\" & gDeviceMode & "\Devices\Second\ShortName") = "devUC.Device"
                    End If

                    xConfig.Value("\" & gDeviceMode & "\Devices\Second\Device") = gSession.User.Value("SecondDevice")
                End If

                If Len(gSession.User.Value("MobileDevice")) > 0 Then
                    If Not xConfig.HasSubPacket("\" & gDeviceMode & "\Devices\Third") Then
                        xConfig.Value("\" & gDeviceMode & "\Devices\Third\Id") = GetGuid()
                        xConfig.Value("\" & gDeviceMode & "\Devices\Third\ShortName") = "devUC.Device"
                        xConfig.Value("\" & gDeviceMode & "\Devices\Third\Disabled") = "1"
                    End If

                    xConfig.Value("\" & gDeviceMode & "\Devices\Third\Device") = gSession.User.Value("MobileDevice")
                End If
            End If

            SaveSetting(gDeviceMode, "")

            Dim pky As dbPacket

            ' Add-in names are normalised before the device reads them, so that file names match
            ' the Addins.* assemblies that the resolver looks for in the application folder.
            For Each pky In xConfig.SubPacket("\" & gDeviceMode & "\Devices", False).SubPackets
                FixAddinName(pky)
            Next

            gDevice.Initialize(xConfig.SubPacket("\" & gDeviceMode & "\Devices", False))
            gDevice.SetProperty("InvokeForm", gInvokeForm)
            gDevice.SetProperty("Translation", gTranslate)
            gDevice.SetProperty("Branding", Branding)
            gDevice.SetProperty("Branding2", Branding2)

            gDevice.SetProperty("Session", gSession)
            gDevice.SetProperty("ADUser", gADUser)
            ' A branding DEVICEAB value drops the minimum search length to 0; otherwise the
            ' setting applies, with 5 as the default.
            If IsTrue(GetBrandingInteger("DEVICEAB", 0)) Then
                gDevice.SetProperty("MinSearchLength", 0)
            Else
                gDevice.SetProperty("MinSearchLength", GetSetting("\User\MinSearchLength", 5))
            End If
            gDevice.SetProperty("Audio", xConfig.SubPacket(gDeviceMode & "\Audio", False))

            xResult = gDevice.Load()
            ' Load errors other than NOERROR are only shown as a warning; they don't stop the pass
            ' from finishing.
            If Len(xResult.ErrorCode) > 0 And xResult.ErrorCode <> "NOERROR" Then
                gTrayMenu.TrayIcon.ShowBalloonTip(BalloonTimeOut, gAppDisplayName, QT(xResult.ErrorText), ToolTipIcon.Warning)
            End If

            gNoTransparency = GetSetting("Machine\NoTransparency", GetSetting("User\NoTransparency", "1"))
            ' -----------------------------------------------------------------------------------
            ' Allow only the master device to control things like answer from two parties
            ' -----------------------------------------------------------------------------------
            m_Capabilities = gDevice.GetProperty("Capabilities")

            ' On success, readiness is set and the failure counter and delay are reset. The
            ' calendar loop is started once, when a calendar account exists and
            ' CalendarAvailability isn't off. Clearing bUseCalendarTimer stops a running loop at
            ' its next tick. The pass then exits without scheduling another.
            If m_FirstParty Or gSession.Connected Then
                m_Ready = True
                iLoginAttempt = 0

                If (New AccountManagement("IDeviceCalendar").Count > 0) And IsTrue(GetSetting("User\Availability\CalendarAvailability", "1")) Then
                    If Not bUseCalendarTimer Then
                        bUseCalendarTimer = True
                        ThreadPool.QueueUserWorkItem(AddressOf CalendarTimer)
                    End If
                Else
                    bUseCalendarTimer = False
                End If

                iBalloontimeout = BalloonTimeOut
                bFirstSuccess = True

                Exit Sub
            End If
        End If

        ' -------------------------------------------------------------------
        ' Retry in the background
        ' -------------------------------------------------------------------
        Thread.Sleep(iBalloontimeout)

        ' The delay blocks the current thread before the next pass is queued, so successive delays
        ' are 5, 10, 15 and then 15 seconds. A pass that loads the device but is neither first
        ' party nor connected also ends up here.
        iBalloontimeout = Math.Min(iBalloontimeout + BalloonTimeOut, 15000)
        iLoginAttempt += 1

        ThreadPool.QueueUserWorkItem(AddressOf Initialize_Async, state)

        Exit Sub
HandleError:
        DealError(Err.Description & "  @  UiSession.Initialize_Async")
        Resume Next
    End Sub

    ''' <summary>
    ''' Once a minute, checks appointments from today until one hour from now and switches the
    ''' profile when the calendar's profile changes. sLastProfile holds what the calendar reported
    ''' at the last tick, so a profile is applied once per change rather than on every tick while it
    ''' stays the same.
    ''' </summary>
    Private Sub CalendarTimer(ByVal state As Object)
        Static sLastProfile As String = ""

        Dim xResult As dbResult
        Dim sMessage As String
        Dim sAvailability As String
        Dim dUntil As Date

        On Error GoTo HandleError

        xResult = CType(gDevice, Interfaces.IDeviceCalendar).GetAppointments(Date.Today, DateAdd(DateInterval.Hour, 1, Now), 5)

        If xResult.Success Then
            If (UCase(xResult.Packet.Value("Profile", gProfile)) <> gProfile) And (sLastProfile <> UCase(xResult.Packet.Value("Profile", gProfile))) Then
                ' This caption is used only in the balloon. SetAvailability later receives the raw
                ' profile and normalises it itself.
                Select Case UCase(xResult.Packet.Value("Profile"))
                    Case "AWAY", "OUT OF OFFICE"
                        sAvailability = QT("Out of office")
                    Case "BUSY", "MEETING"
                        sAvailability = QT("Meeting")
                    Case "AVAILABLE"
                        sAvailability = QT("Available")
                    Case Else
                        sAvailability = QT("Unknown")
                End Select

                gProfile = xResult.Packet.Value("Profile")
                ' A missing Until gives a zero time value.
                dUntil = xResult.Packet.Value("Until", CDate("0:0:0"))

                ' Unless there is both an absence text and an end time, the short message is
                ' shown; otherwise the end time and the subject are included.
                If Len(xResult.Packet.Value("AbsenceText")) = 0 Or Len(xResult.Packet.Value("Until")) = 0 Then
                    gTrayMenu.TrayIcon.ShowBalloonTip(BalloonTimeOut, gAppDisplayName,
                        QT("Profile changed automatically:") & " " & sAvailability & vbCrLf _
                        & xResult.Packet.Value("AbsenceText"), ToolTipIcon.Info)
                Else
                    gTrayMenu.TrayIcon.ShowBalloonTip(BalloonTimeOut, gAppDisplayName,
                        QT("Profile changed automatically until <1>", False, NiceDateTime(dUntil, False)) & vbCrLf _
                        & sAvailability & ": " & xResult.Packet.Value("AbsenceText"), ToolTipIcon.Info)
                End If

                sMessage = xResult.Packet.Value("AbsenceText")
                ' The subject is forwarded as absence text only when
                ' User\Availability\CalendarSubject is on; with the default "0", an empty message
                ' is sent.
                If IsFalse(GetSetting("User\Availability\CalendarSubject", "0")) Then
                    sMessage = ""
                End If

                SetAvailability(gProfile, sMessage, dUntil)
            End If

            sLastProfile = UCase(xResult.Packet.Value("Profile", gProfile))
        End If

        ' Each tick holds a pool thread for a minute before queueing the next tick, and the loop
        ' stops once bUseCalendarTimer is cleared.
        If bUseCalendarTimer Then
            Thread.Sleep(60000)
            ThreadPool.QueueUserWorkItem(AddressOf CalendarTimer)
        End If

        Exit Sub
HandleError:
        DealError(Err.Description & "  @ UiSession.CalendarTimer")
        Resume Next
    End Sub

    ''' <summary>
    ''' Registers the URL handlers, applies the telephony, browser and dialling options from
    ''' xConfig, then starts dialling. Each integration that can't be changed produces a hint saying
    ''' administrator rights are needed.
    ''' </summary>
    Public Sub LoadDialing(ByVal xConfig As dbPacket)
        On Error GoTo HandleError

        InitRegistry()

        ' The "-beta" switch or the branding DialingHelpers value leaves the TAPI setting
        ' untouched. Otherwise a failed change is reported only when the tray icon has text.
        If InStr(Command(), "-beta", CompareMethod.Text) > 0 Or IsTrue(GetBrandingText("DialingHelpers", "0")) Then
        ElseIf SetTapi(IsTrue(xConfig.Value("TapiOn"))) = False Then
            If (gTrayMenu Is Nothing = False) AndAlso (Len(gTrayMenu.TrayIcon.Text) > 0) Then
                gTrayMenu.ShowHint("NoTapi", QT("Could not change <1> setting.", False, "TAPI") & " " & QT("You must be an 'Administrator' to do this."))
            End If
        End If

        If SetChrome(IsTrue(xConfig.Value("InternetOn"))) = False Then
            gTrayMenu.ShowHint("NoInternet", QT("Could not change <1> setting.", False, "Internet") & " " & QT("You must be an 'Administrator' to do this."))
        End If

        If SetFirefox(IsTrue(xConfig.Value("InternetOn"))) = False Then
            gTrayMenu.ShowHint("NoInternet", QT("Could not change <1> setting.", False, "Internet") & " " & QT("You must be an 'Administrator' to do this."))
        End If

        SetDialOptions(xConfig)

        StartDialing()

        Exit Sub
HandleError:
        DealError(Err.Description & "  @ UiSession.LoadDialing")
        Resume Next
    End Sub

    Public Sub LoadRecording(ByVal xConfig As dbPacket)
        '---------------------------------------------------------------------------------
        ' Sets up the recording settings
        '---------------------------------------------------------------------------------
        On Error GoTo HandleError

        SetRecOptions(xConfig)

        Exit Sub
HandleError:
        DealError(Err.Description & "  @ UiSession.LoadRecording")
        Resume Next
    End Sub


    ''' <summary>
    ''' Every step runs under On Error Resume Next, so a step that fails is skipped and the rest
    ''' still run. PreviewWidth is read before the NoRegistry check, so it is loaded even when
    ''' registry writing is turned off.
    ''' </summary>
    Public Sub InitRegistry()
        '---------------------------------------------------------------------------------
        ' Sets the following registry keys when client is started with logged on user's account
        '---------------------------------------------------------------------------------
        Dim hk As RegistryKey
        Dim hkUriKey As RegistryKey

        On Error Resume Next
        gPreviewWidth = My.Computer.Registry.GetValue("HKEY_LOCAL_MACHINE\Software\UC", "PreviewWidth", 0)

        If IsTrue(GetSetting("NoRegistry", "0")) Then
            Exit Sub
        End If

        ' ------------------------------------------------------------------
        ' Ensure that PhoneHelper can be found (used for URL handling)
        ' ------------------------------------------------------------------
        hk = My.Computer.Registry.CurrentUser.CreateSubKey("SOFTWARE\Microsoft\Windows\CurrentVersion\App Paths\PhoneHelper.exe")
        If hk Is Nothing = False Then
            hk.SetValue("", My.Application.Info.DirectoryPath & "\PhoneHelper.exe")
            hk.Close()
        End If

        ' The helper class key is created once with a new GUID and then left unchanged.
        hk = My.Computer.Registry.CurrentUser.OpenSubKey("Software\Classes\TorralioHelper")
        If hk Is Nothing Then
            hk = My.Computer.Registry.CurrentUser.CreateSubKey("Software\Classes\TorralioHelper")
            hk.SetValue("", GetGuid())
            hk.Close()
        End If

        ' Each scheme key gets an empty "URL Protocol" value, which marks it as a URL protocol,
        ' plus a command that wraps the link in a verb. Clicking tel:123 runs "PhoneHelper.exe
        ' Dial(tel:123)". The skype scheme uses DialUI, and the Hangup scheme uses Hangup.
        hkUriKey = My.Computer.Registry.CurrentUser.OpenSubKey("Software\Classes", True)
        If hkUriKey Is Nothing = False Then
            ' -----------------------------------------------------------------
            ' Dial 
            ' -----------------------------------------------------------------
            hk = hkUriKey.CreateSubKey("Dial")
            If hk Is Nothing = False Then
                hk.SetValue("URL Protocol", "")
                hk.Close()
            End If
            hk = hkUriKey.CreateSubKey("Dial\Shell\Open\Command")
            If hk Is Nothing = False Then
                hk.SetValue("", My.Application.Info.DirectoryPath & "\PhoneHelper.exe Dial(%1)")
                hk.Close()
            End If
            ' -----------------------------------------------------------------
            ' Dial from skype on PC
            ' -----------------------------------------------------------------
            hk = hkUriKey.CreateSubKey("skype")
            If hk Is Nothing = False Then
                hk.SetValue("URL Protocol", "")
                hk.Close()
            End If
            hk = hkUriKey.CreateSubKey("skype\Shell\Open\Command")
            If hk Is Nothing = False Then
                hk.SetValue("", My.Application.Info.DirectoryPath & "\PhoneHelper.exe DialUI(%1)")
                hk.Close()
            End If
            ' -----------------------------------------------------------------
            ' CallTo 
            ' -----------------------------------------------------------------
            hk = hkUriKey.CreateSubKey("CallTo")
            If hk Is Nothing = False Then
                hk.SetValue("URL Protocol", "")
                hk.Close()
            End If
            hk = hkUriKey.CreateSubKey("CallTo\Shell\Open\Command")
            If hk Is Nothing = False Then
                hk.SetValue("", My.Application.Info.DirectoryPath & "\PhoneHelper.exe Dial(%1)")
                hk.Close()
            End If
            ' -----------------------------------------------------------------
            ' Tel
            ' -----------------------------------------------------------------
            hk = hkUriKey.CreateSubKey("Tel")
            If hk Is Nothing = False Then
                hk.SetValue("URL Protocol", "")
                hk.Close()
            End If
            hk = hkUriKey.CreateSubKey("Tel\Shell\Open\Command")
            If hk Is Nothing = False Then
                hk.SetValue("", My.Application.Info.DirectoryPath & "\PhoneHelper.exe Dial(%1)")
                hk.Close()
            End If
            ' -----------------------------------------------------------------
            ' Hangup 
            ' -----------------------------------------------------------------
            hk = hkUriKey.CreateSubKey("Hangup")
            If hk Is Nothing = False Then
                hk.SetValue("URL Protocol", "")
                hk.Close()
            End If
            hk = hkUriKey.CreateSubKey("Hangup\Shell\Open\Command")
            If hk Is Nothing = False Then
                hk.SetValue("", My.Application.Info.DirectoryPath & "\PhoneHelper.exe Hangup(%1)")
                hk.Close()
            End If

            hkUriKey.Close()
        End If

        ' ---------------------------------------------------------
        ' Make sure the directory exists so that you can put in a smart tag
        ' ---------------------------------------------------------
        Dim sDirName As String = Environment.GetFolderPath(Environment.SpecialFolder.ProgramFiles) & "\Common Files\microsoft shared\Smart Tag\LISTS"

        System.IO.Directory.CreateDirectory(sDirName)
    End Sub


    Public ReadOnly Property Device() As Device
        Get
            Return gDevice
        End Get
    End Property

    ''' <summary>
    ''' Normalises the value from its first four letters, upper-cased and trimmed. "Busy on a call"
    ''' becomes BUSY, "avail" becomes AVAILABLE, and unknown or empty text becomes AVAILABLE. Text
    ''' starting with "OUT" or "MEET" passes through unchanged and in its original case, so "Out of
    ''' office" is kept as given. The result is sent to the shared device and saved as
    ''' User\ActiveProfile.
    ''' </summary>
    Public Sub SetAvailability(ByVal sAvailability As String)
        On Error GoTo HandleError

        Select Case Trim(Left(UCase(sAvailability), 4))
            Case "BUSY"
                sAvailability = "BUSY"
            Case "AWAY"
                sAvailability = "AWAY"
            Case "AVAI"
                sAvailability = "AVAILABLE"
            Case "BREA"
                sAvailability = "BREAK"
            Case "IDLE"
                sAvailability = "IDLE"
            Case "UNAV"
                sAvailability = "UNAVAILABLE"
            Case "HOLI"
                sAvailability = "HOLIDAY"
            Case "NOTW"
                sAvailability = "NOTWORKTIME"
            Case "TRAV"
                sAvailability = "TRAVELING"
            Case "WEBI"
                sAvailability = "WEBINAR"
            Case "NONE"
                sAvailability = "NONE"
            Case "OUT"
            Case "MEET"
            Case Else
                sAvailability = "AVAILABLE"
        End Select

        devCommon.SetProperty("Availability", sAvailability)

        ' ------------------------------------------------------------------
        ' Remember the last profile used
        ' ------------------------------------------------------------------
        SaveSetting("User\ActiveProfile", sAvailability)

        Exit Sub
HandleError:
        DealError(Err.Description & "  @  UiSession.SetAvailability")
        Resume Next
    End Sub

    ''' <summary>
    ''' The absence text is set on the device before the availability, so the device already has it
    ''' when the new availability arrives.
    ''' </summary>
    Public Sub SetAvailability(ByVal sAvailability As String, ByVal sMessage As String, ByVal dUntil As Date)
        On Error GoTo HandleError

        gDevice.SetProperty("AbsenceText", sMessage)

        SetAvailability(sAvailability)

        Exit Sub
HandleError:
        DealError(Err.Description & "  @  UiSession.SetAvailability2")
        Resume Next
    End Sub
    ''' <summary>
    ''' Builds a presence icon from up to four layers and caches it by state. Forwarding takes
    ''' precedence over DND: a forward value other than empty or OFF shows forwarding even when DND
    ''' is on. The key folds DND into the forward part, for example "User-ONLINE-I-DND-BUSY-0".
    ''' </summary>
    Public Function PeerPicture(ByVal sType As String, ByVal sState As String, ByVal sAvailability As String, ByVal sDirection As String, ByVal sForward As String, ByVal sDnd As String, ByVal sOpenUser As String) As Bitmap
        Dim g As Graphics
        Dim bPic As Bitmap = Nothing
        Dim biForward As Bitmap
        Dim biAvailability As Bitmap
        Dim bmInternalImage As Bitmap
        Dim bmEntityImage As Bitmap
        Dim sKey As String

        On Error GoTo HandleError

        If Len(sDnd) = 0 Then sDnd = "OFF"

        If Len(sForward) > 0 And UCase(sForward) <> "OFF" Then
            sForward = "ON"
        ElseIf IsTrue(sDnd) Then
            sForward = "DND"
        Else
            sForward = "OFF"
        End If

        sKey = sType & "-" & sState & "-" & sDirection & "-" & sForward & "-" & sAvailability & "-" & sOpenUser
        If PeerPics.TryGetValue(sKey, bPic) Then
            Return bPic
        End If

        ' ------------------------------------------------------------------
        ' Get the images
        ' ------------------------------------------------------------------
        bmEntityImage = CType(EntityPicture(sType, sState), Bitmap)

        ' EntityPicture is called without a size, so unrecognised types get the small circle set.
        ' Direction is matched exactly and case-sensitively here, unlike in EntityPicture, so
        ' "TRAY" falls through to the blank image.
        Select Case sDirection
            Case "I"
                bmInternalImage = My.Resources.CallI
            Case "O"
                bmInternalImage = My.Resources.CallO
            Case "N"
                bmInternalImage = My.Resources.CallN
            Case Else
                bmInternalImage = CType(resBlank, Bitmap)
        End Select

        Select Case UCase(sAvailability)
            Case "AWAY"
                biAvailability = My.Resources.AvailabilityAway16
            Case "BUSY"
                biAvailability = My.Resources.AvailabilityBusy16
            Case "BREAK"
                biAvailability = My.Resources.AvailabilityBreak16
            Case "HOLIDAY"
                biAvailability = My.Resources.AvailabilityHoliday16
            Case "IDLE"
                biAvailability = My.Resources.AvailabilityIdle16
            Case "NOTWORKTIME"
                biAvailability = My.Resources.AvailabilityNotworktime16
            Case "TRAVELING"
                biAvailability = My.Resources.AvailabilityTraveling16
            Case "UNAVAILABLE"
                biAvailability = My.Resources.AvailabilityUnavailable16
            Case "WEBINAR"
                biAvailability = My.Resources.AvailabilityWebinar16
            Case "AVAILABLE"
                biAvailability = CType(resBlank, Bitmap)
            Case "NONE"
                biAvailability = CType(resBlank, Bitmap)
            Case Else
                biAvailability = CType(resBlank, Bitmap)
        End Select

        If sForward = "DND" Then
            biForward = My.Resources.Dnd16
        ElseIf sForward = "ON" Then
            biForward = My.Resources.ForwardAll16
        Else
            biForward = CType(resBlank, Bitmap)
        End If


        ' The "TRAY" direction selects the 16x16 layout. Every other direction uses 32x20, which
        ' leaves room on the left for the expander glyph.
        If sDirection = "TRAY" Then
            '
            ' Tray
            '
            bPic = New Bitmap(16, 16)
            ' Copying the entity image's resolution stops GDI+ from rescaling the DrawImage calls
            ' that pass no size.
            bPic.SetResolution(bmEntityImage.HorizontalResolution, bmEntityImage.VerticalResolution)
            g = Graphics.FromImage(bPic)

            g.DrawImage(bmEntityImage, 0, 0, 16, 16)
            g.DrawImage(bmInternalImage, -2, 2)
            g.DrawImage(biAvailability, 2, -2, 16, 16)
            g.DrawImage(biForward, -2, 7)
        Else
            '
            ' Hint and Lync
            '
            bPic = New Bitmap(32, 20)
            bPic.SetResolution(bmEntityImage.HorizontalResolution, bmEntityImage.VerticalResolution)
            g = Graphics.FromImage(bPic)

            g.DrawImage(bmEntityImage, 7, 0)
            ' sOpenUser "0" draws a plus, "1" a minus, "3" a list line, and "2" draws nothing.
            Select Case sOpenUser
                Case "0"
                    g.DrawImage(My.Resources.Plus6, 3, 6, 6, 6)
                Case "1"
                    g.DrawImage(My.Resources.Minus6, 3, 6, 6, 6)
                Case "2"
                    ' draw nothing
                Case "3"
                    g.DrawImage(My.Resources.ListLine, 5, 2, 3, 9)
            End Select
            g.DrawImage(bmInternalImage, 4, 4)
            g.DrawImage(biAvailability, 16, 0, 16, 16)
            g.DrawImage(biForward, 6, 10)
        End If
        g.Dispose()

        PeerPics.Add(sKey, bPic)

        Return bPic

        Exit Function
HandleError:
        DealError(Err.Description & " @ PresenceList.PeerPicture")
        Resume Next
    End Function
    ''' <summary>
    ''' On first use, wraps the child in an frmOuter frame. The frame becomes the child's owner, and
    ''' the child's magenta background becomes transparent so that the frame shows through. Later
    ''' calls find the frame through Owner. The frame then takes the child's position and size.
    ''' </summary>
    Public Sub ShowBrandedForm(_ChildForm As Form, sImage As String, bResizeable As Boolean)
        On Error GoTo HandleError

        Dim bVisible As Boolean = _ChildForm.TopMost
        Dim frm As frmOuter

        With _ChildForm
            If _ChildForm.Owner Is Nothing Then
                frm = New frmOuter
                frm.Initialize(_ChildForm, sImage, bResizeable)

                _ChildForm.BackColor = Color.Magenta
                _ChildForm.TransparencyKey = Color.Magenta
                _ChildForm.Show(frm)
            Else
                ' The owner is cast to frmOuter, so a child owned by any other form type ends up
                ' in the error handler.
                frm = CType(.Owner, frmOuter)
            End If

            frm.Location = .Location
            frm.Size = .Size

            frm.m_Visible = True
            ' Setting TopMost to True and then back to its earlier value lifts the child to the
            ' front without changing its lasting TopMost setting.
            _ChildForm.TopMost = True
            _ChildForm.TopMost = bVisible
        End With
        On Error Resume Next
        frm.Show()

        Exit Sub
HandleError:
        DealError(Err.Description & "  @  UCClientUi.ShowBrandedForm")
        Resume Next
    End Sub

    ''' <summary>
    ''' Works like the name overload, but takes a bitmap (blank when Nothing). On the first wrap it
    ''' applies the translator's right-to-left layout. It centres the frame on the primary screen
    ''' when the start position is CenterScreen.
    ''' </summary>
    Public Sub ShowBrandedForm(_ChildForm As Form, iImage As Bitmap, bResizeable As Boolean)
        On Error GoTo HandleError

        Dim frm As frmOuter

        If iImage Is Nothing Then iImage = CType(resBlank, Bitmap)

        If _ChildForm.Owner Is Nothing Then
            _ChildForm.RightToLeft = gTranslate.RightToLeft
            _ChildForm.RightToLeftLayout = CBool(gTranslate.RightToLeft)
            frm = New frmOuter
            frm.Initialize(_ChildForm, iImage, bResizeable)

            ' Turning ShowInTaskbar off and on again re-applies it once the frame has been
            ' attached.
            If _ChildForm.ShowInTaskbar Then
                _ChildForm.ShowInTaskbar = False
                _ChildForm.ShowInTaskbar = True
            End If
        Else
            frm = CType(_ChildForm.Owner, frmOuter)
        End If

        ' m_Moving stays False while the frame is placed over the child being shown, and is set to
        ' True once the frame matches it.
        frm.m_Moving = False
        _ChildForm.Show(frm)
        frm.Location = _ChildForm.Location
        frm.Size = _ChildForm.Size
        frm.m_Moving = True

        ' Centres within the primary screen's working area; for example, a 1920x1040 area and a
        ' 400x300 frame give (760, 370).
        If frm.StartPosition = FormStartPosition.CenterScreen Then
            frm.Location = New Point(
                    (Screen.PrimaryScreen.WorkingArea.Width / 2) - (frm.Size.Width / 2),
                    (Screen.PrimaryScreen.WorkingArea.Height / 2) - (frm.Size.Height / 2))
        End If

        frm.m_Visible = True
        frm.m_Visible = True
        frm.Show()

        Exit Sub
HandleError:
        DealError(Err.Description & "  @  UCClientUi.ShowBrandedForm")
        Resume Next
    End Sub

    ''' <summary>
    ''' Marks the frame as not visible and hides it, then hides the child. A child without an owner
    ''' frame is simply hidden.
    ''' </summary>
    Public Sub HideBrandedForm(_ChildForm As Form)
        On Error GoTo HandleError

        With _ChildForm
            Dim frm As frmOuter

            frm = CType(.Owner, frmOuter)

            If Not frm Is Nothing Then
                frm.m_Visible = False
                frm.Hide()
            End If

            _ChildForm.Hide()
        End With

        Exit Sub
HandleError:
        DealError(Err.Description & "  @  UCClientUi.HideBrandedForm")
        Resume Next
    End Sub

    ''' <summary>
    ''' Shows the child's frame again, with its bottom-right side element visible and m_Moving on.
    ''' The child itself is not touched.
    ''' </summary>
    Public Sub ShowOwnerForm(_ChildForm As Form)
        On Error GoTo HandleError

        Dim frm As frmOuter

        frm = CType(_ChildForm.Owner, frmOuter)
        If Not frm Is Nothing Then
            frm.m_Moving = True
            frm.SideBR.Visible = True
            frm.m_Visible = True
            frm.Show()
        End If

        Exit Sub
HandleError:
        DealError(Err.Description & "  @  UCClientUi.ShowOwnerForm")
        Resume Next
    End Sub

    ''' <summary>
    ''' Reverse of ShowOwnerForm: hides only the frame and leaves the child as it is.
    ''' </summary>
    Public Sub HideOwnerForm(_ChildForm As Form)
        On Error GoTo HandleError

        Dim frm As frmOuter

        frm = CType(_ChildForm.Owner, frmOuter)
        If Not frm Is Nothing Then
            frm.m_Moving = False
            frm.SideBR.Visible = False
            frm.m_Visible = False
            frm.Hide()
        End If

        Exit Sub
HandleError:
        DealError(Err.Description & "  @  UCClientUi.HideOwnerForm")
        Resume Next
    End Sub

    ''' <summary>
    ''' Parses an action string with GetParam and runs it on the device named by DeviceId, or on
    ''' gDevice when that id isn't found. CREATECONTACT passes Tel, Name and the Town with its
    ''' parentheses removed, so "(Leeds)" becomes "Leeds". Every other action passes only AddTel. An
    ''' empty string does nothing.
    ''' </summary>
    Friend Sub DeviceAction(ByVal sAction As String)
        Dim sDeviceId As String
        Dim xDevice As Interfaces.IDeviceContacts
        Dim xOptions As dbPacket
        Dim sCommand As String

        On Error GoTo HandleError

        If Len(sAction) = 0 Then Exit Sub

        sDeviceId = GetParam(sAction, "DeviceId")

        xDevice = AccountManagementGlobal.GetDevice(sDeviceId)
        If xDevice Is Nothing Then xDevice = gDevice

        sCommand = GetParam(sAction, "Action")
        If UCase(sCommand) = "CREATECONTACT" Then
            xOptions = New dbPacket
            xOptions.Value("Tel") = GetParam(sAction, "Tel")
            xOptions.Value("Name") = GetParam(sAction, "Name")

            xOptions.Value("Location\Area\Name") = Replace(Replace(GetParam(sAction, "Town"), ")", ""), "(", "")

            xDevice.DoAction(GetParam(sAction, "Action"), GetParam(sAction, "ContactId"), xOptions)
        Else
            xOptions = New dbPacket
            xOptions.Value("AddTel") = GetParam(sAction, "AddTel")

            xDevice.DoAction(GetParam(sAction, "Action"), GetParam(sAction, "ContactId"), xOptions)
        End If

        Exit Sub
HandleError:
        DealError(Err.Description & "  @  CallHistory.DeviceAction")
        Resume Next
    End Sub

    ''' <summary>
    ''' Reads Key=value, ignoring case, from a comma-separated string such as
    ''' "Contact(42,ClassType=CE,ForeignId=9)"; ForeignId gives "9" once the trailing ")" is
    ''' stripped. The key text is appended to the searched string, so a missing key is found past
    ''' the end and gives "". The first occurrence anywhere wins, so an earlier key ending in the
    ''' same text, such as AddTel before Tel, is the one read.
    ''' </summary>
    Public Function GetParam(ByVal sAction As String, ByVal sName As String) As String
        ' parameters are separated by comma
        On Error GoTo HandleError

        GetParam = Mid(sAction, InStr(sAction & sName & "=", sName & "=", CompareMethod.Text) + Len(sName) + 1)
        GetParam = Left(GetParam, InStr(GetParam & ",", ",") - 1)
        If Right("." & GetParam, 1) = ")" Then GetParam = Left(GetParam, Len(GetParam) - 1)

        Exit Function
HandleError:
        DealError(Err.Description & "  @  UCClientUI.GetParam")
        Resume Next
    End Function

    ''' <summary>
    ''' Handles server events. DISCONNECTED reloads the settings and queues Initialize_Async with
    ''' the last combined settings, unless no product is set or m_NoRetry has stopped retries.
    ''' SETTINGSCHANGE merges the pushed user settings. PACKAGEREQUEST announces packages and
    ''' downloads them in the background. POLICYCHANGE and all other events are ignored.
    ''' </summary>
    Private Sub gSession_AsyncEvent(sEventCategory As String, sEventName As String, xPacket As dbPacket) Handles gSession.AsyncEvent
        Dim xPackage As dbPacket
        Dim sInfo As String
        Dim sChanges As String


        On Error GoTo HandleError

        Select Case UCase(sEventName)
            Case "DISCONNECTED" ' server has been stopped...
                If (Len(m_ProductName) > 0) And Not m_NoRetry Then
                    Common.LoadSettings(m_ProductName)
                    ThreadPool.QueueUserWorkItem(AddressOf Initialize_Async, xCombinedSettings)
                End If

            Case "POLICYCHANGE"
                ' -----------------------------------------------------
                ' A policy has been changed, do nothing special
                ' -----------------------------------------------------
            Case "SETTINGSCHANGE"
                ' -----------------------------------------------------
                ' A setting has been changed, change it now
                ' -----------------------------------------------------
                If xUserSettings.InnerXml = xPacket.InnerXml Then
                    Exit Sub
                End If

                ' An identical packet has already been ignored above. ActiveProfile, Username and
                ' Password are blanked in the pushed packet before the merge. Merge returns the
                ' changes, and the balloon appears only when there are some.
                xPacket.Value("ActiveProfile") = ""
                xPacket.Value("Username") = ""
                xPacket.Value("Password") = ""
                sChanges = xUserSettings.Merge(xPacket, False)

                If (Len(sChanges) > 0) AndAlso gTrayMenu IsNot Nothing Then
                    gTrayMenu.TrayIcon.Tag = ""
                    gTrayMenu.TrayIcon.ShowBalloonTip(BalloonTimeOut, gAppDisplayName,
                                                      QT("New settings have been applied."),
                                                      ToolTipIcon.Info)
                End If

                SaveSetting("", "")

            Case "PACKAGEREQUEST"
                ' --------------------------------------------------
                ' Tell the user what is being downloaded
                ' --------------------------------------------------
                sInfo = ""
                ' Each line reads "<Name> <Version> (<Size>)" under a translated heading. With no
                ' packages, nothing is shown or downloaded.
                For Each xPackage In xPacket.SubPackets
                    sInfo &= vbCrLf & xPackage.Value("Name") & " " & xPackage.Value("Version") & " (" & xPackage.Value("Size") & ")"
                Next

                If Len(sInfo) > 0 Then
                    sInfo = QT("Your administrator has requested that you receive the software packages listed below. They are being downloaded in the background.") & vbCrLf & sInfo

                    gTrayMenu.TrayIcon.Tag = ""
                    gTrayMenu.TrayIcon.ShowBalloonTip(BalloonTimeOut, gAppDisplayName, sInfo, ToolTipIcon.Info)

                    ThreadPool.QueueUserWorkItem(AddressOf DownloadPackages, xPacket)
                End If

        End Select

        Exit Sub
HandleError:
        DealError(Err.Description & "  @  modTelephony.gSession_AsyncEvent")
        Resume Next
    End Sub

    ''' <summary>
    ''' Finds a cached contact by telephone number. ContactCacheUpdate stores numbers as digits only
    ''' and the lookup normalises the same way, so formatting differences don't matter. The row's
    ''' Settings becomes the packet, or an empty "Data" packet when it can't be read, and the row's
    ''' DisplayName is copied onto it. No row, no number or no cache gives Nothing.
    ''' </summary>
    Friend Function ContactCacheGet(sTel As String) As dbPacket
        On Error GoTo HandleError

        Dim dbCmd As OleDbCommand
        Dim dbRead As OleDbDataReader

        If Len(sTel) = 0 Then Return Nothing
        If gContactCache Is Nothing Then Return Nothing

        ' The shared connection is locked for the whole query, so calls from different threads
        ' don't overlap.
        SyncLock gContactCache
            dbCmd = New OleDbCommand("select * from [Cache] where [Telephone] = @Telephone", gContactCache)
            dbCmd.Parameters.AddWithValue("@Telephone", DigitsOnly(sTel))

            dbRead = dbCmd.ExecuteReader

            If dbRead Is Nothing Then
                dbCmd.Dispose()

                Return Nothing
            End If

            If dbRead.Read Then
                Dim xContact As dbPacket

                xContact = UCDatabase.StringToPacket(CStr(dbRead("Settings")))
                If xContact Is Nothing OrElse Not xContact.Valid() Then xContact = New dbPacket("Data")
                xContact.Value("DisplayName") = dbRead("DisplayName")

                ContactCacheGet = xContact
            End If
            dbRead.Close()
        End SyncLock

        dbCmd.Dispose()

        Exit Function
HandleError:
        DealError(Err.Description & "  @  UCClientUi.ContactCacheGet")
        Resume Next
    End Function

    ''' <summary>
    ''' Stores a contact under its number, but only when it has a Data subpacket, a number and a
    ''' display name. The number is cut at the first "[", so "0123 456[Work]" is keyed on the digits
    ''' of "0123 456". The display name is cut to 40 characters, and Settings holds the XML of the
    ''' Data subpacket.
    ''' </summary>
    Public Sub ContactCacheUpdate(xContact As dbPacket)
        Dim xSetting As dbPacket
        Dim sTel As String
        Dim sDisplay As String
        Dim dbCmd As OleDbCommand
        Dim i As Integer

        On Error GoTo HandleError

        If xContact Is Nothing Then Exit Sub
        If Not xContact.HasSubPacket("Data") Then Exit Sub

        xSetting = xContact.SubPacket("Data", False)

        sTel = xContact.Value("Tel")
        sTel = Left(sTel, InStr(sTel & "[", "[") - 1)
        sTel = DigitsOnly(sTel)

        sDisplay = xContact.Value("DisplayName")

        If Len(sTel) = 0 Or Len(sDisplay) = 0 Then Exit Sub

        SyncLock gContactCache
            ' Tries an update first and inserts only when no row matched. OleDb binds parameters
            ' by position, so each command adds them in the order they appear in its SQL.
            dbCmd = New OleDbCommand("update [Cache] set [Added]=@Added, [DisplayName]=@DisplayName, [Settings]=@Settings where [Telephone] = @Telephone", gContactCache)
            dbCmd.Parameters.AddWithValue("@Added", Now.ToString)
            dbCmd.Parameters.AddWithValue("@DisplayName", Left(sDisplay, 40))
            dbCmd.Parameters.AddWithValue("@Settings", xSetting.OuterXml)
            dbCmd.Parameters.AddWithValue("@Telephone", sTel)

            i = dbCmd.ExecuteNonQuery

            If i = 0 Then
                dbCmd.Dispose()

                dbCmd = New OleDbCommand("insert into [Cache] ([Added], [Telephone], [DisplayName], [Settings]) values (@Added, @Telephone, @DisplayName, @Settings)", gContactCache)
                dbCmd.Parameters.AddWithValue("@Added", Now.ToString)
                dbCmd.Parameters.AddWithValue("@Telephone", sTel)
                dbCmd.Parameters.AddWithValue("@DisplayName", Left(sDisplay, 40))
                dbCmd.Parameters.AddWithValue("@Settings", xSetting.OuterXml)

                i = dbCmd.ExecuteNonQuery
            End If
            dbCmd.Dispose()
        End SyncLock

        Exit Sub
HandleError:
        DealError(Err.Description & "  @  UCClientUi.ContactCacheUpdate")
        Resume Next
    End Sub

    ''' <summary>
    ''' The sentinel date tested here clears the whole cache; any other date deletes the entries
    ''' added before it.
    ''' </summary>
    Public Sub ContactCacheClear(ByVal dBefore As Date)
        Dim dbCmd As OleDbCommand

        On Error GoTo HandleError

        If gContactCache Is Nothing Then Exit Sub

        If dBefore = CDate("01/01/01") Then
            dbCmd = New OleDbCommand("delete from Cache where Added < #2099/12/31#", gContactCache)
        Else
            dbCmd = New OleDbCommand("delete from Cache where Added<@Date", gContactCache)
            dbCmd.Parameters.AddWithValue("@Date", dBefore.ToString)
        End If

        Dim i As Integer = dbCmd.ExecuteNonQuery
        dbCmd.Dispose()

        Exit Sub
HandleError:
        DealError(Err.Description & "  @  UCClientUi.ContactCacheClear")
        Resume Next
    End Sub

    ''' <summary>
    ''' Handles each package in turn after a three-second pause. It downloads the package into the
    ''' Packages folder under local application data, unpacks it, writes Update.txt, records
    ''' InstalledDate on the server, then starts the updater and quits.
    ''' </summary>
    Private Sub DownloadPackages(ByVal state As Object)
        Dim xResult As dbResult
        Dim xPackage As dbPacket
        Dim sFilename As String
        Dim sUpdFile As String
        Dim sDefFile As String
        Dim xValues As dbValues = New dbValues

        On Error GoTo HandleError


        For Each xPackage In CType(state, dbPacket).SubPackets
            Thread.Sleep(3000)

            sFilename = xPackage.Value("Filename")

            System.IO.Directory.CreateDirectory(Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData) & "\" & gAppName & "\Packages")
            sUpdFile = Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData) & "\" & gAppName & "\Packages\" & sFilename

            ' A file name that resolves outside the Packages folder, such as "..\x.pkg", is
            ' skipped without being downloaded.
            If Not PathWithin(Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData) & "\" & gAppName & "\Packages", sUpdFile) Then Continue For

            xResult = gSession.DownloadFile(sFilename, "")
            gTrayMenu.TrayIcon.Tag = ""

            If xResult.Success Then
                My.Computer.FileSystem.WriteAllBytes(sUpdFile, xResult.Packet.SubPacket("Data", False).Data, False)

                gTrayMenu.TrayIcon.ShowBalloonTip(BalloonTimeOut,
                                                  gAppDisplayName,
                                                  QT("Download complete") & ": " & sFilename,
                                                  ToolTipIcon.Info)

                DecompressFiles(sUpdFile, xPackage)

                ' Update.txt holds a single line of semicolon-separated settings. SourcePath is
                ' the package path minus its four-character extension, so "Tools.pkg" gives the
                ' Tools folder that DecompressFiles created. The line then holds DestinationPath,
                ' Run (the application's exe by default), Sleep (4000 by default) and RenameFiles
                ' ("1" by default).
                sDefFile = "SourcePath=" & Left(sUpdFile, Len(sUpdFile) - 4) & ";"
                sDefFile &= "DestinationPath=" & My.Application.Info.DirectoryPath & ";"
                sDefFile &= "Run=" & xPackage.Value("Run", My.Application.Info.AssemblyName & ".exe") & ";"
                sDefFile &= "Sleep=" & xPackage.Value("Sleep", 4000) & ";"
                sDefFile &= "RenameFiles=" & xPackage.Value("Rename", "1") & ";"

                sUpdFile = Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData) & "\" & gAppName & "\Packages\" & Replace(sFilename, ".pkg", "", 1, -1, CompareMethod.Text) & "\Update.txt"
                My.Computer.FileSystem.WriteAllText(sUpdFile, sDefFile, False, System.Text.Encoding.ASCII)

                xValues.Value("InstalledDate") = Now
                gSession.dbSet("linkComputerPackage", New dbFilter("Id", xPackage.Id), xValues, Nothing, "IGNORE")

                ' Once the updater has started, the tray icon is hidden and Quit is raised, so
                ' this instance ends while the update runs.
                xResult = RunUpdate(xPackage.Value("UpdateExe", "$Update.exe"), sUpdFile)
                If xResult.Success Then
                    gTrayMenu.HideTrayIcon()

                    gTrayMenu.RaiseAction("Quit", Nothing)
                Else
                    gTrayMenu.TrayIcon.ShowBalloonTip(BalloonTimeOut,
                                                      gAppDisplayName,
                                                      QT("Update failed") & ": " & xResult.ErrorText,
                                                      ToolTipIcon.Info)
                End If
            Else
                ' NOTAVAILABLE records InstalledDate, so, as the message says, the download is not
                ' attempted again. Time-outs and other failures record nothing, and the message
                ' says the download will be retried.
                If xResult.ErrorCode = "NOTAVAILABLE" Then
                    gTrayMenu.TrayIcon.ShowBalloonTip(BalloonTimeOut,
                                                      gAppDisplayName,
                                                      QT("Download failed. The download will not be reattempted."),
                                                      ToolTipIcon.Info)

                    xValues.Value("InstalledDate") = Now
                    gSession.dbSet("linkComputerPackage", New dbFilter("Id", xPackage.Id), xValues, Nothing, "IGNORE")
                ElseIf xResult.ErrorCode = "TIMEOUT" Then
                    gTrayMenu.TrayIcon.ShowBalloonTip(BalloonTimeOut,
                                                      gAppDisplayName,
                                                      QT("Download timed out") & ": " & sFilename & ". " & QT("The download will be reattempted later."),
                                                      ToolTipIcon.Info)
                Else
                    gTrayMenu.TrayIcon.ShowBalloonTip(BalloonTimeOut,
                                                      gAppDisplayName,
                                                      QT("Download failed") & ": " & sFilename & ". " & QT("The download will be reattempted later.") & vbCrLf & vbCrLf & QT(xResult.ErrorText),
                                                      ToolTipIcon.Info)
                End If
            End If
        Next xPackage

        Exit Sub
HandleError:
        DealError(Err.Description & "  @  modTelephony.DownloadPackages")
        Resume Next
    End Sub

    ''' <summary>
    ''' The package is a gzip-compressed XML document. It is inflated into a .tmp file and parsed,
    ''' then both the package and the .tmp file are deleted. Each child of Files is written into a
    ''' folder named after the package without ".pkg", using the element name as the file name and
    ''' its base64 text as the content.
    ''' </summary>
    Private Sub DecompressFiles(ByVal sPackageFile As String, ByVal xPacket As dbPacket)
        ' ---------------------------------------------------------------------
        ' Decompress a zip file into the streaming format 
        ' ---------------------------------------------------------------------
        Dim xFile As dbPacket
        Dim xFiles As dbPacket         ' All the files in the package
        Dim bInfo(0) As Byte         ' byte array to store the compressed data
        Dim fsIn As FileStream
        Dim sourceStream As GZipStream
        Dim chunksRead As Integer
        Dim sFilename As String

        On Error GoTo HandleError

        ' -------------------------------------------------------
        ' Decompress the file
        ' -------------------------------------------------------
        fsIn = New FileStream(sPackageFile, FileMode.Open, FileAccess.Read, FileShare.Read)
        sourceStream = New GZipStream(fsIn, CompressionMode.Decompress, False)

        chunksRead = 1

        If File.Exists(sPackageFile & ".tmp") Then Kill(sPackageFile & ".tmp")

        Do While (chunksRead > 0)
            ' The buffer is re-created each round because the previous round shrank it, and each
            ' read leaves 100 bytes spare. A read of 0 resizes the buffer to an empty array, which
            ' appends nothing and ends the loop.
            ReDim bInfo(15000000)
            chunksRead = 0

            ' ---------------------------------------------------------------------------------------
            ' Note: reading a zero chunk terminates the connection on a web server
            ' ---------------------------------------------------------------------------------------
            chunksRead = sourceStream.Read(bInfo, 0, (bInfo.Length - 100))

            ReDim Preserve bInfo(chunksRead - 1)

            My.Computer.FileSystem.WriteAllBytes(sPackageFile & ".tmp", bInfo, True)
        Loop

        ' ---------------------------------------------------------
        ' Tidy up
        ' ---------------------------------------------------------
        sourceStream.Close()
        fsIn.Close()

        ' -----------------------------------------------------------
        ' Now load the compressed file and take out the files
        ' -----------------------------------------------------------
        Dim xDoc As New Xml.XmlDocument
        xDoc.Load(sPackageFile & ".tmp")
        xFiles = New dbPacket(xDoc.DocumentElement)
        Kill(sPackageFile)
        Kill(sPackageFile & ".tmp")

        sPackageFile = Replace(sPackageFile, ".pkg", "", 1, -1, CompareMethod.Text)
        System.IO.Directory.CreateDirectory(sPackageFile)

        For Each xFile In xFiles.SubPacket("Files", False).SubPackets
            sFilename = sPackageFile & "\" & xFile.Name
            ' Names that resolve outside the package folder are skipped.
            If Not PathWithin(sPackageFile, sFilename) Then Continue For
            bInfo = Convert.FromBase64String(xFile.InnerText)
            My.Computer.FileSystem.WriteAllBytes(sFilename, bInfo, False)
        Next xFile

        ' ------------------------------------------------------
        ' Append everything not a file to the update package
        ' e.g. addins, devices, etc.
        ' ------------------------------------------------------
        Dim xSubPacket As dbPacket

        ' Every top-level element except Files is appended to xPacket, unless xPacket already has
        ' a value of that name, so values sent with the package request take precedence.
        For Each xSubPacket In xFiles.SubPackets
            ' ----------------------------------------------
            ' Don't expand the files
            ' ----------------------------------------------
            If UCase(xSubPacket.Name) = "FILES" Then Continue For

            ' ----------------------------------------------
            ' And don't override anything
            ' ----------------------------------------------
            If xPacket.HasValue(xSubPacket.Name) Then Continue For

            ' ----------------------------------------------
            ' Append the subpacket to the deployment package
            ' ----------------------------------------------
            xPacket.Append(xSubPacket.Clone(""))
        Next xSubPacket


        Exit Sub
HandleError:
        DealError(Err.Description & "  @  modTelephony.DecompressFiles")
        Resume Next
    End Sub

    ''' <summary>
    ''' sUpdFile is the package's UpdateExe value and sDefFile is the path of Update.txt.
    ''' "$Update.exe" copies PhoneHelper.exe from the application folder to UpdateSetup.exe beside
    ''' Update.txt, replacing any old copy, and runs that copy. Any other name is taken from beside
    ''' Update.txt and must stay inside that folder. The program is started with "Update(&lt;path of
    ''' Update.txt&gt;)".
    ''' </summary>
    Private Function RunUpdate(ByVal sUpdFile As String, ByVal sDefFile As String) As dbResult
        On Error GoTo HandleError


        ' ------------------------------------------------------------------------------
        ' Set defaults if necessary
        ' ------------------------------------------------------------------------------
        If Len(sUpdFile & sDefFile) = 0 Then
            ' With both names empty, the later lookup becomes "PhoneHelper.EXE", resolved against
            ' the current directory.
            sDefFile = "PhoneHelper.EXE"
        End If

        If UCase(sUpdFile) = "$UPDATE.EXE" Then
            sUpdFile = Replace(sDefFile, "Update.txt", "UpdateSetup.exe") & ""

            If Not File.Exists(My.Application.Info.DirectoryPath & "\PhoneHelper.exe") Then
                Return New dbResult("FAILURE", "NOTAVAILABLE", "Could not find PhoneHelper.exe")
            End If

            ' ------------------------------------------------------------------------------
            ' The update is a copy update
            ' ------------------------------------------------------------------------------
            If File.Exists(sUpdFile) Then
                Kill(sUpdFile)
            End If

            FileCopy(My.Application.Info.DirectoryPath & "\PhoneHelper.exe", sUpdFile)
        Else
            ' For example, "Setup.exe" with ...\Tools\Update.txt gives ...\Tools\Setup.exe.
            sUpdFile = Replace(sDefFile, "Update.txt", sUpdFile) & ""

            Dim sDefDir As String = Path.GetDirectoryName(sDefFile)
            If Len(sDefDir) > 0 AndAlso Not PathWithin(sDefDir, sUpdFile) Then
                Return New dbResult("FAILURE", "NOTAVAILABLE", "Could not find " & sUpdFile)
            End If
        End If

        If Not File.Exists(sUpdFile) Then
            Return New dbResult("FAILURE", "NOTAVAILABLE", "Could not find " & sUpdFile)
        End If

        ' ------------------------------------------------------------------------------
        ' Execute it
        ' ------------------------------------------------------------------------------
        Process.Start(sUpdFile, "Update(" & sDefFile & ")")

        Return New dbResult("SUCCESS")

        Exit Function
HandleError:
        DealError(Err.Description & "  @  modTelephony.RunUpdate")
        Resume Next
    End Function

    ''' <summary>
    ''' Normalises both paths, which resolves ".." parts, and puts a trailing backslash on the base,
    ''' so "Packages2\a" does not count as inside "Packages". The comparison ignores case, and a
    ''' path that can't be normalised counts as outside.
    ''' </summary>
    Private Function PathWithin(ByVal sBase As String, ByVal sPath As String) As Boolean
        Try
            Dim sRoot As String = Path.GetFullPath(sBase).TrimEnd("\"c) & "\"
            Return Path.GetFullPath(sPath).StartsWith(sRoot, StringComparison.OrdinalIgnoreCase)
        Catch
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Expands the %tokens% in the event's Parameters. For the MSGBOX-type names it shows the
    ''' result in a message box. With no application set it opens the result through the shell;
    ''' otherwise it starts the application with the result as arguments.
    ''' </summary>
    Public Sub DoAppAction(ByVal sEvent As String, ByVal xEvent As dbPacket, ByVal xConnection As dbPacket)
        Dim sApp As String
        Dim sParams As Object

        On Error GoTo HandleError

        sApp = xEvent.Value("Application")
        sParams = xEvent.Value("Parameters")

        sParams = EventAppParams(CStr(sParams), xConnection)

        Select Case UCase(sApp)
            Case "MSGBOX", "MESSAGEBOX", "MESSAGE BOX", "DEBUG"
                MsgBox(sEvent & " : " & sParams)
            Case Else
                If Len(sApp) = 0 Then
                    Process.Start(sParams)
                Else
                    Process.Start(sApp, sParams)
                End If
        End Select

        Exit Sub
HandleError:
        DealError(Err.Description & "  @  modTelephony.DoAppAction")
        Resume Next
    End Sub
    ''' <summary>
    ''' Walks the text from one % to the next, copying literal text and replacing each token between
    ''' % signs. First, Call\Contact\ and Call\Local\ are mapped by direction: for an inbound or
    ''' unknown call, Call\Contact\Name reads Call\CallerContact\Name; for an outbound call, it
    ''' reads Call\CalledContact\Name.
    ''' </summary>
    Private Function EventAppParams(sParams As String, xConn As dbPacket) As Object
        ' -----------------------------------------------------------------------------------
        ' Replace parameters with appropriate values
        ' %%=%
        ' %#%=char(#)
        ' %field%
        ' %field\XML%
        ' -----------------------------------------------------------------------------------
        Dim sField As String
        Dim sResult As String

        On Error GoTo HandleError

        If xConn Is Nothing Then xConn = New dbPacket

        ' Direction comes from Call\Direction, falling back to Direction. Appending "I" makes an
        ' empty direction count as inbound.
        sField = IIf(Left(xConn.Value("Call\Direction", xConn.Value("Direction")) & "I", 1) = "I",
                        "CallerContact",
                        "CalledContact")
        sResult = IIf(Left(xConn.Value("Call\Direction", xConn.Value("Direction")) & "I", 1) = "I",
                        "CalledContact",
                        "CallerContact")

        EventAppParams = ""

        sParams = Replace(sParams, "Call\Contact\", "Call\" & sField & "\", 1, -1, CompareMethod.Text)
        sParams = Replace(sParams, "Call\Local\", "Call\" & sResult & "\", 1, -1, CompareMethod.Text)

        ' An empty token, written %%, is detected because the remaining text starts with %, and it
        ' produces a single %.
        Do While Len(sParams) > 0
            EventAppParams &= Left(sParams, InStr(sParams & "%", "%") - 1)

            sParams = Mid(sParams, InStr(sParams & "%", "%") + 1)
            sField = Left(sParams, InStr(sParams & "%", "%") - 1)

            ' A positive number becomes that character, so %13% inserts a carriage return. %0% is
            ' not treated as a number here; it is looked up as a field name.
            If Val(sField) > 0 Then
                ' ----------------------------------------------------------------------
                ' Character
                ' ----------------------------------------------------------------------
                EventAppParams &= Chr(CInt(Val(sField)))
            ElseIf UCase(Right(sField, 4)) = "\XML" Then
                ' ----------------------------------------------------------------------
                ' A field whose contents are given in XML
                ' ----------------------------------------------------------------------
                sField = Left(sField, Len(sField) - 4)

                ' A token ending in "\XML" inserts the named subpacket as XML; for example,
                ' %Call\XML% gives the whole Call subpacket.
                EventAppParams &= xConn.SubPacket(sField, False).OuterXml
            ElseIf Left(sParams & "x", 1) = "%" Then
                ' ----------------------------------------------------------------------
                ' Literal % (used to separate prompt text with help text
                ' ----------------------------------------------------------------------
                EventAppParams &= "%"
            ElseIf UCase(sField) = "CALL\DURATIONTOTAL" Then
                ' When Call\DurationTotal is 0 or missing, the value falls back to the seconds
                ' since _LocalStart. _LocalStart itself defaults to now, which gives 0.
                Dim iDuration As Integer = xConn.Value("Call\DurationTotal", 0)

                If iDuration = 0 Then
                    iDuration = DateDiff(DateInterval.Second, xConn.Value("_LocalStart", Now), Now)
                End If

                EventAppParams &= iDuration
            ElseIf UCase(sField) = "CONNECTION\DURATIONTOTAL" Then
                EventAppParams &= DateDiff(DateInterval.Second, xConn.Value("_LocalStart", Now), Now)
            ElseIf UCase(sField) = "ISOUTBOUND" Then
                ' Gives 1 when Direction starts with "O" and 0 otherwise. Unlike the mapping
                ' above, only the top-level Direction is read.
                EventAppParams &= "" & IIf(Left(xConn.Value("Direction"), 1) = "O", 1, 0)
            ElseIf UCase(sField) = "RANDOM" Then
                Randomize()
                ' Rnd is always below 1, so the largest result is 2147483647, which still fits an
                ' Integer.
                iLastRandom = Int(Rnd() * 2147483648.0) ' 2*10^9 (sign 32 bit integer)
                EventAppParams &= iLastRandom
            ElseIf UCase(sField) = "LASTRANDOM" Then
                EventAppParams &= iLastRandom
            ElseIf UCase(sField) = "TIMESTAMP" Then
                ' Whole seconds since the Unix epoch, counted on local time, with "000" appended
                ' so the value reads as milliseconds.
                EventAppParams &= DateDiff(DateInterval.Second, #1/1/1970#, Now) & "000"
            ElseIf Len(sField) > 0 Then
                EventAppParams = EventAppParams & xConn.Value(sField)
            End If

            ' ----------------------------------------------------
            ' Move on
            ' ----------------------------------------------------
            sParams = Mid(sParams, InStr(sParams & "%", "%") + 1)
        Loop

        Exit Function
HandleError:
        DealError(Err.Description & "  @  basInterface.EventAppParams")
        Resume Next
    End Function
    ''' <summary>
    ''' Shows or hides the rows of one group, starting at iStartRow. It stops at the first row whose
    ''' Tag packet has any Open value, which is the next group's header, and leaves that row as it
    ''' is; the "@@@" default tells a missing value apart from an empty one. Rows without a Tag are
    ''' toggled too. Starting at the header row itself stops at once, so callers start at the row
    ''' after it.
    ''' </summary>
    Public Sub GridRowsOpenClose(ByVal grd As System.Windows.Forms.DataGridView, ByVal iStartRow As Integer, ByVal bOpen As Boolean)
        Dim i As Integer
        Dim xPacket As dbPacket

        On Error GoTo HandleError

        For i = iStartRow To grd.RowCount - 1
            xPacket = grd.Rows(i).Tag
            If xPacket IsNot Nothing Then
                ' ------------------------------------------------------------------
                ' Stop looking if we've reached the end of this 'block'
                ' ------------------------------------------------------------------
                If xPacket.Value("Open", "@@@") <> "@@@" Then Exit For
            End If

            ' ------------------------------------------------------------------
            ' And set the visibility to match the value
            ' ------------------------------------------------------------------
            grd.Rows(i).Visible = bOpen
        Next i

        Exit Sub
HandleError:
        DealError(Err.Description & " @ basInterface.GridRowsOpenClose")
        Resume Next
    End Sub

    ''' <summary>
    ''' Fills gADUser from the Windows account and then from the directory; "-SkipAD" skips all of
    ''' it. An account CORP\JDOE gives the Domain CORP and the ShortName JDOE, both upper-cased.
    ''' Name and UPN come from GetUserNameEx through a 200-character buffer and stay unset if the
    ''' call fails. The directory search runs under Resume Next, so with no reachable directory the
    ''' method ends with the local values only.
    ''' </summary>
    Public Sub GetADUser()
        On Error GoTo HandleError

        If InStr(Command(), "-SkipAD", CompareMethod.Text) > 0 Then Exit Sub

        Dim sName As String
        Dim sPhone As String
        Dim dirEntry As DirectoryEntry
        Dim dirSearcher As DirectorySearcher
        Dim result As SearchResult
        Dim objBuf As StringBuilder
        Dim datUsername As WindowsIdentity

        datUsername = WindowsIdentity.GetCurrent

        sName = UCase(datUsername.Name)

        gADUser.Value("Username") = datUsername.Name
        gADUser.Value("ShortName") = sName

        If InStr(sName, "\") > 0 Then
            gADUser.Value("Domain") = sName.Split("\"c)(0)
            gADUser.Value("ShortName") = sName.Split("\"c)(1)
        End If

        objBuf = New StringBuilder(200)
        If GetUserNameEx(3, objBuf, objBuf.Capacity) Then
            gADUser.Value("Name") = objBuf.ToString
        End If

        If GetUserNameEx(8, objBuf, objBuf.Capacity) Then
            ' dot notation (different to users domain)
            gADUser.Value("UPN") = UCase(objBuf.ToString)
        End If

        dirEntry = New DirectoryEntry
        dirSearcher = New DirectorySearcher(dirEntry)
        dirSearcher.SearchScope = SearchScope.Subtree
        ' Searches the whole tree under the default directory entry for a user whose
        ' sAMAccountName matches the short name.
        dirSearcher.Filter = "(&(objectClass=User)" _
                    & "(sAMAccountName=" & gADUser.Value("ShortName", gADUser.Value("Username")) & "))"

        On Error Resume Next
        result = dirSearcher.FindOne()

        If result Is Nothing Then Exit Sub

        On Error GoTo HandleError

        ' A found account is marked Trusted, and its directory display name replaces the name from
        ' GetUserNameEx.
        gADUser.Value("Trusted") = "1"
        gADUser.Value("Name") = GetAdResult(result, "displayName")

        gADUser.Value("Department") = GetAdResult(result, "department")
        gADUser.Value("Company") = GetAdResult(result, "company")

        sPhone = GetAdResult(result, "telephoneNumber")
        ' A number containing ";" keeps only the digits of its second part, so "Main;201" gives
        ' "201". A number without ";" is kept as it is.
        If InStr(sPhone, ";") Then
            sPhone = DigitsOnly(sPhone.Split(";"c)(1))
        End If
        gADUser.Value("Extension") = sPhone
        gADUser.Value("DDI") = GetAdResult(result, "otherTelephone")

        gADUser.Value("Mobile") = GetAdResult(result, "mobile")
        gADUser.Value("Email") = GetAdResult(result, "mail")
        ' The ucSettings attribute holds a serialised packet, which AddAdSettings later merges
        ' into the configuration.
        gADUser.SubPacket("Settings", True) = UCDatabase.StringToPacket(GetAdResult(result, "ucSettings"))

        Exit Sub
HandleError:
        DealError(Err.Description & "  @  basInterface.GetADVars")
        Resume Next
    End Sub

    ''' <summary>
    ''' Returns the first value of the property as text, or "" when the entry has no value for it.
    ''' </summary>
    Public Function GetAdResult(ByVal res As SearchResult, ByVal sProp As String) As String
        On Error GoTo HandleError

        If res.Properties(sProp).Count > 0 Then
            Return res.Properties(sProp)(0).ToString
        Else
            Return ""
        End If

        Exit Function
HandleError:
        DealError(Err.Description & "  @  basInterface.GetAdResult")
        Resume Next
    End Function

    ''' <summary>
    ''' Places each child of the directory Settings into xConfig, using the child's dotted name as a
    ''' path.
    ''' </summary>
    Public Sub AddAdSettings(ByVal xConfig As dbPacket)
        Dim xSettings As dbPacket

        On Error GoTo HandleError
        For Each xSettings In gADUser.SubPacket("Settings", False).SubPackets
            AddAdSettings2(xConfig, xSettings.Name, xSettings)
        Next xSettings

        Exit Sub
HandleError:
        DealError(Err.Description & "  @  basInterface.AddAdSettings")
        Resume Next
    End Sub

    ''' <summary>
    ''' Splits at the first dot and recurses, creating subpackets along the way. "User.Dialing" puts
    ''' the item at User\Dialing, replacing whatever was there.
    ''' </summary>
    Public Sub AddAdSettings2(ByVal xConfig As dbPacket, ByVal sName As String, ByVal xItem As dbPacket)
        On Error GoTo HandleError

        If InStr(sName, ".") = 0 Then
            xConfig.SubPacket(sName, True) = xItem

            Exit Sub
        End If

        AddAdSettings2(xConfig.SubPacket(Left(sName, InStr(sName, ".") - 1), True), Mid(sName, InStr(sName, ".") + 1), xItem)

        Exit Sub
HandleError:
        DealError(Err.Description & "  @  basInterface.AddAdSettings2")
        Resume Next
    End Sub

    ''' <summary>
    ''' Reads the comma list saved by SetColumnWidths and applies it in column order, so
    ''' "120,80,200," sets the first three columns. If nothing was saved, the widths are left alone.
    ''' </summary>
    Public Sub GetColumnWidths(ByVal grd As System.Windows.Forms.DataGridView, ByVal sType As String)
        Dim sWidths As String
        Dim colGrid As System.Windows.Forms.DataGridViewColumn

        On Error GoTo HandleError

        sWidths = My.Settings("ColWidth" & sType)    ' Widths stored in the .config file
        If Len(sWidths) = 0 Then Exit Sub

        For Each colGrid In grd.Columns
            colGrid.Width = CInt(Val(sWidths))
            sWidths = Mid(sWidths, InStr(sWidths & ",", ",") + 1)
        Next

        Exit Sub
HandleError:
        DealError(Err.Description & "  @  basInterface.GetColumnWidths")
        Resume Next
    End Sub

    ''' <summary>
    ''' Writes each column width followed by a comma, for example "120,80,200,", and saves the
    ''' settings at once. A grid without a parent is skipped.
    ''' </summary>
    Public Sub SetColumnWidths(ByVal grd As System.Windows.Forms.DataGridView, ByVal sType As String)
        '---------------------------------------------------------------------------------
        ' Stores the widths of the columns
        '---------------------------------------------------------------------------------
        Dim sWidth As String = ""
        Dim colGrid As System.Windows.Forms.DataGridViewColumn

        On Error GoTo HandleError

        If grd.Parent Is Nothing Then Exit Sub

        For Each colGrid In grd.Columns
            sWidth = sWidth & colGrid.Width & ","
        Next

        My.Settings("ColWidth" & sType) = sWidth
        My.Settings.Save()

        Exit Sub
HandleError:
        DealError(Err.Description & "  @  UCClientUI.SetColumnWidths")
        Resume Next
    End Sub

    ''' <summary>
    ''' Forwards the action to the tray menu; with no tray menu, the action is dropped.
    ''' </summary>
    Public Sub RaiseAction(ByVal sCommand As String, ByVal xValues As dbPacket)
        ' ------------------------------------------------------------------
        ' Raise an action
        ' ------------------------------------------------------------------
        On Error GoTo HandleError

        If gTrayMenu Is Nothing Then Exit Sub

        gTrayMenu.RaiseAction(sCommand, xValues)

        Exit Sub
HandleError:
        DealError(Err.Description & "  @  UCClientUI.RaiseAction")
        Resume Next
    End Sub


    ''' <summary>
    ''' Reports DateModified, Name, Version and Token for an assembly. It uses the executing
    ''' assembly when sModule is empty, this assembly's folder for a bare file name, and the path as
    ''' given otherwise. A module that can't be loaded gives Nothing.
    ''' </summary>
    Public Function FileVersionInfo(ByVal sModule As String) As dbPacket
        ' --------------------------------------------------------------------------------------
        ' Returns the version and date modified of the executing assembly
        ' --------------------------------------------------------------------------------------
        Dim asm As System.Reflection.Assembly = Nothing
        Dim dModified As Date
        Dim sDir As String
        Dim xInfo As New dbPacket

        On Error GoTo HandleError

        If Len(sModule) = 0 Then
            asm = System.Reflection.Assembly.GetExecutingAssembly
        Else
            If InStr(sModule, "\") = 0 Then
                sDir = System.IO.Path.GetDirectoryName(System.Reflection.Assembly.GetExecutingAssembly.GetName.CodeBase)
                ' GetDirectoryName turns the slashes of the CodeBase URI into backslashes, and the
                ' "file:\" prefix is then removed.
                sDir = Replace(sDir, "file:\", "", 1, -1, CompareMethod.Text) & "\"
            Else
                sDir = ""
            End If

            On Error Resume Next
            asm = System.Reflection.Assembly.LoadFile(sDir & sModule)
            On Error GoTo HandleError
        End If

        If asm Is Nothing Then Return Nothing

        dModified = FileDateTime(asm.Location)
        dModified = dModified.ToUniversalTime
        ' The UTC write time is formatted as yyMMdd and loses its first digit, leaving five
        ' digits.
        xInfo.Value("DateModified") = Mid(Format(dModified, "yyMMdd"), 2)
        xInfo.Value("Name") = FileEnd(sModule)

        sDir = ""
        sDir = asm.FullName

        ' Version is the text after "Version=" up to the next comma. Token is the text after
        ' "Token=" with "null" removed, so an unsigned assembly gives "".
        sModule = Mid(sDir, InStr(sDir & "Version", "Version") + 8)
        xInfo.Value("Version") = Left(sModule, InStr(sModule & ",", ",") - 1)

        sModule = Replace(Mid(sDir, InStr(sDir & "Token", "Token") + 6), "null", "")
        xInfo.Value("Token") = Left(sModule, InStr(sModule & ",", ",") - 1)

        Return xInfo

        Exit Function

HandleError:
        DealError(Err.Description & " @ Resources.FileVersionInfo")
        Resume Next
    End Function

    ''' <summary>
    ''' Returns Nothing when branding has no HelpUrl. An owner with a minimise or maximise box gets
    ''' a help window, which is returned. Any other owner gets Help.ShowHelpNew, and the result is
    ''' Nothing.
    ''' </summary>
    Public Function ShowHelp(_owner As Form, Optional iHelpId As Integer = 0) As frmHelp
        On Error GoTo HandleError

        If Len(GetBrandingText("HelpUrl", "")) = 0 Then
            Return Nothing
        End If

        If (_owner.MinimizeBox Or _owner.MaximizeBox) Then
            Dim res As New frmHelp

            res.Initialize(_owner, iHelpId)

            Return res
        Else
            Help.ShowHelpNew(_owner, iHelpId)
        End If

        Exit Function
HandleError:
        DealError(Err.Description & "  @  UCClientUI.ShowHelp")
        Resume Next
    End Function

    ''' <summary>
    ''' Acts only for one partner branding, and then queues the save on the thread pool so the
    ''' caller isn't held up.
    ''' </summary>
    Public Sub SaveUserEmailDdi(sForeName As String, sSurname As String, sEmail As String, sDdi As String, bAllowBlank As Boolean)
        On Error GoTo HandleError

        If UCase(GetBrandingText("PartnerId", "")) = "TELVITIX" Then
            ThreadPool.QueueUserWorkItem(AddressOf Async_SaveUserEmailDdi, {sForeName, sSurname, sEmail, sDdi, bAllowBlank})
        End If

        Exit Sub
HandleError:
        DealError(Err.Description & "  @  UCClientUI.SaveUserEmailDdi")
        Resume Next
    End Sub

    ''' <summary>
    ''' state is the object array built by SaveUserEmailDdi: forename, surname, email, DDI, then the
    ''' allow-blank flag. Name is the trimmed join of forename and surname, so an empty forename
    ''' gives just the surname. The method polls every ten seconds until the session is connected
    ''' with a known user, then writes to that USER record once.
    ''' </summary>
    Public Sub Async_SaveUserEmailDdi(state As Object)
        Dim xValues As New dbValues
        Dim bAllowBlank As Boolean
        On Error GoTo HandleError

        bAllowBlank = state(4)

        xValues.Value("Forename", bAllowBlank) = state(0)
        xValues.Value("Surname", bAllowBlank) = state(1)
        xValues.Value("Name", bAllowBlank) = Trim(state(0) & " " & state(1))
        xValues.Value("Email", bAllowBlank) = state(2)
        xValues.Value("Ddi", bAllowBlank) = state(3)

        Do
            If Not (gSession Is Nothing OrElse Not gSession.Connected) Then
                If Not gSession.User Is Nothing Then
                    gSession.dbSet("USER", New dbFilter("Id", gSession.User.Id), xValues)

                    Exit Sub
                End If
            End If

            Thread.Sleep(10000)

        Loop


        Exit Sub
HandleError:
        DealError(Err.Description & "  @  UCClientUI.Async_SaveUserEmailDdi")
        Resume Next
    End Sub
    ''' <summary>
    ''' Keeps a single DTMF dialog and creates a new one only after the old one has been disposed.
    ''' </summary>
    Public Sub ShowDtmf(ByVal sConnId As String, ByVal frmOwner As Form)
        Static dlgDtmf As frmDtmf

        On Error GoTo HandleError

        If (dlgDtmf Is Nothing) OrElse dlgDtmf.IsDisposed Then
            dlgDtmf = New frmDtmf
        End If

        dlgDtmf.ShowDtmf(sConnId, frmOwner)

        Exit Sub
HandleError:
        DealError(Err.Description & " @ UCClientUI.ShowDtmf")
        Resume Next
    End Sub

    ''' <summary>
    ''' When upper-casing "i" doesn't give "I", reflection replaces the runtime's private
    ''' default-culture field with en-US; if the field can't be set, the error is ignored. The UCase
    ''' comparisons against literals such as "RINGING" throughout the module depend on the normal
    ''' letter mapping.
    ''' </summary>
    Public Sub CheckNotTurkish()

        If UCase("i") = "I" Then Exit Sub


        Dim newCulture As New System.Globalization.CultureInfo("en-US")
        Dim ct As Type = GetType(System.Globalization.CultureInfo)

        Try

            ct.InvokeMember("s_userDefaultCulture",
                            System.Reflection.BindingFlags.SetField Or System.Reflection.BindingFlags.Static Or System.Reflection.BindingFlags.NonPublic,
                            Nothing,
                            newCulture,
                            New Object() {newCulture})

        Catch
        End Try
    End Sub
End Module
