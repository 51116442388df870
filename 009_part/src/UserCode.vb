' When the current row of the event's table moves, the 进账_pconf row with the same 内码 becomes
' current and 进账格式列表_table1 is refiltered and sorted; a double-click opens the 进账格式修改 form.
Option Compare Text
Imports Foxtable

Public Module UserCode
    Public Sub PositionChanged(ByVal e As Foxtable.TableEventArgs)
        If e.Table.Rows.Count > 0 Then
            Dim row As Row = e.Table.Current
            If row IsNot Nothing Then
                ' Find returns Nothing when no 进账_pconf row shares this 内码, leaving that table's
                ' position unchanged.
                Dim dr As Foxtable.DataRow = GlobalProperties.DataTables("进账_pconf").Find("[内码] = '" & e.Table.Current("内码") & "'", "", 0)
                If dr IsNot Nothing Then
                    Dim index As Integer = GlobalProperties.Tables("进账_pconf").FindRow(dr)
                    If index >= 0 Then GlobalProperties.Tables("进账_pconf").Position = index
                End If
            End If
            GlobalProperties.Tables("进账格式列表_table1").Filter = "[内码] not in ('77','88')"
            GlobalProperties.Tables("进账格式列表_table1").Sort = "内码"
        End If

        ' These settings apply even when the event's table is empty.
        GlobalProperties.Tables("进账格式列表_table1").AllowDragColumn = False
        GlobalProperties.Tables("进账格式列表_table1").AllowResizeRow = False
    End Sub

    Public Sub DoubleClick(ByVal e As Foxtable.RowColEventArgs)
        GlobalProperties.Forms("进账格式修改").Open(Integer.MaxValue, Integer.MaxValue)
    End Sub
End Module
