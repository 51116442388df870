' Jobs 2 to 6: login, registration, settings, passwords and the ribbon commands, run as a user
' runs them from the program's start.
Imports SWF = System.Windows.Forms

Friend Module Sys
    ''' <summary>
    ''' Hashes with the program's own EncryptFunction.MD5Encrypt, so tests can compare a stored
    ''' password column with the exact text the program writes.
    ''' </summary>
    Public Function Md5(text As String) As String
        Return EncryptFunction.MD5Encrypt(text)
    End Function

    ''' <summary>
    ''' Reads one 列值 from [系统设置] by its 列名; tests use it to check what a form actually wrote to the
    ''' database.
    ''' </summary>
    Public Function Value(name As String) As Object
        Return Sql("select 列值 from [系统设置] where 列名 = ?", name)
    End Function

    ''' <summary>
    ''' Seeds both settings a password login needs: the 启用密码 flag set to 是 and the hashed password,
    ''' stored as the program stores it.
    ''' </summary>
    Public Function WithPassword(password As String) As Object()()
        Return {Setting("启用密码", "是"), Setting("密码", Md5(password))}
    End Function
End Module

' Job 2: the login form.
Public Class LoginTests
    <Fact>
    Public Sub TheRightPasswordRunsInitAndOpensTheBackground()
        Run(Sub()
                Start(WithPassword("abc"))
                Type("登陆密码", "TextBox1", "abc")
                Click("登陆密码", "Button1")
                Assert.Empty(Messages)
                Assert.False(Forms("登陆密码").Opened)
                Assert.True(Forms("背景").Opened)
                Assert.Equal("提示:本软件尚未注册,已经使用2次!", Status(3))
            End Sub)
    End Sub

    <Fact>
    Public Sub AnEmptyPasswordIsAskedForAndTheThirdWrongOneEndsTheProgram()
        Run(Sub()
                Start(WithPassword("abc"))
                ' An empty password only asks for one and does not count as a wrong try: the two
                ' wrong clicks that follow leave 2 and then 1 chances, and the third wrong click
                ' ends the program.
                Click("登陆密码", "Button1")
                Type("登陆密码", "TextBox1", "abd")
                Click("登陆密码", "Button1")
                Click("登陆密码", "Button1")
                Assert.Equal({"请输入密码", "您输入的密码不正确,请重新输入!您还有2次机会!", "您输入的密码不正确,请重新输入!您还有1次机会!"}, Messages)
                Assert.True(Forms("登陆密码").Opened)
                Assert.False(Host.Exited)
                Click("登陆密码", "Button1")
                ' The message on the third wrong try comes with the exit, and the background never
                ' opens.
                Assert.Equal("对不起,您输入的密码错误次数已经达到3次,系统将自动退出", Last())
                Assert.True(Host.Exited)
                Assert.False(Forms("背景").Opened)
            End Sub)
    End Sub

    <Fact>
    Public Sub ItsExitButtonEndsTheProgram()
        Run(Sub()
                Start(WithPassword("abc"))
                ' Button2 ends the program without looking at the password box.
                Click("登陆密码", "Button2")
                Assert.True(Host.Exited)
            End Sub)
    End Sub

    ' The login holds the program: the ribbon opens nothing until the right password is in.
    <Fact>
    Public Sub TheRibbonWaitsForTheRightPassword()
        Run(Sub()
                Start(WithPassword("abc"))
                ' Before login the ribbon command has no effect; the same command opens the form
                ' once the password is accepted.
                Ribbon("系统设置")
                Assert.False(Forms("系统设置").Opened)
                Type("登陆密码", "TextBox1", "abc")
                Click("登陆密码", "Button1")
                Assert.True(Forms("背景").Opened)
                Assert.Equal("提示:本软件尚未注册,已经使用2次!", Status(3))
                Ribbon("系统设置")
                Assert.True(Forms("系统设置").Opened)
            End Sub)
    End Sub
End Class

