' Jobs 7 to 9: customers, bank accounts, the bank list, purposes and the batch of cheque numbers.
Imports SWF = System.Windows.Forms

' Job 7: customers (客户列表, 客户资料, 客户资料修改; part 010_My on 客户列表_table1).
Public Class CustomerTests
    Private Shared ReadOnly Acme As Object() = {"insert into [客户资料] (单位名称, 开户行名称, 银行账号, 省, 市) values (?, ?, ?, ?, ?)", "甲公司", "工行东城支行", "6222001", "北京市", "东城区"}
    Private Shared ReadOnly Beta As Object() = {"insert into [客户资料] (单位名称) values (?)", "乙商行"}

    <Fact>
    Public Sub AddSaveSearchAndDeleteFromTheRibbon()
        Run(Sub()
                Start(Acme)
                Ribbon("客户资料")
                Assert.True(Forms("客户列表").Opened)
                Click("客户列表", "Button3")
                Assert.True(Forms("客户资料").Opened)
                Type("客户资料", "TextBox1", "丙公司")
                Type("客户资料", "TextBox9", "建行西城支行")
                Type("客户资料", "TextBox8", "6227002")
                Pick("客户资料", "ComboBox1", "河北省")
                Pick("客户资料", "ComboBox2", "保定市")
                Click("客户资料", "Button2")
                Assert.Equal({"保存成功"}, Messages)
                Assert.Equal("保定市", Sql("select 市 from [客户资料] where 单位名称 = ?", "丙公司"))
                Click("客户资料", "Button5")
                Assert.False(Forms("客户资料").Opened)

                Type("客户列表", "TextBox1", "丙")
                Click("客户列表", "Button1")
                Assert.Equal("丙公司", Assert.Single(Tables("客户列表_table1").Rows)("单位名称"))
                Type("客户列表", "TextBox1", "")
                Click("客户列表", "Button1")
                Tables("客户列表_table1").Position = 1
                Answers.Enqueue(SWF.DialogResult.Yes)
                Click("客户列表", "Button4")
                Assert.Equal("确认要删除当前客户资料吗?", Messages.Last())
                Assert.Equal("甲公司", Assert.Single(Tables("客户列表_table1").Rows)("单位名称"))
                Ribbon("保存全部数据")
                Assert.Equal(0L, Sql("select count(*) from [客户资料] where 单位名称 = ?", "丙公司"))
                Assert.Equal(1L, Sql("select count(*) from [客户资料]"))
            End Sub)
    End Sub
End Class
