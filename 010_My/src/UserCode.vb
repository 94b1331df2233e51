' Closes the 收费备注 form's drop-down box on a double-click, or when Enter is pressed; other keys
' leave it open.
Imports Foxtable
Imports System.Windows.Forms

Public Module UserCode

    Public Sub DoubleClick(ByVal e As RowColEventArgs)
        Forms("收费备注").DropDownBox.CloseDropdown()
    End Sub


    Public Sub KeyDown(ByVal e As Foxtable.KeyEventArgs)
        If e.KeyCode = Keys.Enter Then
            Forms("收费备注").DropDownBox.CloseDropdown()
        End If
    End Sub

End Module
