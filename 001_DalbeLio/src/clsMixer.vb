' Records calls through the Windows multimedia (winmm) API, controls a sound mixer, and appends
' chat text to files. Recording runs from IniciarGravacao through RecordWave, which opens and
' starts an MCI "capture" device. FinalizarGravacao then saves and closes that device, encodes the
' WAV to MP3 with lame.exe, copies the MP3 into month folders and deletes temporary files. Mixer
' calls need OpenMixer first: it stores the handle in hMixerHandle and fills uMUX,
' uMicrophoneVolume, uLineInVolume and uMixerControls, which the Set/Get methods read until
' CloseMixer. Folder paths come from VerificaPastaGravacao, which shares its folder state with the
' rest of the program through varCliente.
Imports System.Runtime.InteropServices

Public Class clsMixer

    Private intLinux As Long

    Public Sub New()

        ' Creates slots 0 to 20. OpenMixer fills slots 0 to 13, and the VOL_CONTROL (0-6) and
        ' MUTE_CONTROL (7-13) values index them directly, so SetVolume, GetVolume, SetMute and
        ' GetMute need no lookup table.
        ReDim uMixerControls(20)

    End Sub

#Region " Estruturas "

    ''' <summary>
    ''' Capability block filled by mixerGetDevCaps; NroDestinationWaveIN reads only cDestinations
    ''' from it, to bound its loop over destination lines.
    ''' </summary>
    Public Structure MIXERCAPS

        Dim wMid As Short
        Dim wPid As Short
        Dim vDriverVersion As Integer
        ''' <summary>
        ''' ByValTStr with SizeConst embeds a fixed-length character field inline, so the managed
        ''' layout has the same size and offsets as the block the API writes into.
        ''' </summary>
        <MarshalAs(UnmanagedType.ByValTStr, SizeConst:=MAXPNAMELEN)> _
        Dim szPname As String

        Dim fdwSupport As Integer
        Dim cDestinations As Integer

    End Structure

    ''' <summary>
    ''' Describes one mixer control as the driver reports it. dwControlID names the control in every
    ''' detail call, lMinimum and lMaximum drive the scaling in SetControlValue and GetControlValue,
    ''' and cMultipleItems gives the item count of the recording MUX.
    ''' </summary>
    Public Structure MIXERCONTROL

        Dim cbStruct As Integer
        Dim dwControlID As Integer
        Dim dwControlType As Integer
        Dim fdwControl As Integer
        Dim cMultipleItems As Integer

        <MarshalAs(UnmanagedType.ByValTStr, SizeConst:=MIXER_SHORT_NAME_CHARS)> _
        Dim szShortName As String

        <MarshalAs(UnmanagedType.ByValTStr, SizeConst:=MIXER_LONG_NAME_CHARS)> _
        Dim szName As String

        Dim lMinimum As Integer
        Dim lMaximum As Integer

        <MarshalAs(UnmanagedType.ByValArray, SizeConst:=11, ArraySubType:=UnmanagedType.AsAny)> _
        Dim reserved() As Integer

    End Structure

    ''' <summary>
    ''' Request block for reading or writing control values. paDetails holds the address of a buffer
    ''' of cChannels times item-count entries of cbDetails bytes each; Item is 0 for single-value
    ''' controls and the item count for list controls.
    ''' </summary>
    Private Structure MIXERCONTROLDETAILS
        Dim cbStruct As Integer
        Dim dwControlID As Integer
        Dim cChannels As Integer
        Dim Item As Integer
        Dim cbDetails As Integer
        Dim paDetails As Integer

    End Structure

    Private Structure MIXERCONTROLDETAILS_BOOLEAN
        Dim fValue As Integer

    End Structure

    ''' <summary>
    ''' One entry of a list control's text; GetControlValueMic and GetControlValueLineIN treat
    ''' dwParam1 as the line ID of that list item.
    ''' </summary>
    Private Structure MIXERCONTROLDETAILS_LISTTEXT

        Dim dwParam1 As Integer
        Dim dwParam2 As Integer

        <MarshalAs(UnmanagedType.ByValTStr, SizeConst:=MIXER_LONG_NAME_CHARS)> _
        Dim szName As String

    End Structure

    Private Structure MIXERCONTROLDETAILS_UNSIGNED
        Dim dwValue As Integer

    End Structure

    ''' <summary>
    ''' Line description used in both directions. The caller sets dwDestination/dwSource,
    ''' dwComponentType or dwLineID according to the query flag, and the API fills in the rest,
    ''' chiefly dwLineID and dwComponentType.
    ''' </summary>
    Private Structure MIXERLINE

        Dim cbStruct As Integer
        Dim dwDestination As Integer
        Dim dwSource As Integer
        Dim dwLineID As Integer
        Dim fdwLine As Integer
        Dim dwUser As Integer
        Dim dwComponentType As Integer
        Dim cChannels As Integer
        Dim cConnections As Integer
        Dim cControls As Integer

        <MarshalAs(UnmanagedType.ByValTStr, SizeConst:=MIXER_SHORT_NAME_CHARS)> _
        Dim szShortName As String

        <MarshalAs(UnmanagedType.ByValTStr, SizeConst:=MIXER_LONG_NAME_CHARS)> _
        Dim szName As String

        ''' <summary>
        ''' The Target block sits inline at the end of the line description, so its fields belong to
        ''' the same native block.
        ''' </summary>
        Dim tTarget As Target

    End Structure

    ''' <summary>
    ''' Asks for cControls controls of type dwControl on line dwLineID; they are written to the
    ''' buffer at pamxctrl, cbmxctrl bytes per control.
    ''' </summary>
    Private Structure MIXERLINECONTROLS

        Dim cbStruct As Integer
        Dim dwLineID As Integer
        Dim dwControl As Integer
        Dim cControls As Integer
        Dim cbmxctrl As Integer
        Dim pamxctrl As Integer

    End Structure

    Private Structure Target
        Dim dwType As Integer
        Dim dwDeviceID As Integer
        Dim wMid As Short
        Dim wPid As Short
        Dim vDriverVersion As Integer
        <MarshalAs(UnmanagedType.ByValTStr, SizeConst:=MAXPNAMELEN)> _
        Dim szPname As String
    End Structure

    Public Structure WAVEINCAPS
        Dim wMid As Short
        Dim wPid As Short
        Dim vDriverVersion As Integer
        <MarshalAs(UnmanagedType.ByValTStr, SizeConst:=MAXPNAMELEN)> _
        Dim szPname As String
        Dim dwFormats As Integer
        Dim wChannels As Short
        Dim wReserved As Short
    End Structure

#End Region

#Region " Declarações Estruturas "

    ''' <summary>
    ''' MCI command-string entry point used by RecordWave, SaveWave and CloseWave. Its return value
    ''' is an MCI error code, and those methods store it without testing it.
    ''' </summary>
    Public Declare Function mciSendString Lib "winmm.dll" Alias "mciSendStringA" (ByVal lpstrCommand As String, ByVal lpstrReturnString As String, ByVal uReturnLength As Long, ByVal hwndCallback As Long) As Long
    Public Declare Function waveInGetNumDevs Lib "winmm.dll" () As Long
    Public Declare Function waveInGetDevCaps Lib "winmm.dll" Alias "waveInGetDevCapsA" (ByVal uDeviceID As Long, ByVal lpCaps As WAVEINCAPS, ByVal uSize As Long) As Long
    Private Declare Function mixerGetNumDevs Lib "winmm.dll" () As Long
    Private Declare Function mixerGetDevCaps Lib "winmm.dll" Alias "mixerGetDevCapsA" (ByVal uMxId As Long, ByVal pmxcaps As MIXERCAPS, ByVal cbmxcaps As Long) As Long
    Private Declare Function mixerOpen Lib "winmm.dll" (ByRef phmx As Long, ByVal uMxId As Long, ByVal dwCallback As Long, ByVal dwInstance As Long, ByVal fdwOpen As Long) As Long
    Private Declare Function mixerClose Lib "winmm.dll" (ByVal hmx As Long) As Long
    Private Declare Function mixerGetLineInfo Lib "winmm.dll" Alias "mixerGetLineInfoA" (ByVal hmxobj As Long, ByRef pmxl As MIXERLINE, ByVal fdwInfo As Long) As Long
    Private Declare Function mixerGetLineControls Lib "winmm.dll" Alias "mixerGetLineControlsA" (ByVal hmxobj As Long, ByVal pmxlc As MIXERLINECONTROLS, ByVal fdwControls As Long) As Long
    Private Declare Function mixerGetControlDetails Lib "winmm.dll" Alias "mixerGetControlDetailsA" (ByVal hmxobj As Long, ByVal pmxcd As MIXERCONTROLDETAILS, ByVal fdwDetails As Long) As Long
    Private Declare Function mixerSetControlDetails Lib "winmm.dll" (ByVal hmxobj As Long, ByVal pmxcd As MIXERCONTROLDETAILS, ByVal fdwDetails As Long) As Long
    ''' <summary>
    ''' RtlMoveMemory declared under several typed signatures, so the same raw byte copy can move
    ''' data between a native buffer and each detail structure. The ByRef parameter decides the
    ''' direction: CopyStructFromPtr reads from the buffer and CopyPtrFromStruct writes to it.
    ''' </summary>
    Private Declare Sub CopyStructFromPtr Lib "kernel32" Alias "RtlMoveMemory" (ByRef struct As MIXERCONTROL, ByVal ptr As Long, ByVal cb As Long)
    Private Declare Sub CopyStructFromPtr Lib "kernel32" Alias "RtlMoveMemory" (ByRef struct As MIXERCONTROLDETAILS_UNSIGNED, ByVal ptr As Long, ByVal cb As Long)
    Private Declare Sub CopyStructFromPtr Lib "kernel32" Alias "RtlMoveMemory" (ByRef struct As MIXERCONTROLDETAILS_BOOLEAN, ByVal ptr As Long, ByVal cb As Long)
    Private Declare Sub CopyStructFromPtr Lib "kernel32" Alias "RtlMoveMemory" (ByRef struct As MIXERCONTROLDETAILS_LISTTEXT, ByVal ptr As Long, ByVal cb As Long)
    Private Declare Sub CopyPtrFromStruct Lib "kernel32" Alias "RtlMoveMemory" (ByVal ptr As Long, ByRef struct As MIXERCONTROLDETAILS_UNSIGNED, ByVal cb As Long)
    Private Declare Sub CopyPtrFromStruct Lib "kernel32" Alias "RtlMoveMemory" (ByVal ptr As Long, ByRef struct As MIXERCONTROLDETAILS_BOOLEAN, ByVal cb As Long)
    ''' <summary>
    ''' All shown callers pass flag 64 (GMEM_ZEROINIT with fixed memory), so each buffer starts
    ''' zeroed and its handle is also its address.
    ''' </summary>
    Private Declare Function GlobalAlloc Lib "kernel32" (ByVal wFlags As Long, ByVal dwBytes As Long) As Long
    Private Declare Function GlobalLock Lib "kernel32" (ByVal hMem As Long) As Long
    Private Declare Function GlobalFree Lib "kernel32" (ByVal hMem As Long) As Long