' Job 3: registration. The code is stored, the licence check stays: the next start is unregistered.
Public Class RegistrationTests
    <Fact>
    Public Sub TheCodeIsStoredButTheNextStartIsStillUnregistered()
        Run(Sub()
                ' The returned folder is kept so the host can be started again on the same data.
                Dim folder = Start(Setting("单位名称", "甲公司"))
                Ribbon("软件注册")
                Assert.Equal(GlobalProperties.ComputerId, Shown("软件注册", "mid"))
                Assert.Equal("甲公司", Shown("软件注册", "tb_dwmc"))
                Assert.Equal("申请用户注册码", Shown("软件注册", "Button3"))
                Assert.False(Ctl("软件注册", "PictureBox1").Visible)
                ' The apostrophe in the code is read back unchanged from the database, as the
                ' check on 注册码 below shows.
                Type("软件注册", "sid", "AB'12")
                Click("软件注册", "Button1")
                Assert.Equal({"请重新登陆本系统,判断授权码是否有效!"}, Messages)
                Assert.False(Forms("软件注册").Opened)
                Assert.Equal("AB'12", Value("注册码"))

                ' A second start on the same folder, followed by Pump, raises the usage count from
                ' 2 to 3, while reg stays false even though a code is stored.
                Host.Start(folder)
                Pump()
                Assert.False(CBool(Vars("reg")))
                Assert.Equal("提示:本软件尚未注册,已经使用3次!", Status(3))
                Assert.Equal("提示:本软件尚未注册!金额超过5000会有水印", Shown("背景", "Label3"))
                Ribbon("新增支票")
                ' While unregistered, the entry form's title ends with the zcts text.
                Assert.EndsWith(CStr(Vars("zcts")), Forms("票据录入").Text)
                Ribbon("软件注册")
                ' Reopening the form shows the stored code, and Button1 stays enabled so another
                ' code can be entered.
                Assert.Equal("AB'12", Shown("软件注册", "sid"))
                Assert.True(Ctl("软件注册", "Button1").Enabled)
            End Sub)
    End Sub

    <Fact>
    Public Sub FromTheThirtyFirstStartTheTrialPromptOpensTheRegistration()
        Run(Sub()
                Dim folder = Start()
                Assert.Empty(Messages)
                Assert.False(Forms("软件注册").Opened)
                ' Writing Count=31 sets the counter. The next start shows 32, and at that count
                ' the trial message appears and the registration form opens; the first start, at
                ' count 2, showed neither.
                IO.File.WriteAllText(folder & "ProjectConfig.txt", "Count=31")
                Host.Start(folder)
                Pump()
                Assert.Equal({"软件未注册前,每次登陆将出现提示注册窗口,软件功能无限制,但打印单据金额超过5000元时会有未注册水印,如需注册请联系作者"}, Messages)
                Assert.True(Forms("软件注册").Opened)
                Assert.Equal("提示:本软件尚未注册,已经使用32次!", Status(3))
            End Sub)
    End Sub

    <Fact>
    Public Sub AnEmptyCodeOrCompanyNameIsRefused()
        Run(Sub()
                Start()
                Ribbon("软件注册")
                ' The first click, with no code, asks for one. The second has a code but no
                ' company name and is refused too, so 注册码 stays empty.
                Click("软件注册", "Button1")
                Type("软件注册", "sid", "X1")
                Click("软件注册", "Button1")
                Assert.Equal({"请输入注册码", "单位名称为空,请到系统设置处输入单位名称,一经注册单位名称不允许修改!"}, Messages)
                Assert.True(Forms("软件注册").Opened)
                Assert.Equal("", Value("注册码"))
            End Sub)
    End Sub

    <Fact>
    Public Sub CtrlF12OpensTheCodeConfirmation()
        Run(Sub()
                Start()
                Ribbon("软件注册")
                ' F12 alone does nothing; only Control plus F12 opens the code confirmation form.
                Key("软件注册", SWF.Keys.F12)
                Assert.False(Forms("注册密码确认").Opened)
                Key("软件注册", SWF.Keys.Control Or SWF.Keys.F12)
                Assert.True(Forms("注册密码确认").Opened)
                Assert.Empty(Messages)
            End Sub)
    End Sub

    <Fact>
    Public Sub TheRequestIsWrittenAndOpenedOnlyWithACompanyName()
        Run(Sub()
                Start()
                Ribbon("软件注册")
                ' Clearing the launch list means only launches caused by this test's clicks are
                ' counted.
                Process.Started.Clear()
                Click("软件注册", "Button3")
                ' With no company name the request is refused and nothing is launched.
                Assert.Equal({"请到系统设置处维护好单位全称再进行注册或者保存!"}, Messages)
                Assert.Empty(Process.Started)
                Messages.Clear()
                ' The form is closed and reopened so it reloads the company name just written by
                ' SQL.
                Forms("软件注册").Close()
                Sql("update [系统设置] set 列值 = ? where 列名 = ?", "甲公司", "单位名称")
                Ribbon("软件注册")
                Click("软件注册", "Button3")
                Assert.Single(Messages)
                ' The single launched item is the request file's path; it is read, then deleted,
                ' and must hold the company name and the machine id.
                Dim request = Process.Started.Single()
                Assert.Contains("用户注册申请信息", request)
                Dim text = IO.File.ReadAllText(request)
                IO.File.Delete(request)
                Assert.Contains("单位名称:甲公司", text)
                Assert.Contains("机器码:" & GlobalProperties.ComputerId, text)
            End Sub)
    End Sub
