Imports System.Runtime.InteropServices
Imports Xunit

''' <summary>
''' 029 as a TAPI application calls it: buffers in native memory, sizes in their first DWORD.
''' The server named in the Telephony registry key is one that does not answer (port 21559).
''' </summary>
Public Class Tapi32Tests
    ''' <summary>
    ''' Each byte is zeroed and the size is then written into the first DWORD, the dwTotalSize that
    ''' a TAPI variable-size structure starts with, so the callee knows how much room it has.
    ''' </summary>
    Private Shared Function Buffer(iSize As Integer) As IntPtr
        Dim p As IntPtr = Marshal.AllocHGlobal(iSize)
        For i As Integer = 0 To iSize - 1 : Marshal.WriteByte(p, i, 0) : Next
        Marshal.WriteInt32(p, iSize)
        Return p
    End Function

    <Fact> Public Sub ProviderListIsWrittenAtTheOffsetsTheCallerReads()
        Dim p As IntPtr = Buffer(200)
        Assert.Equal(0, New Tapi32Lib.Tapi32().lineGetProviderList(True, &H20000, p.ToInt64))
        Assert.Equal(1, Marshal.ReadInt32(p, 12))                   ' dwNumProviders
        Assert.Equal(24, Marshal.ReadInt32(p, 20))                  ' dwProviderListOffset
        Assert.Equal(24 + 50, Marshal.ReadInt32(p, 8))              ' dwUsedSize
        ' The single provider entry starts at the list offset 24; its filename-offset field sits 8
        ' bytes into it, at 32, and is counted from the start of the buffer, where the name is a
        ' UTF-16 string.
        Assert.Equal("UCFull.tsp", Marshal.PtrToStringUni(p + Marshal.ReadInt32(p, 32)))
    End Sub

    <Fact> Public Sub WithoutTheServerTheOneLineNamesTheFailure()
        ' The Server value points at a port on which nothing answers, so the calls below run
        ' without a live server.
        My.Computer.Registry.SetValue("HKEY_LOCAL_MACHINE\SOFTWARE\Microsoft\Windows\CurrentVersion\Telephony", "Server", "127.0.0.1:21559")
        Dim Tapi As New Tapi32Lib.Tapi32
        Dim hApp As IntPtr = Buffer(4), iDevs As IntPtr = Buffer(4), iVersion As IntPtr = Buffer(4), Params As IntPtr = Buffer(24)
        Marshal.WriteInt32(iVersion, &H20000)
        Marshal.WriteInt32(Params, 12, 2)                           ' LINEINITIALIZEEXOPTION_USEEVENT
        ' Initialization still returns 0 and reports one line device even though the server never
        ' answers.
        Assert.Equal(0, Tapi.lineInitializeEx(False, hApp.ToInt64, 0, 0, "Example", iDevs.ToInt64, iVersion.ToInt64, Params.ToInt64))
        Assert.Equal(1, Marshal.ReadInt32(iDevs))
        Dim Caps As IntPtr = Buffer(600)
        Assert.Equal(0, Tapi.lineGetDevCaps(False, Marshal.ReadInt32(hApp), 0, &H20000, 0, Caps.ToInt64))
        Dim iOffset As Integer = Marshal.ReadInt32(Caps, 36), iSize As Integer = Marshal.ReadInt32(Caps, 32)
        Assert.Equal(252, iOffset)                                  ' the name follows the 252-byte fixed part
        Assert.Equal(252 + iSize, Marshal.ReadInt32(Caps, 16))      ' the provider name follows it
        ' The used size adds up the 252-byte fixed part, the line name, the provider info and the
        ' switch info, in that order.
        Assert.Equal(252 + iSize + Marshal.ReadInt32(Caps, 12) + Marshal.ReadInt32(Caps, 20), Marshal.ReadInt32(Caps, 8))
        Assert.NotEqual("", Marshal.PtrToStringAnsi(Caps + iOffset))
        Dim hLine As IntPtr = Buffer(4)                             ' the TAPI resource is refused: LINEERR_RESOURCEUNAVAIL
        ' The hLine buffer is passed in, but the asserted result is the refusal code.
        Assert.Equal(&H8000004B, Tapi.lineOpen(False, Marshal.ReadInt32(hApp), 0, hLine.ToInt64, &H20000, 0, 0, 2, 4, 0, 0))
        Tapi.lineShutdown(Marshal.ReadInt32(hApp))
    End Sub

    <Fact> Public Sub PhoneInitializeExWritesNoPhonesAtTheCallersCount()
        Dim Tapi As New Tapi32Lib.Tapi32
        Dim hApp As IntPtr = Buffer(4), iDevs As IntPtr = Buffer(4), iVersion As IntPtr = Buffer(4), Params As IntPtr = Buffer(24)
        ' The count is preset to 5 so the test can tell an explicit write of 0 from a count left
        ' untouched.
        Marshal.WriteInt32(iDevs, 5)
        Assert.Equal(0, Tapi.phoneInitializeEx(hApp.ToInt64, 0, 0, "Example", iDevs.ToInt64, iVersion.ToInt64, Params.ToInt64))
        Assert.Equal(0, Marshal.ReadInt32(iDevs))
    End Sub

    <Fact> Public Sub DialWithoutARequestIdRepliesToTheCallbackUnderANewOne()
        My.Computer.Registry.SetValue("HKEY_LOCAL_MACHINE\SOFTWARE\Microsoft\Windows\CurrentVersion\Telephony", "Server", "127.0.0.1:21559")
        Dim Replies As New System.Collections.Concurrent.BlockingCollection(Of ULong)
        ' Only LINE_REPLY messages are kept, and for them dwParam1 holds the request id being
        ' answered.
        Dim Callback As New Interfaces.LineEvent_Delegate64(Sub(hDevice, dwMsg, dwInstance, dwParam1, dwParam2, dwParam3) If dwMsg = 12 Then Replies.Add(dwParam1.ToUInt64)) ' LINE_REPLY
        Dim Tapi As New Tapi32Lib.Tapi32
        Dim hApp As IntPtr = Buffer(4), iDevs As IntPtr = Buffer(4)
        ' The native function pointer stays valid only while the delegate is alive, which is why
        ' GC.KeepAlive is called at the end of the test.
        Tapi.lineInitialize(hApp.ToInt64, 0, Marshal.GetFunctionPointerForDelegate(Callback).ToInt64, "Example", iDevs.ToInt64, False)
        ' A request id of -1 asks the library to choose one; it must be positive and must come
        ' back in the LINE_REPLY within 5 seconds.
        Dim iRequest As Integer = Tapi.lineDial(-1, False, Tapi.AddObject("Connection", New dbPacket("Connection", "Id=c1,State=CONNECTED"), 0, 0, 0), "12", 0)
        Dim iReply As ULong
        Assert.True(iRequest > 0 AndAlso Replies.TryTake(iReply, 5000))
        Assert.Equal(CULng(iRequest), iReply)
        Tapi.lineShutdown(Marshal.ReadInt32(hApp))
        GC.KeepAlive(Callback)
    End Sub

    <Fact> Public Sub ConfigDialogSavesTheServerItShows()
        ' In the program that loads 029, as the README's example does: Mono's csharp, whose own folder is not bin/.
        IO.File.WriteAllText("configdialog.cs", "using System.Windows.Forms;
            var sKey = @""HKEY_LOCAL_MACHINE\SOFTWARE\Microsoft\Windows\CurrentVersion\Telephony""; Microsoft.Win32.Registry.SetValue(sKey, ""Server"", ""127.0.0.1:21559"");
            var sShown = """"; var Clicker = new Timer { Interval = 200 };
            Clicker.Tick += (s, e) => { foreach (Form f in Application.OpenForms) if (f.Name == ""frmConfig"") { Clicker.Stop(); sShown = f.Controls[""txtServer""].Text;
                f.Controls[""txtServer""].Text = "" 127.0.0.1:21558 ""; ((Button)f.Controls[""btnConnect""]).PerformClick(); break; } };
            Clicker.Start(); Console.WriteLine(new Tapi32Lib.Tapi32().lineConfigDialog(false, 0, 0, ""tapi/line"") + "" "" + sShown + "" "" + Microsoft.Win32.Registry.GetValue(sKey, ""Server"", """"));")
        ' The script runs in its own process; stdout is read to the end before WaitForExit so a
        ' full pipe cannot stall the child. The expected line shows a return of 0, the stored
        ' server shown in the dialog, and the typed value saved with its surrounding spaces
        ' trimmed.
        Dim p As Process = Process.Start(New ProcessStartInfo("csharp", "-r:System.Windows.Forms -r:Tapi32Lib.dll -r:UCClient.dll configdialog.cs") With {.UseShellExecute = False, .RedirectStandardOutput = True})
        Dim sOut As String = p.StandardOutput.ReadToEnd
        p.WaitForExit()
        Assert.Contains("0 127.0.0.1:21559 127.0.0.1:21558", sOut)
    End Sub

    <Fact> Public Sub ALineForwardedWithoutDndShowsItsForwardEntry()
        Dim Tapi As New Tapi32Lib.Tapi32
        ' The line is forwarded to 204 with DND off, and the status must list exactly one forward
        ' entry for it.
        Dim hLine As Integer = Tapi.AddObject("Line", New dbPacket("Device", "Id=d1,ForwardState=204,DndState=OFF"), 0, 0, 0)
        Dim p As IntPtr = Buffer(64)
        Assert.Equal(0, Tapi.lineGetAddressStatus(False, hLine, 0, p.ToInt64))
        Assert.Equal(1, Marshal.ReadInt32(p, 36))                   ' dwForwardNumEntries
    End Sub

    <Fact> Public Sub TheProviderGetsAFailedRequestsResult()
        My.Computer.Registry.SetValue("HKEY_LOCAL_MACHINE\SOFTWARE\Microsoft\Windows\CurrentVersion\Telephony", "Server", "127.0.0.1:21559")
        Dim Results As New System.Collections.Concurrent.BlockingCollection(Of Integer)
        Dim Completion As New Interfaces.AsyncCompletion_Delegate(Sub(dwRequestId, lResult) Results.Add(lResult))
        Dim Tapi As New Tapi32Lib.Tapi32
        ' The completion delegate passed here receives the results of asynchronous requests;
        ' providerEnumDevices follows before any request is sent.
        Tapi.providerInit(&H20000, 0, 0, 0, 1, 0, Marshal.GetFunctionPointerForDelegate(Completion).ToInt64, 0)
        Tapi.providerEnumDevices(0, Buffer(4).ToInt64, Buffer(4).ToInt64, 0, 0, 0)
        ' A delayed failure reply for request 7 must reach the completion callback with the same
        ' error value.
        Tapi.SendDelayedReply(7, 0, 7, &H80000048, 0)               ' LINEERR_OPERATIONFAILED
        Dim iResult As Integer
        Assert.True(Results.TryTake(iResult, 5000))
        Assert.Equal(&H80000048, iResult)
        Tapi.providerShutdown(&H20000, 0)
        GC.KeepAlive(Completion)
    End Sub

    <Fact> Public Sub TheProviderGetsItsPickupRequestCompleted()
        My.Computer.Registry.SetValue("HKEY_LOCAL_MACHINE\SOFTWARE\Microsoft\Windows\CurrentVersion\Telephony", "Server", "127.0.0.1:21559")
        Dim Requests As New System.Collections.Concurrent.BlockingCollection(Of UInteger)
        Dim Completion As New Interfaces.AsyncCompletion_Delegate(Sub(dwRequestId, lResult) Requests.Add(dwRequestId))
        Dim Tapi As New Tapi32Lib.Tapi32
        Tapi.providerInit(&H20000, 0, 0, 0, 1, 0, Marshal.GetFunctionPointerForDelegate(Completion).ToInt64, 0)
        Tapi.providerEnumDevices(0, Buffer(4).ToInt64, Buffer(4).ToInt64, 0, 0, 0)
        Dim hLine As Integer = Tapi.AddObject("Line", New dbPacket("Device", "Id=d1"), 0, 0, 0)
        ' The asynchronous call returns the caller's request id 9, and the completion must then
        ' report that same id.
        Assert.Equal(9, Tapi.linePickup(9, False, hLine, 0, Buffer(4).ToInt64, "201", 0))
        Dim iRequest As UInteger
        Assert.True(Requests.TryTake(iRequest, 5000))
        Assert.Equal(9UI, iRequest)
        Tapi.providerShutdown(&H20000, 0)
        GC.KeepAlive(Completion)
    End Sub
End Class
