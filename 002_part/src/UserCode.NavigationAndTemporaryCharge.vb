' Event handlers for Foxtable forms that navigate between modules, lay out a form by tab page,
' save tables, fill a year list and print a monthly report. The main flow is temporary charging.
' TextNums_Click adds rows to the temporary charge table. Button3_Click1 copies those rows into
' ChargeDetails, stamping each with the current RentManagement and Waterfee rows. It then saves
' the tables and refreshes the 日常管理 form. Option Compare Text makes every string comparison below
' case-insensitive.
Option Compare Text
Imports System.Drawing.Printing
Imports Foxtable

Partial Public Module UserCode


    ''' <summary>
    ''' Adds a blank row to 临时收费_ChTable, the table whose rows Button3_Click1 later turns into
    ''' ChargeDetails records.
    ''' </summary>
    Public Sub TextNums_Click(ByVal e As ControlEventArgs)
        Dim tb As Table = Tables("临时收费_ChTable")
        tb.AddNew()
    End Sub

    ''' <summary>
    ''' Picks the action from the sender's control name. MainTable is set before each Open so the
    ''' form starts on that table. "基础设置" leaves MainTable as it was, and any other name does
    ''' nothing.
    ''' </summary>
    Public Sub btnClick_Click(ByVal e As ControlEventArgs)
        Dim name = e.Sender.Name
        If name = "首页欢迎" Then
            MainTable = Tables("fangwuTable")
            Forms("首页欢迎").Open()
        ElseIf name = "日常工作" Then
            MainTable = Tables("fangwuTable")
            Forms("日常管理").Open()
        ElseIf name = "财务中心" Then
            MainTable = Tables("Waterfee")
            Forms("财务中心").Open()
        ElseIf name = "基础设置" Then
            Forms("基础设置").Open()
        ElseIf name = "办公OA" Then
            MainTable = Tables("fangwuTable")
            Forms("省事宝").Open()
        End If
    End Sub

    Public Sub ComboBox1_LocationChanged(ByVal e As ControlEventArgs)
        Dim taber As WinForm.TabControl = e.Form.Controls("TabControl")
        Dim btnAdd As WinForm.Button = e.Form.Controls("btnAdd")
        Dim btnReturn As WinForm.Button = e.Form.Controls("btnReturn")
        Dim ProgressBar1 As WinForm.ProgressBar = e.Form.Controls("ProgressBar1")
        ' SelectedPage is read from the sender, so this handler only works when the sender is a
        ' tab control.
        Dim pageText = e.Sender.SelectedPage.Text

        ' Each page has a fixed layout. The first page uses a 336-high form with a 138-high tab,
        ' and the second uses 456 and 260. The progress bar and buttons move down by the same
        ' amount so they stay below the tab. Any other page text leaves the layout unchanged.
        If pageText = "每层房间数相同" Then
            taber.SelectedIndex = 0
            e.Form.BaseForm.Height = 336
            taber.Height = 138
            ProgressBar1.Top = 243
            btnAdd.Top = 270
            btnReturn.Top = 270
        ElseIf pageText = "每层房间数不同" Then
            taber.SelectedIndex = 1
            e.Form.BaseForm.Height = 456
            taber.Height = 260
            ProgressBar1.Top = 365
            btnAdd.Top = 390
            btnReturn.Top = 390
        End If

    End Sub

    Public Sub Button2_Click1(ByVal e As ControlEventArgs)
        DataTables("ChargeDetails").Save()
        DataTables("Waterfee").Save()
        MessageBox.Show("保存成功!", "提示")
    End Sub

    Public Sub btnPreview_Click(ByVal e As ControlEventArgs)
        Dim doc As Foxtable.PrintDoc = e.Form.GernatePrintDoc()
        doc.Preview()
    End Sub

    ''' <summary>
    ''' Builds the year choices from the earliest and latest payDate in the whole Waterfee table.
    ''' </summary>
    Public Sub Comb_anlf_SelectedIndexChanged(ByVal e As ControlEventArgs)
        Dim tb As DataTable = DataTables("Waterfee")
        Dim Comb_Fang As WinForm.ComboBox = e.Form.Controls("Comb_anlf")
        If Comb_Fang.Value = "请选择楼房" Then
            Exit Sub
        End If

        Dim row = DataTables("fangwuTable").Find("fwName = '" & Replace(Comb_Fang.Value, "'", "''") & "' and fuID = 0")
        ' Find with an empty filter and a sort returns the first row in that order, which is the
        ' earliest payDate here and the latest with DESC below.
        Dim mindrow = tb.Find("", "payDate")

        Dim minYear As Integer
        If mindrow IsNot Nothing Then
            Dim minDate As Date = mindrow("payDate")
            minYear = minDate.Year
        Else
            minYear = 0
        End If

        Dim maxdrow = tb.Find("", "payDate DESC")
        Dim maxYear As Integer
        If maxdrow IsNot Nothing Then
            Dim maxDate As Date = maxdrow("payDate")
            maxYear = maxDate.Year
        End If

        ' A minYear of 0 marks an empty table, and the list is then cleared.
        If minYear <> 0 Then '如果最小年份不为0，则说明记录存在，那么就根据记录的真实时间来定义年份
            Dim str As String
            ' For payDates from 2019 to 2021, str becomes "|2019|2020|2021". Trim removes the
            ' leading "|", giving "2019|2020|2021|全部年份".
            For i As Integer = minYear To maxYear
                str &= "|" & i
            Next

            e.Sender.ComboList = str.Trim("|") & "|全部年份"
        Else

            e.Sender.ComboList = ""

        End If
    End Sub

    ''' <summary>
    ''' Needs a building to be chosen first. The title also needs a parameter row whose paraCode is
    ''' 'Heading'.
    ''' </summary>
    Public Sub btnRegImport_Click(ByVal e As ControlEventArgs)
        Dim Comb_bylf As WinForm.ComboBox = e.Form.Controls("Comb_bylf")
        Dim Comb_bynf As WinForm.ComboBox = e.Form.Controls("Comb_bynf")
        Dim Comb_byyf As WinForm.ComboBox = e.Form.Controls("Comb_byyf")


        If Comb_bylf.Value = "请选择楼房" Then
            MessageBox.Show("请选择您要打印表格的楼房!", "提示")
            Exit Sub
        End If


        Dim pdt As DataTable = DataTables("parameter")
        With Tables("财务中心_Table_本月情况").PrintInfo
            .Title = pdt.Find("paraCode = 'Heading'")("paraValue") & " 【" & Comb_bylf.Value & "】"
            .SubTitle = Comb_bynf.Value & "年" & Comb_byyf.Value & "月" & " 收费按月明细统计报表" & "              打印日期 : " & Format(Date.Now, "yyyy-MM-dd HH:mm:ss")
            ' Foxtable replaces [PageNo] and [PageCount] on each printed page.
            .PageFooter = "第[PageNo]页,共[PageCount]页"
            .PageFooterLine = True '表示打印页脚线
            .PaperKind = PaperKind.A4
            .FitIntoPage = True '设置完要调整的页面中占的宽、高,页面大小均可打印
            .RightMargin = 8
            .LeftMargin = 8
            .TopMargin = 10
            .BottomMargin = 10

        End With

        Tables("财务中心_Table_本月情况").Print()

    End Sub

    ''' <summary>
    ''' Turns every temporary charge row into a ChargeDetails record and does nothing when there are
    ''' none.
    ''' </summary>
    Public Sub Button3_Click1(ByVal e As ControlEventArgs)
        Dim tb As DataTable = DataTables("fangwuTable")
        Dim tb_costSet As DataTable = DataTables("CostSetting")
        Dim tb_detall As DataTable = DataTables("ChargeDetails")
        Dim Waterfee As DataTable = DataTables("Waterfee")
        Dim Tab As Table = Tables("Waterfee")
        Dim Tmp_Table As Table = Tables("临时收费_ChTable")
        If Tmp_Table.Rows.Count = 0 Then
            MessageBox.Show("没有可收取的费用!", "提示!")
            Exit Sub
        End If
        Dim drow As DataRow

        For Each trow As Row In Tmp_Table.Rows
            drow = tb_detall.AddNew(1)
            ' The new record's ID takes the value of its own _Identify column.
            drow("ID") = drow("_Identify")
            drow("roomID") = trow("roomID")
            ' Every row of one charge gets the same contract from the current RentManagement row,
            ' and the same Serial and payDate from the current Waterfee row.
            drow("rentID") = Tables("RentManagement").Current("ID")
            drow("freeType") = trow("freeType")
            drow("Serial") = Tab.Current("Serial")
            drow("freeName") = trow("freeName")
            drow("price") = trow("Price")
            drow("shuliang") = trow("shuliang")
            drow("xiaoji") = trow("xiaoji")
            drow("addDate") = Tab.Current("payDate")
            drow("opType") = "收费"

            ' drow is reused here for the CostSetting row matched by freeID, inserted unquoted as
            ' a numeric ID. A match gets this charge's payDate as its UpdateDate, and a missing
            ' match is skipped.
            drow = tb_costSet.Find("ID = " & trow("freeID"))
            If drow IsNot Nothing Then
                drow("UpdateDate") = Tab.Current("payDate")
            End If

        Next

        ' Saving happens only after the loop, so all details and UpdateDate changes are written
        ' together.
        tb.Save()
        tb_costSet.Save()
        tb_detall.Save()
        Waterfee.Save()

        ' Refreshes 日常管理 by clicking the refresh button that matches its visible page. Other pages
        ' are not refreshed.
        Dim ownerTab As WinForm.TabControl = Forms("日常管理").Controls("TabControl1")
        Dim wherePage = ownerTab.SelectedPage.Text
        Select Case wherePage
            Case "图形"
                Dim btn As WinForm.Button = Forms("日常管理").Controls("fw_sx_cz")
                btn.PerformClick()
            Case "表格"
                Dim btn As WinForm.Button = Forms("日常管理").Controls("btn_bgsx")
                btn.PerformClick()
        End Select

        MessageBox.Show("收费成功!", "提示", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Information)
        e.Form.Close()
    End Sub

    ''' <summary>
    ''' The Top form is closed and reopened after the save so that its display is rebuilt.
    ''' </summary>
    Public Sub btnSave_Click(ByVal e As ControlEventArgs)
        DataTables("CostSetting").Save()
        DataTables("yibiao").Save()
        Forms("Top").Close()
        Forms("Top").Open()
        MessageBox.Show("保存成功!", "提示", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Information)
    End Sub

End Module
