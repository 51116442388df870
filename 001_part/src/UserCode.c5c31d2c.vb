' Prints the current "电汇单" record onto a preprinted slip by placing text items at coordinates from
' a matching "电汇_pconf" layout row. The record's "内码" picks the layout row, and each item's
' position is that row's own X/Y value plus the whole-slip offsets "整体偏移_左" and "整体偏移_上". The
' printer comes from the "默认打印机" row of the "系统设置" data table. Printing stops early if that
' printer value is blank or no layout row matches. Option Compare Text makes the string equality
' tests below ignore case.
Option Compare Text
Imports Foxtable

Partial Public Module UserCode
    ''' <summary>
    ''' Click handler that builds the PrintDoc element by element and prints it directly. The event
    ''' argument is not used; all input comes from the current rows of the named tables.
    ''' </summary>
    Public Sub Click_c5c31d2c(ByVal e As Foxtable.ControlEventArgs)
        Dim row As Foxtable.Row = Foxtable.GlobalProperties.Tables("电汇单").Current
        Dim neima As String = row("内码")
        Dim Tb As Table = Foxtable.GlobalProperties.Tables("电汇_pconf")
        ' The search starts at the row after the layout table's current position, so a matching
        ' row that is already selected may not be the first one examined.
        Dim Row_Index As Integer = Tb.FindRow("[内码]='" & neima & "'", Tb.Position + 1, True)   'RowIndex为查找到的行的索引，<0表示查询失败。
        ' The offsets are declared Integer, so fractional offset values stored in the layout row
        ' are rounded when assigned.
        Dim vhj_left As Integer
        Dim vhj_top As Integer
        Dim p_row As Foxtable.Row
        If Row_Index >= 0 Then
            ' Moving Position changes the selected row of "电汇_pconf" as a side effect; Current is
            ' then read to get the matched layout row.
            Foxtable.GlobalProperties.Tables("电汇_pconf").Position = Row_Index
            p_row = Foxtable.GlobalProperties.Tables("电汇_pconf").Current
            vhj_left = p_row("整体偏移_左")
            vhj_top = p_row("整体偏移_上")
            Dim doc As New PrintDoc()
            ' Margins are fixed at 1 on every side, so the layout coordinates are measured from
            ' almost the page edge.
            doc.PageSetting.LeftMargin = 1
            doc.PageSetting.BottomMargin = 1
            doc.PageSetting.TopMargin = 1
            doc.PageSetting.RightMargin = 1
            ' Val takes the leading numeric part of the stored value, and a non-numeric value
            ' gives 0. Note that "长度" sets Width and "宽度" sets Height.
            doc.PageSetting.Width = Val(p_row("长度"))
            doc.PageSetting.Height = Val(p_row("宽度"))
            ' The printer name is looked up before any text is placed, so a missing setting costs
            ' no layout work.
            Dim stRow_Print As Foxtable.DataRow = Foxtable.GlobalProperties.DataTables("系统设置").Find("列名 = '默认打印机'", "", 0)
            ' When no default printer is stored, the settings form is opened and the slip is not
            ' printed.
            If stRow_Print("列值") = "" Then
                MessageBox.Show("未设置默认打印,请在稍后弹出的窗口中选择默认打印机", "提示信息")
                Foxtable.GlobalProperties.Forms("系统设置").Open(Integer.MaxValue, Integer.MaxValue)
                Return
            Else
                ' The slip is sent to this named printer by the Print call at the end.
                doc.PrinterName = stRow_Print("列值")
            End If
            ' Only one check mark is placed, at either the "类型p" or the "类型J" coordinates. Any
            ' other value of "汇款方式" prints no mark.
            If row("汇款方式") = "普通" Then
                Dim leix_p As New C1.C1Preview.RenderText
                leix_p.Text = "√"
                ' Every placed item follows the same rule of layout value plus offset. For
                ' example, "类型p_X" = 20 with "整体偏移_左" = 3 gives X = 23.
                leix_p.X = Val(p_row("类型p_X")) + vhj_left
                leix_p.Y = Val(p_row("类型p_Y")) + vhj_top
                doc.Body.Children.Add(leix_p)
            ElseIf row("汇款方式") = "加急" Then
                Dim leix_j As New C1.C1Preview.RenderText
                leix_j.Text = "√"
                leix_j.X = Val(p_row("类型J_X")) + vhj_left
                leix_j.Y = Val(p_row("类型J_Y")) + vhj_top
                doc.Body.Children.Add(leix_j)
            End If
            Dim nian As New C1.C1Preview.RenderText
            ' The date is split into three separately positioned items. The month and day use the
            ' "00" format, so March 5 prints as "03" and "05".
            nian.Text = row("开票日期").year
            nian.X = Val(p_row("年_X")) + vhj_left
            nian.Y = Val(p_row("年_Y")) + vhj_top
            doc.Body.Children.Add(nian)
            Dim yue As New C1.C1Preview.RenderText
            yue.Text = Format(row("开票日期").month, "00")
            yue.X = Val(p_row("月_X")) + vhj_left
            yue.Y = Val(p_row("月_Y")) + vhj_top
            doc.Body.Children.Add(yue)
            Dim ri As New C1.C1Preview.RenderText
            ri.Text = Format(row("开票日期").day, "00")
            ri.X = Val(p_row("日_X")) + vhj_left
            ri.Y = Val(p_row("日_Y")) + vhj_top
            doc.Body.Children.Add(ri)
            Dim hkr_qq As New C1.C1Preview.RenderText
            hkr_qq.Text = row("汇款人_全称")
            hkr_qq.X = Val(p_row("汇款人_全称_X")) + vhj_left
            hkr_qq.Y = Val(p_row("汇款人_全称_Y")) + vhj_top
            doc.Body.Children.Add(hkr_qq)
            Dim hkr_zh As New C1.C1Preview.RenderText
            hkr_zh.Text = row("汇款人_账号")
            hkr_zh.X = Val(p_row("汇款人_账号_X")) + vhj_left
            hkr_zh.Y = Val(p_row("汇款人_账号_Y")) + vhj_top
            doc.Body.Children.Add(hkr_zh)
            ' The province and city items are optional per layout. When the "显示" flag is not True,
            ' the item is left off the slip entirely.
            If p_row("汇款人_省_显示") = True Then
                Dim hkr_s As New C1.C1Preview.RenderText
                hkr_s.Text = row("汇款人_省")
                hkr_s.X = Val(p_row("汇款人_省_X")) + vhj_left
                hkr_s.Y = Val(p_row("汇款人_省_Y")) + vhj_top
                doc.Body.Children.Add(hkr_s)
            End If
            If p_row("汇款人_市_显示") = True Then
                Dim hkr_sh As New C1.C1Preview.RenderText
                hkr_sh.Text = row("汇款人_市")
                hkr_sh.X = Val(p_row("汇款人_市_X")) + vhj_left
                hkr_sh.Y = Val(p_row("汇款人_市_Y")) + vhj_top
                doc.Body.Children.Add(hkr_sh)
            End If
            Dim hr_mc As New C1.C1Preview.RenderText
            hr_mc.Text = row("汇款人_行名")
            hr_mc.X = Val(p_row("汇出行名称_X")) + vhj_left
            hr_mc.Y = Val(p_row("汇出行名称_Y")) + vhj_top
            doc.Body.Children.Add(hr_mc)
            Dim skr_qq As New C1.C1Preview.RenderText
            skr_qq.Text = row("收款人_全称")
            skr_qq.X = Val(p_row("收款人_全称_X")) + vhj_left
            skr_qq.Y = Val(p_row("收款人_全称_Y")) + vhj_top
            doc.Body.Children.Add(skr_qq)
            Dim skr_zh As New C1.C1Preview.RenderText
            skr_zh.Text = row("收款人_账号")
            skr_zh.X = Val(p_row("收款人_账号_X")) + vhj_left
            skr_zh.Y = Val(p_row("收款人_账号_Y")) + vhj_top
            doc.Body.Children.Add(skr_zh)
            If p_row("收款人_省_显示") = True Then
                Dim skr_s As New C1.C1Preview.RenderText
                skr_s.Text = row("收款人_省")
                skr_s.X = Val(p_row("收款人_省_X")) + vhj_left
                skr_s.Y = Val(p_row("收款人_省_Y")) + vhj_top
                doc.Body.Children.Add(skr_s)
            End If
            If p_row("收款人_市_显示") = True Then
                Dim skr_sh As New C1.C1Preview.RenderText
                skr_sh.Text = row("收款人_市")
                skr_sh.X = Val(p_row("收款人_市_X")) + vhj_left
                skr_sh.Y = Val(p_row("收款人_市_Y")) + vhj_top
                doc.Body.Children.Add(skr_sh)
            End If
            Dim sk_mc As New C1.C1Preview.RenderText
            sk_mc.Text = row("收款人_行名")
            sk_mc.X = Val(p_row("汇入行名称_X")) + vhj_left
            sk_mc.Y = Val(p_row("汇入行名称_Y")) + vhj_top
            doc.Body.Children.Add(sk_mc)
            Dim m_dx As New C1.C1Preview.RenderText
            ' This is the only item with its own font size (13); every other item uses the
            ' document's default style.
            m_dx.Text = ChineseFunctions.CUMoney(row("金额"))
            m_dx.Style.FontSize = 13
            m_dx.X = Val(p_row("金额大写_X")) + vhj_left
            m_dx.Y = Val(p_row("金额大写_Y")) + vhj_top
            doc.Body.Children.Add(m_dx)
            ' The check only applies when the global "reg" variable is False. Only amounts
            ' strictly above 5000 trigger it, so exactly 5000 prints without the watermark.
            If Foxtable.GlobalProperties.Vars.Var("reg") = False Then
                If row("金额") > 5000 Then '未注册软件用户打印票据时背景显示水印
                    MessageBox.Show("软件未注册前,开票金额超过5000,背景将出现水印,请慎重打印以免浪费票据", "温馨提示", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    '放一个文本显示文字水印
                    Dim marker As New C1.C1Preview.RenderText
                    ' The watermark is added to the same body as the slip text and printing still
                    ' goes ahead, so the user can only avoid it by closing the program or ignoring
                    ' the warning.
                    marker.Text = "软件尚未注册不能打印金额超过5000的票据!"
                    '设置宽高紧贴页面大小
                    marker.Width = "Parent.Width"
                    marker.Height = "Parent.Height"
                    '倾斜度角度
                    marker.Style.TextAngle = 24
                    '大小
                    marker.Style.FontSize = 30
                    '颜色，建议灰度、透明度高点，淡点的颜色
                    marker.Style.TextColor = Drawing.Color.Gray
                    '写入到页面上
                    doc.Body.Children.Add(marker)
                End If
            End If
            ' The "密码" value is printed as plain text at the "支付密码" coordinates.
            Dim pwd As New C1.C1Preview.RenderText
            pwd.Text = row("密码")
            pwd.X = Val(p_row("支付密码_X")) + vhj_left
            pwd.Y = Val(p_row("支付密码_Y")) + vhj_top
            doc.Body.Children.Add(pwd)
            Dim fj_xx As New C1.C1Preview.RenderText
            fj_xx.Text = row("附加信息")
            fj_xx.X = Val(p_row("附加信息_X")) + vhj_left
            fj_xx.Y = Val(p_row("附加信息_Y")) + vhj_top
            doc.Body.Children.Add(fj_xx)
            ' Places 8 through 0 map to the boxes "亿位" down to "个位", and each call passes the same
            ' "￥" argument. A place is printed only when GetDigit returns non-empty text for it.
            ' Each place calls GetDigit twice, once to test and once for the text.
            If ChineseFunctions.GetDigit(row("金额"), 8, "￥") <> "" Then
                Dim yiwei As New C1.C1Preview.RenderText
                yiwei.Text = ChineseFunctions.GetDigit(row("金额"), 8, "￥")
                yiwei.X = Val(p_row("亿位_X")) + vhj_left
                yiwei.Y = Val(p_row("亿位_Y")) + vhj_top
                doc.Body.Children.Add(yiwei)
            End If
            If ChineseFunctions.GetDigit(row("金额"), 7, "￥") <> "" Then
                Dim qianwan As New C1.C1Preview.RenderText
                qianwan.Text = ChineseFunctions.GetDigit(row("金额"), 7, "￥")
                qianwan.X = Val(p_row("千万_X")) + vhj_left
                qianwan.Y = Val(p_row("千万_Y")) + vhj_top
                doc.Body.Children.Add(qianwan)
            End If
            If ChineseFunctions.GetDigit(row("金额"), 6, "￥") <> "" Then
                Dim baiwan As New C1.C1Preview.RenderText
                baiwan.Text = ChineseFunctions.GetDigit(row("金额"), 6, "￥")
                baiwan.X = Val(p_row("百万_X")) + vhj_left
                baiwan.Y = Val(p_row("百万_Y")) + vhj_top
                doc.Body.Children.Add(baiwan)
            End If
            If ChineseFunctions.GetDigit(row("金额"), 5, "￥") <> "" Then
                Dim shiwan As New C1.C1Preview.RenderText
                shiwan.Text = ChineseFunctions.GetDigit(row("金额"), 5, "￥")
                shiwan.X = Val(p_row("十万_X")) + vhj_left
                shiwan.Y = Val(p_row("十万_Y")) + vhj_top
                doc.Body.Children.Add(shiwan)
            End If
            If ChineseFunctions.GetDigit(row("金额"), 4, "￥") <> "" Then
                Dim wan As New C1.C1Preview.RenderText
                wan.Text = ChineseFunctions.GetDigit(row("金额"), 4, "￥")
                wan.X = Val(p_row("万位_X")) + vhj_left
                wan.Y = Val(p_row("万位_Y")) + vhj_top
                doc.Body.Children.Add(wan)
            End If
            If ChineseFunctions.GetDigit(row("金额"), 3, "￥") <> "" Then
                Dim qian As New C1.C1Preview.RenderText
                qian.Text = ChineseFunctions.GetDigit(row("金额"), 3, "￥")
                qian.X = Val(p_row("千位_X")) + vhj_left
                qian.Y = Val(p_row("千位_Y")) + vhj_top
                doc.Body.Children.Add(qian)
            End If
            If ChineseFunctions.GetDigit(row("金额"), 2, "￥") <> "" Then
                Dim bai As New C1.C1Preview.RenderText
                bai.Text = ChineseFunctions.GetDigit(row("金额"), 2, "￥")
                bai.X = Val(p_row("百位_X")) + vhj_left
                bai.Y = Val(p_row("百位_Y")) + vhj_top
                doc.Body.Children.Add(bai)
            End If
            If ChineseFunctions.GetDigit(row("金额"), 1, "￥") <> "" Then
                Dim shi As New C1.C1Preview.RenderText
                shi.Text = ChineseFunctions.GetDigit(row("金额"), 1, "￥")
                shi.X = Val(p_row("十位_X")) + vhj_left
                shi.Y = Val(p_row("十位_Y")) + vhj_top
                doc.Body.Children.Add(shi)
            End If
            If ChineseFunctions.GetDigit(row("金额"), 0, "￥") <> "" Then
                Dim ge As New C1.C1Preview.RenderText
                ge.Text = ChineseFunctions.GetDigit(row("金额"), 0, "￥")
                ge.X = Val(p_row("个位_X")) + vhj_left
                ge.Y = Val(p_row("个位_Y")) + vhj_top
                doc.Body.Children.Add(ge)
            End If
            Dim j_w As New C1.C1Preview.RenderText
            ' Places -1 and -2 go to the "角位" and "分位" boxes. Unlike the integer places, they are
            ' added without an emptiness test, so an empty result still produces an empty item.
            j_w.Text = ChineseFunctions.GetDigit(row("金额"), -1, "￥")
            j_w.X = Val(p_row("角位_X")) + vhj_left
            j_w.Y = Val(p_row("角位_Y")) + vhj_top
            doc.Body.Children.Add(j_w)
            Dim fen_w As New C1.C1Preview.RenderText
            fen_w.Text = ChineseFunctions.GetDigit(row("金额"), -2, "￥")
            fen_w.X = Val(p_row("分位_X")) + vhj_left
            fen_w.Y = Val(p_row("分位_Y")) + vhj_top
            doc.Body.Children.Add(fen_w)
            ' Automatic rotation is turned off so the page keeps the width and height taken from
            ' the layout row.
            doc.AutoRotate = False
            ' Printing goes straight to the configured printer with no preview.
            doc.Print()
        Else
            ' This branch is reached when FindRow returns a negative index, meaning no layout row
            ' has this "内码". Nothing is printed and the layout table's position is left unchanged.
            MessageBox.Show("当前单据未定义打印格式,请到格式定义处添加本行电汇打印格式!")
            Exit Sub
        End If
    End Sub
End Module
