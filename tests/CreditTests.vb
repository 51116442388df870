' Jobs 23 to 26: credit vouchers (贷记凭证), entered, printed, listed, queried, and their layouts.
Imports SWF = System.Windows.Forms

' The steps and data the credit-voucher tests share.
Public MustInherit Class CreditSteps
    Protected Const DE = "贷记凭证录入", DM = "贷记凭证修改", DP = "贷记凭证打印", DL = "贷记凭证修改列表", DQ = "贷记凭证条件查询"
    Protected Const FL = "贷记格式列表", FM = "贷记格式修改", FA = "贷记格式添加", FD = "贷记默认参数"
    Protected Const NewOne = "新增贷记凭证", Layouts = "贷记凭证打印格式", Pconf = "贷记_pconf"

    Protected Shared Function Vouchers() As Table
        Return Tables("贷记凭证")
    End Function
    ''' <summary>
    ''' Builds one insert for Basics, with the SQL text first and then its twelve parameters in
    ''' column order. The payer's name, account and bank, the purpose and the password are fixed, so
    ''' callers vary only the number, date, payee, payee bank, amount and 内码. The 内码 decides which
    ''' layout the voucher's forms open.
    ''' </summary>
    Protected Shared Function Voucher(no As String, day As Date, payee As String, bank As String, amount As Double, code As String) As Object()
        Return {"insert into [贷记凭证] (编号, 开票日期, 付款人全称, 付款人账号, 付款人开户行, 收款人全称, 收款人账号, 收款人开户行, 金额, 用途, 密码, 内码) values (?,?,?,?,?,?,?,?,?,?,?,?)",
                no, day, "本公司", "6222001", "工行城中支行", payee, "8888", bank, amount, "货款", "135790", code}
    End Function

    ' A layout with the default row's places, under another 内码.
    Protected Shared Function Layout(code As String) As Object()
        Return LayoutRow(Pconf, "88", code, "格式名称", "格式" & code)
    End Function

    ' Whether something dark is drawn on the last printed page where a field placed at "x y" mm begins (page margin 1 mm).
    Protected Shared Function Drawn(place As String) As Boolean
        ' The place is two numbers split on one space, X then Y in mm. For example, Drawn("105
        ' 12") asks Ink about 106, 13 once the margin is added. Any dark count above zero counts
        ' as drawn.
        Dim p = place.Split(" "c)
        Return Ink(CDbl(p(0)) + 1, CDbl(p(1)) + 1, 2.6, 3.1, 100) > 0
    End Function

    ' Pixels in the gray of the watermark text.
    Protected Shared Function Gray(file As String) As Integer
        Dim n = 0
        Using bmp As New Drawing.Bitmap(file)
            ' Samples every second column and every second row, so a 200 by 100 bitmap is checked
            ' at 100 × 50 = 5000 points. The print test's gray ranges are set against this sampled
            ' count. Only an exact ARGB match to Color.Gray counts.
            For px = 0 To bmp.Width - 1 Step 2
                For py = 0 To bmp.Height - 1 Step 2
                    If bmp.GetPixel(px, py).ToArgb() = Drawing.Color.Gray.ToArgb() Then n += 1
                Next
            Next
        End Using
        Return n
    End Function

    ' The 内码 of the current layout.
    Protected Shared Function Code() As String
        ' Reads the 内码 of the layout table's current row. The tests expect an empty string while
        ' an add form sits on its new row.
        Return CStr(Tables(Pconf).Current("内码"))
    End Function

    ' The last message box began with this text.
    Protected Shared Sub Said(text As String)
        ' xUnit's StartsWith takes the expected start first, so this checks that the last message
        ' begins with text and lets the rest of it vary.
        Assert.StartsWith(text, Last())
    End Sub
End Class

