' Foxtable form event handlers that reach tables and controls by name. Several format bound
' amounts through GetDigit, and others check input before saving, fill combo lists from the "data"
' connection, fill a row from bank lookups, or export query results through an Excel template. The
' handlers share no state of their own. Handlers ending in the same code, such as Enter_192c3813
' and Validating_192c3813, go with the same control, and text comparisons ignore case under Option
' Compare Text.
Option Compare Text
Imports Foxtable
Imports Foxtable.XLS

Partial Public Module UserCode

    Public Sub DataFormat_18d0c0e7(ByVal e As Foxtable.BindingEventArgs)
        ' Replaces the bound value with GetDigit's result for position index 6 and the ￥ argument;
        ' the other DataFormat handlers differ only in this index.
        e.Value = Foxtable.ChineseFunctions.GetDigit(e.Value, 6, "￥")
    End Sub

    Public Sub Click_1910e285(ByVal e As Foxtable.ControlEventArgs)
        ' Checks stop at the first gap: unchecked CheckBox1 requires name, bank, account, province
        ' and city in that order, checked requires only the name. Only a Nothing value counts as
        ' missing.
        If e.Form.Controls("CheckBox1").checked = False Then
            If e.Form.Controls("TextBox1").value Is Nothing Then
                MessageBox.Show("请输入单位全称", "提示", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                e.Form.Controls("TextBox1").Select()
            ElseIf e.Form.Controls("TextBox9").value Is Nothing Then
                MessageBox.Show("请输入开户行", "提示", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                e.Form.Controls("TextBox9").Select()
            ElseIf e.Form.Controls("TextBox8").value Is Nothing Then
                MessageBox.Show("请输入银行账号", "提示", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                e.Form.Controls("TextBox8").Select()
            ElseIf e.Form.Controls("ComboBox1").value Is Nothing Then
                MessageBox.Show("请输入单位所在省份", "提示", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                e.Form.Controls("ComboBox1").Select()
            ElseIf e.Form.Controls("ComboBox2").value Is Nothing Then
                MessageBox.Show("请输入单位所在市", "提示", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                e.Form.Controls("ComboBox2").Select()
            Else
                ' Saving happens only after every required field passed; the success box follows
                ' the Save call.
                GlobalProperties.DataTables("客户资料").Save()
                MessageBox.Show("保存成功", "恭喜", MessageBoxButtons.OK, MessageBoxIcon.Asterisk)
            End If
        ElseIf e.Form.Controls("TextBox1").value Is Nothing Then
            MessageBox.Show("请输入单位全称", "提示", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            e.Form.Controls("TextBox1").Select()
        Else
            GlobalProperties.DataTables("客户资料").Save()
            MessageBox.Show("保存成功", "恭喜", MessageBoxButtons.OK, MessageBoxIcon.Asterisk)
        End If
    End Sub

    Public Sub Enter_192c3813(ByVal e As Foxtable.ControlEventArgs)
        ' Both the account in TextBox2 and the check type must be non-empty before the database is
        ' queried.
        If e.Form.Controls("TextBox2").value <> "" AndAlso e.Form.Controls("comboBox4").value <> "" Then
            Dim Cmd As New SQLCommand()
            Cmd.ConnectionName = "data"
            ' Lists only unused numbers (使用否 = false) for this account and check type; single
            ' quotes in both values are doubled so they stay inside the SQL literals.
            Cmd.CommandText = "select * from {支票号码} where 开户行账号 = '" & Replace(Convert.ToString(e.Form.Controls("TextBox2").value), "'", "''") & "' and 使用否 = false and 支票类型 = '" & Replace(Convert.ToString(e.Form.Controls("ComboBox4").value), "'", "''") & "'"
            Dim dt As Foxtable.DataTable = Cmd.ExecuteReader()
            e.Sender.combolist = dt.GetComboListString("支票号码")
        Else
            MessageBox.Show("请选择支票类型和出票行后,再选择票据号码")
            ' Focus goes to ComboBox1, not to either empty field.
            e.Form.Controls("ComboBox1").Select()
        End If
    End Sub

    Public Sub Validating_192c3813(ByVal e As Foxtable.ControlEventArgs)
        ' A checked CheckBox2 skips the lookup, so once the user accepts a temporary number the
        ' prompt does not return.
        If e.Form.Controls("CheckBox2").checked = False Then
            Dim 支票号 As String
            支票号 = e.Form.Controls("ComboBox5").value
            If 支票号 <> "" Then
                ' Looks the typed number up in the loaded 支票号码 table rather than the database; an
                ' empty value skips the check.
                Dim r1 = GlobalProperties.DataTables("支票号码").Find("支票号码 = '" + Replace(支票号, "'", "''") + "'")
                If r1 Is Nothing Then
                    If MessageBox.Show("您输入的支票号码在系统中不存在,如果是临时开具,稍后请点击<是>,否则请点击下拉箭头选择支票号或者手工输入!", "提示信息:输入的单位不存在", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes Then
                        ' Yes marks the number as temporary, and either answer puts focus back on
                        ' ComboBox5.
                        e.Form.Controls("CheckBox2").checked = True
                        e.Form.Controls("ComboBox5").Select()
                    Else
                        e.Form.Controls("ComboBox5").Select()
                    End If
                End If
            End If
        End If
    End Sub

    Public Sub DataFormat_19f6a1ae(ByVal e As Foxtable.BindingEventArgs)
        e.Value = Foxtable.ChineseFunctions.GetDigit(e.Value, 1, "￥")
    End Sub

    Public Sub Enter_1a4e1158(ByVal e As Foxtable.ControlEventArgs)
        Dim Cmd As New SQLCommand()
        Cmd.ConnectionName = "data"
        ' DISTINCT drops repeated 用途 values, and the list is rebuilt on each entry, so changes to
        ' {用途} appear the next time focus arrives.
        Cmd.CommandText = "SELECT DISTINCT 用途 From {用途}"
        Dim dt As Foxtable.DataTable = Cmd.ExecuteReader()
        e.Sender.ComboList = dt.GetComboListString("用途")
    End Sub

    Public Sub DataFormat_1a9d138c(ByVal e As Foxtable.BindingEventArgs)
        e.Value = Foxtable.ChineseFunctions.GetDigit(e.Value, 3, "￥")
    End Sub

    Public Sub Click_1aaa4c69(ByVal e As Foxtable.ControlEventArgs)
        GlobalProperties.Forms("用途维护").Open()
    End Sub

    Public Sub DataFormat_1acc6a83(ByVal e As Foxtable.BindingEventArgs)
        e.Value = Foxtable.ChineseFunctions.GetDigit(e.Value, 0, "￥")
    End Sub

    Public Sub AfterLoad_1ae9e122(ByVal e As Foxtable.FormEventArgs)
        ' With no rows there is no current record, so neither checkbox is set; 普通 checks CheckBox1
        ' and any other value checks CheckBox2.
        If GlobalProperties.Tables("电汇单").Rows.Count > 0 Then
            Dim 汇款方式 As String
            汇款方式 = GlobalProperties.Tables("电汇单").Current.Item("汇款方式")
            If 汇款方式 = "普通" Then
                e.Form.Controls("CheckBox1").checked = True
            Else
                e.Form.Controls("CheckBox2").checked = True
            End If
        End If
        e.Form.DisableXButton()
        Dim Row As Foxtable.DataRow = GlobalProperties.DataTables("系统设置").Find("列名 = '单位名称'")
        Dim Text As String = e.Form.Text
        ' When reg is False the title carries zcts; otherwise it names the holder from the 单位名称
        ' row of 系统设置.
        If GlobalProperties.Vars.Var("reg") = False Then
            e.Form.Text = Text & "----------------" & GlobalProperties.Vars.Var("zcts")
        Else
            e.Form.Text = Text & "---------------本软件授权给:" & Row("列值") & "使用!"
        End If

    End Sub

    Public Sub Click_1b88b0d3(ByVal e As Foxtable.ControlEventArgs)
        ' Only a change to checked opens 新密码; unchecking does nothing.
        If e.Sender.Checked Then
            GlobalProperties.Forms("新密码").Open()
        End If
    End Sub

    Public Sub CheckedChanged_1bebf247(ByVal e As Foxtable.ControlEventArgs)
        ' Ten digit columns, 角位_Y through 亿位_Y, whose control names match the column names.
        Dim field As String = "角位_Y,个位_Y,十位_Y,百位_Y,千位_Y,万位_Y,十万_Y,百万_Y,千万_Y,亿位_Y"
        Dim i As Integer
        Dim row As Row = GlobalProperties.Tables("电汇_pconf").Current
        Dim columnNames As String() = field.Split(","c)
        ' First every column copies 分位_Y and its control turns grey; if CheckBox5 is unchecked the
        ' next loop undoes this, clearing each control, storing 0 and restoring white.
        For i = 0 To columnNames.Length - 1
            row.Item(columnNames(i)) = e.Form.Controls("分位_Y").value
            e.Form.Controls(columnNames(i)).BackColor = Color.Gainsboro
        Next
        If e.Form.Controls("CheckBox5").checked = False Then
            For i = 0 To columnNames.Length - 1
                e.Form.Controls(columnNames(i)).value = Nothing
                row.Item(columnNames(i)) = 0
                e.Form.Controls(columnNames(i)).BackColor = Color.White
            Next
        End If
    End Sub

    Public Sub Click_1c4b55c5(ByVal e As Foxtable.ControlEventArgs)
        ' An empty result table stops the export before any file is touched.
        If GlobalProperties.Tables("zpcx_条件选择_Table1").Rows.Count = 0 Then
            MessageBox.Show("请查询出结果后再执行导出操作!")
            Return
        End If
        ' The template in Attachments stays unchanged; the built report is written to the Reports
        ' folder under the same name.
        Dim Book As New Book(GlobalProperties.ProjectPath + "Attachments\支票查询.xls")
        Dim ReportFile As String = GlobalProperties.ProjectPath + "Reports\支票查询.xls"
        Dim FirstSheet As Sheet = Book.Sheets(0)
        '把数据源的标记替换成实际导出的表名
        FirstSheet(3, 0).Value = "<zpcx_条件选择_Table1>"
        Book.Build()
        '保存报表文件
        Book.Save(ReportFile)

        '打开刚保存的报表文件
        Dim proc As New Foxtable.Process()
        proc.File = ReportFile
        proc.Start()
    End Sub


    Public Sub Click_1c8dd0b0(ByVal e As Foxtable.ControlEventArgs)
        e.Form.Close()
    End Sub

    Public Sub Click_1ca5a6ec(ByVal e As Foxtable.ControlEventArgs)
        ' Replaces any earlier sort on this table; Click_1e4d990a sorts the same table by 收款人.
        GlobalProperties.Tables("支票修改列表_table1").Sort = "开票日期"
    End Sub

    Public Sub SelectedIndexChanged_1cb24b19(ByVal e As Foxtable.ControlEventArgs)
        Dim Box As Foxtable.WinForm.ComboBox = e.Form.Controls("ComboBox1")

        Dim Cmd As New SQLCommand
        Cmd.ConnectionName = "data"
        ' One command is reused for three lookups keyed by the chosen branch name: its 所属行, that
        ' bank in 银行列表, then its account number.
        Cmd.CommandText = "Select 所属行 from {开户行} where 开户行名='" & Replace(Convert.ToString(Box.Value), "'", "''") & "'"
        Dim 行名 As String = Cmd.ExecuteScalar()

        Cmd.CommandText = "select 行名 from {银行列表} where 行名='" + Replace(行名, "'", "''") + "'"
        ' The query returns 行名 itself, so both labels show the bank name when it exists in 银行列表
        ' and nothing when it does not; the same query runs once per label.
        e.Form.Controls("Label11").text = Cmd.ExecuteScalar()
        e.Form.Controls("Label08").text = Cmd.ExecuteScalar()

        Cmd.CommandText = "select 银行账号 from {开户行} where 开户行名 = '" & Replace(Convert.ToString(Box.Value), "'", "''") & "'"
        Dim Row As Row = GlobalProperties.Tables("支票").Current
        ' Writes the branch's account into 付款行账号 of the current 支票 row.
        Row.Item("付款行账号") = Cmd.ExecuteScalar()
    End Sub

    Public Sub Enter_1cb24b19(ByVal e As Foxtable.ControlEventArgs)
        Dim Cmd As New SQLCommand()
        Cmd.ConnectionName = "data"
        ' Without DISTINCT, repeated branch names appear repeatedly in the list.
        Cmd.CommandText = "SELECT 开户行名 From {开户行}"
        Dim dt As Foxtable.DataTable = Cmd.ExecuteReader()
        e.Sender.ComboList = dt.GetComboListString("开户行名")
    End Sub

    Public Sub TextChanged_1cbcd62a(ByVal e As Foxtable.ControlEventArgs)
        ' Label09 shows the sender's text followed by 存根, but only when ComboBox4 has a value.
        If e.Form.Controls("ComboBox4").value IsNot Nothing Then
            e.Form.Controls("Label09").text = e.Sender.Value & "存根"
        End If
    End Sub

    Public Sub DataFormat_1d5bec05(ByVal e As Foxtable.BindingEventArgs)
        e.Value = Foxtable.ChineseFunctions.GetDigit(e.Value, 8, "￥")
    End Sub

    Public Sub Click_1de4442b(ByVal e As Foxtable.ControlEventArgs)
        ' Swaps the clicked display for the 金额 editor and moves focus into it.
        e.Sender.Visible = False
        e.Form.Controls("金额").Visible = True
        e.Form.Controls("金额").Select()
    End Sub

    ''' <summary>
    ''' Shows the month of 开票日期 in capital numerals and reads the 显示零 setting on every format call.
    ''' October gives 零壹拾 in both modes; months 1 and 2 get a leading 零 with 显示零 = 是.
    ''' </summary>
    Public Sub DataFormat_1df5e2bf(ByVal e As Foxtable.BindingEventArgs)
        ' The month comes from the current 贷记凭证 row, not from e.Value.
        Dim R1 As Row = GlobalProperties.Tables("贷记凭证").Current
        Dim 显示零 As String
        Dim Cmd As New SQLCommand
        Cmd.ConnectionName = "data"
        ' Any 列值 other than exactly 是, including Nothing when no row matches, takes the second
        ' branch.
        Cmd.CommandText = "select 列值 FROM [系统设置] WHERE 列名 = '显示零'"
        显示零 = Cmd.ExecuteScalar()
        ' With 显示零 = 是, months 1 and 2 get a leading 零 and 3 to 9 go through CCNumber. Otherwise
        ' months 3 to 9 are spelled out explicitly.
        If 显示零 = "是" Then
            Select Case R1.Item("开票日期").month
                Case "12"
                    e.Value = "壹拾贰"
                Case "11"
                    e.Value = "壹拾壹"
                Case "10"
                    e.Value = "零壹拾"
                Case "1", "2"
                    e.Value = "零" & Foxtable.ChineseFunctions.CCNumber(R1.Item("开票日期").month)
                Case Else
                    ' Example: with 显示零 = 是, month 7 reaches here and becomes CCNumber(7), while
                    ' month 2 above becomes 零 followed by CCNumber(2).
                    e.Value = Foxtable.ChineseFunctions.CCNumber(R1.Item("开票日期").month)
            End Select
        Else
            Select Case R1.Item("开票日期").month
                Case "12"
                    e.Value = "壹拾贰"
                Case "11"
                    e.Value = "壹拾壹"
                Case "10"
                    e.Value = "零壹拾"
                Case "9"
                    e.Value = "玖"
                Case "8"
                    e.Value = "捌"
                Case "7"
                    e.Value = "柒"
                Case "6"
                    e.Value = "陆"
                Case "5"
                    e.Value = "伍"
                Case "4"
                    e.Value = "肆"
                Case "3"
                    e.Value = "叁"
                Case Else
                    ' Only months 1 and 2 reach this case, so in this mode they get no leading 零.
                    e.Value = Foxtable.ChineseFunctions.CCNumber(R1.Item("开票日期").month)
            End Select
        End If

    End Sub


    Public Sub Click_1e257fee(ByVal e As Foxtable.ControlEventArgs)
        If GlobalProperties.Tables("电汇单条件查询_Table1").Rows.Count = 0 Then
            MessageBox.Show("请查询出结果后再执行导出操作!")
            Return
        End If
        Dim Book As New Book(GlobalProperties.ProjectPath + "Attachments\电汇单查询.xls")
        Dim ReportFile As String = GlobalProperties.ProjectPath + "Reports\电汇单查询.xls"
        Dim FirstSheet As Sheet = Book.Sheets(0)
        '把数据源的标记替换成实际导出的表名
        FirstSheet(3, 0).Value = "<电汇单条件查询_Table1>"
        Book.Build()
        '保存报表文件
        Book.Save(ReportFile)
        '打开刚保存的报表文件
        Dim proc As New Foxtable.Process()
        proc.File = ReportFile
        proc.Start()
    End Sub

    Public Sub Click_1e4d990a(ByVal e As Foxtable.ControlEventArgs)
        GlobalProperties.Tables("支票修改列表_table1").Sort = "收款人"
    End Sub

    Public Sub Click_1e6d121a(ByVal e As Foxtable.ControlEventArgs)
        '删除原凭证
        If GlobalProperties.Tables("贷记凭证").Rows.Count > 0 Then
            If MessageBox.Show("是否删除当前单据?", "提示", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes Then
                GlobalProperties.Tables("贷记凭证").Current.Delete()
            Else

            End If

        End If
    End Sub

    Public Sub DataFormat_1e980ecc(ByVal e As Foxtable.BindingEventArgs)
        ' Same formatting as the other DataFormat handlers, with position index 5.
        e.Value = Foxtable.ChineseFunctions.GetDigit(e.Value, 5, "￥")
    End Sub

End Module
