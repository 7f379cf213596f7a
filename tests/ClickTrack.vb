''' <summary>
''' The tests' input: a 16-bit stereo WAV of clicks, a 10 ms tone on each beat, written once, and
''' channels that Bass opens on it.
''' </summary>
Friend Module ClickTrack

    Public Const Bpm As Single = 128
    Public Const Rate As Integer = 11025
    Public Const Seconds As Integer = 6
    ''' <summary>
    ''' Write runs when the module is first used, so the file is written only once for all the
    ''' tests.
    ''' </summary>
    Public ReadOnly Path As String = Write()

    Private Function Write() As String
        Dim file As String = IO.Path.GetTempFileName()
        Dim frames As Integer = Rate * Seconds
        Using w As New IO.BinaryWriter(IO.File.Create(file))
            ' The RIFF size counts everything after this field: 36 header bytes plus 66150 frames
            ' * 4 = 264600 data bytes.
            w.Write(Text.Encoding.ASCII.GetBytes("RIFF")) : w.Write(36 + frames * 4)
            w.Write(Text.Encoding.ASCII.GetBytes("WAVEfmt ")) : w.Write(16) : w.Write(1S) : w.Write(2S)
            w.Write(Rate) : w.Write(Rate * 4) : w.Write(4S) : w.Write(16S)
            w.Write(Text.Encoding.ASCII.GetBytes("data")) : w.Write(frames * 4)
            For i As Integer = 0 To frames - 1
                ' One beat at 128 BPM is 60 / 128 = 0.46875 s. t is the time since the current
                ' beat began.
                Dim t As Double = (i / Rate) Mod (60 / Bpm)
                ' Only the first 10 ms of each beat carries the 1 kHz tone. The same sample goes
                ' to both channels.
                Dim sample As Short = If(t < 0.01, CShort(16000 * Math.Sin(2 * Math.PI * 1000 * t)), 0S)
                w.Write(sample) : w.Write(sample)
            Next
        End Using
        Return file
    End Function

    Public Function Open() As Integer
        Dim chan As Integer = Bass.BASS_StreamCreateFile(Bass.BassBool.BASSFALSE, Path, 0, 0, 0)
        Assert.NotEqual(0, chan)
        Return chan
    End Function

End Module
