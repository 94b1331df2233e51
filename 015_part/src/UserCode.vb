' Only the 房间数量 column is editable: edits to other columns are cancelled, their cells are shaded
' wheat, and a click on 房间数量 starts editing right away; Option Compare Text makes these
' column-name checks case-insensitive.
Option Compare Text
Imports System.Drawing
Imports Foxtable

Public Module UserCode
    '****************录入表格事件****************
    Public Sub PrepareEdit(e As RowColEventArgs)
        '录入前事件,可以通过e.Cancel=True来取消录入
        If e.Col.Name <> "房间数量" Then e.Cancel = True
    End Sub

    '****************绘制单元格事件****************
    Public Sub DrawCell(e As DrawCellEventArgs)
        '绘制单元格事件
        If e.Col.Name <> "房间数量" Then e.Graphics.FillRectangle(Brushes.Wheat, e.X, e.Y, e.Width - 1, e.Height - 1)
    End Sub

    '****************单击事件****************
    Public Sub Click(e As RowColEventArgs)
        '单击事件
        If e.Col.Name = "房间数量" Then
            ' A single click is enough to open this column's editor.
            e.Table.StartEditing()
        End If
    End Sub

End Module
