' Event handlers for the forms of a room rental program built on Foxtable tables. The largest
' handler works through the rented rooms of one building and decides which fees are due and
' whether each contract is nearing its end. It saves those flags and then reruns the filter button
' of the visible tab. Another handler rebuilds a period table by adding charge amounts into
' columns named after fees, then sets up floor, building and grand-total subtotals. The rest fill
' lists, print, switch views, delete or discard room edits and open forms, and Option Compare Text
' makes every string = in the module case-insensitive.
Option Compare Text
Imports System
Imports System.IO
Imports System.Collections.Generic

Imports Foxtable
Imports Foxtable.Util

Partial Public Module UserCode

    ''' <summary>
    ''' Sets chargeState on each fee row and then on the room. The room loop at 87 reads the fee
    ''' flags this first loop writes, so the two loops must stay in this order.
    ''' </summary>
    Public Sub AYNJB1KWxFZUkTVri(ByVal e As ControlEventArgs)
        Dim dt As Table = Tables("fangwuTable")
        Dim dt_nr As Table = Tables("CostSetting")
        Dim ch As Table = Tables("ChargeDetails")
        Dim rtm As Table = Tables("RentManagement")
        Dim cb_louFang As WinForm.ComboBox = e.Form.Controls("fwLouFang")
        Dim r_louFang As DataRow = cb_louFang.SelectedItem
        ' With no building chosen in the combo there is nothing to recompute.
        If r_louFang Is Nothing Then Exit Sub
        Dim rowsOfRoom As New List(Of DataRow)
        Dim rowsOfNr As New List(Of DataRow)
        ' Only rooms that are in use and rented are touched; all other rooms keep their stored
        ' flags.
        rowsOfRoom = dt.DataTable.Select("louID = " & r_louFang("ID") & " and levelType = '房间' and usingState = 1 and rentalState = 1")
        Dim dr As DataRow
        Dim drs As DataRow
        Dim r_rtm As DataRow
        For Each dr In rowsOfRoom
            rowsOfNr = dr.GetChildRows("CostSetting")
            For Each drs In rowsOfNr
                ' Only fees flagged both OKfree and selected can become due; any other fee is
                ' reset to 0 at 63.
                If drs("OKfree") = "1" And drs("selected") = "1" Then
                    ' The room's active contract supplies the rentID, so charge history is limited
                    ' to the current lease.
                    r_rtm = rtm.DataTable.Find("roomID = " & dr("ID") & "and ContractStatus = 1")
                    ' Newest charge of this fee under that contract, ordered by addDate
                    ' descending; r_rtm now holds a ChargeDetails row.
                    r_rtm = ch.DataTable.Find("[roomID] = " & drs("roomID") & " and [freeName] = '" & drs("freeName") & "'and rentID =  " & r_rtm("ID"), " addDate DESC")
                    ' A deposit is due only while no charge for it exists under this contract; one
                    ' record clears it for good.
                    If drs("freeType") = "押金" Then
                        If r_rtm Is Nothing Then
                            drs("chargeState") = 1
                        Else
                            drs("chargeState") = 0
                        End If
                    Else
                        ' A recurring fee that was never charged under the contract is due at
                        ' once.
                        If r_rtm Is Nothing Then
                            drs("chargeState") = 1
                        Else
                            ' Next due date is the last charge date plus chargeCycle months, e.g.
                            ' last charged 15 Mar with cycle 3 gives 15 Jun.
                            Dim d As Date = CType(r_rtm("addDate"), Date)
                            d = d.AddMonths(CType(drs("chargeCycle"), Integer))
                            Dim s As Object = dr("reminderMode")
                            ' The room's reminderMode picks the comparison; any other mode leaves
                            ' the fee's chargeState as it was.
                            If s = "按自然月提醒" Then
                                ' Natural-month mode moves the due date to the first of its month,
                                ' so 15 Jun becomes 1 Jun and the fee shows as due from 1 Jun.
                                d = New Date(d.Year, d.Month, 1)
                                If d <= DateTime.Today Then
                                    drs("chargeState") = 1
                                Else
                                    drs("chargeState") = 0
                                End If
                            ElseIf s = "按租赁月提醒" Then
                                ' Lease-month mode brings the due date forward by tiqianDay days;
                                ' with tiqianDay 5, 15 Jun becomes 10 Jun.
                                d = d.AddDays(-dr("tiqianDay"))
                                If d <= DateTime.Today Then
                                    drs("chargeState") = 1
                                Else
                                    drs("chargeState") = 0
                                End If
                            End If
                        End If
                    End If
                Else
                    drs("chargeState") = 0
                End If
            Next
            ' IsHouston is 1 when the room has any charge row with Houston = 0, whatever the fee
            ' or contract.
            r_rtm = ch.DataTable.Find("[roomID] = " & dr("ID") & " and [Houston] = 0 ", " addDate DESC")
            If Not r_rtm Is Nothing Then
                dr("IsHouston") = 1
            Else
                dr("IsHouston") = 0
            End If
            ' This takes the room's active contract (ContractStatus = 1). A room without one keeps
            ' its old contractStatus.
            r_rtm = DataTables("RentManagement").Find("roomID = " & dr("ID") & " and ContractStatus = 1")
            If Not r_rtm Is Nothing Then
                ' Contract end minus tiqianDay: check-in 1 Jan, Term 12, tiqianDay 10 gives 22
                ' Dec. The flag turns on only after that day, because the test is strict <.
                Dim d As Date = CType(r_rtm("CheckInDate"), Date)
                d = d.AddMonths(CType(r_rtm("Term"), Integer))
                d = d.AddDays(-dr("tiqianDay"))
                If d < DateTime.Today Then
                    dr("contractStatus") = 1
                Else
                    dr("contractStatus") = 0
                End If
            End If
        Next
        Dim r As DataRow
        For Each r In rowsOfRoom
            ' A room is flagged as owing when at least one of its fee rows now has chargeState =
            ' 1.
            r_rtm = dt_nr.DataTable.Find("roomID = " & r("ID") & "and chargeState = 1")
            r("chargeState") = IIf(r_rtm Is Nothing, False, True)
        Next
        ' Only the two tables written above are saved; ChargeDetails and RentManagement are only
        ' read.
        DataTables("fangwuTable").Save()
        DataTables("CostSetting").Save()

        Dim tc As WinForm.TabControl = e.Form.Controls("TabControl1")
        ' Clicks the filter button of whichever tab is showing so the view picks up the new flags;
        ' other tab texts do nothing.
        Select Case tc.SelectedPage.Text
            Case "图形"
                Dim btnroom As WinForm.Button = e.Form.Controls("fw_sx_cz")
                btnroom.PerformClick()
            Case "表格"
                Dim btnroom2 As WinForm.Button = e.Form.Controls("btn_bgsx")
                btnroom2.PerformClick()
        End Select
    End Sub

    ''' <summary>
    ''' Lists the metered fees (usage, quota and tiered types) whose lfID matches the row picked in
    ''' the sender. Each item reads as name, two spaces, then price and unit in brackets, e.g.
    ''' "Water  (3.5t)".
    ''' </summary>
    Public Sub AlW2IflYY7CuoHKOG(ByVal e As ControlEventArgs)
        Dim Listyb As WinForm.ListBox = e.Form.Controls("Listyb")
        Dim dt_room As DataTable = DataTables("fangwuTable")
        Dim dt As DataTable = DataTables("CostSetting")
        Dim r As DataRow = e.Sender.SelectedItem
        Dim box As String
        Dim rows As List(Of String()) = dt.GetValues("freeName|Price|Unit", " lfID = " & r("ID") & "and (freeType= '用量计费 ' or freeType= '限额计费 ' or freeType= '阶梯计费 ')", "")
        'i.e(0)=freeName,i.e(1)=Price,i.e(2)=Unit
        If rows.Count > 0 Then
            ' Each item starts with "|"; the Trim at 117 drops the leading one.
            For Each i As String() In rows
                box &= "|" & i(0) & "  (" & i(1) & i(2) & ")"
            Next
            Listyb.ComboList = box.Trim("|")
            Listyb.SelectedIndex = 0
            ' This list is taken from the form 水电抄表 by name, while the rent-state list comes from
            ' the event's own form; both are reset to their first choice.
            Dim Lst_ch_StateOfRmt As WinForm.ListBox = Forms("水电抄表").Controls("ch_抄表状态")
            Lst_ch_StateOfRmt.ComboList = "本月未抄表|本月已抄表"
            Lst_ch_StateOfRmt.SelectedValue = "本月未抄表"
            Dim Lst_ch_rentState As WinForm.ListBox = e.Form.Controls("ch_出租状态")
            Lst_ch_rentState.ComboList = "全部房间|已租房间|未租房间"
            Lst_ch_rentState.SelectedValue = "全部房间"
        Else
            ' With no metered fee set up, the lists keep their old contents.
            MessageBox.Show("未设置仪表,请到基础管理中设置仪表费用!", "提示", MessageBoxButtons.OK, MessageBoxIcon.Stop)
        End If
    End Sub

    ''' <summary>
    ''' Rebuilds the period table with one row per in-use room of the chosen building. It sums
    ''' ChargeDetails rows with Houston = 1 and addDate inside the picked range, both ends included.
    ''' </summary>
    Public Sub A69k9j28Jvs04sqIS(ByVal e As ControlEventArgs)
        Dim dt_fw As Table = Tables("fangwuTable")
        Dim dt As Table = Tables("ChargeDetails")
        Dim dt_sds As Table = Tables("财务中心_Table_时段")
        Dim cb_sdlf As WinForm.ComboBox = e.Form.Controls("Comb_sdlf")
        Dim dp_sdkt As WinForm.DateTimePicker = e.Form.Controls("时段开始")
        Dim dp_sdjs As WinForm.DateTimePicker = e.Form.Controls("时段结束")
        Dim rowsOfFw As New List(Of DataRow)
        Dim rowsOfDt As New List(Of DataRow)
        Dim r_louFang As DataRow = cb_sdlf.SelectedItem
        ' The 全部楼房 choice leaves the table as it was; a missing selection instead clears it and
        ' adds nothing.
        If cb_sdlf.Value = "全部楼房" Then Exit Sub
        If Not r_louFang Is Nothing Then
            rowsOfFw = dt_fw.DataTable.Select("louID = " & r_louFang("ID") & " and usingState = 1 and levelType = '房间'")
        End If
        Dim R_Fangwu As DataRow
        Dim dr_fw As DataRow
        Dim sdkt As Date = CType(dp_sdkt.Value, Date)
        Dim sdjs As Date = CType(dp_sdjs.Value, Date)
        Dim Colheading As String
        ' Redraw stays off while the table is cleared and refilled; ResumeRedraw at 191 must
        ' follow.
        dt_sds.StopRedraw()
        dt_sds.DataTable.DeleteFor("")
        For Each dr_fw In rowsOfFw
            rowsOfDt = dt.DataTable.Select("roomID = " & dr_fw("ID") & " And Houston = 1 And addDate >= #" & sdkt & "# and addDate <= #" & sdjs & "#")
            Dim r As Row = dt_sds.AddNew
            ' fuID leads to the parent row, which is the floor; louID leads to the building row
            ' that gives its name.
            R_Fangwu = dt_fw.DataTable.Find("ID = " & dr_fw("fuID"))
            If Not R_Fangwu Is Nothing Then
                r("楼房名称") = dt_fw.DataTable.Find("ID = " & dr_fw("louID")).Item("fwName")
                r("所在楼层") = R_Fangwu.Item("fwName")
            End If
            r("房间名称") = dr_fw("fwName")
            Dim r2 As DataRow = DataTables("RentManagement").Find("roomID = " & dr_fw("ID"))
            If Not r2 Is Nothing Then
                r2 = DataTables("customerInfo").Find("ID = " & r2("customerID"))
                If Not r2 Is Nothing Then
                End If
            End If
            Dim heji As Double = 0
            ' Each numeric column named exactly after a fee adds that fee's 收费 amounts. A column
            ' named after the fee with dots adds its 退费 amounts, since Trim(".") strips the dots,
            ' so a column "Water." collects refunds of "Water". heji sums both kinds into 合计.
            For Each c As Col In dt_sds.Cols
                If c.IsNumeric Then
                    For Each drs As DataRow In rowsOfDt
                        If drs("opType") = "收费" And drs("freeName") = c.Name Then
                            r(c.Name) += drs("xiaoji")
                            heji += drs("xiaoji")
                            ' Colheading collects each matched name once per match, across all
                            ' rooms, and ends with 合计. It becomes the TotalOn list for every
                            ' subtotal level.
                            Colheading &= c.Name & ","
                        End If
                        If c.Name.Contains(".") Then
                            If drs("opType") = "退费" And drs("freeName") = c.Name.Trim(".") Then
                                r(c.Name) += drs("xiaoji")
                                heji += drs("xiaoji")
                                Colheading &= c.Name & ","
                            End If
                        End If
                    Next
                    If r(c.Name) = 0 Then
                        r(c.Name) = 0
                    End If
                End If
            Next
            r("合计") = heji
        Next
        Colheading &= "合计"
        dt_sds.ResumeRedraw()
        Dim Check_sdfilter As WinForm.CheckBox = e.Form.Controls("Check_时段筛选")
        ' When checked, rows whose total is 0 are hidden.
        If Check_sdfilter.Checked Then
            Tables("财务中心_Table_时段").Filter = "合计 <> 0"
        Else
            Tables("财务中心_Table_时段").Filter = ""
        End If
        With Tables("财务中心_Table_时段")
            ' Old groups are cleared first so repeated runs do not stack subtotal levels; the
            ' three levels are floor, building and grand total ("*").
            .SubtotalGroups.Clear()
            .ClearSubtotal()
            .GroupAboveData = e.Form.Controls("IsAbove_时段").Checked
            .TreeVisible = True
            .SpillNode = True
            Dim sg As SubtotalGroup
            sg = New SubtotalGroup()
            sg.Aggregate = AggregateEnum.Sum
            sg.GroupOn = "所在楼层"
            sg.TotalOn = Colheading
            sg.Caption = "{0} 小计"
            .SubtotalGroups.Add(sg)
            sg = New SubtotalGroup()
            sg.Aggregate = AggregateEnum.Sum
            sg.GroupOn = "楼房名称"
            sg.TotalOn = Colheading
            sg.Caption = "{0} 小计"
            .SubtotalGroups.Add(sg)
            sg = New SubtotalGroup()
            sg.Aggregate = AggregateEnum.Sum
            sg.GroupOn = "*"
            sg.TotalOn = Colheading
            sg.Caption = "总计"
            .SubtotalGroups.Add(sg)
            .Subtotal()
        End With
    End Sub

    Public Sub AknImtHRzTrRSYzmV(ByVal e As ControlEventArgs)
        ' The TextBox3 value is part of the salt, so the same code decrypts differently for each
        ' client text. A result with three "|"-separated parts shows its middle part in TextBox4.
        Dim ClientTxt As String = e.Form.Controls("TextBox3").Value
        Dim AllTxt As String = O0__0_O0.DecryptText(e.Form.Controls("TextBox2").Value, "YOUR_DECRYPTION_KEY", ClientTxt & "@YOUR_SALT")
        If AllTxt.Contains("|") And AllTxt.Split("|").Length = 3 Then
            AllTxt = AllTxt.Split("|")(1)
            e.Form.Controls("TextBox4").Value = AllTxt
        Else
            MessageBox.Show("无效的注册码!请联系客服人员为您解决!", "提示", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End If
    End Sub

    Public Sub AMFWXM9SYm31AYja9(ByVal e As ControlEventArgs)
        MainTable = Tables("Waterfee")
        ' Waterfee becomes the main table, then the finance form opens on its fourth tab (index
        ' 3).
        Forms("财务中心").Open()
        Dim tc As WinForm.TabControl = Forms("财务中心").Controls("TabControl1")
        tc.SelectedIndex = 3
    End Sub

    Public Sub AgJBnXaCdg8vNY7kv(ByVal e As ControlEventArgs)
        Dim dlb As WinForm.ListView = Forms("基础设置").Controls("fwLvw")
        ' On Yes the room row is marked unusable, its list item is removed and the table is saved.
        ' The form closes whatever the answer.
        Dim result As DialogResult = MessageBox.Show("您确认要删除该房间吗?删除后数据不可恢复,请谨慎操作!", "提示", MessageBoxButtons.YesNo, MessageBoxIcon.Stop)
        If result = DialogResult.Yes Then
            Dim r As DataRow = dlb.Current.Tag
            r("usingState") = False '将房间设置为不可用状态
            dlb.Current.Delete()
            DataTables("fangwuTable").Save()
        End If
        e.Form.Close()
    End Sub

    Public Sub Alb06YkXE0O2GFOl9(ByVal e As ControlEventArgs)
        Dim Combo As WinForm.ComboBox = e.Form.Controls("Comb_lslf")
        Dim dp_sdkt As WinForm.DateTimePicker = e.Form.Controls("流水时段开始")
        Dim dp_sdjs As WinForm.DateTimePicker = e.Form.Controls("流水时段结束")
        ' Printing needs a chosen building. The title joins the Heading parameter with the
        ' building name, and the subtitle shows the date range and the print time.
        If Combo.Value = "请选择楼房" Then
            MessageBox.Show("请选择您要打印表格的楼房!", "提示")
            Exit Sub
        End If
        Dim Dt_Parameter As DataTable = DataTables("parameter")

        With Tables("财务中心_Table_按流水").PrintInfo
            .Title = Dt_Parameter.Find("paraCode = 'Heading'").Item("paraValue") & " 【" & Combo.Value & "】"
            .SubTitle = dp_sdkt.Value & "至" & dp_sdjs.Value & " 收费按流水统计报表" & "              打印日期 : " & Format(DateTime.Now, "yyyy-MM-dd HH:mm:ss")
            .PageFooter = "第[PageNo]页,共[PageCount]页"
            .PageFooterLine = True
            '设置打印纸张大小类型
            .PaperKind = Printing.PaperKind.A4
            '设置打印区域大小
            .FitIntoPage = True
            '设置打左右边距
            .RightMargin = 8
            .LeftMargin = 8
            '设置打上下边距
            .TopMargin = 10
            .BottomMargin = 10
        End With
        '打印
        Tables("财务中心_Table_按流水").Print()
    End Sub

    Public Sub AZtavOwEWvgmMCE0E(ByVal e As ControlEventArgs)
        ' Steps the selection forward, wrapping from the last item back to the first.
        If e.Sender.SelectedIndex < e.Sender.Items.Count - 1 Then
            e.Sender.SelectedIndex += 1
        Else
            e.Sender.SelectedIndex = 0
        End If
    End Sub

    Public Sub AILIaP9LSD8vRUYVo(ByVal e As ControlEventArgs)
        Dim dt As Table = Tables("收费管理_ChTable")
        ' Unchecked hides the select column and shows only selected rows; checked shows every row
        ' with that column.
        If e.Sender.Checked = False Then
            dt.SetColVisibleWidth("freeName|100|Price|80|shuliang|80|Unit|60|xiaoji|100|beizhu|100")
            dt.Filter = "select = 1"
        Else
            dt.SetColVisibleWidth("select|60|freeName|100|Price|80|shuliang|80|Unit|60|xiaoji|100|beizhu|100")
            dt.Filter = ""
        End If
    End Sub

    Public Sub AthifzOdpAEFlC7Iw(ByVal e As ControlEventArgs)
        ' Hands a messaging URI to the system shell to open.
        Dim p As New Process
        p.File = "tencent://message/?uin= 10001"
        p.Start()
    End Sub

    Public Sub AYroMctyROGwna52e(ByVal e As Foxtable.FormattingEventArgs)
        Dim dt As Table = Tables("CostSetting")
        ' Cell text becomes the price of the current room's 押金 fee row; without such a row the
        ' text is left unchanged.
        Dim r_houJu As DataRow = dt.DataTable.Find("roomID = " & Tables("fangwuTable").Current("ID") & "and freeName = '押金'")
        If Not r_houJu Is Nothing Then
            e.Text = r_houJu.Item("Price")
        End If
    End Sub

    Public Sub AJhq5jFFFPFAZHUM7(ByVal e As ControlEventArgs)
        ' Unsaved edits to rooms and fee settings are thrown away before the form closes.
        DataTables("fangwuTable").RejectChanges()
        DataTables("CostSetting").RejectChanges()
        e.Form.Close()
    End Sub

    Public Sub ARrDG9nrmPjNVHQZJ(ByVal e As ControlEventArgs)
        ' Opens the daily management form on the room table, with its filter set to unrented
        ' rooms.
        MainTable = Tables("fangwuTable")
        Forms("日常管理").Open()
        Dim comb As WinForm.ComboBox = Forms("日常管理").Controls("fwFilter")
        comb.SelectedValue = "未租"
    End Sub

End Module
