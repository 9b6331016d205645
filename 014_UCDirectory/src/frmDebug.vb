Imports UCClient

''' <summary>The -debug window: lists each address-book search with its filter and what it found. Closing it quits.</summary>
Public Class frmDebug
    Inherits Form

    ''' <summary>
    ''' Newest search first, because AddSearch inserts each line at index 0 and nothing here removes
    ''' old ones.
    ''' </summary>
    Friend WithEvents lstSearch As New ListBox
    ''' <summary>
    ''' It matches AddSearch, so the method can queue itself onto the UI thread.
    ''' </summary>
    Public Delegate Sub Delegate_AddSearch(xFilter As dbPacket, xResult As dbResult)

    Public Sub New()
        Text = "UC Directory"
        ClientSize = New Size(640, 400)
        lstSearch.Dock = DockStyle.Fill
        lstSearch.HorizontalScrollbar = True
        Controls.Add(lstSearch)
    End Sub

    ''' <summary>One line per search: the time, the filter's values and the result (count, or the error).</summary>
    Public Sub AddSearch(xFilter As dbPacket, xResult As dbResult)
        ' Errors go to DealError, and execution resumes with the next statement.
        On Error GoTo derr
        GoTo lSkipErr
derr:
        DealError(Err.Description & "  @  frmDebug.AddSearch")
        Resume Next
lSkipErr:
        ' When called from another thread, BeginInvoke queues the same call on the UI thread and
        ' returns without waiting. The queued run then skips this branch.
        If InvokeRequired Then
            BeginInvoke(New Delegate_AddSearch(AddressOf AddSearch), xFilter, xResult)
            Return
        End If
        Dim sFilter As String = ""
        For Each x As dbPacket In xFilter.SubPackets
            ' Each value adds "Name=value ", for example "Telephone=201 MaxRows=25 ".
            sFilter &= x.Name & "=" & x.InnerText & " "
        Next
        Dim sResult As String
        If xResult Is Nothing Then
            sResult = "(no result)"
        ElseIf xResult.Success Then
            sResult = xResult.Entities.Count & " found"
            ' The first entity's ContactName is shown, falling back to its Name, then to "".
            If xResult.Entities.Count > 0 Then sResult &= ": " & xResult.FirstEntity.Value("ContactName", xResult.FirstEntity.Value("Name", ""))
        Else
            sResult = xResult.ErrorCode & " " & xResult.ErrorText
        End If
        lstSearch.Items.Insert(0, Now.ToLongTimeString & "  " & sFilter & "-> " & sResult)
    End Sub

    Private Sub frmDebug_FormClosed(sender As Object, e As FormClosedEventArgs) Handles Me.FormClosed
        ' Closing the window queues Quit on qMaster.
        qMaster.EnqueueCommand("Quit", "")
    End Sub
End Class
