' Declares the fields of a Windows Forms user control built around a grid of people and their
' contact and presence details, with one text or image column for each attribute shown, plus the
' device, entity, peer, filter and style objects it works from.
Imports UCClient

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class PresenceList
    Inherits System.Windows.Forms.UserControl

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' Friend, so other code in this assembly can reach the sort menu item, unlike the private
    ''' columns.
    ''' </summary>
    Friend WithEvents mnuSortEquipment As ToolStripMenuItem
    Private WithEvents colGroup As DataGridViewTextBoxColumn
    Private WithEvents colPhoto As DataGridViewImageColumn
    Private WithEvents colPicture As DataGridViewImageColumn
    Private WithEvents colCurrentTel As DataGridViewTextBoxColumn
    Private WithEvents colName As DataGridViewTextBoxColumn
    Private WithEvents colDepartment As DataGridViewTextBoxColumn
    Private WithEvents colState As DataGridViewTextBoxColumn
    Private WithEvents colDirection As DataGridViewTextBoxColumn
    Private WithEvents colAvailability As DataGridViewTextBoxColumn
    Private WithEvents colDDI As DataGridViewTextBoxColumn
    Private WithEvents colMobile As DataGridViewTextBoxColumn
    Private WithEvents colEmail As DataGridViewTextBoxColumn
    Private WithEvents colUserState As DataGridViewTextBoxColumn
    Private WithEvents colAgentState As DataGridViewTextBoxColumn
    Private WithEvents colMessageState As DataGridViewTextBoxColumn
    Private WithEvents colDndState As DataGridViewTextBoxColumn
    Private WithEvents colForwardState As DataGridViewTextBoxColumn
    Private WithEvents colContactState As DataGridViewTextBoxColumn
    Private WithEvents colLocation As DataGridViewTextBoxColumn
    Private WithEvents colEquipment As System.Windows.Forms.DataGridViewTextBoxColumn
    Private WithEvents colMessage As DataGridViewTextBoxColumn

#Region "Constants/Variables"
    ''' <summary>
    ''' WithEvents lets Handles clauses bind to this device's events, while m_DeviceT below can only
    ''' be listened to through AddHandler.
    ''' </summary>
    Private WithEvents m_Device As Interfaces.IDevicePeers
    Private m_DeviceT As Interfaces.IDeviceTelephony
    ''' <summary>
    ''' With WithEvents, assigning a new collection here moves any Handles bindings to the new
    ''' object automatically.
    ''' </summary>
    Private WithEvents m_Devices As Entities
    Private WithEvents m_Devices2 As Entities
    Private WithEvents m_Peers As Peers
    Private m_EntityType As String
    Private m_Filter As dbFilter
    Private StyleGroup As DataGridViewCellStyle

    Private m_Caps As dbPacket

    ''' <summary>
    ''' Listeners attach through AddHandler or Handles, and it fires only through RaiseEvent inside
    ''' this class.
    ''' </summary>
    Public Event DoAction As DoActionEventHandler
#End Region

End Class
