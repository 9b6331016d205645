' Maintains a word index of companies in the CompanyWord table and turns word filters into SQL
' conditions for company queries. ProcessCustomCompany is dispatched by command: PRECREATE/PRESET
' fill in a display name, PREGET rewrites CompanyWord filters into an EXISTS clause, and
' CREATE/SET/DELETE keep the index and the linked Contact records in step with the company.
' GetWords walks a packet tree and collects distinct (word, class) pairs into a shared two-row
' array that later steps then edit in place. REINDEX empties the index and replays SET for every
' Company row.
Imports System.Data.SqlServerCe
Imports System.Data.SqlClient
Imports System.Data.Common
Imports System.Data.Odbc

Module Contacts

    Public Sub ProcessCustomCompany(ByVal sCommand As String, ByRef xValues As dbPacket)

        Dim iActionCount As Integer

        On Error GoTo ErrorHandler

        Dim iCounter As Integer
        Dim xCom1 As System.Data.Common.DbCommand
        Dim xReader As System.Data.Common.DbDataReader
        Dim sResult, sId, sName As String
        Dim sWhere As String = ""
        Dim sTemp As Object = ""
        ' Row 0 holds the word and row 1 its class code. Column 0 is never filled, so
        ' UBound(oWords, 2) = 0 means no words and loops start at 1.
        Dim oWords(1, 0) As String
        Dim xFilter As New dbFilter
        Dim xTels As New dbValues

        Select Case sCommand

            Case "REINDEX"
                ' The table is emptied first, so each replayed SET below finds no existing words
                ' to compare against and only inserts.
                xCom1 = Database.NewSqlCommand("truncate table CompanyWord", dbConn)
                xCom1.CommandTimeout = dbCommandTimeout
                iCounter = xCom1.ExecuteNonQuery()

                xCom1 = Database.NewSqlCommand("select * from Company", dbConn)
                xCom1.CommandTimeout = dbCommandTimeout
                xReader = xCom1.ExecuteReader

                If xReader IsNot Nothing Then
                    While xReader.Read

                        xTels = New dbValues
                        For iCounter = 0 To xReader.FieldCount - 1
                            Select Case xReader.GetName(iCounter).ToUpper
                                Case "SETTINGS"
                                    ' The SETTINGS column holds a serialized packet, so its
                                    ' contents are merged in as separate values instead of being
                                    ' stored as one value.
                                    xTels.Merge(StringToPacket(xReader.GetValue(iCounter)), False)
                                Case Else
                                    xTels.Value(xReader.GetName(iCounter).ToUpper) = xReader.GetValue(iCounter)
                            End Select
                        Next

                        ' The recursive SET call rebuilds the words for this row and also queues
                        ' the Contact update for any phone numbers.
                        ProcessCustomCompany("SET", xTels)

                        iActionCount += 1

                    End While
                End If

            Case "PRECREATE", "PRESET"

                ' A display name that the caller already supplied is kept.
                If Len(xValues.Value("Values\DisplayName")) Then Exit Sub

                sId = xValues.Value("Values\Company")
                sResult = xValues.Value("Values\Contact")

                ' For example, Contact "Ann" and Company "Acme" give "Ann, Acme", while Company
                ' "Acme" alone gives "Acme".
                sResult = sResult & IIf(Len(sResult) > 0 And Len(sId) > 0, ", ", "") & sId

                If Len(sResult) = 0 Then
                    sResult = xValues.Value("Values\Address", "")
                End If

                xValues.Value("Values\DisplayName") = sResult

                Exit Sub

            Case "PREGET"

                If Not xValues.HasSubPacket("Filter\CompanyWord") Then Exit Sub

                ' WHO, WHAT and WHERE map to the classes WW, WH and WE in GetWords, so each search
                ' term carries its class.
                For Each xWordFilter As dbPacket In xValues("Filter\CompanyWord", True).SubPackets
                    Select Case UCase(xWordFilter.Name)
                        Case "WHO", "WHAT", "WHERE"
                            GetWords(xWordFilter, oWords)
                    End Select
                Next

                For iCounter = 1 To UBound(oWords, 2)
                    ' Left(…, 2) turns the phone class WWT into WW, which matches how the words
                    ' were stored. Each term becomes a prefix match, and each clause ends in "
                    ' and".
                    sWhere &= " EXISTS (select id from CompanyWord cw where cw.CompanyId=Company.Id and cw.Word like N'" & Replace(oWords(0, iCounter), "'", "''") & "%' and cw.ClassType='" & Left(oWords(1, iCounter), 2) & "') and"
                Next

                If xValues.HasValue("Filter\TenantId") Then sWhere &= " TenantId=cast('" & Replace(xValues.Value("Filter\TenantId") & "", "'", "''") & "' as uniqueidentifier) and"

                ' The last three characters, "and", are removed. For example, " TenantId=… and"
                ' becomes " TenantId=… ".
                If Len(sWhere) Then xValues.Value("Exists") = Left(sWhere, Len(sWhere) - 3)

                ' The filter has now been expressed through Exists, so the whole Filter packet,
                ' TenantId included, is removed.
                xValues.Remove("Filter")

                Exit Sub

            Case "CREATE", "SET", "DELETE"

                ' If there is no top-level Id, the Id is taken from the filter.
                sId = xValues.Value("Id", xValues.Value("Filter\Id"))
                xValues.Value("DisplayName") = GetDisplayName(xValues)

                xValues.Value("Result") = ""
                xValues.Value("AddTel") = ""

                If sCommand = "DELETE" Then

                    ' Any Contact rows linked to this company through ForeignId are queued for
                    ' deletion. Escape keeps the id valid inside the XML.
                    Queue.QuickCommand("Delete", "<Entity>Contact</Entity><Filter><ForeignId>" & System.Security.SecurityElement.Escape(sId & "") & "</ForeignId></Filter>", Nothing, Nothing)

                Else

                    For Each xSubPacket As dbPacket In xValues.SubPackets
                        GetWords(xSubPacket, oWords)
                    Next

                    For iCounter = 1 To UBound(oWords, 2)
                        ' Phone words are stored under WW and are also gathered as Tel filters, so
                        ' one Contact record of ClassType CE is set for the company's numbers.
                        If oWords(1, iCounter) = "WWT" Then
                            oWords(1, iCounter) = "WW"
                            xFilter.Add("Tel", oWords(0, iCounter))
                        End If
                    Next

                    If xFilter.Count > 0 Then
                        xTels.Value("ForeignId") = sId
                        xTels.Value("Name") = xValues.Value("DisplayName")
                        xTels.Value("ClassType") = "CE"
                        xTels.Value("_Notes") = xValues.Value("Notes")
                        Queue.QuickCommand("Set", "<Entity>Contact</Entity>" & xFilter.OuterXml & xTels.OuterXml, Nothing, Nothing)
                    End If

                End If

                ' A new company has no existing index rows. For DELETE, oWords stays empty, so
                ' every row found below is deleted.
                If sCommand <> "CREATE" And Len(sId) Then

                    xCom1 = Database.NewSqlCommand("select * from CompanyWord where CompanyId=cast('" & Replace(sId, "'", "''") & "' as uniqueidentifier)", dbConn)
                    xCom1.CommandTimeout = dbCommandTimeout
                    xReader = xCom1.ExecuteReader

                    If xReader IsNot Nothing Then

                        While xReader.Read
                            For iCounter = 1 To UBound(oWords, 2)
                                If Len(oWords(0, iCounter)) Then
                                    ' A word that is already stored with the same class is
                                    ' blanked, so that it is not inserted again.
                                    If oWords(0, iCounter) = xReader("Word") And oWords(1, iCounter) = xReader("ClassType") Then
                                        oWords(0, iCounter) = ""
                                        Exit For
                                    End If
                                End If
                            Next

                            ' If the loop ran to the end without Exit For, the stored row matched
                            ' no current word, so its id is collected for deletion.
                            If iCounter > UBound(oWords, 2) Then
                                sWhere &= "'" & xReader("Id").ToString & "',"
                            End If

                        End While

                        If Len(sWhere) Then
                            xCom1 = Database.NewSqlCommand("delete from CompanyWord where id in (" & Left(sWhere, Len(sWhere) - 1) & ")", dbConn)
                            xCom1.CommandTimeout = dbCommandTimeout
                            iCounter = xCom1.ExecuteNonQuery()
                        End If

                    End If

                End If

                If sCommand = "DELETE" Then Exit Sub

                sWhere = ""

                For iCounter = 1 To UBound(oWords, 2)
                    If Len(oWords(0, iCounter)) > 0 Then
                        ' Words are cut to 50 characters and their quotes are doubled. Words
                        ' blanked above are skipped.
                        sWhere &= "insert into CompanyWord (CompanyId, Word, ClassType) values ('" & Replace(sId, "'", "''") & "',N'" & Replace(Left(oWords(0, iCounter), 50), "'", "''") & "','" & oWords(1, iCounter) & "'); "
                    End If

                    ' Inserts are sent in batches once the accumulated SQL passes 1000 characters.
                    ' The remainder is sent after the loop.
                    If Len(sWhere) > 1000 Then
                        xCom1 = Database.NewSqlCommand(sWhere, dbConn)
                        xCom1.CommandTimeout = dbCommandTimeout
                        xCom1.ExecuteNonQuery()
                        sWhere = ""
                    End If
                Next

                If Len(sWhere) > 0 Then
                    xCom1 = Database.NewSqlCommand(sWhere, dbConn)
                    xCom1.CommandTimeout = dbCommandTimeout
                    xCom1.ExecuteNonQuery()
                End If

        End Select

