Option Strict Off
Option Explicit On

Imports System.Data.Common
Imports SqlServerOnMariaDb
Imports System.Data.SqlServerCe
Imports System.Data.OleDb
Imports System.IO
Imports System.Security.AccessControl
Imports System.Threading


Module Database
    ''' <summary>
    ''' Opened by InitDb only when TPS.mdb sits next to the executable, and reset to Nothing if the
    ''' open does not reach the Open state, so callers must test it for Nothing before use.
    ''' </summary>
    Public gTpsConn As OleDbConnection = Nothing
    Public gTpsIntCode As String = "0046"
    Public gTpsStdCode As String = "0"
    ''' <summary>
    ''' Holds the text of the last error caught by the InitDb or InitDbSql handlers. InitDbSql
    ''' clears it before running a script and treats any text left afterwards as failure, and InitDb
    ''' clears it after steps whose errors are only reported.
    ''' </summary>
    Public DbError As String
    ''' <summary>
    ''' Shared connection used by InitDbSql, dbQuickSql, dbQuickScalar and every command, adapter
    ''' and CE factory below. InitDb sets it and DbCheck replaces it when it is no longer open.
    ''' </summary>
    Public dbConn As DbConnection
    ''' <summary>
    ''' Overwritten on every OpenConnection or OpenConnectionCE call from the Machine\CommandTimeout
    ''' setting, so this initial value only lasts until the first connection is made.
    ''' </summary>
    Public dbCommandTimeout As Integer = 30000
    ''' <summary>
    ''' Refreshed on every connection open from the Commit branding text, which falls back to the
    ''' Machine\Commit setting and then to "1".
    ''' </summary>
    Public dbCommit As Boolean = True
    ''' <summary>
    ''' True only when the Machine\DeviceState setting is false. It is re-read on every connection
    ''' open.
    ''' </summary>
    Public NoDeviceState As Boolean = False
    Public Const dbB1 As String = "["
    Public Const dbB2 As String = "]"
    Public Const dbQ1 As String = "'"
    Public Const dbQ2 As String = "'"
    ''' <summary>
    ''' Catalog name on SQL Server and, in the CE branch of InitDb, the base name of the .sdf file.
    ''' InitDb and DbCheck both open it.
    ''' </summary>
    Public dbName As String
    Public dbState As String
    ''' <summary>
    ''' Filled by InitDbVars with the Id of the SYSTEM user, which is created there when it is
    ''' missing.
    ''' </summary>
    Public gSystemUserId As String = ""
    ''' <summary>
    ''' Filled by InitDbVars with the Id of the Enterprise row whose Local column is non-zero, which
    ''' is created there when none exists.
    ''' </summary>
    Public gEnterpriseId As String = ""
    Public gRunAsExe As Boolean
    ''' <summary>
    ''' When True, every factory below returns SQL Server Compact objects instead of SqlClient ones,
    ''' and InitDb and OpenConnection go through OpenConnectionCE.
    ''' </summary>
    Public gUseCE As Boolean
    ''' <summary>
    ''' Makes OpenConnection target the (localdb)\v11.0 server instead of a named instance, and
    ''' makes dbQuickSql skip its HasRows test.
    ''' </summary>
    Public gLocalDb As Boolean

    ''' <summary>
    ''' InitDbVars compares this against the stored length of Device.ShortName and widens the name
    ''' columns of many tables to this size when the two differ.
    ''' </summary>
    Public Const MaxNameLen As Integer = 255          'Max255!
    ''' <summary>
    ''' Both this list and SettingsFields start and end with a comma, so BuildSqlFields can search
    ''' for ",NAME," and match only whole field names. For example, STATE does not match inside
    ''' DNDSTATE.
    ''' </summary>
    Public Const SpecialFields As String = ",HOSTID,HOSTSESSIONIP,STATE,DIRECTIONSTATE,CONTACTSTATE,DNDSTATE,FORWARDSTATE,USERSTATE,AGENTSTATE,MESSAGESTATE,CURRENTTEL,CURRENTDEVICEID,REGISTEREDDEVICES,ACDGROUPS,REASON,CHANGES,"
    Public Const SettingsFields As String = ",DEPARTMENT,ABSENCETEXT,HIDE,AVAILABILITY,AVAILABILITYUNTIL,NEXTAVAILABILITY,NEXTAVAILABILITYUNTIL,PHOTO,"
    Public Const gApplicationName As String = "UnifiedCommunications"

    ''' <summary>
    ''' Prepares all storage at startup, in this order: it opens the optional TPS.mdb, then either
    ''' opens or seeds the CE file, or makes sure the SQL Server database exists (dropping it first
    ''' if asked, then creating or attaching it and running the embedded script on it). Finally it
    ''' applies any extra *.sql files in the program folder, in sorted order.
    ''' </summary>
    Public Sub InitDb()
        ' Errors are reported through DealErrorSvr, at most 25 times, and execution resumes at the
        ' next statement. Later steps therefore test connections for Nothing, or test Count,
        ' instead of relying on an exception.
        On Error GoTo L0

        GoTo L1
L0:
        DbError = Err.Description
        Dim Count As Integer
        Count = Count + 1
        If (Count <= 25) Then DealErrorSvr(DbError & "  @  InitDb")
        Resume Next
L1:
        Dim dbCmd As DbCommand
        ' Static, so it survives repeated calls in one process. Scripts that failed are recorded
        ' here as ",path," and are not retried until the process restarts.
        Static sDoneFiles As String = ""
        Dim DBRd As DbDataReader
        Dim sFileData As String
        Dim colFiles As System.Collections.ObjectModel.ReadOnlyCollection(Of String)
        Dim colList As List(Of String)

        ' The command is created first and pointed at different connections in turn: master for
        ' the existence checks and CREATE statements, or the target database.
        dbCmd = NewSqlCommand()
        DBRd = Nothing
        colList = New List(Of String)
        ' Count is cleared so that the jump at the sys.databases check reacts only to errors
        ' raised from here onward.
        Count = 0

        gCurrPath = My.Application.Info.DirectoryPath & "\"
        Directory.CreateDirectory(gCurrPath & "Files")

        If Common.Exist(gCurrPath & "TPS.mdb") Then
            gTpsConn = New OleDbConnection
            ' The Jet 4.0 OLE DB provider is available only to 32-bit processes, so a 64-bit
            ' process opens the same .mdb file through the ACE provider instead.
            If Environment.Is64BitProcess Then
                gTpsConn.ConnectionString = "Provider=Microsoft.Ace.OLEDB.12.0;Data source=" & gCurrPath & "TPS.mdb"
            Else
                gTpsConn.ConnectionString = "Provider=Microsoft.Jet.OLEDB.4.0;Data source=" & gCurrPath & "TPS.mdb"
            End If
            gTpsConn.Open()
            If gTpsConn.State <> Data.ConnectionState.Open Then gTpsConn = Nothing
        End If


        DbError = ""
        ' CE mode opens the local .sdf file directly and never runs the SQL Server creation steps
        ' or the embedded script.
        If gUseCE Then
            dbConn = OpenConnectionCE("UCServer")
            If dbConn Is Nothing Then
                'copy default database
                Dim sFilename As String = System.Environment.GetFolderPath(System.Environment.SpecialFolder.CommonApplicationData) & "\" & gAppName & "\" & dbName & ".sdf"
                My.Computer.FileSystem.WriteAllBytes(sFilename, My.Resources.UCserver_sdf, False)
                dbConn = OpenConnectionCE("UCServer")
            End If
        Else
            ' When -DeleteDatabase appears anywhere on the command line, in any letter case, the
            ' database is dropped through master. The existence check below then finds nothing,
            ' and a fresh database is created.
            If InStr(Command(), "-DeleteDatabase", vbTextCompare) <> 0 Then
                dbCmd.Connection = OpenConnection("Master")
                dbCmd.CommandText = "Drop Database " & dbName
                dbCmd.ExecuteNonQuery()
                If dbCmd.Connection IsNot Nothing Then dbCmd.Connection.Close()
                DbError = ""

            End If
            ' Without a connection to master nothing can be checked or created, so the routine
            ' goes straight to cleanup.
            dbCmd.Connection = OpenConnection("Master")
            If dbCmd.Connection Is Nothing Then GoTo L5
            dbCmd.CommandText = "select * from sys.databases where name='" & dbName & "'"
            DBRd = dbCmd.ExecuteReader
            ' A non-zero Count means the handler caught an error after Count was reset, for
            ' example a failed ExecuteReader, so the reader cannot be trusted and the routine goes
            ' to cleanup.
            If Count > 0 Then GoTo L5
            ' The database already exists, so the routine opens it and skips creation and the
            ' embedded script, going straight to the extra script files.
            If DBRd.Read Then
                dbConn = Nothing
                dbConn = OpenConnection(dbName)
                If dbConn Is Nothing Then GoTo L5
                GoTo L4
            End If

            ' The Machine\DbFilePath setting chooses where the .mdf and .ldf files go. When it is
            ' empty, the CommonApplicationData folder for the application is used.
            Dim sDbFiles As String = Common.GetSetting("Machine\DbFilePath", "")
            If Len(sDbFiles) = 0 Then sDbFiles = System.Environment.GetFolderPath(System.Environment.SpecialFolder.CommonApplicationData) & "\" & gAppName

            ' The open reader is closed and a new master connection is opened before any CREATE
            ' DATABASE statement is issued on this command.
            If DBRd IsNot Nothing Then DBRd.Close()
            dbCmd.Connection.Close()
            dbCmd.Connection = OpenConnection("Master")
            If Len(sDbFiles) = 0 Then
                'local database only - create new
                dbCmd.CommandText = "Create Database " & dbName & " COLLATE Latin1_General_CI_AS;"
                If dbCmd.Connection Is Nothing Then GoTo L5
                dbCmd.ExecuteNonQuery()
                DbError = ""
            Else
                ' The folder must end with a separator because file names are appended directly.
                ' For example, "D:\Data" becomes "D:\Data\".
                If Len(sDbFiles) > 0 AndAlso Right(sDbFiles, 1) <> "\" Then sDbFiles = sDbFiles & "\"

                ' When the data file is already in the folder, no CREATE is issued here, and the
                ' connection attempts below go ahead against whatever the server already knows.
                If Not Common.Exist(sDbFiles & dbName & ".mdf") Then
                    Dim OldWindowsDirectory As String = "C:\Windows.old\windows\System32\Config\systemprofile\"
                    ' Data and log files found under the fixed Windows.old profile path are copied
                    ' into the target folder and attached with FOR ATTACH, instead of a new empty
                    ' database being created.
                    If Common.Exist(OldWindowsDirectory & "UCServer.mdf") Then
                        FileCopy(OldWindowsDirectory & "UCServer.mdf", sDbFiles & "UCServer.mdf")
                        FileCopy(OldWindowsDirectory & "UCserver_log.ldf", sDbFiles & "UCserver_log.ldf")

                        ' The current process identity is given full control of both files before
                        ' the attach statement runs.
                        SetAccessControl(sDbFiles & dbName & ".mdf")
                        SetAccessControl(sDbFiles & dbName & "_log.ldf")

                        dbCmd.CommandText = "Create Database " & dbName & " ON (NAME=" & dbName & ", FILENAME = '" & sDbFiles & dbName & ".mdf')  LOG ON (NAME=" & dbName & "_LOG, FILENAME = '" & sDbFiles & dbName & "_log.ldf') for attach;"
                        If dbCmd.Connection Is Nothing Then GoTo L5
                        dbCmd.ExecuteNonQuery()
                        DbError = ""
                    Else
                        'create new
                        dbCmd.CommandText = "Create Database " & dbName & " ON (NAME=" & dbName & ", FILENAME = '" & sDbFiles & dbName & ".mdf')  LOG ON (NAME=" & dbName & "_LOG, FILENAME = '" & sDbFiles & dbName & "_log.ldf') COLLATE Latin1_General_CI_AS;"
                        If dbCmd.Connection Is Nothing Then GoTo L5
                        dbCmd.ExecuteNonQuery()
                        DbError = ""

                        SetAccessControl(sDbFiles & dbName & ".mdf")
                        SetAccessControl(sDbFiles & dbName & "_log.ldf")
                    End If
                End If

            End If

            ' The new database may not accept connections immediately, so up to 20 attempts are
            ' made one second apart. Errors during an attempt are swallowed, and the normal
            ' handler is restored afterwards.
            Dim tries As Integer
            For tries = 1 To 20
                On Error Resume Next
                dbConn = Nothing
                dbConn = OpenConnection(dbName)
                On Error GoTo L0
                If dbConn Is Nothing = False Then Exit For
                Thread.Sleep(1000)
            Next
            ' A For loop that never exits early leaves tries at 21, so a value above 20 means all
            ' 20 attempts failed.
            If tries > 20 Then
                DealErrorSvr("Could not connect to '" & dbName & "' database")
                GoTo L5
            Else
                ' The embedded schema script runs only on a database that was created or attached
                ' in this call, never on one that already existed.
                InitDbSql(My.Resources.ucserver_sql.ToString())
            End If

        End If
