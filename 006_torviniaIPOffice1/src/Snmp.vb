' Reads the extension list of a phone system over SNMP on port 161 and builds a "Directory" packet
' holding Device sub-packets under "Extensions". GetDirectory_Worker calls it and judges success
' by whether that list is empty.
Imports System.IO

Module Snmp

    Public Function GetSnmpDirectory(ByVal sIp As String) As UCClient.dbPacket

        On Error GoTo HandleError

        Dim xDirectory As New UCClient.dbPacket("Directory")
        Dim xBase As UCClient.dbPacket
        Dim xDev As UCClient.dbPacket
        Dim i As Integer
        Dim sShortName As String
        Dim sName As String
        Dim xSnmp As SnmpQuery
        Dim xExtensions As UCClient.dbPacket
        Dim xTrunks As UCClient.dbPacket

        xExtensions = xDirectory.SubPacket("Extensions", True)
        xTrunks = xDirectory.SubPacket("Trunks", True)

        xSnmp = New SnmpQuery(sIp, 161)

        ' Indexes are polled in order from 1, and the first empty or "0" short name ends the scan.
        ' A gap therefore stops collection, and at most 999 devices are read.
        For i = 1 To 999

            sShortName = xSnmp.Request("43.6.1.4.1.6889.2.2.1.1.1.1.1.2.1.3." & i)

            If Len(sShortName) = 0 Or sShortName = "0" Then Exit For

            xDev = New UCClient.dbPacket("Device" & i)
            xDev.Value("ShortName", Nothing) = sShortName

            sName = xSnmp.Request("43.6.1.4.1.6889.2.2.1.1.1.1.1.2.1.4." & i)
            ' A device with no name is still added, carrying only its ShortName.
            If Len(sName) > 0 Then xDev.Value("Name", Nothing) = sName
            xExtensions.Append(xDev)

        Next i

TidyUpAndExit:
        ' Reached after both normal completion and an error, so the query is disposed and whatever
        ' extensions were gathered so far are returned.
        If xSnmp IsNot Nothing Then xSnmp.Dispose()
        Return (xDirectory)

HandleError:
        DealError(Err.Description & " @ GetSnmpDirectory")
        GoTo TidyUpAndExit
        Resume Next
    End Function
End Module
