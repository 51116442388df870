' Event handlers for a Foxtable project that fills bank slips such as cheques, deposit slips and
' wire transfers, and keeps their printing layout as X/Y columns in the *_pconf tables. Form-load
' handlers read settings rows from 系统设置, keyed by 列名, and set controls from them, or move a
' *_pconf table to a reserved row. Click handlers confirm and then delete the current row of a
' table, open related forms, or copy coordinates between rows. The handlers share state only
' through each table's Current row and Position, so whichever row a list form has selected is the
' one that gets edited or deleted. Option Compare Text makes the string comparisons with "是" below
' ignore case.
Option Compare Text
Imports System.Drawing.Color
Imports Foxtable

Partial Module UserCode

    ''' <summary>
    ''' One SQLCommand is reused for every setting: each new CommandText replaces the query, and
    ''' ExecuteScalar returns the 列值 of the matching settings row.
    ''' </summary>
    Sub AfterLoad_8da4f291(ByVal e As Foxtable.FormEventArgs)
        Dim sqlcmd As New Foxtable.SQLCommand
        sqlcmd.ConnectionName = "data"
        sqlcmd.CommandText = "select 列值 FROM [系统设置] WHERE 列名 = '单位名称'"
        e.Form.Controls.Item("TextBox1").text = sqlcmd.ExecuteScalar()

        '直接调用SQL语句获取结果
        Dim str1 As String
        sqlcmd.CommandText = "select 列值 FROM [系统设置] WHERE 列名 = '启用密码'"
        str1 = sqlcmd.ExecuteScalar()
        ' Any value other than "是", including an empty one, takes the Else branch. When passwords
        ' are on, the box is locked checked; when off, the change and clear password buttons are
        ' hidden.
        If str1 = "是" Then
            e.Form.Controls("mm").checked = True
            e.Form.Controls("mm").Enabled = False

        Else
            e.Form.Controls("mm").checked = False
            e.Form.Controls("xgmm").Visible = False
            e.Form.Controls("qcmm").Visible = False
        End If

        Dim dr As Foxtable.DataRow
        ' The default printer is read from the loaded 系统设置 DataTable instead of through SQL, so
        ' this line needs a row with that 列名 to exist, because dr is indexed directly.
        dr = GlobalProperties.DataTables("系统设置").Find("列名='默认打印机'")
        e.Form.Controls.Item("ComboBox1").Value = dr("列值")

        Dim str As String
        sqlcmd.CommandText = "select 列值 FROM [系统设置] WHERE 列名 = '显示零'"
        str = sqlcmd.ExecuteScalar()
        If str = "是" Then
            e.Form.Controls.Item("cb_dy").checked = True

        Else
            e.Form.Controls.Item("cb_dy").checked = False

        End If

        Dim strzf As String
        sqlcmd.CommandText = "select 列值 FROM [系统设置] WHERE 列名 = '显示作废单据'"
        strzf = sqlcmd.ExecuteScalar()
        If strzf = "是" Then
            e.Form.Controls.Item("cb_xszf").checked = True

        Else
            e.Form.Controls.Item("cb_xszf").checked = False
        End If

    End Sub

    Sub Click_8e34c9ea(ByVal e As Foxtable.ControlEventArgs)
        ' The row-count guard keeps Current from being used on an empty table. Choosing No deletes
        ' nothing.
        If Tables("贷记凭证").Rows.Count > 0 Then
            If MessageBox.Show("是否删除当前单据?", "提示", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.Yes Then
                Tables("贷记凭证").Current.Delete()
            Else
                Return
            End If
        End If
    End Sub

    Sub Click_8e98de36(ByVal e As Foxtable.ControlEventArgs)
        ' Swaps the clicked control for the hidden 金额 input (AfterLoad_94913510 hides it on load)
        ' and gives it focus.
        e.Sender.Visible = False
        e.Form.Controls("金额").Visible = True
        e.Form.Controls("金额").Select()

    End Sub

    Sub Click_8eb6dd5d(ByVal e As Foxtable.ControlEventArgs)
        ' With no rows in 进账_pconf, the form is not closed at all.
        If DataTables("进账_pconf").DataRows.Count > 0 Then '是否有数据存在,如果有数据存在
            ' Any state other than Unchanged means the current row has edits that are not saved,
            ' so the user is asked before closing.
            If Tables("进账_pconf").Current.DataRow.RowState <> Foxtable.DataRowState.Unchanged Then
                If MessageBox.Show("确认不保存退出吗?", "提示", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.Yes Then  '弹出提示信息，询问用户是否删除，如果选择确认，则直接关闭窗体
                    e.Form.Close()
                    ' Runs after the form closes and reloads 进账_pconf, so the unsaved edits on the
                    ' current row are not kept in memory.
                    DataTables("进账_pconf").Load(False)
                Else  '如果选择取消，则
                    e.Cancel = True
                End If
            Else
                e.Form.Close()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Copies 分位_Y to every other digit's Y column and greys those controls, so all digits print on
    ''' one line. For example, 分位_Y = 30 sets all ten columns to 30.
    ''' </summary>
    Sub CheckedChanged_8f456bbb(ByVal e As Foxtable.ControlEventArgs)
        Dim Sarr As String()
        Dim str As String = "角位_Y,个位_Y,十位_Y,百位_Y,千位_Y,万位_Y,十万_Y,百万_Y,千万_Y,亿位_Y"
        Dim R As Row = GlobalProperties.Tables("支票_pconf").Current
        Sarr = str.Split(",")

        For i As Integer = 0 To Sarr.Length - 1
            R.Item(Sarr(i)) = e.Form.Controls("分位_Y").value
            e.Form.Controls(Sarr(i)).BackColor = Gainsboro
        Next

        ' When the box is unchecked, the copy above is undone: controls are blanked, columns are
        ' set to 0, and backgrounds turn white again. The copy still runs first on every change.
        If e.Form.Controls("CheckBox1").checked = False Then
            For i As Integer = 0 To Sarr.Length - 1
                e.Form.Controls(Sarr(i)).value = Nothing
                R.Item(Sarr(i)) = 0
                e.Form.Controls(Sarr(i)).BackColor = White
            Next
        End If
    End Sub

    Sub Click_8fb23702(ByVal e As Foxtable.ControlEventArgs)
        If Tables("用途").Rows.Count > 0 Then
            Dim R As Row = Tables("用途").Current
            If MessageBox.Show("确认要删除用途吗?", "提示", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.Yes Then
                R.Delete()
            Else
                Return
            End If
        End If
    End Sub

    Sub Click_906b45cc(ByVal e As Foxtable.ControlEventArgs)
        Tables("电汇单修改列表_table1").Sort = "汇款人_行名"
    End Sub

    Sub Click_90d281d3(ByVal e As Foxtable.ControlEventArgs)
        GlobalProperties.Forms("开户行列表").Open()
    End Sub

    Sub DataFormat_90de7ba1(ByVal e As Foxtable.BindingEventArgs)
        ' The two DataFormat handlers differ only in the position argument (4 here, 1 below) that
        ' they pass to ChineseFunctions.GetDigit with the ￥ symbol.
        e.Value = ChineseFunctions.GetDigit(e.Value, 4, "￥"c)
    End Sub

    Sub Click_910ce832(ByVal e As Foxtable.ControlEventArgs)
        ' 内码 links a cheque to its print-format row in 支票_pconf.
        Dim thisid As String = Tables("支票").Current.Item("内码") '此是当前单据的主键值，通过主键值可以找到格式表的行位置
        Dim table1 As Table = GlobalProperties.Tables("支票_pconf")
        ' The search starts just after the current position of 支票_pconf.
        Dim rowindex1 As Integer = table1.FindRow("[内码]='" & thisid & "'", table1.Position + 1, True) '在找打印格式时找不到则为-1
        If rowindex1 >= 0 Then '找到此行格式后设置当前行
            GlobalProperties.Tables("支票_pconf").Position = rowindex1
            GlobalProperties.Forms("修改打印参数").Open()
        Else
            MessageBox.Show("未找到对应格式,接下来系统会自动弹出添加格式窗口,请添加打印参数!")
            ' A new format row is added and made current before the add form opens, so that form
            ' edits the new row.
            GlobalProperties.Tables("支票_pconf").AddNew()
            GlobalProperties.Forms("添加打印参数").Open()
        End If

    End Sub

    Sub DataFormat_913f1977(ByVal e As Foxtable.BindingEventArgs)
        e.Value = ChineseFunctions.GetDigit(e.Value, 1, "￥"c)
    End Sub

    Sub Click_92017c21(ByVal e As Foxtable.ControlEventArgs)
        e.Form.Close()

    End Sub

    Sub Click_925195a7(ByVal e As Foxtable.ControlEventArgs)
        ' Overwrites every coordinate of the current 进账_pconf row with the values from the row
        ' that Find("77") locates, which serves as the stored factory layout. Choosing No changes
        ' nothing.
        If MessageBox.Show("确认要恢复默认位置参数吗?,当前参数将会被清除?", "请确认", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.Yes Then
            Dim R As Row = GlobalProperties.Tables("进账_pconf").Current
            Dim ri As Integer = GlobalProperties.Tables("进账_pconf").Find("77")

            If ri > -1 Then '判断是否找到此行
                Dim R1 As Row = GlobalProperties.Tables("进账_pconf").Rows(ri)

                R("年_X") = R1("年_X")
                R("年_Y") = R1("年_Y")
                R("月_X") = R1("月_X")
                R("月_Y") = R1("月_Y")
                R("日_X") = R1("日_X")
                R("日_Y") = R1("日_Y")
                R("出票人_全称_X") = R1("出票人_全称_X")
                R("出票人_全称_Y") = R1("出票人_全称_Y")
                R("出票人_账号_X") = R1("出票人_账号_X")
                R("出票人_账号_Y") = R1("出票人_账号_Y")
                R("出票人_开户行名_X") = R1("出票人_开户行名_X")
                R("出票人_开户行名_Y") = R1("出票人_开户行名_Y")
                R("收款人_全称_X") = R1("收款人_全称_X")
                R("收款人_全称_Y") = R1("收款人_全称_Y")
                R("收款人_账号_X") = R1("收款人_账号_X")
                R("收款人_账号_Y") = R1("收款人_账号_Y")
                R("收款人_开户行名_X") = R1("收款人_开户行名_X")
                R("收款人_开户行名_Y") = R1("收款人_开户行名_Y")
                R("金额_X") = R1("金额_X")
                R("金额_Y") = R1("金额_Y")
                R("亿位_X") = R1("亿位_X")
                R("亿位_Y") = R1("亿位_Y")
                R("千万_X") = R1("千万_X")
                R("千万_Y") = R1("千万_Y")
                R("百万_X") = R1("百万_X")
                R("百万_Y") = R1("百万_Y")
                R("十万_X") = R1("十万_X")
                R("十万_Y") = R1("十万_Y")
                R("万位_X") = R1("万位_X")
                R("万位_Y") = R1("万位_Y")
                R("千位_X") = R1("千位_X")
                R("千位_Y") = R1("千位_Y")
                R("百位_X") = R1("百位_X")
                R("百位_Y") = R1("百位_Y")
                R("十位_X") = R1("十位_X")
                R("十位_Y") = R1("十位_Y")
                R("个位_X") = R1("个位_X")
                R("个位_Y") = R1("个位_Y")
                R("角位_X") = R1("角位_X")
                R("角位_Y") = R1("角位_Y")
                R("分位_X") = R1("分位_X")
                R("分位_Y") = R1("分位_Y")
                R("票据种类_X") = R1("票据种类_X")
                R("票据种类_Y") = R1("票据种类_Y")
                R("票据张数_X") = R1("票据张数_X")
                R("票据张数_Y") = R1("票据张数_Y")
                R("票据号码_X") = R1("票据号码_X")
                R("票据号码_Y") = R1("票据号码_Y")

            Else
                MessageBox.Show("没有找到默认数据,请按<ALT+F12>添加!", "提示", MessageBoxButtons.OK, MessageBoxIcon.Information)


            End If
        Else

        End If
    End Sub

    ''' <summary>
    ''' Lays out the digit positions evenly to the right of 亿位_X. Both inputs are checked even when
    ''' the box is being unchecked.
    ''' </summary>
    Sub CheckedChanged_92b8be37(ByVal e As Foxtable.ControlEventArgs) '此代码处理修改电汇各位参数
        If e.Form.Controls("TextBox1").value = Nothing Then '如果没有输入间隔值时，要求必须输入后才能操作
            MessageBox.Show("请输入各金额位的间隔值一般为4或者5毫米")
            e.Form.Controls("TextBox1").Select()
            Return
        End If
        If e.Form.Controls("亿位_X").value = Nothing Then
            MessageBox.Show("请输入亿位的横向值,如果不确认可用直尺测试一下到左边的距离")
            e.Form.Controls("亿位_X").Select()
            Return
        End If

        Dim R As Row = GlobalProperties.Tables("电汇_pconf").Current '当前行
        ' The text is converted to Single, so it has to be numeric. It is the spacing added per
        ' digit.
        Dim Jg As Single = e.Form.Controls("TextBox1").text
        Dim str As String = "千万_X,百万_X,十万_X,万位_X,千位_X,百位_X,十位_X,个位_X,角位_X,分位_X"
        Dim Sarr As String() = str.Split(",")

        If e.Form.Controls("CheckBox6").checked = True Then
            For i As Integer = 0 To Sarr.Length - 1

                ' Position i+1 steps from the 亿位 anchor. With 亿位_X = 50 and a spacing of 4: 千万_X =
                ' 54, 百万_X = 58, … 分位_X = 50 + 4×10 = 90.
                R.Item(Sarr.GetValue(i)) = R.Item("亿位_X") + Jg * (i + 1)
                e.Form.Controls(Sarr.GetValue(i)).BackColor = Gainsboro


            Next

        End If

        ' Unchecking clears all ten computed columns to 0 and restores the white backgrounds.
        If e.Form.Controls("CheckBox6").checked = False Then '将位置还原
            For i As Integer = 0 To Sarr.Length - 1

                e.Form.Controls(Sarr.GetValue(i)).value = Nothing
                R.Item(Sarr.GetValue(i)) = 0
                e.Form.Controls(Sarr.GetValue(i)).BackColor = White

            Next

        End If
    End Sub

    Sub Click_92e00fcc(ByVal e As Foxtable.ControlEventArgs)
        Dim R As Row = Tables("客户资料").Current
        If MessageBox.Show("确认要删除当前客户资料吗?", "提示", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.Yes Then
            ' Deletes whatever customer row is current in 客户资料. Choosing No sets e.Cancel instead.
            R.Delete()
        Else
            e.Cancel = True
        End If
    End Sub

    Sub AfterLoad_93663591(ByVal e As Foxtable.FormEventArgs)
        ' Disables the window's X button, so the form's own buttons are the way to close it.
        e.Form.DisableXButton()
    End Sub

    Sub KeyDown_93663591(ByVal e As Foxtable.ControlKeyEventArgs)
        If e.Alt = True AndAlso e.KeyCode = Keys.F12 Then
            MessageBox.Show("修改此参数一定要慎重!", "注意", MessageBoxButtons.OK, MessageBoxIcon.Information)
            ' Alt+F12 opens the form that edits the default wire-transfer parameters, after a
            ' warning.
            GlobalProperties.Forms("电汇默认参数").Open(Integer.MaxValue, Integer.MaxValue)
            Return
        End If

    End Sub

    Sub Click_93ee1d15(ByVal e As Foxtable.ControlEventArgs)
        If Tables("电汇单").Rows.Count > 0 Then
            ' Printing needs the current 电汇单 row to be saved first. Any pending edit stops it
            ' here.
            If Tables("电汇单").Current.DataRow.RowState <> Foxtable.DataRowState.Unchanged Then
                MessageBox.Show("请保存单据后再执行打印操作", "提示信息", MessageBoxButtons.OK)
                Return
            End If

            GlobalProperties.Forms("电汇单打印").Open(Integer.MaxValue, Integer.MaxValue)
        Else
            MessageBox.Show("请增加单据后再保存!", "提示信息", MessageBoxButtons.OK)
        End If


    End Sub

    Sub DataFormat_947ad493(ByVal e As Foxtable.BindingEventArgs)
        ' Shows only the month, padded to two digits; a March date displays as "03". A value of
        ' Nothing is left as is.
        If e.Value IsNot Nothing Then e.Value = Format(e.Value.month, "00")
    End Sub

    Sub AfterLoad_94913510(ByVal e As Foxtable.FormEventArgs)
        e.form.DisableXButton()
        Dim t1 As Foxtable.DataRow = GlobalProperties.DataTables("系统设置").Find("列名 = '单位名称'")
        Dim str As String '使用字符串处理一下标题
        str = e.Form.Text

        ' When Vars("reg") is False, the title gets the zcts variable appended. Otherwise it gets
        ' a licence line that names the 单位名称 setting.
        If GlobalProperties.Vars("reg") = False Then '判断是否是演示版
            e.Form.Text = str & "----------------" & GlobalProperties.Vars("zcts")

        Else
            e.Form.Text = str & "---------------本软件授权给:" & t1("列值") & "使用!"

        End If

        ' Hidden until Click_8e98de36 reveals it.
        e.Form.Controls("金额").Visible = False

        Dim R As Row = GlobalProperties.Tables("贷记凭证修改列表_table1").Current
        ' textbox7 shows the current list row's 金额 after conversion by ChineseFunctions.CUMoney.
        e.Form.Controls("textbox7").value = ChineseFunctions.CUMoney(R("金额"))

    End Sub

    Sub Click_9556d132(ByVal e As Foxtable.ControlEventArgs)
        ' When only the '88' and '77' rows are left, nothing is deleted.
        If GlobalProperties.DataTables("进账_pconf").Select("[内码]<>'88' and [内码]<>'77'").Count > 0 Then
            If MessageBox.Show("确认删除当前格式吗?", "确认?", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.Yes Then
                ' The count is taken over 进账_pconf, but the row deleted is the current row of
                ' 进账格式列表_table1.
                GlobalProperties.Tables("进账格式列表_table1").Current.Delete()
            Else
                e.Cancel = True
            End If
        End If
    End Sub

    Sub AfterLoad_95ce182b(ByVal e As Foxtable.FormEventArgs)
        ' The row that Find("88") locates holds the default deposit-slip parameters this form
        ' edits. It is separate from the 77 row that Click_925195a7 restores from.
        Dim rowIndex As Integer = GlobalProperties.Tables("进账_pconf").Find("88")

        If rowIndex > -1 Then
            GlobalProperties.Tables("进账_pconf").Position = rowIndex
        Else
            MessageBox.Show("没有找到默认参数,本次系统将自动增加默认格式,请输入默认值!", "提示信息", MessageBoxButtons.OK, MessageBoxIcon.Error)
            ' If that row is missing, a blank row is added and becomes current, so the user can
            ' enter the defaults.
            GlobalProperties.Tables("进账_pconf").AddNew()
        End If
        e.Form.DisableXButton()
    End Sub

    Sub KeyDown_95ce182b(ByVal e As Foxtable.ControlKeyEventArgs)
        ' Same Alt+F12 handling as KeyDown_93663591, and it opens the same 电汇默认参数 form.
        If e.Alt = True AndAlso e.KeyCode = Keys.F12 Then
            MessageBox.Show("修改此参数一定要慎重!", "注意", MessageBoxButtons.OK, MessageBoxIcon.Information)
            GlobalProperties.Forms("电汇默认参数").Open(Integer.MaxValue, Integer.MaxValue)
            Return
        End If
    End Sub

End Module
