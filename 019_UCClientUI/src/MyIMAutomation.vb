' Receives the Office client's automation requests over COM. StartConversation writes two
' diagnostic lines describing the request, then passes all four arguments unchanged to
' modOfficePresence.StartConversation.
Imports Microsoft.Office.Uc
Imports System.Runtime.InteropServices

<ComVisible(True)> _
<ClassInterface(ClassInterfaceType.None)> _
Public Class MyIMAutomation
    Implements IAutomation

    Public Function StartConversation(ByVal _conversationModes As AutomationModalities, ByVal _participantUris() As String, ByVal _contextTypes() As AutomationModalitySettings, ByVal _contextDatas() As Object) As ConversationWindow Implements Microsoft.Office.Uc.IAutomation.StartConversation
        ' Reads _participantUris(0), so the caller must supply at least one participant; an empty
        ' array throws here before anything is forwarded.
        DiagUc("StartConv: " & _participantUris(0) & " " & _conversationModes.ToString)

        ' Each setting is prefixed with a comma and a space, and Mid from position 3 drops the
        ' first prefix. Settings A and B build ", A, B" and log "A, B"; an empty array logs an
        ' empty list.
        Dim m_str As String = ""
        For Each Option1 As AutomationModalitySettings In _contextTypes
            m_str &= ", " & Option1.ToString
        Next
        DiagUc("StartConv2: " & Mid(m_str, 3))
        ' Forwarding happens after logging, so the diagnostics appear even if the forwarded call
        ' fails.
        modOfficePresence.StartConversation(_conversationModes, _participantUris, _contextTypes, _contextDatas)
    End Function

    Public Function GetConversationWindow(ByVal _conversation As Conversation) As ConversationWindow Implements IAutomation.GetConversationWindow
        Throw New NotImplementedException
    End Function

    Public Function JoinConference(ByVal _conferenceUrl As String) As ConversationWindow Implements IAutomation.JoinConference
        Throw New NotImplementedException
    End Function

    Public Sub LaunchAddContactWizard(Optional ByVal _contactEmail As String = "0") Implements IAutomation.LaunchAddContactWizard
        Throw New NotImplementedException
    End Sub

    Public Function StartConversationEx(ByVal _conversationModes As AutomationModalities, ByVal _participantUris() As String, ByVal _contextTypes() As AutomationModalitySettings, ByVal _contextDatas() As Object, Optional ByVal _callback As Object = Nothing, Optional ByVal _state As Object = Nothing) As AsynchronousOperation Implements IAutomation.StartConversationEx
        Throw New NotImplementedException
    End Function

    Public Function JoinConferenceEx(ByVal _conferenceUrl As String, Optional ByVal _parentHWND As Long = 0, Optional ByVal _callback As Object = Nothing, Optional ByVal _state As Object = Nothing) As AsynchronousOperation Implements IAutomation.JoinConferenceEx
        Throw New NotImplementedException
    End Function
End Class
