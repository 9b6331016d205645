' Keeps the TAPI-side bookkeeping for devices and calls: the device table m_DeviceList, the shared
' call-id table gCallIds and the per-call TapiObjects. When an entity is removed, its device slot
' is relabelled "#Deleted" and, outside TSP mode, close and drop messages are queued for its line
' objects. Held calls are found or counted per device by reading each TapiObject's State under
' m_TapiObjectsLock. String call ids map to recycled integer ids under s_CallIdsLock, and request
' ids cycle through a small range. Device add, update and remove go through m_Session by ShortName
' and return counts or negative codes.
Option Explicit On

Imports System.Runtime.InteropServices
Imports Microsoft.Win32
Imports UCClient

Partial Public Class Tapi32
#Region "Classes & Structures"
    ''' <summary>
    ''' One row of the gCallIds table used by GetCallId: the string call id, when the slot was last
    ''' assigned, and the integer id issued for it.
    ''' </summary>
    Public Structure CallId
        Public Id As String
        Public Time As Date
        Public dwCallId As Integer
    End Structure
    ''' <summary>
    ''' Per-call record held in TapiObjects; GetHeldId and GetNumCalls read DeviceId and State from
    ''' oObject, and m_Entities_Removed uses Handle, LineInstance and LineIndex to queue close and
    ''' drop messages.
    ''' </summary>
    Public Class TapiObject
        Public Handle As Integer
        Public TspHandle As Integer
        Public Type As String
        Public Id As String
        Public LineHandle As Integer
        Public LineIndex As Integer
        Public LineInstance As Integer
        Public LastState As String
        Public oObject As dbPacket
        Public EventProc As UCClient.Interfaces.LineEvent_Delegate64
    End Class
    ''' <summary>
    ''' Entry of m_DeviceList; Id is matched against entity ids, ShortName is checked by deviceAdd,
    ''' and both names become "#Deleted" when the entity is removed.
    ''' </summary>
    Public Structure Device
        Public Index As Integer
        Public Id As String
        Public ShortName As String
        Public Name As String
    End Structure
#End Region
#Region "Private Properties"
    ''' <summary>
    ''' Shared, so it serializes GetCallId across every Tapi32 instance while it reads and changes
    ''' gCallIds and gNextCallId.
    ''' </summary>
    Private Shared ReadOnly s_CallIdsLock As New Object
#End Region
#Region "Props"

#End Region
    Private Sub m_Entities_Removed(sEntityId As String) Handles m_Entities.Removed
        ' Errors are passed to TapiDef.HandleError and execution resumes at the statement after
        ' the failing one, the same pattern every method here follows.
        On Error GoTo Err_Handler
        '---------------------------------------------------------------
        ' handle row changed events
        '---------------------------------------------------------------
        Dim H As Integer
        ' After the loop H is the matching slot, or UBound+1 when no device has this Id, which the
        ' check below uses to leave early.
        For H = 0 To UBound(m_DeviceList)
            If Len(m_DeviceList(H).Id) <> 0 AndAlso m_DeviceList(H).Id = sEntityId Then
                m_DeviceList(H).ShortName = "#Deleted"
                m_DeviceList(H).Name = "#Deleted"
                Exit For
            End If
        Next

        If H > UBound(m_DeviceList) Then Exit Sub

        ' Handles at most five line objects for the entity, fetching again on each pass and
        ' stopping as soon as FetchObject returns Nothing.
        For N As Integer = 1 To 5
            Dim eObject As TapiObject = FetchObject(sEntityId)
            If eObject Is Nothing Then Exit Sub

            Dim dwLineInstance As Integer = eObject.LineInstance
            ' In TSP mode nothing is queued and the fetched object is left unchanged.
            If m_Special = specialTSP Then
                '------------------------------------------------------------------------
                ' TSP??
                '------------------------------------------------------------------------

            Else
                '------------------------------------------------------------------------
                ' TAPSI??
                '------------------------------------------------------------------------
                QueueMessage(eObject.Handle, LineMsg.CLOSE, dwLineInstance, 0, 0, 0)

                ' Tell TapiProxy to break inbound connection..
                QueueMessage(0, LineMsg.TAPISRVDROP, 0, eObject.LineIndex, 0, 0)
                ' The object is marked deleted only after both its close and drop messages are
                ' queued.
                eObject.Id = "#Deleted"

            End If
        Next
Exit_Handler:
        Exit Sub

Err_Handler:
        TapiDef.HandleError("Tapi32.m_Entities_Added", Err)
        Resume Next
    End Sub
    ''' <summary>
    ''' Builds the result one character at a time and stops at the first carriage return. Digits, *
    ''' and # are always kept; with AllowSpace, one of . ( ) + is kept only when a digit is the next
    ''' non-blank character, and spaces are collapsed. For example "(555) 123-4567" gives "(555)
    ''' 1234567" with AllowSpace and "5551234567" without it.
    ''' </summary>
    Friend Function DigitsOnly(txt As String, Optional AllowSpace As Boolean = False) As String
        On Error GoTo Err_Handler

        Dim S As String
        S = ""
        While Len(txt) > 0
            If AscW(Left(txt, 1)) = vbKeyReturn Then Exit While

            If InStr("0123456789*#", Left(txt, 1)) Then
                S = S & Left(txt, 1)
            End If
            If (AllowSpace And InStr(".()+", Left(txt, 1)) _
                    And InStr("0123456789", Left(Trim(Mid(txt, 2, 10)) & "x", 1)) > 0) Then
                S = S & Left(txt, 1)
            End If
            ' Prefixing a space makes an empty S count as ending in a space, so leading spaces are
            ' dropped and repeated spaces are never doubled.
            If AllowSpace And Left(txt, 1) = " " And Not (Right(" " & S, 1) = " ") Then
                S = S & " "
            End If
            txt = Mid(txt, 2)
        End While
        DigitsOnly = S
Exit_Handler:
        Exit Function

Err_Handler:
        TapiDef.HandleError("Tapi32.DigitsOnly", Err)
        Resume Next
    End Function
    ''' <summary>
    ''' Returns the Id of the first call object on the device whose State, ignoring case, is
    ''' HELDXFER, or an empty string if none matches. Exit Function inside SyncLock still releases
    ''' the lock.
    ''' </summary>
    Public Function GetHeldId(sDeviceId As String) As String
        On Error GoTo Err_Handler

        Dim H As Integer
        Dim CallState As String

        SyncLock m_TapiObjectsLock
            For H = 0 To UBound(TapiObjects) - 1
                If TapiObjects(H) Is Nothing Then Continue For
                If TapiObjects(H).oObject.Value("DeviceId") _
                    = sDeviceId Then
                    CallState = UCase(TapiObjects(H).oObject.Value("State"))
                    If CallState = "HELDXFER" Then
                        GetHeldId = TapiObjects(H).Id
                        Exit Function
                    End If
                End If
            Next H
            GetHeldId = ""
        End SyncLock
