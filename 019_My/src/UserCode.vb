' Keeps the current row of 贷记凭证 in step with another table: while the 贷记凭证录入 form is open it jumps
' to the last row, otherwise it selects the row with the same 编号; double-clicking opens the 贷记凭证打印
' form.
Option Compare Text
Imports System
Imports Foxtable
Imports System.Reflection.Assembly
Imports System.Reflection
Imports System.Runtime.CompilerServices
Imports System.Data
Imports System.Data.OleDb

Public Module UserCode

#Region "当前记录变化"
Public Sub PositionChanged(e As TableEventArgs)
    ' An empty source table leaves 贷记凭证's position untouched.
    If e.Table.Rows.Count > 0 Then
        If GlobalProperties.Forms("贷记凭证录入").Opened Then
            GlobalProperties.Tables("贷记凭证").Position = GlobalProperties.Tables("贷记凭证").Rows.Count - 1
        Else
            Dim cr As Row = e.Table.Current
            If Not cr Is Nothing Then
                ' A Nothing result means no 编号 matched, so the position stays as it was.
                Dim dr As Foxtable.DataRow = GlobalProperties.DataTables("贷记凭证").Find("[编号] = '" & e.Table.Current("编号") & "'", "", 0)
                If Not dr Is Nothing Then
                    Dim index As Integer = GlobalProperties.Tables("贷记凭证").FindRow(dr)
                    ' A negative index is skipped, leaving the position unchanged.
                    If index >= 0 Then
                        GlobalProperties.Tables("贷记凭证").Position = index
                    End If
                End If
            End If
        End If
    End If
End Sub
#End Region

#Region "双击打印"

    Public Sub DoubleClick(e As RowColEventArgs)
        GlobalProperties.Forms("贷记凭证打印").Open(Int32.MaxValue, Int32.MaxValue)
    End Sub

#End Region

End Module