' Both the existing-database path and the end of the CE path continue here to apply additional
' scripts.
L4:
        Dim iCount As Integer = 0
        ' Only the top level of the program folder is searched. The embedded script's own file
        ' name is skipped, as is any file that already failed in this process.
        colFiles = My.Computer.FileSystem.GetFiles(gCurrPath, FileIO.SearchOption.SearchTopLevelOnly, "*.sql")
        For Each cFullFileName As String In colFiles
            If InStr(cFullFileName, "\ucserver.sql", vbTextCompare) > 0 Then Continue For
            If InStr(sDoneFiles, "," & cFullFileName & ",", vbTextCompare) > 0 Then Continue For
            colList.Add(cFullFileName)
        Next

        ' Sorting makes the scripts run in name order, so 001_add.sql runs before 002_alter.sql.
        colList.Sort()

        For Each cFullFileName As String In colList
            sFileData = My.Computer.FileSystem.ReadAllText(cFullFileName)
            If Len(sFileData) > 0 Then
                ' A script that succeeds is renamed to .done, so the *.sql search will not find it
                ' on the next start. A script that fails keeps its name and is reported with the
                ' error text.
                If InitDbSql(sFileData) Then
                    Rename(cFullFileName, Replace(cFullFileName, ".sql", ".done"))
                Else
                    DealErrorSvr("Could not modify database: " & DbError)
                    sDoneFiles = sDoneFiles & "," & cFullFileName & ","
                End If
            End If
        Next

        ServerDiagnostics("RESPONSE", "InitDB complete")
' Cleanup closes only the command's own connection, which is master or a temporary one. The shared
' dbConn opened above stays open for the rest of the program.
L5:
        If DBRd IsNot Nothing Then DBRd.Close()
        If dbCmd.Connection IsNot Nothing Then dbCmd.Connection.Close()
        dbCmd.Dispose()

    End Sub

    ''' <summary>
    ''' Adds an Allow rule granting FullControl to the current Windows identity on the given file.
    ''' Because of On Error Resume Next, a missing file or a denied ACL change is silently ignored.
    ''' </summary>
    Public Sub SetAccessControl(ByVal sFile As String)
        On Error Resume Next
        Dim oFileSecurity As FileSecurity = File.GetAccessControl(sFile)

        oFileSecurity.AddAccessRule(New FileSystemAccessRule(System.Security.Principal.WindowsIdentity.GetCurrent().User, FileSystemRights.FullControl, AccessControlType.Allow))
        File.SetAccessControl(sFile, oFileSecurity)
    End Sub

    ''' <summary>
    ''' Splits the script at every semicolon and runs each non-empty piece with ExecuteNonQuery on
    ''' dbConn. A failing statement is reported and skipped, and the rest still run. The result is
    ''' False when dbConn is missing or when any statement left text in DbError.
    ''' </summary>
    Public Function InitDbSql(ByVal sSql As String) As Boolean
        On Error GoTo L0

        GoTo L1
L0:
        DbError = Err.Description
        Dim Count As Integer
        Count = Count + 1
        If (Count <= 25) Then DealErrorSvr(DbError & "  @  InitDbSql")
        Resume Next
L1:
        Dim dbCmd As DbCommand
        Dim s As String

        If dbConn Is Nothing Then Return False

        dbCmd = NewSqlCommand()
        ' DbError is cleared so that only errors from this script decide the return value.
        DbError = ""
        dbCmd.Connection = dbConn
        For Each s In sSql.Split(";"c)
            If Len(s) > 0 Then
                dbCmd.CommandText = s
                Dim x As Integer
                x = x + 1
                If x < 100 Then
                End If
                ' Each statement is written to the SQL diagnostics channel before it runs.
                ServerDiagnostics("SQL", s)
                dbCmd.ExecuteNonQuery()
            End If
        Next

        dbCmd.Dispose()
        If Len(DbError) > 0 Then Return False Else Return True
    End Function

    ''' <summary>
    ''' Seeds the rows the server depends on and loads their Ids into globals. It then applies
    ''' schema upgrades that are detected at run time. Every step checks first, so running it on
    ''' each start does not create duplicates. Any error is reported and the next statement runs.
    ''' </summary>
    Public Sub InitDbVars()
        On Error GoTo L0
        GoTo L1
L0:
        DealErrorSvr(Err.Description & "  @  InitDbVars")
        Resume Next
