Imports System.Security.Cryptography

''' <summary>
''' Checks server licenses in two ways. VerifyLicense tests an RSA SHA-512 signature over a licenses
''' XML element against an embedded public key. ValidateLicense turns a 16-character unlock code
''' into an 8-character string: a 3-letter feature code, a 3-character value and two day-count
''' characters. It gets this string from fixed codes, a TRIALTRIAL format, or RC2 decryption keyed
''' from the serial and enterprise id. It then records the feature's type, name, value, expiry and a
''' hash in the shared gLicenses packet, and sets IsRental when an expiry applies. Both methods log
''' errors through DealErrorSvr with the method name and then resume at the next statement.
''' </summary>
Module basLicensing

    ''' <summary>
    ''' ValidateLicense sets this to True whenever an entry gets an expiry date, and nothing in this
    ''' module sets it back to False.
    ''' </summary>
    Public IsRental As Boolean = False

    ''' <summary>
    ''' The "signature" value holds Base64 text. It must be an RSA signature with SHA-512 over the
    ''' UTF-8 bytes of the licenses element's OuterXml, so any change to that XML text, even
    ''' whitespace, changes the bytes that are checked.
    ''' </summary>
    Public Function VerifyLicense(xLicense As dbPacket) As Boolean
        On Error GoTo L0
        GoTo L1
L0:
        DealErrorSvr(Err.Description & "  @  VerifyLicense")
        Resume Next
L1:

        Dim RSAKeyInfo As [String]
        RSAKeyInfo = "<RSAKeyValue><Modulus>0GEio6vSqt8mtp/NzlxA5KmGdTU+FW1Ih9QFNNunh3chfVch3lsZbqxhhV40Ul5af9SliPiuZ83sfOM87Pb/7VXIyQVc+tqGNgtiTuxPM5+952xvrrzNv1EOYTTu3KwndoLssEZuFIBNNJ8/anRnUTAwNJ/pmrlJU0u02EXRXl4jGSLJeecZfm5LezxE9Q/JC2YLMnvkH7D2IsGd2hZQflpyeT+6KBI0wonGd5lVUN99dUYwLyXuJ9AnFJohVjAhJUiIXvzQHwf1kKzfLcq4HED8rqJk3WqDNG0q8SE3UDqsrMoaSMEcSePAxCfZ/J6Oiii+BwfE0s/xNEN/JbzEOw==</Modulus><Exponent>AQAB</Exponent></RSAKeyValue>"

        Dim RSAprovider As New RSACryptoServiceProvider(2048)

        Using RSAprovider

            ' Loads the embedded public key (modulus and exponent only) in place of the generated
            ' 2048-bit pair, so this provider can verify signatures but not sign.
            RSAprovider.FromXmlString(RSAKeyInfo)
            Return RSAprovider.VerifyData(New System.Text.UTF8Encoding().GetBytes(xLicense("licenses", False).OuterXml), CryptoConfig.MapNameToOID("SHA512"), Convert.FromBase64String(xLicense.Value("signature", Nothing)))

        End Using

        ' Reached only when the verification line raises an error and the handler resumes past it.
        Return False

    End Function

    Public Function ValidateLicense(sSerial As String, sUnlock As String) As Boolean
        On Error GoTo L0
        GoTo L1
L0:
        DealErrorSvr(Err.Description & "  @  ValidateLicense")
        Resume Next
