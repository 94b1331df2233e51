Partial Public Module UserCode

    '收费管理 btn_sx: 计算当前房间应收的费用, 每个待收(chargeState = 1)的已选定费用项目一行, 并开出新的流水号
    Public Sub 收费管理_btn_sx_Click(ByVal e As Foxtable.ControlEventArgs)
        Dim room As Foxtable.Row = Tables("fangwuTable").Current
        Dim ChargeTable As Foxtable.Table = Tables("收费管理_ChTable")
        ' The contract used is the room's one with ContractStatus = 1, and the metered charges
        ' below take its ID and CheckInDate.
        Dim rent As Foxtable.DataRow = DataTables("RentManagement").Find("roomID = " & room("ID") & " and ContractStatus = 1")
        ' The charge grid is emptied first, so each click recomputes it from the cost settings.
        ChargeTable.DataTable.DeleteFor("")
        ' 临时收费项目不按周期收取, 由临时收费窗口收取
        For Each cs As Foxtable.DataRow In DataTables("CostSetting").Select("roomID = " & room("ID") & " and selected = 1 and OKfree = 1 and chargeState = 1 and freeType <> '临时收费'", "sortID")
            Dim r As Foxtable.Row = AddChargeLine(ChargeTable, cs)
            r("chargeCycle") = cs("chargeCycle")
            Select Case cs("freeType")
                Case "用量计费", "阶梯计费", "限额计费"
                    ' 用量 = 最新读数 - 本合同上次收费时(从未收过则为入住时)的读数
                    Dim last As Foxtable.DataRow = DataTables("ChargeDetails").Find("roomID = " & room("ID") & " and freeName = '" & cs("freeName") & "' and rentID = " & rent("ID"), "addDate DESC")
                    Dim since As Date = rent("CheckInDate")
                    If last IsNot Nothing Then since = last("addDate")
                    Dim yongliang As Double = 0
                    ' Readings are ordered by date and then by reading, and the last one in that
                    ' order is treated as the newest.
                    Dim readings As List(Of Foxtable.DataRow) = DataTables("yibiao").Select("roomID = " & room("ID") & " and freeID = " & cs("ID"), "addDate, dushu")
                    If readings.Count > 0 Then
                        ' The start reading is the last one dated on or before since, or the first
                        ' reading if none is that early. For example, readings 100, 130 and 170
                        ' where only the first is on or before since give a usage of 70.
                        Dim start As Foxtable.DataRow = readings(0)
                        For Each yb As Foxtable.DataRow In readings
                            If yb("addDate") <= since Then start = yb
                        Next
                        yongliang = readings(readings.Count - 1)("dushu") - start("dushu")
                    End If
                    r("shuliang") = yongliang
                    If cs("freeType") = "阶梯计费" Then
                        ' Formula "0-100-1.5|101-200-2|201-以上-3": 每一段的用量按该段单价计算
                        Dim low As Double = 0
                        Dim amount As Double = 0
                        ' Each segment is charged from the previous segment's upper bound to its
                        ' own, so a segment's first number is not used. Tracing usage 250 with the
                        ' example formula gives 100 × 1.5 + 100 × 2 + 50 × 3 = 500. Usage 80 gives
                        ' 80 × 1.5 = 120, and the later segments add nothing because high is not
                        ' above low.
                        For Each seg As String In CStr(cs("Formula")).Split("|"c)
                            Dim p() As String = seg.Split("-"c)
                            Dim high As Double = yongliang
                            If p(1) <> "以上" AndAlso Val(p(1)) < yongliang Then high = Val(p(1))
                            If high > low Then amount = amount + (high - low) * Val(p(2))
                            low = Val(p(1))
                        Next
                        r("xiaoji") = amount
                    ElseIf cs("freeType") = "限额计费" Then
                        ' Formula "less|limit": 用量不超过限额(limit)时收 less, 超过时按单价计算
                        Dim f() As String = CStr(cs("Formula")).Split("|"c)
                        ' For example, with Formula "20|10", a usage of 8 charges 20 and a usage
                        ' of 12 charges 12 × Price.
                        If yongliang <= Val(f(1)) Then
                            r("xiaoji") = Val(f(0))
                        Else
                            r("xiaoji") = yongliang * cs("Price")
                        End If
                    Else
                        r("xiaoji") = yongliang * cs("Price")
                    End If
                Case Else
                    ' 固定收费(押金, 滞纳金同样)按收费周期的月数计算
                    r("shuliang") = cs("chargeCycle")
                    ' A fixed item with Price 300 and a chargeCycle of 3 gives a quantity of 3 and
                    ' a subtotal of 900.
                    r("xiaoji") = cs("Price") * cs("chargeCycle")
            End Select
        Next
        ' The new serial is the current time down to the second, in the form yyyyMMddHHmmss.
        Tables("收费管理_sfzongjiTab").Current("Serial") = Format(Now, "yyyyMMddHHmmss")
        Tables("收费管理_waterTab").Filter = "roomID = " & room("ID")
        ' 重新筛选后 019_part 的 AfterFilter 写入应收合计和实收合计
        Dim xuanze As Foxtable.WinForm.CheckBox = e.Form.Controls("选择收费项")
        ' When the box is checked, every computed line is shown; otherwise only lines whose select
        ' is True are shown.
        If xuanze.Checked Then
            ChargeTable.Filter = ""
        Else
            ChargeTable.Filter = "select = 1"
        End If
    End Sub

    '收费表中加一行选中的费用项目, 取费用设置的名称、单价、单位和类型
    Private Function AddChargeLine(t As Foxtable.Table, cs As Foxtable.DataRow) As Foxtable.Row
        Dim r As Foxtable.Row = t.AddNew()
        r("select") = True
        r("freeID") = cs("ID")
        r("roomID") = cs("roomID")
        r("freeName") = cs("freeName")
        r("Price") = cs("Price")
        r("Unit") = cs("Unit")
        r("freeType") = cs("freeType")
        Return r
    End Function

    '收费管理 下一条: 欠费状态下转到下一个欠费房间, 重新计算收费
    Public Sub 收费管理_下一条_Click(ByVal e As Foxtable.ControlEventArgs)
        ' Stepping only happens while the daily-management list is filtered to rooms in arrears.
        If Forms("日常管理").Controls("fwFilter").Value = "欠费" Then
            Dim lv As Foxtable.WinForm.ListView = Forms("日常管理").Controls("fwLvw")
            ' The list position is moved first and qdwz is clicked, and btn_sx runs last so that
            ' it recomputes after qdwz has handled the new position.
            lv.Position = lv.Position + 1
            Dim btn As Foxtable.WinForm.Button = Forms("日常管理").Controls("qdwz")
            btn.PerformClick()
            Dim btn1 As Foxtable.WinForm.Button = e.Form.Controls("btn_sx")
            btn1.PerformClick()
        End If
    End Sub

    '收费管理 临时收费: 打开临时收费窗口
    Public Sub Button_临时收费_Click(ByVal e As Foxtable.ControlEventArgs)
        Forms("临时收费").Open()
    End Sub

    '收费记账(房间菜单): 打开收费管理, 为当前房间收费
    Public Sub Button_去收费_Click(ByVal e As Foxtable.ControlEventArgs)
        Forms("收费管理").Open()
        ' The calling room menu form is closed once 收费管理 is open.
        e.Form.Close()
    End Sub

    '退费记账(房间菜单): 打开收费管理的退费记账页, 为当前房间退费
    Public Sub Button_去退费_Click(ByVal e As Foxtable.ControlEventArgs)
        Forms("收费管理").Open()
        Dim tab As Foxtable.WinForm.TabControl = Forms("收费管理").Controls("TabControl1")
        tab.SelectedIndex = 1
        e.Form.Close()
    End Sub

    '临时收费 窗体加载: 建立临时收费表, 为当前房间开一张新的收费单(Waterfee.Current), 临时收费记在这张单上
    Public Sub 临时收费_AfterLoad(ByVal e As Foxtable.FormEventArgs)
        Dim room As Foxtable.Row = Tables("fangwuTable").Current
        Dim st As Foxtable.Table = Tables("临时收费_settingTable")
        ' The settings grid shows only this room's enabled temporary items.
        st.Filter = "roomID = " & room("ID") & " and freeType = '临时收费' and OKfree = 1"
        st.ExtendLastCol = True

        Dim TableBuilder As New DataTableBuilder("临时收费表")
        With TableBuilder
            .AddDef("select", GetType(Boolean), "", "选")
            .AddDef("freeID", GetType(Integer), "", "费用ID")
            .AddDef("roomID", GetType(Integer), 16, "", "房间ID")
            .AddDef("freeName", GetType(String), 8, "", "费用名称")
            .AddDef("Price", GetType(Single), "", "单价")
            .AddDef("shuliang", GetType(Double), "", "数量")
            .AddDef("Unit", GetType(String), 8, "", "单位")
            .AddDef("freeType", GetType(String), 8, "", "费用类型")
            .AddDef("xiaoji", GetType(Double), "", "小计")
        End With
        With Tables("临时收费_ChTable")
            .DataSource = TableBuilder.BuildDataSource
            .SetColVisibleWidth("freeName|100|Price|80|shuliang|80|Unit|60|xiaoji|100")
            .AllowEdit = True
            .ExtendLastCol = True
            ' A grand total row is turned on, and it sums the 小计 column.
            .GrandTotal = True
            .Cols("xiaoji").GrandTotal = True
        End With

        ' A new unsaved bill is added as Waterfee's current row, and its ID is copied from
        ' _Identify.
        Dim sfdan As Foxtable.Row = Tables("Waterfee").AddNew()
        sfdan("ID") = sfdan("_Identify")
        sfdan("louID") = room("louID")
        sfdan("roomID") = room("ID")
        sfdan("rentID") = Tables("RentManagement").Current("ID")
        sfdan("ChargeType") = "收费"
        sfdan("payDate") = Date.Today
        ' The serial is built from the current time in the same form as in 收费管理_btn_sx_Click.
        sfdan("Serial") = Format(Now, "yyyyMMddHHmmss")
        sfdan("opType") = "收费"
        sfdan("PrintTimes") = "打印"
    End Sub

    '临时收费 btn_sx: 列出当前房间选定的临时收费项目, 合计(018_My)写入当前收费单
    Public Sub 临时收费_btn_sx_Click(ByVal e As Foxtable.ControlEventArgs)
        Dim room As Foxtable.Row = Tables("fangwuTable").Current
        Dim Tmp_Table As Foxtable.Table = Tables("临时收费_ChTable")
        ' The grid is cleared, and each selected temporary item gets one line with quantity 1, so
        ' its subtotal equals its price.
        Tmp_Table.DataTable.DeleteFor("")
        For Each cs As Foxtable.DataRow In DataTables("CostSetting").Select("roomID = " & room("ID") & " and freeType = '临时收费' and selected = 1 and OKfree = 1", "sortID")
            Dim r As Foxtable.Row = AddChargeLine(Tmp_Table, cs)
            r("shuliang") = 1
            r("xiaoji") = cs("Price")
        Next
        ' The filter is cleared so that every rebuilt line is visible.
        Tmp_Table.Filter = ""
    End Sub

    '临时收费 关闭: 没有收费(未保存)的临时收费单不保留
    Public Sub 临时收费_AfterClose(ByVal e As Foxtable.FormEventArgs)
        ' RejectChanges drops every unsaved change in Waterfee, including the bill added in
        ' 临时收费_AfterLoad.
        DataTables("Waterfee").RejectChanges()
    End Sub

End Module
