''' <summary>The -debug window: lstSip lists the gateway's SIP traffic and texts (ListAdd). Closing it quits.</summary>
Public Class frmDebug
    Inherits Form

    Friend WithEvents lstSip As New ListBox

    Public Sub New()
        Text = "UC Gateway"
        ClientSize = New Size(700, 400)
        lstSip.Dock = DockStyle.Fill
        lstSip.HorizontalScrollbar = True
        Controls.Add(lstSip)
    End Sub

    Private Sub frmDebug_FormClosed(sender As Object, e As FormClosedEventArgs) Handles Me.FormClosed
        qMaster.EnqueueCommand("Quit", "")
    End Sub
End Class

''' <summary>One SIP session's window: Label1 shows its monitored devices, list its traffic (ocsSession.DebugOutput).</summary>
Public Class frmDebug2
    Inherits Form

    Friend WithEvents Label1 As New Label
    Friend WithEvents list As New ListBox

    Public Sub New()
        ClientSize = New Size(600, 300)
        Label1.Dock = DockStyle.Top
        list.Dock = DockStyle.Fill
        list.HorizontalScrollbar = True
        Controls.Add(list)
        Controls.Add(Label1)
    End Sub
End Class
