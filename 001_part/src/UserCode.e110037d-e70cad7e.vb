Option Compare Text

Imports Foxtable
Imports Foxtable.GlobalProperties

Partial Public Module UserCode


    '请在此输入事件代码

    Public Sub Click_e110037d(ByVal e As Foxtable.ControlEventArgs)

        ' Builds the 支票 format key from the chosen bank and cheque type and refuses a key already
        ' used by another row. It then checks that every position field is filled before saving
        ' and reloading 支票_pconf.
        Dim bankCombo As Foxtable.WinForm.ComboBox

        bankCombo = e.Form.Controls("ComboBox2")

        Dim slipTypeCombo As Foxtable.WinForm.ComboBox
        slipTypeCombo = e.Form.Controls("ComboBox1")

        Dim slipTypeCode As String
        Dim slipTypeName As String

        If slipTypeCombo.Value IsNot Nothing AndAlso bankCombo.Value IsNot Nothing Then

            ' Any type other than 现金支票 is treated as 转账支票. 现金支票 gives the code "01" and every
            ' other type gives "02".
            If slipTypeCombo.Value = "现金支票" Then
                slipTypeCode = Format(1, "00")
                slipTypeName = "现金支票"
            Else
                slipTypeCode = Format(2, "00")
                slipTypeName = "转账支票"
            End If
        Else
            MessageBox.Show("请选择开户行和票据类型")
            e.Form.Controls("ComboBox1").Select()
            Exit Sub
        End If

        Dim SQLCMD As New SQLCommand

        SQLCMD.ConnectionName = "data"
        ' The bank's 序号 comes from 银行列表 by its name. With 序号 "3" and 现金支票, the key becomes "301".
        SQLCMD.CommandText = "select 序号 from {银行列表} where 行名='" & CStr(bankCombo.Value).Replace("'", "''") & "'"

        Dim bankNo As String
        bankNo = SQLCMD.ExecuteScalar


        Dim Row1 As Foxtable.Row
        Row1 = Tables("支票_pconf").Current

        Dim Row2 As Foxtable.Row
        For Each Row2 In Tables("支票_pconf").Rows
            ' Rows are compared by DataRow so the current row is skipped, and re-saving an
            ' existing format with an unchanged key is not taken as a duplicate. The string
            ' comparison follows Option Compare Text.
            If bankNo & slipTypeCode = Row2("内码") AndAlso Not Row2.DataRow.Equals(Row1.DataRow) Then
                MessageBox.Show("当前格式编号已经存在,不能重复添加,请修改!")
                Exit Sub
            End If
        Next
        ' The key and the name are written before the required-field loop, so they stay on the row
        ' even when a field below is blank and the save is skipped.
        Row1("内码") = bankNo & slipTypeCode

        Row1("格式名称") = bankCombo.Value & "-" & slipTypeName '格式名称=银行行名+-+票据格式内容

        '--------以上是判断必输值,第一个值是内码,第二值是格式名称,这段代码不能动,下面是要输入的项目---------

        Dim requiredFields As String
        Dim items() As String
        Dim i As Integer

        requiredFields = "长度,宽度,年_X,年_Y,月_X,月_Y,日_X,日_Y,收款人_X,收款人_Y,付款行_X,付款行_Y,账号_X,账号_Y,金额_X,金额_Y,用途_X,用途_Y,密码_X,密码_Y,年副_X,年副_Y,月副_X,月副_Y,日副_X,日副_Y,收款人副_X,收款人副_Y,金额副_X,金额副_Y,用途副_X,用途副_Y,附加信息_X,附加信息_Y,分位_X,分位_Y,角位_X,角位_Y,个位_X,个位_Y,十位_X,十位_Y,百位_X,百位_Y,千位_X,千位_Y,万位_X,万位_Y,十万_X,十万_Y,百万_X,百万_Y,千万_X,千万_Y,亿位_X,亿位_Y"


        items = requiredFields.Split(",")

        ' The first blank field stops the handler with focus on it. The control names double as
        ' the column names shown in the message.
        For i = 0 To items.Length - 1
            If e.Form.Controls(items(i)).value Is Nothing Then
                MessageBox.Show(items(i) & "不能为空,请检查")
                e.Form.Controls(items(i)).Select()
                Exit Sub
            End If
        Next
        DataTables("支票_pconf").Save()
        DataTables("支票_pconf").Load(True)
    End Sub

    Public Sub Click_e16db494(ByVal e As Foxtable.ControlEventArgs)
        ' When there are no edits the form closes at once. Answering No discards the current row's
        ' edits and closes. Answering Yes only reminds the user to press Save and leaves the form
        ' open.
        If Tables("进账单").Current.DataRow.RowState <> Foxtable.DataRowState.Unchanged Then
            If MessageBox.Show("当前单据已经修改过,是否保存当前单据?", "提示", MessageBoxButtons.YesNo, MessageBoxIcon.Information) = Windows.Forms.DialogResult.No Then
                Tables("进账单").Current.Reject()
            Else
                MessageBox.Show("请点击<保存>按钮保存", "提示", MessageBoxButtons.OK, MessageBoxIcon.Information)
                Exit Sub
            End If
        End If
        e.Form.Close()

    End Sub
    Public Sub Click_e1871580(ByVal e As Foxtable.ControlEventArgs)
        Dim today As Date
        Dim monthAgo As Date
        Dim halfyear As Date
        today = Date.Today
        monthAgo = today.AddDays(-30)
        halfyear = today.AddDays(-180)

        ' RadioButton1 limits the list to the last 180 days and RadioButton2 to the last 30. Any
        ' other choice clears the filter.
        If e.Form.Controls("RadioButton1").checked = True Then
            Tables("贷记凭证修改列表_Table1").Filter = "[开票日期]>='" & halfyear & "'"
        ElseIf e.Form.Controls("RadioButton2").checked = True Then
            Tables("贷记凭证修改列表_Table1").Filter = "[开票日期]>='" & monthAgo & "'"
        Else
            Tables("贷记凭证修改列表_Table1").Filter = ""
        End If
    End Sub

    Public Sub Click_e19db1a7(ByVal e As Foxtable.ControlEventArgs)
        Forms("客户列表").Open()
    End Sub

    Public Sub Enter_e1ed559f(ByVal e As Foxtable.ControlEventArgs)
        Dim SQLCMD As New SQLCommand
        Dim defaultDT As Foxtable.DataTable
        SQLCMD.ConnectionName = "data"
        SQLCMD.CommandText = "SELECT DISTINCT 单位名称 From {客户资料}"

        defaultDT = SQLCMD.ExecuteReader

        ' This is the same 单位名称 list as the other customer combo boxes, rebuilt from 客户资料 every
        ' time the box gets focus.
        e.Sender.ComboList = defaultDT.GetComboListString("单位名称", "", "")
        Exit Sub

    End Sub

    Public Sub Click_e204a93c(ByVal e As Foxtable.ControlEventArgs)
        Dim xpass1 As String
        Dim xpass2 As String

        xpass1 = e.Form.Controls("TextBox1").value
        xpass2 = e.Form.Controls("TextBox2").value

        ' Both boxes must be non-empty and equal. The stored value is the MD5Encrypt result, which
        ' is what the login handler compares against.
        If xpass1 = "" Or xpass2 = "" Then
            MessageBox.Show("请输入新密码!", "提示信息")
            Exit Sub
        End If


        If xpass1 = xpass2 Then
            Dim MMsqlcmd As New SQLCommand
            MMsqlcmd.ConnectionName = "data"
            MMsqlcmd.CommandText = "update {系统设置} set 列值= '" & EncryptFunction.MD5Encrypt(xpass1) & "' WHERE 列名 = '密码'"
            MMsqlcmd.ExecuteScalar()
            MessageBox.Show("密码修改成功", "恭喜")

            ' The password is written first. Only after that is 启用密码 set to 是, and then the form
            ' closes.
            MMsqlcmd.CommandText = "update {系统设置} set 列值= '是' WHERE 列名 = '启用密码'"
            MMsqlcmd.ExecuteScalar()
            e.Form.Close()
        Else
            MessageBox.Show("输入的二次密码不一致,请重新输入!", "密码不一致", MessageBoxButtons.OK, MessageBoxIcon.Error)

            Exit Sub
        End If

    End Sub


    Public Sub Click_e285950e(ByVal e As Foxtable.ControlEventArgs)
        ' This is the same swap as the other amount displays, but focus is not moved to 金额.
        e.Sender.Visible = False
        e.Form.Controls("金额").Visible = True
    End Sub

    Public Sub Click_e29d66b5(ByVal e As Foxtable.ControlEventArgs)
        Dim a As String
        Dim sqlcmd As SQLCommand
        a = "一旦初始化,数据将全部删除,数据将全部丢失,请谨慎操作,初始前必须提前备份数据!此过程不可逆!"

        ' After a Yes, every row of the business and reference tables is cleared, each layout
        ' table keeps only its template rows, and four 系统设置 entries are reset. Declining sets
        ' Cancel and changes nothing.
        If MessageBox.Show(a, "提示", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.Yes Then
            DataTables("支票").DataRows.Clear(True)
            DataTables("电汇单").DataRows.Clear(True)
            DataTables("进账单").DataRows.Clear(True)
            DataTables("贷记凭证").DataRows.Clear(True)

            DataTables("银行列表").DataRows.Clear(True)
            DataTables("开户行").DataRows.Clear(True)
            DataTables("客户资料").DataRows.Clear(True)
            DataTables("用途").DataRows.Clear(True)
            DataTables("支票号码").DataRows.Clear(True)

            Dim srows As List(Of Foxtable.DataRow)
            Dim srow1 As Foxtable.DataRow
            Dim srow2 As Foxtable.DataRow
            Dim srow3 As Foxtable.DataRow
            Dim srow4 As Foxtable.DataRow

            ' 支票_pconf keeps the row with 内码 8888. The other three layout tables keep 77 and 88,
            ' the rows the format lists hide and the 电汇 layout reset copies from.
            srows = DataTables("支票_pconf").Select("[内码] <> '8888'")
            For Each srow1 In srows
                srow1.Delete()
            Next
            ' Each layout table's deletes are saved before the next table is handled.
            DataTables("支票_pconf").Save()
            DataTables("支票_pconf").Load(True)


            srows = DataTables("电汇_pconf").Select("[内码] <> '88' and [内码]<>'77'")
            For Each srow2 In srows
                srow2.Delete()
            Next
            DataTables("电汇_pconf").Save()
            DataTables("电汇_pconf").Load(True)


            srows = DataTables("进账_pconf").Select("[内码] <> '88' and [内码]<>'77'")
            For Each srow3 In srows
                srow3.Delete()
            Next
            DataTables("进账_pconf").Save()
            DataTables("进账_pconf").Load(True)

            srows = DataTables("贷记_pconf").Select("[内码] <> '88' and [内码]<>'77'")
            For Each srow4 In srows
                srow4.Delete()
            Next

            DataTables("贷记_pconf").Save()
            DataTables("贷记_pconf").Load(True)

            sqlcmd = New SQLCommand
            sqlcmd.ConnectionName = "data"
            ' 单位名称, 密码 and 注册码 are emptied, and 启用密码 is set to 否.
            sqlcmd.CommandText = "update {系统设置} set 列值='' where 列名='单位名称'"
            sqlcmd.ExecuteScalar()

            sqlcmd.CommandText = "update {系统设置} set 列值='否' where 列名='启用密码'"
            sqlcmd.ExecuteScalar()

            sqlcmd.CommandText = "update {系统设置} set 列值='' where 列名='密码'"
            sqlcmd.ExecuteScalar()

            sqlcmd.CommandText = "update {系统设置} set 列值='' where 列名='注册码'"
            sqlcmd.ExecuteScalar()


            MessageBox.Show("系统初始化成功!", "提示!")
        Else
            e.Cancel = True
        End If
    End Sub

    Public Sub Click_e2a97649(ByVal e As Foxtable.ControlEventArgs)
        ' With no rows there is no prompt and no delete. Otherwise the current 银行列表 row is deleted
        ' only after a Yes.
        If Tables("银行列表").Rows.Count > 0 Then
            Dim Row As Foxtable.Row
            Row = Tables("银行列表").Current
            If MessageBox.Show("确认要删此行吗?", "提示", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.Yes Then
                Row.Delete()
            Else
                e.Cancel = True
            End If
        End If
    End Sub

    Public Sub DataFormat_e2ca7c4f(ByVal e As Foxtable.BindingEventArgs)
        ' A null value is left alone. Any date becomes its month as two digits, so March shows as
        ' 03.
        If e.Value IsNot Nothing Then e.Value = Format(e.Value.month, "00")
    End Sub

    Public Sub AfterLoad_e2ffa252(ByVal e As Foxtable.FormEventArgs)
        ' As in the 进账 format list, the template rows 77 and 88 are hidden and the rest are sorted
        ' by 内码.
        Tables("电汇格式列表_table1").Filter = "[内码] not in ('77','88')"
        Tables("电汇格式列表_table1").Sort = "内码"
        Tables("电汇格式列表_table1").AutoSizeCols(2)
    End Sub

    Public Sub DataFormat_e38d05ca(ByVal e As Foxtable.BindingEventArgs)
        ' Position 3 is the third integer digit counted from the units. Here the symbol is passed
        ' as a Char rather than a String.
        e.Value = ChineseFunctions.GetDigit(e.Value, 3, "￥"c)

    End Sub

    Public Sub Click_e3b28d91(ByVal e As Foxtable.ControlEventArgs)
        Forms("贷记凭证修改列表").Open()
    End Sub

    Public Sub AfterLoad_e3f4aff0(ByVal e As Foxtable.FormEventArgs)
        ' The title-bar close button is disabled when the form loads.
        e.Form.DisableXButton()
    End Sub

    Public Sub Click_e41bf138(ByVal e As Foxtable.ControlEventArgs)
        Forms("客户列表").Open()

    End Sub

    Public Sub DataFormat_e426bc9c(ByVal e As Foxtable.BindingEventArgs)
        e.Value = ChineseFunctions.GetDigit(e.Value, 1, "￥"c)
    End Sub
    Public Sub CheckedChanged_e506d0dd(ByVal e As Foxtable.ControlEventArgs)
        If e.Sender.Checked = True Then
            Dim today As Date
            Dim halfyear As Date
            Dim zfstate As String
            today = Date.Today
            halfyear = today.AddDays(-180)

            Dim sqlcmd As New SQLCommand
            sqlcmd.ConnectionName = "data"
            sqlcmd.CommandText = "select 列值 from {系统设置} where 列名='显示作废单据'"
            '如果选择了"显示本年内全部作废单据",那么可以允许显示作废单据
            zfstate = sqlcmd.ExecuteScalar

            ' The 显示作废单据 setting decides whether voided cheques appear. 是 shows every cheque from
            ' the last 180 days, and any other value adds [作废]=false. Unticking the box leaves the
            ' current filter.
            If zfstate = "是" Then
                Tables("支票修改列表_table1").Filter = "[开票日期]>=#" & halfyear & "#"
            Else
                Tables("支票修改列表_table1").Filter = "[开票日期]>=#" & halfyear & "# and [作废]=false"
            End If
            Tables("支票修改列表_table1").AutoSizeCols(2)
        End If

    End Sub

    Public Sub DataFormat_e57e8399(ByVal e As Foxtable.BindingEventArgs)
        e.Value = ChineseFunctions.GetDigit(e.Value, 4, "￥"c)
    End Sub

    Public Sub CheckedChanged_e5876333(ByVal e As Foxtable.ControlEventArgs)
        ' This is the same derivation as the 支票 settings form, but on 电汇_pconf, with the base 亿位_X
        ' read from the current row rather than the box. With 亿位_X = 30 and a spacing of 5, 千万_X =
        ' 35 and 百万_X = 40, up to 分位_X = 80.
        If e.Form.Controls("TextBox3").value = Nothing Then
            MessageBox.Show("请输入各金额位的间隔值一般为4或者5毫米")
            e.Form.Controls("TextBox3").Select()
            Exit Sub
        End If

        If e.Form.Controls("亿位_X").value = Nothing Then
            MessageBox.Show("请输入亿位的横向值,如果不确认可用直尺测试一下到左边的距离")
            e.Form.Controls("亿位_X").Select()
            Exit Sub
        End If

        Dim digitSpacing As Single
        Dim fieldList As String
        Dim fields() As String
        Dim i As Integer
        Dim j As Integer

        fieldList = "千万_X,百万_X,十万_X,万位_X,千位_X,百位_X,十位_X,个位_X,角位_X,分位_X"

        Dim row1 As Foxtable.Row
        row1 = Tables("电汇_pconf").Current

        digitSpacing = e.Form.Controls("TextBox3").text
        fields = fieldList.Split(",")

        If e.Form.Controls("CheckBox6").checked = True Then
            For i = 0 To fields.Length - 1
                row1(fields(i)) = row1("亿位_X") + (digitSpacing * (i + 1))
                '标色
                e.Form.Controls(fields(i)).BackColor = Color.Gainsboro
            Next
        End If

        ' Unticking sets all ten derived columns to 0 and blanks their inputs.
        If e.Form.Controls("CheckBox6").checked = False Then
            For j = 0 To fields.Length - 1
                e.Form.Controls(fields(j)).value = Nothing
                row1(fields(j)) = 0
                '颜色褪去
                e.Form.Controls(fields(j)).BackColor = Color.White
            Next
        End If

    End Sub

    Public Sub CheckedChanged_e5e62a6f(ByVal e As Foxtable.ControlEventArgs)

        Dim fields() As String
        Dim fieldList As String
        Dim i As Integer
        Dim j As Integer

        Dim row1 As Foxtable.Row
        row1 = Tables("进账_pconf").Current

        fieldList = "角位_Y,个位_Y,十位_Y,百位_Y,千位_Y,万位_Y,十万_Y,百万_Y,千万_Y,亿位_Y"
        '先给所有位赋差示后的Y值
        fields = fieldList.Split(",")
        ' Every listed Y is first set to 分位_Y, whichever way the box changed. When the box is
        ' unticked, that copy is then overwritten with 0 and the inputs are cleared, as in the
        ' other 进账 Y-alignment handler.
        For i = 0 To fields.Length - 1
            row1(fields(i)) = e.Form.Controls("分位_Y").value
            '标色
            e.Form.Controls(fields(i)).BackColor = Color.Gainsboro
        Next

        If e.Form.Controls("CheckBox1").checked = False Then
            For j = 0 To fields.Length - 1
                e.Form.Controls(fields(j)).value = Nothing
                row1(fields(j)) = 0
                '颜色褪去
                e.Form.Controls(fields(j)).BackColor = Color.White
            Next
        End If

    End Sub

    Public Sub CheckedChanged_e70cad7e(ByVal e As Foxtable.ControlEventArgs)
        If e.Sender.Checked = True Then
            Dim today As Date
            Dim halfyear As Date

            today = Date.Today
            halfyear = today.AddDays(-180)

            ' Ticking limits the list to the last 180 days. Unticking leaves the filter unchanged.
            Tables("贷记凭证修改列表_table1").Filter = "[开票日期]>=#" & halfyear & "#"
            Tables("贷记凭证修改列表_table1").AutoSizeCols(2)
        End If
    End Sub

End Module
