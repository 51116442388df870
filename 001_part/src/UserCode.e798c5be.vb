' Resets the current row of the 支票_pconf table to the X/Y position values stored in a reference
' row found by the text "8888". A Yes/No confirmation comes first. If the user answers Yes, the
' reference row is located with Find. Each X and Y column pair is then copied from that row into
' the current row, one column at a time. Nothing changes if the user declines or if no reference
' row is found.
Imports System.Math
Imports Microsoft.VisualBasic
Imports Foxtable

Partial Public Module UserCode

    Public Sub Click_e798c5be(ByVal e As Foxtable.ControlEventArgs)
        ' Only a Yes answer goes on to the Else branch. Any other result falls into the empty Then
        ' branch, and the handler ends without touching data.
        If MessageBox.Show("确认要恢复默认位置参数吗?,当前参数将会被清除?", "请确认", MessageBoxButtons.YesNo, MessageBoxIcon.Question) <> DialogResult.Yes Then
        Else

            Dim r As Row 'pconf
            Dim r2 As Row '8888
            Dim i As Integer
            ' The target is whichever row is current in the table, so the user must select the row
            ' to reset before clicking.
            r = Tables("支票_pconf").Current
            ' Find returns the index of the matching row, or -1 when no row matches. The -1 case
            ' goes to the Else branch, which reports it.
            i = Tables("支票_pconf").Find("8888", 0, 0, False, False, True)
            If i > -1 Then
                ' r2 is only read from here on. Values flow from it into r and never back.
                r2 = Tables("支票_pconf").Rows(i)
                ' Each column is copied by name. A new position column added to the table needs
                ' its own line here, or it will keep its old value after a reset.
                r.Item("正_年_X") = r2.Item("正_年_X")
                r.Item("正_年_Y") = r2.Item("正_年_Y")
                r.Item("正_月_X") = r2.Item("正_月_X")
                r.Item("正_月_Y") = r2.Item("正_月_Y")
                r.Item("正_日_X") = r2.Item("正_日_X")
                r.Item("正_日_Y") = r2.Item("正_日_Y")
                r.Item("正_收款人_X") = r2.Item("正_收款人_X")
                r.Item("正_收款人_Y") = r2.Item("正_收款人_Y")
                r.Item("正_付款行_X") = r2.Item("正_付款行_X")
                r.Item("正_付款行_Y") = r2.Item("正_付款行_Y")
                r.Item("正_付款账号_X") = r2.Item("正_付款账号_X")
                r.Item("正_付款账号_Y") = r2.Item("正_付款账号_Y")
                r.Item("正_金额_X") = r2.Item("正_金额_X")
                r.Item("正_金额_Y") = r2.Item("正_金额_Y")
                r.Item("正_用途_X") = r2.Item("正_用途_X")
                r.Item("正_用途_Y") = r2.Item("正_用途_Y")
                r.Item("正_密码_X") = r2.Item("正_密码_X")
                r.Item("正_密码_Y") = r2.Item("正_密码_Y")
                ' The 副 columns are a second group of positions, copied in the same X-then-Y
                ' pattern.
                r.Item("副_附加信息_X") = r2.Item("副_附加信息_X")
                r.Item("副_附加信息_Y") = r2.Item("副_附加信息_Y")
                r.Item("副_年_X") = r2.Item("副_年_X")
                r.Item("副_年_Y") = r2.Item("副_年_Y")
                r.Item("副_月_X") = r2.Item("副_月_X")
                r.Item("副_月_Y") = r2.Item("副_月_Y")
                r.Item("副_日_X") = r2.Item("副_日_X")
                r.Item("副_日_Y") = r2.Item("副_日_Y")
                r.Item("副_收款人_X") = r2.Item("副_收款人_X")
                r.Item("副_收款人_Y") = r2.Item("副_收款人_Y")
                r.Item("副_金额_X") = r2.Item("副_金额_X")
                r.Item("副_金额_Y") = r2.Item("副_金额_Y")
                r.Item("副_用途_X") = r2.Item("副_用途_X")
                r.Item("副_用途_Y") = r2.Item("副_用途_Y")
                ' The columns from 分位 through 亿位 are copied pair by pair, like the groups above.
                r.Item("分位_X") = r2.Item("分位_X")
                r.Item("分位_Y") = r2.Item("分位_Y")
                r.Item("角位_X") = r2.Item("角位_X")
                r.Item("角位_Y") = r2.Item("角位_Y")
                r.Item("个位_X") = r2.Item("个位_X")
                r.Item("个位_Y") = r2.Item("个位_Y")
                r.Item("十位_X") = r2.Item("十位_X")
                r.Item("十位_Y") = r2.Item("十位_Y")
                r.Item("百位_X") = r2.Item("百位_X")
                r.Item("百位_Y") = r2.Item("百位_Y")
                r.Item("千位_X") = r2.Item("千位_X")
                r.Item("千位_Y") = r2.Item("千位_Y")
                r.Item("万位_X") = r2.Item("万位_X")
                r.Item("万位_Y") = r2.Item("万位_Y")
                r.Item("十万_X") = r2.Item("十万_X")
                r.Item("十万_Y") = r2.Item("十万_Y")
                r.Item("百万_X") = r2.Item("百万_X")
                r.Item("百万_Y") = r2.Item("百万_Y")
                r.Item("千万_X") = r2.Item("千万_X")
                r.Item("千万_Y") = r2.Item("千万_Y")
                r.Item("亿位_X") = r2.Item("亿位_X")
                r.Item("亿位_Y") = r2.Item("亿位_Y")
            Else
                ' Reached only when the lookup returned -1. The current row is left exactly as it
                ' was.
                MessageBox.Show("没有找到默认数据,请确认", "提示", MessageBoxButtons.OK, MessageBoxIcon.Information)

            End If

        End If
    End Sub

End Module
