' Stand-in for the Foxtable host: forms and their controls, built from the project's form files
' on real System.Windows.Forms controls. A control's events reach the handlers its form file binds.

Namespace Foxtable.WinForm

    Public Class Form
        Friend Shared ReadOnly EventNames As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase) From {
            "Click", "DoubleClick", "ValueChanged", "CheckedChanged", "SelectedIndexChanged", "SelectedPageChanged",
            "DropDown", "AfterSelect", "AfterTreeNodeEdit", "MouseDown", "ItemClick",
            "LinkClick", "DropDownClosed", "Formatting", "RowMouseHover", "AfterLoad", "AfterOpen", "BeforeClose", "AfterClose",
            "BeforeGetImage"}
        Friend ReadOnly Def As XElement
        Friend ReadOnly Part As String
        Friend Window As SWF.Form
        Friend ReadOnly Ctls As New Dictionary(Of String, Control)(StringComparer.OrdinalIgnoreCase)
        Friend ReadOnly StripList As New Dictionary(Of String, Strip)(StringComparer.OrdinalIgnoreCase)
        Friend ReadOnly Handlers As Dictionary(Of String, MethodInfo)
        Private _opened As Boolean
        Private _closing As Boolean
        Private _text As String
        Private _blocked As List(Of SWF.Form)

        Friend Sub New(def As XElement)
            Me.Def = def
            Part = "002_part"
            Handlers = BindEvents(def, Part)
            For Each d In def.Descendants()
                BindEvents(d, Part)
                If d.Attribute("part") IsNot Nothing Then Host.CheckPart(CStr(d.Attribute("part")))
            Next
        End Sub

        ''' <summary>Resolves the element's event attributes to handlers; a missing method or part fails here.</summary>
        Friend Shared Function BindEvents(e As XElement, part As String) As Dictionary(Of String, MethodInfo)
            Dim d As New Dictionary(Of String, MethodInfo)(StringComparer.OrdinalIgnoreCase)
            For Each a In e.Attributes()
                If EventNames.Contains(a.Name.LocalName) Then d(a.Name.LocalName) = Host.Resolve(a.Value, part)
            Next
            Return d
        End Function

        Public ReadOnly Property Name As String
            Get
                Return CStr(Def.Attribute("name"))
            End Get
        End Property

        Public Property Text As String
            Get
                Return If(Window Is Nothing, If(_text, CStr(Def.Attribute("text"))), Window.Text)
            End Get
            Set(value As String)
                _text = value
                If Window IsNot Nothing Then Window.Text = value
            End Set
        End Property

        Public ReadOnly Property Opened As Boolean
            Get
                Return _opened
            End Get
        End Property

        Public ReadOnly Property BaseForm As SWF.Form
            Get
                EnsureBuilt()
                Return Window
            End Get
        End Property

        Public ReadOnly Property Page As New PageSettings

        ''' <summary>The drop-down box this form is open under, when it is a drop-down form.</summary>
        Public Property DropDownBox As DropDownBox

        Public ReadOnly Property DropTable As Foxtable.Table
            Get
                ' This stub always returns Nothing here, even for a form opened as a drop-down,
                ' whereas in the real host a drop-down form's DropTable gives the table whose cell
                ' opened it.
                Return Nothing
            End Get
        End Property

        Public Function Controls(name As String) As Object
            EnsureBuilt()
            Dim c As Control = Nothing
            If Not Ctls.TryGetValue(name, c) Then Throw New ArgumentException("窗口 " & Me.Name & " 中没有控件 " & name)
            Return c
        End Function

        Public Function Strips(name As String) As Strip
            EnsureBuilt()
            Dim s As Strip = Nothing
            If Not StripList.TryGetValue(name, s) Then Throw New ArgumentException("窗口 " & Me.Name & " 中没有菜单 " & name)
            Return s
        End Function

        Friend Sub EnsureBuilt()
            If Window Is Nothing Then Build()
        End Sub

        Private Sub Build()
            Teardown()
            _text = Nothing
            Window = New SWF.Form With {.Text = CStr(Def.Attribute("text")), .Width = CInt(If(CStr(Def.Attribute("width")), "900")), .Height = CInt(If(CStr(Def.Attribute("height")), "600")), .StartPosition = SWF.FormStartPosition.CenterScreen}
            AddHandler Window.FormClosing, AddressOf OnClosing
            Dim root = NewFlow()
            root.Dock = SWF.DockStyle.Fill
            Window.Controls.Add(root)
            For Each e In Def.Elements()
                If e.Name.LocalName = "Strip" Then
                    StripList(CStr(e.Attribute("name"))) = New Strip(Me, e)
                End If
            Next
            AddChildren(root, Def)
        End Sub

        Friend Shared Function NewFlow() As SWF.FlowLayoutPanel
            Return New SWF.FlowLayoutPanel With {.AutoScroll = True, .WrapContents = True, .Padding = New SWF.Padding(4)}
        End Function

        Friend Sub AddChildren(panel As SWF.Control, parent As XElement)
            Dim last As SWF.Control = Nothing
            For Each e In parent.Elements()
                Select Case e.Name.LocalName
                    Case "Strip", "Page", "Col", "Item", "Link"
                    Case "Break"
                        If last IsNot Nothing AndAlso TypeOf panel Is SWF.FlowLayoutPanel Then DirectCast(panel, SWF.FlowLayoutPanel).SetFlowBreak(last, True)
                    Case Else
                        Dim c = Control.Create(Me, e)
                        Ctls(c.Name) = c
                        panel.Controls.Add(c.Inner)
                        last = c.Inner
                End Select
            Next
        End Sub

        Private Sub Teardown()
            For Each c In Ctls.Values
                Dim t = TryCast(c, TableControl)
                If t IsNot Nothing Then t.Detach()
            Next
            Ctls.Clear()
            StripList.Clear()
            If Window IsNot Nothing Then
                RemoveHandler Window.FormClosing, AddressOf OnClosing
                Window.Dispose()
            End If
            Window = Nothing
        End Sub

        Friend Sub Dispose()
            _opened = False
            Teardown()
        End Sub

        Public Sub Open()
            Open(0, 0)
        End Sub

        ''' <summary>Opens the form (a fresh copy of its controls) and raises AfterLoad, then shows it.</summary>
        Public Sub Open(x As Integer, y As Integer)
            If _opened Then
                Window.Activate()
                Return
            End If
            Build()
            _opened = True
            For Each c In Ctls.Values
                c.Loaded()
            Next
            Raise("AfterLoad", New FormEventArgs(Me))
            If Not _opened Then Return
            Window.Show()
            ' modal="true": while it is open, every other window is disabled.
            If CStr(Def.Attribute("modal")) = "true" Then
                _blocked = SWF.Application.OpenForms.Cast(Of SWF.Form)().Where(Function(w) w IsNot Window AndAlso w.Enabled).ToList()
                _blocked.ForEach(Sub(w) w.Enabled = False)
            End If
            Raise("AfterOpen", New FormEventArgs(Me))
        End Sub

        Public Sub Close()
            If Not _opened OrElse _closing Then Return
            Dim args As New FormEventArgs(Me)
            Raise("BeforeClose", args)
            If args.Cancel Then Return
            _closing = True
            Try
                _opened = False
                Window.Hide()
                If _blocked IsNot Nothing Then _blocked.ForEach(Sub(w) If Not w.IsDisposed Then w.Enabled = True)
                _blocked = Nothing
                Raise("AfterClose", New FormEventArgs(Me))
                If DropDownBox IsNot Nothing Then DropDownBox.DropDownForm = Nothing
                DropDownBox = Nothing
            Finally
                _closing = False
            End Try
        End Sub

        Private Sub OnClosing(sender As Object, e As SWF.FormClosingEventArgs)
            If e.CloseReason = SWF.CloseReason.UserClosing AndAlso _opened Then
                e.Cancel = True
                Close()
            End If
        End Sub

        Friend Sub Raise(eventName As String, args As Object)
            Dim m As MethodInfo = Nothing
            If Handlers.TryGetValue(eventName, m) Then Host.Invoke(m, args)
        End Sub

        ''' <summary>The printer stand-in's document of this form: its title and each control's text.</summary>
        Public Function GernatePrintDoc() As PrintDoc
            EnsureBuilt()
            Dim s As New System.Text.StringBuilder()
            s.AppendLine(Text)
            For Each c In Ctls.Values
                If c.Visible Then
                    Dim t = c.PrintText()
                    If t <> "" Then s.AppendLine(t)
                End If
            Next
            Return New PrintDoc With {.Title = Name, .Body = s.ToString()}
        End Function
    End Class

    ''' <summary>The base of every control: name, text, visibility, value, binding to a table's field, and its bound events.</summary>
    Public Class Control
        Friend Inner As SWF.Control
        Friend ReadOnly Def As XElement
        Private ReadOnly _form As Form
        Friend ReadOnly Handlers As Dictionary(Of String, MethodInfo)
        Friend Suppress As Integer
        Private _visible As Boolean = True
        Private _binding As String
        Private _bound As Foxtable.Table
        Friend LastValue As Object

        Friend Sub New(form As Form, def As XElement, inner As SWF.Control)
            _form = form
            Me.Def = def
            Me.Inner = inner
            Handlers = Form.BindEvents(def, form.Part)
            inner.Name = Name
            If def.Attribute("width") IsNot Nothing Then inner.Width = CInt(def.Attribute("width"))
            If def.Attribute("height") IsNot Nothing Then inner.Height = CInt(def.Attribute("height"))
            If def.Attribute("text") IsNot Nothing Then inner.Text = CStr(def.Attribute("text"))
            If CStr(def.Attribute("visible")) = "false" Then Visible = False
            If CStr(def.Attribute("enabled")) = "false" Then inner.Enabled = False
            AddHandler inner.Click, Sub() OnInnerClick()
            AddHandler inner.DoubleClick, Sub() Fire("DoubleClick")
            AddHandler inner.Leave, Sub() CheckValue()
            AddHandler inner.MouseDown, Sub(s, e) Host.NoteInput()
            AddHandler inner.KeyDown, Sub(s, e) Host.NoteInput()
        End Sub

        Friend Shared Function Create(form As Form, e As XElement) As Control
            Select Case e.Name.LocalName
                Case "Button" : Return New Button(form, e)
                Case "CheckBox" : Return New CheckBox(form, e)
                Case "ComboBox" : Return New ComboBox(form, e)
                Case "ListBox" : Return New ListBox(form, e)
                Case "TextBox" : Return New TextBox(form, e)
                Case "NumericComboBox" : Return New NumericComboBox(form, e)
                Case "DateTimePicker" : Return New DateTimePicker(form, e)
                Case "FontPicker" : Return New FontPicker(form, e)
                Case "Label" : Return New Label(form, e)
                Case "ProgressBar" : Return New ProgressBar(form, e)
                Case "Panel" : Return New Panel(form, e)
                Case "TabControl" : Return New TabControl(form, e)
                Case "TreeView" : Return New TreeView(form, e)
                Case "ListView" : Return New ListView(form, e)
                Case "WebBrowser" : Return New WebBrowser(form, e)
                Case "PictureViewer" : Return New PictureViewer(form, e)
                Case "Chart" : Return New Chart(form, e)
                Case "TopicBar" : Return New TopicBar(form, e)
                Case "DropDownBox" : Return New DropDownBox(form, e)
                Case "Table" : Return New TableControl(form, e)
            End Select
            Throw New ArgumentException("未知的控件类型 " & e.Name.LocalName & " (窗口 " & form.Name & ")")
        End Function

        Public ReadOnly Property Name As String
            Get
                Return CStr(Def.Attribute("name"))
            End Get
        End Property

        Public ReadOnly Property Form As Form
            Get
                Return _form
            End Get
        End Property

        Public Overridable Property Text As String
            Get
                Return Inner.Text
            End Get
            Set(value As String)
                Suppress += 1
                Try
                    Inner.Text = If(value, "")
                Finally
                    Suppress -= 1
                End Try
                CheckValue()
            End Set
        End Property

        Public Overridable Property Value As Object
            Get
                Return Inner.Text
            End Get
            Set(value As Object)
                Text = If(value Is Nothing OrElse IsDBNull(value), "", value.ToString())
            End Set
        End Property

        Public Property Visible As Boolean
            Get
                Return _visible
            End Get
            Set(value As Boolean)
                _visible = value
                Inner.Visible = value
            End Set
        End Property

        Public Property Enabled As Boolean
            Get
                Return Inner.Enabled
            End Get
            Set(value As Boolean)
                Inner.Enabled = value
            End Set
        End Property

        Public Property Top As Integer
            Get
                Return Inner.Top
            End Get
            Set(value As Integer)
                Inner.Top = value
            End Set
        End Property

        Public Property Height As Integer
            Get
                Return Inner.Height
            End Get
            Set(value As Integer)
                Inner.Height = value
            End Set
        End Property

        Public Sub [Select]()
            Inner.Focus()
        End Sub

        ''' <summary>The context menu shown on a right click.</summary>
        Public Property ContextStrip As Strip
            Get
                Return _strip
            End Get
            Set(value As Strip)
                _strip = value
                Inner.ContextMenuStrip = If(value Is Nothing, Nothing, value.Menu)
            End Set
        End Property
        Private _strip As Strip

        ''' <summary>"table.column": the control shows that field of the table's current row and writes its value back.</summary>
        Public Property BindingField As String
            Get
                Return _binding
            End Get
            Set(value As String)
                If _bound IsNot Nothing Then
                    RemoveHandler _bound.PositionChanged, AddressOf OnBoundMoved
                    RemoveHandler _bound.Changed, AddressOf OnBoundMoved
                End If
                _binding = value
                _bound = Nothing
                If Not String.IsNullOrEmpty(value) Then
                    _bound = Host.FindTable(value.Substring(0, value.LastIndexOf("."c)))
                    AddHandler _bound.PositionChanged, AddressOf OnBoundMoved
                    AddHandler _bound.Changed, AddressOf OnBoundMoved
                    ReadBound()
                End If
            End Set
        End Property

        Private Sub OnBoundMoved(sender As Object, e As EventArgs)
            If Form.Opened Then ReadBound()
        End Sub

        Friend Sub ReadBound()
            If _bound Is Nothing Then Return
            Dim cur = _bound.Current
            Dim col = _binding.Substring(_binding.LastIndexOf("."c) + 1)
            Dim v = If(cur Is Nothing OrElse cur.IsNull(col), Nothing, cur(col))
            Suppress += 1
            Try
                ShowValue(v)
            Finally
                Suppress -= 1
            End Try
            LastValue = Value
        End Sub

        ''' <summary>Puts a value from the bound field on the control.</summary>
        Friend Overridable Sub ShowValue(v As Object)
            Value = v
        End Sub

        ''' <summary>Writes the control's value to its bound field.</summary>
        Public Sub WriteValue()
            If _bound Is Nothing OrElse _bound.Current Is Nothing Then Return
            Dim col = _binding.Substring(_binding.LastIndexOf("."c) + 1)
            Dim v = Value
            If Not Object.Equals(v, _bound.Current(col)) Then _bound.Current(col) = v
        End Sub

        ''' <summary>After the form is built: the bound value is read and later changes are compared with it.</summary>
        Friend Overridable Sub Loaded()
            If Def.Attribute("bind") IsNot Nothing Then BindingField = CStr(Def.Attribute("bind"))
            If Def.Attribute("strip") IsNot Nothing Then ContextStrip = Form.Strips(CStr(Def.Attribute("strip")))
            LastValue = Value
        End Sub

        ''' <summary>Raises ValueChanged once the value differs from the last one seen, and writes it to the bound field.</summary>
        Friend Sub CheckValue()
            If Suppress > 0 Then Return
            Dim v = Value
            If Object.Equals(v, LastValue) Then Return
            LastValue = v
            WriteValue()
            Fire("ValueChanged")
        End Sub

        ''' <summary>Selects an item of a list by code, then raises SelectedIndexChanged and ValueChanged once.</summary>
        Friend Sub SelectIndex(list As SWF.ListControl, value As Integer)
            If value = list.SelectedIndex Then Return
            Suppress += 1
            Try
                list.SelectedIndex = value
            Finally
                Suppress -= 1
            End Try
            Fire("SelectedIndexChanged")
            CheckValue()
        End Sub

        Protected Overridable Sub OnInnerClick()
            Host.NoteInput()
            Fire("Click")
        End Sub

        ''' <summary>Raises a bound event of this control, as the user's action would.</summary>
        Public Sub Fire(eventName As String)
            Raise(eventName, New ControlEventArgs(Form, Me))
        End Sub

        Friend Sub Raise(eventName As String, args As Object)
            Dim m As MethodInfo = Nothing
            If Handlers.TryGetValue(eventName, m) Then Host.Invoke(m, args)
        End Sub

        Friend Overridable Function PrintText() As String
            Return ""
        End Function
    End Class

    Public Class Button
        Inherits Control
        Friend Sub New(form As Form, def As XElement)
            MyBase.New(form, def, New SWF.Button With {.AutoSize = True})
        End Sub
        Public Sub PerformClick()
            Fire("Click")
        End Sub
        Public Property Image As System.Drawing.Image
            Get
                Return DirectCast(Inner, SWF.Button).Image
            End Get
            Set(value As System.Drawing.Image)
                DirectCast(Inner, SWF.Button).Image = value
            End Set
        End Property
        Public Property TextAlign As System.Drawing.ContentAlignment
            Get
                Return DirectCast(Inner, SWF.Button).TextAlign
            End Get
            Set(value As System.Drawing.ContentAlignment)
                DirectCast(Inner, SWF.Button).TextAlign = value
            End Set
        End Property
    End Class

    Public Class CheckBox
        Inherits Control
        Friend Sub New(form As Form, def As XElement)
            MyBase.New(form, def, New SWF.CheckBox With {.AutoSize = True})
            AddHandler Box.CheckedChanged, Sub() If Suppress = 0 Then Fire("CheckedChanged")
        End Sub
        Private ReadOnly Property Box As SWF.CheckBox
            Get
                Return DirectCast(Inner, SWF.CheckBox)
            End Get
        End Property
        Public Property Checked As Boolean
            Get
                Return Box.Checked
            End Get
            Set(value As Boolean)
                Box.Checked = value
            End Set
        End Property
        Public Overrides Property Value As Object
            Get
                Return Checked
            End Get
            Set(value As Object)
                Checked = CBool(If(value Is Nothing OrElse IsDBNull(value), False, value))
            End Set
        End Property
        ''' <summary>A click: the box toggles, then Click is raised.</summary>
        Public Sub PerformClick()
            Checked = Not Checked
            Fire("Click")
        End Sub
        Friend Overrides Function PrintText() As String
            Return If(Checked, "[√] ", "[ ] ") & Text
        End Function
    End Class

    Public Class ItemList
        Private ReadOnly _items As IList
        Private ReadOnly _owner As IListOwner
        Friend Sub New(owner As IListOwner, items As IList)
            _owner = owner
            _items = items
        End Sub
        Public ReadOnly Property Count As Integer
            Get
                Return _items.Count
            End Get
        End Property
        Public Sub Insert(index As Integer, item As Object)
            _owner.InsertItem(index, CStr(item))
        End Sub
    End Class

    Friend Interface IListOwner
        Sub InsertItem(index As Integer, text As String)
        Sub SetItems(items As IEnumerable(Of String), rows As List(Of DataRow))
    End Interface

    ''' <summary>A drop-down list (its value can also be typed). Its items come from items="a|b", from ComboList, or from rows of a table (list, filter, display); then SelectedItem is the row.</summary>
    Public Class ComboBox
        Inherits Control
        Implements IListOwner
        Private _rows As List(Of DataRow)

        Friend Sub New(form As Form, def As XElement)
            MyBase.New(form, def, New SWF.ComboBox With {.DropDownStyle = SWF.ComboBoxStyle.DropDown, .Width = 120})
            If def.Attribute("items") IsNot Nothing Then SetItems(Split(CStr(def.Attribute("items"))), Nothing)
            LoadSource()
            If def.Attribute("value") IsNot Nothing Then Combo.Text = CStr(def.Attribute("value"))
            AddHandler Combo.SelectedIndexChanged, Sub()
                                                       If Suppress > 0 Then Return
                                                       Fire("SelectedIndexChanged")
                                                       CheckValue()
                                                   End Sub
            AddHandler Combo.TextChanged, Sub() If Suppress = 0 AndAlso Not Combo.Focused Then CheckValue()
            AddHandler Combo.DropDown, Sub()
                                           LoadSource()
                                           Fire("DropDown")
                                       End Sub
        End Sub

        Private ReadOnly Property Combo As SWF.ComboBox
            Get
                Return DirectCast(Inner, SWF.ComboBox)
            End Get
        End Property

        Friend Shared Function Split(list As String) As String()
            If String.IsNullOrEmpty(list) Then Return New String() {}
            Return list.Split("|"c)
        End Function

        ''' <summary>Reloads the rows of the source table (list="table" filter="…" display="column"), keeping the shown value.</summary>
        Private Sub LoadSource()
            Dim src = CStr(Def.Attribute("list"))
            If String.IsNullOrEmpty(src) Then Return
            Dim rows = Host.FindTable(src).DataTable.Select(If(CStr(Def.Attribute("filter")), ""))
            Dim col = CStr(Def.Attribute("display"))
            SetItems(rows.ConvertAll(Function(r) CStr(r(col))), rows)
        End Sub

        Friend Sub SetItems(items As IEnumerable(Of String), rows As List(Of DataRow)) Implements IListOwner.SetItems
            Dim text = Combo.Text
            Suppress += 1
            Try
                Combo.Items.Clear()
                For Each i In items
                    Combo.Items.Add(i)
                Next
                _rows = rows
                Combo.SelectedIndex = Combo.Items.IndexOf(text)
                If Combo.SelectedIndex < 0 Then Combo.Text = text
            Finally
                Suppress -= 1
            End Try
        End Sub

        Friend Sub InsertItem(index As Integer, text As String) Implements IListOwner.InsertItem
            Dim keep = Combo.Text
            Suppress += 1
            Try
                Combo.Items.Insert(index, text)
                If _rows IsNot Nothing Then _rows.Insert(index, Nothing)
                Combo.Text = keep
            Finally
                Suppress -= 1
            End Try
        End Sub

        Public ReadOnly Property Items As ItemList
            Get
                Return New ItemList(Me, Combo.Items)
            End Get
        End Property

        Public Property ComboList As String
            Get
                Return String.Join("|", Combo.Items.Cast(Of Object).Select(Function(o) CStr(o)))
            End Get
            Set(value As String)
                SetItems(Split(value), Nothing)
                ' A new list drops a shown text that it lacks; the next pick is then a change.
                If Combo.SelectedIndex < 0 AndAlso Combo.Text <> "" Then
                    Suppress += 1
                    Combo.Text = ""
                    Suppress -= 1
                    LastValue = Value
                End If
            End Set
        End Property

        Public Overrides Property Value As Object
            Get
                Return Combo.Text
            End Get
            Set(value As Object)
                SelectedValue = value
            End Set
        End Property

        Public Property SelectedValue As Object
            Get
                If Combo.SelectedIndex < 0 Then Return Nothing
                Return Combo.Items(Combo.SelectedIndex)
            End Get
            Set(value As Object)
                Dim s = If(value Is Nothing OrElse IsDBNull(value), "", value.ToString())
                If Combo.Items.IndexOf(s) < 0 Then LoadSource()
                Dim i = Combo.Items.IndexOf(s)
                If i >= 0 Then
                    SelectedIndex = i
                Else
                    Dim old = Combo.SelectedIndex
                    Suppress += 1
                    Try
                        Combo.SelectedIndex = -1
                        Combo.Text = s
                    Finally
                        Suppress -= 1
                    End Try
                    If old <> -1 Then Fire("SelectedIndexChanged")
                    CheckValue()
                End If
            End Set
        End Property

        Public Property SelectedIndex As Integer
            Get
                Return Combo.SelectedIndex
            End Get
            Set(value As Integer)
                LoadSource()
                SelectIndex(Combo, value)
            End Set
        End Property

        ''' <summary>The row of the source table for the selected item, or the item's text.</summary>
        Public ReadOnly Property SelectedItem As Object
            Get
                Dim i = Combo.SelectedIndex
                If i < 0 Then
                    If _rows IsNot Nothing Then i = Combo.Items.IndexOf(Combo.Text)
                    If i < 0 Then Return Nothing
                End If
                If _rows IsNot Nothing AndAlso i < _rows.Count Then Return _rows(i)
                Return Combo.Items(i)
            End Get
        End Property

        Friend Overrides Sub Loaded()
            LoadSource()
            MyBase.Loaded()
        End Sub

        Friend Overrides Function PrintText() As String
            Return Text
        End Function
    End Class

    Public Class ListBox
        Inherits Control
        Implements IListOwner

        Friend Sub New(form As Form, def As XElement)
            MyBase.New(form, def, New SWF.ListBox With {.Width = 140, .Height = 80, .IntegralHeight = False})
            AddHandler List.SelectedIndexChanged, Sub()
                                                      If Suppress > 0 Then Return
                                                      Fire("SelectedIndexChanged")
                                                      CheckValue()
                                                  End Sub
        End Sub

        Private ReadOnly Property List As SWF.ListBox
            Get
                Return DirectCast(Inner, SWF.ListBox)
            End Get
        End Property

        Friend Sub SetItems(items As IEnumerable(Of String), rows As List(Of DataRow)) Implements IListOwner.SetItems
            Suppress += 1
            Try
                List.Items.Clear()
                For Each i In items
                    List.Items.Add(i)
                Next
            Finally
                Suppress -= 1
            End Try
            CheckValue()
        End Sub

        Friend Sub InsertItem(index As Integer, text As String) Implements IListOwner.InsertItem
            List.Items.Insert(index, text)
        End Sub

        Public ReadOnly Property Items As ItemList
            Get
                Return New ItemList(Me, List.Items)
            End Get
        End Property

        Public WriteOnly Property ComboList As String
            Set(value As String)
                SetItems(ComboBox.Split(value), Nothing)
            End Set
        End Property

        Public Overrides Property Value As Object
            Get
                Return SelectedValue
            End Get
            Set(value As Object)
                SelectedValue = value
            End Set
        End Property

        Public Property SelectedValue As Object
            Get
                Return List.SelectedItem
            End Get
            Set(value As Object)
                SelectedIndex = List.Items.IndexOf(If(value Is Nothing, "", value.ToString()))
            End Set
        End Property

        Public Property SelectedIndex As Integer
            Get
                Return List.SelectedIndex
            End Get
            Set(value As Integer)
                SelectIndex(List, value)
            End Set
        End Property

        Friend Overrides Function PrintText() As String
            Return CStr(SelectedValue)
        End Function
    End Class

    ''' <summary>A text box; its Value is Nothing while it is empty.</summary>
    Public Class TextBox
        Inherits Control
        Friend Sub New(form As Form, def As XElement)
            MyBase.New(form, def, New SWF.TextBox With {.Width = 160, .UseSystemPasswordChar = CStr(def.Attribute("password")) = "true"})
            AddHandler Inner.TextChanged, Sub() If Suppress = 0 AndAlso Not Inner.Focused Then CheckValue()
        End Sub
        Public Overrides Property Value As Object
            Get
                If Inner.Text = "" Then Return Nothing
                Return Inner.Text
            End Get
            Set(value As Object)
                MyBase.Value = value
            End Set
        End Property
        Friend Overrides Function PrintText() As String
            Return Text
        End Function
    End Class

    ''' <summary>A number box; its Value is Nothing while it is empty.</summary>
    Public Class NumericComboBox
        Inherits Control
        Friend Sub New(form As Form, def As XElement)
            MyBase.New(form, def, New SWF.TextBox With {.Width = 80})
            AddHandler Inner.TextChanged, Sub() If Suppress = 0 AndAlso Not Inner.Focused Then CheckValue()
        End Sub
        Public Overrides Property Value As Object
            Get
                Dim d As Double
                If Double.TryParse(Inner.Text, Globalization.NumberStyles.Any, Globalization.CultureInfo.InvariantCulture, d) Then Return d
                Return Nothing
            End Get
            Set(value As Object)
                Text = If(value Is Nothing OrElse IsDBNull(value), "", CDbl(value).ToString(Globalization.CultureInfo.InvariantCulture))
            End Set
        End Property
    End Class

    ''' <summary>A date picker; its Value is the picked date without a time.</summary>
    Public Class DateTimePicker
        Inherits Control
        Friend Sub New(form As Form, def As XElement)
            MyBase.New(form, def, New SWF.DateTimePicker With {.Width = 130, .Format = SWF.DateTimePickerFormat.Short, .Value = Date.Today})
            AddHandler Picker.ValueChanged, Sub() CheckValue()
        End Sub
        Private ReadOnly Property Picker As SWF.DateTimePicker
            Get
                Return DirectCast(Inner, SWF.DateTimePicker)
            End Get
        End Property
        Public Overrides Property Value As Object
            Get
                Return Picker.Value.Date
            End Get
            Set(value As Object)
                If value Is Nothing OrElse IsDBNull(value) Then Return
                Picker.Value = CDate(value)
            End Set
        End Property
        Friend Overrides Function PrintText() As String
            Return CDate(Value).ToString("yyyy-MM-dd")
        End Function
    End Class

    ''' <summary>A font name chooser.</summary>
    Public Class FontPicker
        Inherits Control
        Friend Sub New(form As Form, def As XElement)
            MyBase.New(form, def, New SWF.ComboBox With {.Width = 160})
            Dim box = DirectCast(Inner, SWF.ComboBox)
            For Each f In System.Drawing.FontFamily.Families
                box.Items.Add(f.Name)
            Next
            AddHandler box.SelectedIndexChanged, Sub() CheckValue()
        End Sub
    End Class

    ''' <summary>A label; a bound Formatting handler decides its text from its value.</summary>
    Public Class Label
        Inherits Control
        Private _value As Object
        Friend Sub New(form As Form, def As XElement)
            MyBase.New(form, def, New SWF.Label With {.AutoSize = True})
        End Sub
        Public Overrides Property Text As String
            Get
                Return Inner.Text
            End Get
            Set(value As String)
                Inner.Text = If(value, "")
            End Set
        End Property
        Public Overrides Property Value As Object
            Get
                Return If(_value, Text)
            End Get
            Set(value As Object)
                _value = value
                Dim args As New FormattingEventArgs(Me, value)
                Raise("Formatting", args)
                Text = If(args.Text Is Nothing, "", args.Text.ToString())
            End Set
        End Property
        Friend Overrides Sub Loaded()
            MyBase.Loaded()
            If Def.Attribute("bind") Is Nothing AndAlso Handlers.ContainsKey("Formatting") Then Value = Inner.Text
        End Sub
        Friend Overrides Function PrintText() As String
            Return Text
        End Function
    End Class

    Public Class ProgressBar
        Inherits Control
        Friend Sub New(form As Form, def As XElement)
            MyBase.New(form, def, New SWF.ProgressBar With {.Width = 300})
        End Sub
        Private ReadOnly Property Bar As SWF.ProgressBar
            Get
                Return DirectCast(Inner, SWF.ProgressBar)
            End Get
        End Property
        Public Overrides Property Value As Object
            Get
                Return Bar.Value
            End Get
            Set(value As Object)
                Bar.Value = Math.Min(Math.Max(CInt(value), Bar.Minimum), Bar.Maximum)
            End Set
        End Property
        Public Property Minimum As Integer
            Get
                Return Bar.Minimum
            End Get
            Set(value As Integer)
                Bar.Minimum = value
            End Set
        End Property
        Public Property Maximum As Integer
            Get
                Return Bar.Maximum
            End Get
            Set(value As Integer)
                Bar.Maximum = Math.Max(value, Bar.Minimum)
            End Set
        End Property
    End Class

    ''' <summary>A group of controls.</summary>
    Public Class Panel
        Inherits Control
        Friend Sub New(form As Form, def As XElement)
            MyBase.New(form, def, Form.NewFlow())
            Inner.Width = CInt(If(CStr(def.Attribute("width")), "860"))
            Inner.Height = CInt(If(CStr(def.Attribute("height")), "40"))
            form.AddChildren(Inner, def)
        End Sub
    End Class

    Public Class TabPage
        Friend ReadOnly Page As SWF.TabPage
        Friend Sub New(p As SWF.TabPage)
            Page = p
        End Sub
        Public ReadOnly Property Text As String
            Get
                Return Page.Text
            End Get
        End Property
    End Class

    ''' <summary>Pages of controls; SelectedPageChanged follows a change of the selected page.</summary>
    Public Class TabControl
        Inherits Control
        Friend Sub New(form As Form, def As XElement)
            MyBase.New(form, def, New SWF.TabControl With {.Width = 860, .Height = 480})
            ' headers="false": another control (a side menu) picks the page; the tabs show no headers.
            If CStr(def.Attribute("headers")) = "false" Then
                Tabs.Appearance = SWF.TabAppearance.FlatButtons
                Tabs.SizeMode = SWF.TabSizeMode.Fixed
                Tabs.ItemSize = New System.Drawing.Size(0, 1)
            End If
            For Each p In def.Elements("Page")
                Dim page As New SWF.TabPage(CStr(p.Attribute("text")))
                Dim flow = Form.NewFlow()
                flow.Dock = SWF.DockStyle.Fill
                page.Controls.Add(flow)
                Tabs.TabPages.Add(page)
                form.AddChildren(flow, p)
            Next
            AddHandler Tabs.SelectedIndexChanged, Sub() If Suppress = 0 Then Fire("SelectedPageChanged")
        End Sub
        Private ReadOnly Property Tabs As SWF.TabControl
            Get
                Return DirectCast(Inner, SWF.TabControl)
            End Get
        End Property
        Public Property SelectedIndex As Integer
            Get
                Return Tabs.SelectedIndex
            End Get
            Set(value As Integer)
                If value = Tabs.SelectedIndex Then Return
                Suppress += 1
                Try
                    Tabs.SelectedIndex = value
                Finally
                    Suppress -= 1
                End Try
                Fire("SelectedPageChanged")
            End Set
        End Property
        Public ReadOnly Property SelectedPage As TabPage
            Get
                Return If(Tabs.SelectedTab Is Nothing, Nothing, New TabPage(Tabs.SelectedTab))
            End Get
        End Property
    End Class

    ''' <summary>Shows a document's text: the file its Address names.</summary>
    Public Class WebBrowser
        Inherits Control
        Private _address As String
        Friend Sub New(form As Form, def As XElement)
            MyBase.New(form, def, New SWF.TextBox With {.Multiline = True, .ReadOnly = True, .ScrollBars = SWF.ScrollBars.Both, .Width = 760, .Height = 420})
        End Sub
        Public Property Address As String
            Get
                Return _address
            End Get
            Set(value As String)
                _address = value
                Dim p = Local(value)
                ' This stub reads the address as a local file and shows its text verbatim in a
                ' read-only text box, or an empty box when no such file exists, whereas the real
                ' WebBrowser control navigates to the address and renders the page.
                Inner.Text = If(IO.File.Exists(p), IO.File.ReadAllText(p), "")
            End Set
        End Property
        ''' <summary>Prints the document (the printer stand-in).</summary>
        Public Sub Print()
            Printer.Output(Form.Name & "_" & Name, Inner.Text, False)
        End Sub
    End Class

    Public Class ViewerCommand
        Public Property Visible As Boolean = True
    End Class

    ''' <summary>Pictures of a record; here its commands are settings only.</summary>
    Public Class PictureViewer
        Inherits Control
        Friend Sub New(form As Form, def As XElement)
            MyBase.New(form, def, New SWF.PictureBox With {.Width = 200, .Height = 150, .BorderStyle = SWF.BorderStyle.FixedSingle})
        End Sub
        Friend Overrides Sub Loaded()
            MyBase.Loaded()
            Raise("BeforeGetImage", New BeforeGetImageEventArgs())
        End Sub
        Public ReadOnly Property AddCommand As New ViewerCommand
        Public ReadOnly Property DeleteCommand As New ViewerCommand
        Public ReadOnly Property ClearCommand As New ViewerCommand
        Public ReadOnly Property OpenCommand As New ViewerCommand
        Public ReadOnly Property FullViewCommand As New ViewerCommand
        Public ReadOnly Property ManagerCommand As New ViewerCommand
        Public ReadOnly Property SaveAsCommand As New ViewerCommand
        Public ReadOnly Property StretchCommand As New ViewerCommand
        Public ReadOnly Property UpdateCommand As New ViewerCommand
    End Class

End Namespace
