''' <summary>
''' Exercises the per-room screens reached from the 日常管理 board: the 房间管理 overview, flags, equipment,
''' and the 合同管理 contract form with check-in, cancel, check-out and contract printing. OpenRoom
''' clicks or double-clicks a room icon found by its text and returns the 房间管理 form. Let101 builds a
''' let room with rent and deposit items. Slip writes Waterfee rows tied to a room and a contract
''' ID, so the overview's filter on both can be checked. Persistence is checked by asserting again
''' after Host.Open(dir).
''' </summary>
Public Class RoomTests

    ' On 日常管理 a click on a room icon makes it current; a double-click opens 房间管理 for it.
    Private Shared Function OpenRoom(name As String, Optional doubleClick As Boolean = True) As WinForm.Form
        Forms("日常管理").Open()
        Dim lvw As WinForm.ListView = Forms("日常管理").Controls("fwLvw")
        ' Every row is scanned and each match clicked, so a name that is not on the board clicks
        ' nothing.
        For i = 0 To lvw.Rows.Count - 1
            If lvw.Rows(i).Text = name Then lvw.ClickRow(i, doubleClick)
        Next
        Return Forms("房间管理")
    End Function

    ' 一号楼 (101房, 102房) with rent and deposit items; 101房 let to 张三 for one month.
    Private Shared Function Let101() As DataRow
        Dim b = Fixture.Building("一号楼", 1, 2)
        Fixture.Fee(b, 1, "租金", "固定收费", 800, "元/月")
        Fixture.Fee(b, 2, "押金", "押金", 500, "元")
        Dim r = Fixture.Room("101房")
        ' The stay starts 2024-01-31 and runs for 1 month. C4 expects the contract to end on
        ' 2024年02月29日.
        Fixture.CheckIn(r, "张三", #2024-01-31#, 1)
        Return r
    End Function

    Private Shared Sub Slip(roomID As Object, rentID As Object, serial As String)
        ' Each slip is paid 100 and linked to a room by roomID and to a contract by rentID.
        Dim w = DataTables("Waterfee").AddNew()
        w("roomID") = roomID
        w("rentID") = rentID
        w("Serial") = serial
        w("paid") = 100
        DataTables("Waterfee").Save()
    End Sub

    <Fact>
    Public Sub R1_room_overview_shows_the_contracts_slips_and_buttons_by_state()
        Ui.Run(Sub()
                   Ui.OpenProject()
                   Dim r = Let101()
                   ' The current RentManagement row is the contract Let101 just made, and its ID
                   ' ties the first slip to the live contract.
                   Dim rentID = Tables("RentManagement").Current("ID")
                   Slip(r("ID"), rentID, "S-now")
                   ' Of the three slips only S-now matches both this room and the current
                   ' contract. The one on contract 99 and 102房's slip must be filtered out.
                   Slip(r("ID"), 99, "S-old-contract")
                   Slip(Fixture.Room("102房")("ID"), 99, "S-other-room")
                   Dim f = OpenRoom("101房")
                   Assert.True(f.Opened)
                   Dim slips = Tables("房间管理_freeTable")
                   Assert.Equal(1, slips.Rows.Count)
                   Assert.Equal("S-now", slips.Rows(0)("Serial"))
                   Assert.False(f.Controls("freeTable").EditCell(0, "paid", 1))
                   ' A let room's contract button reads 合同管理, and both deposit labels show
                   ' Let101's 500.
                   Assert.Equal({"合同管理", "添加标记", "500", "500 元"}, {f.Controls("btn_fjRuzhu").Text, f.Controls("btn_flag").Text, f.Controls("yajinPriceLabel").Text, f.Controls("全额押金").Text})
                   Assert.True(f.Controls("btn_fjShoufei").Enabled)
                   ' Opening the room is expected to leave the current contract on this room's
                   ' rental row, so 收费管理 opens on it.
                   Assert.Equal(rentID, Tables("RentManagement").Current("ID"))
                   f.Controls("btn_fjShoufei").PerformClick()
                   Assert.True(Forms("收费管理").Opened)
                   Forms("收费管理").Close()
                   f.Close()
                   f = OpenRoom("102房")
                   Assert.Equal(0, Tables("房间管理_freeTable").Rows.Count)
                   ' An unlet room offers 入住登记 and disables btn_fjShoufei.
                   Assert.Equal("入住登记", f.Controls("btn_fjRuzhu").Text)
                   Assert.False(f.Controls("btn_fjShoufei").Enabled)
               End Sub)
    End Sub

    <Fact>
    Public Sub R2_flag_a_room_toggles_and_saves_flagState()
        Ui.Run(Sub()
                   Dim dir = Ui.OpenProject()
                   Fixture.Building("一号楼", 1, 2)
                   Dim f = OpenRoom("101房")
                   f.Controls("btn_flag").PerformClick()
                   ' The button text does not change until 标记备注 is confirmed with 确定.
                   Assert.Equal("添加标记", f.Controls("btn_flag").Text)
                   Forms("标记备注").Controls("确定").PerformClick()
                   Assert.False(Forms("标记备注").Opened)
                   Assert.Equal("取消标记", f.Controls("btn_flag").Text)
                   Dim lvw As WinForm.ListView = Forms("日常管理").Controls("fwLvw")
                   ' Row 0 is 101房, whose icon switches to the flagged image key.
                   Assert.Equal("H_fw_wz_bj", lvw.Rows(0).ImageKey)
                   Host.Open(dir)
                   ' After Host.Open(dir) only 101房 has flagState set.
                   Assert.True(Fixture.Room("101房")("flagState"))
                   Assert.False(Fixture.Room("102房")("flagState"))
               End Sub)
    End Sub

    <Fact>
    Public Sub R3_equipment_is_added_saved_and_deleted_after_asking()
        Ui.Run(Sub()
                   Dim dir = Ui.OpenProject()
                   Fixture.Building("一号楼", 1, 2)
                   ' A device for 102房 is stored first to show that the equipment grid lists only
                   ' the opened room's rows.
                   Dim other = DataTables("shebei").AddNew()
                   other("roomID") = Fixture.Room("102房")("ID")
                   DataTables("shebei").Save()
                   Dim f = OpenRoom("101房")
                   f.Controls("TabControl1").SelectedIndex = 1
                   Assert.Equal(0, Tables("shebei").Rows.Count)
                   f.Controls("新增设备").PerformClick()
                   Assert.True(f.Controls("shebei").EditCell(0, "sbName", "空调"))
                   f.Controls("保存设备").PerformClick()
                   Dim room = Fixture.Room("101房")("ID")
                   Host.Open(dir)
                   Assert.Equal("空调", DataTables("shebei").Find("roomID = " & room)("sbName"))
                   f = OpenRoom("101房")
                   f.Controls("TabControl1").SelectedIndex = 1
                   ' Answering No to the confirmation keeps the row. Yes deletes it, and 保存设备 must
                   ' then be pressed to store the delete.
                   Ui.Answer("No")
                   f.Controls("删除设备").PerformClick()
                   Assert.True(Ui.Said("您确认要删除该设备吗"))
                   Assert.Equal(1, Tables("shebei").Rows.Count)
                   Ui.Answer("Yes")
                   f.Controls("删除设备").PerformClick()
                   Assert.True(Ui.Said("删除成功"))
                   f.Controls("保存设备").PerformClick()
                   Host.Open(dir)
                   Assert.Null(DataTables("shebei").Find("roomID = " & room))
                   ' Only 102房's device remains.
                   Assert.Equal(1, DataTables("shebei").DataRows.Count)
                   ' A device added after another was deleted gets an ID of its own.
                   f = OpenRoom("101房")
                   f.Controls("TabControl1").SelectedIndex = 1
                   f.Controls("新增设备").PerformClick()
                   f.Controls("新增设备").PerformClick()
                   ' Two rows are added, the first is deleted, then another is added, and the two
                   ' rows left must have different IDs.
                   Tables("shebei").Position = 0
                   f.Controls("删除设备").PerformClick()
                   f.Controls("新增设备").PerformClick()
                   Dim ids = DataTables("shebei").Select("roomID = " & room).Select(Function(r) CInt(r("ID"))).ToList()
                   Assert.Equal(2, ids.Distinct().Count())
               End Sub)
    End Sub

    <Fact>
    Public Sub C1_check_in_saves_contract_and_tenant()
        Ui.Run(Sub()
                   Dim dir = Ui.OpenProject()
                   Dim b = Fixture.Building("一号楼", 1, 2)
                   Fixture.Fee(b, 1, "租金", "固定收费", 800, "元/月")
                   Dim room = Fixture.Room("101房")
                   ' Two yibiao rows with dushu 1 and 3, their months, are added without a Save to
                   ' show that the contract form's second tab reads them.
                   For Each d In {#2024-01-05#, #2024-03-05#}
                       Dim y = DataTables("yibiao").AddNew()
                       y("roomID") = room("ID")
                       y("dushu") = d.Month
                       y("addDate") = d
                   Next
                   Dim f = OpenRoom("101房")
                   f.Controls("btn_fjRuzhu").PerformClick()
                   Dim h = Forms("合同管理")
                   Assert.Equal({"一号楼 101房", "800 元/月"}, {h.Controls("fjTitle").Text, h.Controls("租金").Text})
                   h.Controls("TabControl1").SelectedIndex = 1
                   ' Both are listed, newest first, so row 0 holds 3, the March reading.
                   Assert.Equal({2, 3}, {Tables("合同管理_Table_biaodi").Rows.Count, CInt(Tables("合同管理_Table_biaodi").Rows(0)("dushu"))})
                   h.Controls("customerName").Value = "李四"
                   h.Controls("Tell").Value = "13800000000"
                   h.Controls("Term").Value = 6
                   h.Controls("确定").PerformClick()
                   Assert.True(Ui.Said("操作成功"))
                   Assert.False(h.Opened)
                   Assert.Equal("合同管理", f.Controls("btn_fjRuzhu").Text)
                   Assert.True(f.Controls("btn_fjShoufei").Enabled)
                   Host.Open(dir)
                   Dim rm = DataTables("RentManagement").Find("roomID = " & room("ID"))
                   ' The saved contract is active, has Term 6 and is dated today, and its
                   ' customerID links to the new customerInfo row.
                   Assert.Equal({True, 6, Date.Today}, {rm("ContractStatus"), rm("Term"), rm("CheckInDate")})
                   Dim c = DataTables("customerInfo").Find("ID = " & rm("customerID"))
                   Assert.Equal({"李四", "13800000000"}, {c("customerName"), c("Tell")})
                   Assert.True(Fixture.Room("101房")("rentalState"))
               End Sub)
    End Sub

    <Fact>
    Public Sub C1_empty_name_is_refused_and_C2_cancel_or_close_rejects_the_edits()
        Ui.Run(Sub()
                   Dim dir = Ui.OpenProject()
                   Let101()
                   Dim f = OpenRoom("102房")
                   f.Controls("btn_fjRuzhu").PerformClick()
                   Dim h = Forms("合同管理")
                   ' 确定 with an empty customerName is refused, and the form stays open.
                   h.Controls("确定").PerformClick()
                   Assert.True(Ui.Said("用户名称不可以为空"))
                   Assert.True(h.Opened)
                   h.Controls("customerName").Value = "王五"
                   ' 取消 discards the entry: counts stay at Let101's single contract and customer,
                   ' and 102房 stays unlet.
                   h.Controls("取消").PerformClick()
                   Assert.False(h.Opened)
                   Assert.Equal(1, DataTables("RentManagement").DataRows.Count)
                   Assert.Equal(1, DataTables("customerInfo").DataRows.Count)
                   Assert.False(Fixture.Room("102房")("rentalState"))
                   f.Close()
                   ' from the board's room menu (房间管理 closed): the tenant's edits go when the form closes
                   OpenRoom("101房", False)
                   Forms("日常管理").Strips("房间菜单").Items("订房管理").PerformClick()
                   Assert.Equal("张三", h.Controls("customerName").Value)
                   h.Controls("Tell").Value = "999"
                   ' Closing without 确定 rejects the Tell edit, so the stored value stays empty.
                   h.Close()
                   Assert.Equal("", DataTables("customerInfo").DataRows(0)("Tell"))
                   Host.Open(dir)
                   Assert.Equal(1, DataTables("RentManagement").DataRows.Count)
               End Sub)
    End Sub

    <Fact>
    Public Sub C3_check_out_closes_the_contract_and_frees_the_room()
        Ui.Run(Sub()
                   Dim dir = Ui.OpenProject()
                   Let101()
                   Dim f = OpenRoom("101房")
                   f.Controls("btn_fjRuzhu").PerformClick()
                   Dim h = Forms("合同管理")
                   ' Answering No to the 退房 confirmation keeps the form open and the room let.
                   Ui.Answer("No")
                   h.Controls("退房").PerformClick()
                   Assert.True(h.Opened)
                   Assert.True(Fixture.Room("101房")("rentalState"))
                   Ui.Answer("Yes")
                   h.Controls("退房").PerformClick()
                   Assert.True(Ui.Said("退房成功"))
                   Assert.False(h.Opened)
                   Assert.Equal({"入住登记", "False"}, {f.Controls("btn_fjRuzhu").Text, CStr(f.Controls("btn_fjShoufei").Enabled)})
                   ' Check-out keeps the contract and customer rows and clears ContractStatus and
                   ' rentalState, which is checked again after Host.Open(dir).
                   Assert.Equal(1, DataTables("RentManagement").DataRows.Count)
                   Assert.Equal(1, DataTables("customerInfo").DataRows.Count)
                   Host.Open(dir)
                   Assert.False(DataTables("RentManagement").DataRows(0)("ContractStatus"))
                   Assert.False(Fixture.Room("101房")("rentalState"))
               End Sub)
    End Sub

    <Fact>
    Public Sub C4_contract_is_filled_from_the_template_and_its_font_rewritten()
        Ui.Run(Sub()
                   Dim dir = Ui.OpenProject()
                   Let101()
                   OpenRoom("101房").Controls("btn_fjRuzhu").PerformClick()
                   Forms("合同管理").Controls("打印合同").PerformClick()
                   Dim p = Forms("打印合同")
                   ' Reads a file from the soure folder of the project directory.
                   Dim file = Function(n As String) IO.File.ReadAllText(IO.Path.Combine(dir, "soure", n))
                   Dim html = file("hetong1.html")
                   ' The filled hetong1.html holds the parties, the room, the end date one month
                   ' after 2024-01-31 (2024年02月29日) and a ziti line set to 微软雅黑.
                   For Each s In {"房屋租赁管理 房屋租赁合同", "出租方(甲方): 出租方(甲方)", "承租方(乙方): 张三", "房屋: 一号楼 101房", "<option>商铺</option>", "至 2024年02月29日 止", "ziti = ""微软雅黑"""}
                       Assert.Contains(s, html)
                   Next
                   ' doc.doc gets the same text as hetong1.html, while hetong.html keeps the
                   ' PartyB placeholder, so filling the contract leaves the template as it was.
                   Assert.Equal(html, file("doc.doc"))
                   Assert.Contains("PartyB", file("hetong.html"))
                   Assert.Contains("张三", p.Controls("WebBrowser1").Text)
                   Assert.Equal({"101房", "张三", "2024年01月31日", "1 个月"}, {p.Controls("房间").Text, p.Controls("租客").Text, p.Controls("入住日期").Text, p.Controls("租期").Text})
                   ' Picking a font rewrites ziti in both files at once. 默认字体 puts 微软雅黑 back.
                   p.Controls("FontPicker1").Value = "宋体"
                   Assert.Contains("ziti = ""宋体""", file("hetong1.html"))
                   Assert.Contains("ziti = ""宋体""", file("doc.doc"))
                   p.Controls("默认字体").PerformClick()
                   Assert.Contains("ziti = ""微软雅黑""", file("hetong1.html"))
                   p.Controls("打印").PerformClick()
                   Assert.Contains("承租方(乙方): 张三", IO.File.ReadAllText(Printer.LastFile))
                   p.Controls("Word编辑").PerformClick()
                   ' Word编辑 is expected to start doc.doc from the same folder.
                   Assert.EndsWith("doc.doc", Foxtable.Process.LastStarted)
               End Sub)
    End Sub

End Class
