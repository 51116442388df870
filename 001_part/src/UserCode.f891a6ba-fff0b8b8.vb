' Event handlers for Foxtable forms that work with cheque settings, credit vouchers (贷记凭证) and
' wire-transfer slips (电汇单). They format bound values, open print and entry forms, stop a form
' from closing while it holds unsaved edits, and check a typed counterparty against 客户资料. The
' handlers share state only through GlobalProperties tables, forms and Vars. Each print path needs
' the current row to be saved (RowState Unchanged) before a print form opens. Forms that edit a
' row are opened only after the table's position has been moved to that row. Option Compare Text
' makes string comparisons in this module case-insensitive.
Option Compare Text

Imports System.Windows.Forms
Imports Foxtable
Imports System.Drawing


Partial Public Module UserCode

#Region "== Table Events =="
#End Region


#Region "== Form Events =="

    Public Sub DataFormat_f891a6ba(ByVal e As Foxtable.BindingEventArgs)

        ' The value is read late-bound as a date, so Format with "00" pads the day to two digits:
        ' day 5 shows as "05". A Nothing value is left as it is.
        If e.Value IsNot Nothing Then e.Value = Format(e.Value.day, "00")

    End Sub

    Public Sub AfterLoad_f8e91909(ByVal e As Foxtable.FormEventArgs)
        ' A result above -1 is the index of the row holding "8888". Making that row current lets
        ' the bound controls show the stored defaults.
        Dim Position As Integer = GlobalProperties.Tables("支票_pconf").Find("8888", 0, 0, False, False, True)
        If Position > -1 Then
            GlobalProperties.Tables("支票_pconf").Position = Position
        Else
            MessageBox.Show("没有找到默认参数,本次系统将自动增加默认值,请输入默认值!", "出错", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            ' The added blank row becomes current, so the user fills the defaults straight into
            ' it.
            GlobalProperties.Tables("支票_pconf").AddNew()
        End If
        e.Form.DisableXButton()
    End Sub

    Public Sub Click_fb074c4a(ByVal e As Foxtable.ControlEventArgs)
        ' Any state other than Unchanged (added, modified or deleted) blocks printing until the
        ' row is saved.
        If GlobalProperties.Tables("贷记凭证").Current.DataRow.RowState <> DataRowState.Unchanged Then
            MessageBox.Show("请保存后再打印!")
        Else
            Dim theRow As Row = GlobalProperties.Tables("贷记凭证").Current
            Dim code As String
            Dim theTable As Table
            code = theRow("内码")
            theTable = GlobalProperties.Tables("贷记_pconf")
            ' Quotes in the code are doubled so it stays a valid literal, e.g. O'K becomes
            ' '[内码]='O''K''. The search starts at the row after the current position.
            Dim position As Integer = theTable.FindRow("[内码]='" & Replace(code, "'", "''") & "'", theTable.Position + 1, True)
            If position >= 0 Then
                theTable.Position = position
                ' The edit form shows the matched row because the position was set just before it
                ' opens.
                GlobalProperties.Forms("贷记格式修改").Open(Int32.MaxValue, Int32.MaxValue)
            Else
                MessageBox.Show("未找到对应行的打印参数,请在弹出的窗口中添加!")
                ' The new row is made current before the add form opens, so that form edits it.
                theTable.AddNew()
                GlobalProperties.Forms("贷记格式添加").Open(Int32.MaxValue, Int32.MaxValue)
            End If
        End If
    End Sub

    Public Sub Click_fbc3946d(ByVal e As Foxtable.ControlEventArgs)
            '关闭当前窗体
            e.Form.Close()
    End Sub

    Public Sub Click_fbd7bc08(ByVal e As Foxtable.ControlEventArgs)

        If GlobalProperties.Tables("电汇单").Current.DataRow.RowState <> DataRowState.Unchanged Then
            MessageBox.Show("请保存好后再执行打印操作!", "温馨提示", MessageBoxButtons.OK, MessageBoxIcon.Information)
        Else
            GlobalProperties.Forms("电汇单打印").Open(Int32.MaxValue, Int32.MaxValue)
        End If

    End Sub

    Public Sub AfterLoad_fbfc0af8(ByVal e As Foxtable.FormEventArgs)
        e.Form.Controls("TextBox1").Select
    End Sub

    Public Sub DataFormat_fc2f7357(ByVal e As Foxtable.BindingEventArgs)
        ' The amount formatters differ only in the number passed to GetDigit: 7, 6, -2, 0 and 3.
        ' Each one replaces e.Value with GetDigit's result.
        e.Value = GetDigit(e.Value, 7, "￥")
    End Sub

    Public Sub TextChanged_fc356a6c(ByVal e As Foxtable.ControlEventArgs)
        ' Label3 mirrors the combo box on every change to its text.
        e.Form.Controls("Label3").text = e.Form.Controls("ComboBox3").value


    End Sub

    Public Sub Enter_fc356a6c(ByVal e As Foxtable.ControlEventArgs)

        ' The list is rebuilt each time the control gets focus, so customers added since the last
        ' visit also appear.
        Dim SafeSQL As String
        SafeSQL = "SELECT"
        SafeSQL = SafeSQL & " DISTINCT 单位名称 From {客户资料}"
        Dim cmd As New SQLCommand
        cmd.ConnectionName = "data"
        cmd.CommandText = SafeSQL
        Dim dt As DataTable
        dt = cmd.ExecuteReader()
        e.Sender.ComboList = dt.GetComboListString("单位名称", "", "")
    End Sub

    Public Sub Validating_fc356a6c(ByVal e As Foxtable.ControlEventArgs)
        ' A ticked CheckBox1 means an unlisted name has already been accepted, so the lookup is
        ' skipped.
        If e.Form.Controls("CheckBox1").checked = false Then
            Dim txt As String
            txt = e.Form.Controls("ComboBox3").value
            If txt<>"" Then
                '查找出现的对方单位和账户是否存在
                Dim MyRec
                ' Quotes are doubled for the filter literal, and Find gives Nothing when no
                ' customer matches.
                MyRec =  GlobalProperties.DataTables("客户资料").Find("单位名称 = '" + Replace(txt, "'", "''") + "'", "", 0)
                If MyRec Is Nothing Then
                    If MessageBox.Show("您输入的客户名称在系统中不存在,如果是个人单位稍后请点击<是>,否则请点击<否>然后在右边的<...>按钮添加单位后再选择此单位!","提示信息:输入的单位不存在",MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes Then
                        ' Answering Yes ticks CheckBox1 so the next validation passes. Both
                        ' answers send focus back to the combo box.
                        e.Form.Controls("CheckBox1").checked = true
                        e.Form.Controls("ComboBox3").Select
                    Else
                        e.Form.Controls("ComboBox3").Select
                    End If
                End If
            End If
        End If
    End Sub

    Public Sub DataFormat_fc43084b(ByVal e As Foxtable.BindingEventArgs)
           e.Value = GetDigit(e.Value, 6, "￥")
    End Sub

    Public Sub DataFormat_fd13bd48(ByVal e As Foxtable.BindingEventArgs)
        e.Value = GetDigit(e.Value, -2, "￥")
    End Sub

    Public Sub Click_fd4b25fe(ByVal e As Foxtable.ControlEventArgs)

        Dim p As New Process
        p.File = "http://www.softhome.example"
        p.Start()
    End Sub

    Public Sub MouseEnter_fd4b25fe(ByVal e As Foxtable.ControlEventArgs)
        ' MouseEnter and MouseLeave switch the link text between red and blue as the pointer moves
        ' over it.
        e.Sender.ForeColor = Color.Red
    End Sub

    Public Sub MouseLeave_fd4b25fe(ByVal e As Foxtable.ControlEventArgs)
        e.Sender.ForeColor = Color.Blue
    End Sub

    Public Sub Click_fdac0482(ByVal e As Foxtable.ControlEventArgs)
        ' The entry form opens on the freshly added, current row.
        GlobalProperties.Tables("电汇单").AddNew()
        GlobalProperties.Forms("电汇录入").Open(Int32.MaxValue, Int32.MaxValue)

    End Sub

    Public Sub Click_fdcf4786(ByVal e As Foxtable.ControlEventArgs)

        ' Rows are counted first, because with no rows there is no current row to inspect, so the
        ' form just closes.
        If GlobalProperties.Tables("电汇单").Rows.Count>0 Then
            If GlobalProperties.Tables("电汇单").Current.DataRow.RowState <> DataRowState.Unchanged Then
                Dim answer As DialogResult
                answer = MessageBox.Show("当前单据已经修改过,是否保存当前单据?", "提示", MessageBoxButtons.YesNo, MessageBoxIcon.Information)
                ' No discards the current row's edits and then closes. Yes keeps the form open so
                ' the user can save.
                If answer = DialogResult.No Then
                    GlobalProperties.Tables("电汇单").Current.Reject
                    e.Form.Close()
                Else
                    MessageBox.Show("请点击<保存>按钮保存", "提示", MessageBoxButtons.OK, MessageBoxIcon.Information)
                End If
            Else
                e.Form.Close()
            End If

        Else
        e.Form.Close()
        End If
    End Sub

    Public Sub DataFormat_fed5402c(ByVal e As Foxtable.BindingEventArgs)
        e.Value = GetDigit(e.Value, 0, "￥")
    End Sub

    Public Sub AfterLoad_ff06dfdb(ByVal e As Foxtable.FormEventArgs)
        e.Form.DisableXButton()
        ' Reads the 系统设置 entry whose 列名 is 单位名称. Its 列值 column becomes the licensee name shown in
        ' the title.
        Dim Row As DataRow = GlobalProperties.DataTables("系统设置").Find("列名 = '单位名称'", "", 0)
        Dim tmptxt As String
        tmptxt = e.Form.Text
        ' When Vars("reg") is False, Vars("zcts") is added to the title instead of the licensee
        ' text. The title is built from the form's current text on each load.
        If GlobalProperties.Vars("reg") = False Then
            e.Form.Text = tmptxt  & "----------------" & GlobalProperties.Vars("zcts")
        Else
            e.Form.Text = tmptxt   & "---------------本软件授权给:" & Row("列值")  & "使用!"
        End If
    End Sub

    Public Sub Click_ffc6cb0d(ByVal e As Foxtable.ControlEventArgs)
        If GlobalProperties.Tables("贷记凭证").Rows.Count>0 Then
            ' The same close guard as the wire-transfer form.
            If GlobalProperties.Tables("贷记凭证").Current.DataRow.RowState <> DataRowState.Unchanged Then
                Dim answer As DialogResult
                answer = MessageBox.Show("当前单据已经修改过,是否保存当前单据?", "提示", MessageBoxButtons.YesNo, MessageBoxIcon.Information)
                If answer = DialogResult.No Then
                    ' Reject affects only the current row. Other unsaved rows in 贷记凭证 stay
                    ' unsaved.
                    GlobalProperties.Tables("贷记凭证").Current.Reject
                    e.Form.Close()
                Else
                    MessageBox.Show("请点击<保存>按钮保存", "提示", MessageBoxButtons.OK, MessageBoxIcon.Information)
                End If
            Else
                e.Form.Close()
            End If

        Else
            e.Form.Close()
        End If
    End Sub

    Public Sub DataFormat_fff0b8b8(ByVal e As Foxtable.BindingEventArgs)
        e.Value = GetDigit(e.Value, 3, "￥")
    End Sub

#End Region


End Module
