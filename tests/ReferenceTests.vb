' Jobs 7 to 9: customers, bank accounts, the bank list, purposes and the batch of cheque numbers.

' Job 7: customers (客户列表, 客户资料, 客户资料修改; part 010_My on 客户列表_table1).
Public Class CustomerTests
    ''' <summary>
    ''' Drives the reference-data forms: customers, own bank accounts, the bank list, purposes and
    ''' the cheque-number batch. Each one is opened from the ribbon, its buttons are clicked, and
    ''' the test checks the messages, the table rows and the stored database rows. Tests seed rows
    ''' through Start and queue Yes before the click whose question it answers; with no Yes, the
    ''' question is declined. Acme is a complete company customer with province and city, and Beta
    ''' has a name only.
    ''' </summary>
    Private Shared ReadOnly Acme As Object() = {"insert into [客户资料] (单位名称, 开户行名称, 银行账号, 省, 市) values (?, ?, ?, ?, ?)", "甲公司", "工行东城支行", "6222001", "北京市", "东城区"}
    Private Shared ReadOnly Beta As Object() = {"insert into [客户资料] (单位名称) values (?)", "乙商行"}

    <Fact>
    Public Sub AddSaveSearchAndDeleteFromTheRibbon()
        Run(Sub()
                Start(Acme)
                Ribbon("客户资料")
                Assert.True(Forms("客户列表").Opened)
                ' Button3 of the list opens 客户资料 on a new customer.
                Click("客户列表", "Button3")
                Type("客户资料", "TextBox1", "丙公司")
                Type("客户资料", "TextBox9", "建行西城支行")
                Type("客户资料", "TextBox8", "6227002")
                Pick("客户资料", "ComboBox1", "河北省")
                Pick("客户资料", "ComboBox2", "保定市")
                Click("客户资料", "Button2")
                ' The save shows one message and writes at once, as the Sql read shows.
                Assert.Equal({"保存成功"}, Messages)
                Assert.Equal("保定市", Sql("select 市 from [客户资料] where 单位名称 = ?", "丙公司"))
                Click("客户资料", "Button5")
                Assert.False(Forms("客户资料").Opened)

                Type("客户列表", "TextBox1", "丙")
                Click("客户列表", "Button1")
                ' A search by part of the name lists only 丙公司.
                Assert.Equal("丙公司", Assert.Single(Tables("客户列表_table1").Rows)("单位名称"))
                Tables("客户列表_table1").Position = 0
                Yes()
                Click("客户列表", "Button4")
                Assert.Equal("确认要删除当前客户资料吗?", Last())
                Type("客户列表", "TextBox1", "")
                ' An empty search lists everything again, and after the delete only 甲公司 is left.
                Click("客户列表", "Button1")
                Assert.Equal("甲公司", Assert.Single(Tables("客户列表_table1").Rows)("单位名称"))
                Ribbon("保存全部数据")
                ' After 保存全部数据 the database holds only 甲公司's row.
                Assert.Equal(1L, Sql("select count(*) from [客户资料]"))
            End Sub)
    End Sub

    ' A company needs every field, a person (个人) only the name; the first empty one is named.
    <Fact>
    Public Sub SaveAsksForTheFirstMissingField()
        Run(Sub()
                Start()
                Ribbon("客户资料")
                Click("客户列表", "Button3")
                Type("客户资料", "TextBox1", "丁某")
                ' For a company the name alone is refused and the bank is asked for; once bank,
                ' account and province are given, the city is still missing.
                Click("客户资料", "Button2")
                Type("客户资料", "TextBox9", "农行")
                Type("客户资料", "TextBox8", "95599")
                Pick("客户资料", "ComboBox1", "天津市")
                Click("客户资料", "Button2")
                Assert.Equal({"请输入开户行", "请输入单位所在市"}, Messages)
                Assert.Equal(0L, Sql("select count(*) from [客户资料]"))
                ' CheckBox1 marks a person, so the name alone is enough.
                Check("客户资料", "CheckBox1", True)
                Click("客户资料", "Button2")
                Assert.Equal("保存成功", Last())
                Assert.Equal(1L, Sql("select count(*) from [客户资料]"))
                Click("客户资料", "Button1")
                Click("客户资料", "Button2")
                ' Button1 starts a new customer; saving it empty asks for the name and stores
                ' nothing more.
                Assert.Equal("请输入单位全称", Last())
                Assert.Equal(1L, Sql("select count(*) from [客户资料]"))
            End Sub)
    End Sub

    ' 客户资料 keeps an unsaved new customer: no second new row, no close; 退出 Yes or 删除 Yes
    ' drops it. 客户资料修改: 退出 Yes undoes the edits, 删除 asks first.
    <Fact>
    Public Sub UnsavedChangesGuardTheForms()
        Run(Sub()
                Start(Acme)
                Ribbon("客户资料")
                Click("客户列表", "Button3")
                Type("客户资料", "TextBox1", "戊公司")
                Click("客户资料", "Button1")
                Click("客户资料", "Button5")
                Forms("客户资料").BaseForm.Close()
                ' New is refused while unsaved, 退出 asks and is declined, and closing by X is
                ' refused.
                Assert.Equal({"请点击<保存>或者<删除>按钮!", "当前客户信息未保存确认退出?", "请先<保存>或者<删除>数据后再退出!"}, Messages)
                Assert.True(Forms("客户资料").Opened)
                ' Acme plus the unsaved new customer.
                Assert.Equal(2, Tables("客户资料").Rows.Count)
                Yes()
                Click("客户资料", "Button5")
                Assert.False(Forms("客户资料").Opened)
                ' 退出 with Yes drops the unsaved customer.
                Assert.Equal(1, Tables("客户资料").Rows.Count)
                Click("客户列表", "Button3")
                Yes()
                Click("客户资料", "Button3")
                Click("客户资料", "Button5")
                Assert.False(Forms("客户资料").Opened)
                ' Delete with Yes drops the new row, and 退出 then closes without another question.
                Assert.Equal(1, Tables("客户资料").Rows.Count)
                Assert.Equal("确认要删除当前客户资料吗?", Last())

                Click("客户列表", "Button2")
                ' Button2 opens 客户资料修改 on the current customer with its saved city.
                Assert.Equal("甲公司", Shown("客户资料修改", "TextBox1"))
                Assert.Equal("东城区", Shown("客户资料修改", "ComboBox2"))
                Type("客户资料修改", "TextBox1", "甲公司二")
                Forms("客户资料修改").BaseForm.Close()
                Assert.True(Forms("客户资料修改").Opened)
                Yes()
                Click("客户资料修改", "Button3")
                Assert.False(Forms("客户资料修改").Opened)
                ' X is refused; 退出 with Yes undoes the rename.
                Assert.Equal("甲公司", Tables("客户资料").Current("单位名称"))

                Click("客户列表", "Button2")
                Click("客户资料修改", "Button2")
                ' Delete asks first; with no Yes the row stays, and with Yes the only customer
                ' goes.
                Assert.Equal(1, Tables("客户资料").Rows.Count)
                Yes()
                Click("客户资料修改", "Button2")
                Assert.Equal(0, Tables("客户资料").Rows.Count)
                Assert.Equal("确认要删除当前客户资料吗?", Last())
            End Sub)
    End Sub

    ' The city list waits for a province, then holds that province's cities; a new province
    ' clears the city. Opening an existing customer keeps its city.
    <Fact>
    Public Sub CityListFollowsTheProvince()
        Run(Sub()
                Start(Acme)
                Ribbon("客户资料")
                Click("客户列表", "Button3")
                Enter("客户资料", "ComboBox2")
                ' Entering the city box before a province shows a hint.
                Assert.Equal({"请先选择所在的省再选择市!"}, Messages)
                Enter("客户资料", "ComboBox1")
                Assert.Contains("|上海市|", "|" & Offered("客户资料", "ComboBox1") & "|")
                Pick("客户资料", "ComboBox1", "上海市")
                Enter("客户资料", "ComboBox2")
                Assert.Contains("浦东新区", Offered("客户资料", "ComboBox2"))
                Assert.DoesNotContain("东城区", Offered("客户资料", "ComboBox2"))
                Yes()
                Click("客户资料", "Button5")

                Click("客户列表", "Button2")
                Assert.Equal("东城区", Tables("客户资料").Current("市"))
                Pick("客户资料修改", "ComboBox1", "天津市")
                ' Picking a new province empties the city in the row.
                Assert.Equal("", Tables("客户资料").Current("市"))
                Pick("客户资料修改", "ComboBox2", "南开区")
                Click("客户资料修改", "Button1")
                ' || joins province and city in one string.
                Assert.Equal("天津市南开区", Sql("select 省 || 市 from [客户资料]"))
            End Sub)
    End Sub

    ' A double-click in 客户列表 fills the open slip (cheque before credit voucher), else opens
    ' 客户资料修改 on that customer.
    <Fact>
    Public Sub DoubleClickPicksTheCustomerIntoTheOpenSlip()
        Run(Sub()
                Start(Acme, Beta)
                Ribbon("客户资料")
                ' With no slip form open, the double-click opens 客户资料修改 on row 1, 乙商行.
                DoubleClick("客户列表", "Table1", 1)
                Assert.True(Forms("客户资料修改").Opened)
                Assert.Equal("乙商行", Shown("客户资料修改", "TextBox1"))
                Click("客户资料修改", "Button3")
                Forms("客户列表").Close()

                Ribbon("新增贷记凭证")
                Click("贷记凭证录入", "Button9")
                DoubleClick("客户列表", "Table1", 0)
                Assert.False(Forms("客户列表").Opened)
                ' Button9 of the credit voucher opens the list; the double-click fills 收款人全称 and
                ' closes the list.
                Assert.Equal("甲公司", Tables("贷记凭证").Current("收款人全称"))

                Ribbon("新增支票")
                Click("票据录入", "Button5")
                DoubleClick("客户列表", "Table1", 1)
                Assert.Equal("乙商行", Tables("支票").Current("收款人"))
                Assert.Equal("乙商行", Shown("票据录入", "ComboBox3"))
                ' With both slips open the cheque gets the customer, and the credit voucher keeps
                ' 甲公司.
                Assert.Equal("甲公司", Tables("贷记凭证").Current("收款人全称"))
            End Sub)
    End Sub

    ' A saved person (个人) with no province or city closes at once: the empty boxes leave the row unchanged.
    <Fact>
    Public Sub ASavedPersonWithoutProvinceOrCityCloses()
        Run(Sub()
                Start()
                Ribbon("客户资料")
                Click("客户列表", "Button3")
                Type("客户资料", "TextBox1", "丁某")
                Check("客户资料", "CheckBox1", True)
                Click("客户资料", "Button2")
                Click("客户资料", "Button5")
                ' Exit after the save closes without asking, so 保存成功 is the only message.
                Assert.Equal({"保存成功"}, Messages)
                Assert.False(Forms("客户资料").Opened)
                Assert.Equal(1L, Sql("select count(*) from [客户资料]"))
            End Sub)
    End Sub

    ' Clicking back into the province box fills its list again and keeps the chosen city.
    <Fact>
    Public Sub EnteringTheProvinceAgainKeepsTheCity()
        Run(Sub()
                Start()
                Ribbon("客户资料")
                Click("客户列表", "Button3")
                Pick("客户资料", "ComboBox1", "河北省")
                Pick("客户资料", "ComboBox2", "保定市")
                Enter("客户资料", "ComboBox1")
                Assert.Equal("河北省|保定市", Shows("客户资料", "ComboBox1", "ComboBox2"))
                Assert.Equal("保定市", Tables("客户资料").Current("市"))
            End Sub)
    End Sub

    ' On empty tables, discarding the only new 开户行 or customer closes its form with no error box
    ' and stores nothing; 客户资料修改 with no customer closes too.
    <Fact>
    Public Sub DiscardingTheOnlyNewRowClosesQuietly()
        Run(Sub()
                Start()
                ' The form (and its ribbon button), its list, the list's 新增 and the form's 退出.
                For Each f In {({"开户行", "开户行列表", "Button2", "Button2"}), ({"客户资料", "客户列表", "Button3", "Button5"})}
                    Ribbon(f(0))
                    Click(f(1), f(2))
                    Type(f(0), "TextBox1", "临时")
                    ' Yes answers the exit question, which drops the new row.
                    Yes()
                    Click(f(0), f(3))
                    Assert.False(Forms(f(0)).Opened)
                Next
                Click("客户列表", "Button2")
                Forms("客户资料修改").BaseForm.Close()
                Assert.False(Forms("客户资料修改").Opened)
                ' On an empty table 客户资料修改 closes on X with no message; the two messages come from
                ' the two exits.
                Assert.Equal({"不保存退出?", "当前客户信息未保存确认退出?"}, Messages)
                Ribbon("保存全部数据")
                ' Both tables together hold 0 rows, so nothing was stored.
                Assert.Equal(0L, Sql("select (select count(*) from [开户行]) + (select count(*) from [客户资料])"))
            End Sub)
    End Sub
