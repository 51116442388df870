' When one of five source columns changes, its new value overwrites a fixed set of target columns
' in the same row; changes to any other column do nothing.
Option Compare Text
Imports System.Net.Mail
Imports System.Math
Imports System.Data
Imports Foxtable

Public Module UserCode
	
    Public Sub DataColChanged(e As DataColEventArgs)

        ' No target column is itself a case label, so a copied value cannot start a further chain
        ' of copies here.
        Select Case e.DataCol.Name
            Case "年_Y"
                e.DataRow("月_Y") = e.DataRow("年_Y")
                e.DataRow("日_Y") = e.DataRow("年_Y")
            Case "汇款人_全称_Y"
                e.DataRow("收款人_全称_Y") = e.DataRow("汇款人_全称_Y")
            Case "汇款人_省_Y"
                e.DataRow("汇款人_市_Y") = e.DataRow("汇款人_省_Y")
                e.DataRow("收款人_省_Y") = e.DataRow("汇款人_省_Y")
                e.DataRow("收款人_市_Y") = e.DataRow("汇款人_省_Y")
            Case "汇款人_账号_Y"
                e.DataRow("收款人_账号_Y") = e.DataRow("汇款人_账号_Y")
            Case "汇出行名称_Y"
                e.DataRow("汇入行名称_Y") = e.DataRow("汇出行名称_Y")
        End Select
    End Sub
		
End Module
