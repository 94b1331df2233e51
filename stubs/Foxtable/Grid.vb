' Stand-in for the Foxtable host: the grid that shows a Table in a DataGridView and raises the grid
' events (PrepareEdit, AfterEdit, Click, DoubleClick, DrawCell, KeyDown, MouseEnterCell/LeaveCell,
' BeforeShowContextMenu, BeforeDrawRow) into the part bound to the grid and the part of its table.

Namespace Foxtable

    ''' <summary>What a column Formatting handler gets as Sender: the tooltip it sets is shown on the cell.</summary>
    Public Class CellFormat
        Public Property ToolTip As String
    End Class

    Friend Class GridView
        Inherits SWF.DataGridView
        Friend View As Table
        Friend ReadOnly ColFormatting As New Dictionary(Of String, MethodInfo)(StringComparer.OrdinalIgnoreCase)
        Private _items As New List(Of Object)
        Private _shown As New List(Of String)
        Private _filling As Integer
        Private ReadOnly _tip As New SWF.ToolTip
        Private Shared ReadOnly Dirty As New HashSet(Of GridView)
        Private Shared _flush As SWF.Timer

        Friend Sub New()
            ' A default DataGridView lets the user add and delete rows; here neither is allowed,
            ' so the grid's rows are only the ones Fill puts in.
            AllowUserToAddRows = False
            AllowUserToDeleteRows = False
            RowHeadersWidth = 24
            ' The current cell keeps dark text on a light mark, readable over the handlers' fills.
            DefaultCellStyle.SelectionBackColor = System.Drawing.Color.LightSteelBlue
            DefaultCellStyle.SelectionForeColor = System.Drawing.Color.Black
            Width = 860
            Height = 300
        End Sub

        Friend Sub Bind(v As Table)
            If View IsNot Nothing Then
                RemoveHandler View.Changed, AddressOf OnViewChanged
                RemoveHandler View.PositionChanged, AddressOf OnViewMoved
            End If
            View = v
            If v IsNot Nothing Then
                AddHandler v.Changed, AddressOf OnViewChanged
                AddHandler v.PositionChanged, AddressOf OnViewMoved
            End If
            Fill()
        End Sub

        Private Sub OnViewChanged(sender As Object, e As EventArgs)
            Dirty.Add(Me)
            If _flush Is Nothing Then
                _flush = New SWF.Timer With {.Interval = 30}
                AddHandler _flush.Tick, Sub()
                                            For Each g In Dirty.ToList()
                                                If Not g.IsDisposed Then g.Fill()
                                            Next
                                            Dirty.Clear()
                                        End Sub
                _flush.Start()
            End If
        End Sub

        Private Sub OnViewMoved(sender As Object, e As EventArgs)
            If _filling > 0 OrElse View Is Nothing OrElse View.Position < 0 OrElse ColumnCount = 0 Then Return
            Dim i = _items.IndexOf(View.RowList(View.Position))
            If i < 0 OrElse i >= RowCount Then Return
            _filling += 1
            Try
                CurrentCell = Rows(i).Cells(If(CurrentCell Is Nothing, FirstShown(), CurrentCell.ColumnIndex))
            Catch ex As Exception
            Finally
                _filling -= 1
            End Try
        End Sub

        Private Function FirstShown() As Integer
            For Each c As SWF.DataGridViewColumn In Columns
                If c.Visible Then Return c.Index
            Next
            Return 0
        End Function

        ''' <summary>Shows the view's rows and subtotal lines again.</summary>
        Friend Sub Fill()
            Dirty.Remove(Me)
            _filling += 1
            Try
                Rows.Clear()
                If View Is Nothing OrElse View.DataTable Is Nothing Then
                    Columns.Clear()
                    Return
                End If
                Dim cols = View.ShownCols()
                Dim names = cols.ConvertAll(Function(c) c.Name)
                If Not names.SequenceEqual(_shown) Then
                    Columns.Clear()
                    For Each c In cols
                        Dim gc As SWF.DataGridViewColumn = If(c.Base.DataType Is GetType(Boolean), New SWF.DataGridViewCheckBoxColumn(), New SWF.DataGridViewTextBoxColumn())
                        gc.Name = c.Name
                        gc.HeaderText = c.Caption.Substring(c.Caption.LastIndexOf("_"c) + 1)
                        Dim w As Integer
                        If View.Widths.TryGetValue(c.Name, w) AndAlso w > 0 Then gc.Width = w
                        ' A default DataGridView text column sorts when its header is clicked;
                        ' here no column does, so the shown order stays that of the view's
                        ' DisplayItems, which DataIndex relies on to map a grid row back to the
                        ' view.
                        gc.SortMode = SWF.DataGridViewColumnSortMode.NotSortable
                        Columns.Add(gc)
                    Next
                    _shown = names
                End If
                _items = View.DisplayItems()
                For Each entry In _items
                    Dim vals(cols.Count - 1) As Object
                    Dim line = TryCast(entry, SubtotalLine)
                    For i = 0 To cols.Count - 1
                        If line Is Nothing Then
                            Dim v = DirectCast(entry, System.Data.DataRow)(cols(i).Name)
                            vals(i) = If(cols(i).Base.DataType Is GetType(Boolean), DataTable.GetValue(DirectCast(entry, System.Data.DataRow), cols(i).Name), Host.CellText(v))
                        ElseIf line.Values.ContainsKey(cols(i).Name) Then
                            vals(i) = Host.CellText(line.Values(cols(i).Name))
                        ElseIf i = 0 Then
                            vals(i) = line.Caption
                        End If
                    Next
                    Dim n = Rows.Add(vals)
                    If line IsNot Nothing Then
                        Rows(n).ReadOnly = True
                        Rows(n).DefaultCellStyle.BackColor = System.Drawing.Color.LightYellow
                    Else
                        Dim args As New DrawRowEventArgs(View, If(View.DefaultRowHeight > 0, View.DefaultRowHeight, RowTemplate.Height))
                        Host.RaiseGrid(View, "BeforeDrawRow", args)
                        If args.Height > 0 Then Rows(n).Height = args.Height
                    End If
                Next
            Finally
                _filling -= 1
            End Try
            OnViewMoved(Nothing, Nothing)
        End Sub

        Private Function DataIndex(displayRow As Integer) As Integer
            If displayRow < 0 OrElse displayRow >= _items.Count Then Return -1
            Dim r = TryCast(_items(displayRow), System.Data.DataRow)
            Return If(r Is Nothing, -1, View.RowList.IndexOf(r))
        End Function

        Private Function Args(row As Integer, col As String) As RowColEventArgs
            View.Position = row
            Return New RowColEventArgs(View, View.Current, View.Cols(col))
        End Function

        ' ---- the user's actions on a cell, whether from the grid or from the caller ----
        Friend Function UserEdit(row As Integer, col As String, value As Object) As Boolean
            If Not CanEdit(row, col) Then Return False
            View.Rows(row)(col) = value
            AfterEdit(row, col)
            Return True
        End Function

        Friend Function CanEdit(row As Integer, col As String) As Boolean
            If Not View.AllowEdit OrElse View.DataTable.ReadOnlyCols.Contains(col) Then Return False
            Dim a = Args(row, col)
            Host.RaiseGrid(View, "PrepareEdit", a)
            Return Not a.Cancel
        End Function

        Friend Sub AfterEdit(row As Integer, col As String)
            Host.RaiseGrid(View, "AfterEdit", Args(row, col))
        End Sub

        Friend Sub UserClick(row As Integer, col As String, eventName As String, keys As SWF.Keys)
            Host.NoteInput()
            Host.ModifierKey = keys
            Host.RaiseGrid(View, eventName, Args(row, col))
        End Sub

        Friend Sub ShowTip(text As String)
            If IsHandleCreated Then _tip.SetToolTip(Me, text)
        End Sub

        ' ---- the DataGridView's own events ----
        Protected Overrides Sub OnCurrentCellChanged(e As EventArgs)
            MyBase.OnCurrentCellChanged(e)
            If _filling = 0 AndAlso CurrentCell IsNot Nothing Then
                Dim i = DataIndex(CurrentCell.RowIndex)
                If i >= 0 Then View.Position = i
            End If
        End Sub

        Protected Overrides Sub OnCellBeginEdit(e As SWF.DataGridViewCellCancelEventArgs)
            MyBase.OnCellBeginEdit(e)
            Dim i = DataIndex(e.RowIndex)
            If i < 0 OrElse Not CanEdit(i, Columns(e.ColumnIndex).Name) Then e.Cancel = True
        End Sub

        Protected Overrides Sub OnCurrentCellDirtyStateChanged(e As EventArgs)
            MyBase.OnCurrentCellDirtyStateChanged(e)
            ' A DataGridView check box normally leaves its new value uncommitted until the cell is
            ' left; committing on the dirty-state change makes CellValueChanged run at the click,
            ' so the row is written and AfterEdit raised at once.
            If IsCurrentCellDirty AndAlso TypeOf CurrentCell Is SWF.DataGridViewCheckBoxCell Then CommitEdit(SWF.DataGridViewDataErrorContexts.Commit)
        End Sub

        Protected Overrides Sub OnCellValueChanged(e As SWF.DataGridViewCellEventArgs)
            MyBase.OnCellValueChanged(e)
            If _filling > 0 OrElse e.RowIndex < 0 Then Return
            Dim i = DataIndex(e.RowIndex)
            If i < 0 Then Return
            Dim col = Columns(e.ColumnIndex).Name
            Try
                View.Rows(i)(col) = Rows(e.RowIndex).Cells(e.ColumnIndex).Value
            Catch ex As Exception
                SWF.MessageBox.Show(ex.Message, "提示")
            End Try
            AfterEdit(i, col)
        End Sub

        Protected Overrides Sub OnCellMouseClick(e As SWF.DataGridViewCellMouseEventArgs)
            MyBase.OnCellMouseClick(e)
            Dim i = DataIndex(e.RowIndex)
            If i >= 0 AndAlso e.ColumnIndex >= 0 Then
                If e.Button = SWF.MouseButtons.Right Then
                    Host.RaiseGrid(View, "BeforeShowContextMenu", New BeforeShowContextMenuEventArgs())
                Else
                    UserClick(i, Columns(e.ColumnIndex).Name, "Click", ModifierKeys)
                End If
            End If
        End Sub

        Protected Overrides Sub OnCellMouseDoubleClick(e As SWF.DataGridViewCellMouseEventArgs)
            MyBase.OnCellMouseDoubleClick(e)
            Dim i = DataIndex(e.RowIndex)
            If i >= 0 AndAlso e.ColumnIndex >= 0 Then UserClick(i, Columns(e.ColumnIndex).Name, "DoubleClick", ModifierKeys)
        End Sub

        Protected Overrides Sub OnCellMouseEnter(e As SWF.DataGridViewCellEventArgs)
            MyBase.OnCellMouseEnter(e)
            Dim i = DataIndex(e.RowIndex)
            If i >= 0 AndAlso e.ColumnIndex >= 0 Then Host.RaiseGrid(View, "MouseEnterCell", Args(i, Columns(e.ColumnIndex).Name))
        End Sub

        Protected Overrides Sub OnCellMouseLeave(e As SWF.DataGridViewCellEventArgs)
            MyBase.OnCellMouseLeave(e)
            Dim i = DataIndex(e.RowIndex)
            If i >= 0 AndAlso e.ColumnIndex >= 0 Then Host.RaiseGrid(View, "MouseLeaveCell", Args(i, Columns(e.ColumnIndex).Name))
        End Sub

        Protected Overrides Sub OnKeyDown(e As SWF.KeyEventArgs)
            MyBase.OnKeyDown(e)
            Host.NoteInput()
            Host.RaiseGrid(View, "KeyDown", New KeyEventArgs(e.KeyCode))
        End Sub

        Protected Overrides Sub OnCellFormatting(e As SWF.DataGridViewCellFormattingEventArgs)
            MyBase.OnCellFormatting(e)
            Dim m As MethodInfo = Nothing
            If e.ColumnIndex < 0 OrElse Not ColFormatting.TryGetValue(Columns(e.ColumnIndex).Name, m) Then Return
            Dim i = DataIndex(e.RowIndex)
            If i < 0 Then Return
            Dim a As New FormattingEventArgs(New CellFormat(), DataTable.GetValue(View.RowList(i), Columns(e.ColumnIndex).Name))
            Host.Invoke(m, a)
            e.Value = If(a.Text Is Nothing, "", a.Text.ToString())
            Rows(e.RowIndex).Cells(e.ColumnIndex).ToolTipText = DirectCast(a.Sender, CellFormat).ToolTip
            e.FormattingApplied = True
        End Sub

        Protected Overrides Sub OnCellPainting(e As SWF.DataGridViewCellPaintingEventArgs)
            MyBase.OnCellPainting(e)
            Dim i = DataIndex(e.RowIndex)
            If i < 0 OrElse e.ColumnIndex < 0 Then Return
            ' Only background (with selection) and content are painted, with the DrawCell handlers
            ' drawing between them. DataGridView would also draw the cell border, focus rectangle
            ' and error icon, and these are left out. Handled then stops its default painting from
            ' running.
            e.PaintBackground(e.ClipBounds, (e.State And SWF.DataGridViewElementStates.Selected) <> 0)
            Dim a As New DrawCellEventArgs(View, New Row(View, View.RowList(i)), View.Cols(Columns(e.ColumnIndex).Name), e.Graphics, e.CellBounds, If(e.FormattedValue Is Nothing, "", e.FormattedValue.ToString()))
            Host.RaiseGrid(View, "DrawCell", a)
            e.PaintContent(e.ClipBounds)
            e.Handled = True
        End Sub

        Protected Overrides Sub OnDataError(displayErrorDialogIfNoHandler As Boolean, e As SWF.DataGridViewDataErrorEventArgs)
            ' DataGridView would raise its DataError event and, with no handler, show an error
            ' dialog; this override does neither and sets ThrowException to False, so a value the
            ' cell cannot take passes without notice.
            e.ThrowException = False
        End Sub
    End Class

