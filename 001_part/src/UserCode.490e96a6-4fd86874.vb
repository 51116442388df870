' Event handlers for the bill-printing forms: a query form, amount fields, print-parameter forms
' and list-maintenance forms. The query handler builds a filter expression from the search
' controls, applies it to a grid and shows the match count. The amount handlers format the value,
' validate it, and show its uppercase form in TextBox7. The 进账_pconf handlers work on the grid's
' current row: restoring defaults copies position values from a template row, and saving validates
' the form before writing 内码 and 格式名称. Option Compare Text makes the string comparisons in this
' module, such as filter > "", case-insensitive.
Option Compare Text
Imports Foxtable

Partial Public Module UserCode

#Region "zpcx_条件选择_table1,zpcx_条件选择_查询窗口,Click事件"
    Public Sub Click_490e96a6(ByVal e As ControlEventArgs)
        Dim t As Table = Tables("zpcx_条件选择_table1")
        ' Starts as Nothing, which VB compares equal to "", so the first condition added gets no "
        ' And " prefix.
        Dim filter As String
        Dim fd1 As Foxtable.WinForm.DateTimePicker = e.Form.Controls("DateTimePicker1")
        Dim fd2 As Foxtable.WinForm.DateTimePicker = e.Form.Controls("DateTimePicker2")
        Dim fd3 As Foxtable.WinForm.TextBox = e.form.controls("TextBox1")
        Dim fd4 As Foxtable.WinForm.NumericComboBox = e.form.controls("NumericComboBox1")
        Dim fd5 As Foxtable.WinForm.NumericComboBox = e.form.controls("NumericComboBox2")
        Dim fd6 As Foxtable.WinForm.ComboBox = e.form.controls("ComboBox2")
        Dim fd7 As Foxtable.WinForm.ComboBox = e.form.controls("ComboBox1")
        Dim fd8 As Foxtable.WinForm.ComboBox = e.form.controls("ComboBox4")
        Dim cb As Foxtable.WinForm.CheckBox = e.form.controls("CheckBox1")
        ' When CheckBox1 is ticked, no 作废 condition is added, so voided rows stay in the results.
        ' Otherwise the else branch starts the filter with "作废 =false" to hide them.
        If cb.Checked = True Then
            Dim f As Foxtable.WinForm.DateTimePicker = fd1
            If f.Value IsNot Nothing Then
                If filter > "" Then filter &= " And "
                ' Each condition is added only when its control holds a value, joined with " And
                ' ". Dates go between # delimiters, and the text of f.Value is inserted as the
                ' string conversion gives it.
                filter &= "开票日期 >= #" & f.Value & "#"
            End If
            f = fd2
            If f.Value IsNot Nothing Then
                If filter > "" Then filter &= " And "
                filter &= "开票日期 <= #" & f.Value & "#"
            End If
            Dim e3 As Foxtable.WinForm.TextBox = fd3
            If e3.Value IsNot Nothing Then
                If filter > "" Then filter &= " And "
                ' Text values are placed inside single quotes as typed, so this is an exact-match
                ' comparison on the account column.
                filter &= "付款行账号 = '" & e3.Value & "'"
            End If
            Dim e4 As Foxtable.WinForm.NumericComboBox = fd4
            If e4.Value IsNot Nothing Then
                If filter > "" Then filter &= " And "
                ' Numeric bounds are inserted without quotes. A minimum of 100 gives "金额 >= 100".
                filter &= "金额 >= " & e4.Value
            End If
            Dim e5 As Foxtable.WinForm.NumericComboBox = fd5
            If e5.Value IsNot Nothing Then
                If filter > "" Then filter &= " And "
                filter &= "金额 <= " & e5.Value
            End If

            Dim e6 As Foxtable.WinForm.ComboBox = fd6
            If e6.Value IsNot Nothing Then
                If filter > "" Then filter &= " And "
                filter &= "用途 = '" & e6.Value & "'"
            End If
            Dim e7 As Foxtable.WinForm.ComboBox = fd7
            If e7.Value IsNot Nothing Then
                If filter > "" Then filter &= " And "
                filter &= "类别 = '" & e7.Value & "'"
            End If
            Dim e8 As Foxtable.WinForm.ComboBox = fd8
            If e8.Value IsNot Nothing Then
                If filter > "" Then filter &= " And "
                filter &= "收款人 = '" & e8.Value & "'"
            End If
            ' If no control holds a value, filter is still Nothing when it is assigned here.
            t.Filter = filter
        Else
            ' Because this string is never empty, every later condition gets an " And " prefix.
            ' For example, only NumericComboBox1 = 100 and ComboBox1 = X gives "作废 =false And 金额
            ' >= 100 And 类别 = 'X'".
            Dim filterstr1 As String = "作废 =false"
            Dim f As Foxtable.WinForm.DateTimePicker = fd1
            If f.Value IsNot Nothing Then
                If filterstr1 > "" Then filterstr1 &= " And "
                filterstr1 &= "开票日期 >= #" & f.Value & "#"
            End If
            f = fd2
            If f.Value IsNot Nothing Then
                If filterstr1 > "" Then filterstr1 &= " And "
                filterstr1 &= "开票日期 <= #" & f.Value & "#"
            End If
            Dim e3 As Foxtable.WinForm.TextBox = fd3
            If e3.Value IsNot Nothing Then
                If filterstr1 > "" Then filterstr1 &= " And "
                filterstr1 &= "付款行账号 = '" & e3.Value & "'"
            End If
            Dim e4 As Foxtable.WinForm.NumericComboBox = fd4
            If e4.Value IsNot Nothing Then
                If filterstr1 > "" Then filterstr1 &= " And "
                filterstr1 &= "金额 >= " & e4.Value
            End If
            Dim e5 As Foxtable.WinForm.NumericComboBox = fd5
            If e5.Value IsNot Nothing Then
                If filterstr1 > "" Then filterstr1 &= " And "
                filterstr1 &= "金额 <= " & e5.Value
            End If

            Dim e6 As Foxtable.WinForm.ComboBox = fd6
            If e6.Value IsNot Nothing Then
                If filterstr1 > "" Then filterstr1 &= " And "
                filterstr1 &= "用途 = '" & e6.Value & "'"
            End If
            Dim e7 As Foxtable.WinForm.ComboBox = fd7
            If e7.Value IsNot Nothing Then

                If filterstr1 > "" Then filterstr1 &= " And "
                filterstr1 &= "类别 = '" & e7.Value & "'"
            End If
            Dim e8 As Foxtable.WinForm.ComboBox = fd8
            If e8.Value IsNot Nothing Then

                If filterstr1 > "" Then filterstr1 &= " And "
                filterstr1 &= "收款人 = '" & e8.Value & "'"
            End If
            ' Both branches apply the same set of conditions. They differ only in the leading 作废
            ' term.
            t.Filter = filterstr1
        End If

        t.AutoSizeCols(2)
        e.Form.Controls("Label10").Visible = True
        ' Counts 编号 on the same grid that was just filtered. The label reports the number of
        ' matches.
        e.Form.Controls("Label10").text = "满足条件的结果有:" & Tables("zpcx_条件选择_table1").Compute("Count(编号)") & "笔"
    End Sub
