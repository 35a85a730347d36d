' Keeps the in-memory image of one I/O module: its input bytes, its output bytes and, for the
' optical sensor modules, a register image and a queue of register writes. The constructor picks
' the module type, the byte layouts and the device slots that loops can claim, all from the module
' index. New readings arrive through the Friend Set methods. Loop code reads typed values from the
' properties and writes set points through SetFPWM, SetSPWM, SetAnalogOut and SetDigTMFCOut.
' Multi-byte words are little-endian, except the digital TMFC float, which is byte-reversed. One
' Mutex guards the shared arrays, the module info string and the write queue; Dispose closes it.
Option Strict On
Option Explicit On
Imports System.Threading


''' <summary>
''' One instance per module slot. The index passed to New fixes the type and layout for the object's
''' life. The one exception is SetInfo, which can widen a gas mix module's outputs from four slow
''' PWM channels to eight.
''' </summary>
Public Class clsB310HdwModule
    Implements IDisposable

#Region " Private Data "
    ' Local
    Private mbActive As Boolean
    Private mbHasInputs As Boolean
    Private mbHasOutputs As Boolean
    ''' <summary>
    ''' The error, retry and good counters are only stored here. They are written through SetErrors,
    ''' SetRetries and SetGood and read back through their properties.
    ''' </summary>
    Private miErrorCount As Integer
    Private miRetryCount As Integer
    Private miGoodCount As Integer
    ''' <summary>
    ''' This differs from the constructor's module index. Index 4 maps to type 6, indices 6 and 7 to
    ''' aux copies of types 1 and 5, and 10 through 13 all to type 10. The type-dependent branches
    ''' below test this value, not the index.
    ''' </summary>
    Private miModType As Integer                ' H/W module type (i.e. 0..127)
    ''' <summary>
    ''' When set, ModID adds 4 to the type-based ID, so a main and an aux module of the same type
    ''' get different IDs.
    ''' </summary>
    Private mbAuxModule As Boolean              ' True if aux module
    ''' <summary>
    ''' SetInputs replaces this whole array, so its length is whatever the last incoming array had.
    ''' The readers index fixed byte offsets into it.
    ''' </summary>
    Private mabInput As Byte()                  ' Curr module input values
    ''' <summary>
    ''' The layout depends on the module type. The setters write into this array in place, and
    ''' SetOutputs swaps in a new array.
    ''' </summary>
    Private mabOutput As Byte()                 ' Most recent output values
    Private msName As String                    ' Module name (e.g., "Analog I/O Expansion")
    Private msModInfo As String                 ' Module info returned from controller
    ''' <summary>
    ''' Each slot is free while LpAssgn is -1. AssignInputDevice claims a slot and FreeInputDevice
    ''' returns it.
    ''' </summary>
    Private mtInAssignments() As InpDev         ' Input dev assignment information
    Private mtOutAssignments() As OutDev        ' Output dev assignment information
    ''' <summary>
    ''' Indexed by slow PWM channel number. While a flag is True, SetSPWM leaves that channel alone,
    ''' so only OverrideSPWM can change it until ReleaseSPWM clears the flag.
    ''' </summary>
    Private mbOutOverrides() As Boolean         ' Misc PWM overridden flags

    ''' <summary>
    ''' Three probe sensitivities, each held between 0 and 100 by the ProbeSensitivity setter. Each
    ''' one also drives the fast PWM output with the same index.
    ''' </summary>
    Private mfProbeSens(2) As Single            ' Stores current probe sensitivities

    ''' <summary>
    ''' For a TMFC of type "Brooks", these two fields stand in for the input and output bytes.
    ''' SetBrooksTMFCPV writes the PV and DigTMFCIn reads it back. SetDigTMFCOut or BrooksTMFCSP
    ''' writes the SP.
    ''' </summary>
    Private mfBrooksTMFCPV As Single = 0
    Private mfBrooksTMFCSP As Single = 0        ' This is the static Brooks TMFC SP value
    ''' <summary>
    ''' Guards mabInput, mabOutput, msModInfo, mabPreSensReg, moWriteReqs and the Brooks PV/SP
    ''' handoff between the thread that refreshes readings and the threads that read values or set
    ''' outputs.
    ''' </summary>
    Private mMutex As Mutex

    ''' <summary>
    ''' Set only by SetInfo, and only for the gas mix module (type 3). Every other type keeps 0.
    ''' </summary>
    Private mfFWRev As Single
    Private meOutputCfg As DOUT_CFG
    Private mbSendCal As Boolean = False        ' True if sending cal regs to preSens

    ' Connection block (Private for now, maybe offer methods later) 
    Private moController As clsB310Controller
    ''' <summary>
    ''' The register image for types 8 and 9: 43 bytes for type 8 and 45 for type 9 at construction,
    ''' then whatever SetRegisters last delivered. The OptopH properties read fixed offsets into it.
    ''' </summary>
    Private mabPreSensReg As Byte()             ' Array of preSens register values
    ''' <summary>
    ''' A first-in, first-out queue of two-element Integer arrays holding {register, value}. It is
    ''' created only for types 8 and 9, so it stays Nothing for the other types and write requests
    ''' are ignored there.
    ''' </summary>
    Private moWriteReqs As Collection           ' Collection of write requests to the preSens

    ' Temporary variables 
    Private miOutOfRangeCount As Integer = 0

    ' Memory copy helpers
    Private Declare Ansi Sub CpySngToByte Lib "kernel32" Alias "RtlMoveMemory" (ByRef Destination As Byte, ByRef Source As Single, ByVal Length As Long)
    Private Declare Ansi Sub CpyByteToSng Lib "kernel32" Alias "RtlMoveMemory" (ByRef Destination As Single, ByRef Source As Byte, ByVal Length As Long)
#End Region

