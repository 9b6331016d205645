Imports System.IO
Imports System.Threading

''' <summary>
''' Helpers shared by every part: error and diagnostics log, text helpers, hashes, plug-in loading and the
''' settings tree (Machine\... and User\...) kept in XML files beside the program.
''' </summary>
Public Module Common
  Public gAppDisplayName As String = "Unified Communications"
  Public gAppName As String = ""
  Public xCombinedSettings As New dbPacket("Settings")
  Public xMachineSettings As dbPacket = xCombinedSettings.SubPacket("Machine", True)
  Public xUserSettings As dbPacket = xCombinedSettings.SubPacket("User", True)
  Public gMachineFile As String = ""
  Public gUserFile As String = ""
  Public gErrors As Integer = 0
  Private ReadOnly m_LogLock As New Object

#Region "Log"
  Private Function AppFolder() As String
    Return AppDomain.CurrentDomain.BaseDirectory
  End Function

  Private Sub WriteLog(sLine As String)
    Try
      If Len(gAppName) = 0 Then gAppName = Process.GetCurrentProcess.ProcessName
      SyncLock m_LogLock
        File.AppendAllText(Path.Combine(AppFolder, gAppName & ".log"), Format(Now, "yyyy-MM-dd HH:mm:ss.fff") & " " & sLine & vbCrLf)
      End SyncLock
      Debug.WriteLine(sLine)
    Catch
    End Try
  End Sub

  ''' <summary>Logs an error and counts it.</summary>
  Public Sub DealError(s As String)
    Interlocked.Increment(gErrors)
    WriteLog("ERROR " & s)
  End Sub

  ''' <summary>Logs a diagnostics line made of the parts given.</summary>
  Public Sub DiagnosticsOutput(ParamArray a() As Object)
    Dim s As String = ""
    For Each o In a
      If Len(o) > 0 Then s &= If(Len(s) > 0, " ", "") & CStr(o)
    Next
    WriteLog(s)
  End Sub
#End Region

