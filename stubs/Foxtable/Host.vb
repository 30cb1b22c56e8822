' Stand-in for the table-and-forms host program, not the real one: it opens the project file, connects its
' database, loads the parts, builds every form of the project, shows the main window and calls the parts'
' handlers. Project.Update is the stand-in for the project-update service: a local folder is its source.
Imports System.IO
Imports System.Reflection

' The host's project-wide objects; in the global namespace so that the parts reach them by their bare names.
Public Module ProjectObjects
    Friend ReadOnly TableSet As New Dictionary(Of String, Foxtable.Table)(StringComparer.OrdinalIgnoreCase)
    Friend ReadOnly DataTableSet As New Dictionary(Of String, Foxtable.DataTable)(StringComparer.OrdinalIgnoreCase)
    Friend ReadOnly FormSet As New Dictionary(Of String, Foxtable.Form)

    Public Function Tables(name As String) As Foxtable.Table
        Return TableSet(name)
    End Function

    Public Function DataTables(name As String) As Foxtable.DataTable
        Return DataTableSet(name)
    End Function

    Public Function Forms(name As String) As Foxtable.Form
        Return FormSet(name)
    End Function
End Module

Namespace Foxtable

    ''' <summary>Settings kept in a file beside the project file, one key=value a line.</summary>
    Public Module ProjectConfig
        Private ReadOnly Property File As String
            Get
                Return Path.ChangeExtension(Syscmd.Project.Path, ".settings")
            End Get
        End Property

        Public Function GetConfigValue(key As String, defaultValue As String) As String
            If IO.File.Exists(File) Then
                For Each line In IO.File.ReadAllLines(File)
                    If line.StartsWith(key & "=") Then Return line.Substring(key.Length + 1)
                Next
            End If
            Return defaultValue
        End Function

        Public Sub SaveConfigValue(key As String, value As String)
            Dim lines = If(IO.File.Exists(File), IO.File.ReadAllLines(File), {})
            IO.File.WriteAllLines(File, lines.Where(Function(l) Not l.StartsWith(key & "=")).Concat({key & "=" & value}))
        End Sub
    End Module

    Public Class RibbonButtonEventArgs
    End Class

    Public Class FormEventArgs
        Public Form As Form
    End Class

    Public Class ControlEventArgs
        Public Form As Form
        Public Sender As Object
    End Class

    Public Class TableEventArgs
        Public Table As Table
    End Class

    Public Class RowColEventArgs
        Public Cancel As Boolean
    End Class

    Public Class DrawCellEventArgs
        Public Row As Row
        Public Col As Col
        Public Style As String
    End Class

End Namespace

Namespace Foxtable.Syscmd

    Public Class Project
        Public Shared Path As String
        Friend Shared ReadOnly Handlers As New Dictionary(Of String, MethodInfo)(StringComparer.OrdinalIgnoreCase)
        Friend Shared ReadOnly Styles As New Dictionary(Of String, Drawing.Color)
        Friend Shared ReadOnly Menu As New List(Of String())
        Friend Shared ReadOnly Connections As New Dictionary(Of String, Npgsql.NpgsqlConnection)(StringComparer.OrdinalIgnoreCase)

        ''' <summary>Opens a project file: its parts, connections, tables, styles, menu and forms.</summary>
        Public Shared Sub Open(file As String)
            Path = IO.Path.GetFullPath(file)
            Dim dir = AppDomain.CurrentDomain.BaseDirectory
            Dim form As Form = Nothing
            For Each line In IO.File.ReadAllLines(Path)
                Dim w = line.Split({" "c}, StringSplitOptions.RemoveEmptyEntries)
                If w.Length = 0 OrElse w(0).StartsWith("#") Then Continue For
                Dim kv = w.Skip(2).Where(Function(x) x.Contains("=")).Select(Function(x) x.Split({"="c}, 2)).ToDictionary(Function(x) x(0), Function(x) x(1))
                Select Case w(0)
                    Case "part"
                        For Each m In Assembly.LoadFrom(IO.Path.Combine(dir, w(1) & ".dll")).GetType("UserCode").GetMethods()
                            Handlers(m.Name) = m
                        Next
                    Case "connection"
                        Dim server = ProjectConfig.GetConfigValue("server", ".")
                        ' In a SQL Server connection, a server of "." names the local default
                        ' instance, but PostgreSQL has no such form, so this stub turns "." into
                        ' localhost and passes any other setting through as the host name.
                        Dim c As New Npgsql.NpgsqlConnection(w(2) & ";Host=" & If(server = ".", "localhost", server))
                        c.Open()
                        ' Dates reach the SQL text in this culture's short form: the server reads them in its order.
                        Dim p = Globalization.CultureInfo.CurrentCulture.DateTimeFormat.ShortDatePattern.ToLower()
                        Using s As New Npgsql.NpgsqlCommand("set datestyle to iso, " & If(p.StartsWith("d"), "dmy", If(p.StartsWith("y"), "ymd", "mdy")), c)
                            s.ExecuteNonQuery()
                        End Using
                        Connections(w(1)) = c
                    Case "table"
                        DataTableSet(w(1)) = New DataTable(w(1))
                        TableSet(w(1)) = New Table(DataTableSet(w(1)), kv)
                    Case "style"
                        Styles(w(1)) = Drawing.Color.FromName(w(2))
                    Case "menu"
                        Menu.Add(w)
                    Case "form"
                        form = New Form(w(1), kv)
                        FormSet(w(1)) = form
                    Case Else
                        form.Def.Add(w)
                        If w(0) = "Table" Then TableSet(form.Name & "_" & w(1)) = New Table(DataTableSet(kv("table")), kv)
                End Select
            Next
            For Each t In DataTableSet.Values
                t.Load()
            Next
        End Sub

        ''' <summary>Calls the handler of that name in the parts; an error it raises is shown, as the host does.</summary>
        Public Shared Sub Raise(handler As String, e As Object)
            If String.IsNullOrEmpty(handler) Then Return
            Try
                Handlers(handler).Invoke(Nothing, {e})
            Catch ex As TargetInvocationException
                MessageBox.Show(ex.InnerException.Message, handler)
            End Try
        End Sub

        ''' <summary>Copies in a newer project file from the update folder named by the "update" setting.</summary>
        Public Shared Sub Update()
            Dim folder = ProjectConfig.GetConfigValue("update", "")
            Dim source = IO.Path.Combine(folder, IO.Path.GetFileName(Path))
            If folder <> "" AndAlso IO.File.Exists(source) AndAlso IO.File.GetLastWriteTimeUtc(source) > IO.File.GetLastWriteTimeUtc(Path) Then
                IO.File.Copy(source, Path, True)
                MessageBox.Show("项目已更新,请重新打开项目!")
            Else
                MessageBox.Show("项目已经是最新版本!")
            End If
        End Sub
    End Class

