''' <summary>
''' Holds the fixed vocabularies that the rest of the program compares against or sends: response
''' results, error codes, event categories and names, resource names, state sets, entity types,
''' request option keys, comparison operators, languages, well-known entity GUID strings, and short
''' class codes for chats, contacts, devices and equipment. Every member is a compile-time Const
''' grouped under a nested class, so callers write names such as ErrorCode.NoData; a Module's
''' members can be used without the module name wherever its namespace is in scope. Nothing here
''' holds state or needs calls in any order. The values matter only where other code matches or
''' stores them, and several text values repeat across classes.
''' </summary>
Public Module Constants

    ''' <summary>
    ''' This and RandomId hold the same asterisk, so code that receives the character cannot tell
    ''' from the value alone which of the two was meant.
    ''' </summary>
    Public Const dbMergeChar = "*"
    Public Const RandomId = "*"

    Public Class ResponseResult
        Public Const Success = "SUCCESS"
        Public Const Failure = "FAILURE"
        Public Const Pending = "PENDING"
    End Class

    ''' <summary>
    ''' Each value is its member name upper-cased with no separators, e.g. CommandNotSupported
    ''' becomes COMMANDNOTSUPPORTED; Unknown and NotAvailable share or resemble text used in the
    ''' state classes below, so an error string is identified by where it arrives, not by its text.
    ''' </summary>
    Public Class ErrorCode
        Public Const NoError = "NOERROR"
        Public Const Aborted = "ABORTED"
        Public Const CommandNotSupported = "COMMANDNOTSUPPORTED"
        Public Const DataError = "DATAERROR"
        Public Const Duplicate = "DUPLICATE"
        Public Const InvalidUser = "INVALIDUSER"
        Public Const MissingParameter = "MISSINGPARAMETER"
        Public Const NoData = "NODATA"
        Public Const NoEntity = "NOENTITY" 'Entity doesn't exist
        Public Const NoPermission = "NOPERMISSION"
        Public Const NoSession = "NOSESSION" 'No session - login failure?
        Public Const NotAvailable = "NOTAVAILABLE"
        Public Const NotHosted = "NOTHOSTED"
        Public Const NotLoggedIn = "NOTLOGGEDIN" 'In aggregated request, one command failed because a previous login failed
        Public Const NotReady = "NOTREADY"
        Public Const WrongState = "WRONGSTATE"
        Public Const WrongType = "WRONGTYPE"
        Public Const NoDestination = "NODESTINATION"
        Public Const NoRows = "NOROWS"
        Public Const Timeout = "TIMEOUT"
        Public Const UnknownCommand = "UNKNOWNCOMMAND"
        Public Const Underlying = "UNDERLYING" 'Problem connecting with the underlying switch
        Public Const Unknown = "UNKNOWN"
    End Class

    ''' <summary>
    ''' Unlike the other classes, these values are mixed case, so an exact ordinal comparison treats
    ''' System and SYSTEM as different.
    ''' </summary>
    Public Class EventCategory
        Public Const System = "System"
        Public Const General = "General"
        Public Const Custom = "Custom"
        Public Const BinaryData = "BinaryData"
    End Class

    ''' <summary>
    ''' CONNECTED also appears in MeetingState and ConnectionState, so an event name and a state
    ''' value can be equal strings.
    ''' </summary>
    Public Class EventName
        Public Const ConnectionFailed = "CONNECTIONFAILED"
        Public Const Connected = "CONNECTED"
        Public Const Disconnected = "DISCONNECTED"
        Public Const Reinit = "REINIT"
        Public Const Ready = "READY"
        Public Const Ping = "PING"
        Public Const PolicyChange = "POLICYCHANGE"
        Public Const SettingsChange = "SETTINGSCHANGE"
        Public Const PackageRequest = "PACKAGEREQUEST"
        Public Const UserChange = "USERCHANGE"
        Public Const Initial = "INITIAL"
        Public Const Add = "ADD"
        Public Const Update = "UPDATE"
        Public Const Remove = "REMOVE"
        Public Const Complete = "COMPLETE"
    End Class

    ''' <summary>
    ''' Defaults.MaxRows is the number 1000, while Options.MaxRows is the text key MaxRows; only the
    ''' class prefix separates the two.
    ''' </summary>
    Public Class Defaults
        Public Const MaxRows = 1000
        ''' <summary>
        ''' This is the IPv4 limited broadcast address: a UDP datagram sent to it reaches hosts on
        ''' the local segment only, since routers do not forward it.
        ''' </summary>
        Public Const FindServer = "255.255.255.255"
        Public Const MaxMessageSize = 250000
    End Class

    Public Class Resources
        Public Const Client = "CLIENT"
        ''' <summary>
        ''' The brackets escape the Operator keyword; callers still write Resources.Operator.
        ''' </summary>
        Public Const [Operator] = "OPERATOR"
        Public Const CRM = "CRM"
        Public Const Outlook = "OUTLOOK"
        Public Const OCS = "OCS"
        Public Const SDK = "SDK"
        Public Const Matching = "MATCHING"
        Public Const Presence = "PRESENCE"
        Public Const HtmlAccess = "HTMLACCESS"
        Public Const Tapi = "TAPI"
    End Class

    ''' <summary>
    ''' Its only value, UNKNOWN, is the same text as the Unknown member of DeviceState,
    ''' MeetingState, ConnectionState, AgentState, Availability and ErrorCode.
    ''' </summary>
    Public Class States
        Public Const Unknown = "UNKNOWN"
    End Class

    'Entity GUIDs (used for finding entities)
    Public Class Guids
        ''' <summary>
        ''' Kept as lower-case strings in the hyphenated form that Guid.ToString() produces, so a
        ''' converted Guid compares equal by plain string match; Guid.Parse accepts either case when
        ''' going the other way.
        ''' </summary>
        Public Const LocalUserId = "10000000-1000-1000-1000-100000000a01"
        Public Const DefaultPolicyId = "10000000-1000-1000-1000-100000000c01"
        Public Const DeptGroupId = "10000000-1000-1000-1000-100000000c02"
        Public Const UnknownDirId = "10000000-1000-1000-1000-100000000c03"
        Public Const AdminPolicyId = "10000000-1000-1000-1000-100000000c04"
        Public Const DefaultSkillId = "10000000-1000-1000-1000-100000000c05"
        Public Const VirtualPbxId = "10000000-1000-1000-1000-100000000c06"
        Public Const MobileConnectionId = "10000000-1000-1000-1000-100000000c07"
        Public Const HqFederationId = "10000000-1000-1000-1000-200000000001"
        Public Const BadId = "eeeeeeee-eeee-eeee-eeee-eeeeeeeeeeee"
        Public Const AllTenantsId = "ffffffff-ffff-ffff-ffff-ffffffffffff"
    End Class

    'Db comparisons 
    Public Class Comparisons
        ''' <summary>
        ''' Operators are two-letter codes except LIKE, whose member name is bracketed because Like
        ''' is a VB keyword.
        ''' </summary>
        Public Const EqualTo = "EQ"
        Public Const NotEqual = "NE"
        Public Const GreaterThan = "GT"
        Public Const GreaterOrEqual = "GE"
        Public Const LessThan = "LT"
        Public Const LessOrEqual = "LE"
        Public Const [Like] = "LIKE"
    End Class

    ''' <summary>
    ''' Values often differ from the English member name, being native spellings without accents,
    ''' e.g. German is DEUTSCH and Czech is CESKY, so code matching on text must use the value, not
    ''' the name.
    ''' </summary>
    Public Class Languages
        Public Const AutoDetect = ""
        Public Const EnglishUK = "ENGLISHUK"
        Public Const EnglishUS = "ENGLISHUS"
        Public Const Arabic = "ARABIC"
        Public Const Brazilian = "BRASILEIRO"
        Public Const Bulgarian = "BULGARIAN"
        Public Const Canadian = "CANADIEN"
        Public Const ChineseS = "CHINESES"
        Public Const ChineseT = "CHINESET"
        Public Const Croatian = "CROATIAN"
        Public Const Czech = "CESKY"
        Public Const Danish = "DANSK"
        Public Const Dutch = "NEDERLANDS"
        Public Const Finnish = "SUOMI"
        Public Const French = "FRANCAIS"
        Public Const German = "DEUTSCH"
        Public Const Greek = "GREEK"
        Public Const Hebrew = "HEBREW"
        Public Const Hungarian = "MAGYAR"
        Public Const Icelandic = "ICELANDIC"
        Public Const Italian = "ITALIANO"
        Public Const Japanese = "JAPANESE"
        Public Const Korean = "KOREAN"
        Public Const Lithuanian = "LITHUANIAN"
        Public Const Norwegian = "NORSK"
        Public Const Polish = "POLSKI"
        Public Const Portuguese = "PORTUGUES"
        Public Const Romanian = "ROMANA"
        Public Const Russian = "RUSSIAN"
        Public Const Serbian = "SERBIAN"
        Public Const Spanish = "ESPANOL"
        Public Const Swedish = "SVENSK"
        Public Const Turkish = "TURKISH"
        Public Const Welsh = "CYMRAEG"
        Public Const Test = "TEST"
    End Class

    'EntityType
    Public Class EntityType
        Public Const AcdSession = "ACDSESSION"
        Public Const AcdSessionHistory = "ACDSESSIONHISTORY"
        Public Const AddressBook = "ADDRESSBOOK"
        Public Const [Call] = "CALL"
        Public Const CallHistory = "CALLHISTORY"
        Public Const Campaign = "CAMPAIGN"
        Public Const CampaignQueue = "CAMPAIGNQUEUE"
        Public Const Chat = "CHAT"
        Public Const Changes = "CHANGES"
        Public Const Company = "COMPANY"
        Public Const CompanyWord = "COMPANYWORD"
        Public Const Computer = "COMPUTER"
        Public Const Connection = "CONNECTION"
        Public Const ConnectionHistory = "CONNECTIONHISTORY"
        Public Const Contact = "CONTACT"
        Public Const Device = "DEVICE"
        Public Const Directory = "DIRECTORY"
        Public Const Enterprise = "ENTERPRISE"
        Public Const Equipment = "EQUIPMENT"
        Public Const ExtraData = "EXTRADATA"
        Public Const Group = "GROUP"
        Public Const linkGroupEntity = "LINKGROUPENTITY"
        Public Const linkPolicyEntity = "LINKPOLICYENTITY"
        Public Const linkSkillEntity = "LINKSKILLENTITY"
        Public Const linkComputerPackage = "LINKCOMPUTERPACKAGE"
        Public Const Media = "MEDIA"
        Public Const Message = "MESSAGE"
        Public Const Monitor = "MONITOR"
        Public Const Package = "PACKAGE"
        Public Const Peer = "PEER"
        Public Const Policy = "POLICY"
        Public Const Rule = "RULE"
        Public Const Question = "QUESTION"
        Public Const Questionnaire = "QUESTIONNAIRE"
        Public Const Service = "SERVICE"
        Public Const Session = "SESSION"
        Public Const SessionHistory = "SESSIONHISTORY"
        Public Const Site = "SITE"
        Public Const Skill = "SKILL"
        Public Const Statistic = "STATISTIC"
        Public Const Survey = "SURVEY"
        Public Const SurveyAnswer = "SURVEYANSWER"
        Public Const SurveyRecord = "SURVEYRECORD"
        Public Const SystemPage = "SYSTEMPAGE"
        Public Const Task = "TASK"
        Public Const Tenant = "TENANT"
        Public Const Thread = "THREAD"
        Public Const User = "USER"
        Public Const UserProfile = "USERPROFILE"
    End Class

    'Request options
    Public Class Options
        ''' <summary>
        ''' These keys are mixed case and several differ from their member names: DeleteNoChildren
        ''' is NoChildren, MonitorInitialValues is InitialValues and ForceDb is Complex.
        ''' </summary>
        Public Const MaxRows = "MaxRows"
        Public Const DeleteNoChildren = "NoChildren"
        Public Const NoCustom = "NoCustom" 'Don't retrieve custom table data
        Public Const MonitorInitialValues = "InitialValues"
        Public Const MonitorChangesOnly = "ChangesOnly"
        Public Const MonitorSendValues = "SendValues"
        Public Const SetCanCreate = "CanCreate" 'When setting data, automatically create entity if it doesnt exist
        Public Const ForceDb = "Complex" 'Retrieve complex entity from database (includes multiple data sources)
        Public Const ForceCache = "ForceCache" 'Retrieve contact from cache only
    End Class


    ''' <summary>
    ''' ONLINE and OFFLINE repeat UserState values, and HELD and RINGING repeat ConnectionState
    ''' values, so a stored string does not show which state set it came from.
    ''' </summary>
    Public Class DeviceState
        Public Const Onhook = "ONHOOK"
        Public Const OffHook = "OFFHOOK"
        Public Const Ringing = "RINGING"
        Public Const Held = "HELD"
        Public Const Online = "ONLINE"
        Public Const Offline = "OFFLINE"
        Public Const Initializing = "INITIALIZING"
        Public Const Failed = "FAILED"
        Public Const NoLicense = "NOLICENSE"
        Public Const NoMonitor = "NOMONITOR"
        Public Const NoCalls = "NOCALLS" 'Failed re:CanMakeCalls
        Public Const Missing = "MISSING"
        Public Const Unknown = "UNKNOWN"
    End Class

    ''' <summary>
    ''' Every code starts with M, which keeps chat codes apart from the C, D and E codes of the
    ''' contact, device and equipment classes below.
    ''' </summary>
    Public Class ChatType
        Public Const GroupMaster = "MA" 'Group description
        Public Const PersonalMaster = "MB" 'Personal description
        Public Const GroupAdmin = "MC"
        Public Const GroupMember = "MD"
        Public Const GroupPrevious = "ME"
        Public Const GroupPhoto = "MF"
        Public Const Message = "MM"
        Public Const Information = "MN"
        Public Const File = "MO"
        Public Const Photo = "MP"
    End Class

    ''' <summary>
    ''' CREATING and STARTING occur only here; the other values are shared with ConnectionState or
    ''' DeviceState.
    ''' </summary>
    Public Class MeetingState
        Public Const None = "NONE"
        Public Const Creating = "CREATING"
        Public Const Starting = "STARTING"
        Public Const Connected = "CONNECTED"
        Public Const Held = "HELD"
        Public Const Failed = "FAILED"
        Public Const Unknown = "UNKNOWN"
    End Class

    ''' <summary>
    ''' This set shares CONNECTED, HELD, BUSY, RINGING and DISCONNECTED with other classes in this
    ''' module, so the enclosing class decides meaning.
    ''' </summary>
    Public Class ConnectionState
        Public Const Dialtone = "DIALTONE"
        Public Const Dialback = "DIALBACK"
        Public Const Dialing = "DIALING"
        Public Const Network = "NETWORK"
        Public Const Connected = "CONNECTED"
        Public Const Held = "HELD"
        Public Const Busy = "BUSY"
        Public Const Parked = "PARKED"
        Public Const HeldXfer = "HELDXFER"
        Public Const Conferenced = "CONFERENCED"
        Public Const Ringback = "RINGBACK"
        Public Const Ringing = "RINGING"
        Public Const Disconnected = "DISCONNECTED"
        Public Const Transfering = "TRANSFERING"
        Public Const Completed = "COMPLETED"
        Public Const Unknown = "UNKNOWN"
    End Class
    ''' <summary>
    ''' BREAK and BUSY are also Availability values, and BUSY is also a UserState and
    ''' ConnectionState value.
    ''' </summary>
    Public Class AgentState
        Public Const LoggedOut = "LOGGEDOUT"
        Public Const Available = "AVAILABLE"
        Public Const Break = "BREAK"
        Public Const Busy = "BUSY"
        Public Const Wrapup = "WRAPUP"
        Public Const Unknown = "UNKNOWN"
    End Class


    ''' <summary>
    ''' BUSY and IDLE here have the same text as the matching Availability members.
    ''' </summary>
    Public Class UserState
        Public Const Offline = "OFFLINE"
        Public Const Online = "ONLINE"
        Public Const Busy = "BUSY"
        Public Const Idle = "IDLE"
    End Class

    ''' <summary>
    ''' None and Unknown are distinct strings, so a check for one does not match the other.
    ''' </summary>
    Public Class Availability
        Public Const Available = "AVAILABLE"
        Public Const Busy = "BUSY"
        Public Const Webinar = "WEBINAR"
        Public Const Away = "AWAY"
        Public Const Break = "BREAK"
        Public Const Idle = "IDLE"
        Public Const Unavailable = "UNAVAILABLE"
        Public Const Holiday = "HOLIDAY"
        Public Const Traveling = "TRAVELING"
        Public Const NotWorktime = "NOTWORKTIME"
        Public Const Unknown = "UNKNOWN"
        Public Const None = "NONE"
    End Class

    ''' <summary>
    ''' Unknown is CK, not CU, which belongs to User; mixing them up would classify unknown contacts
    ''' as users.
    ''' </summary>
    Public Class ContactClass
        Public Const Unknown = "CK"
        Public Const Agent = "CA" 'ACD Agent
        Public Const Internal = "CI" 'Internal
        Public Const External = "CE" 'External
        Public Const Foreign = "CF" 'Foreign
        Public Const User = "CU" 'User
    End Class

    ''' <summary>
    ''' Codes start with D, e.g. Extension is DE and Trunk is DT, matching the letter pattern of the
    ''' sibling class sets.
    ''' </summary>
    Public Class DeviceClass
        Public Const Extension = "DE"
        Public Const Agent = "DA"
        Public Const Channel = "DC"
        Public Const Trunk = "DT"
        Public Const Group = "DG" 'ACD Group
        Public Const Park = "DP" 'Call park
        Public Const SpeedDial = "DS"
        Public Const Virtual = "DV" 'Virtual extension
    End Class

    ''' <summary>
    ''' Codes start with E: PBX is EP, Recorder is ER and VoiceMail is EV.
    ''' </summary>
    Public Class EquipmentClass
        Public Const PBX = "EP"
        Public Const Recorder = "ER"
        Public Const VoiceMail = "EV"
    End Class

End Module
