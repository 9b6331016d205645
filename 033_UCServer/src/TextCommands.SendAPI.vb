' Stamps API text with the time and a sequence tag, then sends it to a TCP session. The entity
' overload keeps a per-entity counter that advances only when the text differs from the last text
' it sent, then passes "X" plus that count; otherwise the session's own counter supplies the tag.
Partial Module TextCommands

    Public Sub SendAPI(ByVal Session As TcpSession, ByVal sText As String, ByVal ent As dbEntity)

        ' Any error is logged and execution resumes at the next statement.
        On Error GoTo L0
        GoTo ignore
L0:
        DealErrorSvr(Err().Description & "  @  TextCommands.SendAPI2")
        Resume Next
ignore:

        'runtime value
        ent("_LastApiSend" + "-" + DirectCast(Session, ServerTcpSession).m_Session.Id) = sText

        Dim iSequence As Integer = ent("Values\_Sequence", 0)

        ' The "@@@" default makes a first send count as new text.
        If ent("Values\_LastApiSend", "@@@") <> sText Then
            iSequence = iSequence + 1
            ent("Values\_Sequence") = iSequence
        End If

        ent("Values\_LastApiSend") = sText


        SendAPI(Session, sText, "X" & iSequence)


    End Sub
    Public Sub SendAPI(ByVal Session As TcpSession, ByVal sText As String, Optional ByVal sSequence As String = "")

        On Error GoTo L0
        GoTo ignore
L0:
        DealErrorSvr(Err().Description & "  @  TextCommands.SendAPI")
        Resume Next
ignore:

        If Len(sSequence) = 0 Then
            Session.m_Sequence += 1
            If Session.m_Sequence >= 10000 Then Session.m_Sequence = 0
            ' The counter wraps at 10000, but only the last three digits are kept, so 1234 becomes
            ' "234" and 7 becomes "007".
            sSequence = Right("0000" & Session.m_Sequence, 3)
        End If


        sText = Format(Now, "yy-MM-dd-HH:mm:ss.fff") & " - " & sSequence & gApiSeparator & Replace(Replace(sText, "{[9]}", gApiSeparator), "{[-]}", gApiBlank) & vbCrLf
        sText = Replace(Replace(sText, "{[9]}", gApiSeparator), "{[-]}", gApiBlank)

        Session.Send(sText)

    End Sub


End Module
