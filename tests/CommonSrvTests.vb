Imports Microsoft.Practices.EnterpriseLibrary.Data

''' <summary>Reads the stand-in databases directly, to check what the services wrote.</summary>
Public Module DbCheck
    ''' <summary>
    ''' Returns the first column of the first row, or Nothing for a statement with no result set;
    ''' the tests also run their INSERTs through it.
    ''' </summary>
    Public Function Scalar(ByVal connectionName As String, ByVal sql As String) As Object
        Return DatabaseFactory.CreateDatabase(connectionName).ExecuteScalar(CommandType.Text, sql)
    End Function
End Module

Public Class CommonSrvTests

    <Fact>
    Public Sub DropDownsAndListsReadCodeTables()
        Dim codes = Function(l As List(Of Simple_Type_DTO)) String.Join(",", l.Select(Function(d) d.Code))
        ' The first entry of a drop-down list has an empty code, so the joined codes start with a
        ' comma.
        Assert.Equal(",NKVE,KESAS", codes(Common_Srv.GetDropDownData("HIGHWAY_PROFILE")))
        Assert.Equal(",KESAS-EB,KESAS-WB", codes(Common_Srv.GetDropDownData("HIGHWAY_DIRECTION", "HIGHWAY_CODE", "KESAS")))
        ' With Nothing as filter column and value, the list is not filtered: 5 entries, the blank
        ' one included.
        Assert.Equal(5, Common_Srv.GetDropDownData("HIGHWAY_DIRECTION", Nothing, Nothing).Count)
        Dim users = Common_Srv.GetDropDownDataFromSpecialTable("NAME", "USERNAME", "USER_PROFILE")
        Assert.Equal(",ADMIN,OPER1", codes(users))
        ' Index 1, as index 0 is the blank entry.
        Assert.Equal("Administrator", users(1).Description)
        Dim t As DataTable = Common_Srv.GetListData("HIGHWAY_PROFILE").Tables(0)
        Assert.Equal("E1", t.Rows(0)("HIGHWAY_NO"))
    End Sub

    <Fact>
    Public Sub InsertFindUpdateListDelete()
        Dim srv As New Common_Srv
        Const T As String = "INCIDENT_TYPE_PROFILE"
        Assert.False(srv.IsExist(T, "TST"))
        Assert.Equal(1, srv.Insert(T, New Simple_Type_DTO("TST", "Test incident")))
        Assert.True(srv.IsExist(T, "TST"))
        Assert.Equal(1, srv.Update(T, New Simple_Type_DTO("TST", "Tested incident")))
        Assert.Equal("Tested incident", srv.GetInformation(T, "TST").Description)
        Dim found As DataTable = srv.GetList(T, "Tested")
        Assert.Equal("TST", found.Rows.Cast(Of DataRow).Single()("CODE"))
        ' With empty search text the list has 4 rows, TST among them.
        Assert.Equal(4, srv.GetList(T, "").Rows.Count)
        Assert.Equal(1, srv.Delete(T, "TST"))
        Assert.False(srv.IsExist(T, "TST"))
        ' A missing code gives Nothing rather than an exception.
        Assert.Null(srv.GetInformation(T, "TST"))
        Assert.Equal(0, srv.GetList(T, "Tested").Rows.Count)
    End Sub

End Class
