''' <summary>
''' Initialize runs the loading form's startup once per process: it sets gRunAsMdi, keeps the passed
''' command in gMdiCommand, creates gfrmLoad and calls its load handler directly with no sender or
''' event data. Later calls, and the parameterless overload, skip all of that and return
''' gMdiRes.Success.
''' </summary>
Public Module MdiHelper
    Public gRunAsMdi As Boolean = False
    Public gFormTest As frmTest = Nothing
    Public gMdiCommand As String = ""
    Public gMdiRes As New UCClient.dbResult

    Public Function Initialize() As Boolean
        On Error GoTo ErrHandler
        Return Initialize("", "")
        Exit Function
ErrHandler:
        Common.DealError(Err.Description & "  @  MdiHelper.Initialize")
        Resume Next
    End Function
    Public Function Initialize(ByVal sCommand As String, ByVal sLanguage As String) As Boolean
        On Error GoTo ErrHandler
        If gRunAsMdi Then Return gMdiRes.Success
        gRunAsMdi = True
        gMdiCommand = sCommand
        gfrmLoad = New frmLoad
        gfrmLoad.frmLoad_Load(Nothing, Nothing)
        Return gMdiRes.Success
        Exit Function
ErrHandler:
        Common.DealError(Err.Description & "  @  MdiHelper.Initialize")
        Resume Next
    End Function

End Module
