''' <summary>
''' A borderless text box set into a surface its parent draws: FrmAppList's search bar paints the
''' frame around it and gives it the bar's colour.
''' </summary>
Public Class AlphaTextBox
    Inherits TextBox

    Public Sub New()
        BorderStyle = Windows.Forms.BorderStyle.None
    End Sub

End Class
