' Drives an editor form for an address-book entity. It fills the mode, tenant and
' address-book-type combos from the entity. It scans the application folder for add-in assemblies
' on a thread-pool thread and marshals the resulting list back to the UI thread to fill cmbType.
' Choosing a type loads that add-in's configuration controls into pnlCRMOptions. Edits to the
' name, type and tenant are recorded in m_NewValues, keyed by the control name minus its
' three-letter prefix. On save, GetCrmConfig gathers the values from each configuration panel and
' they are merged into m_NewValues, with the typed name applied last.
Imports System.Data.SqlClient
Imports System.Threading
Imports System.IO
Imports UCClient
Imports System.Reflection
Imports UCClient.Constants
Imports UCClient.Interfaces
Imports UCClientUI

Public Class editAB


    Private Sub editAB_DrawValues() Handles Me.DrawValues
        ' Every handler here uses the same pattern: the jump to L1 skips the handler, and any
        ' runtime error reports its description with a location tag, then Resume Next carries on
        ' at the statement after the one that failed.
        On Error GoTo L0
        GoTo L1
L0:     '// Error
        DealError(Err.Description & "  @  editAB.DrawValues")
        Resume Next
        '// Error catcher
L1:

        '// Container
        Panel1.Parent = TabPage1
        Panel1.Location = New Point(0, 0)
        TabPage1.Text = "Address book"

        '// Load the address book values
        If m_Entity IsNot Nothing Then
            ' The state is shown only when an entity is loaded, passed through QT, with "UNKNOWN"
            ' when the entity has no State value.
            txtState.Text = QT(m_Entity.Value("State", "UNKNOWN"))
        End If

        Dim xDbP As dbPacket

        '// Load the Modes
        cmbMode.Items.Clear()
        ' Only two modes are offered; the Id keeps the raw word for storage, while the Description
        ' goes through QT and is what the combo shows because ToStringName points at it.
        xDbP = New dbPacket("Mode", "Id=Live,Description=" & QT("Live"))
        xDbP.ToStringName = "Description"
        cmbMode.Items.Add(xDbP)
        xDbP = New dbPacket("Mode", "Id=Cached,Description=" & QT("Cached"))
        xDbP.ToStringName = "Description"
        cmbMode.Items.Add(xDbP)
        ' An entity without a Mode value selects Live.
        SetComboId(cmbMode, m_Entity.Value("Mode", "Live"))

        '// Make a thread to stop the GUI locking; I'm sure 3rd parties won't do half
        '// a job getting this common array object. (famous last words)
        cmbType.Items.Clear()
        ' The combo holds a single disabled "Please wait..." entry until LoadAb replaces the list
        ' on the UI thread.
        xDbP = New dbPacket("App", "Description=" & QT("Please wait") & "...")
        xDbP.ToStringName = "Description"
        cmbType.Items.Add(xDbP)
        cmbType.SelectedIndex = 0
        cmbType.Enabled = False
        gxABs = Nothing
        ' Because gxABs was just set to Nothing, LoadAb receives a Nothing state and takes its
        ' scanning branch on the pool thread.
        ThreadPool.QueueUserWorkItem(AddressOf LoadAb, gxABs)


        '// Tenant options
        cmbTenantId.Items.Clear()
        ' The tenant picker is filled and made visible only when tenants are shown and the current
        ' tenant is "*"; otherwise it stays empty and keeps its designer visibility.
        If gShowTenants And gTenantId = "*" Then
            xDbP = New dbPacket("Tenant")
            ' The "(None)" entry carries an empty Id, so choosing it records an empty TenantId.
            xDbP.Value("Id") = ""
            xDbP.Value("Name") = QT("(None)")
            xDbP.ToStringName = "Name"
            cmbTenantId.Items.Add(xDbP)
            For Each xDbP In gTenants
                xDbP.ToStringName = "Name"
                cmbTenantId.Items.Add(xDbP)
            Next
            ' An entity whose TenantId is "*" leaves the selection untouched rather than looking
            ' up a "*" tenant.
            If m_Entity.Value("TenantId") <> "*" Then SetComboId(cmbTenantId, m_Entity.Value("TenantId"))
            lcmbTenant.Visible = True
            cmbTenantId.Visible = True
        End If

        

    End Sub

    Private Sub cmb_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmbTenantId.SelectedIndexChanged
        On Error GoTo L0
        GoTo L1
