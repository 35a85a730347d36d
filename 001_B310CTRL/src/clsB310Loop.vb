' Models one numbered control loop of a controller. It holds the loop's setpoint, gains, cascade
' settings, calibration and hardware-device assignments. Each RunControl call runs one cycle under
' the instance mutex in a fixed order: CalcSetpoint derives the setpoint, ScaleInput turns the raw
' reading into a filtered process value, Control computes the output percentage for the loop type
' and mode, TranslateOutputs maps it onto channels A and B, and SendOutputs writes those channels
' to hardware modules or a serial device. Loops interact through the shared controller. pH and DO
' loops publish their outputs there, and gas loops read them back to share the CO2, N2, O2 and air
' demand.
Option Explicit On

''' <summary>
''' Each instance is bound to one loop number and to its parent controller at construction. Assign*
''' and Release* claim and free devices on the controller's hardware modules. Dispose closes any
''' serial driver and drops the controller and mutex references, so an instance cannot run after
''' disposal.
''' </summary>
Public Class clsB310Loop
    Implements IDisposable

#Region " Structures & Enumerations "

    ''' <summary>
    ''' Kind of input feeding the loop. ScaleInput selects its conversion from this value.
    ''' AssignInputDev stores the type that the module reports for the claimed device. IT_NONE means
    ''' no hardware input, so ScaleInput builds the current value from the setpoint or mode instead.
    ''' </summary>
    Public Enum InType
        IT_NONE
        IT_RTD
        IT_TACH
        IT_COND
        IT_PH
        IT_DO
        IT_DIGITAL
        IT_ANALOG
        IT_SERIAL
        IT_SSPH
        IT_SSDO
        IT_GSESCALE ' P-2 Digital Scale
        IT_DTMFC
    End Enum

    ''' <summary>
    ''' Kind of physical output for channels A, B and aux. SendOutputs picks the write method and
    ''' duty scaling from it. AssignOutputDevA also accepts OT_ACPHASE when the module reports
    ''' OT_SPWM, and OT_ANALOG_V when it reports OT_ANALOG_I.
    ''' </summary>
    Public Enum OutType
        OT_NONE
        OT_FPWM
        OT_SPWM
        OT_ANALOG_V
        OT_ANALOG_I
        OT_ACPHASE
        OT_SERIAL
        OT_DTMFC
    End Enum

    ''' <summary>
    ''' LT_NONE is -1, so LT_TEMP starts at 0 and the rest count up from there. Several setters
    ''' clamp differently depending on this value. Control handles LT_GASOVLY, LT_GAS and LT_AUXOUT
    ''' in their own branches before the generic PID path.
    ''' </summary>
    Public Enum LpType
        LT_NONE = -1
        LT_TEMP
        LT_AGIT
        LT_FS_PUMP
        LT_PH
        LT_DO
        LT_GAS
        LT_ANALOG
        LT_SERIAL
        LT_LEVEL
        LT_FOAM
        LT_VSPUMP
        LT_AUXANALOG
        LT_AUXOUT
        LT_GASOVLY
        LT_REDOX
        LT_SSPH
        LT_SSDO
        LT_GSESCALE
        LT_PRESSURE
    End Enum

    ''' <summary>
    ''' The aliases share values: CM_FOAM and CM_LVL1_WET are 3, CM_WET_ON and CM_LVL2_WET are 4,
    ''' CM_WET_OFF and CM_LVL3_DRY are 5. Numbering then continues at CM_O2_ENRH = 6, up to
    ''' CM_VOLHRV = 20. Select Case statements test only one name of each aliased pair, since a
    ''' second name would be the same case.
    ''' </summary>
    Public Enum ContMode
        CM_OFF
        CM_AUTO
        CM_MANUAL
        CM_FOAM
        CM_LVL1_WET = CM_FOAM
        CM_WET_ON
        CM_LVL2_WET = CM_WET_ON
        CM_WET_OFF
        CM_LVL3_DRY = CM_WET_OFF
        CM_O2_ENRH
        CM_4GAS
        CM_SPARGE
        CM_NOA
        CM_COA
        CM_ON
        CM_LVL2_DRY
        CM_LVL3_WET
        CM_NH3OA
        CM_MIX
        CM_O2N2
        CM_NOASPG
        CM_COASPG
        CM_VOLADD
        CM_VOLHRV
    End Enum

    ' Output A device of a gas loop: the gas it doses (same order as the gas constants)
    Public Enum OutDevices
        ''' <summary>
        ''' These values also equal the CarbonDioxide, Nitrogen, Oxygen and Air constants. They are
        ''' what the LT_GAS branches of Control and SendOutputs switch on through the output A
        ''' device number.
        ''' </summary>
        OD_CO2Out = 0
        OD_N2Out = 1
        OD_O2Out = 2
        OD_AirOut = 3
    End Enum

    ''' <summary>
    ''' TranslateOutputs maps the output percentage onto channels A and B by this action. Control
    ''' sets the lower output bound from it: 0 for the three single-direction actions, and -100 for
    ''' the others so they can drive negative outputs.
    ''' </summary>
    Public Enum Action
        AC_DIRECT
        AC_DIRECT_W_EN
        AC_REVERSE
        AC_CENTER_OFF
        AC_2CH_DIRECT
        AC_2CH_COMP
        AC_2CH_OVERLP
    End Enum

    ' Control modes of a loop's output as the operator screens name them
    Public Enum OutLpMode
        ''' <summary>
        ''' Shares the numeric value 2 with CM_MANUAL, so it can be compared directly against
        ''' ControlMode.
        ''' </summary>
        ManualCtl = ContMode.CM_MANUAL
    End Enum

#End Region

#Region " Member Variables "

    ''' <summary>
    ''' RunControl returns at once while this is False, so nothing is computed or written for an
    ''' inactive loop.
    ''' </summary>
    Private mbActive As Boolean ' Loop active flag
    ''' <summary>
    ''' Control publishes pH or DO output to the controller only when this is set. For LT_AGIT it
    ''' chooses an aux SPWM duty of 0 when set and full period when clear.
    ''' </summary>
    Private mbPrimary As Boolean ' Transmit output(s) to other controllers (for LT_PH)
    ''' <summary>
    ''' SetZero and SetSpan change nothing unless this is True.
    ''' </summary>
    Private mbEnableCal As Boolean ' Checks for valid zero point
    Private msName As String ' Loop name
    Private msUnits As String ' Loop units (F, C, % DO Sat) 
    Private meContMode As ContMode ' Loop control mode (CM_AUTO, CM_MANUAL, CM_NONE)
    ''' <summary>
    ''' Passed to the module as the owner when devices are claimed. Also used by GetMixLoopGas to
    ''' look this loop up in the controller's Loops list.
    ''' </summary>
    Private miLpNumber As Integer ' Loop number (0 - 31)
    Private meLpType As LpType ' Loop type (LT_TEMP, LT_PH, LT_DO, etc.)
    ''' <summary>
    ''' Unfiltered value written by ScaleInput or by Control's mode branches. The CurrValue property
    ''' returns mfFilterValue instead.
    ''' </summary>
    Private mfCurrVal As Single ' Current process value (physical units)
    Private mfSetPt As Single ' Loop setpoint (physical units)
    ''' <summary>
    ''' Control sets this, usually within DisableBand..100. TranslateOutputs then rescales it in
    ''' place by mfOutputMult for most loop types, so OutPercent reads the scaled value after a
    ''' cycle.
    ''' </summary>
    Private mfOutPcnt As Single ' Output of PID algorithm (% output to final control element)
    ''' <summary>
    ''' Accumulated PID integral term, clamped to DisableBand..100. It is reset to zero whenever
    ''' control is disabled, the loop is off, or the output stays saturated.
    ''' </summary>
    Private mfIntegral As Single ' Integral value used in the PID algorithm
    Private mfSPErr As Single ' Setpoint error (physical units)
    Private mfNormErr As Single ' Normalized error (% of setpoint)
    Private mfDerivative As Single ' Derivative value used in the PID algorithm
    ''' <summary>
    ''' Set on the first cycle the proportional term saturates. On the next saturated cycle it makes
    ''' Control clear the integral and derivative. It is cleared once the term returns inside ±100.
    ''' </summary>
    Private mbPBandFlag As Boolean ' Flag for proportional band calculations
    Private mfSPHiLim As Single ' Setpoint high limit (physical units)
    Private mfSPLoLim As Single ' Setpoint low limit (physical units)
    Private mfPGain As Single ' Proportional gain (% change in output for % of normalized error)
    Private mfIGain As Single ' Integral gain (% change in output for % of normalized error)
    Private mfDGain As Single ' Derivative gain (% change in output for % of normalized error)
    Private mfDeadBand As Single ' Setpoint error dead band (physical units)
    ''' <summary>
    ''' Divisor that turns setpoint error into a percentage. The NormConst setter keeps it at or
    ''' above 0.000001 so the division in Control cannot be by zero.
    ''' </summary>
    Private mfNormConst As Single ' Normalization constant (physical units)
    Private mfOutputMult As Single ' Output pid gain with this loop as secondary
    ''' <summary>
    ''' Used in several ways depending on loop type. It is a divisor in CM_ON and the TMFC feedback,
    ''' a multiplier on analog and TMFC readings, a minimum-flow scale in the gas code, and a
    ''' cooling cutoff for LT_TEMP. For an LT_DO loop, CalcSetpoint of a "GasFlo" loop uses it as an
    ''' exponent.
    ''' </summary>
    Private mfOnMdScale As Single ' ON Mode Scale (% of output)
    Private mfTransOutA As Single ' Output "A" value after translation (% of output)
    Private mfTransOutB As Single ' Output "B" value after translation (% of output)
    ''' <summary>
    ''' Used as follows: for LT_TEMP, the integral preset when output is forced to 100; for tach
    ''' inputs reading zero, the integral floor; for an LT_DO loop, the exponent that gas loops
    ''' apply to their O2 demand.
    ''' </summary>
    Private mfAgitBoostStart As Single ' If Agitation Pump, % output when algorithm begins to add to agitation speed
    ''' <summary>
    ''' Added to the integral, times the interval, on each cycle that a tach input reads zero, so a
    ''' stalled motor is pushed progressively harder.
    ''' </summary>
    Private mfAgitBoostInc As Single ' If Agitation Pump, speed increase for each control cycle
    ''' <summary>
    ''' Period passed to SetSPWM for this loop's PWM outputs and to the serial device constructor.
    ''' The PWMPeriod setter also copies it to the controller's gas or overlay mix period.
    ''' </summary>
    Private miPWMPeriod As Integer ' PWM (Digital Output) frequency
    Private meOutAction As Action ' Transmission line sensor out action
    Private meInType As InType ' Type of input for the loop (IT_IA, IT_RTD, etc.)
    Private meOutTypeA As OutType ' Type of output "A" for the loop (OT_SPWM, OT_TACH_IN, etc)
    Private meOutTypeB As OutType ' Type of output "B" for the loop (OT_SPWM, OT_TACH_IN, etc)
    Private meAuxAction As Action ' Not used
    Private meAuxOutType As OutType ' Low voltage transmission output "B" type

    ' Input Parameters
    Private miInpModule As Integer ' HDWR Termination module for the input
    Private miOutAModule As Integer ' HDWR Termination module for output "A"
    Private miOutBModule As Integer ' HDWR Termination module for output "B"
    Private miAuxModule As Integer ' HDWR Termination module for auxiliary output

    ' Device input on the module
    Private miInpDev As Integer ' Pointer to the analog input, digital input, 
    ' tachometer input or serial cmd
    Private miOutADev As Integer ' Pointer to the analog output, digital output, 
    ' tachometer output or serial cmd
    Private miOutBDev As Integer ' Pointer to the analog output, digital output, 
    ' tachometer output or serial cmd
    Private miAuxOutDev As Integer ' Pointer to the analog output for auxiliary 
    ' output for translated signal

    ' Cascade Control
    Private miCascadeFrom As Integer ' Loop that will cascade to this one
    Private mfCascOffset As Single ' Cascade offset (0 - 100)
    Private mfCascGain As Single ' Cascade gain (multiplier)
    Private mfCascLoLim As Single ' Low limit for cascade mode
    Private mfCascHiLim As Single ' High limit for cascade mode
    Private mbCascLinear As Boolean ' Enable linear output with gas valves
    Private mfCascLinearity As Single ' Linerity for exponential output

    'Parameters for on-line calibration
    Private mbmAmp020 As Boolean ' Checks for input switch 4-20 mAmp or 0-20 mAmp
    ''' <summary>
    ''' Together with mfCalGain and mfCalZero this gives the linear calibration used by ScaleInput:
    ''' value = (raw - offset) * gain + zero.
    ''' </summary>
    Private miInputOffset As Integer ' Input value (counts) at the zero point
    Private mfCalZero As Single ' Offset from 0 at the calibration point
    Private mfCalGain As Single ' Calibration value for the slope (mfCurrVal/miRawInput)
    Private miRawInput As Integer ' Raw input (A/D counts, RTD resistance, or pH Freq)

    ' Filter Parameters
    Private mfSensitivity As Single ' Dead band, if input is within +/-(mfSensitivity)
    ' the digital output is FALSE, else TRUE (% of span)

    Private miYIndex As Integer ' Counts number of intervals in the derivative term
    Private miDerCnt As Integer ' Counter for the derivative
    Private mfYSum As Double ' Number of process data points
    Private mfXYSum As Double ' Derivative sum
    Private mfYData(9) As Double ' Error history 0 - 9 for derivative calc
    Private moController As clsB310Controller ' Parent controller object
    ''' <summary>
    ''' Guards most configuration writes and the whole RunControl cycle. System.Threading.Mutex is
    ''' re-entrant for its owning thread, so nested waits such as SerialConfigFile calling
    ''' UpdateSerialDriver do not block. Each release must happen on the thread that acquired it.
    ''' </summary>
    Private mMutex As System.Threading.Mutex ' For multithreading
    Private mdDispHiLim As Double ' Display high limit
    Private mdDispLoLim As Double ' Display low limit
    Private miDecPlaces As Integer ' Number of decimal places displayed
    Private mbCascEnable As Boolean ' Cascade control enable
    Private miDispNum As Integer ' Display or loop this loop is in
    Private miPumpAss As Integer ' Pump assignment
    Private mdPumpFlow As Double ' Pump calibration flow rate
    Private mdPumpTot As Double ' Pump Total
    Private miTrendColor As Integer ' Trend color
    Private mdTrendLoLim As Double ' Trend lower limit
    Private mdTrendHiLim As Double ' Trend high limit
    Private mdABSLoLim As Double ' ABS lower limit
    Private mdABSHiLim As Double ' ABS high limit
    Private mbABSEnable As Boolean ' Enables the ABS alarm 
    Private mbABSAudible As Boolean ' Enables the audible for the ABS alarm
    Private mdDEVLoLim As Double ' DEV lower limit
    Private mdDEVHiLim As Double ' DEV high limit
    Private mbDEVEnable As Boolean ' Enables the DEV alarm
    Private mbDEVAudible As Boolean ' Enables the audible for the DEV alarm
    Private mbPrime As Boolean ' Enable prime - All pumps set to same RPM
    Private mPumpMode As Integer ' Flag to switch between max speed and calibrated speed for FS pumps
    ''' <summary>
    ''' Deviation beyond which ScaleInput passes a new reading straight through instead of smoothing
    ''' it.
    ''' </summary>
    Private mfFilterBand As Single ' Filter band
    ''' <summary>
    ''' Weight of the new reading in the exponential smoothing that ScaleInput applies inside the
    ''' filter band.
    ''' </summary>
    Private mfFilterGain As Single ' Filter gain
    Private mfFilterValue As Single ' Filtered current value

    Private msSerConfigFile As String
    ''' <summary>
    ''' Exists only for LT_SERIAL loops that have a configuration file and a serial input or output
    ''' A. UpdateSerialDriver creates and replaces it, using moDevMgr taken from the controller at
    ''' construction.
    ''' </summary>
    Private moSerDriver As clsSerialDevice
    Private moDevMgr As clsRS232PortMgr

    ' Temp prime variables - if there is no temp controller assigned to the prime tank,
    ' cannot find the prime temperature assigned to the controller.  This dealy
    ' allows the temperature loop to stablize to calculate the getpoint
    Private miTempPrimeDelay As Integer

    ''' <summary>
    ''' Any nonzero value makes ScaleInput report 0 for input-less loops and makes Control zero the
    ''' output and the PID terms.
    ''' </summary>
    Private miSupvShutDn As Integer ' Shutdown flag - needed if more than 1 system error
    ' exists - cannot use Active as a shutdown flag because the serial port driver
    ' will not close when the loop is not active.

    Private mbCtrlBand As Boolean = False

#End Region

#Region " Constants "

    ''' <summary>
    ''' Gas indexes shared by GetMixLoopGas return values, the miOutADev cases of LT_GAS control,
    ''' and the OutDevices enumeration.
    ''' </summary>
    Const CarbonDioxide As Integer = 0
    Const Nitrogen As Integer = 1
    Const Oxygen As Integer = 2
    Const Air As Integer = 3

#End Region

