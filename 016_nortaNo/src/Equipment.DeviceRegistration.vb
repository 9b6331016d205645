' Handles the registration lifecycle of a CSTA device and its lines. Register stores each incoming
' registration header and decides whether the device must be rebuilt; if so, it parses From,
' Contact and User-Agent into name, server, destination, brand and model, then sends a DISCOVER
' request. RegisterCreate reconciles each line against the shared entity device list and the
' comma-delimited m_MonitorPending string, gathers new extensions into one Directory event and
' starts pending monitors. Terminate unmonitors all lines and sends BYE. KeepAlive is called
' repeatedly: it marks the device dead after 75 seconds without a registration, and otherwise
' snapshots one line per call in rotation.
Imports UCClient.Common


Partial Public Class Equipment : Implements UCClient.Interfaces.IEquipment

	Partial Public Class uaCstaDevice


		Public Sub Register(ByVal xHeader As UCClient.dbPacket, ByVal xPacket As UCClient.dbPacket, ByVal bCreate As Boolean)
			On Error GoTo DealError

			Dim sTo As String
			Dim s1 As String

			' KeepAlive measures its 75-second timeout from LastRegistered, so every registration,
			' even a plain refresh, keeps the device alive.
			LastRegistered = Now
			Registration = xHeader
			Me.Contact = xHeader.Value("Contact")

			If gEquipment.m_Debug > 3 Then
				uaCSTAHandsets.DiagnosticsOutputDev(Me.EndPoint, "Register: " & xHeader.DebugOutput(""))
			End If

			If Me.Dead Then
				bCreate = True
			End If

			If Me.Lines.Count = 0 Then
				bCreate = True
			End If

			If Not bCreate Then
				For Each xLine As uaCstaLine In Me.Lines
					If Not xLine.Active And xLine.Monitored Then
						bCreate = True
						Exit For
					End If

					' The id is wrapped in commas so that only a whole entry of the pending list
					' matches, never part of a longer id.
					If InStr(gEquipment.m_MonitorPending, "," & xLine.FullDeviceId & ",") > 0 Then
						bCreate = True
						Exit For
					End If
				Next
			End If

			If Not bCreate Then
				' A new call id means a new registration dialog, so the old one is closed with
				' ProcessBye and the device is rebuilt.
				If xHeader.Value("Call-Id") <> ThatCallId Then
					'	Call Register failure (terminate statement)
					ProcessBye(xHeader)
					bCreate = True
				End If
			End If


			If bCreate Then
				Dead = False
				sTo = xHeader.Value("From")
				If InStr(sTo, "<") > 0 Then
					s1 = Left(sTo, InStr(sTo & "<", "<") - 1)
					Name = Trim(Replace(s1, """", ""))
					sTo = Mid(sTo, InStr(sTo & "<", "<"))
					sTo = Left(sTo, InStr(sTo & ">", ">"))
				Else
					sTo = Left(sTo, InStr(sTo & ";", ";") - 1)
				End If
				' [To] is set only while it is empty, so a later From does not replace it.
				' Terminate clears it.
				If Len([To]) = 0 Then
					[To] = sTo
				End If

				s1 = xHeader.Value("Contact")
				s1 = Mid(s1, InStr(s1 & "<", "<"))
				s1 = Left(s1, InStr(s1 & ">", ">"))

				Me.Server = Mid([To], InStr([To] & "@", "@") + 1)
				Me.Server = Left(Me.Server, InStr(Me.Server & ">", ">") - 1)
				Me.Destination = Replace(Replace(s1, "<", ""), ">", "")

				If InStr(Me.Server, ":") = 0 Then
					Me.Server = Me.Server & ":" & gEquipment.m_Port
				End If

				ThatCallId = xHeader.Value("Call-ID")

				' The prefix is tested on xHeader while Model is read from Registration, which
				' holds the same header since it was assigned above. Model is the text after the
				' brand name and one separator, cut at "/" or at a space. "Panasonic_KX-TGP600/x"
				' gives KX-TGP600 and turns on MultiLine.
				If UCase(Left(xHeader.Value("User-Agent"), 9)) = "PANASONIC" Then
					Brand = BrandPanasonic
					Model = Mid(Registration.Value("User-Agent"), 11)
					Model = UCase(Left(Model, InStr(Model & "/", "/") - 1))
					Me.MultiLine = InStr(Model, "TGP600", vbTextCompare) > 0
				ElseIf UCase(Left(xHeader.Value("User-Agent"), 7)) = "YEALINK" Then
					Brand = BrandYealink
					Model = Mid(Registration.Value("User-Agent"), 9)
					Model = UCase(Left(Model, InStr(Model & " ", " ") - 1))
				ElseIf UCase(Left(xHeader.Value("User-Agent"), 6)) = "AASTRA" Then
					Brand = BrandAastra
					Model = Mid(Registration.Value("User-Agent"), 8)
					Model = UCase(Left(Model, InStr(Model & " ", " ") - 1))
				ElseIf UCase(Left(xHeader.Value("User-Agent"), 7)) = "IPPHONE" Then
					Brand = BrandAcuvox
					Model = Mid(Registration.Value("User-Agent"), 9)
					Model = UCase(Left(Model, InStr(Model & " ", " ") - 1))
				ElseIf UCase(Left(xHeader.Value("User-Agent"), 4)) = "SNOM" Then
					Brand = BrandSnom
					Model = Registration.Value("User-Agent")
					Model = UCase(Left(Model, InStr(Model & "/", "/") - 1))
				Else
					Brand = BrandUnknown
					Model = Registration.Value("User-Agent")
				End If

				SendCsta("DISCOVER", "", "<GetSwitchingFunctionDevices/>")
			End If

			Exit Sub

' Resume Next continues with the statement after the one that failed, so a bad header leaves the
' state partly updated instead of aborting.
DealError:
			DealError(Err.Description & "  @  uaCstaDevice.Register")
			Resume Next
		End Sub

		Public Sub RegisterCreate()
			On Error GoTo DealError

			Dim bCreated As Boolean
			Dim xPacket As UCClient.dbPacket
			Dim xValues As UCClient.dbPacket
			Dim d As UCClient.dbPacket
			Dim xSet As UCClient.dbPacket
			Dim xDirectory As UCClient.dbPacket
			Dim xExtensions As UCClient.dbPacket
			Dim xEquipment As uaCstaDevice

			MonitorWait = False

			xDirectory = New UCClient.dbPacket("Directory")
			xExtensions = xDirectory.SubPacket("Extensions", True)

			For Each xLine As uaCstaLine In Me.Lines
				If gEquipment.m_IsDalmetro Then
					Tenant = Left(xLine.LineId, 5)
				End If

				bCreated = False
				' First we will check is this line is pending being added in Monitor.
				'	Pending means that it has been created and all before found.
				If InStr(gEquipment.m_MonitorPending, "," & xLine.FullDeviceId & ",", vbTextCompare) = 0 Then
					xPacket = gEquipment.m_EntDevices("UserId", xLine.FullDeviceId)
					If xPacket Is Nothing Then
						' Is this a DALMETRO length hosted version, if so.. make sure
						'	that older versions dont still have us entered.
						If gEquipment.m_IsDalmetro Then
							Dim sLine As String

							sLine = ""
							' Only the first entry with the same ShortName and the same
							' 5-character prefix is rewritten to the new id. Its old id is removed
							' from the pending list, and the new id is added unless DontMonitor is
							' set.
							For Each d In gEquipment.m_EntDevices
								If d.Value("ShortName") = xLine.ShortName AndAlso Left(d.Value("UserId"), 5) = Left(xLine.FullDeviceId, 5) Then
									sLine = d.Value("UserId")
									gEquipment.m_MonitorPending = Replace(gEquipment.m_MonitorPending, "," & sLine & ",", ",", , , vbTextCompare)

									If IsFalse(d.Value("DontMonitor", "0")) Then
										gEquipment.m_MonitorPending = gEquipment.m_MonitorPending & xLine.FullDeviceId & ","
									End If
									d.Value("UserId") = xLine.FullDeviceId

									xValues = New UCClient.dbPacket("Values")
									xValues.Value("UserId") = xLine.FullDeviceId
									gEquipment.PostDeviceEvent("Update", xLine.FullDeviceId, xValues)
									bCreated = True
									Exit For
								End If
							Next

							' Lines on every device that still carry the old id are deactivated
							' and unmonitored, so they stop claiming it.
							If Len(sLine) > 0 Then
								For Each xEquipment In gEquipment.m_Devices
									If xEquipment Is Nothing Then Continue For

									For Each xClient As uaCstaLine In xEquipment.Lines
										If xClient Is Nothing Then Continue For
										If xClient.FullDeviceId = sLine Then
											xClient.Active = False
											xClient.Monitored = False
										End If
									Next
								Next
							End If
						End If

						' Extensions are collected and posted together as one Directory event
						' after the loop.
						If gEquipment.m_AutoCreate And Not bCreated Then
							xValues = New UCClient.dbPacket("Extension")
							xValues.Value("ShortName") = xLine.ShortName
							xValues.Value("Name") = Name
							xValues.Value("UserId") = xLine.FullDeviceId
							xValues.Value("Tenant") = Tenant

							xExtensions.Append(xValues)
						End If
					End If
				Else
					If gEquipment.m_AutoCreate Then
						If gEquipment.m_Mirage Then
							xPacket = gEquipment.m_EntDevices("UserId", xLine.FullDeviceId)

							' For a pending line whose stored ShortName differs, the name comes
							' from the registration, or is set to Ext plus the short name when the
							' stored name starts with "EXT ".
							If Not xPacket Is Nothing AndAlso xPacket.Value("ShortName") <> xLine.ShortName Then
								xValues = New UCClient.dbPacket("Values")
								xValues.Value("NewShortName") = xLine.ShortName

								If Len(Name) > 0 Then
									xValues.Value("Name") = Name
								ElseIf UCase(Left(xPacket.Value("Name"), 4)) = "EXT " Then
									xValues.Value("Name") = "Ext" & xLine.ShortName
								End If
								gEquipment.PostDeviceEvent("Update", xLine.FullDeviceId, xValues)
							End If
						End If
					End If
				End If

				gEquipment.PostEquipmentInformation("Registered: " & xLine.FullDeviceId)

				' The monitor is started once, and the id is then removed from the pending list,
				' which also stops Register from forcing a rebuild on that check.
				If InStr(gEquipment.m_MonitorPending, "," & xLine.FullDeviceId & ",") > 0 Then
					Me.Monitor(xLine.ShortName)
					gEquipment.m_MonitorPending = Replace(gEquipment.m_MonitorPending, "," & xLine.FullDeviceId & ",", ",")
				End If
			Next

			If xExtensions.Count > 0 Then
				gEquipment.PostEquipmentEvent("Directory", xDirectory)
			End If

			' We have all of our lines created.. lets update what model phones are attached to the lines.
			For Each xLine As uaCstaLine In Me.Lines
				' Every line is updated with the full User-Agent string, whatever branch it took
				' above.
				xValues = New UCClient.dbPacket("Values")
				xValues.Value("Handset") = Registration.Value("User-Agent")
				gEquipment.PostDeviceEvent("Update", xLine.FullDeviceId, xValues)
			Next

			Exit Sub

DealError:
			DealError(Err.Description & "  @  uaCstaDevice.RegisterCreate")
			Resume Next
		End Sub

		Public Sub Terminate()
			On Error GoTo DealError

			For Each xLine As uaCstaLine In Me.Lines
				Me.Unmonitor(xLine.ShortName)
			Next

			' Clearing [To] lets the next Register fill it again from From.
			SendCsta("BYE", "", "")
			[To] = ""

			Exit Sub
DealError:
			DealError(Err.Description & "  @  uaCstaDevice.Terminate")
			Resume Next
		End Sub

		Public Sub KeepAlive()
			On Error GoTo DealError

			Dim xWaiting As Boolean
			' Because it is Static, xCurrent keeps its value between calls and remembers the line
			' that was last snapshotted.
			Static xCurrent As uaCstaLine = Nothing

			If Me.Dead Then Exit Sub

			For Each xLine As uaCstaLine In Me.Lines
				' Dead is checked only on entry, so once timed out, every line in this pass calls
				' ProcessBye and posts OFFLINE.
				If DateDiff(DateInterval.Second, LastRegistered, Now) > 75 Then
					gEquipment.PostEquipmentInformation("Timeout: " & xLine.FullDeviceId)
					ProcessBye(Nothing)
					gEquipment.PostDeviceEvent("Update", xLine.FullDeviceId, New UCClient.dbPacket("Values", "STATE=OFFLINE"))

					Me.Dead = True
				ElseIf Len(xLine.FullDeviceId) = 0 Then
					gEquipment.PostEquipmentInformation("No device: " & xLine.FullDeviceId)
					ProcessBye(Nothing)
					gEquipment.PostDeviceEvent("Update", xLine.FullDeviceId, New UCClient.dbPacket("Values", "STATE=OFFLINE"))

					Me.Dead = True
				Else
					' If we are waiting for a response, just move on.
					If xWaiting Then Continue For
					' With lines A, B and C: call 1 snapshots A. Call 2 clears A and snapshots B.
					' Call 3 clears B and snapshots C. Call 4 clears C and sends nothing. Call 5
					' starts at A again.
					If xCurrent Is Nothing Then
						SendCsta("KEEPALIVE", xLine.ShortName, "<SnapshotDevice><snapshotObject>" & xLine.DeviceId & "</snapshotObject></SnapshotDevice>")
						xWaiting = True
						xCurrent = xLine
					Else
						' 	Since we already have a current on the go...
						'	This actually should be a (Me.Lines.Last = xCurrent), but as
						'	We have no way of knowing and this is not worth breaking everything.
						'	As I wanted a blanket back for anything if the cycle crashes.
						If xLine Is xCurrent Then
							xCurrent = Nothing
						End If
					End If
				End If
			Next

			' If nothing was sent in this pass, the rotation restarts from the first line on the
			' next call.
			If Not xWaiting Then
				xCurrent = Nothing
			End If

			Exit Sub
DealError:
			DealError(Err.Description & "  @  uaCstaDevice.KeepAlive")
			Resume Next
		End Sub

	End Class

End Class
