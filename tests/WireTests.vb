' Jobs 15 to 18, wire transfers (电汇单). The shared part: the forms, the seeds, the printed page, the messages.
Public MustInherit Class WireBase
    ''' <summary>
    ''' Names of the forms the derived classes drive through Click, Type, Check and the other
    ''' helpers.
    ''' </summary>
    Protected Const Entry = "电汇录入"
    Protected Const List = "电汇单修改列表"
    Protected Const Edit = "电汇单修改"
    Protected Const View = "电汇单打印"
    Protected Const Query = "电汇单条件查询"
    Protected Const Layouts = "电汇格式列表"
    Protected Const AddLayout = "电汇添加格式"
    Protected Const EditLayout = "电汇修改格式"
    ''' <summary>
    ''' Defaults is reached from EditLayout by Alt+F12 and edits the layout row of 内码 88.
    ''' </summary>
    Protected Const Defaults = "电汇默认参数"

    ' An account of ours at a bank missing from 银行列表; with ours, 工商银行 (序号 3) and the customer, the banks.
    Protected Shared ReadOnly West As Object() = {"insert into [开户行] (开户行名, 所属行, 银行账号, 单位名称, 省份, 城市) values (?,?,?,?,?,?)", "农行城西支行", "农业银行", "6228001", "本公司", "江苏", "苏州"}
    ''' <summary>
    ''' The four shared rows go in first and the test's extra seeds after them, in order, so a slip
    ''' or layout update is applied once the banks exist.
    ''' </summary>
    Protected Shared Function Banks(ParamArray more As Object()()) As Object()()
        Return {Account, West, Icbc, Customer}.Concat(more).ToArray()
    End Function

    ' A saved slip of 内码 3 (or another).
    Protected Shared Function Slip(no As String, way As String, amount As Double, Optional days As Integer = 0, Optional code As String = "3", Optional bank As String = "工行城中支行") As Object()
        ' The remitter is fixed to our 6222001 account and the payee to 甲公司 at 8888; days counts
        ' back from today, so 60 dates the slip about two months ago. code is the 内码 that picks
        ' the print layout: a slip of 9 has none.
        Return {"insert into [电汇单] (编号, 开票日期, 汇款方式, 汇款人_全称, 汇款人_账号, 汇款人_省, 汇款人_市, 汇款人_行名, 收款人_全称, 收款人_账号, 收款人_省, 收款人_市, 收款人_行名, 金额, 内码) values (?,?,?,?,?,?,?,?,?,?,?,?,?,?,?)",
                no, Date.Today.AddDays(-days), way, "本公司", "6222001", "江苏", "南京", bank, "甲公司", "8888", "浙江", "杭州", "建行城东支行", amount, code}
    End Function

    ' The default layout 88 (no province or city) becomes the layout of 内码 3.
    Protected Shared Function Layout3() As Object()
        ' Every row of 内码 88 is renumbered to 3 in place, so the slip of 内码 3 prints with the
        ' default positions.
        Return {"update [电汇_pconf] set 内码 = ? where 内码 = ?", "3", "88"}
    End Function

    ''' <summary>
    ''' Joins the collected messages with " | " and empties the list, so each assertion sees only
    ''' what was raised since the previous call; a bare call discards messages a test does not
    ''' check.
    ''' </summary>
    Protected Shared Function Said() As String
        Dim s = String.Join(" | ", Messages)
        Messages.Clear()
        Return s
    End Function
End Class

