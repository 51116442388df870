' Event handlers for a Foxtable project. New rows get today's date. Editing a remitter account or
' a payee name fills bank details from the 开户行 or 客户资料 tables. Changing 开票日期 gives 编号 a per-day
' sequence number. Moving the current row sets two check boxes on either open form to match 汇款方式.
Option Compare Text
Imports System
Imports Foxtable
Imports System.Windows.Forms

Public Module UserCode
    Public Sub DataRowAdding(ByVal e As Foxtable.DataRowEventArgs)
        e.DataRow.Item("开票日期") = Today
    End Sub


    Public Sub DataColChanged(ByVal e As Foxtable.DataColEventArgs)
        If e.DataCol.Name = "汇款人_账号" Then
            Dim dr As DataRow
            ' Single quotes are doubled so a value containing an apostrophe cannot break the
            ' filter string. When no row matches, the existing fields are left unchanged.
            dr = GlobalProperties.DataTables("开户行").Find("银行账号= '" & Convert.ToString(e.DataRow.Item("汇款人_账号")).Replace("'", "''") & "'", "", 0)
            If Not dr Is Nothing Then
                e.DataRow.Item("汇款人_全称") = dr.Item("单位名称")
                e.DataRow.Item("汇款人_行名") = dr.Item("开户行名")
                e.DataRow.Item("汇款人_省") = dr.Item("省份")
                e.DataRow.Item("汇款人_市") = dr.Item("城市")
            End If
        End If

        If e.DataCol.Name = "收款人_全称" Then
            Dim dr As DataRow
            dr = GlobalProperties.DataTables("客户资料").Find("单位名称= '" & Convert.ToString(e.DataRow.Item("收款人_全称")).Replace("'", "''") & "'", "", 0)
            If Not dr Is Nothing Then
                ' Writes back the name as stored in 客户资料, replacing what was typed with the
                ' matched row's value.
                e.DataRow.Item("收款人_全称") = dr.Item("单位名称")
                e.DataRow.Item("收款人_账号") = dr.Item("银行账号")
                e.DataRow.Item("收款人_省") = dr.Item("省")
                e.DataRow.Item("收款人_市") = dr.Item("市")
                e.DataRow.Item("收款人_行名") = dr.Item("开户行名称")
            End If
        End If


        If e.DataCol.Name = "开票日期" Then
            ' Clearing the date also clears the number.
            If e.DataRow.IsNull("开票日期") Then
                e.DataRow.Item("编号") = Nothing
            Else
                Dim dateText As String = Format(e.DataRow.Item("开票日期"), "yyMMdd")
                ' 编号 has the form "d" + yyMMdd + "-" + two digits, such as "d240315-03". It is
                ' only regenerated when its prefix no longer matches the date.
                If e.DataRow.Item("编号").startswith("d" & dateText) = False Then
                    ' Takes the highest number already used on the same date, leaving out this
                    ' row's own current value.
                    Dim maxNumber As String = e.DataTable.Compute("Max(编号)", "开票日期 = #" & e.DataRow.Item("开票日期") & "# And 编号 <> '" & e.DataRow.Item("编号") & "'")
                    Dim n As Integer
                    If maxNumber > "" Then
                        ' Characters 8–9 hold the sequence. For example, a max of "d240315-03"
                        ' gives 3 + 1 = 4, so the result is "d240315-04".
                        n = CInt(maxNumber.Substring(8, 2)) + 1
                    Else
                        n = 1
                    End If
                    e.DataRow.Item("编号") = "d" & dateText & "-" & Format(n, "00")
                End If
            End If
        End If
    End Sub
    Public Sub CurrentChanged(ByVal e As TableEventArgs)
        ' "普通" checks CheckBox1, and any other method checks CheckBox2, so only one box is ever
        ' checked. If both forms are open, both get updated.
        If GlobalProperties.Forms("电汇单修改").Opened = True And GlobalProperties.Tables("电汇单").Rows.Count > 0 Then
            Dim remitMethod As String
            remitMethod = e.Table.Current.Item("汇款方式")
            If remitMethod = "普通" Then
                GlobalProperties.Forms("电汇单修改").Controls("CheckBox1").checked = True
                GlobalProperties.Forms("电汇单修改").Controls("CheckBox2").checked = False
            Else
                GlobalProperties.Forms("电汇单修改").Controls("CheckBox2").checked = True
                GlobalProperties.Forms("电汇单修改").Controls("CheckBox1").checked = False
            End If
        End If

        If GlobalProperties.Forms("电汇录入").Opened = True And GlobalProperties.Tables("电汇单").Rows.Count > 0 Then
            Dim remitMethod As String
            remitMethod = e.Table.Current.Item("汇款方式")
            If remitMethod = "普通" Then
                GlobalProperties.Forms("电汇录入").Controls("CheckBox1").checked = True
                GlobalProperties.Forms("电汇录入").Controls("CheckBox2").checked = False
            Else
                GlobalProperties.Forms("电汇录入").Controls("CheckBox2").checked = True
                GlobalProperties.Forms("电汇录入").Controls("CheckBox1").checked = False
            End If
        End If
    End Sub

End Module
