' Event handlers for Foxtable grids that lock cells by column, paint cell backgrounds from each
' row's OKfree, selected and freeType values, suppress context menus and copy edited values across
' rows. Rows with lfID = 0 serve as templates: DataColChanging and DataColChanged push their
' changes, through ReplaceFor, to the rows whose lfID equals the template's roomID and that share
' its senID. The IndSetting flag runs the other way, from room rows back to the templates. Option
' Compare Text makes every string comparison here case-insensitive.
Option Compare Text

Imports Foxtable
Imports System.Drawing.Drawing2D


Public Module UserCode


#Region "事件处理函数"

    '控件准备编辑时事件
    ' 重要说明：
    '   所有代码可以从文件 -- 导出菜单导出到文件，然后编辑完成后从文件--导入文件导入回来
    '   模块级变量不会被导入文件语句所覆盖
    '   导入时如果有语法错误，代码操作会取消

    Public Sub PrepareEdit(e As RowColEventArgs)

        ' The CostSetting table is exempt from every lock below, as it is from custom drawing in
        ' DrawCell.
        If e.Table.Name = "CostSetting" Then
            Exit Sub
        End If

        Select Case e.Col.Name
            Case "OKfree"

                ' The grid never lets a user type into OKfree or senior, so OKfree changes only
                ' through code such as ReplaceFor.
                e.Cancel = True
            Case "senior"

                e.Cancel = True
            Case "freeName", "Unit", "freeType"

                ' On free rows, the name, unit and fee type stay fixed.
                If e.Row("OKfree") = True Then
                    e.Cancel = True
                End If
            Case "IndSetting"
                ' IndSetting can be edited only on room rows, because template rows receive that
                ' flag from DataColChanged.
                If e.Row("lfID") = 0 Then
                    e.Cancel = True
                End If
            Case "ybName"
                If e.Row("freeType") <> "用量计费" Or e.Row("freeType") <> "限额计费" Or e.Row("freeType") <> "阶梯计费" Then

                End If
        End Select
    End Sub

    '表格控件重画单元格事件
    ' 重要说明：
    '   所有代码可以从文件 -- 导出菜单导出到文件，然后编辑完成后从文件--导入文件导入回来
    '   模块级变量不会被导入文件语句所覆盖
    '   导入时如果有语法错误，代码操作会取消

    Public Sub DrawCell(e As DrawCellEventArgs)

        If e.Table.Name = "CostSetting" Then
            Exit Sub
        End If
        ' Exit Sub above comes before StartDraw, and every path after it reaches EndDraw, so the
        ' two calls always run as a pair.
        e.StartDraw()

        Select Case e.Col.Name
            '免费
            Case "freeName", "senior"

            ' On a free, selected row, a Price of 5 paints Gold and a Price of 0 paints Red. A
            ' negative Price paints Bisque, like Unit or freeType. A free but unselected row
            ' paints Azure, and a non-free row paints LimeGreen.
            Case "Price", "Unit", "IndSetting", "selected", "freeType", "OKfree", "chargeCycle", "sortID"

                '按表格状态设置
                If e.Row("OKfree") = True Then

                    '1 选中  01 有值 02 无值
                    If e.Row("selected") = True Then
                        ' chargeCycle and sortID show Gold on any selected free row, whatever the
                        ' price.
                        If (e.Col.Name = "Price" And e.Row("Price") > 0) Or e.Col.Name = "chargeCycle" Or e.Col.Name = "sortID" Then

                            e.Graphics.FillRectangle(Brushes.Gold, e.X + 1, e.Y + 1, e.Width - 1, e.Height - 1)
                        Else

                            If e.Col.Name = "Price" And e.Row("Price") = 0 Then
                                e.Graphics.FillRectangle(Brushes.Red, e.X + 1, e.Y + 1, e.Width - 1, e.Height - 1)

                            Else

                                e.Graphics.FillRectangle(Brushes.Bisque, e.X + 1, e.Y + 1, e.Width - 1, e.Height - 1)
                            End If
                        End If

                    Else
                        '2 未选
                        e.Graphics.FillRectangle(Brushes.Azure, e.X + 1, e.Y + 1, e.Width - 1, e.Height - 1)

                    End If
                Else
                    '非免费
                    If e.Row("OKfree") = False Then

                        e.Graphics.FillRectangle(Brushes.LimeGreen, e.X + 1, e.Y + 1, e.Width - 1, e.Height - 1)
                    End If

                End If

            ' ybName turns Gold only when the fee type is one of the three billing types listed.
            Case "ybName"
                If e.Row("OKfree") = True Then
                    If e.Row("freeType") = "用量计费" Or e.Row("freeType") = "限额计费" Or e.Row("freeType") = "阶梯计费" Then

                        e.Graphics.FillRectangle(Brushes.Gold, e.X + 1, e.Y + 1, e.Width - 1, e.Height - 1)
                    Else
                        e.Graphics.FillRectangle(Brushes.Bisque, e.X + 1, e.Y + 1, e.Width - 1, e.Height - 1)
                    End If
                Else
                    '非免费
                    e.Graphics.FillRectangle(Brushes.LimeGreen, e.X + 1, e.Y + 1, e.Width - 1, e.Height - 1)
                End If

        End Select

        e.EndDraw()
    End Sub

    '表格控件上的任何一个菜单显示时事件
    ' 重要说明：
    '   所有代码可以从文件 -- 导出菜单导出到文件，然后编辑完成后从文件--导入文件导入回来
    '   模块级变量不会被导入文件语句所覆盖
    '   导入时如果有语法错误，代码操作会取消

    Public Sub BeforeShowContextMenu(e As BeforeShowContextMenuEventArgs)
        ' Cancelling here stops every context menu of the grid from showing.
        e.Cancel = True

        Return
    End Sub

    '编辑完成后事件
    ' 重要说明：
    '   所有代码可以从文件 -- 导出菜单导出到文件，然后编辑完成后从文件--导入文件导入回来
    '   模块级变量不会被导入文件语句所覆盖
    '   导入时如果有语法错误，代码操作会取消

    Public Sub AfterEdit(e As RowColEventArgs)

    End Sub

    '数据列值发生变化前事件
    ' 重要说明：
    '   所有代码可以从文件 -- 导出菜单导出到文件，然后编辑完成后从文件--导入文件导入回来
    '   模块级变量不会被导入文件语句所覆盖
    '   导入时如果有语法错误，代码操作会取消

    Public Sub DataColChanging(e As DataColEventArgs)
        Select Case e.DataCol.Name
            Case "freeType"
                ' A row of dashes is rejected by restoring the old value, so picking it leaves
                ' freeType unchanged.
                If e.NewValue = "--------" Then

                    e.NewValue = e.OldValue

                End If
            Case "OKfree"
                ' When the source row's IndSetting is "1", the copy skips rows with IndSetting 1,
                ' so rooms set up one by one keep their own value.
                If e.DataRow("IndSetting") = "1" Then
                    e.DataTable.ReplaceFor(e.DataCol.Name, e.NewValue, "lfID = " & e.DataRow("roomID") & "and senID = " & e.DataRow("senID") & "and IndSetting = 0 ")
                Else
                    e.DataTable.ReplaceFor(e.DataCol.Name, e.NewValue, "lfID = " & e.DataRow("roomID") & "and senID = " & e.DataRow("senID"))
                End If

        End Select

    End Sub

    Public Sub DataColChanged(e As DataColEventArgs)
        ' Template rows (lfID = 0) push their changes to the rooms; of a room's row only the
        ' IndSetting change goes on, to mark the template.
        If e.DataRow("lfID") = 0 Or e.DataCol.Name = "IndSetting" Then

            Select Case e.DataCol.Name

                ' For example, a template with roomID 5 and senID 3 whose Price becomes 10 writes
                ' 10 into every row with lfID 5 and senID 3, except rows set up one by one when
                ' the template is flagged.
                Case "selected", "freeName", "Price", "senior", "freeType", "Unit", "OKfree", "Formula", "ybName", "chargeCycle", "sortID"
                    If e.DataRow("IndSetting") = "1" Then
                        e.DataTable.ReplaceFor(e.DataCol.Name, e.NewValue, "lfID = " & e.DataRow("roomID") & "and senID = " & e.DataRow("senID") & "and IndSetting = 0 ")
                    Else
                        e.DataTable.ReplaceFor(e.DataCol.Name, e.NewValue, "lfID = " & e.DataRow("roomID") & "and senID = " & e.DataRow("senID"))
                    End If

                Case "IndSetting"
                    ' A room row's flag is mirrored onto the templates with the same senID.
                    If e.DataRow("lfID") <> 0 Then

                        If e.DataRow("IndSetting") = "1" Then

                            e.DataTable.ReplaceFor(e.DataCol.Name, 1, "lfID = 0 and  senID = " & e.DataRow("senID"))
                        Else
                            ' The templates are cleared only when no other room row with that
                            ' senID still has IndSetting = 1.
                            If e.DataTable.Find("IndSetting = 1 and lfID <> 0 and senID = " & e.DataRow("senID"), "", 0) Is Nothing Then

                                e.DataTable.ReplaceFor(e.DataCol.Name, 0, "lfID = 0 and  senID = " & e.DataRow("senID"))
                            End If

                        End If

                    End If

            End Select
        End If
    End Sub

#End Region

End Module
