' Stand-in for the host program: its print objects, PrintDoc and C1.C1Preview.RenderText.
' The printer is a device that draws the page, in millimetres, with System.Drawing into a PNG file
' under <ProjectPath>Printed and says where (Console.Out and PrintDoc.LastFile).
Imports System.Collections.Generic
Imports System.Drawing
Imports System.Drawing.Drawing2D
Imports System.Drawing.Imaging
Imports System.Drawing.Text
Imports System.IO

Namespace Foxtable

    Public Class PrintDoc

        Private Const PixelsPerMm As Single = 10.0F
        Private Shared ReadOnly FileLock As New Object()
        Private Shared _counter As Integer
        Private Shared _lastFile As String

        ''' <summary>The printer the page is meant for; the device writes a file whatever it is.</summary>
        Public Property PrinterName As String

        ''' <summary>Kept as set; a PNG page has no paper to turn.</summary>
        Public Property AutoRotate As Boolean = True

        Public ReadOnly Property PageSetting As New PageSettings()
        Public ReadOnly Property Body As New BodyArea()

        ''' <summary>Full path of the last page file written by Print or Preview.</summary>
        Public Shared ReadOnly Property LastFile As String
            Get
                Return _lastFile
            End Get
        End Property

        Public Sub Print()
            Output()
        End Sub

        Public Sub Preview()
            Output()
        End Sub

        Private Sub Output()
            Dim pageW As Double = If(PageSetting.Width > 0, PageSetting.Width, 210.0)
            Dim pageH As Double = If(PageSetting.Height > 0, PageSetting.Height, 297.0)
            Dim bodyW As Double = pageW - PageSetting.LeftMargin - PageSetting.RightMargin
            Dim bodyH As Double = pageH - PageSetting.TopMargin - PageSetting.BottomMargin

            Dim file As String
            Using bmp As New Bitmap(CInt(Math.Ceiling(pageW * PixelsPerMm)), CInt(Math.Ceiling(pageH * PixelsPerMm)))
                Using g As Graphics = Graphics.FromImage(bmp)
                    g.Clear(Color.White)
                    g.TextRenderingHint = TextRenderingHint.AntiAlias
                    g.ScaleTransform(PixelsPerMm, PixelsPerMm)
                    g.TranslateTransform(CSng(PageSetting.LeftMargin), CSng(PageSetting.TopMargin))
                    For Each child As Global.C1.C1Preview.RenderText In Body.Children
                        child.Draw(g, bodyW, bodyH)
                    Next
                End Using
                file = NextFileName()
                bmp.Save(file, ImageFormat.Png)
            End Using
            _lastFile = file
            Console.Out.WriteLine("打印到: " & file)
        End Sub

        Private Shared Function NextFileName() As String
            Dim folder As String = Path.Combine(Foxtable.GlobalProperties.ProjectPath, "Printed")
            Directory.CreateDirectory(folder)
            SyncLock FileLock
                _counter += 1
                Return Path.Combine(folder, Date.Now.ToString("yyyyMMdd-HHmmss-fff") & "-" & _counter.ToString("000") & ".png")
            End SyncLock
        End Function

        ''' <summary>Page size and margins, in millimetres.</summary>
        Public Class PageSettings
            Public Property Width As Double
            Public Property Height As Double
            Public Property LeftMargin As Double
            Public Property RightMargin As Double
            Public Property TopMargin As Double
            Public Property BottomMargin As Double
        End Class

        ''' <summary>The page body (inside the margins) and what is placed on it.</summary>
        Public Class BodyArea
            Public ReadOnly Property Children As New List(Of Global.C1.C1Preview.RenderText)()
        End Class

    End Class

End Namespace

Namespace C1.C1Preview

    ''' <summary>A length in millimetres, or the expression "Parent.Width" / "Parent.Height".</summary>
    Public Structure Unit
        Private ReadOnly _value As Double
        Private ReadOnly _expression As String
        Private ReadOnly _set As Boolean

        Private Sub New(value As Double, expression As String)
            _value = value
            _expression = expression
            _set = True
        End Sub

        Public Shared Widening Operator CType(value As Double) As Unit
            Return New Unit(value, Nothing)
        End Operator

        Public Shared Widening Operator CType(expression As String) As Unit
            Return New Unit(0, expression)
        End Operator

        Friend ReadOnly Property IsSet As Boolean
            Get
                Return _set
            End Get
        End Property

        ''' <summary>The length in millimetres, with the parent's (the page body's) size.</summary>
        Friend Function Resolve(parentWidth As Double, parentHeight As Double) As Double
            If _expression Is Nothing Then Return _value
            Select Case _expression.Trim().ToLowerInvariant()
                Case "parent.width" : Return parentWidth
                Case "parent.height" : Return parentHeight
                Case Else : Return Microsoft.VisualBasic.Val(_expression)
            End Select
        End Function

        Public Overrides Function ToString() As String
            Return If(_expression, _value.ToString())
        End Function
    End Structure

    Public Class RenderText

        Private Const DefaultFontName As String = "宋体"
        Private Const DefaultFontSize As Single = 10.0F
        Private Const CjkFontName As String = "WenQuanYi Zen Hei"

        ''' <summary>What is printed; any value (numbers, dates; Nothing and DBNull print nothing).</summary>
        Public Property Text As Object
        Public Property X As Unit
        Public Property Y As Unit
        Public Property Width As Unit
        Public Property Height As Unit
        Public ReadOnly Property Style As New TextStyle()

        Public Class TextStyle
            Public Property Font As Font
            ''' <summary>Points; 0 keeps the size of Font (or the default).</summary>
            Public Property FontSize As Single
            ''' <summary>Degrees, counter-clockwise.</summary>
            Public Property TextAngle As Single
            Public Property TextColor As Color = Color.Black
        End Class

        Friend Sub Draw(g As Graphics, parentWidth As Double, parentHeight As Double)
            Dim s As String = If(Text Is Nothing OrElse TypeOf Text Is DBNull, "", Convert.ToString(Text))
            If s.Length = 0 Then Return
            Dim x0 As Single = CSng(X.Resolve(parentWidth, parentHeight))
            Dim y0 As Single = CSng(Y.Resolve(parentWidth, parentHeight))
            Dim size As Single = If(Style.FontSize > 0, Style.FontSize, If(Style.Font IsNot Nothing, Style.Font.SizeInPoints, DefaultFontSize))
            Dim requested As String = If(Style.Font IsNot Nothing, Style.Font.Name, DefaultFontName)
            Dim fs As FontStyle = If(Style.Font IsNot Nothing, Style.Font.Style, FontStyle.Regular)
            ' The page is drawn in millimetres: a point is 25.4 / 72 mm.
            Using f As New Font(PickFamily(requested), size * 25.4F / 72.0F, fs, GraphicsUnit.World),
                  brush As New SolidBrush(Style.TextColor)
                Dim measured As SizeF = g.MeasureString(s, f, PointF.Empty, StringFormat.GenericTypographic)
                Dim w As Single = If(Width.IsSet, CSng(Width.Resolve(parentWidth, parentHeight)), measured.Width)
                Dim h As Single = If(Height.IsSet, CSng(Height.Resolve(parentWidth, parentHeight)), measured.Height)
                If Style.TextAngle = 0 Then
                    Using fmt As New StringFormat(StringFormat.GenericTypographic)
                        If Width.IsSet OrElse Height.IsSet Then
                            ' A box wraps the text; a last line that does not fit whole is still drawn.
                            fmt.FormatFlags = fmt.FormatFlags And Not StringFormatFlags.LineLimit
                            g.DrawString(s, f, brush, New RectangleF(x0, y0, w, h), fmt)
                        Else
                            g.DrawString(s, f, brush, x0, y0, fmt)
                        End If
                    End Using
                Else
                    ' Turned text is laid out on one line around the middle of its box.
                    Dim state As GraphicsState = g.Save()
                    g.TranslateTransform(x0 + w / 2, y0 + h / 2)
                    g.RotateTransform(-Style.TextAngle)
                    g.DrawString(s, f, brush, -measured.Width / 2, -measured.Height / 2, StringFormat.GenericTypographic)
                    g.Restore(state)
                End If
            End Using
        End Sub

        Private Shared ReadOnly Families As New Dictionary(Of String, FontFamily)(StringComparer.OrdinalIgnoreCase)

        ' The CJK font first, so Chinese text is readable; else the font asked for; else the default.
        Private Shared Function PickFamily(requested As String) As FontFamily
            SyncLock Families
                For Each name As String In {CjkFontName, requested}
                    Dim fam As FontFamily = Nothing
                    If Families.TryGetValue(name, fam) Then
                        If fam IsNot Nothing Then Return fam
                        Continue For
                    End If
                    Try
                        fam = New FontFamily(name)
                    Catch ex As ArgumentException
                        fam = Nothing
                    End Try
                    Families(name) = fam
                    If fam IsNot Nothing Then Return fam
                Next
                Return FontFamily.GenericSansSerif
            End SyncLock
        End Function

    End Class

End Namespace
