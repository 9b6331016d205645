' Stands in for Microsoft.Lync.Model (the Lync client SDK), which no package serves: only the members that
' 019_UCClientUI's modLync calls. No Lync client runs here, so GetClient and GetAutomation fail as they do
' when Lync is not running, and modLync's callers take that path.
Namespace Microsoft.Lync.Model
  Public Enum ClientState
    SignedOut = 0
    SignedIn = 1
  End Enum
  Public Enum ContactInformationType
    Availability
    Activity
    AdditionalEndpoints
  End Enum
  Public Enum PublishableContactInformationType
    Availability
    Activity
    PersonalNote
  End Enum
  Public Enum ContactAvailability
    Busy = 6500
    DoNotDisturb = 9500
  End Enum
  Public Enum ContactEndpointType
    Work = 0
    Mobile = 1
    Home = 2
    Other = 3
    Lync = 4
  End Enum
  Public Class ClientStateChangedEventArgs : Inherits EventArgs
  End Class
  Public Class ContactInformationChangedEventArgs : Inherits EventArgs
  End Class
  Public Class ContactSettingChangedEventArgs : Inherits EventArgs
  End Class

  Public Class LyncClient
    Public Event StateChanged(sender As Object, e As ClientStateChangedEventArgs)
    Public Event ClientDisconnected(sender As Object, e As EventArgs)
    Public ReadOnly Property State As ClientState
    Public ReadOnly Property Self As Self
    Public ReadOnly Property ContactManager As ContactManager
    Public Shared Function GetClient() As LyncClient
      Throw New InvalidOperationException("The Lync client is not running.")
    End Function
    Public Shared Function GetAutomation() As Extensibility.Automation
      Throw New InvalidOperationException("The Lync client is not running.")
    End Function
  End Class
  Public Class Self
    Public ReadOnly Property Contact As Contact
    ''' <summary>
    ''' Returns Nothing and never calls the callback, unlike the Lync SDK, whose Begin methods
    ''' return an IAsyncResult to pass to the matching End method.
    ''' </summary>
    Public Function BeginPublishContactInformation(values As IDictionary(Of PublishableContactInformationType, Object), callback As AsyncCallback, state As Object) As IAsyncResult
      Return Nothing
    End Function
  End Class
  Public Class Contact
    Public Event ContactInformationChanged(sender As Object, e As ContactInformationChangedEventArgs)
    Public Event SettingChanged(sender As Object, e As ContactSettingChangedEventArgs)
    Public ReadOnly Property Uri As String
    Public ReadOnly Property CustomGroups As List(Of Group.Group)
    Public Function GetContactInformation(type As ContactInformationType) As Object
      Return Nothing
    End Function
  End Class
  Public Class ContactEndpoint
    Public ReadOnly Property Uri As String
    Public ReadOnly Property Type As ContactEndpointType
  End Class
  Public Class ContactManager
    Public ReadOnly Property Groups As New List(Of Group.Group)
    Public Function GetContactByUri(uri As String) As Contact
      Return Nothing
    End Function
  End Class
End Namespace

Namespace Microsoft.Lync.Model.Group
  Public Enum GroupType
    CustomGroup
    OtherGroup
  End Enum
  Public Class Group
    Public ReadOnly Property Type As GroupType
    ''' <summary>
    ''' Gives no IAsyncResult and never invokes the callback, unlike the SDK; EndAddContact below
    ''' accepts the Nothing and does nothing.
    ''' </summary>
    Public Function BeginAddContact(contact As Contact, callback As AsyncCallback, state As Object) As IAsyncResult
      Return Nothing
    End Function
    Public Sub EndAddContact(result As IAsyncResult)
    End Sub
    Public Function BeginRemoveContact(contact As Contact, callback As AsyncCallback, state As Object) As IAsyncResult
      Return Nothing
    End Function
  End Class
End Namespace

Namespace Microsoft.Lync.Model.Conversation
  Public Enum ConversationState
    Active
    Terminated
  End Enum
  Public Class ConversationStateChangedEventArgs : Inherits EventArgs
    Public ReadOnly Property NewState As ConversationState
  End Class
  Public Class Participant
    Public ReadOnly Property Contact As Contact
  End Class
  Public Class Conversation
    Public Event StateChanged As EventHandler(Of ConversationStateChangedEventArgs)
    Public ReadOnly Property Participants As New List(Of Participant)
    Public Function AddParticipant(contact As Contact) As Participant
      Return Nothing
    End Function
    Public Function RemoveParticipant(participant As Participant) As Boolean
      Return False
    End Function
    Public Sub [End]()
    End Sub
  End Class
End Namespace

Namespace Microsoft.Lync.Model.Extensibility
  Public Enum AutomationModalities
    InstantMessage = 1
    Audio = 2
  End Enum
  Public Enum AutomationModalitySettings
    Subject
  End Enum
  Public Class ConversationWindow
    Public ReadOnly Property Conversation As Conversation.Conversation
  End Class
  Public Class Automation
    ''' <summary>
    ''' Returns Nothing without calling the callback, unlike the SDK, so EndStartConversation gets
    ''' Nothing and yields no window.
    ''' </summary>
    Public Function BeginStartConversation(modalities As AutomationModalities, participants As IEnumerable(Of String), settings As IDictionary(Of AutomationModalitySettings, Object), callback As AsyncCallback, state As Object) As IAsyncResult
      Return Nothing
    End Function
    Public Function EndStartConversation(result As IAsyncResult) As ConversationWindow
      Return Nothing
    End Function
  End Class
End Namespace
