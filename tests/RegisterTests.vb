' Waybill registers: 运单管理, 欠款录入, 运单打印, and the hydj table events.
Public Class RegisterTests

    ''' <summary>
    ''' A1 and A3 belong to 甲厂 and A2 to 乙厂, all 付款; Q1 is the only 欠款 bill.
    ''' </summary>
    Public Sub New()
        Start()
        Bill("A1", Date.Today.AddDays(-3), "付款")
        Bill("A2", Date.Today.AddDays(-1), "付款", shdw:="乙厂", hk:=200, yf:=20)
        Bill("A3", Date.Today, "付款", "1", hk:=300, yf:=30)
        Bill("Q1", Date.Today, "欠款")
    End Sub

    <Theory>
    <InlineData("运单管理", "A3,A1", "总计  hk=400.00  yf=40.00")>
    <InlineData("欠款录入", "Q1", "总计  hk=100.00  yf=10.00")>
    Public Sub QueryShowsRangeAndUnitNewestFirstWithTotal(form As String, expected As String, total As String)
        ' For 运单管理 the unit filter drops A2 and newest-first gives A3,A1; the total is hk
        ' 100+300=400 and yf 10+30=40.
        Menu(form)
        ' The range starts three days back so that A1 falls inside it.
        Forms(form).Controls("DateTimePicker1").Value = Date.Today.AddDays(-3)
        Forms(form).Controls("DateTimePicker2").Value = Date.Today
        Forms(form).Controls("ComboBox2").Text = "甲厂"
        Press(form, "查询")
        Assert.Equal(expected, Bills(form & "_Table1"))
        Assert.Equal({total}, Tables(form & "_Table1").SubtotalLines)
    End Sub

    <Fact>
    Public Sub AuditAndUnauditSaveTheCheckedRows()
        Menu("运单管理")
        Check("运单管理_Table1", "A1", "A2")
        Assert.Equal({"审核完成!共审核2条数据"}, Press("运单管理", "审核"))
        ' A3 was audited already, so auditing A1 and A2 brings the count to 3.
        Assert.Equal(3L, Sql("select count(*) from hydj where shbz='1'"))
        ' Saving clears the check boxes.
        Assert.Empty(Tables("运单管理_Table1").GetCheckedRows())
        Check("运单管理_Table1", "A3")
        Assert.Equal({"审核完成!共反审核1条数据"}, Press("运单管理", "反审核"))
        Assert.Equal(0L, Sql("select count(*) from hydj where shbz='1' and billno='A3'"))
    End Sub

    <Fact>
    Public Sub DeleteTakesOneUnauditedWaybill()
        Menu("欠款录入")
        Bill("Q2", Date.Today, "欠款", "1")
        ' The register is opened again so that it reloads and shows Q2, which was inserted after
        ' the first load.
        Menu("欠款录入")
        Check("欠款录入_Table1", "Q2")
        Assert.Equal({"已经审核的单据不允许删除!"}, Press("欠款录入", "删除"))
        ' Q2 is still ticked, so ticking Q1 as well gives two checked rows.
        Check("欠款录入_Table1", "Q1")
        Assert.Equal({"每次只能删除1行!"}, Press("欠款录入", "删除"))
        ' At most one row is left checked before the delete that succeeds.
        Assert.Empty(Check("欠款录入_Table1", "Q1").GetCheckedRows().Skip(1))
        Assert.Equal({"已经删除选择的数据!"}, Press("欠款录入", "删除"))
        ' Only the audited Q2 remains among the 欠款 bills.
        Assert.Equal("Q2", Sql("select string_agg(billno, ',') from hydj where zffs='欠款'"))
    End Sub

    <Fact>
    Public Sub PrintOpensTheSelectedWaybillForPrintAndPreview()
        Menu("运单管理")
        Check("运单管理_Table1", "A1", "A2")
        Assert.Equal({"每次只能打印1行!"}, Press("运单管理", "打印"))
        Check("运单管理_Table1", "A2")
        Press("运单管理", "打印")
        Assert.Equal("A2", Forms("运单打印").Controls("billno").Text)
        Press("运单打印", "打印")
        Assert.False(Forms("运单打印").Opened)
        ' Printing writes a file to the spool folder under Dir; Max picks the name that sorts
        ' last.
        Assert.Contains("运单号: A2", IO.File.ReadAllText(IO.Directory.GetFiles(IO.Path.Combine(Dir, "spool")).Max()))
        Press("运单管理", "打印")
        Press("运单打印", "预览")
        ' The preview opens as a form titled 预览 whose first control holds the text, which shows
        ' A2's unit 乙厂.
        Assert.Contains(Application.OpenForms.Cast(Of System.Windows.Forms.Form), Function(f) f.Text = "预览" AndAlso f.Controls(0).Text.Contains("送货单位: 乙厂"))
        Press("运单管理", "打印")
        Press("运单打印", "关闭")
        Assert.False(Forms("运单打印").Opened)
    End Sub

    <Fact>
    Public Sub FormGridsAreReadOnlyAndMarkUnauditedAndUnsettled()
        Menu("运单管理")
        Dim grid As DataGridView = Forms("运单管理").Controls("Table1").Grid
        grid.CurrentCell = grid(2, 0)
        ' BeginEdit returns False because the grid is read-only.
        Assert.False(grid.BeginEdit(False))
        Dim t = Tables("运单管理_Table1"), i = t.Rows.FindIndex(Function(r) r("billno") = "A1")
        ' DrawCell returns the marker text for an unaudited or unsettled cell and Nothing for
        ' other cells; A3 is audited, so its shbz cell gets Nothing.
        Assert.Equal({"未审核", "未结帐", Nothing}, {t.DrawCell(i, "shbz"), t.DrawCell(i, "jzbz"), t.DrawCell(i, "billno")})
        Assert.Null(t.DrawCell(t.Rows.FindIndex(Function(r) r("billno") = "A3"), "shbz"))
    End Sub

    <Fact>
    Public Sub CurrentRowOfTheRegisterMovesHydj()
        Bill("D1", Date.Today, "欠款", "1", "欠未收")
        Bill("D2", Date.Today, "欠款", "1", "欠未收")
        Menu("欠款未收回")
        Tables("欠款未收回_Table1").Sort = "billno DESC"
        ' Sorting descending puts D2 first, so position 1 is D1; hydj's current row follows it,
        ' and it is read before the sort is reset.
        Tables("欠款未收回_Table1").Position = 1
        Dim current = Tables("hydj").Current("billno")
        Tables("欠款未收回_Table1").Sort = ""
        Assert.Equal("D1", current)
    End Sub
End Class