#Region "Text"
  ''' <summary>"1", "-1", "TRUE", "YES" or "ON", in any case.</summary>
  Public Function IsTrue(o As Object) As Boolean
    If o Is Nothing OrElse IsDBNull(o) Then Return False
    Select Case UCase(CStr(o))
      Case "1", "-1", "TRUE", "YES", "ON" : Return True
    End Select
    Return False
  End Function

  ''' <summary>Empty, "0", "FALSE" or "NO", in any case.</summary>
  Public Function IsFalse(o As Object) As Boolean
    If o Is Nothing OrElse IsDBNull(o) OrElse Len(o) = 0 Then Return True
    Select Case UCase(CStr(o))
      Case "0", "FALSE", "NO" : Return True
    End Select
    Return False
  End Function

  ''' <summary>First letter upper case, the rest lower; with bEachWord every word so.</summary>
  Public Function Proper(s As String, Optional bEachWord As Boolean = True) As String
    If Len(s) = 0 Then Return ""
    If bEachWord Then Return StrConv(s, VbStrConv.ProperCase)
    Return UCase(Left(s, 1)) & LCase(Mid(s, 2))
  End Function

  ''' <summary>The text before the first Chr(0).</summary>
  Public Function ZTrim(s As String) As String
    If s Is Nothing Then Return ""
    Dim i As Integer = s.IndexOf(ChrW(0))
    If i >= 0 Then Return s.Substring(0, i)
    Return s
  End Function

  ''' <summary>The digits, * and # of a number; with bAllowSpace single spaces and ".()+" before a digit too.</summary>
  Public Function DigitsOnly(s As String, Optional bAllowSpace As Boolean = False) As String
    Dim sOut As String = ""
    If s Is Nothing Then Return ""
    For i As Integer = 0 To s.Length - 1
      Dim c As Char = s(i)
      If c = vbCr Then Exit For
      If "0123456789*#".IndexOf(c) >= 0 Then
        sOut &= c
      ElseIf bAllowSpace AndAlso ".()+".IndexOf(c) >= 0 AndAlso "0123456789".IndexOf(Left(Trim(Mid(s, i + 2, 10)) & "x", 1)) >= 0 Then
        sOut &= c
      ElseIf bAllowSpace AndAlso c = " "c AndAlso Not (" " & sOut).EndsWith(" ") Then
        sOut &= c
      End If
    Next
    Return sOut
  End Function

  ''' <summary>The words (runs of letters and digits), joined by spaces, or by commas with bCommas.</summary>
  Public Function WordsOnly(s As String, Optional bCommas As Boolean = False) As String
    If s Is Nothing Then Return ""
    Dim words = Text.RegularExpressions.Regex.Matches(s, "[\p{L}\p{N}]+").Cast(Of Text.RegularExpressions.Match).Select(Function(m) m.Value)
    Return String.Join(If(bCommas, ",", " "), words)
  End Function

  ''' <summary>How many times the pattern sFind (a regular expression: 043 counts "\)") matches in s.</summary>
  Public Function Occur(s As String, sFind As String) As Integer
    If Len(s) = 0 OrElse Len(sFind) = 0 Then Return 0
    Return Text.RegularExpressions.Regex.Matches(s, sFind).Count
  End Function

  ''' <summary>"0A 1B " for each character of a string or each byte of an array (iLen 0 or less: to the end).</summary>
  Public Function GetHex(s As Object, Optional iOffset As Integer = 0, Optional iLen As Integer = -1) As String
    Dim sb As New Text.StringBuilder
    If TypeOf s Is Byte() Then
      Dim b() As Byte = CType(s, Byte())
      Dim iEnd As Integer = If(iLen <= 0, b.Length, Math.Min(b.Length, iOffset + iLen))
      For i As Integer = iOffset To iEnd - 1
        sb.Append(b(i).ToString("X2") & " ")
      Next
    ElseIf s IsNot Nothing Then
      For Each c As Char In CStr(s)
        sb.Append((AscW(c) And &HFF).ToString("X2") & " ")
      Next
    End If
    Return sb.ToString
  End Function

  ''' <summary>The last part of a path.</summary>
  Public Function FileEnd(s As String) As String
    If s Is Nothing Then Return ""
    Return s.Substring(s.LastIndexOfAny(New Char() {"\"c, "/"c}) + 1)
  End Function

  Public Function Exist(s As String) As Boolean
    If Len(s) = 0 Then Return False
    Return File.Exists(s) OrElse Directory.Exists(s)
  End Function

  ''' <summary>Writes the bytes to the file unless it already holds them.</summary>
  Public Sub FileUpdate(sPath As String, bytes() As Byte)
    Try
      If bytes Is Nothing Then Exit Sub
      If File.Exists(sPath) AndAlso File.ReadAllBytes(sPath).SequenceEqual(bytes) Then Exit Sub
      File.WriteAllBytes(sPath, bytes)
    Catch ex As Exception
      DealError(ex.Message & "  @  Common.FileUpdate " & sPath)
    End Try
  End Sub

  ''' <summary>A new GUID, lower case; raw without hyphens.</summary>
  Public Function GetGuid(Optional bRaw As Boolean = False) As String
    If bRaw Then Return Guid.NewGuid.ToString("N")
    Return Guid.NewGuid.ToString.ToLower
  End Function

  ''' <summary>Today's times as the time alone, other days with the date; bDateOnly drops the time.</summary>
  Public Function NiceDateTime(o As Object, Optional bDateOnly As Boolean = False) As String
    If TypeOf o Is TimeSpan Then Return Format(Date.Today.Add(CType(o, TimeSpan)), "HH:mm")
    If Not IsDate(o) Then Return ""
    Dim d As Date = CDate(o)
    If bDateOnly Then Return d.ToShortDateString
    If d.Date = Date.Today Then Return Format(d, "HH:mm")
    Return d.ToShortDateString & " " & Format(d, "HH:mm")
  End Function

  ''' <summary>A time range as NiceDateTime shows each end; an end not set (no date) is left out, and with
  ''' bSameDayTime an end on the start's day shows the time alone.</summary>
  Public Function NiceDateTimeRange(oStart As Object, oUntil As Object, Optional bSameDayTime As Boolean = False) As String
    Dim bStart As Boolean = IsDate(oStart) AndAlso CDate(oStart).Year > 1
    Dim bUntil As Boolean = IsDate(oUntil) AndAlso CDate(oUntil).Year > 1
    Dim sUntil As String = ""
    If bUntil Then
      sUntil = NiceDateTime(oUntil)
      If bSameDayTime AndAlso bStart AndAlso CDate(oStart).Date = CDate(oUntil).Date Then sUntil = Format(CDate(oUntil), "HH:mm")
    End If
    If bStart AndAlso bUntil Then Return NiceDateTime(oStart) & " - " & sUntil
    If bStart Then Return NiceDateTime(oStart) & " -"
    If bUntil Then Return "- " & sUntil
    Return ""
  End Function

  ''' <summary>A duration in seconds in words, largest unit first, with at most iParts units ("2 hours 5
  ''' minutes"); bShort gives "2h 5m".</summary>
  Public Function NiceDuration(lSeconds As Long, Optional iParts As Integer = 2, Optional bShort As Boolean = False) As String
    Dim sNames() As String = {"day", "hour", "minute", "second"}
    Dim lSizes() As Long = {86400, 3600, 60, 1}
    Dim s As String = ""
    For i As Integer = 0 To 3
      Dim n As Long = lSeconds \ lSizes(i)
      If n > 0 AndAlso iParts > 0 Then
        lSeconds -= n * lSizes(i)
        iParts -= 1
        s &= " " & n & If(bShort, Left(sNames(i), 1), " " & sNames(i) & If(n = 1, "", "s"))
      ElseIf Len(s) > 0 Then
        iParts -= 1
      End If
    Next
    Return Trim(s)
  End Function

  ''' <summary>The text of a gzip-compressed file (a software package).</summary>
  Public Function UncompressFile(sFile As String) As String
    Using xStream As New IO.Compression.GZipStream(File.OpenRead(sFile), IO.Compression.CompressionMode.Decompress), xReader As New StreamReader(xStream)
      Return xReader.ReadToEnd
    End Using
  End Function

  ''' <summary>MD5 over the text's UTF-16 bytes, as upper-case hex.</summary>
  Public Function EncodeHash(s As String) As String
    Return Hash(Text.Encoding.Unicode.GetBytes(If(s, "")))
  End Function

  ''' <summary>MD5 over the text's ASCII bytes, as upper-case hex.</summary>
  Public Function EncodeHashAscii(s As String) As String
    Return Hash(Text.Encoding.ASCII.GetBytes(If(s, "")))
  End Function

  Private Function Hash(b() As Byte) As String
    Using md5 = Security.Cryptography.MD5.Create()
      Return BitConverter.ToString(md5.ComputeHash(b)).Replace("-", "")
    End Using
  End Function

  ''' <summary>The form in which the program stores a password in its settings.</summary>
  Public Function EncodeText(s As String) As String
    If Len(s) = 0 Then Return ""
    Return Convert.ToBase64String(Text.Encoding.UTF8.GetBytes(s))
  End Function

  ''' <summary>Reads back what EncodeText stored; other text is returned as it is.</summary>
  Public Function DecodeText(s As String) As String
    If Len(s) = 0 Then Return ""
    Try
      Return Text.Encoding.UTF8.GetString(Convert.FromBase64String(s))
    Catch
      Return s
    End Try
  End Function
#End Region

#Region "Controls"
  ''' <summary>Selects the item of a combo box whose packet Id (or text) is sId.</summary>
  Public Sub SetComboId(c As ComboBox, sId As String)
    For i As Integer = 0 To c.Items.Count - 1
      Dim p As dbPacket = TryCast(c.Items(i), dbPacket)
      If If(p Is Nothing, c.Items(i).ToString, p.Id).Equals(If(sId, ""), StringComparison.OrdinalIgnoreCase) Then
        c.SelectedIndex = i
        Exit Sub
      End If
    Next
  End Sub

  Public Sub SetComboText(c As ComboBox, sText As String)
    Dim i As Integer = c.FindStringExact(sText)
    If i >= 0 Then c.SelectedIndex = i Else c.Text = sText
  End Sub
