' Supplies images and small display helpers to the user interface. The image fields start from
' compiled resources, and LoadBrandingRes overwrites a subset of them with branding images. Code
' reading those fields sees branded pictures only after that call. GetPicture resolves a name
' through an account device or through branding and then compiled resources. GetImageIndex fills
' the shared gImageList on demand from branding. The remaining members make icons and fonts and
' escape text for rich text.
Imports System.Drawing
Imports System.Drawing.Drawing2D
Imports System.Windows.Forms
Public Module Resources
	''' <summary>
	''' Shared list whose keys are picture names. It is filled lazily by GetImageIndex.
	''' </summary>
	Public gImageList As New ImageList

	''' <summary>
	''' Compiled defaults. LoadBrandingRes replaces most of the status, availability, circle and
	''' forward images, but not the call-state, direction or contact images.
	''' </summary>
	Friend resBlank As Image = My.Resources.Blank1
	Friend resConnected32 As Image = My.Resources.Connected32
	Friend resCompleted32 As Image = My.Resources.Completed32
	Friend resDialing32 As Image = My.Resources.Dialing32
	Friend resConferenced32 As Image = My.Resources.Conferenced32
	Friend resDialtone32 As Image = My.Resources.Dialtone32
	Friend resHeld32 As Image = My.Resources.Held32
	Friend resNetwork32 As Image = My.Resources.Network32
	Friend resRingback32 As Image = My.Resources.Ringback32
	Friend resRinging32 As Image = My.Resources.Ringing32

	Friend resMailOn As Image = My.Resources.MailOn
	Friend resMailOff As Image = My.Resources.MailOff
	Friend resDirectionIn As Image = My.Resources.DirectionIn
	Friend resDirectionOut As Image = My.Resources.DirectionOut
	Friend resDirectionInt As Image = My.Resources.DirectionInt
	Friend resForwardNone16 As Image = My.Resources.ForwardNone16
	Friend resForwardAll16 As Image = My.Resources.ForwardAll16


	Friend resAvailable32 As Image = My.Resources.Available32
	Friend resBreak32 As Image = My.Resources.Break32
	Friend resBusyCall32 As Image = My.Resources.BusyCall32
	Friend resLoggedOut32 As Image = My.Resources.LoggedOut32
	Friend resWrapup32 As Image = My.Resources.Wrapup32

	Friend resDnd16 As Image = My.Resources.Dnd16
	Friend resDeviceDA16 As Image = My.Resources.DeviceDA16
	Friend resUser16 As Image = My.Resources.User16
	Friend resContact16 As Image = My.Resources.Contact16
	Friend resDeviceDE16 As Image = My.Resources.DeviceDE16
	Friend resContactNew16 As Image = My.Resources.ContactNew16

	Friend resUserRed As Image = My.Resources.SquareRed
	Friend resUserYellow As Image = My.Resources.SquareYellow
	Friend resUserGrey As Image = My.Resources.SquareGrey
	Friend resUserGreen As Image = My.Resources.SquareGreen
	Friend resUserTrans As Image = My.Resources.SquareTrans


	Friend resAvailable16 As Image = My.Resources.AvailabilityAvailable16
	Friend resBusy16 As Image = My.Resources.AvailabilityBusy16
	Friend resAway16 As Image = My.Resources.AvailabilityAway16
	Friend resBreak16 As Image = My.Resources.AvailabilityBreak16
	Friend resHoliday16 As Image = My.Resources.AvailabilityHoliday16
	Friend resIdle16 As Image = My.Resources.AvailabilityIdle16
	Friend resNotWorktime16 As Image = My.Resources.AvailabilityNotworktime16
	Friend resTraveling16 As Image = My.Resources.AvailabilityTraveling16
	Friend resUnavailable16 As Image = My.Resources.AvailabilityUnavailable16

	Friend resCircleGreen32 As Image = My.Resources.CircleGreen32
	Friend resCircleGrey32 As Image = My.Resources.CircleGrey32
	Friend resCircleRed32 As Image = My.Resources.CircleRed32
	Friend resCircleYellow32 As Image = My.Resources.CircleYellow32
	Friend resCircleTrans32 As Image = My.Resources.CircleTrans32
	'16
	Friend resCircleRed As Image = My.Resources.CircleRed
	Friend resCircleGreen As Image = My.Resources.CircleGreen
	Friend resCircleYellow As Image = My.Resources.CircleYellow
	Friend resCircleTrans As Image = My.Resources.CircleTrans
	Friend resCircleGrey As Image = My.Resources.CircleGrey
	Friend resCircleBullet As Image = My.Resources.CircleBullet


	Public Function GetPicture(ByVal sName As String) As Bitmap
		On Error GoTo LocalError
		Dim pPicture As Object = Nothing

		If Len(sName) = 0 Then Return Nothing

		If Left$(sName, 1) = "\" Then
			' Only the first six characters are compared, upper-cased. Any other name starting
			' with a backslash yields Nothing.
			Select Case UCase$(Left$(sName, 6))
				Case "\ACCOU"
					' Drops the first ten characters, so "\Accounts\Mod\pic" becomes "Mod\pic".
					sName = Mid$(sName, 11)

					Dim pMod As UCClient.Interfaces.IDevice
					' The appended backslash guarantees a match, so a name with no separator is
					' used whole as the account key. For "Mod\pic", InStr gives 4 and the key is
					' "Mod".
					pMod = New UCClient.AccountManagement().Item(Left$(sName, InStr(sName & "\", "\") - 1))
					' The part after the first backslash, "pic", names the picture. With no
					' separator, this part is empty.
					If pMod IsNot Nothing Then pPicture = pMod.GetPicture(Mid$(sName, InStr(sName & "\", "\") + 1))
			End Select
		Else
			' A branding image wins over a compiled resource of the same name.
			Dim pBranding As Bitmap = CType(libBranding.GetBrandingImage(sName), Bitmap)
			If pBranding IsNot Nothing Then Return pBranding

			' Spaces are removed before the lookup, so "Circle Red" finds "CircleRed".
			pPicture = My.Resources.ResourceManager.GetObject(Replace(sName, " ", ""))
		End If

		Return pPicture
LocalError:
		DealError(Err.Description & "  @  Resources.Picture")
		Resume Next
	End Function

	Public Function GetIcon(sName As String) As Icon
		On Error GoTo LocalError
		Dim pPicture As Bitmap = CType(libBranding.GetBrandingImage(sName), Bitmap)
		' An unknown branding name yields Nothing rather than an icon.
		If pPicture Is Nothing Then Return Nothing

		Return Icon.FromHandle(pPicture.GetHicon())
LocalError:
		DealError(Err.Description & "  @  Resources.GetIcon")
		Resume Next
	End Function

	Public Function GetIcon(pPicture As Bitmap) As Icon
		On Error GoTo LocalError

		Return Icon.FromHandle(pPicture.GetHicon())

LocalError:
		DealError(Err.Description & "  @  Resources.GetIcon2")
		Resume Next
	End Function

	''' <summary>
	''' Gives the control a new font in the given style. ownFont holds the font made last time for
	''' this control, which is disposed once replaced.
	''' </summary>
	Public Sub SetLabelFont(ByVal lbl As Control, ByVal nStyle As FontStyle, ByRef ownFont As Font)
		Dim oldFont As Font = ownFont
		' The new font is built and assigned before the old one is disposed, so the control never
		' holds a disposed font.
		ownFont = New Font(lbl.Font, nStyle)
		lbl.Font = ownFont
		If oldFont IsNot Nothing Then oldFont.Dispose()
	End Sub

	''' <summary>
	''' Escapes text for rich text markup, e.g. "a{b}\c" gives "a\{b\}\\c".
	''' </summary>
	Public Function RtfEscape(o As Object) As String
		If o Is Nothing Then Return ""
		' Backslashes must be doubled first. Otherwise the backslashes added before the braces
		' would be doubled too.
		Return o.ToString().Replace("\", "\\").Replace("{", "\{").Replace("}", "\}")
	End Function

	''' <summary>
	''' Searches keys linearly. On a miss it adds the branding image, and the loop counter then
	''' equals the old count, which is the new index. For example, with 3 images a new one is added
	''' and 3 is returned. It returns -1 when branding has no such image.
	''' </summary>
	Public Function GetImageIndex(ByVal sPicture As String) As Integer
		On Error GoTo LocalError

		Dim i As Integer
		For i = 0 To gImageList.Images.Count - 1
			If gImageList.Images.Keys(i) = sPicture Then Return i
		Next

		' Only branding images can enter the list, not compiled resources.
		Dim pPicture As Object = libBranding.GetBrandingImage(sPicture)
		If pPicture Is Nothing Then Return -1

		gImageList.Images.Add(sPicture, CType(pPicture, Bitmap))

		Return i
LocalError:
		DealError(Err.Description & " @ Resources.GetImageIndex")
		Resume Next
	End Function

	Public Function GetFile(sName As String) As Byte()
		On Error GoTo LocalError

		' An unknown name gives Nothing from the resource manager, and so from this function.
		Return DirectCast(My.Resources.ResourceManager.GetObject(sName), Byte())
LocalError:
		DealError(Err.Description & " @ Resources.GetFile")
		Resume Next
	End Function

	''' <summary>
	''' Must run after branding is loaded for the fields to carry branded images. The transparent
	''' square, the bullet circle and the 32-pixel call-state images keep their compiled versions.
	''' </summary>
	Public Sub LoadBrandingRes()
		On Error GoTo LocalError

		resUserRed = libBranding.GetBrandingImage("SquareRed")
		resUserYellow = libBranding.GetBrandingImage("SquareYellow")
		resUserGrey = libBranding.GetBrandingImage("SquareGrey")
		resUserGreen = libBranding.GetBrandingImage("SquareGreen")


		resAvailable16 = libBranding.GetBrandingImage("AvailabilityAvailable16")
		resBusy16 = libBranding.GetBrandingImage("AvailabilityBusy16")
		resAway16 = libBranding.GetBrandingImage("AvailabilityAway16")
		resBreak16 = libBranding.GetBrandingImage("AvailabilityBreak16")
		resHoliday16 = libBranding.GetBrandingImage("AvailabilityHoliday16")
		resIdle16 = libBranding.GetBrandingImage("AvailabilityIdle16")
		resNotWorktime16 = libBranding.GetBrandingImage("AvailabilityNotworktime16")
		resTraveling16 = libBranding.GetBrandingImage("AvailabilityTraveling16")
		resUnavailable16 = libBranding.GetBrandingImage("AvailabilityUnavailable16")

		resCircleGreen32 = libBranding.GetBrandingImage("CircleGreen32")
		resCircleGrey32 = libBranding.GetBrandingImage("CircleGrey32")
		resCircleRed32 = libBranding.GetBrandingImage("CircleRed32")
		resCircleYellow32 = libBranding.GetBrandingImage("CircleYellow32")
		resCircleTrans32 = libBranding.GetBrandingImage("CircleTrans32")
		'16
		resCircleRed = libBranding.GetBrandingImage("CircleRed")
		resCircleGreen = libBranding.GetBrandingImage("CircleGreen")
		resCircleYellow = libBranding.GetBrandingImage("CircleYellow")
		resCircleTrans = libBranding.GetBrandingImage("CircleTrans")
		resCircleGrey = libBranding.GetBrandingImage("CircleGrey")

		resForwardAll16 = libBranding.GetBrandingImage("ForwardAll16")
		resForwardNone16 = libBranding.GetBrandingImage("ForwardNone16")

		Return
LocalError:
		DealError(Err.Description & " @ Resources.LoadBrandingRes")
		Resume Next
	End Sub
End Module
