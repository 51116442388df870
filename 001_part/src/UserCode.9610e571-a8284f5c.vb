' Event handlers for the Foxtable forms that enter, edit, print and query bank documents: deposit
' slips, cheques, credit vouchers and wire transfers. They open forms only after checking that
' data exists, split amounts into single digits for printed boxes, fill combo lists from the
' "data" connection, and batch-generate cheque numbers. Saving a cheque also builds its internal
' code and marks that cheque number as used. Several handlers act on whatever row is current in a
' shared table, so AddNew or the user's selection must come first. Option Compare Text makes the
' string comparisons below case-insensitive.
Option Compare Text
Imports Foxtable
Partial Public Module UserCode


    Sub Click_9610e571(ByVal e As Foxtable.ControlEventArgs)
        ' The edit form is opened only when at least one deposit slip exists, so it has a current
        ' row to work on.
        If Tables("进账单").Rows.Count > 0 Then
            Forms("进账单修改").Open()
        Else
            MessageBox.Show("系统不存在单据信息,请添加!", "提示信息", MessageBoxButtons.OK, MessageBoxIcon.Information)

        End If
    End Sub

    '进账单录入
    Sub Click_9888b3ff(ByVal e As Foxtable.ControlEventArgs)
        ' AddNew makes the blank row current before the entry form opens, so the form's bound
        ' controls edit that new row.
        Tables("进账单").AddNew
        Forms("进账单录入").Open
    End Sub

    '进账单查询
    Sub DataFormat_99b6f48c(ByVal e As Foxtable.BindingEventArgs)
        ' GetDigit returns the digit at a position and puts the prefix before the highest digit.
        ' Negative positions count decimal places, so -2 is the fen digit.
        e.Value = ChineseFunctions.GetDigit(e.Value, -2, "￥")
    End Sub

    'OnLoad
    Sub AfterLoad_99eb6118(ByVal e As Foxtable.FormEventArgs)
        ' With the title-bar close button disabled, the form can only be closed through its own
        ' controls.
        e.Form.DisableXButton()
    End Sub
    Sub Click_9a17bda5(ByVal e As Foxtable.ControlEventArgs) '恢复当前格式的默认值
        Dim pc As Row = Tables("贷记_pconf").Current
        ' The row whose value is "88" holds the default layout, and Find returns -1 when no such
        ' row exists.
        Dim ix As Integer = Tables("贷记_pconf").Find("88", , , , , True)
        If ix > -1 Then
            Dim dr As Row = Tables("贷记_pconf").Rows(ix)
            ' Every listed column is copied from the default row onto the current format row, so
            ' each name must exist as a column in 贷记_pconf.
            For Each arrcol As String In "高度,宽度,年_X,年_Y,月_X,月_Y,日_X,日_Y,付款人_全称_X,付款人_全称_Y,付款人_账号_X,付款人_账号_Y,付款人_开户行名_X,付款人_开户行名_Y,收款人_全称_X,收款人_全称_Y,收款人_账号_X,收款人_账号_Y,收款人_开户行名_X,收款人_开户行名_Y,金额_X,金额_Y,千万_X,千万_Y,百万_X,百万_Y,十万_X,十万_Y,万位_X,万位_Y,千位_X,千位_Y,百位_X,百位_Y,十位_X,十位_Y,个位_X,个位_Y,角位_X,角位_Y,分位_X,分位_Y,L年_X,L年_Y,L月_X,L月_Y,L日_X,L日_Y,偏移_左,偏移_上,L付款人_X,L付款人_Y,L付款人账号_X,L付款人账号_Y,L付款人开户行_X,L付款人开户行_Y,L金额_X,L金额_Y,L收款人账号_X,L收款人账号_Y,L收款人_X,L收款人_Y,L收款人开户行_X,L收款人开户行_Y,L用途_X,L用途_Y,用途_X,用途_Y,密码_X,密码_Y".Split(",")
                pc(arrcol) = dr(arrcol)
            Next
            MessageBox.Show("已经将当前的格式恢复成默认值")
        Else
            MessageBox.Show("未找到参数,请在稍后的默认窗口输入默认值")
            ' When no default row exists, the defaults form is opened so the user can create one.
            Forms("贷记默认参数").Open()
        End If
    End Sub

    Sub Click_9aa4526b(ByVal e As Foxtable.ControlEventArgs)
        e.Form.Controls("CheckBox1").checked=false

    End Sub

    Sub Click_9abfe126(ByVal e As Foxtable.ControlEventArgs)
        ' In VB, Dim x(3) creates four elements (0 to 3), one per required control.
        Dim ctlNames(3) As String
        Dim fieldLabels(3) As String
        Dim res As Integer

        ctlNames(0) = "ComboBox1"
        fieldLabels(0) = "所属行"
        ctlNames(1) = "ComboBox2"
        fieldLabels(1) = "支票类型"
        ctlNames(2) = "TextBox1"
        fieldLabels(2) = "起始编号"
        ctlNames(3) = "TextBox2"
        fieldLabels(3) = "终止编号"
        For n As Integer = 0 To ctlNames.Length - 1
            ' Controls are checked in array order, and the first one with no value gets focus and
            ' ends the handler.
            If e.Form.Controls(ctlNames(n)).value Is Nothing Then
                MessageBox.Show(fieldLabels(n) & "不能为空,请检查")
                e.Form.Controls(ctlNames(n)).Select
              return
            End If
        Next
        Dim cbo1 As WinForm.ComboBox = e.Form.Controls("ComboBox1")
        Dim cbo2 As WinForm.ComboBox = e.Form.Controls("ComboBox2")
        Dim cbo3 As WinForm.ComboBox = e.Form.Controls("ComboBox3")
        Dim txts As WinForm.TextBox = e.Form.Controls("TextBox1")
        Dim txte As WinForm.TextBox = e.Form.Controls("TextBox2")

        ' The count is end minus start, and the loop runs res+1 times, so both ends are included.
        ' For example, start 0010 and end 0013 give res 3 and four rows, 0010 to 0013. If the end
        ' is smaller than the start, no rows are added.
        res=val(txte.value)-val(txts.value)
        dim chequeNo as String = CStr((txts.value))
        for j as integer=1 to res+1
            tables("支票号码维护_table1").addnew
            ' AddNew has just made the new row current, so cr is that row.
            dim cr as Row=Tables("支票号码维护_table1").Current
            cr.Item("所属行")=cbo3.value
            cr.Item("开户行账号")=cbo1.value
            cr.Item("支票类型")=cbo2.value
            cr.Item("添加时间")=Date.Today
            ' The number is left-padded with zeros to the width of the start text. For example,
            ' "11" padded to width 4 becomes "0011".
            cr.Item("支票号码")=chequeNo.padleft(len(txts.value),"0")
            ' CDbl then CStr drops leading zeros, which is why the padding above is reapplied on
            ' each row.
            chequeNo=cstr(cdbl(chequeNo)+1)
        next
        MessageBox.Show("批量增加完成,稍后请保存数据!")
        e.Form.Close
    End Sub


    Sub Click_9af995fd(ByVal e As Foxtable.ControlEventArgs)
        ' The edit form opens only if at least one format exists besides the reserved codes '88'
        ' and '77'.
        If DataTables("电汇_pconf").Select("[内码]<>'88' and [内码]<>'77'").Count>0 then
           forms("电汇修改格式").Open

        End If
    End Sub

    '大写金额
    Sub ValueChanged_9b260bc5(ByVal e As Foxtable.ControlEventArgs)
        ' On every change, the amount is written into textbox7 as uppercase Chinese money text.
        e.Form.Controls("textbox7").text=CUMoney(e.Sender.Value)
    end Sub


    Sub Validating_9b260bc5(ByVal e As Foxtable.ControlEventArgs)
        ' Setting e.Cancel keeps focus in the control until the amount is between 0 and just under
        ' 999999999.
        If e.Sender.Value >= 999999999 Then

            MessageBox.Show("支票金额过大请重新输入!", "提示信息", MessageBoxButtons.OK, MessageBoxIcon.Information)
            e.Cancel = True
        ElseIf e.Sender.Value < 0 Then
            MessageBox.Show("金额不能为负数")
            e.Cancel = True

        End If
    End Sub
    Sub MouseLeave_9b260bc5(ByVal e As Foxtable.ControlEventArgs)
        ' The input box is hidden and the uppercase text box is shown. Click_a0cf963c does the
        ' reverse: it hides the clicked control and shows and selects TextBox3.
        e.Sender.Visible = False
        e.Form.controls("TextBox7").Visible=True

    end Sub

    '打印贷记凭证
    Sub Click_9c58389f(ByVal e As Foxtable.ControlEventArgs)
        If Tables("贷记凭证").Rows.Count > 0 Then
            ' Any RowState other than Unchanged means there are unsaved edits, so printing is
            ' refused until the row is saved.
            if Tables("贷记凭证").Current.DataRow.RowState <> Foxtable.DataRowState.Unchanged then
                messagebox.show("请保存单据后再执行打印操作","提示信息",messageboxbuttons.OK)
            Else
            Forms("贷记凭证打印").Open()

            end if
        Else
            messagebox.show("请增加单据后再保存!","提示信息",messageboxbuttons.OK)
        End If
    End Sub


    '汇款人行名
    Sub Enter_9cd5993f(ByVal e As Foxtable.ControlEventArgs)
        dim sq as new SQLCommand
        sq.ConnectionName = "data"
        ' The list is queried again each time the control gains focus, so newly added banks appear
        ' without reopening the form. DISTINCT removes repeated names.
        sq.CommandText = "SELECT DISTINCT 开户行名 From {开户行}"
        Dim dt As Foxtable.DataTable = sq.ExecuteReader
        e.Sender.ComboList = dt.GetComboListString("开户行名")

    End Sub

    '支票查询
    Sub Click_9cdbcb52(ByVal e As Foxtable.ControlEventArgs)
        ' The checks run in a fixed order, and the first empty field gets focus and stops the
        ' save. The label3 check gives no focus.
        If Tables("支票").Rows.Count = 0 Then
            MessageBox.Show("还未增加单据请按<增加>按钮添加", "提示", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Return
         End If
        If e.Form.Controls("ComboBox4").value=Nothing Then
            MessageBox.Show("请选择支票类别,请输入","温馨提示",messageBoxButtons.OK,messageBoxIcon.Information)
            e.Form.Controls("ComboBox4").Select
            return
        elseif e.Form.Controls("ComboBox3").value=Nothing
            MessageBox.Show("收款单位不能为空,请输入","温馨提示",messageBoxButtons.OK,messageBoxIcon.Information)
            e.Form.Controls("ComboBox3").Select
            return
        elseif e.Form.Controls("ComboBox1").value=Nothing
            MessageBox.Show("请选择付款行名称","温馨提示",messageBoxButtons.OK,messageBoxIcon.Information)
            e.Form.Controls("ComboBox1").Select
            return
        ElseIf e.Form.Controls("TextBox3").value=Nothing
            MessageBox.Show("请输入金额,请输入","温馨提示",messageBoxButtons.OK,messageBoxIcon.Information)
            e.Form.Controls("textbox3").Select
            return
        elseif e.Form.Controls("ComboBox2").value=Nothing
            MessageBox.Show("请选择用途","温馨提示",messageBoxButtons.OK,messageBoxIcon.Information)
            e.Form.Controls("ComboBox2").Select
            return
        ElseIf e.Form.Controls("ComboBox5").value=Nothing
            MessageBox.Show("请录入支票号码","温馨提示",messageBoxButtons.OK,messageBoxIcon.Information)
            e.Form.Controls("ComboBox5").Select
            return
        elseif e.Form.Controls("label3").text=Nothing
            MessageBox.Show("存根处收款人不能为空请点击左下角添加或者重新选择一次收款人","温馨提示",messageBoxButtons.OK,messageBoxIcon.Information)
            return

        End If
        ' The row is saved first, then its 内码 is computed and it is saved again.
        DataTables("支票").Save
        MessageBox.Show("数据保存成功", "提示", MessageBoxButtons.OK, MessageBoxIcon.Information)
        dim cbo1 as WinForm.ComboBox=e.Form.Controls("ComboBox1")
        Dim sq As SQLCommand = New SQLCommand
        sq.ConnectionName = "data"
        ' Two lookups build the code: the bank name gives 所属行, which then gives 序号 from 银行列表.
        sq.CommandText = "Select 所属行 from {开户行} where 开户行名=?"
        sq.Parameters.Add("@开户行名", cbo1.Value)
        Dim kehang As String=sq.ExecuteScalar
        sq = New SQLCommand
        sq.ConnectionName = "data"
        sq.CommandText = "select 序号 from {银行列表} where 行名=?"
        sq.Parameters.Add("@行名", kehang)
        dim code As String=sq.ExecuteScalar
        dim cboType as WinForm.ComboBox=e.Form.controls("ComboBox4")
        Dim codejihe As String
        ' 内码 is the bank 序号 followed by "01" for a cash cheque or "02" for a transfer cheque. For
        ' example, 序号 "3" with a transfer cheque gives "302". Any other type leaves codejihe
        ' Nothing, so 内码 is just the 序号.
        if cboType.Value="现金支票" then
            codejihe = "01"
        Elseif cboType.value="转账支票"
            codejihe="02"
        End If
        tables("支票").Current.Item("内码")= code & codejihe
        DataTables("支票").Save
        Dim cr As Row = Tables("支票").Current
        ' Single quotes in the cheque number are doubled so the filter string stays valid. When
        ' the number is found, it is marked as used with the issue date and payee.
        Dim dr As Foxtable.DataRow = DataTables("支票号码").Find("[支票号码]='" & CStr(e.Form.Controls("ComboBox5").value).Replace("'", "''") & "'", , )
        If dr IsNot Nothing Then
            dr("开具时间") = cr.Item("开票日期")
            dr("开具单位") = cr.Item("收款人")
            dr("使用否")=true
        End If
        ' Every table is saved so the change to 支票号码 is stored along with the cheque.
        For Each Dt As Foxtable.DataTable In DataTables
            dt.Save
        Next
    End Sub
    '汇款日期转换
    Sub DataFormat_9e8dda73(ByVal e As Foxtable.BindingEventArgs)
        ' Only the year of the date is displayed.
        If e.Value IsNot Nothing Then e.Value = e.Value.Year
    End Sub

    '收款行名
    Sub Enter_9ec44963(ByVal e As Foxtable.ControlEventArgs)
        dim sq as new SQLCommand
        sq.ConnectionName = "data"
        sq.CommandText = "SELECT DISTINCT 单位名称 From {客户资料}"
        Dim dt As Foxtable.DataTable = sq.ExecuteReader
        e.Sender.ComboList = dt.GetComboListString("单位名称")

    End Sub

    '进账单实收金额
    Sub DataFormat_9fc6f690(ByVal e As Foxtable.BindingEventArgs)
        ' Position 5 counts integer places from the units digit, so this shows the ten-thousands
        ' digit.
        e.Value = ChineseFunctions.GetDigit(e.Value, 5, "￥")
    end sub

    '进账单科目
    Sub DataFormat_a02fba04(ByVal e As Foxtable.BindingEventArgs)
        ' Position 3 shows the hundreds digit.
        e.Value = ChineseFunctions.GetDigit(e.Value, 3, "￥")

    End Sub

    '进账单查询课目排序
    Sub Click_a06b8b84(ByVal e As Foxtable.ControlEventArgs)
        ' Rows are sorted by issue date, newest first.
        Tables("进账单修改列表_table1").Sort="开票日期 DESC"
    End Sub

    Sub CheckedChanged_a0953938(ByVal e As Foxtable.ControlEventArgs)
        If e.Sender.Checked = True Then
            Dim Todaydate As Date = Date.Today
            Dim lastdate As Date
            lastdate = Todaydate.AddDays(-180)
            ' Only slips from the last 180 days are shown, counted back from today.
            Tables("进账单修改列表_table1").Filter = "[开票日期]>=#" & lastdate & "#"
            Tables("进账单修改列表_table1").AutoSizeCols(2)
        End If
    End Sub


    Sub Click_a0cf963c(ByVal e As Foxtable.ControlEventArgs)

        e.Sender.Visible = False
        e.Form.Controls("TextBox3").Visible= True
        e.Form.Controls("TextBox3").Select
    End Sub

    'Form_OnLoad事件OnLoad事件
    Sub AfterLoad_a0d6a2c3(ByVal e As Foxtable.FormEventArgs)
        e.Form.DisableXButton()

    End Sub

    '快捷键修改系统默认设置
    Sub KeyDown_a0d6a2c3(ByVal e As Foxtable.ControlKeyEventArgs)
        ' Alt+F12 opens the system defaults form after a warning.
        If e.Alt = True AndAlso e.KeyCode = Keys.F12 Then
            MessageBox.Show("修改此参数一定要慎重!", "注意", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Forms("设置默认参数").Open()
        End If
    End Sub
    '汇款人账号
    Sub SelectedIndexChanged_a0e904be(ByVal e As Foxtable.ControlEventArgs)
        Dim cbo As WinForm.ComboBox=e.Form.Controls("汇款人行名")
        dim sq as new SQLCommand
        sq.ConnectionName = "data"
        dim cr as Row=Tables("电汇单").current
            sq.CommandText = "SELECT 银行账号  From {开户行} where 开户行名 =?"
            sq.Parameters.Add("@开户行名", cbo.Value)
        ' ExecuteScalar returns the first account found for the selected bank name, and it is
        ' written into the current wire-transfer row.
        cr.Item("汇款人_账号")=sq.ExecuteScalar()
    End Sub

    '开户行名
    Sub Enter_a0e904be(ByVal e As Foxtable.ControlEventArgs)
        dim sq as New SQLCommand
        sq.ConnectionName = "data"
        sq.CommandText = "SELECT DISTINCT 开户行名 From {开户行}"
        Dim dt As Foxtable.DataTable = sq.ExecuteReader
        e.Sender.ComboList = dt.GetComboListString("开户行名")
    End Sub


    Sub DataFormat_a0fe934a(ByVal e As Foxtable.BindingEventArgs)
        ' Position -2 shows the fen digit.
        e.Value = ChineseFunctions.GetDigit(e.Value, -2, "￥")
    End Sub
    Sub Click_a1589d31(ByVal e As Foxtable.ControlEventArgs)
        Forms("开户行列表").Open()
    End Sub

    Sub DataFormat_a2f7f81a(ByVal e As Foxtable.BindingEventArgs)
        ' Position -1 shows the jiao digit.
        e.Value = ChineseFunctions.GetDigit(e.Value, -1, "￥")
    End Sub

    Sub CheckedChanged_a45a4752(ByVal e As Foxtable.ControlEventArgs)
        If e.Sender.checked=true
            ' When checked, only unused cheque numbers are listed. Unchecking clears the filter.
            Tables("支票号码维护_table1").Filter ="使用否=false"
        Else
            Tables("支票号码维护_table1").Filter =""
        End if
        Tables("支票号码维护_table1").AutoSizeCols(2)

    End Sub

    Sub Click_a4d8336f(ByVal e As Foxtable.ControlEventArgs)
        ' Deletion is offered only if some format other than '8888' exists. The current row of the
        ' format list is deleted after a Yes answer.
        If DataTables("支票_pconf").Select("[内码]<>'8888'").Count>0 then
            if MessageBox.Show("确认删除当前格式吗?", "确认?", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes Then
                Tables("格式列表_table1").Current.Delete()
            Else

            end if
        End If
    End Sub
'贷记格式修好
Sub Click_a509c4b9(ByVal e As Foxtable.ControlEventArgs)
        If DataTables("贷记_pconf").Select("[内码]<>'88'").Count>0 then
            ' A format row must be selected before the edit form opens.
            If Tables("贷记格式列表_table1").Current is nothing
                MessageBox.Show("请选择要修改的行!")
                return
            End If

        forms("贷记格式修改").Open

        End If
    End Sub
    '贷记支票查询
    Sub CheckedChanged_a589b616(ByVal e As Foxtable.ControlEventArgs)
        If e.Sender.Checked=True Then
             Dim Todaydate As Date = Date.Today
            Dim lastdate As Date
            lastdate = Todaydate.AddDays(-30)

            Dim sq As new SQLCommand()
            sq.ConnectionName = "data"
            sq.CommandText = "select 列值 from {系统设置} where 列名='显示作废单据'"
            ' The 显示作废单据 setting decides whether voided cheques are shown. "是" shows them, "否"
            ' hides them, and any other value leaves the filter unchanged.
            dim showVoided as String=sq.ExecuteScalar()

            if showVoided="是" then
                Tables("支票修改列表_table1").Filter = "[开票日期]>=#" & lastdate & "#"

            elseif showVoided="否" then
                ' Both branches limit the list to the last 30 days; this one also excludes voided
                ' cheques.
                Tables("支票修改列表_table1").Filter = "[开票日期]>=#" & lastdate & "# and [作废]=false"

            end if
        End If
    End Sub
    '支票查询金额转换中文
    Sub DataFormat_a5e0c7f8(ByVal e As Foxtable.BindingEventArgs)
        ' Position 2 shows the tens digit.
        e.Value = ChineseFunctions.GetDigit(e.Value, 2, "￥")
    End Sub

    '贷记凭证查询发票排序
    Sub Click_a8284f5c(ByVal e As Foxtable.ControlEventArgs)
        ' Rows are sorted by issue date, oldest first.
        Tables("贷记凭证修改列表_table1").Sort="开票日期"
    End Sub

End Module