' Job 15: enter and save a wire transfer.
Public Class WireEntryTests
    Inherits WireBase
    <Fact>
    Public Sub EnterAndSaveASlip()
        Run(Sub()
                Start(Banks())
                Ribbon("新增电汇单")
                Dim r = Tables("电汇单").Current
                ' A slip opened from the ribbon takes today's date and the first d number of the
                ' day.
                Assert.Equal(Numbered("d", 1), r("编号"))
                Assert.Equal(Date.Today, r("开票日期"))
                ' Choosing the remitter bank fills account, name, province and city from that 开户行
                ' row.
                Choose(Entry, "汇款人行名", "工行城中支行")
                Assert.Equal({"6222001", "本公司", "江苏", "南京"}, {r("汇款人_账号"), r("汇款人_全称"), r("汇款人_省"), r("汇款人_市")})
                Choose(Entry, "收款人全称", "甲公司")
                Assert.Equal({"8888", "建行城东支行", "浙江", "杭州"}, {r("收款人_账号"), r("收款人_行名"), r("收款人_省"), r("收款人_市")})
                ' The 金额 box starts hidden; each test clicks TextBox7 before typing an amount.
                Assert.False(Ctl(Entry, "金额").Visible)
                Click(Entry, "TextBox7")
                Type(Entry, "金额", "1234.56")
                ' 1234.56 is spelled out in TextBox7, and the digit boxes show ￥ at 万, one place
                ' above the highest digit, 1 at 千 and 6 at 分.
                Assert.Equal("壹仟贰佰叁拾肆元伍角陆分", Shown(Entry, "TextBox7"))
                Assert.Equal("￥|1|6", Shows(Entry, "万", "千", "分"))
                ' CheckBox1 is 普通 and CheckBox2 加急; exactly one must be ticked, as the saved 汇款方式
                ' shows.
                Check(Entry, "CheckBox2", False)
                Check(Entry, "CheckBox1", True)
                Click(Entry, "Button2")
                Assert.Equal("当前单据保存成功", Said())
                ' The row is looked up by 内码 3, which the slip got from 工商银行, the bank of 工行城中支行
                ' with 序号 3.
                Assert.Equal("普通", Sql("select 汇款方式 from {电汇单} where 内码 = ?", "3"))
                Click(Entry, "Button1")
                ' Once the slip is saved, Button1 starts the next one, numbered 2 for today.
                Assert.Equal(Numbered("d", 2), Tables("电汇单").Current("编号"))
            End Sub)
    End Sub

    <Fact>
    Public Sub SaveChecksFieldsTypeAndCode()
        Run(Sub()
                Start(Banks())
                Ribbon("新增电汇单")
                ' Each save stops at the first failed check, here in turn: empty name, both types
                ' ticked, none ticked, then the bank's 内码.
                Click(Entry, "Button2")
                Assert.Equal("汇款人全称不能为空,请检查", Said())
                ' 农行城西支行 is the West account, whose bank is missing from 银行列表, so the last check
                ' fails on 内码.
                Pick(Entry, "汇款人行名", "农行城西支行")
                Pick(Entry, "收款人全称", "甲公司")
                Click(Entry, "TextBox7")
                Type(Entry, "金额", "100")
                Check(Entry, "CheckBox1", True)
                Click(Entry, "Button2")
                Assert.Equal("只能选择普通或者加急", Said())
                Check(Entry, "CheckBox1", False)
                Check(Entry, "CheckBox2", False)
                Click(Entry, "Button2")
                Assert.Equal("请选择票据类型是普通还是加急!", Said())
                Check(Entry, "CheckBox2", True)
                Click(Entry, "Button2")
                Assert.Equal("取内码出错,请检查单位开户行信息是否正确!", Said())
                ' None of the refused saves left a row behind.
                Assert.Equal(0L, Sql("select count(*) from {电汇单}"))
            End Sub)
    End Sub

    <Fact>
    Public Sub AmountAndPayeeAreChecked()
        Run(Sub()
                Start(Banks())
                Ribbon("新增电汇单")
                Click(Entry, "TextBox7")
                ' 99999999 is refused as too large and -1 as negative; neither is stored, so 金额
                ' stays null until 100 is typed.
                Type(Entry, "金额", "99999999")
                Type(Entry, "金额", "-1")
                Assert.Equal("金额过大请重新输入! | 金额不能为负数", Said())
                Assert.Null(Tables("电汇单").Current("金额"))
                Type(Entry, "金额", "100")
                Assert.Equal(100.0, Tables("电汇单").Current("金额"))
                ' A payee name with no customer row is refused with a message pointing to the add
                ' button.
                Type(Entry, "收款人全称", "无名公司")
                Assert.Equal("您输入的客户名称在系统中不存在,请点击右边的<...>按钮添加单位后再选择此单位!", Said())
            End Sub)
    End Sub

    <Fact>
    Public Sub UnsavedSlipAndTheBoxesOfTheSlipLeft()
        Run(Sub()
                ' One 普通 slip is saved beforehand, next to the new unsaved slip the ribbon opens
                ' with CheckBox2 ticked.
                Start(Slip("d261201-01", "普通", 100))
                Ribbon("新增电汇单")
                Assert.True(Ctl(Entry, "CheckBox2").Value)
                ' Button1 refuses to start another slip while the current one is neither saved nor
                ' deleted.
                Click(Entry, "Button1")
                Assert.Equal("若想增加单据请先<保存按钮>或者<删除按钮>!", Said())
                Yes()
                ' The Yes answers the save question Button10 raises, and the queued OK closes the
                ' prompt that follows it.
                Answers.Enqueue(DialogResult.OK)
                Click(Entry, "Button10")
                Assert.Equal("当前单据已经修改过,是否保存当前单据? | 请点击<保存>按钮保存", Said())
                ' The new slip deleted, the saved 普通 slip is left alone and its box shows.
                Yes()
                ' Deleting the new slip after a Yes moves the form to the saved slip, whose 普通 box
                ' is shown ticked.
                Click(Entry, "Button3")
                Assert.Equal(1, Tables("电汇单").Rows.Count)
                Assert.True(Ctl(Entry, "CheckBox1").Value)
                Assert.False(Ctl(Entry, "CheckBox2").Value)
                Ribbon("新增电汇单")
                ' With nothing changed Button10 closes the form at once, and only the saved slip
                ' is left in 电汇单.
                Click(Entry, "Button10")
                Assert.False(Forms(Entry).Opened)
                Assert.Equal(1, Tables("电汇单").Rows.Count)
            End Sub)
    End Sub