End Namespace

Namespace Foxtable.WinForm

    ''' <summary>A grid on a form: Tables("Form_Control") is its Table. table="…" shows a copy of a project table, view="…" a table's main view itself; otherwise code gives it a builder's DataSource. part="…" takes its grid and data events.</summary>
    Public Class TableControl
        Inherits Control
        Friend ReadOnly View As Foxtable.Table
        Private ReadOnly _ownView As Boolean

        Friend Sub New(form As Form, def As XElement)
            MyBase.New(form, def, New GridView())
            If def.Attribute("view") IsNot Nothing Then
                View = Host.FindTable(CStr(def.Attribute("view")))
                View.Grid = Me
                Grid.Bind(View)
                Return
            End If
            _ownView = True
            Dim gridName = form.Name & "_" & Name
            Dim part = CStr(def.Attribute("part"))
            Dim src = CStr(def.Attribute("table"))
            Dim dt As DataTable = If(String.IsNullOrEmpty(src), New DataTable(New System.Data.DataTable(gridName)) With {.Part = part}, Host.FindTable(src).DataTable)
            View = New Foxtable.Table(gridName, dt, part)
            View.Grid = Me
            If def.Attribute("cols") IsNot Nothing Then View.SetColVisibleWidth(CStr(def.Attribute("cols")))
            If CStr(def.Attribute("readonly")) = "true" Then View.AllowEdit = False
            For Each c In def.Elements("Col")
                Grid.ColFormatting(CStr(c.Attribute("name"))) = Host.Resolve(CStr(c.Attribute("Formatting")), form.Part)
            Next
            Host.Grids(gridName) = View
            Grid.Bind(View)
        End Sub

        Friend ReadOnly Property Grid As GridView
            Get
                Return DirectCast(Inner, GridView)
            End Get
        End Property

        Friend Sub Detach()
            If _ownView Then View.DataTable.Views.Remove(View) Else View.Grid = Nothing
            Grid.Bind(Nothing)
        End Sub

        ''' <summary>The Table this grid shows.</summary>
        Public ReadOnly Property Table As Foxtable.Table
            Get
                Return View
            End Get
        End Property

        ''' <summary>The user edits a cell: PrepareEdit may refuse; then the value is stored and AfterEdit raised. False when refused.</summary>
        Public Function EditCell(row As Integer, col As String, value As Object) As Boolean
            Return Grid.UserEdit(row, col, value)
        End Function

        ''' <summary>The user clicks a cell.</summary>
        Public Sub ClickCell(row As Integer, col As String)
            Grid.UserClick(row, col, "Click", SWF.Keys.None)
        End Sub

        ''' <summary>The user double-clicks a cell, holding the given modifier keys.</summary>
        Public Sub DoubleClickCell(row As Integer, col As String, Optional modifiers As SWF.Keys = SWF.Keys.None)
            Grid.UserClick(row, col, "DoubleClick", modifiers)
        End Sub

        ''' <summary>The mouse enters (True) or leaves (False) a cell.</summary>
        Public Sub HoverCell(row As Integer, col As String, enter As Boolean)
            Grid.UserClick(row, col, If(enter, "MouseEnterCell", "MouseLeaveCell"), SWF.Keys.None)
        End Sub

        ''' <summary>The user presses a key in the grid.</summary>
        Public Sub PressKey(key As SWF.Keys)
            Host.RaiseGrid(View, "KeyDown", New Foxtable.KeyEventArgs(key))
        End Sub

        ''' <summary>The text a column Formatting handler gives a cell.</summary>
        Public Function CellText(row As Integer, col As String) As String
            Dim m As MethodInfo = Nothing
            Dim v = View.Rows(row)(col)
            If Not Grid.ColFormatting.TryGetValue(col, m) Then Return Host.CellText(v)
            Dim a As New FormattingEventArgs(New CellFormat(), v)
            Host.Invoke(m, a)
            Return If(a.Text Is Nothing, "", a.Text.ToString())
        End Function

        Friend Sub SelectCell(row As Integer, col As Integer)
        End Sub

        Friend Sub ShowTip(text As String)
            Grid.ShowTip(text)
        End Sub

        Friend Sub BeginEditCurrent()
            Try
                If Grid.Visible AndAlso Grid.CurrentCell IsNot Nothing Then Grid.BeginEdit(True)
            Catch ex As Exception
            End Try
        End Sub

        Friend Sub EndEditCurrent()
            Try
                Grid.EndEdit()
            Catch ex As Exception
            End Try
        End Sub

        Friend Overrides Function PrintText() As String
            Return Printer.Rows(View).TrimEnd()
        End Function
    End Class

End Namespace