#End Region

#Region "Plug-ins"
  ''' <summary>Loads an assembly from a path (relative to the program's folder) and creates one of its classes.</summary>
  Public Function CreateNetObjectFrom(sFile As String, sClass As String) As Object
    Try
      ' The callers write Windows paths: with "/" the plug-in's own folder (and its .dll.config) is found under Mono too.
      sFile = sFile.Replace("\"c, Path.DirectorySeparatorChar)
      If Not Path.IsPathRooted(sFile) Then sFile = Path.Combine(AppFolder, sFile)
      If Not File.Exists(sFile) Then Return Nothing
      Return Reflection.Assembly.LoadFrom(sFile).CreateInstance(sClass, True)
    Catch ex As Exception
      DealError(ex.Message & "  @  Common.CreateNetObjectFrom " & sFile)
      Return Nothing
    End Try
  End Function
#End Region

#Region "Settings"
  ''' <summary>
  ''' Reads the settings tree of a product (the program's name when empty): Machine\ from
  ''' &lt;product&gt;.machine.xml, User\ from &lt;product&gt;.user.xml, both beside the program.
  ''' </summary>
  Public Sub LoadSettings(sProduct As String)
    If Len(sProduct) = 0 Then sProduct = Process.GetCurrentProcess.ProcessName
    If Len(gAppName) = 0 Then gAppName = sProduct
    gMachineFile = Path.Combine(AppFolder, sProduct & ".machine.xml")
    gUserFile = Path.Combine(AppFolder, sProduct & ".user.xml")
    xCombinedSettings = New dbPacket("Settings")
    xMachineSettings = LoadSettingsFile(gMachineFile, "Machine")
    xUserSettings = LoadSettingsFile(gUserFile, "User")
  End Sub

  Private Function LoadSettingsFile(sFile As String, sName As String) As dbPacket
    Dim p As dbPacket = Nothing
    If File.Exists(sFile) Then p = UCDatabase.StringToPacket(File.ReadAllText(sFile))
    If p Is Nothing OrElse Not p.Valid Then p = New dbPacket(sName)
    xCombinedSettings.SubPacket(sName, True) = p
    Return xCombinedSettings.SubPacket(sName, True)
  End Function

  Public Function GetSetting(sPath As String) As String
    Return CStr(xCombinedSettings.Value(sPath, ""))
  End Function

  Public Function GetSetting(sPath As String, sDefault As String) As String
    Return CStr(xCombinedSettings.Value(sPath, sDefault))
  End Function

  Public Function GetSetting(sPath As String, oDefault As Object) As Object
    Return xCombinedSettings.Value(sPath, oDefault)
  End Function

  ''' <summary>Sets a value and writes the files; SaveSetting("", "") only writes them.</summary>
  Public Sub SaveSetting(sPath As String, sValue As String)
    If Len(sPath) > 0 Then xCombinedSettings.Value(sPath) = sValue
    Try
      If Len(gMachineFile) > 0 Then File.WriteAllText(gMachineFile, xCombinedSettings.SubPacket("Machine", True).OuterXml)
      If Len(gUserFile) > 0 Then File.WriteAllText(gUserFile, xCombinedSettings.SubPacket("User", True).OuterXml)
    Catch ex As Exception
      DealError(ex.Message & "  @  Common.SaveSetting")
    End Try
  End Sub

  Public Function GetSettingPacket(sPath As String, Optional bCreate As Boolean = False) As dbPacket
    Return xCombinedSettings.SubPacket(sPath, bCreate)
  End Function
