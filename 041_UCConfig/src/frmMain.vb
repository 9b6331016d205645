' Holds the form's state fields and its cleanup, which releases the component container before the
' base form disposes itself.
Imports UCClient
Imports System.ServiceProcess


Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

    Private components As System.ComponentModel.IContainer
    Private bDirty As Boolean = False
    Private m_Registered As Boolean = False
    Private bWizard As Boolean = False
    Public gEquipPanel As ctlSection = Nothing
    Private gNewSite As ctlSection = Nothing
    Private gWizardEquipId As String = ""
    Private pnlLast As System.Windows.Forms.Panel = Nothing
    Private sLastPage As String = ""

    Public Sub New()
        InitializeComponent()
    End Sub

    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            ' The container is released only on an explicit dispose, not from a finalizer, and
            ' only when one was created.
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            ' This sits in Finally so the base form is disposed even if releasing the container
            ' throws.
            MyBase.Dispose(disposing)
        End Try
    End Sub
End Class
