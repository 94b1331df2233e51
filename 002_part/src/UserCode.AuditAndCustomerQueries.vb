Partial Public Module UserCode

    '审核进账查询: 所选楼房、年、月的收费单(Waterfee), 按状态筛选已进账/未进账
    Public Sub btn_chaxun_Click(ByVal e As Foxtable.ControlEventArgs)
        ' The four combos give the building, year, month and status, and the status decides which
        ' Houston values are kept.
        Dim Comb_lf As Foxtable.WinForm.ComboBox = e.Form.Controls("Comb_lf")
        Dim Comb_nf As Foxtable.WinForm.ComboBox = e.Form.Controls("Comb_nf")
        Dim Comb_yf As Foxtable.WinForm.ComboBox = e.Form.Controls("Comb_yf")
        Dim Comb_zt As Foxtable.WinForm.ComboBox = e.Form.Controls("Comb_zt")
        Dim fwTable As Foxtable.DataTable = DataTables("fangwuTable")
        Dim t As Foxtable.Table = Tables("财务中心_Table_shenhe")
        ' Redraw is stopped before the grid is cleared and resumed at the end, even when no
        ' building is selected, so the grid is then left empty.
        t.StopRedraw()
        ' Every row is removed first, so each query replaces the previous result instead of adding
        ' to it.
        t.DataTable.DeleteFor("")
        Dim lf As Foxtable.DataRow = Comb_lf.SelectedItem
        If lf IsNot Nothing Then
            Dim intyear As Integer = Comb_nf.Value
            Dim intmonth As Integer = Comb_yf.Value
            ' The range covers the whole chosen month, from day 1 to the value of
            ' Date.DaysInMonth; for month 2 of a leap year that is days 1 to 29.
            Dim dtStart As New Date(intyear, intmonth, 1)
            Dim dtEnd As New Date(intyear, intmonth, Date.DaysInMonth(intyear, intmonth))
            Dim filter As String = "louID = " & lf("ID") & " and payDate >= #" & dtStart & "# and payDate <= #" & dtEnd & "#"
            ' Any status other than these two adds no Houston condition, so both confirmed and
            ' unconfirmed bills are listed.
            Select Case Comb_zt.Value
                Case "未进账"
                    filter = filter & " and Houston = 0"
                Case "已进账"
                    filter = filter & " and Houston = 1"
            End Select
            ' Bills come in payDate order, and one grid row is added for each bill.
            For Each dr As Foxtable.DataRow In DataTables("Waterfee").Select(filter, "payDate")
                Dim r As Foxtable.Row = t.AddNew()
                r("流水号") = dr("Serial")
                ' The room is found by roomID, and its floor is the fangwuTable row whose ID is
                ' the room's fuID.
                Dim room As Foxtable.DataRow = fwTable.Find("ID = " & dr("roomID"))
                If room IsNot Nothing Then
                    r("所在楼层") = fwTable.Find("ID = " & room("fuID"))("fwName")
                    r("房间名称") = room("fwName")
                End If
                ' The tenant is reached through the bill's contract (rentID) and then the
                ' contract's customerID; if either row is missing, the two tenant cells stay
                ' empty.
                Dim rent As Foxtable.DataRow = DataTables("RentManagement").Find("ID = " & dr("rentID"))
                If rent IsNot Nothing Then
                    Dim customer As Foxtable.DataRow = DataTables("customerInfo").Find("ID = " & rent("customerID"))
                    If customer IsNot Nothing Then
                        r("当前住户") = customer("customerName")
                        r("联系电话") = customer("Tell")
                    End If
                End If
                r("记账日期") = dr("payDate")
                r("记账类型") = dr("opType")
                r("收款方式") = dr("payment")
                r("应收合计") = dr("Receivable")
                r("实收合计") = dr("paid")
                ' Arrears are receivable minus paid; for example, 500 receivable and 300 paid
                ' gives 200.
                r("欠费") = dr("Receivable") - dr("paid")
                r("打印票据") = dr("PrintTimes")
                ' This flag is read back by 审核明细_填数据_Click to show 已进账 or 未进账.
                r("确认进账") = dr("Houston")
            Next
        End If
        t.ResumeRedraw()
    End Sub

    '财务中心 审核进账页的填数据: 打开审核明细显示当前收费单, 已打开时重新填充
    Public Sub 财务中心_填数据_Click(ByVal e As Foxtable.ControlEventArgs)
        ' When the detail form is already open, its own 填数据 button is clicked so it refreshes for
        ' the audit grid's current row.
        If Forms("审核明细").Opened Then
            Dim btn As Foxtable.WinForm.Button = Forms("审核明细").Controls("填数据")
            btn.PerformClick()
        Else
            Forms("审核明细").Open()
        End If
    End Sub

    '审核明细 填数据: 审核列表当前收费单的信息和它的收费明细(ChargeDetails.Serial = 流水号)
    Public Sub 审核明细_填数据_Click(ByVal e As Foxtable.ControlEventArgs)
        ' Everything shown comes from the current row of the audit grid, not from Waterfee
        ' directly.
        Dim cur As Foxtable.Row = Tables("财务中心_Table_shenhe").Current
        ' The serial is quoted as a string in the filter on the detail table.
        Tables("审核明细_Table1").Filter = "Serial = '" & cur("流水号") & "'"
        e.Form.Controls("流水号").Text = cur("流水号")
        e.Form.Controls("房间名称").Text = cur("所在楼层") & " " & cur("房间名称")
        e.Form.Controls("当前住户").Text = cur("当前住户")
        e.Form.Controls("记账日期").Text = Format(cur("记账日期"), "yyyy年MM月dd日")
        e.Form.Controls("记账类型").Text = cur("记账类型")
        e.Form.Controls("实收合计").Text = cur("实收合计")
        If cur("确认进账") = True Then
            e.Form.Controls("状态").Text = "已进账"
        Else
            e.Form.Controls("状态").Text = "未进账"
        End If
    End Sub

    '客户信息统计: 所选楼房各房间的租客(customerInfo, 经 RentManagement), 按合同状态筛选
    Public Sub btn_客户查询_Click(ByVal e As Foxtable.ControlEventArgs)
        Dim Comb_khlf As Foxtable.WinForm.ComboBox = e.Form.Controls("Comb_khlf")
        Dim Comb_khzt As Foxtable.WinForm.ComboBox = e.Form.Controls("Comb_khzt")
        Dim fwTable As Foxtable.DataTable = DataTables("fangwuTable")
        ' The builder defines the columns with their captions, and each click replaces the grid's
        ' data source, which drops the earlier result.
        Dim builder As New DataTableBuilder("统计")
        With builder
            .AddDef("fwName", GetType(String), "", "房屋名称")
            .AddDef("customerName", GetType(String), 8, "", "客户信息_名称")
            .AddDef("Sex", GetType(String), 2, "", "客户信息_性别")
            .AddDef("Tell", GetType(String), 11, "", "客户信息_联系电话")
            .AddDef("CheckInDate", GetType(DateTime), "", "客户信息_入住日期")
            .AddDef("Term", GetType(String), "", "客户信息_租期")
            .AddDef("IDnumber", GetType(String), 18, "", "客户信息_身份证号码")
            .AddDef("IDaddress", GetType(String), 50, "", "客户信息_身份证地址")
        End With
        Dim t As Foxtable.Table = Tables("财务中心_Table_客户信息")
        t.DataSource = builder.BuildDataSource
        t.SetColVisibleWidth("fwName|110|customerName|78|Sex|60|Tell|100|CheckInDate|110|Term|60|IDnumber|150|IDaddress|200")
        Dim lf As Foxtable.DataRow = Comb_khlf.SelectedItem
        If lf IsNot Nothing Then
            ' The status filter starts with " And" because it is appended to the contract query;
            ' any other status leaves it empty, so all contracts are listed.
            Dim filter As String = ""
            Select Case Comb_khzt.Value
                Case "在租"
                    filter = " And ContractStatus = 1"
                Case "已退租"
                    filter = " And ContractStatus = 0"
            End Select
            t.StopRedraw()
            ' Only rooms of the chosen building are walked, in ID order, and a room counts only
            ' when it is active and its levelType is 房间.
            For Each room As Foxtable.DataRow In fwTable.Select("louID = " & lf("ID") & " and usingState = 1 and levelType = '房间'", "ID")
                ' One grid row is added for each matching contract, ordered by check-in date, so a
                ' room with two past tenants gives two rows.
                For Each rent As Foxtable.DataRow In DataTables("RentManagement").Select("roomID = " & room("ID") & filter, "CheckInDate")
                    ' 租客是合同在 customerInfo 中的第一条子行
                    Dim ffRows As List(Of Foxtable.DataRow) = rent.GetChildRows("customerInfo")
                    Dim r As Foxtable.Row = t.AddNew()
                    r("fwName") = room("fwName")
                    r("customerName") = ffRows(0)("customerName")
                    r("Sex") = ffRows(0)("sex")
                    r("Tell") = ffRows(0)("Tell")
                    r("CheckInDate") = rent("CheckInDate")
                    ' The term is shown with its unit; a Term of 12 becomes "12 个月".
                    r("Term") = rent("Term") & " 个月"
                    r("IDnumber") = ffRows(0)("IDnumber")
                    r("IDaddress") = ffRows(0)("IDaddress")
                Next
            Next
            t.ResumeRedraw()
        End If
    End Sub

End Module
