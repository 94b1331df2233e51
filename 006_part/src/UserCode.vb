' Draws and hovers month cells of a grid of meter readings: a numeric month cell is filled red
' when yibiao holds more than one reading for the row's freeID and roomID in that month of the
' year chosen in Comb_选年份, and hovering a filled cell lists that month's readings in a tooltip.
Option Compare Text

Imports System.Drawing

Public Module UserCode

#Region "工作簿代码"

#Region "自定义过程,可以让其他代码调用"

    ''' <summary>
    ''' Column names are used as month numbers and the combo value as the year, so both must convert
    ''' to integers.
    ''' </summary>
    Public Sub DrawCell(ByVal e As Foxtable.DrawCellEventArgs)
        e.Graphics.FillRectangle(Brushes.Wheat, e.X, e.Y, e.Width - 1, e.Height - 1)
        If e.Col.IsNumeric And IsNumeric(e.Col.Name) Then
            Dim comb As Foxtable.WinForm.ComboBox = e.Form.Controls("Comb_选年份")
            Dim List As New List(Of Foxtable.DataRow)
            Dim ym2 As DateTime = New DateTime(CInt(comb.SelectedValue), CInt(e.Col.Name), 1)
            ' For year 2024, column 2 the range is 1 Feb to 29 Feb.
            Dim ym1 As DateTime = New DateTime(CInt(comb.SelectedValue), CInt(e.Col.Name), DateTime.DaysInMonth(CInt(comb.SelectedValue), CInt(e.Col.Name)))
            List = DataTables("yibiao").Select("freeID = " & e.Row.Item("freeID") & " and roomID = " & e.Row.Item("roomID") & " and [addDate] >= #" & ym2 & "# And [addDate] <= #" & ym1 & "#")
            If List.Count > 1 Then
                e.Graphics.FillRectangle(Brushes.Red, e.X + 1, e.Y + 1, e.Width - 1, e.Height - 1)
            End If
        End If

    End Sub

#End Region

    Public Sub BeforeShowContextMenu(ByVal e As Foxtable.BeforeShowContextMenuEventArgs)

        ' Every context menu is suppressed.
        e.Cancel = True

    End Sub

    Public Sub MouseEnterCell(ByVal e As Foxtable.RowColEventArgs)

        e.Table.Select(e.Row.Index, e.Col.Index)
        If e.Col.IsNumeric And Not e.Row.IsNull(e.Col.Name) Then
            Dim t As Foxtable.DataTable = DataTables("yibiao")
            Dim rows As New List(Of Foxtable.DataRow)
            Dim tips As String
            Dim dt As Date
            ' Sorting by addDate then dushu gives the tooltip date order; only rows whose month
            ' equals the column name are kept.
            rows = t.Select("freeID = " & e.Row.Item("freeID") & "and roomID = " & e.Row.Item("roomID"), "addDate ,dushu")
            For Each dr As Foxtable.DataRow In rows
                dt = dr("addDate")
                If dt.Month = e.Col.Name Then
                    tips &= "   抄表日期: " & dr("addDate") & "   读数: " & dr("dushu") & "   " & dr("gl") & "  " & vbCrLf
                End If
            Next
            e.Table.ShowToolTip(tips, e.Row, e.Col, -1)

        End If
    End Sub

    ''' <summary>
    ''' 鼠标离开FreeViewTable中单元格时触发
    ''' </summary>
    Public Sub MouseLeaveCell(ByVal e As Foxtable.RowColEventArgs)
        e.Table.HideToolTip()
    End Sub

#End Region

End Module
