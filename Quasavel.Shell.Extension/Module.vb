Module [Module]
    Public Function MsgBox(ByVal Prompt As Object, Optional ByVal Buttons As MsgBoxStyle = MsgBoxStyle.OkOnly) As MsgBoxResult
        Return Interaction.MsgBox(Prompt, Buttons, Extensions.GetAttribute(Of System.Reflection.AssemblyTitleAttribute)(System.Reflection.Assembly.GetEntryAssembly).Title)
    End Function
End Module
