Imports UCClient
Imports UCClient.Interfaces

''' <summary>
''' The list of telephony devices that CallHistory, Contacts and SessionStatus place, as the tray's
''' DIALDEVICE menu lists them. Picking one makes it the device that dials (DialDeviceId).
''' </summary>
Public Class DialDevice
    Inherits System.Windows.Forms.ComboBox

    Private m_Device As IDevice
    Private m_Loading As Boolean

    Public Sub Initialize(ByVal Device As IDevice)
        On Error GoTo ErrorHandler

        m_Device = Device
        m_Loading = True
        Items.Clear()
        If Not Device Is Nothing Then
            Dim sDialDeviceId As String = Device.GetProperty("DialDeviceId")
            For Each xDialDevice As IDeviceTelephony In New UCClient.AccountManagement("IDeviceTelephony")
                Dim xItem As New dbPacket("Item")
                xItem.Id = xDialDevice.Id
                xItem.Value("Text") = xDialDevice.GetProperty("DisplayName")
                xItem.ToStringName = "Text"
                Items.Add(xItem)
                If xDialDevice.Id = sDialDeviceId Then SelectedItem = xItem
            Next
        End If
        m_Loading = False
        Exit Sub

ErrorHandler:
        m_Loading = False
        DealError(Err.Description & "  @  DialDevice.Initialize")
    End Sub

    Protected Overrides Sub OnSelectedIndexChanged(ByVal e As System.EventArgs)
        MyBase.OnSelectedIndexChanged(e)
        If m_Loading Or m_Device Is Nothing Or SelectedItem Is Nothing Then Exit Sub
        m_Device.SetProperty("DialDeviceId", CType(SelectedItem, dbPacket).Id)
    End Sub
End Class
