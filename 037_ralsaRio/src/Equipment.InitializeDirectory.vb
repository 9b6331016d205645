Imports UCClient
Imports System.Threading
Imports System.Runtime.InteropServices
Imports Microsoft.VisualBasic
Imports System.IO
Imports UCClient.Interfaces

Partial Public Class Equipment

    ''' <summary>
    ''' Unknown property names return Nothing.
    ''' </summary>
    Public Function GetProperty(ByVal sProperty As String) As Object Implements IEquipment.GetProperty
        ' On an error, DealError reports the message tagged with the method name and Resume Next
        ' continues after the failing statement; GoTo L1 skips the handler on the normal path.
        On Error GoTo L0 : GoTo L1
L0:     DealError(Err.Description & " @ GetProperty") : Resume Next
L1:
        Select Case UCase(sProperty)
            Case "EXCLUSIVESTART" : Return True
            Case "CONFIGURATION" : Return m_Config
            ' A new packet is built on every call from comma-separated Name=Value pairs;
            ' AgentLogout has an empty value.
            Case "CAPABILITIES"
                ' Capability list reported to the server.
                Return New dbPacket("Capabilities", "Agent=Yes," & _
                    "AgentLogin=AgentId-Pin," & _
                    "AgentLogout=," & _
                    "BlindTransfer=Yes," & _
                    "ClearHold=No," & _
                    "Conference=Yes," & _
                    "Deflect=Yes," & _
                    "Pickup=Yes," & _
                    "VoiceMail=No," & _
                    "Volume=No," & _
                    "NoSnapshotTrunks=1")
        End Select
        Return Nothing
    End Function

    ''' <summary>
    ''' Ignores every property.
    ''' </summary>
    Public Sub SetProperty(ByVal sProperty As String, ByVal oValue As Object) Implements IEquipment.SetProperty
        On Error GoTo L0
        ' Exit Sub runs before the handler label, so the value is discarded.
        Exit Sub
L0:     DealError(Err.Description & " @ GetProperty") : Resume Next
    End Sub

    Public Function Initialize(ByVal Config As dbPacket) As dbResult Implements IEquipment.Initialize
        On Error GoTo L0 : GoTo L1
