''' <summary>
''' Reads pixels from the control's painted bitmap to check its drawing. The checks cover the face,
''' the label, the value bar, the user range marks, the slider cells, the hover animation, the
''' smooth value runs and painting held by AutoRefresh. The four colour fields are the ARGB values
''' the tests expect for the face, the out-of-user-range marks, the unfilled bar and the filled bar.
''' </summary>
Public Class PaintingTests
    Private ReadOnly Face As Integer = Color.FromArgb(220, 220, 220).ToArgb
    Private ReadOnly Red As Integer = Color.FromArgb(255, 90, 90).ToArgb
    Private ReadOnly Range As Integer = Color.FromArgb(90, 90, 90).ToArgb
    Private ReadOnly Fill As Integer = Color.White.ToArgb

    ''' <summary>
    ''' Counts the dark pixels (red below 100) in the face area above the bar. A count of zero means
    ''' no label text is drawn.
    ''' </summary>
    Private Function DarkLabelPixels(ByVal B As ucButton) As Integer
        Dim Count As Integer
        For X As Integer = 31 To 150
            For Y As Integer = 2 To 28
                If Color.FromArgb(Pixel(B, X, Y)).R < 100 Then Count += 1
            Next
        Next
        Return Count
    End Function

    <Fact>
    Public Sub PaintsLabelValueColumnAndBar()
        Dim B = Place()
        Dim Painted As String = Nothing
        AddHandler B.BeforeValueIsPainted, Sub(sender As Object, ByRef NewValue As String) Painted = NewValue
        ' On the default 0 to 100 range, 50 fills the bar to about half: x 40 is filled and x 120
        ' is not.
        B.Value = 50
        Assert.Equal("50", Painted)
        Assert.Equal(Color.WhiteSmoke.ToArgb, Pixel(B, 2, 2))
        Assert.Equal(Face, Pixel(B, 100, 3))
        Assert.True(DarkLabelPixels(B) > 0)
        Assert.Equal(Fill, Pixel(B, 40, 35))
        Assert.Equal(Range, Pixel(B, 120, 35))
        B.Text = ""
        Assert.Equal(0, DarkLabelPixels(B))

        ' Two more states are checked: when ComIsSynchronized is False an orange frame is drawn at
        ' the edge, and a disabled button gets a grey wash over its face.
        B.ComIsSynchronized = False
        Dim Frame As Color = Color.FromArgb(Pixel(B, 1, 20))
        Assert.True(Frame.R > 200 And Frame.B < 120, "orange frame: " & Frame.ToString)
        B.Enabled = False
        Assert.True(Color.FromArgb(Pixel(B, 100, 3)).R < 180, "grey wash")
    End Sub

    ''' <summary>
    ''' Bar positions are fractions of Max minus Min. Take the range 10 to 20: UserMin 12 sits at
    ''' 20%, Value 15 at 50% and UserMax 18 at 80%. So x 20 and x 140 fall in the red zones outside
    ''' the user range, x 50 is filled, and x 100 is only range.
    ''' </summary>
    <Fact>
    Public Sub UserRangeAndFillAreMeasuredFromMin()
        Dim B = Place()
        B.Max = 20
        B.Min = 10
        B.Value = 15
        B.UserMin = 12
        B.UserMax = 18
        Assert.Equal(Red, Pixel(B, 20, 35))
        Assert.Equal(Fill, Pixel(B, 50, 35))
        Assert.Equal(Range, Pixel(B, 100, 35))
        Assert.Equal(Red, Pixel(B, 140, 35))
    End Sub

    ''' <summary>
    ''' Max 9 splits the bar into ten value cells. While the slider is active, only the cell for
    ''' value 3 (around x 55) is filled. The cells on either side, at x 40 and x 70, stay unfilled.
    ''' Once inactive, the bar fills from the start again.
    ''' </summary>
    <Fact>
    Public Sub SliderFillsOnlyTheCurrentCellWhileActive()
        Dim B = Place()
        B.Max = 9
        B.Value = 3
        B.UseAsSlider = True
        B.TrueColorProgressbar = True
        B.Active = True
        Assert.Equal(Range, Pixel(B, 40, 35))
        Assert.Equal(Fill, Pixel(B, 55, 35))
        Assert.Equal(Range, Pixel(B, 70, 35))
        B.Active = False
        Assert.Equal(Fill, Pixel(B, 40, 35))
    End Sub

    ''' <summary>
    ''' Entering brightens the face from 220 to 238 grey. A move over the bar starts a timer that
    ''' changes the outline row at y 31, which Pump lets tick. Leaving restores the face.
    ''' </summary>
    <Fact>
    Public Sub HoverBrightensFaceAndAnimatesBarOutline()
        Dim B = Place()
        Dim Outline = Function() String.Join(",", Enumerable.Range(0, 8).Select(Function(X) Pixel(B, X, 31)))
        Raise(Pic(B), "MouseEnter", EventArgs.Empty)
        Assert.Equal(Color.FromArgb(238, 238, 238).ToArgb, Pixel(B, 100, 3))
        Mouse(B, "MouseMove", MouseButtons.None, 80, 35)
        Dim Before As String = Outline()
        Pump(250)
        Assert.NotEqual(Before, Outline())
        Raise(Pic(B), "MouseLeave", EventArgs.Empty)
        Assert.Equal(Face, Pixel(B, 100, 3))
    End Sub

    ''' <summary>
    ''' SmoothValue paints intermediate values over time: going from 0 to 100, "50" is painted along
    ''' the way and "100" last.
    ''' </summary>
    <Fact>
    Public Sub SmoothValueRunsThePaintedValueToTheNewValue()
        Dim B = Place()
        Dim Painted As New List(Of String)
        AddHandler B.BeforeValueIsPainted, Sub(sender As Object, ByRef NewValue As String) Painted.Add(NewValue)
        B.SmoothValue = True
        B.Value = 100
        Pump(500)
        Assert.Contains("50", Painted)
        Assert.Equal("100", Painted.Last)
    End Sub

    ''' <summary>
    ''' While AutoRefresh is False, new colours and values are not painted. Setting it back to True
    ''' repaints both at once.
    ''' </summary>
    <Fact>
    Public Sub AutoRefreshHoldsPaintingUntilResumed()
        Dim B = Place()
        B.AutoRefresh = False
        B.ButtonBackColor = Color.Blue
        B.Value = 50
        Assert.Equal(Face, Pixel(B, 100, 3))
        Assert.Equal(Range, Pixel(B, 40, 35))
        B.AutoRefresh = True
        Assert.Equal(Color.Blue.ToArgb, Pixel(B, 100, 3))
        Assert.Equal(Fill, Pixel(B, 40, 35))
    End Sub
End Class