Cleanup:
        Exit Sub

' Errors are logged and execution resumes at the next statement, so one failure does not stop the
' rest of the command.
ErrorHandler:
        DealErrorSvr(Err.Description & "  @  Contacts.ProcessCustomContact")
        Resume Next

    End Sub

    ''' <summary>
    ''' Collects distinct (word, class) pairs from Packet and all its descendants into sWords,
    ''' appending columns after the last filled one.
    ''' </summary>
    Public Sub GetWords(ByVal Packet As dbPacket, ByRef sWords(,) As String)

        On Error GoTo ErrorHandler

        Dim iCounter As Integer
        Dim sWhat As String = "WH"

        ' The whole LOCATION subtree is skipped.
        Select Case UCase(Packet.Name)
            Case "LOCATION"
                Exit Sub
        End Select

        ' Only leaf packets contribute words. Parent packets just recurse into their children.
        If Packet.Count > 0 Then
            For Each xItem As dbPacket In Packet.SubPackets
                GetWords(xItem, sWords)
            Next
            Exit Sub
        End If

        ' The content is upper-cased, so stored words and the search terms in PREGET compare the
        ' same way.
        Dim sContent As String = UCase(Packet.ToString)
        Dim sCurrentword As String

        Select Case UCase(Packet.Name)
            Case "ID", "DIRECTORYID", "CHANGES", "TENANTID"
                Exit Sub

            Case "WHO", "CONTACT", "NAME", "COMPANY", "DISPLAYNAME", "EMAIL"
                sWhat = "WW"

            Case "PHONE", "PHONE1", "PHONE2", "PHONE3"
                sWhat = "WWT"
                ' Only the first phone number is indexed. Appending ";" guarantees that InStr
                ' finds one, so "123;456" gives InStr = 4 and Left 3 = "123", and a value with no
                ' ";" is kept whole.
                sContent = DigitsOnly(Left(sContent, InStr(sContent & ";", ";") - 1), False)

            Case "MOBILETEL", "HOMETEL", "WORKTEL"
                sWhat = "WWT"
                sContent = DigitsOnly(Left(sContent, InStr(sContent & ";", ";") - 1), False)

            Case "WHAT", "TYPE"
                ' Fields that match no case keep the default class WH.
                sWhat = "WH"

            Case "WHERE", "STREET", "ADDRESS", "TOWN", "POSTALCODE", "ZIP", "POSTCODE"
                sWhat = "WE"

        End Select
        For Each sCurrentword In WordsOnly(sContent, True).Split(",")
            If Len(sCurrentword) = 0 Then Continue For
            For iCounter = 1 To UBound(sWords, 2)
                ' If the same word with the same class is already present, it is not added a
                ' second time.
                If (sWords(0, iCounter) = sCurrentword And sWords(1, iCounter) = sWhat) Then Exit For
            Next
            If iCounter > UBound(sWords, 2) Then
                ' ReDim Preserve can only grow the last dimension, which is why each word occupies
                ' a column rather than a row.
                ReDim Preserve sWords(1, iCounter)
                sWords(0, iCounter) = sCurrentword
                sWords(1, iCounter) = sWhat
            End If
        Next

Cleanup:
        Exit Sub

ErrorHandler:
        DealErrorSvr(Err.Description & "  @  Contacts.GetWords")
        Resume Next

    End Sub

    ''' <summary>
    ''' Builds "Contact, Company" from the top-level fields. It falls back to Contact alone, then to
    ''' Company alone, and yields Company's value (possibly empty) when Contact is empty.
    ''' </summary>
    Private Function GetDisplayName(ByVal xContact As dbPacket) As String

        On Error GoTo ErrorHandler

        Dim sTemp, sId As String

        sId = xContact.Value("Contact")
        sTemp = xContact.Value("Company")

        ' For example, Contact "Ann" with an empty Company returns "Ann" through the ElseIf
        ' branch.
        If Len(sId) > 0 And Len(sTemp) > 0 Then
            GetDisplayName = sId & ", " & sTemp
            Exit Function
        ElseIf Len(sId) > 0 Then
            GetDisplayName = sId
            Exit Function
        End If

        GetDisplayName = sTemp

Cleanup:
        Exit Function

ErrorHandler:
        DealErrorSvr(Err.Description & "  @  Contacts.GetDisplayName")
        Resume Next

    End Function

End Module
