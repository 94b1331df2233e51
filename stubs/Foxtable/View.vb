' Stand-in for the Foxtable host: Table (a view of a DataTable with Filter, Sort, Position and Current,
' shown by a grid), Row and Col, subtotals and print settings.

Namespace Foxtable

    ''' <summary>
    ''' Table keeps RowList, the rows of its DataTable that pass Filter, in Sort order. Attach,
    ''' Filter and Sort rebuild that list and keep the current row wherever it survives. Row, Col
    ''' and the two collections are fresh wrappers over RowList or the columns, and the Changed and
    ''' PositionChanged events tell the grid to redraw. Unlike Foxtable, which sends Print to a
    ''' printer, this stub writes the page as a text file.
    ''' </summary>
    Public Class Table
        Friend ReadOnly RowList As New List(Of SD.DataRow)
        Private _dt As DataTable
        Private ReadOnly _name As String
        Friend Part As String
        Friend Grid As WinForm.TableControl
        Private _filter As String = ""
        Private _sort As String = ""
        Private _pos As Integer = -1
        Private ReadOnly _cols As New Dictionary(Of String, Col)(StringComparer.OrdinalIgnoreCase)
        Friend Shown As List(Of String)
        Friend ReadOnly Widths As New Dictionary(Of String, Integer)(StringComparer.OrdinalIgnoreCase)
        Friend ReadOnly Lines As New List(Of SubtotalLine)
        Private _stopped As Integer
        Friend Event PositionChanged As EventHandler
        Friend Event Changed As EventHandler

        Public Property ExtendLastCol As Boolean
        Public Property AllowEdit As Boolean = True
        Public Property AllowResizeColumn As Boolean = True
        Public Property AllowMerge As Boolean
        Public Property ListMode As Boolean
        Public Property GrandTotal As Boolean
        Public Property TreeVisible As Boolean
        Public Property SpillNode As Boolean
        Public Property EnterKeyActionDown As Boolean
        Public Property GroupAboveData As Boolean
        Public Property MergeMode As MergeModeEnum
        Public Property MergeSort As String
        Public Property DefaultRowHeight As Integer
        Public ReadOnly Property MergeCols As New List(Of String)
        Public ReadOnly Property SubtotalGroups As New List(Of SubtotalGroup)
        Public ReadOnly Property PrintInfo As New PrintInfo
        ''' <summary>The text of the tooltip ShowToolTip last showed on the grid ("" once hidden).</summary>
        Public ReadOnly Property ToolTipText As String = ""

        Friend Sub New(name As String, dt As DataTable, part As String)
            _name = name
            Me.Part = part
            If dt IsNot Nothing Then Attach(dt)
        End Sub

        Public ReadOnly Property Name As String
            Get
                Return _name
            End Get
        End Property

        Public ReadOnly Property DataTable As DataTable
            Get
                Return _dt
            End Get
        End Property

        ''' <summary>Takes the table a builder made (BuildDataSource) as this grid's data.</summary>
        Public WriteOnly Property DataSource As Object
            Set(value As Object)
                Dim dt = DirectCast(value, DataTable)
                dt.Name = _name
                dt.Part = Part
                Attach(dt)
            End Set
        End Property

        Friend Sub Attach(dt As DataTable)
            If _dt IsNot Nothing Then _dt.Views.Remove(Me)
            _dt = dt
            dt.Views.Add(Me)
            _cols.Clear()
            Shown = Nothing
            Widths.Clear()
            Lines.Clear()
            _filter = ""
            _sort = ""
            _pos = -1
            Rebuild()
        End Sub

        Public Property Filter As String
            Get
                Return _filter
            End Get
            Set(value As String)
                _filter = If(value, "")
                Rebuild()
                Host.RaiseGrid(Me, "AfterFilter", New FilterEventArgs())
            End Set
        End Property

        Public Property Sort As String
            Get
                Return _sort
            End Get
            Set(value As String)
                _sort = If(value, "")
                Rebuild()
            End Set
        End Property

        Friend Sub Rebuild()
            Dim cur = If(_pos >= 0 AndAlso _pos < RowList.Count, RowList(_pos), Nothing)
            RowList.Clear()
            RowList.AddRange(_dt.Query(_filter, _sort))
            Lines.Clear()
            Dim i = If(cur Is Nothing, -1, RowList.IndexOf(cur))
            SetPos(If(i >= 0, i, If(RowList.Count > 0, 0, -1)), True)
            Redraw()
        End Sub

        Friend Sub OnRowAdded(r As SD.DataRow)
            If Not RowList.Contains(r) Then RowList.Add(r)
            If _pos < 0 Then SetPos(RowList.IndexOf(r), True)
            Redraw()
        End Sub

        Friend Sub OnRowRemoved(r As SD.DataRow)
            Dim i = RowList.IndexOf(r)
            If i < 0 Then Return
            RowList.RemoveAt(i)
            Lines.Clear()
            If i < _pos OrElse _pos >= RowList.Count Then SetPos(Math.Min(Math.Max(_pos - If(i < _pos, 1, 0), 0), RowList.Count - 1), True) Else SetPos(_pos, True)
            Redraw()
        End Sub

        Friend Sub Redraw()
            If _stopped = 0 Then RaiseEvent Changed(Me, EventArgs.Empty)
        End Sub

        Public Property Position As Integer
            Get
                Return _pos
            End Get
            Set(value As Integer)
                If RowList.Count = 0 Then value = -1 Else value = Math.Min(Math.Max(value, 0), RowList.Count - 1)
                SetPos(value, False)
            End Set
        End Property

        Private Sub SetPos(value As Integer, force As Boolean)
            If value = _pos AndAlso Not force Then Return
            _pos = value
            RaiseEvent PositionChanged(Me, EventArgs.Empty)
        End Sub

        Public ReadOnly Property Current As Row
            Get
                If _pos < 0 OrElse _pos >= RowList.Count Then Return Nothing
                Return New Row(Me, RowList(_pos))
            End Get
        End Property

        Public ReadOnly Property Rows As RowCollection
            Get
                Return New RowCollection(Me)
            End Get
        End Property

        Public ReadOnly Property Cols As ColCollection
            Get
                Return New ColCollection(Me)
            End Get
        End Property

        Friend Function ColOf(c As SD.DataColumn) As Col
            Dim col As Col = Nothing
            If Not _cols.TryGetValue(c.ColumnName, col) Then
                col = New Col(Me, c)
                _cols(c.ColumnName) = col
            End If
            Return col
        End Function

        ''' <summary>The columns the grid shows, in order: those SetColVisibleWidth named, or all.</summary>
        Friend Function ShownCols() As List(Of Col)
            Dim l As New List(Of Col)
            If Shown Is Nothing Then
                For Each c As SD.DataColumn In _dt.Base.Columns
                    If c.ColumnName <> DataTable.IdentifyCol Then l.Add(ColOf(c))
                Next
            Else
                For Each n In Shown
                    If _dt.Base.Columns.Contains(n) Then l.Add(ColOf(_dt.Base.Columns(n)))
                Next
            End If
            Return l
        End Function

        ''' <summary>"col|width|col|width…": shows these columns in this order and hides the rest.</summary>
        Public Sub SetColVisibleWidth(spec As String)
            Dim parts = spec.Split("|"c)
            Shown = New List(Of String)
            Widths.Clear()
            For i = 0 To parts.Length - 2 Step 2
                Shown.Add(parts(i))
                Widths(parts(i)) = CInt(Val(parts(i + 1)))
            Next
            Redraw()
        End Sub

        Public Function AddNew() As Row
            Dim r = _dt.AddRow()
            If Not RowList.Contains(r) Then RowList.Add(r)
            SetPos(RowList.IndexOf(r), True)
            Redraw()
            Return New Row(Me, r)
        End Function

        Public Function Compute(expression As String) As Object
            Dim v = _dt.Base.Compute(expression, _filter)
            If IsDBNull(v) Then Return Nothing
            Return v
        End Function

        Public Function FindRow(dr As DataRow) As Integer
            If dr Is Nothing Then Return -1
            Return RowList.IndexOf(dr.Base)
        End Function

        Public Function FindRow(filter As String) As Integer
            Dim hits As New HashSet(Of SD.DataRow)(_dt.Base.Select(filter))
            For i = 0 To RowList.Count - 1
                If hits.Contains(RowList(i)) Then Return i
            Next
            Return -1
        End Function

        ''' <summary>Selects a cell of the grid; its row becomes Current.</summary>
        Public Sub [Select](row As Integer, col As Integer)
            Position = row
            If Grid IsNot Nothing Then Grid.SelectCell(row, col)
        End Sub

        Public Sub ShowToolTip(text As String, row As Row, col As Col, duration As Integer)
            _ToolTipText = If(text, "")
            If Grid IsNot Nothing Then Grid.ShowTip(_ToolTipText)
        End Sub

        Public Sub HideToolTip()
            _ToolTipText = ""
            If Grid IsNot Nothing Then Grid.ShowTip("")
        End Sub

        Public Sub StopRedraw()
            _stopped += 1
        End Sub

        Public Sub ResumeRedraw()
            If _stopped > 0 Then _stopped -= 1
            Redraw()
        End Sub

        Public Sub Refresh()
            Redraw()
        End Sub

        Public Sub StartEditing()
            If Grid IsNot Nothing Then Grid.BeginEditCurrent()
        End Sub

        Public Sub FinishEditing()
            If Grid IsNot Nothing Then Grid.EndEditCurrent()
        End Sub

        Public Sub ClearSubtotal()
            Lines.Clear()
            Redraw()
        End Sub

        Public Sub Subtotal()
            Subtotal(True)
        End Sub

        ''' <summary>Adds a subtotal line after (or above) each run of rows with the same GroupOn value, per group; "*" is one run over all rows.</summary>
        Public Sub Subtotal(tree As Boolean)
            Lines.Clear()
            For Each g In SubtotalGroups
                Dim cols As New List(Of String)
                For Each n In If(g.TotalOn, "").Split(","c)
                    If n.Trim() <> "" AndAlso Not cols.Contains(n.Trim()) AndAlso _dt.Base.Columns.Contains(n.Trim()) Then cols.Add(n.Trim())
                Next
                Dim start = 0
                While start < RowList.Count
                    Dim key = If(g.GroupOn = "*", "", CStr(DataTable.GetValue(RowList(start), g.GroupOn)))
                    Dim last = start
                    While last + 1 < RowList.Count AndAlso (g.GroupOn = "*" OrElse CStr(DataTable.GetValue(RowList(last + 1), g.GroupOn)) = key)
                        last += 1
                    End While
                    Dim line As New SubtotalLine With {.Caption = String.Format(If(g.Caption, ""), key), .Row = If(GroupAboveData, start, last), .Above = GroupAboveData}
                    For Each c In cols
                        ' Aggregate is ignored in this stub, so every subtotal is a sum. Foxtable
                        ' instead honours the group's AggregateEnum, such as Average or Count.
                        Dim sum As Double = 0
                        For i = start To last
                            sum += CDbl(DataTable.GetValue(RowList(i), c))
                        Next
                        line.Values(c) = sum
                    Next
                    Lines.Add(line)
                    start = last + 1
                End While
            Next
            Redraw()
        End Sub

        ''' <summary>What the grid and the printer show, in order: data rows (SD.DataRow) and subtotal lines.</summary>
        Friend Function DisplayItems() As List(Of Object)
            Dim l As New List(Of Object)
            For i = 0 To RowList.Count - 1
                For Each ln In Lines
                    If ln.Above AndAlso ln.Row = i Then l.Add(ln)
                Next
                l.Add(RowList(i))
                For Each ln In Lines
                    If Not ln.Above AndAlso ln.Row = i Then l.Add(ln)
                Next
            Next
            If GrandTotal AndAlso RowList.Count > 0 Then
                Dim total As New SubtotalLine With {.Caption = "合计"}
                For Each c In ShownCols()
                    If c.GrandTotal Then
                        Dim sum As Double = 0
                        For Each r In RowList
                            sum += CDbl(DataTable.GetValue(r, c.Name))
                        Next
                        total.Values(c.Name) = sum
                    End If
                Next
                l.Add(total)
            End If
            Return l
        End Function

        Public Sub Print()
            Print(False, False)
        End Sub

        Public Sub Print(preview As Boolean)
            Print(preview, False)
        End Sub

        ''' <summary>The printer stand-in: the page goes to a file under the project's print folder; a preview also shows it.</summary>
        Public Sub Print(preview As Boolean, showDialog As Boolean)
            ' showDialog is ignored in this stub, so no print dialog ever appears, unlike
            ' Foxtable.
            Printer.PrintTable(Me, preview)
        End Sub
    End Class

    Friend Class SubtotalLine
        Public Caption As String
        Public Row As Integer
        Public Above As Boolean
        Public ReadOnly Values As New Dictionary(Of String, Double)(StringComparer.OrdinalIgnoreCase)
    End Class

    Public Class SubtotalGroup
        Public Property Aggregate As AggregateEnum
        Public Property GroupOn As String
        Public Property TotalOn As String
        Public Property Caption As String
    End Class

    Public Class RowCollection
        Implements IEnumerable(Of Row)
        Private ReadOnly _t As Table
        Friend Sub New(t As Table)
            _t = t
        End Sub
        Public ReadOnly Property Count As Integer
            Get
                Return _t.RowList.Count
            End Get
        End Property
        Default Public ReadOnly Property Item(index As Integer) As Row
            Get
                Return New Row(_t, _t.RowList(index))
            End Get
        End Property
        Public Function GetEnumerator() As IEnumerator(Of Row) Implements IEnumerable(Of Row).GetEnumerator
            Return _t.RowList.ToList().ConvertAll(Function(r) New Row(_t, r)).GetEnumerator()
        End Function
        Private Function GetEnumerator1() As IEnumerator Implements IEnumerable.GetEnumerator
            Return GetEnumerator()
        End Function
    End Class

    Public Class ColCollection
        Implements IEnumerable(Of Col)
        Private ReadOnly _t As Table
        Friend Sub New(t As Table)
            _t = t
        End Sub
        Private Function All() As List(Of Col)
            Dim l As New List(Of Col)
            For Each c As SD.DataColumn In _t.DataTable.Base.Columns
                If c.ColumnName <> DataTable.IdentifyCol Then l.Add(_t.ColOf(c))
            Next
            Return l
        End Function
        Default Public ReadOnly Property Item(name As String) As Col
            Get
                Dim c = _t.DataTable.Base.Columns(name)
                If c Is Nothing Then Throw New ArgumentException("列 " & name & " 不存在于表 " & _t.Name)
                Return _t.ColOf(c)
            End Get
        End Property
        Public Function GetEnumerator() As IEnumerator(Of Col) Implements IEnumerable(Of Col).GetEnumerator
            Return All().GetEnumerator()
        End Function
        Private Function GetEnumerator1() As IEnumerator Implements IEnumerable.GetEnumerator
            Return GetEnumerator()
        End Function
    End Class

    Public Class Row
        Private ReadOnly _t As Table
        Friend ReadOnly Base As SD.DataRow

        Friend Sub New(t As Table, r As SD.DataRow)
            _t = t
            Base = r
        End Sub

        Public ReadOnly Property Table As Table
            Get
                Return _t
            End Get
        End Property

        Default Public Property Item(name As String) As Object
            Get
                Return DataTable.GetValue(Base, name)
            End Get
            Set(value As Object)
                DataTable.SetValue(Base, name, value)
            End Set
        End Property

        Default Public Property Item(index As Integer) As Object
            Get
                Return DataTable.GetValue(Base, ColumnAt(index))
            End Get
            Set(value As Object)
                DataTable.SetValue(Base, ColumnAt(index), value)
            End Set
        End Property

        Private Function ColumnAt(index As Integer) As String
            Dim n As New List(Of String)
            For Each c As SD.DataColumn In Base.Table.Columns
                If c.ColumnName <> DataTable.IdentifyCol Then n.Add(c.ColumnName)
            Next
            Return n(index)
        End Function

        Public ReadOnly Property Index As Integer
            Get
                Return _t.RowList.IndexOf(Base)
            End Get
        End Property

        Public Function IsNull(name As String) As Boolean
            Return IsDBNull(Base(name))
        End Function

        Public Sub Save()
            _t.DataTable.SaveRow(Base)
        End Sub

        Public Sub Reject()
            Base.RejectChanges()
            _t.DataTable.RefreshViews()
        End Sub

        Public Sub Delete()
            Base.Delete()
        End Sub
    End Class

    Public Class Col
        Private ReadOnly _t As Table
        Friend ReadOnly Base As SD.DataColumn
        Private _comboList As String

        Friend Sub New(t As Table, c As SD.DataColumn)
            _t = t
            Base = c
        End Sub

        Public ReadOnly Property Name As String
            Get
                Return Base.ColumnName
            End Get
        End Property

        Public ReadOnly Property Caption As String
            Get
                Dim cap As String = Nothing
                If _t.DataTable.Captions.TryGetValue(Name, cap) Then Return cap
                Return Name
            End Get
        End Property

        Public ReadOnly Property Index As Integer
            Get
                Return Base.Ordinal
            End Get
        End Property

        Public ReadOnly Property IsNumeric As Boolean
            Get
                Select Case Type.GetTypeCode(Base.DataType)
                    Case TypeCode.Byte, TypeCode.SByte, TypeCode.Int16, TypeCode.Int32, TypeCode.Int64, TypeCode.UInt16, TypeCode.UInt32, TypeCode.UInt64, TypeCode.Single, TypeCode.Double, TypeCode.Decimal
                        Return True
                End Select
                Return False
            End Get
        End Property

        Public Property ComboList As String
            Get
                If _comboList IsNot Nothing Then Return _comboList
                Dim l As String = Nothing
                If _t.DataTable.ComboLists.TryGetValue(Name, l) Then Return l
                Return ""
            End Get
            Set(value As String)
                _comboList = value
            End Set
        End Property

        Public Property TextAlign As TextAlignEnum
        Public Property TextAlignFixed As TextAlignEnum
        Public Property GrandTotal As Boolean
        Public Property UsetBuildInEditor As Boolean
    End Class

    Public Class PrintInfo
        Public Property Title As String = ""
        Public Property SubTitle As String = ""
        Public Property PageFooter As String = ""
        Public Property PageFooterLine As Boolean
        Public Property PaperKind As Object
        Public Property FitIntoPage As Boolean
        Public Property LeftMargin As Double
        Public Property RightMargin As Double
        Public Property TopMargin As Double
        Public Property BottomMargin As Double
    End Class

End Namespace