L1:

        Dim bIn() As Byte       ' 8 bytes from unlock code (In Hex) trials 0101010101010101
        Dim bInit() As Byte    ' Initialization vector
        Dim bdata() As Byte      ' Decrypted Data
        Dim ParseUnlock As String
        Dim ParseDate As String = ""
        Dim ParseName As String
        Dim ParseValue As String
        Dim ParseExpires As Date = Nothing
        Dim DaysCode As Integer
        ' Takes the enterprise id without hyphens, keeps the first 12 characters and uppercases
        ' them. Characters 3 to 10 of this value form the second half of the RC2 key.
        Dim SerialNumber As String = UCase(Mid(Replace(Database.gEnterpriseId, "-", ""), 1, 12)) ' Always uppercase!

        Dim msDecrypt As IO.MemoryStream
        Dim csDecrypt As CryptoStream
        Dim xValues As New dbValues
        Dim MyRC2 As RC2

        MyRC2 = RC2.Create()
        ReDim bIn(7), bInit(7), bdata(7)
        ' Default day count, today plus 7, split into high and low bytes. For example, 2000 days
        ' after 1 Jan 2000 gives 2007, so bdata(6) = Int(2007/256) = 7 and bdata(7) = 2007 Mod 256
        ' = 215.
        DaysCode = DateDiff(DateInterval.Day, #1/1/2000#, Now) + 7
        bdata(6) = Int(DaysCode / 256)
        bdata(7) = DaysCode Mod 256

        ' Fixed trial codes build the parse string directly, with characters 7 and 8 holding today
        ' plus 3 as high and low character codes.
        If sUnlock = "0101010101010101" Then
            DaysCode = DateDiff(DateInterval.Day, #1/1/2000#, Now) + 3
            ParseUnlock = "UCL010" & ChrW(Int(DaysCode / 256)) & ChrW(DaysCode Mod 256)
        ElseIf sUnlock = "0202020202020202" Then
            DaysCode = DateDiff(DateInterval.Day, #1/1/2000#, Now) + 3
            ParseUnlock = "TAP030" & ChrW(Int(DaysCode / 256)) & ChrW(DaysCode Mod 256)
        ElseIf sUnlock = "0101020203030404" Then
            DaysCode = DateDiff(DateInterval.Day, #1/1/2000#, Now) + 3
            ParseUnlock = "PRE030" & ChrW(Int(DaysCode / 256)) & ChrW(DaysCode Mod 256)
        ElseIf sUnlock = "0303030303030303" Then
            DaysCode = DateDiff(DateInterval.Day, #1/1/2000#, Now) + 3
            ParseUnlock = "CRM030" & ChrW(Int(DaysCode / 256)) & ChrW(DaysCode Mod 256)
        ElseIf sUnlock = "0505050505050505" Then
            DaysCode = DateDiff(DateInterval.Day, #1/1/2000#, Now) + 3
            ParseUnlock = "OPS002" & ChrW(Int(DaysCode / 256)) & ChrW(DaysCode Mod 256)
        ElseIf sUnlock = "0606060606060606" Then
            DaysCode = DateDiff(DateInterval.Day, #1/1/2000#, Now) + 3
            ParseUnlock = "MOB005" & ChrW(Int(DaysCode / 256)) & ChrW(DaysCode Mod 256)
        ElseIf sUnlock = "0808080808080808" Then
            DaysCode = DateDiff(DateInterval.Day, #1/1/2000#, Now) + 3
            ParseUnlock = "MAT030" & ChrW(Int(DaysCode / 256)) & ChrW(DaysCode Mod 256)
        ElseIf UCase(Mid(sUnlock, 1, 10)) = "TRIALTRIAL" Then ' New trial format
            ' Name of license in characters 11,12,13, number of a specific license in characters 14,15,16
            DaysCode = DateDiff(DateInterval.Day, #1/1/2000#, Now) + 7
            ' Example: "TRIALTRIALCRM5" gives Mid(11,3) = "CRM" and Val("5") = 5, which is padded
            ' to "005", so the result is "CRM005" plus the day characters.
            ParseUnlock = Mid(sUnlock, 11, 3) & Right("000" & Val(Mid(sUnlock, 14, 3)), 3) & ChrW(Int(DaysCode / 256)) & ChrW(DaysCode Mod 256)
        ElseIf sUnlock = "0001027200231172" Then
            ' Fixed permanent codes end in two zero characters, meaning a day count of zero.
            ParseUnlock = "UCL032" & ChrW(0) & ChrW(0)
        ElseIf sUnlock = "0023117200010272" Then
            ParseUnlock = "OUT016" & ChrW(0) & ChrW(0)
        ElseIf sUnlock = "0001019400010194" Then
            ParseUnlock = "DIA030" & ChrW(0) & ChrW(0)
        ElseIf sUnlock = "0094010100940101" Then
            ParseUnlock = "PRE030" & ChrW(0) & ChrW(0)
        ElseIf sUnlock = "0020109500190599" Then
            ParseUnlock = "CRM016" & ChrW(0) & ChrW(0)
        ElseIf sUnlock = "0019059900201095" Then
            ParseUnlock = "OCS001" & ChrW(0) & ChrW(0)
        ElseIf sUnlock = "0024081100240811" Then
            ParseUnlock = "OPS030" & ChrW(0) & ChrW(0)
        ElseIf sUnlock = "0011082400110824" Then
            ParseUnlock = "MOB030" & ChrW(0) & ChrW(0)
        ElseIf sUnlock = "0028081100280811" Then
            ParseUnlock = "MAT001" & ChrW(0) & ChrW(0)
        ElseIf sUnlock = "0040584000405840" Then
            ParseUnlock = "SDK001" & ChrW(0) & ChrW(0)
        ElseIf sUnlock = "0034688600346886" Then
            ParseUnlock = "ACD001" & ChrW(0) & ChrW(0)
        ElseIf sUnlock = "TAPTEPTIPTOPTUP0" Then
            ParseUnlock = "TAP032" & ChrW(0) & ChrW(0)
        Else
            ' The key is 16 ASCII bytes: the serial padded with "0000" and cut to 8 characters,
            ' then 8 characters of SerialNumber. With a zero IV and no padding, the data must be
            ' exactly one 8-byte block.
            With MyRC2
                .KeySize = 128
                .Padding = PaddingMode.None
                .Key = System.Text.Encoding.ASCII.GetBytes(Mid(sSerial & "0000", 1, 8) & Mid(SerialNumber, 3, 8))
                .IV = bInit
                Dim ICT As System.Security.Cryptography.ICryptoTransform
                ICT = .CreateDecryptor

                Dim X As Integer
                For X = 0 To 7
                    ' Each pair of hex digits becomes one byte, so sUnlock must hold 16 hex
                    ' digits.
                    bIn(X) = Byte.Parse(Mid(sUnlock, X * 2 + 1, 2), Globalization.NumberStyles.HexNumber)   ' Gets 1 byte from hex coded two "nibble" string
                Next
                msDecrypt = New IO.MemoryStream(bIn)
                csDecrypt = New CryptoStream(msDecrypt, ICT, CryptoStreamMode.Read)
                ' Decrypts the single block into bdata, overwriting the default day bytes set
                ' above.
                csDecrypt.Read(bdata, 0, 8)
                csDecrypt.FlushFinalBlock()
                ' Decodes the 8 bytes with the system default code page into the parse string.
                ParseUnlock = System.Text.Encoding.Default.GetString(bdata)
            End With
        End If

        ' The value is characters 4 to 6, for example "030" from "CRM030".
        ParseValue = Mid(ParseUnlock, 4, 3)

        DaysCode = AscW(Mid(ParseUnlock, 7, 1) & Chr(0)) * 256 + AscW(Mid(ParseUnlock, 8, 1) & Chr(5))
        ' Expiry comes from bdata bytes 6 and 7. On the RC2 path these are the decrypted bytes; on
        ' every other path they still hold the today-plus-7 count set above.
        DaysCode = bdata(6) * 256 + bdata(7)
        ParseName = ""
        ' Maps the prefix to the key used in gLicenses and to a display name. Some cases also
        ' accept the digit zero in place of the letter O.
        Select Case Mid(ParseUnlock, 1, 3)
            Case "UCL" : ParseUnlock = "CLIENT" : ParseName = "Number of clients"
            Case "TAP" : ParseUnlock = "TAPI" : ParseName = "TAPI monitor licenses"
            Case "MAT" : ParseUnlock = "MATCHING" : ParseName = "Call matching"
            Case "0UT", "OUT" : ParseUnlock = "OUTLOOK" : ParseName = "Outlook integration"
            Case "IMP" : ParseUnlock = "IMPORT" : ParseName = ""
            Case "0CS", "OCS" : ParseUnlock = "OCS" : ParseName = "Remote Call Control"
            Case "AD" : ParseUnlock = "AD" : ParseName = ""
            Case "PRE" : ParseUnlock = "PRESENCE" : ParseName = "Presence"
            Case "OPS", "0PS" : ParseUnlock = "OPERATOR" : ParseName = "Operator"
            Case "ADV" : ParseUnlock = "ADVANCED" : ParseName = "Advanced client"
            Case "MOB", "M0B" : ParseUnlock = "MOBILE" : ParseName = "Mobile clients"
            Case "CRM" : ParseUnlock = "CRM" : ParseName = "CRM integration"
            Case "SDK" : ParseUnlock = "SDK" : ParseName = "Server Application license"
            Case "ACD" : ParseUnlock = "ACD" : ParseName = "Call Center integration"
            Case "PXP" : ParseUnlock = "PXP" : ParseName = "Advanced PBX license"
            Case "PBX" : ParseUnlock = "PBX" : ParseName = "Additional PBX license"
            Case "FED" : ParseUnlock = "FED" : ParseName = "Federation"
            Case "CAL" : ParseUnlock = "CALENDAR" : ParseName = "Calendar integration"
            Case "DIR" : ParseUnlock = "DIRECTORY" : ParseName = "Active Directory integration"
            Case "ASS" : ParseUnlock = "ASSURANCE" : ParseName = "Software assurance"
            Case "TEN" : ParseUnlock = "TENANT" : ParseName = "Tenant licenses"
            Case "VIR" : ParseUnlock = "VIRTUAL" : ParseName = "Virtual device"
            Case "SOF", "S0F" : ParseUnlock = "SOFTPHONE" : ParseName = "Softphone"
            Case "CHA" : ParseUnlock = "CHARTING" : ParseName = "Charting - HTML"
            Case Else
                ' For a prefix starting with V, characters 2 and 3 become the version value, for
                ' example "12" from "V12".
                If Left(ParseUnlock, 1) = "V" Then
                    ParseValue = Mid(ParseUnlock, 2, 2)
                    ParseUnlock = "VERSION" : ParseName = "Version"
                Else
                    Return False 'Failed
                End If
        End Select

        ' A zero count leaves ParseExpires unset, which means no expiry. A count of 7 gives 8 Jan
        ' 2000.
        If DaysCode <> 0 Then ParseExpires = DateAdd(DateInterval.Day, DaysCode, #1/1/2000#)

        ' Comparing a Date with Nothing compares it with the default date, so this is true only
        ' when a day count was applied.
        If ParseExpires <> Nothing Then
            ' For example, 8 Jan 2000 is stored as "000108".
            ParseDate = Format(ParseExpires, "yyMMdd")
            IsRental = True
        End If

        ' Created on first use. A later call for the same feature overwrites that feature's
        ' entries.
        If gLicenses Is Nothing Then gLicenses = New dbPacket("Values")
        gLicenses.Value(ParseUnlock & "\Type", Nothing) = ParseUnlock
        gLicenses.Value(ParseUnlock & "\Name", Nothing) = ParseName
        gLicenses.Value(ParseUnlock & "\Value", Nothing) = ParseValue ' Optional access to value from feature validation
        gLicenses.Value(ParseUnlock & "\Expires", Nothing) = ParseDate
        ' Stores a hash of the enterprise id, value and expiry string, linking this entry to this
        ' enterprise.
        gLicenses.Value(ParseUnlock & "Validation", Nothing) = Common.EncodeHash(Database.gEnterpriseId & "/" & ParseValue & "/" & ParseDate)

        Return True   ' Success
    End Function

End Module
