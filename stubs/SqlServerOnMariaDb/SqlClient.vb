' Stand-in for SQL Server, which can't run on this machine: the SqlConnection, SqlCommand, SqlDataAdapter and
' SqlCommandBuilder that 033_UCServer's connection factory (Database.vb) creates, with the members it calls. They
' hand the server's T-SQL to MariaDB through MySqlConnector, after Dialect.Translate has rewritten it. Like SQL
' Server with MultipleActiveResultSets, one connection object serves every thread and reader at once: each command
' runs on a pooled MariaDB connection of its own.
Imports System.Data
Imports System.Data.Common
Imports System.Text.RegularExpressions
Imports MySqlConnector

Namespace SqlServerOnMariaDb

  ''' <summary>
  ''' A SQL Server connection string ("Server=host[\instance][,port];Database=X;Integrated Security=SSPI" or with
  ''' "User ID=...;Password=...") read as a MariaDB one. "(local)", "(localdb)" and "." mean this machine
  ''' (127.0.0.1); integrated security logs in as the account named after the instance (UCSERVER: ucserver),
  ''' without a password. The database Master means none.
  ''' </summary>
  Public Class SqlConnection
    Inherits DbConnection

    Private m_ConnectionString As String = ""
    Private m_State As ConnectionState = ConnectionState.Closed
    Friend MariaDb As New MySqlConnectionStringBuilder

    Public Sub New()
    End Sub

    Public Sub New(sConnectionString As String)
      ConnectionString = sConnectionString
    End Sub

    Public Overrides Property ConnectionString As String
      Get
        Return m_ConnectionString
      End Get
      Set(value As String)
        m_ConnectionString = value
        Dim oSql As New DbConnectionStringBuilder With {.ConnectionString = value}
        Dim sServer As String = Get1(oSql, "Server", "Data Source")
        Dim sInstance As String = "UCSERVER"
        If sServer.Contains("\") Then
          sInstance = sServer.Substring(sServer.IndexOf("\") + 1)
          sServer = sServer.Substring(0, sServer.IndexOf("\"))
        End If
        MariaDb = New MySqlConnectionStringBuilder With {.GuidFormat = MySqlGuidFormat.None, .SslMode = MySqlSslMode.None,
          .ConvertZeroDateTime = True, .AllowUserVariables = True}
        If sServer.Contains(",") Then
          MariaDb.Port = CUInt(sServer.Substring(sServer.IndexOf(",") + 1))
          sServer = sServer.Substring(0, sServer.IndexOf(","))
        End If
        If sServer = "" OrElse sServer = "." OrElse sServer.StartsWith("(local", StringComparison.OrdinalIgnoreCase) Then sServer = "127.0.0.1"
        MariaDb.Server = sServer
        MariaDb.UserID = Get1(oSql, "User ID", "Uid")
        MariaDb.Password = Get1(oSql, "Password", "Pwd")
        If MariaDb.UserID = "" Then MariaDb.UserID = sInstance.ToLowerInvariant
        Dim sDatabase As String = Get1(oSql, "Database", "Initial Catalog")
        If Not String.Equals(sDatabase, "master", StringComparison.OrdinalIgnoreCase) Then MariaDb.Database = sDatabase
      End Set
    End Property

    Private Shared Function Get1(o As DbConnectionStringBuilder, sKey1 As String, sKey2 As String) As String
      Dim v As Object = Nothing
      If o.TryGetValue(sKey1, v) OrElse o.TryGetValue(sKey2, v) Then Return CStr(v).Trim
      Return ""
    End Function

    Private m_Tables As List(Of String)
    Private ReadOnly m_TablesLock As New Object

    ''' <summary>
    ''' The tables of the database, read once (and again after a table is created or dropped). A list that another
    ''' thread reads while a table is made is dropped once the table is there, not kept.
    ''' </summary>
    Friend Function Tables(bRead As Boolean) As List(Of String)
      SyncLock m_TablesLock
        If Not bRead Then m_Tables = Nothing : Return Nothing
        If m_Tables IsNot Nothing OrElse String.IsNullOrEmpty(MariaDb.Database) Then Return m_Tables
        Dim aTables As New List(Of String)
        Using c As MySqlConnection = OpenMariaDb(), cmd As New MySqlCommand("select table_name from information_schema.tables where table_schema=database()", c)
          Using r As MySqlDataReader = cmd.ExecuteReader()
            While r.Read()
              aTables.Add(r.GetString(0))
            End While
          End Using
        End Using
        m_Tables = aTables
        Return m_Tables
      End SyncLock
    End Function

    ''' <summary>A pooled MariaDB connection, opened, for one command.</summary>
    Friend Function OpenMariaDb() As MySqlConnection
      Dim c As New MySqlConnection(MariaDb.ConnectionString)
      c.Open()
      Return c
    End Function

    ''' <summary>Checks that the server and the database can be reached; fails as SQL Server does when they can't.</summary>
    Public Overrides Sub Open()
      Using c As MySqlConnection = OpenMariaDb()
      End Using
      m_State = ConnectionState.Open
    End Sub

    Public Overrides Sub Close()
      m_State = ConnectionState.Closed
    End Sub

    Public Overrides ReadOnly Property State As ConnectionState
      Get
        Return m_State
      End Get
    End Property

    Public Overrides ReadOnly Property Database As String
      Get
        Return MariaDb.Database
      End Get
    End Property

    Public Overrides ReadOnly Property DataSource As String
      Get
        Return MariaDb.Server
      End Get
    End Property

    Public Overrides ReadOnly Property ServerVersion As String
      Get
        Using c As MySqlConnection = OpenMariaDb()
          Return c.ServerVersion
        End Using
      End Get
    End Property

    Public Overrides Sub ChangeDatabase(databaseName As String)
      MariaDb.Database = databaseName
    End Sub

    Protected Overrides Function BeginDbTransaction(isolationLevel As IsolationLevel) As DbTransaction
      Throw New NotSupportedException("Transactions are not used by the server")
    End Function

    Protected Overrides Function CreateDbCommand() As DbCommand
      Return New SqlCommand("", Me)
    End Function
  End Class

  ''' <summary>A T-SQL command, translated and run on a connection of its own.</summary>
  Public Class SqlCommand
    Inherits DbCommand

    Private m_Connection As SqlConnection
    Private ReadOnly m_Command As New MySqlCommand

    Public Sub New()
    End Sub

    Public Sub New(sSql As String, oConnection As DbConnection)
      CommandText = sSql
      DbConnection = oConnection
    End Sub

    Public Overrides Property CommandText As String = ""
    Public Overrides Property CommandTimeout As Integer = 30
    Public Overrides Property CommandType As CommandType = CommandType.Text
    Public Overrides Property DesignTimeVisible As Boolean
    Public Overrides Property UpdatedRowSource As UpdateRowSource = UpdateRowSource.None

    Protected Overrides Property DbConnection As DbConnection
      Get
        Return m_Connection
      End Get
      Set(value As DbConnection)
        m_Connection = CType(value, SqlConnection)
      End Set
    End Property

    Protected Overrides ReadOnly Property DbParameterCollection As DbParameterCollection
      Get
        Return m_Command.Parameters
      End Get
    End Property

    Protected Overrides Property DbTransaction As DbTransaction

    Protected Overrides Function CreateDbParameter() As DbParameter
      Return m_Command.CreateParameter()
    End Function

    ''' <summary>A MariaDB command of its own for each run, on a connection of its own, with this command's parameters.</summary>
    Private Function Prepared() As MySqlCommand
      If m_Connection Is Nothing Then Throw New InvalidOperationException("ExecuteReader: Connection property has not been initialized.")
      Dim aTables As List(Of String) = m_Connection.Tables(True)
      Dim oCommand As New MySqlCommand(Dialect.Translate(CommandText, aTables)) With {.CommandTimeout = CommandTimeout}
      For Each p As MySqlParameter In m_Command.Parameters
        oCommand.Parameters.Add(p.Clone())
      Next
      oCommand.Connection = m_Connection.OpenMariaDb()
      Return oCommand
    End Function

    ''' <summary>The run's result. A statement that creates, alters or drops a table has the tables read again once it has
    ''' run (a list that another thread read while it ran lacks the change).</summary>
    Private Function Ran(Of T)(oResult As T) As T
      If Regex.IsMatch(CommandText, "^\s*(create|drop|alter)\s+(table|database)", RegexOptions.IgnoreCase) Then m_Connection.Tables(False)
      Return oResult
    End Function

    Public Overrides Function ExecuteNonQuery() As Integer
      If String.IsNullOrWhiteSpace(CommandText) Then Return 0
      Dim oCommand As MySqlCommand = Prepared()
      Using c As MySqlConnection = oCommand.Connection
        Return Ran(oCommand.ExecuteNonQuery())
      End Using
    End Function

    Public Overrides Function ExecuteScalar() As Object
      Dim oCommand As MySqlCommand = Prepared()
      Using c As MySqlConnection = oCommand.Connection
        Return Ran(oCommand.ExecuteScalar())
      End Using
    End Function

    ''' <summary>The reader owns its connection: closing it frees the connection.</summary>
    Protected Overrides Function ExecuteDbDataReader(behavior As CommandBehavior) As DbDataReader
      Dim oCommand As MySqlCommand = Prepared()
      Try
        Return Ran(oCommand.ExecuteReader(behavior Or CommandBehavior.CloseConnection))
      Catch
        oCommand.Connection.Dispose()
        Throw
      End Try
    End Function

    Public Overrides Sub Cancel()
    End Sub

    Public Overrides Sub Prepare()
    End Sub
  End Class

  Public Class SqlDataAdapter
    Inherits DbDataAdapter

    Public Event RowUpdating As EventHandler(Of RowUpdatingEventArgs)

    Public Sub New(sSql As String, oConnection As DbConnection)
      SelectCommand = New SqlCommand(sSql, oConnection)
    End Sub

    Protected Overrides Sub OnRowUpdating(value As RowUpdatingEventArgs)
      RaiseEvent RowUpdating(Me, value)
    End Sub
  End Class

  ''' <summary>Builds the Insert, Update and Delete commands of an adapter from the table its Select reads.</summary>
  Public Class SqlCommandBuilder
    Inherits DbCommandBuilder

    Public Sub New(oAdapter As DbDataAdapter)
      QuotePrefix = "`"
      QuoteSuffix = "`"
      DataAdapter = oAdapter
    End Sub

    Protected Overrides Sub ApplyParameterInfo(parameter As DbParameter, row As DataRow, statementType As StatementType, whereClause As Boolean)
    End Sub

    Protected Overrides Function GetParameterName(parameterOrdinal As Integer) As String
      Return "@p" & parameterOrdinal
    End Function

    Protected Overrides Function GetParameterName(parameterName As String) As String
      Return "@" & parameterName
    End Function

    Protected Overrides Function GetParameterPlaceholder(parameterOrdinal As Integer) As String
      Return "@p" & parameterOrdinal
    End Function

    Protected Overrides Sub SetRowUpdatingHandler(adapter As DbDataAdapter)
      Dim a As SqlDataAdapter = TryCast(adapter, SqlDataAdapter)
      If a IsNot Nothing Then AddHandler a.RowUpdating, Sub(sender, e) RowUpdatingHandler(e)
    End Sub
  End Class

End Namespace

' SQL Server Compact (the server's gUseCE branch) lands on the same stand-in.
Namespace System.Data.SqlServerCe
  Public Class SqlCeConnection : Inherits SqlServerOnMariaDb.SqlConnection
    Public Sub New()
    End Sub
    Public Sub New(sConnectionString As String)
      MyBase.New(sConnectionString)
    End Sub
  End Class
  Public Class SqlCeCommand : Inherits SqlServerOnMariaDb.SqlCommand
    Public Sub New()
    End Sub
    Public Sub New(sSql As String, oConnection As Common.DbConnection)
      MyBase.New(sSql, oConnection)
    End Sub
  End Class
  Public Class SqlCeDataAdapter : Inherits SqlServerOnMariaDb.SqlDataAdapter
    Public Sub New(sSql As String, oConnection As Common.DbConnection)
      MyBase.New(sSql, oConnection)
    End Sub
  End Class
  Public Class SqlCeCommandBuilder : Inherits SqlServerOnMariaDb.SqlCommandBuilder
    Public Sub New(oAdapter As Common.DbDataAdapter)
      MyBase.New(oAdapter)
    End Sub
  End Class
End Namespace
