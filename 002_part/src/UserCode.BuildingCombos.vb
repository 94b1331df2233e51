' Three handlers fill a room tree, filter a fee table and format a deposit cell from fangwuTable
' and CostSetting. The tree handler uses fuID as the parent link. Rows whose fuID equals the
' selected item's ID become first-level nodes. Rows whose fuID equals one of those nodes' IDs
' become its children. Both levels keep only rows with usingState = 1.
Imports Foxtable
Imports Foxtable.Design
Partial Public Module UserCode
    Sub AjFXeBqtN5RkS5OqW(ByVal e As Foxtable.ControlEventArgs)
        Dim treeNode As Foxtable.WinForm.TreeNode, dr As Foxtable.DataRow, dr1 As Foxtable.DataRow, dr2 As Foxtable.DataRow, table As Foxtable.Table
        table = Tables("fangwuTable")
        Dim treeView As Foxtable.WinForm.TreeView
        treeView = e.Form.Controls("TreeView_房间流水")
        '先清除原有项
        treeView.Nodes.Clear()
        '在根节点中添加一个项目
        Dim rootNode As Foxtable.WinForm.TreeNode = treeView.Nodes.Add("全部房间", "全部房间", "Home.ico")
        '添加节点
        If table.DataTable.DataRows.Count = 0 Then Exit Sub
        ' The root node is added before these checks, so an empty table or no selection leaves the
        ' tree holding only 全部房间.
        dr = e.Sender.SelectedItem
        If dr Is Nothing Then
            Exit Sub
        End If
        treeView.StopRedraw()
        '在第一级节点中按楼房添加
        For Each dr1 In table.DataTable.Select("[fuID] = " & dr.Item("ID") & " And usingState = 1")
            ' The node Name carries the row ID and the Text carries fwName.
            treeNode = rootNode.Nodes.Add(dr1.Item("ID"), dr1.Item("fwName"), "Home.ico")
            '在楼房下添加房间
            For Each dr2 In table.DataTable.Select("[fuID] = " & dr1.Item("ID") & " and usingState = 1")
                treeNode.Nodes.Add(dr2.Item("ID"), dr2.Item("fwName"), "Field.ico")
            Next
        Next
        treeView.ResumeRedraw()
        ' Nodes(0) is the 全部房间 root, so the rebuilt tree always starts with the root selected.
        treeView.SelectedNode = treeView.Nodes(0)
        treeView.ExpandAll()
    End Sub
    Sub Acsq4O7cMqcugizsR(ByVal e As Foxtable.ControlEventArgs)
        e.Form.Controls("Lab_房间标题").Text = "当前设置的是: 【" & e.Sender.Value & " 】 所有房间的费用项目"
        Dim table As Foxtable.Table, dr As Foxtable.DataRow
        table = Tables("基础设置_FreeTable")
        dr = e.Sender.SelectedItem
        If dr Is Nothing Then
            Exit Sub
        End If
        ' The fee table is narrowed to the rows whose roomID is the selected item's ID.
        table.Filter = "roomID = " & dr.Item("ID")
    End Sub
    Sub AVS78vX5qRDEpGEGZ(ByVal e As Foxtable.FormattingEventArgs)
        Dim table As Foxtable.Table, dr As Foxtable.DataRow
        table = Tables("CostSetting")
        ' When the current room has no '押金' fee row, e.Text is left as it was.
        dr = table.DataTable.Find("roomID = " & Tables("fangwuTable").Current("ID") & "and freeName = '押金'")
        If dr Is Nothing Then
            Exit Sub
        End If
        e.Text = dr.Item("Price") & " " & dr.Item("Unit")
    End Sub
End Module
