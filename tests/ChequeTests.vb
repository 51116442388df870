' Jobs 10 to 14: cheques entered, printed, listed, queried, exported; number stock; print layouts.
Imports System.Drawing
Imports SWF = System.Windows.Forms

Friend Module Cheques
    ''' <summary>
    ''' Grid is the list form's grid table, named as the form plus "_table1", the same form-and-grid
    ''' pattern App.DoubleClick joins with "_".
    ''' </summary>
    Friend Const Entry = "票据录入", Edit = "票据修改", View = "票据打印", Lst = "支票修改列表", Grid = "支票修改列表_table1"
    Friend Const Qry = "zpcx_条件选择", Stock = "支票号码维护", Batch = "批量录入"
    Friend Const Fmt = "格式列表", AddF = "添加打印参数", ModF = "修改打印参数", DefF = "设置默认参数", Pconf = "支票_pconf"
    Friend Const Transfer = "转账支票", Cash = "现金支票"
    ''' <summary>
    ''' The text must match the message box word for word, since the print tests compare it whole
    ''' against what App.Answer records in Messages.
    ''' </summary>
    Friend Const Watermark = "软件未注册前,开票金额超过5000,背景将出现水印,请慎重打印以免浪费票据"
    ''' <summary>
    ''' A seed row of the number stock, added today. The account defaults to 6222001, the one
    ''' App.Account seeds, so numbers belong to Basics' bank unless another account is given.
    ''' </summary>
    Friend Function Number(no As String, kind As String, used As Boolean, Optional account As String = "6222001") As Object()
        Return {"insert into [支票号码] (开户行账号, 支票号码, 支票类型, 使用否, 添加时间) values (?,?,?,?,?)", account, no, kind, used, Date.Today}
    End Function

    ' Saved cheque n (编号 z261201-0n, number 90n) of 工行城中支行, dated some days ago.
    Friend Function Cheque(n As Integer, ago As Integer, payee As String, amount As Double, Optional code As String = "302", Optional voided As Boolean = False, Optional number As String = Nothing) As Object()
        ' 编号 is plain concatenation, so n is meant to be one digit: n = 1 gives "z261201-01",
        ' while n = 12 would give "z261201-012". Bank, account and 所属行 are fixed to App.Account's
        ' row. Payee fills both 收款人 and 收款人L. The number defaults to "90" & n, e.g. "901".
        Return {"insert into [支票] (编号, 开票日期, 类别, 付款行, 付款行账号, 所属行, 收款人, 收款人L, 金额, 用途, 内码, 作废, 支票号码) values (?,?,?,?,?,?,?,?,?,?,?,?,?)",
                "z261201-0" & n, Date.Today.AddDays(-ago), Transfer, "工行城中支行", "6222001", "工商银行", payee, payee, amount, "货款", code, voided, If(number, "90" & n)}
    End Function

    ' A layout of a 内码: the default row's positions moved by the offsets.
    Friend Function Layout(code As String, left As Double, top As Double) As Object()
        ' Copies the 8888 row of 支票_pconf under the given code. So that row must exist when this
        ' seed runs; seeds run in order, which the last layout test relies on when it deletes 8888
        ' only after copying it.
        Return LayoutRow(Pconf, "8888", code, "格式名称", "工商银行-转账支票", "偏移_左", left, "偏移_上", top)
    End Function

    ' The stub payee typed into the input box of 修改存根收款人.
    Friend Sub Stub(payee As String)
        ' NextInput has to be set before the click, because App's timer answers the input box from
        ' whatever NextInput holds when the box appears. An empty string is typed and answered OK;
        ' only Nothing cancels.
        NextInput = payee
        Click(Entry, "Button4")
    End Sub

    Friend Function Used(no As String) As Object
        ' Goes through App.Sql to the data as saved, so unsaved edits in the program's tables are
        ' not seen here.
        Return Sql("select 使用否 from {支票号码} where 支票号码 = ?", no)
    End Function

    Friend Sub Tick(table As String, col As String, value As String)
        ' Sets the tick directly, without the mouse events App.ClickRow raises. First throws when
        ' no row's column equals the value, so a missing row fails the test at this call.
        Tables(table).Rows.First(Function(r) CStr(r(col)) = value).Checked = True
    End Sub

    ' The list on every cheque, with cheque n current.
    Friend Sub OpenInList(n As Integer)
        ' The ribbon is used only while the list is closed, so later calls reuse the open form.
        ' RadioButton3 is the option that also lists the old cheques: in
        ' ListIsFilteredCountedSortedAndVoided it adds 乙 (100 days) and 丁 (300 days).
        If Not Forms(Lst).Opened Then Ribbon(Lst)
        Check(Lst, "RadioButton3", True)
        ' The row is found by 编号 built as Cheque builds it, so n must be the n of a seeded cheque.
        Tables(Grid).Position = Tables(Grid).Rows.ToList().FindIndex(Function(r) r("编号") = "z261201-0" & n)
        Pump()
    End Sub
