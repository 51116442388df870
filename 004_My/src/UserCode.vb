' Keeps the 支票 table's current row in step with another table's selection, and opens 票据打印 on
' double-click. While 票据录入 is open, it jumps to the last 支票 row; otherwise it moves to the row
' whose 编号 matches.
Option Compare Text

Public Module UserCode

    '外部选择记录时发生，用于当前窗体与外部定位记录
    Public Sub PositionChanged(ByVal e As Global.Foxtable.TableEventArgs)
        If e.Table.Rows.Count > 0 Then
            If Foxtable.GlobalProperties.Forms("票据录入").Opened Then
                Foxtable.GlobalProperties.Tables("支票").Position = Foxtable.GlobalProperties.Tables("支票").Rows.Count - 1
            Else
                Dim r As Foxtable.Row = e.Table.Current
                If Not r Is Nothing Then
                    ' Quotes are doubled so an 编号 containing an apostrophe stays inside the filter
                    ' literal.
                    Dim dr As Foxtable.DataRow = Foxtable.GlobalProperties.DataTables("支票").Find("[编号] = '" & Replace(e.Table.Current("编号") & "", "'", "''") & "'")
                    If Not dr Is Nothing Then
                        Dim i As Integer = Foxtable.GlobalProperties.Tables("支票").FindRow(dr)
                        ' A negative index leaves the position unchanged.
                        If i >= 0 Then
                            Foxtable.GlobalProperties.Tables("支票").Position = i
                        End If
                    End If
                End If
            End If
        End If
    End Sub

    Public Sub DoubleClick(ByVal e As Foxtable.RowColEventArgs)
        Foxtable.GlobalProperties.Forms("票据打印").Open(Int32.MaxValue, Int32.MaxValue)
    End Sub
End Module
