' Event handlers for Foxtable forms that manage printing positions for cheques, wire transfers and
' deposit slips, system settings, and customer address pickers. Position parameters live in rows
' of the *_pconf tables and are either copied from a default row, computed from a spacing value,
' or checked and saved with the form. The 系统设置 table is used two ways: flags are written by direct
' SQL through the "data" connection, while the company name and printer are edited as in-memory
' rows and then saved. Combo lists for province, city and bank are rebuilt from distinct database
' values each time the control is entered. The city list depends on a province already being
' chosen.
Option Compare Text

Imports Foxtable.GlobalProperties
Imports Foxtable.ChineseFunctions

Partial Public Module UserCode


    ''' <summary>
    ''' Restores the current 支票_pconf row's print positions by copying every X/Y column from the row
    ''' that Find("8888") locates in the same table, after the user confirms.
    ''' </summary>
    Sub Click_856bfdd0(ByVal e As Foxtable.ControlEventArgs)  'Handles 恢复默认.Click



        ' Answering No leaves the current row untouched.
        If MessageBox.Show("确认要恢复默认位置参数吗?,当前参数将会被清除?", "请确认", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.Yes Then
            Dim Rowindex As Integer

            Dim curRow As Foxtable.Row = Tables("支票_pconf").Current
            curRow.BeginEdit()
            ' Find returns -1 when nothing matches, which routes to the Else message and copies
            ' nothing.
            Rowindex = Tables("支票_pconf").Find("8888")
            If Rowindex > -1 Then
                Dim defaultRow As Foxtable.Row = Tables("支票_pconf").Rows(Rowindex)
                ' Front-side (正) fields are copied one column at a time. A layout column missing
                ' from this list keeps its current value when defaults are restored.
                curRow.Item("正_年_X") = defaultRow.Item("正_年_X")
                curRow.Item("正_年_Y") = defaultRow.Item("正_年_Y")
                curRow.Item("正_月_X") = defaultRow.Item("正_月_X")
                curRow.Item("正_月_Y") = defaultRow.Item("正_月_Y")
                curRow.Item("正_日_X") = defaultRow.Item("正_日_X")
                curRow.Item("正_日_Y") = defaultRow.Item("正_日_Y")

                curRow.Item("正_收款人_X") = defaultRow.Item("正_收款人_X")
                curRow.Item("正_收款人_Y") = defaultRow.Item("正_收款人_Y")
                curRow.Item("正_付款行_X") = defaultRow.Item("正_付款行_X")
                curRow.Item("正_付款行_Y") = defaultRow.Item("正_付款行_Y")
                curRow.Item("正_付款账号_X") = defaultRow.Item("正_付款账号_X")
                curRow.Item("正_付款账号_Y") = defaultRow.Item("正_付款账号_Y")
                curRow.Item("正_金额_X") = defaultRow.Item("正_金额_X")
                curRow.Item("正_金额_Y") = defaultRow.Item("正_金额_Y")
                curRow.Item("正_用途_X") = defaultRow.Item("正_用途_X")
                curRow.Item("正_用途_Y") = defaultRow.Item("正_用途_Y")
                curRow.Item("正_密码_X") = defaultRow.Item("正_密码_X")
                curRow.Item("正_密码_Y") = defaultRow.Item("正_密码_Y")

                ' Stub-side (副) fields follow the same column-by-column copy.
                curRow.Item("副_附加信息_X") = defaultRow.Item("副_附加信息_X")
                curRow.Item("副_附加信息_Y") = defaultRow.Item("副_附加信息_Y")
                curRow.Item("副_年_X") = defaultRow.Item("副_年_X")
                curRow.Item("副_年_Y") = defaultRow.Item("副_年_Y")
                curRow.Item("副_月_X") = defaultRow.Item("副_月_X")
                curRow.Item("副_月_Y") = defaultRow.Item("副_月_Y")
                curRow.Item("副_日_X") = defaultRow.Item("副_日_X")
                curRow.Item("副_日_Y") = defaultRow.Item("副_日_Y")

                curRow.Item("副_收款人_X") = defaultRow.Item("副_收款人_X")
                curRow.Item("副_收款人_Y") = defaultRow.Item("副_收款人_Y")
                curRow.Item("副_金额_X") = defaultRow.Item("副_金额_X")
                curRow.Item("副_金额_Y") = defaultRow.Item("副_金额_Y")
                curRow.Item("副_用途_X") = defaultRow.Item("副_用途_X")
                curRow.Item("副_用途_Y") = defaultRow.Item("副_用途_Y")

                ' Amount digit boxes from 分位 up to 亿位, each with its own X and Y.
                curRow.Item("分位_X") = defaultRow.Item("分位_X")
                curRow.Item("分位_Y") = defaultRow.Item("分位_Y")
                curRow.Item("角位_X") = defaultRow.Item("角位_X")
                curRow.Item("角位_Y") = defaultRow.Item("角位_Y")
                curRow.Item("个位_X") = defaultRow.Item("个位_X")
                curRow.Item("个位_Y") = defaultRow.Item("个位_Y")
                curRow.Item("十位_X") = defaultRow.Item("十位_X")
                curRow.Item("十位_Y") = defaultRow.Item("十位_Y")
                curRow.Item("百位_X") = defaultRow.Item("百位_X")
                curRow.Item("百位_Y") = defaultRow.Item("百位_Y")
                curRow.Item("千位_X") = defaultRow.Item("千位_X")
                curRow.Item("千位_Y") = defaultRow.Item("千位_Y")
                curRow.Item("万位_X") = defaultRow.Item("万位_X")
                curRow.Item("万位_Y") = defaultRow.Item("万位_Y")
                curRow.Item("十万_X") = defaultRow.Item("十万_X")
                curRow.Item("十万_Y") = defaultRow.Item("十万_Y")
                curRow.Item("百万_X") = defaultRow.Item("百万_X")
                curRow.Item("百万_Y") = defaultRow.Item("百万_Y")
                curRow.Item("千万_X") = defaultRow.Item("千万_X")
                curRow.Item("千万_Y") = defaultRow.Item("千万_Y")
                curRow.Item("亿位_X") = defaultRow.Item("亿位_X")
                curRow.Item("亿位_Y") = defaultRow.Item("亿位_Y")
            Else

                MessageBox.Show("没有找到默认数据,请确认", "提示", MessageBoxButtons.OK, MessageBoxIcon.Information)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Validates the company name, writes two display flags, requires a default printer, then saves
    ''' and reloads 系统设置.
    ''' </summary>
    Sub Click_85d4a9c3(ByVal e As Foxtable.ControlEventArgs)  'Handles 保存.Click

        ' In VB an empty string compares equal to Nothing, so a blank name also blocks saving.
        If e.Form.Controls("TextBox1").text = Nothing Then
            MessageBox.Show("请输入单位名称@", "提示", MessageBoxButtons.OK)

            Exit Sub
        Else
            ' A changed name needs confirmation, and declining exits before any flag is written.
            Dim nameRow As Foxtable.DataRow = DataTables("系统设置").Find("列名='单位名称'")
            If nameRow("列值") <> e.Form.Controls("TextBox1").text Then

                If MessageBox.Show("您的单位名称是:" & vbCrLf & e.Form.Controls("TextBox1").text, "单位信息确认", MessageBoxButtons.YesNo, MessageBoxIcon.Information) = Windows.Forms.DialogResult.Yes Then
                    nameRow("列值") = e.Form.Controls("TextBox1").text
                Else
                    Exit Sub
                End If

            End If

            ' The flags are updated straight in the database, separately from the in-memory rows.
            ' They are therefore already written if the printer check below exits.
            Dim cmd As Foxtable.SQLCommand = New Foxtable.SQLCommand()
            cmd.ConnectionName = "data"
            If e.Form.Controls("CB_dy").checked Then
                cmd.CommandText = "update {系统设置}  set 列值='是'  WHERE 列名 = '显示零'"
                cmd.ExecuteNonQuery()
            Else
                cmd.CommandText = "update {系统设置}  set 列值='否'  WHERE 列名 = '显示零'"
                cmd.ExecuteNonQuery()
            End If

            If e.Form.Controls("CB_xszf").checked Then
                cmd.CommandText = "update {系统设置}  set 列值='是'  WHERE 列名 = '显示作废单据'"
                cmd.ExecuteNonQuery()
            Else
                cmd.CommandText = "update {系统设置}  set 列值='否'  WHERE 列名 = '显示作废单据'"
                cmd.ExecuteNonQuery()
            End If

            ' Exiting here leaves any edit to the name row unsaved in memory.
            If e.Form.Controls("ComboBox1").value = Nothing Then
                MessageBox.Show("未指定默认打印机,请指定!")
                Exit Sub
            End If
            Dim printerRow As Foxtable.DataRow = DataTables("系统设置").Find("列名='默认打印机'")
            printerRow("列值") = e.Form.Controls("ComboBox1").value
            MessageBox.Show("设置已保存", "提示")
            ' The form is closed first, then the name and printer rows are saved. Load(True)
            ' reloads the table so its rows also reflect the SQL-written flags.
            Forms("系统设置").Close()
            DataTables("系统设置").Save()
            DataTables("系统设置").Load(True)
        End If
    End Sub

    ''' <summary>
    ''' Clears the current customer's 市 whenever the province changes, so a city picked for the
    ''' previous province does not stay.
    ''' </summary>
    Sub SelectedIndexChanged_863b1d68(ByVal e As Foxtable.ControlEventArgs)  'Handles CB_省_客户.SelectedIndexChanged

        Dim custRow As Foxtable.Row = Tables("客户资料").Current
        custRow.Item("市") = Nothing
    End Sub


    ''' <summary>
    ''' Rebuilds the province list on every Enter from distinct 省 values, so rows added to 行政区划 show
    ''' up without reopening the form.
    ''' </summary>
    Sub Enter_863b1d68(ByVal e As Foxtable.ControlEventArgs)  'Handles CB_省_客户.Enter

        Dim ifo As Foxtable.SQLCommand = New Foxtable.SQLCommand()
        ifo.ConnectionName = "data"
        ifo.CommandText = "SELECT DISTINCT 省 From {行政区划}"
        Dim dat As Foxtable.DataTable = ifo.ExecuteReader()
        e.Sender.ComboList = dat.GetComboListString("省", "", "")

    End Sub


    ''' <summary>
    ''' Filters the cheque list to the bank in ComboBox1 and a date window chosen by radio button.
    ''' RadioButton1 keeps the last 180 days, RadioButton2 the last 30, and RadioButton3 applies no
    ''' date limit. For example, RadioButton2 keeps rows with 开票日期 on or after today minus 30 days.
    ''' If no radio is checked, the filter is left as it was.
    ''' </summary>
    Sub SelectedIndexChanged_864f0835(ByVal e As Foxtable.ControlEventArgs)  'Handles CB_开户行.SelectedIndexChanged
        Dim rdo1 As Foxtable.WinForm.RadioButton = CType(e.Form.Controls("RadioButton1"), Foxtable.WinForm.RadioButton)
        Dim rdo2 As Foxtable.WinForm.RadioButton = CType(e.Form.Controls("RadioButton2"), Foxtable.WinForm.RadioButton)
        Dim rdo3 As Foxtable.WinForm.RadioButton = CType(e.Form.Controls("RadioButton3"), Foxtable.WinForm.RadioButton)

        Dim showVoided As String
        Dim datNow As Date = Date.Today
        Dim datom As Date = datNow.AddDays(-30)     '1个月前的日期  
        Dim dat180 As Date = datNow.AddDays(-180)      '6个月前的日期

        Dim chequeList As Foxtable.Table = Tables("支票修改列表_Table1")
        Dim Cb1 As Foxtable.WinForm.ComboBox = CType(e.Form.Controls("ComboBox1"), Foxtable.WinForm.ComboBox)

        Dim cmd As Foxtable.SQLCommand = New Foxtable.SQLCommand()
        cmd.ConnectionName = "data"
        cmd.CommandText = "select 列值 from [系统设置] where 列名='显示作废单据'"
        ' The void-display setting is read from the database on each selection, so a saved change
        ' applies on the next pick. Any value other than "是" adds [作废]=false and hides voided
        ' rows.
        showVoided = cmd.ExecuteScalar     '是与否

        If showVoided = "是" Then
            If rdo1.Checked = True Then
                ' The bank value goes inside single quotes, and the date is concatenated as its
                ' string form.
                chequeList.Filter = "[付款行]='" & Cb1.Value & "' and [开票日期]>='" & dat180 & "'"
            ElseIf rdo2.Checked = True Then
                chequeList.Filter = "[付款行]='" & Cb1.Value & "' and [开票日期]>='" & datom & "'"
            ElseIf rdo3.Checked = True Then
                chequeList.Filter = "[付款行]='" & Cb1.Value & "'"
            End If
        Else
            If rdo1.Checked = True Then
                chequeList.Filter = "[付款行]='" & Cb1.Value & "' and [开票日期]>='" & dat180 & "' and [作废]=false "
            ElseIf rdo2.Checked = True Then
                chequeList.Filter = "[付款行]='" & Cb1.Value & "' and [开票日期]>='" & datom & "'  and [作废]=false "
            ElseIf rdo3.Checked = True Then
                chequeList.Filter = "[付款行]='" & Cb1.Value & "'  and [作废]=false "
            End If
        End If

    End Sub


    ''' <summary>
    ''' Rebuilds the bank list from distinct 开户行名 values each time the combo is entered.
    ''' </summary>
    Sub Enter_864f0835(ByVal e As Foxtable.ControlEventArgs)  'Handles CB_开户行.Enter

        Dim ifo As Foxtable.SQLCommand = New Foxtable.SQLCommand()
        ifo.ConnectionName = "data"
        ifo.CommandText = "SELECT DISTINCT 开户行名 From {开户行}"
        Dim dat As Foxtable.DataTable = ifo.ExecuteReader()
        e.Sender.ComboList = dat.GetComboListString("开户行名", "", "")
    End Sub


    ''' <summary>
    ''' The displayed value is replaced by GetDigit applied to the value's string, with 2 and "￥" as
    ''' arguments. The bound value itself is not assigned here.
    ''' </summary>
    Sub DataFormat_86cb2999(ByVal e As Foxtable.BindingEventArgs)  'Handles 余额.DataFormat


        e.Value = GetDigit(CStr(e.Value), 2, "￥")

    End Sub

    Sub DataFormat_8714ded4(ByVal e As Foxtable.BindingEventArgs)  'Handles 电汇金额.DataFormat

        ' Same formatting call with 7 as the numeric argument.
        e.Value = GetDigit(CStr(e.Value), 7, "￥")

    End Sub

    Sub DataFormat_871bf7b0(ByVal e As Foxtable.BindingEventArgs)  'Handles 凭证号码.DataFormat
        ' Same formatting call with 1 as the numeric argument.
        e.Value = GetDigit(CStr(e.Value), 1, "￥")
    End Sub


    Sub Click_877a6abc(ByVal e As Foxtable.ControlEventArgs)  'Handles Button2.Click
        Forms("客户资料修改").Open()
    End Sub

    Sub Click_885e1bd3(ByVal e As Foxtable.ControlEventArgs)  'Handles 刷新.Click

        ' Reloads 支票号码 with Load(False).
        DataTables("支票号码").Load(False)
    End Sub

    Sub Enter_8b6127a3(ByVal e As Foxtable.ControlEventArgs)  'Handles CB_市_客户.Enter

        ' The province is taken from the form's ComboBox1. When it is empty or Nothing, a message
        ' is shown and the city list is left as it was.
        Dim str_sheng As String = e.Form.Controls("ComboBox1").value
        If str_sheng = "" Then
            MessageBox.Show("请先选择所在的省再选择市!", "友情提示", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Exit Sub
        End If
        Dim ifo As Foxtable.SQLCommand = New Foxtable.SQLCommand()
        ifo.ConnectionName = "data"
        ' Single quotes are doubled so a province name containing an apostrophe still forms a
        ' valid SQL literal.
        ifo.CommandText = "SELECT DISTINCT 县市 From {行政区划} where 省= '" & str_sheng.Replace("'", "''") & "'"
        Dim dat As Foxtable.DataTable = ifo.ExecuteReader()
        e.Sender.ComboList = dat.GetComboListString("县市", "", "")
    End Sub


    ''' <summary>
    ''' Checks that every listed wire-transfer position control has a value, then saves only if the
    ''' current 电汇_pconf row was modified. An unchanged row simply closes the form. Declining the
    ''' save prompt sets e.Cancel and leaves the form open.
    ''' </summary>
    Sub Click_8bd96db5(ByVal e As Foxtable.ControlEventArgs)  'Handles 电汇参数保存.Click

        Dim str As String
        Dim Strs() As String

        str = "汇入行名_X,附加信息_X,附加信息_Y,亿位_Y,千万_Y,百万_Y,类型_PT_X,类型_PT_Y,十万_Y,万位_Y,千位_Y,百位_Y,十位_Y,个位_Y,角位_Y,分位_Y,亿位_X,千万_X,百万_X,十万_X,万位_X,千位_X,百位_X,十位_X,个位_X,角位_X,分位_X,密码_Y,金额大写_Y,汇入行名_Y,汇入市_Y,汇入省_Y,收款账号_Y,收款人_Y,汇出行名_Y,汇款市_Y,汇款省_Y,汇款账号_Y,汇款人_Y,日_Y,月_Y,密码_X,金额大写_X,汇入市_X,汇入省_X,收款账号_X,收款人_X,汇出行名_X,汇款市_X,汇款省_X,汇款账号_X,汇款人_X,日_X,月_X,年_Y,年_X,类型_JJ_X,类型_JJ_Y,宽度,长度"
        Strs = str.Split(","c)
        ' Controls are checked in list order, so the first empty one in the string is reported and
        ' focused.
        For i As Integer = 0 To Strs.Length - 1
            If e.Form.Controls(Strs(i)).value Is Nothing Then
                MessageBox.Show(Strs(i) + "不能为空,请检查")
                e.Form.Controls(Strs(i)).Select()
                Exit Sub
            End If
        Next

        ' RowState Unchanged means there is nothing to save, and the form closes at once.
        If Not Tables("电汇_pconf").Current.DataRow.RowState = Foxtable.DataRowState.Unchanged Then
            If MessageBox.Show("当前配置参数已经修改,是否保存?", "提示", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.Yes Then
                DataTables("电汇_pconf").Save()
            Else
                e.Cancel = True
                Exit Sub
            End If
        Else
            e.Form.Close()
            Exit Sub
        End If
        ' Runs after the Yes branch's save, then reloads the table before reporting success.
        DataTables("电汇_pconf").Save()
        DataTables("电汇_pconf").Load(True)
        MessageBox.Show("参数修改成功")
        e.Form.Close()

    End Sub

    Sub DataFormat_8bde1b4c(ByVal e As Foxtable.BindingEventArgs)  'Handles 金额大写.DataFormat

        ' The displayed value becomes CUMoney applied to the value's string.
        e.Value = CUMoney(CStr(e.Value))
    End Sub


    ''' <summary>
    ''' Auto-fills deposit-slip digit X positions from 亿位_X and a spacing in TextBox1. Each next
    ''' digit gets 亿位_X + spacing × (index+1). With 亿位_X 20 and spacing 5, 千万_X is 25, 百万_X is 30,
    ''' and 分位_X (index 9) is 70. Only X columns are touched.
    ''' </summary>
    Sub CheckedChanged_8c4a2335(ByVal e As Foxtable.ControlEventArgs)  'Handles CheckBox2.CheckedChanged

        Dim fl As Single
        Dim strs() As String
        Dim Str As String
        Dim index As Integer
        Dim index1 As Integer
        Dim layoutRow As Foxtable.Row = Tables("进账_pconf").Current
        ' Both inputs are checked before either branch runs, so unchecking the box also requires
        ' them.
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

        fl = CSng(e.Form.Controls("TextBox1").text)
        Str = "千万_X,百万_X,十万_X,万位_X,千位_X,百位_X,十位_X,个位_X,角位_X,分位_X"
        strs = Str.Split(","c)
        If e.Form.Controls("CheckBox2").checked = True Then
            For index = 0 To strs.Length - 1
                layoutRow.Item(strs(index)) = layoutRow.Item("亿位_X") + fl * (index + 1)
                ' Computed fields are shaded Gainsboro to mark them as derived.
                e.Form.Controls(strs(index)).BackColor = Drawing.Color.Gainsboro
            Next

        End If
        If e.Form.Controls("CheckBox2").checked = False Then
            ' Unchecking clears each digit control, sets its column to 0 and restores a white
            ' background.
            For index1 = 0 To strs.Length - 1
                e.Form.Controls(strs(index1)).value = Nothing
                layoutRow.Item(strs(index1)) = 0
                e.Form.Controls(strs(index1)).BackColor = Drawing.Color.White
            Next

        End If

    End Sub

    ''' <summary>
    ''' On load, sets the query range from 30 days ago to today, filters the result table to [内码]=1,
    ''' hides Label3 and maximizes the window.
    ''' </summary>
    Sub AfterLoad_8cc7f81e(ByVal e As Foxtable.FormEventArgs)  'Handles 电汇单.AfterLoad
        e.Form.Controls("DateTimePicker1").value = Date.Today.AddDays(-30)
        e.Form.Controls("DateTimePicker2").value = Date.Today
        Tables("电汇单条件查询_table1").Filter = "[内码]=1"

        e.Form.Controls("Label3").Visible = False
        e.Form.BaseForm.WindowState = FormWindowState.Maximized
    End Sub


    Sub KeyDown_8d663238(ByVal e As Foxtable.ControlKeyEventArgs)  'Handles 贷记默认参数.KeyDown
        'Alt+F12键
        If e.Alt AndAlso e.KeyCode = Keys.F12 Then
            MessageBox.Show("修改此参数一定要慎重!", "注意", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Forms("贷记默认参数").Open()
        End If
    End Sub

End Module
