' Stand-in for the mshtml type library, which has no package: the interfaces only, with the
' members the project calls.
Imports System.Runtime.InteropServices

Namespace mshtml
    <ComImport(), Guid("3050F434-98B5-11CF-BB82-00AA00BDCE0B")>
    Public Interface IHTMLElement2
        Property scrollTop As Integer
        Property scrollLeft As Integer
        ReadOnly Property scrollWidth As Integer
    End Interface

    <ComImport(), Guid("3050F485-98B5-11CF-BB82-00AA00BDCE0B")>
    Public Interface IHTMLDocument3
        ReadOnly Property documentElement As Object
    End Interface
End Namespace
