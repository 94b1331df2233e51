' Stand-in for the Foxtable host: the main window, with the project's menu bar (project.xml
' <ribbon>, each button bound to a handler) and the grid of the main table.

Namespace Foxtable

    Public Class MainWindow
        Inherits SWF.Form
        Private ReadOnly _bar As New SWF.ToolStrip With {.Dock = SWF.DockStyle.Top}
        Private ReadOnly _caption As New SWF.Label With {.Dock = SWF.DockStyle.Top, .Height = 22}
        Private ReadOnly _grid As New GridView With {.Dock = SWF.DockStyle.Fill}
        Private ReadOnly _buttons As New Dictionary(Of String, SWF.ToolStripButton)

        Friend Sub New(def As XElement)
            Text = If(CStr(def.Attribute("text")), "")
            Width = 1000
            Height = 700
            Controls.Add(_grid)
            Controls.Add(_caption)
            Controls.Add(_bar)
            For Each b In def.Element("ribbon").Elements("Button")
                Dim m = Host.Resolve(CStr(b.Attribute("Click")), "003_part")
                Dim tb As New SWF.ToolStripButton(CStr(b.Attribute("text")))
                AddHandler tb.Click, Sub()
                                         Host.NoteInput()
                                         Host.Invoke(m, New RibbonButtonEventArgs())
                                     End Sub
                _bar.Items.Add(tb)
                _buttons(tb.Text) = tb
            Next
            Host.Ribbon = New RibbonMenu.RibbonItem(_bar)
            AddHandler FormClosed, Sub() Host.CloseForms()
        End Sub

        ''' <summary>The user clicks the menu button with this text.</summary>
        Public Sub ClickMenu(text As String)
            _buttons(text).PerformClick()
        End Sub

        Friend Sub ShowTable(t As Table)
            _caption.Text = If(t Is Nothing, "", t.Name)
            _caption.Visible = Host.CaptionVisible
            _grid.Bind(t)
        End Sub
    End Class

End Namespace
