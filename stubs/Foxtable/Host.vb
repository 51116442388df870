' Stand-in for the host program: it opens a project folder, loads the parts (the project's event
' code, one assembly each), connects the data source, loads the tables, shows the main window and
' calls the parts' code when something happens. Started as: Foxtable.exe <project folder>
Imports System.Collections.Generic
Imports System.Reflection
Imports System.Xml.Linq
Imports Mono.Data.Sqlite
Imports SWF = System.Windows.Forms

Namespace Foxtable

    Public Class BeforeConnectOuterDataSourceEventArgs
        Inherits EventArgs
        Public Property Name As String
        Public Property ProjectPath As String
        Public Property ConnectionString As String
    End Class

    ' One part: the Module UserCode of one assembly.
    Friend Class Part
        Friend ReadOnly Name As String
        Friend ReadOnly Code As Type
        Friend Sub New(name As String, code As Type)
            Me.Name = name
            Me.Code = code
        End Sub
        Friend Function Method(name As String) As MethodInfo
            Return Code.GetMethod(name, BindingFlags.Public Or BindingFlags.NonPublic Or BindingFlags.Static Or BindingFlags.IgnoreCase)
        End Function
    End Class

    Public Class MainWindow
        Inherits SWF.Form
        Friend ReadOnly Menu As New SWF.MenuStrip()
        ''' <summary>
        ''' The grid here is read-only and cannot add rows; in Foxtable the main table's grid can be
        ''' edited by default.
        ''' </summary>
        Friend ReadOnly Grid As New SWF.DataGridView With {.Dock = SWF.DockStyle.Fill, .ReadOnly = True, .AllowUserToAddRows = False}
        ' The status bar: Message1..3, one line each.
        Friend ReadOnly Status As New SWF.FlowLayoutPanel With {.Dock = SWF.DockStyle.Bottom, .FlowDirection = SWF.FlowDirection.TopDown, .AutoSize = True}
        Public Sub New()
            Text = "票据打印"
            Width = 1000
            Height = 700
            For i = 1 To 3
                Status.Controls.Add(New SWF.Label With {.Name = "Message" & i, .AutoSize = True})
            Next
            Controls.Add(Grid)
            Controls.Add(Menu)
            Controls.Add(Status)
            MainMenuStrip = Menu
            AddHandler Grid.DataBindingComplete, Sub() HideOwnColumns(Grid)
        End Sub
    End Class

    Public Module Host
        Friend Connection As SqliteConnection
        Friend ReadOnly Parts As New Dictionary(Of String, Part)(StringComparer.OrdinalIgnoreCase)
        Private ReadOnly Handlers As New Dictionary(Of String, MethodInfo)(StringComparer.OrdinalIgnoreCase)
        Public Property MainWindow As MainWindow
        Public Property Exited As Boolean
        Private Stamp As Long

        Friend Function NextStamp() As Long
            Stamp += 1
            Return Stamp
        End Function

        <STAThread>
        Public Sub Main(args As String())
            SWF.Application.EnableVisualStyles()
            Start(If(args.Length > 0, args(0), "Project"))
            If Not Exited Then SWF.Application.Run(MainWindow)
        End Sub

        ' Opens the project folder: what Main does before the message loop.
        Public Sub Start(folder As String)
            Dim path = IO.Path.GetFullPath(folder)
            If Not path.EndsWith(IO.Path.DirectorySeparatorChar) Then path &= IO.Path.DirectorySeparatorChar
            If MainWindow IsNot Nothing AndAlso Not Exited Then [Exit]()
            Exited = False
            Parts.Clear()
            Handlers.Clear()
            GlobalProperties.Reset()
            ProjectPath = path
            Dim project = XElement.Load(IO.Path.Combine(path, "project.xml"))
            LoadParts()
            Dim connect As New BeforeConnectOuterDataSourceEventArgs With {.Name = "data", .ProjectPath = path}
            Raise(Parts("021_My"), "BeforeConnectOuterDataSource", connect)
            OpenData(connect.ConnectionString)

            For Each v In project.Elements("Var")
                Vars(v.@Name) = If(v.@Type = "Boolean", CBool(v.@Value), If(v.@Type = "Integer", CObj(CInt(v.@Value)), v.@Value))
            Next
            For Each f In project.Elements("Function")
                Functions.Items(f.@Name) = Parts(f.@Part).Method(f.@Method)
            Next
            For Each t In project.Elements("Table")
                Dim part = If(t.@Part Is Nothing, Nothing, Parts(t.@Part))
                Dim dt As New DataTable(t.@Name, part)
                DataTables.Add(dt)
                Tables.Add(New Table(t.@Name, dt, part))
            Next
            For Each file In IO.Directory.GetFiles(IO.Path.Combine(path, "forms"), "*.xml")
                Dim def = XElement.Load(file)
                Forms.Add(New WinForm.Form(def))
                For Each c In def.Elements("Control")
                    If c.@Kind = "Table" AndAlso c.@Shows Is Nothing Then
                        Dim part = If(c.@Part Is Nothing, Nothing, Parts(c.@Part))
                        Tables.Add(New Table(def.@Name & "_" & c.@Name, DataTables(c.@Table), part))
                    End If
                Next
            Next
            For Each dt In DataTables
                dt.Load()
            Next

            MainWindow = New MainWindow()
            BuildRibbon(XElement.Load(IO.Path.Combine(path, "ribbon.xml")))
            AddHandler MainWindow.FormClosed, Sub() Exited = True
            MainWindow.Show()
            Raise(Parts("021_My"), "AfterOpenProject")
            Raise(Parts("021_My"), "LoadUserSetting")
        End Sub

        ' Every part's assembly beside this program: NNN_name.dll.
        Private Sub LoadParts()
            Dim dir = IO.Path.GetDirectoryName(New Uri(GetType(Host).Assembly.CodeBase).LocalPath)
            For Each file In IO.Directory.GetFiles(dir, "0*.dll")
                Dim asm = Assembly.LoadFrom(file)
                Dim code = asm.GetType("UserCode")
                Dim part As New Part(IO.Path.GetFileNameWithoutExtension(file), code)
                Parts(part.Name) = part
                For Each m In code.GetMethods(BindingFlags.Public Or BindingFlags.NonPublic Or BindingFlags.Static)
                    Dim i = m.Name.LastIndexOf("_"c)
                    If i > 0 AndAlso m.Name.Length - i = 9 Then Handlers(m.Name) = m
                Next
            Next
        End Sub

        ' The Access-style connection string names the file; SQLite opens it.
        Private Sub OpenData(connectionString As String)
            Dim source = ""
            For Each item In connectionString.Split(";"c)
                Dim kv = item.Split({"="c}, 2)
                If kv(0).Trim().Equals("Data Source", StringComparison.OrdinalIgnoreCase) Then source = kv(1).Trim()
            Next
            source = LocalPath(source)
            Dim create = Not IO.File.Exists(source)
            Connection = New SqliteConnection("Data Source=" & source)
            Connection.Open()
            If create Then
                Dim schema = IO.File.ReadAllText(IO.Path.Combine(ProjectPath, "data", "schema.sql"))
                Using cmd As New SqliteCommand(schema, Connection)
                    cmd.ExecuteNonQuery()
                End Using
            End If
        End Sub

        ' The code writes Windows paths ("data\data.mdb"); the separators become this system's.
        Friend Function LocalPath(path As String) As String
            Return path.Replace("\"c, IO.Path.DirectorySeparatorChar)
        End Function

        Private Sub BuildRibbon(ribbon As XElement)
            For Each b In ribbon.Elements("Button")
                Dim tabItem = FindOrAdd(MainWindow.Menu.Items, b.@Tab)
                Dim groupItem = FindOrAdd(tabItem.DropDownItems, b.@Group)
                Dim item As New SWF.ToolStripMenuItem(b.@Text) With {.Name = b.@Name}
                groupItem.DropDownItems.Add(item)
                Dim handler As MethodInfo = Nothing
                If b.@Id IsNot Nothing AndAlso Handlers.TryGetValue("Click_" & b.@Id, handler) Then
                    AddHandler item.Click, Sub() Invoke(handler, New RibbonButtonEventArgs())
                End If
                If Not RibbonTabs.Items.ContainsKey(b.@Tab) Then RibbonTabs.Items(b.@Tab) = New Dictionary(Of String, Dictionary(Of String, RibbonButton))(StringComparer.OrdinalIgnoreCase)
                If Not RibbonTabs(b.@Tab).ContainsKey(b.@Group) Then RibbonTabs(b.@Tab)(b.@Group) = New Dictionary(Of String, RibbonButton)(StringComparer.OrdinalIgnoreCase)
                RibbonTabs(b.@Tab)(b.@Group)(b.@Name) = New RibbonButton(item)
            Next
        End Sub

        Private Function FindOrAdd(items As SWF.ToolStripItemCollection, text As String) As SWF.ToolStripMenuItem
            For Each i As SWF.ToolStripItem In items
                If i.Text = text Then Return CType(i, SWF.ToolStripMenuItem)
            Next
            Dim n As New SWF.ToolStripMenuItem(text)
            items.Add(n)
            Return n
        End Function

        Friend Sub ShowMainTable(t As Table)
            If MainWindow IsNot Nothing Then
                MainWindow.Grid.DataSource = t.Binding
                t.Grid = MainWindow.Grid
            End If
        End Sub

        ' A grid shows the columns of its table but the host's own (_Identify).
        Friend Sub HideOwnColumns(grid As SWF.DataGridView)
            For Each c As SWF.DataGridViewColumn In grid.Columns
                If c.Name.StartsWith("_") Then c.Visible = False
            Next
        End Sub

        ' Calls a part's handler for an event of one of its tables, when it has one.
        Friend Sub Raise(part As Part, eventName As String, ParamArray args() As Object)
            If part Is Nothing Then Return
            Dim m = part.Method(eventName)
            If m IsNot Nothing Then Invoke(m, args)
        End Sub

        ' Calls the handler <event>_<id> of a form or control, when there is one.
        Friend Sub Fire(id As String, eventName As String, args As Object)
            Dim m As MethodInfo = Nothing
            If id IsNot Nothing AndAlso Handlers.TryGetValue(eventName & "_" & id, m) Then Invoke(m, args)
        End Sub

        Private Sub Invoke(m As MethodInfo, ParamArray args() As Object)
            Try
                m.Invoke(Nothing, If(m.GetParameters().Length = 0, Nothing, args))
            Catch ex As TargetInvocationException
                Dim inner = ex.InnerException
                Console.Error.WriteLine(m.Name & ": " & inner.ToString())
                SWF.MessageBox.Show(inner.Message, m.Name & " 出错", SWF.MessageBoxButtons.OK, SWF.MessageBoxIcon.Error)
            End Try
        End Sub

        ' Bound controls of open forms whose table is one of these show its current row again.
        Friend Sub RefreshBound(shows As Func(Of Table, Boolean))
            For Each f In Forms
                If Not f.Opened Then Continue For
                For Each c In f.Controls
                    If c.BoundTable IsNot Nothing AndAlso shows(c.BoundTable) Then c.Refresh()
                Next
            Next
        End Sub

        Friend Sub DrawCell(t As Table, e As SWF.DataGridViewCellFormattingEventArgs)
            Dim m = If(t.Part Is Nothing, Nothing, t.Part.Method("DrawCell"))
            If m Is Nothing OrElse e.RowIndex < 0 OrElse e.RowIndex >= t.View.Count Then Return
            Dim args As New DrawCellEventArgs(t, New Row(t, t.View(e.RowIndex).Row))
            Invoke(m, args)
            If args.Style = "完成" Then e.CellStyle.BackColor = Drawing.Color.LightGray
        End Sub

        Friend Sub [Exit]()
            Exited = True
            For Each f In Forms
                If f.Opened Then f.BaseForm.Dispose()
            Next
            MainWindow.Dispose()
            Connection.Close()
        End Sub
    End Module
End Namespace
