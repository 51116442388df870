' Event handlers for Foxtable forms that read and write shared tables, forms and controls through
' GlobalProperties. Several handlers check that every control named in a comma-separated list has
' a value and stop at the first empty one before saving a layout-configuration table. Others save
' the current remittance row after a two-step bank-code lookup, delete checked rows, restore
' layout coordinates from a default row, or format and validate amount fields. Rows edited through
' Tables(...).Current are written out only by the DataTables(...).Save calls.
Option Compare Text

Imports Foxtable

Partial Public Module UserCode '用户代码,请不要改动本行

    Public Sub Click_7f41cad2(ByVal e As ControlEventArgs)
        Dim names As String()
        ' Checked in list order, so the first empty control in this string is the one reported and
        ' focused, not the first one on screen.
        Dim fieldList As String = "收款人行名_X,汇款人_Y,分位_Y,万位_Y,年_Y,十位_X,十位_Y,年_X,用途_X,个位_X,收款账号_Y,收款人_Y,十万_X,金额大写_Y,千万_X,万位_X,百位_X,十万_Y,日_Y,角位_X,日_X,月_Y,千位_X,付款账号_X,千位_Y,汇出行名_Y,月_X,收款账号_X,付款行名_X,分位_X,金额大写_X,收款人行名_Y,百万_Y,百万_X,用途_Y,汇款账号_Y,收款人_X,个位_Y,付款人_X,角位_Y,千万_Y,百位_Y,L付款人开户行_X,L年_X,L月_X,L日_X,L付款人_X,L付款人账号_X,L年_Y,L月_Y,L日_Y,L付款人_Y,L付款人账号_Y,L付款人开户行_Y,L金额_X,L收款人_X,L收款人账号_X,L收款人开户行_X,L用途_X,L金额_Y,L收款人_Y,L收款人账号_Y,L收款人开户行_Y,L用途_Y,密码_X,密码_Y"
        Dim i As Integer
        names = fieldList.Split(","c)
        For i = 0 To names.Length - 1
            ' Only a missing value (Nothing) fails the check; the loop exits at the first failure,
            ' so the save and close below never run until every listed control has a value.
            If e.Form.Controls(names(i)).value Is Nothing Then
                MessageBox.Show(names(i) & "不能为空,请检查")
                e.Form.Controls(names(i)).Select()
                Exit Sub
            End If
        Next
        ' The success message comes before the save; after the user dismisses it, the table is
        ' saved and the form closes.
        MessageBox.Show("修改成功")
        GlobalProperties.DataTables("贷记_pconf").Save()
        e.Form.Close()
    End Sub

    Public Sub Click_7f7c27f9(ByVal e As ControlEventArgs)
        Dim cmd As SQLCommand
        Dim ownerBank As String
        Dim urgentBox As WinForm.CheckBox
        Dim fields As String()
        ' This list is matched by index with captionList below, so caption k labels field k; both
        ' hold 12 entries and must be edited together.
        Dim fieldList As String = "dt_rq,汇款人全称,汇款人账号,汇款人_省,汇款人_市,汇款人行名,金额,收款人全称,收款人账号,收款人省,收款人市,收款人行名"
        Dim bankNo As String
        Dim normalBox As WinForm.CheckBox
        Dim captions As String()
        Dim captionList As String = "票据日期,汇款人全称,汇款人账号,汇出地点(省),汇出地点(市),汇出行名称,金额大写,收款人全称,收款人账号,收款人(省),收款人(市),收款人行名"
        Dim k As Integer
        fields = fieldList.Split(","c)
        captions = captionList.Split(","c)
        For k = 0 To fields.Length - 1
            If e.Form.Controls(fields(k)).value Is Nothing Then
                MessageBox.Show(captions(k) & "不能为空,请检查")
                e.Form.Controls(fields(k)).Select()
                Exit Sub
            End If
        Next
        normalBox = e.Form.Controls("CheckBox1")
        urgentBox = e.Form.Controls("CheckBox2")
        ' Exactly one of the two boxes must be checked; with neither or both checked, a message is
        ' shown and nothing is written or saved.
        If Not normalBox.Checked AndAlso Not urgentBox.Checked Then
            MessageBox.Show("请选择票据类型是普通还是加急!", "提示", MessageBoxButtons.OK, MessageBoxIcon.Question)
        ElseIf normalBox.Checked AndAlso urgentBox.Checked Then
            MessageBox.Show("只能选择普通或者加急", "提示", MessageBoxButtons.OK)
        Else
            If normalBox.Checked Then
                GlobalProperties.Tables("电汇单").Current("汇款方式") = "普通"
            Else
                GlobalProperties.Tables("电汇单").Current("汇款方式") = "加急"
            End If
            cmd = New SQLCommand
            cmd.ConnectionName = "data"
            ' A two-step lookup: the remitting bank name gives its 所属行, and that name gives the 序号
            ' in 银行列表. Single quotes are doubled so a name like O'Neil stays inside the SQL
            ' literal, and appending "" turns a missing value into an empty string.
            cmd.CommandText = "select 所属行 from {开户行} where 开户行名='" & Replace(e.Form.Controls("汇款人行名").value & "", "'", "''") & "'"
            ownerBank = CStr(cmd.ExecuteScalar())
            cmd.CommandText = "select 序号 from {银行列表} where 行名='" & Replace(ownerBank, "'", "''") & "'"
            bankNo = CStr(cmd.ExecuteScalar())
            ' CStr of a scalar result that found no row gives Nothing, so this branch also catches
            ' an unknown bank name. In that case the 汇款方式 change stays unsaved on the current row.
            If bankNo IsNot Nothing Then
                GlobalProperties.Tables("电汇单").Current("内码") = bankNo
                GlobalProperties.DataTables("电汇单").Save()
            Else
                MessageBox.Show("取内码出错,请检查单位开户行信息是否正确!", "提示信息", MessageBoxButtons.OK, MessageBoxIcon.Question)
                Exit Sub
            End If
            MessageBox.Show("当前单据保存成功", "恭喜", MessageBoxButtons.OK)
        End If
    End Sub

    Public Sub Click_7f9326c5(ByVal e As ControlEventArgs)
        Dim uncheckedCount As Integer
        Dim t As Table = GlobalProperties.Tables("贷记凭证修改列表_table1")
        uncheckedCount = 0
        ' Counts unchecked rows; when that count equals the total, no row is checked. An empty
        ' table gives 0 = 0 and lands in the "no row selected" message.
        For Each row As Row In t.Rows
            If Not row.Checked Then
                uncheckedCount += 1
            End If
        Next
        If uncheckedCount <> t.Rows.Count Then
            Dim result As DialogResult = MessageBox.Show("您确认要删除吗?", "~温馨提示~", MessageBoxButtons.YesNo, MessageBoxIcon.Question)
            If result = DialogResult.Yes Then
                ' Only the checked rows are deleted, and only after the user answers Yes.
                For Each checkedRow As Row In GlobalProperties.Tables("贷记凭证修改列表_table1").GetCheckedRows()
                    checkedRow.Delete()
                Next
            Else
                Exit Sub
            End If
        Else
            MessageBox.Show("您未选择行,请选择后再点击删除按钮", "~温馨提示~", MessageBoxButtons.OK, MessageBoxIcon.Hand)
        End If
    End Sub

    Public Sub DataFormat_7fb4d157(ByVal e As BindingEventArgs)
        e.Value = ChineseFunctions.GetDigit(CStr(e.Value), 0, "￥"c)
    End Sub

    Public Sub DataFormat_7fcd3010(ByVal e As BindingEventArgs)
        e.Value = ChineseFunctions.GetDigit(CStr(e.Value), 5, "￥"c)
    End Sub

    Public Sub BeforeClose_8033204f(ByVal e As FormEventArgs)
        ' Guarding on the row count first means Current is read only when the table has rows.
        If GlobalProperties.Tables("开户行").Rows.Count > 0 Then
            If GlobalProperties.Tables("开户行").Current.DataRow.RowState <> DataRowState.Unchanged Then
                MessageBox.Show("请先<保存>数据后再退出!")
                ' Cancelling the close keeps the form open so the pending edit on the current row
                ' can be saved first.
                e.Cancel = True
            End If
        End If
    End Sub

    Public Sub Click_80b160d6(ByVal e As ControlEventArgs)
        If MessageBox.Show("确认要恢复默认位置参数吗?,当前参数将会被清除?", "请确认", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes Then
            Dim idx As Integer
            Dim currentRow As Row = GlobalProperties.Tables("支票_pconf").Current
            ' Looks up the row holding "8888" and returns its index, or -1 when there is none.
            ' That row supplies the default front (正), stub (副) and digit-position coordinates.
            idx = GlobalProperties.Tables("支票_pconf").Find("8888", 0, 0, False, False, True)
            If idx > -1 Then
                Dim defaultRow As Row = GlobalProperties.Tables("支票_pconf").Rows(idx)
                ' Each X/Y pair is copied onto the current row one column at a time. Nothing is
                ' saved here, so the restored values stay pending until a save elsewhere.
                currentRow("正_年_X") = defaultRow("正_年_X")
                currentRow("正_年_Y") = defaultRow("正_年_Y")
                currentRow("正_月_X") = defaultRow("正_月_X")
                currentRow("正_月_Y") = defaultRow("正_月_Y")
                currentRow("正_日_X") = defaultRow("正_日_X")
                currentRow("正_日_Y") = defaultRow("正_日_Y")
                currentRow("正_收款人_X") = defaultRow("正_收款人_X")
                currentRow("正_收款人_Y") = defaultRow("正_收款人_Y")
                currentRow("正_付款行_X") = defaultRow("正_付款行_X")
                currentRow("正_付款行_Y") = defaultRow("正_付款行_Y")
                currentRow("正_付款账号_X") = defaultRow("正_付款账号_X")
                currentRow("正_付款账号_Y") = defaultRow("正_付款账号_Y")
                currentRow("正_金额_X") = defaultRow("正_金额_X")
                currentRow("正_金额_Y") = defaultRow("正_金额_Y")
                currentRow("正_用途_X") = defaultRow("正_用途_X")
                currentRow("正_用途_Y") = defaultRow("正_用途_Y")
                currentRow("正_密码_X") = defaultRow("正_密码_X")
                currentRow("正_密码_Y") = defaultRow("正_密码_Y")
                currentRow("副_附加信息_X") = defaultRow("副_附加信息_X")
                currentRow("副_附加信息_Y") = defaultRow("副_附加信息_Y")
                currentRow("副_年_X") = defaultRow("副_年_X")
                currentRow("副_年_Y") = defaultRow("副_年_Y")
                currentRow("副_月_X") = defaultRow("副_月_X")
                currentRow("副_月_Y") = defaultRow("副_月_Y")
                currentRow("副_日_X") = defaultRow("副_日_X")
                currentRow("副_日_Y") = defaultRow("副_日_Y")
                currentRow("副_收款人_X") = defaultRow("副_收款人_X")
                currentRow("副_收款人_Y") = defaultRow("副_收款人_Y")
                currentRow("副_金额_X") = defaultRow("副_金额_X")
                currentRow("副_金额_Y") = defaultRow("副_金额_Y")
                currentRow("副_用途_X") = defaultRow("副_用途_X")
                currentRow("副_用途_Y") = defaultRow("副_用途_Y")
                currentRow("分位_X") = defaultRow("分位_X")
                currentRow("分位_Y") = defaultRow("分位_Y")
                currentRow("角位_X") = defaultRow("角位_X")
                currentRow("角位_Y") = defaultRow("角位_Y")
                currentRow("个位_X") = defaultRow("个位_X")
                currentRow("个位_Y") = defaultRow("个位_Y")
                currentRow("十位_X") = defaultRow("十位_X")
                currentRow("十位_Y") = defaultRow("十位_Y")
                currentRow("百位_X") = defaultRow("百位_X")
                currentRow("百位_Y") = defaultRow("百位_Y")
                currentRow("千位_X") = defaultRow("千位_X")
                currentRow("千位_Y") = defaultRow("千位_Y")
                currentRow("万位_X") = defaultRow("万位_X")
                currentRow("万位_Y") = defaultRow("万位_Y")
                currentRow("十万_X") = defaultRow("十万_X")
                currentRow("十万_Y") = defaultRow("十万_Y")
                currentRow("百万_X") = defaultRow("百万_X")
                currentRow("百万_Y") = defaultRow("百万_Y")
                currentRow("千万_X") = defaultRow("千万_X")
                currentRow("千万_Y") = defaultRow("千万_Y")
                currentRow("亿位_X") = defaultRow("亿位_X")
                currentRow("亿位_Y") = defaultRow("亿位_Y")
            Else
                MessageBox.Show("没有找到默认数据,请确认", "提示", MessageBoxButtons.OK, MessageBoxIcon.Asterisk)
            End If
        End If
    End Sub

    Public Sub Click_813d1245(ByVal e As ControlEventArgs)
        GlobalProperties.Forms("批量录入").Open(Integer.MaxValue, Integer.MaxValue)
    End Sub

    Public Sub Click_8190393f(ByVal e As ControlEventArgs)
        ' The condition counts rows in the whole table whose 内码 is neither 88 nor 77. If there are
        ' none, the click does nothing; otherwise the user confirms and the current row of the
        ' list is deleted.
        If GlobalProperties.DataTables("电汇_pconf").Select("[内码]<>'88' and [内码]<>'77'").Count > 0 Then
            If MessageBox.Show("确认删除当前格式吗?", "确认?", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes Then
                GlobalProperties.Tables("电汇格式列表_table1").Current.Delete()
            Else
                e.Cancel = True
            End If
        End If
    End Sub

    Public Sub Click_82cbe63b(ByVal e As ControlEventArgs)
        GlobalProperties.Forms("支票修改列表").Open(Integer.MaxValue, Integer.MaxValue)
    End Sub

    Public Sub ValueChanged_8317bd85(ByVal e As ControlEventArgs)
        ' Mirrors TextBox3 into Label4 and writes CUMoney of the sender's value into TextBox7, so
        ' both update on every value change.
        e.Form.Controls("Label4").text = e.Form.Controls("TextBox3").value
        e.Form.Controls("TextBox7").value = ChineseFunctions.CUMoney(CStr(e.Sender.value))
    End Sub

    Public Sub Validating_8317bd85(ByVal e As ControlEventArgs)
        ' Accepted range is 0 up to but not including 999999999. For example, 999999999 is
        ' rejected and 999999998 passes. Setting Cancel keeps focus on the control until a valid
        ' amount is entered.
        If e.Sender.Value >= 999999999 Then
            MessageBox.Show("支票金额过大请重新输入!", "提示信息", MessageBoxButtons.OK, MessageBoxIcon.Asterisk)
            e.Cancel = True
        ElseIf e.Sender.Value < 0 Then
            MessageBox.Show("金额不能为负数")
            e.Cancel = True
        End If
    End Sub

    Public Sub MouseLeave_8317bd85(ByVal e As ControlEventArgs)
        ' Swaps which amount control is shown: the edited control hides and TextBox7, filled by
        ' the ValueChanged handler above, takes its place.
        e.Sender.Visible = False
        e.Form.Controls("TextBox7").Visible = True
    End Sub

    Public Sub Click_8319e6bc(ByVal e As ControlEventArgs)
        Dim names As String()
        Dim fieldList As String
        ' Some names appear twice, so they are checked twice; the first empty one still stops the
        ' handler.
        fieldList = "收款人行名_Y,收款账号_X,长度,宽度,收款账号_Y,汇出行名_X,汇出行名_Y,收款人行名_X,收款人行名_Y,汇款人_X,汇款人_Y,汇款账号_X,汇款账号_Y,百万_X,百万_X,百万_Y,百万_Y,百位_X,百位_Y,分位_X,分位_Y,个位_X,个位_Y,角位_X,角位_Y,千万_X,千万_X,千万_Y,千万_Y,千位_X,千位_Y,十万_X,十万_Y,十万_Y,十位_X,十位_Y,万位_X,万位_Y,亿位_X,亿位_X,亿位_Y,亿位_Y,金额大写_X,金额大写_Y,票据号码_X,票据号码_Y,票据张数_X,票据张数_Y,票据种类_X,票据种类_Y,年_X,年_Y,月_X,月_Y,日_X,日_Y,收款人_X,收款人_Y"
        Dim i As Integer
        names = fieldList.Split(","c)
        For i = 0 To names.Length - 1
            If e.Form.Controls(names(i)).value Is Nothing Then
                MessageBox.Show(names(i) & "不能为空,请检查")
                e.Form.Controls(names(i)).Select()
                Exit Sub
            End If
        Next
        ' When the current row has no changes, the form simply closes without saving. When it has
        ' changes, a confirmed Yes saves here and then falls through to save again, reload with
        ' Load(True), report success and close. A No cancels and leaves the form open.
        If GlobalProperties.Tables("进账_pconf").Current.DataRow.RowState <> DataRowState.Unchanged Then
            If MessageBox.Show("当前配置参数已经修改,是否保存?", "提示", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes Then
                GlobalProperties.DataTables("进账_pconf").Save()
            Else
                e.Cancel = True
                Exit Sub
            End If
        Else
            e.Form.Close()
            Exit Sub
        End If
        GlobalProperties.DataTables("进账_pconf").Save()
        GlobalProperties.DataTables("进账_pconf").Load(True)
        MessageBox.Show("保存成功")
        e.Form.Close()
    End Sub

    ''' <summary>
    ''' Same call as the other DataFormat handlers; only the second argument differs: 0, 5, 2 or 3.
    ''' </summary>
    Public Sub DataFormat_838425c3(ByVal e As BindingEventArgs)
        e.Value = ChineseFunctions.GetDigit(CStr(e.Value), 2, "￥"c)
    End Sub

    Public Sub Click_840c190c(ByVal e As ControlEventArgs)
        ' With an empty table the button does nothing, because Current is only read when rows
        ' exist.
        If GlobalProperties.DataTables("支票_pconf").DataRows.Count > 0 Then
            If GlobalProperties.Tables("支票_pconf").Current.DataRow.RowState <> DataRowState.Unchanged Then
                If MessageBox.Show("确认不保存退出吗?", "提示", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes Then
                    ' On a confirmed discard the form closes first and the table is then reloaded
                    ' with Load(False). An unchanged row just closes the form.
                    e.Form.Close()
                    GlobalProperties.DataTables("支票_pconf").Load(False)
                Else
                    e.Cancel = True
                End If
            Else
                e.Form.Close()
            End If
        End If
    End Sub

    Public Sub DataFormat_84a28ee2(ByVal e As BindingEventArgs)
        e.Value = ChineseFunctions.GetDigit(CStr(e.Value), 3, "￥"c)
    End Sub

    Public Sub TextChanged_850afe03(ByVal e As ControlEventArgs)
        ' Label09 is updated only while ComboBox4 has a value; it shows the sender's text followed
        ' by 存根, so "转账" would give "转账存根".
        If e.Form.Controls("ComboBox4").value IsNot Nothing Then
            e.Form.Controls("Label09").text = e.Sender.Value & "存根"
        End If
    End Sub

End Module
