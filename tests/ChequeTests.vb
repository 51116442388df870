' Jobs 10 to 14: cheques entered, printed, listed, queried and exported; cheque-number stock;
' print layouts.
Imports System.Drawing
Imports SWF = System.Windows.Forms

Friend Module Cheques
    Friend ReadOnly Account As Object() = {"insert into [开户行] (开户行名, 单位名称, 银行账号, 所属行) values (?,?,?,?)", "工行城中支行", "本公司", "6222001", "工商银行"}
    Friend ReadOnly Bank As Object() = {"insert into [银行列表] (序号, 行名) values (?,?)", 3, "工商银行"}
    Friend ReadOnly Customer As Object() = {"insert into [客户资料] (单位名称) values (?)", "甲公司"}
    Friend ReadOnly Purpose As Object() = {"insert into [用途] (用途) values (?)", "货款"}
    Friend ReadOnly Printer As Object() = Setting("默认打印机", "票据打印机")

    Friend Function Number(no As String, kind As String, used As Boolean) As Object()
        Return {"insert into [支票号码] (开户行账号, 支票号码, 支票类型, 使用否, 添加时间) values (?,?,?,?,?)", "6222001", no, kind, used, Date.Today}
    End Function

    ' A saved cheque of 工行城中支行.
    Friend Function Cheque(no As String, day As Date, payee As String, amount As Double, code As String, Optional voided As Boolean = False, Optional number As String = Nothing) As Object()
        Return {"insert into [支票] (编号, 开票日期, 类别, 付款行, 付款行账号, 所属行, 收款人, 收款人L, 金额, 用途, 内码, 作废, 支票号码) values (?,?,?,?,?,?,?,?,?,?,?,?,?)",
                no, day, "转账支票", "工行城中支行", "6222001", "工商银行", payee, payee, amount, "货款", code, voided, If(number, "9" & no.Substring(8))}
    End Function

    ' A layout of a 内码: the default row's positions moved by the offsets.
    Friend Function Layout(code As String, left As Double, top As Double) As Object()
        Return {"create temp table d as select * from [支票_pconf] where 内码 = '8888'; update d set _Identify = null, 内码 = ?, 格式名称 = ?, 偏移_左 = ?, 偏移_上 = ?; insert into [支票_pconf] select * from d; drop table d", code, "工商银行-转账支票", left, top}
    End Function

    Friend Function List(form As String, box As String) As String
        Return CType(Ctl(form, box), Object).ComboList
    End Function

    Friend Function Last() As String
        Return Messages(Messages.Count - 1)
    End Function

    Friend Function Db(column As String, table As String, key As String, value As Object) As Object
        Return Sql("select " & column & " from {" & table & "} where " & key & " = ?", value)
    End Function

    ' The digits shown by the boxes 亿 … 分 of a form.
    Friend Function Digits(form As String) As String
        Return String.Concat({"亿", "千万", "百万", "十万", "万", "千", "百", "十", "元", "角", "分"}.Select(Function(n) Shown(form, n)))
    End Function

    ' Opens the list on every cheque and makes the one with this 编号 current.
    Friend Sub OpenInList(no As String)
        If Not Forms("支票修改列表").Opened Then Ribbon("支票修改列表")
        Check("支票修改列表", "RadioButton3", True)
        Dim list = Tables("支票修改列表_table1")
        list.Position = list.Rows.ToList().FindIndex(Function(r) CStr(r("编号")) = no)
        Pump()
    End Sub
End Module

