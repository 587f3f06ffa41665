' Stand-in for Microsoft Enterprise Library's Data Access Application Block
' (Microsoft.Practices.EnterpriseLibrary.Data), which NuGet does not serve: only the members this
' program calls, over ADO.NET, handing every statement on to PostgreSQL through Npgsql.
' DatabaseFactory picks the flavour from the connection string's providerName:
' "System.Data.OracleClient" gives OracleDatabase (":name" binds; the Oracle SQL is rewritten for
' PostgreSQL), anything else SqlDatabase ("@name" binds, run as written).
Imports System.Configuration
Imports System.Data.Common
Imports System.Globalization
Imports Npgsql
Imports NpgsqlTypes

Namespace Microsoft.Practices.EnterpriseLibrary.Data

    Public NotInheritable Class DatabaseFactory
        Private Sub New()
        End Sub

        Public Shared Function CreateDatabase(ByVal name As String) As Database
            Dim cs As ConnectionStringSettings = ConfigurationManager.ConnectionStrings(name)
            If cs Is Nothing Then Throw New ConfigurationErrorsException("The connection string """ & name & """ is missing.")
            If cs.ProviderName = "System.Data.OracleClient" Then Return New Oracle.OracleDatabase(cs.ConnectionString)
            Return New Sql.SqlDatabase(cs.ConnectionString)
        End Function
    End Class

    ''' <summary>
    ''' One database. Each Execute* without a transaction opens a connection of its own (so a
    ''' command built on one database can be run on another), and closes it again, except
    ''' ExecuteReader, whose reader closes it.
    ''' </summary>
    Public MustInherit Class Database
        Private ReadOnly _connectionString As String

        Protected Sub New(ByVal connectionString As String)
            ' Session state (a sequence's CURRVAL) lives on in a pooled connection, as it did with
            ' the original clients.
            Dim b As New NpgsqlConnectionStringBuilder(connectionString)
            b.NoResetOnClose = True
            _connectionString = b.ConnectionString
        End Sub

        Public MustOverride Function BuildParameterName(ByVal name As String) As String

        ''' <summary>Adapts the statement to PostgreSQL just before it runs.</summary>
        Protected Overridable Sub PrepareCommand(ByVal command As DbCommand)
        End Sub

        ''' <summary>Whether an empty String value is sent as NULL.</summary>
        Protected MustOverride Function EmptyIsNull(ByVal dbType As DbType) As Boolean

        Protected Overridable Sub NameColumns(ByVal ds As DataSet)
        End Sub

        Public Function CreateConnection() As DbConnection
            Return New NpgsqlConnection(_connectionString)
        End Function

        Public Function GetSqlStringCommand(ByVal query As String) As DbCommand
            Return New NpgsqlCommand(query)
        End Function

        ''' <summary>
        ''' The value goes as untyped text, so PostgreSQL reads it as the type its place in the
        ''' statement asks for (a String into a number or date column, a number into a text
        ''' column), as the original clients converted it. A date keeps its time whatever the DbType.
        ''' </summary>
        Public Sub AddInParameter(ByVal command As DbCommand, ByVal name As String, ByVal dbType As DbType, ByVal value As Object)
            Dim p As New NpgsqlParameter(name, NpgsqlDbType.Unknown)
            p.Value = ToText(dbType, value)
            command.Parameters.Add(p)
        End Sub

        Private Function ToText(ByVal dbType As DbType, ByVal value As Object) As Object
            If value Is Nothing OrElse IsDBNull(value) Then Return DBNull.Value
            Dim s As String = TryCast(value, String)
            If s IsNot Nothing Then
                If s = "" AndAlso EmptyIsNull(dbType) Then Return DBNull.Value
                Dim d As DateTime
                If Not (dbType = DbType.Date OrElse dbType = DbType.DateTime OrElse dbType = DbType.DateTime2) OrElse Not DateTime.TryParse(s, d) Then Return s
                value = d
            End If
            If TypeOf value Is DateTime Then Return CDate(value).ToString("yyyy-MM-dd HH:mm:ss.ffffff", CultureInfo.InvariantCulture)
            Return Convert.ToString(value, CultureInfo.InvariantCulture)
        End Function

        Private Function Open(ByVal command As DbCommand) As DbConnection
            PrepareCommand(command)
            command.Transaction = Nothing
            command.Connection = CreateConnection()
            command.Connection.Open()
            Return command.Connection
        End Function

        Private Shared Function TextCommand(ByVal commandType As CommandType, ByVal commandText As String) As DbCommand
            Return New NpgsqlCommand(commandText) With {.CommandType = commandType}
        End Function

        Public Function ExecuteReader(ByVal command As DbCommand) As IDataReader
            Dim cn As DbConnection = Open(command)
            Try
                Return command.ExecuteReader(CommandBehavior.CloseConnection)
            Catch
                cn.Close()
                Throw
            End Try
        End Function

        Public Function ExecuteDataSet(ByVal command As DbCommand) As DataSet
            Dim ds As New DataSet
            Dim cn As DbConnection = Open(command)
            Try
                Using da As New NpgsqlDataAdapter(DirectCast(command, NpgsqlCommand))
                    da.Fill(ds)
                End Using
            Finally
                cn.Close()
            End Try
            NameColumns(ds)
            Return ds
        End Function

        Public Function ExecuteDataSet(ByVal commandType As CommandType, ByVal commandText As String) As DataSet
            Return ExecuteDataSet(TextCommand(commandType, commandText))
        End Function

        Public Function ExecuteNonQuery(ByVal command As DbCommand) As Integer
            Dim cn As DbConnection = Open(command)
            Try
                Return command.ExecuteNonQuery()
            Finally
                cn.Close()
            End Try
        End Function

        Public Function ExecuteNonQuery(ByVal command As DbCommand, ByVal transaction As IDbTransaction) As Integer
            PrepareCommand(command)
            command.Connection = DirectCast(transaction.Connection, DbConnection)
            command.Transaction = DirectCast(transaction, DbTransaction)
            Return command.ExecuteNonQuery()
        End Function

        Public Function ExecuteNonQuery(ByVal commandType As CommandType, ByVal commandText As String) As Integer
            Return ExecuteNonQuery(TextCommand(commandType, commandText))
        End Function

        Public Function ExecuteScalar(ByVal command As DbCommand) As Object
            Dim cn As DbConnection = Open(command)
            Try
                Return command.ExecuteScalar()
            Finally
                cn.Close()
            End Try
        End Function

        Public Function ExecuteScalar(ByVal commandType As CommandType, ByVal commandText As String) As Object
            Return ExecuteScalar(TextCommand(commandType, commandText))
        End Function
    End Class

End Namespace

Namespace Microsoft.Practices.EnterpriseLibrary.Data.Sql

    ''' <summary>SQL Server flavour: "@name" binds; GETDATE() comes from stubs/postgres/sqlserver_compat.sql.</summary>
    Public Class SqlDatabase
        Inherits Database

        Public Sub New(ByVal connectionString As String)
            MyBase.New(connectionString)
        End Sub

        Public Overrides Function BuildParameterName(ByVal name As String) As String
            Return "@" & name
        End Function

        Protected Overrides Function EmptyIsNull(ByVal dbType As DbType) As Boolean
            Return Not (dbType = DbType.String OrElse dbType = DbType.AnsiString OrElse dbType = DbType.StringFixedLength OrElse dbType = DbType.AnsiStringFixedLength)
        End Function
    End Class

End Namespace