L1:
        Dim i As Integer
        Dim v As Object
        ' The default policy and the Administrators policy are looked up by fixed Ids and inserted
        ' only when the count returned is zero.
        i = dbQuickScalar("select count(*) from Policy where id='10000000-1000-1000-1000-100000000c01'")
        If i = 0 Then dbQuickScalar("INSERT INTO Policy (Id, Name) VALUES('10000000-1000-1000-1000-100000000c01',N'(" & QT("Default", False, "", "") & ")')")
        i = dbQuickScalar("select count(*) from Policy where id='10000000-1000-1000-1000-100000000c04'")
        If i = 0 Then dbQuickScalar("INSERT INTO Policy (Id, Name, Settings) VALUES('10000000-1000-1000-1000-100000000c04',N'" & QT("Administrators", False, "", "") & "','<Settings><OtherAvailability>1</OtherAvailability><OtherHistory>1</OtherHistory><Administrator>1</Administrator></Settings>')")
        ' The master tenant row uses a fixed Id. The SYSTEM user and the branded admin user below
        ' are both linked to this same Id.
        i = dbQuickScalar("select count(*) from Tenant where id='ffffffff-ffff-ffff-ffff-ffffffffffff'")
        If i = 0 Then dbQuickScalar("INSERT INTO [Tenant] (Id, ShortName, Name) VALUES('ffffffff-ffff-ffff-ffff-ffffffffffff','MASTER',N'(" & QT("Master tenant", False, "", "") & ")')")

        ' An existing SYSTEM user is reused. Otherwise a new GUID is created and the user is
        ' inserted as hidden, as tenant admin, and with the Administrators policy Id seeded above.
        v = dbQuickScalar("select Id from [User] where shortname='SYSTEM'")
        If v IsNot Nothing AndAlso Len(v.ToString()) > 0 Then
            gSystemUserId = v.ToString()
        Else
            gSystemUserId = Common.GetGuid(False)
            ' The password column receives EncodeHash of a "user:UnifiedCommunications:password"
            ' string, the same form used for the branded admin user below.
            dbQuickScalar("INSERT INTO [User] (Id, ShortName, Name, PolicyId, Password, ClassType, TenantId, Settings) VALUES('" & gSystemUserId & "','SYSTEM',N'" & QT("System", False, "", "") & "','10000000-1000-1000-1000-100000000c04','" & Common.EncodeHash("system:UnifiedCommunications:SYSTEM_PASSWORD_PLACEHOLDER") & "','UU','ffffffff-ffff-ffff-ffff-ffffffffffff','<Settings><Hide>1</Hide><TenantAdmin>1</TenantAdmin></Settings>')")
        End If

        ' The AdminUser branding text is upper-cased to become the ShortName. For example, "Admin"
        ' gives ShortName ADMIN, and the hash input is "admin:UnifiedCommunications:" followed by
        ' the AdminPassword branding text.
        Dim cAdminUser As String = UCase(GetBrandingText("AdminUser", ""))
        If Len(cAdminUser) > 0 Then
            ' Appending an empty string turns a missing row, returned as Nothing, into "", so the
            ' length test works.
            Dim sExistingUser As String = dbQuickScalar("select ShortName from [User] where shortname='" & dbSafe(cAdminUser) & "'") & ""
            If Len(sExistingUser) = 0 Then
                Dim cPassword As String = EncodeHash(LCase(cAdminUser) + ":UnifiedCommunications:" & GetBrandingText("AdminPassword", ""))
                dbQuickScalar("INSERT INTO [User] (Id, ShortName, Name, PolicyId, Password, ClassType, TenantId, Settings) VALUES('" & Common.GetGuid(False) & "','" & dbSafe(cAdminUser) & "',N'" & dbSafe(cAdminUser) & "','10000000-1000-1000-1000-100000000c04','" & cPassword & "','UU','ffffffff-ffff-ffff-ffff-ffffffffffff','<Settings><Hide>1</Hide><TenantAdmin>1</TenantAdmin></Settings>')")
            End If
        End If

        ' The default Site is created only when the Site table has no rows at all.
        i = dbQuickScalar("select count(*) from Site")
        If i = 0 Then dbQuickScalar("INSERT INTO Site (Id, Name) VALUES('" & Common.GetGuid(False) & "',N'" & QT("Default", False, "", "") & "')")

        ' The DefaultEquipment branding text has its quotes doubled and becomes the Settings of a
        ' "Default" equipment row. That row is inserted only when the Equipment table returns no
        ' name for its first row.
        Dim sDefEquip As String = Replace(GetBrandingText("DefaultEquipment", ""), "'", "''")
        If Len(sDefEquip) > 0 Then
            Dim sEquipName As String = dbQuickScalar("select Name from Equipment") & ""
            If Len(sEquipName) = 0 Then
                dbQuickScalar("INSERT INTO Equipment (Name, ClassType, Settings) VALUES(N'" & QT("Default", False, "", "") & "','EP','" & sDefEquip & "')")
            End If
        End If

        i = dbQuickScalar("select count(*) from Directory where id='10000000-1000-1000-1000-100000000c03'")
        If i = 0 Then dbQuickScalar("INSERT INTO Directory (Id, Name) VALUES('10000000-1000-1000-1000-100000000c03',N'" & QT("Unknown", False, "", "") & "')")
        i = 1
        If i = 0 Then dbQuickScalar("INSERT INTO Skill (Id, Name) VALUES('10000000-1000-1000-1000-100000000c05',N'" & QT("Default", False, "", "") & "')")
        ' The local Enterprise row is reused when present. Otherwise it is created with a Settings
        ' packet that records the creation time and the ENGLISHUK language.
        v = dbQuickScalar("select Id from Enterprise where local <> 0")
        If v IsNot Nothing Then
            gEnterpriseId = v.ToString
        Else
            Dim dbPack As dbPacket
            dbPack = New dbPacket("Settings")
            dbPack.Value("Created", Nothing) = Now()
            dbPack.Value("Language", Nothing) = "ENGLISHUK"
            gEnterpriseId = Common.GetGuid(False)
            dbQuickScalar("INSERT INTO Enterprise (Id, Local, Name, Settings) VALUES('" & gEnterpriseId & "',1,N'" & QT("Unknown", False, "", "") & "','" & dbPack.OuterXml & "')")
        End If

        ' The stored license settings are applied only when a SystemPage row with Id LICENSE
        ' exists.
        v = dbQuickScalar("select Settings from SystemPage where Id='LICENSE'")
        If v IsNot Nothing Then
            ProcessCustomLicense("SET", StringToPacket(v.ToString()))
        End If

        ' gArchive is built from the ARCHIVE page. When that row is missing, an empty string is
        ' passed to StringToPacket.
        gArchive = StringToPacket(dbQuickScalar("select Settings from SystemPage where Id='ARCHIVE'") & "")

        'Changes to database done later
        v = dbQuickScalar("select Count(ClassType) from Computer")
        If v Is Nothing Then
            dbQuickScalar("alter table Computer add ClassType varchar(2) NULL")
            dbQuickScalar("update Computer set ClassType='PC'")
        End If

        ' The same test applied to a whole table: when counting Tenant fails, the table is created
        ' and a TenantId column is added to eight existing tables.
        v = dbQuickScalar("select count(*) from Tenant")
        If v Is Nothing Then
            dbQuickScalar("CREATE TABLE [dbo].[Tenant]([Id] [uniqueidentifier] ROWGUIDCOL  NOT NULL DEFAULT (newid()), [ShortName] [varchar](255) NULL CONSTRAINT [DF_Tenant_ShortName]  DEFAULT (''), [Name] [nvarchar](255) NULL, [Settings] [ntext] NULL, CONSTRAINT [PK_Tenant] PRIMARY KEY CLUSTERED ([Id] ASC)WITH (PAD_INDEX  = OFF, STATISTICS_NORECOMPUTE  = OFF, IGNORE_DUP_KEY = OFF, ALLOW_ROW_LOCKS  = ON, ALLOW_PAGE_LOCKS  = ON) ON [PRIMARY]) ON [PRIMARY] TEXTIMAGE_ON [PRIMARY];")
            dbQuickScalar("alter table AddressBook add TenantId uniqueidentifier NULL")
            dbQuickScalar("alter table CallHistory add TenantId uniqueidentifier NULL")
            dbQuickScalar("alter table Company add TenantId uniqueidentifier NULL")
            dbQuickScalar("alter table Computer add TenantId uniqueidentifier NULL")
            dbQuickScalar("alter table Contact add TenantId uniqueidentifier NULL")
            dbQuickScalar("alter table Device add TenantId uniqueidentifier NULL")
            dbQuickScalar("alter table Policy add TenantId uniqueidentifier NULL")
            dbQuickScalar("alter table [User] add TenantId uniqueidentifier NULL")
        End If

        ' The report templates carry SmallData 'v1'. When none with that marker exists, any older
        ' templates with non-empty SmallData are deleted and the seven templates below are
        ' inserted.
        i = dbQuickScalar("select count(*) from ExtraData where [Type]='TEMPLATE' and SmallData='v1'")
        If i = 0 Then
            dbQuickScalar("delete from ExtraData where [Type]='TEMPLATE' and len(SmallData) > 0")

            ' @Settings is replaced by each template's Name and its JSON Data. Quotes inside the
            ' JSON appear doubled only because of Visual Basic string syntax.
            Dim cTemplate As String = "insert into ExtraData (EntityType, [Type], SmallData, Settings) VALUES('US', 'TEMPLATE', 'v1',N'<Settings>@Settings</Settings>')"

            dbQuickScalar(Replace(cTemplate, "@Settings", "<Name>""Calls by direction - This week""</Name><Data>{""criteria"":[{""filter"":""date_range"",""config"":{""format"":""DD/MM/YYYY"",""start"":""this_week"",""end"":""this_week""}},{""filter"":""chart_type"",""select"":""bar_chart""},{""filter"":""series_1"",""select"":""day_of_week""},{""filter"":""series_2"",""select"":""direction""},{""filter"":""values"",""select"":""no_calls""}],""filters"":[{""filter"":""external_internal"",""config"":{""select"":""ft_ext_int_ext""}}]}</Data>"))
            dbQuickScalar(Replace(cTemplate, "@Settings", "<Name>""Calls by duration - This week""</Name><Data>{""criteria"":[{""filter"":""date_range"",""config"":{""format"":""DD/MM/YYYY"",""start"":""this_week"",""end"":""this_week""}},{""filter"":""chart_type"",""select"":""stacked_bar_chart""},{""filter"":""series_1"",""select"":""day_of_week""},{""filter"":""series_2"",""select"":""duration""},{""filter"":""values"",""select"":""no_calls""}],""filters"":[{""filter"":""external_internal"",""config"":{""select"":""ft_ext_int_ext""}}]}</Data>"))
            dbQuickScalar(Replace(cTemplate, "@Settings", "<Name>""Calls by direction - Yesterday""</Name><Data>{""criteria"":[{""filter"":""date_range"",""config"":{""format"":""DD/MM/YYYY"",""start"":""yesterday"",""end"":""yesterday""}},{""filter"":""chart_type"",""select"":""stacked_bar_chart""},{""filter"":""series_1"",""select"":""time_of_day""},{""filter"":""series_2"",""select"":""direction""},{""filter"":""values"",""select"":""no_calls""}],""filters"":[{""filter"":""external_internal"",""config"":{""select"":""ft_ext_int_ext""}}]}</Data>"))
            dbQuickScalar(Replace(cTemplate, "@Settings", "<Name>""Calls by duration - Yesterday""</Name><Data>{""criteria"":[{""filter"":""date_range"",""config"":{""format"":""DD/MM/YYYY"",""start"":""yesterday"",""end"":""yesterday""}},{""filter"":""chart_type"",""select"":""stacked_bar_chart""},{""filter"":""series_1"",""select"":""time_of_day""},{""filter"":""series_2"",""select"":""duration""},{""filter"":""values"",""select"":""no_calls""}],""filters"":[{""filter"":""external_internal"",""config"":{""select"":""ft_ext_int_ext""}}]}</Data>"))
            dbQuickScalar(Replace(cTemplate, "@Settings", "<Name>""Missed calls - Yesterday""</Name><Data>{""criteria"":[{""filter"":""date_range"",""config"":{""format"":""DD/MM/YYYY"",""start"":""yesterday"",""end"":""yesterday""}},{""filter"":""chart_type"",""select"":""bar_chart""},{""filter"":""series_1"",""select"":""time_of_day""},{""filter"":""series_2"",""select"":""none""},{""filter"":""values"",""select"":""no_calls""}],""filters"":[{""filter"":""external_internal"",""config"":{""select"":""ft_ext_int_ext""}},{""filter"":""missed"",""select"":""missed""},{""filter"":""answered_missed"",""config"":{""select"":""ft_ans_miss_miss""}}]}</Data>"))
            dbQuickScalar(Replace(cTemplate, "@Settings", "<Name>""Calls by direction - This month""</Name><Data>{""criteria"":[{""filter"":""date_range"",""config"":{""format"":""DD/MM/YYYY"",""start"":""this_month"",""end"":""this_month""}},{""filter"":""chart_type"",""select"":""line_chart""},{""filter"":""series_1"",""select"":""date""},{""filter"":""series_2"",""select"":""direction""},{""filter"":""values"",""select"":""no_calls""}],""filters"":[{""filter"":""external_internal"",""config"":{""select"":""ft_ext_int_ext""}}]}</Data>"))
            dbQuickScalar(Replace(cTemplate, "@Settings", "<Name>""Calls by duration - This month""</Name><Data>{""criteria"":[{""filter"":""date_range"",""config"":{""format"":""DD/MM/YYYY"",""start"":""this_month"",""end"":""this_month""}},{""filter"":""chart_type"",""select"":""line_chart""},{""filter"":""series_1"",""select"":""date""},{""filter"":""series_2"",""select"":""duration""},{""filter"":""values"",""select"":""no_calls""}],""filters"":[{""filter"":""external_internal"",""config"":{""select"":""ft_ext_int_ext""}}]}</Data>"))

        End If

        ' When counting Chat fails, the table does not exist and it is created with its keys and
        ' defaults.
        v = dbQuickScalar("select count(*) from Chat")
        If v Is Nothing Then
            dbQuickScalar("CREATE TABLE [dbo].[Chat]([Id] [uniqueidentifier] ROWGUIDCOL  NOT NULL CONSTRAINT [DF__Chat__Id__17F790F9]  DEFAULT (newid()), [Body] [varchar](200) NULL, [BodyRtf] [text] NULL, [ClassType] [varchar](2) CONSTRAINT [DF_Chat_ClassType]  DEFAULT (''), [UserId] [uniqueidentifier] NULL, [OtherUserId] [uniqueidentifier] NULL, [ThreadChatId] [uniqueidentifier] NULL, [SyncTime] [datetime] NULL CONSTRAINT [DF_Chat_Created]  DEFAULT (getdate()), [Settings] [ntext] NULL, CONSTRAINT [PK__Chat__17036CC0] PRIMARY KEY CLUSTERED ([Id] ASC)WITH (PAD_INDEX = OFF, STATISTICS_NORECOMPUTE = OFF, IGNORE_DUP_KEY = OFF, ALLOW_ROW_LOCKS = ON, ALLOW_PAGE_LOCKS = ON) ON [PRIMARY]) ON [PRIMARY] TEXTIMAGE_ON [PRIMARY];")
        End If

        ' COL_LENGTH returns the size in bytes, and ShortName is varchar, so 255 means the columns
        ' are already widened. A null or missing result gives Val("") = 0, which also triggers
        ' widening.
        v = dbQuickScalar("select COL_LENGTH('Device','ShortName')")
        If Val(v & "") <> MaxNameLen Then
            dbQuickScalar("alter table AddressBook alter column [Name] nvarchar(" & MaxNameLen & ")")
            dbQuickScalar("alter table Computer alter column [ShortName] varchar(" & MaxNameLen & ")")
            dbQuickScalar("alter table Computer alter column [Name] nvarchar(" & MaxNameLen & ")")
            dbQuickScalar("alter table ConnectionHistory alter column [ContactTel] varchar(" & MaxNameLen & ")")
            dbQuickScalar("alter table Contact alter column [Name] nvarchar(" & MaxNameLen & ")")
            dbQuickScalar("alter table Device alter column [ShortName] varchar(" & MaxNameLen & ")")
            dbQuickScalar("alter table Device alter column [Name] nvarchar(" & MaxNameLen & ")")
            dbQuickScalar("alter table Device alter column [DDI] varchar(" & MaxNameLen & ")")
            dbQuickScalar("alter table Directory alter column [Name] nvarchar(" & MaxNameLen & ")")
            dbQuickScalar("alter table Enterprise alter column [Name] nvarchar(" & MaxNameLen & ")")
            dbQuickScalar("alter table Equipment alter column [Name] nvarchar(" & MaxNameLen & ")")
            dbQuickScalar("alter table [Group] alter column [ShortName] varchar(" & MaxNameLen & ")")
            dbQuickScalar("alter table [Group] alter column [Name] nvarchar(" & MaxNameLen & ")")
            dbQuickScalar("alter table Package alter column [ShortName] varchar(" & MaxNameLen & ")")
            dbQuickScalar("alter table Package alter column [Name] nvarchar(" & MaxNameLen & ")")
            dbQuickScalar("alter table Policy alter column [Name] nvarchar(" & MaxNameLen & ")")
            dbQuickScalar("alter table Service alter column [Name] nvarchar(" & MaxNameLen & ")")
            dbQuickScalar("alter table Site alter column [Name] nvarchar(" & MaxNameLen & ")")
            dbQuickScalar("alter table Task alter column [Name] nvarchar(" & MaxNameLen & ")")

            dbQuickScalar("alter table Tenant alter column [ShortName] varchar(" & MaxNameLen & ")")
            dbQuickScalar("alter table Tenant alter column [Name] nvarchar(" & MaxNameLen & ")")
            dbQuickScalar("alter table [User] alter column [ShortName] varchar(" & MaxNameLen & ")")
            dbQuickScalar("alter table [User] alter column [Name] nvarchar(" & MaxNameLen & ")")
            dbQuickScalar("alter table UserProfile alter column [Name] nvarchar(" & MaxNameLen & ")")
        End If

    End Sub

    ''' <summary>
    ''' Re-reads the commit, timeout and device-state settings, then opens a connection to the named
    ''' catalog. In CE mode it uses the .sdf file. Otherwise it tries the instance from
    ''' Machine\DbInstance, defaulting to (local)\UCSERVER, with a second try on (local)\SQLEXPRESS.
    ''' It returns Nothing when nothing opens.
    ''' </summary>
    Public Function OpenConnection(ByVal DbName As String) As DbConnection
        On Error GoTo L0

        GoTo l1