' Job 10: a cheque entered and saved.
Public Class ChequeEntryTests
    <Fact>
    Public Sub NewChequeIsFilledFromItsAccountAndSaved()
        Run(Sub()
                Start(Account, Bank, Customer, Purpose, Number("10001", "转账支票", False), Number("10002", "现金支票", False), Number("10003", "转账支票", True))
                Ribbon("新增支票")
                Dim r = Tables("支票").Current
                Assert.Equal(Date.Today, r("开票日期"))
                Assert.Equal("z" & Date.Today.ToString("yyMMdd") & "-01", r("编号"))
                Enter("票据录入", "ComboBox1")
                Pick("票据录入", "ComboBox1", "工行城中支行")
                Assert.Equal({"6222001", "工行城中支行", "工商银行", "工商银行"}, {r("付款行账号"), r("付款行"), r("所属行"), Shown("票据录入", "Label11")})
                Pick("票据录入", "ComboBox4", "转账支票")
                Enter("票据录入", "ComboBox5")
                Assert.Equal("10001", List("票据录入", "ComboBox5"))
                Pick("票据录入", "ComboBox5", "10001")
                Enter("票据录入", "ComboBox3")
                Pick("票据录入", "ComboBox3", "甲公司")
                Type("票据录入", "TextBox3", "1234567.89")
                Assert.Equal("壹佰贰拾叁万肆仟伍佰陆拾柒元捌角玖分", Shown("票据录入", "TextBox7"))
                Assert.Equal("￥123456789", Digits("票据录入"))
                Enter("票据录入", "ComboBox2")
                Pick("票据录入", "ComboBox2", "货款")
                NextInput = "甲公司财务部"
                Click("票据录入", "Button4")
                Assert.Equal({"甲公司财务部", "甲公司财务部"}, {r("收款人L"), Shown("票据录入", "Label3")})
                Click("票据录入", "Button2")
                Assert.Contains("数据保存成功", Messages)
                Assert.Equal("302", Db("内码", "支票", "支票号码", "10001"))
                Assert.Equal(1234567.89, Db("金额", "支票", "支票号码", "10001"))
                Assert.Equal({True, "甲公司"}, {Db("使用否", "支票号码", "支票号码", "10001"), Db("开具单位", "支票号码", "支票号码", "10001")})
            End Sub)
    End Sub

    <Fact>
    Public Sub SaveStopsAtTheFirstEmptyField()
        Run(Sub()
                Start(Account, Bank, Customer, Purpose, Number("10001", "现金支票", False))
                Ribbon("新增支票")
                Dim steps As New List(Of (Message As String, Fill As Action)) From {
                    ("请选择支票类别,请输入", Sub() Pick("票据录入", "ComboBox4", "现金支票")),
                    ("收款单位不能为空,请输入", Sub() Type("票据录入", "ComboBox3", "甲公司")),
                    ("请选择付款行名称", Sub() Type("票据录入", "ComboBox1", "工行城中支行")),
                    ("请输入金额,请输入", Sub() Type("票据录入", "TextBox3", "80")),
                    ("请选择用途", Sub() Type("票据录入", "ComboBox2", "货款")),
                    ("请录入支票号码", Sub()
                                    Type("票据录入", "ComboBox5", "10001")
                                    NextInput = ""
                                    Click("票据录入", "Button4")
                                End Sub),
                    ("存根处收款人不能为空请点击左下角添加或者重新选择一次收款人", Sub()
                                                                     NextInput = "甲公司"
                                                                     Click("票据录入", "Button4")
                                                                 End Sub)}
                For Each s In steps
                    Click("票据录入", "Button2")
                    Assert.Equal(s.Message, Last())
                    s.Fill()
                Next
                Assert.Equal(0L, Sql("select count(*) from {支票}"))
                Click("票据录入", "Button2")
                Assert.Equal("数据保存成功", Last())
                Assert.Equal("301", Db("内码", "支票", "支票号码", "10001"))
            End Sub)
    End Sub

    <Fact>
    Public Sub NumberPayeeAndAmountAreChecked()
        Run(Sub()
                Start(Account, Bank, Customer, Number("10001", "转账支票", False))
                Ribbon("新增支票")
                Dim r = Tables("支票").Current
                Enter("票据录入", "ComboBox5")
                Assert.Equal("请选择支票类型和出票行后,再选择票据号码", Last())
                Pick("票据录入", "ComboBox4", "转账支票")
                Type("票据录入", "ComboBox1", "工行城中支行")
                ' A number not in stock: No leaves it unmarked, Yes marks it temporary.
                Type("票据录入", "ComboBox5", "77777")
                Assert.StartsWith("您输入的支票号码在系统中不存在", Last())
                Assert.False(CType(Ctl("票据录入", "CheckBox2"), Object).Checked)
                Answers.Enqueue(SWF.DialogResult.Yes)
                Type("票据录入", "ComboBox5", "77778")
                Assert.True(CType(Ctl("票据录入", "CheckBox2"), Object).Checked)
                Assert.Equal("77778", r("支票号码"))
                ' A payee not among the customers: Yes marks it a person.
                Answers.Enqueue(SWF.DialogResult.Yes)
                Type("票据录入", "ComboBox3", "张三")
                Assert.StartsWith("您输入的客户名称在系统中不存在", Last())
                Assert.True(CType(Ctl("票据录入", "CheckBox1"), Object).Checked)
                Assert.Equal({"张三", "张三"}, {r("收款人"), r("收款人L")})
                ' Amounts from 999999999 up and below 0 are refused and not kept.
                Type("票据录入", "TextBox3", "999999999")
                Assert.Equal("支票金额过大请重新输入!", Last())
                Type("票据录入", "TextBox3", "-5")
                Assert.Equal("金额不能为负数", Last())
                Assert.Null(r("金额"))
                Type("票据录入", "TextBox3", "999999998")
                Assert.Equal(999999998.0, r("金额"))
            End Sub)
    End Sub

    <Fact>
    Public Sub ClosingAsksAboutTheUnsavedCheque()
        Run(Sub()
                Start()
                Ribbon("新增支票")
                Click("票据录入", "Button1")
                Assert.Equal("请先保存后再点增加按钮!", Last())
                Answers.Enqueue(SWF.DialogResult.Yes)
                Click("票据录入", "Button9")
                Assert.Equal("请点击保存按钮保存", Last())
                Assert.True(Forms("票据录入").Opened)
                Click("票据录入", "Button9")
                Assert.False(Forms("票据录入").Opened)
                Assert.Equal(0, Tables("支票").Rows.Count)
                Assert.False(DataTables("支票").HasChanges)
            End Sub)
    End Sub
