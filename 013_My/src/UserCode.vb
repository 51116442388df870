' Moves the 贷记_pconf table to the row whose 内码 matches the current row, hides codes 77 and 88 from
' the format list and sorts it by 内码. The format list's column dragging and row resizing are
' locked on every call, and double-clicking opens the edit form.
Option Compare Text

Imports Foxtable

Public Module UserCode

    Public Sub PositionChanged(ByVal e As Foxtable.TableEventArgs)
        If e.Table.Rows.Count > 0 Then
            Dim row As Foxtable.Row = e.Table.Current
            If Not row Is Nothing Then
                ' Quotes are doubled so a 内码 value like a'b stays one literal in the filter.
                Dim dr As Foxtable.DataRow = GlobalProperties.DataTables("贷记_pconf").Find("[内码] = '" & ("" & e.Table.Current("内码")).Replace("'", "''") & "'", "", 0)
                If Not dr Is Nothing Then
                    Dim p As Integer = GlobalProperties.Tables("贷记_pconf").FindRow(dr)
                    If p >= 0 Then
                        GlobalProperties.Tables("贷记_pconf").Position = p
                    End If
                End If
            End If
            ' Filter and sort are applied only when the source table has rows.
            GlobalProperties.Tables("贷记格式列表_table1").Filter = "[内码] not in ('77','88')"
            GlobalProperties.Tables("贷记格式列表_table1").Sort = "内码"
        End If

        GlobalProperties.Tables("贷记格式列表_table1").AllowDragColumn = False '不能拖动列移动列顺序
        GlobalProperties.Tables("贷记格式列表_table1").AllowResizeRow = False '不能调整行高
    End Sub

    Public Sub DoubleClick(ByVal e As Foxtable.RowColEventArgs)
        GlobalProperties.Forms("贷记格式修改").Open(Integer.MaxValue, Integer.MaxValue)
    End Sub

End Module
