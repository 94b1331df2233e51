' Handles grid events for a charging table. It blocks edits to the name, price and unit columns
' and tints cells, showing rows whose xiaoji is zero in red. After each edit attempt or filter, it
' writes the sum of xiaoji into Receivable and paid on the totals table's current row. Context
' menus are suppressed.
Option Compare Text
Imports System.Drawing
Imports Foxtable
Imports Foxtable.Util
Imports Foxtable.Database
Imports Foxtable.Query
Imports Foxtable.Templet

Public Module UserCode   
  Public Sub PrepareEdit(ByVal e As Foxtable.RowColEventArgs)  

	Select Case e.Table.Name
		Case "收费管理_ChTable"		
			Select Case e.Col.Name
				Case "freeName","Price" 
				Case "Unit" 
				Case Else
					' Other columns jump past the cancel, so they stay editable but still refresh
					' the totals.
					GoTo Here
			End Select
			e.Cancel=true
Here:
			' Runs for every column of this table, including cancelled edits, and paid is always
			' set equal to Receivable.
			Tables("收费管理_sfzongjiTab").Current("Receivable") = Tables("收费管理_ChTable").Compute("sum(xiaoji)")
			Tables("收费管理_sfzongjiTab").Current("paid") = Tables("收费管理_ChTable").Compute("sum(xiaoji)")
	End Select

  End Sub

	Public Sub DrawCell(ByVal e As Foxtable.DrawCellEventArgs)
		Select Case e.Table.Name
			Case "收费管理_ChTable"	
			 	 e.Graphics.FillRectangle(Brushes.Ivory, e.X + 1, e.Y + 1, e.Width - 1, e.Height - 1)	
			 	 If e.Col.Name="xiaoji" Or e.Col.Name="select" Or e.Col.Name="shuliang" Then			  
				   e.Graphics.FillRectangle(Brushes.MintCream, e.X + 1, e.Y + 1, e.Width - 1, e.Height - 1)
				   ' These fills paint over the ivory base, so only the three listed columns turn
				   ' red when xiaoji is zero.
				   If e.Row("xiaoji")=0 Then	
				     e.Graphics.FillRectangle(Brushes.Red, e.X + 1, e.Y + 1, e.Width - 1, e.Height - 1)
				   End If
				 End If
		End Select
	End Sub
 Public Sub AfterFilter(ByVal e As Foxtable.FilterEventArgs)
    ' Skips the update when the totals table has no current row.
    If Tables("收费管理_sfzongjiTab").Current IsNot Nothing Then
      Tables("收费管理_sfzongjiTab").Current("Receivable") = Tables("收费管理_ChTable").Compute("sum(xiaoji)")
      Tables("收费管理_sfzongjiTab").Current("paid") = Tables("收费管理_ChTable").Compute("sum(xiaoji)")
    End If
  End Sub
  Public Sub BeforeShowContextMenu(ByVal e As Foxtable.BeforeShowContextMenuEventArgs)
    ' No table name is checked, so context menus are cancelled for every table.
    e.Cancel = True
  End Sub
End Module
