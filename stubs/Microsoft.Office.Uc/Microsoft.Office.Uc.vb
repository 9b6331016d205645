' Stands in for Microsoft.Office.Uc, the Office presence-provider interop (UCCollaborationLib), which no package
' serves: only the interfaces, enumerations and delegates that 019_UCClientUI's Office presence classes implement
' or name. Office is not here to call them; they let that code compile and run as written.
Namespace Microsoft.Office.Uc

  Public Enum AutomationModalities
    uiaConversationModeAudio = 1
    uiaConversationModeInstantMessage = 2
    uiaConversationModeVideo = 4
  End Enum
  Public Enum ClientState
    ucClientStateSignedIn = 0
  End Enum
  Public Enum ContactAvailability
    ucAvailabilityBusy = 0
    ucAvailabilityBusyIdle = 1
    ucAvailabilityDoNotDisturb = 2
    ucAvailabilityFree = 3
    ucAvailabilityNone = 4
    ucAvailabilityOffline = 5
    ucAvailabilityTemporarilyAway = 6
  End Enum
  Public Enum ContactCalendarState
    ucCalendarStateAvailable = 0
    ucCalendarStateBusy = 1
    ucCalendarStateOutOfOffice = 2
    ucCalendarStateUnknown = 3
  End Enum
  Public Enum ContactInformationType
    ucPresenceActivityId = 0
    ucPresenceAttributionString = 1
    ucPresenceAvailability = 2
    ucPresenceCapabilityString = 3
    ucPresenceCompany = 4
    ucPresenceContactEndpoints = 5
    ucPresenceContactType = 6
    ucPresenceCurrentCalendarState = 7
    ucPresenceCustomActivity = 8
    ucPresenceDefaultNoteType = 9
    ucPresenceDepartment = 10
    ucPresenceDescription = 11
    ucPresenceDisplayName = 12
    ucPresenceEmailAddresses = 13
    ucPresenceFirstName = 14
    ucPresenceHomePageUrl = 15
    ucPresenceIconUrl = 16
    ucPresenceIdleStartTime = 17
    ucPresenceInstantMessageAddresses = 18
    ucPresenceLastName = 19
    ucPresenceLocationName = 20
    ucPresenceMeetingLocation = 21
    ucPresenceMeetingSubject = 22
    ucPresenceNextCalendarState = 23
    ucPresenceNextCalendarStateStartTime = 24
    ucPresenceOffice = 25
    ucPresenceOutOfficeNote = 26
    ucPresencePersonalNote = 27
    ucPresencePhoto = 28
    ucPresencePrimaryEmailAddress = 29
    ucPresenceSourceNetwork = 30
    ucPresenceTimeZone = 31
    ucPresenceTimeZoneBias = 32
    ucPresenceTitle = 33
  End Enum
  Public Enum ContactType
    ucContactPresentityPerson = 0
  End Enum
  Public Enum OIInterface
    oiInterfaceIAutomation = 0
    oiInterfaceILyncClient = 1
  End Enum
  Public Enum SearchFields
    ucSearchAllFields = 0
  End Enum
  Public Enum SearchOptions
    ucSearchDefault = 0
  End Enum
  Public Enum SearchProviders
    ucSearchProviderDefault = 0
  End Enum
  Public Enum SourceNetworkType
    ucSourceNetworkEnterprise = 0
  End Enum
  Public Enum SupportedFeatures
    ucAllFeatures = 0
  End Enum
  Public Enum UnifiedCommunicationType
    ucUnifiedCommunicationEnabled = 0
  End Enum
  Public Interface AccessPermission
  End Interface
  Public Interface ApplicationRegistration
  End Interface
  Public Interface AutomationModalitySettings
  End Interface
  Public Interface ClientType
  End Interface
  Public Interface ConferenceScheduler
  End Interface
  Public Interface Contact
    Inherits IContact
    Inherits _IContactEvents_Event
  End Interface
  Public Interface ContactEndpoint
  End Interface
  Public Interface ContactEndpointType
  End Interface
  Public Interface ContactInformationDictionary
    Inherits IContactInformationDictionary
  End Interface
  Public Interface ContactSetting
  End Interface
  Public Interface ContactSettingDictionary
  End Interface
  Public Interface ContactSubscriptionRefreshRate
  End Interface
  Public Interface Conversation
  End Interface
  Public Interface ConversationManager
  End Interface
  Public Interface ConversationWindow
  End Interface
  Public Interface CustomAvailabilityState
  End Interface
  Public Interface DelegatorClient
  End Interface
  Public Interface DeviceManager
  End Interface
  Public Interface DistributionGroup
    ReadOnly Property Name As String
  End Interface
  Public Interface Group
  End Interface
  Public Interface GroupCollection
  End Interface
  Public Interface LyncClientCapabilityTypes
  End Interface
  Public Interface ModalityTypes
  End Interface
  Public Enum OIFeature
    None = 0
  End Enum
  Public Interface OrganizationStructureTypes
  End Interface
  Public Interface Phone
  End Interface
  Public Interface PublishableContactInformationType
  End Interface
  Public Interface SearchProviderStatusType
  End Interface
  Public Interface SettingItemTypeInternal
  End Interface
  Public Interface SignInConfiguration
  End Interface
  Public Interface Utilities
  End Interface
  Public Interface _IClientEvents
  End Interface
  Public Interface _IContactEvents
  End Interface
  ''' <summary>
  ''' These delegates take no arguments, while the interop's event delegates pass the object that
  ''' raised the event and, for information changes, its event data. A handler wired to them here
  ''' therefore cannot learn which contact changed or what changed.
  ''' </summary>
  Public Delegate Sub _IContactEvents_OnContactInformationChangedEventHandler()
  Public Delegate Sub _IContactEvents_OnSettingChangedEventHandler()
  Public Delegate Sub _IContactEvents_OnUriChangedEventHandler()
  Public Interface _IContactManagerEvents
  End Interface
  Public Delegate Sub _IContactManagerEvents_OnGroupAddedEventHandler()
  Public Delegate Sub _IContactManagerEvents_OnGroupRemovedEventHandler()
  Public Delegate Sub _IContactManagerEvents_OnSearchProviderStateChangedEventHandler()
  Public Interface _IContactsAndGroupsCallback
    Sub OnLookup(_source As ContactManager, _lookupString As String, _asyncOperation As AsynchronousOperation)
  End Interface
  Public Interface _ILyncClientEvents
  End Interface
  Public Interface _ISelfEvents
  End Interface
  Public Delegate Sub _ISelfEvents_OnPhonesChangedEventHandler()
  Public Delegate Sub _ISelfEvents_OnResiliencyModeChangedEventHandler()
  Public Interface _IUCOfficeIntegrationEvents
  End Interface
  Public Interface AsynchronousOperation
    ReadOnly Property StatusCode() As Integer
    ReadOnly Property AsyncState() As Object
    Sub CancelOperation()
    ReadOnly Property DiagnosticCode() As Integer
    ReadOnly Property IsCompleted() As Boolean
    ReadOnly Property IsSucceeded() As Boolean
    ReadOnly Property IsCancelable() As Boolean
  End Interface
  Public Interface ContactInformationChangedEventData
    ReadOnly Property ChangedContactInformation() As ContactInformationType()
  End Interface
  Public Interface ContactManager
    Inherits IContactManager
    Event OnGroupAdded As _IContactManagerEvents_OnGroupAddedEventHandler
    Event OnGroupRemoved As _IContactManagerEvents_OnGroupRemovedEventHandler
    Event OnSearchProviderStateChanged As _IContactManagerEvents_OnSearchProviderStateChangedEventHandler
  End Interface
  Public Interface ContactSubscription
    Sub AddContact(ByVal _contact As Contact)
    Sub RemoveContact(ByVal _contact As Contact)
    Sub Subscribe(ByVal _subscriptionFreshness As ContactSubscriptionRefreshRate, ByVal _contactInformationTypes() As ContactInformationType)
    Sub AddContactByUri(ByVal _contactUri As String)
    Sub AddContacts(ByVal _contacts() As Contact)
    ReadOnly Property Contacts() As Contact()
    ReadOnly Property LastSubscribedContactInformation() As ContactInformationType()
    ReadOnly Property LastSubscribedRefreshRate() As ContactSubscriptionRefreshRate
    Sub Unsubscribe()
  End Interface
  Public Interface IAutomation
    Function StartConversation(ByVal _conversationModes As AutomationModalities, ByVal _participantUris() As String, ByVal _contextTypes() As AutomationModalitySettings, ByVal _contextDatas() As Object) As ConversationWindow
    Function GetConversationWindow(ByVal _conversation As Conversation) As ConversationWindow
    Function JoinConference(ByVal _conferenceUrl As String) As ConversationWindow
    Sub LaunchAddContactWizard(Optional ByVal _contactEmail As String = "0")
    Function StartConversationEx(ByVal _conversationModes As AutomationModalities, ByVal _participantUris() As String, ByVal _contextTypes() As AutomationModalitySettings, ByVal _contextDatas() As Object, Optional ByVal _callback As Object = Nothing, Optional ByVal _state As Object = Nothing) As AsynchronousOperation
    Function JoinConferenceEx(ByVal _conferenceUrl As String, Optional ByVal _parentHWND As Long = 0, Optional ByVal _callback As Object = Nothing, Optional ByVal _state As Object = Nothing) As AsynchronousOperation
  End Interface
  Public Interface IContact
    Function BatchGetContactInformation(_contactInformationTypes() As ContactInformationType) As ContactInformationDictionary
    Function GetContactInformation(_contactInformationType As ContactInformationType) As Object
    ReadOnly Property Settings() As ContactSettingDictionary
    ReadOnly Property Uri() As String
    Function CanChangeSetting(_contactSetting As ContactSetting) As Boolean
    Function CanMoveToGroup(_targetGroup As Group, _sourceGroup As Group) As Boolean
    Function CanStart(_modalityTypes As ModalityTypes) As Boolean
    Function ChangeSetting(_contactSettingType As ContactSetting, _contactSettingValue As Object, Optional _contactCallback As Object = Nothing, Optional _state As Object = Nothing) As AsynchronousOperation
    ReadOnly Property ContactManager() As ContactManager
    Function CreateContactEndpoint(_telephoneUri As String) As ContactEndpoint
    ReadOnly Property CustomGroups() As GroupCollection
    Function GetMultipleContactInformation(_contactInformationTypes() As ContactInformationType) As ContactInformationDictionary
    Function GetOrganizationInformation(_orgInfoTypes As OrganizationStructureTypes, Optional _contactCallback As Object = Nothing, Optional _state As Object = Nothing) As AsynchronousOperation
    Function MoveToGroup(_targetGroup As Group, _sourceGroup As Group, Optional _contactCallback As Object = Nothing, Optional _state As Object = Nothing) As AsynchronousOperation
    ReadOnly Property UnifiedCommunicationType() As UnifiedCommunicationType
  End Interface
  Public Interface IContactInformationDictionary
    Function GetKeyAt(ByVal _index As Integer) As ContactInformationType
    Function GetValueAt(ByVal _index As Integer) As Object
    ReadOnly Property Keys() As ContactInformationType()
    ReadOnly Property Values() As Object()
    Function ContainsKey(ByVal _key As ContactInformationType) As Boolean
    ReadOnly Property Count() As Integer
    ReadOnly Property Item(ByVal _key As ContactInformationType) As Object
    Function TryGetValue(ByVal _key As ContactInformationType, ByRef _value As Object) As Boolean
  End Interface
  Public Interface IContactManager
    Function CreateSubscription() As ContactSubscription
    Function Lookup(ByVal _lookupString As String, Optional ByVal _contactsAndGroupsCallback As Object = Nothing, Optional ByVal _state As Object = Nothing) As AsynchronousOperation
    Function AddCustomGroup(ByVal _customGroupName As String, Optional ByVal _contactsAndGroupsCallback As Object = Nothing, Optional ByVal _state As Object = Nothing) As AsynchronousOperation
    Function AddDistributionGroup(ByVal _distributionGroup As DistributionGroup, Optional ByVal _contactsAndGroupsCallback As Object = Nothing, Optional ByVal _state As Object = Nothing) As AsynchronousOperation
    Function GetContactByTel(ByVal _telUri As String) As Contact
    Function GetContactByUri(ByVal _contactUri As String) As Contact
    Function GetExpertSearchQueryString(ByVal _searchString As String) As String
    Function GetSearchFields() As SearchFields
    Function GetSearchProviderID(ByVal _provider As SearchProviders) As String
    Function GetSearchProviderStatus(ByVal _provider As SearchProviders) As SearchProviderStatusType
    Function GetSelfContact() As Contact
    ReadOnly Property Groups() As GroupCollection
    Function RemoveContactFromAllGroups(ByVal _contact As Contact, Optional ByVal _contactsAndGroupsCallback As Object = Nothing, Optional ByVal _state As Object = Nothing) As AsynchronousOperation
    Function RemoveGroup(ByVal _group As Group, Optional ByVal _contactsAndGroupsCallback As Object = Nothing, Optional ByVal _state As Object = Nothing) As AsynchronousOperation
    Sub ResumeSubscriptions()
    Function Search(ByVal _searchString As String, Optional ByVal _providers As SearchProviders = SearchProviders.ucSearchProviderDefault, Optional ByVal _searchFields As SearchFields = SearchFields.ucSearchAllFields, Optional ByVal _searchOptions As SearchOptions = SearchOptions.ucSearchDefault, Optional ByVal _maxResults As UInteger = 30, Optional ByVal _contactsAndGroupsCallback As Object = Nothing, Optional ByVal _state As Object = Nothing) As AsynchronousOperation
    Sub SuspendSubscriptions()
  End Interface
  Public Interface ILyncClient
    ReadOnly Property Capabilities() As LyncClientCapabilityTypes
    Function CreateApplicationRegistration(_appGuid As String, _appName As String) As ApplicationRegistration
    ReadOnly Property DelegatorClients As DelegatorClient()
    ReadOnly Property DeviceManager As DeviceManager
    Function Initialize(_clientName As String, Optional _version As String = "0", Optional _clientShortName As String = "0", Optional _clientNameAbbreviation As String = "0", Optional _clientLongName As String = "0", Optional _supportedFeatures As SupportedFeatures = SupportedFeatures.ucAllFeatures, Optional _CommunicatorClientCallback As Object = Nothing, Optional _state As Object = Nothing) As AsynchronousOperation
    ReadOnly Property InSuppressedMode As Boolean
    Function Shutdown(Optional _CommunicatorClientCallback As Object = Nothing, Optional _state As Object = Nothing) As AsynchronousOperation
    Function SignIn(Optional _userUri As String = "0", Optional _domainAndUsername As String = "0", Optional _password As String = "0", Optional _CommunicatorClientCallback As Object = Nothing, Optional _state As Object = Nothing) As AsynchronousOperation
    ReadOnly Property SignInConfiguration As SignInConfiguration
    Function SignOut(Optional _CommunicatorClientCallback As Object = Nothing, Optional _state As Object = Nothing) As AsynchronousOperation
    ReadOnly Property State As ClientState
    ReadOnly Property Utilities As Utilities
    ReadOnly Property Uri() As String
    ReadOnly Property ConferenceScheduler() As ConferenceScheduler
    ReadOnly Property ContactManager() As ContactManager
    ReadOnly Property ConversationManager() As ConversationManager
    ReadOnly Property Self() As [Self]
    ReadOnly Property Type() As ClientType
  End Interface
  Public Interface ISelf
    Function CanSetPhone(ByVal _phoneType As ContactEndpointType) As Boolean
    ReadOnly Property Contact() As Contact
    Function GetPhone(ByVal _phoneType As ContactEndpointType) As Phone
    Function GetPublishableCustomAvailabilityStates(Optional ByVal _localeId As Integer = 0) As CustomAvailabilityState()
    Function GetSettingInternal(ByVal _settingItem As SettingItemTypeInternal) As Object
    ReadOnly Property IsInResiliencyMode() As Boolean
    ReadOnly Property Permissions() As AccessPermission()
    ReadOnly Property Phones() As Phone()
    ReadOnly Property PhotoDisplayed() As Boolean
    Function PublishContactInformation(ByVal _publishablePresenceItemTypes() As PublishableContactInformationType, ByVal _publishablePresenceItemValues() As Object, Optional ByVal _selfCallback As Object = Nothing, Optional ByVal _state As Object = Nothing) As AsynchronousOperation
    Function RemovePhone(ByVal _phoneType As ContactEndpointType, Optional ByVal _selfCallback As Object = Nothing, Optional ByVal _state As Object = Nothing) As AsynchronousOperation
    Function SetPhones(ByVal _phones() As Phone, Optional ByVal _selfCallback As Object = Nothing, Optional ByVal _state As Object = Nothing) As AsynchronousOperation
    ReadOnly Property TestCallEndpoint() As ContactEndpoint
    Function CreatePhone(ByVal _phoneType As ContactEndpointType, ByVal _phoneUri As String, Optional ByVal _toBePublished As Boolean = True) As Phone
    Function SetPhone(ByVal _phoneType As ContactEndpointType, ByVal _phoneUri As String, Optional ByVal _toBePublished As Boolean = True, Optional ByVal _selfCallback As Object = Nothing, Optional ByVal _state As Object = Nothing) As AsynchronousOperation
  End Interface
  Public Interface IUCOfficeIntegration
    Function GetAuthenticationInfo(ByVal _version As String) As String
    Function GetInterface(ByVal _version As String, ByVal _interface As OIInterface) As Object
    Function GetSupportedFeatures(ByVal _version As String) As OIFeature
  End Interface
  Public Interface Self
    Inherits ISelf
    Event OnPhonesChanged As _ISelfEvents_OnPhonesChangedEventHandler
    Event OnResiliencyModeChanged As _ISelfEvents_OnResiliencyModeChangedEventHandler
  End Interface
  Public Interface _IContactEvents_Event
    Event OnContactInformationChanged As _IContactEvents_OnContactInformationChangedEventHandler
    Event OnSettingChanged As _IContactEvents_OnSettingChangedEventHandler
    Event OnUriChanged As _IContactEvents_OnUriChangedEventHandler
  End Interface
End Namespace
