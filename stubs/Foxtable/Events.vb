' Stand-in for the Foxtable host: the event-argument types and enums that the project's handlers receive.

Namespace Foxtable

    Public Enum MergeModeEnum
        Standard
        SameValue
        Column
        Vertical
    End Enum

    Public Enum TextAlignEnum
        Center = 2
        MiddleCenter = 4
    End Enum

    Public Enum AggregateEnum
        Sum
    End Enum

    Public Enum DateGroupEnum
        None
        Year
        Month
        Day
    End Enum

    Public Enum ChartTypeEnum
        Bar
        Pie
    End Enum

    Public Enum CompassEnum
        East
        South
    End Enum

    ''' <summary>Arguments of every form control event; Sender is the control that raised it.</summary>
    Public Class ControlEventArgs
        Inherits EventArgs
        Public Property Form As WinForm.Form
        Public Property Sender As Object
        Public Property Cancel As Boolean
        Public Sub New(form As WinForm.Form, sender As Object)
            Me.Form = form
            Me.Sender = sender
        End Sub
    End Class

    Public Class FormEventArgs
        Inherits EventArgs
        Public Property Form As WinForm.Form
        Public Property Cancel As Boolean
        Public Sub New(form As WinForm.Form)
            Me.Form = form
        End Sub
    End Class

    Public Class TreeViewEventArgs
        Inherits ControlEventArgs
        Public Property Node As WinForm.TreeNode
        Public Sub New(form As WinForm.Form, sender As Object, node As WinForm.TreeNode)
            MyBase.New(form, sender)
            Me.Node = node
        End Sub
    End Class

    Public Class TreeNodeEditEventArgs
        Inherits ControlEventArgs
        Public Property Node As WinForm.TreeNode
        Public Property NewText As String
        Public Sub New(form As WinForm.Form, sender As Object, node As WinForm.TreeNode, newText As String)
            MyBase.New(form, sender)
            Me.Node = node
            Me.NewText = newText
        End Sub
    End Class

    Public Class ControlMouseEventArgs
        Inherits ControlEventArgs
        Public Property Button As SWF.MouseButtons
        Public Property X As Integer
        Public Property Y As Integer
        Public Sub New(form As WinForm.Form, sender As Object, button As SWF.MouseButtons, x As Integer, y As Integer)
            MyBase.New(form, sender)
            Me.Button = button
            Me.X = x
            Me.Y = y
        End Sub
    End Class

    Public Class StripItemEventArgs
        Inherits ControlEventArgs
        Public Property Strip As WinForm.Strip
        Public Property StripItem As WinForm.StripItem
        Public Sub New(form As WinForm.Form, strip As WinForm.Strip, item As WinForm.StripItem)
            MyBase.New(form, strip)
            Me.Strip = strip
            Me.StripItem = item
        End Sub
    End Class

    Public Class ListViewRowEventArgs
        Inherits ControlEventArgs
        Public Property Row As WinForm.ListViewRow
        Public Sub New(form As WinForm.Form, sender As Object, row As WinForm.ListViewRow)
            MyBase.New(form, sender)
            Me.Row = row
        End Sub
    End Class

    Public Class TopicLinkEventArgs
        Inherits ControlEventArgs
        Public Property Link As WinForm.TopicLink
        Public Sub New(form As WinForm.Form, sender As Object, link As WinForm.TopicLink)
            MyBase.New(form, sender)
            Me.Link = link
        End Sub
    End Class

    Public Class DropDownClosedEventArgs
        Inherits FormEventArgs
        Public Property Selected As Boolean
        Public Sub New(form As WinForm.Form, selected As Boolean)
            MyBase.New(form)
            Me.Selected = selected
        End Sub
    End Class

    ''' <summary>Label and column formatting: Value is the shown value, Text what will be displayed.</summary>
    Public Class FormattingEventArgs
        Inherits EventArgs
        Public Property Sender As Object
        Public Property Value As Object
        Public Property Text As Object
        Public Sub New(sender As Object, value As Object)
            Me.Sender = sender
            Me.Value = value
            Me.Text = If(value Is Nothing OrElse IsDBNull(value), "", value.ToString())
        End Sub
    End Class

    ''' <summary>Grid events that concern one cell (PrepareEdit, Click, DoubleClick, AfterEdit, MouseEnterCell, MouseLeaveCell).</summary>
    Public Class RowColEventArgs
        Inherits EventArgs
        Public Property Table As Table
        Public Property Row As Row
        Public Property Col As Col
        Public Property Cancel As Boolean
        Public ReadOnly Property Form As WinForm.Form
            Get
                Return If(Table.Grid Is Nothing, Nothing, Table.Grid.Form)
            End Get
        End Property
        Public Sub New(table As Table, row As Row, col As Col)
            Me.Table = table
            Me.Row = row
            Me.Col = col
        End Sub
    End Class

    Public Class DrawCellEventArgs
        Inherits RowColEventArgs
        Public Property Graphics As System.Drawing.Graphics
        Public Property X As Integer
        Public Property Y As Integer
        Public Property Width As Integer
        Public Property Height As Integer
        Public Property Text As String
        Public Sub New(table As Table, row As Row, col As Col, g As System.Drawing.Graphics, bounds As System.Drawing.Rectangle, text As String)
            MyBase.New(table, row, col)
            Graphics = g
            X = bounds.X
            Y = bounds.Y
            Width = bounds.Width
            Height = bounds.Height
            Me.Text = text
        End Sub
        Public Sub StartDraw()
        End Sub
        Public Sub EndDraw()
        End Sub
    End Class

    Public Class DrawRowEventArgs
        Inherits EventArgs
        Public Property Table As Table
        Public Property Height As Integer
        Public Sub New(table As Table, height As Integer)
            Me.Table = table
            Me.Height = height
        End Sub
    End Class

    Public Class BeforeShowContextMenuEventArgs
        Inherits EventArgs
        Public Property Cancel As Boolean
    End Class

    Public Class FilterEventArgs
        Inherits EventArgs
    End Class

    Public Class BeforeGetImageEventArgs
        Inherits EventArgs
    End Class

    Public Class KeyEventArgs
        Inherits EventArgs
        Public Property KeyCode As SWF.Keys
        Public Sub New(key As SWF.Keys)
            KeyCode = key
        End Sub
    End Class

    ''' <summary>Data events of a DataTable: DataColChanging runs before the value is stored and may change NewValue.</summary>
    Public Class DataColEventArgs
        Inherits EventArgs
        Public Property DataTable As DataTable
        Public Property DataRow As DataRow
        Public Property DataCol As DataCol
        Public Property NewValue As Object
        Public Property OldValue As Object
        Public Sub New(table As DataTable, row As DataRow, col As DataCol, newValue As Object, oldValue As Object)
            DataTable = table
            DataRow = row
            DataCol = col
            Me.NewValue = newValue
            Me.OldValue = oldValue
        End Sub
    End Class

    Public Class DataRowEventArgs
        Inherits EventArgs
        Public Property DataRow As DataRow
        Public Sub New(row As DataRow)
            DataRow = row
        End Sub
    End Class

    Public Class RibbonButtonEventArgs
        Inherits EventArgs
    End Class

    ''' <summary>The project's SystemIdle event: IdleTime is the time in ms since the user's last key or mouse input.</summary>
    Public Class SystemIdleEventArgs
        Inherits EventArgs
        Public Property IdleTime As Long
        Public Sub New(idle As Long)
            IdleTime = idle
        End Sub
    End Class

End Namespace