End Class

' Job 11: the print view and the printed page.
Public Class ChequePrintTests
    ' Dark dots of a printed page in a box given in millimetres.
    Private Shared Function Ink(file As String, x0 As Integer, y0 As Integer, x1 As Integer, y1 As Integer) As Integer
        Using page As New Bitmap(file)
            Dim n = 0
            For x = x0 * 10 To x1 * 10 - 1 Step 2
                For y = y0 * 10 To y1 * 10 - 1 Step 2
                    If page.GetPixel(x, y).GetBrightness() < 0.5 Then n += 1
                Next
            Next
            Return n
        End Using
    End Function

    <Fact>
    Public Sub SavedChequePrintsFromItsLayoutRow()
        Run(Sub()
                Start(Account, Bank, Printer, Layout("302", 5, 40), Cheque("z261020-01", New Date(2026, 10, 20), "甲公司", 1234567.89, "302"))
                OpenInList("z261020-01")
                Click("支票修改列表", "Button5")
                Click("票据修改", "Button2")
                Assert.Equal({"贰零贰陆", "零壹拾", "零贰拾", "2026", "10", "20"}, {"年", "月", "日", "年副", "月副", "日副"}.Select(Function(n) Shown("票据打印", n)))
                Assert.Equal("壹佰贰拾叁万肆仟伍佰陆拾柒元捌角玖分", Shown("票据打印", "金额大写"))
                Assert.Equal("￥123456789", Digits("票据打印"))
                Assert.Equal({"工商银行(转账支票)", "转账支票存根"}, {Shown("票据打印", "Label28"), Shown("票据打印", "Label30")})
                Click("票据打印", "Button1")
                Dim page = Foxtable.PrintDoc.LastFile
                Using b As New Bitmap(page)
                    Assert.Equal({2300, 800}, {b.Width, b.Height})
                End Using
                ' The digits (亿位_X 164, 分位_X 214, Y 26 in the default row) moved 5 right and 40 down.
                Assert.True(Ink(page, 170, 67, 225, 71) > 20)
                Assert.Equal(0, Ink(page, 160, 25, 230, 31))
                Assert.Equal({"软件未注册前,开票金额超过5000,背景将出现水印,请慎重打印以免浪费票据"}, Messages)
                Click("票据打印", "Button2")
                Assert.NotEqual(page, Foxtable.PrintDoc.LastFile)
            End Sub)
    End Sub

    <Fact>
    Public Sub PrintingRefusesOrWarns()
        Run(Sub()
                Start(Account, Bank, Layout("302", 0, 0), Cheque("z261201-01", Date.Today, "甲公司", 5000, "302"),
                      Cheque("z261201-02", Date.Today, "乙公司", 5000.5, "302"), Cheque("z261201-03", Date.Today, "丙公司", 10, "999"))
                ' No default printer: the settings form opens, the page is still drawn.
                OpenInList("z261201-01")
                Click("支票修改列表", "Button5")
                Click("票据修改", "Button2")
                Messages.Clear()
                Click("票据打印", "Button1")
                Assert.Equal({"未设置默认打印,请在稍后弹出的窗口中选择默认打印机"}, Messages)
                Assert.True(Forms("系统设置").Opened)
                Forms("系统设置").Close()
                ' Over 5000 unregistered: the watermark warning.
                OpenInList("z261201-02")
                Messages.Clear()
                Click("票据打印", "Button1")
                Assert.Equal("软件未注册前,开票金额超过5000,背景将出现水印,请慎重打印以免浪费票据", Messages(1))
                ' No layout row of the cheque's 内码: nothing is printed, and 打印格式 offers a new layout.
                OpenInList("z261201-03")
                Dim before = Foxtable.PrintDoc.LastFile
                Click("票据打印", "Button1")
                Assert.Equal("当前单据未定义打印格式,请到格式定义处添加本行票据打印格式!", Last())
                Click("票据打印", "Button2")
                Assert.Equal(before, Foxtable.PrintDoc.LastFile)
                Click("票据打印", "Button3")
                Assert.StartsWith("未找到对应格式", Last())
                Assert.True(Forms("添加打印参数").Opened)
                Assert.True(Tables("支票_pconf").Current.IsNull("内码"))
                ' An unsaved cheque is not printed.
                Ribbon("新增支票")
                Click("票据录入", "Button3")
                Assert.Equal("请保存单据后再执行打印操作", Last())
            End Sub)
    End Sub
