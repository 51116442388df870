' Event handlers for a Foxtable application's forms. They format bound values for display, fill
' bank-name combo lists from the 开户行 table over the "data" connection, and build Filter
' expressions on query and edit-list tables from form controls. They also open or close forms,
' with guards on unsaved rows. The handlers keep no state of their own and communicate only
' through Foxtable's global Tables, DataTables, Forms and Vars collections, so handlers that read
' .Current need a current row in 支票, 电汇_pconf or 开户行. Option Compare Text makes string comparisons
' in this module case-insensitive, including the Select Case labels and the f > "" tests.
Option Compare Text
Imports Foxtable
Imports Foxtable.GlobalProperties
Imports Foxtable.ChineseFunctions

Partial Module UserCode
	''' <summary>
	''' Replaces the bound value with the month of the current 支票 row's 开票日期, written in Chinese
	''' capital numerals. The 显示零 setting picks the branch. When it is 是, months 1 and 2 get a 零
	''' prefix in front of CCNumber's output and months 3 to 9 go through CCNumber alone. Otherwise
	''' months 3 to 9 are spelled out explicitly. In both branches month 10 becomes 零壹拾. The Case
	''' labels are strings, so the integer month is compared after implicit conversion.
	''' </summary>
	Sub DataFormat_e89425f8(ByVal e As Foxtable.BindingEventArgs)
        Dim r As Foxtable.Row = Tables("支票").Current
		Dim p As New Foxtable.SQLCommand
		p.ConnectionName = "data"
		p.CommandText = "select 列值 FROM [系统设置] WHERE 列名 = '显示零'"
		Dim m As String
		' ExecuteScalar returns Nothing when no 显示零 row exists. In a String variable that compares
		' equal to "", not to 是, so a missing setting takes the Else branch.
		m = p.ExecuteScalar
	    If m = "是" Then
	         Select Case r("开票日期").month 
	           	Case "12"
	             e.Value = "壹拾贰"
	            Case "11"
	             e.Value = "壹拾壹"
	            Case "10"
	             e.Value = "零壹拾"
	           Case "1", "2"
	          e.Value = "零" & CCNumber(r("开票日期").month.ToString)
	           Case Else
	          e.Value = CCNumber(r("开票日期").month.ToString)'转中文大小写
	         End Select
	    Else
	        Select Case r("开票日期").month 
	           	Case "12"
	             e.Value = "壹拾贰"
	            Case "11"
	             e.Value = "壹拾壹"
	            Case "10"
	             e.Value = "零壹拾"
	         Case "9"
	             e.Value = "玖"
	            Case "8"
	             e.Value = "捌"
	            Case "7"
	             e.Value = "柒"
	            Case "6"
	             e.Value = "陆"
	            Case "5"
	             e.Value = "伍"
	            Case "4"
	             e.Value = "肆"
	            Case "3"
	             e.Value = "叁"
	            Case Else
	          e.Value = CCNumber(r("开票日期").month.ToString)'转中文大小写
	         End Select
	  
	    End If
	End Sub
	''' <summary>
	''' The list is rebuilt every time the control gains focus, so banks added through the 开户行 list
	''' show up without reopening the form. Enter_f2a07bd3 and Enter_f4f44c74 repeat the same query.
	''' </summary>
	Sub Enter_e98161bf(ByVal e As Foxtable.ControlEventArgs)
	 Dim command As New SQLCommand
    command.ConnectionName = "data" '连接data数据库
    command.CommandText = "SELECT DISTINCT 开户行名 From {开户行}" '查询语句
    Dim dt As Foxtable.DataTable = command.ExecuteReader()
    e.Sender.ComboList = dt.GetComboListString("开户行名")
	End Sub
	Sub DataFormat_e9ff51c8(ByVal e As Foxtable.BindingEventArgs)
        ' The GetDigit handlers differ only in the second argument (0, 2, 4, 7 or 8), so each
        ' bound control passes its own position with the same ￥ symbol.
        e.Value = GetDigit(e.Value, 2, "￥")
    End Sub
    Sub Click_ea0f8bba(ByVal e As Foxtable.ControlEventArgs)
        Forms("进账单修改列表").Open() '打开“进账单修改列表”窗口
	End Sub
	Sub DataFormat_eb2e2a7b(ByVal e As Foxtable.BindingEventArgs)
        e.Value = GetDigit(e.Value, 8, "￥")
    End Sub
	Sub DataFormat_eb9d99a7(ByVal e As Foxtable.BindingEventArgs)
        e.Value = GetDigit(e.Value, 8, "￥")
    End Sub
    Sub Click_ec4a3cd6(ByVal e As Foxtable.ControlEventArgs)
        '检测需要修改的是不是为默认的，如果是默认的不允许修改，避免造成系统错乱
        Dim ct As Foxtable.DataTable = DataTables("进账_pconf")
        ' A row counts only when its 内码 is not '88'. If the table is empty, or every row has 内码
        ' '88', the click does nothing and shows no message.
        Dim rs = ct.Select("[内码]<>'88'")
        If rs.Count > 0 Then
            Forms("进账格式修改").Open() '打开“进账格式修改”窗口
        End If
    End Sub
	Sub Click_ecba5a31(ByVal e As Foxtable.ControlEventArgs)
        e.Form.Close()
    End Sub
	Sub Click_ecbc2ed9(ByVal e As Foxtable.ControlEventArgs)
        Forms("客户列表").Open() '打开“客户列表”窗口
    End Sub
	 Sub Click_ece5ea55(ByVal e As Foxtable.ControlEventArgs)
     ' Reads the unit name and the mid and sid values, then branches on the global Vars("reg")
     ' flag. Unregistered users get a request text without sid. Registered users get a record text
     ' that includes sid. Each text is written to My Documents.
     Dim dwmc As String = e.Form.Controls("tb_dwmc").Value
    Dim SER As String = e.Form.Controls("mid").Value
    Dim SH As String = e.Form.Controls("sid").Value
    Dim tx As String
    Dim txt As String
	 Dim FileName, filenames As String
      tx = "注册信息:" & vbcrlf & "单位名称:" & dwmc & vbcrlf & "机器码:" & _
            SER & vbcrlf & "授权码:" & SH & vbcrlf & "保存时间:" & Date.Today

      '生成单位信息
      txt = "用户注册码申请信息:" & vbcrlf & "单位名称:" & dwmc & vbcrlf & _
            "机器码:" & SER & vbcrlf & "申请时间:" & Date.Today


    ' The year, month and day are concatenated without zero padding, so the length of the dated
    ' suffix varies. Each file name includes the day, so one file is made per day.
    FileName = SpecialFolder.MyDocuments & "\宇恒票据软件【单位授权码信息】" & _
    Date.Today.Year & Date.Today.Month & Date.Today.Day & ".txt"         '保存文件的名字
  filenames = SpecialFolder.MyDocuments & "\宇恒票据软件【用户注册申请信息】" & _
    Date.Today.Year & Date.Today.Month & Date.Today.Day & ".txt"         '保存文件的名字

   '  后台判断是否为注册用户
      If Vars("reg") = False Then
          '未注册  生成申请信息
      FileSys.WriteAllText(filenames, txt, False)
      If dwmc = "" Then
         MessageBox.Show("请到系统设置处维护好单位全称再进行注册或者保存!")
    Else
	MessageBox.Show("稍后会生成单位信息,请将此信息发送给我们,业务QQ:12345678 或 邮箱:sales@mail.example!我们将会为您提供注册码!")	
' Starting a Process on the text file just written shows it to the user in whatever program is
' associated with .txt.
Dim Regist As New Foxtable.Process
             Regist.File = _
             SpecialFolder.MyDocuments & "\宇恒票据软件【用户注册申请信息】" & _
             Date.Today.Year & Date.Today.Month & Date.Today.Day & ".txt"        '保存文件的名字
             Regist.Start()
           End If
      Else '注册用户 把类容 单位，授权码插入到.txt文件中 如果文本有则覆盖 提示用户保存好重新安装软件的时候需要填写的信息
          ' Passing False overwrites, so a second save on the same day replaces that day's file
          ' instead of appending.
          FileSys.WriteAllText(FileName, tx, False)
          MessageBox.Show("注册信息已经保存到:我的文档中,请妥善保存!")
          Dim M As New Foxtable.Process
          M.File = SpecialFolder.MyDocuments & "\宇恒票据软件【单位授权码信息】" & Date.Today.Year & Date.Today.Month & Date.Today.Day & ".txt"        '保存文件的名字
          M.Start()   
      End If
End Sub
	Sub Click_ed2d7547(ByVal e As Foxtable.ControlEventArgs)
        ' Printing needs at least one row and a current row in the Unchanged state. An Added or
        ' Modified current row blocks it. Other rows are not checked.
        If Tables("进账单").Rows.Count>0 Then
            If Tables("进账单").Current.DataRow.RowState <> Foxtable.DataRowState.Unchanged Then
                MessageBox.Show("请保存后再进行打印","提示信息",MessageBoxButtons.OK,MessageBoxIcon.Information)       
            Else
                Forms("进账单打印").Open() '打开“进账单打印”窗口
            End If
        Else
            MessageBox.Show("系统不存在单据信息无法打印,请添加后再进行打印操作","提示",MessageBoxButtons.OK,MessageBoxIcon.Information)       
        End If
	End Sub
    Sub DataFormat_ede6a7c0(ByVal e As Foxtable.BindingEventArgs)
        e.Value = GetDigit(e.Value, 4, "￥")
    End Sub
    Sub Click_ee86f2ae(ByVal e As Foxtable.ControlEventArgs)
        Forms("开户行列表").Open() '打开“开户行列表”窗口
    End Sub
    Sub Click_eed0c75d(ByVal e As Foxtable.ControlEventArgs)
     ' With no 开户行 rows, the form just closes.
     If DataTables("开户行").DataRows.Count > 0 Then
             ' Only the current row's state is tested. Answering Yes rejects its edits before
             ' closing; answering No cancels the event and the form stays open.
             If Tables("开户行").Current.DataRow.RowState <> Foxtable.DataRowState.Unchanged Then
				If MessageBox.Show("不保存退出?", "提示", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = System.Windows.Forms.DialogResult.Yes Then
					Tables("开户行").Current.Reject()
					e.Form.Close()
				Else
					e.Cancel = True
				End If
             Else                          
                e.Form.Close() '关闭当前窗口
             End If
      Else
         e.Form.Close()
      End If        
    End Sub
    Sub DataFormat_ef0e30f0(ByVal e As Foxtable.BindingEventArgs)
        e.Value = GetDigit(e.Value, 0, "￥")
    End Sub
	Sub Click_f067dd60(ByVal e As Foxtable.ControlEventArgs)
        e.Form.Close()
  	End Sub
    
	Sub AfterLoad_f0f6277b(ByVal e As Foxtable.FormEventArgs)
		
	End Sub
   
	Sub Click_f1561395(ByVal e As Foxtable.ControlEventArgs)
             Forms("开户行列表").Open() '打开“开户行列表”窗口
        
	End Sub
	Sub Click_f2186c0c(ByVal e As Foxtable.ControlEventArgs)
	    '工程要求进行窗体查询事件代码设置，可以避免日后勿删查询表导致的不必要的系统异常，如没有必要查询的代码（以*号开头的系统代码）请尽量不要更改系统代码。
        Dim t As Table = Tables("贷记凭证条件查询_table1")'最大限度的避免误删查询表函数，或查询表函数更名等
        Dim f As String ' 查询条件字符串
        Dim dtp As WinForm.DateTimePicker = e.Form.Controls("DateTimePicker1")
        Dim dtp1 As WinForm.DateTimePicker = e.Form.Controls("DateTimePicker2")
        Dim tb1 As WinForm.TextBox = e.Form.Controls("TextBox1")
        Dim ncb1 As WinForm.NumericComboBox = e.Form.Controls("NumericComboBox1")
        Dim ncb2 As WinForm.NumericComboBox = e.Form.Controls("NumericComboBox2")
        Dim cb4 As WinForm.ComboBox = e.Form.Controls("ComboBox4")
        '相对定义变量来说，直接使用控件的优势是可以实时输入智能提示，加快编辑速度，劣势是无法识别单引号等敏感字符，所以在代码中必须自己添加单引号或将单引号改写入其它字符。
        '实际上在平时教学的时候，不用新的方法也是可以的，而在工作中，推荐代码工程化，各个条目可以逐一增加无须重新再编辑。
        With dtp
            '判断时间不为空，为空会报错，其它以此类推
            If .Value IsNot Nothing Then
                If f > "" Then f &= " And " '这是通用的代码段，想想为什么，无论有几个条件都可以自动添加，实现累加，直观效果是当有1个条件的时候条件前面没有And前缀，有2个条件的时候第二个条件前面就开始前缀And。
                f &= "开票日期" & " >= #" & .Value & "#"
            End If
        End With
         With dtp1
            If .Value IsNot Nothing Then
                If f > "" Then f &= " And "
                f &= "开票日期" & " <= #" & .Value & "#"
            End If
        End With
        With tb1
            If .Value IsNot Nothing Then
                If f > "" Then f &= " And "
                f &= "付款人账号" & " = '" & Replace(CStr(.Value), "'", "''") & "'" '如果不用上述定义变量方法则无法添加单引号
            End If
        End With
		With ncb1
            If .Value IsNot Nothing Then
                If f > "" Then f &= " And "
                ' Numeric values are appended unquoted, as numbers.
                f &= "金额" & " >= " & .Value
            End If
        End With
		With ncb2
            If .Value IsNot Nothing Then
                If f > "" Then f &= " And "
                f &= "金额" & " <= " & .Value
            End If
        End With
		With cb4
            If .Value IsNot Nothing Then
                If f > "" Then f &= " And "
                f &= "收款人全称" & " = '" & Replace(CStr(.Value), "'", "''") & "'" '如果不用上述定义变量方法则无法添加单引号
            End If
        End With
        t.Filter = f '查询表失效的时候说明没有关联更新数据
        ' The count is computed on the same table right after the new filter is applied.
        t.AutoSizeCols(2)
        e.Form.Controls("Label3").Visible = True
        e.Form.Controls("Label3").text = "满足条件的结果有:" & Tables("贷记凭证条件查询_table1").Compute("Count(编号)")&"笔"
        '利用统计函数，即可计算，也可以作为日后的校验    
    End Sub
	Sub CheckedChanged_f247c24d(ByVal e As Foxtable.ControlEventArgs)
        ' First copies the 分位_Y value into all ten position fields of the current 电汇_pconf row and
        ' greys their controls. If CheckBox1 is unchecked, a second pass then blanks those
        ' controls, sets each field to 0 and turns them white, which undoes the copy. chr(44) is
        ' the comma separator. 分位_Y itself is not in the list.
        Dim fieldList$ = "角位_Y,个位_Y,十位_Y,百位_Y,千位_Y,万位_Y,十万_Y,百万_Y,千万_Y,亿位_Y"
        Dim r As Foxtable.Row = Tables("电汇_pconf").Current
        Dim fields$() = fieldList.Split(chr(44))
        For i As Integer = 0 To fields.Length - 1
            r(fields(i)) = e.Form.Controls("分位_Y").Value
            e.Form.Controls(fields(i)).BackColor = Color.Gainsboro
        Next
        If e.Form.Controls("CheckBox1").checked = False Then
            For a As Integer = 0 To fields.Length - 1
                e.Form.Controls(fields(a)).Value = Nothing
                r(fields(a)) = 0
                e.Form.Controls(fields(a)).BackColor = Color.White
            Next
        End If
    End Sub
	Sub Enter_f2a07bd3(ByVal e As Foxtable.ControlEventArgs)
	 Dim command As New SQLCommand
    command.ConnectionName = "data" '连接data数据库
    command.CommandText = "SELECT DISTINCT 开户行名 From {开户行}" '查询语句
    Dim dt As Foxtable.DataTable = command.ExecuteReader()
    e.Sender.ComboList = dt.GetComboListString("开户行名")
	End Sub
   
	Sub DataFormat_f3057ae1(ByVal e As Foxtable.BindingEventArgs)
        e.Value = GetDigit(e.Value, 7, "￥")
    End Sub
	Sub Click_f309a282(ByVal e As Foxtable.ControlEventArgs)
        ' HasChanges covers the whole 支票 DataTable, so any unsaved row, not only the current one,
        ' blocks adding a new row.
        If DataTables("支票").HasChanges then
              MessageBox.Show("请先保存后再点增加按钮!")
             e.Cancel = True 
	    Else
		    Tables("支票").AddNew()		        
	    End If
	End Sub
	Sub AfterLoad_f34f7797(ByVal e As Foxtable.FormEventArgs)
        ' With the title-bar close button disabled, the form can be closed only through its own
        ' controls.
        e.Form.DisableXButton()
	End Sub
	Sub KeyDown_f34f7797(ByVal e As Foxtable.ControlKeyEventArgs)
         ' Alt+F12 is a key combination with no visible control. It shows a warning first and then
         ' opens the default-format form.
         If e.Alt AndAlso e.KeyCode = Keys.F12 Then
             MessageBox.Show("修改此参数一定要慎重!", "注意", MessageBoxButtons.OK, MessageBoxIcon.Information)
             Forms("进账格式默认").Open()'打开“进账格式默认”窗口
         End If

	End Sub
	Sub DataFormat_f3df45b8(ByVal e As Foxtable.BindingEventArgs)
        e.Value = GetDigit(e.Value, 0, "￥")
	End Sub
	Sub CheckedChanged_f45f48b9(ByVal e As Foxtable.ControlEventArgs)
         ' Checking restricts the list to the last 30 days rather than the calendar month.
         ' Unchecking leaves the filter as it was.
         If e.Sender.Checked=true Then
            Dim tt As Date = date.Today
            Dim monthAgo As Date = tt.AddDays(-30)
           Tables("贷记凭证修改列表_table1").Filter = "[开票日期]>=#" & monthAgo & "#"
        End If
	End Sub
	Sub SelectedIndexChanged_f4f44c74(ByVal e As Foxtable.ControlEventArgs)
	  '按开户行筛选最近一个月内、最近六个月内或所有的单据。
        Dim rb1 As WinForm.RadioButton = e.Form.Controls("RadioButton1")
        Dim rb2 As WinForm.RadioButton = e.Form.Controls("RadioButton2")
        Dim rb3 As WinForm.RadioButton = e.Form.Controls("RadioButton3")
        Dim tt As Date = Date.Today
        Dim monthAgo As Date = tt.AddDays(-30)
        Dim halfYearAgo As Date = tt.AddDays(-180)
        Dim t As Foxtable.Table = Tables("贷记凭证修改列表_Table1")'动态获取表格变量Table
        Dim cb As Foxtable.WinForm.ComboBox = e.Form.Controls("ComboBox1")
        ' RadioButton1 keeps rows from the last 180 days, RadioButton2 from the last 30, and
        ' RadioButton3 applies no date limit. If none is checked, the filter is left unchanged.
        ' The bank name has its quotes doubled, just as in the query handler.
        If rb1.Checked Then
            t.Filter = "[收款人开户行]='" & Replace(CStr(cb.Value), "'", "''") & "'" & " and [开票日期]>='" & halfYearAgo & "'"
        ElseIf rb2.Checked Then
            t.Filter = "[收款人开户行]='" & Replace(CStr(cb.Value), "'", "''") & "'" & " and [开票日期]>='" & monthAgo & "'"
        ElseIf rb3.Checked Then
            t.Filter = "[收款人开户行]='" & Replace(CStr(cb.Value), "'", "''") & "'"
        End If
	End Sub
	Sub Enter_f4f44c74(ByVal e As Foxtable.ControlEventArgs)
	 Dim command As New SQLCommand
    command.ConnectionName = "data" '连接data数据库
    command.CommandText = "SELECT DISTINCT 开户行名 From {开户行}" '查询语句
    Dim dt As Foxtable.DataTable = command.ExecuteReader()
    e.Sender.ComboList = dt.GetComboListString("开户行名")
	End Sub
	Sub Click_f6651c78(ByVal e As Foxtable.ControlEventArgs)

        ' Hides the clicked control and shows 金额 in its place, moving focus there so typing can
        ' start at once.
        e.Sender.Visible=False
        e.Form.Controls("金额").Visible=True
        e.Form.Controls("金额").Select()
	End Sub
	Sub DataFormat_f6e8fa99(ByVal e As Foxtable.BindingEventArgs)
        e.Value = GetDigit(e.Value, 4, "￥")
    End Sub
	Sub Click_f70b58d0(ByVal e As Foxtable.ControlEventArgs)
	
        Dim dtp As WinForm.DateTimePicker = e.Form.Controls("DateTimePicker1")
        Dim dtp1 As WinForm.DateTimePicker = e.Form.Controls("DateTimePicker2")
        Dim tb1 As WinForm.TextBox = e.Form.Controls("TextBox1")
        Dim ncb1 As WinForm.NumericComboBox = e.Form.Controls("NumericComboBox1")
        Dim ncb2 As WinForm.NumericComboBox = e.Form.Controls("NumericComboBox2")
        Dim cb2 As WinForm.ComboBox = e.Form.Controls("ComboBox2")
        Dim cb1 As WinForm.ComboBox = e.Form.Controls("ComboBox1")
        Dim cb4 As WinForm.ComboBox = e.Form.Controls("ComboBox4")
        
        ' Only the controls are cleared. No Filter is set here, so any table filtered from these
        ' controls keeps its filter until a query runs again.
        dtp.Value = nothing
		dtp1.Value = nothing
		tb1.Value = nothing
		ncb1.Value = nothing
		ncb2.Value = nothing
		cb2.Value = nothing
		cb1.Value = nothing
		cb4.Value = nothing
	End Sub   
End Module
