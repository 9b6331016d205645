Imports UCClient

Public Class ctlBrowser

    'Shared Properties
    Private WithEvents m_Device As Interfaces.IDeviceTelephony
    Dim m_host As String = "www.google.com"
    Dim m_CurrContact As UCClient.dbPacket = Nothing

    'Shared Methods

    Public Sub New()
        MyBase.New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        Navigate(m_host)
        AllowWebBrowserDrop = False
    End Sub

    Public Function Initialize(_Device As Interfaces.IDeviceTelephony) As Boolean
        On Error GoTo errorhandler
        m_Device = _Device 'Set device for click to dial functionality
        Return True
errorhandler:
        DealError(Err.Description & "  @  ctlBrowser.Initialize")
        Resume Next
    End Function

    Private Sub ctlBrowser_Navigating(sender As Object, e As WebBrowserNavigatingEventArgs) Handles Me.Navigating
        On Error GoTo errorhandler

        Exit Sub
errorhandler:
        DealError(Err.Description & "  @  ctlBrowser.ctlBrowser_Navigating")
        Resume Next
    End Sub

    Public Sub ShowContact(xCont As UCClient.dbPacket)
        On Error GoTo errorhandler

        Dim iCounter As Integer = 10
        If xCont Is Nothing Then Exit Sub 'No contact - exit

        ' Contacts are compared by their XML content, not by reference, so passing an equal packet
        ' again does not reload the page.
        If Not m_CurrContact Is Nothing AndAlso m_CurrContact.OuterXml = xCont.OuterXml Then Exit Sub 'Same contact as before - don't reinit
        m_CurrContact = xCont.Clone("")


        'Get data
        Dim cWeb As String = m_CurrContact.Value("Web")

        ' A Web value in any Data subpacket overrides the top-level one, and the last one found
        ' wins.
        For Each d As UCClient.dbPacket In m_CurrContact.SubPacket("Data").SubPackets
            If d.HasValue("Web") Then
                cWeb = d.Value("Web")
            End If
        Next

        ' With no web address the previously loaded page stays shown.
        If Len(cWeb) = 0 Then Exit Sub

        Navigate(cWeb)
        Exit Sub
errorhandler:
        DealError(Err.Description & "  @  Contact.ShowContact")
        Resume Next
    End Sub

End Class
