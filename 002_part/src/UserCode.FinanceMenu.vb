' Event handlers for a finance form. A topic-link handler switches TabControl1 to the page tied to
' the clicked link. Before switching, it fills that page's combo boxes and date pickers with
' defaults, then updates the icons on every link. Smaller handlers show the current room's rent in
' a grid cell, filter the device table when its page is selected, set every "xuan" flag from a
' check box, close the form, and format dates. Option Compare Text makes the link-name tests
' case-insensitive.
Option Compare Text

Partial Public Module UserCode



    ''' <summary>
    ''' Each link name is tied to a fixed tab index from 0 to 8. Reordering the tab pages or
    ''' renaming a link breaks this mapping. An unmatched name leaves the tab unchanged, but the
    ''' icons below are still updated.
    ''' </summary>
    Sub Atp1z84CUk9NFmg9S(ByVal e As Foxtable.TopicLinkEventArgs)

        Dim TabControl1 As Foxtable.WinForm.TabControl = e.Form.Controls("TabControl1")
        Dim cboyear As Foxtable.WinForm.ComboBox = e.Form.Controls("Comb_zt")


        '统计图
        If (e.Link.Name = "统计图") Then
            Dim btn As Foxtable.WinForm.Button = e.Form.Controls("btn1_刷新")
            ' Clicking the refresh button runs its click handler, so the chart data is rebuilt
            ' before the page is shown.
            btn.PerformClick()
            TabControl1.SelectedIndex = 0


            '审核进账
        ElseIf (e.Link.Name = "审核进账") Then
            TabControl1.SelectedIndex = 1


            '本月的
        ElseIf (e.Link.Name = "本月") Then

            Dim cbolf As Foxtable.WinForm.ComboBox = e.Form.Controls("Comb_bylf")
            Dim cboy As Foxtable.WinForm.ComboBox = e.Form.Controls("Comb_bynf")
            Dim cbom As Foxtable.WinForm.ComboBox = e.Form.Controls("Comb_byyf")

            Dim c As String, i As Integer
            ' Builds "|1|2|...|12". The Trim on the next line removes the leading pipe, leaving
            ' the list of months 1 to 12.
            For i = 1 To 12
                c = c & "|" & i
            Next i
            cbom.ComboList = c.Trim("|")

            ' Setting SelectedIndex is skipped when the combo box is empty, because index 0 would
            ' not exist.
            If cbolf.Items.Count > 0 Then cbolf.SelectedIndex = 0
            cboy.Value = Today.Year
            cbom.Value = Today.Month
            TabControl1.SelectedIndex = 2


            '按年
        ElseIf (e.Link.Name = "按年") Then
            TabControl1.SelectedIndex = 3



            '押金
        ElseIf (e.Link.Name = "押金") Then

            TabControl1.SelectedIndex = 4


            '客户信息统计
        ElseIf (e.Link.Name = "客户信息统计") Then

            Dim cbolf As Foxtable.WinForm.ComboBox = e.Form.Controls("Comb_khlf")
            If cbolf.Items.Count > 0 Then cbolf.SelectedIndex = 0

            TabControl1.SelectedIndex = 5



            '时段
        ElseIf (e.Link.Name = "时段") Then

            Dim cbolf As Foxtable.WinForm.ComboBox = e.Form.Controls("Comb_sdlf")


            If cbolf.Items.Count > 0 Then cbolf.SelectedIndex = 0
            Dim dtsb As Foxtable.WinForm.DateTimePicker = e.Form.Controls("时段开始")
            Dim dtse As Foxtable.WinForm.DateTimePicker = e.Form.Controls("时段结束")

            ' The range runs from the first day of the current month to today. On the 15th, for
            ' example, it covers days 1 to 15.
            dtsb.Value = New Date(Today.Year, Today.Month, 1)
            dtse.Value = Today

            TabControl1.SelectedIndex = 6


            '按流水
        ElseIf (e.Link.Name = "按流水") Then

            Dim dtsb As Foxtable.WinForm.DateTimePicker = e.Form.Controls("流水时段开始")
            Dim dtse As Foxtable.WinForm.DateTimePicker = e.Form.Controls("流水时段结束")

            ' The range runs from January 1 of this year to today.
            dtsb.Value = New Date(Today.Year, 1, 1)
            dtse.Value = Today

            TabControl1.SelectedIndex = 7


            '房间流水
        ElseIf (e.Link.Name = "房间流水") Then

            Dim dtsb As Foxtable.WinForm.DateTimePicker = e.Form.Controls("房间流水开始")
            Dim dtse As Foxtable.WinForm.DateTimePicker = e.Form.Controls("房间流水结束")

            dtsb.Value = New Date(Today.Year, 1, 1)
            dtse.Value = Today

            TabControl1.SelectedIndex = 8

        End If

        ' The clicked link gets Accept.ico even when it is the chart or audit link, because that
        ' test comes first. The other links return to their own default icons.
        For Each tp As Foxtable.WinForm.TopicPage In e.Sender.Pages
            For Each tl As Foxtable.WinForm.TopicLink In tp.Links
                If tl.Name = e.Link.Name Then
                    tl.ImageFile = "Accept.ico"
                ElseIf tl.Name = "统计图" Then
                    tl.ImageFile = "Chart.ico"
                ElseIf tl.Name = "审核进账" Then
                    tl.ImageFile = "ProtectTables.ico"
                Else
                    tl.ImageFile = "1601.ico"
                End If
            Next
        Next

    End Sub
    Sub ArD4McjMonIz1cO2G(ByVal e As Foxtable.FormattingEventArgs)
        ' Looks up the first CostSetting row with the rent fee name for the current room in
        ' fangwuTable. If no row matches, the cell keeps its default text. For example, Price 1500
        ' and Unit 月 give "1500 月".
        Dim dr As Foxtable.DataRow = DataTables("CostSetting").Find("roomID = " & Tables("fangwuTable").Current("ID") & " and freeName = '租金'", "", 0)
        If Not dr Is Nothing Then
            e.Text = dr("Price") & " " & dr("Unit")
        End If
    End Sub
    Sub AqbsSaAxKPm8nWZNV(ByVal e As Foxtable.ControlEventArgs)
        If e.Sender.SelectedPage.Text = "设备管理" Then
            Dim table As Foxtable.Table = Tables("fangwuTable")

            Dim tb As Foxtable.Table = Tables("shebei")
            tb.ExtendLastCol = True
            ' With no current row, the filter keeps whatever value it had before.
            If table.Current IsNot Nothing Then tb.Filter = "roomID = " & table.Current("ID")

            Dim pic1 As Foxtable.WinForm.PictureViewer = e.Form.Controls("PicShebei")
            pic1.AddCommand.Visible = True
            pic1.DeleteCommand.Visible = True
            pic1.ClearCommand.Visible = False
            pic1.OpenCommand.Visible = False
            pic1.FullViewCommand.Visible = True
            pic1.ManagerCommand.Visible = False
            pic1.SaveAsCommand.Visible = False
            pic1.StretchCommand.Visible = False
            pic1.UpdateCommand.Visible = False
        End If
    End Sub
    Sub AlDMtz65QhBy6KYZa(ByVal e As Foxtable.ControlEventArgs)

        Dim tb As Foxtable.Table = Tables("水电抄表_chaobiaoTable")
        ' Both branches write the check box state into every row's "xuan" value. The caption then
        ' switches to offer the opposite action.
        If e.Sender.Checked = True Then
            tb.DataTable.ReplaceFor("xuan", e.Sender.Checked, "")
            e.Sender.Text = "全不选"
        Else
            tb.DataTable.ReplaceFor("xuan", e.Sender.Checked, "")
            e.Sender.Text = "全选"
        End If
    End Sub
    Sub AbOzQVe3HRDsTWPD5(ByVal e As Foxtable.ControlEventArgs)
        e.Form.Close()
    End Sub

    Sub ALYSTN4iWitKPOEzS(ByVal e As Foxtable.FormattingEventArgs)
        ' The yyyy, MM and dd parts are padded to four, two and two digits around the Chinese
        ' year, month and day characters.
        e.Text = Format(e.Value, "yyyy年MM月dd日")


    End Sub

End Module
