Partial Public Module UserCode

    '房间管理窗口加载: 收费单只显示当前房间在租合同的, 按钮和标记按房间状态
    Public Sub 房间管理_AfterLoad(ByVal e As Foxtable.FormEventArgs)
        Dim fwRow As Foxtable.Row = Tables("fangwuTable").Current
        Dim rentID As Integer = 0
        ' Only the contract with ContractStatus = 1 counts as the room's current rent. With none,
        ' rentID stays 0, so the fee list shows only rows with rentID 0.
        Dim rmRow As Foxtable.DataRow = DataTables("RentManagement").Find("roomID = " & fwRow("ID") & " and ContractStatus = 1")
        If rmRow IsNot Nothing Then rentID = rmRow("ID")
        Tables("房间管理_freeTable").Filter = "roomID = " & fwRow("ID") & " and rentID = " & rentID

        Dim btnRuzhu As Foxtable.WinForm.Button = e.Form.Controls("btn_fjRuzhu")
        Dim btnShoufei As Foxtable.WinForm.Button = e.Form.Controls("btn_fjShoufei")
        ' Rented rooms open contract management, while unrented rooms open check-in. Because
        ' Enabled takes rentalState directly, charging is possible only for rented rooms.
        If fwRow("rentalState") = True Then
            btnRuzhu.Text = "合同管理"
            btnRuzhu.Image = GetImage("Images.ico")
        Else
            btnRuzhu.Text = "入住登记"
            btnRuzhu.Image = GetImage("Users.ico")
        End If
        btnShoufei.Enabled = fwRow("rentalState")
        Dim ckFlag As Foxtable.WinForm.CheckBox = e.Form.Controls("btn_flag")
        ckFlag.Checked = fwRow("flagState")
    End Sub

    '房间管理: 入住登记 / 合同管理 按钮
    Public Sub btn_fjRuzhu_Click(ByVal e As Foxtable.ControlEventArgs)
        Forms("合同管理").Open()
    End Sub

    '房间管理: 查看当前收费单的收费详情
    Public Sub 房间管理_收费详情_Click(ByVal e As Foxtable.ControlEventArgs)
        Forms("收费详情").Open()
    End Sub

    '合同管理窗口加载: 未出租的房间新建合同和租客, 已出租的房间定位到在租合同和租客
    Public Sub 合同管理_AfterLoad(ByVal e As Foxtable.FormEventArgs)
        Dim fwRow As Foxtable.Row = Tables("fangwuTable").Current
        Dim rmTable As Foxtable.Table = Tables("RentManagement")
        Dim cusTable As Foxtable.Table = Tables("customerInfo")
        ' The building is the fangwuTable row whose ID equals the room's louID, and the title
        ' joins the building and room names.
        Dim louRow As Foxtable.DataRow = DataTables("fangwuTable").Find("ID = " & fwRow("louID"))
        e.Form.Controls("fjTitle").Text = louRow("fwName") & " " & fwRow("fwName")

        If fwRow("rentalState") = False Then
            ' For an unrented room, a customer and a contract are added and linked. Each copies
            ' its auto-number into ID, and the contract is marked active from today. Nothing is
            ' saved here.
            Dim cus As Foxtable.Row = cusTable.AddNew()
            cus("ID") = cus("_Identify")
            cus("addDate") = Date.Today
            Dim rm As Foxtable.Row = rmTable.AddNew()
            rm("ID") = rm("_Identify")
            rm("roomID") = fwRow("ID")
            rm("customerID") = cus("ID")
            rm("ContractStatus") = True
            rm("CheckInDate") = Date.Today
        Else
            Dim rmRow As Foxtable.DataRow = DataTables("RentManagement").Find("roomID = " & fwRow("ID") & " and ContractStatus = 1")
            ' For a rented room, both grids are positioned on the active contract and its
            ' customer, so later forms read those current rows.
            rmTable.Position = rmTable.FindRow(rmRow)
            cusTable.Position = cusTable.FindRow("ID = " & rmRow("customerID"))
        End If
    End Sub

    '打印合同的填数据: 当前房间、合同和租客填到窗口的字段
    Public Sub 打印合同_填数据_Click(ByVal e As Foxtable.ControlEventArgs)
        Dim rmRow As Foxtable.Row = Tables("RentManagement").Current
        e.Form.Controls("房间").Text = Tables("fangwuTable").Current("fwName")
        e.Form.Controls("租客").Text = Tables("customerInfo").Current("customerName")
        ' The date is written with year, month and day units. Term gets the month unit, so 12
        ' becomes "12 个月".
        e.Form.Controls("入住日期").Text = Format(rmRow("CheckInDate"), "yyyy年MM月dd日")
        e.Form.Controls("租期").Text = rmRow("Term") & " 个月"
    End Sub

End Module
