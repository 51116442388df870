' Stand-in for the host program: the forms designed in the project and their controls, built as
' real Windows Forms from the project definition (Project/forms/*.xml). Only the members that the
' project's code calls.
Imports System.Collections.Generic
Imports System.Xml.Linq
Imports SWF = System.Windows.Forms

Namespace Foxtable

    Public Class ControlEventArgs
        Inherits EventArgs
        Public ReadOnly Property Form As WinForm.Form
        Public ReadOnly Property Sender As Object
        Public Property Cancel As Boolean
        Friend Sub New(form As WinForm.Form, sender As Object)
            Me.Form = form
            Me.Sender = sender
        End Sub
    End Class

    Public Class ControlKeyEventArgs
        Inherits ControlEventArgs
        Private ReadOnly Keys As SWF.KeyEventArgs
        Friend Sub New(form As WinForm.Form, sender As Object, keys As SWF.KeyEventArgs)
            MyBase.New(form, sender)
            Me.Keys = keys
        End Sub
        Public ReadOnly Property KeyCode As SWF.Keys
            Get
                Return Keys.KeyCode
            End Get
        End Property
        Public ReadOnly Property Alt As Boolean
            Get
                Return Keys.Alt
            End Get
        End Property
        Public ReadOnly Property Control As Boolean
            Get
                Return Keys.Control
            End Get
        End Property
    End Class

    Public Class FormEventArgs
        Inherits EventArgs
        Public ReadOnly Property Form As WinForm.Form
        Public Property Cancel As Boolean
        Friend Sub New(form As WinForm.Form)
            Me.Form = form
        End Sub
    End Class

    Public Class BindingEventArgs
        Inherits EventArgs
        Public Property Value As Object
        Friend Sub New(value As Object)
            Me.Value = value
        End Sub
    End Class

    Public Class FormCollection
        Inherits NamedCollection(Of WinForm.Form)
        Friend Sub Add(f As WinForm.Form)
            Items(f.Name) = f
        End Sub
    End Class
End Namespace