End Class

' Job 4: the settings form.
Public Class SettingsTests
    <Fact>
    Public Sub SettingsLoadAndSave()
        Run(Sub()
                ' 显示零 set to 是 shows as cb_dy ticked. The save below confirms the pairing: cb_dy
                ' writes 显示零 and cb_xszf writes 显示作废单据.
                Start(Setting("单位名称", "甲公司"), Setting("显示零", "是"), Setting("默认打印机", "P1"))
                Ribbon("系统设置")
                Assert.Equal("甲公司", Shown("系统设置", "TextBox1"))
                Assert.Equal("P1", Shown("系统设置", "ComboBox1"))
                Assert.True(CType(Ctl("系统设置", "cb_dy"), Object).Checked)
                Assert.False(CType(Ctl("系统设置", "cb_xszf"), Object).Checked)
                Assert.False(CType(Ctl("系统设置", "mm"), Object).Checked)
                Assert.False(Ctl("系统设置", "xgmm").Visible)
                Assert.False(Ctl("系统设置", "qcmm").Visible)
                ' Entering ComboBox1 fills its list with the installed printers, compared here
                ' joined by "|".
                Enter("系统设置", "ComboBox1")
                Assert.Equal(String.Join("|", GlobalProperties.InstalledPrinters), Offered("系统设置", "ComboBox1"))

                Type("系统设置", "TextBox1", "乙公司")
                Check("系统设置", "cb_dy", False)
                Check("系统设置", "cb_xszf", True)
                Type("系统设置", "ComboBox1", "P2")
                ' Yes is queued before the click, so it answers the company-name confirmation that
                ' the save raises when the name changes.
                Yes()
                Click("系统设置", "Button1")
                ' The confirmation shows the new name on its own line, then the save is reported
                ' and the form closes.
                Assert.Equal({"您的单位名称是:" & vbCrLf & "乙公司", "设置已保存"}, Messages)
                Assert.False(Forms("系统设置").Opened)
                Assert.Equal({"乙公司", "否", "是", "P2"}, {"单位名称", "显示零", "显示作废单据", "默认打印机"}.Select(Function(n) CStr(Value(n))))
            End Sub)
    End Sub

    <Fact>
    Public Sub AnEmptyNameARefusedNameOrNoPrinterStopTheSave()
        Run(Sub()
                Start(Setting("单位名称", "甲公司"))
                Ribbon("系统设置")
                Type("系统设置", "TextBox1", "")
                Click("系统设置", "Button1")
                ' An empty company name stops the save before anything is written.
                Assert.Equal({"请输入单位名称@"}, Messages)

                Type("系统设置", "TextBox1", "乙公司")
                Check("系统设置", "cb_dy", True)
                ' No Yes is queued, so the name confirmation is declined, and neither the name nor
                ' 显示零 is written.
                Click("系统设置", "Button1")
                Assert.Equal("您的单位名称是:" & vbCrLf & "乙公司", Last())
                Assert.Equal({"甲公司", "否"}, {CStr(Value("单位名称")), CStr(Value("显示零"))})

                ' Same name, no printer: the flags are written, then the printer stops the save.
                Type("系统设置", "TextBox1", "甲公司")
                Click("系统设置", "Button1")
                Assert.Equal("未指定默认打印机,请指定!", Last())
                ' Three messages in all shows that the unchanged name raised no confirmation on
                ' this click.
                Assert.Equal(3, Messages.Count)
                Assert.True(Forms("系统设置").Opened)
                Assert.Equal({"是", ""}, {CStr(Value("显示零")), CStr(Value("默认打印机"))})
            End Sub)
    End Sub