L0:     '// Error
        DealError(Err.Description & "  @  editDeviceDE.cmb_SelectedIndexChanged")
        Resume Next
        '// Error catcher
L1:

        '// Find the field name for this box
        Dim xCol As String = Mid(sender.name, 4)

        ' Mid from position 4 drops the "cmb" prefix, so cmbTenantId writes the Id of the chosen
        ' tenant packet under "TenantId".
        m_NewValues.Value(xCol, True) = CType(sender, ComboBox).SelectedItem.Id
    End Sub


    Private Sub txt_TextChanged(sender As Object, e As EventArgs) Handles txtName.TextChanged, cmbType.SelectedIndexChanged
        On Error GoTo L0
        GoTo L1
L0:     '// Error
        DealError(Err.Description & "  @  editAB.txt_TextChanged")
        Resume Next
        '// Error catcher
L1:

        '// Find the field name for this box
        Dim xCol As String = Mid(sender.name, 4)
        ' The field is the control name minus its prefix: txtName writes its text to "Name", and
        ' cmbType writes the combo's displayed text to "Type".
        m_NewValues.Value(xCol, True) = sender.text
    End Sub

    ''' <summary>The name of an add-in that is not installed, from its file: "addinFoo.dll" gives "Foo".</summary>
    Private Shared Function AddinName(xFile As String) As String
        ' Taking the file name first keeps folder names out of the result.
        Dim xName As String = Path.GetFileName(xFile)
        If StrComp(Strings.Left(xName, 5), "addin", CompareMethod.Text) = 0 Then xName = Mid$(xName, 6)
        ' Appending "." before searching makes a name with no extension come back whole, for
        ' example "Foo" gives "Foo".
        Return Strings.Left(xName, InStr(xName & ".", ".") - 1)
    End Function

    Public Delegate Sub Delegate_LoadAb(state As Object)
    ''' <summary>
    ''' Runs in two phases keyed by state: Nothing means scan the add-ins and store the sorted list
    ''' in gxABs, and a packet means draw that list into cmbType, re-posting itself through
    ''' BeginInvoke when called off the UI thread.
    ''' </summary>
    Public Sub LoadAb(state As Object)
        On Error GoTo L0
        GoTo L1
L0:     '// Error
        DealError(Err.Description & " @ editAb.LoadAb")
        Resume Next
        '// Error catcher