L0:
        Dim cErrText As String = Err.Description
        ' Static, so the count of reported errors is shared by all calls for the life of the
        ' process. After 25 errors, failures are no longer reported.
        Static iCount As Integer
        iCount = iCount + 1
        If iCount > 25 Then Resume Next 'No rabbit hole-ish

        DealErrorSvr(cErrText & "  @  OpenConnection")
        Resume Next
l1:
        Dim oConn As SqlConnection

        dbCommit = IsTrue(GetBrandingText("Commit", Common.GetSetting("Machine\Commit", "1")))
        ' The setting comes back as a string and is converted to Integer implicitly because Option
        ' Strict is Off.
        dbCommandTimeout = Common.GetSetting("Machine\CommandTimeout", "60")
        NoDeviceState = IsFalse(Common.GetSetting("Machine\DeviceState", "1"))
        If gUseCE Then Return OpenConnectionCE(DbName)
        Dim GivenInstance As String = ""
        oConn = New SqlConnection
        GivenInstance = Common.GetSetting("Machine\DbInstance", "(local)\UCSERVER")
        For Count As Integer = 1 To 2
            ' An empty catalog name opens nothing and hands back the current shared dbConn
            ' instead.
            If Len(DbName) = 0 Then Return dbConn

            oConn = New SqlConnection
            If gLocalDb Then    'MSSqlLocalDB
                oConn.ConnectionString = "Server=(localdb)\v11.0;Integrated Security=true;MultipleActiveResultSets=True;Database=" & DbName
            Else
                oConn.ConnectionString = "Server=" & GivenInstance & ";MultipleActiveResultSets=True;Integrated Security=SSPI;Database=" & DbName
            End If
            ' Errors on the first attempt are swallowed silently so the fallback instance can be
            ' tried. Errors on the second attempt go to the handler and are reported, and the
            ' state check still follows.
            If Count = 1 Then On Error Resume Next
            oConn.Open()
            On Error GoTo L0

            If oConn.State = Data.ConnectionState.Open Then Return oConn
            ' There is no fallback for master, or when an instance is configured explicitly. For
            ' example, with no DbInstance setting and the name UCServer, (local)\UCSERVER is tried
            ' first and then (local)\SQLEXPRESS.
            If UCase(DbName) = "MASTER" Then Exit For
            If Len(Common.GetSetting("Machine\DbInstance", "")) > 0 Then Exit For
            GivenInstance = "(local)\SQLEXPRESS"
        Next
        Return Nothing

    End Function

    ''' <summary>
    ''' Reopens the shared connection when it is no longer open, but at most once every 15 seconds.
    ''' dbLastTime starts at the first call, so the earliest reconnect comes 15 seconds after that
    ''' call.
    ''' </summary>
    Public Sub DbCheck()
        On Error GoTo L0
        GoTo L1
L0:
        DealErrorSvr(Err.Description & "  @  DbCheck")
        Resume Next
L1:
        Static dbLastTime As Date = Now
        ' If dbConn is Nothing, this line raises an error. The handler reports it and execution
        ' resumes at the time check, so a reconnect is still attempted.
        If dbConn.State = Data.ConnectionState.Open Then Exit Sub
        If DateDiff(DateInterval.Second, dbLastTime, Now) > 15 Then
            dbConn = Nothing
            dbConn = OpenConnection(dbName)
            dbLastTime = Now
        End If
    End Sub

    ''' <summary>
    ''' Turns a filter packet into " where ..." text. Each sub-packet names a column, its InnerText
    ''' holds the value and its Operator attribute holds the comparison. Values for the same column
    ''' and operator are OR-ed together, and the resulting groups are joined by the packet's
    ''' Operator, which defaults to AND. Dotted names add LEFT OUTER JOINs to sOutJoins. The result
    ''' is "" for an empty packet or one containing All.
    ''' </summary>
    Public Function BuildSqlFilter(ByVal xFilter As dbPacket, Optional ByVal sEnt As String = "", Optional ByRef sOutJoins As String = "") As String
        On Error GoTo L0

        GoTo L1