End Class

' Job 5: set, change and clear the password.
Public Class PasswordTests
    <Fact>
    Public Sub TickingThePasswordBoxSetsANewPassword()
        Run(Sub()
                Start()
                Ribbon("系统设置")
                ' Clicking mm while no password is set opens the new-password form.
                Click("系统设置", "mm")
                Assert.True(Forms("新密码").Opened)
                Type("新密码", "TextBox1", "pw1")
                Type("新密码", "TextBox2", "pw1")
                Click("新密码", "Button1")
                Assert.Equal({"密码修改成功"}, Messages)
                Assert.False(Forms("新密码").Opened)
                ' A successful save writes both the hash and the 启用密码 flag.
                Assert.Equal({Md5("pw1"), "是"}, {CStr(Value("密码")), CStr(Value("启用密码"))})
            End Sub)
    End Sub

    <Fact>
    Public Sub ANewPasswordIsTypedTwiceAndCancelUnticksTheBox()
        Run(Sub()
                Start()
                Ribbon("系统设置")
                Click("系统设置", "mm")
                Type("新密码", "TextBox1", "pw1")
                ' With the second box empty the form asks for the new password; with the boxes
                ' different it refuses. Neither column is written in either case.
                Click("新密码", "Button1")
                Type("新密码", "TextBox2", "pw2")
                Click("新密码", "Button1")
                Assert.Equal({"请输入新密码!", "输入的二次密码不一致,请重新输入!"}, Messages)
                Assert.Equal({"", "否"}, {CStr(Value("密码")), CStr(Value("启用密码"))})
                ' Button2 cancels, closes the form and unticks mm on the settings form.
                Click("新密码", "Button2")
                Assert.False(Forms("新密码").Opened)
                Assert.False(CType(Ctl("系统设置", "mm"), Object).Checked)
            End Sub)
    End Sub

    <Fact>
    Public Sub WithoutPasswordsTheRibbonOnlyTellsWhereToTurnThemOn()
        Run(Sub()
                Start()
                ' Without password login the ribbon command only shows where to turn it on and
                ' opens no form.
                Ribbon("修改密码")
                Assert.Equal({"系统当前未设置使用密码登陆,如需启用,请到<系统设置>中启用!"}, Messages)
                Assert.False(Forms("修改密码").Opened)
            End Sub)
    End Sub

    <Fact>
    Public Sub TheRibbonChangesThePassword()
        Run(Sub()
                Start(WithPassword("abc"))
                Type("登陆密码", "TextBox1", "abc")
                Click("登陆密码", "Button1")
                Ribbon("修改密码")
                Type("修改密码", "TextBox1", "abc")
                Type("修改密码", "TextBox2", "new")
                Type("修改密码", "TextBox3", "new")
                Click("修改密码", "Button1")
                Assert.Equal({"密码修改成功!"}, Messages)
                Assert.False(Forms("修改密码").Opened)
                Assert.Equal(Md5("new"), Value("密码"))
            End Sub)
    End Sub

    <Fact>
    Public Sub AChangeNeedsAllThreeBoxesMatchingNewOnesAndTheOldPassword()
        Run(Sub()
                Start(WithPassword("abc"))
                Type("登陆密码", "TextBox1", "abc")
                Click("登陆密码", "Button1")
                Ribbon("修改密码")
                ' Each click fills one more box, which exposes the checks in order: old password
                ' empty, new empty, repeat empty, the two new ones differing, and last a wrong old
                ' password once the new ones match. The stored hash never changes.
                Click("修改密码", "Button1")
                Type("修改密码", "TextBox1", "abc")
                Click("修改密码", "Button1")
                Type("修改密码", "TextBox2", "new")
                Click("修改密码", "Button1")
                Type("修改密码", "TextBox3", "neu")
                Click("修改密码", "Button1")
                Type("修改密码", "TextBox1", "abd")
                Type("修改密码", "TextBox3", "new")
                Click("修改密码", "Button1")
                Assert.Equal({"请输入原密码", "请输入新的密码", "请二次输入新密码", "输入的二次密码是不致请确认", "旧密码输入不正确请重新输入"}, Messages)
                Assert.True(Forms("修改密码").Opened)
                Assert.Equal(Md5("abc"), Value("密码"))
            End Sub)
    End Sub

    <Fact>
    Public Sub TheSettingsClearThePasswordAfterCheckingTheOldOne()
        Run(Sub()
                Start(WithPassword("abc"))
                Type("登陆密码", "TextBox1", "abc")
                Click("登陆密码", "Button1")
                Ribbon("系统设置")
                ' With password login on, mm is ticked and disabled; xgmm opens the change form
                ' and qcmm the clear form.
                Assert.True(CType(Ctl("系统设置", "mm"), Object).Checked)
                Assert.False(Ctl("系统设置", "mm").Enabled)
                Click("系统设置", "xgmm")
                Assert.True(Forms("修改密码").Opened)
                Click("系统设置", "qcmm")
                ' An empty box asks for the old password, and a wrong one is refused; the flag
                ' stays 是.
                Click("清除密码", "Button1")
                Type("清除密码", "TextBox1", "abd")
                Click("清除密码", "Button1")
                Assert.Equal({"请输入原密码!", "输入的密码不正确,请重新输入"}, Messages)
                Assert.Equal("是", Value("启用密码"))
                Type("清除密码", "TextBox1", "abc")
                Click("清除密码", "Button1")
                Assert.Equal("密码已清除", Last())
                Assert.False(Forms("清除密码").Opened)
                ' Clearing sets the flag to 否 and empties the hash.
                Assert.Equal({"否", ""}, {CStr(Value("启用密码")), CStr(Value("密码"))})
            End Sub)
    End Sub
