''' <summary>
''' Edits a PC software package record in a form built on frmEdit. The text boxes and the checkbox
''' write their values into the inherited m_NewValues store under field names. The upload button
''' reads a compressed .pkg file and fills the fields from its XML. It then sends the file through
''' gSession and, if the upload succeeds, saves the record with OK_Button_Click. When the form
''' draws, a grid shows the computers linked to the package, and selected links can be deleted.
''' Every event handler passes its errors to DealError.
''' </summary>
Public Class editPackagePC
    Inherits frmEdit
    Public Sub New()
        InitializeComponent()
    End Sub
    Private Sub editPackage_DrawValues() Handles Me.DrawValues
        On Error GoTo L_ERR

        Dim oEntities As UCClient.Entities = Nothing

        ' Moves Panel1 onto the first tab at its top-left corner, so the package fields appear
        ' there.
        Panel1.Parent = TabPage1
        Panel1.Location = New Point(0, 0)
        TabPage1.Text = "Package"

        ' A new record has no entity, so oEntities stays Nothing and the grid is initialised with
        ' Nothing.
        If Me.m_Entity IsNot Nothing Then
            ' Loads the computer-package link rows for this package, with each linked computer's
            ' ShortName and Name.
            oEntities = gSession.dbGetEntities("linkComputerPackage", New UCClient.dbFilter("PackageId=" & m_Entity.Id), New UCClient.dbFields("All,Computer\ShortName,Computer\Name"), True)
        End If
        grdComputer.Initialize(oEntities)

L_EXT:
        Exit Sub
L_ERR:
        DealError(Err.Description & "  @  editPackage.DrawValues")
        Resume Next
    End Sub
    Private Sub txt_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtShortName.TextChanged, txtName.TextChanged, txtVersion.TextChanged, txtSize.TextChanged, txtFilename.TextChanged

        On Error GoTo L_ERR
        ' Drops the three-letter control prefix to get the field name, so "txtShortName" gives
        ' "ShortName".
        Dim sField As String = Mid(sender.name, 4)

        m_NewValues(sField, True) = sender.text

L_EXT:
        Exit Sub
L_ERR:
        DealError(Err.Description & "  @  editPackage.txt_TextChanged")
        Resume Next
    End Sub
    Public Sub btnUpload_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnUpload.Click
        On Error GoTo L_ERR
        Dim m_ret As DialogResult
        Dim oResult As UCClient.dbResult
        Dim oXml As New Xml.XmlDocument
        Dim oPacket As UCClient.dbPacket
        dlg.Filter = QT("Package file", False, "", "") & "|*.pkg"
        dlg.Title = QT("Upload file", False, "", "")
        m_ret = dlg.ShowDialog()

        If m_ret = DialogResult.Cancel Then Exit Sub
        If Not Exist(dlg.FileName) Then
            MsgBox(QT("Cannot find file: <1>", False, dlg.FileName, ""), MsgBoxStyle.Exclamation)
            Exit Sub
        End If
        ' The file is uncompressed to XML text, and the document's last child node becomes the
        ' packet root.
        oXml.LoadXml(UncompressFile(dlg.FileName))

        oPacket = New UCClient.dbPacket(oXml.LastChild)

        Me.txtShortName.Text = oPacket("ShortName", Nothing)
        Me.txtName.Text = oPacket("Name", Nothing)
        Me.m_NewValues("ClassType", Nothing) = "PC"
        Me.m_Type = "PACKAGE"

        Me.txtVersion.Text = oPacket("Version", Nothing)
        Me.txtFilename.Text = FileEnd(dlg.FileName)
        ' Shows the size in whole kilobytes, so 5,000,000 bytes gives 5,000,000 / 1024 = 4882.8,
        ' which Int truncates to 4882, followed by the translated "Kb".
        Me.txtSize.Text = Int((FileLen(dlg.FileName) / 1024)) & QT("Kb", False, "", "")

        ' This check runs after the fields have been filled, so a file over 10,000,000 bytes still
        ' fills the form but is neither uploaded nor saved.
        If FileLen(dlg.FileName) > 10000000 Then
            MsgBox(QT("The file is too large to upload", False, gAppDisplayName, ""), MsgBoxStyle.Exclamation)
            Exit Sub
        End If
        oResult = gSession.UploadFile(dlg.FileName)

        If oResult.Success Then
            ' The record is saved only once the file has been accepted and uploaded.
            Call OK_Button_Click(Nothing, Nothing)
            MsgBox(QT("File uploaded successfully", False, "", ""), MsgBoxStyle.Information)
        Else
            MsgBox(QT("Upload unsuccessful", False, "", "") & ": " & oResult.ErrorText, MsgBoxStyle.Exclamation)
            Exit Sub
        End If

L_EXT:
        Exit Sub
L_ERR:
        DealError(Err.Description & "  @  editPackage.btnUpload_Click")
        ' Unlike the other handlers, which carry on at the next line, an upload error leaves the
        ' whole procedure.
        Resume L_EXT
    End Sub


    Private Sub editPackagePC_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        On Error GoTo L_ERR

        Me.Height = 500

L_EXT:
        Exit Sub
L_ERR:
        DealError(Err.Description & "  @  editPackage.editPackagePC_Load")
        Resume Next
    End Sub

    Private Sub grdComputer_SelectionChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles grdComputer.SelectionChanged
        On Error GoTo L_ERR

        Me.btnDelete.Enabled = (grdComputer.SelectedRows.Count > 0)

L_EXT:
        Exit Sub
L_ERR:
        DealError(Err.Description & "  @  editPackage.editPackagePC_Load")
        Resume Next
    End Sub

    Private Sub btnDelete_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnDelete.Click
        On Error GoTo L_ERR
        Dim sId As String
        For Each oRow As DataGridViewRow In grdComputer.SelectedRows
            ' A row's Tag holds the id of its link record, and rows with an empty Tag are skipped.
            sId = oRow.Tag
            If Len(sId) > 0 Then
                gSession.dbDelete("linkComputerPackage", New UCClient.dbFilter("Id=" & sId))
            End If
        Next
        ' Sets the Delete button again from the grid's current selection after the deletes.
        grdComputer_SelectionChanged(Nothing, Nothing)
L_EXT:
        Exit Sub
L_ERR:
        DealError(Err.Description & "  @  editPackage.btnDelete_Click")
        Resume Next
    End Sub

    Private Sub chkSendNew_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkSendNew.CheckedChanged
        On Error GoTo L_ERR

        If Me.chkSendNew.Checked Then
            ' SendNew is stored as "Yes" when checked and as an empty string when not.
            Me.m_NewValues("SendNew", Nothing) = "Yes"
        Else
            Me.m_NewValues("SendNew", Nothing) = ""
        End If

L_EXT:
        Exit Sub
L_ERR:
        DealError(Err.Description & "  @  editPackage.chkSendNew_CheckedChanged")
        Resume Next
    End Sub
End Class
