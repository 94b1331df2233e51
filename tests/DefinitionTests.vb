Public Class DefinitionTests

    ''' <summary>Every form of the definition opens without an error, in the context it is opened from (the current room rented and charged, a reading row, an audit row).</summary>
    <Fact>
    Public Sub Every_form_opens()
        Ui.Run(Sub()
                   Ui.OpenProject()
                   Dim b = Fixture.Building("一号楼", 1, 1)
                   Fixture.Fee(b, 1, "租金", "固定收费", 800, "元/月")
                   Fixture.Fee(b, 2, "水费", "用量计费", 3, "元/吨")
                   Dim room = Fixture.Room("101房")
                   Fixture.CheckIn(room, "张三", Date.Today)
                   Forms("日常管理").Open()
                   Forms("收费管理").Open()
                   ' Clicking 收费 here is what leaves the room charged before the loop starts.
                   Forms("收费管理").Controls("收费").PerformClick()
                   Dim failed As New List(Of String)
                   For Each name In Host.FormNames
                       Try
                           ' The room is made current again for each form, since an earlier form
                           ' in the loop may have moved the current row.
                           Fixture.Current(room)
                           ' Four forms need their opener first: the 收费管理 dropdown, a refreshed
                           ' reading list for 一号楼, the room form, and the audit link on 财务中心.
                           Select Case name
                               Case "收费备注"
                                   Forms("收费管理").Open()
                                   Forms("收费管理").Controls("DropBox1").OpenDropDown()
                               Case "抄表调整"
                                   Forms("水电抄表").Open()
                                   Forms("水电抄表").Controls("cbloufang").Value = "一号楼"
                                   Forms("水电抄表").Controls("btn_sx").PerformClick()
                               Case "收费详情"
                                   Forms("房间管理").Open()
                               Case "审核明细"
                                   Forms("财务中心").Open()
                                   DirectCast(Forms("财务中心").Controls("TopicBar1"), WinForm.TopicBar).Pages("财务中心").Links("审核进账").PerformClick()
                           End Select
                           Forms(name).Open()
                           If Not Forms(name).Opened Then failed.Add(name & ": not open")
                       Catch ex As Exception
                           failed.Add(name & ": " & ex.ToString())
                       End Try
                   Next
                   Assert.True(failed.Count = 0, String.Join(vbLf, failed))
               End Sub)
    End Sub

    ''' <summary>Every handler of 002_part is bound to an event in the definition files, and only once.</summary>
    <Fact>
    Public Sub Every_handler_of_002_part_is_bound_once()
        Dim dir = AppDomain.CurrentDomain.BaseDirectory
        Dim bound As New List(Of String)
        For Each f In IO.Directory.GetFiles(IO.Path.Combine(dir, "forms"), "*.xml").Concat({IO.Path.Combine(dir, "project.xml")})
            For Each a In System.Xml.Linq.XDocument.Load(f).Descendants().SelectMany(Function(e) e.Attributes())
                ' Only the text after the last dot is kept, so 'Form1.btn_Click' gives btn_Click;
                ' a value with no dot gives -1 + 1 = 0 and stays whole.
                If WinFormEvents.Contains(a.Name.LocalName) Then bound.Add(a.Value.Substring(a.Value.LastIndexOf("."c) + 1))
            Next
        Next
        ' Handlers are the public methods of UserCode that take exactly one parameter whose type
        ' is in the Foxtable namespace.
        Dim handlers = System.Reflection.Assembly.Load("002_part").GetType("UserCode").GetMethods().
            Where(Function(m) m.GetParameters().Length = 1 AndAlso m.GetParameters()(0).ParameterType.Namespace = "Foxtable").Select(Function(m) m.Name).ToList()
        Assert.Empty(handlers.Where(Function(h) Not bound.Contains(h)))
        ' A name bound more than once fails the test unless it appears in Shared_.
        Assert.Empty(bound.GroupBy(Function(b) b).Where(Function(g) g.Count() > 1 AndAlso Not Shared_.Contains(g.Key)).Select(Function(g) g.Key))
    End Sub

    Private ReadOnly WinFormEvents As String() = {"Click", "DoubleClick", "ValueChanged", "CheckedChanged", "SelectedIndexChanged", "SelectedPageChanged",
        "DropDown", "AfterSelect", "AfterTreeNodeEdit", "MouseDown", "ItemClick", "LinkClick", "DropDownClosed",
        "Formatting", "RowMouseHover", "AfterLoad", "AfterOpen", "BeforeClose", "AfterClose", "SystemIdle", "BeforeGetImage"}

    ''' <summary>Handlers that serve several controls by e.Sender, or locate the room for its list too.</summary>
    Private ReadOnly Shared_ As String() = {"btnClick_Click", "ArfIgRm6QPJShuuCW", "qdwz_Click"}

End Class
