' Serves the Office client's contact-manager requests over COM. It owns one
' MyIMClientContactSubscription, which every CreateSubscription call returns, so all subscribers
' share a single contact list. Lookup answers asynchronously: it returns a MyAsynchronousOperation
' at once and queues Lookup_Async on the thread pool. Lookup_Async builds a MyIMContact from the
' lookup string and reports its URI through the caller's callback, together with that same
' operation object. GetContactByUri builds contacts the same way but returns them directly.
Imports Microsoft.Office.Uc
Imports System.Runtime.InteropServices
Imports System.Threading

''' <summary>
''' The source-interfaces attribute exposes the three group and search-provider events to COM sinks
''' through _IContactManagerEvents.
''' </summary>
<ClassInterface(ClassInterfaceType.None)> _
<ComVisible(True)> _
<ComSourceInterfaces(GetType(_IContactManagerEvents))> _
Public Class MyIMContactMgr
    Implements ContactManager
    Implements IContactManager

#Region "Events"
    Public Event OnGroupAdded As _IContactManagerEvents_OnGroupAddedEventHandler Implements ContactManager.OnGroupAdded
    Public Event OnGroupRemoved As _IContactManagerEvents_OnGroupRemovedEventHandler Implements ContactManager.OnGroupRemoved
    Public Event OnSearchProviderStateChanged As _IContactManagerEvents_OnSearchProviderStateChangedEventHandler Implements ContactManager.OnSearchProviderStateChanged
