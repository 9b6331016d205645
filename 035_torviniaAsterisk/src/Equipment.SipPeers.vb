' Turns text listings of peers into the shared directory packet m_Dir, reads one peer's detail
' text into a device update event, and maps a handset user-agent string to an answer/hold
' capability string. ProcessDirectorySip splits each line into a name and a context column, then
' files it under the "Extensions" or "Trunks" sub-packet of m_Dir and posts the whole directory.
' ProcessDirectoryPeer writes channel-to-device entries into m_Dir and calls GetCapabilities for
' the user agent. All three routines read the shared settings m_Context, m_TrunkContext, m_IsLCC,
' m_Is4PSA, m_UseNotify and m_IsGigaset, and send errors to DealError.
Imports System.Net.Sockets
Imports UCClient

Partial Public Class Equipment
    Implements UCClient.Interfaces.IEquipment

#Region "Directory"
    Public Sub ProcessDirectorySip(ByVal sType As String, ByVal Packet As UCClient.dbPacket)
        On Error GoTo DealError
        Dim Context As String = ""
        ' Start column of the context field. The first line of the listing replaces it with the
        ' position of its "Def.Context" heading. If that heading is missing, InStr gives 0 and no
        ' context is read from any line.
        Dim Begin As Integer = 62
        Dim Count As Integer = 0
        Dim sLine As String
        Dim sExt As String
        Dim LastTrunk As String
        Dim ExtPack As UCClient.dbPacket
        Dim DefContext As String = m_Context
        Dim ExtList As UCClient.dbPacket = m_Dir.SubPacket("Extensions", True)
        Dim TrunkList As UCClient.dbPacket = m_Dir.SubPacket("Trunks", True)
        ' Each "Data" sub-packet holds raw text, and each line of it is one listing row; Count
        ' spans all packets, so only the very first line is treated as the header.
        For Each Data As UCClient.dbPacket In Packet.SubPackets("Data")
            Dim str As String = Data.ToString
            Dim Lines As String() = str.Split(ControlChars.Lf)
            For Each sLine In Lines
                Count += 1
                If Count = 1 Then
                    Begin = InStr(sLine, "Def.Context", CompareMethod.Text)
                Else
                    If Left(sLine, 2) = "--" Then Continue For
                    If sType = "PEERS" Then
                        If InStr(sLine, "sip peers [") > 0 Then Continue For
                    End If
                    sExt = Left(sLine, InStr(sLine & " ", " ") - 1)
                    ' The context field is up to 16 characters from the header column, trimmed.
                    If Begin > 0 Then Context = Trim(Mid(sLine, Begin, 16))
                    If UCase(Context) = m_TrunkContext Then
                        LastTrunk = sExt
                    Else
                        If m_IsLCC Then
                            If InStr(sExt, "-") > 0 Then
                                ' For names with a hyphen, e.g. "acme-201/201": drop the part from
                                ' the slash to get "acme-201", take "acme" as Context and "201" as
                                ' LastTrunk.
                                sExt = Left(sExt, InStr(sExt & "/", "/") - 1)
                                Context = Left(sExt, InStr(sExt, "-") - 1)
                                LastTrunk = Mid(sExt, InStr(sExt, "-") + 1)
                            Else
                                LastTrunk = sExt
                            End If
                        Else
                            LastTrunk = sExt
                        End If
                        ' When a context is known and a default context other than "default" is
                        ' set, rows from any other context are skipped (case-insensitive).
                        If Begin > 0 Or m_IsLCC Then
                            If Len(DefContext) > 0 AndAlso DefContext <> "default" Then
                                If UCase(Context) <> UCase(DefContext) Then
                                    Continue For
                                End If
                            End If
                        End If
                    End If
                    ' A "name/user" entry is added as a trunk under its name unless the name
                    ' starts with the user part; "201/201" is skipped, while "abc/def" adds "abc".
                    If InStr(LastTrunk, "/") > 0 Then
                        Dim LastUser As String = Left(LastTrunk, InStr(LastTrunk, "/") - 1)
                        Dim lType As String = Mid(LastTrunk, InStr(LastTrunk, "/") + 1)
                        If Left(LastUser, Len(lType)) <> lType Then
                            ExtPack = New UCClient.dbPacket("Device")
                            ExtPack.Value("ShortName") = LastUser
                            TrunkList.Append(ExtPack)
                        End If
                    Else
                        If Len(LastTrunk) > 0 Then
                            ExtPack = New UCClient.dbPacket("Device")
                            ExtPack.Value("ShortName") = LastTrunk
                            ExtPack.Value("Tenant") = Context
                            ' For a name with "*", e.g. "12*201", Department and Tenant become
                            ' "12", and ShortName and UserId become the full "12*201", and the
                            ' entry counts as an extension.
                            If m_Is4PSA AndAlso InStr(LastTrunk, "*") > 0 Then
                                ExtPack.Value("Department") = Left(sExt, InStr(sExt, "*") - 1)
                                ExtPack.Value("Tenant") = Left(sExt, InStr(sExt, "*") - 1)
                                ExtPack.Value("ShortName") = sExt
                                ExtPack.Value("UserId") = sExt
                                ExtList.Append(ExtPack)
                            ElseIf m_IsLCC Then
                                ExtPack.Value("UserId") = sExt
                                ExtList.Append(ExtPack)
                            ElseIf sType = "PEERS" Then
                                TrunkList.Append(ExtPack)
                            ElseIf sType = "IAX" Or UCase(Context) = m_TrunkContext Or InStr(Context, "trunk", CompareMethod.Text) > 0 Then
                                TrunkList.Append(ExtPack)
                            ElseIf DigitsOnly(LastTrunk, False) = LastTrunk Then
                                ExtList.Append(ExtPack)
                            End If
                        End If
                    End If
                End If
            Next
        Next
        ' The directory is posted once, after every line of every packet has been handled.
        PostEquipmentEvent("Directory", m_Dir)
        Exit Sub
