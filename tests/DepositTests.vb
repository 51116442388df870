' Jobs 19 to 22: deposit slips (进账单), entered, printed, listed, queried and their print layouts.
Imports SWF = System.Windows.Forms

''' <summary>
''' Drives the deposit-slip forms through ribbon clicks, typing and button presses, then checks the
''' slip rows, the stored database rows, the messages shown and the ink on the printed page.
''' DepositSteps supplies the seed rows shared by the four test classes. Base builds the own
''' accounts, bank, customer and printer setting and appends any extra rows. Saved builds a stored
''' slip and Layout builds a print layout copied from the 88 positions. Each test wraps its steps in
''' Run and seeds with Start before opening any form. It reads the collected Messages through Said,
''' clearing them first where only later messages are checked.
''' </summary>
Public MustInherit Class DepositSteps
    ''' <summary>
    ''' Table of slip print layouts, keyed by 内码; Layout, the layout tests and the lookups of the
    ''' current layout all read this one table.
    ''' </summary>
    Protected Const Pconf = "进账_pconf"

    ' Two own accounts (only 工商银行 is in 银行列表, as 序号 3), a customer, a printer.
    Protected Shared Function Base(ParamArray more As Object()()) As Object()()
        Return {Account, New Object() {"insert into [开户行] (开户行名, 单位名称, 银行账号, 所属行) values (?,?,?,?)", "农行东门支行", "本公司", "6228009", "农业银行"},
                Icbc, Customer, Setting("默认打印机", "P1")}.Concat(more).ToArray()
    End Function

    ' A saved slip dated some days ago, paid into the account of the bank.
    Protected Shared Function Saved(no As String, days As Integer, drawer As String, bank As String, amount As Double, code As String) As Object()
        ' Only the two seeded branch names map to an account number; any other bank, such as 建行 in
        ' the list tests, gives an empty 收款人_账号.
        Dim account = If(bank = "工行城中支行", "6222001", If(bank = "农行东门支行", "6228009", ""))
        ' 开票日期 is today minus days, so 30 gives a slip within a month and 31 one just outside it
        ' for the list's date counts; 票据种类, 张数 and 号码 are fixed, and the edit test relies on Z01
        ' surviving a discarded edit.
        Return {"insert into [进账单] (编号, 开票日期, 出票人_全称, 收款人_全称, 收款人_账号, 收款人_开户行, 金额, 内码, 票据种类, 票据张数, 票据号码) values (?,?,?,?,?,?,?,?,?,?,?)",
                no, Date.Today.AddDays(-days), drawer, "本公司", account, bank, amount, code, "转账支票", 1, "Z01"}
    End Function

    ' A layout for 内码 code with the positions of the default 88.
    Protected Shared Function Layout(code As String) As Object()
        ' The new row gets 内码 code but copies every position from the 88 row, so the print checks
        ' can use the 88 coordinates.
        Return LayoutRow(Pconf, "88", code)
    End Function

    Protected Shared Function Said() As String
        ' Joins the messages with " | " so a whole sequence of boxes is compared in one string;
        ' with no messages the result is empty, which the cleared-year check expects.
        Return String.Join(" | ", Messages)
    End Function

    Protected Shared Function Vals(r As Row, ParamArray cols() As String) As String
        ' Reads several columns of one row as one string, e.g. 154|158|190, so related layout
        ' positions are checked in a single assert.
        Return String.Join("|", cols.Select(Function(c) CStr(r(c))))
    End Function
End Class

' Job 19: enter and save a slip.
Public Class DepositEntryTests
    Inherits DepositSteps
    Const F = "进账单录入"

    <Fact>
    Public Sub EnterAndSaveASlipFromTheRibbon()
        Run(Sub()
            Start(Base())
            Ribbon("新增进账单")
            ' The ribbon button adds a slip and makes it current, so r is the row being entered.
            Dim r = Tables("进账单").Current
            Assert.Equal(Numbered("j", 1), r("编号"))
            ' 年 and 日 come from today, with 日 padded to two digits, e.g. day 5 shows 05.
            Assert.Equal(Date.Today.Year & "|" & Format(Date.Today.Day, "00"), Shows(F, "年", "日"))
            Enter(F, "出票人全称")
            Assert.Equal("甲公司", Offered(F, "出票人全称"))
            Pick(F, "出票人全称", "甲公司")
            ' Picking the customer fills the drawer's account and bank from that customer's row.
            Assert.Equal("8888|建行城东支行", Shows(F, "出票人账号", "出票人行名"))
            Type(F, "收款人账号", "6222001")
            ' Typing an own account number looks it up and fills the payee's holder and branch.
            Assert.Equal("本公司|工行城中支行", Shows(F, "收款人全称", "收款人行名"))
            ' 金额 stays hidden until TextBox7 is clicked, which is why the click comes before the
            ' typing.
            Assert.False(Ctl(F, "金额").Visible)
            Click(F, "TextBox7")
            Type(F, "金额", "12345.67")
            Assert.Equal("壹万贰仟叁佰肆拾伍元陆角柒分|￥12345.67", Shows(F, "TextBox7", "小写金额"))
            ' 1234567 fen has seven digits, so the eleven places read three empty ones, then ￥,
            ' then 1 to 7.
            Assert.Equal("|||￥|1|2|3|4|5|6|7", Digits(F))
            For Each b In {"票据种类", "票据张数", "票据号码"}
                Type(F, b, "2")
            Next
            Click(F, "Button2")
            Assert.Equal("当前单据保存成功", Said())
            ' An edit of the saved slip left with No is dropped, the slip kept.
            Type(F, "票据号码", "3")
            Click(F, "Button7")
            Ribbon("保存全部数据")
            ' The stored slip has 内码 3, the 序号 of 工商银行, and still 票据号码 2, so the edit to 3
            ' followed by No was not kept.
            Assert.Equal("3", Sql("select 内码 from {进账单} where 编号 = ? and 金额 = ? and 票据号码 = ?", Numbered("j", 1), 12345.67, "2"))
        End Sub)
    End Sub

    <Fact>
    Public Sub TheSaveChecksItsFieldsAndTheBank()
        Run(Sub()
            Start(Base())
            Ribbon("新增进账单")
            Dim r = Tables("进账单").Current
            ' A drawer who is not a known customer is refused with a message.
            Type(F, "出票人全称", "丙公司")
            Assert.StartsWith("您输入的客户名称在系统中不存在", Said())
            Pick(F, "出票人全称", "甲公司")
            Type(F, "收款人账号", "6222001")
            ' Cleared so that Said starts with the save that has no amount.
            Messages.Clear()
            Click(F, "Button2")
            Type(F, "金额", "999999999")
            Type(F, "金额", "-1")
            ' Empty, too large and negative amounts are each refused in turn, and none of them
            ' reaches the row.
            Assert.Equal("金额不能为空,请检查 | 支票金额过大请重新输入! | 金额不能为负数", Said())
            Assert.Null(r("金额"))
            Type(F, "金额", "100")
            Messages.Clear()
            ' This save asks about the empty 票据 fields; with no Yes given it stops there, so the
            ' row stays Added.
            Click(F, "Button2")
            Assert.Equal(DataRowState.Added, r.DataRow.RowState)
            ' Adding another slip is refused while the current one is unsaved.
            Click(F, "Button1")
            ' 6228009 belongs to 农业银行, which is not in 银行列表, so even after Yes to the 票据 question
            ' the save fails on the 内码 lookup and nothing is stored.
            Type(F, "收款人账号", "6228009")
            Yes()
            Click(F, "Button2")
            Assert.Equal("票据类型(张数/号码) 未输入是否继续? | 若想增加单据请先<保存按钮>或者<删除按钮>! | 票据类型(张数/号码) 未输入是否继续? | 取内码出错,请检查单位开户行信息是否正确!", Said())
            Assert.Equal(0L, Sql("select count(*) from {进账单}"))
            ' A cleared year box empties the date: the date boxes show nothing.
            Messages.Clear()
            Type(F, "年", "")
            Assert.Equal({"", ""}, {Said(), Shown(F, "日")})
        End Sub)
    End Sub

    <Fact>
    Public Sub LeavingUnsavedDropsTheSlipAndDeleteAsks()
        Run(Sub()
            Start(Base(Saved("j1", 3, "甲公司", "工行城中支行", 100, "3")))
            Ribbon("新增进账单")
            ' Leaving a fresh slip with Button7 asks to save; with no Yes the slip is dropped and
            ' only j1 remains.
            Click(F, "Button7")
            Assert.False(Forms(F).Opened)
            Assert.Equal(1, Tables("进账单").Rows.Count)
            Ribbon("进账单修改列表")
            ' Button5 of the list opens the entry form on a new Added slip.
            Click("进账单修改列表", "Button5")
            Assert.Equal(DataRowState.Added, Tables("进账单").Current.DataRow.RowState)
            Yes()
            Click(F, "Button3")
            ' The Yes-answered delete removed the new slip, leaving j1.
            Assert.Equal(1, Tables("进账单").Rows.Count)
            Yes()
            Click(F, "Button3")
            Click(F, "Button2")
            ' The first question comes from Button7 on the fresh slip; at the end, with no slip
            ' left, saving asks for 增加 first.
            Assert.Equal("当前单据已经修改过,是否保存当前单据? | 是否删除当前单据? | 是否删除当前单据? | 还未增加单据,请点击<增加>按钮", Said())
            Assert.Equal("", Shown(F, "年"))
        End Sub)
    End Sub
End Class

' Job 20: print a slip from its 进账_pconf layout.
Public Class DepositPrintTests
    Inherits DepositSteps

    <Fact>
    Public Sub PrintTheSavedSlipOnItsLayout()
        Run(Sub()
            Start(Base(Layout("3")))
            Ribbon("新增进账单")
            ' A slip that was never saved cannot be printed.
            Click("进账单录入", "Button4")
            Assert.Equal("请保存后再进行打印", Said())
            Pick("进账单录入", "出票人全称", "甲公司")
            Type("进账单录入", "收款人账号", "6222001")
            Type("进账单录入", "金额", "12345.67")
            ' Yes answers the question about the empty 票据 fields, so the save goes on.
            Yes()
            Click("进账单录入", "Button2")
            ' The print form is filled from the saved slip and adds 月, padded like 日.
            Click("进账单录入", "Button4")
            Const P = "进账单打印"
            Assert.Equal(Date.Today.Year & "|" & Format(Date.Today.Month, "00") & "|" & Format(Date.Today.Day, "00") & "|壹万贰仟叁佰肆拾伍元陆角柒分|￥12345.67",
                         Shows(P, "年", "月", "日", "金额大写", "金额"))
            Assert.Equal("|||￥|1|2|3|4|5|6|7", Digits(P))
            Messages.Clear()
            Click(P, "Button1")
            ' 12345.67 is over the 5000 limit, so printing warns about the watermark.
            Assert.Equal("软件未注册前,开票金额超过5000,背景将出现水印,请慎重打印以免浪费票据", Said())
            ' Layout 88: year at 95,12; drawer at 30,22; payee at 135,22; digits from 亿 at 163 every 5 mm on 48.
            Assert.True(Ink(95, 12, 8, 4) > 0 AndAlso Ink(30, 22, 10, 4) > 0 AndAlso Ink(135, 22, 10, 4) > 0)
            ' With places every 5 mm from 163 (亿 163, 千万 168, 百万 173, then 178 up to 分 at 213),
            ' the three empty places between 163 and 177 get no ink, and the loop checks ￥ at 178
            ' and the seven digits from 183 to 213.
            Assert.Equal(0, Ink(163, 48, 14))
            For x = 178 To 213 Step 5
                Assert.True(Ink(x, 48) > 0, "digit at " & x)
            Next
            Assert.True(Ink(105, 38, 20, 8) > 0, "watermark")
            Click(P, "Button2")
            Assert.False(Forms(P).Opened)
        End Sub)
    End Sub

    <Fact>
    Public Sub PrintFromTheListNeedsALayoutAndAPrinter()
        Run(Sub()
            ' j1 carries 内码 9, for which no layout exists, and j2 carries 内码 3 with 5000; the
            ' empty printer setting makes the first print stop.
            Start(Base(Layout("3"), Saved("j1", 1, "甲公司", "工行城中支行", 6000, "9"), Saved("j2", 2, "甲公司", "工行城中支行", 5000, "3"),
                       Setting("默认打印机", "")))
            Const L = "进账单修改列表"
            Ribbon(L)
            Tables(L & "_table1").Position = 0
            ' An unchanged LastFile after the click shows that no page was printed without a
            ' printer.
            Dim before = Foxtable.PrintDoc.LastFile
            Click(L, "Button7")
            Assert.Equal("未设置默认打印,请在稍后弹出的窗口中选择默认打印机", Said())
            Assert.True(Forms("系统设置").Opened)
            Assert.Equal(before, Foxtable.PrintDoc.LastFile)
            ' Setting the printer in the open settings table lets the next print go through.
            DataTables("系统设置").Find("列名 = '默认打印机'")("列值") = "P1"
            Click(L, "Button7")
            ' Row 0 prints on layout 3 without a watermark, so it is j2: 5000 is not over the
            ' limit; 208 is its 角 place.
            Assert.Equal(0, Ink(105, 38, 20, 8))
            Assert.True(Ink(208, 48) > 0)
            Dim page = Foxtable.PrintDoc.LastFile
            Messages.Clear()
            Tables(L & "_table1").Position = 1
            Click(L, "Button7")
            ' Row 1 is j1, whose 内码 9 has no layout, so nothing is printed and LastFile stays as
            ' before.
            Assert.Equal("当前单据未定义打印格式,请到格式定义处添加本行票据打印格式!", Said())
            Assert.Equal(page, Foxtable.PrintDoc.LastFile)
            DoubleClick(L, "Table1", 0)
            ' Double-clicking the row opens the print form; 5000 puts 5 in the 千 place.
            Assert.Equal("5", Shown("进账单打印", "金额_千"))
        End Sub)
    End Sub
End Class

' Job 21: list, edit, delete, query and export.
Public Class DepositListTests
    Inherits DepositSteps
    Const L = "进账单修改列表"

    <Fact>
    Public Sub TheListFiltersCountsSortsAndDeletes()
        Run(Sub()
            Start(Base(Saved("j1", 30, "甲公司", "工行城中支行", 100, "3"), Saved("j2", 31, "乙公司", "建行", 200, "3"),
                       Saved("j3", 180, "甲公司", "工行城中支行", 300, "3"), Saved("j4", 181, "甲公司", "工行城中支行", 400, "3")))
            Ribbon(L)
            Dim t = Tables(L & "_table1")
            ' From the seeded dates: 4 slips; 1 within a month, because j2 at 31 days is out; 3
            ' within half a year, because j4 at 181 days is out.
            Assert.Equal("总开具数:4张           近一个月开票:1张            近半年开票:3张          客户数量:1个", Shown(L, "Label4"))
            Dim counts As New List(Of Integer) From {t.Rows.Count}
            For Each b In {"RadioButton1", "RadioButton3", "RadioButton2", "RadioButton1", "Button1"}
                Click(L, b)
                counts.Add(t.Rows.Count)
            Next
            ' The list opens showing 1 row; RadioButton3 gives 3, RadioButton2 all 4, RadioButton1
            ' 1 again, and Button1 3.
            Assert.Equal({1, 3, 4, 1, 3, 3}, counts)
            Choose(L, "ComboBox1", "工行城中支行")
            ' Choosing the branch keeps only the 工行城中支行 slips among those shown.
            Assert.Equal({"j1", "j3"}, t.Rows.Select(Function(x) CStr(x("编号"))).OrderBy(Function(s) s))
            Click(L, "RadioButton3")
            Click(L, "Button2")
            Assert.Equal("j4", t.Rows(0)("编号"))
            Click(L, "Button3")
            Assert.Equal("j1", t.Rows(0)("编号"))
            Click(L, "Button4")
            ' After Button4 row 3 is j2, the 建行 slip that is checked and deleted below.
            Assert.Equal("建行", t.Rows(3)("收款人_开户行"))
            Click(L, "Button8")
            t.Rows(3).Checked = True
            Click(L, "Button8")
            ' Button8 first refuses with nothing checked, then asks; with no Yes given, all 4 rows
            ' stay.
            Assert.Equal(4, t.Rows.Count)
            Yes()
            Click(L, "Button8")
            Assert.Equal("您未选择行,请选择后再点击删除按钮 | 您确认要删除吗? | 您确认要删除吗?", Said())
            Assert.Equal({"j1", "j3", "j4"}, t.Rows.Select(Function(x) CStr(x("编号"))).OrderBy(Function(s) s))
            Click(L, "Button9")
            Assert.False(Forms(L).Opened)
        End Sub)
    End Sub

    <Fact>
    Public Sub EditASlipPickedInTheList()
        Run(Sub()
            Start(Base(Layout("3"), Saved("j1", 1, "乙公司", "农行东门支行", 100, ""), Saved("j2", 2, "甲公司", "工行城中支行", 200, "3")))
            Ribbon(L)
            Tables(L & "_table1").Position = 1
            Click(L, "Button6")
            Const E = "进账单修改"
            Dim r = Tables("进账单").Current
            ' Position 1 is j1; the edit form shows its drawer and the total 合计.
            Assert.Equal("j1|乙公司|￥100.00", r("编号") & "|" & Shown(E, "出票人全称") & "|" & Shown(E, "合计"))
            Assert.Equal("|||||￥|1|0|0|0", Digits(E))
            ' Button7 opens 客户列表, and the double-click fills the drawer into the edit form and
            ' closes the list.
            Click(E, "Button7")
            DoubleClick("客户列表", "Table1", 0)
            Assert.False(Forms("客户列表").Opened)
            Assert.Equal("甲公司|8888", Shows(E, "出票人全称", "出票人账号"))
            ' The first save fails on the 内码 lookup because the payee is still the 农业银行 account;
            ' after 工行城中支行 is picked, the second save stores 内码 3.
            Click(E, "Button1")
            Click(E, "Button8")
            DoubleClick("开户行列表", "Table1", 0)
            Assert.Equal("工行城中支行", Shown(E, "收款人行名"))
            Click(E, "Button1")
            Assert.Equal("取内码出错,请检查单位开户行信息是否正确! | 当前单据保存成功", Said())
            Assert.Equal("3", Sql("select 内码 from {进账单} where 编号 = ? and 出票人_全称 = ?", "j1", "甲公司"))
            ' Button4 opens the layout for the slip's 内码 3 and makes that row current.
            Click(E, "Button4")
            Assert.Equal("3", Tables(Pconf).Current("内码"))
            Click("进账格式修改", "Button4")
            Type(E, "票据号码", "Z99")
            Click(E, "Button6")
            ' Exit asks to save the edit to 票据号码; with no Yes the edit is dropped, Z01 stays and
            ' the form closes.
            Assert.EndsWith("当前单据已经修改过,是否保存当前单据?", Said())
            Assert.Equal("Z01", r("票据号码"))
            Assert.False(Forms(E).Opened)
            Click(L, "Button6")
            Yes()
            ' Deleting j1 with Yes leaves only j2.
            Click(E, "Button2")
            Assert.Equal(1, Tables("进账单").Rows.Count)
        End Sub)
    End Sub

    <Fact>
    Public Sub QueryAndExportToExcel()
        Run(Sub()
            Dim folder = Start(Base(Saved("j1", 5, "甲公司", "工行城中支行", 100, "3"), Saved("j2", 10, "甲公司", "工行城中支行", 300, "3"),
                                    Saved("j3", 40, "甲公司", "工行城中支行", 200, "3"), Saved("j4", 6, "乙公司", "建行", 200, "3")))
            Ribbon("进账单查询")
            Const Q = "进账单条件查询"
            ' Export needs a query result first.
            Click(Q, "Button3")
            Assert.Equal("请查询出结果后再执行导出操作!", Said())
            Click(Q, "Button1")
            ' The first query matches 3 of the 4 slips.
            Assert.Equal("满足条件的结果有:3笔", Shown(Q, "Label3"))
            Click(Q, "Button2")
            Click(Q, "Button4")
            DoubleClick("开户行列表", "Table1", 0)
            Assert.Equal("6222001", Shown(Q, "TextBox1"))
            Type(Q, "NumericComboBox1", "150")
            Type(Q, "ComboBox4", "甲公司")
            Click(Q, "Button1")
            ' With account 6222001, amount 150 and drawer 甲公司, j2 (300) and j3 (200) match; j1 at
            ' 100 and j4 of 乙公司 drop out.
            Assert.Equal("满足条件的结果有:2笔", Shown(Q, "Label3"))
            Click(Q, "Button3")
            ' The export goes under Reports in the project folder, and the result rows start at
            ' sheet row 3.
            Dim sheet = New Foxtable.XLS.Book(folder & "Reports" & IO.Path.DirectorySeparatorChar & "进账单查询.xls").Sheets(0)
            Assert.Equal({"j2", "j3"}, {CStr(sheet(3, 0).Value), CStr(sheet(4, 0).Value)}.OrderBy(Function(s) s))
            ' The written file is handed to a started process.
            Assert.Contains(Foxtable.Process.Started, Function(s) s.EndsWith("进账单查询.xls"))
            Assert.Equal("", Misplaced(folder & "Reports/进账单查询.xls", Q & "_table1"))
        End Sub)
    End Sub
End Class

' Job 22: print layouts.
Public Class DepositLayoutTests
    Inherits DepositSteps
    Const L = "进账格式列表", A = "进账格式添加", E = "进账格式修改", D = "进账格式默认"

    <Fact>
    Public Sub AddEditDefaultsAndDeleteALayout()
        Run(Sub()
            Start(Base())
            Ribbon("进账单打印格式")
            Dim t = Tables(L & "_table1")
            Click(L, "Button1")
            Yes()
            ' Yes lets Button1 of the add form restore the default positions, so 年_X shows 95 from
            ' the 88 row.
            Click(A, "Button1")
            Assert.Equal("95", Shown(A, "年_X"))
            Type(A, "ComboBox2", "工商银行")
            Type(A, "长度", "230")
            Type(A, "宽度", "95")
            Click(A, "Button2")
            Assert.EndsWith("保存成功", Said())
            ' The saved layout takes 内码 3, the 序号 of 工商银行, and a name built from the bank.
            Assert.Equal({"工商银行-进账单"}, Db(Pconf, "内码", "3", "格式名称"))
            Assert.Equal(1, t.Rows.Count)
            t.Position = 0
            Click(L, "Button2")
            Assert.Equal("95", Shown(E, "年_X"))
            Type(E, "年_X", "99")
            Yes()
            ' Yes to the save question on Button3 stores the edited 年_X.
            Click(E, "Button3")
            Assert.Equal({99.0}, Db(Pconf, "内码", "3", "年_X"))
            Click(L, "Button2")
            Messages.Clear()
            ' Alt+F12 warns, then opens the defaults form on the 88 row.
            Key(E, SWF.Keys.Alt Or SWF.Keys.F12)
            Assert.Equal("修改此参数一定要慎重!", Said())
            Assert.Equal("88", Tables(Pconf).Current("内码"))
            Type(D, "年_X", "90")
            Yes()
            Click(D, "Button1")
            ' Button1 with Yes brings the shown 年_X back to 95, undoing the typed 90.
            Assert.Equal("95", Shown(D, "年_X"))
            Type(D, "年_X", "91")
            Yes()
            Click(D, "Button2")
            Assert.Equal({91.0}, Db(Pconf, "内码", "88", "年_X"))
            ' Saving the defaults changes only the 88 row; layout 3 keeps its own 99.
            Assert.Equal({99.0}, Db(Pconf, "内码", "3", "年_X"))
            Click(E, "Button4")
            t.Position = 0
            Yes()
            Click(L, "Button3")
            ' Deleting the only layout with Yes empties the list.
            Assert.Equal(0, t.Rows.Count)
            Click(L, "Button4")
            Assert.False(Forms(L).Opened)
        End Sub)
    End Sub

    <Fact>
    Public Sub DigitSpacingAndTheCopyOfTheBaseline()
        Run(Sub()
            Start(Base(Layout("3")))
            Ribbon("进账单打印格式")
            Tables(L & "_table1").Position = 0
            Click(L, "Button2")
            Dim r = Tables(Pconf).Current
            Check(E, "CheckBox2", True)
            ' Turning on CheckBox2 asks for the gap, then sets each place to 亿位_X plus the gap
            ' times its index: with 150 and 4, 千万 is 154, 百万 158 and 分, the tenth after 亿, is 150
            ' + 10 × 4 = 190.
            Assert.Equal("请输入各金额位的间隔值一般为4或者5毫米", Said())
            Type(E, "TextBox1", "4")
            Type(E, "亿位_X", "150")
            Check(E, "CheckBox2", False)
            Check(E, "CheckBox2", True)
            Assert.Equal("154|158|190|190", Vals(r, "千万_X", "百万_X", "分位_X") & "|" & Shown(E, "分位_X"))
            ' Button1 here sets the positions to 0 both in the row and in the boxes.
            Click(E, "Button1")
            Assert.Equal("0|0|0", Vals(r, "千万_X", "分位_X") & "|" & Shown(E, "千万_X"))
            Type(E, "分位_Y", "50")
            ' CheckBox1 copies 分位_Y to the Y of every place; turning it off sets them back to 0.
            Check(E, "CheckBox1", True)
            Assert.Equal("50|50", Vals(r, "亿位_Y", "角位_Y"))
            Check(E, "CheckBox1", False)
            Assert.Equal("0|0", Vals(r, "亿位_Y", "角位_Y"))
            Type(E, "年_Y", "13")
            Type(E, "汇款人_Y", "23")
            ' 年_Y is copied to 月_Y and 日_Y, and 汇款人_Y to 收款人_全称_Y, as soon as each is typed.
            Assert.Equal("13|13|23", Vals(r, "月_Y", "日_Y", "收款人_全称_Y"))
            ' The same on the defaults form (its gap is TextBox1) and on the add form (TextBox3).
            Key(E, SWF.Keys.Alt Or SWF.Keys.F12)
            Dim m = Tables(Pconf).Current
            Type(D, "TextBox1", "6")
            Check(D, "CheckBox2", True)
            Type(D, "分位_Y", "40")
            Check(D, "CheckBox1", True)
            ' On the 88 row a gap of 6 gives 分位_X 223, so 亿位_X is 163: 163 + 10 × 6 = 223.
            Assert.Equal("88|223|40", Vals(m, "内码", "分位_X", "亿位_Y"))
            Yes()
            Click(D, "Button4")
            Assert.False(Forms(D).Opened)
            ' Closing with Yes leaves the stored 88 row at 213, which is 163 + 10 × 5, so the
            ' spacing change was not saved.
            Assert.Equal(213.0, DataTables(Pconf).Find("内码 = '88'")("分位_X"))
            Click(E, "Button4")
            Click(L, "Button1")
            Dim n = Tables(Pconf).Current
            Type(A, "亿位_X", "100")
            Type(A, "TextBox3", "5")
            Check(A, "CheckBox2", True)
            Type(A, "分位_Y", "30")
            Check(A, "CheckBox1", True)
            ' On the add form the gap box is TextBox3: 100 + 10 × 5 gives 分位_X 150, and CheckBox1
            ' copies 30 to 千万_Y.
            Assert.Equal("150|30", Vals(n, "分位_X", "千万_Y"))
        End Sub)
    End Sub

    <Fact>
    Public Sub LayoutSavesRefuseWhatIsMissingOrTaken()
        Run(Sub()
            Start(Base(Layout("3")))
            Ribbon("进账单打印格式")
            Click(L, "Button1")
            ' A save with no bank asks for one; with a bank but no positions, it names an empty Y
            ' position.
            Click(A, "Button2")
            Type(A, "ComboBox2", "工商银行")
            Click(A, "Button2")
            Yes()
            Click(A, "Button1")
            Type(A, "长度", "230")
            Type(A, "宽度", "95")
            ' Even with defaults filled, 内码 3 is refused because layout 3 already exists.
            Click(A, "Button2")
            Assert.Equal("请选择所属行名! | 收款人行名_Y不能为空,请检查 | 确认要恢复默认位置参数吗?,当前参数将会被清除? | 当前格式编号已经存在,不能重复添加,请修改!", Said())
            Yes()
            ' Button3 with Yes closes the add form without a new row, so the list keeps 1.
            Click(A, "Button3")
            Assert.False(Forms(A).Opened)
            Dim t = Tables(L & "_table1")
            Assert.Equal(1, t.Rows.Count)
            t.Position = t.FindRow("[内码] = '3'")
            Click(L, "Button2")
            Type(E, "年_X", "70")
            Messages.Clear()
            Click(E, "Button3")
            ' The changed 年_X makes Button3 ask; with no Yes the form stays open.
            Assert.Equal("当前配置参数已经修改,是否保存?", Said())
            Assert.True(Forms(E).Opened)
            Yes()
            Click(E, "Button4")
            Assert.False(Forms(E).Opened)
            Assert.Equal({95.0}, Db(Pconf, "内码", "3", "年_X"))
            ' Button4 with Yes closes without saving, so 年_X stays 95 both in the database and in
            ' the loaded table.
            Assert.Equal(95.0, DataTables(Pconf).Find("内码 = '3'")("年_X"))
        End Sub)
    End Sub

    ' No to the save of the defaults of each kind (and of the wire layout's edit form) keeps the form and saves nothing.
    <Fact>
    Public Sub NoToTheSaveOfTheDefaultsSavesNothing()
        Run(Sub()
            ' Split fields: ribbon button, list form, edit form, form under test, its save button,
            ' layout table and the column read back; a form under test other than the edit form is
            ' opened with Alt+F12.
            For Each k In {"进账单打印格式 进账格式列表 进账格式修改 进账格式默认 Button2 进账_pconf 年_X", "电汇单打印格式 电汇格式列表 电汇修改格式 电汇默认参数 Button2 电汇_pconf 年_X",
                           "贷记凭证打印格式 贷记格式列表 贷记格式修改 贷记默认参数 Button1 贷记_pconf 年_X", "支票打印格式 格式列表 修改打印参数 设置默认参数 Button2 支票_pconf 正_年_X",
                           "电汇单打印格式 电汇格式列表 电汇修改格式 电汇修改格式 Button1 电汇_pconf 年_X", "支票打印格式 格式列表 修改打印参数 修改打印参数 Button4 支票_pconf 正_年_X"}.Select(Function(s) s.Split(" "c))
                ' Start is called in every pass and seeds layout 3 for 进账, 电汇 and 贷记 and a cheque
                ' layout 302.
                Start(Layout("3"), LayoutRow("电汇_pconf", "88", "3"), LayoutRow("贷记_pconf", "88", "3"), Cheques.Layout("302", 0, 0))
                Ribbon(k(0))
                Click(k(1), "Button2")
                If k(3) <> k(2) Then Key(k(2), SWF.Keys.Alt Or SWF.Keys.F12)
                Dim code = Tables(k(5)).Current("内码")
                ' The stored value before the save, for comparison once the save is declined.
                Dim was = Db(k(5), "内码", code, k(6))
                Type(k(3), "年_X", "1")
                Click(k(3), k(4))
                Assert.True(Forms(k(3)).Opened, k(3))
                Assert.Equal(was, Db(k(5), "内码", code, k(6)))
                ' With no Yes, the save question is declined: the form stays open, still shows the
                ' typed 1, and the stored value is unchanged.
                Assert.Equal("1", Shown(k(3), "年_X"))
            Next
        End Sub)
    End Sub

    <Fact>
    Public Sub AnUnchangedLayoutSavedClosesWithoutASuccessMessage()
        Run(Sub()
            ' Same field order as above; only the first five fields are used, and no cheque forms
            ' are listed.
            For Each k In {"进账单打印格式 进账格式列表 进账格式修改 进账格式修改 Button3", "进账单打印格式 进账格式列表 进账格式修改 进账格式默认 Button2", "电汇单打印格式 电汇格式列表 电汇修改格式 电汇修改格式 Button1",
                           "电汇单打印格式 电汇格式列表 电汇修改格式 电汇默认参数 Button2", "贷记凭证打印格式 贷记格式列表 贷记格式修改 贷记默认参数 Button1"}.Select(Function(s) s.Split(" "c))
                Start(Layout("3"), LayoutRow("电汇_pconf", "88", "3"), LayoutRow("贷记_pconf", "88", "3"))
                Ribbon(k(0))
                Click(k(1), "Button2")
                If k(3) <> k(2) Then Key(k(2), SWF.Keys.Alt Or SWF.Keys.F12)
                Messages.Clear()
                Click(k(3), k(4))
                Assert.False(Forms(k(3)).Opened, k(3))
                ' An unchanged layout saved closes its form without any message.
                Assert.Empty(Messages)
            Next
        End Sub)
    End Sub

    ' 删除格式 deletes the layout picked in its list, whatever form is in front, and nothing when the list is empty.
    <Fact>
    Public Sub DeleteTakesTheListedLayoutOnly()
        Run(Sub()
            ' Only the 工商银行 row and a cheque layout are seeded, so the 进账 layout list has nothing
            ' in it.
            Start(Icbc, Cheques.Layout("302", 0, 0))
            Ribbon("支票打印格式")
            Click("格式列表", "Button5")
            Yes()
            Click("格式列表", "Button3")
            ' After the delete the cheque layout list has no 内码 left, and 银行列表 still holds its one
            ' row.
            Assert.Equal({"", "1"}, {Listed("格式列表_table1", "内码"), CStr(Tables("银行列表").Rows.Count)})
            Ribbon("进账单打印格式")
            Messages.Clear()
            Yes()
            Click(L, "Button3")
            Assert.Empty(Messages)
            ' No question is asked on the empty list, so the queued Yes is never used and is
            ' cleared.
            Answers.Clear()
        End Sub)
    End Sub
End Class
