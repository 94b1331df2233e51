' Event handlers that limit which grid cells can be edited, hide the cell context menu, strip
' dashes from one value before it is stored, and set row height in one table; Option Compare Text
' makes the string comparisons case-insensitive.
Option Compare Text
Imports System
Imports Foxtable

Public Module UserCode

    Public Sub PrepareEdit(ByVal e As RowColEventArgs)    '准备编辑,询问用户是否进行编辑时,产生本事件
        ' Tables named "parameter" keep their default edit permission; other tables can be edited
        ' only in paraValue or paraValue2.
        If e.Table.Name = "parameter" Then Exit Sub
        Select Case e.Col.Name
            Case "paraValue"
                ' In each row exactly one value column is editable, chosen by whether paraName is
                ' 打印纸.
                If e.Row("paraName") <> "打印纸" Then
                    e.Cancel = False
                Else
                    e.Cancel = True
                End If
                '打印纸
            Case "paraValue2"
                If e.Row("paraName") = "打印纸" Then
                    e.Cancel = False
                Else
                    e.Cancel = True
                End If
                '打印纸
            Case Else
                e.Cancel = True
        End Select
    End Sub


    Public Sub BeforeShowContextMenu(ByVal e As BeforeShowContextMenuEventArgs)   '在用户的鼠标右键单击某个单元时,打开单元格快捷菜单时,发生本事件

        e.Cancel = True


    End Sub


    Public Sub DataColChanging(ByVal e As DataColEventArgs)    '如果单元的值发生改变,交换数据时,产生本事件

        Dim str As String

        If e.DataCol.Name = "paraValue" Then
            If e.DataRow("paraName") = "房屋用途" Then
                str = e.NewValue
                ' Trim removes only leading and trailing dashes, so "-住宅-" becomes "住宅" and inner
                ' dashes stay.
                e.NewValue = str.Trim("-")
            End If
        End If




    End Sub

    Public Sub BeforeDrawRow(ByVal e As DrawRowEventArgs)     ' 在画某行时,发生本事件
        If e.Table.Name = "收费备注_Table1" Then
            e.Height = 300
        End If

    End Sub


End Module
