Imports System.Windows.Forms
Imports Xunit

Public Class DialogsTests

    <Fact>
    Public Sub HScrollBarScalesTheValueToThumbPixels()
        Dim Bar As New LordaRel.HScrollBar With {.Width = 250}
        Dim Thumb As Control = Bar.Controls("BarPanel")
        Dim Changes As Integer
        AddHandler Bar.ValueChange, Sub(sender, e) Changes += 1

        ' Larger than the 200-pixel track times 10: 25 per pixel, and the thumb keeps 250 - 200.
        Bar.MaximumValue = 5000
        Assert.Equal(50, Thumb.Width)
        Bar.Value = 60
        Assert.Equal(3, Thumb.Left)
        Assert.Equal(75, Bar.Value)
        Assert.Equal(2, Changes)
        Bar.Value = 99999
        Assert.Equal(5000, Bar.Value)
        Assert.Equal(200, Thumb.Left)

        ' Smaller: 10 per pixel, a 150-pixel thumb pulled back inside the track.
        Bar.MaximumValue = 1000
        Assert.Equal(150, Thumb.Width)
        Assert.Equal(100, Thumb.Left)
        Assert.Equal(1000, Bar.Value)
        Bar.Value = -5
        Assert.Equal(0, Bar.Value)
        Assert.Equal(0, Thumb.Left)
    End Sub
End Class