' Job 23: enter and save a voucher.
Public Class CreditEntryTests
    Inherits CreditSteps
    <Fact>
    Public Sub NewVoucherTakesPayeeAndPayerFromTheListsAndSaves()
        Run(Sub()
            ' A voucher numbered Numbered("d", 1) already exists, so the new row must get the next
            ' number, Numbered("d", 2), and today's date.
            Start(Basics(Voucher(Numbered("d", 1), Date.Today, "甲公司", "建行", 10, "3")))
            Ribbon(NewOne)
            Dim r = Vouchers.Current
            Assert.Equal(Numbered("d", 2), r("编号"))
            Assert.Equal(Date.Today, r("开票日期"))
            ' Button9 and Button10 open the customer and bank pickers. A double click on row 0
            ' copies that row into three fields each, which are checked together through Shows
            ' joined with "|".
            Click(DE, "Button9")
            DoubleClick("客户列表", "Table1", 0)
            Assert.Equal("甲公司|建行城东支行|8888", Shows(DE, "收款人全称", "收款人开户行", "收款人账号"))
            Click(DE, "Button10")
            DoubleClick("开户行列表", "Table1", 0)
            Assert.Equal("6222001|本公司|工行城中支行", Shows(DE, "付款人账号", "付款人全称", "付款人行名"))
            ' Typing 1234.56 hides the amount box and fills the capitals and the digit boxes.
            ' Digits lists the places from the top: the three unused high places stay empty and ￥
            ' sits just before the first digit.
            Type(DE, "金额", "1234.56")
            Assert.False(Ctl(DE, "金额").Visible)
            Assert.Equal("壹仟贰佰叁拾肆元伍角陆分", Shown(DE, "金额大写"))
            Assert.Equal("|||￥|1|2|3|4|5|6", Digits(DE))
            Choose(DE, "用途", "货款")
            Click(DE, "Button2")
            ' The saved voucher takes 内码 3, and the database holds the typed amount exactly.
            Assert.Equal({"当前单据保存成功"}, Messages)
            Assert.Equal("3", Vouchers.Current("内码"))
            Assert.Equal(1234.56, Sql("select 金额 from {贷记凭证} where 编号 = ?", Numbered("d", 2)))
            ' An edit of the saved voucher left with No is dropped, the voucher kept.
            Type(DE, "金额", "99")
            Click(DE, "Button8")
            Ribbon("保存全部数据")
            Assert.Equal(1234.56, Sql("select 金额 from {贷记凭证} where 编号 = ?", Numbered("d", 2)))
        End Sub)
    End Sub

    <Fact>
    Public Sub SaveAddDeleteAndExitGuardTheVoucher()
        Run(Sub()
            ' The payer's bank belongs to a bank that is not in 银行列表.
            Start(Basics({"insert into [开户行] (开户行名, 单位名称, 银行账号, 所属行) values (?,?,?,?)", "信用社", "本公司", "7000", "农信"}))
            Ribbon(NewOne)
            ' The save checks fields in order and stops at the first empty one. The payer's bank
            ' is checked first; once account 7000, the payee and the amount are in, the purpose is
            ' next.
            Click(DE, "Button2")
            Said("付款人行名不能为空,请检查")
            Type(DE, "付款人账号", "7000")
            Choose(DE, "收款人全称", "甲公司")
            Type(DE, "金额", "50")
            Click(DE, "Button2")
            Said("用途不能为空,请检查")
            Choose(DE, "用途", "货款")
            Click(DE, "Button2")
            ' With every field filled, the save still fails while looking up the 内码, and nothing
            ' reaches the voucher table.
            Said("取内码出错")
            Assert.Equal(0L, Sql("select count(*) from {贷记凭证}"))
            ' Adding while an unsaved row is pending only asks, so without a Yes the row count
            ' stays 1. After Yes, Button3 removes the pending row.
            Click(DE, "Button1")
            Said("若想增加单据请先")
            Assert.Equal(1, Vouchers.Rows.Count)
            Yes()
            Click(DE, "Button3")
            Assert.Equal(0, Vouchers.Rows.Count)
            ' With no row left, save asks for Add first.
            Click(DE, "Button2")
            Said("还未增加单据,请点击<增加>按钮")
            Click(DE, "Button1")
            Assert.Equal(1, Vouchers.Rows.Count)
            Yes()
            ' The first exit press on an unsaved row only reminds the user to save and keeps the
            ' form open. The second press warns that the voucher was changed, closes the form and
            ' drops the unsaved row.
            Click(DE, "Button8")
            Said("请点击<保存>按钮保存")
            Assert.True(Forms(DE).Opened)
            Click(DE, "Button8")
            Said("当前单据已经修改过")
            Assert.False(Forms(DE).Opened)
            Assert.Equal(0, Vouchers.Rows.Count)
        End Sub)
    End Sub

    <Fact>
    Public Sub AmountAboveTheTopPlaceOrBelowZeroIsRefused()
        Run(Sub()
            Start(Basics())
            Ribbon(NewOne)
            Dim r = Vouchers.Current
            ' 99999999 is refused, while 99999998 is kept with 9 in the 千万 box. A refused entry
            ' leaves 金额 null, and clicking the capitals box brings the hidden amount box back for
            ' the next try.
            Type(DE, "金额", "99999999")
            Said("金额过大请重新输入!")
            Click(DE, "金额大写")
            Assert.True(Ctl(DE, "金额").Visible)
            Type(DE, "金额", "-5")
            Said("金额不能为负数")
            Assert.Null(r("金额"))
            Click(DE, "金额大写")
            Type(DE, "金额", "99999998")
            ' Only the two refusals have produced messages; the accepted amount adds none.
            Assert.Equal(2, Messages.Count)
            Assert.Equal("9", Shown(DE, "千万"))
        End Sub)
    End Sub
