' Handles grid events: it suppresses context menus, tints cells of 临时收费_ChTable, and after
' filtering writes that table's xiaoji sum into the current Waterfee row. Option Compare Text
' makes the name checks case-insensitive.
Option Compare Text

Imports System.Drawing

Imports Foxtable

Public Module UserCode

    Public Sub BeforeShowContextMenu(ByVal e As BeforeShowContextMenuEventArgs)
        ' Cancelling here stops every context menu from showing.
        e.Cancel = True
    End Sub

    Public Sub PrepareEdit(ByVal e As RowColEventArgs)

    End Sub

    Public Sub DrawCell(ByVal e As DrawCellEventArgs)

        Select Case e.Table.Name
            Case "临时收费_ChTable"
                e.Graphics.FillRectangle(Brushes.Ivory, e.X + 1, e.Y + 1, e.Width - 1, e.Height - 1)
                If e.Col.Name = "xiaoji" Or e.Col.Name = "select" Then
                    ' This is drawn over the Ivory fill, so these two columns end up MintCream.
                    e.Graphics.FillRectangle(Brushes.MintCream, e.X + 1, e.Y + 1, e.Width - 1, e.Height - 1)
                End If

        End Select

    End Sub


    Public Sub AfterFilter(ByVal e As FilterEventArgs)

        ' Without a current row there is nowhere to write the sum, so nothing is done.
        If Not Tables("Waterfee").Current Is Nothing Then

            Tables("Waterfee").Current("Receivable") = Tables("临时收费_ChTable").Compute("sum(xiaoji)")
            ' Paid is set to the same sum as Receivable.
            Tables("Waterfee").Current("paid") = Tables("临时收费_ChTable").Compute("sum(xiaoji)")

        End If


    End Sub
End Module
