' Normalizes dialed telephone numbers and resolves them to country, area, special-service and
' time-zone details from a local OLE DB database, returning the results as dbPacket trees.
' InitializeLocation opens gLocConn lazily. AddLocation builds home-location packets and caches
' them in gLocations, and GetLocation reads the caller's access codes and number format from them.
' GetLocation strips access prefixes and finds the longest matching area or country code through
' GetLocationRes, or a special number through GetSpecialRes. It then fills the format's
' placeholders to produce DisplayTel and Tel. FixInternational uses the same lookup to rewrite a
' number into "+country" form, and every routine reports errors through Common.DealError and
' resumes at the next statement.
Imports System.Data.OleDb

Module Areas
    ''' <summary>
    ''' Shared by all queries; stays Nothing until InitializeLocation opens the database file, and
    ''' is reset to Nothing when the open does not reach the Open state.
    ''' </summary>
    Public gLocConn As OleDbConnection = Nothing
    ''' <summary>
    ''' Cache of home-location packets, one sub-packet per id named "Loc" &amp; id, filled by
    ''' AddLocation; GetLocation with id -1 takes its first entry.
    ''' </summary>
    Public gLocations As New dbPacket
    ''' <summary>
    ''' Set to the first nonzero id that AddLocation loads with a working connection; later calls
    ''' leave it unchanged.
    ''' </summary>
    Public gFirstAreaId As Long = 0
    ''' <summary>
    ''' Resolves sTel relative to home location iLocationId and returns a "Location" packet holding
    ''' Tel, DisplayTel, Valid, DisplayName and the appended Country, Area and TimeZone packets;
    ''' sTel itself is rewritten to the final digits. bCleanCalled lets a short local number with no
    ''' special-code match still be attached to the home area.
    ''' </summary>
    Public Function GetLocation(ByRef sTel As String, ByVal iLocationId As Integer, ByVal bCleanCalled As Boolean) As dbPacket
        On Error GoTo Err_

        Dim oRS As OleDbDataReader
        Dim sCode As String
        Dim sFormat As String = ""
        Dim sName As String = ""
        Dim sDisplayTel As String = ""
        Dim sNewTel As String
        Dim i, iRemainderMin, RemainderMax, Addition As Integer
        Dim lTimeZoneId As Long
        Dim lTimeZoneId2 As Long
        Dim p As dbPacket
        Dim sStdAccess As String
        Dim sIntlAccess As String
        Dim Country As dbPacket
        Dim Area As dbPacket
        Dim Location As dbPacket
        Dim DisplayName As String = ""
        Dim CountryChanged As Boolean
        Dim TimeZone As dbPacket
        Dim TimeZone2 As dbPacket
        Dim Prefix As dbPacket

        ' Id -1 takes the first cached location; other ids are loaded on demand when missing or
        ' not valid, and ids of zero or below fall back to an empty packet, so access codes and
        ' format come out empty.
        If iLocationId = -1 Then
            Prefix = gLocations.Item(1)
        Else
            Prefix = gLocations.Item("Loc" & iLocationId, False)
        End If

        If Prefix Is Nothing OrElse Prefix.Valid = False Then
            If iLocationId <= 0 Then
                Prefix = New dbPacket
            Else
                Prefix = AddLocation(iLocationId)
            End If
        End If

        ' Country and Area below are taken from this clone, and Country is overwritten when the
        ' number resolves to another country.
        Prefix = Prefix.Clone

        sIntlAccess = Prefix.Value("Country\InternationalAccess")
        sStdAccess = Prefix.Value("Country\StdAccess")
        sName = ""
        sDisplayTel = ""

        p = New dbPacket("Location")

        Country = Prefix.Item("Country", False)
        Area = Prefix.Item("Area", False)
        ' Format letters: C is the country code, S the standard (trunk) access, A the area code
        ' and N one subscriber digit. A format without C gets one in front so a foreign country
        ' code has a place.
        sFormat = Country.Value("Format")
        If Len(sFormat) = 0 Then
            sFormat = "C (SA) NNN N"
        ElseIf InStr(sFormat, "C") = 0 Then
            sFormat = "C " & sFormat
        End If

        ' A leading "+" becomes the home international access code so both spellings follow the
        ' same path below.
        If Left(sTel, 1) = "+" Then
            sTel = sIntlAccess & Mid(sTel, 2)
        End If
        ' With access code "011", an 11-digit number starting with 1 loses the 1, for example
        ' "12125550100" becomes "2125550100", and is then handled as a domestic number.
        If sIntlAccess = "011" AndAlso Left(sTel, 1) = "1" AndAlso Len(sTel) = 11 Then
            sTel = Mid(sTel, 2)
        End If
        If Prefix.Value("Country\Code") = "52" Then
            If Left(sTel, 2) = "01" Then
                sTel = Mid(sTel, 3)
            End If
        End If

        sNewTel = Common.DigitsOnly(sTel)
        If Left(sTel, 1) = "+" Then
            sNewTel = "+" & sNewTel
        End If
        ' Provisional value; it is replaced at the end by digits derived from DisplayTel.
        p.Value("Tel") = sNewTel

        ' International form: after the access code the digits begin with a country code, which
        ' GetLocationRes matches by longest prefix.
        If Left(sNewTel, Len(sIntlAccess)) = sIntlAccess And Len(sIntlAccess) > 0 Then
            sNewTel = Mid(sNewTel, Len(sIntlAccess) + 1)
            oRS = GetLocationRes(sNewTel)
        Else
            ' When sStdAccess is empty this test is true for every number.
            If Left(sNewTel, Len(sStdAccess)) = sStdAccess Then
                ' With no trunk prefix, a number no longer than the country's RemainderMax is
                ' treated as local and goes to the special/area check.
                If Len(sStdAccess) = 0 And Len(sNewTel) <= Country.Value("RemainderMax", 0) Then
                    GoTo l1
                End If
                If Left(sNewTel, Len(sStdAccess)) = sStdAccess Then
                    sNewTel = Mid(sNewTel, Len(sStdAccess) + 1)
                End If
                ' National form: the trunk prefix is swapped for the home country code, so with
                ' code 44 and access "0", "02012345678" becomes "442012345678" and takes the
                ' international lookup.
                sNewTel = Country.Value("Code") & sNewTel
                oRS = GetLocationRes(sNewTel)
                GoTo Done
            End If
