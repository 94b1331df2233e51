Option Compare Text
Imports Foxtable

Partial Public Module UserCode

    '项目的SystemIdle事件: 空闲时间达到锁屏时间(毫秒, 0 为永不锁屏)后锁定系统
    Public Sub Project_SystemIdle(ByVal e As Foxtable.SystemIdleEventArgs)
        Dim row As Foxtable.DataRow = DataTables("用户行为记录").Find("行为名称 = '锁屏时间'")
        If row Is Nothing OrElse Forms("锁屏").Opened Then Exit Sub
        Dim lockTime As Double = Val(row.Item("行为属性"))
        If lockTime > 0 AndAlso e.IdleTime >= lockTime Then
            CType(ConfigBar, Foxtable.RibbonMenu.RibbonItem).Enabled = False
            Forms("Top").Close()
            Forms("日常管理").Close()
            Forms("锁屏").Open()
        End If
    End Sub

    '定位: 图标列表中选中的房间成为当前房间(Tables("fangwuTable").Current)
    Public Sub qdwz_Click(ByVal e As Foxtable.ControlEventArgs)
        Dim lvw As Foxtable.WinForm.ListView = e.Form.Controls("fwLvw")
        If lvw.Current Is Nothing Then Exit Sub
        Dim fwTable As Foxtable.Table = Tables("fangwuTable")
        fwTable.Position = fwTable.FindRow(CType(lvw.Current.Tag, Foxtable.DataRow))
    End Sub

    '双击房间图标: 定位该房间并打开房间管理
    Public Sub fwLvw_DoubleClick(ByVal e As Foxtable.ControlEventArgs)
        Dim btn As Foxtable.WinForm.Button = e.Form.Controls("qdwz")
        btn.PerformClick()
        Forms("房间管理").Open()
    End Sub

End Module
