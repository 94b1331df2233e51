Imports Foxtable

Module  UserCode
      Public Sub PrepareEdit(ByVal e As Foxtable.RowColEventArgs)
' Both fields get the same total of all fee item subtotals.
OO_00oOO.Tables("收费管理_tfzongjiTab").Current("Receivable")= OO_00oOO.Tables("收费管理_tfTable").Compute("sum(xiaoji)")
OO_00oOO.Tables("收费管理_tfzongjiTab").Current("paid")= OO_00oOO.Tables("收费管理_tfTable").Compute("sum(xiaoji)")
End Sub
End Module
