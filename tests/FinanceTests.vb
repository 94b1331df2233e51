' Finance centre (财务中心) and audit detail (审核明细): jobs A1–A12 and the rules they rest on.
Public Class FinanceTests
    ''' <summary>
    ''' Captured once when the test class is built. Setup dates its slips in year Y and its
    ''' check-ins in Y-1, and every query asks for Y, so the tests follow the current year.
    ''' </summary>
    Private ReadOnly Y As Integer = Date.Today.Year

    ' 一号楼 (第1层: 101房 张三, 102房 李四) and four slips: 101房 租金 800 + 水费 30 on 3/5 (not booked),
    ' 102房 租金 900 on 3/10 (booked), a booked refund of 押金 500 to 101房 on 3/20, 101房 租金 800 on 4/2.
    Private Function Setup() As String()
        ' One floor of two rooms. Every later Room lookup relies on the wizard having named them
        ' 101房 and 102房 under 第1层.
        Fixture.Building("一号楼", 1, 2)
        Fixture.CheckIn(Fixture.Room("102房"), "李四", New Date(Y - 1, 6, 1))
        ' CheckIn ends by making its room the current fangwuTable row, so checking in 101房 last
        ' leaves 101房 current.
        Fixture.CheckIn(Fixture.Room("101房"), "张三", New Date(Y - 1, 5, 1))
        ' CheckIn writes only the name and addDate of a customer, so the phone is set here and
        ' saved; A1 and A8 expect to read 13800000001 back.
        DataTables("customerInfo").Find("customerName = '张三'")("Tell") = "13800000001"
        DataTables("customerInfo").Save()
        ' Serials come back as s(0) to s(3) in this order. s(0) totals 830 and is unbooked; s(1)
        ' is 900, booked; s(2) is a booked 退费 of -500; s(3) is 800 in April, unbooked. Each serial
        ' is the slip's day at 09:00 plus as many seconds as Waterfee already has rows, so the
        ' four are distinct.
        Return {Fixture.Slip(Fixture.Room("101房"), New Date(Y, 3, 5), False, "租金", 800, "水费", 30),
                Fixture.Slip(Fixture.Room("102房"), New Date(Y, 3, 10), True, "租金", 900),
                Fixture.Slip(Fixture.Room("101房"), New Date(Y, 3, 20), True, "押金", -500),
                Fixture.Slip(Fixture.Room("101房"), New Date(Y, 4, 2), False, "租金", 800)}
    End Function

    ' A slip (Waterfee) and its lines (ChargeDetails) as the charge (A7ucfQ9jWnrDHOIYH) and refund
    ' (A1ofpZf8g8IczZux2) handlers write them; negative amounts make a refund.
    Private Function Finance() As WinForm.Form
        Forms("财务中心").Open()
        Return Forms("财务中心")
    End Function

    Private Sub Link(f As WinForm.Form, name As String)
        ' Clicks a side-menu link by its text on the 财务中心 page of TopicBar1; A12 shows each click
        ' selects the tab of the same index.
        CType(f.Controls("TopicBar1"), WinForm.TopicBar).Pages("财务中心").Links(name).PerformClick()
    End Sub

    ' The 审核进账 page for the first building, March of this year and a status.
    Private Sub Audit(f As WinForm.Form, status As String)
        ' Comb_lf is never set here; the query runs on whatever building the page starts with,
        ' which A1 checks is 一号楼.
        Link(f, "审核进账")
        f.Controls("Comb_nf").Value = Y
        f.Controls("Comb_yf").Value = 3
        f.Controls("Comb_zt").Value = status
        f.Controls("btn_chaxun").PerformClick()
    End Sub

    Private Function Printed() As String()
        ' Reads the file the last print wrote, so it must be called right after a print button.
        Return IO.File.ReadAllLines(Printer.LastFile)
    End Function

    Private Function Col(t As Table, name As String) As String()
        ' CStr turns every value into text, so amounts compare as strings: 900 becomes "900" and
        ' -500 becomes "-500".
        Return t.Rows.Select(Function(r) CStr(r(name))).ToArray()
    End Function

    Private Function Texts(f As WinForm.Form, ParamArray names() As String) As String()
        ' Reads each control's displayed Text rather than its Value, e.g. the month shows as "03".
        Return names.Select(Function(n) CStr(f.Controls(n).Text)).ToArray()
    End Function

    <Fact>
    Public Sub A1_audit_query_lists_the_slips_of_a_building_month_and_status()
        Ui.Run(Sub()
                   Ui.OpenProject()
                   Dim s = Setup()
                   Dim f = Finance()
                   Dim t = Tables("财务中心_Table_shenhe")
                   ' Only s(0) fits 未进账 in March: s(1) and s(2) are booked, and s(3) falls in
                   ' April.
                   Audit(f, "未进账")
                   Assert.Equal("一号楼", f.Controls("Comb_lf").Value)
                   Assert.Equal(1, t.Rows.Count)
                   Dim r = t.Rows(0)
                   ' 应收合计 830 = 租金 800 + 水费 30. 欠费 is 0 because Slip writes paid equal to
                   ' Receivable.
                   Assert.Equal(New Object() {s(0), "第1层", "101房", "张三", "13800000001", New Date(Y, 3, 5), "收费", "现金", 830.0, 830.0, 0.0, False, "打印"},
                                {r("流水号"), r("所在楼层"), r("房间名称"), r("当前住户"), r("联系电话"), r("记账日期"), r("记账类型"), r("收款方式"), r("应收合计"), r("实收合计"), r("欠费"), r("确认进账"), r("打印票据")})
                   ' No btn_chaxun click follows, so changing the status alone must refresh the
                   ' rows.
                   f.Controls("Comb_zt").Value = "已进账"
                   Assert.Equal({s(1), s(2)}, Col(t, "流水号"))
                   ' s(2)'s first amount is negative, so Slip stamped it 退费.
                   Assert.Equal({"收费", "退费"}, Col(t, "记账类型"))
                   f.Controls("Comb_zt").Value = "全部"
                   Assert.Equal({s(0), s(1), s(2)}, Col(t, "流水号"))
                   Ui.Messages.Clear()
                   ' No slip falls in May, so the query returns no rows.
                   f.Controls("Comb_yf").Value = 5
                   f.Controls("btn_chaxun").PerformClick()
                   Assert.Equal(0, t.Rows.Count)
                   ' An empty query says nothing; only 全部确认进账 tells that nothing is left to audit.
                   Assert.False(Ui.Said("没有需要审核的费用"))
               End Sub)
    End Sub

    <Fact>
    Public Sub A2_confirming_income_books_the_slip_and_its_lines()
        Ui.Run(Sub()
                   ' The project folder is kept so it can be reopened at the end and the bookings
                   ' read back from storage.
                   Dim dir = Ui.OpenProject()
                   Dim s = Setup()
                   Dim f = Finance()
                   Audit(f, "全部")
                   Dim grid As WinForm.TableControl = f.Controls("Table_shenhe")
                   ' Under 全部, row 0 is s(0). Ticking its 确认进账 cell must set Houston on the
                   ' Waterfee row and on each of its ChargeDetails lines.
                   Assert.True(grid.EditCell(0, "确认进账", True))
                   Assert.True(DataTables("Waterfee").Find("Serial = '" & s(0) & "'")("Houston"))
                   Assert.All(DataTables("ChargeDetails").Select("Serial = '" & s(0) & "'"), Sub(d) Assert.True(d("Houston")))
                   ' s(3) is in April, off this March grid, so it stays unbooked.
                   Assert.False(DataTables("Waterfee").Find("Serial = '" & s(3) & "'")("Houston"))
                   ' confirm all: asks, then books every slip listed
                   f.Controls("Comb_yf").Value = 4
                   f.Controls("Comb_zt").Value = "未进账"
                   ' The answer is queued before the click so the confirmation dialog receives
                   ' Yes.
                   Ui.Answer("Yes")
                   ' April under 未进账 lists only s(3), the last unbooked slip, so this books it.
                   f.Controls("fin_shenhe").PerformClick()
                   Assert.True(Ui.Said("您确认选择的收费进账吗"))
                   Ui.Messages.Clear()
                   ' The list is now empty, so the second click reports that nothing is left.
                   f.Controls("fin_shenhe").PerformClick()
                   Assert.True(Ui.Said("没有需要审核的费用"))
                   ' After the project is reopened from dir, no unbooked slip or line remains.
                   ' That shows both confirmations were saved and did not only change rows in
                   ' memory.
                   Host.Open(dir)
                   Assert.Equal(0, DataTables("Waterfee").Select("Houston = 0").Count)
                   Assert.Equal(0, DataTables("ChargeDetails").Select("Houston = 0").Count)
               End Sub)
    End Sub

    <Fact>
    Public Sub A3_audit_detail_shows_steps_and_confirms_a_slip()
        Ui.Run(Sub()
                   Ui.OpenProject()
                   Dim s = Setup()
                   Dim f = Finance()
                   Audit(f, "全部")
                   ' Double-clicking row 0 opens 审核明细 on s(0).
                   CType(f.Controls("Table_shenhe"), WinForm.TableControl).DoubleClickCell(0, "房间名称")
                   Dim d = Forms("审核明细")
                   Dim lines = Tables("审核明细_Table1")
                   Assert.True(d.Opened)
                   ' The lines come in the order Slip received them: 租金, then 水费.
                   Assert.Equal({"租金", "水费"}, Col(lines, "freeName"))
                   Assert.Equal({s(0), "第1层 101房", "张三", "未进账"}, Texts(d, "流水号", "房间名称", "当前住户", "状态"))
                   ' Steps to s(1), the booked 102房 slip with a single line.
                   d.Controls("下一条").PerformClick()
                   Assert.Equal({"租金"}, Col(lines, "freeName"))
                   Assert.Equal({"第1层 102房", "李四", "已进账"}, Texts(d, "房间名称", "当前住户", "状态"))
                   ' A booked slip's lines refuse edits, so EditCell reports False.
                   Assert.False(CType(d.Controls("Table1"), WinForm.TableControl).EditCell(0, "shuliang", 2))
                   ' lb_上一条 is driven by firing its Click event; it returns to s(0).
                   d.Controls("lb_上一条").Fire("Click")
                   Assert.Equal({s(0)}, Texts(d, "流水号"))
                   ' 确认进账 asks first; No leaves the slip as it was
                   Ui.Answer("No")
                   d.Controls("确认进账").PerformClick()
                   Assert.True(Ui.Said("您确认该收费进账吗"))
                   Assert.False(DataTables("Waterfee").Find("Serial = '" & s(0) & "'")("Houston"))
                   Ui.Messages.Clear()
                   ' With 询问 checked, 确认进账 books at once and shows no message at all.
                   d.Controls("询问").Checked = True
                   d.Controls("确认进账").PerformClick()
                   Assert.Empty(Ui.Messages)
                   Assert.True(DataTables("Waterfee").Find("Serial = '" & s(0) & "'")("Houston"))
                   Assert.Equal({"已进账"}, Texts(d, "状态"))
                   ' stepping on the 审核进账 page keeps the detail in step
                   f.Controls("下一条").PerformClick()
                   Assert.Equal({s(1)}, Texts(d, "流水号"))
               End Sub)
    End Sub

    <Fact>
    Public Sub A4_print_audit_report()
        Ui.Run(Sub()
                   Ui.OpenProject()
                   Dim s = Setup()
                   Dim f = Finance()
                   Audit(f, "全部")
                   f.Controls("btn_审核打印").PerformClick()
                   Dim p = Printed()
                   Assert.Equal("房屋租赁管理 【一号楼】", p(0))
                   Assert.StartsWith(Y & "年3月 记账审核 - 全部情况报表", p(1))
                   Assert.Contains("记账信息_流水号", p(2))
                   ' The first six characters of a serial are its year and month, shared by all
                   ' three March slips, so exactly three printed lines carry them, one per slip.
                   Assert.Equal(3, p.Count(Function(l) l.Contains(s(0).Substring(0, 6))))
               End Sub)
    End Sub

    <Fact>
    Public Sub A5_charts_show_booked_income_expense_and_profit()
        Ui.Run(Sub()
                   Ui.OpenProject()
                   Setup()
                   Dim f = Finance()
                   Link(f, "统计图")
                   ' Rows run from January, so index 2 is March. Only booked slips count: income
                   ' 900 is s(1), expense 500 is s(2)'s refund shown as positive, and profit is
                   ' 400 = 900 - 500.
                   Dim march = Tables("财务中心_Table_统计图").Rows(2)
                   Assert.Equal(New Object() {"3月", 900.0, 500.0, 400.0}, {march("日期"), march("收入"), march("支出"), march("利润")})
                   Dim chart As WinForm.Chart = f.Controls("Chart1")
                   Assert.Equal({"收入", "支出", "利润"}, Enumerable.Range(0, 3).Select(Function(i) chart.SeriesList(i).Text).ToArray())
                   ' Each bar shows its value where the label asks for it ({#YVAL}).
                   Assert.Contains("收入  1月: 0  2月: 0  3月: 900  4月: 0", chart.Text)
                   ' Adds a booked 水费 of 0.4 for 102房 in March before the pie is drawn.
                   Fixture.Slip(Fixture.Room("102房"), New Date(Y, 3, 12), True, "水费", 0.4)
                   f.Controls("饼图").PerformClick()
                   Assert.Equal(ChartTypeEnum.Pie, chart.ChartType)
                   ' One slice per fee name with its booked sum for the year, labelled with that
                   ' sum; the refund keeps its sign, -500.
                   Assert.Equal({"租金(900)", "押金(-500)", "水费(0.4)"}, Enumerable.Range(0, chart.SeriesList.Count).Select(Function(i) chart.SeriesList(i).Text).ToArray())
                   ' Each slice's share is of the year's whole total (400.4).
                   Assert.Equal("224.78%", chart.SeriesList(0).DataLabelText)
               End Sub)
    End Sub

    <Fact>
    Public Sub A6_monthly_statistics_per_room_and_fee()
        Ui.Run(Sub()
                   Ui.OpenProject()
                   Setup()
                   Dim f = Finance()
                   Link(f, "本月")
                   f.Controls("Comb_bynf").Value = Y
                   f.Controls("Comb_byyf").Value = 3
                   f.Controls("btn_本月查询").PerformClick()
                   Dim t = Tables("财务中心_Table_本月情况")
                   Assert.Equal({"101房", "102房"}, Col(t, "房间名称"))
                   ' 101房 has 租金 0 because its March rent, s(0), is unbooked.
                   Assert.Equal({"0", "900"}, Col(t, "租金"))
                   ' The column name ends with a dot, as it stands in the table.
                   Assert.Equal({"-500", "0"}, Col(t, "押金."))
                   ' Each 合计 sums a room's booked fees: 101房 has only the -500 refund, and 102房
                   ' has 900.
                   Assert.Equal({"-500", "900"}, Col(t, "合计"))
                   f.Controls("btn_本月打印").PerformClick()
                   Dim p = Printed()
                   Assert.Equal("房屋租赁管理 【一号楼】", p(0))
                   Assert.StartsWith(Y & "年3月 收费按月明细统计报表", p(1))
                   ' The 总计 row ends with a tab and 400 = -500 + 900.
                   Assert.Contains(p, Function(l) l.StartsWith("总计") AndAlso l.EndsWith(vbTab & "400"))
               End Sub)
    End Sub

    <Fact>
    Public Sub A7_yearly_statistics_and_a_month_in_detail()
        Ui.Run(Sub()
                   Ui.OpenProject()
                   Setup()
                   Dim f = Finance()
                   Link(f, "按年")
                   Dim t = Tables("财务中心_Table_annian")
                   Dim r = t.Rows(0)
                   Assert.Equal(1, t.Rows.Count)
                   ' One row per year and month with booked slips, so only March appears. The fee
                   ' columns are named type_fee: 收费_租金 900 + 退费_押金 -500 gives 合计 400.
                   Assert.Equal(New Object() {Y, 3, 900.0, -500.0, 400.0}, {r("年份"), r("月份"), r("收费_租金"), r("退费_押金"), r("合计")})
                   Dim grid As WinForm.TableControl = f.Controls("Table_annian")
                   ' no single building under 全部楼房: the month cannot be opened
                   grid.DoubleClickCell(0, "月份")
                   ' The tab stays on index 3, the 按年 page.
                   Assert.True(Ui.Said("全部楼下条件下无法查询详情"))
                   Assert.Equal(3, f.Controls("TabControl1").SelectedIndex)
                   ' The building list is filled on DropDown: 全部楼房, then each building.
                   f.Controls("Comb_anlf").Fire("DropDown")
                   Assert.Equal("全部楼房|一号楼", f.Controls("Comb_anlf").ComboList)
                   f.Controls("Comb_anlf").Value = "一号楼"
                   ' btn_tjsx re-runs the yearly query for the chosen building.
                   f.Controls("btn_tjsx").PerformClick()
                   f.Controls("按年打印").PerformClick()
                   Assert.Equal("房屋租赁管理 【一号楼】", Printed()(0))
                   Assert.StartsWith(Y & "年 收费按年汇总统计报表", Printed()(1))
                   ' With one building chosen, the month opens on tab 2 (本月) with building and
                   ' month filled in and the monthly query already run.
                   grid.DoubleClickCell(0, "月份")
                   Assert.Equal(2, f.Controls("TabControl1").SelectedIndex)
                   Assert.Equal({"一号楼", "03"}, Texts(f, "Comb_bylf", "Comb_byyf"))
                   Assert.Equal({"-500", "900"}, Col(Tables("财务中心_Table_本月情况"), "合计"))
                   ' A month of two digits opens as itself.
                   Fixture.Slip(Fixture.Room("102房"), New Date(Y, 10, 8), True, "租金", 900)
                   f.Controls("btn_tjsx").PerformClick()
                   grid.DoubleClickCell(1, "月份")
                   Assert.Equal("10", f.Controls("Comb_byyf").Text)
               End Sub)
    End Sub

    <Fact>
    Public Sub A8_customer_statistics_by_contract_state()
        Ui.Run(Sub()
                   Ui.OpenProject()
                   Setup()
                   ' 王五 takes 102房 on a six-month contract from two years back. The next line ends
                   ' that contract by matching its check-in date, which makes him 已退租.
                   Fixture.CheckIn(Fixture.Room("102房"), "王五", New Date(Y - 2, 1, 1), 6)
                   DataTables("RentManagement").ReplaceFor("ContractStatus", False, "CheckInDate = #" & New Date(Y - 2, 1, 1) & "#")
                   Dim f = Finance()
                   Link(f, "客户信息统计")
                   Dim t = Tables("财务中心_Table_客户信息")
                   ' The default state lists only active contracts, so 王五 is left out.
                   Assert.Equal({"张三", "李四"}, Col(t, "customerName"))
                   ' Term 12 shows as "12 个月".
                   Assert.Equal(New Object() {"101房", "13800000001", New Date(Y - 1, 5, 1), "12 个月"}, {t.Rows(0)("fwName"), t.Rows(0)("Tell"), t.Rows(0)("CheckInDate"), t.Rows(0)("Term")})
                   ' The grid displays check-in dates as year年month月day日 with two-digit month and
                   ' day.
                   Assert.Equal(Y - 1 & "年05月01日", CType(f.Controls("Table_客户信息"), WinForm.TableControl).CellText(0, "CheckInDate"))
                   f.Controls("Comb_khzt").Value = "已退租"
                   f.Controls("btn_客户查询").PerformClick()
                   Assert.Equal({"王五"}, Col(t, "customerName"))
                   f.Controls("Comb_khzt").Value = "全部"
                   f.Controls("btn_客户查询").PerformClick()
                   Assert.Equal({"张三", "王五", "李四"}, Col(t, "customerName"))
                   f.Controls("客户打印").PerformClick()
                   Assert.Equal("房屋租赁管理 【一号楼】", Printed()(0))
                   ' The title begins with a space.
                   Assert.StartsWith(" 客户信息统计情况--全部", Printed()(1))
               End Sub)
    End Sub

    <Fact>
    Public Sub A9_period_statistics_per_room()
        Ui.Run(Sub()
                   Ui.OpenProject()
                   Setup()
                   Dim f = Finance()
                   Link(f, "时段")
                   f.Controls("时段开始").Value = New Date(Y, 3, 1)
                   f.Controls("时段结束").Value = New Date(Y, 4, 30)
                   ' March and April, booked slips only: 101房 nets to the -500 refund, and 102房 to
                   ' its 900 rent.
                   f.Controls("btn_时段查询").PerformClick()
                   Dim t = Tables("财务中心_Table_时段")
                   Assert.Equal({"101房", "102房"}, Col(t, "房间名称"))
                   Assert.Equal({"一号楼", "一号楼"}, Col(t, "楼房名称"))
                   Assert.Equal({"-500", "900"}, Col(t, "合计"))
                   f.Controls("时段打印").PerformClick()
                   Assert.Equal("房屋租赁管理 【一号楼】", Printed()(0))
                   Assert.Contains("收费按房间统计报表", Printed()(1))
               End Sub)
    End Sub

    <Fact>
    Public Sub A10_ledger_by_slip()
        Ui.Run(Sub()
                   Ui.OpenProject()
                   Dim s = Setup()
                   Dim f = Finance()
                   Link(f, "按流水")
                   f.Controls("流水时段开始").Value = New Date(Y, 1, 1)
                   f.Controls("流水时段结束").Value = New Date(Y, 12, 31)
                   ' Over the whole year only the booked slips s(1) and s(2) are listed, in date
                   ' order.
                   f.Controls("btn_流水时段查询").PerformClick()
                   Dim t = Tables("财务中心_Table_按流水")
                   Assert.Equal({s(1), s(2)}, Col(t, "流水号"))
                   Assert.Equal({"102房", "101房"}, Col(t, "房间名称"))
                   Assert.Equal({"李四", "张三"}, Col(t, "付款人"))
                   Assert.Equal({"900", "0"}, Col(t, "合计"))
                   Assert.Equal(Y & "年03月10日", CType(f.Controls("Table_按流水"), WinForm.TableControl).CellText(0, "收费日期"))
                   ' Choosing 支出 leaves only the refund.
                   f.Controls("Comb_jzlx").Value = "支出"
                   f.Controls("btn_流水时段查询").PerformClick()
                   Assert.Equal({"退费"}, Col(t, "操作类型"))
                   f.Controls("流水打印").PerformClick()
                   ' Unlike the other reports, this heading names 全部楼房.
                   Assert.Equal("房屋租赁管理 【全部楼房】", Printed()(0))
                   Assert.Contains("收费按流水统计报表", Printed()(1))
               End Sub)
    End Sub

    <Fact>
    Public Sub A11_ledger_by_room()
        Ui.Run(Sub()
                   Ui.OpenProject()
                   Dim s = Setup()
                   Dim f = Finance()
                   Link(f, "房间流水")
                   f.Controls("房间流水开始").Value = New Date(Y, 1, 1)
                   f.Controls("房间流水结束").Value = New Date(Y, 12, 31)
                   Dim tree As WinForm.TreeView = f.Controls("TreeView_房间流水")
                   ' The tree starts with its root node, 全部房间, selected.
                   Assert.Equal("全部房间", tree.SelectedNode.Text)
                   ' Nodes run building, then floor, then rooms.
                   Assert.Equal({"101房", "102房"}, {tree.Nodes(0).Nodes(0).Nodes(0).Text, tree.Nodes(0).Nodes(0).Nodes(1).Text})
                   ' Selecting a node re-queries. For 101房 only the booked refund s(2) falls in
                   ' the year.
                   tree.SelectedNode = tree.Nodes(0).Nodes(0).Nodes(0)
                   Dim t = Tables("财务中心_Table_房间流水")
                   Assert.Equal({s(2)}, Col(t, "流水号"))
                   Assert.Equal({"张三"}, Col(t, "付款人"))
                   ' The building node lists both booked slips.
                   tree.SelectedNode = tree.Nodes(0)
                   Assert.Equal({s(1), s(2)}, Col(t, "流水号"))
                   ' A floor's rooms come in date order, as the date subtotals need.
                   tree.SelectedNode = tree.Nodes(0).Nodes(0)
                   Assert.Equal({s(1), s(2)}, Col(t, "流水号"))
                   f.Controls("房间流水打印").PerformClick()
                   Assert.Equal("房屋租赁管理 【一号楼】", Printed()(0))
                   Assert.Contains("收费按房间流水统计报表", Printed()(1))
               End Sub)
    End Sub

    <Fact>
    Public Sub A12_side_menu_switches_pages_and_icons()
        Ui.Run(Sub()
                   Ui.OpenProject()
                   Setup()
                   Dim f = Finance()
                   Dim bar As WinForm.TopicBar = f.Controls("TopicBar1")
                   ' The names are in tab order, so the link at index i must select tab i.
                   Dim names = {"统计图", "审核进账", "本月", "按年", "押金", "客户信息统计", "时段", "按流水", "房间流水"}
                   ' Walking backwards means each link is clicked after a different page was
                   ' shown, and each clicked link must take Accept.ico.
                   For i = names.Length - 1 To 0 Step -1
                       Link(f, names(i))
                       Assert.Equal(i, f.Controls("TabControl1").SelectedIndex)
                       Assert.Equal("Accept.ico", bar.Pages("财务中心").Links(names(i)).ImageFile)
                   Next
                   ' The loop ends on 统计图, so only it holds Accept.ico; 审核进账 and 本月 are back on
                   ' their own icons.
                   Assert.Equal({"Accept.ico", "ProtectTables.ico", "1601.ico"}, names.Take(3).Select(Function(n) bar.Pages("财务中心").Links(n).ImageFile).ToArray())
                   ' The side menu is the only way to a page: the pages show no headers to click.
                   Dim tabs = DirectCast(f.BaseForm.Controls.Find("TabControl1", True)(0), SWF.TabControl)
                   Assert.True(tabs.GetTabRect(2).Height <= 1)
               End Sub)
    End Sub

    <Fact>
    Public Sub Prints_refuse_a_placeholder_building()
        Ui.Run(Sub()
                   ' Setup is not run, so no building exists and each page's building choice holds
                   ' only its placeholder.
                   Ui.OpenProject()
                   Dim before = Printer.LastFile
                   Dim f = Finance()
                   ' Each entry is a page link and its print button, joined by "|".
                   For Each page In {"审核进账|btn_审核打印", "时段|时段打印", "房间流水|房间流水打印"}
                       Link(f, page.Split("|"c)(0))
                       Ui.Messages.Clear()
                       f.Controls(page.Split("|"c)(1)).PerformClick()
                       ' The page is passed as the user message, so a failure names which print
                       ' did not refuse.
                       Assert.True(Ui.Said("请选择您要打印表格的楼房!"), page)
                   Next
                   ' LastFile is unchanged, so none of the three prints wrote a file.
                   Assert.Equal(before, Printer.LastFile)
               End Sub)
    End Sub

End Class
