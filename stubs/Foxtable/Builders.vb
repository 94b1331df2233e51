' Stand-in for the Foxtable host: the table builders. Build() adds the result to the project as a
' temporary table reachable by its name; BuildDataSource() gives a table for a grid's DataSource.

Namespace Foxtable

    Public Class DataTableBuilder
        Private ReadOnly _name As String
        Private ReadOnly _cols As New List(Of Tuple(Of String, Type, String))

        Public Sub New(name As String)
            _name = name
        End Sub

        ''' <summary>
        ''' The caption argument is dropped in this stub, so the built table carries only its name,
        ''' unlike Foxtable, which keeps it as the table's caption.
        ''' </summary>
        Public Sub New(name As String, caption As String)
            _name = name
        End Sub

        Public Sub AddDef(name As String, type As Type)
            _cols.Add(Tuple.Create(name, type, name))
        End Sub

        ''' <summary>
        ''' The length is dropped in this stub, so a String column gets no maximum length, unlike
        ''' Foxtable, which applies it as the column's length.
        ''' </summary>
        Public Sub AddDef(name As String, type As Type, length As Integer)
            AddDef(name, type)
        End Sub

        ''' <summary>
        ''' The default value is dropped in this stub, so new rows start empty instead of with the
        ''' given default as in Foxtable.
        ''' </summary>
        Public Sub AddDef(name As String, type As Type, defaultValue As String, caption As String)
            _cols.Add(Tuple.Create(name, type, If(String.IsNullOrEmpty(caption), name, caption)))
        End Sub

        Public Sub AddDef(name As String, type As Type, length As Integer, defaultValue As String, caption As String)
            AddDef(name, type, defaultValue, caption)
        End Sub

        Public Sub Build()
            Host.AddTempTable(BuildDataSource())
        End Sub

        Public Sub Build(temporary As Boolean)
            Build()
        End Sub

        Public Function BuildDataSource() As Object
            Dim t As New SD.DataTable(_name)
            Dim dt As New DataTable(t)
            For Each c In _cols
                t.Columns.Add(c.Item1, c.Item2)
                dt.Captions(c.Item1) = c.Item3
            Next
            Return dt
        End Function
    End Class

    Public Class GroupDef
        Public ReadOnly Column As String
        Public ReadOnly Caption As String
        Public ReadOnly DateGroup As DateGroupEnum
        Public Sub New(column As String, caption As String, dateGroup As DateGroupEnum)
            Me.Column = column
            Me.Caption = caption
            Me.DateGroup = dateGroup
        End Sub
    End Class

    Public Class GroupDefs
        Friend ReadOnly Items As New List(Of GroupDef)
        Public Sub AddDef(column As String)
            Items.Add(New GroupDef(column, column, DateGroupEnum.None))
        End Sub
        Public Sub AddDef(column As String, caption As String)
            Items.Add(New GroupDef(column, caption, DateGroupEnum.None))
        End Sub
        Public Sub AddDef(column As String, dateGroup As DateGroupEnum, caption As String)
            Items.Add(New GroupDef(column, caption, dateGroup))
        End Sub
    End Class

    Public Class TotalDefs
        Friend ReadOnly Items As New List(Of GroupDef)
        Public Sub AddDef(column As String, caption As String, count As Boolean)
            Items.Add(New GroupDef(column, caption, DateGroupEnum.None))
        End Sub
        Public Sub AddDef(column As String, count As Boolean)
            Items.Add(New GroupDef(column, column, DateGroupEnum.None))
        End Sub
    End Class

    Friend Module GroupKeys
        ''' <summary>The group value of a row: a date column groups by the given part, or by the whole date when none is given.</summary>
        Function KeyOf(r As SD.DataRow, g As GroupDef) As Object
            Dim v = DataTable.GetValue(r, g.Column)
            If TypeOf v Is Date Then
                Dim d = CDate(v)
                Select Case g.DateGroup
                    Case DateGroupEnum.Year : Return d.Year
                    Case DateGroupEnum.Month : Return d.Month
                    Case DateGroupEnum.Day : Return d.Day
                End Select
            End If
            Return v
        End Function
    End Module

    ''' <summary>Rows of one (horizontal) group and one column per combination of the vertical groups, summing the total column.</summary>
    Public Class CrossTableBuilder
        Private ReadOnly _name As String
        Private ReadOnly _source As DataTable
        Public Property Filter As String = ""
        Public ReadOnly Property HGroups As New GroupDefs
        Public ReadOnly Property VGroups As New GroupDefs
        Public ReadOnly Property Totals As New TotalDefs
        Public Property HorizontalTotal As Boolean
        ''' <summary>
        ''' Subtotal is stored but never read in this stub, so no subtotal columns appear, unlike
        ''' Foxtable, which adds them when it is True.
        ''' </summary>
        Public Property Subtotal As Boolean

        Public Sub New(name As String, source As DataTable)
            _name = name
            _source = source
        End Sub

        Public Sub Build()
            Host.AddTempTable(BuildDataSource())
        End Sub

        Public Function BuildDataSource() As Object
            Dim t As New SD.DataTable(_name)
            Dim dt As New DataTable(t)
            Dim rows = _source.Query(Filter, "")
            For Each g In HGroups.Items
                Dim isDate = _source.Base.Columns(g.Column).DataType Is GetType(Date) AndAlso g.DateGroup <> DateGroupEnum.None
                t.Columns.Add(g.Caption, If(isDate, GetType(Integer), _source.Base.Columns(g.Column).DataType))
            Next
            ' Only the first total definition is summed in this stub, and any further ones are
            ' skipped, whereas Foxtable builds columns for each total.
            Dim total = If(Totals.Items.Count > 0, Totals.Items(0).Column, Nothing)
            Dim vcols As New List(Of String)
            For Each r In rows
                Dim parts As New List(Of String)
                For Each g In VGroups.Items
                    parts.Add(CStr(DataTable.GetValue(r, g.Column)))
                Next
                Dim n = String.Join("_", parts)
                If Not vcols.Contains(n) Then vcols.Add(n)
            Next
            For Each n In vcols
                t.Columns.Add(n, GetType(Double))
            Next
            If HorizontalTotal Then t.Columns.Add("合计", GetType(Double))
            Dim index As New Dictionary(Of String, SD.DataRow)
            For Each r In rows
                Dim keys As New List(Of Object)
                For Each g In HGroups.Items
                    keys.Add(KeyOf(r, g))
                Next
                Dim k = String.Join(ChrW(1), keys)
                Dim target As SD.DataRow = Nothing
                If Not index.TryGetValue(k, target) Then
                    target = t.NewRow()
                    For i = 0 To keys.Count - 1
                        target(i) = keys(i)
                    Next
                    For Each n In vcols
                        target(n) = 0.0
                    Next
                    If HorizontalTotal Then target("合计") = 0.0
                    t.Rows.Add(target)
                    index(k) = target
                End If
                Dim parts As New List(Of String)
                For Each g In VGroups.Items
                    parts.Add(CStr(DataTable.GetValue(r, g.Column)))
                Next
                Dim v = If(total Is Nothing, 1.0, CDbl(DataTable.GetValue(r, total)))
                target(String.Join("_", parts)) = CDbl(target(String.Join("_", parts))) + v
                If HorizontalTotal Then target("合计") = CDbl(target("合计")) + v
            Next
            t.AcceptChanges()
            Return dt
        End Function
    End Class

    ''' <summary>One row per distinct group value, summing each total column.</summary>
    Public Class GroupTableBuilder
        Private ReadOnly _name As String
        Private ReadOnly _source As DataTable
        Public Property Filter As String = ""
        Public ReadOnly Property Groups As New GroupDefs
        Public ReadOnly Property Totals As New TotalDefs

        Public Sub New(name As String, source As DataTable)
            _name = name
            _source = source
        End Sub

        Public Sub Build()
            Dim t As New SD.DataTable(_name)
            For Each g In Groups.Items
                t.Columns.Add(g.Caption, _source.Base.Columns(g.Column).DataType)
            Next
            For Each g In Totals.Items
                t.Columns.Add(g.Caption, GetType(Double))
            Next
            Dim index As New Dictionary(Of String, SD.DataRow)
            For Each r In _source.Query(Filter, "")
                Dim keys As New List(Of Object)
                For Each g In Groups.Items
                    keys.Add(DataTable.GetValue(r, g.Column))
                Next
                Dim k = String.Join(ChrW(1), keys)
                Dim target As SD.DataRow = Nothing
                If Not index.TryGetValue(k, target) Then
                    target = t.NewRow()
                    For i = 0 To keys.Count - 1
                        target(i) = keys(i)
                    Next
                    For Each g In Totals.Items
                        target(g.Caption) = 0.0
                    Next
                    t.Rows.Add(target)
                    index(k) = target
                End If
                For Each g In Totals.Items
                    target(g.Caption) = CDbl(target(g.Caption)) + CDbl(DataTable.GetValue(r, g.Column))
                Next
            Next
            t.AcceptChanges()
            Host.AddTempTable(New DataTable(t))
        End Sub
    End Class

End Namespace
