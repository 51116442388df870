' Stand-in for the host program: EncryptFunction.
' The licence check stays in force: DecryptText is the licence side and always refuses. It
' returns String.Empty, never this computer's id, so no registration code ever matches; no key
' exists and none is made.
' MD5Encrypt is a real MD5 of the text (UTF-8), given as lower-case hex; the code only compares it
' with what this same function stored before.
Imports System.Security.Cryptography
Imports System.Text

Namespace Foxtable

    Public Module EncryptFunction

        ''' <summary>MD5 of the text (UTF-8) as 32 lower-case hex digits. Nothing/DBNull count as "".</summary>
        Public Function MD5Encrypt(ByVal value As Object) As String
            Dim text As String = If(value Is Nothing OrElse TypeOf value Is DBNull, "", Convert.ToString(value))
            Using hasher As MD5 = MD5.Create()
                Dim hash() As Byte = hasher.ComputeHash(Encoding.UTF8.GetBytes(text))
                Dim sb As New StringBuilder(hash.Length * 2)
                For Each b As Byte In hash
                    sb.Append(b.ToString("x2"))
                Next
                Return sb.ToString()
            End Using
        End Function

        ''' <summary>The licence side: always refuses (String.Empty), whatever it is given.</summary>
        Public Function DecryptText(ByVal text As String, ByVal key As String, ByVal salt As String) As String
            Return String.Empty
        End Function

    End Module

End Namespace
