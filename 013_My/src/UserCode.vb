' Event handlers for a tiered price table: PrepareEdit locks every cell except 单价 and any 小于 cell
' not holding "以上", AfterEdit carries an edited 小于 into the next tier's 大于或等于, and DrawCell paints
' those editable cells white. Text comparison makes the string matches below case-insensitive.
Option Compare Text
Imports System.Drawing

Public Module UserCode

    Sub PrepareEdit(ByVal e As Foxtable.RowColEventArgs)
        '单元格是否可编辑，在这里通过设置e.Cancel为True或False来控制
        e.Cancel = True
        Select Case e.Col.Name
            Case "小于"
                If e.Row("小于") <> "以上" Then
                    e.Cancel = False
                End If
            Case "单价"
                e.Cancel = False
        End Select

    End Sub

    Sub AfterEdit(ByVal e As Foxtable.RowColEventArgs)
        Select Case e.Col.Name
            Case "小于"
                If e.Row("阶梯") = "阶梯 1" Then
                    ' Editing tier 1's upper bound to 100 sets the 大于或等于 of the row at index 1 to
                    ' 101.
                    e.Table.Rows(1)("大于或等于") = e.Row("小于") + 1
                End If
                If e.Row("阶梯") = "阶梯 2" Then
                    e.Table.Rows(2)("大于或等于") = e.Row("小于") + 1
                End If
        End Select
    End Sub


    Sub DrawCell(ByVal e As Foxtable.DrawCellEventArgs)
        ' Wheat marks locked cells; the white fills below must follow the same rules as
        ' PrepareEdit.
        e.Graphics.FillRectangle(Brushes.Wheat, e.X, e.Y, e.Width - 1, e.Height - 1)
        Select Case e.Col.Name
            Case "小于"
                If e.Row("小于") <> "以上" Then
                    e.Graphics.FillRectangle(Brushes.White, e.X, e.Y, e.Width - 1, e.Height - 1)
                End If
            Case "单价"
                e.Graphics.FillRectangle(Brushes.White, e.X, e.Y, e.Width - 1, e.Height - 1)
        End Select
    End Sub

End Module
