' Fills in derived fields of a bill row: new rows get today's issue date, a changed drawer name or
' payee account copies bank details from lookup tables, and a changed issue date renumbers the row
' within that date.
Option Compare Text

Public Module UserCode
    Public Sub DataRowAdding(ByVal e As DataRowEventArgs)
        e.DataRow("开票日期") = Date.Today
    End Sub

    Public Sub DataColChanged(ByVal e As DataColEventArgs)
        If e.DataCol.Name = "出票人_全称" Then
            ' Quotes are doubled so the name stays a valid filter literal; with no match the
            ' fields keep their values.
            Dim r As DataRow = GlobalProperties.DataTables("客户资料").Find("单位名称= '" & Replace(e.DataRow("出票人_全称") & "", "'", "''") & "'")
            If r IsNot Nothing Then
                e.DataRow("出票人_开户行") = r("开户行名称")
                e.DataRow("出票人_账号") = r("银行账号")

            End If
        End If

        If e.DataCol.Name = "收款人_账号" Then
            Dim r As DataRow = GlobalProperties.DataTables("开户行").Find("银行账号= '" & Replace(e.DataRow("收款人_账号") & "", "'", "''") & "'")
            If r IsNot Nothing Then
                e.DataRow("收款人_开户行") = r("开户行名")
                e.DataRow("收款人_全称") = r("单位名称")
            End If
        End If


        If e.DataCol.Name = "开票日期" Then
            If e.DataRow.IsNull("开票日期") = True Then
                e.DataRow("编号") = Nothing
            Else

                Dim str As String = Format(e.DataRow("开票日期"), "yyMMdd")
                ' Numbers already carrying this date's prefix are kept, so setting the same date
                ' again doesn't renumber.
                If e.DataRow("编号").StartsWith("j" & str) = False Then
                    Dim max As String = e.DataTable.Compute("Max(编号)", "开票日期 = #" & e.DataRow("开票日期") & "# And 编号 <> '" & e.DataRow("编号") & "'")
                    Dim i As Integer
                    If max > "" Then
                        ' Characters 8-9 are the sequence after "j", six date digits and "-": a
                        ' max ending "-07" yields 8, giving "-08".
                        i = CInt(max.Substring(8, 2)) + 1

                    Else
                        i = 1
                    End If
                    e.DataRow("编号") = "j" & str & "-" & Format(i, "00")
                End If
            End If



        End If

    End Sub

End Module
