Option Compare Text

Imports Foxtable
Imports C1.C1Preview

Public Module UserCode

    ''' <summary>
    ''' Closes whichever form raised the control event; the same one-line handler shape recurs for
    ''' other close buttons further down.
    ''' </summary>
    Sub AsceDP5677ARDiqGV(ByVal e As Foxtable.ControlEventArgs)
        e.Form.Close()
    End Sub

    ''' <summary>
    ''' Deletes the current 运货单位_Table1 entry only when no hydj record on the server refers to it
    ''' through the shdw column, so a referenced name cannot be removed out from under existing
    ''' records.
    ''' </summary>
    Sub AE0cOnaNQ1oz0rV0d(ByVal e As Foxtable.ControlEventArgs)
        Dim c As New Foxtable.SQLCommand
        Dim n As String
        n = Tables("运货单位_Table1").Current.item("name")
        c.ConnectionName = "sqldb"
        ' Doubling each single quote keeps the name inside the SQL literal: O'Neil becomes
        ' 'O''Neil'. The {hydj} braces are left for Foxtable to resolve against the sqldb
        ' connection.
        c.CommandText = "select count(*) from {hydj} where shdw='" & Replace(n, "'", "''") & "'"
        ' ExecuteScalar returns the count(*) value, and any count above zero blocks the delete; a
        ' count of 3 and a count of 1 are treated alike.
        If c.ExecuteScalar > 0 Then
            MessageBox.Show("运单表中已经使用这个数据,不能删除!")
        Else
            ' The row is removed locally first and only reaches the database when the yhdw data
            ' table is saved on the next line; skipping the save would leave the deletion pending.
            Tables("运货单位_Table1").Current.Delete()
            DataTables("yhdw").save()
            MessageBox.Show("删除成功!")
        End If
    End Sub

    ''' <summary>
    ''' Marks exactly one checked row of 付款未收回_Table1 as 已结账. It first counts checked rows, then
    ''' moves hydj to that record, and only writes if it is not already settled.
    ''' </summary>
    Sub AgGj6oJq8HdBxlOfX(ByVal e As Foxtable.ControlEventArgs)
        Dim i As Integer = 0
        For Each checkedRow As Row In Tables("付款未收回_Table1").GetCheckedRows()
            i += 1
        Next
        ' More than one checked row clears all checks before leaving, so the user must pick again
        ' from scratch; zero checked rows leaves the (empty) selection as is.
        If i > 1 Then
            MessageBox.Show("每次只能结算1张运单!")
            Tables("付款未收回_Table1").ClearCheckedRows()
            Exit Sub
        End If
        If i = 0 Then
            MessageBox.Show("请选择1张运单以后再结算!")
            Exit Sub
        End If

        Dim r As Row
        Dim drowpo As Integer
        ' With exactly one checked row this loop runs once. FindRow returns the row's index in
        ' hydj or a negative value when absent; only a non-negative index moves Position, so on a
        ' miss Current stays on whatever hydj row was current before.
        For Each r In Tables("付款未收回_Table1").GetCheckedRows()
            drowpo = Tables("hydj").FindRow(r.DataRow)
            If drowpo >= 0 Then
                Tables("hydj").Position = drowpo
            End If
        Next

        ' The settled test and the write below both act on Tables("hydj").Current, which is why
        ' Position had to be moved first.
        If Tables("hydj").Current.item("jzbz") = "已结账" Then
            MessageBox.Show("此运单已经结账,请选择未结账的单据!")
            Exit Sub
        End If

        Tables("hydj").Current.item("jzbz") = "已结账"
        ' Saving the single current row commits the new jzbz value immediately; the checks are
        ' cleared only after the save.
        Tables("hydj").Current.save()
        Tables("付款未收回_Table1").ClearCheckedRows()
        MessageBox.Show("此单据已处理完毕!")


    End Sub

    ''' <summary>
    ''' Builds a print document from the form's own layout with GernatePrintDoc, sends it straight
    ''' to the printer and then closes the form.
    ''' </summary>
    Sub Ay0Pb3pcRxl7UPdsv(ByVal e As Foxtable.ControlEventArgs)
        Dim doc As PrintDoc = e.Form.GernatePrintDoc()
        doc.Print()

        e.Form.Close()
    End Sub

    Sub AFlMk7ZyTzg9xHGUk(ByVal e As Foxtable.ControlEventArgs)
        e.Form.Close()
    End Sub

    Sub AbucMrn4Q5l3NblOi(ByVal e As Foxtable.ControlEventArgs)
        e.Form.Close()
    End Sub

    ''' <summary>
    ''' Same one-row selection rules as the settlement handler above, but instead of writing
    ''' anything it leaves hydj positioned on the chosen record and opens the 收欠款 form.
    ''' </summary>
    Sub AsS1IndoAYXYNp55s(ByVal e As Foxtable.ControlEventArgs)
        Dim i As Integer = 0
        For Each checkedRow As Row In Tables("欠款未收回_Table1").GetCheckedRows()
            i += 1
        Next
        If i > 1 Then
            MessageBox.Show("每次只能处理1张运单!")
            Tables("欠款未收回_Table1").ClearCheckedRows()
            Exit Sub
        End If
        If i = 0 Then
            MessageBox.Show("请选择1张运单以后再处理!")
            Exit Sub
        End If

        Dim r As Row
        Dim drowpo As Integer
        For Each r In Tables("欠款未收回_Table1").GetCheckedRows()
            drowpo = Tables("hydj").FindRow(r.DataRow)
            If drowpo >= 0 Then
                Tables("hydj").Position = drowpo
            End If
        Next


        ' By the time this form opens, Tables("hydj").Current already points at the checked record
        ' when FindRow succeeded.
        Forms("收欠款").Open(Integer.MaxValue, Integer.MaxValue)
    End Sub

    ''' <summary>
    ''' Reads _Identify and billno from the current hydj row on a form event; the Integer assignment
    ''' converts the _Identify value and throws if it cannot be converted.
    ''' </summary>
    Sub AbrTwHeNLMNrenYtp(ByVal e As Foxtable.FormEventArgs)
        Dim mid As Integer = Tables("hydj").Current.item("_Identify")
        Dim billno As String = Tables("hydj").Current.item("billno")
    End Sub

    ''' <summary>
    ''' On this form event a current hydj row whose shdw is still null is deleted, so a record
    ''' started without a shdw value is not kept. Nothing is saved here.
    ''' </summary>
    Sub A4Ywdy00npz9Gi89W(ByVal e As Foxtable.FormEventArgs)
        If Tables("hydj").Current.isnull("shdw") Then Tables("hydj").Current.Delete()
    End Sub

    ''' <summary>
    ''' Allows at most one checked row before opening 运单打印; unlike the settlement handlers, zero
    ''' checked rows is not rejected and the form opens anyway.
    ''' </summary>
    Sub Au89pQ0e69MkA8LOH(ByVal e As Foxtable.ControlEventArgs)
        Dim i As Integer = 0
        For Each r In Tables("运单管理_Table1").GetCheckedRows()
            i += 1
        Next
        If i > 1 Then
            MessageBox.Show("每次只能打印1行!")
            Tables("运单管理_Table1").ClearCheckedRows()
            Exit Sub
        End If
        Forms("运单打印").Open(Integer.MaxValue, Integer.MaxValue)
    End Sub

    ''' <summary>
    ''' Reads back the value that the save handler further down writes under the same "server" key.
    ''' </summary>
    Sub AH2Kv2CiayQHpa8Vo(ByVal e As Foxtable.FormEventArgs)
        e.Form.Controls("TextBox1").Text = ProjectConfig.GetConfigValue("server", ".")
        '其中“server”是写入配置文件的主键
        '其中“.”是默认值
    End Sub

    ''' <summary>
    ''' Loads the ghdw data table, then hides the bm column in the 购货单位_Table1 grid.
    ''' </summary>
    Sub AwQ7qMoMztwqRBRmT(ByVal e As Foxtable.FormEventArgs)
        DataTables("ghdw").Load()
        Tables("购货单位_Table1").Cols("bm").Visible = False

    End Sub

    ''' <summary>
    ''' Same at-most-one-row rule as the 运单管理 print button, applied to 欠款录入_Table1 before opening
    ''' 运单打印; zero checked rows also passes.
    ''' </summary>
    Sub AqnPOQDYXEGq0uJAQ(ByVal e As Foxtable.ControlEventArgs)
        Dim i As Integer = 0
        For Each r In Tables("欠款录入_Table1").GetCheckedRows()
            i += 1
        Next
        If i > 1 Then
            MessageBox.Show("每次只能打印1行!")
            Tables("欠款录入_Table1").ClearCheckedRows()
            Exit Sub
        End If
        Forms("运单打印").Open(Integer.MaxValue, Integer.MaxValue)
    End Sub

    ''' <summary>
    ''' On load, sets the picker to today and uses that date to load only hydj records with zffs
    ''' '付款' for that day, then adds a per-day subtotal of hk and yf to 日结账_Table1.
    ''' </summary>
    Sub AczZSBusMjuXT115Z(ByVal e As Foxtable.FormEventArgs)
        e.Form.Controls("DateTimePicker1").value = Date.Today
        Dim t As DateTime
        t = e.Form.Controls("DateTimePicker1").value
        Dim f As String
        ' VB converts the DateTime to text with the current culture when concatenating; because
        ' Date.Today has a midnight time, only the date part ends up inside the quotes.
        f = "billdate ='" & t & "'"
        f += " and zffs = '付款'"
        ' LoadFilter must be set before Load, because Load fetches only the records matching the
        ' filter that is current at that moment.
        DataTables("hydj").LoadFilter = f
        DataTables("hydj").Load()
        Dim s1 As New SubtotalGroup
        s1.Aggregate = AggregateEnum.Sum
        s1.GroupOn = "billdate"
        s1.TotalOn = "hk,yf"
        s1.DateGroup = DateGroupEnum.Day
        s1.Caption = "{0}日 小计"


        With Tables("日结账_Table1")
            ' Clearing the existing groups first keeps repeated loads from stacking duplicate
            ' subtotal groups on the grid.
            .SubtotalGroups.Clear()
            .SubtotalGroups.Add(s1)
            .Subtotal()
        End With
    End Sub

    ''' <summary>
    ''' Loads the sj data table, then hides the bm column in the 司机_Table1 grid.
    ''' </summary>
    Sub AbD26gLFPhFEpibE1(ByVal e As Foxtable.FormEventArgs)
        DataTables("sj").Load()
        Tables("司机_Table1").Cols("bm").Visible = False
    End Sub

    ''' <summary>
    ''' Fills the UserName combo box with every distinct Name in the Users table, read through the
    ''' sqldb connection, and then selects the first entry.
    ''' </summary>
    Sub AqKLy4g9SqBQIfHn1(ByVal e As Foxtable.FormEventArgs)
        Dim b As WinForm.ComboBox = e.Form.Controls("UserName")
        Dim sqlCmd As New SQLCommand()

        sqlCmd.ConnectionName = "sqldb"
        ' DISTINCT makes each name appear once in the combo even if the table held it more than
        ' once.
        sqlCmd.CommandText = "SELECT DISTINCT Name From {Users}"
        Dim dt As Foxtable.DataTable = sqlCmd.ExecuteReader()

        For Each row In dt.DataRows '遍历数据表,将数据添加到组合框的Items中
            b.Items.Add(row("Name"))
        Next

        b.SelectedIndex = 0
    End Sub

    ''' <summary>
    ''' Renames or edits a user. The user's old name is not read from a control but from the form
    ''' caption, which the load handler of this form extended with "-" and the name selected in
    ''' 用户管理.
    ''' </summary>
    Sub AHVkoqIBjQXqCQtsm(ByVal e As Foxtable.ControlEventArgs)
        Dim name As String = e.Form.Controls("UserName").Value
        Dim grp As String = e.Form.Controls("UserGroup").Value
        Dim pwd As String = e.Form.Controls("PassWord").Value

        Dim sqlCmd As New Foxtable.SQLCommand
        Dim formn, ss() As String
        Dim nn As String
        formn = e.Form.Text
        ' Example: caption "更改用户-zhang" splits into {"更改用户", "zhang"}, and the last element,
        ' "zhang", becomes nn, the key in the Where clause.
        ss = formn.Split("-")
        nn = ss(ss.Length - 1)
        sqlCmd.ConnectionName = "sqldb"
        ' Only name and group are required; pwd is not checked, so an empty password is hashed and
        ' stored like any other.
        If name = "" OrElse grp = "" Then
            MessageBox.Show("请输入用户名和用户分组!", "提示", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Exit Sub
        End If

        sqlCmd.CommandText = "Update {Users} Set [Name] = '" & Replace(name, "'", "''") & "',[Group] = '" & Replace(grp, "'", "''")
        ' HashPassword draws a fresh salt on each call, so the stored value changes on every
        ' update even if the same password is typed again.
        sqlCmd.CommandText &= "', [Password] = '" & HashPassword(pwd) & "' Where [Name]= '" & Replace(nn, "'", "''") & "'"
        ' ExecuteNonQuery returns the number of affected rows. Exactly 1 counts as success; 0,
        ' when no row is named nn, shows the failure message and leaves the form open.
        If sqlCmd.ExecuteNonQuery = 1 Then
            If Forms("用户管理").Opened Then
                With Forms("用户管理").Controls("ListBox1")
                    ' Overwrites the entry at the list's current selection with the new name, so
                    ' 用户管理 reflects the change without reloading from the database.
                    .Items(.SelectedIndex) = name
                End With
            End If
            e.Form.Close()
        Else
            MessageBox.Show("更改用户失败!", "提示", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End If
    End Sub

    ''' <summary>
    ''' Appends "-" and the name selected in 用户管理's ListBox1 to this form's caption; the save
    ''' handler later takes the text after the last "-" as the user to update.
    ''' </summary>
    Sub AQBtn33hDkEELemMN(ByVal e As Foxtable.FormEventArgs)
        e.Form.Text = e.Form.Text & "-" & Forms("用户管理").Controls("ListBox1").SelectedItem
    End Sub

    ''' <summary>
    ''' Same reference check as the 运货单位 delete: the current 司机_Table1 entry is deleted, and sj
    ''' saved, only if no hydj record has it in the sj column.
    ''' </summary>
    Sub A17LRiHTQ76x8FTmB(ByVal e As Foxtable.ControlEventArgs)
        Dim c As New Foxtable.SQLCommand
        Dim n As String
        n = Tables("司机_Table1").Current.item("name")
        c.ConnectionName = "sqldb"
        c.CommandText = "select count(*) from {hydj} where sj='" & Replace(n, "'", "''") & "'"
        If c.ExecuteScalar > 0 Then
            MessageBox.Show("运单表中已经使用这个数据,不能删除!")
        Else
            Tables("司机_Table1").Current.Delete()
            DataTables("sj").save()
            MessageBox.Show("删除成功!")
        End If
    End Sub

    ''' <summary>
    ''' Loads hydj records dated between the two pickers inclusive with zffs '欠款', jzbz '未结帐' and
    ''' shbz '1', optionally narrowed to one shdw. It then groups 欠款结算_Table1 by shdw with hk and yf
    ''' sums.
    ''' </summary>
    Sub AeLBYvefqSGJnMWEO(ByVal e As Foxtable.ControlEventArgs)
        Dim t1, t2 As DateTime
        Dim f, ss As String
        t1 = e.Form.Controls("DateTimePicker1").value
        t2 = e.Form.Controls("DateTimePicker2").value
        ss = e.Form.Controls("ComboBox2").text
        Dim ssd As String = e.Form.Controls("ComboBox1").text
        ' Both bounds use >= and <=, so records dated exactly on t1 or t2 are included.
        f = "billdate >='" & t1 & "' and billdate<='" & t2 & "'"
        f += " and zffs = '欠款' and jzbz='未结帐' and shbz='1'"
        If ss <> "" Then
            f += " and shdw = '" & Replace(ss, "'", "''") & "'"
        End If

        DataTables("hydj").LoadFilter = f
        DataTables("hydj").Load()
        If Tables("hydj").Rows.Count > 0 Then
            Dim s1 As New SubtotalGroup
            s1.Aggregate = AggregateEnum.Sum
            s1.GroupOn = "shdw"
            s1.TotalOn = "hk,yf"
            s1.DateGroup = DateGroupEnum.Year
            s1.Caption = "{0} 年合计"
            With Tables("欠款结算_Table1")
                .SubtotalGroups.Clear()
                .SubtotalGroups.Add(s1)
                .Subtotal()
            End With

            ' A second group on "*" sums hk and yf over every row as the final total; Subtotal is
            ' called again so both groups are computed together.
            s1 = New SubtotalGroup
            s1.Aggregate = AggregateEnum.Sum
            s1.GroupOn = "*"
            s1.TotalOn = "hk,yf"
            s1.Caption = "总计"
            Tables("欠款结算_Table1").SubtotalGroups.Add(s1)
            Tables("欠款结算_Table1").Subtotal()

        End If

    End Sub

    ''' <summary>
    ''' Sets the control's Error text when its value is empty or Nothing; a non-empty value leaves
    ''' Error as it was.
    ''' </summary>
    Sub A2AuvMayAJa7yuhzv(ByVal e As Foxtable.ControlEventArgs)
        If e.Sender.Value = "" Or e.Sender.Value = Nothing Then
            e.Sender.Error = "不允许为空"
        End If


    End Sub

    ''' <summary>
    ''' Deletes the checked 运单管理_Table1 row unless it is audited, which here means shbz is "1". More
    ''' than one checked row is refused, while zero checked rows simply skips the loop with no
    ''' message.
    ''' </summary>
    Sub Af1gNj4gPPMhP5Not(ByVal e As Foxtable.ControlEventArgs)
        Dim i As Integer = 0
        For Each checkedRow As Row In Tables("运单管理_Table1").GetCheckedRows()
            i += 1
        Next
        If i > 1 Then
            MessageBox.Show("每次只能删除1行!")
            Tables("运单管理_Table1").ClearCheckedRows()
            Exit Sub
        End If

        Dim r As Row
        For Each r In Tables("运单管理_Table1").GetCheckedRows()
            If r.Item("shbz") = "1" Then
                MessageBox.Show("已经审核的单据不允许删除!")
            Else
                ' The data row is deleted and then saved, so the deletion is written back at once
                ' rather than waiting for a table-wide save.
                r.DataRow.Delete()
                r.Save()
                MessageBox.Show("已经删除选择的数据!")
            End If
        Next


    End Sub

    ''' <summary>
    ''' Applies the one-row and not-yet-settled checks to 欠款结算_Table1 and positions hydj on the
    ''' chosen record, then opens 结算明细 to collect the payment details instead of writing here.
    ''' </summary>
    Sub AZquiXPU6KvZtehoT(ByVal e As Foxtable.ControlEventArgs)
        Dim i As Integer = 0
        For Each checkedRow As Row In Tables("欠款结算_Table1").GetCheckedRows()
            i += 1
        Next
        If i > 1 Then
            MessageBox.Show("每次只能结算1张运单!")
            Tables("欠款结算_Table1").ClearCheckedRows()
            Exit Sub
        End If
        If i = 0 Then
            MessageBox.Show("请选择1张运单以后再结算!")
            Exit Sub
        End If

        Dim r As Row
        Dim drowpo As Integer
        For Each r In Tables("欠款结算_Table1").GetCheckedRows()
            drowpo = Tables("hydj").FindRow(r.DataRow)
            If drowpo >= 0 Then
                Tables("hydj").Position = drowpo
            End If
        Next

        If Tables("hydj").Current.item("jzbz") = "已结账" Then
            MessageBox.Show("此运单已经结账,请选择未结账的单据!")
            Exit Sub
        End If

        Forms("结算明细").Open(Integer.MaxValue, Integer.MaxValue)
    End Sub

    ''' <summary>
    ''' Same guarded single-row delete as for 运单管理, applied to 欠款录入_Table1: audited rows with shbz
    ''' "1" are refused.
    ''' </summary>
    Sub Axx3OoIo3qKTR8JGf(ByVal e As Foxtable.ControlEventArgs)
        Dim i As Integer = 0
        For Each checkedRow As Row In Tables("欠款录入_Table1").GetCheckedRows()
            i += 1
        Next
        If i > 1 Then
            MessageBox.Show("每次只能删除1行!")
            Tables("欠款录入_Table1").ClearCheckedRows()
            Exit Sub
        End If

        Dim r As Row
        For Each r In Tables("欠款录入_Table1").GetCheckedRows()
            If r.Item("shbz") = "1" Then
                MessageBox.Show("已经审核的单据不允许删除!")
            Else
                r.DataRow.Delete()
                r.Save()
                MessageBox.Show("已经删除选择的数据!")
            End If
        Next

    End Sub

    ''' <summary>
    ''' On form load, shows hk minus yf of the current hydj record in TextBox10; for hk 500 and yf
    ''' 30 the box shows "470".
    ''' </summary>
    Sub AUSfEl7EGDXc1qRrI(ByVal e As Foxtable.FormEventArgs)
        Dim an1, an2, an3 As Double
        an1 = Tables("hydj").Current.Item("hk")
        an2 = Tables("hydj").Current.Item("yf")
        an3 = an1 - an2
        e.Form.Controls("TextBox10").value = CStr(an3)
    End Sub

    ''' <summary>
    ''' Same one-row selection and hydj positioning as the settlement buttons, but on 欠款已结_Table1
    ''' and with no settled check, before opening 结算打印.
    ''' </summary>
    Sub AjDcg9DjItjAWZTye(ByVal e As Foxtable.ControlEventArgs)
        Dim i As Integer = 0
        For Each checkedRow As Row In Tables("欠款已结_Table1").GetCheckedRows()
            i += 1
        Next
        If i > 1 Then
            MessageBox.Show("每次只能打印1张运单!")
            Tables("欠款已结_Table1").ClearCheckedRows()
            Exit Sub
        End If
        If i = 0 Then
            MessageBox.Show("请选择1张运单以后再打印!")
            Exit Sub
        End If

        Dim r As Row
        Dim drowpo As Integer
        For Each r In Tables("欠款已结_Table1").GetCheckedRows()
            drowpo = Tables("hydj").FindRow(r.DataRow)
            If drowpo >= 0 Then
                Tables("hydj").Position = drowpo
            End If
        Next
        Forms("结算打印").Open(Integer.MaxValue, Integer.MaxValue)
    End Sub

    ''' <summary>
    ''' Removes the user selected in ListBox1 from the Users table and from the list; with nothing
    ''' selected, it does nothing.
    ''' </summary>
    Sub AvCNJOxzemuZdaG3C(ByVal e As Foxtable.ControlEventArgs)
        Dim lst As WinForm.ListBox = e.Form.Controls("ListBox1")
        If lst.SelectedIndex < 0 Then
            Exit Sub
        End If

        Dim selName As String = lst.SelectedItem
        ' Option Compare Text makes this comparison case-insensitive, so "Admin" or "ADMIN" is
        ' refused as well.
        If selName = "admin" Then
            MessageBox.Show("管理员不能删除!")
        Else
            Dim sqlCmd As New Foxtable.SQLCommand
            sqlCmd.ConnectionName = "sqldb"
            sqlCmd.CommandText = "Delete From {Users} Where [Name] = '" & Replace(selName, "'", "''") & "'"
            sqlCmd.ExecuteNonQuery()
            ' The list entry is removed whatever row count the Delete returned; Select then
            ' returns focus to the list.
            lst.Items.RemoveAt(lst.SelectedIndex)
            lst.Select()
        End If
    End Sub

    ''' <summary>
    ''' When the form is closed with TextBox1 empty, the pending change on the current ghdw row is
    ''' rejected, so the blank entry being added is discarded rather than kept.
    ''' </summary>
    Sub ArKP9e5HmZxprRVYO(ByVal e As Foxtable.ControlEventArgs)
        If e.Form.Controls("TextBox1").Value = "" Then
            Dim newRow As Row = Tables("ghdw").Current  '获取正在添加的行
            newRow.Reject()

        End If
        e.Form.Close()
    End Sub

    ''' <summary>
    ''' Builds a load filter from fixed conditions zffs '付款' and shbz '1', plus shdw and jzbz when
    ''' their combo boxes hold text. It then sorts newest first and adds per-shdw and grand-total
    ''' sums of hk and yf.
    ''' </summary>
    Sub ASFRL05I1J5dKaoNy(ByVal e As Foxtable.ControlEventArgs)
        Dim shdw As String = e.Form.Controls("ComboBox2").text
        Dim ss As String = e.Form.Controls("ComboBox1").text
        Dim filter As String
        ' filter starts as Nothing, and VB string concatenation treats Nothing as empty, so the
        ' first += yields just the fixed conditions.
        filter += "zffs = '付款' and shbz='1'"
        If shdw <> "" Then
            filter += " and shdw = '" & Replace(shdw, "'", "''") & "'"
        End If
        If ss <> "" Then
            filter += " and jzbz = '" & Replace(ss, "'", "''") & "'"
        End If


        DataTables("hydj").LoadFilter = filter
        DataTables("hydj").Load()
        Tables("付款未收回_Table1").Sort = "billdate DESC"
        If Tables("付款未收回_Table1").Rows.Count > 0 Then
            Dim s1 As New SubtotalGroup
            s1.Aggregate = AggregateEnum.Sum
            s1.GroupOn = "shdw"
            s1.TotalOn = "hk,yf"
            s1.DateGroup = DateGroupEnum.Year
            s1.Caption = "{0} 年合计"

            With Tables("付款未收回_Table1")
                .SubtotalGroups.Clear()
                .SubtotalGroups.Add(s1)
                .Subtotal()
            End With

            s1 = New SubtotalGroup
            s1.Aggregate = AggregateEnum.Sum
            s1.GroupOn = "*"
            s1.TotalOn = "hk,yf"
            s1.Caption = "总计"
            Tables("付款未收回_Table1").SubtotalGroups.Add(s1)
            Tables("付款未收回_Table1").Subtotal()

        End If

    End Sub

    ''' <summary>
    ''' Opens the combo's drop-down list and selects its first item.
    ''' </summary>
    Sub Ae2bCAbzZFqGUPhMs(ByVal e As Foxtable.ControlEventArgs)
        e.Sender.OpenDropDown()
        e.Sender.SelectedIndex = 0
    End Sub

    Sub Ah8kMyxjPhucjz7Qk(ByVal e As Foxtable.FormEventArgs)
        Dim mid As Integer = Tables("hydj").Current.item("_Identify")
        Dim billno As String = Tables("hydj").Current.item("billno")


    End Sub

    ''' <summary>
    ''' Same cleanup as the earlier handler: a current hydj row with null shdw is deleted when this
    ''' form event fires.
    ''' </summary>
    Sub AowF8ulT1jaFseoVp(ByVal e As Foxtable.FormEventArgs)
        If Tables("hydj").Current.isnull("shdw") Then Tables("hydj").Current.Delete()
    End Sub

    ''' <summary>
    ''' On this form event, rebuilds the per-shdw subtotal and the "*" grand total on 欠款未收回_Table1,
    ''' but only when the grid has rows.
    ''' </summary>
    Sub A9MqUz5IctlccgiqW(ByVal e As Foxtable.FormEventArgs)
        If Tables("欠款未收回_Table1").Rows.Count > 0 Then
            Dim s1 As New SubtotalGroup
            s1.Aggregate = AggregateEnum.Sum
            s1.GroupOn = "shdw"
            s1.TotalOn = "hk,yf"
            s1.DateGroup = DateGroupEnum.Year
            s1.Caption = "{0} 年合计"
            With Tables("欠款未收回_Table1")
                .SubtotalGroups.Clear()
                .SubtotalGroups.Add(s1)
                .Subtotal()
            End With

            s1 = New SubtotalGroup
            s1.Aggregate = AggregateEnum.Sum
            s1.GroupOn = "*"
            s1.TotalOn = "hk,yf"
            s1.Caption = "总计"
            Tables("欠款未收回_Table1").SubtotalGroups.Add(s1)
            Tables("欠款未收回_Table1").Subtotal()

        End If


    End Sub

    Sub A5N7uhafScot4sMF0(ByVal e As Foxtable.ControlEventArgs)
        e.Sender.OpenDropDown()
        e.Sender.SelectedIndex = 0

    End Sub

    Sub A1dCiptzzq9nC2ZME(ByVal e As Foxtable.ControlEventArgs)
        '将Textbox1的Text编写到配置文件
        ProjectConfig.SaveConfigValue("server", e.Form.Controls("TextBox1").Text)
        '其中“server”是写入配置文件的主键
        '其中e.Form.Controls("TextBox1").Text是将要写入的值
        e.Form.Close()

    End Sub

    ''' <summary>
    ''' Reverses the audit of every checked 欠款录入_Table1 row by setting shbz to "0" and saving each
    ''' row, then clears the checks and reports the count; with nothing checked the message reports
    ''' 0.
    ''' </summary>
    Sub AUHn9PJcT6amtMUSp(ByVal e As Foxtable.ControlEventArgs)
        Dim i As Integer
        Dim r As Row
        For Each r In Tables("欠款录入_Table1").GetCheckedRows()
            r.Item("shbz") = "0"
            r.Save()
            i += 1
        Next
        Tables("欠款录入_Table1").ClearCheckedRows()
        MessageBox.Show("审核完成!共反审核" & i & "条数据")
    End Sub

    ''' <summary>
    ''' Loads 欠款 records in the picked date range, optionally filtered by shdw and by a zffs value
    ''' from ComboBox1, then sorts by billdate then billno, both descending, and adds one grand
    ''' total.
    ''' </summary>
    Sub AbhXnEL6eySLvqzLX(ByVal e As Foxtable.ControlEventArgs)
        Dim t1, t2 As DateTime
        Dim f, ss As String
        t1 = e.Form.Controls("DateTimePicker1").value
        t2 = e.Form.Controls("DateTimePicker2").value
        ss = e.Form.Controls("ComboBox2").text
        Dim ssd As String = e.Form.Controls("ComboBox1").text
        f = "billdate >='" & t1 & "' and billdate<='" & t2 & "' and zffs='欠款'"
        If ss <> "" Then
            f += " and shdw = '" & Replace(ss, "'", "''") & "'"
        End If
        ' The ComboBox1 condition is added to the fixed zffs='欠款', so a ComboBox1 value of '付款'
        ' produces "zffs='欠款' and zffs='付款'", which no record can match.
        If ssd <> "" Then
            f += " and zffs = '" & Replace(ssd, "'", "''") & "'"
        End If

        DataTables("hydj").LoadFilter = f
        DataTables("hydj").Load()
        Tables("欠款录入_Table1").Sort = "billdate DESC,billno DESC"
        If Tables("欠款录入_Table1").Rows.Count > 0 Then


            Dim s1 As New SubtotalGroup
            s1.Aggregate = AggregateEnum.Sum
            s1.GroupOn = "*"
            s1.TotalOn = "hk,yf"
            s1.Caption = "总计"

            With Tables("欠款录入_Table1")
                .SubtotalGroups.Clear()
                .SubtotalGroups.Add(s1)
                .Subtotal()
            End With
        End If

    End Sub

    ''' <summary>
    ''' Mirror of the 欠款录入 query for 付款 records shown in 运单管理_Table1, with the same optional shdw
    ''' and ComboBox1 zffs conditions and a single grand total.
    ''' </summary>
    Sub AbxjaHm2UoaxRu24i(ByVal e As Foxtable.ControlEventArgs)
        Dim t1, t2 As DateTime
        Dim f, ss As String
        t1 = e.Form.Controls("DateTimePicker1").value
        t2 = e.Form.Controls("DateTimePicker2").value
        ss = e.Form.Controls("ComboBox2").text
        Dim ssd As String = e.Form.Controls("ComboBox1").text
        f = "billdate >='" & t1 & "' and billdate<='" & t2 & "' and zffs='付款'"
        If ss <> "" Then
            f += " and shdw = '" & Replace(ss, "'", "''") & "'"
        End If

        If ssd <> "" Then
            f += " and zffs = '" & Replace(ssd, "'", "''") & "'"
        End If
        DataTables("hydj").LoadFilter = f
        DataTables("hydj").Load()
        Tables("运单管理_Table1").Sort = "billdate DESC,billno DESC"
        If Tables("运单管理_Table1").Rows.Count > 0 Then

            Dim s1 As New SubtotalGroup
            s1.Aggregate = AggregateEnum.Sum
            s1.GroupOn = "*"
            s1.TotalOn = "hk,yf"
            s1.Caption = "总计"

            With Tables("运单管理_Table1")
                .SubtotalGroups.Clear()
                .SubtotalGroups.Add(s1)
                .Subtotal()
            End With
        End If

    End Sub

    ''' <summary>
    ''' Reverses the audit of the checked 运单管理_Table1 rows by setting shbz to "0" one by one, saving
    ''' each, then clears the checks and reports how many changed.
    ''' </summary>
    Sub An8ZDd2w0KyNMAizK(ByVal e As Foxtable.ControlEventArgs)
        Dim i As Integer
        Dim r As Row
        For Each r In Tables("运单管理_Table1").GetCheckedRows()
            r.Item("shbz") = "0"
            r.Save()
            i += 1
        Next
        Tables("运单管理_Table1").ClearCheckedRows()
        MessageBox.Show("审核完成!共反审核" & i & "条数据")
    End Sub

    Sub AetLvqMUx3IRioShW(ByVal e As Foxtable.ControlEventArgs)
        e.Form.Close()
    End Sub

    ''' <summary>
    ''' Same as the print button, except the generated document is shown in preview before the form
    ''' closes.
    ''' </summary>
    Sub Ab1IPCevJEhF29YES(ByVal e As Foxtable.ControlEventArgs)
        Dim doc As PrintDoc = e.Form.GernatePrintDoc()
        doc.Preview()
        e.Form.Close()
    End Sub

    ''' <summary>
    ''' Same rule as the ghdw form: closing with TextBox1 empty rejects the pending change on the
    ''' current yhdw row.
    ''' </summary>
    Sub ADpiC6wNK0ZqliOae(ByVal e As Foxtable.ControlEventArgs)
        If e.Form.Controls("TextBox1").Value = "" Then
            Dim newRow As Row = Tables("yhdw").Current  '获取正在添加的行
            newRow.Reject()
        End If
        e.Form.Close()
    End Sub

    ''' <summary>
    ''' Opens 更改用户 only when a user is selected, because that form builds its caption from
    ''' ListBox1's selected item on load.
    ''' </summary>
    Sub AQN7AyvuIqjWNuxsA(ByVal e As Foxtable.ControlEventArgs)
        If e.Form.Controls("ListBox1").SelectedIndex >= 0 Then
            Forms("更改用户").Open(Integer.MaxValue, Integer.MaxValue)
            e.Form.Controls("ListBox1").Select()
        End If
    End Sub

    ''' <summary>
    ''' Adds a user after three checks: name and group must be filled, and no existing row may have
    ''' the same Name. The password is stored only as the salted hash from HashPassword.
    ''' </summary>
    Sub AqPkWbb9aYGQ8VYB7(ByVal e As Foxtable.ControlEventArgs)
        Dim name As String = e.Form.Controls("UserName").Value
        Dim grp As String = e.Form.Controls("UserGroup").Value
        Dim pwd As String = e.Form.Controls("PassWord").Value

        Dim sqlCmd As New Foxtable.SQLCommand
        sqlCmd.ConnectionName = "sqldb"
        If name = "" OrElse grp = "" Then
            MessageBox.Show("请输入用户名和用户分组!", "提示", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Exit Sub
        End If

        sqlCmd.CommandText = "Select Count(*) From {Users} Where Name = '" & Replace(name, "'", "''") & "'"
        ' Any count above zero stops the insert; together with the check above, the same name is
        ' not inserted twice from this form.
        If sqlCmd.ExecuteScalar > 0 Then
            MessageBox.Show("增加用户失败,已经能存在同名用户!", "提示", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Exit Sub
        End If

        sqlCmd.CommandText = "Insert Into {Users} ([Name],[Group],[Password]) Values ('" & Replace(name, "'", "''") & "','" & Replace(grp, "'", "''") & "','" & HashPassword(pwd) & "')"
        ' When the insert does not report exactly one row, nothing is shown and the form stays
        ' open.
        If sqlCmd.ExecuteNonQuery = 1 Then
            If Forms("用户管理").Opened Then
                With Forms("用户管理").Controls("ListBox1")
                    .Items.Add(name)
                    ' Selects the newly added name, which is always the last item after Add.
                    .SelectedIndex = .Items.Count - 1
                End With
            End If
            e.Form.Close()
        End If
    End Sub

    ''' <summary>
    ''' Requires a payment method from ComboBox5, then stamps the current hydj record as 已结账 with
    ''' that fkfs and the current time, saves it and opens 结算打印.
    ''' </summary>
    Sub ACVAm8ucDJr3d9j6D(ByVal e As Foxtable.ControlEventArgs)
        Dim fkfs As String = e.Form.Controls("ComboBox5").Value
        If fkfs = "" Then
            MessageBox.Show("请选择付款方式!")
        Else
            Tables("hydj").Current.item("jzbz") = "已结账"
            Tables("hydj").Current.item("fkfs") = fkfs
            Tables("hydj").Current.item("xgsj") = Date.Now
            ' The record is saved before 结算打印 opens, so the updated jzbz, fkfs and xgsj are
            ' already committed while that form is open.
            Tables("hydj").Current.save()
            Forms("结算打印").Open(Integer.MaxValue, Integer.MaxValue)
            Tables("欠款结算_Table1").ClearCheckedRows()
            e.Form.Close()
        End If
    End Sub

    Sub ATxahxclRU7Sa6wkv(ByVal e As Foxtable.ControlEventArgs)
        Dim doc As PrintDoc = e.Form.GernatePrintDoc()
        doc.Preview()
        e.Form.Close()
    End Sub

    Sub Aqr3HzEEEQ9O8RLQb(ByVal e As Foxtable.ControlEventArgs)
        e.Form.Close()
    End Sub

    ''' <summary>
    ''' Settles every checked 欠款结算_Table1 row at once with payment method 现金, printing one receipt
    ''' per row and showing the combined sums at the end.
    ''' </summary>
    Sub Am8NltLwt8Ooyj3YC(ByVal e As Foxtable.ControlEventArgs)
        Dim hkc, yfc, sfc As Double
        Dim i As Integer = 0
        For Each checkedRow As Row In Tables("欠款结算_Table1").GetCheckedRows()
            ' All checked rows are inspected before any change, so one settled row cancels the
            ' whole batch with nothing written. The checks stay in place so the user can adjust
            ' them.
            If checkedRow.Item("jzbz") = "已结账" Then
                MessageBox.Show("选择的单据中有已结账的,请检查并重新选择")
                Exit Sub
            End If
            i += 1
        Next
        If i = 0 Then
            MessageBox.Show("请选择运单以后再结算!")
            Exit Sub
        End If

        Dim r As Row
        ' Each row is saved on its own before its receipt is built, so the printed 结算时间 comes from
        ' the xgsj just written.
        For Each r In Tables("欠款结算_Table1").GetCheckedRows()
            r.Item("fkfs") = "现金"
            r.Item("xgsj") = Date.Now
            r.Item("jzbz") = "已结账"
            r.Save()
            hkc += r.Item("hk")
            yfc += r.Item("yf")
            Dim doc As New PrintDoc  '定义文档打印方式
            ' The page is set to 75 by 110 with small margins; the two table columns below, 30 and
            ' 45, add up to the same 75.
            doc.PageSetting.Width = 75  '设置文档宽度
            doc.PageSetting.Height = 110 ' 设置文档高度
            doc.PageSetting.LeftMargin = 10  '设置左边距
            doc.PageSetting.RightMargin = 3  '设置右边距
            doc.PageSetting.TopMargin = 3  '设置上边距
            doc.PageSetting.BottomMargin = 5  '设置下边距

            '插入表格
            Dim tb As New RenderTable
            Dim sti As New RenderText
            sti.Text = "结 算 单"
            sti.Style.FontBold = True
            sti.Style.FontSize = 15
            sti.Style.TextAlignHorz = AlignHorzEnum.Center
            sti.Style.Spacing.Bottom = 3
            doc.Body.Children.Add(sti)
            ' Eleven rows, one per label and value pair from 运单日期 down to an empty 签字 cell left
            ' for a handwritten signature.
            tb.Rows.Count = 11
            tb.Cols.Count = 2
            tb.Height = 85
            tb.Cols(0).Width = 30
            tb.Cols(1).Width = 45
            tb.CellStyle.Spacing.All = 1
            tb.Style.TextAlignVert = AlignVertEnum.Center
            tb.Cells(0, 0).Text = "运单日期:"
            tb.Cells(0, 1).Text = r.Item("billdate")
            tb.Cells(1, 0).Text = "送货单位:"
            tb.Cells(1, 1).Text = r.Item("shdw")
            tb.Cells(2, 0).Text = "购货单位:"
            tb.Cells(2, 1).Text = r.Item("ghdw")
            tb.Cells(3, 0).Text = "货款:"
            tb.Cells(3, 1).Text = r.Item("hk")
            tb.Cells(4, 0).Text = "欠运费:"
            tb.Cells(4, 1).Text = r.Item("yf")
            tb.Cells(5, 0).Text = "实付:"
            ' The value printed for 实付 is worked out per row as hk minus yf; for hk 1000 and yf 50
            ' it prints 950.
            tb.Cells(5, 1).Text = r.Item("hk") - r.Item("yf")
            tb.Cells(6, 0).Text = "司机:"
            tb.Cells(6, 1).Text = r.Item("sj")
            tb.Cells(7, 0).Text = "付款方式:"
            tb.Cells(7, 1).Text = r.Item("fkfs")
            tb.Cells(8, 0).Text = "备注:"
            tb.Cells(8, 1).Text = r.Item("bz")
            tb.Cells(9, 0).Text = "结算时间:"
            tb.Cells(9, 1).Text = r.Item("xgsj")
            tb.Cells(10, 0).Text = "签字:"
            tb.Cells(10, 1).Text = ""
            doc.Body.Children.Add(tb)
            ' Printing happens inside the loop, so three checked rows produce three separate
            ' receipts.
            doc.Print()
        Next
        ' Totals are summed across the batch: rows with hk 1000/yf 50 and 600/20 give hkc 1600,
        ' yfc 70 and sfc 1530.
        sfc = hkc - yfc
        MessageBox.Show("本次结算【货款总计:" & hkc & "】,【欠运费总计:" & yfc & "】,【实付总计:" & sfc & "】")
        Tables("欠款结算_Table1").ClearCheckedRows()
    End Sub

    Sub AJIF9zpOTjBi2JvgU(ByVal e As Foxtable.ControlEventArgs)
        e.Form.Close()
    End Sub

    ''' <summary>
    ''' Another blank-value check that sets the sender's Error text when its value is empty or
    ''' Nothing.
    ''' </summary>
    Sub AZW7rd190V07xzmSH(ByVal e As Foxtable.ControlEventArgs)
        If e.Sender.Value = "" Or e.Sender.Value = Nothing Then
            e.Sender.Error = "不允许为空"
        End If

    End Sub

    ''' <summary>
    ''' Sets the current hydj record's jzbz to "未结帐" and saves it, clears the 欠款未收回 checks, and
    ''' rebuilds only the per-shdw subtotal there before closing.
    ''' </summary>
    Sub A52kqpyK08z4Sd8XJ(ByVal e As Foxtable.ControlEventArgs)
        Tables("hydj").Current.item("jzbz") = "未结帐"
        Tables("hydj").Current.save()
        Tables("欠款未收回_Table1").ClearCheckedRows()
        If Tables("欠款未收回_Table1").Rows.Count > 0 Then
            Dim s1 As New SubtotalGroup
            s1.Aggregate = AggregateEnum.Sum
            s1.GroupOn = "shdw"
            s1.TotalOn = "hk,yf"
            s1.DateGroup = DateGroupEnum.Year
            s1.Caption = "{0} 年合计"
            With Tables("欠款未收回_Table1")
                .SubtotalGroups.Clear()
                .SubtotalGroups.Add(s1)
                .Subtotal()
            End With
        End If
        e.Form.Close()
    End Sub

    ''' <summary>
    ''' Fills ListBox1 with the distinct user names from Users and selects the first one.
    ''' </summary>
    Sub AWOSdk3DSN5OPI6bY(ByVal e As Foxtable.FormEventArgs)
        Dim sqlCmd As New SQLCommand(), dt As Foxtable.DataTable
        Dim uLst As WinForm.ListBox = e.Form.Controls("ListBox1")

        sqlCmd.ConnectionName = "sqldb"
        sqlCmd.CommandText = "SELECT DISTINCT Name From {Users}"
        dt = sqlCmd.ExecuteReader()

        For Each row In dt.DataRows '遍历数据表,将数据添加到ListBox1.Items中
            uLst.Items.Add(row("Name"))
        Next

        ' The early exit keeps SelectedIndex from being set on an empty list.
        If uLst.Items.Count <= 0 Then Exit Sub
        uLst.SelectedIndex = 0
    End Sub

    ''' <summary>
    ''' Reference check for 购货单位: the current entry is deleted, and ghdw saved, only when no hydj
    ''' record has it in the ghdw column.
    ''' </summary>
    Sub AqYTolyWGgfohNX9n(ByVal e As Foxtable.ControlEventArgs)
        Dim c As New Foxtable.SQLCommand
        Dim n As String
        n = Tables("购货单位_Table1").Current.item("name")
        c.ConnectionName = "sqldb"
        c.CommandText = "select count(*) from {hydj} where ghdw='" & Replace(n, "'", "''") & "'"
        If c.ExecuteScalar > 0 Then
            MessageBox.Show("运单表中已经使用这个数据,不能删除!")
        Else
            Tables("购货单位_Table1").Current.Delete()
            DataTables("ghdw").save()
            MessageBox.Show("删除成功!")
        End If
    End Sub

    ''' <summary>
    ''' Audits every checked 欠款录入_Table1 row by setting shbz to "1" and saving each, then clears
    ''' checks and reports the count. Audited rows are then refused by the delete button.
    ''' </summary>
    Sub ARd9vpVoPCVLBGHjD(ByVal e As Foxtable.ControlEventArgs)
        Dim i As Integer
        Dim r As Row
        For Each r In Tables("欠款录入_Table1").GetCheckedRows()
            r.Item("shbz") = "1"
            r.Save()
            i += 1
        Next
        Tables("欠款录入_Table1").ClearCheckedRows()
        MessageBox.Show("审核完成!共审核" & i & "条数据")
    End Sub

    ''' <summary>
    ''' Loads hydj records with zffs '欠款', jzbz '欠未收' and shbz '1', optionally for one shdw, and
    ''' subtotals them on 欠款未收回_Table1 by shdw with a grand total.
    ''' </summary>
    Sub AGCvmwtkbJXiCABSp(ByVal e As Foxtable.ControlEventArgs)
        Dim shdw As String = e.Form.Controls("ComboBox2").text
        Dim ss As String = e.Form.Controls("ComboBox1").text
        Dim filter As String
        filter = "zffs = '欠款' and jzbz='欠未收' and shbz='1'"
        If shdw <> "" Then
            filter += " and shdw = '" & Replace(shdw, "'", "''") & "'"
        End If


        DataTables("hydj").LoadFilter = filter
        DataTables("hydj").Load()
        If Tables("hydj").Rows.Count > 0 Then
            Dim s1 As New SubtotalGroup
            s1.Aggregate = AggregateEnum.Sum
            s1.GroupOn = "shdw"
            s1.TotalOn = "hk,yf"
            s1.DateGroup = DateGroupEnum.Year
            s1.Caption = "{0} 年合计"
            With Tables("欠款未收回_Table1")
                .SubtotalGroups.Clear()
                .SubtotalGroups.Add(s1)
                .Subtotal()
            End With

            s1 = New SubtotalGroup
            s1.Aggregate = AggregateEnum.Sum
            s1.GroupOn = "*"
            s1.TotalOn = "hk,yf"
            s1.Caption = "总计"
            Tables("欠款未收回_Table1").SubtotalGroups.Add(s1)
            Tables("欠款未收回_Table1").Subtotal()

        End If

    End Sub

    ''' <summary>
    ''' Audits the checked 运单管理_Table1 rows by setting shbz to "1", saving each, then clears the
    ''' checks and reports how many were audited.
    ''' </summary>
    Sub AasYiLikagHaPwRVe(ByVal e As Foxtable.ControlEventArgs)
        Dim i As Integer
        Dim r As Row
        For Each r In Tables("运单管理_Table1").GetCheckedRows()
            r.Item("shbz") = "1"
            r.Save()
            i += 1
        Next
        Tables("运单管理_Table1").ClearCheckedRows()
        MessageBox.Show("审核完成!共审核" & i & "条数据")
    End Sub

    Sub A1x5ccQB2Fl9ueWbW(ByVal e As Foxtable.ControlEventArgs)
        e.Form.Close()
    End Sub

    ''' <summary>
    ''' Opens 增加用户, whose save handler appends the new name to this list while the form is open,
    ''' then returns focus to ListBox1.
    ''' </summary>
    Sub AU37AWb1EdaNWuH66(ByVal e As Foxtable.ControlEventArgs)
        Forms("增加用户").Open(Integer.MaxValue, Integer.MaxValue)
        e.Form.Controls("ListBox1").Select()
    End Sub

    ''' <summary>
    ''' Same blank-value rule as the other validators: an empty or Nothing value sets the sender's
    ''' Error text.
    ''' </summary>
    Sub AkUtJdKVL0k05HjIy(ByVal e As Foxtable.ControlEventArgs)
        If e.Sender.Value = "" Or e.Sender.Value = Nothing Then
            e.Sender.Error = "不允许为空"
        End If
    End Sub

    ''' <summary>
    ''' Loads the yhdw data table, then hides the bm column in the 运货单位_Table1 grid.
    ''' </summary>
    Sub AH86fMAGul2grB6qW(ByVal e As Foxtable.FormEventArgs)
        DataTables("yhdw").Load()
        Tables("运货单位_Table1").Cols("bm").Visible = False
    End Sub

    ''' <summary>
    ''' Loads already settled 欠款 records, jzbz '已结账' and shbz '1', within the inclusive date range,
    ''' optionally for one shdw, and subtotals them on 欠款已结_Table1.
    ''' </summary>
    Sub AzCU8zufPC69ULple(ByVal e As Foxtable.ControlEventArgs)
        Dim t1, t2 As DateTime
        Dim f, ss As String
        t1 = e.Form.Controls("DateTimePicker1").value
        t2 = e.Form.Controls("DateTimePicker2").value
        ss = e.Form.Controls("ComboBox2").text
        Dim ssd As String = e.Form.Controls("ComboBox1").text
        f = "billdate >='" & t1 & "' and billdate<='" & t2 & "'"
        f += " And zffs = '欠款' and jzbz='已结账' and shbz='1'"
        If ss <> "" Then
            f += " and shdw = '" & Replace(ss, "'", "''") & "'"
        End If

        DataTables("hydj").LoadFilter = f
        DataTables("hydj").Load()
        If Tables("hydj").Rows.Count > 0 Then
            Dim s1 As New SubtotalGroup
            s1.Aggregate = AggregateEnum.Sum
            s1.GroupOn = "shdw"
            s1.TotalOn = "hk,yf"
            s1.DateGroup = DateGroupEnum.Year
            s1.Caption = "{0} 年合计"
            With Tables("欠款已结_Table1")
                .SubtotalGroups.Clear()
                .SubtotalGroups.Add(s1)
                .Subtotal()
            End With

            s1 = New SubtotalGroup
            s1.Aggregate = AggregateEnum.Sum
            s1.GroupOn = "*"
            s1.TotalOn = "hk,yf"
            s1.Caption = "总计"
            Tables("欠款已结_Table1").SubtotalGroups.Add(s1)
            Tables("欠款已结_Table1").Subtotal()

        End If

    End Sub

    ''' <summary>
    ''' On this form event, rebuilds the per-shdw subtotal and the "*" grand total on 付款未收回_Table1
    ''' when it has rows.
    ''' </summary>
    Sub A1MUiua3FlDVvYKpv(ByVal e As Foxtable.FormEventArgs)
        If Tables("付款未收回_Table1").Rows.Count > 0 Then
            Dim s1 As New SubtotalGroup
            s1.Aggregate = AggregateEnum.Sum
            s1.GroupOn = "shdw"
            s1.TotalOn = "hk,yf"
            s1.DateGroup = DateGroupEnum.Year
            s1.Caption = "{0} 年合计"
            With Tables("付款未收回_Table1")
                .SubtotalGroups.Clear()
                .SubtotalGroups.Add(s1)
                .Subtotal()
            End With

            s1 = New SubtotalGroup
            s1.Aggregate = AggregateEnum.Sum
            s1.GroupOn = "*"
            s1.TotalOn = "hk,yf"
            s1.Caption = "总计"
            Tables("付款未收回_Table1").SubtotalGroups.Add(s1)
            Tables("付款未收回_Table1").Subtotal()

        End If
    End Sub

    ''' <summary>
    ''' Same checks as the earlier 结算明细 button: exactly one checked 欠款结算 row, hydj positioned on it,
    ''' and the row not already 已结账.
    ''' </summary>
    Sub ATTxTsn6G44Ipukmy(ByVal e As Foxtable.ControlEventArgs)
        Dim i As Integer = 0
        For Each checkedRow As Row In Tables("欠款结算_Table1").GetCheckedRows()
            i += 1
        Next
        If i > 1 Then
            MessageBox.Show("每次只能结算1张运单!")
            Tables("欠款结算_Table1").ClearCheckedRows()
            Exit Sub
        End If
        If i = 0 Then
            MessageBox.Show("请选择1张运单以后再结算!")
            Exit Sub
        End If

        Dim r As Row
        Dim drowpo As Integer
        For Each r In Tables("欠款结算_Table1").GetCheckedRows()
            drowpo = Tables("hydj").FindRow(r.DataRow)
            If drowpo >= 0 Then
                Tables("hydj").Position = drowpo
            End If
        Next

        If Tables("hydj").Current.item("jzbz") = "已结账" Then
            MessageBox.Show("此运单已经结账,请选择未结账的单据!")
            Exit Sub
        End If
        Forms("结算明细").Open(Integer.MaxValue, Integer.MaxValue)
    End Sub

    ''' <summary>
    ''' Exactly one checked 欠款结算_Table1 row is required; hydj is positioned on it and 结算打印 opens
    ''' without a settled check.
    ''' </summary>
    Sub A6RqeSCG77BsrhcOT(ByVal e As Foxtable.ControlEventArgs)
        Dim i As Integer = 0
        For Each checkedRow As Row In Tables("欠款结算_Table1").GetCheckedRows()
            i += 1
        Next
        If i > 1 Then
            MessageBox.Show("每次只能打印1张运单!")
            Tables("欠款结算_Table1").ClearCheckedRows()
            Exit Sub
        End If
        If i = 0 Then
            MessageBox.Show("请选择1张运单以后再打印!")
            Exit Sub
        End If

        Dim r As Row
        Dim drowpo As Integer
        For Each r In Tables("欠款结算_Table1").GetCheckedRows()
            drowpo = Tables("hydj").FindRow(r.DataRow)
            If drowpo >= 0 Then
                Tables("hydj").Position = drowpo
            End If
        Next
        Forms("结算打印").Open(Integer.MaxValue, Integer.MaxValue)
    End Sub

    ''' <summary>
    ''' Generates the form's print document, prints it directly and closes the form.
    ''' </summary>
    Sub AdQcRksX8CCSeVjpv(ByVal e As Foxtable.ControlEventArgs)
        Dim doc As PrintDoc = e.Form.GernatePrintDoc()
        doc.Print()

        e.Form.Close()
    End Sub

    ''' <summary>
    ''' When TextBox1 is empty on close, the current sj row is deleted outright, where the ghdw and
    ''' yhdw forms reject the pending change instead.
    ''' </summary>
    Sub Ajqi4VEWcIBMQ0pbu(ByVal e As Foxtable.ControlEventArgs)
        If e.Form.Controls("TextBox1").Value = "" Then
            Tables("sj").Current.Delete()
        End If
        e.Form.Close()
    End Sub

    Sub Ak419MMYC4bim4kfC(ByVal e As Foxtable.ControlEventArgs)
        e.Sender.OpenDropDown()
        e.Sender.SelectedIndex = 0

    End Sub

    ''' <summary>
    ''' Reloads the 付款 records for the date now in the picker and rebuilds the per-day subtotal,
    ''' repeating the load-time query for a date the user chose.
    ''' </summary>
    Sub AmiGwbU4dlSwL9Wgc(ByVal e As Foxtable.ControlEventArgs)
        Dim t As Date = e.Form.Controls("DateTimePicker1").value
        Dim f As String

        f = "billdate ='" & t & "'"
        f += " and zffs = '付款'"
        DataTables("hydj").LoadFilter = f
        DataTables("hydj").Load()

        Dim s1 As New SubtotalGroup
        s1.Aggregate = AggregateEnum.Sum
        s1.GroupOn = "billdate"
        s1.TotalOn = "hk,yf"
        s1.DateGroup = DateGroupEnum.Day
        s1.Caption = "{0}日 小计"


        With Tables("日结账_Table1")
            .SubtotalGroups.Clear()
            .SubtotalGroups.Add(s1)
            .Subtotal()
        End With


    End Sub

    Sub ARPkxpOzYOm5WhgYr(ByVal e As Foxtable.ControlEventArgs)
        e.Form.Close()
    End Sub

    ' A password is stored as its salted PBKDF2 hash, "salt:hash" in Base64.
    Private Function HashPassword(ByVal pwd As String) As String
        ' Each call fills a new random 16-byte salt, so hashing the same password twice gives
        ' different strings; a check must split the stored value at ":" and re-derive with that
        ' salt.
        Dim salt(15) As Byte
        Dim rng As New System.Security.Cryptography.RNGCryptoServiceProvider
        rng.GetBytes(salt)
        ' PBKDF2 uses 100000 iterations of SHA-256, and 32 bytes are taken from it. Base64 makes
        ' the 16-byte salt 24 characters and the 32-byte hash 44, so the stored value is 69
        ' characters.
        Dim kdf As New System.Security.Cryptography.Rfc2898DeriveBytes(pwd, salt, 100000, System.Security.Cryptography.HashAlgorithmName.SHA256)
        Return Convert.ToBase64String(salt) & ":" & Convert.ToBase64String(kdf.GetBytes(32))
    End Function
End Module