Exit_Handler:
        Exit Function

Err_Handler:
        TapiDef.HandleError("Tapi32.GetHeldId", Err)
        Resume Next
    End Function
    ''' <summary>
    ''' With bHeld, counts the device's calls in HELD or HELDXFER state; otherwise counts those in
    ''' any other non-empty state, and objects with an empty State count for neither. E.g. states
    ''' HELD, CONNECTED and "" give 1 for True and 1 for False.
    ''' </summary>
    Public Function GetNumCalls(sDeviceId As String, bHeld As Boolean) As Integer
        On Error GoTo Err_Handler

        Dim H As Integer
        Dim CallState As String

        SyncLock m_TapiObjectsLock
            For H = 0 To UBound(TapiObjects) - 1
                If TapiObjects(H) Is Nothing Then Continue For
                If TapiObjects(H).oObject.Value("DeviceId") _
                    = sDeviceId Then
                    CallState = UCase(TapiObjects(H).oObject.Value("State"))
                    If CallState = "HELDXFER" Or CallState = "HELD" Then
                        If bHeld Then GetNumCalls = GetNumCalls + 1
                    ElseIf Len(CallState) > 0 Then
                        If Not bHeld Then GetNumCalls = GetNumCalls + 1
                    End If
                End If
            Next H
        End SyncLock
Exit_Handler:
        Exit Function

Err_Handler:
        TapiDef.HandleError("Tapi32.GetNumCalls", Err)
        Resume Next
    End Function

    ''' <summary>
    ''' Maps a string call id to an integer id, returning the stored one when the string is already
    ''' in gCallIds.
    ''' </summary>
    Public Function GetCallId(sCallId As String) As Integer
        On Error GoTo Err_Handler

        Dim H As Integer
        SyncLock s_CallIdsLock
            For H = 0 To UBound(gCallIds)
                If gCallIds(H).Id = sCallId Then
                    GetCallId = gCallIds(H).dwCallId
                    Exit Function
                End If
            Next H
            ' Reuses the first slot more than two hours old by DateDiff's count of hour
            ' boundaries; never-written slots keep the default Date and qualify too. If none
            ' qualifies, H ends at UBound+1 and the array grows by one.
            For H = 0 To UBound(gCallIds)
                If DateDiff(DateInterval.Hour, gCallIds(H).Time, Now) > 2 Then Exit For
            Next H
            If H > UBound(gCallIds) Then ReDim Preserve gCallIds(H)
            gNextCallId = gNextCallId + 1
            ' Keeps issued ids below &H70000000: when the increment reaches it, the id issued is
            ' &H10000001 instead.
            If gNextCallId >= &H70000000 Then gNextCallId = &H10000001
            gCallIds(H).Id = sCallId
            gCallIds(H).Time = Now
            gCallIds(H).dwCallId = gNextCallId
            GetCallId = gNextCallId
            ' Each issued id is also written as a DWORD value NextCallId under m_RegKeyW.
            m_RegKeyW.SetValue("NextCallId", gNextCallId, RegistryValueKind.DWord)
        End SyncLock
Exit_Handler:
        Exit Function

Err_Handler:
        TapiDef.HandleError("Tapi32.GetCallId", Err)
        Resume Next
    End Function

    ''' <summary>
    ''' Cycles through 1 to &amp;HFFE: once the increment reaches &amp;HFFF (4095) the value returns
    ''' to 1, so 4094 is followed by 1.
    ''' </summary>
    Public Function GetNextRequestId() As Long
        On Error GoTo Err_Handler

        m_NextRequestId = m_NextRequestId + 1
        If m_NextRequestId >= &HFFF Then m_NextRequestId = 1
        GetNextRequestId = m_NextRequestId
Exit_Handler:
        Exit Function

Err_Handler:
        TapiDef.HandleError("Tapi32.GetNextRequestId", Err)
        Resume Next
    End Function

    ''' <summary>
    ''' Maps a position in m_DeviceList to its entity in m_Entities, giving Nothing for out-of-range
    ''' positions or slots with an empty Id.
    ''' </summary>
    Private Function GetDeviceFromIndex(dwDeviceId As Integer) As UCClient.dbPacket
        On Error GoTo Err_Handler

        If dwDeviceId < 0 Or dwDeviceId > UBound(m_DeviceList) Then Return Nothing
        Dim sId As String = m_DeviceList(dwDeviceId).Id
        If Len(sId) = 0 Then Return Nothing
        Return m_Entities.Item(sId)
Exit_Handler:
        Exit Function

Err_Handler:
        TapiDef.HandleError("Tapi32.GetDeviceFromIndex", Err)
        Resume Next
    End Function
    Public Function deviceAdd(sShortName As String, sClassType As String, sName As String) As Integer
        On Error GoTo Err_Handler
        ' Static, so the EP equipment found by the first successful lookup is reused by later
        ' calls; while none is found it stays empty and the lookup is repeated.
        Static m_sEquipmentId As String = "" ' for db creates

        Dim result As Integer

        result = m_DeviceList.Length     ' assume a postive result will get passed back with the current length of device list

        If Len(sShortName) = 0 Then Return -1 ' Bad Parameter

        ' If NO then make one up
        If Len(m_sEquipmentId) = 0 Then
            ' Try to get the first enabled endpoint to add our device to
            Dim r As UCClient.dbResult
            r = m_Session.dbGet("EQUIPMENT", New UCClient.dbFilter("ClassType", "EP"))
            If r.Success Then m_sEquipmentId = r.FirstEntity.Id
            If Len(m_sEquipmentId) = 0 Then Return -2 ' Can't decide which equipment to assign too...
        End If

        Dim newDevice As New dbValues
        If Len(sClassType) = 0 Then sClassType = "DE"

        newDevice.Value("ShortName") = sShortName
        newDevice.Value("Name") = sName
        newDevice.Value("ClassType") = sClassType
        newDevice.Value("EquipmentId") = m_sEquipmentId

        Dim res As UCClient.dbResult
        res = m_Session.dbGet("DEVICE", New UCClient.dbFilter("ShortName", sShortName))

        ' We do not want to add a device with the same shortname as an existing device
        If res.Success = True AndAlso Len(res.FirstEntity.Id) > 0 Then Return -4

        ' Add device can not use db because it's Id must be returned...
        res = m_Session.dbCreate("DEVICE", newDevice)
        ' Success also needs m_DeviceList to have grown while dbCreate ran, with the slot at the
        ' old length carrying the new ShortName; otherwise -5 is returned though the row exists.
        ' Other codes: -1 empty name, -2 no equipment, -3 create failed, -4 name taken.
        If res.Success Then
            If result <= UBound(m_DeviceList) AndAlso m_DeviceList(result).ShortName = sShortName Then
                Return result
            End If
            Return -5
        End If
        Return -3
Exit_Handler:
        Exit Function

Err_Handler:
        TapiDef.HandleError("Tapi32.deviceAdd", Err)
        Resume Next
    End Function
    ''' <summary>
    ''' Sets only Name on rows matching sShortName and returns the rows changed, 0 when RowsAffected
    ''' is absent, or -3 if the update fails.
    ''' </summary>
    Public Function deviceUpdate(sShortName As String, sName As String) As Integer
        On Error GoTo Err_Handler

        ' When we update lineDevSpecific device will get created..

        If Len(sShortName) = 0 Then Return -1 ' Bad Parameter

        Dim newDevice As New dbValues
        newDevice.Value("Name") = sName

        Dim res As UCClient.dbResult
        res = m_Session.dbSet("DEVICE", New UCClient.dbFilter("ShortName", sShortName), newDevice)
        If res.Success Then
            Return CInt(res.Value("RowsAffected", 0))
        End If
        Return -3
Exit_Handler:
        Exit Function

Err_Handler:
        TapiDef.HandleError("Tapi32.deviceUpdate", Err)
        Resume Next
    End Function
    ''' <summary>
    ''' Deletes devices by ShortName and returns RowsAffected, 0 when it is absent, or -3 if the
    ''' delete fails.
    ''' </summary>
    Public Function deviceRemove(sShortName As String) As Integer
        On Error GoTo Err_Handler

        If Len(sShortName) = 0 Then Return -1 ' Bad Parameter

        Dim res As UCClient.dbResult
        res = m_Session.dbDelete("DEVICE", New UCClient.dbFilter("ShortName", sShortName))
        If res.Success Then
            Return CInt(res.Value("RowsAffected", 0))
        End If
        Return -3
Exit_Handler:
        Exit Function

Err_Handler:
        TapiDef.HandleError("Tapi32.deviceRemove", Err)
        Resume Next
    End Function
End Class
