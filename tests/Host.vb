' The program as a user meets it: the project opened on the test database freight_test (made by ./run test),
' its main window shown; a user's clicks, with each message box they bring answered and its text kept.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

Public Module Host
    Public Dir As String
    Public Main As Foxtable.Forms.MainWindow
    Private Db As NpgsqlConnection

    ''' <summary>Opens the project once, then empties the tables and closes the forms a test left open.</summary>
    Public Sub Start()
        If Main Is Nothing Then
            Dir = IO.Path.Combine(IO.Path.GetTempPath(), "freight-" & Guid.NewGuid().ToString("N"))
            IO.Directory.CreateDirectory(Dir)
            Dim text = IO.File.ReadAllText(IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "..", "App.project"))
            IO.File.WriteAllText(IO.Path.Combine(Dir, "App.project"), text.Replace("Database=freight;", "Database=freight_test;"))
            Syscmd.Project.Open(IO.Path.Combine(Dir, "App.project"))
            Db = New NpgsqlConnection("Host=localhost;Database=freight_test;Username=postgres;Password=postgres")
            Db.Open()
            Main = New Foxtable.Forms.MainWindow
            Main.Show()
        End If
        For Each f In Application.OpenForms.Cast(Of System.Windows.Forms.Form).Where(Function(x) x IsNot Main).ToList()
            f.Close()
        Next
        Sql("delete from hydj; delete from yhdw; delete from ghdw; delete from sj; delete from users where name <> 'admin'")
    End Sub

    Public Function Sql(text As String, ParamArray values As Object()) As Object
        Using c As New NpgsqlCommand(text, Db)
            For i = 0 To values.Length - 1
                c.Parameters.AddWithValue("p" & i, values(i))
            Next
            Return c.ExecuteScalar()
        End Using
    End Function

    ''' <summary>Enters a waybill: bill number, date, payment way, audited (0/1), settlement mark, unit, goods money, freight.</summary>
    Public Sub Bill(no As String, day As Date, zffs As String, Optional shbz As String = "0", Optional jzbz As String = "未结帐",
                    Optional shdw As String = "甲厂", Optional hk As Decimal = 100, Optional yf As Decimal = 10)
        Sql("insert into hydj (billno, billdate, shdw, ghdw, sj, hk, yf, zffs, jzbz, shbz) values (@p0, @p1, @p2, '乙店', '张三', @p3, @p4, @p5, @p6, @p7)",
            no, day, shdw, hk, yf, zffs, jzbz, shbz)
    End Sub

    ''' <summary>Runs a click, closing each message box it shows; returns their texts.</summary>
    Public Function Said(click As Action) As List(Of String)
        Dim texts As New List(Of String)
        Dim t As New Timer With {.Interval = 30}
        AddHandler t.Tick, Sub()
                               For Each f In Application.OpenForms.Cast(Of System.Windows.Forms.Form).Where(Function(x) x.GetType().Name = "MessageBoxForm").ToList()
                                   texts.Add(f.GetType().GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(f))
                                   f.Close()
                               Next
                           End Sub
        t.Start()
        Try
            click()
        Finally
            t.Dispose()
        End Try
        Return texts
    End Function

    ''' <summary>Clicks a menu button of the main window.</summary>
    Public Function Menu(name As String) As List(Of String)
        Return Said(Sub() CType(Main.Controls.Find(name, True)(0), Button).PerformClick())
    End Function

    ''' <summary>Clicks a button on a form.</summary>
    Public Function Press(form As String, button As String) As List(Of String)
        Return Said(Sub() Forms(form).Controls(button).PerformClick())
    End Function

    ''' <summary>Ticks the check box of each named waybill in a form's grid, which makes its row current, as a click does.</summary>
    Public Function Check(view As String, ParamArray bills As String()) As Foxtable.Table
        Dim t = Tables(view)
        For Each b In bills
            t.Position = t.Rows.FindIndex(Function(r) r("billno") = b)
            t.CheckRow(t.Position)
        Next
        Return t
    End Function

    ''' <summary>The bill numbers of a view, in its order.</summary>
    Public Function Bills(view As String) As String
        Return String.Join(",", Tables(view).Rows.Select(Function(r) r("billno")))
    End Function
End Module
