' Compares directory user records read over LDAP with the application's device records and turns
' close name matches with differing fields into a list of recommended changes.
' GetADRecommendations loads the devices, calls GetADUsers to read the directory, then runs two
' passes that call CheckMatches, which scores every candidate with CheckMatch and keeps the best
' two. CheckMatch parses names through GetFirstLastName and treats nicknames as equal through
' FirstNameMatch. SetADField writes one attribute back to a directory entry, using the path that
' GetADUsers stores as each user's ADPath.
Imports System.DirectoryServices
Imports System.IO

Imports UCClient

Module AD
 ''' <summary>
 ''' The searcher and its results are replaced on each GetADUsers call, and the results are disposed
 ''' once they have been copied into packets.
 ''' </summary>
 Private adDirSearch As DirectorySearcher = Nothing
 Private adDirRes As SearchResultCollection = Nothing
 ''' <summary>
 ''' Both user sets are assigned by GetADRecommendations and stay held after it returns.
 ''' </summary>
 Private xAdUsers As dbPacket, xUcUsers As dbPacket

  Public Function GetADRecommendations(xConfig As dbPacket) As dbResult
   ' Jumps straight to L1; any later error goes to L0, which reports it through DealError and
   ' resumes at the next statement, so a failing step is skipped rather than ending the function.
   On Error GoTo L0 : GoTo L1
L0: Call DealError(Err.Description & "  @  GetADRecommendations") : Resume Next
    'Function to call AD and get recommendations

L1:   Dim nThreshold As Integer, bCheckOCS As Boolean
    Dim xResult As dbResult
    Dim sName As String, sAddress As String
    Dim xPersonList As New dbPacket
    Dim xRec As New dbPacket
    Dim xPost As dbPacket
    
    ' A missing or zero threshold becomes 60. With that default, "SMITH, JON" against "JONATHAN
    ' SMITH" scores 90 and passes, but a match with no surname scores at most 40 and never does.
    nThreshold = xConfig.Value("Threshold", 0)
    bCheckOCS = IsTrue(xConfig.Value("CheckOCS", "0"))
    
    If nThreshold = 0 Then nThreshold = 60
    
    ' Only devices of class type DA or DE are read, with the four fields the matching and
    ' recommendations use.
    xResult = gSession.dbGet("DEVICE", New dbFilter("ClassType=DA,ClassType=DE"), New dbFields("Id,ShortName,Name,Department"))
    xUcUsers = xResult.Entities.Packet
    
    ' The stored password goes through DecodeText before binding, and a failed directory read is
    ' returned unchanged so the caller sees its FAILURE code.
    xResult = GetADUsers(xConfig.Value("Server", Nothing), xConfig.Value("Username", Nothing), DecodeText(xConfig.Value("Password", Nothing)))
    If Not xResult.Success Then Return xResult
    xAdUsers = xResult.Packet.SubPacket("AdUsers", False)
    
    ' First pass: each directory user against all devices, with the matched device's ShortName
    ' taken as the telephone number to compare.
    For Each xPerson As dbPacket In xAdUsers.SubPackets
      xPost = CheckMatches(xPerson, xUcUsers)
      ' When no device scored above zero, Match1 has no Percent and the default "0" applies, so
      ' nothing passes a positive threshold.
      If Val(xPost.Value("Match1\Percent", "0")) >= nThreshold Then
        'if the telephone numbers do not match then this may be a recommendation
        If xPerson.Value("Tel", Nothing) <> xPost.Value("Match1\ShortName", Nothing) Then
          sName = xPerson.Value("Name", Nothing)
          ' When the names differ apart from case, both are shown joined by a backslash, e.g. "Jon
          ' Smith\Jonathan Smith".
          If UCase(sName) <> UCase(xPost.Value("Match1\Name", Nothing)) Then
            'get the better name
            sName = sName & "\" & xPost.Value("Match1\Name", Nothing)
          End If
          xRec = New dbPacket("Recommendation")
          xRec.Value("Action", Nothing) = "ChangeAD"
          xRec.Value("Id", Nothing) = xPerson.Value("AdPath", Nothing)
          xRec.Value("Icon", Nothing) = "User"
          xRec.Value("Field", Nothing) = "telephoneNumber"
          xRec.Value("Destination", Nothing) = "Tel"
          xRec.Value("Name", Nothing) = sName
          xRec.Value("OldValue", Nothing) = xPerson.Value("Tel", Nothing)
          xRec.Value("NewValue", Nothing) = xPost.Value("Match1\ShortName", Nothing)
          xRec.Value("Confidence", Nothing) = xPost.Value("Match1\Percent", Nothing)
          ' After QT returns, the <3> and <4> placeholders are replaced here with the system name
          ' and the new value.
          xRec.Value("Description", Nothing) = Replace(Replace(QT("Change the <1> for '<2>' entry in <3> to '<4>'", False, "telephone number", sName), "<3>", "Active Directory"), "<4>", xRec.Value("NewValue", Nothing))
          xPersonList.Append(xRec)
        End If
        ' This check runs regardless of the telephone check above, so one person can give two
        ' recommendations.
        If bCheckOCS Then
          sAddress = "tel:" & xPost.Value("Match1\ShortName", Nothing)
          ' Only a case-insensitive prefix of the length of "tel:" plus ShortName is compared, so
          ' with ShortName 2001 an OcsTel of "TEL:2001;ext=5" counts as matching and gives no
          ' recommendation.
          If UCase(Left(xPerson.Value("OcsTel", Nothing), Len(sAddress))) <> UCase(sAddress) Then
            sName = xPerson.Value("Name", Nothing)
            If UCase(sName) <> UCase(xPost.Value("Match1\Name", Nothing)) Then
              'get the better name
              sName = sName & "\" & xPost.Value("Match1\Name", Nothing)
            End If
            xRec = New dbPacket("Recommendation")
            xRec.Value("Action", Nothing) = "ChangeAD"
            xRec.Value("Id", Nothing) = xPerson.Value("AdPath", Nothing)
            xRec.Value("Icon", Nothing) = "User"
            xRec.Value("Field", Nothing) = "msrtcsip-line"
            xRec.Value("Destination", Nothing) = "OCS Tel"
            xRec.Value("Name", Nothing) = sName
            xRec.Value("OldValue", Nothing) = xPerson.Value("OcsTel", Nothing)
            xRec.Value("NewValue", Nothing) = sAddress
            xRec.Value("Confidence", Nothing) = xPost.Value("Match1\Percent", Nothing)
            xRec.Value("Description", Nothing) = Replace(Replace(QT("Change the <1> for '<2>' entry in <3> to '<4>'", False, "telephone number", sName), "<3>", "Microsoft OCS"), "<4>", xRec.Value("NewValue", Nothing))
            xPersonList.Append(xRec)
          End If
        End If
      End If
    Next
    
    ' Second pass, reversed: each device against all directory users, recommending the directory
    ' department for the device.
    For Each xUcPerson As dbPacket In xUcUsers.SubPackets
      xPost = CheckMatches(xUcPerson, xAdUsers)
      If Val(xPost.Value("Match1\Percent", "0")) >= nThreshold Then
        'if the departments do not match then this may be a recommendation
        If xUcPerson.Value("Department", Nothing) <> xPost.Value("Match1\Department", Nothing) Then
          ' Len is used as a truth value, so an empty directory department never produces a
          ' recommendation.
          If Len(xPost.Value("Match1\Department", Nothing)) Then
            sName = xUcPerson.Value("Name", Nothing)
            If UCase(sName) <> UCase(xPost.Value("Match1\Name", Nothing)) Then
              'get the better name
              sName = sName & "\" & xPost.Value("Match1\Name", Nothing)
            End If
            xRec = New dbPacket("Recommendation")
            xRec.Value("Action", Nothing) = "ChangeUC"
            ' Here the Id is the device's Id, whereas directory recommendations carry the
            ' directory path.
            xRec.Value("Id", Nothing) = xUcPerson.Id
            xRec.Value("Icon", Nothing) = "Device"
            xRec.Value("Field", Nothing) = "Department"
            xRec.Value("Destination", Nothing) = "Department"
            xRec.Value("Name", Nothing) = sName
            xRec.Value("OldValue", Nothing) = xUcPerson.Value("Department", Nothing)
            xRec.Value("NewValue", Nothing) = xPost.Value("Match1\Department", Nothing)
            xRec.Value("Confidence", Nothing) = xPost.Value("Match1\Percent", Nothing)
            xRec.Value("Description", Nothing) = Replace(Replace(QT("Change the <1> for '<2>' entry in <3> to '<4>'", False, "department", sName), "<3>", gAppDisplayName), "<4>", xRec.Value("NewValue", Nothing))
            xPersonList.Append(xRec)
          End If
        End If
      End If
    Next
    
    ' An empty list is reported as a FAILURE with NODATA rather than as a successful empty result.
    If xPersonList.Count = 0 Then
      Return New dbResult("FAILURE", "NODATA", "The synchronization worked but there are no recommendations at this time. You could try a lower threshold to find more possible matches.")
    Else
      Return New dbResult("SUCCESS", xPersonList)
    End If

  End Function

  ''' <summary>
  ''' Binds to the entry at path sId with the given credentials, sets the field and commits. Errors
  ''' are captured and resumed past, so the result is "" when no step failed, otherwise the
  ''' description of the last error.
  ''' </summary>
  Public Function SetADField(sUser As String, sPassword As String, sId As String, sField As String, sValue As String) As String
    Dim adSearch As DirectorySearcher
    Dim adPerson As DirectoryEntry
    Dim retList() As String = {"cn", "givenname", "initials", "sn", "displayname", "msrtcsip-PrimaryUserAddress", "msrtcsip-line", "telephoneNumber", "description"}
    Dim sError As String = ""
    
    On Error GoTo L0 : GoTo L1