#End Region

#Region "支票格式设置,列设置按钮,Click事件"
    ''' <summary>
    ''' 修改打印参数
    ''' <param name="e">Foxtable.ControlEventArgs</param>
    ''' </summary>
    Public Sub Click_49b31ffb(ByVal e As ControlEventArgs)
        ' The parameter form opens only if 支票_pconf has at least one row whose 内码 is not '8888'.
        ' Otherwise the click does nothing.
        If DataTables("支票_pconf").Select("[内码]<>'8888'").Count > 0 Then
            Forms("修改打印参数").Open()
        End If
    End Sub
#End Region

#Region "支票格式设置,开户行设置,Click事件"
    ''' <summary>
    ''' 打开开户行表
    ''' <param name="e">系统自动产生的事件参数</param>
    ''' </summary>
    Public Sub Click_49bbd612(ByVal e As ControlEventArgs)
        ' Opens the bank list form with no other checks.
        Forms("开户行列表").Open()
    End Sub
#End Region

#Region "支票金额,DataFormat事件"
    ''' <summary>
    ''' 设置文本框的显示格式
    ''' <param name="e">系统自动产生的事件参数</param>
    ''' </summary>
    Public Sub DataFormat_49edbc90(ByVal e As Foxtable.BindingEventArgs)
        ' Formatting for display goes through ChineseFunctions.GetDigit with 4 and the ￥ sign. The
        ' other DataFormat handlers below pass 6 and 0 instead.
        e.Value = ChineseFunctions.GetDigit(e.Value, 4, "￥"c)
    End Sub
