''' <summary>
''' Drives the 水电抄表 form from start to finish on 一号楼's two rooms. It covers entering and saving this
''' month's readings, the checks that refuse a save, the grid's locked columns, the 抄表调整 corrections
''' (更正, 删除, 换表), the yearly statistics tab and printing. Metered builds the building and its 水费 fee
''' rows, and Reading stores yibiao rows directly. Reading looks up the room's fee row by roomID and
''' freeName, so Metered must run first. OpenReadings opens the form on the building. Col reads one
''' grid column in row order, and CellColor samples a cell's painted pixels.
''' </summary>
Public Class MeterTests

    ''' <summary>A building of two rooms (101房, 102房) with a metered 水费 item at 2 元/吨.</summary>
    Private Shared Function Metered() As DataRow
        Dim b = Fixture.Building("一号楼", 1, 2)
        ' The 3 is the senID these fee rows carry. The template test in SettingsTests selects by
        ' senID after Fixture.Fee and finds one row per room, which Reading later looks up.
        Fixture.Fee(b, 3, "水费", "用量计费", 2, "元/吨")
        Return b
    End Function

    ''' <summary>A stored 水费 reading of the room.</summary>
    Private Shared Sub Reading(room As String, day As Date, dushu As Double, Optional gl As String = "")
        Dim r = Fixture.Room(room)
        ' The room ID is concatenated into the filter unquoted and paired with freeName '水费', so
        ' this matches the per-room fee row that Metered's Fixture.Fee created.
        Dim fee = DataTables("CostSetting").Find("roomID = " & r("ID") & " and freeName = '水费'")
        Dim y = DataTables("yibiao").AddNew()
        ' The ID comes from the table's row count read after AddNew, so stored readings are
        ' numbered in the order they are added.
        y("ID") = DataTables("yibiao").DataRows.Count
        ' Each tuple names a yibiao column and its value. Price 2 matches Metered's 2 元/吨, and the
        ' 金额 figures W4 expects are usage times this price.
        For Each kv In {("roomID", r("ID")), ("lfID", r("louID")), ("freeID", fee("ID")), ("freeName", "水费"), ("freeType", "用量计费"),
                        ("ybName", "水费"), ("Price", 2), ("dushu", dushu), ("addDate", day), ("gl", gl)}
            y(kv.Item1) = kv.Item2
        Next
        ' Save runs once per reading, so each stored row is written before a later step opens or
        ' refreshes the form.
        DataTables("yibiao").Save()
    End Sub

    ''' <summary>Opens 水电抄表 on 一号楼 (本月未抄表, 全部房间).</summary>
    Private Shared Function OpenReadings() As WinForm.Form
        Dim f = Forms("水电抄表")
        f.Open()
        ' No refresh click follows, so the grid is expected to fill just from choosing the
        ' building. Only the 二号楼 check in W2 clicks btn_sx.
        f.Controls("cbloufang").Value = "一号楼"
        Return f
    End Function

    Private Shared Function Col(t As Table, name As String) As Object()
        ' Returns one column's values from every row in display order, boxed as Object, so
        ' Assert.Equal can compare them element by element with an ordered expected array.
        Return t.Rows.Select(Function(r) r(name)).ToArray()
    End Function

    <Fact>
    Public Sub W2_enter_this_months_readings()
        Ui.Run(Sub()
                   Dim dir = Ui.OpenProject()
                   Metered()
                   ' A building without meters lists nothing.
                   Fixture.Building("二号楼", 1, 1)
                   Forms("水电抄表").Open()
                   Forms("水电抄表").Controls("cbloufang").Value = "二号楼"
                   Forms("水电抄表").Controls("btn_sx").PerformClick()
                   Assert.True(Ui.Said("请选择您要抄表的仪表"))
                   Dim f = OpenReadings()
                   Dim grid As WinForm.TableControl = f.Controls("chaobiaoTable")
                   Dim t = grid.Table
                   Assert.Equal({"101房", "102房"}, Col(t, "roomName"))
                   ' base readings, dated last month: the first row's date spreads
                   Dim lastMonth = Date.Today.AddMonths(-1)
                   ' EditCell returns whether the cell took the edit. A date put in row 0's riqi
                   ' is expected to be copied into row 1, so one edit dates the whole batch.
                   Assert.True(grid.EditCell(0, "riqi", lastMonth))
                   Assert.Equal(lastMonth, t.Rows(1)("riqi"))
                   grid.EditCell(0, "dushu", 100)
                   grid.EditCell(1, "dushu", 200)
                   f.Controls("btn_save").PerformClick()
                   Assert.True(Ui.Said("抄表成功"))
                   ' After the save the grid keeps the same rooms, with the just-saved 100 and 200
                   ' now as preDushu, so the next readings are measured from them.
                   Assert.Equal({100.0, 200.0}, Col(t, "preDushu"))
                   grid.EditCell(0, "dushu", 130)
                   grid.EditCell(1, "dushu", 260)
                   ' yongliang is the reading minus preDushu: 130 - 100 = 30 and 260 - 200 = 60.
                   Assert.Equal({30.0, 60.0}, Col(t, "yongliang"))
                   ' pick rooms: untick one, 全选 ticks all again
                   f.Controls("显示筛选").Checked = True
                   f.Controls("筛选房间").Checked = True
                   Assert.True(f.Controls("筛选").Visible AndAlso f.Controls("全选").Visible)
                   grid.EditCell(1, "xuan", False)
                   f.Controls("全选").Checked = True
                   Assert.Equal({True, True}, Col(t, "xuan"))
                   f.Controls("btn_save").PerformClick()
                   ' Both rooms now have a reading this month, so the 本月未抄表 view has no room left
                   ' and the grid is empty.
                   Assert.Equal(0, t.Rows.Count)
                   Host.Open(dir)
                   ' Sorting by addDate, then dushu, puts last month's bases (100, 200) before
                   ' this month's readings (130, 260): four rows, one per room per save.
                   Dim y = DataTables("yibiao").Select("", "addDate, dushu")
                   Assert.Equal({100.0, 200.0, 130.0, 260.0}, y.Select(Function(r) r("dushu")).ToArray())
               End Sub)
    End Sub

    <Fact>
    Public Sub W3_correct_and_delete_a_reading()
        Ui.Run(Sub()
                   Ui.OpenProject()
                   Metered()
                   Reading("101房", Date.Today.AddMonths(-1), 100)
                   Reading("101房", Date.Today, 130)
                   Reading("102房", Date.Today.AddMonths(-1), 200)
                   Dim f = OpenReadings()
                   ' Firing Click on ch_抄表状态 is expected to switch it to 本月已抄表. That view lists
                   ' only 101房, the one room with a reading dated today.
                   f.Controls("ch_抄表状态").Fire("Click")
                   Assert.Equal("本月已抄表", f.Controls("ch_抄表状态").Value)
                   Dim t = Tables("水电抄表_chaobiaoTable")
                   Assert.Equal({"101房"}, Col(t, "roomName"))
                   ' 更正 opens 抄表调整 with the title 更正 and the room's current reading, 130, already
                   ' filled in.
                   f.Strips("抄表工作").Items("更正").PerformClick()
                   Dim adj = Forms("抄表调整")
                   Assert.Equal({"更正", "130"}, {adj.Text, CStr(adj.Controls("dushu").Value)})
                   adj.Controls("dushu").Value = "140"
                   adj.Controls("OK").PerformClick()
                   Assert.True(Ui.Said("操作成功"))
                   Assert.False(adj.Opened)
                   ' The corrected row is found by gl = '更正'. It keeps today's date and now holds
                   ' 140, so the usage becomes 140 - 100 = 40.
                   Dim y = DataTables("yibiao").Find("gl = '更正'")
                   Assert.Equal({"140", CStr(Date.Today)}, {CStr(y("dushu")), CStr(y("addDate"))})
                   Assert.Equal({40.0}, Col(t, "yongliang"))
                   ' 删除 goes through the same 抄表调整 form. OK asks for confirmation and removes the
                   ' reading, leaving two of the three rows.
                   f.Strips("抄表工作").Items("删除").PerformClick()
                   Forms("抄表调整").Controls("OK").PerformClick()
                   Assert.True(Ui.Said("您确定要删除该条记录吗"))
                   Assert.Equal(2, DataTables("yibiao").DataRows.Count)
                   ' With no reading this month, 101房 drops out of the 本月已抄表 view.
                   Assert.Equal(0, t.Rows.Count)
                   ' A reading entered after the delete gets an ID of its own.
                   f.Controls("ch_抄表状态").Value = "本月未抄表"
                   f.Strips("抄表工作").Items("单个录入").PerformClick()
                   ' Two rows from last month plus the one just entered make three rows, so three
                   ' distinct IDs means none is repeated.
                   Dim ids = DataTables("yibiao").Select("").Select(Function(r) CInt(r("ID"))).ToList()
                   Assert.Equal(3, ids.Distinct().Count())
               End Sub)
    End Sub

    <Fact>
    Public Sub Saving_readings_refuses_missing_base_lower_and_empty_readings()
        Ui.Run(Sub()
                   Ui.OpenProject()
                   Metered()
                   Dim f = OpenReadings()
                   Dim grid As WinForm.TableControl = f.Controls("chaobiaoTable")
                   grid.EditCell(0, "dushu", 50)
                   grid.EditCell(1, "dushu", 60)
                   ' No stored reading exists for 101房, so the save stops at the first room and
                   ' names it with 未录入表底读数.
                   f.Controls("btn_save").PerformClick()
                   Assert.True(Ui.Said("101房  未录入表底读数"))
                   Reading("101房", Date.Today.AddMonths(-1), 100)
                   Reading("102房", Date.Today.AddMonths(-1), 100)
                   ' btn_sx refreshes the grid so the two stored bases of 100 become preDushu. The
                   ' earlier edits are dropped, as the next step shows: only row 0 is entered
                   ' again.
                   f.Controls("btn_sx").PerformClick()
                   grid.EditCell(0, "dushu", 90)
                   f.Controls("btn_save").PerformClick()
                   ' 90 is below the base of 100, so the save is refused for 101房.
                   Assert.True(Ui.Said("101房  的本月读数小于上月读数"))
                   grid.EditCell(0, "dushu", 110)
                   f.Controls("btn_save").PerformClick()
                   ' With 110 accepted for 101房, the check moves on and stops at 102房, whose
                   ' reading has been empty since the refresh.
                   Assert.True(Ui.Said("102房  未录入本月读数"))
                   grid.EditCell(1, "dushu", 120)
                   ' Answering No to the save confirmation writes nothing, so yibiao still holds
                   ' only the two base readings.
                   Ui.Answer("No")
                   f.Controls("btn_save").PerformClick()
                   Assert.True(Ui.Said("未保持抄表数据"))
                   Assert.Equal(2, DataTables("yibiao").DataRows.Count)
               End Sub)
    End Sub

    <Fact>
    Public Sub Reading_grid_locks_derived_columns_and_recorded_months()
        Ui.Run(Sub()
                   Ui.OpenProject()
                   Metered()
                   Reading("101房", Date.Today, 130)
                   Dim f = OpenReadings()
                   Dim grid As WinForm.TableControl = f.Controls("chaobiaoTable")
                   ' 101房 already has a reading dated today, so the default 本月未抄表 view lists only
                   ' 102房.
                   Assert.Equal({"102房"}, Col(grid.Table, "roomName"))
                   ' The room, meter, base and usage columns must refuse edits, while dushu
                   ' accepts them.
                   For Each c In {"roomName", "ybName", "preDushu", "yongliang"}
                       Assert.False(grid.EditCell(0, c, 1))
                   Next
                   Assert.True(grid.EditCell(0, "dushu", 5))
                   ' In the 本月已抄表 view the recorded reading and its date are locked and btn_save
                   ' is disabled, so changes there go through 抄表调整, as W3 does.
                   f.Controls("ch_抄表状态").Value = "本月已抄表"
                   Assert.Equal({"101房"}, Col(grid.Table, "roomName"))
                   Assert.False(grid.EditCell(0, "dushu", 140))
                   Assert.False(grid.EditCell(0, "riqi", Date.Today))
                   Assert.False(f.Controls("btn_save").Enabled)
               End Sub)
    End Sub

    <Fact>
    Public Sub Correction_refuses_empty_reading_future_month_and_early_meter_change()
        Ui.Run(Sub()
                   Ui.OpenProject()
                   Metered()
                   Reading("101房", Date.Today, 130)
                   Dim f = OpenReadings()
                   f.Controls("ch_抄表状态").Value = "本月已抄表"
                   f.Strips("抄表工作").Items("更正").PerformClick()
                   Dim adj = Forms("抄表调整")
                   ' An empty dushu is refused with the room's name, the same message as the grid
                   ' save gives.
                   adj.Controls("dushu").Value = ""
                   adj.Controls("OK").PerformClick()
                   Assert.True(Ui.Said("101房  未录入本月读数"))
                   adj.Controls("dushu").Value = "140"
                   ' A date one month ahead is refused as later than today.
                   adj.Controls("DateTimePicker1").Value = Date.Today.AddMonths(1)
                   adj.Controls("OK").PerformClick()
                   Assert.True(Ui.Said("的抄表日期似乎大于当前日期"))
                   ' 取消 discards the edits, so the stored row keeps 130 and an empty gl.
                   adj.Controls("取消").PerformClick()
                   Dim y = DataTables("yibiao").DataRows(0)
                   Assert.Equal({"130", ""}, {CStr(y("dushu")), CStr(y("gl"))})
                   ' 换表 adds a second yibiao row as soon as it is clicked, before OK is pressed.
                   f.Strips("抄表工作").Items("换表").PerformClick()
                   Assert.Equal(2, DataTables("yibiao").DataRows.Count)
                   Forms("抄表调整").Controls("dushu").Value = "0"
                   ' The new meter is not dated after the old reading (today), so OK is refused.
                   ' 取消 then removes the added row, and no 操作成功 follows.
                   Forms("抄表调整").Controls("OK").PerformClick()
                   Assert.True(Ui.Said("新表的录入日期必须大于旧表的日期"))
                   Forms("抄表调整").Controls("取消").PerformClick()
                   Assert.Equal(1, DataTables("yibiao").DataRows.Count)
                   Assert.False(Ui.Said("操作成功"))
               End Sub)
    End Sub

    ''' <summary>The colour the grid paints near the lower left corner of a cell.</summary>
    Private Shared Function CellColor(f As WinForm.Form, grid As String, row As Integer, col As String) As Integer
        Ui.Pump(300)
        ' The form's BaseForm is searched by control name, including nested controls, and the
        ' first DataGridView found is the grid that gets sampled.
        Dim g = f.BaseForm.Controls.Find(grid, True).OfType(Of System.Windows.Forms.DataGridView).First()
        ' Only the visible part of the cell is measured, so the row has to be on screen for the
        ' rectangle to be usable.
        Dim r = g.GetCellDisplayRectangle(g.Columns(col).Index, row, False)
        Using bmp As New System.Drawing.Bitmap(g.Width, g.Height)
            ' The whole grid is drawn into a bitmap of the grid's own size, so cell coordinates
            ' map directly onto bitmap pixels.
            g.DrawToBitmap(bmp, New System.Drawing.Rectangle(0, 0, g.Width, g.Height))
            ' The sample point lies 3 px in from the cell's left edge and 4 px up from its bottom,
            ' inside the cell and off its border lines.
            Return bmp.GetPixel(r.X + 3, r.Bottom - 4).ToArgb()
        End Using
    End Function

    <Fact>
    Public Sub W4_yearly_statistics_mark_months_read_twice()
        Ui.Run(Sub()
                   Ui.OpenProject()
                   Metered()
                   ' 101房 is read once in February and twice in March. March is expected to be
                   ' painted red and February not.
                   Reading("101房", #2/10/2023#, 100)
                   Reading("101房", #3/5/2023#, 120)
                   Reading("101房", #3/25/2023#, 150)
                   ' 102房's April reading was entered afterwards, with one reading before it.
                   Reading("102房", #2/10/2023#, 50)
                   Reading("102房", #4/5/2023#, 70, "补录")
                   Dim f = Forms("水电抄表")
                   f.Open()
                   f.Controls("TabControl1").SelectedIndex = 1
                   f.Controls("Comb_选楼房").Value = "一号楼"
                   ' Comb_选仪表 and Comb_选年份 are clicked before being set, because their choices are
                   ' expected to fill on Click from the earlier selections.
                   f.Controls("Comb_选仪表").Fire("Click")
                   f.Controls("Comb_选仪表").Value = "水费"
                   f.Controls("Comb_选年份").Fire("Click")
                   f.Controls("Comb_选年份").Value = "2023"
                   f.Controls("btn_chaxun").PerformClick()
                   Dim grid As WinForm.TableControl = f.Controls("抄表统计")
                   Dim t = grid.Table
                   Assert.Equal({"101房", "102房"}, Col(t, "fwName"))
                   ' A month cell shows that month's latest reading: 100 for February and 150 (the
                   ' 25 March reading) for March.
                   Assert.Equal({100.0, 150.0}, {t.Rows(0)("2"), t.Rows(0)("3")})
                   Dim red = System.Drawing.Color.Red.ToArgb()
                   Assert.Equal(red, CellColor(f, "抄表统计", 0, "3"))
                   Assert.NotEqual(red, CellColor(f, "抄表统计", 0, "2"))
                   ' Hovering the red March cell lists both March readings, 120 and 150, but not
                   ' February's 100.
                   grid.HoverCell(0, "3", True)
                   Assert.Contains("读数: 120", t.ToolTipText)
                   Assert.Contains("读数: 150", t.ToolTipText)
                   Assert.DoesNotContain("读数: 100", t.ToolTipText)
                   f.Controls("Comb_filter").Value = "用量"
                   f.Controls("btn_chaxun").PerformClick()
                   ' In 用量 mode, February, 101房's first reading, gives 0. March gives 150 - 120 =
                   ' 30 from its two readings, and 102房's April gives 70 - 50 = 20 against its
                   ' February reading.
                   Assert.Equal({0.0, 30.0, 20.0}, {t.Rows(0)("2"), t.Rows(0)("3"), t.Rows(1)("4")})
                   f.Controls("Comb_filter").Value = "金额"
                   f.Controls("btn_chaxun").PerformClick()
                   ' In 金额 mode, usage is multiplied by the Price of 2: 30 × 2 = 60 and 20 × 2 =
                   ' 40.
                   Assert.Equal({60.0, 40.0}, {t.Rows(0)("3"), t.Rows(1)("4")})
               End Sub)
    End Sub

    <Fact>
    Public Sub W5_print_the_reading_grid_and_the_statistics()
        Ui.Run(Sub()
                   Ui.OpenProject()
                   Metered()
                   Reading("101房", #3/5/2023#, 120)
                   Dim f = Forms("水电抄表")
                   f.Open()
                   ' LastFile is captured first so the test can show that a refused print writes
                   ' no new file.
                   Dim before = Printer.LastFile
                   f.Controls("btn_抄表打印").PerformClick()
                   Assert.True(Ui.Said("请选择您要打印表格的楼房"))
                   Assert.Equal(before, Printer.LastFile)
                   f.Controls("cbloufang").Value = "一号楼"
                   f.Controls("btn_抄表打印").PerformClick()
                   ' Both rooms are unread this month, so both are listed. The heading carries the
                   ' building, the meter and its price.
                   Dim text = IO.File.ReadAllText(Printer.LastFile)
                   Assert.Contains("房屋租赁管理 【一号楼】", text)
                   Assert.Contains("水费  (2元/吨) 抄表记录", text)
                   Assert.Contains("102房", text)
                   f.Controls("Comb_选楼房").Value = "一号楼"
                   f.Controls("Comb_选仪表").Fire("Click")
                   f.Controls("Comb_选仪表").Value = "水费"
                   f.Controls("Comb_选年份").Fire("Click")
                   f.Controls("Comb_选年份").Value = "2023"
                   f.Controls("btn_chaxun").PerformClick()
                   f.Controls("打印仪表表格").PerformClick()
                   text = IO.File.ReadAllText(Printer.LastFile)
                   Assert.Contains("2023年  水费 抄表记录", text)
                   ' Each statistics row prints tab-separated: room, meter, then the months.
                   ' January and February print 0 and March prints the 120 reading.
                   Assert.Contains("101房" & vbTab & "水费" & vbTab & "0" & vbTab & "0" & vbTab & "120", text)
               End Sub)
    End Sub

End Class
