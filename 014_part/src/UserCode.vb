Option Compare Text
Imports System.Drawing
Imports Foxtable
Imports Foxtable.Entity
Imports Foxtable.Command
Imports Foxtable.WinForm

''' <summary>
''' Limits grid editing to the paid, payDate and payment columns and paints those columns green over
''' a wheat background so they stand out. When payDate changes, it clicks the btn_sx button on the
''' open 收费管理 form. PrepareEdit and DrawCell list the same columns, so both must change together.
''' </summary>
Public Module UserCode

    Public Sub PrepareEdit(ByVal e As RowColEventArgs)
        '注意：本事件在表格控件中编辑单元格前触发
        '设置e.Cancel=True取消编辑
        e.Cancel = True

        Select Case e.Col.Name

            Case "paid", "payDate"
                e.Cancel = False

            Case "payment"
                e.Cancel = False
        End Select
    End Sub

    Public Sub DrawCell(ByVal e As DrawCellEventArgs)
        '可编辑的列以绿色显示
        e.Graphics.FillRectangle(Brushes.Wheat, e.X, e.Y, e.Width - 1, e.Height - 1)

        Select Case e.Col.Name

            Case "paid", "payDate"
                e.Graphics.FillRectangle(Brushes.LimeGreen, e.X, e.Y, e.Width - 1, e.Height - 1)

            Case "payment"
                e.Graphics.FillRectangle(Brushes.LimeGreen, e.X, e.Y, e.Width - 1, e.Height - 1)
        End Select

    End Sub

    Public Sub DataColChanged(ByVal e As DataColEventArgs)
        '此代码使在缴费日期修改后自动刷新收费管理界面；
        '此代码注意必须要保证收费管理中的“确定”按钮的名称为“btn_sx”
        '注意：本事件在DataTable某列的值改变后发生
        Dim btn As Button
        Select Case e.DataCol.Name
            Case "payDate"
                ' The click is made only while the form is open.
                If Forms("收费管理").Opened Then
                    btn = Forms("收费管理").Controls("btn_sx")
                    ' Only payDate changes trigger this refresh; edits to payment or paid leave
                    ' the form as it is.
                    btn.PerformClick()
                End If

        End Select
    End Sub

End Module
