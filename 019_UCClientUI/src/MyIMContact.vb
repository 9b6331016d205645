' Represents one contact to Office and answers presence and profile queries from a user record
' looked up once, at construction. The constructor stores the address and fetches the matching
' dbPacket through modOfficePresence.GetUser. GetContactInformation then turns each requested
' information type into a value, mostly read from that packet, and GetState converts the telephone
' and calendar text codes into Office enums. BatchGetContactInformation just calls
' GetContactInformation once per requested type. Errors inside these methods are logged through
' DealError, and the caller gets Nothing instead of an exception.
Imports System.Runtime.InteropServices
Imports Microsoft.Office.Uc

<ComVisible(True)> _
<ComSourceInterfaces(GetType(_IContactEvents))> _
Public Class MyIMContact
    Implements Microsoft.Office.Uc.Contact, IContact

    ''' <summary>
    ''' Public field that also backs the IContact.Uri property through Uri1, so changing it changes
    ''' the address Office sees. It also fills the e-mail and instant-message address lists.
    ''' </summary>
    Public Uri As String = ""
    ''' <summary>
    ''' Set only in the constructor; the user lookup is never repeated for this contact object.
    ''' </summary>
    Private m_Data As UCClient.dbPacket

    Public Sub New(ByVal _uri As String)
        Me.Uri = _uri
        ' GetUser returns an empty packet when there is no connected session or no matching user.
        ' It returns Nothing only when it fails with an error, and GetContactInformation then
        ' answers Nothing for every type.
        Me.m_Data = modOfficePresence.GetUser(_uri)
    End Sub

    ''' <summary>
    ''' Builds a new packet of fixed sample values under the same keys GetContactInformation reads,
    ''' with the contact's Uri as Email and inside Name. AvailabilityUntil is set one hour after the
    ''' current time.
    ''' </summary>
    Public Function GetData() As UCClient.dbPacket
        Dim m_test As New UCClient.dbPacket
        m_test.Value("Name") = "Name of " & Me.Uri
        m_test.Value("State") = "ONHOOK"
        m_test.Value("DndState") = "OFF"
        m_test.Value("Availability") = "BUSY"
        m_test.Value("AvailabilityUntil") = DateAdd("h", 1, Now)
        m_test.Value("NextAvailability") = "AWAY"
        m_test.Value("AbsenceText") = "Absence text"
        m_test.Value("Role") = "Job Title"
        m_test.Value("Department") = "Department"
        m_test.Value("Location\DisplayName") = "1 Sample Street, Sampletown"
        m_test.Value("Equipment\Name") = "Sampletown"
        m_test.Value("Email") = Me.Uri
        m_test.Value("EnterpriseName") = "Company"
        m_test.Value("Note") = "Note"
        Return m_test
    End Function

    ''' <summary>
    ''' These events implement _IContactEvents and are exposed to COM subscribers through the
    ''' class's ComSourceInterfaces attribute.
    ''' </summary>
    Public Event OnContactInformationChanged As _IContactEvents_OnContactInformationChangedEventHandler Implements _IContactEvents_Event.OnContactInformationChanged
    Public Event OnSettingChanged As _IContactEvents_OnSettingChangedEventHandler Implements _IContactEvents_Event.OnSettingChanged
    Public Event OnUriChanged As _IContactEvents_OnUriChangedEventHandler Implements _IContactEvents_Event.OnUriChanged

    Public Function BatchGetContactInformation(_contactInformationTypes() As ContactInformationType) As ContactInformationDictionary Implements IContact.BatchGetContactInformation
        On Error GoTo PROC_ERR

        Call DiagUc("IMContact.BatchGetContactInformation: " & Me.Uri)

        ' Each key is the integer value of a requested type, paired with the result of
        ' GetContactInformation. A type that maps to nothing is still added, with a Nothing value.
        Dim pBatch As New IMClientContactInformationDictionary
        For Each _contactInformationType As ContactInformationType In _contactInformationTypes
            pBatch.Add(CInt(_contactInformationType), Me.GetContactInformation(_contactInformationType))
        Next
        Return pBatch

