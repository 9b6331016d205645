' Declares the designer-maintained half of the user control PresenceView2: its disposal routine,
' the toolstrip and menu items, the list column headers, private state fields and three public
' events. Controls and device/entity references are declared WithEvents, so handler methods can
' bind to them through Handles clauses. The private fields hold two device interfaces, two entity
' collections, a filter, picture settings, four fonts and a capabilities packet.
Imports UCClient.dbPacket

Imports System.windows.forms
Imports UCClient
Imports UCClient.dbPacket.E_ChangeType
Imports UCClient.Page
Imports UCClient.Presence
Imports UCClient.Utility

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class PresenceView2
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' Try/Finally makes the base class release its resources even when disposing the component
        ' container throws.
        Try
            ' When disposing is False the call comes from finalization, so the managed container
            ' is left alone. The container can also be Nothing if no components were added to it.
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer
    ''' <summary>
    ''' These are Friend WithEvents fields, so other code in the assembly can reach them and
    ''' handlers can attach with Handles clauses.
    ''' </summary>
    Friend WithEvents mnuSendEmail As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents tsProfile As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tsForward As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tsForwardDest As System.Windows.Forms.ToolStripTextBox
    Friend WithEvents tsDND As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tsForwardCancel As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator2 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents mnuAddPage As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuRemove As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuNewPage As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuDeflect As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuEdit As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tsEditDetails As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuShowMap As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuCalendar As System.Windows.Forms.ToolStripMenuItem
    ''' <summary>
    ''' The short type names here resolve through the Imports of System.Windows.Forms above.
    ''' </summary>
    Friend WithEvents tsBlank As ToolStripLabel
    Friend WithEvents tsPage As ToolStripMenuItem
    Friend WithEvents tsAdd As ToolStripMenuItem
    Friend WithEvents tsEdit As ToolStripMenuItem
    Friend WithEvents tsRemove As ToolStripMenuItem
    Friend WithEvents SortToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents mnuSortShortName As ToolStripMenuItem
    Friend WithEvents mnuSortName As ToolStripMenuItem
    Friend WithEvents GroupToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents mnuGroupDept As ToolStripMenuItem
    Friend WithEvents mnuGroupNone As ToolStripMenuItem
    Friend WithEvents StyleToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents mnuStyleTiles As ToolStripMenuItem
    Friend WithEvents mnuStyleList As ToolStripMenuItem
    Friend WithEvents mnuStyleLarge As ToolStripMenuItem
    Friend WithEvents mnuStyleSmall As ToolStripMenuItem
    Friend WithEvents tsUsers As ToolStripButton
    Friend WithEvents tsSearch As ToolStripTextBox
    Friend WithEvents mnuGroupLocation As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuGroupEquipment As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents colEquipment As System.Windows.Forms.ColumnHeader
    Friend WithEvents colLocation As System.Windows.Forms.ColumnHeader

#Region "Constants"

    Private Const InitialWidth As Integer = 60
#End Region

#Region "Declarations"

    ''' <summary>
    ''' m_Device is declared WithEvents so handlers can bind to its events, but m_DeviceT is not, so
    ''' no Handles clause can target m_DeviceT.
    ''' </summary>
    Private WithEvents m_Device As UCClient.Interfaces.IDevicePeers
    Private m_DeviceT As UCClient.Interfaces.IDeviceTelephony

    ''' <summary>
    ''' Both fields share the Entities type but are separate WithEvents references, so a handler can
    ''' tell which collection raised an event.
    ''' </summary>
    Private WithEvents m_Devices As UCClient.Entities
    Private WithEvents m_Users As UCClient.Entities

    Private m_EntityType As String

    Private m_PictureSimple As String
    Private m_PictureType As String

    Private m_Filter As dbFilter

    Private m_Font1 As Drawing.Font
    Private m_Font1B As Drawing.Font
    Private m_Font1I As Drawing.Font
    Private m_Font2 As Drawing.Font

    ''' <summary>
    ''' m_Caps is typed as dbPacket, the same class whose members the first Imports line brings into
    ''' scope.
    ''' </summary>
    Private m_Caps As UCClient.dbPacket

#End Region

#Region "Events"

    ''' <summary>
    ''' These events use named delegate types, so handlers must match those signatures.
    ''' </summary>
    Public Event ItemChanged As ItemChangedEventHandler
    Public Event DoAction As DoActionEventHandler
    Public Event ConfigurationChanged As ConfigurationChangedEventHandler

#End Region

    ''' <summary>
    ''' These column headers join colEquipment and colLocation, declared above, as the list's
    ''' columns.
    ''' </summary>
    Friend WithEvents colTel As ColumnHeader
    Friend WithEvents colName As ColumnHeader

    Friend WithEvents colDepartment As ColumnHeader
    Friend WithEvents colState As ColumnHeader
    Friend WithEvents colDirectionState As ColumnHeader
    Friend WithEvents colAvailability As ColumnHeader
    Friend WithEvents colAgentState As ColumnHeader
    Friend WithEvents colDND As ColumnHeader

    Friend WithEvents colForward As ColumnHeader
    Friend WithEvents colMessageState As ColumnHeader
End Class
