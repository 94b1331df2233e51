' A cross-tab of ChargeDetails rows with Houston = 1 is built and shown in 财务中心_Table_annian. The
' data can be narrowed to one building's louID and to one calendar year. Rows group by year and
' then month of addDate, and columns by opType and then freeName. Sums of xiaoji appear with
' horizontal totals and subtotals, and the shown table merges equal 年份 cells and centres every
' column.
Option Compare Text
Imports Foxtable
Imports Foxtable.Design
Partial Public Module UserCode
    Sub AyxM5z4ivLNUNnH3W(ByVal e As Foxtable.ControlEventArgs)
        Dim louBox As Foxtable.WinForm.ComboBox, yearBox As Foxtable.WinForm.ComboBox, ctb1 As Foxtable.CrossTableBuilder
        louBox = e.Form.Controls("Comb_anlf")
        yearBox = e.Form.Controls("Comb_annf")
        ' A building is a fangwuTable row with fuID = 0 and a matching fwName, with quotes doubled
        ' for the filter. Its ID becomes the louID condition, so a specific building needs such a
        ' row.
        Dim dr As Foxtable.DataRow = DataTables("fangwuTable").Find("fwName = '" & Replace(louBox.Value, "'", "''") & "' and fuID = 0")
        '定义CrossTableBuilder对象
        ctb1 = New Foxtable.CrossTableBuilder("统计表3", DataTables("ChargeDetails")) '定义交叉表
        With ctb1
            '设置结果表筛选条件
            If yearBox.Value = "全部年份" Then
                If louBox.Value = "全部楼房" Then
                    .Filter = "Houston = 1"
                Else '当选择具体楼房时的情况
                    .Filter = "louID = " & dr.Item("ID") & "and Houston = 1"
                End If
            Else
                Dim beginDate As Date '按年统计时的开始日期
                Dim endDate As Date '按年统计时的结束日期
                beginDate = New Date(yearBox.Value, 1, 1)
                ' December always has 31 days, so a year Y gives the range Y/1/1 to Y/12/31.
                endDate = New Date(yearBox.Value, 12, Date.DaysInMonth(yearBox.Value, 12))
                If louBox.Value = "全部楼房" Then
                    .Filter = "addDate >= #" & beginDate & "# and addDate <= #" & endDate & "# and Houston = 1"
                Else '当选择具体楼房时的情况
                    .Filter = "louID = " & dr.Item("ID") & " and addDate >= #" & beginDate & "# and addDate <= #" & endDate & "# and Houston = 1"
                End If
            End If
            '设置分组
            .HGroups.AddDef("addDate", Foxtable.DateGroupEnum.Year, "年份")
            .HGroups.AddDef("addDate", Foxtable.DateGroupEnum.Month, "月份")
            .VGroups.AddDef("opType")
            .VGroups.AddDef("freeName")
            '设置统计项
            .Totals.AddDef("xiaoji", "xiaoji", False)
            '设置是否显示横向合计列
            .HorizontalTotal = True
            '设置是否显示小计列
            .Subtotal = True
            '执行生成
            .Build()
        End With

        Dim table As Foxtable.Table
        table = Tables("财务中心_Table_annian")
        table.TreeVisible = True
        ' The IsAbove_按年统计 checkbox decides whether group rows sit above or below their data.
        table.GroupAboveData = e.Form.Controls("IsAbove_按年统计").Checked
        ' The built cross-tab becomes the data source before merge settings apply, so the merge
        ' works on the 年份 column that grouping created.
        table.DataSource = ctb1.BuildDataSource()
        table.MergeMode = Foxtable.MergeModeEnum.Standard
        '设置
        table.MergeCols.Clear()
        table.MergeCols.Add("年份")
        table.MergeSort = "年份"
        '允许合并
        table.AllowMerge = True
        For Each col As Foxtable.Col In table.Cols
            col.TextAlign = Foxtable.TextAlignEnum.Center
        Next

    End Sub
End Module
