' Event handlers for this project's forms that validate and save meter readings, build income
' charts, reset the whole system, unlock the screen and open or refresh related forms. Most of
' them read the shared DataTables and Tables collections, add or change rows, save, and then click
' a form's refresh button so that form reacts to the stored data. Several handlers set the global
' MainTable before opening a form. Some save or reject pending changes on shared tables, so the
' order of these calls decides which table a form opens on and which edits survive. Option Compare
' Text makes string comparisons with = ignore letter case.
Option Compare Text
Imports System
Imports System.Data
Imports System.Math
Imports Foxtable
Imports Foxtable.Event
Imports System.Drawing
Imports System.Windows.Forms
Imports Microsoft.VisualBasic.DateAndTime
Imports C1.Win.C1Command

Partial Public Module UserCode

#Region "自动生成,请勿修改"

    '抄表
    Public Sub AlSpl2b1xgB9hApm9(ByVal e As Foxtable.ControlEventArgs)
        Dim yibiaoTable As Foxtable.DataTable = DataTables("yibiao") '抄表记录表
        Dim CostSettingTable As Foxtable.DataTable = DataTables("CostSetting")  '定额设置表
        Dim faceTable As Foxtable.DataTable = DataTables("水电抄表_chaobiaoTable")  '抄表界面表
        ' Only an empty interface table stops here. If it has rows but none is ticked (xuan = 1),
        ' both loops below run zero times.
        If faceTable.DataRows.Count = 0 Then
            MessageBox.Show("当前没选择任何数据!")
            Exit Sub
        End If
        Dim row2 As Foxtable.DataRow, date3 As Date
        ' The first ticked row that fails a check shows a message and ends the handler, so nothing
        ' is written unless every ticked row passes.
        For Each row2 In faceTable.Select("xuan = 1")
            date3 = row2.Item("riqi")
            ' A reading with no earlier record for the same room and fee is refused only when it
            ' is dated in the current month. For example, in March a first reading dated March is
            ' rejected, while one dated February is accepted as the base reading. Quotes in the
            ' fee name are doubled so the filter string stays valid.
            If yibiaoTable.Find("roomID = " & row2.Item("roomID") & "and freeName = '" & Replace(row2.Item("freeName"), "'", "''") & "'") Is Nothing And date3.Month = Date.Today.Month And date3.Year = Date.Today.Year Then
                MessageBox.Show(row2.Item("roomName") & "  未录入表底读数!请先录入表底读数!" & vbCrLf & "操作步骤:" & vbCrLf & "1.将抄表日期设置未本月之前任何月份:" & vbCrLf & "2.录入表底读数,点击保存即可!")
                Exit Sub
            End If
            If row2.IsNull("dushu") Then
                MessageBox.Show(row2.Item("roomName") & "  未录入本月读数!请输入数值!")
                Exit Sub
            End If
            ' A reading equal to the previous one passes; only a drop is refused.
            If row2.Item("dushu") < row2.Item("preDushu") Then
                MessageBox.Show(row2.Item("roomName") & "  的本月读数小于上月读数!请重新输入数值!")
                Exit Sub
            End If
            ' Only year and month are compared, so any day later in the current month is still
            ' accepted.
            If date3.Year > Date.Today.Year Or (date3.Year = Date.Today.Year And date3.Month > Date.Today.Month) Then
                MessageBox.Show(row2.Item("roomName") & "  的抄表日期似乎大于当前日期!请重新输入数值!")
                Exit Sub
            End If
        Next

        Dim result As DialogResult, row As Foxtable.DataRow
        result = MessageBox.Show("您确认保持抄表数据吗?", "提示", MessageBoxButtons.YesNo, MessageBoxIcon.Question)
        If result = DialogResult.Yes Then
            ' One new record is added per ticked row, and a single Save after the loop stores them
            ' all together.
            For Each row2 In faceTable.Select("xuan = 1")
                row = yibiaoTable.AddNew()
                ' The ID is copied from the table's auto-number column.
                row.Item("ID") = row.Item("_Identify")
                row.Item("roomID") = row2.Item("roomID")
                row.Item("freeID") = row2.Item("freeID")
                row.Item("ybName") = row2.Item("ybName")
                row.Item("freeName") = row2.Item("freeName")
                row.Item("freeType") = row2.Item("freeType")
                row.Item("lfID") = row2.Item("lfID")
                row.Item("Price") = row2.Item("Price")
                row.Item("dushu") = row2.Item("dushu")
                row.Item("addDate") = row2.Item("riqi")
            Next
            yibiaoTable.Save()
            MessageBox.Show("抄表成功!")
            ' Clicking btn_sx runs that button's own handler, so the form reacts to the records
            ' just saved.
            Dim btn As WinForm.Button = e.Form.Controls("btn_sx")
            btn.PerformClick()
        Else
            MessageBox.Show("未保持抄表数据!", "提示")
        End If


    End Sub

    '财务中心    审核解除
    Public Sub A7jFAeNuluvouHvu8(ByVal e As Foxtable.ControlEventArgs)
        Dim shenheTable As Foxtable.Table = Tables("财务中心_Table_shenhe")
        ' Moves the review table's current row back by one, then clicks 填数据 so its handler works
        ' on the row that is now current.
        shenheTable.Position = shenheTable.Position - 1
        shenheTable = Nothing
        Dim btn As WinForm.Button = e.Form.Controls("填数据")
        btn.PerformClick()

    End Sub

    '重置数据
    Public Sub Ayf8pbxYiMr2d60oG(ByVal e As Foxtable.ControlEventArgs)
        Dim result As DialogResult = MessageBox.Show("您确认初始化系统吗 , 请谨慎操作!" & vbCrLf & "如果确实要初始化 , 请先做好系统备份 ?", "提示", MessageBoxButtons.YesNo, MessageBoxIcon.Warning)
        If result = DialogResult.Yes Then
            '先备份
            Syscmd.Project.Backup()
            '遍历数据表对象
            For Each table As Foxtable.DataTable In DataTables
                '只有允许初始化的表才进行处理
                If table.AllowInitialize Then
                    '清除所有数据，立即保存
                    table.DataRows.Clear(True)
                End If
            Next
            '压缩文件
            Syscmd.Project.Compact(False)
            ' MainTable is switched to a display table before the form closes and the project
            ' reopens from ProjectFile, so the user logs in again against the emptied tables.
            MainTable = Tables("初始化展示")
            e.Form.Close()
            MessageBox.Show("系统初始化完成,将要重新登录系统", "提示")
            Syscmd.Project.Open(ProjectFile)
        Else
            e.Form.Close()
        End If
    End Sub

    '换列格式的方法
    Public Sub Adw7YQGxuJNFnbUaK(ByVal e As Foxtable.FormattingEventArgs)
        ' Shows a date as year, zero-padded month and zero-padded day, each followed by its
        ' Chinese unit character.
        e.Text = Format(e.Value, "yyyy年MM月dd日")
    End Sub

    '财务中心   统计图表
    Public Sub AfJaXUOKEE0VnNbPx(ByVal e As Foxtable.ControlEventArgs)
        '创建目标分组表 日期 收入 支出
        Dim builder As New DataTableBuilder("统计")
        ' Defines an in-memory table with a text month label and three numeric columns, which
        ' becomes the chart's data source below.
        With builder
            .AddDef("日期", GetType(String))
            .AddDef("收入", GetType(Double))
            .AddDef("支出", GetType(Double))
            .AddDef("利润", GetType(Double))
            .Build(True)
        End With

        Dim waterfeeTable As Foxtable.Table = Tables("Waterfee")
        Dim chartTable As Foxtable.Table = Tables("财务中心_Table_统计图")

        '设置统计图的数据源
        chartTable.DataSource = builder.BuildDataSource()

        Dim row As Foxtable.Row
        ' One row is added per month of the current year, and each month runs from day 1 to
        ' Date.DaysInMonth, so February ends on day 28 or 29.
        For i As Integer = 1 To 12
            row = chartTable.AddNew()
            row("日期") = CStr(i) & "月"
            Dim from As Date = New Date(Date.Today.Year, i, 1)
            Dim monthEnd As Date = New Date(Date.Today.Year, i, Date.DaysInMonth(Date.Today.Year, i))
            ' Sums paid for charge rows with Houston = 1, with the month bounds written into the
            ' filter as date literals between # marks; the next line does the same for refund rows
            ' and negates the sum.
            row("收入") = waterfeeTable.DataTable.Compute("sum(paid)", "opType = '收费' and Houston = 1 and payDate >= #" & from & "# and payDate <= #" & monthEnd & "#")
            row("支出") = -waterfeeTable.DataTable.Compute("sum(paid)", "opType = '退费' and Houston = 1 and payDate >= #" & from & "# and payDate <= #" & monthEnd & "#")
            row("利润") = row("收入") - row("支出")
        Next

        '设置图表的显示类型
        Dim chart As Foxtable.WinForm.Chart = e.Form.Controls("Chart1")
        ' In the loop below, every column except 日期 becomes a series with 日期 as X. The three
        ' numeric columns therefore give three bars per month, which is why the cluster width is
        ' set further down.
        chart.ChartType = Foxtable.ChartTypeEnum.Bar
        ''设置图表的数据源为外部源，只针对窗口设置，网页版设置无效
        chart.DataSource = "财务中心_Table_统计图"

        '清空系列对象
        chart.SeriesList.Clear()

        Dim item1 As Foxtable.WinForm.ChartSeries
        '循环所有列
        For Each col1 As Foxtable.Col In chartTable.Cols
            '不处理日期列
            If col1.Name <> "日期" Then
                '添加系列
                item1 = chart.SeriesList.Add()
                '设置系列的标题
                item1.Text = col1.Name
                '设置系列的X值
                item1.X.DataField = "日期"
                '设置系列的Y值
                item1.Y.DataField = col1.Name
                '设置标签显示的文字
                item1.DataLabelText = "{#YVAL}"
            End If
        Next

        chart.VisualEffect = True

        chart.LegendVisible = True
        chart.LegendCompass = Foxtable.CompassEnum.East

        '柱状图要设置柱子宽度，因为一个日期有3个柱子，宽度默认值会太宽
        chart.BarClusterWidth = 80
        ' The header takes the current year, the same year the monthly rows were computed for.
        chart.HeaderText = Date.Today.Year & "各月份收支利润统计图 【只统计已进账的费用】"
        Dim font As Font = New Font("微软雅黑", 14)
        chart.HeaderFont = font
    End Sub

    '招租续租  续租
    Public Sub AZKEaCOKOadUMRtSM(ByVal e As Foxtable.ControlEventArgs)
        ' MainTable is set before the finance form opens, and its first tab is selected only after
        ' opening, through the control reached via Forms("财务中心").
        MainTable = Tables("Waterfee")
        Forms("财务中心").Open()

        Dim TabControl1 As WinForm.TabControl = Forms("财务中心").Controls("TabControl1")
        TabControl1.SelectedIndex = 0
    End Sub

    '停用
    Public Sub AEmSeM1u807LNsFzP(ByVal e As Foxtable.ControlEventArgs)
        ' Both settings tables are saved before the 基础设置 form is refreshed, so its refresh sees
        ' stored data; the refresh is skipped when that form isn't open.
        DataTables("fangwuTable").Save()
        DataTables("CostSetting").Save()
        If Forms("基础设置").Opened Then
            Dim btn As WinForm.Button = Forms("基础设置").Controls("btn_sx")
            btn.PerformClick()
        End If
        e.Form.Close()
    End Sub

    Public Sub AogH9KtcHRRmlEM3D(ByVal e As Foxtable.ControlEventArgs)

        ' Margins go on the form's page before the print document is generated, so the preview
        ' uses zero side margins and 20 at top and bottom.
        e.Form.Page.LeftMargin = 0
        e.Form.Page.RightMargin = 0
        e.Form.Page.TopMargin = 20
        e.Form.Page.BottomMargin = 20
        '生成打印对象，这个对象可以存储到窗体的PrintDoc公共变量。供其他脚本使用
        Dim doc As PrintDoc = e.Form.GernatePrintDoc()
        '打印预览
        doc.Preview()
    End Sub

    '租客信息表 ；房间信息表单击事件
    Public Sub ASzIQ6ERXAGi2O0Bv(ByVal e As Foxtable.ControlEventArgs)
        ' With no current row in the clicked control, nothing happens.
        If e.Sender.Current Is Nothing Then
        Else
            e.Form.Controls("btn_sx").Text = "修改房间"
            Forms("编辑房间").Open()
        End If
    End Sub

    Public Sub AryUCGNYSoGZoAENK(ByVal e As Foxtable.ControlEventArgs)
        ' Always shows the error, whatever the state of the form; no card is read.
        MessageBox.Show("未安装优服身份证读卡器!", "提示", MessageBoxButtons.OK, MessageBoxIcon.Error)
    End Sub

    '锁屏
    Public Sub ALOOMjBQO8DQM8AHb(ByVal e As Foxtable.ControlEventArgs)
        Dim table As Foxtable.DataTable = DataTables("用户行为记录")
        ' The lock password is the 行为属性 value of the 用户行为记录 row named 锁屏密码. Without that row, the
        ' unlock click does nothing.
        Dim row As Foxtable.DataRow = table.Find("行为名称 = '锁屏密码'")
        If row Is Nothing Then
            Exit Sub
        End If

        ' On a match, the Top and 日常管理 forms reopen with fangwuTable as MainTable, the ribbon
        ' ConfigBar is enabled again, and the lock form closes. A wrong entry clears the text box.
        If row.Item("行为属性") = e.Form.Controls("TextBox1").Text Then
            Forms("Top").Open()
            MainTable = Tables("fangwuTable")
            Forms("日常管理").Open()
            CType(ConfigBar, Foxtable.RibbonMenu.RibbonItem).Enabled = True
            e.Form.Close()
        Else
            MessageBox.Show("密码错误,请重新输入!", "提示")
            e.Form.Controls("TextBox1").Text = ""
        End If

    End Sub

    '费用列的显示/隐藏
    Public Sub Aahaofh27g2Nsc8y5(ByVal e As Foxtable.ControlEventArgs)
        If e.Sender.Checked = True Then
            ' Takes name|width pairs. When checked, it shows the full column set at narrower
            ' widths; when unchecked, it shows five columns, four of them at width 130.
            Tables("基础设置_FreeTable").SetColVisibleWidth("selected|40|freeName|80|Price|90|Unit|80|freeType|80|ybName|80|chargeCycle|70|senior|60|sortID|40|OKfree|30")
        Else
            Tables("基础设置_FreeTable").SetColVisibleWidth("selected|40|freeName|130|Price|130|Unit|130|freeType|130|OKfree|30")
        End If
    End Sub

    Public Sub AzRV4aVW6ZyeXdC63(ByVal e As Foxtable.ControlEventArgs)
        ' Stops with a message when the device table has no current row, so Delete below always
        ' has a row to act on.
        If Tables("shebei").Current Is Nothing Then
            MessageBox.Show("未选中任何数据!", "提示")
            Exit Sub
        End If

        Dim result As DialogResult = MessageBox.Show("您确认要删除该设备吗? 删除后数据不可恢复,请谨慎操作!", "提示", MessageBoxButtons.YesNo, MessageBoxIcon.Error)
        If result = DialogResult.Yes Then
            Tables("shebei").Current.Delete()
            MessageBox.Show("删除成功!", "提示")
        End If


    End Sub

    Public Sub AQPcdKdFhdyo9evu3(ByVal e As Foxtable.FormEventArgs)
        ' The visible table is filtered to the password row. The stored lock delay, in
        ' milliseconds, is then mapped back to the combo's text, for example 60000 to 1 minute and
        ' 0 to never locking. Any other value leaves the combo unchanged.
        Tables("用户行为记录").Filter = "行为名称 = '锁屏密码'"

        Dim row As Foxtable.DataRow = DataTables("用户行为记录").Find("行为名称 = '锁屏时间'")
        Select Case row.Item("行为属性")
            Case 60000
                e.Form.Controls("ComboBox1").Value = "1 分钟"
            Case 180000
                e.Form.Controls("ComboBox1").Value = "3 分钟"
            Case 300000
                e.Form.Controls("ComboBox1").Value = "5 分钟"
            Case 600000
                e.Form.Controls("ComboBox1").Value = "10分钟"
            Case 0
                e.Form.Controls("ComboBox1").Value = "永不锁屏"
        End Select
    End Sub

    Public Sub AFmFhv1bzc0zVX44T(ByVal e As Foxtable.FormEventArgs)
        ' On close, the filter is cleared and unsaved edits to 用户行为记录 are discarded, so only
        ' changes saved by the form's buttons persist.
        Tables("用户行为记录").Filter = ""
        DataTables("用户行为记录").RejectChanges()
    End Sub

    '财务中心   查看 (双击水电费表的行)
    Public Sub AfUa3plMx0ewbmYFp(ByVal e As Foxtable.ControlEventArgs)
        MainTable = Tables("Waterfee")
        Forms("财务中心").Open()

        Dim Comb_byyf As WinForm.ComboBox = Forms("财务中心").Controls("Comb_byyf")
        Dim Comb_bynf As WinForm.ComboBox = Forms("财务中心").Controls("Comb_bynf")
        Dim Comb_bylf As WinForm.ComboBox = Forms("财务中心").Controls("Comb_bylf")
        Dim m As Integer = 1
        Dim monthList As String
        Dim k As Integer
        ' This builds two-digit months up to the current month, for example 01|02|03 in March.
        ' The value below uses the same format so it matches a list entry.
        For k = m To Date.Today.Month
            monthList = monthList & "|" & Format(k, "00")
        Next k
        ' monthList starts as Nothing, which VB concatenation treats as empty, so the loop gives
        ' "|01|02|03" and Trim("|") removes the leading separator.
        Comb_byyf.ComboList = monthList.Trim("|")
        ' The first entry is selected only when the list has items, so no out-of-range index is
        ' set.
        If Comb_bylf.Items.Count > 0 Then
            Comb_bylf.SelectedIndex = 0
        End If
        Comb_bynf.Value = Date.Today.Year
        Comb_byyf.Value = Format(Date.Today.Month, "00")

        Dim TabControl1 As WinForm.TabControl = Forms("财务中心").Controls("TabControl1")
        ' Opens on the third tab, where the year and month combos set above apply.
        TabControl1.SelectedIndex = 2
    End Sub

    Public Sub AzJnXv6DxM1XYjKaU(ByVal e As Foxtable.ControlEventArgs)
        ' The load handler filters this table to the 锁屏密码 row, so that row is the one overwritten
        ' with 888 and saved at once.
        Tables("用户行为记录").Current.Item("行为属性") = "888"
        DataTables("用户行为记录").Save()
        MessageBox.Show("已将密码重置为:888", "提示")
        e.Form.Close()
    End Sub

    Public Sub A2QDLARIWGiyACFuS(ByVal e As Foxtable.ControlEventArgs)
        DataTables("parameter").Save()
        MessageBox.Show("保存成功!", "提示")
    End Sub

    Public Sub A5LkPNEXkPPfqytkS(ByVal e As Foxtable.FormattingEventArgs)
        e.Text = Format(e.Value, "yyyy年MM月dd日")
    End Sub

    '按费用汇总收入比例
    Public Sub Awzv6rHJbwjwLBByv(ByVal e As Foxtable.ControlEventArgs)

        Dim builder As New GroupTableBuilder("统计", DataTables("ChargeDetails"))  '合计
        ' Covers January 1 to December 31 of the current year and only rows with Houston = 1. It
        ' groups by fee name and totals xiaoji.
        builder.Filter = "addDate >= #" & New Date(Date.Today.Year, 1, 1) & "# and addDate <= #" & New Date(Date.Today.Year, 12, Date.DaysInMonth(Date.Today.Year, 12)) & "# and Houston = 1"
        builder.Groups.AddDef("freeName", "费用名称")
        builder.Totals.AddDef("xiaoji", False)
        builder.Build()

        Dim table As Foxtable.Table = Tables("统计")
        ' The grand total is the denominator for each slice's percentage. For example, a fee of
        ' 250 out of 1000 is labelled 25%, rounded to two decimals.
        Dim heji As Double = table.Compute("Sum(xiaoji)")

        Dim chart As Foxtable.WinForm.Chart = Forms("财务中心").Controls("Chart1")
        '清空系列对象
        chart.SeriesList.Clear()
        chart.ChartType = Foxtable.ChartTypeEnum.Pie
        '添加系列
        Dim chartSeries As Foxtable.WinForm.ChartSeries
        ' Each fee becomes a single-point series, so it draws as its own pie slice, and its legend
        ' entry shows the name with the amount.
        For Each row As Foxtable.Row In table.Rows
            chartSeries = chart.SeriesList.Add()
            chartSeries.Length = 1
            '设置系列的标题
            chartSeries.Text = row.Item("费用名称") & "(" & row.Item("xiaoji") & ")"
            '设置系列的Y值
            chartSeries.Y(0) = row.Item("xiaoji")
            '设置标签显示的文字
            chartSeries.DataLabelText = Round((row.Item("xiaoji") * 100) / heji, 2) & "%"
        Next

        chart.LegendVisible = True
        chart.LegendCompass = Foxtable.CompassEnum.South
        chart.HeaderText = Date.Today.Year & "年各费用收入占比情况 【只统计已进账的费用】"

    End Sub

    '关闭过滤
    Public Sub A5Tti3QcTqW9vxn7o(ByVal e As Foxtable.FormEventArgs)
        ' While 房间管理 is open, pending edits are kept. Otherwise, unsaved RentManagement and
        ' customerInfo changes are dropped when this form closes.
        If Forms("房间管理").Opened Then
            Exit Sub
        End If
        DataTables("RentManagement").RejectChanges()
        DataTables("customerInfo").RejectChanges()

    End Sub

    Public Sub Aaout5mkEKIPhrYm2(ByVal e As Foxtable.ControlEventArgs)
        e.Form.Close()
    End Sub

    Public Sub APGCeDTdTdpX6llpr(ByVal e As Foxtable.ControlEventArgs)
        Forms("新增楼房").Open()
    End Sub

#End Region

End Module
