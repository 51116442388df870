' Event handlers for Foxtable forms that manage bank-slip print layouts and slip records. The
' handlers keep no state of their own and work only through named Tables and form controls. The
' DataFormat bindings replace a bound amount with ChineseFunctions.GetDigit output for one
' position argument. Add-new buttons refuse AddNew while the current row holds unsaved edits.
' Checkbox handlers fill or reset the digit-coordinate columns of the current row in a *_pconf
' layout table.
Option Compare Text
Imports Foxtable
Imports Foxtable.WinForm
Imports System.Drawing
Imports System.Math
Imports System.Runtime.InteropServices

Partial Public Module UserCode
    Public Sub DataFormat_c6cbddc8(ByVal e As Foxtable.BindingEventArgs)
		' Replaces the bound value with GetDigit's result for position -2 and the ￥ symbol; the
		' other DataFormat handlers differ only in the position argument.
		e.Value = ChineseFunctions.GetDigit(e.Value, -2, "￥")
End Sub

    Public Sub DataFormat_c849b712(ByVal e As Foxtable.BindingEventArgs)
		e.Value = ChineseFunctions.GetDigit(e.Value, 1, "￥")
End Sub

    Public Sub Click_c85bc5a6(ByVal e As Foxtable.ControlEventArgs)
        ' Sorts the list by 开票日期, newest first.
        Tables("贷记凭证修改列表_table1").Sort = "开票日期 DESC"
End Sub

Public Sub AfterLoad_c95a5695(ByVal e As Foxtable.FormEventArgs)

        ' The default query range runs from 30 days before today up to today.
        e.Form.Controls("DateTimePicker1").value = Date.Today.AddDays(-30)
        e.Form.Controls("DateTimePicker2").value = Date.Today
        ' Restricts the grid to rows whose 内码 is 999999, so the form opens with that narrow filter
        ' rather than every row.
        Tables("贷记凭证条件查询_table1").Filter = "[内码]=999999"
       
        Tables("贷记凭证条件查询_table1").AutoSizeCols(2)
        e.Form.Controls("Label3").Visible = False
        e.Form.BaseForm.WindowState = FormWindowState.Maximized

End Sub

    Public Sub DataFormat_c9d9db64(ByVal e As Foxtable.BindingEventArgs)
		e.Value = ChineseFunctions.GetDigit(e.Value, 5, "￥")
End Sub

    Public Sub CheckedChanged_cb86f0a2(ByVal e As Foxtable.ControlEventArgs)
        ' These are the Y columns of every amount digit except 分位, which is the source value.
        Dim colList As String = "角位_Y,个位_Y,十位_Y,百位_Y,千位_Y,万位_Y,十万_Y,百万_Y,千万_Y,亿位_Y"
        Dim oRow As Row = Tables("进账_pconf").Current
        Dim colNames() As String = colList.Split(",")
        ' Copies 分位_Y into every listed Y column, so all digits share one vertical position. The
        ' grey background marks the fields as derived.
        For i As Integer = 0 To colNames.Length - 1
            oRow(colNames(i)) = e.Form.Controls("分位_Y").value
            e.Form.Controls(colNames(i)).BackColor = Color.Gainsboro
        Next

        ' When unchecked, the fields are cleared, zeroed in the row and turned white again. The
        ' copy loop above still runs first, so its values are immediately overwritten with 0.
        If e.Form.Controls("CheckBox1").checked = False Then
            For i As Integer = 0 To colNames.Length - 1
                e.Form.Controls(colNames(i)).value = Nothing
                oRow(colNames(i)) = 0
                e.Form.Controls(colNames(i)).BackColor = Color.White
            Next
        End If
