''' <summary>
''' AppList評分細節控制元件
''' </summary>
Public Class FrmAppListRating
    ''' <summary>
    ''' 星星PictureBox
    ''' </summary>
    Private ReadOnly StarPictureBoxes As PictureBox()

    Public Sub New()
        InitializeComponent()
        ' The order of this array sets the order of the hover preview, since MouseEnter fills
        ' stars in array order up to the hovered one.
        StarPictureBoxes = {StarPictureBox1, StarPictureBox2, StarPictureBox3, StarPictureBox4, StarPictureBox5}
        Label1.Text = My.Resources.UI.Score
        Label2.Text = My.Resources.UI.Description
        Me.SetIcon()
        OK_Button.Text = My.Resources.Resources.OK
        Cancel_Button.Text = My.Resources.Resources.Cancel
    End Sub

    ''' <summary>
    ''' 分數 1~5
    ''' </summary>
    Private _Score As Integer
    ''' <summary>
    ''' The setter stores the value without a range check and repaints every star, so assigning
    ''' Score is also how the stars get redrawn.
    ''' </summary>
    Public Property Score() As Integer
        Get
            Return _Score
        End Get
        Set(ByVal value As Integer)
            _Score = value
            For Each PictureBox As PictureBox In StarPictureBoxes
                ' A star shows full when its Tag is at or below the score. For example, a score of
                ' 3 fills each star tagged 3 or less and empties the rest.
                If PictureBox.Tag <= _Score Then
                    PictureBox.Image = My.Resources.Resources.StarFull
                Else
                    PictureBox.Image = My.Resources.Resources.StarEmpty
                End If
            Next
        End Set
    End Property

    ''' <summary>
    ''' 描述
    ''' </summary>
    Public Property Description() As String
        Get
            ' The text box holds the description directly, with no separate field.
            Return DescriptionTextBox.Text
        End Get
        Set(ByVal value As String)
            DescriptionTextBox.Text = value
        End Set
    End Property

    Private Sub OK_Button_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles OK_Button.Click
        ' Setting DialogResult before closing lets code that opened the form modally tell OK from
        ' Cancel.
        DialogResult = Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    Private Sub Cancel_Button_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Cancel_Button.Click
        DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    Private Sub StarPictureBox_MouseEnter(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles StarPictureBox1.MouseEnter, StarPictureBox2.MouseEnter, StarPictureBox3.MouseEnter, StarPictureBox4.MouseEnter, StarPictureBox5.MouseEnter
        ' Stars start full, and the image switches to empty only after the hovered star is
        ' painted, so the preview fills it and every star before it in the array.
        Dim Image As System.Drawing.Image = My.Resources.Resources.StarFull
        For Each PictureBox As PictureBox In StarPictureBoxes
            PictureBox.Image = Image
            If PictureBox Is sender Then
                Image = My.Resources.Resources.StarEmpty
            End If
        Next
    End Sub

    Private Sub StarPictureBox_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles StarPictureBox1.MouseLeave, StarPictureBox2.MouseLeave, StarPictureBox3.MouseLeave, StarPictureBox4.MouseLeave, StarPictureBox5.MouseLeave
        ' Reassigning the current score reruns the setter, which puts the committed stars back
        ' after the hover preview.
        Score = Score
    End Sub

    Private Sub StarPictureBox_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles StarPictureBox1.Click, StarPictureBox2.Click, StarPictureBox3.Click, StarPictureBox4.Click, StarPictureBox5.Click
        ' A click makes the clicked star's Tag the committed score, and its Tag must convert to
        ' Integer.
        Score = CType(CType(sender, PictureBox).Tag, Integer)
    End Sub
End Class
