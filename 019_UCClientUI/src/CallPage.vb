' Declares the designer-side half of a Windows Forms user control for a call page, holding its
' grid columns, labels, picture box and panels as WithEvents fields. It also keeps two private
' dbPacket fields, publicly settable references to an LCD panel and three rollover buttons, and a
' DoAction event. Dispose frees the designer's component container before the base control
' disposes.
Imports UCClient

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class CallPage
    Inherits System.Windows.Forms.UserControl

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents DataGridViewLinkColumn1 As System.Windows.Forms.DataGridViewLinkColumn
    ''' <summary>
    ''' Despite its name, this column is a text box column, not a link column.
    ''' </summary>
    Friend WithEvents DataGridViewLinkColumn2 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents DataGridViewTextBoxColumn1 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents conBtnCancel2 As System.Windows.Forms.Button
    Friend WithEvents calNotes As System.Windows.Forms.Label
    Friend WithEvents calRecordPic As System.Windows.Forms.PictureBox
    Friend WithEvents calWeb As System.Windows.Forms.Label
    Friend WithEvents calWebLabel As System.Windows.Forms.Label
    Friend WithEvents calType As System.Windows.Forms.Label
    Friend WithEvents calTypeLabel As System.Windows.Forms.Label
    Friend WithEvents pnlMain As System.Windows.Forms.Panel
    Friend WithEvents pnlInfo2 As System.Windows.Forms.TableLayoutPanel

#Region "Events"

    ''' <summary>
    ''' The DoActionEventHandler delegate fixes the signature of this event's handlers.
    ''' </summary>
    Public Event DoAction As DoActionEventHandler

#End Region

    Private m_CurrConn As dbPacket
    Private m_CurrContact As dbPacket
    Public LCDPanel As ctlLCDPanel
    Public AnswerButton As ctlRollover
    Public HangupButton As ctlRollover
    Public HoldButton As ctlRollover

    'CallPage overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            ' When disposing is False, as on a finalizer call, the managed components are left
            ' alone.
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            ' The Finally block ensures the base control still disposes even if components.Dispose
            ' throws.
            MyBase.Dispose(disposing)
        End Try
    End Sub

End Class
