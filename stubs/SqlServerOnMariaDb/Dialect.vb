' Part of the SQL Server stand-in (see SqlClient.vb): rewrites the T-SQL that 033_UCServer sends into MariaDB's
' dialect. String literals are kept as they are (an N'' prefix is dropped); the rest is rewritten by the rules below.
Imports System.Text
Imports System.Text.RegularExpressions

Namespace SqlServerOnMariaDb

  ''' <summary>
  ''' Translate is the one entry point; Catalogue, CanonicalName, Unbrace and Restore only serve it,
  ''' and the module keeps no state between calls.
  ''' </summary>
  Public Module Dialect

    ''' <summary>
    ''' IgnoreCase matches T-SQL keywords in any case. Singleline lets ".*" in the Catalogue
    ''' patterns run across line breaks, so a statement spread over several lines still counts as
    ''' one whole statement.
    ''' </summary>
    Private Const RX As RegexOptions = RegexOptions.IgnoreCase Or RegexOptions.Singleline

    ''' <summary>Whole statements on SQL Server's catalogues, as MariaDB's information_schema gives them.</summary>
    Private ReadOnly Catalogue As String(,) = {
      {"^\s*select \* from sys\.databases where name\s*=\s*(§\d+§)\s*$", "select schema_name as name from information_schema.schemata where schema_name=$1"},
      {"^\s*select .* from sys\.master_files where .*(@\w+)\s*$", "select table_schema as DatabaseName, table_schema as LogicalName, round(sum(data_length+index_length)/1048576) as Size_in_MB, 0 as max_size from information_schema.tables where table_schema=$1 group by table_schema"},
      {"^\s*select .* from sysobjects so, sysindexes si .*$", "select table_name as TableName, table_rows as `RowCount` from information_schema.tables where table_schema=database() and table_type='BASE TABLE'"},
      {"^\s*create database\s+(\S+?)\s*(\s(on|collate)\s.*)?;?\s*$", "create database `$1`"},
      {"^\s*drop database\s+(\S+?)\s*;?\s*$", "drop database `$1`"}}

    ''' <summary>Rewrites one T-SQL statement for MariaDB.</summary>
    Public Function Translate(sSql As String, Optional aTables As ICollection(Of String) = Nothing) As String
      ' Nothing and "" come back unchanged, so no marker or rule ever runs on them.
      If String.IsNullOrEmpty(sSql) Then Return sSql

      ' String literals out of the way: 'it''s' becomes §0§ until the end.
      Dim aLiterals As New List(Of String)
      Dim sCode As New StringBuilder
      Dim i As Integer = 0
      Do While i < sSql.Length
        Dim c As Char = sSql(i)
        ' A quote opens a literal. j walks to its closing quote and skips each doubled quote,
        ' which stands for one quote inside the text: in 'it''s', j steps over the '' pair and
        ' stops on the last quote.
        If c = "'"c Then
          Dim j As Integer = i + 1
          Do While j < sSql.Length
            If sSql(j) = "'"c Then
              If j + 1 < sSql.Length AndAlso sSql(j + 1) = "'"c Then j += 2 : Continue Do
              Exit Do
            End If
            j += 1
          Loop
          ' The N of an N'..' prefix is dropped only when the character before it is not a letter
          ' or digit. In name=N'x' the N goes, but a word that merely ends in N before a quote
          ' keeps its N.
          If sCode.Length > 0 AndAlso (sCode(sCode.Length - 1) = "N"c Or sCode(sCode.Length - 1) = "n"c) AndAlso
             (sCode.Length = 1 OrElse Not Char.IsLetterOrDigit(sCode(sCode.Length - 2))) Then sCode.Length -= 1
          ' The marker holds the literal's index in aLiterals. The literal is stored with its
          ' quotes, so Restore puts it back whole. For a literal with no closing quote, Math.Min
          ' keeps Substring in range and the rest of the text becomes the literal.
          sCode.Append("§" & aLiterals.Count & "§")
          aLiterals.Add(sSql.Substring(i, Math.Min(j, sSql.Length - 1) - i + 1))
          i = j + 1
        Else
          sCode.Append(c)
          i += 1
        End If
      Loop
      ' From here s holds no quoted text, so none of the rewrites below can change what is inside
      ' a string.
      Dim s As String = sCode.ToString

      ' A Catalogue pattern replaces the whole statement and returns at once, so none of the later
      ' rules touch it. A captured §n§ marker goes into the new text and Restore turns it back
      ' into its literal.
      For n As Integer = 0 To Catalogue.GetUpperBound(0)
        If Regex.IsMatch(s, Catalogue(n, 0), RX) Then
          s = Regex.Replace(s, Catalogue(n, 0), Catalogue(n, 1), RX)
          Return Restore(s, aLiterals)
        End If
      Next

      ' cast('guid' as uniqueidentifier) is the text itself, without braces
      s = Regex.Replace(s, "cast\(\s*(§\d+§)\s+as\s+uniqueidentifier\s*\)",
                        Function(m) "§" & Unbrace(aLiterals, m.Groups(1).Value) & "§", RX)
      s = Regex.Replace(s, "\bas\s+smalldatetime\b", "as datetime", RX)
      ' Style 111 of CONVERT writes yyyy/mm/dd, which is the format that date_format gets here.
      s = Regex.Replace(s, "CONVERT\(\s*char\(10\)\s*,\s*([^,()]+?)\s*,\s*111\s*\)", "date_format($1, '%Y/%m/%d')", RX)
      s = Regex.Replace(s, "COL_LENGTH\(\s*(§\d+§)\s*,\s*(§\d+§)\s*\)",
                        "(select character_maximum_length from information_schema.columns where table_schema=database() and table_name=$1 and column_name=$2)", RX)
      s = Regex.Replace(s, "\bnewid\(\s*\)", "uuid()", RX)
      s = Regex.Replace(s, "\bgetdate\(\s*\)", "now()", RX)
      s = Regex.Replace(s, "\bDatePart\(\s*hh\s*,", "hour(", RX)
      s = Regex.Replace(s, "\bDatePart\(\s*dw\s*,", "dayofweek(", RX)
      s = Regex.Replace(s, "\bgetutcdate\(\s*\)", "utc_timestamp()", RX)
      s = Regex.Replace(s, "\blen\(", "char_length(", RX)
      s = Regex.Replace(s, "\bisnull\(", "ifnull(", RX)
      s = Regex.Replace(s, "\[dbo\]\.", "", RX)
      ' Table definitions: SQL Server's types and clauses
      s = Regex.Replace(s, "\buniqueidentifier\b", "char(36)", RX)
      ' This rule runs before the nvarchar rule below, so nvarchar(max) becomes longtext rather
      ' than varchar(max).
      s = Regex.Replace(s, "\b(ntext|text|nvarchar\(max\))", "longtext", RX)
      s = Regex.Replace(s, "\bn(varchar|char)\(", "$1(", RX)
      s = Regex.Replace(s, "\bbit\b", "int", RX)
      s = Regex.Replace(s, "\b(ROWGUIDCOL|NONCLUSTERED|CLUSTERED)\b", "", RX)
      s = Regex.Replace(s, "\bCONSTRAINT\s+\[[^\]]*\]\s+(?=DEFAULT)", "", RX)
      s = Regex.Replace(s, "\bWITH\s*\([^()]*\)|\b(TEXTIMAGE_)?ON\s+\[PRIMARY\]", "", RX)
      ' Table names as the database holds them (MariaDB tells their case apart, SQL Server does not)
      If aTables IsNot Nothing AndAlso aTables.Count > 0 Then
        ' The lookbehind skips words that follow a dot, §, @ or a word character. Column names
        ' after alias., digits inside markers and @variables are left as they are, and any other
        ' word that equals a table name in any case takes the table's spelling.
        s = Regex.Replace(s, "(?<![\w.§@])[A-Za-z_]\w*", Function(m) CanonicalName(aTables, m.Value))
      End If
      ' Brackets become backticks only after canonicalisation, so a name like [users] has already
      ' been given its stored case.
      s = Regex.Replace(s, "\[([^\]]*)\]", "`$1`")
      s = Regex.Replace(s, "\balter\s+column\b", "modify column", RX)

      ' select top n ... becomes select ... limit n
      Dim mTop As Match = Regex.Match(s, "^(\s*select\s+(distinct\s+)?)top\s*\(?\s*(\d+)\s*\)?\s+", RX)
      ' Only a top at the start of the statement is moved. For "select top 5 * from t;", Groups(1)
      ' is "select ", the rest is "* from t;", and trimming gives "select * from t limit 5". A top
      ' inside a subquery stays as it is.
      If mTop.Success Then
        s = mTop.Groups(1).Value & s.Substring(mTop.Length)
        s = s.TrimEnd(" "c, ";"c, ControlChars.Cr, ControlChars.Lf) & " limit " & mTop.Groups(3).Value
      End If

      Return Restore(s, aLiterals)
    End Function

    ''' <summary>
    ''' The comparison ignores case and the first table that matches wins. A word that matches no
    ''' table comes back unchanged.
    ''' </summary>
    Private Function CanonicalName(aTables As ICollection(Of String), sWord As String) As String
      For Each sTable As String In aTables
        If String.Equals(sTable, sWord, StringComparison.OrdinalIgnoreCase) Then Return sTable
      Next
      Return sWord
    End Function

    ''' <summary>
    ''' Removes the braces from the stored literal in place and returns the same index, so the
    ''' marker stays where it was and Restore writes '{ab-12}' as 'ab-12'.
    ''' </summary>
    Private Function Unbrace(aLiterals As List(Of String), sMarker As String) As String
      Dim n As Integer = CInt(sMarker.Trim("§"c))
      aLiterals(n) = aLiterals(n).Replace("{", "").Replace("}", "")
      Return CStr(n)
    End Function

    ''' <summary>
    ''' Each backslash in a literal is doubled because MariaDB by default reads a backslash inside a
    ''' string as an escape, while T-SQL takes it as written.
    ''' </summary>
    Private Function Restore(s As String, aLiterals As List(Of String)) As String
      Return Regex.Replace(s, "§(\d+)§", Function(m) aLiterals(CInt(m.Groups(1).Value)).Replace("\", "\\"))
    End Function

  End Module

End Namespace