End Sub

    Public Sub Click_cc08186b(ByVal e As Foxtable.ControlEventArgs)
        ' A new bank row is added only when the list is empty or the current row is unchanged.
        ' Otherwise the user must save or delete first.
        If Tables("银行列表").Rows.Count > 0 Then
            If Tables("银行列表").Current.DataRow.RowState <> DataRowState.Unchanged Then
                MessageBox.Show("请点击<保存>或者<删除>按钮!", "提示", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Else
                Tables("银行列表").AddNew()
            End If
        Else
            Tables("银行列表").AddNew()
        End If
End Sub

    Public Sub Click_cc348a62(ByVal e As Foxtable.ControlEventArgs)
        '1.确认是否要恢复默认数据
        If MessageBox.Show("确认要恢复带汇出省/市的格式参数吗?,选择此格式后,请勾选汇出(入)行省/市!,当前参数将会被覆盖?确认吗?", "请确认", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes Then
            Dim oTable As Table = Tables("电汇_pconf")
            Dim oRow As Row = oTable.Current
            ' Looks up the template row with Find("77"); -1 means no such row exists.
            Dim index As Integer = oTable.Find("77")
            If index > -1 Then
                ' Overwrites every X/Y coordinate pair of the current row with the template's
                ' values. The template row itself is not modified.
                Dim Row As Row = oTable.Rows(index)
                oRow("类型p_X") = Row("类型p_X")
                oRow("类型p_Y") = Row("类型p_Y")
                oRow("类型J_X") = Row("类型J_X")
                oRow("类型J_Y") = Row("类型J_Y")
                oRow("年_X") = Row("年_X")
                oRow("年_Y") = Row("年_Y")
                oRow("月_X") = Row("月_X")
                oRow("月_Y") = Row("月_Y")
                oRow("日_X") = Row("日_X")
                oRow("日_Y") = Row("日_Y")
                oRow("汇款人_全称_X") = Row("汇款人_全称_X")
                oRow("汇款人_全称_Y") = Row("汇款人_全称_Y")
                oRow("汇款人_账号_X") = Row("汇款人_账号_X")
                oRow("汇款人_账号_Y") = Row("汇款人_账号_Y")
                oRow("汇款人_省_X") = Row("汇款人_省_X")
                oRow("汇款人_省_Y") = Row("汇款人_省_Y")
                oRow("汇款人_市_X") = Row("汇款人_市_X")
                oRow("汇款人_市_Y") = Row("汇款人_市_Y")
                oRow("汇出行名称_X") = Row("汇出行名称_X")
                oRow("汇出行名称_Y") = Row("汇出行名称_Y")
                oRow("收款人_全称_X") = Row("收款人_全称_X")
                oRow("收款人_全称_Y") = Row("收款人_全称_Y")
                oRow("收款人_账号_X") = Row("收款人_账号_X")
                oRow("收款人_账号_Y") = Row("收款人_账号_Y")
                oRow("收款人_省_X") = Row("收款人_省_X")
                oRow("收款人_省_Y") = Row("收款人_省_Y")
                oRow("收款人_市_X") = Row("收款人_市_X")
                oRow("收款人_市_Y") = Row("收款人_市_Y")
                oRow("汇入行名称_X") = Row("汇入行名称_X")
                oRow("汇入行名称_Y") = Row("汇入行名称_Y")
                oRow("金额大写_X") = Row("金额大写_X")
                oRow("金额大写_Y") = Row("金额大写_Y")
                oRow("支付密码_X") = Row("支付密码_X")
                oRow("支付密码_Y") = Row("支付密码_Y")
                oRow("附加信息_X") = Row("附加信息_X")
                oRow("附加信息_Y") = Row("附加信息_Y")
                oRow("分位_X") = Row("分位_X")
                oRow("分位_Y") = Row("分位_Y")
                oRow("角位_X") = Row("角位_X")
                oRow("角位_Y") = Row("角位_Y")
                oRow("个位_X") = Row("个位_X")
                oRow("个位_Y") = Row("个位_Y")
                oRow("十位_X") = Row("十位_X")
                oRow("十位_Y") = Row("十位_Y")
                oRow("百位_X") = Row("百位_X")
                oRow("百位_Y") = Row("百位_Y")
                oRow("千位_X") = Row("千位_X")
                oRow("千位_Y") = Row("千位_Y")
                oRow("万位_X") = Row("万位_X")
                oRow("万位_Y") = Row("万位_Y")
                oRow("十万_X") = Row("十万_X")
                oRow("十万_Y") = Row("十万_Y")
                oRow("百万_X") = Row("百万_X")
                oRow("百万_Y") = Row("百万_Y")
                oRow("千万_X") = Row("千万_X")
                oRow("千万_Y") = Row("千万_Y")
                oRow("亿位_X") = Row("亿位_X")
                oRow("亿位_Y") = Row("亿位_Y")
            Else
                ' With no template row, nothing is copied and the user is told how to add one.
                MessageBox.Show("没有找到默认数据,请按<ALT+F12>添加!", "提示", MessageBoxButtons.OK, MessageBoxIcon.Information)
            End If
        Else
        End If
End Sub

    Public Sub MouseEnter_cdb45141(ByVal e As Foxtable.ControlEventArgs)
        If TypeOf (e.Sender) Is Button Then
            ' Hover highlight for buttons; MouseLeave_cdb45141 restores the colour, so the two
            ' must be attached together.
            e.Sender.ForeColor = Color.Orange
        End If
End Sub

    Public Sub MouseLeave_cdb45141(ByVal e As Foxtable.ControlEventArgs)
        If TypeOf (e.Sender) Is Button Then
            e.Sender.ForeColor = SystemColors.Highlight
        End If
End Sub

    Public Sub DataFormat_cdf5659d(ByVal e As Foxtable.BindingEventArgs)
		e.Value = ChineseFunctions.GetDigit(e.Value, -1, "￥")
End Sub

    Public Sub DataFormat_ce155c84(ByVal e As Foxtable.BindingEventArgs)
		e.Value = ChineseFunctions.GetDigit(e.Value, 8, "￥")
End Sub

    Public Sub DataFormat_ce7b8706(ByVal e As Foxtable.BindingEventArgs)
		e.Value = ChineseFunctions.GetDigit(e.Value, 7, "￥")
End Sub

Public Sub AfterLoad_cf9e894f(ByVal e As Foxtable.FormEventArgs)

        ' Hides the rows whose 内码 is 77 or 88, keeping those codes out of the editable format
        ' list. 77 is the code the restore handler copies from.
        Tables("进账格式列表_table1").Filter = "[内码] not in ('77','88')"
        Tables("进账格式列表_table1").Sort = "内码"
        Tables("进账格式列表_table1").AutoSizeCols(2)
End Sub

    Public Sub DataFormat_d0444663(ByVal e As Foxtable.BindingEventArgs)
		e.Value = ChineseFunctions.GetDigit(e.Value, 6, "￥")
End Sub

    Public Sub ValueChanged_d0f46d7d(ByVal e As Foxtable.ControlEventArgs)
        ' Every change to the amount re-renders it through CUMoney into TextBox7.
        e.Form.Controls("TextBox7").value = (ChineseFunctions.CUMoney(e.Sender.value))
End Sub

    Public Sub Validating_d0f46d7d(ByVal e As Foxtable.ControlEventArgs)
        ' Rejects amounts of 999999999 or more, and negative amounts. e.Cancel keeps focus in the
        ' field, so the bad value cannot be left behind. For example, 999999999 is rejected while
        ' 999999998.99 passes.
        If e.Sender.Value >= 999999999 Then
            MessageBox.Show("支票金额过大请重新输入!", "提示信息", MessageBoxButtons.OK, MessageBoxIcon.Information)
            e.Cancel = True
        ElseIf e.Sender.Value < 0 Then
            MessageBox.Show("金额不能为负数")
            e.Cancel = True
        End If

End Sub

    Public Sub MouseLeave_d0f46d7d(ByVal e As Foxtable.ControlEventArgs)
        ' Swaps the input back out for TextBox7, which holds the CUMoney rendering.
        e.Sender.Visible = False
        e.Form.Controls("TextBox7").Visible = True
End Sub

    Public Sub Click_d125b470(ByVal e As Foxtable.ControlEventArgs)
        ' Uses the same guard as the bank list: AddNew runs only when the table is empty or the
        ' current row has no pending changes.
        If Tables("进账单").Rows.Count > 0 Then
            With Tables("进账单")
                If .Current.DataRow.RowState = DataRowState.Unchanged Then
                    .AddNew()
                Else
                    MessageBox.Show("若想增加单据请先<保存按钮>或者<删除按钮>!", "提示", MessageBoxButtons.OK, MessageBoxIcon.Information)
                End If
            End With
        Else
            Tables("进账单").AddNew()
        End If
End Sub

    Public Sub DataFormat_d17aeb52(ByVal e As Foxtable.BindingEventArgs)
		e.Value = ChineseFunctions.GetDigit(e.Value, 3, "￥")
End Sub

    Public Sub Click_d1851c3b(ByVal e As Foxtable.ControlEventArgs)
        ' The edit form opens only when at least one 贷记凭证 record exists.
        If Tables("贷记凭证").Rows.Count >= 1 Then
            Forms("贷记凭证修改").Open()
        Else
            MessageBox.Show("系统不存在单据信息,请添加!", "提示信息", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End If
End Sub

Public Sub CheckedChanged_d1bef3fd(ByVal e As Foxtable.ControlEventArgs)
        '当CHeckbox选中状态，表示过滤所有内码的列表，此时不需要输入筛选内码。
        If e.Sender.Checked = True Then
            ' An empty filter shows every row. Unchecking the box leaves whatever filter is set.
            Tables("贷记凭证修改列表_table1").Filter = ""
            Tables("贷记凭证修改列表_table1").AutoSizeCols(2)
        End If

End Sub

    Public Sub AfterLoad_d26c427f(ByVal e As Foxtable.FormEventArgs)
        ' Puts the cursor in TextBox1 as soon as the form loads.
        e.Form.Controls("TextBox1").Select()
        Tables("开户行列表_table1").AutoSizeCols(2)
End Sub

    Public Sub CheckedChanged_d271fdf7(ByVal e As Foxtable.ControlEventArgs)
        ' Both the spacing and 亿位_X are required before anything is computed. Returning early
        ' leaves the row untouched, even when the box is being unchecked.
        If e.Form.Controls("TextBox1").value = Nothing Then
            MessageBox.Show("请输入各金额位的间隔值一般为4或者5毫米")
            e.Form.Controls("TextBox1").Select()
            Return
        ElseIf e.Form.Controls("亿位_X").value = Nothing Then
            MessageBox.Show("请输入亿位的横向值,如果不确认可用直尺测试一下到左边的距离")
            e.Form.Controls("亿位_X").Select()
            Return
        End If

        ' Columns run left to right from 千万 to 分位, so their position in the list sets their offset
        ' from 亿位.
        Dim colList As String = "千万_X,百万_X,十万_X,万位_X,千位_X,百位_X,十位_X,个位_X,角位_X,分位_X"
        Dim oRow As Row = Tables("支票_pconf").Current
        ' The text is implicitly converted to Single, so it must parse as a number.
        Dim spacing As Single = e.Form.Controls("TextBox1").text
        Dim colNames() As String = colList.Split(",")

        If e.Form.Controls("CheckBox3").checked = True Then
            For i As Integer = 0 To colNames.Length - 1
                ' X = 亿位_X + spacing × (index + 1). With 亿位_X 100 and spacing 5, 千万_X is 105, 百万_X
                ' is 110, and so on up to 分位_X at 150.
                oRow.Item(colNames(i)) = e.Form.Controls("亿位_X").value + spacing * (i + 1)
                e.Form.Controls(colNames(i)).BackColor = Color.Gainsboro
            Next
        End If

        ' Unchecking resets the computed columns to 0 and clears their controls.
        If e.Form.Controls("CheckBox3").Checked = False Then
            For i As Integer = 0 To colNames.Length - 1
                e.Form.Controls(colNames(i)).value = Nothing
                oRow.Item(colNames(i)) = 0
                e.Form.Controls(colNames(i)).BackColor = Color.White
            Next
        End If
End Sub

    Public Sub Click_d305a48f(ByVal e As Foxtable.ControlEventArgs)
        With Tables("客户资料")
            ' With no current row nothing happens. Choosing No sets e.Cancel instead of deleting.
            If .Current IsNot Nothing Then
                If MessageBox.Show("确认要删除当前客户资料吗?", "提示信息", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes Then
                    .Current.Delete()
                Else
                    e.Cancel = True
                End If
            End If
        End With
End Sub


End Module