End Namespace

Namespace Foxtable.Forms

    ''' <summary>The main window: a button for each menu entry and the project's tables in tabs.</summary>
    Public Class MainWindow
        Inherits System.Windows.Forms.Form

        Public Sub New()
            Text = IO.Path.GetFileNameWithoutExtension(Syscmd.Project.Path)
            Size = New Drawing.Size(1000, 650)
            Dim tabs As New TabControl With {.Dock = DockStyle.Fill}
            For Each t In DataTableSet.Keys
                Dim page As New TabPage(t), grid As New WinForm.Table(Tables(t)) With {.Dock = DockStyle.Fill}
                Dim add As New Button With {.Name = "增加" & t, .Text = "增加", .Dock = DockStyle.Bottom}, save As New Button With {.Text = "保存", .Dock = DockStyle.Bottom}
                AddHandler add.Click, Sub()
                                          DataTables(t).Base.Rows.Add(DataTables(t).Base.NewRow())
                                          Tables(t).Position = Tables(t).View.Count - 1
                                      End Sub
                AddHandler save.Click, Sub()
                                           grid.Grid.EndEdit()
                                           Tables(t).Binding.EndEdit()
                                           DataTables(t).Save()
                                       End Sub
                page.Controls.Add(grid)
                page.Controls.Add(add)
                page.Controls.Add(save)
                tabs.TabPages.Add(page)
            Next
            Controls.Add(tabs)
            Dim bar As New FlowLayoutPanel With {.Dock = DockStyle.Top, .AutoSize = True}
            For Each m In Syscmd.Project.Menu
                Dim b As New Button With {.Name = m(1), .Text = m(1), .AutoSize = True}
                AddHandler b.Click, Sub() Syscmd.Project.Raise(m(2), New RibbonButtonEventArgs)
                bar.Controls.Add(b)
            Next
            Controls.Add(bar)
        End Sub

        Public Shared Sub Main(args As String())
            Syscmd.Project.Open(If(args.Length > 0, args(0), "App.project"))
            Application.Run(New MainWindow)
        End Sub
    End Class

End Namespace
