' Two button handlers: one prints the current 进账单 record onto a preprinted slip, and the other
' adds a 贷记凭证 row. The print handler finds a layout row in 进账_pconf by the slip's 内码. From that
' row it takes the page size, a global offset and each field's X/Y, then places one RenderText per
' field on a PrintDoc sent to the printer named in 系统设置. The amount is printed once as a whole and
' again digit by digit into per-place cells through GetDigit. Option Compare Text makes the string
' comparisons here ignore case.
Option Compare Text
Imports Foxtable

Partial Public Module UserCode

    Public Sub Click_e7b975ac(ByVal e As Foxtable.ControlEventArgs)
      ' r is the slip being printed; its 内码 keys the layout lookup, and its fields supply all the
      ' printed text.
      Dim r As Row = Tables("进账单").Current
      Dim nm As String = r("内码")
      Dim t As Table = Tables("进账_pconf")

      ' The search starts one row past the current position in 进账_pconf, so matches after the
      ' current layout row are found first. A result below zero means no layout row was found.
      Dim i As Integer = t.FindRow("[内码]='" & nm & "'", t.Position + 1, True)

      If i >= 0 Then
        ' Moving the table's position makes the found row Current, which is then read as the
        ' layout row.
        Tables("进账_pconf").Position = i
        Dim row As Row = Tables("进账_pconf").Current
        ' x and y are added to every element's coordinates below, so one pair shifts the whole
        ' print; e.g. 年_X of 30 with 偏移_左 of 2 places the year at 32.
        Dim x As Integer = row("偏移_左")
        Dim y As Integer = row("偏移_上")


        Dim printDoc As New PrintDoc

        printDoc.PageSetting.LeftMargin = 1
        printDoc.PageSetting.BottomMargin = 1
        printDoc.PageSetting.TopMargin = 1
        printDoc.PageSetting.RightMargin = 1
        ' Width comes from 长度 and Height from 宽度. Val turns the text into a number, and text with
        ' no leading digits gives 0.
        printDoc.PageSetting.Width = Val(row("长度"))
        printDoc.PageSetting.Height = Val(row("宽度"))


        Dim dr As Foxtable.DataRow, d As DataTables = GlobalProperties.DataTables
        ' The printer name is stored as the 列值 of the 系统设置 row whose 列名 is 默认打印机.
        dr = d("系统设置").Find("列名 = '默认打印机'", "", 0)
        ' When no default printer is set, the settings form is opened and nothing is printed.
        If dr("列值") = "" Then
          MessageBox.Show("未设置默认打印,请在稍后弹出的窗口中选择默认打印机", "提示信息")
          Forms("系统设置").Open(Integer.MaxValue, Integer.MaxValue)
          Return
        Else
          printDoc.PrinterName = CStr(dr("列值"))
        End If

        Dim p1 As New C1.C1Preview.RenderText


        '年
        p1.Text = CStr(r("开票日期").year)

        p1.X = Val(row("年_X")) + x
        p1.Y = Val(row("年_Y")) + y
        printDoc.Body.Children.Add(p1)

        '月
        Dim p14 As New C1.C1Preview.RenderText
        p14.Text = Format(r("开票日期").month, "00")

        p14.X = Val(row("月_X")) + x
        p14.Y = Val(row("月_Y")) + y

        printDoc.Body.Children.Add(p14)

        '日
        Dim p13 As New C1.C1Preview.RenderText
        p13.Text = Format(r("开票日期").day, "00")

        p13.X = Val(row("日_X")) + x
        p13.Y = Val(row("日_Y")) + y
        printDoc.Body.Children.Add(p13)

        '出票人_全称
        Dim p2 As New C1.C1Preview.RenderText
        p2.Text = CStr(r("出票人_全称"))
        p2.X = Val(row("出票人_全称_X")) + x
        p2.Y = Val(row("出票人_全称_Y")) + y
        printDoc.Body.Children.Add(p2)

        '出票人_账号
        Dim p22 As New C1.C1Preview.RenderText
        p22.Text = CStr(r("出票人_账号"))
        p22.X = Val(row("出票人_账号_X")) + x
        p22.Y = Val(row("出票人_账号_Y")) + y
        printDoc.Body.Children.Add(p22)

        '出票人_开户行名
        Dim p23 As New C1.C1Preview.RenderText
        p23.Text = CStr(r("出票人_开户行"))
        p23.X = Val(row("出票人_开户行名_X")) + x
        p23.Y = Val(row("出票人_开户行名_Y")) + y
        printDoc.Body.Children.Add(p23)

        '收款人_全称
        Dim p24 As New C1.C1Preview.RenderText
        p24.Text = CStr(r("收款人_全称"))
        p24.X = Val(row("收款人_全称_X")) + x
        p24.Y = Val(row("收款人_全称_Y")) + y
        printDoc.Body.Children.Add(p24)

        '收款人_账号
        Dim p25 As New C1.C1Preview.RenderText
        p25.Text = CStr(r("收款人_账号"))
        p25.X = Val(row("收款人_账号_X")) + x
        p25.Y = Val(row("收款人_账号_Y")) + y
        printDoc.Body.Children.Add(p25)

        '收款人_开户行名
        Dim p26 As New C1.C1Preview.RenderText
        p26.Text = CStr(r("收款人_开户行"))
        p26.X = Val(row("收款人_开户行名_X")) + x
        p26.Y = Val(row("收款人_开户行名_Y")) + y
        printDoc.Body.Children.Add(p26)

        '金额(亿，千万，百万，十万，万，千，百，十，个，角，分)
        Dim p3 As New C1.C1Preview.RenderText

        ' The amount text is converted by CUMoney before printing and set in a 13-point font,
        ' larger than the other fields.
        p3.Text = CUMoney(CStr(r("金额")))

        p3.Style.FontSize = 13
        p3.X = Val(row("金额_X")) + x
        p3.Y = Val(row("金额_Y")) + y

        printDoc.Body.Children.Add(p3)
        ' When reg is False and the amount is above 5000, a warning is shown and a gray, rotated
        ' notice is added across the body, but printing still goes ahead.
        If GlobalProperties.Vars.Var("reg") = False AndAlso r("金额") > 5000 Then
          MessageBox.Show("软件未注册前,开票金额超过5000,背景将出现水印,请慎重打印以免浪费票据", "温馨提示", MessageBoxButtons.OK, MessageBoxIcon.Information)
          Dim l1 As New C1.C1Preview.RenderText
          l1.Text = "软件尚未注册不能打印金额超过5000的票据!"
          ' Width and Height are given as expressions, so the notice spans the parent area instead
          ' of sitting at a fixed X/Y.
          l1.Width = "Parent.Width"
          l1.Height = "Parent.Height"
          l1.Style.TextAngle = 24
          l1.Style.FontSize = 30
          l1.Style.TextColor = Color.Gray
          printDoc.Body.Children.Add(l1)
        End If
        '票据张数
        Dim p17 As New C1.C1Preview.RenderText
        p17.Text = CStr(r("票据张数"))
        p17.X = Val(row("票据张数_X")) + x
        p17.Y = Val(row("票据张数_Y")) + y

        printDoc.Body.Children.Add(p17)

        '票据种类
        Dim p18 As New C1.C1Preview.RenderText
        p18.Text = CStr(r("票据种类"))
        p18.X = Val(row("票据种类_X")) + x
        p18.Y = Val(row("票据种类_Y")) + y

        printDoc.Body.Children.Add(p18)


        '票据号
        Dim p19 As New C1.C1Preview.RenderText
        p19.Text = CStr(r("票据号码"))
        p19.X = Val(row("票据号码_X")) + x
        p19.Y = Val(row("票据号码_Y")) + y

        printDoc.Body.Children.Add(p19)

        '亿位
        If GetDigit(CStr(r("金额")), 8, "￥") <> "" Then
          Dim p4 As New C1.C1Preview.RenderText
          p4.Text = GetDigit(CStr(r("金额")), 8, "￥")
          p4.X = Val(row("亿位_X")) + x
          p4.Y = Val(row("亿位_Y")) + y
          printDoc.Body.Children.Add(p4)
        End If
        '千万
        If GetDigit(CStr(r("金额")), 7, "￥") <> "" Then
          Dim p5 As New C1.C1Preview.RenderText
          p5.Text = GetDigit(CStr(r("金额")), 7, "￥")
          p5.X = Val(row("千万_X")) + x
          p5.Y = Val(row("千万_Y")) + y

          printDoc.Body.Children.Add(p5)
        End If
        '百万
        If GetDigit(CStr(r("金额")), 6, "￥") <> "" Then
          Dim p6 As New C1.C1Preview.RenderText
          p6.Text = GetDigit(CStr(r("金额")), 6, "￥")

          p6.X = Val(row("百万_X")) + x
          p6.Y = Val(row("百万_Y")) + y
          printDoc.Body.Children.Add(p6)
        End If
        '十万
        If GetDigit(CStr(r("金额")), 5, "￥") <> "" Then
          Dim p7 As New C1.C1Preview.RenderText
          p7.Text = GetDigit(CStr(r("金额")), 5, "￥")

          p7.X = Val(row("十万_X")) + x
          p7.Y = Val(row("十万_Y")) + y
          printDoc.Body.Children.Add(p7)
        End If
        '万位
        If GetDigit(CStr(r("金额")), 4, "￥") <> "" Then
          Dim p8 As New C1.C1Preview.RenderText
          p8.Text = GetDigit(CStr(r("金额")), 4, "￥")

          p8.X = Val(row("万位_X")) + x
          p8.Y = Val(row("万位_Y")) + y

          printDoc.Body.Children.Add(p8)
        End If
        '千位
        If GetDigit(CStr(r("金额")), 3, "￥") <> "" Then
          Dim p9 As New C1.C1Preview.RenderText
          p9.Text = GetDigit(CStr(r("金额")), 3, "￥")

          p9.X = Val(row("千位_X")) + x
          p9.Y = Val(row("千位_Y")) + y
          printDoc.Body.Children.Add(p9)
        End If
        '百位
        If GetDigit(CStr(r("金额")), 2, "￥") <> "" Then
          Dim p10 As New C1.C1Preview.RenderText

          p10.Text = GetDigit(CStr(r("金额")), 2, "￥")

          p10.X = Val(row("百位_X")) + x
          p10.Y = Val(row("百位_Y")) + y
          printDoc.Body.Children.Add(p10)
        End If
        '十位
        If GetDigit(CStr(r("金额")), 1, "￥") <> "" Then
          Dim p11 As New C1.C1Preview.RenderText
          p11.Text = GetDigit(CStr(r("金额")), 1, "￥")

          p11.X = Val(row("十位_X")) + x
          p11.Y = Val(row("十位_Y")) + y
          printDoc.Body.Children.Add(p11)
        End If
        '个位
        If GetDigit(CStr(r("金额")), 0, "￥") <> "" Then
          Dim p12 As New C1.C1Preview.RenderText
          p12.Text = GetDigit(CStr(r("金额")), 0, "￥")

          p12.X = Val(row("个位_X")) + x
          p12.Y = Val(row("个位_Y")) + y
          printDoc.Body.Children.Add(p12)
        End If
        '角位
        Dim p15 As New C1.C1Preview.RenderText
        ' Places -1 and -2 give 角 and 分. Unlike the integer places, these cells are always added,
        ' even when the text is empty.
        p15.Text = GetDigit(CStr(r("金额")), -1, "￥")

        p15.X = Val(row("角位_X")) + x
        p15.Y = Val(row("角位_Y")) + y
        printDoc.Body.Children.Add(p15)
        '分位
        Dim p16 As New C1.C1Preview.RenderText
        p16.Text = GetDigit(CStr(r("金额")), -2, "￥")

        p16.X = Val(row("分位_X")) + x
        p16.Y = Val(row("分位_Y")) + y
        printDoc.Body.Children.Add(p16)



        printDoc.AutoRotate = False ' 自动顺时针旋转90度打印
        printDoc.Print()
      Else
        ' Reached when no 进账_pconf row matched this 内码, so nothing is printed.
        MessageBox.Show("当前单据未定义打印格式,请到格式定义处添加本行票据打印格式!")
        Exit Sub
      End If

    End Sub

    Public Sub Click_e81ccc8e(ByVal e As Foxtable.ControlEventArgs)

      ' Current is only read when the table has rows.
      If Tables("贷记凭证").Rows.Count > 0 Then
        With Tables("贷记凭证")

          ' A new slip is started only when the current row has no pending changes; Added or
          ' Modified rows get the prompt instead.
          If .Current.DataRow.RowState = Foxtable.DataRowState.Unchanged Then
            .AddNew()
          Else
            MessageBox.Show("若想增加单据请先<保存按钮>或者<删除按钮>!", "提示", MessageBoxButtons.OK, MessageBoxIcon.Information)
          End If
        End With
      Else
        ' An empty table has no current row to check, so a row is added directly.
        Tables("贷记凭证").AddNew()

      End If
    End Sub
End Module