#End Region
End Module

Public Module modLanguage
End Module

Public Module modMain
End Module

''' <summary>
''' The installed accounts (device add-ins) that implement an interface: the session's common device and the
''' add-ins created through AccountManagementGlobal.CreateDevice.
''' </summary>
Public Class AccountManagement
  Implements IEnumerable
  Private m_List As New List(Of Interfaces.IDevice)

  Public Sub New()
    Me.New("IDevice")
  End Sub

  Public Sub New(sInterface As String)
    For Each d In AccountManagementGlobal.AllDevices()
      If d.GetType.GetInterface(sInterface, True) IsNot Nothing Then m_List.Add(d)
    Next
  End Sub

  Public ReadOnly Property Count As Integer
    Get
      Return m_List.Count
    End Get
  End Property

  Default Public ReadOnly Property Item(sId As String) As Interfaces.IDevice
    Get
      Return m_List.FirstOrDefault(Function(d) String.Equals(d.Id, sId, StringComparison.OrdinalIgnoreCase))
    End Get
  End Property

  Default Public ReadOnly Property Item(i As Integer) As Interfaces.IDevice
    Get
      Return m_List(i)
    End Get
  End Property

  ''' <summary>One entry per account: Id, Name (its class) and Interfaces.</summary>
  Public ReadOnly Property InstalledAccounts As dbPacket
    Get
      Dim p As New dbPacket("Accounts")
      For Each d In m_List
        Dim a As New dbPacket("Account")
        a.Value("Id") = d.Id
        a.Value("Name") = d.GetType.FullName
        a.Value("Interfaces") = String.Join(",", d.GetType.GetInterfaces.Select(Function(t) t.Name))
        p.Append(a)
      Next
      Return p
    End Get
  End Property

  Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
    Return m_List.GetEnumerator()
  End Function
End Class

Public Module AccountManagementGlobal
  Private ReadOnly m_Created As New List(Of Interfaces.IDevice)

  Friend Function AllDevices() As List(Of Interfaces.IDevice)
    Dim l As New List(Of Interfaces.IDevice) From {Device.GetInstance}
    SyncLock m_Created
      l.AddRange(m_Created)
    End SyncLock
    Return l
  End Function

  Public Function GetDevice(sId As String) As Interfaces.IDevice
    If Len(sId) = 0 Then Return Device.GetInstance
    Return AllDevices.FirstOrDefault(Function(d) String.Equals(d.Id, sId, StringComparison.OrdinalIgnoreCase))
  End Function

  ''' <summary>Loads an add-in device from a DLL beside the program and keeps it among the accounts.</summary>
  Public Function CreateDevice(sFile As String, sClass As String) As Interfaces.IDevice
    Dim d As Interfaces.IDevice = TryCast(CreateNetObjectFrom(sFile, sClass), Interfaces.IDevice)
    If d IsNot Nothing Then
      SyncLock m_Created
        m_Created.Add(d)
      End SyncLock
    End If
    Return d
  End Function