L0: sError = Err.Description : Resume Next
    
L1: adSearch = New System.DirectoryServices.DirectorySearcher("(&(objectclass=user)(objectcategory=person))", retList)
    adPerson = New System.DirectoryServices.DirectoryEntry(sId, sUser, sPassword)
    ' An attribute with no values needs Add; otherwise only its first value is replaced and any
    ' further values stay.
    If adPerson.Properties(sField).Count = 0 Then
      adPerson.Properties(sField).Add(sValue)
    Else
      adPerson.Properties(sField)(0) = sValue
    End If
    adPerson.CommitChanges()
    adPerson.Dispose()

    Return sError

  End Function
  
  ''' <summary>
  ''' Reads every person user object under the server and copies the fields the matching needs into
  ''' "ADUser" packets under "ADUsers". Errors are recorded in sError and resumed past, so a failed
  ''' search shows up as a Nothing result set.
  ''' </summary>
  Public Function GetADUsers(sServer As String, sUsername As String, sPassword As String) As dbResult
    Dim adResProp As ResultPropertyCollection
    Dim xADUser As dbPacket
    Dim sError As String = ""

    On Error GoTo L0 : GoTo L1
L0: sError = Err.Description : Call DealError(sError & "  @  GetADUsers") : Resume Next
    
L1: Dim sName As String
    Dim xResult As New dbPacket
    
    Dim xPeople = xResult.subpacket("ADUsers", True)
    
    'gets the names and tel numbers from AD
    Dim retList() As String = {"cn", "givenname", "initials", "sn", "displayname", "msrtcsip-PrimaryUserAddress", "msrtcsip-line", "telephoneNumber", "description", "department"}

    adDirSearch = New DirectorySearcher("(&(objectclass=user)(objectcategory=person))", retList)
    adDirSearch.SearchRoot = New DirectoryEntry("LDAP://" & sServer, sUsername, sPassword)
    
    ' Cleared first so that if FindAll raises, the resumed code still sees Nothing and returns a
    ' failure rather than a previous call's results.
    adDirRes = Nothing
    adDirRes = adDirSearch.FindAll
    
    If adDirRes Is Nothing Then
      adDirSearch.SearchRoot.Dispose()
      ' With no recorded error the failure is treated as NOPERMISSION; otherwise the error text is
      ' passed back as UNDERLYING.
      If Len(sError) = 0 Then Return New dbResult("FAILURE", "NOPERMISSION") Else Return New dbResult("FAILURE", "UNDERLYING", "Error: " & sError)
    Else

      For Each adUserRes As SearchResult In adDirRes
        xADUser = New dbPacket("ADUser")
        adResProp = adUserRes.Properties
        xADUser.Value("Name", Nothing) = ADValue(adResProp, "cn")
        xADUser.Value("FirstName", Nothing) = ADValue(adResProp, "givenname")
        xADUser.Value("Initials", Nothing) = ADValue(adResProp, "initials")
        xADUser.Value("Surname", Nothing) = ADValue(adResProp, "sn")
        xADUser.Value("DisplayName", Nothing) = ADValue(adResProp, "displayname")
        sName = ADValue(adResProp, "department") 'get the department attribute
        If Len(sName) = 0 Then
          'if there is no department then get it from the path
          sName = Mid(adUserRes.Path, InStr(adUserRes.Path & ",OU=", ",OU=", CompareMethod.Text) + 4)
          sName = Proper(Left(sName, InStr(sName & ",", ",") - 1), False)
        End If
        xADUser.Value("Department", Nothing) = sName
        xADUser.Value("Uri", Nothing) = ADValue(adResProp, "msRTCSIP-PrimaryUserAddress")
        xADUser.Value("Tel", Nothing) = ADValue(adResProp, "telephoneNumber")
        xADUser.Value("OcsTel", Nothing) = ADValue(adResProp, "msrtcsip-line")
        ' Kept as the user's Id for recommendations, and later usable as the sId passed to
        ' SetADField.
        xADUser.Value("ADPath", Nothing) = adUserRes.Path
        
        xPeople.Append(xADUser)
        
      Next

      adDirRes.Dispose()
      adDirSearch.SearchRoot.Dispose()
      Return New dbResult("SUCCESS", xResult)

    End If
    
  End Function

  ''' <summary>
  ''' Returns the first value of the property as text, or "" when the property has no values; with
  ''' errors resumed, any failure also leaves "".
  ''' </summary>
  Private Function ADValue(val As ResultPropertyCollection, sProp As String) As String
    On Error Resume Next
    
    ADValue = ""
    If val(sProp).Count = 0 Then Exit Function
    ADValue = val(sProp)(0).ToString
  End Function

  ''' <summary>
  ''' Scores xCheck against every packet in xUsers and returns the two highest as Match1 and Match2,
  ''' each with its score in Percent.
  ''' </summary>
  Public Function CheckMatches(xCheck As dbPacket, xUsers As dbPacket) As dbPacket
    'Check each row in the users table for a matching user by name
    On Error GoTo L0 : GoTo L1
L0: Call DealError(Err.Description & "  @  CheckMatches") : Resume Next
L1:   Dim nMatch As Integer, xMatch1 As New dbPacket, xMatch2 As New dbPacket
    Dim xCompare As dbPacket, xRes As New dbPacket
    
    For Each xCompare In xUsers.SubPackets
      nMatch = CheckMatch(xCheck, xCompare)
      ' Strict comparisons mean a tie keeps the earlier candidate, and a score of 0 is never
      ' recorded.
      If nMatch > xMatch1.Value("Percent", 0) Then
        'point 1 to 2 and put the compare record in 1
        xMatch2 = xMatch1
        xMatch1 = xCompare.Clone("")
        xMatch1.Value("Percent", Nothing) = nMatch
      ElseIf nMatch > xMatch2.Value("Percent", 0) Then
        'put the compare record in 2
        xMatch2 = xCompare.Clone("")
        xMatch2.Value("Percent", Nothing) = nMatch
      End If
    Next
    
    xRes.SubPacket("Match1", False) = xMatch1
    xRes.SubPacket("Match2", False) = xMatch2
    
    Return xRes
    
  End Function

  ''' <summary>
  ''' Returns a score from 0 to 100: 100 for identical full names ignoring case, then a ladder based
  ''' on surname and first name parsed by GetFirstLastName, e.g. "SMITH, JON" against "JONATHAN
  ''' SMITH" gives equal surnames and the same nickname group, so 90.
  ''' </summary>
  Public Function CheckMatch(xUser1 As dbPacket, xUser2 As dbPacket) As Integer
    'check if user1 matches user2
    Dim sFirst1 As String, sFirst2 As String, sLast1 As String, sLast2 As String
    Dim sName1 As String, sName2 As String
    
    On Error GoTo L0 : GoTo L1
