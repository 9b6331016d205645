' Declares, inside the partial frmConfig form class, the fields for the form's designer-managed
' controls and a few private runtime fields. Every control field is Friend WithEvents. Event
' handlers declared with a Handles clause therefore attach to whatever instance is assigned to the
' field, and they move to the new instance whenever the field is reassigned. The private fields
' hold a device, three sections, a help form, a UDP client and test values. None of them is
' assigned here, so each starts as Nothing, and code that reads one must assign it first or test
' it for Nothing.
Imports UCClient
Imports UCClient.Interfaces
Imports System.Net.Sockets

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class frmConfig
    Inherits System.Windows.Forms.Form

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' Friend access lets any code in the same assembly reach these controls directly. Renaming a
    ''' field breaks every Handles clause and outside reference that still uses the old name.
    ''' </summary>
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents Label13 As System.Windows.Forms.Label
    Friend WithEvents Label18 As System.Windows.Forms.Label
    Friend WithEvents Label19 As System.Windows.Forms.Label
    Friend WithEvents Label22 As System.Windows.Forms.Label
    Friend WithEvents Label23 As System.Windows.Forms.Label
    Friend WithEvents Label21 As System.Windows.Forms.Label
    ''' <summary>
    ''' A CheckBox exposes its state through Checked, and changes raise CheckedChanged, which
    ''' WithEvents lets a handler catch with a Handles clause.
    ''' </summary>
    Friend WithEvents setDialTapi As System.Windows.Forms.CheckBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    ''' <summary>
    ''' These TextBox fields expose only string Text. Any code that treats their contents as numbers
    ''' has to parse that text itself and deal with empty or non-numeric input.
    ''' </summary>
    Friend WithEvents setDialValidStart As System.Windows.Forms.TextBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents setDialValidMax As System.Windows.Forms.TextBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents setDialValidMin As System.Windows.Forms.TextBox
    ''' <summary>
    ''' Both buttons raise Click. WithEvents is what lets a Handles btnSave.Click or Handles
    ''' btnCancel.Click method bind to them.
    ''' </summary>
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents btnSave As System.Windows.Forms.Button
    Friend WithEvents Label25 As System.Windows.Forms.Label
    Friend WithEvents Label26 As System.Windows.Forms.Label
    Friend WithEvents Label27 As System.Windows.Forms.Label
    Friend WithEvents pnlCRMTest As System.Windows.Forms.Panel
    Friend WithEvents pnlCRMOptions As System.Windows.Forms.Panel
    Friend WithEvents setAppName As System.Windows.Forms.TextBox
    Friend WithEvents Label28 As System.Windows.Forms.Label
    Friend WithEvents Label29 As System.Windows.Forms.Label
    ''' <summary>
    ''' The column fields declared after this grid are typed as image or text-box columns. Cells in
    ''' a DataGridViewImageColumn must receive image-compatible values, or the grid raises a
    ''' DataError when it formats them.
    ''' </summary>
    Friend WithEvents logDevices As System.Windows.Forms.DataGridView
    Friend WithEvents DataGridViewImageColumn5 As System.Windows.Forms.DataGridViewImageColumn
    Friend WithEvents DataGridViewTextBoxColumn12 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents DataGridViewTextBoxColumn11 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Column11 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents DataGridViewImageColumn3 As System.Windows.Forms.DataGridViewImageColumn
    Friend WithEvents DataGridViewTextBoxColumn7 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents DataGridViewTextBoxColumn8 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents DataGridViewTextBoxColumn9 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Label31 As System.Windows.Forms.Label
    Friend WithEvents btnDelete As System.Windows.Forms.Button
    Friend WithEvents setDialAppExport As System.Windows.Forms.Button
    ''' <summary>
    ''' After ShowDialog, FileName on either dialog is meaningful only when the result is
    ''' DialogResult.OK. A cancelled dialog leaves whatever FileName held before.
    ''' </summary>
    Friend WithEvents dlgExport As System.Windows.Forms.SaveFileDialog
    Friend WithEvents dlgImport As System.Windows.Forms.OpenFileDialog
    Friend WithEvents setPreviewCall As System.Windows.Forms.CheckBox
    Friend WithEvents Label34 As System.Windows.Forms.Label
    Friend WithEvents Label35 As System.Windows.Forms.Label
    Friend WithEvents btnClearHistory As System.Windows.Forms.Button
    Friend WithEvents btnClearHints As System.Windows.Forms.Button
    Friend WithEvents btnClearRecent As System.Windows.Forms.Button
    Friend WithEvents Label37 As System.Windows.Forms.Label
    Friend WithEvents cmbLanguage As System.Windows.Forms.ComboBox
    Friend WithEvents lcmbLanguage As System.Windows.Forms.Label
    Friend WithEvents cmbBranding As System.Windows.Forms.ComboBox
    Friend WithEvents lcmbBranding As System.Windows.Forms.Label
    Friend WithEvents DataGridViewImageColumn4 As System.Windows.Forms.DataGridViewImageColumn
    Friend WithEvents DataGridViewTextBoxColumn4 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Column12 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents DataGridViewTextBoxColumn10 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Panel5 As System.Windows.Forms.Panel
    Friend WithEvents lVersion As System.Windows.Forms.Label
    Friend WithEvents Label42 As System.Windows.Forms.Label
    Friend WithEvents lProduct As System.Windows.Forms.Label
    ''' <summary>
    ''' A LinkLabel does not open its link itself. Navigation happens only in code that handles its
    ''' LinkClicked event, and the same holds for PrivacyUrl below.
    ''' </summary>
    Friend WithEvents verUrl As System.Windows.Forms.LinkLabel
    Friend WithEvents AboutLogo_NORTL As System.Windows.Forms.PictureBox
    Friend WithEvents lCopyright As System.Windows.Forms.Label
    Friend WithEvents pnlDevUC As System.Windows.Forms.Panel
    Friend WithEvents pnldevOther As System.Windows.Forms.Panel
    Friend WithEvents Panel6 As System.Windows.Forms.Panel
    Friend WithEvents Label43 As System.Windows.Forms.Label
    Friend WithEvents TextBox1 As System.Windows.Forms.TextBox
    Friend WithEvents Label44 As System.Windows.Forms.Label
    Friend WithEvents Label45 As System.Windows.Forms.Label
    Friend WithEvents Panel7 As System.Windows.Forms.Panel
    Friend WithEvents RadioButton1 As System.Windows.Forms.RadioButton
    Friend WithEvents RadioButton2 As System.Windows.Forms.RadioButton
    Friend WithEvents TableLayoutPanel2 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents Label46 As System.Windows.Forms.Label
    Friend WithEvents TextBox2 As System.Windows.Forms.TextBox
    Friend WithEvents Button2 As System.Windows.Forms.Button
    Friend WithEvents TextBox7 As System.Windows.Forms.TextBox
    Friend WithEvents Label55 As System.Windows.Forms.Label
    Friend WithEvents Label54 As System.Windows.Forms.Label
    Friend WithEvents TableLayoutPanel4 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents Label56 As System.Windows.Forms.Label
    Friend WithEvents TextBox8 As System.Windows.Forms.TextBox
    Friend WithEvents RadioButton7 As System.Windows.Forms.RadioButton
    Friend WithEvents RadioButton6 As System.Windows.Forms.RadioButton
    Friend WithEvents Panel10 As System.Windows.Forms.Panel
    Friend WithEvents pnlUserMode As System.Windows.Forms.Panel
    Friend WithEvents lMode As System.Windows.Forms.Label
    Friend WithEvents Column10 As System.Windows.Forms.DataGridViewImageColumn
    Friend WithEvents Column2 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Column1 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Column8 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Column9 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents pnlRecording As System.Windows.Forms.Panel
    Friend WithEvents setRecExport As System.Windows.Forms.Button
    Friend WithEvents Label47 As System.Windows.Forms.Label
    Friend WithEvents Label49 As System.Windows.Forms.Label
    Friend WithEvents Label50 As System.Windows.Forms.Label
    Friend WithEvents setRecResumeDelay As System.Windows.Forms.TextBox
    Friend WithEvents Label51 As System.Windows.Forms.Label
    Friend WithEvents Label52 As System.Windows.Forms.Label
    Friend WithEvents setPbxAvailability As System.Windows.Forms.CheckBox
    Friend WithEvents Label120 As System.Windows.Forms.Label
    Friend WithEvents Label121 As System.Windows.Forms.Label
    Friend WithEvents pnlOfficePresence As System.Windows.Forms.Panel
    Friend WithEvents Label122 As System.Windows.Forms.Label
    Friend WithEvents setOfficePresence As System.Windows.Forms.CheckBox
    Friend WithEvents Label123 As System.Windows.Forms.Label
    Friend WithEvents Label124 As System.Windows.Forms.Label
    Friend WithEvents lBusyLight As System.Windows.Forms.Label
    Friend WithEvents pnlEventsMessage As System.Windows.Forms.Panel
    ''' <summary>
    ''' The Global prefix resolves ctlSection from the root namespace, so a nested type of the same
    ''' name cannot shadow it.
    ''' </summary>
    Friend WithEvents HeaderSection As Global.UCClientUI.ctlSection
    Friend WithEvents pnlInterface1 As System.Windows.Forms.Panel
    Friend WithEvents setHomePageTasks As System.Windows.Forms.CheckBox
    Friend WithEvents setHomePageAppointments As System.Windows.Forms.CheckBox
    Friend WithEvents Label103 As System.Windows.Forms.Label
    Friend WithEvents btnHomePagePhotos As System.Windows.Forms.Button
    Friend WithEvents setHomePagePhotos As System.Windows.Forms.TextBox
    Friend WithEvents Label110 As System.Windows.Forms.Label
    Friend WithEvents Label17 As System.Windows.Forms.Label
    Friend WithEvents btnDialHelper As System.Windows.Forms.Button
    ''' <summary>
    ''' While no item is chosen, SelectedIndex is -1 and SelectedItem is Nothing. Code that reads
    ''' this combo box has to allow for that case.
    ''' </summary>
    Friend WithEvents setNetwork As System.Windows.Forms.ComboBox
    Friend WithEvents Label114 As System.Windows.Forms.Label
    Friend WithEvents logSIP As System.Windows.Forms.Button
    Friend WithEvents TableLayoutPanel3 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents pnlCommPilot As System.Windows.Forms.Panel
    Friend WithEvents Panel9 As System.Windows.Forms.Panel
    Friend WithEvents Label97 As System.Windows.Forms.Label
    Friend WithEvents setForenameWarn As System.Windows.Forms.Label
    Friend WithEvents Label115 As System.Windows.Forms.Label
    Friend WithEvents setForename As System.Windows.Forms.TextBox
    Friend WithEvents setSurnameWarn As System.Windows.Forms.Label
    Friend WithEvents Label125 As System.Windows.Forms.Label
    Friend WithEvents setSurname As System.Windows.Forms.TextBox
    Friend WithEvents PrivacyUrl As System.Windows.Forms.LinkLabel
    Friend WithEvents setMeetingState As System.Windows.Forms.ComboBox
    Friend WithEvents lsetMeetingState As System.Windows.Forms.Label
    Friend WithEvents btnSupport As System.Windows.Forms.Button
    Friend WithEvents btnNotice As System.Windows.Forms.Button
    Friend WithEvents Label111 As System.Windows.Forms.Label
    Friend WithEvents pnlLicense As System.Windows.Forms.Panel
    Friend WithEvents setDeviceUser As System.Windows.Forms.TextBox
    Friend WithEvents Label126 As System.Windows.Forms.Label
    Friend WithEvents mobUser As System.Windows.Forms.TextBox
    Friend WithEvents Label127 As System.Windows.Forms.Label
    Friend WithEvents DataGridViewImageColumn7 As System.Windows.Forms.DataGridViewImageColumn
    Friend WithEvents DataGridViewTextBoxColumn16 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents DataGridViewTextBoxColumn18 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents DataGridViewTextBoxColumn17 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Column13 As System.Windows.Forms.DataGridViewTextBoxColumn

#Region "Private Declarations"
    '*********************************************

    Private m_DevControl As Object
    ''' <summary>
    ''' This field is typed to the IDevice interface, so only that interface's members can be
    ''' reached through it without a cast. It stays Nothing until some code assigns a device.
    ''' </summary>
    Private m_Device As IDevice
    ''' <summary>
    ''' These section fields share HeaderSection's type but are not declared WithEvents. Events
    ''' raised by the instances they hold can only be handled through AddHandler, not through a
    ''' Handles clause.
    ''' </summary>
    Private m_secCrm As ctlSection
    Private m_secNet As ctlSection
    ''' <summary>
    ''' A form opened with Show is disposed when it closes. Before showing it again, code must test
    ''' this reference for Nothing or IsDisposed and create a new frmHelp when needed.
    ''' </summary>
    Private m_HelpForm As frmHelp
    Private m_GeneralSection As ctlSection

    ''' <summary>
    ''' A UdpClient owns a socket that stays open until Close or Dispose is called. Constructing one
    ''' bound to a port that is already in use throws a SocketException.
    ''' </summary>
    Private udp As UdpClient
    ''' <summary>
    ''' Starts as Nothing rather than an empty string. String.IsNullOrEmpty treats both the same.
    ''' </summary>
    Private sTest As String
    ''' <summary>
    ''' Typed separately from m_Device as IDeviceContacts, so the two fields may hold different
    ''' objects, and each needs its own Nothing check before use.
    ''' </summary>
    Private devTest As IDeviceContacts

#End Region

End Class
