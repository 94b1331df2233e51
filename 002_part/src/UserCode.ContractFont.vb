' These handlers open, print and restyle a contract kept under the project's soure folder. Both
' font handlers rewrite the text from the first 'ziti =' up to the first '// =' in hetong1.html as
' a new ziti assignment. They save the result to hetong1.html and to doc.doc, then reload
' WebBrowser1 from hetong1.html. One handler uses a fixed font and sets FontPicker1 to match, and
' the other takes the sender's value. On form load, the 填数据 button is clicked.
Imports Foxtable
Imports Foxtable.Design
Partial Public Module UserCode
    Sub ANKPckIVWMWNoOJk5(ByVal e As Foxtable.ControlEventArgs)
        Dim proc As Foxtable.Process
        Dim docPath As String = ProjectPath & "soure\doc.doc"
        proc = New Foxtable.Process()
        proc.File = docPath
        proc.Start()
    End Sub
    Sub AiVo3KWbnaBKpAIqx(ByVal e As Foxtable.ControlEventArgs)
        Dim doc As Foxtable.PrintDoc = e.Form.GernatePrintDoc()
        doc.Print()
    End Sub
    Sub A1R4y3g6kvqSP7Xl4(ByVal e As Foxtable.ControlEventArgs)
        Dim friendWeb As Foxtable.WinForm.WebBrowser
        friendWeb = e.Form.Controls("WebBrowser1")

        Dim Path1 As String '获取word存放的路径
        Dim path2 As String '获取linshi文件存放路径
        path1 = ProjectPath & "soure\hetong1.html"
        Path2 = ProjectPath & "soure\doc.doc"
        Dim html As String
        html = FileSys.ReadAllText(path1)
        Dim fontEnd, fontStart As Integer
        fontStart = html.IndexOf("ziti =")
        fontEnd = html.IndexOf("// =")
        Dim p1, p2 As String
        p1 = html.Substring(0, fontStart)
        ' For "a ziti = x // = b", p1 is "a " and p2 is "// = b", so both markers survive for the
        ' next run; 'ziti =' must appear before '// ='.
        p2 = html.Substring(fontEnd, html.Length - fontEnd)
        html = html.Substring(fontStart, fontEnd - fontStart)
        Dim fontName As String = "微软雅黑"
        ' Replacing the section within itself swaps out the whole middle part, whatever font it
        ' held before.
        html = html.Replace(html, "ziti = """ & fontName & """ ")

        FileSys.WriteAllText(path1, p1 & html & p2, False, System.Text.Encoding.UTF8)
        FileSys.WriteAllText(Path2, p1 & html & p2, False, System.Text.Encoding.UTF8)
        friendWeb.Address = path1
        Dim fontPicker1 As Foxtable.WinForm.FontPicker
        fontPicker1 = e.Form.Controls("FontPicker1")
        fontPicker1.Value = "微软雅黑"
    End Sub
    Sub AwpaUDK0yoY757faj(ByVal e As Foxtable.FormEventArgs)
        Dim sc As Foxtable.WinForm.Button
        sc = e.Form.Controls("填数据")
        ' Clicking from code runs that button's own handler while the form loads.
        sc.PerformClick()
    End Sub
    Sub A2xLbaqDMihJ40pFd(ByVal e As Foxtable.ControlEventArgs)
        Dim friendWeb As Foxtable.WinForm.WebBrowser
        friendWeb = e.Form.Controls("WebBrowser1")

        Dim Path1 As String '获取word存放的路径
        Dim path2 As String '获取linshi文件存放路径
        path1 = ProjectPath & "soure\hetong1.html"
        Path2 = ProjectPath & "soure\doc.doc"
        Dim html As String
        html = FileSys.ReadAllText(path1)
        Dim fontEnd, fontStart As Integer
        fontStart = html.IndexOf("ziti =")
        fontEnd = html.IndexOf("// =")
        Dim p1, p2 As String
        p1 = html.Substring(0, fontStart)
        p2 = html.Substring(fontEnd, html.Length - fontEnd)
        html = html.Substring(fontStart, fontEnd - fontStart)
        Dim fontName As String = e.Sender.Value
        ' Unlike the fixed-font handler, this one leaves FontPicker1 unchanged because the sender
        ' already holds the chosen font.
        html = html.Replace(html, "ziti = """ & fontName & """ ")

        FileSys.WriteAllText(path1, p1 & html & p2, False, System.Text.Encoding.UTF8)
        FileSys.WriteAllText(Path2, p1 & html & p2, False, System.Text.Encoding.UTF8)
        friendWeb.Address = path1

    End Sub
End Module
