' Event handlers for a room-management form and several related forms. The main handler rebuilds
' the grid 日常管理_房屋情况表 each time it runs. Its columns include one per enabled fee item of the
' selected building, and it fills the grid with rooms chosen by floor and status, each room's fee
' prices, and details of the current tenant. The building-combo handler refills the floor combo
' and puts "全部" first, and the main handler reads that value as "whole building". Other handlers
' refresh the rent date, set a dialog's mode from a button caption, discard room edits on close,
' and preview a meter-reading printout. Option Compare Text makes every string "=" in this module
' case-insensitive.
Option Compare Text

Imports Foxtable

Partial Public Module UserCode

	'用户代码区-请不要将其它代码写在这一行之前
    '用户代码区-请不要将其它代码写在这一行之后
    Public Sub AOeyZmNW2JKQyiEVf(ByVal e As Foxtable.ControlEventArgs) '为事件StripItemClick添加事件代码,所属窗体:房屋管理
        Dim rentRows As List(Of DataRow)
        Dim ff As List(Of String)
        Dim costSetTab As Table = Tables("CostSetting")
        Dim ffRows As List(Of DataRow)
        Dim levelRow, floorRow As DataRow
        Dim dtb As DataTableBuilder
        Dim filter As String
        Dim fwFilter, louceng, louForm As WinForm.ComboBox
        Dim fwTable, rentMTable As Table
        Dim levelRows As List(Of DataRow)
        Dim rf As Row
        Dim ffRes As String
        Dim LoftTable As Table = Tables("日常管理_房屋情况表")

        louForm = e.Form.Controls("fwLouFang")
        Dim fwTab As WinForm.TabControl = e.Form.Controls("TabControl1")

        ' The selected item is used as a DataRow. Its "ID" keys both the fee settings (lfID) and
        ' the room lookup (louID, or fuID through a floor row).
        levelRow = louForm.SelectedItem
        ff = New List(Of String)

        '====【定义楼层表】==========================
        dtb = New DataTableBuilder("房屋表格")

        With dtb
            .AddDef("roomID", GetType(Integer), "", "房间ID")
            .AddDef("rentID", GetType(Integer), "", "租客ID")
            .AddDef("lcName", GetType(String), "", "楼层")
            .AddDef("fwName", GetType(String), "", "房屋名称")
            .AddDef("fwArea", GetType(Single), "", "房屋信息_房屋面积")
            .AddDef("housingType", GetType(String), 8, "", "房屋信息_房屋类型")
            .AddDef("flagState", GetType(Boolean), "", "房屋信息_是否标记")
            .AddDef("rentalState", GetType(Boolean), "", "房屋信息_是否出租")
            .AddDef("chargeState", GetType(Boolean), "", "房屋信息_是否欠费")
            .AddDef("contractStatus", GetType(Boolean), "", "房屋信息_是否到期")
            .AddDef("remindDate", GetType(Byte), "", "房屋信息_提醒日期")

            ' Each fee name enabled for this building becomes a Double column, so the grid's
            ' columns change from one building to the next.
            ff = costSetTab.DataTable.GetValues("freeName", "lfID = " & levelRow("ID") & " and  OKfree = 1")
            For Each freeName As String In ff
                .AddDef(freeName, GetType(Double), "", "收费项目_" & freeName)
                ' Each fee adds a "|name|78" pair. For example, fee "水费" adds "|水费|78", which is
                ' spliced after "remindDate|66" in the visible-column string below.
                ffRes &= "|" & freeName & "|78" '把所有列宽加起来（78可根据每列标题的长度改变）
            Next

            .AddDef("customerName", GetType(String), 8, "", "当前客户信息_名称")
            .AddDef("Sex", GetType(String), 2, "", "当前客户信息_性别")
            .AddDef("Tell", GetType(String), 11, "", "当前客户信息_联系电话")
            .AddDef("CheckInDate", GetType(DateTime), "", "当前客户信息_入住日期")
            .AddDef("Term", GetType(String), "", "当前客户信息_租期")

            .AddDef("IDnumber", GetType(String), 18, "", "当前客户信息_身份证号码")
            .AddDef("IDaddress", GetType(String), 50, "", "当前客户信息_身份证地址")

            .Build(True)
        End With

        With LoftTable
            ' Binds the newly built structure to the existing grid, replacing its previous
            ' columns.
            .DataSource = dtb.BuildDataSource

            '设置可见列
            ffRes = "lcName|90|fwName|110|fwArea|66|housingType|66|flagState|66|rentalState|66|chargeState|66|contractStatus|66|remindDate|66" & ffRes & "|customerName|78|Sex|60|Tell|90|CheckInDate|90|Term|60|IDnumber|120|IDaddress|200"
            ' Takes name|width pairs. roomID and rentID are not listed, so they stay hidden but
            ' still hold values; roomID drives MergeSort.
            .SetColVisibleWidth(ffRes)

            '上下一致合并
            .MergeMode = MergeModeEnum.Vertical
            ' Vertical merge on lcName only: adjacent rooms on the same floor share one floor
            ' cell. Rows are ordered by roomID for merging.
            .MergeCols.Clear()
            .MergeCols.Add("lcName")
            .MergeSort = "roomID"
            .AllowMerge = True

            .ListMode = True

            For Each col As Col In .Cols
                col.TextAlign = TextAlignEnum.Center
            Next
        End With

        e.Form.Controls("房屋情况表").ContextStrip = e.Form.Strips("房屋查询")
        '====显示数据=========================================
        fwTable = Tables("fangwuTable")
        rentMTable = Tables("RentManagement")
        louceng = e.Form.Controls("fwLouCeng")
        fwFilter = e.Form.Controls("fwFilter")
        levelRows = New List(Of DataRow)
        ffRows = New List(Of DataRow)

        '判断楼房的写法

        '当楼层为 全部时的写法
        If louceng.Value = "全部" Then

            ' Whole-building case: rooms are matched by the building ID in louID. "标记" and "已标记"
            ' produce the same flagState = 1 condition.
            Select Case fwFilter.Value

                Case "全部"
                    filter = "[louID] = " & levelRow("ID") & "and usingState = 1 and levelType = '房间'"

                Case "欠费"
                    filter = "[louID] = " & levelRow("ID") & "and usingState = 1 and levelType = '房间' and chargeState = 1"

                Case "已租"
                    filter = "[louID] = " & levelRow("ID") & "and usingState = 1 and levelType = '房间' and rentalState = 1"

                Case "未租"
                    filter = "[louID] = " & levelRow("ID") & "and usingState = 1 and levelType = '房间' and rentalState = 0"

                Case "标记"
                    filter = "[louID] = " & levelRow("ID") & "and usingState = 1 and levelType = '房间' and flagState = 1"

                Case "已到期"
                    filter = "[louID] = " & levelRow("ID") & "and usingState = 1 and levelType = '房间' and contractStatus = 1"

                Case "待进账"
                    ' "待进账" filters on the IsHouston column.
                    filter = "[louID] = " & levelRow("ID") & "and usingState = 1 and levelType = '房间' and IsHouston = 1"

                Case "已标记"
                    filter = "[louID] = " & levelRow("ID") & "and usingState = 1 and levelType = '房间' and flagState = 1"

            End Select

        Else
            '判断是否选择了楼层

            floorRow = fwTable.DataTable.Find("fuID = " & levelRow("ID") & " and fwName = '" & Replace(CStr(louceng.Value), "'", "''") & "'")

            ' Floor case: the floor row is found by the building ID and the floor name, with
            ' single quotes doubled for the expression literal. Rooms are then matched by that
            ' floor's ID in fuID.
            If floorRow IsNot Nothing Then

                Select Case fwFilter.Value
                    Case "全部"
                        filter = "[fuID] = " & floorRow("ID") & "and usingState = 1 and levelType = '房间'"

                    Case "欠费"
                        filter = "[fuID] = " & floorRow("ID") & "and usingState = 1 and levelType = '房间' and chargeState = 1"

                    Case "已租"
                        filter = "[fuID] = " & floorRow("ID") & "and usingState = 1 and levelType = '房间' and rentalState = 1"

                    Case "未租"
                        filter = "[fuID] = " & floorRow("ID") & "and usingState = 1 and levelType = '房间' and rentalState = 0"

                    Case "标记"
                        filter = "[fuID] = " & floorRow("ID") & "and usingState = 1 and levelType = '房间' and flagState = 1"

                    Case "已到期"
                        filter = "[fuID] = " & floorRow("ID") & "and usingState = 1 and levelType = '房间' and contractStatus = 1"

                    Case "待进账"
                        filter = "[fuID] = " & floorRow("ID") & "and usingState = 1 and levelType = '房间' and IsHouston = 1"

                    Case "已标记"
                        filter = "[fuID] = " & floorRow("ID") & "and usingState = 1 and levelType = '房间' and flagState = 1"
                End Select
            End If
        End If

        ' Rooms come back ordered by ID, which fixes both the row order and the merge order.
        levelRows = fwTable.DataTable.Select(filter, "ID")
        rentRows = New List(Of DataRow)
        ' An empty condition removes every existing row before the refill.
        LoftTable.DataTable.DeleteFor("")

        '填充楼层显示
        LoftTable.StopRedraw()

        For Each roomRow As DataRow In levelRows
            rf = LoftTable.AddNew
            rf("roomID") = roomRow("ID")
            ' floorRow is reused here to hold the room's parent floor, whose name fills lcName.
            floorRow = fwTable.DataTable.Find("ID = " & roomRow("fuID"))
            rf("lcName") = floorRow("fwName")
            rf("fwName") = roomRow("fwName")
            rf("fwArea") = roomRow("fwArea")
            rf("housingType") = roomRow("housingType")
            rf("flagState") = roomRow("flagState")
            rf("rentalState") = roomRow("rentalState")
            rf("chargeState") = roomRow("chargeState")
            rf("contractStatus") = roomRow("contractStatus")
            rf("remindDate") = roomRow("remindDate")
            ' Enabled fee settings for this one room.
            rentRows = costSetTab.DataTable.Select("roomID = " & roomRow("ID") & " and OKfree = 1 ")
            '========= 缴费 ======================================
            For Each rentRow As DataRow In rentRows
                For Each col As Col In LoftTable.Cols
                    ' A fee is copied only when its name matches a column, compared
                    ' case-insensitively. For example, a row with freeName "电费" and Price 1.5 sets
                    ' the 电费 cell to 1.5. A fee name that has no column is skipped.
                    If rentRow("freeName") = col.Name Then
                        rf(col.Name) = rentRow("Price")
                    End If
                Next
            Next

            ' floorRow is reused again, now as this room's contract with ContractStatus = 1. Find
            ' returns only one row.
            floorRow = rentMTable.DataTable.Find("roomID = " & roomRow("ID") & " And ContractStatus = 1")

            If floorRow IsNot Nothing Then

                ' Customer fields are taken from the first child row under the customerInfo
                ' relation.
                ffRows = floorRow.GetChildRows("customerInfo")
                rf("rentID") = floorRow("ID")
                rf("customerName") = ffRows(0).Item("customerName")
                rf("Sex") = ffRows(0).Item("sex")
                rf("Tell") = ffRows(0).Item("Tell")
                rf("CheckInDate") = floorRow("CheckInDate")
                ' The term is shown with a unit, so 12 becomes "12 个月".
                rf("Term") = floorRow("Term") & " 个月"
                rf("IDnumber") = ffRows(0).Item("IDnumber")
                rf("IDaddress") = ffRows(0).Item("IDaddress")
            End If
        Next

        LoftTable.ResumeRedraw()
        ' Counts the rows just added, one per room.
        e.Form.Controls("LabCount").Text = "共: " & LoftTable.Rows.Count & " 间"

    End Sub


    Public Sub AHZjghpywt2O5QIlr(ByVal e As Foxtable.ControlEventArgs) '为事件ValueChanged添加事件代码,所属控件:选楼房
        Dim rowLoft As DataRow
        Dim choseLouCeng As WinForm.ComboBox = e.Form.Controls("fwLouCeng")
        rowLoft = e.Sender.SelectedItem

        ' Floors are the fangwuTable rows whose fuID is the chosen building's ID, listed by ID.
        choseLouCeng.ComboList = DataTables("fangwuTable").GetComboListString("fwName", "[fuID] = " & rowLoft("ID"), "ID")
        ' "全部" is inserted first and selected so the main handler shows the whole building by
        ' default.
        choseLouCeng.Items.Insert(0, "全部")
        choseLouCeng.SelectedValue = "全部"

    End Sub


    Public Sub AbA3YlYUaIJaoHO6o(ByVal e As Foxtable.ControlEventArgs) '为事件AfterFirst添加事件代码,所属控件:收租日期
        ' If the current row's payDate is already today, the refresh button is clicked. Otherwise
        ' payDate is set to today.
        If Tables("收费管理_sfzongjiTab").Current("payDate") = DateTime.Today Then
            Dim choseForm As WinForm.Button = e.Form.Controls("btn_sx")
            choseForm.PerformClick()
        Else
            Tables("收费管理_sfzongjiTab").Current("payDate") = DateTime.Today
        End If

    End Sub


    Public Sub APlEcUiaMhRY1M2Dh(ByVal e As Foxtable.FormEventArgs) '为事件AfterLoad添加事件代码,所属控件:<无>
        ' The dialog's mode is copied from the btn_sx caption on 基础设置. Only "新增楼房" and "新增楼层"
        ' change the label; any other caption leaves it as it was.
        e.Form.Text = Forms("基础设置").Controls("btn_sx").Text

        Dim fwTree As WinForm.TreeView
        Dim linkLabel As WinForm.Label = e.Form.Controls("shuoming")
        fwTree = Forms("基础设置").Controls("fwTree")
        Select Case e.Form.Text
            Case "新增楼房"
                linkLabel.Text = "在【我的楼房】下添加楼房"
            Case "新增楼层"
                ' Reads the selected node of fwTree, so a node must be selected when the dialog
                ' opens as 新增楼层.
                linkLabel.Text = "在【 " & fwTree.SelectedNode.Text & " 】添加楼层"
        End Select
    End Sub


    Public Sub AuN58yUCXtZ0RNy4l(ByVal e As Foxtable.FormEventArgs) '为事件BeforeClose添加事件代码,所属控件:<无>

        ' Closing discards any uncommitted edits to fangwuTable.
        DataTables("fangwuTable").RejectChanges()

    End Sub


    Public Sub AeoWKyIu0Vr1JZ4bL(ByVal e As Foxtable.ControlEventArgs) '为事件时点选仪表添加事件代码,所属控件:打印仪表表格
        Dim comb_select_aparatus As WinForm.ComboBox = e.Form.Controls("Comb_选楼房")
        Dim Comb_select_month As WinForm.ComboBox = e.Form.Controls("Comb_选年份")
        ' The placeholder text means no building was picked, so printing stops with a prompt.
        If comb_select_aparatus.Value = "请选择楼房" Then
            MessageBox.Show("请选择您要打印表格的楼房!", "提示")
        Else
            Dim parameterTab As DataTable = DataTables("parameter")
            '====【设置表头标题】=========================================================================================

            With Tables("水电抄表_抄表统计").PrintInfo

                ' The title joins the paraValue of the parameter row with paraCode 'Heading' and
                ' the building name in brackets.
                .Title = parameterTab.Find("paraCode = 'Heading'").Item("paraValue") & " 【" & comb_select_aparatus.Value & "】"
                .SubTitle = Comb_select_month.Value & "年  " & e.Form.Controls("Comb_选仪表").Value & " 抄表记录"
                ' [PageNo] and [PageCount] are placeholders that the print engine fills in for
                ' each page.
                .PageFooter = "第[PageNo]页,共[PageCount]页"
                .PageFooterLine = True
                .PaperKind = Printing.PaperKind.A4
                .FitIntoPage = True
                .RightMargin = 8
                .LeftMargin = 8
                .TopMargin = 10
                .BottomMargin = 10
            End With

            '====【打印预览/显示打印预览对话框】==============================================================

            Tables("水电抄表_抄表统计").Print(True)

            '====================================================
        End If

    End Sub

End Module