End Class

' Job 6: the ribbon commands.
Public Class RibbonTests
    <Fact>
    Public Sub SaveWritesEveryTable()
        Run(Sub()
                Start()
                Ribbon("新增支票")
                ' Text typed in TextBox2 of the entry form is saved to the 付款行账号 column.
                Type("票据录入", "TextBox2", "622-1")
                Ribbon("保存全部数据")
                Assert.Equal({"保存成功"}, Messages)
                Assert.Equal(1L, Sql("select count(*) from [支票] where 付款行账号 = ?", "622-1"))
                ' After the save no table still reports changes.
                Assert.False(DataTables.Any(Function(t) t.HasChanges))
            End Sub)
    End Sub

    <Fact>
    Public Sub ExitAsksThenListsTheChangedTablesAndCloses()
        Run(Sub()
                Start()
                Ribbon("新增支票")
                ' No Yes is queued, so the first exit question is declined and the program keeps
                ' running.
                Ribbon("退出系统")
                Assert.False(Host.Exited)
                ' Output is cleared so only the second exit's list of changed tables is checked.
                Output.Lines.Clear()
                Yes()
                Ribbon("退出系统")
                Assert.Equal({"确认退出系统吗?", "确认退出系统吗?"}, Messages)
                ' The new cheque left [支票] changed, so the exit lists that table alone.
                Assert.Equal({"已经修改的表:支票"}, Output.Lines)
                Assert.True(Host.Exited)
            End Sub)
    End Sub

    <Fact>
    Public Sub BackupCopiesTheDataAndRestoreBringsItBackAndCloses()
        Run(Sub()
                Dim folder = Start(Purpose)
                Dim backup = IO.Path.Combine(folder, "YH.dat")
                ' With no chosen path the backup writes nothing.
                Ribbon("数据备份")
                Assert.False(IO.File.Exists(backup))
                NextInput = backup
                Ribbon("数据备份")
                Assert.Equal({"数据备份成功!"}, Messages)
                ' The backup is a byte-for-byte copy of data/data.mdb.
                Assert.Equal(IO.File.ReadAllBytes(folder & "data/data.mdb"), IO.File.ReadAllBytes(backup))

                ' Rows are removed from [用途] so the restore can be seen to bring them back.
                Sql("delete from [用途]")
                NextInput = Nothing
                ' The first restore is not confirmed; the second is confirmed but has no chosen
                ' file, so the program keeps running; only the third, confirmed and with a file,
                ' restores and exits.
                Ribbon("数据还原")
                Yes()
                Ribbon("数据还原")
                Assert.False(Host.Exited)
                Yes()
                NextInput = backup
                Ribbon("数据还原")
                Assert.Equal("数据还原完毕,系统将自动关闭,请重新打开软件!", Last())
                Assert.True(Host.Exited)
                ' After a restart on the same folder, [用途] again has one row.
                Host.Start(folder)
                Pump()
                Assert.Equal(1, DataTables("用途").DataRows.Count)
            End Sub)
    End Sub

    <Fact>
    Public Sub HelpWebLinksAndTheSystemMenuGoToTheHost()
        Run(Sub()
                Dim folder = Start()
                ' The launch list is cleared so only the ribbon and about-form launches are
                ' compared, in order.
                Process.Started.Clear()
                Ribbon("系统帮助")
                Ribbon("帮助文件")
                Ribbon("在线客服")
                Ribbon("访问网站")
                Ribbon("关于本软件")
                Click("关于", "Label1")
                Click("关于", "Button1")
                Assert.True(Forms("更新日志").Opened)
                ' Both help commands open the same chm under the folder's help directory; the
                ' clicks on the about form add their own launches, and its Button1 opens the
                ' update log form.
                Assert.Equal({folder & "/help/系统帮助.chm", folder & "/help/系统帮助.chm",
                              " http://sighttp.qq.com/msgrd?v=1&uin=10000001&site=qq&menu=yes", "http://www.vendor.example",
                              "http://www.softhome.example"}, Process.Started)
                Ribbon("系统菜单")
                ' The system menu command raises no message.
                Assert.Empty(Messages)
            End Sub)
    End Sub

    <Fact>
    Public Sub TheWipeAsksThenClearsTheDataLayoutsAndSettings()
        Run(Sub()
                Dim folder = Start({"insert into [支票] (编号) values (?)", "z261201-01"},
                                   {"insert into [客户资料] (单位名称) values (?)", "丙公司"},
                                   {"insert into [支票_pconf] (内码) values (?)", "5"},
                                   {"insert into [电汇_pconf] (内码) values (?)", "5"},
                                   Setting("单位名称", "甲公司"), Setting("密码", Md5("abc")), Setting("注册码", "X1"))
                Ribbon("系统设置")
                ' hhcs stays hidden until csh is clicked, and each further click on csh toggles
                ' it.
                Assert.False(Ctl("系统设置", "hhcs").Visible)
                Click("系统设置", "csh")
                Assert.True(Ctl("系统设置", "hhcs").Visible)
                Click("系统设置", "csh")
                Assert.False(Ctl("系统设置", "hhcs").Visible)
                Click("系统设置", "csh")
                Click("系统设置", "hhcs")
                ' Without a queued Yes the wipe is declined and the seeded cheque remains.
                Assert.Equal(1L, Sql("select count(*) from [支票]"))
                Yes()
                Click("系统设置", "hhcs")
                Assert.Equal("系统初始化成功!", Last())
                Host.Start(folder)
                Pump()
                ' After the wipe and a restart, [支票] and [客户资料] are empty; [支票_pconf], seeded with
                ' one row, has 1, and [电汇_pconf], also seeded with one, has 2.
                Assert.Equal({0L, 0L, 1L, 2L}, {"支票", "客户资料", "支票_pconf", "电汇_pconf"}.Select(Function(t) CLng(Sql("select count(*) from [" & t & "]"))))
                ' The wipe empties the company name, password hash and code, and sets 启用密码 to 否.
                Assert.Equal({"", "", "", "否"}, {"单位名称", "密码", "注册码", "启用密码"}.Select(Function(n) CStr(Value(n))))
            End Sub)
    End Sub
End Class
