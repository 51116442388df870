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
        Pump()
        Return folder & IO.Path.DirectorySeparatorChar
    End Function

    ' Sets a 系统设置 value before the start.
    Public Function Setting(name As String, value As String) As Object()
        Return {"update [系统设置] set 列值 = ? where 列名 = ?", value, name}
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
                    dialog.GetType().GetField("fileNames", BindingFlags.NonPublic Or BindingFlags.Instance Or BindingFlags.FlattenHierarchy).SetValue(dialog, New String() {NextInput})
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
        If TypeOf c Is SWF.ButtonBase Then CType(c, Object).PerformClick() Else Raise(c, "OnClick")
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

    Public Sub Check(form As String, name As String, value As Boolean)
        CType(Ctl(form, name), Object).Checked = value
        Pump()
    End Sub

    Public Sub Key(form As String, keys As SWF.Keys)
        Raise(Forms(form).BaseForm, "OnKeyDown", New SWF.KeyEventArgs(keys))
        Pump()
    End Sub

    Private Sub Raise(c As SWF.Control, method As String, Optional args As EventArgs = Nothing)
        GetType(SWF.Control).GetMethod(method, BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(c, {If(args, EventArgs.Empty)})
    End Sub

    ' What a control shows.
    Public Function Shown(form As String, name As String) As String
        Return Ctl(form, name).Base.Text
    End Function

    Public Function Sql(text As String, ParamArray values() As Object) As Object
        Dim cmd As New SQLCommand With {.ConnectionName = "data", .CommandText = text}
        For Each v In values
            cmd.Parameters.Add("?", v)
        Next
        Return If(text.TrimStart().StartsWith("select", StringComparison.OrdinalIgnoreCase), cmd.ExecuteScalar(), cmd.ExecuteNonQuery())
    End Function

    Public Function Status(i As Integer) As String
        Return Host.MainWindow.Status.Items(i - 1).Text
    End Function

    ' Clicks a ribbon button by its caption.
    Public Sub Ribbon(caption As String)
        For Each tabItem As SWF.ToolStripMenuItem In Host.MainWindow.Menu.Items
            For Each group As SWF.ToolStripMenuItem In tabItem.DropDownItems
                For Each b As SWF.ToolStripItem In group.DropDownItems
                    If b.Text = caption Then
                        b.PerformClick()
                        Pump()
                        Return
                    End If
                Next
            Next
        Next
        Throw New ArgumentException("no ribbon button " & caption)
    End Sub
End Module
