' Event handlers for forms that set up print layouts for bank slips and manage cheque and
' wire-transfer records. The layout handlers write into the current row of a *_pconf table. They
' either spread digit X positions out from one base value plus a gap, or copy one Y value to every
' digit field, and they shade the affected controls. The DataFormat handlers turn a bound amount
' or date into display text. The button handlers save, delete, print or filter against the Current
' row of GlobalProperties tables, so that row must already be selected or added, as Click_3f936387
' does before opening its form.
Option Compare Text
Imports Foxtable
Imports Foxtable.WinForm

Partial Public Module UserCode
	''' <summary>
	''' Needs the gap (TextBox1) and the 亿位_X base before it does anything; each missing value gets
	''' a message and focus. When checked, each lower digit gets base + gap*(i+1); with base 50 and
	''' gap 4, 千万_X becomes 54 and 分位_X becomes 90. When unchecked, the ten fields go back to empty
	''' controls, 0 in the row and a white background.
	''' </summary>
	Public Sub CheckedChanged_39d4dcd0(ByVal e As ControlEventArgs)
		If e.Form.Controls("TextBox1").value = nothing Then
		MessageBox.Show("请输入各金额位的间隔值一般为4或者5毫米")
		e.Form.Controls("TextBox1").Select
		Exit sub
		End IF
		
		if e.Form.Controls("亿位_X").value = nothing Then
		MessageBox.Show("请输入亿位的横向值,如果不确认可用直尺测试一下到左边的距离")
		e.Form.Controls("亿位_X").Select
		Exit sub
		End If
		
		
		
		dim moneystr as String
		dim linestr() as string
		dim i,j as integer
		dim currentRow as Row 
		dim textgap as Single 
		currentRow= GlobalProperties.Tables("进账_pconf").Current
		' The text is converted implicitly to Single, so the gap must be numeric text.
		textgap=e.Form.Controls("TextBox1").text
		moneystr="千万_X,百万_X,十万_X,万位_X,千位_X,百位_X,十位_X,个位_X,角位_X,分位_X"
		linestr=moneystr.Split(",")
		if e.Form.Controls("CheckBox2").checked =true then 
		for i=0 to linestr.Length -1
		' The base is read from the row field, not from the 亿位_X control, so the row must already
		' hold it.
		currentRow(linestr(i))=currentRow("亿位_X")+textgap*(i+1)
		e.Form.Controls(linestr(i)).BackColor = Color.Gainsboro
		Next
		End If
		if e.Form.Controls("CheckBox2").checked = FALSE then
		for j=0 to linestr.Length -1
		e.Form.Controls(linestr(j)).value=Nothing
		currentRow(linestr(j))=0
		e.Form.Controls(linestr(j)).BackColor = Color.White
		next
		End IF
	End Sub
	
	
	
	''' <summary>
	''' Copies the 分位_Y control value into the other nine Y fields and shades them, whatever the
	''' checkbox state. If CheckBox2 is unchecked, the second loop then zeroes those same fields, so
	''' the copy does not last.
	''' </summary>
	Public Sub CheckedChanged_3a951925(ByVal e As ControlEventArgs)
		dim moneystr as String
		dim linestr() as string
		dim i,j as integer
		dim currentRow as Row 
		currentRow= GlobalProperties.Tables("支票_pconf").Current
		moneystr="角位_Y,个位_Y,十位_Y,百位_Y,千位_Y,万位_Y,十万_Y,百万_Y,千万_Y,亿位_Y"
		linestr=moneystr.Split(",")
		for i=0 to linestr.Length -1
		currentRow(linestr(i))=e.Form.Controls("分位_Y").value
		e.Form.Controls(linestr(i)).BackColor = Color.Gainsboro
		Next
		if e.Form.Controls("CheckBox2").checked = FALSE then
		for j=0 to linestr.Length -1
		e.Form.Controls(linestr(j)).value=Nothing
		currentRow(linestr(j))=0
		e.Form.Controls(linestr(j)).BackColor = Color.White
		next
		End IF
	End Sub
	
	''' <summary>
	''' Builds a comma-terminated list of the names of the form's TextBox controls, for example
	''' "TextBox1,TextBox2,". If the form has none, the variable stays Nothing.
	''' </summary>
	Public Sub Click_3a9afcfb(ByVal e As ControlEventArgs)
		Dim textBoxNames As String
		For Each temp as Control In e.Form.controls
			If typeof temp is TextBox Then
				textBoxNames=textBoxNames & temp.Name & ","
			End If
		Next
		e.Form.Controls("TextBox2").Value = textBoxNames
	End Sub
	
	Public Sub DataFormat_3b78491b(ByVal e As BindingEventArgs)
		' Shows one GetDigit piece of the amount with a ￥ prefix; the sibling handlers differ only
		' in the second argument.
		e.Value = ChineseFunctions.GetDigit(e.Value, 2, "￥")
	End Sub
	
	''' <summary>
	''' Reloads the distinct customer names from the "data" connection each time the box gets focus,
	''' so newly added customers show up without reopening the form.
	''' </summary>
	Public Sub Enter_3bcc0f6f(ByVal e As ControlEventArgs)
		Dim cmd As New SQLCommand()
		cmd.ConnectionName = "data"
		cmd.CommandText = "SELECT DISTINCT 单位名称 From {客户资料}"
		Dim dt As DataTable = cmd.ExecuteReader()
		e.Sender.ComboList = dt.GetComboListString("单位名称","","")
	End Sub
	
	''' <summary>
	''' Checks a typed name against the loaded 客户资料 table, with single quotes doubled inside the
	''' filter literal. An empty name is skipped. An unknown name only shows a message and returns
	''' focus; validation is not cancelled.
	''' </summary>
	Public Sub Validating_3bcc0f6f(ByVal e As ControlEventArgs)
		Dim CustomerName As String = e.Form.Controls("收款人全称").value
		If Not CustomerName = "" Then
			Dim dr As DataRow = GlobalProperties.DataTables("客户资料").Find("单位名称 = '" & Replace(CustomerName, "'", "''") & "'")
			If dr Is Nothing Then
				MessageBox.Show("您输入的客户名称在系统中不存在,请点击右边的<...>按钮添加单位后再选择此单位!","提示信息:输入的单位不存在",MessageBoxButtons.OK,MessageBoxIcon.Information)
				e.Form.Controls("收款人全称").Select
			End If
		End If
	End Sub
	
	''' <summary>
	''' Checks every listed layout field in order and stops at the first empty one. It then looks up
	''' the bank's 序号 as the format code, refuses a code that any row already holds, writes 内码 and
	''' 格式名称 into the current row, saves and closes.
	''' </summary>
	Public Sub Click_3befdb42(ByVal e As ControlEventArgs)
		Dim fieldList as string 
		Dim fieldNames() as string 
		Dim i as Integer
		fieldList="收款人行名_X,汇款人_Y,分位_Y,万位_Y,年_Y,十位_X,十位_Y,年_X,用途_X,个位_X,收款账号_Y,收款人_Y,十万_X,金额大写_Y,千万_X,万位_X,百位_X,十万_Y,日_Y,角位_X,日_X,月_Y,千位_X,付款账号_X,千位_Y,汇出行名_Y,月_X,收款账号_X,付款行名_X,分位_X,金额大写_X,收款人行名_Y,百万_Y,百万_X,用途_Y,汇款账号_Y,收款人_X,个位_Y,付款人_X,角位_Y,千万_Y,百位_Y,L付款人开户行_X,L年_X,L月_X,L日_X,L付款人_X,L付款人账号_X,L年_Y,L月_Y,L日_Y,L付款人_Y,L付款人账号_Y,L付款人开户行_Y,L金额_X,L收款人_X,L收款人账号_X,L收款人开户行_X,L用途_X,L金额_Y,L收款人_Y,L收款人账号_Y,L收款人开户行_Y,L用途_Y,密码_X,密码_Y"
		fieldNames=fieldList.Split (",")
		for i=0 to fieldNames.Length-1
			if e.Form.Controls(fieldNames(i)).value Is nothing then
				messagebox.Show(fieldNames(i) & "不能为空,请检查")
				e.Form.Controls(fieldNames(i)).Select
				exit sub
			End If
		Next
		
		
		Dim bankCombo As ComboBox = e.Form.Controls("ComboBox1")
		Dim cmd As New SQLCommand()
		cmd.ConnectionName = "data"
		' This runs before the null check below; CStr(Nothing) gives an empty name, so the query
		' just finds no bank.
		cmd.CommandText = "select 序号 from {银行列表} where 行名='" & Replace(CStr(bankCombo.Value), "'", "''") & "'"
		dim formatCode As String = cmd.ExecuteScalar
		If bankCombo.Value Is Nothing Then
		MessageBox.Show("请选择所属行名!","提示")
		Exit sub
		End If
		
		dim currentRow as Row = GlobalProperties.Tables("贷记_pconf").Current
		' The loop also visits the current row, so saving again with a code that row already holds
		' is refused as well.
		For Each row as Row In GlobalProperties.Tables("贷记_pconf").rows
		If formatCode = row("内码") Then
		MessageBox.Show("当前格式编号已经存在,不能重复添加,请修改!")
		exit sub
		End If
		Next
		currentRow("内码")=formatCode
		currentRow("格式名称")=bankCombo.Value & "贷记凭证"
		GlobalProperties.DataTables("贷记_pconf").Save()
		MessageBox.Show("保存成功")
		e.Form.Close()
		
		
	End Sub
	
	Public Sub DataFormat_3ca46c12(ByVal e As BindingEventArgs)
		e.Value = ChineseFunctions.GetDigit(e.Value, 1, "￥")
	End Sub
	
	''' <summary>
	''' When checked, the 显示作废单据 setting decides the filter: "是" shows all rows and "否" hides voided
	''' ones. Any other value leaves the filter unchanged. Column resizing runs on every change.
	''' </summary>
	Public Sub CheckedChanged_3cb361c2(ByVal e As ControlEventArgs)
		If e.Sender.Checked = True Then
			'读取系统设置里的INI参数
			Dim cmd As New SQLCommand()
			cmd.ConnectionName = "data"
			cmd.CommandText = "select 列值 from {系统设置} where 列名='显示作废单据'"
			Dim ShowDelete As String = cmd.ExecuteScalar()
			'修改过滤,使作废单据不显示
			If ShowDelete = "是" Then
				GlobalProperties.Tables("支票修改列表_table1").filter = ""
			ElseIf ShowDelete = "否" Then
				GlobalProperties.Tables("支票修改列表_table1").filter = "[作废]=false"
			End If
		End If
		
		GlobalProperties.Tables("支票修改列表_table1").AutoSizeCols(2)
		
	End Sub
	
	''' <summary>
	''' Prefixes the yuan sign; a Nothing value shows as the sign alone.
	''' </summary>
	Public Sub DataFormat_3cdf76e3(ByVal e As BindingEventArgs)
		e.Value = "￥" & e.Value
	End Sub
	
	Public Sub ValueChanged_3d659f4f(ByVal e As ControlEventArgs)
		e.Form.Controls("textbox7").text = ChineseFunctions.CUMoney(e.Sender.Value)
	End Sub
	
	''' <summary>
	''' Rejects amounts of 99999999 or more and negative amounts; setting Cancel keeps focus in the
	''' box.
	''' </summary>
	Public Sub Validating_3d659f4f(ByVal e As ControlEventArgs)
		
	if e.Sender.Value >= 99999999  then
	MessageBox.Show("金额过大请重新输入!","提示信息", MessageBoxButtons.OK,MessageBoxIcon.Information)
	e.cancel =true
	elseif e.Sender.Value <0 then 
	MessageBox.Show("金额不能为负数")
	e.cancel = true
	End if 
	End Sub
	
	''' <summary>
	''' Swaps the numeric box for textbox7, which shows the amount in uppercase Chinese.
	''' </summary>
	Public Sub MouseLeave_3d659f4f(ByVal e As ControlEventArgs)
		e.Sender.Visible = False
		e.Form.Controls("textbox7").value = ChineseFunctions.CUMoney(e.Sender.value)
		e.Form.Controls("textbox7").Visible = true
	End Sub
	
	''' <summary>
	''' After a Yes, the cheque number is released before the row is deleted: its issue time and
	''' unit are cleared and 使用否 is set to false. Every DataTable is then saved, and this also
	''' happens when the table is empty. Answering No returns without saving.
	''' </summary>
	Public Sub Click_3dfba846(ByVal e As ControlEventArgs)
		If GlobalProperties.Tables("支票").Rows.Count > 0 Then
			If MessageBox.Show("确认是否真的要删除?","提示",MessageBoxButtons.YesNo,MessageBoxIcon.Question) = DialogResult.Yes Then				
				Dim cRow As Row = GlobalProperties.Tables("支票").Current
				Dim rCode As Datarow = GlobalProperties.DataTables("支票号码").Find("[支票号码]='" & cRow("支票号码") & "'")
				'并且将此号码的开具单位，开具日期，清空，并且设置使用否为否
				If Not rCode Is Nothing Then
					rCode("开具时间") = Nothing 
					rCode("开具单位") = Nothing 
					rCode("使用否")=false
				End If
				GlobalProperties.Tables("支票").Current.Delete
			Else
				Return
			End If
		End If
		For Each dt As DataTable IN GlobalProperties.DataTables
			dt.Save()
		Next 			
	End Sub
	
	''' <summary>
	''' Printing opens only when the current row has no unsaved changes.
	''' </summary>
	Public Sub Click_3e0ca551(ByVal e As ControlEventArgs)
		If GlobalProperties.Tables("支票").Rows.Count > 0 Then
			'如果当前单据没保存，提示必须保存才能打印
			If GlobalProperties.Tables("支票").Current.datarow.RowState <> DataRowState.Unchanged Then
				Messagebox.Show("请保存单据后再执行打印操作","提示信息",Messageboxbuttons.OK)
			Else
				GlobalProperties.Forms("票据打印").Open()
			End If
			
		Else
			Messagebox.Show("请增加单据后再保存!","提示信息",Messageboxbuttons.OK)
			Exit Sub
		End If
		
	End Sub
	
	''' <summary>
	''' RadioButton1 limits the list to the last 180 days and RadioButton2 to the last 30; otherwise
	''' the filter is cleared.
	''' </summary>
	Public Sub Click_3e2a306e(ByVal e As ControlEventArgs)
		'获取本月日期
		Dim todayDate As DateTime = Date.Today
		Dim since30Days As DateTime = todayDate.AddDays(-30)
		Dim since180Days As Datetime = todayDate.AddDays(-180)
		If e.Form.Controls("RadioButton1").checked = True Then
			
			GlobalProperties.Tables("电汇单修改列表_Table1").filter = "[开票日期]>='" & since180Days & "'"
		ElseIf e.Form.Controls("RadioButton2").checked = True Then
			
			GlobalProperties.Tables("电汇单修改列表_Table1").filter = "[开票日期]>='" & since30Days & "'"
		Else
			GlobalProperties.Tables("电汇单修改列表_Table1").filter = ""
		End If
	End Sub
	
	''' <summary>
	''' Same scheme as CheckedChanged_39d4dcd0, but the base is 千万_X and there are nine digits; with
	''' base 50 and gap 5, 百万_X becomes 55 and 分位_X becomes 95.
	''' </summary>
	Public Sub CheckedChanged_3eacd47c(ByVal e As ControlEventArgs)
		If e.Form.Controls("TextBox1").value = nothing Then
		MessageBox.Show("请输入各金额位的间隔值一般为4或者5毫米")
		e.Form.Controls("TextBox1").Select
		Exit sub
		End IF
		
		if e.Form.Controls("千万_X").value = nothing Then
		MessageBox.Show("请输入亿位的横向值,如果不确认可用直尺测试一下到左边的距离")
		e.Form.Controls("千万_X").Select
		Exit sub
		End If
		
		dim moneystr as String
		dim linestr() as string
		dim i,j as integer
		dim currentRow as Row 
		dim textgap as Single 
		currentRow= GlobalProperties.Tables("贷记_pconf").Current
		textgap=e.Form.Controls("TextBox1").text
		moneystr="百万_X,十万_X,万位_X,千位_X,百位_X,十位_X,个位_X,角位_X,分位_X"
		linestr=moneystr.Split(",")
		if e.Form.Controls("CheckBox2").checked =true then 
		for i=0 to linestr.Length -1
		currentRow(linestr(i))=currentRow("千万_X")+textgap*(i+1)  
		e.Form.Controls(linestr(i)).BackColor = Color.Gainsboro
		Next
		End If
		if e.Form.Controls("CheckBox2").checked = FALSE then
		for j=0 to linestr.Length -1
		e.Form.Controls(linestr(j)).value=Nothing
		currentRow(linestr(j))=0
		e.Form.Controls(linestr(j)).BackColor = Color.White
		next
		End IF	
	End Sub
	
	Public Sub DataFormat_3f072637(ByVal e As BindingEventArgs)
		e.Value = ChineseFunctions.CUMoney(e.Value)
	End Sub
	
	''' <summary>
	''' A new row is added first, so the opened form's save handler works on that row as Current.
	''' </summary>
	Public Sub Click_3f936387(ByVal e As ControlEventArgs)
		
		GlobalProperties.Tables("贷记_pconf").AddNew
		GlobalProperties.Forms("贷记格式添加").Open
		GlobalProperties.DataTables("贷记_pconf").Save
		
	End Sub
	
	''' <summary>
	''' Same as CheckedChanged_3a951925, but for 电汇_pconf with CheckBox5 controlling the reset.
	''' </summary>
	Public Sub CheckedChanged_3f9984de(ByVal e As ControlEventArgs)
		dim moneystr as String
		dim linestr() as string
		dim i,j as integer
		dim currentRow as Row 
		currentRow= GlobalProperties.Tables("电汇_pconf").Current
		moneystr="角位_Y,个位_Y,十位_Y,百位_Y,千位_Y,万位_Y,十万_Y,百万_Y,千万_Y,亿位_Y"
		linestr=moneystr.Split(",")
		for i=0 to linestr.Length -1
		currentRow(linestr(i))=e.Form.Controls("分位_Y").value
		e.Form.Controls(linestr(i)).BackColor = Color.Gainsboro
		Next
		if e.Form.Controls("CheckBox5").checked = FALSE then
		for j=0 to linestr.Length -1
		e.Form.Controls(linestr(j)).value=Nothing
		currentRow(linestr(j))=0
		e.Form.Controls(linestr(j)).BackColor = Color.White
		next
		End IF
	End Sub
	
	Public Sub DataFormat_40a3865d(ByVal e As BindingEventArgs)
		e.Value = ChineseFunctions.GetDigit(e.Value, 7, "￥")
	End Sub
	
	Public Sub DataFormat_40b62f35(ByVal e As BindingEventArgs)
		e.Value = ChineseFunctions.GetDigit(e.Value, 6, "￥")
	End Sub
	
	Public Sub DataFormat_40c2953e(ByVal e As BindingEventArgs)
		e.Value = ChineseFunctions.GetDigit(e.Value, - 1, "￥")
	End Sub
	
	Public Sub DataFormat_40d79ebd(ByVal e As BindingEventArgs)
		e.Value = ChineseFunctions.GetDigit(e.Value, - 2, "￥")
	End Sub
	
	''' <summary>
	''' Shows only the year of a date; a Nothing value is left as it is.
	''' </summary>
	Public Sub DataFormat_41038dfd(ByVal e As BindingEventArgs)
		If e.Value IsNot Nothing Then e.Value = e.Value.year
	End Sub
	
End Module
