' Event handlers for a Foxtable application that prints bank cheques and deposit, credit and
' wire-transfer slips. They open forms, filter and sort list tables, check input before saving,
' and split bound amounts into one digit per printed box. The handlers share no variables of their
' own. They work only through named tables, their current rows, form controls, the 系统设置 table and
' the global Vars collection. Where a handler adds a row before opening a form, the row must exist
' first so the form edits it. Option Compare Text makes the string comparisons below, such as =
' "普通" and <> "", ignore case.
Option Compare Text

Imports Foxtable
Imports Foxtable.GlobalProperties

Partial Public Module UserCode

#Region "支票格式列表窗体"  '********************************************************


    Sub Click_10d8bdb8(ByVal e As Foxtable.ControlEventArgs)  '支票格式设置  '55f94faf0771440c87f0c4b04aad9938
        '请在此处编写事件代码
        Forms("使用行维护").Open
    End Sub

#End Region


#Region "客户资料"

    ''' <summary>
    ''' Closes the customer form, first asking whether to discard an unsaved current row; Yes
    ''' deletes that row, No leaves the form open. With an empty table nothing happens and the form
    ''' stays open.
    ''' </summary>
    Sub Click_0778785d(ByVal e As Foxtable.ControlEventArgs)
        If Tables("客户资料").Rows.Count > 0 Then
            If Tables("客户资料").Current.DataRow.RowState <> DataRowState.Unchanged Then
                If MessageBox.Show("当前客户信息未保存确认退出?", "退出提示", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes Then
                    Tables("客户资料").Current.Delete()
                    e.Form.Close()
                Else
                    Exit Sub
                End If
            Else
                e.Form.Close()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Rebuilds the drop-down each time the control gets focus, from the distinct 单位名称 values in
    ''' the database on the "data" connection, so names saved since the last visit appear.
    ''' </summary>
    Sub Enter_0e1ec74f(ByVal e As Foxtable.ControlEventArgs)
        Dim cmd As New SQLCommand
        cmd.ConnectionName = "data"
        cmd.CommandText = "SELECT DISTINCT 单位名称 From {客户资料}"

        Dim DT As DataTable = cmd.ExecuteReader
        e.Sender.ComboList = DT.GetComboListString("单位名称")
    End Sub

    Sub Click_181ff8ba(ByVal e As Foxtable.ControlEventArgs)
        Forms("客户列表").Open
    End Sub

#End Region

#Region "支票录入窗体"

    ''' <summary>
    ''' Adds a suffix to the window title. When Vars("reg") is False the suffix is Vars("zcts");
    ''' otherwise it is the 列值 of the 系统设置 row whose 列名 is 单位名称, which is used only in that branch.
    ''' </summary>
    Sub AfterLoad_16eaf36c(ByVal e As Foxtable.FormEventArgs)  '支票录入窗体_AfterLoad  '7d41770af5c04f758ce3ae08f34216c4
        '请在此处编写事件代码




        Dim rowReg As DataRow = Foxtable.GlobalProperties.DataTables("系统设置").Find("列名 = '单位名称'")

        Dim Text_tron As String = e.Form.Text


        If Vars("reg") = False Then

            e.Form.Text = Text_tron + "----------------" & Vars("zcts")
        Else
            e.Form.Text = Text_tron + "---------------本软件授权给:" & rowReg.Item("列值") & "使用!"


        End If

    End Sub


    ''' <summary>
    ''' The DataFormat handlers each show one decimal place of the bound amount in its own box. The
    ''' second argument of GetDigit picks the place as a power of ten, as the labels show: 万 is 4, 百
    ''' is 2, 角 is -1, 分 is -2. For 12345.67, place 4 gives 1 and place -2 gives 7.
    ''' </summary>
    Sub DataFormat_08acd2e0(ByVal e As Foxtable.BindingEventArgs)  '万_支票录入窗体  '01baf0da81234b2d9bf2db0eea3411ba
        '请在此处编写事件代码
        e.Value = Foxtable.ChineseFunctions.GetDigit(e.Value, 4, "￥")
    End Sub

    Sub DataFormat_0ce5628d(ByVal e As Foxtable.BindingEventArgs) '角_支票录入窗体  '0d4d9e1f9cb146658a0318c5241be95c
        '请在此处编写事件代码
        e.Value = Foxtable.ChineseFunctions.GetDigit(e.Value,-1, "￥")



    End Sub

    Sub KeyDown_06049345(ByVal e As Foxtable.ControlKeyEventArgs)  '出票人全程_支票录入窗体  '2992172090de4cf9b72382488afd3e43
        '请在此处编写事件代码
    End Sub

    Sub Click_1024c25a(ByVal e As Foxtable.ControlEventArgs)  '支票格式设置  '366f11378fff4c1bac8c6d25cc4bb0b9
        '请在此处编写事件代码

        Forms("格式列表").Open
    End Sub

    ''' <summary>
    ''' Hides the format whose 内码 is '8888' from this list and orders the rest by 内码.
    ''' </summary>
    Sub AfterLoad_0c02fb73(ByVal e As Foxtable.FormEventArgs)  '支票录入窗体_AfterLoad  '4403c6ffdf544e5c9bb54be3c90995da
        '请在此处编写事件代码
        Tables("格式列表_table1").Filter = "[内码] <> '8888'"
        Tables("格式列表_table1").Sort = "内码"  '排序

        Tables("格式列表_table1").AutoSizeHeaderRow()

    End Sub

    Sub DataFormat_060f8692(ByVal e As Foxtable.BindingEventArgs)  '分_支票录入窗体  '43e16f37b0b24da18fc76dbbfacbbd6e
        '请在此处编写事件代码

        e.Value = Foxtable.ChineseFunctions.GetDigit(e.Value,-2, "￥")
    End Sub

    Sub DataFormat_0b1bb9bf(ByVal e As Foxtable.BindingEventArgs)  '百_支票录入窗体  '496f98ba91aa49ee97c90279c3741dfa
        '请在此处编写事件代码

        e.Value = Foxtable.ChineseFunctions.GetDigit(e.Value, 2, "￥")
    End Sub

    Sub DataFormat_046dcf84(ByVal e As Foxtable.BindingEventArgs)  '百万_支票录入窗体  '4d747c59ae9b45c99d41df7c757eb46b
        '请在此处编写事件代码

        e.Value = Foxtable.ChineseFunctions.GetDigit(e.Value, 6, "￥")
    End Sub

    Sub Click_0fece323(ByVal e As Foxtable.ControlEventArgs)  '关闭_支票录入窗体  '5036ae9952d540759a197fedee8906e1
        '请在此处编写事件代码

        e.Form.Close()

    End Sub

    ''' <summary>
    ''' The credit-slip format list hides the 内码 values 77 and 88 instead of the single value hidden
    ''' in the cheque format list.
    ''' </summary>
    Sub AfterLoad_09016eb0(ByVal e As Foxtable.FormEventArgs)  '支票录入窗体_AfterLoad  '5e7f6ef519784b52a5a082b61a8af04c
        '请在此处编写事件代码
        Tables("贷记格式列表_table1").Filter = "[内码] not in ('77','88')"
        Tables("贷记格式列表_table1").Sort = "内码"  '排序'

        Tables("贷记格式列表_table1").AutoSizeCols(2)
    End Sub

    ''' <summary>
    ''' Ticking CheckBox2 fills in the horizontal positions of the ten boxes after the 亿 box, evenly
    ''' spaced, in the current row of 进账_pconf. Unticking clears them. The two checks below run in
    ''' both directions, so unticking also stops early while the gap or 亿位_X is empty.
    ''' </summary>
    Sub CheckedChanged_0afda6b8(ByVal e As Foxtable.ControlEventArgs)
        '请在此处编写事件代码

        If e.Form.Controls("TextBox3").value = Nothing Then '请输入间隔值
            MessageBox.Show("请输入各金额位的间隔值一般为4或者5毫米")
            e.Form.Controls("TextBox3").Select
            Exit Sub
        End If

        If e.Form.Controls("亿位_X").value = Nothing Then '请输入间隔值
            MessageBox.Show("请输入亿位的横向值,如果不确认可用直尺测试一下到左边的距离")
            e.Form.Controls("亿位_X").Select
            Exit Sub
        End If

        Dim Dif As Single '定义间隔值

        Dim row As Row = Tables("进账_pconf").Current
        Dim controlList As String '内容
        Dim I As Integer '内容数组下标
        Dim J As Integer '控件循环下标
        Dim ControlArray() As String '控件数组


        ' The gap is read from the box's text and converted implicitly to Single, so it has to be
        ' numeric.
        Dif = e.Form.Controls("TextBox3").text

        controlList = "千万_X,百万_X,十万_X,万位_X,千位_X,百位_X,十位_X,个位_X,角位_X,分位_X"

        ControlArray = controlList.Split(",".ToCharArray)


        If e.Form.Controls("CheckBox2").checked = True Then

            For I = 0 To ControlArray.Length - 1
                ' Boxes are spaced evenly to the right of 亿位_X, in the order listed in controlList. For
                ' example, with 亿位_X = 20 and a gap of 5, 千万_X becomes 25 and 分位_X (I = 9) becomes
                ' 70.
                row.Item(ControlArray(I)) = row.Item("亿位_X") + Dif * (I + 1)
                e.Form.Controls(ControlArray(I)).BackColor = Color.Gainsboro
            Next
        End If

        ' Unticking sets every listed position back to 0 in the row, empties the boxes and turns
        ' them white again, undoing what ticking did.
        If e.Form.Controls("CheckBox2").checked = False Then
            For J = 0 To ControlArray.Length - 1
                e.Form.Controls(ControlArray(J)).value = Nothing
                row.Item(ControlArray(J)) = 0
                e.Form.Controls(ControlArray(J)).BackColor = Color.White
            Next
        End If
    End Sub

    ''' <summary>
    ''' Lists the cheque numbers for the chosen account (TextBox2) and cheque type that are not yet
    ''' marked 使用否. Single quotes in both values are doubled so they stay inside the SQL literals.
    ''' When either value is missing, the message is shown and e.Cancel = True keeps focus from
    ''' entering the box.
    ''' </summary>
    Sub Enter_1273a1bf(ByVal e As Foxtable.ControlEventArgs)  '票据号码_支票录入窗体  '4887cd8d84f3450885caf16cab63c723
        '请在此处编写事件代码

        If e.Form.Controls("TextBox2").value <> "" AndAlso e.Form.Controls("comboBox4").value <> "" Then

            Dim cmd As New SQLCommand
            cmd.ConnectionName = "data"
            cmd.CommandText = "select * from {支票号码} where 开户行账号 = '" & Replace(e.Form.Controls("TextBox2").value, "'", "''") & "' and 使用否 = false and 支票类型 = '" & Replace(e.Form.Controls("ComboBox4").value, "'", "''") & "'"

            Dim DT As DataTable = cmd.ExecuteReader
            e.Sender.combolist = DT.GetComboListString("支票号码")


        Else

            MessageBox.Show("请选择支票类型和出票行后,再选择票据号码")
            e.Cancel = True
        End If

    End Sub

    ''' <summary>
    ''' Checks a typed cheque number against the loaded 支票号码 table, but only while CheckBox2 is
    ''' unticked. Answering Yes ticks CheckBox2, so later checks skip the lookup for this temporary
    ''' number. Both answers send focus back to ComboBox5.
    ''' </summary>
    Sub Validating_1273a1bf(ByVal e As Foxtable.ControlEventArgs)
        '请在此处编写事件代码
        If e.Form.Controls("CheckBox2").checked = False Then
            Dim ComText As String = e.Form.Controls("ComboBox5").value
            if ComText <> "" Then
                If Foxtable.GlobalProperties.DataTables("支票号码").Find("支票号码 = '" + ComText + "'") Is Nothing Then
                    If System.Windows.Forms.MessageBox.Show("您输入的支票号码在系统中不存在,如果是临时开具,稍后请点击<是>,否则请点击下拉箭头选择支票号或者手工输入!", "提示信息:输入的单位不存在", System.Windows.Forms.MessageBoxButtons.YesNo, System.Windows.Forms.MessageBoxIcon.Question) = System.Windows.Forms.DialogResult.Yes Then
                        e.Form.Controls("CheckBox2").checked = True
                        e.Form.Controls("ComboBox5").Select
                    Else
                        e.Form.Controls("ComboBox5").Select
                    End If
                End If
            End If

        End If

    End Sub

#End Region


#Region "支票修改列表窗体"

    ''' <summary>
    ''' Shows the last 30 days of cheques. Voided ones are shown only when the 显示作废单据 setting is not
    ''' "否". For example, on the 31st of a month the cutoff is the 1st. The date is put into the #…#
    ''' filter literal as text.
    ''' </summary>
    Sub AfterLoad_1508723f(ByVal e As Foxtable.FormEventArgs)  '支票修改列表窗体_AfterLoad  '25267d1ffbed4a498b6a1fe213a04e72
        '请在此处编写事件代码

        Dim voidSetting As DataRow = DataTables("系统设置").Find("列名 ='显示作废单据'")

        Dim sinceDate As Date = (Date.Today).AddDays(-30)

        If voidSetting("列值") = "否" Then

            Tables("支票修改列表_table1").Filter = ("作废=false and 开票日期>=#" & sinceDate & "#")
        Else

            Tables("支票修改列表_table1").Filter = ("开票日期>=#" & sinceDate & "#")
        End If

        Dim LabelText As String

        If Forms("支票修改列表").Opened Then

            ' The counts go through DataTable.Compute with their own conditions, so the first two
            ' do not use the filter set above. The third count repeats the 30-day condition
            ' itself, and the customer count comes from another table.
            LabelText = "总开具数:" & Tables("支票修改列表_table1").DataTable.Compute("Count(编号)") & "张          "

            LabelText = LabelText & "作废张数:" & Tables("支票修改列表_table1").DataTable.Compute("Count(编号)", "作废=true") & "张          "

            LabelText = LabelText & "近一个月开票:" & Tables("支票修改列表_table1").DataTable.Compute("Count(编号)", _
                                                                                                                        "[开票日期]>= " & "#" & (Date.Today).AddDays(-30) & "#") & "张           "

            LabelText = LabelText & "客户数量:" & Tables("客户资料").DataTable.Compute("Count(序号)") & "个"


            e.Form.Controls("Label4").text = LabelText

        End If

        e.Form.BaseForm.WindowState = FormWindowState.Maximized

        Tables("支票修改列表_table1").Sort = "编号 desc"
        Tables("支票修改列表_table1").AutoSizeCols(2)

    End Sub

    ''' <summary>
    ''' Marks every cheque-number row with 使用否 = true as deleted, keeping unused numbers. As the
    ''' closing message says, the deletion only becomes permanent when the user saves.
    ''' </summary>
    Sub Click_1190c9d6(ByVal e As Foxtable.ControlEventArgs)  '清除支票号命令按扭  '7f2e19d119af4d6c87a960efe424128f
        '请在此处编写事件代码
        Dim usedRows As List(Of DataRow)
        Dim MyRow As DataRow
        If System.Windows.Forms.MessageBox.Show("此操作将会清除掉已经开具的支票记录,只保存未开具的支票,是否要清除?", "提示信息", System.Windows.Forms.MessageBoxButtons.YesNo, System.Windows.Forms.MessageBoxIcon.Question) = System.Windows.Forms.DialogResult.Yes Then

            usedRows = DataTables("支票号码").Select("[使用否] = true")

            For Each MyRow In usedRows
                MyRow.Delete
            Next
            System.Windows.Forms.MessageBox.Show("清除完成,如果确认操作正确请点击保存按钮!")

        else
            Exit Sub
        End If

    End Sub

    ''' <summary>
    ''' Empties the six query controls. It does not re-run any filter itself.
    ''' </summary>
    Sub Click_184b8623(ByVal e As Foxtable.ControlEventArgs)  '查询重置按扭  '8ad2d1af0d074b97868d6fc4b762bf44
        '请在此处编写事件代码
        Dim DaT1 As WinForm.DateTimePicker = e.Form.Controls("DateTimePicker1")
        Dim DaT2 As WinForm.DateTimePicker = e.Form.Controls("DateTimePicker2")
        Dim TexBox1 As WinForm.TextBox = e.Form.Controls("TextBox1")
        Dim NumComBo1 As WinForm.NumericComboBox = e.Form.Controls("NumericComboBox1")
        Dim NumComBo2 As WinForm.NumericComboBox = e.Form.Controls("NumericComboBox2")
        Dim ComBo4 As WinForm.ComboBox = e.Form.Controls("ComboBox4")

        DaT1.Value = Nothing
        DaT2.Value = Nothing
        TexBox1.Value = Nothing
        NumComBo1.Value = Nothing
        NumComBo2.Value = Nothing
        ComBo4.Value = Nothing

    End Sub


#End Region


    Sub DataFormat_016fd8f6(ByVal e As Foxtable.BindingEventArgs)
        e.Value = Foxtable.ChineseFunctions.GetDigit(e.Value, 3, "￥")
    End Sub

    Sub Click_01bf7b4e(ByVal e As Foxtable.ControlEventArgs)
        Tables("贷记凭证").AddNew()
        Forms("贷记凭证录入").Open
    End Sub

    ''' <summary>
    ''' Shows the issue date's day as two digits, for example 5 becomes "05". It is blank when the
    ''' current 支票 row has no 开票日期; that row, not e.Value, decides.
    ''' </summary>
    Sub DataFormat_022f3856(ByVal e As Foxtable.BindingEventArgs)
        Dim CurRow As Row = Tables("支票").Current
        If CurRow.IsNull("开票日期") Then
            e.Value = Nothing
        Else
            e.Value = Format(e.Value.day, "00")
        End If
    End Sub

    Sub DataFormat_03db5e0e(ByVal e As Foxtable.BindingEventArgs)
        e.Value = Foxtable.ChineseFunctions.GetDigit(e.Value, 0, "￥")
    End Sub

    Sub Click_041b3506(ByVal e As Foxtable.ControlEventArgs)
        e.Form.Close()
    End Sub

    Sub DataFormat_0482b75b(ByVal e As Foxtable.BindingEventArgs)
        e.Value = Foxtable.ChineseFunctions.GetDigit(e.Value, 7, "￥")
    End Sub

    ''' <summary>
    ''' Saves the current deposit slip once checks pass. The control names are the same as the field
    ''' names, so one list serves for the empty-value check of each required control.
    ''' </summary>
    Sub Click_0863ea2b(ByVal e As Foxtable.ControlEventArgs)
        If Tables("进账单").Rows.Count = 0 Then
            MessageBox.Show("还未增加单据,请点击<增加>按钮", "提示", MessageBoxButtons.OK, MessageBoxIcon.Asterisk)
        Else
            Dim cmd As SQLCommand
            Dim BankName As String
            Dim FieldArray() As String
            Dim fieldList As String = "开票日期,出票人全称,出票人账号,出票人行名,收款人全称,收款人账号,收款人行名,金额"
            Dim InnerCode As String
            Dim I As Integer

            FieldArray = fieldList.Split(","c)

            For I = 0 To FieldArray.Length - 1
                If e.Form.Controls(FieldArray(I)).value Is Nothing Then
                    MessageBox.Show(FieldArray(I) & "不能为空,请检查")
                    e.Form.Controls(FieldArray(I)).Select
                    Exit Sub
                End If
            Next

            ' Ticket kind, count and number are optional: when any is missing the user may still
            ' go on.
            If e.Form.Controls("票据种类").value = "" OrElse e.Form.Controls("票据张数").value = 0 OrElse e.Form.Controls("票据号码").value = "" Then
                If MessageBox.Show("票据类型(张数/号码) 未输入是否继续?", "提示", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.No Then
                    Exit Sub
                End If
            End If

            cmd = New SQLCommand
            cmd.ConnectionName = "data"
            ' Finds the 内码 in two steps: the payee bank name gives its parent bank (所属行) in 开户行,
            ' and that bank's 序号 in 银行列表 becomes the 内码. If no 内码 is found, nothing is saved.
            cmd.CommandText = "select 所属行 from {开户行} where 开户行名='" & Replace(e.Form.Controls("收款人行名").value, "'", "''") & "'"
            BankName = cmd.ExecuteScalar
            cmd.CommandText = "select 序号 from {银行列表} where 行名='" & Replace(BankName, "'", "''") & "'"
            InnerCode = cmd.ExecuteScalar

            If InnerCode IsNot Nothing Then
                Tables("进账单").Current("内码") = InnerCode
                ' Saves the whole 进账单 table, not only the current row, after writing the 内码.
                DataTables("进账单").Save()
            Else
                MessageBox.Show("取内码出错,请检查单位开户行信息是否正确!", "提示信息", MessageBoxButtons.OK, MessageBoxIcon.Question)
                Exit Sub
            End If

            MessageBox.Show("当前单据保存成功", "恭喜", MessageBoxButtons.OK)
        End If
    End Sub

    ''' <summary>
    ''' Adds the new format row before opening the form so the form edits that row; the table is
    ''' saved after the open call returns.
    ''' </summary>
    Sub Click_0ceb1899(ByVal e As Foxtable.ControlEventArgs)
        Tables("进账_pconf").AddNew()
        Forms("进账格式添加").Open
        DataTables("进账_pconf").Save()
    End Sub

    ''' <summary>
    ''' 汇款方式 "普通" ticks CheckBox1. Any other value, including an empty one, ticks CheckBox2. The
    ''' title suffix follows the same rule as the cheque entry window.
    ''' </summary>
    Sub AfterLoad_0e2ec3d4(ByVal e As Foxtable.FormEventArgs)
        Dim PayMode As String = Tables("电汇单").Current("汇款方式")

        If PayMode = "普通" Then
            e.Form.Controls("CheckBox1").checked = True
        Else
            e.Form.Controls("CheckBox2").checked = True
        End If

        Dim rowReg As DataRow = DataTables("系统设置").Find("列名 = '单位名称'")

        Dim Text_tron As String = e.Form.Text

        If Vars("reg") = False Then
            e.Form.Text = Text_tron + "----------------" & Vars("zcts")
        Else
            e.Form.Text = Text_tron + "---------------本软件授权给:" & rowReg.Item("列值") & "使用!"
        End If
    End Sub

    ''' <summary>
    ''' Shows the month as two digits, for example March becomes "03", and leaves an empty value as
    ''' it is.
    ''' </summary>
    Sub DataFormat_0e7f04fc(ByVal e As Foxtable.BindingEventArgs)
        If e.Value IsNot Nothing Then e.Value = Format(e.Value.month, "00")
    End Sub

    ''' <summary>
    ''' Turns the bound amount into Chinese capital money text for the amount-in-words field.
    ''' </summary>
    Sub DataFormat_0e8ab58c(ByVal e As Foxtable.BindingEventArgs)
        e.Value = Foxtable.ChineseFunctions.CUMoney(e.Value)
    End Sub

    Sub DataFormat_0f4655f2(ByVal e As Foxtable.BindingEventArgs)
        e.Value = Foxtable.ChineseFunctions.GetDigit(e.Value, 3, "￥")
    End Sub

    Sub DataFormat_1088316f(ByVal e As Foxtable.BindingEventArgs)
        e.Value = Foxtable.ChineseFunctions.GetDigit(e.Value, 4, "￥")
    End Sub

    Sub DataFormat_108e04b1(ByVal e As Foxtable.BindingEventArgs)
        e.Value = Foxtable.ChineseFunctions.GetDigit(e.Value, 2, "￥")
    End Sub

    Sub DataFormat_11de481f(ByVal e As Foxtable.BindingEventArgs)
        e.Value = Foxtable.ChineseFunctions.GetDigit(e.Value, 2, "￥")
    End Sub

    ''' <summary>
    ''' Opens the wire-slip edit form only when the table has at least one row; otherwise it asks
    ''' the user to add one.
    ''' </summary>
    Sub Click_14502ccc(ByVal e As Foxtable.ControlEventArgs)
        If Tables("电汇单").Rows.Count > 0 Then
            Forms("电汇单修改").Open
        Else
            MessageBox.Show("系统不存在单据信息,请添加!", "提示信息", MessageBoxButtons.OK, MessageBoxIcon.Asterisk)
        End If
    End Sub

    Sub DataFormat_14716844(ByVal e As Foxtable.BindingEventArgs)
        e.Value = Foxtable.ChineseFunctions.GetDigit(e.Value, 7, "￥")
    End Sub

    ''' <summary>
    ''' Deletes the current bank-account row after confirmation. Answering No sets e.Cancel, and
    ''' with no current row nothing happens.
    ''' </summary>
    Sub Click_14d8074e(ByVal e As Foxtable.ControlEventArgs)
        With Tables("开户行")
            If .Current IsNot Nothing Then
                If MessageBox.Show("确认要删除当前前银行账户资料吗?", "提示信息", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes Then
                    .Current.Delete()
                Else
                    e.Cancel = True
                End If
            End If
        End With
    End Sub

    Sub DataFormat_15d48e96(ByVal e As Foxtable.BindingEventArgs)
        e.Value = Foxtable.ChineseFunctions.GetDigit(e.Value, 6, "￥")
    End Sub

End Module
