Namespace My.Resources

    ''' <summary>
    ''' Looks the category icons up by name. Every bitmap in Icons.resx is one category icon, and a
    ''' category stores the name of its icon.
    ''' </summary>
    Partial Friend Module Icons

        ''' <summary>
        ''' The icon stored under Name, or Nothing when Icons.resx has no bitmap of that name.
        ''' </summary>
        Friend Function GetBitmap(ByVal Name As String) As Global.System.Drawing.Bitmap
            Return TryCast(ResourceManager.GetObject(Name, resourceCulture), Global.System.Drawing.Bitmap)
        End Function

        ''' <summary>
        ''' The names of all icons, sorted, as the category editor offers them.
        ''' </summary>
        Friend Function ListBitmapNames() As String()
            Dim Names As New List(Of String)
            For Each Entry As DictionaryEntry In ResourceManager.GetResourceSet(Global.System.Globalization.CultureInfo.InvariantCulture, True, True)
                If TypeOf Entry.Value Is Global.System.Drawing.Bitmap Then Names.Add(CStr(Entry.Key))
            Next
            Names.Sort(StringComparer.Ordinal)
            Return Names.ToArray
        End Function
    End Module
End Namespace