#End Region

#Region " Constantes "

    Private Const MMSYSERR_NOERROR As Integer = 0
    Private Const MIXER_SHORT_NAME_CHARS As Integer = 16
    Private Const MIXER_LONG_NAME_CHARS As Integer = 64
    Private Const MAXPNAMELEN As Integer = 32
    Private Const MAXERRORLENGTH As Integer = 128

    Private Const MM_MIXM_LINE_CHANGE As Integer = &H3D0
    Private Const MM_MIXM_CONTROL_CHANGE As Integer = &H3D1

    Private Const MIXERR_BASE As Integer = 1024
    Private Const MIXERR_INVALLINE As Integer = (MIXERR_BASE)
    Private Const MIXERR_INVALCONTROL As Integer = (MIXERR_BASE + 1)
    Private Const MIXERR_INVALVALUE As Integer = (MIXERR_BASE + 2)
    Private Const MIXERR_LASTERROR As Integer = (MIXERR_BASE + 2)

    Private Const MIXER_OBJECTF_HANDLE As Integer = &H80000000
    Private Const MIXER_OBJECTF_MIXER As Long = &H0&
    Private Const MIXER_OBJECTF_HMIXER As Long = (MIXER_OBJECTF_HANDLE Or MIXER_OBJECTF_MIXER)
    Private Const MIXER_OBJECTF_WAVEOUT As Integer = &H10000000
    Private Const MIXER_OBJECTF_HWAVEOUT As Integer = (MIXER_OBJECTF_HANDLE Or MIXER_OBJECTF_WAVEOUT)
    Private Const MIXER_OBJECTF_WAVEIN As Integer = &H20000000
    Private Const MIXER_OBJECTF_HWAVEIN As Integer = (MIXER_OBJECTF_HANDLE Or MIXER_OBJECTF_WAVEIN)
    Private Const MIXER_OBJECTF_MIDIOUT As Integer = &H30000000
    Private Const MIXER_OBJECTF_HMIDIOUT As Integer = (MIXER_OBJECTF_HANDLE Or MIXER_OBJECTF_MIDIOUT)
    Private Const MIXER_OBJECTF_MIDIIN As Integer = &H40000000
    Private Const MIXER_OBJECTF_HMIDIIN As Integer = (MIXER_OBJECTF_HANDLE Or MIXER_OBJECTF_MIDIIN)
    Private Const MIXER_OBJECTF_AUX As Integer = &H50000000

    Private Const MIXERLINE_LINEF_ACTIVE As Long = &H1&
    Private Const MIXERLINE_LINEF_DISCONNECTED As Long = &H8000&
    Private Const MIXERLINE_LINEF_SOURCE As Integer = &H80000000

    Private Const MIXERLINE_COMPONENTTYPE_DST_FIRST As Long = &H0&
    Private Const MIXERLINE_COMPONENTTYPE_DST_UNDEFINED As Long = (MIXERLINE_COMPONENTTYPE_DST_FIRST + 0)
    Private Const MIXERLINE_COMPONENTTYPE_DST_DIGITAL As Long = (MIXERLINE_COMPONENTTYPE_DST_FIRST + 1)
    Private Const MIXERLINE_COMPONENTTYPE_DST_LINE As Long = (MIXERLINE_COMPONENTTYPE_DST_FIRST + 2)
    Private Const MIXERLINE_COMPONENTTYPE_DST_MONITOR As Long = (MIXERLINE_COMPONENTTYPE_DST_FIRST + 3)
    Private Const MIXERLINE_COMPONENTTYPE_DST_SPEAKERS As Long = (MIXERLINE_COMPONENTTYPE_DST_FIRST + 4)
    Private Const MIXERLINE_COMPONENTTYPE_DST_HEADPHONES As Long = (MIXERLINE_COMPONENTTYPE_DST_FIRST + 5)
    Private Const MIXERLINE_COMPONENTTYPE_DST_TELEPHONE As Long = (MIXERLINE_COMPONENTTYPE_DST_FIRST + 6)
    Private Const MIXERLINE_COMPONENTTYPE_DST_WAVEIN As Long = (MIXERLINE_COMPONENTTYPE_DST_FIRST + 7)

    Private Const MIXERLINE_COMPONENTTYPE_SRC_FIRST As Long = &H1000&
    Private Const MIXERLINE_COMPONENTTYPE_SRC_LINE As Long = (MIXERLINE_COMPONENTTYPE_SRC_FIRST + 2)
    Private Const MIXERLINE_COMPONENTTYPE_SRC_MICROPHONE As Long = (MIXERLINE_COMPONENTTYPE_SRC_FIRST + 3)
    Private Const MIXERLINE_COMPONENTTYPE_SRC_SYNTHESIZER As Long = (MIXERLINE_COMPONENTTYPE_SRC_FIRST + 4)
    Private Const MIXERLINE_COMPONENTTYPE_SRC_COMPACTDISC As Long = (MIXERLINE_COMPONENTTYPE_SRC_FIRST + 5)
    Private Const MIXERLINE_COMPONENTTYPE_SRC_PCSPEAKER As Long = (MIXERLINE_COMPONENTTYPE_SRC_FIRST + 7)
    Private Const MIXERLINE_COMPONENTTYPE_SRC_WAVEOUT As Long = (MIXERLINE_COMPONENTTYPE_SRC_FIRST + 8)
    Private Const MIXERLINE_COMPONENTTYPE_SRC_AUXILIARY As Long = (MIXERLINE_COMPONENTTYPE_SRC_FIRST + 9)

    Private Const MIXERLINE_TARGETTYPE_UNDEFINED As Integer = 0
    Private Const MIXERLINE_TARGETTYPE_WAVEOUT As Integer = 1
    Private Const MIXERLINE_TARGETTYPE_WAVEIN As Integer = 2
    Private Const MIXERLINE_TARGETTYPE_MIDIOUT As Integer = 3
    Private Const MIXERLINE_TARGETTYPE_MIDIIN As Integer = 4
    Private Const MIXERLINE_TARGETTYPE_AUX As Integer = 5

    Private Const MIXER_GETLINEINFOF_DESTINATION As Long = &H0&
    Private Const MIXER_GETLINEINFOF_COMPONENTTYPE As Long = &H3&
    Private Const MIXER_GETLINEINFOF_SOURCE As Long = &H1&
    Private Const MIXER_GETLINEINFOF_LINEID As Long = &H2&

    Private Const MIXERCONTROL_CONTROLF_UNIFORM As Long = &H1&
    Private Const MIXERCONTROL_CONTROLF_MULTIPLE As Long = &H2&
    Private Const MIXERCONTROL_CONTROLF_DISABLED As Integer = &H80000000

    Private Const MIXERCONTROL_CT_SC_LIST_SINGLE As Long = &H0&
    Private Const MIXERCONTROL_CT_CLASS_SWITCH As Integer = &H20000000
    Private Const MIXERCONTROL_CT_CLASS_FADER As Integer = &H50000000
    Private Const MIXERCONTROL_CT_SC_SWITCH_BOOLEAN As Long = &H0&
    Private Const MIXERCONTROL_CT_UNITS_BOOLEAN As Integer = &H10000
    Private Const MIXERCONTROL_CT_UNITS_UNSIGNED As Integer = &H30000
    Private Const MIXERCONTROL_CT_CLASS_LIST As Integer = &H70000000
    Private Const MIXERCONTROL_CT_SC_LIST_MULTIPLE As Integer = &H1000000
    Private Const MIXERCONTROL_CT_CLASS_SLIDER As Integer = &H40000000
    Private Const MIXERCONTROL_CT_UNITS_SIGNED As Integer = &H20000

    Private Const MIXERCONTROL_CT_SC_SWITCH_BUTTON As Integer = &H1000000

    ''' <summary>
    ''' Control types combine class, subclass and unit bits, and named variants add a small offset
    ''' to the base type. For example VOLUME = (&amp;H50000000 Or &amp;H30000) + 1 = &amp;H50030001,
    ''' MUTE = &amp;H20010000 + 2 = &amp;H20010002, and MUX = &amp;H70010000 + 1 = &amp;H70010001.
    ''' </summary>
    Private Const MIXERCONTROL_CONTROLTYPE_BOOLEAN As Long = (MIXERCONTROL_CT_CLASS_SWITCH Or MIXERCONTROL_CT_SC_SWITCH_BOOLEAN Or MIXERCONTROL_CT_UNITS_BOOLEAN)
    Private Const MIXERCONTROL_CONTROLTYPE_MUTE As Long = (MIXERCONTROL_CONTROLTYPE_BOOLEAN + 2)
    Private Const MIXERCONTROL_CONTROLTYPE_FADER As Integer = (MIXERCONTROL_CT_CLASS_FADER Or MIXERCONTROL_CT_UNITS_UNSIGNED)
    Private Const MIXERCONTROL_CONTROLTYPE_VOLUME As Integer = (MIXERCONTROL_CONTROLTYPE_FADER + 1)
    Private Const MIXERCONTROL_CONTROLTYPE_ONOFF As Long = (MIXERCONTROL_CONTROLTYPE_BOOLEAN + 1)
    Private Const MIXERCONTROL_CONTROLTYPE_SINGLESELECT As Long = (MIXERCONTROL_CT_SC_LIST_SINGLE Or MIXERCONTROL_CT_CLASS_LIST Or MIXERCONTROL_CT_UNITS_BOOLEAN)
    Private Const MIXERCONTROL_CONTROLTYPE_MULTIPLESELECT As Integer = (MIXERCONTROL_CT_SC_LIST_MULTIPLE Or MIXERCONTROL_CT_CLASS_LIST Or MIXERCONTROL_CT_UNITS_BOOLEAN)
    Private Const MIXERCONTROL_CONTROLTYPE_MIXER As Integer = (MIXERCONTROL_CONTROLTYPE_MULTIPLESELECT + 1)
    Private Const MIXERCONTROL_CONTROLTYPE_MUX As Long = (MIXERCONTROL_CONTROLTYPE_SINGLESELECT + 1)
    Private Const MIXERCONTROL_CONTROLTYPE_SLIDER As Integer = (MIXERCONTROL_CT_CLASS_SLIDER Or MIXERCONTROL_CT_UNITS_SIGNED)
    Private Const MIXERCONTROL_CONTROLTYPE_PAN As Integer = (MIXERCONTROL_CONTROLTYPE_SLIDER + 1)
    Private Const MIXERCONTROL_CONTROLTYPE_BUTTON As Integer = (MIXERCONTROL_CT_SC_SWITCH_BUTTON Or MIXERCONTROL_CT_CLASS_SWITCH Or MIXERCONTROL_CT_UNITS_BOOLEAN)

    Private Const MIXER_GETLINECONTROLSF_ONEBYID As Long = &H1&
    Private Const MIXER_GETLINECONTROLSF_ONEBYTYPE As Long = &H2&

    Private Const MIXER_GETCONTROLDETAILSF_VALUE As Long = &H0&
    Private Const MIXER_GETCONTROLDETAILSF_LISTTEXT As Long = &H1&

    Private Const MIXER_SETCONTROLDETAILSF_VALUE As Long = &H0&

#End Region

#Region " Enumerações "

    ''' <summary>
    ''' Each value is an index into uMixerControls, and OpenMixer stores the matching volume control
    ''' at that index.
    ''' </summary>
    Public Enum VOL_CONTROL

        SPEAKER = 0
        LINEIN = 1
        MICROPHONE = 2
        SYNTHESIZER = 3
        COMPACTDISC = 4
        WAVEOUT = 5
        AUXILIARY = 6

    End Enum

    ''' <summary>
    ''' Numbering continues at 7 so the mute controls share uMixerControls with the volume controls
    ''' without overlapping.
    ''' </summary>
    Public Enum MUTE_CONTROL

        SPEAKER_MUTE = 7
        LINEIN_MUTE = 8
        MICROPHONE_MUTE = 9
        SYNTHESIZER_MUTE = 10
        COMPACTDISC_MUTE = 11
        WAVEOUT_MUTE = 12
        AUXILIARY_MUTE = 13

    End Enum

#End Region

#Region " Variáveis "

    ''' <summary>
    ''' Filled by OpenMixer. A slot whose lookup failed keeps its default value, including control
    ''' ID 0, and later Set/Get calls still pass that value on to the API.
    ''' </summary>
    Public uMixerControls() As MIXERCONTROL

    ''' <summary>
    ''' Recording-input selector read from the wave-in destination line. GetControlValueMic and
    ''' GetControlValueLineIN size their arrays from its cMultipleItems, so it must be filled first.
    ''' </summary>
    Private uMUX As MIXERCONTROL
    Private uMicrophoneVolume As MIXERCONTROL
    Private uLineInVolume As MIXERCONTROL
    ''' <summary>
    ''' Positions of the microphone and line-in entries in the MUX list. SetMicrophoneON and
    ''' SetLineInON select these entries, and GetMixerControlNro uses them as source numbers.
    ''' </summary>
    Private lngNroMicrophone As Long
    Private lngNroLineIN As Long
    ''' <summary>
    ''' Set through the ByRef argument of mixerOpen and reset to 0 by CloseMixer; every control
    ''' method uses it.
    ''' </summary>
    Private hMixerHandle As Long

#End Region

    ''' <summary>
    ''' Month key, in yyyy-MM form, of the last folder check; a change of month resets the folder
    ''' state.
    ''' </summary>
    Private _verificaPastaGravacao As String

    'Verifica se as pastas existem e cria se não houver
    Public Function VerificaPastaGravacao(ByVal CaminhoGravacaoAudio As String, Optional ByVal booForceLocal As Boolean = False) As String
        Dim mes As String = DateTime.Now.ToString("yyyy-MM")
        Try

            ' intCaminhoRede holds the folder state: 0 means not checked yet, -1 means failed or
            ' in progress, and 1 means the local folders exist. Folders are created only while it
            ' is 0, and it is set back to 0 when the month changes, so this block runs once a month.
            If _verificaPastaGravacao <> mes Then
                _verificaPastaGravacao = mes
                varCliente.intCaminhoRede = 0
            End If
            If varCliente.intCaminhoRede = 0 Then
                ' Handles pending window messages before the file-system calls, which can block on
                ' a slow path.
                Application.DoEvents()
                ' Marks the check as started, so if a MkDir throws, the catch leaves the state at
                ' -1 and later calls skip folder creation until the month changes.
                varCliente.intCaminhoRede = -1

                Dim strdir As String
                ' Dir returns an empty string when the folder is missing, so each MkDir runs only
                ' for a folder that does not exist yet; the month folder is created before its
                ' subfolders.
                strdir = Dir(Application.StartupPath & "\" & mes, vbDirectory)
                If strdir = "" Then MkDir(Application.StartupPath & "\" & mes)

                strdir = Dir(Application.StartupPath & "\" & mes & "\Ligacoes", vbDirectory)
                If strdir = "" Then MkDir(Application.StartupPath & "\" & mes & "\Ligacoes")
                strdir = Dir(Application.StartupPath & "\" & mes & "\Chat", vbDirectory)
                If strdir = "" Then MkDir(Application.StartupPath & "\" & mes & "\Chat")

                ' Set after the local folders exist but before the remote ones, so a failure on
                ' the remote path goes to the catch, which sets -1 and moves CaminhoGravacaoAudio
                ' to the application folder.
                varCliente.intCaminhoRede = 1

                Dim strdirRede As String

                ' CaminhoGravacaoAudio is joined straight to the month text, so it must end with a
                ' path separator.
                strdirRede = Dir(CaminhoGravacaoAudio & mes, vbDirectory)
                If strdirRede = "" Then MkDir(CaminhoGravacaoAudio & mes)
                strdirRede = Dir(CaminhoGravacaoAudio & mes & "\Ligacoes", vbDirectory)
                If strdirRede = "" Then MkDir(CaminhoGravacaoAudio & mes & "\Ligacoes")
                strdirRede = Dir(CaminhoGravacaoAudio & mes & "\Chat", vbDirectory)
                If strdirRede = "" Then MkDir(CaminhoGravacaoAudio & mes & "\Chat")
            End If

            ' Forced-local calls get a full path ending in "Ligacoes\". Other calls get only the
            ' month part plus "\", which callers prefix with varCliente.CaminhoGravacaoAudio.
            If booForceLocal Then
                VerificaPastaGravacao = varCliente.CaminhoGravacaoPadrao & mes & "\Ligacoes\"
            Else
                ' In this numeric comparison True converts to -1, so the branch runs in the failed
                ' state and sends later paths to the application folder.
                If varCliente.intCaminhoRede = True Then
                    varCliente.CaminhoGravacaoAudio = Application.StartupPath & "\"
                End If
                VerificaPastaGravacao = mes & "\"
            End If

        Catch ex As Exception
            ' Any exception falls back to the application folder and still returns the month part,
            ' so callers always get a usable relative path.
            varCliente.intCaminhoRede = -1
            varCliente.CaminhoGravacaoAudio = Application.StartupPath & "\"
            VerificaPastaGravacao = mes & "\"

        End Try

    End Function

    ''' <summary>
    ''' Clears the success flag before starting the MCI recording; this method does not set it back.
    ''' </summary>
    Public Sub IniciarGravacao(AtivarLOG As Int32)
        varCliente.GravacaoOK = False
        Call RecordWave(AtivarLOG)
    End Sub
    Public Sub FinalizarGravacao(ByVal lngCodGravacao As Long, ByVal CodAgente As Integer, ByVal CodGrupo As Integer, ByVal CaminhoGravacaoAudio As String, intBackupEstacao As Integer, AtivarLOG As Integer)


        Dim strNovoArquivoGravacao As String = ""
        Dim Componente As String = ""
        ' Called first because it can switch varCliente.CaminhoGravacaoAudio to the application
        ' folder, and the next line must read the updated value.
        Dim CaminhoRede As String = VerificaPastaGravacao(CaminhoGravacaoAudio)

        CaminhoRede = varCliente.CaminhoGravacaoAudio & CaminhoRede

        ' The last eight characters of the recording name act as a call key. If that key was
        ' already finished, the method returns early, unless toolRetencao.Tag is "retorno", so a
        ' recording is not processed twice.
        If varCliente.strGravaAtendimento = Right(varCliente.ArquivoGravacao, 8) And frmPrincipal.toolRetencao.Tag <> "retorno" Then Exit Sub

        varCliente.strGravaAtendimento = Right(varCliente.ArquivoGravacao, 8)
        ' Val gives 0 for an empty or non-numeric key, which means there is no recording name to
        ' process.
        If Val(varCliente.strGravaAtendimento) = 0 Then Exit Sub

        strNovoArquivoGravacao = varCliente.ArquivoGravacao

        If AtivarLOG Then LogStep(vbCr & "passo 0: SaveWave """ & Application.StartupPath & "\" & strNovoArquivoGravacao & """.wav", Nothing)
        ' Saving has to come before CloseWave, because closing releases the "capture" alias that
        ' the save command refers to.
        Call SaveWave(strNovoArquivoGravacao & ".wav", AtivarLOG)


        Call CloseWave(AtivarLOG)

        ' Without a saved WAV there is nothing to encode, so none of the steps below run.
        If System.IO.File.Exists(Application.StartupPath & "\" & strNovoArquivoGravacao & ".wav") = False Then
            Exit Sub
        End If

        Try

            frmPrincipal.EnviaPacoteEstadoRamal()


            ' Componente records the current step, so the outer catch can log where the failure
            ' happened.
            Componente = "passo 1"
            ' Wait is True, so Shell blocks until lame finishes and the MP3 exists before the
            ' copy. The options -b 16 and -m m request a 16 kbps mono encoding.
            Shell("""" & Application.StartupPath & "\lame.exe"" -b 16 -m m """ & Application.StartupPath & "\" & strNovoArquivoGravacao & ".wav"" """ & Application.StartupPath & "\" & strNovoArquivoGravacao & ".mp3""", AppWinStyle.Hide, True)
            If AtivarLOG Then LogStep("passo 1: " & Application.StartupPath & "\lame.exe -b 16 -m m " & Application.StartupPath & "\" & strNovoArquivoGravacao & ".wav " & Application.StartupPath & "\" & strNovoArquivoGravacao & ".mp3", Nothing)

            Componente = "passo 2"

            FileCopy(Application.StartupPath & "\" & strNovoArquivoGravacao & ".mp3", CaminhoRede & "Ligacoes\" & strNovoArquivoGravacao & ".mp3")
            If AtivarLOG Then LogStep("passo 2: " & Application.StartupPath & "\" & strNovoArquivoGravacao & ".mp3 => " & CaminhoRede & "Ligacoes\" & strNovoArquivoGravacao & ".mp3", Nothing)


            If AtivarLOG Then LogStep("CloseMixer", Nothing)
            ' The mixer handle is released once the remote copy has succeeded; the outer catch
            ' releases it on failure.
            CloseMixer()

            ' Failures in the local copy or in the deletes are only logged here, so they do not
            ' reach the outer catch or close the mixer a second time.
            Try


                Componente = "passo 3"

                If AtivarLOG Then LogStep("Log Ativo [salvando cópia wav]: " & Application.StartupPath & "\" & strNovoArquivoGravacao & ".wav", Nothing)
                ' The local folder is used as it is, also with a nonzero Linux value.
                FileCopy(Application.StartupPath & "\" & strNovoArquivoGravacao & ".mp3", VerificaPastaGravacao(CaminhoGravacaoAudio, True) & strNovoArquivoGravacao & ".mp3")

                Kill(Application.StartupPath & "\" & strNovoArquivoGravacao & ".wav")
                If AtivarLOG Then LogStep("passo 3 [excluir arquivo wav]: " & Application.StartupPath & "\" & strNovoArquivoGravacao & ".wav", Nothing)

                ' A value of 0 means the station keeps no backup, so the MP3 in the application
                ' folder is deleted; any other value keeps it.
                If intBackupEstacao = 0 Then
                    Componente = "passo 4"
                    Kill(Application.StartupPath & "\" & strNovoArquivoGravacao & ".mp3")
                    If AtivarLOG Then LogStep("passo 4 [excluir arquivo mp3]: " & Application.StartupPath & "\" & strNovoArquivoGravacao & ".mp3", Nothing)
                End If
            Catch ex As Exception
                If AtivarLOG Then LogStep("[FinalizarGravacao][Exception]: " & ex.Message, Nothing)
            End Try

        Catch ex As Exception
            ' The message combines the error, the last step reached, the recording name and the
            ' remote path.
            If AtivarLOG Then LogStep("Erro na Gravação de Áudio! LAME " & vbCrLf & ex.Message & vbCr & Componente & vbCr & strNovoArquivoGravacao & vbCr & CaminhoRede, Nothing)

            Try
                Call CloseMixer()
            Catch ex2 As Exception

            End Try
        End Try


    End Sub

    ''' <summary>
    ''' Sends "close capture", which ends the MCI device opened by RecordWave; any unsaved recording
    ''' is not kept.
    ''' </summary>
    Public Sub CloseWave(ByVal AtivarLOG As Int32)
        Dim lngTemp As Long
        Dim strFactoryBuffer As String = Space(MAXERRORLENGTH)

        Try
            If AtivarLOG Then LogStep("close capture: CloseWave", Nothing)
            ' lngTemp is still 0 when it is passed as the callback window, so no notification is
            ' requested.
            lngTemp = mciSendString("close capture ", strFactoryBuffer, MAXERRORLENGTH, lngTemp)
        Catch ex As Exception
            If AtivarLOG Then LogStep("Falha Inesperada [CloseWave]: " & ex.Message, Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' Three MCI commands in a fixed order: open a new waveaudio device under the alias "capture",
    ''' set its format and input, then start recording. Recording continues until SaveWave and
    ''' CloseWave are called, and only exceptions are logged, not MCI error codes.
    ''' </summary>
    Public Sub RecordWave(ByVal AtivarLOG As Int32)
        Dim lngTemp As Long
        Dim lngRetorno As Long
        Dim intNroDevice As Integer

        Dim clsParametros As New clsParametros
        ' Number of the wave input device that the set command below selects.
        intNroDevice = clsParametros.DispositivoAudio

        Dim strFactoryBuffer As String = Space(MAXERRORLENGTH)
        If AtivarLOG Then LogStep("init: RecordWave", Nothing)

        Try
            lngRetorno = mciSendString("open new type waveaudio alias capture", strFactoryBuffer, MAXERRORLENGTH, lngTemp)
            If AtivarLOG Then LogStep("open new type: RecordWave", Nothing)
            ' 8-bit mono at 11025 samples per second gives 11025 bytes of audio per second, about
            ' 661,500 bytes per minute of WAV before encoding.
            lngRetorno = mciSendString("set capture time format ms bitspersample 8 channels 1 samplespersec 11025 input " & intNroDevice, strFactoryBuffer, MAXERRORLENGTH, lngTemp)

            If AtivarLOG Then LogStep("set capture: RecordWave", Nothing)

            lngRetorno = mciSendString("record capture", strFactoryBuffer, MAXERRORLENGTH, lngTemp)
            If AtivarLOG Then LogStep("record capture: RecordWave", Nothing)

        Catch ex As Exception
            If AtivarLOG Then LogStep("Exception: " & ex.Message, Nothing)
        End Try
    End Sub

    Public Sub SaveWave(ByVal Filename As String, ByVal AtivarLOG As Int32)
        Dim lngTemp As Long
        Dim strFactoryBuffer As String = Space(MAXERRORLENGTH)

        Try
            If AtivarLOG Then LogStep("save capture: SaveWave", Nothing)
            ' The file name is relative to the application folder and is quoted inside the command
            ' so paths with spaces still parse.
            lngTemp = mciSendString("save capture """ & Application.StartupPath & "\" & Filename & """", strFactoryBuffer, MAXERRORLENGTH, lngTemp)
        Catch ex As Exception
            If AtivarLOG Then LogStep("[SaveWave][Exception]: " & ex.Message, Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' Opens mixer MixerNumber and caches the controls that the other public methods use. It
    ''' returns -1 on success and the default 0 when the number is out of range or mixerOpen fails;
    ''' the lookup results after the open are not checked.
    ''' </summary>
    Public Function OpenMixer(ByVal MixerNumber As Long) As Long

        Dim lngError As Long

        ' Valid numbers run from 0 to the device count minus 1; with no devices every number is
        ' rejected.
        If (MixerNumber < 0) Or (MixerNumber > mixerGetNumDevs - 1) Then

            Exit Function

        End If

        lngError = mixerOpen(hMixerHandle, MixerNumber, 0, 0, 0)
        If Not (lngError = MMSYSERR_NOERROR) Then
            GoTo vbFimOpenMixerWave

        End If

        ' Component type 7 is DST_WAVEIN, the recording destination, whose MUX control chooses the
        ' recording source. The MUX must be read before the two item searches, and those searches
        ' before the two volume lookups that use their results.
        lngError = GetMixerControl(hMixerHandle, 7, MIXERCONTROL_CONTROLTYPE_MUX, uMUX)
        lngNroMicrophone = GetControlValueMic(hMixerHandle, uMUX)
        lngNroLineIN = GetControlValueLineIN(hMixerHandle, uMUX)
        lngError = GetMixerControlNro(hMixerHandle, lngNroMicrophone, MIXERCONTROL_CONTROLTYPE_VOLUME, uMicrophoneVolume)
        lngError = GetMixerControlNro(hMixerHandle, lngNroLineIN, MIXERCONTROL_CONTROLTYPE_VOLUME, uLineInVolume)

        ' Component type 4 is DST_SPEAKERS, so slot 0 (SPEAKER) holds the output master volume.
        ' The remaining calls place each source in the slot its VOL_CONTROL or MUTE_CONTROL value
        ' names.
        lngError = GetMixerControl(hMixerHandle, 4, MIXERCONTROL_CONTROLTYPE_VOLUME, uMixerControls(0))
        lngError = GetMixerControl(hMixerHandle, MIXERLINE_COMPONENTTYPE_SRC_MICROPHONE, MIXERCONTROL_CONTROLTYPE_VOLUME, uMixerControls(2))
        lngError = GetMixerControl(hMixerHandle, MIXERLINE_COMPONENTTYPE_SRC_AUXILIARY, MIXERCONTROL_CONTROLTYPE_VOLUME, uMixerControls(6))
        lngError = GetMixerControl(hMixerHandle, MIXERLINE_COMPONENTTYPE_SRC_COMPACTDISC, MIXERCONTROL_CONTROLTYPE_VOLUME, uMixerControls(4))
        lngError = GetMixerControl(hMixerHandle, MIXERLINE_COMPONENTTYPE_SRC_SYNTHESIZER, MIXERCONTROL_CONTROLTYPE_VOLUME, uMixerControls(3))
        lngError = GetMixerControl(hMixerHandle, MIXERLINE_COMPONENTTYPE_SRC_WAVEOUT, MIXERCONTROL_CONTROLTYPE_VOLUME, uMixerControls(5))
        lngError = GetMixerControl(hMixerHandle, MIXERLINE_COMPONENTTYPE_SRC_LINE, MIXERCONTROL_CONTROLTYPE_VOLUME, uMixerControls(1))

        lngError = GetMixerControl(hMixerHandle, 4, MIXERCONTROL_CONTROLTYPE_MUTE, uMixerControls(7))
        lngError = GetMixerControl(hMixerHandle, MIXERLINE_COMPONENTTYPE_SRC_MICROPHONE, MIXERCONTROL_CONTROLTYPE_MUTE, uMixerControls(9))
        lngError = GetMixerControl(hMixerHandle, MIXERLINE_COMPONENTTYPE_SRC_AUXILIARY, MIXERCONTROL_CONTROLTYPE_MUTE, uMixerControls(13))
        lngError = GetMixerControl(hMixerHandle, MIXERLINE_COMPONENTTYPE_SRC_COMPACTDISC, MIXERCONTROL_CONTROLTYPE_MUTE, uMixerControls(11))
        lngError = GetMixerControl(hMixerHandle, MIXERLINE_COMPONENTTYPE_SRC_SYNTHESIZER, MIXERCONTROL_CONTROLTYPE_MUTE, uMixerControls(10))
        lngError = GetMixerControl(hMixerHandle, MIXERLINE_COMPONENTTYPE_SRC_WAVEOUT, MIXERCONTROL_CONTROLTYPE_MUTE, uMixerControls(12))
        lngError = GetMixerControl(hMixerHandle, MIXERLINE_COMPONENTTYPE_SRC_LINE, MIXERCONTROL_CONTROLTYPE_MUTE, uMixerControls(8))

        ' &HFFFFFFFF is an Integer literal equal to -1, so success returns -1.
        OpenMixer = &HFFFFFFFF

vbFimOpenMixerWave:

    End Function

    Public Function CloseMixer() As Long

        ' Returns the mixerClose result, then clears the handle so later calls do not keep using
        ' the closed one.
        CloseMixer = mixerClose(hMixerHandle)
        hMixerHandle = 0

    End Function

    ''' <summary>
    ''' Uses the volume control found on the microphone source of the wave-in destination, which
    ''' OpenMixer finds separately from slot MICROPHONE in uMixerControls.
    ''' </summary>
    Public Function SetVolumeMicrophone(ByVal NewVolume As Long) As Long

        SetVolumeMicrophone = SetControlValue(hMixerHandle, uMicrophoneVolume, NewVolume)

    End Function

    Public Function SetVolumeLineIN(ByVal NewVolume As Long) As Long

        SetVolumeLineIN = SetControlValue(hMixerHandle, uLineInVolume, NewVolume)

    End Function

    ''' <summary>
    ''' NewVolume is on a 0-100 scale when the control's maximum exceeds 100; see SetControlValue
    ''' for the conversion.
    ''' </summary>
    Public Function SetVolume(ByVal Control As VOL_CONTROL, ByVal NewVolume As Long) As Long

        SetVolume = SetControlValue(hMixerHandle, uMixerControls(Control), NewVolume)

    End Function

    ''' <summary>
    ''' Makes the microphone the only selected entry of the recording MUX.
    ''' </summary>
    Public Function SetMicrophoneON() As Long

        SetMicrophoneON = SelecionaTipoEntrada(hMixerHandle, uMUX, lngNroMicrophone)

    End Function
    Public Function SetLineInON() As Long

        SetLineInON = SelecionaTipoEntrada(hMixerHandle, uMUX, lngNroLineIN)

    End Function

    Public Function GetVolume(ByVal Control As VOL_CONTROL) As Long

        GetVolume = GetControlValue(hMixerHandle, uMixerControls(Control))

    End Function

    Public Function SetMute(ByVal Control As MUTE_CONTROL, ByVal MuteState As Integer) As Boolean

        ' Math.Abs turns -1 (True) into 1; SetControlValue then clamps larger values to the
        ' control's maximum.
        Dim uControl As Long = Math.Abs(MuteState)

        SetMute = SetControlValue(hMixerHandle, uMixerControls(Control), uControl)

    End Function

    Public Function GetMute(ByVal Control As MUTE_CONTROL) As Boolean

        ' For a control with maximum 100 or less the raw value comes back unchanged, so 1 becomes
        ' -1 (True) and 0 becomes False.
        GetMute = -GetControlValue(hMixerHandle, uMixerControls(Control))

    End Function

#Region " GetMixerControl "

    ''' <summary>
    ''' Two-step lookup: mixerGetLineInfo finds the line with the given component type, then
    ''' mixerGetLineControls asks for one control of ctrlType on that line. The API writes the
    ''' control into a zeroed global buffer, which is copied into mxc. It returns -1 when found and
    ''' 0 otherwise, and leaves mxc unfilled on failure.
    ''' </summary>
    Private Function GetMixerControl(ByVal hMixer As Long, ByVal componentType As Long, ByVal ctrlType As Long, ByRef mxc As MIXERCONTROL) As Long

        Dim mxl As MIXERLINE
        Dim mxlc As MIXERLINECONTROLS
        Dim lTemp As Long
        Dim hMem As Long

        mxl = New MIXERLINE
        mxl.cbStruct = Len(mxl)
        mxl.dwComponentType = componentType

        lTemp = mixerGetLineInfo(hMixer, mxl, MIXER_GETLINEINFOF_COMPONENTTYPE)
        If (lTemp = MMSYSERR_NOERROR) Then
            mxlc = New MIXERLINECONTROLS
            mxlc.cbStruct = Len(mxlc)
            mxlc.dwLineID = mxl.dwLineID
            mxlc.dwControl = ctrlType
            mxlc.cControls = 1
            ' cbmxctrl tells the API how many bytes one control occupies, matching the
            ' single-control buffer allocated below.
            mxlc.cbmxctrl = Len(mxc)

            hMem = GlobalAlloc(64, Len(mxc))
            mxlc.pamxctrl = GlobalLock(hMem)

            mxc.cbStruct = Len(mxc)

            lTemp = mixerGetLineControls(hMixer, mxlc, MIXER_GETLINECONTROLSF_ONEBYTYPE)
            If (lTemp = MMSYSERR_NOERROR) Then
                GetMixerControl = &HFFFFFFFF
                CopyStructFromPtr(mxc, mxlc.pamxctrl, Len(mxc))
            Else
                GetMixerControl = &H0
            End If

            ' The buffer is freed only after the copy into mxc, because its contents are lost once
            ' it is freed.
            GlobalFree(hMem)

        Else

            GetMixerControl = &H0

        End If

    End Function

#End Region

#Region " GetMixerControlNro "

    ''' <summary>
    ''' Walks destinations 0 to cDestinations minus 1 and returns the index of the first whose
    ''' component type is DST_WAVEIN (7), or -1 if none matches. The return codes of the
    ''' per-destination queries are not tested, so a failed query leaves the previous line's values
    ''' in mxl.
    ''' </summary>
    Private Function NroDestinationWaveIN(ByVal hMixer As Long) As Long

        Dim Desintation As Long
        Dim lAuxStr As Long
        Dim mxCaps As MIXERCAPS
        Dim mxl As MIXERLINE
        NroDestinationWaveIN = -1

        mxCaps = New MIXERCAPS
        mxl = New MIXERLINE
        mxl.cbStruct = Len(mxl)

        lAuxStr = Len(mxCaps)
        mixerGetDevCaps(hMixer, mxCaps, lAuxStr)

        For Desintation = 0 To mxCaps.cDestinations - 1

            mxl.dwDestination = Desintation
            mixerGetLineInfo(hMixer, mxl, MIXER_GETLINEINFOF_DESTINATION)

            If mxl.dwComponentType = MIXERLINE_COMPONENTTYPE_DST_WAVEIN Then

                NroDestinationWaveIN = mxl.dwDestination

                Exit For

            End If

        Next

    End Function

    ''' <summary>
    ''' Same two-step lookup as GetMixerControl, but it addresses the line as source NroConexao of
    ''' the wave-in destination (SOURCE flag). NroConexao is the MUX item index found by
    ''' GetControlValueMic or GetControlValueLineIN.
    ''' </summary>
    Private Function GetMixerControlNro(ByVal hMixer As Long, ByVal NroConexao As Long, ByVal ctrlType As Long, ByRef mxc As MIXERCONTROL) As Long

        Dim mxl As MIXERLINE
        Dim mxlc As MIXERLINECONTROLS
        Dim lTemp As Long
        Dim hMem As Long

        mxl = New MIXERLINE
        mxl.cbStruct = Len(mxl)
        mxl.dwDestination = NroDestinationWaveIN(hMixer)
        mxl.dwSource = NroConexao

        lTemp = mixerGetLineInfo(hMixer, mxl, MIXER_GETLINEINFOF_SOURCE)
        If (lTemp = MMSYSERR_NOERROR) Then

            mxlc = New MIXERLINECONTROLS
            mxlc.cbStruct = Len(mxlc)
            mxlc.dwLineID = mxl.dwLineID
            mxlc.dwControl = ctrlType
            mxlc.cControls = 1
            mxlc.cbmxctrl = Len(mxc)

            hMem = GlobalAlloc(64, Len(mxc))
            mxlc.pamxctrl = GlobalLock(hMem)

            mxc.cbStruct = Len(mxc)

            lTemp = mixerGetLineControls(hMixer, mxlc, MIXER_GETLINECONTROLSF_ONEBYTYPE)
            If (lTemp = MMSYSERR_NOERROR) Then
                GetMixerControlNro = &HFFFFFFFF
                CopyStructFromPtr(mxc, mxlc.pamxctrl, Len(mxc))
            Else
                GetMixerControlNro = &H0
            End If

            GlobalFree(hMem)

        Else

            GetMixerControlNro = &H0

        End If

    End Function

#End Region

#Region " SetControlValue "

    ''' <summary>
    ''' Writes one value to a control through a zeroed one-entry buffer. With cChannels = 1 the same
    ''' value applies to every channel. It returns True only when the API reports no error,
    ''' otherwise the default False.
    ''' </summary>
    Private Function SetControlValue(ByVal hMixer As Long, ByVal mxc As MIXERCONTROL, ByVal NewVolume As Long) As Boolean

        Dim mxcd As MIXERCONTROLDETAILS
        Dim lTemp As Long
        Dim hMem As Long

        Dim mxcdU As MIXERCONTROLDETAILS_UNSIGNED
        mxcd.Item = 0

        mxcd.dwControlID = mxc.dwControlID
        mxcd.cbStruct = Len(mxcd)

        mxcd.cbDetails = Len(mxcdU)
        hMem = GlobalAlloc(64, Len(mxcdU))
        mxcd.paDetails = GlobalLock(hMem)
        mxcd.cChannels = 1

        ' Scaling divides before multiplying. With lMaximum 65535, 65535 \ 100 = 655, so 50
        ' becomes 32750 and 100 becomes 65500. Controls with a maximum of 100 or less, such as
        ' on/off switches, receive the value unscaled.
        If mxc.lMaximum > 100 Then
            mxcdU.dwValue = NewVolume * (mxc.lMaximum \ 100)
        Else
            mxcdU.dwValue = NewVolume
        End If

        ' Clamping keeps the result within the control's range, so a mute value of 5 on a 0-1
        ' control is sent as 1.
        If mxcdU.dwValue > mxc.lMaximum Then mxcdU.dwValue = mxc.lMaximum
        If mxcdU.dwValue < mxc.lMinimum Then mxcdU.dwValue = mxc.lMinimum

        CopyPtrFromStruct(mxcd.paDetails, mxcdU, Len(mxcdU))

        ' The GET and SET value flags are both 0, so this flag works for the write.
        lTemp = mixerSetControlDetails(hMixer, mxcd, MIXER_GETCONTROLDETAILSF_VALUE)

        GlobalFree(hMem)

        If lTemp = MMSYSERR_NOERROR Then SetControlValue = True

    End Function

#End Region

#Region " GetControlValue "

    ''' <summary>
    ''' Reads one value from a control through a zeroed one-entry buffer and maps it back to the
    ''' 0-100 scale. If the read fails the buffer stays zeroed, so the raw value is 0.
    ''' </summary>
    Private Function GetControlValue(ByVal hMixer As Long, ByVal mxc As MIXERCONTROL) As Long

        Dim mxcd As MIXERCONTROLDETAILS
        Dim lTemp As Long
        Dim hMem As Long

        Dim mxcdU As MIXERCONTROLDETAILS_UNSIGNED
        mxcd.Item = 0

        mxcd.dwControlID = mxc.dwControlID
        mxcd.cbStruct = Len(mxcd)
        mxcd.cbDetails = Len(mxcdU)

        hMem = GlobalAlloc(64, Len(mxcdU))
        mxcd.paDetails = GlobalLock(hMem)
        mxcd.cChannels = 1

        lTemp = mixerGetControlDetails(hMixer, mxcd, MIXER_GETCONTROLDETAILSF_VALUE)
        CopyStructFromPtr(mxcdU, mxcd.paDetails, Len(mxcdU))

        If mxc.lMaximum > 100 Then
            ' Division comes before subtraction, and the "/" result is rounded when stored in
            ' Long. For example raw 32750, lMaximum 65535 and lMinimum 0 give 3275000 / 65535 ≈
            ' 49.97, which rounds to 50, the value SetControlValue was given.
            GetControlValue = (mxcdU.dwValue * 100) / mxc.lMaximum - mxc.lMinimum
        Else
            GetControlValue = mxcdU.dwValue
        End If

        GlobalFree(hMem)

    End Function

#End Region

    Private Function SelecionaTipoEntrada(ByVal hMixer As Long, ByVal mxc As MIXERCONTROL, ByVal lngNroControle As Long) As Long
        Dim mxcd As MIXERCONTROLDETAILS
        Dim lAuxStr As Long
        Dim lTemp As Long
        Dim hMem As Long
        Dim Item As Integer

        Dim mxcdB() As MIXERCONTROLDETAILS_BOOLEAN
        ReDim mxcdB(mxc.cMultipleItems - 1)

        mxcd.cbStruct = Len(mxcd)
        mxcd.dwControlID = mxc.dwControlID
        mxcd.cChannels = 1
        mxcd.Item = mxc.cMultipleItems
        mxcd.cbDetails = Len(mxcdB(0))

        ' One 4-byte boolean per item on one channel; for example 5 items need 20 bytes.
        lAuxStr = (mxcd.cbDetails * mxc.cMultipleItems) * mxcd.cChannels
        hMem = GlobalAlloc(64, lAuxStr)
        mxcd.paDetails = GlobalLock(hMem)

        lTemp = mixerGetControlDetails(hMixer, mxcd, MIXER_GETCONTROLDETAILSF_VALUE)

        For Item = 0 To (mxc.cMultipleItems - 1)
            ' Item i sits at paDetails plus i times cbDetails in the buffer.
            CopyStructFromPtr(mxcdB(Item), (mxcd.paDetails + (mxcd.cbDetails * Item)), mxcd.cbDetails)
            mxcdB(Item).fValue = False
        Next

        mxcdB(lngNroControle).fValue = 1

        For Item = 0 To (mxc.cMultipleItems - 1)
            CopyPtrFromStruct((mxcd.paDetails + (mxcd.cbDetails * Item)), mxcdB(Item), mxcd.cbDetails)

        Next

        mxcd.cbStruct = Len(mxcd)
        mxcd.dwControlID = mxc.dwControlID
        mxcd.cChannels = 1
        mxcd.Item = mxc.cMultipleItems
        mxcd.cbDetails = Len(mxcdB(0))

        lTemp = mixerSetControlDetails(hMixer, mxcd, MIXER_GETCONTROLDETAILSF_VALUE)

        GlobalFree(hMem)

    End Function

    ''' <summary>
    ''' Reads the list text of every MUX item, looks up each item's line by the ID in dwParam1, and
    ''' keeps the index of the last item whose line type is SRC_LINE (&amp;H1002). The -1 set first
    ''' is replaced at the end, so when nothing matches the result is 0.
    ''' </summary>
    Private Function GetControlValueLineIN(ByVal hMixer As Long, ByVal mxc As MIXERCONTROL) As Long
        Dim mxcd As MIXERCONTROLDETAILS
        Dim lAuxStr As Long
        Dim lTemp As Long
        Dim hMem As Long
        Dim Item As Integer
        Dim ItemLineIN As Integer
        Dim mxlTemp As MIXERLINE
        GetControlValueLineIN = -1

        Dim mxcdT(mxc.cMultipleItems - 1) As MIXERCONTROLDETAILS_LISTTEXT

        mxcd.cbStruct = Len(mxcd)
        mxcd.dwControlID = mxc.dwControlID
        mxcd.cChannels = 1
        mxcd.Item = mxc.cMultipleItems
        mxcd.cbDetails = Len(mxcdT(0))

        lAuxStr = (mxcd.cbDetails * mxc.cMultipleItems) * mxcd.cChannels
        hMem = GlobalAlloc(64, lAuxStr)
        mxcd.paDetails = GlobalLock(hMem)
        ' With flag 64 the memory is fixed, so the handle equals the locked address and either
        ' value works as the pointer.
        mxcd.paDetails = hMem
        lTemp = mixerGetControlDetails(hMixer, mxcd, MIXER_GETCONTROLDETAILSF_LISTTEXT)

        For Item = 0 To (mxc.cMultipleItems - 1)
            CopyStructFromPtr(mxcdT(Item), (mxcd.paDetails + (mxcd.cbDetails * Item)), mxcd.cbDetails)
        Next

        mxlTemp = New MIXERLINE

        For Item = 0 To (mxc.cMultipleItems - 1)
            mxlTemp.cbStruct = Len(mxlTemp)
            mxlTemp.dwLineID = mxcdT(Item).dwParam1
            lTemp = mixerGetLineInfo(hMixer, mxlTemp, 2) '2 = MIXER_GETLINEINFOF_LINEID

            ' A failed line query is skipped instead of ending the search.
            If (lTemp = MMSYSERR_NOERROR) And (mxlTemp.dwComponentType = MIXERLINE_COMPONENTTYPE_SRC_LINE) Then
                ItemLineIN = Item
            End If

        Next

        GlobalFree(hMem)

        GetControlValueLineIN = ItemLineIN

    End Function

    ''' <summary>
    ''' Same search as GetControlValueLineIN but for SRC_MICROPHONE (&amp;H1003); it returns the
    ''' last matching index, or 0 when none matches. The handle serves directly as the buffer
    ''' address because the memory is fixed.
    ''' </summary>
    Private Function GetControlValueMic(ByVal hMixer As Long, ByVal mxc As MIXERCONTROL) As Long
        Dim mxcd As MIXERCONTROLDETAILS
        Dim lAuxStr As Long
        Dim lTemp As Long
        Dim hMem As Long
        Dim Item As Integer
        Dim ItemMic As Integer
        Dim mxlTemp As MIXERLINE
        GetControlValueMic = -1

        Dim mxcdT(mxc.cMultipleItems - 1) As MIXERCONTROLDETAILS_LISTTEXT

        mxcd.cbStruct = Len(mxcd)
        mxcd.dwControlID = mxc.dwControlID
        mxcd.cChannels = 1
        mxcd.Item = mxc.cMultipleItems
        mxcd.cbDetails = Len(mxcdT(0))

        lAuxStr = (mxcd.cbDetails * mxc.cMultipleItems) * mxcd.cChannels
        hMem = GlobalAlloc(64, lAuxStr)
        mxcd.paDetails = hMem

        lTemp = mixerGetControlDetails(hMixer, mxcd, MIXER_GETCONTROLDETAILSF_LISTTEXT)

        For Item = 0 To (mxc.cMultipleItems - 1)
            CopyStructFromPtr(mxcdT(Item), (mxcd.paDetails + (mxcd.cbDetails * Item)), mxcd.cbDetails)
        Next

        mxlTemp = New MIXERLINE

        For Item = 0 To (mxc.cMultipleItems - 1)
            mxlTemp.cbStruct = Len(mxlTemp)
            mxlTemp.dwLineID = mxcdT(Item).dwParam1
            lTemp = mixerGetLineInfo(hMixer, mxlTemp, 2) '2 = MIXER_GETLINEINFOF_LINEID

            If (lTemp = MMSYSERR_NOERROR) And (mxlTemp.dwComponentType = MIXERLINE_COMPONENTTYPE_SRC_MICROPHONE) Then
                ItemMic = Item
            End If

        Next

        GlobalFree(hMem)

        GetControlValueMic = ItemMic

    End Function


    ''' <summary>
    ''' Appends nTexto to a new chat file named after the user's nickname in upper case and a
    ''' timestamp. Any error shows a message box and returns False; success returns True before the
    ''' error label is reached.
    ''' </summary>
    Public Function Grava_Chat(ByVal nTexto As String) As Boolean
        On Error GoTo L0
        ' "hh" is the 12-hour clock, so a morning and an evening message at the same clock time
        ' produce the same name and are appended to one file.
        Dim MMyArchivo As String = Format(Now, "yyyy_MM_dd_hh_mm_ss") & ".txt"

        Dim net As System.IO.FileStream
        Dim nLocalArquivoGravacao As String = VerificaPastaGravacao(varCliente.CaminhoGravacaoAudio)
        If nLocalArquivoGravacao = "" Then
            Exit Function
        End If

        ' CaminhoGravacaoAudio is read after the folder check, so a fall-back to the application
        ' folder made by that check already applies here.
        Dim nArquivo As String = varCliente.CaminhoGravacaoAudio & VerificaPastaGravacao(varCliente.CaminhoGravacaoAudio) & "Chat\Chat_"
        nArquivo = nArquivo & varCliente.Apelido.ToUpper & "_" & MMyArchivo

        Dim narquivo_copia As String
        narquivo_copia = nArquivo

        ' Locking on the type object serializes writes across every clsMixer instance in the
        ' process, and FileShare.None keeps other handles out while the file is open. Append mode
        ' creates the file if it does not exist.
        SyncLock (GetType(clsMixer))
            net = System.IO.File.Open(nArquivo, IO.FileMode.Append, IO.FileAccess.Write, IO.FileShare.None)

            ' ASCII encoding replaces every character outside 7-bit ASCII, such as accented
            ' letters, with "?".
            Dim MByte() As Byte = System.Text.Encoding.ASCII.GetBytes(nTexto)
            net.Write(MByte, 0, MByte.Length)

            net.Close()
        End SyncLock

        Return True
L0:
        MsgBox("Erro na Gravação de Chat!", MsgBoxStyle.Critical, "Erro")
        Return False

    End Function

    Public Property Linux As Long
        Get
            Return intLinux
        End Get
        Set(value As Long)
            intLinux = value
        End Set
    End Property
End Class
