Imports Xunit
Imports SqlServerOnMariaDb

''' <summary>The SQL the server builds from a filter, and the dialect stand-in on the server's own statements.</summary>
Public Class RuleTests

  Private Shared Function BuildSqlFilter(oFilter As UCClient.dbPacket, sEntity As String) As String
    ' BuildSqlFilter is reached by reflection because the Database type is looked up by name in
    ' the assembly that holds BaseService. GetMethod with only a name finds a public method.
    ' Invoke with Nothing as its target needs that method to be Shared.
    Dim m As Reflection.MethodInfo = GetType(UCServer.BaseService).Assembly.GetType("UCServer.Database").GetMethod("BuildSqlFilter")
    Return CStr(m.Invoke(Nothing, New Object() {oFilter, sEntity, ""}))
  End Function

  <Fact> Public Sub FilterBecomesAWhereClause()
    Dim f As New UCClient.dbFilter("Tel", "555")
    f.Add("Name", "Ann", "LIKE")
    f.Add("DeviceId", "8a0e1a3c-0000-0000-0000-000000000001")
    ' The three conditions are joined into one where clause. A plain value is compared with = in
    ' quotes, the LIKE operator wraps the value in % on both sides, and a value shaped as a GUID
    ' is cast to uniqueidentifier.
    Dim s As String = BuildSqlFilter(f, "CONTACT")
    Assert.Contains("([CONTACT].Tel = '555')", s)
    Assert.Contains("[CONTACT].Name LIKE '%Ann%'", s)
    Assert.Contains("= cast('8a0e1a3c-0000-0000-0000-000000000001' as uniqueidentifier)", s)
    ' An Id filter with an empty value gives a clause that no row can meet. The All filter gives
    ' no clause at all, so nothing is narrowed.
    Assert.Equal(" where (1=0)", BuildSqlFilter(New UCClient.dbFilter("Id", ""), "DEVICE"))
    Assert.Equal("", BuildSqlFilter(New UCClient.dbFilter("All", ""), "DEVICE"))
  End Sub

  <Fact> Public Sub DialectRewritesTheServersTransactSql()
    Dim aTables As New List(Of String) From {"User", "CallHistory"}
    ' Table names are matched against aTables regardless of case and come out in the listed
    ' casing. User comes out back-quoted and CallHistory bare, top 5 becomes a trailing limit 5,
    ' and the N prefix of the string is dropped.
    Assert.Equal("select * from `User` where ShortName='O''Neil' limit 5",
                 Dialect.Translate("select top 5 * from [USER] where ShortName=N'O''Neil'", aTables))
    ' A cast to uniqueidentifier becomes a plain quoted string with its braces removed, and
    ' getdate() becomes now().
    Assert.Equal("select * from CallHistory where Id='ab-1' and Start < now()",
                 Dialect.Translate("select * from CALLHISTORY where Id=cast('{ab-1}' as uniqueidentifier) and Start < getdate()", aTables))
    Assert.Equal("select schema_name as name from information_schema.schemata where schema_name='UCServer'",
                 Dialect.Translate("select * from sys.databases where name='UCServer'"))
    Assert.Contains("information_schema.columns", Dialect.Translate("select COL_LENGTH('Device','ShortName')"))
    Assert.Equal("CREATE TABLE `T` (`Id` char(36) NOT NULL DEFAULT (uuid()), `S` longtext NULL)",
                 Dialect.Translate("CREATE TABLE [T] ([Id] uniqueidentifier NOT NULL DEFAULT (newid()), [S] ntext NULL)"))
    ' A backslash inside a literal is doubled, because MariaDB reads a single backslash in a
    ' string as an escape.
    Assert.Equal("select 'a\\b' as x", Dialect.Translate("select 'a\b' as x"))
  End Sub
End Class
