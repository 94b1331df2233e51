' Event handlers for Foxtable tables that restrict grid editing, colour cells, suppress context
' menus and spread changes of the Houston flag. When Houston changes on a row, the new value is
' copied to every ChargeDetails row with the same Serial. If the stored value was False, a
' status-check button on 日常管理 is also clicked, both tables are saved and the beizhu control is
' disabled. Option Compare Text makes string comparisons, including the Select Case on table
' names, case-insensitive.
Option Compare Text

Imports Foxtable


Public Module UserCode
#Region "v10.states FoxScriptType.DataTable"

    Public Sub PrepareEdit(ByVal e As Foxtable.RowColEventArgs)
        Dim ss As String = e.Table.Name
        Select Case ss
            Case "房间管理_freeTable"
                e.Cancel = True
            Case "收费详情_sfzongjiTab"
                ' Every cell starts read-only; the payment columns are reopened only while the
                ' row's Houston is False.
                e.Cancel = True
                If e.Row.Item("Houston") = False Then
                    Select Case e.Col.Name
                        Case "paid", "payDate", "payment"
                            e.Cancel = False
                    End Select
                End If
        End Select
    End Sub

    Public Sub DrawCell(ByVal e As Foxtable.DrawCellEventArgs)
        Select Case e.Table.Name
            Case "收费管理_waterTab"
                Select Case e.Col.Name
                    Case "Serial", "Receivable", "Arrears"
                        ' The fill starts one pixel in from the cell's top-left corner, so that
                        ' edge of the cell stays uncovered.
                        e.Graphics.FillRectangle(Brushes.Bisque, e.X + 1, e.Y + 1, e.Width - 1, e.Height - 1) 'Bisque
                    Case "payment", "payDate", "paid"
                        e.Graphics.FillRectangle(Brushes.LimeGreen, e.X + 1, e.Y + 1, e.Width - 1, e.Height - 1)
                End Select
            Case "收费详情_sfzongjiTab"
                Select Case e.Col.Name
                    Case "Serial", "Receivable", "Arrears"
                        e.Graphics.FillRectangle(Brushes.Bisque, e.X + 1, e.Y + 1, e.Width - 1, e.Height - 1)
                    Case "payment", "payDate", "paid", "Houston"
                        e.Graphics.FillRectangle(Brushes.Bisque, e.X + 1, e.Y + 1, e.Width - 1, e.Height - 1)
                        ' Green is painted over the Bisque only while Houston is False, marking
                        ' the cells PrepareEdit leaves editable.
                        If e.Row.Item("Houston") = False Then
                            e.Graphics.FillRectangle(Brushes.LimeGreen, e.X + 1, e.Y + 1, e.Width - 1, e.Height - 1)
                        End If
                End Select
            Case "房间管理_freeTable"
                e.Graphics.FillRectangle(Brushes.Bisque, e.X + 1, e.Y + 1, e.Width - 1, e.Height - 1)
        End Select
    End Sub

    Public Sub BeforeShowContextMenu(ByVal e As Foxtable.BeforeShowContextMenuEventArgs)
        ' Cancels the context menu for every table, not just the named ones.
        e.Cancel = True
    End Sub

    Public Sub DataColChanging(ByVal e As Foxtable.DataColEventArgs)
        If e.DataCol.Name = "Houston" Then
            ' During Changing, Item still returns the stored value, while NewValue holds the
            ' incoming one.
            If e.DataRow.Item("Houston") = False Then
                DataTables("ChargeDetails").ReplaceFor("Houston", e.NewValue, "Serial = '" & e.DataRow.Item("Serial") & "'")
                If Forms("日常管理").Opened Then
                    Dim a As Foxtable.WinForm.Button = Forms("日常管理").Controls("Btn_状态检查")
                    a.PerformClick()
                End If
                e.DataRow.Save()
                DataTables("ChargeDetails").Save()
                If Forms("收费详情").Opened Then
                    Forms("收费详情").Controls("beizhu").Enabled = False
                End If
            Else
                DataTables("ChargeDetails").ReplaceFor("Houston", e.NewValue, "Serial = '" & e.DataRow.Item("Serial") & "'")
            End If
        End If
    End Sub
#End Region

    Public Sub DataRowAdding(ByVal e As Foxtable.DataRowEventArgs)

        If Forms("房间管理").Opened Then
            ' Needs a current row in both fangwuTable and RentManagement, because the filter reads
            ' an ID from each.
            Tables("房间管理_freeTable").Filter = "roomID = " & Tables("fangwuTable").Current.Item("ID") & " and rentID = " & Tables("RentManagement").Current.Item("ID")
        End If

    End Sub

End Module
