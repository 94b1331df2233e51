' Event handlers for several Foxtable forms, working on shared project tables such as fangwuTable,
' Waterfee and yibiao and on grids reached through Tables. One handler fills a room list view from
' a tree selection, and another fills a topic-bar dashboard with payment sums for today, this
' month and the year so far. Others switch tab pages, build a year list for a combo, or save data,
' and one builds two in-memory grids for meter reading entry and monthly totals. Many handlers do
' not refresh controls themselves: they call PerformClick on buttons such as "填数据" or "btn_sx" so
' that those buttons' handlers run, which ties these handlers to the named controls existing on
' the form.
Option Compare Text

Imports Foxtable
Imports Foxtable.Util

Partial Public Module UserCode

    ''' <summary>
    ''' Fills the list view from the tree's selected node. A level 1 node's Name is matched against
    ''' fuID and a level 2 node's Name against ID; both are joined into the filter unquoted, so the
    ''' Name must be numeric text. At level 0, rows stays the empty list, so the view is only
    ''' cleared. Each selected row then becomes a group, and its child rooms are listed under that
    ''' group.
    ''' </summary>
    Public Sub AIFNQvR6IodtpDBr4(ByVal e As Foxtable.ControlEventArgs)
        Dim lvw As Foxtable.WinForm.ListView = e.Form.Controls("fwLvw")
        Dim trv As Foxtable.WinForm.TreeView = e.Form.Controls("fwTree")
        Dim dt, lvwDt As Foxtable.DataTable
        Dim gp As Foxtable.WinForm.ListViewGroup
        Dim r, lvwRw As Foxtable.DataRow
        Dim sc As String
        Dim rows, lvwRows As New List(Of Foxtable.DataRow)
        Dim lvwRow As Foxtable.WinForm.ListViewRow
        dt = DataTables("fangwuTable")
        lvwDt = DataTables("fangwuTable")
        Select Case trv.SelectedNode.Level
            Case 0
            Case 1
                rows = dt.Select("[fuID] = " & trv.SelectedNode.Name)
            Case 2
                rows = dt.Select("[ID] = " & trv.SelectedNode.Name)
        End Select


        ' Groups and rows are cleared first so that repeated selections do not pile up entries
        ' from earlier nodes.
        lvw.Groups.Clear()
        lvw.Rows.Clear()
        '设置为大图标视图模式
        lvw.View = System.Windows.Forms.View.LargeIcon
        '停止重绘
        lvw.StopRedraw()

        ' Group Name and Text are both fwName, because the second loop attaches each room to its
        ' group by the parent's fwName.
        For Each lvwRw In rows
            gp = lvw.Groups.Add()
            gp.Name = lvwRw("fwName")
            gp.Text = lvwRw("fwName")

        Next

        For Each r In rows

            ' Children come from the same table: rows whose fuID equals the parent row's ID and
            ' whose usingState is 1.
            lvwRows = lvwDt.Select("[fuID] = " & r("ID") & "and [usingState] = 1")
            For Each lvwRw In lvwRows
                sc = lvwRw("roompic")
                ' The image key is roompic, with "wz" appended unless rentalState is "1"; for
                ' example, roompic "a" with rentalState 0 gives key "awz", loaded from "awz.ico".
                sc = IIf(lvwRw("rentalState") = "1", sc, sc & "wz")
                lvw.Images.AddLargeImage(sc, sc & ".ico")
                lvwRow = lvw.Rows.Add()
                lvwRow.ImageKey = sc
                lvwRow.Name = lvwRw("ID")
                lvwRow.Text = lvwRw("fwName")
                lvwRow.Group = r("fwName")
                ' The whole DataRow is kept in Tag, so the record can be reached from the list row
                ' without another lookup.
                lvwRow.Tag = lvwRw
            Next
        Next

        '重新启用重绘
        lvw.ResumeRedraw()
    End Sub

    ''' <summary>
    ''' Moves "财务中心_Table_shenhe" back one record, then clicks "填数据" so that button's handler runs
    ''' against the new position.
    ''' </summary>
    Public Sub ApMRIOi7TQA0onhVE(ByVal e As Foxtable.ControlEventArgs)
        Dim tb As Foxtable.Table
        Dim bt As Foxtable.WinForm.Button
        tb = Tables("财务中心_Table_shenhe")
        tb.Position = tb.Position - 1
        tb = Nothing
        bt = e.Form.Controls("填数据")

        bt.PerformClick()
    End Sub

    ''' <summary>
    ''' On form load, clicks "填数据" to fill the form. When the "房间管理" form is open, it also hides the
    ''' previous and next buttons, so the record cannot be changed from here.
    ''' </summary>
    Public Sub A7AKzY7k2R1kBOsHT(ByVal e As Foxtable.FormEventArgs)
        Dim bt As Foxtable.WinForm.Button
        bt = e.Form.Controls("填数据")
        bt.PerformClick()
        If Forms.Item("房间管理").Opened Then
            e.Form.Controls("上一条").Visible = False
            e.Form.Controls("下一条").Visible = False
        End If

    End Sub
    ''' <summary>
    ''' Saves fangwuTable and then CostSetting, and then clicks "Btn_状态检查" on the "日常管理" form, so
    ''' that form's controls must be available through Forms. The success message shows only after
    ''' all three steps return.
    ''' </summary>
    Public Sub AJ0086YbBBDueH3Tm(ByVal e As Foxtable.ControlEventArgs)
        Dim bt As Foxtable.WinForm.Button
        DataTables("fangwuTable").Save()
        DataTables("CostSetting").Save()
        bt = Forms("日常管理").Controls("Btn_状态检查")
        bt.PerformClick()
        System.Windows.Forms.MessageBox.Show("保存成功!")
    End Sub


    ''' <summary>
    ''' Makes fangwuTable the main table and opens "日常管理", then sets that form's fwFilter combo
    ''' according to the clicked link name. Several links share one filter value, and any link name
    ''' not listed leaves the combo unchanged. The help links start a process on a fixed address
    ''' instead of filtering.
    ''' </summary>
    Public Sub ABbC1uatYZDb59ldN(ByVal e As Foxtable.TopicLinkEventArgs)
        Dim cbx As Foxtable.WinForm.ComboBox

        MainTable = Tables("fangwuTable")
        Forms("日常管理").Open()

        Dim p As Foxtable.Process

        cbx = Forms("日常管理").Controls("fwFilter")
        Select Case e.Link.Name


            Case "出租情况"
                cbx.SelectedValue = "已租"

            Case "收费情况"
                cbx.SelectedValue = "欠费"


            Case "合同到期"
                cbx.SelectedValue = "已到期"

            Case "未进账收入总计", "未进账支出总计", "未进账利润"
                cbx.SelectedValue = "待进账"

            Case "已进账收入总计", "已进账支出总计", "已进账利润"
                cbx.SelectedValue = "已租"

            Case "help1", "help2", "help3", "help4", "help5"
                p = New Foxtable.Process
                p.File = "http://www.helpdesk.example/help.html"

                p.Start()


        End Select

    End Sub

    ''' <summary>
    ''' Fills three topic-bar pages: today, the current month, and the year from January 1 to the
    ''' end of the current month. For each page it makes four Compute sums of paid in Waterfee, one
    ''' for each pair of opType (收费 or 退费) and Houston (1 or 0). The two profit links show the 收费
    ''' sum plus the 退费 sum for the same Houston value. The four Double variables are reused for
    ''' each page, so each page's profit lines must be written before the next page's sums overwrite
    ''' them.
    ''' </summary>
    Public Sub A3Yb2ZKexeXTxe35i(ByVal e As Foxtable.FormEventArgs)
        Dim topicbar1 As Foxtable.WinForm.TopicBar
        topicbar1 = e.Form.Controls("TopicBar1")
        Dim today As DateTime
        today = DateTime.Today
        Dim sr_paid, sd_paid As Double
        Dim fr_paid, fd_paid As Double
        Dim firstDays As DateTime
        Dim lastDays As DateTime

        ' Today's range is a single day: payDate must equal today's date, built into a #…# literal
        ' by string concatenation.
        sr_paid = CDbl(DataTables("Waterfee").Compute("sum(paid)", "payDate = #" & today & "# and opType = '收费' and Houston = 1"))
        topicbar1.Pages("今日收费统计").Links("已进账收入总计").Text = "已进账收入总计 : " & sr_paid & " 元"
        fr_paid = CDbl(DataTables("Waterfee").Compute("sum(paid)", "payDate = #" & today & "# and opType = '收费' and Houston = 0"))
        topicbar1.Pages("今日收费统计").Links("未进账收入总计").Text = "未进账收入总计 : " & fr_paid & " 元"
        sd_paid = CDbl(DataTables("Waterfee").Compute("sum(paid)", "payDate = #" & today & "# and opType = '退费' and Houston = 1"))
        topicbar1.Pages("今日收费统计").Links("已进账支出总计").Text = "已进账支出总计 : " & sd_paid & " 元"
        fd_paid = CDbl(DataTables("Waterfee").Compute("sum(paid)", "payDate = #" & today & "# and opType = '退费' and Houston = 0"))
        topicbar1.Pages("今日收费统计").Links("未进账支出总计").Text = "未进账支出总计 : " & fd_paid & " 元"

        ' The 未进账 profit is fr_paid + fd_paid, so it uses only Houston = 0 rows; the 已进账 line
        ' below does the same with the Houston = 1 sums.
        topicbar1.Pages("今日收费统计").Links("未进账利润").Text = "未进账利润总计 : " & fr_paid + fd_paid & " 元"
        topicbar1.Pages("今日收费统计").Links("已进账利润").Text = "已进账利润总计 : " & sr_paid + sd_paid & " 元"

        '
        '个月的首天和末天 
        '
        firstDays = New DateTime(today.Year, today.Month, 1)
        ' lastDays is the last calendar day of this month, from Date.DaysInMonth; for a 30-day
        ' month it is the 30th, and both bounds are inclusive.
        lastDays = New DateTime(today.Year, today.Month, Date.DaysInMonth(today.Year, today.Month))
        sr_paid = CDbl(DataTables("Waterfee").Compute("sum(paid)", "payDate >= #" & firstDays & "# and  payDate <= #" & lastDays & "# and opType = '收费' and Houston = 1"))
        topicbar1.Pages("本月收费统计").Links("已进账收入总计").Text = "已进账收入总计 : " & sr_paid & " 元"
        fr_paid = CDbl(DataTables("Waterfee").Compute("sum(paid)", "payDate >= #" & firstDays & "# and  payDate <= #" & lastDays & "# and opType = '收费' and Houston = 0"))
        topicbar1.Pages("本月收费统计").Links("未进账收入总计").Text = "未进账收入总计 : " & fr_paid & " 元"
        sd_paid = CDbl(DataTables("Waterfee").Compute("sum(paid)", "payDate >= #" & firstDays & "# and  payDate <= #" & lastDays & "# and opType = '退费' and Houston = 1"))
        topicbar1.Pages("本月收费统计").Links("已进账支出总计").Text = "已进账支出总计 : " & sd_paid & " 元"
        fd_paid = CDbl(DataTables("Waterfee").Compute("sum(paid)", "payDate >= #" & firstDays & "# and  payDate <= #" & lastDays & "# and opType = '退费' and Houston = 0"))
        topicbar1.Pages("本月收费统计").Links("未进账支出总计").Text = "未进账支出总计 : " & fd_paid & " 元"

        topicbar1.Pages("本月收费统计").Links("未进账利润").Text = "未进账利润总计 : " & fr_paid + fd_paid & " 元"

        topicbar1.Pages("本月收费统计").Links("已进账利润").Text = "已进账利润总计 : " & sr_paid + sd_paid & " 元"

        ' The year page starts on January 1 but ends at the end of the current month, not the end
        ' of the year.
        firstDays = New DateTime(today.Year, 1, 1)
        lastDays = New DateTime(today.Year, today.Month, Date.DaysInMonth(today.Year, today.Month))
        '等于XX年的日期
        sr_paid = CDbl(DataTables("Waterfee").Compute("sum(paid)", "payDate >= #" & firstDays & "# and  payDate <= #" & lastDays & "# and opType = '收费' and Houston = 1"))
        topicbar1.Pages("本年收费统计").Links("已进账收入总计").Text = "已进账收入总计 : " & sr_paid & " 元"
        fr_paid = CDbl(DataTables("Waterfee").Compute("sum(paid)", "payDate >= #" & firstDays & "# and  payDate <= #" & lastDays & "# and opType = '收费' and Houston = 0"))
        topicbar1.Pages("本年收费统计").Links("未进账收入总计").Text = "未进账收入总计 : " & fr_paid & " 元"
        sd_paid = CDbl(DataTables("Waterfee").Compute("sum(paid)", "payDate >= #" & firstDays & "# and  payDate <= #" & lastDays & "# and opType = '退费' and Houston = 1"))
        topicbar1.Pages("本年收费统计").Links("已进账支出总计").Text = "已进账支出总计 : " & sd_paid & " 元"
        fd_paid = CDbl(DataTables("Waterfee").Compute("sum(paid)", "payDate >= #" & firstDays & "# and  payDate <= #" & lastDays & "# and opType = '退费' and Houston = 0"))
        topicbar1.Pages("本年收费统计").Links("未进账支出总计").Text = "未进账支出总计 : " & fd_paid & " 元"

        topicbar1.Pages("本年收费统计").Links("未进账利润").Text = "未进账利润总计 : " & fr_paid + fd_paid & " 元"

        topicbar1.Pages("本年收费统计").Links("已进账利润").Text = "已进账利润总计 : " & sr_paid + sd_paid & " 元"

    End Sub

    ''' <summary>
    ''' Formatting handler that shows the raw cell value as its text.
    ''' </summary>
    Public Sub Aau96SEtEGRcMajhs(ByVal e As Foxtable.FormattingEventArgs)
        e.Text = e.Value
    End Sub


    ''' <summary>
    ''' Clicks "btn_sx" so its refresh logic runs from this control event as well.
    ''' </summary>
    Public Sub ANC90dzI5k2Kq1cf4(ByVal e As Foxtable.ControlEventArgs)
        Dim bt As Foxtable.WinForm.Button
        bt = e.Form.Controls("btn_sx")
        bt.PerformClick()


    End Sub

    ''' <summary>
    ''' On form load, clicks "btn1_刷新" so the form opens already filled by that button's handler.
    ''' </summary>
    Public Sub Adk0h4zQtjyqfm5Bu(ByVal e As Foxtable.FormEventArgs)
        Dim bt As Foxtable.WinForm.Button
        bt = e.Form.Controls("btn1_刷新")
        bt.PerformClick()
    End Sub







    Public Sub AUvr7jL9rKtkksyoT(ByVal e As Foxtable.FormattingEventArgs)
        e.Text = e.Value
    End Sub

    ''' <summary>
    ''' Marks the current row of "财务中心_Table_shenhe" as 确认进账. If the "询问" check box is ticked it
    ''' does this with no prompt; otherwise it asks Yes/No first. Either way it then clicks "填数据",
    ''' even when the user answers No.
    ''' </summary>
    Public Sub AVrGMlvbGJzI3cSTm(ByVal e As Foxtable.ControlEventArgs)
        Dim bt As Foxtable.WinForm.Button
        Dim dr As DialogResult
        If e.Form.Controls("询问").Checked = True Then
            Tables("财务中心_Table_shenhe").Current("确认进账") = True
        Else
            dr = MessageBox.Show("您确认该收费进账吗?" & vbCrLf & "确认进账后,该费用将不可修改!", "提示", MessageBoxButtons.YesNo, MessageBoxIcon.Question)
            If dr = DialogResult.Yes Then
                Tables("财务中心_Table_shenhe").Current("确认进账") = True
            End If
        End If
        bt = e.Form.Controls("填数据")
        bt.PerformClick()


    End Sub

    ''' <summary>
    ''' Runs when the selected tab page changes. The ExtendLastCol settings are applied even when
    ''' fangwuTable is empty, but the page-specific actions run only if fangwuTable has at least one
    ''' row. Setting SelectedIndex to 0 selects the first combo item, so those combos need at least
    ''' one item.
    ''' </summary>
    Public Sub ALHEiCKDF6cqgKlTs(ByVal e As Foxtable.ControlEventArgs)
        Dim pg As String
        Dim bt As Foxtable.WinForm.Button
        Dim dm As Foxtable.DataTable
        Tables("基础设置_FreeTable").ExtendLastCol = True
        Dim cbx As Foxtable.WinForm.ComboBox
        Dim dy As Foxtable.Table = Tables("基础设置_dayinTable")

        dy.ExtendLastCol = True
        dm = DataTables("fangwuTable")

        If dm.DataRows.Count = 0 Then
            Exit Sub
        End If
        pg = e.Sender.SelectedPage.Text
        Select Case pg
            Case "楼房管理"
                bt = e.Form.Controls("btn_tree")
                bt.PerformClick()
            Case "费用管理"
                cbx = e.Form.Controls("freeloufang")
                cbx.SelectedIndex = 0
            Case "个性设置"
                cbx = e.Form.Controls("个性选择")
                cbx.SelectedIndex = 0

        End Select

    End Sub


    ''' <summary>
    ''' Toggles the "Tab_loufang" tab between pages 0 and 1; any index other than 0 goes back to 0.
    ''' Before it shows page 1, it prepares the grid and resets the "CombPigai" combo to its first
    ''' item.
    ''' </summary>
    Public Sub A1Ty73FoXMDpkOcNu(ByVal e As Foxtable.ControlEventArgs)
        Dim tab As Foxtable.WinForm.TabControl
        Dim cbx As Foxtable.WinForm.ComboBox
        tab = e.Form.Controls("Tab_loufang")
        If tab.SelectedIndex = 0 Then


            Tables("基础设置_TablePigai").ExtendLastCol = True
            cbx = e.Form.Controls("CombPigai")
            cbx.SelectedIndex = 0
            tab.SelectedIndex = 1
        Else
            tab.SelectedIndex = 0
        End If
    End Sub

    ''' <summary>
    ''' Builds the sender's ComboList of years for the building selected in "Comb_选楼房". Nothing
    ''' happens while the meter combo still shows "请选择仪表". The range runs from the year of the
    ''' earliest yibiao addDate for that lfID to the year of the latest one.
    ''' </summary>
    Public Sub A4bWurLzwyAsL4XGs(ByVal e As Foxtable.ControlEventArgs)
        Dim dt As Foxtable.DataTable = DataTables("yibiao")
        Dim lfRow, dtRow As Foxtable.DataRow
        Dim startyear, lastyear As Integer
        Dim dd As DateTime
        Dim yearstring As String
        Dim cbx_loufang, cbx_yibiao As Foxtable.WinForm.ComboBox
        cbx_loufang = e.Form.Controls("Comb_选楼房")
        cbx_yibiao = e.Form.Controls("Comb_选仪表")
        If cbx_yibiao.Value = "请选择仪表" Then

        Else
            lfRow = cbx_loufang.SelectedItem
            ' Find with sort "addDate" returns the earliest matching row, and the later "addDate
            ' DESC" call returns the latest.
            dtRow = dt.Find("lfID = " & lfRow("ID"), "addDate")
            If Not dtRow Is Nothing Then
                dd = dtRow("addDate")
                startyear = dd.Year
            Else
                ' A startyear of 0 marks that no yibiao rows exist for this building, and it leads
                ' to an empty ComboList below.
                startyear = 0
            End If
            dtRow = dt.Find("lfID = " & lfRow("ID"), "addDate DESC")
            If Not dtRow Is Nothing Then
                dd = dtRow("addDate")
                lastyear = dd.Year
            End If
            If startyear <> 0 Then
                For i As Integer = startyear To lastyear
                    yearstring = yearstring & "|" & i

                Next
                ' Each year is added with a leading "|", so the leading bar is trimmed; for years
                ' Y to Y+2 the result is "Y|Y+1|Y+2".
                e.Sender.ComboList = yearstring.Trim("|")
            Else
                e.Sender.ComboList = ""
            End If
        End If

    End Sub


    ''' <summary>
    ''' On form load, builds two in-memory tables with DataTableBuilder and binds them to the grids
    ''' "水电抄表_chaobiaoTable" and "水电抄表_抄表统计". The first is the reading entry grid, holding IDs,
    ''' names, price, the current and previous readings and the usage. The second holds one Double
    ''' column for each month.
    ''' </summary>
    Public Sub AqEWrtcyW6LLbWMYF(ByVal e As Foxtable.FormEventArgs)
        Dim chaobiaotab As Foxtable.Table
        Dim coll As Foxtable.Col


        Dim dtb As Foxtable.DataTableBuilder
        chaobiaotab = Tables("水电抄表_chaobiaoTable")
        '建立抄表录入界面的table
        dtb = New Foxtable.DataTableBuilder("chaobiao", "抄表")

        dtb.AddDef("xuan", GetType(Boolean), "", "选")
        dtb.AddDef("lfID", GetType(Integer), "", "楼房ID")
        dtb.AddDef("roomID", GetType(Integer), "", "房间ID")
        dtb.AddDef("freeID", GetType(Integer), "", "费用ID")
        dtb.AddDef("cbID", GetType(Integer), "", "抄表ID")
        dtb.AddDef("roomName", GetType(String), "", "房间名称")
        dtb.AddDef("freeName", GetType(String), "", "费用名称")
        dtb.AddDef("freeType", GetType(String), "", "费用类型")
        dtb.AddDef("ybName", GetType(String), "", "仪表名称")
        dtb.AddDef("Price", GetType(Double))
        dtb.AddDef("riqi", GetType(DateTime), "", "本次抄表日期")
        dtb.AddDef("dushu", GetType(Double), "", "本次读数")
        dtb.AddDef("preDushu", GetType(Double), "", "-     上次读数")
        dtb.AddDef("yongliang", GetType(Double), "", "=   本次用量")
        dtb.AddDef("upDate", GetType(DateTime), "", "最后更新日期")
        dtb.Build(True)
        ' The grid's DataSource is taken from the builder before dtb is cleared and replaced by
        ' the builder for the statistics table.
        chaobiaotab.DataSource = dtb.BuildDataSource

        dtb = Nothing

        With chaobiaotab
            .AllowEdit = True
            .Cols("riqi").UsetBuildInEditor = True
            ' SetColVisibleWidth takes alternating column name and width pairs; only the listed
            ' columns are shown.
            .SetColVisibleWidth("roomName|160|ybName|120|riqi|120|dushu|120|preDushu|120|yongliang|100")

            .ExtendLastCol = True

            .AllowResizeColumn = False
            .EnterKeyActionDown = True
            .GrandTotal = True
            ' Grand totals are turned on for the current reading, previous reading and usage
            ' columns.
            .Cols("dushu").GrandTotal = True
            .Cols("preDushu").GrandTotal = True
            .Cols("yongliang").GrandTotal = True
        End With

        For Each coll In chaobiaotab.Cols
            coll.TextAlign = 2
        Next

        '建立抄表统计的table
        Dim chaobiaotongji As Foxtable.Table
        chaobiaotongji = Tables("水电抄表_抄表统计")
        dtb = New Foxtable.DataTableBuilder("抄表统计")
        dtb.AddDef("roomID", GetType(Integer), "", "房间ID")
        dtb.AddDef("freeID", GetType(Integer), "", "费用ID")
        dtb.AddDef("fwName", GetType(String), 32, "", "房间名称")
        dtb.AddDef("freeName", GetType(String), 32, "", "费用名称")
        Dim yuewidth As String
        ' Month columns are named only by their number, while the captions group them by quarter;
        ' for example, i = 5 gives column "5" with caption "二季度_5月".
        For i As Integer = 1 To 12
            Select Case i
                Case 1, 2, 3
                    dtb.AddDef("" & i, GetType(Double), "", "一季度_" & i & "月")
                Case 4, 5, 6
                    dtb.AddDef("" & i, GetType(Double), "", "二季度_" & i & "月")
                Case 7, 8, 9
                    dtb.AddDef("" & i, GetType(Double), "", "三季度_" & i & "月")
                Case 10, 11, 12
                    dtb.AddDef("" & i, GetType(Double), "", "四季度_" & i & "月")
            End Select
        Next
        dtb.Build(True)
        ' The loop builds "1|64|2|64|…|12|64|" and the Trim removes the final bar, giving name and
        ' width pairs that set every month column to 64.
        For j As Integer = 1 To 12
            yuewidth = yuewidth & j & "|64|"
        Next
        yuewidth = yuewidth.Trim("|")

        With chaobiaotongji
            .DataSource = dtb.BuildDataSource
            .SetColVisibleWidth("fwName|100|freeName|80|" & yuewidth)
            .ExtendLastCol = True
            .AllowResizeColumn = False
            .GrandTotal = True
        End With

        For Each coll In chaobiaotongji.Cols
            coll.TextAlign = 2
            ' Only the month columns have numeric names, so this test turns on grand totals for
            ' exactly the twelve month columns.
            If IsNumeric(coll.Name) Then
                chaobiaotongji.Cols(coll.Name).GrandTotal = True
            End If
        Next

    End Sub

    ''' <summary>
    ''' Copies the clicked strip item's text into the caption of "btn_sx" on the "水电抄表" form, then
    ''' opens "抄表调整".
    ''' </summary>
    Public Sub A9zgnGbp4ZWElZYBy(ByVal e As Foxtable.StripItemEventArgs)
        Forms("水电抄表").Controls("btn_sx").Text = e.StripItem.Text
        Forms("抄表调整").Open()

    End Sub

End Module
