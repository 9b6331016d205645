Imports UCClient

''' <summary>
''' One hosted address book: Config is its ADDRESSBOOK entity as the server sends it. Its entries are the
''' server's Contact entities whose DirectoryId is the address book's Id; Search looks them up there.
''' </summary>
Public Class DirectoryHost
    Public Config As New dbPacket("AddressBook")
    Public Loaded As Boolean = False

    ''' <summary>Takes the entity's values (over those already held) and loads the address book again.</summary>
    Public Sub Initalize(Packet As dbPacket)
        On Error GoTo derr
        GoTo lSkipErr
derr:
        DealError(Err.Description & "  @  DirectoryHost.Initalize")
        Resume Next
lSkipErr:
        Config.Merge(Packet, False)
        Unload()
        Load()
    End Sub

    ''' <summary>Marks the address book ONLINE on the server; Loaded stays False while that fails, so the timer tries again.</summary>
    Public Sub Load()
        On Error GoTo derr
        GoTo lSkipErr
derr:
        DealError(Err.Description & "  @  DirectoryHost.Load")
        Resume Next
lSkipErr:
        Loaded = scSession.dbSet("ADDRESSBOOK", New dbFilter("Id", Config.Id), New dbValues("State=ONLINE")).Success
    End Sub

    Public Sub Unload()
        Loaded = False
    End Sub

    ''' <summary>
    ''' The address book's entries that match the filter: Telephone is the number (Tel); any other field but
    ''' MaxRows and CountryCode is looked for within that field. At most MaxRows entries; each gets its
    ''' ContactName from its Name.
    ''' </summary>
    Public Function Search(Filter As dbPacket) As dbResult
        On Error GoTo derr
        GoTo lSkipErr
derr:
        DealError(Err.Description & "  @  DirectoryHost.Search")
        Resume Next
lSkipErr:
        Dim xFilter As New dbFilter("DirectoryId", Config.Id)
        For Each x As dbPacket In Filter.SubPackets
            Select Case UCase(x.Name)
                Case "MAXROWS", "COUNTRYCODE"
                Case "TELEPHONE"
                    xFilter.Add("Tel", x.InnerText)
                Case Else
                    If Len(x.InnerText) > 0 Then
                        Dim xLike As dbPacket = x.Clone()
                        xLike.Attribute("Operator") = "LIKE"
                        xFilter.Append(xLike)
                    End If
            End Select
        Next
        Dim rslt As dbResult = scSession.dbGet("CONTACT", xFilter, Nothing, Nothing, New dbOptions("MaxRows=" & Val(Filter.Value("MaxRows", 25))))
        If rslt.Success Then
            For Each xEntry As dbPacket In rslt.Entities
                If Not xEntry.HasValue("ContactName") Then xEntry.Value("ContactName") = xEntry.Value("Name", "")
            Next
        End If
        Return rslt
    End Function
End Class