L0: Call DealError(Err.Description & "  @  CheckMatch") : Resume Next
L1:   sName1 = UCase(xUser1.Value("Name", Nothing))
    sName2 = UCase(xUser2.Value("Name", Nothing))

    CheckMatch = 0
    If sName1 = sName2 Then
      Return 100
    End If

    sFirst1 = ""
    sLast1 = ""
    sFirst2 = ""
    sLast2 = ""
    sName1 = GetFirstLastName(sName1, sFirst1, sLast1)
    sName2 = GetFirstLastName(sName2, sFirst2, sLast2)

    'exact name match
    If Len(sLast1) > 0 Then
      'there is a surname for the first name
      If sLast1 = sLast2 Then
        'surnames match to the right length
        If sFirst1 = sFirst2 Then
          CheckMatch = 95
        ElseIf FirstNameMatch(sFirst1, sFirst2) Then
          CheckMatch = 90
        ElseIf Left(sFirst1, Len(sFirst2)) = sFirst2 Then
          CheckMatch = 85
        ElseIf Left(sFirst2, Len(sFirst1)) = sFirst1 Then
          CheckMatch = 85
        ElseIf Left(sFirst1, 3) = Left(sFirst2, 3) Then
          CheckMatch = 70
        End If
        GoTo End_Proc
      End If
    End If
    
    ' Also reached when the first name has a surname that differs from the second; if both
    ' surnames are present this block is skipped and the score is 0.
    If Len(sLast1) = 0 Or Len(sLast2) = 0 Then
      'one of the names doesn't have a surname
      If sFirst1 = sFirst2 Then
        ' Equal first names without both surnames score only 40, below the default threshold of
        ' 60.
        CheckMatch = 40
      ElseIf Len(sFirst1) <= 1 Or Len(sFirst2) <= 1 Then
        'do not check if first name is missing
        CheckMatch = 0
      ElseIf FirstNameMatch(sFirst1, sFirst2) Then
        CheckMatch = 35
      ElseIf Left(sFirst1, Len(sFirst2)) = sFirst2 Then
        CheckMatch = 25
      ElseIf Left(sFirst2, Len(sFirst1)) = sFirst1 Then
        CheckMatch = 25
      ElseIf Left(sFirst1, 3) = Left(sFirst2, 3) Then
        CheckMatch = 20
      End If
      GoTo End_Proc
    End If

    'everything else not matched
    CheckMatch = 0