End Class

' Job 24: print a voucher from its layout.
Public Class CreditPrintTests
    Inherits CreditSteps
    <Fact>
    Public Sub PrintDrawsEveryFieldAndTheWatermarkOverFiveThousand()
        Run(Sub()
            ' Layout("3") gives 内码 3 the default places, so both vouchers print at the places
            ' listed below.
            Dim project = Start(Basics(Voucher("d261020-01", New Date(2026, 10, 20), "甲公司", "建行", 1234.56, "3"),
                                       Voucher("d261010-01", New Date(2026, 10, 10), "乙公司", "农行", 6000, "3"), Layout("3")))
            Ribbon(DL)
            ' RadioButton3 lists every voucher, newest first. Row 0 is therefore the 1234.56
            ' voucher and row 1 the 6000 one.
            Check(DL, "RadioButton3", True)
            DoubleClick(DL, "Table1", 0)
            ' Year, month and day are shown in capitals, and the small amount keeps two decimals
            ' after ￥.
            Assert.Equal("贰零贰陆|零壹拾|零贰拾|壹仟贰佰叁拾肆元伍角陆分|￥1234.56", Shows(DP, "年", "月", "日", "金额大写", "小写金额"))
            Assert.Equal("|||￥|1|2|3|4|5|6", Digits(DP))
            ' Without a default printer the print is refused with one message and no new page
            ' file. Setting 默认打印机 in 系统设置 lets the same click write a page under the project's
            ' Printed folder.
            Dim before = Foxtable.PrintDoc.LastFile
            Click(DP, "Button1")
            Assert.Single(Messages)
            Said("未设置默认打印")
            Assert.Equal(before, Foxtable.PrintDoc.LastFile)
            DataTables("系统设置").Find("列名 = '默认打印机'")("列值") = "P1"
            Click(DP, "Button1")
            Assert.Single(Messages)
            Dim page = Foxtable.PrintDoc.LastFile
            Assert.StartsWith(project & "Printed", page)
            ' The default places: the date, both parties, capitals, purpose, password, the digits
            ' from 万 (the ￥) to 分 five mm apart, and the stub on the left.
            Dim fields = "105 12,130 12,145 12,78 22,78 30,78 38,160 22,160 30,160 38,85 48,78 58,160 58,185 48,190 48,195 48,200 48,205 48,210 48,215 48," &
                        "6 14,20 14,30 14,6 24,6 31,6 38,6 47,6 54,6 61,6 70,6 78"
            Assert.Empty(fields.Split(","c).Where(Function(p) Not Drawn(p)))
            ' The three places above 万 (170, 175 and 180 mm) stay blank because 1234.56 has no
            ' digits there; 185 holds the ￥.
            Assert.False(Drawn("170 48") OrElse Drawn("175 48") OrElse Drawn("180 48"))
            ' Below 5000 no watermark is drawn, so at most 100 sampled gray pixels are allowed.
            ' The 6000 voucher gets the unregistered-software warning and must show at least 1000.
            Assert.InRange(Gray(page), 0, 100)
            Click(DP, "Button4")
            DoubleClick(DL, "Table1", 1)
            Click(DP, "Button1")
            Said("软件未注册前,开票金额超过5000")
            Assert.InRange(Gray(Foxtable.PrintDoc.LastFile), 1000, 1000000)
        End Sub)
    End Sub

    <Fact>
    Public Sub PrintRefusesAnUnsavedVoucherAndAddsAMissingLayout()
        Run(Sub()
            Dim project = Start(Basics(Voucher("d261020-01", New Date(2026, 10, 20), "甲公司", "建行", 100, "3"), Setting("默认打印机", "打印机1")))
            Ribbon(NewOne)
            ' An unsaved new voucher cannot be printed and the print form never opens. Yes, delete
            ' and exit then clear it before the saved voucher is opened from the list.
            Click(DE, "Button4")
            Said("请保存单据后再执行打印操作")
            Assert.False(Forms(DP).Opened)
            Yes()
            Click(DE, "Button3")
            Click(DE, "Button8")
            Ribbon(DL)
            Check(DL, "RadioButton3", True)
            DoubleClick(DL, "Table1", 0)
            ' Only row 88 exists, so voucher 内码 3 has no layout. Printing stops before the Printed
            ' folder is made and opens the add form instead.
            Click(DP, "Button1")
            Said("当前单据未定义打印格式")
            Assert.False(IO.Directory.Exists(project & "Printed"))
            ' The add form works on a new row; the default row stays as it is.
            Assert.True(Forms(FA).Opened)
            Assert.Equal("", Code())
            ' Restoring defaults fills the places. Choosing 工商银行 then saves the new row as 内码 3,
            ' named 工商银行贷记凭证, beside the untouched row 88.
            Click(FA, "Button2")
            Type(FA, "ComboBox1", "工商银行")
            Click(FA, "Button1")
            Said("保存成功")
            Assert.Equal("88:贷记单默认格式,3:工商银行贷记凭证", Sql("select group_concat(内码 || ':' || 格式名称) from {贷记_pconf}"))
            Dim shownBefore = Messages.Count
            ' With the layout now in place, the print adds no message and writes a page.
            Click(DP, "Button1")
            Assert.Equal(shownBefore, Messages.Count)
            Assert.StartsWith(project & "Printed", Foxtable.PrintDoc.LastFile)
        End Sub)
    End Sub
