' The grids of the forms: rows picked, edited under a filter, shown afresh on each opening, ticked.
Imports SWF = System.Windows.Forms

Public Class ViewTests
    ' Row 2 of a layout list, clicked or reached with the Down key, is the layout that 修改格式 edits and 删除格式 deletes.
    <Fact> Public Sub TheSecondLayoutOfAListIsPickedEditedAndDeleted()
        Run(Sub()
            Start(Layout("301", 0, 0), Layout("302", 0, 0), LayoutRow("电汇_pconf", "88", "1"), LayoutRow("电汇_pconf", "88", "2"),
                  LayoutRow("贷记_pconf", "88", "1"), LayoutRow("贷记_pconf", "88", "2"), LayoutRow("进账_pconf", "88", "1"), LayoutRow("进账_pconf", "88", "2"))
            Ribbon("支票打印格式")
            ClickRow(Fmt, "Table1", 1)
            Click(Fmt, "Button2")
            Type(ModF, "千万_X", "170")
            Yes()
            Click(ModF, "Button4")
            Assert.Equal({170.0, 169.0}, {Db(Pconf, "内码", "302", "千万_X")(0), Db(Pconf, "内码", "301", "千万_X")(0)})
            ClickRow(Fmt, "Table1", 1)
            Yes()
            Click(Fmt, "Button3")
            Assert.Equal("301", Listed("格式列表_table1", "内码"))
            For Each l In {("电汇单打印格式", "电汇格式列表", "电汇_pconf"), ("贷记凭证打印格式", "贷记格式列表", "贷记_pconf"), ("进账单打印格式", "进账格式列表", "进账_pconf")}
                Ribbon(l.Item1)
                Key(l.Item2, SWF.Keys.Down, "Table1")
                Assert.Equal("2", Tables(l.Item3).Current("内码"))
            Next
        End Sub)
    End Sub

    ' 进账单修改列表 filtered by the payee bank: a slip moved to another bank stays listed and current, and gets the new 内码.
    <Fact> Public Sub ASlipEditedOutOfTheListFilterIsTheOneSaved()
        Run(Sub()
            Dim slip = Function(no As String) New Object() {"insert into [进账单] (编号, 开票日期, 出票人_全称, 出票人_账号, 出票人_开户行, 收款人_全称, 收款人_账号, 收款人_开户行, 金额, 内码, 票据种类, 票据张数, 票据号码) values (?,?,?,?,?,?,?,?,?,?,?,?,?)",
                                                          no, Date.Today, "甲公司", "8888", "建行城东支行", "本公司", "6222001", "工行城中支行", 100, "3", "转账支票", 1, "Z01"}
            Start(Account, {"insert into [开户行] (开户行名, 单位名称, 银行账号, 所属行) values (?,?,?,?)", "农行东门支行", "本公司", "6228009", "农业银行"}, Icbc,
                  {"insert into [银行列表] (序号, 行名) values (?,?)", 5, "农业银行"}, slip("j1"), slip("j2"))
            Const L = "进账单修改列表", E = "进账单修改"
            Ribbon(L)
            Click(L, "RadioButton3")
            Choose(L, "ComboBox1", "工行城中支行")
            ClickRow(L, "Table1", 1)
            Click(L, "Button6")
            Click(E, "Button8")
            DoubleClick("开户行列表", "Table1", 1)
            Click(E, "Button1")
            Assert.Equal({"5", "3", "j1", "j2,j1"}, {Db("进账单", "编号", "j1", "内码")(0), Db("进账单", "编号", "j2", "内码")(0), Tables("进账单").Current("编号"), Listed(L & "_table1", "编号")})
        End Sub)
    End Sub

    ' A list reopened shows all its rows, and the slip forms follow the row it highlights.
    <Fact> Public Sub AReopenedListShowsItsRowsAfresh()
        Run(Sub()
            Start(Basics({"insert into [开户行] (开户行名, 银行账号) values (?,?)", "农行", "7000"}, Cheque(1, 0, "甲公司", 100), Cheque(2, 1, "乙公司", 200)))
            Ribbon("开户行")
            Type("开户行列表", "TextBox1", "农行")
            Click("开户行列表", "Button1")
            Forms("开户行列表").Close()
            Ribbon("开户行")
            Assert.Equal({"", "工行城中支行,农行"}, {Shown("开户行列表", "TextBox1"), Listed("开户行列表_table1", "开户行名")})
            Ribbon(Lst)
            Dim first = Tables(Grid).Rows(0)("编号")
            ClickRow(Lst, "Table1", 1)
            Click(Lst, "Button9")
            Ribbon(Lst)
            Click(Lst, "Button5")
            Assert.Equal({0, first}, {Tables(Grid).Position, Tables("支票").Current("编号")})
        End Sub)
    End Sub

    ' A click in the 选 box of a row ticks it, and the grid shows the tick; a second click clears it.
    <Fact> Public Sub ATickShowsAndASecondClickClearsIt()
        Run(Sub()
            Start(Basics(Cheque(1, 0, "甲公司", 100)))
            Ribbon(Lst)
            Dim box = CType(Ctl(Lst, "Table1").Base, SWF.DataGridView)(0, 0)
            Dim seen As New List(Of Object)
            For i = 1 To 2
                ClickRow(Lst, "Table1", 0, tick:=True)
                seen.Add(box.Value)
                seen.Add(Tables(Grid).GetCheckedRows().Count)
            Next
            Assert.Equal({True, 1, False, 0}, seen)
        End Sub)
    End Sub
End Class
