' Units, drivers, users, the server setting and the project update.
Public Class ListTests

    ''' <summary>
    ''' xUnit builds a new instance for each test, so Start runs before every test: it empties the
    ''' tables, keeps only admin in users and closes every form except the main window.
    ''' </summary>
    Public Sub New()
        Start()
    End Sub

    <Theory>
    <InlineData("运货单位", "yhdw", "甲厂")>
    <InlineData("购货单位", "ghdw", "乙店")>
    <InlineData("司机", "sj", "张三")>
    Public Sub ListDeletesUnusedEntriesFlagsAndDiscardsBlanks(form As String, table As String, used As String)
        ' Bill stores 甲厂, 乙店 and 张三 in the waybill's unit, buyer and driver fields, so in each of
        ' the three tables the entry named by used is referenced by hydj and '空闲' is not.
        Bill("B1", Date.Today, "付款")
        ' The table name is concatenated because a parameter can only carry a value; only the used
        ' name is bound as @p0.
        Sql("insert into " & table & " (bm, name) values ('01', @p0), ('02', '空闲')", used)
        Menu(form)
        Assert.False(Forms(form).Controls("Table1").Grid.Columns("bm").Visible)
        Dim t = Tables(form & "_Table1")
        ' Setting Position makes that row current, and current is the row 删除 acts on.
        t.Position = t.Rows.FindIndex(Function(r) r("name") = used)
        Assert.Equal({"运单表中已经使用这个数据,不能删除!"}, Press(form, "删除"))
        t.Position = t.Rows.FindIndex(Function(r) r("name") = "空闲")
        Assert.Equal({"删除成功!"}, Press(form, "删除"))
        ' string_agg over what is left returns only the used name: the free entry was removed and
        ' the referenced one kept.
        Assert.Equal(used, Sql("select string_agg(name, ',') from " & table))
        Dim add As Button = Main.Controls.Find("增加" & table, True)(0)
        ' The add button sits on a tab page of the main window, so its tab is selected first;
        ' WinForms PerformClick does nothing on a button that cannot be selected, such as one on a
        ' hidden tab.
        CType(add.Parent.Parent, TabControl).SelectedTab = add.Parent
        add.PerformClick()
        ' Validation runs on the form's controls so the empty new entry gets its error text on
        ' TextBox1.
        Forms(form).Window.ValidateChildren()
        Assert.Equal("不允许为空", Forms(form).Controls("TextBox1").Error)
        Press(form, "关闭")
        ' Closing drops the blank new row, leaving only the used entry in the table.
        Assert.Equal(1, DataTables(table).DataRows.Count)
        Assert.False(Forms(form).Opened)
    End Sub

    <Fact>
    Public Sub LoginListsEveryUserFirstSelected()
        ' The insert has no column list, so it depends on the users table's column order.
        Sql("insert into users values ('张三', '操作员', '1')")
        Menu("用户登录")
        Dim box As ComboBox = Forms("用户登录").Controls("UserName")
        ' Sorted with an ordinal comparer, so the order in which the list is filled does not
        ' matter.
        Assert.Equal({"admin", "张三"}, box.Items.Cast(Of String).OrderBy(Function(x) x, StringComparer.Ordinal))
        Assert.Equal(0, box.SelectedIndex)
    End Sub

    <Fact>
    Public Sub UserManagementAddsChangesAndDeletes()
        Menu("用户管理")
        Dim list As ListBox = Forms("用户管理").Controls("ListBox1")
        Press("用户管理", "增加")
        Assert.Equal({"请输入用户名和用户分组!"}, Press("增加用户", "确定"))
        Forms("增加用户").Controls("UserName").Value = "admin"
        Forms("增加用户").Controls("UserGroup").Value = "操作员"
        ' admin survives Start, so this name is always taken.
        Assert.Equal({"增加用户失败,已经能存在同名用户!"}, Press("增加用户", "确定"))
        Forms("增加用户").Controls("UserName").Value = "李四"
        Forms("增加用户").Controls("PassWord").Value = "8"
        Press("增加用户", "确定")
        ' The pattern is two base64 parts of 16 and 32 bytes joined by a colon; the typed "8"
        ' cannot match it, so the password is not stored as typed.
        Assert.Matches("^[A-Za-z0-9+/]{22}==:[A-Za-z0-9+/]{43}=$", Sql("select password from users where name='李四'"))
        Assert.Equal({"admin", "李四"}, list.Items.Cast(Of String))
        Assert.Equal("李四", list.SelectedItem)
        Press("用户管理", "更改")
        Forms("更改用户").Controls("UserName").Value = "王五"
        Forms("更改用户").Controls("UserGroup").Value = "会计"
        Forms("更改用户").Controls("PassWord").Value = "9"
        ' A successful change shows no message box.
        Assert.Empty(Press("更改用户", "确定"))
        ' group is an SQL keyword, so the column name has to be quoted.
        Assert.Equal("会计", Sql("select ""group"" from users where name='王五'"))
        Assert.Matches("^[A-Za-z0-9+/]{22}==:[A-Za-z0-9+/]{43}=$", Sql("select password from users where name='王五'"))
        Assert.Equal("王五", list.SelectedItem)
        ' Index 0 is admin, the first entry of the list.
        list.SelectedIndex = 0
        Assert.Equal({"管理员不能删除!"}, Press("用户管理", "删除"))
        list.SelectedIndex = 1
        Press("用户管理", "删除")
        Assert.Equal({"admin"}, list.Items.Cast(Of String))
        ' count(*) is bigint in PostgreSQL, which Npgsql returns as Long, hence 1L.
        Assert.Equal(1L, Sql("select count(*) from users"))
    End Sub

    <Fact>
    Public Sub SqlServerFormsAreNotRewrittenInsideLiterals()
        Menu("用户管理")
        Press("用户管理", "增加")
        ' Brackets, an apostrophe and braces in the name; finding it stored unchanged shows they
        ' were not rewritten inside the string literal.
        Forms("增加用户").Controls("UserName").Value = "[Name]'s {Users}"
        Forms("增加用户").Controls("UserGroup").Value = "组"
        Press("增加用户", "确定")
        Assert.Equal(1L, Sql("select count(*) from users where name = @p0", "[Name]'s {Users}"))
    End Sub

    <Fact>
    Public Sub ServerSettingIsShownAndSaved()
        Menu("软件注册")
        ' The server box opens showing ".".
        Assert.Equal(".", Forms("软件注册").Controls("TextBox1").Text)
        Forms("软件注册").Controls("TextBox1").Text = "localhost"
        Press("软件注册", "保存")
        Assert.False(Forms("软件注册").Opened)
        Assert.Contains("server=localhost", IO.File.ReadAllLines(IO.Path.Combine(Dir, "App.settings")))
    End Sub

    <Fact>
    Public Sub ProjectUpdateCopiesInANewerProjectFile()
        ' With no update folder set, nothing is newer.
        Assert.Equal({"项目已经是最新版本!"}, Menu("项目更新"))
        Dim source = IO.Directory.CreateDirectory(IO.Path.Combine(Dir, "update")).FullName
        IO.File.WriteAllText(IO.Path.Combine(source, "App.project"), "# newer")
        ' The write time is set a minute ahead so the source counts as newer than the project copy
        ' in Dir.
        IO.File.SetLastWriteTimeUtc(IO.Path.Combine(source, "App.project"), Date.UtcNow.AddMinutes(1))
        ProjectConfig.SaveConfigValue("update", source)
        Assert.Equal({"项目已更新,请重新打开项目!"}, Menu("项目更新"))
        ' The project file in Dir was overwritten with the newer copy.
        Assert.Equal("# newer", IO.File.ReadAllText(IO.Path.Combine(Dir, "App.project")))
    End Sub
End Class
