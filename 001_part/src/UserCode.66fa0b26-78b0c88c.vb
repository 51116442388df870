' Event handlers for the forms of a Foxtable project that keeps customers, cheques, deposit slips,
' wire transfers and credit vouchers. Handlers that share a hex suffix sit in the same region and
' act on one form or control. The handlers keep no module-level state. They work through
' Foxtable's global Tables, DataTables, Forms and Vars collections, reading current rows and
' setting grid filters, sorts and control values. Option Compare Text makes every string
' comparison here case-insensitive, including the `> ""` and `= ""` emptiness checks.
Option Compare Text
Imports Foxtable
Imports Foxtable.GlobalProperties
Imports Foxtable.ChineseFunctions

Partial Public Module UserCode

    Public Sub DataFormat_66fa0b26(ByVal e As Foxtable.BindingEventArgs)
        ' GetDigit receives the bound value, an integer argument and the ￥ character, and its
        ' result is displayed in place of the raw value. The other DataFormat handlers differ only
        ' in that integer (7, 2, 0, 8, 6, -1, -2).
        e.Value = GetDigit(e.Value, 5, "￥"c)
    End Sub

#Region " 窗体的事件 "

#Region "客户列表格式窗体"

    Public Sub DataFormat_674bcaae(ByVal e As Foxtable.BindingEventArgs)
        e.Value = GetDigit(e.Value, 5, "￥"c)
    End Sub

#End Region

