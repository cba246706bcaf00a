Imports System.Windows.Forms
Imports LordaRel

''' <summary>
''' Opens one of LordaRel's stand-alone dialogs or controls with the values given on the command
''' line and prints what it returns when it closes:
'''
'''     DialogsExample InputBox Reason Text
'''     DialogsExample SelectPath Folder|SaveFile|LoadFile DefaultPath [AskCreateFolder] [Filter]
'''     DialogsExample Rating Score Description
'''     DialogsExample ScrollBar MaximumValue Value [BarColor]
'''     DialogsExample Separator Text
'''
''' A last argument "-accept N" presses the window's OK button after N seconds, for runs with
''' nobody at the screen.
''' </summary>
Module Program
    Private AcceptAfter As Integer

    Public Function Main(ByVal Args As String()) As Integer
        Dim Values As New List(Of String)(Args)
        If Values.Count >= 2 AndAlso Values(Values.Count - 2) = "-accept" Then
            AcceptAfter = CInt(Values(Values.Count - 1))
            Values.RemoveRange(Values.Count - 2, 2)
        End If
        Dim Value = Function(Index As Integer, DefaultValue As String) If(Values.Count > Index, Values(Index), DefaultValue)

        Select Case Value(0, String.Empty).ToLowerInvariant
            Case "inputbox"
                Using Dialog As New FrmInputBox With {.Reason = Value(1, String.Empty), .Text = Value(2, String.Empty)}
                    Console.WriteLine("{0} Text={1}", Show(Dialog), Dialog.Text)
                End Using
            Case "selectpath"
                Dim Mode As FrmSelectPath.SelectPathType = [Enum].Parse(GetType(FrmSelectPath.SelectPathType), Value(1, "Folder"), True)
                Using Dialog As New FrmSelectPath(Value(2, String.Empty), CBool(Value(3, "False")), Value(4, "All files|*.*"), Mode)
                    Console.WriteLine("{0} Path={1} CreateFolder={2}", Show(Dialog), Dialog.Path, Dialog.CreateFolder)
                End Using
            Case "rating"
                Using Dialog As New FrmAppListRating With {.Score = CInt(Value(1, "0")), .Description = Value(2, String.Empty)}
                    Console.WriteLine("{0} Score={1} Description={2}", Show(Dialog), Dialog.Score, Dialog.Description)
                End Using
            Case "scrollbar"
                Dim Bar As New LordaRel.HScrollBar With {.Dock = DockStyle.Top}
                If Values.Count > 3 Then Bar.BarColor = Color.FromName(Values(3))
                Using Host As Form = ControlForm(Bar)
                    ' The thumb's scale follows the bar's width, so the values go in once it is laid out.
                    AddHandler Host.Load, Sub()
                                              Bar.MaximumValue = CInt(Value(1, "1000"))
                                              Bar.Value = CInt(Value(2, "0"))
                                              AddHandler Bar.ValueChange, Sub(sender, e) Console.WriteLine("ValueChange Value={0}", Bar.Value)
                                          End Sub
                    Console.WriteLine("{0} Value={1} MaximumValue={2}", Show(Host), Bar.Value, Bar.MaximumValue)
                End Using
            Case "separator"
                Dim Separator As New SeparatorLabel With {.Dock = DockStyle.Top, .Text = Value(1, String.Empty)}
                Using Host As Form = ControlForm(Separator)
                    Console.WriteLine("{0} Text={1} Height={2}", Show(Host), Separator.Text, Separator.Height)
                End Using
            Case Else
                Console.WriteLine("DialogsExample InputBox|SelectPath|Rating|ScrollBar|Separator values... [-accept seconds]")
                Return 1
        End Select
        Return 0
    End Function

    ''' <summary>
    ''' A window that shows one control above an OK button.
    ''' </summary>
    Private Function ControlForm(ByVal Control As Control) As Form
        Dim Host As New Form With {.Text = Control.GetType.Name, .ClientSize = New Size(400, 80), .StartPosition = FormStartPosition.CenterScreen}
        Dim OK As New Button With {.Text = "OK", .DialogResult = DialogResult.OK, .Location = New Point(310, 45)}
        Host.Controls.Add(Control)
        Host.Controls.Add(OK)
        Host.AcceptButton = OK
        Return Host
    End Function

    Private Function Show(ByVal Dialog As Form) As DialogResult
        If AcceptAfter > 0 Then
            Dim Timer As New Timer With {.Interval = AcceptAfter * 1000}
            AddHandler Timer.Tick, Sub()
                                       Timer.Stop()
                                       Dialog.AcceptButton.PerformClick()
                                   End Sub
            AddHandler Dialog.Shown, Sub() Timer.Start()
        End If
        Return Dialog.ShowDialog()
    End Function
End Module
