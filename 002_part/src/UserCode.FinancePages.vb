' Holds event handlers for Foxtable forms that build, fill, filter and print finance and settings
' tables. The tab-page handler rebuilds a table's columns with a DataTableBuilder, then clicks
' that page's query button so the new layout is filled with data. The print handlers rely on that
' order: they print whatever those tables currently hold and read the report heading from the
' parameter table. The Formatting handlers and the bill-water page filter read the current row of
' fangwuTable, so their output follows that table's selection. Option Compare Text makes every =
' and Select Case string test here a text comparison rather than a binary one.
Option Compare Text
Imports Foxtable

Partial Public Module UserCode

    '窗体控件的Click事件代码写在此处，修改后需要重新生成解决方案才能生效
    '请不要修改此段代码前后的“内部代码开始”、“内部代码结束”字符，不能改变GUID值
    '------------内部代码开始 AFbSAPLvpgURPvmwl----------------------------------------
    Public Sub AFbSAPLvpgURPvmwl(ByVal e As Foxtable.ControlEventArgs)
        ' Prints the review table for one building. The four combo boxes only supply title and
        ' subtitle text; the rows printed are whatever the table already holds from the last
        ' query.
        Dim Comb_lf As Foxtable.WinForm.ComboBox = e.Form.Controls("Comb_lf")
        Dim Comb_zt As Foxtable.WinForm.ComboBox = e.Form.Controls("Comb_zt")
        Dim Comb_nf As Foxtable.WinForm.ComboBox = e.Form.Controls("Comb_nf")
        Dim Comb_yf As Foxtable.WinForm.ComboBox = e.Form.Controls("Comb_yf")
        ' "请选择楼房" is the placeholder entry meaning no building is chosen, so printing stops here
        ' with a prompt instead of titling the report after the placeholder.
        If Comb_lf.Value = "请选择楼房" Then
            MessageBox.Show("请选择您要打印表格的楼房!", "提示")
        Else
            Dim dt As DataTable = DataTables("parameter")
            With Tables("财务中心_Table_shenhe").PrintInfo
                ' The parameter table must hold a row whose paraCode is 'Heading'; its paraValue
                ' is the report heading, followed by the building in 【】 brackets.
                .Title = dt.Find("paraCode = 'Heading'").Item("paraValue") & " 【" & Comb_lf.Value & "】"
                ' Year and month come from the two combos, so with 2024 and 5 the subtitle starts
                ' "2024年5月 记账审核 - " followed by the status combo's text. The print time is stamped
                ' in yyyy-MM-dd HH:mm:ss form.
                .SubTitle = Comb_nf.Value & "年" & Comb_yf.Value & "月" & " 记账审核" & " - " & Comb_zt.Value & "情况报表 " & "              打印日期 : " & Format(DateTime.Now, "yyyy-MM-dd HH:mm:ss")
                ' [PageNo] and [PageCount] are placeholders that the print engine fills in on each
                ' page.
                .PageFooter = "第[PageNo]页,共[PageCount]页"
                .PageFooterLine = True
                .PaperKind = Printing.PaperKind.A4
                ' FitIntoPage shrinks wide layouts to the A4 page width. The margins that follow
                ' are in the units PrintInfo uses.
                .FitIntoPage = True
                .RightMargin = 8.0R
                .LeftMargin = 8.0R
                .TopMargin = 10.0R
                .BottomMargin = 10.0R
            End With
            Tables("财务中心_Table_shenhe").Print(True, False)
        End If
    End Sub

    '------------内部代码结束 AFbSAPLvpgURPvmwl----------------------------------------

    '表格列的Formatting事件代码写在此处，修改后无需重新生成解决方案即可生效
    '请不要修改此段代码前后的“内部代码开始”、“内部代码结束”字符，不能改变GUID值
    '------------内部代码开始 AtOajUrEBfTqDK0FV----------------------------------------
    Public Sub AtOajUrEBfTqDK0FV(ByVal e As Foxtable.FormattingEventArgs)
        ' Shows the deposit ('押金') price from CostSetting in the formatted cell. The lookup key is
        ' the ID of fangwuTable's current row, not of the row being formatted, so every cell this
        ' handler formats shows the same price until that current row changes.
        Dim t As Table = Tables("CostSetting")
        Dim r As DataRow = t.DataTable.Find("roomID = " & Tables("fangwuTable").Current("ID") & "and freeName = '押金'")
        ' When no matching cost row exists, e.Text keeps its default, so the cell shows its own
        ' value.
        If r IsNot Nothing Then
            e.Text = r.Item("Price")
        End If
    End Sub

    '------------内部代码结束 AtOajUrEBfTqDK0FV----------------------------------------

    '窗体控件的Click事件代码写在此处，修改后需要重新生成解决方案才能生效
    '请不要修改此段代码前后的“内部代码开始”、“内部代码结束”字符，不能改变GUID值
    '------------内部代码开始 AyVwtbZR1Awy2Jylf----------------------------------------
    Public Sub AyVwtbZR1Awy2Jylf(ByVal e As Foxtable.ControlEventArgs)
        ' Fills the clicked combo with the fee names billed by usage ('用量计费') for the chosen
        ' building. The building must be picked first, because the filter needs its ID.
        Dim cbl As Foxtable.WinForm.ComboBox = e.Form.Controls("Comb_选楼房")
        If cbl.Value = "请选择楼房" Then
            MessageBox.Show("请先选择楼房", "提示")
        Else
            ' SelectedItem is taken as a DataRow, so this combo must be bound to rows that carry
            ' an ID column. That ID is matched against lfID in CostSetting.
            Dim dr As DataRow = cbl.SelectedItem
            e.Sender.ComboList = DataTables("CostSetting").GetComboListString("freeName", "lfID =  " & dr.Item("ID") & " And freeType = '用量计费'", "")
        End If
    End Sub

    '------------内部代码结束 AyVwtbZR1Awy2Jylf----------------------------------------

    '窗体控件的Click事件代码写在此处，修改后需要重新生成解决方案才能生效
    '请不要修改此段代码前后的“内部代码开始”、“内部代码结束”字符，不能改变GUID值
    '------------内部代码开始 AXpZfcwlWxdbuutTP----------------------------------------
    Public Sub AXpZfcwlWxdbuutTP(ByVal e As Foxtable.ControlEventArgs)
        ' Dispatches on the text of the newly selected tab page. Each page rebuilds or prepares
        ' its own table and then clicks the page's query button. The layout must exist before the
        ' query runs, because the query fills columns this code defines.
        Select Case e.Sender.SelectedPage.Text
            Case "审核进账"
                ' Each AddDef caption before the underscore acts as a group label, e.g. "记账信息" and
                ' "房屋住户信息". The last two columns, 确认进账 and 打印票据, get no caption.
                Dim 审核builder As New DataTableBuilder("统计")
                With 审核builder
                    .AddDef("流水号", GetType(String), "", "记账信息_流水号")
                    .AddDef("所在楼层", GetType(String), "", "房屋住户信息_所在楼层")
                    .AddDef("房间名称", GetType(String), "", "房屋住户信息_房间名称")
                    .AddDef("当前住户", GetType(String), "", "房屋住户信息_当前住户")
                    .AddDef("联系电话", GetType(String), "", "房屋住户信息_联系电话")
                    .AddDef("记账日期", GetType(Date), "", "记账信息_记账日期")
                    .AddDef("记账类型", GetType(String), "", "记账信息_记账类型")
                    .AddDef("收款方式", GetType(String), "", "记账信息_收款方式")
                    .AddDef("应收合计", GetType(Double), "", "记账信息_应收合计")
                    .AddDef("实收合计", GetType(Double), "", "记账信息_实收合计")
                    .AddDef("欠费", GetType(Double), "", "记账信息_欠费")
                    .AddDef("确认进账", GetType(Boolean))
                    .AddDef("打印票据", GetType(String))
                    ' Build(True) must run before BuildDataSource hands the structure to the
                    ' review table. Replacing the DataSource drops the old columns, so widths and
                    ' merging are set again below.
                    .Build(True)
                    Tables("财务中心_Table_shenhe").DataSource = 审核builder.BuildDataSource
                End With
                With Tables("财务中心_Table_shenhe")
                    ' The width string alternates column name and pixel width.
                    .SetColVisibleWidth("所在楼层|100|房间名称|140|当前住户|100|联系电话|100|流水号|158|记账日期|120|记账类型|80|收款方式|70|应收合计|100|实收合计|100|欠费|100|确认进账|100|打印票据|100")
                    .MergeMode = MergeModeEnum.SameValue
                    .MergeCols.Clear()
                    .MergeCols.Add("所在楼层")
                    ' MergeSort orders rows by floor, so equal floors sit next to each other and
                    ' SameValue merging can join them into one cell.
                    .MergeSort = "所在楼层"
                    .AllowMerge = True
                    .ListMode = True
                    For Each c As Col In .Cols
                        c.TextAlign = TextAlignEnum.MiddleCenter
                    Next
                End With
                Dim Comb_nf As Foxtable.WinForm.ComboBox = e.Form.Controls("Comb_nf")
                Dim Comb_yf As Foxtable.WinForm.ComboBox = e.Form.Controls("Comb_yf")
                ' The month and year default to today, so the query clicked below covers the
                ' current month. The month is set before its list is rebuilt.
                Comb_yf.Value = DateTime.Today.Month
                Comb_nf.Value = DateTime.Today.Year
                Dim i As Integer, monthList As String
                For i = 1 To 12
                    ' monthList starts as Nothing, which concatenates as empty, so the loop yields
                    ' "|1|2|...|12". The Trim below strips the leading pipe, giving "1|2|...|12".
                    monthList += "|" & i
                Next
                monthList = monthList.Trim("|"c)
                Comb_yf.ComboList = monthList
                Dim Comb_lf As Foxtable.WinForm.ComboBox = e.Form.Controls("Comb_lf")
                ' Selecting index 0 only when items exist avoids an out-of-range index on an empty
                ' list. The first item is usually the "请选择楼房" placeholder or the first building.
                If Comb_lf.Items.Count > 0 Then
                    Comb_lf.SelectedIndex = 0
                End If
                Dim btn_chaxun As Foxtable.WinForm.Button = e.Form.Controls("btn_chaxun")
                ' Runs the review query with the defaults just set, so the page opens already
                ' filled.
                btn_chaxun.PerformClick()
                Dim dt As Table = Tables("parameter")
                Dim dr As DataRow = dt.DataTable.Find("paraCode = 'dyz'")
                ' The 'dyz' parameter row is made current before its paraValue2 ComboList is
                ' copied into Comb_dyz. The combo ends up with the same choices as that column.
                dt.Position = dt.FindRow(dr)
                Dim com_dyz As Foxtable.WinForm.ComboBox = e.Form.Controls("Comb_dyz")
                com_dyz.ComboList = dt.Cols("paraValue2").ComboList
            Case "本月情况"
                ' Builds the monthly-summary columns from the distinct (opType, freeName) pairs in
                ' ChargeDetails, so a fee item added there gets its own column the next time this
                ' page opens.
                Dim dt As DataTable = DataTables("ChargeDetails")
                Dim columns As New List(Of String())
                Dim HebingZhi As String
                ' Each element is a two-item array: [0] is opType and [1] is freeName.
                columns = dt.GetValues("opType|freeName")
                Dim FJbuilder As New DataTableBuilder("统计") ' 新建DataTableBuilder对象,dt是数据源表
                With FJbuilder
                    .AddDef("所在楼层", GetType(String)) ' 添加列
                    .AddDef("房间名称", GetType(String)) ' 添加列
                    .AddDef("当前住户", GetType(String))
                    For Each columns_ As String() In columns
                        ' Charge items ("收费") keep their fee name and go under the "收入_" group.
                        ' Any other opType gets a trailing "." and goes under "支出_", so a charge
                        ' and a non-charge item with the same name still get distinct columns. For
                        ' example, "水费" becomes both "水费" and "水费.".
                        If columns_(0) = "收费" Then
                            .AddDef(columns_(1), GetType(Double), "", "收入_" & columns_(1))
                            ' HebingZhi collects "|name|88" for each dynamic column, so it can be
                            ' spliced into the width string below. If ChargeDetails has no rows it
                            ' stays Nothing, and the width string then lists only the fixed
                            ' columns.
                            HebingZhi = HebingZhi & "|" & columns_(1) & "|88"
                        Else
                            .AddDef(columns_(1) & ".", GetType(Double), "", "支出_" & columns_(1))
                            HebingZhi = HebingZhi & "|" & columns_(1) & ".|88"
                        End If
                    Next
                    .AddDef("合计", GetType(Double)) '添加列
                End With
                Dim Table As Foxtable.Table = Tables("财务中心_Table_本月情况")
                Table.DataSource = FJbuilder.BuildDataSource '设置Table的DataSource属性
                ' The dynamic widths sit between 当前住户 and 合计, so the item columns show in the
                ' order GetValues returned them.
                Table.SetColVisibleWidth("所在楼层|120|房间名称|120|当前住户|120" & HebingZhi & "|合计|150")
                For Each c As Col In Table.Cols
                    c.TextAlign = TextAlignEnum.MiddleCenter
                Next
                With Table
                    .MergeMode = MergeModeEnum.SameValue
                    .MergeCols.Clear()
                    .MergeCols.Add("所在楼层")
                    .MergeSort = "所在楼层"
                    .AllowMerge = True
                End With
                Table.ListMode = True
                Dim btn_本月查询 As Foxtable.WinForm.Button = e.Form.Controls("btn_本月查询")
                ' Fills the newly built layout with this month's figures.
                btn_本月查询.PerformClick()
            Case "按年统计"
                Dim Comb_annf As Foxtable.WinForm.ComboBox = e.Form.Controls("Comb_annf")
                ' The yearly page only resets the year to today's and re-runs its query; its table
                ' layout is not rebuilt here.
                Comb_annf.Value = DateTime.Today.Year
                Dim btn_tjsx As Foxtable.WinForm.Button = e.Form.Controls("btn_tjsx")
                btn_tjsx.PerformClick()
            Case "客户"
                Dim btn_khcz As Foxtable.WinForm.Button = e.Form.Controls("btn_客户查询")
                btn_khcz.PerformClick()
            Case "时段"
                ' Same dynamic build as the monthly page, but keyed by building and floor instead
                ' of by resident.
                Dim dt As DataTable = DataTables("ChargeDetails")
                Dim columns As New List(Of String())
                Dim HebingZhi As String
                columns = dt.GetValues("opType|freeName")
                Dim FJbuilder As New DataTableBuilder("统计") ' 新建DataTableBuilder对象,dt是数据源表
                With FJbuilder
                    .AddDef("楼房名称", GetType(String)) ' 添加列
                    .AddDef("所在楼层", GetType(String)) ' 添加列
                    .AddDef("房间名称", GetType(String)) ' 添加列
                    For Each columns_ As String() In columns
                        If columns_(0) = "收费" Then
                            .AddDef(columns_(1), GetType(Double), "", "收入_" & columns_(1))
                            HebingZhi = HebingZhi & "|" & columns_(1) & "|88"
                        Else
                            .AddDef(columns_(1) & ".", GetType(Double), "", "支出_" & columns_(1))
                            HebingZhi = HebingZhi & "|" & columns_(1) & ".|88"
                        End If
                    Next
                    .AddDef("合计", GetType(Double)) '添加列
                End With
                Dim Table As Foxtable.Table = Tables("财务中心_Table_时段")
                Table.DataSource = FJbuilder.BuildDataSource '设置Table的DataSource属性
                ' 楼房名称 is left out of this width string, although the table still merges and sorts
                ' on it below.
                Table.SetColVisibleWidth("所在楼层|120|房间名称|120" & HebingZhi & "|合计|150")
                For Each c As Col In Table.Cols
                    c.TextAlign = TextAlignEnum.MiddleCenter
                Next
                With Table
                    .MergeMode = MergeModeEnum.SameValue
                    .MergeCols.Clear()
                    .MergeCols.Add("楼房名称")
                    .MergeCols.Add("所在楼层")
                    ' Sorting by building and then floor keeps equal values adjacent, so the two
                    ' merge columns group correctly.
                    .MergeSort = "楼房名称,所在楼层"
                    .AllowMerge = True
                    .ListMode = True
                End With
                Dim btn_时段查询 As Foxtable.WinForm.Button = e.Form.Controls("btn_时段查询")
                btn_时段查询.PerformClick()
            Case "按流水"
                ' The per-transaction layout adds columns only for charge ("收费") items, under the
                ' "费用项目_" group. Other opTypes get no column here.
                Dim dt As DataTable = DataTables("ChargeDetails")
                Dim columns As New List(Of String())
                Dim HebingZhi As String
                columns = dt.GetValues("opType|freeName")
                Dim FJbuilder As New DataTableBuilder("统计") ' 新建DataTableBuilder对象,dt是数据源表
                With FJbuilder
                    .AddDef("收费日期", GetType(Date), "", "") ' 添加列
                    .AddDef("流水号", GetType(String), "", "") ' 添加列
                    .AddDef("楼房名称", GetType(String), "", "") ' 添加列
                    .AddDef("房间名称", GetType(String), "", "") ' 添加列
                    .AddDef("收款方式", GetType(String), "", "") ' 添加列
                    .AddDef("付款人", GetType(String), "", "") ' 添加列
                    .AddDef("操作类型", GetType(String), "", "") ' 添加列
                    For Each columns_ As String() In columns
                        If columns_(0) = "收费" Then
                            .AddDef(columns_(1), GetType(Double), "", "费用项目_" & columns_(1))
                            HebingZhi = HebingZhi & "|" & columns_(1) & "|88"
                        End If
                    Next
                    .AddDef("合计", GetType(Double), "", "") '添加列
                End With
                Dim Table As Foxtable.Table = Tables("财务中心_Table_按流水")
                Table.DataSource = FJbuilder.BuildDataSource '设置Table的DataSource属性
                Table.SetColVisibleWidth("收费日期|120|楼房名称|120|房间名称|120|流水号|158|收款方式|80|付款人|80|操作类型|80" & HebingZhi & "|合计|150")
                For Each c As Col In Table.Cols
                    c.TextAlign = TextAlignEnum.MiddleCenter
                Next
                With Table
                    ' Column merge mode is used here instead of SameValue, with rows sorted by
                    ' charge date and then building so those merge columns group.
                    .MergeMode = MergeModeEnum.Column
                    .MergeCols.Clear()
                    .MergeCols.Add("收费日期")
                    .MergeCols.Add("楼房名称")
                    .MergeSort = "收费日期,楼房名称 "
                    .AllowMerge = True
                    .ListMode = True
                End With
                Dim btn_流水时段查询 As Foxtable.WinForm.Button = e.Form.Controls("btn_流水时段查询")
                btn_流水时段查询.PerformClick()
            Case "房间流水"
                ' Same layout as the per-transaction page, with narrower widths: 80 per fee item
                ' and 120 for the total.
                Dim dt As DataTable = DataTables("ChargeDetails")
                Dim columns As New List(Of String())
                Dim HebingZhi As String
                columns = dt.GetValues("opType|freeName")
                Dim FJbuilder As New DataTableBuilder("统计") ' 新建DataTableBuilder对象,dt是数据源表
                With FJbuilder
                    .AddDef("收费日期", GetType(Date), "", "") ' 添加列
                    .AddDef("流水号", GetType(String), "", "") ' 添加列
                    .AddDef("楼房名称", GetType(String), "", "") ' 添加列
                    .AddDef("房间名称", GetType(String), "", "") ' 添加列
                    .AddDef("收款方式", GetType(String), "", "") ' 添加列
                    .AddDef("付款人", GetType(String), "", "") ' 添加列
                    .AddDef("操作类型", GetType(String), "", "") ' 添加列
                    For Each columns_ As String() In columns
                        If columns_(0) = "收费" Then
                            .AddDef(columns_(1), GetType(Double), "", "费用项目_" & columns_(1))
                            HebingZhi = HebingZhi & "|" & columns_(1) & "|80"
                        End If
                    Next
                    .AddDef("合计", GetType(Double), "", "") '添加列
                End With
                Dim Table As Foxtable.Table = Tables("财务中心_Table_房间流水")
                Table.DataSource = FJbuilder.BuildDataSource '设置Table的DataSource属性
                Table.SetColVisibleWidth("收费日期|110|楼房名称|110|房间名称|110|流水号|138|收款方式|80|付款人|80|操作类型|80" & HebingZhi & "|合计|120")
                For Each c As Col In Table.Cols
                    c.TextAlign = TextAlignEnum.MiddleCenter
                Next
                With Table
                    .MergeMode = MergeModeEnum.Column
                    .MergeCols.Clear()
                    .MergeCols.Add("收费日期")
                    .MergeCols.Add("楼房名称")
                    .MergeSort = "收费日期,楼房名称 "
                    .AllowMerge = True
                    .ListMode = True
                End With
                ' Preselects the first entry of Comb_fjlslf before the query runs;
                ' AALoUNICvqlRd4t2S later reads this same combo for the print title.
                Dim cbl As Foxtable.WinForm.ComboBox = e.Form.Controls("Comb_fjlslf")
                If cbl.Items.Count > 0 Then
                    cbl.SelectedIndex = 0
                End If
                Dim btn_房间流水查询 As Foxtable.WinForm.Button = e.Form.Controls("btn_房间流水查询")
                btn_房间流水查询.PerformClick()
        End Select
    End Sub

    '------------内部代码结束 AXpZfcwlWxdbuutTP----------------------------------------

    '表格列的Formatting事件代码写在此处，修改后无需重新生成解决方案即可生效
    '请不要修改此段代码前后的“内部代码开始”、“内部代码结束”字符，不能改变GUID值
    '------------内部代码开始 AatJdzhIKo1h6cv3X----------------------------------------
    Public Sub AatJdzhIKo1h6cv3X(ByVal e As Foxtable.FormattingEventArgs)
        ' Shows the raw value as the cell text, overriding any display format the column would
        ' otherwise apply.
        e.Text = e.Value
    End Sub

    '------------内部代码结束 AatJdzhIKo1h6cv3X----------------------------------------

    '窗体控件的ValueChanged事件代码写在此处，修改后需要重新生成解决方案才能生效
    '请不要修改此段代码前后的“内部代码开始”、“内部代码结束”字符，不能改变GUID值
    '------------内部代码开始 AbR07k8vqHnoSmlE4----------------------------------------
    Public Sub AbR07k8vqHnoSmlE4(ByVal e As Foxtable.ControlEventArgs)
        ' Switches the print-settings table between contract settings and receipt settings by
        ' paraType. The receipt view also shows paraValue2. Any other value leaves the filter and
        ' columns as they were.
        Dim t As Table = Tables("基础设置_dayinTable")
        Select Case e.Sender.Value
            Case "合同打印设置"
                t.Filter = "paraType = '合同打印'"
                t.SetColVisibleWidth("paraName|158|paraValue|278")
            Case "收费单打印设置"
                t.Filter = "paraType = '票据打印'"
                t.SetColVisibleWidth("paraName|158|paraValue|280|paraValue2|200")
        End Select
        t = Nothing
    End Sub

    '------------内部代码结束 AbR07k8vqHnoSmlE4----------------------------------------

    '窗体控件的ValueChanged事件代码写在此处，修改后需要重新生成解决方案才能生效
    '请不要修改此段代码前后的“内部代码开始”、“内部代码结束”字符，不能改变GUID值
    '------------内部代码开始 ArpC67sbe8biEHqLX----------------------------------------
    Public Sub ArpC67sbe8biEHqLX(ByVal e As Foxtable.ControlEventArgs)
        ' Clamps the control to the range 0..30, e.g. 45 becomes 30 and -2 becomes 0. A value
        ' already in range passes through untouched, so setting the clamped value ends the
        ' correction.
        If e.Sender.Value < 0 Then
            e.Sender.Value = 0
        ElseIf e.Sender.Value > 30 Then
            e.Sender.Value = 30
        End If
    End Sub

    '------------内部代码结束 ArpC67sbe8biEHqLX----------------------------------------

    '窗体控件的Click事件代码写在此处，修改后需要重新生成解决方案才能生效
    '请不要修改此段代码前后的“内部代码开始”、“内部代码结束”字符，不能改变GUID值
    '------------内部代码开始 Awno4aP44ypsi8l1Y----------------------------------------
    Public Sub Awno4aP44ypsi8l1Y(ByVal e As Foxtable.ControlEventArgs)
        ' Sends the page currently loaded in WebBrowser1 straight to the printer.
        Dim wb As Foxtable.WinForm.WebBrowser = e.Form.Controls("WebBrowser1")
        wb.Print() '立刻打印
    End Sub

    '------------内部代码结束 Awno4aP44ypsi8l1Y----------------------------------------

    '表格列的Formatting事件代码写在此处，修改后无需重新生成解决方案即可生效
    '请不要修改此段代码前后的“内部代码开始”、“内部代码结束”字符，不能改变GUID值
    '------------内部代码开始 ATXNWz1TJCMhFjIJX----------------------------------------
    Public Sub ATXNWz1TJCMhFjIJX(ByVal e As Foxtable.FormattingEventArgs)
        ' Same deposit lookup as AtOajUrEBfTqDK0FV: it is keyed on fangwuTable's current row, and
        ' the text is left unchanged when no '押金' row exists.
        Dim t As Table = Tables("CostSetting")
        Dim r As DataRow = t.DataTable.Find("roomID = " & Tables("fangwuTable").Current("ID") & "and freeName = '押金'")
        If r IsNot Nothing Then
            e.Text = r.Item("Price")
        End If
    End Sub

    '------------内部代码结束 ATXNWz1TJCMhFjIJX----------------------------------------

    '窗体控件的SelectedPageChanged事件代码写在此处，修改后需要重新生成解决方案才能生效
    '请不要修改此段代码前后的“内部代码开始”、“内部代码结束”字符，不能改变GUID值
    '------------内部代码开始 AOemdELRpRUzp3ZLk----------------------------------------
    Public Sub AOemdELRpRUzp3ZLk(ByVal e As Foxtable.ControlEventArgs)
        ' The meter-reading filter is applied only when the "水电表底" page becomes selected. It shows
        ' readings for fangwuTable's current room, newest addDate first.
        Select Case e.Sender.SelectedPage.Text
            Case "水电表底"
                With Tables("合同管理_Table_biaodi")
                    .Filter = "roomID = " & Tables("fangwuTable").Current("ID")
                    .Sort = "addDate DESC"
                End With
        End Select
    End Sub

    '------------内部代码结束 AOemdELRpRUzp3ZLk----------------------------------------

    '窗体控件的Click事件代码写在此处，修改后需要重新生成解决方案才能生效
    '请不要修改此段代码前后的“内部代码开始”、“内部代码结束”字符，不能改变GUID值
    '------------内部代码开始 AALoUNICvqlRd4t2S----------------------------------------
    Public Sub AALoUNICvqlRd4t2S(ByVal e As Foxtable.ControlEventArgs)
        ' The local name Comb_sdlf reads the Comb_fjlslf control, the same building combo the 房间流水
        ' page fills and preselects.
        Dim Comb_sdlf As Foxtable.WinForm.ComboBox = e.Form.Controls("Comb_fjlslf")
        Dim 房间流水开始 As Foxtable.WinForm.DateTimePicker = e.Form.Controls("房间流水开始")
        Dim 房间流水结束 As Foxtable.WinForm.DateTimePicker = e.Form.Controls("房间流水结束")
        ' The placeholder check blocks printing when no building is chosen, as in the review
        ' print.
        If Comb_sdlf.Value = "请选择楼房" Then
            MessageBox.Show("请选择您要打印表格的楼房!", "提示")
        Else
            Dim dt As DataTable = DataTables("parameter")
            With Tables("财务中心_Table_房间流水").PrintInfo
                .Title = dt.Find("paraCode = 'Heading'").Item("paraValue") & " 【" & Comb_sdlf.Value & "】"
                ' The start and end pickers are concatenated using their default date-to-text
                ' conversion, giving "start至end" before the report name.
                .SubTitle = 房间流水开始.Value & "至" & 房间流水结束.Value & " 收费按房间流水统计报表" & "              打印日期 : " & Format(DateTime.Now, "yyyy-MM-dd HH:mm:ss")
                .PageFooter = "第[PageNo]页,共[PageCount]页"
                .PageFooterLine = True
                .PaperKind = Printing.PaperKind.A4
                .FitIntoPage = True
                .RightMargin = 8.0R
                .LeftMargin = 8.0R
                .TopMargin = 10.0R
                .BottomMargin = 10.0R
            End With
            ' Prints the room-flow table exactly as the last 房间流水 query left it.
            Tables("财务中心_Table_房间流水").Print(True, False)
        End If
    End Sub

    '------------内部代码结束 AALoUNICvqlRd4t2S----------------------------------------

    '窗体控件的Click事件代码写在此处，修改后需要重新生成解决方案才能生效
    '请不要修改此段代码前后的“内部代码开始”、“内部代码结束”字符，不能改变GUID值
    '------------内部代码开始 AZFRXeSX9ooPHl17p----------------------------------------
    Public Sub AZFRXeSX9ooPHl17p(ByVal e As Foxtable.ControlEventArgs)
        '新建PrintDoc对象
        Dim doc As PrintDoc
        ' Builds a print document from the whole form through the form's own GernatePrintDoc
        ' method and opens it in preview rather than printing directly.
        doc = e.Form.GernatePrintDoc()
        doc.Preview()
    End Sub

    '------------内部代码结束 AZFRXeSX9ooPHl17p----------------------------------------

    '表格的BeforeGetImage事件代码写在此处，修改后无需重新生成解决方案即可生效
    '请不要修改此段代码前后的“内部代码开始”、“内部代码结束”字符，不能改变GUID值
    '------------内部代码开始 AfkSaNiYhVXKWdMqN----------------------------------------
    Public Sub AfkSaNiYhVXKWdMqN(ByVal e As Foxtable.BeforeGetImageEventArgs)
    End Sub

    '------------内部代码结束 AfkSaNiYhVXKWdMqN----------------------------------------


    '由于生成解决方案时窗体或报表发生了改变，所以需要重新生成解决方案后才能得到
    '最新的控件对象，然后才能为控件的默认Click或AfterSelect事件自动生成代码
End Module