L0:
        DealErrorSvr(Err.Description & "  @  BuildSqlFilter")
        Resume Next
L1:
        Dim Condition As String
        Dim SubFilter As dbPacket
        Dim Op As String
        Dim sWhere As Object = ""
        Dim Word As Object = ""
        Dim pFields(,) As String
        Dim j As Integer
        Dim sEnt2 As String
        Dim sWord As String

        BuildSqlFilter = ""
        If xFilter Is Nothing Then Exit Function
        If xFilter.Count = 0 Then Exit Function
        If xFilter.HasSubPacket("All") Then Exit Function
        ' The operator is padded and cut to exactly five characters, so AND becomes " AND " and Or
        ' becomes " Or  ". The trailing operator is later removed by that fixed length.
        Op = Left(" " & xFilter.Attribute("Operator", "AND") & "   ", 5)
        ' Each slot of pFields holds four values: 0 is the column text, 1 is the kind (S plain,
        ' SQL pre-built, E expression, D date), 2 is the values separated by ",,,", and 3 is the
        ' operator. Slot 0 stays empty and real rows start at 1.
        ReDim pFields(3, 0)
        For Each SubFilter In xFilter.SubPackets
            Dim FilterCloud As String = "S"
            sWord = SubFilter.Name
            If UCase(sWord) = "CONDITION" Then
                FilterCloud = "SQL"
                Condition = "="
                ' A nested Condition is built by recursion. Mid from character 7 drops the leading
                ' " where", so " where (a = '1')" becomes "(a = '1')".
                Word = LTrim(Mid(BuildSqlFilter(SubFilter, sEnt, sOutJoins), 7))
            ElseIf UCase(sWord) = "CONDITION.OR" Then
                FilterCloud = "SQL"
                Condition = "="
                ' Condition.Or forces the nested group to OR its members before it is built
                ' recursively.
                SubFilter.Attribute("Operator", Nothing) = "Or"
                Word = LTrim(Mid(BuildSqlFilter(SubFilter, sEnt, sOutJoins), 7))
            ElseIf Not SubFilter.HasSubPacket("") And InStr(sWord, ".") = 0 Then
                Condition = UCase(SubFilter.Attribute("Operator", "EQ"))
                If Len(sEnt) > 0 Then
                    ' A plain field with no dot is qualified with the entity. Under DEVICE, Name
                    ' becomes [DEVICE].Name.
                    sWord = "[" & sEnt & "]." & sWord
                End If
            Else
                Condition = UCase(SubFilter.Attribute("Operator", "EQ"))
                If InStr(sWord, ".") = 0 Then
                    If Len(sEnt) > 0 Then sWord = "[" & sEnt & "].[" & sWord & "]"
                Else
                    ' The entity part before the dot is upper-cased. For example, Contact.Name
                    ' under CALLHISTORY gives CONTACT.
                    sEnt2 = UCase(Left(sWord, InStr(sWord & ".", ".") - 1))
                    If sEnt <> sEnt2 Then
                        If sEnt2 = "USER" Or sEnt2 = "GROUP" Then sEnt2 = "[" & sEnt2 & "]"
                        Dim sEnt1 As String = sEnt
                        If sEnt1 = "USER" Or sEnt1 = "GROUP" Then sEnt1 = "[" & sEnt1 & "]"
                        ' Pairs found in the first list are joined elsewhere, so no ON clause is
                        ' built for them. The second list names pairs where the other table holds
                        ' this entity's Id, giving joins like CALLHISTORY.ID =
                        ' CONNECTIONHISTORY.CALLHISTORYID.
                        If InStr("CALLHISTORY-DEVICE,CALLHISTORY-[USER]", sEnt1 & "-" & sEnt2) > 0 Then
                            'agent-types have direct device, group
                        ElseIf InStr("CALLHISTORY-CONNECTIONHISTORY,QUESTIONNAIRE-SURVEY,CALLHISTORY-SURVEYRECORD", sEnt1 & "-" & sEnt2) > 0 Then  'ID-normal join
                            sEnt2 = "LEFT OUTER JOIN " & sEnt2 & " ON " & sEnt1 & ".ID = " & sEnt2 & "." & sEnt1 & "ID"
                        Else
                            ' By default this entity holds the other's Id. For example: LEFT OUTER
                            ' JOIN CONTACT ON CALLHISTORY.CONTACTID = CONTACT.ID.
                            sEnt2 = "LEFT OUTER JOIN " & sEnt2 & " ON " & sEnt1 & "." & sEnt2 & "ID = " & sEnt2 & ".ID"
                        End If
                        ' A join is prepended only when the same text is not already in sOutJoins,
                        ' compared case-insensitively, so repeated fields do not join the same
                        ' table twice.
                        If Len(sEnt2) > 0 And InStr(1, sOutJoins, sEnt2, vbTextCompare) = 0 Then sOutJoins = sEnt2 & " " & sOutJoins
                    End If
                End If
            End If
            ' The short operator codes are mapped to SQL operators. Any other value is kept
            ' exactly as given.
            Select Case Condition
                Case "EQ"
                    Condition = "="
                Case "NE"
                    Condition = "<>"
                Case "GT"
                    Condition = ">"
                Case "GE"
                    Condition = ">="
                Case "LT"
                    Condition = "<"
                Case "LE"
                    Condition = "<="
                Case "LIKE"
                    Condition = "LIKE"
            End Select
            If FilterCloud = "SQL" Then
                'Pre-built SQL 'cloud'
                If Len(Word) > 0 Then
                    j = UBound(pFields, 2) + 1
                    ReDim Preserve pFields(3, j)
                    pFields(0, j) = ""
                    pFields(1, j) = "SQL"
                    pFields(2, j) = Word
                    pFields(3, j) = ""
                End If
            Else
                ' An Expression attribute replaces the column name, and its value is later written
                ' unquoted.
                Word = SubFilter.Attribute("Expression", "")
                If Len(Word) > 0 Then
                    FilterCloud = "E"
                Else
                    ' Dotted names get User. bracketed because User is a reserved word. Undotted
                    ' names are wrapped in brackets.
                    Word = IIf(InStr(sWord, ".") > 0, Replace(sWord, "User.", "[User].", , , vbTextCompare), "[" & sWord & "]")
                End If
                ' A value written as #...# is treated as a date: the hashes are removed and the
                ' kind becomes D.
                If Left(SubFilter.InnerText & " ", 1) & Right(" " & SubFilter.InnerText, 1) = "##" Then
                    FilterCloud = "D"
                    SubFilter.InnerText = Mid(SubFilter.InnerText, 2, Len(SubFilter.InnerText) - 2)
                End If
                'Look to see if this field has already been used
                For j = 1 To UBound(pFields, 2)
                    If UCase(Word) = UCase(pFields(0, j)) And (Condition = pFields(3, j)) And Condition <> "<>" Then Exit For
                Next
                If j > UBound(pFields, 2) Then
                    ReDim Preserve pFields(3, j)
                    pFields(0, j) = Word
                End If
                pFields(1, j) = FilterCloud
                ' New values are appended with doubled single quotes and a ",,," separator. A
                ' value that is already in the list is not added again.
                If InStr(",,," & pFields(2, j), ",,," & SubFilter.InnerText & ",,,") = 0 Then
                    pFields(2, j) = pFields(2, j) & Replace(SubFilter.InnerText, "'", "''") & ",,,"
                End If
                pFields(3, j) = Condition
            End If
        Next
        If UBound(pFields, 2) = 0 Then Exit Function
        ' A filter made of a single Id column whose only value is empty returns " where (1=0)",
        ' which matches no rows.
        If UBound(pFields, 2) = 1 And Right("xx" & UCase(Replace(Replace(pFields(0, j), "[", ""), "]", "")), 2) = "ID" Then
            If pFields(2, j) = ",,," Then
                BuildSqlFilter = " where (1=0)"
                Exit Function
            End If
        End If
        For j = 1 To UBound(pFields, 2)
            sWhere = sWhere & " ("
            ' A leading underscore on the column name is removed before the column is written into
            ' the clause.
            If Left(pFields(0, j), 1) = "_" Then
                pFields(0, j) = Mid(pFields(0, j), 2)
            End If
            ' Values are consumed one at a time: the text up to the next ",,," is used, and the
            ' rest is kept for the next pass.
            Do While Len(pFields(2, j)) > 0
                If pFields(1, j) = "SQL" Then
                    sWhere = sWhere & pFields(2, j)
                    pFields(2, j) = ""
                ElseIf pFields(1, j) = "D" Then
                    Condition = Left(pFields(2, j), InStr(pFields(2, j) & ",,,", ",,,") - 1)
                    If pFields(3, j) = "<" Or pFields(3, j) = "<=" Then
                        ' For < and <=, a date without a time part gets 23:59:59 appended, so rows
                        ' from that whole day still match.
                        If InStr(Condition, ":") = 0 Then Condition = Condition & " 23:59:59"
                    End If
                    sWhere = sWhere & pFields(0, j) & " " & pFields(3, j) & " cast('" & Condition & "' as smalldatetime) or "
                ElseIf pFields(1, j) = "E" Then
                    sWhere = sWhere & pFields(0, j) & " " & pFields(3, j) & " " & Left(pFields(2, j), InStr(pFields(2, j) & ",,,", ",,,") - 1) & " or "
                ElseIf pFields(1, j) = "N" Then
                    sWhere = sWhere & pFields(0, j) & " " & pFields(3, j) & " " & Left(pFields(2, j), InStr(pFields(2, j) & ",,,", ",,,") - 1) & " or "
                ElseIf pFields(3, j) = "LIKE" Then
                    ' LIKE always matches a substring. For example, "smi" becomes Name LIKE
                    ' '%smi%'.
                    sWhere = sWhere & pFields(0, j) & " " & pFields(3, j) & " '" & "%" & Left(pFields(2, j), InStr(pFields(2, j) & ",,,", ",,,") - 1) & "%" & "' or "
                ElseIf UCase(pFields(2, j)) = "NULL,,," Then
                    ' The value NULL becomes "is null", or "Not ... is null" when the operator is
                    ' <>.
                    sWhere = sWhere & IIf(pFields(3, j) = "<>", "Not ", "") & pFields(0, j) & " is null or "
                ElseIf UCase(pFields(2, j)) = "ALL,,," Then
                    ' The value ALL drops this row: the " (" just opened is removed and the
                    ' closing bracket and operator are skipped.
                    sWhere = Left(sWhere, Len(sWhere) - 2)
                    Continue For
                Else
                    Condition = Left(pFields(2, j), InStr(pFields(2, j) & ",,,", ",,,") - 1)
                    ' Columns ending in ID, other than ForeignId, compare as uniqueidentifier, and
                    ' an empty value becomes 1=0. SystemPage Ids are text such as LICENSE, so they
                    ' are compared as plain strings.
                    If (UCase(Right(pFields(0, j), 3)) = "ID]" Or UCase(Right(pFields(0, j), 2)) = "ID") And InStr(pFields(0, j), "ForeignId", vbTextCompare) = 0 Then
                        If Len(Condition) = 0 Then
                            sWhere = sWhere & "1=0 or "
                        ElseIf sEnt = "SYSTEMPAGE" Then
                            'system page id isn't guid
                            sWhere = sWhere & pFields(0, j) & " " & pFields(3, j) & " '" & Condition & "'" & " or "
                        Else
                            sWhere = sWhere & pFields(0, j) & " " & pFields(3, j) & " cast('" & Condition & "'" & " as uniqueidentifier) or "
                        End If
                    Else
                        sWhere = sWhere & pFields(0, j) & " " & pFields(3, j) & " '" & Condition & "'" & " or "
                    End If

                End If
                ' The pointer moves past the value just used and its three-character separator.
                pFields(2, j) = Mid(pFields(2, j), InStr(pFields(2, j) & ",,,", ",,,") + 3)
            Loop
            If Right("abcd" & sWhere, 4) = " or " Then
                sWhere = Left(sWhere, Len(sWhere) - 4)
            End If
            sWhere = sWhere & ")" & Op
        Next
        ' The "abcd" prefix keeps Right safe on short strings when the final five-character
        ' operator is removed.
        If Right("abcd" & sWhere, 5) = Op Then
            sWhere = Left(sWhere, Len(sWhere) - 5)
        End If
        sWhere = Replace(sWhere, ".External", ".[External]", , , vbTextCompare)
        ' ClassType, State and Id are qualified with the entity so they stay unambiguous once
        ' joins are added. The line after that collapses any double qualification this creates.
        sWhere = Replace(sWhere, "[ClassType]", "[" & sEnt & "].ClassType", , , vbTextCompare)
        sWhere = Replace(sWhere, " ClassType", " [" & sEnt & "].ClassType", , , vbTextCompare)
        sWhere = Replace(sWhere, "[State]", "[" & sEnt & "].State", , , vbTextCompare)
        sWhere = Replace(sWhere, " State", " [" & sEnt & "].State", , , vbTextCompare)
        sWhere = Replace(sWhere, "[Id]", "[" & sEnt & "].Id", , , vbTextCompare)
        sWhere = Replace(sWhere, " Id", " [" & sEnt & "].Id", , , vbTextCompare)
        sWhere = Replace(sWhere, "[" & sEnt & "].[" & sEnt & "]", "[" & sEnt & "]", , , vbTextCompare)
        sWhere = Replace(sWhere, "Id = ''", "Id = '{00000000-0000-0000-0000-000000000000}'", , , vbTextCompare)
        BuildSqlFilter = " where " & sWhere
    End Function

    ''' <summary>
    ''' Turns a field packet into a select list, returning "*" when no fields are given. Sub-packets
    ''' with children stand for related entities. They are expanded by recursion, aliased as
    ''' ENTITY_Field, and get a LEFT OUTER JOIN prepended to sOutJoins. bNoJoins keeps the items as
    ''' they are and adds no joins.
    ''' </summary>
    Public Function BuildSqlFields(ByVal xFields As dbPacket, Optional ByVal sBaseEnt As String = "", Optional ByRef sOutJoins As String = "", Optional ByVal bNoJoins As Boolean = False) As String
        On Error GoTo L0

        GoTo l1
