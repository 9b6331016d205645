' Builds help addresses from branding text and connects each form's caption help button to them.
' ShowHelpNew turns on the help button and attaches the shared click handler. It resolves a help
' id, using GetHelpId on the form's name when none is given, and stores the finished address in a
' module-level packet keyed by the form's Name. The click handler reads that entry back by the
' sender's Name, so ShowHelpNew or ShowHelpId must run for a form before its button is clicked.
' DbSessionHost is a delegate slot that a host fills, and GetDbSession forwards to it.
Imports System.ComponentModel
Imports System.Windows.Forms
Public Module Help
	''' <summary>
	''' Maps form Name to help address. It is written by ShowHelpNew and ShowHelpId and read by
	''' frm_HelpButtonClicked, so two forms with the same Name share one entry.
	''' </summary>
	Private xHelp As New UCClient.dbPacket

	Public Sub ShowHelpNew(_owner As Form, Optional ByVal iHelpId As Integer = 0)
		On Error GoTo LocalError

		Dim sLang As String = ""

		' Without a HelpUrl template there is nothing to open, so the form is left untouched and
		' no handler is attached.
		If Len(libBranding.GetBrandingText("HelpUrl", "")) = 0 Then Return

		' Windows Forms only shows the caption help button when both the minimize and maximize
		' boxes are turned off.
		_owner.HelpButton = True
		_owner.MinimizeBox = False
		_owner.MaximizeBox = False
		' One handler serves every form. It tells forms apart only by the sender's Name.
		AddHandler _owner.HelpButtonClicked, AddressOf frm_HelpButtonClicked

		' A zero id means the id is worked out from the form's name.
		If iHelpId = 0 Then iHelpId = GetHelpId(_owner)
		If gTranslate IsNot Nothing Then sLang = "&lang=" & gTranslate.LanguageCode
		xHelp.Value(_owner.Name) = GetHelpUrl(iHelpId)
		Return
LocalError:
		DealError(Err.Description & "  @  UCClientUI.ShowHelp")
		Resume Next
	End Sub

	''' <summary>
	''' With a help form instance, the id is handed to it. Otherwise the owner's stored address is
	''' refreshed as in ShowHelpNew, but no buttons change and no handler is attached.
	''' </summary>
	Public Sub ShowHelpId(_form As frmHelp, _owner As Form, ByVal iHelpId As Integer)
		On Error GoTo LocalError
		Dim sLang As String = ""

		If _form Is Nothing Then
			If iHelpId = 0 Then iHelpId = GetHelpId(_owner)
			If gTranslate IsNot Nothing Then sLang = "&lang=" & gTranslate.LanguageCode
			xHelp.Value(_owner.Name) = GetHelpUrl(iHelpId)
		Else
			_form.SetHelpId(iHelpId)
		End If

		Return
LocalError:
		DealError(Err.Description & "  @  UCClientUI.ShowHelpId")
		Resume Next
	End Sub

	Public Sub ShowHelpPage(ByVal iHelpId As Integer)
		On Error GoTo LocalError

		Dim sHelpUrl As String

		' Zero means no page. It is also what GetHelpId gives for an unknown form.
		If iHelpId = 0 Then Return

		sHelpUrl = GetHelpUrl(iHelpId)
		If Len(sHelpUrl) = 0 Then Return

		System.Diagnostics.Process.Start(sHelpUrl)
		Return
