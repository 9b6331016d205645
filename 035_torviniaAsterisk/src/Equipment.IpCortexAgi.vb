Imports UCClient.Interfaces

Partial Public Class Equipment : Implements IEquipment


    ''' <summary>
    ''' Logs in to the phone system over HTTPS, then fills m_Dir with extensions, channels and
    ''' direct-dial numbers. Any runtime error jumps to PROC_ERR, which reports it and exits, so the
    ''' function then returns False.
    ''' </summary>
    Function GetDirectoryIpCortex() As Boolean
        On Error GoTo PROC_ERR

        Dim cookies As New System.Net.CookieContainer()

        Dim m_WebSite As String = "https://" & m_Ip & ":" & m_Config.Value("HttpsPort", "443")
        Dim sContacts As String
        Dim sDevices As String
        Dim sChannel As String

        m_Dir = New UCClient.dbPacket("Directory")

        ' The ServicePointManager callback is process-wide, so CheckCertificate also judges every
        ' other HTTPS request the process makes after this point.
        System.Net.ServicePointManager.ServerCertificateValidationCallback = New System.Net.Security.RemoteCertificateValidationCallback(AddressOf CheckCertificate)
        Dim request As System.Net.HttpWebRequest = System.Net.WebRequest.Create(m_WebSite + "/api/api.whtm?cmd=login&sessionUser=" + m_User + "&sessionPass=" + m_Password)
        ' The same cookie container is given to all three requests, so the session set up by the
        ' login request is carried into the two data requests.
        request.CookieContainer = cookies
        request.AllowAutoRedirect = True
        Dim response As System.Net.HttpWebResponse = request.GetResponse

        If response Is Nothing Then Return False

        Dim sr As New System.IO.StreamReader(response.GetResponseStream)
        ' The login reply body is read and discarded. Only its cookies matter.
        sr.ReadToEnd()
        response.Close()


        request = System.Net.WebRequest.Create(m_WebSite + "/config/tri-line.whtm")
        request.CookieContainer = cookies
        request.AllowAutoRedirect = True
        response = request.GetResponse
        sr = New System.IO.StreamReader(response.GetResponseStream)
        sContacts = sr.ReadToEnd
        response.Close()

        Dim oLines As UCClient.dbPacket
        Dim oChannels As UCClient.dbPacket
        oLines = UCClient.UCDatabase.StringToPacket(sContacts)

        request = System.Net.WebRequest.Create(m_WebSite + "/api/api.whtm?cmd=getdata&type=ddi")
        request.CookieContainer = cookies
        request.AllowAutoRedirect = True
        response = request.GetResponse
        sr = New System.IO.StreamReader(response.GetResponseStream)
        sDevices = sr.ReadToEnd
        response.Close()

        oChannels = UCClient.UCDatabase.StringToPacket(sDevices)

        Dim Pointer As UCClient.dbPacket
        Dim xExtension As UCClient.dbPacket
        Dim Extension As UCClient.dbPacket
        Dim Channel As UCClient.dbPacket

        xExtension = New UCClient.dbPacket

        ' Only contacts with a main_ext become entries, each named "Ext" plus that extension.
        For Each Pointer In oLines.SubPacket("Contacts").SubPackets
            If (Len(Pointer.Attribute("main_ext")) <> 0) Then
                Extension = New UCClient.dbPacket("Ext" & Pointer.Attribute("main_ext"))
                Extension.Value("ShortName") = Pointer.Attribute("main_ext")
                Extension.Value("Email") = Pointer.Attribute("email")
                ' Attribute's second argument is the default. A missing Name falls back to Number,
                ' so a contact whose name is absent or equal to its number gets no Name value.
                If (Pointer.Attribute("Name", Pointer.Attribute("Number")) <> Pointer.Attribute("Number")) Then
                    Extension.Value("Name") = Pointer.Attribute("Name")
                End If
                xExtension.Append(Extension)
            End If
        Next

        ' The whole Extensions sub-packet is replaced, so entries from an earlier run are dropped.
        m_Dir.SubPacket("Extensions", True) = xExtension

        xExtension = New UCClient.dbPacket

        For Each Pointer In oLines.SubPacket("Devices").SubPackets
            If (Len(Pointer.Attribute("extension")) <> 0) Then
                ' "SIP/201" becomes "201". The "SIP/" match ignores case.
                sChannel = Replace(Pointer.Attribute("Name"), "SIP/", "", , , CompareMethod.Text)
                Channel = New UCClient.dbPacket("Channel" & sChannel)
                If (InStr(sChannel, "_") = 0) Then
                    Channel.Value("Device") = Pointer.Attribute("extension")
                    Channel.Value("Address") = Channel.Value("Device")
                    ' Only the first plain channel seen for an extension is stored as that
                    ' extension's Channel. Later ones leave it unchanged.
                    If Len(m_Dir.Value("Extensions\Ext" & Channel.Value("Device") & "\Channel")) = 0 Then
                        m_Dir.Value("Extensions\Ext" & Channel.Value("Device") & "\Channel") = sChannel
                    End If
                Else
                    ' A suffixed channel such as "201_2" is cut to "201". It takes the Device of
                    ' Channel201 if that channel was already appended, otherwise its own
                    ' extension. So the result depends on the base channel coming earlier in the
                    ' list.
                    sChannel = Left(sChannel, InStr(sChannel, "_") - 1)
                    Channel.Value("Device") = xExtension.Value("Channel" & sChannel & "\Device", Pointer.Attribute("extension"))
                    ' Address keeps the suffixed channel's own extension even when Device comes
                    ' from the base channel.
                    Channel.Value("Address") = Pointer.Attribute("extension")
                End If

                If (Pointer.Attribute("RealName", Pointer.Attribute("Number")) <> Pointer.Attribute("Number")) Then
                    Channel.Value("Name") = Pointer.Attribute("RealName")
                End If

                xExtension.Append(Channel)
            End If
        Next

        m_Dir.SubPacket("Channels", True) = xExtension


        ' The DDI list only fills extensions already built above. An extension's first DDI wins,
        ' and later ones are ignored.
        For Each Pointer In oChannels.SubPackets
            If Len(Pointer.Attribute("Extension")) > 0 Then
                If m_Dir.HasSubPacket("Extensions\Ext" + Pointer.Attribute("Extension")) Then
                    If Len(m_Dir.Value("Extensions\Ext" + Pointer.Attribute("Extension") + "\Ddi")) = 0 Then
                        ' Area code and number are joined without a separator. "01632" and
                        ' "960123" give "01632960123".
                        m_Dir.Value("Extensions\Ext" + Pointer.Attribute("Extension") + "\Ddi") = Trim(Pointer.Attribute("areacode") + Pointer.Attribute("number"))
                    End If
                End If
            End If
        Next

        Return True

PROC_EXIT:
        Exit Function
PROC_ERR:
        DealError(Err.Description & "  @  GetIPCortexData")
        Resume PROC_EXIT
    End Function

    Function CheckCertificate(ByVal sender As Object, ByVal certificate As System.Security.Cryptography.X509Certificates.X509Certificate, ByVal chain As System.Security.Cryptography.X509Certificates.X509Chain, ByVal sslPolicyErrors As System.Net.Security.SslPolicyErrors) As Boolean
        If sslPolicyErrors = System.Net.Security.SslPolicyErrors.None Then Return True
        ' the phone system's own certificate is only accepted for its configured address
        Dim request As System.Net.HttpWebRequest = TryCast(sender, System.Net.HttpWebRequest)
        ' When certificate errors exist, the sender must be an HttpWebRequest for the result to be
        ' True.
        Return request IsNot Nothing AndAlso String.Equals(request.RequestUri.Host, m_Ip, StringComparison.OrdinalIgnoreCase)
    End Function


    ''' <summary>
    ''' Records which channel joined a monitored call, then posts an UPDATE for that monitor.
    ''' </summary>
    Sub ProcessAgiEvent(ByVal sCommand As String, ByVal Packet As UCClient.dbPacket)
        On Error GoTo PROC_ERR

        Dim sChannel As String
        Dim sMonitor As String
        Dim TelName As String
        Dim Dev As String

        Dim param As String
        Dim xPacket As UCClient.dbPacket

        ' Takes the text after the first double quote. With no quote, the appended quote makes
        ' this return an empty string.
        param = Mid(sCommand, InStr(sCommand & """", """") + 1)
        xPacket = New UCClient.dbPacket

        '=======================================================================================
        'CallerId
        '=======================================================================================
        param = Left(param, InStr(param & ",", ",") - 1)
        ' 'agi "SIP/201*,x' gives param "SIP__201S", the key used for both Monitors and m_Joins.
        param = Replace(Replace(param, "/", "__"), "*", "S")

        sChannel = Monitors.Value("Full" & param)
        xPacket.Value("CalledTel") = sChannel
        Dev = Packet.Value("Channel")

        ' Dev and the time are stored under the same param key, so a later event for the same
        ' channel overwrites both.
        m_Joins.Value("Dev" & param) = Dev
        m_Joins.Value("Time" & param) = Now

        TelName = ""
        sChannel = Dev
        Do While InStr(sChannel, "-") > 0
            TelName = TelName & "-" & Left(sChannel, InStr(sChannel, "-") - 1)
            sChannel = Mid(sChannel, InStr(sChannel, "-") + 1)
        Loop
        sChannel = Mid(TelName, 2)

        sMonitor = Monitors.Value("Full" & param)
        PostConnectionEvent(sMonitor, Dev, "UPDATE", xPacket)
PROC_EXIT:
        Exit Sub
PROC_ERR:
        DealError(Err.Description & "  @  ProcessAgiEvent")
        ' Unlike GetDirectoryIpCortex, errors here resume at the next statement, so later steps
        ' still run after a failure.
        Resume Next
    End Sub

End Class
