' Provides the user lookup and conversation start-up used by the presence classes. GetUser matches
' an address against the user entities of the current gSession. It loads that list once per
' session id and keeps it in entUsers. StartConversation turns an Office automation request into
' either a new-message action on the tray menu or a telephone call through gDevice.
Option Strict Off
Option Explicit On

Imports Microsoft.Office.Uc
Imports System.Runtime.InteropServices
Imports UCClient

Module modOfficePresence

    ''' <summary>
    ''' Declared WithEvents, so each assignment in GetUser moves the Updated handler to the newly
    ''' loaded collection.
    ''' </summary>
    Public WithEvents entUsers As Entities

    ''' <summary>
    ''' Id of the session that entUsers was loaded from; a different gSession.Id forces a reload.
    ''' </summary>
    Dim m_sessionId As String = ""

    Public Function GetUser(ByVal sEmail As String) As dbPacket
        On Error GoTo PROC_ERR

        ' Rewrites one fixed domain suffix to another, ignoring case, so addresses in either form
        ' match the stored records.
        sEmail = Replace(sEmail, "@galnotec.local", "@galnotec.com", , , vbTextCompare)

        ' A missing or disconnected session gives an empty packet, not Nothing.
        If gSession Is Nothing Then Return New dbPacket
        If Not gSession.Connected Then Return New dbPacket

        If entUsers Is Nothing Or m_sessionId <> gSession.Id Then
            entUsers = Nothing
            entUsers = gSession.dbGetEntities("USER",,, True)
            m_sessionId = gSession.Id
        End If

        If entUsers Is Nothing Then
            Return New dbPacket
        End If

        ' The first record whose Email or UPN equals the address, ignoring case, is returned; no
        ' match gives an empty packet.
        For Each packet As dbPacket In entUsers
            If String.Compare(packet.Value("Email"), sEmail, True) = 0 Or _
                String.Compare(packet.Value("UPN"), sEmail, True) = 0 Then
                Return packet
            End If
        Next

        Return New dbPacket

PROC_EXIT:
        Exit Function

' An error makes the function return Nothing, unlike the empty packet returned on the other
' failure paths.
PROC_ERR:
        Call DealError(Err.Description & "  @  modOfficePresence.GetUser")
        Resume PROC_EXIT

    End Function

    Private Sub entUsers_Updated(sEntityId As String, _Entity As Entity, sChanges As String) Handles entUsers.Updated
        On Error GoTo PROC_ERR

        Dim sNewEmail As String = _Entity.Value("Upn")
        If Len(sNewEmail) = 0 Then Exit Sub

PROC_EXIT:
        Exit Sub

PROC_ERR:
        Call DealError(Err.Description & "  @  modOfficePresence.entUsers_Updated")
        Resume PROC_EXIT

    End Sub

    Public Sub StartConversation(ByVal _conversationModes As Microsoft.Office.Uc.AutomationModalities, ByVal _participantUris() As String, ByVal _contextTypes() As Microsoft.Office.Uc.AutomationModalitySettings, ByVal _contextDatas() As Object)
        On Error GoTo PROC_ERR

        Dim args As New dbPacket

        Select Case _conversationModes
            Case AutomationModalities.uiaConversationModeInstantMessage
                'IM session
                If _participantUris.Length >= 1 Then
                    args.Value("Destination") = _participantUris(0)
                    gTrayMenu.RaiseAction("NewMessage", args)
                End If
            Case AutomationModalities.uiaConversationModeAudio
                ' Each context type's enum name becomes a packet key holding the matching data
                ' item, and the remote endpoint entry is then dialled. If the data array is
                ' shorter than the types array, the index error goes to PROC_ERR.
                If _contextDatas.Length >= 1 Then
                    For index As Integer = 0 To _contextTypes.Length - 1
                        args.Value(_contextTypes(index).ToString) = _contextDatas(index)
                    Next

                    CType(gDevice, UCClient.Interfaces.IDeviceTelephony).MakeCall(args.Value("uiaConversationContextRemoteEndpointUri"), "")
                End If
            ' Select Case compares whole values, so the combined IM and audio request matches only
            ' this case, and like video it starts nothing.
            Case AutomationModalities.uiaConversationModeInstantMessage Or AutomationModalities.uiaConversationModeAudio
            Case AutomationModalities.uiaConversationModeVideo
        End Select
PROC_EXIT:
        Exit Sub

PROC_ERR:
        Call DealError(Err.Description & "  @  modOfficePresence.StartConversation")
        Resume PROC_EXIT

    End Sub

    Public Sub DiagUc(ByVal sText As String)
    End Sub

End Module
