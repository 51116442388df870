Option Compare Text

Public Module UserCode

    ''' <summary>
    ''' Keeps the 电汇单 table on the slip that matches the row picked in the table that raised the
    ''' event, matched by 编号. Nothing moves when that table has no rows.
    ''' </summary>
    Public Sub PositionChanged(ByVal e As TableEventArgs)
        If e.Table.Rows.Count > 0 Then
            ' While the entry form is open, the slip table goes to its last row, whatever record was picked.
            If GlobalProperties.Forms("电汇录入").Opened Then
                GlobalProperties.Tables("电汇单").Position = GlobalProperties.Tables("电汇单").Rows.Count - 1
            Else
                If e.Table.Current Is Nothing Then Exit Sub
                ' Find takes the first 电汇单 row with the same 编号. When none matches, or FindRow
                ' gives a negative index because the row is not shown in that table, the position
                ' stays as it was.
                Dim dr As DataRow = GlobalProperties.DataTables("电汇单").Find("[编号] = '" & e.Table.Current("编号") & "'")
                If dr Is Nothing Then Exit Sub
                Dim i As Integer = GlobalProperties.Tables("电汇单").FindRow(dr)
                If i >= 0 Then
                    GlobalProperties.Tables("电汇单").Position = i
                End If
            End If
        End If
    End Sub

    Public Sub DoubleClick(ByVal e As RowColEventArgs)
        GlobalProperties.Forms("电汇单打印").Open(Integer.MaxValue, Integer.MaxValue)
    End Sub

End Module
