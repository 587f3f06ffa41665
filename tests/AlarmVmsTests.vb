''' <summary>
''' Checks what AlarmDAO and VmsDAO read from the test database: one device's alarm descriptions, a
''' device with none, one LCS alarm row's columns, the alarm types for a highway and equipment type,
''' a VMS panel's message, properties and alarms, and a panel with no log row. A last test repeats
''' reads more times than the connection pool holds, so a reader that kept its connection would make
''' a later call fail.
''' </summary>
Public Class AlarmVmsTests

    <Fact>
    Public Sub AlarmsLeaveRecoveredOut()
        Assert.Equal({"Video loss"}, AlarmDAO.GetAlarms("CCTV-01").Select(Function(a) a.Description))
        Assert.Empty(AlarmDAO.GetAlarms("VMS-02"))
        Dim lcs As DataRow = AlarmDAO.GetLcsAlarms("LCS-G01").Tables(0).Rows.Cast(Of DataRow).Single()
        Assert.Equal({"LCS-01", "Lamp failure", "ACTIVE"}, lcs.ItemArray)
        ' Assert.Equal on sequences compares in order, so the three types must come back in this
        ' order.
        Assert.Equal({"Communication failure", "Door open", "Pixel failure"},
                     AlarmDAO.GetAlarmTypeByHighway("NKVE", "VMS").Tables(0).Rows.Cast(Of DataRow).Select(Function(r) r(0)))
    End Sub

    <Fact>
    Public Sub VmsPanelWithMessagePropertiesAndAlarms()
        Dim p As VmsPanelInformation = VmsDAO.GetVmsPanelInfomation("VMS-01")
        Assert.Equal({"P1", "P2"}, p.Message.AllPagesId)
        Assert.Equal("VMS-01", p.Message.EquipmentCode)
        ' HasAlarm is true on the message from GetVmsPanelInfomation, but the same panel's message
        ' from GetDisplayMessage below has it false.
        Assert.True(p.Message.HasAlarm)
        Assert.Equal("Pixel failure", p.Alarms.Single().Description)
        Assert.Equal({"FULL MATRIX", "KM 12.5 NKVE EB", "Subang"}, {p.VmsProperty.Type, p.VmsProperty.Location, p.VmsProperty.LocalName})
        Dim m As VmsMessage = VmsDAO.GetDisplayMessage("VMS-01")
        Assert.Equal(2, m.PageCount)
        Assert.False(m.HasAlarm)
    End Sub

    <Fact>
    Public Sub VmsWithoutLogRow()
        Dim p As VmsPanelInformation = VmsDAO.GetVmsPanelInfomation("VMS-02")
        ' A panel with no log row still gets a message object, with no equipment code, zero pages
        ' and no alarm, rather than Nothing.
        Assert.Null(p.Message.EquipmentCode)
        Assert.Equal(0, p.Message.PageCount)
        Assert.False(p.Message.HasAlarm)
        Assert.Equal("TEXT ONLY", p.VmsProperty.Type)
    End Sub

    ''' <summary>More calls than the connection pool holds: each reader must give its connection back.</summary>
    <Fact>
    Public Sub RepeatedReadsGiveConnectionsBack()
        ' 110 rounds, each opening a reader through AlarmDAO and one through Common_Srv.
        For i As Integer = 1 To 110
            AlarmDAO.GetAlarms("VMS-01")
            Call New Common_Srv().GetInformation("HIGHWAY_PROFILE", "NKVE")
        Next
    End Sub

End Class
