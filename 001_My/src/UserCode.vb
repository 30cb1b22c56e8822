' Handles ribbon button clicks by opening named forms, and several handlers first narrow and
' reload the hydj table. Those handlers set LoadFilter, then call Load, then open the form, so the
' form opens on the rows the new filter selects. Option Compare Text makes string comparisons in
' this file ignore case.
Option Compare Text
Imports Foxtable
Imports Foxtable.Forms

Public Module UserCode

    Sub A8f46WMpxIwu7hwm0(ByVal e As Foxtable.RibbonButtonEventArgs)
        ' DateDiff in months counts the month boundaries crossed, so less than 2 keeps the current
        ' and previous calendar months: on 1 March a billdate of 31 January gives 2 and is left
        ' out, while 1 February gives 1.
        DataTables("hydj").LoadFilter = "DateDiff(m,billdate,GetDate())<2 and zffs='付款'"
        DataTables("hydj").Load(True, Nothing)
        Forms("运单管理").Open(Integer.MaxValue, Integer.MaxValue)
    End Sub

    Sub AErcPXsCfYR2fDkkK(ByVal e As Foxtable.RibbonButtonEventArgs)
        ' Matches only rows whose _Identify is null, so the loaded table may hold no rows.
        DataTables("hydj").LoadFilter = "_Identify is null"
        DataTables("hydj").Load(True, Nothing)
        Forms("欠款结算").Open(Integer.MaxValue, Integer.MaxValue)
    End Sub

    Sub Ais7CtAuTtdijsex3(ByVal e As Foxtable.RibbonButtonEventArgs)
        ' All three conditions must hold, and shbz is compared as the text '1'.
        DataTables("hydj").LoadFilter = "zffs='欠款' and jzbz='欠未收' and shbz='1'"
        DataTables("hydj").Load(True, Nothing)
        Forms("欠款未收回").Open(Integer.MaxValue, Integer.MaxValue)
    End Sub

    Sub Acz2Jnglz5WmjCvEU(ByVal e As Foxtable.RibbonButtonEventArgs)
        ' Uses the same shape as the filter above, but for zffs='付款' rows still marked 未结帐.
        DataTables("hydj").LoadFilter = "zffs='付款' and jzbz='未结帐' and shbz='1'"
        DataTables("hydj").Load(True, Nothing)
        Forms("付款未收回").Open(Integer.MaxValue, Integer.MaxValue)
    End Sub

    ''' <summary>
    ''' Opens without touching hydj, so the form sees the table as it was last loaded.
    ''' </summary>
    Sub AvZvLoR80ulnCPZUn(ByVal e As Foxtable.RibbonButtonEventArgs)
        Forms("日结账").Open(Integer.MaxValue, Integer.MaxValue)
    End Sub

    Sub AZ8eYL9xxfP8Jy3MY(ByVal e As Foxtable.RibbonButtonEventArgs)
        Forms("购货单位").Open(Integer.MaxValue, Integer.MaxValue)
    End Sub

    Sub AZDYAjjF0wYvDgNxX(ByVal e As Foxtable.RibbonButtonEventArgs)
        DataTables("hydj").LoadFilter = "DateDiff(m,billdate,GetDate())<2 and zffs='欠款'"
        DataTables("hydj").Load(True, Nothing)
        Forms("欠款录入").Open(Integer.MaxValue, Integer.MaxValue)
    End Sub

    Sub AxmPyAWlaoRFnBWpR(ByVal e As Foxtable.RibbonButtonEventArgs)
        Forms("软件注册").Open(Integer.MaxValue, Integer.MaxValue)
    End Sub


    Sub AVTR57CaLLE1NAkPq(ByVal e As Foxtable.RibbonButtonEventArgs)
        Forms("司机").Open(Integer.MaxValue, Integer.MaxValue)
    End Sub

    Sub AVEu2GOcLRjjg4Kmo(ByVal e As Foxtable.RibbonButtonEventArgs)
        Forms("用户登录").Open(Integer.MaxValue, Integer.MaxValue)
    End Sub

    Sub Aste4ntwPDH9yf6LU(ByVal e As Foxtable.RibbonButtonEventArgs)
        Syscmd.Project.Update()
    End Sub

    Sub ASu93Y0wMIMool0tQ(ByVal e As Foxtable.RibbonButtonEventArgs)
        ' Year(Now) and Month(Now) are joined in as numbers: in March 2026 this reads
        ' Year(billdate)=2026 and Month(billdate)=3.
        DataTables("hydj").LoadFilter = "Year(billdate)=" & Year(Now) & " and Month(billdate)=" & Month(Now) & " and zffs='欠款' and jzbz='已结账' and shbz='1'"
        DataTables("hydj").Load(True, Nothing)
        Forms("欠款已结").Open(Integer.MaxValue, Integer.MaxValue)
    End Sub


    Sub AF0FGemPjfyBxu9RK(ByVal e As Foxtable.RibbonButtonEventArgs)
        Forms("运货单位").Open(Integer.MaxValue, Integer.MaxValue)
    End Sub

    Sub AUserManage(ByVal e As Foxtable.RibbonButtonEventArgs)
        Forms("用户管理").Open(Integer.MaxValue, Integer.MaxValue)
    End Sub

End Module
