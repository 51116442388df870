' Copies a changed year column's value into its matching month and day columns; Option Compare
' Text makes the column-name match case-insensitive.
Option Compare Text

Public Module UserCode
	Public Sub DataColChanged(ByVal e As Foxtable.DataColEventArgs)
		Select Case e.DataCol.Name
			Case "正_年_Y" '如果修改了[正_年_Y]列
				e.DataRow("正_月_Y") =e.DataRow("正_年_Y")
				e.DataRow("正_日_Y") = e.DataRow("正_年_Y")
			Case "副_年_Y"
				e.DataRow("副_月_Y") =e.DataRow("副_年_Y")
				e.DataRow("副_日_Y") = e.DataRow("副_年_Y")
		End Select
	End Sub

End Module