End Class

' Job 16: print from 电汇_pconf.
Public Class WirePrintTests
    Inherits WireBase
    <Fact>
    Public Sub PrintsTheSlipFromItsLayout()
        Run(Sub()
                ' Layout3 gives the slip's 内码 3 the default positions, and a default printer is
                ' set, so printing is not stopped on either.
                Start(Banks(Slip("d261201-01", "普通", 5000), Layout3(), Setting("默认打印机", "P1")))
                Ribbon("电汇单修改列表")
                Click(List, "Button6")
                Click(Edit, "Button3")
                ' 5000 shows as 5 at 千 with ￥ at 万, and is spelled out as 伍仟元整.
                Assert.Equal("5|￥|伍仟元整|￥5000", Shows(View, "千", "万", "金额大写", "小写金额"))
                Assert.True(Ctl(View, "CheckBox1").Value)
                Click(View, "Button1")
                Assert.Equal("", Said())
                ' The tick for 普通 not 加急, 千 and the ￥ before it, nothing at 十万, no province, no watermark.
                Assert.Equal({True, False, True, True, False, False, False}, {Ink(38, 12), Ink(58, 12), Ink(188, 58), Ink(183, 58), Ink(178, 58), Ink(38, 50), Ink(105, 45, 20, 10)}.Select(Function(n) n > 0))
                ' The layout of this slip: show the province, move everything 10 mm right.
                Click(Edit, "Button4")
                ' Button4 on the edit form opens the layout of the current slip's 内码, here 3,
                ' rather than the defaults.
                Assert.Equal("3", Tables("电汇_pconf").Current("内码"))
                Check(EditLayout, "CheckBox11", True)
                Type(EditLayout, "TextBox11", "10")
                ' The Yes answers the save question that Button1 raises on the layout form.
                Yes()
                Click(EditLayout, "Button1")
                Assert.Equal("当前配置参数已经修改,是否保存? | 参数修改成功", Said())
                Click(View, "Button1")
                ' The tick first inked at x 38 is now at 48, the 10 mm shift, and the province now
                ' prints at (48, 50).
                Assert.Equal({True, True, False}, {Ink(48, 50), Ink(48, 12), Ink(38, 12)}.Select(Function(n) n > 0))
                ' Over 5000 an unregistered copy warns and prints the watermark.
                Click(Edit, "TextBox7")
                ' 5000.01 is one cent over the 5000 limit, enough for the warning and for ink in
                ' the watermark box that was empty before.
                Type(Edit, "金额", "5000.01")
                Click(Edit, "Button1")
                Assert.Equal("当前单据保存成功", Said())
                Click(View, "Button1")
                Assert.Equal("软件未注册前,开票金额超过5000,背景将出现水印,请慎重打印以免浪费票据", Said())
                Assert.True(Ink(105, 45, 20, 10) > 0)
            End Sub)
    End Sub

    <Fact>
    Public Sub PrintRefusesUnsavedSlipSlipWithoutLayoutAndNoSlip()
        Run(Sub()
                ' The saved slip has 内码 9, for which no layout row is seeded.
                Dim p = Start(Slip("d261201-01", "普通", 100, code:="9"), Setting("默认打印机", "P1"))
                Ribbon("新增电汇单")
                ' Three refusals in turn: the new slip unsaved, then after deleting it the saved
                ' slip without a layout, then after deleting that no slip at all.
                Click(Entry, "Button5")
                Assert.Equal("请保存单据后再执行打印操作", Said())
                Yes()
                Click(Entry, "Button3")
                Said()
                Click(Entry, "Button5")
                Assert.Equal("当前单据未定义打印格式,请到格式定义处添加本行电汇打印格式!", Said())
                Yes()
                Click(Entry, "Button3")
                Said()
                Click(Entry, "Button5")
                Assert.Equal("请增加单据后再打印!", Said())
                ' Nothing was printed, so no Printed folder exists under the path Start returned.
                Assert.False(IO.Directory.Exists(p & "Printed"))
            End Sub)
    End Sub