End Class

' Job 12: the list, editing, voiding, deleting; the query and its export.
Public Class ChequeListTests
    Private Shared Function Shows(table As String) As String
        Return String.Join(",", Tables(table).Rows.Select(Function(r) CStr(r("收款人"))))
    End Function

    Private Shared Function Seeds(ParamArray more As Object()()) As Object()()
        Dim d = Date.Today
        Return {Account, Customer, Cheque("z261201-01", d.AddDays(-10), "甲", 100.5, "302"), Cheque("z261201-02", d.AddDays(-100), "乙", 2000, "302"),
                Cheque("z261201-03", d.AddDays(-5), "丙", 150, "302", True), Cheque("z261201-04", d.AddDays(-300), "丁", 120, "302"),
                Cheque("z261201-05", d.AddDays(-3), "戊", 90, "302"), New Object() {"update [支票] set 付款行 = ? where 编号 = ?", "建行东区支行", "z261201-05"}}.Concat(more).ToArray()
    End Function

    <Fact>
    Public Sub ListFiltersCountsAndSorts()
        Run(Sub()
                Start(Seeds())
                Ribbon("支票修改列表")
                Const T = "支票修改列表_table1"
                Assert.Equal("戊,甲", Shows(T))
                Assert.Equal({"总开具数:5张", "作废张数:1张", "近一个月开票:3张", "客户数量:1个"}, Shown("支票修改列表", "Label4").Split({" "c}, StringSplitOptions.RemoveEmptyEntries))
                For Each c In {("RadioButton1", "戊,乙,甲"), ("RadioButton2", "戊,甲"), ("RadioButton3", "戊,丁,乙,甲")}
                    Check("支票修改列表", c.Item1, True)
                    Assert.Equal(c.Item2, Shows(T))
                Next
                Click("支票修改列表", "Button2")
                Assert.Equal("丁,乙,甲,戊", Shows(T))
                Click("支票修改列表", "Button3")
                Assert.Equal("戊,甲,乙,丁", Shows(T))
                Enter("支票修改列表", "ComboBox1")
                Pick("支票修改列表", "ComboBox1", "工行城中支行")
                Assert.Equal("甲,乙,丁", Shows(T))
                Check("支票修改列表", "RadioButton1", True)
                Click("支票修改列表", "Button1")
                Assert.Equal({"", "戊,甲,乙"}, {Shown("支票修改列表", "ComboBox1"), Shows(T)})
                ' Voided cheques are listed when the setting says so.
                Start(Seeds(Setting("显示作废单据", "是")))
                Ribbon("支票修改列表")
                Assert.Equal("戊,丙,甲", Shows(T))
            End Sub)
    End Sub

    <Fact>
    Public Sub CheckedChequesAreVoidedAndRestored()
        Run(Sub()
                Start(Seeds(Setting("显示作废单据", "是")))
                Ribbon("支票修改列表")
                Dim rows = Tables("支票修改列表_table1").Rows
                Click("支票修改列表", "Button7")
                Assert.Equal("请选择要作废的票据行", Last())
                rows(2).Checked = True
                Click("支票修改列表", "Button7")
                Assert.Equal(False, rows(2)("作废"))
                Answers.Enqueue(SWF.DialogResult.Yes)
                Click("支票修改列表", "Button7")
                rows(2).Checked = False
                rows(1).Checked = True
                Answers.Enqueue(SWF.DialogResult.Yes)
                Click("支票修改列表", "Button7")
                Assert.Equal("票据已经修改为正常状态!", Last())
                Ribbon("保存全部数据")
                Assert.Equal({True, Date.Today, False, Nothing}, {Db("作废", "支票", "收款人", "甲"), Db("作废日期", "支票", "收款人", "甲"), Db("作废", "支票", "收款人", "丙"), Db("作废日期", "支票", "收款人", "丙")})
            End Sub)
    End Sub

    <Fact>
    Public Sub EditedChequeIsSavedAndDeletedWithItsNumber()
        Run(Sub()
                Start(Account, Bank, Customer, Purpose, Number("10001", "转账支票", True), Number("10002", "转账支票", False), Number("10003", "转账支票", True),
                      Cheque("z261201-01", Date.Today, "甲公司", 100, "302", number:="10001"), Cheque("z261201-02", Date.Today, "甲公司", 300, "302", number:="10003"))
                OpenInList("z261201-01")
                Click("支票修改列表", "Button5")
                Click("票据修改", "TextBox7")
                Type("票据修改", "TextBox3", "200")
                Assert.Equal("贰佰元整", Shown("票据修改", "TextBox7"))
                Enter("票据修改", "ComboBox5")
                Pick("票据修改", "ComboBox5", "10002")
                Click("票据修改", "Button1")
                Assert.Equal("数据保存成功", Last())
                Assert.Equal({200.0, "10002", True, False}, {Db("金额", "支票", "编号", "z261201-01"), Db("支票号码", "支票", "编号", "z261201-01"), Db("使用否", "支票号码", "支票号码", "10002"), Db("使用否", "支票号码", "支票号码", "10001")})
                ' From the list a checked cheque goes, its number stays used.
                Click("支票修改列表", "Button8")
                Assert.StartsWith("您未选择行", Last())
                Tables("支票修改列表_table1").Rows.First(Function(r) CStr(r("编号")) = "z261201-02").Checked = True
                Answers.Enqueue(SWF.DialogResult.Yes)
                Click("支票修改列表", "Button8")
                Ribbon("保存全部数据")
                Assert.Equal({1L, True}, {Sql("select count(*) from {支票}"), Db("使用否", "支票号码", "支票号码", "10003")})
                ' The edit form's delete returns the number to stock.
                Answers.Enqueue(SWF.DialogResult.Yes)
                Click("票据修改", "Button3")
                Assert.Equal({0L, False}, {Sql("select count(*) from {支票}"), Db("使用否", "支票号码", "支票号码", "10002")})
            End Sub)
    End Sub