L0:     DealError(Err.Description & " @ Initialize") : Resume Next
L1:
        m_Config = Config
        ' Version defaults to 5. Any other value selects the version 4 files.
        m_IsV5 = Val(m_Config.Value("Version", "5")) = 5

        ' Val reads the leading number: "5" or "5.0" keep the version 5 set, while "4" or
        ' non-numeric text (Val gives 0) take the Else branch.
        If m_IsV5 Then
            ' Both branches write the same seven file names, so changing Version overwrites the
            ' other set; a failed UpdateFile is handled inside it and the remaining files are
            ' still written.
            UpdateFile(My.Resources.CteApi_5, "CteApi.dll")
            UpdateFile(My.Resources.CteBcmId_5, "CteBcmId.exe")
            UpdateFile(My.Resources.CteCnvrt_5, "CteCnvrt.dll")
            UpdateFile(My.Resources.NnuDiagView_5, "NnuDiagView.exe")
            UpdateFile(My.Resources.NnuShared_5, "NnuShared.dll")
            UpdateFile(My.Resources.NnuShared40_5, "NnuShared40.dll")
            UpdateFile(My.Resources.osa40_5, "Osa40.dll")
        Else
            UpdateFile(My.Resources.CteApi_4, "CteApi.dll")
            UpdateFile(My.Resources.CteBcmId_4, "CteBcmId.exe")
            UpdateFile(My.Resources.CteCnvrt_4, "CteCnvrt.dll")
            UpdateFile(My.Resources.NnuDiagView_4, "NnuDiagView.exe")
            UpdateFile(My.Resources.NnuShared_4, "NnuShared.dll")
            UpdateFile(My.Resources.NnuShared40_4, "NnuShared40.dll")
            UpdateFile(My.Resources.osa40_4, "Osa40.dll")
        End If

        Return New dbResult("SUCCESS")
    End Function

    ''' <summary>
    ''' Writes the file only when it is missing, differs in length, or differs in any byte.
    ''' </summary>
    Private Sub UpdateFile(Bytes() As Byte, ByVal sFilename As String)
        On Error GoTo L0 : GoTo L1
L0:     DealError(Err.Description & " @ UpdateFile") : Resume Next
L1:
        ' Files are placed in the folder the application runs from.
        sFilename = My.Application.Info.DirectoryPath & "\" & sFilename
        If Exist(sFilename) Then
            Dim i As Integer
            Dim BytesOld() As Byte = My.Computer.FileSystem.ReadAllBytes(sFilename)
            If Bytes.Length = BytesOld.Length Then
                ' Example: a matching 3-byte file leaves i at 3 and returns without writing; a
                ' difference at byte 1 leaves i at 1 and the file is rewritten. Two empty arrays
                ' leave i at 0, equal to the length, so nothing is written.
                For i = 0 To Bytes.Length - 1
                    If Bytes(i) <> BytesOld(i) Then Exit For
                Next i
                ' i reaches Bytes.Length only when every byte matched.
                If i = Bytes.Length Then Exit Sub
            End If
        End If
        ' Overwrite False replaces the whole file; a missing file is created.
        My.Computer.FileSystem.WriteAllBytes(sFilename, Bytes, False)
    End Sub

    Public Function GetDirectory() As dbResult Implements IEquipment.GetDirectory
        On Error GoTo L0 : GoTo L1
L0:     DealError(Err.Description & " @ GetDirectory") : Resume Next
L1:
        ' The list arrives later as a "Directory" event.
        ThreadPool.QueueUserWorkItem(AddressOf GetDirectory_Worker)
        Return New dbResult("PENDING")
    End Function

    Public Sub GetDirectory_Worker(ByVal state As Object)
        On Error GoTo L0 : GoTo L1
L0:     DealError(Err.Description & " @ GetDirectoryWorker") : Resume Next
L1:

        Dim sList As String = ""
        Dim Packet As New dbPacket("Directory")
        Dim Device As CteApi.tHuntGroupList = New CteApi.tHuntGroupList
        Dim iStart As Integer
        Dim Rc As Integer
        Dim nGroups As Short
        ' Up to two tries 3 seconds apart. The second try drops flag 256.
        For Pass As Integer = 1 To 2
            ' The buffer is refilled on every pass so pass 2 does not see what pass 1 left behind.
            sList = Space(2048)
            PostEquipmentInformation("Retrieving directory " & Pass)
            If Pass = 1 Then
                Rc = CteApi.mbGetDeviceListEx(sList, (1 Or 32 Or 256), 2048)
            Else
                Rc = CteApi.mbGetDeviceListEx(sList, (1 Or 32), 2048)
            End If
            ' A failure on pass 2 still sleeps, so two failures take about six seconds; parsing
            ' still runs afterwards.
            If Rc = 0 Then Exit For
            System.Threading.Thread.Sleep(3000)
        Next Pass
        If Rc <> 0 Then PostEquipmentInformation("Error: " & CteApi.cteGetText("Failure", Rc))
        sList = ZTrim(sList)
        Dim sTmp As String
        Dim iEnd, I As Integer
        Dim Extension, Trunk, Group, Groups As dbPacket
        Dim Extensions As dbPacket = Packet.SubPacket("Extensions", True)
        Dim Trunks As dbPacket = Packet.SubPacket("Trunks", True)
        ' Comma-separated entries. "L1-L4" gives trunks L1 to L4, "200-203" gives extensions 200
        ' to 203, and "205" gives extension 205 alone.
        While Len(sList) <> 0
            ' The appended comma lets the last entry end at the string's end: "L1-L4,200" gives
            ' "L1-L4", then "200" with an empty remainder, which ends the While.
            sTmp = Left(sList, InStr(sList & ",", ",") - 1)
            sList = Mid(sList, InStr(sList & ",", ",") + 1)
            If Left(sTmp, 1) = "L" Then
                iStart = Val(Mid(sTmp, 2))
                ' Appending "-" & sTmp gives entries without a hyphen an end: for "L1-L4", +2
                ' skips the hyphen and the L, so Val("4-L1-L4") is 4; "L7" gives start and end 7.
                iEnd = Val(Mid(sTmp & "-" & sTmp, InStr(sTmp & "-", "-") + 2))
                ' An end below the start adds nothing, as the For loop does not run.
                For I = iStart To iEnd
                    Trunk = New dbPacket("Trunk")
                    Trunk.Value("ShortName") = "L" & I
                    Trunks.Append(Trunk)
                Next I
            Else
                iStart = Val(sTmp)
                ' Likewise "200-203" yields 203, and "205" becomes "205-205", yielding 205.
                iEnd = Val(Mid(sTmp & "-" & sTmp, InStr(sTmp & "-", "-") + 1))
                For I = iStart To iEnd
                    Extension = New dbPacket("Extension")
                    Extension.Value("ShortName") = I & ""
                    Extensions.Append(Extension)
                Next
            End If
        End While

        Groups = Packet.SubPacket("Groups", True)
        ' Room for 31 hunt groups. Groups with no extensions are left out.
        Device.huntGroup = New CteApi.tHuntGroupInfo(30) {}
        ' nGroups as left by this call bounds the loop; if it stays 0, no groups are added.
        Rc = CteApi.mbGetHuntGroupList(nGroups, Device)
        For I = 0 To nGroups - 1
            With Device.huntGroup(I)
                If .numberOfExtensions > 0 Then
                    Group = New dbPacket("Group")
                    Group.Value("ShortName") = ZTrim(New [String](.dn))
                    Group.Value("Name") = ZTrim(New [String](.Name))
                    Groups.Append(Group)
                End If
            End With
        Next I

        ' Called on the thread-pool thread, not the one that called GetDirectory.
        PostEquipmentEvent("Directory", Packet)
    End Sub

End Class
