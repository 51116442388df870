' The table parts on their tables' events: numbering, look-ups, cheque numbers, list tables.
Public Class TableTests
    <Fact>
    Public Sub NewSlipsAreDatedTodayAndNumberedPerDate()
        Run(Sub()
                Start()
                For Each kind In {("支票", "z"), ("电汇单", "d"), ("进账单", "j"), ("贷记凭证", "d")}
                    Dim t = Tables(kind.Item1)
                    Dim first = t.AddNew()
                    Dim second = t.AddNew()
                    Assert.Equal(Date.Today, CDate(second("开票日期")))
                    Assert.Equal(Numbered(kind.Item2, 1), first("编号"))
                    Assert.Equal(Numbered(kind.Item2, 2), second("编号"))
                    ' Writing a new date renumbers the slip: the prefix, the new date as yyMMdd,
                    ' then a two-digit sequence that starts at 01 because no slip holds that date
                    ' yet.
                    second("开票日期") = New Date(2026, 3, 14)
                    Assert.Equal(kind.Item2 & "260314-01", second("编号"))
                    ' Moved to a day with a numbered slip, a slip takes that day's next number; the same date written
                    ' again, as a bound box writes it (as text: an equal value raises no event), keeps both numbers.
                    first("开票日期") = New Date(2026, 3, 14)
                    ' A text value equal to the stored date must count as no change, since the
                    ' assertion below expects both numbers to survive these three writes.
                    first("开票日期") = "2026-03-14"
                    second("开票日期") = "2026-03-14"
                    ' The first slip moved to the date second, so it took 02 after the second
                    ' slip's 01.
                    Assert.Equal({kind.Item2 & "260314-02", kind.Item2 & "260314-01"}, {first("编号"), second("编号")})
                Next
            End Sub)
    End Sub

    <Fact>
    Public Sub LookUpsFillTheSlipAndNoMatchLeavesIt()
        Run(Sub()
                ' Account and Customer seed the account and customer rows that every look-up below
                ' reads.
                Start(Account, Customer)
                Dim cheque = Tables("支票").AddNew()
                cheque("付款行账号") = "6222001"
                Assert.Equal("工行城中支行", cheque("付款行"))
                Assert.Equal("工商银行", cheque("所属行"))
                ' An account number with no match leaves the bank found earlier in place rather
                ' than clearing it.
                cheque("付款行账号") = "0000"
                Assert.Equal("工行城中支行", cheque("付款行"))

                Dim wire = Tables("电汇单").AddNew()
                wire("汇款人_账号") = "6222001"
                ' Both sides of the wire are filled: the remitter from our account number, the
                ' payee from the customer name.
                wire("收款人_全称") = "甲公司"
                Assert.Equal({"本公司", "工行城中支行", "江苏", "南京"}, {wire("汇款人_全称"), wire("汇款人_行名"), wire("汇款人_省"), wire("汇款人_市")})
                Assert.Equal({"8888", "建行城东支行", "杭州"}, {wire("收款人_账号"), wire("收款人_行名"), wire("收款人_市")})

                Dim deposit = Tables("进账单").AddNew()
                deposit("出票人_全称") = "甲公司"
                deposit("收款人_账号") = "6222001"
                Assert.Equal({"建行城东支行", "8888", "工行城中支行", "本公司"}, {deposit("出票人_开户行"), deposit("出票人_账号"), deposit("收款人_开户行"), deposit("收款人_全称")})
                deposit("出票人_全称") = "乙公司"
                Assert.Equal("8888", deposit("出票人_账号"))

                ' 贷记凭证 names its fields without underscores but is expected to fill the same four
                ' values as 进账单.
                Dim credit = Tables("贷记凭证").AddNew()
                credit("收款人全称") = "甲公司"
                credit("付款人账号") = "6222001"
                Assert.Equal({"建行城东支行", "8888", "工行城中支行", "本公司"}, {credit("收款人开户行"), credit("收款人账号"), credit("付款人开户行"), credit("付款人全称")})
            End Sub)
    End Sub

    <Fact>
    Public Sub ChangingAChequeNumberReleasesTheOldOne()
        Run(Sub()
                ' One cheque number, 10001, is seeded as already used and issued to 甲公司, so the
                ' release can be seen on its row.
                Start({"insert into [支票号码] (开户行账号, 支票号码, 支票类型, 使用否, 开具单位) values (?,?,?,?,?)", "6222001", "10001", "转账支票", True, "甲公司"})
                Dim cheque = Tables("支票").AddNew()
                cheque("支票号码") = "10001"
                ' Leaving 10001 for another number must clear its 使用否 flag and empty 开具单位, after a
                ' confirmation message.
                cheque("支票号码") = "10002"
                Dim old = DataTables("支票号码").Find("支票号码 = '10001'")
                Assert.Equal(False, old("使用否"))
                Assert.Equal("", old("开具单位"))
                Assert.Contains("支票号码已经变更确认吗?", Messages)
                ' 10001 is marked used again so the last step starts from a used number on the
                ' slip.
                old("使用否") = True
                cheque("支票号码") = "10001"
                ' After the 类别 change away from the seeded 转账支票 type, the slip's number is cleared
                ' and 10001 is left unused.
                cheque("类别") = "现金支票"
                Assert.Equal("", cheque("支票号码"))
                Assert.Equal(False, old("使用否"))
            End Sub)
    End Sub

    <Fact>
    Public Sub AListTableMovesItsSourceToTheSameRecord()
        Run(Sub()
                ' The two cheques get distinct payees, so the current record of 支票 shows which row
                ' the list points at.
                Start({"insert into [支票] (编号, 开票日期, 收款人) values (?,?,?)", "z261201-01", Date.Today, "甲"},
                      {"insert into [支票] (编号, 开票日期, 收款人) values (?,?,?)", "z261201-02", Date.Today, "乙"},
                      Account, {"insert into [开户行] (开户行名, 银行账号) values (?,?)", "农行", "7000"})
                Ribbon("支票修改列表")
                Dim list = Tables("支票修改列表_table1")
                ' Sorting by 编号 fixes which slip sits at positions 0 and 1, whatever the insert
                ' order.
                list.Sort = "编号"
                list.Position = 1
                Assert.Equal("乙", Tables("支票").Current("收款人"))
                list.Position = 0
                Assert.Equal("甲", Tables("支票").Current("收款人"))

                ' The same following of position is checked on the 开户行 list, which holds the 农行
                ' row besides the Account seed.
                Forms("开户行列表").Open()
                Tables("开户行列表_table1").Position = 1
                Assert.Equal(Tables("开户行列表_table1").Current("银行账号"), Tables("开户行").Current("银行账号"))
            End Sub)
    End Sub
End Class
