' Stand-in for the host program: its tables. A DataTable holds the rows of one database table
' (SQLite through Mono.Data.Sqlite); a Table is a view over a DataTable with its own filter, sort
' and position. Only the members that the project's code calls.
Imports System.Collections.Generic
Imports Mono.Data.Sqlite

Namespace Foxtable

    Public Enum DataRowState
        Detached = 1
        Unchanged = 2
        Added = 4
        Deleted = 8
        Modified = 16
    End Enum

    Public Class DataCol
        Public ReadOnly Property Name As String
        Friend Sub New(name As String)
            Me.Name = name
        End Sub
    End Class

    Public Class DataRow
        Friend ReadOnly Base As System.Data.DataRow
        Friend Sub New(base As System.Data.DataRow)
            Me.Base = base
        End Sub

        Default Public Property Item(col As String) As Object
            Get
                Dim v As Object = If(Base.RowState = System.Data.DataRowState.Deleted, Base(col, System.Data.DataRowVersion.Original), Base(col))
                ' An empty text column reads as "", any other empty column as Nothing.
                If IsDBNull(v) Then Return If(Base.Table.Columns(col).DataType Is GetType(String), "", Nothing)
                Return v
            End Get
            Set(value As Object)
                Base(col) = If(value Is Nothing, DBNull.Value, value)
            End Set
        End Property

        Public Function IsNull(col As String) As Boolean
            Return IsDBNull(Base(col))
        End Function

        Public ReadOnly Property RowState As DataRowState
            Get
                Return CType(Base.RowState, DataRowState)
            End Get
        End Property

        Public Sub Delete()
            Base.Delete()
        End Sub

        Public Overrides Function Equals(obj As Object) As Boolean
            Dim o = TryCast(obj, DataRow)
            Return o IsNot Nothing AndAlso o.Base Is Base
        End Function

        Public Overrides Function GetHashCode() As Integer
            Return Base.GetHashCode()
        End Function
    End Class

    Public Class DataRowCollection
        Implements IEnumerable(Of DataRow)
        Private ReadOnly Owner As DataTable
        Friend Sub New(owner As DataTable)
            Me.Owner = owner
        End Sub
        Private Function Live() As List(Of DataRow)
            Dim l As New List(Of DataRow)
            For Each r As System.Data.DataRow In Owner.Base.Rows
                If r.RowState <> System.Data.DataRowState.Deleted Then l.Add(New DataRow(r))
            Next
            Return l
        End Function
        Public ReadOnly Property Count As Integer
            Get
                Return Live().Count
            End Get
        End Property
        Default Public ReadOnly Property Item(index As Integer) As DataRow
            Get
                Return Live()(index)
            End Get
        End Property
        ' Deletes every row; True deletes them from the database at once as well.
        Public Sub Clear(Optional permanent As Boolean = False)
            For Each r In Live()
                r.Delete()
            Next
            If permanent Then Owner.Save()
        End Sub
        Public Function GetEnumerator() As IEnumerator(Of DataRow) Implements IEnumerable(Of DataRow).GetEnumerator
            Return Live().GetEnumerator()
        End Function
        Private Function GetEnumerator1() As IEnumerator Implements IEnumerable.GetEnumerator
            Return GetEnumerator()
        End Function
    End Class

    Public Class DataTable
        Public ReadOnly Property Name As String
        Friend ReadOnly Base As New System.Data.DataTable()
        Friend Part As Part

        Friend Sub New(name As String, part As Part)
            Me.Name = name
            Me.Part = part
            Base.TableName = name
            AddHandler Base.TableNewRow, AddressOf OnNewRow
            AddHandler Base.RowChanged, AddressOf OnRowChanged
            AddHandler Base.ColumnChanging, AddressOf OnColumnChanging
            AddHandler Base.ColumnChanged, AddressOf OnColumnChanged
        End Sub

        Public ReadOnly Property DataRows As New DataRowCollection(Me)

        ' Loads (or reloads) every row from the database; pending changes are dropped.
        Public Sub Load(Optional ignored As Boolean = True)
            Loading = True
            Try
                Base.Clear()
                Using cmd As New SqliteCommand("SELECT * FROM [" & Name & "]", Host.Connection)
                    Using rd = cmd.ExecuteReader()
                        Base.Load(rd)
                    End Using
                End Using
                Dim key = Base.Columns("_Identify")
                If key IsNot Nothing Then
                    key.AutoIncrement = True
                    Dim max = Base.Compute("Max(_Identify)", "")
                    key.AutoIncrementSeed = If(IsDBNull(max), 1, CLng(max) + 1)
                    key.AutoIncrementStep = 1
                    key.ReadOnly = False
                End If
                For Each c As System.Data.DataColumn In Base.Columns
                    c.ReadOnly = False
                    c.AllowDBNull = True
                    c.Unique = c Is key
                    ' A yes/no column is never empty: a new row starts with False.
                    If c.DataType Is GetType(Boolean) Then c.DefaultValue = False
                Next
                Base.AcceptChanges()
            Finally
                Loading = False
            End Try
            Host.Raise(Part, "AfterLoad", New LoadEventArgs(Me))
        End Sub
        Private Loading As Boolean

        ' Writes the added, changed and deleted rows back to the database.
        Public Sub Save()
            Dim cols As New List(Of String)
            For Each c As System.Data.DataColumn In Base.Columns
                If c.ColumnName <> "_Identify" Then cols.Add(c.ColumnName)
            Next
            For Each r As System.Data.DataRow In Base.Select("", "", System.Data.DataViewRowState.Deleted Or System.Data.DataViewRowState.Added Or System.Data.DataViewRowState.ModifiedCurrent)
                Using cmd As New SqliteCommand(Host.Connection)
                    Select Case r.RowState
                        Case System.Data.DataRowState.Deleted
                            cmd.CommandText = "DELETE FROM [" & Name & "] WHERE _Identify = ?"
                            cmd.Parameters.Add(New SqliteParameter With {.Value = r("_Identify", System.Data.DataRowVersion.Original)})
                        Case System.Data.DataRowState.Added
                            cmd.CommandText = "INSERT INTO [" & Name & "] (_Identify, [" & String.Join("], [", cols) & "]) VALUES (?" & New String(","c, cols.Count).Replace(",", ", ?") & ")"
                            cmd.Parameters.Add(New SqliteParameter With {.Value = r("_Identify")})
                            For Each c In cols
                                cmd.Parameters.Add(New SqliteParameter With {.Value = r(c)})
                            Next
                        Case Else
                            cmd.CommandText = "UPDATE [" & Name & "] SET [" & String.Join("] = ?, [", cols) & "] = ? WHERE _Identify = ?"
                            For Each c In cols
                                cmd.Parameters.Add(New SqliteParameter With {.Value = r(c)})
                            Next
                            cmd.Parameters.Add(New SqliteParameter With {.Value = r("_Identify")})
                    End Select
                    cmd.ExecuteNonQuery()
                End Using
            Next
            Base.AcceptChanges()
        End Sub

        Public ReadOnly Property HasChanges As Boolean
            Get
                Return Base.GetChanges() IsNot Nothing
            End Get
        End Property

        Public Sub RejectChanges()
            Base.RejectChanges()
        End Sub

        Public Function Find(filter As String, Optional sort As String = "", Optional index As Integer = 0) As DataRow
            Dim rows = Base.Select(filter, sort)
            Return If(index >= 0 AndAlso index < rows.Length, New DataRow(rows(index)), Nothing)
        End Function

        Public Function [Select](filter As String, Optional sort As String = "") As List(Of DataRow)
            Dim l As New List(Of DataRow)
            For Each r In Base.Select(filter, sort)
                l.Add(New DataRow(r))
            Next
            Return l
        End Function

        Public Function Compute(expression As String, Optional filter As String = "") As Object
            Dim v = Base.Compute(expression, filter)
            Return If(IsDBNull(v), Nothing, v)
        End Function

        ' The distinct values of a column, joined with "|" as a ComboList wants them.
        Public Function GetComboListString(col As String, Optional filter As String = "", Optional sort As String = "") As String
            Dim values As New List(Of String)
            For Each r In Base.Select(filter, sort)
                Dim s = Convert.ToString(r(col))
                If s <> "" AndAlso Not values.Contains(s) Then values.Add(s)
            Next
            Return String.Join("|", values)
        End Function

        Private Sub OnNewRow(sender As Object, e As System.Data.DataTableNewRowEventArgs)
            If Loading Then Return
            Host.Raise(Part, "DataRowAdding", New DataRowEventArgs(Me, e.Row))
        End Sub

        Private Sub OnRowChanged(sender As Object, e As System.Data.DataRowChangeEventArgs)
            If Loading OrElse e.Action <> System.Data.DataRowAction.Add Then Return
            Host.Raise(Part, "DataRowAdded", New DataRowEventArgs(Me, e.Row))
        End Sub

        Private OldValues As New Dictionary(Of System.Data.DataColumn, Object)
        Private Sub OnColumnChanging(sender As Object, e As System.Data.DataColumnChangeEventArgs)
            If Loading Then Return
            OldValues(e.Column) = e.Row(e.Column)
        End Sub

        Private Sub OnColumnChanged(sender As Object, e As System.Data.DataColumnChangeEventArgs)
            If Loading Then Return
            Dim old As Object = Nothing
            OldValues.TryGetValue(e.Column, old)
            ' Setting a column to the value it has changes nothing.
            If Object.Equals(old, e.ProposedValue) Then Return
            Host.Raise(Part, "DataColChanged", New DataColEventArgs(Me, e.Row, e.Column.ColumnName, old, e.ProposedValue))
            Host.RefreshBound(Function(t) t.DataTable Is Me AndAlso t.Current IsNot Nothing AndAlso t.Current.DataRow.Base Is e.Row)
        End Sub
    End Class

    ' One row of a Table: the same data as its DataRow.
    Public Class Row
        Public ReadOnly Property DataRow As DataRow
        Public ReadOnly Property Table As Table
        Friend Sub New(table As Table, base As System.Data.DataRow)
            Me.Table = table
            DataRow = New DataRow(base)
        End Sub
        Default Public Property Item(col As String) As Object
            Get
                Return DataRow(col)
            End Get
            Set(value As Object)
                DataRow(col) = value
            End Set
        End Property
        Public Function IsNull(col As String) As Boolean
            Return DataRow.IsNull(col)
        End Function
        Public Sub Delete()
            DataRow.Delete()
        End Sub
        ' Drops the row's unsaved changes (a new row goes away).
        Public Sub Reject()
            DataRow.Base.RejectChanges()
        End Sub
        ' Rows take edits at once; there is nothing to begin.
        Public Sub BeginEdit()
        End Sub
        Public Property Checked As Boolean
            Get
                Return Table.CheckedRows.Contains(DataRow.Base)
            End Get
            Set(value As Boolean)
                If value Then Table.CheckedRows.Add(DataRow.Base) Else Table.CheckedRows.Remove(DataRow.Base)
            End Set
        End Property
    End Class

    Public Class RowCollection
        Implements IEnumerable(Of Row)
        Private ReadOnly Owner As Table
        Friend Sub New(owner As Table)
            Me.Owner = owner
        End Sub
        Public ReadOnly Property Count As Integer
            Get
                Return Owner.View.Count
            End Get
        End Property
        Default Public ReadOnly Property Item(index As Integer) As Row
            Get
                Return New Row(Owner, Owner.View(index).Row)
            End Get
        End Property
        Public Function GetEnumerator() As IEnumerator(Of Row) Implements IEnumerable(Of Row).GetEnumerator
            Dim l As New List(Of Row)
            For i = 0 To Count - 1
                l.Add(Item(i))
            Next
            Return l.GetEnumerator()
        End Function
        Private Function GetEnumerator1() As IEnumerator Implements IEnumerable.GetEnumerator
            Return GetEnumerator()
        End Function
    End Class

    ' The rows a Table shows. Its filter and sort set (even to what they were) pick the DataView's
    ' rows anew; else the rows shown keep their places while they are in the table, and rows new
    ' to the DataView (added, or brought into its filter by an edit) come in at its places for
    ' them: an edit neither drops nor moves a shown row.
    Friend Class ShownRows
        Inherits System.ComponentModel.BindingList(Of System.Data.DataRowView)
        Implements System.ComponentModel.ITypedList
        Friend ReadOnly Live As System.Data.DataView
        Private Setting As Boolean
        Friend Sub New(live As System.Data.DataView)
            Me.Live = live
            AddHandler live.ListChanged, Sub() If Not Setting Then Take(False)
        End Sub
        Friend Sub Apply(filter As String, sort As String)
            Setting = True
            Live.RowFilter = filter
            Live.Sort = sort
            Setting = False
            Take(True)
        End Sub
        Private Sub Take(all As Boolean)
            Dim rows = Live.Cast(Of System.Data.DataRowView)().ToList()
            If Not all Then
                Dim kept = Me.Where(Function(r) (r.Row.RowState And (System.Data.DataRowState.Deleted Or System.Data.DataRowState.Detached)) = 0).ToList()
                Dim had As New HashSet(Of System.Data.DataRow)(kept.Select(Function(r) r.Row))
                For i = 0 To rows.Count - 1
                    If Not had.Contains(rows(i).Row) Then kept.Insert(Math.Min(i, kept.Count), rows(i))
                Next
                rows = kept
            End If
            ' The same rows in the same order show nothing anew.
            If rows.Select(Function(r) r.Row).SequenceEqual(Me.Select(Function(r) r.Row)) Then Return
            RaiseListChangedEvents = False
            Clear()
            rows.ForEach(AddressOf Add)
            RaiseListChangedEvents = True
            ResetBindings()
        End Sub
        Public Function GetItemProperties(accessors() As System.ComponentModel.PropertyDescriptor) As System.ComponentModel.PropertyDescriptorCollection Implements System.ComponentModel.ITypedList.GetItemProperties
            Return CType(Live, System.ComponentModel.ITypedList).GetItemProperties(accessors)
        End Function
        Public Function GetListName(accessors() As System.ComponentModel.PropertyDescriptor) As String Implements System.ComponentModel.ITypedList.GetListName
            Return Live.Table.TableName
        End Function
    End Class

    ' A view over a DataTable: filter, sort, position and current row; shown by a grid.
    Public Class Table
        Public ReadOnly Property Name As String
        Public ReadOnly Property DataTable As DataTable
        Friend ReadOnly View As ShownRows
        Friend ReadOnly Binding As New System.Windows.Forms.BindingSource()
        Friend Part As Part
        Friend ReadOnly CheckedRows As New HashSet(Of System.Data.DataRow)
        Friend Grid As System.Windows.Forms.DataGridView
        Private LastRow As System.Data.DataRow = Nothing

        Friend Sub New(name As String, dataTable As DataTable, part As Part)
            Me.Name = name
            Me.DataTable = dataTable
            Me.Part = part
            View = New ShownRows(New System.Data.DataView(dataTable.Base))
            Binding.DataSource = View
            AddHandler Binding.PositionChanged, AddressOf OnPositionChanged
            AddHandler View.ListChanged, AddressOf OnListChanged
            ' The grid shows new values, also of a row that its filter no longer picks.
            AddHandler dataTable.Base.RowChanged, Sub() Grid?.Invalidate()
        End Sub

        Public ReadOnly Property Rows As New RowCollection(Me)

        Public Property Filter As String
            Get
                Return View.Live.RowFilter
            End Get
            Set(value As String)
                View.Apply(value, Sort)
            End Set
        End Property

        Public Property Sort As String
            Get
                Return View.Live.Sort
            End Get
            Set(value As String)
                View.Apply(Filter, value)
            End Set
        End Property

        Public Property Position As Integer
            Get
                Return If(View.Count = 0, -1, Binding.Position)
            End Get
            Set(value As Integer)
                ' Another row made current raised its events already; the same row still raises.
                Dim before = LastRow
                Binding.Position = value
                If LastRow Is before Then OnPositionChanged(Me, EventArgs.Empty)
            End Set
        End Property

        Public ReadOnly Property Current As Row
            Get
                Dim p = Position
                Return If(p < 0 OrElse p >= View.Count, Nothing, New Row(Me, View(p).Row))
            End Get
        End Property

        Public Function AddNew() As Row
            Dim r = DataTable.Base.NewRow()
            DataTable.Base.Rows.Add(r)
            Dim i = FindRow(New DataRow(r))
            If i >= 0 Then Position = i
            Return New Row(Me, r)
        End Function

        ' The index in this view of a DataRow, or of the first row from start on that fits the
        ' filter; -1 when none.
        Public Function FindRow(row As DataRow) As Integer
            For i = 0 To View.Count - 1
                If View(i).Row Is row.Base Then Return i
            Next
            Return -1
        End Function

        Public Function FindRow(filter As String, Optional start As Integer = 0, Optional wrap As Boolean = False) As Integer
            Dim hits As New HashSet(Of System.Data.DataRow)(DataTable.Base.Select(filter))
            For n = 0 To View.Count - 1
                Dim i = start + n
                If i >= View.Count Then
                    If Not wrap Then Exit For
                    i -= View.Count
                End If
                If i >= 0 AndAlso hits.Contains(View(i).Row) Then Return i
            Next
            Return -1
        End Function

        ' Finds a value in a column of the grid (the columns not starting with "_").
        Public Function Find(value As Object, Optional start As Integer = 0, Optional col As Integer = 0, Optional caseSensitive As Boolean = False, Optional fullMatch As Boolean = True, Optional forward As Boolean = True) As Integer
            Dim name = VisibleColumns()(col)
            Dim text = Convert.ToString(value)
            Dim cmp = If(caseSensitive, StringComparison.Ordinal, StringComparison.OrdinalIgnoreCase)
            For n = 0 To View.Count - 1
                Dim i = If(forward, start + n, start - n)
                If i < 0 OrElse i >= View.Count Then Exit For
                Dim s = Convert.ToString(View(i)(name))
                If If(fullMatch, String.Equals(s, text, cmp), s.IndexOf(text, cmp) >= 0) Then Return i
            Next
            Return -1
        End Function

        Friend Function VisibleColumns() As List(Of String)
            Dim l As New List(Of String)
            For Each c As System.Data.DataColumn In DataTable.Base.Columns
                If Not c.ColumnName.StartsWith("_") Then l.Add(c.ColumnName)
            Next
            Return l
        End Function

        ' Shows the rows of the named table or view again, unfiltered.
        Public Sub OpenView(name As String)
            Filter = ""
        End Sub

        ' A form's new grid shows its view afresh: every row, unsorted, the first current (which
        ' raises PositionChanged as any move does).
        Friend Sub Afresh()
            View.Apply("", "")
            Position = 0
        End Sub

        Public Function GetCheckedRows() As List(Of Row)
            Dim l As New List(Of Row)
            For Each r In Rows
                If r.Checked Then l.Add(r)
            Next
            Return l
        End Function

        Public Function Compute(expression As String, Optional filter As String = "") As Object
            Dim f = View.Live.RowFilter
            If filter <> "" Then f = If(f = "", filter, "(" & f & ") And (" & filter & ")")
            Return DataTable.Compute(expression, f)
        End Function

        Public Property AllowDragColumn As Boolean = True
        Public Property AllowResizeRow As Boolean = True
        Public Property AllowEdit As Boolean = True

        ''' <summary>
        ''' The extra width is ignored in this stub, which only fits the columns to their contents;
        ''' in Foxtable it is added to the fitted width.
        ''' </summary>
        Public Sub AutoSizeCols(Optional extra As Integer = 0)
            If Grid IsNot Nothing Then Grid.AutoResizeColumns()
        End Sub

        Public Sub AutoSizeHeaderRow()
            If Grid IsNot Nothing Then Grid.AutoResizeColumnHeadersHeight()
        End Sub

        Private Sub OnListChanged(sender As Object, e As System.ComponentModel.ListChangedEventArgs)
            OnPositionChanged(View, EventArgs.Empty)
        End Sub

        ' Bound controls follow the current row; the part hears of another current row, or of
        ' every position that its code sets. A change of the rows (an edit, a new row, a filter)
        ' that leaves the current row shows it again without raising anything.
        Private Sub OnPositionChanged(sender As Object, e As EventArgs)
            Dim c = Current
            Dim now As System.Data.DataRow = If(c Is Nothing, Nothing, c.DataRow.Base)
            Dim changed = now IsNot LastRow
            If changed OrElse sender Is Me Then
                LastRow = now
                Host.RefreshBound(Function(t) t Is Me)
                Host.Raise(Part, "PositionChanged", New TableEventArgs(Me))
                If changed Then Host.Raise(Part, "CurrentChanged", New TableEventArgs(Me))
            ElseIf sender Is View Then
                Host.RefreshBound(Function(t) t Is Me)
            End If
        End Sub
    End Class

    Public Class LoadEventArgs
        Inherits EventArgs
        Public ReadOnly Property DataTable As DataTable
        Friend Sub New(t As DataTable)
            DataTable = t
        End Sub
    End Class

    Public Class DataRowEventArgs
        Inherits EventArgs
        Public ReadOnly Property DataTable As DataTable
        Public ReadOnly Property DataRow As DataRow
        Friend Sub New(t As DataTable, r As System.Data.DataRow)
            DataTable = t
            DataRow = New DataRow(r)
        End Sub
    End Class

    Public Class DataColEventArgs
        Inherits DataRowEventArgs
        Public ReadOnly Property DataCol As DataCol
        Public ReadOnly Property OldValue As Object
        Public ReadOnly Property NewValue As Object
        Friend Sub New(t As DataTable, r As System.Data.DataRow, col As String, oldValue As Object, newValue As Object)
            MyBase.New(t, r)
            DataCol = New DataCol(col)
            Me.OldValue = If(IsDBNull(oldValue), Nothing, oldValue)
            Me.NewValue = If(IsDBNull(newValue), Nothing, newValue)
        End Sub
    End Class

    Public Class TableEventArgs
        Inherits EventArgs
        Public ReadOnly Property Table As Table
        Friend Sub New(t As Table)
            Table = t
        End Sub
    End Class

    Public Class RowColEventArgs
        Inherits TableEventArgs
        Public ReadOnly Property Row As Row
        Friend Sub New(t As Table, r As Row)
            MyBase.New(t)
            Row = r
        End Sub
    End Class

    Public Class DrawCellEventArgs
        Inherits RowColEventArgs
        Public Property Style As String
        Friend Sub New(t As Table, r As Row)
            MyBase.New(t, r)
        End Sub
    End Class

    ' Runs SQL as written on the data source; {表} names a table, "?" takes Parameters in order.
    Public Class SQLCommand
        ''' <summary>
        ''' The connection name is only stored here: every command runs on Host.Connection, whereas
        ''' in Foxtable it picks which data source the command runs on.
        ''' </summary>
        Public Property ConnectionName As String
        Public Property CommandText As String
        Public ReadOnly Property Parameters As New SQLParameters()

        Private Function Make() As SqliteCommand
            Dim sql = System.Text.RegularExpressions.Regex.Replace(CommandText, "\{([^}]*)\}", "[$1]")
            Dim cmd As New SqliteCommand(sql, Host.Connection)
            For Each v In Parameters.Values
                cmd.Parameters.Add(New SqliteParameter With {.Value = If(v, DBNull.Value)})
            Next
            Return cmd
        End Function

        Public Function ExecuteScalar() As Object
            Using cmd = Make()
                Dim v = cmd.ExecuteScalar()
                Return If(IsDBNull(v), Nothing, v)
            End Using
        End Function

        Public Function ExecuteNonQuery() As Integer
            Using cmd = Make()
                Return cmd.ExecuteNonQuery()
            End Using
        End Function

        ' The rows of a query, as a DataTable of their own.
        Public Function ExecuteReader() As DataTable
            Dim t As New DataTable("查询", Nothing)
            Using cmd = Make()
                Using rd = cmd.ExecuteReader()
                    t.Base.Load(rd)
                End Using
            End Using
            Return t
        End Function
    End Class

    Public Class SQLParameters
        Friend ReadOnly Values As New List(Of Object)
        Public Sub Add(name As String, value As Object)
            Values.Add(value)
        End Sub
    End Class
End Namespace
