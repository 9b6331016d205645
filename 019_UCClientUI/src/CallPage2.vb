' Declares the designer-managed half of a user control: grid columns, three ctlTable grids, an
' outgoing DoAction event, a favorites limit, the current connection and contact records, and
' public slots for an LCD panel and three ctlRollover buttons. Dispose releases the designer's
' component container before the base control tears down.
Imports System.ComponentModel
Imports System.Threading
Imports UCClient


<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class CallPage2
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' The Finally makes sure the base control is disposed even if releasing the components
        ' throws.
        Try
            ' When disposing is False the call comes from finalization, so the managed container
            ' is left alone; it is also Nothing if the designer never created it.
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
    ''' Declaring these WithEvents lets handlers in this class bind to them with Handles clauses.
    ''' </summary>
    Friend WithEvents DataGridViewTextBoxColumn4 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents DataGridViewImageColumn3 As System.Windows.Forms.DataGridViewImageColumn
    Friend WithEvents DataGridViewLinkColumn5 As System.Windows.Forms.DataGridViewLinkColumn
    Friend WithEvents DataGridViewTextBoxColumn5 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents DataGridViewLinkColumn6 As System.Windows.Forms.DataGridViewLinkColumn
    Friend WithEvents makSearchResults As Global.UCClientUI.ctlTable
    Friend WithEvents DataGridViewLinkColumn7 As System.Windows.Forms.DataGridViewLinkColumn
    Friend WithEvents DataGridViewTextBoxColumn6 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents makRecent As Global.UCClientUI.ctlTable
    Friend WithEvents makFavorite As Global.UCClientUI.ctlTable
    Friend WithEvents DataGridViewImageColumn5 As System.Windows.Forms.DataGridViewImageColumn
    Friend WithEvents DataGridViewLinkColumn9 As System.Windows.Forms.DataGridViewLinkColumn
    Friend WithEvents DataGridViewTextBoxColumn9 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents DataGridViewLinkColumn10 As System.Windows.Forms.DataGridViewLinkColumn
    Friend WithEvents DataGridViewImageColumn4 As System.Windows.Forms.DataGridViewImageColumn
    Friend WithEvents DataGridViewLinkColumn8 As System.Windows.Forms.DataGridViewLinkColumn
    Friend WithEvents DataGridViewTextBoxColumn7 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents DataGridViewTextBoxColumn8 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents pnlInfo2 As System.Windows.Forms.TableLayoutPanel

    Public Event DoAction As DoActionEventHandler

    ''' <summary>
    ''' Fixed at 10 when compiled; being Private, it is visible only inside this class.
    ''' </summary>
    Private Const MaxFavorites As Integer = 10

    ''' <summary>
    ''' Both records start as Nothing until assigned.
    ''' </summary>
    Private m_CurrConn As dbPacket
    Private m_CurrContact As dbPacket

    ''' <summary>
    ''' These are plain fields, not WithEvents, so Handles clauses cannot bind to their events, and
    ''' they stay Nothing until a caller assigns them.
    ''' </summary>
    Public LCDPanel As ctlLCDPanel
    Public AnswerButton As ctlRollover
    Public HangupButton As ctlRollover
    Public HoldButton As ctlRollover

End Class