End_Proc:
    
  End Function

  ''' <summary>
  ''' Names arrive upper-cased from CheckMatch. Apostrophes and the first bracketed part are
  ''' removed, the first and last names are returned through the ByRef arguments, and the function
  ''' returns "FIRST LAST".
  ''' </summary>
  Public Function GetFirstLastName(sName As String, ByRef sFirst As String, ByRef sLast As String) As String
    'analyse the name for first and last names
    On Error GoTo L0 : GoTo L1
L0: Call DealError(Err.Description & "  @  GetFirstLastName") : Resume Next
L1:   sName = Replace(sName, "'", "")
    If InStr(sName, "(") > 0 And InStr(sName, ")") > InStr(sName, "(") Then
      'strip a department in brackets from the name
      sName = Trim(Left(sName, InStr(sName, "(") - 1) & Mid(sName, InStr(sName, ")") + 1))
    End If
    
    'case 1: comma separated
    If InStr(sName, ",") Then
      ' "SMITH, JON PAUL" gives surname "SMITH" and first name "JON", the first word after the
      ' comma.
      sLast = Trim(Left(sName, InStr(sName, ",") - 1))
      sFirst = Mid(sName, InStr(sName, ",") + 1)
      sFirst = Trim(Left(sFirst, InStr(sFirst & " ", " ") - 1))
      GetFirstLastName = Trim(sFirst & " " & sLast)
      GoTo End_Proc
    End If

    'case 2: space separated
    sFirst = Trim(Left(sName, InStr(sName & " ", " ") - 1))
    ' "JON PAUL SMITH" leaves "PAUL SMITH" here, and the middle name is then dropped to give
    ' "SMITH".
    sLast = Trim(Mid(sName, InStr(sName & " ", " ") + 1))
    'remove any middle name
    If InStr(sLast, " ") > 0 Then
      Dim sLower As String = Left(sLast, InStr(sLast, " ") - 1)
      ' The ",,," delimiters make this a whole-word test against upper-case particles, so "JEAN DE
      ' LA FONTAINE" keeps surname "DELAFONTAINE" with the spaces removed.
      If InStr(",,,DE,,,O,,,LE,,,LA,,,DU,,,", ",,," & sLower & ",,,") > 0 Then
        'do not remove if it is a common lower case part of the long surname
        sLast = Replace(sLast, " ", "")
      Else
        sLast = Trim(Mid(sLast, InStr(sLast, " ") + 1))
      End If
    End If
    
    GetFirstLastName = Trim(sFirst & " " & sLast)
    
    Exit Function

End_Proc:
   
  End Function

  ''' <summary>
  ''' Puts each first name into a numbered nickname group and returns True only when both share one.
  ''' Element 0 is unused, and a first name outside every group gives False even if the second is
  ''' identical, since equality is tested by the callers beforehand.
  ''' </summary>
  Public Function FirstNameMatch(sFirst1 As String, sFirst2 As String) As Boolean
    On Error GoTo L0 : GoTo L1
L0: Call DealError(Err.Description & "  @  FirstNameMatch") : Resume Next
L1:   Dim nGroup(2) As Integer
    
    For i = 1 To 2
      Select Case IIf(i = 1, sFirst1, sFirst2)
        Case "JON", "JOHN", "JONATHAN", "JONATHON", "JOHNATHAN", "JOHNATHON"
          nGroup(i) = 1
        Case "ANDY", "ANDREW"
          nGroup(i) = 2
        Case "CLAIRE", "CLARE", "CLAIR"
          nGroup(i) = 3
        Case "STEVE", "STEPHEN", "STEVEN"
          nGroup(i) = 4
        Case "DAVE", "DAVID"
          nGroup(i) = 5
        Case "RICHARD", "DICK", "RICK", "RIK", "RICKY"
          nGroup(i) = 6
        Case "TOM", "THOM", "THOMAS", "TOMAS"
          nGroup(i) = 7
        Case "SU", "SUE", "SUSAN", "SUZANNE", "SUSANNE"
          nGroup(i) = 8
      End Select
    Next
    
    If nGroup(1) = 0 Then Return False
    Return nGroup(1) = nGroup(2)
  End Function
  
End Module
