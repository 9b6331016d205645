' Implements the directory and monitoring side of the equipment interface for a telephony server.
' Initialize stores the configuration that GetDirectory later reads. GetDirectory either scrapes
' extensions over HTTP and returns them at once, or sends manager commands and reports PENDING.
' Monitor and Unmonitor keep the shared Monitors table and the comma-delimited m_Trunks list in
' step, and Monitor resolves device names through the m_Dir directory.
Imports System.Text
Imports System.Net
Imports System.IO

Partial Public Class Equipment
	Implements UCClient.Interfaces.IEquipment
	Function Initialize(ByVal Config As UCClient.dbPacket) As UCClient.dbResult Implements UCClient.Interfaces.IEquipment.Initialize
		' Every method here uses the same pattern: GoTo Start skips the handler on entry, and on
		' an error the handler logs it and Resume Next continues with the statement after the one
		' that failed.
		On Error GoTo Failure
		GoTo Start
Failure:
		Common.DealError(Err.Description & " @ Initialize")
		Resume Next
Start:
		m_Config = Config
		Return New UCClient.dbResult("SUCCESS")
	End Function
	Function GetDirectory() As UCClient.dbResult Implements UCClient.Interfaces.IEquipment.GetDirectory
		On Error GoTo OnError
		GoTo Start
OnError:
		Common.DealError(Err.Description & " @ GetDirectory")
		Resume Next
