' Nests the ShowTypes enum in FrmAppList, fixing its two modes at 0 and 1.
Partial Public Class FrmAppList
    Inherits System.Windows.Forms.Form

    Public Enum ShowTypes
        Customize = 0
        All = 1
    End Enum

End Class
