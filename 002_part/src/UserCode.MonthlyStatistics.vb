' Event handlers for a Foxtable rental and charges application. They toggle the meter-reading
' filter, set up and print finance tables, prepare and discard meter-record edits, rebuild a
' monthly per-room charge table with floor subtotals, and fill in tooltips and cell text. Each
' print handler puts the parameter row whose paraCode is Heading, followed by the chosen building,
' at the head of the title. The meter entry form takes its mode from the caption of the 水电抄表
' form's btn_sx button and works on the current reading row. Option Compare Text makes every
' string comparison in the module case-insensitive, including opType, freeName and column-name
' matches.
Option Compare Text

Imports Foxtable

Public Module UserCode

    ''' <summary>
    ''' Switches the reading table between a selection view and a filtered view. The column string
    ''' is a list of column name and width pairs separated by "|". Only the checked branch includes
    ''' xuan, at width 40, so rows can be ticked there, and only that branch shows the 全选 checkbox.
    ''' </summary>
    Public Sub A5ODlCrev7vgyo3sW(ByVal e As Foxtable.ControlEventArgs)
        '=============全选赋值============
        Dim t水电抄表_chaobiao As Table = Tables("水电抄表_chaobiaoTable")
        Dim cbx全选 As WinForm.CheckBox = e.Form.Controls("全选")
        If e.Sender.Checked = True Then
            t水电抄表_chaobiao.Filter = ""
            t水电抄表_chaobiao.SetColVisibleWidth("xuan|40|roomName|120|ybName|120|riqi|120|dushu|130|preDushu|130|yongliang|100")
            cbx全选.Visible = True
            e.Sender.Text = "筛选完成"
        Else
            ' Once the selection is finished, only rows with xuan = 1 stay visible. Clearing the
            ' filter in the other branch brings back every row.
            t水电抄表_chaobiao.Filter = "xuan = 1"
            t水电抄表_chaobiao.SetColVisibleWidth("roomName|120|ybName|120|riqi|120|dushu|130|preDushu|130|yongliang|100")
            cbx全选.Visible = False
            e.Sender.Text = "筛选房间"
        End If
    End Sub

    Public Sub AAozI8N97NTvMVqLn(ByVal e As Foxtable.ControlEventArgs)
        '=====本月查询=====
        Dim bt查询 As WinForm.Button = e.Form.Controls("btn_本月查询")

        ' Runs whatever the 本月查询 button's click does, so this control triggers the same query
        ' without repeating its code.
        bt查询.PerformClick()

    End Sub

    Public Sub ACme1ECPhEYsEO18M(ByVal e As Foxtable.ControlEventArgs)

        Forms("收费管理").Open()
    End Sub

    Public Sub AElxAwtFbe4BuNrxe(ByVal e As Foxtable.ControlEventArgs)
        '============客户信息打印==================
        Dim cb楼房 As WinForm.ComboBox = e.Form.Controls("Comb_khlf")
        Dim cb状态 As WinForm.ComboBox = e.Form.Controls("Comb_khzt")
        Dim dt参数 As DataTable = DataTables("parameter")
        With Tables("财务中心_Table_客户信息").PrintInfo
            ' Relies on a parameter row whose paraCode is Heading. Find with an empty sort and
            ' index 0 returns the first match.
            .Title = dt参数.Find("paraCode = 'Heading'", "", 0).Item("paraValue") & " 【" & cb楼房.Value & "】"
            ' The print time is formatted with 24-hour hours, so two prints in the same afternoon
            ' can be told apart.
            .SubTitle = " 客户信息统计情况--" & cb状态.Value & "              打印日期 : " & Format(DateTime.Now, "yyyy-MM-dd HH:mm:ss")
            .PageFooter = "第[PageNo]页,共[PageCount]页"
            .PageFooterLine = True
            .PaperKind = Printing.PaperKind.A4
            .FitIntoPage = True
            .RightMargin = 8
            .LeftMargin = 8
            .TopMargin = 10
            .BottomMargin = 10
        End With
        Tables("财务中心_Table_客户信息").Print(True)
    End Sub

    Public Sub AFmlWGib9jSEERJF9(ByVal e As Foxtable.ControlEventArgs)
        Dim cb楼房 As WinForm.ComboBox = e.Form.Controls("Comb_sdlf")
        Dim dt开始 As WinForm.DateTimePicker = e.Form.Controls("时段开始")
        Dim dt结束 As WinForm.DateTimePicker = e.Form.Controls("时段结束")
        ' The placeholder text means no building is chosen, so nothing is printed and a prompt is
        ' shown instead.
        If cb楼房.Value = "请选择楼房" Then
            MessageBox.Show("请选择您要打印表格的楼房!", "提示")
        Else

            Dim dt参数 As DataTable = DataTables("parameter")
            With Tables("财务中心_Table_时段").PrintInfo
                .Title = dt参数.Find("paraCode = 'Heading'", "", 0).Item("paraValue") & " 【" & cb楼房.Value & "】"
                ' The period dates are joined as plain text, so they appear in the default date
                ' format.
                .SubTitle = dt开始.Value & "至" & dt结束.Value & " 收费按房间统计报表" & "              打印日期 : " & Format(DateTime.Now, "yyyy-MM-dd HH:mm:ss")
                .PageFooter = "第[PageNo]页,共[PageCount]页"
                .PageFooterLine = True
                .PaperKind = Printing.PaperKind.A4
                .FitIntoPage = True
                .RightMargin = 8
                .LeftMargin = 8
                .TopMargin = 10
                .BottomMargin = 10
            End With
            Tables("财务中心_Table_时段").Print(True)
        End If
    End Sub

    ''' <summary>
    ''' Prepares the meter entry form from the current reading row. The form caption copies btn_sx's
    ''' text and then selects the mode. The yibiao record is located by the reading's cbID.
    ''' </summary>
    Public Sub AO9pfK5BA1ZnVrJr2(ByVal e As Foxtable.FormEventArgs)
        Dim dtyibiao As table = Tables("yibiao")
        Dim dt水电抄表_chaobiao As Table = Tables("水电抄表_chaobiaoTable")
        Dim btn水电抄表 As Foxtable.WinForm.Button = Forms("水电抄表").Controls("btn_sx")
        e.Form.Text = btn水电抄表.Text
        Dim rowdetail As Row = Tables("水电抄表_chaobiaoTable").Current
        Dim yibiaoDRow As DataRow
        yibiaoDRow = dtyibiao.DataTable.Find("ID = " & rowdetail.Item("cbID"), "", 0)
        e.Form.Controls("房间名称").BindingField = "水电抄表_chaobiaoTable.roomName"
        e.Form.Controls("仪表名称").BindingField = "水电抄表_chaobiaoTable.ybName"
        Select Case e.Form.Text
            Case "更正"
                dtyibiao.Position = dtyibiao.FindRow(yibiaoDRow)
                ' A record already marked 换表 keeps that mark. Any other record is relabelled 更正.
                If dtyibiao.Current.Item("gl") <> "换表" Then
                    dtyibiao.Current.Item("gl") = "更正"
                End If
            Case "补录", "单个录入", "换表"
                ' A new meter record copies the room, building, fee and price from the current
                ' reading. Its addDate is set to the reading date riqi.
                Dim rowyibiao As Row = dtyibiao.AddNew()
                ' The ID is copied from the table's auto-number column.
                rowyibiao.Item("ID") = rowyibiao.Item("_Identify")
                rowyibiao.Item("roomID") = rowdetail("roomID")
                rowyibiao.Item("lfID") = rowdetail("lfID")
                rowyibiao.Item("freeID") = rowdetail("freeID")
                rowyibiao.Item("freeName") = rowdetail("freeName")
                rowyibiao.Item("freeType") = rowdetail("freeType")
                rowyibiao.Item("addDate") = rowdetail("riqi")
                rowyibiao.Item("ybName") = rowdetail("ybName")
                rowyibiao.Item("Price") = rowdetail("Price")
                ' Only the gl mark differs between the three add modes, and 单个录入 leaves it empty.
                Select Case e.Form.Text
                    Case "补录"
                        rowyibiao.Item("gl") = "补录"
                    Case "单个录入"
                        rowyibiao.Item("gl") = ""
                    Case "换表"
                        rowyibiao.Item("gl") = "换表"
                End Select
            Case "删除"
                ' Only moves the current yibiao row onto the matching record. Nothing is deleted
                ' here.
                dtyibiao.Position = dtyibiao.FindRow(yibiaoDRow)
        End Select
    End Sub

    Public Sub AoWWLKvTAFEMpVu3D(ByVal e As Foxtable.FormEventArgs)
        ' Throws away every unsaved change in yibiao. This includes rows added and gl marks set
        ' when the entry form was prepared, unless they were saved first.
        DataTables("yibiao").RejectChanges()
    End Sub

    Public Sub ARzWJwQwMTjyHN0N1(ByVal e As Foxtable.ControlEventArgs)
        '============年汇总统计打印==================
        Dim cb楼房 As WinForm.ComboBox = e.Form.Controls("Comb_anlf")
        Dim cb年份 As WinForm.ComboBox = e.Form.Controls("Comb_annf")

        If cb楼房.Value = "请选择楼房" Then

        Else

            Dim dt参数 As DataTable = DataTables("parameter")
            With Tables("财务中心_Table_annian").PrintInfo
                .Title = dt参数.Find("paraCode = 'Heading'", "", 0).Item("paraValue") & " 【" & cb楼房.Value & "】"
                .SubTitle = cb年份.Value & "年" & " 收费按年汇总统计报表" & "              打印日期 : " & Format(DateTime.Now, "yyyy-MM-dd HH:mm:ss")
                .PageFooter = "第[PageNo]页,共[PageCount]页"
                .PageFooterLine = True
                .PaperKind = Printing.PaperKind.A4
                .FitIntoPage = True
                .RightMargin = 8
                .LeftMargin = 8
                .TopMargin = 10
                .BottomMargin = 10
            End With
            Tables("财务中心_Table_annian").Print(True)
        End If
    End Sub

    ''' <summary>
    ''' Rebuilds the monthly table with one row per in-use room of the chosen building. Each numeric
    ''' column holds that room's month total for the fee named by the column. 合计 sums all of them,
    ''' and two subtotal levels are added on top.
    ''' </summary>
    Public Sub AmVZ0OMF9SwaVhh0m(ByVal e As Foxtable.ControlEventArgs)
        Dim dtfangwu As Table = Tables("fangwuTable")
        Dim cb楼房 As WinForm.ComboBox = e.Form.Controls("Comb_bylf")
        Dim cb年份 As WinForm.ComboBox = e.Form.Controls("Comb_bynf")
        Dim cb月份 As WinForm.ComboBox = e.Form.Controls("Comb_byyf")
        Dim cb状态 As WinForm.ComboBox = e.Form.Controls("Comb_zt")
        Dim dtshoufei As Table = Tables("ChargeDetails")
        Dim Row楼房 As DataRow
        Dim rowfangwu As List(Of DataRow)
        Dim dr As List(Of DataRow)
        Dim strsubtotalgroupson As String
        Dim t本月情况 As Table = Tables("财务中心_Table_本月情况")
        rowfangwu = New List(Of DataRow)
        dr = New List(Of DataRow)
        ' The building combo's selected item is read as a row of fangwuTable, and its ID is
        ' matched against each room's louID.
        Row楼房 = cb楼房.SelectedItem
        If cb楼房.Value = "全部楼房" Then

        Else
            If Row楼房 IsNot Nothing Then
                ' If no building row is selected, the room list stays empty. The table is then
                ' cleared and left with only subtotal rows.
                rowfangwu = dtfangwu.DataTable.Select("louID = " & Row楼房.Item("ID") & " and usingState = 1 and levelType = '房间'")
            End If

            Dim intyear As Integer = cb年份.Value
            Dim intmonth As Integer = cb月份.Value
            Dim dtStart As New DateTime(intyear, intmonth, 1)
            ' The range runs from day 1 to DaysInMonth of the chosen month. For example, month 2
            ' of a leap year ends on day 29.
            Dim dtEnd As New DateTime(intyear, intmonth, DateTime.DaysInMonth(intyear, intmonth))
            t本月情况.StopRedraw()
            ' Stops redrawing and empties the table before refilling it, so rows from an earlier
            ' query are not shown twice.
            t本月情况.DataTable.DeleteFor("")

            For Each rowfang As DataRow In rowfangwu
                ' Takes this room's detail rows with Houston = 1 whose addDate falls inside the
                ' month range. The dates are written as #…# literals.
                dr = dtshoufei.DataTable.Select("roomID = " & rowfang.Item("ID") & " And Houston = 1 And addDate >= #" & dtStart & "# and addDate <= #" & dtEnd & "#")
                Dim rownew As Row = t本月情况.AddNew()
                Dim rowlou As DataRow
                ' The floor is the room's parent record, found by its fuID in the same fangwu
                ' table.
                rowlou = dtfangwu.DataTable.Find("ID = " & rowfang.Item("fuID"), "", 0)
                If rowlou IsNot Nothing Then
                    rownew.Item("所在楼层") = rowlou.Item("fwName")
                End If
                rownew.Item("房间名称") = rowfang.Item("fwName")
                ' The current tenant comes from the first RentManagement row for the room, then
                ' from that row's customerID in customerInfo.
                Dim rowzhufang As DataRow = DataTables("RentManagement").Find("roomID = " & rowfang.Item("ID"), "", 0)
                If rowzhufang IsNot Nothing Then
                    rowzhufang = DataTables("customerInfo").Find("ID = " & rowzhufang.Item("customerID"), "", 0)
                    If rowzhufang IsNot Nothing Then
                        rownew.Item("当前住户") = rowzhufang.Item("customerName")
                    End If
                End If
                Dim dblxiaoji As Double = 0.0
                ' A numeric column collects the 收费 rows whose freeName equals its name. A column
                ' whose name contains a dot also collects 退费 rows for the fee named by the column
                ' with its leading and trailing dots trimmed. For example, a column named 水费.
                ' gathers refunds of 水费.
                For Each col As Col In t本月情况.Cols
                    If col.IsNumeric Then
                        For Each drdetail As DataRow In dr
                            If drdetail.Item("opType") = "收费" And drdetail.Item("freeName") = col.Name Then
                                rownew.Item(col.Name) = rownew.Item(col.Name) + drdetail.Item("xiaoji")
                                ' Both charges and refunds are added exactly as stored in xiaoji,
                                ' so the sign of a refund depends on how it was recorded.
                                dblxiaoji = dblxiaoji + drdetail.Item("xiaoji")
                                ' Every matching detail row appends its column name, so a name can
                                ' appear several times. 合计 is appended once after the loop.
                                strsubtotalgroupson = strsubtotalgroupson & col.Name & ","
                            End If
                            If col.Name.Contains(".") Then
                                If drdetail.Item("opType") = "退费" And drdetail.Item("freeName") = col.Name.Trim("."c) Then
                                    rownew.Item(col.Name) = rownew.Item(col.Name) + drdetail.Item("xiaoji")
                                    dblxiaoji = dblxiaoji + drdetail.Item("xiaoji")
                                    strsubtotalgroupson = strsubtotalgroupson & col.Name & ","
                                End If
                            End If
                        Next
                        If rownew.Item(col.Name) = 0 Then
                            rownew.Item(col.Name) = 0
                        End If
                    End If
                Next
                ' Written after the column loop, so 合计 ends up as the room's full sum even if it
                ' is itself a numeric column.
                rownew.Item("合计") = dblxiaoji
            Next
            strsubtotalgroupson = strsubtotalgroupson & "合计"
            t本月情况.ResumeRedraw()
            Dim cbx本月筛选 As WinForm.CheckBox = e.Form.Controls("Check_本月筛选")
            If cbx本月筛选.Checked Then
                ' When the filter checkbox is ticked, rooms with a zero total are hidden.
                Tables("财务中心_Table_本月情况").Filter = "合计 <> 0"
            Else
                Tables("财务中心_Table_本月情况").Filter = ""
            End If

            Dim tb本月情况 As Table = Tables("财务中心_Table_本月情况")
            '合计
            tb本月情况.SubtotalGroups.Clear()
            tb本月情况.GroupAboveData = e.Form.Controls("IsAbove_本月情况").Checked
            tb本月情况.TreeVisible = True
            tb本月情况.SpillNode = True
            ' The first level groups by floor and shows "floor name 小计". The second level, grouped
            ' on "*", adds one 总计 over all rows.
            Dim Group1 As New SubtotalGroup
            Group1.Aggregate = AggregateEnum.Sum
            Group1.GroupOn = "所在楼层"
            ' The total columns are only those that matched at least one detail row, plus 合计. If
            ' the month has no matching details, only 合计 is totalled.
            Group1.TotalOn = strsubtotalgroupson
            Group1.Caption = "{0} 小计"
            tb本月情况.SubtotalGroups.Add(Group1)
            Dim Group2 As New SubtotalGroup
            Group2.Aggregate = AggregateEnum.Sum
            Group2.GroupOn = "*"
            Group2.TotalOn = strsubtotalgroupson
            Group2.Caption = "总计"
            tb本月情况.SubtotalGroups.Add(Group2)
            tb本月情况.Subtotal()
        End If

    End Sub

    Public Sub AEh6pYZiur5VLVOId(ByVal e As Foxtable.FormattingEventArgs)
        Dim rowfangwu As Row = Tables("fangwuTable").Current
        ' The tooltip starts with the current room's reminderMode. The explanation after it
        ' depends on whether the cell shows 按自然月提醒.
        If e.Value = "按自然月提醒" Then
            e.Sender.ToolTip = rowfangwu.Item("reminderMode") & ": 即每月(或多个月后)的1号提醒收费"
        Else
            e.Sender.ToolTip = rowfangwu.Item("reminderMode") & ": 即每隔一个月(可以设置多个月)提醒收费"
        End If
    End Sub

    Public Sub AaB3N1SeJXJJiNBxP(ByVal e As Foxtable.ControlEventArgs)
        ' Prints the whole form using the document built by GernatePrintDoc.
        Dim doc As PrintDoc = e.Form.GernatePrintDoc
        doc.Print()
    End Sub

    Public Sub Al18yUHXhmsXneAa5(ByVal e As Foxtable.FormattingEventArgs)
        ' Shows the current room's 租金 price followed by its unit. If the room has no such cost
        ' setting, the text is left as it was.
        Dim rowCost As DataRow = DataTables("CostSetting").Find("roomID = " & Tables("fangwuTable").Current.Item("ID") & " and freeName = '租金'")
        If rowCost IsNot Nothing Then
            e.Text = rowCost.Item("Price") & " " & rowCost.Item("Unit")
        End If
    End Sub

    Public Sub ApGWuffKj2ibDY8vQ(ByVal e As Foxtable.ControlEventArgs)
        ' Only the user named 开发者 can toggle whether table captions are shown.
        If User.Name = "开发者" Then
            TableCaptionVisible = Not TableCaptionVisible
        End If
    End Sub

End Module
