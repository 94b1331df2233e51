' Stand-ins for the outside services the project's code reaches through the Foxtable host:
' files, processes (the system opens files and links), project commands (update, exit, backup,
' open), the project's settings file, the licence server (always refuses), the crypto pair of
' EncryptText/DecryptText, and the printer (pages go to files under the project's print folder).

Namespace Foxtable

    Friend Module Paths
        ''' <summary>The code writes Windows paths; turn their backslashes into this system's separator.</summary>
        Function Local(path As String) As String
            Return path.Replace("\"c, IO.Path.DirectorySeparatorChar).Replace("/"c, IO.Path.DirectorySeparatorChar)
        End Function
    End Module

    Public Class ProjectFiles
        Public Function ReadAllText(path As String) As String
            Return IO.File.ReadAllText(Local(path))
        End Function

        Public Function ReadAllText(path As String, encoding As System.Text.Encoding) As String
            Return IO.File.ReadAllText(Local(path), encoding)
        End Function

        Public Sub WriteAllText(path As String, text As String, append As Boolean, encoding As System.Text.Encoding)
            Dim p = Local(path)
            IO.Directory.CreateDirectory(IO.Path.GetDirectoryName(p))
            If append Then IO.File.AppendAllText(p, text, encoding) Else IO.File.WriteAllText(p, text, encoding)
        End Sub

        Public Function DirectoryExists(path As String) As Boolean
            Return IO.Directory.Exists(Local(path))
        End Function

        Public Sub CreateDirectory(path As String)
            IO.Directory.CreateDirectory(Local(path))
        End Sub
    End Class

    ''' <summary>Hands a file or link to the system (xdg-open); a missing handler shows the system's error.</summary>
    Public Class Process
        Public Property File As String = ""
        ''' <summary>The last file or link handed to the system.</summary>
        Public Shared Property LastStarted As String
        Public Sub Start()
            Dim target = If(File.Contains("://"), File, Local(File))
            LastStarted = target
            Try
                Diagnostics.Process.Start(New Diagnostics.ProcessStartInfo("xdg-open", """" & target & """") With {.UseShellExecute = False})
            Catch ex As Exception
                SWF.MessageBox.Show("无法打开 " & target & ": " & ex.Message, "提示")
            End Try
        End Sub
    End Class

    Public Class SystemCommands
        Public ReadOnly Property Project As New ProjectCommands
    End Class

    Public Class ProjectCommands
        ''' <summary>The online update: the update server cannot be reached here, so no update is found.</summary>
        Public Function Update(showDialog As Boolean, silent As Boolean) As Boolean
            Return False
        End Function

        Public Sub [Exit](save As Boolean)
            Host.ExitProject()
        End Sub

        ''' <summary>Copies the project's data files to backup\&lt;time&gt;\ under the project folder.</summary>
        Public Sub Backup()
            Dim data = Host.ProjectDir & "data"
            Dim target = Host.ProjectDir & "backup" & IO.Path.DirectorySeparatorChar & Format(Now, "yyyyMMdd-HHmmss")
            IO.Directory.CreateDirectory(target)
            If IO.Directory.Exists(data) Then
                For Each f In IO.Directory.GetFiles(data)
                    IO.File.Copy(f, IO.Path.Combine(target, IO.Path.GetFileName(f)), True)
                Next
            End If
        End Sub

        ''' <summary>The data files are rewritten on every save, so there is nothing to compact.</summary>
        Public Sub Compact(showDialog As Boolean)
        End Sub

        ''' <summary>Reopens the project from its files.</summary>
        Public Sub Open(path As String)
            Host.Reopen()
        End Sub
    End Class

    ''' <summary>The project's settings: key=value lines in project.config under the project folder.</summary>
    Public Class ProjectConfiguration
        Private ReadOnly Property FilePath As String
            Get
                Return Host.ProjectDir & "project.config"
            End Get
        End Property

        Private Function Read() As Dictionary(Of String, String)
            Dim d As New Dictionary(Of String, String)
            If IO.File.Exists(FilePath) Then
                For Each line In IO.File.ReadAllLines(FilePath)
                    Dim i = line.IndexOf("="c)
                    If i > 0 Then d(line.Substring(0, i)) = line.Substring(i + 1)
                Next
            End If
            Return d
        End Function

        Public Function GetConfigValue(key As String, defaultValue As String) As String
            Dim v As String = Nothing
            Return If(Read().TryGetValue(key, v), v, defaultValue)
        End Function

        Public Sub SaveConfigValue(key As String, value As Object)
            Dim d = Read()
            d(key) = CStr(value)
            IO.File.WriteAllLines(FilePath, d.Select(Function(p) p.Key & "=" & p.Value).ToArray())
        End Sub

        Public Sub ClearConfigItem()
            If IO.File.Exists(FilePath) Then IO.File.Delete(FilePath)
        End Sub
    End Class

    Public Class RandomText
        Private Shared ReadOnly R As New Random()
        Public Function NextString(length As Integer) As String
            Const chars = "ABCDEFGHIJKLMNOPQRSTUVWXYZabcdefghijklmnopqrstuvwxyz0123456789"
            Dim s As New System.Text.StringBuilder()
            For i = 1 To length
                s.Append(chars(R.Next(chars.Length)))
            Next
            Return s.ToString()
        End Function
    End Class

    Public Class SharedLibrary
        Public ReadOnly Property Network As New NetworkAccess
    End Class

    Public Class NetworkAccess
        ''' <summary>The registration server stand-in: it always refuses.</summary>
        Public Sub DownloadFile(url As String, localPath As String, user As String, password As String, overwrite As Boolean, timeout As Integer, showProgress As Boolean)
            Throw New Net.WebException("注册服务器拒绝了请求: " & url)
        End Sub
    End Class

    ''' <summary>AES keyed by the key and iv texts; the pair that EncryptText and DecryptText use.</summary>
    Friend Module Crypto
        Private Function Aes(key As String, iv As String) As System.Security.Cryptography.Aes
            Dim a = System.Security.Cryptography.Aes.Create()
            Using sha = System.Security.Cryptography.SHA256.Create(), md5 = System.Security.Cryptography.MD5.Create()
                a.Key = sha.ComputeHash(System.Text.Encoding.UTF8.GetBytes(If(key, "")))
                a.IV = md5.ComputeHash(System.Text.Encoding.UTF8.GetBytes(If(iv, "")))
            End Using
            Return a
        End Function

        Function Encrypt(text As String, key As String, iv As String) As String
            Using a = Aes(key, iv), enc = a.CreateEncryptor()
                Dim b = System.Text.Encoding.UTF8.GetBytes(If(text, ""))
                Return Convert.ToBase64String(enc.TransformFinalBlock(b, 0, b.Length))
            End Using
        End Function

        Function Decrypt(text As String, key As String, iv As String) As String
            Try
                Using a = Aes(key, iv), dec = a.CreateDecryptor()
                    Dim b = Convert.FromBase64String(If(text, ""))
                    Return System.Text.Encoding.UTF8.GetString(dec.TransformFinalBlock(b, 0, b.Length))
                End Using
            Catch ex As Exception
                Return ""
            End Try
        End Function
    End Module

    ''' <summary>A form's page layout for printing.</summary>
    Public Class PageSettings
        Public Property LeftMargin As Double
        Public Property RightMargin As Double
        Public Property TopMargin As Double
        Public Property BottomMargin As Double
    End Class

    ''' <summary>A document made from a form (GernatePrintDoc): its controls' texts.</summary>
    Public Class PrintDoc
        Friend Title As String
        Friend Body As String
        Public Sub Preview()
            Printer.Output(Title, Body, True)
        End Sub
        Public Sub Print()
            Printer.Output(Title, Body, False)
        End Sub
    End Class

    ''' <summary>The printer stand-in: each page goes to a text file under print\ in the project folder; a preview also shows it in a window.</summary>
    Public Module Printer
        ''' <summary>The file the last print wrote.</summary>
        Public Property LastFile As String
        Private _count As Integer

        Friend Sub PrintTable(t As Table, preview As Boolean)
            Dim p = t.PrintInfo
            Dim s As New System.Text.StringBuilder()
            s.AppendLine(p.Title)
            s.AppendLine(p.SubTitle)
            s.Append(Rows(t))
            s.AppendLine(If(p.PageFooter, "").Replace("[PageNo]", "1").Replace("[PageCount]", "1"))
            Output(t.Name, s.ToString(), preview)
        End Sub

        ''' <summary>A grid's column captions and its rows and subtotal lines, a line each.</summary>
        Friend Function Rows(t As Table) As String
            Dim s As New System.Text.StringBuilder()
            Dim cols = t.ShownCols()
            s.AppendLine(String.Join(vbTab, cols.ConvertAll(Function(c) c.Caption)))
            For Each item In t.DisplayItems()
                Dim line = TryCast(item, SubtotalLine)
                Dim vals As New List(Of String)
                For Each c In cols
                    If line Is Nothing Then
                        vals.Add(Host.CellText(DataTable.GetValue(DirectCast(item, System.Data.DataRow), c.Name)))
                    ElseIf line.Values.ContainsKey(c.Name) Then
                        vals.Add(Host.CellText(line.Values(c.Name)))
                    Else
                        vals.Add(If(vals.Count = 0, line.Caption, ""))
                    End If
                Next
                s.AppendLine(String.Join(vbTab, vals))
            Next
            Return s.ToString()
        End Function

        Friend Sub Output(name As String, body As String, preview As Boolean)
            Dim dir = Host.ProjectDir & "print"
            IO.Directory.CreateDirectory(dir)
            _count += 1
            LastFile = IO.Path.Combine(dir, Format(Now, "yyyyMMdd-HHmmss") & "-" & _count & "_" & name & ".txt")
            IO.File.WriteAllText(LastFile, body, System.Text.Encoding.UTF8)
            If preview Then
                Dim f As New SWF.Form With {.Text = "打印预览 - " & name, .Width = 800, .Height = 600}
                f.Controls.Add(New SWF.TextBox With {.Multiline = True, .ReadOnly = True, .Dock = SWF.DockStyle.Fill, .ScrollBars = SWF.ScrollBars.Both, .Text = body.Replace(vbLf, vbCrLf).Replace(vbCr & vbCrLf, vbCrLf), .Font = New System.Drawing.Font(System.Drawing.FontFamily.GenericMonospace, 10)})
                f.Show()
            End If
        End Sub
    End Module

End Namespace
