' Lets a user pick a bank account from the list table "开户行列表_table1" and send it to whichever form
' asked for it. DoubleClick checks which entry, edit or query form is open, copies the selected
' row's "银行账号" into it, then closes the "开户行列表" picker. If no such form is open, it opens the
' "开户行" main form instead. PositionChanged keeps "开户行" on the same record as the list. Option
' Compare Text makes string comparisons here case-insensitive.
Option Compare Text

Imports Foxtable

Public Module UserCode
    '这是开户行选择的代码
    Public Sub PositionChanged(ByVal e As Foxtable.TableEventArgs)
        ' Moves to the record picked in the list, whatever the list's filter or order.
        If e.Table.Current IsNot Nothing Then Tables("开户行").Position = Tables("开户行").FindRow(e.Table.Current.DataRow)
    End Sub
    ''' <summary>
    ''' The ElseIf chain stops at the first form found open, so if two of these forms are open
    ''' together, only the earlier one in the chain gets the account.
    ''' </summary>
    Public Sub DoubleClick(ByVal e As Foxtable.RowColEventArgs)
        If Forms("票据录入").Opened OrElse Forms("票据修改").Opened Then
            Dim row As Row = Tables("支票").Current
            Dim srow As Row = Tables("开户行列表_table1").Current
            ' The account is written into the current row of "支票", the same table the bill entry
            ' and edit forms share.
            row("付款行账号") = srow("银行账号")
            Forms("开户行列表").Close()
        ElseIf Forms("电汇录入").Opened OrElse Forms("电汇单修改").Opened Then
            Dim row As Row = Tables("电汇单").Current
            Dim srow As Row = Tables("开户行列表_table1").Current
            row("汇款人_账号") = srow("银行账号")
            Forms("开户行列表").Close()
        ElseIf Forms("进账单录入").Opened OrElse Forms("进账单修改").Opened Then
            Dim row As Row = Tables("进账单").Current
            Dim srow As Row = Tables("开户行列表_table1").Current
            row("收款人_账号") = srow("银行账号")
            Forms("开户行列表").Close()
        ElseIf Forms("贷记凭证录入").Opened OrElse Forms("贷记凭证修改").Opened Then
            Dim row As Row = Tables("贷记凭证").Current
            Dim srow As Row = Tables("开户行列表_table1").Current
            row("付款人账号") = srow("银行账号")
            Forms("开户行列表").Close()
            '下面是票据条件查询打开开户行选择的代码
        ElseIf Forms("zpcx_条件选择").Opened Then
            Dim srow As Row = Tables("开户行列表_table1").Current
            ' Query forms get the account in their "textbox1" control rather than in a table
            ' field.
            Forms("zpcx_条件选择").Controls("textbox1").value = srow("银行账号")
            Forms("开户行列表").Close()
            '下面是电汇单条件查询打开开户行选择的代码
        ElseIf Forms("电汇单条件查询").Opened Then
            Dim srow As Row = Tables("开户行列表_table1").Current
            Forms("电汇单条件查询").Controls("textbox1").value = srow("银行账号")
            Forms("开户行列表").Close()
            '下面是进账单条件查询打开开户行选择的代码
        ElseIf Forms("进账单条件查询").Opened Then
            Dim srow As Row = Tables("开户行列表_table1").Current
            Forms("进账单条件查询").Controls("textbox1").value = srow("银行账号")
            Forms("开户行列表").Close()
            '下面是贷记凭证条件查询打开开户行选择的代码
        ElseIf Forms("贷记凭证条件查询").Opened Then
            Dim srow As Row = Tables("开户行列表_table1").Current
            Forms("贷记凭证条件查询").Controls("textbox1").value = srow("银行账号")
            Forms("开户行列表").Close()



        Else '下面是打开开户行主表
            ' This branch is reached when the list is double-clicked without any of the forms
            ' above being open.
            Forms("开户行").Open(Integer.MaxValue, Integer.MaxValue)
        End If

    End Sub
End Module
