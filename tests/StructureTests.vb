''' <summary>
''' Pins the marshalled byte size of each BassFX parameter structure. A changed field type or layout
''' then fails here as a size mismatch, before native code reads a structure of the wrong length.
''' </summary>
Public Class StructureTests

    <Fact>
    Public Sub EachStructureHasTheByteSizeNativeCodeReads()
        Assert.Equal(8, Marshal.SizeOf(GetType(BassFX.BASS_FX_DSPFLANGER)))
        Assert.Equal(8, Marshal.SizeOf(GetType(BassFX.BASS_FX_DSPECHO)))
        Assert.Equal(8, Marshal.SizeOf(GetType(BassFX.BASS_FX_DSPREVERB)))
        Assert.Equal(8, Marshal.SizeOf(GetType(BassFX.BASS_FX_DSPVOLUME)))
        Assert.Equal(24, Marshal.SizeOf(GetType(BassFX.BASS_FX_DSPPEAKEQ)))
        Assert.Equal(12, Marshal.SizeOf(GetType(BassFX.BASS_FX_DSPLPF)))
        Assert.Equal(12, Marshal.SizeOf(GetType(BassFX.BASS_FX_DSPCUT)))
        Assert.Equal(16, Marshal.SizeOf(GetType(BassFX.BASS_FX_DSPFLANGER2)))
        Assert.Equal(20, Marshal.SizeOf(GetType(BassFX.BASS_FX_DSPDAMP)))
        ' Six fields in 24 bytes means each field marshals as 4 bytes.
        Assert.Equal(24, Marshal.SizeOf(GetType(BassFX.BASS_FX_DSPAUTOWAH)))
        Assert.Equal(16, Marshal.SizeOf(GetType(BassFX.BASS_FX_DSPECHO2)))
        Assert.Equal(24, Marshal.SizeOf(GetType(BassFX.BASS_FX_DSPPHASER)))
        Assert.Equal(12, Marshal.SizeOf(GetType(BassFX.BASS_FX_DSPECHO21)))
    End Sub

End Class
