' Event handlers for several Foxtable forms that keep bank lists, account records and cheques.
' Most handlers read form controls by name and validate them, and any failed check shows a message
' box and returns early. Otherwise they call Save on the bound DataTable, and some then call
' Load(True). Combo lists are filled on Enter by SQL queries on the "data" connection. Saving a
' cheque runs in a fixed order: validate, save 支票, build 内码 from two lookups, save again, update
' the matching 支票号码 row, then save every loaded table.
Option Compare Text
Imports Foxtable
Imports System.Math
Imports System.Drawing

Partial Public Module UserCode

#Region "银行列表"
#Region "ComboBox [所属行] Enter"
    ''' <summary>
    ''' Rebuilds the list from 开户行 each time the combo gets focus, so rows added on another form
    ''' show up without reopening this one.
    ''' </summary>
    Public Sub Enter_41c04c7d(ByVal e As Foxtable.ControlEventArgs)
        Dim sql As New SQLCommand
        sql.ConnectionName = "data"
        sql.CommandText = "select 所属行 from {开户行}"
        Dim dt As DataTable = sql.ExecuteReader()
        e.Sender.combolist = dt.GetComboListString("所属行", "", "")
    End Sub
#End Region
#Region "Button [保存] Click"
    Public Sub Click_41d0d214(ByVal e As Foxtable.ControlEventArgs)

        ' Tests CurrentTable, the grid that has focus, rather than 银行列表 by name.
        If CurrentTable.Rows.Count <= 0 Then
            MessageBox.Show("当前无数据,请按增加行进行增加数据!", "操作提示", MessageBoxButtons.OK, MessageBoxIcon.Question)
            Return
        ElseIf e.Form.Controls("TextBox2").value Is Nothing Then
            MessageBox.Show("请输行简称", "提示", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Return
        End If
        ' Saves 银行列表, then reloads it, so the grid shows what was stored.
        DataTables("银行列表").Save()
        DataTables("银行列表").Load(True)
    End Sub
#End Region
#Region "Button [退出] Click"
    Public Sub Click_41e181bb(ByVal e As Foxtable.ControlEventArgs)

        ' Current is read only when rows exist, because an empty table has no current row to
        ' inspect.
        If Tables("银行列表").Rows.Count > 0 Then
            ' Exit is blocked while the current row is new or edited. Only the current row is
            ' checked; edits to other rows do not block closing.
            If Tables("银行列表").Current.DataRow.RowState <> DataRowState.Unchanged Then
                MessageBox.Show("请先保存修改数据后再退出!")
                Return
            End If
        End If
        e.Form.Close()
    End Sub
#End Region
#Region "TextBox [序号]->[金额] DataFormat"
    Public Sub DataFormat_427b325a(ByVal e As Foxtable.BindingEventArgs)
        ' Replaces e.Value with GetDigit's result on the value's string form, with arguments 1 and
        ' the yuan sign.
        e.Value = ChineseFunctions.GetDigit(CType(e.Value, String), 1, "￥"c)
    End Sub
#End Region
#Region "COntrol [序号] ValueChanged"
    Public Sub ValueChanged_428f4a3b(ByVal e As Foxtable.ControlEventArgs)
        ' Every change rewrites textbox7 with CUMoney of the amount, so the two stay in step while
        ' typing.
        e.Form.Controls("textbox7").text = ChineseFunctions.CUMoney(CStr(e.Sender.Value))

    End Sub
#End Region
#Region "Control [序号] Validating"
    Public Sub Validating_428f4a3b(ByVal e As Foxtable.ControlEventArgs)
        ' Setting e.Cancel keeps focus here until the value is in range. 999999999 is rejected,
        ' 999999998 and 0 are accepted, and -1 is rejected.
        If e.Sender.Value >= 999999999 Then
            MessageBox.Show("金额过大请重新输入!", "提示信息", MessageBoxButtons.OK, MessageBoxIcon.Information)
            e.Cancel = True
        ElseIf e.Sender.Value < 0 Then
            MessageBox.Show("金额不能为负数")
            e.Cancel = True
        End If
    End Sub
#End Region
#Region "TextBox7(金额大写转换) MouseLeave"
    Public Sub MouseLeave_428f4a3b(ByVal e As Foxtable.ControlEventArgs)
        ' Hides the control that raised the event and makes TextBox7 visible.
        e.Sender.Visible = False
        e.Form.Controls("TextBox7").Visible = True
    End Sub
#End Region

#End Region

#Region "开户行列表"
#Region "Button [开户行列表] Click"
    Public Sub Click_42b41148(ByVal e As Foxtable.ControlEventArgs)
        Forms("开户行列表").Open()
    End Sub
#End Region
#End Region

#Region "列表"
#Region "Button [删除] Click"
    Public Sub Click_4520f293(ByVal e As Foxtable.ControlEventArgs)
        Dim dt As Table = Tables("支票修改列表_table1")
        ' Counts unchecked rows. If that equals the row count, nothing is checked; on an empty
        ' grid both are 0, so the message also shows.
        Dim i As Integer = 0
        For Each r As Row In dt.Rows
            If Not r.Checked Then
                i += 1
            End If
        Next
        If i = dt.Rows.Count Then
            MessageBox.Show("您未选择行,请选择后再点击删除按钮", "~温馨提示~", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return
        End If
        Dim result As DialogResult
        result = MessageBox.Show("通过此功能删除单据后,单据号码不会被重新释放,如果想释放本张支票的号码点击<修改>功能下的删除按钮操作,您确认要删除吗?", "~温馨提示~", MessageBoxButtons.YesNo, MessageBoxIcon.Question)
        If result = DialogResult.Yes Then

            ' Deletes each checked row after confirmation; no Save is called in this handler.
            For Each r As Row In Tables("支票修改列表_table1").GetCheckedRows
                r.Delete()
            Next
        Else
            Return
        End If

    End Sub
#End Region
#Region "TextBox [day] DataFormat"
    Public Sub DataFormat_4569522b(ByVal e As Foxtable.BindingEventArgs)
        ' Shows only the day of month with two digits, e.g. the 5th shows as "05"; a Nothing value
        ' is left as is.
        If e.Value IsNot Nothing Then e.Value = Format(e.Value.day, "00")
    End Sub
#End Region
#End Region

#Region "支票_pconf"
#Region "Control [展开] CheckedChanged"
    Public Sub CheckedChanged_45d2e353(ByVal e As Foxtable.ControlEventArgs)
        ' Works on the current row of 支票_pconf; the ten names below are used both as column names
        ' and as control names.
        Dim dr As Row = Tables("支票_pconf").Current
        Dim span$ = "角位_Y,个位_Y,十位_Y,百位_Y,千位_Y,万位_Y,十万_Y,百万_Y,千万_Y,亿位_Y"
        Dim aSpan() As String = span.Split(","c)
        Dim i As Integer
        For i = 0 To aSpan.Length - 1
            ' First copies 分位_Y into every column and greys each control.
            dr(aSpan(i)) = e.Form.Controls("分位_Y").value
            e.Form.Controls(aSpan(i)).BackColor = Color.Gainsboro
        Next
        ' When CheckBox2 is unchecked, the copy is undone: controls are cleared, columns are set
        ' to 0 and backgrounds go back to white.
        If e.Form.Controls("CheckBox2").checked = False Then
            For i = 0 To aSpan.Length - 1
                e.Form.Controls(aSpan(i)).value = Nothing
                dr(aSpan(i)) = 0
                e.Form.Controls(aSpan(i)).BackColor = Color.White
            Next

        End If
    End Sub
#End Region
#End Region

#Region "Combobox3 collbacklist 文本变化时发生"
#Region "Control [开户行名称] Enter"
    Public Sub Enter_45f8a4cf(ByVal e As Foxtable.ControlEventArgs)
        ' Queries only when a 所属行 is chosen; otherwise the account list stays as it was.
        If e.Form.Controls("ComboBox3").value <> "" Then
            Dim sql As New SQLCommand
            sql.ConnectionName = "data"
            ' Single quotes are doubled, so a name with an apostrophe stays inside the SQL
            ' literal.
            sql.CommandText = "select 银行账号 from {开户行} where 所属行 = '" & Replace(e.Form.Controls("ComboBox3").value, "'", "''") & "'"
            Dim dt As DataTable = sql.ExecuteReader()
            e.Sender.combolist = dt.GetComboListString("银行账号", "", "")
        End If
    End Sub
#End Region
#End Region

#Region "开户行"
#Region "Button [保存] Click"
    Public Sub Click_4629fd5b(ByVal e As Foxtable.ControlEventArgs)
        ' Fields are checked in a fixed order and the first empty one stops the save; only the
        ' last two checks also move focus.
        If e.Form.Controls("TextBox1").value = Nothing Then
            MessageBox.Show("开户行名不能为空,请输入", "温馨提示", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Return

        ElseIf e.Form.Controls("TextBox4").value = Nothing Then
            MessageBox.Show("单位名称不能为空,请输入", "温馨提示", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Return

        ElseIf e.Form.Controls("TextBox2").value = Nothing Then
            MessageBox.Show("银行账号不能为空,请输入", "温馨提示", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Return
        ElseIf e.Form.Controls("TextBox5").value = Nothing Then
            MessageBox.Show("地址不能为空,请输入", "温馨提示", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Return
        ElseIf e.Form.Controls("TextBox3").value = Nothing Then
            MessageBox.Show("省份不能为空,请输入", "温馨提示", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Return
        ElseIf e.Form.Controls("TextBox6").value = Nothing Then
            MessageBox.Show("城市不能为空,请输入", "温馨提示", MessageBoxButtons.OK, MessageBoxIcon.Information)
            e.Form.Controls("TextBox6").Select()
            Return

        ElseIf e.Form.Controls("ComboBox1").value = Nothing Then
            MessageBox.Show("请输入所属行!", "温馨提示", MessageBoxButtons.OK, MessageBoxIcon.Information)
            e.Form.Controls("combobox1").Select()
            Return

        End If
        DataTables("开户行").Save()
        ' Saves and reloads 开户行, then reports success and closes the form.
        DataTables("开户行").Load(True)
        MessageBox.Show("数据保存成功", "提示", MessageBoxButtons.OK, MessageBoxIcon.Information)
        e.Form.Close()
    End Sub
#End Region
#End Region

    ''' <summary>
    ''' Applies a date window to the grid's Filter, and the 系统设置 value 显示作废单据 decides whether 作废
    ''' rows stay visible.
    ''' </summary>
    Public Sub Click_4679b59a(ByVal e As Foxtable.ControlEventArgs)

        Dim todayDate As Date = Date.Today
        Dim since30Days As Date = todayDate.AddDays(-30)
        Dim since180Days As Date = todayDate.AddDays(-180)
        Dim cmd As New SQLCommand
        Dim shown As String
        cmd.ConnectionName = "data"
        cmd.CommandText = "select 列值 from [系统设置] where 列名='显示作废单据'"
        shown = cmd.ExecuteScalar
        ' Clears ComboBox1 before the new filter is applied.
        e.Form.Controls("ComboBox1").value = Nothing
        ' "是" keeps 作废 rows; any other value, or no row, adds [作废]=false to every filter.
        If shown = "是" Then
            If e.Form.Controls("RadioButton1").checked = True Then
                ' RadioButton1 keeps rows dated 180 days back or later, RadioButton2 uses 30 days,
                ' and neither applies no date limit.
                Tables("支票修改列表_Table1").Filter = "[开票日期]>='" & since180Days & "'"
            ElseIf e.Form.Controls("RadioButton2").checked = True Then
                Tables("支票修改列表_Table1").Filter = "[开票日期]>='" & since30Days & "'"
            Else
                Tables("支票修改列表_Table1").Filter = ""
            End If
        Else
            If e.Form.Controls("RadioButton1").checked = True Then
                Tables("支票修改列表_Table1").Filter = "[开票日期]>='" & since180Days & "'" & "and [作废]=false"
            ElseIf e.Form.Controls("RadioButton2").checked = True Then
                Tables("支票修改列表_Table1").Filter = "[开票日期]>='" & since30Days & "'" & "and [作废]=false"
            Else
                Tables("支票修改列表_Table1").Filter = " [作废]=false"
            End If
        End If
    End Sub

    Public Sub Click_46af6abd(ByVal e As Foxtable.ControlEventArgs)
        e.Form.Close()
    End Sub

    Public Sub Click_47f0de69(ByVal e As Foxtable.ControlEventArgs)
        ' Checks run in order and the first failure returns. label3 is the payee on the stub and
        ' must also have text.
        If Tables("支票").Rows.Count = 0 Then
            MessageBox.Show("还未增加单据请按<增加>按钮添加", "提示", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Return

        ElseIf e.Form.Controls("ComboBox4").value = Nothing Then
            MessageBox.Show("请选择支票类别,请输入", "温馨提示", MessageBoxButtons.OK, MessageBoxIcon.Information)
            e.Form.Controls("ComboBox4").Select()
            Return

        ElseIf e.Form.Controls("ComboBox3").value = Nothing Then
            MessageBox.Show("收款单位不能为空,请输入", "温馨提示", MessageBoxButtons.OK, MessageBoxIcon.Information)
            e.Form.Controls("ComboBox3").Select()
            Return

        ElseIf e.Form.Controls("ComboBox1").value = Nothing Then
            MessageBox.Show("请选择付款行名称", "温馨提示", MessageBoxButtons.OK, MessageBoxIcon.Information)
            e.Form.Controls("ComboBox1").Select()
            Return

        ElseIf e.Form.Controls("TextBox3").value = Nothing Then
            MessageBox.Show("请输入金额,请输入", "温馨提示", MessageBoxButtons.OK, MessageBoxIcon.Information)
            e.Form.Controls("textbox3").Select()
            Return

        ElseIf e.Form.Controls("ComboBox2").value = Nothing Then
            MessageBox.Show("请选择用途", "温馨提示", MessageBoxButtons.OK, MessageBoxIcon.Information)
            e.Form.Controls("ComboBox2").Select()
            Return

        ElseIf e.Form.Controls("ComboBox5").value = Nothing Then
            MessageBox.Show("请录入支票号码", "温馨提示", MessageBoxButtons.OK, MessageBoxIcon.Information)
            e.Form.Controls("ComboBox5").Select()
            Return
        ElseIf e.Form.Controls("label3").text = Nothing Then
            MessageBox.Show("存根处收款人不能为空请点击左下角添加或者重新选择一次收款人", "温馨提示", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Return
        End If

        Dim payBankCombo As WinForm.ComboBox
        ' The row is saved before the lookups, so it is stored even when no bank or number is
        ' found.
        DataTables("支票").Save()
        MessageBox.Show("数据保存成功", "提示", MessageBoxButtons.OK, MessageBoxIcon.Information)

        payBankCombo = e.Form.Controls("ComboBox1")
        Dim sql As New SQLCommand
        sql.ConnectionName = "data"
        sql.CommandText = "Select 所属行 from {开户行} where 开户行名='" & Replace(payBankCombo.Value, "'", "''") & "'"
        Dim bankName As String, bankNo As String, typeCode As String
        bankName = sql.ExecuteScalar()
        ' If 开户行名 has no match, bankName is Nothing and this lookup finds no 序号.
        sql.CommandText = "select 序号 from {银行列表} where 行名='" & Replace(bankName, "'", "''") & "'"
        bankNo = sql.ExecuteScalar()
        Dim chequeTypeCombo As WinForm.ComboBox
        chequeTypeCombo = e.Form.Controls("ComboBox4")
        ' typeCode is set only for these two cheque types.
        If chequeTypeCombo.Value = "现金支票" Then
            typeCode = "01"
        ElseIf chequeTypeCombo.Value = "转账支票" Then
            typeCode = "02"
        End If

        ' 内码 is the bank's 序号 from 银行列表 followed by the cheque-type code, e.g. 序号 "3" with 转账支票
        ' gives "302". For any other type typeCode stays Nothing and only the 序号 is stored. If no
        ' bank matches, only the type code is stored.
        Tables("支票").Current("内码") = bankNo & typeCode
        DataTables("支票").Save()

        Dim r As Row = Tables("支票").Current
        ' Finds the cheque-number record matching ComboBox5 and copies the issue date and payee
        ' from the current cheque. If none matches, no number record changes.
        Dim rw As DataRow = DataTables("支票号码").Find("[支票号码]='" & e.Form.Controls("ComboBox5").value & "'")
        If rw IsNot Nothing Then
            rw("开具时间") = r("开票日期")
            rw("开具单位") = r("收款人")
            ' Marks the number as used so it is recorded as issued.
            rw("使用否") = True

        End If
        ' Saves every loaded DataTable, which also stores the 支票号码 change above.
        For Each dt As DataTable In Foxtable.GlobalProperties.DataTables

            dt.Save()

        Next

    End Sub

    Public Sub Click_47feee7a(ByVal e As Foxtable.ControlEventArgs)
        ' Asks only when 贷记_pconf has a row whose 内码 is not '88'. Otherwise nothing is deleted and
        ' the event is not cancelled.
        If DataTables("贷记_pconf").Select("[内码]<>'88'").Count > 0 Then
            If MessageBox.Show("确认删除当前格式吗?", "确认?", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes Then
                Tables("贷记格式列表_table1").Current.Delete()
            Else
                ' Answering No cancels the event.
                e.Cancel = True
            End If
        End If
    End Sub

End Module
