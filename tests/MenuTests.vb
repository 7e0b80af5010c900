''' <summary>
''' Checks the right-click menus. The options menu edits the value and the user range and resets to
''' DefaultValue. A ValueArray button lists its names, lets the user pick one and edit them. A
''' caller's menu replaces the options menu until it is set back to Nothing.
''' </summary>
Public Class MenuTests
    <Fact>
    Public Sub OptionsMenuResetsAndSetsValueAndUserRange()
        Dim B = Place()
        Dim Menu = OptionsMenu(B)
        Dim Changes As Integer
        B.DefaultValue = 30
        B.Value = 40
        ' The handler is added after the setup, so Changes counts only changes made through the
        ' menu.
        AddHandler B.ValueChanged, Sub() Changes += 1
        Mouse(B, "MouseUp", MouseButtons.Right, 80, 10)
        Assert.True(Menu.Visible)
        ' Each item after the first holds a text box as its first drop-down item. The test uses
        ' them in this order: value, user minimum, user maximum.
        Dim Boxes = Menu.Items.OfType(Of ToolStripMenuItem).Skip(1).Select(Function(Item) Item.DropDownItems(0)).ToList
        ' Empty text is expected to leave the value alone and raise no ValueChanged.
        Boxes(0).Text = ""
        Assert.Equal(0, Changes)
        Boxes(0).Text = "25"
        Assert.Equal(25.0F, B.Value)
        Boxes(1).Text = "10"
        Boxes(2).Text = "80"
        Assert.Equal({10.0F, 80.0F}, {B.UserMin, B.UserMax})
        ' The first item resets Value to DefaultValue, here 30.
        Menu.Items(0).PerformClick()
        Assert.Equal(30.0F, B.Value)
        Menu.Close()
    End Sub

    <Fact>
    Public Sub ValueListIsPickedAndRenamedFromTheMenu()
        Dim B = Place()
        Dim Painted As String = Nothing
        Dim Edits As String = ""
        AddHandler B.BeforeValueIsPainted, Sub(sender As Object, ByRef NewValue As String) Painted = NewValue
        AddHandler B.EditStart, Sub() Edits &= "start "
        AddHandler B.EditEnd, Sub() Edits &= "end"
        B.Max = 3
        B.Min = 1
        B.ValueArray = "Off,Low,High"
        B.EditableValues = True
        ' With Min 1, Value 2 is the second name, "Low", so a name's index is Value minus Min.
        B.Value = 2
        Assert.Equal("Low", Painted)
        Mouse(B, "MouseUp", MouseButtons.Right, 80, 10)
        Dim Menu = B.ButtonContextMenuStrip
        Assert.True(Menu.Visible)
        Assert.Equal({"Off", "Low", "High", "EDIT"}, Menu.Items.Cast(Of ToolStripItem).Select(Function(I) I.Text))
        ' Picking "High", at index 2, gives Value 1 + 2 = 3 and also makes the button active.
        Menu.Items(2).PerformClick()
        Assert.Equal(3.0F, B.Value)
        Assert.True(B.Active)
        ' The first EDIT click starts editing and raises EditStart. The second click ends it,
        ' raises EditEnd and writes the renamed items back as a comma-separated ValueArray.
        Menu.Items(3).PerformClick()
        Menu.Items(1).Text = "Mid"
        Menu.Items(3).PerformClick()
        Assert.Equal("Off,Mid,High", B.ValueArray)
        Assert.Equal("start end", Edits)
        Menu.Close()
    End Sub

    <Fact>
    Public Sub CallersMenuReplacesOptionsMenu()
        Dim B = Place()
        Dim Mine As New ContextMenuStrip
        Mine.Items.Add("Mine")
        B.ButtonContextMenuStrip = Mine
        Mouse(B, "MouseUp", MouseButtons.Right, 80, 10)
        Assert.True(Mine.Visible)
        Assert.False(OptionsMenu(B).Visible)
        ' The caller's menu is disposed before the reference is cleared, and the built-in options
        ' menu is expected to return.
        Mine.Dispose()
        B.ButtonContextMenuStrip = Nothing
        Mouse(B, "MouseUp", MouseButtons.Right, 80, 10)
        Assert.True(OptionsMenu(B).Visible)
        OptionsMenu(B).Close()
    End Sub
End Class