L0:
        DealErrorSvr(Err.Description & "  @  BuildSqlFields")
        Resume Next
l1:
        Dim sSearch As String
        Dim SubField As dbPacket
        Dim sFields As String = ""
        Dim sExpression As String
        Dim sSubset As String
        Dim sUp1 As String
        Dim sUp As String
        Dim sSubItem As String
        Dim sEnt2 As String = ""

        BuildSqlFields = "*"
        If xFields Is Nothing Then Exit Function
        If xFields.Count = 0 Then Exit Function
        ' sSubset qualifies this level's columns. USER and GROUP are bracketed because they are
        ' reserved words.
        sSubset = UCase(sBaseEnt)
        If sSubset = "USER" Or sSubset = "GROUP" Then sSubset = "[" & sSubset & "]"

        For Each SubField In xFields.SubPackets
            sExpression = SubField.Attribute("Expression", "")
            If UCase(SubField.Name) = "ALL" Then
                sFields = sFields & IIf(Len(sSubset) <> 0, sSubset & ".*,", "*,")
            Else
                If SubField.Count > 0 Then
                    ' The related entity's own list comes back from recursion with that entity as
                    ' base. For example, a Device packet holding Name returns DEVICE.Name.
                    sSearch = BuildSqlFields(SubField, SubField.Name, sOutJoins, bNoJoins)
                    Do While Len(sSearch) > 0
                        sSubItem = Left(sSearch, InStr(sSearch & ",", ",") - 1)
                        ' Items that already contain an underscore or " as " came from a deeper
                        ' level and are kept as they are. The same applies to every item when
                        ' bNoJoins is set.
                        If InStr(sSubItem, "_") > 0 Or InStr(1, sSubItem, " as ", vbTextCompare) > 0 Or bNoJoins Then
                            'Complex SQL? So allow it to do what it needs to do
                            sFields = sFields & sSubItem & ","
                        ElseIf InStr(sSearch, "*") > 0 Then
                            'A wildcard with a subitem jumps up a level
                            sFields = sFields & sSubItem & ","
                        Else
                            ' A plain item is aliased by replacing dots with underscores and
                            ' removing brackets. For example, DEVICE.Name becomes DEVICE.Name as
                            ' DEVICE_Name.
                            sFields = sFields & sSubItem & " as " & Replace(Replace(Replace(sSubItem, ".", "_"), "[", ""), "]", "") & ","
                        End If
                        sSearch = Mid(sSearch, InStr(sSearch & ",", ",") + 1)
                    Loop
                    If bNoJoins Then Continue For

                    ' Role names become a table plus alias. For example, OWNERUSER becomes [USER]
                    ' OWNERUSER, PARENTGROUP becomes [GROUP] PARENTGROUP, and CALLERCONTACT
                    ' becomes CONTACT CALLERCONTACT.
                    sUp1 = UCase(SubField.Name)
                    If sUp1 = "USER" Or sUp1 = "GROUP" Then sUp1 = "[" & sUp1 & "]"
                    If sUp1 = "PARENTGROUP" Then sUp1 = "[GROUP] PARENTGROUP"
                    If Right(sUp1, 4) = "USER" And Len(sUp1) > 4 Then sUp1 = "[USER] " & sUp1 'e.g. Ownerid -> []
                    If Right(sUp1, 4) = "CHAT" And Len(sUp1) > 4 Then sUp1 = "CHAT " & sUp1
                    If Right(sUp1, 6) = "DEVICE" And Len(sUp1) > 6 Then sUp1 = "DEVICE " & sUp1
                    If Right(sUp1, 7) = "CONTACT" And Len(sUp1) > 7 Then sUp1 = "CONTACT " & sUp1

                    sUp = UCase(SubField.Name)
                    If sUp = "USER" Or sUp = "GROUP" Then sUp = "[" & sUp & "]"
                    ' Joins for deeper levels were already prepended during the recursive call.
                    ' Prepending this level's join afterwards puts it in front of them, so each ON
                    ' clause refers only to tables joined earlier.
                    If InStr("CALLHISTORY-CONNECTIONHISTORY,QUESTIONNAIRE-SURVEY,CALLHISTORY-SURVEYRECORD", sBaseEnt & "-" & sUp1) > 0 Then  'ID-normal join
                        sOutJoins = " LEFT OUTER JOIN " & sUp1 & " ON " & sSubset & ".ID = " & sUp1 & "." & sBaseEnt & "ID" & sOutJoins
                    ElseIf sBaseEnt = "CONNECTIONHISTORY" And (sUp1 = "CONTACT CALLERCONTACT" Or sUp1 = "CONTACT CALLEDCONTACT") Then  'ID-normal join
                        sOutJoins = " LEFT OUTER JOIN " & sUp1 & " ON " & sUp & ".ID = CALLHISTORY." & sUp & "ID" & sOutJoins
                    ElseIf UCase(Left(sUp, 4)) = "LINK" Then  'ID-normal join - nearly always to entity
                        sOutJoins = " LEFT OUTER JOIN " & sUp1 & " ON " & sSubset & ".ID = " & sUp1 & "." & sBaseEnt & "ID" & sOutJoins
                    ElseIf UCase(Right(sBaseEnt, 6)) = "ENTITY" Then  'ID-normal join - nearly always to entity
                        sOutJoins = " LEFT OUTER JOIN " & sUp1 & " ON " & sSubset & ".EntityId = " & sUp & ".ID" & sOutJoins
                    Else
                        ' The default join has the base hold the related Id. For example: LEFT
                        ' OUTER JOIN DEVICE ON CALLHISTORY.DeviceID = DEVICE.ID.
                        sOutJoins = " LEFT OUTER JOIN " & sUp1 & " ON " & sSubset & "." & SubField.Name & "ID = " & sUp & ".ID" & sOutJoins
                    End If
                ElseIf InStr(SpecialFields & SettingsFields, "," & UCase(SubField.Name) & ",") > 0 And Not bNoJoins Then
                    sFields = sFields & "'' as sp_" & sBaseEnt & "_" & SubField.Name & ","
                    If InStr(1, sFields, "xx_" & sBaseEnt & "_Id,", vbTextCompare) = 0 Then sFields = sFields & sSubset & ".Id as xx_" & sBaseEnt & "_Id,"
                ElseIf Len(sExpression) > 0 Then
                    If UCase(sExpression) = "EXTERNAL" Then sExpression = "[External]"
                    sFields = sFields & sExpression & " as " & SubField.Name & ","
                ElseIf UCase(Right(SubField.Name, 4)) = ".ALL" Then
                    sFields = sFields & Left(SubField.Name, Len(SubField.Name) - 4) & ".*,"
                Else
                    sFields = sFields & IIf(Len(sSubset) <> 0, sSubset & ".", "") & SubField.Name & ","
                End If
            End If
        Next
        If Len(sFields) = 0 Then Exit Function
        ' The trailing comma is removed, and so is any empty [] qualifier.
        sFields = Left(sFields, Len(sFields) - 1)
        sFields = Replace(sFields, "[].", "")
        BuildSqlFields = sFields
    End Function

    ''' <summary>
    ''' Adds a grouping column named Collation and makes it the first sort key. DATE, DURATION and
    ''' FLAG map to fixed expressions, and any other text is used as given. The return value is ",
    ''' expr as Collation", or "" when InnerText is empty, in which case sSorts is left unchanged.
    ''' </summary>
    Public Function BuildSqlCollation(ByVal xFields As dbPacket, ByRef sSorts As String) As String
        On Error GoTo L0

        GoTo L1
L0:
        DealErrorSvr(Err.Description & "  @  BuildSqlCollation")
        Resume Next
L1:
        Dim sField As String = xFields.InnerText
        Dim sSort As String = ""
        If Len(sField) > 0 Then
            Select Case UCase(sField)
                Case "DATE"
                    ' Style 111 gives yyyy/mm/dd, wrapped in # marks. The descending sort then
                    ' puts the newest day first.
                    sField = "'#' + CONVERT(char(10), Start, 111) + '#'"
                    sSort = " desc"
                Case "DURATION"
                    ' Each bucket's letter prefix makes alphabetical order follow duration. For
                    ' example, a DurationTotal of 400 is above 300 but not above 1200, so it falls
                    ' in C.
                    sField = "CASE WHEN DurationTotal > 3600 THEN 'A|{{Over one hour}}' WHEN DurationTotal > 1200 THEN 'B|{{Over thirty minutes}}' WHEN DurationTotal > 300 THEN 'C|{{Over five minutes}}' WHEN DurationTotal > 60 THEN 'D|{{Over one minute}}' ELSE 'E|{{Less than one minute}}' END"
                Case "FLAG"
                    sField = "CASE WHEN Flag='A' THEN 'A - {{Green}}' WHEN Flag='B' THEN 'B - {{Red}}' WHEN Flag='C' THEN 'C - {{Blue}}' WHEN Flag='D' THEN 'D - {{Yellow}}' ELSE 'N|({{No flag}})' END"
            End Select
            sField = ", " & sField & " as Collation"
            If Len(sSorts) > 0 Then
                ' Collation is put before the existing keys. For example, " order by Name" becomes
                ' " order by Collation desc, Name" for DATE.
                sSorts = Replace(sSorts, "order by ", "order by Collation" & sSort & ", ", , , vbTextCompare)
            Else
                sSorts = " order by Collation" & sSort
            End If
        End If
        Return sField
    End Function

    ''' <summary>
    ''' Builds " order by a, b Desc" from the field packet. An Expression attribute replaces a
    ''' field's name, repeated keys are skipped, and User, Group and External are bracketed.
    ''' </summary>
    Public Function BuildSqlSort(ByVal xFields As dbPacket, Optional ByVal sEnt As String = "") As String
        On Error GoTo L0

        GoTo l1
L0:
        DealErrorSvr(Err.Description & "  @  BuildSqlSort")
        Resume Next
l1:
        Dim sFields As String = ""
        Dim sField As String
        Dim SubField As dbPacket

        BuildSqlSort = ""
        If xFields Is Nothing Then Exit Function
        If xFields.Count = 0 Then Exit Function
        For Each SubField In xFields.SubPackets
            sField = UCase(SubField.Name)
            ' Undotted names are upper-cased and qualified. For example, Start under CALLHISTORY
            ' becomes [CALLHISTORY].START.
            If Len(sEnt) > 0 And InStr(sField, ".") = 0 Then
                sField = "[" & sEnt & "]." & sField
            End If
            sField = SubField.Attribute("Expression", sField)
            If Len(sField) <> 0 Then
                If Len(sFields) = 0 Then
                    sFields = sFields & " order by " & sField
                ElseIf InStr(sFields & ",", " " & sField & ",") > 0 Then
                    Continue For
                Else
                    sFields = sFields & ", " & sField
                End If
                ' Any Order attribute starting with D, such as Desc, makes this key descending.
                If UCase(Left(SubField.Attribute("Order", Nothing) & " ", 1)) = "D" Then sFields = sFields & " Desc"
            End If
        Next
        sFields = Replace(Replace(sFields, " User.", " [User].", , , vbTextCompare), " Group.", " [Group].", , , vbTextCompare)
        sFields = Replace(sFields, " External", " [External]", , , vbTextCompare)
        BuildSqlSort = sFields
    End Function

    ''' <summary>
    ''' Returns the first row as a packet of column name to value, with _MoreRows set to "1" when a
    ''' second row exists. It returns Nothing when there are no rows or when the reader could not be
    ''' created.
    ''' </summary>
    Public Function dbQuickSql(ByVal sSql As String) As dbPacket
        On Error GoTo L0

        GoTo l1