l1:
            ' Local form: first try a special code of the home country by longest prefix; only
            ' without one is the number treated as a subscriber number in the home area.
            oRS = GetSpecialRes(sNewTel, Country.Value("Id", 0))
            If oRS Is Nothing OrElse oRS.HasRows = False Then
                iRemainderMin = Area.Value("RemainderMin", 0)
                RemainderMax = Area.Value("RemainderMax", 0)
                ' Fewer digits than the home area's RemainderMin means an incomplete number; it is
                ' marked invalid and no area details are added.
                If iRemainderMin > 0 And Len(sNewTel) < iRemainderMin Then
                    p.Value("Valid", True) = "0"
                    If oRS IsNot Nothing Then
                        oRS.Close()
                        oRS = Nothing
                    End If
                ElseIf bCleanCalled = True Then
                    If RemainderMax > 0 And Len(sNewTel) > RemainderMax Then
                        p.Value("Valid", True) = "0"
                    Else
                        p.Value("Valid") = "1"
                    End If
                    p.Append(Area.Clone)
                    p.Value("DisplayName") = Area.Value("Name")
                    p.Value("Valid") = "1"
                    oRS = GetLocationRes(Area.Value("Code"))
                    ' Country 86 numbers starting with 1 are looked up nationally with 86
                    ' prepended instead of under the home area.
                    If Country.Value("Code") = "86" AndAlso Left(sNewTel, 1) = "1" Then
                        sNewTel = "86" & sNewTel
                        If oRS IsNot Nothing Then
                            oRS.Close()
                        End If
                        oRS = GetLocationRes(sNewTel)
                    Else
                        ' Otherwise the home area code goes in front of the subscriber digits;
                        ' with Digits set, only country code length plus Digits characters of it
                        ' are used, so Code "861012" with country "86" and Digits 2 gives "8610".
                        If Area.Value("Digits", 0) = 0 Then
                            sNewTel = Area.Value("Code") & sNewTel
                        Else
                            sNewTel = Left(Area.Value("Code"), Len(Country.Value("Code")) + Area.Value("Digits", 0)) & sNewTel
                        End If
                    End If
                End If
            Else
                ' A special-code match takes its Name, and its own Format becomes DisplayTel. The
                ' reader is closed and set to Nothing, so the Done block is skipped and only the N
                ' placeholders get filled.
                p.Value("DisplayName") = oRS("Name")
                sFormat = oRS("Format") & ""
                sDisplayTel = sFormat
                p.Value("NonGeographic") = "1"
                p.Value("Valid") = "1"
                Area = New dbPacket("Area")
                If oRS IsNot Nothing Then
                    oRS.Close()
                    oRS = Nothing
                End If
            End If
        End If
