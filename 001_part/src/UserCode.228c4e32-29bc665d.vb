' Event handlers for Foxtable forms that set up and use print templates for the 支票, 电汇 and 贷记
' forms, plus a 进账单 query window. Lookup controls refill their drop-down lists from the "data"
' connection on each focus, and customer names are checked against 客户资料 when the user leaves the
' field. The template forms work on the Current row of a *_pconf table. On load, the 电汇 form moves
' to the row holding "88" in column 0, or adds a blank row. Its save button later stamps 内码 with
' "88", so the next load finds that row again. The close buttons read the Current row's RowState
' to decide whether to save, discard by reloading, or cancel.
Option Compare Text

Imports Foxtable

Partial Public Module UserCode

    ''' <summary>
    ''' Copies the combo's value into the label on every text change, so the label always shows the
    ''' latest selection.
    ''' </summary>
    Public Sub TextChanged_228c4e32(ByVal e As Foxtable.ControlEventArgs)
        e.Form.Controls("Label5").text = e.Form.Controls("ComboBox2").value
    End Sub

    ''' <summary>
    ''' Runs the query each time the control gets focus, so 用途 values added since the form opened
    ''' appear without reopening it. DISTINCT keeps repeated values out of the list.
    ''' </summary>
    Public Sub Enter_228c4e32(ByVal e As Foxtable.ControlEventArgs)
        Dim cmd As New Foxtable.SQLCommand
        cmd.ConnectionName = "data"
        cmd.CommandText = "SELECT DISTINCT 用途 From {用途}"
        Dim dt = cmd.ExecuteReader()
        '添加下拉列表
        e.Sender.ComboList = dt.GetComboListString("用途", "", "")
    End Sub

    Public Sub DataFormat_229632e3(ByVal e As Foxtable.BindingEventArgs)
        ' The only difference from DataFormat_2522be69 is the second GetDigit argument: 8 here, 1
        ' there. Both use the "￥" symbol.
        e.Value = ChineseFunctions.GetDigit(e.Value, 8, "￥")
    End Sub

    Public Sub AfterLoad_229ee775(ByVal e As Foxtable.FormEventArgs)
        ' Searches for "88" from row 0 in column index 0. A result of -1 means no row matched,
        ' which leads to the AddNew branch.
        Dim rowIndex = Tables("电汇_pconf").Find("88", 0, 0, False, False, True)
        If rowIndex > -1 Then
            '有此行，将查询条件行转到找到行
            Tables("电汇_pconf").Position = rowIndex
        Else
            '没有此行，新添默认行
            MessageBox.Show("没有找到默认参数,本次系统将自动增加默认格式,请输入默认值!", "提示信息", Windows.Forms.MessageBoxButtons.OK, Windows.Forms.MessageBoxIcon.Error)
            ' The new blank row becomes Current, so the save handler Click_28ee1a5b later fills it
            ' in and stamps it with "88".
            Tables("电汇_pconf").AddNew()
        End If
        '再禁用窗口中的X关闭按钮
        e.Form.DisableXButton()
    End Sub

    Public Sub AfterLoad_23500424(ByVal e As Foxtable.FormEventArgs)
        '禁用窗口中的X关闭按钮
        e.Form.DisableXButton()

        ' Reads the licensee name from the 系统设置 row whose 列名 is '单位名称'. Its 列值 is used only when
        ' Vars("reg") is True.
        Dim Row_系统设置单位名称 As DataRow = DataTables("系统设置").Find("列名 = '单位名称'", "", 0)
        Dim x_Formname As String = e.Form.Text

        ' When Vars("reg") is False, the title gets Vars("zcts") appended instead of the licensee
        ' name.
        If Vars("reg") = False Then
            e.Form.Text = x_Formname & "----------------" & Vars("zcts")
        Else
            e.Form.Text = x_Formname & "---------------本软件授权给:" & Row_系统设置单位名称("列值") & "使用!"
        End If


        '隐藏检查测试文本
        e.Form.Controls("TextBox3").Visible = False
        e.Form.Controls("TextBox7").Visible = True
    End Sub

    ''' <summary>
    ''' Same refresh-on-focus pattern as Enter_228c4e32, listing distinct customer names.
    ''' </summary>
    Public Sub Enter_24cc5424(ByVal e As Foxtable.ControlEventArgs)
        Dim cmd As New Foxtable.SQLCommand
        cmd.ConnectionName = "data"
        cmd.CommandText = "SELECT DISTINCT 单位名称 From {客户资料}"
        Dim dt = cmd.ExecuteReader()
        '添加下拉列表
        e.Sender.ComboList = dt.GetComboListString("单位名称", "", "")
    End Sub

    Public Sub Validating_24cc5424(ByVal e As Foxtable.ControlEventArgs)
        Dim customerName As String = e.Form.Controls("出票人全称").value
        If customerName <> "" Then
            ' Doubling single quotes keeps the name valid inside the quoted filter, e.g. A'B
            ' becomes 'A''B'. An empty name skips the lookup entirely.
            Dim Row_客户资料 As DataRow = DataTables("客户资料").Find("单位名称 = '" & customerName.Replace("'", "''") & "'", "", 0)

            If Row_客户资料 Is Nothing Then

                MessageBox.Show("您输入的客户名称在系统中不存在,请点击右边的<...>按钮添加单位后再选择此单位!", _
                                "提示信息:输入的单位不存在", Windows.Forms.MessageBoxButtons.OK, Windows.Forms.MessageBoxIcon.Information)

                ' Puts focus back on the field after the message. e.Cancel is not set, so leaving
                ' the field is not actually blocked.
                e.Form.Controls("出票人全称").Select()

            End If
        End If
    End Sub

    Public Sub Click_24d2a2be(ByVal e As Foxtable.ControlEventArgs)
        ' With no rows in 电汇_pconf the button does nothing, because the Current row would not
        ' exist.
        If DataTables("电汇_pconf").DataRows.Count > 0 Then
            '退出电汇模板设置窗体时.
            '如果数据源表有修改状态的数据行，则提示用户是否不保存退出
            If Tables("电汇_pconf").Current.DataRow.RowState <> DataRowState.Unchanged Then
                If MessageBox.Show("确认不保存退出吗?", "提示", _
                                 Windows.Forms.MessageBoxButtons.YesNo, Windows.Forms.MessageBoxIcon.Question) = Windows.Forms.DialogResult.Yes Then
                    ' The form closes first, and then Load(False) restores the in-memory rows to
                    ' their last saved state, discarding the edits.
                    e.Form.Close()
                    '提问时选择的是YES,关闭窗体并将内存的值恢复到上次保存时的状态
                    DataTables("电汇_pconf").Load(False)
                Else
                    '提问时选择的是NO，设置参数终止窗体的关闭
                    e.Cancel = True
                End If
            Else
                '没有修改状态的行时,直接关闭窗体
                e.Form.Close()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Uses 1 where DataFormat_229632e3 and DataFormat_28ddfff5 pass 8.
    ''' </summary>
    Public Sub DataFormat_2522be69(ByVal e As Foxtable.BindingEventArgs)
        '财务模板大写金额-后面带位数的
        e.Value = ChineseFunctions.GetDigit(e.Value, 1, "￥")
    End Sub

    Public Sub CheckedChanged_263487dd(ByVal e As Foxtable.ControlEventArgs)
        ' Both guards show a hint, move focus to the empty control and exit before any position is
        ' computed.
        If e.Form.Controls("TextBox1").value = Nothing Then
            MessageBox.Show("请输入各金额位的间隔值一般为4或者5毫米")
            e.Form.Controls("TextBox1").Select()
            Exit Sub
        End If
        If e.Form.Controls("亿位_X").value = Nothing Then
            MessageBox.Show("请输入亿位的横向值,如果不确认可用直尺测试一下到左边的距离")
            e.Form.Controls("亿位_X").Select()
            Exit Sub
        End If

        ' The order matters: the i-th name gets 亿位_X + spacing*(i+1). For example, with 亿位_X = 20
        ' and spacing 4.5, 千万_X becomes 24.5, 万位_X becomes 38 and 分位_X becomes 65.
        Dim Moneystr As String = "千万_X,百万_X,十万_X,万位_X,千位_X,百位_X,十位_X,个位_X,角位_X,分位_X"
        ' Writes to the Current row of 支票_pconf; CheckedChanged_2872ac53 is identical except it
        ' targets 电汇_pconf.
        Dim currentRow = Tables("支票_pconf").Current
        ' The text is converted implicitly to Single, so a value such as "4.5" is used as a
        ' number.
        Dim spacing As Single = e.Form.Controls("TextBox1").text
        Dim x_Money() As String = Moneystr.Split(",")
        Dim i As Integer

        If e.Form.Controls("CheckBox2").checked = True Then
            For i = 0 To x_Money.Length - 1
                currentRow.Item(x_Money(i)) = currentRow.Item("亿位_X") + (spacing * (i + 1))
                ' A grey background marks fields whose values were computed rather than typed.
                e.Form.Controls(x_Money(i)).BackColor = Color.Gainsboro
            Next
        End If

        If e.Form.Controls("CheckBox2").checked = False Then


            ' Unchecking resets every derived position to 0, clears the control and restores a
            ' white background.
            For i = 0 To x_Money.Length - 1
                e.Form.Controls(x_Money(i)).value = Nothing

                currentRow.Item(x_Money(i)) = 0
                e.Form.Controls(x_Money(i)).BackColor = Color.White
            Next

        End If


    End Sub

    Public Sub Click_265ce610(ByVal e As Foxtable.ControlEventArgs)
        ' Opens the customer list, the form the validation messages direct the user to for adding
        ' a missing unit.
        Forms("客户列表").Open()
    End Sub

    Public Sub Click_268ec9d1(ByVal e As Foxtable.ControlEventArgs)
        ' Lists every required field; the loop stops at the first empty one.
        Dim CheckControls As String = "长度,宽度,年_X,年_Y,月_X,月_Y,日_X,日_Y,收款人_X,收款人_Y,付款行_X,付款行_Y,账号_X,账号_Y,金额_X,金额_Y,用途_X,用途_Y,密码_X,密码_Y,年副_X,年副_Y,月副_X,月副_Y,日副_X,日副_Y,收款人副_X,收款人副_Y,金额副_X,金额副_Y,用途副_X,用途副_Y,附加信息_X,附加信息_Y,分位_X,分位_Y,角位_X,角位_Y,个位_X,个位_Y,十位_X,十位_Y,百位_X,百位_Y,千位_X,千位_Y,万位_X,万位_Y,十万_X,十万_Y,百万_X,百万_Y,千万_X,千万_Y,亿位_X,亿位_Y"
        Dim x_control() As String = CheckControls.Split(",")
        Dim i As Integer
        For i = 0 To x_control.Length - 1
            ' Is Nothing matches only a null value, unlike the = Nothing tests in the
            ' CheckedChanged handlers, which also match an empty string.
            If e.Form.Controls(x_control(i)).value Is Nothing Then
                MessageBox.Show(x_control(i) & "不能为空,请检查")
                e.Form.Controls(x_control(i)).Select()
                Exit Sub
            End If
        Next
        '退出支票模板设置窗体时.
        '如果数据源表有修改状态的数据行，则提示用户是否保存
        If Tables("支票_pconf").Current.DataRow.RowState <> DataRowState.Unchanged Then
            ' On Yes the table is saved and the form closed. On No the handler exits early, so the
            ' reload at the end is skipped.
            If MessageBox.Show("当前配置参数已经修改,是否保存?", "提示", _
                             Windows.Forms.MessageBoxButtons.YesNo, Windows.Forms.MessageBoxIcon.Question) = Windows.Forms.DialogResult.Yes Then
                DataTables("支票_pconf").Save()
                e.Form.Close()
            Else
                '提问时选择的是NO，设置参数终止窗体的关闭
                e.Cancel = True
                Exit Sub
            End If
        Else
            '没有修改状态的行时,直接关闭窗体
            e.Form.Close()
        End If
        ' Reached after both the save path and the unchanged path, always after the form has
        ' already closed.
        DataTables("支票_pconf").Load(True)
    End Sub

    Public Sub Click_2694c6f8(ByVal e As Foxtable.ControlEventArgs)
        Dim keyword As String = CStr(e.Form.Controls("TextBox1").Text)
        Dim Table_开户行列表 As Table = Tables("开户行列表_table1")
        If keyword = "" Then
            Table_开户行列表.Filter = ""
        Else
            ' Wraps the keyword in * wildcards and doubles its quotes, e.g. 工商 gives the filter
            ' 开户行名 Like '*工商*'. An empty keyword clears the filter and shows all rows.
            keyword = "'*" & keyword.Replace("'", "''") & "*'"
            Table_开户行列表.Filter = "开户行名 Like " & keyword & " "
        End If

    End Sub

    Public Sub DataFormat_26c3dba3(ByVal e As Foxtable.BindingEventArgs)
        ' The day comes from the Current row of 贷记凭证, not from e.Value. The comparisons with "10",
        ' "20" and "30" rely on implicit string-to-number conversion.
        Dim currentRow As Row = Tables("贷记凭证").Current
        ' Days 1 to 9 and the whole tens get the "零" prefix. For example, day 20 becomes "零"
        ' plus CCNumber(20), while day 25 is passed through without it.
        If currentRow.Item("开票日期").day < 10 OrElse currentRow.Item("开票日期").day = "10" OrElse _
         currentRow.Item("开票日期").day = "20" OrElse _
         currentRow.Item("开票日期").day = "30" Then
            '日期为10的时候显示为零十,20显示为零二十.
            e.Value = "零" & ChineseFunctions.CCNumber(currentRow.Item("开票日期").day)
        Else
            '其他的日期显示为汉字如二十五
            e.Value = ChineseFunctions.CCNumber(currentRow.Item("开票日期").day)
        End If

    End Sub

    Public Sub Enter_280fb86c(ByVal e As Foxtable.ControlEventArgs)
        Dim cmd As New Foxtable.SQLCommand
        cmd.ConnectionName = "data"
        ' Unlike the other lookups there is no DISTINCT here, so an account stored in several rows
        ' appears several times in the list.
        cmd.CommandText = "SELECT 银行账号 From {开户行}"
        Dim dt = cmd.ExecuteReader()
        '添加下拉列表
        e.Sender.ComboList = dt.GetComboListString("银行账号", "", "")
    End Sub
    ''' <summary>
    ''' Same close logic as Click_24d2a2be, applied to 贷记_pconf.
    ''' </summary>
    Public Sub Click_28726091(ByVal e As Foxtable.ControlEventArgs)
        If DataTables("贷记_pconf").DataRows.Count > 0 Then
            '退出贷记模板设置窗体时.
            '如果数据源表有修改状态的数据行，则提示用户是否不保存退出
            If Tables("贷记_pconf").Current.DataRow.RowState <> DataRowState.Unchanged Then
                If MessageBox.Show("确认不保存退出吗?", "提示", _
                                 Windows.Forms.MessageBoxButtons.YesNo, Windows.Forms.MessageBoxIcon.Question) = Windows.Forms.DialogResult.Yes Then
                    e.Form.Close()
                    '提问时选择的是YES,关闭窗体并将内存的值恢复到上次保存时的状态
                    DataTables("贷记_pconf").Load(False)
                Else
                    '提问时选择的是NO，设置参数终止窗体的关闭
                    e.Cancel = True
                End If
            Else
                '没有修改状态的行时,直接关闭窗体
                e.Form.Close()
            End If
        End If
    End Sub

    Public Sub CheckedChanged_2872ac53(ByVal e As Foxtable.ControlEventArgs)
        If e.Form.Controls("TextBox1").value = Nothing Then
            MessageBox.Show("请输入各金额位的间隔值一般为4或者5毫米")
            e.Form.Controls("TextBox1").Select()
            Exit Sub
        End If
        If e.Form.Controls("亿位_X").value = Nothing Then
            MessageBox.Show("请输入亿位的横向值,如果不确认可用直尺测试一下到左边的距离")
            e.Form.Controls("亿位_X").Select()
            Exit Sub
        End If

        Dim Moneystr As String = "千万_X,百万_X,十万_X,万位_X,千位_X,百位_X,十位_X,个位_X,角位_X,分位_X"
        Dim currentRow = Tables("电汇_pconf").Current
        Dim spacing As Single = e.Form.Controls("TextBox1").text
        Dim x_Money() As String = Moneystr.Split(",")
        Dim i As Integer

        If e.Form.Controls("CheckBox2").checked = True Then
            For i = 0 To x_Money.Length - 1
                currentRow.Item(x_Money(i)) = currentRow.Item("亿位_X") + (spacing * (i + 1))
                e.Form.Controls(x_Money(i)).BackColor = Color.Gainsboro
            Next
        End If

        If e.Form.Controls("CheckBox2").checked = False Then


            For i = 0 To x_Money.Length - 1
                e.Form.Controls(x_Money(i)).value = Nothing

                currentRow.Item(x_Money(i)) = 0
                e.Form.Controls(x_Money(i)).BackColor = Color.White
            Next

        End If

    End Sub

    ''' <summary>
    ''' Same GetDigit call with 8 as DataFormat_229632e3, used for the 支票 template.
    ''' </summary>
    Public Sub DataFormat_28ddfff5(ByVal e As Foxtable.BindingEventArgs)
        '支票模板大写金额-后面带位数的
        e.Value = ChineseFunctions.GetDigit(e.Value, 8, "￥")
    End Sub

    Public Sub DataFormat_28e7217d(ByVal e As Foxtable.BindingEventArgs)
        Dim currentRow As Row = Tables("支票").Current
        ' A null 开票日期 leaves the field blank. Otherwise the month is padded to two digits, e.g.
        ' March gives "03".
        If currentRow.IsNull("开票日期") Then
            e.Value = Nothing
        Else
            e.Value = Format(e.Value.month, "00")
        End If
    End Sub

    Public Sub Click_28ee1a5b(ByVal e As Foxtable.ControlEventArgs)
        ' These are the 电汇 template fields that must be filled before saving.
        Dim CheckControls As String = "汇入行名_X,附加信息_X,附加信息_Y,亿位_Y,千万_Y,百万_Y,类型_PT_X,类型_PT_Y,十万_Y,万位_Y,千位_Y,百位_Y,十位_Y,个位_Y,角位_Y,分位_Y,亿位_X,千万_X,百万_X,十万_X,万位_X,千位_X,百位_X,十位_X,个位_X,角位_X,分位_X,密码_Y,金额大写_Y,汇入行名_Y,汇入市_Y,汇入省_Y,收款账号_Y,收款人_Y,汇出行名_Y,汇款市_Y,汇款省_Y,汇款账号_Y,汇款人_Y,日_Y,月_Y,密码_X,金额大写_X,汇入市_X,汇入省_X,收款账号_X,收款人_X,汇出行名_X,汇款市_X,汇款省_X,汇款账号_X,汇款人_X,日_X,月_X,年_Y,年_X,类型_JJ_X,类型_JJ_Y"
        Dim x_control() As String = CheckControls.Split(",")
        Dim i As Integer
        For i = 0 To x_control.Length - 1
            If e.Form.Controls(x_control(i)).value Is Nothing Then
                MessageBox.Show(x_control(i) & "不能为空,请检查")
                e.Form.Controls(x_control(i)).Select()
                Exit Sub
            End If
        Next
        '退出电汇模板设置窗体时.
        '如果数据源表有修改状态的数据行，则提示用户是否保存
        If Tables("电汇_pconf").Current.DataRow.RowState <> DataRowState.Unchanged Then
            If MessageBox.Show("当前配置参数已经修改,是否保存?", "提示", _
                             Windows.Forms.MessageBoxButtons.YesNo, Windows.Forms.MessageBoxIcon.Question) = Windows.Forms.DialogResult.Yes Then
                ' After this save, execution continues to the stamping block below, so the row is
                ' saved a second time with 内码 and 格式名称 set.
                DataTables("电汇_pconf").Save()
            Else
                '提问时选择的是NO，设置参数终止窗体的关闭
                e.Cancel = True
                Exit Sub
            End If
        Else
            '没有修改状态的行时,直接关闭窗体
            e.Form.Close()
            Exit Sub
        End If
        ' Stamping 内码 with "88" is what lets AfterLoad_229ee775 find this row as the default on
        ' the next load.
        Tables("电汇_pconf").Current.Item("内码") = "88"
        Tables("电汇_pconf").Current.Item("格式名称") = "电汇单默认格式"
        DataTables("电汇_pconf").Save()
        ' Reloads after the save, before the confirmation message and the close.
        DataTables("电汇_pconf").Load(True)
        MessageBox.Show("保存成功")
        e.Form.Close()
    End Sub

    Public Sub AfterLoad_292dc466(ByVal e As Foxtable.FormEventArgs)
        ' The default query range runs from 30 days before today up to today.
        e.Form.Controls("DateTimePicker1").value = DateTime.Today.AddDays(-30)
        e.Form.Controls("DateTimePicker2").value = DateTime.Today
        ' Shows only rows whose 内码 is 999999 until a query sets a different filter.
        Tables("进账单条件查询_table1").Filter = "[内码]=999999"
        Tables("进账单条件查询_table1").AutoSizeCols(2)
        e.Form.Controls("Label3").Visible = False
        e.Form.BaseForm.WindowState = FormWindowState.Maximized
    End Sub

    Public Sub TextChanged_2987ab76(ByVal e As Foxtable.ControlEventArgs)
        e.Form.Controls("Label3").text = e.Form.Controls("ComboBox3").value
    End Sub

    Public Sub Enter_2987ab76(ByVal e As Foxtable.ControlEventArgs)
        Dim cmd As New Foxtable.SQLCommand
        cmd.ConnectionName = "data"
        cmd.CommandText = "SELECT DISTINCT 单位名称 From {客户资料}"
        Dim dt = cmd.ExecuteReader()
        '添加下拉列表
        e.Sender.ComboList = dt.GetComboListString("单位名称", "", "")
    End Sub

    ''' <summary>
    ''' The lookup runs only while CheckBox1 is unchecked.
    ''' </summary>
    Public Sub Validating_2987ab76(ByVal e As Foxtable.ControlEventArgs)
        '进账单条件查询窗口的校验客户
        If e.Form.Controls("CheckBox1").checked = False Then
            Dim customerName As String = e.Form.Controls("ComboBox3").value
            If customerName <> "" Then
                Dim Row_客户资料 As DataRow = DataTables("客户资料").Find("单位名称 = '" & customerName.Replace("'", "''") & "'", "", 0)

                If Row_客户资料 Is Nothing Then

                    If MessageBox.Show("您输入的客户名称在系统中不存在,如果是个人单位稍后请点击<是>,否则请点击<否>然后在右边的<...>按钮添加单位后再选择此单位!", _
                                    "提示信息:输入的单位不存在", Windows.Forms.MessageBoxButtons.YesNo, Windows.Forms.MessageBoxIcon.Question) = Windows.Forms.DialogResult.Yes Then

                        ' Answering Yes checks CheckBox1, so later validations skip the lookup for
                        ' this entry. Both answers return focus to the combo.
                        e.Form.Controls("CheckBox1").checked = True
                        e.Form.Controls("ComboBox3").Select()

                    Else

                        e.Form.Controls("ComboBox3").Select()

                    End If

                End If
            End If
        End If
    End Sub

    Public Sub Click_29bc665d(ByVal e As Foxtable.ControlEventArgs)
        ' Opens the 整体偏移 form.
        Forms("整体偏移").Open()
    End Sub

End Module
