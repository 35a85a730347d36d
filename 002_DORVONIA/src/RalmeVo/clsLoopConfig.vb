Option Explicit On

Namespace RalmeVo
''' <summary>
''' The settings of one loop as BuildCfgInfo lays them out before writing CONTROL&lt;n&gt;.CFG, and
''' as the setup page keeps user loops across a rebuild. LpCfgString gives the loop's section body.
''' </summary>
Public Class clsLoopConfig
    ''' <summary>
    ''' LpCfgString never writes this number, so the section body it returns does not identify its
    ''' own loop.
    ''' </summary>
    Public Property LoopNumber As Integer
    ''' <summary>
    ''' Set only by the constructor. A Nothing name is written as "Loopname=" with an empty value,
    ''' because &amp; treats Nothing as an empty string.
    ''' </summary>
    Public Property LpName As String
    Public Property Units As String = ""
    Public Property DispNum As Integer
    ''' <summary>
    ''' InitializeTrendSettings reads pens only from sections whose Active text is exactly "1", so
    ''' the default 0 keeps the loop off every trend pen.
    ''' </summary>
    Public Property Active As Integer = 0
    Public Property DecimalPlaces As Integer = 1
    Public Property ControlMode As Integer = 0
    ''' <summary>
    ''' LoopType and CascadeFrom default to -1, while the module and device numbers default to 255.
    ''' </summary>
    Public Property LoopType As Integer = -1
    Public Property InputModule As Integer = 255
    Public Property InputDevice As Integer = 255
    Public Property InputType As Integer = 0
    Public Property InputOffset As Integer = 0
    Public Property OutputAction As Integer = 0
    Public Property OutputModuleA As Integer = 255
    Public Property OutputADevice As Integer = 255
    Public Property OutputTypeA As Integer = 0
    Public Property OutputModuleB As Integer = 255
    Public Property OutputBDevice As Integer = 255
    Public Property OutputTypeB As Integer = 0
    ''' <summary>
    ''' This and the other Single and Double values go through CStr, which uses the current culture,
    ''' so on a comma-decimal system 0.5 is written as "0,5".
    ''' </summary>
    Public Property OutputMult As Single = 100
    Public Property AuxOutputModule As Integer = 255
    Public Property AuxOutputDevice As Integer = 255
    Public Property AuxOutType As Integer = 0
    Public Property Primary1 As Integer = 0
    Public Property CalSpanGain As Single = 1
    Public Property ZeroStandard As Single = 0
    Public Property CalFlowRate As Double = 0
    Public Property TotalFlowRate As Double = 0
    Public Property FilterBand As Single = 0
    Public Property FilterGain As Single = 0
    Public Property PGain As Single = 0
    Public Property IGain As Single = 0
    Public Property DGain As Single = 0
    Public Property Deadband As Single = 0
    Public Property NormConst As Single = 0
    Public Property Sensitivity As Single = 0
    Public Property OnModeScale As Single = 0
    Public Property AgitBoostStart As Single = 0
    Public Property AgitBoostInc As Single = 0
    Public Property PumpMode As Integer = 0
    Public Property PumpAsgn As Integer = 0
    Public Property PWMPeriod As Integer = 0
    Public Property mAmp0To20 As Integer = 0
    Public Property EnableCalibration As Integer = 0
    Public Property Setpoint As Single = 0
    Public Property SetpointLowLimit As Single = 0
    Public Property SetpointHighLimit As Single = 100
    Public Property DisplayLowLimit As Double = 0
    Public Property DisplayHighLimit As Double = 100
    ''' <summary>
    ''' The 0 to 100 defaults match the scale that InitializeTrendSettings gives a pen with no
    ''' stored values.
    ''' </summary>
    Public Property TrendLow As Double = 0
    Public Property TrendHigh As Double = 100
    ''' <summary>
    ''' InitializeTrendSettings applies TrendColor only when it is above 0, so the default 0 leaves
    ''' the pen's colour from mcPenColors.
    ''' </summary>
    Public Property TrendColor As Integer = 0
    Public Property ABSHigh As Double = 0
    Public Property ABSLow As Double = 0
    Public Property ABSEnable As Integer = 0
    Public Property ABSAudible As Integer = 0
    Public Property DEVHigh As Double = 0
    Public Property DEVLow As Double = 0
    Public Property DEVEnable As Integer = 0
    Public Property DEVAudible As Integer = 0
    Public Property CascadeFrom As Integer = -1
    Public Property CascadeGain As Single = 1
    Public Property CascadeOffset As Single = 0
    Public Property CascadeLowLimit As Single = 0
    Public Property CascadeHighLimit As Single = 100
    Public Property CascadeLinear As Integer = 0
    Public Property CascadeEnable As Integer = 0
    Public Property SerialConfigFile As String = ""
    ''' <summary>
    ''' "255" is the text that BuildShutDnMask and AlmShutDown treat as no list. Otherwise the value
    ''' is numbers each followed by "|", for example "3|7|"; a final number without "|" is ignored.
    ''' </summary>
    Public Property ShutDown As String = "255"

    ''' <summary>
    ''' The constructor sets only the name, so every other property keeps its default until the
    ''' caller assigns it.
    ''' </summary>
    Public Sub New(ByVal Name As String)
        LpName = Name
    End Sub

    ''' <summary>
    ''' The Key=Value lines of the loop's [nn] section, each ending in CRLF. SaveDBValue finds a key
    ''' as the first case-insensitive substring in the section, so a key that is part of a longer
    ''' one (Setpoint in SetpointLowLimit, Active, Units) comes before it.
    ''' </summary>
    Public Function LpCfgString() As String
        Dim s As New System.Text.StringBuilder
        ' Each value goes through CStr as an Object, and every line ends with CRLF, including the
        ' last. For example, Add("Active", 1) appends "Active=1" followed by CRLF.
        Dim Add = Sub(sKey As String, oValue As Object) s.Append(sKey & "=" & CStr(oValue) & vbCrLf)
        Add("Loopname", LpName)
        Add("Units", Units)
        Add("Dispnum", DispNum)
        Add("Active", Active)
        Add("DecimalPlaces", DecimalPlaces)
        Add("ControlMode", ControlMode)
        Add("LoopType", LoopType)
        Add("InputModule", InputModule)
        Add("InputDevice", InputDevice)
        Add("InputType", InputType)
        Add("InputOffset", InputOffset)
        Add("OutputAction", OutputAction)
        Add("OutputModuleA", OutputModuleA)
        Add("OutputADevice", OutputADevice)
        Add("OutputTypeA", OutputTypeA)
        Add("OutputModuleB", OutputModuleB)
        Add("OutputBDevice", OutputBDevice)
        Add("OutputTypeB", OutputTypeB)
        Add("OutputMult", OutputMult)
        Add("AuxOutputModule", AuxOutputModule)
        Add("AuxOutputDevice", AuxOutputDevice)
        Add("AuxOutType", AuxOutType)
        ' AuxOutAction and GasMixPeriod have no property and are always written as 0.
        Add("AuxOutAction", 0)
        Add("Primary1", Primary1)
        Add("CalSpanGain", CalSpanGain)
        Add("ZeroStandard", ZeroStandard)
        Add("CalFlowRate", CalFlowRate)
        Add("TotalFlowRate", TotalFlowRate)
        Add("FilterBand", FilterBand)
        Add("FilterGain", FilterGain)
        Add("PGain", PGain)
        Add("IGain", IGain)
        Add("DGain", DGain)
        Add("Deadband", Deadband)
        Add("NormConst", NormConst)
        Add("Sensitivity", Sensitivity)
        Add("OnModeScale", OnModeScale)
        Add("AgitBoostStart", AgitBoostStart)
        Add("AgitBoostInc", AgitBoostInc)
        Add("PumpMode", PumpMode)
        Add("PumpAsgn", PumpAsgn)
        Add("PWMPeriod", PWMPeriod)
        Add("GasMixPeriod", 0)
        Add("mAmp0To20", mAmp0To20)
        Add("EnableCalibration", EnableCalibration)
        Add("Setpoint", Setpoint)
        Add("SetpointLowLimit", SetpointLowLimit)
        Add("SetpointHighLimit", SetpointHighLimit)
        Add("DisplayLowLimit", DisplayLowLimit)
        Add("DisplayHighLimit", DisplayHighLimit)
        ' TrendPosition is always written as 255, whatever the loop had before. A rebuilt section
        ' therefore puts the loop on no pen, and InitializeTrendSettings skips it because 255 is
        ' outside 0 to 7. ChangeTrendSettings stores a real position later.
        Add("TrendPosition", 255)
        Add("TrendColor", TrendColor)
        Add("TrendHigh", TrendHigh)
        Add("TrendLow", TrendLow)
        ' The sample rate is always written as 5, the same rate InitializeTrendSettings gives a
        ' default pen.
        Add("TrendSampleRate", 5)
        Add("ABSHigh", ABSHigh)
        Add("ABSLow", ABSLow)
        Add("ABSEnable", ABSEnable)
        Add("ABSAudible", ABSAudible)
        Add("DEVHigh", DEVHigh)
        Add("DEVLow", DEVLow)
        Add("DEVEnable", DEVEnable)
        Add("DEVAudible", DEVAudible)
        Add("CascadeFrom", CascadeFrom)
        Add("CascadeGain", CascadeGain)
        Add("CascadeOffset", CascadeOffset)
        Add("CascadeLowLimit", CascadeLowLimit)
        Add("CascadeHighLimit", CascadeHighLimit)
        Add("CascadeLinear", CascadeLinear)
        Add("CascadeEnable", CascadeEnable)
        Add("SerialConfigFile", SerialConfigFile)
        ' ShutDown is written last, so no other key in the section contains it.
        Add("ShutDown", ShutDown)
        ' Only the Key=Value lines are returned; the [nn] header that InitializeTrendSettings
        ' searches for is not part of this text.
        Return s.ToString()
    End Function
End Class
End Namespace
