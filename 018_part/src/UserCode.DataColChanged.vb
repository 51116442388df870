' Fills in fields of an edited row from related tables or from its own data, depending on which
' column changed. Setting the payee name copies that customer's bank and account, and setting the
' payer account copies its bank and company name. Setting the invoice date rebuilds the row's
' number in the form d plus yyMMdd, a dash and a two-digit sequence.
Option Compare Text
Imports System
Imports System.Data
Imports System.Windows.Forms
Imports Foxtable

Partial Module UserCode

     '数据列值更改后，将在此过程中编写业务代码
     Public Sub DataColChanged(ByVal e As Foxtable.DataColEventArgs)
         If e.DataCol.Name="收款人全称" Then
             Dim drKH  As Foxtable.DataRow
            ' Single quotes in the name are doubled so the filter stays valid; if no customer
            ' matches, the existing bank fields are kept.
            drKH = DataTables("客户资料").Find("单位名称= "&"'"&Replace(e.DataRow("收款人全称") & "", "'", "''")&"'", "", 0)
            If Not drKH Is Nothing Then
                e.DataRow("收款人开户行")=drKH("开户行名称") 
                e.DataRow("收款人账号")=drKH("银行账号") 
            End If

         End If

         If e.DataCol.Name="付款人账号"  Then
             Dim drKh  As Foxtable.DataRow
             drKh = DataTables("开户行").Find("银行账号= "&"'"&Replace(e.DataRow("付款人账号") & "", "'", "''")&"'", "", 0)
            If Not drKh Is Nothing Then
                e.DataRow("付款人开户行")=drKh("开户行名") 
                e.DataRow("付款人全称")=drKh("单位名称") 
            End If
         End If
         If e.DataCol.Name ="开票日期" Then
            If e.DataRow.IsNull("开票日期") Then
                e.DataRow("编号")=Nothing
            Else            
                Dim dateText As String=Format(e.DataRow("开票日期"),"yyMMdd")
                ' A number that already carries this date is kept, so re-entering the same date
                ' does not renumber the row.
                If e.DataRow("编号").StartsWith("d"&dateText)=False Then
                    Dim n As Integer
                    ' Highest existing number among the other rows with the same date.
                    Dim maxNumber As String = e.DataTable.Compute("Max(编号)","开票日期 = #" & e.DataRow("开票日期") & "# And 编号 <> '" & e.DataRow("编号") & "'")
                    If maxNumber>"" Then
                        ' The sequence digits sit at positions 8 and 9; for example, d240315-03
                        ' yields 03, so n becomes 4.
                        n =CInt(maxNumber.Substring(8,2))+1
                    Else
                        n =1
                    End If
                    ' Continuing that example, the row gets d240315-04.
                    e.DataRow("编号")="d"&dateText & "-"&Format(n,"00")
                End If
            End If
         End If

     End Sub
End Module
