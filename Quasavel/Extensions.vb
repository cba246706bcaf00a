Imports System.Reflection
Imports System.Runtime.CompilerServices

''' <summary>
''' Extension methods the parts call on framework types.
''' </summary>
Public Module Extensions
    <Extension()>
    Public Function GetAttribute(Of T As Attribute)(ByVal Assembly As Assembly) As T
        Return CType(Attribute.GetCustomAttribute(Assembly, GetType(T)), T)
    End Function
End Module
