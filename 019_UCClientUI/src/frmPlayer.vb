' Fetches a call's data by id and plays each recorded connection in this form's player, after
' copying the call's Path and FilenameFormat onto that connection. Each routine reports errors to
' DealError and resumes at the next statement.
Option Explicit On
Option Strict On

Imports UCClient
Public Class frmPlayer

    Public Sub PlayCall(ByVal sCallId As String)
        On Error GoTo ErrorHandler

        Dim xResult As dbResult = gSession.GetCallData(sCallId)
        Dim sFilename As String
        With xResult.Packet.SubPacket("Call")

            For Each xConnection As dbPacket In .SubPacket("Connections").SubPackets
                sFilename = CStr(xConnection.Value("Filename"))
                ' A connection with an empty filename is skipped, so only connections that have a
                ' file reach PlayConnection.
                If Len(sFilename) <> 0 Then
                    xConnection.Value("Path") = .Value("Path")
                    xConnection.Value("FilenameFormat") = .Value("FilenameFormat")
                    PlayConnection(xConnection)
                End If
            Next

        End With

        Exit Sub
ErrorHandler:
        DealError(Err.Description & " @ frmPlayer.PlayCall")
        Resume Next
    End Sub

    Public Sub PlayConnection(ByVal xConnection As dbPacket)
        On Error GoTo ErrorHandler
        Me.Show()

        ' Setting TopMost on and then off brings the form to the front without leaving it pinned
        ' above other windows.
        Me.TopMost = True
        Me.TopMost = False
        Me.Player.Play(xConnection)

        Exit Sub
ErrorHandler:
        DealError(Err.Description & " @ frmPlayer.PlayCall2")
        Resume Next
    End Sub

    Private Sub frmPlayer_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        On Error GoTo ErrorHandler

        ShowHelp(Me, 0)

        Exit Sub
ErrorHandler:
        DealError(Err.Description & "  @  frmPlayer.Load")
        Resume Next
    End Sub
End Class