L1:

        ' Both lists are wrapped in commas so a type matches only as a whole entry; with the
        ' default "*" the include list is ",*," of length 3, which the include test below treats
        ' as no restriction.
        Dim xInc As String = "," & GetBrandingText("AddinInclude", "*") & ","
        Dim xExc As String = "," & GetBrandingText("AddinExclude", "*") & ","
        Dim xFile As String, xName As String
        Dim Ass As System.Reflection.Assembly, t As System.Type
        Dim aT() As Type, con As IDeviceContacts
        Dim xDbP As dbPacket
        If state Is Nothing Then
            Dim xP As New dbPacket
            '// We add all legit address books - the list will get culled below
            For Each xFile In My.Computer.FileSystem.GetFiles(My.Application.Info.DirectoryPath, FileIO.SearchOption.SearchTopLevelOnly, "addin*.dll", "devOutlook.dll")
                Ass = System.Reflection.Assembly.LoadFile(xFile)
                aT = Nothing
                aT = Ass.GetExportedTypes()
                ' An assembly that yields no exported types still gets an entry, named from its
                ' file and described as not installed.
                If aT Is Nothing Then
                    xName = AddinName(xFile)
                    ' Filename is stored relative to the application folder;
                    ' cmbType_SelectedIndexChanged rebuilds the full path from it.
                    Dim xx As New dbPacket("App", "Name=" & xName & ",Filename=" & Replace(xFile, My.Application.Info.DirectoryPath & "\", ""))
                    xx.Value("Description") = xName & " - not installed"
                    xP.Append(xx)
                Else
                    '// Get types
                    For Each t In aT
                        '// Is it an IDeviceContacts object?
                        If t.GetInterface("IDeviceContacts", True) IsNot Nothing Then
                            '// Only ever add ONE contacts object for each ANSP
                            If UCase(t.Name) = "CONTACTSBASE" Then Continue For
                            '// Ignore DEs starting with _
                            If Strings.Left(t.Name, 1) = "_" Then Continue For

                            '// Exclude addins set to exclude
                            If InStr(xExc, "," & t.Name & ",", CompareMethod.Text) > 0 Then Continue For
                            '// Include addins set to include
                            If Len(xInc) > 3 AndAlso InStr(xInc, "," & t.Name & ",", CompareMethod.Text) = 0 Then Continue For

                            ' Each candidate type is instantiated once here to read its display
                            ' name; a type that cannot be created is left out of the list.
                            con = CreateNetObjectFrom(xFile, t.FullName)
                            If con Is Nothing Then Continue For
                            Dim xx As New dbPacket("App", "Name=" & t.FullName & ",Filename=" & Replace(xFile, My.Application.Info.DirectoryPath & "\", ""))
                            '// Name is technically an IComponent function
                            xName = CType(con, IComponent).GetProperty("Name")
                            ' The type's short name stands in when the add-in reports an empty
                            ' Name.
                            If Len(xName) = 0 Then xName = t.Name
                            xx.Value("Description") = xName
                            xP.Append(xx)
                        End If
                    Next

                End If
            Next
            gxABs = xP
            ' Sorting by Description orders the combo entries alphabetically by their shown names.
            gxABs.Sort("Description", True)

            ' The finished list goes back through BeginInvoke, which runs it on the form's thread
            ' as the second phase; if the form is hidden the list stays only in gxABs.
            If Me.Visible Then Me.BeginInvoke(New Delegate_LoadAb(AddressOf LoadAb), New Object() {gxABs})
        Else
            If Me.InvokeRequired Then
                Me.BeginInvoke(New Delegate_LoadAb(AddressOf LoadAb), New Object() {gxABs})
            Else
                Dim xP As dbPacket = CType(state, dbPacket)
                '// Drop into the address books
                cmbType.Items.Clear()
                xDbP = New dbPacket("App")
                xDbP.Value("Description") = "(" & QT("Please select") & ")"
                xDbP.ToStringName = "Description"
                cmbType.Items.Add(xDbP)
                For Each xDbP In xP.SubPackets
                    ' Id is set to the full type name so that combo lookups by id match the stored
                    ' type.
                    xDbP.Value("Id") = xDbP.Value("Name")
                    xDbP.Value("Description") = QT(xDbP.Value("Description"))
                    xDbP.ToStringName = "Description"
                    cmbType.Items.Add(xDbP)
                Next
                cmbType.SelectedIndex = 0
                cmbType.Enabled = True

                ' Clearing the selection first lets the test below detect when SetComboText found
                ' no entry matching the entity's Type.
                cmbType.SelectedIndex = -1
                If m_Entity IsNot Nothing Then SetComboText(cmbType, m_Entity.Value("Type", QT("(None")))
                ' With no match, the "(Please select)" entry is selected.
                If cmbType.SelectedIndex = -1 Then cmbType.SelectedIndex = 0

                ' Selecting entries above fires txt_TextChanged, which writes "Type"; replacing
                ' m_NewValues afterwards discards those writes so loading alone records no change.
                m_NewValues = New dbValues
            End If
        End If

    End Sub

    Public Delegate Sub Delegate_cmbType_SelectedIndexChanged(sender As Object, e As EventArgs)
    ''' <summary>
    ''' Rebuilds the add-in settings area for the chosen type, re-posting itself to the UI thread
    ''' when raised from another thread.
    ''' </summary>
    Private Sub cmbType_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmbType.SelectedIndexChanged
        On Error GoTo L0
        GoTo L1
L0:     '// Error
        DealError(Err.Description & " @ editAb.cmbType_SelectedIndexChanged")
        Resume Next
        '// Error catcher
L1:

        Dim i As Integer
        Dim c As Control, xPanel As ctlConfigPanel
        Dim ds As IDeviceContacts
        If Me.InvokeRequired Then
            Me.BeginInvoke(New Delegate_cmbType_SelectedIndexChanged(AddressOf cmbType_SelectedIndexChanged), New Object() {sender, e})
        Else
            '// We're no longer capable of configuring Modes - discontinuing this option.
            lblOptions.Visible = False
            '// Clear the panel
            pnlCRMOptions.Controls.Clear()

            Dim xDbP As dbPacket = CType(cmbType.SelectedItem, dbPacket)
            If xDbP Is Nothing Then Exit Sub
            ' Placeholder entries such as "(Please select)" and "Please wait..." have no Name, so
            ' they leave the options panel empty.
            If Len(xDbP.Value("Name")) = 0 Then Exit Sub

            '// Paste in the name value if it's empty
            If Len(txtName.Text) = 0 OrElse txtName.Tag = "#" Then
                txtName.Text = xDbP.Value("Description")
                txtName.Tag = "#"
            End If

            '// Bring the appropriate settings panel in
            '// If there's no configuration packet then there's no configuration contribution
            ds = CreateNetObjectFrom(My.Application.Info.DirectoryPath & "\" & xDbP.Value("Filename"), xDbP.Value("Name"))
            ' Each selection creates a fresh add-in instance to supply its controls.
            If ds Is Nothing Then Exit Sub
            ' Each subpacket of ConfigurationControls names, in its Id, a property of the add-in
            ' that returns a Control, and in its Name the caption for its panel.
            Dim cP As dbPacket = CType(CType(ds, IComponent).GetProperty("ConfigurationControls"), dbPacket)
            For Each xDbP In cP.SubPackets
                xPanel = New ctlConfigPanel
                c = Nothing
                c = CType(CType(ds, IComponent).GetProperty(xDbP.Value("Id")), Control)
                If c Is Nothing Then Continue For
                xPanel.Visible = True
                c.Visible = True
                xPanel.Parent = pnlCRMOptions
                ' i accumulates panel heights, so panels stack top to bottom; two panels of
                ' heights 100 and 60 sit at 0 and 100.
                xPanel.Location = New Point(0, i)
                xPanel.Width = pnlCRMOptions.Width - 8
                Application.DoEvents()
                ' The entity's existing Configuration subpacket is handed to each panel along with
                ' its caption and control.
                xPanel.SetConfigControl(QT(xDbP.Value("Name")), c, m_Entity.SubPacket("Configuration", False))
                i += xPanel.Height
            Next
            lblOptions.Visible = True

        End If

    End Sub

    Private Sub editAB_SaveValues() Handles Me.SaveValues
        On Error GoTo L0
        GoTo L1
L0:     '// Error
        DealError(Err.Description & " @ editAb.SaveValues")
        Resume Next
        '// Error catcher
L1:
        '// Take the contents of the insertion panel and make sure any new values are added as required
        m_NewValues.Merge(GetCrmConfig, False)
        m_NewValues.Value("Name", Nothing) = txtName.Text
    End Sub

    ''' <summary>
    ''' Becomes True once RenderSettingsCrm has drawn its list into cmbType.
    ''' </summary>
    Private m_CrmReady As Boolean = False
    Private m_CrmPendingId As String = ""
    Public Delegate Sub Delegate_RenderSettingsCrm(state As Object)
    ''' <summary>
    ''' Uses the same two-phase scheme as LoadAb, but passes the scanned list straight through
    ''' BeginInvoke instead of storing or sorting it.
    ''' </summary>
    Public Sub RenderSettingsCrm(state As Object)
        On Error GoTo L0
        GoTo L1
L0:     '// Error
        DealError(Err.Description & " @ frmConfig.RenderSettingsCrm")
        Resume Next
        '// Error catcher
L1:
        Dim xInc As String = "," & GetBrandingText("AddinInclude", "*") & ","
        Dim xExc As String = "," & GetBrandingText("AddinExclude", "*") & ","
        Dim con As IDeviceContacts
        Dim xFile As String, xName As String
        Dim allTypes As String = ""
        Dim Ass As System.Reflection.Assembly, t As System.Type
        Dim aT() As Type
        Dim xDbP As dbPacket
        If state Is Nothing Then
            ' In beta builds both lists are emptied, so no type is excluded and the include test,
            ' needing a length above 3, passes every type.
            If gBeta Then
                xInc = ""
                xExc = ""
            End If
            Dim xP As New dbPacket
            For Each xFile In My.Computer.FileSystem.GetFiles(My.Application.Info.DirectoryPath, FileIO.SearchOption.SearchTopLevelOnly, "addin*.dll", "devOutlook.dll")
                Ass = System.Reflection.Assembly.LoadFile(xFile)
                aT = Nothing
                aT = Ass.GetExportedTypes()
                If aT Is Nothing Then
                    xName = AddinName(xFile)
                    Dim xx As New dbPacket("App", "Name=" & xName & ",Filename=" & Replace(xFile, My.Application.Info.DirectoryPath & "\", ""))
                    xx.Value("Description") = xName & " - not installed"
                    xP.Append(xx)
                Else
                    '// Get types
                    For Each t In aT
                        '// Is it an IDeviceContacts object?
                        If t.GetInterface("IDeviceContacts", True) IsNot Nothing Then
                            '// Only ever add ONE contacts object for each ANSP
                            If UCase(t.Name) = "CONTACTSBASE" Then Continue For
                            '// Ignore DEs starting with _
                            If Strings.Left(t.Name, 1) = "_" Then Continue For

                            '// Exclude addins set to exclude
                            If InStr(xExc, "," & t.Name & ",", CompareMethod.Text) > 0 Then Continue For

                            '// Mark it as available
                            allTypes &= t.Name & ","

                            '// Include addins set to include
                            If Len(xInc) > 3 AndAlso InStr(xInc, "," & t.Name & ",", CompareMethod.Text) = 0 Then Continue For

                            con = CreateNetObjectFrom(xFile, t.FullName)
                            If con Is Nothing Then Continue For
                            Dim xx As New dbPacket("App", "Name=" & t.FullName & ",Filename=" & Replace(xFile, My.Application.Info.DirectoryPath & "\", ""))
                            '// Name is technically an IComponent function
                            xName = CType(con, IComponent).GetProperty("Name")
                            If Len(xName) = 0 Then xName = t.Name
                            xx.Value("Description") = xName
                            xP.Append(xx)
                        End If
                    Next
                End If
            Next
            ' A hidden form never receives the list, and the method ends without touching the
            ' combo.
            If Me.Visible Then Me.BeginInvoke(New Delegate_RenderSettingsCrm(AddressOf RenderSettingsCrm), New Object() {xP})
            Exit Sub
        End If
        Dim xList As dbPacket = CType(state, dbPacket)
        '// Drop into the address books
        cmbType.Items.Clear()
        xDbP = New dbPacket("App")
        xDbP.Value("Description") = "(" & QT("Please select") & ")"
        xDbP.ToStringName = "Description"
        cmbType.Items.Add(xDbP)
        For Each xDbP In xList.SubPackets
            xDbP.Value("Id") = xDbP.Value("Name")
            xDbP.Value("Description") = QT(xDbP.Value("Description"))
            xDbP.ToStringName = "Description"
            cmbType.Items.Add(xDbP)
        Next
        ' Only the "(Please select)" entry is selected here; no entity value is restored.
        cmbType.SelectedIndex = 0

        m_CrmReady = True

    End Sub

    ''' <summary>
    ''' Builds a "Values" packet holding the chosen add-in's name and file plus a Configuration
    ''' subpacket gathered from every panel in pnlCRMOptions; with no selection it returns Nothing.
    ''' </summary>
    Public Function GetCrmConfig()
        On Error GoTo L0
        GoTo L1
L0:     '// Error
        DealError(Err.Description & " @ frmConfig.GetCrmConfig")
        Resume Next
        '// Error catcher
L1:

        Dim comp As Control
        Dim xP As New dbPacket("Values")
        Dim confP As dbPacket = xP.SubPacket("Configuration", True)

        If cmbType.SelectedItem Is Nothing Then Return Nothing

        For Each c As Control In pnlCRMOptions.Controls
            ' The last child of each panel is taken as its configuration control, and GetValues is
            ' called on it by late binding, so every such control must expose that method.
            comp = c.Controls(c.Controls.Count - 1)
            Dim p As dbPacket = Nothing
            p = CType(CObj(comp).GetValues, dbPacket)
            '// Merge all the values from the contained controls into the db values
            For Each pp As dbPacket In p.SubPackets
                confP.Append(pp)
            Next
        Next

        ' ShortName receives the add-in's full type name, while Name gets the combo's displayed
        ' text, which SaveValues then replaces with the typed name.
        xP.Value("ShortName", Nothing) = cmbType.SelectedItem("Name")
        xP.Value("Filename", Nothing) = cmbType.SelectedItem("Filename")
        xP.Value("Name") = cmbType.Text

        Return xP


    End Function
End Class