End Class

' Job 25: list, edit, delete, query and export.
Public Class CreditListTests
    Inherits CreditSteps
    ''' <summary>
    ''' Three vouchers dated 5, 40 and 300 days back, one per age band. The month filter keeps d3,
    ''' the half-year filter d3 and d2, and the all filter keeps all three.
    ''' </summary>
    Private Shared Function Three() As Object()()
        Return Basics(Voucher("d3", Date.Today.AddDays(-5), "乙公司", "工行城中支行", 6000, "3"),
                      Voucher("d2", Date.Today.AddDays(-40), "甲公司", "建行", 100.5, "3"),
                      Voucher("d1", Date.Today.AddDays(-300), "甲公司", "建行", 70, "3"))
    End Function

    <Fact>
    Public Sub ListFiltersCountsSortsAndDeletesCheckedRows()
        Run(Sub()
            Start(Three())
            Ribbon(DL)
            Const list = DL & "_table1"
            Assert.Equal("d3", Listed(list, "编号"))
            Dim label = Shown(DL, "Label4")
            ' The summary counts follow the same dates: 1 within a month, 2 within half a year and
            ' 3 in all.
            Assert.Equal({"总开具数:3张", "近一个月开票:1张", "近半年开票:2张", "客户数量:1个"}, label.Split({" "c}, StringSplitOptions.RemoveEmptyEntries))
            Check(DL, "RadioButton1", True)
            Assert.Equal("d3,d2", Listed(list, "编号"))
            Check(DL, "RadioButton3", True)
            Assert.Equal("d3,d2,d1", Listed(list, "编号"))
            Check(DL, "RadioButton2", True)
            Assert.Equal("d3", Listed(list, "编号"))
            Check(DL, "RadioButton3", True)
            ' Choosing a payee bank narrows the full list to d3. Button2 and Button3 then sort all
            ' three rows by number, ascending and descending.
            Choose(DL, "ComboBox1", "工行城中支行")
            Assert.Equal("d3", Listed(list, "编号"))
            Click(DL, "Button1")
            Click(DL, "Button2")
            Assert.Equal("d1,d2,d3", Listed(list, "编号"))
            Click(DL, "Button3")
            Assert.Equal("d3,d2,d1", Listed(list, "编号"))
            Click(DL, "Button4")
            Assert.Equal("工行城中支行,建行,建行", Listed(list, "收款人开户行"))
            ' Delete needs both a checked row and a Yes. Without a check it says no row is chosen;
            ' without Yes the three rows stay. With Yes, row 0 (d3) goes, leaving the two 建行 rows.
            Click(DL, "Button7")
            Said("您未选择行")
            Tables(list).Rows(0).Checked = True
            Click(DL, "Button7")
            Assert.Equal(3, Tables(list).Rows.Count)
            Yes()
            Click(DL, "Button7")
            Said("您确认要删除吗?")
            Assert.Equal("建行,建行", Listed(list, "收款人开户行"))
            Click(DL, "Button5")
            Assert.True(Forms(DE).Opened)
        End Sub)
    End Sub

    <Fact>
    Public Sub EditShowsTheListedVoucherSavesAndDeletesIt()
        Run(Sub()
            Start(Basics(Voucher("d2", Date.Today.AddDays(-4), "甲公司", "建行", 100.5, "3")))
            Ribbon(DL)
            ' Button6 opens the edit form on the listed voucher. Its capitals box shows 100.5 in
            ' words, and the amount box stays hidden until the capitals box is clicked.
            Click(DL, "Button6")
            Assert.Equal("壹佰元伍角整", Shown(DM, "textbox7"))
            Assert.False(Ctl(DM, "金额").Visible)
            Click(DM, "textbox7")
            Assert.True(Ctl(DM, "金额").Visible)
            ' The edit form's limit message names a cheque amount. After it, 321 is accepted and
            ' spread as 3, 2, 1, 0, 0 over 百 to 分.
            Type(DM, "金额", "999999999")
            Said("支票金额过大请重新输入!")
            Type(DM, "金额", "321")
            Assert.Equal("叁佰贰拾壹元整", Shown(DM, "textbox7"))
            Assert.Equal("3|2|1|0|0", Shows(DM, "百", "十", "元", "角", "分"))
            ' A payee typed by hand must already be a customer; picking 甲公司 from the list passes.
            Enter(DM, "收款人全称")
            Type(DM, "收款人全称", "丙公司")
            Said("您输入的客户名称在系统中不存在")
            Pick(DM, "收款人全称", "甲公司")
            ' Print is refused until the voucher is saved; after the save the database holds
            ' 321.0.
            Click(DM, "Button3")
            Said("请保存单据后再执行打印操作")
            Click(DM, "Button1")
            Said("当前单据保存成功")
            Assert.Equal(321.0, Sql("select 金额 from {贷记凭证} where 编号 = ?", "d2"))
            Yes()
            ' With Yes, Button2 deletes the voucher. Once none remain, Button6 on the list asks
            ' for a voucher to be added instead of opening the form.
            Click(DM, "Button2")
            Assert.Equal(0, Vouchers.Rows.Count)
            Click(DM, "Button5")
            Assert.False(Forms(DM).Opened)
            Click(DL, "Button6")
            Said("系统不存在单据信息,请添加!")
        End Sub)
    End Sub

    <Fact>
    Public Sub QueryResetAndExportToExcel()
        Run(Sub()
            Dim project = Start(Three())
            Ribbon("贷记凭证查询")
            Const grid = DQ & "_table1"
            Assert.Equal(0, Tables(grid).Rows.Count)
            ' The start date defaults to 30 days back, so the first query finds only d3, which is
            ' 5 days old. An export before any query is refused.
            Assert.Equal(Date.Today.AddDays(-30), Ctl(DQ, "DateTimePicker1").Value)
            Click(DQ, "Button3")
            Said("请查询出结果后再执行导出操作!")
            Click(DQ, "Button1")
            Assert.Equal("d3", Listed(grid, "编号"))
            Assert.Equal("满足条件的结果有:1笔", Shown(DQ, "Label3"))
            ' Button2 clears the start date, after which the query returns all three vouchers.
            Click(DQ, "Button2")
            Assert.Null(Ctl(DQ, "DateTimePicker1").Value)
            Click(DQ, "Button1")
            Assert.Equal(3, Tables(grid).Rows.Count)
            ' The picked bank, an amount between 80 and 5000 and customer 甲公司 leave only d2. d1's
            ' 70 is below 80, and d3 has another customer and an amount of 6000.
            Click(DQ, "Button4")
            DoubleClick("开户行列表", "Table1", 0)
            Type(DQ, "NumericComboBox1", "80")
            Type(DQ, "NumericComboBox2", "5000")
            Choose(DQ, "ComboBox4", "甲公司")
            Click(DQ, "Button1")
            Assert.Equal("d2", Listed(grid, "编号"))
            Click(DQ, "Button3")
            Dim file = project & "Reports\贷记凭证查询.xls"
            Assert.Contains(file, Foxtable.Process.Started)
            Dim sheet = New Foxtable.XLS.Book(file).Sheets(0)
            ' The export writes an .xls. Its first data row is row 3, with 编号, payee and amount in
            ' columns 0, 5 and 8. Row 4 is empty because only one row was exported.
            Assert.Equal({"d2", "甲公司", "100.5"}, {sheet(3, 0).Value, sheet(3, 5).Value, sheet(3, 8).Value}.Select(Function(v) CStr(v)))
            Assert.Null(sheet(4, 0).Value)
            Assert.Equal("", Misplaced(file, grid))
        End Sub)
    End Sub

    ' No on leaving the edit form of a voucher or of a cheque drops the edit, not the saved slip.
    <Fact>
    Public Sub NoOnLeavingAnEditFormKeepsTheSavedSlip()
        Run(Sub()
            ' One voucher and one cheque, both for 100. Each is edited to a new amount and left
            ' through its exit button with No, and after 保存全部数据 both tables still hold 100.
            Start(Basics(Voucher("d2", Date.Today, "甲公司", "建行", 100, "3"), Cheques.Cheque(1, 0, "甲公司", 100)))
            Ribbon(DL)
            Click(DL, "Button6")
            Click(DM, "textbox7")
            Type(DM, "金额", "321")
            Click(DM, "Button5")
            Cheques.OpenInList(1)
            Click(Cheques.Lst, "Button5")
            Click(Cheques.Edit, "TextBox7")
            Type(Cheques.Edit, "TextBox3", "200")
            Click(Cheques.Edit, "Button7")
            Assert.False(Forms(DM).Opened OrElse Forms(Cheques.Edit).Opened)
            Ribbon("保存全部数据")
            Assert.Equal({100.0, 100.0}, {CDbl(Sql("select 金额 from {贷记凭证}")), CDbl(Sql("select 金额 from {支票}"))})
        End Sub)
    End Sub