#Region " Properties "

    ''' <summary>
    ''' Reflects only the last CM_AUTO evaluation of an LT_DO loop. For other loop types it stays
    ''' False unless set earlier.
    ''' </summary>
    Public ReadOnly Property InCtrlBand() As Boolean
        Get

            Return mbCtrlBand

        End Get
    End Property

    ''' <summary>
    ''' Read by RunControl without taking the mutex, so a change takes effect at the start of the
    ''' next cycle.
    ''' </summary>
    Public Property Active() As Boolean
        Get

            Return mbActive

        End Get
        Set(ByVal Value As Boolean)

            mbActive = Value

        End Set
    End Property

    Public Property Primary() As Boolean
        Get

            Return mbPrimary

        End Get
        Set(ByVal Value As Boolean)

            mbPrimary = Value

        End Set
    End Property

    Public Property EnableCalibration() As Boolean
        Get

            Return mbEnableCal

        End Get
        Set(ByVal Value As Boolean)

            mbEnableCal = Value

        End Set
    End Property

    Public Property CascadeEnable() As Boolean
        Get

            Return mbCascEnable

        End Get
        Set(ByVal Value As Boolean)

            mbCascEnable = Value

        End Set
    End Property

    Public Property ABSEnable() As Boolean
        Get

            Return mbABSEnable

        End Get
        Set(ByVal Value As Boolean)

            mbABSEnable = Value

        End Set
    End Property

    Public Property ABSAudible() As Boolean
        Get

            Return mbABSAudible

        End Get
        Set(ByVal Value As Boolean)

            mbABSAudible = Value

        End Set
    End Property

    Public Property DEVEnable() As Boolean
        Get

            Return mbDEVEnable

        End Get
        Set(ByVal Value As Boolean)

            mbDEVEnable = Value

        End Set
    End Property

    Public Property DEVAudible() As Boolean
        Get

            Return mbDEVAudible

        End Get
        Set(ByVal Value As Boolean)

            mbDEVAudible = Value

        End Set
    End Property

    Public ReadOnly Property LpNumber() As Integer
        Get

            Return miLpNumber

        End Get
    End Property

    Public Property CascLinear() As Boolean
        Get

            Return mbCascLinear

        End Get
        Set(ByVal Value As Boolean)

            mMutex.WaitOne()
            mbCascLinear = Value
            mMutex.ReleaseMutex()

        End Set
    End Property

    Public Property LpName() As String
        Get

            Return msName

        End Get
        Set(ByVal Value As String)

            msName = Value

        End Set
    End Property

    Public Property Units() As String
        Get

            Return msUnits

        End Get
        Set(ByVal Value As String)

            msUnits = Value

        End Set
    End Property

    ''' <summary>
    ''' Several setters (OnModeScale, AgitBoostStart, AgitBoostInc, Sensitivity, PumpCalFlowRate,
    ''' OutputMult, PWMPeriod) clamp or forward values based on the current loop type. The type
    ''' should therefore be set before those values when configuring a loop.
    ''' </summary>
    Public Property LoopType() As LpType
        Get

            Return meLpType

        End Get
        Set(ByVal Value As LpType)

            mMutex.WaitOne()
            meLpType = Value
            mMutex.ReleaseMutex()

        End Set
    End Property

    ''' <summary>
    ''' Besides storing the mode, a temperature loop on a unit whose UnitType is 2 looks up the
    ''' sequence controller's output device "P-5A". It sets that device's MaintMode to 1 when the
    ''' loop is turned off and 0 otherwise. The object is late bound, so those members are resolved
    ''' at run time.
    ''' </summary>
    Public Property ControlMode() As ContMode
        Get

            Return meContMode

        End Get
        Set(ByVal Value As ContMode)

            Dim objPackage1 As Object

            mMutex.WaitOne()
            meContMode = Value

            If meLpType = LpType.LT_TEMP And moController.UnitType = 2 AndAlso Not moController.SeqCtrlr Is Nothing Then
                objPackage1 = moController.SeqCtrlr.GetOutDEvByName("P-5A")
                If objPackage1 IsNot Nothing Then
                    If meContMode = ContMode.CM_OFF Then
                        objPackage1.MaintMode = 1
                    Else
                        objPackage1.Maintmode = 0
                    End If
                End If
            End If

            mMutex.ReleaseMutex()

        End Set
    End Property

    ''' <summary>
    ''' Returns the filtered value, not mfCurrVal, so displays and cascading loops see the smoothed
    ''' reading.
    ''' </summary>
    Public ReadOnly Property CurrValue() As Single
        Get

            mMutex.WaitOne()
            CurrValue = mfFilterValue
            mMutex.ReleaseMutex()

        End Get
    End Property

    Public Property SupvShutDown() As Integer
        Get

            Return miSupvShutDn

        End Get
        Set(ByVal Value As Integer)

            miSupvShutDn = Value

        End Set
    End Property

    ''' <summary>
    ''' Zero is stored as given, bypassing the limits, and Control treats it as "nothing to
    ''' control". Other values are clamped: with limits 10..50, setting 60 stores 50 and setting 5
    ''' stores 10.
    ''' </summary>
    Public Property SetPoint() As Single
        Get

            mMutex.WaitOne()
            SetPoint = mfSetPt
            mMutex.ReleaseMutex()

        End Get
        Set(ByVal Value As Single)

            mMutex.WaitOne()
            If Value = 0 Then
                mfSetPt = Value
            ElseIf Value > mfSPHiLim Then
                mfSetPt = mfSPHiLim
            ElseIf Value < mfSPLoLim Then
                mfSetPt = mfSPLoLim
            Else
                mfSetPt = Value
            End If
            mMutex.ReleaseMutex()

        End Set
    End Property

    Public ReadOnly Property OutPercent() As Single
        Get

            mMutex.WaitOne()
            OutPercent = mfOutPcnt
            mMutex.ReleaseMutex()

        End Get
    End Property

    ''' <summary>
    ''' Changing a limit does not re-clamp the stored setpoint here. CalcSetpoint clamps any nonzero
    ''' setpoint to the limits on the next cycle.
    ''' </summary>
    Public Property SPHighLimit() As Single
        Get

            Return mfSPHiLim

        End Get
        Set(ByVal Value As Single)

            mMutex.WaitOne()
            mfSPHiLim = Value
            mMutex.ReleaseMutex()

        End Set
    End Property

    Public Property SPLowLimit() As Single
        Get

            Return mfSPLoLim

        End Get
        Set(ByVal Value As Single)

            mMutex.WaitOne()
            mfSPLoLim = Value
            mMutex.ReleaseMutex()

        End Set
    End Property

    ''' <summary>
    ''' Percent of output per percent of normalized error. Control multiplies it by mfNormErr to
    ''' form the proportional term.
    ''' </summary>
    Public Property PGain() As Single
        Get

            Return mfPGain

        End Get
        Set(ByVal Value As Single)

            mMutex.WaitOne()
            mfPGain = Value
            mMutex.ReleaseMutex()

        End Set
    End Property

    ''' <summary>
    ''' Scales the per-cycle integral increment in Control. Setting it to 0 also clears the integral
    ''' on the next automatic cycle.
    ''' </summary>
    Public Property IGain() As Single
        Get

            Return mfIGain

        End Get
        Set(ByVal Value As Single)

            mMutex.WaitOne()
            mfIGain = Value
            mMutex.ReleaseMutex()

        End Set
    End Property

    Public ReadOnly Property Integral() As Single
        Get

            mMutex.WaitOne()
            Integral = mfIntegral
            mMutex.ReleaseMutex()

        End Get
    End Property

    ''' <summary>
    ''' When nonzero, Control calls ComputeDerivative each in-band cycle; when zero, the derivative
    ''' term is forced to 0.
    ''' </summary>
    Public Property DGain() As Single
        Get

            Return mfDGain

        End Get
        Set(ByVal Value As Single)

            mMutex.WaitOne()
            mfDGain = Value
            mMutex.ReleaseMutex()

        End Set
    End Property

    ''' <summary>
    ''' Error band in physical units. When it is positive and the loop is neither LT_TEMP nor LT_DO,
    ''' automatic control becomes proportional-only and outputs 0 inside the band.
    ''' </summary>
    Public Property DeadBand() As Single
        Get

            Return mfDeadBand

        End Get
        Set(ByVal Value As Single)

            mMutex.WaitOne()
            mfDeadBand = Value
            mMutex.ReleaseMutex()

        End Set
    End Property

    ''' <summary>
    ''' Example: setpoint 37, current value 36.5 and NormConst 5 give a normalized error of 0.5 / 5
    ''' * 100 = 10 percent.
    ''' </summary>
    Public Property NormConst() As Single
        Get

            Return mfNormConst

        End Get
        Set(ByVal Value As Single)

            mMutex.WaitOne()
            If Value < 0.000001 Then
                mfNormConst = 0.000001
            Else
                mfNormConst = Value
            End If
            mMutex.ReleaseMutex()

        End Set
    End Property

    Public Property FilterBand() As Single
        Get

            Return mfFilterBand

        End Get
        Set(ByVal Value As Single)

            mMutex.WaitOne()
            mfFilterBand = Value
            mMutex.ReleaseMutex()

        End Set
    End Property

    Public Property FilterGain() As Single
        Get

            Return mfFilterGain

        End Get
        Set(ByVal Value As Single)

            mMutex.WaitOne()
            mfFilterGain = Value
            mMutex.ReleaseMutex()

        End Set
    End Property

    ''' <summary>
    ''' Clamped to 0..100. For an LT_GAS loop on output device 0, or an LT_ANALOG loop on input
    ''' module 12, the value is also pushed to the controller as the CO2 multiplier. For an overlay
    ''' loop on device 7 it becomes the overlay CO2 maximum. The And/Or grouping follows VB
    ''' precedence, so AndAlso binds before OrElse.
    ''' </summary>
    Public Property OutputMult() As Single
        Get

            Return mfOutputMult

        End Get
        Set(ByVal Value As Single)

            Dim iGasMixMode As Integer
            Dim iNumTMFCs As Integer

            mMutex.WaitOne()
            If Value > 100 Then
                mfOutputMult = 100
            ElseIf Value < 0 Then
                mfOutputMult = 0
            Else
                mfOutputMult = Value
            End If


            iGasMixMode = moController.GasMixMode
            iNumTMFCs = GetNumTMFCs()

            If meLpType = LpType.LT_GAS AndAlso miOutADev = 0 OrElse _
                (meLpType = LpType.LT_ANALOG AndAlso miInpModule = 12) Then
                moController.SetCO2Mult(mfOutputMult)
            ElseIf meLpType = LpType.LT_GASOVLY AndAlso miOutADev = 7 Then
                moController.SetOvlCO2Max(mfOutputMult)
            End If

            mMutex.ReleaseMutex()

        End Set

    End Property

    ''' <summary>
    ''' Counts active modules in slots 10, 11 and 12, giving 0..3, and returns 0 when no controller
    ''' is attached. GetMixLoopGas uses the count to decide whether gas mixing by TMFC applies.
    ''' </summary>
    Private Function GetNumTMFCs() As Integer
        Dim i As Integer
        Dim objModule As clsB310HdwModule
        Dim bNumTMFCs As Byte

        bNumTMFCs = CByte(0)

        If moController Is Nothing Then Return bNumTMFCs

        For i = 10 To 12
            objModule = moController.HdwModules(i)
            If Not objModule Is Nothing Then
                If objModule.Active Then
                    bNumTMFCs += CByte(1)
                End If
            End If
        Next

        Return bNumTMFCs

    End Function

    ''' <summary>
    ''' For LT_SSPH, LT_TEMP and LT_DO the value is stored as given, and Control checks for zero
    ''' before using it for LT_TEMP. For other types, anything at or below 0.001 becomes 1.0, so
    ''' setting 0 stores 1.0.
    ''' </summary>
    Public Property OnModeScale() As Single
        Get

            Return mfOnMdScale

        End Get
        Set(ByVal Value As Single)

            mMutex.WaitOne()

            'This is to avoid divide by zeros when setting errors or to previous default values
            If meLpType = LpType.LT_SSPH OrElse meLpType = LpType.LT_TEMP OrElse meLpType = LpType.LT_DO Then
                mfOnMdScale = Value
            Else
                If Value <= 0.001 Then
                    mfOnMdScale = 1.0
                Else
                    mfOnMdScale = Value
                End If
            End If

            mMutex.ReleaseMutex()

        End Set
    End Property

    ''' <summary>
    ''' Clamped to 0..40 except for LT_SSPH, LT_SSDO, LT_TEMP and LT_DO. For an LT_DO loop the value
    ''' is the exponent that gas loops apply to the O2 demand, so it is not limited.
    ''' </summary>
    Public Property AgitBoostStart() As Single
        Get

            Return mfAgitBoostStart

        End Get
        Set(ByVal Value As Single)

            mMutex.WaitOne()

            If meLpType = LpType.LT_SSPH OrElse meLpType = LpType.LT_SSDO OrElse _
                meLpType = LpType.LT_TEMP OrElse meLpType = LpType.LT_DO Then
                mfAgitBoostStart = Value
            Else

                If Value > 40 Then
                    mfAgitBoostStart = 40
                ElseIf Value < 0 Then
                    mfAgitBoostStart = 0
                Else
                    mfAgitBoostStart = Value
                End If

            End If

            mMutex.ReleaseMutex()

        End Set
    End Property

    ''' <summary>
    ''' Clamped to 0..5 except for LT_SSPH and LT_SSDO, which store any value.
    ''' </summary>
    Public Property AgitBoostInc() As Single
        Get

            Return mfAgitBoostInc

        End Get
        Set(ByVal Value As Single)

            mMutex.WaitOne()
            If meLpType = LpType.LT_SSPH OrElse meLpType = LpType.LT_SSDO Then
                mfAgitBoostInc = Value
            Else
                If Value > 5 Then
                    mfAgitBoostInc = 5
                ElseIf Value < 0 Then
                    mfAgitBoostInc = 0
                Else
                    mfAgitBoostInc = Value
                End If
            End If
            mMutex.ReleaseMutex()

        End Set
    End Property

    ''' <summary>
    ''' Chooses between the two current-output scalings in SendOutputs: 0..4095 when True, 819..4095
    ''' when False.
    ''' </summary>
    Public Property mAmp0To20() As Boolean
        Get

            Return mbmAmp020

        End Get
        Set(ByVal Value As Boolean)

            mMutex.WaitOne()
            mbmAmp020 = Value
            mMutex.ReleaseMutex()

        End Set
    End Property

    ''' <summary>
    ''' For LT_GAS and LT_GASOVLY the period is also copied to the controller, whose GasMixPeriod or
    ''' GasOvlyMixPeriod SendOutputs uses for gas duty cycles. UpdateSerialDriver passes this period
    ''' to the serial device, so it should be set before SerialConfigFile.
    ''' </summary>
    Public Property PWMPeriod() As Integer
        Get

            Return miPWMPeriod

        End Get
        Set(ByVal Value As Integer)

            mMutex.WaitOne()
            miPWMPeriod = Value
            If meLpType = LpType.LT_GAS Then
                moController.GasMixPeriod = Value
            ElseIf meLpType = LpType.LT_GASOVLY Then
                moController.GasOvlyMixPeriod = Value
            End If
            mMutex.ReleaseMutex()

        End Set
    End Property

    Public ReadOnly Property InputType() As InType
        Get

            Return meInType

        End Get
    End Property

    Public ReadOnly Property OutputTypeA() As OutType
        Get

            Return meOutTypeA

        End Get
    End Property

    Public ReadOnly Property OutputTypeB() As OutType
        Get

            Return meOutTypeB

        End Get
    End Property

    Public ReadOnly Property AuxOutType() As OutType
        Get

            Return meAuxOutType

        End Get
    End Property

    ''' <summary>
    ''' The module and device numbers exposed below are -1 while nothing is assigned, as set by the
    ''' constructor and by the Release methods.
    ''' </summary>
    Public ReadOnly Property InputModule() As Integer
        Get

            Return miInpModule

        End Get
    End Property

    Public ReadOnly Property OutputModuleA() As Integer
        Get

            Return miOutAModule

        End Get
    End Property

    Public ReadOnly Property OutputModuleB() As Integer
        Get

            Return miOutBModule

        End Get
    End Property

    Public ReadOnly Property AuxOutputModule() As Integer
        Get

            Return miAuxModule

        End Get
    End Property

    Public ReadOnly Property InputDevice() As Integer 'analog input, digital input, tachometer input, pH, DO, etc
        Get

            Return miInpDev

        End Get
    End Property

    Public ReadOnly Property OutputADevice() As Integer 'analog output, digital output, tachometer output etc
        Get

            Return miOutADev

        End Get
    End Property

    Public ReadOnly Property OutputBDevice() As Integer 'analog output, digital output, tachometer output etc
        Get

            Return miOutBDev

        End Get
    End Property

    Public ReadOnly Property AuxOutputDevice() As Integer 'analog output
        Get

            Return miAuxOutDev

        End Get
    End Property

    Public Property OutputAction() As Action
        Get

            Return meOutAction

        End Get
        Set(ByVal Value As Action)

            mMutex.WaitOne()
            meOutAction = Value
            mMutex.ReleaseMutex()

        End Set
    End Property

    Public Property AuxOutAction() As Action
        Get

            Return meAuxAction

        End Get
        Set(ByVal Value As Action)

            mMutex.WaitOne()
            meAuxAction = Value
            mMutex.ReleaseMutex()

        End Set
    End Property

    ''' <summary>
    ''' -1 means no cascade. CalcSetpoint uses the source only when it is 0..31 and CascadeEnable is
    ''' True. An LT_AUXOUT loop uses any nonnegative source without checking the enable flag.
    ''' </summary>
    Public Property CascadeFrom() As Integer
        Get

            Return miCascadeFrom

        End Get
        Set(ByVal Value As Integer)

            mMutex.WaitOne()
            miCascadeFrom = Value
            mMutex.ReleaseMutex()

        End Set
    End Property

    ''' <summary>
    ''' CalcSetpoint scales the source loop's output as (out - offset) * gain / 100 and clamps the
    ''' result to 0..1 before mapping it between CascadeLoLim and CascadeHiLim.
    ''' </summary>
    Public Property CascadeOffset() As Single
        Get

            Return mfCascOffset

        End Get
        Set(ByVal Value As Single)

            mMutex.WaitOne()
            mfCascOffset = Value
            mMutex.ReleaseMutex()

        End Set
    End Property

    Public Property CascadeGain() As Single
        Get

            Return mfCascGain

        End Get
        Set(ByVal Value As Single)

            mMutex.WaitOne()
            mfCascGain = Value
            mMutex.ReleaseMutex()

        End Set
    End Property

    Public Property CascadeLoLim() As Single
        Get

            Return mfCascLoLim

        End Get
        Set(ByVal Value As Single)

            mMutex.WaitOne()
            mfCascLoLim = Value
            mMutex.ReleaseMutex()

        End Set
    End Property

    Public Property CascadeHiLim() As Single
        Get

            Return mfCascHiLim

        End Get
        Set(ByVal Value As Single)

            mMutex.WaitOne()
            mfCascHiLim = Value
            mMutex.ReleaseMutex()

        End Set
    End Property

    ''' <summary>
    ''' Exponent used by CalcSetpoint when CascLinear is False. The constructor default of 0.5 makes
    ''' a scaled 0.25 become 0.5.
    ''' </summary>
    Public Property CascadeLinearity() As Single
        Get

            Return mfCascLinearity

        End Get
        Set(ByVal Value As Single)

            mMutex.WaitOne()
            mfCascLinearity = Value
            mMutex.ReleaseMutex()

        End Set
    End Property

    ''' <summary>
    ''' Raw count that reads as ZeroStandard. SetZero overwrites it with the live reading, and
    ''' AssignInputDev resets it to a type default on every new input.
    ''' </summary>
    Public Property InputOffset() As Integer
        Get

            Return miInputOffset

        End Get
        Set(ByVal Value As Integer)

            mMutex.WaitOne()
            miInputOffset = Value
            mMutex.ReleaseMutex()

        End Set
    End Property

    Public Property DecimalPlaces() As Integer
        Get

            DecimalPlaces = miDecPlaces

        End Get
        Set(ByVal Value As Integer)

            miDecPlaces = Value

        End Set
    End Property

    Public Property DisplayNumber() As Integer
        Get

            DisplayNumber = miDispNum

        End Get
        Set(ByVal Value As Integer)

            miDispNum = Value

        End Set
    End Property

    Public Property TrendColor() As Integer
        Get

            TrendColor = miTrendColor

        End Get
        Set(ByVal Value As Integer)

            miTrendColor = Value

        End Set
    End Property

    Public Property PumpAssign() As Integer
        Get

            PumpAssign = miPumpAss

        End Get
        Set(ByVal Value As Integer)

            miPumpAss = Value

        End Set
    End Property

    Public Property PumpMode() As Integer
        Get

            PumpMode = mPumpMode

        End Get
        Set(ByVal Value As Integer)

            mPumpMode = Value

        End Set
    End Property

    Public Property Prime() As Boolean
        Get

            Return mbPrime

        End Get
        Set(ByVal Value As Boolean)

            mbPrime = Value

        End Set
    End Property

    Public Property ZeroStandard() As Single
        Get

            Return mfCalZero

        End Get
        Set(ByVal Value As Single)

            mMutex.WaitOne()
            mfCalZero = Value
            mMutex.ReleaseMutex()

        End Set
    End Property

    ''' <summary>
    ''' Slope in physical units per raw count. SetSpan computes it from the current reading;
    ''' AssignInputDev loads a default per input type.
    ''' </summary>
    Public Property CalSpanGain() As Single
        Get

            Return mfCalGain

        End Get
        Set(ByVal Value As Single)

            mMutex.WaitOne()
            mfCalGain = Value
            mMutex.ReleaseMutex()

        End Set
    End Property

    Public Property DisplayHighLimit() As Double
        Get

            Return mdDispHiLim

        End Get
        Set(ByVal Value As Double)

            mdDispHiLim = Value

        End Set
    End Property

    Public Property DisplayLowLimit() As Double
        Get

            Return mdDispLoLim

        End Get
        Set(ByVal Value As Double)

            mdDispLoLim = Value

        End Set
    End Property

    Public Property TrendHighLimit() As Double
        Get

            Return mdTrendHiLim

        End Get
        Set(ByVal Value As Double)

            mdTrendHiLim = Value

        End Set
    End Property

    Public Property TrendLowLimit() As Double
        Get

            Return mdTrendLoLim

        End Get
        Set(ByVal Value As Double)

            mdTrendLoLim = Value

        End Set
    End Property

    Public Property ABSHighLimit() As Double
        Get

            Return mdABSHiLim

        End Get
        Set(ByVal Value As Double)

            mdABSHiLim = Value

        End Set
    End Property

    Public Property ABSLowLimit() As Double
        Get

            Return mdABSLoLim

        End Get
        Set(ByVal Value As Double)

            mdABSLoLim = Value

        End Set
    End Property

    ''' <summary>
    ''' For LT_SSDO and LT_SSPH loops with DEVEnable set and a serial driver present, the value is
    ''' also sent to the driver as CharSpace, rounded by CInt. DEVEnable must therefore be set
    ''' before this limit for that to happen.
    ''' </summary>
    Public Property DEVHighLimit() As Double
        Get

            Return mdDEVHiLim

        End Get
        Set(ByVal Value As Double)

            mdDEVHiLim = Value

            If (meLpType = LpType.LT_SSDO OrElse meLpType = LpType.LT_SSPH) AndAlso mbDEVEnable _
                AndAlso Not moSerDriver Is Nothing Then
                moSerDriver.CharSpace = CInt(Value)
            End If

        End Set

    End Property

    ''' <summary>
    ''' Under the same conditions as DEVHighLimit, the low limit is also sent to the serial driver
    ''' as its TimeOut.
    ''' </summary>
    Public Property DEVLowLimit() As Double
        Get

            Return mdDEVLoLim

        End Get
        Set(ByVal Value As Double)

            mdDEVLoLim = Value

            If (meLpType = LpType.LT_SSDO OrElse meLpType = LpType.LT_SSPH) AndAlso mbDEVEnable _
                AndAlso Not moSerDriver Is Nothing Then
                moSerDriver.TimeOut = CInt(Value)
            End If

        End Set

    End Property

    ''' <summary>
    ''' For LT_PH and LT_SSPH loops, 0 becomes the default 2.0 and other values are clamped to
    ''' 0.3..6, so 0.1 stores 0.3 and 9 stores 6.0. CalcSetpoint of a "GasFlo" loop uses the pH
    ''' loop's value as an exponent.
    ''' </summary>
    Public Property PumpCalFlowRate() As Double
        Get

            Return mdPumpFlow

        End Get
        Set(ByVal Value As Double)

            If meLpType = LpType.LT_PH OrElse meLpType = LpType.LT_SSPH Then
                If Value = 0 Then
                    mdPumpFlow = 2.0  'Default FS Pump flow rate
                ElseIf Value < 0.3 Then
                    mdPumpFlow = 0.3 'Minimum FS Pump flow rate
                ElseIf Value > 6 Then
                    mdPumpFlow = 6.0 'Maximum FS Pump flow rate
                Else
                    mdPumpFlow = Value
                End If
            Else
                mdPumpFlow = Value
            End If

        End Set

    End Property

    Public Property PumpTotalFlowRate() As Double
        Get

            Return mdPumpTot

        End Get
        Set(ByVal Value As Double)

            mdPumpTot = Value

        End Set

    End Property

    ''' <summary>
    ''' Last raw reading stored by ScaleInput. SetZero and SetSpan calibrate against it, so a cycle
    ''' must have run since the probe reached the standard.
    ''' </summary>
    Public ReadOnly Property RawInput() As Integer
        Get

            mMutex.WaitOne()
            RawInput = miRawInput
            mMutex.ReleaseMutex()

        End Get
    End Property

    ''' <summary>
    ''' Clamped to 0..100 except for LT_SSPH and LT_SSDO, which keep any value.
    ''' </summary>
    Public Property Sensitivity() As Single
        Get

            Return mfSensitivity

        End Get
        Set(ByVal Value As Single)

            mMutex.WaitOne()
            If meLpType = LpType.LT_SSPH OrElse meLpType = LpType.LT_SSDO Then
                mfSensitivity = Value
            Else
                If Value > 100 Then
                    mfSensitivity = 100
                ElseIf Value < 0 Then
                    mfSensitivity = 0
                Else
                    mfSensitivity = Value
                End If
            End If
            mMutex.ReleaseMutex()

        End Set
    End Property

    ''' <summary>
    ''' Storing a new file name immediately rebuilds the serial driver. The Try/Finally releases the
    ''' mutex even if building the device throws. No driver is built unless the loop is already
    ''' LT_SERIAL and has a serial input or output A assigned.
    ''' </summary>
    Public Property SerialConfigFile() As String
        Get

            Return msSerConfigFile

        End Get
        Set(ByVal Value As String)

            mMutex.WaitOne()
            Try
                msSerConfigFile = Value
                UpdateSerialDriver()
            Finally
                mMutex.ReleaseMutex()
            End Try

        End Set
    End Property

    ''' <summary>
    ''' Returns -1 when there is no driver, otherwise the driver's status. ScaleInput treats any
    ''' nonzero status as a failure and rebuilds the driver.
    ''' </summary>
    Public ReadOnly Property SerialDriverStatus() As Integer
        Get

            If Not moSerDriver Is Nothing Then
                SerialDriverStatus = moSerDriver.Status
            Else
                SerialDriverStatus = -1
            End If

        End Get
    End Property

#End Region

#Region " Public Methods "

    ''' <summary>
    ''' First step of two-point calibration: the latest raw reading becomes the offset that reads as
    ''' ZeroStd. SetSpan depends on this offset, so SetZero must come first.
    ''' </summary>
    Public Sub SetZero(ByVal ZeroStd As Single)

        Try

            If mbEnableCal Then
                mMutex.WaitOne()
                mfCalZero = ZeroStd
                miInputOffset = miRawInput
                mMutex.ReleaseMutex()
            End If

        Catch Ex As Exception
            If Not ActivityLog.Logger Is Nothing Then ActivityLog.Logger.LogEvent(clsQUAVOVEXEventLogger.LogType.ERR, clsQUAVOVEXEventLogger.LogTargets.FILE, Ex.ToString() + " " + Ex.StackTrace)
            mMutex.ReleaseMutex()
        End Try

    End Sub

    ''' <summary>
    ''' Slope = (Span - zero) / (raw - offset). Example: zero 7.0 at raw 5100 and span 4.0 at raw
    ''' 6891 give -3 / 1791, about -0.001675. For LT_ANALOG the slope is divided by mfOnMdScale
    ''' because ScaleInput multiplies it back in.
    ''' </summary>
    Public Sub SetSpan(ByVal Span As Single)

        Try

            If mbEnableCal Then
                mMutex.WaitOne()
                ' Skipped when the reading still equals the zero offset, which would make the
                ' slope's divisor zero; the previous gain is kept.
                If miRawInput <> miInputOffset Then
                    If meLpType = LpType.LT_ANALOG Then
                        mfCalGain = (Span - mfCalZero) / (miRawInput - miInputOffset) / mfOnMdScale
                    Else
                        mfCalGain = (Span - mfCalZero) / (miRawInput - miInputOffset)
                    End If

                End If
                mMutex.ReleaseMutex()
            End If

        Catch Ex As Exception
            If Not ActivityLog.Logger Is Nothing Then ActivityLog.Logger.LogEvent(clsQUAVOVEXEventLogger.LogType.ERR, clsQUAVOVEXEventLogger.LogTargets.FILE, Ex.ToString() + " " + Ex.StackTrace)
            mMutex.ReleaseMutex()
        End Try

    End Sub

    ''' <summary>
    ''' Serial and scale loops hold no module device, so their fields are simply cleared. Other
    ''' loops pass their current assignment with IT_NONE to AssignInputDev, whose same-device branch
    ''' frees it on the module.
    ''' </summary>
    Public Sub ReleaseInputDevice()
        Dim ReturnBool As Boolean

        Try

            If meLpType = LpType.LT_SERIAL OrElse meLpType = LpType.LT_GSESCALE Then
                miInpModule = -1
                miInpDev = -1
                meInType = InType.IT_NONE
            Else
                ReturnBool = AssignInputDev(miInpModule, miInpDev, InType.IT_NONE)
            End If

        Catch Ex As Exception
            If Not ActivityLog.Logger Is Nothing Then ActivityLog.Logger.LogEvent(clsQUAVOVEXEventLogger.LogType.ERR, clsQUAVOVEXEventLogger.LogTargets.FILE, Ex.ToString() + " " + Ex.StackTrace)
        End Try

    End Sub

    ''' <summary>
    ''' Claims input device DevNum on module ModNum for this loop and returns True on success.
    ''' Re-assigning the current pair is a no-op unless DevType is IT_NONE, which releases it. A
    ''' different pair must be on an active module whose reported device type equals DevType. Only
    ''' then is the old device freed and default calibration loaded.
    ''' </summary>
    Public Function AssignInputDev(ByVal ModNum As Integer, ByVal DevNum As Integer, _
        ByVal DevType As InType) As Boolean

        Dim InputDevices() As clsB310HdwModule.InpDev
        Dim ResultVal As InType
        Dim bLocked As Boolean = False

        Try

            ' Serial input bypasses module claiming: any module device held earlier is freed, and
            ' ModNum is kept as the number UpdateSerialDriver passes to the serial device. This
            ' branch does not take the mutex.
            If DevType = InType.IT_SERIAL Then
                If miInpModule >= 0 And miInpModule < moController.NumModules Then
                    If Not moController.HdwModules(miInpModule) Is Nothing Then
                        InputDevices = moController.HdwModules(miInpModule).GetInputDevices
                        If Not InputDevices Is Nothing Then
                            If miInpDev >= 0 And miInpDev <= UBound(InputDevices) Then
                                moController.HdwModules(miInpModule).FreeInputDevice(miInpDev)
                            End If
                        End If
                    End If
                End If
                meInType = InType.IT_SERIAL
                miInpModule = ModNum
                Return True
            ElseIf DevType = InType.IT_GSESCALE Then
                meInType = InType.IT_GSESCALE
                miInpModule = 0
                Return True
            End If

            ' ModNum must index an existing module and DevNum must lie within that module's input
            ' device list, otherwise the call returns False without changing anything.
            If ModNum < 0 Or ModNum >= moController.NumModules Then
                Return False
            End If

            InputDevices = moController.HdwModules(ModNum).GetInputDevices()
            If InputDevices Is Nothing Then
                Return False
            End If

            If DevNum < 0 Or DevNum > UBound(InputDevices) Then
                AssignInputDev = False
                InputDevices = Nothing
                Exit Function
            End If

            InputDevices = Nothing

            mMutex.WaitOne()
            bLocked = True

            ' Same module and device as now: releasing frees it and resets the fields to -1 and
            ' IT_NONE. Any other DevType leaves the assignment unchanged and reports success.
            If miInpModule = ModNum And miInpDev = DevNum Then
                If DevType = InType.IT_NONE Then
                    moController.HdwModules(ModNum).FreeInputDevice(DevNum)
                    miInpModule = -1
                    miInpDev = -1
                    meInType = InType.IT_NONE
                End If
                AssignInputDev = True
                mMutex.ReleaseMutex()
                Exit Function
            End If

            If moController.HdwModules(ModNum).Active Then

                ResultVal = moController.HdwModules(ModNum).AssignInputDevice(DevNum, miLpNumber, _
                "Input")
                ' The module's reply must match the requested type. Only after a match is the
                ' previously held device freed, so a failed request leaves the old assignment in
                ' place.
                If ResultVal = DevType Then
                    If (miInpModule >= 0 And miInpModule < moController.NumModules) Then
                        moController.HdwModules(miInpModule).FreeInputDevice(miInpDev)
                    End If

                    If ResultVal <> InType.IT_NONE Then
                        miInpModule = ModNum
                        miInpDev = DevNum
                        meInType = ResultVal
                    End If

                    ' Each newly assigned input discards earlier calibration and loads a default
                    ' line. With the IT_DO defaults, a raw 1280 reads (1280 - 880) * 0.025 = 10.0.
                    ' With the IT_TACH defaults, a raw 500 reads 60.
                    If ResultVal = InType.IT_ANALOG Then
                        miInputOffset = 768
                        mfCalZero = 0.0
                        mfCalGain = 0.0015625
                    ElseIf ResultVal = InType.IT_PH Then
                        miInputOffset = 5100
                        mfCalZero = 7.0
                        mfCalGain = -0.0016750419
                    ElseIf ResultVal = InType.IT_DO Then
                        miInputOffset = 880
                        mfCalZero = 0.0
                        mfCalGain = 0.025
                    ElseIf ResultVal = InType.IT_TACH Then
                        miInputOffset = 0
                        mfCalZero = 0.0
                        mfCalGain = 0.12
                    End If

                    AssignInputDev = True
                Else
                    AssignInputDev = False
                End If
            Else
                AssignInputDev = False
            End If

            mMutex.ReleaseMutex()

        Catch Ex As Exception
            If Not ActivityLog.Logger Is Nothing Then ActivityLog.Logger.LogEvent(clsQUAVOVEXEventLogger.LogType.ERR, clsQUAVOVEXEventLogger.LogTargets.FILE, Ex.ToString() + " " + Ex.StackTrace)
            ' bLocked ensures the mutex is released here only if this call acquired it before the
            ' failure.
            If bLocked Then mMutex.ReleaseMutex()
        End Try

    End Function

    ''' <summary>
    ''' A serial loop holds no module device for output A, so its fields are cleared directly. Other
    ''' loops release through AssignOutputDevA with OT_NONE.
    ''' </summary>
    Public Sub ReleaseOutputDevA()
        Dim ReturnBool As Boolean

        Try

            'If the IT_SERIAL takes this over the analog or digital device
            If meLpType = LpType.LT_SERIAL Then
                miOutAModule = -1
                miOutADev = -1
                meOutTypeA = OutType.OT_NONE
            Else
                ReturnBool = AssignOutputDevA(miOutAModule, miOutADev, OutType.OT_NONE)
            End If

        Catch Ex As Exception
            If Not ActivityLog.Logger Is Nothing Then ActivityLog.Logger.LogEvent(clsQUAVOVEXEventLogger.LogType.ERR, clsQUAVOVEXEventLogger.LogTargets.FILE, Ex.ToString() + " " + Ex.StackTrace)
        End Try

    End Sub

    ''' <summary>
    ''' Like AssignInputDev, but for output A. The module may report OT_SPWM for an OT_ACPHASE
    ''' request or OT_ANALOG_I for an OT_ANALOG_V request, and the requested type is the one stored.
    ''' Serial output frees any held module device and records ModNum as the port number for
    ''' UpdateSerialDriver.
    ''' </summary>
    Public Function AssignOutputDevA(ByVal ModNum As Integer, ByVal DevNum As Integer, _
        ByVal DevType As OutType) As Boolean

        Dim OutputDevices() As clsB310HdwModule.OutDev
        Dim ResultVal As OutType
        Dim bLocked As Boolean = False

        Try

            If DevType = OutType.OT_SERIAL Then

                If miOutAModule >= 0 And miOutAModule < moController.NumModules Then
                    If Not moController.HdwModules(miOutAModule) Is Nothing Then
                        OutputDevices = moController.HdwModules(miOutAModule).GetOutputDevices
                        If Not OutputDevices Is Nothing Then
                            If miOutADev >= 0 And miOutADev <= UBound(OutputDevices) Then
                                moController.HdwModules(miOutAModule).FreeOutputDevice(miOutADev)
                            End If
                        End If
                    End If
                End If
                meOutTypeA = OutType.OT_SERIAL
                miOutAModule = ModNum
                Return True
            End If

            If ModNum < 0 Or ModNum >= moController.NumModules Then
                Return False
            End If

            ' Phase-angle output is accepted only on module 0, device 2; any other pair returns
            ' False before the module is consulted.
            If DevType = OutType.OT_ACPHASE Then
                If Not (ModNum = 0 AndAlso DevNum = 2) Then
                    Return False
                End If
            End If

            OutputDevices = moController.HdwModules(ModNum).GetOutputDevices()
            If OutputDevices Is Nothing Then
                Return False
            End If

            If DevNum < 0 Or DevNum > UBound(OutputDevices) Then
                AssignOutputDevA = False
                OutputDevices = Nothing
                Exit Function
            End If

            OutputDevices = Nothing

            mMutex.WaitOne()
            bLocked = True

            ' Re-assigning the current pair frees it when DevType is OT_NONE. Otherwise only the
            ' stored type changes, without asking the module again, so OutputTypeA can be switched
            ' in place.
            If miOutAModule = ModNum And miOutADev = DevNum Then
                If DevType = OutType.OT_NONE Then
                    moController.HdwModules(ModNum).FreeOutputDevice(DevNum)
                    miOutAModule = -1
                    miOutADev = -1
                    meOutTypeA = OutType.OT_NONE
                End If
                meOutTypeA = DevType
                AssignOutputDevA = True
                mMutex.ReleaseMutex()
                Exit Function
            End If

            If moController.HdwModules(ModNum).Active Then
                ResultVal = moController.HdwModules(ModNum).AssignOutputDevice(DevNum, _
                miLpNumber, "OutDevA")
                If ResultVal = DevType OrElse (DevType = OutType.OT_ACPHASE AndAlso _
                    ResultVal = OutType.OT_SPWM) OrElse (DevType = OutType.OT_ANALOG_V AndAlso _
                    ResultVal = OutType.OT_ANALOG_I) Then
                    If (miOutAModule >= 0 And miOutAModule < moController.NumModules) Then
                        moController.HdwModules(miOutAModule).FreeOutputDevice(miOutADev)
                    End If
                    If ResultVal <> OutType.OT_NONE Then
                        miOutAModule = ModNum
                        miOutADev = DevNum
                        ' A gas loop newly bound to device 0 re-sends its multiplier to the
                        ' controller as the CO2 multiplier, as the OutputMult setter does.
                        If meLpType = LpType.LT_GAS AndAlso _
                            miOutADev = 0 Then
                            moController.SetCO2Mult(mfOutputMult)
                        End If
                        meOutTypeA = DevType
                    End If
                    AssignOutputDevA = True
                Else
                    AssignOutputDevA = False
                End If
            Else
                AssignOutputDevA = False
            End If

            mMutex.ReleaseMutex()

        Catch Ex As Exception
            If Not ActivityLog.Logger Is Nothing Then ActivityLog.Logger.LogEvent(clsQUAVOVEXEventLogger.LogType.ERR, clsQUAVOVEXEventLogger.LogTargets.FILE, Ex.ToString() + " " + Ex.StackTrace)
            If bLocked Then mMutex.ReleaseMutex()
        End Try

    End Function

    Public Sub ReleaseOutputDevB()
        Dim ReturnBool As Boolean

        Try

            ReturnBool = AssignOutputDevB(miOutBModule, miOutBDev, OutType.OT_NONE)

        Catch Ex As Exception
            If Not ActivityLog.Logger Is Nothing Then ActivityLog.Logger.LogEvent(clsQUAVOVEXEventLogger.LogType.ERR, clsQUAVOVEXEventLogger.LogTargets.FILE, Ex.ToString() + " " + Ex.StackTrace)
        End Try

    End Sub

    ''' <summary>
    ''' Same claiming rules as output A, but with no serial or phase-angle cases. The module's reply
    ''' must equal DevType exactly, and the reply is what gets stored.
    ''' </summary>
    Public Function AssignOutputDevB(ByVal ModNum As Integer, ByVal DevNum As Integer, _
        ByVal DevType As OutType) As Boolean

        Dim OutputDevices() As clsB310HdwModule.OutDev
        Dim ResultVal As OutType
        Dim bLocked As Boolean = False

        Try

            If ModNum < 0 Or ModNum >= moController.NumModules Then
                Return False
            End If

            OutputDevices = moController.HdwModules(ModNum).GetOutputDevices()
            If OutputDevices Is Nothing Then
                Return False
            End If

            If DevNum < 0 Or DevNum > UBound(OutputDevices) Then
                AssignOutputDevB = False
                OutputDevices = Nothing
                Exit Function
            End If

            OutputDevices = Nothing

            mMutex.WaitOne()
            bLocked = True

            If miOutBModule = ModNum And miOutBDev = DevNum Then
                If DevType = OutType.OT_NONE Then
                    moController.HdwModules(ModNum).FreeOutputDevice(DevNum)
                    miOutBModule = -1
                    miOutBDev = -1
                    meOutTypeB = OutType.OT_NONE
                End If
                meOutTypeB = DevType
                AssignOutputDevB = True
                mMutex.ReleaseMutex()
                Exit Function
            End If

            If moController.HdwModules(ModNum).Active Then
                ResultVal = moController.HdwModules(ModNum).AssignOutputDevice(DevNum, _
                miLpNumber, "OutDevB")
                If ResultVal = DevType Then
                    If (miOutBModule >= 0 And miOutBModule < moController.NumModules) Then
                        moController.HdwModules(miOutBModule).FreeOutputDevice(miOutBDev)
                    End If
                    If ResultVal <> OutType.OT_NONE Then
                        miOutBModule = ModNum
                        miOutBDev = DevNum
                        meOutTypeB = ResultVal
                    End If
                    AssignOutputDevB = True
                Else
                    AssignOutputDevB = False
                End If
            Else
                AssignOutputDevB = False
            End If

            mMutex.ReleaseMutex()

        Catch Ex As Exception
            If Not ActivityLog.Logger Is Nothing Then ActivityLog.Logger.LogEvent(clsQUAVOVEXEventLogger.LogType.ERR, clsQUAVOVEXEventLogger.LogTargets.FILE, Ex.ToString() + " " + Ex.StackTrace)
            If bLocked Then mMutex.ReleaseMutex()
        End Try

    End Function

    Public Sub ReleaseAuxOutDev()
        Dim ReturnBool As Boolean

        Try

            ReturnBool = AssignAuxOutDev(miAuxModule, miAuxOutDev, OutType.OT_NONE)

        Catch Ex As Exception
            If Not ActivityLog.Logger Is Nothing Then ActivityLog.Logger.LogEvent(clsQUAVOVEXEventLogger.LogType.ERR, clsQUAVOVEXEventLogger.LogTargets.FILE, Ex.ToString() + " " + Ex.StackTrace)
        End Try

    End Sub

    ''' <summary>
    ''' Same claiming rules for the auxiliary output. Re-assigning the current pair changes nothing
    ''' unless DevType is OT_NONE, which frees the device.
    ''' </summary>
    Public Function AssignAuxOutDev(ByVal ModNum As Integer, ByVal DevNum As Integer, _
        ByVal DevType As OutType) As Boolean

        Dim OutputDevices() As clsB310HdwModule.OutDev
        Dim ResultVal As OutType
        Dim bLocked As Boolean = False

        Try

            If ModNum < 0 Or ModNum >= moController.NumModules Then
                Return False
            End If

            OutputDevices = moController.HdwModules(ModNum).GetOutputDevices()
            If OutputDevices Is Nothing Then
                Return False
            End If

            If DevNum < 0 Or DevNum > UBound(OutputDevices) Then
                AssignAuxOutDev = False
                OutputDevices = Nothing
                Exit Function
            End If

            OutputDevices = Nothing

            mMutex.WaitOne()
            bLocked = True

            If miAuxModule = ModNum And miAuxOutDev = DevNum Then
                If DevType = OutType.OT_NONE Then
                    moController.HdwModules(ModNum).FreeOutputDevice(DevNum)
                    miAuxModule = -1
                    miAuxOutDev = -1
                    meAuxOutType = OutType.OT_NONE
                End If
                AssignAuxOutDev = True
                mMutex.ReleaseMutex()
                Exit Function
            End If

            If moController.HdwModules(ModNum).Active Then
                ResultVal = moController.HdwModules(ModNum).AssignOutputDevice(DevNum, _
                miLpNumber, "AuxOut")
                If ResultVal = DevType Then
                    If (miAuxModule >= 0 And miAuxModule < moController.NumModules) Then
                        moController.HdwModules(miAuxModule).FreeOutputDevice(miAuxOutDev)
                    End If
                    If ResultVal <> OutType.OT_NONE Then
                        miAuxModule = ModNum
                        miAuxOutDev = DevNum
                        meAuxOutType = ResultVal
                    End If
                    AssignAuxOutDev = True
                Else
                    AssignAuxOutDev = False
                End If
            Else
                AssignAuxOutDev = False
            End If

            mMutex.ReleaseMutex()

        Catch Ex As Exception
            If Not ActivityLog.Logger Is Nothing Then ActivityLog.Logger.LogEvent(clsQUAVOVEXEventLogger.LogType.ERR, clsQUAVOVEXEventLogger.LogTargets.FILE, Ex.ToString() + " " + Ex.StackTrace)
            If bLocked Then mMutex.ReleaseMutex()
        End Try

    End Function

#End Region

#Region " Private Methods "

    ''' <summary>
    ''' One control cycle. The order matters: CalcSetpoint comes first so ScaleInput can copy the
    ''' new setpoint into an input-less loop's value, Control then needs both values, and outputs
    ''' are translated before being sent. The whole cycle holds the mutex, so setters from other
    ''' threads wait until it ends.
    ''' </summary>
    Friend Sub RunControl()

        Try

            If Not mbActive Then
                Exit Sub
            End If

            mMutex.WaitOne()
            If Not ActivityLog.Logger Is Nothing Then ActivityLog.Logger.LogEvent(clsQUAVOVEXEventLogger.LogType.DEBUG, clsQUAVOVEXEventLogger.LogTargets.FILE, "Run CalcSetpoint")
            CalcSetpoint()
            If Not ActivityLog.Logger Is Nothing Then ActivityLog.Logger.LogEvent(clsQUAVOVEXEventLogger.LogType.DEBUG, clsQUAVOVEXEventLogger.LogTargets.FILE, "Run ScaleInput")
            ScaleInput()
            If Not ActivityLog.Logger Is Nothing Then ActivityLog.Logger.LogEvent(clsQUAVOVEXEventLogger.LogType.DEBUG, clsQUAVOVEXEventLogger.LogTargets.FILE, "Run Control")
            Control()

            If Not ActivityLog.Logger Is Nothing Then ActivityLog.Logger.LogEvent(clsQUAVOVEXEventLogger.LogType.DEBUG, clsQUAVOVEXEventLogger.LogTargets.FILE, "Run TranslateOutputs")
            TranslateOutputs()

            If Not ActivityLog.Logger Is Nothing Then ActivityLog.Logger.LogEvent(clsQUAVOVEXEventLogger.LogType.DEBUG, clsQUAVOVEXEventLogger.LogTargets.FILE, "Run SendOutputs")
            SendOutputs()

            mMutex.ReleaseMutex()

        Catch Ex As Exception
            If Not ActivityLog.Logger Is Nothing Then ActivityLog.Logger.LogEvent(clsQUAVOVEXEventLogger.LogType.ERR, clsQUAVOVEXEventLogger.LogTargets.FILE, Ex.ToString() + " " + Ex.StackTrace)
            ' Any failure inside the cycle is logged and the mutex released, so a partial cycle
            ' may leave some outputs unsent until the next call.
            mMutex.ReleaseMutex()
        End Try

    End Sub

    ''' <summary>
    ''' Converts this cycle's raw reading into mfCurrVal and the smoothed mfFilterValue. The
    ''' conversion depends on input type. Input-less loops get a value chosen from prime, shutdown
    ''' and mode, and readings from inactive modules are forced to zero.
    ''' </summary>
    Private Sub ScaleInput()
        Dim objModule As clsB310HdwModule
        Dim Temperature As Single
        Dim RTDVal As Single

        Try

            ' Only module numbers 0..13 are looked up; any other number, including -1, leaves
            ' objModule as Nothing.
            If miInpModule >= 0 And miInpModule < 14 Then
                objModule = moController.HdwModules(miInpModule)
            Else
                objModule = Nothing
            End If

            ' An aux-output loop's value is set by Control from its source loop, so here it is
            ' only copied to the filtered value, without smoothing.
            If meLpType = LpType.LT_AUXOUT Then
                mfFilterValue = mfCurrVal
                Exit Sub
            End If

            'Purpose for below If is to update the mfCurrVal/mfFilterValue for controllers without HW
            'modules, otherwise these values do not update
            If meInType <> InType.IT_SERIAL AndAlso meInType <> InType.IT_GSESCALE Then
                ' Not a serial loop
                If Not objModule Is Nothing Then
                    ' A reading from an inactive module is reported as zero for both raw and
                    ' filtered values, and the filter is skipped.
                    If Not objModule.Active Then
                        mfCurrVal = 0.0
                        mfFilterValue = 0.0

                        Exit Sub
                    End If
                Else
                    ' No module and no input: prime forces 100, shutdown and CM_OFF force 0. Foam,
                    ' level and volume modes and gas loops leave the value for Control to set, and
                    ' all other modes track the setpoint. The filtered value is set directly, with
                    ' no smoothing.
                    If meInType = InType.IT_NONE Then
                        miRawInput = 0
                        If mbPrime Then
                            mfCurrVal = 100.0
                        ElseIf miSupvShutDn <> 0 Then
                            mfCurrVal = 0.0
                        ElseIf meContMode = ContMode.CM_OFF Then
                            'Nedded to add shutdown flag from supervisor until shutdown 
                            'is asserted in the next main ctrl cycle (stored in Controller level)
                            mfCurrVal = 0.0
                        ElseIf Not (meContMode = ContMode.CM_FOAM Or meContMode = ContMode.CM_LVL1_WET Or _
                            meContMode = ContMode.CM_LVL2_DRY Or meContMode = ContMode.CM_LVL2_WET Or _
                            meContMode = ContMode.CM_LVL3_DRY Or meContMode = ContMode.CM_LVL3_WET Or _
                            meContMode = ContMode.CM_WET_OFF Or meContMode = ContMode.CM_WET_ON Or _
                            meContMode = ContMode.CM_VOLADD Or meContMode = ContMode.CM_VOLHRV Or _
                            meLpType = LpType.LT_GAS) Then
                            mfCurrVal = mfSetPt
                        End If
                        mfFilterValue = mfCurrVal
                    End If
                    ' A non-serial loop without a module leaves here even when its type is not
                    ' IT_NONE, so its value is not updated from hardware.
                    Exit Sub
                End If
            End If

            Select Case meInType

                ' Reached only when a module is present but the input type is IT_NONE. The value
                ' follows prime, shutdown or setpoint, without the mode exceptions applied above.
                Case InType.IT_NONE

                    miRawInput = 0
                    If mbPrime Then
                        mfCurrVal = 100.0
                    ElseIf miSupvShutDn <> 0 Then
                        mfCurrVal = 0.0
                    Else
                        mfCurrVal = mfSetPt
                    End If

                Case InType.IT_SERIAL

                    miRawInput = 0
                    If Not moSerDriver Is Nothing Then

                        ' A nonzero driver status reads as 0 and rebuilds the driver, which
                        ' repeats each cycle until the status becomes 0. A good reading is
                        ' formatted to three decimals and parsed back, and a non-numeric result
                        ' reads as 0.
                        If moSerDriver.Status <> 0 Then
                            mfCurrVal = 0.0
                            UpdateSerialDriver()
                        Else
                            Dim sTemp As String
                            sTemp = Format(moSerDriver.PV, "###0.000")
                            If IsNumeric(sTemp) Then
                                mfCurrVal = CSng(sTemp)
                            Else
                                mfCurrVal = 0.0
                            End If
                        End If
                    Else
                        mfCurrVal = 0.0
                    End If

                Case InType.IT_GSESCALE
                    miRawInput = 0
                    ' Weight comes from the controller's scale object, or 0 when none exists.
                    If Not moController.GSEScaleObj Is Nothing Then
                        mfCurrVal = moController.GSEScaleObj.Weight
                    Else
                        mfCurrVal = 0.0
                    End If

                Case InType.IT_RTD

                    miRawInput = objModule.RTDCount
                    Dim fVal As Single
                    Dim AmbientTemp As Single ' Ambient temperature

                    ' The raw count is scaled and then corrected by a term from the module's
                    ' CalCount while that term is under 500. The corrected value is mapped through
                    ' a piecewise-linear table whose segments start at multiples of 20. Example:
                    ' 110 falls in the segment above 108.19, giving 20 + 1.81 * 2.571, about
                    ' 24.65.
                    RTDVal = miRawInput * 0.0023842
                    AmbientTemp = objModule.CalCount * 0.0096

                    If AmbientTemp < 500 Then
                        fVal = RTDVal * (1.0 + 0.8679 / (99.98 + AmbientTemp))
                    Else
                        fVal = RTDVal
                    End If

                    If fVal > 154.15 Then
                        Temperature = 140.0 + (fVal - 154.15) * 2.671
                    ElseIf fVal > 146.602 Then
                        Temperature = 120.0 + (fVal - 146.602) * 2.65
                    ElseIf fVal > 139.014 Then
                        Temperature = 100.0 + (fVal - 139.014) * 2.636
                    ElseIf fVal > 131.376 Then
                        Temperature = 80.0 + (fVal - 131.376) * 2.618
                    ElseIf fVal > 123.697 Then
                        Temperature = 60.0 + (fVal - 123.697) * 2.605
                    ElseIf fVal > 115.969 Then
                        Temperature = 40.0 + (fVal - 115.969) * 2.588
                    ElseIf fVal > 108.19 Then
                        Temperature = 20.0 + (fVal - 108.19) * 2.571
                    ElseIf fVal > 100.371 Then
                        Temperature = 0.0 + (fVal - 100.371) * 2.558
                    Else
                        ' Values at or below 100.371 all use the lowest segment, extrapolated from
                        ' -20 at 92.502, so very small readings go below -20. Control then turns
                        ' RTD loops with negative values off in automatic mode.
                        Temperature = -20.0 + (fVal - 92.502) * 2.542
                    End If

                    mfCurrVal = Temperature

                Case InType.IT_TACH
                    miRawInput = objModule.TachFreq
                    ' Tach, pH and DO inputs share the linear calibration (raw - offset) * gain +
                    ' zero. With the IT_PH defaults, a raw 5100 reads exactly 7.0.
                    mfCurrVal = (miRawInput - miInputOffset) * mfCalGain + mfCalZero

                Case InType.IT_PH
                    miRawInput = objModule.pHFreq
                    mfCurrVal = (miRawInput - miInputOffset) * mfCalGain + mfCalZero

                Case InType.IT_DO
                    miRawInput = objModule.DOFreq
                    mfCurrVal = (miRawInput - miInputOffset) * mfCalGain + mfCalZero

                Case InType.IT_COND
                    ' The module's default indexer returns the device's state. Any value of 1 or
                    ' more reads as 100, anything lower as 0.
                    miRawInput = objModule(miInpDev)
                    If miRawInput >= 1 Then 'Changed from mfSetPt to 100%
                        mfCurrVal = 100.0
                    Else
                        mfCurrVal = 0.0
                    End If

                Case InType.IT_DIGITAL
                    miRawInput = objModule(miInpDev)
                    If miRawInput >= 1 Then
                        mfCurrVal = 100.0
                    Else
                        mfCurrVal = 0.0
                    End If

                Case InType.IT_ANALOG
                    miRawInput = objModule.AnalogIn(miInpDev)
                    If meLpType = LpType.LT_ANALOG Then
                        ' An analog loop's reading is further multiplied by mfOnMdScale. With the
                        ' default calibration, raw 1408 gives (1408 - 768) * 0.0015625 = 1.0, then
                        ' times the scale.
                        mfCurrVal = (miRawInput - miInputOffset) * mfCalGain * mfOnMdScale + mfCalZero
                    Else
                        mfCurrVal = (miRawInput - miInputOffset) * mfCalGain + mfCalZero
                    End If

                Case InType.IT_SSPH
                    miRawInput = objModule.Raw_OpH
                    ' The pH reading is in hundredths, so raw 700 with offset 0 and zero 0 reads
                    ' 7.0.
                    mfCurrVal = (miRawInput - miInputOffset) / 100 + mfCalZero

                Case InType.IT_DTMFC

                    Dim fTMFCInPut As Single

                    'If flow is zero because no gas supply, or manual setpoint is zero, the control
                    'computer, due to the input noise will cause the TMFC to be non-zero
                    'causing the control computer to subtract this non zero value during
                    'setpoint calc, next cycle setpoint will be negative
                    If GetMixLoopGas(miLpNumber) = 1 And mfOutPcnt = 0.0 Then
                        miRawInput = 0
                        mfCurrVal = 0.0
                    ElseIf GetMixLoopGas(miLpNumber) = 2 And mfOutPcnt = 0.0 Then
                        miRawInput = 0
                        mfCurrVal = 0.0
                    Else
                        fTMFCInPut = objModule.DigTMFCIn
                        ' The digital TMFC reading is multiplied by 10 and rounded to counts. The
                        ' value is (counts - offset) * 0.001 * mfOnMdScale + zero, so 2.5 with
                        ' offset 0 and scale 100 reads 2.5.
                        miRawInput = CInt(CSng(fTMFCInPut * 10.0))
                        mfCurrVal = (miRawInput - miInputOffset) * 0.001 * mfOnMdScale + _
                        mfCalZero

                    End If

            End Select

            ' Jumps larger than the band pass straight through. Smaller ones are blended. Example:
            ' filtered 20, new 21, band 2, gain 0.25 gives 20.25. A gain of 1 disables smoothing;
            ' 0 freezes the value inside the band.
            If Math.Abs(mfFilterValue - mfCurrVal) > mfFilterBand Then
                mfFilterValue = mfCurrVal
            Else
                mfFilterValue = mfCurrVal * mfFilterGain + mfFilterValue * (1.0 - mfFilterGain)
            End If

        Catch Ex As Exception
            If Not ActivityLog.Logger Is Nothing Then ActivityLog.Logger.LogEvent(clsQUAVOVEXEventLogger.LogType.ERR, clsQUAVOVEXEventLogger.LogTargets.FILE, Ex.ToString() + " " + Ex.StackTrace)
        End Try
    End Sub

    ''' <summary>
    ''' Derives this cycle's setpoint. It is zeroed for TMFC loops that are off or blocked by the
    ''' other gas, otherwise recomputed from a cascade source when one is enabled. Any nonzero
    ''' result is then clamped to the setpoint limits. Without a cascade, the stored setpoint is
    ''' only re-clamped.
    ''' </summary>
    Private Sub CalcSetpoint()
        Dim objLoop As clsB310Loop
        Dim newSetPt As Single
        Dim objPHLoop As clsB310Loop

        Try

            newSetPt = 0.0

            objPHLoop = Nothing

            ' A TMFC-input loop that is switched off gets a zero setpoint and skips the limit
            ' clamp, so the zero survives.
            If meInType = InType.IT_DTMFC And meContMode = ContMode.CM_OFF Then
                mfSetPt = 0.0
                Exit Sub
            End If


            ' Purpose is to stop the 4GAS mode when only FS TMFC is used.  When want
            ' pure oxgen, want to disable this loop.  
            If meOutTypeA = OutType.OT_DTMFC And meContMode = ContMode.CM_ON AndAlso _
                (GetMixLoopGas(miLpNumber) = 1 And GetO2Output() <> 0.0) Then
                ' A nitrogen mix loop (gas 1) in CM_ON with TMFC output is held at zero while the
                ' oxygen TMFC loop found by GetO2Output has any output.
                mfSetPt = 0.0
                Exit Sub
            ElseIf meOutTypeA = OutType.OT_DTMFC And meContMode = ContMode.CM_ON AndAlso _
                   (GetMixLoopGas(miLpNumber) = 2 And GetN2Output() <> 0.0) Then
                ' The oxygen mix loop (gas 2) is likewise held at zero while the nitrogen TMFC
                ' output is nonzero.
                mfSetPt = 0.0
                Exit Sub
            End If

            ' The source's output is offset and scaled into a 0..1 fraction. Example: output 60,
            ' offset 20, gain 2 gives (60 - 20) * 2 * 0.01 = 0.8. Values above 1 or below 0 are
            ' clamped.
            If miCascadeFrom >= 0 And miCascadeFrom < 32 And mbCascEnable Then
                objLoop = moController.Loops(miCascadeFrom)
                Dim ScaledVal As Single
                ScaledVal = (objLoop.OutPercent - mfCascOffset) * mfCascGain * 0.01
                If ScaledVal > 1.0 Then
                    ScaledVal = 1.0
                ElseIf ScaledVal < 0.0 Then
                    ScaledVal = 0.0
                End If

                If mbCascLinear Then
                    ' Linear mapping: with limits 0 and 50, a fraction of 0.8 gives a setpoint of
                    ' 40.
                    mfSetPt = mfCascLoLim + (mfCascHiLim - mfCascLoLim) * ScaledVal

                    If meLpType = LpType.LT_ANALOG Then
                        If Left(msName, 6) = "AirFlo" Or Left(msName, 6) = "CO2Flo" Or _
                            Left(msName, 5) = "N2Flo" Or Left(msName, 5) = "O2Flo" Then
                            ' Flow loops named AirFlo, CO2Flo, N2Flo or O2Flo are cut to zero
                            ' below 0.2 percent of mfOnMdScale. With a scale of 500 that threshold
                            ' is 1.0.
                            If mfSetPt < 0.002 * mfOnMdScale Then
                                mfSetPt = 0.0
                            End If
                        End If

                        'Does not include Mix mode loops (if loop is in MIX mode - skips)
                        If msName = "GasFlo" Then

                            'If the gas flow loop is cascading from the DO loop, want to be
                            'in a non linear relationship to limit overshoot and wait until
                            'gas flow decreases
                            If objLoop.LoopType = LpType.LT_DO Then
                                ' When "GasFlo" cascades from an LT_DO loop, the fraction is
                                ' raised to the DO loop's OnModeScale. A fraction of 0.5 with
                                ' exponent 2 maps to 0.25 of the span. The result is floored at
                                ' 0.2 percent of scale rather than cut to zero.
                                mfSetPt = mfCascLoLim + (mfCascHiLim - mfCascLoLim) * _
                                ScaledVal ^ objLoop.OnModeScale
                                If mfSetPt < 0.002 * mfOnMdScale Then
                                    mfSetPt = 0.002 * mfOnMdScale
                                End If
                            End If

                            Dim bMixWithGases As Boolean
                            Dim i As Integer
                            bMixWithGases = False

                            ' Only the first LT_GAS loop found is checked, and manual mode on that
                            ' loop suppresses the pH-driven hold below.
                            For i = 0 To 31
                                If moController.Loops(i).LoopType = LpType.LT_GAS Then
                                    If moController.Loops(i).ControlMode = ContMode.CM_MANUAL Then
                                        bMixWithGases = True
                                    End If
                                    Exit For
                                End If

                            Next i

                            ' In gas mix modes 1 or 5, with a negative pH output and no manual gas
                            ' loop, the setpoint is raised to the CO2 demand derived from the pH
                            ' loop. It is never lowered by this step, so a higher cascade value
                            ' stands.
                            If (moController.GasMixMode = 1 Or moController.GasMixMode = 5) _
                                And Not bMixWithGases AndAlso moController.pHOut < 0 Then

                                ' Photosynthetic systems only:
                                ' When pH is over, if gas loop is in
                                ' auto mode and is cascaded from the pH
                                ' loop then set the setpoint of the gas loop to
                                ' a value needed to balance out the pH.
                                ' This calculated value is held.

                                For i = 0 To 31
                                    If moController.Loops(i).LoopType = LpType.LT_SSPH Or _
                                        moController.Loops(i).LoopType = LpType.LT_PH Then
                                        objPHLoop = moController.Loops(i)
                                        Exit For
                                    End If

                                Next i

                                If Not objPHLoop Is Nothing And (moController.pHOut) < 0 Then

                                    newSetPt = objPHLoop.PumpCalFlowRate

                                    'Amount of CO2 gas needed to balance pH out
                                    newSetPt = CSng((moController.pHOut * -0.01) ^ newSetPt)
                                    newSetPt = mfCascLoLim + (mfCascHiLim - mfCascLoLim) * newSetPt
                                    If newSetPt < 0.002 * mfOnMdScale Then
                                        newSetPt = 0.002 * mfOnMdScale
                                    End If
                                Else
                                    newSetPt = 0.0
                                End If
                                If newSetPt > mfSetPt Then
                                    mfSetPt = newSetPt
                                End If
                            End If
                        End If
                    End If

                Else
                    ' Non-linear cascade: with the default linearity 0.5, a fraction of 0.25
                    ' becomes 0.5 of the span.
                    mfSetPt = mfCascLoLim + (mfCascHiLim - mfCascLoLim) * _
                    ScaledVal ^ mfCascLinearity
                End If

            End If

            ' Zero leaves before clamping, matching the SetPoint setter, so a zero setpoint always
            ' reaches Control unchanged.
            If mfSetPt = 0.0 Then
                Exit Sub
            ElseIf mfSetPt > mfSPHiLim Then
                mfSetPt = mfSPHiLim
            ElseIf mfSetPt < mfSPLoLim Then
                mfSetPt = mfSPLoLim
            End If

        Catch Ex As Exception
            If Not ActivityLog.Logger Is Nothing Then ActivityLog.Logger.LogEvent(clsQUAVOVEXEventLogger.LogType.ERR, clsQUAVOVEXEventLogger.LogTargets.FILE, Ex.ToString() + " " + Ex.StackTrace)
        End Try

    End Sub

    ''' <summary>
    ''' Computes mfOutPcnt for this cycle. Overlay gas loops are handled completely and return. Gas
    ''' loops set their per-gas shares and then fall through to the generic steps. Aux-output loops
    ''' mirror their source and return. Everything else runs the mode switch, including PID in
    ''' CM_AUTO, and finally pH or DO loops publish their output.
    ''' </summary>
    Private Sub Control()
        Dim DisableBand As Single
        Dim InputModule As clsB310HdwModule
        Dim fAgitBoostStart As Single

        Try

            'Needed to develop this because the aux output PWM is not phase with the main Agit pump PWM output
            If miAuxModule >= 0 And miAuxOutDev >= 0 AndAlso meLpType = LpType.LT_AGIT Then
                Try 'If there is a hardware problem, still want the main outputs to execute 
                    If mbPrimary Then
                        moController.HdwModules(miAuxModule).SetSPWM(miAuxOutDev, 1000, 0)
                    Else
                        moController.HdwModules(miAuxModule).SetSPWM(miAuxOutDev, 1000, 1000)
                    End If
                Catch Ex As Exception
                    If Not ActivityLog.Logger Is Nothing Then ActivityLog.Logger.LogEvent(clsQUAVOVEXEventLogger.LogType.ERR, clsQUAVOVEXEventLogger.LogTargets.FILE, Ex.ToString() + " " + Ex.StackTrace)
                End Try
            End If

            ' Overlay gas loops compute their own setpoint, value and output per mode and always
            ' exit before the generic control path.
            If meLpType = LpType.LT_GASOVLY Then

                ' Shutdown disables the overlay TMFC and zeroes setpoint, value and output.
                If miSupvShutDn <> 0 Then
                    'If mbPrime Or miSupvShutDn then shutdown everything 
                    moController.SetOvlTMFC(False)
                    mfCurrVal = 0.0
                    mfSetPt = 0.0
                    mfOutPcnt = 0.0
                    Exit Sub
                End If

                Select Case meContMode

                    Case ContMode.CM_OFF

                        moController.SetOvlTMFC(False)
                        mfCurrVal = 0.0
                        mfSetPt = 0.0
                        mfOutPcnt = 0.0

                    Case ContMode.CM_MANUAL
                        moController.SetOvlTMFC(True)
                        mfCurrVal = mfSetPt
                        mfOutPcnt = mfSetPt

                    Case ContMode.CM_4GAS

                        moController.SetOvlTMFC(True)

                        Dim fOvlCO2Req, fOvlAirReq, fOvlO2Req, fOvlN2Req As Single

                        ' Example: pHOut -20 with OvlCO2Max 50 gives CO2 10. DOOut 30 then gives
                        ' O2 30 + 2.5 = 32.5, N2 max(0, -30 - 10) = 0, and air 100 - 32.5 - 0 - 10
                        ' = 57.5.
                        fOvlCO2Req = CSng(-0.01 * moController.pHOut * moController.OvlCO2Max)
                        If fOvlCO2Req < 0.0 Then fOvlCO2Req = 0.0

                        fOvlN2Req = CSng((-1.0 * moController.DOOut) - fOvlCO2Req)
                        If fOvlN2Req < 0.0 Then fOvlN2Req = 0.0

                        If moController.DOOut > 0.0 Then
                            fOvlO2Req = CSng(moController.DOOut + 0.25 * fOvlCO2Req)
                        Else
                            fOvlO2Req = CSng(0.25 * (moController.DOOut + fOvlCO2Req))
                            If fOvlO2Req < 0.0 Then fOvlO2Req = 0.0
                        End If

                        ' O2 is capped so that O2 plus CO2 never exceeds 100 before the air
                        ' remainder is taken.
                        If fOvlO2Req + fOvlCO2Req > 100 Then fOvlO2Req = 100 - fOvlCO2Req

                        fOvlAirReq = 100.0 - fOvlO2Req - fOvlN2Req - fOvlCO2Req

                        If fOvlAirReq < 0.0 Then fOvlAirReq = 0.0

                        ' Output A devices 4 through 7 select air, O2, N2 and CO2 for the overlay.
                        ' Any other device keeps its previous values.
                        Select Case miOutADev
                            Case 4
                                mfSetPt = fOvlAirReq
                                mfCurrVal = fOvlAirReq
                                mfOutPcnt = fOvlAirReq
                            Case 5
                                mfSetPt = fOvlO2Req
                                mfCurrVal = fOvlO2Req
                                mfOutPcnt = fOvlO2Req
                            Case 6
                                mfSetPt = fOvlN2Req
                                mfCurrVal = fOvlN2Req
                                mfOutPcnt = fOvlN2Req
                            Case 7
                                mfSetPt = fOvlCO2Req
                                mfCurrVal = fOvlCO2Req
                                mfOutPcnt = fOvlCO2Req
                        End Select

                    Case ContMode.CM_FOAM 'ALSO=ContMode.CM_LVL1_WET Then

                        Dim objModule As clsB310HdwModule
                        ' Foam and level modes follow a digital input on module 2: channel 0 here,
                        ' 1 for CM_WET_ON, 2 for CM_LVL3_WET. While the input is on, the TMFC is
                        ' enabled and only the air device (4) gets 100. Otherwise every gas is 0.
                        objModule = moController.HdwModules(2)
                        If Not objModule Is Nothing Then
                            If objModule(0) > 0 Then

                                moController.SetOvlTMFC(True)
                                If miOutADev = 4 Then
                                    mfSetPt = 100
                                Else
                                    mfSetPt = 0.0
                                End If
                            Else
                                moController.SetOvlTMFC(False)
                                mfSetPt = 0.0
                            End If
                        Else
                            mfSetPt = 0.0
                        End If

                        mfCurrVal = mfSetPt
                        mfOutPcnt = mfSetPt

                    Case ContMode.CM_WET_ON 'ALSO=ContMode.CM_LVL2_WET Then

                        Dim objModule As clsB310HdwModule
                        objModule = moController.HdwModules(2)
                        If Not objModule Is Nothing Then
                            If objModule(1) > 0 Then
                                moController.SetOvlTMFC(True)
                                If miOutADev = 4 Then
                                    mfSetPt = 100
                                Else
                                    mfSetPt = 0.0
                                End If
                            Else
                                moController.SetOvlTMFC(False)
                                mfSetPt = 0.0
                            End If
                        Else
                            mfSetPt = 0.0
                        End If

                        mfCurrVal = mfSetPt
                        mfOutPcnt = mfSetPt

                    Case ContMode.CM_LVL3_WET

                        Dim objModule As clsB310HdwModule
                        objModule = moController.HdwModules(2)
                        If Not objModule Is Nothing Then
                            If objModule(2) > 0 Then
                                moController.SetOvlTMFC(True)
                                If miOutADev = 4 Then
                                    mfSetPt = 100
                                Else
                                    mfSetPt = 0.0
                                End If
                            Else
                                moController.SetOvlTMFC(False)
                                mfSetPt = 0.0
                            End If
                        Else
                            mfSetPt = 0.0
                        End If

                        mfCurrVal = mfSetPt
                        mfOutPcnt = mfSetPt

                    Case ContMode.CM_AUTO, ContMode.CM_WET_OFF, ContMode.CM_O2_ENRH, ContMode.CM_NOA, _
                         ContMode.CM_COA, ContMode.CM_ON, ContMode.CM_LVL2_DRY
                        'Do Nothing

                    Case ContMode.CM_SPARGE
                        ' GAS SPARGING MODE (duration of MixCycleOnTime)

                        If moController.CycleMixTimer < moController.GasMixOffTime Then  'only TMFC can be active            
                            ' During the off portion of the mix cycle (CycleMixTimer below
                            ' GasMixOffTime) the overlay TMFC is disabled. Afterwards only the air
                            ' device is driven at 100.
                            moController.SetOvlTMFC(False)
                            mfSetPt = 0.0
                        Else
                            moController.SetOvlTMFC(True)
                            If miOutADev = 4 Then
                                mfSetPt = 100
                            Else
                                mfSetPt = 0.0
                            End If
                        End If

                        mfCurrVal = mfSetPt
                        mfOutPcnt = mfSetPt

                End Select

                ' Overlay loops never reach the PID path or the pH/DO publishing below.
                Exit Sub

            End If  ' IF meLpType = LpType.LT_GASOVLY 

            If meLpType = LpType.LT_GAS Then

                ' Shutdown zeroes a gas loop and returns before any controller gas share is
                ' changed.
                If miSupvShutDn <> 0 Then
                    mfCurrVal = 0.0
                    mfSetPt = 0.0
                    mfOutPcnt = 0.0
                    Exit Sub
                End If

                Dim i As Integer

                ' The first LT_DO loop's AgitBoostStart becomes the exponent applied to the O2
                ' demand in CM_4GAS and CM_COA.
                For i = 0 To 31
                    If moController.Loops(i).LoopType = LpType.LT_DO Then
                        fAgitBoostStart = moController.Loops(i).AgitBoostStart
                        Exit For
                    End If
                Next

                Select Case meContMode

                    ' Turn off all loops
                    Case ContMode.CM_OFF
                        mfCurrVal = 0.0
                        mfSetPt = 0.0
                        mfOutPcnt = 0.0

                    ' Manual gas shares are coordinated through the controller, and air always
                    ' takes what is left. Example: with CO2 at 10 and N2 at 0, an O2 setpoint of
                    ' 95 is capped to 90 and air becomes 0. A positive O2 setpoint also zeroes N2.
                    Case ContMode.CM_MANUAL
                        Select Case miOutADev
                            Case Oxygen
                                If mfSetPt > 0 Then
                                    moController.SetN2Out(0)
                                Else
                                    mfSetPt = 0.0
                                End If
                                If mfSetPt > (100 - moController.CO2Out) Then
                                    mfSetPt = 100 - moController.CO2Out
                                End If
                                moController.SetO2Out(mfSetPt)
                                moController.SetAirOut(100 - moController.O2Out - _
                                    moController.N2Out - moController.CO2Out)

                            Case Nitrogen
                                If mfSetPt > (100 - moController.O2Out - moController.CO2Out) Then
                                    mfSetPt = 100 - moController.O2Out - moController.CO2Out
                                End If
                                moController.SetN2Out(mfSetPt)
                                moController.SetAirOut(100 - moController.O2Out - _
                                    moController.N2Out - moController.CO2Out)

                            ' CO2 is applied without a cap, and the air remainder is floored at 0
                            ' rather than going negative.
                            Case CarbonDioxide
                                moController.SetCO2Out(mfSetPt)
                                If (100 - moController.O2Out - moController.N2Out - _
                                    moController.CO2Out) > 0 Then
                                    moController.SetAirOut(100 - moController.O2Out - _
                                        moController.N2Out - moController.CO2Out)
                                Else
                                    moController.SetAirOut(0)
                                End If

                            Case Air
                                ' The air loop's own setpoint is overwritten with the remainder,
                                ' so a manual air setpoint has no effect.
                                mfSetPt = 100 - moController.O2Out - moController.N2Out - _
                                    moController.CO2Out
                                If mfSetPt < 0 Then mfSetPt = 0.0
                                moController.SetAirOut(mfSetPt)

                        End Select
                        mfCurrVal = mfSetPt
                        mfOutPcnt = mfSetPt

                    ' O2 enrichment: the O2 loop's setpoint becomes the enrichment share, air
                    ' takes 100 minus that share, and CO2 and N2 loops are zeroed.
                    Case ContMode.CM_O2_ENRH
                        Select Case miOutADev
                            Case Oxygen
                                mfOutPcnt = mfSetPt
                                mfCurrVal = mfSetPt
                                moController.SetO2ENOut(mfSetPt)
                                moController.SetO2Out(mfSetPt)
                            Case Air
                                mfSetPt = 100 - moController.O2ENOut
                                mfOutPcnt = mfSetPt
                                mfCurrVal = mfOutPcnt
                                moController.SetAirOut(mfOutPcnt)
                            Case CarbonDioxide, Nitrogen
                                mfSetPt = 0.0
                                mfCurrVal = 0.0
                                mfOutPcnt = 0.0
                                moController.SetCO2Out(0)
                                moController.SetN2Out(0)
                        End Select

                        '4GAS changed to DO based control, must check quick for setpoint error condition
                    Case ContMode.CM_4GAS
                        'GAS SPARGING MODE (duration of MixCycleOnTime) 

                        If moController.CycleMixTimer < moController.GasMixOffTime Then  'only TMFC can be active
                            ' During the off portion of the mix cycle the loop's output and value
                            ' are zeroed and control returns without updating the controller's gas
                            ' shares.
                            mfOutPcnt = 0.0
                            mfCurrVal = 0.0
                            Exit Sub
                        Else
                            Dim fCO2Req, fO2Req, fN2Req As Single

                            Dim fpH As Single = moController.pHOut
                            Dim fDO As Single = moController.DOOut

                            'sets fCO2Req based on pH output
                            'use CO2Req to calculate fO2Req then airreq contained in fO2req
                            If fpH < 0 Then
                                ' A negative pH output drives CO2. Example: pH -40 and CO2Mult 50
                                ' give CO2 = 0.5 * 40 = 20, then capped at CO2SPHiLim.
                                fCO2Req = CSng(-1.0 * (moController.CO2Mult / 100.0) * fpH)
                                If fCO2Req > moController.CO2SPHiLim Then
                                    fCO2Req = moController.CO2SPHiLim
                                End If
                            Else
                                fCO2Req = 0.0
                            End If

                            If meContMode = ContMode.CM_NH3OA OrElse meContMode = ContMode.CM_COA OrElse _
                                meContMode = ContMode.CM_COASPG Then
                                fN2Req = 0.0
                            Else
                                ' N2 covers negative DO output not already met by CO2. Example: DO
                                ' -30 and CO2 10 give 20, then bounded by 0 and N2SPHiLim.
                                fN2Req = CSng(-1.0 * fDO - fCO2Req)

                                If fN2Req < 0.0 Then
                                    fN2Req = 0.0
                                ElseIf fN2Req > moController.N2SPHiLim Then
                                    fN2Req = moController.N2SPHiLim
                                End If

                            End If

                            'sets O2Req based on DO output
                            'O2Req is scaled down so O2Req + CO2Req <=100
                            If fDO > 0.0 Then
                                ' O2 is DO demand plus a quarter of CO2. Below zero DO, a quarter
                                ' of their sum is used and negatives become 0.
                                fO2Req = CSng(fDO + 0.25 * fCO2Req)
                            Else
                                fO2Req = CSng(0.25 * (fDO + fCO2Req))
                                If fO2Req < 0.0 Then fO2Req = 0.0
                            End If

                            ' The shaped demand is (O2/100)^exponent * 100: O2 50 with exponent 2
                            ' gives 25, and exponent 1 leaves it unchanged.
                            fO2Req = CSng((fO2Req / 100) ^ fAgitBoostStart * 100)

                            If fCO2Req + fO2Req > 100.0 Then
                                fO2Req = 100.0 - fCO2Req
                            End If

                            If fO2Req > moController.O2SPHiLim Then
                                fO2Req = moController.O2SPHiLim
                            End If

                            Select Case miOutADev
                                Case CarbonDioxide
                                    mfOutPcnt = fCO2Req
                                    mfCurrVal = fCO2Req
                                    mfSetPt = fCO2Req
                                    moController.SetCO2Out(fCO2Req)
                                Case Oxygen
                                    mfOutPcnt = fO2Req
                                    mfCurrVal = fO2Req
                                    mfSetPt = fO2Req
                                    moController.SetO2Out(fO2Req)
                                Case Nitrogen
                                    mfOutPcnt = fN2Req
                                    mfCurrVal = fN2Req
                                    mfSetPt = fN2Req
                                    moController.SetN2Out(fN2Req)
                                Case Air
                                    ' The air loop receives what remains of 100 after CO2, O2 and
                                    ' N2, floored at 0.
                                    If meContMode = ContMode.CM_4GAS OrElse meContMode = ContMode.CM_NOA OrElse _
                                        meContMode = ContMode.CM_NH3OA OrElse meContMode = ContMode.CM_COA Then
                                        mfOutPcnt = 100.0 - fCO2Req - fO2Req - fN2Req
                                        If mfOutPcnt < 0 Then
                                            mfOutPcnt = 0.0
                                        End If
                                    Else
                                        mfOutPcnt = 0.0
                                    End If

                                    mfCurrVal = mfOutPcnt
                                    mfSetPt = mfOutPcnt
                                    moController.SetAirOut(mfOutPcnt)
                            End Select
                        End If

                    ' Three-gas cascade: CO2 from pH and O2 from DO as in CM_4GAS, with N2 always
                    ' held at 0 and air taking the remainder.
                    Case ContMode.CM_COA 'Cascade control from the DO loop - no N2 from this loop
                        'GAS SPARGING MODE (duration of MixCycleOnTime) 

                        If moController.CycleMixTimer < moController.GasMixOffTime Then  'only TMFC can be active
                            mfOutPcnt = 0.0
                            mfCurrVal = 0.0
                            Exit Sub
                        Else 'SIMPLE 3GAS
                            Dim fDO, fpH As Single

                            Dim fCO2Req, fO2Req As Single
                            fpH = moController.pHOut
                            fDO = moController.DOOut

                            'sets fCO2Req based on pH output
                            'use CO2Req to calculate fO2Req then airreq contained in fO2req
                            If fpH < 0 Then
                                fCO2Req = CSng(-1.0 * (moController.CO2Mult / 100.0) * fpH)
                                If fCO2Req > moController.CO2SPHiLim Then
                                    fCO2Req = moController.CO2SPHiLim
                                End If
                            Else
                                fCO2Req = 0.0
                            End If

                            'sets O2Req based on DO output
                            'O2Req is scaled down so O2Req + CO2Req <=100                        
                            If fDO > 0.0 Then
                                fO2Req = CSng(fDO + 0.25 * fCO2Req)
                                If fO2Req > 100.0 Then fO2Req = 100.0
                            ElseIf fDO < -25.0 Then
                                fO2Req = 0.0
                                If fpH < 0 Then
                                    fCO2Req = 100.0
                                End If
                            Else
                                fO2Req = CSng(0.25 * fCO2Req + fDO)
                                If fO2Req < 0.0 Then
                                    fO2Req = 0.0
                                End If
                            End If
                            If fCO2Req > moController.CO2SPHiLim Then fCO2Req = moController.CO2SPHiLim
                            fO2Req = CSng((fO2Req / 100) ^ fAgitBoostStart * 100)
                            If fO2Req + fCO2Req > 100.0 Then fO2Req = 100.0 - fCO2Req
                            If fO2Req > moController.O2SPHiLim Then fO2Req = moController.O2SPHiLim

                            Select Case miOutADev
                                Case CarbonDioxide
                                    mfOutPcnt = fCO2Req
                                    mfCurrVal = mfOutPcnt
                                    mfSetPt = mfOutPcnt
                                    moController.SetCO2Out(mfOutPcnt)
                                Case Oxygen
                                    mfOutPcnt = fO2Req
                                    mfCurrVal = fO2Req
                                    mfSetPt = fO2Req
                                    moController.SetO2Out(fO2Req)
                                Case Nitrogen
                                    mfOutPcnt = 0.0  ' NO N2 UNLESS DO IS NEGATIVE
                                    mfCurrVal = 0.0
                                    mfSetPt = 0.0
                                    moController.SetN2Out(0.0)
                                Case Air
                                    mfOutPcnt = 100.0 - fCO2Req - fO2Req
                                    mfCurrVal = mfOutPcnt
                                    mfSetPt = mfOutPcnt
                                    moController.SetAirOut(mfOutPcnt)

                            End Select

                        End If 'End of the specific gas mixing code
                End Select
            End If  ' Ending IF GAS loop type

            ' Aux output maps its source loop's filtered value onto 0..100 percent across the
            ' setpoint limits. Example: limits 0..50 and source 20 give 40. It then returns,
            ' skipping PID.
            If meLpType = LpType.LT_AUXOUT Then
                If miCascadeFrom >= 0 Then
                    Dim objLoop As clsB310Loop
                    Dim fScaledVal As Single

                    objLoop = moController.Loops(miCascadeFrom)
                    fScaledVal = (objLoop.CurrValue - mfSPLoLim) / (mfSPHiLim - mfSPLoLim)
                    If fScaledVal < 0.0 Then
                        fScaledVal = 0.0
                    ElseIf fScaledVal > 1.0 Then
                        fScaledVal = 1.0
                    End If

                    mfSetPt = 100.0 * fScaledVal
                    mfCurrVal = mfSetPt
                    mfOutPcnt = mfSetPt
                    'Prevents the output from being translated beyond 100 %
                    mfOutputMult = 100
                End If

                Exit Sub
            End If

            ' Single-direction actions cannot drive below 0, while center-off and two-channel
            ' actions allow down to -100. This bound caps manual, ON, PID and integral values
            ' throughout.
            If (meOutAction = Action.AC_DIRECT Or meOutAction = Action.AC_DIRECT_W_EN) Or _
            meOutAction = Action.AC_REVERSE Then
                DisableBand = 0.0
            Else
                DisableBand = -100.0
            End If

            If miInpModule >= 0 And miInpModule < 15 Then ' Fault with input 12 is thrown so that remaining 
                ' controls still run if there is a hardware 
                ' failure with a module
                InputModule = moController.HdwModules(miInpModule)
            Else
                InputModule = Nothing
            End If

            ' An inactive input module disables control: output and PID terms are zeroed each
            ' cycle until the module returns.
            If Not InputModule Is Nothing Then
                If Not InputModule.Active Then
                    ' Motor failure, measurement modules, and shutdown 
                    ' (but not output failure) cause control to be disabled
                    mfOutPcnt = 0.0
                    mfIntegral = 0.0
                    mfDerivative = 0.0
                    Exit Sub
                End If
            End If

            ' Control stops only when the setpoint is zero and zero lies outside the setpoint
            ' limits, except in CM_MIX. With limits 10..50 a zero setpoint stops control; with
            ' 0..50 it does not.
            If (mfSetPt = 0.0 And (mfSetPt < mfSPLoLim Or mfSetPt > mfSPHiLim) _
                And meContMode <> ContMode.CM_MIX) Then
                ' Nothing to control, so just leave            
                mfOutPcnt = 0.0
                mfIntegral = 0.0
                mfDerivative = 0.0
                Exit Sub
            End If

            If miSupvShutDn <> 0 Then
                'Cannot use the miCVSource - which would be constant as it is really a system shutdown
                mfOutPcnt = 0.0
                mfIntegral = 0.0
                mfDerivative = 0.0
                Exit Sub
            End If

            ' Calculate the error if current value exceeds one or more control
            ' limits.
            '---------------------------------------------------------
            mfSPErr = mfSetPt - mfCurrVal
            ' Normalized error is the setpoint error as a percent of NormConst. Every
            ' proportional, integral and sensitivity test below uses this value.
            mfNormErr = mfSPErr / mfNormConst * 100

            ' Process control modes in the following table order
            '---------------------------------------------------------
            If mbPrime Then
                'Both gas and TMFC valves (if used) held closed
                ' and all control motors run to clear lines
                ' (temperature control pump may be disabled for safety).
                ' (bypass control algorithms)
                mfOutPcnt = 100.0
                ' Prime forces full output and skips the mode switch and the pH/DO publishing.
                Exit Sub

            Else
                Select Case meContMode

                    ' Off clears the output, the PID terms and the prime delay. An input-less loop
                    ' also reads 0, so anything keyed on its current value sees the loop as
                    ' closed.
                    Case ContMode.CM_OFF ' Loop shut down
                        ' Bail out. Nothing to do.                                            

                        mfOutPcnt = 0.0
                        mfIntegral = 0.0
                        mfDerivative = 0.0
                        miTempPrimeDelay = 0
                        'Sets Current value to zero, even if No Input module, as
                        ' ScaleInput is still called and the current value is used to  
                        ' set the OK to open value for a valve, if it is OK, the
                        ' valve is open, ensure the valve is closed when switching to
                        ' OFF mode

                        If meInType = InType.IT_NONE Then mfCurrVal = 0.0

                    ' Manual output equals the setpoint, limited to DisableBand..100. Serial loops
                    ' are limited only from below, so they can send values above 100.
                    Case ContMode.CM_MANUAL

                        mfOutPcnt = mfSetPt
                        If Not meLpType = LpType.LT_SERIAL Then
                            If mfOutPcnt > 100.0 Then
                                mfOutPcnt = 100.0
                            ElseIf mfOutPcnt < DisableBand Then
                                mfOutPcnt = DisableBand
                            End If
                        Else
                            If mfOutPcnt < DisableBand Then
                                mfOutPcnt = DisableBand
                            End If
                        End If
                        If meInType = InType.IT_NONE Then mfCurrVal = mfOutPcnt

                    Case ContMode.CM_ON
                        Dim iNumTMFCs As Integer

                        iNumTMFCs = GetNumTMFCs()
                        ' ON mode output is the setpoint as a percent of mfOnMdScale: setpoint 2
                        ' with scale 5 gives 40, then limited to DisableBand..100.
                        mfOutPcnt = mfSetPt / mfOnMdScale * 100.0

                        If mfOutPcnt > 100.0 Then
                            mfOutPcnt = 100.0
                        ElseIf mfOutPcnt < DisableBand Then
                            mfOutPcnt = DisableBand
                        End If

                        'To disable TMFC mixing  - only in 4GAS MODE
                        If GetMixLoopGas(miLpNumber) = 1 And GetO2Output() > 0.0 Then
                            mfOutPcnt = 0.0
                        End If

                        If meInType = InType.IT_NONE Then mfCurrVal = mfOutPcnt

                    Case ContMode.CM_MIX

                        'On time handles with input checks within
                        If moController.CycleMixTimer < moController.GasMixOffTime Then  ' only TMFC (or gas mixing) can be active            
                            ' In the off portion of the mix cycle the output is 0; otherwise
                            ' TMFCMix sets setpoint and output from the shared pH and DO demand.
                            mfOutPcnt = 0.0
                        Else
                            TMFCMix()
                        End If

                    Case ContMode.CM_AUTO

                        ' A negative RTD reading switches control off and clears the integral.
                        If InputType = InType.IT_RTD And mfCurrVal < 0.0 Then
                            mfOutPcnt = 0.0
                            mfIntegral = 0.0
                        Else

                            ' Temperature control has additional logic for high and low
                            If meLpType = LpType.LT_TEMP Then
                                ' Temperature loops outside ±Sensitivity skip PID. Example with
                                ' sensitivity 5: normalized error 6 gives 100 with the integral
                                ' preset to AgitBoostStart, -6 gives 0.
                                If mfNormErr >= mfSensitivity Then
                                    mfOutPcnt = 100.0
                                    mfIntegral = mfAgitBoostStart
                                    Exit Select
                                ElseIf mfNormErr <= -1.0 * mfSensitivity Then
                                    mfOutPcnt = 0.0
                                    mfIntegral = 0.0
                                    Exit Select
                                End If
                            End If

                            If meLpType = LpType.LT_DO Then
                                If mfNormErr >= mfSensitivity Then
                                    mbCtrlBand = False
                                ElseIf mfNormErr <= (-1.0 * mfSensitivity) Then
                                    mbCtrlBand = False
                                Else
                                    mbCtrlBand = True
                                End If
                            End If

                            Dim pHPart As Single
                            pHPart = mfPGain * mfNormErr

                            ' A conductivity input acts as on/off: any positive reading gives full
                            ' output, and the integral is cleared.
                            If InputType = InType.IT_COND Then

                                If mfCurrVal > 0 Then
                                    mfOutPcnt = 100
                                Else
                                    mfOutPcnt = 0
                                End If
                                mfIntegral = 0.0

                            ElseIf mfDeadBand > 0.0 AndAlso meLpType <> LpType.LT_TEMP _
                                AndAlso meLpType <> LpType.LT_DO Then
                                ' Proportional-only control with a dead band in physical units:
                                ' with a band of 0.05, an error of 0.03 gives 0 output.
                                If Math.Abs(mfSPErr) < mfDeadBand Then
                                    mfOutPcnt = 0.0
                                ElseIf pHPart > 100.0 Then
                                    mfOutPcnt = 100.0
                                ElseIf pHPart < DisableBand Then
                                    mfOutPcnt = DisableBand
                                Else
                                    mfOutPcnt = pHPart
                                End If
                            Else

                                If mfIGain = 0.0 Then
                                    mfIntegral = 0.0
                                End If

                                ' To prevent the integral term from accumulating,
                                ' it is held constant when the output is saturated and
                                ' has not swung back into the proportional band

                                If pHPart > 100.0 Then
                                    ' When the proportional term saturates, the integral is left
                                    ' alone on the first such cycle and cleared with the
                                    ' derivative on the next. The output is held at 100 or at
                                    ' DisableBand meanwhile.
                                    mfOutPcnt = 100.0
                                    If mbPBandFlag Then
                                        mfIntegral = 0.0
                                        mfDerivative = 0.0
                                    Else
                                        mbPBandFlag = True
                                    End If

                                ElseIf pHPart < -100.0 Then
                                    mfOutPcnt = DisableBand
                                    If mbPBandFlag Then
                                        mfIntegral = 0.0
                                        mfDerivative = 0.0
                                    Else
                                        mbPBandFlag = True
                                    End If

                                Else
                                    ' Inside the proportional band full PID runs, and the
                                    ' saturation flag is cleared so a later saturation starts
                                    ' counting again.
                                    mbPBandFlag = False

                                    If mfDGain <> 0.0 Then
                                        ComputeDerivative()
                                    Else
                                        mfDerivative = 0.0
                                    End If

                                    Dim iPIDTimeInterval As Integer
                                    ' Integer division: an interval of 2500 gives 2, and anything
                                    ' below 1000 gives 0, which stops integral growth.
                                    iPIDTimeInterval = moController.ControlTimerInterval \ 1000

                                    ' Example: IGain 10, normalized error 5 and interval 2 add 10
                                    ' * 0.01667 * 5 * 2, about 1.667, to the integral. The total
                                    ' is then clamped to DisableBand..100.
                                    mfIntegral = mfIntegral + (mfIGain * 0.01667 * _
                                    mfNormErr * (iPIDTimeInterval))

                                    If mfIntegral > 100.0 Then
                                        mfIntegral = 100.0
                                    ElseIf mfIntegral < DisableBand Then
                                        mfIntegral = DisableBand
                                    End If

                                    ' While a tach input reads zero, the integral is raised to at
                                    ' least AgitBoostStart and stepped by AgitBoostInc per
                                    ' interval, limited to ±50. Example: start 8, increment 0.5,
                                    ' interval 2 lifts 3 to 9.
                                    If (meInType = InType.IT_TACH AndAlso miRawInput = 0) Then
                                        If mfIntegral < mfAgitBoostStart Then
                                            mfIntegral = mfAgitBoostStart
                                        End If

                                        mfIntegral = mfIntegral + (mfAgitBoostInc * (iPIDTimeInterval))
                                        If mfIntegral > 50.0 Then
                                            mfIntegral = 50.0
                                        ElseIf mfIntegral < -50.0 Then
                                            mfIntegral = -50.0
                                        End If
                                    End If

                                    ' A temperature loop whose normalized error is below
                                    ' -mfOnMdScale outputs 0 while keeping its integral.
                                    If meLpType = LpType.LT_TEMP AndAlso mfOnMdScale <> 0.0 AndAlso mfNormErr < -1.0 * mfOnMdScale Then
                                        mfOutPcnt = 0.0
                                    Else
                                        ' Output is the sum of the proportional, integral and
                                        ' derivative terms, limited to DisableBand..100.
                                        mfOutPcnt = pHPart + mfIntegral + mfDerivative

                                        If mfOutPcnt > 100.0 Then
                                            mfOutPcnt = 100.0
                                        ElseIf mfOutPcnt < DisableBand Then
                                            mfOutPcnt = DisableBand
                                        End If
                                    End If
                                End If

                            End If

                        End If

                    ' Foam, level and wet/dry modes switch the output between the setpoint and 0
                    ' from a digital channel on module 2. The channel follows the mode: 0 for
                    ' foam, 1 for wet-on and level-2-dry, 2 for wet-off and level-3-wet. Without
                    ' module 2 the method returns early.
                    Case ContMode.CM_FOAM, ContMode.CM_WET_ON, ContMode.CM_WET_OFF, ContMode.CM_LVL2_DRY, _
                         ContMode.CM_LVL3_WET

                        Dim FBModule As clsB310HdwModule
                        Dim bFB1 As Boolean

                        FBModule = moController.HdwModules(2)
                        If FBModule Is Nothing Then Exit Sub

                        If meContMode = ContMode.CM_FOAM Then 'ALSO=ContMode.CM_LVL1_WET Then
                            If FBModule(0) > 0 Then
                                bFB1 = True
                            Else
                                bFB1 = False
                            End If
                        End If

                        If meContMode = ContMode.CM_WET_ON Or meContMode = ContMode.CM_LVL2_DRY Then 'ALSO=ContMode.CM_LVL2_WET Then
                            If FBModule(1) > 0 Then
                                bFB1 = True
                            Else
                                bFB1 = False
                            End If
                        End If

                        If meContMode = ContMode.CM_WET_OFF Or meContMode = ContMode.CM_LVL3_WET Then 'ALSO=ContMode.CM_LVL3_DRY Then
                            If FBModule(2) > 0 Then
                                bFB1 = True
                            Else
                                bFB1 = False
                            End If
                        End If

                        ' A conductivity input overrides the channel test: any positive reading
                        ' gives the setpoint as output.
                        If meInType = InType.IT_COND Then

                            If mfCurrVal > 0.0 Then
                                mfOutPcnt = mfSetPt
                            Else
                                mfOutPcnt = 0.0
                            End If

                        ElseIf meInType = InType.IT_NONE Then

                            ' Without an input, foam, wet-on and level-3-wet run while the channel
                            ' is on. Level-2-dry and wet-off run while it is off.
                            If meContMode = ContMode.CM_FOAM Or meContMode = ContMode.CM_WET_ON Or meContMode = ContMode.CM_LVL3_WET Then
                                If bFB1 Then
                                    mfOutPcnt = mfSetPt
                                Else
                                    mfOutPcnt = 0.0
                                End If
                            ElseIf meContMode = ContMode.CM_LVL2_DRY Or meContMode = ContMode.CM_WET_OFF Then
                                If bFB1 Then
                                    mfOutPcnt = 0.0
                                Else
                                    mfOutPcnt = mfSetPt
                                End If
                            End If

                        End If

                        If mfOutPcnt > 100.0 Then
                            mfOutPcnt = 100.0
                        ElseIf mfOutPcnt < DisableBand Then
                            mfOutPcnt = DisableBand
                        End If

                        If meInType = InType.IT_NONE Then mfCurrVal = mfOutPcnt
                        mfIntegral = 0.0
                        mfDerivative = 0.0

                    ' Volume add runs at the setpoint until the first scale loop's weight reaches
                    ' its setpoint. Harvest runs until the weight falls to that setpoint. With no
                    ' scale loop, the output keeps its last value.
                    Case ContMode.CM_VOLADD, ContMode.CM_VOLHRV

                        Dim i As Integer
                        Dim iGseScaleLoop As Integer

                        iGseScaleLoop = -1
                        For i = 0 To 31
                            If moController.Loops(i).LoopType = LpType.LT_GSESCALE Then
                                iGseScaleLoop = i
                                Exit For
                            End If
                        Next

                        If iGseScaleLoop >= 0 And iGseScaleLoop < 32 Then
                            If meContMode = ContMode.CM_VOLADD Then

                                If moController.Loops(iGseScaleLoop).CurrValue >= _
                                moController.Loops(iGseScaleLoop).SetPoint Then
                                    mfOutPcnt = 0.0
                                Else
                                    mfOutPcnt = mfSetPt
                                End If
                            ElseIf meContMode = ContMode.CM_VOLHRV Then

                                If moController.Loops(iGseScaleLoop).CurrValue <= _
                                moController.Loops(iGseScaleLoop).SetPoint Then
                                    mfOutPcnt = 0.0
                                Else
                                    mfOutPcnt = mfSetPt
                                End If
                            End If
                        End If

                        If mfOutPcnt > 100.0 Then
                            mfOutPcnt = 100.0
                        ElseIf mfOutPcnt < DisableBand Then
                            mfOutPcnt = DisableBand
                        End If

                        If meInType = InType.IT_NONE Then mfCurrVal = mfOutPcnt
                        mfIntegral = 0.0
                        mfDerivative = 0.0

                End Select
            End If

            ' Pass the pH or DO output on to the controller
            '---------------------------------------------------------
            If (meLpType = LpType.LT_PH Or meLpType = LpType.LT_SSPH) And mbPrimary _
                AndAlso msName <> "Redox" Then
                ' Published before TranslateOutputs, so the controller receives the value before
                ' OutputMult scaling. Gas loops read it back as pHOut or DOOut. A pH loop named
                ' "Redox" does not publish.
                moController.SetpHOut(mfOutPcnt)
            ElseIf (meLpType = LpType.LT_DO Or meLpType = LpType.LT_SSDO) AndAlso _
                mbPrimary Then
                moController.SetDOOut(mfOutPcnt)
            End If

        Catch Ex As Exception
            If Not ActivityLog.Logger Is Nothing Then ActivityLog.Logger.LogEvent(clsQUAVOVEXEventLogger.LogType.ERR, clsQUAVOVEXEventLogger.LogTargets.FILE, Ex.ToString() + " " + Ex.StackTrace)
        End Try
    End Sub

    ''' <summary>
    ''' Sets a gas flow loop's setpoint and output in CM_MIX. It derives total CO2, N2, O2 and air
    ''' demand from the controller's pH and DO outputs, then applies the share for the gas this loop
    ''' handles. Mix mode 5 works in percent of MixTotalFlow, while mode 1 works in fractions.
    ''' </summary>
    Private Sub TMFCMix()

        ' TMFC control inputs
        Dim fOuttotpHCO2_percent As Single

        Dim fOuttotDOO2_over100 As Single
        Dim fOuttotN2 As Single
        Dim fOuttotO2 As Single
        Dim fOuttotAir As Single

        Dim fpH As Single
        Dim fDO As Single

        Dim iLoopGas As Integer
        Dim bHaveGasMixO2 As Boolean
        Dim bHaveGasMixCO2 As Boolean
        Dim bHaveGasMixN2 As Boolean
        Dim bHaveGasMixAir As Boolean
        Dim iGasMixMode As Integer
        Dim iNumTMFCs As Integer
        Dim Lp As Integer
        Dim DOagitBoostStart As Single

        bHaveGasMixO2 = False
        bHaveGasMixCO2 = False
        bHaveGasMixAir = False
        bHaveGasMixN2 = False

        Try
            iNumTMFCs = GetNumTMFCs()
            fpH = moController.pHOut
            fDO = moController.DOOut
            iGasMixMode = moController.GasMixMode

            ' Note: the following control loops share gases and
            ' each must know what the gas needs are of the other 
            ' three control loops

            ' See if there is an O2, CO2, Air or N2 loop in CM_MIX mode

            For Lp = 0 To 31

                ' All 32 loops are scanned so that a gas is driven only when some loop for that
                ' gas is actually in CM_MIX.
                iLoopGas = GetMixLoopGas(Lp)
                If iLoopGas >= 0 And moController.Loops(Lp).ControlMode = _
                ContMode.CM_MIX Then
                    Select Case iLoopGas
                        Case CarbonDioxide
                            bHaveGasMixCO2 = True
                        Case Nitrogen
                            bHaveGasMixN2 = True
                        Case Oxygen
                            bHaveGasMixO2 = True
                        Case Air
                            bHaveGasMixAir = True
                    End Select
                End If
            Next Lp

            ' Get the agitation boost start of the DO loop
            '---------------------------------------------------------
            For Lp = 0 To 31
                ' The first LT_DO loop's AgitBoostStart becomes the exponent shaping O2 demand.
                If moController.Loops(Lp).LoopType = LpType.LT_DO Then
                    DOagitBoostStart = moController.Loops(Lp).AgitBoostStart
                    Exit For
                End If

            Next Lp

            ' Determine the total amount of CO2                 
            '---------------------------------------------------------
            If iGasMixMode = 5 Then
                fOuttotpHCO2_percent = CSng(-1.0 * fpH)
                If fOuttotpHCO2_percent < 0 Then
                    fOuttotpHCO2_percent = 0.0
                End If
            ElseIf iGasMixMode = 1 Then
                If fpH < 0.0 Then
                    fOuttotpHCO2_percent = CSng(-0.01 * fpH)
                Else
                    fOuttotpHCO2_percent = 0.0
                End If
            Else
                fOuttotpHCO2_percent = 0.0
            End If

            ' Determine the total amount of N2
            If iGasMixMode = 3 Or iGasMixMode = 4 Or iGasMixMode = 5 Then
                ' N2 demand in modes 3, 4 and 5 is the negative DO output not already covered by
                ' CO2, floored at 0.
                fOuttotN2 = CSng(-1.0 * fDO - fOuttotpHCO2_percent)

                If fOuttotN2 < 0.0 Then
                    fOuttotN2 = 0.0
                End If
            Else
                fOuttotN2 = 0.0
            End If

            ' Determine the total amount of O2
            If iGasMixMode = 5 Then
                ' O2 demand is the shaped DO output: DO 50 with exponent 2 gives 0.25. Mode 5
                ' multiplies that by 100 to get 25 percent; mode 1 keeps the fraction.
                fOuttotDOO2_over100 = fDO
                If fOuttotDOO2_over100 < 0.0 Then fOuttotDOO2_over100 = 0.0
                fOuttotDOO2_over100 = CSng((fOuttotDOO2_over100 / 100) ^ DOagitBoostStart)
                fOuttotO2 = fOuttotDOO2_over100 * 100
            ElseIf iGasMixMode = 1 Then
                fOuttotDOO2_over100 = fDO
                If fOuttotDOO2_over100 < 0.0 Then fOuttotDOO2_over100 = 0.0
                fOuttotDOO2_over100 = CSng((fOuttotDOO2_over100 / 100) ^ DOagitBoostStart)
                fOuttotO2 = fOuttotDOO2_over100
            Else
                fOuttotO2 = 0.0
            End If

            ' Determine total amount of Air
            If iGasMixMode = 4 Then
                ' Air takes the remainder in mode 4, all of 100 in mode 5, and the DO fraction in
                ' mode 1.
                fOuttotAir = 100 - fOuttotpHCO2_percent - fOuttotN2 - fOuttotO2
                If fOuttotAir < 0.0 Then fOuttotAir = 0.0
            ElseIf iGasMixMode = 5 Then
                fOuttotAir = 100
            ElseIf iGasMixMode = 1 Then
                fOuttotAir = fDO / 100
                If fOuttotAir < 0.0 Then fOuttotAir = 0.0
            Else
                fOuttotAir = 0.0
            End If

            ' Output the gas flows now
            If iGasMixMode = 5 Then
                If miInpModule = 12 And bHaveGasMixCO2 Then

                    ' The CO2 loop (input module 12) gets its percent of the total flow: 30
                    ' percent of 2.0 gives 0.6. That is zeroed below 0.2 percent of scale and
                    ' capped at the setpoint high limit. The output feeds back as a percent of
                    ' mfOnMdScale.
                    mfSetPt = fOuttotpHCO2_percent / 100 * moController.MixTotalFlow

                    ' Stops the unit if feed back shows the actual output is very small
                    If mfSetPt < 0.002 * mfOnMdScale Then mfSetPt = 0.0

                    ' Added for cascade controlling 
                    If mfSetPt > mfSPHiLim Then mfSetPt = mfSPHiLim
                    moController.SetCO2Out(mfSetPt) ' Actually perform control
                    mfOutPcnt = mfSetPt / (mfOnMdScale) * 100.0 ' Feedback of control

                ElseIf miInpModule = 11 And miInpDev = 0 And bHaveGasMixO2 Then

                    mfSetPt = fOuttotO2 / 100 * moController.MixTotalFlow
                    ' If TMFC is near max, do not try and overload it
                    If mfSetPt + moController.CO2Out > moController.MixTotalFlow Then
                        mfSetPt = moController.MixTotalFlow - moController.CO2Out
                    End If

                    ' Stops the unit if feed back shows the actual output is very small
                    If mfSetPt < 0.002 * mfOnMdScale Then mfSetPt = 0.0

                    ' Added for cascade controlling
                    If mfSetPt > mfSPHiLim Then mfSetPt = mfSPHiLim
                    moController.SetO2Out(mfSetPt) ' Actually perform control
                    mfOutPcnt = mfSetPt / mfOnMdScale * 100.0 ' Feedback of control

                ElseIf miInpModule = 11 And miInpDev = 1 And bHaveGasMixN2 Then

                    mfSetPt = fOuttotN2 / 100 * moController.MixTotalFlow
                    ' If TMFC is near max, do not try and overload it
                    If mfSetPt + moController.CO2Out > moController.MixTotalFlow Then
                        mfSetPt = moController.MixTotalFlow - moController.CO2Out
                    End If

                    ' Stops the unit if feed back shows the actual output is very small
                    If mfSetPt < 0.002 * mfOnMdScale Then mfSetPt = 0.0

                    ' Added for cascade controlling
                    If mfSetPt > mfSPHiLim Then mfSetPt = mfSPHiLim
                    moController.SetN2Out(mfSetPt) ' Actually perform control
                    mfOutPcnt = mfSetPt / mfOnMdScale * 100.0 ' Feedback of control

                ElseIf miInpModule = 10 And iGasMixMode <> 3 And bHaveGasMixAir Then

                    ' The air loop is limited by CO2, N2 and O2 flows already set, and only
                    ' records its own setpoint and output without calling the controller.
                    mfSetPt = fOuttotAir / 100 * moController.MixTotalFlow
                    ' If TMFC is near max, do not try and overload it
                    If mfSetPt + moController.CO2Out + moController.N2Out + _
                    moController.O2Out > moController.MixTotalFlow Then
                        mfSetPt = moController.MixTotalFlow - moController.CO2Out - _
                        moController.N2Out - moController.O2Out
                    End If

                    ' Stops the unit if feed back shows the actual output is very small
                    If mfSetPt < 0.002 * mfOnMdScale Then mfSetPt = 0.0

                    ' Added for cascade controlling
                    If mfSetPt > mfSPHiLim Then mfSetPt = mfSPHiLim
                    mfOutPcnt = mfSetPt / mfOnMdScale * 100.0 ' Feedback of control
                End If

            ElseIf iGasMixMode = 1 Then

                If miInpModule = 12 And bHaveGasMixCO2 Then

                    ' In mode 1 the CO2 fraction multiplies the total flow directly: 0.3 of 2.0
                    ' gives 0.6.
                    mfSetPt = fOuttotpHCO2_percent * moController.MixTotalFlow

                    ' Stops the unit if feed back shows the actual output is very small
                    If mfSetPt < 0.002 * mfOnMdScale Then mfSetPt = 0.0

                    ' Added for cascade controlling 
                    If mfSetPt > mfSPHiLim Then mfSetPt = mfSPHiLim

                    moController.SetCO2Out(mfSetPt) ' Actually perform control                    
                    mfOutPcnt = mfSetPt / mfOnMdScale * 100.0 ' Feedback of control

                ElseIf miInpModule = 11 And miInpDev = 0 And bHaveGasMixO2 Then

                    mfSetPt = fOuttotO2 * moController.MixTotalFlow

                    ' If TMFC is near max, do not try and overload it
                    If mfSetPt + moController.CO2Out > moController.MixTotalFlow Then
                        mfSetPt = moController.MixTotalFlow - moController.CO2Out
                    End If

                    ' Sends 0 if the value is less than .002% of the total flow
                    If mfSetPt > 0.0 And mfSetPt < 0.002 * mfOnMdScale Then
                        mfSetPt = 0.0
                    End If

                    ' Sets a maximum value of SPHiLim
                    If mfSetPt > mfSPHiLim Then
                        mfSetPt = mfSPHiLim
                    End If

                    moController.SetO2Out(mfSetPt)

                    mfOutPcnt = mfSetPt / mfOnMdScale * 100.0

                ElseIf miInpModule = 10 And bHaveGasMixAir Then

                    ' Air is raised so that air, CO2 and O2 together reach at least MixMinFlow,
                    ' then trimmed so they do not exceed MixTotalFlow.
                    If fOuttotAir * moController.MixTotalFlow + moController.CO2Out + _
                   moController.O2Out < moController.MixMinFlow Then
                        mfSetPt = moController.MixMinFlow - moController.CO2Out - _
                        moController.O2Out
                    Else
                        mfSetPt = fOuttotAir * moController.MixTotalFlow
                    End If

                    If mfSetPt + moController.CO2Out + moController.O2Out > _
                    moController.MixTotalFlow Then
                        mfSetPt = moController.MixTotalFlow - moController.CO2Out - _
                        moController.O2Out
                    End If

                    ' Sends 0 if the value is less than .00199% of the total flow
                    If mfSetPt < 0.00199 * mfOnMdScale Then
                        mfSetPt = 0.0
                    End If

                    ' Sets a maximum value of SPHiLim
                    If mfSetPt > mfSPHiLim Then
                        mfSetPt = mfSPHiLim
                    End If

                    mfOutPcnt = mfSetPt / mfOnMdScale * 100.0

                End If

            End If

        Catch Ex As Exception
            If Not ActivityLog.Logger Is Nothing Then ActivityLog.Logger.LogEvent(clsQUAVOVEXEventLogger.LogType.ERR, clsQUAVOVEXEventLogger.LogTargets.FILE, Ex.ToString() + " " + Ex.StackTrace)
        End Try

    End Sub

    ''' <summary>
    ''' Converts the controller output into channel values A and B for SendOutputs. For most loop
    ''' types the output is first scaled in place by OutputMult percent: 80 with a multiplier of 50
    ''' becomes 40. Gas, overlay and analog loops are not scaled.
    ''' </summary>
    Private Sub TranslateOutputs()

        Try

            If Not meLpType = LpType.LT_GAS AndAlso Not meLpType = LpType.LT_GASOVLY AndAlso _
            Not meLpType = LpType.LT_ANALOG Then

                mfOutPcnt = mfOutPcnt * mfOutputMult * 0.01
            End If

            Select Case meOutAction

                Case Action.AC_DIRECT

                    mfTransOutA = mfOutPcnt

                Case Action.AC_DIRECT_W_EN

                    mfTransOutA = mfOutPcnt

                    ' The enable channel B is 100 only while both output and setpoint are nonzero.
                    ' Channel A carries the output unchanged.
                    If mfOutPcnt = 0.0 Or mfSetPt = 0.0 Then
                        mfTransOutB = 0.0
                    Else
                        mfTransOutB = 100.0
                    End If

                Case Action.AC_REVERSE

                    mfTransOutA = 100.0 - mfOutPcnt

                Case Action.AC_CENTER_OFF

                    ' Maps -100..100 onto 0..100, so -50 gives 25 and 0 gives 50.
                    mfTransOutA = (mfOutPcnt + 100.0) * 0.5

                Case Action.AC_2CH_DIRECT

                    ' Positive output drives A. Negative output drives B with its magnitude, so
                    ' -30 gives A 0 and B 30.
                    If mfOutPcnt >= 0.0 Then
                        mfTransOutA = mfOutPcnt
                        mfTransOutB = 0.0
                    Else
                        mfTransOutA = 0.0

                        ' Want to convert from Percent DisableBand to percent output to PID valve
                        mfTransOutB = -1.0 * mfOutPcnt

                    End If
                Case Action.AC_2CH_COMP

                    If meContMode = ContMode.CM_OFF Then
                        mfTransOutA = 0.0 ' Typically a high side pump
                        mfTransOutB = 0.0 ' Typically a low side pump
                    Else
                        ' Complementary channels always sum to 100: output 20 gives A 60 and B 40.
                        ' Both are 0 when the loop is off.
                        mfTransOutA = (mfOutPcnt + 100.0) * 0.5
                        mfTransOutB = (100.0 - mfOutPcnt) * 0.5
                    End If

                Case Action.AC_2CH_OVERLP

                    If meContMode = ContMode.CM_OFF Then
                        mfTransOutA = 0.0
                        mfTransOutB = 0.0
                    Else
                        ' Overlapping channels: A ramps from 0 at -25 to 100 at 100, and B from 0
                        ' at 25 to 100 at -100. At output 0 both run at 20.
                        If mfOutPcnt >= -25.0 Then
                            mfTransOutA = (mfOutPcnt + 25.0) * 0.8
                        Else
                            mfTransOutA = 0.0
                        End If

                        If mfOutPcnt <= 25.0 Then
                            mfTransOutB = (25.0 - mfOutPcnt) * 0.8
                        Else
                            mfTransOutB = 0.0
                        End If
                    End If

            End Select

        Catch Ex As Exception
            If Not ActivityLog.Logger Is Nothing Then ActivityLog.Logger.LogEvent(clsQUAVOVEXEventLogger.LogType.ERR, clsQUAVOVEXEventLogger.LogTargets.FILE, Ex.ToString() + " " + Ex.StackTrace)
        End Try
    End Sub

    ''' <summary>
    ''' Packs six calibration values into 16-bit little-endian pairs, low byte first, and hands them
    ''' to module 8 with SendCal set. Example: pH0 7.0 becomes 700, giving bytes 188 and 2. A scaled
    ''' value that is negative or 65536 or more does not fit a byte and raises an overflow, which is
    ''' logged.
    ''' </summary>
    Public Sub SendSSpHCalParams(ByVal IMax As Single, ByVal IMin As Single, _
        ByVal dpH As Single, ByVal pH0 As Single, Optional ByVal CalTemp As Single = 20.0, _
        Optional ByVal MeasTemp As Single = 37.0)

        Dim abOutput(11) As Byte
        Try

            '  Set buffer parameters.           
            abOutput(0) = CInt(IMax * 100) Mod 256
            abOutput(1) = CInt(IMax * 100) \ 256
            abOutput(2) = CInt(IMin * 100) Mod 256
            abOutput(3) = CInt(IMin * 100) \ 256
            abOutput(4) = CInt(dpH * 100) Mod 256
            abOutput(5) = CInt(dpH * 100) \ 256
            abOutput(6) = CInt(pH0 * 100) Mod 256
            abOutput(7) = CInt(pH0 * 100) \ 256
            abOutput(8) = CInt(CalTemp * 1) Mod 256
            abOutput(9) = CInt(CalTemp * 1) \ 256
            abOutput(10) = CInt(MeasTemp * 10) Mod 256
            abOutput(11) = CInt(MeasTemp * 10) \ 256

            If moController.HdwModules(8) Is Nothing = False Then
                moController.HdwModules(8).SetOutputs(abOutput)
                moController.HdwModules(8).SendCal = True
            End If

        Catch Ex As Exception
            If Not ActivityLog.Logger Is Nothing Then ActivityLog.Logger.LogEvent(clsQUAVOVEXEventLogger.LogType.ERR, clsQUAVOVEXEventLogger.LogTargets.FILE, "Error in SendSSpHCalParams " + Ex.ToString() + " " + Ex.StackTrace)
        End Try
    End Sub

    ''' <summary>
    ''' Writes translated channels A and B to their assigned hardware, each scaled to the range of
    ''' its device type. Output A also handles serial, TMFC and phase-angle devices; output B
    ''' handles only PWM and analog types. A failure while writing A skips B for that cycle.
    ''' </summary>
    Private Sub SendOutputs()
        Dim objModule As clsB310HdwModule
        Dim Duty As Integer

        Try

            ' Send Output A                   
            objModule = moController.HdwModules(miOutAModule)
            Select Case meOutTypeA

                Case OutType.OT_SERIAL
                    If Not moSerDriver Is Nothing Then
                        moSerDriver.SendCmd(mfTransOutA)
                    End If
                Case OutType.OT_FPWM
                    ' Scales 0..100 to 0..1023. For example, 50 gives 511.5, which CInt rounds to
                    ' the even 512.
                    Duty = CInt(mfTransOutA * 10.23)
                    objModule.SetFPWM(miOutADev, Duty)

                Case OutType.OT_ANALOG_V
                    ' Scales 0..100 to 0..4095.
                    Duty = CInt(mfTransOutA * 40.95)
                    objModule.SetAnalogOut(miOutADev, Duty)

                Case OutType.OT_DTMFC


                    ' For the nitrogen mix loop, a positive output writes the TMFC and sets module
                    ' 3 PWM channel 2 to 0 and channel 3 to the full 2000. Otherwise those two
                    ' channels swap. The oxygen loop writes only while the N2 output is zero.
                    If GetMixLoopGas(miLpNumber) = 1 Then

                        If mfTransOutA > 0.0 Then
                            'TMFC cannot handel OUTPUT VALUES BELOW THE LOWER OPERATING
                            'VALUE
                            objModule.SetDigTMFCOut(mfTransOutA)
                            moController.HdwModules(3).SetSPWM(2, 2000, 0)
                            moController.HdwModules(3).SetSPWM(3, 2000, 2000)
                        Else
                            moController.HdwModules(3).SetSPWM(2, 2000, 2000)
                            moController.HdwModules(3).SetSPWM(3, 2000, 0)
                        End If
                    ElseIf GetMixLoopGas(miLpNumber) = 2 Then
                        'if no O2 output in 4GAS mode send N2 output
                        If GetN2Output() = 0.0 Then
                            objModule.SetDigTMFCOut(mfTransOutA)
                        End If
                    Else
                        objModule.SetDigTMFCOut(mfTransOutA)
                    End If

                Case OutType.OT_ANALOG_I
                    ' A 0-20 current output uses 0..4095. Otherwise 0 percent maps to 819 and 100
                    ' percent to 32.76 * 100 + 819 = 4095.
                    If mbmAmp020 Then
                        Duty = CInt(mfTransOutA * 40.95)
                        objModule.SetAnalogOut(miOutADev, Duty)
                    Else
                        Duty = CInt(mfTransOutA * 32.76) + 819
                        objModule.SetAnalogOut(miOutADev, Duty)
                    End If

                Case OutType.OT_SPWM

                    If meLpType = LpType.LT_GAS Then
                        ' Gas loops scale to the controller's shared mix period and pass the duty
                        ' to the controller by gas: device 3 air, 2 O2, 1 N2, 0 CO2.
                        Duty = CInt(mfTransOutA * 0.01 * moController.GasMixPeriod)
                        Select Case miOutADev
                            Case 3
                                moController.SetAirDuty(Duty)
                            Case 2
                                moController.SetO2Duty(Duty)
                            Case 1
                                moController.SetN2Duty(Duty)
                            Case 0
                                moController.SetCO2Duty(Duty)
                        End Select
                    ElseIf meLpType = LpType.LT_GASOVLY Then

                        ' Overlay gas loops do the same with devices 4 to 7 and the overlay mix
                        ' period.
                        Duty = CInt(mfTransOutA * 0.01 * moController.GasOvlyMixPeriod)
                        Select Case miOutADev
                            Case 4
                                moController.SetAirOvlyDuty(Duty)
                            Case 5
                                moController.SetO2OvlyDuty(Duty)
                            Case 6
                                moController.SetN2OvlyDuty(Duty)
                            Case 7
                                moController.SetCO2OvlyDuty(Duty)
                        End Select

                    ElseIf meLpType = LpType.LT_FS_PUMP AndAlso moController.UnitType _
                        <> 2 Then
                        ' Scale Linear peristaltic pumps
                        Duty = CInt(mfTransOutA * 0.01 * miPWMPeriod)
                        ' Devices 4 and 5 halve duties under 1000 and subtract 500 above, meeting
                        ' at 500. Device 6 does the same around 200. Example: period 2000 at 75
                        ' percent gives 1500, sent as 1000.
                        If miOutADev = 4 OrElse miOutADev = 5 Then
                            If Duty < 1000 Then
                                Duty = Duty \ 2
                            Else
                                Duty = Duty - 500
                            End If
                        ElseIf miOutADev = 6 Then
                            If Duty < 200 Then
                                Duty = Duty \ 2
                            Else
                                Duty = Duty - 100
                            End If
                        End If
                        objModule.SetSPWM(miOutADev, miPWMPeriod, Duty)
                    Else
                        Duty = CInt(mfTransOutA * 0.01 * miPWMPeriod)
                        objModule.SetSPWM(miOutADev, miPWMPeriod, Duty)
                    End If

                Case OutType.OT_ACPHASE

                    ' Scale the output value
                    If mfTransOutA >= 95.0 Then
                        Duty = CInt(800 + 40 * (mfTransOutA - 95))
                    ElseIf mfTransOutA >= 85.0 Then
                        Duty = CInt(700 + 10 * (mfTransOutA - 85))
                    ElseIf mfTransOutA >= 15.0 Then
                        Duty = CInt(300 + 5.7143 * (mfTransOutA - 15))
                    ElseIf mfTransOutA >= 5.0 Then
                        Duty = CInt(200 + 10 * (mfTransOutA - 5))
                    Else
                        Duty = CInt(40 * mfTransOutA)
                    End If

                    objModule.SetSPWM(miOutADev, miPWMPeriod, Duty)

            End Select

            ' Send Output B if desired
            objModule = moController.HdwModules(miOutBModule)
            ' Output B uses the same scaling as A for PWM and analog devices, using channel B's
            ' translated value.
            Select Case meOutTypeB

                Case OutType.OT_FPWM
                    Duty = CInt(mfTransOutB * 10.23)
                    objModule.SetFPWM(miOutBDev, Duty)

                Case OutType.OT_ANALOG_V
                    Duty = CInt(mfTransOutB * 40.95)
                    objModule.SetAnalogOut(miOutBDev, Duty)

                Case OutType.OT_ANALOG_I
                    If mbmAmp020 Then
                        Duty = CInt(mfTransOutB * 40.95)
                        objModule.SetAnalogOut(miOutBDev, Duty)
                    Else
                        Duty = CInt(mfTransOutB * 32.76) + 819
                        objModule.SetAnalogOut(miOutBDev, Duty)
                    End If

                Case OutType.OT_SPWM

                    ' Scale FS pump outputs relative to the PWM frequency
                    If meLpType = LpType.LT_FS_PUMP AndAlso _
                      moController.UnitType <> 2 Then
                        Duty = CInt(mfTransOutB * 0.01 * miPWMPeriod)
                        If miOutBDev = 4 OrElse miOutBDev = 5 Then
                            If Duty < 1000 Then
                                Duty = Duty \ 2
                            Else
                                Duty = Duty - 500
                            End If
                        ElseIf miOutBDev = 6 Then
                            If Duty < 200 Then
                                Duty = Duty \ 2
                            Else
                                Duty = Duty - 100
                            End If
                        End If
                        objModule.SetSPWM(miOutBDev, miPWMPeriod, Duty)
                    Else
                        Duty = CInt(mfTransOutB * 0.01 * miPWMPeriod)
                        objModule.SetSPWM(miOutBDev, miPWMPeriod, Duty)
                    End If

            End Select

        Catch Ex As Exception
            If Not ActivityLog.Logger Is Nothing Then ActivityLog.Logger.LogEvent(clsQUAVOVEXEventLogger.LogType.ERR, clsQUAVOVEXEventLogger.LogTargets.FILE, Ex.ToString() + " " + Ex.StackTrace)
        End Try
    End Sub

    ''' <summary>
    ''' Raises the integral to at least LoLim without taking the mutex. A higher integral is left
    ''' unchanged.
    ''' </summary>
    Friend Sub LimitIntegral(ByVal LoLim As Single)

        If LoLim > mfIntegral Then
            mfIntegral = LoLim
        End If

    End Sub

    ''' <summary>
    ''' Estimates the error slope by least squares over ten samples at positions 0..9, sampling on
    ''' every third call. 10 * XYSum - 45 * YSum is the slope numerator, 45 being the sum of the
    ''' positions. Between samples the previous derivative term is kept.
    ''' </summary>
    Private Sub ComputeDerivative()

        Try

            If miDerCnt = 0 Then
                ' Replaces the oldest sample in the ring and updates its running sum. The weighted
                ' sum is then shifted so that the new sample holds position 9.
                mfYSum = mfYSum + mfNormErr - (mfYData(miYIndex))
                mfYData(miYIndex) = mfNormErr
                miYIndex = miYIndex + 1
                If (miYIndex > 9) Then
                    miYIndex = 0
                End If
                mfXYSum = mfXYSum + (mfNormErr * 10) - mfYSum
                Dim iPIDTimerInt As Integer
                iPIDTimerInt = moController.ControlTimerInterval \ 1000
                ' The slope is scaled by DGain and divided by the whole-number control interval
                ' from ControlTimerInterval.
                mfDerivative = CSng(((10 * mfXYSum) - (45 * mfYSum)) * 0.0242424 _
                * mfDGain / (iPIDTimerInt))

            End If

            miDerCnt = miDerCnt + 1
            If miDerCnt >= 3 Then
                miDerCnt = 0
            End If

        Catch Ex As Exception
            If Not ActivityLog.Logger Is Nothing Then ActivityLog.Logger.LogEvent(clsQUAVOVEXEventLogger.LogType.ERR, clsQUAVOVEXEventLogger.LogTargets.FILE, Ex.ToString() + " " + Ex.StackTrace)
        End Try
    End Sub

#End Region

#Region " Constructor "

    ''' <summary>
    ''' The mutex is created first because setters rely on it. The serial port manager is taken from
    ''' the controller's ControlBus, so objController must not be Nothing. If that access throws,
    ''' the catch logs it and the fields after it keep .NET defaults, 0 rather than -1.
    ''' </summary>
    Public Sub New(ByVal LPNum As Integer, ByVal objController As clsB310Controller)

        Try

            mMutex = New System.Threading.Mutex()
            moController = objController

            moDevMgr = moController.ControlBus.SerialDevMgr

            miLpNumber = LPNum
            meLpType = LpType.LT_NONE
            meContMode = ContMode.CM_OFF
            miCascadeFrom = -1
            miInpModule = -1
            miInpDev = -1
            miOutAModule = -1
            miOutBModule = -1
            miOutADev = -1
            miOutBDev = -1
            miAuxModule = -1
            miAuxOutDev = -1

            mbActive = False
            miYIndex = 0
            miDerCnt = 0
            mfYSum = 0
            mfXYSum = 0
            mfPGain = 0.0
            mfIGain = 0.0
            mfDGain = 0.0
            mfDeadBand = 0.0
            mfNormConst = 1.0
            mfOutputMult = 100.0
            mfFilterValue = 0.0
            mfAgitBoostStart = 8.0
            mfAgitBoostInc = 0.5
            mbmAmp020 = False
            mdDispHiLim = 100.0
            mdDispLoLim = 0.0
            miDecPlaces = 1
            mbCascEnable = False
            mfCascLinearity = 0.5
            miDispNum = 0
            miPumpAss = 0
            mdPumpFlow = 0.0
            mdPumpTot = 0.0
            miTrendColor = 0
            mdTrendHiLim = 100.0
            mdTrendLoLim = 0.0
            mdABSLoLim = 0.0
            mdABSHiLim = 100.0
            mdDEVLoLim = 0.0
            mdDEVHiLim = 0.0
            mbABSEnable = False
            mbABSAudible = False
            mbDEVEnable = False
            mbDEVAudible = False
            mbPrime = False
            miTempPrimeDelay = 0
            miSupvShutDn = 0

            For i As Integer = 0 To 9
                mfYData(i) = 0.0
            Next i

        Catch Ex As Exception
            If Not ActivityLog.Logger Is Nothing Then ActivityLog.Logger.LogEvent(clsQUAVOVEXEventLogger.LogType.ERR, clsQUAVOVEXEventLogger.LogTargets.FILE, Ex.ToString() + " " + Ex.StackTrace)
        End Try
    End Sub

#End Region

#Region "Access Gas Loop Attributes "
    ' TMFC gas mixing functions 
    ' Return loop gas type:
    '   -1    Not a gas mixing loop
    '   0     CARBON_DIOXIDE
    '   1     NITROGEN
    '   2     OXYGEN
    '   3     AIR
    Public Function GetMixLoopGas(ByVal iLoop As Integer) As Integer
        Dim iInpModNum As Integer
        Dim iInpDevNum As Integer
        Dim iNumTMFCs As Integer
        Dim iGasMixMode As Integer

        iNumTMFCs = GetNumTMFCs()
        iGasMixMode = moController.GasMixMode

        ' Return -1 if this is NOT a gas type loop
        '-----------------------------------------------------            

        If moController.Loops(iLoop).LoopType <> LpType.LT_ANALOG Then
            Return -1
        End If

        iInpModNum = moController.Loops(iLoop).InputModule

        'There are only 13 hardware module addresses
        ' 0= Group 1 etc
        If iInpModNum > 12 Then
            Return -1
        End If

        If iGasMixMode = 5 And iNumTMFCs > 1 Then
            If iInpModNum = 10 Then
                Return Air
            ElseIf iInpModNum = 11 Then

                iInpDevNum = moController.Loops(iLoop).InputDevice

                If iInpDevNum = 0 Then
                    Return Oxygen 'Handles O2 Flow Control
                Else
                    Return Nitrogen 'Handles N2 Flow Control
                End If

            ElseIf iInpModNum = 12 Then
                Return CarbonDioxide
            Else
                Return -1
            End If
        ElseIf iGasMixMode = 4 And iNumTMFCs > 1 Then

            If iInpModNum = 10 Then
                Return Air
            ElseIf iInpModNum = 11 Then

                iInpDevNum = moController.Loops(iLoop).InputDevice

                If iInpDevNum = 0 Then
                    Return Oxygen 'Handles O2 Flow Control
                Else
                    Return Nitrogen 'Handles N2 Flow Control
                End If

            Else
                Return -1
            End If
        ElseIf iGasMixMode = 1 AndAlso iNumTMFCs = 3 Then
            If iInpModNum = 10 Then
                Return Air
            ElseIf iInpModNum = 11 Then

                iInpDevNum = moController.Loops(iLoop).InputDevice

                If iInpDevNum = 0 Then
                    Return Oxygen 'Handles O2 Flow Control
                Else
                    Return Nitrogen 'Handles N2 Flow Control
                End If

            ElseIf iInpModNum = 12 Then
                Return CarbonDioxide ' Handles the CO2 flow control
            Else
                Return -1
            End If
        End If

        ' Not in gas mixing mode
        Return -1
    End Function

    ' Overrides the current value
    Friend Sub OverideCV(ByVal Value As Single)
        ' Writes the unfiltered value directly without locking. ScaleInput recomputes that value
        ' each cycle for most input types, so the override persists only where ScaleInput leaves
        ' it untouched.
        mfCurrVal = Value
    End Sub

    ''' <summary>
    ''' Always closes any existing driver. A new one is built only for an LT_SERIAL loop with a
    ''' configuration file and a serial input or output A, using that side's module number.
    ''' ScaleInput also calls this whenever the driver reports a nonzero status.
    ''' </summary>
    Private Sub UpdateSerialDriver()
        If Not moSerDriver Is Nothing Then
            moSerDriver.CloseDevice()
            moSerDriver = Nothing
        End If
        If meLpType <> LpType.LT_SERIAL Then Exit Sub
        If msSerConfigFile = "" Then Exit Sub
        Dim iModuleNum As Integer
        If meInType = InType.IT_SERIAL Then
            iModuleNum = miInpModule
        ElseIf meOutTypeA = OutType.OT_SERIAL Then
            iModuleNum = miOutAModule
        Else
            Exit Sub
        End If
        moSerDriver = New clsSerialDevice(msSerConfigFile, iModuleNum, miPWMPeriod, _
        moDevMgr)

    End Sub

#End Region

#Region "Serial Driver Port "

    ''' <summary>
    ''' Closes and drops the serial driver. ScaleInput and SendOutputs then treat the loop as having
    ''' no serial device until UpdateSerialDriver runs again.
    ''' </summary>
    Public Sub CloseSerialPortDriver()
        If Not moSerDriver Is Nothing Then
            moSerDriver.CloseDevice()
            moSerDriver = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Only flags the driver's communication thread to pause; nothing happens when there is no
    ''' driver.
    ''' </summary>
    Public Sub PauseCommThread()
        If Not moSerDriver Is Nothing Then
            moSerDriver.PauseCommThread = True
        End If

    End Sub

    Public Sub ResumeCommThread()
        If Not moSerDriver Is Nothing Then
            moSerDriver.PauseCommThread = False
        End If

    End Sub

    ''' <summary>
    ''' Reports False when there is no driver, so it cannot distinguish "not paused" from "no
    ''' driver".
    ''' </summary>
    Public Function GetCommPauseState() As Boolean
        If Not moSerDriver Is Nothing Then
            GetCommPauseState = moSerDriver.PauseCommThread
        Else
            GetCommPauseState = False
        End If
    End Function

#End Region

#Region "Dispose "

    Friend Sub Dispose() Implements IDisposable.Dispose
        ' Do not change this code.  Put cleanup code in Dispose(ByVal disposing As Boolean) below.
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

    ''' <summary>
    ''' Closes the serial driver and clears the history buffer, controller and mutex references.
    ''' Members that lock, read the controller or use the derivative buffer cannot be used after
    ''' this.
    ''' </summary>
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)

        If Not ActivityLog.Logger Is Nothing Then ActivityLog.Logger.LogEvent(clsQUAVOVEXEventLogger.LogType.INFO, clsQUAVOVEXEventLogger.LogTargets.FILE, "Disposing clsLoop")

        If Not moSerDriver Is Nothing Then
            moSerDriver.CloseDevice()
            moSerDriver = Nothing
        End If

        ' Dispose method simply sets this instance variable
        ' to nothing, rather than calling Delete() ... which 
        ' could cause problems
        mfYData = Nothing
        moController = Nothing
        If Not mMutex Is Nothing Then mMutex = Nothing

    End Sub

#End Region

    ''' <summary>
    ''' Returns the output of the first LT_ANALOG loop whose output A is module 11, device 0, or 0
    ''' when none exists. It reads the other loop's field directly without its mutex, giving that
    ''' loop's value from its last cycle.
    ''' </summary>
    Private Function GetO2Output() As Single
        Dim i As Integer

        For i = 0 To 31
            If moController.Loops(i).LoopType = LpType.LT_ANALOG AndAlso _
            moController.Loops(i).OutputModuleA = 11 AndAlso _
            moController.Loops(i).OutputADevice = 0 Then
                Return moController.Loops(i).mfOutPcnt
            End If
        Next

        Return 0.0
    End Function

    ''' <summary>
    ''' Same lookup as GetO2Output, for module 11, device 1.
    ''' </summary>
    Private Function GetN2Output() As Single
        Dim i As Integer

        For i = 0 To 31
            If moController.Loops(i).LoopType = LpType.LT_ANALOG AndAlso _
            moController.Loops(i).OutputModuleA = 11 AndAlso _
            moController.Loops(i).OutputADevice = 1 Then
                Return moController.Loops(i).mfOutPcnt
            End If
        Next

        Return 0.0
    End Function

End Class