L0:
        DealErrorSvr(Err.Description & "  @  dbQuickSql: " & sSql)
        Resume Next
l1:
        Dim dbCmd As DbCommand
        Dim DbRd As DbDataReader
        Dim dbPack As dbPacket
        Dim x As Integer

        dbPack = New dbPacket("Packet")
        dbCmd = NewSqlCommand(sSql, dbConn)
        DbRd = dbCmd.ExecuteReader()
        If DbRd Is Nothing Then Return Nothing
        ' For CE and LocalDb, the HasRows test is skipped, and the Read below alone decides
        ' whether a row exists.
        If gUseCE Or gLocalDb Then
        ElseIf Not DbRd.HasRows() Then
            DbRd.Close()
            dbCmd.Dispose()
            Return Nothing
        End If
        If DbRd.Read = False Then
            DbRd.Close()
            dbCmd.Dispose()
            Return Nothing
        End If
        For x = 0 To DbRd.FieldCount - 1
            dbPack.Value(DbRd.GetName(x), Nothing) = DbRd.GetValue(x)
        Next
        ' A second Read is used only to detect whether more rows exist. Its values are never
        ' copied.
        If DbRd.Read Then
            dbPack.Value("_MoreRows", Nothing) = "1"
        End If
        DbRd.Close()
        dbCmd.Dispose()
        Return dbPack
    End Function

    ''' <summary>
    ''' Returns the first column of the first row, or Nothing. On error the handler reports it and v
    ''' stays Nothing. InitDbVars relies on this to detect missing tables and columns, and it also
    ''' uses this method for INSERT and ALTER statements that return no value.
    ''' </summary>
    Public Function dbQuickScalar(ByVal sSql As String) As Object
        On Error GoTo L0

        GoTo l1
L0:
        DealErrorSvr(Err.Description & "  @  dbQuickScalar")
        Resume Next
l1:
        Dim dbCmd As DbCommand
        Dim v As Object

        ServerDiagnostics("SQL", sSql)
        dbCmd = NewSqlCommand(sSql, dbConn)
        v = dbCmd.ExecuteScalar()
        dbCmd.Dispose()
        Return v
    End Function

    ''' <summary>
    ''' Doubles each single quote so the text can be placed inside '...' literals. For example,
    ''' O'Neil becomes O''Neil.
    ''' </summary>
    Public Function dbSafe(ByVal sText As String) As String
        On Error GoTo L0

        GoTo l1
L0:
        DealErrorSvr(Err.Description & "  @  dbSafe")
        Resume Next
l1:
        sText = Replace(sText, "'", "''")

        dbSafe = sText
    End Function

#Region "Client specific code"
#Region "CE functions"
    ''' <summary>
    ''' Returns a SQL Server Compact or a SqlClient object depending on gUseCE, so callers can work
    ''' only with the common Db base types.
    ''' </summary>
    Public Function NewSqlConnection() As DbConnection
        On Error GoTo L0

        GoTo l1
L0:
        DealErrorSvr(Err.Description & "  @  NewSqlConnection")
        Resume Next
l1:
        If gUseCE Then Return NewSqlConnectionCE()
        Return New SqlConnection
    End Function


    Public Function NewSqlCommand() As DbCommand
        On Error GoTo L0

        GoTo l1
L0:
        DealErrorSvr(Err.Description & "  @  NewSqlCommand")
        Resume Next
l1:
        If gUseCE Then Return NewSqlCommandCE()
        Return New SqlCommand
    End Function

    ''' <summary>
    ''' Both branches bind the new command to the module's shared dbConn.
    ''' </summary>
    Public Function NewSqlCommand(ByVal sSql As String, ByVal Conn As DbConnection) As DbCommand
        On Error GoTo L0

        GoTo l1
