' Gives every newly added row today's date as its invoice date, so each new row starts dated.
Option Compare Text
Imports System
Imports System.Data
Imports System.Windows.Forms
Imports Foxtable

Partial Module UserCode
     '数据行添加后，将在此过程中编写业务代码
     Public Sub DataRowAdded(ByVal e As Foxtable.DataRowEventArgs)
         e.DataRow("开票日期")=Date.Today
     End Sub
End Module
