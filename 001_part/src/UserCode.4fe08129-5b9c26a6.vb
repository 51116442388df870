' Event handlers for Foxtable forms that print, delete and configure payment slips. Buttons check
' that the current slip is saved before opening a print or print-layout form, and they keep print
' positions in the 贷记_pconf and 电汇_pconf tables, where the row whose 内码 is "88" acts as the
' default layout. Combo boxes refill their lists from the "data" connection or the installed
' printers each time they are entered. The DataFormat handlers turn a bound amount into the single
' figure for one printed place, using place indexes from -2 to 6. The query button builds a row
' filter from whichever search controls hold values.
Option Compare Text
Imports Foxtable

Partial Public Module UserCode

    ''' <summary>
    ''' Printing only goes ahead when the table has rows and the current row's RowState is
    ''' Unchanged, so the print form never shows edits that are not yet saved.
    ''' </summary>
    Public Sub Click_4fe08129(ByVal e As Foxtable.ControlEventArgs)
        If Tables("贷记凭证").Rows.Count > 0 Then
            If Tables("贷记凭证").Current.DataRow.RowState <> Foxtable.DataRowState.Unchanged Then
                MessageBox.Show("请保存单据后再执行打印操作", "提示信息", MessageBoxButtons.OK)
            Else
                Forms("贷记凭证打印").Open(Integer.MaxValue, Integer.MaxValue)
            End If

        Else
            MessageBox.Show("请增加单据后再保存!", "提示信息", MessageBoxButtons.OK)
        End If
    End Sub

    Public Sub DataFormat_501bf899(ByVal e As Foxtable.BindingEventArgs)
        ' Asks GetDigit for place index 3 with the ￥ sign; the sibling DataFormat handlers pass
        ' -2, -1, 0, 1, 5 and 6, one index for each printed place of the amount.
        e.Value = Foxtable.ChineseFunctions.GetDigit(e.Value, 3, "￥")
    End Sub

    Public Sub Click_504ce54e(ByVal e As Foxtable.ControlEventArgs)
        Forms("开户行列表").Open(Integer.MaxValue, Integer.MaxValue)
    End Sub

    ''' <summary>
    ''' The query runs on every Enter, so bank names added since the form opened show up in the
    ''' drop-down.
    ''' </summary>
    Public Sub Enter_5088fbd9(ByVal e As Foxtable.ControlEventArgs)
        Dim cmd As New SQLCommand
        cmd.ConnectionName = "data"
        cmd.CommandText = "SELECT DISTINCT 开户行名 From {开户行}"
        Dim dt As DataTable = cmd.ExecuteReader
        ' GetComboListString turns the 开户行名 column of the result into the string ComboList
        ' expects.
        e.Sender.ComboList = dt.GetComboListString("开户行名")
    End Sub

    ''' <summary>
    ''' Cities depend on the province chosen in ComboBox1, so an empty province shows a hint and
    ''' returns before any query runs.
    ''' </summary>
    Public Sub Enter_50ab6c33(ByVal e As Foxtable.ControlEventArgs)
        Dim province As String = e.Form.Controls("ComboBox1").value
        If province = "" Then
            MessageBox.Show("请先选择所在的省再选择市!", "友情提示", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Return
        End If
        Dim cmd As New SQLCommand
        cmd.ConnectionName = "data"
        ' Single quotes in the province are doubled so the value stays inside the SQL literal; a'b
        ' becomes a''b.
        cmd.CommandText = "SELECT DISTINCT 县市 From {行政区划} where 省= '" & province.Replace("'", "''") & "'"
        Dim dt As DataTable = cmd.ExecuteReader
        e.Sender.ComboList = dt.GetComboListString("县市")
    End Sub

    ''' <summary>
    ''' Each search control that holds a value adds one condition, and a condition after the first
    ''' is joined with " And ".
    ''' </summary>
    Public Sub Click_50bbacbc(ByVal e As Foxtable.ControlEventArgs)

        Dim t As Table = Tables("电汇单条件查询_table1")

        '筛选表达式
        Dim Filter As String

        '汇票日
        Dim F汇票日 As Foxtable.WinForm.DateTimePicker = e.Form.Controls("DateTimePicker1")

        '到票日
        Dim F到票日 As Foxtable.WinForm.DateTimePicker = e.Form.Controls("DateTimePicker2")

        '出票人账号
        Dim F出票人账号 As Foxtable.WinForm.TextBox = e.Form.Controls("TextBox1")

        '金额下限
        Dim F金额下限 As Foxtable.WinForm.NumericComboBox = e.Form.Controls("NumericComboBox1")

        '金额上限
        Dim F金额上限 As Foxtable.WinForm.NumericComboBox = e.Form.Controls("NumericComboBox2")

        '收款人
        Dim F收款人 As Foxtable.WinForm.ComboBox = e.Form.Controls("ComboBox4")

        '汇票日
        If F汇票日.Value IsNot Nothing Then
            ' Filter starts as Nothing, and under Option Compare Text Nothing compares as "", so
            ' no " And " goes before the first condition.
            If Filter > "" Then Filter &= " And "
            ' Dates are wrapped in # as date literals; this bound and the next one both test 开票日期,
            ' so the two pickers give a start and an end date.
            Filter &= ("开票日期 >= #" & F汇票日.Value & "#")
        End If

        '到票日
        If F到票日.Value IsNot Nothing Then
            If Filter > "" Then Filter &= " And "
            Filter &= ("开票日期 <= #" & F到票日.Value & "#")
        End If

        '出票人账号
        If F出票人账号.Value IsNot Nothing Then
            If Filter > "" Then Filter &= " And "
            Filter &= ("汇款人_账号 = '" & Replace(F出票人账号.Value, "'", "''") & "'")
        End If

        '金额下限
        If F金额下限.Value IsNot Nothing Then
            If Filter > "" Then Filter &= " And "
            ' Amounts are added without quotes as numeric comparisons; with only 100 and 500 set
            ' in the two amount boxes the filter becomes "金额 >= 100 And 金额 <= 500".
            Filter &= ("金额 >= " & F金额下限.Value)
        End If

        '金额上限
        If F金额上限.Value IsNot Nothing Then
            If Filter > "" Then Filter &= " And "
            Filter &= ("金额 <= " & F金额上限.Value)
        End If

        '收款人
        If F收款人.Value IsNot Nothing Then
            If Filter > "" Then Filter &= " And "
            Filter &= ("收款人_全称 = '" & Replace(F收款人.Value, "'", "''") & "'")
        End If
        ' When no control holds a value, Filter is still Nothing when it is assigned here.
        t.Filter = Filter
        t.AutoSizeCols(2)
        e.Form.Controls("Label3").Visible = True
        ' The count comes from Compute over 编号 on the same table, so the label reports the rows
        ' the filter left visible.
        e.Form.Controls("Label3").text = "满足条件的结果有:" & Tables("电汇单条件查询_table1").Compute("Count(编号)") & "笔"
    End Sub

    ''' <summary>
    ''' Deletes the current 进账单 row only after the user answers Yes; with no rows nothing happens at
    ''' all.
    ''' </summary>
    Public Sub Click_517386e9(ByVal e As Foxtable.ControlEventArgs)
        If Tables("进账单").Rows.Count > 0 Then
            If MessageBox.Show("是否删除当前单据?", "提示", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes Then
                Tables("进账单").Current.Delete()
            Else

            End If
        End If
    End Sub

    Public Sub DataFormat_52734607(ByVal e As Foxtable.BindingEventArgs)
        e.Value = Foxtable.ChineseFunctions.GetDigit(e.Value, 1, "￥")
    End Sub

    ''' <summary>
    ''' Same Yes/No delete flow as the 进账单 button, applied to the 电汇单 table.
    ''' </summary>
    Public Sub Click_54286702(ByVal e As Foxtable.ControlEventArgs)
        If Tables("电汇单").Rows.Count > 0 Then
            If MessageBox.Show("是否删除当前单据?", "提示", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes Then
                Tables("电汇单").Current.Delete()
            Else

            End If
        End If
    End Sub

    ''' <summary>
    ''' Restores the current 电汇_pconf row by copying every X/Y position field from the row that Find
    ''' locates for "88", the default layout.
    ''' </summary>
    Public Sub Click_549dc470(ByVal e As Foxtable.ControlEventArgs)
        If MessageBox.Show("确认要恢复默认位置参数吗?,此格式不包含汇出(入)省/市参数位置!当前参数将会被清除?", "请确认", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes Then
            Dim r, m As Foxtable.Row
            Dim i As Integer
            r = Tables("电汇_pconf").Current
            i = Tables("电汇_pconf").Find("88")
            ' If Find returns -1 there is no default row, and the user is told to add one with
            ' ALT+F12.
            If i > -1 Then
                m = Tables("电汇_pconf").Rows(i)
                ' Fields are only assigned here and not saved, so the current row stays modified
                ' until it is saved elsewhere.
                r.Item("类型p_X") = m.Item("类型p_X")
                r.Item("类型p_Y") = m.Item("类型p_Y")
                r.Item("类型J_X") = m.Item("类型J_X")
                r.Item("类型J_Y") = m.Item("类型J_Y")
                r.Item("年_X") = m.Item("年_X")
                r.Item("年_Y") = m.Item("年_Y")
                r.Item("月_X") = m.Item("月_X")
                r.Item("月_Y") = m.Item("月_Y")
                r.Item("日_X") = m.Item("日_X")
                r.Item("日_Y") = m.Item("日_Y")
                r.Item("汇款人_全称_X") = m.Item("汇款人_全称_X")
                r.Item("汇款人_全称_Y") = m.Item("汇款人_全称_Y")
                r.Item("汇款人_账号_X") = m.Item("汇款人_账号_X")
                r.Item("汇款人_账号_Y") = m.Item("汇款人_账号_Y")
                r.Item("汇款人_省_X") = m.Item("汇款人_省_X")
                r.Item("汇款人_省_Y") = m.Item("汇款人_省_Y")
                r.Item("汇款人_市_X") = m.Item("汇款人_市_X")
                r.Item("汇款人_市_Y") = m.Item("汇款人_市_Y")
                r.Item("汇出行名称_X") = m.Item("汇出行名称_X")
                r.Item("汇出行名称_Y") = m.Item("汇出行名称_Y")
                r.Item("收款人_全称_X") = m.Item("收款人_全称_X")
                r.Item("收款人_全称_Y") = m.Item("收款人_全称_Y")
                r.Item("收款人_账号_X") = m.Item("收款人_账号_X")
                r.Item("收款人_账号_Y") = m.Item("收款人_账号_Y")
                r.Item("收款人_省_X") = m.Item("收款人_省_X")
                r.Item("收款人_省_Y") = m.Item("收款人_省_Y")
                r.Item("收款人_市_X") = m.Item("收款人_市_X")
                r.Item("收款人_市_Y") = m.Item("收款人_市_Y")
                r.Item("汇入行名称_X") = m.Item("汇入行名称_X")
                r.Item("汇入行名称_Y") = m.Item("汇入行名称_Y")
                r.Item("金额大写_X") = m.Item("金额大写_X")
                r.Item("金额大写_Y") = m.Item("金额大写_Y")
                r.Item("支付密码_X") = m.Item("支付密码_X")
                r.Item("支付密码_Y") = m.Item("支付密码_Y")
                r.Item("附加信息_X") = m.Item("附加信息_X")
                r.Item("附加信息_Y") = m.Item("附加信息_Y")
                r.Item("分位_X") = m.Item("分位_X")
                r.Item("分位_Y") = m.Item("分位_Y")
                r.Item("角位_X") = m.Item("角位_X")
                r.Item("角位_Y") = m.Item("角位_Y")
                r.Item("个位_X") = m.Item("个位_X")
                r.Item("个位_Y") = m.Item("个位_Y")
                r.Item("十位_X") = m.Item("十位_X")
                r.Item("十位_Y") = m.Item("十位_Y")
                r.Item("百位_X") = m.Item("百位_X")
                r.Item("百位_Y") = m.Item("百位_Y")
                r.Item("千位_X") = m.Item("千位_X")
                r.Item("千位_Y") = m.Item("千位_Y")
                r.Item("万位_X") = m.Item("万位_X")
                r.Item("万位_Y") = m.Item("万位_Y")
                r.Item("十万_X") = m.Item("十万_X")
                r.Item("十万_Y") = m.Item("十万_Y")
                r.Item("百万_X") = m.Item("百万_X")
                r.Item("百万_Y") = m.Item("百万_Y")
                r.Item("千万_X") = m.Item("千万_X")
                r.Item("千万_Y") = m.Item("千万_Y")
                r.Item("亿位_X") = m.Item("亿位_X")
                r.Item("亿位_Y") = m.Item("亿位_Y")
            Else
                MessageBox.Show("没有找到默认数据,请按<ALT+F12>添加!", "提示", MessageBoxButtons.OK, MessageBoxIcon.Information)
            End If
        Else

        End If
    End Sub

    Public Sub Click_54bbdf88(ByVal e As Foxtable.ControlEventArgs)
        Forms("开户行列表").Open(Integer.MaxValue, Integer.MaxValue)
    End Sub

    Public Sub DataFormat_56177ac1(ByVal e As Foxtable.BindingEventArgs)
        e.Value = Foxtable.ChineseFunctions.GetDigit(e.Value, 5, "￥")
    End Sub

    Public Sub Click_5632fd10(ByVal e As Foxtable.ControlEventArgs)

        ' Printing needs saved data: if the current slip has pending changes only a message is
        ' shown.
        If Tables("贷记凭证").Current.DataRow.RowState <> Foxtable.DataRowState.Unchanged Then
            MessageBox.Show("请保存后再打印!")
        Else
            Dim slipRow As Foxtable.Row
            Dim t As Foxtable.Table
            Dim i As Integer
            slipRow = Tables("贷记凭证").Current
            ' The layout row is matched to the slip through the shared 内码 value.
            Dim slipCode As String = slipRow.Item("内码")
            t = Tables("贷记_pconf")
            ' The search for the matching 贷记_pconf row starts at the row after the layout table's
            ' current position.
            i = t.FindRow("[内码]='" & slipCode & "'", t.position + 1, True)
            If i >= 0 Then
                ' Moving Position onto the found row is what the edit form then shows.
                t.Position = i
                Forms("贷记格式修改").Open(Integer.MaxValue, Integer.MaxValue)
            Else
                MessageBox.Show("未找到对应行的打印参数,请在弹出的窗口中添加!")
                ' With no match, a new blank layout row becomes current before the add form opens,
                ' so the add form fills that row.
                t.AddNew()
                Forms("贷记格式添加").Open(Integer.MaxValue, Integer.MaxValue)
            End If
        End If
    End Sub

    Public Sub DataFormat_563a436c(ByVal e As Foxtable.BindingEventArgs)
        e.Value = Foxtable.ChineseFunctions.GetDigit(e.Value, 6, "￥")
    End Sub

    Public Sub Click_56578566(ByVal e As Foxtable.ControlEventArgs)
        Forms("电汇格式列表").Open(Integer.MaxValue, Integer.MaxValue)
    End Sub

    Public Sub AfterLoad_573f2473(ByVal e As Foxtable.FormEventArgs)
        e.Form.Controls("TextBox1").Select()
    End Sub

    Public Sub AfterLoad_574affc9(ByVal e As Foxtable.FormEventArgs)
        Dim r As Foxtable.Row
        r = Tables("支票").Current
        Dim cmd As New SQLCommand
        cmd.ConnectionName = "data"
        ' Looks up the parent bank (所属行) of the cheque's paying bank; quotes in the bank name are
        ' doubled for the SQL literal.
        cmd.CommandText = "Select 所属行 from {开户行} where 开户行名='" & Convert.ToString(r.Item("付款行")).Replace("'", "''") & "'"
        Dim v As String
        ' ExecuteScalar returns the single value of the first row, and v is used in two labels.
        v = cmd.ExecuteScalar
        e.Form.Controls("Label28").text = v & "(" & r.Item("类别") & ")"
        e.Form.Controls("Label29").text = v
        e.Form.Controls("Label30").text = r.Item("类别") & "存根"
        Dim dr As Foxtable.DataRow = DataTables("系统设置").Find("列名 = '单位名称'")
        Dim s As String = e.Form.Text
        ' Unregistered copies add the text held in Vars "zcts" to the title; registered ones name
        ' the licensee from the 系统设置 row whose 列名 is 单位名称.
        If Vars.Var("reg") = False Then
            e.Form.Text = s & "----------------" & Vars.Var("zcts")
        Else
            e.Form.Text = s & "---------------本软件授权给:" & dr.Item("列值") & "使用!"
        End If
    End Sub

    Public Sub Click_57b311d4(ByVal e As Foxtable.ControlEventArgs)
        e.Form.Close()
    End Sub

    Public Sub Click_587abd5a(ByVal e As Foxtable.ControlEventArgs)
        e.Form.close()
    End Sub

    ''' <summary>
    ''' Unticks the "mm" box on 系统设置 when that form is open, so it does not stay checked after this
    ''' form closes.
    ''' </summary>
    Public Sub Click_58cd8a9e(ByVal e As Foxtable.ControlEventArgs)
        If Forms("系统设置").Opened Then
            Forms("系统设置").Controls("mm").checked = False
        End If

        e.Form.close()
    End Sub

    Public Sub AfterLoad_58deabc0(ByVal e As Foxtable.FormEventArgs)
        ' The window's X button is turned off, so the form has to be closed through its own
        ' buttons.
        e.Form.DisableXButton()
        Dim dr As Foxtable.DataRow = DataTables("系统设置").Find("列名 = '单位名称'")
        Dim s As String = e.Form.Text
        If Vars.Var("reg") = False Then
            e.Form.Text = s & "----------------" & Vars.Var("zcts")
        Else
            e.Form.Text = s & "---------------本软件授权给:" & dr.Item("列值") & "使用!"
        End If
    End Sub

    Public Sub Click_59177c19(ByVal e As Foxtable.ControlEventArgs)
        ' Every position control that must hold a value before the layout is saved; the names are
        ' control names on this form.
        Dim fieldNames() = Split("收款人行名_X,汇款人_Y,分位_Y,万位_Y,年_Y,十位_X,十位_Y,年_X,票据种类_X,个位_X,收款账号_Y,收款人_Y,十万_X,金额大写_Y,千万_X,万位_X,百位_X,十万_Y,日_Y,角位_X,日_X,月_Y,千位_X,付款账号_X,千位_Y,汇出行名_Y,月_X,收款账号_X,付款行名_X,分位_X,金额大写_X,收款人行名_Y,百万_Y,百万_X,票据种类_Y,汇款账号_Y,收款人_X,个位_Y,付款人_X,角位_Y,千万_Y,百位_Y,L付款人开户行_X,L年_X,L月_X,L日_X,L付款人_X,L付款人账号_X,L年_Y,L月_Y,L日_Y,L付款人_Y,L付款人账号_Y,L付款人开户行_Y,L金额_X,L收款人_X,L收款人账号_X,L收款人开户行_X,L用途_X,L金额_Y,L收款人_Y,L收款人账号_Y,L收款人开户行_Y,L用途_Y", ",")
        Dim i As Integer
        For i = 0 To fieldNames.Length - 1
            ' The first empty control stops the check: it gets a message and the focus, and
            ' nothing is saved.
            If e.Form.Controls(fieldNames(i)).value Is Nothing Then
                MessageBox.Show(fieldNames(i) & "不能为空,请检查")
                e.Form.Controls(fieldNames(i)).Select
                Return
            End If
        Next i
        ' Three outcomes: no changes closes the form at once, changes with No sets e.Cancel and
        ' leaves the form open, and changes with Yes save and go on.
        If Tables("贷记_pconf").Current.DataRow.RowState <> Foxtable.DataRowState.Unchanged Then
            If MessageBox.Show("当前配置参数已经修改,是否保存?", "提示", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes Then
                DataTables("贷记_pconf").Save()
            Else
                e.Cancel = True
                Exit Sub
            End If
        Else
            e.Form.Close()
            Exit Sub
        End If
        ' The row is stamped with 内码 "88" as the default format; the restore handler looks up the
        ' same key in 贷记_pconf.
        Tables("贷记_pconf").Current.Item("内码") = "88"
        ' The row is saved again after 内码 and 格式名称 are stamped, and Load refreshes the table so
        ' the stored default is what later lookups see.
        Tables("贷记_pconf").Current.Item("格式名称") = "贷记单默认格式"
        DataTables("贷记_pconf").Save()
        DataTables("贷记_pconf").Load()
        MessageBox.Show("保存成功")
        e.Form.close()
    End Sub

    Public Sub DataFormat_5b18aca6(ByVal e As Foxtable.BindingEventArgs)
        e.Value = Foxtable.ChineseFunctions.GetDigit(e.Value, -2, "￥")
    End Sub

    Public Sub DataFormat_5b2a22fd(ByVal e As Foxtable.BindingEventArgs)
        e.Value = Foxtable.ChineseFunctions.GetDigit(e.Value, -1, "￥")
    End Sub

    ''' <summary>
    ''' Builds the printer drop-down each time it is entered, so printers installed since the form
    ''' opened show up.
    ''' </summary>
    Public Sub Enter_5b7cfc40(ByVal e As Foxtable.ControlEventArgs)
        Dim printerList As String = ""
        For Each printerName As String In InstalledPrinters
            ' Names are joined with "|", the separator ComboList uses; printers A and B give
            ' "A|B|".
            printerList = printerList & printerName & "|"
        Next
        ' Cuts the trailing "|" and any null characters, so "A|B|" becomes "A|B"; with no printers
        ' the list stays empty.
        printerList = printerList.TrimEnd("|"c, ChrW(0))
        Dim combox1 As Foxtable.WinForm.ComboBox
        combox1 = Forms("系统设置").Controls("ComboBox1")
        combox1.ComboList = printerList
    End Sub

    Public Sub DataFormat_5b9c26a6(ByVal e As Foxtable.BindingEventArgs)
        ' Index 0 is the units place; with -1 and -2 handled above, the indexes run from the fen
        ' place up to 6.
        e.Value = Foxtable.ChineseFunctions.GetDigit(e.Value, 0, "￥")
    End Sub

End Module