Start:
		' Refuses the directory fetch when m_IsLCC is set unless m_AutoCreate allows it.
		If m_IsLCC And Not m_AutoCreate Then Return New UCClient.dbResult("FAILURE", "ABORTED")
		PostEquipmentInformation("Fetching directory: Extensions")
		If m_IsIQPBX Then
			m_Dir = New UCClient.dbPacket("Directory")
			Dim URL As String = "http://" & m_Ip & "/cgi/WebCGI?1020"
			' The password travels as a cookie in the form YeastarBase64 produces, not as plain
			' text.
			Dim sYealinkEncodedPassword As String = YeastarBase64(m_Password)
			Dim cookieJar As New System.Net.CookieContainer
			Dim pExtensions As UCClient.dbPacket = m_Dir.SubPacket("Extensions", True)

			cookieJar.Add(New System.Net.Cookie() With {.Name = "loginname", .Value = m_User, .Domain = m_Ip})
			cookieJar.Add(New System.Net.Cookie() With {.Name = "password", .Value = sYealinkEncodedPassword, .Domain = m_Ip})
			cookieJar.Add(New System.Net.Cookie() With {.Name = "defaultpwd", .Value = "bbb", .Domain = m_Ip})
			cookieJar.Add(New System.Net.Cookie() With {.Name = "language", .Value = "English", .Domain = m_Ip})
			cookieJar.Add(New System.Net.Cookie() With {.Name = "OsVer", .Value = "2.17.441.59", .Domain = m_Ip})
			cookieJar.Add(New System.Net.Cookie() With {.Name = "VersionCode", .Value = "2", .Domain = m_Ip})
			cookieJar.Add(New System.Net.Cookie() With {.Name = "curUrl", .Value = "1020", .Domain = m_Ip})

			Dim request As System.Net.HttpWebRequest = DirectCast(System.Net.WebRequest.Create(URL), System.Net.HttpWebRequest)
			request.AllowAutoRedirect = True
			request.ContentType = "application/x-www-form-urlencoded"
			request.ContentLength = 0
			request.CookieContainer = cookieJar
			request.Method = "POST"
			request.KeepAlive = True
			Dim dataStream As Stream = request.GetRequestStream()
			dataStream.Close()

			Dim response As System.Net.HttpWebResponse = DirectCast(request.GetResponse(), System.Net.HttpWebResponse)
			' Guards the reply before its stream is read.
			If response Is Nothing Then Return New UCClient.dbResult("FAILURE", "UNDERLYING")
			Dim reader As New System.IO.StreamReader(response.GetResponseStream())
			Dim responseFromServer As String = reader.ReadToEnd()
			response.Close()
			Dim sTmp As String
			Dim sData As String
			Dim sExtension As String
			Dim sName As String
			' Appending the marker keeps InStr from returning 0; when the marker is absent, the
			' start lands past the end and sData becomes empty. The +1 skips only the "<", so
			' sData still begins inside the match.
			sData = Mid(responseFromServer, InStr(responseFromServer & "<input type=""hidden"" id=""MyPBX_COMM""", _
			  "<input type=""hidden"" id=""MyPBX_COMM""", CompareMethod.Text) + 1)
			' Because sData begins inside the first match, this holds whenever that match was
			' found, so the second search moves to the next occurrence of the marker, or empties
			' sData if there is none.
			If InStr(sData, "MyPBX_COMM") > 0 Then
				sData = Mid(sData, InStr(sData & "<input type=""hidden"" id=""MyPBX_COMM""", _
				  "<input type=""hidden"" id=""MyPBX_COMM""", CompareMethod.Text) + 1)
			End If

			' Reads two lists in turn, each running from the next ":" up to the next "&"; the
			' remainder keeps its leading "&" for the next pass.
			For i As Integer = 1 To 2
				sData = Mid(sData, InStr(sData & ":", ":") + 1)
				sTmp = Left(sData, InStr(sData & "&", "&") - 1)
				sData = Mid(sData, Len(sTmp) + 1)

				Do While Len(sTmp) > 0
					' Records are ";"-separated with comma fields: the first is the extension and
					' the third the name. For example, "101,x,Alice;102,y,Bob" yields 101/Alice
					' and then 102/Bob.
					sExtension = Left(sTmp, InStr(sTmp & ";", ";") - 1)
					sName = Mid(sExtension, InStr(sExtension & ",", ",") + 1)
					sName = Mid(sName, InStr(sName & ",", ",") + 1)
					sExtension = Left(sExtension, InStr(sExtension & ",", ",") - 1)
					sName = Left(sName, InStr(sName & ",", ",") - 1)

					sTmp = Mid(sTmp, InStr(sTmp & ";", ";") + 1)
					Dim pExtension As UCClient.dbPacket
					pExtension = New UCClient.dbPacket("Extension")
					' Keeps an entry only when DigitsOnly returns the extension unchanged.
					If DigitsOnly(sExtension, False) = sExtension Then
						pExtension.Value("ShortName") = sExtension
						pExtension.Value("Name") = sName
						pExtensions.Append(pExtension)
					End If
				Loop
			Next
			Return New UCClient.dbResult("SUCCESS", m_Dir)
		ElseIf m_IsIPCortex Or m_IsFonality Then
			' Returns the existing m_Dir as it stands, without a new fetch.
			Return New UCClient.dbResult("SUCCESS", m_Dir)
		Else
			' Only this branch creates a fresh m_Dir. The other branches only send requests, and
			' the directory is not returned from this call.
			If IsTrue(m_Config.Value("DirectoryVM", "0")) Then
				m_Dir = New UCClient.dbPacket("Directory")
				SendCommand("GetConfig", "DirectorySA", "Filename: sip_additional.conf")
				SendCommand("GetConfig", "DirectoryVM", "Filename: voicemail.conf")
			ElseIf m_IsGrandstream Or m_IsMyPBX Then
				SendCommand("VoicemailUsersList", "DirectoryVMG")
			ElseIf m_PjSip Then
				SendCommand("PJSIPShowEndpoints", "DirectoryPJ")
			Else
				SendCommand("Command", "DirectorySIP", "Command: Sip Show Users")
				SendCommand("Command", "DirectoryPeers", "Command: Sip Show Peers")
			End If
		End If
		' Every branch that sends commands ends here with PENDING.
		Return New UCClient.dbResult("PENDING")
	End Function
	Private Function YeastarBase64(ByVal inputText As String) As String
		On Error GoTo OnError
		GoTo Start
OnError:
		Common.DealError(Err.Description & " @ YeastarBase64")
		Resume Next
Start:
		' First convert text to bytes using UTF8 encoding
		Dim bytes As Byte() = System.Text.Encoding.UTF8.GetBytes(inputText)

		' Now convert bytes to base 64 string. 
		Dim base64encoded As String = Convert.ToBase64String(bytes)

		Dim sTmp As String = ""

		For i = 0 To base64encoded.Length - 1
			' Shifts each Base64 character code up by 2. For example, "a" encodes to "YQ==" and
			' becomes "[S??".
			sTmp &= ChrW(AscW(base64encoded(i)) + 2)
		Next i

		Return sTmp

	End Function
	Function Monitor(ByVal sOrigDevice As String, ByVal sClassType As String, ByVal sUserId As String) As UCClient.dbResult Implements UCClient.Interfaces.IEquipment.Monitor
		On Error GoTo OnError
		GoTo Start
OnError:
		Common.DealError(Err.Description & " @ Monitor")
		Resume Next
