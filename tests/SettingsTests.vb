''' <summary>
''' Covers building setup through the 新增楼房 wizard and the 基础设置 tree: building, floor and room
''' creation, the CostSetting fee rows each gets, deletion, and how a building's fee template
''' reaches its rooms. CostSetting rows are told apart by their keys. A building's template rows
''' have lfID 0 and roomID set to the building's ID, while a room's rows have roomID set to the
''' room's ID and lfID to the building's. The first test checks the rows Fixture.Building leaves,
''' which the other test files build on.
''' </summary>
Public Class SettingsTests

    <Fact>
    Public Sub S2_wizard_creates_building_floors_rooms_and_their_fee_rows()
        Ui.Run(Sub()
                   Ui.OpenProject()
                   Dim b = Fixture.Building("一号楼", 2, 3)
                   Assert.NotNull(b)
                   Dim fw = DataTables("fangwuTable")
                   Assert.Equal(2, fw.Select("levelType = '楼层' and louID = " & b("ID")).Count)
                   Dim rooms = fw.Select("levelType = '房间' and louID = " & b("ID"), "ID")
                   ' Rooms are numbered by floor times 100 plus their place on the floor, followed
                   ' by 房. So 2 floors × 3 rooms give 101房–103房 and 201房–203房.
                   Assert.Equal({"101房", "102房", "103房", "201房", "202房", "203房"}, rooms.Select(Function(r) CStr(r("fwName"))).ToArray())
                   ' The building gets 10 template rows, and each room its own 10, as the first
                   ' room shows.
                   Assert.Equal(10, DataTables("CostSetting").Select("lfID = 0 and roomID = " & b("ID")).Count)
                   Assert.Equal(10, DataTables("CostSetting").Select("roomID = " & rooms(0)("ID") & " and lfID = " & b("ID")).Count)
                   Assert.True(Ui.Said("添加楼房成功"))
               End Sub)
    End Sub

    <Fact>
    Public Sub S2_per_floor_room_counts_come_from_the_floor_grid()
        Ui.Run(Sub()
                   Ui.OpenProject()
                   Dim f = Forms("新增楼房")
                   f.Open()
                   f.Controls("Txt_lfName").Value = "二号楼"
                   f.Controls("Num_lcNum").Value = 2
                   f.Controls("TabControl").SelectedIndex = 1
                   Dim floors As WinForm.TableControl = f.Controls("Table1")
                   ' Two floors give the grid on tab 1 two rows. Floor names are locked and room
                   ' counts can be edited.
                   Assert.Equal(2, floors.Table.Rows.Count)
                   Assert.False(floors.EditCell(0, "楼层名称", "顶层"))
                   Assert.True(floors.EditCell(0, "房间数量", 1))
                   Assert.True(floors.EditCell(1, "房间数量", 2))
                   f.Controls("btnAdd").PerformClick()
                   Dim rooms = DataTables("fangwuTable").Select("levelType = '房间'", "ID")
                   ' Counts of 1 and 2 give one room on the first floor and two on the second.
                   Assert.Equal({"101房", "201房", "202房"}, rooms.Select(Function(r) CStr(r("fwName"))).ToArray())
               End Sub)
    End Sub

    <Fact>
    Public Sub S1_tree_strip_adds_building_floor_and_room()
        Ui.Run(Sub()
                   Dim dir = Ui.OpenProject()
                   Dim f = Forms("基础设置")
                   f.Open()
                   f.Controls("btn_tree").PerformClick()
                   Dim tree As WinForm.TreeView = f.Controls("fwTree")
                   ' The tree and the building tabs stand side by side.
                   Assert.Equal(tree.Top, f.Controls("Tab_loufang").Top)
                   Dim menu = f.Strips("楼房树右键菜单")
                   ' Nodes(0) is the root. The new building becomes its first child, and the floor
                   ' becomes the child below that.
                   tree.SelectedNode = tree.Nodes(0)
                   menu.Items("新增楼房").PerformClick()
                   Forms("编辑楼房").Controls("TextName").Value = "一号楼"
                   Forms("编辑楼房").Controls("确定").PerformClick()
                   Dim b = DataTables("fangwuTable").Find("fwName = '一号楼'")
                   Assert.Equal("楼房", b("levelType"))
                   tree.SelectedNode = tree.Nodes(0).Nodes(0)
                   menu.Items("新增楼层").PerformClick()
                   Forms("编辑楼房").Controls("TextName").Value = "1层"
                   Forms("编辑楼房").Controls("确定").PerformClick()
                   Dim floor = DataTables("fangwuTable").Find("fwName = '1层'")
                   ' A floor points at the building both through fuID and through louID.
                   Assert.Equal({b("ID"), b("ID"), "楼层"}, {floor("fuID"), floor("louID"), floor("levelType")})
                   ' A room begun and cancelled rejects the unsaved fee rows; the building's are saved.
                   tree.SelectedNode = tree.Nodes(0).Nodes(0).Nodes(0)
                   menu.Items("新增房间").PerformClick()
                   Forms("编辑房间").Controls("取消").PerformClick()
                   ' Cancelling the room form must leave the building's 10 template rows in place.
                   Assert.Equal(10, DataTables("CostSetting").Select("lfID = 0 and roomID = " & b("ID")).Count)
                   tree.SelectedNode = tree.Nodes(0).Nodes(0).Nodes(0)
                   menu.Items("新增房间").PerformClick()
                   Forms("编辑房间").Controls("fwName").Value = "101"
                   Forms("编辑房间").Controls("fjSave").PerformClick()
                   Dim room = Fixture.Room("101")
                   ' The room's fuID is the floor and its louID the building, and the room gets
                   ' its own 10 fee rows.
                   Assert.Equal({floor("ID"), b("ID")}, {room("fuID"), room("louID")})
                   Assert.Equal(10, DataTables("CostSetting").Select("roomID = " & room("ID") & " and lfID = " & b("ID")).Count)
                   Host.Open(dir)
                   ' The building, the floor and the saved room make 3 rows, and the cancelled
                   ' room added none.
                   Assert.Equal(3, DataTables("fangwuTable").DataRows.Count)
               End Sub)
    End Sub

    <Fact>
    Public Sub S1_a_building_is_deleted_after_its_floors_and_the_tree_refreshes_empty()
        Ui.Run(Sub()
                   Ui.OpenProject()
                   Dim f = Forms("基础设置")
                   f.Open()
                   f.Controls("btn_tree").PerformClick()
                   Dim tree As WinForm.TreeView = f.Controls("fwTree")
                   Dim menu = f.Strips("楼房树右键菜单")
                   tree.SelectedNode = tree.Nodes(0)
                   menu.Items("新增楼房").PerformClick()
                   Forms("编辑楼房").Controls("TextName").Value = "A'座"
                   Forms("编辑楼房").Controls("确定").PerformClick()
                   tree.SelectedNode = tree.Nodes(0).Nodes(0)
                   menu.Items("新增楼层").PerformClick()
                   Forms("编辑楼房").Controls("TextName").Value = "1层"
                   Forms("编辑楼房").Controls("确定").PerformClick()
                   tree.SelectedNode = tree.Nodes(0).Nodes(0).Nodes(0)
                   menu.Items("删除楼层").PerformClick()
                   tree.SelectedNode = tree.Nodes(0).Nodes(0)
                   ' The floor is deleted first, so deleting the building draws no 楼房下有楼层
                   ' complaint.
                   menu.Items("删除楼房").PerformClick()
                   Assert.False(Ui.Said("楼房下有楼层"))
                   ' The quote in A'座 is doubled in the filter. The building row is kept, with
                   ' usingState False.
                   Assert.False(DataTables("fangwuTable").Find("fwName = 'A''座'")("usingState"))
                   f.Controls("btn_tree").PerformClick()
                   ' After btn_tree refreshes the tree, the root shows no building.
                   Assert.Equal(0, tree.Nodes(0).Nodes.Count)
               End Sub)
    End Sub

    <Fact>
    Public Sub Fee_template_spreads_to_the_rooms_but_not_to_a_room_set_on_its_own()
        Ui.Run(Sub()
                   Ui.OpenProject()
                   Dim b = Fixture.Building("一号楼", 1, 2)
                   Fixture.Fee(b, 1, "租金", "固定收费", 800, "元/月")
                   ' senID 1 selects the rows this Fee call spread, one per room.
                   Dim rows = DataTables("CostSetting").Select("lfID = " & b("ID") & " and senID = 1")
                   Assert.Equal(2, rows.Count)
                   Assert.All(rows, Sub(r) Assert.Equal({"租金", "800", "True"}, {CStr(r("freeName")), CStr(r("Price")), CStr(r("OKfree"))}))
                   ' Row 0 is marked IndSetting and priced 900, then the building template is set
                   ' to 850. Only row 1 must follow the template: row 0 keeps 900 and row 1
                   ' becomes 850.
                   rows(0)("IndSetting") = True
                   rows(0)("Price") = 900
                   DataTables("CostSetting").Find("lfID = 0 and roomID = " & b("ID") & " and senID = 1")("Price") = 850
                   Assert.Equal({900.0, 850.0}, {rows(0)("Price"), rows(1)("Price")})
               End Sub)
    End Sub

End Class
