' Jobs 23 to 26: credit vouchers (贷记凭证), entered, printed, listed, queried, and their layouts.
Imports System.Reflection
Imports SWF = System.Windows.Forms

Friend Module Credit
    ' Our account at a branch of 工商银行 (序号 3), a purpose and a customer.
    Public Function Base(ParamArray more As Object()()) As Object()()
        Return {New Object() {"insert into [开户行] (开户行名, 单位名称, 银行账号, 所属行) values (?,?,?,?)", "工行城中支行", "本公司", "6222001", "工商银行"},
                New Object() {"insert into [银行列表] (序号, 行名) values (?,?)", 3, "工商银行"},
                New Object() {"insert into [用途] (用途) values (?)", "货款"},
                New Object() {"insert into [客户资料] (序号, 单位名称, 开户行名称, 银行账号) values (?,?,?,?)", 1, "甲公司", "建行", "8888"}}.Concat(more).ToArray()
    End Function

    Public Function Voucher(no As String, day As Date, payee As String, bank As String, amount As Double, code As String) As Object()
        Return {"insert into [贷记凭证] (编号, 开票日期, 付款人全称, 付款人账号, 付款人开户行, 收款人全称, 收款人账号, 收款人开户行, 金额, 用途, 密码, 内码) values (?,?,?,?,?,?,?,?,?,?,?,?)",
                no, day, "本公司", "6222001", "工行城中支行", payee, "8888", bank, amount, "货款", "135790", code}
    End Function

    ' A layout with the default row's places, under another 内码.
    Public Function Layout(code As String) As Object()
        Return {"create temp table t as select * from [贷记_pconf] where 内码 = '88'; update t set _Identify = null, 内码 = ?, 格式名称 = ?; insert into [贷记_pconf] select * from t; drop table t", code, "格式" & code}
    End Function

    Public Function Codes(table As String, col As String) As String
        Return String.Join(",", Tables(table).Rows.Select(Function(r) CStr(r(col))))
    End Function

    ' Clicks a control that is not a button (a box that reacts to a click).
    Public Sub Poke(form As String, name As String)
        GetType(SWF.Control).GetMethod("OnClick", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(Ctl(form, name).Base, {EventArgs.Empty})
        Pump()
    End Sub

    ' Selects a row of a form's grid and double-clicks it.
    Public Sub DoubleClickRow(form As String, grid As String, index As Integer)
        Tables(form & "_" & grid).Position = index
        GetType(SWF.DataGridView).GetMethod("OnCellDoubleClick", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(Ctl(form, grid).Base, {New SWF.DataGridViewCellEventArgs(0, index)})
        Pump()
    End Sub

    ' Whether something dark is drawn where a field placed at (x, y) mm begins (page margin 1 mm).
    Public Function Ink(file As String, x As Double, y As Double) As Boolean
        Using bmp As New Drawing.Bitmap(file)
            For px = CInt((x + 1) * 10) To CInt((x + 3.5) * 10)
                For py = CInt((y + 1) * 10) To CInt((y + 4) * 10)
                    If bmp.GetPixel(px, py).R < 100 Then Return True
                Next
            Next
        End Using
        Return False
    End Function

    ' Pixels in the gray of the watermark text.
    Public Function Gray(file As String) As Integer
        Dim n = 0
        Using bmp As New Drawing.Bitmap(file)
            For px = 0 To bmp.Width - 1 Step 2
                For py = 0 To bmp.Height - 1 Step 2
                    If bmp.GetPixel(px, py).ToArgb() = Drawing.Color.Gray.ToArgb() Then n += 1
                Next
            Next
        End Using
        Return n
    End Function

    Public Function LastMessage() As String
        Return If(Messages.Count = 0, "", Messages(Messages.Count - 1))
    End Function
End Module

' Job 23: enter and save a voucher.
Public Class CreditEntryTests
    <Fact>
    Public Sub NewVoucherTakesPayeeAndPayerFromTheListsAndSaves()
        Run(Sub()
                Dim today = Format(Date.Today, "yyMMdd")
                Start(Base(Voucher("d" & today & "-01", Date.Today, "甲公司", "建行", 10, "3")))
                Ribbon("新增贷记凭证")
                Dim r = Tables("贷记凭证").Current
                Assert.Equal("d" & today & "-02", r("编号"))
                Assert.Equal(Date.Today, r("开票日期"))
                Assert.Contains("本软件尚未注册", Forms("贷记凭证录入").Text)
                Click("贷记凭证录入", "Button9")
                DoubleClickRow("客户列表", "Table1", 0)
                Assert.False(Forms("客户列表").Opened)
                Assert.Equal("甲公司", Shown("贷记凭证录入", "收款人全称"))
                Assert.Equal("建行", Shown("贷记凭证录入", "收款人开户行"))
                Assert.Equal("8888", Shown("贷记凭证录入", "收款人账号"))
                Click("贷记凭证录入", "Button10")
                DoubleClickRow("开户行列表", "Table1", 0)
                Assert.Equal("6222001", Shown("贷记凭证录入", "付款人账号"))
                Assert.Equal("本公司", Shown("贷记凭证录入", "付款人全称"))
                Assert.Equal("工行城中支行", Shown("贷记凭证录入", "付款人行名"))
                Type("贷记凭证录入", "金额", "1234.56")
                Assert.False(Ctl("贷记凭证录入", "金额").Visible)
                Assert.Equal("壹仟贰佰叁拾肆元伍角陆分", Shown("贷记凭证录入", "金额大写"))
                Assert.Equal({"", "", "", "￥", "1", "2", "3", "4", "5", "6"}, {"千万", "百万", "十万", "万", "千", "百", "十", "元", "角", "分"}.Select(Function(b) Shown("贷记凭证录入", b)))
                Enter("贷记凭证录入", "用途")
                Pick("贷记凭证录入", "用途", "货款")
                Click("贷记凭证录入", "Button2")
                Assert.Equal({"当前单据保存成功"}, Messages)
                Assert.Equal("3", Tables("贷记凭证").Current("内码"))
                Assert.Equal(1234.56, Sql("select 金额 from {贷记凭证} where 编号 = ?", "d" & today & "-02"))
            End Sub)
    End Sub

    <Fact>
    Public Sub SaveAddDeleteAndExitGuardTheVoucher()
        Run(Sub()
                ' The payer's bank belongs to a bank that is not in 银行列表.
                Start(Base({"insert into [开户行] (开户行名, 单位名称, 银行账号, 所属行) values (?,?,?,?)", "信用社", "本公司", "7000", "农信"}))
                Ribbon("新增贷记凭证")
                Click("贷记凭证录入", "Button2")
                Assert.Equal("付款人行名不能为空,请检查", LastMessage())
                Type("贷记凭证录入", "付款人账号", "7000")
                Click("贷记凭证录入", "Button2")
                Assert.Equal("收款人全称不能为空,请检查", LastMessage())
                Enter("贷记凭证录入", "收款人全称")
                Pick("贷记凭证录入", "收款人全称", "甲公司")
                Click("贷记凭证录入", "Button2")
                Assert.Equal("金额不能为空,请检查", LastMessage())
                Type("贷记凭证录入", "金额", "50")
                Click("贷记凭证录入", "Button2")
                Assert.Equal("用途不能为空,请检查", LastMessage())
                Enter("贷记凭证录入", "用途")
                Pick("贷记凭证录入", "用途", "货款")
                Click("贷记凭证录入", "Button2")
                Assert.Equal("取内码出错,请检查单位开户行信息是否正确!", LastMessage())
                Assert.Equal(0L, Sql("select count(*) from {贷记凭证}"))
                Click("贷记凭证录入", "Button1")
                Assert.Equal("若想增加单据请先<保存按钮>或者<删除按钮>!", LastMessage())
                Assert.Equal(1, Tables("贷记凭证").Rows.Count)
                Answers.Enqueue(SWF.DialogResult.Yes)
                Click("贷记凭证录入", "Button3")
                Assert.Equal(0, Tables("贷记凭证").Rows.Count)
                Click("贷记凭证录入", "Button2")
                Assert.Equal("还未增加单据,请点击<增加>按钮", LastMessage())
                Click("贷记凭证录入", "Button1")
                Assert.Equal(1, Tables("贷记凭证").Rows.Count)
                Answers.Enqueue(SWF.DialogResult.Yes)
                Click("贷记凭证录入", "Button8")
                Assert.Equal("请点击<保存>按钮保存", LastMessage())
                Assert.True(Forms("贷记凭证录入").Opened)
                Click("贷记凭证录入", "Button8")
                Assert.Equal("当前单据已经修改过,是否保存当前单据?", LastMessage())
                Assert.False(Forms("贷记凭证录入").Opened)
                Assert.Equal(0, Tables("贷记凭证").Rows.Count)
            End Sub)
    End Sub

    <Fact>
    Public Sub AmountAboveTheTopPlaceOrBelowZeroIsRefused()
        Run(Sub()
                Start(Base())
                Ribbon("新增贷记凭证")
                Dim r = Tables("贷记凭证").Current
                Type("贷记凭证录入", "金额", "99999999")
                Assert.Equal("金额过大请重新输入!", LastMessage())
                Poke("贷记凭证录入", "金额大写")
                Assert.True(Ctl("贷记凭证录入", "金额").Visible)
                Type("贷记凭证录入", "金额", "-5")
                Assert.Equal("金额不能为负数", LastMessage())
                Assert.Null(r("金额"))
                Poke("贷记凭证录入", "金额大写")
                Type("贷记凭证录入", "金额", "99999998")
                Assert.Equal(2, Messages.Count)
                Assert.Equal("9", Shown("贷记凭证录入", "千万"))
            End Sub)
    End Sub
End Class

' Job 24: print a voucher from its layout.
Public Class CreditPrintTests
    <Fact>
    Public Sub PrintDrawsEveryFieldAndTheWatermarkOverFiveThousand()
        Run(Sub()
                Dim project = Start(Base(Voucher("d261020-01", New Date(2026, 10, 20), "甲公司", "建行", 1234.56, "3"),
                                         Voucher("d261010-01", New Date(2026, 10, 10), "乙公司", "农行", 6000, "3"), Layout("3")))
                Ribbon("贷记凭证修改列表")
                Check("贷记凭证修改列表", "RadioButton3", True)
                DoubleClickRow("贷记凭证修改列表", "Table1", 0)
                Assert.Equal("d261020-01", Tables("贷记凭证").Current("编号"))
                Assert.Equal({"贰零贰陆", "零壹拾", "零贰拾", "壹仟贰佰叁拾肆元伍角陆分", "￥1234.56"}, {"年", "月", "日", "金额大写", "小写金额"}.Select(Function(b) Shown("贷记凭证打印", b)))
                Assert.Equal({"", "", "", "￥", "1", "2", "3", "4", "5", "6"}, {"千万", "百万", "十万", "万", "千", "百", "十", "元", "角", "分"}.Select(Function(b) Shown("贷记凭证打印", b)))
                Click("贷记凭证打印", "Button1")
                Assert.Equal({"未设置默认打印,请在稍后弹出的窗口中选择默认打印机"}, Messages)
                Dim page = Foxtable.PrintDoc.LastFile
                Assert.StartsWith(project & "Printed", page)
                ' The default places: the date, both parties, capitals, purpose, password, the digits
                ' from 万 (the ￥) to 分 five mm apart, and the stub on the left.
                Dim drawn = {(105, 12), (130, 12), (145, 12), (78, 22), (78, 30), (78, 38), (160, 22), (160, 30), (160, 38), (85, 48), (78, 58), (160, 58),
                             (185, 48), (190, 48), (195, 48), (200, 48), (205, 48), (210, 48), (215, 48),
                             (6, 14), (20, 14), (30, 14), (6, 24), (6, 31), (6, 38), (6, 47), (6, 54), (6, 61), (6, 70), (6, 78)}
                Assert.Empty(drawn.Where(Function(p) Not Ink(page, p.Item1, p.Item2)))
                Assert.False(Ink(page, 170, 48) OrElse Ink(page, 175, 48) OrElse Ink(page, 180, 48))
                Assert.InRange(Gray(page), 0, 100)
                Click("贷记凭证打印", "Button4")
                DoubleClickRow("贷记凭证修改列表", "Table1", 1)
                Click("贷记凭证打印", "Button1")
                Assert.Equal("软件未注册前,开票金额超过5000,背景将出现水印,请慎重打印以免浪费票据", LastMessage())
                Assert.InRange(Gray(Foxtable.PrintDoc.LastFile), 1000, 1000000)
            End Sub)
    End Sub

    <Fact>
    Public Sub PrintRefusesAnUnsavedVoucherAndAddsAMissingLayout()
        Run(Sub()
                Dim project = Start(Base(Voucher("d261020-01", New Date(2026, 10, 20), "甲公司", "建行", 100, "3"), Setting("默认打印机", "打印机1")))
                Ribbon("新增贷记凭证")
                Click("贷记凭证录入", "Button4")
                Assert.Equal("请保存单据后再执行打印操作", LastMessage())
                Assert.False(Forms("贷记凭证打印").Opened)
                Answers.Enqueue(SWF.DialogResult.Yes)
                Click("贷记凭证录入", "Button3")
                Click("贷记凭证录入", "Button8")
                Ribbon("贷记凭证修改列表")
                Check("贷记凭证修改列表", "RadioButton3", True)
                DoubleClickRow("贷记凭证修改列表", "Table1", 0)
                Click("贷记凭证打印", "Button1")
                Assert.Equal("当前单据未定义打印格式,请在稍后弹出的窗口完善打印参数!", LastMessage())
                Assert.False(IO.Directory.Exists(project & "Printed"))
                ' The add form works on a new row; the default row stays as it is.
                Assert.True(Forms("贷记格式添加").Opened)
                Assert.Equal("", Tables("贷记_pconf").Current("内码"))
                Click("贷记格式添加", "Button2")
                Type("贷记格式添加", "ComboBox1", "工商银行")
                Click("贷记格式添加", "Button1")
                Assert.Equal("保存成功", LastMessage())
                Assert.Equal("88:贷记单默认格式,3:工商银行贷记凭证", Sql("select group_concat(内码 || ':' || 格式名称) from {贷记_pconf}"))
                Click("贷记凭证打印", "Button1")
                Assert.Equal("保存成功", LastMessage())
                Assert.StartsWith(project & "Printed", Foxtable.PrintDoc.LastFile)
            End Sub)
    End Sub
End Class

' Job 25: list, edit, delete, query and export.
Public Class CreditListTests
    Private Shared Function Three() As Object()()
        Return Base(Voucher("d3", Date.Today.AddDays(-5), "乙公司", "工行城中支行", 6000, "3"),
                    Voucher("d2", Date.Today.AddDays(-40), "甲公司", "建行", 100.5, "3"),
                    Voucher("d1", Date.Today.AddDays(-300), "甲公司", "建行", 70, "3"))
    End Function

    <Fact>
    Public Sub ListFiltersCountsSortsAndDeletesCheckedRows()
        Run(Sub()
                Start(Three())
                Ribbon("贷记凭证修改列表")
                Const list = "贷记凭证修改列表_table1"
                Assert.Equal("d3", Codes(list, "编号"))
                Dim label = Shown("贷记凭证修改列表", "Label4")
                Assert.Equal({"总开具数:3张", "近一个月开票:1张", "近半年开票:2张", "客户数量:1个"}, label.Split({" "c}, StringSplitOptions.RemoveEmptyEntries))
                Check("贷记凭证修改列表", "RadioButton1", True)
                Assert.Equal("d3,d2", Codes(list, "编号"))
                Check("贷记凭证修改列表", "RadioButton3", True)
                Assert.Equal("d3,d2,d1", Codes(list, "编号"))
                Check("贷记凭证修改列表", "RadioButton2", True)
                Assert.Equal("d3", Codes(list, "编号"))
                Check("贷记凭证修改列表", "RadioButton3", True)
                Enter("贷记凭证修改列表", "ComboBox1")
                Pick("贷记凭证修改列表", "ComboBox1", "工行城中支行")
                Assert.Equal("d3", Codes(list, "编号"))
                Click("贷记凭证修改列表", "Button1")
                Click("贷记凭证修改列表", "Button2")
                Assert.Equal("d1,d2,d3", Codes(list, "编号"))
                Click("贷记凭证修改列表", "Button3")
                Assert.Equal("d3,d2,d1", Codes(list, "编号"))
                Click("贷记凭证修改列表", "Button4")
                Assert.Equal("工行城中支行,建行,建行", Codes(list, "收款人开户行"))
                Click("贷记凭证修改列表", "Button7")
                Assert.Equal("您未选择行,请选择后再点击删除按钮", LastMessage())
                Tables(list).Rows(0).Checked = True
                Click("贷记凭证修改列表", "Button7")
                Assert.Equal(3, Tables(list).Rows.Count)
                Answers.Enqueue(SWF.DialogResult.Yes)
                Click("贷记凭证修改列表", "Button7")
                Assert.Equal("您确认要删除吗?", LastMessage())
                Assert.Equal("建行,建行", Codes(list, "收款人开户行"))
                Click("贷记凭证修改列表", "Button5")
                Assert.True(Forms("贷记凭证录入").Opened)
                Assert.Equal(3, Tables(list).Rows.Count)
            End Sub)
    End Sub

    <Fact>
    Public Sub EditShowsTheListedVoucherSavesAndDeletesIt()
        Run(Sub()
                Start(Base(Voucher("d2", Date.Today.AddDays(-4), "甲公司", "建行", 100.5, "3")))
                Ribbon("贷记凭证修改列表")
                Click("贷记凭证修改列表", "Button6")
                Assert.True(Forms("贷记凭证修改").Opened)
                Assert.Equal("壹佰元伍角整", Shown("贷记凭证修改", "textbox7"))
                Assert.False(Ctl("贷记凭证修改", "金额").Visible)
                Poke("贷记凭证修改", "textbox7")
                Assert.True(Ctl("贷记凭证修改", "金额").Visible)
                Type("贷记凭证修改", "金额", "999999999")
                Assert.Equal("支票金额过大请重新输入!", LastMessage())
                Type("贷记凭证修改", "金额", "321")
                Assert.Equal("叁佰贰拾壹元整", Shown("贷记凭证修改", "textbox7"))
                Assert.Equal({"3", "2", "1", "0", "0"}, {"百", "十", "元", "角", "分"}.Select(Function(b) Shown("贷记凭证修改", b)))
                Enter("贷记凭证修改", "收款人全称")
                Type("贷记凭证修改", "收款人全称", "丙公司")
                Assert.StartsWith("您输入的客户名称在系统中不存在", LastMessage())
                Pick("贷记凭证修改", "收款人全称", "甲公司")
                Click("贷记凭证修改", "Button3")
                Assert.Equal("请保存单据后再执行打印操作", LastMessage())
                Click("贷记凭证修改", "Button1")
                Assert.Equal("当前单据保存成功", LastMessage())
                Assert.Equal(321.0, Sql("select 金额 from {贷记凭证} where 编号 = ?", "d2"))
                Answers.Enqueue(SWF.DialogResult.Yes)
                Click("贷记凭证修改", "Button2")
                Assert.Equal(0, Tables("贷记凭证").Rows.Count)
                Click("贷记凭证修改", "Button5")
                Assert.False(Forms("贷记凭证修改").Opened)
                Click("贷记凭证修改列表", "Button6")
                Assert.Equal("系统不存在单据信息,请添加!", LastMessage())
            End Sub)
    End Sub

    <Fact>
    Public Sub QueryResetAndExportToExcel()
        Run(Sub()
                Dim project = Start(Three())
                Ribbon("贷记凭证查询")
                Const grid = "贷记凭证条件查询_table1"
                Assert.Equal(0, Tables(grid).Rows.Count)
                Assert.Equal(Date.Today.AddDays(-30), Ctl("贷记凭证条件查询", "DateTimePicker1").Value)
                Click("贷记凭证条件查询", "Button3")
                Assert.Equal("请查询出结果后再执行导出操作!", LastMessage())
                Click("贷记凭证条件查询", "Button1")
                Assert.Equal("d3", Codes(grid, "编号"))
                Assert.Equal("满足条件的结果有:1笔", Shown("贷记凭证条件查询", "Label3"))
                Click("贷记凭证条件查询", "Button2")
                Assert.Null(Ctl("贷记凭证条件查询", "DateTimePicker1").Value)
                Click("贷记凭证条件查询", "Button1")
                Assert.Equal(3, Tables(grid).Rows.Count)
                Type("贷记凭证条件查询", "TextBox1", "8888")
                Type("贷记凭证条件查询", "NumericComboBox1", "80")
                Type("贷记凭证条件查询", "NumericComboBox2", "5000")
                Enter("贷记凭证条件查询", "ComboBox4")
                Pick("贷记凭证条件查询", "ComboBox4", "甲公司")
                Click("贷记凭证条件查询", "Button1")
                Assert.Equal("d2", Codes(grid, "编号"))
                Click("贷记凭证条件查询", "Button3")
                Dim file = project & "Reports\贷记凭证查询.xls"
                Assert.Contains(file, Foxtable.Process.Started)
                Dim sheet = New Foxtable.XLS.Book(file).Sheets(0)
                Assert.Equal({"d2", "甲公司", "100.5"}, {sheet(3, 0).Value, sheet(3, 5).Value, sheet(3, 8).Value}.Select(Function(v) CStr(v)))
                Assert.Null(sheet(4, 0).Value)
            End Sub)
    End Sub
End Class

' Job 26: the print layouts of credit vouchers.
Public Class CreditLayoutTests
    <Fact>
    Public Sub LayoutsAreListedAddedEditedAndDeleted()
        Run(Sub()
                Start(Base(Layout("77"), Layout("5")))
                Ribbon("贷记凭证打印格式")
                Const list = "贷记格式列表_table1"
                Assert.Equal("5", Codes(list, "内码"))
                Click("贷记格式列表", "Button1")
                Assert.Equal("", Tables("贷记_pconf").Current("内码"))
                Click("贷记格式添加", "Button1")
                Assert.Equal("收款人行名_X不能为空,请检查", LastMessage())
                Click("贷记格式添加", "Button2")
                Assert.Equal("已经将当前的格式恢复成默认值", LastMessage())
                Assert.Equal("105", Shown("贷记格式添加", "年_X"))
                Click("贷记格式添加", "Button1")
                Assert.Equal("请选择所属行名!", LastMessage())
                Type("贷记格式添加", "ComboBox1", "工商银行")
                Click("贷记格式添加", "Button1")
                Assert.Equal("保存成功", LastMessage())
                Assert.Equal("工商银行贷记凭证", Sql("select 格式名称 from {贷记_pconf} where 内码 = ?", "3"))
                Assert.Equal("3,5", Codes(list, "内码"))
                Click("贷记格式列表", "Button1")
                Click("贷记格式添加", "Button2")
                Type("贷记格式添加", "ComboBox1", "工商银行")
                Click("贷记格式添加", "Button1")
                Assert.Equal("当前格式编号已经存在,不能重复添加,请修改!", LastMessage())
                Forms("贷记格式添加").BaseForm.Close()
                ' Edit the layout 5: Y places follow one another; an empty place stops the save.
                DoubleClickRow("贷记格式列表", "Table1", 1)
                Assert.Equal("5", Tables("贷记_pconf").Current("内码"))
                Type("贷记格式修改", "年_Y", "15")
                Type("贷记格式修改", "分位_Y", "50")
                Assert.Equal({"15", "15", "50", "50"}, {"月_Y", "日_Y", "千万_Y", "角位_Y"}.Select(Function(b) Shown("贷记格式修改", b)))
                Type("贷记格式修改", "年_X", "")
                Click("贷记格式修改", "Button1")
                Assert.Equal("年_X不能为空,请检查", LastMessage())
                Type("贷记格式修改", "年_X", "100")
                Click("贷记格式修改", "Button1")
                Assert.Equal("修改成功", LastMessage())
                Assert.False(Forms("贷记格式修改").Opened)
                Assert.Equal(15.0, Sql("select 日_Y from {贷记_pconf} where 内码 = ?", "5"))
                Click("贷记格式列表", "Button3")
                Assert.Equal("3,5", Codes(list, "内码"))
                Answers.Enqueue(SWF.DialogResult.Yes)
                Click("贷记格式列表", "Button3")
                Assert.Equal("3", Codes(list, "内码"))
                Assert.DoesNotContain("5", Codes("贷记_pconf", "内码").Split(","c))
            End Sub)
    End Sub

    <Fact>
    Public Sub SpacingRestoreAndTheDefaultRow88()
        Run(Sub()
                Start(Base(Layout("3")))
                Ribbon("贷记凭证打印格式")
                Click("贷记格式列表", "Button2")
                Dim r = Tables("贷记_pconf").Current
                Check("贷记格式修改", "CheckBox2", True)
                Assert.Equal("请输入各金额位的间隔值一般为4或者5毫米", LastMessage())
                Type("贷记格式修改", "TextBox1", "6")
                Type("贷记格式修改", "千万_X", "100")
                Check("贷记格式修改", "CheckBox2", False)
                Assert.Equal(0.0, r("百万_X"))
                Check("贷记格式修改", "CheckBox2", True)
                Assert.Equal({106.0, 154.0}, {r("百万_X"), r("分位_X")})
                Assert.Equal("154", Shown("贷记格式修改", "分位_X"))
                Click("贷记格式修改", "Button2")
                Assert.Equal("已经将当前的格式恢复成默认值", LastMessage())
                Assert.Equal({"3", 170.0, 175.0}, {r("内码"), r("千万_X"), r("百万_X")})
                Key("贷记格式修改", SWF.Keys.Alt Or SWF.Keys.F12)
                Assert.Equal("修改此参数一定要慎重!", LastMessage())
                Assert.Equal("88", Tables("贷记_pconf").Current("内码"))
                Type("贷记默认参数", "年_X", "99")
                Answers.Enqueue(SWF.DialogResult.Yes)
                Click("贷记默认参数", "Button1")
                Assert.Equal("保存成功", LastMessage())
                Assert.Contains("当前配置参数已经修改,是否保存?", Messages)
                Assert.False(Forms("贷记默认参数").Opened)
                Assert.Equal(99.0, Sql("select 年_X from {贷记_pconf} where 内码 = ?", "88"))
                ' Without the row 88 the restore sends the user to the defaults form, which adds it.
                Start(Base(Layout("3"), {"delete from [贷记_pconf] where 内码 = ?", "88"}))
                Ribbon("贷记凭证打印格式")
                Click("贷记格式列表", "Button2")
                Click("贷记格式修改", "Button2")
                Assert.Equal({"未找到参数,请在稍后的默认窗口输入默认值", "没有找到默认参数,本次系统将自动增加默认格式,请输入默认值!"}, Messages)
                Assert.True(Forms("贷记默认参数").Opened)
                Assert.Equal(2, Tables("贷记_pconf").Rows.Count)
            End Sub)
    End Sub

    <Fact>
    Public Sub EachVoucherFormOpensTheVouchersOwnLayout()
        Run(Sub()
                Start(Base(Layout("3"), Layout("5"), Voucher("d2", Date.Today, "甲公司", "建行", 10, "5"), Voucher("d1", Date.Today.AddDays(-1), "甲公司", "建行", 10, "7")))
                Ribbon("贷记凭证打印格式")
                Assert.Equal("3", Tables("贷记_pconf").Current("内码"))
                Click("贷记格式列表", "Button4")
                Ribbon("贷记凭证修改列表")
                Click("贷记凭证修改列表", "Button6")
                Click("贷记凭证修改", "Button4")
                Assert.Equal("5", Tables("贷记_pconf").Current("内码"))
                Type("贷记格式修改", "年_X", "123")
                Assert.Equal("5", Tables("贷记_pconf").Current("内码"))
                Click("贷记格式修改", "Button1")
                Assert.Equal(123.0, Sql("select 年_X from {贷记_pconf} where 内码 = ?", "5"))
                Ribbon("贷记凭证打印格式")
                Tables("贷记格式列表_table1").Position = 0
                Assert.Equal("3", Tables("贷记_pconf").Current("内码"))
                Click("贷记格式列表", "Button4")
                Click("贷记凭证修改", "Button3")
                Click("贷记凭证打印", "Button2")
                Assert.Equal("5", Tables("贷记_pconf").Current("内码"))
                Click("贷记格式修改", "Button3")
                Click("贷记凭证打印", "Button4")
                Click("贷记凭证修改", "Button5")
                ' A voucher whose bank has no layout: the add form opens on a new row.
                DoubleClickRow("贷记凭证修改列表", "Table1", 1)
                Click("贷记凭证打印", "Button2")
                Assert.Equal("未找到对应行的打印参数,请在弹出的窗口中添加!", LastMessage())
                Assert.True(Forms("贷记格式添加").Opened)
                Assert.Equal("", Tables("贷记_pconf").Current("内码"))
            End Sub)
    End Sub
End Class
