''' <summary>
''' Sets Value and Active from code and checks the results. Covers the ValueChanged and
''' ActiveChanged arguments, clamping to the full and user ranges, wrapping past the ends, two-state
''' buttons that stay active, and Before events that cancel a change.
''' </summary>
Public Class StateTests
    <Fact>
    Public Sub ValueFromCodeRaisesValueChanged()
        Dim B = Place()
        Dim Changed As New List(Of String)
        AddHandler B.ValueChanged, Sub(sender As Object, NewValue As Single, FromExternal As Boolean) Changed.Add(NewValue & " " & FromExternal)
        B.ActiveOnChangeValue = True
        B.Value = 40
        ' Setting the same value again raises nothing. ValueFromExternal raises ValueChanged with
        ' FromExternal True even though the value is already 40.
        B.Value = 40
        B.ValueFromExternal = 40
        Assert.Equal({"40 False", "40 True"}, Changed)
        Assert.True(B.Active)
    End Sub

    <Fact>
    Public Sub ValuesAreKeptInRangeOrWrapped()
        Dim B = Place()
        B.Value = 150
        Assert.Equal(100.0F, B.Value)
        B.Value = -5
        Assert.Equal(0.0F, B.Value)
        B.UserMin = 10
        B.UserMax = 80
        B.Value = 5
        Assert.Equal(10.0F, B.Value)
        B.Value = 90
        Assert.Equal(80.0F, B.Value)
        ' Setting -1 for both ends turns the user range off. With wrapping on, 101 becomes 0 and
        ' -1 becomes 100.
        B.UserMin = -1
        B.UserMax = -1
        B.AllowScrollThroughtMinMax = True
        B.Value = 101
        Assert.Equal(0.0F, B.Value)
        B.Value = -1
        Assert.Equal(100.0F, B.Value)
    End Sub

    <Fact>
    Public Sub ActiveFromCodeRaisesActiveChanged()
        Dim B = Place()
        Dim Changed As New List(Of String)
        AddHandler B.ActiveChanged, Sub(sender As Object, NewValue As Boolean, FromExternal As Boolean) Changed.Add(NewValue & " " & FromExternal)
        B.Active = True
        B.ActiveFromExternal = False
        Assert.Equal({"True False", "False True"}, Changed)
        Assert.False(B.Active)
    End Sub

    <Fact>
    Public Sub TwoStateButtonsMapTheStateToTheirEnds()
        Dim B = Place()
        ' A button with Min 1 and Max 2, or one set to AlwaysInActiveState, stays active when
        ' Active is set to False.
        B.Max = 2
        B.Min = 1
        B.Active = False
        Assert.True(B.Active)
        B.Max = 100
        B.AlwaysInActiveState = True
        B.Active = False
        Assert.True(B.Active)
    End Sub

    <Fact>
    Public Sub BeforeEventsCancelTheChange()
        Dim B = Place()
        Dim Raised As Integer
        ' Cancel set in the Before handlers keeps the old value and state, and neither after-event
        ' is raised.
        AddHandler B.BeforeValueChanged, Sub(sender As Object, NewValue As Single, ByRef Cancel As Boolean, FromExternal As Boolean) Cancel = True
        AddHandler B.BeforeActiveChanged, Sub(sender As Object, NewValue As Boolean, ByRef Cancel As Boolean, FromExternal As Boolean) Cancel = True
        AddHandler B.ValueChanged, Sub() Raised += 1
        AddHandler B.ActiveChanged, Sub() Raised += 1
        B.Value = 40
        B.Active = True
        Assert.Equal(0.0F, B.Value)
        Assert.False(B.Active)
        Assert.Equal(0, Raised)
    End Sub
End Class