Done:
        ' Reached with a reader positioned either on the best matching Area row or on a
        ' Country-only row whose Code is blank and Id is 0.
        If oRS IsNot Nothing AndAlso oRS.HasRows = True Then
            ' A country code that differs from the home one marks a foreign number: Country takes
            ' the foreign Id, Name and Code, and later the format shows "+code" without the trunk
            ' prefix.
            If Len(oRS("CCode")) > 0 And oRS("CCode") <> Val(Country.Value("Code")) Then
                CountryChanged = True
                Country.Value("Id") = oRS("CId")
                Country.Value("Name") = Trim(oRS("CName"))
                Country.Value("Code") = oRS("CCode")
            End If

            ' Country-level limits and time zones act as defaults that the area row may override
            ' below; read errors here are ignored.
            On Error Resume Next
            iRemainderMin = Val(oRS("CRemainderMin") & "")
            RemainderMax = Val(oRS("CRemainderMax") & "")
            lTimeZoneId = Val(oRS("CTimeZoneId") & "")
            lTimeZoneId2 = Val(oRS("CTimeZoneId2") & "")
            On Error GoTo Err_

            If Len(oRS("Code") & "") > 0 Then
                ' sCode is the area code without its country code, so Code "4420" with CCode "44"
                ' gives "20".
                sCode = Mid(oRS("Code"), Len(oRS("CCode")) + 1)
                Select Case oRS("Code")
                    Case "4420" : sFormat = Replace(sFormat, "A-NNN-", "A-NNNN-")
                End Select
                ' Digits fixes how many digits after the country code form the displayed area
                ' code. Longer codes are cut and their excess digits stay in the subscriber part.
                ' Shorter ones borrow digits from it: Code "4420" with Digits 3 turns
                ' "44207946..." into sCode "207" and subscriber "946...".
                If Val(oRS("Digits") & "") > 0 Then
                    If Len(sCode) > Val(oRS("Digits") & "") Then
                        sNewTel = Mid(sNewTel, Len(oRS("CCode")) + Val(oRS("Digits") & "") + 1)
                        sCode = Left(sCode, oRS("Digits"))
                    Else
                        sNewTel = Mid(sNewTel, Len(oRS("Code")) + 1)
                        Addition = Val(oRS("Digits") & "") - Len(sCode)
                        sCode = sCode & Left(sNewTel, Addition)
                        sNewTel = Mid(sNewTel, Addition + 1)
                    End If
                Else
                    sNewTel = Mid(sNewTel, Len(oRS("Code")) + 1)
                End If
                ' Names follow the home country's language. A record in another language uses
                ' Name, and DisplayName becomes the translated country name. Otherwise LocalName
                ' is used, falling back to Name, together with the country's local name.
                If oRS("LanguageCode") <> Country.Value("LanguageCode", "??") Then
                    sName = Trim(oRS("Name") & "")
                    DisplayName = QT("Location:" & oRS("CName"))
                Else
                    sName = Trim(oRS("LocalName") & "")
                    If Len(sName) = 0 Then
                        sName = Trim(oRS("Name") & "")
                    End If
                    DisplayName = oRS("CLocalName")
                End If

                ' The area is rebuilt from the matched row with the trimmed sCode, replacing the
                ' home area taken from Prefix.
                Area = New dbPacket("Area")
                Area.Value("Id") = oRS("Id")
                Area.Value("Code") = sCode
                Area.Value("Name") = sName
                Area.Value("LocalName") = oRS("LocalName")
                Area.Value("TimeZoneId") = oRS("TimeZoneId")
                Area.Value("Mobile") = oRS("Mobile")
                Area.Value("NonGeographic") = oRS("NonGeographic")
                Area.Value("RemainderMin") = oRS("RemainderMin")
                Area.Value("RemainderMax") = oRS("RemainderMax")
                Area.Value("Latitude") = oRS("Latitude")
                Area.Value("Longitude") = oRS("Longitude")

                p.Value("Mobile") = oRS("Mobile") & ""
                p.Value("NonGeographic") = oRS("NonGeographic") & ""

                ' Area limits and time zone replace the country ones only when positive; an area
                ' time zone also clears the second country time zone.
                On Error Resume Next
                If Val(oRS("RemainderMin") & "") > 0 Then
                    iRemainderMin = oRS("RemainderMin")
                End If
                If Val(oRS("RemainderMax") & "") > 0 Then
                    RemainderMax = oRS("RemainderMax")
                End If
                If Val(oRS("TimeZoneID") & "") > 0 Then
                    lTimeZoneId = oRS("TimeZoneId")
                    lTimeZoneId2 = 0
                End If
                On Error GoTo Err_

                ' Valid becomes 0 when the remaining digits fall outside
                ' RemainderMin..RemainderMax; a bound of zero is not checked.
                If iRemainderMin > 0 And Len(sNewTel) < iRemainderMin Then
                    p.Value("Valid", True) = "0"
                ElseIf RemainderMax > 0 And Len(sNewTel) > RemainderMax Then
                    p.Value("Valid", True) = "0"
                Else
                    p.Value("Valid") = "1"
                End If
            Else
                ' Only a country matched, so the number is invalid, the area is empty, and "A-"
                ' loses its hyphen because the area code will be blank.
                p.Value("Valid", True) = "0"
                Area = New dbPacket("Area")
                sFormat = Replace(sFormat, "A-", "A", 1, -1, CompareMethod.Text)
            End If
            If Len(sName) = 0 Then
                sName = Trim(oRS("CName"))
            End If
            ' The country display name is appended after a comma only for foreign numbers.
            p.Value("DisplayName") = QT("Location:" & sName, False) & IIf(CountryChanged And Len(DisplayName) > 0, ", " & DisplayName, "")

            ' When this test fails, sDisplayTel stays empty and DisplayTel below becomes just the
            ' remaining digits.
            If iRemainderMin = 0 Or Len(sNewTel) >= iRemainderMin Or oRS("Id") > 0 Then
                p.Append(Country)
                p.Append(Area)
                ' Example: format "C (SA) NNN N", same country, access "0" and area "20" give "
                ' (020) NNN N"; for a foreign number C becomes "+44" and S is dropped.
                sDisplayTel = Replace(sFormat, "C", IIf(CountryChanged, "+" & Country.Value("Code"), ""))
                sDisplayTel = Replace(sDisplayTel, "S", IIf(CountryChanged, "", sStdAccess))
                sDisplayTel = Replace(sDisplayTel, "A", Area.Value("Code"))
            End If
        End If
        ' An odd digit count in a pairwise "NN NN NN NN" format gets the extra digit in the first
        ' group, so 9 digits fill "NNN NN NN NN".
        If Right(sDisplayTel, 11) = "NN NN NN NN" And Len(sNewTel) Mod 2 = 1 Then
            sDisplayTel = Replace(sDisplayTel, "NN NN NN NN", "NNN NN NN NN")
        End If
        ' Each N takes the next digit in order. Unused N's are removed and leftover digits
        ' appended, so " (020) NNN N" with "79461234" ends as "(020) 794 61234".
        Do While Len(sNewTel) > 0 And InStr(sDisplayTel, "N") > 0
            sDisplayTel = Replace(sDisplayTel, "N", Left(sNewTel, 1), 1, 1)
            sNewTel = Mid(sNewTel, 2)
        Loop
        sDisplayTel = Replace(sDisplayTel, "N", "") & sNewTel
        ' Removes the empty brackets left when both S and A are blank, as for a foreign number
        ' with no area.
        sDisplayTel = Trim(Replace(sDisplayTel, "() ", ""))
        p.Value("DisplayTel") = sDisplayTel
        ' Tel and sTel become the displayed digits, preceded by the international access code for
        ' a foreign number, for example "011" & "442079461234".
        sTel = IIf(CountryChanged, sIntlAccess, "") & Common.DigitsOnly(sDisplayTel)
        p.Value("Tel") = sTel

        ' Without a time zone of its own, the number uses the home location's zone.
        If lTimeZoneId = 0 Then
            lTimeZoneId = Val(Prefix.Value("TimeZone\Id"))
        End If
        If lTimeZoneId > 0 Then
            TimeZone = GetTimeZone("TimeZone", lTimeZoneId)
            ' When a second country time zone exists, TimeZone is cleared before the append below.
            If lTimeZoneId2 > 0 Then
                TimeZone2 = GetTimeZone("TimeZone", lTimeZoneId)
                TimeZone = Nothing
            Else
                ' Only a zone other than the home one gets DisplayName and Difference, the signed
                ' GmtOffset gap: offset 8 against home 1 gives "+7", and -5 against 1 gives "-6".
                If lTimeZoneId <> Prefix.Value("TimeZone\Id", 0) Then
                    TimeZone.Value("DisplayName") = QT("TimeZone:" & TimeZone.Value("Name"))
                    i = TimeZone.Value("GmtOffset", 0) - Prefix.Value("TimeZone\GmtOffset", 0)
                    TimeZone.Value("Difference") = IIf(i > 0, "+", "") & i
                End If
            End If
            p.Append(TimeZone)
        End If

        ' The reader obtained above belongs to this function and is closed only after all of its
        ' fields have been read.
        If oRS IsNot Nothing Then
            oRS.Close()
            oRS = Nothing
        End If

        Return p

        Exit Function
