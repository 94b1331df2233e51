' Test helpers: every test runs its UI work on one STA thread, on a fresh copy of the project
' (definition files, no data); message boxes are answered by a WinForms timer, and their texts kept.

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

Public Module Ui
    Private ReadOnly Work As New System.Collections.Concurrent.BlockingCollection(Of Action)
    Private _thread As Thread
    Private _timer As SWF.Timer
    Private ReadOnly Answers As New Queue(Of String)
    Private _dir As String
    ''' <summary>The texts of the message boxes shown since the project was opened.</summary>
    Public ReadOnly Messages As New List(Of String)

    ''' <summary>Runs the test body on the UI thread; its failure fails the test.</summary>
    Public Sub Run(body As Action)
        If _thread Is Nothing Then
            _thread = New Thread(Sub()
                                     ' An exception in an event of a shown window (a paint, a timer) is kept instead of opening a dialog no one answers.
                                     AddHandler SWF.Application.ThreadException, Sub(s, e) Messages.Add(e.Exception.ToString())
                                     For Each a In Work.GetConsumingEnumerable()
                                         a()
                                     Next
                                 End Sub) With {.IsBackground = True}
            _thread.SetApartmentState(ApartmentState.STA)
            _thread.Start()
        End If
        Dim err As Exception = Nothing
        Using done As New ManualResetEventSlim()
            Work.Add(Sub()
                         Try
                             body()
                         Catch ex As Exception
                             err = ex
                         End Try
                         done.Set()
                     End Sub)
            done.Wait()
        End Using
        If err IsNot Nothing Then Runtime.ExceptionServices.ExceptionDispatchInfo.Capture(err).Throw()
    End Sub

    ''' <summary>Opens a fresh copy of the project (the previous test's copy is removed) and returns its folder.</summary>
    Public Function OpenProject() As String
        Host.CloseProject()
        If _dir IsNot Nothing Then IO.Directory.Delete(_dir, True)
        Dim dir = IO.Path.Combine(IO.Path.GetTempPath(), "rental-" & Guid.NewGuid().ToString("N"))
        _dir = dir
        Dim src = AppDomain.CurrentDomain.BaseDirectory
        IO.Directory.CreateDirectory(IO.Path.Combine(dir, "forms"))
        IO.Directory.CreateDirectory(IO.Path.Combine(dir, "soure"))
        For Each f In {"project.xml", "tables.xml"}
            IO.File.Copy(IO.Path.Combine(src, f), IO.Path.Combine(dir, f))
        Next
        For Each sub_ In {"forms", "soure"}
            For Each f In IO.Directory.GetFiles(IO.Path.Combine(src, sub_))
                IO.File.Copy(f, IO.Path.Combine(dir, sub_, IO.Path.GetFileName(f)))
            Next
        Next
        Answers.Clear()
        Messages.Clear()
        If _timer Is Nothing Then
            _timer = New SWF.Timer With {.Interval = 20}
            AddHandler _timer.Tick, AddressOf AnswerBoxes
            _timer.Start()
        End If
        Host.Open(dir)
        Return dir
    End Function

    ''' <summary>The buttons ("Yes", "No", "OK") that the next message boxes get, in order; an unlisted box gets OK or Yes.</summary>
    Public Sub Answer(ParamArray buttons As String())
        For Each b In buttons
            Answers.Enqueue(b)
        Next
    End Sub

    Private Sub AnswerBoxes(sender As Object, e As EventArgs)
        For Each f In SWF.Application.OpenForms.Cast(Of SWF.Form).ToList()
            If f.GetType().Name <> "MessageBoxForm" OrElse Not f.Visible Then Continue For
            Dim field = f.GetType().GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
            Messages.Add(CStr(field.GetValue(f)))
            Dim buttons = f.Controls.OfType(Of SWF.Button).ToList()
            Dim want = If(Answers.Count > 0, Answers.Dequeue(), If(buttons.Any(Function(b) b.Text = "OK"), "OK", "Yes"))
            buttons.First(Function(b) b.Text = want).PerformClick()
        Next
    End Sub

    ''' <summary>True when a message box with a text containing this was shown.</summary>
    Public Function Said(text As String) As Boolean
        Return Messages.Any(Function(m) m.Contains(text))
    End Function

    ''' <summary>Lets the message loop run for a while (timers tick).</summary>
    Public Sub Pump(milliseconds As Integer)
        Dim until = Environment.TickCount + milliseconds
        While Environment.TickCount < until
            SWF.Application.DoEvents()
            Thread.Sleep(10)
        End While
    End Sub
End Module
