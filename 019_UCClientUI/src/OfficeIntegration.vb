' Acts as the COM entry object that Office creates to reach this presence provider.
' RegisterForPresence publishes the class as a local COM server and writes the IM Providers
' registry values that name this process as the default IM application. On unregister it clears
' the running flag and revokes the COM registration. Once connected, Office calls
' GetSupportedFeatures, GetAuthenticationInfo and GetInterface, and GetInterface hands out the
' client and automation objects, one of each per OfficeIntegration object.
Imports Microsoft.Office
Imports Microsoft.Office.Uc
Imports System
Imports System.Runtime.InteropServices

<ComVisible(True)> _
<ComSourceInterfaces(GetType(_IUCOfficeIntegrationEvents))> _
<Guid("C0885DF8-0B6E-4805-B2FA-B902AD59816B")> _
Public Class OfficeIntegration
    Implements IUCOfficeIntegration

    ''' <summary>
    ''' One client and one automation object exist per integration object, and GetInterface returns
    ''' these same instances on every request.
    ''' </summary>
    Private m_ImClient As New MyIMClient
    Private m_ImAutomation As New MyIMAutomation

    Public Sub New()
        Call DiagUc("OfficeIntegration created")
    End Sub

    Shared Sub RegisterForPresence(ByVal bRegister As Boolean)
        On Error GoTo PROC_ERR

        ' Static locals keep their values across calls. The cookie from registration is needed
        ' later to revoke it. The state starts at -1, so the first call acts in either direction,
        ' while a repeated register or unregister returns at once.
        Static ciCookie As Integer
        Static lRegisterState As Integer = -1

        If bRegister Then
            'Register the component with COM.
            If lRegisterState = 1 Then Return
            lRegisterState = 1

            Dim oRS As New RegistrationServices

            ' With MultipleUse, the class object stays available to every client that
            ' connects. The cookie is kept for the revoke below.
            ciCookie = oRS.RegisterTypeForComClients( _
              GetType(OfficeIntegration), _
              RegistrationClassContext.LocalServer, _
              RegistrationConnectionType.MultipleUse)

            ' Set the default IM Provider.
            My.Computer.Registry.SetValue( _
              "HKEY_CURRENT_USER\software\IM Providers", _
              "DefaultIMApp", _
              Process.GetCurrentProcess.ProcessName + ".exe")

            ' Set the Process ID. 
            My.Computer.Registry.SetValue( _
                "HKEY_CURRENT_USER\software\IM Providers\" + _
                Process.GetCurrentProcess.ProcessName + ".exe", _
                "ProcessId", Process.GetCurrentProcess.Id)

            ' Set the Status
            My.Computer.Registry.SetValue( _
                "HKEY_CURRENT_USER\software\IM Providers\" + _
                Process.GetCurrentProcess.ProcessName + ".exe", _
                "UpAndRunning", 2)

        Else
            If lRegisterState = 0 Then Return
            lRegisterState = 0
            'Unregister the component with COM.
            Dim oRS As New RegistrationServices

            ' Clears UpAndRunning before revoking the class object, and leaves the DefaultIMApp
            ' and ProcessId values in place.
            My.Computer.Registry.SetValue( _
                "HKEY_CURRENT_USER\software\IM Providers\" + _
                Process.GetCurrentProcess.ProcessName + ".exe", _
                "UpAndRunning", 0)

            oRS.UnregisterTypeForComClients(ciCookie)
        End If

PROC_EXIT:
        Exit Sub
PROC_ERR:
        Call DealError(Err.Description & "  @  modOfficePresence.RegisterForPresence")
        ' Resume Next continues with the statement after the one that failed. For example, a
        ' failed COM registration is logged and the registry values are still written.
        Resume Next

    End Sub

    Public Function GetAuthenticationInfo(ByVal _version As String) As String Implements IUCOfficeIntegration.GetAuthenticationInfo
        On Error GoTo PROC_ERR

        DiagUc("##GetAuthenticationInfo")

        If InStr("14.0.0.0,15.0.0.0", _version) > 0 Then
            Return "<authenticationinfo>"
        End If
        Return Nothing
PROC_EXIT:
        Exit Function

PROC_ERR:
        Call DealError(Err.Description & "  @  modOfficePresence.GetAuthenticationInfo")
        Resume PROC_EXIT

    End Function

    Public Function GetInterface(ByVal _version As String, ByVal _interface As OIInterface) As Object Implements IUCOfficeIntegration.GetInterface
        On Error GoTo PROC_ERR

        DiagUc("#IUCOfficeIntegration.GetInterface(" & _interface.ToString & ") " & _version)
        ' Only the client and automation interfaces are served; any other requested interface
        ' returns Nothing.
        Select Case _interface
            Case OIInterface.oiInterfaceILyncClient
                Return Me.m_ImClient
            Case OIInterface.oiInterfaceIAutomation
                Return Me.m_ImAutomation
        End Select

        Return Nothing

PROC_EXIT:
        Exit Function

PROC_ERR:
        Call DealError(Err.Description & "  @  modOfficePresence.GetInterface")
        Resume PROC_EXIT

    End Function

    Public Function GetSupportedFeatures(ByVal _version As String) As OIFeature Implements IUCOfficeIntegration.GetSupportedFeatures
        On Error GoTo PROC_ERR

        Call DiagUc("GetSupportedFeatures(" & _version & ")")

        ' The same fixed value is returned for every version Office passes. An error instead
        ' returns the default zero value.
        Dim iFeatures As OIFeature = CType(207, OIFeature)

        Return iFeatures
PROC_EXIT:
        Exit Function

PROC_ERR:
        Call DealError(Err.Description & "  @  modOfficePresence.GetSupportedFeatures")
        Resume PROC_EXIT

    End Function

End Class
