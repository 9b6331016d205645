' Serves as the COM-visible client object that Office gets through OfficeIntegration.GetInterface,
' and it answers presence queries about the signed-in user. It creates one MyIMClientSelf and one
' MyIMContactMgr along with itself. Self and ContactManager hand out those same objects, so every
' caller sees the same instances for the life of the client. State reports signed in, and Uri
' reads the user principal name from the shared gADUser packet. Errors in Uri are passed to
' DealError instead of being thrown back over COM.
Imports System.Runtime.InteropServices
Imports Microsoft.Office.Uc

''' <summary>
''' ComSourceInterfaces publishes the two listed event interfaces as COM connection points, so
''' Office can subscribe to client events on this object.
''' </summary>
<ComVisible(True)> _
<ComSourceInterfaces(GetType(_ILyncClientEvents), GetType(_IClientEvents))> _
Public Class MyIMClient
    Implements ILyncClient

    ''' <summary>
    ''' Created once per client and returned by Self on every call, so any state held in it persists
    ''' across Office's queries.
    ''' </summary>
    Private m_ImSelf As New MyIMClientSelf
    ''' <summary>
    ''' Returned unchanged by ContactManager, so one contact manager serves the whole lifetime of
    ''' this client.
    ''' </summary>
    Private m_ImContactMgr As New MyIMContactMgr

    Public ReadOnly Property [Capabilities]() As LyncClientCapabilityTypes Implements ILyncClient.Capabilities
        Get
            Throw New NotImplementedException()
        End Get
    End Property

    Public Function CreateApplicationRegistration(_appGuid As String, _appName As String) As ApplicationRegistration Implements ILyncClient.CreateApplicationRegistration
        Throw New NotImplementedException()
    End Function

    Public ReadOnly Property DelegatorClients As DelegatorClient() Implements ILyncClient.DelegatorClients
        Get
            Throw New NotImplementedException()
        End Get
    End Property

    Public ReadOnly Property DeviceManager As DeviceManager Implements ILyncClient.DeviceManager
        Get
            Throw New NotImplementedException()
        End Get
    End Property

    Public Function Initialize(_clientName As String, Optional _version As String = "0", Optional _clientShortName As String = "0", Optional _clientNameAbbreviation As String = "0", Optional _clientLongName As String = "0", Optional _supportedFeatures As SupportedFeatures = SupportedFeatures.ucAllFeatures, Optional _CommunicatorClientCallback As Object = Nothing, Optional _state As Object = Nothing) As AsynchronousOperation Implements ILyncClient.Initialize
        Throw New NotImplementedException()
    End Function

    Public ReadOnly Property InSuppressedMode As Boolean Implements ILyncClient.InSuppressedMode
        Get
            Throw New NotImplementedException()
        End Get
    End Property

    Public Function Shutdown(Optional _CommunicatorClientCallback As Object = Nothing, Optional _state As Object = Nothing) As AsynchronousOperation Implements ILyncClient.Shutdown
        Throw New NotImplementedException()
    End Function

    Public Function SignIn(Optional _userUri As String = "0", Optional _domainAndUsername As String = "0", Optional _password As String = "0", Optional _CommunicatorClientCallback As Object = Nothing, Optional _state As Object = Nothing) As AsynchronousOperation Implements ILyncClient.SignIn
        Throw New NotImplementedException()
    End Function

    Public ReadOnly Property SignInConfiguration As SignInConfiguration Implements ILyncClient.SignInConfiguration
        Get
            Throw New NotImplementedException()
        End Get
    End Property

    Public Function SignOut(Optional _CommunicatorClientCallback As Object = Nothing, Optional _state As Object = Nothing) As AsynchronousOperation Implements ILyncClient.SignOut
        Throw New NotImplementedException()
    End Function

    Public ReadOnly Property State As ClientState Implements ILyncClient.State
        Get
            ' Returns signed in with no check of any session, so Office treats the provider as
            ' online as soon as it asks.
            Call DiagUc("IMClient.GetState")
            Return ClientState.ucClientStateSignedIn
        End Get
    End Property

    Public ReadOnly Property Utilities As Utilities Implements ILyncClient.Utilities
        Get
            Throw New NotImplementedException()
        End Get
    End Property

    Public ReadOnly Property Uri() As String Implements ILyncClient.Uri
        Get
            On Error GoTo PROC_ERR

            Call DiagUc("IMClient.Uri")

            ' Creates the shared gADUser packet on first use, so the UPN lookup always has an
            ' object to read. The second argument given to Value is the fallback address.
            If gADUser Is Nothing Then gADUser = New UCClient.dbPacket
            Return gADUser.Value("UPN", "unknown@unknown")

PROC_EXIT:
            Exit Property

' On any error the failure is logged through DealError and the getter returns Nothing, because
' Resume PROC_EXIT leaves it without setting a value.
PROC_ERR:
            Call DealError(Err.Description & "  @  modOfficePresence.ImClient.Uri")
            Resume PROC_EXIT
        End Get
    End Property

    Public ReadOnly Property ConferenceScheduler() As ConferenceScheduler Implements ILyncClient.ConferenceScheduler
        Get
            Throw New NotImplementedException()
        End Get
    End Property

    Public ReadOnly Property ContactManager() As ContactManager Implements ILyncClient.ContactManager
        Get
            Return Me.m_ImContactMgr
        End Get
    End Property

    Public ReadOnly Property ConversationManager() As ConversationManager Implements ILyncClient.ConversationManager
        Get
            Call DiagUc("#IMClient.ConversationManager")

            Throw New NotImplementedException()
        End Get
    End Property

    ''' <summary>
    ''' Logs the call, then returns the single MyIMClientSelf created with this client.
    ''' </summary>
    Public ReadOnly Property Self() As [Self] Implements ILyncClient.Self
        Get
            Call DiagUc("IMClient.GetSelf")
            Return Me.m_ImSelf
        End Get
    End Property

    Public ReadOnly Property Type() As ClientType Implements ILyncClient.Type
        Get
            Throw New NotImplementedException()
        End Get
    End Property

End Class