End Module

' Job 10: a cheque entered and saved.
Public Class ChequeEntryTests
    ''' <summary>
    ''' Of the three numbers, only 10001 is an unused transfer number, so the number box offers just
    ''' "10001": 10002 is a cash number and 10003 is used. Saving then marks 10001 used and stores
    ''' the payee as its 开具单位.
    ''' </summary>
    <Fact> Public Sub NewChequeIsFilledFromItsAccountAndSaved()
        Run(Sub()
            Start(Basics(Number("10001", Transfer, False), Number("10002", Cash, False), Number("10003", Transfer, True)))
            Ribbon("新增支票")
            Dim r = Tables("支票").Current
            ' Numbered gives "z", today as yyMMdd, then "-01" for the day's first slip.
            Assert.Equal({Date.Today, Numbered("z", 1)}, {r("开票日期"), r("编号")})
            Choose(Entry, "ComboBox1", "工行城中支行")
            Assert.Equal({"工行城中支行", "工商银行", "工商银行"}, {r("付款行"), r("所属行"), Shown(Entry, "Label11")})
            Pick(Entry, "ComboBox4", Transfer)
            Enter(Entry, "ComboBox5")
            Assert.Equal("10001", Offered(Entry, "ComboBox5"))
            Pick(Entry, "ComboBox5", "10001")
            Choose(Entry, "ComboBox3", "甲公司")
            Type(Entry, "TextBox3", "1234567.89")
            ' Eleven digit boxes from 亿 to 分: for 1234567.89, 亿 is empty, 千万 holds ￥ just above
            ' the top digit, 百万 holds 1, and so on down to 9 in 分.
            Assert.Equal({"壹佰贰拾叁万肆仟伍佰陆拾柒元捌角玖分", "|￥|1|2|3|4|5|6|7|8|9"}, {Shown(Entry, "TextBox7"), Digits(Entry)})
            Choose(Entry, "ComboBox2", "货款")
            Stub("财务部")
            Assert.Equal("财务部", Shown(Entry, "Label3"))
            Click(Entry, "Button2")
            ' A transfer cheque is saved with 内码 302, while the cash cheque in
            ' SaveStopsAtTheFirstEmptyField gets 301.
            Assert.Equal({"302", 1234567.89, "财务部"}, Db("支票", "支票号码", "10001", "内码", "金额", "收款人L"))
            Assert.Equal({True, "甲公司"}, Db("支票号码", "支票号码", "10001", "使用否", "开具单位"))
            ' An edit of the saved cheque left with No is dropped, the cheque kept.
            Type(Entry, "TextBox3", "1")
            Click(Entry, "Button9")
            Ribbon("保存全部数据")
            ' Read after saving everything, so the typed 1 would show here if leaving had kept it.
            Assert.Equal(1234567.89, Db("支票", "支票号码", "10001", "金额")(0))
        End Sub)
    End Sub

    <Fact> Public Sub SaveStopsAtTheFirstEmptyField()
        Run(Sub()
            Start(Basics(Number("10001", Cash, False)))
            Ribbon("新增支票")
            ' Each empty field stops the save with its message, the blanked stub payee too.
            For Each s In {("请选择支票类别,请输入", "ComboBox4", Cash), ("收款单位不能为空,请输入", "ComboBox3", "甲公司"), ("请选择付款行名称", "ComboBox1", "工行城中支行"),
                           ("请输入金额,请输入", "TextBox3", "80"), ("请选择用途", "ComboBox2", "货款"), ("请录入支票号码", "ComboBox5", "10001")}
                ' The tuples follow the order in which the save checks its fields: each click must
                ' stop at the next still-empty field. Typing its value afterwards lets the
                ' following click reach the next check.
                Click(Entry, "Button2")
                Assert.Equal(s.Item1, Last())
                Type(Entry, s.Item2, s.Item3)
            Next
            ' "" is not Nothing, so the input box is answered OK with an empty payee rather than
            ' cancelled.
            Stub("")
            Click(Entry, "Button2")
            Assert.StartsWith("存根处收款人不能为空", Last())
            Stub("甲公司")
            ' Still no row after every refused save; the count is compared as a Long, the type the
            ' count comes back as.
            Assert.Equal(0L, Sql("select count(*) from {支票}"))
            Click(Entry, "Button2")
            Assert.Equal({"301"}, Db("支票", "支票号码", "10001", "内码"))
        End Sub)
    End Sub

    <Fact> Public Sub NumberPayeeAmountAndLeavingAreChecked()
        Run(Sub()
            Start(Basics(Number("10001", Transfer, False)))
            Ribbon("新增支票")
            Dim r = Tables("支票").Current
            Enter(Entry, "ComboBox5")
            ' Entering the number box before a type and bank are chosen gives this notice.
            Assert.Equal("请选择支票类型和出票行后,再选择票据号码", Last())
            Pick(Entry, "ComboBox4", Transfer)
            Type(Entry, "ComboBox1", "工行城中支行")
            ' A number not in stock: No leaves it unmarked, Yes marks it temporary.
            Type(Entry, "ComboBox5", "77777")
            Assert.StartsWith("您输入的支票号码在系统中不存在", Last())
            Assert.Equal(False, Ctl(Entry, "CheckBox2").Value)
            ' Queued just before the next box appears, so the Yes goes to the question for 77778
            ' and not to an earlier one.
            Yes()
            Type(Entry, "ComboBox5", "77778")
            Assert.Equal(True, Ctl(Entry, "CheckBox2").Value)
            ' A payee not among the customers: Yes marks it a person.
            Yes()
            Type(Entry, "ComboBox3", "张三")
            Assert.StartsWith("您输入的客户名称在系统中不存在", Last())
            Assert.Equal(True, Ctl(Entry, "CheckBox1").Value)
            ' Amounts from 999999999 up and below 0 are refused and not kept.
            Type(Entry, "TextBox3", "999999999")
            Assert.Equal("支票金额过大请重新输入!", Last())
            Type(Entry, "TextBox3", "-5")
            Assert.Equal("金额不能为负数", Last())
            Assert.Null(r("金额"))
            ' Unsaved: no new cheque; leaving asks, No drops the cheque.
            Click(Entry, "Button1")
            Assert.Equal("请先保存后再点增加按钮!", Last())
            ' This Yes answers the leave question and leads to the save reminder, not to closing.
            ' The second Button9 gets the default No, which closes the form and drops the unsaved
            ' cheque.
            Yes()
            Click(Entry, "Button9")
            Assert.Equal("请点击保存按钮保存", Last())
            Click(Entry, "Button9")
            Assert.False(Forms(Entry).Opened)
            Assert.Equal(0, Tables("支票").Rows.Count)
        End Sub)
    End Sub
End Class

' Job 11: the print view and the printed page.
Public Class ChequePrintTests
    <Fact> Public Sub SavedChequePrintsFromItsLayoutRow()
        Run(Sub()
            ' The update runs after the Cheque seed and sets the date of every cheque, here only
            ' cheque 1. With 显示零 the month 10 and day 20 show as 零壹拾 and 零贰拾; the 副 boxes show
            ' plain numbers.
            Start(Basics(Setting("默认打印机", "票据打印机"), Setting("显示零", "是"), Layout("302", 5, 40), Cheque(1, 0, "甲公司", 1234567.89), {"update [支票] set 开票日期 = ?", New Date(2026, 10, 20)}))
            OpenInList(1)
            Click(Lst, "Button5")
            Click(Edit, "Button2")
            Assert.Equal("贰零贰陆|零壹拾|零贰拾|2026|10|20", Shows(View, "年", "月", "日", "年副", "月副", "日副"))
            Assert.Equal({"壹佰贰拾叁万肆仟伍佰陆拾柒元捌角玖分", "|￥|1|2|3|4|5|6|7|8|9"}, {Shown(View, "金额大写"), Digits(View)})
            Click(View, "Button1")
            Dim page = Foxtable.PrintDoc.LastFile
            Using b As New Bitmap(page)
                ' At 10 pixels a millimetre this is a 230 by 80 mm page, the 长度 and 宽度 that
                ' NewLayoutIsAddedFromTheList types.
                Assert.Equal({2300, 800}, {b.Width, b.Height})
            End Using
            ' The digits (X 164 to 214, Y 26 in the default row) moved 5 right, 40 down.
            Assert.True(Ink(170, 67, 55, 4, 128) > 80)
            Assert.Equal(0, Ink(160, 25, 70, 6, 128))
            ' Over 5000, the only message is the watermark warning.
            Assert.Equal({Watermark}, Messages)
            Click(View, "Button2")
            ' A second print writes a new page file, so LastFile changes.
            Assert.NotEqual(page, Foxtable.PrintDoc.LastFile)
            ' With 显示零 = 是, January the 5th takes a leading 零 in month and day.
            Tables("支票").Current("开票日期") = New Date(2026, 1, 5)
            Assert.Equal("零壹|零伍", Shows(View, "月", "日"))
        End Sub)
    End Sub

    <Fact> Public Sub PrintingRefusesOrWarns()
        Run(Sub()
            ' There is no default printer setting. The amounts sit on either side of the watermark
            ' limit: exactly 5000 and 5000.5. Cheque 3 has 内码 999, for which no layout is seeded.
            Start(Basics(Layout("302", 0, 0), Cheque(1, 0, "甲公司", 5000),
                    Cheque(2, 0, "乙公司", 5000.5), Cheque(3, 0, "丙公司", 10, "999")))
            ' No default printer: the settings open, nothing is printed; with one, 5000 has no watermark.
            OpenInList(1)
            Click(Lst, "Button5")
            Click(Edit, "Button2")
            Dim before = Foxtable.PrintDoc.LastFile
            Click(View, "Button2")
            Assert.Equal("未设置默认打印,请在稍后弹出的窗口中选择默认打印机", Last())
            Assert.True(Forms("系统设置").Opened)
            ' LastFile unchanged proves no page was written.
            Assert.Equal(before, Foxtable.PrintDoc.LastFile)
            Forms("系统设置").Close()
            ' The printer is set in the program's loaded settings table, not in the saved data.
            DataTables("系统设置").Find("列名 = '默认打印机'")("列值") = "P1"
            ' Cleared so that Assert.Empty sees only what this print shows: exactly 5000 gives no
            ' watermark.
            Messages.Clear()
            Click(View, "Button1")
            Assert.Empty(Messages)
            Assert.NotEqual(before, Foxtable.PrintDoc.LastFile)
            OpenInList(2)
            ' The view is not reopened; the test relies on its printing the cheque the list now
            ' makes current.
            Click(View, "Button1")
            Assert.Equal(Watermark, Last())
            ' No layout of the cheque's 内码: no page; 打印格式 offers a new layout.
            OpenInList(3)
            before = Foxtable.PrintDoc.LastFile
            Click(View, "Button1")
            Assert.StartsWith("当前单据未定义打印格式", Last())
            Assert.Equal(before, Foxtable.PrintDoc.LastFile)
            Click(View, "Button3")
            Assert.StartsWith("未找到对应格式", Last())
            ' The layout form opens on a new 支票_pconf row whose 内码 is still empty.
            Assert.True(Forms(AddF).Opened AndAlso Tables(Pconf).Current.IsNull("内码"))
            ' An unsaved cheque is not printed.
            Ribbon("新增支票")
            Click(Entry, "Button3")
            Assert.Equal("请保存单据后再执行打印操作", Last())
        End Sub)
    End Sub
End Class

' Job 12: the list, editing, voiding and deleting; the query and its export.
Public Class ChequeListTests
    Private Shared Function ListSeeds(ParamArray more As Object()()) As Object()()
        ' The cheques are 10, 100, 5, 300 and 3 days old, with 丙 voided. 戊's bank is changed after
        ' insertion, so the bank filter below drops 戊.
        Return Basics(Cheque(1, 10, "甲", 100.5), Cheque(2, 100, "乙", 2000), Cheque(3, 5, "丙", 150, voided:=True), Cheque(4, 300, "丁", 120),
                      Cheque(5, 3, "戊", 90), New Object() {"update [支票] set 付款行 = ? where 收款人 = ?", "建行东区支行", "戊"}).Concat(more).ToArray()
    End Function

    <Fact> Public Sub ListIsFilteredCountedSortedAndVoided()
        Run(Sub()
            Start(ListSeeds())
            Ribbon(Lst)
            ' By default only 戊 and 甲 are listed: 丙 is voided and 乙 and 丁 are older. The counts
            ' give 5 in all, 1 voided, 3 in the last month (甲, 丙 and 戊, the voided one included)
            ' and 1 customer, the one Basics seeds.
            Assert.Equal("戊,甲", Listed(Grid, "收款人"))
            Assert.Equal({"总开具数:5张", "作废张数:1张", "近一个月开票:3张", "客户数量:1个"}, Shown(Lst, "Label4").Split({" "c}, StringSplitOptions.RemoveEmptyEntries))
            For Each c In {("RadioButton1", "戊,乙,甲"), ("RadioButton2", "戊,甲"), ("RadioButton3", "戊,丁,乙,甲")}
                Check(Lst, c.Item1, True)
                ' Without sorting, the list runs by 编号 downward (5, 4, 2, 1); Button2 below sorts
                ' oldest first.
                Assert.Equal(c.Item2, Listed(Grid, "收款人"))
            Next
            Click(Lst, "Button2")
            Assert.Equal("丁,乙,甲,戊", Listed(Grid, "收款人"))
            Choose(Lst, "ComboBox1", "工行城中支行")
            Assert.Equal("丁,乙,甲", Listed(Grid, "收款人"))
            Check(Lst, "RadioButton1", True)
            Click(Lst, "Button1")
            ' Button1 empties the bank box and lists again under RadioButton1, still oldest first.
            Assert.Equal({"", "乙,甲,戊"}, {Shown(Lst, "ComboBox1"), Listed(Grid, "收款人")})
            ' Voided cheques are listed when the setting says so; checked ones are voided or restored.
            Start(ListSeeds(Setting("显示作废单据", "是")))
            Ribbon(Lst)
            Assert.Equal("戊,丙,甲", Listed(Grid, "收款人"))
            Dim rows = Tables(Grid).Rows
            Click(Lst, "Button7")
            Assert.Equal("请选择要作废的票据行", Last())
            rows(2).Checked = True
            ' Only 甲 (row 2) is checked and no answer is queued, so No keeps it unvoided.
            Click(Lst, "Button7")
            Assert.Equal(False, rows(2)("作废"))
            rows(1).Checked = True
            ' Yes to restoring 丙, OK to its notice, yes to voiding 甲.
            Yes()
            Yes()
            ' Three answers, taken in the order the boxes appear.
            Yes()
            Click(Lst, "Button7")
            Assert.Contains("票据已经修改为正常状态!", Messages)
            Ribbon("保存全部数据")
            Assert.Equal({True, Date.Today}, Db("支票", "收款人", "甲", "作废", "作废日期"))
            ' A restored cheque's 作废日期 is emptied, and a voided one's is set to today.
            Assert.Equal({False, Nothing}, Db("支票", "收款人", "丙", "作废", "作废日期"))
        End Sub)
    End Sub

    <Fact> Public Sub EditedChequeIsSavedAndDeletedWithItsNumber()
        Run(Sub()
            ' Cheque 1 uses 10001 and cheque 2 uses 10003, both marked used; 10002 is the free
            ' number the edit moves cheque 1 to.
            Start(Basics(Number("10001", Transfer, True), Number("10002", Transfer, False), Number("10003", Transfer, True),
                    Cheque(1, 0, "甲公司", 100, number:="10001"), Cheque(2, 0, "甲公司", 300, number:="10003")))
            OpenInList(1)
            Click(Lst, "Button5")
            Click(Edit, "TextBox7")
            Type(Edit, "TextBox3", "200")
            Assert.Equal("贰佰元整", Shown(Edit, "TextBox7"))
            Choose(Edit, "ComboBox5", "10002")
            Click(Edit, "Button1")
            Assert.Equal({200.0, "10002"}, Db("支票", "支票号码", "10002", "金额", "支票号码"))
            ' Changing the number marks the new one used and returns the old one, 10001, to stock.
            Assert.Equal({True, False}, {Used("10002"), Used("10001")})
            ' From the list a checked cheque goes, its number stays used.
            Click(Lst, "Button8")
            Assert.StartsWith("您未选择行", Last())
            Tick(Grid, "支票号码", "10003")
            Yes()
            Click(Lst, "Button8")
            Ribbon("保存全部数据")
            Assert.Equal({1L, True}, {Sql("select count(*) from {支票}"), Used("10003")})
            ' The edit form's delete returns the number to stock.
            Yes()
            Click(Edit, "Button3")
            ' The edit form is still open on cheque 1, now on 10002. No save-all is needed: the
            ' counts read from the saved data already show the delete, and 10002 is free again.
            Assert.Equal({0L, False}, {Sql("select count(*) from {支票}"), Used("10002")})
        End Sub)
    End Sub

    <Fact> Public Sub QueryByConditionsIsExported()
        Run(Sub()
            Dim folder = Start(Basics(Cheque(1, 10, "甲公司", 100.5), Cheque(2, 5, "乙公司", 2000),
                                 Cheque(3, 3, "甲公司", 150, voided:=True), Cheque(4, 60, "甲公司", 120)))
            Ribbon("支票查询")
            Click(Qry, "Button3")
            Assert.Equal("请查询出结果后再执行导出操作!", Last())
            Type(Qry, "TextBox1", "6222001")
            Type(Qry, "NumericComboBox1", "100")
            Type(Qry, "NumericComboBox2", "1000")
            Pick(Qry, "ComboBox1", Transfer)
            Choose(Qry, "ComboBox4", "甲公司")
            Click(Qry, "Button1")
            ' Only cheque 1 meets every condition, as the export's first data row shows. Cheque 3
            ' is voided, and cheque 4 is dropped although its amount and payee match.
            Assert.Equal("满足条件的结果有:1笔", Shown(Qry, "Label10"))
            Click(Qry, "Button3")
            ' Start returns the folder with a trailing separator, so plain concatenation gives the
            ' path.
            Dim report = folder & "Reports\支票查询.xls"
            Assert.Equal(report, Foxtable.Process.Started.Last())
            ' Row index 3 is the first data row, under the headers that Misplaced reads from row
            ' index 2.
            Assert.Equal("z261201-01", New Foxtable.XLS.Book(report).Sheets(0)(3, 0).Value)
            Assert.Equal("", Misplaced(report, "zpcx_条件选择_table1"))
            ' Voided cheques when asked for; the reset empties the conditions.
            Check(Qry, "CheckBox1", True)
            Click(Qry, "Button1")
            Assert.Equal("满足条件的结果有:2笔", Shown(Qry, "Label10"))
            Click(Qry, "Button2")
            Click(Qry, "Button1")
            Assert.Equal("满足条件的结果有:4笔", Shown(Qry, "Label10"))
        End Sub)
    End Sub
End Class

' Job 13: the cheque-number stock.
Public Class ChequeNumberTests
    Private Shared Function Numbers() As String
        ' Sorted as text, so the result does not depend on the grid's order, and "0098" comes
        ' before "10001".
        Return String.Join(",", Tables("支票号码维护_table1").Rows.Select(Function(r) CStr(r("支票号码"))).OrderBy(Function(s) s))
    End Function

    <Fact> Public Sub StockIsAddedShownSearchedDeletedAndCleared()
        Run(Sub()
            ' 30001 belongs to account 7000, for which no bank row is seeded. The label counts all
            ' three numbers, with 10002 the one used.
            Start(Basics(Number("10001", Transfer, False), Number("10002", Transfer, True), Number("30001", Transfer, False, "7000")))
            Ribbon(Stock)
            Assert.Equal("统计信息:总共:3张,其中未使用: 2 张;已使用: 1 张", Shown(Stock, "Label6"))
            Click(Stock, "Button3")
            Click(Batch, "Button1")
            Assert.Equal("所属行不能为空,请检查", Last())
            Choose(Batch, "ComboBox3", "工商银行")
            Choose(Batch, "ComboBox1", "6222001")
            Pick(Batch, "ComboBox2", Cash)
            Type(Batch, "TextBox1", "0098")
            ' The range keeps the four-digit width: 0098, 0099, 0100, 0101 and 0102, five numbers.
            Type(Batch, "TextBox2", "0102")
            Click(Batch, "Button1")
            Assert.False(Forms(Batch).Opened)
            Click(Stock, "Button6")
            Assert.Equal(5L, Sql("select count(*) from {支票号码} where 所属行 = ? and 支票类型 = ? and 使用否 = 0", "工商银行", Cash))
            Check(Stock, "CheckBox1", True)
            ' The seven unused numbers; the used 10002 is not listed.
            Assert.Equal("0098,0099,0100,0101,0102,10001,30001", Numbers())
            Pick(Stock, "ComboBox1", Transfer)
            Choose(Stock, "ComboBox2", "6222001")
            Click(Stock, "Button1")
            ' A transfer number of 6222001 leaves only 10001: 10002 is used and 30001 is on
            ' another account.
            Assert.Equal("10001", Numbers())
            Click(Stock, "Button2")
            Click(Stock, "Button4")
            Assert.Equal("请选择要删除的行", Last())
            Tick("支票号码维护_table1", "支票号码", "30001")
            Yes()
            Click(Stock, "Button4")
            Yes()
            Click(Stock, "Button5")
            Assert.Equal("0098,0099,0100,0101,0102,10001", Numbers())
            Click(Stock, "Button8")
            Assert.Equal("请点击保存按钮保存", Last())
            Click(Stock, "Button6")
            ' Eight rows (three seeded, five added) less two gives six saved. The six listed
            ' numbers are what remain, so neither 30001 nor the used 10002 is saved.
            Assert.Equal(6L, Sql("select count(*) from {支票号码}"))
        End Sub)
    End Sub
End Class

' Job 14: the print layouts of 支票_pconf.
Public Class ChequeLayoutTests
    <Fact> Public Sub NewLayoutIsAddedFromTheList()
        Run(Sub()
            Start(Basics(Layout("302", 0, 0)))
            Ribbon("支票打印格式")
            Assert.Equal("302", Listed("格式列表_table1", "内码"))
            Click(Fmt, "Button1")
            ' Saving a new layout first asks for bank and type, then refuses 302, which the seeded
            ' layout already has.
            Click(AddF, "Button4")
            Assert.Equal("请选择开户行和票据类型", Last())
            Pick(AddF, "ComboBox1", Transfer)
            Type(AddF, "ComboBox2", "工商银行")
            Click(AddF, "Button4")
            Assert.Equal("当前格式编号已经存在,不能重复添加,请修改!", Last())
            Pick(AddF, "ComboBox1", Cash)
            Yes()
            Click(AddF, "Button1")
            Click(AddF, "Button4")
            Assert.Equal("长度不能为空,请检查", Last())
            Type(AddF, "长度", "230")
            Type(AddF, "宽度", "80")
            Click(AddF, "Button4")
            ' A cash layout is saved as 301. Its 分位_X of 214 is the right end of the default
            ' digits, 164 to 214, that the print test uses.
            Assert.Equal({"工商银行-现金支票", 82.0, 214.0}, Db(Pconf, "内码", "301", "格式名称", "正_年_X", "分位_X"))
            Yes()
            Click(AddF, "Button5")
            Assert.False(Forms(AddF).Opened)
            Assert.Equal("301,302", Listed("格式列表_table1", "内码"))
        End Sub)
    End Sub

    <Fact> Public Sub LayoutIsEditedRestoredFromTheDefaultsAndDeleted()
        Run(Sub()
            ' No Basics rows are needed: only the layout table is used.
            Start(Layout("302", 0, 0))
            Ribbon("支票打印格式")
            Click(Fmt, "Button2")
            Type(ModF, "TextBox1", "4")
            Check(ModF, "CheckBox2", True)
            Type(ModF, "分位_Y", "30")
            Check(ModF, "CheckBox1", True)
            ' 亿位_Y follows the 30 typed into 分位_Y once CheckBox1 is checked.
            Assert.Equal({"168", "30"}, {Shown(ModF, "千万_X"), Shown(ModF, "亿位_Y")})
            Click(ModF, "Button3")
            Type("整体偏移", "偏移_左", "2")
            Type("整体偏移", "偏移_上", "3")
            Click("整体偏移", "Button1")
            Yes()
            Click(ModF, "Button4")
            Assert.False(Forms(ModF).Opened)
            ' Saved by the Yes before Button4, and the form then closes.
            Assert.Equal({168.0, 2.0, 3.0}, Db(Pconf, "内码", "302", "千万_X", "偏移_左", "偏移_上"))
            ' Alt+F12 edits the defaults row 8888; restore copies it; a field emptied; left unsaved.
            Click(Fmt, "Button2")
            Key(ModF, SWF.Keys.Alt Or SWF.Keys.F12)
            ' Alt+F12 switches the layout form to the defaults row 8888, with a warning.
            Assert.Equal({"修改此参数一定要慎重!", "8888"}, {Last(), Tables(Pconf).Current("内码")})
            Type(DefF, "千万_X", "170")
            Yes()
            Click(DefF, "Button2")
            Assert.Equal({170.0}, Db(Pconf, "内码", "8888", "千万_X"))
            Click(ModF, "Button5")
            Click(Fmt, "Button2")
            Assert.Equal("168", Shown(ModF, "千万_X"))
            Yes()
            Click(ModF, "Button2")
            ' Restoring copies the 170 just saved into 8888, not the 168 this layout had.
            Assert.Equal("170", Shown(ModF, "千万_X"))
            Type(ModF, "长度", "")
            Click(ModF, "Button4")
            Assert.Equal("长度不能为空,请检查", Last())
            Yes()
            Click(ModF, "Button5")
            ' The emptied 长度 and the restored 170 were left unsaved, so the saved row keeps 168.
            Assert.Equal({168.0}, Db(Pconf, "内码", "302", "千万_X"))
            Yes()
            Click(Fmt, "Button3")
            Assert.Equal("", Listed("格式列表_table1", "内码"))
            Ribbon("保存全部数据")
            ' The format list shows no row, yet the loaded table still holds 8888, the only row
            ' left after 302 is deleted.
            Assert.Equal("8888", String.Join(",", DataTables(Pconf).DataRows.Select(Function(r) r("内码"))))
            ' With no defaults row: restore finds nothing, Alt+F12 adds a row.
            Start(Layout("302", 0, 0), {"delete from [支票_pconf] where 内码 = ?", "8888"})
            Ribbon("支票打印格式")
            Click(Fmt, "Button2")
            Yes()
            Click(ModF, "Button2")
            Assert.Equal("没有找到默认数据,请确认", Last())
            Key(ModF, SWF.Keys.Alt Or SWF.Keys.F12)
            Assert.StartsWith("没有找到默认参数", Last())
            Assert.True(Tables(Pconf).Current.IsNull("内码"))
        End Sub)
    End Sub
End Class
