' Stand-in for the Foxtable host: the data layer (DataTable, DataRow, DataCol) over System.Data.
' A project table loads from and saves to a System.Data XML file under the project's data folder;
' its data events reach the module UserCode of the part bound to it.

Namespace Foxtable

    Public Class DataTable
        Friend Const IdentifyCol As String = "_Identify"
        Friend ReadOnly Base As SD.DataTable
        Friend Part As String
        Friend FilePath As String
        Friend Quiet As Integer
        Friend ReadOnly Views As New List(Of Table)
        Friend ReadOnly ComboLists As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
        Friend ReadOnly Captions As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
        Friend ReadOnly ReadOnlyCols As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
        Public Property AllowInitialize As Boolean

        Friend Sub New(base As SD.DataTable)
            Me.Base = base
            AddHandler base.ColumnChanging, AddressOf OnColumnChanging
            AddHandler base.ColumnChanged, AddressOf OnColumnChanged
            AddHandler base.RowChanged, AddressOf OnRowChanged
            AddHandler base.RowDeleted, AddressOf OnRowDeleted
        End Sub

        Public Property Name As String
            Get
                Return Base.TableName
            End Get
            Friend Set(value As String)
                Base.TableName = value
            End Set
        End Property

        Public ReadOnly Property DataRows As DataRowCollection
            Get
                Return New DataRowCollection(Me)
            End Get
        End Property

        ' ---- values: nulls read as the column type's empty value, as the code compares them ----
        Friend Shared Function GetValue(r As SD.DataRow, name As String) As Object
            Dim c = r.Table.Columns(name)
            If c Is Nothing Then Throw New ArgumentException("列 " & name & " 不存在于表 " & r.Table.TableName)
            Dim v As Object
            If r.RowState = SD.DataRowState.Deleted Then
                v = r(c, SD.DataRowVersion.Original)
            Else
                v = r(c)
            End If
            If IsDBNull(v) Then Return EmptyOf(c.DataType)
            Return v
        End Function

        Friend Shared Function EmptyOf(t As Type) As Object
            If t Is GetType(String) Then Return ""
            If t Is GetType(Boolean) Then Return False
            If t Is GetType(DateTime) OrElse t Is GetType(Object) Then Return Nothing
            If t.IsValueType Then Return Activator.CreateInstance(t)
            Return Nothing
        End Function

        Friend Shared Function ToStore(value As Object, t As Type) As Object
            If value Is Nothing OrElse IsDBNull(value) Then Return DBNull.Value
            If t.IsInstanceOfType(value) Then Return value
            If TypeOf value Is String AndAlso t IsNot GetType(String) AndAlso CStr(value).Trim() = "" Then Return DBNull.Value
            Return Conversions.ChangeType(value, t)
        End Function

        Friend Shared Sub SetValue(r As SD.DataRow, name As String, value As Object)
            Dim c = r.Table.Columns(name)
            If c Is Nothing Then Throw New ArgumentException("列 " & name & " 不存在于表 " & r.Table.TableName)
            r(c) = ToStore(value, c.DataType)
        End Sub

        ' ---- queries ----
        Public Function Find(filter As String) As DataRow
            Return Find(filter, "", 0)
        End Function

        Public Function Find(filter As String, sort As String) As DataRow
            Return Find(filter, sort, 0)
        End Function

        ''' <summary>The rows that match, in the sort's order, or else in the table's own row order.</summary>
        Friend Function Query(filter As String, sort As String) As SD.DataRow()
            Dim rows = Base.Select(If(filter, ""), If(sort, ""))
            If Not String.IsNullOrEmpty(sort) Then Return rows
            Dim hits As New HashSet(Of SD.DataRow)(rows)
            Return Base.Rows.Cast(Of SD.DataRow)().Where(Function(r) hits.Contains(r)).ToArray()
        End Function

        Public Function Find(filter As String, sort As String, index As Integer) As DataRow
            Dim rows = Query(filter, sort)
            If index < 0 OrElse index >= rows.Length Then Return Nothing
            Return New DataRow(Me, rows(index))
        End Function

        Public Function [Select](filter As String) As List(Of DataRow)
            Return [Select](filter, "")
        End Function

        Public Function [Select](filter As String, sort As String) As List(Of DataRow)
            Dim l As New List(Of DataRow)
            For Each r In Query(filter, sort)
                l.Add(New DataRow(Me, r))
            Next
            Return l
        End Function

        ''' <summary>An aggregate over the rows that match; Nothing where no row matches.</summary>
        Public Function Compute(expression As String, filter As String) As Object
            Dim v = Base.Compute(expression, If(filter, ""))
            If IsDBNull(v) Then Return Nothing
            Return v
        End Function

        Public Sub ReplaceFor(colName As String, value As Object, filter As String)
            For Each r In Base.Select(If(filter, ""))
                SetValue(r, colName, value)
            Next
        End Sub

        Public Sub DeleteFor()
            DeleteFor("")
        End Sub

        Public Sub DeleteFor(filter As String)
            For Each r In Base.Select(If(filter, ""))
                r.Delete()
            Next
        End Sub

        Public Function GetComboListString(colName As String, filter As String) As String
            Return GetComboListString(colName, filter, "")
        End Function

        Public Function GetComboListString(colName As String, filter As String, sort As String) As String
            Return String.Join("|", Distinct(colName, filter, sort).ConvertAll(Function(a) a(0)))
        End Function

        ''' <summary>The distinct combinations of the "a|b" columns, in order of first appearance.</summary>
        Public Function GetValues(colNames As String) As List(Of String())
            Return Distinct(colNames, "", "")
        End Function

        Public Function GetValues(colName As String, filter As String) As List(Of String)
            Return Distinct(colName, filter, "").ConvertAll(Function(a) a(0))
        End Function

        Public Function GetValues(colNames As String, filter As String, sort As String) As List(Of String())
            Return Distinct(colNames, filter, sort)
        End Function

        Private Function Distinct(colNames As String, filter As String, sort As String) As List(Of String())
            Dim names = colNames.Split("|"c)
            Dim seen As New HashSet(Of String)
            Dim result As New List(Of String())
            For Each r In Query(filter, sort)
                Dim vals(names.Length - 1) As String
                For i = 0 To names.Length - 1
                    vals(i) = CStr(GetValue(r, names(i)))
                Next
                If seen.Add(String.Join(ChrW(1), vals)) Then result.Add(vals)
            Next
            Return result
        End Function

        ' ---- changes ----
        Public Function AddNew() As DataRow
            Return New DataRow(Me, AddRow())
        End Function

        Public Function AddNew(count As Integer) As DataRow
            Dim last As DataRow = Nothing
            For i = 1 To count
                last = AddNew()
            Next
            Return last
        End Function

        Friend Function AddRow() As SD.DataRow
            Dim r = Base.NewRow()
            Quiet += 1
            Try
                If Base.Columns.Contains(IdentifyCol) Then
                    Dim max As Integer = 0
                    For Each x As SD.DataRow In Base.Rows
                        If x.RowState <> SD.DataRowState.Deleted AndAlso Not IsDBNull(x(IdentifyCol)) Then max = Math.Max(max, CInt(x(IdentifyCol)))
                    Next
                    r(IdentifyCol) = max + 1
                End If
            Finally
                Quiet -= 1
            End Try
            Host.RaiseData(Part, "DataRowAdding", New DataRowEventArgs(New DataRow(Me, r)))
            Base.Rows.Add(r)
            Host.RaiseData(Part, "DataRowAdded", New DataRowEventArgs(New DataRow(Me, r)))
            Return r
        End Function

        ''' <summary>Writes the table to its file and makes the written state the one RejectChanges returns to.</summary>
        Public Sub Save()
            Base.AcceptChanges()
            WriteFile(Base)
        End Sub

        Friend Sub WriteFile(t As SD.DataTable)
            If FilePath Is Nothing Then Return
            IO.Directory.CreateDirectory(IO.Path.GetDirectoryName(FilePath))
            t.WriteXml(FilePath, SD.XmlWriteMode.WriteSchema)
        End Sub

        ''' <summary>Saves one row: the file gets that row's current values and every other row as last saved.</summary>
        Friend Sub SaveRow(row As SD.DataRow)
            Dim copy = Base.Clone()
            For Each x As SD.DataRow In Base.Rows
                If x Is row Then
                    If x.RowState <> SD.DataRowState.Deleted Then copy.Rows.Add(x.ItemArray)
                ElseIf x.RowState = SD.DataRowState.Unchanged Then
                    copy.Rows.Add(x.ItemArray)
                ElseIf x.RowState = SD.DataRowState.Modified OrElse x.RowState = SD.DataRowState.Deleted Then
                    Dim vals(Base.Columns.Count - 1) As Object
                    For i = 0 To vals.Length - 1
                        vals(i) = x(i, SD.DataRowVersion.Original)
                    Next
                    copy.Rows.Add(vals)
                End If
            Next
            copy.AcceptChanges()
            WriteFile(copy)
            row.AcceptChanges()
        End Sub

        Public Sub RejectChanges()
            Quiet += 1
            Try
                Base.RejectChanges()
            Finally
                Quiet -= 1
            End Try
            RefreshViews()
        End Sub

        Friend Sub Load()
            Quiet += 1
            Try
                Base.Clear()
                If FilePath IsNot Nothing AndAlso IO.File.Exists(FilePath) Then Base.ReadXml(FilePath)
                Base.AcceptChanges()
            Finally
                Quiet -= 1
            End Try
        End Sub

        Friend Sub RefreshViews()
            For Each v In Views.ToArray()
                v.Rebuild()
            Next
        End Sub

        ''' <summary>
        ''' Does nothing in this stub, unlike Foxtable, where it suspends the table's redrawing
        ''' until ResumeRedraw.
        ''' </summary>
        Public Sub StopRedraw()
        End Sub

        Public Sub ResumeRedraw()
            For Each v In Views.ToArray()
                v.Redraw()
            Next
        End Sub

        ' ---- events from System.Data to the bound part, and to the views ----
        Private Sub OnColumnChanging(sender As Object, e As SD.DataColumnChangeEventArgs)
            If Quiet > 0 OrElse e.Row.RowState = SD.DataRowState.Detached OrElse e.Column.ColumnName = IdentifyCol Then Return
            Dim proposed = ToStore(e.ProposedValue, e.Column.DataType)
            If Object.Equals(e.Row(e.Column), proposed) Then Return
            Dim newValue = If(IsDBNull(proposed), EmptyOf(e.Column.DataType), proposed)
            Dim args As New DataColEventArgs(Me, New DataRow(Me, e.Row), New DataCol(e.Column), newValue, GetValue(e.Row, e.Column.ColumnName))
            Host.RaiseData(Part, "DataColChanging", args)
            If Not Object.Equals(args.NewValue, newValue) Then e.ProposedValue = ToStore(args.NewValue, e.Column.DataType)
        End Sub

        Private Sub OnColumnChanged(sender As Object, e As SD.DataColumnChangeEventArgs)
            If Quiet > 0 OrElse e.Row.RowState = SD.DataRowState.Detached OrElse e.Column.ColumnName = IdentifyCol Then Return
            Host.RaiseData(Part, "DataColChanged", New DataColEventArgs(Me, New DataRow(Me, e.Row), New DataCol(e.Column), GetValue(e.Row, e.Column.ColumnName), Nothing))
            For Each v In Views.ToArray()
                v.Redraw()
            Next
        End Sub

        Private Sub OnRowChanged(sender As Object, e As SD.DataRowChangeEventArgs)
            If e.Action = SD.DataRowAction.Add Then
                For Each v In Views.ToArray()
                    v.OnRowAdded(e.Row)
                Next
            End If
        End Sub

        Private Sub OnRowDeleted(sender As Object, e As SD.DataRowChangeEventArgs)
            For Each v In Views.ToArray()
                v.OnRowRemoved(e.Row)
            Next
        End Sub
    End Class

    Public Class DataRowCollection
        Implements IEnumerable(Of DataRow)
        Private ReadOnly _t As DataTable

        Friend Sub New(t As DataTable)
            _t = t
        End Sub

        Private Function Live() As List(Of SD.DataRow)
            Dim l As New List(Of SD.DataRow)
            For Each r As SD.DataRow In _t.Base.Rows
                If r.RowState <> SD.DataRowState.Deleted AndAlso r.RowState <> SD.DataRowState.Detached Then l.Add(r)
            Next
            Return l
        End Function

        Public ReadOnly Property Count As Integer
            Get
                Return Live().Count
            End Get
        End Property

        Default Public ReadOnly Property Item(index As Integer) As DataRow
            Get
                Return New DataRow(_t, Live()(index))
            End Get
        End Property

        ''' <summary>Deletes every row; with save = True the empty table is saved at once.</summary>
        Public Sub Clear(save As Boolean)
            _t.DeleteFor("")
            If save Then _t.Save()
        End Sub

        Public Function GetEnumerator() As IEnumerator(Of DataRow) Implements IEnumerable(Of DataRow).GetEnumerator
            Return Live().ConvertAll(Function(r) New DataRow(_t, r)).GetEnumerator()
        End Function

        Private Function GetEnumerator1() As IEnumerator Implements IEnumerable.GetEnumerator
            Return GetEnumerator()
        End Function
    End Class

    Public Class DataCol
        Friend ReadOnly Base As SD.DataColumn
        Friend Sub New(c As SD.DataColumn)
            Base = c
        End Sub
        Public ReadOnly Property Name As String
            Get
                Return Base.ColumnName
            End Get
        End Property
    End Class

    Public Class DataRow
        Friend ReadOnly Table As DataTable
        Friend ReadOnly Base As SD.DataRow

        Friend Sub New(t As DataTable, r As SD.DataRow)
            Table = t
            Base = r
        End Sub

        Default Public Property Item(name As String) As Object
            Get
                Return DataTable.GetValue(Base, name)
            End Get
            Set(value As Object)
                DataTable.SetValue(Base, name, value)
            End Set
        End Property

        Public Function IsNull(name As String) As Boolean
            Return IsDBNull(Base(name))
        End Function

        Public Sub Save()
            Table.SaveRow(Base)
        End Sub

        ''' <summary>The rows of the related table, through the relation declared in the project's tables.</summary>
        Public Function GetChildRows(tableName As String) As List(Of DataRow)
            Dim l As New List(Of DataRow)
            For Each rel As SD.DataRelation In Base.Table.ChildRelations
                If String.Equals(rel.ChildTable.TableName, tableName, StringComparison.OrdinalIgnoreCase) Then
                    Dim child = Host.DataTableOf(rel.ChildTable)
                    For Each r In Base.GetChildRows(rel)
                        l.Add(New DataRow(child, r))
                    Next
                End If
            Next
            Return l
        End Function

        Public Function GetParentRow(tableName As String) As DataRow
            For Each rel As SD.DataRelation In Base.Table.ParentRelations
                If String.Equals(rel.ParentTable.TableName, tableName, StringComparison.OrdinalIgnoreCase) Then
                    Dim r = Base.GetParentRow(rel)
                    If r IsNot Nothing Then Return New DataRow(Host.DataTableOf(rel.ParentTable), r)
                End If
            Next
            Return Nothing
        End Function

        Public Overrides Function Equals(obj As Object) As Boolean
            Dim o = TryCast(obj, DataRow)
            Return o IsNot Nothing AndAlso o.Base Is Base
        End Function

        Public Overrides Function GetHashCode() As Integer
            Return Base.GetHashCode()
        End Function
    End Class

End Namespace
