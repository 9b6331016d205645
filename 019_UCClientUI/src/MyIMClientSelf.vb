' Stands in for the signed-in user's own contact object, which the Office client queries over COM;
' the class declares the two Self events and the ISelf members. The ComSourceInterfaces attribute
' publishes OnPhonesChanged and OnResiliencyModeChanged through the _ISelfEvents source interface,
' so COM clients can sink them.
Imports Microsoft.Office.Uc
Imports System.Runtime.InteropServices

''' <summary>
''' ClassInterfaceType.None means COM clients see only the implemented Self and ISelf interfaces and
''' the event source, not a generated class interface.
''' </summary>
<ComSourceInterfaces(GetType(_ISelfEvents))> _
<ClassInterface(ClassInterfaceType.None)> _
<ComVisible(True)> _
Public Class MyIMClientSelf
    Implements Self
    Implements ISelf

#Region "Events"
    ''' <summary>
    ''' Declared with the interop delegate types so the events line up with the _ISelfEvents source
    ''' interface that COM sinks attach to.
    ''' </summary>
    Public Event OnPhonesChanged As _ISelfEvents_OnPhonesChangedEventHandler Implements Self.OnPhonesChanged
    Public Event OnResiliencyModeChanged As _ISelfEvents_OnResiliencyModeChangedEventHandler Implements Self.OnResiliencyModeChanged
#End Region

#Region "Methods"

    Public Function CanSetPhone(ByVal _phoneType As ContactEndpointType) As Boolean Implements ISelf.CanSetPhone
        Throw New NotImplementedException()
    End Function

    Public ReadOnly Property Contact() As Microsoft.Office.Uc.Contact Implements ISelf.Contact
        Get
            ' Logs the access first, so a diagnostic trace shows when the client asked for its own
            ' contact.
            DiagUc("MyImSelf.Contact")
            Throw New NotImplementedException()
        End Get
    End Property

    Public Function GetPhone(ByVal _phoneType As ContactEndpointType) As Phone Implements ISelf.GetPhone
        Throw New NotImplementedException()
    End Function

    Public Function GetPublishableCustomAvailabilityStates(Optional ByVal _localeId As Integer = 0) As CustomAvailabilityState() Implements ISelf.GetPublishableCustomAvailabilityStates
        Throw New NotImplementedException()
    End Function

    Public Function GetSettingInternal(ByVal _settingItem As SettingItemTypeInternal) As Object Implements ISelf.GetSettingInternal
        Throw New NotImplementedException()
    End Function

    Public ReadOnly Property IsInResiliencyMode() As Boolean Implements ISelf.IsInResiliencyMode
        Get
            Throw New NotImplementedException()
        End Get
    End Property

    Public ReadOnly Property Permissions() As AccessPermission() Implements ISelf.Permissions
        Get
            Throw New NotImplementedException()
        End Get
    End Property

    Public ReadOnly Property Phones() As Phone() Implements ISelf.Phones
        Get
            Throw New NotImplementedException()
        End Get
    End Property

    Public ReadOnly Property PhotoDisplayed() As Boolean Implements ISelf.PhotoDisplayed
        Get
            Throw New NotImplementedException()
        End Get
    End Property

    Public Function PublishContactInformation(ByVal _publishablePresenceItemTypes() As PublishableContactInformationType, ByVal _publishablePresenceItemValues() As Object, Optional ByVal _selfCallback As Object = Nothing, Optional ByVal _state As Object = Nothing) As AsynchronousOperation Implements ISelf.PublishContactInformation
        Throw New NotImplementedException()
    End Function

    Public Function RemovePhone(ByVal _phoneType As ContactEndpointType, Optional ByVal _selfCallback As Object = Nothing, Optional ByVal _state As Object = Nothing) As AsynchronousOperation Implements ISelf.RemovePhone
        Throw New NotImplementedException()
    End Function

    Public Function SetPhones(ByVal _phones() As Phone, Optional ByVal _selfCallback As Object = Nothing, Optional ByVal _state As Object = Nothing) As AsynchronousOperation Implements ISelf.SetPhones
        Throw New NotImplementedException()
    End Function

    Public ReadOnly Property TestCallEndpoint() As ContactEndpoint Implements ISelf.TestCallEndpoint
        Get
            Throw New NotImplementedException()
        End Get
    End Property

    Public Function CreatePhone(ByVal _phoneType As ContactEndpointType, ByVal _phoneUri As String, Optional ByVal _toBePublished As Boolean = True) As Phone Implements ISelf.CreatePhone
        Throw New NotImplementedException()
    End Function

    Public Function SetPhone(ByVal _phoneType As ContactEndpointType, ByVal _phoneUri As String, Optional ByVal _toBePublished As Boolean = True, Optional ByVal _selfCallback As Object = Nothing, Optional ByVal _state As Object = Nothing) As AsynchronousOperation Implements ISelf.SetPhone
        Throw New NotImplementedException()
    End Function
#End Region
End Class
