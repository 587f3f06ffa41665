Imports Daltenor.Web.Framework
Imports DALTENOR.Shared.eMonitor
Imports System.Data.Common
Imports System.Text

Public Class Common_Srv
    ''' <summary>
    ''' Builds a lookup list from any table and column pair, ordered by the text column. Names are
    ''' concatenated into the SQL, so they must be valid identifiers. For example,
    ''' ("NAME","ID","STAFF") gives "SELECT ID, NAME FROM STAFF ORDER BY NAME".
    ''' </summary>
    Public Shared Function GetDropDownDataFromSpecialTable(ByVal pTextFieldColumn As String, ByVal pValueFieldColumn As String, ByVal pTableName As String) As List(Of Simple_Type_DTO)
        Dim lst As New List(Of Simple_Type_DTO)
        Dim sql As String = "SELECT " & pValueFieldColumn & ", " & pTextFieldColumn & " FROM " & pTableName & " ORDER BY " & pTextFieldColumn

        Dim dto As Simple_Type_DTO
        Dim reader As IDataReader = Nothing
        Try

            ' The blank entry is added before the query runs, so it is always first and an empty
            ' table still yields a one-item list.
            lst.Add(New Simple_Type_DTO("", ""))
            
            Dim cmd As DbCommand = db.GetSqlStringCommand(sql)
            reader = db.ExecuteReader(cmd)
            While reader.Read
                dto = New Simple_Type_DTO
                dto.Code = CType(reader.Item(pValueFieldColumn), String)
                dto.Description = CType(reader.Item(pTextFieldColumn), String)
                lst.Add(dto)
            End While
            ' Closing here and again in Finally does no harm. The inner Try in Finally swallows
            ' any error from the second Close.
            reader.Close()

        Catch ex As Exception
            Throw ex
        Finally
            Try
                If reader IsNot Nothing Then reader.Close()
            Catch ex As Exception
            End Try

        End Try

        Return lst
    End Function

    ''' <summary>
    ''' The table must have CODE, DESCRIPTION and HIGHWAY_NO columns or the query fails. Unlike the
    ''' drop-down methods, no blank row is added.
    ''' </summary>
    Public Shared Function GetListData(ByVal pTableName As String) As DataSet
        Dim ds As New DataSet

        Dim sql As String = "SELECT CODE, DESCRIPTION, HIGHWAY_NO FROM " & pTableName & " ORDER BY DESCRIPTION"

        Try
            Dim cmd As DbCommand = db.GetSqlStringCommand(sql)
            ds = db.ExecuteDataSet(cmd)

        Catch ex As Exception
            Throw ex
        Finally
            Try
            Catch ex As Exception
            End Try

        End Try

        Return ds
    End Function

    ''' <summary>
    ''' Same flow as GetDropDownDataFromSpecialTable, with the columns fixed to CODE and
    ''' DESCRIPTION.
    ''' </summary>
    Public Shared Function GetDropDownData(ByVal pTableName As String) As List(Of Simple_Type_DTO)
        Dim lst As New List(Of Simple_Type_DTO)
        Dim sql As String = "SELECT CODE, DESCRIPTION FROM " & pTableName & " ORDER BY DESCRIPTION"
        Dim dto As Simple_Type_DTO
        Dim reader As IDataReader = Nothing
        Try
            lst.Add(New Simple_Type_DTO("", ""))
            Dim cmd As DbCommand = db.GetSqlStringCommand(sql)
            reader = db.ExecuteReader(cmd)
            While reader.Read
                dto = New Simple_Type_DTO
                dto.Code = CType(reader.Item("CODE"), String)
                dto.Description = CType(reader.Item("DESCRIPTION"), String)
                lst.Add(dto)
            End While
            reader.Close()

        Catch ex As Exception
            Throw ex
        Finally
            Try
                If reader IsNot Nothing Then reader.Close()
            Catch ex As Exception
            End Try

        End Try

        Return lst
    End Function

    ''' <summary>
    ''' Optionally keeps only rows whose named column equals the bound value. Passing Nothing as the
    ''' column gives the unfiltered list and ignores the value.
    ''' </summary>
    Public Shared Function GetDropDownData(ByVal pTableName As String, ByVal pFillterRefColumn As String, ByVal pFillterRefValue As String) As List(Of Simple_Type_DTO)
        Dim lst As New List(Of Simple_Type_DTO)
        Dim sbSql As New StringBuilder
        sbSql.Append("SELECT CODE, DESCRIPTION FROM " & pTableName & " ")
        If (pFillterRefColumn IsNot Nothing) Then
            sbSql.Append(" WHERE " & pFillterRefColumn & "=:FILTERVALUE")
        End If
        sbSql.Append(" ORDER BY DESCRIPTION")
        Dim dto As Simple_Type_DTO
        Dim reader As IDataReader = Nothing
        Try
            lst.Add(New Simple_Type_DTO("", ""))
            Dim cmd As DbCommand = db.GetSqlStringCommand(sbSql.ToString)
            ' Tests the same condition as the WHERE clause above, so the :FILTERVALUE placeholder
            ' and its parameter are always added together.
            If (pFillterRefColumn IsNot Nothing) Then
                db.AddInParameter(cmd, "FILTERVALUE", DbType.String, pFillterRefValue)
            End If
            reader = db.ExecuteReader(cmd)
            While reader.Read
                dto = New Simple_Type_DTO
                dto.Code = CType(reader.Item("CODE"), String)
                dto.Description = CType(reader.Item("DESCRIPTION"), String)
                lst.Add(dto)
            End While
            reader.Close()

        Catch ex As Exception
            Throw ex
        Finally
            Try
                If reader IsNot Nothing Then reader.Close()
            Catch ex As Exception
            End Try

        End Try

        Return lst
    End Function
    ''' <summary>
    ''' Returns CODE, DESCRIPTION and an empty third column, ordered by CODE. The constant WHERE 1=1
    ''' lets the optional AND clause be appended without tracking whether a WHERE exists.
    ''' </summary>
    Public Function GetList(ByVal pTablename As String, ByVal pSesarch As String) As DataTable
        Dim dtResult As New DataTable
        Dim sbSql As New StringBuilder
        sbSql.Append("SELECT CODE, DESCRIPTION, '' FROM " & pTablename)
        sbSql.Append(" WHERE 1=1 ")
        If (pSesarch IsNot Nothing AndAlso pSesarch.Trim <> "") Then
            sbSql.Append(" AND (")
            sbSql.Append(" CODE LIKE :SEARCHCRITERIA ")
            sbSql.Append(" OR DESCRIPTION LIKE :SEARCHCRITERIA ")
            sbSql.Append(")")
        End If
        sbSql.Append("ORDER BY CODE ")
        Try
            Dim cmd As DbCommand
            cmd = db.GetSqlStringCommand(sbSql.ToString)
            If (pSesarch IsNot Nothing AndAlso pSesarch.Trim <> "") Then
                ' The term is tested after trimming but bound untrimmed and wrapped for a
                ' substring match. For example, " ab" becomes "% ab%", and the same value serves
                ' both LIKE placeholders.
                db.AddInParameter(cmd, "SEARCHCRITERIA", DbType.String, "%" & pSesarch & "%")
            End If

            Dim ds As DataSet = db.ExecuteDataSet(cmd)
            ' When no table comes back, the empty DataTable created at the start is returned
            ' instead of Nothing.
            If (ds IsNot Nothing AndAlso ds.Tables.Count > 0) Then
                dtResult = ds.Tables.Item(0)
            End If

        Catch ex As Exception
            Throw ex
        End Try

        Return dtResult
    End Function

    ''' <summary>
    ''' Reads the first row with the given CODE. Code is copied from the argument rather than from
    ''' the row. If no row matches, dto is never assigned and Nothing is returned.
    ''' </summary>
    Public Function GetInformation(ByVal pTablename As String, ByVal pCode As String) As Simple_Type_DTO
        Dim dto As Simple_Type_DTO
        Dim reader As IDataReader = Nothing
        Try

            Dim cmd As DbCommand
            Dim sql As String = "SELECT * FROM " & pTablename & " WHERE CODE=:CODE "
            cmd = db.GetSqlStringCommand(sql)
            db.AddInParameter(cmd, "CODE", DbType.String, pCode)
            reader = db.ExecuteReader(cmd)
            If (reader.Read) Then
                dto = New Simple_Type_DTO
                dto.Code = pCode
                dto.Description = CType(reader.Item("DESCRIPTION"), String)
            End If

        Catch ex As Exception
            Throw ex
        Finally
            If reader IsNot Nothing Then reader.Close()
        End Try
        Return dto
    End Function

    Public Function IsExist(ByVal pTablename As String, ByVal pCode As String) As Boolean
        Dim iTotal As Integer

        Try
            Dim cmd As DbCommand
            Dim sql As String = "SELECT COUNT(*) FROM " & pTablename & " WHERE CODE=:CODE "
            cmd = db.GetSqlStringCommand(sql)
            db.AddInParameter(cmd, "CODE", DbType.String, pCode)
            iTotal = CType(db.ExecuteScalar(cmd), Integer)

        Catch ex As Exception
            Throw ex
        End Try

        ' Any count of one or more, duplicates included, counts as existing.
        If (iTotal > 0) Then
            Return True
        Else
            Return False
        End If

    End Function

    ''' <summary>
    ''' Inserts one CODE and DESCRIPTION row and returns ExecuteNonQuery's affected-row count.
    ''' </summary>
    Public Function Insert(ByVal pTablename As String, ByVal dto As Simple_Type_DTO) As Integer
        Dim sql As New StringBuilder
        sql.Append("INSERT INTO " & pTablename & " (")
        sql.Append("CODE, ")
        sql.Append("DESCRIPTION")
        sql.Append(") ")
        sql.Append(" VALUES(")
        sql.Append(":CODE, ")
        sql.Append(":DESCRIPTION")
        sql.Append(")")

        Try
            Dim cmd As DbCommand
            cmd = db.GetSqlStringCommand(sql.ToString)
            db.AddInParameter(cmd, "CODE", DbType.String, dto.Code)
            db.AddInParameter(cmd, "DESCRIPTION", DbType.String, dto.Description)
            Return db.ExecuteNonQuery(cmd)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Returns the number of rows removed, which is 0 when the code is absent.
    ''' </summary>
    Public Function Delete(ByVal pTablename As String, ByVal pCode As String) As Integer
        Try
            Dim cmd As DbCommand
            cmd = db.GetSqlStringCommand("DELETE " & pTablename & " WHERE CODE=:CODE")
            db.AddInParameter(cmd, "CODE", DbType.String, pCode)
            Return db.ExecuteNonQuery(cmd)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Changes only DESCRIPTION; CODE selects the row and cannot be altered here. Returns the
    ''' updated-row count, which is 0 for an unknown code.
    ''' </summary>
    Public Function Update(ByVal pTablename As String, ByVal dto As Simple_Type_DTO) As Integer
        Dim sql As New StringBuilder
        sql.Append("UPDATE " & pTablename & " SET ")
        sql.Append(" DESCRIPTION=:DESCRIPTION")
        sql.Append(" WHERE CODE=:CODE ")
        Try
            Dim cmd As DbCommand = db.GetSqlStringCommand(sql.ToString)
            db.AddInParameter(cmd, "CODE", DbType.String, dto.Code)
            db.AddInParameter(cmd, "DESCRIPTION", DbType.String, dto.Description)
            Return db.ExecuteNonQuery(cmd)
        Catch ex As Exception
            Throw ex
        End Try
    End Function
End Class