End Class

Public Class ChequeQueryTests
    <Fact>
    Public Sub QueryByConditionsIsExported()
        Run(Sub()
                Dim d = Date.Today
                Dim folder = Start(Account, Customer, Cheque("z261201-01", d.AddDays(-10), "甲公司", 100.5, "302"), Cheque("z261201-02", d.AddDays(-5), "乙公司", 2000, "302"),
                                   Cheque("z261201-03", d.AddDays(-3), "甲公司", 150, "302", True), Cheque("z261201-04", d.AddDays(-60), "甲公司", 120, "302"))
                Ribbon("支票查询")
                Const Q = "zpcx_条件选择"
                Click(Q, "Button3")
                Assert.Equal("请查询出结果后再执行导出操作!", Last())
                Type(Q, "TextBox1", "6222001")
                Type(Q, "NumericComboBox1", "100")
                Type(Q, "NumericComboBox2", "1000")
                Pick(Q, "ComboBox1", "转账支票")
                Enter(Q, "ComboBox4")
                Pick(Q, "ComboBox4", "甲公司")
                Click(Q, "Button1")
                Assert.Equal("满足条件的结果有:1笔", Shown(Q, "Label10"))
                Click(Q, "Button3")
                Dim report = folder & "Reports\支票查询.xls"
                Assert.Equal(report, Foxtable.Process.Started.Last())
                Assert.Equal("z261201-01", New Foxtable.XLS.Book(report).Sheets(0)(3, 0).Value)
                ' Voided cheques only when asked for; the reset empties every condition.
                Check(Q, "CheckBox1", True)
                Click(Q, "Button1")
                Assert.Equal("满足条件的结果有:2笔", Shown(Q, "Label10"))
                Click(Q, "Button2")
                Assert.Equal({Nothing, Nothing, Nothing, Nothing}, {"DateTimePicker1", "TextBox1", "NumericComboBox2", "ComboBox4"}.Select(Function(n) Ctl(Q, n).Value))
                Click(Q, "Button1")
                Assert.Equal("满足条件的结果有:4笔", Shown(Q, "Label10"))
            End Sub)
    End Sub