Namespace Foxtable.WinForm

    Public Class Form
        Public ReadOnly Property Name As String
        Friend ReadOnly Def As XElement
        Private Built As SWF.Form
        Private Items As ControlCollection
        Friend LastOpened As Long

        Friend Sub New(def As XElement)
            Me.Def = def
            Name = def.@Name
        End Sub

        Public ReadOnly Property BaseForm As SWF.Form
            Get
                Build()
                Return Built
            End Get
        End Property

        Public ReadOnly Property Opened As Boolean
            Get
                Return Built IsNot Nothing AndAlso Not Built.IsDisposed AndAlso Built.Visible
            End Get
        End Property

        Public Property Text As String
            Get
                Return BaseForm.Text
            End Get
            Set(value As String)
                BaseForm.Text = value
            End Set
        End Property

        Public ReadOnly Property Controls As ControlCollection
            Get
                Build()
                Return Items
            End Get
        End Property

        ' The table that the form works on: the one its controls (or its grid) show.
        Friend ReadOnly Property Table As Table
            Get
                Build()
                For Each c As Control In Items
                    If c.BoundTable IsNot Nothing Then Return c.BoundTable
                    If TypeOf c Is TableControl Then Return CType(c, TableControl).Table
                Next
                Return Nothing
            End Get
        End Property

        Public Sub Open(Optional x As Integer = Integer.MaxValue, Optional y As Integer = Integer.MaxValue)
            Build()
            If Opened Then
                Built.Activate()
                Return
            End If
            If x = Integer.MaxValue OrElse y = Integer.MaxValue Then
                Built.StartPosition = SWF.FormStartPosition.CenterScreen
            Else
                Built.StartPosition = SWF.FormStartPosition.Manual
                Built.Location = New Drawing.Point(x, y)
            End If
            LastOpened = Host.NextStamp()
            For Each c As Control In Items
                c.Refresh()
            Next
            If Def.@Modal = "True" Then
                ' A modal form holds the main window's controls until it closes (Mono does not enable a
                ' running main form again).
                For Each c As SWF.Control In Host.MainWindow.Controls
                    c.Enabled = False
                    AddHandler Built.FormClosed, Sub() c.Enabled = True
                Next
                Built.Show(Host.MainWindow)
            Else
                Built.Show()
            End If
            Host.Fire(Def.@Id, "AfterLoad", New FormEventArgs(Me))
        End Sub

        ' Closed as the host closes a form: its controls are not validated on the way (Mono's
        ' Close validates every one of them).
        Public Sub Close()
            If Not Opened Then Return
            Closing = True
            Try
                Built.Close()
            Finally
                Closing = False
            End Try
        End Sub
        Friend Closing As Boolean

        Public Sub DisableXButton()
            BaseForm.ControlBox = False
        End Sub

        Private Sub Build()
            If Built IsNot Nothing AndAlso Not Built.IsDisposed Then Return
            Built = New SWF.Form With {.Text = If(Def.@Text, Name), .KeyPreview = True, .AutoScroll = True,
                .Width = If(Def.@Width Is Nothing, 800, CInt(Def.@Width)), .Height = If(Def.@Height Is Nothing, 600, CInt(Def.@Height))}
            Items = New ControlCollection()
            Dim flow As New SWF.FlowLayoutPanel With {.Dock = SWF.DockStyle.Fill, .AutoScroll = True}
            Built.Controls.Add(flow)
            For Each cd In Def.Elements("Control")
                Dim c = Control.Make(Me, cd)
                Items.Items(c.Name) = c
                If TypeOf c Is Label OrElse TypeOf c Is Button OrElse TypeOf c Is CheckBox OrElse TypeOf c Is RadioButton OrElse TypeOf c Is TableControl Then
                    flow.Controls.Add(c.Base)
                Else
                    Dim caption As New SWF.Label With {.Text = If(c.BoundColumn, c.Name), .AutoSize = True, .Margin = New SWF.Padding(6, 6, 0, 0)}
                    flow.Controls.Add(caption)
                    flow.Controls.Add(c.Base)
                End If
            Next
            Dim id = Def.@Id
            AddHandler Built.KeyDown, Sub(s, e) Host.Fire(id, "KeyDown", New ControlKeyEventArgs(Me, Me, e))
            AddHandler Built.Activated, Sub() LastOpened = Host.NextStamp()
            AddHandler Built.FormClosing,
                Sub(s, e)
                    Dim args As New FormEventArgs(Me)
                    Host.Fire(id, "BeforeClose", args)
                    e.Cancel = args.Cancel
                End Sub
        End Sub
    End Class

    Public Class ControlCollection
        Inherits NamedCollection(Of Control)
        Default Public Shadows ReadOnly Property Item(name As String) As Object
            Get
                Return Items(name)
            End Get
        End Property
    End Class

    ' A control on a form; bound controls show and edit a column of their table's current row.
    Public Class Control
        Public ReadOnly Property Name As String
        Public ReadOnly Property Form As Form
        Friend Base As SWF.Control
        Friend Id As String
        Friend BoundTable As Table
        Friend BoundColumn As String
        Protected Showing As Boolean

        Friend Shared Function Make(form As Form, def As XElement) As Control
            Dim c As Control
            Select Case def.@Kind
                Case "TextBox" : c = New TextBox()
                Case "ComboBox" : c = New ComboBox()
                Case "NumericComboBox" : c = New NumericComboBox()
                Case "CheckBox" : c = New CheckBox()
                Case "RadioButton" : c = New RadioButton()
                Case "DateTimePicker" : c = New DateTimePicker()
                Case "Label" : c = New Label()
                Case "Button" : c = New Button()
                Case "Table" : c = New TableControl(GlobalProperties.Tables(If(def.@Shows, form.Name & "_" & def.@Name)))
                Case Else : Throw New NotSupportedException("控件类型 " & def.@Kind)
            End Select
            c.Init(form, def)
            Return c
        End Function

        Private Sub Init(form As Form, def As XElement)
            _Name = def.@Name
            _Form = form
            Id = def.@Id
            Base.Name = Name
            If def.@Text IsNot Nothing Then Base.Text = def.@Text
            If def.@Visible = "False" Then Base.Visible = False
            If def.@ComboList IsNot Nothing Then CType(Me, Object).ComboList = def.@ComboList
            If def.@Bind IsNot Nothing Then
                Dim parts = def.@Bind.Split("."c)
                BoundTable = GlobalProperties.Tables(parts(0))
                BoundColumn = parts(1)
            End If
            AddHandler Base.Click, Sub() Fire("Click")
            AddHandler Base.Enter, Sub() Fire("Enter")
            AddHandler Base.Leave, Sub() Fire("Leave")
            AddHandler Base.MouseEnter, Sub() Fire("MouseEnter")
            AddHandler Base.MouseLeave, Sub() Fire("MouseLeave")
            AddHandler Base.TextChanged, Sub() If Not Showing Then Fire("TextChanged")
            AddHandler Base.KeyDown, Sub(s, e) Host.Fire(Id, "KeyDown", New ControlKeyEventArgs(form, Me, e))
            AddHandler Base.Validating,
                Sub(s, e)
                    If form.Closing Then Return
                    Dim args As New ControlEventArgs(form, Me)
                    Host.Fire(Id, "Validating", args)
                    e.Cancel = args.Cancel
                End Sub
            AddHandler Base.Validated, Sub() WriteBack()
        End Sub

        Protected Sub Fire(eventName As String)
            Host.Fire(Id, eventName, New ControlEventArgs(Form, Me))
        End Sub

        ' Shows the bound column of the current row, through the DataFormat handler if any.
        Friend Sub Refresh()
            If BoundTable Is Nothing Then Return
            Dim r = BoundTable.Current
            Dim v As Object = If(r Is Nothing, Nothing, r(BoundColumn))
            Dim args As New BindingEventArgs(v)
            ' With no current row there is no value to format: the control shows nothing.
            If r IsNot Nothing Then Host.Fire(Id, "DataFormat", args)
            Showing = True
            Try
                Show(args.Value)
            Finally
                Showing = False
            End Try
        End Sub

        Protected Overridable Sub Show(value As Object)
            Base.Text = Convert.ToString(If(TypeOf value Is Date, CDate(value).ToString("yyyy-MM-dd"), value))
        End Sub

        ' What the user typed goes into the bound column of the current row.
        Protected Overridable Sub WriteBack()
        End Sub

        Protected Sub Store(value As Object)
            If Showing OrElse BoundTable Is Nothing OrElse BoundTable.Current Is Nothing Then Return
            Dim r = BoundTable.Current
            ' An empty box and a null column hold the same value.
            If Object.Equals(If(r(BoundColumn), ""), If(value, "")) Then Return
            Try
                r(BoundColumn) = value
            Catch ex As ArgumentException
                ' The column refuses a value of another kind: the box shows the column's value again.
                Refresh()
            End Try
        End Sub

        Public Overridable Property Value As Object
            Get
                Return If(Base.Text = "", Nothing, Base.Text)
            End Get
            Set(v As Object)
                Show(v)
                Store(Value)
            End Set
        End Property

        Public Property Text As String
            Get
                Return Base.Text
            End Get
            Set(v As String)
                Base.Text = v
            End Set
        End Property

        Public Property Visible As Boolean
            Get
                Return Base.Visible
            End Get
            Set(v As Boolean)
                Base.Visible = v
            End Set
        End Property

        Public Property Enabled As Boolean
            Get
                Return Base.Enabled
            End Get
            Set(v As Boolean)
                Base.Enabled = v
            End Set
        End Property

        Public Property BackColor As Drawing.Color
            Get
                Return Base.BackColor
            End Get
            Set(v As Drawing.Color)
                Base.BackColor = v
            End Set
        End Property

        Public Property ForeColor As Drawing.Color
            Get
                Return Base.ForeColor
            End Get
            Set(v As Drawing.Color)
                Base.ForeColor = v
            End Set
        End Property

        Public Property Font As Drawing.Font
            Get
                Return Base.Font
            End Get
            Set(v As Drawing.Font)
                Base.Font = v
            End Set
        End Property

        Public Property Width As Integer
            Get
                Return Base.Width
            End Get
            Set(v As Integer)
                Base.Width = v
            End Set
        End Property

        Public Property Height As Integer
            Get
                Return Base.Height
            End Get
            Set(v As Integer)
                Base.Height = v
            End Set
        End Property

        Public Sub [Select]()
            Base.Select()
        End Sub
    End Class

    Public Class TextBox
        Inherits Control
        Public Sub New()
            Base = New SWF.TextBox With {.Width = 160}
            AddHandler Base.TextChanged, Sub() If Not Showing Then Fire("ValueChanged")
        End Sub
        Protected Overrides Sub WriteBack()
            If CType(Base, SWF.TextBox).Modified Then Store(Value)
            CType(Base, SWF.TextBox).Modified = False
        End Sub
    End Class

    Public Class NumericComboBox
        Inherits TextBox
        Public Overrides Property Value As Object
            Get
                Dim d As Double
                Return If(Double.TryParse(Base.Text, d), CObj(d), Nothing)
            End Get
            Set(v As Object)
                MyBase.Value = v
            End Set
        End Property
    End Class

    Public Class ComboBox
        Inherits Control
        Public Sub New()
            Base = New SWF.ComboBox With {.Width = 160}
            AddHandler Base.TextChanged, Sub() If Not Showing Then Fire("ValueChanged")
            AddHandler CType(Base, SWF.ComboBox).SelectedIndexChanged,
                Sub()
                    If Showing Then Return
                    Store(Value)
                    Fire("SelectedIndexChanged")
                End Sub
        End Sub
        Public Property ComboList As String
            Get
                Dim l As New List(Of String)
                For Each i In CType(Base, SWF.ComboBox).Items
                    l.Add(CStr(i))
                Next
                Return String.Join("|", l)
            End Get
            Set(v As String)
                Dim box = CType(Base, SWF.ComboBox)
                Dim t = box.Text
                ' A new list keeps the text and value and raises no event.
                Showing = True
                box.Items.Clear()
                If v <> "" Then box.Items.AddRange(v.Split("|"c))
                box.Text = t
                Showing = False
            End Set
        End Property
        Protected Overrides Sub WriteBack()
            Store(Value)
        End Sub
    End Class

    Public Class CheckBox
        Inherits Control
        Public Sub New()
            Me.New(New SWF.CheckBox With {.AutoSize = True})
        End Sub
        Protected Sub New(box As SWF.ButtonBase)
            Base = box
            Dim changed As EventHandler =
                Sub()
                    If Showing Then Return
                    Store(Checked)
                    Fire("CheckedChanged")
                    Fire("ValueChanged")
                End Sub
            If TypeOf box Is SWF.CheckBox Then AddHandler CType(box, SWF.CheckBox).CheckedChanged, changed Else AddHandler CType(box, SWF.RadioButton).CheckedChanged, changed
        End Sub
        Public Property Checked As Boolean
            Get
                Return CType(Base, Object).Checked
            End Get
            Set(v As Boolean)
                CType(Base, Object).Checked = v
            End Set
        End Property
        Public Overrides Property Value As Object
            Get
                Return Checked
            End Get
            Set(v As Object)
                Checked = v IsNot Nothing AndAlso CBool(v)
            End Set
        End Property
        Protected Overrides Sub Show(value As Object)
            Checked = value IsNot Nothing AndAlso CBool(value)
        End Sub
    End Class

    Public Class RadioButton
        Inherits CheckBox
        Public Sub New()
            MyBase.New(New SWF.RadioButton With {.AutoSize = True, .AutoCheck = True})
        End Sub
    End Class

    Public Class DateTimePicker
        Inherits Control
        Public Sub New()
            Base = New SWF.DateTimePicker With {.ShowCheckBox = True, .Format = SWF.DateTimePickerFormat.Short, .Width = 160}
            AddHandler CType(Base, SWF.DateTimePicker).ValueChanged,
                Sub()
                    If Showing Then Return
                    Store(Value)
                    Fire("ValueChanged")
                End Sub
        End Sub
        Public Overrides Property Value As Object
            Get
                Dim p = CType(Base, SWF.DateTimePicker)
                Return If(p.Checked, CObj(p.Value.Date), Nothing)
            End Get
            Set(v As Object)
                Show(v)
                Store(Value)
            End Set
        End Property
        Protected Overrides Sub Show(value As Object)
            Dim p = CType(Base, SWF.DateTimePicker)
            Dim d As Date
            If value IsNot Nothing AndAlso Date.TryParse(Convert.ToString(value), d) Then
                p.Value = d
                p.Checked = True
            Else
                p.Checked = False
            End If
        End Sub
    End Class

    Public Class Label
        Inherits Control
        Public Sub New()
            Base = New SWF.Label With {.AutoSize = True}
        End Sub
    End Class

    Public Class Button
        Inherits Control
        Public Sub New()
            Base = New SWF.Button With {.AutoSize = True}
        End Sub
    End Class

    ' A grid on a form: the Table named <form>_<control>, or with Shows="表" the Table 表 itself
    ' (choosing a row in it moves that Table's Current). A form is built anew for each opening
    ' after a close, and so is its grid: a grid of the form's own view shows that view afresh.
    Public Class TableControl
        Inherits Control
        Public ReadOnly Property Table As Table
        Friend Sub New(table As Table)
            Me.Table = table
            If table.Name <> table.DataTable.Name Then table.Afresh()
            Dim grid As New SWF.DataGridView With {.Width = 760, .Height = 300, .ReadOnly = True, .AllowUserToAddRows = False,
                .SelectionMode = SWF.DataGridViewSelectionMode.FullRowSelect, .DataSource = table.Binding}
            Base = grid
            table.Grid = grid
            ' The first column ticks rows (Row.Checked, GetCheckedRows).
            Dim tick As New SWF.DataGridViewCheckBoxColumn With {.HeaderText = "选", .Width = 30}
            grid.Columns.Add(tick)
            AddHandler grid.CellContentClick,
                Sub(s, e)
                    If e.ColumnIndex <> tick.Index OrElse e.RowIndex < 0 Then Return
                    Dim r = table.Rows(e.RowIndex)
                    r.Checked = Not r.Checked
                    grid.InvalidateCell(e.ColumnIndex, e.RowIndex)
                End Sub
            AddHandler grid.CellDoubleClick, Sub() Host.Raise(table.Part, "DoubleClick", New RowColEventArgs(table, table.Current))
            ' The grid draws a tick from the cell's value, which it asks for.
            AddHandler grid.CellValueNeeded, Sub(s, e) If e.ColumnIndex = tick.Index AndAlso e.RowIndex < table.View.Count Then e.Value = table.Rows(e.RowIndex).Checked
            AddHandler grid.CellFormatting, Sub(s, e) Host.DrawCell(table, e)
            AddHandler grid.DataBindingComplete, Sub() Host.HideOwnColumns(grid)
        End Sub
    End Class
End Namespace
