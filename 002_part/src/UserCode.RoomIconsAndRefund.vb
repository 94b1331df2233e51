' Holds form event handlers for rooms and refunds. The first handler fills a ListView of rooms
' from fangwuTable, grouped by floor, and picks each room's icon from its status columns. Several
' small handlers just click another button, open or close a form, or drop unsaved edits.
' ArrpCov4m4MK3DMax adds a pending line to 收费管理_tfTable and recalculates the totals row in
' 收费管理_tfzongjiTab. A1ofpZf8g8IczZux2 later reads both tables and writes them out as negative
' Waterfee and ChargeDetails rows. Both rely on the Current rows of fangwuTable and RentManagement
' pointing at the room and rent being handled.
Option Compare Text
Imports Foxtable

Partial Public Module UserCode

    ''' <summary>
    ''' Rebuilds the room list in two passes over the same floor rows. The first pass creates one
    ''' group per floor, and the second adds the room items. The groups must exist first, because
    ''' each item joins its group by the floor name. It expects the building combo's SelectedItem to
    ''' be a DataRow with an ID.
    ''' </summary>
    Public Sub APqo4cxWPBFqSWMPm(ByVal e As Foxtable.ControlEventArgs)
        Dim dt As Foxtable.DataTable = DataTables("fangwuTable")
        Dim buildingDr As Foxtable.DataRow
        Dim RoomStr As String
        Dim floorRows As New List(Of Foxtable.DataRow)
        Dim rows As New List(Of Foxtable.DataRow)
        Dim drs As New List(Of Foxtable.DataRow)
        Dim lvw As Foxtable.WinForm.ListView = e.Form.Controls("fwLvw")
        Dim buildingCombo As Foxtable.WinForm.ComboBox = e.Form.Controls("fwLouFang")
        Dim floorCombo As Foxtable.WinForm.ComboBox = e.Form.Controls("fwLouCeng")
        Dim filterCombo As Foxtable.WinForm.ComboBox = e.Form.Controls("fwFilter")
        Dim lvwItem As Foxtable.WinForm.ListViewRow
        Dim lvwGroup As Foxtable.WinForm.ListViewGroup
        Dim fwTypeValue As Object
        Dim dictm As String
        Dim fwstr As String
        ' Redraw stays off until ResumeRedraw at the end, so clearing and adding many items
        ' repaints only once.
        lvw.StopRedraw()  '停止重绘
        lvw.Groups.Clear()
        lvw.Rows.Clear()
        buildingDr = buildingCombo.SelectedItem
        If floorCombo.Value = "全部" Then
            ' Room rows link to their parent by fuID. This picks the floor rows under the selected
            ' building, and each floor's ID then selects its rooms below.
            floorRows = dt.Select("[fuID] = " & buildingDr.Item("ID") & " and [usingState] = 1", "ID")
        Else
            ' Single quotes in the floor name are doubled so the name stays one string literal in
            ' the filter.
            floorRows = dt.Select("[fuID] = " & buildingDr.Item("ID") & "and [fwName] = '" & Replace(floorCombo.Value & "", "'", "''") & "'" & " And [usingState] = 1", "ID")
        End If
        ' The filter combo's value adds conditions to the base floor and usingState test. For
        ' example, 欠费 also requires rentalState = 1 and chargeState = 1. Only the seven listed
        ' texts assign RoomStr.
        For Each floorRow In floorRows
            fwTypeValue = filterCombo.Value
            Select Case fwTypeValue

                Case "全部"
                    RoomStr = "[fuID] = " & floorRow.Item("ID") & "and [usingState] = 1"
                Case "欠费"
                    RoomStr = "[fuID] = " & floorRow.Item("ID") & "and [usingState] = 1 and [rentalState] = 1 and [chargeState] = 1"
                Case "已租"
                    RoomStr = "[fuID] = " & floorRow.Item("ID") & "and [usingState] = 1 and [rentalState] = 1"
                Case "未租"
                    RoomStr = "[fuID] = " & floorRow.Item("ID") & "and [usingState] = 1 and [rentalState] = 0"
                Case "已到期"
                    RoomStr = "[fuID] = " & floorRow.Item("ID") & "and [usingState] = 1 and [contractStatus] = 1"
                Case "待进账"
                    RoomStr = "[fuID] = " & floorRow.Item("ID") & "and [usingState] = 1 and [IsHouston] = 1"
                Case "已标记"
                    RoomStr = "[fuID] = " & floorRow.Item("ID") & "and [usingState] = 1 and [flagState] = 1"
            End Select
            rows = dt.Select(RoomStr, "ID")
            ' The group Name is the floor's fwname, which the room items later match through
            ' lvwItem.Group.
            lvwGroup = lvw.Groups.Add
            lvwGroup.Name = floorRow.Item("fwname")
            ' The count uses the same filter as the room items, so a floor with no matching rooms
            ' still shows a group with 0.
            lvwGroup.Text = floorRow.Item("fwname") & "  ( " & rows.Count & "间  )  "
        Next

        ' Rebuilds the same per-floor filter as the first pass, so the items added here match the
        ' counts shown in the group headers. Items go in floor order, then room ID order.
        For Each floorRow In floorRows
            fwTypeValue = filterCombo.Value
            Select Case fwTypeValue
                Case "全部"
                    RoomStr = "[fuID] = " & floorRow.Item("ID") & "and [usingState] = 1"
                Case "欠费"
                    RoomStr = "[fuID] = " & floorRow.Item("ID") & "and [usingState] = 1 and [rentalState] = 1 and [chargeState] = 1"
                Case "已租"
                    RoomStr = "[fuID] = " & floorRow.Item("ID") & "and [usingState] = 1 and [rentalState] = 1"
                Case "未租"
                    RoomStr = "[fuID] = " & floorRow.Item("ID") & "and [usingState] = 1 and [rentalState] = 0"
                Case "已到期"
                    RoomStr = "[fuID] = " & floorRow.Item("ID") & "and [usingState] = 1 and [contractStatus] = 1"
                Case "待进账"
                    RoomStr = "[fuID] = " & floorRow.Item("ID") & "and [usingState] = 1 and [IsHouston] = 1"
                Case "已标记"
                    RoomStr = "[fuID] = " & floorRow.Item("ID") & "and [usingState] = 1 and [flagState] = 1"
            End Select
            rows = dt.Select(RoomStr, "ID")
            For Each rowFW In rows
                ' The icon name starts from the room's roompic, and status suffixes are appended
                ' to it.
                dictm = rowFW.Item("roompic")
                ' Rooms whose rentalState is neither "1" nor "0" keep the plain roompic icon.
                Select Case rowFW.Item("rentalState")
                    Case "1"  '已经出租.查状态
                        ' The eight If blocks cover every 0/1 combination of flagState,
                        ' contractStatus and chargeState, so at most one of them applies. Suffix
                        ' parts come in the order bj (flagState), qf (chargeState), dq
                        ' (contractStatus). Example: roompic "A" with flag 0, contract 1 and
                        ' charge 1 gives "Aqf_dq".
                        If (rowFW.Item("flagState") = "1") And (rowFW.Item("contractStatus") = "1") And (rowFW.Item("chargeState") = "1") Then
                            dictm = dictm & "bj_qf_dq"
                        End If
                        If (rowFW.Item("flagState") = "0") And (rowFW.Item("contractStatus") = "1") And (rowFW.Item("chargeState") = "1") Then
                            dictm = dictm & "qf_dq"
                        End If
                        If (rowFW.Item("flagState") = "1") And (rowFW.Item("contractStatus") = "0") And (rowFW.Item("chargeState") = "1") Then
                            dictm = dictm & "bj_qf"
                        End If
                        If (rowFW.Item("flagState") = "1") And (rowFW.Item("contractStatus") = "1") And (rowFW.Item("chargeState") = "0") Then
                            dictm = dictm & "bj_dq"
                        End If
                        If (rowFW.Item("flagState") = "0") And (rowFW.Item("contractStatus") = "0") And (rowFW.Item("chargeState") = "1") Then
                            dictm = dictm & "qf"
                        End If
                        If (rowFW.Item("flagState") = "1") And (rowFW.Item("contractStatus") = "0") And (rowFW.Item("chargeState") = "0") Then
                            dictm = dictm & "bj"
                        End If
                        If (rowFW.Item("flagState") = "0") And (rowFW.Item("contractStatus") = "1") And (rowFW.Item("chargeState") = "0") Then
                            dictm = dictm & "dq"
                        End If
                        If (rowFW.Item("flagState") = "0") And (rowFW.Item("contractStatus") = "0") And (rowFW.Item("chargeState") = "0") Then
                            dictm = dictm
                        End If
                        ' IsHouston = 1 replaces the whole name, roompic included, so every such
                        ' rented room shows the same Houston icon.
                        If rowFW.Item("IsHouston") = "1" Then
                            dictm = "Houston"
                        End If


                    Case "0"   '未出租  查标记
                        ' For unrented rooms only flagState matters. Example: roompic "A" with a
                        ' true flagState gives "Awz_bj", and otherwise "Awz".
                        dictm = IIf(rowFW.Item("flagState"), dictm & "wz_bj", dictm & "wz")
                End Select

                fwstr = dictm & ".ico"

                ' The image key is the icon name, and it is loaded from the file of the same name
                ' with ".ico" added. That key is what ImageKey refers to just below.
                lvw.Images.AddImage(dictm, fwstr, fwstr)
                lvwItem = lvw.Rows.Add

                lvwItem.ImageKey = dictm
                ' Name holds the room ID and Tag holds the room's DataRow, so other code can get
                ' from a list item back to its record.
                lvwItem.Name = rowFW.Item("ID")
                lvwItem.Text = rowFW.Item("fwName")
                lvwItem.Group = floorRow.Item("fwName")
                lvwItem.Tag = rowFW
            Next

        Next

        lvw.ResumeRedraw()
        ' The total counts items across all groups, so it equals the sum of the group header
        ' counts.
        e.Form.Controls("LabCount").Text = "共: " & lvw.Rows.Count & " 间"
    End Sub

    ''' <summary>
    ''' Acts as a shortcut that runs the time-range query by clicking its button.
    ''' </summary>
    Public Sub A6jnHtIUnxtW7ydnu(ByVal e As Foxtable.ControlEventArgs)
        Dim btn As Foxtable.WinForm.Button

        btn = e.Form.Controls("btn_时段查询")
        btn.PerformClick()

    End Sub

    ''' <summary>
    ''' Steps the current row of 财务中心_Table_shenhe back by one, then clicks 填数据 so the form is
    ''' refilled from the new current row.
    ''' </summary>
    Public Sub AXvtciArAFXEUeHvS(ByVal e As Foxtable.ControlEventArgs)
        Dim dt As Foxtable.Table
        Dim btn As Foxtable.WinForm.Button

        dt = Foxtable.Tables("财务中心_Table_shenhe")
        dt.Position = dt.Position - 1
        btn = e.Form.Controls("填数据")
        btn.PerformClick()

    End Sub

    ''' <summary>
    ''' Drops all unsaved edits in ChargeDetails and Waterfee before closing, so a cancelled form
    ''' leaves nothing pending.
    ''' </summary>
    Public Sub A6ilnUoklLPMGrpcI(ByVal e As Foxtable.ControlEventArgs)
        DataTables("ChargeDetails").RejectChanges()
        DataTables("Waterfee").RejectChanges()
        e.Form.Close()
    End Sub

    Public Sub AL4RTHHs4XTzMB6LU(ByVal e As Foxtable.ControlEventArgs)
        Foxtable.Forms("打印合同").Open(Int32.MaxValue, Int32.MaxValue)
    End Sub

    ''' <summary>
    ''' Reverts only the current RentManagement row but every unsaved customerInfo change. The
    ''' row-count checks keep Current from being read on an empty table.
    ''' </summary>
    Public Sub AJjoTfNsIbaFQX8AS(ByVal e As Foxtable.FormEventArgs)
        If Foxtable.DataTables("RentManagement").DataRows.Count > 0 Then
            Foxtable.Tables("RentManagement").Current.Reject()
        End If
        If Foxtable.DataTables("customerInfo").DataRows.Count > 0 Then
            Foxtable.DataTables("customerInfo").RejectChanges()
        End If

    End Sub

    ''' <summary>
    ''' Chooses a form to open by the menu item's text. Some texts open a form with a different name
    ''' (订房管理 opens 合同管理, 房间信息 opens 编辑房间). Items with empty text or any other text do nothing.
    ''' </summary>
    Public Sub ACfyVkfJYmkkwEjtt(ByVal e As Foxtable.StripItemEventArgs)
        Select Case e.StripItem.Text
            Case "订房管理"
                Foxtable.Forms("合同管理").Open(Int32.MaxValue, Int32.MaxValue)

            Case ""


            Case ""


            Case "收费记账"
                Foxtable.Forms("收费记账").Open(Int32.MaxValue, Int32.MaxValue)

            Case "退费记账"
                Foxtable.Forms("退费记账").Open(Int32.MaxValue, Int32.MaxValue)
            Case "费用设置"
                Foxtable.Forms("费用设置").Open(Int32.MaxValue, Int32.MaxValue)
            Case "房间信息"
                Foxtable.Forms("编辑房间").Open(Int32.MaxValue, Int32.MaxValue)
            Case "文件柜"
                Foxtable.Forms("文件柜").Open(Int32.MaxValue, Int32.MaxValue)
            Case "标记备注"
                Foxtable.Forms("标记备注").Open(Int32.MaxValue, Int32.MaxValue)
        End Select
    End Sub

    Public Sub AEs1lpl981iuFxyeR(ByVal e As Foxtable.ControlEventArgs)
        Foxtable.Forms("抄表调整").Close()
    End Sub

    Public Sub AyhvWauaJm23ESe95(ByVal e As Foxtable.ControlEventArgs)
        Foxtable.Forms("押金A4打印").Open(Int32.MaxValue, Int32.MaxValue)
    End Sub

    ''' <summary>
    ''' Acts as a shortcut that runs the room ledger query by clicking its button.
    ''' </summary>
    Public Sub Acakh7Wnd3LX4PFLX(ByVal e As Foxtable.ControlEventArgs)
        Dim btn As Foxtable.WinForm.Button
        btn = e.Form.Controls("btn_房间流水查询")
        btn.PerformClick()
    End Sub

    ''' <summary>
    ''' Forwards to the btn_sx button's click handler.
    ''' </summary>
    Public Sub ADePMxQ3WpAGPYQDs(ByVal e As Foxtable.ControlEventArgs)
        Dim btn As Foxtable.WinForm.Button
        btn = e.Form.Controls("btn_sx")
        btn.PerformClick()

    End Sub

    ''' <summary>
    ''' Posts a refund. One Waterfee row holds the totals, and one ChargeDetails row is added per
    ''' line of 收费管理_tfTable. All of them share the Serial from the totals row, which links them.
    ''' Amounts are negated so the refund subtracts from sums that include ordinary charges. It
    ''' needs Current rows in fangwuTable, RentManagement and 收费管理_tfzongjiTab.
    ''' </summary>
    Public Sub A1ofpZf8g8IczZux2(ByVal e As Foxtable.ControlEventArgs)
        Dim tabfw As Foxtable.Table
        Dim tabChDetail As Foxtable.Table
        Dim tabRent As Foxtable.Table
        Dim tabWater As Foxtable.Table
        Dim tabSF As Foxtable.Table
        Dim tabSFz As Foxtable.Table
        Dim row As Foxtable.Row

        tabfw = Tables("fangwuTable")
        tabRent = Tables("RentManagement")
        tabChDetail = Tables("ChargeDetails")
        tabWater = Tables("Waterfee")
        tabSF = Tables("收费管理_tfTable")
        tabSFz = Tables("收费管理_tfzongjiTab")

        ' Stops before anything is added when there are no refund lines.
        If tabSF.Rows.Count = 0 Then
            MessageBox.Show("没有可收取的费用!", "提示!")
            Exit Sub
        End If


        With tabWater
            Dim rowWater = .AddNew
            ' The ID is copied from the table's auto-number column.
            rowWater!ID = rowWater!_Identify
            rowWater!louID = tabfw.Current!louID
            rowWater!roomID = tabfw.Current.Item("ID")
            rowWater!rentID = tabRent.Current.Item("ID")
            rowWater!ChargeType = "退费"
            ' Example: a totals row with Receivable 50 and paid 50 produces a Waterfee row with
            ' -50 and -50.
            rowWater!Receivable = -tabSFz.Current.Item("Receivable")
            rowWater!paid = -tabSFz.Current.Item("paid")
            rowWater!payDate = tabSFz.Current.Item("payDate")
            rowWater!payment = tabSFz.Current.Item("payment")
            rowWater!Serial = tabSFz.Current.Item("Serial")
            rowWater!opType = "退费"
            rowWater!PrintTimes = "打印"
            rowWater!beizhu = e.Form.Controls("Text_sfbz").Value
            ' The Houston value comes from the room's IsCheck column. The same rule is applied to
            ' each detail row below.
            If tabfw.Current.Item("IsCheck") = True Then
                rowWater!Houston = True
            Else
                rowWater!Houston = False
            End If
        End With

        For Each rowSF In tabSF.DataTable.Select("")
            '添加到详情

            row = tabChDetail.AddNew
            row.Item("ID") = row.Item("_Identify")
            row.Item("louID") = tabfw.Current.Item("louID")
            row.Item("roomID") = rowSF.Item("roomID")
            row.Item("rentID") = tabRent.Current.Item("ID")
            row.Item("freeType") = rowSF.Item("freeType")
            row.Item("Serial") = tabSFz.Current.Item("Serial")
            row.Item("freeName") = rowSF.Item("freeName")
            ' Quantity is fixed at 1 and price is the negated subtotal, so price × quantity still
            ' equals xiaoji. Example: a line of 30 gives price -30 and xiaoji -30.
            row.Item("price") = -rowSF.Item("xiaoji")
            row.Item("shuliang") = 1
            row.Item("xiaoji") = -rowSF.Item("xiaoji")
            row.Item("addDate") = tabSFz.Current.Item("payDate")
            row.Item("opType") = "退费"
            row.Item("beizhu") = rowSF.Item("beizhu")

            If tabfw.Current.Item("IsCheck") = True Then
                row.Item("Houston") = True
            Else
                row.Item("Houston") = False
            End If
        Next
        ' Changes reach the database only here. Until then the rows added above are only pending
        ' in the tables.
        tabChDetail.DataTable.Save()
        tabWater.DataTable.Save()

        Dim Btn_State_Check As Foxtable.WinForm.Button

        ' Clicks the status-check button on the 日常管理 form so the room states refresh after the
        ' refund.
        Btn_State_Check = Forms("日常管理").Controls("Btn_状态检查")
        Btn_State_Check.PerformClick()
        MessageBox.Show("退费成功!", "提示", MessageBoxButtons.OK, MessageBoxIcon.Information)

        e.Form.Close()
    End Sub

    ''' <summary>
    ''' Adds a shebei row linked to the room currently selected in fangwuTable, with its ID copied
    ''' from the auto-number column.
    ''' </summary>
    Public Sub A7Bfoao8PkQizkmBy(ByVal e As Foxtable.ControlEventArgs)
        Dim tabSheBei, tabFangwu As Foxtable.Table
        Dim rowSheBei As Foxtable.Row

        tabSheBei = Tables("shebei")
        tabFangwu = Tables("fangwuTable")

        rowSheBei = tabSheBei.AddNew
        ' The ID is copied from the table's auto-number column.
        rowSheBei!ID = rowSheBei!_Identify
        rowSheBei!roomID = tabFangwu.Current.Item("ID")
    End Sub

    ''' <summary>
    ''' Shows the cell's raw value as its display text.
    ''' </summary>
    Public Sub ALIOHdQaxEQrx20De(ByVal e As Foxtable.FormattingEventArgs)
        e.Text = e.Value
    End Sub


    ''' <summary>
    ''' Adds a blank refund line for the current room, then rewrites the totals row from the lines'
    ''' sum. A1ofpZf8g8IczZux2 reads these values when the refund is posted.
    ''' </summary>
    Public Sub ArrpCov4m4MK3DMax(ByVal e As Foxtable.ControlEventArgs)
        Dim tabWater, tabFangwu, tabRent As Foxtable.Table

        tabWater = Tables("Waterfee")
        tabFangwu = Tables("fangwuTable")
        tabRent = Tables("RentManagement")

        With Tables("收费管理_tfTable")
            .AddNew()
            .Current.Item("freeName") = "请选择费用."
            .Current.Item("Unit") = "元"
            .Current.Item("roomID") = tabFangwu.Current.Item("ID")
            ' Price is copied from the new row's subtotal before the user has filled it in.
            .Current.Item("Price") = .Current.Item("xiaoji")
            .Current.Item("shuliang") = 1
            .Current.Item("freeType") = "退费"
            ' Turns on the grand-total row and totals the xiaoji column, so the running refund sum
            ' stays visible.
            .GrandTotal = True
            .Cols("xiaoji").GrandTotal = True
        End With

        If Tables("收费管理_tfTable").Rows.Count > 0 Then

            With Tables("收费管理_tfzongjiTab")
                ' Serial is the current time to the second as 14 digits. It becomes the key that
                ' joins the Waterfee and ChargeDetails rows written for this refund.
                .Current.Item("Serial") = Format(Now, "yyyyMMddHHmmss")
                .Current.Item("payDate") = Date.Today
                .Current.Item("payment") = "现金"
                ' Receivable and paid are both the lines' total, so Arrears comes out 0. Example:
                ' lines of 30 and 20 give 50, 50 and 0.
                .Current.Item("Receivable") = Tables("收费管理_tfTable").Compute("sum(xiaoji)")
                .Current.Item("paid") = Tables("收费管理_tfTable").Compute("sum(xiaoji)")
                .Current.Item("Arrears") = .Current.Item("Receivable") - .Current.Item("paid")
            End With
        End If

    End Sub
End Module