' Resume Next continues at the statement after the failing one, so a partly filled packet can
' still be returned.
Err_:
        Common.DealError(Err.Description & " @ basAreas.GetLocation")
        Resume Next
    End Function

    ''' <summary>
    ''' Returns an open reader already positioned on the Area row (joined with its Country) whose
    ''' Code is the longest prefix of sTel; the caller must close it. Without an area match, up to 5
    ''' leading digits are tried against Country.Code, which returns a row with Code "" and Id 0.
    ''' Returns Nothing when neither matches.
    ''' </summary>
    Private Function GetLocationRes(ByRef sTel As String) As OleDbDataReader
        On Error GoTo Err_

        Dim oCmd As OleDbCommand = Nothing
        Dim oRS As OleDbDataReader = Nothing
        Dim s, sStdAccess As String
        Dim rCountryChange As Boolean

        If gLocConn Is Nothing Then
            InitializeLocation()
        End If

        rCountryChange = False

' Restart point taken at most once, after a trunk prefix has been removed.
l11:
        s = sTel
        Do While Len(s) > 0
            oCmd = New OleDbCommand("SELECT Country.Id AS CId, Country.Code AS CCode, " & _
                         "Country.Name as CName, Country.LocalName as CLocalName, Country.RemainderMin as CRemainderMin, " & _
                         "Country.RemainderMax as CRemainderMax, Country.TimeZoneId as CTimeZoneId, Country.TimeZoneId2 as CTimeZoneId2, " & _
                         "Country.LanguageCode, StdAccess, InternationalAccess, Area.* FROM Area left outer join " & _
                         "Country ON Area.CountryId  = Country.ID where Area.Code=?", gLocConn)
            oCmd.Parameters.AddWithValue("@Code", s)
            oRS = oCmd.ExecuteReader
            oCmd.Dispose()

            If oRS IsNot Nothing AndAlso oRS.Read = True Then
                sStdAccess = oRS("StdAccess") & ""
                ' If the match is the country code itself and the next digits are that country's
                ' trunk prefix, as in "440207..." with access "0", the prefix is dropped to give
                ' "44207..." and the search restarts; rCountryChange limits this to one retry.
                If rCountryChange = False AndAlso _
                    oRS("CCode") = s AndAlso _
                    Len(sStdAccess) > 0 AndAlso _
                    Mid(sTel, Len(s) + 1, Len(sStdAccess)) = sStdAccess Then
                    sTel = s & Mid(sTel, Len(s) + Len(sStdAccess) + 1)
                    rCountryChange = True
                    oRS.Close()
                    GoTo l11
                End If
                Return oRS
            End If
            s = Left(s, Len(s) - 1)
            oRS.Close()
        Loop

        ' Country codes are matched on at most five leading digits, longest first.
        s = Left(sTel, 5)
        Do While Len(s) > 0
            oCmd = New OleDbCommand("SELECT Country.Id AS CId, Country.Code AS CCode, " & _
                          "Country.Name as CName, Country.LocalName as CLocalName, Country.RemainderMin as CRemainderMin, " & _
                          "Country.RemainderMax as CRemainderMax, Country.TimeZoneId as CTimeZoneId, " & _
                          "Country.TimeZoneId2 as CTimeZoneId2, '' as Code, 0 as Id, '' as Name, " & _
                          "'' as DialingRule, '' as OverlayCode, Country.TimeZoneId as TimeZoneId, InternationalAccess, StdAccess " & _
                          "FROM Country where Code=?", gLocConn)
            oCmd.Parameters.AddWithValue("@Code", s)
            oRS = oCmd.ExecuteReader
            oCmd.Dispose()
            If oRS IsNot Nothing AndAlso oRS.Read = True Then
                sStdAccess = oRS("StdAccess") & ""
                If rCountryChange = False AndAlso _
                    oRS("CCode") = s AndAlso _
                    Len(sStdAccess) > 0 AndAlso _
                    Mid(sTel, Len(s) + 1, Len(sStdAccess)) = sStdAccess Then
                    sTel = s & Mid(sTel, Len(s) + Len(sStdAccess) + 1)
                    rCountryChange = True
                    oRS.Close()
                    GoTo l11
                End If
                ' sTel is ByRef, so callers see only the digits after the country code; the area
                ' path changes sTel only by removing a trunk prefix.
                sTel = Mid(sTel, Len(s) + 1)
                Return oRS
            End If
            s = Left(s, Len(s) - 1)
            oRS.Close()
        Loop

        Return Nothing

        Exit Function