PROC_EXIT:
        Exit Function

' An error while building the dictionary abandons the whole batch, so the function returns Nothing
' and not a partial dictionary.
PROC_ERR:
        Call DealError(Err.Description & "  @  modOfficePresence.ImContact.BatchGetContactInformation")
        Resume PROC_EXIT

    End Function

    Public Function GetContactInformation(_contactInformationType As ContactInformationType) As Object Implements IContact.GetContactInformation
        On Error GoTo PROC_ERR

        Call DiagUc("IMContact.GetContactInformation: <" & _contactInformationType.ToString & "> " & Me.Uri)

        ' Without a record, every information type, availability included, yields Nothing.
        If Me.m_Data Is Nothing Then
            Return Nothing
        End If

        Select Case _contactInformationType
            ' Availability is decided in this order: a record that is not Valid reports offline, a
            ' true DndState overrides the telephone state with do-not-disturb, and otherwise State
            ' is mapped by GetState. For example, State RINGING with DndState not true gives
            ' ucAvailabilityBusyIdle, and an unrecognised state gives ucAvailabilityNone.
            Case ContactInformationType.ucPresenceAvailability

                If Not Me.m_Data.Valid Then
                    Return ContactAvailability.ucAvailabilityOffline
                ElseIf IsTrue(Me.m_Data.Value("DndState")) Then
                    Return ContactAvailability.ucAvailabilityDoNotDisturb
                Else
                    Return GetState(_contactInformationType, Me.m_Data.Value("State"))
                End If

            ' Activity text comes from GetState: OFFHOOK and HELD both give on-the-phone, while
            ' ONHOOK matches no case there and yields Nothing.
            Case ContactInformationType.ucPresenceActivityId

                If Not Me.m_Data.Valid Then
                    Return ""
                Else
                    Return GetState(_contactInformationType, Me.m_Data.Value("State"))
                End If

            Case ContactInformationType.ucPresenceOutOfficeNote
                Return Me.m_Data.Value("AbsenceText")

            Case ContactInformationType.ucPresenceTitle
                Return Me.m_Data.Value("Role")

            Case ContactInformationType.ucPresenceDepartment
                Return Me.m_Data.Value("Department")

            Case ContactInformationType.ucPresenceAttributionString
                ' Uses the raw telephone state, passed through Common.Proper, as the attribution
                ' text instead of a mapped value.
                Return Common.Proper(Me.m_Data.Value("State"))

            ' Calendar state is read from Availability. For example, BUSY maps to
            ' ucCalendarStateBusy and AWAY maps to ucCalendarStateOutOfOffice.
            Case ContactInformationType.ucPresenceCurrentCalendarState
                Return GetState(_contactInformationType, Me.m_Data.Value("Availability"))

            Case ContactInformationType.ucPresenceNextCalendarState
                Return GetState(_contactInformationType, Me.m_Data.Value("NextAvailability"))

            ' Returns the stored AvailabilityUntil value unchanged as the start time of the next
            ' calendar state.
            Case ContactInformationType.ucPresenceNextCalendarStateStartTime
                Return Me.m_Data.Value("AvailabilityUntil")

            Case ContactInformationType.ucPresenceLocationName
                Return Me.m_Data.Value("Location\DisplayName")

            Case ContactInformationType.ucPresencePrimaryEmailAddress
                Return Me.m_Data.Value("Email")

            Case ContactInformationType.ucPresenceDisplayName
                Return Me.m_Data.Value("Name")

            ' The office field comes from the DDI value, and the company case below reads
            ' Equipment\Name.
            Case ContactInformationType.ucPresenceOffice
                Return Me.m_Data.Value("DDI")

            Case ContactInformationType.ucPresenceCompany
                Return Me.m_Data.Value("Equipment\Name")

            ' Returns a one-element list holding the contact's Uri, not the Email value from the
            ' record.
            Case ContactInformationType.ucPresenceEmailAddresses
                Dim al As New List(Of String)
                al.Add(Me.Uri)
                Return al

            ' Returns the time zone of the local machine, not one stored for the contact.
            Case ContactInformationType.ucPresenceTimeZone
                Return TimeZone.CurrentTimeZone

            Case ContactInformationType.ucPresenceMeetingSubject
                Return "eeeeMeeting Subject"

            Case ContactInformationType.ucPresenceMeetingLocation
                Return "ffffMeetingLocation"

            ' Reports the idle period as starting at the moment of the call, so the value changes
            ' on every query.
            Case ContactInformationType.ucPresenceIdleStartTime
                Return Now

            Case ContactInformationType.ucPresenceHomePageUrl
                Return "http://www.hhhh.com"

            Case ContactInformationType.ucPresencePersonalNote
                Return Me.m_Data.Value("Note")

            Case ContactInformationType.ucPresenceSourceNetwork
                Return SourceNetworkType.ucSourceNetworkEnterprise

            Case ContactInformationType.ucPresenceDescription
                Return "pppMy description"

            Case ContactInformationType.ucPresenceContactType

                Return ContactType.ucContactPresentityPerson

            Case ContactInformationType.ucPresenceFirstName
                Return "rrrrForename"

            Case ContactInformationType.ucPresenceLastName
                Return "ssssSurname"

            ' Same one-element list as the e-mail address case, built from the contact's Uri.
            Case ContactInformationType.ucPresenceInstantMessageAddresses
                Dim al As New List(Of String)
                al.Add(Me.Uri)
                Return al

            Case ContactInformationType.ucPresenceDefaultNoteType
                Return Nothing

            Case ContactInformationType.ucPresenceCustomActivity
                Return Nothing

            Case ContactInformationType.ucPresenceTimeZoneBias
                Return 0

            ' An empty VB Collection, so Office sees a contact with no endpoints.
            Case ContactInformationType.ucPresenceContactEndpoints
                Dim pReturn As New Collection
                Return pReturn

            Case ContactInformationType.ucPresenceCapabilityString
                Return "Voice only"

            Case ContactInformationType.ucPresenceIconUrl
                Return Nothing

            Case ContactInformationType.ucPresencePhoto
                'http://msdn.microsoft.com/en-us/library/gg551360.aspx

                If Not Me.m_Data.Valid Then
                Else
                    Return Nothing
                End If

            ' Any information type not listed above returns Nothing.
            Case Else
                Return Nothing
        End Select

