Namespace Quasavel.IPCCore
    ''' <summary>
    ''' Hex text for bytes carried in URLs and page script (the web login's key and answer).
    ''' Placed in Quasavel.IPCCore so that only files importing it see this Convert before
    ''' System.Convert.
    ''' </summary>
    Public NotInheritable Class Convert
        Private Sub New()
        End Sub

        ''' <summary>Two upper-case hex digits per byte: {1, 171} gives "01AB".</summary>
        Public Shared Function ByteArrayToHexString(ByVal Bytes As Byte()) As String
            Return BitConverter.ToString(Bytes).Replace("-", String.Empty)
        End Function

        ''' <summary>The bytes of hex text of either case; "01ab" gives {1, 171}.</summary>
        Public Shared Function HexStringToByteArray(ByVal Hex As String) As Byte()
            Dim Bytes As Byte() = New Byte(Hex.Length \ 2 - 1) {}
            For i As Integer = 0 To Bytes.Length - 1
                Bytes(i) = System.Convert.ToByte(Hex.Substring(i * 2, 2), 16)
            Next
            Return Bytes
        End Function
    End Class
End Namespace
