' Daily board (日常管理), home dashboard (首页欢迎), reminders (提醒窗口) and the launchers.
Public Class DailyTests

    ''' <summary>
    ''' Returns the text of every row of the list view in display order, so room lists can be
    ''' compared as arrays.
    ''' </summary>
    Private Function Texts(lvw As WinForm.ListView) As String()
        Return Enumerable.Range(0, lvw.Rows.Count).Select(Function(i) lvw.Rows(i).Text).ToArray()
    End Function

    <Fact>
    Public Sub M5_navigation_bar_and_launchers_open_forms()
        Ui.Run(Sub()
                   Ui.OpenProject()
                   Fixture.Building("一号楼", 1, 2)
                   Dim top = Forms("Top")
                   ' MainTable is pointed at Waterfee first, so the assertion after the click
                   ' shows the home button itself switched it to fangwuTable.
                   MainTable = Tables("Waterfee")
                   top.Controls("首页欢迎").PerformClick()
                   Assert.True(Forms("首页欢迎").Opened)
                   Assert.Equal("fangwuTable", MainTable.Name)
                   top.Controls("基础设置").PerformClick()
                   Assert.True(Forms("基础设置").Opened)
                   top.Controls("办公OA").PerformClick()
                   Assert.True(Forms("省事宝").Opened)
                   Dim home = Forms("首页欢迎")
                   home.Controls("新增楼房").PerformClick()
                   Assert.True(Forms("新增楼房").Opened)
                   MainTable = Tables("Waterfee")
                   ' The 未租房屋 link opens the board filtered to unrented rooms; with one floor of
                   ' two rooms and no tenants, the count reads 共: 2 间.
                   home.Controls("未租房屋").PerformClick()
                   Assert.Equal("fangwuTable", MainTable.Name)
                   Assert.True(Forms("日常管理").Opened)
                   Assert.Equal("未租", Forms("日常管理").Controls("fwFilter").Value)
                   Assert.Equal("共: 2 间", Forms("日常管理").Controls("LabCount").Text)
                   ' 财务中心 sets MainTable back to Waterfee; the next two home links are then
                   ' checked on that form, through its tab and its month box, which shows the
                   ' two-digit month.
                   top.Controls("财务中心").PerformClick()
                   Assert.Equal("Waterfee", MainTable.Name)
                   home.Controls("按年统计").PerformClick()
                   Assert.Equal("按年统计", Forms("财务中心").Controls("TabControl1").SelectedPage.Text)
                   home.Controls("本月统计").PerformClick()
                   Assert.Equal(Format(Today, "MM"), Forms("财务中心").Controls("Comb_byyf").Value)
               End Sub)
    End Sub

    <Fact>
    Public Sub H1_dashboard_sums_charges_and_links_open_the_board()
        Ui.Run(Sub()
                   Ui.OpenProject()
                   Fixture.Building("一号楼", 1, 2)
                   Dim room = Fixture.Room("101房")
                   Fixture.CheckIn(room, "张三", Today.AddMonths(-1))
                   ' Slip arguments are room, date, booked, item and amount; True counts as 已进账,
                   ' False as 未进账, and a negative amount as expenditure.
                   Fixture.Slip(room, Today, True, "租金", 300)
                   Fixture.Slip(room, Today, False, "水费", 200)
                   Fixture.Slip(room, Today, True, "押金", -50)
                   Fixture.Slip(room, Today, False, "押金", -20)
                   ' A slip dated 1 January counts toward the year, and toward today or this month
                   ' only when the run falls on that day or month; the slip a year back is outside
                   ' every page.
                   Dim jan1 = New Date(Today.Year, 1, 1)
                   Fixture.Slip(room, jan1, True, "租金", 1000)
                   Fixture.Slip(room, Today.AddYears(-1), True, "租金", 5000)
                   Forms("首页欢迎").Open()
                   Dim bar As WinForm.TopicBar = Forms("首页欢迎").Controls("TopicBar1")
                   Dim day = bar.Pages("今日收费统计")
                   ' Worked example: run on 1 January, booked income today is 300 + 1000 = 1300;
                   ' on any other day it is 300.
                   Dim inToday = If(Today = jan1, 1000, 0)
                   Assert.Equal("已进账收入总计 : " & 300 + inToday & " 元", day.Links("已进账收入总计").Text)
                   Assert.Equal("未进账收入总计 : 200 元", day.Links("未进账收入总计").Text)
                   Assert.Equal("已进账支出总计 : -50 元", day.Links("已进账支出总计").Text)
                   Assert.Equal("未进账支出总计 : -20 元", day.Links("未进账支出总计").Text)
                   ' Profit adds income and the negative expenditure of the same booking state:
                   ' unbooked 200 + (-20) = 180, booked 300 + (-50) = 250.
                   Assert.Equal("未进账利润总计 : 180 元", day.Links("未进账利润").Text)
                   Assert.Equal("已进账利润总计 : " & 250 + inToday & " 元", day.Links("已进账利润").Text)
                   Dim inMonth = If(Today.Month = 1, 1000, 0)
                   Assert.Equal("已进账利润总计 : " & 250 + inMonth & " 元", bar.Pages("本月收费统计").Links("已进账利润").Text)
                   ' The year page sums 300 + 1000 = 1300 and leaves out the 5000 slip dated a
                   ' year earlier.
                   Assert.Equal("已进账收入总计 : 1300 元", bar.Pages("本年收费统计").Links("已进账收入总计").Text)
                   ' The unbooked-profit link opens the board filtered to 待进账, where the room with
                   ' unbooked slips is listed.
                   bar.Pages("今日收费统计").Links("未进账利润").PerformClick()
                   Dim board = Forms("日常管理")
                   Assert.True(board.Opened)
                   Assert.Equal("待进账", board.Controls("fwFilter").Value)
                   Assert.Equal({"101房"}, Texts(board.Controls("fwLvw")))
                   ' The help link hands its address to the process starter, which records it in
                   ' Foxtable.Process.LastStarted.
                   bar.Pages("帮助").Links("help3").PerformClick()
                   Assert.Equal("http://www.helpdesk.example/help.html", Foxtable.Process.LastStarted)
               End Sub)
    End Sub

    <Fact>
    Public Sub H2_reminders_count_rooms_and_open_the_board()
        Ui.Run(Sub()
                   Dim dir = Ui.OpenProject()
                   ' One floor of three rooms with a monthly rent in fee slot 1: 101 is let, 102
                   ' is flagged and 103 is left empty.
                   Fixture.Fee(Fixture.Building("一号楼", 1, 3), 1, "租金", "固定收费", 800, "元/月")
                   Fixture.CheckIn(Fixture.Room("101房"), "张三", Today)
                   Fixture.Room("102房")("flagState") = True
                   ' Saving fangwuTable before the board opens is what carries the flag through
                   ' the Host.Open reload below.
                   DataTables("fangwuTable").Save()
                   ' The board's status check flags 101 in arrears; the flag outlives a restart.
                   Forms("日常管理").Open()
                   Host.Open(dir)
                   Forms("首页欢迎").Open()
                   Forms("首页欢迎").Controls("房态提醒").PerformClick()
                   Dim grid As WinForm.TableControl = Forms("提醒窗口").Controls("Table1")
                   ' Maps each reminder item to its count text, so each assertion reads one item
                   ' by name.
                   Dim counts = grid.Table.Rows.ToDictionary(Function(r) CStr(r("提醒项目")), Function(r) CStr(r("统计")))
                   Assert.Equal("1 间", counts("已租房屋"))
                   Assert.Equal("2 间", counts("未租房屋"))
                   Assert.Equal("3 间", counts("全部房屋"))
                   Assert.Equal("1 间", counts("标记房屋"))
                   ' Only 101 is counted in arrears: it has the rent fee and no slip.
                   Assert.Equal("1 间", counts("欠费房屋"))
                   ' Double-clicking the item cell of row 4 opens the board on 未租 in icon style,
                   ' listing the two empty rooms.
                   grid.DoubleClickCell(4, "提醒项目")
                   Dim board = Forms("日常管理")
                   Assert.Equal({"未租", "图标"}, {board.Controls("fwFilter").Value, board.Controls("fwListStyle").Value})
                   Assert.Equal({"102房", "103房"}, Texts(board.Controls("fwLvw")))
               End Sub)
    End Sub

    <Fact>
    Public Sub D1_board_shows_rooms_by_building_floor_and_status()
        Ui.Run(Sub()
                   Dim dir = Ui.OpenProject()
                   ' Building arguments are name, floor count and rooms per floor: 2 and 2 give
                   ' 101, 102, 201 and 202.
                   Fixture.Building("一号楼", 2, 2)
                   Fixture.CheckIn(Fixture.Room("101房"), "张三", Today)
                   Fixture.Building("二号楼", 1, 3)
                   ' Reopened from the saved files, the board still starts on the first building.
                   Host.Open(dir)
                   Dim f = Forms("日常管理")
                   f.Open()
                   Assert.Equal("一号楼", f.Controls("fwLouFang").Value)
                   Dim lvw As WinForm.ListView = f.Controls("fwLvw")
                   Assert.Equal({"101房", "102房", "201房", "202房"}, Texts(lvw))
                   ' Group headers name the floor and its room count, padded with spaces exactly
                   ' as asserted.
                   Assert.Equal("第1层  ( 2间  )  ", lvw.Groups(0).Text)
                   ' The third row, 201房, falls in the 第2层 group.
                   Assert.Equal("第2层", lvw.Rows(2).Group)
                   f.Controls("fwFilter").Value = "已租"
                   Assert.Equal({"101房"}, Texts(lvw))
                   Assert.Equal("共: 1 间", f.Controls("LabCount").Text)
                   ' Status goes back to 全部 before the floor filter is tried, so 第2层 alone narrows
                   ' the list to its two rooms.
                   f.Controls("fwFilter").Value = "全部"
                   f.Controls("fwLouCeng").Value = "第2层"
                   Assert.Equal({"201房", "202房"}, Texts(lvw))
                   f.Controls("fwLouCeng").Value = "全部"
                   ' Selecting the second building lists its three first-floor rooms, and the
                   ' count label follows the new list.
                   f.Controls("fwLouFang").SelectedIndex = 1
                   Assert.Equal("全部", f.Controls("fwLouCeng").Value)
                   Assert.Equal({"101房", "102房", "103房"}, Texts(lvw))
                   Assert.Equal("共: 3 间", f.Controls("LabCount").Text)
               End Sub)
    End Sub

    <Fact>
    Public Sub D2_table_view_lists_rooms_tenants_fees_and_prints()
        Ui.Run(Sub()
                   Ui.OpenProject()
                   Dim b = Fixture.Building("一号楼", 1, 2)
                   Fixture.Fee(b, 1, "租金", "固定收费", 800, "元/月")
                   ' 102 is let from a fixed date for 6 months, and the term shows in the table as
                   ' 6 个月.
                   Fixture.CheckIn(Fixture.Room("102房"), "李四", New Date(2025, 3, 1), 6)
                   Dim f = Forms("日常管理")
                   f.Open()
                   ' The list style 列表 moves the board to its 表格 page, which is backed by
                   ' 日常管理_房屋情况表.
                   f.Controls("fwListStyle").Value = "列表"
                   Assert.Equal("表格", f.Controls("TabControl1").SelectedPage.Text)
                   Dim t = Tables("日常管理_房屋情况表")
                   Assert.Equal(2, t.Rows.Count)
                   ' Row 1 is 102房, with floor, tenant, term, the 800 rent from fee slot 1 and
                   ' contractStatus True; row 0 is the unrented 101房 with an empty tenant.
                   Assert.Equal({"第1层", "102房", "李四", "6 个月", "800", "True"}, {t.Rows(1)("lcName"), t.Rows(1)("fwName"), t.Rows(1)("customerName"), t.Rows(1)("Term"), CStr(t.Rows(1)("租金")), CStr(t.Rows(1)("contractStatus"))})
                   Assert.Equal("", t.Rows(0)("customerName"))
                   Assert.Equal("共: 2 间", f.Controls("LabCount").Text)
                   ' Printing writes a file, and its text must hold both the let room and the
                   ' empty one.
                   f.Strips("房屋查询").Items("打印表格").PerformClick()
                   Dim printed = IO.File.ReadAllText(Printer.LastFile)
                   Assert.Contains("李四", printed)
                   Assert.Contains("101房", printed)
               End Sub)
    End Sub

    <Fact>
    Public Sub Table_view_keeps_to_the_chosen_floor_under_every_status()
        Ui.Run(Sub()
                   Ui.OpenProject()
                   Fixture.Building("一号楼", 2, 1)
                   ' Both rooms (one on each floor) are flagged, expired and unbooked; the status check leaves unrented rooms alone.
                   For Each n In {"101房", "201房"}
                       For Each c In {"flagState", "contractStatus", "IsHouston"}
                           Fixture.Room(n)(c) = True
                       Next
                   Next
                   DataTables("fangwuTable").Save()
                   Dim f = Forms("日常管理")
                   f.Open()
                   f.Controls("fwListStyle").Value = "列表"
                   ' With the table view on 第2层, each status below must keep only 201房, even
                   ' though 101房 on floor 1 carries the same flags.
                   f.Controls("fwLouCeng").Value = "第2层"
                   Dim shown As New List(Of String)
                   For Each status In {"已标记", "已到期", "待进账"}
                       f.Controls("fwFilter").Value = status
                       ' Each entry records the status and the room names then in the table,
                       ' joined by commas, for example 已标记:201房.
                       shown.Add(status & ":" & String.Join(",", Tables("日常管理_房屋情况表").Rows.Select(Function(r) CStr(r("fwName")))))
                   Next
                   Assert.Equal({"已标记:201房", "已到期:201房", "待进账:201房"}, shown)
               End Sub)
    End Sub

    <Fact>
    Public Sub D3_status_check_recomputes_arrears_from_charges()
        Ui.Run(Sub()
                   Dim dir = Ui.OpenProject()
                   Dim b = Fixture.Building("一号楼", 1, 2)
                   Fixture.Fee(b, 1, "租金", "固定收费", 800, "元/月")
                   Fixture.Fee(b, 2, "押金", "押金", 1000, "元")
                   Dim room = Fixture.Room("101房")
                   Fixture.CheckIn(room, "张三", Today)
                   Dim f = Forms("日常管理")
                   f.Open()
                   ' Opening the board runs the status check: rent and deposit are unpaid, so the
                   ' room is in arrears and both of its CostSetting rows have chargeState 1.
                   Assert.True(room("chargeState"))
                   Assert.Equal(2, DataTables("CostSetting").Select("roomID = " & room("ID") & " and chargeState = 1").Count)
                   f.Controls("fwFilter").Value = "欠费"
                   Assert.Equal({"101房"}, Texts(f.Controls("fwLvw")))
                   ' Booked slips cover the full 800 rent and 1000 deposit; the status check
                   ' button then recomputes, clears the arrears and empties the 欠费 list.
                   Fixture.Slip(room, Today, True, "租金", 800)
                   Fixture.Slip(room, Today, True, "押金", 1000)
                   f.Controls("Btn_状态检查").PerformClick()
                   Assert.False(room("chargeState"))
                   Assert.Empty(Texts(f.Controls("fwLvw")))
               End Sub)
    End Sub

    <Fact>
    Public Sub Status_check_due_dates_by_reminder_mode_and_deposit_once()
        Ui.Run(Sub()
                   Dim dir = Ui.OpenProject()
                   Dim b = Fixture.Building("一号楼", 1, 4)
                   Fixture.Fee(b, 1, "租金", "固定收费", 800, "元/月")
                   Fixture.Fee(b, 2, "押金", "押金", 1000, "元")
                   Dim rooms = {"101房", "102房", "103房", "104房"}.Select(Function(n) Fixture.Room(n)).ToArray()
                   ' 101: natural month, paid a month ago; 102: natural month, paid today, 40 days notice;
                   ' 103: lease month, paid today, 40 days notice; 104: lease month, paid today, no notice.
                   Dim paid = {Today.AddMonths(-1), Today, Today, Today}
                   ' Each tenant checked in two years ago on a 36-month lease and paid the deposit
                   ' that day; only the rent date, reminder mode and notice days differ.
                   For i = 0 To 3
                       rooms(i)("reminderMode") = If(i < 2, "按自然月提醒", "按租赁月提醒")
                       rooms(i)("tiqianDay") = If(i = 3, 0, 40)
                       Fixture.CheckIn(rooms(i), "租客" & i, Today.AddYears(-2), 36)
                       Fixture.Slip(rooms(i), paid(i), True, "租金", 800)
                       Fixture.Slip(rooms(i), Today.AddYears(-2), True, "押金", 1000)
                   Next
                   Forms("日常管理").Open()
                   ' Expected arrears: 101 and 103 are due, 102 and 104 are not, and no deposit
                   ' row is due after its single payment.
                   Assert.Equal({True, False, True, False}, rooms.Select(Function(r) CBool(r("chargeState"))).ToArray())
                   Assert.Empty(DataTables("CostSetting").Select("freeName = '押金' and chargeState = 1"))
               End Sub)
    End Sub

    <Fact>
    Public Sub Status_check_contract_expiry_and_unbooked_charges()
        Ui.Run(Sub()
                   Dim dir = Ui.OpenProject()
                   Fixture.Building("一号楼", 1, 3)
                   Dim rooms = {"101房", "102房", "103房"}.Select(Function(n) Fixture.Room(n)).ToArray()
                   ' 101 ends in 20 days with 30 days notice; 102 ended a month ago; 103's ended contract
                   ' was closed and the room let again for a year.
                   rooms(0)("tiqianDay") = 30
                   Fixture.CheckIn(rooms(2), "丁", Today.AddMonths(-14), 12)
                   ' The closing works only here, while 103's first contract is still DataRows(0)
                   ' of RentManagement; the later check-ins add rows after it.
                   DataTables("RentManagement").DataRows(0)("ContractStatus") = False
                   ' The start is 12 months before the date 20 days ahead, so the 12-month lease
                   ' ends in 20 days, inside 101's 30 days of notice.
                   Fixture.CheckIn(rooms(0), "甲", Today.AddDays(20).AddMonths(-12), 12)
                   Fixture.CheckIn(rooms(1), "乙", Today.AddMonths(-13), 12)
                   Fixture.CheckIn(rooms(2), "丙", Today, 12)
                   ' 101 gets an unbooked rent slip, 102 a booked one, and 103 none.
                   Fixture.Slip(rooms(0), Today, False, "租金", 800)
                   Fixture.Slip(rooms(1), Today, True, "租金", 800)
                   Forms("日常管理").Open()
                   ' contractStatus is expected for the soon-ending and the ended lease but not
                   ' the new one; IsHouston is expected only for 101, which has the unbooked slip.
                   Assert.Equal({True, True, False}, rooms.Select(Function(r) CBool(r("contractStatus"))).ToArray())
                   Assert.Equal({True, False, False}, rooms.Select(Function(r) CBool(r("IsHouston"))).ToArray())
               End Sub)
    End Sub

    <Fact>
    Public Sub D4_room_menu_tooltip_and_locate()
        Ui.Run(Sub()
                   Dim dir = Ui.OpenProject()
                   Fixture.Building("一号楼", 1, 2)
                   Fixture.CheckIn(Fixture.Room("102房"), "王五", Today.AddYears(-2))
                   ' The first 102 contract is closed before the second check-in, so the tooltip
                   ' and the contract form show the current tenant.
                   DataTables("RentManagement").DataRows(0)("ContractStatus") = False
                   Fixture.CheckIn(Fixture.Room("102房"), "李四", Today)
                   Host.Open(dir)
                   Dim f = Forms("日常管理")
                   f.Open()
                   Dim lvw As WinForm.ListView = f.Controls("fwLvw")
                   ' Clicking a row makes that room current in fangwuTable, and the room menu
                   ' items below act on it.
                   lvw.ClickRow(1)
                   Assert.Equal("102房", Tables("fangwuTable").Current("fwName"))
                   lvw.HoverRow(1)
                   Assert.StartsWith("一号楼 - 第1层 - 102房", lvw.Rows(1).ToolTipText)
                   Assert.Contains("客户姓名 : 李四", lvw.Rows(1).ToolTipText)
                   Dim menu = f.Strips("房间菜单")
                   menu.Items("房间信息").PerformClick()
                   Assert.Equal("102房", Forms("编辑房间").Controls("fwName").Value)
                   ' The area edit is saved through fjSave and checked again after the reload at
                   ' the end.
                   Forms("编辑房间").Controls("fwArea").Value = 35.5
                   Forms("编辑房间").Controls("fjSave").PerformClick()
                   Assert.False(Forms("编辑房间").Opened)
                   menu.Items("文件柜").PerformClick()
                   Assert.True(Forms("文件柜").Opened)
                   Assert.EndsWith("102房", Forms("文件柜").Controls("Lab_路径").Text)
                   menu.Items("订房管理").PerformClick()
                   Assert.Equal("一号楼 102房", Forms("合同管理").Controls("fjTitle").Text)
                   Assert.Equal("李四", Forms("合同管理").Controls("customerName").Value)
                   menu.Items("费用设置").PerformClick()
                   ' 费用设置 lists ten fee slots, each tied to the current room's ID.
                   Assert.Equal(10, Tables("费用设置_Table1").Rows.Count)
                   Assert.All(Tables("费用设置_Table1").Rows, Sub(r) Assert.Equal(Tables("fangwuTable").Current("ID"), r("roomID")))
                   For Each item In {"收费记账", "退费记账", "标记备注"}
                       menu.Items(item).PerformClick()
                       Assert.True(Forms(item).Opened)
                   Next
                   ' Locate moves the fangwuTable current row to the list's selected room, here
                   ' from 102 back to 101.
                   lvw.Position = 0
                   f.Controls("qdwz").PerformClick()
                   Assert.Equal("101房", Tables("fangwuTable").Current("fwName"))
                   Host.Open(dir)
                   Assert.Equal(35.5, DataTables("fangwuTable").Find("fwName = '102房'")("fwArea"))
               End Sub)
    End Sub

    <Fact>
    Public Sub X5_documents_folder_and_room_file_cabinet_open_through_the_system()
        Ui.Run(Sub()
                   Dim dir = Ui.OpenProject()
                   Fixture.Building("一号楼", 1, 1)
                   Forms("省事宝").Open()
                   ' The documents button makes 资料文件夹 under the project directory and opens it
                   ' through the process starter.
                   Forms("省事宝").Controls("资料文件夹").PerformClick()
                   Dim docs = IO.Path.Combine(dir, "资料文件夹")
                   Assert.True(IO.Directory.Exists(docs))
                   Assert.Equal(docs, Foxtable.Process.LastStarted)
                   Fixture.Current(Fixture.Room("101房"))
                   Forms("文件柜").Open()
                   ' The cabinet path nests the building and then the room under 文件柜.
                   Dim cabinet = IO.Path.Combine(dir, "文件柜", "一号楼", "101房")
                   Assert.True(IO.Directory.Exists(cabinet))
                   Assert.Equal(cabinet, Foxtable.Process.LastStarted)
               End Sub)
    End Sub

    <Fact>
    Public Sub W1_meter_reading_opens_only_with_a_metered_fee()
        Ui.Run(Sub()
                   Ui.OpenProject()
                   Dim b = Fixture.Building("一号楼", 1, 1)
                   Fixture.Fee(b, 1, "租金", "固定收费", 800, "元/月")
                   Forms("首页欢迎").Open()
                   ' With only a fixed fee set, the meter button warns and opens nothing.
                   Forms("首页欢迎").Controls("btn_水电抄表").PerformClick()
                   Assert.True(Ui.Said("您还没有设置水电表"))
                   Assert.False(Forms("日常管理").Opened)
                   ' Adding a 用量计费 fee in slot 2 lets the same button open the board and the
                   ' reading form, pointing MainTable back at fangwuTable.
                   Fixture.Fee(b, 2, "水费", "用量计费", 3, "元/吨")
                   MainTable = Tables("Waterfee")
                   Forms("首页欢迎").Controls("btn_水电抄表").PerformClick()
                   Assert.True(Forms("日常管理").Opened AndAlso Forms("水电抄表").Opened)
                   Assert.Equal("fangwuTable", MainTable.Name)
               End Sub)
    End Sub

End Class
