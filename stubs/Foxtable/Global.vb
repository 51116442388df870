' Stand-in for the host program: what it offers the project's code everywhere (tables, forms,
' variables, the project's folder and config, the status bar, commands). Only the members that the
' project's code calls.
Imports System.Collections.Generic
Imports SWF = System.Windows.Forms

Namespace Foxtable

    Public Enum UserTypeEnum
        Developer = 0
        Administrator = 1
        User = 2
    End Enum

    Public Class UserInfo
        Public ReadOnly Property Name As String = Environment.UserName
        ''' <summary>
        ''' Always User in this stub, whatever account runs the program; in Foxtable the type comes
        ''' from the user who logged in to the project.
        ''' </summary>
        Public ReadOnly Property Type As UserTypeEnum = UserTypeEnum.User
    End Class

    Public Module GlobalProperties
        Public ReadOnly Property Tables As New TableCollection()
        Public ReadOnly Property DataTables As New Global.Foxtable.Collections.DataTables()
        Public ReadOnly Property Forms As New FormCollection()
        Public ReadOnly Property Vars As New VarCollection()
        Public ReadOnly Property Functions As New FunctionCollection()
        Public ReadOnly Property RibbonTabs As New RibbonTabCollection()
        Public ReadOnly Property User As New UserInfo()
        Public Property ProjectPath As String
        Public ReadOnly Property FileSys As New FileSystem()

        Private Main As Table

        ' A new project starts with nothing from the one before.
        Friend Sub Reset()
            _Tables = New TableCollection()
            _DataTables = New Global.Foxtable.Collections.DataTables()
            _Forms = New FormCollection()
            _Vars = New VarCollection()
            _Functions = New FunctionCollection()
            _RibbonTabs = New RibbonTabCollection()
            Main = Nothing
        End Sub
        Public Property MainTable As Table
            Get
                Return Main
            End Get
            Set(value As Table)
                Main = value
                Host.ShowMainTable(value)
            End Set
        End Property

        ' This computer's id, made from its name.
        Public ReadOnly Property ComputerId As String
            Get
                Return EncryptFunction.MD5Encrypt(Environment.MachineName).Substring(0, 16).ToUpper()
            End Get
        End Property

        ' The table of the form in front, else the main table.
        Public ReadOnly Property CurrentTable As Table
            Get
                Dim front As WinForm.Form = Nothing
                For Each f In Forms
                    If f.Opened AndAlso f.Table IsNot Nothing AndAlso (front Is Nothing OrElse f.LastOpened > front.LastOpened) Then front = f
                Next
                Return If(front Is Nothing, Main, front.Table)
            End Get
        End Property

        Public ReadOnly Property InstalledPrinters As List(Of String)
            Get
                Dim l As New List(Of String)
                Try
                    For Each p As String In Drawing.Printing.PrinterSettings.InstalledPrinters
                        l.Add(p)
                    Next
                Catch ex As Exception
                End Try
                Return l
            End Get
        End Property

        ' Asks the user for a text; False when cancelled.
        Public Function InputValue(ByRef value As String, title As String, prompt As String) As Boolean
            Using f As New SWF.Form With {.Text = title, .Name = "InputValue", .Width = 420, .Height = 200, .StartPosition = SWF.FormStartPosition.CenterScreen}
                Dim box As New SWF.TextBox With {.Name = "Value", .Text = value, .Left = 10, .Top = 70, .Width = 380}
                Dim ok As New SWF.Button With {.Text = "确定", .DialogResult = SWF.DialogResult.OK, .Left = 230, .Top = 110}
                Dim cancel As New SWF.Button With {.Text = "取消", .DialogResult = SWF.DialogResult.Cancel, .Left = 315, .Top = 110}
                f.Controls.AddRange({New SWF.Label With {.Text = prompt, .Left = 10, .Top = 10, .Width = 380, .Height = 55}, box, ok, cancel})
                f.AcceptButton = ok
                f.CancelButton = cancel
                If f.ShowDialog() <> SWF.DialogResult.OK Then Return False
                value = box.Text
                Return True
            End Using
        End Function
    End Module

    ' Named things, looked up case-insensitively.
    Public Class NamedCollection(Of T)
        Implements IEnumerable(Of T)
        Friend ReadOnly Items As New Dictionary(Of String, T)(StringComparer.OrdinalIgnoreCase)
        Default Public ReadOnly Property Item(name As String) As T
            Get
                Return Items(name)
            End Get
        End Property
        Public Function GetEnumerator() As IEnumerator(Of T) Implements IEnumerable(Of T).GetEnumerator
            Return Items.Values.GetEnumerator()
        End Function
        Private Function GetEnumerator1() As IEnumerator Implements IEnumerable.GetEnumerator
            Return GetEnumerator()
        End Function
    End Class

    Public Class TableCollection
        Inherits NamedCollection(Of Table)
        Friend Sub Add(t As Table)
            Items(t.Name) = t
        End Sub
    End Class

    Public Module SpecialFolder
        Public ReadOnly Property MyDocuments As String = Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments)
    End Module
End Namespace

' Its own namespace, so that the type DataTables (As DataTables) and the property
' GlobalProperties.DataTables (DataTables("x")) do not hide each other.
Namespace Foxtable.Collections
    Public Class DataTables
        Inherits NamedCollection(Of DataTable)
        Friend Sub Add(t As DataTable)
            Items(t.Name) = t
        End Sub
    End Class
End Namespace

