''' <summary>
''' Drives the rental program's menus and forms end to end on a fresh project copy through the Ui
''' helpers, checking message box texts, form state and saved data. Each test opens the project,
''' clicks menus or buttons, and asserts with Ui.Said on the recorded box texts. Ui.Answer must
''' queue a button before the click whose box it answers, and boxes with no queued answer get OK or
''' Yes. The tests share global state (Forms, DataTables, Host), so they run one after another on
''' one UI thread.
''' </summary>
Public Class SystemTests

    ''' <summary>
    ''' Reads the saved 行为属性 of the 用户行为记录 row whose 行为名称 is name, after a reopen, to see what
    ''' reached disk.
    ''' </summary>
    Private Shared Function Setting(name As String) As String
        Return DataTables("用户行为记录").Find("行为名称 = '" & name & "'")("行为属性")
    End Function

    <Fact>
    Public Sub M2_update_check_finds_no_update()
        Ui.Run(Sub()
                   Ui.OpenProject()
                   Host.Window.ClickMenu("检查更新")
                   Assert.True(Ui.Said("您当前使用的已是最新版本"))
               End Sub)
    End Sub

    <Fact>
    Public Sub M3_exit_asks_and_only_yes_ends_the_program()
        Ui.Run(Sub()
                   Ui.OpenProject()
                   ' The confirm box gets No, so the program must keep running with Top open; the
                   ' second click, answered Yes, ends it and clears Host.Window.
                   Ui.Answer("No")
                   Host.Window.ClickMenu("退出")
                   Assert.True(Ui.Said("您确定退出系统吗"))
                   Assert.False(Host.Exited)
                   Assert.True(Forms("Top").Opened)
                   Ui.Answer("Yes")
                   Host.Window.ClickMenu("退出")
                   Assert.True(Host.Exited)
                   Assert.Null(Host.Window)
               End Sub)
    End Sub

    <Fact>
    Public Sub M4_help_and_QQ_links_are_handed_to_the_system()
        Ui.Run(Sub()
                   Ui.OpenProject()
                   Host.Window.ClickMenu("帮助")
                   Assert.EndsWith("help.html", Foxtable.Process.LastStarted)
                   Host.Window.ClickMenu("QQ")
                   Assert.StartsWith("tencent://message/", Foxtable.Process.LastStarted)
                   ' Cleared so the next check proves the QQ button on 客服 started the link itself,
                   ' not the earlier menu click.
                   Foxtable.Process.LastStarted = Nothing
                   Host.Window.ClickMenu("客服")
                   Forms("客服").Controls("QQ").PerformClick()
                   Assert.StartsWith("tencent://message/", Foxtable.Process.LastStarted)
                   Forms("客服").Controls("关闭").PerformClick()
                   Assert.False(Forms("客服").Opened)
               End Sub)
    End Sub

    <Fact>
    Public Sub X1_idle_time_locks_and_the_password_unlocks()
        Ui.Run(Sub()
                   Ui.OpenProject()
                   Forms("首页欢迎").Open()
                   ' Lock times are milliseconds (3 分钟 is saved as 180000 below), so 300 locks the
                   ' screen after 0.3 s without input.
                   DataTables("用户行为记录").Find("行为名称 = '锁屏时间'")("行为属性") = "300"
                   Dim lock = Forms("锁屏")
                   ' Polls for up to 5 s, pumping the message loop so the idle timer can tick and
                   ' open 锁屏.
                   Dim until = Environment.TickCount + 5000
                   While Not lock.Opened AndAlso Environment.TickCount < until
                       Ui.Pump(100)
                   End While
                   Assert.True(lock.Opened)
                   Assert.False(Forms("Top").Opened)
                   Assert.False(ConfigBar.Enabled)
                   ' Only 锁屏 takes the user's clicks while locked.
                   Assert.False(Forms("首页欢迎").BaseForm.Enabled OrElse Host.Window.Enabled)
                   ' 123 is a wrong password; 888 is the one 重置密码 sets, and it unlocks.
                   lock.Controls("TextBox1").Text = "123"
                   lock.Controls("解锁").PerformClick()
                   Assert.True(Ui.Said("密码错误"))
                   Assert.True(lock.Opened)
                   ' A wrong password empties the box and keeps the lock form open.
                   Assert.Equal("", lock.Controls("TextBox1").Text)
                   lock.Controls("TextBox1").Text = "888"
                   lock.Controls("解锁").PerformClick()
                   Assert.False(lock.Opened)
                   Assert.True(Forms("Top").Opened AndAlso Forms("日常管理").Opened AndAlso ConfigBar.Enabled)
                   Assert.True(Forms("首页欢迎").BaseForm.Enabled AndAlso Host.Window.Enabled)
               End Sub)
    End Sub

    <Fact>
    Public Sub Lock_settings_save_the_time_and_reset_the_password()
        Ui.Run(Sub()
                   Dim dir = Ui.OpenProject()
                   ' A known password is saved so the grid can show it and the later reset can be
                   ' seen on reopen.
                   DataTables("用户行为记录").Find("行为名称 = '锁屏密码'")("行为属性") = "abc"
                   DataTables("用户行为记录").Save()
                   Host.Window.ClickMenu("锁屏管理")
                   Dim f = Forms("锁屏管理")
                   ' Only the password row exists, so the combo shows 永不锁屏 and the grid holds one
                   ' row.
                   Assert.Equal("永不锁屏", f.Controls("ComboBox1").Value)
                   Assert.Equal(1, Tables("用户行为记录").Rows.Count)
                   Dim grid As WinForm.TableControl = f.Controls("用户行为记录")
                   ' 行为名称 is read-only in the grid, while 行为属性 accepts edits.
                   Assert.False(grid.EditCell(0, "行为名称", "密码"))
                   Assert.True(grid.EditCell(0, "行为属性", "abc"))
                   f.Controls("ComboBox1").Value = "3 分钟"
                   f.Controls("OK").PerformClick()
                   Assert.True(Ui.Said("设置成功"))
                   Assert.False(f.Opened)
                   ' Saving a lock time adds the 锁屏时间 row beside the password row, giving 2.
                   Assert.Equal(2, Tables("用户行为记录").Rows.Count)
                   Host.Window.ClickMenu("锁屏管理")
                   Assert.Equal("3 分钟", f.Controls("ComboBox1").Value)
                   f.Controls("重置密码").PerformClick()
                   Assert.True(Ui.Said("已将密码重置为:888"))
                   ' Reopening from disk makes Setting read saved values, not in-memory edits: 3 ×
                   ' 60 × 1000 = 180000.
                   Host.Open(dir)
                   Assert.Equal({"180000", "888"}, {Setting("锁屏时间"), Setting("锁屏密码")})
               End Sub)
    End Sub

    <Fact>
    Public Sub X2_registration_refuses_missing_and_invalid_codes()
        Ui.Run(Sub()
                   Dim dir = Ui.OpenProject()
                   Host.Window.ClickMenu("注册信息")
                   Dim f = Forms("注册信息")
                   ' Checks run in order: a name alone asks for the code and phone, then this
                   ' phone number, the code and the verification code are each refused.
                   f.Controls("TextBox4").Value = "张三"
                   f.Controls("确定").PerformClick()
                   Assert.True(Ui.Said("请输入注册码和手机号码"))
                   f.Controls("TextBox2").Value = "QUJDREVGR0g="
                   f.Controls("TextBox3").Value = "13800000000"
                   f.Controls("确定").PerformClick()
                   Assert.True(Ui.Said("您输入的注册手机号码有误"))
                   f.Controls("验证").PerformClick()
                   Assert.True(Ui.Said("无效的注册码"))
                   f.Controls("TextBox1").Value = "QUJDREVGR0g="
                   f.Controls("验证码确定").PerformClick()
                   Assert.True(Ui.Said("无效的验证码"))
                   Assert.True(f.Opened)
                   ' No refused step writes project.config.
                   Assert.False(IO.File.Exists(IO.Path.Combine(dir, "project.config")))
               End Sub)
    End Sub

    <Fact>
    Public Sub X3_initialise_backs_up_clears_and_reopens()
        Ui.Run(Sub()
                   Dim dir = Ui.OpenProject()
                   Fixture.Building("一号楼", 1, 1)
                   Dim f = Forms("基础设置")
                   f.Open()
                   ' The 初始化 button sits on the third tab.
                   f.Controls("TabControl1").SelectedIndex = 2
                   ' Answering No closes the form without clearing anything, so the 3 house rows
                   ' remain.
                   Ui.Answer("No")
                   f.Controls("初始化").PerformClick()
                   Assert.False(f.Opened)
                   Assert.Equal(3, DataTables("fangwuTable").DataRows.Count)
                   f.Open()
                   Ui.Answer("Yes")
                   f.Controls("初始化").PerformClick()
                   Assert.True(Ui.Said("系统初始化完成"))
                   ' Single needs exactly one backup folder; the fresh project copy starts with
                   ' none, so this run's is the only one.
                   Dim backup = IO.Directory.GetDirectories(IO.Path.Combine(dir, "backup")).Single()
                   Assert.True(IO.File.Exists(IO.Path.Combine(backup, "fangwuTable.xml")))
                   Assert.Equal(0, DataTables("fangwuTable").DataRows.Count)
                   Assert.Equal(0, DataTables("CostSetting").DataRows.Count)
                   ' Initialising empties fangwuTable and CostSetting but leaves 7 parameter rows,
                   ' then reopens with Top shown.
                   Assert.Equal(7, DataTables("parameter").DataRows.Count)
                   Assert.True(Forms("Top").Opened)
                   Assert.False(Forms("基础设置").Opened)
               End Sub)
    End Sub

    <Fact>
    Public Sub X4_developer_tools_work_only_for_the_developer()
        Ui.Run(Sub()
                   Dim dir = Ui.OpenProject()
                   ' A non-developer's clicks on 表名 and 重置 do nothing: captions stay visible, no
                   ' box is shown and TellNo stays.
                   ProjectConfig.SaveConfigValue("TellNo", "13800000000")
                   Host.Window.ClickMenu("注册信息")
                   Dim f = Forms("注册信息")
                   f.Controls("表名").PerformClick()
                   f.Controls("重置").PerformClick()
                   Assert.True(TableCaptionVisible)
                   Assert.Empty(Ui.Messages)
                   Assert.Equal("13800000000", ProjectConfig.GetConfigValue("TellNo", ""))
                   ' As 开发者, 表名 toggles captions each click, and 重置 confirmed with Yes deletes
                   ' project.config.
                   User.Name = "开发者"
                   f.Controls("表名").PerformClick()
                   Assert.False(TableCaptionVisible)
                   f.Controls("表名").PerformClick()
                   Assert.True(TableCaptionVisible)
                   Ui.Answer("Yes")
                   f.Controls("重置").PerformClick()
                   Assert.True(Ui.Said("重置记录"))
                   Assert.False(IO.File.Exists(IO.Path.Combine(dir, "project.config")))
               End Sub)
    End Sub

End Class