End Class

' Job 13: the cheque-number stock.
Public Class ChequeNumberTests
    Private Shared Function Shows() As String
        Return String.Join(",", Tables("支票号码维护_table1").Rows.Select(Function(r) CStr(r("支票号码"))).OrderBy(Function(s) s))
    End Function

    <Fact>
    Public Sub RangeIsAddedInBatch()
        Run(Sub()
                Start(Account)
                Ribbon("支票号码维护")
                Click("支票号码维护", "Button3")
                Const B = "批量录入"
                Click(B, "Button1")
                Assert.Equal("所属行不能为空,请检查", Last())
                Enter(B, "ComboBox3")
                Pick(B, "ComboBox3", "工商银行")
                Enter(B, "ComboBox1")
                Pick(B, "ComboBox1", "6222001")
                Pick(B, "ComboBox2", "现金支票")
                Type(B, "TextBox1", "0098")
                Type(B, "TextBox2", "0102")
                Click(B, "Button1")
                Assert.False(Forms(B).Opened)
                Assert.Equal("0098,0099,0100,0101,0102", Shows())
                Click("支票号码维护", "Button6")
                Assert.Equal(5L, Sql("select count(*) from {支票号码} where 所属行 = ? and 开户行账号 = ? and 支票类型 = ? and 使用否 = 0", "工商银行", "6222001", "现金支票"))
                Click("支票号码维护", "Button8")
                Ribbon("支票号码维护")
                Assert.Equal("统计信息:总共:5张,其中未使用: 5 张;已使用: 0 张", Shown("支票号码维护", "Label6"))
            End Sub)
    End Sub

    <Fact>
    Public Sub StockIsShownSearchedDeletedAndCleared()
        Run(Sub()
                Start(Account, Number("10001", "转账支票", False), Number("10002", "转账支票", True), Number("20001", "现金支票", False),
                      {"insert into [支票号码] (开户行账号, 支票号码, 支票类型, 使用否) values (?,?,?,?)", "7000", "30001", "转账支票", False})
                Ribbon("支票号码维护")
                Const N = "支票号码维护"
                Check(N, "CheckBox1", True)
                Assert.Equal("10001,20001,30001", Shows())
                Pick(N, "ComboBox1", "转账支票")
                Enter(N, "ComboBox2")
                Pick(N, "ComboBox2", "6222001")
                Click(N, "Button1")
                Assert.Equal("10001", Shows())
                Check(N, "CheckBox1", False)
                Click(N, "Button1")
                Assert.Equal("10001,10002", Shows())
                Click(N, "Button2")
                Click(N, "Button4")
                Assert.Equal("请选择要删除的行", Last())
                Tables("支票号码维护_table1").Rows.First(Function(r) CStr(r("支票号码")) = "30001").Checked = True
                Answers.Enqueue(SWF.DialogResult.Yes)
                Click(N, "Button4")
                Answers.Enqueue(SWF.DialogResult.Yes)
                Click(N, "Button5")
                Assert.Equal("10001,20001", Shows())
                Click(N, "Button8")
                Assert.Equal("请点击保存按钮保存", Last())
                Click(N, "Button6")
                Assert.Equal(2L, Sql("select count(*) from {支票号码}"))
                Click(N, "Button8")
                Assert.False(Forms(N).Opened)
            End Sub)
    End Sub
