' Button handlers for cheque and deposit-slip records. The first opens an edit form only when the
' 支票 table has rows. The second writes a typed name into the current cheque's 收款人L column. The
' third prints the current 进账单 row onto a preprinted form: it finds the layout row in 进账_pconf
' with the same 内码, adds that row's global offset to each field coordinate, builds a PrintDoc of
' RenderText items and sends it to the printer stored in 系统设置. Option Compare Text makes string
' comparisons such as the empty-printer test case-insensitive.
Option Compare Text

Imports Foxtable
Imports Foxtable.GlobalProperties
Imports Foxtable.ChineseFunctions

Partial Module UserCode

    Public Sub Click_7ee4c4a9(ByVal e As Foxtable.ControlEventArgs)
        '本事件由系统自动生成,请勿随意改动
        If Tables("支票").Rows.Count > 0 Then
            Forms("票据修改").Open()
        Else
            MessageBox.Show("系统当前无单据,请添加再执行修改操作!", "提示信息", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End If
    End Sub

    Public Sub Click_7f386342(ByVal e As Foxtable.ControlEventArgs)
        '本事件由系统自动生成,请勿随意改动
        Dim 收款人 As String

        ' The current row is written only when InputValue returns True, so cancelling the prompt
        ' leaves the data unchanged.
        If InputValue(收款人, "操作提示:更改收款人【存根联】", "请输入收款人的单位名称" & vbCrLf & "此功能适合支票右方收款人和存根联的单位不相同情况下使用!") Then
            With Tables("支票").Current

                ' Only 收款人L changes, so the stub payee can differ from the payee on the cheque's
                ' right side, as the prompt describes.
                .Item("收款人L") = 收款人

                MessageBox.Show("修改完成!")
            End With


        End If

    End Sub

    Public Sub Click_7f3b41a1(ByVal e As Foxtable.ControlEventArgs)
        '本事件由系统自动生成,请勿随意改动
        Dim cur As Foxtable.Row = Tables("进账单").Current
        ' 内码 is the key that links this slip to its print layout row.
        Dim ID As String = cur.Item("内码")
        ' The search starts one row after the layout table's current position. A result below zero
        ' means no layout row has this 内码.
        Dim find As Integer = Tables("进账_pconf").FindRow("[内码]='" & ID & "'", Tables("进账_pconf").Position + 1, True)
        If find >= 0 Then
            ' Moving Position makes .Current inside the With block refer to the matched layout
            ' row.
            Tables("进账_pconf").Position = find
            With Tables("进账_pconf").Current


                ' Both offsets are added to every field coordinate below, shifting the whole
                ' layout at once. For example, 年_X = 20 with 偏移_左 = 3 places the year at X = 23.
                Dim x As Integer = (.Item("偏移_左"))
                Dim y As Integer = (.Item("偏移_上"))
                Dim pd As New PrintDoc


                pd.PageSetting.LeftMargin = 1
                pd.PageSetting.BottomMargin = 1
                pd.PageSetting.TopMargin = 1

                pd.PageSetting.RightMargin = 1
                ' Page width comes from 长度 and height from 宽度. Val turns empty or non-numeric text
                ' into 0.
                pd.PageSetting.Width = Val(.Item("长度"))
                pd.PageSetting.Height = Val(.Item("宽度"))

                ' The printer name is read from the 系统设置 row whose 列名 is 默认打印机.
                Dim printerRow As Foxtable.DataRow = Foxtable.GlobalProperties.DataTables("系统设置").Find("列名 = '默认打印机'")
                ' When no default printer is stored, the settings form is opened and nothing is
                ' printed.
                If printerRow("列值") = "" Then '采用手动选择打印机
                    MessageBox.Show("未设置默认打印,请在稍后弹出的窗口中选择默认打印机", "提示信息")
                    Foxtable.GlobalProperties.Forms("系统设置").Open()
                    ' Returning here discards the built document, so the user must click again
                    ' after choosing a printer.
                    Return
                Else
                    pd.PrinterName = printerRow("列值")
                End If

                Dim txt1 As New C1.C1Preview.RenderText '画文字
                ' The year prints unpadded, while month and day are padded to two digits. For
                ' example, 5 March prints as 03 and 05.
                txt1.Text = cur.Item("开票日期").year
                txt1.X = Val(.Item("年_X")) + x
                txt1.Y = Val(.Item("年_Y")) + y
                pd.Body.Children.Add(txt1)

                Dim Txt2 As New C1.C1Preview.RenderText '画文字
                Txt2.Text = Format(cur.Item("开票日期").month, "00")
                Txt2.X = Val(.Item("月_X")) + x
                Txt2.Y = Val(.Item("月_Y")) + y
                pd.Body.Children.Add(Txt2)

                Dim Txt3 As New C1.C1Preview.RenderText '画文字
                Txt3.Text = Format(cur.Item("开票日期").day, "00")
                Txt3.X = Val(.Item("日_X")) + x
                Txt3.Y = Val(.Item("日_Y")) + y
                pd.Body.Children.Add(Txt3)

                Dim txt4 As New C1.C1Preview.RenderText '画文字
                txt4.Text = cur.Item("出票人_全称")
                txt4.X = Val(.Item("出票人_全称_X")) + x
                txt4.Y = Val(.Item("出票人_全称_Y")) + y
                pd.Body.Children.Add(txt4)

                Dim txt5 As New C1.C1Preview.RenderText '画文字
                txt5.Text = cur.Item("出票人_账号")
                txt5.X = Val(.Item("出票人_账号_X")) + x
                txt5.Y = Val(.Item("出票人_账号_Y")) + y
                pd.Body.Children.Add(txt5)

                Dim txt6 As New C1.C1Preview.RenderText '画文字
                txt6.Text = cur.Item("出票人_开户行")
                txt6.X = Val(.Item("出票人_开户行名_X")) + x
                txt6.Y = Val(.Item("出票人_开户行名_Y")) + y
                pd.Body.Children.Add(txt6)

                Dim txt7 As New C1.C1Preview.RenderText '画文字
                txt7.Text = cur.Item("收款人_全称")
                txt7.X = Val(.Item("收款人_全称_X")) + x
                txt7.Y = Val(.Item("收款人_全称_Y")) + y
                pd.Body.Children.Add(txt7)


                Dim txt8 As New C1.C1Preview.RenderText '画文字
                txt8.Text = cur.Item("收款人_账号")
                txt8.X = Val(.Item("收款人_账号_X")) + x
                txt8.Y = Val(.Item("收款人_账号_Y")) + y
                pd.Body.Children.Add(txt8)

                Dim txt9 As New C1.C1Preview.RenderText '画文字
                txt9.Text = cur.Item("收款人_开户行")
                txt9.X = Val(.Item("收款人_开户行名_X")) + x
                txt9.Y = Val(.Item("收款人_开户行名_Y")) + y
                pd.Body.Children.Add(txt9)

                Dim txt10 As New C1.C1Preview.RenderText '画文字
                ' The amount is written in words with CUMoney, at font size 13, the only field
                ' given an explicit size.
                txt10.Text = CUMoney(cur.Item("金额"))
                txt10.Style.FontSize = 13
                txt10.X = Val(.Item("金额_X")) + x
                txt10.Y = Val(.Item("金额_Y")) + y
                pd.Body.Children.Add(txt10)

                ' An unregistered copy (Vars.Var("reg") False) with an amount above 5000 gets a
                ' warning box and a gray watermark. The watermark is sized to the whole body,
                ' rotated 24 degrees, at font size 30. Printing still goes ahead.
                If Vars.Var("reg") = False Then
                    If cur.Item("金额") > 5000 Then
                        MessageBox.Show("软件未注册前,开票金额超过5000,背景将出现水印,请慎重打印以免浪费票据", "温馨提示", MessageBoxButtons.OK, MessageBoxIcon.Information)
                        Dim txt11 As New C1.C1Preview.RenderText()
                        txt11.Text = "软件尚未注册不能打印金额超过5000的票据!"
                        txt11.Width = "Parent.Width"
                        txt11.Height = "Parent.Height"
                        txt11.Style.TextAngle = 24
                        txt11.Style.FontSize = 30
                        txt11.Style.TextColor = Color.Gray
                        pd.Body.Children.Add(txt11)


                    End If
                End If

                Dim txt12 As New C1.C1Preview.RenderText '画文字
                txt12.Text = cur.Item("票据张数")
                txt12.X = Val(.Item("票据张数_X")) + x
                txt12.Y = Val(.Item("票据张数_Y")) + y
                pd.Body.Children.Add(txt12)

                Dim txt13 As New C1.C1Preview.RenderText '画文字
                txt13.Text = cur.Item("票据种类")
                txt13.X = Val(.Item("票据种类_X")) + x
                txt13.Y = Val(.Item("票据种类_Y")) + y
                pd.Body.Children.Add(txt13)

                Dim txt14 As New C1.C1Preview.RenderText '画文字
                txt14.Text = cur.Item("票据号码")
                txt14.X = Val(.Item("票据号码_X")) + x
                txt14.Y = Val(.Item("票据号码_Y")) + y
                pd.Body.Children.Add(txt14)

                ' The amount is also printed one digit per box. GetDigit positions 8 down to 0
                ' feed the 亿位 through 个位 boxes, and each box is added only when GetDigit returns
                ' non-empty text for that position.
                If GetDigit(cur.Item("金额"), 8) <> "" Then
                    Dim txt15 As New C1.C1Preview.RenderText '画文字
                    txt15.Text = GetDigit(cur.Item("金额"), 8)
                    txt15.X = Val(.Item("亿位_X")) + x
                    txt15.Y = Val(.Item("亿位_Y")) + y
                    pd.Body.Children.Add(txt15)
                End If
                If GetDigit(cur.Item("金额"), 7) <> "" Then
                    Dim txt16 As New C1.C1Preview.RenderText '画文字
                    txt16.Text = GetDigit(cur.Item("金额"), 7)
                    txt16.X = Val(.Item("千万_X")) + x
                    txt16.Y = Val(.Item("千万_Y")) + y
                    pd.Body.Children.Add(txt16)
                End If
                If GetDigit(cur.Item("金额"), 6) <> "" Then
                    Dim txt17 As New C1.C1Preview.RenderText '画文字
                    txt17.Text = GetDigit(cur.Item("金额"), 6)
                    txt17.X = Val(.Item("百万_X")) + x
                    txt17.Y = Val(.Item("百万_Y")) + y
                    pd.Body.Children.Add(txt17)
                End If
                If GetDigit(cur.Item("金额"), 5) <> "" Then
                    Dim txt18 As New C1.C1Preview.RenderText '画文字
                    txt18.Text = GetDigit(cur.Item("金额"), 5)
                    txt18.X = Val(.Item("十万_X")) + x
                    txt18.Y = Val(.Item("十万_Y")) + y
                    pd.Body.Children.Add(txt18)
                End If
                If GetDigit(cur.Item("金额"), 4) <> "" Then
                    Dim txt19 As New C1.C1Preview.RenderText '画文字
                    txt19.Text = GetDigit(cur.Item("金额"), 4)
                    txt19.X = Val(.Item("万位_X")) + x
                    txt19.Y = Val(.Item("万位_Y")) + y
                    pd.Body.Children.Add(txt19)
                End If
                If GetDigit(cur.Item("金额"), 3) <> "" Then
                    Dim txt20 As New C1.C1Preview.RenderText '画文字
                    txt20.Text = GetDigit(cur.Item("金额"), 3)
                    txt20.X = Val(.Item("千位_X")) + x
                    txt20.Y = Val(.Item("千位_Y")) + y
                    pd.Body.Children.Add(txt20)
                End If
                If GetDigit(cur.Item("金额"), 2) <> "" Then
                    Dim txt21 As New C1.C1Preview.RenderText '画文字
                    txt21.Text = GetDigit(cur.Item("金额"), 2)
                    txt21.X = Val(.Item("百位_X")) + x
                    txt21.Y = Val(.Item("百位_Y")) + y
                    pd.Body.Children.Add(txt21)
                End If
                If GetDigit(cur.Item("金额"), 1) <> "" Then
                    Dim txt22 As New C1.C1Preview.RenderText '画文字
                    txt22.Text = GetDigit(cur.Item("金额"), 1)
                    txt22.X = Val(.Item("十位_X")) + x
                    txt22.Y = Val(.Item("十位_Y")) + y
                    pd.Body.Children.Add(txt22)
                End If
                If GetDigit(cur.Item("金额"), 0) <> "" Then
                    Dim txt23 As New C1.C1Preview.RenderText '画文字
                    txt23.Text = GetDigit(cur.Item("金额"), 0)
                    txt23.X = Val(.Item("个位_X")) + x
                    txt23.Y = Val(.Item("个位_Y")) + y
                    pd.Body.Children.Add(txt23)
                End If

                ' The 角位 and 分位 boxes use positions -1 and -2 and are added with no empty check,
                ' unlike the integer digit boxes.
                Dim txt24 As New C1.C1Preview.RenderText '画文字
                txt24.Text = GetDigit(cur.Item("金额"), -1)
                txt24.X = Val(.Item("角位_X")) + x
                txt24.Y = Val(.Item("角位_Y")) + y
                pd.Body.Children.Add(txt24)

                Dim txt25 As New C1.C1Preview.RenderText '画文字
                txt25.Text = GetDigit(cur.Item("金额"), -2)
                txt25.X = Val(.Item("分位_X")) + x
                txt25.Y = Val(.Item("分位_Y")) + y
                pd.Body.Children.Add(txt25)

                ' Turning off AutoRotate keeps the page in the width and height set above instead
                ' of letting the document rotate it.
                pd.AutoRotate = False
                pd.Print()

            End With
        Else
            ' This is reached when no layout row in 进账_pconf was found for this slip's 内码.
            MessageBox.Show("当前单据未定义打印格式,请到格式定义处添加本行票据打印格式!")
        End If


    End Sub

End Module
