' At startup, checks whether the program is registered on this machine and shows the result in the
' status bar. The stored registration code is decrypted with the unit name and must equal the
' computer ID. If it does not match and the program has been used more than 30 times, a notice is
' shown and the registration form opens. A code saved in the per-machine config key is then
' checked again. The use counter is saved, the status bar gets ticket counts and the licence line,
' and every table's columns are resized.
Option Compare Text
Imports Foxtable
Imports System.Windows.Forms

Public Module UserCode

    ''' <summary>
    ''' 程序启动初始化
    ''' </summary>
    Function AINIT(ByVal Args() As Object)
        '在这里编写事件代码
        Dim cmd As New SQLCommand()
        cmd.ConnectionName = "data"

        '程序使用次数统计
        Dim Count As Integer = ProjectConfig.GetConfigValue("Count", 1)

        cmd.CommandText = "select 列值 from {系统设置} where 列名='注册码'"
        ' If no row is found, sn is Nothing, which VB compares as empty, so the sn > "" test below
        ' fails.
        Dim sn As String = CStr(cmd.ExecuteScalar())

        cmd.CommandText = "select 列值 FROM {系统设置} WHERE 列名 = '单位名称'"
        Dim ss As String = CStr(cmd.ExecuteScalar())

        Dim issave As Boolean
        ' AndAlso skips decryption for an empty code; the unit name is an input to decryption, so
        ' the code only matches with the same name.
        If sn > "" AndAlso EncryptFunction.DecryptText(sn, "<registration-key>", ss) = GlobalProperties.ComputerId Then
            issave = True
            GlobalProperties.Vars.Var("reg") = True

            Dim bz As Integer = ProjectConfig.GetConfigValue("bz", 0)

            If bz = 0 Then
                ProjectConfig.SaveConfigValue("bz", 1)
                MessageBox.Show("恭喜,您输入的注册码正确,软件已经无任何限制,在使用过程有任何问题可以联系作者QQ:12345678或者发邮件至:author@mail.example", "恭喜注册成功!", _
                    MessageBoxButtons.OK, MessageBoxIcon.Information)
            End If

        Else
            ' Count defaults to 1. A stored 30 gives no prompt and saves 31; the next run prompts.
            If Count > 30 Then
                MessageBox.Show("软件未注册前,每次登陆将出现提示注册窗口,软件功能无限制,但打印单据金额超过5000元时会有未注册水印,如需注册请联系作者", "注册提示", _
                        MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                GlobalProperties.Forms("软件注册").Open()

                sn = ProjectConfig.GetConfigValue("Register" & GlobalProperties.ComputerId, "")
                ' This recheck sets only issave, not the "reg" variable.
                If sn > "" AndAlso EncryptFunction.DecryptText(sn, "<registration-key>", ss) = GlobalProperties.ComputerId Then
                    issave = True
                End If
            End If
            ProjectConfig.SaveConfigValue("bz", 0)

        End If

        Count = Count + 1

        If GlobalProperties.User.Name = "开发者" Then
            ' The developer user always resets the counter to 0.
            ProjectConfig.SaveConfigValue("Count", 0)
        Else
            ProjectConfig.SaveConfigValue("Count", Count)
        End If

        '显示登录信息
        RibbonMenu.StatusBar.Message1 = "示例工作坊作品 http://www.vendor.example"
        ' Compute("Count(编号)") counts rows whose 编号 is not null in each loaded table.
        RibbonMenu.StatusBar.Message2 = "        ||票据开具信息统计:支票(" & GlobalProperties.Tables("支票").DataTable.Compute("Count(编号)") & ")张| " & _
                    "电汇凭证:(" & GlobalProperties.Tables("电汇单").DataTable.Compute("Count(编号)") & ")张| " & _
                    "进账单:(" & GlobalProperties.Tables("进账单").DataTable.Compute("Count(编号)") & _
                    ")张| 贷记凭证:(" & GlobalProperties.Tables("贷记凭证").DataTable.Compute("Count(编号)") & ")张||"
        If issave = True Then
            cmd.CommandText = "select 列值 FROM {系统设置} WHERE 列名 = '单位名称'"
            RibbonMenu.StatusBar.Message3 = "本程序授权给:" & cmd.ExecuteScalar & "使用"
        Else
            RibbonMenu.StatusBar.Message3 = "提示:本软件尚未注册,已经使用" & Count & "次!"
        End If

        '自动调整
        For Each tb As Table In GlobalProperties.Tables
            tb.AutoSizeCols(2)
        Next

    End Function

End Module
