' Prints the current cheque row from the 支票 table onto a preprinted form, using a layout row in
' 支票_pconf that has the same 内码. The handler first checks that a row exists and is saved, then
' finds the layout row and reads its two offset columns. It then builds a PrintDoc with one
' RenderText per field and places each at the layout's X/Y plus those offsets. The front gets
' Chinese-written dates, the uppercase amount and one box per digit, and the stub gets Arabic
' dates and plain values. Option Compare Text makes the string comparisons in this handler
' case-insensitive.
Option Compare Text
Imports Foxtable

Partial Module UserCode


    Public Sub Click_2225ce0a(e As Foxtable.ControlEventArgs)
        ' An empty 支票 table would leave Current with no row, so the handler stops here before
        ' anything reads a row.
        If GlobalProperties.Tables("支票").Rows.Count <= 0 Then
            MessageBox.Show("还未添加单据,请添加后再执行打印操作!", "提示信息", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Exit Sub
        End If
        ' Only an Unchanged row is printed, so the cheque shows the values already saved and not
        ' pending edits.
        If GlobalProperties.Tables("支票").Current.DataRow.RowState <> Foxtable.DataRowState.UnChanged Then
            MessageBox.Show("请先保存单据后打印!", "温馨提示", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Return
        End If

        Dim r = GlobalProperties.Tables("支票").Current
        ' 内码 is the only link between the cheque and its print layout, so a cheque whose 内码 has no
        ' matching 支票_pconf row cannot be printed.
        Dim 内码 As String = r("内码")
        '定位到要打印的格式表'
        With GlobalProperties.Tables("支票_pconf")
            ' The search starts at the row after the layout table's current position, and a
            ' negative result means no layout row matched.
            Dim 位置 As Integer = .FindRow("[内码]='" & 内码 & "'", .Position + 1, True)
            If 位置 < 0 Then
                MessageBox.Show("当前单据未定义打印格式,请到格式定义处添加本行票据打印格式!")
                Return
            Else
                ' Moving the position makes the found row the table's Current row, which the next
                ' line reads as the layout.
                GlobalProperties.Tables("支票_pconf").Position = 位置

                Dim py As Integer, px As Integer
                Dim myrow As Foxtable.Row = GlobalProperties.Tables("支票_pconf").Current    '类型变量所在行赋值给myrow变量,再通过myrow变量获取不同列类型值'
                ' These two offsets are added to every X and Y below, so the whole layout can be
                ' shifted by editing one row. For example, 正_年_X = 20 and 偏移_左 = 3 place the year
                ' at X = 23.
                px = myrow.Item("偏移_左") : py = myrow.Item("偏移_上")
                Dim printDoc As New Foxtable.PrintDoc()
                '获取默认打印机'
                Dim dr As Foxtable.DataRow
                dr = GlobalProperties.DataTables("系统设置").Find("列名 = '默认打印机'")

                ' When no printer is stored, the settings form is opened and the handler still
                ' goes on. PrinterName is left unset, and the preview is still built.
                If dr("列值") = "" Then
                    MessageBox.Show("未设置默认打印,请在稍后弹出的窗口中选择默认打印机", "提示信息")
                    GlobalProperties.Forms("系统设置").Open(Integer.MaxValue, Integer.MaxValue)
                Else
                    printDoc.PrinterName = dr("列值")
                End If
                printDoc.PageSetting.LeftMargin = 1
                printDoc.PageSetting.BottomMargin = 1
                printDoc.PageSetting.TopMargin = 1
                printDoc.PageSetting.RightMargin = 1
                ' Width comes from 长度 and Height from 宽度. Val turns blank or non-numeric text into
                ' 0.
                printDoc.PageSetting.Width = Val(myrow.Item("长度"))
                printDoc.PageSetting.Height = Val(myrow.Item("宽度"))
                'PrintDoc对象的Body子对象为"打印体"区域'

                Dim rt13 As New C1.C1Preview.RenderText()
                ' Only the first four characters of the CCDate text are used, as the year field on
                ' the front.
                rt13.Text = ChineseFunctions.CCDate(r("开票日期")).SubString(0, 4)
                rt13.X = Val(myrow.Item("正_年_X")) + px
                rt13.Y = Val(myrow.Item("正_年_Y")) + py
                printDoc.Body.Children.Add(rt13)

                Dim rt12 As New C1.C1Preview.RenderText()
                Dim sql As New Foxtable.SQLCommand()
                sql.ConnectionName = "data"
                ' This reads the 显示零 setting through SQL on the "data" connection, not from the
                ' loaded 系统设置 DataTable used for the printer.
                sql.CommandText = "select 列值 FROM [系统设置] WHERE 列名 = '显示零'"

                ' If the 显示零 row is missing, 显示零 is Nothing and compares unequal to "是", so the
                ' second branch is used.
                Dim 显示零 As String = sql.ExecuteScalar
                ' Months 10 to 12 are fixed text in both branches. With "是", months 1 and 2 get a
                ' leading 零 and 3 to 9 come from CCNumber. Otherwise months 3 to 9 are fixed and
                ' only 1 and 2 come from CCNumber.
                If 显示零 = "是" Then
                    ' The month number is compared with string literals, which are converted for
                    ' the comparison. For example, month 11 matches Case "11" and prints 壹拾壹.
                    Select Case r("开票日期").month
                        Case "12"
                            rt12.Text = "壹拾贰"
                        Case "11"
                            rt12.Text = "壹拾壹"
                        Case "10"
                            rt12.Text = "零壹拾"
                        Case "1", "2"
                            rt12.Text = "零" & ChineseFunctions.CCNumber(r("开票日期").month)
                        Case Else
                            rt12.Text = ChineseFunctions.CCNumber(r("开票日期").month)
                    End Select
                Else
                    ' This branch writes months 3 to 9 as fixed text. Only months 1 and 2 fall
                    ' through to CCNumber, and they get no leading 零.
                    Select Case r("开票日期").month
                        Case "12"
                            rt12.Text = "壹拾贰"
                        Case "11"
                            rt12.Text = "壹拾壹"
                        Case "10"
                            rt12.Text = "零壹拾"
                        Case "9"
                            rt12.Text = "玖"
                        Case "8"
                            rt12.Text = "捌"
                        Case "7"
                            rt12.Text = "柒"
                        Case "6"
                            rt12.Text = "陆"
                        Case "5"
                            rt12.Text = "伍"
                        Case "4"
                            rt12.Text = "肆"
                        Case "3"
                            rt12.Text = "叁"
                        Case Else
                            rt12.Text = ChineseFunctions.CCNumber(r("开票日期").month)
                    End Select
                End If

                ' Whichever branch ran, the month box is placed at the same layout position.
                rt12.X = Val(myrow.Item("正_月_X")) + px
                rt12.Y = Val(myrow.Item("正_月_Y")) + py
                printDoc.Body.Children.Add(rt12)

                Dim rt14 As New C1.C1Preview.RenderText()
                ' The days 1 to 10, 20 and 30 get a leading 零, as written cheque dates require.
                ' All other days come straight from CCNumber.
                If r("开票日期").day < 10 OrElse r("开票日期").day = "10" OrElse r("开票日期").day = "20" Then
                    rt14.Text = "零" & ChineseFunctions.CCNumber(r("开票日期").day)

                ElseIf r("开票日期").day = "30" Then
                    rt14.Text = "零" & ChineseFunctions.CCNumber(r("开票日期").day)
                Else
                    rt14.Text = ChineseFunctions.CCNumber(r("开票日期").day)
                End If

                rt14.X = Val(myrow.Item("正_日_X")) + px
                rt14.Y = Val(myrow.Item("正_日_Y")) + py
                printDoc.Body.Children.Add(rt14)

                Dim rt2 As New C1.C1Preview.RenderText()
                ' Front payee text comes from 收款人. The stub below uses the separate 收款人L column.
                rt2.Text = r("收款人")
                rt2.X = Val(myrow.Item("正_收款人_X")) + px
                rt2.Y = Val(myrow.Item("正_收款人_Y")) + py
                printDoc.Body.Children.Add(rt2)
                ' The paying bank and its account number are printed only when the layout row's
                ' 打印付款信息 is True. Otherwise those two boxes are left off the front.
                If myrow.Item("打印付款信息") = True Then
                    Dim rt4 As New C1.C1Preview.RenderText()
                    rt4.Text = r("付款行")
                    rt4.X = Val(myrow.Item("正_付款行_X")) + px
                    rt4.Y = Val(myrow.Item("正_付款行_Y")) + py
                    printDoc.Body.Children.Add(rt4)

                    Dim rt5 As New C1.C1Preview.RenderText()
                    rt5.Text = r("付款行账号")
                    rt5.X = Val(myrow.Item("正_付款账号_X")) + px
                    rt5.Y = Val(myrow.Item("正_付款账号_Y")) + py
                    printDoc.Body.Children.Add(rt5)
                End If

                Dim rt6 As New C1.C1Preview.RenderText
                ' Only this box gets an explicit font, 宋体 12. All other boxes keep the document's
                ' default style.
                rt6.Style.Font = New System.Drawing.Font("宋体", 12)
                rt6.Text = ChineseFunctions.CUMoney(r("金额"))
                rt6.X = Val(myrow.Item("正_金额_X")) + px
                rt6.Y = Val(myrow.Item("正_金额_Y")) + py
                printDoc.Body.Children.Add(rt6)

                ' The watermark applies only while the reg variable is False, and only when the
                ' amount is strictly above 5000. So 5000 gets no watermark, and 5000.01 does. The
                ' message is shown first, and the document is still built and previewed.
                If GlobalProperties.Vars.Var("reg") = False AndAlso r("金额") > 5000 Then
                    MessageBox.Show("软件未注册前,开票金额超过5000,背景将出现水印,请慎重打印以免浪费票据", "温馨提示", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    Dim rt21 As New C1.C1Preview.RenderText()
                    rt21.Text = "软件尚未注册不能打印金额超过5000的票据!"
                    ' The "Parent.Width" and "Parent.Height" expressions size the text to the
                    ' body, and TextAngle 15 tilts it across the page.
                    rt21.Width = "Parent.Width"
                    rt21.Height = "Parent.Height"
                    rt21.Style.TextAngle = 15
                    rt21.Style.FontSize = 28
                    rt21.Style.TextColor = Color.Gray
                    printDoc.Body.Children.Add(rt21)
                End If


                Dim rt1 As New C1.C1Preview.RenderText()
                rt1.Text = r("用途")
                rt1.X = Val(myrow.Item("正_用途_X")) + px
                rt1.Y = Val(myrow.Item("正_用途_Y")) + py
                printDoc.Body.Children.Add(rt1)
                Dim rt11 As New C1.C1Preview.RenderText()
                rt11.Text = r("密码")
                rt11.X = Val(myrow.Item("正_密码_X")) + px
                rt11.Y = Val(myrow.Item("正_密码_Y")) + py
                printDoc.Body.Children.Add(rt11)

                ' GetDigit is called with positions 8 down to 0, and each result goes to the
                ' column whose name matches that position: 亿位 for 8 down to 个位 for 0. A box is
                ' added only when the call returns non-empty text, so columns above the amount's
                ' leading digit stay blank.
                If ChineseFunctions.GetDigit(r("金额"), 8, "￥") <> "" Then
                    Dim rt31 As New C1.C1Preview.RenderText()
                    rt31.Text = ChineseFunctions.GetDigit(r("金额"), 8, "￥")
                    rt31.X = Val(myrow.Item("亿位_X")) + px
                    rt31.Y = Val(myrow.Item("亿位_Y")) + py
                    printDoc.Body.Children.Add(rt31)
                End If

                If ChineseFunctions.GetDigit(r("金额"), 7, "￥") <> "" Then
                    Dim rt32 As New C1.C1Preview.RenderText()
                    rt32.Text = ChineseFunctions.GetDigit(r("金额"), 7, "￥")
                    rt32.X = Val(myrow.Item("千万_X")) + px
                    rt32.Y = Val(myrow.Item("千万_Y")) + py
                    printDoc.Body.Children.Add(rt32)
                End If
                If ChineseFunctions.GetDigit(r("金额"), 6, "￥") <> "" Then
                    Dim rt33 As New C1.C1Preview.RenderText()
                    rt33.Text = ChineseFunctions.GetDigit(r("金额"), 6, "￥")
                    rt33.X = Val(myrow.Item("百万_X")) + px
                    rt33.Y = Val(myrow.Item("百万_Y")) + py
                    printDoc.Body.Children.Add(rt33)
                End If

                If ChineseFunctions.GetDigit(r("金额"), 5, "￥") <> "" Then
                    Dim rt34 As New C1.C1Preview.RenderText()
                    rt34.Text = ChineseFunctions.GetDigit(r("金额"), 5, "￥")
                    rt34.X = Val(myrow.Item("十万_X")) + px
                    rt34.Y = Val(myrow.Item("十万_Y")) + py
                    printDoc.Body.Children.Add(rt34)
                End If

                If ChineseFunctions.GetDigit(r("金额"), 4, "￥") <> "" Then
                    Dim rt35 As New C1.C1Preview.RenderText()
                    rt35.Text = ChineseFunctions.GetDigit(r("金额"), 4, "￥")
                    rt35.X = Val(myrow.Item("万位_X")) + px
                    rt35.Y = Val(myrow.Item("万位_Y")) + py
                    printDoc.Body.Children.Add(rt35)
                End If

                If ChineseFunctions.GetDigit(r("金额"), 3, "￥") <> "" Then
                    Dim rt36 As New C1.C1Preview.RenderText()
                    rt36.Text = ChineseFunctions.GetDigit(r("金额"), 3, "￥")
                    rt36.X = Val(myrow.Item("千位_X")) + px
                    rt36.Y = Val(myrow.Item("千位_Y")) + py
                    printDoc.Body.Children.Add(rt36)
                End If

                If ChineseFunctions.GetDigit(r("金额"), 2, "￥") <> "" Then
                    Dim rt37 As New C1.C1Preview.RenderText()
                    rt37.Text = ChineseFunctions.GetDigit(r("金额"), 2, "￥")
                    rt37.X = Val(myrow.Item("百位_X")) + px
                    rt37.Y = Val(myrow.Item("百位_Y")) + py
                    printDoc.Body.Children.Add(rt37)
                End If

                If ChineseFunctions.GetDigit(r("金额"), 1, "￥") <> "" Then
                    Dim rt38 As New C1.C1Preview.RenderText()
                    rt38.Text = ChineseFunctions.GetDigit(r("金额"), 1, "￥")
                    rt38.X = Val(myrow.Item("十位_X")) + px
                    rt38.Y = Val(myrow.Item("十位_Y")) + py
                    printDoc.Body.Children.Add(rt38)
                End If

                If ChineseFunctions.GetDigit(r("金额"), 0, "￥") <> "" Then
                    Dim rt39 As New C1.C1Preview.RenderText()
                    rt39.Text = ChineseFunctions.GetDigit(r("金额"), 0, "￥")
                    rt39.X = Val(myrow.Item("个位_X")) + px
                    rt39.Y = Val(myrow.Item("个位_Y")) + py
                    printDoc.Body.Children.Add(rt39)
                End If

                Dim rt7 As New C1.C1Preview.RenderText()

                ' The 角 (-1) and 分 (-2) boxes are added with no emptiness check. These two
                ' positions always get a RenderText, even when its text is empty.
                rt7.Text = ChineseFunctions.GetDigit(r("金额"), -1, "￥")
                rt7.X = Val(myrow.Item("角位_X")) + px
                rt7.Y = Val(myrow.Item("角位_Y")) + py
                printDoc.Body.Children.Add(rt7)

                Dim rt23 As New C1.C1Preview.RenderText()
                rt23.Text = ChineseFunctions.GetDigit(r("金额"), -2, "￥")
                rt23.X = Val(myrow.Item("分位_X")) + px
                rt23.Y = Val(myrow.Item("分位_Y")) + py
                printDoc.Body.Children.Add(rt23)

                Dim rt16 As New C1.C1Preview.RenderText()
                rt16.Text = r("附加信息")
                ' A fixed width of 35 keeps the additional-info text inside its stub area, so
                ' longer text wraps there.
                rt16.Width = 35
                rt16.X = Val(myrow.Item("副_附加信息_X")) + px
                rt16.Y = Val(myrow.Item("副_附加信息_Y")) + py
                printDoc.Body.Children.Add(rt16)

                Dim rt17 As New C1.C1Preview.RenderText()
                ' The stub uses Arabic numerals. The year is printed as a number, and month and
                ' day are padded to two digits, so March 5 prints as 03 and 05.
                rt17.Text = r("开票日期").year
                rt17.X = Val(myrow.Item("副_年_X")) + px
                rt17.Y = Val(myrow.Item("副_年_Y")) + py
                printDoc.Body.Children.Add(rt17)

                Dim rt18 As New C1.C1Preview.RenderText()
                rt18.Text = Format(r("开票日期").month, "00")
                rt18.X = Val(myrow.Item("副_月_X")) + px
                rt18.Y = Val(myrow.Item("副_月_Y")) + py
                printDoc.Body.Children.Add(rt18)

                Dim rt19 As New C1.C1Preview.RenderText()
                rt19.Text = Format(r("开票日期").day, "00")
                rt19.X = Val(myrow.Item("副_日_X")) + px
                rt19.Y = Val(myrow.Item("副_日_Y")) + py
                printDoc.Body.Children.Add(rt19)

                Dim rt9 As New C1.C1Preview.RenderText()
                rt9.Text = r("收款人L")
                rt9.Width = 30
                ' A fixed 30 by 10 box limits how much of a long payee name shows on the stub.
                rt9.Height = 10
                rt9.X = Val(myrow.Item("副_收款人_X")) + px
                rt9.Y = Val(myrow.Item("副_收款人_Y")) + py
                printDoc.Body.Children.Add(rt9)

                Dim rt10 As New C1.C1Preview.RenderText()
                ' The stub amount is the raw 金额 value as text, not the CUMoney or per-digit forms
                ' used on the front.
                rt10.Text = r("金额")
                rt10.X = Val(myrow.Item("副_金额_X")) + px
                rt10.Y = Val(myrow.Item("副_金额_Y")) + py
                printDoc.Body.Children.Add(rt10)

                Dim rt20 As New C1.C1Preview.RenderText()
                rt20.Text = r("用途")
                rt20.X = Val(myrow.Item("副_用途_X")) + px
                rt20.Y = Val(myrow.Item("副_用途_Y")) + py
                printDoc.Body.Children.Add(rt20)

                ' The finished document is shown in a preview window, and the actual print is
                ' started from there.
                printDoc.Preview()
            End If
        End With

    End Sub


End Module
