' Keeps 电汇_pconf positioned on the record whose 内码 matches the current row, and opens the 电汇修改格式
' form on double-click.
Option Compare Text
Imports Foxtable

Public Module UserCode

  Public Sub PositionChanged(ByVal e As TableEventArgs) '表单的PositionChanged事件
  If e.Table.Rows.Count > 0 Then
    Dim currentRow As Row = e.Table.Current
    If currentRow IsNot Nothing Then
      ' Quotes are doubled so a 内码 containing ' keeps the filter valid; & "" turns a null into an
      ' empty string.
      Dim dr As Foxtable.DataRow = GlobalProperties.DataTables("电汇_pconf").Find("[内码] = '" & Replace(e.Table.Current("内码") & "", "'", "''") & "'", "", 0)
      If dr IsNot Nothing Then
        Dim rowIndex As Integer = GlobalProperties.Tables("电汇_pconf").FindRow(dr)
        ' A negative index leaves the position unchanged.
        If rowIndex >= 0 Then
          GlobalProperties.Tables("电汇_pconf").Position = rowIndex
        End If
      End If
    End If
    GlobalProperties.Tables("电汇格式列表_table1").Filter = "[内码] not in ('77','88')"
    GlobalProperties.Tables("电汇格式列表_table1").Sort = "内码"
  End If

    ' Runs on every position change, even when the table has no rows.
    GlobalProperties.Tables("电汇格式列表_table1").AllowDragColumn = False
    GlobalProperties.Tables("电汇格式列表_table1").AllowResizeRow = False
  End Sub

    Public Sub DoubleClick(ByVal e As Foxtable.RowColEventArgs)

        GlobalProperties.Forms("电汇修改格式").Open(Integer.MaxValue, Integer.MaxValue)
    End Sub

End Module
