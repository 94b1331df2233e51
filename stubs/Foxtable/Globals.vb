' Stand-in for the Foxtable host: the global names the project's code uses unqualified
' (Tables, DataTables, Forms, MainTable, ProjectPath, ...). Module members are promoted to the
' Foxtable namespace, so Tables(...) and Foxtable.Tables(...) both resolve.

Namespace Foxtable

    Public Module Globals

        Public ReadOnly Property Tables As TableCollection
            Get
                Return TableCollection.Instance
            End Get
        End Property

        Public ReadOnly Property DataTables As DataTableCollection
            Get
                Return DataTableCollection.Instance
            End Get
        End Property

        Public ReadOnly Property Forms As FormCollection
            Get
                Return FormCollection.Instance
            End Get
        End Property

        ''' <summary>The table the main window's grid shows.</summary>
        Public Property MainTable As Table
            Get
                Return Host.MainTable
            End Get
            Set(value As Table)
                Host.MainTable = value
            End Set
        End Property

        Public ReadOnly Property User As UserInfo
            Get
                Return Host.User
            End Get
        End Property

        ''' <summary>The running project's folder, with a trailing separator.</summary>
        Public ReadOnly Property ProjectPath As String
            Get
                Return Host.ProjectDir
            End Get
        End Property

        Public ReadOnly Property ProjectFile As String
            Get
                Return Host.ProjectDir & Host.ProjectFileName
            End Get
        End Property

        Public ReadOnly FileSys As New ProjectFiles
        Public ReadOnly Syscmd As New SystemCommands
        Public ReadOnly ProjectConfig As New ProjectConfiguration
        Public ReadOnly Rand As New RandomText
        Public ReadOnly ShareLibriay As New SharedLibrary

        ''' <summary>An identifier of this machine, from its name and machine id.</summary>
        Public ReadOnly Property ComputerId As String
            Get
                Dim id = Environment.MachineName
                If IO.File.Exists("/etc/machine-id") Then id &= IO.File.ReadAllText("/etc/machine-id").Trim()
                Using md5 = System.Security.Cryptography.MD5.Create()
                    Return BitConverter.ToString(md5.ComputeHash(System.Text.Encoding.UTF8.GetBytes(id))).Replace("-", "").Substring(0, 16)
                End Using
            End Get
        End Property

        Public Function EncryptText(text As String, key As String, iv As String) As String
            Return Crypto.Encrypt(text, key, iv)
        End Function

        ''' <summary>The modifier keys held at the user's last grid or control action.</summary>
        Public ReadOnly Property ModifierKey As SWF.Keys
            Get
                Return Host.ModifierKey
            End Get
        End Property

        ''' <summary>Images by file name from the project's images folder; a missing one is a blank image.</summary>
        Public Function GetImage(name As String) As System.Drawing.Image
            Return Host.Image(name)
        End Function

        ''' <summary>The main window's menu bar.</summary>
        Public ReadOnly Property ConfigBar As RibbonMenu.RibbonItem
            Get
                Return Host.Ribbon
            End Get
        End Property

        Public Property TableCaptionVisible As Boolean
            Get
                Return Host.CaptionVisible
            End Get
            Set(value As Boolean)
                Host.CaptionVisible = value
            End Set
        End Property
    End Module

    Public Module O0__0_O0
        ''' <summary>Decrypts what EncryptText made with the same key and iv; "" for text it cannot decrypt.</summary>
        Public Function DecryptText(text As String, key As String, iv As String) As String
            Return Crypto.Decrypt(text, key, iv)
        End Function
    End Module

    Public Class UserInfo
        Public Property Name As String = ""
    End Class

    Public NotInheritable Class TableCollection
        Friend Shared ReadOnly Instance As New TableCollection
        Default Public ReadOnly Property Item(name As String) As Table
            Get
                Return Host.FindTable(name)
            End Get
        End Property
    End Class

    Public NotInheritable Class DataTableCollection
        Implements IEnumerable(Of DataTable)
        Friend Shared ReadOnly Instance As New DataTableCollection
        Default Public ReadOnly Property Item(name As String) As DataTable
            Get
                Return Host.FindTable(name).DataTable
            End Get
        End Property
        Public Function GetEnumerator() As IEnumerator(Of DataTable) Implements IEnumerable(Of DataTable).GetEnumerator
            Return Host.ProjectTables.Values.ToList().GetEnumerator()
        End Function
        Private Function GetEnumerator1() As IEnumerator Implements IEnumerable.GetEnumerator
            Return GetEnumerator()
        End Function
    End Class

    Public NotInheritable Class FormCollection
        Friend Shared ReadOnly Instance As New FormCollection
        Default Public ReadOnly Property Item(name As String) As WinForm.Form
            Get
                Dim f As WinForm.Form = Nothing
                If Not Host.Forms.TryGetValue(name, f) Then Throw New ArgumentException("窗口 " & name & " 不存在")
                Return f
            End Get
        End Property
    End Class

End Namespace

Namespace Foxtable.RibbonMenu
    ''' <summary>A menu item of the main window; disabling it disables the menu it stands for.</summary>
    Public Class RibbonItem
        Friend ReadOnly Bar As SWF.ToolStrip
        Friend Sub New(bar As SWF.ToolStrip)
            Me.Bar = bar
        End Sub
        Public Property Enabled As Boolean
            Get
                Return Bar.Enabled
            End Get
            Set(value As Boolean)
                Bar.Enabled = value
            End Set
        End Property
    End Class
End Namespace
