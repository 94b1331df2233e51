' Event handlers for a rental-property workbook. Each one is bound to a form button, form load or
' close event, or grid formatting event. The largest handler builds a building, its floors and its
' rooms as a parent-child tree in fangwuTable, and creates ten CostSetting rows for the building
' and for each room. Many of the other handlers read Tables("fangwuTable").Current, so what they
' show depends on the row selected in that grid. Option Compare Text makes the string comparisons
' below, such as the Select Case labels, case-insensitive.
Option Compare Text
Imports Foxtable

Partial Public Module UserCode
    ''' <summary>
    ''' Validates the name, floor count and room count, then turns them into one room count per
    ''' floor. It adds the building row, its ten cost rows, the floor and room rows, and ten cost
    ''' rows per room. Both tables are saved before the other open forms are refreshed.
    ''' </summary>
    Public Sub AtyDUBk4qdZLyrRTI(ByVal e As Foxtable.ControlEventArgs) '绑定到:[Form].[新增楼房].[命令按钮].[OK].[单击]
        Dim lfName As WinForm.TextBox = e.Form.Controls("Txt_lfName")
        Dim fjNum As WinForm.NumericComboBox = e.Form.Controls("Num_fjNum")
        Dim lcNum As WinForm.NumericComboBox = e.Form.Controls("Num_lcNum")
        Dim tab As WinForm.TabControl = e.Form.Controls("TabControl")
        Dim fwTable As Table = Tables("fangwuTable")
        Dim costTable As Table = Tables("CostSetting")
        ' The Nothing check has to come first, because the duplicate lookup below calls CStr on
        ' the value.
        If lfName.Value Is Nothing Then
            MessageBox.Show("楼房名称不可以为空!", "提示", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Exit Sub
        End If
        ' Apostrophes are doubled so that a name such as O'Neil stays inside the filter's quoted
        ' literal.
        If fwTable.DataTable.Find("[fwName] = '" & CStr(lfName.Value).Replace("'", "''") & " '") IsNot Nothing Then
            MessageBox.Show("已经存在相同名称的楼房,请使用其它名称!", "提示", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Exit Sub
        End If
        If lcNum.Value Is Nothing Then
            MessageBox.Show("楼层数量不可以为空!", "提示", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Exit Sub
        End If
        ' Int rejects fractions: 2.5 gives Int 2, which is not equal to 2.5, so it fails. Only
        ' whole numbers from 1 to 30 pass.
        If lcNum.Value > 30 OrElse lcNum.Value < 1 OrElse lcNum.Value <> Int(lcNum.Value) Then
            MessageBox.Show("楼层数量须为1~30的整数!", "提示", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Exit Sub
        End If
        ' Tab 0 gives every floor the same room count, so fjNum is checked only there. The other
        ' tab takes per-floor counts from a grid instead.
        If tab.SelectedIndex = 0 Then
            If fjNum.Value Is Nothing Then
                MessageBox.Show("房间数量不可以为空!", "提示", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Exit Sub
            End If
            If fjNum.Value > 30 OrElse fjNum.Value < 1 OrElse fjNum.Value <> Int(fjNum.Value) Then
                MessageBox.Show("房间数量须为1~30的整数!", "提示", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Exit Sub
            End If
        End If

        Dim infoTable As Table = Tables("新增楼房_Table1")
        '为3列添加相应楼层的房间数量到list中
        Dim fjList As New List(Of Integer)

        If tab.SelectedIndex = 0 Then
            ' With 3 floors and 4 rooms, fjList becomes [4, 4, 4].
            For i As Integer = 1 To lcNum.Value
                fjList.Add(fjNum.Value)
            Next
        Else
            ' Reads 房间数量 from the first lcNum rows of the grid, so the grid must hold at least
            ' that many filled rows.
            For i As Integer = 0 To lcNum.Value - 1
                fjList.Add(infoTable.Rows(i)("房间数量"))
            Next
        End If

        Dim cstNum As Integer = 10 '每个房间默认的押金 租金数目

        ' Redraw is suspended during the bulk AddNew calls and restored only after all rows exist.
        fwTable.StopRedraw()
        costTable.StopRedraw()

        '加楼房
        Dim fwRowLou As Row = fwTable.AddNew()
        ' ID is copied from the _identify value so that child rows can point at it through fuID
        ' and louID. The building is the root, with fuID and louID both 0.
        fwRowLou("ID") = fwRowLou("_identify")
        fwRowLou("fuID") = 0
        fwRowLou("louID") = 0
        fwRowLou("fwName") = lfName.Value
        fwRowLou("levelType") = "楼房"

        '添加10个押金租金,合同日期都属于楼房的  先添加
        For i As Integer = 1 To cstNum
            ' Building-level cost rows store the building ID in roomID and 0 in lfID. senID and
            ' sortID both run from 1 to 10.
            Dim cstRow As Row = costTable.AddNew()
            cstRow("roomID") = fwRowLou("ID")
            cstRow("lfID") = 0
            cstRow("senID") = i
            cstRow("sortID") = i
            cstRow("ID") = cstRow("_identify")
        Next

        '加楼层和房间
        Dim fangJianList As New List(Of Row)

        ' Each floor's parent and building are both the building row. Floors are named 第1层, 第2层
        ' and so on, in list order.
        For i As Integer = 0 To fjList.Count - 1
            Dim fwRowLc As Row = fwTable.AddNew()
            fwRowLc("ID") = fwRowLc("_identify")
            fwRowLc("fuID") = fwRowLou("ID")
            fwRowLc("louID") = fwRowLou("ID")
            fwRowLc("fwName") = "第" & i + 1 & "层"
            fwRowLc("levelType") = "楼层"
            For j As Integer = 1 To fjList(i)
                Dim fjRow As Row = fwTable.AddNew()
                ' Room rows are collected here so the cost loop below can reach them and the
                ' progress bar can size itself.
                fangJianList.Add(fjRow)
                fjRow("ID") = fjRow("_identify")
                fjRow("fuID") = fwRowLc("ID")
                fjRow("louID") = fwRowLou("ID")
                ' Room names are the floor number followed by a two-digit room number. Floor 2,
                ' room 3 gives 2, 0, 3, which is 203房. Floor 2, room 12 gives 212房, and floor 12,
                ' room 5 gives 1205房.
                If j < 10 Then '房间为一位数则在前面添加0 就是加101 102
                    fjRow("fwName") = i + 1 & "0" & j & "房"
                Else
                    fjRow("fwName") = i + 1 & j & "房"
                End If
                fjRow("levelType") = "房间"
            Next
        Next

        '添加进度条
        Dim pgBar As WinForm.ProgressBar = e.Form.Controls("ProgressBar1")
        pgBar.Value = 0 '进度条模块
        pgBar.Minimum = 0
        ' The bar's maximum is the total room count, and it advances once per room.
        pgBar.Maximum = fangJianList.Count

        For Each roomRow As Row In fangJianList
            pgBar.Value = pgBar.Value + 1 '进度条模块
            For j As Integer = 1 To cstNum
                Dim cstRow As Row = costTable.AddNew()
                ' Room-level cost rows set lfID to the building ID, unlike the building's own
                ' rows, which use 0. roomID holds the room's ID.
                cstRow("lfID") = fwRowLou("ID")
                cstRow("roomID") = roomRow("ID")
                cstRow("senID") = j
                cstRow("sortID") = j
                cstRow("ID") = cstRow("_identify")
            Next
        Next

        fwTable.ResumeRedraw()
        costTable.ResumeRedraw()

        ' Both tables are saved only after every row has been added.
        fwTable.DataTable.Save()
        costTable.DataTable.Save()

        ' Puts the new building's name on btn_tree in 基础设置 and clicks it, which hands the name to
        ' that button's handler.
        Dim btn_tree As WinForm.Button = Forms("基础设置").Controls("btn_tree")
        btn_tree.Text = lfName.Value
        btn_tree.PerformClick()

        ' The new building is selected in 日常管理 only if that form is already open.
        If Forms("日常管理").Opened Then
            Dim louCom As WinForm.ComboBox = Forms("日常管理").Controls("fwLouFang")
            louCom.SelectedValue = lfName.Value
        End If
        MessageBox.Show("添加楼房成功!", "提示", MessageBoxButtons.OK, MessageBoxIcon.Information)
        e.Form.Close()
    End Sub

    ''' <summary>
    ''' Looks up the deposit row by the current fangwuTable row, not by the row being formatted, and
    ''' shows its price and unit. When no row matches, the text is left unchanged.
    ''' </summary>
    Public Sub ATF9weKmkBbOaMjHy(ByVal e As Foxtable.FormattingEventArgs) '绑定到:[DataTable].[周四2].[押金租金设置].[全额押金].[格式化]
        Dim row As DataRow = DataTables("CostSetting").Find("roomID = " & Tables("fangwuTable").Current("ID") _
                                & " and freeName = '押金'")
        If row IsNot Nothing Then '自定义类型为DataRow
            e.Text = row("Price") & " " & row("Unit")
        End If
    End Sub

    ''' <summary>
    ''' Same deposit lookup as the handler above, bound to the 财务中心 row formatting.
    ''' </summary>
    Public Sub AWYUZsFFLoPXOWyHD(ByVal e As Foxtable.FormattingEventArgs) '绑定到:[Table].[财务中心].[行格式化]
        Dim row As DataRow = DataTables("CostSetting").Find("roomID = " & Tables("fangwuTable").Current("ID") _
                               & " and freeName = '押金'")
        If row IsNot Nothing Then '自定义类型为DataRow
            e.Text = row("Price") & " " & row("Unit")
        End If
    End Sub

    Public Sub AbhV1gUC2Ws5hNKR2(ByVal e As Foxtable.ControlEventArgs) '绑定到:[Form].[控件已添加列表].[APP].[新增设备].[Click]
        Dim shebeiTable As Table = Tables("shebei")
        Dim fwTable As Table = Tables("fangwuTable")
        ' The new equipment row is linked to the currently selected fangwuTable row. It is not
        ' saved here; the 楼房管理 save button does that.
        Dim shebeiRow As Row = shebeiTable.AddNew
        shebeiRow("ID") = shebeiRow("_Identify")
        shebeiRow("roomID") = fwTable.Current("ID")
    End Sub

    Public Sub A1JpoQIvd483gc2Mc(ByVal e As Foxtable.FormattingEventArgs) '绑定到:[Table].[水费管理].[Serial].[行格式化]
        Dim tab As Table = Tables("Waterfee")
        ' Shows the Serial of the first Waterfee row for the current room. When there is none, the
        ' text is left unchanged.
        Dim row As DataRow = tab.DataTable.Find("roomID = " & Tables("fangwuTable").Current("ID"))
        If row IsNot Nothing Then '自定义类型为DataRow
            e.Text = "NO . " & row("Serial")
        End If
    End Sub

    Public Sub AtWmXlhzbRrIddUUN(ByVal e As Foxtable.ControlEventArgs) '绑定到:[Form].[楼房管理].[命令按钮].[入住一览表].[单击]
        ' Makes fangwuTable the main table, opens 日常管理, and pre-selects the 待进账 filter.
        MainTable = Tables("fangwuTable")
        Forms("日常管理").Open(Integer.MaxValue, Integer.MaxValue)
        Dim filterCombox As WinForm.ComboBox = Forms("日常管理").Controls("fwFilter")
        filterCombox.SelectedValue = "待进账"
    End Sub

    Public Sub APXa7M2HHaXX9S4NK(ByVal e As Foxtable.ControlEventArgs) '绑定到:[Form].[楼房管理].[命令按钮].[保存].[单击]
        DataTables("shebei").Save()
    End Sub

    ''' <summary>
    ''' Fills the contract template by plain text replacement of placeholder words. The result is
    ''' written both to doc.doc and to hetong1.html, and the browser is pointed at the HTML copy.
    ''' </summary>
    Public Sub A8madR9TGtkFsMc3P(ByVal e As Foxtable.FormEventArgs) '绑定到:[Form].[预览合同].[Load]
        Dim webBrow As WinForm.WebBrowser = e.Form.Controls("WebBrowser1")
        Dim hhPath As String = ProjectPath & "soure\hetong.html"
        Dim displayPath As String = ProjectPath & "soure\hetong1.html"
        Dim docPath As String = ProjectPath & "soure\doc.doc"

        Dim hhttmlString As String = FileSys.ReadAllText(hhPath)
        Dim fwRow As Row = Tables("fangwuTable").Current
        Dim paramTable As DataTable = DataTables("parameter")
        Dim rmRow As Row = Tables("RentManagement").Current
        Dim cus As Row = Tables("customerInfo").Current


        '所有需要替换的标识符号+值 数据表定义为字符串列值
        Dim changeDict As New Dictionary(Of String, String)
        Dim ftxtFj As WinForm.Label = Forms("合同管理").Controls("fjTitle")
        ' Find with index 0 returns the first matching parameter row. The Heading, PartyA and
        ' Housing rows are expected to exist.
        changeDict.Add("Heading", paramTable.Find("paraCode = 'Heading'", "", 0)("paraValue"))
        changeDict.Add("roomName", ftxtFj.Text)
        changeDict.Add("fwArea", fwRow("fwArea"))
        changeDict.Add("PartyA", paramTable.Find("paraCode = 'PartyA'", "", 0)("paraValue"))
        changeDict.Add("PartyB", cus("customerName"))
        changeDict.Add("remindDate", fwRow("remindDate"))
        Dim chStr As String = paramTable.Find("paraCode = 'Housing'", "", 0)("paraValue") '楼房,房间权证情况下标
        ' Housing holds a dash-separated list that is turned into option elements. "A-B" becomes
        ' <option>A</option>, a line break, then <option>B</option>.
        chStr = chStr.Replace("-", "</option>" & vbCrLf & "<option>")
        chStr = "<option>" & chStr & "</option>"
        changeDict.Add("Housing", chStr)

        ' The expiry date is the check-in date plus Term months, and it is stored under the
        ' CheckInDate key. AddMonths clamps the day, so a check-in on the 31st with a one-month
        ' term lands on the last day of a shorter month.
        Dim dt As Date = rmRow("CheckInDate")
        dt = dt.AddMonths(rmRow("Term"))
        changeDict.Add("CheckInDate", Format(dt, "yyyy年MM月dd日")) '到期时间
        ' Each key is replaced everywhere in the text, in insertion order. Values inserted by
        ' earlier keys are therefore also searched for later keys.
        For Each key As String In changeDict.Keys
            hhttmlString = hhttmlString.Replace(key, changeDict(key))
        Next
        FileSys.WriteAllText(docPath, hhttmlString, False, System.Text.Encoding.UTF8)
        FileSys.WriteAllText(displayPath, hhttmlString, False, System.Text.Encoding.UTF8)

        '这里设置字体大小才生效  在格式化里面无效
        webBrow.Address = displayPath
        Dim fontPick As WinForm.FontPicker = e.Form.Controls("FontPicker1")
        fontPick.Value = "微软雅黑"

    End Sub

    Public Sub Ad6iT0nT38VdHs1y2(ByVal e As Foxtable.ControlEventArgs) '绑定到:[Form].[基础设置].[命令按钮].[取消].[单击]
        ' Discards every unsaved change in fangwuTable, including rows added since the last save.
        DataTables("fangwuTable").RejectChanges()
    End Sub

    Public Sub AuLQHos50pWRHLOL6(ByVal e As Foxtable.ControlEventArgs) '绑定到:[Form].[预览合同].[命令按钮].[Button1].[单击]
        ' Prints the form's own print document.
        Dim pDoc As PrintDoc = e.Form.GernatePrintDoc()
        pDoc.Print()
    End Sub

    Public Sub ANYgitmbnNaBEEnbv(ByVal e As Foxtable.FormEventArgs) '绑定到:[Form].[租客信息].[Closed]
        ' On close, clicks the form's 填数据 button. When 房间管理 is open, it hides the previous and
        ' next buttons.
        Dim okBtn As WinForm.Button = e.Form.Controls("填数据")
        okBtn.PerformClick()
        If Forms("房间管理").Opened Then
            e.Form.Controls("上一条").Visible = False
            e.Form.Controls("下一条").Visible = False
        End If
    End Sub

    Public Sub AIRK0IejmQNeyhv7F(ByVal e As Foxtable.ControlEventArgs) '绑定到:[Form].[房态].[命令按钮].[btn_up].[单击]
        ' Recalculates only under the 欠费 filter. It moves the list one item back, then clicks
        ' 日常管理's qdwz button and this form's btn_sx, in that order.
        If Forms("日常管理").Controls("fwFilter").Value = "欠费" Then '如果是欠费状态,则重新计算
            Dim lv As WinForm.ListView = Forms("日常管理").Controls("fwLvw")
            lv.Position = lv.Position - 1
            Dim btn As WinForm.Button = Forms("日常管理").Controls("qdwz")
            btn.PerformClick()
            Dim btn1 As WinForm.Button = e.Form.Controls("btn_sx")
            btn1.PerformClick()

        End If
    End Sub

    Public Sub Ad7YxIkGDeN27tmmW(ByVal e As Foxtable.ControlEventArgs) '绑定到:[Form].[控件已添加列表].[APP].[删除设备].[Click]
        ' Deletes the current equipment row only after the user answers Yes. The deletion is kept
        ' in memory until a save.
        If Tables("shebei").Current IsNot Nothing Then
            '询问用户           若是就删除行，否就不管
            Dim r As DialogResult = MessageBox.Show("您确认要删除该设备吗? 删除后数据不可恢复,请谨慎操作!", "提示", MessageBoxButtons.YesNo, MessageBoxIcon.Error)
            If r = DialogResult.Yes Then
                Tables("shebei").Current.Delete()
                MessageBox.Show("删除成功!", "提示")
            End If
        Else
            MessageBox.Show("未选中任何数据!", "提示")
        End If

    End Sub

    Public Sub A8cZZgk9XGARC9SMn(ByVal e As Foxtable.ControlEventArgs) '绑定到:[Form].[安全设置].[命令按钮].[OK].[单击]
        Dim comBox As WinForm.ComboBox = e.Form.Controls("ComboBox1")

        Dim time As Integer
        ' Maps the chosen label to milliseconds, so "1 分钟" gives 60 × 1000 = 60000. Labels must
        ' match exactly, including spacing. Any unmatched value leaves time at 0, the same as
        ' 永不锁屏.
        Select Case comBox.Value
            Case "1 分钟"
                time = 60000
            Case "3 分钟"
                time = 180000
            Case "5 分钟"
                time = 300000
            Case "10分钟"
                time = 600000
            Case "永不锁屏"
                time = 0
        End Select
        ' Writes the interval into 行为属性 of the 锁屏时间 row and saves it immediately.
        DataTables("用户行为记录").ReplaceFor("行为属性", time, "行为名称 = '锁屏时间'")
        DataTables("用户行为记录").Save()
        MessageBox.Show("设置成功", "提示")
        e.Form.Close()
    End Sub

    Public Sub AfuIoFh4wBXBsJ24e(ByVal e As Foxtable.FormattingEventArgs) '绑定到:[Table].[房屋管理].[reminderMode].[行格式化]
        Dim row As Row = Tables("fangwuTable").Current
        ' The tooltip text depends on whether the mode is natural-month reminders. The mode name
        ' itself is taken from the current fangwuTable row.
        If e.Value = "按自然月提醒" Then '即每个月的1号提醒
            e.Sender.ToolTip = row("reminderMode") & ": 即每月(或多个月后)的1号提醒收费"
        Else '每个几个月  从上一次的日期起算 几个月后提醒收费
            e.Sender.ToolTip = row("reminderMode") & ": 即每隔一个月(可以设置多个月)提醒收费"
        End If
    End Sub

    Public Sub AYhuLQkMUGH7BScJS(ByVal e As Foxtable.FormEventArgs) '绑定到:[Form].[房态].[Load]
        Dim xiangmu As New List(Of String)
        xiangmu.Add("欠费房屋")
        xiangmu.Add("待进账房屋")
        xiangmu.Add("标记房屋")
        xiangmu.Add("已租房屋")
        xiangmu.Add("未租房屋")
        xiangmu.Add("全部房屋")
        xiangmu.Add("合同到期房屋")
        xiangmu.Add("房屋总面积")

        '信息提醒
        Dim infoTable As Table = Tables("提醒窗口_Table1")
        ' Builds a throwaway two-column string table and binds it to the reminder grid.
        Dim tableBuilder As New DataTableBuilder("t")
        With tableBuilder
            .AddDef("提醒项目", GetType(String))
            .AddDef("统计", GetType(String))
            .Build(True)
        End With

        With infoTable
            .DataSource = tableBuilder.BuildDataSource
            .ExtendLastCol = True
            .SetColVisibleWidth("提醒项目|160|统计|160")
            .DefaultRowHeight = 32
            .Cols("提醒项目").TextAlign = 3
            .Cols("统计").TextAlign = 2
            .Cols("统计").TextAlignFixed = 2
        End With
        e.Form.Text = Format(Date.Today, "yyyy 年 MM 月 dd日") & "  房态提醒"

        Dim fwTable As DataTable = DataTables("fangwuTable")
        '遍历项目的时候就做计算
        For i As Integer = 0 To xiangmu.ToArray.Length - 1 '循环添加数据
            Dim infoRow As Row = infoTable.AddNew()
            infoRow("提醒项目") = xiangmu(i)
            Select Case xiangmu(i)
                Case "欠费房屋"
                    infoRow("统计") = fwTable.Compute("Count([fwName])", "usingState = 1 and chargeState = 1") & " 间"
                Case "待进账房屋"
                    infoRow("统计") = fwTable.Compute("Count([fwName])", "usingState = 1 and IsHouston = 1") & " 间"
                Case "标记房屋"
                    infoRow("统计") = fwTable.Compute("Count([fwName])", "usingState = 1 and flagState = 1") & " 间"
                Case "已租房屋"
                    infoRow("统计") = fwTable.Compute("Count([fwName])", "usingState = 1 and rentalState = 1") & " 间"
                Case "未租房屋"
                    infoRow("统计") = fwTable.Compute("Count([fwName])", "usingState = 1 and rentalState = 0 and levelType = '房间'") & " 间"
                Case "全部房屋"
                    infoRow("统计") = fwTable.Compute("Count([fwName])", "usingState = 1 and levelType = '房间'") & " 间"
                Case "合同到期房屋"
                    infoRow("统计") = fwTable.Compute("Count([fwName])", "usingState = 1 and [contractStatus] = 1") & " 间"
                Case "房屋总面积"
                    infoRow("统计") = fwTable.Compute("Sum(fwArea)", "[usingState] = 1 and levelType = '房间' ") & " ㎡"
            End Select

        Next
    End Sub

    Public Sub AGE79lR55kFfzDOPR(ByVal e As Foxtable.ControlEventArgs) '绑定到:[Form].[财务中心].[命令按钮].[fin_shenhe].[单击]
        ' Asks for confirmation only if at least one row is still unconfirmed. The empty filter in
        ' ReplaceFor then marks every row of that table as confirmed.
        If Tables("财务中心_Table_shenhe").DataTable.Find("确认进账 = 0 ") IsNot Nothing Then
            Dim result As DialogResult = MessageBox.Show("您确认选择的收费进账吗?" & vbCrLf & "确认进账后,该费用将不可修改!" _
                                      , "提示", MessageBoxButtons.YesNo, MessageBoxIcon.Question)
            If result = DialogResult.Yes Then
                Tables("财务中心_Table_shenhe").DataTable.ReplaceFor("确认进账", True, "")
            End If
        Else
            MessageBox.Show("没有需要审核的费用", "提示")
        End If

    End Sub

    Public Sub AEdOYvXTqvLPCmAqi(ByVal e As Foxtable.FormattingEventArgs) '绑定到:[Table].[财务中心].[orderTime].[行格式化]
        ' Shows the order time as a Chinese-style year-month-day date.
        e.Text = Format(e.Value, "yyyy年MM月dd日")
    End Sub

    Public Sub AAhbuWGxQ1H4XobrW(ByVal e As Foxtable.ControlEventArgs) '绑定到:[Form].[财务中心].[命令按钮].[下一条].[单击]
        With Tables("财务中心_Table_shenhe")
            ' Moves to the next record, then clicks 填数据 so the form fields reload for that row.
            .Position = .Position + 1
        End With
        Dim btn As WinForm.Button = e.Form.Controls("填数据")
        btn.PerformClick()
    End Sub

End Module
