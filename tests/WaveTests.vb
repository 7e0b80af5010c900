''' <summary>
''' The first PlayWave call should read the embedded resource stream to its end. A second call on
''' the rewound stream should leave it unread.
''' </summary>
Public Class WaveTests
    <Fact>
    Public Sub PlayWavePlaysTheStreamOnce()
        Dim B = Place()
        Dim Wave = CType(GetType(WaveTests).Assembly.GetManifestResourceStream("tone.wav"), IO.UnmanagedMemoryStream)
        B.PlayWave(Wave)
        Pump(500)
        Assert.Equal(Wave.Length, Wave.Position)
        Wave.Position = 0
        B.PlayWave(Wave)
        Pump(300)
        Assert.Equal(0L, Wave.Position)
    End Sub
End Class