#End Region

    ''' <summary>
    ''' Created with the manager and never replaced, so its subscribed-contact string lives as long
    ''' as this manager does.
    ''' </summary>
    Private m_Subscription As New MyIMClientContactSubscription

    ''' <summary>
    ''' Logs creation, so a trace shows when the client first created the manager.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        DiagUc("Created IMContactManager")
    End Sub

    ''' <summary>
    ''' Returns the same instance on every call, so two subscriptions made by the client add to and
    ''' remove from one shared list.
    ''' </summary>
    Public Function CreateSubscription() As ContactSubscription Implements IContactManager.CreateSubscription
        Return m_Subscription
    End Function

    Public Function Lookup(ByVal _lookupString As String, Optional ByVal _contactsAndGroupsCallback As Object = Nothing, Optional ByVal _state As Object = Nothing) As AsynchronousOperation Implements IContactManager.Lookup
        DiagUc("IMContactMgr.Lookup: " & _lookupString)
        ' This object is both returned to the caller and passed to the callback, so the callback
        ' receives the operation the caller already holds.
        Dim Result As New MyAsynchronousOperation
        'Just assume the lookup succeeds.
        ThreadPool.QueueUserWorkItem(AddressOf Lookup_Async, New Object() {_lookupString, _contactsAndGroupsCallback, Result})
        ' Returns before the work item runs, so the callback fires later on a thread-pool thread,
        ' not on the calling thread.
        Return Result
    End Function

    ''' <summary>
    ''' Unpacks the state array by position; the order of string, callback and result must match the
    ''' array built in Lookup.
    ''' </summary>
    Private Sub Lookup_Async(ByVal state As Object)
        Dim Lookup As String = state(0)
        ' The callback arrives as Object and is converted to _IContactsAndGroupsCallback here. A
        ' Nothing callback skips the notification, but the contact is still built.
        Dim OnLookupDelegate As _IContactsAndGroupsCallback = state(1)
        Dim Result As MyAsynchronousOperation = state(2)
        ' The reported URI comes from the MyIMContact built from the lookup string, not from the
        ' string itself.
        Dim Contact = New MyIMContact(Lookup)
        If OnLookupDelegate IsNot Nothing Then
            OnLookupDelegate.OnLookup(Me, Contact.Uri, Result)
        End If
    End Sub

    Public Function AddCustomGroup(ByVal _customGroupName As String, Optional ByVal _contactsAndGroupsCallback As Object = Nothing, Optional ByVal _state As Object = Nothing) As AsynchronousOperation Implements IContactManager.AddCustomGroup
        DiagUc("#IMContactMgr.AddCustomGroup: " & _customGroupName)
        Throw New NotImplementedException
    End Function

    Public Function AddDistributionGroup(ByVal _distributionGroup As DistributionGroup, Optional ByVal _contactsAndGroupsCallback As Object = Nothing, Optional ByVal _state As Object = Nothing) As AsynchronousOperation Implements IContactManager.AddDistributionGroup
        DiagUc("#IMContactMgr.AddDistributionGroup: " & _distributionGroup.Name)
        Throw New NotImplementedException
    End Function

    Public Function GetContactByTel(ByVal _telUri As String) As Microsoft.Office.Uc.Contact Implements IContactManager.GetContactByTel
        DiagUc("#IMContactMgr.GetContactByTel: " & _telUri)
        Throw New NotImplementedException
    End Function

    Public Function GetContactByUri(ByVal _contactUri As String) As Microsoft.Office.Uc.Contact Implements IContactManager.GetContactByUri
        ' Builds a new MyIMContact on each call with no cache, so two calls with the same URI
        ' return distinct objects.
        Dim NewContact As New MyIMContact(_contactUri)
        Return NewContact
    End Function

    Public Function GetExpertSearchQueryString(ByVal _searchString As String) As String Implements IContactManager.GetExpertSearchQueryString
        DiagUc("#IMContactMgr.GetExpertSearchQueryString: " & _searchString)
        Throw New NotImplementedException
    End Function

    Public Function GetSearchFields() As SearchFields Implements IContactManager.GetSearchFields
        DiagUc("#IMContactMgr.GetSearchFields")
        Throw New NotImplementedException
    End Function

    Public Function GetSearchProviderID(ByVal _provider As SearchProviders) As String Implements IContactManager.GetSearchProviderID
        DiagUc("#IMContactMgr.GetSearchProviderID: " & _provider.ToString)
        Throw New NotImplementedException
    End Function

    Public Function GetSearchProviderStatus(ByVal _provider As SearchProviders) As SearchProviderStatusType Implements IContactManager.GetSearchProviderStatus
        DiagUc("#IMContactMgr.GetSearchProviderStatus: " & _provider.ToString)
        Throw New NotImplementedException
    End Function

    Public Function GetSelfContact() As Microsoft.Office.Uc.Contact Implements IContactManager.GetSelfContact
        DiagUc("#IMContactMgr.GetSelfContact")
        Throw New NotImplementedException
    End Function

    ReadOnly Property Groups() As GroupCollection Implements IContactManager.Groups
        Get
            DiagUc("#IMContactManager.Groups")
            Throw New NotImplementedException
        End Get
    End Property

    Public Function RemoveContactFromAllGroups(ByVal _contact As Microsoft.Office.Uc.Contact, Optional ByVal _contactsAndGroupsCallback As Object = Nothing, Optional ByVal _state As Object = Nothing) As AsynchronousOperation Implements IContactManager.RemoveContactFromAllGroups
        DiagUc("#IMContactMgr.RemoveContactFromAllGroups: " & _contact.Uri)
        Throw New NotImplementedException
    End Function

    Public Function RemoveGroup(ByVal _group As Group, Optional ByVal _contactsAndGroupsCallback As Object = Nothing, Optional ByVal _state As Object = Nothing) As AsynchronousOperation Implements IContactManager.RemoveGroup
        DiagUc("IMContactMgr.RemoveGroup")
        Throw New NotImplementedException
    End Function

    Public Sub ResumeSubscriptions() Implements IContactManager.ResumeSubscriptions
        DiagUc("IMContactMgr.ResumeSubscriptions")
        Throw New NotImplementedException
    End Sub

    Public Function Search(ByVal _searchString As String, Optional ByVal _providers As SearchProviders = SearchProviders.ucSearchProviderDefault, Optional ByVal _searchFields As SearchFields = SearchFields.ucSearchAllFields, Optional ByVal _searchOptions As SearchOptions = SearchOptions.ucSearchDefault, Optional ByVal _maxResults As UInteger = 30, Optional ByVal _contactsAndGroupsCallback As Object = Nothing, Optional ByVal _state As Object = Nothing) As AsynchronousOperation Implements IContactManager.Search
        DiagUc("IMContactMgr.Search")
        Throw New NotImplementedException
    End Function

    Public Sub SuspendSubscriptions() Implements IContactManager.SuspendSubscriptions
        DiagUc("IMContactMgr.SuspendSubscriptions")
        Throw New NotImplementedException
    End Sub


End Class
