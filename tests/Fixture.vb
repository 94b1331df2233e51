' Test setup through the program's own forms and handlers.
Public Module Fixture

    ''' <summary>Creates a building with the 新增楼房 wizard (floors × rooms per floor) and returns its fangwuTable row.</summary>
    Public Function Building(name As String, floors As Integer, rooms As Integer) As DataRow
        Dim f = Forms("新增楼房")
        f.Open()
        f.Controls("Txt_lfName").Value = name
        f.Controls("Num_lcNum").Value = floors
        f.Controls("Num_fjNum").Value = rooms
        f.Controls("btnAdd").PerformClick()
        Return DataTables("fangwuTable").Find("fwName = '" & name & "' and fuID = 0")
    End Function

    ''' <summary>The room row with this name.</summary>
    Public Function Room(name As String) As DataRow
        Return DataTables("fangwuTable").Find("fwName = '" & name & "' and levelType = '房间'")
    End Function

End Module