End Class

' Job 8: bank accounts (开户行列表, 开户行; part 003_My on 开户行列表_table1).
Public Class BankAccountTests
    ''' <summary>
    ''' First fills every field and Second only name, bank and account, so a search and the
    ''' double-click can tell them apart.
    ''' </summary>
    Private Shared ReadOnly First As Object() = {"insert into [开户行] (开户行名, 所属行, 银行账号, 单位名称, 地址, 省份, 城市) values (?, ?, ?, ?, ?, ?, ?)", "工行东城支行", "工行", "6222001", "本公司", "东大街1号", "北京市", "北京"}
    Private Shared ReadOnly Second As Object() = {"insert into [开户行] (开户行名, 所属行, 银行账号) values (?, ?, ?)", "建行西城支行", "建行", "6227002"}

    <Fact>
    Public Sub AddSaveSearchAndDeleteFromTheRibbon()
        Run(Sub()
                Start(First)
                Ribbon("开户行")
                Assert.True(Forms("开户行列表").Opened)
                Click("开户行列表", "Button2")
                Assert.True(Forms("开户行").Opened)
                Type("开户行", "TextBox1", "农行南开支行")
                Type("开户行", "TextBox4", "本公司")
                Type("开户行", "TextBox2", "95599001")
                Type("开户行", "TextBox5", "南京路2号")
                Type("开户行", "TextBox3", "天津市")
                Type("开户行", "TextBox6", "天津")
                Type("开户行", "ComboBox1", "农行")
                Click("开户行", "Button1")
                Assert.Equal({"数据保存成功"}, Messages)
                Assert.False(Forms("开户行").Opened)
                Assert.Equal("农行", Sql("select 所属行 from [开户行] where 银行账号 = ?", "95599001"))
                ' The save closes the form and writes at once; the list shows both accounts.
                Assert.Equal(2, Tables("开户行列表_table1").Rows.Count)

                Type("开户行列表", "TextBox1", "南开")
                Click("开户行列表", "Button1")
                Assert.Equal("95599001", Assert.Single(Tables("开户行列表_table1").Rows)("银行账号"))
                Tables("开户行列表_table1").Position = 0
                Yes()
                Click("开户行列表", "Button3")
                Assert.Equal("确认要删除当前前银行账户资料吗?", Last())
                Type("开户行列表", "TextBox1", "")
                Click("开户行列表", "Button1")
                Assert.Equal("工行东城支行", Assert.Single(Tables("开户行列表_table1").Rows)("开户行名"))
                Ribbon("保存全部数据")
                Assert.Equal(1L, Sql("select count(*) from [开户行]"))
            End Sub)
    End Sub

    ' Save names the first empty field and keeps the form; 退出 asks, X refuses, 退出 Yes drops
    ' the new account.
    <Fact>
    Public Sub SaveNeedsEveryFieldAndExitAsks()
        Run(Sub()
                Start(First)
                Ribbon("开户行")
                Click("开户行列表", "Button2")
                Click("开户行", "Button1")
                For Each box In {"TextBox1", "TextBox4", "TextBox2", "TextBox5", "TextBox3"}
                    Type("开户行", box, "x")
                Next
                Click("开户行", "Button1")
                Type("开户行", "TextBox6", "x")
                Click("开户行", "Button1")
                ' An empty save names 开户行名; with five boxes filled 城市 (TextBox6) is still missing;
                ' with TextBox6 filled the bank in ComboBox1 is still missing.
                Assert.Equal({"开户行名不能为空,请输入", "城市不能为空,请输入", "请输入所属行!"}, Messages)
                Assert.Equal(1L, Sql("select count(*) from [开户行]"))
                Click("开户行", "Button2")
                Forms("开户行").BaseForm.Close()
                ' Skip(3) passes over the three save messages.
                Assert.Equal({"不保存退出?", "请先<保存>数据后再退出!"}, Messages.Skip(3))
                Assert.True(Forms("开户行").Opened)
                Yes()
                Click("开户行", "Button2")
                Assert.False(Forms("开户行").Opened)
                Assert.Equal(1, Tables("开户行").Rows.Count)
                ' 退出 with Yes adds one question, making six messages.
                Assert.Equal(6, Messages.Count)
            End Sub)
    End Sub

    ' A double-click in 开户行列表 fills the first open form in the code's order (entry and edit
    ' forms before query forms), else opens 开户行 on that account.
    <Fact>
    Public Sub DoubleClickPicksTheAccountIntoTheOpenForm()
        Run(Sub()
                Start(First, Second)
                Ribbon("开户行")
                ' With no other form open, the double-click opens 开户行 on row 1.
                DoubleClick("开户行列表", "Table1", 1)
                Assert.True(Forms("开户行").Opened)
                Assert.Equal("6227002", Shown("开户行", "TextBox2"))
                Click("开户行", "Button2")
                Forms("开户行列表").Close()

                Ribbon("进账单查询")
                Click("进账单条件查询", "Button4")
                DoubleClick("开户行列表", "Table1", 0)
                Assert.False(Forms("开户行列表").Opened)
                ' Button4 of the query opens the list, and the pick fills its account and closes
                ' the list.
                Assert.Equal("6222001", Shown("进账单条件查询", "TextBox1"))

                Ribbon("新增电汇单")
                Click("电汇录入", "Button7")
                DoubleClick("开户行列表", "Table1", 1)
                Assert.Equal("6227002", Tables("电汇单").Current("汇款人_账号"))
                Assert.Equal("6227002", Shown("电汇录入", "汇款人账号"))
                ' The entry form 电汇录入 takes the pick ahead of the still-open query form, which
                ' keeps 6222001.
                Assert.Equal("6222001", Shown("进账单条件查询", "TextBox1"))
            End Sub)
    End Sub
End Class

' Job 9: the bank list (使用行维护 over 银行列表), purposes (用途维护 over 用途) and the batch of
' cheque numbers (批量录入 into 支票号码维护).
Public Class BankListAndPurposeTests
    ' Save wants a row and its 行简称; one unsaved row at a time; 退出 and X wait for the save.
    <Fact>
    Public Sub BankListAddSaveDeleteAndGuards()
        Run(Sub()
                Start()
                Ribbon("使用行维护")
                Click("使用行维护", "Button2")
                Click("使用行维护", "Button1")
                Click("使用行维护", "Button2")
                Click("使用行维护", "Button1")
                Type("使用行维护", "TextBox1", "12")
                Type("使用行维护", "TextBox2", "工行")
                Click("使用行维护", "Button4")
                ' Save with no row, add, save without 行简称, add again while unsaved, then exit
                ' while unsaved: four messages in that order.
                Assert.Equal({"当前无数据,请按增加行进行增加数据!", "请输行简称", "请点击<保存>或者<删除>按钮!", "请先保存修改数据后再退出!"}, Messages)
                Click("使用行维护", "Button2")
                Click("使用行维护", "Button1")
                Type("使用行维护", "TextBox1", "13")
                Type("使用行维护", "TextBox2", "建行")
                Click("使用行维护", "Button2")
                ' After save, add, typing and save, 工行 is stored with 序号 as the number 12.
                Assert.Equal(12L, Sql("select 序号 from [银行列表] where 行名 = ?", "工行"))

                Tables("银行列表").Position = 0
                Yes()
                Click("使用行维护", "Button3")
                Click("使用行维护", "Button4")
                ' Delete with Yes, then exit refused while the delete is unsaved.
                Assert.Equal({"确认要删此行吗?", "有未保存的数据,请先保存再退出"}, Messages.Skip(4))
                Assert.True(Forms("使用行维护").Opened)
                Click("使用行维护", "Button2")
                Click("使用行维护", "Button4")
                Assert.False(Forms("使用行维护").Opened)
                ' After the save, exit closes and only 建行 remains.
                Assert.Equal("建行", Sql("select group_concat(行名) from [银行列表]"))
            End Sub)
    End Sub

    ' A saved purpose is offered in the cheque's 用途 list.
    <Fact>
    Public Sub PurposeAddSaveDeleteAndTheSlipList()
        Run(Sub()
                Start(Purpose)
                Ribbon("用途维护")
                Click("用途维护", "Button1")
                Click("用途维护", "Button2")
                Click("用途维护", "Button1")
                Click("用途维护", "Button4")
                Type("用途维护", "TextBox5", "差旅费")
                Click("用途维护", "Button2")
                ' Add, save with no name, add again refused, exit refused, then the typed name is
                ' saved.
                Assert.Equal({"请输入种类名称", "请点击<保存>或者<删除>按钮!", "请先保存修改数据后再退出!", "保存成功"}, Messages)
                Tables("用途").Position = 0
                Click("用途维护", "Button3")
                ' The first delete has no Yes, so the seeded purpose and the new one both stay.
                Assert.Equal(2, Tables("用途").Rows.Count)
                Yes()
                Click("用途维护", "Button3")
                Forms("用途维护").BaseForm.Close()
                Assert.Equal({"确认要删除用途吗?", "确认要删除用途吗?", "有未保存的数据,请先保存再退出"}, Messages.Skip(4))
                Click("用途维护", "Button2")
                Click("用途维护", "Button5")
                Assert.False(Forms("用途维护").Opened)
                ' After a delete with Yes, X refused, then save and close, only 差旅费 remains.
                Assert.Equal("差旅费", Sql("select group_concat(用途) from [用途]"))

                Ribbon("新增支票")
                Enter("票据录入", "ComboBox2")
                ' The cheque's purpose list offers only the saved 差旅费.
                Assert.Equal("差旅费", Offered("票据录入", "ComboBox2"))
            End Sub)
    End Sub

    ' 批量录入 adds one unsaved number per step from start to end, keeping the leading zeros.
    <Fact>
    Public Sub BatchAddsTheNumberRange()
        Run(Sub()
                Start({"insert into [开户行] (开户行名, 所属行, 银行账号) values (?, ?, ?), (?, ?, ?)", "工行东城支行", "工行", "6222001", "建行西城支行", "建行", "6227002"})
                Ribbon("支票号码维护")
                Click("支票号码维护", "Button3")
                Assert.True(Forms("批量录入").Opened)
                Pick("批量录入", "ComboBox3", "工行")
                Pick("批量录入", "ComboBox1", "6222001")
                ' Choosing 工行 in ComboBox3 limits ComboBox1 to that bank's account.
                Assert.Equal("6222001", Offered("批量录入", "ComboBox1"))
                ' Without a cheque type the batch is refused.
                Click("批量录入", "Button1")
                Pick("批量录入", "ComboBox2", "转账支票")
                Type("批量录入", "TextBox1", "0098")
                Type("批量录入", "TextBox2", "0102")
                Click("批量录入", "Button1")
                Assert.Equal({"支票类型不能为空,请检查", "批量增加完成,稍后请保存数据!"}, Messages)
                Assert.False(Forms("批量录入").Opened)
                Dim rows = Tables("支票号码维护_table1").Rows.Select(Function(r) CStr(r("支票号码")) & r("所属行") & r("开户行账号") & r("支票类型")).OrderBy(Function(s) s)
                ' 0098 to 0102 gives five numbers that keep their leading zeros, 0098 through
                ' 0102, each with the chosen bank, account and type.
                Assert.Equal({"0098工行6222001转账支票", "0099工行6222001转账支票", "0100工行6222001转账支票", "0101工行6222001转账支票", "0102工行6222001转账支票"}, rows)
                ' The batch rows stay unsaved until a later save, so the database still has none.
                Assert.Equal(0L, Sql("select count(*) from [支票号码]"))
            End Sub)
    End Sub
End Class
