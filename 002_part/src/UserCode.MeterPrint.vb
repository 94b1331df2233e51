' These handlers print the meter-reading table for one building and format a deposit cell.
' Printing needs a building other than the placeholder. The title combines the parameter row whose
' paraCode is 'Heading' with the building name. The subtitle adds today's year and month and the
' Listyb value.
Option Compare Text
Imports Foxtable
Imports Foxtable.Design

Partial Public Module UserCode
    Sub ALMddQg23VJnh4jki(ByVal e As Foxtable.ControlEventArgs)
        Dim louCB As Foxtable.WinForm.ComboBox
        louCB = e.Form.Controls("cbloufang")
        If louCB.Value = "请选择楼房" Then
            MessageBox.Show("请选择您要打印表格的楼房!", "提示")
            Exit Sub
        End If
        Dim para As Foxtable.DataTable, pInfo As Foxtable.PrintInfo
        para = DataTables("parameter")
        pInfo = Tables("水电抄表_chaobiaoTable").PrintInfo
        ' Find must return a 'Heading' row, because its paraValue is read directly.
        pInfo.Title = para.Find("paraCode = 'Heading'").Item("paraValue") & " 【" & louCB.Value & "】"
        pInfo.SubTitle = Format(Date.Today, "yyyy年MM月  ") & e.Form.Controls("Listyb").Value & " 抄表记录"
        pInfo.PageFooter = "第[PageNo]页,共[PageCount]页"
        pInfo.PageFooterLine = True
        pInfo.PaperKind = System.Drawing.Printing.PaperKind.A4
        ' FitIntoPage scales the table onto A4 within the small margins set here.
        pInfo.FitIntoPage = True
        pInfo.RightMargin = 8
        pInfo.LeftMargin = 8
        pInfo.TopMargin = 10
        pInfo.BottomMargin = 10
        pInfo = Nothing
        Tables("水电抄表_chaobiaoTable").Print(True)
    End Sub
    Sub AdOfe5s4nJ7PB3UZ9(ByVal e As Foxtable.FormattingEventArgs)
        Dim table As Foxtable.Table, dr As Foxtable.DataRow
        table = Tables("CostSetting")
        dr = table.DataTable.Find("roomID = " & Tables("fangwuTable").Current("ID") & "and freeName = '押金'")
        If dr Is Nothing Then
            Exit Sub
        End If
        ' Unlike some deposit formatters, this one appends the Unit after the Price.
        e.Text = dr.Item("Price") & " " & dr.Item("Unit")
    End Sub
End Module
