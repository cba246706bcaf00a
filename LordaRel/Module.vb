''' <summary>
''' Message boxes captioned with the program's title (this assembly's, so also where LordaRel is
''' not the entry assembly, as in the tests), as the shell extension's [Module] does.
''' </summary>
Module [Module]
    Public Function MsgBox(ByVal Prompt As Object, Optional ByVal Buttons As MsgBoxStyle = MsgBoxStyle.OkOnly) As MsgBoxResult
        Return Interaction.MsgBox(Prompt, Buttons, Extensions.GetAttribute(Of System.Reflection.AssemblyTitleAttribute)(GetType([Module]).Assembly).Title)
    End Function
End Module
