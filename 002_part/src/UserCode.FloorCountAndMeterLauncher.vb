' These handlers preview the form, build floor rows, cycle a combo box, open meter reading and
' format a deposit cell. Meter-reading forms open only when some CostSetting row has a freeType of
' 用量计费, 阶梯计费 or 限额计费; otherwise a prompt points the user to fee settings.
Option Compare Text
Imports Foxtable
Imports Foxtable.Design
Partial Public Module UserCode
    Sub AGUdXm1nprjPPp71F(ByVal e As Foxtable.ControlEventArgs)
        e.Form.Page.LeftMargin = 0
        e.Form.Page.RightMargin = 0
        e.Form.Page.TopMargin = 20
        e.Form.Page.BottomMargin = 20
        Dim print As Foxtable.PrintDoc
        print = e.Form.GernatePrintDoc()
        print.Preview()
    End Sub
    Sub AfaVJuRzXwlo1Zi8A(ByVal e As Foxtable.ControlEventArgs)
        ' The floor count is clamped to the range 0 to 30 before any rows are built.
        If e.Sender.Value < 0 Then
            e.Sender.Value = 0
        ElseIf e.Sender.Value > 30 Then
            e.Sender.Value = 30
        End If
        Dim Table As Table, Row As Row
        Table = Tables("新增楼房_Table1")
        ' Clearing first keeps the row count equal to the value. For 3 the table holds 第 1 层 to 第
        ' 3 层, each with 单位 set to 套, and 0 leaves it empty.
        Table.DataTable.DeleteFor("") '删除所有内容
        For i As Integer = 0 To e.Sender.Value - 1
            Row = Table.AddNew()
            Row("楼层名称") = "第 " & (i + 1) & " 层"
            Row("单位") = "套"
        Next

    End Sub
    Sub A43mi7LXuS7vIkiUz(ByVal e As Foxtable.ControlEventArgs)
        ' Advancing past the last item wraps to the start, so with 4 items, index 3 goes back to
        ' 0.
        If e.Sender.SelectedIndex < e.Sender.Items.Count - 1 Then
            e.Sender.SelectedIndex = e.Sender.SelectedIndex + 1
        Else
            e.Sender.SelectedIndex = 0
        End If
    End Sub
    Sub AuTa1omFGbcALR56F(ByVal e As Foxtable.ControlEventArgs)
        Dim p = DataTables("CostSetting")
        If p.Find("freeType = '用量计费' or freeType = '阶梯计费' or freeType = '限额计费'") IsNot Nothing Then
            ' MainTable is set to fangwuTable before the two forms open.
            MainTable = Tables("fangwuTable")
            Forms("日常管理").Open()
            Forms("水电抄表").Open()
        Else
            MessageBox.Show("您还没有设置水电表,请在费用设置处设置.", "提示")
        End If
    End Sub
    Sub AkoNcpPvByRrFmKZp(ByVal e As Foxtable.FormattingEventArgs)
        Dim table As Foxtable.Table, dr As Foxtable.DataRow
        table = Tables("CostSetting")
        dr = table.DataTable.Find("roomID = " & Tables("fangwuTable").Current("ID") & "and freeName = '押金'")
        If dr Is Nothing Then
            Exit Sub
        End If
        e.Text = dr.Item("Price")
    End Sub
End Module