End Class

' Job 17: list, edit, delete, query, export.
Public Class WireListTests
    Inherits WireBase
    <Fact>
    Public Sub ListFiltersCountsSortsAndDeletesCheckedRows()
        Run(Sub()
                ' Slips dated today, 60 and 330 days back; the 60-day one is from the West
                ' account.
                Start(Slip("d261215-01", "普通", 100), Slip("d261015-01", "普通", 200, 60, bank:="农行城西支行"), Slip("d260115-01", "普通", 300, 330), Account, West)
                Ribbon("电汇单修改列表")
                Dim t = Tables("电汇单修改列表_table1")
                ' The default view lists one slip, while the counts label covers all three: one
                ' within a month, two within half a year.
                Assert.Equal(1, t.Rows.Count)
                For Each s In {"总开具数:3张", "近一个月开票:1张", "近半年开票:2张"}
                    Assert.Contains(s, Shown(List, "Label4"))
                Next
                ' The radio buttons set the period: RadioButton1 gives 2 rows, RadioButton3 all 3,
                ' RadioButton2 just 1.
                Check(List, "RadioButton1", True)
                Assert.Equal(2, t.Rows.Count)
                Check(List, "RadioButton3", True)
                Assert.Equal(3, t.Rows.Count)
                ' Choosing 工行城中支行 drops the West slip; Button1 clears the bank filter back to 3
                ' rows.
                Choose(List, "ComboBox1", "工行城中支行")
                Assert.Equal(2, t.Rows.Count)
                Click(List, "Button1")
                Assert.Equal(3, t.Rows.Count)
                Check(List, "RadioButton2", True)
                Assert.Equal(1, t.Rows.Count)
                Check(List, "RadioButton3", True)
                Click(List, "Button4")
                ' After Button4 the West slip is no longer the middle one of the three rows.
                Assert.NotEqual("农行城西支行", t.Rows(1)("汇款人_行名"))
                Click(List, "Button3")
                ' Button3 puts the oldest 编号 first and Button2 the newest, as the first rows show.
                Assert.Equal("d260115-01", t.Rows(0)("编号"))
                Click(List, "Button2")
                Assert.Equal("d261215-01", t.Rows(0)("编号"))
                Click(List, "Button7")
                ' Delete needs a ticked row; with none it only warns.
                Assert.Equal("您未选择行,请选择后再点击删除按钮", Said())
                t.Rows(0).Checked = True
                Yes()
                Click(List, "Button7")
                Assert.Equal(2, t.Rows.Count)
                ' The ticked slip is gone from the 电汇单 data as well, not only from the list.
                Assert.Null(DataTables("电汇单").Find("编号 = 'd261215-01'"))
            End Sub)
    End Sub

    <Fact>
    Public Sub EditSaveLeaveAndDeleteASlip()
        Run(Sub()
                Start(Banks(Slip("d261201-01", "加急", 100)))
                Ribbon("电汇单修改列表")
                ' Button6 opens the list's current slip in the edit form, where its 加急 shows as
                ' CheckBox2.
                Click(List, "Button6")
                Assert.True(Ctl(Edit, "CheckBox2").Value)
                ' The edit form takes amounts up to 999999999, the entry form below 99999999.
                Click(Edit, "TextBox7")
                Type(Edit, "金额", "100000000")
                Check(Edit, "CheckBox2", False)
                Check(Edit, "CheckBox1", True)
                Click(Edit, "Button1")
                Assert.Equal("当前单据保存成功", Said())
                Assert.Equal({"普通", "100000000"}, {Sql("select 汇款方式 from {电汇单}"), CStr(Sql("select 金额 from {电汇单}"))})
                Type(Edit, "金额", "5")
                ' Button7 leaves without saving: the 5 typed is dropped and the saved 100000000
                ' stays current.
                Click(Edit, "Button7")
                Assert.False(Forms(Edit).Opened)
                Assert.Equal(100000000.0, Tables("电汇单").Current("金额"))
                Click(List, "Button6")
                Yes()
                ' Button2 deletes the only slip after a Yes, so Button6 then has nothing to open
                ' and says so.
                Click(Edit, "Button2")
                Assert.Equal(0, Tables("电汇单").Rows.Count)
                Said()
                Click(List, "Button6")
                Assert.Equal("系统不存在单据信息,请添加!", Said())
            End Sub)
    End Sub

    <Fact>
    Public Sub QueryAndExport()
        Run(Sub()
                Dim p = Start(Slip("d261215-01", "普通", 100), Slip("d261214-01", "普通", 900, 1), Slip("d261015-01", "普通", 200, 60), Customer)
                Ribbon("电汇单查询")
                Dim t = Tables("电汇单条件查询_table1")
                ' The grid is empty until a query runs, and exporting before one only warns.
                Assert.Equal(0, t.Rows.Count)
                Click(Query, "Button3")
                Assert.Equal("请查询出结果后再执行导出操作!", Said())
                Click(Query, "Button1")
                Assert.Equal(2, t.Rows.Count)
                Click(Query, "Button2")
                Type(Query, "NumericComboBox1", "150")
                Choose(Query, "ComboBox4", "甲公司")
                Click(Query, "Button1")
                Assert.Equal(2, t.Rows.Count)
                ' The number of matching slips is also written to Label3.
                Assert.Equal("满足条件的结果有:2笔", Shown(Query, "Label3"))
                Click(Query, "Button3")
                ' The file is checked with a forward slash but expected among the started
                ' processes with a backslash; an empty result from Misplaced is the pass condition
                ' for its contents.
                Assert.True(IO.File.Exists(p & "Reports/电汇单查询.xls"))
                Assert.Contains(p & "Reports\电汇单查询.xls", Foxtable.Process.Started)
                Assert.Equal("", Misplaced(p & "Reports/电汇单查询.xls", Query & "_table1"))
            End Sub)
    End Sub

    <Fact>
    Public Sub EditThePickedSlip()
        Run(Sub()
                Start(Banks(Slip("d261201-01", "普通", 100), Slip("d261201-02", "普通", 200), Slip("d261201-03", "普通", 300), Slip("d261201-04", "普通", 400)))
                Ribbon("电汇单修改列表")
                Dim t = Tables("电汇单修改列表_table1")
                ' Position 2 is the third of four slips, so the edit form must open that row and
                ' not the first; the unique amount 555 then finds which row the save changed.
                t.Position = 2
                Dim no = t.Current("编号")
                Click(List, "Button6")
                Assert.Equal(no, Shown(Edit, "编号"))
                Click(Edit, "TextBox7")
                Type(Edit, "金额", "555")
                Click(Edit, "Button1")
                Assert.Equal("当前单据保存成功", Said())
                Assert.Equal(no, Sql("select 编号 from {电汇单} where 金额 = 555"))
            End Sub)
    End Sub
