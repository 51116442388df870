' When certain columns change, copies values within the same row: the year value into the month
' and day columns, and the drawer's name, account and bank into the payee's.
Option Compare Text

Imports Foxtable

Public Module UserCode
    Sub DataColChanged(ByVal e As DataColEventArgs) '注意：请不要删除或改动下行以上的任何内容。
        ' Because of Option Compare Text, these column-name matches ignore case.
        Select Case e.DataCol.Name
            Case "年_Y"
                ' Month and day receive the whole year value unchanged, not parts derived from it.
                e.DataRow("月_Y") = e.DataRow("年_Y")
                e.DataRow("日_Y") = e.DataRow("年_Y")
            Case "出票人_全称_Y"
                e.DataRow("收款人_全称_Y") = e.DataRow("出票人_全称_Y")
            Case "出票人_账号_Y"
                e.DataRow("收款人_账号_Y") = e.DataRow("出票人_账号_Y")
            Case "出票人_开户行名_Y"
                e.DataRow("收款人_开户行名_Y") = e.DataRow("出票人_开户行名_Y")

        End Select
    End Sub
End Module
