' Stand-in for the Foxtable host: tree, icon list, context menus, topic bar, chart and drop-down box
' controls on real System.Windows.Forms controls.

Namespace Foxtable.WinForm

    Public Class TreeNode
        Friend ReadOnly Node As SWF.TreeNode
        Friend Sub New(node As SWF.TreeNode)
            Me.Node = node
        End Sub
        Public ReadOnly Property Name As String
            Get
                Return Node.Name
            End Get
        End Property
        Public Property Text As String
            Get
                Return Node.Text
            End Get
            Set(value As String)
                Node.Text = value
            End Set
        End Property
        Public Overrides Function Equals(obj As Object) As Boolean
            Dim o = TryCast(obj, TreeNode)
            Return o IsNot Nothing AndAlso o.Node Is Node
        End Function
        Public Overrides Function GetHashCode() As Integer
            Return Node.GetHashCode()
        End Function
        Friend Shared Function [Of](n As SWF.TreeNode) As TreeNode
            Return If(n Is Nothing, Nothing, New TreeNode(n))
        End Function
        Public ReadOnly Property Nodes As TreeNodeCollection
            Get
                Return New TreeNodeCollection(Node.Nodes)
            End Get
        End Property
        Public ReadOnly Property Level As Integer
            Get
                Return Node.Level
            End Get
        End Property
        Public ReadOnly Property ParentNode As TreeNode
            Get
                Return [Of](Node.Parent)
            End Get
        End Property
        Public Sub ExpandAll()
            Node.ExpandAll()
        End Sub
        Public Sub Expand()
            Node.Expand()
        End Sub
        Public Sub Delete()
            Node.Remove()
        End Sub
    End Class

    Public Class TreeNodeCollection
        Private ReadOnly _nodes As SWF.TreeNodeCollection
        Friend Sub New(nodes As SWF.TreeNodeCollection)
            _nodes = nodes
        End Sub
        Public Function Add(name As Object, text As Object, image As String) As TreeNode
            Dim n = _nodes.Add(CStr(name), CStr(text), image)
            Return New TreeNode(n)
        End Function
        Default Public ReadOnly Property Item(index As Integer) As TreeNode
            Get
                Return New TreeNode(_nodes(index))
            End Get
        End Property
        Public ReadOnly Property Count As Integer
            Get
                Return _nodes.Count
            End Get
        End Property
        Public Sub Clear()
            _nodes.Clear()
        End Sub
    End Class

    ''' <summary>A tree. AfterSelect follows a new selected node (set by code too); renaming a node raises AfterTreeNodeEdit, which may cancel.</summary>
    Public Class TreeView
        Inherits Control
        Friend Sub New(form As Form, def As XElement)
            MyBase.New(form, def, New SWF.TreeView With {.Width = 220, .Height = 420, .LabelEdit = True, .HideSelection = False})
            AddHandler Tree.AfterSelect, Sub(s, e) If Suppress = 0 Then Raise("AfterSelect", New TreeViewEventArgs(form, Me, TreeNode.Of(e.Node)))
            AddHandler Tree.AfterLabelEdit, Sub(s, e)
                                                If e.Label IsNot Nothing AndAlso Not RenameNode(TreeNode.Of(e.Node), e.Label) Then e.CancelEdit = True
                                            End Sub
            AddHandler Tree.NodeMouseClick, Sub(s, e)
                                                Suppress += 1
                                                Tree.SelectedNode = e.Node
                                                Suppress -= 1
                                            End Sub
            AddHandler Tree.MouseDown, Sub(s, e) Raise("MouseDown", New ControlMouseEventArgs(form, Me, e.Button, e.X, e.Y))
        End Sub

        Friend ReadOnly Property Tree As SWF.TreeView
            Get
                Return DirectCast(Inner, SWF.TreeView)
            End Get
        End Property

        Public ReadOnly Property Nodes As TreeNodeCollection
            Get
                Return New TreeNodeCollection(Tree.Nodes)
            End Get
        End Property

        Public Property SelectedNode As TreeNode
            Get
                Return TreeNode.Of(Tree.SelectedNode)
            End Get
            Set(value As TreeNode)
                Dim n = If(value Is Nothing, Nothing, value.Node)
                If n Is Tree.SelectedNode Then Return
                Suppress += 1
                Try
                    Tree.SelectedNode = n
                Finally
                    Suppress -= 1
                End Try
                Raise("AfterSelect", New TreeViewEventArgs(Form, Me, value))
            End Set
        End Property

        Protected Overrides Sub OnInnerClick()
            Host.NoteInput()
        End Sub

        ''' <summary>The user renames a node: AfterTreeNodeEdit sees the old text and may cancel. False when cancelled.</summary>
        Public Function RenameNode(node As TreeNode, newText As String) As Boolean
            Dim a As New TreeNodeEditEventArgs(Form, Me, node, newText)
            Raise("AfterTreeNodeEdit", a)
            If a.Cancel Then Return False
            node.Text = newText
            Return True
        End Function

        Public Sub StopRedraw()
            Tree.BeginUpdate()
        End Sub
        Public Sub ResumeRedraw()
            Tree.EndUpdate()
        End Sub
        Public Sub ExpandAll()
            Tree.ExpandAll()
        End Sub
        Public Sub BeginEdit()
            If Tree.SelectedNode IsNot Nothing AndAlso Tree.IsHandleCreated Then Tree.SelectedNode.BeginEdit()
        End Sub
        Public Sub ShowContextStrip(x As Integer, y As Integer, strip As Strip)
            If Tree.IsHandleCreated AndAlso Tree.Visible Then strip.Menu.Show(Tree, x, y)
        End Sub
    End Class

    Public Class ListViewGroup
        Friend ReadOnly Group As SWF.ListViewGroup
        Friend Sub New(g As SWF.ListViewGroup)
            Group = g
        End Sub
        Public Property Name As String
            Get
                Return Group.Name
            End Get
            Set(value As String)
                Group.Name = value
            End Set
        End Property
        Public Property Text As String
            Get
                Return Group.Header
            End Get
            Set(value As String)
                Group.Header = value
            End Set
        End Property
    End Class

    Public Class ListViewRow
        Friend ReadOnly Item As SWF.ListViewItem
        Friend Sub New(i As SWF.ListViewItem)
            Item = i
        End Sub
        Public Property Name As String
            Get
                Return Item.Name
            End Get
            Set(value As String)
                Item.Name = value
            End Set
        End Property
        Public Property Text As String
            Get
                Return Item.Text
            End Get
            Set(value As String)
                Item.Text = value
            End Set
        End Property
        Public Property ImageKey As String
            Get
                Return Item.ImageKey
            End Get
            Set(value As String)
                Item.ImageKey = value
            End Set
        End Property
        Public Property Tag As Object
            Get
                Return Item.Tag
            End Get
            Set(value As Object)
                Item.Tag = value
            End Set
        End Property
        Public Property ToolTipText As String
            Get
                Return Item.ToolTipText
            End Get
            Set(value As String)
                Item.ToolTipText = value
            End Set
        End Property
        ''' <summary>The Name of the row's group.</summary>
        Public Property Group As String
            Get
                Return If(Item.Group Is Nothing, "", Item.Group.Name)
            End Get
            Set(value As String)
                For Each g As SWF.ListViewGroup In Item.ListView.Groups
                    If g.Name = value Then Item.Group = g
                Next
            End Set
        End Property
        Public Sub Delete()
            Item.Remove()
        End Sub
    End Class

    Public Class ListViewGroups
        Private ReadOnly _lv As SWF.ListView
        Friend Sub New(lv As SWF.ListView)
            _lv = lv
        End Sub
        Public Function Add() As ListViewGroup
            Dim g As New SWF.ListViewGroup()
            _lv.Groups.Add(g)
            Return New ListViewGroup(g)
        End Function
        Public Sub Clear()
            _lv.Groups.Clear()
        End Sub
        Default Public ReadOnly Property Item(index As Integer) As ListViewGroup
            Get
                Return New ListViewGroup(_lv.Groups(index))
            End Get
        End Property
    End Class

    Public Class ListViewRows
        Private ReadOnly _lv As SWF.ListView
        Friend Sub New(lv As SWF.ListView)
            _lv = lv
        End Sub
        Public Function Add() As ListViewRow
            Return New ListViewRow(_lv.Items.Add(""))
        End Function
        Public Sub Clear()
            _lv.Items.Clear()
        End Sub
        Default Public ReadOnly Property Item(index As Integer) As ListViewRow
            Get
                Return New ListViewRow(_lv.Items(index))
            End Get
        End Property
        Public ReadOnly Property Count As Integer
            Get
                Return _lv.Items.Count
            End Get
        End Property
    End Class

    Public Class ListViewImages
        Private ReadOnly _lv As SWF.ListView
        Friend Sub New(lv As SWF.ListView)
            _lv = lv
        End Sub
        Public Sub AddImage(key As String, file As String, largeFile As String)
            If Not _lv.SmallImageList.Images.ContainsKey(key) Then _lv.SmallImageList.Images.Add(key, Host.Image(file))
            AddLargeImage(key, largeFile)
        End Sub
        Public Sub AddLargeImage(key As String, file As String)
            If Not _lv.LargeImageList.Images.ContainsKey(key) Then _lv.LargeImageList.Images.Add(key, Host.Image(file))
        End Sub
    End Class

    ''' <summary>An icon list with groups. Current is the selected row; Position its index.</summary>
    Public Class ListView
        Inherits Control
        Private _pos As Integer = -1
        Friend Sub New(form As Form, def As XElement)
            MyBase.New(form, def, New SWF.ListView With {.Width = 760, .Height = 420, .View = SWF.View.LargeIcon, .MultiSelect = False, .HideSelection = False, .ShowItemToolTips = True,
                       .LargeImageList = New SWF.ImageList With {.ImageSize = New System.Drawing.Size(32, 32)}, .SmallImageList = New SWF.ImageList})
            AddHandler Lv.SelectedIndexChanged, Sub()
                                                    If Suppress > 0 Then Return
                                                    If Lv.SelectedIndices.Count > 0 Then _pos = Lv.SelectedIndices(0)
                                                    Fire("SelectedIndexChanged")
                                                End Sub
            AddHandler Lv.ItemMouseHover, Sub(s, e) Raise("RowMouseHover", New ListViewRowEventArgs(form, Me, New ListViewRow(e.Item)))
        End Sub

        Friend ReadOnly Property Lv As SWF.ListView
            Get
                Return DirectCast(Inner, SWF.ListView)
            End Get
        End Property

        Public ReadOnly Property Groups As ListViewGroups
            Get
                Return New ListViewGroups(Lv)
            End Get
        End Property
        Public ReadOnly Property Rows As ListViewRows
            Get
                Return New ListViewRows(Lv)
            End Get
        End Property
        Public ReadOnly Property Images As ListViewImages
            Get
                Return New ListViewImages(Lv)
            End Get
        End Property
        Public Property View As SWF.View
            Get
                Return Lv.View
            End Get
            Set(value As SWF.View)
                Lv.View = value
            End Set
        End Property
        Public Sub StopRedraw()
            Lv.BeginUpdate()
        End Sub
        Public Sub ResumeRedraw()
            Lv.EndUpdate()
            If _pos >= Lv.Items.Count Then _pos = -1
        End Sub

        Public Property Position As Integer
            Get
                If _pos >= Lv.Items.Count Then _pos = -1
                Return _pos
            End Get
            Set(value As Integer)
                If Lv.Items.Count = 0 Then
                    _pos = -1
                    Return
                End If
                _pos = Math.Min(Math.Max(value, 0), Lv.Items.Count - 1)
                Suppress += 1
                Try
                    Lv.Items(_pos).Selected = True
                    Lv.Items(_pos).Focused = True
                Finally
                    Suppress -= 1
                End Try
            End Set
        End Property

        Public ReadOnly Property Current As ListViewRow
            Get
                Dim p = Position
                Return If(p < 0, Nothing, New ListViewRow(Lv.Items(p)))
            End Get
        End Property

        ''' <summary>The user clicks (or double-clicks) the row at the index.</summary>
        Public Sub ClickRow(index As Integer, Optional doubleClick As Boolean = False)
            Position = index
            Fire("SelectedIndexChanged")
            Fire("Click")
            If doubleClick Then Fire("DoubleClick")
        End Sub

        ''' <summary>The mouse rests on the row at the index.</summary>
        Public Sub HoverRow(index As Integer)
            Raise("RowMouseHover", New ListViewRowEventArgs(Form, Me, New ListViewRow(Lv.Items(index))))
        End Sub

        Protected Overrides Sub OnInnerClick()
            Host.NoteInput()
            If Lv.SelectedIndices.Count > 0 Then _pos = Lv.SelectedIndices(0)
            Fire("Click")
        End Sub
    End Class

    Public Class StripItem
        Friend ReadOnly Item As SWF.ToolStripItem
        Private ReadOnly _strip As Strip
        Friend Sub New(strip As Strip, item As SWF.ToolStripItem)
            _strip = strip
            Me.Item = item
        End Sub
        Public ReadOnly Property Name As String
            Get
                Return Item.Name
            End Get
        End Property
        Public Property Text As String
            Get
                Return Item.Text
            End Get
            Set(value As String)
                Item.Text = value
            End Set
        End Property
        Public Property Visible As Boolean
            Get
                Return Item.Available
            End Get
            Set(value As Boolean)
                Item.Available = value
            End Set
        End Property
        ''' <summary>The user clicks this menu item.</summary>
        Public Sub PerformClick()
            _strip.Clicked(Me)
        End Sub
    End Class

    ''' <summary>A context menu of a form; ItemClick gets the clicked item.</summary>
    Public Class Strip
        Friend ReadOnly Menu As New SWF.ContextMenuStrip
        Private ReadOnly _form As Form
        Private ReadOnly _handlers As Dictionary(Of String, MethodInfo)
        Private ReadOnly _items As New Dictionary(Of String, StripItem)(StringComparer.OrdinalIgnoreCase)

        Friend Sub New(form As Form, def As XElement)
            _form = form
            _handlers = Form.BindEvents(def, form.Part)
            For Each i In def.Elements("Item")
                Dim text = If(CStr(i.Attribute("text")), CStr(i.Attribute("name")))
                Dim ti As SWF.ToolStripItem = If(text = "-", DirectCast(New SWF.ToolStripSeparator(), SWF.ToolStripItem), New SWF.ToolStripMenuItem(text))
                ti.Name = CStr(i.Attribute("name"))
                Dim si As New StripItem(Me, ti)
                AddHandler ti.Click, Sub() Clicked(si)
                Menu.Items.Add(ti)
                _items(ti.Name) = si
            Next
        End Sub

        Public ReadOnly Property Items(name As String) As StripItem
            Get
                Dim i As StripItem = Nothing
                If Not _items.TryGetValue(name, i) Then Throw New ArgumentException("菜单中没有 " & name)
                Return i
            End Get
        End Property

        Public Sub Close()
            Menu.Close()
        End Sub

        Friend Sub Clicked(item As StripItem)
            Host.NoteInput()
            Dim m As MethodInfo = Nothing
            If _handlers.TryGetValue("ItemClick", m) Then Host.Invoke(m, New StripItemEventArgs(_form, Me, item))
        End Sub
    End Class

    Public Class TopicLink
        Friend ReadOnly Label As SWF.LinkLabel
        Private ReadOnly _bar As TopicBar
        Friend Sub New(bar As TopicBar, label As SWF.LinkLabel)
            _bar = bar
            Me.Label = label
        End Sub
        Public ReadOnly Property Name As String
            Get
                Return Label.Name
            End Get
        End Property
        Public Property Text As String
            Get
                Return Label.Text
            End Get
            Set(value As String)
                Label.Text = value
            End Set
        End Property
        ''' <summary>
        ''' ImageFile is only stored here and no image appears beside the link, unlike Foxtable's
        ''' topic bar, which shows the link's image.
        ''' </summary>
        Public Property ImageFile As String
        ''' <summary>The user clicks this link.</summary>
        Public Sub PerformClick()
            _bar.Clicked(Me)
        End Sub
    End Class

    ''' <summary>A list that is also indexed by its items' names (the pages of a topic bar, the links of a page).</summary>
    Public Class NamedList(Of T)
        Implements IEnumerable(Of T)
        Friend ReadOnly List As New List(Of T)
        Private ReadOnly _nameOf As Func(Of T, String)
        Friend Sub New(name As Func(Of T, String))
            _nameOf = name
        End Sub
        Default Public ReadOnly Property Item(name As String) As T
            Get
                Dim i = List.FindIndex(Function(x) _nameOf(x) = name)
                If i < 0 Then Throw New ArgumentException("没有 " & name)
                Return List(i)
            End Get
        End Property
        Public Function GetEnumerator() As IEnumerator(Of T) Implements IEnumerable(Of T).GetEnumerator
            Return List.GetEnumerator()
        End Function
        Private Function GetEnumerator1() As IEnumerator Implements IEnumerable.GetEnumerator
            Return GetEnumerator()
        End Function
    End Class

    Public Class TopicPage
        Public Property Name As String
        Public Property Text As String
        Public ReadOnly Property Links As New NamedList(Of TopicLink)(Function(l) l.Name)
    End Class

    ''' <summary>Pages of links; LinkClick gets the clicked link.</summary>
    Public Class TopicBar
        Inherits Control
        Public ReadOnly Property Pages As New NamedList(Of TopicPage)(Function(p) p.Name)
        Friend Sub New(form As Form, def As XElement)
            MyBase.New(form, def, New SWF.FlowLayoutPanel With {.FlowDirection = SWF.FlowDirection.TopDown, .WrapContents = False, .AutoScroll = True, .Width = 220, .Height = 460})
            For Each p In def.Elements("Page")
                Dim page As New TopicPage With {.Name = CStr(p.Attribute("name")), .Text = If(CStr(p.Attribute("text")), CStr(p.Attribute("name")))}
                Inner.Controls.Add(New SWF.Label With {.Text = page.Text, .AutoSize = True, .Font = New System.Drawing.Font(SWF.Control.DefaultFont, System.Drawing.FontStyle.Bold)})
                For Each l In p.Elements("Link")
                    Dim label As New SWF.LinkLabel With {.Name = CStr(l.Attribute("name")), .Text = If(CStr(l.Attribute("text")), CStr(l.Attribute("name"))), .AutoSize = True}
                    Dim link As New TopicLink(Me, label)
                    AddHandler label.LinkClicked, Sub() Clicked(link)
                    page.Links.List.Add(link)
                    Inner.Controls.Add(label)
                Next
                Pages.List.Add(page)
            Next
        End Sub
        Friend Sub Clicked(link As TopicLink)
            Host.NoteInput()
            Raise("LinkClick", New TopicLinkEventArgs(Form, Me, link))
        End Sub
    End Class

    Public Class ChartData
        Public Property DataField As String
    End Class

    Public Class ChartValues
        Inherits ChartData
        Private ReadOnly _series As ChartSeries
        Private ReadOnly _values As New Dictionary(Of Integer, Object)
        Friend Sub New(series As ChartSeries)
            _series = series
        End Sub
        ''' <summary>The i-th value: set directly, or read from the DataField of the chart's data table.</summary>
        Default Public Property Item(index As Integer) As Object
            Get
                Dim v As Object = Nothing
                If _values.TryGetValue(index, v) Then Return v
                If DataField IsNot Nothing AndAlso _series.Chart.DataSource IsNot Nothing Then Return Host.FindTable(_series.Chart.DataSource).Rows(index)(DataField)
                Return Nothing
            End Get
            Set(value As Object)
                _values(index) = value
                _series.Chart.Inner.Invalidate()
            End Set
        End Property
    End Class

    Public Class ChartSeries
        Friend ReadOnly Chart As Chart
        Friend Sub New(chart As Chart)
            Me.Chart = chart
            Y = New ChartValues(Me)
        End Sub
        Public Property Text As String
        Public Property DataLabelText As String
        Public Property Length As Integer
        Public ReadOnly Property X As New ChartData
        Public ReadOnly Property Y As ChartValues

        ''' <summary>Each point as the chart shows it: its X value, then its label with {#YVAL} standing for its value.</summary>
        Friend Function Points() As List(Of String)
            Dim src = If(Chart.DataSource Is Nothing OrElse Y.DataField Is Nothing, Nothing, Host.FindTable(Chart.DataSource))
            Dim l As New List(Of String)
            For i = 0 To If(src Is Nothing, Length, src.Rows.Count) - 1
                Dim label = If(DataLabelText, "").Replace("{#YVAL}", Host.CellText(Y(i)))
                l.Add(If(src Is Nothing OrElse X.DataField Is Nothing, label, Host.CellText(src.Rows(i)(X.DataField)) & ": " & label))
            Next
            Return l
        End Function
    End Class

    Public Class SeriesList
        Friend ReadOnly List As New List(Of ChartSeries)
        Private ReadOnly _chart As Chart
        Friend Sub New(chart As Chart)
            _chart = chart
        End Sub
        Public Function Add() As ChartSeries
            Dim s As New ChartSeries(_chart)
            List.Add(s)
            _chart.Inner.Invalidate()
            Return s
        End Function
        Public Sub Clear()
            List.Clear()
            _chart.Inner.Invalidate()
        End Sub
        Public ReadOnly Property Count As Integer
            Get
                Return List.Count
            End Get
        End Property
        Default Public ReadOnly Property Item(index As Integer) As ChartSeries
            Get
                Return List(index)
            End Get
        End Property
    End Class

    ''' <summary>A chart stand-in (a renderer is not rebuilt): it keeps the series and lists them as text, point by point.</summary>
    Public Class Chart
        Inherits Control
        ''' <summary>
        ''' ChartType, VisualEffect, the legend settings, BarClusterWidth and HeaderFont are only
        ''' stored here and change nothing that is drawn, whereas Foxtable's chart uses them to
        ''' render the plot.
        ''' </summary>
        Public Property ChartType As ChartTypeEnum
        Public Property DataSource As String
        Public ReadOnly Property SeriesList As SeriesList
        Public Property VisualEffect As Boolean
        Public Property LegendVisible As Boolean
        Public Property LegendCompass As CompassEnum
        Public Property BarClusterWidth As Integer
        Public Property HeaderText As String = ""
        Public Property HeaderFont As System.Drawing.Font
        Friend Sub New(form As Form, def As XElement)
            MyBase.New(form, def, New SWF.Panel With {.Width = 640, .Height = 420, .BorderStyle = SWF.BorderStyle.FixedSingle})
            SeriesList = New SeriesList(Me)
            AddHandler Inner.Paint, Sub(s, e) e.Graphics.DrawString(Text, SWF.Control.DefaultFont, System.Drawing.Brushes.Black, New System.Drawing.RectangleF(4, 4, Inner.Width - 8, Inner.Height - 8))
        End Sub

        ''' <summary>What the chart shows: its header, then a line per series with its points.</summary>
        Public Overrides Property Text As String
            Get
                Dim s As New System.Text.StringBuilder(HeaderText)
                For Each sr In SeriesList.List
                    s.AppendLine().Append(sr.Text).Append("  ").Append(String.Join("  ", sr.Points()))
                Next
                Return s.ToString()
            End Get
            Set(value As String)
                HeaderText = value
            End Set
        End Property
    End Class

    ''' <summary>A box whose drop-down is another form (form="…"); that form's DropDownClosed tells whether a pick was made.</summary>
    Public Class DropDownBox
        Inherits Control
        Private ReadOnly _box As New SWF.TextBox With {.Width = 140}
        Friend DropDownForm As Form
        Friend Sub New(form As Form, def As XElement)
            MyBase.New(form, def, New SWF.FlowLayoutPanel With {.Width = 180, .Height = 28, .WrapContents = False})
            Dim btn As New SWF.Button With {.Text = "▼", .Width = 26}
            AddHandler btn.Click, Sub() OpenDropDown()
            Inner.Controls.Add(_box)
            Inner.Controls.Add(btn)
        End Sub
        Public Overrides Property Text As String
            Get
                Return _box.Text
            End Get
            Set(value As String)
                _box.Text = If(value, "")
                CheckValue()
            End Set
        End Property
        ''' <summary>The user opens the drop-down: its form opens under this box.</summary>
        Public Sub OpenDropDown()
            Host.NoteInput()
            DropDownForm = Host.Forms(CStr(Def.Attribute("form")))
            DropDownForm.DropDownBox = Me
            DropDownForm.Open()
        End Sub
        ''' <summary>Closes the drop-down with a pick: its form's DropDownClosed gets Selected = True.</summary>
        Public Sub CloseDropdown()
            Dim f = DropDownForm
            If f Is Nothing Then Return
            f.Raise("DropDownClosed", New DropDownClosedEventArgs(f, True))
            f.Close()
        End Sub
        Friend Overrides Function PrintText() As String
            Return Text
        End Function
    End Class

End Namespace