Start:
		Dim sTmpDevice As String = sOrigDevice
		Dim sDevice As String

		' A device that already holds "/" is used as given, and the part after the "/" becomes the
		' short key, so "SIP/201" keys as "201".
		If InStr(sTmpDevice, "/") > 0 Then
			sDevice = sTmpDevice
			sTmpDevice = Mid(sTmpDevice, InStr(sTmpDevice, "/") + 1)
		ElseIf m_IsIPCortex Then
			sDevice = m_Prefix & m_Dir.Value("Extensions\Ext" + sTmpDevice + "\Channel", sTmpDevice)
		ElseIf m_IsFonality Then
			sDevice = m_Dir.Value("Extensions\Ext" + sTmpDevice + "\Channel", sTmpDevice)
		ElseIf Len(sUserId) > 0 Then
			sDevice = sUserId
			If InStr(sDevice, "/") = 0 Then sDevice = m_Prefix & sDevice
		Else
			sDevice = m_Prefix & m_Dir.Value("Extensions\Ext" + sTmpDevice + "\ShortName", sTmpDevice)
		End If
		If Len(sDevice) = 0 Then
			PostEquipmentInformation("No device: " + sTmpDevice)
			Return New UCClient.dbResult("FAILURE", "NOENTITY")
		End If
		PostEquipmentInformation("Monitoring: " + sTmpDevice)
		' Keys replace "*" with "S", and the Full key also replaces "/" with "__". For example,
		' "SIP/201" is stored under "FullSIP__201".
		Monitors.Value("Mon" + Replace(sTmpDevice, "*", "S")) = sDevice
		Monitors.Value("Full" + Replace(Replace(sDevice, "/", "__"), "*", "S")) = sOrigDevice
		PostDeviceEvent("Update", sOrigDevice, New UCClient.dbValues("State=ONHOOK"))
		' Removes any existing ",201," entry before appending "201,", so a trunk is listed once,
		' provided m_Trunks starts with a comma.
		If sClassType = "DT" Then m_Trunks = Replace(m_Trunks, "," & sTmpDevice & ",", ",") & sTmpDevice & ","
		' For PJSIP devices no peer queries are sent.
		If m_PjSip = True Then
		Else

			' Strips "SIP/" regardless of case, since the CLI command takes the bare peer name.
			SendCommand("Command", "DirectoryPeer:" & sTmpDevice, "Command: Sip Show Peer " & Replace(sDevice, "SIP/", "", 1, -1, CompareMethod.Text))
			SendCommand("SIPpeerstatus", "StatusPeer:" & sTmpDevice, "Peer:" & sDevice)
		End If
		Return New UCClient.dbResult("PENDING")
	End Function
	Function Snapshot(ByVal sDevice As String) As UCClient.dbResult Implements UCClient.Interfaces.IEquipment.Snapshot
		On Error GoTo OnError
		GoTo Start
OnError:
		Common.DealError(Err.Description & " @ Snapshot")
		Resume Next
Start:
		Dim MyName As String = m_Prefix & m_Dir.Value("Extensions\Ext" + sDevice + "\Name", sDevice)

		' The result is empty only when both m_Prefix and the looked-up name are empty.
		If Len(MyName) = 0 Then Return New UCClient.dbResult("FAILURE", "NOENTITY")
		' MyName already starts with m_Prefix, so this passes whenever m_Prefix has no lower-case
		' letters.
		If (UCase(Left(MyName, Len(m_Prefix))) = m_Prefix) Then
		Else
			Return New UCClient.dbResult("FAILURE", "UNDERLYING")
		End If
		Return New UCClient.dbResult("PENDING")
	End Function
	Function Unmonitor(ByVal sDevice As String, ByVal sUserId As String) As UCClient.dbResult Implements UCClient.Interfaces.IEquipment.Unmonitor
		On Error GoTo OnError
		GoTo Start
OnError:
		Common.DealError(Err.Description & " @ Unmonitor")
		Resume Next
Start:
		' Clears only the Mon entry; the Full entry written by Monitor stays.
		Monitors.Value("Mon" + Replace(sDevice, "*", "S")) = ""
		m_Trunks = Replace(m_Trunks, "," & sDevice & ",", ",")
		Return New UCClient.dbResult("SUCCESS")
	End Function
	Function AgentCommand(ByVal Packet As UCClient.dbPacket) As UCClient.dbResult Implements UCClient.Interfaces.IEquipment.AgentCommand
		On Error GoTo Failure
		GoTo Start
Failure:
		Common.DealError(Err.Description & " @ AgentCommand")
		Resume Next
Start:
		' Always reports the command as not supported.
		Return New UCClient.dbResult("FAILURE", "COMMANDNOTSUPPORTED")
	End Function
End Class
