''' <summary>
''' Opens the project and expects the main window and the Top form to be shown, fangwuTable as
''' MainTable, and each of four menu items to open the form of the same name.
''' </summary>
Public Class MainWindowTests

    <Fact>
    Public Sub M1_menu_opens_forms()
        Ui.Run(Sub()
                   Ui.OpenProject()
                   Assert.True(Host.Window.Visible AndAlso Forms("Top").Opened)
                   Assert.Equal("fangwuTable", MainTable.Name)
                   For Each name In {"关于", "客服", "注册信息", "锁屏管理"}
                       Host.Window.ClickMenu(name)
                       Assert.True(Forms(name).Opened, name)
                   Next
               End Sub)
    End Sub

End Class