#End Region

#Region "支票金额,ValueChanged事件"
    ''' <summary>
    ''' 显示大写值
    ''' <param name="e">系统自动产生的事件参数</param>
    ''' </summary>
    Public Sub ValueChanged_49f7903d(ByVal e As Foxtable.ControlEventArgs)
        ' Each change rewrites textbox7 with the CUMoney text of the new value. The MouseLeave
        ' handler later reveals that box.
        e.Form.Controls("textbox7").text = CUMoney(e.Sender.Value)
    End Sub
#End Region

#Region "支票金额,Validating事件"
    ''' <summary>
    ''' 验证录入数据的有效性
    ''' <param name="e">系统自动产生的事件参数</param>
    ''' </summary>
    Public Sub Validating_49f7903d(ByVal e As Foxtable.ControlEventArgs)
        '如果数值太大则提示
        If e.Sender.Value >= 999999999 Then
            ' The check is inclusive: 999999999 is rejected and 999999998 is accepted.
            MessageBox.Show("支票金额过大请重新输入!", "提示信息", MessageBoxButtons.OK, MessageBoxIcon.Information)
            ' Setting Cancel rejects the entry, so the value must be corrected.
            e.Cancel = True
        ElseIf e.Sender.Value < 0 Then
            MessageBox.Show("金额不能为负数")
            e.Cancel = True
        End If
    End Sub
#End Region

#Region "支票金额,MouseLeave事件"
    ''' <summary>
    ''' 鼠标离开时,作控制大小写显示
    ''' <param name="e">系统自动产生的事件参数</param>
    ''' </summary>
    Public Sub MouseLeave_49f7903d(ByVal e As Foxtable.ControlEventArgs)
        ' Hides the numeric amount box and shows TextBox7, which holds the uppercase text. This
        ' handler does not make the amount box visible again.
        e.Sender.Visible = False
        e.form.controls("TextBox7").Visible = True
    End Sub
#End Region

