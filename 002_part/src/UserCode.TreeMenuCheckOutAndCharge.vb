' Event handlers for the rental system's forms: a tree menu that adds, renames and deletes
' buildings and floors, room check-out, recording a charge, a late-fee toggle, room tooltips, and
' small resets of form controls. The handlers share state through each Foxtable table's current
' row; the current row of fangwuTable is the selected room, and the current row of
' 收费管理_sfzongjiTab holds the payment summary. Many handlers refresh other views by calling
' PerformClick on a button, such as Btn_状态检查 on 日常管理 or btn_sx on the same form, so those buttons'
' handlers run at once. Option Compare Text makes the string comparisons here case-insensitive,
' including the Select Case item names and the 欠费 filter test.
Option Compare Text
Imports Foxtable
Imports Foxtable.Print
Imports Foxtable.Drawing
Imports Foxtable.Font
Imports Foxtable.Chart
Imports Foxtable.Extensions
Imports Foxtable.Controls
Imports System.Drawing
Imports System.Runtime.InteropServices
Imports System.Text.RegularExpressions
Imports System.Net.Mail
Imports System.IO.Ports
Imports C1.Win.C1Command
Imports 优服房屋出租管理系统V10.Public

Partial Public Module UserCode

    '楼房管理,楼层删除

    Public Sub A4H2qjZujYf0l85qw(ByVal e As Foxtable.StripItemEventArgs)
        Dim btn_sx As Foxtable.WinForm.Button = e.Form.Controls("btn_sx")
        Dim fwTree As Foxtable.WinForm.TreeView = e.Form.Controls("fwTree")
        Dim fangwuTable As Foxtable.Table = Tables("fangwuTable")
        ' The strip is closed first, before any dialog or form below opens.
        e.Strip.Close()

        Select Case e.StripItem.Name
            Case "新增楼房"
                ' 新增楼房 and 新增楼层 open the same 编辑楼房 form; the only difference between them is the
                ' item text left on btn_sx.
                btn_sx.Text = e.StripItem.Text
                Forms("编辑楼房").Open()
            Case "编辑楼房"
                ' This starts in-place editing of the selected node's label instead of opening a
                ' form.
                fwTree.BeginEdit()
            Case "删除楼房"
                Dim dr As DialogResult = MessageBox.Show("您确定要删除选中的楼房吗 ?删除后数据将不可恢复,请谨慎操作", "提示", MessageBoxButtons.YesNo, MessageBoxIcon.Question)
                If dr = Windows.Forms.DialogResult.Yes Then
                    ' A building cannot be deleted while any floor in use still names it as parent
                    ' (fuID), so its floors must be deleted first.
                    Dim tempRow As Foxtable.DataRow = fangwuTable.DataTable.Find("fuID  = " & fwTree.SelectedNode.Name & " and usingState = 1")
                    If tempRow IsNot Nothing Then
                        MessageBox.Show("楼房下有楼层,不允许删除楼房,请先删除楼层!", "提示")
                        Exit Sub
                    End If

                    ' Deletion is soft: usingState is set to False instead of removing rows. The
                    ' node's Name holds the row ID and goes into the filter unquoted, so it must
                    ' be numeric. For a building with ID 5, the row with ID = 5 and every row with
                    ' louID = 5 are flagged.
                    fangwuTable.DataTable.ReplaceFor("usingState", False, "ID = " & fwTree.SelectedNode.Name)
                    fangwuTable.DataTable.ReplaceFor("usingState", False, "louID = " & fwTree.SelectedNode.Name)

                    ' The node is removed from the tree only after the data has changed.
                    fwTree.SelectedNode.Delete()
                    MessageBox.Show("删除成功!", "提示")
                End If
            Case "新增楼层"
                btn_sx.Text = e.StripItem.Text
                Forms("编辑楼房").Open()
            Case "编辑楼层"
                fwTree.BeginEdit()
            Case "删除楼层"
                Dim dr As DialogResult = MessageBox.Show("您确定要删除选中的楼房吗 ?删除后数据将不可恢复,请谨慎操作", "提示", MessageBoxButtons.YesNo, MessageBoxIcon.Question)
                If dr = Windows.Forms.DialogResult.Yes Then
                    ' Unlike the building check, this lookup ignores usingState, so any row whose
                    ' fuID is this floor's ID blocks the deletion.
                    Dim tempRow As Foxtable.DataRow = fangwuTable.DataTable.Find("fuID  = " & fwTree.SelectedNode.Name)
                    If tempRow IsNot Nothing Then
                        MessageBox.Show("楼层下有房间,不允许删除楼层,请先删除房间!", "提示")
                        Exit Sub
                    End If

                    fangwuTable.DataTable.ReplaceFor("usingState", False, "ID = " & fwTree.SelectedNode.Name)
                    fangwuTable.DataTable.ReplaceFor("usingState", False, "fuID = " & fwTree.SelectedNode.Name)

                    fwTree.SelectedNode.Delete()
                    MessageBox.Show("删除成功!", "提示")
                End If
            Case "新增房间"
                btn_sx.Text = e.StripItem.Text
                Forms("编辑房间").Open()

        End Select
    End Sub


    Public Sub ADYR652Pm1IIkFec4(ByVal e As Foxtable.ControlEventArgs)
        Dim ChargeTable As Foxtable.Table = Tables("收费管理_tfTable")
        ' Removes the current fee row of 收费管理_tfTable; nothing happens when that table has no
        ' current row.
        If ChargeTable.Current IsNot Nothing Then ChargeTable.Current.Delete()
        ChargeTable = Nothing
    End Sub


    Public Sub AydIZC7iEmLV9Cftz(ByVal e As Foxtable.ControlEventArgs)
        Dim dr As DialogResult = MessageBox.Show("您确定要退房登记吗?" & vbCrLf & "退房前请确认费用的清算! ", "提示", MessageBoxButtons.YesNo, MessageBoxIcon.Question)

        If dr = Windows.Forms.DialogResult.Yes Then
            ' Check-out clears the room's rental flag and ends the contract. The rent row is saved
            ' on its own, and then the CostSetting and fangwuTable tables are saved in full.
            Tables("fangwuTable").Current("rentalState") = 0
            Tables("RentManagement").Current("ContractStatus") = 0
            Tables("RentManagement").Current.Save()
            DataTables("CostSetting").Save()
            DataTables("fangwuTable").Save()
            Dim Btn_状态检查 As Foxtable.WinForm.Button = Forms("日常管理").Controls("Btn_状态检查")
            Btn_状态检查.PerformClick()
            ' When 房间管理 is open, its buttons go back to the check-in state, charging is disabled,
            ' and the fee list is filtered to roomID = 0, away from the vacated room.
            If Forms("房间管理").Opened Then
                Dim btn_fjRuzhu As Foxtable.WinForm.Button = Forms("房间管理").Controls("btn_fjRuzhu")
                Dim btn_fjShoufei As Foxtable.WinForm.Button = Forms("房间管理").Controls("btn_fjShoufei")
                btn_fjRuzhu.Text = "入住登记"
                btn_fjRuzhu.Image = GetImage("Users.ico")
                btn_fjShoufei.Enabled = False
                Foxtable.Tables("房间管理_freeTable").Filter = "roomID = 0"
            End If
            ' Adding blank rows moves the current rows of RentManagement and customerInfo off the
            ' closed contract and its tenant.
            Tables("RentManagement").AddNew()
            Foxtable.Tables("customerInfo").AddNew()
            e.Form.Close()
            MessageBox.Show("退房成功!", "提示")

        End If
    End Sub


    Public Sub ADGbiWy95vfdqUh1w(ByVal e As Foxtable.ControlEventArgs)
        e.Form.Controls("Comb_选仪表").Value = "请选择仪表"
        Dim Comb_选年份 As Foxtable.WinForm.ComboBox = e.Form.Controls("Comb_选年份")
        ' The year list is emptied, and both boxes show their prompt text.
        Comb_选年份.ComboList = ""
        e.Form.Controls("Comb_选年份").Value = "请选择年份"

    End Sub


    Public Sub ALAl803JsviJJfUwO(ByVal e As Foxtable.ControlEventArgs)
        Dim Tab_FreeSR As Foxtable.WinForm.TabControl = e.Form.Controls("Tab_FreeSR")
        Tab_FreeSR.Visible = False
    End Sub


    Public Sub AuDl9wdJcPiazSrci(ByVal e As Foxtable.ControlEventArgs)
        ' The late-fee item is looked up for the current room. If CostSetting has no 滞纳金 row for
        ' that room, the click is undone by flipping Checked back, so the checkbox never shows a
        ' fee that does not exist.
        Dim dataRow As Foxtable.DataRow = DataTables("CostSetting").Find("freeType = '滞纳金' and roomID = " & Tables("fangwuTable").Current("ID"))
        If dataRow Is Nothing Then
            e.Sender.Checked = Not e.Sender.Checked
            MessageBox.Show("未设置滞纳金费用项目 , 请到基础设置中设置!")
            Exit Sub
        End If
        ' Every late-fee row for the room gets selected set to the checkbox's new value.
        DataTables("CostSetting").ReplaceFor("selected", e.Sender.Checked, "freeType = '滞纳金' and roomID = " & Tables("fangwuTable").Current("ID"))
        ''替换完毕更新状态
        Dim Btn_状态检查 As Foxtable.WinForm.Button = Forms("日常管理").Controls("Btn_状态检查")
        Btn_状态检查.PerformClick()

        ' If payDate is already today, btn_sx is clicked directly. Otherwise only payDate is set
        ' to today, and btn_sx is not clicked on that path.
        If Tables("收费管理_sfzongjiTab").Current("payDate") = Date.Today Then
            Dim btn_sx As Foxtable.WinForm.Button = e.Form.Controls("btn_sx")
            btn_sx.PerformClick()
        Else
            Tables("收费管理_sfzongjiTab").Current("payDate") = Date.Today
        End If
    End Sub

    Public Sub AgdBJmz0Uv8EKR09J(ByVal e As Foxtable.FormEventArgs)
        Dim fwLouFang As Foxtable.WinForm.ComboBox = e.Form.Controls("fwLouFang")
        ' Selects the first building when the list has any items.
        If fwLouFang.Items.Count > 0 Then
            fwLouFang.SelectedIndex = 0
        End If

        ' DeleteFor with no filter removes every row of 日常管理_房屋情况表.
        Tables("日常管理_房屋情况表").DataTable.DeleteFor()
    End Sub


    Public Sub ArfIgRm6QPJShuuCW(ByVal e As Foxtable.ControlEventArgs)
        ' The status check runs only when fangwuTable has rows.
        If DataTables("fangwuTable").DataRows.Count = 0 Then

        Else
            Dim Btn_状态检查 As Foxtable.WinForm.Button = e.Form.Controls("Btn_状态检查")
            Btn_状态检查.PerformClick()
        End If

    End Sub


    Public Sub ATQM7WyZzikbLtacU(ByVal e As Foxtable.StripItemEventArgs)
        Select Case e.StripItem.Name
            Case "打印表格"
                ' Only the 打印表格 item does anything here; other item names fall through.
                Tables("日常管理_房屋情况表").Print(True, False)
        End Select

    End Sub


    Public Sub AltXAJm6BUdkwsjxK(ByVal e As Foxtable.FormEventArgs)
        e.Form.Controls("userName").Text = User.Name()
    End Sub


    Public Sub AZ6lcEBE5UKFcK4y2(ByVal e As Foxtable.ControlEventArgs)
        ' MainTable is set before 日常管理 opens, and then its filter is switched to rooms in arrears.
        MainTable = Tables("fangwuTable")
        Forms("日常管理").Open()
        Dim fwFilter As Foxtable.WinForm.ComboBox = Forms("日常管理").Controls("fwFilter")
        fwFilter.SelectedValue = "欠费"
    End Sub


    Public Sub AiT7QIoQYU4aDVeKa(ByVal e As Foxtable.ListViewRowEventArgs)
        Dim row As Foxtable.WinForm.ListViewRow = e.Row
        Dim dr As Foxtable.DataRow = row.Tag
        Dim tool As String

        ' A line of 30 dashes separates the tooltip sections. The header reads building - group -
        ' room, for example "A栋 - 3层 - 301".
        Dim s As String = New String("-", 30)
        tool &= e.Form.Controls("fwLouFang").Value & " - "
        tool &= row.Group & " - "
        tool &= dr("fwName") & vbCrLf
        If dr("rentalState") = True Then
            tool &= s & vbCrLf
            ' The tenant is found through the room's active rent record.
            Dim RMTR As Foxtable.DataRow = DataTables("RentManagement").Find("roomID = " & dr("ID") & " and ContractStatus = 1")
            Dim Csdr As Foxtable.Row
            ' Setting Position moves the current row of customerInfo to the tenant, which changes
            ' that table's selection as a side effect.
            Tables("customerInfo").Position = Tables("customerInfo").FindRow("ID = " & RMTR("customerID"))
            Csdr = Tables("customerInfo").Current
            tool &= "客户姓名 : " & Csdr("customerName") & vbCrLf
            tool &= "联系电话 : " & Csdr("Tell") & vbCrLf
            tool &= "入住日期 : " & Csdr("addDate") & vbCrLf
        End If
        tool &= s & vbCrLf
        tool &= "面积 : " & dr("fwArea") & " ㎡" & vbCrLf
        tool &= "类型 : " & dr("housingType") & vbCrLf
        ' Each IIf turns a Boolean flag into its label, for example chargeState True gives 已欠费.
        tool &= "标记状态 : " & IIf(dr("flagState"), "已标记", "未标记") & vbCrLf
        tool &= "出租状态 : " & IIf(dr("rentalState"), "已租", "未租") & vbCrLf
        tool &= "是否欠费 : " & IIf(dr("chargeState"), "已欠费", "未欠费") & vbCrLf
        tool &= s & vbCrLf
        row.ToolTipText = tool
    End Sub


    Public Sub AVo08tyGFDBjopj4d(ByVal e As Foxtable.ControlEventArgs)
        ' Clears the check-out remark and DropBox2.
        e.Form.Controls("Text_tfbz").Text = ""
        e.Form.Controls("DropBox2").Text = ""
    End Sub


    Public Sub AE7ShA8cJPFgP38ZL(ByVal e As Foxtable.ControlEventArgs)
        Dim btn_本月查询 As Foxtable.WinForm.Button = e.Form.Controls("btn_本月查询")
        btn_本月查询.PerformClick()
    End Sub


    Public Sub AGpNvYhwFfSAfYdOY(ByVal e As Foxtable.ControlEventArgs)

        ' The 筛选 control's visibility follows the checkbox.
        If e.Sender.Checked Then
            e.Form.Controls("筛选").Visible = True
        Else
            e.Form.Controls("筛选").Visible = False
        End If

    End Sub


    Public Sub AZyJ6QVL17Np4grog(ByVal e As Foxtable.ControlEventArgs)
        ' Same payDate rule as the late-fee toggle: click btn_sx when payDate is already today,
        ' otherwise only set payDate to today.
        If Tables("收费管理_sfzongjiTab").Current("payDate") = Date.Today Then
            Dim btn_sx As Foxtable.WinForm.Button = e.Form.Controls("btn_sx")
            btn_sx.PerformClick()
        Else
            Tables("收费管理_sfzongjiTab").Current("payDate") = Date.Today
        End If
    End Sub

    Public Sub A7ucfQ9jWnrDHOIYH(ByVal e As Foxtable.ControlEventArgs)
        Dim FangWuTable As Foxtable.Table = Tables("fangwuTable")
        Dim rentTable As Foxtable.Table = Tables("RentManagement")
        Dim ChargeDetailsTable As Foxtable.Table = Tables("ChargeDetails")
        Dim WaterfeeTable As Foxtable.Table = Tables("Waterfee")
        Dim ChargeTable As Foxtable.Table = Tables("收费管理_ChTable")
        Dim sfzjTab As Foxtable.Table = Tables("收费管理_sfzongjiTab")
        ' A charge needs at least one ticked fee row; otherwise nothing is written.
        If ChargeTable.DataTable.Select("select = 1").Count = 0 Then
            MessageBox.Show("没有可收取的费用!", "提示!")
            Return
        End If

        With WaterfeeTable
            ' One header row is added to Waterfee, copying the amounts, date, payment method and
            ' serial from the summary row.
            Dim sfdan As Foxtable.Row = .AddNew()
            ' The ID is copied from the table's auto-number column, as for the detail lines.
            sfdan("ID") = sfdan("_Identify")
            sfdan("louID") = FangWuTable.Current("louID")
            sfdan("roomID") = FangWuTable.Current("ID")
            sfdan("rentID") = rentTable.Current("ID")
            sfdan("ChargeType") = "收费"
            sfdan("Receivable") = sfzjTab.Current("Receivable")
            sfdan("paid") = sfzjTab.Current("paid")
            sfdan("payDate") = sfzjTab.Current("payDate")
            sfdan("payment") = sfzjTab.Current("payment")
            sfdan("Serial") = sfzjTab.Current("Serial")
            sfdan("opType") = "收费"
            sfdan("PrintTimes") = "打印"
            sfdan("beizhu") = e.Form.Controls("Text_sfbz").Value
            ' Houston mirrors the room's IsCheck flag on the header and again on each detail line.
            If FangWuTable.Current("IsCheck") = True Then
                sfdan("Houston") = True
            Else
                sfdan("Houston") = False
            End If
        End With

        ' Only ticked rows (select = 1) become detail lines, as the empty check above counts.
        For Each dr As Foxtable.DataRow In ChargeTable.DataTable.Select("select = 1")
            Dim sfmx As Foxtable.Row = ChargeDetailsTable.AddNew()
            sfmx("ID") = sfmx("_Identify")
            sfmx("louID") = FangWuTable.Current("louID")
            sfmx("roomID") = dr("roomID")
            sfmx("rentID") = rentTable.Current("ID")
            sfmx("freeType") = dr("freeType")
            sfmx("Serial") = sfzjTab.Current("Serial")
            sfmx("freeName") = dr("freeName")
            sfmx("price") = dr("Price")
            sfmx("shuliang") = dr("shuliang")
            sfmx("xiaoji") = dr("xiaoji")
            sfmx("addDate") = sfzjTab.Current("payDate")
            sfmx("opType") = "收费"
            sfmx("beizhu") = dr("beizhu")
            If FangWuTable.Current("IsCheck") = True Then
                sfmx("Houston") = True
            Else
                sfmx("Houston") = False
            End If
        Next

        ' The detail lines are saved before the header; both share the same Serial.
        ChargeDetailsTable.DataTable.Save()
        WaterfeeTable.DataTable.Save()

        Dim Btn_状态检查 As Foxtable.WinForm.Button = Forms("日常管理").Controls("Btn_状态检查")
        Btn_状态检查.PerformClick()
        MessageBox.Show("收费成功!", "提示", MessageBoxButtons.OK, MessageBoxIcon.Information)
        ' If 日常管理 is showing arrears only, the list goes back to its first item and qdwz is
        ' clicked to search again.
        If Forms("日常管理").Controls("fwFilter").Value = "欠费" Then
            Dim fwlvw As Foxtable.WinForm.ListView = Forms("日常管理").Controls("fwLvw")
            fwlvw.Position = 0
            Dim btnSearch As Foxtable.WinForm.Button = Forms("日常管理").Controls("qdwz")
            btnSearch.PerformClick()
        End If
        Dim btn_sx As Foxtable.WinForm.Button = e.Form.Controls("btn_sx")
        btn_sx.PerformClick()

    End Sub


    Public Sub A8UkWSeknjIomwr6M(ByVal e As Foxtable.FormattingEventArgs)
        ' Shows the raw value as text, without the column's usual formatting.
        e.Text = CStr(e.Value)
    End Sub


    Public Sub AbYDsyGAaAkP6QAXq(ByVal e As Foxtable.ControlEventArgs)
        Dim Tab_FreeSR As Foxtable.WinForm.TabControl = e.Form.Controls("Tab_FreeSR")
        Tab_FreeSR.Visible = False

    End Sub


    Public Sub A5uGQoif8Ogk7rCLT(ByVal e As Foxtable.ControlEventArgs)
        Dim Less As Foxtable.WinForm.TextBox = e.Form.Controls("Txt_Less")
        Dim limit As Foxtable.WinForm.TextBox = e.Form.Controls("Txt_limit")
        Dim FreeTable As Foxtable.Table = Tables("基础设置_FreeTable")
        ' Both limits are stored in one field as "less|limit"; for example, 10 and 100 give
        ' "10|100". Only the current row is changed, and the table is not saved here.
        FreeTable.Current("Formula") = Less.Value & "|" & limit.Value
        MessageBox.Show("保存成功!")
    End Sub


    Public Sub AwgubU1YvEPV55rrM(ByVal e As Foxtable.ControlEventArgs)
        Dim Table_shenhe As Foxtable.Table = Tables("财务中心_Table_shenhe")
        ' Moves to the next audit row and then clicks 填数据 so the form loads that row.
        Table_shenhe.Position += 1
        Table_shenhe = Nothing
        Dim btn As Foxtable.WinForm.Button = e.Form.Controls("填数据")
        btn.PerformClick()
    End Sub


    Public Sub AHM7w2LRUAW20pCU9(ByVal e As Foxtable.ControlEventArgs)
        ' The list starts with 全部楼房, followed by the names of top-level rows in use (fuID = 0),
        ' for example "全部楼房|A栋|B栋".
        e.Sender.ComboList = "全部楼房|" & DataTables("fangwuTable").GetComboListString("fwName", "fuID = 0 and usingState = 1")
    End Sub

    Public Sub AYdSBr4XPISMt9Nc7(ByVal e As Foxtable.ControlEventArgs)
        ' Same payDate rule as above: refresh through btn_sx when payDate is today, otherwise only
        ' set payDate to today.
        If Tables("收费管理_sfzongjiTab").Current("payDate") = Date.Today Then
            Dim btn_sx As Foxtable.WinForm.Button = e.Form.Controls("btn_sx")
            btn_sx.PerformClick()
        Else
            Tables("收费管理_sfzongjiTab").Current("payDate") = Date.Today
        End If

    End Sub


End Module
