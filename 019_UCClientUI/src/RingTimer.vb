' Provides a shared ticking clock and a proxy for the configuration dialog. RingTimerClass runs a
' thread-pool timer that counts quarters 1, 2, 3, 0 and raises Tick, passing it through gfrmDial's
' thread when that form exists. Listeners join and leave through AttachEvent and DetachEvent.
' safeConfig, a MarshalByRefObject, loads branding, builds the configuration form, runs it, and
' can bring it to the front.
Imports System.Threading
Imports System.Windows.Forms
Public Class RingTimerClass
	''' <summary>
	''' Starts on construction. The first tick comes after 250 ms, then every 250 ms, or every 2000
	''' ms when the command line contains -LongTimer in any case.
	''' </summary>
	Private RingTimer As New Threading.Timer(AddressOf RingTimer_Tick, 0, 250, If(InStr(Command(), "-LongTimer", CompareMethod.Text) <> 0, 2000, 250))
	Friend Quarter As Integer = 0
	Private inTick As Integer

	Public Event Tick(Quarter As Integer)

	Private Sub RingTimer_Tick(state As Object)
		On Error GoTo LocalError

		' Sets the flag only if it is clear, so a tick arriving while another runs is dropped, not
		' queued.
		If Interlocked.CompareExchange(inTick, 1, 0) <> 0 Then Return

		Quarter = Quarter + 1
		' Counts up from 0: the first tick gives 1, and the fourth wraps back to 0.
		If Quarter >= 4 Then Quarter = 0

		If gfrmDial IsNot Nothing Then
			' The event is queued on the form's thread and this call returns at once. The handlers
			' later read Quarter, which may have moved on by then.
			gfrmDial.BeginInvoke(New Delegate_RingTimerEvent(AddressOf RingTimerEvent))
		Else
			RaiseEvent Tick(Quarter)
		End If
		Interlocked.Exchange(inTick, 0)
		Return
LocalError:
		DealError(Err.Description & "  @  UCClientUi.RingTimer_Tick")
		Resume Next
	End Sub

	Public Delegate Sub Delegate_RingTimerEvent()

	Public Sub RingTimerEvent()
		On Error GoTo LocalError

		RaiseEvent Tick(Quarter)

		Return
LocalError:
		DealError(Err.Description & "  @  UCClientUi.RingTimerEvent")
		Resume Next
	End Sub

	''' <summary>
	''' Returns the same delegate so the caller can keep it for DetachEvent.
	''' </summary>
	Public Function AttachEvent(_Delegate As RingTimerClass.TickEventHandler) As TickEventHandler
		On Error GoTo LocalError

		AddHandler Tick, _Delegate
		Return _Delegate
LocalError:
		DealError(Err.Description & "  @  UCClientUi.AttachEvent")
		Resume Next
	End Function

	Public Sub DetachEvent(_Delegate As RingTimerClass.TickEventHandler)
		On Error GoTo LocalError

		RemoveHandler Tick, _Delegate
		Return
LocalError:
		DealError(Err.Description & "  @  UCClientUi.DetachEvent")
		Resume Next
	End Sub

End Class

''' <summary>
''' Calls through a MarshalByRefObject pass through a proxy, so the form can be driven from another
''' application domain.
''' </summary>
Public Class safeConfig
	Inherits MarshalByRefObject

	Public ConfigForm As frmConfig

	Public Function AttemptConfigure(sCaption As String, xConfig As UCClient.dbPacket) As UCClient.dbResult
		On Error GoTo LocalError
		' Branding is loaded before the form is built so the form shows branded text and images.
		libBranding.LoadBranding()
		ConfigForm = New frmConfig()
		Return ConfigForm.AttemptConfigure(sCaption, xConfig)
LocalError:
		DealError(Err.Description & "  @  safeConfig.AttemptConfigure")
		ConfigForm = Nothing
		Return Nothing
	End Function

	Public Sub Activate()
		On Error GoTo LocalError

		' Before AttemptConfigure, or after it failed, there is no form and nothing happens.
		If ConfigForm Is Nothing Then Return

		Win32.SetForegroundWindow(ConfigForm.Handle)

		Return
LocalError:
		DealError(Err.Description & "  @  safeConfig.Activate")
		Resume Next
	End Sub
End Class
