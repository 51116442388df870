' Prints the selected 贷记凭证 row onto a preprinted credit slip, placing each value at a position
' stored in the matching 贷记_pconf layout row. Control runs in order: unsaved rows are refused, the
' layout row is found by 内码, the page size and shifts are read, the printer comes from 系统设置, and
' one RenderText per field is added to a PrintDoc before a single Print call. Dates appear as
' Chinese capital numerals, and the amount appears as capital words and as separate digit boxes. A
' second, counterfoil area repeats the values in plain form. Option Compare Text makes string
' comparisons here ignore case.
Option Compare Text

Imports Foxtable
Imports Foxtable.GlobalProperties
Imports C1.C1Preview

Partial Public Module UserCode

    Public Sub Click_f8067fce(ByVal e As Foxtable.ControlEventArgs) '贷记打印

        ' A new or edited row is refused, so the printed slip always matches what is stored.
        ' Saving first is the precondition for any output.
        If Tables("贷记凭证").Current.DataRow.RowState <> Foxtable.DataRowState.Unchanged Then
            MessageBox.Show("请保存后再打印!")
            Exit Sub
        End If

        Dim currentrow As Row = Tables("贷记凭证").Current
        ' 内码 is the key that links this voucher to its layout row in 贷记_pconf.
        Dim code As String = currentrow("内码")

        '=============通过单据名称找到对应的打印格式设置表格=============

        Dim tb As Table = Tables("贷记_pconf")
        ' Single quotes in the key are doubled so the filter expression stays valid, e.g. A'B
        ' becomes [内码]='A''B'. The search starts one row past the table's current position.
        Dim rowindex As Integer = tb.FindRow("[内码]='" & Replace(code, "'", "''") & "'", tb.Position + 1, True)

        If rowindex >= 0 Then '找到对应的打印格式设置,则初始化打印参数

            ' Moving Position makes the found row Current, which the next line reads as the layout
            ' row.
            Tables("贷记_pconf").Position = rowindex '设定当前行
            '初始化
            Dim row As Row = Tables("贷记_pconf").Current

            ' These two offsets are added to every X and Y below, so one pair of values shifts the
            ' whole layout. For example, 年_X = 20 with 偏移_左 = 3 prints the year at X 23.
            Dim left As Integer = CInt(row("偏移_左"))
            Dim top As Integer = CInt(row("偏移_上"))
            '=============定义打印文档对象和其他一些对象=============

            Dim doc As New PrintDoc '定义打印文档对象,此对象是最主要的对象，所有内容都添加到doc对象上。

            '=============定义页面布局=============
            doc.PageSetting.LeftMargin = 1      '定义页面左边距,1CM
            doc.PageSetting.BottomMargin = 1      '定义页面下边距,1CM
            doc.PageSetting.TopMargin = 1       '定义页面上边距,1CM
            doc.PageSetting.RightMargin = 1      '定义页面右边距,1CM
            ' Page height and width come from the layout row. Val turns a blank or non-numeric
            ' cell into 0 instead of failing.
            doc.PageSetting.Height = Val(row("高度"))
            doc.PageSetting.Width = Val(row("宽度"))



            '=============可变内容放置于此============= 

            '============系统默认打印机=============
            Dim printerRow As Foxtable.DataRow = GlobalProperties.DataTables("系统设置").Find("列名 = '默认打印机'", "", 0)
            ' When no default printer is stored, the settings form is opened and nothing is
            ' printed.
            If printerRow("列值") = "" Then
                MessageBox.Show("未设置默认打印,请在稍后弹出的窗口中选择默认打印机", "提示信息")
                GlobalProperties.Forms("系统设置").Open(Integer.MaxValue, Integer.MaxValue)
                Return

            Else
                ' The stored printer name is used directly, so the slip goes to that printer
                ' without a print dialog.
                doc.PrinterName = printerRow("列值")

            End If

            '============年=============
            Dim RenderText1 As New RenderText
            ' Only the first four characters of the CCDate text are kept for the capital-year box.
            RenderText1.Text = ChineseFunctions.CCDate(currentrow("开票日期")).SubString(0, 4)
            RenderText1.X = Val(row("年_X")) + left
            RenderText1.Y = Val(row("年_Y")) + top

            doc.Body.Children.Add(RenderText1)

            Dim RenderText7 As New RenderText
            ' This is a separate query on the data connection, independent of the 系统设置 table
            ' object used for the printer lookup above.
            Dim sql As New SQLCommand

            sql.ConnectionName = "data"
            sql.CommandText = "select 列值 FROM [系统设置] WHERE 列名 = '显示零'"
            ' If no 显示零 row exists, result is Nothing, which is not equal to 是, so the second
            ' branch is taken.
            Dim result As String = sql.ExecuteScalar()
            '============月=============
            If result = "是" Then
                ' Months 10 to 12 are written out in full, 10 with a leading 零, as capital dates
                ' on bank slips require. With the 显示零 setting, months 1 and 2 get a leading 零
                ' too.
                Select Case currentrow("开票日期").month
                    Case "12"
                        RenderText7.Text = "壹拾贰"
                    Case "11"
                        RenderText7.Text = "壹拾壹"
                    Case "10"
                        RenderText7.Text = "零壹拾"
                    ' Only this branch adds 零 before months 1 and 2. For a February date, the text
                    ' is 零 followed by CCNumber(2), while the other branch prints CCNumber(2)
                    ' alone.
                    Case "1", "2"
                        RenderText7.Text = "零" & ChineseFunctions.CCNumber(currentrow("开票日期").month)
                    Case Else
                        RenderText7.Text = ChineseFunctions.CCNumber(currentrow("开票日期").month)
                End Select
            Else
                ' Months 10 to 12 give the same text here as in the first branch. Months 3 to 9
                ' are spelled out literally, and 1 and 2 fall through to CCNumber without 零.
                Select Case currentrow("开票日期").month
                    Case "12"
                        RenderText7.Text = "壹拾贰"
                    Case "11"
                        RenderText7.Text = "壹拾壹"
                    Case "10"
                        RenderText7.Text = "零壹拾"
                    Case "9"
                        RenderText7.Text = ("玖")
                    Case "8"
                        RenderText7.Text = ("捌")
                    Case "7"
                        RenderText7.Text = ("柒")
                    Case "6"
                        RenderText7.Text = ("陆")
                    Case "5"
                        RenderText7.Text = ("伍")
                    Case "4"
                        RenderText7.Text = ("肆")
                    Case "3"
                        RenderText7.Text = ("叁")
                    Case Else
                        RenderText7.Text = ChineseFunctions.CCNumber(currentrow("开票日期").month)
                End Select

            End If

            ' The month text gets its layout coordinates only after the branch that chose it.
            RenderText7.X = Val(row("月_X")) + left
            RenderText7.Y = Val(row("月_Y")) + top

            doc.Body.Children.Add(RenderText7)
            '============日=============
            Dim RenderText2 As New RenderText
            ' Days 1 to 10, 20 and 30 get a leading 零, as capital dates on bank slips require. All
            ' other days come straight from CCNumber.
            If currentrow("开票日期").day < 10 OrElse currentrow("开票日期").day = "10" OrElse currentrow("开票日期").day = "20" OrElse currentrow("开票日期").day = "30" Then
                ' For example, day 20 prints as 零 followed by CCNumber(20), while day 15 prints
                ' CCNumber(15) alone.
                RenderText2.Text = "零" & ChineseFunctions.CCNumber(currentrow("开票日期").day)
            Else
                RenderText2.Text = ChineseFunctions.CCNumber(currentrow("开票日期").day)
            End If
            RenderText2.X = Val(row("日_X")) + left
            RenderText2.Y = Val(row("日_Y")) + top

            doc.Body.Children.Add(RenderText2)

            '====付款人全称=============
            Dim RenderText3 As New RenderText
            ' Payer and payee blocks each copy one voucher column into a RenderText, placed at its
            ' own layout X/Y plus the shared offsets.
            RenderText3.Text = currentrow("付款人全称")
            RenderText3.X = Val(row("付款人_全称_X")) + left
            RenderText3.Y = Val(row("付款人_全称_Y")) + top
            doc.Body.Children.Add(RenderText3)
            '====付款人账户=============
            Dim RenderText11 As New RenderText
            RenderText11.Text = currentrow("付款人账号")
            RenderText11.X = Val(row("付款人_账号_X")) + left
            RenderText11.Y = Val(row("付款人_账号_Y")) + top
            doc.Body.Children.Add(RenderText11)

            '====付款人开户行=============
            Dim RenderText8 As New RenderText
            RenderText8.Text = currentrow("付款人开户行")
            RenderText8.X = Val(row("付款人_开户行名_X")) + left
            RenderText8.Y = Val(row("付款人_开户行名_Y")) + top
            doc.Body.Children.Add(RenderText8)

            ''''''''''''''''''''''''''''''''''''
            '''''收款人全称...账号**银行
            ''''''''''''''''''''''''''''''''''''
            Dim RenderText35 As New RenderText
            RenderText35.Text = currentrow("收款人全称")
            RenderText35.X = Val(row("收款人_全称_X")) + left
            RenderText35.Y = Val(row("收款人_全称_Y")) + top
            doc.Body.Children.Add(RenderText35)

            '====收款人账号=============
            Dim RenderText12 As New RenderText
            RenderText12.Text = currentrow("收款人账号")
            RenderText12.X = Val(row("收款人_账号_X")) + left
            RenderText12.Y = Val(row("收款人_账号_Y")) + top
            doc.Body.Children.Add(RenderText12)

            '====收款人开户行=============
            Dim RenderText18 As New RenderText
            RenderText18.Text = currentrow("收款人开户行")
            RenderText18.X = Val(row("收款人_开户行名_X")) + left
            RenderText18.Y = Val(row("收款人_开户行名_Y")) + top
            doc.Body.Children.Add(RenderText18)

            ''''''''''''''''''''''''''''''''''''
            '''''金额
            ''''''''''''''''''''''''''''''''''''
            Dim RenderText20 As New RenderText
            ' CUMoney renders the amount as capital money words. The larger font is set only on
            ' this item.
            RenderText20.Text = ChineseFunctions.CUMoney(currentrow("金额"))
            RenderText20.Style.FontSize = 13
            RenderText20.X = Val(row("金额_X")) + left
            RenderText20.Y = Val(row("金额_Y")) + top
            doc.Body.Children.Add(RenderText20)
            '如果是测试版本 金额大于5000元的则打印水印
            If GlobalProperties.Vars("reg") = False AndAlso currentrow("金额") > 5000 Then

                MessageBox.Show("软件未注册前,开票金额超过5000,背景将出现水印,请慎重打印以免浪费票据", "温馨提示", MessageBoxButtons.OK, MessageBoxIcon.Information)

                Dim RenderText28 As New RenderText
                RenderText28.Text = "软件尚未注册不能打印金额超过5000的票据!"
                ' Width and Height are given as expressions, so the overlay is sized to the page
                ' body rather than to fixed numbers.
                RenderText28.Width = "Parent.Width"  '设置支票控件宽度为父宽度，此代码相当于透明
                RenderText28.Height = "Parent.Height" '设置支票控件高度为父高度，此代码相当于透明
                ' The overlay has no X/Y of its own. Gray, angled, large text lets it lie across
                ' the slip behind the real fields.
                RenderText28.Style.TextAngle = 24
                RenderText28.Style.FontSize = 30
                RenderText28.Style.TextColor = Color.Gray
                doc.Body.Children.Add(RenderText28)
            End If

            ''''''''''''''''''''''''''''''''''''
            '''''用途
            ''''''''''''''''''''''''''''''''''''
            Dim RenderText27 As New RenderText
            RenderText27.Text = currentrow("用途")
            RenderText27.X = Val(row("用途_X")) + left
            RenderText27.Y = Val(row("用途_Y")) + top
            doc.Body.Children.Add(RenderText27)

            ''''''''''''''''''''''''''''''''''''
            '''''密码
            ''''''''''''''''''''''''''''''''''''
            If row("密码_dy") = True Then
                Dim RenderText36 As New RenderText
                RenderText36.Text = currentrow("密码")
                RenderText36.X = Val(row("密码_X")) + left
                RenderText36.Y = Val(row("密码_Y")) + top
                doc.Body.Children.Add(RenderText36)
            End If

            '''''''''''''''''''''''''''''''''''
            '''''金额  ￥千万百十万千百十元角分
            '''''''''''''''''''''''''''''''''''


            If (ChineseFunctions.GetDigit(currentrow("金额"), 7, "￥")) <> "" Then
                Dim RenderText38 As New RenderText

                RenderText38.Text = (ChineseFunctions.GetDigit(currentrow("金额"), 7, "￥"))
                RenderText38.X = Val(row("千万_X")) + left
                RenderText38.Y = Val(row("千万_Y")) + top
                doc.Body.Children.Add(RenderText38)
            End If

            If (ChineseFunctions.GetDigit(currentrow("金额"), 6, "￥")) <> "" Then
                Dim RenderText39 As New RenderText
                RenderText39.Text = (ChineseFunctions.GetDigit(currentrow("金额"), 6, "￥"))
                RenderText39.X = Val(row("百万_X")) + left
                RenderText39.Y = Val(row("百万_Y")) + top
                doc.Body.Children.Add(RenderText39)
            End If

            If (ChineseFunctions.GetDigit(currentrow("金额"), 5, "￥")) <> "" Then
                Dim RenderText40 As New RenderText
                RenderText40.Text = (ChineseFunctions.GetDigit(currentrow("金额"), 5, "￥"))
                RenderText40.X = Val(row("十万_X")) + left
                RenderText40.Y = Val(row("十万_Y")) + top
                doc.Body.Children.Add(RenderText40)
            End If

            If (ChineseFunctions.GetDigit(currentrow("金额"), 4, "￥")) <> "" Then
                Dim RenderText42 As New RenderText

                RenderText42.Text = (ChineseFunctions.GetDigit(currentrow("金额"), 4, "￥"))

                ' Position 4 uses the 万位 coordinates and position 3 uses the 千位 coordinates. The
                ' variable numbering does not follow the column order.
                RenderText42.X = Val(row("万位_X")) + left
                RenderText42.Y = Val(row("万位_Y")) + top

                doc.Body.Children.Add(RenderText42)
            End If

            If (ChineseFunctions.GetDigit(currentrow("金额"), 3, "￥")) <> "" Then
                Dim RenderText41 As New RenderText
                RenderText41.Text = (ChineseFunctions.GetDigit(currentrow("金额"), 3, "￥"))
                RenderText41.X = Val(row("千位_X")) + left
                RenderText41.Y = Val(row("千位_Y")) + top

                doc.Body.Children.Add(RenderText41)
            End If

            If (ChineseFunctions.GetDigit(currentrow("金额"), 2, "￥")) <> "" Then
                Dim RenderText43 As New RenderText
                RenderText43.Text = (ChineseFunctions.GetDigit(currentrow("金额"), 2, "￥"))
                RenderText43.X = Val(row("百位_X")) + left
                RenderText43.Y = Val(row("百位_Y")) + top

                doc.Body.Children.Add(RenderText43)
            End If

            If (ChineseFunctions.GetDigit(currentrow("金额"), 1, "￥")) <> "" Then

                Dim RenderText44 As New RenderText
                RenderText44.Text = (ChineseFunctions.GetDigit(currentrow("金额"), 1, "￥"))
                RenderText44.X = Val(row("十位_X")) + left
                RenderText44.Y = Val(row("十位_Y")) + top

                doc.Body.Children.Add(RenderText44)
            End If

            If (ChineseFunctions.GetDigit(currentrow("金额"), 0, "￥")) <> "" Then
                Dim RenderText37 As New RenderText
                RenderText37.Text = (ChineseFunctions.GetDigit(currentrow("金额"), 0, "￥"))
                RenderText37.X = Val(row("个位_X")) + left
                RenderText37.Y = Val(row("个位_Y")) + top

                doc.Body.Children.Add(RenderText37)
            End If

            '整理角分
            Dim RenderText77 As New RenderText

            ' The two decimal places use positions -1 and -2. Unlike the integer boxes, they are
            ' added even when GetDigit returns an empty text.
            RenderText77.Text = (ChineseFunctions.GetDigit(currentrow("金额"), -1, "￥"))
            RenderText77.X = Val(row("角位_X")) + left
            RenderText77.Y = Val(row("角位_Y")) + top
            doc.Body.Children.Add(RenderText77)

            Dim RenderText76 As New RenderText
            RenderText76.Text = (ChineseFunctions.GetDigit(currentrow("金额"), -2, "￥"))
            RenderText76.X = Val(row("分位_X")) + left
            RenderText76.Y = Val(row("分位_Y")) + top
            doc.Body.Children.Add(RenderText76)


            ''''''''''''''''''''''''''''''''''''
            ''标题
            ''''''''''''''''''''''''''''''''''''
            Dim RenderText45 As New RenderText

            ' The counterfoil (L-prefixed coordinates) uses plain values: the year as a number,
            ' and month and day padded to two digits. For example, 3 prints as 03.
            RenderText45.Text = currentrow("开票日期").year
            RenderText45.X = Val(row("L年_X")) + left
            RenderText45.Y = Val(row("L年_Y")) + top
            doc.Body.Children.Add(RenderText45)


            Dim RenderText49 As New RenderText
            RenderText49.Text = Format(currentrow("开票日期").month, "00")
            RenderText49.X = Val(row("L月_X")) + left
            RenderText49.Y = Val(row("L月_Y")) + top

            doc.Body.Children.Add(RenderText49)

            Dim RenderText48 As New RenderText
            RenderText48.Text = Format(currentrow("开票日期").day, "00")
            RenderText48.X = Val(row("L日_X")) + left
            RenderText48.Y = Val(row("L日_Y")) + top
            doc.Body.Children.Add(RenderText48)

            Dim renderText47 As New RenderText
            ' The counterfoil repeats the payee, then the payer, reading the same voucher columns
            ' as the main slip at separate L-prefixed positions.
            renderText47.Text = currentrow("收款人全称")

            renderText47.X = Val(row("L收款人_X")) + left
            renderText47.Y = Val(row("L收款人_Y")) + top

            doc.Body.Children.Add(renderText47)

            Dim renderText46 As New RenderText
            renderText46.Text = currentrow("收款人账号")

            renderText46.X = Val(row("L收款人账号_X")) + left
            renderText46.Y = Val(row("L收款人账号_Y")) + top

            doc.Body.Children.Add(renderText46)

            Dim renderText45_1 As New RenderText
            renderText45_1.Text = currentrow("收款人开户行")

            renderText45_1.X = Val(row("L收款人开户行_X")) + left
            renderText45_1.Y = Val(row("L收款人开户行_Y")) + top
            doc.Body.Children.Add(renderText45_1)

            Dim renderText23 As New RenderText
            renderText23.Text = currentrow("付款人全称")
            renderText23.X = Val(row("L付款人_X")) + left
            renderText23.Y = Val(row("L付款人_Y")) + top
            doc.Body.Children.Add(renderText23)

            Dim renderText24 As New RenderText
            renderText24.Text = currentrow("付款人账号")
            renderText24.X = Val(row("L付款人账号_X")) + left
            renderText24.Y = Val(row("L付款人账号_Y")) + top
            doc.Body.Children.Add(renderText24)

            Dim renderText22 As New RenderText
            renderText22.Text = currentrow("付款人开户行")
            renderText22.X = Val(row("L付款人开户行_X")) + left
            renderText22.Y = Val(row("L付款人开户行_Y")) + top
            doc.Body.Children.Add(renderText22)

            Dim renderText21 As New RenderText
            ' Here the raw 金额 value is printed, not the capital or per-digit forms used on the
            ' main slip.
            renderText21.Text = currentrow("金额")
            renderText21.X = Val(row("L金额_X")) + left
            renderText21.Y = Val(row("L金额_Y")) + top
            doc.Body.Children.Add(renderText21)

            Dim renderText26 As New RenderText
            renderText26.Text = currentrow("用途")
            renderText26.X = Val(row("L用途_X")) + left
            renderText26.Y = Val(row("L用途_Y")) + top
            doc.Body.Children.Add(renderText26)

            ' Rotation is turned off so the page keeps the configured width and height instead of
            ' being turned by PrintDoc.
            doc.AutoRotate = False

            ' Print runs only after every item has been added. Nothing is sent to the printer on
            ' any early exit above.
            doc.Print()

        Else
            MessageBox.Show("当前单据未定义打印格式,请在稍后弹出的窗口完善打印参数!")
            ' A blank row is added to 贷记_pconf before the form opens, so the user can enter the
            ' missing print parameters there. Nothing is printed on this path.
            tb.AddNew()
            GlobalProperties.Forms("贷记格式添加").Open(Integer.MaxValue, Integer.MaxValue)
            Exit Sub
        End If
    End Sub

End Module
