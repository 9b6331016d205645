' Holds the fields of an edit form: buttons named for Lync, callto, TAPI request, TAPI driver and
' four browsers, many labels, a configuration packet, a help page id and a quit flag. Dispose
' releases the component container before the base form. The class also declares tapi32.dll entry
' points: lineInitialize returns the line-app handle that lineRegisterRequestRecipient and
' lineShutdown take, so initialization has to come first and shutdown last.
Imports UCClient

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class frmEdit
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' Finally makes sure the base form is still disposed even if disposing the component
        ' container throws.
        Try
            ' The container is released only on an explicit Dispose call, where disposing is True;
            ' it stays Nothing when no components were ever added.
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
    ''' WithEvents lets methods bind to these controls' events through Handles clauses.
    ''' </summary>
    Friend WithEvents btnLync As System.Windows.Forms.Button
    Friend WithEvents btnCallTo As System.Windows.Forms.Button
    Friend WithEvents btnTapiRequest As System.Windows.Forms.Button
    Friend WithEvents btnTapiDriver As System.Windows.Forms.Button
    Friend WithEvents btnOpera As System.Windows.Forms.Button
    Friend WithEvents btnFirefox As System.Windows.Forms.Button
    Friend WithEvents btnChrome As System.Windows.Forms.Button
    Friend WithEvents btnIE As System.Windows.Forms.Button
    Friend WithEvents lLync As System.Windows.Forms.Label
    Friend WithEvents Label47 As System.Windows.Forms.Label
    Friend WithEvents Label45 As System.Windows.Forms.Label
    Friend WithEvents Label43 As System.Windows.Forms.Label
    Friend WithEvents Label39 As System.Windows.Forms.Label
    Friend WithEvents Label37 As System.Windows.Forms.Label
    Friend WithEvents Label35 As System.Windows.Forms.Label
    Friend WithEvents Label32 As System.Windows.Forms.Label
    Friend WithEvents Pic1 As System.Windows.Forms.Label
    Friend WithEvents Label38 As System.Windows.Forms.Label
    Friend WithEvents Label36 As System.Windows.Forms.Label
    Friend WithEvents Label33 As System.Windows.Forms.Label
    Friend WithEvents Label44 As System.Windows.Forms.Label
    Friend WithEvents Label40 As System.Windows.Forms.Label
    Friend WithEvents Label50 As System.Windows.Forms.Label
    Friend WithEvents Label48 As System.Windows.Forms.Label
    Friend WithEvents lPicLync As System.Windows.Forms.Label

    Dim m_Config As UCClient.dbPacket
    ''' <summary>
    ''' The literal 0 converts to the frmHelp.HelpPage member whose value is zero; Friend lets other
    ''' code in the assembly choose the page.
    ''' </summary>
    Friend HelpId As frmHelp.HelpPage = 0
    Dim m_Quit As Boolean = False

    ''' <summary>
    ''' InitializeComponent creates the controls, so every control field is Nothing until it has
    ''' run.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
    End Sub

#Region "Tapi Support Code - Commence the Tapi Nightmare."
#Region "Setting Up Our Line."

#Region "Tapi Functions"

    'Initialize our Tapi Line.
    Public Declare Function lineInitialize Lib "tapi32.dll" _
               (ByRef lphLineApp As Int32, _
                ByVal hInstance As Int32, _
                ByVal lpfnCallback As UCClient.Interfaces.LineEvent_Delegate, _
                <Runtime.InteropServices.MarshalAs _
                (Runtime.InteropServices.UnmanagedType.VBByRefStr)> ByRef _
                lpszAppName As String, _
                ByRef lpdwNumDevs As Int32) As Int32
    ''' <summary>
    ''' hLineApp must be the handle from lineInitialize; a nonzero bEnable registers the app for the
    ''' given request mode and zero removes that registration.
    ''' </summary>
    Public Declare Function lineRegisterRequestRecipient Lib "tapi32.dll" _
               (ByVal hLineApp As Int32, _
                ByVal dwRegistrationInstance As Int32, _
                ByVal dwRequestMode As Int32, _
                ByVal bEnable As Int32) As Int32
    'close everything down
    Public Declare Function lineShutdown Lib "tapi32.dll" (ByVal hLineApp As Int32) As Int32
#End Region
#End Region

    ''' <summary>
    ''' Passed as dwRequestMode to register for make-call requests; it has no As clause, so it takes
    ''' Integer from its literal.
    ''' </summary>
    Public Const LINEREQUESTMODE_MakeCall = &H1
#End Region
End Class
