' Handles form and control events for managing buildings, floors and charges: it shapes and
' filters the batch-edit grid, builds a payment ledger with subtotals, adds buildings or floors,
' and wires up navigation and detail forms. Buildings and floors share fangwuTable. A building row
' has fuID 0, and a floor row's fuID holds its building's ID. The fwTree nodes mirror this: the
' Name of each node is the row ID, level 1 nodes are buildings and level 2 nodes are floors.
' Option Compare Text makes every string "=" test in the file case-insensitive.
Option Compare Text
Imports Foxtable
Imports Foxtable.Interface
Imports System.Data.OleDb

Partial Module UserCode
    ''' <summary>
    ''' Sets the batch-edit grid's columns from the chosen edit field, then filters the grid by the
    ''' tree's selected node. On a building node, editing room names lists the building's children
    ''' (fuID equal to the node ID), while any other field shows only the building row itself. On a
    ''' floor node the grid lists the rows under that floor. A level 0 node leaves the filter as it
    ''' was.
    ''' </summary>
    Sub A3cyuKkwPBv4eWukz(ByVal e As Foxtable.ControlEventArgs)
        Dim comb_value = e.Sender.selectedvalue
        If comb_value = "房间名字" Then
            ' Each argument is a series of column-and-width pairs, and fwName is kept first in
            ' every layout.
            Tables("基础设置_TablePigai").SetColVisibleWidth("fwName|120")
        ElseIf comb_value = "房间面积" Then
            Tables("基础设置_TablePigai").SetColVisibleWidth("fwName|120|fwArea|120")
        ElseIf comb_value = "房间类型" Then
            Tables("基础设置_TablePigai").SetColVisibleWidth("fwName|120|housingType|120")
        ElseIf comb_value = "收费提醒" Then
            Tables("基础设置_TablePigai").SetColVisibleWidth("fwName|120|reminderMode|100|tiqianDay|100|IsCheck|100|IndSetting|60")
        ElseIf comb_value = "收费免审" Then
            Tables("基础设置_TablePigai").SetColVisibleWidth("fwName|120|IsCheck|120")
        ElseIf comb_value = "物业类型" Then
            Tables("基础设置_TablePigai").SetColVisibleWidth("fwName|120|roompic|120")
        End If

        Dim fang_fw As Foxtable.WinForm.TreeView = e.Form.Controls("fwTree")
        Select Case fang_fw.SelectedNode.Level
            Case 1 '楼房
                If e.Sender.Value = "房间名字" Then
                    Tables("基础设置_TablePigai").Filter = "fuID = " & fang_fw.SelectedNode.Name
                Else
                    Tables("基础设置_TablePigai").Filter = "ID = " & fang_fw.SelectedNode.Name
                End If
            Case 2 '楼层
                Tables("基础设置_TablePigai").Filter = "fuID = " & fang_fw.SelectedNode.Name
        End Select

    End Sub
    ''' <summary>
    ''' Shows a date as year, month and day with Chinese unit characters.
    ''' </summary>
    Sub AOVkamh6TX70zIO5e(ByVal e As Foxtable.FormattingEventArgs)
        e.Text = Format(e.Value, "yyyy年MM月dd日")
    End Sub
    ''' <summary>
    ''' Ledger analysis: selects Waterfee rows dated inside the picked range with Houston = 1,
    ''' optionally narrowed by operation type and building, and sorted by payDate then louID. It
    ''' writes one output row per payment, spreads that payment's ChargeDetails amounts into
    ''' matching columns, then adds subtotals by 收费日期 and a grand total.
    ''' </summary>
    Sub AXecsMAKPR3fNFptz(ByVal e As Foxtable.ControlEventArgs)
        '流水账分析
        Dim Table_feiyong As Table = Tables("Waterfee")
        Dim Table_mingxi As Table = Tables("ChargeDetails")
        Dim Table_fangwu As Table = Tables("fangwuTable")
        Dim Table_rentManagement As Table = Tables("RentManagement")
        Dim Table_customer As Table = Tables("customerInfo")
        Dim Drs_shoufei As New List(Of DataRow)
        Dim Drs_mingxi As New List(Of DataRow)
        Dim dr_house As DataRow


        Dim comb_lslf As Foxtable.WinForm.ComboBox = e.Form.Controls("Comb_lslf")
        ' Single quotes are doubled so a name containing an apostrophe stays inside the filter
        ' literal. The lookup only matches top-level rows (fuID = 0).
        dr_house = Table_fangwu.DataTable.Find("fwName = '" & Replace(comb_lslf.Value, "'", "''") & "' and fuID = 0")
        Dim date_start As Foxtable.WinForm.DateTimePicker = e.Form.Controls("流水时段开始")
        Dim date_end As Foxtable.WinForm.DateTimePicker = e.Form.Controls("流水时段结束")
        Dim comb_shouFaye As Foxtable.WinForm.ComboBox = e.Form.Controls("Comb_jzlx")
        ' If a named building is not found, or the type combo holds none of the three values,
        ' Drs_shoufei stays empty and the output table is simply cleared.
        If e.Form.Controls("Comb_lslf").Value = "全部楼房" Then
            Select Case comb_shouFaye.Value
                Case "全部"
                    ' Dates are wrapped in # because that is the date-literal form in DataTable
                    ' filter expressions.
                    Drs_shoufei = Table_feiyong.DataTable.Select("payDate > = #" & date_start.Value & "# and payDate <= #" & date_end.Value & "# and Houston = 1", "payDate ,louID")
                Case "收入"
                    Drs_shoufei = Table_feiyong.DataTable.Select("payDate > = #" & date_start.Value & "# and payDate <= #" & date_end.Value & "# and Houston = 1 and opType = '收费'", "payDate ,louID")
                Case "支出"
                    Drs_shoufei = Table_feiyong.DataTable.Select("payDate > = #" & date_start.Value & "# and payDate <= #" & date_end.Value & "# and Houston = 1 and opType = '退费'", "payDate ,louID")
            End Select
        Else
            If dr_house IsNot Nothing Then
                Select Case comb_shouFaye.Value
                    Case "全部"
                        Drs_shoufei = Table_feiyong.DataTable.Select("payDate > = #" & date_start.Value & "# and payDate <= #" & date_end.Value & "# and Houston = 1 and louID = " & dr_house("ID"), "payDate ,louID")
                    Case "收入"
                        Drs_shoufei = Table_feiyong.DataTable.Select("payDate > = #" & date_start.Value & "# and payDate <= #" & date_end.Value & "# and Houston = 1 and opType = '收费' and louID = " & dr_house("ID"), "payDate ,louID")
                    Case "支出"
                        Drs_shoufei = Table_feiyong.DataTable.Select("payDate > = #" & date_start.Value & "# and payDate <= #" & date_end.Value & "# and Houston = 1 and opType = '退费' and louID = " & dr_house("ID"), "payDate ,louID")
                End Select
            End If
        End If
        Dim Table_output As Table = Tables("财务中心_Table_按流水")
        Table_output.StopRedraw()
        ' Removes the previous results so each run starts from an empty table.
        Table_output.DataTable.DeleteFor()
        Dim sum_total As Double
        Dim str_jihe As String
        For Each dr As DataRow In Drs_shoufei
            Dim row_add As Foxtable.Row = Table_output.AddNew()
            row_add("收费日期") = dr("payDate")
            row_add("流水号") = dr("Serial")
            ' dr_house is reused as a scratch variable, in turn holding the room row, the rental
            ' row and the customer row.
            dr_house = Table_fangwu.DataTable.Find("ID = " & dr("roomID"))
            If dr_house IsNot Nothing Then
                row_add("楼房名称") = Table_fangwu.DataTable.Find("ID = " & dr("louID")).Item("fwName")
                row_add("房间名称") = dr_house("fwName")
            End If

            row_add("收款方式") = dr("payment")
            ' The payer is resolved through rentID, then RentManagement.customerID, then
            ' customerInfo.customerName. It stays blank if either link is missing.
            dr_house = Table_rentManagement.DataTable.Find("ID = " & dr("rentID"))
            If dr_house IsNot Nothing Then
                dr_house = Table_customer.DataTable.Find("ID = " & dr_house("customerID"))
                If dr_house IsNot Nothing Then
                    row_add("付款人") = dr_house("customerName")
                End If
            End If
            row_add("操作类型") = dr("opType")
            ' Serial is concatenated unquoted, so it is compared as a number.
            Drs_mingxi = Table_mingxi.DataTable.Select("Serial = " & dr("Serial"))
            ' Reset for each payment so that 合计 holds only this row's details.
            sum_total = 0
            ' A numeric column whose name equals a detail's freeName receives that detail's
            ' xiaoji. For example, details 水费 30 and 电费 50 fill those two columns and give 合计 =
            ' 80. Two details with the same freeName both add to the sum, but the cell keeps only
            ' the later amount.
            For Each col As Col In Table_output.Cols
                If col.IsNumeric Then
                    For Each dr_mingxi As DataRow In Drs_mingxi
                        If col.Name = dr_mingxi("freeName") Then
                            row_add(col.Name) = dr_mingxi("xiaoji")
                            sum_total += dr_mingxi("xiaoji")
                            ' The list keeps one name for every matched detail, repeats included,
                            ' and is used below as the set of columns the subtotals sum.
                            str_jihe &= col.Name & ","
                        End If
                    Next
                    If row_add(col.Name) = 0 Then
                        row_add(col.Name) = 0
                    End If
                End If
            Next
            row_add("合计") = sum_total
        Next
        ' 合计 is appended last, so with no payments the subtotal list is just "合计".
        str_jihe &= "合计"
        '格式设置
        Table_output.ResumeRedraw()
        Dim Table_liushui As Table = Tables("财务中心_Table_按流水")
        '用分组的方式实现分组求和
        Table_liushui.SubtotalGroups.Clear()
        Table_liushui.ClearSubtotal()
        ' The checkbox decides whether subtotal rows appear above or below their data.
        Table_liushui.GroupAboveData = e.Form.Controls("IsAbove_按流水").Checked

        Table_liushui.TreeVisible = True
        Table_liushui.SpillNode = True
        Dim Sub_month As New SubtotalGroup
        Sub_month.Aggregate = AggregateEnum.Sum
        Sub_month.GroupOn = "收费日期"
        Sub_month.TotalOn = str_jihe
        ' {0} is replaced by each group's 收费日期 value.
        Sub_month.Caption = "{0}月 小计"
        Table_liushui.SubtotalGroups.Add(Sub_month)
        '加上整体分组
        Sub_month = New SubtotalGroup
        Sub_month.Aggregate = AggregateEnum.Sum
        ' Grouping on "*" treats the whole table as one group, which produces the grand total row.
        Sub_month.GroupOn = "*"
        Sub_month.TotalOn = str_jihe
        Sub_month.Caption = "总计"
        Table_liushui.SubtotalGroups.Add(Sub_month)
        Table_liushui.Subtotal()
    End Sub
    ''' <summary>
    ''' Confirms the add-building or add-floor dialog, whose mode comes from the main form's btn_sx
    ''' caption. A new name is rejected if a sibling with the same name already exists: among
    ''' top-level rows for a building, or among children of the selected node for a floor. After
    ''' saving, the tree is rebuilt from fangwuTable, a node matching the entered name is selected,
    ''' and the dialog closes.
    ''' </summary>
    Sub ARiTIrNjWmdIthXl4(ByVal e As Foxtable.ControlEventArgs)
        e.Form.Text = Forms("基础设置").Controls("btn_sx").Text      '设置窗体名称

        Dim textname As Foxtable.WinForm.TextBox = e.Form.Controls("TextName")
        Dim fang_System As Foxtable.WinForm.TreeView = Forms("基础设置").Controls("fwTree")
        Dim fangwutable As Foxtable.Table = Tables("fangwuTable")
        Dim dr_fang As DataRow
        Dim node_louming, node_loufang As Foxtable.WinForm.TreeNode
        Select Case e.Form.Text
            Case "新增楼房"
                dr_fang = fangwutable.DataTable.Find("fwName = '" & Replace(textname.Value, "'", "''") & "' and fuID = 0")
                If dr_fang IsNot Nothing Then
                    MessageBox.Show("已经存在相同名称的楼房了,请使用其他名字!", "提示")

                    Exit Sub
                End If
                Dim Row_add As Row = fangwutable.AddNew
                ' The ID is copied from the table's auto-number column.
                Row_add("ID") = Row_add("_Identify")
                Row_add("louID") = 0
                Row_add("fuID") = 0
                Row_add("fwName") = textname.Value
                Row_add("levelType") = "楼房"
                Dim num_input As Integer = 10
                Dim Table_CS As DataTable = DataTables("CostSetting")
                ' Each new building gets 10 CostSetting rows with senID and sortID running 1 to 10
                ' and lfID 0. Each row's ID is copied from its auto-number column.
                For i As Integer = 1 To num_input
                    ' CostSetting rows are linked to the new building through roomID.
                    Dim dr_KF As DataRow = Table_CS.AddNew(1)
                    dr_KF.Item("selected") = False
                    dr_KF.Item("roomID") = Row_add("ID")
                    dr_KF.Item("senID") = i
                    dr_KF.Item("lfID") = 0
                    dr_KF.Item("sortID") = i
                    dr_KF.Item("ID") = dr_KF.Item("_Identify")
                Next
                ' Saved here, so the cost rows are stored even though fangwuTable is saved
                ' afterwards.
                Table_CS.Save()
            Case "新增楼层" '添加楼层
                dr_fang = fangwutable.DataTable.Find("fwName = '" & Replace(textname.Value, "'", "''") & "' and fuID = " & fang_System.SelectedNode.Name)
                If dr_fang IsNot Nothing Then
                    MessageBox.Show("已经存在相同名称的楼层了,请使用其他名字!", "提示")

                    Exit Sub
                End If
                Dim Row_add As Row = fangwutable.AddNew
                Row_add("ID") = Row_add("_Identify")
                ' The floor's parent and building are both the selected node's ID.
                Row_add("fuID") = fang_System.SelectedNode.Name
                Row_add("louID") = fang_System.SelectedNode.Name
                Row_add("fwName") = textname.Value

                Row_add("housingType") = "单间"
                Row_add("roompic") = "H_fw_"
                Row_add("usingState") = 1
                Row_add("addDate") = Date.Today
                Row_add("addPeople") = User.Name

                Row_add("remindDate") = 1

                Row_add("levelType") = "楼层"
        End Select
        ' Saved before the rebuild so the new row is read back together with the other rows.
        DataTables("fangwuTable").Save()
        fang_System.Nodes.Clear()
        fang_System.StopRedraw()
        node_louming = fang_System.Nodes.Add("我的楼房", "我的楼房", "Home.ico")
        ' Only rows with usingState = 1 become nodes. Buildings go under the 我的楼房 root, and their
        ' floors go beneath them.
        For Each dr_fang In fangwutable.DataTable.Select("[fuID] = 0 and usingState = 1")
            node_loufang = node_louming.Nodes.Add(dr_fang("ID"), dr_fang("fwName"), "Home.ico")
            For Each dr_fang_loufang In fangwutable.DataTable.Select("[fuID] = " & dr_fang("ID") & " and usingState = 1")
                node_loufang.Nodes.Add(dr_fang_loufang("ID"), dr_fang_loufang("fwName"), "Field.ico")
                ' A floor whose name matches selects and expands its parent building node rather
                ' than the floor itself. A later match overrides an earlier one.
                If dr_fang_loufang("fwName") = textname.Value Then
                    fang_System.SelectedNode = node_loufang
                    node_loufang.ExpandAll()
                End If
            Next
            If dr_fang("fwName") = textname.Value Then
                fang_System.SelectedNode = node_loufang
                node_loufang.ExpandAll()
            End If
        Next
        fang_System.ResumeRedraw()
        e.Form.Close()

    End Sub
    Sub AMp5Idc9jOd1kgK3V(ByVal e As Foxtable.FormattingEventArgs)
        ' Shows the raw value as the cell text.
        e.Text = e.Value
    End Sub
    ''' <summary>
    ''' Discards unsaved edits to the current rental row and all pending customerInfo changes. The
    ''' row-count checks skip this when a table holds no rows.
    ''' </summary>
    Sub AUesBORnX22fUyz7l(ByVal e As Foxtable.FormEventArgs)
        If DataTables("RentManagement").DataRows.Count > 0 Then
            Tables("RentManagement").Current.Reject()
        End If
        If DataTables("customerInfo").DataRows.Count > 0 Then
            DataTables("customerInfo").RejectChanges()
        End If
    End Sub
    Sub AzSZJtlDWejP8qT1i(ByVal e As Foxtable.ControlEventArgs)
        ' 全部楼房 is the entry the ledger handler reads as "no building filter". It is followed by
        ' the names of active top-level buildings.
        e.Sender.ComboList = "全部楼房|" & DataTables("fangwuTable").GetComboListString("fwName", "fuID = 0 and usingState = 1")
    End Sub
    Sub ALmtVrjK9mnCuyB1g(ByVal e As Foxtable.ControlEventArgs)
        Dim btn_shaixuan As Foxtable.WinForm.Button = e.Form.Controls("btn_sx")
        ' Re-runs the filtering that the btn_sx button performs.
        btn_shaixuan.PerformClick()
    End Sub
    ''' <summary>
    ''' Prepares the charge-detail form for the payment that is current in 房间管理_freeTable. Both
    ''' grids are filtered to that payment's Serial, and a grand total is added for xiaoji.
    ''' </summary>
    Sub AIjCs34kN7E6gyRWU(ByVal e As Foxtable.FormEventArgs)
        Dim Table_xq As Foxtable.Table = Tables("收费详情_xqTable")
        Table_xq.ExtendLastCol = True
        Table_xq.Cols("xiaoji").GrandTotal = True
        Table_xq.GrandTotal = True

        Table_xq.Filter = "Serial = " & Tables("房间管理_freeTable").Current("Serial")
        Table_xq = Nothing
        Dim Table_total As Foxtable.Table = Tables("收费详情_sfzongjiTab")
        Table_total.ExtendLastCol = True
        Table_total.Filter = "Serial = " & Tables("房间管理_freeTable").Current("Serial")
        ' When the total record's Houston is True, the remark box and the save button are
        ' disabled; otherwise both are enabled.
        If Table_total.Current("Houston") = True Then
            e.Form.Controls("beizhu").Enabled = False

            e.Form.Controls("保存更新").Enabled = False
        Else
            e.Form.Controls("beizhu").Enabled = True

            e.Form.Controls("保存更新").Enabled = True
        End If
        Table_total = Nothing
    End Sub
    Sub AGuge7QU0FZjtsnUg(ByVal e As Foxtable.ControlEventArgs)
        Dim Table_output As Table = Tables("财务中心_Table_shenhe")
        ' Steps the review grid back one row, then clicks 填数据 so the form is refilled for that
        ' row.
        Table_output.Position -= 1
        Table_output = Nothing
        Dim btn_tianshuju As Foxtable.WinForm.Button = e.Form.Controls("填数据")
        btn_tianshuju.PerformClick()
    End Sub
    Sub AnXZ1HkM5ZX3JkNpW(ByVal e As Foxtable.ControlEventArgs)
        e.Form.Close()
    End Sub
    Sub ApsXDafnzlb0j549z(ByVal e As Foxtable.TreeViewEventArgs)
        ' The level 0 root has no table row, so only building and floor nodes move fangwuTable's
        ' current row to the record whose ID is the node Name.
        If e.Node.Level <> 0 Then
            Dim dr_fang As DataRow = DataTables("fangwuTable").Find("ID = " & e.Node.Name)
            Dim fangwutable = Tables("fangwuTable")

            Dim fangwutable_index = fangwutable.FindRow(dr_fang)
            fangwutable.Position = fangwutable_index
            fangwutable = Nothing
        End If
        Dim Tab_control As Foxtable.WinForm.TabControl = e.Form.Controls("Tab_loufang")
        Dim comb_pigai As Foxtable.WinForm.ComboBox = e.Form.Controls("CombPigai")
        Select Case Tab_control.SelectedIndex
            Case 0 '楼房
                Dim btn_shaixuan As Foxtable.WinForm.Button = e.Form.Controls("btn_sx")
                btn_shaixuan.PerformClick()
            Case 1 '楼层批改
                ' Tab 1 repeats the batch-edit filter rules used by the edit-field combo, so
                ' switching nodes and switching fields give the same result.
                If e.Sender.SelectedNode.Level = 1 Then
                    If comb_pigai.Value = "房间名字" Then
                        Tables("基础设置_TablePigai").Filter = "fuID = " & e.Sender.SelectedNode.Name
                    Else
                        Tables("基础设置_TablePigai").Filter = "ID = " & e.Sender.SelectedNode.Name
                    End If
                ElseIf e.Sender.SelectedNode.Level = 2 Then
                    Tables("基础设置_TablePigai").Filter = "fuID = " & e.Sender.SelectedNode.Name

                End If

        End Select

    End Sub

End Module