#Region " Class Interface "
    ' Enums 
    Public Enum DOUT_CFG
        DOUT_GasMix8 = 0
        DOUT_GasMix4 = 1
        DOUT_32Out = 2
    End Enum

    ' Slow PWM channels of the gas mix module (slot 3): 0-3 the sparge valves, 4-7 the overlay valves
    Public Enum OutDevIdxs
        CO2_PrimOut = 0
        N2_PrimOut = 1
        Air_OverlayOut = 4
        O2_OverlayOut = 5
        N2_OverlayOut = 6
        CO2_OverlayOut = 7
    End Enum

    ' The four sparge valves of the gas mix module (slot 3) by gas, as channel numbers for
    ' OverrideSPWM (same order as clsB310Loop.OutDevices)
    Public Enum MUX_CO2
        MUX_NUM = 0
    End Enum
    Public Enum MUX_N2
        MUX_NUM = 1
    End Enum
    Public Enum MUX_O2
        MUX_NUM = 2
    End Enum
    Public Enum MUX_AIR
        MUX_NUM = 3
    End Enum

    Public Enum XRS_State
        XRS_Startup = 0
        XRS_Init = 1
        XRS_ClrES = 2
        XRS_Run = 3
        XRS_Stop = 4
    End Enum

    ' Structures 
    Structure InpDev
        Dim DevType As clsB310Loop.InType
        Dim LpAssgn As Integer
        Dim LpDevice As String
    End Structure

    Structure OutDev
        Dim DevType As clsB310Loop.OutType
        Dim LpAssgn As Integer
        Dim LpDevice As String
    End Structure

    ' Public Properties
    Public ReadOnly Property ModuleName() As String
        Get
            Return msName
        End Get
    End Property

    Public ReadOnly Property Active() As Boolean
        Get
            Return mbActive
        End Get
    End Property

    ''' <summary>
    ''' Returns byte 16, the one extra byte past the eight analog words of an analog I/O module's
    ''' 17-byte input. The length check matters because SetInputs can deliver a shorter array, and
    ''' then this returns 0 instead of throwing.
    ''' </summary>
    Public ReadOnly Property TMFCByte() As Byte
        Get
            If ModType = 5 Then
                If UBound(mabInput) = 16 Then
                    Return mabInput(16)
                Else
                    Return 0
                End If
            Else
                Return 0
            End If

        End Get
    End Property

    Public ReadOnly Property BrooksTMFCPV() As Single
        Get
            Return mfBrooksTMFCPV
        End Get
    End Property

    Public Property BrooksTMFCSP() As Single
        Get
            Return mfBrooksTMFCSP
        End Get
        Set(ByVal Value As Single)
            mfBrooksTMFCSP = Value
        End Set
    End Property

    ''' <summary>
    ''' The serial number is only stored here. Nothing in this class reads it.
    ''' </summary>
    Public Property TMFCSerNum() As String
        Get
            Return msTMFCSerNum
        End Get
        Set(ByVal Value As String)
            msTMFCSerNum = Value
        End Set
    End Property

    Private msTMFCSerNum As String = ""
    ''' <summary>
    ''' Any value other than exactly "Brooks" clears the TMFC ID. DigTMFCIn and SetDigTMFCOut make
    ''' the same string test to choose between the byte image and the Brooks PV/SP fields.
    ''' </summary>
    Public Property TMFCType() As String
        Get
            Return msTMFCType
        End Get
        Set(ByVal Value As String)
            msTMFCType = Value
            If msTMFCType <> "Brooks" Then
                mabTMFCID = Nothing
            End If
        End Set
    End Property

    ''' <summary>
    ''' Nothing until SetTMFCID stores an ID, because New sets it to Nothing. Setting a non-Brooks
    ''' type clears it again.
    ''' </summary>
    Public ReadOnly Property TMFCID() As Byte()
        Get
            Return mabTMFCID
        End Get
    End Property

    Private mabTMFCID(4) As Byte
    Private msTMFCType As String = ""
    Public ReadOnly Property HasInputs() As Boolean
        Get
            Return mbHasInputs
        End Get
    End Property

    Public ReadOnly Property HasOutputs() As Boolean
        Get
            Return mbHasOutputs
        End Get
    End Property

    Public ReadOnly Property ModType() As Integer
        Get
            Return miModType
        End Get
    End Property

    ''' <summary>
    ''' The type goes in the high nibble and 4 is added for an aux module. For example, aux analog
    ''' I/O is type 5, so 5 * 16 + 4 = 84; a TMFC is type 10, giving 160.
    ''' </summary>
    Public ReadOnly Property ModID() As Byte
        Get
            Dim bMod As Byte
            bMod = CByte(miModType * 16)
            If mbAuxModule Then bMod = CByte(bMod + 4)
            Return bMod
        End Get
    End Property

    Public ReadOnly Property FWRev() As Single
        Get
            Return mfFWRev
        End Get
    End Property

    ''' <summary>
    ''' The lock covers only picking up the reference. Strings are immutable, so the caller keeps a
    ''' consistent value even if SetInfo runs next.
    ''' </summary>
    Public ReadOnly Property ModInfo() As String
        Get
            Dim sRV As String

            Me.mMutex.WaitOne()
            sRV = msModInfo
            Me.mMutex.ReleaseMutex()
            Return sRV
        End Get
    End Property

    ''' <summary>
    ''' Only the base power module (type 0) copies the setting into output byte 2. That byte sits
    ''' between the fast PWM word in bytes 0-1 and the slow PWM channels that start at byte 4. Other
    ''' types just remember the value.
    ''' </summary>
    Public Property DigitalOutputCfg() As DOUT_CFG
        Get
            Return meOutputCfg
        End Get
        Set(ByVal Value As DOUT_CFG)

            meOutputCfg = Value
            If miModType = 0 Then mabOutput(2) = CByte(meOutputCfg)
        End Set
    End Property

    Public ReadOnly Property RetryCount() As Integer
        Get
            Return miRetryCount
        End Get
    End Property

    Public Property ErrorCount() As Integer
        Get
            Return miErrorCount
        End Get
        Set(ByVal Value As Integer)
            miErrorCount = Value
        End Set
    End Property

    Public Property GoodCount() As Integer
        Get
            Return miGoodCount
        End Get
        Set(ByVal Value As Integer)
            miGoodCount = 0
        End Set
    End Property

    ''' <summary>
    ''' Returns the live array reference, not a copy. Each SetInputs call installs a new array, so
    ''' an array returned earlier keeps the data it had when it was current.
    ''' </summary>
    Public ReadOnly Property Inputs() As Byte()
        Get
            Dim abRV As Byte()

            Me.mMutex.WaitOne()
            abRV = mabInput
            Me.mMutex.ReleaseMutex()
            Return abRV
        End Get
    End Property

    ''' <summary>
    ''' Also the live reference. The output setters write into this same array in place, so an array
    ''' returned here shows later SetSPWM, SetFPWM and SetAnalogOut changes until SetOutputs swaps
    ''' the array.
    ''' </summary>
    Public ReadOnly Property Outputs() As Byte()
        Get
            Dim abRV As Byte()

            Me.mMutex.WaitOne()
            abRV = mabOutput
            Me.mMutex.ReleaseMutex()
            Return abRV
        End Get
    End Property

    ' RTD Count (Theromopile Module) 
    Public ReadOnly Property RTDCount() As Integer
        Get
            Dim iRV As Integer
            If miModType = 0 Then
                Me.mMutex.WaitOne()
                iRV = (mabInput(1) * 256) + mabInput(0)
                Me.mMutex.ReleaseMutex()
            Else
                iRV = 0
            End If
            Return iRV
        End Get
    End Property

    ' Calibration Count (Thermopile Module) 
    Public ReadOnly Property CalCount() As Integer
        Get
            Dim iRV As Integer
            If miModType = 0 Then
                Me.mMutex.WaitOne()
                iRV = (mabInput(3) * 256) + mabInput(2)
                Me.mMutex.ReleaseMutex()
            Else
                iRV = 0
            End If
            Return iRV
        End Get
    End Property

    ' Tach Frequency (Thermopile Module) 
    Public ReadOnly Property TachFreq() As Integer
        Get
            Dim iRV As Integer
            If miModType = 0 Then
                Me.mMutex.WaitOne()
                iRV = (mabInput(5) * 256) + mabInput(4)
                Me.mMutex.ReleaseMutex()
            Else
                iRV = 0
            End If
            Return iRV
        End Get
    End Property

    ' pH Freq (Main pH/DO Module) 
    Public ReadOnly Property pHFreq() As Integer
        Get
            Dim iRV As Integer
            If miModType = 1 Then
                Me.mMutex.WaitOne()
                iRV = (mabInput(1) * 256) + mabInput(0)
                Me.mMutex.ReleaseMutex()
            Else
                iRV = 0
            End If
            Return iRV
        End Get
    End Property

    ' DO Freq (Main pH/DO Module) 
    Public ReadOnly Property DOFreq() As Integer
        Get
            Dim iRV As Integer
            If miModType = 1 Then
                Me.mMutex.WaitOne()
                iRV = (mabInput(3) * 256) + mabInput(2)
                Me.mMutex.ReleaseMutex()
            Else
                iRV = 0
            End If
            Return iRV
        End Get
    End Property

    ' Raw Optical DO count (Optical DO module) 
    Public ReadOnly Property Raw_OpH() As Integer
        Get
            Dim iRV As Integer
            If miModType = 8 Then
                Me.mMutex.WaitOne()
                iRV = (mabInput(9) * 256) + mabInput(8)
                Me.mMutex.ReleaseMutex()
            Else
                iRV = 0
            End If
            Return iRV
        End Get
    End Property

    ' Raw DO Amplitude count (Optical DO Module) 
    Public ReadOnly Property Raw_Amp() As Integer
        Get
            Dim iRV As Integer
            If miModType = 8 Or miModType = 9 Then
                Me.mMutex.WaitOne()
                iRV = (CInt(mabInput(1)) * 256) + CInt(mabInput(0)) + _
                    (65536 * CInt(mabInput(2)))
                Me.mMutex.ReleaseMutex()
            Else
                iRV = 0
            End If
            Return iRV
        End Get
    End Property

    ' Raw DO Phase Count (Optical DO Module) 
    Public ReadOnly Property Raw_Phase() As Integer
        Get
            Dim iRV As Integer
            If miModType = 8 Or miModType = 9 Then
                Me.mMutex.WaitOne()
                iRV = (mabInput(5) * 256) + mabInput(4)
                Me.mMutex.ReleaseMutex()
            Else
                iRV = 0
            End If
            Return iRV
        End Get
    End Property

    ' Percent saturation reading (Optical DO Module) 
    Public ReadOnly Property Raw_ODO() As Integer
        Get
            Dim iRV As Integer
            If miModType = 9 Then
                Me.mMutex.WaitOne()
                iRV = (CInt(mabInput(9)) * 256 + CInt(mabInput(8)))
                Me.mMutex.ReleaseMutex()
            Else
                iRV = 0
            End If
            Return iRV
        End Get
    End Property

    ' Digital inputs (Base Level and Digital I/O modules)
    Default Public ReadOnly Property DigitalIn(ByVal Index As Integer) As Integer
        Get
            Dim iRV As Integer
            If miModType = 2 Then
                If Index < 0 Or Index > 2 Then
                    iRV = 0
                Else
                    Me.mMutex.WaitOne()
                    iRV = (mabInput(Index * 2 + 1) * 256) + mabInput(Index * 2)
                    Me.mMutex.ReleaseMutex()
                End If
            ElseIf miModType = 6 Then
                If Index < 0 Or Index > 7 Then
                    iRV = 0
                Else
                    Me.mMutex.WaitOne()
                    iRV = (mabInput(Index * 2 + 1) * 256 + mabInput(Index * 2))
                    Me.mMutex.ReleaseMutex()
                End If
            Else
                iRV = 0
            End If
            Return iRV
        End Get
    End Property

    ''' <summary>
    ''' Works when the type is 10 to 13. For non-Brooks devices, input bytes 0-3 hold a Single with
    ''' its most significant byte first. The bytes are reversed into abVal so RtlMoveMemory can lay
    ''' them out in the little-endian order Windows uses. A Brooks device returns the PV last stored
    ''' by SetBrooksTMFCPV.
    ''' </summary>
    Public ReadOnly Property DigTMFCIn() As Single
        Get
            Dim fRV As Single = 0
            Dim abVal(3) As Byte

            If miModType >= 10 And miModType <= 13 Then
                If msTMFCType <> "Brooks" Then
                    Me.mMutex.WaitOne()
                    abVal(0) = mabInput(3)
                    abVal(1) = mabInput(2)
                    abVal(2) = mabInput(1)
                    abVal(3) = mabInput(0)
                    ' For example, input bytes 63, 128, 0, 0 become abVal 0, 0, 128, 63, which is
                    ' the in-memory form of 1.0.
                    CpyByteToSng(fRV, abVal(0), 4)
                    Me.mMutex.ReleaseMutex()
                Else
                    Me.mMutex.WaitOne()
                    fRV = mfBrooksTMFCPV
                    Me.mMutex.ReleaseMutex()
                End If
            End If
            Return fRV
        End Get
    End Property


    ''' <summary>
    ''' The index is checked before the type. Channels 0-7 map to words at bytes Index * 2 and Index
    ''' * 2 + 1 of the analog module's input.
    ''' </summary>
    Public ReadOnly Property AnalogIn(ByVal Index As Integer) As Integer
        Get
            Dim iRV As Integer
            If Index < 0 Or Index > 7 Then
                iRV = 0
            ElseIf miModType = 5 Then
                Me.mMutex.WaitOne()
                iRV = (mabInput(Index * 2 + 1) * 256) + _
                    mabInput(Index * 2)
                Me.mMutex.ReleaseMutex()
            Else
                iRV = 0
            End If
            Return iRV
        End Get
    End Property

    ''' <summary>
    ''' The getter returns 0 for an index outside 0-2.
    ''' </summary>
    Public Property ProbeSensitivity(ByVal Index As Integer) As Single
        Get
            Try
                If Index < 0 Or Index > 2 Then
                    Return 0
                Else
                    Return mfProbeSens(Index)
                End If
            Catch ex As Exception
                MsgBox("Error: clsB310HdwModule.ProbeSensitivity.Get. " + ex.ToString)
                If ActivityLog.Logger IsNot Nothing Then
                    ActivityLog.Logger.LogEvent(clsQUAVOVEXEventLogger.LogType.ERR, clsQUAVOVEXEventLogger.LogTargets.FILE, _
                                                        ex.ToString + " " + ex.StackTrace)
                End If
            End Try

        End Get

        Set(ByVal Value As Single)
            Try
                If Index >= 0 And Index < 3 Then
                    ' Out-of-range sensitivities are clamped to the 0-100 range, not rejected.
                    If Value > 100 Then
                        mfProbeSens(Index) = 100.0F
                    ElseIf Value < 0 Then
                        mfProbeSens(Index) = 0.0F
                    Else
                        mfProbeSens(Index) = Value
                    End If
                    ' Maps sensitivity to a fast PWM count that falls as sensitivity rises. For
                    ' example, 0 gives 90 * 10.23 = 920.7, which rounds to 921; 50 gives 55 *
                    ' 10.23 = 562.65, or 563; 100 gives 20 * 10.23 = 204.6, or 205.
                    Dim i As Integer = CInt((90 - (mfProbeSens(Index) * 0.7)) * 10.23)
                    ' SetFPWM writes only where the type and index fit: index 0 on base power, or
                    ' 0-2 on base level. Otherwise only the stored sensitivity changes.
                    SetFPWM(Index, i)
                End If

            Catch ex As Exception
                MsgBox("Error: clsB310HdwModule.ProbeSensitivity.Set " + ex.ToString)
                If ActivityLog.Logger IsNot Nothing Then
                    ActivityLog.Logger.LogEvent(clsQUAVOVEXEventLogger.LogType.ERR, clsQUAVOVEXEventLogger.LogTargets.FILE, _
                                                        ex.ToString + " " + ex.StackTrace)
                End If
            End Try

        End Set
    End Property

    ''' <summary>
    ''' Only stored and returned here.
    ''' </summary>
    Public Property SendCal() As Boolean
        Get
            Return mbSendCal
        End Get
        Set(ByVal value As Boolean)
            mbSendCal = value
        End Set
    End Property

    ' Get the optical H sensor current (microAmps)
    Public ReadOnly Property OptopHSensorCurrent() As Integer
        Get
            ' The optical register properties return 0, or "" for the firmware string, on any type
            ' other than 8 or 9. They also return 0 once Dispose has set mMutex to Nothing.
            Dim iRV As Integer = 0
            If miModType <> 8 And miModType <> 9 Then Return 0
            If Not (mMutex Is Nothing) Then
                mMutex.WaitOne()
                iRV = mabPreSensReg(0)
                mMutex.ReleaseMutex()
            End If
            Return iRV
        End Get
    End Property

    ' Get the reference LED current
    Public ReadOnly Property OptopHReferenceCurrent() As Integer
        Get
            Dim iRV As Integer = 0
            If miModType <> 8 And miModType <> 9 Then Return 0
            If Not (mMutex Is Nothing) Then
                mMutex.WaitOne()
                iRV = mabPreSensReg(1)
                mMutex.ReleaseMutex()
            End If
            Return iRV
        End Get
    End Property

    ' Get the Modulation Frequency
    Public ReadOnly Property OptopHModulationFreq() As Integer
        Get
            Dim iRV As Integer = 0
            If miModType <> 8 And miModType <> 9 Then Return 0
            If Not (mMutex Is Nothing) Then
                mMutex.WaitOne()
                iRV = mabPreSensReg(2)
                mMutex.ReleaseMutex()
            End If
            Return iRV
        End Get
    End Property

    ' Get the sample rate (SpH module)
    Public ReadOnly Property OptopHSampleRate() As Integer
        Get
            ' Type 8 keeps the sample rate in the single register 3. Type 9 keeps it as a
            ' little-endian word in registers 29-30, which is why type 9's firmware text starts
            ' two registers later.
            Dim iRV As Integer = 0
            If miModType <> 8 And miModType <> 9 Then Return 0
            If Not (mMutex Is Nothing) Then
                mMutex.WaitOne()
                If miModType = 8 Then
                    iRV = mabPreSensReg(3)
                ElseIf miModType = 9 Then
                    iRV = CInt(mabPreSensReg(30) * 256 + mabPreSensReg(29))
                End If
                mMutex.ReleaseMutex()
            End If
            Return iRV
        End Get
    End Property


    Public ReadOnly Property OptopHAveraging() As Integer
        Get
            Dim iRV As Integer = 0
            If miModType <> 8 And miModType <> 9 Then Return 0
            If Not (mMutex Is Nothing) Then
                mMutex.WaitOne()
                iRV = mabPreSensReg(4)
                mMutex.ReleaseMutex()
            End If
            Return iRV
        End Get
    End Property


    Public ReadOnly Property OptopHWDTConfig() As Integer
        Get
            Dim iRV As Integer = 0
            If miModType <> 8 And miModType <> 9 Then Return 0
            If Not (mMutex Is Nothing) Then
                mMutex.WaitOne()
                iRV = mabPreSensReg(5)
                mMutex.ReleaseMutex()
            End If
            Return iRV
        End Get
    End Property

    Public ReadOnly Property OptopHSelfTestConfig() As Integer
        Get
            Dim iRV As Integer = 0
            If miModType <> 8 And miModType <> 9 Then Return 0
            If Not (mMutex Is Nothing) Then
                mMutex.WaitOne()
                iRV = mabPreSensReg(6)
                mMutex.ReleaseMutex()
            End If
            Return iRV
        End Get
    End Property

    Public ReadOnly Property OptopHAPLConfig() As Integer
        Get
            Dim iRV As Integer = 0
            If miModType <> 8 And miModType <> 9 Then Return 0
            If Not (mMutex Is Nothing) Then
                mMutex.WaitOne()
                iRV = mabPreSensReg(7)
                mMutex.ReleaseMutex()
            End If
            Return iRV
        End Get
    End Property

    Public ReadOnly Property OptopHEchoStatus() As Integer
        Get
            Dim iRV As Integer = 0
            If miModType <> 8 And miModType <> 9 Then Return 0
            If Not (mMutex Is Nothing) Then
                mMutex.WaitOne()
                iRV = mabPreSensReg(8)
                mMutex.ReleaseMutex()
            End If
            Return iRV
        End Get
    End Property

    Public ReadOnly Property OptoDOOxyUnit() As Integer
        Get
            Dim iRV As Integer = 0
            If miModType <> 8 And miModType <> 9 Then Return 0
            If Not (mMutex Is Nothing) Then
                mMutex.WaitOne()
                iRV = mabPreSensReg(9)
                mMutex.ReleaseMutex()
            End If
            Return iRV
        End Get
    End Property

    Public ReadOnly Property OptopHSensorType() As Integer
        Get
            Dim iRV As Integer = 0
            If miModType <> 8 And miModType <> 9 Then Return 0
            If Not (mMutex Is Nothing) Then
                mMutex.WaitOne()
                iRV = mabPreSensReg(10)
                mMutex.ReleaseMutex()
            End If
            Return iRV
        End Get
    End Property

    Public ReadOnly Property OptopHOperMode() As Integer
        Get
            Dim iRV As Integer = 0
            If miModType <> 8 And miModType <> 9 Then Return 0
            If Not (mMutex Is Nothing) Then
                mMutex.WaitOne()
                iRV = mabPreSensReg(11)
                mMutex.ReleaseMutex()
            End If
            Return iRV
        End Get
    End Property

    Public ReadOnly Property OptopHUnitID() As Integer
        Get
            Dim iRV As Integer = 0
            If miModType <> 8 And miModType <> 9 Then Return 0
            If Not (mMutex Is Nothing) Then
                mMutex.WaitOne()
                iRV = mabPreSensReg(12)
                mMutex.ReleaseMutex()
            End If
            Return iRV
        End Get
    End Property

    Public ReadOnly Property OptopHRefAmplitudeLow() As Integer
        Get
            ' The two reference amplitudes are little-endian words in registers 13-14 and 15-16.
            Dim iRV As Integer = 0
            If miModType <> 8 And miModType <> 9 Then Return 0
            If Not (mMutex Is Nothing) Then
                mMutex.WaitOne()
                iRV = mabPreSensReg(14) * 256 + mabPreSensReg(13)
                mMutex.ReleaseMutex()
            End If
            Return iRV
        End Get
    End Property

    Public ReadOnly Property OptopHRefAmplitudeHigh() As Integer
        Get
            Dim iRV As Integer = 0
            If miModType <> 8 And miModType <> 9 Then Return 0
            If Not (mMutex Is Nothing) Then
                mMutex.WaitOne()
                iRV = mabPreSensReg(16) * 256 + mabPreSensReg(15)
                mMutex.ReleaseMutex()
            End If
            Return iRV
        End Get
    End Property

    Public ReadOnly Property OptopHCalParam1() As Integer
        Get
            ' The six calibration parameters follow as little-endian word pairs: 17-18, 19-20,
            ' 21-22, 23-24, 25-26 and 27-28.
            Dim iRV As Integer = 0
            If miModType <> 8 And miModType <> 9 Then Return 0
            If Not (mMutex Is Nothing) Then
                mMutex.WaitOne()
                iRV = mabPreSensReg(18) * 256 + mabPreSensReg(17)
                mMutex.ReleaseMutex()
            End If
            Return iRV
        End Get
    End Property

    Public ReadOnly Property OptopHCalParam2() As Integer
        Get
            Dim iRV As Integer = 0
            If miModType <> 8 And miModType <> 9 Then Return 0
            If Not (mMutex Is Nothing) Then
                mMutex.WaitOne()
                iRV = mabPreSensReg(20) * 256 + mabPreSensReg(19)
                mMutex.ReleaseMutex()
            End If
            Return iRV
        End Get
    End Property

    Public ReadOnly Property OptopHCalParam3() As Integer
        Get
            Dim iRV As Integer = 0
            If miModType <> 8 And miModType <> 9 Then Return 0
            If Not (mMutex Is Nothing) Then
                mMutex.WaitOne()
                iRV = mabPreSensReg(22) * 256 + mabPreSensReg(21)
                mMutex.ReleaseMutex()
            End If
            Return iRV
        End Get
    End Property

    Public ReadOnly Property OptopHCalParam4() As Integer
        Get
            Dim iRV As Integer = 0
            If miModType <> 8 And miModType <> 9 Then Return 0
            If Not (mMutex Is Nothing) Then
                mMutex.WaitOne()
                iRV = mabPreSensReg(24) * 256 + mabPreSensReg(23)
                mMutex.ReleaseMutex()
            End If
            Return iRV
        End Get
    End Property

    Public ReadOnly Property OptopHCalParam5() As Integer
        Get
            Dim iRV As Integer = 0
            If miModType <> 8 And miModType <> 9 Then Return 0
            If Not (mMutex Is Nothing) Then
                mMutex.WaitOne()
                iRV = mabPreSensReg(26) * 256 + mabPreSensReg(25)
                mMutex.ReleaseMutex()
            End If
            Return iRV
        End Get
    End Property

    Public ReadOnly Property OptopHCalParam6() As Integer
        Get
            Dim iRV As Integer = 0
            If miModType <> 8 And miModType <> 9 Then Return 0
            If Not (mMutex Is Nothing) Then
                mMutex.WaitOne()
                iRV = mabPreSensReg(28) * 256 + mabPreSensReg(27)
                mMutex.ReleaseMutex()
            End If
            Return iRV
        End Get
    End Property

    Public ReadOnly Property OptopHFirmwareRev() As String
        Get
            ' Builds 14 characters, one per register: 29-42 for type 8 or 31-44 for type 9. Zero
            ' bytes stay in the string as null characters instead of ending it.
            Dim iRV As Integer
            Dim sRV As String = ""

            If miModType <> 8 And miModType <> 9 Then Return ""
            If Not (mMutex Is Nothing) Then
                mMutex.WaitOne()
                If miModType = 8 Then
                    For iRV = 29 To 42
                        sRV = sRV + Chr(mabPreSensReg(iRV))
                    Next
                ElseIf miModType = 9 Then
                    For iRV = 31 To 44
                        sRV = sRV + Chr(mabPreSensReg(iRV))
                    Next
                End If
                mMutex.ReleaseMutex()
            End If
            Return sRV
        End Get
    End Property

