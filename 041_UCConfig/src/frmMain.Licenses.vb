Imports UCConfig.libBranding
Imports System.IO
Imports System.Security.Cryptography
Imports UCClient
Imports UCClient.Enums

Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' These boxes hold registration fields that licRegisterWeb_Click sends to the server and
    ''' ValidateLicense saves to the REGISTRATION row, each trimmed first. licPbxMac is stored under
    ''' the PbxMac key.
    ''' </summary>
    Friend WithEvents licPbxMac As System.Windows.Forms.TextBox
    Friend WithEvents licAddress2 As System.Windows.Forms.TextBox
    Friend WithEvents licPostalcode As System.Windows.Forms.TextBox
    Friend WithEvents licProvince As System.Windows.Forms.TextBox
    Friend WithEvents licTown As System.Windows.Forms.TextBox

#Region "Licenses"
    ''' <summary>
    ''' Builds one row for grdLicenses from the page's entry for a license code. The cells are
    ''' description, licensed value, allocated count, expiry and a tick or cross for the stored
    ''' hash, and the row's Tag is the license sub-packet.
    ''' </summary>
    Public Function GetLicense(ByVal sLicense As String, ByVal xPage As dbPacket, ByVal xAllocs As dbPacketList) As DataGridViewRow
        ' A failing step is reported through DealError and Resume Next carries on with the next
        ' line, so the row is still built with whatever values were set before the failure.
        On Error GoTo ERROR_Renamed

        Dim gridRow As New DataGridViewRow
        Dim bValid As Boolean = False
        Dim sExpiry As String
        Dim sDesc As String
        Dim sValue As String
        Dim xPacket As dbPacket
        Dim iAllocatedCount As Integer

        xPacket = xPage.SubPacket("Licenses\" & sLicense, True)
        ' iAllocatedCount briefly holds the numeric value here and is reset before counting
        ' allocations. "032" gives 32, so sValue becomes "32". Text with no leading number gives
        ' 0, so sValue keeps the raw text.
        iAllocatedCount = Val(xPacket.Value("Value", 0))
        sValue = IIf(iAllocatedCount = 0, xPacket.Value("Value"), iAllocatedCount)

        ' Map license to description
        Select Case UCase(sLicense)
            Case "CLIENT" : sDesc = "Number of clients"
            Case "OUTLOOK" : sDesc = "Outlook integration"
            Case "PRESENCE" : sDesc = "Presence"
            Case "CRM" : sDesc = "CRM integration"
            Case "ADVANCED" : sDesc = "Advanced client"
            Case "OPERATOR" : sDesc = "Operator"
            Case "MOBILE" : sDesc = "Mobile clients"
            Case "SOFTPHONE" : sDesc = "Softphone"
            Case "VIRTUAL" : sDesc = "Virtual device"
            Case "OCS" : sDesc = "Remote Call Control"
            Case "DIRECTORY" : sDesc = "Active Directory integration"
            Case "CALENDAR" : sDesc = "Calendar integration"
            Case "MATCHING" : sDesc = "Call matching"
            Case "SDK" : sDesc = "Server Application license"
            Case "PXP" : sDesc = "Advanced PBX license"
            Case "PBX" : sDesc = "Additional PBX license"
            Case "ACD" : sDesc = "Call Center integration"
            Case "FED" : sDesc = "Federation"
            Case "TAPI" : sDesc = "TAPI monitor licenses"
            Case "ASSURANCE" : sDesc = "Software assurance"
            Case "TENANT" : sDesc = "Tenant licenses"
            Case "CHARTING" : sDesc = "Charting - HTML"
            Case "VERSION"
                sDesc = "Version"
                ' Inserts a dot after the first character, so "26" is shown as "2.6". This matches
                ' the two characters ValidateLicense stores for a code starting with "V".
                sValue = Mid(sValue, 1, 1) & "." & Mid(sValue, 2)
            Case Else
                ' An unrecognised code still yields a row, with empty text cells, the blank image
                ' and no Tag.
                gridRow.CreateCells(grdLicenses, "", "", "", "", My.Resources.Blank1)
                Return gridRow
        End Select

        ' Branding text under "LICENSE-<code>" replaces the built-in description when it is
        ' present.
        sDesc = GetBrandingText("LICENSE-" & sLicense, sDesc)

        ' The stored hash sits beside the license sub-packet, not inside it, under the same key
        ' ValidateLicense writes. It must equal the hash of the enterprise id, the value and the
        ' expiry joined with "/". Editing the value or the expiry without rehashing turns the tick
        ' into a cross.
        If xPage.Value("Licenses\" & sLicense & "Validation") = EncodeHash(gEnterpriseId & "/" & xPacket.Value("Value") & "/" & xPacket.Value("Expires")) Then bValid = True
        sExpiry = xPacket.Value("Expires")
        If Len(sExpiry) > 0 Then
            ' Expires is read as yyMMdd. The first two digits are added to 2000 for the year, and
            ' the next two pairs are the month and the day.
            Dim xDate As New Date(2000 + Val(Mid(sExpiry, 1, 2)), Val(Mid(sExpiry, 3, 2)), Val(Mid(sExpiry, 5, 2)))
            sExpiry = xDate.ToShortDateString
        End If

        ' The count is summed either from every tenant's "Allocated\<code>" value or from the
        ' allocation packets whose Code equals this license code exactly.
        iAllocatedCount = 0
        If gShowTenants Then
            For Each xClient As dbPacket In gTenants
                iAllocatedCount += Val(xClient.Value("Allocated\" & sLicense, Nothing))
            Next
        Else
            For Each xAlloc As dbPacket In xAllocs
                If sLicense = xAlloc.Value("Code") Then
                    iAllocatedCount += xAlloc.Value("Count", 0)
                End If
            Next
        End If

        If UCase(sLicense) = "PBX" Then
            ' For PBX the summed count is replaced by the number of sites minus one, floored at
            ' zero, so three sites give 2. For one specific partner id, both the value and the
            ' count are raised by one.
            iAllocatedCount = Math.Max(0, CountSites() - 1)
            If UCase(GetBrandingText("PartnerId", "")) = "SOLVIMEX" Then ' Solvimex partner
                sValue = Val(sValue) + 1
                iAllocatedCount += 1
            End If
        ElseIf UCase(sLicense) = "TENANT" Then
            ' For TENANT the allocated figure is the number of tenants, whatever the summed
            ' allocations were.
            iAllocatedCount = gTenants.Count
        End If

        ' These keys are written into the page's own sub-packet, which becomes the row's Tag.
        xPacket.Value("Type") = sLicense
        xPacket.Value("Name") = sDesc

        ' The allocated cell is blank only when the count is 0 and the value is empty. A value of
        ' "5" with nothing allocated shows "0".
        gridRow.CreateCells(grdLicenses, xPacket.Value("Name"), sValue, IIf(iAllocatedCount = 0 And Len(sValue) = 0, "", iAllocatedCount & ""), sExpiry, IIf(bValid, My.Resources.Tick16, My.Resources.Cross16))

        gridRow.Tag = xPacket
        Return gridRow

        ERROR_Renamed:
        DealError(Err.Description & "  @  GetLicense")
        Resume Next
    End Function


    ''' <summary>
    ''' Turns a 16-character unlock code into a license code, a three-character value and an expiry.
    ''' It then saves the form's registration details and the updated license set. It returns False
    ''' only when the decoded prefix is unrecognised, before anything is written.
    ''' </summary>
    Public Function ValidateLicense(ByVal sSerial As String, ByVal sUnlock As String) As Boolean
        On Error GoTo ERROR_Renamed

        Dim sCheck As String
        Dim sUnlocked As String
        Dim dExpiry As Date = Nothing
        Dim lExpiry As Integer
        Dim sExpiry As String = ""
        Dim sLicense As String
        Dim sValue As String
        Dim bytIV() As Byte = New [Byte](7) {}
        Dim msDecrypt As MemoryStream
        Dim csDecrypt As CryptoStream
        Dim bytInput() As Byte = New [Byte](7) {}
        Dim bytOutput() As Byte = New [Byte](7) {}
        Dim encRC2 As RC2
        Dim transformFinal As ICryptoTransform
        Dim Db As New dbValues

        ' This uses the same reduction of the enterprise id as LicenseWeb: hyphens are removed and
        ' the first 12 characters are upper-cased. Characters 3 to 10 become half of the
        ' decryption key.
        sCheck = UCase(Mid(Replace(gEnterpriseId, "-", ""), 1, 12))

        ' Unlocking a license for application server
        ' UCL - Client License
        ' MOB - Mobile Client License
        ' DIA - Diagnostics
        ' 0UT - Outlook Integration
        ' PRE - Presence Reporting License
        ' CRM - CRM Integration
        ' TAP - TAPI Integration
        ' MAT - Automatch
        ' S0F - Softphone Integration

        encRC2 = RC2.Create()

        ' Default expiry of one week
        lExpiry = DateDiff(DateInterval.Day, New Date(2000, 1, 1), Now) + 7
        ' Bytes 6 and 7 hold the expiry as days since the year-2000 epoch, high byte first. They
        ' are what the expiry is later read from, unless decryption overwrites them. For example,
        ' 9000 days gives 35 and 40.
        bytOutput(6) = Int(lExpiry / 256)
        bytOutput(7) = lExpiry Mod 256

        ' Each exact constant below maps to a fixed eight-character result: a three-letter code, a
        ' three-character value and two expiry characters.
        If sUnlock = "0101010101010101" Then
            ' Trial License
            lExpiry = DateDiff(DateInterval.Day, New Date(2000, 1, 1), Now) + 3
            ' ChrW places the high and low bytes of the day count into characters 7 and 8. A count
            ' of 9000 gives ChrW(35) and ChrW(40).
            sUnlocked = "UCL010" & ChrW(Int(lExpiry / 256)) & ChrW(lExpiry Mod 256)

        Else
            If sUnlock = "0202020202020202" Then
                ' Trial license
                lExpiry = DateDiff(DateInterval.Day, New Date(2000, 1, 1), Now) + 3
                sUnlocked = "TAP030" & ChrW(Int(lExpiry / 256)) & ChrW(lExpiry Mod 256)

            Else
                If sUnlock = "0101020203030404" Then
                    ' Trial License
                    lExpiry = DateDiff(DateInterval.Day, New Date(2000, 1, 1), Now) + 3
                    sUnlocked = "PRE030" & ChrW(Int(lExpiry / 256)) & ChrW(lExpiry Mod 256)

                Else
                    If sUnlock = "0303030303030303" Then
                        ' Trial license
                        lExpiry = DateDiff(DateInterval.Day, New Date(2000, 1, 1), Now) + 3
                        sUnlocked = "CRM030" & ChrW(Int(lExpiry / 256)) & ChrW(lExpiry Mod 256)
                    Else
                        If sUnlock = "0505050505050505" Then
                            'Trial license
                            lExpiry = DateDiff(DateInterval.Day, New Date(2000, 1, 1), Now) + 3
                            sUnlocked = "OPS002" & ChrW(Int(lExpiry / 256)) & ChrW(lExpiry Mod 256)
                        Else
                            If sUnlock = "0606060606060606" Then
                                'Trial License
                                lExpiry = DateDiff(DateInterval.Day, New Date(2000, 1, 1), Now) + 3
                                sUnlocked = "MOB005" & ChrW(Int(lExpiry / 256)) & ChrW(lExpiry Mod 256)
                            Else
                                If sUnlock = "0808080808080808" Then
                                    'Trial License
                                    lExpiry = DateDiff(DateInterval.Day, New Date(2000, 1, 1), Now) + 3
                                    sUnlocked = "MAT030" & ChrW(Int(lExpiry / 256)) & ChrW(lExpiry Mod 256)
                                Else
                                    If UCase(Mid(sUnlock, 1, 10)) = "TRIALTRIAL" Then
                                        'Trial license
                                        lExpiry = DateDiff(DateInterval.Day, New Date(2000, 1, 1), Now) + 7
                                        ' Characters 11 to 13 become the license code. Val reads
                                        ' the leading number in characters 14 to 16, and the
                                        ' result is left-padded to three digits, so "12x" becomes
                                        ' "012".
                                        sUnlocked = Mid(sUnlock, 11, 3) & Strings.Right("000" & Val(Mid(sUnlock, 14, 3)), 3) & ChrW(Int(lExpiry / 256)) & ChrW(lExpiry Mod 256)
                                    ElseIf sUnlock = "0001027200231172" Then
                                        sUnlocked = "UCL032" & vbNullChar & vbNullChar
                                    ElseIf sUnlock = "0023117200010272" Then
                                        sUnlocked = "OUT016" & vbNullChar & vbNullChar
                                    ElseIf sUnlock = "0001019400010194" Then
                                        sUnlocked = "DIA030" & vbNullChar & vbNullChar
                                    ElseIf sUnlock = "0094010100940101" Then
                                        sUnlocked = "PRE030" & vbNullChar & vbNullChar
                                    ElseIf sUnlock = "0020109500190599" Then
                                        sUnlocked = "CRM016" & vbNullChar & vbNullChar
                                    ElseIf sUnlock = "0019059900201095" Then
                                        sUnlocked = "OCS001" & vbNullChar & vbNullChar
                                    ElseIf sUnlock = "0024081100240811" Then
                                        sUnlocked = "OPS030" & vbNullChar & vbNullChar
                                    ElseIf sUnlock = "0011082400110824" Then
                                        sUnlocked = "MOB030" & vbNullChar & vbNullChar
                                    ElseIf sUnlock = "0028081100280811" Then
                                        sUnlocked = "MAT001" & vbNullChar & vbNullChar
                                    ElseIf sUnlock = "0040584000405840" Then
                                        sUnlocked = "SDK001" & vbNullChar & vbNullChar
                                    ElseIf sUnlock = "0034688600346886" Then
                                        sUnlocked = "ACD001" & vbNullChar & vbNullChar
                                    ElseIf sUnlock = "TAPTEPTIPTOPTUP0" Then
                                        sUnlocked = "TAP032" & vbNullChar & vbNullChar
                                    Else
                                        ' Use the enterprise id to verify
                                        encRC2.KeySize = 128
                                        encRC2.Padding = PaddingMode.None
                                        ' The 16 ASCII characters give the 128-bit key. The first
                                        ' half is the serial, padded with "0" to eight characters
                                        ' ("ABC" becomes "ABC00000"), and the second half is taken
                                        ' from sCheck. Padding is None because exactly one
                                        ' eight-byte block is decrypted, and bytIV is used as
                                        ' allocated.
                                        encRC2.Key = System.Text.Encoding.ASCII.GetBytes(Mid(sSerial & "0000", 1, 8) & Mid(sCheck, 3, 8))
                                        encRC2.IV = bytIV
                                        transformFinal = encRC2.CreateDecryptor()

                                        ' Decrypt the unlock string to get the other details
                                        Dim i As Integer
                                        For i = 0 To 7
                                            ' Each pair of hex characters becomes one input byte,
                                            ' so all 16 characters are consumed.
                                            bytInput(i) = Byte.Parse(Mid(sUnlock, i * 2 + 1, 2), System.Globalization.NumberStyles.HexNumber)
                                        Next

                                        msDecrypt = New MemoryStream(bytInput)
                                        csDecrypt = New CryptoStream(msDecrypt, transformFinal, CryptoStreamMode.Read)

                                        ' Read from the decrypting stream
                                        csDecrypt.Read(bytOutput, 0, 8)
                                        csDecrypt.FlushFinalBlock()
                                        ' The eight decrypted bytes are read with the same layout
                                        ' as the fixed results: code, value, then the expiry in
                                        ' bytes 6 and 7.
                                        sUnlocked = System.Text.Encoding.Default.GetString(bytOutput)
                                    End If
                                End If
                            End If
                        End If
                    End If
                End If
            End If
        End If

        ' Characters 4 to 6 are the value that GetLicense displays.
        sValue = Mid(sUnlocked, 4, 3)

        lExpiry = AscW(Mid(sUnlocked, 7, 1) & Chr(0)) * 256 + AscW(Mid(sUnlocked, 8, 1) & Chr(5))

        ' Now get the expiry date from the corresponding source if it exists
        lExpiry = bytOutput(6) * 256 + bytOutput(7)

        ' The three-letter prefix selects the license name, and some spellings with a zero in
        ' place of the letter O map to the same name.
        Select Case Mid(sUnlocked, 1, 3)
            Case "UCL" : sLicense = "CLIENT"
            Case "TAP" : sLicense = "TAPI"
            Case "MAT" : sLicense = "MATCHING"
            Case "0UT", "OUT" : sLicense = "OUTLOOK"
            Case "IMP" : sLicense = "IMPORT"
            Case "0CS", "OCS" : sLicense = "OCS"
            Case "AD" : sLicense = "AD"
            Case "PRE" : sLicense = "PRESENCE"
            Case "OPS", "0PS" : sLicense = "OPERATOR"
            Case "ADV" : sLicense = "ADVANCED"
            Case "MOB", "M0B" : sLicense = "MOBILE"
            Case "CRM", "SDK", "ACD", "PXP", "PBX", "FED" : sLicense = Mid(sUnlocked, 1, 3)
            Case "CAL" : sLicense = "CALENDAR"
            Case "DIR" : sLicense = "DIRECTORY"
            Case "ASS" : sLicense = "ASSURANCE"
            Case "TEN" : sLicense = "TENANT"
            Case "VIR" : sLicense = "VIRTUAL"
            Case "SOF", "S0F" : sLicense = "SOFTPHONE"
            Case "CHA" : sLicense = "CHARTING"
            Case Else
                ' Any other prefix starting with "V" is taken as a version, with characters 2 and
                ' 3 as its value.
                If Strings.Left(sUnlocked, 1) = "V" Then
                    sValue = Mid(sUnlocked, 2, 2)
                    sLicense = "VERSION"
                Else
                    Return False
                End If
        End Select

        ' A day count of zero means no expiry, so sExpiry stays empty and GetLicense leaves the
        ' expiry cell blank.
        If lExpiry <> 0 Then
            dExpiry = DateAdd(DateInterval.Day, lExpiry, New Date(2000, 1, 1))
        End If

        ' The registration row takes the details from the form's controls and the serial from the
        ' parameter.
        With Db
            .Value("Customer") = Trim(licCustomer.Text)
            .Value("Address") = Trim(licAddress.Text)
            .Value("Address2") = Trim(licAddress2.Text)
            .Value("Town") = Trim(licTown.Text)
            .Value("Province") = Trim(licProvince.Text)
            .Value("PostalCode") = Trim(licPostalcode.Text)
            .Value("Contact") = Trim(licContact.Text)
            .Value("Country") = Trim(licCountry.Tag)
            .Value("Email") = Trim(licEmail.Text)
            .Value("Telephone") = Trim(licTelephone.Text)
            .Value("Maintainer") = Trim(licMaintName.Text)
            .Value("PbxMac") = Trim(licPbxMac.Text)
            .Value("Serial") = Trim(sSerial)

            If dExpiry <> Nothing Then
                ' yyMMdd is the format GetLicense parses back into a date.
                sExpiry = Format(dExpiry, "yyMMdd")
            End If
        End With

        gSession.dbSet("SYSTEMPAGE", New dbFilter("ID=REGISTRATION"), Db, New dbOptions("CanCreate"))

        ' The license set is created on first use and then accumulates one entry per validated
        ' code.
        If gLicenses Is Nothing Then
            gLicenses = New dbPacket("Values")
        End If

        With gLicenses
            .Value("Licenses\" & sLicense & "\Value") = sValue
            .Value("Licenses\" & sLicense & "\Expires") = sExpiry
            ' This writes the hash that GetLicense compares against, built from the same
            ' enterprise id, value and expiry.
            .Value("Licenses\" & sLicense & "Validation") = EncodeHash(gEnterpriseId & "/" & sValue & "/" & sExpiry)
        End With

        ' The whole license set is saved as XML in the LICENSE row, the row that licRelease_Click
        ' deletes.
        gSession.dbSet("SYSTEMPAGE", New dbFilter("ID=LICENSE"), gLicenses.XmlElement(""), New dbOptions("CanCreate"))
        Return True

        ERROR_Renamed:
        DealError(Err.Description & "  @  ValidateLicense")
        Resume Next
    End Function
#End Region
End Class
