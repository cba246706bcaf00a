' Client side of a SOAP service with two operations. Add sends a message, exception text and a
' byte array. AddDebugLog sends one log string. Each request and response is an unwrapped message
' contract whose single body member is a data-contract class, and both response bodies carry no
' fields. CollectionExceptionSoapClient gets its channel from ClientBase. Its convenience Subs
' build a request, call the matching interface member and keep nothing of the reply, so callers
' see only success or a thrown fault.
Imports System.Runtime.Serialization
Imports System.ServiceModel

Namespace Web
''' <summary>
''' ConfigurationName is the contract name that endpoint entries in the application configuration
''' must use to bind to this interface.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"), _
 System.ServiceModel.ServiceContractAttribute([Namespace]:="https://live.quasavel.com/", ConfigurationName:="Web.CollectionExceptionSoap")> _
Public Interface CollectionExceptionSoap

    ''' <summary>
    ''' The Action must equal the service's SOAPAction for Add, or the server will not route the
    ''' call.
    ''' </summary>
    <System.ServiceModel.OperationContractAttribute(Action:="https://live.quasavel.com/Add", ReplyAction:="*")> _
    Function Add(ByVal request As Web.AddRequest) As Web.AddResponse

    <System.ServiceModel.OperationContractAttribute(Action:="https://live.quasavel.com/AddDebugLog", ReplyAction:="*")> _
    Function AddDebugLog(ByVal request As Web.AddDebugLogRequest) As Web.AddDebugLogResponse
End Interface

''' <summary>
''' With IsWrapped False, no extra wrapper element is written, so the Body member's element named
''' "Add" becomes the operation element inside the SOAP body.
''' </summary>
<System.Diagnostics.DebuggerStepThrough(), _
 System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"), _
 System.ServiceModel.MessageContractAttribute(IsWrapped:=False), _
 System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)> _
Public Class AddRequest
    
    Public Sub New()
        MyBase.New
    End Sub
    
    ''' <summary>
    ''' Order 0 on the only body member places it first in the SOAP body.
    ''' </summary>
    <System.ServiceModel.MessageBodyMemberAttribute(Name:="Add", [Namespace]:="https://live.quasavel.com/", Order:=0)>  _
    Public Body As AddRequestBody
    
    Public Sub New(ByVal Body As AddRequestBody)
        MyBase.New
        Me.Body = Body
    End Sub
End Class

''' <summary>
''' The data-contract namespace must match the service's, or the child elements of "Add" will not be
''' recognised.
''' </summary>
<System.Diagnostics.DebuggerStepThrough(), _
 System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"), _
 System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced), _
 System.Runtime.Serialization.DataContractAttribute([Namespace]:="https://live.quasavel.com/")> _
Public Class AddRequestBody
    
    ''' <summary>
    ''' With EmitDefaultValue false, a Nothing value is left out of the XML instead of being sent as
    ''' a nil element. The same applies to Exception and ex.
    ''' </summary>
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=0)>  _
    Public Message As String
    
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=1)>  _
    Public Exception As String
    
    ''' <summary>
    ''' Serialized after Message and Exception because of Order 2. The byte array is carried as
    ''' base64 text in the XML.
    ''' </summary>
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=2)>  _
    Public ex() As Byte
    
    Public Sub New()
        MyBase.New
    End Sub
    
    Public Sub New(ByVal Message As String, ByVal Exception As String, ByVal ex() As Byte)
        MyBase.New
        Me.Message = Message
        Me.Exception = Exception
        Me.ex = ex
    End Sub
End Class

<System.Diagnostics.DebuggerStepThrough(), _
 System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"), _
 System.ServiceModel.MessageContractAttribute(IsWrapped:=False), _
 System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)> _
Public Class AddResponse
    
    Public Sub New()
        MyBase.New
    End Sub
    
    <System.ServiceModel.MessageBodyMemberAttribute(Name:="AddResponse", [Namespace]:="https://live.quasavel.com/", Order:=0)>  _
    Public Body As AddResponseBody
    
    Public Sub New(ByVal Body As AddResponseBody)
        MyBase.New
        Me.Body = Body
    End Sub
End Class

