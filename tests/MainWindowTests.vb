Public Class MainWindowTests

    <Fact>
    Public Sub M1_menu_opens_forms()
        Ui.Run(Sub()
                   Ui.OpenProject()
                   Host.Window.ClickMenu("关于")
                   Assert.True(Forms("关于").Opened)
               End Sub)
    End Sub

End Class
