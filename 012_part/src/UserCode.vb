' Fills in and maintains fields on cheque rows through Foxtable table events: new rows get today's
' date, and column edits drive derived values. A date edit assigns a per-day serial, an account
' edit copies bank names from the account table, and edits to the cheque number free the cheque it
' replaced. Voided rows get a distinct style.
Option Compare Text

Imports System
Imports System.Data
Imports System.Windows.Forms
Imports Foxtable

Public Module UserCode

    Public Sub DataRowAdding(ByVal e As Foxtable.DataRowEventArgs)
        e.DataRow("开票日期") = DateTime.Today
    End Sub
    Public Sub DataColChanged(ByVal e As Foxtable.DataColEventArgs)
        Dim dr As Foxtable.DataRow
        If e.DataCol.Name = "开票日期" Then
            If e.DataRow.IsNull("开票日期") Then
                e.DataRow("编号") = Nothing
            Else
                Dim str As String
                Dim count As Integer
                Dim maxbh As String
                str = Format(e.DataRow("开票日期"), "yyMMdd")
                ' Renumbers only when the current number lacks this date's prefix, so re-saving
                ' the same date keeps its serial.
                If e.DataRow("编号").StartsWith("z" & str) = False Then
                    ' The row's own number is excluded so it is not counted as the day's maximum.
                    maxbh = e.DataTable.Compute("Max(编号)", "开票日期 = #" & e.DataRow("开票日期") & "# And 编号 <> '" & e.DataRow("编号") & "'")
                    If maxbh > "" Then
                        ' Characters 8–9 are the two-digit counter after "z", the six date digits
                        ' and "-"; a max of "z240315-07" gives 8, so "z240315-08".
                        count = CInt(maxbh.Substring(8, 2)) + 1
                    Else
                        count = 1
                    End If
                    e.DataRow("编号") = "z" & str & "-" & Format(count, "00")
                End If
            End If

        End If
        If e.DataCol.Name = "付款行账号" Then
            ' Quotes are doubled so an account containing an apostrophe still forms a valid
            ' filter; the first match is used.
            dr = GlobalProperties.DataTables("开户行").Find("银行账号= '" & Replace(e.DataRow("付款行账号") & "", "'", "''") & "'", "", 0)
            If dr Is Nothing = False Then
                e.DataRow("付款行") = dr("开户行名")
                e.DataRow("所属行") = dr("所属行")
            End If
        End If
        If e.DataCol.Name = "收款人" Then
            e.DataRow("收款人L") = e.DataRow("收款人")
        End If
        If e.DataCol.Name = "类别" OrElse e.DataCol.Name = "付款行账号" Then
            e.DataRow("支票号码") = Nothing
        End If
        If e.DataCol.Name = "支票号码" Then
            If e.OldValue & "" <> "" Then
                ' The old cheque's record is reset to unused; the message only informs and does
                ' not cancel the change.
                dr = GlobalProperties.DataTables("支票号码").Find("[支票号码]='" & Replace(e.OldValue & "", "'", "''") & "'", "", 0)
                If dr Is Nothing = False Then
                    If e.NewValue <> e.OldValue Then
                        MessageBox.Show("支票号码已经变更确认吗?")
                        dr("开具时间") = Nothing
                        dr("开具单位") = Nothing
                        dr("使用否") = False
                    End If
                End If
            End If
        End If
    End Sub
    Public Sub DrawCell(ByVal e As Foxtable.DrawCellEventArgs)
        If e.Row("作废") = True Then
            e.Style = "完成"
        End If
    End Sub

    Public Sub AfterLoad(ByVal e As Foxtable.LoadEventArgs)
        GlobalProperties.Tables("支票").Sort = "编号 DESC"
    End Sub
End Module
