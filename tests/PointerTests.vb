''' <summary>
''' Drives the inner picture with simulated pointer, wheel and key events. The tests check face
''' toggling, bar dragging with snapping, the wheel stepping only while the pointer is over the
''' button, and the picture's events being re-raised with the ucButton as sender.
''' </summary>
Public Class PointerTests
    <Fact>
    Public Sub ClickOnFaceTogglesTwoStateButton()
        Dim B = Place()
        B.Max = 1
        Mouse(B, "MouseUp", MouseButtons.Left, 80, 10)
        Assert.True(B.Active)
        Assert.Equal(1.0F, B.Value)
        Mouse(B, "MouseUp", MouseButtons.Left, 80, 10)
        Assert.False(B.Active)
        Assert.Equal(0.0F, B.Value)
    End Sub

    <Fact>
    Public Sub PressDragAndReleaseOnBarSetSnappedValue()
        Dim B = Place()
        B.StepValue = 5
        ' With StepValue 5, the pressed and dragged positions on the bar give values that land on
        ' multiples of 5: 65 at x 100 and 25 at x 40.
        Mouse(B, "MouseDown", MouseButtons.Left, 80, 35)
        Mouse(B, "MouseMove", MouseButtons.Left, 100, 35)
        Assert.Equal(65.0F, B.Value)
        Mouse(B, "MouseUp", MouseButtons.Left, 40, 35)
        Assert.Equal(25.0F, B.Value)
    End Sub

    <Fact>
    Public Sub WheelStepsValueWhilePointerIsOver()
        Dim B = Place()
        B.StepValue = 2
        ' The wheel is ignored until MouseEnter has been raised. A delta of 240 is two 120-unit
        ' notches, and two notches times StepValue 2 gives 4.
        Raise(B, "MouseWheel", New MouseEventArgs(MouseButtons.None, 0, 10, 10, 240))
        Assert.Equal(0.0F, B.Value)
        Raise(Pic(B), "MouseEnter", EventArgs.Empty)
        Raise(B, "MouseWheel", New MouseEventArgs(MouseButtons.None, 0, 10, 10, 240))
        Assert.Equal(4.0F, B.Value)
    End Sub

    <Fact>
    Public Sub PictureEventsAreRaisedAsTheControlsOwn()
        Dim B = Place()
        Dim Got As New List(Of String)
        AddHandler B.MouseDown, Sub(sender As Object, e As MouseEventArgs) If sender Is B Then Got.Add(e.Location.ToString)
        AddHandler B.KeyDown, Sub(sender As Object, e As KeyEventArgs) If sender Is B Then Got.Add(e.KeyCode.ToString)
        ' The cursor is placed over the pressed point for the test and put back in Finally, even
        ' if an event throws.
        Cursor.Position = B.PointToScreen(New Point(30, 12))
        Try
            Mouse(B, "MouseDown", MouseButtons.Left, 30, 12)
            Raise(Pic(B), "KeyDown", New KeyEventArgs(Keys.A))
        Finally
            Cursor.Position = Point.Empty
        End Try
        Assert.Equal({"{X=30,Y=12}", "A"}, Got)
    End Sub
End Class
