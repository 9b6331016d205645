' Tracks the Office client's subscribed contacts as a single comma-delimited string of URIs. It
' logs that list when a subscription is requested after the list has changed. AddContact and
' RemoveContact edit the string, and Subscribe compares it with the copy it last logged.
Imports Microsoft.Office.Uc
Imports System.Runtime.InteropServices

<ClassInterface(ClassInterfaceType.None)> _
<ComVisible(True)> _
Public Class MyIMClientContactSubscription
    Implements ContactSubscription


    ''' <summary>
    ''' Always starts and ends with a comma, as in ",u1,u2,", so each URI is matched whole as
    ''' ",uri," and a longer URI that contains it is not hit.
    ''' </summary>
    Private m_Subscribed As String = ","

    'Actually does nothing but allow Office client to add users to the "buddy list" of the Office client.

    Public Sub AddContact(ByVal _contact As Microsoft.Office.Uc.Contact) Implements ContactSubscription.AddContact
        ' Removes any earlier entry case-insensitively and then appends, so a URI appears once and
        ' moves to the end: adding U1 to ",u1,u2," gives ",u2,U1,".
        m_Subscribed = Replace(m_Subscribed, "," & _contact.Uri & ",", ",", , , CompareMethod.Text) & _contact.Uri & ","
    End Sub

    Public Sub RemoveContact(ByVal _contact As Microsoft.Office.Uc.Contact) Implements ContactSubscription.RemoveContact
        m_Subscribed = Replace(m_Subscribed, "," & _contact.Uri & ",", ",", , , CompareMethod.Text)
    End Sub

    Public Sub Subscribe(ByVal _subscriptionFreshness As ContactSubscriptionRefreshRate, ByVal _contactInformationTypes() As ContactInformationType) Implements ContactSubscription.Subscribe
        ' Static, so it keeps its value between calls on this instance. Because it starts at ",",
        ' a Subscribe before any contact is added logs nothing.
        Static m_LastSub As String = ","
        If m_LastSub <> m_Subscribed Then
            m_LastSub = m_Subscribed
            DiagUc("Subscription: " & m_Subscribed)
        End If
    End Sub

    Public Sub AddContactByUri(ByVal _contactUri As String) Implements ContactSubscription.AddContactByUri
        Throw New NotImplementedException
    End Sub

    Public Sub AddContacts(ByVal _contacts() As Microsoft.Office.Uc.Contact) Implements ContactSubscription.AddContacts
        Throw New NotImplementedException
    End Sub


    Public ReadOnly Property Contacts() As Microsoft.Office.Uc.Contact() Implements ContactSubscription.Contacts
        Get
            Throw New NotImplementedException
        End Get
    End Property

    Public ReadOnly Property LastSubscribedContactInformation() As ContactInformationType() Implements ContactSubscription.LastSubscribedContactInformation
        Get
            Throw New NotImplementedException
        End Get
    End Property

    Public ReadOnly Property LastSubscribedRefreshRate() As ContactSubscriptionRefreshRate Implements ContactSubscription.LastSubscribedRefreshRate
        Get
            Throw New NotImplementedException
        End Get
    End Property

    Public Sub Unsubscribe() Implements ContactSubscription.Unsubscribe
        Throw New NotImplementedException
    End Sub


End Class