LocalError:
		DealError(Err.Description & "  @  UCClientUI.ShowHelpPage")
		Resume Next
	End Sub

	''' <summary>
	''' Fills the HelpUrl template. For example, with template "%item%-%lang%", HelpPrefix "pc", id
	''' 1009 and language "en", the result is "pc1009-en". When gTranslate is Nothing, %lang%
	''' becomes empty, giving "pc1009-".
	''' </summary>
	Public Function GetHelpUrl(ByVal iHelpId As Integer) As String
		On Error GoTo LocalError
		Dim sLang As String = ""
		If gTranslate IsNot Nothing Then sLang = gTranslate.LanguageCode


		Dim sHelpUrl As String = libBranding.GetBrandingText("HelpUrl", "")
		sHelpUrl = Replace(sHelpUrl, "%item%", libBranding.GetBrandingText("HelpPrefix", "") & iHelpId)
		sHelpUrl = Replace(sHelpUrl, "%lang%", sLang)

		Return sHelpUrl

LocalError:
		DealError(Err.Description & "  @  Help.GetHelpUrl")
		Resume Next
	End Function

	Private Sub frm_HelpButtonClicked(sender As Object, e As CancelEventArgs)
		On Error GoTo LocalError
		' Cancelling stops the form's own click-for-help mode, so only the stored address is
		' opened.
		e.Cancel = True
		Process.Start(xHelp.Value(sender.Name))
		Return
LocalError:
		DealError(Err.Description & "  @  Help.HelpButtonClicked")
		Resume Next
	End Sub

	''' <summary>
	''' Matches the upper-cased form name, so "frmChat" and "FRMCHAT" both give PcChat. A name not
	''' listed falls through and returns the Integer default 0.
	''' </summary>
	Public Function GetHelpId(frm As System.Windows.Forms.Form) As Integer
		On Error GoTo LocalError

		Select Case UCase$(frm.Name)
			Case "FRMAB"
				Return HelpPage.PcAddressBook
			Case "FRMCALLHISTORY"
				Return HelpPage.PcCallHistory
			Case "FRMCHAT"
				Return HelpPage.PcChat
			Case "FRMMSGHISTORY"
				Return HelpPage.PcMessageHistory
			Case "FRMPHONE"
				Return HelpPage.PcPhone
			Case "FRMPRESENCE"
				Return HelpPage.PcPresence

			Case "FRMAGENT"
				Return HelpPage.Agent
			Case "FRMCALL"
				Return HelpPage.PcCall
			Case "FRMCALLFILTER"
				' PcCallHistory and PcCallFilter both equal 1011, so either name gives the same
				' page.
				Return HelpPage.PcCallHistory
			Case "FRMCONFIG"
				Return HelpPage.PcConfiguration
			Case "FRMCONTACT"
				Return HelpPage.PcContact
			Case "FRMDIALDETECT"
				Return HelpPage.PcDialDetect
			Case "FRMDIALREC"
				Return HelpPage.DialRec
			Case "FRMRECDETECT"
				Return HelpPage.PcRecordDetect

			Case "FRMEDIT"
				' An edit form supplies its own id instead of a fixed page.
				Return CType(frm, frmEdit).HelpId
			Case "FRMEVENT"
				Return HelpPage.PcSettingsEvent
			Case "FRMGROUPENTRY"
				Return HelpPage.GroupEntry
			Case "FRMPLAYER"
				Return HelpPage.Player
			Case "FRMRECORDDETECT"
				Return HelpPage.PcRecordDetect
			Case "FRMSELECTENTITY"
				Return HelpPage.SelectEntity
			Case "FRMSELECTGROUP"
				Return HelpPage.SelectGroup
			Case "FRMSELECTPEERS"
				Return HelpPage.PcSelectPeers
		End Select

		Exit Function
LocalError:
		DealError(Err.Description & "  @  frmHelp.GetHelpId")
		Resume Next
	End Function

	''' <summary>A host's pool of server sessions (the web console's GetDbSession); HtmlFile's [[$Login]] logs in through it.</summary>
	Public Delegate Function DbSessionSource(sSourceIp As String, sUser As String, sPassword As String, ByRef sErrPage As String) As UCClient.Session
	''' <summary>
	''' Stays Nothing until a host assigns it. Until then, GetDbSession returns Nothing.
	''' </summary>
	Public DbSessionHost As DbSessionSource

	Public Function GetDbSession(sP1 As String, sP2 As String, sP3 As String, ByRef sP4 As String) As UCClient.Session
		' sP4 is ByRef, so the error page the host sets reaches the caller.
		If DbSessionHost IsNot Nothing Then Return DbSessionHost(sP1, sP2, sP3, sP4)
		Return Nothing
	End Function

	''' <summary>
	''' The values are help item numbers placed into %item%. Several names share a number, for
	''' example PcConfiguration and PcSettingsTelephony are both 1013.
	''' </summary>
	Public Enum HelpPage
		'Pc Forms
		PcAddressBook = 1009
		PcCallHistory = 1011
		PcChat = 1001
		PcMessageHistory = 1004
		PcPhone = 1006
		PcPhoneTransfer = 1012
		PcPresence = 1002
		'Pc Dialogs
		Agent = 11
		PcCall = 1065
		PcCallFilter = 1011
		PcConfiguration = 1013
		PcContact = 1010
		PcDialDetect = 1022
		DialRec = 17
		GroupEntry = 20
		Player = 21
		PcPreview = 1007
		PcRecordDetect = 1079
		SelectEntity = 23
		SelectGroup = 24
		PcSelectPeers = 1005
		PcTrayMenu = 1008
		'Pc Settings
		PcSettingsTelephony = 1013
		_SettingsAudio = 1000
		PcSettingsMobility = 1110
		PcSettingsInterface = 1014
		PcSettingsDialing = 1015
		PcSettingsEvents = 1016
		PcSettingsEvent = 1016
		PcSettingsActivities = 1111
		PcSettingsAvailability = 1112
		PcSettingsRecording = 1017
		PcSettingsSocial = 1018
		PcSettingsCRM = 1019
		PcSettingsVersions = 1020
		PcSettingsLog = 1021
		'Server Forms
		ServerLicensing = 1023
		ServerSecurity = 1024
		ServerUsers = 1025
		ServerPolicies = 1026
		ServerSite = 1027
		ServerTelephony = 1028
		ServerExtensions = 1029
		ServerAgents = 1030
		ServerTrunks = 1031
		ServerGroups = 1032
		ServerAD = 1033
		ServerFederation = 1034
		ServerArchiving = 1035
		ServerMatching = 1036
		ServerRCC = 1037
		ServerComputers = 1038
		ServerPackages = 1039
		ServerUserSettings = 1040
		ServerRules = 1041
		ServerRecording = 1042
		ServerCalendar = 1043
		ServerMobile = 1044
		ServerCalls = 1095
		ServerSession = 1096
		'Operator form
		OperatorCalls = 1045
		OperatorAuto = 1046
		OperatorPresence = 1047
		OperatorPresenceEdit = 1047
		OperatorContacts = 1048
		OperatorContact = 1049
		OperatorHistory = 1050
		OperatorMessages = 1051
		OperatorChat = 1052
		OperatorTray = 1053
	End Enum
End Module
