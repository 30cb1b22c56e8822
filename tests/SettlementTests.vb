' Settlement: 欠款结算, 结算明细, 结算打印, 欠款已结, 欠款未收回, 收欠款, 付款未收回, 日结账.
Public Class SettlementTests

    ''' <summary>
    ''' S1 and S2 are audited, unsettled debts of 甲厂 and 乙厂; S3 is settled already and S4 is
    ''' unaudited.
    ''' </summary>
    Public Sub New()
        Start()
        Bill("S1", Date.Today.AddDays(-2), "欠款", "1", hk:=500, yf:=50)
        Bill("S2", Date.Today.AddDays(-1), "欠款", "1", shdw:="乙厂", hk:=300, yf:=30)
        Bill("S3", Date.Today, "欠款", "1", "已结账")
        Bill("S4", Date.Today, "欠款")
    End Sub

    ''' <summary>
    ''' Queries the window from two days back to today, which covers S1 to S4.
    ''' </summary>
    Private Sub Query(form As String)
        Menu(form)
        Forms(form).Controls("DateTimePicker1").Value = Date.Today.AddDays(-2)
        Forms(form).Controls("DateTimePicker2").Value = Date.Today
        Press(form, "查询")
    End Sub

    ''' <summary>
    ''' Reads the count spool files whose names sort last, in descending name order.
    ''' </summary>
    Private Function Printed(count As Integer) As String()
        Return IO.Directory.GetFiles(IO.Path.Combine(Dir, "spool")).OrderBy(Function(f) f).Reverse().Take(count).Select(AddressOf IO.File.ReadAllText).ToArray()
    End Function

    <Fact>
    Public Sub SettlementQueryTotalsPerUnitAndAll()
        Query("欠款结算")
        ' S3, which is settled, and S4, which is unaudited, are left out.
        Assert.Equal("S1,S2", Bills("欠款结算_Table1"))
        ' One line per unit, then the total: hk 500+300=800 and yf 50+30=80.
        Assert.Equal({"甲厂 年合计  hk=500.00  yf=50.00", "乙厂 年合计  hk=300.00  yf=30.00", "总计  hk=800.00  yf=80.00"}, Tables("欠款结算_Table1").SubtotalLines)
    End Sub

    <Fact>
    Public Sub SettleOneThroughTheDetailForm()
        Query("欠款结算")
        Assert.Equal({"请选择1张运单以后再结算!"}, Press("欠款结算", "结算"))
        Check("欠款结算_Table1", "S1", "S2")
        Assert.Equal({"每次只能结算1张运单!"}, Press("欠款结算", "结算"))
        Check("欠款结算_Table1", "S2")
        Press("欠款结算", "结算")
        ' TextBox10 shows S2's hk 300 minus yf 30, which is 270.
        Assert.Equal("270", Forms("结算明细").Controls("TextBox10").Value)
        Assert.Equal({"请选择付款方式!"}, Press("结算明细", "确定"))
        Forms("结算明细").Controls("ComboBox5").Text = "转账"
        Press("结算明细", "确定")
        ' In PostgreSQL a boolean concatenated with text becomes 'true', so this checks the mark,
        ' the payment way and that xgsj was set.
        Assert.Equal("已结账 转账 true", Sql("select jzbz || ' ' || fkfs || ' ' || (xgsj is not null) from hydj where billno='S2'"))
        Assert.False(Forms("结算明细").Opened)
        ' Confirming opens 结算打印 for the bill that was just settled.
        Assert.Equal("S2", Forms("结算打印").Controls("billno").Text)
        Check("欠款结算_Table1", "S2")
        Assert.Equal({"此运单已经结账,请选择未结账的单据!"}, Press("欠款结算", "结算"))
    End Sub

    <Fact>
    Public Sub CashSettlementSettlesEveryCheckedAndPrintsReceipts()
        Query("欠款结算")
        Assert.Equal({"请选择运单以后再结算!"}, Press("欠款结算", "现金结算"))
        Check("欠款结算_Table1", "S1", "S2")
        ' The amount paid is the goods total minus the freight: 800−80=720.
        Assert.Equal({"本次结算【货款总计:800】,【欠运费总计:80】,【实付总计:720】"}, Press("欠款结算", "现金结算"))
        Assert.Equal(2L, Sql("select count(*) from hydj where fkfs='现金' and jzbz='已结账' and xgsj is not null"))
        ' S1's receipt: 500−50 gives 450.00, with each label and value separated by a tab.
        Assert.Contains(Printed(2), Function(t) t.StartsWith("结 算 单") AndAlso t.Contains("送货单位:" & vbTab & "甲厂") AndAlso t.Contains("实付:" & vbTab & "450.00"))
        Check("欠款结算_Table1", "S1")
        ' S1 was settled by the cash settlement above, so ticking it again is refused.
        Assert.Equal({"选择的单据中有已结账的,请检查并重新选择"}, Press("欠款结算", "现金结算"))
    End Sub

    <Fact>
    Public Sub PrintOneSettledWaybill()
        Menu("欠款已结")
        Assert.Equal({"请选择1张运单以后再打印!"}, Press("欠款已结", "打印"))
        Check("欠款已结_Table1", "S3")
        Press("欠款已结", "打印")
        Press("结算打印", "打印")
        Assert.Contains("运单号: S3", Printed(1)(0))
        Assert.False(Forms("结算打印").Opened)
    End Sub

    <Fact>
    Public Sub SettledQueryTotalsPerUnitAndAll()
        ' Passed by position: mark 已结账, unit 乙厂, hk 300, yf 30; S3 keeps the defaults 甲厂, 100 and
        ' 10.
        Bill("S5", Date.Today.AddDays(-1), "欠款", "1", "已结账", "乙厂", 300, 30)
        Query("欠款已结")
        Assert.Equal("S3,S5", Bills("欠款已结_Table1"))
        Assert.Equal({"甲厂 年合计  hk=100.00  yf=10.00", "乙厂 年合计  hk=300.00  yf=30.00", "总计  hk=400.00  yf=40.00"}, Tables("欠款已结_Table1").SubtotalLines)
    End Sub

    <Fact>
    Public Sub UnpaidDebtTotalsAndReceipt()
        Bill("U1", Date.Today, "欠款", "1", "欠未收", hk:=50, yf:=5)
        Bill("U2", Date.Today, "欠款", "1", "欠未收", "乙厂", 60, 6)
        Menu("欠款未收回")
        ' The register shows its totals as soon as it opens, without a query.
        Assert.Equal({"甲厂 年合计  hk=50.00  yf=5.00", "乙厂 年合计  hk=60.00  yf=6.00", "总计  hk=110.00  yf=11.00"}, Tables("欠款未收回_Table1").SubtotalLines)
        Forms("欠款未收回").Controls("ComboBox2").Text = "乙厂"
        Press("欠款未收回", "查询")
        Assert.Equal({"乙厂 年合计  hk=60.00  yf=6.00", "总计  hk=60.00  yf=6.00"}, Tables("欠款未收回_Table1").SubtotalLines)
        Check("欠款未收回_Table1", "U2")
        Press("欠款未收回", "处理")
        Press("收欠款", "确定")
        ' The receipt moves U2 from 欠未收 to 未结帐.
        Assert.Equal("未结帐", Sql("select jzbz from hydj where billno='U2'"))
        Assert.False(Forms("收欠款").Opened)
    End Sub

    <Fact>
    Public Sub PaidUnsettledTotalsQueryAndSettle()
        Bill("P1", Date.Today.AddDays(-1), "付款", "1", hk:=70, yf:=7)
        Bill("P2", Date.Today, "付款", "1", "已结账", "乙厂")
        Menu("付款未收回")
        ' On opening only the unsettled P1 is shown; the query below adds the settled P2, newest
        ' first.
        Assert.Equal({"甲厂 年合计  hk=70.00  yf=7.00", "总计  hk=70.00  yf=7.00"}, Tables("付款未收回_Table1").SubtotalLines)
        Press("付款未收回", "查询")
        Assert.Equal("P2,P1", Bills("付款未收回_Table1"))
        Check("付款未收回_Table1", "P2")
        ' P2 is settled, so the first checked row is refused.
        Assert.Equal({"此运单已经结账,请选择未结账的单据!"}, Press("付款未收回", "结算"))
        Check("付款未收回_Table1", "P2", "P1")
        Assert.Equal({"此单据已处理完毕!"}, Press("付款未收回", "结算"))
        ' Settling marks P1 as 已结账.
        Assert.Equal("已结账", Sql("select jzbz from hydj where billno='P1'"))
    End Sub

    <Fact>
    Public Sub DailyClosingShowsTheDaysPaidWaybills()
        Bill("R1", Date.Today, "付款", hk:=10, yf:=1)
        Bill("R2", Date.Today, "付款", hk:=20, yf:=2)
        Bill("R3", Date.Today.AddDays(-1), "付款")
        Menu("日结账")
        Assert.Equal(Date.Today, Forms("日结账").Controls("DateTimePicker1").Value)
        Assert.Equal("R1,R2", Bills("日结账_Table1"))
        ' The subtotal is labelled with the date as yyyy-MM-dd; hk 10+20=30, yf 1+2=3, and
        ' yesterday's R3 is left out.
        Assert.Equal({Date.Today.ToString("yyyy-MM-dd") & "日 小计  hk=30.00  yf=3.00"}, Tables("日结账_Table1").SubtotalLines)
        Forms("日结账").Controls("DateTimePicker1").Value = Date.Today.AddDays(-1)
        Press("日结账", "查询")
        ' Querying yesterday's date shows only R3.
        Assert.Equal("R3", Bills("日结账_Table1"))
    End Sub
End Class
