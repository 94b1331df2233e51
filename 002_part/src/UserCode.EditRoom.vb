' The caption of btn_sx on 基础设置 sets the mode of the room edit form, and closing the form discards
' edits. In '新增房间' mode a fangwuTable row is added under the selected tree node. That node's Name
' supplies fuID and its parent's Name supplies louID. Fee rows in CostSetting are then keyed to
' the new room. In '修改房间' mode the form shows delete, relabels save and positions the table from
' the list view. On close, RejectChanges runs on both tables, so unsaved rows are dropped.
Option Compare Text
Imports Foxtable
Imports Foxtable.Design

Partial Public Module UserCode
    Sub A11mdfqAjwi9hGEOb(ByVal e As Foxtable.FormEventArgs)
        Dim tree As Foxtable.WinForm.TreeView
        tree = Forms("基础设置").Controls("fwTree")
        Dim lv As Foxtable.WinForm.ListView
        lv = Forms("基础设置").Controls("fwLvw")
        Dim louCB As Foxtable.WinForm.TextBox, fangCB As Foxtable.WinForm.TextBox
        louCB = e.Form.Controls("lfName")
        fangCB = e.Form.Controls("lcName")
        Dim btn_sx As Foxtable.WinForm.Button
        btn_sx = Forms("基础设置").Controls("btn_sx")
        Dim table As Foxtable.Table
        table = Tables("fangwuTable")
        If btn_sx.Text = "新增房间" Then
            e.Form.Text = "新增房间"
            ' Add mode reads ParentNode, so the selected tree node must sit under another node.
            louCB.Value = tree.SelectedNode.ParentNode.Text
            fangCB.Value = tree.SelectedNode.Text
            Dim row As Foxtable.Row
            row = table.AddNew()
            If row Is Nothing Then Exit Sub
            ' The ID is copied from the table's auto-number column.
            row("ID") = row("_Identify")
            row("fuID") = tree.SelectedNode.Name
            row("louID") = tree.SelectedNode.ParentNode.Name
            row("levelType") = "房间"
            Dim n As Integer, dt As Foxtable.DataTable, dr As Foxtable.DataRow
            n = 10 '费用行数
            dt = DataTables("CostSetting")
            ' Each new room gets ten blank fee rows, with senID and sortID running 1 to 10. Each
            ' ID is likewise copied from its auto-number column.
            For i As Integer = 1 To n
                dr = dt.AddNew(1)
                dr.Item("selected") = False
                ' Each fee row takes the new room's ID and its building's louID, which ties the
                ' row to that room.
                dr.Item("roomID") = row("ID")
                dr.Item("lfID") = row("louID")
                dr.Item("senID") = i
                dr.Item("sortID") = i '默认序号相同
                dr.Item("ID") = dr.Item("_Identify")
            Next
        ElseIf btn_sx.Text = "修改房间" Then
            e.Form.Text = "修改房间"
            e.Form.Controls("fjDelet").Visible = True
            e.Form.Controls("fjSave").Text = "修改"
            ' The list item's Name is read as a one-based row number, so a Name of 5 moves the
            ' table to Position 4.
            table.Position = lv.Current.Name - 1
            ' A level-1 node is the building itself, while a level-2 node's parent is the
            ' building. The fangCB box always comes from the list item's group.
            Select Case tree.SelectedNode.Level
                Case 1
                    louCB.Value = tree.SelectedNode.Text
                Case 2
                    louCB.Value = tree.SelectedNode.ParentNode.Text
            End Select
            fangCB.Value = lv.Current.Group
        End If
    End Sub
    Sub A0vEVXxzyRcM3F6hF(ByVal e As Foxtable.FormEventArgs)
        DataTables("fangwuTable").RejectChanges()
        DataTables("CostSetting").RejectChanges()
    End Sub
End Module
