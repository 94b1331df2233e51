' Keeps a rental ledger's building tree and related screens in step with fangwuTable, where a row
' with fuID = 0 is a building and any other row holds its parent row's ID in fuID.
' microCode_GetFangFruted rebuilds the 基础设置 tree with row IDs as node names. The tree events then
' rename rows through those IDs, update the 日常管理 combo boxes and pick which right-click menu items
' to show. Button_房间流水查询_Click collects Waterfee rows for a building, floor or room, spreads each
' row's ChargeDetails amounts across the 财务中心 grid and adds subtotals. Option Compare Text makes
' this file's string comparisons, such as node text against combo values, ignore case.
Option Compare Text
Imports System
Imports System.Windows.Forms
Imports Foxtable
Imports Foxtable.Extension
Imports Foxtable.Recordset
Imports Foxtable.Network
Imports Foxtable.DynamicData
Imports Microsoft.VisualBasic


Partial Public Module UserCode

   '树节点编辑后事件，相应代码加到事件最后
   'TreeView: 当前树控件；Node: 当前节点；NewText: 编辑后的节点名称
   Sub fwTree_AfterTreeNodeEdit(e As Foxtable.TreeNodeEditEventArgs)
       '主要是检查重名，和同时修改楼层表中的外键值
       Dim fw_tree As Foxtable.DataTable = DataTables("fangwuTable") '代表租房表
       ' fwLvw is used only in the floor case, where its first group header takes the new name.
       Dim list_fw As Foxtable.WinForm.ListView = e.Form.Controls("fwLvw")
       '名称为空的话，不允许修改成功
       If e.NewText = "" Then
           MessageBox.Show("名称不可以为空!", "提示", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
           e.Cancel = True
           Exit Sub
       End If
       ' The root at level 0 has no case, so a rename there changes the tree node only and nothing
       ' is saved.
       Select Case e.Node.Level
           ' The duplicate check looks only at buildings, the rows with fuID = 0. Single quotes
           ' are doubled so a name containing an apostrophe stays inside the filter literal.
           Case 1 '楼房
               '检查重名
               If fw_tree.Find("[fwName] = '" & Replace(e.NewText, "'", "''") & "' and [fuID] =  0") IsNot Nothing Then
                   MessageBox.Show("已经有相同名称的楼房了", "提示", MessageBoxButtons.OK, MessageBoxIcon.Error)
                   e.Cancel = True
                   Exit Sub
               End If
               '修改树
               fw_tree.ReplaceFor("fwName", e.NewText, "[ID] = " & e.Node.Name)
               ' The row whose ID equals the node's Name has just been renamed. e.Node.Text is
               ' used as the old name, so if the open 日常管理 form shows it in fwLouFang, that box
               ' moves to the new name.
               If Forms("日常管理").Opened = True Then
                   If e.Node.Text = Forms("日常管理").Controls("fwLouFang").Value Then
                       Forms("日常管理").Controls("fwLouFang").Value = e.NewText '同时修改控件的值
                   End If
               End If
           ' The duplicate check for floors is scoped to the parent building's ID, so two
           ' buildings may each have a floor with the same name.
           Case 2 '楼层
               '检查重名
               If fw_tree.Find("[fwName] = '" & Replace(e.NewText, "'", "''") & "' and [fuID] =  " & e.Node.ParentNode.Name) IsNot Nothing Then
                   MessageBox.Show("已经有相同名称的楼层了", "提示", MessageBoxButtons.OK, MessageBoxIcon.Error)
                   e.Cancel = True
                   Exit Sub
               End If
               '同时修改listview的标题
               list_fw.Groups(0).Text = e.NewText
               '修改树
               fw_tree.ReplaceFor("fwName", e.NewText, "[ID] = " & e.Node.Name)
               ' When the boxes show the renamed floor of its building, only the floor value
               ' changes. Otherwise its list is rebuilt from the building chosen in fwLouFang,
               ' after ReplaceFor, so the new name is already in it.
               If Forms("日常管理").Opened = True Then
                   Dim fw_combo_lf As Foxtable.WinForm.ComboBox = Forms("日常管理").Controls("fwLouFang")
                   Dim fw_combo_lc As Foxtable.WinForm.ComboBox = Forms("日常管理").Controls("fwLouCeng")
                   If e.Node.Text = fw_combo_lc.Value AndAlso e.Node.ParentNode.Text = fw_combo_lf.Value Then
                       fw_combo_lc.Value = e.NewText
                   Else
                       ' The selected item of fwLouFang is the building's row. Its ID limits the
                       ' list to that building's floors, and 全部 is put first and selected, so the
                       ' floor filter resets to all.
                       Dim lf_row As Foxtable.DataRow = fw_combo_lf.SelectedItem
                       fw_combo_lc.ComboList = DataTables("fangwuTable").GetComboListString("fwName", "[fuID] = " & lf_row("ID"), "")
                       fw_combo_lc.Items.Insert(0, "全部")
                       fw_combo_lc.SelectedValue = "全部"
                   End If
               End If
       End Select
   End Sub

   '树控件选择节点后事件，相应代码加到事件最后
   'TreeView: 当前树控件；Node: 当前节点
   Sub fwTree_AfterSelect(e As Foxtable.TreeViewEventArgs)
       ' Every selection puts the node straight into label edit. The rename handler above then
       ' runs when that edit ends.
       e.Sender.Select()
       e.Sender.BeginEdit()
   End Sub

    '树控件鼠标按下事件，相应代码加到事件最后
   '(e.X, e.Y)为鼠标相对控件的位置
    Sub fwTree_MouseDown(e As Foxtable.ControlMouseEventArgs)
        '右键的话弹出右键菜单
        If e.Button = MouseButtons.Right AndAlso e.Sender.SelectedNode IsNot Nothing Then
            Dim stripFw As Foxtable.WinForm.Strip = e.Form.Strips("楼房树右键菜单")
            ' Visibility by level: the root offers only 新增楼房. A building offers editing it, adding
            ' a floor, deleting it and the 横线1 separator. A floor offers editing it, adding a room
            ' and deleting it. Any deeper node keeps whatever the previous right click left
            ' visible.
            Select Case e.Sender.SelectedNode.Level
                Case 0 '根节点我的楼房
                    stripFw.Items("新增楼房").Visible = True
                    stripFw.Items("编辑楼房").Visible = False
                    stripFw.Items("新增楼层").Visible = False
                    stripFw.Items("编辑楼层").Visible = False
                    stripFw.Items("新增房间").Visible = False
                    stripFw.Items("删除楼房").Visible = False
                    stripFw.Items("删除楼层").Visible = False
                    stripFw.Items("横线1").Visible = False
                Case 1 '楼房
                    stripFw.Items("新增楼房").Visible = False
                    stripFw.Items("编辑楼房").Visible = True
                    stripFw.Items("新增楼层").Visible = True
                    stripFw.Items("编辑楼层").Visible = False
                    stripFw.Items("新增房间").Visible = False
                    stripFw.Items("删除楼房").Visible = True
                    stripFw.Items("删除楼层").Visible = False
                    stripFw.Items("横线1").Visible = True
                Case 2 '楼层
                    stripFw.Items("新增楼房").Visible = False
                    stripFw.Items("编辑楼房").Visible = False
                    stripFw.Items("新增楼层").Visible = False
                    stripFw.Items("编辑楼层").Visible = True
                    stripFw.Items("新增房间").Visible = True
                    stripFw.Items("删除楼房").Visible = False
                    stripFw.Items("删除楼层").Visible = True
                    stripFw.Items("横线1").Visible = True
            End Select
            ' The menu opens at the mouse point relative to the tree.
            e.Sender.ShowContextStrip(e.X, e.Y, stripFw)
        End If
    End Sub
    '打开资料文件夹
    Sub Button_资料文件夹_Click(e As Foxtable.ControlEventArgs)
        Forms("资料文件夹").Open()
    End Sub

    '新增楼房窗体打开后事件，相应代码加到事件最后
   Sub Form_新增楼房_AfterOpen(e As Foxtable.FormEventArgs)
       '初始化单元格
       Dim dtbDataSource As New DataTableBuilder("设置楼层")
       ' 楼层名称 and 单位 are strings limited to 8 and 2 characters. Build must run before
       ' BuildDataSource hands the structure to the grid.
       dtbDataSource.AddDef("楼层名称", GetType(String),8)
       dtbDataSource.AddDef("房间数量", GetType(Integer))
       dtbDataSource.AddDef("单位", GetType(String),2)
       dtbDataSource.Build()
       '建立表的数据源
       Dim t As Table = Tables("新增楼房_Table1")
       t.DataSource = dtbDataSource.BuildDataSource()
       t.ExtendLastCol = True
       t.EnterKeyActionDown = True
       t.AllowEdit = True
       ' The argument lists column names and widths in turn: 120, 80 and 30.
       t.SetColVisibleWidth("楼层名称|120|房间数量|80|单位|30")
       For Each col As Col In t.Cols
           col.TextAlign = 2
           col.TextAlignFixed = 2
       Next
   End Sub

    Sub Button_押金打印_Click(e As Foxtable.ControlEventArgs)
        ' The print form is opened before the calling form closes.
        Forms("押金A4打印").Open
        e.Form.Close
    End Sub

    Sub microCode_GetFangFruted(e As Foxtable.ControlEventArgs)
        Dim fw_tree As Table = Tables("fangwuTable")
        Dim tree_fw As Foxtable.WinForm.TreeView = Forms("基础设置").Controls("fwTree")
        ' The tree is cleared and the root added before the empty check. An empty table therefore
        ' leaves only 我的楼房, and the early exit happens before StopRedraw, which keeps it paired
        ' with ResumeRedraw.
        tree_fw.Nodes.Clear()
        Dim nodeFw_root As Foxtable.WinForm.TreeNode = tree_fw.Nodes.Add ("我的楼房","我的楼房","Home.ico")
        If fw_tree.DataTable.DataRows.Count = 0 Then
            Exit Sub
        End If
        tree_fw.StopRedraw
        ' Only rows with usingState = 1 appear. Node names are row IDs, which the rename and
        ' ledger handlers read back as e.Node.Name. Floors of an inactive building are never
        ' reached.
        For Each row As Foxtable.DataRow In fw_tree.DataTable.Select("[fuID] = 0 and usingState = 1")
            Dim nodeFw As Foxtable.WinForm.TreeNode = nodeFw_root.Nodes.Add(row("ID"), row("fwName"), "Home.ico")
            For Each row_louCeng As Foxtable.DataRow In fw_tree.DataTable.Select("[fuID] = " & row("ID") & " and usingState = 1")
                nodeFw.Nodes.Add(row_louCeng("ID"), row_louCeng("fwName"), "Field.ico")
            Next
            ' A building whose name matches the sender's text is selected and expanded. "刷新树"
            ' selects the first building instead, when there is one.
            If row("fwName") = e.Sender.Text Then
                ' Each matching building is expanded. If several names match, the last one stays
                ' selected.
                tree_fw.SelectedNode = nodeFw
                nodeFw.ExpandAll
            End If
        Next
        If e.Sender.Text = "刷新树" AndAlso tree_fw.Nodes(0).Nodes.Count > 0 Then
            tree_fw.SelectedNode = tree_fw.Nodes(0).Nodes(0)
            tree_fw.Nodes(0).Nodes(0).Expand
        End If
        ' ResumeRedraw is reached only after the tree has been filled.
        tree_fw.ResumeRedraw
    End Sub

    Sub Button_财务中心房间流水_Click(e As Foxtable.ControlEventArgs)
        ' MainTable is set before the form opens. The tab is chosen after Open so that its
        ' controls exist, and index 1 is the second tab.
        MainTable = Tables("Waterfee")
        Forms("财务中心").Open()
        Dim tab_finance As Foxtable.WinForm.TabControl = Forms("财务中心").Controls("TabControl1") '房间流水
        tab_finance.SelectedIndex = 1
    End Sub

    '打开水电抄表窗体
    Sub Button_水电抄表_Click(e As Foxtable.ControlEventArgs)
        Forms("水电抄表").Open()
    End Sub

    Sub Label_租金_Formatting(e As Foxtable.FormattingEventArgs)
        Dim cost_charge As Table = Tables("CostSetting")
        ' This looks for the 租金 cost row of the room that is current in fangwuTable. When no row
        ' is found, e.Text is left unchanged.
        Dim charge_zj As Foxtable.DataRow =  cost_charge.DataTable.Find("roomID = " & Tables("fangwuTable").Current("ID") & "and freeName = '租金'")
        If charge_zj IsNot Nothing Then
            e.Text = charge_zj("Price") & " " &  charge_zj("Unit")
       End If
    End Sub

    Sub Button_房间流水查询_Click(e As Foxtable.ControlEventArgs) ' 得到房间流水数据源
        '声明各表
        Dim t_waterfee As Table = Tables("Waterfee")
        Dim t_Charges As Table = Tables("ChargeDetails")
        Dim t_house As Table = Tables("fangwuTable")
        Dim t_rentManagement As Table = Tables("RentManagement") '租务管理表
        Dim t_customer As Table = Tables("customerInfo") '客户表
        ' If the building name is not found, or the type is not 全部, 收入 or 支出, List_waterfee stays
        ' empty. The grid is then cleared and shows only totals.
        Dim List_waterfee As New List(Of Foxtable.DataRow)
        Dim List_charges As New List(Of Foxtable.DataRow)

        Dim house_combo_lf As Foxtable.WinForm.ComboBox = e.Form.Controls("Comb_fjlslf") '楼房
        ' fuID = 0 limits the name match to buildings.
        Dim row_lf As Foxtable.DataRow = t_house.DataTable.Find("fwName = '" & Replace(house_combo_lf.Value, "'", "''") & "' and fuID = 0")
        Dim dtp_kssj As Foxtable.WinForm.DateTimePicker = e.Form.Controls("房间流水开始")
        Dim dtp_jssj As Foxtable.WinForm.DateTimePicker = e.Form.Controls("房间流水结束")
        Dim combo_type As Foxtable.WinForm.ComboBox = e.Form.Controls("Comb_jzlx")
        Dim tree_room As Foxtable.WinForm.TreeView = e.Form.Controls("TreeView_房间流水")
        If row_lf Is Nothing = False Then
            ' In this tree, level 0 is a building, level 1 a floor and level 2 a room, and each
            ' node's Name holds its fangwuTable ID.
            Select Case tree_room.SelectedNode.Level
                Case 0 '楼房
                    Select Case combo_type.Value
                        Case "全部"
                            ' Both date bounds are inclusive, and rows must have Houston = 1. 收入
                            ' keeps opType 收费, 支出 keeps 退费, and results are ordered by payDate,
                            ' then louID.
                            List_waterfee = t_waterfee.DataTable.Select("payDate > = #" & dtp_kssj.Value & "# and payDate <= #" & dtp_jssj.Value & "# and Houston = 1 and louID = " & row_lf("ID"),"payDate ,louID")
                        Case "收入"
                            List_waterfee = t_waterfee.DataTable.Select("payDate > = #" & dtp_kssj.Value & "# and payDate <= #" & dtp_jssj.Value & "# and Houston = 1 and opType = '收费' and louID = " & row_lf("ID") ,"payDate ,louID")
                        Case "支出"
                            List_waterfee = t_waterfee.DataTable.Select("payDate > = #" & dtp_kssj.Value & "# and payDate <= #" & dtp_jssj.Value & "# and Houston = 1 and opType = '退费' and louID = " & row_lf("ID") ,"payDate ,louID")
                    End Select
                Case 1 '楼层
                    ' The floor's child rows are its rooms. Unlike the tree, this list has no
                    ' usingState filter.
                    Dim list_lc As List(Of Foxtable.DataRow) = t_house.DataTable.Select("fuID = " & tree_room.SelectedNode.Name)
                    Select Case combo_type.Value
                        Case "全部"
                            ' Rooms are queried one at a time and appended; the rows are put
                            ' in date order below.
                            For Each row_room As Foxtable.DataRow In list_lc
                                List_waterfee.AddRange(t_waterfee.DataTable.Select("payDate > = #" & dtp_kssj.Value & "# and payDate <= #" & dtp_jssj.Value & "# and Houston = 1 and roomID = " & row_room("ID"),"payDate ,louID" ))
                            Next
                        Case "收入"
                            For Each row_room As Foxtable.DataRow In list_lc
                                List_waterfee.AddRange (t_waterfee.DataTable.Select("payDate > = #" & dtp_kssj.Value & "# and payDate <= #" & dtp_jssj.Value & "# and Houston = 1 and opType = '收费'  and roomID = " & row_room("ID"),"payDate ,louID"))
                            Next
                        Case "支出"
                            For Each row_room As Foxtable.DataRow In list_lc
                                List_waterfee.AddRange (t_waterfee.DataTable.Select("payDate > = #" & dtp_kssj.Value & "# and payDate <= #" & dtp_jssj.Value & "# and Houston = 1 and opType = '退费'  and roomID = " & row_room("ID"),"payDate ,louID"))
                            Next
                    End Select
                    ' The rooms' rows are put in date order, as the subtotals on 收费日期 need.
                    List_waterfee.Sort(Function(a, b) Date.Compare(a("payDate"), b("payDate")))
                Case 2 '房间
                    Select Case combo_type.Value
                        Case "全部"
                            List_waterfee = t_waterfee.DataTable.Select("payDate > = #" & dtp_kssj.Value & "# and payDate <= #" & dtp_jssj.Value & "# and Houston = 1 and roomID = " & tree_room.SelectedNode.Name,"payDate ,louID")
                        Case "收入"
                            List_waterfee = t_waterfee.DataTable.Select("payDate > = #" & dtp_kssj.Value & "# and payDate <= #" & dtp_jssj.Value & "# and Houston = 1 and opType = '收费' and roomID = " & tree_room.SelectedNode.Name,"payDate ,louID")
                        Case "支出"
                            List_waterfee = t_waterfee.DataTable.Select("payDate > = #" & dtp_kssj.Value & "# and payDate <= #" & dtp_jssj.Value & "# and Houston = 1 and opType = '退费' and roomID = " & tree_room.SelectedNode.Name,"payDate ,louID")
                    End Select
            End Select
        End If
        '赋数据源
        Dim t As Table = Tables("财务中心_Table_房间流水")
        t.StopRedraw()
        ' An empty filter removes every row from the ledger grid before it is refilled.
        t.DataTable.DeleteFor("")
        Dim totalOn As String
        Dim foundRow As Foxtable.DataRow
        For Each row_zzb As Foxtable.DataRow In List_waterfee
            Dim newrow As Row = t.AddNew()
            newrow("收费日期") =  row_zzb("payDate")
            newrow("流水号") =  row_zzb("Serial")
            ' When the room row is missing, both the building and room names stay blank.
            foundRow = t_house.DataTable.Find("ID = " & row_zzb("roomID"))
            If foundRow Is Nothing = True Then
            Else
                newrow("楼房名称") = t_house.DataTable.Find("ID = " & row_zzb("louID"))("fwName")
                newrow("房间名称") = foundRow("fwName")
            End If
            newrow("收款方式") = row_zzb("payment")
            '由租务流水号找到客户
            foundRow = t_rentManagement.DataTable.Find("ID = " & row_zzb("rentID"))
            If foundRow Is Nothing = False Then
                foundRow = t_customer.DataTable.Find("ID = " & foundRow("customerID"))
                If foundRow Is Nothing = False Then
                    newrow("付款人") = foundRow("customerName")
                End If
            End If
            newrow("操作类型") = row_zzb("opType")
            ' Charge lines sharing the row's Serial are matched by freeName to numeric grid
            ' columns. For example, 租金 500 and 水费 30 fill those two columns, and 合计 becomes 530.
            List_charges = t_Charges.DataTable.Select("Serial = " &  row_zzb("Serial"))
            Dim he As Double = 0
            For Each col As Foxtable.Col In t.Cols
                If col.IsNumeric = True Then
                    For Each row_CostDetail As Foxtable.DataRow In List_charges
                        If col.Name = row_CostDetail("freeName") Then
                            newrow(col.Name) = row_CostDetail("xiaoji")
                            he += row_CostDetail("xiaoji")
                            ' totalOn gathers the names of matched columns for the subtotal
                            ' groups. A name is added at every match, so it may repeat.
                            totalOn = totalOn & col.Name & ","
                        End If
                    Next
                    If newrow(col.Name) = 0 Then
                        newrow(col.Name) = 0
                    End If
                End If
            Next
            newrow("合计") = he
        Next
        ' If nothing matched, totalOn is still Nothing, and concatenation yields just 合计.
        totalOn = totalOn & "合计"
        t.ResumeRedraw()
        '汇总设置
        t.SubtotalGroups.Clear()
        ' Old groups and subtotal rows are cleared so that repeated queries do not stack
        ' subtotals.
        t.ClearSubtotal()
        ' The checkbox decides whether subtotal rows sit above or below their data.
        t.GroupAboveData = e.Form.Controls("IsAbove_房间流水").Checked
        t.TreeVisible = True
        t.SpillNode = True
        Dim group As New Foxtable.SubtotalGroup()
        group.Aggregate = Foxtable.AggregateEnum.Sum
        ' Rows are grouped on 收费日期, and {0} in the caption takes each group's value.
        group.GroupOn = "收费日期"
        group.TotalOn = totalOn
        group.Caption = "{0}月 小计"
        t.SubtotalGroups.Add(group)

        Dim group2 As New Foxtable.SubtotalGroup()
        group2.Aggregate = Foxtable.AggregateEnum.Sum
        ' "*" groups all rows, giving the single 总计 row after the date subtotals.
        group2.GroupOn = "*"
        group2.TotalOn = totalOn
        group2.Caption = "总计"
        t.SubtotalGroups.Add(group2)

        t.Subtotal(False)
    End Sub

    '设备保存
   Sub Button_设备保存_Click(e As Foxtable.ControlEventArgs)
       ' Saves pending changes in the shebei table.
       DataTables("shebei").Save()
   End Sub

   Sub Button_关闭_Click(e As Foxtable.ControlEventArgs)
      e.Form.Close()
    End Sub

End Module
