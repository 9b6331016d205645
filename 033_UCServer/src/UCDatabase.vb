Public Module UCDatabase

#Region "Public Functions"
  ' Provide a translation from fixed terms in database to user displayable forms.
  Public Function GetText(sType As String, Value As Object) As String
    On Error GoTo PROC_ERR

    ' A missing or empty value returns an empty string, whatever the type.
    If Len(Value) = 0 Then Return ""

    ' The type and the value are both upper-cased before matching, so GetText("availability",
    ' "busy") returns "Meeting".
    Select Case UCase(sType)

      Case "AVAILABILITY"
        Select Case UCase(Value)
          Case "AWAY" : Return "Working away"
          Case "BUSY" : Return "Meeting"
          Case "HOLIDAY" : Return "Not at work"
          Case "IDLE" : Return "Away from desk"
          Case "NOTWORKTIME" : Return "Outside working hours"
          Case "WEBINAR" : Return "Online meeting"
          Case "AVAILABLE" : Return "Available"
          Case "BREAK" : Return "Break"
          Case "TRAVELING" : Return "Traveling"
          Case "UNAVAILABLE" : Return "Unavailable"
          ' A code with no fixed text is still shown, after passing through Proper with False.
          Case Else : Return Proper(CStr(Value), False)
        End Select


      Case "AVAILABILITYDESCRIPTION"
        Select Case UCase(Value)
          Case "AWAY" : Return "Working but not in the office"
          Case "BUSY" : Return "In a work meeting"
          Case "HOLIDAY" : Return "On holiday from work"
          Case "IDLE" : Return "Not at desk but should return soon"
          Case "NOTWORKTIME" : Return "Outside of normal working hours"
          Case "WEBINAR" : Return "In an online meeting"
          Case "AVAILABLE" : Return "Available to talk"
          Case "BREAK" : Return "On a short break"
          Case "TRAVELING" : Return "Traveling - may be contactable"
          Case "UNAVAILABLE" : Return "Not available to talk"
          ' NONE has a text only in this branch. Under AVAILABILITY it goes through Proper
          ' instead.
          Case "NONE" : Return "No state selected"
          Case Else : Return Proper(CStr(Value), False)
        End Select


      ' An error name with no entry leaves this Select and gets the "sType-Value" text at the end.
      ' An unlisted field type does the same.
      Case "ERRORTEXT"
        ' |   |Error values to database (ErrorText)|NOERROR,ABORTED,INVALIDUSER,DUPLICATE,`
        '                                            NODESTINATION,NOTAVAILABLE,NOTHOSTED,`
        '                                            NOPERMISSION,NOSESSION,NOTREADY,`
        '                                            NOENTITY,WRONGSTATE,WRONGTYPE,`
        '                                            UNKNOWNCOMMAND,UNDERLYING,UNKNOWN|
        Select Case UCase(Value)
          ' Matching uses the name alone. The numbers in the trailing comments play no part.
          Case "NOERROR" : Return "No error"                                      '  0 S_OK           The operation was completed successfully.
          Case "ABORTED" : Return "The command was aborted by the user."          '  1 E_FAIL         The command was aborted by the user.
          Case "INVALIDUSER" : Return "The user/password specified was invalid."  '  2 E_INVALIDUSER  The user/password specified was invalid.
          Case "DUPLICATE" : Return "The supplied value is already present."      '  3 E_DUPLICATE    The supplied value is already present.
          Case "NODESTINATION" : Return "A valid destination was not provided."   '  4 E_NODESTINATION  A valid destination was not provided.
          Case "NOTAVAILABLE" : Return "The requested resource is not available." '  5 E_NOTAVAILABLE The requested resource is not available.
          Case "NOTHOSTED" : Return "No resource was available to service this request." '  6 E_NOTHOSTED No resource was available to service this request.
          Case "NOPERMISSION" : Return "The current user does not have sufficient privileges to perform this operation." '  7 E_NOPERMISSION  The current user does not have sufficient privileges to perform this operation.
          Case "NOSESSION" : Return "There is no active session to use."          '  8 E_NOSESSION    There is no active session to use.
          Case "NOTREADY" : Return "The underlying database is not ready."        '  9 E_NOTREADY     The underlying database is not ready.
          Case "NOENTITY" : Return "A valid entity type was not supplied."        ' 10 E_NOENTITY    A valid entity type was not supplied.
          Case "WRONGSTATE" : Return "The entity was in the wrong state to perform the operation." ' 11 E_WRONGSTATE  The entity was in the wrong state to perform the operation.
          Case "WRONGTYPE" : Return "The wrong type of entity was supplied."      ' 12 E_WRONGTYPE   The wrong type of entity was supplied.
          Case "COMMANDNOTSUPPORTED" : Return "This command is not supported."
          Case "MISSINGPARAMETER" : Return "One of the required parameters was missing." ' 25 E_MISSINGPARAMETER One of the required parameters was missing.

          Case "NODATA" : Return "No valid items were selected."                  ' 21 E_NODATA      No valid items were selected.
          Case "NOROWS" : Return "No matching items were found."                  ' 22 E_NOROWS      No matching items were found.
          Case "DATAERROR" : Return "The server was unable to process this request for data." ' 23 E_DATAERROR   The server was unable to process this request for data.
          Case "TIMEOUT" : Return "The operation timed out."                      ' 30 E_TIMEOUT     The operation timed out.
          Case "UNKNOWNCOMMAND" : Return "This command is unknown."
          Case "UNDERLYING" : Return "Operating system generated error. See description for more details." ' 99 E_UNDERLYING  Operating system generated error. See description for more details.
          Case "UNKNOWN" : Return "Unknown error."                               ' 99 E_UNKNOWN     Unknown error.

        End Select

      Case "FIELDTYPE"
        Select Case UCase(Value)
          Case "UNIQUEIDENTIFIER" : Return "Id"
          Case "STRING", "CHAR", "VARCHAR" : Return "String"
          Case "TEXT" : Return "Memo"
          Case "SMALLINT", "BIGINT", "REAL" : Return "Number"
          Case "DATETIME" : Return "Date"
          Case "BIT" : Return "Bit"
        End Select

      Case "LANGUAGE"
        Select Case UCase(Value)
          Case "ARABIC" : Return "العربية"
          Case "BRASILEIRO" : Return "Português Brasileiro"
          Case "BULGARIAN" : Return "български"
          Case "CANADIEN" : Return "Français (Canadien)"
          Case "CHINESES" : Return "中文（简体）"
          Case "CROATIAN" : Return "Hrvatski"
          Case "CESKY" : Return "Česky"
          Case "DANSK" : Return "Dansk"
          Case "NEDERLANDS" : Return "Nederlands"
          Case "ENGLISHUK" : Return "English (UK)"
          Case "ENGLISHUS" : Return "English (International)"
          Case "SUOMI" : Return "Suomi"
          Case "FRANCAIS" : Return "Français (France)"
          Case "DEUTSCH" : Return "Deutsch"
          Case "GREEK" : Return "Ελληνικά"
          Case "HEBREW" : Return "עברית"
          Case "MAGYAR" : Return "Magyar"
          Case "ICELANDIC" : Return "Íslenska"
          Case "ITALIANO" : Return "Italiano"
          Case "JAPANESE" : Return "日本語"
          Case "KOREAN" : Return "한국어"
          Case "LITHUANIAN" : Return "Lietuvių"
          Case "NORSK" : Return "Norsk"
          Case "POLSKI" : Return "Polski"
          Case "PORTUGUES" : Return "Português"
          Case "ROMANA" : Return "Română"
          Case "RUSSIAN" : Return "Русский"
          Case "SERBIAN" : Return "Cрпски"
          Case "ESPANOL" : Return "Español"
          Case "SVENSK" : Return "Svensk"
          Case "TURKISH" : Return "Türkçe"
          Case "CYMRAEG" : Return "Cymraeg"
          ' An unlisted language name comes back unchanged, keeping its original case.
          Case Else : Return CStr(Value)
        End Select

    End Select
    ' This line is reached for an unknown type, or for an unmatched error or field code. The type
    ' keeps the caller's case, so GetText("FieldType", "int") returns "FieldType-int".
    Return sType & "-" & Value
