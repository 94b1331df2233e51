' Handles events for tables that carry a "确认进账" confirmation column. Before that column changes,
' the new value is copied into Houston on ChargeDetails and Waterfee rows with the same 流水号
' serial, and both tables are saved. After the change, the audit table is redrawn. Cell painting
' shows the confirmation state. Double-click opens a form, and the context menu is suppressed.
Option Compare Text
Imports System
Imports System.Data
Imports System.Drawing
Imports System.Drawing.Drawing2D
Imports System.Windows.Forms
Imports Foxtable
Imports Foxtable.Entity
Imports 优服房屋出租管理系统v10.Public

Public Module UserCode

#Region "表事件"

    Public Sub DataColChanging(ByVal e As Foxtable.DataColEventArgs)
        If e.DataCol.Name = "确认进账" Then
            ' Quotes in the serial are doubled so the filter literal stays valid, e.g. O'1 becomes
            ' 'O''1'.
            DataTables("ChargeDetails").ReplaceFor("Houston", e.NewValue, "Serial = '" & Convert.ToString(e.DataRow("流水号")).Replace("'", "''") & "'")
            DataTables("Waterfee").ReplaceFor("Houston", e.NewValue, "Serial = '" & Convert.ToString(e.DataRow("流水号")).Replace("'", "''") & "'")
            DataTables("Waterfee").Save()
            DataTables("ChargeDetails").Save()
        End If
    End Sub

    Public Sub DataColChanged(ByVal e As Foxtable.DataColEventArgs)
        Select Case e.DataCol.Name
            Case "确认进账"
                With Tables("财务中心_Table_shenhe")
                    .StopRedraw()
                    .Refresh()
                    .ResumeRedraw()
                End With
        End Select
    End Sub

#End Region

    Public Sub DrawCell(ByVal e As Foxtable.DrawCellEventArgs)
        ' Each cell is first tinted by confirmation, then refund cells are overpainted red.
        If e.Row("确认进账") = True Then
            e.Graphics.FillRectangle(Brushes.Wheat, e.X, e.Y, e.Width - 1, e.Height - 1)
        Else
            e.Graphics.FillRectangle(Brushes.LimeGreen, e.X, e.Y, e.Width - 1, e.Height - 1)
        End If

        If e.Col.Name = "记账类型" And e.Row("记账类型") = "退费" Then
            e.Graphics.FillRectangle(Brushes.Red, e.X, e.Y, e.Width - 1, e.Height - 1)
        End If
    End Sub


    Public Sub DoubleClick(ByVal e As RowColEventArgs)
        Forms("审核明细").Open(Integer.MaxValue, Integer.MaxValue)
    End Sub


    Public Sub BeforeShowContextMenu(ByVal e As BeforeShowContextMenuEventArgs)
        e.Cancel = True
    End Sub

End Module
