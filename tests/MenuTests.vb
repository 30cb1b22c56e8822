' The menu: each button loads what its register shows and opens its form.
Public Class MenuTests

    Public Sub New()
        Start()
        Dim today = Date.Today
        Bill("A", today, "付款")
        Bill("B", today.AddMonths(-2), "付款")
        Bill("C", today, "欠款")
        Bill("D", today, "欠款", "1", "欠未收")
        Bill("E", today, "付款", "1")
        Bill("F", today.AddYears(-1), "欠款", "1", "已结账")
        Bill("G", today.AddMonths(-1), "欠款", "1", "已结账")
        Bill("H", today.AddMonths(-1), "付款")
        Bill("I", today, "付款", "1", "已结账")
        Bill("J", today, "欠款", "1", "已结账")
    End Sub

    <Theory>
    <InlineData("运单管理", "A,E,H,I")>
    <InlineData("欠款录入", "C,D,G,J")>
    <InlineData("欠款结算", "")>
    <InlineData("欠款未收回", "D")>
    <InlineData("付款未收回", "E")>
    <InlineData("欠款已结", "J")>
    <InlineData("日结账", Nothing)>
    <InlineData("购货单位", Nothing)>
    <InlineData("司机", Nothing)>
    <InlineData("运货单位", Nothing)>
    <InlineData("软件注册", Nothing)>
    <InlineData("用户登录", Nothing)>
    <InlineData("用户管理", Nothing)>
    Public Sub ButtonLoadsAndOpens(button As String, bills As String)
        ' Opening a register shows no message box.
        Assert.Empty(Menu(button))
        Assert.True(Forms(button).Opened)
        ' Nothing skips the row check; the numbers are sorted because load order is not under
        ' test, and an empty string means 欠款结算 loads no rows until it is queried.
        If bills IsNot Nothing Then Assert.Equal(bills, String.Join(",", Tables("hydj").Rows.Select(Function(r) CStr(r("billno"))).OrderBy(Function(b) b)))
    End Sub
End Class