End Class

' Job 14: the print layouts of 支票_pconf.
Public Class ChequeLayoutTests
    <Fact>
    Public Sub NewLayoutIsAddedFromTheList()
        Run(Sub()
                Start(Bank, Layout("302", 0, 0))
                Ribbon("支票打印格式")
                Const A = "添加打印参数"
                Assert.Equal(1, Tables("格式列表_table1").Rows.Count)
                Click("格式列表", "Button1")
                Click(A, "Button4")
                Assert.Equal("请选择开户行和票据类型", Last())
                Pick(A, "ComboBox1", "转账支票")
                Type(A, "ComboBox2", "工商银行")
                Click(A, "Button4")
                Assert.Equal("当前格式编号已经存在,不能重复添加,请修改!", Last())
                Pick(A, "ComboBox1", "现金支票")
                Answers.Enqueue(SWF.DialogResult.Yes)
                Click(A, "Button1")
                Type(A, "长度", "230")
                Type(A, "宽度", "80")
                Check(A, "CheckBox3", True)
                Assert.Equal("请输入各金额位的间隔值一般为4或者5毫米", Last())
                Type(A, "TextBox1", "4")
                Check(A, "CheckBox3", False)
                Check(A, "CheckBox3", True)
                Click(A, "Button4")
                Assert.Equal({"工商银行-现金支票", 82.0, 204.0}, {Db("格式名称", "支票_pconf", "内码", "301"), Db("正_年_X", "支票_pconf", "内码", "301"), Db("分位_X", "支票_pconf", "内码", "301")})
                Answers.Enqueue(SWF.DialogResult.Yes)
                Click(A, "Button5")
                Assert.False(Forms(A).Opened)
                Assert.Equal("301,302", String.Join(",", Tables("格式列表_table1").Rows.Select(Function(r) CStr(r("内码")))))
            End Sub)
    End Sub

    <Fact>
    Public Sub LayoutIsEditedOffsetRestoredAndDeleted()
        Run(Sub()
                Start(Layout("302", 0, 0))
                Ribbon("支票打印格式")
                Const M = "修改打印参数"
                Click("格式列表", "Button2")
                Type(M, "TextBox1", "4")
                Check(M, "CheckBox2", True)
                Type(M, "分位_Y", "30")
                Check(M, "CheckBox1", True)
                Assert.Equal({"168", "30"}, {Shown(M, "千万_X"), Shown(M, "亿位_Y")})
                Click(M, "Button1")
                Assert.Equal("0", Shown(M, "亿位_Y"))
                Click(M, "Button3")
                Type("整体偏移", "偏移_左", "2")
                Type("整体偏移", "偏移_上", "3")
                Click("整体偏移", "Button1")
                Answers.Enqueue(SWF.DialogResult.Yes)
                Click(M, "Button4")
                Assert.False(Forms(M).Opened)
                Assert.Equal({168.0, 2.0, 3.0}, {Db("千万_X", "支票_pconf", "内码", "302"), Db("偏移_左", "支票_pconf", "内码", "302"), Db("偏移_上", "支票_pconf", "内码", "302")})
                ' Restored from the defaults row, then left without saving.
                Click("格式列表", "Button2")
                Answers.Enqueue(SWF.DialogResult.Yes)
                Click(M, "Button2")
                Assert.Equal("169", Shown(M, "千万_X"))
                Type(M, "长度", "")
                Click(M, "Button4")
                Assert.Equal("长度不能为空,请检查", Last())
                Answers.Enqueue(SWF.DialogResult.Yes)
                Click(M, "Button5")
                Assert.Equal(168.0, Db("千万_X", "支票_pconf", "内码", "302"))
                Answers.Enqueue(SWF.DialogResult.Yes)
                Click("格式列表", "Button3")
                Assert.Equal(0, Tables("格式列表_table1").Rows.Count)
                Ribbon("保存全部数据")
                Assert.Equal({"8888"}, DataTables("支票_pconf").DataRows.Select(Function(r) CStr(r("内码"))))
            End Sub)
    End Sub

    <Fact>
    Public Sub DefaultsRowIsEditedWithAltF12()
        Run(Sub()
                Start(Layout("302", 0, 0))
                Ribbon("支票打印格式")
                Click("格式列表", "Button2")
                Key("修改打印参数", SWF.Keys.Alt Or SWF.Keys.F12)
                Assert.Equal("修改此参数一定要慎重!", Last())
                Const D = "设置默认参数"
                Assert.Equal("8888", Tables("支票_pconf").Current("内码"))
                Type(D, "年_X", "85")
                Answers.Enqueue(SWF.DialogResult.Yes)
                Click(D, "Button2")
                Assert.False(Forms(D).Opened)
                Assert.Equal(85.0, Db("正_年_X", "支票_pconf", "内码", "8888"))
                ' With no defaults row: restore finds nothing, Alt+F12 adds a row.
                Start(Layout("302", 0, 0), {"delete from [支票_pconf] where 内码 = ?", "8888"})
                Ribbon("支票打印格式")
                Click("格式列表", "Button2")
                Answers.Enqueue(SWF.DialogResult.Yes)
                Click("修改打印参数", "Button2")
                Assert.Equal("没有找到默认数据,请确认", Last())
                Key("修改打印参数", SWF.Keys.Alt Or SWF.Keys.F12)
                Assert.StartsWith("没有找到默认参数", Last())
                Assert.True(Tables("支票_pconf").Current.IsNull("内码"))
            End Sub)
    End Sub
End Class
