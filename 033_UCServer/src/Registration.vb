''' <summary>
''' Keeps the in-memory list of which user is registered on which device through which session, and
''' derives each user's current phone from it. Every entry point that edits the shared Registrations
''' list does so under its lock, then calls CalcCurrentTel for the affected users. CalcCurrentTel
''' rebuilds the user's RegisteredDevices list. When no registration remains on the user's
''' CurrentTel device, it switches CurrentDeviceId and CurrentTel to the preferred remaining
''' registration. Device reassignments also report a state change for both the old and the new
''' device.
''' </summary>
Friend Class Registration
    Public Id As String = GetGuid()
    Public UserId As String
    Public DeviceId As String
    ''' <summary>
    ''' Compared in CalcCurrentTel with the user's CurrentTel value.
    ''' </summary>
    Public DeviceShortName As String
    ''' <summary>
    ''' Session that made the registration; UpdateDevice matches it against its session tag.
    ''' </summary>
    Public SessionId As String
    ''' <summary>
    ''' Ranks registrations in CalcCurrentTel together with Primary: a primary one or the earliest
    ''' Start is preferred.
    ''' </summary>
    Public Start As Date
    Public Primary As Boolean


    ''' <summary>
    ''' An entry counts as a duplicate only when session, user and device all match. A duplicate is
    ''' not added again, but the user's phone is still recalculated.
    ''' </summary>
    Public Shared Sub Add(sUserId As String, sDeviceId As String, sDevice As String, sSessionId As String)
        On Error GoTo ErrorHandler
        GoTo Body
ErrorHandler:
        DealErrorSvr(Err.Description & "  @  Registration.Remove")
        Resume Next
Body:
        Dim i As Integer = 0
        Dim tReg As Registration
        SyncLock Registrations
            Do While i <= Registrations.Count - 1
                tReg = Registrations(i)
                If tReg.SessionId = sSessionId Then
                    If tReg.UserId = sUserId Then
                        If tReg.DeviceId = sDeviceId Then
                            'Already have it - never mind
                            GoTo CalcTel
                        End If
                    End If
                End If
                i += 1
            Loop
            tReg = New Registration
            tReg.SessionId = sSessionId
            tReg.UserId = sUserId
            tReg.DeviceId = sDeviceId
            tReg.DeviceShortName = sDevice
            Registrations.Add(tReg)
        End SyncLock
CalcTel:
        CalcCurrentTel(sUserId)
    End Sub

    ''' <summary>
    ''' The device arrives as a short name, and only its digits are kept before it is looked up in
    ''' DEVICE by ShortName. An empty or unknown name removes the session's registration for the
    ''' user instead.
    ''' </summary>
    Public Shared Sub UpdateDevice(sUserId As String, sDevice As String, sTag As String)
        On Error GoTo ErrorHandler
        GoTo Body
ErrorHandler:
        DealErrorSvr(Err.Description & "  @  Registration.Remove")
        Resume Next
Body:
        Dim sDeviceId As String
        Dim i As Integer = 0
        Dim tReg As Registration
        Dim sOldDeviceId As String = ""
        sDevice = DigitsOnly(sDevice)
        If Len(sDevice) > 0 Then
            sDeviceId = QuickValue("DEVICE", New dbFilter("ShortName", sDevice), "Id")
            If sDeviceId Is Nothing Then sDeviceId = ""
        Else
            sDeviceId = ""
        End If
        SyncLock Registrations
            Do While i <= Registrations.Count - 1
                tReg = Registrations(i)
                If tReg.SessionId = sTag Then
                    If tReg.UserId = sUserId Then
                        ' The same device is already registered for this session, so nothing
                        ' changes and no notices are sent.
                        If sDeviceId = tReg.DeviceId Then
                            'Already have it - never mind
                            Exit Sub
                        Else
                            sOldDeviceId = tReg.DeviceId
                            ' A known device replaces the old one in place; an unknown one removes
                            ' the registration.
                            If Len(sDeviceId) > 0 Then
                                If (tReg.DeviceId = sDeviceId AndAlso tReg.DeviceShortName = sDevice) Then
                                    'Nothing to update
                                    Exit Sub
                                Else
                                    'Update new device
                                    tReg.DeviceId = sDeviceId
                                    tReg.DeviceShortName = sDevice
                                End If
                            Else
                                'Remove it
                                Registrations.Remove(tReg)
                            End If
                            ' The GoTo leaves the SyncLock block, which releases the lock before
                            ' the notices go out.
                            GoTo Notify
                        End If
                    End If
                End If
                i += 1
            Loop
            ' No registration exists yet for this session and user: a known device is added as a
            ' new one, otherwise nothing happens.
            If Len(sDeviceId) > 0 Then
                tReg = New Registration
                tReg.SessionId = sTag
                tReg.UserId = sUserId
                tReg.DeviceId = sDeviceId
                tReg.DeviceShortName = sDevice
                Registrations.Add(tReg)
            Else
                Exit Sub
            End If
        End SyncLock
