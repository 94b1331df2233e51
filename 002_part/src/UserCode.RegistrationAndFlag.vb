Option Compare Text
Imports System.Net.Mail
Imports System.Text
Imports System.Windows.Forms
Imports Foxtable
Imports Foxtable.Entity

Partial Public Module UserCode

    Sub AeOro4bC5chQwdUy6(ByVal e As Foxtable.ControlEventArgs) '取消
        ' When 房间管理 is open, the unsaved RentManagement and customerInfo edits are kept for that
        ' form. Otherwise both tables drop their unsaved changes before this form closes.
        If Forms("房间管理").Opened = True Then
        Else
            DataTables("RentManagement").RejectChanges()
            DataTables("customerInfo").RejectChanges()
        End If
        e.Form.Close()
    End Sub

    Sub Awcu9ftMtrNXkMrjD(ByVal e As Foxtable.ControlEventArgs)
        Dim fw_Table As Table = Tables("fangwuTable")
        ' Only the 临时收费记账 page does any work. Selecting 临时收费项目设置 or any other page leaves
        ' everything unchanged.
        Dim selva = e.Sender.SelectedPage.Text
        If selva = "临时收费项目设置" Then

        ElseIf selva = "临时收费记账" Then
            Dim but As Foxtable.WinForm.Button = e.Form.Controls("btn_sx")
            ' The btn_sx click runs that button's refresh first. After it, the temporary-charge
            ' grid is filtered to the ID of the current Waterfee row.
            but.PerformClick()
            Dim wTable As Table = Tables("临时收费_waterTab")
            wTable.Filter = "ID = " & Tables("Waterfee").Current("ID")
            wTable.ExtendLastCol = True
        End If
    End Sub

    Sub AH8DUw5LOVKUpdjVp(ByVal e As Foxtable.ControlEventArgs)
        Dim jtTable As Table = Tables("基础设置_jtTable")
        Dim freeTable As Table = Tables("基础设置_FreeTable")
        Dim newSeting As String
        Dim newFormula As String = ""
        ' Each grid row becomes one "-"-joined segment of columns 1 to 3, and the segments are
        ' joined with "|". For example, rows (x,0,100,1.5) and (x,100,200,2) build "-0-100-1.5"
        ' and "-100-200-2", giving "0-100-1.5|100-200-2" after trimming.
        For i As Integer = 0 To jtTable.Rows.Count - 1
            For j As Integer = 1 To 3
                newSeting = newSeting & "-" & jtTable.Rows(i)(j)
            Next

            ' The first join always starts the segment with "-", and Trim removes it. newSeting is
            ' then reset so the next row starts empty.
            newFormula &= "|" & newSeting.Trim("-"c)
            newSeting = ""
        Next
        ' The outer Trim drops the leading "|" that the first row adds. The result goes to the
        ' current row of 基础设置_FreeTable, and then CostSetting is saved.
        freeTable.Current("Formula") = newFormula.Trim("|"c)
        DataTables("CostSetting").Save()
        MessageBox.Show("保存成功!")
    End Sub

    Sub ArSNcKTQ1K4zMuPjn(ByVal e As Foxtable.ControlEventArgs)
        ' Only the user named 开发者 can reset. After a Yes answer, the registry Count value is set
        ' to 0 and the project's config items are cleared.
        If User.Name = "开发者" Then
            Dim dr As DialogResult = MessageBox.Show("重置记录?", "提示", MessageBoxButtons.YesNo, MessageBoxIcon.Question)
            If dr = System.Windows.Forms.DialogResult.Yes Then
                Registry.SetValue("HKEY_CURRENT_USER\Software\MyApp SelvoLio", "Count", 0)
                ProjectConfig.ClearConfigItem()
            End If
        End If
    End Sub
    Sub APUL59nkjaDpLToh3(ByVal e As Foxtable.ControlEventArgs) '确定
        Dim tempTextst As String
        Dim zc_now As String = e.Form.Controls("TextBox2").Value
        ' The entered code is decrypted with a fixed value and a value built from the phone number
        ' in TextBox3 plus a fixed suffix. Its first "|" field is then compared with ComputerId.
        tempTextst = DecryptText(zc_now, "<REGISTER_KEY>", e.Form.Controls("TextBox3").Value & "<REGISTER_KEY_SUFFIX>")
        Dim txstring() As String = tempTextst.Split("|"c)
        tempTextst = txstring(0)

        ' The branches are checked in order. Whenever TextBox4 is empty, the invalid-code message
        ' shows. The blank-field check is reached only when TextBox4 has text, and the download
        ' runs only when the ID matches and all three boxes are filled.
        If (tempTextst = ComputerId And e.Form.Controls("TextBox4").Value = "") Then
            MessageBox.Show("无效的注册码!请联系客服人员为您解决!", "提示", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        ElseIf (Not (tempTextst = ComputerId) And e.Form.Controls("TextBox4").Value = "") Then
            MessageBox.Show("无效的注册码!请联系客服人员为您解决!", "提示", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        ElseIf (Not (tempTextst = ComputerId) And e.Form.Controls("TextBox3").Value <> "") Then
            MessageBox.Show("您输入的注册手机号码有误,请重新输入", "提示", MessageBoxButtons.OK, MessageBoxIcon.Hand)


        ElseIf e.Form.Controls("TextBox2").Value = "" Or e.Form.Controls("TextBox3").Value = "" Then
            MessageBox.Show("请输入注册码和手机号码", "提示", MessageBoxButtons.OK, MessageBoxIcon.Hand)
        Else

            Dim rstIstrue As Boolean = True
            ' A random 18-character name gives each attempt its own temporary file.
            Dim zhixiang_tem = Rand.NextString(18)
            Try

                ShareLibriay.Network.DownloadFile("http://www.rental-register.example/sour/zhuce/" & e.Form.Controls("TextBox3").Value & ".txt", ProjectPath & "/soure/youfoecomTem/" & zhixiang_tem & ".txt", "", "", False, 100000, True)
            Catch ex As Exception
                ' Any exception from the download is treated as an unknown phone number and ends
                ' with an error message.
                rstIstrue = False
            End Try

            If rstIstrue = False Then

                MessageBox.Show("注册码不正确,请联系客服!", "提示")
            Else
                zc_now = FileSys.ReadAllText(ProjectPath & "/soure/youfoecomTem/" & zhixiang_tem & ".txt", System.Text.Encoding.UTF8)
                zc_now = DecryptText(zc_now, "<FILE_KEY>", "<FILE_IV>")
                ' The downloaded content is decrypted, given the random name as field 0 and the
                ' current time as the last field, then re-encrypted over the same file. For
                ' example, "A|B" becomes "name|A|B|time".
                zc_now = zc_now.Insert(0, zhixiang_tem & "|")

                zc_now = zc_now & "|" & Date.Now

                zc_now = EncryptText(zc_now, "<FILE_KEY>", "<FILE_IV>")

                FileSys.WriteAllText(ProjectPath & "/soure/youfoecomTem/" & zhixiang_tem & ".txt", zc_now, False, System.Text.Encoding.UTF8)
                zc_now = FileSys.ReadAllText(ProjectPath & "/soure/youfoecomTem/" & zhixiang_tem & ".txt", System.Text.Encoding.UTF8)
                zc_now = DecryptText(zc_now, "<FILE_KEY>", "<FILE_IV>")
                Dim tellnos() As String = zc_now.Split("|"c)
                ' After the file is read back, field 0 is the random name, so field 2 is the
                ' second field of the downloaded text. In the example, that field is B.
                zc_now = tellnos(2)
                If zc_now = e.Form.Controls("TextBox3").Value Then
                    ' Only when that field equals the phone number are the code (keyed by
                    ' ComputerId), the phone number and TextBox4 stored in the project config.
                    ProjectConfig.SaveConfigValue("Register" & ComputerId, e.Form.Controls("TextBox2").Value)
                    ProjectConfig.SaveConfigValue("TellNo", e.Form.Controls("TextBox3").Value)
                    ProjectConfig.SaveConfigValue("Who", e.Form.Controls("TextBox4").Value)
                    MessageBox.Show("恭喜您!注册成功!请重新登录!", "提示", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    e.Form.Close()
                Else
                    MessageBox.Show("注册码或手机号码不正确,请联系客服!", "提示")

                End If


            End If



        End If



    End Sub

    Sub AKKwzDGBr76tjkPTV(ByVal e As Foxtable.TreeViewEventArgs)
        Dim but As Foxtable.WinForm.Button = e.Form.Controls("btn_房间流水查询")
        ' Selecting a tree node reruns the room-ledger query through its button.
        but.PerformClick()
    End Sub

    Sub AlLa7x5Dc6TGbPnIU(ByVal e As Foxtable.ControlEventArgs) '标记1

        Dim ckFlag As Foxtable.WinForm.CheckBox
        ckFlag = Forms("房间管理").Controls("btn_flag")

        Dim fwTable As Table = Tables("fangwuTable")
        ' The current room's flagState is flipped and saved at once. The btn_flag caption on 房间管理
        ' always names the opposite action.
        If fwTable.Current("flagState") = True Then
            fwTable.Current("flagState") = False
            ckFlag.Text = "添加标记"
        Else
            fwTable.Current("flagState") = True
            ckFlag.Text = "取消标记"
        End If
        fwTable.Current.Save()


        Dim gmTabCtrl As Foxtable.WinForm.TabControl = Forms("日常管理").Controls("TabControl1")
        ' The daily view is refreshed through the button that matches its selected tab. Tab texts
        ' other than 图形 and 表格 skip the refresh.
        Dim selvalue = gmTabCtrl.SelectedPage.Text
        If selvalue = "图形" Then
            Dim button As Foxtable.WinForm.Button = Forms("日常管理").Controls("fw_sx_cz")
            button.PerformClick()
        ElseIf selvalue = "表格" Then
            Dim fb_but As Foxtable.WinForm.Button = Forms("日常管理").Controls("btn_bgsx")
            fb_but.PerformClick()
        End If


        e.Form.Close()

    End Sub

    Sub A9ylsvLrSbILRGJCI(ByVal e As Foxtable.ControlEventArgs) '添加收项
        Dim but As Foxtable.WinForm.Button = e.Form.Controls("btn_tjsx")
        but.PerformClick()
    End Sub

    Sub Aalkhu9dVpOWGG2H0(ByVal e As Foxtable.FormattingEventArgs) '房间月租列

        Dim csTable As Table = Tables("CostSetting")
        ' The lookup uses the current fangwuTable room, not the row being formatted. When that
        ' room has no 租金 setting, the cell keeps its text.
        Dim csRow As Foxtable.DataRow = csTable.DataTable.Find("roomID = " & Tables("fangwuTable").Current("ID") & "and freeName = '租金'")
        If Not csRow Is Nothing Then
            e.Text = csRow("Price") & " " & csRow("Unit")
        End If

    End Sub

    Sub ApsY7G0TIDxUXXO0Z(ByVal e As Foxtable.ControlEventArgs) '设备管理页面

        If e.Sender.SelectedPage.Text = "设备管理" Then
            Dim fwTable As Table = Tables("fangwuTable")
            Dim sbTable As Table = Tables("shebei")
            sbTable.ExtendLastCol = True
            ' The equipment grid is filtered only when a room is current. Otherwise the previous
            ' filter stays.
            If Not fwTable.Current Is Nothing Then
                sbTable.Filter = "roomID = " & fwTable.Current("ID")
            End If

            Dim picSet As Foxtable.WinForm.PictureViewer = e.Form.Controls("PicShebei")
            ' The picture viewer offers only add, delete and full view.
            picSet.AddCommand.Visible = True
            picSet.DeleteCommand.Visible = True


            picSet.ClearCommand.Visible = False
            picSet.OpenCommand.Visible = False
            picSet.FullViewCommand.Visible = True
            picSet.ManagerCommand.Visible = False
            picSet.SaveAsCommand.Visible = False
            picSet.StretchCommand.Visible = False
            picSet.UpdateCommand.Visible = False
        End If


    End Sub

    Sub AGTQEw3HEhLRjAVU1(ByVal e As Foxtable.ControlEventArgs)
        ' The caption names the action for the new checked state.
        If e.Sender.Checked = True Then
            e.Sender.Text = "取消标记"
        Else
            e.Sender.Text = "添加标记"
        End If
    End Sub

    Sub AhHO4ih1Hgqga5EM2(ByVal e As Foxtable.ControlEventArgs) 'btn_flag



        ' The checked state is inverted before 标记备注 is opened.
        If e.Sender.Checked = True Then  '标记位  布尔类型
            e.Sender.Checked = False
        Else
            e.Sender.Checked = True
        End If


        Forms("标记备注").Open()


    End Sub

    Sub A62dDY3TEwLTDRdUK(ByVal e As Foxtable.ControlEventArgs)
        Dim doc As PrintDoc
        ' The print document is generated from this form's layout and shown as a preview only.
        doc = e.Form.GernatePrintDoc
        doc.Preview()
    End Sub


End Module
