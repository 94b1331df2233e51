' Stand-in for the Foxtable host: opens a project folder, reads the project's own definition files
' (project.xml, tables.xml, forms\*.xml), loads the data, builds the main window and the forms, and
' calls the project's handlers (methods of module UserCode in the part assemblies) when events fire.

Namespace Foxtable

    Public NotInheritable Class Host
        Friend Const ProjectFileName As String = "project.xml"
        Friend Shared ProjectDir As String = ""
        Friend Shared Definition As XElement
        Friend Shared ReadOnly ProjectTables As New Dictionary(Of String, DataTable)(StringComparer.OrdinalIgnoreCase)
        Friend Shared ReadOnly MainViews As New Dictionary(Of String, Table)(StringComparer.OrdinalIgnoreCase)
        Friend Shared ReadOnly TempTables As New Dictionary(Of String, Table)(StringComparer.OrdinalIgnoreCase)
        Friend Shared ReadOnly Grids As New Dictionary(Of String, Table)(StringComparer.OrdinalIgnoreCase)
        Friend Shared ReadOnly Forms As New Dictionary(Of String, WinForm.Form)(StringComparer.OrdinalIgnoreCase)
        Friend Shared ReadOnly User As New UserInfo
        Friend Shared ModifierKey As SWF.Keys
        Friend Shared Ribbon As RibbonMenu.RibbonItem
        Private Shared _dataSet As SD.DataSet
        Private Shared _mainTable As Table
        Private Shared _idleTimer As SWF.Timer
        Private Shared _idleHandler As MethodInfo
        Private Shared _lastInput As Integer
        Private Shared ReadOnly _parts As New Dictionary(Of String, Type)(StringComparer.OrdinalIgnoreCase)

        ''' <summary>The main window, while the project is open.</summary>
        Public Shared Property Window As MainWindow
        ''' <summary>True once the project was exited (Syscmd.Project.Exit).</summary>
        Public Shared Property Exited As Boolean

        ''' <summary>Opens the project in the folder and runs the message loop until the main window closes.</summary>
        Public Shared Sub Run(dir As String)
            SWF.Application.EnableVisualStyles()
            SWF.Application.SetUnhandledExceptionMode(SWF.UnhandledExceptionMode.CatchException)
            AddHandler SWF.Application.ThreadException, Sub(s, e) SWF.MessageBox.Show(e.Exception.ToString(), "错误")
            Open(dir)
            Do While Window IsNot Nothing
                Dim w = Window
                SWF.Application.Run(w)
                If Window Is w Then Exit Do
            Loop
        End Sub

        ''' <summary>Opens the project in the folder: loads the tables and forms, shows the main window and the first form.</summary>
        Public Shared Sub Open(dir As String)
            CloseProject()
            Exited = False
            ProjectDir = IO.Path.GetFullPath(dir).TrimEnd(IO.Path.DirectorySeparatorChar) & IO.Path.DirectorySeparatorChar
            Definition = XElement.Load(ProjectDir & ProjectFileName)
            User.Name = If(CStr(Definition.Attribute("user")), "")
            LoadTables(XElement.Load(ProjectDir & "tables.xml"))
            Dim formDir = ProjectDir & "forms"
            For Each f In IO.Directory.GetFiles(formDir, "*.xml").OrderBy(Function(x) x, StringComparer.Ordinal)
                Dim form As New WinForm.Form(XElement.Load(f))
                Forms(form.Name) = form
            Next
            Window = New MainWindow(Definition)
            _mainTable = FindTable(CStr(Definition.Attribute("mainTable")))
            Window.ShowTable(_mainTable)
            Window.Show()
            _idleHandler = If(Definition.Attribute("SystemIdle") Is Nothing, Nothing, Resolve(CStr(Definition.Attribute("SystemIdle")), "002_part"))
            _lastInput = Environment.TickCount
            _idleTimer = New SWF.Timer With {.Interval = 250}
            AddHandler _idleTimer.Tick, AddressOf IdleTick
            _idleTimer.Start()
            Dim first = CStr(Definition.Attribute("firstForm"))
            If Not String.IsNullOrEmpty(first) Then Forms(first).Open()
        End Sub

        ''' <summary>Closes every form and the main window and forgets the project.</summary>
        Public Shared Sub CloseProject()
            If _idleTimer IsNot Nothing Then _idleTimer.Dispose()
            _idleTimer = Nothing
            For Each f In Forms.Values.ToList()
                f.Dispose()
            Next
            Forms.Clear()
            Grids.Clear()
            TempTables.Clear()
            MainViews.Clear()
            ProjectTables.Clear()
            If Window IsNot Nothing Then Window.Dispose()
            Window = Nothing
            _mainTable = Nothing
        End Sub

        Friend Shared Sub CloseForms()
            For Each f In Forms.Values.ToList()
                If f.Opened Then f.Close()
            Next
        End Sub

        Friend Shared Sub ExitProject()
            Exited = True
            CloseProject()
        End Sub

        Friend Shared Sub Reopen()
            Open(ProjectDir)
        End Sub

        ''' <summary>The names of the project's forms.</summary>
        Public Shared ReadOnly Property FormNames As List(Of String)
            Get
                Return Forms.Keys.ToList()
            End Get
        End Property

        ''' <summary>Counts a key or mouse action of the user, for the SystemIdle event.</summary>
        Public Shared Sub NoteInput()
            _lastInput = Environment.TickCount
        End Sub

        Private Shared Sub IdleTick(sender As Object, e As EventArgs)
            If _idleHandler Is Nothing OrElse Window Is Nothing Then Return
            Invoke(_idleHandler, New SystemIdleEventArgs(CLng(Environment.TickCount) - _lastInput))
        End Sub

        ' ---- tables ----
        Private Shared Sub LoadTables(def As XElement)
            _dataSet = New SD.DataSet("project")
            For Each t In def.Elements("table")
                Dim name = CStr(t.Attribute("name"))
                Dim base As New SD.DataTable(name)
                Dim dt As New DataTable(base) With {.Part = CStr(t.Attribute("part")), .AllowInitialize = CStr(t.Attribute("allowInitialize")) = "true"}
                For Each c In t.Elements("col")
                    Dim col = base.Columns.Add(CStr(c.Attribute("name")), TypeOf_(CStr(c.Attribute("type"))))
                    If c.Attribute("default") IsNot Nothing Then col.DefaultValue = DataTable.ToStore(CStr(c.Attribute("default")), col.DataType)
                    If c.Attribute("comboList") IsNot Nothing Then dt.ComboLists(col.ColumnName) = CStr(c.Attribute("comboList"))
                    If c.Attribute("caption") IsNot Nothing Then dt.Captions(col.ColumnName) = CStr(c.Attribute("caption"))
                    If CStr(c.Attribute("readonly")) = "true" Then dt.ReadOnlyCols.Add(col.ColumnName)
                Next
                base.Columns.Add(DataTable.IdentifyCol, GetType(Integer))
                _dataSet.Tables.Add(base)
                dt.FilePath = ProjectDir & "data" & IO.Path.DirectorySeparatorChar & name & ".xml"
                dt.Load()
                If dt.DataRows.Count = 0 AndAlso Not IO.File.Exists(dt.FilePath) Then
                    dt.Quiet += 1
                    For Each r In t.Elements("row")
                        Dim row = base.NewRow()
                        For Each a In r.Attributes()
                            row(a.Name.LocalName) = DataTable.ToStore(a.Value, base.Columns(a.Name.LocalName).DataType)
                        Next
                        row(DataTable.IdentifyCol) = base.Rows.Count + 1
                        base.Rows.Add(row)
                    Next
                    base.AcceptChanges()
                    dt.Quiet -= 1
                End If
                ProjectTables(name) = dt
                MainViews(name) = New Table(name, dt, Nothing)
            Next
            For Each r In def.Elements("relation")
                Dim p = CStr(r.Attribute("parent")).Split("."c), c = CStr(r.Attribute("child")).Split("."c)
                _dataSet.Relations.Add(New SD.DataRelation(p(0) & "_" & c(0), _dataSet.Tables(p(0)).Columns(p(1)), _dataSet.Tables(c(0)).Columns(c(1)), False))
            Next
        End Sub

        ''' <summary>
        ''' Only these five type names are accepted and any other throws, whereas Foxtable's own
        ''' tables also offer further column types such as high-precision decimals.
        ''' </summary>
        Private Shared Function TypeOf_(name As String) As Type
            Select Case name
                Case "String" : Return GetType(String)
                Case "Integer" : Return GetType(Integer)
                Case "Double" : Return GetType(Double)
                Case "Boolean" : Return GetType(Boolean)
                Case "Date" : Return GetType(Date)
            End Select
            Throw New ArgumentException("未知的列类型 " & name)
        End Function

        Friend Shared Function DataTableOf(t As SD.DataTable) As DataTable
            Return ProjectTables(t.TableName)
        End Function

        ''' <summary>A form grid (Form_Control), a project table's main view, or a table a builder made.</summary>
        Friend Shared Function FindTable(name As String) As Table
            Dim t As Table = Nothing
            If Grids.TryGetValue(name, t) OrElse MainViews.TryGetValue(name, t) OrElse TempTables.TryGetValue(name, t) Then Return t
            Dim i = name.IndexOf("_"c)
            Dim f As WinForm.Form = Nothing
            If i > 0 AndAlso Forms.TryGetValue(name.Substring(0, i), f) Then
                f.EnsureBuilt()
                If Grids.TryGetValue(name, t) Then Return t
            End If
            Throw New ArgumentException("表 " & name & " 不存在")
        End Function

        Friend Shared Sub AddTempTable(dt As DataTable)
            TempTables(dt.Name) = New Table(dt.Name, dt, Nothing)
        End Sub

        Friend Shared Property MainTable As Table
            Get
                Return _mainTable
            End Get
            Set(value As Table)
                _mainTable = value
                If Window IsNot Nothing Then Window.ShowTable(value)
            End Set
        End Property

        Friend Shared Property CaptionVisible As Boolean
            Get
                Return _captionVisible
            End Get
            Set(value As Boolean)
                _captionVisible = value
                If Window IsNot Nothing Then Window.ShowTable(_mainTable)
            End Set
        End Property
        Private Shared _captionVisible As Boolean = True

        ' ---- handlers ----
        ''' <summary>"part.Method" (or "Method" of the default part) to the method of module UserCode; fails with a clear message.</summary>
        Friend Shared Function Resolve(spec As String, defaultPart As String) As MethodInfo
            Dim i = spec.LastIndexOf("."c)
            Dim part = If(i > 0, spec.Substring(0, i), defaultPart)
            Dim name = spec.Substring(i + 1)
            Dim m = PartType(part).GetMethod(name, BindingFlags.Public Or BindingFlags.NonPublic Or BindingFlags.Static Or BindingFlags.IgnoreCase)
            If m Is Nothing Then Throw New InvalidOperationException("绑定的处理程序不存在: " & part & "." & name)
            Return m
        End Function

        Friend Shared Sub CheckPart(part As String)
            PartType(part)
        End Sub

        Private Shared Function PartType(part As String) As Type
            Dim t As Type = Nothing
            If _parts.TryGetValue(part, t) Then Return t
            Dim asm As Assembly
            Try
                asm = Assembly.Load(New AssemblyName(part))
            Catch ex As Exception
                Throw New InvalidOperationException("找不到程序集 " & part, ex)
            End Try
            t = asm.GetType("UserCode")
            If t Is Nothing Then Throw New InvalidOperationException("程序集 " & part & " 中没有模块 UserCode")
            _parts(part) = t
            Return t
        End Function

        ''' <summary>Calls a handler; an exception in it reaches the caller as itself.</summary>
        Friend Shared Sub Invoke(m As MethodInfo, args As Object)
            Dim p = m.GetParameters()
            If p.Length <> 1 OrElse Not p(0).ParameterType.IsInstanceOfType(args) Then
                Throw New InvalidOperationException("处理程序 " & m.DeclaringType.Assembly.GetName().Name & "." & m.Name & " 不接受 " & args.GetType().Name)
            End If
            Try
                m.Invoke(Nothing, New Object() {args})
            Catch ex As TargetInvocationException
                Runtime.ExceptionServices.ExceptionDispatchInfo.Capture(ex.InnerException).Throw()
            End Try
        End Sub

        ''' <summary>A table event (by its name) to the part bound to the table, if that part handles it.</summary>
        Friend Shared Sub RaiseData(part As String, eventName As String, args As Object)
            If String.IsNullOrEmpty(part) Then Return
            Dim m = PartType(part).GetMethod(eventName, BindingFlags.Public Or BindingFlags.NonPublic Or BindingFlags.Static)
            If m IsNot Nothing Then Invoke(m, args)
        End Sub

        ''' <summary>A grid event to the grid's part and to the part of the table it shows.</summary>
        Friend Shared Sub RaiseGrid(t As Table, eventName As String, args As Object)
            RaiseData(t.Part, eventName, args)
            If t.DataTable IsNot Nothing AndAlso Not String.Equals(t.DataTable.Part, t.Part, StringComparison.OrdinalIgnoreCase) Then RaiseData(t.DataTable.Part, eventName, args)
        End Sub

        ' ---- resources ----
        ''' <summary>An image of the project's images folder; a blank one where the file is missing.</summary>
        Friend Shared Function Image(name As String) As System.Drawing.Image
            Dim p = ProjectDir & "images" & IO.Path.DirectorySeparatorChar & Local(If(name, ""))
            If name <> "" AndAlso IO.File.Exists(p) Then
                Try
                    Return System.Drawing.Image.FromFile(p)
                Catch ex As Exception
                End Try
            End If
            Return New System.Drawing.Bitmap(32, 32)
        End Function

        Friend Shared Function CellText(v As Object) As String
            If v Is Nothing OrElse IsDBNull(v) Then Return ""
            If TypeOf v Is Date Then
                Dim d = CDate(v)
                Return If(d.TimeOfDay = TimeSpan.Zero, d.ToString("yyyy-MM-dd"), d.ToString("yyyy-MM-dd HH:mm:ss"))
            End If
            Return v.ToString()
        End Function
    End Class

End Namespace