Err_:
        Common.DealError(Err.Description & " @ basAreas.GetLocationRes")
        Resume Next
    End Function

    ''' <summary>
    ''' Longest-prefix match of sTel against Special.Code within one country; returns the reader
    ''' positioned on the matching row, or Nothing.
    ''' </summary>
    Private Function GetSpecialRes(ByVal sTel As String, ByVal CountryId As Long) As OleDbDataReader
        On Error GoTo Err_

        Dim oCmd As OleDbCommand
        Dim oRS As OleDbDataReader
        Dim s As String

        s = sTel
        ' Each pass drops the last digit, so "118118" is tried as "118118", "11811" and so on down
        ' to "1".
        Do While Len(s) > 0
            oCmd = New OleDbCommand("SELECT * from Special where Code=? and CountryId=" & CountryId, gLocConn)
            oCmd.Parameters.AddWithValue("@Code", s)
            oRS = oCmd.ExecuteReader
            oCmd.Dispose()
            If oRS.Read Then
                sTel = Mid(sTel, Len(s) + 1)
                Return oRS
            End If
            s = Left(s, Len(s) - 1)
            oRS.Close()
        Loop

        Return Nothing

        Exit Function
Err_:
        Common.DealError(Err.Description & " @ basAreas.GetSpecialRes")
        Resume Next
    End Function

    ''' <summary>
    ''' Builds a packet named sName with the Id, Code, Name and GmtOffset of one TimeZone row; a
    ''' null or zero id, or a missing row, gives Nothing.
    ''' </summary>
    Private Function GetTimeZone(ByVal sName As String, ByVal TimeZoneId As Object) As dbPacket
        On Error GoTo Err_

        Dim oCmd As OleDbCommand
        Dim oRS As OleDbDataReader
        Dim Location As dbPacket = Nothing

        If VarType(TimeZoneId) = vbNull Then
            Return Nothing
        End If

        ' Adding 0 turns the Object into a number for the zero test and the query text.
        TimeZoneId = TimeZoneId + 0
        If TimeZoneId = 0 Then
            Return Nothing
        End If

        oCmd = New OleDbCommand("SELECT * from TimeZone where Id=" & TimeZoneId, gLocConn)
        oRS = oCmd.ExecuteReader
        oCmd.Dispose()
        If oRS.Read Then
            Location = New dbPacket(sName)
            Location.Value("Id") = TimeZoneId
            Location.Value("Code") = oRS("Code") & ""
            Location.Value("Name") = oRS("Name") & ""
            Location.Value("GmtOffset") = oRS("GmtOffset")
        End If
        oRS.Close()

        Return Location

        Exit Function
