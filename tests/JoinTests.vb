' Every method of every part is called by the program: the project definition joins it.
Imports System.Reflection
Imports System.Xml.Linq

''' <summary>
''' Checks that every method of every part is reached by the program. A method is a handler when
''' exactly eight characters follow its last underscore; a handler counts as joined when that suffix
''' is the Id of a form, a control or a ribbon button. Any other method counts when it is a table or
''' data-table event of a bound part, one of three startup names, or a registered function. The one
''' allowed miss is the listed DataFormat handler.
''' </summary>
Public Class JoinTests
    <Fact>
    Public Sub EveryMethodOfEveryPartIsJoined()
        Run(Sub()
                Dim folder = Start()
                Dim ids As New HashSet(Of String)
                For Each f In Forms
                    ids.Add(f.Def.@Id)
                    For Each c In f.Def.Elements("Control")
                        ids.Add(c.@Id)
                    Next
                Next
                For Each b In XElement.Load(folder & "ribbon.xml").Elements("Button")
                    ids.Add(b.@Id)
                Next
                Dim joined As New HashSet(Of String) From {"021_My.BeforeConnectOuterDataSource", "021_My.AfterOpenProject", "021_My.LoadUserSetting"}
                For Each t In Tables
                    ' A part bound to a table gets its four table events counted as joined, named
                    ' part.event.
                    If t.Part IsNot Nothing Then joined.UnionWith({"PositionChanged", "CurrentChanged", "DoubleClick", "DrawCell"}.Select(Function(m) t.Part.Name & "." & m))
                Next
                For Each t In DataTables
                    If t.Part IsNot Nothing Then joined.UnionWith({"DataRowAdding", "DataRowAdded", "DataColChanged", "AfterLoad"}.Select(Function(m) t.Part.Name & "." & m))
                Next
                For Each fn In Functions.Items.Values
                    ' A function's key is its assembly file name without extension, a dot and the
                    ' function's name.
                    joined.Add(IO.Path.GetFileNameWithoutExtension(fn.DeclaringType.Assembly.Location) & "." & fn.Name)
                Next
                Dim missing As New List(Of String)
                For Each p In Host.Parts.Values
                    For Each m In p.Code.GetMethods(BindingFlags.DeclaredOnly Or BindingFlags.Static Or BindingFlags.Public Or BindingFlags.NonPublic)
                        Dim i = m.Name.LastIndexOf("_"c)
                        ' Length minus i is 9 when eight characters follow the underscore, e.g.
                        ' DataFormat_7144fa72.
                        Dim isHandler = i > 0 AndAlso m.Name.Length - i = 9
                        If Not If(isHandler, ids.Contains(m.Name.Substring(i + 1)), joined.Contains(p.Name & "." & m.Name)) Then missing.Add(p.Name & "." & m.Name)
                    Next
                Next
                ' DataFormat_7144fa72 (place 2) is the one handler of a form that is not in the project.
                Assert.True(missing.SequenceEqual({"001_part.DataFormat_7144fa72"}), "not joined: " & String.Join(", ", missing))
            End Sub)
    End Sub
End Class
