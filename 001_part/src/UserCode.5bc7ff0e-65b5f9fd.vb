' Event handlers for the bill-entry and bill-printing forms. They filter lists, format amounts as
' ￥, open entry forms on a newly added row, and validate and save entries and print-position
' settings. They also delete checked rows, export query results through an Excel template, and
' show registration details. The handlers share no variables and coordinate only through named
' tables and forms. Most of them act on a table's current row, so that table must have one. Option
' Compare Text makes string comparisons in this module case-insensitive.
Option Compare Text
Imports Foxtable
Imports Foxtable.GlobalProperties
Imports Foxtable.ChineseFunctions

Partial Public Module UserCode

    ''' <summary>
    ''' Only the checked state acts: checking limits the list to rows whose 开票日期 falls within the
    ''' last 30 days. Unchecking leaves whatever filter is already set.
    ''' </summary>
    Public Sub CheckedChanged_5bc7ff0e(ByVal e As Foxtable.ControlEventArgs)
        If e.Sender.Checked = True Then
            Dim tDate As Date '声明一个日期变量
            tDate = Date.Today '将变量赋值为当前日期
            tDate = tDate.AddDays(-30) ' tDate减去30天
            ' The date goes into the filter through its default string form between # delimiters.
            ' For example, if today is the 31st of a month, tDate becomes the 1st and only rows on
            ' or after it stay visible.
            Tables("进账单修改列表_table1").Filter = "[开票日期]>=#" & tDate & "#"

        End If
    End Sub

    Public Sub DataFormat_5bf2480d(ByVal e As Foxtable.BindingEventArgs)
        ' The display value is replaced with GetDigit's result for -1 and the ￥ symbol. The other
        ' DataFormat handlers differ only in that second argument (-1, -2 or 0) or skip GetDigit.
        e.Value = GetDigit(e.Value, -1, "￥")
    End Sub


    Public Sub DataFormat_5c135e81(ByVal e As Foxtable.BindingEventArgs)
        e.Value = GetDigit(e.Value, -1, "￥")
    End Sub

    ''' <summary>
    ''' The new row is added before the form opens so that the form's bound controls edit that new
    ''' current row.
    ''' </summary>
    Public Sub Click_5cd6c802(ByVal e As Foxtable.ControlEventArgs)
        Tables("支票").AddNew
        Forms("票据录入").open
    End Sub


    ''' <summary>
    ''' Zero is left unchanged; any other value is shown with a ￥ prefix, so 125.5 displays as
    ''' ￥125.5.
    ''' </summary>
    Public Sub DataFormat_5fd1a211(ByVal e As Foxtable.BindingEventArgs)
        If e.Value <> 0 Then
            e.Value = "￥" & e.Value
        End If

    End Sub

    Public Sub Click_605ec36b(ByVal e As Foxtable.ControlEventArgs)
        Forms("客户列表").open()
    End Sub

    Public Sub Click_61b4cd4e(ByVal e As Foxtable.ControlEventArgs)
        Tables("贷记凭证").AddNew
        Forms("贷记凭证录入").open
    End Sub

    ''' <summary>
    ''' Every position field named in the list must have a value, and the first empty one gets
    ''' focus. After that, the save only goes ahead when the current 进账_pconf row has pending edits.
    ''' An unchanged row just closes the form, so the defaults below are not written.
    ''' </summary>
    Public Sub Click_61f52069(ByVal e As Foxtable.ControlEventArgs)
        Dim fieldList As String = "收款人行名_Y,收款账号_X,收款账号_Y,汇出行名_X,汇出行名_Y,收款人行名_X,收款人行名_Y,汇款人_X,汇款人_Y,汇款账号_X,汇款账号_Y,百万_X,百万_X,百万_Y,百万_Y,百位_X,百位_Y,分位_X,分位_Y,个位_X,个位_Y,角位_X,角位_Y,千万_X,千万_X,千万_Y,千万_Y,千位_X,千位_Y,十万_X,十万_Y,十万_Y,十位_X,十位_Y,万位_X,万位_Y,亿位_X,亿位_X,亿位_Y,亿位_Y,金额大写_X,金额大写_Y,票据号码_X,票据号码_Y,票据张数_X,票据张数_Y,票据种类_X,票据种类_Y,年_X,年_Y,月_X,月_Y,日_X,日_Y,收款人_X,收款人_Y"
        Dim fieldNames() As String = fieldList.Split(","c)
        Dim i As Integer
        For i = 0 To fieldNames.Length - 1
            If e.Form.Controls(fieldNames(i)).value Is Nothing Then
                MessageBox.Show(fieldNames(i) & "不能为空,请检查")
                e.Form.Controls(fieldNames(i)).Select()
                Exit Sub
            End If
        Next
        If Tables("进账_pconf").Current.DataRow.RowState <> Foxtable.DataRowState.Unchanged Then

            ' Answering No sets e.Cancel and leaves the form open with the edits unsaved.
            If MessageBox.Show("当前配置参数已经修改,是否保存?", "提示", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.Yes Then
                DataTables("进账_pconf").Save()
            Else
                e.Cancel = True
                Exit Sub
            End If
        Else
            e.Form.Close
            Exit Sub
        End If

        '由于进账单公用一个录入窗体，所以需要给一些默认参数
        Tables("进账_pconf").Current.Item("内码") = "88"
        ' The fixed code "88" is the value the restore-defaults handler searches for, so saving
        ' here makes this row the default source. The table is saved a second time and reloaded so
        ' the stored values match the grid.
        Tables("进账_pconf").Current.Item("格式名称") = "进账单默认格式"
        DataTables("进账_pconf").Save()
        DataTables("进账_pconf").Load()
        MessageBox.Show("保存成功")
        e.Form.Close


    End Sub

    ''' <summary>
    ''' Required fields are checked first, and a missing bill type, count or number only asks for
    ''' confirmation. The 内码 comes from two chained lookups: 收款人行名 in 开户行 gives its 所属行, and that
    ''' bank name in 银行列表 gives 序号.
    ''' </summary>
    Public Sub Click_6256c63e(ByVal e As Foxtable.ControlEventArgs)
        Dim fieldList As String = "开票日期,出票人全称,出票人账号,出票人行名,收款人全称,收款人账号,收款人行名,金额"
        Dim fieldNames() As String = fieldList.Split(","c)
        Dim i As Integer
        For i = 0 To fieldNames.Length - 1
            If e.Form.Controls(fieldNames(i)).value Is Nothing Then
                MessageBox.Show(fieldNames(i) & "不能为空,请检查")
                e.Form.Controls(fieldNames(i)).Select()
                Exit Sub
            End If
        Next
        If e.Form.Controls("票据种类").value = "" OrElse e.Form.Controls("票据张数").value = 0 OrElse e.Form.Controls("票据号码").value = "" Then
            If MessageBox.Show("票据类型(张数/号码) 未输入是否继续?", "提示", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.No Then
                Exit Sub
            End If
        End If

        Dim sql As New SQLCommand
        sql.ConnectionName = "data"
        ' Single quotes in the name are doubled so that a name like O'Hara stays inside the SQL
        ' string literal.
        sql.CommandText = "select 所属行 from {开户行} where 开户行名='" & Replace(e.Form.Controls("收款人行名").value, "'", "''") & "'" '根据所选开户行找到所属行
        Dim parentBank As String = sql.ExecuteScalar()
        sql.CommandText = "select 序号 from {银行列表} where 行名='" & Replace(parentBank, "'", "''") & "'" '根据所属行找到序号
        Dim nmVal As String = sql.ExecuteScalar()
        ' The row is saved only when the second lookup finds a value. On failure the message shows
        ' and the pending edits stay unsaved.
        If nmVal IsNot Nothing Then
            Tables("进账单").Current.Item("内码") = nmVal
            DataTables("进账单").Save()
        Else
            MessageBox.Show("取内码出错,请检查单位开户行信息是否正确!", "提示信息", MessageBoxButtons.OK, MessageBoxIcon.Question)
            Exit Sub
        End If

        MessageBox.Show("当前单据保存成功", "恭喜", MessageBoxButtons.OK)

    End Sub

    ''' <summary>
    ''' Checked rows are found by counting the unchecked ones. With 5 rows and 2 checked, i is 3,
    ''' which differs from 5, so the user is asked to confirm. An empty table gives 0 = 0 and takes
    ''' the "no row selected" branch.
    ''' </summary>
    Public Sub Click_629468a7(ByVal e As Foxtable.ControlEventArgs)
        Dim tbl As Table = Tables("电汇单修改列表_table1")
        Dim i As Integer = 0
        For Each r As Row In tbl.Rows
            If Not r.Checked Then
                i = i + 1
            End If
        Next
        If i <> tbl.Rows.Count Then

            Dim dresult As DialogResult = MessageBox.Show("您确认要删除吗?", "~温馨提示~", MessageBoxButtons.YesNo, MessageBoxIcon.Question)
            If dresult = Windows.Forms.DialogResult.Yes Then
                ' Only rows that are checked at this point are deleted, and nothing in this
                ' handler saves the table.
                For Each r As Row In Tables("电汇单修改列表_table1").GetCheckedRows
                    r.Delete()
                Next
            Else
                Exit Sub
            End If

        Else
            MessageBox.Show("您未选择行,请选择后再点击删除按钮", "~温馨提示~", MessageBoxButtons.OK, MessageBoxIcon.Error)

        End If

    End Sub

    Public Sub Click_62a40d61(ByVal e As Foxtable.ControlEventArgs)
        ' An empty result would build a report with no data, so the export stops before the
        ' template is opened.
        If Tables("贷记凭证条件查询_Table1").Rows.Count = 0 Then
            MessageBox.Show("请查询出结果后再执行导出操作!")
            Exit Sub
        End If

        '首先,建立电子表格对象,并加载我们的文件模板
        Dim book As New Foxtable.XLS.Book(Foxtable.GlobalProperties.ProjectPath & "Attachments\贷记凭证查询.xls")

        '指定输出的文件路径
        Dim path As String = Foxtable.GlobalProperties.ProjectPath & "Reports\贷记凭证查询.xls"

        'XLS中一个Sheet相当于Excel中的一张表，这里把第一个Sheet赋值给一个变量sheet,从0开始
        Dim sheet As Foxtable.XLS.Sheet = book.Sheets(0)
        '行号从0开始
        '向单元格写入数据时，和插入表格的方法一样，要以"<>"括起表名
        sheet(3, 0).Value = "<贷记凭证条件查询_Table1>"
        '调用Build方法填充数据到表格,不指定参数表示填充所有的表格
        book.Build()
        '保存
        book.Save(path)
        '打开文件
        Dim proc As New Foxtable.Process
        ' The saved report is started as a file so that it opens in whatever program handles .xls
        ' files, and the template in Attachments is never overwritten.
        proc.File = path
        proc.Start()

    End Sub

    Public Sub Click_62d3ac03(ByVal e As Foxtable.ControlEventArgs)
        Tables("进账单").AddNew()
        Forms("进账单录入").Open()
    End Sub
    Public Sub Click_63054b89(ByVal e As Foxtable.ControlEventArgs)
        ' The hhcs control's visibility follows the csh checkbox on every click.
        If e.Form.Controls("csh").checked = True Then
            e.Form.Controls("hhcs").Visible = True
        Else
            e.Form.Controls("hhcs").Visible = False
        End If
    End Sub

    Public Sub DataFormat_6410a63b(ByVal e As Foxtable.BindingEventArgs)
        e.Value = GetDigit(e.Value, -2, "￥")
    End Sub

    ''' <summary>
    ''' A blank 支票_pconf row is added first, and the parameter form then edits it as the current
    ''' row.
    ''' </summary>
    Public Sub Click_642c3123(ByVal e As Foxtable.ControlEventArgs)
        Tables("支票_pconf").AddNew()
        Forms("添加打印参数").Open()
    End Sub
    Public Sub DataFormat_6472e11e(ByVal e As Foxtable.BindingEventArgs)
        e.Value = GetDigit(e.Value, 0, "￥")
    End Sub
    Public Sub Click_64825d4c(ByVal e As Foxtable.ControlEventArgs)
        ' The current row is overwritten only after the user confirms.
        If MessageBox.Show("确认要恢复默认位置参数吗?,当前参数将会被清除?", "请确认", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes Then
            Dim aRow As Row = Tables("进账_pconf").Current
            ' Column 0 is searched for "88", the code the save handler writes for the default
            ' format. A result of -1 means no such row exists.
            Dim SearchIndex As Integer = Tables("进账_pconf").Find("88", 0, 0, False, False, True)
            If SearchIndex > -1 Then
                Dim bRow As Row = Tables("进账_pconf").Rows(SearchIndex)
                ' Each X/Y coordinate pair is copied from the default row to the current row.
                ' Nothing is saved here, so the row becomes modified and the save handler's change
                ' check will ask to save it.
                aRow.Item("年_X") = bRow.Item("年_X")
                aRow.Item("年_Y") = bRow.Item("年_Y")
                aRow.Item("月_X") = bRow.Item("月_X")
                aRow.Item("月_Y") = bRow.Item("月_Y")
                aRow.Item("日_X") = bRow.Item("日_X")
                aRow.Item("日_Y") = bRow.Item("日_Y")
                aRow.Item("出票人_全称_X") = bRow.Item("出票人_全称_X")
                aRow.Item("出票人_全称_Y") = bRow.Item("出票人_全称_Y")
                aRow.Item("出票人_账号_X") = bRow.Item("出票人_账号_X")
                aRow.Item("出票人_账号_Y") = bRow.Item("出票人_账号_Y")
                aRow.Item("出票人_开户行名_X") = bRow.Item("出票人_开户行名_X")
                aRow.Item("出票人_开户行名_Y") = bRow.Item("出票人_开户行名_Y")
                aRow.Item("收款人_全称_X") = bRow.Item("收款人_全称_X")
                aRow.Item("收款人_全称_Y") = bRow.Item("收款人_全称_Y")
                aRow.Item("收款人_账号_X") = bRow.Item("收款人_账号_X")
                aRow.Item("收款人_账号_Y") = bRow.Item("收款人_账号_Y")
                aRow.Item("收款人_开户行名_X") = bRow.Item("收款人_开户行名_X")
                aRow.Item("收款人_开户行名_Y") = bRow.Item("收款人_开户行名_Y")
                aRow.Item("金额_X") = bRow.Item("金额_X")
                aRow.Item("金额_Y") = bRow.Item("金额_Y")
                aRow.Item("亿位_X") = bRow.Item("亿位_X")
                aRow.Item("亿位_Y") = bRow.Item("亿位_Y")
                aRow.Item("千万_X") = bRow.Item("千万_X")
                aRow.Item("千万_Y") = bRow.Item("千万_Y")
                aRow.Item("百万_X") = bRow.Item("百万_X")
                aRow.Item("百万_Y") = bRow.Item("百万_Y")
                aRow.Item("十万_X") = bRow.Item("十万_X")
                aRow.Item("十万_Y") = bRow.Item("十万_Y")
                aRow.Item("万位_X") = bRow.Item("万位_X")
                aRow.Item("万位_Y") = bRow.Item("万位_Y")
                aRow.Item("千位_X") = bRow.Item("千位_X")
                aRow.Item("千位_Y") = bRow.Item("千位_Y")
                aRow.Item("百位_X") = bRow.Item("百位_X")
                aRow.Item("百位_Y") = bRow.Item("百位_Y")
                aRow.Item("十位_X") = bRow.Item("十位_X")
                aRow.Item("十位_Y") = bRow.Item("十位_Y")
                aRow.Item("个位_X") = bRow.Item("个位_X")
                aRow.Item("个位_Y") = bRow.Item("个位_Y")
                aRow.Item("角位_X") = bRow.Item("角位_X")
                aRow.Item("角位_Y") = bRow.Item("角位_Y")
                aRow.Item("分位_X") = bRow.Item("分位_X")
                aRow.Item("分位_Y") = bRow.Item("分位_Y")
                aRow.Item("票据种类_X") = bRow.Item("票据种类_X")
                aRow.Item("票据种类_Y") = bRow.Item("票据种类_Y")
                aRow.Item("票据张数_X") = bRow.Item("票据张数_X")
                aRow.Item("票据张数_Y") = bRow.Item("票据张数_Y")
                aRow.Item("票据号码_X") = bRow.Item("票据号码_X")
                aRow.Item("票据号码_Y") = bRow.Item("票据号码_Y")
            Else
                MessageBox.Show("没有找到默认数据,请按<ALT+F12>添加!", "提示", MessageBoxButtons.OK, MessageBoxIcon.Information)
            End If


        End If
    End Sub

    ''' <summary>
    ''' The form shows this computer's id, and the unit name and registration code are read from the
    ''' key/value rows of 系统设置. The global "reg" flag decides whether the code field is locked and
    ''' which text Button3 shows.
    ''' </summary>
    Public Sub AfterLoad_65b5f9fd(ByVal e As Foxtable.FormEventArgs)
        '显示计算机码
        e.Form.Controls("mid").value = GlobalProperties.ComputerId
        Dim sqlDwmc As New SQLCommand
        sqlDwmc.ConnectionName = "data"
        sqlDwmc.CommandText = "select 列值 FROM {系统设置} WHERE 列名 = '单位名称'"
        e.Form.Controls("tb_dwmc").text = sqlDwmc.ExecuteScalar
        sqlDwmc.CommandText = "select 列值 FROM {系统设置} WHERE 列名 = '注册码'"
        e.Form.Controls("sid").Value = sqlDwmc.ExecuteScalar
        ' When registered, the code field and Button1 are disabled and the picture is shown.
        ' Otherwise the field stays editable and Button3 offers to request a code.
        If GlobalProperties.Vars.Var("reg") = True Then
            e.Form.Controls("sid").Enabled = False
            e.Form.Controls("sid").BackColor = Color.Khaki
            e.Form.Controls("Button1").Enabled = False
            e.Form.Controls("Button3").text = "保存注册信息"
            e.Form.Controls("PictureBox1").Visible = True
        Else
            e.Form.Controls("sid").Enabled = True
            e.Form.Controls("PictureBox1").Visible = False
            e.Form.Controls("Button3").text = "申请用户注册码"
        End If

    End Sub

    Public Sub KeyDown_65b5f9fd(ByVal e As Foxtable.ControlKeyEventArgs)
        ' Ctrl+F12 opens the password confirmation form; other keys are ignored.
        If e.Control AndAlso e.KeyCode = Keys.F12 Then
            Forms("注册密码确认").Open
        End If
    End Sub
End Module
