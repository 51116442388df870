' Stand-in for the host program: its XLS objects (Book, Sheet, cell), handed on to NPOI (HSSF, .xls).
' Build fills every cell marked "<table name>" with the rows of that host table, from that cell on.
Imports System.Collections.Generic
Imports System.Globalization
Imports System.IO
Imports System.Text.RegularExpressions
Imports NPOI.HSSF.UserModel
Imports NPOI.SS.UserModel

Namespace Foxtable.XLS

    Public Class Book

        Private ReadOnly _workbook As HSSFWorkbook

        ''' <summary>Opens an .xls file (the template).</summary>
        Public Sub New(path As String)
            Using stream As New FileStream(Host.LocalPath(path), FileMode.Open, FileAccess.Read)
                _workbook = New HSSFWorkbook(stream)
            End Using
        End Sub

        ''' <summary>The sheet at a 0-based index.</summary>
        Public ReadOnly Property Sheets(index As Integer) As Sheet
            Get
                Return New Sheet(_workbook.GetSheetAt(index))
            End Get
        End Property

        ''' <summary>Writes the rows of each table named by a marker cell "&lt;表名&gt;", replacing the marker.</summary>
        Public Sub Build()
            Dim marker As New Regex("^<(.+)>$")
            For i As Integer = 0 To _workbook.NumberOfSheets - 1
                Dim sheet As ISheet = _workbook.GetSheetAt(i)
                ' Markers are found first: writing rows adds cells.
                Dim found As New List(Of Tuple(Of Integer, Integer, String))()
                For Each row As IRow In sheet
                    For Each cell As ICell In row
                        If cell.CellType = CellType.String Then
                            Dim m As Match = marker.Match(cell.StringCellValue.Trim())
                            If m.Success Then found.Add(Tuple.Create(cell.RowIndex, cell.ColumnIndex, m.Groups(1).Value))
                        End If
                    Next
                Next
                For Each f As Tuple(Of Integer, Integer, String) In found
                    Fill(sheet, f.Item1, f.Item2, f.Item3)
                Next
            Next
        End Sub

        Private Shared Sub Fill(sheet As ISheet, firstRow As Integer, firstCol As Integer, tableName As String)
            Dim table As Foxtable.Table = Foxtable.GlobalProperties.Tables(tableName)
            If table Is Nothing Then Throw New ArgumentException("没有这个表: " & tableName)
            Dim view = table.View
            Dim columns As New List(Of System.Data.DataColumn)()
            ' This stub writes every column whose name does not begin with "_", left to right from
            ' the marker cell. Foxtable's own Build instead writes only the columns that the
            ' template names in "[列名]" cells of the detail row, and it places each one under its
            ' own tag.
            For Each col As System.Data.DataColumn In table.DataTable.Base.Columns
                If Not col.ColumnName.StartsWith("_") Then columns.Add(col)
            Next
            ' The marker goes, also when the table has no rows.
            Cell.Write(CellAt(sheet, firstRow, firstCol), Nothing)
            For r As Integer = 0 To view.Count - 1
                Dim record As System.Data.DataRowView = view(r)
                For c As Integer = 0 To columns.Count - 1
                    Cell.Write(CellAt(sheet, firstRow + r, firstCol + c), record(columns(c).ColumnName))
                Next
            Next
        End Sub

        Friend Shared Function CellAt(sheet As ISheet, row As Integer, col As Integer) As ICell
            Dim r As IRow = If(sheet.GetRow(row), sheet.CreateRow(row))
            Return If(r.GetCell(col), r.CreateCell(col))
        End Function

        ''' <summary>Writes the workbook to a file, creating its folder when needed.</summary>
        Public Sub Save(path As String)
            Dim file As String = Host.LocalPath(path)
            Dim folder As String = System.IO.Path.GetDirectoryName(System.IO.Path.GetFullPath(file))
            If Not String.IsNullOrEmpty(folder) Then Directory.CreateDirectory(folder)
            Using stream As New FileStream(file, FileMode.Create, FileAccess.Write)
                _workbook.Write(stream)
            End Using
        End Sub

    End Class

    Public Class Sheet

        Private ReadOnly _sheet As ISheet

        Friend Sub New(sheet As ISheet)
            _sheet = sheet
        End Sub

        ''' <summary>The cell at a 0-based row and column.</summary>
        Default Public ReadOnly Property Item(row As Integer, col As Integer) As Cell
            Get
                Return New Cell(Book.CellAt(_sheet, row, col))
            End Get
        End Property

    End Class

    Public Class Cell

        Private ReadOnly _cell As ICell

        Friend Sub New(cell As ICell)
            _cell = cell
        End Sub

        Public Property Value As Object
            Get
                Select Case _cell.CellType
                    Case CellType.String : Return _cell.StringCellValue
                    Case CellType.Numeric : Return _cell.NumericCellValue
                    Case CellType.Boolean : Return _cell.BooleanCellValue
                    Case CellType.Blank : Return Nothing
                    Case Else : Return _cell.ToString()
                End Select
            End Get
            Set(value As Object)
                Write(_cell, value)
            End Set
        End Property

        ' Numbers as numbers, dates as "yyyy-MM-dd", True/False as Excel booleans, the rest as text.
        Friend Shared Sub Write(cell As ICell, value As Object)
            If value Is Nothing OrElse TypeOf value Is DBNull Then
                cell.SetBlank()
            ElseIf TypeOf value Is Date Then
                cell.SetCellValue(CDate(value).ToString("yyyy-MM-dd", CultureInfo.InvariantCulture))
            ElseIf TypeOf value Is Boolean Then
                cell.SetCellValue(CBool(value))
            ElseIf TypeOf value Is Byte OrElse TypeOf value Is SByte OrElse TypeOf value Is Short OrElse
                   TypeOf value Is UShort OrElse TypeOf value Is Integer OrElse TypeOf value Is UInteger OrElse
                   TypeOf value Is Long OrElse TypeOf value Is ULong OrElse TypeOf value Is Single OrElse
                   TypeOf value Is Double OrElse TypeOf value Is Decimal Then
                cell.SetCellValue(Convert.ToDouble(value, CultureInfo.InvariantCulture))
            Else
                cell.SetCellValue(Convert.ToString(value, CultureInfo.InvariantCulture))
            End If
        End Sub

    End Class

End Namespace
