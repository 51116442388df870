Option Compare Text
Imports Foxtable
Imports System.Security.Cryptography

Partial Public Module UserCode


#Region "用户代码"
#Region "格式窗口常时"
    ''' <summary>
    ''' Shows the registration state and today's date when the form loads. The registration text
    ''' counts only if decrypting it with the 单位名称 value gives this computer's ID.
    ''' </summary>
    Public Sub AfterLoad_1eb833f8(ByVal e As Foxtable.FormEventArgs)
        Dim mysql As New SQLCommand
        mysql.ConnectionName = "data"
        mysql.CommandText = "select 列值 from {系统设置} where 列名='注册码'"
        Dim zccx As String = mysql.ExecuteScalar
        mysql.CommandText = "select 列值 FROM {系统设置} WHERE 列名 = '单位名称'"
        Dim myname As String = mysql.ExecuteScalar
        ' Under VB string comparison a Nothing result counts as empty, so a missing 注册码 row takes
        ' the unregistered branch.
        If zccx > "" Then '如果已注册

            If Foxtable.EncryptFunction.DecryptText(zccx, "YOUR_REGISTRATION_KEY", myname) = Foxtable.GlobalProperties.ComputerId Then

                ' The cheque print handler reads Vars("reg") and adds its watermark only while
                ' this is False.
                GlobalProperties.Vars.Var("reg") = True
                ' ExecuteScalar reruns the last CommandText, which is the 单位名称 query, so the label
                ' shows the unit name and not the registration code.
                e.Form.Controls("Label3").text = "本程序授权给:" & mysql.ExecuteScalar & "使用"
            Else
                e.Form.Controls("Label3").text = "提示:本软件尚未注册!金额超过5000会有水印"
            End If
        Else

            e.Form.Controls("Label3").text = "提示:本软件尚未注册!金额超过5000会有水印"
        End If
        Dim today As Date = Date.Today
        ' DayOfWeek counts from Sunday as 0, so index 0 is 日. A Wednesday gives 3 and prints 星期三.
        Dim cnnums As String = "日一二三四五六"
        e.Form.Controls("label4").text = "今天是:[" & Date.Today.Year & "年" & Date.Today.Month & "月" & Date.Today.Day & "日,星期" & cnnums(today.DayOfWeek) & "]"
        ' With the X button disabled, the form can close only through its own controls.
        e.Form.DisableXButton()

    End Sub

    Public Sub BeforeClose_1ee9fcfc(ByVal e As Foxtable.FormEventArgs)
        ' Setting Cancel keeps the form open while the current table holds unsaved changes.
        If CurrentTable.DataTable.HasChanges Then
            MessageBox.Show("有未保存的数据,请先保存再退出")
            e.Cancel = True
        End If
    End Sub

    Public Sub DataFormat_1eff58a9(ByVal e As Foxtable.BindingEventArgs)
        ' Only the day of the bound date is shown, padded to two digits, so the 5th shows as "05".
        ' A Nothing value is left as it is.
        If e.Value IsNot Nothing Then e.Value = Format(e.Value.day, "00")
    End Sub

    Public Sub DataFormat_1f6c6cf7(ByVal e As Foxtable.BindingEventArgs)
        If e.Value IsNot Nothing Then e.Value = Format(e.Value.day, "00")
    End Sub

    Public Sub CheckedChanged_1fa2444f(ByVal e As Foxtable.ControlEventArgs)
        ' Both the spacing and the 千万_X start position are needed before any digit position can be
        ' derived.
        If e.Form.Controls("TextBox1").value = Nothing Then
            MessageBox.Show("请输入各金额位的间隔值一般为4或者5毫米")
            e.Form.Controls("TextBox1").Select()

        ElseIf e.Form.Controls("千万_X").value = Nothing Then
            MessageBox.Show("请输入亿位的横向值,如果不确认可用直尺测试一下到左边的距离")
            e.Form.Controls("千万_X").Select()

        Else

            Dim columnNames As String()
            Dim t As Integer = 0
            Dim columnList As String = "百万_X,十万_X,万位_X,千位_X,百位_X,十位_X,个位_X,角位_X,分位_X"
            Dim row As Row = Tables("贷记_pconf").Current
            ' The text is converted implicitly to Single, so it must hold a number.
            Dim gap As Single = e.Form.Controls("TextBox1").text
            columnNames = columnList.Split(",")
            If e.Form.Controls("CheckBox2").checked = True Then
                For t = 0 To columnNames.Length - 1
                    ' Each position sits one gap further right than the one before, so the list
                    ' must run from the highest digit to the lowest. With 千万_X = 20 and a gap of
                    ' 4, 百万_X = 24, and 分位_X = 20 + 4 × 9 = 56.
                    row(columnNames(t)) = row("千万_X") + gap * (1 + t)
                    e.Form.Controls(columnNames(t)).BackColor = Color.Gainsboro
                Next
            End If
            ' Unticking sets all nine positions to 0, including values typed by hand, and restores
            ' the white background.
            If e.Form.Controls("CheckBox2").checked = False Then
                For t = 0 To columnNames.Length - 1
                    e.Form.Controls(columnNames(t)).value = Nothing
                    row(columnNames(t)) = 0
                    e.Form.Controls(columnNames(t)).BackColor = Color.White
                Next
            End If


        End If

    End Sub

    Public Sub AfterLoad_20139f8c(ByVal e As Foxtable.FormEventArgs)
        ' "88" marks the default layout row. When no row holds it, a blank row is added for the
        ' user to fill in.
        Dim foundPos As Integer = Tables("贷记_pconf").Find("88")
        If foundPos > -1 Then

            Tables("贷记_pconf").Position = foundPos
        Else
            MessageBox.Show("没有找到默认参数,本次系统将自动增加默认格式,请输入默认值!", "提示信息", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Tables("贷记_pconf").AddNew()

        End If
        e.Form.DisableXButton()
    End Sub

    Public Sub KeyDown_20139f8c(ByVal e As Foxtable.ControlKeyEventArgs)

    End Sub

    Public Sub DataFormat_2017cd42(ByVal e As Foxtable.BindingEventArgs)
        ' Position 0 is the 个位 digit in the print routine's mapping, so this box shows the units
        ' digit of the amount.
        e.Value = GetDigit(e.Value, 0, "￥"c)

    End Sub

    ''' <summary>
    ''' Resets every query condition on the form, both dates, the text box and the three combos, to
    ''' Nothing.
    ''' </summary>
    Public Sub Click_2033ca65(ByVal e As Foxtable.ControlEventArgs)
        Dim userDate1 As Foxtable.WinForm.DateTimePicker = e.Form.Controls("DateTimePicker1")
        Dim userDate2 As Foxtable.WinForm.DateTimePicker = e.Form.Controls("DateTimePicker2")

        Dim userText1 As Foxtable.WinForm.TextBox = e.Form.Controls("TextBox1")
        Dim userNumCbo1 As Foxtable.WinForm.NumericComboBox = e.Form.Controls("NumericComboBox1")
        Dim userNumCbo2 As Foxtable.WinForm.NumericComboBox = e.Form.Controls("NumericComboBox2")
        Dim userCbo4 As Foxtable.WinForm.ComboBox = e.Form.Controls("ComboBox4")
        userDate1.Value = Nothing
        userDate2.value = Nothing
        userText1.Value = Nothing

        userNumCbo1.Value = Nothing
        userNumCbo2.Value = Nothing
        userCbo4.Value = Nothing
    End Sub

    ''' <summary>
    ''' Opens the layout editor for the current 贷记凭证 row's 内码.
    ''' </summary>
    Public Sub Click_2038f2ca(ByVal e As Foxtable.ControlEventArgs)
        Dim row As Row = Tables("贷记凭证").Current
        Dim innerCode As String = row("内码")
        Dim mypos As Integer
        With Tables("贷记_pconf")
            ' The search starts just after the current layout row and wraps round. A result below
            ' zero means no layout row has this 内码.
            mypos = .FindRow("[内码]='" & innerCode & "'", .Position + 1, True)

            If mypos >= 0 Then

                Tables("贷记_pconf").Position = mypos
                Forms("贷记格式修改").Open()
            Else
                MessageBox.Show("未找到对应行的打印参数,请在弹出的窗口中添加!")
                ' The new row is added before the add form opens, so that form edits the new row.
                .AddNew()
                Forms("贷记格式添加").Open()

            End If
        End With
    End Sub

    Public Sub DataFormat_2089c258(ByVal e As Foxtable.BindingEventArgs)
        ' Only the year of the bound date is shown.
        If e.Value IsNot Nothing Then e.Value = e.Value.year
    End Sub

    ''' <summary>
    ''' Does the same reset as the other clear button, on its own form.
    ''' </summary>
    Public Sub Click_20cb646b(ByVal e As Foxtable.ControlEventArgs)
        Dim userDate1 As Foxtable.WinForm.DateTimePicker = e.Form.Controls("DateTimePicker1")

        Dim userDate2 As Foxtable.WinForm.DateTimePicker = e.Form.Controls("DateTimePicker2")

        Dim userText1 As Foxtable.WinForm.TextBox = e.Form.Controls("TextBox1")
        Dim userNumCbo1 As Foxtable.WinForm.NumericComboBox = e.Form.Controls("NumericComboBox1")
        Dim userNumCbo2 As Foxtable.WinForm.NumericComboBox = e.Form.Controls("NumericComboBox2")
        Dim userCbo4 As Foxtable.WinForm.ComboBox = e.Form.Controls("ComboBox4")
        userDate1.Value = Nothing
        userDate2.value = Nothing
        userText1.Value = Nothing

        userNumCbo1.Value = Nothing
        userNumCbo2.Value = Nothing
        userCbo4.Value = Nothing
    End Sub

    Public Sub Click_2132a2da(ByVal e As Foxtable.ControlEventArgs)
        Dim fieldNames As String()
        Dim t As Integer = 0
        Dim fieldList As String = "年_X,年_Y,月_X,月_Y,日_X,日_Y,收款人_X,收款人_Y,付款行_X,付款行_Y,账号_X,账号_Y,金额_X,金额_Y,用途_X,用途_Y,密码_X,密码_Y,年副_X,年副_Y,月副_X,月副_Y,日副_X,日副_Y,收款人副_X,收款人副_Y,金额副_X,金额副_Y,用途副_X,用途副_Y,附加信息_X,附加信息_Y,分位_X,分位_Y,角位_X,角位_Y,个位_X,个位_Y,十位_X,十位_Y,百位_X,百位_Y,千位_X,千位_Y,万位_X,万位_Y,十万_X,十万_Y,百万_X,百万_Y,千万_X,千万_Y,亿位_X,亿位_Y"
        fieldNames = fieldList.Split(",")
        For t = 0 To fieldNames.Length - 1
            ' Stops at the first empty field in list order and focuses it, so each click reports
            ' one field.
            If e.Form.Controls(fieldNames(t)).value Is Nothing Then
                MessageBox.Show(fieldNames(t) & "不能为空,请检查")
                e.Form.Controls(fieldNames(t)).Select()
                Exit Sub

            End If
        Next
        ' Only a modified layout row triggers the confirmation. Answering No cancels and keeps the
        ' form open.
        If GlobalProperties.Tables("支票_pconf").Current.DataRow.RowState <> Foxtable.DataRowState.Unchanged Then
            If (MessageBox.Show("确认要修改默认位置参数吗,慎重考虑,不推荐自己修改?", "提示", MessageBoxButtons.YesNo, MessageBoxIcon.Question)) = DialogResult.Yes Then
                GlobalProperties.DataTables("支票_pconf").Save()
                e.Form.Close()
            Else
                e.Cancel = True
                Exit Sub
            End If
        Else
            e.Form.Close()

        End If
        ' Both closing paths reach this save and the Load(True) reload.
        GlobalProperties.DataTables("支票_pconf").Save()
        GlobalProperties.DataTables("支票_pconf").Load(True)

    End Sub


#End Region

#Region "密码管理窗口代码"
    ''' <summary>
    ''' Clears the password only when the MD5 hash of the typed text matches the stored 密码 value. On
    ''' a match it turns off 启用密码 and empties the stored hash.
    ''' </summary>
    Public Sub Click_21631852(ByVal e As Foxtable.ControlEventArgs)
        Dim pwdBox As Foxtable.WinForm.TextBox = e.Form.Controls("TextBox1")
        Dim cmd As New SQLCommand
        cmd.ConnectionName = "data"
        cmd.CommandText = "select 列值 from {系统设置} WHERE 列名 = '密码'"
        ' A Nothing value also compares equal to "" here, so an empty box only asks for the old
        ' password.
        If pwdBox.Value <> "" Then
            If Foxtable.EncryptFunction.MD5Encrypt(pwdBox.Value) <> cmd.ExecuteScalar Then
                MessageBox.Show("输入的密码不正确,请重新输入")
            Else
                ' The two updates run in this order: first the password check is turned off, then
                ' the stored hash is emptied.
                cmd.CommandText = "update {系统设置}  set 列值='否'  WHERE 列名 = '启用密码'"
                cmd.ExecuteScalar()
                cmd.CommandText = "update {系统设置}  set 列值='' WHERE 列名 = '密码'"
                cmd.ExecuteScalar()
                MessageBox.Show("密码已清除")
                e.Form.Close()

            End If
        Else
            MessageBox.Show("请输入原密码!")
        End If
    End Sub

    Public Sub DataFormat_21c03ee3(ByVal e As Foxtable.BindingEventArgs)
        ' Only the year of the bound date is shown.
        If e.Value IsNot Nothing Then e.Value = e.Value.year
    End Sub

    Public Sub DataFormat_220b7d37(ByVal e As Foxtable.BindingEventArgs)
        ' Position 4 is the 万位 digit in the print routine's mapping.
        e.Value = GetDigit(e.Value, 4, "￥"c)

    End Sub

    Public Sub DataFormat_2214a095(ByVal e As Foxtable.BindingEventArgs)
        ' Position 6 is the 百万 digit in the print routine's mapping.
        e.Value = GetDigit(e.Value, 6, "￥"c)

    End Sub

#End Region


#End Region

End Module
