' Event handlers for two grid tables block editing of rows whose Houston value is "1" and of three
' fixed columns, shade cells to show that lock state, and suppress every context menu.
Option Compare Text
Imports System.Drawing
Imports Foxtable

Public Module UserCode

    Public Sub PrepareEdit(ByVal e As Foxtable.RowColEventArgs)
        Select Case e.Table.Name
            Case "收费详情_xqTable", "审核明细_Table1"
                ' Option Compare Text makes this comparison case-insensitive, and a locked row
                ' blocks every column before column names are checked.
                If e.Row("Houston") = "1" Then
                    e.Cancel = True
                Else
                    ' Columns not listed here keep the Cancel value the event arrived with.
                    Select Case e.Col.Name
                        Case "freeName", "price", "Houston"
                            e.Cancel = True
                        Case "shuliang", "xiaoji", "beizhu"
                            e.Cancel = False
                    End Select
                End If
        End Select
    End Sub

    Public Sub DrawCell(ByVal e As Foxtable.DrawCellEventArgs)
        Select Case e.Table.Name
            Case "收费详情_xqTable", "审核明细_Table1"
                If e.Row("Houston") = "1" Then
                    e.Graphics.FillRectangle(Brushes.Wheat, e.X, e.Y, e.Width - 1, e.Height - 1)
                Else
                    Select Case e.Col.Name
                        Case "freeName", "price", "Houston"
                            ' The +1 offset and -3 size leave a margin, so a 100-pixel-wide cell
                            ' gets a 97-pixel fill starting one pixel in.
                            e.Graphics.FillRectangle(Brushes.Bisque, e.X + 1, e.Y + 1, e.Width - 3, e.Height - 3)
                        Case "shuliang", "xiaoji", "beizhu"
                            e.Graphics.FillRectangle(Brushes.LimeGreen, e.X + 1, e.Y + 1, e.Width - 3, e.Height - 3)
                    End Select
                End If
        End Select
    End Sub

    Public Sub BeforeShowContextMenu(ByVal e As Foxtable.BeforeShowContextMenuEventArgs)
        ' Cancelled for every table, so no context menu appears.
        e.Cancel = True
    End Sub
End Module
