Imports System.IO
Imports System.Reflection
Imports System.Runtime.CompilerServices
Imports System.Windows.Forms
Imports Microsoft.Win32

''' <summary>
''' Extension methods the parts call on framework types.
''' </summary>
Public Module Extensions
    <Extension()>
    Public Function GetAttribute(Of T As Attribute)(ByVal Assembly As Assembly) As T
        Return CType(Attribute.GetCustomAttribute(Assembly, GetType(T)), T)
    End Function

    ''' <summary>
    ''' Gives the form the program's icon, the one associated with the entry assembly's file.
    ''' When it cannot be had (no entry assembly, or no icon extraction as under Mono) the form
    ''' keeps its own icon.
    ''' </summary>
    <Extension()>
    Public Sub SetIcon(ByVal Form As Form)
        Try
            Form.Icon = Icon.ExtractAssociatedIcon(Assembly.GetEntryAssembly().Location)
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' The icon's image closest to Size, as a Size x Size bitmap.
    ''' </summary>
    <Extension()>
    Public Function ToBitmap(ByVal Icon As Icon, ByVal Size As Integer) As Bitmap
        Using Sized As New Icon(Icon, Size, Size)
            Dim Bmp As Bitmap = Sized.ToBitmap()
            If Bmp.Width = Size AndAlso Bmp.Height = Size Then Return Bmp
            Using Bmp
                Return New Bitmap(Bmp, Size, Size)
            End Using
        End Using
    End Function

    ''' <summary>
    ''' Whether the drive is the Quasavel Live virtual disk: its letter is the one the service
    ''' reports. False when the service cannot be reached.
    ''' </summary>
    <Extension()>
    Public Function IsQuasavelDrive(ByVal Drive As DriveInfo) As Boolean
        Dim ServiceChannel As Quasavel.IPCCore.Channel = Quasavel.IPCCore.Channel.GetChannel()
        If ServiceChannel Is Nothing Then Return False
        Return Char.ToUpperInvariant(Drive.Name(0)) = Char.ToUpperInvariant(ServiceChannel.OnGetVirtualDiskDriveLetter())
    End Function

    Private ReadOnly SizeUnits As String() = {"B", "KB", "MB", "GB", "TB", "PB", "EB"}

    ''' <summary>
    ''' A byte count in the largest unit of 1024 that keeps it at least 1, with up to two
    ''' decimals: 512 gives "512 B", 1572864 gives "1.5 MB".
    ''' </summary>
    Public Function GetFileSizeString(ByVal Bytes As Long) As String
        Dim Value As Double = Bytes
        Dim Unit As Integer = 0
        Do While Math.Abs(Value) >= 1024 AndAlso Unit < SizeUnits.Length - 1
            Value /= 1024
            Unit += 1
        Loop
        Return String.Format("{0:0.##} {1}", Value, SizeUnits(Unit))
    End Function

    <Extension()>
    Public Function EqualsOrdinalIgnoreCase(ByVal Value As String, ByVal Other As String) As Boolean
        Return String.Equals(Value, Other, StringComparison.OrdinalIgnoreCase)
    End Function

    ''' <summary>
    ''' The value under Key; when there is none, Factory(Key) is added and returned.
    ''' </summary>
    <Extension()>
    Public Function GetOrAdd(Of TKey, TValue)(ByVal Dictionary As Dictionary(Of TKey, TValue), ByVal Key As TKey, ByVal Factory As Func(Of TKey, TValue)) As TValue
        Dim Value As TValue = Nothing
        If Not Dictionary.TryGetValue(Key, Value) Then
            Value = Factory(Key)
            Dictionary.Add(Key, Value)
        End If
        Return Value
    End Function

    ''' <summary>
    ''' Adds Item to a list shared between threads, holding the list's lock.
    ''' </summary>
    Public Sub SyncAdd(Of T)(ByVal List As ICollection(Of T), ByVal Item As T)
        SyncLock List
            List.Add(Item)
        End SyncLock
    End Sub

    ''' <summary>
    ''' Removes Item from a list shared between threads, holding the list's lock.
    ''' </summary>
    Public Sub SyncRemove(Of T)(ByVal List As ICollection(Of T), ByVal Item As T)
        SyncLock List
            List.Remove(Item)
        End SyncLock
    End Sub

    ''' <summary>
    ''' The named value (Nothing names the default value) when it is a T; otherwise, and when
    ''' the key itself is Nothing (a subkey that was not found), DefaultValue.
    ''' </summary>
    <Extension()>
    Public Function GetValue(Of T)(ByVal Key As RegistryKey, ByVal Name As String, Optional ByVal DefaultValue As T = Nothing) As T
        If Key Is Nothing Then Return DefaultValue
        Dim Value As Object = Key.GetValue(Name)
        If TypeOf Value Is T Then Return DirectCast(Value, T)
        Return DefaultValue
    End Function

    ''' <summary>
    ''' Makes a virtual-mode tree of ListView: each row is a node, indented by its depth, with a
    ''' +/- glyph on nodes that have children. A click on the glyph, a double click, the Left and
    ''' Right keys and +/- expand and collapse nodes.
    ''' </summary>
    ''' <param name="Roots">The top nodes.</param>
    ''' <param name="Expanded">Whether new nodes start expanded.</param>
    ''' <param name="GetChildren">A node's children, or Nothing for a leaf.</param>
    ''' <param name="GetItem">The row shown for a node.</param>
    ''' <param name="NodeExpanded">Called after the user expands a node, if given.</param>
    ''' <param name="NodeCollapsed">Called after the user collapses a node, if given.</param>
    <Extension()>
    Public Sub SetTreeExtender(ByVal ListView As ListView, ByVal Roots As IEnumerable, ByVal Expanded As Boolean, ByVal GetChildren As Func(Of Object, IEnumerable), ByVal GetItem As Func(Of Object, ListViewItem), ByVal NodeExpanded As Action(Of Object), ByVal NodeCollapsed As Action(Of Object))
        Quasavel.ListViewTreeExtender.Attach(ListView, Roots, Expanded, GetChildren, GetItem, NodeExpanded, NodeCollapsed)
    End Sub

    ''' <summary>
    ''' Replaces the tree's nodes with Roots. Unless ResetState is set, a new node that SameNode
    ''' matches to an old node at the same place (same parent, compared as New, Old) keeps that
    ''' node's expanded state and selection; other nodes get the default state.
    ''' </summary>
    <Extension()>
    Public Sub RebuildTree(ByVal ListView As ListView, ByVal Roots As IEnumerable, ByVal ResetState As Boolean, ByVal SameNode As Func(Of Object, Object, Boolean))
        Quasavel.ListViewTreeExtender.Get(ListView).Rebuild(Roots, ResetState, SameNode)
    End Sub
End Module
