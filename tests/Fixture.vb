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

    ''' <summary>Sets fee item senID of a building's template row (lfID = 0) and confirms it, as 基础设置's fee grid does; 007_My spreads it to the rooms.</summary>
    Public Sub Fee(building As DataRow, senID As Integer, name As String, type As String, price As Double, unit As String, Optional cycle As Integer = 1)
        Dim r = DataTables("CostSetting").Find("lfID = 0 and roomID = " & building("ID") & " and senID = " & senID)
        r("freeName") = name
        r("freeType") = type
        r("Price") = price
        r("Unit") = unit
        r("chargeCycle") = cycle
        r("selected") = True
        r("OKfree") = True
        DataTables("CostSetting").Save()
    End Sub

    ''' <summary>A tenant moves into the room: an active contract from checkIn for term months and its customer; the room becomes current and rented.</summary>
    Public Sub CheckIn(room As DataRow, tenant As String, checkIn As Date, Optional term As Integer = 12)
        Dim c = DataTables("customerInfo").AddNew()
        c("ID") = c("_Identify")
        c("customerName") = tenant
        c("addDate") = checkIn
        Dim rm = DataTables("RentManagement").AddNew()
        rm("ID") = rm("_Identify")
        rm("roomID") = room("ID")
        rm("customerID") = c("ID")
        rm("ContractStatus") = True
        rm("CheckInDate") = checkIn
        rm("Term") = term
        room("rentalState") = True
        For Each t In {"customerInfo", "RentManagement", "fangwuTable"}
            DataTables(t).Save()
        Next
        Tables("RentManagement").Position = Tables("RentManagement").FindRow(rm)
        Tables("customerInfo").Position = Tables("customerInfo").FindRow(c)
        Current(room)
    End Sub

    ''' <summary>A booked or unbooked slip for the room's active contract, written as the charge and refund handlers (A7ucfQ9jWnrDHOIYH, A1ofpZf8g8IczZux2) write Waterfee and ChargeDetails: lines are name, amount, name, amount, …; a negative first amount makes it a refund. Returns its Serial.</summary>
    Public Function Slip(room As DataRow, day As Date, booked As Boolean, ParamArray lines() As Object) As String
        Dim rent = DataTables("RentManagement").Find("roomID = " & room("ID") & " and ContractStatus = 1")
        Dim serial = Format(day.AddHours(9).AddSeconds(DataTables("Waterfee").DataRows.Count), "yyyyMMddHHmmss")
        Dim op = If(CDbl(lines(1)) < 0, "退费", "收费")
        Dim total As Double = 0
        For i = 0 To lines.Length - 1 Step 2
            Dim d = DataTables("ChargeDetails").AddNew()
            Put(d, "ID", d("_Identify"), "louID", room("louID"), "roomID", room("ID"), "rentID", rent("ID"), "freeType", "固定收费", "Serial", serial,
                "freeName", lines(i), "price", lines(i + 1), "shuliang", 1, "xiaoji", lines(i + 1), "addDate", day, "opType", op, "Houston", booked)
            total += CDbl(lines(i + 1))
        Next
        Put(DataTables("Waterfee").AddNew(), "ID", DataTables("Waterfee").DataRows.Count, "louID", room("louID"), "roomID", room("ID"), "rentID", rent("ID"),
            "ChargeType", op, "Receivable", total, "paid", total, "payDate", day, "payment", "现金", "Serial", serial, "opType", op, "PrintTimes", "打印", "Houston", booked)
        DataTables("ChargeDetails").Save()
        DataTables("Waterfee").Save()
        Return serial
    End Function

    Private Sub Put(r As DataRow, ParamArray pairs() As Object)
        For i = 0 To pairs.Length - 1 Step 2
            r(CStr(pairs(i))) = pairs(i + 1)
        Next
    End Sub

    ''' <summary>Makes the room the current row of fangwuTable.</summary>
    Public Sub Current(room As DataRow)
        Tables("fangwuTable").Position = Tables("fangwuTable").FindRow(room)
    End Sub

End Module
