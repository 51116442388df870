' Event handlers for Foxtable forms that issue and maintain cheques and related bank forms: button
' clicks, form loads and closes, and formatters that change a bound value before it is shown. The
' handlers share no fields and pass nothing to each other directly. They work through shared
' Foxtable tables (支票, 支票号码, 贷记凭证, 系统设置, 客户资料) and the global Vars, so a filter, edit or save made
' in one handler is what later forms see. Several formatters pass the bound value to GetDigit with
' a number and a ￥ prefix, and others reduce a date to its month or year. Option Compare Text
' makes string comparisons with = and <> case-insensitive.
Option Compare Text
Imports Foxtable

Partial Public Module UserCode

    '支票_修改_changed
    Public Sub CheckedChanged_b866cf62(ByVal e As Foxtable.ControlEventArgs)

        ' Checking the box keeps only rows whose 开票日期 is no earlier than 30 days before today. The
        ' date is turned into text in the current culture's format and placed between the #
        ' delimiters of the filter expression.
        If e.Sender.Checked = True Then
            Dim fromDate As DateTime = DateTime.Today.AddDays(-30)
            Tables("电汇单修改列表_table1").Filter = "[开票日期]>=#" & fromDate & "#"
        End If
    End Sub

    Public Sub DataFormat_b88e7d78(ByVal e As Foxtable.BindingEventArgs)
        ' The ￥ prefix is added to every value, so a zero amount shows as ￥0.
        e.Value = "￥" & e.Value
    End Sub

    Public Sub DataFormat_b8d3c105(ByVal e As Foxtable.BindingEventArgs)
        ' Unlike the formatter above, zero is left without a prefix, so an amount of 0 shows as 0
        ' rather than ￥0.
        If e.Value <> 0 Then
            e.value = "￥" & e.value
        End If
    End Sub

    '常用数据录入界面_整体调整按钮_单击
    Public Sub Click_ba314a05(ByVal e As Foxtable.ControlEventArgs)

        Forms("整体偏移").Open(Integer.MaxValue, Integer.MaxValue)

    End Sub

    '支票打印_删除按钮_单击
    Public Sub Click_baa7273b(ByVal e As Foxtable.ControlEventArgs)

        ' Current is read only when the table has rows.
        If Tables("支票").Rows.Count > 0 Then    '如果该列表中有行才能删除
            If (MessageBox.Show("确认是否真的要删除?", "提示", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes) Then
                Dim chequeRow As Row
                chequeRow = Tables("支票").Current
                Dim stockRow As Foxtable.DataRow
                ' The 支票号码 row with the same cheque number has its issue time, issuer and used
                ' flag cleared. The number then counts as unused again in the 使用否 = false
                ' statistic of the 支票号码维护 form.
                stockRow = DataTables("支票号码").Find("[支票号码]='" & chequeRow("支票号码") & "'")
                If Not stockRow Is Nothing Then
                    stockRow("开具时间") = Nothing
                    stockRow("开具单位") = Nothing
                    stockRow("使用否") = False
                End If
                Tables("支票").Current.Delete()

            Else
                ' Declining returns before the save loop, so nothing is saved.
                Return
            End If
        End If

        ' Every DataTable is saved, so the deleted cheque and its released number are stored
        ' together. This loop also runs when 支票 has no rows.
        For Each dt As Foxtable.DataTable In DataTables
            dt.Save()
        Next
    End Sub

    '系统维护_开户行列表添加按钮_单击
    Public Sub Click_baaad1e2(ByVal e As Foxtable.ControlEventArgs)

        Forms("开户行列表").Open(Integer.MaxValue, Integer.MaxValue)

    End Sub

    '支票号码维护_重置查询条件_单击
    Public Sub Click_bad42764(ByVal e As Foxtable.ControlEventArgs)

        ' An empty filter shows all rows again.
        Tables("支票号码维护_table1").Filter = ""

    End Sub

    '进账单打印_提醒金额_数据格式化
    Public Sub DataFormat_baf62156(ByVal e As Foxtable.BindingEventArgs)

        e.Value = GetDigit(e.Value, 7, "￥")

    End Sub

    '进账单打印_支付金额_数据格式化
    Public Sub DataFormat_bb1efbec(ByVal e As Foxtable.BindingEventArgs)
        e.Value = GetDigit(e.Value, 6, "￥")
    End Sub

    '进账单打印_十元数_数据格式化
    Public Sub DataFormat_bb396a7e(ByVal e As Foxtable.BindingEventArgs)

        e.Value = GetDigit(e.Value, 5, "￥")

    End Sub

    '开票日期
    Public Sub DataFormat_bbac1e60(ByVal e As Foxtable.BindingEventArgs)
        ' Gives a two-digit month, so March shows as "03"; an empty date shows nothing.
        If e.Value IsNot Nothing Then e.Value = Format(e.Value.month, "00")
    End Sub

    '进账单打印_单元数_数据格式化
    Public Sub DataFormat_bbe11205(ByVal e As Foxtable.BindingEventArgs)
        e.Value = GetDigit(e.Value, 2, "￥")
    End Sub

    '电汇单_激活_单击
    Public Sub Click_bc41b4f3(ByVal e As Foxtable.ControlEventArgs)

        '判断是否输入了授权码
        If e.Form.Controls("sid").value = Nothing Then
            MessageBox.Show("请输入注册码", "提示", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Exit Sub
        End If
        If e.Form.Controls("tb_dwmc").value = Nothing Then
            MessageBox.Show("单位名称为空,请到系统设置处输入单位名称,一经注册单位名称不允许修改!", "提示", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Exit Sub
        End If
        ' The code is stored without being checked here. The message asks the user to log in
        ' again.
        MessageBox.Show("请重新登陆本系统,判断授权码是否有效!", "提示", MessageBoxButtons.OK, MessageBoxIcon.Information)
        Dim sql As SQLCommand
        sql = New SQLCommand
        sql.ConnectionName = "data"
        sql.CommandText = "select count(*) from {系统设置} where 列名='注册码'"

        ' A count of 0 means no 注册码 row exists yet, so one is inserted. Any other count updates
        ' every row with that 列名.
        Dim rex As Integer = sql.ExecuteScalar
        If rex = 0 Then
            ' Each single quote is doubled, so a code such as ab'c is stored as ab'c instead of
            ' ending the SQL literal.
            sql.CommandText = "insert into {系统设置} (列名,列值) values('注册码','" & Replace(CStr(e.Form.Controls("sid").Value), "'", "''") & "')"
            ' ExecuteScalar also runs the insert and the update. Its return value is ignored.
            sql.ExecuteScalar()
        Else
            sql.CommandText = "update {系统设置} set 列值='" & Replace(CStr(e.Form.Controls("sid").Value), "'", "''") & "' where 列名='注册码'"
            sql.ExecuteScalar()
        End If
        e.Form.Close()
    End Sub

    '支票_提醒金额_数据格式化
    Public Sub DataFormat_bc65ca64(ByVal e As Foxtable.BindingEventArgs)

        e.Value = GetDigit(e.Value, -1, "￥")

    End Sub

    '贷记默认参数_清空_单击
    Public Sub Click_bd63e77c(ByVal e As Foxtable.ControlEventArgs)
        Dim boxNames As String
        For Each ctrl As Foxtable.WinForm.Control In Forms("贷记默认参数").Controls
            If TypeOf ctrl Is Foxtable.WinForm.TextBox Then
                ' Collects the names of all text boxes on the 贷记默认参数 form, each followed by a
                ' comma, as in "TextBox1,TextBox2,". boxNames starts as Nothing, which concatenation
                ' treats as an empty string.
                boxNames = boxNames & ctrl.Name & ","
            End If
        Next
        ' The comma-separated list is written into TextBox2 on the form that raised the click.
        e.Form.Controls("TextBox2").value = boxNames


    End Sub

    '支票_十元数_数据格式化
    Public Sub DataFormat_bdb45c08(ByVal e As Foxtable.BindingEventArgs)

        e.Value = GetDigit(e.Value, 5, "￥")

    End Sub

    '更正登记_登记加载
    Public Sub AfterLoad_be4a9cab(ByVal e As Foxtable.FormEventArgs)

        e.Form.DisableXButton()   '禁用X按钮
        Dim FormName As String
        ' The first 系统设置 row whose 列名 is 单位名称. Its 列值 is read only in the registered branch.
        Dim myrow As Foxtable.DataRow = DataTables("系统设置").find("列名 = '单位名称'", "", 0)

        FormName = e.Form.Text
        ' When unregistered, the title ends with dashes and the value of Vars zcts. When
        ' registered, it ends with the licensee name from 系统设置.
        If Vars.Var("reg") = False Then
            e.Form.Text = FormName & "----------------" & Vars.Var("zcts")
        Else
            e.Form.Text = FormName & "---------------本软件授权给:" & myrow("列值") & "使用!"
        End If


        ' The bound 金额 control is hidden. TextBox7 shows the current 进账单 row's 金额 as converted by
        ' CUMoney.
        Dim r As Foxtable.Row = Tables("进账单").Current
        e.Form.Controls("金额").Visible = False
        e.Form.Controls("TextBox7").text = CUMoney(r("金额"))
    End Sub

    '支票号码维护_关闭_单击
    Public Sub Click_bea41968(ByVal e As Foxtable.ControlEventArgs)
        If Tables("支票号码维护_table1").Rows.Count > 0 Then '如果列表中没有行，不比较数据源
            If DataTables("支票号码").HasChanges Then
                If MessageBox.Show("数据已经修改过,不保存退出吗?", "提示", MessageBoxButtons.YesNo, MessageBoxIcon.Information) = DialogResult.Yes Then
                    ' Load refills 支票号码 from its source, which drops the unsaved edits before the
                    ' form closes. Answering No keeps the form open.
                    DataTables("支票号码").Load()
                    e.Form.Close()
                Else
                    MessageBox.Show("请点击保存按钮保存", "提示", MessageBoxButtons.OK, MessageBoxIcon.Information)
                End If
            Else
                e.Form.Close()
            End If
        Else
            e.Form.Close()
        End If
    End Sub

    '贷记凭证_金额_数据格式化
    Public Sub DataFormat_bec862d3(ByVal e As Foxtable.BindingEventArgs)

        e.Value = CUMoney(e.Value)

    End Sub

    '进账单_修改登记_登记加载
    Public Sub AfterLoad_bee93de0(ByVal e As Foxtable.FormEventArgs)

        ' The title logic matches the 更正登记 load handler. Here TextBox7 is only made visible and is
        ' not filled.
        e.Form.DisableXButton()   '禁用X按钮
        Dim FormName As String
        Dim myrow As Foxtable.DataRow = DataTables("系统设置").find("列名 = '单位名称'", "", 0)

        FormName = e.Form.Text
        If Vars.Var("reg") = False Then
            e.Form.Text = FormName & "----------------" & Vars.Var("zcts")
        Else
            e.Form.Text = FormName & "---------------本软件授权给:" & myrow("列值") & "使用!"
        End If

        e.Form.Controls("金额").Visible = False
        e.Form.Controls("TextBox7").Visible = True
    End Sub

    '支票修改_年_单击
    Public Sub Click_bf428d1f(ByVal e As Foxtable.ControlEventArgs)
        ' Sorts newest 开票日期 first.
        Tables("支票修改列表_table1").Sort = "开票日期 DESC"
    End Sub

    '进账单_修改列表_删除按钮
    Public Sub Click_bf751bbf(ByVal e As Foxtable.ControlEventArgs)

        Dim Tb As Table = Tables("进账单修改列表_table1")
        ' Counts unchecked rows. If the count equals the row count, nothing is checked, and an
        ' empty table also gives 0 = 0. For example, 5 rows with 2 checked gives 3 ≠ 5, so the
        ' confirmation is shown.
        Dim uncheckedCount As Integer = 0
        For Each r As Row In Tb.Rows
            If r.Checked = False Then
                uncheckedCount = uncheckedCount + 1
            End If
        Next

        If uncheckedCount <> Tb.Rows.Count Then
            Dim result As DialogResult
            result = MessageBox.Show("您确认要删除吗?", "~温馨提示~", MessageBoxButtons.YesNo, MessageBoxIcon.Question)
            If result = DialogResult.Yes Then

                For Each r As Row In Tables("进账单修改列表_table1").GetCheckedRows()
                    ' The checked rows are deleted but not saved here.
                    r.Delete()
                Next

            ElseIf result = DialogResult.No Then
                Exit Sub
            End If
        Else
            MessageBox.Show("您未选择行,请选择后再点击删除按钮", "~温馨提示~", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End If
    End Sub

    '用途添加按钮
    Public Sub Click_bfa0fcae(ByVal e As Foxtable.ControlEventArgs)
        If Tables("用途").Rows.Count > 0 Then  '如果没有行，不检测
            ' A new row is refused while the current row is Added or Modified. This keeps the user
            ' from leaving more than one unsaved row behind.
            If Tables("用途").Current.DataRow.RowState <> Foxtable.DataRowState.Unchanged Then   '行有修改，必须保存，才能进行下一行输入
                MessageBox.Show("请点击<保存>或者<删除>按钮!", "提示", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Else
                Tables("用途").AddNew()
            End If
        Else
            Tables("用途").AddNew()
        End If


    End Sub

    '支票打印_月_数据格式化
    Public Sub DataFormat_bfb5db43(ByVal e As Foxtable.BindingEventArgs)
        Dim chequeRow As Row
        chequeRow = Tables("支票").Current
        ' The current 支票 row's date, not e.Value, decides the result. An empty 开票日期 blanks the
        ' control, and otherwise the month shows as two digits, such as 03.
        If chequeRow.IsNull("开票日期") Then
            e.Value = Nothing
        Else
            e.Value = Format(e.Value.Month, "00")
        End If

    End Sub

    Public Sub DataFormat_c00a7007(ByVal e As Foxtable.BindingEventArgs)
        e.Value = GetDigit(e.Value, 8, "￥")
    End Sub

    Public Sub Click_c0388e52(ByVal e As Foxtable.ControlEventArgs)
        If Tables("贷记凭证").Rows.Count = 0 Then
            MessageBox.Show("还未增加单据,请点击<增加>按钮", "提示", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Exit Sub
        End If
        ' Each field name is also the name of its form control. The first empty one gets the focus
        ' and stops the save.
        Dim fieldList As String = "开票日期,付款人行名,收款人全称,金额,用途"
        Dim fieldNames As String() = fieldList.Split(",")
        For i As Integer = 0 To fieldNames.Length - 1
            If e.Form.Controls(fieldNames(i)).Value Is Nothing Then
                MessageBox.Show(fieldNames(i) & "不能为空,请检查")
                e.Form.Controls(fieldNames(i)).Select()
                Exit Sub
            End If
        Next
        Dim cmd As SQLCommand
        cmd = New SQLCommand
        cmd.ConnectionName = "data"
        ' Two lookups: the payer's bank name gives 所属行 from 开户行, and that value gives 序号 from
        ' 银行列表, which is stored as 内码.
        cmd.CommandText = "select 所属行 from {开户行} where 开户行名='" & Replace(CStr(e.Form.Controls("付款人行名").Value), "'", "''") & "'"
        Dim bankName As String
        bankName = cmd.ExecuteScalar
        cmd.CommandText = "select 序号 from {银行列表} where 行名='" & Replace(bankName, "'", "''") & "'"
        Dim bankSerial As String
        bankSerial = cmd.ExecuteScalar
        ' When no 银行列表 row matches, the result is Nothing, and the save is skipped with an error
        ' message.
        If Not bankSerial Is Nothing Then
            Tables("贷记凭证").Current("内码") = bankSerial
            DataTables("贷记凭证").Save()
        Else
            MessageBox.Show("取内码出错,请检查单位开户行信息是否正确!", "提示信息", MessageBoxButtons.OK, MessageBoxIcon.Question)
            Exit Sub
        End If
        Tables("贷记凭证").Current("内码") = bankSerial
        DataTables("贷记凭证").Save()
        MessageBox.Show("当前单据保存成功", "恭喜", MessageBoxButtons.OK)

    End Sub

    Public Sub Click_c06d9cff(ByVal e As Foxtable.ControlEventArgs)
        ' Current is read only when 进账_pconf has rows. Changes to the current row lead to a
        ' confirmation before closing.
        If DataTables("进账_pconf").DataRows.Count > 0 Then
            If Tables("进账_pconf").Current.DataRow.RowState <> Foxtable.DataRowState.Unchanged Then
                If MessageBox.Show("确认不保存退出吗?", "提示", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.Yes Then
                    e.Form.Close()
                    ' After closing, the table is reloaded so the unsaved changes are dropped.
                    DataTables("进账_pconf").Load()
                Else
                    e.Cancel = True
                End If
            Else
                e.Form.Close()
            End If
        Else
            e.Form.Close()
        End If
    End Sub

    '支票修改_关闭_单击
    Public Sub Click_c0d81255(ByVal e As Foxtable.ControlEventArgs)
        If Tables("支票").Rows.Count > 0 Then   '如果列表中没有行，不比较数据源
            If Tables("支票").Current.DataRow.RowState <> Foxtable.DataRowState.Unchanged Then   '如果数据发生改变，则提示
                ' Answering No rejects the current row's changes and then closes. Answering Yes
                ' keeps the form open for the save button.
                If MessageBox.Show("当前单据已经修改过,是否保存当前单据?", "提示", MessageBoxButtons.YesNo, MessageBoxIcon.Information) = DialogResult.No Then
                    Tables("支票").Current.Reject()
                    e.Form.Close()
                Else
                    MessageBox.Show("请点击保存按钮保存", "提示", MessageBoxButtons.OK, MessageBoxIcon.Information)

                End If
            Else
                e.Form.Close()
            End If
        Else
            e.Form.Close()
        End If
    End Sub

    '开户行_添加按钮_单击
    Public Sub Click_c1c1faf5(ByVal e As Foxtable.ControlEventArgs)

        Forms("开户行列表").Open(Integer.MaxValue, Integer.MaxValue)

    End Sub

    Public Sub DataFormat_c1d52fc4(ByVal e As Foxtable.BindingEventArgs)
        ' Replaces a date with its year number, such as 2 for the year 2. A Nothing value is left
        ' unchanged.
        If e.Value IsNot Nothing Then e.Value = e.Value.year
    End Sub

    '支票_金额_数据格式化
    Public Sub DataFormat_c1d7e201(ByVal e As Foxtable.BindingEventArgs)

        e.Value = GetDigit(e.Value, -1, "￥")

    End Sub

    '常用数据录入界面_开户行添加按钮_单击
    Public Sub Click_c1f512ed(ByVal e As Foxtable.ControlEventArgs)

        Forms("开户行列表").Open(Integer.MaxValue, Integer.MaxValue)

    End Sub

    '支票_十千数_数据格式化
    Public Sub DataFormat_c26d592e(ByVal e As Foxtable.BindingEventArgs)

        e.Value = GetDigit(e.Value, 4, "￥")

    End Sub

    '常用数据录入界面_关闭按钮_单击
    Public Sub Click_c2c0b556(ByVal e As Foxtable.ControlEventArgs)

        e.Form.Close()

    End Sub

    '支票号码_加载
    Public Sub AfterLoad_c4807570(ByVal e As Foxtable.FormEventArgs)
        ' The default query range is the last 30 days up to today.
        e.Form.Controls("DateTimePicker1").value = DateTime.Today.AddDays(-30)
        e.Form.Controls("DateTimePicker2").value = DateTime.Today
        ' Only 条件选择 rows with 内码 = 1 are listed.
        Tables("zpcx_条件选择_table1").Filter = "[内码]=1" '过滤选择条件
        Tables("支票").OpenView("支票")

        e.Form.Controls("Label10").Visible = False   '把双击打开变量隐藏
        e.Form.BaseForm.WindowState = FormWindowState.Maximized   '设置窗体全屏
    End Sub

    '支票_处理金额_数据格式化
    Public Sub DataFormat_c483adb9(ByVal e As Foxtable.BindingEventArgs)

        e.Value = GetDigit(e.Value, -1, "￥")

    End Sub

    '支票修改_添加开户银行按钮
    Public Sub Click_c520421f(ByVal e As Foxtable.ControlEventArgs)
        Forms("开户行").Open(Integer.MaxValue, Integer.MaxValue)
    End Sub

    '常用数据录入界面_收款人全称_进入
    Public Sub Enter_c5240862(ByVal e As Foxtable.ControlEventArgs)
        ' The list is rebuilt from the database each time the control is entered, so newly added
        ' customers appear. DISTINCT removes duplicate names.
        Dim sql As New SQLCommand     '创建一个SQLCommand的实例对象
        sql.ConnectionName = "data"      '设置连接为data
        sql.CommandText = "SELECT DISTINCT 单位名称 From {客户资料}"     '设置SQL语句，{客户资料}会被解析为真实的表名
        Dim dt As Foxtable.DataTable = sql.ExecuteReader     '执行语句，将返回的结果赋值给datatable对象
        e.Sender.ComboList = dt.GetComboListString("单位名称") '生成下拉列表

    End Sub

    '常用数据录入界面_收款人全称_校验
    Public Sub Validating_c5240862(ByVal e As Foxtable.ControlEventArgs)
        Dim payeeName As String = e.Form.Controls("收款人全称").value
        ' An empty name passes without a check.
        If payeeName <> "" Then '判断输入值不为空
            ' The check uses the loaded 客户资料 table, while the drop-down list came straight from
            ' the database. Quotes are doubled so names containing ' still match.
            Dim customerRow As Foxtable.DataRow = DataTables("客户资料").Find("单位名称 = '" + Replace(payeeName, "'", "''") + "'")  '查找相应的数据行
            If customerRow Is Nothing Then  '判断数据行是否存在
                MessageBox.Show("您输入的客户名称在系统中不存在,请点击右边的<...>按钮添加单位后再选择此单位!", "提示信息:输入的单位不存在", MessageBoxButtons.OK, MessageBoxIcon.Information) '弹出对话框
                e.Form.Controls("收款人全称").Select()   '选中文本
            End If
        End If
    End Sub

    '支票号码_加载
    Public Sub AfterLoad_c561a02c(ByVal e As Foxtable.FormEventArgs)

        Tables("支票号码维护_table1").AutoSizeCols(2)
        Tables("支票号码维护_table1").Sort = "添加时间 desc"
        ' The grid is read-only, and the label below counts total, unused and used numbers once on
        ' load.
        Tables("支票号码维护_table1").AllowEdit = False
        e.Form.Controls("Label6").Text = "统计信息:总共:" & Tables("支票号码维护_table1").Compute("count(支票号码)") & "张,其中未使用: " & Tables("支票号码维护_table1").Compute("count(支票号码)", "使用否= false") & " 张;已使用: " & Tables("支票号码维护_table1").Compute("count(支票号码)", "使用否= true") & " 张"

    End Sub

    '支票号码_关闭前
    Public Sub BeforeClose_c561a02c(ByVal e As Foxtable.FormEventArgs)
        ' Checks whichever table is current. Unsaved changes cancel the close, so the form stays
        ' open.
        If CurrentTable.DataTable.HasChanges = True Then
            MessageBox.Show("有未保存的数据,请保存或者删除后再退出!")
            e.Cancel = True
            Exit Sub
        End If
    End Sub


End Module