#End Region

#Region " Class Methods "

    ''' <summary>
    ''' Queues the write without touching the register image. It is ignored for non-optical types
    ''' and when the queue was never created; if the mutex has been disposed, the request is
    ''' dropped.
    ''' </summary>
    Public Sub WriteOptopHRegister(ByVal Register As Integer, ByVal Value As Integer)
        If miModType <> 8 And miModType <> 9 Then Exit Sub
        If moWriteReqs Is Nothing Then Exit Sub
        If Not (mMutex Is Nothing) Then
            Dim iData(1) As Integer
            mMutex.WaitOne()
            iData(0) = Register
            iData(1) = Value
            moWriteReqs.Add(iData)
            mMutex.ReleaseMutex()
        End If

    End Sub

    ''' <summary>
    ''' Dequeues the oldest request. Collection indexes start at 1, so item 1 is the first one
    ''' added. Returns Nothing when the queue is missing or empty.
    ''' </summary>
    Friend Function GetWriteRegRequest() As Integer()
        ' This function is for internal use by the FOXController class
        Dim iRV(1) As Integer

        If moWriteReqs Is Nothing Then Return Nothing
        If Not (mMutex Is Nothing) Then
            mMutex.WaitOne()
            If moWriteReqs.Count > 0 Then
                iRV = CType(moWriteReqs(1), Integer())
                moWriteReqs.Remove(1)
            Else
                iRV = Nothing
            End If
            mMutex.ReleaseMutex()
        End If

        Return iRV
    End Function

    ''' <summary>
    ''' Sets the type, the byte layouts, the device slots and the override flags from ModIndex. An
    ''' index outside 0-13 matches no case: the arrays stay Nothing and the type keeps its default
    ''' of 0. Exceptions are shown in a message box and logged, so construction itself does not
    ''' throw.
    ''' </summary>
    Friend Sub New(ByVal ModIndex As Integer, ByVal Ctrlr As clsB310Controller)
        Try
            mMutex = New Mutex
            mbActive = False            ' Assume not active
            msModInfo = "No info available"
            miRetryCount = 0
            miErrorCount = 0                ' No errors yet
            moController = Ctrlr         ' Hold onto the foxcontroller
            mabTMFCID = Nothing         ' Init the TMFC ID 
            Dim ii As Integer
            ' Module defaults based upon module type
            Select Case ModIndex
                Case 0 ' base power thermopile input
                    msName = "Base Power"
                    miModType = 0
                    meOutputCfg = DOUT_CFG.DOUT_GasMix8
                    mbAuxModule = False
                    mbHasInputs = True
                    mbHasOutputs = True
                    ' Six input bytes: the RTD count in 0-1, the calibration count in 2-3 and the
                    ' tach frequency in 4-5.
                    ReDim mabInput(5)
                    For ii = 0 To 5
                        mabInput(ii) = 0
                    Next
                    ' Necessary for the requirements of the thermopile to set the outputs for a certain way 
                    ReDim mabOutput(35)
                    ' The 36 bytes hold the fast PWM word in 0-1, the output configuration in byte
                    ' 2, and eight slow PWM channels at 4 bytes each in bytes 4-35. Channel n's
                    ' period starts at (n - 2) * 4 + 4.
                    For ii = 0 To 35
                        mabOutput(ii) = 0
                    Next
                    ReDim mtInAssignments(1)
                    ' Primary input for this module is the RTD, but we'll also assign the Tach input here. 
                    mtInAssignments(0).DevType = clsB310Loop.InType.IT_RTD
                    mtInAssignments(0).LpAssgn = -1
                    mtInAssignments(0).LpDevice = ""
                    mtInAssignments(1).DevType = clsB310Loop.InType.IT_TACH
                    mtInAssignments(1).LpAssgn = -1
                    mtInAssignments(1).LpDevice = ""
                    ' The slot numbers match the output setters' index: 0 is the fast PWM output
                    ' and 2-9 are slow PWM channels. FreeOutputDevice passes a slot number
                    ' straight to SetFPWM or SetSPWM.
                    ReDim mtOutAssignments(9)
                    ' First output (Heat) is Fast PWM 
                    mtOutAssignments(0).DevType = clsB310Loop.OutType.OT_FPWM
                    mtOutAssignments(0).LpAssgn = -1
                    mtOutAssignments(0).LpDevice = ""
                    ' Second output is not used. This is for compatibility. 
                    mtOutAssignments(1).DevType = clsB310Loop.OutType.OT_NONE
                    mtOutAssignments(1).LpAssgn = -1
                    mtOutAssignments(1).LpDevice = ""
                    ' The remaining outputs are Slow PWMs 
                    For ii = 2 To 9
                        mtOutAssignments(ii).DevType = clsB310Loop.OutType.OT_SPWM
                        mtOutAssignments(ii).LpAssgn = -1
                        mtOutAssignments(ii).LpDevice = ""
                    Next
                    ' Sized like mtOutAssignments so slow PWM channels 2-9 index it directly.
                    ' Entries 0 and 1 are never set by the override methods.
                    ReDim mbOutOverrides(9)
                    For ii = 0 To 9
                        mbOutOverrides(ii) = False
                    Next
                Case 1 ' Main pH/DO 
                    msName = "Main ph/DO"
                    miModType = 1
                    mbAuxModule = False
                    mbHasInputs = True
                    mbHasOutputs = False
                    ReDim mabInput(3)
                    For ii = 0 To 3
                        mabInput(ii) = 0
                    Next
                    ' A one-byte placeholder, since this module has no outputs. No output slots
                    ' are created.
                    ReDim mabOutput(0)
                    ReDim mtInAssignments(1)
                    mtInAssignments(0).DevType = clsB310Loop.InType.IT_PH
                    mtInAssignments(0).LpAssgn = -1
                    mtInAssignments(0).LpDevice = ""
                    mtInAssignments(1).DevType = clsB310Loop.InType.IT_DO
                    mtInAssignments(1).LpAssgn = -1
                    mtInAssignments(1).LpDevice = ""
                Case 2 ' 3-stage level
                    msName = "Base Level"
                    miModType = 2
                    mbAuxModule = False
                    mbHasInputs = True
                    mbHasOutputs = True
                    ReDim mabInput(5)
                    For ii = 0 To 5
                        mabInput(ii) = 0
                    Next
                    ' Three fast PWM words, matching SetFPWM's index range 0-2 for type 2.
                    ReDim mabOutput(5)
                    For ii = 0 To 5
                        mabOutput(ii) = 0
                    Next
                    ReDim mtInAssignments(2)
                    ' There are three levels 
                    For ii = 0 To 2
                        mtInAssignments(ii).DevType = clsB310Loop.InType.IT_COND
                        mtInAssignments(ii).LpAssgn = -1
                        mtInAssignments(ii).LpDevice = ""
                    Next
                    ReDim mbOutOverrides(2)
                    For ii = 0 To 2
                        mbOutOverrides(ii) = False
                    Next
                Case 3 ' Gas Mix 4-8
                    msName = "Base Gas Mix"
                    miModType = 3
                    mbAuxModule = False
                    mbHasInputs = False
                    mbHasOutputs = True
                    ReDim mabInput(0)
                    ' This may need to expand to allow for FW changes 
                    ReDim mabOutput(15)
                    For ii = 0 To 15
                        mabOutput(ii) = 0
                    Next
                    ' Four slow PWM channels, 4 bytes each, in the 16-byte image. SetInfo can
                    ' widen both the image and these slots to eight channels; mbOutOverrides is
                    ' already sized for eight.
                    ReDim mtOutAssignments(3)
                    For ii = 0 To 3
                        mtOutAssignments(ii).DevType = clsB310Loop.OutType.OT_SPWM
                        mtOutAssignments(ii).LpAssgn = -1
                        mtOutAssignments(ii).LpDevice = ""
                    Next
                    ReDim mbOutOverrides(7)
                    For ii = 0 To 7
                        mbOutOverrides(ii) = False
                    Next
                Case 4 ' Digital (bi-direction) I/O 
                    msName = "Digital I/O"
                    ' Module index 4 becomes type 6, the value the Digital I/O branches test.
                    miModType = 6
                    mbAuxModule = False
                    mbHasInputs = True
                    mbHasOutputs = True
                    ReDim mabInput(15)
                    For ii = 0 To 15
                        mabInput(ii) = 0
                    Next
                    ' Sixteen slow PWM channels at 4 bytes each, with the period word first and
                    ' then the on-time word.
                    ReDim mabOutput(63)
                    For ii = 0 To 63
                        mabOutput(ii) = 0
                    Next
                    ReDim mtInAssignments(7)
                    For ii = 0 To 7
                        mtInAssignments(ii).DevType = clsB310Loop.InType.IT_DIGITAL
                        mtInAssignments(ii).LpAssgn = -1
                        mtInAssignments(ii).LpDevice = ""
                    Next
                    ReDim mtOutAssignments(15)
                    For ii = 0 To 15
                        mtOutAssignments(ii).DevType = clsB310Loop.OutType.OT_SPWM
                        mtOutAssignments(ii).LpAssgn = -1
                        mtOutAssignments(ii).LpDevice = ""
                    Next
                    ReDim mbOutOverrides(15)
                    For ii = 0 To 15
                        mbOutOverrides(ii) = False
                    Next
                Case 5 ' Analog I/O 
                    msName = "Main Analog I/O"
                    miModType = 5
                    mbAuxModule = False
                    mbHasInputs = True
                    mbHasOutputs = True
                    ' Eight analog words in bytes 0-15, plus byte 16 returned by TMFCByte.
                    ReDim mabInput(16)
                    For ii = 0 To 16
                        mabInput(ii) = 0
                    Next
                    ReDim mabOutput(15)
                    For ii = 0 To 15
                        mabOutput(ii) = 0
                    Next
                    ReDim mtInAssignments(7)
                    For ii = 0 To 7
                        mtInAssignments(ii).DevType = clsB310Loop.InType.IT_ANALOG
                        mtInAssignments(ii).LpAssgn = -1
                        mtInAssignments(ii).LpDevice = ""
                    Next
                    ' Slots 0-3 are current outputs and 4-7 are voltage outputs. SetAnalogOut
                    ' writes all eight as 12-bit words at bytes Index * 2.
                    ReDim mtOutAssignments(7)
                    For ii = 0 To 3
                        mtOutAssignments(ii).DevType = clsB310Loop.OutType.OT_ANALOG_I
                        mtOutAssignments(ii).LpAssgn = -1
                        mtOutAssignments(ii).LpDevice = ""
                    Next
                    For ii = 4 To 7
                        mtOutAssignments(ii).DevType = clsB310Loop.OutType.OT_ANALOG_V
                        mtOutAssignments(ii).LpAssgn = -1
                        mtOutAssignments(ii).LpDevice = ""
                    Next
                    ReDim mbOutOverrides(7)
                    For ii = 0 To 7
                        mbOutOverrides(ii) = False
                    Next
                Case 6 ' Aux pH/DO
                    msName = "Aux pH/DO"
                    ' Same layout as the main pH/DO module. Only mbAuxModule, and so ModID, tells
                    ' them apart.
                    miModType = 1
                    mbAuxModule = True
                    mbHasInputs = True
                    mbHasOutputs = False
                    ReDim mabInput(3)
                    For ii = 0 To 3
                        mabInput(ii) = 0
                    Next
                    ReDim mabOutput(0)
                    ReDim mtInAssignments(1)
                    mtInAssignments(0).DevType = clsB310Loop.InType.IT_PH
                    mtInAssignments(0).LpAssgn = -1
                    mtInAssignments(0).LpDevice = ""
                    mtInAssignments(1).DevType = clsB310Loop.InType.IT_DO
                    mtInAssignments(1).LpAssgn = -1
                    mtInAssignments(1).LpDevice = ""

                Case 7 'Aux analog I/O
                    msName = "Aux Analog I/O"
                    miModType = 5
                    mbAuxModule = True
                    mbHasInputs = True
                    mbHasOutputs = True
                    ReDim mabInput(16)
                    For ii = 0 To 16
                        mabInput(ii) = 0
                    Next
                    ReDim mabOutput(15)
                    For ii = 0 To 15
                        mabOutput(ii) = 0
                    Next
                    ReDim mtInAssignments(7)
                    For ii = 0 To 7
                        mtInAssignments(ii).DevType = clsB310Loop.InType.IT_ANALOG
                        mtInAssignments(ii).LpAssgn = -1
                        mtInAssignments(ii).LpDevice = ""
                    Next
                    ReDim mtOutAssignments(7)
                    For ii = 0 To 3
                        mtOutAssignments(ii).DevType = clsB310Loop.OutType.OT_ANALOG_I
                        mtOutAssignments(ii).LpAssgn = -1
                        mtOutAssignments(ii).LpDevice = ""
                    Next
                    For ii = 4 To 7
                        mtOutAssignments(ii).DevType = clsB310Loop.OutType.OT_ANALOG_V
                        mtOutAssignments(ii).LpAssgn = -1
                        mtOutAssignments(ii).LpDevice = ""
                    Next
                    ReDim mbOutOverrides(7)
                    For ii = 0 To 7
                        mbOutOverrides(ii) = False
                    Next
                Case 8
                    msName = "Opto pH" ' sometimes this is the spH
                    miModType = 8
                    mbAuxModule = False
                    mbHasInputs = True
                    mbHasOutputs = False ' This will have to change when PreSens firmware starts using the outputs
                    ReDim mabInput(11)
                    For ii = 0 To 11
                        mabInput(ii) = 0
                    Next
                    ReDim mabOutput(11)
                    For ii = 0 To 11
                        mabOutput(ii) = 0
                    Next
                    ' Registers 0-42 cover the single-byte settings, the word-sized amplitudes and
                    ' calibration parameters, and the 14-byte firmware text read by the OptopH
                    ' properties.
                    ReDim mabPreSensReg(42)
                    For ii = 0 To 42
                        mabPreSensReg(ii) = 0
                    Next
                    ReDim mtInAssignments(0) ' This will have to change if the preSens outputs get used by the rc
                    mtInAssignments(0).DevType = clsB310Loop.InType.IT_SSPH
                    mtInAssignments(0).LpAssgn = -1
                    ' outputs here are static and do not need to be loop assigned
                    moWriteReqs = New Collection

                Case 9
                    msName = "Opto DO" ' sometimes this is the spDO2
                    miModType = 9
                    mbAuxModule = False
                    mbHasInputs = True
                    mbHasOutputs = False ' This will have to change when PreSens firmware starts using the outputs
                    ReDim mabInput(11)
                    For ii = 0 To 11
                        mabInput(ii) = 0
                    Next
                    ReDim mabOutput(11)
                    For ii = 0 To 11
                        mabOutput(ii) = 0
                    Next
                    ' Two more registers than type 8, because the sample rate takes a word at
                    ' 29-30 and pushes the firmware text to 31-44.
                    ReDim mabPreSensReg(44)
                    For ii = 0 To 44
                        mabPreSensReg(ii) = 0
                    Next
                    ReDim mtInAssignments(0) ' This will have to change if the preSens outputs get used by the rc
                    mtInAssignments(0).DevType = clsB310Loop.InType.IT_SSDO
                    mtInAssignments(0).LpAssgn = -1
                    'outputs here are static and do not need to be loop assigned
                    moWriteReqs = New Collection

                Case 10 To 13
                    ' Indices 10-13 give the names TMFC1 to TMFC4. All four share type 10, so
                    ' ModID is the same for each.
                    msName = "TMFC" + CStr(ModIndex - 9)
                    miModType = 10
                    meOutputCfg = DOUT_CFG.DOUT_GasMix8
                    mbAuxModule = False
                    mbHasInputs = True
                    mbHasOutputs = True
                    ' Four input bytes and four output bytes: one byte-reversed Single each way.
                    ReDim mabInput(3)
                    ' This may need to expand to allow for FW changes 
                    For ii = 0 To 3
                        mabInput(ii) = 0
                    Next
                    ReDim mabOutput(3)
                    For ii = 0 To 3
                        mabOutput(ii) = 0
                    Next
                    ReDim mtInAssignments(1)
                    mtInAssignments(0).DevType = clsB310Loop.InType.IT_DTMFC
                    mtInAssignments(0).LpAssgn = -1
                    mtInAssignments(0).LpDevice = ""
                    mtInAssignments(1).DevType = clsB310Loop.InType.IT_DTMFC
                    mtInAssignments(1).LpAssgn = -1
                    mtInAssignments(1).LpDevice = ""
                    ReDim mtOutAssignments(1)
                    mtOutAssignments(0).DevType = clsB310Loop.OutType.OT_DTMFC
                    mtOutAssignments(0).LpAssgn = -1
                    mtOutAssignments(0).LpDevice = ""
                    mtOutAssignments(1).DevType = clsB310Loop.OutType.OT_DTMFC
                    mtOutAssignments(1).LpAssgn = -1
                    mtOutAssignments(1).LpDevice = ""

                    ReDim mbOutOverrides(1)
                    mbOutOverrides(0) = False
                    mbOutOverrides(1) = False
            End Select

        Catch ex As Exception
            MsgBox("Error: clsB310HdwModule.New. " + ex.ToString)
            If ActivityLog.Logger IsNot Nothing Then
                ActivityLog.Logger.LogEvent(clsQUAVOVEXEventLogger.LogType.ERR, clsQUAVOVEXEventLogger.LogTargets.FILE, _
                                                    ex.ToString + " " + ex.StackTrace)
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Dispose closes the mutex and drops its reference. After that, the members that check mMutex
    ''' for Nothing return their default values.
    ''' </summary>
    Friend Sub Dispose() Implements System.IDisposable.Dispose
        ' All the cleanup happens in Dispose(True). Suppressing finalization stops the garbage
        ' collector from running it again.
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

    ' This Sub is Overloadable 
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        ' Dispose code here 
        If ActivityLog.Logger IsNot Nothing Then
            ActivityLog.Logger.LogEvent(clsQUAVOVEXEventLogger.LogType.INFO, clsQUAVOVEXEventLogger.LogTargets.FILE, _
                                        "Disposing clsHdwModule")
        End If

        If Not mMutex Is Nothing Then
            mMutex.Close()
            mMutex = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Returns the internal array itself, so element changes made through it change this module's
    ''' assignments. Types without inputs return Nothing.
    ''' </summary>
    Public Function GetInputDevices() As InpDev()
        ' This function is for internal use by the FOXController class
        Try
            Return mtInAssignments
        Catch ex As Exception
            MsgBox("Error: clsB310HdwModule.GetInputDevices. " + ex.ToString)
            If ActivityLog.Logger IsNot Nothing Then
                ActivityLog.Logger.LogEvent(clsQUAVOVEXEventLogger.LogType.ERR, clsQUAVOVEXEventLogger.LogTargets.FILE, _
                                                    ex.ToString + " " + ex.StackTrace)
            End If
            Return Nothing
        End Try
    End Function

    Public Function GetOutputDevices() As OutDev()
        ' This function is for internal use by the FOXController class
        Try
            Return mtOutAssignments
        Catch ex As Exception
            MsgBox("Error: clsB310HdwModule.GetOutputDevices. " + ex.ToString)
            If ActivityLog.Logger IsNot Nothing Then
                ActivityLog.Logger.LogEvent(clsQUAVOVEXEventLogger.LogType.ERR, clsQUAVOVEXEventLogger.LogTargets.FILE, _
                                                    ex.ToString + " " + ex.StackTrace)
            End If
            Return Nothing
        End Try

    End Function

    ''' <summary>
    ''' Claims a free slot for a loop and returns its device type. If the slot number is out of
    ''' range or already owned, it returns IT_NONE and nothing changes.
    ''' </summary>
    Friend Function AssignInputDevice(ByVal DevNum As Integer, ByVal LpNum As Integer, ByVal Dev As String) As clsB310Loop.InType
        Try
            If UBound(mtInAssignments) < DevNum Or DevNum < 0 Then
                Return clsB310Loop.InType.IT_NONE
            ElseIf mtInAssignments(DevNum).LpAssgn <> -1 Then
                Return clsB310Loop.InType.IT_NONE
            Else
                mtInAssignments(DevNum).LpAssgn = LpNum
                mtInAssignments(DevNum).LpDevice = Dev
                Return mtInAssignments(DevNum).DevType
            End If
        Catch ex As Exception
            MsgBox("Error: clsB310HdwModule.AsignInputDevice. " + ex.ToString)
            If ActivityLog.Logger IsNot Nothing Then
                ActivityLog.Logger.LogEvent(clsQUAVOVEXEventLogger.LogType.ERR, clsQUAVOVEXEventLogger.LogTargets.FILE, _
                                                    ex.ToString + " " + ex.StackTrace)
            End If
        End Try

    End Function

    ''' <summary>
    ''' Claims an output slot the same way AssignInputDevice does. The returned type tells the
    ''' caller what kind of output it now owns, and OT_NONE means the claim failed.
    ''' </summary>
    Friend Function AssignOutputDevice(ByVal DevNum As Integer, ByVal LpNum As Integer, ByVal Dev As String) As clsB310Loop.OutType
        ' This function is for internal use by the FOXController class
        Try
            If UBound(mtOutAssignments) < DevNum Or DevNum < 0 Then
                Return clsB310Loop.OutType.OT_NONE
            ElseIf mtOutAssignments(DevNum).LpAssgn <> -1 Then
                Return clsB310Loop.OutType.OT_NONE
            Else
                mtOutAssignments(DevNum).LpAssgn = LpNum
                mtOutAssignments(DevNum).LpDevice = Dev
                Return mtOutAssignments(DevNum).DevType
            End If
        Catch ex As Exception
            MsgBox("Error: clsB310HdwModule.AssignOutputDevice. " + ex.ToString)
            If ActivityLog.Logger IsNot Nothing Then
                ActivityLog.Logger.LogEvent(clsQUAVOVEXEventLogger.LogType.ERR, clsQUAVOVEXEventLogger.LogTargets.FILE, _
                                                    ex.ToString + " " + ex.StackTrace)
            End If
        End Try


    End Function

    ''' <summary>
    ''' Does nothing when the module has no input slots or the number is out of range. Freeing a
    ''' slot that is already free is harmless.
    ''' </summary>
    Friend Sub FreeInputDevice(ByVal DevNum As Integer)
        ' This function is for internal use by the FOXController class
        ' Sets the device in DevNum available 
        Try
            If mtInAssignments Is Nothing Then Exit Sub
            If UBound(mtInAssignments) < DevNum Or DevNum < 0 Then Exit Sub
            mtInAssignments(DevNum).LpAssgn = -1
            mtInAssignments(DevNum).LpDevice = ""
        Catch ex As Exception
            MsgBox("Error: clsB310HdwModule.FreeINputDevice. " + ex.ToString)
            If ActivityLog.Logger IsNot Nothing Then
                ActivityLog.Logger.LogEvent(clsQUAVOVEXEventLogger.LogType.ERR, clsQUAVOVEXEventLogger.LogTargets.FILE, _
                                                    ex.ToString + " " + ex.StackTrace)
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Drives the output to its off state before releasing the slot. A slow PWM channel that is
    ''' overridden keeps its override values, because SetSPWM skips it.
    ''' </summary>
    Friend Sub FreeOutputDevice(ByVal DevNum As Integer)
        ' This function is for internal use by the FOXController class
        ' Sets the device in DevNum available 
        Try
            If mtOutAssignments Is Nothing Then Exit Sub
            If UBound(mtOutAssignments) < DevNum Or DevNum < 0 Then Exit Sub
            Select Case mtOutAssignments(DevNum).DevType                ' Set device to safe state 
                Case clsB310Loop.OutType.OT_FPWM
                    SetFPWM(DevNum, 0)
                Case clsB310Loop.OutType.OT_SPWM
                    ' A 1000-count period with zero on-time keeps the channel's period defined
                    ' while switching it fully off.
                    SetSPWM(DevNum, 1000, 0)
                Case clsB310Loop.OutType.OT_ANALOG_V
                    SetAnalogOut(DevNum, 0)
                Case clsB310Loop.OutType.OT_ANALOG_I
                    SetAnalogOut(DevNum, 0)
                Case clsB310Loop.OutType.OT_ACPHASE
                    SetSPWM(DevNum, 1000, 0)
            End Select
            mtOutAssignments(DevNum).LpAssgn = -1
            mtOutAssignments(DevNum).LpDevice = ""
        Catch ex As Exception
            If ActivityLog.Logger IsNot Nothing Then
                ActivityLog.Logger.LogEvent(clsQUAVOVEXEventLogger.LogType.ERR, clsQUAVOVEXEventLogger.LogTargets.FILE, _
                                                    ex.ToString + " " + ex.StackTrace)
            End If
        End Try
    End Sub

    ''' <summary>
    ''' These Friend setters store values without the mutex. Each writes a single field.
    ''' </summary>
    Friend Sub SetActive(ByVal Active As Boolean)
        ' This function is for internal use by the FOXController class
        mbActive = Active
    End Sub

    Friend Sub SetErrors(ByVal Value As Integer)
        ' This function is for internal use by the FOXController class
        miErrorCount = Value
    End Sub

    Friend Sub SetGood(ByVal Value As Integer)
        ' This function is for internal use by the FOXController class
        miGoodCount = Value
    End Sub

    Friend Sub SetRetries(ByVal Value As Integer)
        ' This function is for internal use by the FOXController class
        miRetryCount = Value
    End Sub

    Friend Sub SetTMFCID(ByVal ID As Byte())
        ' This function is for internal use by the FOXController class
        mabTMFCID = ID
    End Sub

    Friend Sub SetBrooksTMFCPV(ByVal PV As Single)
        ' This function is for internal use by the FOXController class
        mfBrooksTMFCPV = PV
    End Sub

    ''' <summary>
    ''' Installs a new input array under the mutex. For pH inputs outside maintenance mode, it first
    ''' filters single-sample spikes against the previous reading. Digital I/O inputs also update
    ''' the controller's unit type.
    ''' </summary>
    Friend Sub SetInputs(ByVal bArray As Byte())
        ' This function is for internal use by the FOXController class
        Dim iNewVal As Integer
        Dim iOldVal As Integer
        Try
            mMutex.WaitOne()

            ' In maintenance mode every reading is accepted unchanged, so raw jumps can be seen.
            If ((miModType = 1) Or (miModType = 8)) _
                And (moController.MaintenanceMode = False) Then                     ' Handle the pH sensor, ignore spurious points. 
                If miModType = 8 Then
                    ' The old word has to be read before mabInput is replaced, because the
                    ' comparison needs the previous value.
                    iOldVal = CInt(mabInput(9) * 256 + mabInput(8))
                ElseIf miModType = 1 Then
                    iOldVal = (mabInput(1) * 256) + mabInput(0)
                End If
                ' After this line mabInput and the caller's array are the same object, so the
                ' spike correction below edits the caller's array too.
                mabInput = bArray
                If miModType = 8 Then
                    iNewVal = mabInput(9) * 256 + mabInput(8)
                    ' The threshold is 100 counts for optical pH (bytes 8-9) and 500 for the pH/DO
                    ' module (bytes 0-1, below). The difference is taken in Integer, so a drop is
                    ' measured the same as a rise.
                    If Math.Abs(iNewVal - iOldVal) > 100 Then
                        miOutOfRangeCount += 1
                        If miOutOfRangeCount < 60 Then
                            ' Puts the previous word back. For example, old 7000 against new 7300
                            ' differs by 300, more than 100, so bytes 9 and 8 become 27 and 88,
                            ' since 27 * 256 + 88 = 7000.
                            mabInput(9) = CByte(iOldVal \ 256)
                            mabInput(8) = CByte(iOldVal Mod 256)
                        Else
                            miOutOfRangeCount = 0
                        End If
                    Else
                        miOutOfRangeCount = 0
                    End If
                ElseIf miModType = 1 Then
                    iNewVal = (mabInput(1) * 256) + mabInput(0)
                    If Math.Abs(iNewVal - iOldVal) > 500 Then
                        miOutOfRangeCount += 1
                        If miOutOfRangeCount < 60 Then
                            mabInput(1) = CByte(iOldVal \ 256)
                            mabInput(0) = CByte(iOldVal Mod 256)
                        Else
                            miOutOfRangeCount = 0
                        End If
                    Else
                        miOutOfRangeCount = 0
                    End If
                End If

            Else
                mabInput = bArray
            End If

            If miModType = 6 Then
                ' Combines the first bytes of digital words 0 and 1 into a code. For example,
                ' bytes 1 and 1 give 1 + 1 * 2 = 3, which goes to the controller.
                Dim iType As Integer = mabInput(0) + mabInput(2) * 2
                moController.SetUnitType(iType)
            End If



            mMutex.ReleaseMutex()

        Catch ex As Exception
            MsgBox("Error: clsB310HdwModule.SetInputs. " + ex.ToString)

            If ActivityLog.Logger IsNot Nothing Then
                ActivityLog.Logger.LogEvent(clsQUAVOVEXEventLogger.LogType.ERR, clsQUAVOVEXEventLogger.LogTargets.FILE, _
                                                    ex.ToString + " " + ex.StackTrace)
            End If

            ' The catch releases the mutex too, so a failed reading does not leave it held.
            mMutex.ReleaseMutex()
        End Try

    End Sub

    ''' <summary>
    ''' Other types keep their (Nothing) register image. The whole array is replaced, and its new
    ''' length sets which registers the properties can read.
    ''' </summary>
    Friend Sub SetRegisters(ByVal bArray As Byte())
        Try
            mMutex.WaitOne()
            If (miModType = 8) Or (miModType = 9) Then
                mabPreSensReg = bArray
            End If
            mMutex.ReleaseMutex()
        Catch ex As Exception
            MsgBox("Error: clsB310HdwModule.SetRegsiters. " + ex.ToString)

            If ActivityLog.Logger IsNot Nothing Then
                ActivityLog.Logger.LogEvent(clsQUAVOVEXEventLogger.LogType.ERR, clsQUAVOVEXEventLogger.LogTargets.FILE, _
                                            ex.ToString + " " + ex.StackTrace)
            End If

            mMutex.ReleaseMutex()
        End Try

    End Sub

    ''' <summary>
    ''' Replaces the whole image. Its new length matters: the gas mix branches test
    ''' UBound(mabOutput) = 31 to decide whether channels 4-7 exist.
    ''' </summary>
    Friend Sub SetOutputs(ByVal bArray As Byte())
        Try
            mMutex.WaitOne()
            mabOutput = bArray
            mMutex.ReleaseMutex()
        Catch ex As Exception
            MsgBox("Error: clsB310HdwModule.SetOutputs. " + ex.ToString)

            If ActivityLog.Logger IsNot Nothing Then
                ActivityLog.Logger.LogEvent(clsQUAVOVEXEventLogger.LogType.ERR, clsQUAVOVEXEventLogger.LogTargets.FILE, _
                                                    ex.ToString + " " + ex.StackTrace)
            End If

            mMutex.ReleaseMutex()
        End Try

    End Sub

    ''' <summary>
    ''' Builds a 16-character info string from the first 16 bytes. A shorter array throws; the error
    ''' is logged and msModInfo keeps its old text.
    ''' </summary>
    Friend Sub SetInfo(ByVal bInfo As Byte())
        ' This function is for internal use by the FOXController class
        Dim sInfo As String
        Dim ii As Integer
        Try
            mMutex.WaitOne()
            sInfo = ""
            For ii = 0 To 15
                sInfo = sInfo & Chr(CInt(bInfo(ii)))
            Next
            If miModType = 3 Then                       ' Get Gas Mix firmware rev and see if it has 
                ' Mid is 1-based, so this parses characters 7-9. For example, text with "1.6"
                ' there gives 1.6, which is above 1.5 and widens the outputs. Text that is not a
                ' number throws before msModInfo is updated.
                mfFWRev = CSng(Mid(sInfo, 7, 3))       ' four-anoug outputs 
                If (mfFWRev > 1.5) Then             '   - Expand PWM Array if necessary for current
                    ' Widening happens only while the image is still 16 bytes, so repeated SetInfo
                    ' calls do not add channels again.
                    If UBound(mabOutput) = 15 Then  '      SpO2 Feedback 
                        ' ReDim Preserve keeps channels 0-3 and their bytes. The new bytes 16-31
                        ' and slots 4-7 give four more slow PWM channels, which the UBound = 31
                        ' tests then accept.
                        ReDim Preserve mabOutput(31)
                        For ii = 16 To 31           ' Initialize new outputs to zero 
                            mabOutput(ii) = 0
                        Next
                        ReDim Preserve mtOutAssignments(7)
                        For ii = 4 To 7
                            mtOutAssignments(ii).DevType = clsB310Loop.OutType.OT_SPWM
                            mtOutAssignments(ii).LpAssgn = -1
                            mtOutAssignments(ii).LpDevice = ""
                        Next
                    End If
                End If
            End If
            msModInfo = sInfo
            mMutex.ReleaseMutex()
        Catch ex As Exception
            MsgBox("Error:  clsB310HdwModule.SetInfo. " + ex.ToString)

            If ActivityLog.Logger IsNot Nothing Then
                ActivityLog.Logger.LogEvent(clsQUAVOVEXEventLogger.LogType.ERR, clsQUAVOVEXEventLogger.LogTargets.FILE, _
                                                    ex.ToString + " " + ex.StackTrace)
            End If

            mMutex.ReleaseMutex()
        End Try

    End Sub

    ''' <summary>
    ''' Clamps to the 10-bit range 0-1023 and writes a little-endian word at Index * 2. For example,
    ''' 921 becomes bytes 153 and 3. Indices and types outside the branches are ignored.
    ''' </summary>
    Public Sub SetFPWM(ByVal Index As Integer, ByVal PWM As Integer)
        Try
            Dim iPWM As Integer
            If PWM > 1023 Then
                iPWM = 1023
            ElseIf PWM < 0 Then
                iPWM = 0
            Else
                iPWM = PWM
            End If
            If miModType = 0 Then                   ' Base Power Module 
                If Index >= 0 And Index < 1 Then
                    mMutex.WaitOne()
                    mabOutput(Index * 2) = CByte(iPWM Mod 256)
                    mabOutput(Index * 2 + 1) = CByte(iPWM \ 256)
                    mMutex.ReleaseMutex()
                End If
            ElseIf miModType = 2 Then               ' 3-Stage Level Module 
                If Index >= 0 And Index < 3 Then
                    mMutex.WaitOne()
                    mabOutput(Index * 2) = CByte(iPWM Mod 256)
                    mabOutput(Index * 2 + 1) = CByte(iPWM \ 256)
                    mMutex.ReleaseMutex()
                End If
            ElseIf miModType = 14 Then
                If Index >= 1 And Index < 8 Then
                    mMutex.WaitOne()
                    mabOutput(Index * 2) = CByte(iPWM Mod 256)
                    mabOutput(Index * 2 + 1) = CByte(iPWM \ 256)
                    mMutex.ReleaseMutex()
                End If
            End If
        Catch ex As Exception
            MsgBox("Error:  clsB310HdwModule.SetFPWM. " + ex.ToString)

            If ActivityLog.Logger IsNot Nothing Then
                ActivityLog.Logger.LogEvent(clsQUAVOVEXEventLogger.LogType.ERR, clsQUAVOVEXEventLogger.LogTargets.FILE, _
                                                    ex.ToString + " " + ex.StackTrace)
            End If

            mMutex.ReleaseMutex()
        End Try

    End Sub

    ''' <summary>
    ''' Converts a channel's stored period and on-time back to a percentage. For example, period
    ''' 1000 with on-time 250 gives 250 / 1000 * 100 = 25. The math is in Single, so a zero period
    ''' gives NaN or infinity instead of an exception.
    ''' </summary>
    Public Function GetSPWMOutPct(ByVal Index As Integer) As Single
        Dim iPer As Single
        Dim iDur As Single

        ' The base power layout starts its channels at byte 4, with channel 2 first. The gas mix
        ' and digital I/O layouts start at byte 0, with channel 0 first.
        If miModType = 0 Then
            ' Base Power Module 
            If Index >= 2 And Index < 10 Then
                mMutex.WaitOne()
                iPer = mabOutput(((Index - 2) * 4) + 4) + (mabOutput(((Index - 2) * 4) + 5) * 256)
                iDur = mabOutput(((Index - 2) * 4) + 6) + (mabOutput(((Index - 2) * 4) + 7) * 256)
                mMutex.ReleaseMutex()
                Return CSng(iDur / iPer * 100)
            End If
            Return 0
        ElseIf miModType = 3 Then   ' Gas Mix Support Module
            If Index >= 0 And Index < 4 Then
                mMutex.WaitOne()
                iPer = mabOutput(Index * 4) + (mabOutput(Index * 4 + 1) * 256)
                iDur = mabOutput(Index * 4 + 2) + (mabOutput(Index * 4 + 3) * 256)
                mMutex.ReleaseMutex()
                Return CSng(iDur / iPer * 100)
            ElseIf (Index >= 4 And Index < 8) And (UBound(mabOutput) = 31) Then
                mMutex.WaitOne()
                iPer = mabOutput(Index * 4) + (mabOutput(Index * 4 + 1) * 256)
                iDur = mabOutput(Index * 4 + 2) + (mabOutput(Index * 4 + 3) * 256)
                mMutex.ReleaseMutex()
                Return CSng(iDur / iPer * 100)
            Else
                Return 0
            End If
        ElseIf miModType = 6 Then
            If Index >= 0 And Index < 16 Then
                mMutex.WaitOne()
                iPer = mabOutput(Index * 4) + (mabOutput(Index * 4 + 1) * 256)
                iDur = mabOutput(Index * 4 + 2) + (mabOutput(Index * 4 + 3) * 256)
                mMutex.ReleaseMutex()
                Return CSng(iDur / iPer * 100)
            Else
                Return 0
            End If
            ' Other module types do not support slow PWM output 
        Else
            Return 0
        End If

    End Function

    ''' <summary>
    ''' Writes a slow PWM channel as a period word followed by an on-time word, little-endian,
    ''' unless the channel is overridden. Both values are clamped to 0-60000 so each fits in 16
    ''' bits. For example, period 1000 and on-time 250 on gas mix channel 1 become bytes 4-7 = 232,
    ''' 3, 250, 0.
    ''' </summary>
    Public Sub SetSPWM(ByVal Index As Integer, ByVal Period As Integer, ByVal PWM As Integer)
        Try
            Dim iPer As Integer
            Dim iDur As Integer

            If PWM > 60000 Then
                iDur = 60000
            ElseIf PWM < 0 Then
                iDur = 0
            Else
                iDur = PWM
            End If

            If Period > 60000 Then
                iPer = 60000
            ElseIf Period < 0 Then
                iPer = 0
            Else
                iPer = Period
            End If

            If miModType = 0 Then
                ' Base Power Module 
                If Index >= 2 And Index < 10 AndAlso mbOutOverrides(Index) = False Then
                    mMutex.WaitOne()
                    mabOutput(((Index - 2) * 4) + 4) = CByte(iPer Mod 256)
                    mabOutput(((Index - 2) * 4) + 5) = CByte(iPer \ 256)
                    mabOutput(((Index - 2) * 4) + 6) = CByte(iDur Mod 256)
                    mabOutput(((Index - 2) * 4) + 7) = CByte(iDur \ 256)
                    mMutex.ReleaseMutex()
                End If
            ElseIf miModType = 3 Then
                ' Gas Mix Support Module
                If Index >= 0 And Index < 4 AndAlso mbOutOverrides(Index) = False Then
                    mMutex.WaitOne()
                    mabOutput(Index * 4) = CByte(iPer Mod 256)
                    mabOutput(Index * 4 + 1) = CByte(iPer \ 256)
                    mabOutput(Index * 4 + 2) = CByte(iDur Mod 256)
                    mabOutput(Index * 4 + 3) = CByte(iDur \ 256)
                    mMutex.ReleaseMutex()
                ElseIf (Index >= 4 And Index < 8) And (UBound(mabOutput) = 31) AndAlso mbOutOverrides(Index) = False Then
                    mMutex.WaitOne()
                    mabOutput(Index * 4) = CByte(iPer Mod 256)
                    mabOutput(Index * 4 + 1) = CByte(iPer \ 256)
                    mabOutput(Index * 4 + 2) = CByte(iDur Mod 256)
                    mabOutput(Index * 4 + 3) = CByte(iDur \ 256)
                    mMutex.ReleaseMutex()
                End If
            ElseIf miModType = 6 Then
                If Index >= 0 And Index < 16 AndAlso mbOutOverrides(Index) = False Then
                    mMutex.WaitOne()
                    mabOutput(Index * 4) = CByte(iPer Mod 256)
                    mabOutput(Index * 4 + 1) = CByte(iPer \ 256)
                    mabOutput(Index * 4 + 2) = CByte(iDur Mod 256)
                    mabOutput(Index * 4 + 3) = CByte(iDur \ 256)
                    mMutex.ReleaseMutex()
                End If
                ' Other module types do not support slow PWM output 
            End If
        Catch ex As Exception
            MsgBox("Error: clsB310HdwModule.SetSPWM. " + ex.ToString)

            If ActivityLog.Logger IsNot Nothing Then
                ActivityLog.Logger.LogEvent(clsQUAVOVEXEventLogger.LogType.ERR, clsQUAVOVEXEventLogger.LogTargets.FILE, _
                                                    ex.ToString + " " + ex.StackTrace)
            End If

            mMutex.ReleaseMutex()
        End Try

    End Sub

    ''' <summary>
    ''' Writes the same bytes as SetSPWM but ignores the override flag and then sets it. From then
    ''' on, loop writes through SetSPWM leave the channel alone until ReleaseSPWM.
    ''' </summary>
    Public Sub OverrideSPWM(ByVal Index As Integer, ByVal Period As Integer, ByVal PWM As Integer)
        Try
            Dim iPer As Integer
            Dim iDur As Integer

            If PWM > 60000 Then
                iDur = 60000
            ElseIf PWM < 0 Then
                iDur = 0
            Else
                iDur = PWM
            End If

            If Period > 60000 Then
                iPer = 60000
            ElseIf Period < 0 Then
                iPer = 0
            Else
                iPer = Period
            End If

            If miModType = 0 Then
                ' Base Power Module 
                If Index >= 2 And Index < 10 Then
                    mbOutOverrides(Index) = True
                    mMutex.WaitOne()
                    mabOutput(((Index - 2) * 4) + 4) = CByte(iPer Mod 256)
                    mabOutput(((Index - 2) * 4) + 5) = CByte(iPer \ 256)
                    mabOutput(((Index - 2) * 4) + 6) = CByte(iDur Mod 256)
                    mabOutput(((Index - 2) * 4) + 7) = CByte(iDur \ 256)
                    mMutex.ReleaseMutex()
                End If
            ElseIf miModType = 3 Then
                ' Gas Mix Support Module
                If Index >= 0 And Index < 4 Then
                    mbOutOverrides(Index) = True
                    mMutex.WaitOne()
                    mabOutput(Index * 4) = CByte(iPer Mod 256)
                    mabOutput(Index * 4 + 1) = CByte(iPer \ 256)
                    mabOutput(Index * 4 + 2) = CByte(iDur Mod 256)
                    mabOutput(Index * 4 + 3) = CByte(iDur \ 256)
                    mMutex.ReleaseMutex()
                ElseIf (Index >= 4 And Index < 8) And (UBound(mabOutput) = 31) Then
                    mbOutOverrides(Index) = True
                    mMutex.WaitOne()
                    mabOutput(Index * 4) = CByte(iPer Mod 256)
                    mabOutput(Index * 4 + 1) = CByte(iPer \ 256)
                    mabOutput(Index * 4 + 2) = CByte(iDur Mod 256)
                    mabOutput(Index * 4 + 3) = CByte(iDur \ 256)
                    mMutex.ReleaseMutex()
                End If
            ElseIf miModType = 6 Then
                If Index >= 0 And Index < 16 Then
                    mbOutOverrides(Index) = True
                    mMutex.WaitOne()
                    mabOutput(Index * 4) = CByte(iPer Mod 256)
                    mabOutput(Index * 4 + 1) = CByte(iPer \ 256)
                    mabOutput(Index * 4 + 2) = CByte(iDur Mod 256)
                    mabOutput(Index * 4 + 3) = CByte(iDur \ 256)
                    mMutex.ReleaseMutex()
                End If
            Else
                ' Other module types do not support slow PWM output 
            End If
        Catch ex As Exception
            MsgBox("Error: clsB310HdwModule.SetSPWM. " + ex.ToString)

            If ActivityLog.Logger IsNot Nothing Then
                ActivityLog.Logger.LogEvent(clsQUAVOVEXEventLogger.LogType.ERR, clsQUAVOVEXEventLogger.LogTargets.FILE, _
                                                    ex.ToString + " " + ex.StackTrace)
            End If

            mMutex.ReleaseMutex()
        End Try

    End Sub

    ''' <summary>
    ''' Clears the override flag only. The channel keeps the override values until the next SetSPWM
    ''' call writes it.
    ''' </summary>
    Public Sub ReleaseSPWM(ByVal Index As Integer)
        If miModType = 0 Then
            ' Base Power Module 
            If Index >= 2 And Index < 10 Then
                mbOutOverrides(Index) = False
            End If
        ElseIf miModType = 3 Then
            ' Gas Mix Support Module
            If Index >= 0 And Index < 4 Then
                mbOutOverrides(Index) = False
            ElseIf (Index >= 4 And Index < 8) And (UBound(mabOutput) = 31) Then
                mbOutOverrides(Index) = False
            End If
        ElseIf miModType = 6 Then
            If Index >= 0 And Index < 16 Then
                mbOutOverrides(Index) = False
            End If
        Else
            ' Other module types do not support slow PWM output 
        End If

    End Sub

    ''' <summary>
    ''' Clamps to the 12-bit range 0-4095 and writes a little-endian word at Index * 2 on analog I/O
    ''' modules. For example, 4095 becomes bytes 255 and 15. Other types are ignored.
    ''' </summary>
    Public Sub SetAnalogOut(ByVal Index As Integer, ByVal Value As Integer)
        Try
            Dim iVal As Integer
            If Value > 4095 Then
                iVal = 4095
            ElseIf Value < 0 Then
                iVal = 0
            Else
                iVal = Value
            End If
            If miModType = 5 Then
                If Index >= 0 And Index < 8 Then
                    mMutex.WaitOne()
                    mabOutput(Index * 2) = CByte(iVal Mod 256)
                    mabOutput(Index * 2 + 1) = CByte(iVal \ 256)
                    mMutex.ReleaseMutex()
                End If
            End If
        Catch ex As Exception
            MsgBox("Error: clsB310HdwModule.SetAnalogOut. " + ex.ToString)

            If ActivityLog.Logger IsNot Nothing Then
                ActivityLog.Logger.LogEvent(clsQUAVOVEXEventLogger.LogType.ERR, clsQUAVOVEXEventLogger.LogTargets.FILE, _
                                                    ex.ToString + " " + ex.StackTrace)
            End If

            mMutex.ReleaseMutex()
        End Try

    End Sub

    ''' <summary>
    ''' The reverse of DigTMFCIn. Non-Brooks devices get the Single's memory bytes written most
    ''' significant first into output bytes 0-3. Brooks devices get the value stored as the SP, and
    ''' the output image is left alone.
    ''' </summary>
    Public Sub SetDigTMFCOut(ByVal Value As Single)
        Dim abVal(3) As Byte

        If miModType >= 10 And miModType <= 13 Then
            If msTMFCType <> "Brooks" Then
                ' For example, 1.0 lands in abVal as 0, 0, 128, 63 and goes out as 63, 128, 0, 0.
                CpySngToByte(abVal(0), Value, 4)
                mMutex.WaitOne()
                mabOutput(0) = abVal(3)
                mabOutput(1) = abVal(2)
                mabOutput(2) = abVal(1)
                mabOutput(3) = abVal(0)
                mMutex.ReleaseMutex()
            Else
                mMutex.WaitOne()
                mfBrooksTMFCSP = Value
                mMutex.ReleaseMutex()
            End If
        End If
    End Sub

#End Region
End Class
