' These handlers fill a charge-remark drop-down, format a deposit cell and clear the remark
' fields. When the form opens, 收费备注_Table1 is limited to rows with paraType '收费备注' and the
' drop-down box takes focus. When the drop-down closes with a selection, the current row's
' paraName goes into the box and its paraValue goes into Text_sfbz on 收费管理.
Imports Foxtable
Imports Foxtable.Design

Partial Public Module UserCode
    Sub AOikjLZgfMHODnEdh(ByVal e As Foxtable.FormattingEventArgs)
        Dim table As Foxtable.Table, dr As Foxtable.DataRow
        table = Tables("CostSetting")
        dr = table.DataTable.Find("roomID = " & Tables("fangwuTable").Current("ID") & "and freeName = '押金'")
        If dr Is Nothing Then
            Exit Sub
        End If
        e.Text = dr.Item("Price")
    End Sub
    Sub Aw9OMIwGuc7bXsZIC(ByVal e As Foxtable.FormEventArgs)
        Dim Table As Foxtable.Table
        Table = Tables("收费备注_Table1")
        Table.Filter = "paraType = '收费备注'"
        Table.SetColVisibleWidth("paraName|100|paraValue|300")
        Table.ExtendLastCol = True
        Table = Nothing
        e.Form.DropDownBox.Select()
    End Sub
    Sub AEmSs2npomCF8QhZC(ByVal e As Foxtable.DropDownClosedEventArgs)
        If e.Selected Then
            Dim Table As Foxtable.Table
            Table = Tables("收费备注_Table1")
            If Table.Current IsNot Nothing Then
                e.Form.DropDownBox.Value = Table.Current("paraName")
                Forms("收费管理").Controls("Text_sfbz").Value = Table.Current("paraValue")
            End If
            ' The value is committed through the drop table's editor when one is attached;
            ' otherwise the box writes its own value.
            If e.Form.DropTable IsNot Nothing Then
                e.Form.DropTable.FinishEditing()
            Else
                e.Form.DropDownBox.WriteValue()
            End If
        End If
    End Sub
    Sub ATbWQiUfrR2Aapi6W(ByVal e As Foxtable.ControlEventArgs)
        e.Form.Controls("Text_sfbz").Text = ""
        e.Form.Controls("DropBox1").Text = ""
    End Sub
End Module
