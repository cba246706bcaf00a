Imports System.Text

Namespace Quasavel.Web
    Public NotInheritable Class HttpUtility2
        Private Sub New()
        End Sub

        ''' <summary>
        ''' Percent-encodes, as UTF-8, every character a URL path may not hold as is; letters,
        ''' digits, "-._~", the sub-delimiters and ":@/" stay. A whole URL without query keeps its
        ''' scheme and host: "https://h/a b/名" gives "https://h/a%20b/%E5%90%8D".
        ''' </summary>
        Public Shared Function PathEncode(ByVal Url As String) As String
            Dim Result As New StringBuilder(Url.Length)
            For Each B As Byte In Encoding.UTF8.GetBytes(Url)
                Dim C As Char = ChrW(B)
                If (C >= "a"c AndAlso C <= "z"c) OrElse (C >= "A"c AndAlso C <= "Z"c) OrElse (C >= "0"c AndAlso C <= "9"c) OrElse "-._~!$&'()*+,;=:@/".IndexOf(C) >= 0 Then
                    Result.Append(C)
                Else
                    Result.AppendFormat("%{0:X2}", B)
                End If
            Next
            Return Result.ToString()
        End Function
    End Class
End Namespace
