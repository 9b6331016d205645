' A web browser control that shows an embedded map and refuses to leave the map host. Points come
' from three places. ShowContact reads coordinates from a contact packet, SearchPostcode searches
' by postcode, and the device's READY event shows the device's own location. That event is handled
' only after Initialize has stored the device.
Partial Public Class ctlMap

    Private WithEvents m_Device As UCClient.Interfaces.IDeviceTelephony
    ''' <summary>
    ''' The URL builders append their query strings to this host.
    ''' </summary>
    Private m_host As String = "maps.google.com"
    Private m_CurrContact As UCClient.dbPacket = Nothing
    Public Sub New()
        ' Hides script error dialogs, opens the map host at once and blocks dropping links or
        ' files onto the control.
        ScriptErrorsSuppressed = True
        Navigate(m_host)
        AllowWebBrowserDrop = False
    End Sub

    Function Initialize(ByVal _Device As UCClient.Interfaces.IDeviceTelephony) As Boolean
        On Error GoTo L0 : GoTo L1
L0:     Common.DealError(Err.Description & "  @  ctlMap.Initialize") : Resume Next
' Storing the device in the WithEvents field wires up m_Device_DeviceEvent, and a later call
' switches the event source.
L1:     m_Device = _Device
        Return True
    End Function

    Sub SearchLatLong(ByVal dLatitude As String, ByVal dLongitude As String, Optional ByVal iZoom As Integer = 10)
        On Error GoTo L0 : GoTo L1
L0:     Common.DealError(Err.Description & "  @  ctlMap.SearchLatLong") : Resume Next
' Latitude "51.5", longitude "-0.12" and the default zoom give "?output=embed&z=10&ll=51.5,-0.12".
L1:     Navigate(m_host & "?output=embed&z=" & iZoom & "&ll=" & dLatitude & "," & dLongitude)
    End Sub

    Sub SearchPostcode(ByVal sPostCode As String)
        On Error GoTo L0 : GoTo L1
L0:     Common.DealError(Err.Description & "  @  ctlMap.SearchPostcode") : Resume Next
' The postcode goes in the g parameter at a fixed zoom of 15.
L1:     Navigate(m_host & "?output=embed&z=15&g=" & sPostCode)
    End Sub

    Private Sub ctlMap_Navigating(ByVal sender As Object, ByVal e As System.Windows.Forms.WebBrowserNavigatingEventArgs) Handles MyBase.Navigating
        On Error GoTo L0
        GoTo L1
L0:     Common.DealError(Err.Description & "  @  ctlMap.ctlMap_Navigating") : Resume Next
' Case-insensitive substring test on the host, which cancels any navigation elsewhere, including
' links clicked inside the page.
L1:     If 0 = InStr(e.Url.Host, "maps.google", CompareMethod.Text) Then
            e.Cancel = True
        End If
    End Sub

    Public Sub ShowContact(ByVal xCont As UCClient.dbPacket)
        On Error GoTo L0 : GoTo L1
L0:     Common.DealError(Err.Description & "  @  Contact.ShowContact") : Resume Next
L1:     If xCont Is Nothing Then Exit Sub
        ' The same contact content arriving again causes no new navigation.
        If m_CurrContact IsNot Nothing AndAlso m_CurrContact.OuterXml = xCont.OuterXml Then Exit Sub
        m_CurrContact = xCont.Clone("")
        ' The area coordinates are defaults, and any Data entry may override them.
        Dim sLatitude As String = m_CurrContact.Value("Location\Area\Latitude", Nothing)
        Dim sLongitude As String = m_CurrContact.Value("Location\Area\Longitude", Nothing)
        Dim xData As UCClient.dbPacket
        Dim iZoom As Integer = 10
        ' Each Data entry with a Latitude replaces the point and zooms to 17, so the last such
        ' entry wins.
        For Each xData In m_CurrContact.SubPacket("Data", False).SubPackets
            If xData.HasValue("Latitude") Then
                sLatitude = xData.Value("Latitude", sLatitude)
                sLongitude = xData.Value("Longitude", sLongitude)
                iZoom = 17
            End If
        Next

        ' The map is skipped only when both values are empty. One missing value still navigates.
        If Len(sLatitude) = 0 And Len(sLongitude) = 0 Then
            Exit Sub
        End If
        SearchLatLong(sLatitude, sLongitude, iZoom)
    End Sub


    Private Sub m_Device_DeviceEvent(ByVal Packet As UCClient.dbPacket) Handles m_Device.DeviceEvent
        On Error GoTo L0 : GoTo L1
L0:     Common.DealError(Err.Description & "  @  Contact.m_Device_DeviceEvent") : Resume Next
' Only READY is handled, and it centres on the device's Location at the default zoom.
L1:     Select Case UCase(Packet.Value("Event", Nothing))
            Case "READY"
                Dim xLoc As UCClient.dbPacket = m_Device.GetProperty("Location")
                SearchLatLong(xLoc.Value("Area\Latitude", ""), xLoc.Value("Area\Longitude", ""))
        End Select
    End Sub

End Class
