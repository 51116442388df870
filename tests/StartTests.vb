' Job 1: the start.
Public Class StartTests
    <Fact>
    Public Sub StartOpensTheBackgroundAndCountsTheSlips()
        Run(Sub()
                ' Start takes each array as an SQL statement followed by its parameters, so this
                ' seeds one [支票] row and one [进账单] row; the status text then expects counts of 1,
                ' 0 and 1 for the three slip kinds.
                Start({"insert into [支票] (编号, 开票日期) values (?, ?)", "z261201-01", New Date(2026, 12, 1)},
                      {"insert into [进账单] (编号) values (?)", "j261201-01"})
                Assert.True(Forms("背景").Opened)
                Assert.False(Forms("登陆密码").Opened)
                Assert.Contains("支票(1)张", Status(2))
                Assert.Contains("电汇凭证:(0)张", Status(2))
                Assert.Contains("进账单:(1)张", Status(2))
                Assert.Equal("提示:本软件尚未注册,已经使用2次!", Status(3))
                Assert.Same(Tables("支票"), MainTable)
                Assert.False(RibbonTabs("业务处理")("关于")("return").Visible)
            End Sub)
    End Sub

    <Fact>
    Public Sub WithPasswordsOnTheLoginOpensAndInitWaits()
        Run(Sub()
                Start(Setting("启用密码", "是"))
                Assert.True(Forms("登陆密码").Opened)
                Assert.False(Forms("背景").Opened)
                Assert.Equal("", Status(3))
            End Sub)
    End Sub
End Class
