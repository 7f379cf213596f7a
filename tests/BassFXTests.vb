''' <summary>
''' Exercises the BassFX declarations against channels opened on the ClickTrack WAV. The tests cover
''' the last-error code, DSP effects and their parameter structures, and tempo and reverse streams.
''' They also cover BPM detection by decoding and by callback, and the BPM conversions. Each test
''' opens its own channels, but the error code is shared state that each call sets.
''' </summary>
Public Class BassFXTests

    <Fact>
    Public Sub VersionAndErrorCodes()
        Assert.Equal(&H30002, BassFX.BASS_FX_GetVersion())
        Assert.Equal(0, BassFX.BASS_FX_TempoCreate(0, 0)) ' 0 is no channel
        Assert.Equal(BassFX.BASS_FX_ERROR_HANDLE, BassFX.BASS_FX_ErrorGetCode())
        Dim tempo As Integer = BassFX.BASS_FX_TempoCreate(ClickTrack.Open(), 0)
        ' A successful call sets the shared error code back to OK.
        Assert.Equal(BassFX.BASS_FX_OK, BassFX.BASS_FX_ErrorGetCode())
        BassFX.BASS_FX_Free()
        ' After BASS_FX_Free the tempo handle made above is no longer valid, so the call fails
        ' with the handle error.
        Assert.Equal(Bass.BassBool.BASSFALSE, BassFX.BASS_FX_TempoSet(tempo, 10, 0, 0))
        Assert.Equal(BassFX.BASS_FX_ERROR_HANDLE, BassFX.BASS_FX_ErrorGetCode())
    End Sub

    <Fact>
    Public Sub DspEffectKeepsItsParametersUntilRemoved()
        Dim chan As Integer = ClickTrack.Open()
        Dim echo As New BassFX.BASS_FX_DSPECHO With {.fLevel = 0.5F, .lDelay = 300}
        Dim back As BassFX.BASS_FX_DSPECHO
        Assert.Equal(Bass.BassBool.BASSTRUE, BassFX.BASS_FX_DSP_Set(chan, BassFX.DSPFX.BASS_FX_DSPFX_ECHO, 0))
        Assert.Equal(1, BassFX.BASS_FX_DSP_SetParameters(chan, BassFX.DSPFX.BASS_FX_DSPFX_ECHO, echo))
        Assert.Equal(1, BassFX.BASS_FX_DSP_GetParameters(chan, BassFX.DSPFX.BASS_FX_DSPFX_ECHO, back))
        Assert.Equal(echo, back)
        ' This checks the IntPtr overloads. The buffer is sized from the marshalled structure, so
        ' the native side reads and writes exactly one BASS_FX_DSPECHO.
        Dim buffer As IntPtr = Marshal.AllocHGlobal(Marshal.SizeOf(echo))
        echo.lDelay = 100
        Marshal.StructureToPtr(echo, buffer, False)
        Assert.Equal(1, BassFX.BASS_FX_DSP_SetParameters(chan, BassFX.DSPFX.BASS_FX_DSPFX_ECHO, buffer))
        Assert.Equal(1, BassFX.BASS_FX_DSP_GetParameters(chan, BassFX.DSPFX.BASS_FX_DSPFX_ECHO, back))
        Assert.Equal(echo, back)
        ' The buffer is zeroed first, so the next assertion can only pass if GetParameters wrote
        ' the stored values into it.
        Marshal.StructureToPtr(New BassFX.BASS_FX_DSPECHO, buffer, False)
        Assert.Equal(1, BassFX.BASS_FX_DSP_GetParameters(chan, BassFX.DSPFX.BASS_FX_DSPFX_ECHO, buffer))
        Assert.Equal(echo, Marshal.PtrToStructure(Of BassFX.BASS_FX_DSPECHO)(buffer))
        Marshal.FreeHGlobal(buffer)
        ' Reset succeeds while the effect is set on the channel, and fails once Remove has taken
        ' it off.
        Assert.Equal(Bass.BassBool.BASSTRUE, BassFX.BASS_FX_DSP_Reset(chan, BassFX.DSPFX.BASS_FX_DSPFX_ECHO))
        Assert.Equal(Bass.BassBool.BASSTRUE, BassFX.BASS_FX_DSP_Remove(chan, BassFX.DSPFX.BASS_FX_DSPFX_ECHO))
        Assert.Equal(Bass.BassBool.BASSFALSE, BassFX.BASS_FX_DSP_Reset(chan, BassFX.DSPFX.BASS_FX_DSPFX_ECHO))
    End Sub

    <Fact>
    Public Sub EveryParameterStructureRoundTripsThroughItsOverload()
        RoundTrip(BassFX.DSPFX.BASS_FX_DSPFX_FLANGER, New BassFX.BASS_FX_DSPFLANGER With {.fWetDry = 1, .fSpeed = 2})
        RoundTrip(BassFX.DSPFX.BASS_FX_DSPFX_ECHO, New BassFX.BASS_FX_DSPECHO With {.fLevel = 1, .lDelay = 2})
        RoundTrip(BassFX.DSPFX.BASS_FX_DSPFX_REVERB, New BassFX.BASS_FX_DSPREVERB With {.fLevel = 1, .lDelay = 2})
        RoundTrip(BassFX.DSPFX.BASS_FX_DSPFX_VOLUME, New BassFX.BASS_FX_DSPVOLUME With {.fLeft = 1, .fRight = 2})
        RoundTrip(BassFX.DSPFX.BASS_FX_DSPFX_PEAKEQ, New BassFX.BASS_FX_DSPPEAKEQ With {.lBand = 1, .lFreq = 2, .fBandwidth = 3, .fQ = 4, .fCenter = 5, .fGain = 6})
        RoundTrip(BassFX.DSPFX.BASS_FX_DSPFX_LPF, New BassFX.BASS_FX_DSPLPF With {.lFreq = 1, .fResonance = 2, .fCutOffFreq = 3})
        RoundTrip(BassFX.DSPFX.BASS_FX_DSPFX_CUT, New BassFX.BASS_FX_DSPCUT With {.lCutsPerBeat = 1, .fBPM = 2, .lFreq = 3})
        RoundTrip(BassFX.DSPFX.BASS_FX_DSPFX_FLANGER2, New BassFX.BASS_FX_DSPFLANGER2 With {.fDelay = 1, .lFreq = 2, .fBPM = 3, .fWetDry = 4})
        RoundTrip(BassFX.DSPFX.BASS_FX_DSPFX_DAMP, New BassFX.BASS_FX_DSPDAMP With {.lTarget = 1, .lQuiet = 2, .fRate = 3, .fGain = 4, .lDelay = 5})
        RoundTrip(BassFX.DSPFX.BASS_FX_DSPFX_AUTOWAH, New BassFX.BASS_FX_DSPAUTOWAH With {.dDryMix = 1, .dWetMix = 2, .dFeedback = 3, .dRate = 4, .dRange = 5, .dFreq = 6})
        RoundTrip(BassFX.DSPFX.BASS_FX_DSPFX_ECHO2, New BassFX.BASS_FX_DSPECHO2 With {.dDryMix = 1, .dWetMix = 2, .dFeedback = 3, .dDelay = 4})
        RoundTrip(BassFX.DSPFX.BASS_FX_DSPFX_PHASER, New BassFX.BASS_FX_DSPPHASER With {.dDryMix = 1, .dWetMix = 2, .dFeedback = 3, .dRate = 4, .dRange = 5, .dFreq = 6})
        RoundTrip(BassFX.DSPFX.BASS_FX_DSPFX_ECHO21, New BassFX.BASS_FX_DSPECHO21 With {.dDryMix = 1, .dWetMix = 2, .dDelay = 3})
    End Sub

    ''' <summary>
    ''' par and back are Objects, so each call picks its overload by the structure's type at run time.
    ''' </summary>
    Private Shared Sub RoundTrip(ByVal fx As BassFX.DSPFX, ByVal par As Object)
        ' A fresh channel per structure means no effect from an earlier RoundTrip call is set on
        ' it.
        Dim chan As Integer = ClickTrack.Open()
        ' This default instance of the same structure type has every field at zero, so equality
        ' with par proves the values were copied back.
        Dim back As Object = Activator.CreateInstance(par.GetType())
        Assert.Equal(Bass.BassBool.BASSTRUE, BassFX.BASS_FX_DSP_Set(chan, fx, 0))
        Assert.Equal(1, BassFX.BASS_FX_DSP_SetParameters(chan, fx, par))
        Assert.Equal(1, BassFX.BASS_FX_DSP_GetParameters(chan, fx, back))
        Assert.Equal(par, back)
    End Sub

    <Fact>
    Public Sub TempoStreamKeepsItsSettingsAndScalesTime()
        Dim chan As Integer = ClickTrack.Open()
        Dim tempo As Integer = BassFX.BASS_FX_TempoCreate(chan, BassFX.BASS_FX_TEMPO_QUICKSEEK)
        Dim value, pitch As Single, rate As Integer
        Assert.Equal(Bass.BassBool.BASSTRUE, BassFX.BASS_FX_TempoSet(tempo, 25, 0, -100))
        Assert.Equal(Bass.BassBool.BASSTRUE, BassFX.BASS_FX_TempoGet(tempo, value, rate, pitch))
        ' The integer rate is widened to Single, so both arrays compare element by element as
        ' Singles.
        Assert.Equal({25.0F, ClickTrack.Rate, 0.0F}, {value, rate, pitch})
        ' At +25% tempo, 10 seconds of source lasts 10 / 1.25 = 8 seconds, checked to 3 decimal
        ' places.
        Assert.Equal(8.0F, BassFX.BASS_FX_TempoGetApproxSeconds(tempo, 10), 3)
        ' The approximate percentage is 100 plus the 25 set above.
        Assert.Equal(125.0F, BassFX.BASS_FX_TempoGetApproxPercents(tempo), 3)
        Assert.Equal(tempo, BassFX.BASS_FX_TempoGetResampledHandle(chan))
        Assert.Equal(Bass.BassBool.BASSTRUE, BassFX.BASS_FX_TempoStopAndFlush(tempo))
        ' Using the tempo stream itself as a source fails with the NODECODE error.
        Assert.Equal(0, BassFX.BASS_FX_TempoCreate(tempo, 0))
        Assert.Equal(BassFX.BASS_FX_ERROR_NODECODE, BassFX.BASS_FX_ErrorGetCode())
        BassFX.BASS_FX_TempoFree(tempo)
        ' Once the tempo stream is freed, the source channel no longer reports a resampled handle.
        Assert.Equal(0, BassFX.BASS_FX_TempoGetResampledHandle(chan))
    End Sub

    <Fact>
    Public Sub ReversePositionStaysInsideTheData()
        Dim fx As New BassFX
        Dim chan As Integer = ClickTrack.Open()
        Dim reversed As Integer = BassFX.BASS_FX_ReverseCreate(chan, 2, 1, 0)
        Assert.NotEqual(0, reversed)
        Assert.Equal(reversed, BassFX.BASS_FX_ReverseGetReversedHandle(chan))
        Assert.Equal(1, fx.BASS_FX_ReverseSetPosition(reversed, 1000))
        ' The click track's data is 11025 * 6 * 4 = 264600 bytes. Adding one 4-byte frame gives
        ' 264604, past the end, so the position is refused.
        Assert.Equal(0, fx.BASS_FX_ReverseSetPosition(reversed, ClickTrack.Rate * ClickTrack.Seconds * 4 + 4))
        BassFX.BASS_FX_ReverseFree(reversed)
        Assert.Equal(0, BassFX.BASS_FX_ReverseGetReversedHandle(chan))
    End Sub

    <Fact>
    Public Sub DecodingFindsTheBpmAndReportsProgress()
        Dim fx As New BassFX
        ' The progress callback records each percentage it is given in fx.CurPercent. Once
        ' decoding is done, the last value must be 100.
        Dim bpm As Single = BassFX.BASS_FX_BPM_DecodeGet(ClickTrack.Open(), 0, 0, 0, 0, AddressOf fx.BPMPROCESSPROC)
        ' A 2% tolerance on 128 allows from 125.44 to 130.56.
        Assert.InRange(bpm, ClickTrack.Bpm * 0.98, ClickTrack.Bpm * 1.02)
        Assert.Equal(100.0F, fx.CurPercent)
    End Sub

    <Fact>
    Public Sub CallbackGivesTheBpmUntilFreed()
        Dim fx As New BassFX
        Dim chan As Integer = ClickTrack.Open()
        Assert.Equal(1, BassFX.BASS_FX_BPM_CallbackSet(chan, AddressOf fx.BPMPROC, 3, 0, 0))
        ' The detected BPM is already delivered through fx.BPMPROC by the time CallbackSet
        ' returns.
        Assert.True(fx.BPMIsDone)
        Assert.InRange(fx.CurBPM, ClickTrack.Bpm * 0.98, ClickTrack.Bpm * 1.02)
        Assert.Equal(1, BassFX.BASS_FX_BPM_CallbackReset(chan))
        BassFX.BASS_FX_BPM_Free(chan)
        ' After BASS_FX_BPM_Free, the channel has no BPM callback left to reset.
        Assert.Equal(0, BassFX.BASS_FX_BPM_CallbackReset(chan))
    End Sub

    <Fact>
    Public Sub BpmConvertsAndDoublesOnce()
        Dim chan As Integer = ClickTrack.Open()
        ' The BPM is doubled here to match what BASS_FX_BPM_X2 returns.
        Dim bpm As Single = BassFX.BASS_FX_BPM_DecodeGet(chan, 0, 0, 0, 0, Nothing) * 2
        Assert.Equal(bpm, BassFX.BASS_FX_BPM_X2(chan))
        ' Doubling is allowed once per channel. A second call returns -1 and sets the BPMX2 error.
        Assert.Equal(-1.0F, BassFX.BASS_FX_BPM_X2(chan))
        Assert.Equal(BassFX.BASS_FX_ERROR_BPMX2, BassFX.BASS_FX_ErrorGetCode())
        ' The conversions use the doubled value as the channel's BPM at its own rate. Twice the
        ' sample rate then gives twice that BPM, compared to 2 decimal places.
        Assert.Equal(bpm * 2, BassFX.BASS_FX_BPM_Frequency2BPM(chan, ClickTrack.Rate * 2), 2)
        Assert.Equal(ClickTrack.Rate * 2, BassFX.BASS_FX_BPM_2Frequency(chan, bpm * 2))
        ' 50 percent halves the BPM, and the reverse conversion gives 50 back.
        Assert.Equal(bpm / 2, BassFX.BASS_FX_BPM_Percents2BPM(chan, 50), 2)
        Assert.Equal(50.0F, BassFX.BASS_FX_BPM_2Percents(chan, bpm / 2), 2)
    End Sub

End Class
