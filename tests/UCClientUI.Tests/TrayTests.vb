Imports System.Reflection
Imports Xunit

''' <summary>
''' The tray menu as the example builds it (TrayMenu.Initialize with the xMenu packet).
''' </summary>
Public Class TrayTests
  ''' <summary>
  ''' Builds a menu packet with one Item per comma-separated type. Each action that DoAction raises
  ''' is added to the caller's list, so a test reads the actions in the order they were raised.
  ''' </summary>
  Private Shared Function NewTray(sTypes As String, actions As List(Of String)) As TrayMenu
    Dim xMenu As New dbPacket("Menu")
    For Each sType As String In sTypes.Split(","c)
      xMenu.Append(New dbPacket("Item", "Type=" & sType))
    Next
    Dim tray As New TrayMenu
    AddHandler tray.DoAction, Sub(sAction, xValues) actions.Add(sAction)
    tray.Initialize("UC Client", xMenu, Nothing)
    Return tray
  End Function

  Private Shared Sub TypeInBox(box As ToolStripTextBox, sText As String)
    ' The text goes into the inner TextBox, then the protected OnKeyPress is invoked with Enter
    ' (character 13), as if the user had pressed the key.
    box.TextBox.Text = sText
    GetType(ToolStripTextBox).GetMethod("OnKeyPress", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(box, New Object() {New KeyPressEventArgs(ChrW(13))})
  End Sub

  <Fact> Public Sub MenuIsBuiltFromThePacketAndTheBoxDialsOrSearches()
    Dim actions As New List(Of String)
    Dim tray As TrayMenu = NewTray("MAKECALL,SEPARATOR,DIALDEVICE", actions)
    Dim mnuTray As ContextMenuStrip = GetType(TrayMenu).GetProperty("mnuTray", BindingFlags.Instance Or BindingFlags.NonPublic).GetValue(tray)
    Dim items As ToolStripItemCollection = mnuTray.Items
    ' Three types give three items. The MAKECALL entry is a text box, not a plain menu item.
    Assert.Equal(3, items.Count)
    Assert.IsType(Of ToolStripTextBox)(items(0))
    Assert.IsType(Of ToolStripSeparator)(items(1))

    ' A number dials; text with letters searches the address book.
    TypeInBox(items(0), "202")
    TypeInBox(items(0), "smith")
    ' 202 is all digits, so it dials. "smith" has letters, so it searches contacts. The two
    ' actions come in that order.
    Assert.Equal({"Dial(Destination=202)", "Contacts(smith)"}, actions.ToArray)
  End Sub

  <Fact> Public Sub UnlockRestoresNoStaleAvailability()
    Dim actions As New List(Of String)
    Dim tray As TrayMenu = NewTray("MAKECALL", actions)
    ' The shared device is swapped for a fresh Device, so availability is set on it. The old one
    ' is put back after the loop.
    Dim dev As New Device, old As Interfaces.IDevice = UCClientUi.gDevice
    UCClientUi.gDevice = dev
    ' The availability that locking sets is AWAY. It is cleared again at the end, so it does not
    ' reach other tests.
    xUserSettings.Value("Availability\LockedState") = "AWAY"
    ' Locked and unlocked while available, later set away by hand, then locked and unlocked again.
    For Each s As String In {"AVAILABLE", "L", "AWAY", "U", "AVAILABLE", "AWAY", "L", "U"}
      If Len(s) > 1 Then
        dev.SetProperty("Availability", s)
      Else
        ' The session-switch handler is called directly with a lock or unlock reason, as the
        ' system would raise it.
        tray.DisplaySessionOrPowerChanged(Nothing, New Microsoft.Win32.SessionSwitchEventArgs(If(s = "L", Microsoft.Win32.SessionSwitchReason.SessionLock, Microsoft.Win32.SessionSwitchReason.SessionUnlock)))
      End If
    Next
    xUserSettings.Value("Availability\LockedState") = ""
    UCClientUi.gDevice = old
    ' Only two actions are raised: the first lock, while available, sets AWAY, and its unlock
    ' restores AVAILABLE. At the second lock the user is already away by hand, so neither that
    ' lock nor its unlock sets a profile.
    Assert.Equal({"SetProfile(AWAY", "SetProfile(AVAILABLE"}, actions.ToArray)
  End Sub
End Class
