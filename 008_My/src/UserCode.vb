' Event handlers for Foxtable grids that decide which cells may be edited and push edits down to
' linked rows. Option Compare Text makes the string comparisons here ignore case, so table names
' such as "收费管理_txTable" match either way. Rows with fuID 0 act as parents, and the reminder mode
' picks which date column the grid shows.
Option Compare Text
Imports System.Drawing.Imaging
Imports System.Windows.Forms
Imports Foxtable
Imports Foxtable.WinForm
Imports Foxtable.Font
Imports System.Net.Mail

Public Module UserCode


    Public Sub PrepareEdit(e As RowColEventArgs)
        Select Case e.Table.Name
            Case "基础设置_TxTable", "收费管理_txTable"
                If e.Col.Name = "fwName" Then
                    e.Cancel = True
                End If


            Case "基础设置_TablePigai"
                Dim cobpigai As Foxtable.WinForm.ComboBox = Forms("基础设置").Controls("CombPigai")
                ' fwName stays editable here only while the CombPigai selector reads "房间名字".
                If cobpigai.Value <> "房间名字" And e.Col.Name = "fwName" Then
                    e.Cancel = True
                End If


        End Select
    End Sub

    Public Sub BeforeShowContextMenu(e As BeforeShowContextMenuEventArgs)
        e.Cancel = True
    End Sub

    Public Sub AfterEdit(e As RowColEventArgs)
        If e.Row("fuID") = 0 Then
            Select Case e.Col.Name
                Case "housingType", "chargeCycle", "remindDate", "fwArea", "roompic", "tiqianDay", "reminderMode", "IsCheck"
                    ' Copies the new value to each row whose louID equals this row's ID and
                    ' IndSetting is 0, so rows with individual settings keep their own values.
                    e.Table.DataTable.ReplaceFor(e.Col.Name, e.Row(e.Col.Name), "louID = " & e.Row("ID") & "and IndSetting = 0")
                    If e.Col.Name = "reminderMode" Then
                        If e.Row("reminderMode") = "按自然月提醒" Then
                            ' Natural-month reminders show remindDate, while lease-month reminders
                            ' show tiqianDay instead.
                            e.Table.SetColVisibleWidth("fwName|100|reminderMode|120|remindDate|100|IsCheck|100|IndSetting|60")
                        ElseIf e.Row("reminderMode") = "按租赁月提醒" Then
                            e.Table.SetColVisibleWidth("fwName|100|reminderMode|120|tiqianDay|100|IsCheck|100|IndSetting|60")
                        End If
                    End If
            End Select
        End If
    End Sub

    Public Sub DataRowAdded(e As DataRowEventArgs)
        e.DataRow("addPeople") = User.Name
    End Sub

    Public Sub Click(e As RowColEventArgs)
        Select Case e.Col.Name
            Case "fwName", "fwArea"
                ' Opens the cell editor as soon as a cell in either of these two columns is
                ' clicked.
                e.Table.StartEditing()
        End Select
    End Sub

End Module
