''' <summary>
''' Detects the BPM of a 16-bit PCM WAV file, makes a tempo stream of it and feeds the file's channel
''' to an encoder's command line. Arguments: the file, the tempo change in percent (default 10) and
''' the command line (default: write it to out.wav).
''' </summary>
Module Program

    Function Main(ByVal args As String()) As Integer
        If args.Length = 0 Then
            Console.WriteLine("usage: BassLib2.Example file.wav [tempo percent] [encoder command line]")
            Return 1
        End If
        Dim tempoPercent As Single = If(args.Length > 1, CSng(Val(args(1))), 10)
        Dim command As String = If(args.Length > 2, args(2), "cat > out.wav")

        Dim chan As Integer = Bass.BASS_StreamCreateFile(Bass.BassBool.BASSFALSE, args(0), 0, 0, 0)
        If chan = 0 Then
            Console.WriteLine("Can't open " & args(0) & ": not a readable 16-bit PCM WAV file.")
            Return 1
        End If

        Dim fx As New BassFX
        Dim bpm As Single = BassFX.BASS_FX_BPM_DecodeGet(chan, 0, 0, 0, 0, AddressOf fx.BPMPROCESSPROC)
        Console.WriteLine("BPM: " & bpm.ToString("0.0") & " (" & fx.CurPercent & "% decoded)")

        Dim tempo As Integer = BassFX.BASS_FX_TempoCreate(chan, 0)
        BassFX.BASS_FX_TempoSet(tempo, tempoPercent, 0, -100)
        Dim newBpm As Single = BassFX.BASS_FX_BPM_Percents2BPM(chan, BassFX.BASS_FX_TempoGetApproxPercents(tempo))
        Console.WriteLine("BPM at tempo " & tempoPercent.ToString("+0;-0") & "%: " & newBpm.ToString("0.0"))

        If BassEnc.BASS_Encode_Start(chan, command, 0, Nothing, 0) = Bass.BassBool.BASSFALSE Then
            Console.WriteLine("The encoder did not start: " & command)
            Return 1
        End If
        If BassEnc.BASS_Encode_Stop(chan) = Bass.BassBool.BASSFALSE Then
            Console.WriteLine("The encoder did not stop: " & command)
            Return 1
        End If
        Console.WriteLine("Encoded the file through: " & command)
        Return 0
    End Function

End Module
