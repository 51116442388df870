' Event handlers for a Foxtable bank-slip application: they validate, format and filter transfer,
' credit, cheque and deposit slips and their print-format settings. Handlers share state through
' Foxtable tables and their current rows. One button positions or adds a row in a *_pconf table, a
' format form then writes into that current row, and close buttons reject unsaved edits on the
' current row. Option Compare Text makes every string comparison here ignore case, including the
' duplicate 内码 check. Combo lists are refilled from the database each time their control is
' entered, so they reflect the data as it is at that moment.
Option Compare Text

Imports Foxtable
Imports Foxtable.GlobalProperties

Partial Public Module UserCode

    ''' <summary>
    ''' Saves a transfer print format keyed by the selected bank's 序号. It writes into whatever row
    ''' of 电汇_pconf is current, so the caller must have made the target row current beforehand, as
    ''' Click_b7f03a14 does with AddNew for 进账_pconf.
    ''' </summary>
    Public Sub Click_a87f8b51(ByVal e As Foxtable.ControlEventArgs)
        Dim comBox As Foxtable.WinForm.ComboBox = CType(e.Form.Controls("ComboBox2"), Foxtable.WinForm.ComboBox)

        Dim sql As Foxtable.SQLCommand = New Foxtable.SQLCommand()
        sql.ConnectionName = "data"                           '连接名称
        sql.CommandText = "select 序号 from {银行列表} where 行名='" & Replace(CStr(comBox.Value), "'", "''") & "'"

        ' The bank's 序号 becomes the format's 内码, which links a slip to its print format.
        Dim neibian As String = sql.ExecuteScalar()
        If comBox.Value Is Nothing Then
            MessageBox.Show("请选择所属行名!", "提示")
            Exit Sub
        End If

        Dim newRow As Foxtable.Row = Tables("电汇_pconf").Current


        Dim buff As String = "汇入行名_X,附加信息_X,附加信息_Y,亿位_Y,千万_Y,百万_Y,类型_PT_X,类型_PT_Y,十万_Y,万位_Y,千位_Y,百位_Y,十位_Y,个位_Y,角位_Y,分位_Y,亿位_X,千万_X,百万_X,十万_X,万位_X,千位_X,百位_X,十位_X,个位_X,角位_X,分位_X,密码_Y,金额大写_Y,汇入行名_Y,汇入市_Y,汇入省_Y,收款账号_Y,收款人_Y,汇出行名_Y,汇款市_Y,汇款省_Y,汇款账号_Y,汇款人_Y,日_Y,月_Y,密码_X,金额大写_X,汇入市_X,汇入省_X,收款账号_X,收款人_X,汇出行名_X,汇款市_X,汇款省_X,汇款账号_X,汇款人_X,日_X,月_X,年_Y,年_X,类型_JJ_X,类型_JJ_Y,宽度,长度"

        Dim fieldNames() As String = buff.Split(",")

        ' Every coordinate and size control listed in buff must hold a value. The first empty one
        ' gets focus and the save stops there.
        For i As Integer = 0 To fieldNames.Length - 1
            If e.Form.Controls(fieldNames(i)).value Is Nothing Then
                MessageBox.Show(fieldNames(i) & "不能为空,请检查")
                e.Form.Controls(fieldNames(i)).Select()
                Exit Sub
            End If
        Next


        '数据重复检查一下
        For Each cfgRow As Foxtable.Row In Tables("电汇_pconf").Rows
            ' Scans every row, and the comparison ignores case under Option Compare Text. A match
            ' blocks the save, so each bank gets at most one transfer format.
            If neibian = cfgRow("内码") Then
                MessageBox.Show("当前格式编号已经存在,不能重复添加,请修改!")
                Exit Sub
            End If
        Next

        newRow("内码") = neibian
        ' The format name is the bank name plus "-电汇单". For a bank named X it becomes "X-电汇单".
        newRow("格式名称") = comBox.Value & "-电汇单"
        DataTables("电汇_pconf").Save()
        MessageBox.Show("保存成功")
        e.Form.Close()

    End Sub

    Public Sub Click_a8cebec9(ByVal e As Foxtable.ControlEventArgs)
        ' With no customer rows the handler does nothing and the form stays open.
        If Tables("客户资料").Rows.Count > 0 Then
            If Tables("客户资料").Current.DataRow.RowState <> Foxtable.DataRowState.Unchanged Then
                ' Answering Yes rejects the current customer row's edits before closing. Answering
                ' No leaves the form open with the edits kept.
                If MessageBox.Show("当前客户信息未保存确认退出?", "退出提示", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = System.Windows.Forms.DialogResult.Yes Then
                    Tables("客户资料").Current.Reject()
                    e.Form.Close()
                Else

                End If
            Else
                e.Form.Close()
            End If
        End If
    End Sub
    Public Sub Click_a9224bd6(ByVal e As Foxtable.ControlEventArgs)
        If Tables("贷记凭证").Rows.Count > 0 Then
            If Tables("贷记凭证").Current.DataRow.RowState <> Foxtable.DataRowState.Unchanged Then
                ' Answering No discards the slip's unsaved edits (a new slip is dropped). Answering
                ' Yes keeps the form open so the user can save.
                If MessageBox.Show("当前单据已经修改过,是否保存当前单据?", "提示", MessageBoxButtons.YesNo, MessageBoxIcon.Information) = System.Windows.Forms.DialogResult.No Then
                    Tables("贷记凭证").Current.Reject()
                    e.Form.Close()
                Else
                    MessageBox.Show("请点击<保存>按钮保存", "提示", MessageBoxButtons.OK, MessageBoxIcon.Information)
                End If
            Else
                e.Form.Close()
            End If
        Else
            ' An empty voucher table closes the form without any prompt.
            e.Form.Close()
        End If
    End Sub

    Public Sub CheckedChanged_a96cdf59(ByVal e As Foxtable.ControlEventArgs)
        If e.Sender.Checked = True Then
            ' An empty filter shows all rows of the deposit list again.
            Tables("进账单修改列表_table1").Filter = ""
            Tables("进账单修改列表_table1").AutoSizeCols(2)

        End If
    End Sub

    Public Sub Enter_aa3a1e3e(ByVal e As Foxtable.ControlEventArgs)
        Dim sql As Foxtable.SQLCommand = New Foxtable.SQLCommand()
        sql.ConnectionName = "data"                           '连接名称
        ' DISTINCT keeps each unit name once in the payee drop-down, even when several customer
        ' rows share it.
        sql.CommandText = "SELECT DISTINCT 单位名称 From {客户资料}"
        Dim dt As Foxtable.DataTable = sql.ExecuteReader
        e.Sender.ComboList = dt.GetComboListString("单位名称", "", "")
    End Sub
    ''' <summary>
    ''' Rejects a payee name with no matching 客户资料 row and sends focus back to the field. An empty
    ''' name skips the check.
    ''' </summary>
    Public Sub Validating_aa3a1e3e(ByVal e As Foxtable.ControlEventArgs)
        Dim danweiName As String
        danweiName = e.Form.Controls("收款人全称").value
        If danweiName <> "" Then '单位名称不能为空

            ' Single quotes are doubled so a name containing ' still forms a valid filter
            ' expression.
            Dim dr = DataTables("客户资料").Find("单位名称 = '" & Replace(danweiName, "'", "''") & "'", "", 0)
            If dr Is Nothing Then
                MessageBox.Show("您输入的客户名称在系统中不存在,请点击右边的<...>按钮添加单位后再选择此单位!", "提示信息:输入的单位不存在", MessageBoxButtons.OK, MessageBoxIcon.Information)
                e.Form.Controls("收款人全称").Select()
                Exit Sub
            End If
        End If
    End Sub

    Public Sub Click_ab6dc507(ByVal e As Foxtable.ControlEventArgs)
        Forms("进账格式列表").Open(Integer.MaxValue, Integer.MaxValue)
    End Sub

    Public Sub DataFormat_ad47b8ea(ByVal e As Foxtable.BindingEventArgs)
        Dim currentRow As Foxtable.Row
        currentRow = Tables("支票").Current


        ' On Chinese cheques, days 1 to 10, 20 and 30 are written with a leading 零, so day 20 becomes
        ' "零" followed by the uppercase form of 20. Every other day is converted as it is.
        If currentRow("开票日期").day < 10 OrElse currentRow("开票日期").day = "10" OrElse currentRow("开票日期").day = "20" Then
            ' For example, day 5 gives "零" followed by CCNumber(5), while day 15 is converted
            ' without the prefix.
            e.Value = "零" & ChineseFunctions.CCNumber(currentRow("开票日期").day)
        Else
            If currentRow("开票日期").day = "30" Then
                e.Value = "零" & ChineseFunctions.CCNumber(currentRow("开票日期").day)
            Else
                e.Value = ChineseFunctions.CCNumber(currentRow("开票日期").day)
            End If

            Exit Sub
        End If
    End Sub

    Public Sub Click_ada71f58(ByVal e As Foxtable.ControlEventArgs)
        ' Deletes only after a Yes answer. No leaves the current transfer slip untouched.
        If MessageBox.Show("是否删除当前单据?", "提示", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = System.Windows.Forms.DialogResult.Yes Then
            Tables("电汇单").Current.Delete()
        Else

            Exit Sub
        End If
    End Sub

    ''' <summary>
    ''' When the amount box loses focus it is hidden and replaced by the 金额大写 control. That control
    ''' shows the same amount converted by CUMoney into the uppercase Chinese money form.
    ''' </summary>
    Public Sub Leave_adb0f676(ByVal e As Foxtable.ControlEventArgs)
        e.Sender.Visible = False
        e.Form.Controls("金额大写").value = ChineseFunctions.CUMoney(e.Sender.value)
        e.Form.Controls("金额大写").Visible = True
    End Sub

    Public Sub Validating_adb0f676(ByVal e As Foxtable.ControlEventArgs)
        ' Accepted range is 0 up to but not including 99999999. An input of 99999999 is refused,
        ' while 99999998.99 passes. Setting e.Cancel keeps focus in the box so the value can be
        ' corrected.
        If e.Sender.Value >= 99999999 Then
            MessageBox.Show("金额过大请重新输入!", "提示信息", MessageBoxButtons.OK, MessageBoxIcon.Information)
            e.Cancel = True
        ElseIf e.Sender.Value < 0 Then
            MessageBox.Show("金额不能为负数")
            e.Cancel = True
            Exit Sub
        End If
    End Sub

    Public Sub DataFormat_ae053a28(ByVal e As Foxtable.BindingEventArgs)
        ' GetDigit is applied to the bound value with position argument 3 and the ￥ character.
        ' Other DataFormat handlers use the same call with 4, 8 and -2.
        e.Value = ChineseFunctions.GetDigit(e.Value, 3, "￥"c)
    End Sub

    Public Sub Click_ae0ff51d(ByVal e As Foxtable.ControlEventArgs)
        e.Form.Controls("CheckBox2").checked = False
    End Sub

    Public Sub DataFormat_ae538902(ByVal e As Foxtable.BindingEventArgs)
        ' When the cheque table is empty the value is left as it is. A cheque with no 开票日期 shows
        ' blank rather than a year.
        If Tables("支票").Rows.Count > 0 Then

            If Tables("支票").Current.IsNull("开票日期") Then
                e.Value = Nothing
            Else
                e.Value = e.Value.year
            End If
        End If
    End Sub

    Public Sub DataFormat_b0049cf6(ByVal e As Foxtable.BindingEventArgs)
        ' Pads to two digits, so day 5 shows as "05". The month handler below works the same way.
        If e.Value IsNot Nothing Then e.Value = Format(e.Value.Day, "00")
    End Sub

    Public Sub Click_b06a3c51(ByVal e As Foxtable.ControlEventArgs)
        Tables("贷记凭证修改列表_table1").Sort = "收款人开户行"
    End Sub

    Public Sub DataFormat_b0ec600d(ByVal e As Foxtable.BindingEventArgs)
        If e.Value IsNot Nothing Then e.Value = e.Value.year
    End Sub

    Public Sub DataFormat_b0f0914c(ByVal e As Foxtable.BindingEventArgs)
        If e.Value IsNot Nothing Then e.Value = Format(e.Value.month, "00")
    End Sub

    Public Sub Click_b1b390e3(ByVal e As Foxtable.ControlEventArgs)
        e.Form.Close()
    End Sub

    ''' <summary>
    ''' Extends the form title with registration text. When Vars "reg" is False the title gets the
    ''' text held in "zcts". Otherwise it names the licensed unit, read from the 系统设置 row whose 列名
    ''' is 单位名称.
    ''' </summary>
    Public Sub AfterLoad_b1de69fd(ByVal e As Foxtable.FormEventArgs)
        Dim dr As Foxtable.DataRow
        Dim title As String

        dr = DataTables("系统设置").Find("列名 = '单位名称'", "", 0)
        title = e.Form.Text

        If GlobalProperties.Vars.Var("reg") = False Then
            e.Form.Text = title & "----------------" & GlobalProperties.Vars.Var("zcts")
        Else
            e.Form.Text = title & "---------------本软件授权给:" & dr("列值") & "使用!"
        End If
    End Sub

    Public Sub DataFormat_b284df0e(ByVal e As Foxtable.BindingEventArgs)
        e.Value = ChineseFunctions.GetDigit(e.Value, 3, "￥"c)
    End Sub

    Public Sub DataFormat_b2acab66(ByVal e As Foxtable.BindingEventArgs)
        e.Value = ChineseFunctions.GetDigit(e.Value, -2, "￥"c)
    End Sub

    Public Sub Click_b34ed281(ByVal e As Foxtable.ControlEventArgs)
        ' Unlike the voucher close button, this one does not check for an empty table before
        ' reading the current row's state.
        If Tables("电汇单").Current.DataRow.RowState <> Foxtable.DataRowState.Unchanged Then

            If MessageBox.Show("当前单据已经修改过,是否保存当前单据?", "提示", MessageBoxButtons.YesNo, MessageBoxIcon.Information) = System.Windows.Forms.DialogResult.No Then
                Tables("电汇单").Current.Reject()
            Else
                ' Choosing Yes exits here so the form stays open for a manual save. Choosing No
                ' rejects the edits and falls through to close.
                MessageBox.Show("请点击<保存>按钮保存", "提示", MessageBoxButtons.OK, MessageBoxIcon.Information)
                Exit Sub
            End If
        End If
        e.Form.Close()
    End Sub

    Public Sub Click_b3ae5c36(ByVal e As Foxtable.ControlEventArgs)
        Forms("客户列表").Open(Integer.MaxValue, Integer.MaxValue)
    End Sub

    Public Sub Click_b4937c3e(ByVal e As Foxtable.ControlEventArgs)
        Tables("进账单修改列表_table1").Sort = "收款人_开户行"
    End Sub

    Public Sub DataFormat_b66f56a2(ByVal e As Foxtable.BindingEventArgs)
        ' A zero amount is left unchanged. Any other amount gets a ￥ prefix, so 1200 shows as
        ' "￥1200".
        If e.Value <> 0 Then
            e.Value = "￥" & e.Value
        End If
    End Sub

    Public Sub SelectedIndexChanged_b683096c(ByVal e As Foxtable.ControlEventArgs)
        Dim custRow As Foxtable.Row
        custRow = Tables("客户资料").Current
        ' Clears the city whenever the province changes, so a city from the previous province does
        ' not stay on the customer.
        custRow("市") = Nothing
    End Sub

    Public Sub Enter_b683096c(ByVal e As Foxtable.ControlEventArgs)
        Dim sql As Foxtable.SQLCommand = New Foxtable.SQLCommand()
        sql.ConnectionName = "data"                           '连接名称
        sql.CommandText = "SELECT DISTINCT 省 From {行政区划}"
        Dim dt As Foxtable.DataTable = sql.ExecuteReader
        e.Sender.ComboList = dt.GetComboListString("省", "", "")

    End Sub

    Public Sub DataFormat_b6f7ec80(ByVal e As Foxtable.BindingEventArgs)
        e.Value = ChineseFunctions.GetDigit(e.Value, 8, "￥"c)
    End Sub

    Public Sub DataFormat_b744c4b2(ByVal e As Foxtable.BindingEventArgs)
        e.Value = ChineseFunctions.GetDigit(e.Value, 4, "￥"c)
    End Sub

    ''' <summary>
    ''' Filters the deposit list by the chosen bank plus a date window from the radio buttons.
    ''' RadioButton1 keeps the last 180 days, RadioButton2 the last 30 days and RadioButton3 applies
    ''' no date limit. If none is checked, the filter is left unchanged.
    ''' </summary>
    Public Sub SelectedIndexChanged_b751ee71(ByVal e As Foxtable.ControlEventArgs)
        Dim rb1 As Foxtable.WinForm.RadioButton = e.Form.Controls("RadioButton1")
        Dim rb2 As Foxtable.WinForm.RadioButton = e.Form.Controls("RadioButton2")
        Dim rb3 As Foxtable.WinForm.RadioButton = e.Form.Controls("RadioButton3")
        Dim tb As Foxtable.Table
        Dim Date1 As Date = Date.Today
        Dim Date2 As Date = Date1.AddDays(-30)
        Dim Date3 As Date = Date1.AddDays(-180)
        tb = Tables("进账单修改列表_Table1")
        Dim cb As Foxtable.WinForm.ComboBox = e.Form.Controls("ComboBox1")
        If rb1.Checked = True Then
            ' The dates are turned into text with the current culture's date format and placed
            ' inside quotes in the filter.
            tb.Filter = "[收款人_开户行]='" & cb.Value & "' and [开票日期]>='" & Date3 & "'"
        ElseIf rb2.Checked = True Then
            tb.Filter = "[收款人_开户行]='" & cb.Value & "' and [开票日期]>='" & Date2 & "'"
        ElseIf rb3.Checked = True Then
            tb.Filter = "[收款人_开户行]='" & cb.Value & "'"
        End If
    End Sub

    Public Sub Enter_b751ee71(ByVal e As Foxtable.ControlEventArgs)
        Dim sql As Foxtable.SQLCommand = New Foxtable.SQLCommand()
        sql.ConnectionName = "data"                           '连接名称
        sql.CommandText = "SELECT DISTINCT 开户行名 From {开户行}"
        Dim dt As Foxtable.DataTable = sql.ExecuteReader
        e.Sender.ComboList = dt.GetComboListString("开户行名", "", "")

    End Sub

    ''' <summary>
    ''' Opens the transfer list on the last 30 days and maximizes the window. Because the sort is 编号
    ''' desc, the highest numbers appear first.
    ''' </summary>
    Public Sub AfterLoad_b764edd8(ByVal e As Foxtable.FormEventArgs)
        Dim Date1 As Date = Date.Today.AddDays(-30)

        Tables("电汇单修改列表_table1").Filter = "开票日期>=#" & Date1 & "#"

        If Forms("电汇单修改列表").Opened Then

            ' The counts use DataTable.Compute, which runs on the loaded data rather than the
            ' filtered view, so the total includes rows older than 30 days. The 30-day and 180-day
            ' figures apply their own date conditions inside Compute.
            e.Form.Controls("Label4").text = "总开具数:" & Tables("电汇单修改列表_table1").DataTable.Compute("Count(编号)") & "张           " & _
                                                   "近一个月开票:" & Tables("电汇单修改列表_table1").DataTable.Compute("Count(编号)", "[开票日期]>= #" & Date1 & "#") & "张     " & _
                                                    "近半年开票:" & Tables("电汇单修改列表_table1").DataTable.Compute("Count(编号)", "[开票日期]>= #" & Date.Today.AddDays(-180) & "#") & "张            " & "客户数量:" & Tables("客户资料").DataTable.Compute("Count(序号)") & "个"
        End If

        Tables("电汇单修改列表_table1").Sort = "编号 desc"

        Tables("电汇单修改列表_table1").AutoSizeCols(2)

        e.Form.BaseForm.WindowState = FormWindowState.Maximized
    End Sub

    ''' <summary>
    ''' Same bank and date-window filter as the deposit list, but applied to the transfer list and
    ''' keyed on 汇款人_行名.
    ''' </summary>
    Public Sub SelectedIndexChanged_b76e3494(ByVal e As Foxtable.ControlEventArgs)
        Dim rb1 As Foxtable.WinForm.RadioButton = e.Form.Controls("RadioButton1")
        Dim rb2 As Foxtable.WinForm.RadioButton = e.Form.Controls("RadioButton2")
        Dim rb3 As Foxtable.WinForm.RadioButton = e.Form.Controls("RadioButton3")
        Dim tb As Foxtable.Table
        Dim Date1 As Date = Date.Today
        Dim Date2 As Date = Date1.AddDays(-30)
        Dim Date3 As Date = Date1.AddDays(-180)
        tb = Tables("电汇单修改列表_Table1")
        Dim cb As Foxtable.WinForm.ComboBox = e.Form.Controls("ComboBox1")
        If rb1.Checked = True Then
            tb.Filter = "[汇款人_行名]='" & cb.Value & "' and [开票日期]>='" & Date3 & "'"
        ElseIf rb2.Checked = True Then
            tb.Filter = "[汇款人_行名]='" & cb.Value & "' and [开票日期]>='" & Date2 & "'"
        ElseIf rb3.Checked = True Then
            tb.Filter = "[汇款人_行名]='" & cb.Value & "'"
        End If
    End Sub

    Public Sub Enter_b76e3494(ByVal e As Foxtable.ControlEventArgs)
        Dim sql As Foxtable.SQLCommand = New Foxtable.SQLCommand()
        sql.ConnectionName = "data"                           '连接名称
        sql.CommandText = "SELECT DISTINCT 开户行名 From {开户行}"
        Dim dt As Foxtable.DataTable = sql.ExecuteReader
        e.Sender.ComboList = dt.GetComboListString("开户行名", "", "")

    End Sub

    Public Sub Click_b7a9720a(ByVal e As Foxtable.ControlEventArgs)
        If DataTables("进账_pconf").DataRows.Count > 0 Then
            If Tables("进账_pconf").Current.DataRow.RowState <> Foxtable.DataRowState.Unchanged Then
                If MessageBox.Show("确认不保存退出吗?", "提示", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = System.Windows.Forms.DialogResult.Yes Then
                    e.Form.Close()
                    ' Load(False) reloads 进账_pconf after closing, so unsaved format edits do not
                    ' remain in memory.
                    DataTables("进账_pconf").Load(False)
                Else
                    e.Cancel = True
                    Exit Sub
                End If
            Else
                e.Form.Close()
            End If
        Else
            e.Form.Close()
        End If

    End Sub

    ''' <summary>
    ''' Opens the print format matching the current deposit slip's 内码. The search begins at the row
    ''' after 进账_pconf's current position.
    ''' </summary>
    Public Sub Click_b7f03a14(ByVal e As Foxtable.ControlEventArgs)
        Dim slipCode As String = Tables("进账单").Current("内码")

        Dim rowIndex As Integer

        Dim tbl As Foxtable.Table = Tables("进账_pconf")

        rowIndex = tbl.FindRow("[内码]='" & slipCode & "'", tbl.Position + 1, True)

        If rowIndex >= 0 Then
            ' Moving Position makes the found row current, and the 进账格式修改 form then edits that
            ' row.
            Tables("进账_pconf").Position = rowIndex
            Forms("进账格式修改").Open(Integer.MaxValue, Integer.MaxValue)
        Else
            MessageBox.Show("未找到对应格式,请在接下来的弹出的窗口定义本行进账单打印格式!")
            ' AddNew makes a fresh row current, so the 进账格式添加 form fills it in as a new format.
            Tables("进账_pconf").AddNew()
            Forms("进账格式添加").Open(Integer.MaxValue, Integer.MaxValue)
        End If

    End Sub

End Module
