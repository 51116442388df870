' Keeps the 进账单 table's current row in step with the triggering table's current row, and opens the
' 进账单打印 form on a grid double-click.
Option Compare Text

Imports Foxtable

Public Module UserCode

#Region "Table事件"

    Public Sub PositionChanged(ByVal e As TableEventArgs)
        If e.Table.Rows.Count > 0 Then
            If GlobalProperties.Forms("进账单录入").Opened = True Then
                ' While the entry form is open, the last row is selected instead of a matching
                ' one; with 10 rows, Position becomes 9.
                GlobalProperties.Tables("进账单").Position = GlobalProperties.Tables("进账单").Rows.Count - 1
            Else
                If e.Table.Current Is Nothing Then Exit Sub
                ' Matches on 编号 and takes the first match.
                Dim row As DataRow = GlobalProperties.DataTables("进账单").Find("[编号] = '" & e.Table.Current("编号") & "'", "", 0)
                If row Is Nothing Then Exit Sub
                Dim i As Integer = GlobalProperties.Tables("进账单").FindRow(row)
                ' Only a non-negative index from FindRow moves the position.
                If i >= 0 Then
                    GlobalProperties.Tables("进账单").Position = i
                End If
            End If
        End If
    End Sub

#End Region

#Region "Form事件"

#End Region

#Region "网格事件"


    Public Sub DoubleClick(ByVal e As RowColEventArgs)
        '双击网格时发生
        GlobalProperties.Forms("进账单打印").Open(Integer.MaxValue, Integer.MaxValue)

    End Sub


#End Region

End Module
