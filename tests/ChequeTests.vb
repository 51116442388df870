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
                Assert.Equal("甲公司财务部", r("收款人L"))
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
                    ("请录入支票号码", Sub() Type("票据录入", "ComboBox5", "10001"))}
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
