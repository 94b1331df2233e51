' Charging, refunds, deposits, temporary charges and slip correction (jobs F1–F8).
Public Class ChargeTests

    ''' <summary>
    ''' Charging one room end to end: rent 800, deposit 1000 and water 12 units × 3 = 36, so both
    ''' Receivable and paid start at 1836; the user then pays 1800 by 微信 with a remark, and the test
    ''' checks what is saved.
    ''' </summary>
    <Fact>
    Public Sub F1_charge_a_room()
        Ui.Run(Sub()
                   Dim dir = Ui.OpenProject()
                   Dim room = RentedRoom()
                   ' Two readings 30 days apart: 100 and then 112 give a usage of 12, which the
                   ' water line shows as its shuliang.
                   Reading(room, "水费", 100, Date.Today.AddDays(-30))
                   Reading(room, "水费", 112, Date.Today)
                   Dim f = OpenCharge(room)
                   Assert.Equal({800.0, 1000, 36}, Amounts("租金", "押金", "水费"))
                   Assert.Equal(12.0, CDbl(Line("水费")("shuliang")))
                   ' The preview prints the grids' rows.
                   f.Controls("预览").PerformClick()
                   ' Printer.LastFile holds the text of the last print or preview, so the water
                   ' line's name followed by a tab shows that the grid rows were printed.
                   Assert.Contains("水费" & vbTab, IO.File.ReadAllText(Printer.LastFile))
                   Dim total As WinForm.TableControl = f.Controls("sfzongjiTab")
                   Assert.Equal("1836 1836", total.Table.Current("Receivable") & " " & total.Table.Current("paid"))
                   Dim serial = CStr(total.Table.Current("Serial"))
                   ' Slips are looked up by this serial after the project is reopened, so it is
                   ' kept before charging.
                   Assert.Equal(14, serial.Length)
                   ' Receivable is derived from the lines and refuses edits, while payment and
                   ' paid stay open to the user.
                   Assert.False(total.EditCell(0, "Receivable", 1))
                   Assert.True(total.EditCell(0, "payment", "微信"))
                   Assert.True(total.EditCell(0, "paid", 1800))
                   f.Controls("Text_sfbz").Value = "首月"
                   f.Controls("收费").PerformClick()
                   Assert.True(Ui.Said("收费成功"))
                   ' A successful charge empties the charge grid and clears the room's chargeState
                   ' flag.
                   Assert.Equal(0, Tables("收费管理_ChTable").Rows.Count)
                   Assert.False(DataTables("fangwuTable").Find("ID = " & room("ID"))("chargeState"))
                   ' Reopening the project reads the slip back from storage, so the checks below
                   ' see saved data rather than in-memory edits.
                   Host.Open(dir)
                   Dim slip = DataTables("Waterfee").Find("Serial = '" & serial & "'")
                   Assert.Equal({"1836", "1800", "微信", "首月", "收费"}, {CStr(slip("Receivable")), CStr(slip("paid")), slip("payment"), slip("beizhu"), slip("opType")})
                   ' One ChargeDetails row is saved per charged line (rent, deposit and water),
                   ' each tied to the slip serial and the room.
                   Assert.Equal(3, DataTables("ChargeDetails").Select("Serial = '" & serial & "' and roomID = " & room("ID")).Count)
               End Sub)
    End Sub

    ''' <summary>
    ''' Ticking the late-fee box adds a late-fee line only when the building has a 滞纳金 fee item;
    ''' unticking it removes the line again.
    ''' </summary>
    <Fact>
    Public Sub F2_late_fee()
        Ui.Run(Sub()
                   Ui.OpenProject()
                   Dim room = RentedRoom()
                   Dim f = OpenCharge(room)
                   Dim box As WinForm.CheckBox = f.Controls("滞纳金")
                   box.PerformClick()
                   ' With no late-fee item set up, the click only warns and the box springs back
                   ' to unticked.
                   Assert.True(Ui.Said("未设置滞纳金费用项目"))
                   Assert.False(box.Checked)
                   Dim b = DataTables("fangwuTable").Find("fwName = '一号楼'")
                   Fixture.Fee(b, 4, "滞纳金", "滞纳金", 50, "元")
                   ' The new item is unselected on its template row, so a refresh must leave it
                   ' out of the grid; only the checkbox brings it in.
                   DataTables("CostSetting").Find("lfID = 0 and senID = 4")("selected") = False
                   f.Controls("btn_sx").PerformClick()
                   Assert.Equal(-1, Tables("收费管理_ChTable").FindRow("freeName = '滞纳金'"))
                   box.PerformClick()
                   Assert.Equal({50.0}, Amounts("滞纳金"))
                   ' 800 rent + 1000 deposit + 50 late fee = 1850; this room has no water
                   ' readings.
                   Assert.Equal(1850.0, CDbl(Tables("收费管理_sfzongjiTab").Current("Receivable")))
                   box.PerformClick()
                   Assert.Equal(-1, Tables("收费管理_ChTable").FindRow("freeName = '滞纳金'"))
                   Assert.Equal(1800.0, CDbl(Tables("收费管理_sfzongjiTab").Current("Receivable")))
               End Sub)
    End Sub

    ''' <summary>
    ''' Refund flow: the room menu opens 退费记账, which hands over to the refund page of 收费管理; refund
    ''' lines are entered by hand and saved as negative amounts.
    ''' </summary>
    <Fact>
    Public Sub F3_refund()
        Ui.Run(Sub()
                   Dim dir = Ui.OpenProject()
                   Dim room = RentedRoom()
                   Forms("日常管理").Strips("房间菜单").Items("退费记账").PerformClick()
                   Forms("退费记账").Controls("去退费").PerformClick()
                   ' 去退费 closes the small form and leaves 收费管理 open on its refund page.
                   Assert.False(Forms("退费记账").Opened)
                   Dim f = Forms("收费管理")
                   Assert.Equal("退费记账", f.Controls("TabControl1").SelectedPage.Text)
                   f.Controls("退费").PerformClick()
                   ' Refunding with no lines only warns.
                   Assert.True(Ui.Said("没有可收取的费用"))
                   Dim grid As WinForm.TableControl = f.Controls("tfTable")
                   f.Controls("添加退项").PerformClick()
                   grid.EditCell(0, "freeName", "押金")
                   grid.EditCell(0, "xiaoji", 300)
                   f.Controls("添加退项").PerformClick()
                   ' Adding and then deleting a line leaves only the filled-in deposit line.
                   f.Controls("删除退项").PerformClick()
                   Assert.Equal(1, grid.Table.Rows.Count)
                   grid.EditCell(0, "beizhu", "退部分押金")
                   Dim serial = CStr(Tables("收费管理_tfzongjiTab").Current("Serial"))
                   ' The refund total follows the lines: a single 300 line gives paid 300, shown
                   ' positive in the grid.
                   Assert.Equal(300.0, CDbl(Tables("收费管理_tfzongjiTab").Current("paid")))
                   f.Controls("退费").PerformClick()
                   Assert.True(Ui.Said("退费成功"))
                   Assert.False(f.Opened)
                   Host.Open(dir)
                   Dim slip = DataTables("Waterfee").Find("Serial = '" & serial & "'")
                   ' Saved refunds carry opType 退费 and negative amounts on both the slip and its
                   ' line.
                   Assert.Equal({"退费", "-300", "-300"}, {CStr(slip("opType")), CStr(slip("Receivable")), CStr(slip("paid"))})
                   Dim l = DataTables("ChargeDetails").Find("Serial = '" & serial & "'")
                   Assert.Equal({"押金", "-300", "退费", "退部分押金"}, {CStr(l("freeName")), CStr(l("xiaoji")), CStr(l("opType")), CStr(l("beizhu"))})
               End Sub)
    End Sub

    ''' <summary>
    ''' The deposit page lists deposits taken by a charge, and prints a deposit slip whose number is
    ''' "NO . " followed by the charge serial.
    ''' </summary>
    <Fact>
    Public Sub F4_deposit_page_and_deposit_slip()
        Ui.Run(Sub()
                   Dim dir = Ui.OpenProject()
                   Dim room = RentedRoom()
                   Dim f = OpenCharge(room)
                   ' The deposit and rent labels come from the room's fee items: 1000 元 deposit
                   ' and 800 元/月 rent.
                   Assert.Equal({"1000", "1000 元", "800 元/月"}, {f.Controls("押金").Text, f.Controls("押金标准").Text, f.Controls("月租").Text})
                   Dim serial = CStr(Tables("收费管理_sfzongjiTab").Current("Serial"))
                   f.Controls("收费").PerformClick()
                   ' Index 2 selects the deposit page.
                   f.Controls("TabControl1").SelectedIndex = 2
                   Dim deposits = Tables("收费管理_yajingTab")
                   Assert.Equal(1, deposits.Rows.Count)
                   Assert.Equal({"押金", "1000"}, {CStr(deposits.Rows(0)("freeName")), CStr(deposits.Rows(0)("xiaoji"))})
                   f.Controls("押金打印").PerformClick()
                   Dim slip = Forms("押金A4打印")
                   Assert.True(slip.Opened)
                   Dim no = "NO . " & serial
                   ' Each label on the deposit slip is paired with its expected text, so the
                   ' serial, deposit and rent each appear twice, then the room and the tenant.
                   Assert.Equal({no, no, "1000", "1000", "800 元/月", "800 元/月", "101房", "张三"},
                                {"ShangTitleLabel", "ShuiNoLabel", "押金", "押金2", "Label_租金", "租金2", "房间", "租客"}.Select(Function(c) CStr(slip.Controls(c).Text)).ToArray())
                   slip.Controls("btn_打印").PerformClick()
                   Dim printed = IO.File.ReadAllText(Printer.LastFile)
                   Assert.Contains(no, printed)
                   Assert.Contains("800 元/月", printed)
                   Dim printedFile = Printer.LastFile
                   slip.Controls("btn_预览").PerformClick()
                   ' Preview writes a new output file rather than reusing the print file.
                   Assert.NotEqual(printedFile, Printer.LastFile)
                   Assert.Contains(no, IO.File.ReadAllText(Printer.LastFile))
               End Sub)
    End Sub

    ''' <summary>
    ''' The remark dropdown fills the remark box from a row of 收费备注: a double-click or Enter on a
    ''' row puts its paraName in the dropdown and its text in the remark box.
    ''' </summary>
    <Fact>
    Public Sub F5_charge_remark()
        Ui.Run(Sub()
                   Ui.OpenProject()
                   Dim f = OpenCharge(RentedRoom())
                   Dim box As WinForm.DropDownBox = f.Controls("DropBox1")
                   box.OpenDropDown()
                   Dim remarks As WinForm.TableControl = Forms("收费备注").Controls("Table1")
                   Assert.Equal(2, remarks.Table.Rows.Count)
                   remarks.DoubleClickCell(remarks.Table.FindRow("paraName = '押金说明'"), "paraName")
                   Assert.False(Forms("收费备注").Opened)
                   Assert.Equal({"押金说明", "押金退房时无息退还"}, {box.Text, f.Controls("Text_sfbz").Text})
                   ' 清空备注 clears the dropdown and the remark box together.
                   f.Controls("清空备注").PerformClick()
                   Assert.Equal({"", ""}, {box.Text, f.Controls("Text_sfbz").Text})
                   ' Enter on a row picks it too.
                   box.OpenDropDown()
                   ' The control is fetched again after reopening the dropdown, and the row is
                   ' chosen by position before Enter is sent.
                   remarks = Forms("收费备注").Controls("Table1")
                   remarks.Table.Position = remarks.Table.FindRow("paraName = '租金说明'")
                   remarks.PressKey(System.Windows.Forms.Keys.Enter)
                   Assert.Equal({"租金说明", "租金按月预付"}, {box.Text, f.Controls("Text_sfbz").Text})
               End Sub)
    End Sub

    ''' <summary>
    ''' With the board filtered to rooms in arrears, 上一条 and 下一条 on 收费管理 move the current room
    ''' through that list and reload the charge grid for each.
    ''' </summary>
    <Fact>
    Public Sub F6_step_through_rooms_in_arrears()
        Ui.Run(Sub()
                   Ui.OpenProject()
                   Dim r1 = RentedRoom()
                   Dim r2 = Fixture.Room("102房")
                   ' Checking in 李四 today puts 102房 in arrears too, so the filtered list holds two
                   ' rooms.
                   Fixture.CheckIn(r2, "李四", Date.Today)
                   Dim board = Forms("日常管理")
                   board.Controls("fwFilter").Value = "欠费"
                   Dim icons As WinForm.ListView = board.Controls("fwLvw")
                   Assert.Equal(2, icons.Rows.Count)
                   icons.ClickRow(0)
                   Dim f = Forms("收费管理")
                   f.Open()
                   Assert.True(f.Controls("上一条").Visible And f.Controls("下一条").Visible)
                   Assert.Equal(r1("ID"), Tables("收费管理_ChTable").Rows(0)("roomID"))
                   f.Controls("下一条").PerformClick()
                   ' Stepping moves fangwuTable's current row, not just the grid.
                   Assert.Equal(r2("ID"), Tables("fangwuTable").Current("ID"))
                   Assert.Equal(r2("ID"), Tables("收费管理_ChTable").Rows(0)("roomID"))
                   f.Controls("上一条").PerformClick()
                   Assert.Equal(r1("ID"), Tables("收费管理_ChTable").Rows(0)("roomID"))
               End Sub)
    End Sub

    ''' <summary>
    ''' Temporary fees are kept out of the regular charge grid and are charged through the separate
    ''' 临时收费 form, which builds its own slip.
    ''' </summary>
    <Fact>
    Public Sub F7_temporary_charges()
        Ui.Run(Sub()
                   Dim dir = Ui.OpenProject()
                   Dim room = RentedRoom()
                   Fixture.Fee(DataTables("fangwuTable").Find("fwName = '一号楼'"), 4, "维修费", "临时收费", 120, "元/次")
                   Dim f = OpenCharge(room)
                   Assert.Equal(-1, Tables("收费管理_ChTable").FindRow("freeName = '维修费'"))
                   f.Controls("临时收费").PerformClick()
                   Dim t = Forms("临时收费")
                   ' The form lists the one 临时收费 item; closing it without charging saves no slip.
                   Assert.Equal(1, Tables("临时收费_settingTable").Rows.Count)
                   t.Close()
                   Assert.Equal(0, DataTables("Waterfee").DataRows.Count)
                   f.Controls("临时收费").PerformClick()
                   ' Page 1 holds the charge lines and the slip, priced at 120 per time.
                   t.Controls("TabControl1").SelectedIndex = 1
                   Assert.Equal(120.0, CDbl(Tables("临时收费_ChTable").Rows(0)("xiaoji")))
                   Dim slipGrid As WinForm.TableControl = t.Controls("waterTab")
                   Dim slip = slipGrid.Table
                   Assert.Equal(1, slip.Rows.Count)
                   Assert.Equal(120.0, CDbl(slip.Rows(0)("Receivable")))
                   ' The user says how, when and how much was paid; the rest of the slip is locked.
                   Assert.False(slipGrid.EditCell(0, "Receivable", 1))
                   Assert.True(slipGrid.EditCell(0, "payment", "微信"))
                   Assert.True(slipGrid.EditCell(0, "paid", 100))
                   Dim serial = CStr(slip.Rows(0)("Serial"))
                   t.Controls("确定收费").PerformClick()
                   Assert.True(Ui.Said("收费成功"))
                   Assert.False(t.Opened)
                   ' After the reopen there is exactly one slip, showing the 100 paid against a
                   ' 120 line.
                   Host.Open(dir)
                   Assert.Equal(1, DataTables("Waterfee").DataRows.Count)
                   Dim saved = DataTables("Waterfee").Find("Serial = '" & serial & "'")
                   Assert.Equal({"100", "微信"}, {CStr(saved("paid")), saved("payment")})
                   Dim l = DataTables("ChargeDetails").Find("Serial = '" & serial & "'")
                   Assert.Equal({"维修费", "120", "收费"}, {CStr(l("freeName")), CStr(l("xiaoji")), CStr(l("opType"))})
                   ' The line belongs to the contract, so the board's status check sees the item paid.
                   Forms("日常管理").Open()
                   Assert.False(DataTables("CostSetting").Find("roomID = " & room("ID") & " and freeName = '维修费'")("chargeState"))
               End Sub)
    End Sub

    ''' <summary>
    ''' A charged slip can be corrected in 收费详情: quantities, subtotals, paid and remark stay
    ''' editable but fee names and Receivable do not, 取消 discards the edits, and 保存更新 keeps them.
    ''' </summary>
    <Fact>
    Public Sub F8_correct_a_charge_slip()
        Ui.Run(Sub()
                   Dim dir = Ui.OpenProject()
                   Dim serial = ChargedSlip()
                   Dim d = OpenDetail(serial)
                   Dim lines As WinForm.TableControl = d.Controls("xqTable")
                   Assert.Equal(3, lines.Table.Rows.Count)
                   ' The detail form shows the slip's three lines and a single total row.
                   Assert.Equal(1, Tables("收费详情_sfzongjiTab").Rows.Count)
                   Assert.True(d.Controls("保存更新").Enabled)
                   Dim rent = lines.Table.FindRow("freeName = '租金'")
                   Assert.False(lines.EditCell(rent, "freeName", "物业费"))
                   Assert.True(lines.EditCell(rent, "shuliang", 2))
                   Assert.True(lines.EditCell(rent, "xiaoji", 1600))
                   Dim total As WinForm.TableControl = d.Controls("sfzongjiTab")
                   Assert.False(total.EditCell(0, "Receivable", 0))
                   Assert.True(total.EditCell(0, "paid", 2600))
                   d.Controls("beizhu").Value = "租金两个月"
                   d.Controls("取消").PerformClick()
                   Assert.False(d.Opened)
                   ' After 取消 the stored rent line is still 800.
                   Assert.Equal("800", CStr(DataTables("ChargeDetails").Find("Serial = '" & serial & "' and freeName = '租金'")("xiaoji")))
                   d = OpenDetail(serial)
                   lines = d.Controls("xqTable")
                   ' The edit is redone on a freshly opened form; only this second one is saved.
                   lines.EditCell(lines.Table.FindRow("freeName = '租金'"), "xiaoji", 1600)
                   d.Controls("beizhu").Value = "租金两个月"
                   d.Controls("保存更新").PerformClick()
                   ' A booked slip is locked.
                   d.Close()
                   ' Setting the slip's Houston flag makes the detail form open read-only.
                   DataTables("Waterfee").Find("Serial = '" & serial & "'")("Houston") = True
                   d = OpenDetail(serial)
                   Assert.False(d.Controls("保存更新").Enabled Or d.Controls("beizhu").Enabled)
                   Assert.False(DirectCast(d.Controls("xqTable"), WinForm.TableControl).EditCell(0, "shuliang", 2))
                   Assert.False(DirectCast(d.Controls("sfzongjiTab"), WinForm.TableControl).EditCell(0, "paid", 1))
                   Host.Open(dir)
                   ' Both the 1600 subtotal and the remark saved before the lock survive the
                   ' reopen.
                   Assert.Equal("1600", CStr(DataTables("ChargeDetails").Find("Serial = '" & serial & "' and freeName = '租金'")("xiaoji")))
                   Assert.Equal("租金两个月", DataTables("Waterfee").Find("Serial = '" & serial & "'")("beizhu"))
               End Sub)
    End Sub

    ' ---- rules the jobs rest on ----

    <Fact>
    Public Sub Fee_lines_fixed_by_cycle_tiered_by_band_capped_by_limit()
        ' Fee pricing rules: a fixed fee is charged per cycle, a tiered fee goes band by band
        ' through its Formula, and a limited fee takes a flat amount up to its limit.
        Ui.Run(Sub()
                   Ui.OpenProject()
                   Dim room = RentedRoom()
                   Dim b = DataTables("fangwuTable").Find("fwName = '一号楼'")
                   ' The extra 3 gives a three-month cycle: 50 × 3 = 150, with shuliang 3.
                   Fixture.Fee(b, 4, "物业费", "固定收费", 50, "元/月", 3)
                   Fixture.Fee(b, 5, "电费", "阶梯计费", 1, "元/度")
                   Fixture.Fee(b, 6, "燃气费", "限额计费", 3, "元/立方")
                   ' The tier string is made of band-from-to-price parts split by "|"; the last
                   ' band has no upper end.
                   Formula(b, 5, "0-100-1|101-200-2|201-以上-3")
                   Formula(b, 6, "20|10")
                   For Each meter In {"电费", "燃气费"}
                       Reading(room, meter, 0, Date.Today.AddDays(-30))
                   Next
                   Reading(room, "电费", 250, Date.Today)
                   Reading(room, "燃气费", 8, Date.Today)
                   ' The status check runs before 收费管理 opens so that it sees the new fee items and
                   ' readings.
                   Forms("日常管理").Controls("Btn_状态检查").PerformClick()
                   Dim f = OpenCharge(room)
                   ' 250 度: 100 × 1 + 100 × 2 + 50 × 3; 8 立方 is within the 10 立方 limit: the flat 20
                   Assert.Equal({150.0, 450, 20}, Amounts("物业费", "电费", "燃气费"))
                   Assert.Equal(3.0, CDbl(Line("物业费")("shuliang")))
                   Reading(room, "燃气费", 15, Date.Today)
                   f.Controls("btn_sx").PerformClick()
                   ' A reading of 15 is over the 10 limit, and the line becomes 45, which is 15 ×
                   ' the price 3.
                   Assert.Equal({45.0}, Amounts("燃气费"))
               End Sub)
    End Sub

    ''' <summary>
    ''' After a charge, the next charge leaves out the deposit already taken and bills water from
    ''' the reading on the last pay date rather than from the first reading.
    ''' </summary>
    <Fact>
    Public Sub Next_charge_skips_the_deposit_and_meters_from_the_last_charge()
        Ui.Run(Sub()
                   Ui.OpenProject()
                   ' Rented 60 days ago, with water readings of 100, 110 and 125 at 60 days ago,
                   ' 40 days ago and today.
                   Dim room = RentedRoom(-60)
                   Reading(room, "水费", 100, Date.Today.AddDays(-60))
                   Reading(room, "水费", 110, Date.Today.AddDays(-40))
                   Reading(room, "水费", 125, Date.Today)
                   Dim f = OpenCharge(room)
                   Dim total As WinForm.TableControl = f.Controls("sfzongjiTab")
                   ' Backdating the pay date to 40 days ago makes the 110 reading the base for the
                   ' next charge.
                   total.EditCell(0, "payDate", Date.Today.AddDays(-40))
                   f.Controls("收费").PerformClick()
                   ' The first charge saves rent, deposit and water lines.
                   Assert.Equal(3, DataTables("ChargeDetails").DataRows.Count)
                   Forms("日常管理").Controls("Btn_状态检查").PerformClick()
                   f.Controls("收租日期").PerformClick()
                   Assert.Equal(-1, Tables("收费管理_ChTable").FindRow("freeName = '押金'"))
                   ' Water is (125 − 110) × 3 = 45, and the rent comes back for a new cycle.
                   Assert.Equal({800.0, 45}, Amounts("租金", "水费"))
               End Sub)
    End Sub

    ''' <summary>
    ''' An unrented room has nothing to charge; on a rented room the deposit line's price and name
    ''' are locked, and unticking select leaves the line out of both the total and the saved lines.
    ''' </summary>
    <Fact>
    Public Sub Charge_grid_locks_and_charges_only_ticked_lines()
        Ui.Run(Sub()
                   Ui.OpenProject()
                   Dim room = RentedRoom()
                   Dim f = OpenCharge(Fixture.Room("102房"))
                   f.Controls("收费").PerformClick()
                   Assert.True(Ui.Said("没有可收取的费用"))
                   f.Close()
                   f = OpenCharge(room)
                   Dim grid As WinForm.TableControl = f.Controls("ChTable")
                   Dim deposit = grid.Table.FindRow("freeName = '押金'")
                   Assert.False(grid.EditCell(deposit, "Price", 1))
                   Assert.False(grid.EditCell(deposit, "freeName", "租金"))
                   Assert.True(grid.EditCell(deposit, "select", False))
                   grid.EditCell(0, "beizhu", "本月")
                   ' Without the deposit, Receivable is the 800 rent alone, as water has no
                   ' readings.
                   Assert.Equal(800.0, CDbl(Tables("收费管理_sfzongjiTab").Current("Receivable")))
                   f.Controls("收费").PerformClick()
                   ' Sorting by price puts rent (800) before water (3) and shows that no deposit
                   ' line was saved.
                   Dim names = DataTables("ChargeDetails").Select("", "price DESC").Select(Function(r) CStr(r("freeName"))).ToArray()
                   Assert.Equal({"租金", "水费"}, names)
               End Sub)
    End Sub

    ' ---- setup ----

    ''' <summary>Building 一号楼 (one floor, two rooms) with rent, deposit and water fees; 101房 rented since 30 days ago, the board open.</summary>
    Private Function RentedRoom(Optional sinceDays As Integer = -30) As DataRow
        ' Fee items get senIDs 1 to 3, so tests add their own items from senID 4 up.
        Dim b = Fixture.Building("一号楼", 1, 2)
        Fixture.Fee(b, 1, "租金", "固定收费", 800, "元/月")
        Fixture.Fee(b, 2, "押金", "押金", 1000, "元")
        Fixture.Fee(b, 3, "水费", "用量计费", 3, "元/吨")
        Dim room = Fixture.Room("101房")
        Fixture.CheckIn(room, "张三", Date.Today.AddDays(sinceDays))
        Forms("日常管理").Open()
        ' The room is made current after the board opens, so forms opened next start from 101房.
        Fixture.Current(room)
        Return room
    End Function

    ''' <summary>A meter reading of the room's fee item, written as the meter forms do.</summary>
    Private Sub Reading(room As DataRow, fee As String, dushu As Double, day As Date)
        ' The room must already carry this fee item, so readings are added only after RentedRoom;
        ' the fee's ID, type and price are copied onto the reading.
        Dim cs = DataTables("CostSetting").Find("roomID = " & room("ID") & " and freeName = '" & fee & "'")
        Dim y = DataTables("yibiao").AddNew()
        ' The ID is taken from the row count of yibiao at that point.
        y("ID") = DataTables("yibiao").DataRows.Count
        y("roomID") = room("ID")
        y("lfID") = room("louID")
        y("freeID") = cs("ID")
        y("freeName") = fee
        y("freeType") = cs("freeType")
        y("Price") = cs("Price")
        y("dushu") = dushu
        y("addDate") = day
        DataTables("yibiao").Save()
    End Sub

    ''' <summary>Charges 101房 (rent, deposit, water) through 收费管理 and returns the slip's serial.</summary>
    Private Function ChargedSlip() As String
        Dim f = OpenCharge(RentedRoom())
        Dim serial = CStr(Tables("收费管理_sfzongjiTab").Current("Serial"))
        f.Controls("收费").PerformClick()
        f.Close()
        Return serial
    End Function

    ''' <summary>Opens 收费详情 for a slip chosen in 房间管理's slip list.</summary>
    Private Function OpenDetail(serial As String) As WinForm.Form
        ' The slip is chosen by serial in 房间管理's list, and that form is closed once 收费详情 has
        ' opened.
        Forms("房间管理").Open()
        Dim slips = Tables("房间管理_freeTable")
        slips.Position = slips.FindRow("Serial = '" & serial & "'")
        Forms("房间管理").Controls("收费详情").PerformClick()
        Forms("房间管理").Close()
        Return Forms("收费详情")
    End Function

    ''' <summary>Sets the Formula (tiers or limit) of a building's template fee row; 007 spreads it to the rooms.</summary>
    Private Sub Formula(building As DataRow, senID As Integer, value As String)
        ' The template row is the one with lfID 0 whose roomID holds the building's ID.
        DataTables("CostSetting").Find("lfID = 0 and roomID = " & building("ID") & " and senID = " & senID)("Formula") = value
        DataTables("CostSetting").Save()
    End Sub

    ''' <summary>
    ''' Makes the room current and then opens 收费管理, so the grid is loaded for that room.
    ''' </summary>
    Private Function OpenCharge(room As DataRow) As WinForm.Form
        Fixture.Current(room)
        Dim f = Forms("收费管理")
        f.Open()
        Return f
    End Function

    ''' <summary>The subtotals of the charge grid's lines for these fee names.</summary>
    Private Function Amounts(ParamArray names As String()) As Double()
        ' Order follows the names given, so results match arrays written in the same order.
        Return names.Select(Function(n) CDbl(Line(n)("xiaoji"))).ToArray()
    End Function

    ''' <summary>The line of the charge grid for a fee name.</summary>
    Private Function Line(name As String) As Row
        Dim t = Tables("收费管理_ChTable")
        ' The name must be in the grid; FindRow gives -1 for a missing name, which the tests check
        ' elsewhere only through FindRow.
        Return t.Rows(t.FindRow("freeName = '" & name & "'"))
    End Function

End Class
