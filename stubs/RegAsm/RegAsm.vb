' Stand-in for the .NET Framework's assembly registration tool RegAsm.exe, which Mono lacks.
' Like RegAsm it writes each COM-visible class's CLSID key (InprocServer32 with Class, Assembly
' and, with /codebase, CodeBase) and calls the assembly's ComRegisterFunction methods; with
' /unregister it calls the ComUnregisterFunction methods and deletes the CLSID keys.
' Usage: RegAsm.exe [/unregister] [/codebase] [/silent] [/nologo] assembly.dll
Imports System.Reflection
Imports System.Runtime.InteropServices
Imports Microsoft.Win32

Public Module RegAsm
    Function Main(ByVal Args As String()) As Integer
        ' On Linux an absolute path starts with "/" too: an existing file is the assembly.
        Dim Options As String() = Args.Where(Function(Arg) Arg.StartsWith("/") AndAlso Not IO.File.Exists(Arg)).Select(Function(Arg) Arg.ToLowerInvariant).ToArray
        Dim AssemblyPath As String = Args.FirstOrDefault(Function(Arg) Not Options.Contains(Arg.ToLowerInvariant))
        Dim Unregister As Boolean = Options.Contains("/unregister") OrElse Options.Contains("/u")
        Dim Silent As Boolean = Options.Contains("/silent") OrElse Options.Contains("/s")
        If Not Options.Contains("/nologo") AndAlso Not Silent Then Console.WriteLine("RegAsm stand-in")
        If AssemblyPath Is Nothing Then
            Console.Error.WriteLine("RegAsm : error : no input file")
            Return 100
        End If

        Try
            Dim Target As Assembly = Assembly.LoadFrom(IO.Path.GetFullPath(AssemblyPath))
            For Each ComType As Type In Target.GetExportedTypes.Where(AddressOf IsComClass)
                Dim ClassKey As String = String.Format("CLSID\{{{0}}}", ComType.GUID.ToString.ToUpperInvariant)
                Dim KeyString As String = String.Format("HKEY_CLASSES_ROOT\{0}", ClassKey)
                If Unregister Then
                    CallRegistrationFunction(ComType, GetType(ComUnregisterFunctionAttribute), KeyString)
                    Registry.ClassesRoot.DeleteSubKeyTree(ClassKey, False)
                Else
                    Using Key As RegistryKey = Registry.ClassesRoot.CreateSubKey(ClassKey)
                        Key.SetValue("", ComType.FullName)
                        Using Server As RegistryKey = Key.CreateSubKey("InprocServer32")
                            Server.SetValue("", "mscoree.dll")
                            Server.SetValue("ThreadingModel", "Both")
                            Server.SetValue("Class", ComType.FullName)
                            Server.SetValue("Assembly", Target.FullName)
                            If Options.Contains("/codebase") Then Server.SetValue("CodeBase", New Uri(Target.Location).AbsoluteUri)
                        End Using
                    End Using
                    CallRegistrationFunction(ComType, GetType(ComRegisterFunctionAttribute), KeyString)
                End If
            Next
        Catch ex As Exception
            Console.Error.WriteLine("RegAsm : error : {0}", ex.GetBaseException.Message)
            Return 100
        End Try
        If Not Silent Then Console.WriteLine(If(Unregister, "Types un-registered successfully", "Types registered successfully"))
        Return 0
    End Function

    ''' <summary>
    ''' A class RegAsm registers: public, creatable with no arguments, not hidden from COM.
    ''' </summary>
    Private Function IsComClass(ByVal T As Type) As Boolean
        Dim Visible As ComVisibleAttribute = If(T.GetCustomAttribute(Of ComVisibleAttribute)(), T.Assembly.GetCustomAttribute(Of ComVisibleAttribute)())
        Return T.IsClass AndAlso T.GUID <> Guid.Empty AndAlso Not T.IsAbstract AndAlso Not T.IsGenericType AndAlso T.GetConstructor(Type.EmptyTypes) IsNot Nothing AndAlso (Visible Is Nothing OrElse Visible.Value)
    End Function

    ''' <summary>
    ''' Calls the class's static method marked with the given attribute, passing the class key as
    ''' RegAsm does.
    ''' </summary>
    Private Sub CallRegistrationFunction(ByVal ComType As Type, ByVal AttributeType As Type, ByVal KeyString As String)
        For Each Method As MethodInfo In ComType.GetMethods(BindingFlags.Static Or BindingFlags.Public Or BindingFlags.NonPublic Or BindingFlags.DeclaredOnly)
            If Method.IsDefined(AttributeType, False) Then Method.Invoke(Nothing, New Object() {KeyString})
        Next
    End Sub
End Module
