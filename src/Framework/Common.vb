Namespace Global.Daltenor.Web.Framework

    Public Enum DataType
        [String]
        [Integer]
        [Decimal]
        DateTime
    End Enum

    Public Enum Status
        Success = 0
        [Error] = -1
    End Enum

    ''' <summary>
    ''' Helpers shared by the services and the pages.
    ''' </summary>
    Public Module Common

        ''' <summary>
        ''' "INSERT INTO T (A,B) VALUES (:A,:B)"; flag 1 gives ":" binds (db), 0 gives "@" binds
        ''' (webDB and dpDB).
        ''' </summary>
        Public Function mQueryBuilderInsert(ByVal pTable As String, ByVal pColumns As String, ByVal pFlag As Integer) As String
            Dim columns() As String = ColumnList(pColumns)
            Dim binds(columns.Length - 1) As String
            For i As Integer = 0 To columns.Length - 1
                binds(i) = BindMarker(pFlag) & columns(i)
            Next
            Return "INSERT INTO " & pTable & " (" & String.Join(",", columns) & ") VALUES (" & String.Join(",", binds) & ")"
        End Function

        ''' <summary>
        ''' "UPDATE T SET A=:A,B=:B WHERE K=:K", with the same flag as mQueryBuilderInsert.
        ''' </summary>
        Public Function mQueryBuilderUpdate(ByVal pTable As String, ByVal pColumns As String, ByVal pKeyColumn As String, ByVal pFlag As Integer) As String
            Dim columns() As String = ColumnList(pColumns)
            For i As Integer = 0 To columns.Length - 1
                columns(i) = columns(i) & "=" & BindMarker(pFlag) & columns(i)
            Next
            Return "UPDATE " & pTable & " SET " & String.Join(",", columns) & " WHERE " & pKeyColumn.Trim & "=" & BindMarker(pFlag) & pKeyColumn.Trim
        End Function

        Private Function ColumnList(ByVal pColumns As String) As String()
            Dim columns() As String = pColumns.Split(","c)
            For i As Integer = 0 To columns.Length - 1
                columns(i) = columns(i).Trim
            Next
            Return columns
        End Function

        Private Function BindMarker(ByVal pFlag As Integer) As String
            Return If(pFlag = 1, ":", "@")
        End Function

        ''' <summary>
        ''' The value itself, or the type's empty value when the database gave NULL.
        ''' </summary>
        Public Function DbNull(ByVal pValue As Object, ByVal pType As DataType) As Object
            If pValue IsNot Nothing AndAlso Not IsDBNull(pValue) Then Return pValue
            Select Case pType
                Case DataType.String
                    Return ""
                Case DataType.DateTime
                    Return DateTime.MinValue
                Case Else
                    Return 0
            End Select
        End Function

        ''' <summary>
        ''' Fills an hour list: texts "00" to "23", values "0" to "23".
        ''' </summary>
        Public Sub Hour24(ByVal pList As ListControl)
            FillNumbers(pList, 24)
        End Sub

        ''' <summary>
        ''' Fills a minute list: texts "00" to "59", values "0" to "59".
        ''' </summary>
        Public Sub Minute60(ByVal pList As ListControl)
            FillNumbers(pList, 60)
        End Sub

        Private Sub FillNumbers(ByVal pList As ListControl, ByVal pCount As Integer)
            pList.Items.Clear()
            For i As Integer = 0 To pCount - 1
                pList.Items.Add(New ListItem(i.ToString("00"), i.ToString))
            Next
        End Sub

    End Module

End Namespace
