' Handles cell clicks on a fee-item table whose rows hold a fee name, price, unit, type, formula
' and a confirmation flag. Clicking OKfree checks that the row is complete and confirms it.
' Ctrl+double-click clears a confirmed row. Confirming a tiered or capped type writes "设置" into
' senior, and only then does a click on senior open the advanced settings tab. That tab is filled
' from the Formula string, whose layout depends on the fee type. Option Compare Text makes the =
' and <> string tests below compare as text.
Option Compare Text
Imports Foxtable
Imports Foxtable.Entity
Imports Foxtable.Win32API
Imports Foxtable.Web
Imports Foxtable.WinForm
Imports System.Data.SqlClient
Public Module UserCode

    '双击单元格时发生
    Public Sub DoubleClick(ByVal e As Foxtable.RowColEventArgs)
        ' Clearing needs Ctrl held and a row already confirmed, because a plain click on a
        ' confirmed OKfree cell does nothing.
        If ModifierKey = Keys.Control Then
            If e.Row("OKfree") = True Then
                Dim d As DialogResult = MessageBox.Show("您确认重置该收费项目吗??", "提示", MessageBoxButtons.YesNo, MessageBoxIcon.Question)
                If d = DialogResult.Yes Then
                    ' The defaults here match the cancel branch in Click, so a row returns to the
                    ' same state whichever way it is reset.
                    e.Row("selected") = False
                    e.Row("OKfree") = False
                    e.Row("freeName") = "请选择"
                    e.Row("Price") = 0
                    e.Row("Unit") = "请选择"
                    e.Row("freeType") = "请选择"
                    e.Row("ybName") = Nothing
                    e.Row("Formula") = Nothing
                    e.Row("senior") = Nothing
                    e.Row("chargeCycle") = 1
                End If
            End If
        End If
    End Sub


    '单击单元格时发生
    Public Sub Click(ByVal e As Foxtable.RowColEventArgs)
        Dim coln As String = e.Col.Name
        Select Case coln
            Case "OKfree"
                ' Only unconfirmed rows react, so the confirmation dialog cannot run twice on the
                ' same row.
                If e.Row("OKfree") = False Then
                    ' All three fields must differ from the "请选择" placeholder, and the price is
                    ' not checked. Because And is used, every comparison is evaluated.
                    If e.Row("freeName") <> "请选择" And e.Row("freeType") <> "请选择" And e.Row("Unit") <> "请选择" Then
                        Dim cs As String = New String("-"c, 36)

                        ' Builds a summary for the dialog where each field sits between 36-dash
                        ' rules.
                        Dim express As String = vbCrLf & cs & vbCrLf & "名称 :  " _
                           & e.Row("freeName") & vbCrLf & cs & vbCrLf _
                           & "价格 :  " & e.Row("Price") & " " & e.Row("Unit") & vbCrLf & cs _
                           & vbCrLf & "类型 :  " & e.Row("freeType") & vbCrLf & cs & vbCrLf
                        Dim d As DialogResult = MessageBox.Show("您设置了费用:" + express + "确认保存?", "提示", MessageBoxButtons.YesNo, MessageBoxIcon.Question)
                        If d = DialogResult.Yes Then
                            ' Only the tiered and capped types get senior set, and a click on
                            ' senior opens the editor only for that marker.
                            If e.Row("freeType") = "阶梯计费" Or e.Row("freeType") = "限额计费" Then
                                e.Row("senior") = "设置"
                            End If
                            e.Row("OKfree") = True
                            e.Row("selected") = True
                        Else
                            ' Declining the dialog wipes the row back to its defaults instead of
                            ' leaving the entries unconfirmed.
                            e.Row("selected") = False
                            e.Row("OKfree") = False
                            e.Row("freeName") = "请选择"
                            e.Row("Price") = 0
                            e.Row("Unit") = "请选择"
                            e.Row("freeType") = "请选择"
                            e.Row("ybName") = Nothing
                            e.Row("Formula") = Nothing
                            e.Row("senior") = Nothing
                            e.Row("chargeCycle") = 1
                        End If
                    Else
                        MessageBox.Show("您的费用项目未设置完整,请先设置完整!")
                    End If

                End If

            Case "senior"
                If e.Row("senior") = "设置" Then
                    Dim tabCtl As Foxtable.WinForm.TabControl = Forms("基础设置").Controls("Tab_FreeSR")
                    tabCtl.Visible = True
                    ' The fee type comes from the table's current row, while every other value
                    ' comes from e.Row.
                    Dim ft As Object = e.Table.Current("freeType")
                    If ft = "限额计费" Then
                        Forms("基础设置").Controls("大于的计算").Text = "按照: " & _
                              e.Row("Price") & e.Row("Unit") & " 计算费用"

                        Dim dw As String = e.Row("Unit")
                        ' Keeps the segment after the first "/" of the unit, so a unit "A/B" shows
                        ' "B".
                        Forms("基础设置").Controls("限额单位").Text = dw.Split("/"c)(1)

                        Dim ff As Foxtable.WinForm.TextBox = Forms("基础设置").Controls("Txt_Less")
                        Dim fg As Foxtable.WinForm.TextBox = Forms("基础设置").Controls("Txt_limit")
                        Dim fm As String = e.Row("Formula")
                        ' The capped formula is stored as "lower|limit", so "100|500" puts 100 in
                        ' Txt_Less and 500 in Txt_limit. If there is no "|", both boxes are
                        ' cleared.
                        If fm.Contains("|") Then
                            ff.Value = fm.Split("|"c)(0)
                            fg.Value = fm.Split("|"c)(1)
                        Else
                            ff.Value = Nothing
                            fg.Value = Nothing
                        End If
                        tabCtl.SelectedIndex = 1
                    ElseIf ft = "阶梯计费" Then
                        ' The tier grid is rebuilt on every click: its schema is redefined, it is
                        ' rebound, and its rows are cleared before the three tier rows are added.
                        Dim jt As New Foxtable.DataTableBuilder("阶梯设置")
                        With jt
                            .AddDef("阶梯", GetType(String))
                            .AddDef("大于或等于", GetType(String))
                            .AddDef("小于", GetType(String))
                            .AddDef("单价", GetType(Single))
                            .AddDef("单位", GetType(String))
                        End With
                        With Tables("基础设置_jtTable")
                            .DataSource = jt.BuildDataSource
                            .AllowEdit = True
                            .ExtendLastCol = True
                            .AllowResizeColumn = False

                            .SetColVisibleWidth("阶梯|100|大于或等于|85|小于|85|单价|85|单位|50")
                            For Each column As Col In .Cols
                                column.TextAlign = 2
                            Next
                            .DataTable.DeleteFor("")
                            For i As Integer = 1 To 3
                                Dim r As Row = .AddNew
                                r("阶梯") = "阶梯 " + CType(i, String)
                                r("单位") = e.Row("Unit")
                            Next
                            ' The first tier always starts at 0 and the third is open-ended with
                            ' "以上" as its upper bound. These defaults can be overwritten by the
                            ' stored formula.
                            .Rows(0)(1) = 0
                            .Rows(2)(2) = "以上"
                            Dim strFormula As String = e.Row("Formula")
                            ' The tiered formula holds one "|"-separated segment per grid row,
                            ' each as "from-to-price". For example, "0-10-1.5|10-20-1.2|20-以上-1"
                            ' fills row 0 with 0, 10 and 1.5. The loop reads as many segments as
                            ' there are rows, three here, and three "-" parts from each segment.
                            If strFormula.Contains("|") Then
                                For rowIndex As Integer = 0 To .Rows.Count - 1
                                    Dim segment As String = strFormula.Split("|"c)(rowIndex)
                                    For i As Integer = 1 To 3
                                        .Rows(rowIndex)(i) = segment.Split("-"c)(i - 1)
                                    Next
                                Next
                            End If
                        End With
                        ' Tab 2 is the tier editor and tab 1 is the cap editor, chosen by the fee
                        ' type.
                        tabCtl.SelectedIndex = 2
                    End If
                End If
        End Select
    End Sub
End Module
