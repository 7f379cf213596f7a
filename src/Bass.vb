''' <summary>
''' Wrapper over bass.dll, with only what BassFX and BassEnc need: the native BOOL their
''' declarations return, and a decoding channel from a file to hand them.
''' </summary>
Public Class Bass

#Region "DECLARES"

    'DllImportSTREAM
    ''' <summary>
    ''' Returns the new channel's handle, 0 on failure.
    ''' </summary>
    <System.Runtime.InteropServices.DllImport("bass.dll")> Shared Function BASS_StreamCreateFile(ByVal mem As BassBool, ByVal file As String, ByVal offset As Integer, ByVal length As Integer, ByVal flags As Integer) As Integer
    End Function

#End Region

#Region "ENUMERATIONS"

    Public Enum BassBool
        BASSFALSE = 0
        BASSTRUE = 1
    End Enum

#End Region

End Class
