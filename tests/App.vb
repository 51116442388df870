' Drives the program as a user does: starts it on a fresh copy of Project/, types into its
' controls, clicks, answers its message boxes and dialogs, and reads what it shows.
Imports System.Collections.Concurrent
Imports System.Reflection
Imports System.Threading
Imports SWF = System.Windows.Forms

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

Public Module App
    Private ReadOnly Work As New BlockingCollection(Of Action)
    Private Ui As Thread
    ' Texts of the message boxes shown, in order, and the answers to give (OK, else No).
    Public ReadOnly Property Messages As New List(Of String)
    Public ReadOnly Property Answers As New Queue(Of SWF.DialogResult)
    ' What to type into the next input box or file dialog (Nothing: cancel it).
    Public Property NextInput As String
    Private Ticker As SWF.Timer

    ' Runs a test's body on the one thread that owns the program's windows.
    Public Sub Run(body As Action)
        If Ui Is Nothing Then
            Ui = New Thread(Sub()
                                For Each a In Work.GetConsumingEnumerable()
                                    a()
                                Next
                            End Sub) With {.IsBackground = True}
            Ui.SetApartmentState(ApartmentState.STA)
            Ui.Start()
        End If
        Dim failure As Exception = Nothing
        Dim done As New ManualResetEventSlim()
        Work.Add(Sub()
                     Try
                         body()
                     Catch ex As Exception
                         failure = ex
                     Finally
                         done.Set()
                     End Try
                 End Sub)
        If Not done.Wait(TimeSpan.FromMinutes(3)) Then Throw New TimeoutException("the program did not answer")
        If failure IsNot Nothing Then Throw New Exception(failure.Message, failure)
    End Sub

    ' Starts the program on a fresh copy of Project/; each seed is {SQL, values...} run on its
    ' data first.
    Private Previous As String
    Public Function Start(ParamArray seed As Object()()) As String
        Dim folder = IO.Path.Combine(IO.Path.GetTempPath(), "slips-" & Guid.NewGuid().ToString("N"))
        Copy(IO.Path.Combine(Root(), "Project"), folder)
        Dim data = IO.Path.Combine(folder, "data", "data.mdb")
        IO.File.Delete(data)
        IO.File.Delete(IO.Path.Combine(folder, "ProjectConfig.txt"))
        Using db As New Mono.Data.Sqlite.SqliteConnection("Data Source=" & data)
            db.Open()
            Dim all = {New Object() {IO.File.ReadAllText(IO.Path.Combine(folder, "data", "schema.sql"))}}.Concat(seed)
            For Each s In all
                Using cmd As New Mono.Data.Sqlite.SqliteCommand(CStr(s(0)), db)
                    For Each v In s.Skip(1)
                        cmd.Parameters.Add(New Mono.Data.Sqlite.SqliteParameter With {.Value = v})
                    Next
                    cmd.ExecuteNonQuery()
                End Using
            Next
        End Using
        Messages.Clear()
        Answers.Clear()
        NextInput = Nothing
        If Ticker Is Nothing Then
            Ticker = New SWF.Timer With {.Interval = 40}
            AddHandler Ticker.Tick, AddressOf Answer
            Ticker.Start()
        End If
        Host.Start(folder)
        If Previous IsNot Nothing Then IO.Directory.Delete(Previous, True)
        Previous = folder
        Pump()
        Return folder & IO.Path.DirectorySeparatorChar
    End Function

    ' Sets a 系统设置 value before the start.
    Public Function Setting(name As String, value As String) As Object()
        Return {"update [系统设置] set 列值 = ? where 列名 = ?", value, name}
    End Function

    ' Rows many tests start from: our account 6222001 at 工行城中支行 of 工商银行 (江苏 南京), 工商银行 as
    ' 序号 3 of the bank list, customer 甲公司 (account 8888 at 建行城东支行, 浙江 杭州), purpose 货款.
    Public ReadOnly Account As Object() = {"insert into [开户行] (开户行名, 单位名称, 银行账号, 所属行, 省份, 城市) values (?,?,?,?,?,?)", "工行城中支行", "本公司", "6222001", "工商银行", "江苏", "南京"}
    Public ReadOnly Icbc As Object() = {"insert into [银行列表] (序号, 行名) values (?,?)", 3, "工商银行"}
    Public ReadOnly Customer As Object() = {"insert into [客户资料] (序号, 单位名称, 开户行名称, 银行账号, 省, 市) values (?,?,?,?,?,?)", 1, "甲公司", "建行城东支行", "8888", "浙江", "杭州"}
    Public ReadOnly Purpose As Object() = {"insert into [用途] (用途) values (?)", "货款"}

    ' Those four rows, then more.
    Public Function Basics(ParamArray more As Object()()) As Object()()
        Return {Account, Icbc, Customer, Purpose}.Concat(more).ToArray()
    End Function

    ' A layout: the row of 内码 source of a layout table copied as 内码 code, with columns set (name, value, ...).
    Public Function LayoutRow(table As String, source As String, code As String, ParamArray sets As Object()) As Object()
        Dim pairs = Enumerable.Range(0, sets.Length \ 2)
        Return New Object() {"create temp table c as select * from [" & table & "] where 内码 = ?; update c set _Identify = null, 内码 = ?" & String.Concat(pairs.Select(Function(i) ", " & sets(2 * i) & " = ?")) &
                             "; insert into [" & table & "] select * from c; drop table c", source, code}.Concat(pairs.Select(Function(i) sets(2 * i + 1))).ToArray()
    End Function

    ' The 编号 of today's slip n of a kind (z, d, j).
    Public Function Numbered(kind As String, n As Integer) As String
        Return kind & Date.Today.ToString("yyMMdd") & "-" & n.ToString("00")
    End Function

    Private Function Root() As String
        Dim d = AppDomain.CurrentDomain.BaseDirectory
        Do Until IO.File.Exists(IO.Path.Combine(d, "Project", "project.xml"))
            d = IO.Path.GetDirectoryName(d.TrimEnd(IO.Path.DirectorySeparatorChar))
        Loop
        Return d
    End Function

    Private Sub Copy(source As String, target As String)
        IO.Directory.CreateDirectory(target)
        For Each f In IO.Directory.GetFiles(source)
            IO.File.Copy(f, IO.Path.Combine(target, IO.Path.GetFileName(f)))
        Next
        For Each d In IO.Directory.GetDirectories(source)
            Copy(d, IO.Path.Combine(target, IO.Path.GetFileName(d)))
        Next
    End Sub

    ' Lets the program handle what is waiting (painting, timers).
    Public Sub Pump()
        For i = 1 To 5
            SWF.Application.DoEvents()
        Next
    End Sub

    ' The last message box's text ("" before any).
    Public Function Last() As String
        Return If(Messages.Count = 0, "", Messages(Messages.Count - 1))
    End Function

    ' The next message box is answered Yes.
    Public Sub Yes()
        Answers.Enqueue(SWF.DialogResult.Yes)
    End Sub

    ' Answers the message box, input box or file dialog in front.
    Private Sub Answer(sender As Object, e As EventArgs)
        For Each f As SWF.Form In SWF.Application.OpenForms.Cast(Of SWF.Form).ToList()
            Dim kind = f.GetType().Name
            If kind = "MessageBoxForm" Then
                Messages.Add(CStr(Field(f, "msgbox_text")))
                Dim buttons = CType(Field(f, "msgbox_buttons"), SWF.MessageBoxButtons)
                f.DialogResult = If(Answers.Count > 0, Answers.Dequeue(), If(buttons = SWF.MessageBoxButtons.YesNo OrElse buttons = SWF.MessageBoxButtons.YesNoCancel, SWF.DialogResult.No, SWF.DialogResult.OK))
            ElseIf f.Name = "InputValue" Then
                If NextInput IsNot Nothing Then f.Controls("Value").Text = NextInput
                f.DialogResult = If(NextInput Is Nothing, SWF.DialogResult.Cancel, SWF.DialogResult.OK)
            ElseIf kind = "DialogForm" Then
                Dim dialog = Field(f, "owner")
                If NextInput IsNot Nothing Then
                    GetType(SWF.FileDialog).GetField("fileNames", BindingFlags.NonPublic Or BindingFlags.Instance).SetValue(dialog, New String() {NextInput})
                    ' Closing the dialog's form would otherwise count as Cancel.
                    GetType(SWF.FileDialog).GetField("disable_form_closed_event", BindingFlags.NonPublic Or BindingFlags.Instance).SetValue(dialog, True)
                End If
                f.DialogResult = If(NextInput Is Nothing, SWF.DialogResult.Cancel, SWF.DialogResult.OK)
            End If
        Next
    End Sub

    Private Function Field(o As Object, name As String) As Object
        Dim t = o.GetType()
        Do
            Dim fi = t.GetField(name, BindingFlags.NonPublic Or BindingFlags.Public Or BindingFlags.Instance)
            If fi IsNot Nothing Then Return fi.GetValue(o)
            t = t.BaseType
        Loop
    End Function

    ' A control of a form, as the code sees it.
    Public Function Ctl(form As String, name As String) As WinForm.Control
        Return CType(Forms(form).Controls(name), WinForm.Control)
    End Function

    Public Sub Click(form As String, name As String)
        Dim c = Ctl(form, name).Base
        If TypeOf c Is SWF.Button OrElse TypeOf c Is SWF.RadioButton Then CType(c, Object).PerformClick() Else Raise(c, "OnClick")
        Pump()
    End Sub

    ' Types into a box and leaves it, as a user does.
    Public Sub Type(form As String, name As String, text As String)
        Dim c = Ctl(form, name)
        Raise(c.Base, "OnEnter")
        If TypeOf c.Base Is SWF.TextBox Then CType(c.Base, SWF.TextBox).Modified = True
        c.Base.Text = text
        If TypeOf c.Base Is SWF.TextBox Then CType(c.Base, SWF.TextBox).Modified = True
        Leave(c)
    End Sub

    ' Focus enters a control (its Enter event), as when a user clicks into it.
    Public Sub Enter(form As String, name As String)
        Raise(Ctl(form, name).Base, "OnEnter")
        Pump()
    End Sub

    Private Sub Leave(c As WinForm.Control)
        Dim args As New ComponentModel.CancelEventArgs()
        Raise(c.Base, "OnValidating", args)
        If Not args.Cancel Then Raise(c.Base, "OnValidated")
        Raise(c.Base, "OnLeave")
        Pump()
    End Sub

    ' Picks an item of a combo box's list.
    Public Sub Pick(form As String, name As String, item As String)
        Dim box = CType(Ctl(form, name).Base, SWF.ComboBox)
        Raise(box, "OnEnter")
        box.SelectedIndex = box.Items.IndexOf(item)
        Leave(Ctl(form, name))
    End Sub

    ' Focus enters a combo box, then an item of its list is picked.
    Public Sub Choose(form As String, name As String, item As String)
        Enter(form, name)
        Pick(form, name, item)
    End Sub

    ' The items a combo box offers ("a|b").
    Public Function Offered(form As String, name As String) As String
        Return CType(Ctl(form, name), Object).ComboList
    End Function

    Public Sub Check(form As String, name As String, value As Boolean)
        CType(Ctl(form, name), Object).Checked = value
        Pump()
    End Sub

    ' A key pressed on a form, or on one of its controls.
    Public Sub Key(form As String, keys As SWF.Keys, Optional name As String = Nothing)
        Raise(If(name Is Nothing, Forms(form).BaseForm, Ctl(form, name).Base), "OnKeyDown", New SWF.KeyEventArgs(keys))
        Pump()
    End Sub

    ' Clicks row i of a form's grid with the mouse: in its tick box, or in its first shown column.
    Public Sub ClickRow(form As String, grid As String, i As Integer, Optional tick As Boolean = False)
        Dim g = CType(Ctl(form, grid).Base, SWF.DataGridView)
        Dim col = If(tick, 0, g.Columns.Cast(Of SWF.DataGridViewColumn).First(Function(c) c.Visible AndAlso c.Index > 0).Index)
        Dim cell = g.GetCellDisplayRectangle(col, i, False)
        Dim mouse As New SWF.MouseEventArgs(SWF.MouseButtons.Left, 1, cell.X + cell.Width \ 2, cell.Y + cell.Height \ 2, 0)
        For Each method In {"OnMouseDown", "OnMouseUp", "OnMouseClick"}
            Raise(g, method, mouse)
        Next
        Pump()
    End Sub

    Private Sub Raise(c As SWF.Control, method As String, Optional args As EventArgs = Nothing)
        GetType(SWF.Control).GetMethod(method, BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(c, {If(args, EventArgs.Empty)})
    End Sub

    ' Double-clicks row i of a form's grid, as a user picks it from the list.
    Public Sub DoubleClick(form As String, grid As String, i As Integer)
        Tables(form & "_" & grid).Position = i
        Dim g = CType(Ctl(form, grid).Base, SWF.DataGridView)
        GetType(SWF.DataGridView).GetMethod("OnCellDoubleClick", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(g, {New SWF.DataGridViewCellEventArgs(0, i)})
        Pump()
    End Sub

    ' What a control shows.
    Public Function Shown(form As String, name As String) As String
        Return Ctl(form, name).Base.Text
    End Function

    ' What the named boxes of a form show, joined with "|".
    Public Function Shows(form As String, ParamArray names() As String) As String
        Return String.Join("|", names.Select(Function(n) Shown(form, n)))
    End Function

    ' What the digit boxes of an amount show, from the top place the form has (亿 or 千万) to 分; the boxes
    ' are named 亿 … 元 … 分 or 金额_亿 … 金额_个 … 金额_分.
    Public Function Digits(form As String) As String
        Dim has = Forms(form).Controls.Select(Function(c) c.Name).ToList()
        Return Shows(form, {"亿", "千万", "百万", "十万", "万", "千", "百", "十", "元", "个", "角", "分"}.SelectMany(Function(p) {p, "金额_" & p}).Where(AddressOf has.Contains).ToArray())
    End Function

    ' A column of the rows a table shows, joined with ",".
    Public Function Listed(table As String, col As String) As String
        Return String.Join(",", Tables(table).Rows.Select(Function(r) CStr(r(col))))
    End Function

    ' The headers of an exported report (its row 3) under which the first row does not hold the value the first
    ' row of the grid has in the column of that name, joined with ",".
    Public Function Misplaced(file As String, grid As String) As String
        Dim sheet As NPOI.SS.UserModel.ISheet
        Using s = IO.File.OpenRead(file)
            sheet = New NPOI.HSSF.UserModel.HSSFWorkbook(s).GetSheetAt(0)
        End Using
        Dim r = Tables(grid).Rows(0), f As New NPOI.SS.UserModel.DataFormatter()
        Return String.Join(",", sheet.GetRow(2).Cells.Select(Function(h) h.StringCellValue).Where(Function(h, i) Not String.Equals(f.FormatCellValue(sheet.GetRow(3).GetCell(i)),
            If(TypeOf r(h) Is Date, CDate(r(h)).ToString("yyyy-MM-dd"), r(h) & ""), StringComparison.OrdinalIgnoreCase)))
    End Function

    ' Dark pixels of the last printed page (10 a millimetre) in a box at x, y, w wide, h high (millimetres): those
    ' whose red part is below the bound (200 counts the gray watermark too, 128 black only).
    Public Function Ink(x As Double, y As Double, Optional w As Double = 4, Optional h As Double = 4, Optional below As Integer = 200) As Integer
        Dim n = 0
        Using page As New Drawing.Bitmap(Foxtable.PrintDoc.LastFile)
            For i = CInt(x * 10) To CInt((x + w) * 10) - 1
                For j = CInt(y * 10) To CInt((y + h) * 10) - 1
                    If page.GetPixel(i, j).R < below Then n += 1
                Next
            Next
        End Using
        Return n
    End Function

    Public Function Sql(text As String, ParamArray values() As Object) As Object
        Dim cmd As New SQLCommand With {.ConnectionName = "data", .CommandText = text}
        For Each v In values
            cmd.Parameters.Add("?", v)
        Next
        Return If(text.TrimStart().StartsWith("select", StringComparison.OrdinalIgnoreCase), cmd.ExecuteScalar(), cmd.ExecuteNonQuery())
    End Function

    ' Columns of the row of a table where key = value, as saved.
    Public Function Db(table As String, key As String, value As Object, ParamArray cols() As String) As Object()
        Return cols.Select(Function(c) Sql("select " & c & " from {" & table & "} where " & key & " = ?", value)).ToArray()
    End Function

    Public Function Status(i As Integer) As String
        Return Host.MainWindow.Status.Controls(i - 1).Text
    End Function

    ' Clicks a ribbon button by its caption, reached through its tab (which a disabled menu does not open).
    Public Sub Ribbon(caption As String)
        For Each tabItem As SWF.ToolStripMenuItem In Host.MainWindow.Menu.Items
            For Each group As SWF.ToolStripMenuItem In tabItem.DropDownItems
                For Each b As SWF.ToolStripItem In group.DropDownItems
                    If b.Text = caption Then
                        If tabItem.Enabled Then b.PerformClick()
                        Pump()
                        Return
                    End If
                Next
            Next
        Next
        Throw New ArgumentException("no ribbon button " & caption)
    End Sub
End Module