End Class

' Job 26: the print layouts of credit vouchers.
Public Class CreditLayoutTests
    Inherits CreditSteps
    <Fact>
    Public Sub LayoutsAreListedAddedEditedAndDeleted()
        Run(Sub()
            ' Layout 77 is in the table but only 5 is listed; after the add, 3 joins it as 3,5.
            Start(Basics(Layout("77"), Layout("5")))
            Ribbon(Layouts)
            Const list = FL & "_table1"
            Assert.Equal("5", Listed(list, "内码"))
            Click(FL, "Button1")
            Assert.Equal("", Code())
            ' An add with empty places fails on the first empty field. Restoring defaults fills
            ' them, setting 年_X to 105, the year's X in the default print, but a bank is still
            ' required.
            Click(FA, "Button1")
            Said("收款人行名_X不能为空,请检查")
            Click(FA, "Button2")
            Said("已经将当前的格式恢复成默认值")
            Assert.Equal("105", Shown(FA, "年_X"))
            Click(FA, "Button1")
            Said("请选择所属行名!")
            ' Bank 工商银行 gives 内码 3 and the name 工商银行贷记凭证. A second add with the same bank is
            ' refused as a duplicate 内码, and the form is then closed directly.
            Type(FA, "ComboBox1", "工商银行")
            Click(FA, "Button1")
            Said("保存成功")
            Assert.Equal({"工商银行贷记凭证"}, Db(Pconf, "内码", "3", "格式名称"))
            Assert.Equal("3,5", Listed(list, "内码"))
            Click(FL, "Button1")
            Click(FA, "Button2")
            Type(FA, "ComboBox1", "工商银行")
            Click(FA, "Button1")
            Said("当前格式编号已经存在")
            Forms(FA).BaseForm.Close()
            ' Edit the layout 5: Y places follow one another; an empty place stops the save.
            DoubleClick(FL, "Table1", 1)
            Assert.Equal("5", Code())
            ' Y places carry forward: 15 in 年_Y reaches 月_Y and 日_Y, and 50 in 分位_Y reaches 千万_Y
            ' and 角位_Y.
            Type(FM, "年_Y", "15")
            Type(FM, "分位_Y", "50")
            Assert.Equal("15|15|50|50", Shows(FM, "月_Y", "日_Y", "千万_Y", "角位_Y"))
            ' An empty 年_X blocks the save. 100 lets it through, closes the form and stores 日_Y as
            ' 15.
            Type(FM, "年_X", "")
            Click(FM, "Button1")
            Said("年_X不能为空,请检查")
            Type(FM, "年_X", "100")
            Click(FM, "Button1")
            Said("修改成功")
            Assert.False(Forms(FM).Opened)
            Assert.Equal({15.0}, Db(Pconf, "内码", "5", "日_Y"))
            ' Delete asks first: without Yes layout 5 stays listed, and with Yes it leaves both
            ' the list and the table.
            Click(FL, "Button3")
            Assert.Equal("3,5", Listed(list, "内码"))
            Yes()
            Click(FL, "Button3")
            Assert.Equal("3", Listed(list, "内码"))
            Assert.DoesNotContain("5", Listed(Pconf, "内码").Split(","c))
        End Sub)
    End Sub

    <Fact>
    Public Sub SpacingRestoreAndTheDefaultRow88()
        Run(Sub()
            Start(Basics(Layout("3")))
            Ribbon(Layouts)
            Click(FL, "Button2")
            Dim r = Tables(Pconf).Current
            ' Turning spacing on asks for the gap. With a gap of 6 and 千万_X at 100, nothing moves
            ' while the box is off, so 百万_X stays 0. Turning it on places each position 6 mm after
            ' the previous one: 百万_X becomes 106, up to 分位_X at 100 + 9 × 6 = 154.
            Check(FM, "CheckBox2", True)
            Said("请输入各金额位的间隔值")
            Type(FM, "TextBox1", "6")
            Type(FM, "千万_X", "100")
            Check(FM, "CheckBox2", False)
            Assert.Equal(0.0, r("百万_X"))
            Check(FM, "CheckBox2", True)
            Assert.Equal({106.0, 154.0}, {r("百万_X"), r("分位_X")})
            Assert.Equal("154", Shown(FM, "分位_X"))
            ' Restore puts back the default places, 170 and 175 mm for 千万 and 百万, and keeps the
            ' row's 内码 3.
            Click(FM, "Button2")
            Said("已经将当前的格式恢复成默认值")
            Assert.Equal({"3", 170.0, 175.0}, {r("内码"), r("千万_X"), r("百万_X")})
            ' Alt+F12 opens the defaults form on row 88 after a warning. Saving with Yes asks to
            ' confirm, stores 年_X 99 in that row and closes the form.
            Key(FM, SWF.Keys.Alt Or SWF.Keys.F12)
            Said("修改此参数一定要慎重!")
            Assert.Equal("88", Code())
            Type(FD, "年_X", "99")
            Yes()
            Click(FD, "Button1")
            Said("保存成功")
            Assert.Contains("当前配置参数已经修改,是否保存?", Messages)
            Assert.False(Forms(FD).Opened)
            Assert.Equal({99.0}, Db(Pconf, "内码", "88", "年_X"))
            ' Without the row 88 the restore sends the user to the defaults form, which adds it.
            Start(Basics(Layout("3"), {"delete from [贷记_pconf] where 内码 = ?", "88"}))
            Ribbon(Layouts)
            Click(FL, "Button2")
            Click(FM, "Button2")
            ' Two messages come in order: the missing parameter first, then the missing default
            ' last.
            Assert.StartsWith("未找到参数", Messages(0))
            Said("没有找到默认参数")
            Assert.True(Forms(FD).Opened)
            Assert.Equal(2, Tables(Pconf).Rows.Count)
        End Sub)
    End Sub

    <Fact>
    Public Sub EachVoucherFormOpensTheVouchersOwnLayout()
        Run(Sub()
            ' Voucher d2 uses 内码 5 and d1 uses 内码 7, which has no layout. The layout list starts
            ' on 3.
            Start(Basics(Layout("3"), Layout("5"), Voucher("d2", Date.Today, "甲公司", "建行", 10, "5"), Voucher("d1", Date.Today.AddDays(-1), "甲公司", "建行", 10, "7")))
            Ribbon(Layouts)
            Assert.Equal("3", Code())
            Click(FL, "Button4")
            Ribbon(DL)
            ' The edit form's layout button opens layout 5, the voucher's own, even though the
            ' list was on 3, and typing keeps it there. The save writes 123 into row 5.
            Click(DL, "Button6")
            Click(DM, "Button4")
            Assert.Equal("5", Code())
            Type(FM, "年_X", "123")
            Assert.Equal("5", Code())
            Click(FM, "Button1")
            Assert.Equal({123.0}, Db(Pconf, "内码", "5", "年_X"))
            Ribbon(Layouts)
            ' Moving the list back to 3 does not carry over; the layout button reached through the
            ' print form still opens 5.
            Tables(FL & "_table1").Position = 0
            Assert.Equal("3", Code())
            Click(FL, "Button4")
            Click(DM, "Button3")
            Click(DP, "Button2")
            Assert.Equal("5", Code())
            Click(FM, "Button3")
            Click(DP, "Button4")
            Click(DM, "Button5")
            ' A voucher whose bank has no layout: the add form opens on a new row.
            DoubleClick(DL, "Table1", 1)
            Click(DP, "Button2")
            Said("未找到对应行的打印参数")
            Assert.True(Forms(FA).Opened)
            Assert.Equal("", Code())
        End Sub)
    End Sub
End Class
