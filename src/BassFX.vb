''' <summary>
''' Exposes bass_fx.dll to VB: DSP effects on a channel, tempo and reverse streams built from a
''' source channel, and beats-per-minute detection, along with the enum, parameter structures, flags
''' and error codes those calls use. An effect is picked by a DSPFX value, attached with
''' BASS_FX_DSP_Set, and tuned through the SetParameters or GetParameters overload whose structure
''' fits that effect. BPM results come back through BPMPROC and BPMPROCESSPROC, which store them in
''' the public fields CurBPM, CurPercent and BPMIsDone for callers to read.
''' BASS_FX_ReverseSetPosition wraps the native position call so callers can pass one Integer.
''' </summary>
Public Class BassFX

#Region "DECLARES"

    'DllImportINIT
    <System.Runtime.InteropServices.DllImport("bass_fx.dll")> Shared Function BASS_FX_GetVersion() As Integer
    End Function

    'DllImportCLEANUP
    <System.Runtime.InteropServices.DllImport("bass_fx.dll")> Shared Sub BASS_FX_Free()
    End Sub

    'DllImportERROR
    <System.Runtime.InteropServices.DllImport("bass_fx.dll")> Shared Function BASS_FX_ErrorGetCode() As Integer
    End Function

    'DllImportDSP
    <System.Runtime.InteropServices.DllImport("bass_fx.dll")> Shared Function BASS_FX_DSP_Set(ByVal handle As Integer, ByVal dsp_fx As DSPFX, ByVal priority As Integer) As Bass.BassBool
    End Function

    ''' <summary>
    ''' Pass the same handle and DSPFX value that were given to BASS_FX_DSP_Set.
    ''' </summary>
    <System.Runtime.InteropServices.DllImport("bass_fx.dll")> Shared Function BASS_FX_DSP_Remove(ByVal handle As Integer, ByVal dsp_fx As DSPFX) As Bass.BassBool
    End Function

    ''' <summary>
    ''' The par argument is passed ByVal, so native code gets the address the IntPtr holds: the
    ''' caller's unmanaged buffer of parameters.
    ''' </summary>
    <System.Runtime.InteropServices.DllImport("bass_fx.dll")> Shared Function BASS_FX_DSP_SetParameters(ByVal handle As Integer, ByVal dsp_fx As DSPFX, ByVal par As IntPtr) As Integer
    End Function
    ''' <summary>
    ''' Native code receives only the address of this structure, so it can tell the layout only from
    ''' dsp_fx: pass BASS_FX_DSPFX_FLANGER with a BASS_FX_DSPFLANGER, and likewise for each typed
    ''' overload below.
    ''' </summary>
    <System.Runtime.InteropServices.DllImport("bass_fx.dll")> Shared Function BASS_FX_DSP_SetParameters(ByVal handle As Integer, ByVal dsp_fx As DSPFX, ByRef par As BASS_FX_DSPFLANGER) As Integer
    End Function
    ''' <summary>
    ''' ByRef makes the marshaller pass a pointer to fLevel and lDelay, 8 bytes in declaration
    ''' order.
    ''' </summary>
    <System.Runtime.InteropServices.DllImport("bass_fx.dll")> Shared Function BASS_FX_DSP_SetParameters(ByVal handle As Integer, ByVal dsp_fx As DSPFX, ByRef par As BASS_FX_DSPECHO) As Integer
    End Function
    ''' <summary>
    ''' BASS_FX_DSPREVERB has the same fields as BASS_FX_DSPECHO but is a separate type, so overload
    ''' resolution picks this declaration for it.
    ''' </summary>
    <System.Runtime.InteropServices.DllImport("bass_fx.dll")> Shared Function BASS_FX_DSP_SetParameters(ByVal handle As Integer, ByVal dsp_fx As DSPFX, ByRef par As BASS_FX_DSPREVERB) As Integer
    End Function
    <System.Runtime.InteropServices.DllImport("bass_fx.dll")> Shared Function BASS_FX_DSP_SetParameters(ByVal handle As Integer, ByVal dsp_fx As DSPFX, ByRef par As BASS_FX_DSPVOLUME) As Integer
    End Function
    'New DSPs added BASS 2.2
    <System.Runtime.InteropServices.DllImport("bass_fx.dll")> Shared Function BASS_FX_DSP_SetParameters(ByVal handle As Integer, ByVal dsp_fx As DSPFX, ByRef par As BASS_FX_DSPPEAKEQ) As Integer
    End Function
    ''' <summary>
    ''' The overloads differ only in structure type; VB picks one at compile time from the
    ''' argument's declared type, and an argument whose type has no overload is rejected before any
    ''' native call.
    ''' </summary>
    <System.Runtime.InteropServices.DllImport("bass_fx.dll")> Shared Function BASS_FX_DSP_SetParameters(ByVal handle As Integer, ByVal dsp_fx As DSPFX, ByRef par As BASS_FX_DSPLPF) As Integer
    End Function
    <System.Runtime.InteropServices.DllImport("bass_fx.dll")> Shared Function BASS_FX_DSP_SetParameters(ByVal handle As Integer, ByVal dsp_fx As DSPFX, ByRef par As BASS_FX_DSPCUT) As Integer
    End Function
    <System.Runtime.InteropServices.DllImport("bass_fx.dll")> Shared Function BASS_FX_DSP_SetParameters(ByVal handle As Integer, ByVal dsp_fx As DSPFX, ByRef par As BASS_FX_DSPFLANGER2) As Integer
    End Function
    <System.Runtime.InteropServices.DllImport("bass_fx.dll")> Shared Function BASS_FX_DSP_SetParameters(ByVal handle As Integer, ByVal dsp_fx As DSPFX, ByRef par As BASS_FX_DSPDAMP) As Integer
    End Function
    <System.Runtime.InteropServices.DllImport("bass_fx.dll")> Shared Function BASS_FX_DSP_SetParameters(ByVal handle As Integer, ByVal dsp_fx As DSPFX, ByRef par As BASS_FX_DSPAUTOWAH) As Integer
    End Function
    'New DSPs added BASS 2.3
    <System.Runtime.InteropServices.DllImport("bass_fx.dll")> Shared Function BASS_FX_DSP_SetParameters(ByVal handle As Integer, ByVal dsp_fx As DSPFX, ByRef par As BASS_FX_DSPECHO2) As Integer
    End Function
    ''' <summary>
    ''' BASS_FX_DSPPHASER has the same six Single fields as BASS_FX_DSPAUTOWAH; the DSPFX value, not
    ''' the layout, tells the two apart.
    ''' </summary>
    <System.Runtime.InteropServices.DllImport("bass_fx.dll")> Shared Function BASS_FX_DSP_SetParameters(ByVal handle As Integer, ByVal dsp_fx As DSPFX, ByRef par As BASS_FX_DSPPHASER) As Integer
    End Function
    <System.Runtime.InteropServices.DllImport("bass_fx.dll")> Shared Function BASS_FX_DSP_SetParameters(ByVal handle As Integer, ByVal dsp_fx As DSPFX, ByRef par As BASS_FX_DSPECHO21) As Integer
    End Function

    ''' <summary>
    ''' Same pointer rule as the IntPtr SetParameters overload: native code fills the caller's buffer.
    ''' </summary>
    <System.Runtime.InteropServices.DllImport("bass_fx.dll")> Shared Function BASS_FX_DSP_GetParameters(ByVal handle As Integer, ByVal dsp_fx As DSPFX, ByVal par As IntPtr) As Integer
    End Function
    ''' <summary>
    ''' ByRef lets native code write into the caller's structure, which is how GetParameters returns
    ''' values; the same structure-to-effect pairing as SetParameters applies.
    ''' </summary>
    <System.Runtime.InteropServices.DllImport("bass_fx.dll")> Shared Function BASS_FX_DSP_GetParameters(ByVal handle As Integer, ByVal dsp_fx As DSPFX, ByRef par As BASS_FX_DSPFLANGER) As Integer
    End Function
    <System.Runtime.InteropServices.DllImport("bass_fx.dll")> Shared Function BASS_FX_DSP_GetParameters(ByVal handle As Integer, ByVal dsp_fx As DSPFX, ByRef par As BASS_FX_DSPECHO) As Integer
    End Function
    <System.Runtime.InteropServices.DllImport("bass_fx.dll")> Shared Function BASS_FX_DSP_GetParameters(ByVal handle As Integer, ByVal dsp_fx As DSPFX, ByRef par As BASS_FX_DSPREVERB) As Integer
    End Function
    <System.Runtime.InteropServices.DllImport("bass_fx.dll")> Shared Function BASS_FX_DSP_GetParameters(ByVal handle As Integer, ByVal dsp_fx As DSPFX, ByRef par As BASS_FX_DSPVOLUME) As Integer
    End Function
    'New DSPs added BASS 2.2
    <System.Runtime.InteropServices.DllImport("bass_fx.dll")> Shared Function BASS_FX_DSP_GetParameters(ByVal handle As Integer, ByVal dsp_fx As DSPFX, ByRef par As BASS_FX_DSPPEAKEQ) As Integer
    End Function
    <System.Runtime.InteropServices.DllImport("bass_fx.dll")> Shared Function BASS_FX_DSP_GetParameters(ByVal handle As Integer, ByVal dsp_fx As DSPFX, ByRef par As BASS_FX_DSPLPF) As Integer
    End Function
    <System.Runtime.InteropServices.DllImport("bass_fx.dll")> Shared Function BASS_FX_DSP_GetParameters(ByVal handle As Integer, ByVal dsp_fx As DSPFX, ByRef par As BASS_FX_DSPCUT) As Integer
    End Function
    <System.Runtime.InteropServices.DllImport("bass_fx.dll")> Shared Function BASS_FX_DSP_GetParameters(ByVal handle As Integer, ByVal dsp_fx As DSPFX, ByRef par As BASS_FX_DSPFLANGER2) As Integer
    End Function
    <System.Runtime.InteropServices.DllImport("bass_fx.dll")> Shared Function BASS_FX_DSP_GetParameters(ByVal handle As Integer, ByVal dsp_fx As DSPFX, ByRef par As BASS_FX_DSPDAMP) As Integer
    End Function
    <System.Runtime.InteropServices.DllImport("bass_fx.dll")> Shared Function BASS_FX_DSP_GetParameters(ByVal handle As Integer, ByVal dsp_fx As DSPFX, ByRef par As BASS_FX_DSPAUTOWAH) As Integer
    End Function
    'New DSPs added BASS 2.3
    <System.Runtime.InteropServices.DllImport("bass_fx.dll")> Shared Function BASS_FX_DSP_GetParameters(ByVal handle As Integer, ByVal dsp_fx As DSPFX, ByRef par As BASS_FX_DSPECHO2) As Integer
    End Function
    <System.Runtime.InteropServices.DllImport("bass_fx.dll")> Shared Function BASS_FX_DSP_GetParameters(ByVal handle As Integer, ByVal dsp_fx As DSPFX, ByRef par As BASS_FX_DSPPHASER) As Integer
    End Function
    <System.Runtime.InteropServices.DllImport("bass_fx.dll")> Shared Function BASS_FX_DSP_GetParameters(ByVal handle As Integer, ByVal dsp_fx As DSPFX, ByRef par As BASS_FX_DSPECHO21) As Integer
    End Function

    ''' <summary>
    ''' Takes the same handle and effect pair as BASS_FX_DSP_Set and BASS_FX_DSP_Remove.
    ''' </summary>
    <System.Runtime.InteropServices.DllImport("bass_fx.dll")> Shared Function BASS_FX_DSP_Reset(ByVal handle As Integer, ByVal dsp_fx As DSPFX) As Bass.BassBool
    End Function

    'DllImportTEMPO
    <System.Runtime.InteropServices.DllImport("bass_fx.dll")> Shared Function BASS_FX_TempoCreate(ByVal chan As Integer, ByVal flags As Integer) As Integer
    End Function

    ''' <summary>
    ''' All three values go in one call, so changing one still means passing values for the other
    ''' two; BASS_FX_TempoGet can supply them.
    ''' </summary>
    <System.Runtime.InteropServices.DllImport("bass_fx.dll")> Shared Function BASS_FX_TempoSet(ByVal chan As Integer, ByVal tempo As Single, ByVal samplerate As Integer, ByVal pitch As Single) As Bass.BassBool
    End Function
    ''' <summary>
    ''' The three ByRef arguments let native code write tempo, sample rate and pitch into the
    ''' caller's variables.
    ''' </summary>
    <System.Runtime.InteropServices.DllImport("bass_fx.dll")> Shared Function BASS_FX_TempoGet(ByVal chan As Integer, ByRef tempo As Single, ByRef samplerate As Integer, ByRef pitch As Single) As Bass.BassBool
    End Function

    ''' <summary>
    ''' sec goes in by value and the answer comes back as the Single result.
    ''' </summary>
    <System.Runtime.InteropServices.DllImport("bass_fx.dll")> Shared Function BASS_FX_TempoGetApproxSeconds(ByVal chan As Integer, ByVal sec As Single) As Single
    End Function

    <System.Runtime.InteropServices.DllImport("bass_fx.dll")> Shared Function BASS_FX_TempoGetApproxPercents(ByVal chan As Integer) As Single
    End Function

    <System.Runtime.InteropServices.DllImport("bass_fx.dll")> Shared Function BASS_FX_TempoGetResampledHandle(ByVal chan As Integer) As Integer
    End Function
    'Added BASS 2.3 (empties buffers)
    <System.Runtime.InteropServices.DllImport("bass_fx.dll")> Shared Function BASS_FX_TempoStopAndFlush(ByVal chan As Integer) As Bass.BassBool
    End Function

    ''' <summary>
    ''' Declared as a Sub, so the call returns no result to check, as with BASS_FX_ReverseFree and
    ''' BASS_FX_BPM_Free.
    ''' </summary>
    <System.Runtime.InteropServices.DllImport("bass_fx.dll")> Shared Sub BASS_FX_TempoFree(ByVal chan As Integer)
    End Sub

    'DllImportREVERSE
    <System.Runtime.InteropServices.DllImport("bass_fx.dll")> Shared Function BASS_FX_ReverseCreate(ByVal chan As Integer, ByVal dec_block As Single, ByVal decode As Integer, ByVal flags As Integer) As Integer
    End Function

    <System.Runtime.InteropServices.DllImport("bass_fx.dll")> Shared Function BASS_FX_ReverseGetReversedHandle(ByVal chan As Integer) As Integer
    End Function

    ''' <summary>
    ''' EntryPoint binds this managed name to the native export BASS_FX_ReverseSetPosition, freeing
    ''' that name for the one-argument wrapper at the end of the class, which passes 0 as poshigh.
    ''' </summary>
    <System.Runtime.InteropServices.DllImport("bass_fx.dll", EntryPoint:="BASS_FX_ReverseSetPosition")> Shared Function BASS_FX_ReverseSetPosition64(ByVal chan As Integer, ByVal pos As Integer, ByVal poshigh As Integer) As Bass.BassBool
    End Function

    <System.Runtime.InteropServices.DllImport("bass_fx.dll")> Shared Sub BASS_FX_ReverseFree(ByVal chan As Integer)
    End Sub

    'DllImportBPM
    <System.Runtime.InteropServices.DllImport("bass_fx.dll")> Shared Function BASS_FX_BPM_DecodeGet(ByVal chan As Integer, ByVal StartSec As Single, ByVal EndSec As Single, ByVal MinMaxBPM As Integer, ByVal flags As Integer, ByVal proc As BPM_Process) As Single
    End Function

    ''' <summary>
    ''' Native code keeps only a function pointer to proc, so the BPM_Callback instance must stay
    ''' referenced in managed code for as long as native code may call it, or the garbage collector
    ''' may reclaim it.
    ''' </summary>
    <System.Runtime.InteropServices.DllImport("bass_fx.dll")> Shared Function BASS_FX_BPM_CallbackSet(ByVal handle As Integer, ByVal proc As BPM_Callback, ByVal period As Single, ByVal MinMaxBPM As Integer, ByVal flags As Integer) As Integer
    End Function

    <System.Runtime.InteropServices.DllImport("bass_fx.dll")> Shared Function BASS_FX_BPM_CallbackReset(ByVal handle As Integer) As Integer
    End Function

    <System.Runtime.InteropServices.DllImport("bass_fx.dll")> Shared Function BASS_FX_BPM_X2(ByVal handle As Integer) As Single
    End Function

    ''' <summary>
    ''' Takes an Integer frequency and returns a Single, the reverse of BASS_FX_BPM_2Frequency's
    ''' argument and result types.
    ''' </summary>
    <System.Runtime.InteropServices.DllImport("bass_fx.dll")> Shared Function BASS_FX_BPM_Frequency2BPM(ByVal handle As Integer, ByVal freq As Integer) As Single
    End Function

    <System.Runtime.InteropServices.DllImport("bass_fx.dll")> Shared Function BASS_FX_BPM_2Frequency(ByVal handle As Integer, ByVal bpm As Single) As Integer
    End Function
    'Added BASS 2.3
    <System.Runtime.InteropServices.DllImport("bass_fx.dll")> Shared Function BASS_FX_BPM_Percents2BPM(ByVal chan As Integer, ByVal percent As Single) As Single
    End Function
    'Added BASS 2.3
    <System.Runtime.InteropServices.DllImport("bass_fx.dll")> Shared Function BASS_FX_BPM_2Percents(ByVal chan As Integer, ByVal bpm As Single) As Single
    End Function

    <System.Runtime.InteropServices.DllImport("bass_fx.dll")> Shared Sub BASS_FX_BPM_Free(ByVal chan As Integer)
    End Sub

