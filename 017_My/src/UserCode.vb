' Sets Receivable and paid on the current 收费管理_tfzongjiTab row to the same total of xiaoji from
' 收费管理_tfTable.
Imports Foxtable

Module  UserCode
      Public Sub PrepareEdit(ByVal e As Foxtable.RowColEventArgs)
Tables("收费管理_tfzongjiTab").Current("Receivable")= Tables("收费管理_tfTable").Compute("sum(xiaoji)")
Tables("收费管理_tfzongjiTab").Current("paid")= Tables("收费管理_tfTable").Compute("sum(xiaoji)")
End Sub
End Module