End Module

''' <summary>Packets queued from any thread and handed out one at a time, in order, on a worker thread.</summary>
Public Class EventQueue
  Public Event NextEvent(pEvent As dbPacket)
  Private ReadOnly m_Queue As New Queue(Of dbPacket)
  Private ReadOnly m_Signal As New AutoResetEvent(False)
  Private ReadOnly m_Synchronous As Boolean

  ''' <summary>With bSynchronous each packet is handed out on the caller's thread.</summary>
  Public Sub New(bSynchronous As Boolean)
    m_Synchronous = bSynchronous
    If Not bSynchronous Then
      Dim t As New Thread(AddressOf Run)
      t.IsBackground = True
      t.Name = "EventQueue"
      t.Start()
    End If
  End Sub

  Public Sub EnqueueCommand(sCommand As String, sParam As String)
    Dim p As New dbPacket("Packet")
    p.Value("Command") = sCommand
    p.Value("Param") = sParam
    EnqueuePacket(p)
  End Sub

  Public Sub EnqueuePacket(p As dbPacket)
    If m_Synchronous Then
      RaiseEvent NextEvent(p)
      Exit Sub
    End If
    SyncLock m_Queue
      m_Queue.Enqueue(p)
    End SyncLock
    m_Signal.Set()
  End Sub

  Public ReadOnly Property Count As Integer
    Get
      SyncLock m_Queue
        Return m_Queue.Count
      End SyncLock
    End Get
  End Property

  Private Sub Run()
    Do
      m_Signal.WaitOne()
      Do
        Dim p As dbPacket
        SyncLock m_Queue
          If m_Queue.Count = 0 Then Exit Do
          p = m_Queue.Dequeue()
        End SyncLock
        Try
          RaiseEvent NextEvent(p)
        Catch ex As Exception
          DealError(ex.Message & "  @  EventQueue.NextEvent")
        End Try
      Loop
    Loop
  End Sub
End Class