PROC_EXIT:
        Exit Function

PROC_ERR:
        Call DealError(Err.Description & "  @  modOfficePresence.ImContact.GetContactInformation")
        Resume PROC_EXIT

    End Function

    ''' <summary>
    ''' Maps a stored text code to the value Office expects for the given information type. Types
    ''' outside the three handled groups, and activity codes that match no case, fall through to the
    ''' final Return Nothing.
    ''' </summary>
    Public Function GetState(ByVal _contactInformationType As ContactInformationType, ByVal sValue As String) As Object
        On Error GoTo PROC_ERR

        Select Case _contactInformationType
            Case ContactInformationType.ucPresenceActivityId
                Select Case sValue
                    Case "OFFHOOK"
                        Return "on-the-phone"
                    Case "HELD"
                        Return "on-the-phone"
                    Case ""
                        Return "Free"
                End Select

            ' ONHOOK means free, OFFHOOK busy, RINGING busy-idle and HELD temporarily away. Any
            ' other code gives ucAvailabilityNone.
            Case ContactInformationType.ucPresenceAvailability
                Select Case sValue
                    Case "ONHOOK"
                        Return ContactAvailability.ucAvailabilityFree
                    Case "OFFHOOK"
                        Return ContactAvailability.ucAvailabilityBusy
                    Case "RINGING"
                        Return ContactAvailability.ucAvailabilityBusyIdle
                    Case "HELD"
                        Return ContactAvailability.ucAvailabilityTemporarilyAway
                    Case Else
                        Return ContactAvailability.ucAvailabilityNone
                End Select

            ' Current and next calendar states share one mapping. Anything other than AVAILABLE,
            ' AWAY and BUSY becomes ucCalendarStateUnknown.
            Case ContactInformationType.ucPresenceCurrentCalendarState, ContactInformationType.ucPresenceNextCalendarState
                Select Case sValue
                    Case "AVAILABLE"
                        Return ContactCalendarState.ucCalendarStateAvailable
                    Case "AWAY"
                        Return ContactCalendarState.ucCalendarStateOutOfOffice
                    Case "BUSY"
                        Return ContactCalendarState.ucCalendarStateBusy
                    Case Else
                        Return ContactCalendarState.ucCalendarStateUnknown
                End Select

        End Select

        Return Nothing

PROC_EXIT:
        Exit Function

' Errors are logged and the function returns Nothing.
PROC_ERR:
        Call DealError(Err.Description & "  @  modOfficePresence.ImContact.GetState")
        Resume PROC_EXIT

    End Function

#Region "End of interface methods"

    ''' <summary>
    ''' Returns Nothing, so Office receives no contact settings.
    ''' </summary>
    Public ReadOnly Property Settings() As ContactSettingDictionary Implements IContact.Settings
        Get
            Return Nothing
        End Get
    End Property

    ''' <summary>
    ''' Private implementation of IContact.Uri. It is named Uri1 so it does not clash with the
    ''' public Uri field it returns.
    ''' </summary>
    Private ReadOnly Property Uri1() As String Implements IContact.Uri
        Get
            Return Uri
        End Get
    End Property

    Public Function CanChangeSetting(_contactSetting As ContactSetting) As Boolean Implements IContact.CanChangeSetting
        Throw New NotImplementedException()
    End Function

    Public Function CanMoveToGroup(_targetGroup As Group, _sourceGroup As Group) As Boolean Implements IContact.CanMoveToGroup
        Throw New NotImplementedException()
    End Function

    ''' <summary>
    ''' Accepts every modality, so Office can offer all actions for the contact; StartConversation
    ''' then decides what each request actually does.
    ''' </summary>
    Public Function CanStart(_modalityTypes As ModalityTypes) As Boolean Implements IContact.CanStart
        Call DiagUc("IMContact.CanStart: " & _modalityTypes.ToString)
        Return True
    End Function

    Public Function ChangeSetting(_contactSettingType As ContactSetting, _contactSettingValue As Object, Optional _contactCallback As Object = Nothing, Optional _state As Object = Nothing) As AsynchronousOperation Implements IContact.ChangeSetting
        Throw New NotImplementedException()
    End Function

    Public ReadOnly Property ContactManager() As ContactManager Implements IContact.ContactManager
        Get
            Throw New NotImplementedException()
        End Get
    End Property

    Public Function CreateContactEndpoint(_telephoneUri As String) As ContactEndpoint Implements IContact.CreateContactEndpoint
        Throw New NotImplementedException()
    End Function

    Public ReadOnly Property CustomGroups() As GroupCollection Implements IContact.CustomGroups
        Get
            Throw New NotImplementedException()
        End Get
    End Property

    Public Function GetMultipleContactInformation(_contactInformationTypes() As ContactInformationType) As ContactInformationDictionary Implements IContact.GetMultipleContactInformation
        Throw New NotImplementedException()
    End Function

    Public Function GetOrganizationInformation(_orgInfoTypes As OrganizationStructureTypes, Optional _contactCallback As Object = Nothing, Optional _state As Object = Nothing) As AsynchronousOperation Implements IContact.GetOrganizationInformation
        Throw New NotImplementedException()
    End Function

    Public Function MoveToGroup(_targetGroup As Group, _sourceGroup As Group, Optional _contactCallback As Object = Nothing, Optional _state As Object = Nothing) As AsynchronousOperation Implements IContact.MoveToGroup
        Throw New NotImplementedException()
    End Function

    ''' <summary>
    ''' Marks every contact as enabled for unified communications.
    ''' </summary>
    Public ReadOnly Property UnifiedCommunicationType() As UnifiedCommunicationType Implements IContact.UnifiedCommunicationType
        Get
            Return UnifiedCommunicationType.ucUnifiedCommunicationEnabled
        End Get
    End Property



#End Region

End Class
