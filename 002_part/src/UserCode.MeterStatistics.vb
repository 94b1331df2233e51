' Event handlers for a property-management form set filter and fill grids, chain to other handlers
' and check a registration code. Most handlers read or change shared table state such as the
' current row of fangwuTable or the position of 财务中心_Table_shenhe. They then pass control on by
' calling PerformClick on named buttons (btn_sx, 填数据, btn_chaxun, fw_sx_cz), so the order of steps
' matters. The query handler rebuilds 水电抄表_抄表统计 from scratch as a grid with one row per room and
' one numeric-named column per month. Option Compare Text makes every string comparison here
' case-insensitive, including the Select Case tab and mode names.
Option Compare Text

Imports Foxtable
Imports Foxtable.WinForm

Partial Public Module UserCode

    Public Sub Atf4Tniuoz562lPlx(ByVal e As Foxtable.ControlEventArgs)
        '选项卡切换事件
        Dim t As Table = Tables("fangwuTable")

        ' Picks the work by the caption of the selected tab page, so renaming a tab stops its case
        ' from matching; the 退费记账 case does nothing.
        Select Case e.Sender.SelectedPage.Text
            Case "设置"
                Dim st As Table = Tables("收费管理_settingTable")
                ' Limits the settings grid to rows of the room that is current in fangwuTable,
                ' which needs a current row to exist.
                st.Filter = "roomID = " & t.Current("ID") & "and OKfree = 1"
                ' ExtendLastCol stretches the last column over the remaining grid width.
                st.ExtendLastCol = True

                Dim tx As Table = Tables("收费管理_txTable")
                tx.Filter = "ID = " & t.Current("ID")
                tx.ExtendLastCol = True

            Case "收费记账"
                Dim b As Button = e.Form.Controls("btn_sx")
                ' Reruns btn_sx's Click handler so the charge grid is refreshed when this tab is
                ' shown.
                b.PerformClick()

            Case "退费记账"

            Case "押金记账"
                Dim t1 As Table = Tables("收费管理_yajingTab")
                ' Shows only deposit-type charges for the current room.
                t1.Filter = "freeType = '押金' and roomID = " & t.Current("ID")
                t1.ExtendLastCol = True
        End Select
    End Sub

    Public Sub A5T3FzyiHAKVMND0P(ByVal e As Foxtable.ControlEventArgs)
        '下一条
        With Tables("财务中心_Table_shenhe")
            ' The position must move before 填数据 is clicked, because that handler fills the form
            ' from whichever row is current.
            .Position += 1
        End With
        Dim aButton As Button = e.Form.Controls("填数据")
        aButton.PerformClick()
    End Sub

    Public Sub A49RWGw0LboHqUSEx(ByVal e As Foxtable.ControlEventArgs)
        '保存客户设置
        DataTables("fangwuTable").Save()
        Dim b As Button
        b = e.Form.Controls("btn_sx")
        b.PerformClick()
        ' The other form's room list is refreshed only while that form is open.
        If Forms("日常管理").Opened Then
            Dim c As Button = Forms("日常管理").Controls("fw_sx_cz")
            c.PerformClick()
        End If
        MessageBox.Show("保存成功!", "提示")

    End Sub

    Public Sub AsVgLn0kgJOff1k3L(ByVal e As Foxtable.ControlEventArgs)
        '查询
        Dim comb_year As ComboBox = e.Form.Controls("Comb_选年份")
        Dim comb_yibiao As ComboBox = e.Form.Controls("Comb_选仪表")
        Dim comb_loud As ComboBox = e.Form.Controls("Comb_选楼房")
        Dim comb_show As ComboBox = e.Form.Controls("Comb_filter")
        Dim mDr As DataRow
        ' Building, meter and year must all be chosen; the display mode is not checked, and a mode
        ' matching no case leaves the grid cleared and empty.
        If comb_loud.SelectedValue = "" Or comb_yibiao.SelectedValue = "" Or comb_year.SelectedValue = "" Then
            MessageBox.Show("请先选择楼房,仪表,和年份", "提示")
            Exit Sub
        End If
        ' The building combo's selected item is a DataRow, whose ID selects that building's rows
        ' of levelType 房间.
        mDr = comb_loud.SelectedItem

        Dim roomlist As New List(Of DataRow), allRow As New List(Of DataRow)

        roomlist = DataTables("fangwuTable").Select("louID = " & mDr.Item("ID") & " and levelType = '房间'")

        Dim tb_free As Table = Tables("水电抄表_抄表统计")
        '手动先清空表
        tb_free.DataTable.DeleteFor("")
        Dim t1, t2, Time2 As DateTime
        ' For a year of 2023 this gives t1 = 1 Jan 2023 and t2 = 31 Dec 2023, the range used by
        ' the 读数 mode.
        t1 = New DateTime(CInt(comb_year.SelectedValue), 1, 1)
        t2 = New DateTime(CInt(comb_year.SelectedValue), 12, DateTime.DaysInMonth(comb_year.SelectedValue, 12))

        Dim str As String = "[addDate] >= #" & t1 & "# And [addDate] <= #" & t2 & "#"

        ' Redraw stays stopped while rows are added and resumes at the end of the method.
        tb_free.StopRedraw()

        ' The modes are 读数 (raw readings), 用量 (usage per month) and 金额 (usage times price).
        Select Case comb_show.Value
            Case "读数"
                For Each dr In roomlist
                    Dim R As Row = tb_free.AddNew
                    R("roomID") = dr.Item("ID")
                    ' Find with sort addDate returns the matching cost setting that comes first by
                    ' date; if none matches, freeID stays empty.
                    mDr = DataTables("CostSetting").Find("roomID = " & dr.Item("ID") & " And freeName = '" & _
                                                         comb_yibiao.SelectedValue & " '", "addDate")
                    If Not (mDr Is Nothing) Then
                        R("freeID") = mDr.Item("ID")
                    End If
                    R("fwName") = dr.Item("fwName")
                    R("freeName") = comb_yibiao.SelectedValue

                    ' The year's readings come in ascending date order, and the loop below lets
                    ' later rows overwrite earlier ones.
                    allRow = DataTables("yibiao").Select("roomID = " & dr.Item("ID") & " And freeName = '" & _
                                                         comb_yibiao.SelectedValue & " ' and " & str, "addDate")
                    '给表格一个循环的机会
                    For Each c As Col In tb_free.Cols
                        ' 看列名是数字的话(就是月份)
                        If IsNumeric(c.Name) Then
                            '在明细表里找到当月的最后一条记录
                            For Each mDr1 As DataRow In allRow
                                Time2 = mDr1.Item("addDate")
                                ' Each reading in the column's month overwrites the cell, so the
                                ' latest reading wins: readings of 100 on 5 March and 130 on 28
                                ' March put 130 in column 3, and months with no reading stay
                                ' empty.
                                If Time2.Month = c.Name Then
                                    R(c.Name) = mDr1.Item("dushu")
                                End If
                            Next

                        End If
                    Next

                Next
            Case "用量"
                For Each dr In roomlist
                    Dim R As Row = tb_free.AddNew
                    R("roomID") = dr.Item("ID")
                    mDr = DataTables("CostSetting").Find("roomID = " & dr.Item("ID") & " And freeName = '" & _
                                                         comb_yibiao.SelectedValue & " '", "addDate")
                    If Not (mDr Is Nothing) Then
                        R("freeID") = mDr.Item("ID")
                    End If
                    R("fwName") = dr.Item("fwName")
                    R("freeName") = comb_yibiao.SelectedValue
                    '给表格一个循环的机会

                    For Each c As Col In tb_free.Cols
                        ' 看列名是数字的话(就是月份)
                        If IsNumeric(c.Name) Then
                            '再在明细表里找到小于当月总数的最后一条记录
                            t2 = New DateTime(CInt(comb_year.SelectedValue), CInt(c.Name), DateTime.DaysInMonth(comb_year.SelectedValue, CInt(c.Name)))

                            ' Takes every reading up to the last day of this month, newest first,
                            ' so allRow(0) is the newest reading and allRow(1) the one before it.
                            allRow = DataTables("yibiao").Select("roomID = " & dr.Item("ID") & " And freeName = '" & _
                                                                 comb_yibiao.SelectedValue & " ' and [addDate] <=  #" & t2 & "#", "addDate DESC")
                            '这里判断，读数变化，读数增减
                            If allRow.Count > 1 Then
                                ' At least two readings are needed to form a difference, so a
                                ' room's first reading ever produces no usage.
                                Time2 = allRow(0).Item("addDate")
                                ' The cell is filled only when the newest reading falls in this
                                ' column's month; otherwise the month stays empty.
                                If Time2.Month = c.Name Then
                                    ' The gl flag of the newest reading chooses how usage is
                                    ' computed.
                                    Select Case allRow(0).Item("gl")
                                        Case "换表"
                                            If allRow.Count > 3 Then
                                                ' After a meter change the usage adds two spans:
                                                ' readings 50, 0, 900, 850 give 50-0 + 900-850 =
                                                ' 100. With fewer than four rows only the newest
                                                ' span is used.
                                                R(c.Name) = allRow(0).Item("dushu") - allRow(1).Item("dushu") + allRow(2).Item("dushu") - allRow(3).Item("dushu")
                                            Else
                                                R(c.Name) = allRow(0).Item("dushu") - allRow(1).Item("dushu")
                                            End If
                                        Case "补录"
                                            ' A 补录 row skips the next reading and measures against
                                            ' the one after it. E.g. 150, 140, 120 gives 150-120 =
                                            ' 30. With only one earlier reading it measures against
                                            ' that one.
                                            If allRow.Count > 2 Then
                                                R(c.Name) = allRow(0).Item("dushu") - allRow(2).Item("dushu")
                                            Else
                                                R(c.Name) = allRow(0).Item("dushu") - allRow(1).Item("dushu")
                                            End If
                                        Case Else
                                            ' Normal case: newest minus previous, so 130 and 100
                                            ' give 30.
                                            R(c.Name) = allRow(0).Item("dushu") - allRow(1).Item("dushu")
                                    End Select
                                End If
                            End If

                        End If
                    Next

                Next
            ' Uses the same usage rules as 用量, including the 补录 skip, and multiplies by the Price
            ' on the newest reading.
            Case "金额"
                For Each dr In roomlist
                    Dim R As Row = tb_free.AddNew
                    R("roomID") = dr.Item("ID")
                    mDr = DataTables("CostSetting").Find("roomID = " & dr.Item("ID") & " And freeName = '" & _
                                                         comb_yibiao.SelectedValue & " '", "addDate")
                    If Not (mDr Is Nothing) Then
                        R("freeID") = mDr.Item("ID")
                    End If
                    R("fwName") = dr.Item("fwName")
                    R("freeName") = comb_yibiao.SelectedValue
                    '给表格一个循环的机会

                    For Each c As Col In tb_free.Cols
                        ' 看列名是数字的话(就是月份)
                        If IsNumeric(c.Name) Then
                            '再在明细表里找到小于当月总数的最后一条记录
                            t2 = New DateTime(CInt(comb_year.SelectedValue), CInt(c.Name), DateTime.DaysInMonth(comb_year.SelectedValue, CInt(c.Name)))

                            allRow = DataTables("yibiao").Select("roomID = " & dr.Item("ID") & " And freeName = '" & _
                                                                 comb_yibiao.SelectedValue & " ' and [addDate] <=  #" & t2 & "#", "addDate DESC")
                            '这里判断，读数变化，读数增减
                            If allRow.Count > 1 Then
                                Time2 = allRow(0).Item("addDate")
                                If Time2.Month = c.Name Then
                                    Select Case allRow(0).Item("gl")
                                        Case "换表"
                                            If allRow.Count > 3 Then
                                                ' With readings 50, 0, 900, 850 and a price of 1.5
                                                ' this gives 100 × 1.5 = 150.
                                                R(c.Name) = (allRow(0).Item("dushu") - allRow(1).Item("dushu") + allRow(2).Item("dushu") - allRow(3).Item("dushu")) * allRow(0).Item("Price")
                                            Else
                                                R(c.Name) = (allRow(0).Item("dushu") - allRow(1).Item("dushu")) _
                                                    * allRow(0).Item("Price")
                                            End If
                                        Case "补录"
                                            If allRow.Count > 2 Then
                                                R(c.Name) = (allRow(0).Item("dushu") - allRow(2).Item("dushu")) * allRow(0).Item("Price")
                                            Else
                                                R(c.Name) = (allRow(0).Item("dushu") - allRow(1).Item("dushu")) * allRow(0).Item("Price")
                                            End If
                                        Case Else
                                            ' For example, (130 - 100) × 1.5 = 45.
                                            R(c.Name) = (allRow(0).Item("dushu") - allRow(1).Item("dushu")) _
                                                    * allRow(0).Item("Price")
                                    End Select
                                End If
                            End If
                        End If
                    Next

                Next
        End Select

        ' Pairs with StopRedraw above so that the grid repaints once with all the new rows.
        tb_free.ResumeRedraw()
    End Sub


    Public Sub Ajvjgp813b1MfgO4v(ByVal e As Foxtable.ControlEventArgs)
        '执行查询
        Dim b As Button = e.Form.Controls("btn_chaxun")
        ' Runs whatever Click handler is bound to btn_chaxun.
        b.PerformClick()
    End Sub

    Public Sub AZuB8GCnUurABziHk(ByVal e As Foxtable.ControlEventArgs)
        '押金条打印
        Forms("押金A4打印").Open(Int32.MaxValue, Int32.MaxValue)
    End Sub

    Public Sub ATL19pncgM37zR9gv(ByVal e As Foxtable.ControlEventArgs)
        '确定按钮，验证注册码
        Dim code As String = DecryptText(e.Form.Controls("TextBox1").Text, "<DECRYPT_KEY>", "OEM")
        Dim reg As String = ProjectConfig.GetConfigValue("TellNo", "")
        ' Text without a pipe, including an empty result, is rejected before Split can index a
        ' missing part.
        If Not code.Contains("|") Then
            MessageBox.Show("无效的验证码!", "提示")
            Exit Sub
        End If
        ' Only the first two pipe-separated parts are used; any further parts are ignored.
        If code.Split("|")(0) = reg Then
            ProjectConfig.SaveConfigValue("Count", code.Split("|")(1))
            MessageBox.Show("验证通过,请重新登录", "提示")
            ' The form closes only on success, and the message asks the user to log in again.
            e.Form.Close()
        Else
            MessageBox.Show("无效的验证码!", "提示")
            Exit Sub
        End If
    End Sub

    Public Sub Ak8oePqM4fw0xq4Z7(ByVal e As Foxtable.FormEventArgs)
        '界面加载的时候
        Dim LiuB As Button = e.Form.Controls("填数据")
        ' Fills the form from the current row when it loads.
        LiuB.PerformClick()
        ' While 房间管理 is open the previous and next buttons are hidden, so the record cannot be
        ' stepped through from here.
        If Forms("房间管理").Opened Then
            e.Form.Controls("上一条").Visible = False
            e.Form.Controls("下一条").Visible = False
        End If


    End Sub

End Module