#End Region

#Region "ENUMERATIONS"

    ''' <summary>
    ''' Each value is passed as dsp_fx to the DSP calls above; for SetParameters and GetParameters
    ''' it must match the structure given. BASS_FX_DSPFX_SWAP, BASS_FX_DSPFX_ROTATE and
    ''' BASS_FX_DSPFX_S2M have no typed overload in this class.
    ''' </summary>
    Public Enum DSPFX
        ''' <summary>
        ''' Swaps left and right channels. 
        ''' </summary>
        BASS_FX_DSPFX_SWAP = 0

        ''' <summary>
        ''' Rotates the wave between left and right channels on each sample.
        ''' </summary>
        BASS_FX_DSPFX_ROTATE = 1

        ''' <summary>
        ''' Echo effect.
        ''' </summary>
        BASS_FX_DSPFX_ECHO = 2

        ''' <summary>
        ''' Flanger effect. 
        ''' </summary>
        BASS_FX_DSPFX_FLANGER = 3

        ''' <summary>
        ''' Volume change. 
        ''' </summary>
        BASS_FX_DSPFX_VOLUME = 4

        ''' <summary>
        ''' Peaking Equalizer.
        ''' </summary>
        BASS_FX_DSPFX_PEAKEQ = 5

        ''' <summary>
        ''' Reverb. 
        ''' </summary>
        BASS_FX_DSPFX_REVERB = 6

        ''' <summary>
        ''' Low-pass filter. 
        ''' </summary>
        BASS_FX_DSPFX_LPF = 7

        ''' <summary>
        ''' Cut filter. 
        ''' </summary>
        BASS_FX_DSPFX_CUT = 8

        '''<summary>
        ''' Flanger effect v2. 
        ''' </summary>
        BASS_FX_DSPFX_FLANGER2 = 9

        '''Simply converts the Source to Mono channel. Useful for multichannel source, as is not needed to be set to the last.
        BASS_FX_DSPFX_S2M = 10

        '''<summary>
        ''' Low-pass dynamic filter (use on Envelope like Decay or Attack to sweep Highs). 
        ''' </summary>
        BASS_FX_DSPFX_DAMP = 11

        '''<summary>
        ''' Auto Wah Effect (this sounds like talking Guitar)
        ''' </summary>
        BASS_FX_DSPFX_AUTOWAH = 12

        '''<summary>
        ''' Echo effect v2 (lets have Feedback)
        ''' </summary>
        BASS_FX_DSPFX_ECHO2 = 13

        '''<summary>
        ''' Phaser Effect (flanging with shorter delays)
        ''' </summary>
        BASS_FX_DSPFX_PHASER = 14

        '''<summary>
        ''' Echo effect v 2.1 (simplified version without Feedback)
        ''' </summary>
        BASS_FX_DSPFX_ECHO21 = 15
    End Enum

    ''' <summary>
    ''' As a Short constant it widens without a cast to the Integer flags argument of
    ''' BASS_FX_TempoCreate.
    ''' </summary>
    Public Const BASS_FX_TEMPO_QUICKSEEK As Short = &H200
    ''' <summary>
    ''' BASS_FX_BPM_BKGRND (1) and BASS_FX_BPM_MULT2 (2) are separate bits, so Or combines them into
    ''' 3 for the flags argument of BASS_FX_BPM_DecodeGet or BASS_FX_BPM_CallbackSet.
    ''' </summary>
    Public Const BASS_FX_BPM_BKGRND As Short = 1
    Public Const BASS_FX_BPM_MULT2 As Short = 2

#End Region

#Region "STRUCTURES"

    ''' <summary>
    ''' Sequential layout keeps fields in declaration order; with only 4-byte Single and Integer
    ''' fields, Pack 8 adds no padding, so this structure is 8 bytes, and CharSet has no effect
    ''' because no structure here holds a string.
    ''' </summary>
    <System.Runtime.InteropServices.StructLayout(System.Runtime.InteropServices.LayoutKind.Sequential, Pack:=8, CharSet:=System.Runtime.InteropServices.CharSet.Ansi)> _
    Public Structure BASS_FX_DSPFLANGER
        ''' <summary> Between 0.0 and 1.0 </summary>
        Dim fWetDry As Single
        Dim fSpeed As Single
    End Structure
    ''' <summary>
    ''' fLevel and lDelay must keep this order and these types; swapping them would make native code
    ''' read a float's bits as an integer.
    ''' </summary>
    <System.Runtime.InteropServices.StructLayout(System.Runtime.InteropServices.LayoutKind.Sequential, Pack:=8, CharSet:=System.Runtime.InteropServices.CharSet.Ansi)> _
    Public Structure BASS_FX_DSPECHO
        ' value between 0 and 1 ==> 0 (0%) and 1 (100%)
        Dim fLevel As Single
        ' in milliseconds
        Dim lDelay As Integer
    End Structure
    <System.Runtime.InteropServices.StructLayout(System.Runtime.InteropServices.LayoutKind.Sequential, Pack:=8, CharSet:=System.Runtime.InteropServices.CharSet.Ansi)> _
    Public Structure BASS_FX_DSPREVERB
        Dim fLevel As Single
        Dim lDelay As Integer
    End Structure
    ''' <summary>
    ''' In a Dim list sharing one As clause every name takes that type, so fLeft and fRight are both
    ''' Single: 8 bytes.
    ''' </summary>
    <System.Runtime.InteropServices.StructLayout(System.Runtime.InteropServices.LayoutKind.Sequential, Pack:=8, CharSet:=System.Runtime.InteropServices.CharSet.Ansi)> _
    Public Structure BASS_FX_DSPVOLUME
        ''' <summary> current/desired volume volume [between 0.0 and 1.0]</summary>
        Dim fLeft, fRight As Single
    End Structure

    ''' <summary>
    ''' Same Dim-list rule: two Integers then four Singles, 24 bytes in the order listed.
    ''' </summary>
    <System.Runtime.InteropServices.StructLayoutAttribute(System.Runtime.InteropServices.LayoutKind.Sequential, Pack:=8, CharSet:=System.Runtime.InteropServices.CharSet.Ansi)> _
    Public Structure BASS_FX_DSPPEAKEQ
        Dim lBand, lFreq As Integer
        Dim fBandwidth, fQ, fCenter, fGain As Single
    End Structure
    ''' <summary>
    ''' lFreq, fResonance and fCutOffFreq in that order, 12 bytes.
    ''' </summary>
    <System.Runtime.InteropServices.StructLayoutAttribute(System.Runtime.InteropServices.LayoutKind.Sequential, Pack:=8, CharSet:=System.Runtime.InteropServices.CharSet.Ansi)> _
    Public Structure BASS_FX_DSPLPF
        Dim lFreq As Integer
        Dim fResonance, fCutOffFreq As Single
    End Structure
    ''' <summary>
    ''' Integer, Single, Integer: the alternating order is part of the layout native code reads, 12
    ''' bytes in total.
    ''' </summary>
    <System.Runtime.InteropServices.StructLayoutAttribute(System.Runtime.InteropServices.LayoutKind.Sequential, Pack:=8, CharSet:=System.Runtime.InteropServices.CharSet.Ansi)> _
    Public Structure BASS_FX_DSPCUT
        Dim lCutsPerBeat As Integer
        Dim fBPM As Single
        Dim lFreq As Integer
    End Structure
    ''' <summary>
    ''' fDelay, lFreq, fBPM, fWetDry: 16 bytes, with the Integer second.
    ''' </summary>
    <System.Runtime.InteropServices.StructLayoutAttribute(System.Runtime.InteropServices.LayoutKind.Sequential, Pack:=8, CharSet:=System.Runtime.InteropServices.CharSet.Ansi)> _
    Public Structure BASS_FX_DSPFLANGER2
        Dim fDelay As Single
        Dim lFreq As Integer
        Dim fBPM, fWetDry As Single
    End Structure

    ''' <summary>
    ''' Two Integers, two Singles, then lDelay as an Integer: 20 bytes.
    ''' </summary>
    <System.Runtime.InteropServices.StructLayoutAttribute(System.Runtime.InteropServices.LayoutKind.Sequential, Pack:=8, CharSet:=System.Runtime.InteropServices.CharSet.Ansi)> _
    Public Structure BASS_FX_DSPDAMP
        Dim lTarget, lQuiet As Integer
        Dim fRate, fGain As Single
        Dim lDelay As Integer
    End Structure

    ''' <summary>
    ''' All six fields are 4-byte Singles, 24 bytes; declaring any as Double would grow it to 8
    ''' bytes and move every later field.
    ''' </summary>
    <System.Runtime.InteropServices.StructLayoutAttribute(System.Runtime.InteropServices.LayoutKind.Sequential, Pack:=8, CharSet:=System.Runtime.InteropServices.CharSet.Ansi)> _
    Public Structure BASS_FX_DSPAUTOWAH
        Dim dDryMix As Single
        Dim dWetMix As Single
        Dim dFeedback As Single
        Dim dRate As Single
        Dim dRange As Single
        Dim dFreq As Single
    End Structure

    ''' <summary>
    ''' Four Singles, 16 bytes; the same Single-only rule as BASS_FX_DSPAUTOWAH applies.
    ''' </summary>
    <System.Runtime.InteropServices.StructLayoutAttribute(System.Runtime.InteropServices.LayoutKind.Sequential, Pack:=8, CharSet:=System.Runtime.InteropServices.CharSet.Ansi)> _
    Public Structure BASS_FX_DSPECHO2
        Dim dDryMix As Single
        Dim dWetMix As Single
        Dim dFeedback As Single
        Dim dDelay As Single
    End Structure

    <System.Runtime.InteropServices.StructLayoutAttribute(System.Runtime.InteropServices.LayoutKind.Sequential, Pack:=8, CharSet:=System.Runtime.InteropServices.CharSet.Ansi)> _
    Public Structure BASS_FX_DSPPHASER
        Dim dDryMix As Single
        Dim dWetMix As Single
        Dim dFeedback As Single
        Dim dRate As Single
        Dim dRange As Single
        Dim dFreq As Single
    End Structure

    ''' <summary>
    ''' Three Singles, 12 bytes; it has no dFeedback field, unlike BASS_FX_DSPECHO2, so the two
    ''' layouts are not interchangeable.
    ''' </summary>
    <System.Runtime.InteropServices.StructLayoutAttribute(System.Runtime.InteropServices.LayoutKind.Sequential, Pack:=8, CharSet:=System.Runtime.InteropServices.CharSet.Ansi)> _
    Public Structure BASS_FX_DSPECHO21
        Dim dDryMix As Single
        Dim dWetMix As Single
        Dim dDelay As Single
    End Structure

#End Region

#Region "BPM CALLBACKS"

    ''' <summary>
    ''' Matches BPM_Callback, so AddressOf BPMPROC can be passed to BASS_FX_BPM_CallbackSet; it
    ''' writes CurBPM before setting BPMIsDone, and nothing in this class sets BPMIsDone back to
    ''' False, so a caller polling the flag must clear it before the next detection.
    ''' </summary>
    Public Sub BPMPROC(ByVal handle As Integer, ByVal bpm As Single)
        CurBPM = bpm
        BPMIsDone = True
    End Sub
    ''' <summary>
    ''' Per = Percents Complete
    ''' </summary>
    Public Sub BPMPROCESSPROC(ByVal chan As Integer, ByVal percent As Single)
        ' Matches BPM_Process for BASS_FX_BPM_DecodeGet; each call overwrites CurPercent, so only
        ' the latest progress value is kept.
        CurPercent = percent
    End Sub

#End Region

#Region "DELEGATES"

    Public Delegate Sub BPM_Callback(ByVal handle As Integer, ByVal bpm As Single)
    '"bpm" = beats per minute    
    Public Delegate Sub BPM_Process(ByVal chan As Integer, ByVal per As Single)

#End Region

#Region "VARIABLES"

    ''' <summary>
    ''' Instance fields, not Shared: the callbacks write to the object whose method was wrapped in
    ''' the delegate, so readers must use that same BassFX instance.
    ''' </summary>
    Public CurBPM As Single
    Public CurPercent As Single
    ''' <summary>
    ''' Starts False; only BPMPROC changes it, and only to True.
    ''' </summary>
    Public BPMIsDone As Boolean = False

    'General Errors
    Public Const BASS_FX_OK As Short = 0 'all is OK

    ''' <summary>
    ''' Codes to compare with the result of BASS_FX_ErrorGetCode; BASS_FX_OK is 0.
    ''' </summary>
    Public Const BASS_FX_ERROR_MALLOC As Short = 1
    Public Const BASS_FX_ERROR_FREED As Short = 2 'specific handle
    Public Const BASS_FX_ERROR_BPMINUSE As Short = 3
    Public Const BASS_FX_ERROR_BPMX2 As Short = 4
    Public Const BASS_FX_ERROR_HANDLE As Short = 5
    Public Const BASS_FX_ERROR_FREQ As Short = 6
    Public Const BASS_FX_ERROR_NODECODE As Short = 7
    Public Const BASS_FX_ERROR_FORMAT As Short = 8
    Public Const BASS_FX_ERROR_STEREO As Short = 9
    Public Const BASS_FX_ERROR_MODLEN As Short = 10
    ''' <summary>
    ''' Declared Integer where its neighbours are Short, and shares value 11 with
    ''' BASS_FX_ERROR_BASS08, so comparing a code with either constant gives the same answer.
    ''' </summary>
    Public Const BASS_FX_ERROR_BASS20 As Integer = 11

    'BASS_FX_GetVersion
    Public Const BASS_FX_ERROR_BASS08 As Short = 11
    Public Const BASS_FX_ERROR_BASS14 As Short = 12
    Public Const BASS_FX_ERROR_BASS16 As Short = 13

#End Region

    ''' <summary>
    ''' Lets callers give one Integer position; it calls BASS_FX_ReverseSetPosition64 with 0 for
    ''' poshigh, so pos 44100 goes through as pos 44100, poshigh 0, and the native result is
    ''' returned as Integer.
    ''' </summary>
    Public Function BASS_FX_ReverseSetPosition(ByVal chan As Integer, ByVal pos As Integer) As Integer
        Return BASS_FX_ReverseSetPosition64(chan, pos, 0)
    End Function

End Class
