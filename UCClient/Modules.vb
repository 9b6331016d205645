' COMPILE-CHECKED API SKELETON (empty bodies) inferred from all call sites; see ../ucclient.md. Not the real implementation.
Imports System.Windows.Forms
Public Module Common
  Public gAppDisplayName As String = ""
  Public gAppName As String = ""
  Public xCombinedSettings As dbPacket
  Public xMachineSettings As dbPacket
  Public xUserSettings As dbPacket
  Public gMachineFile As String = ""
  Public gUserFile As String = ""
  Public gErrors As Integer = 0
  Public Sub FileUpdate(sPath As String, bytes() As Byte)
  End Sub
  Public Function Occur(s As String, sFind As String) As Integer
    Return 0
  End Function
  Public Function EncodeHash(s As String) As String
    Return s
  End Function
  Public Sub SetComboText(c As ComboBox, sText As String)
  End Sub
  Public Sub DealError(s As String)
  End Sub
  Public Sub DiagnosticsOutput(ParamArray a() As Object)
  End Sub
  Public Function IsTrue(o As Object) As Boolean
    Return False
  End Function
  Public Function IsFalse(o As Object) As Boolean
    Return False
  End Function
  Public Function Proper(s As String, Optional b As Boolean = True) As String
    Return s
  End Function
  Public Function Exist(s As String) As Boolean
    Return False
  End Function
  Public Function ZTrim(s As String) As String
    Return s
  End Function
  Public Function GetGuid(Optional bRaw As Boolean = False) As String
    Return ""
  End Function
  Public Function DigitsOnly(s As String, Optional bAllowSpace As Boolean = False) As String
    Return s
  End Function
  Public Function WordsOnly(s As String, Optional bCommas As Boolean = False) As String
    Return s
  End Function
  Public Function GetHex(s As Object, Optional iOffset As Integer = 0, Optional iLen As Integer = -1) As String
    Return s
  End Function
  Public Function FileEnd(s As String) As String
    Return s
  End Function
  Public Function CreateNetObjectFrom(sFile As String, sClass As String) As Object
    Return Nothing
  End Function
  Public Function NiceDateTime(o As Object, Optional b As Boolean = False) As String
    Return ""
  End Function
  Public Sub SetComboId(c As ComboBox, sId As String)
  End Sub
  Public Function EncodeHashAscii(s As String) As String
    Return s
  End Function
  Public Function EncodeText(s As String) As String
    Return s
  End Function
  Public Function DecodeText(s As String) As String
    Return s
  End Function
  Public Function GetSetting(sPath As String, Optional sDefault As String = "") As String
    Return sDefault
  End Function
  Public Sub SaveSetting(sPath As String, sValue As String)
  End Sub
  Public Function GetSettingPacket(sPath As String, Optional bCreate As Boolean = False) As dbPacket
    Return Nothing
  End Function
  Public Sub LoadSettings(sProduct As String)
  End Sub
End Module
Public Module modLanguage
End Module
Public Module modMain
End Module
Public Class AccountManagement
  Implements IEnumerable
  Public Sub New()
  End Sub
  Public Sub New(sInterface As String)
  End Sub
  Public ReadOnly Property Count As Integer
    Get
      Return 0
    End Get
  End Property
  Default Public ReadOnly Property Item(sId As String) As Interfaces.IDevice
    Get
      Return Nothing
    End Get
  End Property
  Public ReadOnly Property InstalledAccounts As dbPacket
    Get
      Return Nothing
    End Get
  End Property
  Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
    Return Nothing
  End Function
End Class
Public Module AccountManagementGlobal
  Public Function GetDevice(sId As String) As Interfaces.IDevice
    Return Nothing
  End Function
  Public Function CreateDevice(sFile As String, sClass As String) As Interfaces.IDevice
    Return Nothing
  End Function
End Module

Public Class EventQueue
  Public Event NextEvent(pEvent As dbPacket)
  Public Sub New(bOption As Boolean)
  End Sub
  Public Sub EnqueueCommand(sCommand As String, sParam As String)
  End Sub
  Public Sub EnqueuePacket(p As dbPacket)
  End Sub
  Public ReadOnly Property Count As Integer
    Get
      Return 0
    End Get
  End Property
End Class