Notify:
        ' Both the device that was left and the device that was joined get a state change notice.
        If Len(sOldDeviceId) > 0 Then DeviceStateChanged(sOldDeviceId)
        If Len(sDeviceId) > 0 Then DeviceStateChanged(sDeviceId)
        CalcCurrentTel(sUserId)
    End Sub

    ''' <summary>
    ''' Removes every registration made by the given session.
    ''' </summary>
    Public Shared Sub RemoveHostSession(sess As ServerTcpSession)
        On Error GoTo ErrorHandler
        GoTo Body
ErrorHandler:
        DealErrorSvr(Err.Description & "  @  Registration.RemoveInvalidSessions")
        Resume Next
Body:
        If sess Is Nothing OrElse sess.m_Session Is Nothing Then Exit Sub
        Dim i As Integer = 0
        Dim tReg As Registration
        Dim sCalcUserId As String = ""
        SyncLock Registrations
            Do While i <= Registrations.Count - 1
                tReg = Registrations(i)
                If tReg.SessionId = sess.m_Session.Id Then
                    ' Keeps the user of the last registration removed. If nothing was removed it
                    ' stays empty, and CalcCurrentTel then returns at once.
                    sCalcUserId = tReg.UserId
                    Registrations.Remove(tReg)
                Else
                    i += 1
                End If
            Loop
        End SyncLock
        CalcCurrentTel(sCalcUserId)
    End Sub

    ''' <summary>
    ''' Returns True when the user has no registrations left after the matching ones are removed.
    ''' sNewDevUserState becomes ONLINE when any remaining registration on the device has a session
    ''' id longer than 30 characters; otherwise it is OFFLINE.
    ''' </summary>
    Public Shared Function Remove(sSessionId As String, sUserId As String, sDeviceId As String, ByRef sNewDevUserState As String) As Boolean
        On Error GoTo ErrorHandler
        GoTo Body
ErrorHandler:
        DealErrorSvr(Err.Description & "  @  Registration.Remove")
        Resume Next
Body:
        Dim i As Integer = 0
        Dim tReg As Registration
        Remove = True
        sNewDevUserState = "OFFLINE"
        SyncLock Registrations
            Do While i <= Registrations.Count - 1
                tReg = Registrations(i)
                If tReg.UserId = sUserId Then
                    If tReg.SessionId = sSessionId And tReg.DeviceId = sDeviceId Then
                        Registrations.Remove(tReg)
                        ' Continue Do skips the index step, since the next entry now sits at i,
                        ' and skips the device check for the removed entry.
                        Continue Do
                    Else
                        Remove = False
                    End If
                End If
                ' Runs for every remaining registration, whatever its user.
                If tReg.DeviceId = sDeviceId AndAlso Len(tReg.SessionId) > 30 Then sNewDevUserState = "ONLINE"
                i += 1
            Loop
        End SyncLock
        CalcCurrentTel(sUserId)
    End Function

    Public Shared Sub RemoveDevice(sDeviceId As String)
        On Error GoTo ErrorHandler
        GoTo Body
