' Prints the current 电汇单 record onto preprinted paper, placing each field as its own positioned
' text element. It runs only when a saved record exists. It then finds that record's layout row in
' 电汇_pconf by 内码 and the default printer in 系统设置. Each position is the layout row's X/Y value plus
' a global offset, so shifting the whole slip needs only 整体偏移_左 and 整体偏移_上 changed. Province and
' city fields appear only when their 显示 flag is set, and amount digits appear only when GetDigit
' returns non-empty text.
Option Compare Text
Imports System.Windows.Forms
Imports Foxtable
Imports System.Threading.Thread
Imports System.Data.Odbc
Imports System.Drawing
Imports System.Drawing.Printing
Imports System.Drawing.Drawing2D
Imports System.Data.SqlClient
Imports System.Math
Imports C1.C1Preview

Partial Module UserCode
	Public Sub Click_6616fec1(ByVal e As Foxtable.ControlEventArgs)
		' An empty table, or a current row that has been modified, stops the handler before
		' anything is built, so the slip never shows values that differ from the stored record.
		If Tables("电汇单").Rows.Count > 0 Then
			'这里再加一个判断
			If Tables("电汇单").Current.DataRow.RowState <> Foxtable.DataRowState.Unchanged Then
				MessageBox.Show("请保存单据后再执行打印操作", "提示信息", MessageBoxButtons.OK)
				Exit Sub
			End If
		Else
			MessageBox.Show("请增加单据后再打印!", "提示信息", MessageBoxButtons.OK)
			Exit Sub
		End If
		Dim r = Tables("电汇单").Current
		' 内码 is the key that joins this slip to its print layout row in 电汇_pconf.
		Dim nm As String = r("内码")

		Dim t As C1.C1Preview.RenderText = Nothing
		Dim rl As C1.C1Preview.RenderText = Nothing
		Dim payeeBankTxt As C1.C1Preview.RenderText = Nothing
		Dim tz As C1.C1Preview.RenderText = Nothing
		Dim extraInfoTxt As C1.C1Preview.RenderText = Nothing
		Dim ytxt As C1.C1Preview.RenderText = Nothing
		Dim mtxt As C1.C1Preview.RenderText = Nothing
		Dim dtxt As C1.C1Preview.RenderText = Nothing
		Dim yh1 As C1.C1Preview.RenderText = Nothing
		Dim yh1zh As C1.C1Preview.RenderText = Nothing
		Dim yh1ProvinceTxt As C1.C1Preview.RenderText = Nothing
		Dim yh1CityTxt As C1.C1Preview.RenderText = Nothing
		Dim yh1hm As C1.C1Preview.RenderText = Nothing
		Dim payeeNameTxt As C1.C1Preview.RenderText = Nothing

		Dim payeeAccountTxt As C1.C1Preview.RenderText = Nothing
		Dim payeeProvinceTxt As C1.C1Preview.RenderText = Nothing
		Dim payeeCityTxt As C1.C1Preview.RenderText = Nothing

		Dim Amount As C1.C1Preview.RenderText = Nothing
		Dim paystr As C1.C1Preview.RenderText = Nothing
		Dim Fill As C1.C1Preview.RenderText = Nothing


		Dim pr As Foxtable.Row
		'用来平移的参数
		Dim PDValueX As Integer
		' These global offsets are added to every element's coordinates; for example, a layout X
		' of 120 with an offset of 5 places the text at 125.
		Dim PDValueY As Integer

		Dim tb As Foxtable.Table = Tables("电汇_pconf")

		REM 查找数据
		Dim Position As Integer = tb.FindRow("[内码]='" & nm.Replace("'", "''") & "'", tb.Position + 1, True)
		' Single quotes in 内码 are doubled so that a code containing one still forms a valid
		' filter, and the search starts just past the config table's current position. A miss
		' means no layout exists, and the handler exits without printing.
		If Position >= 0 Then
			Tables("电汇_pconf").Position = Position
		Else
			MessageBox.Show("当前单据未定义打印格式,请到格式定义处添加本行电汇打印格式!")
			Exit Sub
		End If

		' Moving Position first makes Current the matched layout row, and every later coordinate
		' read depends on that.
		pr = Tables("电汇_pconf").Current

		'整体平移参数读取
		PDValueX = pr("整体偏移_左")
		PDValueY = pr("整体偏移_上")

		Dim pd As New PrintDoc()

		REM 自定义边距
		pd.PageSetting.LeftMargin = 1
		' Near-zero margins keep the configured coordinates from being shifted inward by default
		' page margins.
		pd.PageSetting.BottomMargin = 1
		pd.PageSetting.TopMargin = 1
		pd.PageSetting.RightMargin = 1


		REM 纸张大小自定义
		pd.PageSetting.Width = Val(pr("长度"))
		' Paper size comes from the layout row, and Val turns a blank or non-numeric cell into 0.
		pd.PageSetting.Height = Val(pr("宽度"))



		REM 获取默认打印机
		Dim r1 As DataRow = DataTables("系统设置").Find("列名 = '默认打印机'", "", 0)
		' With no printer stored, the handler returns after opening the settings form, so the user
		' has to start printing again.
		If r1("列值") = "" Then
			' After this message the settings form opens, and nothing is printed until a printer
			' is chosen there.
			MessageBox.Show("未设置默认打印,请在稍后弹出的窗口中选择默认打印机", "提示信息")
			Forms("系统设置").Open()
			Return
		Else
			pd.PrinterName = r1("列值")
		End If


		' Under Option Compare Text these comparisons ignore case, and any other 汇款方式 value leaves
		' the slip without a tick mark.
		If r("汇款方式") = "普通" Then
			paystr = New C1.C1Preview.RenderText()
			paystr.Text = "√"
			paystr.X = Val(pr("类型p_X")) + PDValueX
			paystr.Y = Val(pr("类型p_Y")) + PDValueY
			pd.Body.Children.Add(paystr)
		ElseIf r("汇款方式") = "加急" Then
			paystr = New C1.C1Preview.RenderText()
			paystr.Text = "√"
			paystr.X = Val(pr("类型J_X")) + PDValueX
			paystr.Y = Val(pr("类型J_Y")) + PDValueY
			pd.Body.Children.Add(paystr)
		End If


		REM 年月日
		ytxt = New C1.C1Preview.RenderText()
		' The year is printed in full, while month and day are zero-padded to two digits; March 5
		' prints "03" and "05".
		ytxt.Text = CType(r("开票日期").year, String)
		ytxt.X = Val(pr("年_X")) + PDValueX
		ytxt.Y = Val(pr("年_Y")) + PDValueY
		pd.Body.Children.Add(ytxt)

		mtxt = New C1.C1Preview.RenderText()
		mtxt.Text = Format(r("开票日期").month, "00")
		mtxt.X = Val(pr("月_X")) + PDValueX
		mtxt.Y = Val(pr("月_Y")) + PDValueY
		pd.Body.Children.Add(mtxt)

		dtxt = New C1.C1Preview.RenderText()
		dtxt.Text = Format(r("开票日期").day, "00")
		dtxt.X = Val(pr("日_X")) + PDValueX
		dtxt.Y = Val(pr("日_Y")) + PDValueY
		pd.Body.Children.Add(dtxt)


		REM 汇款人全称
		yh1 = New C1.C1Preview.RenderText()
		yh1.Text = r("汇款人_全称")
		yh1.X = Val(pr("汇款人_全称_X")) + PDValueX
		yh1.Y = Val(pr("汇款人_全称_Y")) + PDValueY
		pd.Body.Children.Add(yh1)

		REM 汇款人账号
		yh1zh = New C1.C1Preview.RenderText()
		yh1zh.Text = r("汇款人_账号")
		yh1zh.X = Val(pr("汇款人_账号_X")) + PDValueX
		yh1zh.Y = Val(pr("汇款人_账号_Y")) + PDValueY
		pd.Body.Children.Add(yh1zh)

		REM 汇款人 省
		If pr("汇款人_省_显示") = True Then
			yh1ProvinceTxt = New C1.C1Preview.RenderText()
			yh1ProvinceTxt.Text = r("汇款人_省")
			yh1ProvinceTxt.X = Val(pr("汇款人_省_X")) + PDValueX
			yh1ProvinceTxt.Y = Val(pr("汇款人_省_Y")) + PDValueY
			pd.Body.Children.Add(yh1ProvinceTxt)
		End If


		REM 汇款人市
		If pr("汇款人_市_显示") = True Then
			yh1CityTxt = New C1.C1Preview.RenderText()
			yh1CityTxt.Text = r("汇款人_市")
			yh1CityTxt.X = Val(pr("汇款人_市_X")) + PDValueX
			yh1CityTxt.Y = Val(pr("汇款人_市_Y")) + PDValueY
			pd.Body.Children.Add(yh1CityTxt)
		End If


		REM 汇款人行名
		yh1hm = New C1.C1Preview.RenderText()
		yh1hm.Text = r("汇款人_行名")
		yh1hm.X = Val(pr("汇出行名称_X")) + PDValueX
		yh1hm.Y = Val(pr("汇出行名称_Y")) + PDValueY
		pd.Body.Children.Add(yh1hm)

		REM 收款人全称
		payeeNameTxt = New C1.C1Preview.RenderText()
		payeeNameTxt.Text = r("收款人_全称")
		payeeNameTxt.X = Val(pr("收款人_全称_X")) + PDValueX
		payeeNameTxt.Y = Val(pr("收款人_全称_Y")) + PDValueY
		pd.Body.Children.Add(payeeNameTxt)


		REM 收款人账号
		payeeAccountTxt = New C1.C1Preview.RenderText()
		payeeAccountTxt.Text = r("收款人_账号")
		payeeAccountTxt.X = Val(pr("收款人_账号_X")) + PDValueX
		payeeAccountTxt.Y = Val(pr("收款人_账号_Y")) + PDValueY
		pd.Body.Children.Add(payeeAccountTxt)


		REM 收款人省
		If pr("收款人_省_显示") = True Then
			payeeProvinceTxt = New C1.C1Preview.RenderText()
			payeeProvinceTxt.Text = r("收款人_省")
			payeeProvinceTxt.X = Val(pr("收款人_省_X")) + PDValueX
			payeeProvinceTxt.Y = Val(pr("收款人_省_Y")) + PDValueY
			pd.Body.Children.Add(payeeProvinceTxt)
		End If

		REM 收款人市
		If pr("收款人_市_显示") = True Then
			payeeCityTxt = New C1.C1Preview.RenderText()
			payeeCityTxt.Text = r("收款人_市")
			payeeCityTxt.X = Val(pr("收款人_市_X")) + PDValueX
			payeeCityTxt.Y = Val(pr("收款人_市_Y")) + PDValueY
			pd.Body.Children.Add(payeeCityTxt)
		End If

		REM 收款人行名
		payeeBankTxt = New C1.C1Preview.RenderText()
		payeeBankTxt.Text = r("收款人_行名")
		payeeBankTxt.X = Val(pr("汇入行名称_X")) + PDValueX
		payeeBankTxt.Y = Val(pr("汇入行名称_Y")) + PDValueY
		pd.Body.Children.Add(payeeBankTxt)

		REM 加载用户模板所定义的预设项(结束)

		REM 金额大写
		Amount = New C1.C1Preview.RenderText()
		' The amount in words is set at font size 13, while the other fields keep the default
		' style.
		Amount.Text = CUMoney(r("金额"))
		Amount.Style.FontSize = 13
		Amount.X = Val(pr("金额大写_X")) + PDValueX
		Amount.Y = Val(pr("金额大写_Y")) + PDValueY
		pd.Body.Children.Add(Amount)


		REM 是否是注册用户,未注册用户开票金额大于5000的票据打印水印
		If Vars("reg") = False AndAlso r("金额") > 5000 Then '未注册
			MessageBox.Show("软件未注册前,开票金额超过5000,背景将出现水印,请慎重打印以免浪费票据", "温馨提示", MessageBoxButtons.OK, MessageBoxIcon.Information)
			' The watermark spans the whole body, rotated 24 degrees in large grey text, so it
			' overlays every field.
			Fill = New C1.C1Preview.RenderText()
			Fill.Text = "软件尚未注册不能打印金额超过5000的票据!"
			Fill.Width = "Parent.Width"
			Fill.Height = "Parent.Height"
			Fill.Style.TextAngle = 24
			Fill.Style.FontSize = 30
			Fill.Style.TextColor = Color.Gray
			pd.Body.Children.Add(Fill)
		End If


		REM 支付密码

		tz = New C1.C1Preview.RenderText()
		' tz is reused later for the 分 digit; reassigning it does not remove this element, because
		' the body's Children already holds it.
		tz.Text = r("密码")
		tz.X = Val(pr("支付密码_X")) + PDValueX
		tz.Y = Val(pr("支付密码_Y")) + PDValueY
		pd.Body.Children.Add(tz)


		REM 附加信息

		extraInfoTxt = New C1.C1Preview.RenderText()
		extraInfoTxt.Text = r("附加信息")
		extraInfoTxt.X = Val(pr("附加信息_X")) + PDValueX
		extraInfoTxt.Y = Val(pr("附加信息_Y")) + PDValueY
		pd.Body.Children.Add(extraInfoTxt)

		REM 金额数字
		'**********亿位处理******
		If GetDigit(r("金额"), 8, "￥") <> "" Then
			t = New C1.C1Preview.RenderText()
			t.Text = GetDigit(r("金额"), 8, "￥")
			t.X = Val(pr("亿位_X")) + PDValueX
			t.Y = Val(pr("亿位_Y")) + PDValueY
			pd.Body.Children.Add(t)
		End If
		REM **********千万位处理******
		If (GetDigit(r("金额"), 7, "￥") <> "") Then
			t = New C1.C1Preview.RenderText()
			t.Text = GetDigit(r("金额"), 7, "￥")
			t.X = Val(pr("千万_X")) + PDValueX
			t.Y = Val(pr("千万_Y")) + PDValueY
			pd.Body.Children.Add(t)
		End If
		REM **********百万位处理******
		If (GetDigit(r("金额"), 6, "￥") <> "") Then
			t = New C1.C1Preview.RenderText()
			t.Text = GetDigit(r("金额"), 6, "￥")
			t.X = Val(pr("百万_X")) + PDValueX
			t.Y = Val(pr("百万_Y")) + PDValueY
			pd.Body.Children.Add(t)
		End If
		REM *********十万位处理*******
		If (GetDigit(r("金额"), 5, "￥") <> "") Then
			t = New C1.C1Preview.RenderText()
			t.Text = GetDigit(r("金额"), 5, "￥")
			t.X = Val(pr("十万_X")) + PDValueX
			t.Y = Val(pr("十万_Y")) + PDValueY
			pd.Body.Children.Add(t)
		End If
		REM *********万位处理*******
		If (GetDigit(r("金额"), 4, "￥") <> "") Then
			t = New C1.C1Preview.RenderText()
			t.Text = GetDigit(r("金额"), 4, "￥")
			t.X = Val(pr("万位_X")) + PDValueX
			t.Y = Val(pr("万位_Y")) + PDValueY
			pd.Body.Children.Add(t)
		End If
		REM *********千位处理*******
		If (GetDigit(r("金额"), 3, "￥") <> "") Then
			t = New C1.C1Preview.RenderText()
			t.Text = GetDigit(r("金额"), 3, "￥")
			t.X = Val(pr("千位_X")) + PDValueX
			t.Y = Val(pr("千位_Y")) + PDValueY
			pd.Body.Children.Add(t)
		End If
		REM ********百位处理*****
		If (GetDigit(r("金额"), 2, "￥") <> "") Then
			t = New C1.C1Preview.RenderText()
			t.Text = GetDigit(r("金额"), 2, "￥")
			t.X = Val(pr("百位_X")) + PDValueX
			t.Y = Val(pr("百位_Y")) + PDValueY
			pd.Body.Children.Add(t)
		End If
		REM *********十位处理*******
		If (GetDigit(r("金额"), 1, "￥") <> "") Then
			t = New C1.C1Preview.RenderText()
			t.Text = GetDigit(r("金额"), 1, "￥")
			t.X = Val(pr("十位_X")) + PDValueX
			t.Y = Val(pr("十位_Y")) + PDValueY
			pd.Body.Children.Add(t)
		End If
		REM *********个位处理*******
		If (GetDigit(r("金额"), 0, "￥") <> "") Then
			t = New C1.C1Preview.RenderText()
			t.Text = GetDigit(r("金额"), 0, "￥")
			t.X = Val(pr("个位_X")) + PDValueX
			t.Y = Val(pr("个位_Y")) + PDValueY
			pd.Body.Children.Add(t)
		End If
		REM ********角处理******
		rl = New C1.C1Preview.RenderText()
		' Unlike the integer positions, 角 (-1) and 分 (-2) are always added, even when GetDigit
		' returns empty text.
		rl.Text = GetDigit(r("金额"), -1, "￥")
		rl.X = Val(pr("角位_X")) + PDValueX
		rl.Y = Val(pr("角位_Y")) + PDValueY
		pd.Body.Children.Add(rl)
		REM *********分处理*******
		tz = New C1.C1Preview.RenderText()
		tz.Text = GetDigit(r("金额"), -2, "￥")
		tz.X = Val(pr("分位_X")) + PDValueX
		tz.Y = Val(pr("分位_Y")) + PDValueY
		pd.Body.Children.Add(tz)
		' Turning AutoRotate off keeps the page orientation as configured, so the coordinates stay
		' aligned with the preprinted slip.
		pd.AutoRotate = False
		pd.Print()
	End Sub
End Module