Err_:
        Common.DealError(Err.Description & " @ basAreas.GetTimeZone")
        Resume Next
    End Function

    ''' <summary>
    ''' Opens Areas.lib from gCurrPath only when the file exists; otherwise gLocConn stays Nothing.
    ''' </summary>
    Friend Sub InitializeLocation()
        On Error GoTo Err_

        Dim sLocation As String

        If Common.Exist(gCurrPath & "Areas.lib") Then
            gLocConn = New OleDbConnection
            ' The Jet 4.0 provider exists only for 32-bit processes, so 64-bit processes open the
            ' same file through ACE 12.0.
            If Environment.Is64BitProcess Then
                gLocConn.ConnectionString = "Provider=Microsoft.Ace.OLEDB.12.0;Data source=" & gCurrPath & "Areas.lib"
            Else
                gLocConn.ConnectionString = "Provider=Microsoft.Jet.OLEDB.4.0;Data source=" & gCurrPath & "Areas.lib"
            End If
            gLocConn.Open()
            ' A failed Open resumes here through the handler, and any state other than Open drops
            ' the connection so a later call tries again.
            If gLocConn.State <> Data.ConnectionState.Open Then
                gLocConn = Nothing
            End If
        End If

        Exit Sub
Err_:
        Common.DealError(Err.Description & " @ basAreas.InitializeLocation")
        Resume Next
    End Sub

    ''' <summary>
    ''' Loads and caches the home-location packet "Loc" &amp; id that GetLocation reads. It holds
    ''' every Area column under "Area\", every Country column under "Country\", the area code as
    ''' LocalArea, the country code as Country, and the area's TimeZone. Id 0 gives Nothing, and a
    ''' cached id returns the cached packet.
    ''' </summary>
    Public Function AddLocation(ByVal iLocationId As Integer) As dbPacket
        On Error GoTo Err_

        Dim oRS As OleDbDataReader
        Dim oCmd As OleDbCommand
        Dim TimeZone As dbPacket
        Dim p As New dbPacket("Loc" & iLocationId)
        Dim sArea As String
        Dim sCountry As String
        Dim sTimeZoneId As String
        Dim lTimeZoneId As Long

        If iLocationId = 0 Then
            Return Nothing
        End If
        If gLocations.HasSubPacket("Loc" & iLocationId) Then
            Return gLocations.Item("Loc" & iLocationId, False)
        End If

        If gLocConn Is Nothing Then
            InitializeLocation()
            ' Without a database an empty packet is returned and not cached, so a later call
            ' retries.
            If gLocConn Is Nothing Then
                Return p
            End If
        End If

        If gFirstAreaId = 0 Then
            gFirstAreaId = iLocationId
        End If
        oCmd = New OleDbCommand("SELECT * FROM Area where Id=" & iLocationId, gLocConn)
        oRS = oCmd.ExecuteReader
        oCmd.Dispose()
        If oRS.Read Then
            'Load Area
            sArea = oRS("Code")
            p.Value("LocalArea") = sArea
            ' Column names become path keys, which is how GetLocation reads
            ' "Country\InternationalAccess", "Country\StdAccess" and "Country\Code".
            For i As Integer = 1 To oRS.FieldCount
                p.Value("Area\" & oRS.GetName(i - 1)) = oRS.GetValue(i - 1)
            Next
            oRS.Close()

            oCmd = New OleDbCommand("SELECT * FROM Country where Id=" & p.Value("Area\CountryId"), gLocConn)
            oRS = oCmd.ExecuteReader
            oCmd.Dispose()
            If oRS.Read Then
                'Load Country
                sCountry = oRS("Code")
                p.Value("Country") = sCountry
                For i As Integer = 1 To oRS.FieldCount
                    p.Value("Country\" & oRS.GetName(i - 1)) = oRS.GetValue(i - 1)
                Next
            End If
            oRS.Close()

        End If

        p.Append(GetTimeZone("TimeZone", Val(p.Value("Area\TimeZoneId", ""))))

        ' Also cached when no Area row was found, so later calls return this same packet.
        gLocations.Append(p)
        Return p

        Exit Function
Err_:
        Common.DealError(Err.Description & " @ basAreas.AddLocation")
        Resume Next
    End Function

    ''' <summary>
    ''' If GetLocationRes finds no match, a "+0" number loses its "+". If it matches only a country,
    ''' the digits after the country code are rebuilt into "+" &amp; CCode form when they start with
    ''' StdAccess. An area match gets a "+" added when one is missing.
    ''' </summary>
    Public Function FixInternational_Deprecated(ByVal sTel As String)
        On Error GoTo Err_

        Dim oRS As OleDbDataReader

        Dim sNewTel As String = Common.DigitsOnly(sTel)
        oRS = GetLocationRes(sNewTel)
        If oRS Is Nothing Then
            If Left(sTel, 2) = "+0" Then
                sTel = Mid(sTel, 2)
            End If
            Return sTel
        End If
        ' Id 0 marks a country-only match, and sNewTel now holds the digits after the country
        ' code; an empty StdAccess passes this test for any number.
        If Val(oRS("Id") & "") = 0 Then
            If Left(sNewTel, Len(oRS("StdAccess") & "")) = oRS("StdAccess") & "" Then
                sTel = "+" & oRS("CCode") & Mid(sNewTel, Len(oRS("StdAccess")) + 1)
            End If
        Else
            If Left(sTel, 1) <> "+" Then
                sTel = "+" & sTel
            End If
        End If
        oRS.Close()

        Return sTel

        Exit Function
