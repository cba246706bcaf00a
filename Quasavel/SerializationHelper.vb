Imports System.IO
Imports System.Runtime.Serialization.Formatters.Binary

Namespace Quasavel
    ''' <summary>
    ''' Turns a serializable object graph into bytes and back with the BinaryFormatter.
    ''' </summary>
    Public NotInheritable Class SerializationHelper
        Private Sub New()
        End Sub

        Public Shared Function Serialize(ByVal Graph As Object) As Byte()
            Using Stream As New MemoryStream()
                Call New BinaryFormatter().Serialize(Stream, Graph)
                Return Stream.ToArray()
            End Using
        End Function

        Public Shared Function Deserialize(ByVal Data As Byte()) As Object
            Using Stream As New MemoryStream(Data)
                Return New BinaryFormatter().Deserialize(Stream)
            End Using
        End Function
    End Class
End Namespace