#Region "进账_pconf,返回按钮,Click事件"
    Public Sub Click_4a94f3af(ByVal e As ControlEventArgs)
        ' If 进账_pconf has no rows, nothing happens and the form stays open.
        If DataTables("进账_pconf").DataRows.Count > 0 Then
            ' Only the current row's RowState is checked. Edits to other rows do not trigger the
            ' prompt.
            If Tables("进账_pconf").Current.DataRow.RowState <> Foxtable.DataRowState.Unchanged Then
                If MessageBox.Show("确认不保存退出吗?", "提示", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes Then
                    e.Form.Close()
                    ' Reloading after the form closes discards the unsaved edits the user chose
                    ' not to keep.
                    DataTables("进账_pconf").Load(False)
                Else
                    ' Answering No cancels the click, leaving the form open with its edits.
                    e.Cancel = True
                End If
            Else
                e.Form.Close()
            End If
        End If
    End Sub
#End Region
#Region "支票号码维护_table1,删除按钮,Click事件"
    Public Sub Click_4af2caa6(ByVal e As ControlEventArgs)
        ' m acts as a flag: it becomes 0 as soon as one checked row is found. The loop stops at
        ' that point, since one is enough to allow deletion.
        Dim m = 1
        For Each r1 As Row In Tables("支票号码维护_table1").Rows
            If r1.Checked Then
                m = 0
                Exit For
            End If
        Next
        If m = 0 Then
            If MessageBox.Show("确认删除选中的行吗?", "提示窗口", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes Then
                ' Deletes every checked row. This handler does not save the deletions.
                For Each r As Row In Tables("支票号码维护_table1").GetCheckedRows
                    r.Delete()
                Next
            Else
                e.Cancel = True
            End If
        Else
            ' Reached only when no row is checked, so nothing is deleted.
            MessageBox.Show("请选择要删除的行", "提示", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End If
    End Sub
#End Region
#Region "进账_pconf,收款人单位名称,Enter事件"
    ''' <summary>
    ''' 输入前下拉列表
    ''' <param name="e">FoxTable.ControlEventArgs</param>
    ''' </summary>
    Public Sub Enter_4bcf90cc(ByVal e As ControlEventArgs)
        Dim dt As Foxtable.DataTable
        Dim cmd As New SQLCommand
        cmd.ConnectionName = "data"
        ' The distinct list of 单位名称 from 客户资料 is read through the "data" connection. The query
        ' runs again each time the control gets focus, so new customers appear without reopening
        ' the form.
        cmd.CommandText = "SELECT DISTINCT " & "单位名称" & " From {客户资料}"
        dt = cmd.ExecuteReader
        ' Replaces the dropdown items with the freshly read names.
        e.Sender.ComboList = dt.GetComboListString("单位名称")
    End Sub
#End Region

#Region "用途,返回,Click事件"
    ''' <summary>
    ''' 关闭窗口
    ''' <param name="e">FoxTable.ControlEventArgs</param>
    ''' </summary>
    Public Sub Click_4c3a689e(ByVal e As ControlEventArgs)
        ' Closes without checking for unsaved changes.
        e.Form.Close()
    End Sub
#End Region
#Region "用途,退出按钮,Click事件"
    ''' <summary>
    ''' 关闭窗口
    ''' <param name="e">FoxTable.ControlEventArgs</param>
    ''' </summary>
    Public Sub Click_4cd1c731(ByVal e As ControlEventArgs)
        ' With no rows the form closes at once. Otherwise it closes only if the current row is
        ' unchanged.
        If Tables("用途").Rows.Count > 0 Then
            If Tables("用途").Current.DataRow.RowState <> Foxtable.DataRowState.Unchanged Then
                ' The form stays open until the user saves. Only the current row's state is
                ' checked.
                MessageBox.Show("请先保存修改数据后再退出!")
            Else
                e.Form.Close()
            End If
        Else
            e.Form.Close()
        End If
    End Sub
#End Region

#Region "电汇打印默认参数,AfterLoad事件"
    ''' <summary>
    ''' 窗体加载完成后发生
    ''' <param name="e">FoxTable.FormEventArgs</param>
    ''' </summary>
    Public Sub AfterLoad_4cee3c43(ByVal e As FormEventArgs)
        ' With the X button disabled, the form can be closed only through its own buttons.
        e.Form.DisableXButton()
    End Sub
#End Region
#Region "电汇打印默认参数,KeyDown事件"
    ''' <summary>
    '''  窗体按键时时发生
    ''' <param name="e">FoxTable.ControlKeyEventArgs</param>
    ''' </summary>
    Public Sub KeyDown_4cee3c43(ByVal e As ControlKeyEventArgs)
        ' Alt+F12 warns first, then opens the default-parameter form.
        If e.Alt = True AndAlso e.KeyCode = Keys.F12 Then
            MessageBox.Show("修改此参数一定要慎重!", "注意", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Forms("电汇默认参数").Open()
        End If
    End Sub
#End Region
#Region "电汇默认参数,恢复默认按钮,Click事件"
    Public Sub Click_4de0cde5(ByVal e As ControlEventArgs)
        ' Answering No leaves the current row untouched.
        If MessageBox.Show("确认要恢复默认位置参数吗?,当前参数将会被清除?", "请确认", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes Then

            Dim currentrow As Foxtable.Row = Tables("进账_pconf").Current
            ' Looks up the row matching "88" in 进账_pconf, which serves as the template of default
            ' positions. A result of -1 means no template row exists.
            Dim rowindex As Integer = Foxtable.GlobalProperties.Tables("进账_pconf").Find("88", 0, 0, False, False, True)
            If rowindex > -1 Then
                Dim r As Foxtable.Row = Foxtable.GlobalProperties.Tables("进账_pconf").Rows(rowindex)
                ' Every X/Y position column is copied from the template into the current row,
                ' overwriting the user's values. The copy is not saved here: the save button below
                ' must still be used.
                currentrow("年_X") = r("年_X")
                currentrow("年_Y") = r("年_Y")
                currentrow("月_X") = r("月_X")
                currentrow("月_Y") = r("月_Y")
                currentrow("日_X") = r("日_X")
                currentrow("日_Y") = r("日_Y")
                currentrow("出票人_全称_X") = r("出票人_全称_X")
                currentrow("出票人_全称_Y") = r("出票人_全称_Y")
                currentrow("出票人_账号_X") = r("出票人_账号_X")
                currentrow("出票人_账号_Y") = r("出票人_账号_Y")
                currentrow("出票人_开户行名_X") = r("出票人_开户行名_X")
                currentrow("出票人_开户行名_Y") = r("出票人_开户行名_Y")

                currentrow("收款人_全称_X") = r("收款人_全称_X")
                currentrow("收款人_全称_Y") = r("收款人_全称_Y")
                currentrow("收款人_账号_X") = r("收款人_账号_X")
                currentrow("收款人_账号_Y") = r("收款人_账号_Y")
                currentrow("收款人_开户行名_X") = r("收款人_开户行名_X")
                currentrow("收款人_开户行名_Y") = r("收款人_开户行名_Y")
                currentrow("金额_X") = r("金额_X")
                currentrow("金额_Y") = r("金额_Y")
                currentrow("亿位_X") = r("亿位_X")
                currentrow("亿位_Y") = r("亿位_Y")
                currentrow("千万_X") = r("千万_X")
                currentrow("千万_Y") = r("千万_Y")
                currentrow("百万_X") = r("百万_X")
                currentrow("百万_Y") = r("百万_Y")
                currentrow("十万_X") = r("十万_X")
                currentrow("十万_Y") = r("十万_Y")
                currentrow("万位_X") = r("万位_X")
                currentrow("万位_Y") = r("万位_Y")
                currentrow("千位_X") = r("千位_X")
                currentrow("千位_Y") = r("千位_Y")
                currentrow("百位_X") = r("百位_X")
                currentrow("百位_Y") = r("百位_Y")
                currentrow("十位_X") = r("十位_X")
                currentrow("十位_Y") = r("十位_Y")
                currentrow("个位_X") = r("个位_X")
                currentrow("个位_Y") = r("个位_Y")
                currentrow("角位_X") = r("角位_X")
                currentrow("角位_Y") = r("角位_Y")
                currentrow("分位_X") = r("分位_X")
                currentrow("分位_Y") = r("分位_Y")
                currentrow("票据种类_X") = r("票据种类_X")
                currentrow("票据种类_Y") = r("票据种类_Y")
                currentrow("票据张数_X") = r("票据张数_X")
                currentrow("票据张数_Y") = r("票据张数_Y")
                currentrow("票据号码_X") = r("票据号码_X")
                currentrow("票据号码_Y") = r("票据号码_Y")
            Else
                ' The message points the user to Alt+F12, the path that opens the form for
                ' entering defaults.
                MessageBox.Show("没有找到默认数据,请按<ALT+F12>添加!", "提示", MessageBoxButtons.OK, MessageBoxIcon.Information)

            End If
        Else

        End If
    End Sub

#End Region
#Region "电汇默认参数,保存按钮,Click事件"
    ''' <summary>
    ''' 保存默认位置参数
    ''' <param name="e">ControlEventArgs</param>
    ''' </summary>
    Public Sub Click_4df7ecff(ByVal e As ControlEventArgs)
        Dim bankCombo As Foxtable.WinForm.ComboBox = e.Form.Controls("ComboBox2")
        Dim cmd As New SQLCommand
        cmd.ConnectionName = "data"
        ' The bank's 序号 is queried before the null check below. With no bank selected, CStr gives
        ' an empty name, and the result is never used because the next branch stops.
        cmd.CommandText = "select 序号 from {银行列表} where 行名='" & Replace(CStr(bankCombo.Value), "'", "''") & "'"
        Dim num As String = cmd.ExecuteScalar
        If bankCombo.Value Is Nothing Then
            MessageBox.Show("请选择所属行名!", "提示")
        Else
            Dim r As Foxtable.Row = Tables("进账_pconf").Current
            Dim ary As String()
            ' Names of controls on this form that must all hold a value before saving. Some names
            ' appear twice, so those controls are simply checked twice.
            Dim s As String = "收款人行名_Y,收款账号_X,长度,宽度,收款账号_Y,汇出行名_X,汇出行名_Y,收款人行名_X,收款人行名_Y,汇款人_X,汇款人_Y,汇款账号_X,汇款账号_Y,百万_X,百万_X,百万_Y,百万_Y,百位_X,百位_Y,分位_X,分位_Y,个位_X,个位_Y,角位_X,角位_Y,千万_X,千万_X,千万_Y,千万_Y,千位_X,千位_Y,十万_X,十万_Y,十万_Y,十位_X,十位_Y,万位_X,万位_Y,亿位_X,亿位_X,亿位_Y,亿位_Y,金额大写_X,金额大写_Y,票据号码_X,票据号码_Y,票据张数_X,票据张数_Y,票据种类_X,票据种类_Y,年_X,年_Y,月_X,月_Y,日_X,日_Y,收款人_X,收款人_Y"
            ary = s.Split(","c)
            For i As Integer = 0 To ary.Length - 1
                ' Stops at the first empty control, names it in the message and moves focus there.
                ' Nothing is written until every control passes.
                If e.Form.Controls(ary(i)).value Is Nothing Then
                    MessageBox.Show(ary(i) & "不能为空,请检查")
                    e.Form.Controls(ary(i)).Select()
                    Exit Sub
                End If
            Next
            ' 内码 must be unique across 进账_pconf. If any other row already has this bank's 序号, the
            ' save is refused.
            For Each row As Foxtable.Row In Tables("进账_pconf").Rows
                ' The current row is skipped by comparing DataRows, so re-saving a row that
                ' already carries this 内码 is allowed.
                If num = row("内码") AndAlso Not row.DataRow.Equals(r.DataRow) Then
                    MessageBox.Show("当前格式编号已经存在,不能重复添加,请修改!")
                    Exit Sub
                End If
            Next
            ' 内码 is set from the bank's 序号 and the format name becomes the bank name plus "-进账单".
            ' The whole table is then saved, not just this row.
            r("内码") = num
            r("格式名称") = bankCombo.Value & "-进账单"
            DataTables("进账_pconf").Save()
            MessageBox.Show("保存成功")
            e.Form.Close()
        End If
    End Sub
#End Region
#Region "支票,存入DataFormat事件"
    ''' <summary>
    ''' 设置文本框的显示格式
    ''' <param name="e">系统自动产生的事件参数</param>
    ''' </summary>
    Public Sub DataFormat_4e0ddfed(ByVal e As Foxtable.BindingEventArgs)
        ' Same formatting as the amount field above, but GetDigit receives 6.
        e.Value = ChineseFunctions.GetDigit(e.Value, 6, "￥"c)
    End Sub
#End Region

#Region "支票格式设置,开户行设置,Click事件"
    ''' <summary>
    ''' 打开开户行表
    ''' <param name="e">系统自动产生的事件参数</param>
    ''' </summary>
    Public Sub Click_4e9f917f(ByVal e As ControlEventArgs)
        ' Opens the same bank list form as the other 开户行设置 handler.
        Forms("开户行列表").Open()
    End Sub
#End Region
#Region "进账_pconf,支票金额,DataFormat事件"
    ''' <summary>
    ''' 设置文本框的显示格式
    ''' <param name="e">系统自动产生的事件参数</param>
    ''' </summary>
    Public Sub DataFormat_4ebf2b48(ByVal e As Foxtable.BindingEventArgs)
        ' Here GetDigit receives 0 with the same ￥ sign.
        e.Value = ChineseFunctions.GetDigit(e.Value, 0, "￥"c)
    End Sub
#End Region

#Region "进账_pconf,返回按钮,Click事件"
    Public Sub Click_4eecadf4(ByVal e As ControlEventArgs)
        ' Closes without the unsaved-change prompt used by the other 返回 handler.
        e.form.close()
    End Sub
#End Region
#Region "电汇打印默认参数,asc button1,Click事件"
    Public Sub Click_4fd86874(ByVal e As ControlEventArgs)
        ' Clicking this button only unticks CheckBox2; no other state changes.
        e.form.controls("CheckBox2").checked = False
    End Sub
#End Region

End Module
