Imports System.Reflection
Imports System.Threading

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Places a ucButton on a shown form, as a program does, and reaches what the form's message loop
''' would: the inner PictureBox's own events, the timers and the painted picture.
''' </summary>
Module Host
    Private LastForm As Form

    Function Place() As ucButton
        If LastForm IsNot Nothing Then LastForm.Dispose()
        LastForm = New Form With {.StartPosition = FormStartPosition.Manual, .Location = New Point(50, 50), .ClientSize = New Size(180, 60)}
        Dim B As New ucButton With {.Location = New Point(10, 10), .Size = New Size(160, 40)}
        LastForm.Controls.Add(B)
        LastForm.Show()
        Return B
    End Function

    Function Pic(ByVal B As ucButton) As PictureBox
        Return CType(B.Controls(0), PictureBox)
    End Function

    Function Pixel(ByVal B As ucButton, ByVal X As Integer, ByVal Y As Integer) As Integer
        Return CType(Pic(B).Image, Bitmap).GetPixel(X, Y).ToArgb
    End Function

    ''' <summary>
    ''' Raises a control's own event the way Windows Forms does for a message, through its OnName method.
    ''' </summary>
    Sub Raise(ByVal C As Control, ByVal Name As String, ByVal E As EventArgs)
        GetType(Control).GetMethod("On" & Name, BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(C, {E})
    End Sub

    Sub Mouse(ByVal B As ucButton, ByVal Name As String, ByVal Button As MouseButtons, ByVal X As Integer, ByVal Y As Integer)
        Raise(Pic(B), Name, New MouseEventArgs(Button, 1, X, Y, 0))
    End Sub

    ''' <summary>
    ''' The options menu that the designer builds, which a right click shows.
    ''' </summary>
    Function OptionsMenu(ByVal B As ucButton) As ContextMenuStrip
        Return CType(GetType(ucButton).GetProperty("ContextMenuStripOptions", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(B), ContextMenuStrip)
    End Function

    ''' <summary>
    ''' Runs the message loop for a while, so that the control's timers tick.
    ''' </summary>
    Sub Pump(ByVal Milliseconds As Integer)
        Dim Until As Date = Now.AddMilliseconds(Milliseconds)
        Do While Now < Until
            Application.DoEvents()
            Thread.Sleep(5)
        Loop
    End Sub
End Module
