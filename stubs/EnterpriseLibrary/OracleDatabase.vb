' Stand-in for Enterprise Library's Oracle flavour (Microsoft.Practices.EnterpriseLibrary.Data.Oracle):
' ":name" binds, and the Oracle SQL the program sends rewritten, in a few general textual rules,
' into SQL that PostgreSQL + PostGIS runs with the same meaning. The objects PostgreSQL lacks
' (DUAL, MDSYS, SDO_LRS, SDO_UTIL, UPPER of a number, ORA_TO_DATE) are in stubs/postgres/oracle_compat.sql.
Imports System.Data.Common
Imports System.Text.RegularExpressions

Namespace Microsoft.Practices.EnterpriseLibrary.Data.Oracle

    Public Class OracleDatabase
        Inherits Database

        Private Const Opts As RegexOptions = RegexOptions.IgnoreCase

        ' Outside string literals: pattern -> replacement.
        Private Shared ReadOnly Rules(,) As String = {
            {"\bSYSDATE\b", "LOCALTIMESTAMP(0)"},
            {"\bTO_DATE\s*\(", "ORA_TO_DATE("},
            {"\bDELETE\s+(?!FROM\b)", "DELETE FROM "},
            {"\b((?:\w+\.)?\w+)\.(CURRVAL|NEXTVAL)\b", "$2('$1')"}}

        Public Sub New(ByVal connectionString As String)
            MyBase.New(connectionString)
        End Sub

        Public Overrides Function BuildParameterName(ByVal name As String) As String
            Return ":" & name
        End Function

        ''' <summary>Oracle keeps an empty string as NULL.</summary>
        Protected Overrides Function EmptyIsNull(ByVal dbType As DbType) As Boolean
            Return True
        End Function

        ''' <summary>Oracle gives unquoted column names in capitals.</summary>
        Protected Overrides Sub NameColumns(ByVal ds As DataSet)
            For Each t As DataTable In ds.Tables
                For Each c As DataColumn In t.Columns
                    c.ColumnName = c.ColumnName.ToUpperInvariant
                Next
            Next
        End Sub

        Protected Overrides Sub PrepareCommand(ByVal command As DbCommand)
            ' Split keeps the literals at the odd places; only the text between them is rewritten.
            Dim parts() As String = Regex.Split(command.CommandText, "('(?:[^']|'')*')")
            For i As Integer = 0 To parts.Length - 1 Step 2
                For r As Integer = 0 To Rules.GetUpperBound(0)
                    parts(i) = Regex.Replace(parts(i), Rules(r, 0), Rules(r, 1), Opts)
                Next
                parts(i) = UnwrapTable(parts(i))
            Next
            Dim sql As String = String.Concat(parts)
            If Regex.IsMatch(sql, "^\s*(DECLARE|BEGIN)\b", Opts) Then
                ' A PL/SQL block runs as a DO block, which takes no parameters: the bound values are
                ' written in as literals. SELECT INTO raises on no row as in PL/SQL, and the block's
                ' COMMIT is left to the statement's own transaction.
                Dim params As DbParameterCollection = command.Parameters
                sql = Regex.Replace(sql, "'(?:[^']|'')*'|(?<!:):(\w+)", Function(m) Literal(m, params))
                sql = Regex.Replace(sql, "(?<!\bINSERT\s+)\bINTO\s+", "INTO STRICT ", Opts)
                sql = Regex.Replace(sql, "\bCOMMIT\s*;", "", Opts)
                command.Parameters.Clear()
                sql = "DO $plsql$" & sql & "$plsql$"
            End If
            command.CommandText = sql
        End Sub

        Private Shared Function Literal(ByVal m As Match, ByVal params As DbParameterCollection) As String
            If Not m.Groups(1).Success OrElse Not params.Contains(m.Groups(1).Value) Then Return m.Value
            Dim v As Object = params(m.Groups(1).Value).Value
            If v Is Nothing OrElse IsDBNull(v) Then Return "NULL"
            Return "'" & CStr(v).Replace("'", "''") & "'"
        End Function

        ''' <summary>FROM a, TABLE(f(a.x)) t becomes FROM a, f(a.x) t (a set-returning function).</summary>
        Private Shared Function UnwrapTable(ByVal sql As String) As String
            Dim m As Match = Regex.Match(sql, "\bTABLE\s*\(", Opts)
            Do While m.Success
                Dim depth As Integer = 1, i As Integer = m.Index + m.Length
                Do While i < sql.Length AndAlso depth > 0
                    If sql(i) = "("c Then depth += 1
                    If sql(i) = ")"c Then depth -= 1
                    i += 1
                Loop
                If depth > 0 Then Exit Do
                sql = sql.Remove(i - 1, 1).Remove(m.Index, m.Length)
                m = Regex.Match(sql, "\bTABLE\s*\(", Opts)
            Loop
            Return sql
        End Function
    End Class

End Namespace
