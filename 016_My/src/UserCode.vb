' Handles the Click events of the application's ribbon buttons, one independent handler per
' button, sharing state only through Foxtable's GlobalProperties (tables, forms, project path,
' file system). Most handlers open one named form, and every form is opened with the same
' Integer.MaxValue arguments. The entry handlers first append a row to a table so the entry form
' opens with it. Other handlers save or list changed tables, exit, start help files or external
' addresses through Process, and back up or restore the data file by copying it. Option Compare
' Text makes string = compare by text sort order, which governs the password-setting check.
Option Compare Text

Imports Foxtable

Public Module UserCode

'请勿修改此行之上的内容
#Region " Ribbon按钮的Click事件 "

''' <summary>
''' Saves each loaded DataTable in turn; the confirmation appears only after the loop has gone
''' through all tables.
''' </summary>
Public Sub Click_210f6327(ByVal e As RibbonButtonEventArgs)
    Dim table As Foxtable.DataTable
    For Each table In GlobalProperties.DataTables
        table.Save()
    Next
    MessageBox.Show("保存成功")
End Sub

Public Sub Click_22d72dfd(ByVal e As RibbonButtonEventArgs)
    GlobalProperties.Forms("贷记凭证修改列表").Open(Integer.MaxValue, Integer.MaxValue)
End Sub

Public Sub Click_2b48af67(ByVal e As RibbonButtonEventArgs)
    Dim table As Foxtable.DataTable
    ' Only on Yes does it list each table that still has unsaved changes in the Output window and
    ' exit. Nothing is saved here, so the save handler above is the one that persists edits.
    If MessageBox.Show("确认退出系统吗?", "提示", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes Then
        For Each table In GlobalProperties.DataTables
            If table.HasChanges Then
                Output.Show("已经修改的表:" & table.Name)
            End If
        Next
        ' Exit runs after the listing whether or not any table had changes.
        Syscmd.Project.Exit()
    End If
End Sub

Public Sub Click_2d5fe1f5(ByVal e As RibbonButtonEventArgs)
    Syscmd.Project.OpenSystemMenu()
End Sub

Public Sub Click_2d617e1d(ByVal e As RibbonButtonEventArgs)
    GlobalProperties.Forms("进账格式列表").Open(Integer.MaxValue, Integer.MaxValue)
End Sub

Public Sub Click_2f3596f5(ByVal e As RibbonButtonEventArgs)
    GlobalProperties.Forms("系统设置").Open(Integer.MaxValue, Integer.MaxValue)
End Sub

Public Sub Click_2f68f17f(ByVal e As RibbonButtonEventArgs)
    GlobalProperties.Forms("电汇单条件查询").Open(Integer.MaxValue, Integer.MaxValue)
End Sub

''' <summary>
''' Starts an external address through Foxtable.Process; the handler for the other address further
''' down works the same way.
''' </summary>
Public Sub Click_37aeca9e(ByVal e As RibbonButtonEventArgs)
    Dim proc As New Foxtable.Process()
    proc.File = " http://sighttp.qq.com/msgrd?v=1&uin=10000001&site=qq&menu=yes"
    proc.Start()
End Sub

Public Sub Click_4dd910fd(ByVal e As RibbonButtonEventArgs)
    GlobalProperties.Forms("关于").Open(Integer.MaxValue, Integer.MaxValue)
End Sub

''' <summary>
''' The row is added before the form opens, so the entry form opens with the new row already in the
''' table; the other entry handlers keep the same order.
''' </summary>
Public Sub Click_566697e1(ByVal e As RibbonButtonEventArgs)
    GlobalProperties.Tables("支票").AddNew()
    GlobalProperties.Forms("票据录入").Open(Integer.MaxValue, Integer.MaxValue)
End Sub

Public Sub Click_5b39ac57(ByVal e As RibbonButtonEventArgs)
    Dim proc As New Foxtable.Process()
    ' The help file path is ProjectPath followed by a "/help/" segment; the later help handler
    ' builds the identical path.
    proc.File = GlobalProperties.ProjectPath & "/help/系统帮助.chm"
    proc.Start()
End Sub

Public Sub Click_5b9efd01(ByVal e As RibbonButtonEventArgs)
    GlobalProperties.Forms("支票号码维护").Open(Integer.MaxValue, Integer.MaxValue)
End Sub

Public Sub Click_5d7bcd45(ByVal e As RibbonButtonEventArgs)
    ' Reads the password switch from the settings table over the "data" connection. ExecuteScalar
    ' returns the first column of the first row, and CStr turns it into the string compared below.
    Dim cmd As New SQLCommand()
    cmd.ConnectionName = "data"
    cmd.CommandText = "select 列值 from [系统设置] where 列名='启用密码'"
    Dim usePassword As String = CStr(cmd.ExecuteScalar())
    ' Only the value "是" opens the password form. Under Option Compare Text, any other value shows
    ' the notice pointing to the settings form instead.
    If usePassword = "是" Then
        GlobalProperties.Forms("修改密码").Open(Integer.MaxValue, Integer.MaxValue)
    Else
        MessageBox.Show("系统当前未设置使用密码登陆,如需启用,请到<系统设置>中启用!", "操作提示!", MessageBoxButtons.OK, MessageBoxIcon.Asterisk)
    End If
End Sub

Public Sub Click_60e8d485(ByVal e As RibbonButtonEventArgs)
    GlobalProperties.Forms("zpcx_条件选择").Open(Integer.MaxValue, Integer.MaxValue)
End Sub

Public Sub Click_6c779dd5(ByVal e As RibbonButtonEventArgs)
    GlobalProperties.Forms("支票修改列表").Open(Integer.MaxValue, Integer.MaxValue)
End Sub

Public Sub Click_6d9c426e(ByVal e As RibbonButtonEventArgs)
    GlobalProperties.Forms("贷记格式列表").Open(Integer.MaxValue, Integer.MaxValue)
End Sub

Public Sub Click_76b8a16a(ByVal e As RibbonButtonEventArgs)
    GlobalProperties.Forms("用途维护").Open(Integer.MaxValue, Integer.MaxValue)
End Sub

Public Sub Click_7717c579(ByVal e As RibbonButtonEventArgs)
    GlobalProperties.Forms("电汇格式列表").Open(Integer.MaxValue, Integer.MaxValue)
End Sub

Public Sub Click_77bffda5(ByVal e As RibbonButtonEventArgs)
    Dim proc As New Foxtable.Process()
    proc.File = "http://www.vendor.example"
    proc.Start()
End Sub

Public Sub Click_7f765948(ByVal e As RibbonButtonEventArgs)
    GlobalProperties.Forms("进账单修改列表").Open(Integer.MaxValue, Integer.MaxValue)
End Sub

Public Sub Click_83518add(ByVal e As RibbonButtonEventArgs)
    GlobalProperties.Forms("贷记凭证条件查询").Open(Integer.MaxValue, Integer.MaxValue)
End Sub

Public Sub Click_9bcd6ce6(ByVal e As RibbonButtonEventArgs)
    Dim dialog As New SaveFileDialog()
    dialog.Filter = "备份文件|*.dat"
    dialog.Title = "请选择保存路径及保存文件名!"
    dialog.InitialDirectory = GlobalProperties.ProjectPath & "databak\"
    ' The default name is "YH" followed by today's date as eight digits, year then month then day,
    ' so each day gets its own suggested name.
    dialog.FileName = "YH" & Format(Date.Today, "yyyyMMdd")
    If dialog.ShowDialog() = DialogResult.OK Then
        ' Copies the data file to the chosen path; the True argument lets it overwrite an existing
        ' backup of the same name.
        GlobalProperties.FileSys.CopyFile(GlobalProperties.ProjectPath & "data\data.mdb", dialog.FileName, True)
        MessageBox.Show("数据备份成功!", "恭喜", MessageBoxButtons.OK, MessageBoxIcon.Asterisk)
    End If
End Sub

Public Sub Click_a0bd0fb4(ByVal e As RibbonButtonEventArgs)
    GlobalProperties.Forms("进账单条件查询").Open(Integer.MaxValue, Integer.MaxValue)
End Sub

Public Sub Click_aab5d593(ByVal e As RibbonButtonEventArgs)
    GlobalProperties.Tables("电汇单").AddNew()
    GlobalProperties.Forms("电汇录入").Open(Integer.MaxValue, Integer.MaxValue)
End Sub

Public Sub Click_ac15070a(ByVal e As RibbonButtonEventArgs)
    GlobalProperties.Tables("进账单").AddNew()
    GlobalProperties.Forms("进账单录入").Open(Integer.MaxValue, Integer.MaxValue)
End Sub

Public Sub Click_b09840a8(ByVal e As RibbonButtonEventArgs)
    GlobalProperties.Forms("软件注册").Open(Integer.MaxValue, Integer.MaxValue)
End Sub

Public Sub Click_b6726c74(ByVal e As RibbonButtonEventArgs)
    GlobalProperties.Forms("客户列表").Open(Integer.MaxValue, Integer.MaxValue)
End Sub

Public Sub Click_b8801070(ByVal e As RibbonButtonEventArgs)
    GlobalProperties.Tables("贷记凭证").AddNew()
    GlobalProperties.Forms("贷记凭证录入").Open(Integer.MaxValue, Integer.MaxValue)
End Sub

Public Sub Click_c34c35f4(ByVal e As RibbonButtonEventArgs)
    GlobalProperties.Forms("电汇单修改列表").Open(Integer.MaxValue, Integer.MaxValue)
End Sub

Public Sub Click_c85ddde7(ByVal e As RibbonButtonEventArgs)
    GlobalProperties.Forms("开户行列表").Open(Integer.MaxValue, Integer.MaxValue)
End Sub

Public Sub Click_ccb8c337(ByVal e As RibbonButtonEventArgs)
    GlobalProperties.Forms("格式列表").Open(Integer.MaxValue, Integer.MaxValue)
End Sub

Public Sub Click_e13bc43b(ByVal e As RibbonButtonEventArgs)
    ' The warning comes first because a restore overwrites the current data file; answering No
    ' leaves everything untouched.
    If MessageBox.Show("进行数据还原会丢失当前的所有数据,是否进行还原?", "提示", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes Then
        Dim dialog As New OpenFileDialog()
        dialog.Filter = "备份文件|*.dat"
        dialog.InitialDirectory = GlobalProperties.ProjectPath & "databak\"
        If dialog.ShowDialog() = DialogResult.OK Then
            ' The reverse of the backup copy: the chosen file overwrites data\data.mdb, again with
            ' overwrite set to True.
            GlobalProperties.FileSys.CopyFile(dialog.FileName, GlobalProperties.ProjectPath & "data\data.mdb", True)
            MessageBox.Show("数据还原完毕,系统将自动关闭,请重新打开软件!", "提示", MessageBoxButtons.OK, MessageBoxIcon.Asterisk)
            ' Exits right after the copy, matching the message that tells the user to reopen the
            ' software.
            Syscmd.Project.Exit()
        End If
    End If
End Sub

''' <summary>
''' Identical to the earlier help handler: same path, same Process start.
''' </summary>
Public Sub Click_ea852f70(ByVal e As RibbonButtonEventArgs)
    Dim proc As New Foxtable.Process()
    proc.File = GlobalProperties.ProjectPath & "/help/系统帮助.chm"
    proc.Start()
End Sub

Public Sub Click_ffac23f6(ByVal e As RibbonButtonEventArgs)

    ' Opens its form with the same arguments as the other form handlers.
    GlobalProperties.Forms("使用行维护").Open(Integer.MaxValue, Integer.MaxValue)

End Sub
#End Region

End Module
