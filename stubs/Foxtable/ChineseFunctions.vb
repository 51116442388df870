' Stand-in for the host program: ChineseFunctions, written from how the project's code calls it.
' Amounts in the boxes of a bank slip (GetDigit), amounts in capital words (CUMoney), numbers and
' dates in capital numerals (CCNumber, CCDate).
Imports System.Globalization

Namespace Foxtable

    Public Module ChineseFunctions

        Private Const CapitalDigits As String = "零壹贰叁肆伍陆柒捌玖"
        Private ReadOnly GroupUnits() As String = {"仟", "佰", "拾", ""}

        ''' <summary>
        ''' The digit of an amount at a place: 8 is 亿 ... 0 is 个, -1 is 角, -2 is 分.
        ''' The prefix (e.g. "￥") stands in the place just above the highest digit; places above
        ''' that are empty, places below it show their digit (0 included).
        ''' Example 1234.5: place 3 "1", 4 "￥", 5 "", -1 "5", -2 "0". With no place (a total box),
        ''' the whole amount after the prefix: "￥1234.50".
        ''' </summary>
        Public Function GetDigit(ByVal value As Object, Optional ByVal place As Integer? = Nothing, Optional ByVal prefix As String = "") As String
            Dim amount As Decimal
            If Not TryGetAmount(value, amount) Then Return ""
            If place Is Nothing Then Return prefix & amount.ToString("0.00", CultureInfo.InvariantCulture)
            If place < -2 Then Return ""
            ' Whole fen, sign dropped: "123450" for 1234.5.
            Dim fen As Decimal = Math.Round(Math.Abs(amount) * 100D, 0, MidpointRounding.AwayFromZero)
            Dim digits As String = fen.ToString("000", CultureInfo.InvariantCulture)
            Dim highest As Integer = digits.Length - 3    ' place of the highest digit (0 when below 1 yuan)
            If place <= highest Then
                Return digits.Substring(highest - place.Value, 1)
            ElseIf place = highest + 1 Then
                Return If(prefix, "")
            Else
                Return ""
            End If
        End Function

        ''' <summary>
        ''' The amount in capital money words, e.g. 1234.5 -> 壹仟贰佰叁拾肆元伍角整, 1000.05 -> 壹仟元零伍分,
        ''' 0 -> 零元整. Empty values give "".
        ''' </summary>
        Public Function CUMoney(ByVal value As Object) As String
            Dim amount As Decimal
            If Not TryGetAmount(value, amount) Then Return ""
            Dim negative As Boolean = amount < 0D
            Dim fen As Decimal = Math.Round(Math.Abs(amount) * 100D, 0, MidpointRounding.AwayFromZero)
            Dim yuan As Decimal = Decimal.Truncate(fen / 100D)
            Dim jiaoDigit As Integer = CInt(Decimal.Truncate(fen / 10D) Mod 10D)
            Dim fenDigit As Integer = CInt(fen Mod 10D)

            If yuan = 0D AndAlso jiaoDigit = 0 AndAlso fenDigit = 0 Then Return "零元整"

            Dim s As String = ""
            If yuan > 0D Then s = IntegerWords(yuan) & "元"
            If jiaoDigit = 0 AndAlso fenDigit = 0 Then
                s &= "整"
            Else
                If jiaoDigit > 0 Then
                    s &= CapitalDigits(jiaoDigit) & "角"
                ElseIf yuan > 0D Then
                    s &= "零"
                End If
                If fenDigit > 0 Then
                    s &= CapitalDigits(fenDigit) & "分"
                Else
                    s &= "整"
                End If
            End If
            If negative Then s = "负" & s
            Return s
        End Function

        ''' <summary>
        ''' A whole number in capital numerals, as used for the month and day of a slip:
        ''' 3 -> 叁, 10 -> 壹拾, 12 -> 壹拾贰, 20 -> 贰拾, 25 -> 贰拾伍. Empty values give "".
        ''' </summary>
        Public Function CCNumber(ByVal value As Object) As String
            Dim number As Decimal
            If Not TryGetAmount(value, number) Then Return ""
            Dim whole As Decimal = Decimal.Truncate(Math.Abs(number))
            Dim s As String = If(whole = 0D, "零", IntegerWords(whole))
            If number <= -1D Then s = "负" & s
            Return s
        End Function

        ''' <summary>
        ''' A date in capital numerals: 2024-03-05 -> 贰零贰肆年叁月伍日. The first four characters are
        ''' the year, digit by digit. Empty values give "".
        ''' </summary>
        Public Function CCDate(ByVal value As Object) As String
            If IsBlank(value) Then Return ""
            Dim d As Date
            If TypeOf value Is Date Then
                d = DirectCast(value, Date)
            ElseIf Not Date.TryParse(Convert.ToString(value, CultureInfo.CurrentCulture), d) Then
                Return ""
            End If
            Dim year As String = ""
            For Each c As Char In d.Year.ToString("0000", CultureInfo.InvariantCulture)
                year &= CapitalDigits(AscW(c) - AscW("0"c))
            Next
            Return year & "年" & IntegerWords(d.Month) & "月" & IntegerWords(d.Day) & "日"
        End Function

        ' --- helpers ---

        Private Function IsBlank(ByVal value As Object) As Boolean
            Return value Is Nothing OrElse TypeOf value Is DBNull OrElse
                (TypeOf value Is String AndAlso DirectCast(value, String).Trim() = "")
        End Function

        ' Reads a number from a value of any kind (numbers, numeric text); False when empty or not a number.
        Private Function TryGetAmount(ByVal value As Object, ByRef amount As Decimal) As Boolean
            If IsBlank(value) Then Return False
            If TypeOf value Is String OrElse TypeOf value Is Char Then
                Dim text As String = Convert.ToString(value, CultureInfo.InvariantCulture).Trim().Replace("￥", "").Replace("¥", "")
                Const styles As NumberStyles = NumberStyles.Number Or NumberStyles.AllowCurrencySymbol
                Return Decimal.TryParse(text, styles, CultureInfo.CurrentCulture, amount) OrElse
                       Decimal.TryParse(text, styles, CultureInfo.InvariantCulture, amount)
            End If
            Try
                amount = Convert.ToDecimal(value, CultureInfo.InvariantCulture)
                Return True
            Catch ex As Exception When TypeOf ex Is InvalidCastException OrElse TypeOf ex Is FormatException OrElse TypeOf ex Is OverflowException
                Return False
            End Try
        End Function

        ' A positive whole number in capital words: zeros inside collapse to one 零, a group's
        ' trailing zeros are not written (10001000 -> 壹仟万壹仟, 1000100 -> 壹佰万零壹佰).
        Private Function IntegerWords(ByVal n As Decimal) As String
            Const Yi As Decimal = 100000000D
            Const Wan As Decimal = 10000D
            If n >= Yi Then
                Dim rest As Decimal = n Mod Yi
                Dim s As String = IntegerWords(Decimal.Truncate(n / Yi)) & "亿"
                If rest > 0D Then s &= If(rest < 10000000D, "零", "") & IntegerWords(rest)
                Return s
            ElseIf n >= Wan Then
                Dim rest As Decimal = n Mod Wan
                Dim s As String = GroupWords(CInt(Decimal.Truncate(n / Wan))) & "万"
                If rest > 0D Then s &= If(rest < 1000D, "零", "") & GroupWords(CInt(rest))
                Return s
            Else
                Return GroupWords(CInt(n))
            End If
        End Function

        ' 1 to 9999 in capital words, 壹拾 kept for the tens (10 -> 壹拾).
        Private Function GroupWords(ByVal n As Integer) As String
            Dim digits As String = n.ToString("0000", CultureInfo.InvariantCulture)
            Dim s As String = ""
            Dim zeroPending As Boolean = False
            For i As Integer = 0 To 3
                Dim d As Integer = AscW(digits(i)) - AscW("0"c)
                If d = 0 Then
                    zeroPending = (s <> "")
                Else
                    If zeroPending Then s &= "零"
                    zeroPending = False
                    s &= CapitalDigits(d) & GroupUnits(i)
                End If
            Next
            Return s
        End Function

    End Module

End Namespace