PROC_ERR:
    DealError(Err.Description & " @ UCDatabase.GetText")
    Resume Next
  End Function
#End Region

#Region "Complex Packet Class (a group of Xelements"
  Function StringToPacket(ByVal sXml As String) As dbPacket
    On Error GoTo PROC_ERR
    ' StringToElement drops any text before the first "<", so a label written ahead of the XML is
    ' ignored.
    Return New dbPacket(XmlHelper.StringToElement(sXml))
PROC_ERR:
    DealError(Err.Description & " @ UCDatabase.StringToPacket")
    Resume Next
  End Function

  ''' <summary>
  ''' Builds a packet from comma-separated name=value pairs. Names are trimmed but values are not,
  ''' so "Name = Bob, Addr.City=Leeds" sets "Name" to " Bob" and "Addr\City" to "Leeds".
  ''' </summary>
  Function DebugToPacket(ByVal sText As String) As dbPacket
    On Error GoTo PROC_ERR
    Dim p As dbPacket = New dbPacket("Packet")  ' <Packet>
    Dim sField As String
    Dim sValue As String
    Dim aItem() As String
    ' A value cannot contain a comma, because the text is cut at every comma first.
    For Each sValue In sText.Split(","c)
      ' Only the text between the first and second "=" is kept, so "a=b=c" sets a to "b".
      aItem = sValue.Split("="c)
      sField = Trim(aItem(0))
      ' A blank piece, such as the one after a trailing comma, has no name and is skipped.
      If Len(sField) Then
        ' Dots become backslashes, the path separator that GetElement splits on.
        sField = Replace(sField, ".", "\")
        sValue = ""
        ' A name with no "=" gets an empty value.
        If aItem.Length > 1 Then sValue = aItem(1)
        p.Value(sField, True) = sValue
      End If
    Next
    Return p
PROC_ERR:
    DealError(Err.Description & " @ UCDatabase.StringToPacket")
    Resume Next
  End Function
#End Region

End Module
