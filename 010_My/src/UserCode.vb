' Links a customer list to the slip forms. Moving in the list keeps 客户资料 on the same record. A
' double-click either fills the open slip's name field from the chosen customer and closes the
' list, or else opens the customer edit form.
Option Compare Text
Imports System.Math
Imports Foxtable


Public Module UserCode


    Public Sub PositionChanged(ByVal e As Foxtable.TableEventArgs)
        ' Moves to the record picked in the list, whatever the list's filter or order.
        If e.Table.Current IsNot Nothing Then Tables("客户资料").Position = Tables("客户资料").FindRow(e.Table.Current.DataRow)
    End Sub

    Public Sub DoubleClick(ByVal e As Foxtable.RowColEventArgs)
        ' The forms are checked in a fixed order, and the first open pair wins. Exit Sub stops any
        ' later slip from also being filled when several slip forms are open.
        If Forms("票据录入").Opened OrElse Forms("票据修改").Opened Then
            Dim customer As Row = Tables("客户列表_table1").Current
            Dim slip As Row = Tables("支票").Current
            slip("收款人") = customer("单位名称")
            Forms("客户列表").Close()
            Exit Sub
        End If
        If Forms("电汇录入").Opened OrElse Forms("电汇单修改").Opened Then
            Dim slip As Row
            Dim customer As Row = Tables("客户列表_table1").Current
            slip = Tables("电汇单").Current
            slip("收款人_全称") = customer("单位名称")
            Forms("客户列表").Close()
            Exit Sub
        End If
        If Forms("进账单录入").Opened OrElse Forms("进账单修改").Opened Then
            Dim slip As Row
            Dim customer As Row = Tables("客户列表_table1").Current
            slip = Tables("进账单").Current
            slip("出票人_全称") = customer("单位名称")
            Forms("客户列表").Close()
            Exit Sub
        End If
        If Forms("贷记凭证录入").Opened OrElse Forms("贷记凭证修改").Opened Then
            Dim slip As Row
            Dim customer As Row = Tables("客户列表_table1").Current
            slip = Tables("贷记凭证").Current
            slip("收款人全称") = customer("单位名称")
            Forms("客户列表").Close()
            Exit Sub
        End If

        ' This line is reached only when no slip form is open, so the double-click edits the
        ' customer instead.
        Forms("客户资料修改").Open(Integer.MaxValue, Integer.MaxValue)
    End Sub



End Module