Err_:
        Common.DealError(Err.Description & " @ basAreas.FixInternational_Deprecated: " & sTel)
        Resume Next
    End Function

    ''' <summary>
    ''' Same as FixInternational_Deprecated except for an area match, where the number is left as
    ''' typed unless it starts with "+".
    ''' </summary>
    Public Function FixInternational(ByVal sTel As String)
        On Error GoTo Err_

        Dim oRS As OleDbDataReader

        Dim sNewTel As String = Common.DigitsOnly(sTel)
        oRS = GetLocationRes(sNewTel)
        If oRS Is Nothing Then
            If Left(sTel, 2) = "+0" Then
                sTel = Mid(sTel, 2)
            End If
            Return sTel
        End If
        If Val(oRS("Id") & "") = 0 Then
            If Left(sNewTel, Len(oRS("StdAccess") & "")) = oRS("StdAccess") & "" Then
                sTel = "+" & oRS("CCode") & Mid(sNewTel, Len(oRS("StdAccess") & "") + 1)
            End If
        Else
            ' A "+" number is rebuilt from its digits as GetLocationRes left them, which drops
            ' separators and any removed trunk prefix.
            If Left(sTel, 1) = "+" Then
                sTel = "+" & sNewTel
            End If
        End If
        oRS.Close()

        Return sTel

        Exit Function
Err_:
        Common.DealError(Err.Description & " @ basAreas.FixInternational: " & sTel)
        Resume Next
    End Function

End Module