Namespace Foxtable
    ' Global variables: Vars("x") and Vars.Var("x") alike.
    Public Class VarCollection
        Private ReadOnly Items As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)
        Default Public Property Var(name As String) As Object
            Get
                Dim v As Object = Nothing
                Items.TryGetValue(name, v)
                Return v
            End Get
            Set(value As Object)
                Items(name) = value
            End Set
        End Property
    End Class

    ' The project's global functions, each a method of a part.
    Public Class FunctionCollection
        Friend ReadOnly Items As New Dictionary(Of String, Reflection.MethodInfo)(StringComparer.OrdinalIgnoreCase)
        Public Function Execute(name As String, ParamArray args() As Object) As Object
            Return Items(name).Invoke(Nothing, New Object() {args})
        End Function
    End Class

    Public Class RibbonTabCollection
        Friend ReadOnly Items As New Dictionary(Of String, Dictionary(Of String, Dictionary(Of String, RibbonButton)))(StringComparer.OrdinalIgnoreCase)
        Default Public ReadOnly Property Item(tab As String) As Dictionary(Of String, Dictionary(Of String, RibbonButton))
            Get
                Return Items(tab)
            End Get
        End Property
    End Class

    Public Class RibbonButton
        Friend ReadOnly Item As SWF.ToolStripMenuItem
        Friend Sub New(item As SWF.ToolStripMenuItem)
            Me.Item = item
        End Sub
        Public Property Visible As Boolean
            Get
                Return Item.Available
            End Get
            Set(value As Boolean)
                Item.Available = value
            End Set
        End Property
    End Class

    Public Class RibbonButtonEventArgs
        Inherits EventArgs
    End Class

    Public Class StatusBar
        Private Function Part(i As Integer) As SWF.Control
            Return Host.MainWindow.Status.Controls(i)
        End Function
        Public Property Message1 As String
            Get
                Return Part(0).Text
            End Get
            Set(value As String)
                Part(0).Text = value
            End Set
        End Property
        Public Property Message2 As String
            Get
                Return Part(1).Text
            End Get
            Set(value As String)
                Part(1).Text = value
            End Set
        End Property
        Public Property Message3 As String
            Get
                Return Part(2).Text
            End Get
            Set(value As String)
                Part(2).Text = value
            End Set
        End Property
    End Class

    Public Module RibbonMenu
        Public ReadOnly Property StatusBar As New StatusBar()
    End Module

    ' The project's own settings, kept in ProjectConfig.txt in the project folder.
    Public Module ProjectConfig
        Private Function Path() As String
            Return IO.Path.Combine(ProjectPath, "ProjectConfig.txt")
        End Function
        Private Function Read() As Dictionary(Of String, String)
            Dim d As New Dictionary(Of String, String)
            If IO.File.Exists(Path()) Then
                For Each line In IO.File.ReadAllLines(Path())
                    Dim i = line.IndexOf("="c)
                    If i > 0 Then d(line.Substring(0, i)) = line.Substring(i + 1)
                Next
            End If
            Return d
        End Function
        Public Function GetConfigValue(key As String, defaultValue As Object) As Object
            Dim v As String = Nothing
            Return If(Read().TryGetValue(key, v), v, defaultValue)
        End Function
        Public Sub SaveConfigValue(key As String, value As Object)
            Dim d = Read()
            d(key) = Convert.ToString(value)
            Dim lines As New List(Of String)
            For Each kv In d
                lines.Add(kv.Key & "=" & kv.Value)
            Next
            IO.File.WriteAllLines(Path(), lines)
        End Sub
    End Module

    Public Class FileSystem
        Public Sub CopyFile(source As String, destination As String, Optional overwrite As Boolean = False)
            IO.File.Copy(source, destination, overwrite)
        End Sub
        Public Sub WriteAllText(path As String, text As String, Optional append As Boolean = False)
            If append Then IO.File.AppendAllText(path, text) Else IO.File.WriteAllText(path, text)
        End Sub
    End Class

    ' The output window: lines the code shows.
    Public Module Output
        Public ReadOnly Property Lines As New List(Of String)
        ''' <summary>
        ''' This stub adds the text to Lines and writes it to the console; Foxtable shows it in its
        ''' own output window instead.
        ''' </summary>
        Public Sub Show(text As String)
            Lines.Add(text)
            Console.WriteLine(text)
        End Sub
    End Module

    Public Module Syscmd
        Public ReadOnly Property Project As New ProjectCommands()
    End Module

    Public Class ProjectCommands
        Public Sub [Exit]()
            Host.Exit()
        End Sub
        ' The host's system menu: here its one command, leaving the program.
        Public Sub OpenSystemMenu()
            Dim menu As New SWF.ContextMenuStrip()
            menu.Items.Add("退出系统", Nothing, Sub() Host.Exit())
            menu.Show(Host.MainWindow, New Drawing.Point(0, 0))
        End Sub
    End Class

    ' Opens a file or web address with what the desktop has for it.
    Public Class Process
        Public Property File As String
        Public Shared ReadOnly Property Started As New List(Of String)
        Public Sub Start()
            Started.Add(File)
            Console.WriteLine("打开: " & File)
            Try
                System.Diagnostics.Process.Start(New System.Diagnostics.ProcessStartInfo(File.Trim()) With {.UseShellExecute = True})
            Catch ex As Exception
                Console.WriteLine(ex.Message)
            End Try
        End Sub
    End Class
End Namespace
