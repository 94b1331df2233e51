' Event handlers for the rental forms: confirming a tenancy, committing or deleting meter
' readings, building the charge and refund grids, and filling the meter-reading grid for one
' building and meter. Several handlers act on the Current row of a shared table, such as
' fangwuTable or the reading grid, and end by calling PerformClick on another form's refresh
' button. BtnSearch_ButtonClick stores each listed reading's yibiao ID in cbID, and
' btnOK1_ButtonClick later uses that ID to delete the reading and reads riqi to check its date.
' Option Compare Text makes every string comparison here case-insensitive.
Option Compare Text

Imports System.Windows.Forms
Imports System.Drawing
Imports Foxtable
Imports Foxtable.Event
Imports Foxtable.Util
Imports System.Collections.Generic


Partial Public Module UserCode

    ''' <summary>
    ''' Confirms a tenancy. It rejects an empty customer name, marks the current fangwuTable row as
    ''' rented (rentalState = 1), and saves the current RentManagement row and the three data
    ''' tables. It then clicks the status-check button on the daily-management form.
    ''' </summary>
    Public Sub Button6_ButtonClick(ByVal e As Foxtable.ControlEventArgs)
        'a.如果姓名不为空添加成功

        If e.Form.Controls("customerName").Value = "" Then
            MessageBox.Show("用户名称不可以为空", "")
            Return
        End If

        '标灰为已租 
        Tables("fangwuTable").Current("rentalState") = 1
        '修改租客管理表
        Tables("RentManagement").Current.Save()

        '刷新相应表
        DataTables("CostSetting").Save()
        DataTables("fangwuTable").Save()
        DataTables("customerInfo").Save()
        Dim btnCheck As Foxtable.WinForm.Button
        btnCheck = Forms("日常管理").Controls("Btn_状态检查")
        ' This click comes after the saves above, so the check runs against saved data.
        btnCheck.PerformClick()

        '修改房间管理的显示按钮
        If Forms("房间管理").Opened Then
            Dim btnRuzhu As Foxtable.WinForm.Button
            Dim btnShoufei As Foxtable.WinForm.Button
            btnRuzhu = Forms("房间管理").Controls("btn_fjRuzhu")
            btnShoufei = Forms("房间管理").Controls("btn_fjShoufei")
            btnRuzhu.Text = "合同管理"
            btnRuzhu.Image = GetImage("Images.ico")
            btnRuzhu.TextAlign = ContentAlignment.MiddleRight
            btnShoufei.Enabled = True
        End If
        '修改成功后直接关闭窗口 有个提示窗
        MessageBox.Show("操作成功!", "提示")
        Forms("合同管理").Close()
    End Sub


    ''' <summary>
    ''' The dialog caption selects the mode: 删除 deletes the yibiao row stored in cbID, while 换表 and
    ''' any other caption validate the entered reading and date. A failed check or a No answer exits
    ''' before anything is saved. Otherwise the handler saves yibiao, clicks btn_sx on the reading
    ''' form and closes the dialog.
    ''' </summary>
    Public Sub btnOK1_ButtonClick(ByVal e As Foxtable.ControlEventArgs)
        '保存 修改 换表 删除
        '抄表时间不可以晚于本月 如果是换表:新表的日期必须晚于旧表的日期

        Dim btnCheck As Foxtable.WinForm.Button
        Dim drChaobiao As Foxtable.Row
        Dim dttime As DateTime
        Dim dtpickerTime As Foxtable.WinForm.DateTimePicker = e.Form.Controls("DateTimePicker1")
        Dim txb抄表数 As Foxtable.WinForm.TextBox = e.Form.Controls("dushu")
        Dim dt抄表表 As Foxtable.DataTable = DataTables("yibiao")
        dttime = CDate(dtpickerTime.Value)
        drChaobiao = Tables("水电抄表_chaobiaoTable").Current

        If e.Form.Text = "删除" Then

            Dim result As DialogResult = MessageBox.Show("您确定要删除该条记录吗?删除后将不可恢复!", "提示", MessageBoxButtons.YesNo, MessageBoxIcon.Question)
            If result = DialogResult.Yes Then
                ' cbID is filled by BtnSearch_ButtonClick only in the already-read mode.
                dt抄表表.DeleteFor("ID = " & drChaobiao.Item("cbID"))
            Else
                Exit Sub
            End If

        Else    '是修改或者换表
            If txb抄表数.Value Is Nothing Then
                MessageBox.Show(drChaobiao.Item("roomName") & "  未录入本月读数!请输入数值!")
                Exit Sub
            End If
            ' And binds tighter than Or, so this reads as "later year, or same year and later
            ' month". Only year and month are compared, so a later day in the current month passes
            ' and any day of next month is rejected.
            If dttime.Year > DateTime.Today.Year Or dttime.Year = DateTime.Today.Year And dttime.Month > DateTime.Today.Month Then
                MessageBox.Show(drChaobiao.Item("roomName") & "  的抄表日期似乎大于当前日期!请重新输入数值!")
                Exit Sub
            End If
            If e.Form.Text = "换表" Then
                ' A new meter's first reading must be dated strictly after the current row's riqi,
                ' so an equal date is rejected too.
                If dtpickerTime.Value <= drChaobiao.Item("riqi") Then
                    MessageBox.Show("换表时:新表的录入日期必须大于旧表的日期")
                    Exit Sub

                End If
            End If
        End If

        ' In delete mode this commits the DeleteFor above. In the other modes nothing above writes
        ' to yibiao, so only edits already pending in it are saved.
        dt抄表表.Save()
        btnCheck = Forms("水电抄表").Controls("btn_sx")
        btnCheck.PerformClick()
        MessageBox.Show("操作成功!", "提示")
        e.Form.Close()
    End Sub

    ''' <summary>
    ''' Runs when the charge form loads. It builds four temporary tables with DataTableBuilder
    ''' (charges, charge total, checkout refunds, refund total) and binds each one to a grid on the
    ''' form. It then sets column widths, editing and centred text on each grid.
    ''' </summary>
    Public Sub OnFormLoaded(ByVal e As Foxtable.FormEventArgs)
        '窗体加载 收费管理

        '创建收费表 收费总计表 退房表 退费总计表

        Dim btnshuaxin As Foxtable.WinForm.Button

        ' The previous and next buttons appear only when the daily form is filtered to 欠费 and the
        ' room-management form is closed.
        If Forms("日常管理").Controls("fwFilter").Value = "欠费" And Not Forms("房间管理").Opened Then
            e.Form.Controls("上一条").Visible = True
            e.Form.Controls("下一条").Visible = True
        End If

        Dim TableBuilder As Foxtable.DataTableBuilder
        Dim dtBuilder As Foxtable.DataTableBuilder
        Dim col As Foxtable.Col
        '创建收费表
        TableBuilder = New DataTableBuilder("收费表")
        With TableBuilder
            .AddDef("select", GetType(Boolean), "", "选")
            .AddDef("freeID", GetType(Integer), "", "费用ID")
            .AddDef("roomID", GetType(Integer), 16, "", "房间ID")

            .AddDef("freeName", GetType(String), 8, "", "费用名称")
            .AddDef("Price", GetType(Single), "", "单价")
            .AddDef("shuliang", GetType(Double), "", "数量")
            .AddDef("Unit", GetType(String), 8, "", "单位")
            .AddDef("freeType", GetType(String), 8, "", "费用类型")
            .AddDef("chargeCycle", GetType(Byte), "", "收费周期")
            .AddDef("xiaoji", GetType(Double), "", "小计")

            .AddDef("beizhu", GetType(String), 60, "", "备注")

            .Build(True)
        End With

        With Tables("收费管理_ChTable")
            .DataSource = TableBuilder.BuildDataSource

            ' The string alternates column names and widths.
            .SetColVisibleWidth("freeName|100|shuliang|80|Price|80|Unit|60|xiaoji|100|beizhu|100")
            .AllowEdit = True
            .ExtendLastCol = True
            .GrandTotal = True
            .Cols("xiaoji").UsetBuildInEditor = True
            ' Only the subtotal column is summed in the grand-total row.
            .Cols("xiaoji").GrandTotal = True
            .Cols("beizhu").ComboList = "|..."

            For Each col In .Cols
                col.TextAlign = TextAlignEnum.Center
            Next


        End With


        '创建收费总计表
        dtBuilder = New DataTableBuilder("收费总计")

        With dtBuilder
            .AddDef("Serial", GetType(String), 32, "", "流水号")
            .AddDef("payDate", GetType(DateTime), "", "收入日期")
            .AddDef("payment", GetType(String), 8, "", "收费方式")

            .AddDef("Receivable", GetType(Double), "", "应收合计")
            .AddDef("paid", GetType(Double), "", "实收合计")
            .AddDef("Arrears", GetType(Double), "", "欠费")
        End With

        With Tables("收费管理_sfzongjiTab")
            .DataSource = dtBuilder.BuildDataSource
            .SetColVisibleWidth("Serial|140|payDate|120|payment|70|Receivable|120|paid|120|Arrears|80")
            .Cols("payDate").UsetBuildInEditor = True
            .Cols("payment").ComboList = "现金|支付宝|微信|转账"

            .AllowEdit = True
            .ExtendLastCol = True
            For Each col In .Cols
                col.TextAlign = TextAlignEnum.Center
            Next
            ' The total grid starts with one new row dated today.
            .AddNew()
            .Current("payDate") = DateTime.Today

        End With
        btnshuaxin = e.Form.Controls("btn_sx")
        ' This refresh runs after both charge grids are bound but before the refund grids below
        ' exist.
        btnshuaxin.PerformClick()
        '创建退房表
        TableBuilder = New DataTableBuilder("退房表")
        With TableBuilder
            .AddDef("select", GetType(Boolean), "", "选")
            .AddDef("freeID", GetType(Integer), "", "费用ID")
            .AddDef("roomID", GetType(Integer), 16, "", "房间ID")

            .AddDef("freeName", GetType(String), 8, "", "费用名称")
            .AddDef("Price", GetType(Single), "", "单价")
            .AddDef("shuliang", GetType(Double), "", "数量")
            .AddDef("Unit", GetType(String), 8, "", "单位")
            .AddDef("freeType", GetType(String), 8, "", "费用类型")
            .AddDef("chargeCycle", GetType(Byte), "", "收费周期")
            ' Same layout as the charge table; only the caption of xiaoji changes, to the refund
            ' amount.
            .AddDef("xiaoji", GetType(Double), "", "退费金额")

            .AddDef("beizhu", GetType(String), 60, "", "备注")

            .Build(True)
        End With

        With Tables("收费管理_tfTable")
            .DataSource = TableBuilder.BuildDataSource

            .SetColVisibleWidth("freeName|200|xiaoji|150|Unit|100|beizhu|100")
            .AllowEdit = True
            ' Refund items reuse the fee-name choices of the CostSetting grid.
            .Cols("freeName").ComboList = Tables("CostSetting").Cols("freeName").ComboList
            .ExtendLastCol = True

            For Each col In .Cols
                col.TextAlign = TextAlignEnum.Center
            Next


        End With

        '创建退费总计表
        dtBuilder = New DataTableBuilder("退费总计")

        With dtBuilder
            .AddDef("Serial", GetType(String), 32, "", "流水号")
            .AddDef("payDate", GetType(DateTime), "", "退费日期")
            .AddDef("payment", GetType(String), 8, "", "退费方式")

            .AddDef("Receivable", GetType(Double), "", "应退合计")
            .AddDef("paid", GetType(Double), "", "实退合计")
            .AddDef("Arrears", GetType(Double), "", "欠费")
        End With

        With Tables("收费管理_tfzongjiTab")
            .DataSource = dtBuilder.BuildDataSource
            .SetColVisibleWidth("Serial|140|payDate|120|payment|70|Receivable|120|paid|120|Arrears|80")
            .Cols("payDate").UsetBuildInEditor = True
            .Cols("payment").ComboList = "现金|支付宝|微信|转账"

            .AllowEdit = True
            .ExtendLastCol = True
            For Each col In .Cols
                col.TextAlign = TextAlignEnum.Center
            Next
            ' Unlike the charge total, this row gets no default date.
            .AddNew()

        End With

    End Sub
    ''' <summary>
    ''' Moves the review grid down one row, then clicks 填数据 so the form is filled from the new
    ''' current row.
    ''' </summary>
    Public Sub AddNewButton_ButtonClick(ByVal e As Foxtable.ControlEventArgs)
        Dim btnNext As Foxtable.WinForm.Button
        Tables("财务中心_Table_shenhe").Position += 1
        btnNext = e.Form.Controls("填数据")
        btnNext.PerformClick()
    End Sub

    ''' <summary>
    ''' Shows the Serial of the first Waterfee row whose roomID equals the current fangwuTable ID.
    ''' With no match, the label text is left unchanged.
    ''' </summary>
    Public Sub ShangTitleLabel_Formatting(ByVal e As Foxtable.FormattingEventArgs)
        Dim dtWaterfee As Foxtable.Table = Tables("Waterfee")

        Dim dr As Foxtable.DataRow = dtWaterfee.DataTable.Find("roomID = " & Tables("fangwuTable").Current("ID"), "", 0)
        If dr Is Nothing Then
            Return
        End If
        e.Text = "NO . " & dr.Item("Serial")
    End Sub


    Public Sub Button56_ButtonClick(ByVal e As Foxtable.ControlEventArgs)
        e.Form.Close()
    End Sub

    ''' <summary>
    ''' Same lookup and output as ShangTitleLabel_Formatting, used for another label.
    ''' </summary>
    Public Sub ShuiNoLabel_Formatting(ByVal e As Foxtable.FormattingEventArgs)
        Dim dtWaterfee As Foxtable.Table = Tables("Waterfee")

        Dim dr As Foxtable.DataRow = dtWaterfee.DataTable.Find("roomID = " & Tables("fangwuTable").Current("ID"), "", 0)
        If dr Is Nothing Then
            Return
        End If
        e.Text = "NO . " & dr.Item("Serial")
    End Sub


    ''' <summary>
    ''' Forwards the click to btn_流水时段查询 on the same form.
    ''' </summary>
    Public Sub button53_ButtonClick(ByVal e As Foxtable.ControlEventArgs)
        Dim btn_search As Foxtable.WinForm.Button
        btn_search = e.Form.Controls("btn_流水时段查询")
        btn_search.PerformClick()
    End Sub

    ''' <summary>
    ''' 图标 selects tab page 0 and 列表 selects page 1; any other value leaves the page unchanged.
    ''' </summary>
    Public Sub tabBtnList_ButtonClick(ByVal e As Foxtable.ControlEventArgs)
        Dim tabyb As Foxtable.WinForm.TabControl = e.Form.Controls("TabControl1")
        Dim childSelect As Object = e.Sender.SelectedValue

        If childSelect = "图标" Then
            tabyb.SelectedIndex = 0
        ElseIf childSelect = "列表" Then
            tabyb.SelectedIndex = 1

        End If
    End Sub

    ''' <summary>
    ''' Steps the selection forward and wraps around, so with three items index 2 goes back to 0.
    ''' </summary>
    Public Sub ListViewSel1_ButtonClick(ByVal e As Foxtable.ControlEventArgs)
        If e.Sender.SelectedIndex < e.Sender.Items.Count - 1 Then
            e.Sender.SelectedIndex += 1
        Else
            e.Sender.SelectedIndex = 0
        End If
    End Sub

    ''' <summary>
    ''' Forwards to the btn_时段查询 button on the same form.
    ''' </summary>
    Public Sub btn_时段查询_Click(ByVal e As Foxtable.ControlEventArgs)

        Dim btnSearch As Foxtable.WinForm.Button
        btnSearch = e.Form.Controls("btn_时段查询")
        btnSearch.PerformClick()

    End Sub

    ''' <summary>
    ''' Rebuilds the meter-reading grid for the chosen building and meter. It clears the grid and
    ''' selects matching CostSetting rows, then filters them by rental state and by the date of the
    ''' latest yibiao reading. A second pass fills in the previous and current readings, and the
    ''' last step picks the context menu.
    ''' </summary>
    Public Sub BtnSearch_ButtonClick(ByVal e As Foxtable.ControlEventArgs)
        Dim roomDate As Date
        '楼房筛选

        Dim ybList As Foxtable.WinForm.ListBox = e.Form.Controls("Listyb")
        Dim cbloufang As Foxtable.WinForm.ComboBox = e.Form.Controls("cbloufang")
        Dim btnSave As Foxtable.WinForm.Button

        '保存 未抄表才有保存
        btnSave = e.Form.Controls("btn_save")

        ' Saving is enabled only when listing rooms that are not yet read this month.
        If e.Form.Controls("ch_抄表状态").Value = "本月未抄表" Then
            btnSave.Enabled = True

        Else
            btnSave.Enabled = False

        End If

        If cbloufang.Value = "请选择楼房" Then
            MessageBox.Show("请选择您要抄表的楼房!", "提示")
            Return
        End If
        If ybList.SelectedValue Is Nothing Then
            MessageBox.Show("请选择您要抄表的仪表!", "提示")
            Return
        End If
        '表及变量
        Dim dtRoom As Foxtable.DataTable = DataTables("fangwuTable")
        Dim dtCb As Foxtable.DataTable = DataTables("CostSetting")
        Dim dtyibiao As Foxtable.DataTable = DataTables("yibiao")
        Dim dtchaobiao As Foxtable.DataTable = DataTables("水电抄表_chaobiaoTable")

        Dim drs费用项 As List(Of Foxtable.DataRow)
        Dim drChaobiao As Foxtable.DataRow
        Dim dr费用项 As Foxtable.DataRow
        Dim dr楼房 As Foxtable.DataRow
        Dim dr抄表 As Foxtable.DataRow
        Dim dr钟表1 As Foxtable.DataRow
        Dim dr钟表2 As Foxtable.DataRow
        Dim chaobiaocycle As Object
        Dim yibiaocycle As Object
        Dim strybName As String

        '取本表
        dr楼房 = cbloufang.SelectedItem
        strybName = ybList.SelectedValue

        ' Only the text before the first "(" is used as the fee name; for example, "Name(x)" gives
        ' "Name".
        strybName = strybName.Split("(")(0)

        ' Paired with ResumeRedraw after both loops.
        dtchaobiao.StopRedraw()
        '删除
        dtchaobiao.DeleteFor("")
        '获取电表 水表
        drs费用项 = dtCb.Select("lfID = " & dr楼房.Item("ID") & "and freeName = '" & strybName & "' and  freeName <> '请选择'")

        For Each dr费用项 In drs费用项
            '获取父表(楼房)
            dr楼房 = dr费用项.GetParentRow("fangwuTable")
            '出租状态筛选
            yibiaocycle = e.Form.Controls("ch_出租状态").Value

            ' 未租房间 keeps only unrented rooms and 已租房间 only rented ones; any other choice keeps all
            ' rooms.
            If yibiaocycle = "未租房间" AndAlso dr楼房.Item("rentalState") = True Then

                Continue For

            ElseIf yibiaocycle = "已租房间" AndAlso dr楼房.Item("rentalState") = False Then
                Continue For
            End If

            ' Finds the latest reading for this room and fee: newest addDate first, and on the
            ' same date the larger dushu wins.
            dr抄表 = dtyibiao.Find("roomID = " & dr费用项.Item("roomID") & "and freeName = '" & dr费用项.Item("freeName") & "'", "addDate DESC ,dushu DESC", 0)
            '如果本月欠两张表 或更早 这种情况比较少不考虑 
            '-------------识别抄表状态----建表本月日期---
            If dr抄表 IsNot Nothing Then
                roomDate = dr抄表.Item("addDate")
            Else
                ' Nothing gives the default Date, year 1. A room that has never been read is
                ' therefore kept in 本月未抄表 mode and skipped in 本月已抄表 mode.
                roomDate = Nothing
            End If
            chaobiaocycle = e.Form.Controls("ch_抄表状态").Value


            If chaobiaocycle = "本月未抄表" Then

                ' Not-yet-read mode drops rooms whose latest reading falls in this month.
                If roomDate.Year = Date.Today.Year And roomDate.Month = Date.Today.Month Then

                    Continue For

                End If

            ElseIf chaobiaocycle = "本月已抄表" Then

                ' Already-read mode drops rooms whose latest reading is before this month; a
                ' reading dated in a later month still passes.
                If roomDate.Year < Date.Today.Year Or roomDate.Year = Date.Today.Year And roomDate.Month < Date.Today.Month Then

                    Continue For

                End If
            End If
            drChaobiao = dtchaobiao.AddNew(1)
            drChaobiao.Item("xuan") = True
            drChaobiao.Item("lfID") = dr费用项.Item("lfID")
            drChaobiao.Item("roomID") = dr费用项.Item("roomID")
            drChaobiao.Item("freeID") = dr费用项.Item("ID")
            drChaobiao.Item("roomName") = dr楼房.Item("fwName")
            '名字
            If dr费用项.Item("ybName") = "" Then
                drChaobiao.Item("ybName") = dr费用项.Item("freeName")
            Else
                drChaobiao.Item("ybName") = dr费用项.Item("ybName")
            End If

            drChaobiao.Item("Price") = dr费用项.Item("Price")

            drChaobiao.Item("freeName") = dr费用项.Item("freeName")
            drChaobiao.Item("freeType") = dr费用项.Item("freeType")
            ' Defaults to today; in already-read mode the second loop overwrites it with the
            ' reading's own date.
            drChaobiao.Item("riqi") = Date.Today

        Next

        For Each drChaobiao In dtchaobiao.DataRows
            ' Index 0 is the latest reading and index 1 the one before it, in the same order as
            ' the first loop.
            dr钟表2 = dtyibiao.Find("roomID = " & drChaobiao.Item("roomID") & "and freeName = '" & drChaobiao.Item("freeName") & "'", "addDate DESC ,dushu DESC", 0)
            dr钟表1 = dtyibiao.Find("roomID = " & drChaobiao.Item("roomID") & "and freeName = '" & drChaobiao.Item("freeName") & "'", "addDate DESC ,dushu DESC", 1)

            Select Case e.Form.Controls("ch_抄表状态").Value

                Case "本月未抄表"

                    ' For an unread room, the latest stored reading becomes the previous reading,
                    ' or 0 if there is none. For example, a latest reading of 120 gives preDushu
                    ' 120.
                    If dr钟表2 IsNot Nothing Then
                        drChaobiao.Item("preDushu") = dr钟表2.Item("dushu")
                    Else
                        drChaobiao.Item("preDushu") = 0
                    End If

                Case "本月已抄表"

                    ' For a room already read this month, the latest reading is this month's, so
                    ' the one before it is the previous reading. With only one reading, preDushu
                    ' is 0.
                    If dr钟表1 IsNot Nothing Then
                        drChaobiao.Item("preDushu") = dr钟表1.Item("dushu")
                    Else
                        drChaobiao.Item("preDushu") = 0
                    End If
                    ' The first loop kept only rooms with a reading in this month or later, so the
                    ' latest reading exists here. Its ID goes into cbID for btnOK1_ButtonClick.
                    drChaobiao.Item("dushu") = dr钟表2.Item("dushu")
                    drChaobiao.Item("riqi") = dr钟表2.Item("addDate")
                    drChaobiao.Item("cbID") = dr钟表2.Item("ID")

            End Select
        Next

        dtchaobiao.ResumeRedraw()

        Dim strip抄表 As Foxtable.WinForm.Strip
        strip抄表 = e.Form.Strips("抄表工作")
        e.Form.Controls("chaobiaoTable").ContextStrip = strip抄表

        '存在数据时生成联动菜单 没有数据时生成空联动菜单

        '如果本月已抄 菜单显示更改 不再显示单行录入 反之


        If dtchaobiao.DataRows.Count > 0 Then
            ' Already-read rows get the correction, backfill, delete, separator and change-meter
            ' items, while unread rows get only single entry. This test reads SelectedValue,
            ' whereas the filters above read Value.
            If e.Form.Controls("ch_抄表状态").SelectedValue = "本月已抄表" Then
                strip抄表.Items("更正").Visible = True
                strip抄表.Items("补录").Visible = True
                strip抄表.Items("删除").Visible = True
                strip抄表.Items("横线").Visible = True
                strip抄表.Items("换表").Visible = True
                strip抄表.Items("单个录入").Visible = False
            ElseIf e.Form.Controls("ch_抄表状态").SelectedValue = "本月未抄表" Then
                strip抄表.Items("更正").Visible = False
                strip抄表.Items("补录").Visible = False
                strip抄表.Items("删除").Visible = False
                strip抄表.Items("横线").Visible = False
                strip抄表.Items("换表").Visible = False
                strip抄表.Items("单个录入").Visible = True
            End If

        Else
            ' An empty grid gets the 空 strip instead.
            e.Form.Controls("chaobiaoTable").ContextStrip = e.Form.Strips("空")
        End If

    End Sub

    ''' <summary>
    ''' Shows the Price of the current room's 押金 fee row. With no such row, the label keeps its
    ''' text.
    ''' </summary>
    Public Sub yajinPriceLabel_Formatting(ByVal e As Foxtable.FormattingEventArgs)
        Dim dtCosts As Foxtable.Table = Tables("CostSetting")

        Dim dr As Foxtable.DataRow = dtCosts.DataTable.Find("roomID = " & Tables("fangwuTable").Current("ID") & "and freeName = '押金'", "", 0)
        If dr Is Nothing Then
            Return
        End If
        e.Text = dr.Item("Price")
    End Sub
End Module
