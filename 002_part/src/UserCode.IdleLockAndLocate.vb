Partial Public Module UserCode

    '项目的SystemIdle事件: 空闲时间达到锁屏时间(毫秒, 0 为永不锁屏)后锁定系统
    Public Sub Project_SystemIdle(ByVal e As Foxtable.SystemIdleEventArgs)
        Dim row As Foxtable.DataRow = DataTables("用户行为记录").Find("行为名称 = '锁屏时间'")
        If row Is Nothing OrElse Forms("锁屏").Opened Then Exit Sub
        ' Val turns the stored text into milliseconds, so 180000 locks after three idle minutes;
        ' non-numeric text gives 0, which never locks.
        Dim lockTime As Double = Val(row.Item("行为属性"))
        If lockTime > 0 AndAlso e.IdleTime >= lockTime Then
            ' The unlock button on 锁屏 reverses these steps: it reopens Top and 日常管理 and re-enables
            ' ConfigBar.
            CType(ConfigBar, Foxtable.RibbonMenu.RibbonItem).Enabled = False
            Forms("Top").Close()
            Forms("日常管理").Close()
            Forms("锁屏").Open()
        End If
    End Sub

    '定位: 图标列表中选中的房间成为当前房间(Tables("fangwuTable").Current), 它的在租合同和租客成为当前合同和租客
    Public Sub qdwz_Click(ByVal e As Foxtable.ControlEventArgs)
        Dim lvw As Foxtable.WinForm.ListView = e.Form.Controls("fwLvw")
        If lvw.Current Is Nothing Then Exit Sub
        ' Tag holds the fangwuTable row that the icon-list builder attached to each icon.
        Dim room As Foxtable.DataRow = lvw.Current.Tag
        Tables("fangwuTable").Position = Tables("fangwuTable").FindRow(room)
        ' Only a contract with ContractStatus = 1 moves the rent and customer positions; without
        ' one they keep their previous rows.
        Dim rm As Foxtable.DataRow = DataTables("RentManagement").Find("roomID = " & room("ID") & " and ContractStatus = 1")
        If rm IsNot Nothing Then
            Tables("RentManagement").Position = Tables("RentManagement").FindRow(rm)
            Tables("customerInfo").Position = Tables("customerInfo").FindRow("ID = " & rm("customerID"))
        End If
    End Sub

    '双击房间图标: 定位该房间并打开房间管理
    Public Sub fwLvw_DoubleClick(ByVal e As Foxtable.ControlEventArgs)
        Dim btn As Foxtable.WinForm.Button = e.Form.Controls("qdwz")
        ' The click runs first so the room is current when 房间管理 opens.
        btn.PerformClick()
        Forms("房间管理").Open()
    End Sub

End Module
