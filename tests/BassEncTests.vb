''' <summary>
''' Checks BassEnc's encoder against a ClickTrack channel. The command receives the channel as a
''' complete WAV file, or without its header when BASS_ENCODE_NOHEAD is given. An encoder can also
''' be started with a callback, and an empty command line is refused.
''' </summary>
Public Class BassEncTests

    <Fact>
    Public Sub EncoderReadsTheChannelAsWav()
        Dim chan As Integer = ClickTrack.Open()
        Dim out As String = IO.Path.GetTempFileName()
        Dim command As String = "cat > '" & out & "'"
        Dim wav As Byte() = IO.File.ReadAllBytes(ClickTrack.Path)
        Assert.Equal(Bass.BassBool.BASSTRUE, BassEnc.BASS_Encode_Start(chan, command, 0, Nothing, 0))
        Assert.Equal(Bass.BassBool.BASSTRUE, BassEnc.BASS_Encode_IsActive(chan))
        Assert.Equal(Bass.BassBool.BASSTRUE, BassEnc.BASS_Encode_Stop(chan))
        ' The file that cat wrote must match the click track byte for byte. This shows the encoder
        ' wrote the WAV header and then all of the sample data.
        Assert.Equal(wav, IO.File.ReadAllBytes(out))

        Assert.Equal(Bass.BassBool.BASSTRUE, BassEnc.BASS_Encode_Start(chan, command, BassEnc.BASS_ENCODE_STARTFLAGS.BASS_ENCODE_NOHEAD, Nothing, 0))
        Assert.Equal(Bass.BassBool.BASSTRUE, BassEnc.BASS_Encode_Stop(chan))
        ' ClickTrack's header is 44 bytes: 12 for the RIFF part, 24 for fmt and 8 for the data
        ' chunk's tag and size. Without the header, the output is the file minus those bytes. The
        ' second command's > replaced the first output.
        Assert.Equal(wav.Skip(44), IO.File.ReadAllBytes(out))
        IO.File.Delete(out)

        Dim enc As New BassEnc
        Dim proc As BassEnc.ENCODEPROC_handler = AddressOf enc.ENCODEPROC
        Assert.Equal(Bass.BassBool.BASSTRUE, BassEnc.BASS_Encode_Start(chan, "cat", 0, proc, 0))
        Assert.Equal(Bass.BassBool.BASSTRUE, BassEnc.BASS_Encode_Stop(chan))
        ' This keeps the delegate reachable until both native calls are done, so the garbage
        ' collector cannot collect it while native code may still call it.
        GC.KeepAlive(proc)
        Assert.Equal(Bass.BassBool.BASSFALSE, BassEnc.BASS_Encode_Start(chan, "", 0, Nothing, 0))
    End Sub

End Class
