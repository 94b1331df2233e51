Partial Public Module UserCode

    '费用设置窗口加载: 表格只显示当前房间的费用项目
    Public Sub Form_费用设置_AfterLoad(ByVal e As Foxtable.FormEventArgs)
        ' Matches roomID against the ID of fangwuTable's current room row.
        Tables("费用设置_Table1").Filter = "roomID = " & Tables("fangwuTable").Current("ID")
    End Sub

End Module
