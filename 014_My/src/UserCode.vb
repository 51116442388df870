' Mirrors a changed column's value into sibling columns of the same Foxtable row. One source
' column's new value is copied unchanged to its listed targets. No target column is itself a
' source column, so one edit never sets off a chain of further copies.
Option Compare Text

Imports System.Windows.Forms
Imports System
Imports Foxtable

Public Module UserCode

    Public Sub DataColChanged(ByVal e As DataColEventArgs)
        ' Because of Option Compare Text, column names match without regard to case; a column not
        ' listed here changes nothing.
        Select Case e.DataCol.Name

            Case "年_Y"
                ' For example, setting 年_Y to 5 also makes 月_Y and 日_Y equal 5.
                e.DataRow("月_Y") = e.DataRow("年_Y")
                e.DataRow("日_Y") = e.DataRow("年_Y")

            Case "付款人_全称_Y"
                e.DataRow("收款人_全称_Y") = e.DataRow("付款人_全称_Y")

            Case "付款人_账号_Y"
                e.DataRow("收款人_账号_Y") = e.DataRow("付款人_账号_Y")

            Case "付款人_开户行名_Y"
                e.DataRow("收款人_开户行名_Y") = e.DataRow("付款人_开户行名_Y")

            Case "付款人_全称_X"
                e.DataRow("付款人_账号_X") = e.DataRow("付款人_全称_X")
                e.DataRow("付款人_开户行名_X") = e.DataRow("付款人_全称_X")

            Case "收款人_全称_X"
                e.DataRow("收款人_账号_X") = e.DataRow("收款人_全称_X")
                e.DataRow("收款人_开户行名_X") = e.DataRow("收款人_全称_X")

            Case "L年_Y"
                e.DataRow("L月_Y") = e.DataRow("L年_Y")
                e.DataRow("L日_Y") = e.DataRow("L年_Y")
            ' This one source fills five columns, covering both the payer and the payee fields.
            Case "L付款人_X"
                e.DataRow("L付款人账号_X") = e.DataRow("L付款人_X")
                e.DataRow("L付款人开户行_X") = e.DataRow("L付款人_X")
                e.DataRow("L收款人_X") = e.DataRow("L付款人_X")
                e.DataRow("L收款人账号_X") = e.DataRow("L付款人_X")
                e.DataRow("L收款人开户行_X") = e.DataRow("L付款人_X")
            ' After this, all ten digit-position columns hold the same value.
            Case "分位_Y"
                e.DataRow("角位_Y") = e.DataRow("分位_Y")
                e.DataRow("个位_Y") = e.DataRow("分位_Y")
                e.DataRow("十位_Y") = e.DataRow("分位_Y")
                e.DataRow("百位_Y") = e.DataRow("分位_Y")
                e.DataRow("千位_Y") = e.DataRow("分位_Y")
                e.DataRow("万位_Y") = e.DataRow("分位_Y")
                e.DataRow("十万_Y") = e.DataRow("分位_Y")
                e.DataRow("百万_Y") = e.DataRow("分位_Y")
                e.DataRow("千万_Y") = e.DataRow("分位_Y")
        End Select

    End Sub


End Module