#Region "最大窗体"
    Public Sub AfterLoad_6767b51d(ByVal e As Foxtable.FormEventArgs)
        ' With the title-bar close button disabled, this form can only be closed by code.
        e.Form.DisableXButton()
    End Sub

    Public Sub KeyDown_6767b51d(ByVal e As Foxtable.ControlKeyEventArgs)
        ' Only Alt+F12 does anything. The warning is modal, so the settings form opens only after
        ' the user dismisses it.
        If e.Alt AndAlso e.KeyCode = Keys.F12 Then
            MessageBox.Show("修改此参数一定要慎重!", "注意", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Forms("进账格式默认").Open()
        End If
    End Sub
#End Region

#Region "客户列表格式"
    Public Sub Click_67d90b70(ByVal e As Foxtable.ControlEventArgs)
        ' The current row is captured before the dialog opens. Yes deletes that row; No sets
        ' e.Cancel.
        Dim r As Row = Tables("客户资料").Current
        If MessageBox.Show("确认要删除当前客户资料吗?", "提示", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes Then
            r.Delete()
        Else
            e.Cancel = True
        End If
    End Sub
#End Region

#Region "客户列表格式窗体"

    Public Sub DataFormat_6844fd51(ByVal e As Foxtable.BindingEventArgs)
        e.Value = GetDigit(e.Value, 7, "￥"c)
    End Sub

#End Region

#Region "进账单格式窗体"

    Public Sub DataFormat_68c45518(ByVal e As Foxtable.BindingEventArgs)
        e.Value = GetDigit(e.Value, -1, "￥"c)
    End Sub

#End Region

#Region "支票列表查询按钮"

    Public Sub Click_69255377(ByVal e As Foxtable.ControlEventArgs)
        ' filter starts as Nothing. Nothing compares equal to "", so `filter > ""` is False and
        ' the first clause gets no leading " and ".
        Dim filter As String
        If e.Form.Controls("ComboBox1").value <> "" Then
            If filter > "" Then
                filter = filter & " and  "
            End If
            filter = filter & "支票类型 = '" & e.Form.Controls("ComboBox1").value & "'"
        End If
        If e.Form.Controls("ComboBox2").value <> "" Then
            If filter > "" Then
                filter = filter & " and  "
            End If
            filter = filter & "开户行账号 = '" & e.Form.Controls("ComboBox2").value & "'"
        End If
        ' For example, ComboBox1 = 转账 with ComboBox2 empty and CheckBox1 checked gives "支票类型 =
        ' '转账' and 使用否 = false". With both combos empty and the box checked, only "使用否 = false" is
        ' applied. With the box unchecked, the combo clauses alone are used, or no filter at all.
        If e.Form.Controls("CheckBox1").checked = False Then
            Tables("支票号码维护_table1").Filter = filter
        ElseIf filter > "" Then
            Tables("支票号码维护_table1").Filter = filter & " and 使用否 = false"
        Else
            Tables("支票号码维护_table1").Filter = "使用否 = false"
        End If
    End Sub

#End Region

#Region "新建客户信息按钮"
    Public Sub Click_69dd58d1(ByVal e As Foxtable.ControlEventArgs)
        Tables("客户资料").AddNew()
        Forms("客户资料").Open()
    End Sub

#End Region

#Region "客户列表格式窗体"

    Public Sub DataFormat_69de87f7(ByVal e As Foxtable.BindingEventArgs)
        e.Value = GetDigit(e.Value, 2, "￥"c)
    End Sub

#End Region

#Region "支票修改列表删除数据"

    Public Sub Click_69f254d0(ByVal e As Foxtable.ControlEventArgs)
        ' Stays 1 until a checked row is processed, and it decides whether the final reminder
        ' appears.
        Dim noneChecked As Integer = 1
        For Each r As Row In Tables("支票修改列表_table1").Rows
            If r.Checked = True Then
                ' Each checked row toggles. A voided row can be restored, which clears the flag
                ' and empties the void date. An active row can be voided, which stamps today's
                ' date.
                If r("作废") = True Then
                    If MessageBox.Show("本张票据已经作废是否恢复为正常状态", "提示窗口", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes Then
                        r("作废") = False
                        r("作废日期") = Nothing
                        MessageBox.Show("票据已经修改为正常状态!", "状态更改提示", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    Else
                        ' Declining a restore only sets e.Cancel. The loop continues with the next
                        ' checked row, and noneChecked is still cleared.
                        e.Cancel = True
                    End If
                Else
                    If MessageBox.Show("该张票据是否要作废?", "提示", MessageBoxButtons.YesNo, MessageBoxIcon.Exclamation) = DialogResult.Yes Then
                        r("作废") = True
                        r("作废日期") = Date.Today
                    Else
                        ' Declining to void leaves the whole handler. Later checked rows are not
                        ' visited and the reminder is skipped.
                        Return
                    End If
                End If
                noneChecked = 0
            End If
        Next
        If noneChecked = 1 Then MessageBox.Show("请选择要作废的票据行", "提示", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
    End Sub

#End Region

#Region "客户列表格式窗体"
    Public Sub DataFormat_6a77edeb(ByVal e As Foxtable.BindingEventArgs)
        e.Value = GetDigit(e.Value, 0, "￥"c)
    End Sub
#End Region

#Region "进账单按开票日期筛选"

    Public Sub Click_6b960532(ByVal e As Foxtable.ControlEventArgs)
        ' The two cut-offs are 30 and 180 days before today.
        Dim today As Date = Date.Today
        Dim day30 As Date = today.AddDays(-30.0)
        Dim day180 As Date = today.AddDays(-180.0)
        ' RadioButton1 applies the 180-day window and RadioButton2 the 30-day window; any other
        ' state clears the filter. The date goes into the expression inside quotes, as text
        ' produced by the default Date-to-String conversion.
        If e.Form.Controls("RadioButton1").checked = True Then
            Tables("进账单修改列表_Table1").Filter = "[开票日期]>='" & day180 & "'"
        ElseIf e.Form.Controls("RadioButton2").checked = True Then
            Tables("进账单修改列表_Table1").Filter = "[开票日期]>='" & day30 & "'"
        Else
            Tables("进账单修改列表_Table1").Filter = ""
        End If
    End Sub

#End Region

#Region "电汇单登记窗体"

    Public Sub AfterLoad_6c9b7363(ByVal e As Foxtable.FormEventArgs)
        ' An 汇款方式 of exactly 普通 checks CheckBox1. Any other value, including empty, checks
        ' CheckBox2.
        Dim huikuan As String = Tables("电汇单").Current("汇款方式")
        If huikuan = "普通" Then
            e.Form.Controls("CheckBox1").checked = True
        Else
            e.Form.Controls("CheckBox2").checked = True
        End If
        e.Form.DisableXButton()
        Dim dr As DataRow = DataTables("系统设置").Find("列名 = '单位名称'")
        Dim t As String = e.Form.Text
        ' When Vars("reg") is False, the title gets Vars("zcts"). Otherwise it gets 列值 from the
        ' 系统设置 row whose 列名 is 单位名称.
        If Vars("reg") = False Then
            e.Form.Text = t & "----------------" & Vars("zcts")
        Else
            e.Form.Text = t & "---------------" & "本软件授权给:" & dr("列值") & "使用!"
        End If
        Dim r As Row = Tables("电汇单").Current
        ' The numeric 金额 control is hidden, and TextBox7 shows CUMoney of the current row's
        ' amount. The 7331ff11 handlers swap a numeric box and TextBox7 in the same way.
        e.Form.Controls("金额").Visible = False
        e.Form.Controls("TextBox7").text = CUMoney(r("金额"))
    End Sub

#End Region

#Region "支票登记窗体"
    Public Sub Click_6cda9717(ByVal e As Foxtable.ControlEventArgs)
        ' If the cheque table has no rows, the form just closes. A modified current row gets a
        ' prompt: No discards its unsaved edits (a new row is dropped), and Yes keeps the form
        ' open until the user saves.
        If Tables("支票").Rows.Count > 0 Then
            If Tables("支票").Current.DataRow.RowState <> DataRowState.Unchanged Then
                If MessageBox.Show("当前单据已经修改过,是否保存当前单据?", "提示", MessageBoxButtons.YesNo, MessageBoxIcon.Information) = DialogResult.No Then
                    Tables("支票").Current.Reject()
                    e.Form.Close()
                Else
                    MessageBox.Show("请点击保存按钮保存", "提示", MessageBoxButtons.OK, MessageBoxIcon.Information)
                End If
            Else
                e.Form.Close()
            End If
        Else : e.Form.Close()
        End If
    End Sub

#End Region

#Region "电汇参数"
    Public Sub Click_6ce4d204(ByVal e As Foxtable.ControlEventArgs)
        ' If 电汇_pconf has no rows, the click does nothing. If the current row has unsaved edits,
        ' Yes closes 电汇添加格式 and then rejects all pending changes in the table, while No sets
        ' e.Cancel.
        If DataTables("电汇_pconf").DataRows.Count > 0 Then
            If Tables("电汇_pconf").Current.DataRow.RowState <> DataRowState.Unchanged Then
                If MessageBox.Show("确认不保存退出吗?", "提示", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes Then
                    Forms("电汇添加格式").Close()
                    DataTables("电汇_pconf").RejectChanges()
                Else
                    e.Cancel = True
                End If
            Else
                e.Form.Close()
            End If
        End If
    End Sub

#End Region

#Region "客户列表格式窗体"

    Public Sub DataFormat_6cf0f793(ByVal e As Foxtable.BindingEventArgs)
        e.Value = GetDigit(e.Value, 8, "￥"c)
    End Sub

#End Region

#Region "加载进账单修改时"
    Public Sub AfterLoad_6d27a4cb(ByVal e As Foxtable.FormEventArgs)

        Dim day30 As Date = Date.Today.AddDays(-30.0)
        ' The list opens filtered to the last 30 days.
        Tables("进账单修改列表_table1").Filter = "开票日期>=#" & day30 & "#"
        Dim str As String
        ' The counts run on the underlying DataTable with their own conditions, so they do not
        ' depend on the grid filter set just above. The last figure counts customers in 客户资料.
        If Forms("进账单修改列表").Opened Then
            str = str & "总开具数:" & Tables("进账单修改列表_table1").DataTable.Compute("Count(编号)") & "张           "
            str = str & "近一个月开票:" & Tables("进账单修改列表_table1").DataTable.Compute("Count(编号)", "[开票日期]>= #" & day30 & "#") & "张            "
            str = str & "近半年开票:" & Tables("进账单修改列表_table1").DataTable.Compute("Count(编号)", "[开票日期]>= #" & Date.Today.AddDays(-180.0) & "#") & "张          "
            str = str & "客户数量:" & Tables("客户资料").DataTable.Compute("Count(序号)") & "个"
            e.Form.Controls("Label4").text = str
        End If
        ' Rows are sorted by descending 编号, columns are resized and the window is maximized.
        Tables("进账单修改列表_table1").Sort = "编号 desc"
        Tables("进账单修改列表_table1").AutoSizeCols(2)
        e.Form.BaseForm.WindowState = FormWindowState.Maximized
    End Sub
#End Region

#Region "客户列表格式窗体"

    Public Sub DataFormat_6da1c59e(ByVal e As Foxtable.BindingEventArgs)
        ' The label shows only the first four characters of CCDate's result.
        e.Value = CCDate(e.Value).SubString(0, 4)
    End Sub

#End Region

#Region "进账单格式窗体"

    Public Sub DataFormat_6dc57ca3(ByVal e As Foxtable.BindingEventArgs)
        e.Value = GetDigit(e.Value, -2, "￥"c)
    End Sub

#End Region

#Region "贷记凭证登记时"
    Public Sub Enter_6e16c1c4(ByVal e As Foxtable.ControlEventArgs)
        Dim sql As New SQLCommand()
        sql.ConnectionName = "data"
        ' Company names are read with DISTINCT from the "data" connection, and the list is rebuilt
        ' each time the control gains focus.
        sql.CommandText = "SELECT DISTINCT 单位名称 From {客户资料}"
        Dim t As DataTable = sql.ExecuteReader()
        e.Sender.ComboList = t.GetComboListString("单位名称")
    End Sub
#End Region

#Region "贷记凭证参数"
    Public Sub Click_6e99fe01(ByVal e As Foxtable.ControlEventArgs)
        If DataTables("贷记_pconf").DataRows.Count > 0 Then
            If Tables("贷记_pconf").Current.DataRow.RowState <> DataRowState.Unchanged Then
                If MessageBox.Show("确认不保存退出吗?", "提示", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes Then
                    e.Form.Close()
                    ' This form closes first, and then Load(False) is called on 贷记_pconf.
                    DataTables("贷记_pconf").Load(False)
                Else
                    e.Cancel = True
                End If
            Else
                e.Form.Close()
            End If
        End If
    End Sub
#End Region

#Region "客户列表"
    Public Sub BeforeClose_7017c548(ByVal e As Foxtable.FormEventArgs)
        ' Closing is blocked while the current customer row has unsaved changes. If the table is
        ' empty, the form closes normally.
        If Tables("客户资料").Rows.Count > 0 Then
            If Tables("客户资料").Current.DataRow.RowState <> DataRowState.Unchanged Then
                MessageBox.Show("请先<保存>或者<删除>数据后再退出!")
                e.Cancel = True
            End If
        End If
    End Sub

#End Region

#Region "进开户银行"
    Public Sub Click_712ab02b(ByVal e As Foxtable.ControlEventArgs)
        Forms("开户行列表").Open()
    End Sub

#End Region

#Region "客户列表格式窗体"

    Public Sub DataFormat_7144fa72(ByVal e As Foxtable.BindingEventArgs)
        e.Value = GetDigit(e.Value, 2, "￥"c)
    End Sub

#End Region

#Region "添加支票窗体"
    Public Sub AfterLoad_715d3f31(ByVal e As Foxtable.FormEventArgs)
        ' Opens a view of 客户资料 in the 客户列表_table1 grid.
        Tables("客户列表_table1").OpenView("客户资料")
    End Sub
#End Region

#Region "添加支票窗体-金额"

    Public Sub ValueChanged_7331ff11(ByVal e As Foxtable.ControlEventArgs)
        ' Every value change refreshes TextBox7 with CUMoney of the new value.
        e.Form.Controls("textbox7").text = CUMoney(e.Sender.Value)
    End Sub

    Public Sub Validating_7331ff11(ByVal e As Foxtable.ControlEventArgs)
        ' Amounts of 999999999 or more, and negative amounts, set e.Cancel. For example,
        ' 1000000000 and -1 are rejected, while 0 and 999999998 pass.
        If e.Sender.Value >= 999999999 Then
            MessageBox.Show("支票金额过大请重新输入!", "提示信息", MessageBoxButtons.OK, MessageBoxIcon.Information)
            e.Cancel = True
        ElseIf e.Sender.Value < 0 Then
            MessageBox.Show("金额不能为负数")
            e.Cancel = True
        End If
    End Sub

    Public Sub MouseLeave_7331ff11(ByVal e As Foxtable.ControlEventArgs)
        ' When the mouse leaves, the numeric box is hidden and TextBox7 is shown in its place.
        e.Sender.Visible = False
        e.Form.Controls("TextBox7").Visible = True
    End Sub

#End Region


#Region "添加支票窗体,付款行和付款账号"

    Public Sub SelectedIndexChanged_738d6b87(ByVal e As Foxtable.ControlEventArgs)
        '付款行和付款账号
        Dim comb As Foxtable.WinForm.ComboBox = e.Form.Controls("ComboBox1")
        Dim sql As New SQLCommand()
        sql.ConnectionName = "data"
        ' The lookups form a chain: the selected 开户行名 gives 所属行, which is then looked up as 行名 in
        ' 银行列表. Single quotes are doubled so names containing ' keep the SQL literal intact.
        sql.CommandText = "Select 所属行 from {开户行} where 开户行名='" & Replace(CStr(comb.Value), "'", "''") & "'"
        Dim ownerBank As String = CStr(sql.ExecuteScalar())
        sql.CommandText = "select 行名 from {银行列表} where 行名='" & Replace(ownerBank, "'", "''") & "'"
        ' The same scalar query runs twice, once for each label.
        e.Form.Controls("Label11").text = sql.ExecuteScalar()
        e.Form.Controls("Label08").text = sql.ExecuteScalar()

        sql.CommandText = "select 银行账号 from {开户行} where 开户行名 = '" & Replace(CStr(comb.Value), "'", "''") & "'"
        Dim r As Row = Tables("支票").Current
        ' The selected bank's 银行账号 is written to 付款行账号 of the current 支票 row.
        r("付款行账号") = sql.ExecuteScalar()
    End Sub

    Public Sub Enter_738d6b87(ByVal e As Foxtable.ControlEventArgs)
        Dim sql As New SQLCommand()
        sql.ConnectionName = "data"
        ' The bank list is refilled on every focus, so banks saved since the last entry appear.
        sql.CommandText = "SELECT 开户行名 From {开户行}"
        Dim t As DataTable = sql.ExecuteReader()
        e.Sender.ComboList = t.GetComboListString("开户行名")
    End Sub

#End Region

#Region "关闭支票登记窗体"
    Public Sub Click_73d04cd5(ByVal e As Foxtable.ControlEventArgs)
        e.Form.Close()
    End Sub

#End Region

#Region "客户列表格式窗体"

    Public Sub DataFormat_74c3b5ca(ByVal e As Foxtable.BindingEventArgs)
        e.Value = GetDigit(e.Value, 7, "￥"c)
    End Sub

#End Region

#Region "客户列表查询"
    Public Sub Click_75260af0(ByVal e As Foxtable.ControlEventArgs)
        Dim str As String = e.Form.Controls("TextBox1").Text
        Dim t As Table = Tables("客户列表_table1")
        If str = "" Then
            t.Filter = ""
        Else
            ' For example, the input ab'c becomes '*ab''c*', giving the contains-match 单位名称 Like
            ' '*ab''c*'. Empty input clears the filter.
            str = "'*" & Replace(str, "'", "''") & "*'"
            t.Filter = "单位名称 Like " & str & " "
        End If
    End Sub
#End Region

#Region "进账单退出按钮"
    Public Sub Click_76388c81(ByVal e As Foxtable.ControlEventArgs)
        Dim str As String
        Dim ctl As WinForm.Control
        ' Collects the name of every TextBox on the form into a comma-terminated list such as
        ' "TextBox1,TextBox2,", which goes into TextBox2. The form is not closed.
        For Each ctl In e.Form.Controls
            If TypeOf ctl Is WinForm.TextBox Then
                str = str & ctl.Name & ","
            End If
        Next
        e.Form.Controls("TextBox2").value = str
    End Sub
#End Region

#Region "电汇单修改列表数据"
    Public Sub CheckedChanged_774c5aac(ByVal e As Foxtable.ControlEventArgs)
        ' Only checking the box clears the filter and resizes the columns. Unchecking leaves the
        ' filter unchanged.
        If e.Sender.Checked = True Then
            Tables("电汇单修改列表_table1").Filter = ""
            Tables("电汇单修改列表_table1").AutoSizeCols(2)
        End If
    End Sub
#End Region

#Region "客户列表格式窗体"

    Public Sub DataFormat_781ad514(ByVal e As Foxtable.BindingEventArgs)
        e.Value = GetDigit(e.Value, 6, "￥"c)
    End Sub

#End Region

#Region "加载贷记凭证修改时"
    Public Sub AfterLoad_78b0c88c(ByVal e As Foxtable.FormEventArgs)
        Dim day30 As Date = Date.Today.AddDays(-30.0)
        Tables("贷记凭证修改列表_table1").Filter = "开票日期>=#" & day30 & "#"

        Dim str As String
        ' Same counts as the deposit-slip list. Here str is assigned rather than appended, and the
        ' customer count is added straight into Label4.
        If Forms("贷记凭证修改列表").Opened Then
            str = "总开具数:" & Tables("贷记凭证修改列表_table1").DataTable.Compute("Count(编号)") & "张          "
            str = str & "近一个月开票:" & Tables("贷记凭证修改列表_table1").DataTable.Compute("Count(编号)", "[开票日期]>= #" & day30 & "#") & "张          "
            str = str & "近半年开票:" & Tables("贷记凭证修改列表_table1").DataTable.Compute("Count(编号)", "[开票日期]>= #" & Date.Today.AddDays(-180.0) & "#") & "张         "
            e.Form.Controls("Label4").text = str & "客户数量:" & Tables("客户资料").DataTable.Compute("Count(序号)") & "个"
        End If
        ' Rows are sorted by descending 编号, columns are resized and the window is maximized.
        Tables("贷记凭证修改列表_table1").Sort = "编号 desc"
        Tables("贷记凭证修改列表_table1").AutoSizeCols(2)
        e.Form.BaseForm.WindowState = FormWindowState.Maximized
    End Sub
#End Region

#End Region


End Module