End Class

' Job 18: print layouts.
Public Class WireLayoutTests
    Inherits WireBase
    <Fact>
    Public Sub AddALayoutForABank()
        Run(Sub()
                Start(Banks())
                Ribbon("电汇单打印格式")
                ' No layout exists yet for the seeded banks.
                Assert.Equal(0, Tables("电汇格式列表_table1").Rows.Count)
                Click(Layouts, "Button1")
                Click(AddLayout, "Button1")
                ' Saving with no bank chosen fails before any other check.
                Assert.Equal("请选择所属行名!", Said())
                Type(AddLayout, "ComboBox2", "工商银行")
                Yes()
                Click(AddLayout, "Button2")
                Said()
                ' The Yes on Button2 filled default positions, such as 40 for 汇款省_Y.
                Assert.Equal("40", Shown(AddLayout, "汇款省_Y"))
                Check(AddLayout, "CheckBox6", True)
                ' The first tick of CheckBox6 asks for the spacing between amount places.
                Assert.Equal("请输入各金额位的间隔值一般为4或者5毫米", Said())
                Type(AddLayout, "TextBox3", "4")
                Type(AddLayout, "亿位_X", "150")
                Check(AddLayout, "CheckBox6", False)
                Check(AddLayout, "CheckBox6", True)
                ' With spacing 4 and 亿位_X 150, ticking again spreads the places: 千万 one step on at
                ' 154, 分 ten steps on at 150 + 10 × 4 = 190.
                Assert.Equal("154|190", Shows(AddLayout, "千万_X", "分位_X"))
                Type(AddLayout, "分位_Y", "60")
                Check(AddLayout, "CheckBox1", True)
                ' CheckBox1 copies 分位_Y to the other places' Y, so 亿位_Y now reads 60.
                Assert.Equal("60", Shown(AddLayout, "亿位_Y"))
                Click(AddLayout, "Button1")
                ' Save then stops at the empty 宽度.
                Assert.Equal("宽度不能为空,请检查", Said())
                Type(AddLayout, "长度", "230")
                Type(AddLayout, "宽度", "100")
                Click(AddLayout, "Button1")
                Assert.Equal("保存成功", Said())
                Assert.False(Forms(AddLayout).Opened)
                ' The layout is named after the bank and stored under that bank's 内码 3.
                Assert.Equal("工商银行-电汇单", Tables("电汇格式列表_table1").Rows(0)("格式名称"))
                Assert.Equal({154.0}, Db("电汇_pconf", "内码", "3", "千万_X"))
                ' A second layout for the same bank is refused; leaving drops it.
                Click(Layouts, "Button1")
                Type(AddLayout, "ComboBox2", "工商银行")
                Yes()
                Click(AddLayout, "Button2")
                Type(AddLayout, "长度", "230")
                Type(AddLayout, "宽度", "100")
                Click(AddLayout, "Button1")
                Assert.Contains("当前格式编号已经存在,不能重复添加,请修改!", Said())
                Yes()
                Click(AddLayout, "Button3")
                ' The refused second layout is dropped on leaving, and 电汇_pconf stays at three
                ' rows.
                Assert.Equal(3, Tables("电汇_pconf").Rows.Count)
            End Sub)
    End Sub

    <Fact>
    Public Sub EditRestoreDefaultsAndDelete()
        Run(Sub()
                ' Only the 内码 3 layout with its sizes is seeded; the cheque row shows later that
                ' deleting a layout leaves other tables alone.
                Start({"insert into [电汇_pconf] (内码, 格式名称, 长度, 宽度) values (?,?,?,?)", "3", "工商银行-电汇单", 230, 100}, {"insert into [支票] (编号) values (?)", "z261201-01"})
                Ribbon("电汇单打印格式")
                Click(Layouts, "Button2")
                Assert.Equal("3", Tables("电汇_pconf").Current("内码"))
                Yes()
                ' Button2 restores the default positions after a Yes, such as 163 for 亿位_X and 50
                ' for 汇款省_Y.
                Click(EditLayout, "Button2")
                Assert.Equal("163|50", Shows(EditLayout, "亿位_X", "汇款省_Y"))
                Type(EditLayout, "年_Y", "13")
                Type(EditLayout, "汇款省_Y", "51")
                ' 年_Y carries to 月_Y and 日_Y, and 汇款省_Y to the other province and city rows.
                Assert.Equal("13|13|51|51|51", Shows(EditLayout, "月_Y", "日_Y", "汇款市_Y", "汇入省_Y", "汇入市_Y"))
                Type(EditLayout, "TextBox1", "6")
                Check(EditLayout, "CheckBox6", True)
                Type(EditLayout, "分位_Y", "61")
                Check(EditLayout, "CheckBox5", True)
                Yes()
                Click(EditLayout, "Button1")
                Assert.Contains("参数修改成功", Said())
                ' With spacing 6, 分位_X works out to 163 + 10 × 6 = 223, and CheckBox5 copies 分位_Y
                ' 61 to 亿位_Y.
                Assert.Equal({223.0, 61.0}, Db("电汇_pconf", "内码", "3", "分位_X", "亿位_Y"))
                ' Alt+F12 leads to the defaults (row 88).
                Click(Layouts, "Button2")
                ' Alt+F12 warns first, then opens the defaults on the row of 内码 88.
                Key(EditLayout, Keys.Alt Or Keys.F12)
                Assert.Equal("修改此参数一定要慎重!", Said())
                Assert.Equal("88", Tables("电汇_pconf").Current("内码"))
                Type(Defaults, "年_X", "151")
                Yes()
                Click(Defaults, "Button2")
                Assert.Equal("当前配置参数已经修改,是否保存? | 保存成功", Said())
                Assert.Equal({151.0}, Db("电汇_pconf", "内码", "88", "年_X"))
                ' Leaving: with changes it asks and drops them, else it just closes.
                Type(EditLayout, "长度", "999")
                Yes()
                Click(EditLayout, "Button3")
                Assert.Equal("数据有变动,确认不保存退出吗?", Said())
                Assert.Empty(DataTables("电汇_pconf").Select("长度 = 999"))
                Click(Layouts, "Button2")
                ' Unchanged, Button3 closes the form without a question.
                Click(EditLayout, "Button3")
                Assert.False(Forms(EditLayout).Opened)
                Yes()
                Click(Layouts, "Button3")
                ' Deleting asks for confirmation and removes only the 内码 3 layout; the cheque row
                ' survives.
                Assert.Equal("确认删除当前格式吗?", Said())
                Assert.Null(DataTables("电汇_pconf").Find("内码 = '3'"))
                Assert.Equal(1, Tables("支票").Rows.Count)
            End Sub)
    End Sub
End Class
