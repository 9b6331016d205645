Imports Xunit

''' <summary>The editors' own steps, each in the editor as the user works it, against the server.</summary>
<Collection("Config")>
Public Class EditorTests
  ''' <summary>
  ''' The shared fixture: the admin program's thread, its dialog answers and the server.
  ''' </summary>
  Private ReadOnly P As ConfigFixture

  Public Sub New(oFixture As ConfigFixture)
    P = oFixture
  End Sub

  ''' <summary>The editor as the main window opens it: for the entity with the id, or for a new one.</summary>
  Private Function Open(Of T As {frmEdit, New})(sType As String, Optional sId As String = "") As T
    Dim d As T = Nothing
    ' The editor is made and shown on the program's thread, which owns the forms. An empty id
    ' opens it for a new entity; otherwise the id filters the one to edit.
    P.Run(Sub()
            d = New T
            If Len(sId) = 0 Then d.ShowAdd(sType, Nothing) Else d.ShowEdit(sType, New dbFilter("Id", sId))
          End Sub)
    Return d
  End Function

  ''' <summary>Runs the step, answering the file dialog that it opens with the file and Open; gives the messages shown.</summary>
  Private Function Choose(dlg As FileDialog, sFile As String, a As Action) As String
    ' The dialog opens in the file's own folder, so only the bare file name has to be typed.
    dlg.InitialDirectory = IO.Path.GetDirectoryName(sFile)
    ' Date.MaxValue marks "not yet seen". The first timer tick that finds the dialog visible
    ' records the time.
    Dim dShown As Date = Date.MaxValue
    P.Dialog = Sub(f)
                 If f.GetType.Name <> "DialogForm" OrElse Not f.Visible Then Return
                 If dShown = Date.MaxValue Then dShown = Now
                 ' Open is pressed only two seconds after the dialog first shows. Earlier ticks
                 ' return and try again on the next one.
                 If Now < dShown.AddSeconds(2) Then Return
                 ' The handler is cleared before the click, so it answers at most one dialog.
                 P.Dialog = Nothing
                 ' The file name box and the Open button are private fields of FileDialog, read by
                 ' reflection from this dialog.
                 Dim oField = Function(s As String) GetType(FileDialog).GetField(s, Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(dlg)
                 CType(oField("fileNameComboBox"), ComboBox).Text = IO.Path.GetFileName(sFile)
                 CType(oField("openSaveButton"), Button).PerformClick()
               End Sub
    ' Finally clears the handler even when the step throws or no dialog showed, so it cannot
    ' answer a later step's dialog.
    Try
      Return P.Shown(a)
    Finally
      P.Dialog = Nothing
    End Try
  End Function

  <Fact> Public Sub RefusedPackageFileSavesNoPackage()
    ' Both files are put in one temporary folder, which the file dialog then opens in.
    Dim sDir As String = IO.Directory.CreateDirectory(IO.Path.Combine(IO.Path.GetTempPath(), "uc_config_pkg")).FullName
    Dim sBad As String = IO.Path.Combine(sDir, "broken.pkg"), sBig As String = IO.Path.Combine(sDir, "big.pkg")
    IO.File.WriteAllText(sBad, "not a package")
    ' A package over the size limit (10,000,000 bytes)
    Using z As New IO.Compression.GZipStream(IO.File.Create(sBig), IO.Compression.CompressionMode.Compress), w As New IO.StreamWriter(z)
      ' The array holds 10,500,001 random bytes. Base64 turns them into 14,000,004 characters
      ' carrying 6 random bits each, which gzip can only shrink to about three quarters, so the
      ' file stays above 10,000,000 bytes.
      Dim b(10500000) As Byte
      ' Seed 1 gives the same bytes, and so the same file size, on every run.
      Call New Random(1).NextBytes(b)
      w.Write("<Package><ShortName>bigpkg</ShortName><Name>Big package</Name><Version>1.0</Version><Notes>" & Convert.ToBase64String(b) & "</Notes></Package>")
    End Using
    ' Packages counted before the uploads; the refused files must leave the count as it is.
    Dim nBefore As Integer = gSession.dbGet("PACKAGE", Nothing, New dbFields("Id")).Entities.Count
    Dim d As editPackagePC = Open(Of editPackagePC)("PACKAGE")
    ' The file that is no package goes first. Its messages are not checked, only that nothing gets
    ' saved.
    Choose(d.dlg, sBad, Sub() d.btnUpload.PerformClick())
    Assert.Contains("too large", Choose(d.dlg, sBig, Sub() d.btnUpload.PerformClick()))
    P.Run(Sub() d.Close())
    IO.File.Delete(sBig)
    Assert.Equal(nBefore, gSession.dbGet("PACKAGE", Nothing, New dbFields("Id")).Entities.Count)
  End Sub

  <Fact> Public Sub NoDirectoryIntegrationLeavesTheNumbersEditable()
    ' A user of the wildcard policy: the sync list starts with a blank item.
    Dim sUser As String = gSession.dbCreate("USER", New dbValues("ShortName=wild1,Name=Wendy Wild,PolicyId=*")).Value("Id")
    Dim d As editUser = Open(Of editUser)("USER", sUser)
    ' The asserts run inside Run, on the program's thread. A failing one is caught there and
    ' thrown again here, wrapped.
    P.Run(Sub()
            ' Index 1 is the blank item, with an empty Id, and the desk device stays editable.
            ' Index 2 is FromAD, which disables it.
            d.cmbADSync.SelectedIndex = 1
            Assert.Equal("", d.cmbADSync.SelectedItem.Id)
            Assert.True(d.txtDeskDevice.Enabled)
            d.cmbADSync.SelectedIndex = 2
            Assert.Equal("FromAD", d.cmbADSync.SelectedItem.Id)
            Assert.False(d.txtDeskDevice.Enabled)
            d.Close()
          End Sub)
  End Sub

  <Fact> Public Sub BlockedDomainKeepsNoServer()
    Dim d As editFederation = Open(Of editFederation)("FEDERATION")
    P.Run(Sub()
            ' The server is typed while Direct is chosen, then the mode is switched to Block. The
            ' saved entity must not keep that server.
            SetComboId(d.cmbMode, "Direct")
            d.txtServer.Text = "peer.test:5061"
            SetComboId(d.cmbMode, "Block")
            d.txtDomain.Text = "blocked.test"
            d.OK_Button.PerformClick()
          End Sub)
    Dim x As dbPacket = Nothing
    ' The save reaches the server asynchronously, so the federation is polled by its domain for up
    ' to five seconds.
    Assert.True(P.WaitFor(Function()
                            x = gSession.dbGet("FEDERATION", Nothing, New dbFields("All")).Entities.Cast(Of dbPacket).FirstOrDefault(Function(e) CStr(e.Value("Domain")) = "blocked.test")
                            Return x IsNot Nothing
                          End Function, 5))
    ' It is deleted before the value asserts, so a failing assert leaves no federation behind.
    gSession.dbDelete("FEDERATION", New dbFilter("Id", x.Id))
    Assert.Equal("Block", x.Value("Mode"))
    Assert.Equal("", x.Value("Server"))
  End Sub

  <Fact> Public Sub CancelledValueEditKeepsTheSetting()
    Dim x As New dbPacket("Values")
    x.Value("Name") = "Cancelled edit"
    x.Value("Settings\Ring") = "bell.wav"
    Dim d As editUserProfile = Nothing, sValue As String = Nothing
    ' The value prompt (a plain modal form) is answered with Cancel.
    P.Dialog = Sub(f) If f.GetType Is GetType(Form) AndAlso f.Visible Then f.DialogResult = DialogResult.Cancel
    Try
      P.Run(Sub()
              d = New editUserProfile
              d.ShowCreate(x)
              ' Edit acts on the selected node, here the first child of the tree's first node.
              d.tvwSettings.SelectedNode = d.tvwSettings.Nodes(0).Nodes(0)
              d.btnEdit.PerformClick()
              ' m_NewValues holds the editor's pending values; after Cancel, Ring must still be
              ' the value given in.
              sValue = d.m_NewValues.Value("Settings\Ring")
            End Sub)
    Finally
      P.Dialog = Nothing
      ' d may be Nothing if Run threw before the editor was made, hence the null-conditional
      ' Close.
      P.Run(Sub() d?.Close())
    End Try
    Assert.Equal("bell.wav", sValue)
  End Sub

  <Fact> Public Sub MergeIntoAProfileWithoutAnEntityKeepsTheMergedSettings()
    ' The source profile is created by name only; its settings are written next, straight into the
    ' database.
    Dim sId As String = gSession.dbCreate("USERPROFILE", New dbValues("Name=Merge source")).Value("Id")
    ' The source profile's settings go straight to its row: the server's Create keeps no Settings sub-packet.
    Using c As New SqlServerOnMariaDb.SqlCommand("Update UserProfile Set Settings=@s Where Id=@id", New SqlServerOnMariaDb.SqlConnection("Server=(local)\UCSERVER;Database=uc_cfg_test"))
      ' The parameter collection is cast to Object, so AddWithValue is a late-bound call.
      CObj(c.Parameters).AddWithValue("@s", "<Settings><Settings><Ring>chime.wav</Ring></Settings></Settings>")
      CObj(c.Parameters).AddWithValue("@id", sId)
      c.ExecuteNonQuery()
    End Using
    ' The profile picker is answered with the source profile's row and OK.
    P.Dialog = Sub(f)
                 ' Waits for the visible entity picker; other forms and hidden pickers are left
                 ' for later ticks.
                 If f.GetType.Name <> "frmSelectEntity" OrElse Not f.Visible Then Return
                 Dim g As DataGridView = f.Controls.Find("Grid", True)(0)
                 ' Rows carry the entity id in Tag, so the source row is found by its id.
                 Dim r As DataGridViewRow = g.Rows.Cast(Of DataGridViewRow).FirstOrDefault(Function(o) CStr(o.Tag) = sId)
                 ' The grid may not list the row yet. The handler stays set and tries again on the
                 ' next tick.
                 If r Is Nothing Then Return
                 ' Only the source row is selected before OK is pressed.
                 g.ClearSelection()
                 r.Selected = True
                 CType(f.Controls.Find("OK", True)(0), Button).PerformClick()
               End Sub
    Dim d As editUserProfile = Nothing, sValue As String = Nothing
    Try
      P.Run(Sub()
              d = New editUserProfile
              d.Show()
              ' The private merge handler is invoked directly, with a null sender.
              GetType(editUserProfile).GetMethod("btnMerge_Click", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(d, New Object() {Nothing, EventArgs.Empty})
              ' Ring must now hold the value merged from the source profile's stored settings.
              sValue = d.m_NewValues.Value("Settings\Ring")
            End Sub)
    Finally
      P.Dialog = Nothing
      P.Run(Sub() d?.Close())
      ' The source profile is deleted even when the merge fails.
      gSession.dbDelete("USERPROFILE", New dbFilter("Id", sId))
    End Try
    Assert.Equal("chime.wav", sValue)
  End Sub
End Class
