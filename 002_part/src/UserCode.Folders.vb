Partial Public Module UserCode

    '首页欢迎: 房态提醒按钮, 打开提醒窗口
    Public Sub Button_房态提醒_Click(ByVal e As Foxtable.ControlEventArgs)
        Forms("提醒窗口").Open()
    End Sub

    '资料文件夹窗体加载: 项目文件夹下的资料文件夹不存在时先建立, 再交给系统打开
    Public Sub Form_资料文件夹_AfterLoad(ByVal e As Foxtable.FormEventArgs)
        OpenFolder(e.Form, ProjectPath & "资料文件夹")
    End Sub

    '文件柜窗体加载: 当前房间的文件夹(文件柜\楼房\房间)不存在时先建立, 再交给系统打开
    Public Sub Form_文件柜_AfterLoad(ByVal e As Foxtable.FormEventArgs)
        Dim room As Foxtable.Row = Tables("fangwuTable").Current
        ' Each room's louID is the ID of its building row in the same fangwuTable, and that row's
        ' fwName names the middle folder level.
        Dim lf As Foxtable.DataRow = DataTables("fangwuTable").Find("ID = " & room("louID"))
        ' For building 1号楼 and room 101, the path ends in 文件柜\1号楼\101.
        OpenFolder(e.Form, ProjectPath & "文件柜\" & lf("fwName") & "\" & room("fwName"))
    End Sub

    '文件夹不存在时先建立, 在窗口上显示它的路径, 再交给系统打开
    Private Sub OpenFolder(form As Foxtable.WinForm.Form, path As String)
        If FileSys.DirectoryExists(path) = False Then
            FileSys.CreateDirectory(path)
        End If
        ' The label is set only after any missing folder has been created, so it always names an
        ' existing folder.
        form.Controls("Lab_路径").Text = path
        Dim p As New Foxtable.Process
        p.File = path
        p.Start()
    End Sub

End Module
