''' <summary>
''' Declares the bassenc.dll calls that start, query and stop an encoder on a channel, along with
''' the callback delegate and flag values they take; the channel handle links the three calls.
''' </summary>
Public Class BassEnc

#Region "DECLARES"

    'DllImportENCODE
    <System.Runtime.InteropServices.DllImport("bassenc.dll")> _
    Shared Function BASS_Encode_Start(ByVal chan As Integer, _
            <System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.VBByRefStr)> ByRef cmdline As String, _
            ByVal flags As BASS_ENCODE_STARTFLAGS, ByVal proc As ENCODEPROC_handler, ByVal user As Int32) As Bass.BassBool
    End Function

    <System.Runtime.InteropServices.DllImport("bassenc.dll")> Shared Function BASS_Encode_IsActive(ByVal chan As Integer) As Bass.BassBool
    End Function
    <System.Runtime.InteropServices.DllImport("bassenc.dll")> Shared Function BASS_Encode_Stop(ByVal chan As Integer) As Bass.BassBool
    End Function

#End Region

#Region "DELEGATES"

    ''' <summary>
    ''' Native code holds only a function pointer, so the delegate passed to BASS_Encode_Start must
    ''' stay referenced in managed code while encoding runs.
    ''' </summary>
    Public Delegate Sub ENCODEPROC_handler(ByVal channel As Integer, ByVal buffer As Integer, ByVal length As Integer, ByVal user As Integer)

#End Region

#Region "CALLBACKS"

    Public Sub ENCODEPROC(ByVal channel As Integer, ByVal buffer As Integer, ByVal length As Integer, ByVal user As Integer)

    End Sub

#End Region

#Region "ENUMERATIONS"
    Public Const BASS_ENCODE_NOHEAD As Short = 1
    Public Const BASS_ENCODE_FP_8BIT As Short = 2
    Public Const BASS_ENCODE_FP_16BIT As Short = 4
    Public Const BASS_ENCODE_FP_24BIT As Short = 6

    ''' <summary>
    ''' FP_24BIT (6) equals FP_8BIT Or FP_16BIT (2 Or 4), so the float sizes are not independent
    ''' bits; NOHEAD Or FP_16BIT gives 5.
    ''' </summary>
    Public Enum BASS_ENCODE_STARTFLAGS As Short
        BASS_ENCODE_NOHEAD = 1 'don't send a WAV header to the encoder
        BASS_ENCODE_FP_8BIT = 2 '8-bit floating-point
        BASS_ENCODE_FP_16BIT = 4 '16-bit floating-point
        BASS_ENCODE_FP_24BIT = 6 '24-bit floating-point
    End Enum


#End Region

End Class