''' <summary>
''' Has no members and no explicit namespace, so it only marks an empty AddResponse element.
''' </summary>
<System.Diagnostics.DebuggerStepThrough(), _
 System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"), _
 System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced), _
 System.Runtime.Serialization.DataContractAttribute()> _
Public Class AddResponseBody
    
    Public Sub New()
        MyBase.New
    End Sub
End Class

<System.Diagnostics.DebuggerStepThrough(), _
 System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"), _
 System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced), _
 System.ServiceModel.MessageContractAttribute(IsWrapped:=False)> _
Public Class AddDebugLogRequest
    
    Public Sub New()
        MyBase.New
    End Sub
    
    <System.ServiceModel.MessageBodyMemberAttribute(Name:="AddDebugLog", [Namespace]:="https://live.quasavel.com/", Order:=0)>  _
    Public Body As AddDebugLogRequestBody
    
    Public Sub New(ByVal Body As AddDebugLogRequestBody)
        MyBase.New
        Me.Body = Body
    End Sub
End Class

''' <summary>
''' The single Log field becomes the only child of the "AddDebugLog" element. A Nothing log is
''' omitted, as in AddRequestBody.
''' </summary>
<System.Diagnostics.DebuggerStepThrough(), _
 System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"), _
 System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced), _
 System.Runtime.Serialization.DataContractAttribute([Namespace]:="https://live.quasavel.com/")> _
Public Class AddDebugLogRequestBody
    
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=0)>  _
    Public Log As String
    
    Public Sub New()
        MyBase.New
    End Sub
    
    Public Sub New(ByVal Log As String)
        MyBase.New
        Me.Log = Log
    End Sub
End Class

<System.Diagnostics.DebuggerStepThrough(), _
 System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"), _
 System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced), _
 System.ServiceModel.MessageContractAttribute(IsWrapped:=False)> _
Public Class AddDebugLogResponse
    
    Public Sub New()
        MyBase.New
    End Sub
    
    <System.ServiceModel.MessageBodyMemberAttribute(Name:="AddDebugLogResponse", [Namespace]:="https://live.quasavel.com/", Order:=0)>  _
    Public Body As AddDebugLogResponseBody
    
    Public Sub New(ByVal Body As AddDebugLogResponseBody)
        MyBase.New
        Me.Body = Body
    End Sub
End Class

<System.Diagnostics.DebuggerStepThrough(), _
 System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"), _
 System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced), _
 System.Runtime.Serialization.DataContractAttribute()> _
Public Class AddDebugLogResponseBody
    
    Public Sub New()
        MyBase.New
    End Sub
End Class

''' <summary>
''' Implements the contract by forwarding each request message to the channel that ClientBase
''' creates from its endpoint.
''' </summary>
<System.Diagnostics.DebuggerStepThrough(), _
 System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")> _
Public Class CollectionExceptionSoapClient
    Inherits System.ServiceModel.ClientBase(Of Web.CollectionExceptionSoap)
    Implements Web.CollectionExceptionSoap
    
    ''' <summary>
    ''' Uses the one endpoint in the configuration whose contract is Web.CollectionExceptionSoap.
    ''' </summary>
    Public Sub New()
        MyBase.New
    End Sub
    
    Public Sub New(ByVal endpointConfigurationName As String)
        MyBase.New(endpointConfigurationName)
    End Sub
    
    ''' <summary>
    ''' Picks the named endpoint from configuration but replaces its address with remoteAddress.
    ''' </summary>
    Public Sub New(ByVal endpointConfigurationName As String, ByVal remoteAddress As String)
        MyBase.New(endpointConfigurationName, remoteAddress)
    End Sub
    
    Public Sub New(ByVal endpointConfigurationName As String, ByVal remoteAddress As System.ServiceModel.EndpointAddress)
        MyBase.New(endpointConfigurationName, remoteAddress)
    End Sub
    
    ''' <summary>
    ''' Needs no configuration entry at all, because the binding and address are given directly.
    ''' </summary>
    Public Sub New(ByVal binding As System.ServiceModel.Channels.Binding, ByVal remoteAddress As System.ServiceModel.EndpointAddress)
        MyBase.New(binding, remoteAddress)
    End Sub
    
    <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)> _
    Public Function Add(ByVal request As Web.AddRequest) As Web.AddResponse Implements Web.CollectionExceptionSoap.Add
        ' Accessing Channel creates the channel on first use, and each later call reuses it.
        Return MyBase.Channel.Add(request)
    End Function
    
    ''' <summary>
    ''' Convenience wrapper: it packs the three values into an AddRequest. The reply is not passed
    ''' back, so a caller learns of failure only from an exception such as a SOAP fault or a
    ''' communication error.
    ''' </summary>
    Public Sub Add(ByVal Message As String, ByVal Exception As String, ByVal ex() As Byte)
        Dim inValue As Web.AddRequest = New Web.AddRequest()
        inValue.Body = New Web.AddRequestBody()
        inValue.Body.Message = Message
        inValue.Body.Exception = Exception
        inValue.Body.ex = ex
        ' Casting to the interface selects the contract member that takes an AddRequest, not this
        ' Sub overload.
        Dim retVal As Web.AddResponse = CType(Me,Web.CollectionExceptionSoap).Add(inValue)
    End Sub
    
    <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)> _
    Public Function Web_CollectionExceptionSoap_AddDebugLog(ByVal request As Web.AddDebugLogRequest) As Web.AddDebugLogResponse Implements Web.CollectionExceptionSoap.AddDebugLog
        ' This member has a different public name from the interface method, so it is reached
        ' through the interface, as the cast in AddDebugLog does.
        Return MyBase.Channel.AddDebugLog(request)
    End Function
    
    ''' <summary>
    ''' Same pattern as the Add Sub: it wraps Log in a request body and sends it. No result reaches
    ''' the caller.
    ''' </summary>
    Public Sub AddDebugLog(ByVal Log As String)
        Dim inValue As Web.AddDebugLogRequest = New Web.AddDebugLogRequest()
        inValue.Body = New Web.AddDebugLogRequestBody()
        inValue.Body.Log = Log
        Dim retVal As Web.AddDebugLogResponse = CType(Me,Web.CollectionExceptionSoap).AddDebugLog(inValue)
    End Sub
End Class
End Namespace
