Option Compare Text

Imports System.Drawing
Imports System.Windows.Forms
Imports Foxtable

Partial Public Module UserCode

    ''' <summary>
    ''' Checks that every required field is filled and that exactly one transfer type is ticked. It
    ''' then looks up the remitting bank's serial through two queries, stores it in 内码 and saves the
    ''' 电汇单 table. Any failed check shows a message and returns before anything is saved.
    ''' </summary>
    Public Sub Click_d3d51c96(ByVal e As Foxtable.ControlEventArgs)

        '人员信息栏位不能为空
        Dim fieldList = "dt_rq,汇款人全称,汇款人账号,汇款人_省,汇款人_市,汇款人行名,金额,收款人全称,收款人账号,收款人省,收款人市,收款人行名"
        ' Captions are matched to fields by position, so both lists must keep the same count and
        ' order. The message for the 金额 field reads 金额大写.
        Dim captionList = "票据日期,汇款人全称,汇款人账号,汇出地点(省),汇出地点(市),汇出行名称,金额大写,收款人全称,收款人账号,收款人(省),收款人(市),收款人行名"
        Dim fields = fieldList.Split(",")
        Dim captions = captionList.Split(",")
        For index = 0 To fields.Length - 1
            ' The first empty field stops the loop and gets focus, and no later check runs.
            If IsNothing(e.Form.Controls(fields(index)).value) Then
                MessageBox.Show(captions(index) & "不能为空,请检查")
                e.Form.Controls(fields(index)).Select()
                Exit Sub
            End If
        Next

        '票据类型的选择
        Dim ck1 As Foxtable.WinForm.CheckBox = e.Form.Controls("CheckBox1")
        Dim ck2 As Foxtable.WinForm.CheckBox = e.Form.Controls("CheckBox2")
        ' Exactly one of the two boxes must be ticked. Neither and both are refused before
        ' anything is written to the row.
        If ck1.Checked = False AndAlso ck2.Checked = False Then
            MessageBox.Show("请选择票据类型是普通还是加急!", "提示", MessageBoxButtons.OK, MessageBoxIcon.Question)
            Exit Sub
        End If
        If ck1.Checked = True AndAlso ck2.Checked = True Then
            MessageBox.Show("只能选择普通或者加急", "提示", MessageBoxButtons.OK)
            Exit Sub
        End If
        ' CheckBox1 means 普通. Neither and both have already been refused, so the Else branch is
        ' reached only when CheckBox2 alone is ticked.
        If ck1.Checked = True Then
            Tables("电汇单").Current("汇款方式") = "普通"
        Else
            Tables("电汇单").Current("汇款方式") = "加急"
        End If
        Dim cmd As New SQLCommand
        cmd.ConnectionName = "data"
        ' The first query maps the branch name chosen on the form to its parent bank name in 开户行.
        ' Single quotes are doubled so that a name containing one stays inside the SQL literal.
        cmd.CommandText = "select 所属行 from {开户行} where 开户行名='" & Replace(CStr(e.Form.Controls("汇款人行名").value), "'", "''") & "'"
        Dim bankName As String = CType(cmd.ExecuteScalar(), String)
        ' The second query maps that bank name to its 序号 in 银行列表, which becomes the voucher's 内码.
        cmd.CommandText = "select 序号 from {银行列表} where 行名='" & Replace(bankName, "'", "''") & "'"
        Dim bankSerial As String = CStr(cmd.ExecuteScalar())
        '把内码插入到电汇单保存
        If bankSerial IsNot Nothing Then
            Tables("电汇单").Current("内码") = bankSerial
            DataTables("电汇单").Save()
        Else
            MessageBox.Show("取内码出错,请检查单位开户行信息是否正确!", "提示信息", MessageBoxButtons.OK, MessageBoxIcon.Question)
            Exit Sub
        End If
        MessageBox.Show("当前单据保存成功", "恭喜", MessageBoxButtons.OK)
    End Sub

    Public Sub DataFormat_d3f764cd(ByVal e As Foxtable.BindingEventArgs)
        e.Value = ChineseFunctions.GetDigit(e.Value, 5, "￥")
    End Sub

    Public Sub Click_d425fb2e(ByVal e As Foxtable.ControlEventArgs)

        '从XLS文件创建一个新的Book
        If Tables("进账单条件查询_Table1").Rows.Count = 0 Then
            MessageBox.Show("请查询出结果后再执行导出操作!")
            Exit Sub
        End If
        ' The workbook is built from a template under Attachments and written to Reports, so the
        ' template file must exist before an export.
        Dim book As New Xls.Book(ProjectPath & "Attachments\" & "进账单查询.xls")
        Dim filename As String = ProjectPath & "Reports\" & "进账单查询.xls"
        '获取第一个Sheet，设置内容
        Dim sheet As Xls.Sheet = book.Sheets(0)
        ' Cell (3, 0) gets the query table's name in angle brackets, and Build fills the rows
        ' currently shown in that filtered table in at that point.
        sheet(3, 0).Value = "<进账单条件查询_Table1>"
        'Sheet中需要用到按明细导出的表

        '构建Book：
        book.Build()

        '保存到Reports目录(必须的)：
        book.Save(filename)

        '打开这个生成的Excel文件：
        Dim p As New Foxtable.Process()
        p.File = filename
        p.Start()

    End Sub

    Public Sub DataFormat_d4306c9a(ByVal e As Foxtable.BindingEventArgs)
        e.Value = ChineseFunctions.GetDigit(e.Value, 4, "￥")
    End Sub

    Public Sub Click_d45248f7(ByVal e As Foxtable.ControlEventArgs)

        ' A blank row is added before the form opens, so the entry form edits that new 电汇单 row as
        ' the current row.
        Tables("电汇单").AddNew()
        Forms("电汇录入").Open(Integer.MaxValue, Integer.MaxValue)
    End Sub

    Public Sub DataFormat_d4a42b10(ByVal e As Foxtable.BindingEventArgs)
        e.Value = ChineseFunctions.GetDigit(e.Value, 2, "￥")
    End Sub

    Public Sub Click_d58ab9da(ByVal e As Foxtable.ControlEventArgs)

        e.Form.Close()
    End Sub

    Public Sub Click_d5ba05e6(ByVal e As Foxtable.ControlEventArgs)

        Forms("贷记格式列表").Open(Integer.MaxValue, Integer.MaxValue)
    End Sub

    Public Sub Click_d70ae523(ByVal e As Foxtable.ControlEventArgs)

        ' When the table has no rows nothing happens and the form stays open.
        If DataTables("电汇_pconf").DataRows.Count > 0 Then
            ' On Yes the form closes and every pending change in 电汇_pconf is rolled back, not just
            ' the current row's. On No, Cancel is set and the edits stay.
            If Tables("电汇_pconf").Current.DataRow.RowState <> Foxtable.DataRowState.Unchanged Then
                If (MessageBox.Show("数据有变动,确认不保存退出吗?", "提示", MessageBoxButtons.YesNo, MessageBoxIcon.Question)) = System.Windows.Forms.DialogResult.Yes Then
                    e.Form.Close()
                    DataTables("电汇_pconf").RejectChanges()
                Else
                    e.Cancel = True
                End If
            Else
                e.Form.Close()
            End If
        End If
    End Sub

    Public Sub Click_d72f7707(ByVal e As Foxtable.ControlEventArgs)

        e.Form.Controls("CheckBox1").checked = False

    End Sub

    Public Sub Click_d77dc491(ByVal e As Foxtable.ControlEventArgs)

        Dim passwordBox As Foxtable.WinForm.TextBox = e.Form.Controls("TextBox1")

        Dim cmd As New SQLCommand
        cmd.ConnectionName = "data"
        ' The stored value is read before the empty-input check. It is compared with the
        ' MD5Encrypt result of the typed text, so the password-change handler must store values
        ' made by that same function.
        cmd.CommandText = "select 列值 from {系统设置} where 列名='密码'"
        Dim storedHash As String
        storedHash = CType(cmd.ExecuteScalar, String)

        If passwordBox.Value Is Nothing Then
            MessageBox.Show("请输入密码", "提示", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Exit Sub
        End If
        ' On a match the login form closes, the init function runs and the background form opens,
        ' in that order.
        If EncryptFunction.MD5Encrypt(passwordBox.Value) = storedHash Then
            Forms("登陆密码").Close()
            Functions.Execute("init")
            Forms("背景").Open(Integer.MaxValue, Integer.MaxValue)
        Else
            ' Vars.Var("cont") is the remaining-tries counter shared across clicks. Each wrong
            ' entry made while it is above zero shows the count and lowers it by one. Once it
            ' reaches zero, the next wrong entry exits the project.
            If Vars.Var("cont") > 0 Then
                MessageBox.Show("您输入的密码不正确,请重新输入!您还有" & Vars.Var("cont") & "次机会!", "提示", MessageBoxButtons.OK, MessageBoxIcon.Hand)
                Vars.Var("cont") = Vars.Var("cont") - 1
                Exit Sub
            Else
                MessageBox.Show("对不起,您输入的密码错误次数已经达到3次,系统将自动退出", "提示信息", MessageBoxButtons.OK, MessageBoxIcon.Hand)
                Syscmd.Project.Exit()
            End If
        End If

    End Sub

    Public Sub Click_d8607c25(ByVal e As Foxtable.ControlEventArgs)

        If DataTables("支票_pconf").DataRows.Count > 0 Then
            ' This works like the 电汇 settings close button, but when the user leaves without
            ' saving, the edits are undone by reloading 支票_pconf with Load(False) instead of
            ' RejectChanges.
            If Tables("支票_pconf").Current.DataRow.RowState <> Foxtable.DataRowState.Unchanged Then
                If (MessageBox.Show("确认不保存退出吗?", "提示", MessageBoxButtons.YesNo, MessageBoxIcon.Question)) = System.Windows.Forms.DialogResult.Yes Then
                    e.Form.Close()
                    DataTables("支票_pconf").Load(False)
                Else
                    e.Cancel = True
                End If
            Else
                e.Form.Close()
            End If
        End If
    End Sub

    Public Sub Click_d8ea75a5(ByVal e As Foxtable.ControlEventArgs)

        Forms("电汇单修改列表").Open(Integer.MaxValue, Integer.MaxValue)
    End Sub

    Public Sub Click_d9dfeff1(ByVal e As Foxtable.ControlEventArgs)

        ' Only TextBox5 is checked. The save then writes every pending change in 用途, not only the
        ' row on this form.
        If IsNothing(e.Form.Controls("TextBox5").value) Then
            MessageBox.Show("请输入种类名称", "提示", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Exit Sub
        End If
        DataTables("用途").Save()
        MessageBox.Show("保存成功")
    End Sub

    Public Sub Click_d9ed67ce(ByVal e As Foxtable.ControlEventArgs)

        Dim t As Table = Tables("进账单条件查询_table1")

        ' The filter starts as Nothing and each filled control appends one clause. Nothing
        ' compares as an empty string, so the first clause gets no leading And. With only
        ' NumericComboBox1 = 100 and NumericComboBox2 = 500 filled, the result is "金额 >= 100 And
        ' 金额 <= 500".
        Dim filterString As String

        Dim dt1 As Foxtable.WinForm.DateTimePicker = e.Form.Controls("DateTimePicker1")
        Dim dt2 As Foxtable.WinForm.DateTimePicker = e.Form.Controls("DateTimePicker2")
        Dim text As Foxtable.WinForm.TextBox = e.Form.Controls("TextBox1")
        Dim number1 As Foxtable.WinForm.NumericComboBox = e.Form.Controls("NumericComboBox1")
        Dim number2 As Foxtable.WinForm.NumericComboBox = e.Form.Controls("NumericComboBox2")
        Dim combo As Foxtable.WinForm.ComboBox = e.Form.Controls("ComboBox4")

        With dt1
            If Not .Value Is Nothing Then
                If filterString > "" Then
                    filterString &= " And "
                End If
                ' Date values are wrapped in # because the filter syntax takes date literals that
                ' way.
                filterString &= "开票日期 >= #" & .Value & "#"
            End If
        End With

        With dt2
            If Not .Value Is Nothing Then
                If filterString > "" Then
                    filterString &= " And "
                End If
                filterString &= "开票日期 <= #" & .Value & "#"
            End If
        End With

        With text
            If Not .Value Is Nothing Then
                If filterString > "" Then
                    filterString &= " And "
                End If
                ' Text values are quoted with doubled single quotes, so a quote inside an account
                ' number or name cannot end the literal.
                filterString &= "收款人_账号 = '" & Replace(CStr(.Value), "'", "''") & "'"
            End If
        End With

        With number1
            If Not .Value Is Nothing Then
                If filterString > "" Then
                    filterString &= " And "
                End If
                filterString &= "金额 >= " & .Value
            End If
        End With

        With number2
            If Not .Value Is Nothing Then
                If filterString > "" Then
                    filterString &= " And "
                End If
                filterString &= "金额 <= " & .Value
            End If
        End With

        With combo
            If Not .Value Is Nothing Then
                If filterString > "" Then
                    filterString &= " And "
                End If
                filterString &= "出票人_全称 = '" & Replace(CStr(.Value), "'", "''") & "'"
            End If
        End With

        t.Filter = filterString
        t.AutoSizeCols(2)
        ' Label3 is hidden when the form loads and only appears here, showing the count of 编号
        ' values among the rows now visible.
        e.Form.Controls("Label3").Visible = True
        e.Form.Controls("Label3").text = "满足条件的结果有:" & Tables("进账单条件查询_table1").Compute("Count(编号)") & "笔"
    End Sub

    Public Sub Click_d9ffcb8a(ByVal e As Foxtable.ControlEventArgs)

        Forms("客户列表").Open(Integer.MaxValue, Integer.MaxValue)
    End Sub

    Public Sub DataFormat_da3903b9(ByVal e As Foxtable.BindingEventArgs)
        e.Value = ChineseFunctions.GetDigit(e.Value, -2, "￥")
    End Sub

    Public Sub DataFormat_daccfb0c(ByVal e As Foxtable.BindingEventArgs)
        e.Value = ChineseFunctions.GetDigit(e.Value, 1, "￥")
    End Sub

    Public Sub DataFormat_db2eb2d2(ByVal e As Foxtable.BindingEventArgs)
        e.Value = ChineseFunctions.GetDigit(e.Value, 1, "￥")
    End Sub

    Public Sub DataFormat_db4071fc(ByVal e As Foxtable.BindingEventArgs)

        Dim r As Row
        ' With an empty table e.Value is left as it came in. Otherwise a null 开票日期 on the current
        ' row blanks the cell, and any other value is replaced by its year. The null test reads
        ' the current row, not e.Value.
        If Tables("支票").Rows.Count > 0 Then
            r = Tables("支票").Current
            If r.IsNull("开票日期") Then
                e.Value = Nothing
            Else
                e.Value = e.Value.year
            End If
        End If
    End Sub

    Public Sub Click_dc2e8a14(ByVal e As Foxtable.ControlEventArgs)

        ' Reverses the mouse-leave swap on the amount box: the words display hides, and the
        ' numeric 金额 box comes back with focus so it can be edited at once.
        e.Sender.Visible = False
        e.Form.Controls("金额").Visible = True
        e.Form.Controls("金额").Select()
    End Sub

    Public Sub Click_dc92b403(ByVal e As Foxtable.ControlEventArgs)

        Tables("电汇_pconf").AddNew()
        Forms("电汇添加格式").Open(Integer.MaxValue, Integer.MaxValue)
    End Sub

    Public Sub CheckedChanged_de1af3f5(ByVal e As Foxtable.ControlEventArgs)

        ' Both the spacing box and 千万_X must be filled, because the loop below adds spacing steps
        ' to 千万_X.
        If e.Form.Controls("TextBox1").value = Nothing Then
            MessageBox.Show("请输入各金额位的间隔值一般为4或者5毫米")
            e.Form.Controls("TextBox1").Select()
            Exit Sub
        End If
        If e.Form.Controls("千万_X").value = Nothing Then
            MessageBox.Show("请输入亿位的横向值,如果不确认可用直尺测试一下到左边的距离")
            e.Form.Controls("千万_X").Select()
            Exit Sub
        End If
        Dim row As Foxtable.Row = Tables("贷记_pconf").Current
        Dim spacing As Single = CType(e.Form.Controls("TextBox1").text, Single)
        Dim colList As String = "百万_X,十万_X,万位_X,千位_X,百位_X,十位_X,个位_X,角位_X,分位_X"
        Dim colNames = colList.Split(",")
        Dim i As Int32
        If e.Form.Controls("CheckBox2").checked = True Then
            For i = 0 To colNames.Length - 1
                ' The base is read from the current row, and the nine columns start at 百万_X. With
                ' 千万_X = 20 and a spacing of 4, 百万_X = 24 and 十万_X = 28, up to 分位_X = 56.
                row(colNames(i)) = row("千万_X") + spacing * (i + 1)
                e.Form.Controls(colNames(i)).BackColor = Color.Gainsboro
            Next
        End If
        ' Unticking sets the nine derived columns to 0 and blanks their inputs. 千万_X itself is
        ' kept.
        If e.Form.Controls("CheckBox2").checked = False Then
            For i = 0 To colNames.Length - 1
                e.Form.Controls(colNames(i)).value = Nothing
                row(colNames(i)) = 0
                e.Form.Controls(colNames(i)).BackColor = Color.White
            Next
        End If
    End Sub

    Public Sub TextChanged_de1ff569(ByVal e As Foxtable.ControlEventArgs)

        e.Form.Controls("Label5").text = e.Form.Controls("ComboBox2").value
    End Sub

    Public Sub Enter_de1ff569(ByVal e As Foxtable.ControlEventArgs)

        Dim cmd As New SQLCommand
        cmd.ConnectionName = "data"
        ' The list is rebuilt from the database each time the box gets focus, so 用途 entries saved
        ' elsewhere appear without reopening the form.
        cmd.CommandText = "SELECT DISTINCT 用途 From {用途}"
        Dim dt As Foxtable.DataTable = cmd.ExecuteReader
        e.Sender.ComboList = dt.GetComboListString("用途")
    End Sub

    Public Sub Enter_de4175b9(ByVal e As Foxtable.ControlEventArgs)

        Dim cmd As New SQLCommand
        cmd.ConnectionName = "data"
        cmd.CommandText = "SELECT DISTINCT 单位名称 From {客户资料}"
        Dim dt As Foxtable.DataTable = cmd.ExecuteReader
        e.Sender.ComboList = dt.GetComboListString("单位名称")
    End Sub

    Public Sub Validating_de4175b9(ByVal e As Foxtable.ControlEventArgs)
        Dim payeeName As String
        payeeName = e.Form.Controls("收款人全称").value
        ' A blank name passes. A non-empty name must match an existing 单位名称 in 客户资料; otherwise the
        ' user is told and focus goes back to the box.
        If payeeName = "" Then
            Exit Sub
        End If
        If DataTables("客户资料").Find("单位名称 = '" & Replace(payeeName, "'", "''") & "'") Is Nothing Then
            MessageBox.Show("您输入的客户名称在系统中不存在,请点击右边的<...>按钮添加单位后再选择此单位!", "提示信息:输入的单位不存在", MessageBoxButtons.OK, MessageBoxIcon.Information)
            e.Form.Controls("收款人全称").Select()
            Exit Sub
        End If
    End Sub

    Public Sub DataFormat_de488744(ByVal e As Foxtable.BindingEventArgs)
        e.Value = ChineseFunctions.GetDigit(e.Value, 2, "￥")
    End Sub

    Public Sub DataFormat_de8c21b7(ByVal e As Foxtable.BindingEventArgs)
        e.Value = ChineseFunctions.GetDigit(e.Value, 7, "￥")
    End Sub

    Public Sub DataFormat_dede89b4(ByVal e As Foxtable.BindingEventArgs)
        e.Value = ChineseFunctions.GetDigit(e.Value, 6, "￥")
    End Sub

    Public Sub DataFormat_df645bc1(ByVal e As Foxtable.BindingEventArgs)
        e.Value = ChineseFunctions.GetDigit(e.Value, 5, "￥")
    End Sub

    Public Sub Click_df72f99b(ByVal e As Foxtable.ControlEventArgs)

        Forms("用途维护").Open(Integer.MaxValue, Integer.MaxValue)
    End Sub

    Public Sub BeforeClose_dfbbbfe4(ByVal e As Foxtable.FormEventArgs)
        ' Only the DataTable behind whichever table is current across the application is checked.
        ' While it has changes, the close is cancelled.
        If GlobalProperties.CurrentTable.DataTable.HasChanges Then
            MessageBox.Show("有未保存的数据,请先保存再退出")
            e.Cancel = True
        End If
    End Sub

    Public Sub Click_dfdfe56e(ByVal e As Foxtable.ControlEventArgs)

        Forms("清除密码").Open(Integer.MaxValue, Integer.MaxValue)

    End Sub

    Public Sub Click_dfe0682d(ByVal e As Foxtable.ControlEventArgs)

        ' A new 支票 row is added before the entry form opens, so the form works on that row.
        Tables("支票").AddNew()
        Forms("票据录入").Open(Integer.MaxValue, Integer.MaxValue)

    End Sub

    Public Sub Click_e06af501(ByVal e As Foxtable.ControlEventArgs)

        e.Sender.Visible = False
        e.Form.Controls("金额").Visible = True
        e.Form.Controls("金额").Select()
    End Sub
End Module