L0:
        DealErrorSvr(Err.Description & "  @  NewSqlCommand2")
        Resume Next
l1:
        If gUseCE Then Return NewSqlCommandCE(sSql, Conn)
        Return New SqlCommand(sSql, dbConn)
    End Function

    ''' <summary>
    ''' Like the command factory, the adapter is created on the shared dbConn in both branches.
    ''' </summary>
    Public Function NewSqlDataAdapter(ByVal sSql As String, ByVal Conn As DbConnection) As DbDataAdapter
        On Error GoTo L0

        GoTo l1
L0:
        DealErrorSvr(Err.Description & "  @  NewSqlDataAdapter")
        Resume Next
l1:
        If gUseCE Then Return NewSqlDataAdapterCE(sSql, Conn)
        Return New SqlDataAdapter(sSql, dbConn)
    End Function

    Public Function NewSqlCommandBuilder(ByVal ada As DbDataAdapter) As DbCommandBuilder
        On Error GoTo L0

        GoTo l1
L0:
        DealErrorSvr(Err.Description & "  @  NewSqlCommandBuilder")
        Resume Next
l1:
        If gUseCE Then Return NewSqlCommandBuilderCE(ada)
        Return New SqlCommandBuilder(ada)
    End Function

    ''' <summary>
    ''' Re-reads the same settings as OpenConnection, then opens
    ''' CommonApplicationData\&lt;gAppName&gt;\&lt;dbName&gt;.sdf. It returns Nothing when the file
    ''' does not exist or the connection stays closed.
    ''' </summary>
    Public Function OpenConnectionCE(ByVal dbName As String) As DbConnection
        On Error GoTo L0

        GoTo l1
L0:
        DealErrorSvr(Err.Description & "  @  OpenConnectionCE")
        Resume Next
l1:
        dbCommit = IsTrue(GetBrandingText("Commit", Common.GetSetting("Machine\Commit", "1")))
        dbCommandTimeout = Common.GetSetting("Machine\CommandTimeout", "60")
        NoDeviceState = IsFalse(Common.GetSetting("Machine\DeviceState", "1"))
        Dim sFileName As String = System.Environment.GetFolderPath(System.Environment.SpecialFolder.CommonApplicationData) & "\" & gAppName & "\" & dbName & ".sdf"
        If Not Exist(sFileName) Then Return Nothing

        ' This local variable hides the module's dbConn, so the shared connection is left
        ' unchanged here and only the caller decides whether to store the result.
        Dim dbConn As New SqlCeConnection("Data Source='" & sFileName & "';Case Sensitive=true;")
        dbConn.Open()
        If dbConn.State = Data.ConnectionState.Closed Then
            Return Nothing
        Else
            Return dbConn
        End If
    End Function

    Public Function NewSqlConnectionCE() As DbConnection
        Return New SqlCeConnection()
    End Function


    Public Function NewSqlCommandCE() As DbCommand
        Return New SqlCeCommand()
    End Function

    Public Function NewSqlCommandCE(ByVal sSql As String, ByVal Conn As DbConnection) As DbCommand
        Return New SqlCeCommand(sSql, dbConn)
    End Function

    Public Function NewSqlDataAdapterCE(ByVal sSql As String, ByVal Conn As DbConnection) As DbDataAdapter
        Return New SqlCeDataAdapter(sSql, dbConn)
    End Function

    Public Function NewSqlCommandBuilderCE(ByVal ada As DbDataAdapter) As DbCommandBuilder
        Return New SqlCeCommandBuilder(ada)
    End Function

#End Region
#End Region
End Module