DealError:
        ' The error is reported with the routine name, and execution resumes at the statement
        ' after the failing one.
        Call DealError(Err.Description & "  @  ProcessDirectorySip")
        Resume Next
    End Sub
    Public Sub ProcessDirectoryPeer(ByVal Packet As UCClient.dbPacket)
        On Error GoTo DealError
        Dim Device, sValue As String
        Dim [Event] As New UCClient.dbValues

        ' The device is the text after the first colon of ActionId, e.g. "peer:201" gives "201".
        ' Without a colon, the appended ":" makes Mid start past the end, the result is empty and
        ' the routine exits.
        Device = CStr(Packet.Value("ActionId"))
        Device = Mid(Device, InStr(Device & ":", ":") + 1)
        If Len(Device) = 0 Then Exit Sub
        For Each Data As UCClient.dbPacket In Packet.SubPackets("Data")
            If InStr(Data.ToString, "* Name       : ", CompareMethod.Text) > 0 Then
                ' The offset 15 is the length of the label, so sValue begins at the value. It is
                ' then cut at the next line feed.
                sValue = Trim(Mid(Data.ToString, InStr(Data.ToString, "* Name       : ", CompareMethod.Text) + 15))
                sValue = Left(sValue, InStr(sValue & vbLf, vbLf) - 1)
                m_Dir.Value("Channels\Channel" & sValue & "\Device") = Device
            End If
            If InStr(Data.ToString, "Callerid     : ", CompareMethod.Text) > 0 Then
                sValue = Trim(Mid(Data.ToString, InStr(Data.ToString, "Callerid     : ", CompareMethod.Text) + 15))
                ' A caller ID like "Reception" <201> becomes Reception: text before "<", up to the
                ' line end, quotes removed. It is stored as Name only when it differs from the
                ' device.
                sValue = Left(sValue, InStr(sValue & "<", "<") - 1)
                sValue = Trim(Replace(Left(sValue, InStr(sValue & vbLf, vbLf) - 1), """", ""))
                If Device <> sValue Then [Event].Value("Name") = sValue
            End If
            If InStr(Data.ToString, "Useragent    : ", CompareMethod.Text) > 0 Then
                sValue = Trim(Mid(Data.ToString, InStr(Data.ToString, "Useragent    : ", CompareMethod.Text) + 15))
                sValue = Left(sValue, InStr(sValue & vbLf, vbLf) - 1)
                [Event].Value("Handset") = sValue
                [Event].Value("Capabilities") = GetCapabilities(sValue)
            End If
            If InStr(Data.ToString, "Context      : ", CompareMethod.Text) > 0 Then
                ' When m_IsLCC is set, the peer's context is not reported.
                If m_IsLCC = False Then
                    sValue = Trim(Mid(Data.ToString, InStr(Data.ToString, "Context      : ", CompareMethod.Text) + 15))
                    sValue = Left(sValue, InStr(sValue & vbLf, vbLf) - 1)
                    [Event].Value("Context") = sValue
                End If
            End If
        Next
        ' An update is posted only if at least one field was found.
        If [Event].Count > 0 Then PostDeviceEvent("Update", Device, [Event])
        Exit Sub
DealError:
        Call DealError(Err.Description & "  @  ProcessDirectoryPeer")
        Resume Next
    End Sub
    Public Function GetCapabilities(ByVal sName As String) As String
        On Error GoTo DealError
        Dim s As String
        ' The key is the text before the first hyphen and then before the first space,
        ' upper-cased, e.g. "Foo Bar-1" gives "FOO".
        s = Microsoft.VisualBasic.Left(sName, InStr(sName & "-", "-") - 1)
        s = UCase(Left(s, InStr(s & " ", " ") - 1))
        ' With notifications off, every handset gets an empty string, whatever its name.
        If m_UseNotify = False Then Return ""
        Select Case s
            Case "COOFONE"
                Return "Answer=Yes,Hold=Yes"
            Case "AASTRA"
                Return "Answer=Yes,Hold=Yes"
            Case "TIPTEL"
                ' A few families check the full name for specific models, which override the
                ' family default.
                If InStr(sName, "Tiptel t31", CompareMethod.Text) > 0 Then Return "Answer=No,Hold=No"
                Return "Answer=Yes,Hold=Yes"
            Case "HTEK"
                Return "Answer=Yes,Hold=Yes"
            Case "IPPHONE"
                Return "Answer=Yes,Hold=Yes"
            Case "AKUVOX"
                Return "Answer=Yes,Hold=Yes"
            Case "YEALINK"
                Return "Answer=Yes,Hold=Yes"
            Case "DE310", "DE410", "DE700", "DE900"
                Return "Answer=Yes,Hold=No"
            Case "N510"
                Return "Answer=Yes,Hold=No"
            Case "N720"
                Return "Answer=Yes,Hold=No"
            Case "MAXWELL"
                If InStr(sName, "MAXWELL BASIC", CompareMethod.Text) > 0 Then Return "Answer=No,Hold=No"
                If InStr(sName, "MAXWELL 3", CompareMethod.Text) > 0 Then Return "Answer=No,Hold=No"
                If InStr(sName, "MAXWELL IP", CompareMethod.Text) > 0 Then Return "Answer=No,Hold=No"
                Return "Answer=Yes,Hold=No"
            Case "PANASONIC", "PANASONIC_KX"
                Return "Answer=Yes,Hold=Yes"
            Case "GRANDSTREAM"
                Return "Answer=Yes,Hold=Yes"
            Case "ZOIPER"
                Return "Answer=No,Hold=No"
            Case "DIGIUM"
                Return "Answer=No,Hold=No"
            Case Else
                If Len(sName) > 0 Then sName = sName
        End Select
        ' Names that match no listed prefix fall back to a default chosen by m_IsGigaset.
        If m_IsGigaset Then
            Return "Answer=Yes,Hold=No,Consult=No"
        Else
            Return "Answer=No,Hold=No"
        End If
        Exit Function
DealError:
        Call DealError(Err.Description & "  @  GetCapabilities")
        Resume Next
    End Function
#End Region
End Class
