' Handles form grid events: hides the context menu, fills each drawn cell with wheat, and on
' double-click copies the row's year and month into the query combos, moves to the third tab and
' clicks its query button.
Option Compare Text
Imports System
Imports Foxtable

Public Module UserCode
	Sub BeforeShowContextMenu(ByVal e As BeforeShowContextMenuEventArgs) '在这里可以添加视图的表格右键菜单
		'e.Items添加新的菜单项到集合中
		'e.Items.Clear清空集合后再添加
		'e.Cancel=True取消菜单的显示
		e.Cancel=True
	End Sub
	Sub DrawCell(ByVal e As DrawCellEventArgs)
		' One pixel less in width and height leaves each cell's right and bottom edge unpainted.
		e.Graphics.FillRectangle(Brushes.Wheat,e.X,e.Y,e.Width-1,e.Height-1)
	End Sub

	Sub DoubleClick(ByVal e As RowColEventArgs)

		Dim cmbdn As Foxtable.WinForm.ComboBox=e.Form.Controls("Comb_bynf")
		Dim cmbdy As Foxtable.WinForm.ComboBox=e.Form.Controls("Comb_byyf")
		Dim cmbl As Foxtable.WinForm.ComboBox=e.Form.Controls("Comb_bylf")
		Dim cmbal As Foxtable.WinForm.ComboBox=e.Form.Controls("Comb_anlf")
		Dim tabc As Foxtable.WinForm.TabControl=e.Form.Controls("TabControl1")


		' Option Compare Text makes this comparison ignore case.
		If cmbal.Value="全部楼房" Then
			MessageBox.Show("全部楼下条件下无法查询详情,请选择具体的楼房查询!","提示",MessageBoxButtons.OK,MessageBoxIcon.Error)
			e.Cancel=True
			Exit Sub
		Else
			cmbl.Value=cmbal.Value
			cmbdn.Value=e.Row("年份")
			' Month is zero-padded, e.g. 3 becomes "03".
			cmbdy.Value=Format(e.Row("月份"),"00")
			tabc.SelectedIndex=2

			Dim btn_bycx As Foxtable.WinForm.Button=e.Form.Controls("btn_本月查询")
			btn_bycx.PerformClick()
		End If

	End Sub
End Module
