''' <summary>
''' Exercises the 费用管理 page of 基础设置 and the settings around it. Fee templates are filled in and
''' confirmed on the building grid, spread to each room's CostSetting row of the same building and
''' slot, and read back through RoomFees. FeeGrid opens the page and SetFee acts as the user does.
''' The tests cover confirmation, reset, locking of confirmed columns, per-room IndSetting, tiered
''' and capped formulas, batch edits through the room tree and the print parameters. Several results
''' are checked again after Host.Open reloads the saved files.
''' </summary>
Public Class FeeSettingsTests

    ''' <summary>Opens 基础设置 on its 费用管理 page: FreeTable shows the first building's ten template rows.</summary>
    Private Shared Function FeeGrid() As WinForm.TableControl
        Dim f = Forms("基础设置")
        f.Open()
        f.Controls("TabControl1").SelectedIndex = 1
        Return f.Controls("FreeTable")
    End Function

    ''' <summary>Fills in a template row as the user does and clicks its OKfree cell (the question is answered Yes).</summary>
    Private Shared Sub SetFee(g As WinForm.TableControl, row As Integer, name As String, type As String, price As Double, unit As String)
        g.EditCell(row, "freeName", name)
        g.EditCell(row, "freeType", type)
        g.EditCell(row, "Price", price)
        g.EditCell(row, "Unit", unit)
        ' The click comes after all four fields are set, because an incomplete row is refused, as
        ' the second test shows.
        g.ClickCell(row, "OKfree")
    End Sub

    Private Shared Function RoomFees(b As DataRow, senID As Integer, col As String) As String()
        ' Rows are matched by building ID in lfID and by template slot in senID, the same number
        ' passed to Fixture.Fee; values come back as strings in table order, one per room.
        Return DataTables("CostSetting").Select("lfID = " & b("ID") & " and senID = " & senID).Select(Function(r) CStr(r(col))).ToArray()
    End Function

    <Fact>
    Public Sub S4_fee_item_confirmed_spreads_and_ctrl_double_click_resets()
        Ui.Run(Sub()
                   Ui.OpenProject()
                   ' As in the first steps: 基础设置 is open before the building is made.
                   Forms("基础设置").Open()
                   Dim b = Fixture.Building("一号楼", 1, 2)
                   Dim g = FeeGrid()
                   ' The title label quotes the building in brackets, with a space before the
                   ' closing bracket.
                   Assert.Equal("当前设置的是: 【一号楼 】 所有房间的费用项目", Forms("基础设置").Controls("Lab_房间标题").Text)
                   SetFee(g, 0, "电费", "用量计费", 1.5, "元/度")
                   Assert.True(Ui.Said("名称 :  电费"))
                   ' Confirming grid row 0 writes the item into slot 1 of both rooms: grid rows
                   ' are zero-based, while senID is one-based.
                   Assert.Equal({"True", "True"}, RoomFees(b, 1, "OKfree"))
                   Assert.Equal({"电费", "电费"}, RoomFees(b, 1, "freeName"))
                   Assert.Equal({"1.5", "1.5"}, RoomFees(b, 1, "Price"))
                   ' A plain double-click asks nothing; only a Ctrl double-click asks, then resets
                   ' every room's slot to 请选择 and unconfirmed.
                   g.DoubleClickCell(0, "freeName")
                   Assert.False(Ui.Said("您确认重置该收费项目吗"))
                   g.DoubleClickCell(0, "freeName", System.Windows.Forms.Keys.Control)
                   Assert.True(Ui.Said("您确认重置该收费项目吗"))
                   Assert.Equal({"请选择", "请选择"}, RoomFees(b, 1, "freeName"))
                   Assert.Equal({"False", "False"}, RoomFees(b, 1, "OKfree"))
                   ' Clearing the building box keeps the grid on the building it showed.
                   Forms("基础设置").Controls("freeloufang").Value = ""
                   Assert.Equal(10, g.Table.Rows.Count)
               End Sub)
    End Sub

    <Fact>
    Public Sub Confirm_refuses_an_incomplete_item_and_No_clears_it()
        Ui.Run(Sub()
                   Ui.OpenProject()
                   Dim b = Fixture.Building("一号楼", 1, 1)
                   Dim g = FeeGrid()
                   g.EditCell(0, "freeName", "租金")
                   g.EditCell(0, "Price", 800)
                   ' Type and unit are still empty, so confirming is refused and OKfree stays
                   ' False.
                   g.ClickCell(0, "OKfree")
                   Assert.True(Ui.Said("您的费用项目未设置完整"))
                   Assert.False(CBool(g.Table.Rows(0)("OKfree")))
                   g.EditCell(0, "freeType", "固定收费")
                   g.EditCell(0, "Unit", "元/月")
                   ' Answering No to the confirmation clears the row back to 请选择 with price 0, and
                   ' the room's row stays unset.
                   Ui.Answer("No")
                   g.ClickCell(0, "OKfree")
                   Assert.Equal({"请选择", "0", "False"}, {CStr(g.Table.Rows(0)("freeName")), CStr(g.Table.Rows(0)("Price")), CStr(g.Table.Rows(0)("OKfree"))})
                   Assert.Equal({"请选择"}, RoomFees(b, 1, "freeName"))
               End Sub)
    End Sub

    <Fact>
    Public Sub Confirmed_items_lock_name_unit_type_and_only_rooms_set_IndSetting()
        Ui.Run(Sub()
                   Dim dir = Ui.OpenProject()
                   Dim b = Fixture.Building("一号楼", 1, 2)
                   Fixture.Fee(b, 1, "租金", "固定收费", 800, "元/月")
                   Dim g = FeeGrid()
                   For Each c In {"freeName", "Unit", "freeType", "OKfree", "senior", "IndSetting"}
                       ' EditCell returns False for a locked cell; after confirming, only Price
                       ' stays editable on the row.
                       Assert.False(g.EditCell(0, c, "1"))
                   Next
                   Assert.True(g.EditCell(0, "Price", 900))
                   ' The separator entry is not kept, and the type falls back to 请选择.
                   g.EditCell(1, "freeType", "--------")
                   Assert.Equal("请选择", g.Table.Rows(1)("freeType"))
                   ' the room's own fee items: 费用设置 from the room menu
                   Fixture.Current(Fixture.Room("101房"))
                   Dim rf = Forms("费用设置")
                   rf.Open()
                   Dim rg As WinForm.TableControl = rf.Controls("Table1")
                   Assert.Equal(10, rg.Table.Rows.Count)
                   ' The room grid shows 900, the price edited on the building grid, so the change
                   ' has reached the room.
                   Assert.Equal({"租金", "900"}, {CStr(rg.Table.Rows(0)("freeName")), CStr(rg.Table.Rows(0)("Price"))})
                   Assert.False(rg.EditCell(0, "freeName", "押金"))
                   ' Of the locked columns, only IndSetting opens on the room grid; after saving
                   ' and a reload, 101 carries True and 102 keeps False.
                   Assert.True(rg.EditCell(0, "IndSetting", True))
                   rf.Controls("btn_save").PerformClick()
                   Assert.True(Ui.Said("保存成功"))
                   Host.Open(dir)
                   Assert.Equal({"900", "900"}, RoomFees(b, 1, "Price"))
                   Assert.Equal({"True", "False"}, RoomFees(b, 1, "IndSetting"))
               End Sub)
    End Sub

    <Fact>
    Public Sub S5_tiered_and_capped_prices_write_the_formula()
        Ui.Run(Sub()
                   Ui.OpenProject()
                   Dim b = Fixture.Building("一号楼", 1, 2)
                   Dim g = FeeGrid()
                   Dim f = Forms("基础设置")
                   SetFee(g, 0, "电费", "阶梯计费", 1, "元/度")
                   SetFee(g, 1, "水费", "限额计费", 3, "元/吨")
                   f.Controls("显示全部列").Checked = True
                   g.ClickCell(0, "senior")
                   ' The tier page is index 2 of Tab_FreeSR; the capped page used below is index
                   ' 1.
                   Assert.Equal({"True", "2"}, {CStr(f.Controls("Tab_FreeSR").Visible), CStr(f.Controls("Tab_FreeSR").SelectedIndex)})
                   Dim jt As WinForm.TableControl = f.Controls("jtTable")
                   ' Worked example: tiers 0-100 at 1, 101-200 at 1.5 and 201 upward at 2, each
                   ' written lower-upper-price and joined by |, with the open top written 以上.
                   jt.EditCell(0, "小于", "100")
                   jt.EditCell(0, "单价", 1)
                   jt.EditCell(1, "小于", "200")
                   jt.EditCell(1, "单价", 1.5)
                   jt.EditCell(2, "单价", 2)
                   f.Controls("btn_阶梯保存").PerformClick()
                   Assert.Equal({"0-100-1|101-200-1.5|201-以上-2", "0-100-1|101-200-1.5|201-以上-2"}, RoomFees(b, 1, "Formula"))
                   g.ClickCell(1, "senior")
                   ' The capped page shows the base price, and its unit is taken from 元/吨.
                   Assert.Equal({"按照: 3元/吨 计算费用", "吨", "1"}, {f.Controls("大于的计算").Text, f.Controls("限额单位").Text, CStr(f.Controls("Tab_FreeSR").SelectedIndex)})
                   ' The capped formula joins Txt_Less and Txt_limit as 10|5 in slot 2 of each
                   ' room.
                   f.Controls("Txt_Less").Value = "10"
                   f.Controls("Txt_limit").Value = "5"
                   f.Controls("btn_限额保存").PerformClick()
                   Assert.Equal({"10|5", "10|5"}, RoomFees(b, 2, "Formula"))
                   ' the saved tiers come back when the tier page is opened again
                   g.ClickCell(0, "senior")
                   ' Row 1's lower bound of 101 is rebuilt from the saved formula.
                   Assert.Equal("101", jt.Table.Rows(1)("大于或等于"))
               End Sub)
    End Sub

    <Fact>
    Public Sub Tier_grid_locks_bounds_and_follows_the_previous_upper_bound()
        Ui.Run(Sub()
                   Ui.OpenProject()
                   Fixture.Building("一号楼", 1, 1)
                   Dim g = FeeGrid()
                   SetFee(g, 0, "电费", "阶梯计费", 1, "元/度")
                   g.ClickCell(0, "senior")
                   Dim jt As WinForm.TableControl = Forms("基础设置").Controls("jtTable")
                   ' A new tier grid starts at 0 with no upper bound, and it copies the fee's
                   ' unit.
                   Assert.Equal({"阶梯 1", "0", "", "元/度"}, {jt.Table.Rows(0)("阶梯"), jt.Table.Rows(0)("大于或等于"), jt.Table.Rows(0)("小于"), jt.Table.Rows(0)("单位")})
                   ' The third tier is the open top, so its upper bound is locked.
                   Assert.False(jt.EditCell(2, "小于", "500"))
                   For Each c In {"阶梯", "大于或等于", "单位"}
                       Assert.False(jt.EditCell(1, c, "9"))
                   Next
                   ' Each lower bound follows the previous upper bound plus one: 50 gives 51, and
                   ' 80 gives 81.
                   jt.EditCell(0, "小于", "50")
                   jt.EditCell(1, "小于", "80")
                   Assert.Equal({"51", "81"}, {jt.Table.Rows(1)("大于或等于"), jt.Table.Rows(2)("大于或等于")})
               End Sub)
    End Sub

    <Fact>
    Public Sub S3_batch_edit_spreads_a_building_value_to_its_rooms()
        Ui.Run(Sub()
                   Ui.OpenProject()
                   Dim b = Fixture.Building("一号楼", 1, 2)
                   Dim f = Forms("基础设置")
                   f.Open()
                   f.Controls("btn_tree").PerformClick()
                   Dim tree As WinForm.TreeView = f.Controls("fwTree")
                   f.Controls("btn_pigai").PerformClick()
                   Dim g As WinForm.TableControl = f.Controls("TablePigai")
                   ' 102房 keeps its own settings
                   f.Controls("CombPigai").Value = "收费提醒"
                   ' The node two levels under the root lists rooms; the node one level under it
                   ' lists the building row itself.
                   tree.SelectedNode = tree.Nodes(0).Nodes(0).Nodes(0)
                   Assert.Equal({"101房", "102房"}, g.Table.Rows.Select(Function(r) CStr(r("fwName"))).ToArray())
                   ' Marking 102 with IndSetting keeps it out of the later building-wide area
                   ' edit, so 101 gets 35 while 102 stays 0.
                   Assert.True(g.EditCell(1, "IndSetting", True))
                   tree.SelectedNode = tree.Nodes(0).Nodes(0)
                   f.Controls("CombPigai").Value = "房间面积"
                   Assert.Equal({"一号楼"}, g.Table.Rows.Select(Function(r) CStr(r("fwName"))).ToArray())
                   ' The name cell is locked on the building row, both in TablePigai and in
                   ' TxTable.
                   Assert.False(g.EditCell(0, "fwName", "二号楼"))
                   Assert.True(g.EditCell(0, "fwArea", 35))
                   Assert.False(DirectCast(f.Controls("TxTable"), WinForm.TableControl).EditCell(0, "fwName", "二号楼"))
                   Assert.Equal(35.0, Fixture.Room("101房")("fwArea"))
                   Assert.Equal(0.0, Fixture.Room("102房")("fwArea"))
                   f.Controls("CombPigai").Value = "房间名字"
                   tree.SelectedNode = tree.Nodes(0).Nodes(0).Nodes(0)
                   ' Under 房间名字, a room on the floor node can be renamed, and Fixture.Room then
                   ' finds it by its new name.
                   Assert.True(g.EditCell(0, "fwName", "A101"))
                   Assert.NotNull(Fixture.Room("A101"))
               End Sub)
    End Sub

    <Fact>
    Public Sub S6_print_settings_keep_their_rules_and_are_saved()
        Ui.Run(Sub()
                   Dim dir = Ui.OpenProject()
                   Fixture.Building("一号楼", 1, 1)
                   Dim f = Forms("基础设置")
                   f.Open()
                   f.Controls("TabControl1").SelectedIndex = 2
                   Dim g As WinForm.TableControl = f.Controls("dayinTable")
                   Assert.Equal(3, g.Table.Rows.Count)
                   Dim housing = g.Table.FindRow("paraCode = 'Housing'")
                   ' paraName is locked and paraValue is editable; the value's outer dashes are
                   ' dropped on save, leaving 住宅-商铺.
                   Assert.False(g.EditCell(housing, "paraName", "用途"))
                   Assert.True(g.EditCell(housing, "paraValue", "-住宅-商铺-"))
                   ' On the receipt settings, the paper row locks paraValue and opens paraValue2,
                   ' while the Receipt row locks paraValue2.
                   f.Controls("个性选择").Value = "收费单打印设置"
                   Dim paper = g.Table.FindRow("paraName = '打印纸'")
                   Dim receipt = g.Table.FindRow("paraCode = 'Receipt'")
                   Assert.False(g.EditCell(paper, "paraValue", "x"))
                   Assert.True(g.EditCell(paper, "paraValue2", "A5"))
                   Assert.False(g.EditCell(receipt, "paraValue2", "A5"))
                   f.Controls("保存参数").PerformClick()
                   ' The reload shows that 保存参数 wrote both edits; the paper row is then found by
                   ' its paraCode, dyz.
                   Host.Open(dir)
                   Assert.Equal("住宅-商铺", DataTables("parameter").Find("paraCode = 'Housing'")("paraValue"))
                   Assert.Equal("A5", DataTables("parameter").Find("paraCode = 'dyz'")("paraValue2"))
               End Sub)
    End Sub

End Class
