Option Compare Text
Imports Foxtable
Imports System.Reflection
Imports System.Math

Partial Public Module UserCode


    ''' <summary>
    ''' Blocks closing while the current 客户资料 row has unsaved changes, meaning any row state other
    ''' than Unchanged. The row-count check comes first because an empty table has no current row to
    ''' inspect.
    ''' </summary>
    Public Sub BeforeClose_2c51116c(ByVal e As Foxtable.FormEventArgs) '窗体即将关闭 FormBeforeClose
        If GlobalProperties.Tables("客户资料").Rows.Count > 0 Then
            If GlobalProperties.Tables("客户资料").Current.DataRow.RowState <> Foxtable.DataRowState.Unchanged Then
                MessageBox.Show("请先<保存>或者<删除>数据后再退出!")
                e.Cancel = True
            End If
        End If
    End Sub

    ''' <summary>
    ''' A new customer row is started only when the list is empty or the current row is Unchanged.
    ''' This keeps a second new row from being added while edits to the current one are still
    ''' pending.
    ''' </summary>
    Public Sub Click_2cb04921(ByVal e As Foxtable.ControlEventArgs) '单击 增加
        If GlobalProperties.Tables("客户资料").Rows.Count > 0 Then '如果客户列表有记录
            If GlobalProperties.Tables("客户资料").Current.DataRow.RowState <> Foxtable.DataRowState.Unchanged Then '如果当前数据处于新增状态
                MessageBox.Show("请点击<保存>或者<删除>按钮!", "提示", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Else
                GlobalProperties.Tables("客户资料").AddNew()
            End If
        Else
            GlobalProperties.Tables("客户资料").AddNew()
        End If
    End Sub

    ''' <summary>
    ''' The new 开户行 row is created before the form opens, so the form starts with a fresh row
    ''' already current in that table.
    ''' </summary>
    Public Sub Click_3532c931(ByVal e As Foxtable.ControlEventArgs) '单击 开户行
        GlobalProperties.Tables("开户行").AddNew() '添加一个新的开户行数据
        GlobalProperties.Forms("开户行").Open(Integer.MaxValue, Integer.MaxValue)
    End Sub

    ''' <summary>
    ''' The required fields depend on CheckBox1. Unticked (a company) checks five controls in order:
    ''' TextBox1, TextBox9, TextBox8, ComboBox1, ComboBox2. Ticked (a person) checks only TextBox1.
    ''' The first empty control gets the message and the focus. Only when every check passes is the
    ''' whole 客户资料 table saved.
    ''' </summary>
    Public Sub Click_34a514df(ByVal e As Foxtable.ControlEventArgs) '单击 保存
        If e.Form.Controls("CheckBox1").checked = False Then '如果选择的是单位而不是个人
            If e.Form.Controls("TextBox1").value Is Nothing Then '做非空判断,以下全是一样
                MessageBox.Show("请输入单位全称", "提示", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                e.Form.Controls("TextBox1").Select
            ElseIf e.Form.Controls("TextBox9").value Is Nothing Then
                MessageBox.Show("请输入开户行", "提示", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                e.Form.Controls("TextBox9").Select
            ElseIf e.Form.Controls("TextBox8").value Is Nothing Then
                MessageBox.Show("请输入银行账号", "提示", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                e.Form.Controls("TextBox8").Select
            ElseIf e.Form.Controls("ComboBox1").value Is Nothing Then
                MessageBox.Show("请输入单位所在省份", "提示", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                e.Form.Controls("ComboBox1").Select
            ElseIf e.Form.Controls("ComboBox2").value Is Nothing Then
                MessageBox.Show("请输入单位所在市", "提示", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                e.Form.Controls("ComboBox2").Select
            Else
                GlobalProperties.DataTables("客户资料").Save() '保存表数据
                MessageBox.Show("保存成功", "恭喜", MessageBoxButtons.OK, MessageBoxIcon.Information)
            End If
        Else '如果选择的是个人
            If e.Form.Controls("TextBox1").value Is Nothing Then '做非空判断,以下全是一样
                MessageBox.Show("请输入单位全称", "提示", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                e.Form.Controls("TextBox1").Select
            Else
                GlobalProperties.DataTables("客户资料").Save() '保存表数据
                MessageBox.Show("保存成功", "恭喜", MessageBoxButtons.OK, MessageBoxIcon.Information)
            End If
        End If
    End Sub

    Public Sub Click_35312492(ByVal e As Foxtable.ControlEventArgs) '单击 客户列表
        GlobalProperties.Forms("客户列表").Open(Integer.MaxValue, Integer.MaxValue)
    End Sub

    Public Sub Click_389ddd19(ByVal e As Foxtable.ControlEventArgs) '单击 退出
        e.Form.Close()
    End Sub

    Public Sub Click_38ff5000(ByVal e As Foxtable.ControlEventArgs) '单击 密码修改
        GlobalProperties.Forms("修改密码").Open(Integer.MaxValue, Integer.MaxValue)
    End Sub

    ''' <summary>
    ''' Zero values pass through unchanged. Any other value gets the ￥ prefix, so 120 shows as ￥120
    ''' while 0 stays 0.
    ''' </summary>
    Public Sub DataFormat_302741cb(ByVal e As Foxtable.BindingEventArgs) '绑定数据格式化 金额大小写
        If e.Value <> 0 Then   '如果值不为0，前面加上人民币符号
            e.Value = "￥" & e.Value
        End If
    End Sub


    ''' <summary>
    ''' These GetDigit formatters are identical except for the position argument (4, 3, 0, 1). That
    ''' argument picks which part of the bound amount each control shows, each with the ￥ argument.
    ''' </summary>
    Public Sub DataFormat_3160ed29(ByVal e As Foxtable.BindingEventArgs) '绑定数据格式化
        e.Value = Foxtable.ChineseFunctions.GetDigit(e.Value, 4, "￥")
    End Sub

    Public Sub DataFormat_38c596ee(ByVal e As Foxtable.BindingEventArgs) '绑定数据格式化
        e.Value = Foxtable.ChineseFunctions.GetDigit(e.Value, 3, "￥")
    End Sub

    Public Sub DataFormat_3525287d(ByVal e As Foxtable.BindingEventArgs) '绑定数据格式化
        e.Value = Foxtable.ChineseFunctions.GetDigit(e.Value, 0, "￥")
    End Sub

    Public Sub DataFormat_3529718d(ByVal e As Foxtable.BindingEventArgs) '绑定数据格式化
        e.Value = Foxtable.ChineseFunctions.GetDigit(e.Value, 1, "￥")
    End Sub

    ''' <summary>
    ''' Only the month of the bound date is shown, padded to two digits, so March becomes 03. A
    ''' Nothing value is left as it is.
    ''' </summary>
    Public Sub DataFormat_2a2db110(ByVal e As Foxtable.BindingEventArgs) '绑定数据格式化
        If e.Value IsNot Nothing Then e.Value = Format(e.Value.month, "00") '小于10的月份自动补0
    End Sub

    ''' <summary>
    ''' The empty check looks at 开票日期 on the current 支票 row rather than at e.Value. When that column
    ''' is null the control is blanked. Otherwise the day is padded, so 7 becomes 07.
    ''' </summary>
    Public Sub DataFormat_2d28fc8f(ByVal e As Foxtable.BindingEventArgs) '绑定数据格式化
        Dim r As Row = GlobalProperties.Tables("支票").Current
        If r.IsNull("开票日期") Then
            e.Value = Nothing
        Else
            e.Value = Format(e.Value.day, "00") '小于10的日自动补0
        End If
    End Sub

    Public Sub DataFormat_3860a39d(ByVal e As Foxtable.BindingEventArgs) '绑定数据格式化
        If e.Value IsNot Nothing Then e.Value = Format(e.Value.day, "00") '小于10的日自动补0
    End Sub

    ''' <summary>
    ''' The filter is only applied when the box becomes checked. Unchecking leaves whatever filter
    ''' is already in place. The cutoff is today minus 180 days, inserted as a #date# literal in the
    ''' filter text, and columns are then resized to fit.
    ''' </summary>
    Public Sub CheckedChanged_31371296(ByVal e As Foxtable.ControlEventArgs) '单击改变 已经录入的表 默认电子 的半年
        If e.Sender.Checked = True Then
            Dim todayDate As DateTime
            Dim halfYearAgo As Date
            todayDate = DateTime.Today
            halfYearAgo = todayDate.AddDays(-180) '前180天，以后修改时直接改180
            GlobalProperties.Tables("电汇单修改列表_table1").Filter = "[开票日期]>=#" & halfYearAgo & "#"
            GlobalProperties.Tables("电汇单修改列表_table1").AutoSizeCols(2)
        End If
    End Sub

    ''' <summary>
    ''' Closing with unsaved changes on the current 支票_pconf row asks for confirmation first.
    ''' Confirming closes the form and reloads 支票_pconf, which discards the pending edits. With no
    ''' rows or no changes, the form closes directly.
    ''' </summary>
    Public Sub Click_2b733473(ByVal e As Foxtable.ControlEventArgs) '单击 关闭 FormBeforeClose
        If GlobalProperties.DataTables("支票_pconf").DataRows.Count > 0 Then
            If GlobalProperties.Tables("支票_pconf").Current.DataRow.RowState <> Foxtable.DataRowState.Unchanged Then
                If MessageBox.Show("确认不保存退出吗?", "提示", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes Then
                    e.Form.Close()
                    GlobalProperties.DataTables("支票_pconf").Load() '重新加载表中的数据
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


    ''' <summary>
    ''' Restores the print layout of the current 贷记_pconf row from the row found by the key "88".
    ''' </summary>
    Public Sub Click_32c4c757(ByVal e As Foxtable.ControlEventArgs) '单击 恢复默认值
        Dim currentRow As Row
        Dim defaultRow As Row
        Dim i As Integer
        Dim columnNames() As String
        Dim columnList As String


        currentRow = GlobalProperties.Tables("贷记_pconf").Current


        i = GlobalProperties.Tables("贷记_pconf").Find("88") '查找记录

        ' Find returns -1 when nothing matches. In that case the user is sent to the
        ' default-parameter form to enter the values instead.
        If i > -1 Then '已经存在参数则开始恢复
            ' The source row is captured here before i is reused as the loop counter below, so
            ' overwriting i does not lose the row.
            defaultRow = GlobalProperties.Tables("贷记_pconf").Rows(i)
            columnList = "高度,宽度,年_X,年_Y,月_X,月_Y,日_X,日_Y,付款人_全称_X,付款人_全称_Y,付款人_账号_X,付款人_账号_Y,付款人_开户行名_X,付款人_开户行名_Y,收款人_全称_X,收款人_全称_Y,收款人_账号_X,收款人_账号_Y,收款人_开户行名_X,收款人_开户行名_Y,金额_X,金额_Y,千万_X,千万_Y,百万_X,百万_Y,十万_X,十万_Y,万位_X,万位_Y,千位_X,千位_Y,百位_X,百位_Y,十位_X,十位_Y,个位_X,个位_Y,角位_X,角位_Y,分位_X,分位_Y,L年_X,L年_Y,L月_X,L月_Y,L日_X,L日_Y,偏移_左,偏移_上,L付款人_X,L付款人_Y,L付款人账号_X,L付款人账号_Y,L付款人开户行_X,L付款人开户行_Y,L金额_X,L金额_Y,L收款人账号_X,L收款人账号_Y,L收款人_X,L收款人_Y,L收款人开户行_X,L收款人开户行_Y,L用途_X,L用途_Y,用途_X,用途_Y,密码_X,密码_Y"
            columnNames = columnList.Split(",") '将定义的自符串变成数组
            ' Copies each listed column by name from the default row into the current row. Every
            ' name in the list must exist as a column in 贷记_pconf.
            For i = 0 To columnNames.Length - 1 '将定义的数组循环判断
                currentRow(columnNames(i)) = defaultRow(columnNames(i))
            Next
            MessageBox.Show("已经将当前的格式恢复成默认值")
        Else
            MessageBox.Show("未找到参数,请在稍后的默认窗口输入默认值")
            GlobalProperties.Forms("贷记默认参数").Open(Integer.MaxValue, Integer.MaxValue)
        End If
    End Sub

    ''' <summary>
    ''' Saving requires at least one voucher row. The controls named in fieldList must all be
    ''' filled; the first empty one stops the save and receives focus.
    ''' </summary>
    Public Sub Click_2bdced2d(ByVal e As Foxtable.ControlEventArgs) '单击 保存贷记凭证
        If GlobalProperties.Tables("贷记凭证").Rows.Count = 0 Then
            MessageBox.Show("还未增加单据,请点击<增加>按钮", "提示", MessageBoxButtons.OK, MessageBoxIcon.Information)
        Else
            Dim sql As Foxtable.SQLCommand
            Dim bankName As String
            Dim fieldNames() As String
            Dim fieldList As String = "开票日期,付款人行名,收款人全称,金额,用途"
            Dim code As String
            Dim i As Integer
            fieldNames = fieldList.Split(",") '将定义的自符串变成数组
            For i = 0 To fieldNames.Length - 1 '逐个做非空判断
                If e.Form.Controls(fieldNames(i)).value Is Nothing Then
                    MessageBox.Show(fieldNames(i) & "不能为空,请检查")
                    e.Form.Controls(fieldNames(i)).Select()
                    Exit Sub
                End If
            Next
            sql = New Foxtable.SQLCommand
            sql.ConnectionName = "data"
            ' The code is looked up in two steps: first the chosen payer bank name gives its 所属行
            ' from 开户行, then that value gives 序号 from 银行列表. Prefixing with "" turns a Nothing
            ' value into an empty string, and single quotes are doubled so the value still forms a
            ' valid literal.
            sql.CommandText = "select 所属行 from {开户行} where 开户行名='" & ("" & e.Form.Controls("付款人行名").value).Replace("'", "''") & "'"
            bankName = sql.ExecuteScalar
            sql.CommandText = "select 序号 from {银行列表} where 行名='" & ("" & bankName).Replace("'", "''") & "'"
            code = sql.ExecuteScalar
            ' When the second lookup finds nothing, code stays Nothing. The user is told to check
            ' the bank data, and the method exits without writing 内码 or saving.
            If code IsNot Nothing Then
                GlobalProperties.Tables("贷记凭证").Current.Item("内码") = code
                GlobalProperties.DataTables("贷记凭证").Save()
            Else
                MessageBox.Show("取内码出错,请检查单位开户行信息是否正确!", "提示信息", MessageBoxButtons.OK, MessageBoxIcon.Question)
                Exit Sub
            End If
            GlobalProperties.Tables("贷记凭证").Current.Item("内码") = code
            GlobalProperties.DataTables("贷记凭证").Save()
            MessageBox.Show("当前单据保存成功", "恭喜", MessageBoxButtons.OK)
        End If
    End Sub

    ''' <summary>
    ''' Only the first four characters of the text returned by CCDate are shown.
    ''' </summary>
    Public Sub DataFormat_2b7a8fb5(ByVal e As Foxtable.BindingEventArgs) '绑定数据格式化 修改列表中转换汉字
        e.Value = Foxtable.ChineseFunctions.CCDate(e.Value).SubString(0, 4)
    End Sub


    ''' <summary>
    ''' Whenever a different bank is picked, its 银行账号 is read from 开户行 and written into 汇款人_账号 on
    ''' the current 电汇单 row.
    ''' </summary>
    Public Sub SelectedIndexChanged_2fc81033(ByVal e As Foxtable.ControlEventArgs) '下拉选择改变 汇款人行名
        Dim Combo1 As Foxtable.WinForm.ComboBox

        Dim sql As Foxtable.SQLCommand
        Combo1 = e.Form.Controls("汇款人行名")
        sql = New Foxtable.SQLCommand
        sql.ConnectionName = "data"
        sql.CommandText = "SELECT 银行账号  From {开户行} where 开户行名 ='" & ("" & Combo1.Value).Replace("'", "''") & "'"
        GlobalProperties.Tables("电汇单").Current.Item("汇款人_账号") = sql.ExecuteScalar
    End Sub

    ''' <summary>
    ''' The drop-down list is rebuilt from 开户行 each time the control gains focus. Banks added
    ''' elsewhere therefore appear without reopening the form, and DISTINCT lists each bank name
    ''' once.
    ''' </summary>
    Public Sub Enter_2fc81033(ByVal e As Foxtable.ControlEventArgs) '获取焦点 汇款人行名
        Dim dt As Foxtable.DataTable
        Dim sql As Foxtable.SQLCommand
        sql = New Foxtable.SQLCommand
        sql.ConnectionName = "data"
        sql.CommandText = "SELECT DISTINCT 开户行名 From {开户行}"
        dt = sql.ExecuteReader
        e.Sender.ComboList = dt.GetComboListString("开户行名")
    End Sub

    ''' <summary>
    ''' The form is closed first, and then the whole project exits.
    ''' </summary>
    Public Sub Click_2fc9ef22(ByVal e As Foxtable.ControlEventArgs) '单击 退出系统
        e.Form.Close()
        Foxtable.Syscmd.Project.Exit()
    End Sub

    ''' <summary>
    ''' Printing is allowed only when at least one 进账单 row exists and the current row has no unsaved
    ''' changes.
    ''' </summary>
    Public Sub Click_2f549af1(ByVal e As Foxtable.ControlEventArgs) '单击 打印按钮
        If GlobalProperties.Tables("进账单").Rows.Count > 0 Then
            If GlobalProperties.Tables("进账单").Current.DataRow.RowState <> Foxtable.DataRowState.Unchanged Then
                MessageBox.Show("请保存后再进行打印", "提示信息", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Else
                GlobalProperties.Forms("进账单打印").Open(Integer.MaxValue, Integer.MaxValue)
            End If
        Else
            MessageBox.Show("系统不存在单据信息无法打印,请添加后再进行打印操作", "提示", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End If
    End Sub

    ''' <summary>
    ''' Leaving with unsaved changes asks whether to save. Answering No rejects the edits on the
    ''' current 进账单 row and closes the form. Answering Yes only points the user to the save button
    ''' and leaves the form open.
    ''' </summary>
    Public Sub Click_3436031a(ByVal e As Foxtable.ControlEventArgs) '单击添加进账单 退出
        If GlobalProperties.Tables("进账单").Rows.Count > 0 Then
            If GlobalProperties.Tables("进账单").Current.DataRow.RowState <> Foxtable.DataRowState.Unchanged Then
                If MessageBox.Show("当前单据已经修改过,是否保存当前单据?", "提示", MessageBoxButtons.YesNo, MessageBoxIcon.Information) = DialogResult.No Then
                    GlobalProperties.Tables("进账单").Current.Reject()
                    e.Form.Close()
                Else
                    MessageBox.Show("请点击<保存>按钮保存", "提示", MessageBoxButtons.OK, MessageBoxIcon.Information)
                End If
            Else
                e.Form.Close()
            End If
        Else
            e.Form.Close()
        End If

    End Sub

    Public Sub Click_341995db(ByVal e As Foxtable.ControlEventArgs) '单击 更新日志
        GlobalProperties.Forms("更新日志").Open(Integer.MaxValue, Integer.MaxValue)
    End Sub

    ''' <summary>
    ''' The position argument is omitted here, so GetDigit runs with its own default for that
    ''' parameter.
    ''' </summary>
    Public Sub DataFormat_2f4c6e36(ByVal e As Foxtable.BindingEventArgs) '绑定数据格式化 合计大写
        e.Value = Foxtable.ChineseFunctions.GetDigit(e.Value, , "￥")
    End Sub


    ''' <summary>
    ''' Sorts ascending, oldest 开票日期 first. The 电汇单 handler just below sorts descending, newest
    ''' first.
    ''' </summary>
    Public Sub Click_2b15f0ca(ByVal e As Foxtable.ControlEventArgs) '单击 按票据开票日期排序
        Dim t As Table
        t = GlobalProperties.Tables("进账单修改列表_table1")
        t.Sort = "开票日期"
    End Sub

    Public Sub Click_2f4bd851(ByVal e As Foxtable.ControlEventArgs) '单击 电汇单排序
        Dim t As Table
        t = GlobalProperties.Tables("电汇单修改列表_table1")
        t.Sort = "开票日期 DESC"
    End Sub

    ''' <summary>
    ''' Sorts the 电汇单修改列表_table1 table ascending by 开票日期.
    ''' </summary>
    Public Sub Click_390cdc9d(ByVal e As Foxtable.ControlEventArgs) '单击 进账单修改排序
        Dim t As Table
        t = GlobalProperties.Tables("电汇单修改列表_table1")
        t.Sort = "开票日期"
    End Sub

    ''' <summary>
    ''' The stored hash is read before any checks. The three boxes are then required in order: old
    ''' password, new password, confirmation.
    ''' </summary>
    Public Sub Click_320fd9ab(ByVal e As Foxtable.ControlEventArgs) '单击 修改密码
        Dim oldPwdBox As Foxtable.WinForm.TextBox
        Dim newPwdBox As Foxtable.WinForm.TextBox
        Dim confirmPwdBox As Foxtable.WinForm.TextBox
        Dim sq As Foxtable.SQLCommand
        Dim storedHash As String

        oldPwdBox = e.form.Controls("TextBox1")
        newPwdBox = e.form.Controls("TextBox2")
        confirmPwdBox = e.form.Controls("TextBox3")
        sq = New Foxtable.SQLCommand
        sq.ConnectionName = "data"
        sq.CommandText = "select 列值 from {系统设置} where 列名='密码'"
        storedHash = sq.ExecuteScalar

        If oldPwdBox.Value Is Nothing Then
            MessageBox.Show("请输入原密码", "提示", MessageBoxButtons.OK, MessageBoxIcon.None)

        ElseIf newPwdBox.Value Is Nothing Then
            MessageBox.Show("请输入新的密码", "提示", MessageBoxButtons.OK, MessageBoxIcon.None)

        ElseIf confirmPwdBox.Value Is Nothing Then
            MessageBox.Show("请二次输入新密码", "提示", MessageBoxButtons.OK, MessageBoxIcon.None)

        ElseIf Foxtable.EncryptFunction.MD5Encrypt(oldPwdBox.Value) = storedHash Then
            ' The new password is stored as its MD5Encrypt hash only when both entries match, and
            ' the form is closed after the update.
            If newPwdBox.Value = confirmPwdBox.Value Then
                sq.CommandText = "update {系统设置} set 列值='" & Foxtable.EncryptFunction.MD5Encrypt(newPwdBox.Value) & "' where 列名='密码'"
                sq.ExecuteScalar()
                MessageBox.Show("密码修改成功!", "恭喜", MessageBoxButtons.OK, MessageBoxIcon.Information)
                GlobalProperties.Forms("修改密码").close()
            Else
                MessageBox.Show("输入的二次密码是不致请确认", "提示")
            End If
        Else
            MessageBox.Show("旧密码输入不正确请重新输入", "提示", MessageBoxButtons.OK, MessageBoxIcon.None)
        End If
    End Sub

    ''' <summary>
    ''' Only the 支票号码 table is saved here; other tables keep any pending changes.
    ''' </summary>
    Public Sub Click_357766c5(ByVal e As Foxtable.ControlEventArgs) '单击 保存支票
        GlobalProperties.DataTables("支票号码").Save()
        MessageBox.Show("数据保存成功")
    End Sub

    ''' <summary>
    ''' Derives the horizontal positions of the ten amount digits on the current 支票_pconf row from
    ''' 亿位_X and the gap typed into TextBox3. Both must be filled before anything is computed.
    ''' </summary>
    Public Sub CheckedChanged_3975399c(ByVal e As Foxtable.ControlEventArgs) '单击改变 阳向.1mm
        Dim r As Row
        Dim f As Single
        Dim columnNames() As String
        Dim columnList As String
        Dim i, j As Integer


        If e.Form.Controls("TextBox3").value = Nothing Then

            MessageBox.Show("请输入各金额位的间隔值一般为4或者5毫米")
            e.Form.Controls("TextBox3").Select()
        ElseIf e.Form.Controls("亿位_X").value = Nothing Then
            MessageBox.Show("请输入亿位的横向值,如果不确认可用直尺测试一下到左边的距离")
            e.Form.Controls("亿位_X").Select()
        Else


            columnList = "千万_X,百万_X,十万_X,万位_X,千位_X,百位_X,十位_X,个位_X,角位_X,分位_X"
            r = GlobalProperties.Tables("支票_pconf").Current
            ' The gap text is converted to Single when it is assigned, so decimal gaps such as 4.5
            ' are kept.
            f = e.Form.Controls("TextBox3").text

            columnNames = columnList.Split(",") '将定义的自符串变成数组
            If e.Form.Controls("CheckBox3").checked = True Then

                ' Each digit is placed one gap further right than the previous one. For example,
                ' 亿位_X=30 with a gap of 5 gives 千万_X=35, 百万_X=40, and so on up to 分位_X=80 for i=9.
                ' Computed fields are greyed to mark them as derived.
                For i = 0 To columnNames.Length - 1 '将定义的数组循环判断

                    r(columnNames(i)) = r.Item("亿位_X") + f * (i + 1)
                    e.Form.Controls(columnNames(i)).BackColor = Color.Gainsboro

                Next
            End If
            ' When CheckBox3 is unticked, all ten derived fields are emptied on the form, set to 0
            ' in the row, and returned to a white background.
            If e.Form.Controls("CheckBox3").checked = False Then
                For j = 0 To columnNames.Length - 1 '将定义的数组循环判断
                    e.Form.Controls(columnNames(j)).value = Nothing
                    r(columnNames(j)) = 0
                    e.Form.Controls(columnNames(j)).BackColor = Color.White
                Next
            End If

        End If
    End Sub

End Module
