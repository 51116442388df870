' Event handlers for bill forms that act on the current row of tables such as "电汇单", "支票", "进账单"
' and "进账_pconf". Add, print and format buttons first check that row's RowState, so a row must be
' saved before the next step. The format handler finds or creates the matching "电汇_pconf" row
' before opening its form.
Option Compare Text
Imports Foxtable
Imports Foxtable.GlobalProperties

Partial Public Module UserCode

    ''' <summary>
    ''' Copies the value of control "分位_Y" into every listed column of the current "进账_pconf" row
    ''' and shades those controls grey.
    ''' </summary>
    Sub CheckedChanged_797a97be(ByVal e As Foxtable.ControlEventArgs)
        '此代码目的对全部金额位进行操作
        Dim columnList = "角位_Y,个位_Y,十位_Y,百位_Y,千位_Y,万位_Y,十万_Y,百万_Y,千万_Y,亿位_Y"
        Dim r As Row = Tables("进账_pconf").Current
        Dim columnNames As String() = columnList.Split(","c)
        Dim i, j As Integer
        For i = 0 To columnNames.Length - 1
            r.Item(columnNames(i)) = e.Form.Controls("分位_Y").value
            e.Form.Controls(columnNames(i)).BackColor = System.Drawing.Color.Gainsboro
        Next
        ' The grey pass always runs first. When CheckBox1 is unchecked, this second pass undoes
        ' it: it empties the controls, sets the columns to 0 and turns them white.
        If e.Form.Controls("CheckBox1").checked = False Then
            For j = 0 To columnNames.Length - 1
                e.Form.Controls(columnNames(j)).value = Nothing
                r.Item(columnNames(j)) = 0
                e.Form.Controls(columnNames(j)).BackColor = System.Drawing.Color.White
            Next
        End If
    End Sub

    Sub Click_79d44189(ByVal e As Foxtable.ControlEventArgs)
        '此代码目的传票增加
        If Tables("电汇单").Rows.Count > 0 Then
            With Tables("电汇单")
                ' A new bill is added only when the current row is Unchanged, so an edited or
                ' unsaved new row must be saved or deleted first. An empty table gets a row
                ' directly.
                If .Current.DataRow.RowState = Foxtable.DataRowState.Unchanged Then
                    .AddNew()
                Else
                    MessageBox.Show("若想增加单据请先<保存按钮>或者<删除按钮>!", "提示", MessageBoxButtons.OK, MessageBoxIcon.Information)
                End If
            End With
        Else
            Tables("电汇单").AddNew()
        End If
    End Sub

    Sub Click_79effe8e(ByVal e As Foxtable.ControlEventArgs)
        If Tables("支票").Rows.Count > 0 Then
            ' Printing needs the current row to be saved. An empty table gets the "add a bill
            ' first" message instead.
            If Not Tables("支票").Current.DataRow.RowState = Foxtable.DataRowState.Unchanged Then
                MessageBox.Show("请保存单据后再执行打印操作", "提示信息", MessageBoxButtons.OK)
                Exit Sub
            End If
            Forms("票据打印").Open()
        Else
            MessageBox.Show("请增加单据后再保存!", "提示信息", MessageBoxButtons.OK)
        End If
    End Sub

    Sub DataFormat_7a272c28(ByVal e As Foxtable.BindingEventArgs)
        ' 事件处理代码
        e.Value = Foxtable.ChineseFunctions.GetDigit(CStr(e.Value), -1, "￥"c)
    End Sub

    Sub Click_7ad0ba9c(ByVal e As Foxtable.ControlEventArgs)
        '功能描述:测试是否已存在模板 （无key的话再增加，有则修改）
        Dim nm As String = CStr(Tables("电汇单").Current.Item("内码"))
        With Tables("电汇_pconf")
            ' The filter uses the current "电汇单" row's "内码". The search starts just after the
            ' current position in "电汇_pconf".
            Dim RowIndex As Integer = .FindRow("[内码]='" & nm & "'", .Position + 1, True)
            If RowIndex >= 0 Then
                ' Moving Position to the found row makes it the current row, so the edit form
                ' shows that format.
                Tables("电汇_pconf").Position = RowIndex
                Forms("电汇修改格式").Open()
            Else
                MessageBox.Show("未找到对应格式,点击<确定>后系统会自动弹出格式定义窗口,请录入参数!")
                ' With no match, a blank format row is added before the add-format form opens.
                Tables("电汇_pconf").AddNew()
                Forms("电汇添加格式").Open()
            End If
        End With
    End Sub

    Sub Click_7af5a778(ByVal e As Foxtable.ControlEventArgs)
        Forms("用途维护").Open()
    End Sub

    ''' <summary>
    ''' Same formatting as the earlier DataFormat handler, but passes 7 instead of -1 as the second
    ''' argument.
    ''' </summary>
    Sub DataFormat_7b227dcf(ByVal e As Foxtable.BindingEventArgs)
        ' 事件处理代码
        e.Value = Foxtable.ChineseFunctions.GetDigit(CStr(e.Value), 7, "￥"c)
    End Sub

    Sub Click_7b8ad97b(ByVal e As Foxtable.ControlEventArgs)
        ' Swaps the clicked control for TextBox3 and puts focus on it.
        e.Sender.Visible = False
        e.Form.Controls("TextBox3").Visible = True
        e.Form.Controls("TextBox3").Select()
    End Sub

    Sub Click_7ce0322f(ByVal e As Foxtable.ControlEventArgs)
        If Tables("进账单").Rows.Count > 0 Then
            ' Nothing happens on an empty table. The current row is deleted only after a Yes
            ' answer.
            If MessageBox.Show("是否删除当前单据?", "提示", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes Then
                Tables("进账单").Current.Delete()
            Else
                Exit Sub
            End If
        End If
    End Sub

    Sub Click_7e8b5f72(ByVal e As Foxtable.ControlEventArgs)
        Dim s As String
        Dim r As Row
        ' InputValue fills s and returns True only when confirmed. Only then is "收款人L" of the
        ' current "支票" row overwritten.
        If InputValue(s, "操作提示:更改收款人【存根联】", "请输入收款人的单位名称" & vbCrLf & "此功能适合支票右方收款人和存根联的单位不相同情况下使用!") = True Then
            r = Tables("支票").Current
            r("收款人L") = s
            MessageBox.Show("修改完成!")
        End If
    End Sub

End Module
