' Keeps forms in step: moving the current row selects the row with the same 内码 in 支票_pconf and
' refilters and sorts 格式列表_table1, while a double-click opens the 修改打印参数 form.
Option Compare Text
Imports Foxtable
Public Module UserCode
#Region " PositionChanged 事件 "
	Public Sub PositionChanged(ByVal e As TableEventArgs)
		If e.Table.Rows.Count>0 Then
			If Not e.Table.Current Is Nothing Then
				Dim dr As Foxtable.DataRow=GlobalProperties.DataTables("支票_pconf").Find("[内码] = '"&e.Table.Current("内码")&"'","",0)
				If Not dr Is Nothing Then
					Dim rowIndex As Integer=GlobalProperties.Tables("支票_pconf").FindRow(dr)
					' The check keeps Position from being set to a negative index.
					If rowIndex>=0 Then
						GlobalProperties.Tables("支票_pconf").Position=rowIndex
					End If
				End If
			End If
			GlobalProperties.Tables("格式列表_table1").Filter="[内码] not in ('8888')"
			GlobalProperties.Tables("格式列表_table1").Sort="内码"
		End If
		' These settings apply even when the table has no rows.
		GlobalProperties.Tables("格式列表_table1").AllowDragColumn=False
		GlobalProperties.Tables("格式列表_table1").AllowResizeRow=False
	End Sub
#End Region

#Region " DoubleClick 事件 "
	Public Sub DoubleClick(ByVal e As Foxtable.RowColEventArgs)
		GlobalProperties.Forms("修改打印参数").Open(Integer.MaxValue, Integer.MaxValue)
	End Sub
#End Region

End Module
