' Event handlers for a meter-reading grid that lock or colour cells, copy the first row's date to
' the other rows and recompute usage when a reading changes. PrepareEdit and DrawCell both read
' the same status list box on the form, so the cells that can be edited and their colours stay in
' step. Option Compare Text makes the string tests below compare as text.
Option Compare Text

Imports System.Drawing
Imports Foxtable

Public Module UserCode

    Public Sub PrepareEdit(ByVal e As Foxtable.RowColEventArgs)

        '此事件代码在编辑单元格之前发生。通过设置e.Cancel为True可以取消此事件

        '================================================================================
        '不想改变的时候
        '================================================================================
        Dim wsm As Foxtable.WinForm.ListBox

        Select Case e.Table.Name

            Case "水电抄表_chaobiaoTable"
                ' The status list box acts as a shared switch: its value decides whether the
                ' reading and date cells accept input.
                wsm = Forms("水电抄表").Controls("ch_抄表状态")
                Select Case e.Col.Name
                    Case "roomName", "ybName", "preDushu", "yongliang"
                        e.Cancel = True
                    Case "dushu", "riqi"
                        ' Once the month is marked as read, the reading and date cells are locked;
                        ' the other columns stay editable.
                        If wsm.Value = "本月已抄表" Then e.Cancel = True
                End Select
        End Select

        '如果e.Cancel = True，则不再触发DoubleClick和Click事件
    End Sub





    Public Sub DrawCell(ByVal e As Foxtable.DrawCellEventArgs)
        Dim wsm As Foxtable.WinForm.ListBox
        Select Case e.Table.Name

            Case "水电抄表_chaobiaoTable"
                wsm = Forms("水电抄表").Controls("ch_抄表状态")
                Select Case e.Col.Name
                    Case "dushu"
                        If e.Text = "" Then
                            ' Empty readings are filled green to mark the rows still to be
                            ' entered, and filled readings are painted Azure.
                            e.Graphics.FillRectangle(Brushes.LimeGreen, e.X, e.Y, e.Width - 2, e.Height - 2)
                        Else
                            e.Graphics.FillRectangle(Brushes.Azure, e.X, e.Y, e.Width - 2, e.Height - 2)
                        End If
                        '只有登记水表度数的时候才能编录入，其他时候不能录入时把颜色涂成黄色
                        If wsm.Value = "本月已抄表" Then
                            ' This fill is painted last, so it covers the green or Azure fill
                            ' whenever the month is already read.
                            e.Graphics.FillRectangle(Brushes.Wheat, e.X, e.Y, e.Width - 2, e.Height - 2)
                        End If
                    Case "roomName", "ybName", "preDushu", "yongliang"
                        e.Graphics.FillRectangle(Brushes.Wheat, e.X, e.Y, e.Width - 2, e.Height - 2)
                    Case "gl"
                        e.Graphics.FillRectangle(Brushes.LimeGreen, e.X, e.Y, e.Width - 2, e.Height - 2)
                    Case "riqi"
                        ' Only the first row's date is shown as editable, because AfterEdit copies
                        ' that row's date to the other rows.
                        If e.Row.Index = 0 And wsm.Value = "本月未抄表" Then
                            e.Graphics.FillRectangle(Brushes.LimeGreen, e.X, e.Y, e.Width - 2, e.Height - 2)
                        Else
                            e.Graphics.FillRectangle(Brushes.Wheat, e.X, e.Y, e.Width - 2, e.Height - 2)
                        End If
                End Select
        End Select
    End Sub

    Public Sub Click(ByVal e As RowColEventArgs)

        Select Case e.Col.Name
            Case "dushu"
                ' Clicking a reading cell enters edit mode at once, but PrepareEdit can still
                ' cancel the edit.
                e.Table.StartEditing()
        End Select

    End Sub

    Public Sub AfterEdit(ByVal e As Foxtable.RowColEventArgs)

        Select Case e.Table.Name
            Case "水电抄表_chaobiaoTable"
                If e.Col.Name = "riqi" And e.Row.Index = 0 Then

                    ' The new date is written to every row whose roomID differs from the edited
                    ' row's. For example, setting row 0 (roomID 5) writes its date to every row
                    ' whose roomID is not 5.
                    e.Table.DataTable.ReplaceFor("riqi", e.Row("riqi"), "roomID <> " & e.Row("roomID"))

                End If


        End Select

    End Sub

    ' 要处理数据字段改变请使用 Table.ColChanging 事件
    Public Sub DataColChanging(ByVal e As Foxtable.DataColEventArgs)
        'Table.ColChanging事件代码。在更改数据行中某个字段的值时发生。通过设置e.Cancel属性可以取消更改

        Select Case e.DataCol.Name
            Case "dushu"
                ' NewValue is used because the column still holds the old value. For example, a
                ' new reading of 1250 with preDushu 1200 gives a usage of 50.
                e.DataRow("yongliang") = e.NewValue - e.DataRow("preDushu")
        End Select
    End Sub


    Public Sub BeforeShowContextMenu(ByVal e As Foxtable.BeforeShowContextMenuEventArgs)

        ' Cancelling here suppresses the right-click menu for every table, not just the meter
        ' table.
        e.Cancel = True
    End Sub

End Module
