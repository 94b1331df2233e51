' Ribbon button handlers, none of which read their event argument: five open a named form, one
' checks for a project update, one confirms before exiting, and two start an external process on a
' URI.
Option Compare Text
'注意：不要在这里添加其他代码

Imports Foxtable
Imports System.Windows.Forms

Public Module UserCode

	Sub AzaD1XDza7T8wkCii(e As Foxtable.RibbonButtonEventArgs)
		Forms("客服").Open(Integer.MaxValue, Integer.MaxValue)
	End Sub

	Sub AHhT7P0giUk79MRX6(e As Foxtable.RibbonButtonEventArgs)
		Forms("关于").Open(Integer.MaxValue, Integer.MaxValue)
	End Sub

	Sub AkasPQVIWXktKoxoJ(e As Foxtable.RibbonButtonEventArgs)
		' Update is called with False then True, and only a False result shows a message, so a
		' True result ends the handler silently.
		If Syscmd.Project.Update(False, True) = False Then
			'获得更新后若返回false，表示无需更新
			MessageBox.Show("您当前使用的已是最新版本", "提示")
		End If
	End Sub

	Sub AntWHluNSPJy0pJx3(e As Foxtable.RibbonButtonEventArgs)
		' This opens the same form as the first handler, so two buttons lead to one form.
		Forms("客服").Open(Integer.MaxValue, Integer.MaxValue)
	End Sub

	Sub ArsuCXm0yZTXNprQT(e As Foxtable.RibbonButtonEventArgs)
		Dim P As New Foxtable.Process
		P.File = "tencent://message/?uin= 10001"
		P.Start()
	End Sub


	Sub AzzyAsD7iXW23jsOW(e As Foxtable.RibbonButtonEventArgs)
		Forms("注册信息").Open(Integer.MaxValue, Integer.MaxValue)
	End Sub


	Sub AZGcjVEbiaSWxUt1S(e As Foxtable.RibbonButtonEventArgs)
		Dim D As DialogResult = MessageBox.Show("您确定退出系统吗?", "提示", MessageBoxButtons.YesNo, MessageBoxIcon.Question)
		' Only Yes exits, and No returns without further action.
		If D = System.Windows.Forms.DialogResult.Yes Then
			Syscmd.Project.Exit(True)
		End If

	End Sub


	Sub AwvodpgoV4krYNgbv(e As Foxtable.RibbonButtonEventArgs)
		Forms("锁屏管理").Open(Integer.MaxValue, Integer.MaxValue)
	End Sub

	Sub AfcXOk4JJ13Gl7gKW(e As Foxtable.RibbonButtonEventArgs)
		' The pattern matches the other process handler: File is set before Start.
		Dim P As New Foxtable.Process()
		P.File = "http://www.rental-help.example/help.html"
		P.Start()
	End Sub
End Module
