' Prints the current 支票 row onto a preprinted cheque by placing each field at coordinates read
' from a matching layout row. The handler finds the row in 支票_pconf whose 内码 matches the cheque's.
' It reads a left and top offset from that row and adds them to every X and Y it sets. The printer
' name comes from the loaded 系统设置 table, while the month-spelling rule comes from a separate SQL
' query against the same settings. Dates and the amount appear twice: spelled out and split into
' digit boxes for the fields prefixed 正, and in plain form for the fields prefixed 副.
Option Compare Text

Imports System.Drawing.Printing
Imports C1.C1Preview
Imports Foxtable

Partial Module UserCode

    ''' <summary>
    ''' Works only on the row that is current in 支票 when the button is clicked. The print layout and
    ''' the printer must both already be defined; if either is missing, the user sees a message and
    ''' nothing is printed.
    ''' </summary>
    Public Sub Click_7e90c793(ByVal e As Foxtable.ControlEventArgs)
        '' 定位到票据打印格式定义节点触发
        Dim drE As Foxtable.Row = Foxtable.GlobalProperties.Tables.Item("支票").Current
        ' 内码 is the key that links a cheque to its print layout row in 支票_pconf.
        Dim strNM As String = drE.Item("内码")
        Dim dtC As Foxtable.Table = Foxtable.GlobalProperties.Tables.Item("支票_pconf")
        ' Apostrophes are doubled so that a key such as a'b becomes a''b and the filter string
        ' stays valid. The search starts at the row after the current position in 支票_pconf. A
        ' negative result means no layout matched and sends control to the final Else branch.
        Dim idx As Integer = dtC.FindRow("[内码]='" & Replace(strNM, "'", "''") & "'", dtC.Position + 1, True)
        If idx >= 0 Then
            ' Moving Position makes the matching layout row Current, which is the row the next
            ' line reads. This also changes the selected row in that table.
            Foxtable.GlobalProperties.Tables.Item("支票_pconf").Position = idx
            Dim current As Foxtable.Row = Foxtable.GlobalProperties.Tables.Item("支票_pconf").Current
            ' These two offsets are added to every X and Y below, so changing them moves the whole
            ' printout without editing each field's coordinates.
            Dim x As Integer = current.Item("偏移_左")
            Dim y As Integer = current.Item("偏移_上")
            Dim pd As New Foxtable.PrintDoc

            Dim cmd As Foxtable.SQLCommand
            Dim dtb As Foxtable.DataTable
            Dim printerRow As Foxtable.DataRow
            Dim showZero As String

            '得到默认打印机名
            dtb = Foxtable.GlobalProperties.DataTables.Item("系统设置")

            ' Looks up the settings row whose 列名 is 默认打印机; its 列值 holds the printer name.
            printerRow = dtb.Find("列名 = '默认打印机'", "", 0)
            ' With no default printer stored, the settings form is opened and nothing is printed.
            If printerRow.Item("列值") = "" Then
                MessageBox.Show("未设置默认打印,请在稍后弹出的窗口中选择默认打印机", "提示信息")
                Foxtable.GlobalProperties.Forms("系统设置").Open()
                Return
            Else
                pd.PrinterName = printerRow.Item("列值")
            End If
            pd.PageSetting.LeftMargin = 1
            pd.PageSetting.BottomMargin = 1
            pd.PageSetting.TopMargin = 1
            pd.PageSetting.RightMargin = 1
            ' Val turns the stored text into a number, and text that is not numeric gives 0. The
            ' page width is read from 长度 and the height from 宽度, so those two columns must be
            ' filled in that order.
            pd.PageSetting.Width = Val(current.Item("长度"))
            pd.PageSetting.Height = Val(current.Item("宽度"))

            Dim render_YEAR As New C1.C1Preview.RenderText()
            ' The year box in the main section takes only the first four characters of the CCDate
            ' result.
            render_YEAR.Text = (ChineseFunctions.CCDate(drE.Item("开票日期"))).SubString(0, 4)
            render_YEAR.X = Val(current.Item("正_年_X")) + x
            render_YEAR.Y = Val(current.Item("正_年_Y")) + y
            pd.Body.Children.add(render_YEAR)

            Dim Render_MONTH = New RenderText()
            cmd = New Foxtable.SQLCommand()
            cmd.ConnectionName = "data"
            ' The 显示零 setting is read straight from the database through the "data" connection
            ' instead of from the loaded 系统设置 table. Under Option Compare Text, its value is
            ' checked against 是 in the next branch.
            cmd.CommandText = "select 列值 FROM [系统设置] WHERE 列名 = '显示零'"
            showZero = cmd.ExecuteScalar
            ' Both branches spell 10 to 12 the same way, with 10 carrying a 零 prefix. In the
            ' first branch 1 and 2 get a leading 零; in the second, 3 to 9 are spelled out directly
            ' and only 1 and 2 go through CCNumber.
            If showZero = "是" Then
                ' The month number is matched against string case labels, so month 12 matches
                ' "12". Months with no case of their own fall through to CCNumber.
                Select Case drE.Item("开票日期").month
                    Case "12"
                        Render_MONTH.Text = "壹拾贰"
                    Case "11"
                        Render_MONTH.Text = "壹拾壹"
                    Case "10"
                        Render_MONTH.Text = "零壹拾"
                    Case "1", "2"
                        Render_MONTH.Text = "零" & ChineseFunctions.CCNumber(drE.Item("开票日期").month)
                    Case Else
                        Render_MONTH.Text = ChineseFunctions.CCNumber(drE.Item("开票日期").month)
                End Select
            Else
                Select Case drE.Item("开票日期").month
                    Case "12"
                        Render_MONTH.Text = "壹拾贰"
                    Case "11"
                        Render_MONTH.Text = "壹拾壹"
                    Case "10"
                        Render_MONTH.Text = "零壹拾"
                    Case "9"
                        Render_MONTH.Text = "玖"
                    Case "8"
                        Render_MONTH.Text = "捌"
                    Case "7"
                        Render_MONTH.Text = "柒"
                    Case "6"
                        Render_MONTH.Text = "陆"
                    Case "5"
                        Render_MONTH.Text = "伍"
                    Case "4"
                        Render_MONTH.Text = "肆"
                    Case "3"
                        Render_MONTH.Text = "叁"
                    Case Else
                        Render_MONTH.Text = ChineseFunctions.CCNumber(drE.Item("开票日期").month)
                End Select
            End If
            Render_MONTH.X = Val(current.Item("正_月_X")) + x
            Render_MONTH.Y = Val(current.Item("正_月_Y")) + y
            pd.Body.Children.add(Render_MONTH)

            Dim Render_DAY = New RenderText()
            ' The days 1 to 10, 20 and 30 get a 零 prefix before the spelled-out number, and all
            ' other days are converted as they are.
            If drE.Item("开票日期").day < 10 OrElse drE.Item("开票日期").day = "10" OrElse drE.Item("开票日期").day = "20" Then
                Render_DAY.Text = "零" & ChineseFunctions.CCNumber(drE.Item("开票日期").day)
            ElseIf drE.Item("开票日期").day = "30" Then
                Render_DAY.Text = "零" & ChineseFunctions.CCNumber(drE.Item("开票日期").day)
            Else
                Render_DAY.Text = ChineseFunctions.CCNumber(drE.Item("开票日期").day)
            End If
            Render_DAY.X = Val(current.Item("正_日_X")) + x
            Render_DAY.Y = Val(current.Item("正_日_Y")) + y
            pd.Body.Children.add(Render_DAY)

            Dim render_SKR = New RenderText()
            render_SKR.Text = drE.Item("收款人")
            render_SKR.X = Val(current.Item("正_收款人_X")) + x
            render_SKR.Y = Val(current.Item("正_收款人_Y")) + y
            pd.Body.Children.add(render_SKR)

            ' The payer bank and account number are printed only when the layout row's 打印付款信息 flag
            ' is True, so one layout can leave these fields blank on the cheque.
            If current.Item("打印付款信息") = True Then
                Dim render_FKH = New RenderText()
                render_FKH.Text = drE.Item("付款行")
                render_FKH.X = Val(current.Item("正_付款行_X")) + x
                render_FKH.Y = Val(current.Item("正_付款行_Y")) + y
                pd.Body.Children.add(render_FKH)

                Dim render_FKZH = New RenderText()
                render_FKZH.Text = drE.Item("付款行账号")
                render_FKzh.x = val(current.item("正_付款账号_X")) + x
                render_FKZH.y = val(current.item("正_付款账号_Y")) + y
                pd.body.children.add(render_FKzh)
            End If

            Dim render_JE2 = New RenderText()
            ' Only this element gets its font set here (宋体, size 12); every other element keeps
            ' the document's default style.
            render_je2.style.font = new font("宋体",12)
            render_JE2.text = ChineseFunctions.CUMoney(drE.item("金额"))
            render_JE2.x = val(current.item("正_金额_X")) + x
            render_JE2.y = val(current.item("正_金额_Y")) + y
            pd.body.children.add(render_JE2)

            '' 未注册打印总金额大于5000,增加水印.
            If Foxtable.GlobalProperties.Vars.Var("reg") = False AndAlso drE.item("金额") > 5000 Then
                MessageBox.Show("软件未注册前,开票金额超过5000,背景将出现水印,请慎重打印以免浪费票据", "温馨提示", MessageBoxButtons.OK, MessageBoxIcon.Information)
                Dim RST = New RenderText()
                rst.text = "软件尚未注册不能打印金额超过5000的票据!"
                ' Sizing the text to the parent and turning it 15 degrees makes the grey notice
                ' stretch across the page body. It sits on top of the fields added before it.
                rst.width = "Parent.Width"
                rst.height = "Parent.Height"
                rst.style.textangle = 15
                rst.style.fontsize = 28
                rst.style.textcolor = color.gray
                pd.body.children.add(rst)
            End If

            Dim Render_YT = New RenderText()
            Render_YT.Text = drE.Item("用途")
            Render_YT.X = Val(current.Item("正_用途_X")) + x
            Render_YT.Y = Val(current.Item("正_用途_Y")) + y
            pd.Body.Children.add(Render_YT)

            Dim Render_MM = New RenderText()
            Render_MM.Text = drE.Item("密码")
            Render_MM.X = Val(current.Item("正_密码_X")) + x
            Render_MM.Y = Val(current.Item("正_密码_Y")) + y
            pd.Body.Children.add(Render_MM)

            ' Each box from position 8 down to 0 is filled only when GetDigit returns a non-empty
            ' string, so empty positions leave their box blank. Position 8 goes to the 亿位
            ' coordinates and position 0 to 个位. Each call to GetDigit is made twice, once for the
            ' test and once for the text.
            Select Case ChineseFunctions.GetDigit(drE.Item("金额"), 8)
                Case ""
                Case Else
                    Dim Render_YW = New RenderText()
                    Render_YW.Text = ChineseFunctions.GetDigit(drE.Item("金额"), 8)
                    Render_YW.X = Val(current.Item("亿位_X")) + x
                    Render_YW.Y = Val(current.Item("亿位_Y")) + y
                    pd.Body.Children.add(Render_YW)

            End Select
            Select Case ChineseFunctions.GetDigit(drE.Item("金额"), 7)
                Case ""
                Case Else
                    Dim Render_QW = New RenderText()
                    Render_QW.Text = ChineseFunctions.GetDigit(drE.Item("金额"), 7)
                    Render_QW.X = Val(current.Item("千万_X")) + x
                    Render_QW.Y = Val(current.Item("千万_Y")) + y
                    pd.Body.Children.add(Render_QW)

            End Select
            Select Case ChineseFunctions.GetDigit(drE.Item("金额"), 6)
                Case ""
                Case Else
                    Dim Render_BW = New RenderText()
                    Render_BW.Text = ChineseFunctions.GetDigit(drE.Item("金额"), 6)
                    Render_BW.X = Val(current.Item("百万_X")) + x
                    Render_BW.Y = Val(current.Item("百万_Y")) + y
                    pd.Body.Children.add(Render_BW)

            End Select
            Select Case ChineseFunctions.GetDigit(drE.Item("金额"), 5)
                Case ""
                Case Else
                    Dim Render_SHW = New RenderText()
                    Render_SHW.Text = ChineseFunctions.GetDigit(drE.Item("金额"), 5)
                    Render_SHW.X = Val(current.Item("十万_X")) + x
                    Render_SHW.Y = Val(current.Item("十万_Y")) + y
                    pd.Body.Children.add(Render_SHW)

            End Select
            Select Case ChineseFunctions.GetDigit(drE.Item("金额"), 4)
                Case ""
                Case Else
                    Dim Render_WW = New RenderText()
                    Render_WW.Text = ChineseFunctions.GetDigit(drE.Item("金额"), 4)
                    Render_WW.X = Val(current.Item("万位_X")) + x
                    Render_WW.Y = Val(current.Item("万位_Y")) + y
                    pd.Body.Children.add(Render_WW)

            End Select
            Select Case ChineseFunctions.GetDigit(drE.Item("金额"), 3)
                Case ""
                Case Else
                    Dim Render_QIW = New RenderText()
                    Render_QIW.Text = ChineseFunctions.GetDigit(drE.Item("金额"), 3)
                    Render_QIW.X = Val(current.Item("千位_X")) + x
                    Render_QIW.Y = Val(current.Item("千位_Y")) + y
                    pd.Body.Children.add(Render_QIW)

            End Select
            Select Case ChineseFunctions.GetDigit(drE.Item("金额"), 2)
                Case ""
                Case Else
                    Dim Render_BAIW = New RenderText()
                    Render_BAIW.Text = ChineseFunctions.GetDigit(drE.Item("金额"), 2)
                    Render_BAIW.X = Val(current.Item("百位_X")) + x
                    Render_BAIW.Y = Val(current.Item("百位_Y")) + y
                    pd.Body.Children.Add(Render_BAIW)

            End Select
            Select Case ChineseFunctions.GetDigit(drE.Item("金额"), 1)
                Case ""
                Case Else
                    Dim Render_SHIW = New RenderText()
                    Render_SHIW.Text = ChineseFunctions.GetDigit(drE.Item("金额"), 1)
                    Render_SHIW.X = Val(current.Item("十位_X")) + x
                    Render_SHIW.Y = Val(current.Item("十位_Y")) + y
                    pd.Body.Children.Add(Render_SHIW)

            End Select
            Select Case ChineseFunctions.GetDigit(drE.Item("金额"), 0)
                Case ""
                Case Else
                    Dim Render_GEW = New RenderText()
                    Render_GEW.Text = ChineseFunctions.GetDigit(drE.Item("金额"), 0)
                    Render_GEW.X = Val(current.Item("个位_X")) + x
                    Render_GEW.Y = Val(current.Item("个位_Y")) + y
                    pd.Body.Children.Add(Render_GEW)

            End Select

            Dim Render_JW = New RenderText()
            ' Positions -1 and -2 go to the 角位 and 分位 boxes. Unlike the boxes above, these two are
            ' added even when GetDigit returns an empty string.
            Render_JW.Text = ChineseFunctions.GetDigit(drE.Item("金额"), -1)
            Render_JW.X = Val(current.Item("角位_X")) + x
            Render_JW.Y = Val(current.Item("角位_Y")) + y
            pd.Body.Children.Add(Render_JW)

            Dim Render_FW = New RenderText()
            Render_FW.Text = ChineseFunctions.GetDigit(drE.Item("金额"), -2)
            Render_FW.X = Val(current.Item("分位_X")) + x
            Render_FW.Y = Val(current.Item("分位_Y")) + y
            pd.Body.Children.Add(Render_FW)

            ' The elements from here on use coordinates prefixed 副 and print plain values instead
            ' of spelled-out ones.
            Dim Render_FJXX = New RenderText()
            Render_FJXX.Text = drE.Item("附加信息")
            Render_FJXX.X = Val(current.Item("副_附加信息_X")) + x
            Render_FJXX.Y = Val(current.Item("副_附加信息_Y")) + y
            pd.Body.Children.Add(Render_FJXX)

            Dim Render_ZY_YEAR = New RenderText()
            ' The year in the 副 section is the numeric year, not the CCDate text used in the main
            ' section.
            Render_ZY_YEAR.Text = drE.Item("开票日期").year
            Render_ZY_YEAR.X = Val(current.Item("副_年_X")) + x
            Render_ZY_YEAR.Y = Val(current.Item("副_年_Y")) + y
            pd.Body.Children.Add(Render_ZY_YEAR)


            Dim Render_ZY_MONTH = New RenderText()
            ' The "00" format pads the number to two digits, so March prints as 03 and the 12th
            ' prints as 12.
            Render_ZY_MONTH.Text = Format(drE.Item("开票日期").month, "00")
            Render_ZY_MONTH.X = Val(current.Item("副_月_X")) + x
            Render_ZY_MONTH.Y = Val(current.Item("副_月_Y")) + y
            pd.Body.Children.Add(Render_ZY_MONTH)

            Dim Render_ZY_DAY = New RenderText()
            Render_ZY_DAY.Text = Format(drE.Item("开票日期").day, "00")
            Render_ZY_DAY.X = Val(current.Item("副_日_X")) + x
            Render_ZY_DAY.Y = Val(current.Item("副_日_Y")) + y
            pd.Body.Children.Add(Render_ZY_DAY)

            Dim Render_ZY_SKR = New RenderText()
            ' This text comes from 收款人L, a different column from the main section's 收款人. The
            ' element also has a fixed width and height, unlike the other elements.
            Render_ZY_SKR.Text = drE.Item("收款人L")
            Render_ZY_SKR.Width = 30
            Render_ZY_SKR.Height = 10
            Render_ZY_SKR.X = Val(current.Item("副_收款人_X")) + x
            Render_ZY_SKR.Y = Val(current.Item("副_收款人_Y")) + y
            pd.Body.Children.Add(Render_ZY_SKR)

            Dim Render_ZY_JE = New RenderText()
            ' The 副 section prints the amount as the raw field value, with no conversion to words
            ' or digit boxes.
            Render_ZY_JE.Text = drE.Item("金额")
            Render_ZY_JE.X = Val(current.Item("副_金额_X")) + x
            Render_ZY_JE.Y = Val(current.Item("副_金额_Y")) + y
            pd.Body.Children.Add(Render_ZY_JE)

            Dim Render_ZY_YT = New RenderText()
            Render_ZY_YT.Text = drE.Item("用途")
            Render_ZY_YT.X = Val(current.Item("副_用途_X")) + x
            Render_ZY_YT.Y = Val(current.Item("副_用途_Y")) + y
            pd.Body.Children.Add(Render_ZY_YT)

            ' Automatic rotation is turned off so that the width and height set above are used
            ' exactly as configured.
            pd.AutoRotate = False

            ' The document is sent straight to the printer named above, with no preview.
            pd.Print()

        Else
            ' This branch runs when no row in 支票_pconf has the cheque's 内码. The user is told to
            ' add a layout for this cheque before printing again.
            MessageBox.Show("当前单据未定义打印格式,请到格式定义处添加本行票据打印格式!")
            Exit Sub
        End If
    End Sub

End Module