ErrorHandler:
        DealErrorSvr(Err.Description & "  @  Registration.RemoveDevice")
        Resume Next
Body:
        Dim i As Integer = 0
        Dim tReg As Registration
        Dim sUsers As String = ""
        SyncLock Registrations
            Do While i <= Registrations.Count - 1
                tReg = Registrations(i)
                If tReg.DeviceId = sDeviceId Then
                    ' A user with several registrations on the device is listed more than once, so
                    ' the recalculation may repeat for that user. The trailing comma leaves an
                    ' empty last item, which is skipped.
                    sUsers &= tReg.UserId & ","
                    Registrations.Remove(tReg)
                Else
                    i += 1
                End If
            Loop
        End SyncLock
        For Each sUserId As String In sUsers.Split(",")
            If Len(sUserId) > 0 Then
                CalcCurrentTel(sUserId)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Recomputes the user's registered devices and, when needed, the current phone, then writes
    ''' them to the USER record.
    ''' </summary>
    Public Shared Sub CalcCurrentTel(sUserId As String)
        On Error GoTo ErrorHandler
        GoTo Body
ErrorHandler:
        DealErrorSvr(Err.Description & "  @  Registration.CalcCurrentTel")
        Resume Next
Body:
        If Len(sUserId) = 0 Then Exit Sub

        Dim sUserTel As String
        ' Starting one day ahead lets any registration with an earlier Start be picked.
        Dim dtStart As Date = DateAdd(DateInterval.Day, 1, Now)
        Dim sDeviceId As String = ""
        Dim sShortName As String = ""
        Dim bPrimary As Boolean = False
        Dim bPrimaryReg As Boolean = False
        Dim bPrimaryRegApp As Boolean = False

        ' The leading comma lets each name be searched as ",name," so that only whole names match.
        Dim sRegDevices As String = ","
        sUserTel = QuickValue("USER", sUserId, "CurrentTel")

        SyncLock Registrations
            For Each tReg As Registration In Registrations
                'Calculate RegisteredDevices
                If tReg.UserId = sUserId Then
                    If InStr(sRegDevices, "," & tReg.DeviceShortName & ",") = 0 Then
                        sRegDevices &= tReg.DeviceShortName & ","
                    End If
                    If tReg.DeviceShortName = sUserTel Then bPrimaryReg = True
                    ' A primary registration, or one starting earlier than the current pick,
                    ' replaces the pick. Once the pick has a 36-character session id, only another
                    ' 36-character session can replace it.
                    If tReg.Primary Or tReg.Start < dtStart Then
                        If bPrimaryRegApp And Len(tReg.SessionId) <> 36 Then 'Stop being an application
                        Else
                            bPrimary = tReg.Primary
                            dtStart = tReg.Start
                            sDeviceId = tReg.DeviceId
                            sShortName = tReg.DeviceShortName
                            bPrimaryRegApp = (Len(tReg.SessionId) = 36)
                        End If
                    End If

                End If
            Next
        End SyncLock

        Dim tValues As New dbValues

        ' Strips the leading and trailing commas: ",100,200," (length 9) gives Mid from 2 for 7,
        ' "100,200". A bare "," gives length 0, so the result is "".
        tValues.Value("RegisteredDevices", True) = Mid(sRegDevices, 2, Math.Max(0, Len(sRegDevices) - 2))
        ' With gNoBlankCurrentTel set and no device picked, nothing is written, not even
        ' RegisteredDevices.
        If gNoBlankCurrentTel AndAlso Len(sShortName) = 0 Then Exit Sub

        ' The current phone is kept while any registration still uses it. Otherwise the pick
        ' becomes current, and an empty pick also sets the user OFFLINE.
        If bPrimaryReg = False Then
            'The current device not available.. Switch
            tValues.Value("CurrentDeviceId", True) = sDeviceId
            tValues.Value("CurrentTel", True) = sShortName
            If Len(sShortName) = 0 Then
                tValues.Value("State") = "OFFLINE"
            End If
        End If
        QuickSet("USER", sUserId, tValues)
    End Sub

End Class
