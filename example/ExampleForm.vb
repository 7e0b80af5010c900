''' <summary>
''' The example: a form with three ucButtons set up as a caller would, and a label that shows
''' each ValueChanged.
''' </summary>
Public Class ExampleForm
    Inherits Form

    ''' <summary>
    ''' Power starts at 40, inside its user range of 10 to 80; a With initializer assigns its
    ''' properties in the order they are written.
    ''' </summary>
    Private WithEvents Power As New ucButton With {.Location = New Point(10, 10), .Size = New Size(200, 40),
        .ButtonText = "Power", .Value = 40, .UserMin = 10, .UserMax = 80}
    ''' <summary>
    ''' With Max at 1 the button has two states, and a face click toggles between 0 and 1, as
    ''' PointerTests expects.
    ''' </summary>
    Private WithEvents Shutter As New ucButton With {.Location = New Point(10, 60), .Size = New Size(200, 40),
        .ButtonText = "Shutter", .Max = 1, .OptionalOffText = "Shutter closed"}
    ''' <summary>
    ''' Max 2 gives the values 0, 1 and 2, one for each of the three names in ValueArray, so Value 1
    ''' paints as "Low".
    ''' </summary>
    Private WithEvents Mode As New ucButton With {.Location = New Point(10, 110), .Size = New Size(200, 40),
        .ButtonText = "Mode", .Max = 2, .ValueArray = "Off,Low,High", .Value = 1, .EditableValues = True}
    Private ValueLabel As New Label With {.Location = New Point(10, 160), .Size = New Size(200, 20)}

    Public Sub New()
        Text = "ucButton example"
        ClientSize = New Size(220, 190)
        Controls.AddRange({Power, Shutter, Mode, ValueLabel})
    End Sub

    ''' <summary>
    ''' One handler serves all three buttons: sender is cast back to ucButton to label the new value
    ''' with that button's caption. FromExternal is not used here.
    ''' </summary>
    Private Sub ShowValue(ByVal sender As Object, ByVal NewValue As Single, ByVal FromExternal As Boolean) Handles Power.ValueChanged, Shutter.ValueChanged, Mode.ValueChanged
        ValueLabel.Text = CType(sender, ucButton).ButtonText & ": " & NewValue
    End Sub

    ''' <summary>
    ''' Windows Forms needs a single-threaded apartment on the thread that runs its message loop.
    ''' </summary>
    <STAThread()>
    Shared Sub Main()
        Application.Run(New ExampleForm)
    End Sub
End Class
