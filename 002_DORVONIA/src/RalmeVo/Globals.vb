Imports System.Drawing
Imports B310CTRL
Namespace RalmeVo

Module Globals

    ''' <summary>
    ''' Holds the main INI parameters described by typMain.
    ''' </summary>
    Public MainIni As typMain

    ''' <summary>
    ''' The read-only program drive and the writable data drive. They are read once at start from
    ''' the settings DORVONIA_READDRIVE and DORVONIA_WRITEDRIVE (environment variables), so that
    ''' both can be folders of this machine; without them they are C:\ and D:\.
    ''' </summary>
    Public ReadOnly READDRIVE As String = DriveSetting("DORVONIA_READDRIVE", "C:\") 'Primary read-only drive
    Public ReadOnly WRITEDRIVE As String = DriveSetting("DORVONIA_WRITEDRIVE", "D:\") 'Primary writable drive
    ''' <summary>
    ''' The removable (USB) drive's folder, from the setting DORVONIA_USBDRIVE; "" where the drive
    ''' letters are searched (GetDriveList).
    ''' </summary>
    Public ReadOnly USBDRIVE As String = DriveSetting("DORVONIA_USBDRIVE", "")

    Private Function DriveSetting(ByVal sName As String, ByVal sDefault As String) As String
        Dim sValue As String = Environment.GetEnvironmentVariable(sName)
        If sValue Is Nothing OrElse sValue = "" Then Return sDefault
        If Not sValue.EndsWith("\") And Not sValue.EndsWith("/") Then sValue = sValue & "\"
        Return sValue
    End Function
    ''' <summary>
    ''' Current alarm state of one loop. gAlmActive holds one per controller and loop. This is a
    ''' Structure, so a copy taken into a local variable does not change the array. Assign through
    ''' gAlmActive(c, l) directly.
    ''' </summary>
    Public Structure AlarmStatus
        Dim Lpnum As Integer

        Dim ABSHigh As Boolean, ABSLow As Boolean
        Dim DEVHigh As Boolean, DEVLow As Boolean
        Dim ABHiState As Integer, ABLoState As Integer
        Dim DvHiState As Integer, DvLoState As Integer
        Dim RePostCount As Integer
        Dim UnAckAlarm As Boolean
        Dim AudAlarm As Boolean
        Dim CommFail As Boolean
        Dim CommState As Integer

    End Structure
    ''' <summary>
    ''' Configured alarm limits for one loop. The enable and audible flags here are Boolean, but
    ''' structAlarm keeps them as Integer.
    ''' </summary>
    Public Structure AlarmValues
        Dim Lpnum As Integer
        Dim ABSHigh As Double, ABSLow As Double
        Dim ABSEnabled As Boolean, ABSAudible As Boolean
        Dim DEVHigh As Double, DEVLow As Double
        Dim DEVEnabled As Boolean, DEVAudible As Boolean

    End Structure

    Public Structure AlarmStruct
        Dim idx As Integer
        Dim Lpnum As Integer
        Dim LpName As String
        Dim TimeOfAlarm As String
        Dim TimeOfAck As String
        Dim Status As Integer
        Dim Description As String
    End Structure


    'Struct to hold the main INI paramters
    Public Structure typMain
        Dim Language As String
        Dim SampleTime As String
        Dim SCADAMode As Integer        '0=ASCII,1=Optofidelis
        Dim SCADACommPort As Integer    'Serial port to optofidelis
        Dim SCADATCPPort As Integer     'TCPIP port number 5213
        Dim PHDO1 As String             'VB100 External do file
        Dim PHDO2 As String             'VB100 External do file
    End Structure

    'Declare Additional Global variables
    Public gSBCType As String = ""  'Processor type
    Public giTotalMemoryLocation As Long = 345600

    Public gSecurityObj As clsSecurity = Nothing
    ''' <summary>
    ''' An upper bound of 3 gives four entries, 0 to 3. Every array sized (3, ...) in this module
    ''' uses that same controller index.
    ''' </summary>
    Public gCurrentScreen(3) As Integer 'For each independant controller
    Public newSp1 As frmSplash
    ''' <summary>
    ''' Only one controller object is allocated (index 0), although the per-controller arrays have
    ''' four slots.
    ''' </summary>
    Public objController(0) As clsB310Controller
    ''' <summary>
    ''' 4 controllers x 32 loops (0 to 31) = 128 entries.
    ''' </summary>
    Public goLoops(3, 31) As clsB310Loop
    Public dLastTotalUpdate As Date = "Jan 1, 2000"

    ''' <summary>
    ''' 4 controllers x 15 modules (0 to 14). The Alarm and AlmAck arrays below use the same
    ''' indexes.
    ''' </summary>
    Public gHdwModuleActive(3, 14) As Boolean
    Public gHdwModuleAlarm(3, 14) As Boolean
    Public gHdwModuleAlmAck(3, 14) As Boolean

    Public giSampleTime As Integer = 5
    ''' <summary>
    ''' -1 matches none of the screen index constants in modForms, which start at 0.
    ''' </summary>
    Public CurrentScreen As Integer = -1
    Public SynopticOn(3) As Boolean
    Public DefaultStart As Boolean = False

    ''' <summary>
    ''' The single As clause applies to both names, so both are Long.
    ''' </summary>
    Public miStartSecs, miUpdateSecs As Long
    Public gAlm5Sec As Integer
    Public ControllerStatus(3) As Integer
    Public UserLoops(31) As clsLoopConfig
    Public RM As clsResMgr
    Public gsDefFile As String = READDRIVE & NBSDIR & LOCKDIR & "BF310CONTROL.DEF"

    Public MaintModeTimer As Integer = 0
    Public MaintKeyFile As String = ""
    Public EngMaintMode As Boolean = False
    Public CleanStartFlag As Boolean = False

    Public LogOffTimer As Integer = 0
    Public gLogOffTime As Integer = 300

    Public ScadaPortActive As Boolean = False   'Set flag in optoram for page 0
    Public ScadaTimeout As Integer = 60         'seconds

    ''' <summary>
    ''' Starts at 0, which is the same value as PL_ADMIN.
    ''' </summary>
    Public CurrentPrivilegeLevel As Integer = 0

    ''' <summary>
    ''' Each of these ends in a backslash, so they join without a separator. For example, WRITEDRIVE
    ''' &amp; NBSDIR &amp; RECIPEDIR = "D:\DORVONIA\RECIPES\".
    ''' </summary>
    Public Const ACTIVEDIR = "Active\" 'Default Active recipe dir
    Public Const NBSDIR = "DORVONIA\"
    Public Const RECIPEDIR = "RECIPES\"
    Public Const RS232DIR = "SERIALCFG\"
    Public Const LOCKDIR = "Locked\"

    Public Const AlmDelay As Integer = 2
    ''' <summary>
    ''' Four alarm files and four history files, the same count as the controller dimension (0 to
    ''' 3).
    ''' </summary>
    Public gsAlmFile00 As String
    Public gsAlmFile01 As String
    Public gsAlmFile02 As String
    Public gsAlmFile03 As String
    Public gsAlmHisFile00 As String
    Public gsAlmHisFile01 As String
    Public gsAlmHisFile02 As String
    Public gsAlmHisFile03 As String

    Public bOptoLogOn As Boolean = False
'Language
    Public Const ENGLISH As String = "English"
    Public Const FRENCH As String = "French"
    Public Const GERMAN As String = "German"
    Public Const SPANISH As String = "Spanish"
'Quavovex Comm Types
    Public Const AFS As String = "AFS"
    Public Const MODBUS As String = "Modbus"
    Public Const CELL As String = "Cell Culture"
    Public Const FERM As String = "Fermentation"
    ''' <summary>
    ''' Numeric codes that go with the CELL and FERM strings above.
    ''' </summary>
    Public Const ICELL As Integer = 0
    Public Const IFERM As Integer = 1

'Input type
    Public Const IT_NONE As Integer = 0
    Public Const IT_RTD As Integer = 1
    Public Const IT_TACH As Integer = 2
    Public Const IT_COND As Integer = 3
    Public Const IT_PH As Integer = 4
    Public Const IT_DO As Integer = 5
    Public Const IT_DIGITAL As Integer = 6
    Public Const IT_ANALOG As Integer = 7
    Public Const IT_SERIAL As Integer = 8
'Actuator
    Public Const AC_DIRECT As Integer = 0
    Public Const AC_W_ENABLE As Integer = 1
    Public Const AC_REVERSE As Integer = 2
    Public Const AC_CENTER_OFF As Integer = 3

    Public Const AC_2CH_DIRECT As Integer = 4
    Public Const AC_2CH_COMP As Integer = 5
    Public Const AC_2CH_OVERLP As Integer = 6
'Loop Types
    Public Const LT_NONE As Integer = -1
    Public Const LT_TEMP As Integer = 0
    Public Const LT_AGIT As Integer = 1
    Public Const LT_FS_PUMP As Integer = 2
    Public Const LT_PH As Integer = 3
    Public Const LT_DO As Integer = 4
    Public Const LT_GAS As Integer = 5
    Public Const LT_ANALOG As Integer = 6
    Public Const LT_SERIAL As Integer = 7
    Public Const LT_LEVEL As Integer = 8
    Public Const LT_FOAM As Integer = 9
'Output types
    Public Const OT_NONE As Integer = 0
    Public Const OT_FPWM As Integer = 1
    Public Const OT_SPWM As Integer = 2
    Public Const OT_ANALOG_V As Integer = 3
    Public Const OT_ANALOG_I As Integer = 4
    Public Const OT_ACPHASE As Integer = 5
'Control Modes
    Public Const CM_OFF As Integer = 0
    Public Const CM_AUTO As Integer = 1
    Public Const CM_MANUAL As Integer = 2
    Public Const CM_FOAM As Integer = 3
    Public Const CM_WET_ON As Integer = 4
    Public Const CM_WET_OFF As Integer = 5
    Public Const CM_O2_ENRH As Integer = 6
    Public Const CM_4GAS As Integer = 7
    Public Const CM_SPARGE As Integer = 8
    Public Const CM_NOA As Integer = 9
    Public Const CM_COA As Integer = 10
    Public Const CM_ON As Integer = 11
    Public Const CM_LVL2_DRY As Integer = 12
    Public Const CM_LVL3_WET As Integer = 13
    Public Const CM_NH3OA As Integer = 14
    Public Const CM_MIX As Integer = 15
    Public Const CM_O2N2 As Integer = 16            'QUAVOVEX only

'Password Levels
    Public Const PL_ADMIN As Integer = 0
    Public Const PL_SUPV As Integer = 10
    Public Const PL_OPER As Integer = 20
    Public Const PL_NONE As Integer = 100

    ''' <summary>
    ''' Flag values for the Windows PlaySound call. Combine them with Or, e.g. SND_FILENAME Or
    ''' SND_ASYNC = &amp;H20001.
    ''' </summary>
    Public Const SND_SYNC As Integer = 0
    Public Const SND_ASYNC As Integer = 1
    Public Const SND_FILENAME As Integer = &H20000
    Public Const SND_RESOURCE As Integer = &H40004
    Public Const SND_LOOP As Integer = 8

    Public MainForm As frmMain
    Public objControlBus As clsB310ControlBus
    Public gLastLogDate As Date
    Public gobjLogger As clsDataLogger
    Public gobjPHLogger As clsOptopHLogger
    Public EvLogger As clsQUAVOVEXEventLogger
    Public bNewCfgUnit As Integer = 255 'Flag set to 255 if not changing any units
    ''' <summary>
    ''' One entry per unit, indexes 0 to 3.
    ''' </summary>
    Public UnitIni(3) As TypUnit
    Public UserLpCount As Integer

    Public CurrentForm As Form

    ''' <summary>
    ''' Sizes are in pixels, not points. These Font objects are shared by every form, so a form must
    ''' not Dispose them.
    ''' </summary>
    Public sItlFont As New Font("Arial", 14, FontStyle.Italic, GraphicsUnit.Pixel)
    Public sUdlFont As New Font("Arial", 16, FontStyle.Bold Or FontStyle.Underline, GraphicsUnit.Pixel)
    Public sFont As New Font("Arial", 14, FontStyle.Bold, GraphicsUnit.Pixel)
    Public stbFont As New Font("Arial", 12, FontStyle.Bold, GraphicsUnit.Pixel)
    Public s16Font As New Font("Arial", 16, FontStyle.Bold, GraphicsUnit.Pixel)
    Public s20Font As New Font("Arial", 20, FontStyle.Bold, GraphicsUnit.Pixel)
    Public sNumInFont As New Font("Arial", 24, FontStyle.Bold, GraphicsUnit.Pixel)
    Public sNumInUdlFont As New Font("Arial", 24, FontStyle.Underline Or FontStyle.Bold, GraphicsUnit.Pixel)


    Public Structure TypUnit
        Dim ControlMode As String
        Dim RecipeFile As String
        Dim UnitName As String
        Dim UnitType As Integer
        Dim AuxpHMode As Integer
        Dim VesselSize As Integer
        Dim GasMixMode As Integer
        Dim AFSAddress As Integer
        Dim ModbusAddress As Integer
        Dim NumTMFCs As Integer
        Dim TMFCRange As Single        'Nominal TMFC Range
        Dim AuxPhModule As Integer     'what module we are using to control pH
        Dim LastLoopNumber As Integer  'last loop number for online loop creation
        Dim MixFlow As Single          'gas flow used in mix mode(sldm)
        Dim OvlyMix As Integer         'which gases to overlay in mix mode
        Dim OvlyTMFC As Integer        '     ""     ""  (sldm) mix mode
        ''' <summary>
        ''' Array fields start as Nothing and must be ReDim'd before use. Copying a TypUnit copies
        ''' the array references, so both copies share the same arrays.
        ''' </summary>
        Dim TMFCOffset() As Integer    'offset for all TMFCs
        Dim TMFCZeroStd() As Single    'Actual Tmfc zero standard data (DB24 & 25)
        Dim TMFCCalGain() As String    'B310 or QUAVOVEX cal gain for rs35 1-5
        Dim GasMixCycleTime As Integer 'time in seconds to get proper O2 in MIX mode
        Dim GasMixOffTime As Integer   'time in seconds to flow off (default off)
        Dim SSpHPort As Integer        'SCADA spH port on opto22 rack1 for controller 1
        Dim SSDOPort As Integer        'SCADA DO port on opto22 rack2 for controller 1
        Dim OITLocked As Integer       'is OIT (operator interface terminal) locked or not
        Dim CfgFileRev As String       'configuration file revision
        Dim ExhaustHtrOn As Integer    'Whether exhaust heater output is on or not

        Dim DOAgitCascLin As Single    'DO To agit cascade linearization
        Dim MixMinFlow As Single       'minimum flow required for gas mix control(sldm)
        Dim ScaleOption As Integer      'Full scale or 20% offset
        Dim TMFCType As String             'MFC control method
    End Structure

    Public Structure structAlarm
        Dim Lp As Integer
        Dim Active As Integer
        Dim ABSHigh As Double
        Dim ABSLow As Double
        Dim ABSEnable As Integer
        Dim ABSAudible As Integer
        Dim DEVHigh As Double
        Dim DEVLow As Double
        Dim DEVEnable As Integer
        Dim DEVAudible As Integer
    End Structure

    ''' <summary>
    ''' 6 x 21 entries (0 to 5, 0 to 20). These bounds differ from the 4 x 32 loop arrays.
    ''' </summary>
    Public aryAlarms(5, 20) As structAlarm

    ''' <summary>
    ''' Empty until SetMainDirectory sets it to READDRIVE &amp; "DORVONIA\", with the trailing backslash.
    ''' </summary>
    Public gsMainDir As String = ""

    Public iNumberButtons As Integer = 8

    ''' <summary>
    ''' No trailing backslash here, unlike gsMainDir.
    ''' </summary>
    Public sCurrentDirectory As String = READDRIVE & "DORVONIA"
    Public UnitNumber As Integer = 0
    Public LoopNumber As Integer = 0

    Public giFormUp As Integer = 255

    Public clrTitleBack As Color = Color.LightBlue
    Public clrTitleFore As Color = Color.Black
    Public clrButtonDefaultBack As Color = Color.LightBlue
    Public clrButtonDefaultFore As Color = Color.Black
    Public clrButtonSelectBack As Color = Color.DarkBlue
    Public clrButtonSelectFore As Color = Color.White
    Public clrTextDefaultBack As Color = Color.White
    Public clrTextDefaultFore As Color = Color.Black
    Public clrFormBack As Color = Color.LightGray
    Public clrcmdOffBack As Color = Color.Red
    Public clrcmdOffFore As Color = Color.Black
    Public clrcmdAutoBack As Color = Color.DarkGreen
    Public clrcmdAutoFore As Color = Color.Black
    Public clrcmdManualBack As Color = Color.LightGreen
    Public clrcmdManualFore As Color = Color.Black
    Public clrLabelFore As Color = Color.Green
    Public clrInnerButtonBack As Color = Color.MediumBlue
    Public clrInnerButtonFore As Color = Color.White
    Public clrInnerButtonSelBack As Color = Color.LimeGreen
    Public clrInnerButtonSelFore As Color = Color.White
    Public gLoopFormat(3, 31) As Integer

    Public bHasHdw As Boolean = False 'Used to allow access to config screens

    ''' <summary>
    ''' These four arrays are parallel and share the (controller, loop) index.
    ''' </summary>
    Public gAlmActive(3, 31) As AlarmStatus 'for holding current Alarm state
    Public gAlmShut(3, 31) As String 'stores which alarm shut the loop down
    Public gAlmResumeMode(3, 31) As Integer  'Stores the resume mode at time of alarm
    Public gIsShutDown(3, 31) As Boolean 'Tracks if the alarm pertains to a shutdown

    ''' <summary>
    ''' 4 x 32 x 32 = 4096 entries.
    ''' </summary>
    Public gShutMask(3, 31, 31) As Boolean 'Masks the resume of a loop due to other loops reenabling
    ''' <summary>
    ''' Loop kinds named by other builds of this program that this build never configures
    ''' (BuildCfgInfo and the loop types of clsB310Loop.LpType have no such loops). Their values
    ''' lie outside LpType, so a test of a loop against one of them never holds.
    ''' </summary>
    Public Enum LpTypes
        lpPID = 100
        lpCascadePID
        lpPIDLoop
        lpMAN
        lpAOUT
        lpAccessory1
        lpInoculation
        lpAirflow
        lpCondenser
        Humidity
        CO
        Agas
        O2
        lptSampleTo
        lptSampleFrom
        lpPSIP5
        lpSTK1_5
        lpCOUNTER
        lpOVERFLOW
        SuperZero
        N2CAL
        CapLoop
        NonPrim
        PressLoop
        DigitalData
        PFCloop
        ZERO_BLEED
        PERFUSION
        FILTRATION
        FERMENTATION
        Linearity
        FlowCascade
        OxygenCascade
        LT_AGITREGWEIGHT
        LT_PHREGWEIGHT
        LT_TEMPREGWEIGHT
        PWM_TC_TEMPERATURE
        Main_Heater
        Skin_Heater
        Probe_Gas
    End Enum

    ''' <summary>
    ''' Input kinds of other builds; outside clsB310Loop.InType, so they never match.
    ''' </summary>
    Public Enum InTypes
        ChkEthLowAlm = 100
        ChkEthMoist
        FlowCascInput
    End Enum

    ''' <summary>
    ''' Output kinds of other builds; outside clsB310Loop.OutType, so they never match.
    ''' </summary>
    Public Enum OutTypes
        VALVE = 100
        VFD
        PROPVALVE
    End Enum

    ''' <summary>
    ''' Gas mix modes as stored in GasMixMode (CONTROL file key and UnitIni/controller field).
    ''' </summary>
    Public Enum MIX_MODE
        AIR_MODE = 1
        O2_MODE = 3
        N2_MODE = 4
        CO2_MODE = 5
        N2GAS = 5
    End Enum

    ''' <summary>
    ''' Gas mix choices of the setup page beside the numbered ones (0, 1, 3, 4, 5).
    ''' </summary>
    Public Enum eGasMix
        GasCO2 = 6
        GasNH3 = 7
    End Enum

    ''' <summary>
    ''' Number pad change items beside the numbered ones (see frmInNumber.SetChangeItem).
    ''' </summary>
    Public Enum ChgItem
        CascLinBoost = 72
        CascLinCutoff = 73
        FermLinearity = 74
    End Enum

    ''' <summary>
    ''' Screen numbers of frmMain.ChangeScreen: the status (summary) screen is 0.
    ''' </summary>
    Public Enum CurScreen
        Status = 0
    End Enum

    ''' <summary>
    ''' State of an alarm in AlarmStatus (TestAlarm sets 16 when an alarm is raised).
    ''' </summary>
    Public Enum AlarmCodes
        ALARM = 16
    End Enum

    ''' <summary>
    ''' Default gain sets of GetDefGain, given as the loop types that use them; the three sets
    ''' that no loop type of this build has lie outside clsB310Loop.LpType.
    ''' </summary>
    Public Enum LoopTypeValues
        ltT1 = 0        'temperature (LT_TEMP)
        ltRPM = 1       'agitation (LT_AGIT)
        ltPh = 3        'pH (LT_PH), which takes the ltTCarp set
        ltTheta = 4     'DO (LT_DO)
        ltTCarp = 100
        ltTEthanol = 101
        ltTipSpeed = 102
    End Enum
End Module
End Namespace
