' Builds a unit's controller configuration and pushes it out. A [CONTROLLER] header comes from
' UnitIni, then 32 loop slots are filled in a fixed order. The optional loops depend on which
' hardware modules objController reports active, the TMFC count, the control and gas-mix modes,
' the VolLoop flag and the user-defined loop list. Tuning and calibration are carried over from
' the previous configuration (GoLoops) and the calibration store where the code allows, with
' defaults on a clean start. Cascade links between the DO, pH, agitation and gas-flow loops are
' then wired by slot number. Finally the text is saved as CONTROL<unit>.CFG, backups are copied,
' and the unit and every slot are sent to the DLL.
Imports CGDispCTRL.CGDispCtl
Imports CGDispCTRL.CGDispCtl.clsAlarm
Imports B310CTRL
Imports B310CTRL.clsB310Loop
Imports System.io
Imports System.Management
Imports System.IntPtr

Namespace RalmeVo
Partial Module Module1

    '--------------------------------------------------------------------------------
    ' BuildCfgInfo
    ' Description: Create Unit ini file and associated loop config
    ' Argument - Unit - Unit number
    Public Sub BuildCfgInfo(ByVal Unit As Integer, ByVal VolLoop As Boolean)
        ' Holds the 32 loop slots, indices 0 to 31, that become sections [00] to [31] of the
        ' written file. Loops are placed in a fixed order and LpNum is the next free slot, so a
        ' loop's index depends on which earlier optional loops were added. For example, with
        ' module 1 active, DO lands in slot 5, pH-Std in 6 and pH-Opt in 7. Without module 1,
        ' pH-Opt would land in slot 5.
        Dim LoopConfig(31) As clsLoopConfig
        ' Slot of the DO loop, or -1 when no DO loop was built. It is written later as CascadeFrom
        ' for the GasFlo, agitation, air, O2 and N2 cascades, so those cascades carry -1 as their
        ' source when the DO loop is absent.
        Dim OptDOPumpDev As Integer
        Dim NoTMFC As Boolean
        Dim FileContentString As String
        Dim GasMixLoop As Integer
        ' Slots of the individual gas-flow loops, each left at -1 unless that loop is built. The
        ' disable and cascade sections test each one for the range 0 to 31 before indexing
        ' LoopConfig with it.
        Dim CO2FloLpNum As Integer
        Dim AirFloLpNum As Integer
        Dim N2FloLpNum As Integer
        Dim O2FloLpNum As Integer
        Dim MaxFlow As Single
        Dim MinFlow As Single
        Dim LpNum As Integer
        Dim pHOptLoopNum As Integer
        ' Slot of the primary pH loop. It is set by the standard pH loop and then moved to the
        ' optical pH loop if module 8 is active, and it becomes the cascade source of the CO2 flow
        ' loop.
        Dim GasCO2Dev As Integer
        ' Receives slot 0, the agitation loop's index, which the fermentation cascade section
        ' later writes to.
        Dim GasMixLpNum As Integer
        ' Slot of the single GasFlo loop, recorded only when exactly one TMFC exists. The one-TMFC
        ' cascade section indexes LoopConfig with it under the same condition, so it is set
        ' whenever that section runs.
        Dim GasAirLoopNum As Integer
        Dim MfcCount As Integer
        Dim SSDO As clsB310HdwModule
        Dim dbStr1, dbStr2, dbStr3 As String
        Dim tn As String
        Dim UserLoopIdx As Integer   ' Index for looping through user-defined loops

        ' Every slot reference starts at -1 so that a loop that is never built can be recognised
        ' by a negative value in the guarded cascade code below.
        GasMixLpNum = -1
        OptDOPumpDev = -1
        GasCO2Dev = -1
        pHOptLoopNum = -1
        GasAirLoopNum = -1
        AirFloLpNum = -1
        CO2FloLpNum = -1
        N2FloLpNum = -1
        O2FloLpNum = -1
        GasMixLoop = -1

        ' The header is built as one string of key=value lines joined with vbCrLf. Each value goes
        ' through Visual Basic's implicit string conversion, so numeric values are formatted by
        ' the current culture.
        FileContentString = "[CONTROLLER]" & vbCrLf
        FileContentString = FileContentString & "Revision=" & UnitIni(Unit).CfgFileRev & vbCrLf
        FileContentString = FileContentString & "UnitType=" & UnitIni(Unit).UnitType & vbCrLf
        FileContentString = FileContentString & "UnitName=" & UnitIni(Unit).UnitName & vbCrLf
        FileContentString = FileContentString & "VesselSize=" & UnitIni(Unit).VesselSize & vbCrLf
        FileContentString = FileContentString & "ControlMode=" & UnitIni(Unit).ControlMode & vbCrLf
        FileContentString = FileContentString & "GasMixMode=" & UnitIni(Unit).GasMixMode & vbCrLf
        FileContentString = FileContentString & "AuxpHMode=" & UnitIni(Unit).AuxpHMode & vbCrLf
        FileContentString = FileContentString & "RecipeFile=" & UnitIni(Unit).RecipeFile & vbCrLf
        FileContentString = FileContentString & "AFSAddress=" & UnitIni(Unit).AFSAddress & vbCrLf
        FileContentString = FileContentString & "ModbusAddress=" & UnitIni(Unit).ModbusAddress & vbCrLf

        ' The mix-flow ceiling is the TMFC range capped at 7.5, and the minimum is 0.2 % of the
        ' uncapped range. A range of 20 gives MixFlow 7.5 and MixMinFlow 0.04; a range of 5 gives
        ' 5 and 0.01. Both results are also stored back into UnitIni(Unit) before they are written
        ' to the header.
        MaxFlow = UnitIni(Unit).TMFCRange
        If MaxFlow > 7.5 Then MaxFlow = 7.5
        UnitIni(Unit).MixFlow = MaxFlow
        MinFlow = 0.002 * UnitIni(Unit).TMFCRange
        UnitIni(Unit).MixMinFlow = MinFlow
        FileContentString = FileContentString & "MixFlow=" & MaxFlow & vbCrLf
        FileContentString = FileContentString & "MixMinFlow=" & MinFlow & vbCrLf

        FileContentString = FileContentString & "OverlayMix=" & UnitIni(Unit).OvlyMix & vbCrLf
        FileContentString = FileContentString & "OverlayTMFC=" & UnitIni(Unit).OvlyTMFC & vbCrLf
        FileContentString = FileContentString & "GasMixCycleTime=" & UnitIni(Unit).GasMixCycleTime & vbCrLf
        FileContentString = FileContentString & "GasMixOffTime=" & UnitIni(Unit).GasMixOffTime & vbCrLf
        ' Writes Offset, ZeroStd and CalGain for TMFC indices 0 to 4. Index 0 is labelled Ovl,
        ' giving keys TMFCOvlOffset and so on, followed by TMFC1Offset through TMFC4Offset. The
        ' same arrays feed the flow loops below: index 0 for OvlFlo, 1 to 3 for the other TMFC
        ' loops.
        For MfcCount = 0 To 4
            If MfcCount = 0 Then
                tn = "Ovl"
            Else
                tn = CStr(MfcCount)
            End If
            FileContentString = FileContentString & "TMFC" & tn & "Offset=" & UnitIni(Unit).TMFCOffset(MfcCount) & vbCrLf
            FileContentString = FileContentString & "TMFC" & tn & "ZeroStd=" & UnitIni(Unit).TMFCZeroStd(MfcCount) & vbCrLf
            FileContentString = FileContentString & "TMFC" & tn & "CalGain=" & UnitIni(Unit).TMFCCalGain(MfcCount) & vbCrLf
        Next MfcCount
        FileContentString = FileContentString & "SSpHPort=" & UnitIni(Unit).TMFCRange & vbCrLf
        FileContentString = FileContentString & "SSDOPort=" & UnitIni(Unit).SSDOPort & vbCrLf
        FileContentString = FileContentString & "OITLocked=" & UnitIni(Unit).OITLocked & vbCrLf
        FileContentString = FileContentString & "ExhaustHtrOn=" & UnitIni(Unit).ExhaustHtrOn & vbCrLf
        FileContentString = FileContentString & "ScaleOption=" & UnitIni(Unit).ScaleOption & vbCrLf
        FileContentString = FileContentString & "DOAgitCascLinearity=" & UnitIni(Unit).DOAgitCascLin & vbCrLf

        ' Every slot is first filled with a fresh "None" loop numbered by its index. Unused slots
        ' therefore still produce a complete section when the file is written and when each slot
        ' is sent to the DLL, and loops that set only some fields keep the constructor values for
        ' the rest.
        For LpNum = 0 To 31
            LoopConfig(LpNum) = New clsLoopConfig("None")
            LoopConfig(LpNum).LoopNumber = LpNum
        Next

        LpNum = 0

        If UnitIni(Unit).ControlMode = "Cell Culture" Then
            NoTMFC = True
        Else
            NoTMFC = False
        End If
        ' Add Agit Loop
        GasMixLpNum = LpNum
        ' The agitation loop occupies slot 0 in every build, since LpNum is 0 here. Hardware
        ' wiring and limits are fixed values. Normalisation, low setpoint limit, PWM period,
        ' boost, current range, sensitivity and alarm settings are carried over from GoLoops slot
        ' 0 of the unit's previous configuration.
        With LoopConfig(LpNum)
            .LpName = "Agit"
            .Units = "RPM"
            .DispNum = LpNum + 1
            .Active = 1
            .CalSpanGain = 0.024
            .FilterBand = 15
            .FilterGain = 0.1
            .InputOffset = 0
            .ZeroStandard = 0
            .DecimalPlaces = 0
            .ControlMode = 0    ' Manual
            .InputModule = 0     ' B310 module 0
            .InputDevice = 1
            .InputType = 2      ' Agit Input
            .LoopType = 1   ' Agit Loop
            .OutputAction = 0    ' Direct
            .OutputModuleA = 0   ' B310 module 0
            .OutputADevice = 0
            .Primary1 = 1
            .AuxOutputModule = 0
            .AuxOutputDevice = 5
            .AuxOutType = 2    ' On/Off output
            .OutputMult = 100
            .OutputTypeA = 1 ' 200 hz PWM
            .ABSHigh = 200 ' alarm above setpoint high limit
            .Setpoint = 25
            .DisplayLowLimit = 0
            .DisplayHighLimit = 200
            .TrendLow = 0
            .TrendHigh = 200
            .PGain = 0.01
            .IGain = 6
            .NormConst = GoLoops(Unit, LpNum).NormConst
            .SetpointLowLimit = GoLoops(Unit, LpNum).SPLowLimit
            .SetpointHighLimit = 200
            .PWMPeriod = GoLoops(Unit, LpNum).PWMPeriod
            .AgitBoostStart = GoLoops(Unit, LpNum).AgitBoostStart
            .AgitBoostInc = GoLoops(Unit, LpNum).AgitBoostInc
            .mAmp0To20 = GoLoops(Unit, LpNum).mAmp0To20
            .Sensitivity = GoLoops(Unit, LpNum).Sensitivity
            .CascadeLowLimit = 25
            .CascadeHighLimit = 200
            .DGain = 0
            .ABSAudible = GoLoops(Unit, LpNum).ABSAudible
            .ABSEnable = GoLoops(Unit, LpNum).ABSEnable
            .ABSLow = GoLoops(Unit, LpNum).ABSLowLimit
            .DEVAudible = GoLoops(Unit, LpNum).DEVAudible
            .DEVEnable = GoLoops(Unit, LpNum).DEVEnable
            .DEVHigh = GoLoops(Unit, LpNum).DEVHighLimit
            .DEVLow = GoLoops(Unit, LpNum).DEVLowLimit
            ' Any nonzero VesselSize lowers the 200 RPM ceiling to 150 for the cascade, alarm,
            ' setpoint and display high limits, while TrendHigh stays at 200. Because
            ' SetpointHighLimit was set to 200 just above, the inner test caps it on every such
            ' build.
            If UnitIni(Unit).VesselSize > 0 Then
                .CascadeHighLimit = 150
                .ABSHigh = 150 ' alarm above setpoint high limit
                If .SetpointHighLimit > 150 Then
                    .SetpointHighLimit = 150
                End If
                .DisplayHighLimit = 150
            End If
        End With
        ' Each loop block ends by advancing LpNum. Without this step the next block would
        ' overwrite the slot just filled and every later recorded slot number would be off by one.
        LpNum = LpNum + 1

        ' Add Temperature Loop
        With LoopConfig(LpNum)
            ' Temperature is slot 1 in every build. Calibration, setpoint, limits, PID tuning,
            ' deadband and alarms come from GoLoops slot 1, while display and trend ranges are
            ' fixed at 0 to 80 DegC and both outputs use PWM with period 10000.
            .LpName = "Temp"
            .Units = "DegC"
            .DispNum = LpNum + 1
            .Active = 1
            .DecimalPlaces = 1 ' one decimal place
            .ControlMode = 0    ' Manual
            .CalSpanGain = GoLoops(Unit, LpNum).CalSpanGain
            .InputOffset = GoLoops(Unit, LpNum).InputOffset
            .ZeroStandard = GoLoops(Unit, LpNum).ZeroStandard
            .InputModule = 0     ' B310 module 0
            .InputDevice = 0    ' B310 input 0
            .InputType = 1      ' Temp Input
            .LoopType = 0   ' Normal Loop
            .OutputAction = 0    ' Direct
            .OutputModuleA = 0   ' B310 module 0
            .OutputADevice = 2 ' Heat
            .OutputModuleB = -1
            .OutputBDevice = -1 ' Cool
            .OutputMult = 100
            .OutputTypeA = 2 ' PWM
            .OutputTypeB = 2 ' PWM
            .PWMPeriod = 10000
            .NormConst = 100
            .SetpointLowLimit = GoLoops(Unit, LpNum).SPLowLimit
            .SetpointHighLimit = GoLoops(Unit, LpNum).SPHighLimit
            .Setpoint = GoLoops(Unit, LpNum).SetPoint
            .DisplayLowLimit = 0
            .DisplayHighLimit = 80
            .TrendLow = 0
            .TrendHigh = 80
            .PGain = GoLoops(Unit, LpNum).PGain
            .IGain = GoLoops(Unit, LpNum).IGain
            .DGain = GoLoops(Unit, LpNum).DGain
            .Sensitivity = GoLoops(Unit, LpNum).Sensitivity
            .Deadband = GoLoops(Unit, LpNum).DeadBand
            .AgitBoostStart = GoLoops(Unit, LpNum).AgitBoostStart
            .OnModeScale = GoLoops(Unit, LpNum).OnModeScale
            .ABSAudible = GoLoops(Unit, LpNum).ABSAudible
            .ABSEnable = GoLoops(Unit, LpNum).ABSEnable
            .ABSHigh = GoLoops(Unit, LpNum).ABSHighLimit
            .ABSLow = GoLoops(Unit, LpNum).ABSLowLimit
            .DEVAudible = GoLoops(Unit, LpNum).DEVAudible
            .DEVEnable = GoLoops(Unit, LpNum).DEVEnable
            .DEVHigh = GoLoops(Unit, LpNum).DEVHighLimit
            .DEVLow = GoLoops(Unit, LpNum).DEVLowLimit
        End With
        LpNum = LpNum + 1

        ' Add Pump1 Loop
        With LoopConfig(LpNum)
            ' The three pump loops fill slots 2, 3 and 4. Their flow rates are read from GoLoops
            ' with literal indices 2, 3 and 4, which equal LpNum here because every earlier loop
            ' is unconditional. Each drives its own output device (6, 7, 8) as PWM, with a 0 to
            ' 100 % setpoint that starts at 0.
            .LpName = "Pump1"
            .Units = "%"
            .DispNum = LpNum + 1
            .Active = 1
            .DecimalPlaces = 1
            .ControlMode = 0    ' Manual
            .CalFlowRate = GoLoops(Unit, 2).PumpCalFlowRate
            .TotalFlowRate = GoLoops(Unit, 2).PumpTotalFlowRate
            .LoopType = 2   ' Flow Pump
            .OutputAction = 0    ' Direct
            .OutputModuleA = 0   ' B310 module 0
            .OutputADevice = 6  ' Pump1 device 6
            .OutputMult = 100
            .OutputTypeA = 2 ' PWM
            .PWMPeriod = 10000
            .SetpointLowLimit = 0
            .SetpointHighLimit = 100
            .Setpoint = 0
            .DisplayLowLimit = 0
            .DisplayHighLimit = 100
            .TrendLow = 0
            .TrendHigh = 100
            .ABSAudible = GoLoops(Unit, LpNum).ABSAudible
            .ABSEnable = GoLoops(Unit, LpNum).ABSEnable
            .ABSHigh = GoLoops(Unit, LpNum).ABSHighLimit
            .ABSLow = GoLoops(Unit, LpNum).ABSLowLimit
            .DEVAudible = GoLoops(Unit, LpNum).DEVAudible
            .DEVEnable = GoLoops(Unit, LpNum).DEVEnable
            .DEVHigh = GoLoops(Unit, LpNum).DEVHighLimit
            .DEVLow = GoLoops(Unit, LpNum).DEVLowLimit
        End With
        LpNum = LpNum + 1

        ' Add Pump2 Loop
        With LoopConfig(LpNum)
            ' Same layout as Pump1, taking flow rates from GoLoops slot 3 and driving device 7.
            .LpName = "Pump2"
            .Units = "%"
            .DispNum = LpNum + 1
            .Active = 1
            .DecimalPlaces = 1
            .ControlMode = 0    ' Manual
            .CalFlowRate = GoLoops(Unit, 3).PumpCalFlowRate
            .TotalFlowRate = GoLoops(Unit, 3).PumpTotalFlowRate
            .LoopType = 2   ' Flow Pump
            .OutputAction = 0    ' Direct
            .OutputModuleA = 0   ' B310 module 0
            .OutputADevice = 7  ' Pump2 device 7
            .OutputMult = 100
            .OutputTypeA = 2 ' PWM
            .PWMPeriod = 10000
            .SetpointLowLimit = 0
            .SetpointHighLimit = 100
            .Setpoint = 0
            .DisplayLowLimit = 0
            .DisplayHighLimit = 100
            .TrendLow = 0
            .TrendHigh = 100
            .ABSAudible = GoLoops(Unit, LpNum).ABSAudible
            .ABSEnable = GoLoops(Unit, LpNum).ABSEnable
            .ABSHigh = GoLoops(Unit, LpNum).ABSHighLimit
            .ABSLow = GoLoops(Unit, LpNum).ABSLowLimit
            .DEVAudible = GoLoops(Unit, LpNum).DEVAudible
            .DEVEnable = GoLoops(Unit, LpNum).DEVEnable
            .DEVHigh = GoLoops(Unit, LpNum).DEVHighLimit
            .DEVLow = GoLoops(Unit, LpNum).DEVLowLimit
        End With
        LpNum = LpNum + 1

        ' Add Pump3 Loop
        With LoopConfig(LpNum)
            ' Same layout as Pump1, taking flow rates from GoLoops slot 4 and driving device 8.
            .LpName = "Pump3"
            .Units = "%"
            .DispNum = LpNum + 1
            .Active = 1
            .DecimalPlaces = 1
            .ControlMode = 0    ' Manual
            .CalFlowRate = GoLoops(Unit, 4).PumpCalFlowRate
            .TotalFlowRate = GoLoops(Unit, 4).PumpTotalFlowRate
            .LoopType = 2   ' Flow Pump
            .OutputAction = 0    ' Direct
            .OutputModuleA = 0   ' B310 module 0
            .OutputADevice = 8  ' Pump3 device 8
            .OutputMult = 100
            .OutputTypeA = 2 ' PWM
            .PWMPeriod = 10000
            .SetpointLowLimit = 0
            .SetpointHighLimit = 100
            .Setpoint = 0
            .DisplayLowLimit = 0
            .DisplayHighLimit = 100
            .TrendLow = 0
            .TrendHigh = 100
            .ABSAudible = GoLoops(Unit, LpNum).ABSAudible
            .ABSEnable = GoLoops(Unit, LpNum).ABSEnable
            .ABSHigh = GoLoops(Unit, LpNum).ABSHighLimit
            .ABSLow = GoLoops(Unit, LpNum).ABSLowLimit
            .DEVAudible = GoLoops(Unit, LpNum).DEVAudible
            .DEVEnable = GoLoops(Unit, LpNum).DEVEnable
            .DEVHigh = GoLoops(Unit, LpNum).DEVHighLimit
            .DEVLow = GoLoops(Unit, LpNum).DEVLowLimit
        End With
        LpNum = LpNum + 1

        ' Add DO loop
        SSDO = objController(Unit).HdwModules(1)
        ' The DO loop is added only when hardware module 1 exists and reports Active. Otherwise no
        ' slot is used and OptDOPumpDev stays -1. The standard pH loop below repeats the same
        ' module-1 check.
        If SSDO IsNot Nothing Then
            If SSDO.Active Then
                OptDOPumpDev = LpNum
                With LoopConfig(LpNum)
                    .LpName = "DO"
                    .Units = "%DO"
                    .DispNum = LpNum + 1
                    .Active = 1
                    .DecimalPlaces = 1 '1 decimal
                    .EnableCalibration = 1
                    .Primary1 = 1
                    ' DO calibration is read from the calibration store, not from GoLoops. If any
                    ' of the three items comes back empty, all three are replaced by defaults
                    ' (gain 0.04, offset 880, zero 0) and saved back, so the next build finds them
                    ' stored. Boost start and on-mode scale also fall back to 2.0 and 1.0, but
                    ' those two are not saved.
                    dbStr1 = GetCalibrationItem(Unit, "DO", "CalSpanGain")
                    dbStr2 = GetCalibrationItem(Unit, "DO", "InputOffset")
                    dbStr3 = GetCalibrationItem(Unit, "DO", "ZeroStandard")
                    If (dbStr1 = "") Or (dbStr2 = "") Or (dbStr3 = "") Then
                        .CalSpanGain = 0.04
                        .InputOffset = 880
                        .ZeroStandard = 0
                        .AgitBoostStart = 2.0
                        .OnModeScale = 1.0
                        SaveCalibrationValue(Unit, "DO", "CalSpanGain", .CalSpanGain)
                        SaveCalibrationValue(Unit, "DO", "InputOffset", .InputOffset)
                        SaveCalibrationValue(Unit, "DO", "ZeroStandard", .ZeroStandard)
                    Else
                        ' Stored strings are converted with CSng and CInt, which throw
                        ' InvalidCastException on text that is not numeric. CInt also rounds the
                        ' offset to a whole number.
                        .CalSpanGain = CSng(dbStr1)
                        .InputOffset = CInt(dbStr2)
                        .ZeroStandard = CSng(dbStr3)
                        .AgitBoostStart = GoLoops(Unit, LpNum).AgitBoostStart
                        .OnModeScale = GoLoops(Unit, LpNum).OnModeScale
                    End If
                    .ControlMode = 0
                    .InputModule = 1     ' SSpH module 1
                    .InputDevice = 1    ' DO sensor device 1
                    .InputType = 5     ' Optical DO
                    .LoopType = 4  ' SSDO loop type
                    .OutputAction = 4 ' Ratio
                    .NormConst = 100
                    .SetpointLowLimit = 0
                    .SetpointHighLimit = 100
                    .Setpoint = 0
                    .DisplayLowLimit = 0
                    .DisplayHighLimit = 100
                    .TrendLow = 0
                    .TrendHigh = 100
                    ' Default gains (P 2, I 0.09, no D, no deadband) apply on a clean start or
                    ' when the loop previously in this GoLoops slot was inactive; otherwise the
                    ' previous tuning is kept. Unlike the pH loops, the previous slot is not
                    ' checked by name here.
                    If CleanStartFlag Or Not GoLoops(Unit, LpNum).Active Then
                        .PGain = 2
                        .IGain = 0.09
                        .DGain = 0
                        .Deadband = 0
                    Else
                        .PGain = GoLoops(Unit, LpNum).PGain
                        .IGain = GoLoops(Unit, LpNum).IGain
                        .DGain = GoLoops(Unit, LpNum).DGain
                        .Deadband = GoLoops(Unit, LpNum).DeadBand
                    End If
                    .Sensitivity = GoLoops(Unit, LpNum).Sensitivity
                    .ABSAudible = GoLoops(Unit, LpNum).ABSAudible
                    .ABSEnable = GoLoops(Unit, LpNum).ABSEnable
                    .ABSHigh = GoLoops(Unit, LpNum).ABSHighLimit
                    .ABSLow = GoLoops(Unit, LpNum).ABSLowLimit
                    .DEVAudible = GoLoops(Unit, LpNum).DEVAudible
                    .DEVEnable = GoLoops(Unit, LpNum).DEVEnable
                    .DEVHigh = GoLoops(Unit, LpNum).DEVHighLimit
                    .DEVLow = GoLoops(Unit, LpNum).DEVLowLimit
                End With
                LpNum = LpNum + 1
            End If
        End If

        ' Add pH loop
        SSDO = objController(Unit).HdwModules(1)
        If SSDO IsNot Nothing Then
            If SSDO.Active Then
                ' Marks the standard pH loop as the current pH source for the CO2 cascade. An
                ' optical pH loop added next takes over that role.
                GasCO2Dev = LpNum
                With LoopConfig(LpNum)
                    .LpName = "pH-Std"
                    .Units = "pH"
                    .DispNum = LpNum + 1
                    .Active = 1
                    .DecimalPlaces = 2
                    .Primary1 = 1
                    .EnableCalibration = 1
                    ' Calibration and flow rate are reused only if the previous loop in this slot
                    ' was also named pH-Std. If the slot held any other loop, the defaults apply:
                    ' span -0.00175, offset 5100, zero 7, flow 1.0.
                    If GoLoops(Unit, LpNum).LpName = "pH-Std" Then
                        .CalSpanGain = GoLoops(Unit, LpNum).CalSpanGain
                        .InputOffset = GoLoops(Unit, LpNum).InputOffset
                        .ZeroStandard = GoLoops(Unit, LpNum).ZeroStandard
                        .CalFlowRate = GoLoops(Unit, LpNum).PumpCalFlowRate
                    Else
                        .CalSpanGain = -0.00175
                        .InputOffset = 5100
                        .ZeroStandard = 7
                        .CalFlowRate = 1.0
                    End If
                    .ControlMode = 0
                    .InputModule = 1     ' SSpH module 1
                    .InputDevice = 0  ' pH sensor device 0
                    .InputType = 4 ' standard pH sensor
                    .LoopType = 3  ' SSpH loop type
                    .OutputAction = 4 ' Ratio
                    .NormConst = 14
                    .SetpointLowLimit = 2
                    .SetpointHighLimit = 12
                    .Setpoint = 7
                    .DisplayLowLimit = 2
                    .DisplayHighLimit = 12
                    .TrendLow = 2
                    .TrendHigh = 12
                    ' Same rule as the DO loop. A clean start or an inactive previous loop in this
                    ' slot gives P 20, I 3 and zero deadband; otherwise the previous values are
                    ' kept. DGain is forced to 0 either way.
                    If CleanStartFlag Or Not GoLoops(Unit, LpNum).Active Then
                        .PGain = 20
                        .IGain = 3
                        .Deadband = 0
                    Else
                        .PGain = GoLoops(Unit, LpNum).PGain
                        .IGain = GoLoops(Unit, LpNum).IGain
                        .Deadband = GoLoops(Unit, LpNum).DeadBand
                    End If
                    .DGain = 0
                    .ABSAudible = GoLoops(Unit, LpNum).ABSAudible
                    .ABSEnable = GoLoops(Unit, LpNum).ABSEnable
                    .ABSHigh = GoLoops(Unit, LpNum).ABSHighLimit
                    .ABSLow = GoLoops(Unit, LpNum).ABSLowLimit
                    .DEVAudible = GoLoops(Unit, LpNum).DEVAudible
                    .DEVEnable = GoLoops(Unit, LpNum).DEVEnable
                    .DEVHigh = GoLoops(Unit, LpNum).DEVHighLimit
                    .DEVLow = GoLoops(Unit, LpNum).DEVLowLimit
                End With
                LpNum = LpNum + 1
            End If
        End If

        ' Add optical pH loop
        SSDO = objController(Unit).HdwModules(8)
        If SSDO IsNot Nothing Then
            If SSDO.Active Then
                ' Only one pH loop stays primary. If a standard pH loop was built, its Primary1 is
                ' cleared and GasCO2Dev moves to the optical loop, so the CO2 flow cascade set up
                ' later follows the optical sensor.
                If GasCO2Dev >= 0 Then LoopConfig(GasCO2Dev).Primary1 = 0
                GasCO2Dev = LpNum
                With LoopConfig(LpNum)
                    .LpName = "pH-Opt"
                    .Units = "pH"
                    .DispNum = LpNum + 1
                    .Active = 1
                    .DecimalPlaces = 2
                    .Primary1 = 1
                    .EnableCalibration = 1
                    ' Offset, zero and flow rate are kept only when this slot previously held
                    ' pH-Opt; otherwise 700, 7 and 1.0 apply. The span gain is set to 1 on every
                    ' build.
                    If GoLoops(Unit, LpNum).LpName = "pH-Opt" Then
                        .InputOffset = GoLoops(Unit, LpNum).InputOffset
                        .ZeroStandard = GoLoops(Unit, LpNum).ZeroStandard
                        .CalFlowRate = GoLoops(Unit, LpNum).PumpCalFlowRate
                    Else
                        .InputOffset = 700
                        .ZeroStandard = 7
                        .CalFlowRate = 1.0
                    End If
                    .CalSpanGain = 1
                    ' Six calibration parameters reported by module 8 are placed in the
                    ' Sensitivity, OnModeScale, AgitBoostInc, AgitBoostStart, PumpMode and
                    ' PWMPeriod fields. For this loop those fields therefore hold the module's
                    ' values on each build, not values carried over from GoLoops.
                    .Sensitivity = SSDO.OptopHCalParam3
                    .OnModeScale = SSDO.OptopHCalParam4
                    .AgitBoostInc = SSDO.OptopHCalParam1
                    .AgitBoostStart = SSDO.OptopHCalParam2
                    .PumpMode = SSDO.OptopHCalParam5
                    .PWMPeriod = SSDO.OptopHCalParam6
                    'Update the CalParams stored in the .ini file
                    SaveCalibrationValue(Unit, "pH-Opt", "CalSpanGain", .CalSpanGain)
                    SaveCalibrationValue(Unit, "pH-Opt", "InputOffset", .InputOffset)
                    SaveCalibrationValue(Unit, "pH-Opt", "ZeroStandard", .ZeroStandard)
                    SaveCalibrationValue(Unit, "pH-Opt", "Sensitivity", .Sensitivity)
                    SaveCalibrationValue(Unit, "pH-Opt", "OnModeScale", .OnModeScale)
                    SaveCalibrationValue(Unit, "pH-Opt", "AgitBoostInc", .AgitBoostInc)
                    SaveCalibrationValue(Unit, "pH-Opt", "AgitBoostStart", .AgitBoostStart)
                    ' PumpMode and PWMPeriod are the two module parameters not written to the
                    ' calibration store above. They are taken from module 8 again on every build.
                    .ControlMode = 0
                    .InputModule = 8     ' Optical pH module 8
                    .InputDevice = 0  ' pH sensor device 0
                    .InputType = 9 ' optical pH sensor
                    .LoopType = clsB310Loop.LpType.LT_SSPH  ' Optical pH loop type
                    .OutputAction = 4 ' Ratio
                    .NormConst = 14
                    .SetpointLowLimit = 6
                    .SetpointHighLimit = 8
                    .Setpoint = 7
                    .DisplayLowLimit = 2
                    .DisplayHighLimit = 12
                    .TrendLow = 0
                    .TrendHigh = 14
                    .DGain = 0
                    If CleanStartFlag Or Not GoLoops(Unit, LpNum).Active Then
                        .PGain = 20
                        .IGain = 3
                        .Deadband = 0
                    Else
                        .PGain = GoLoops(Unit, LpNum).PGain
                        .IGain = GoLoops(Unit, LpNum).IGain
                        .Deadband = GoLoops(Unit, LpNum).DeadBand
                    End If
                    .ABSAudible = GoLoops(Unit, LpNum).ABSAudible
                    .ABSEnable = GoLoops(Unit, LpNum).ABSEnable
                    .ABSHigh = GoLoops(Unit, LpNum).ABSHighLimit
                    .ABSLow = GoLoops(Unit, LpNum).ABSLowLimit
                    .DEVAudible = GoLoops(Unit, LpNum).DEVAudible
                    .DEVEnable = GoLoops(Unit, LpNum).DEVEnable
                    .DEVHigh = GoLoops(Unit, LpNum).DEVHighLimit
                    .DEVLow = GoLoops(Unit, LpNum).DEVLowLimit
                End With
                LpNum = LpNum + 1
            End If
        End If

        ' Add Volume Loop
        If VolLoop Then
            ' The volume loop is added only when the caller passes VolLoop as True. Its flow rates
            ' come from the GoLoops slot with the same index without a name check. Absolute and
            ' deviation alarms are switched off, with fixed deviation bands of 10.
            With LoopConfig(LpNum)
                .LpName = "Volume"
                .Units = "L"
                .DispNum = LpNum + 1
                .Active = 1
                .DecimalPlaces = 2
                .EnableCalibration = 1
                .ControlMode = 0 ' Manual Control
                .CalFlowRate = GoLoops(Unit, LpNum).PumpCalFlowRate
                .TotalFlowRate = GoLoops(Unit, LpNum).PumpTotalFlowRate
                .LoopType = clsB310Loop.LpType.LT_GSESCALE   ' Volume Loop
                .InputType = 11     ' Volume Input
                .SetpointLowLimit = 0
                .Setpoint = 0
                .DisplayLowLimit = 0
                .TrendLow = 0
                .ABSAudible = 0
                .ABSEnable = 0
                .ABSLow = 0
                .DEVAudible = 0
                .DEVEnable = 0
                .DEVHigh = 10
                .DEVLow = 10
                ' High limits depend on VesselSize. Size 0 gives setpoint and alarm limits of 10.5
                ' L with a 15 L display and trend; size 1 gives 40 L for all four. Any other size
                ' leaves these fields at the values the "None" constructor set.
                If UnitIni(Unit).VesselSize = 0 Then
                    .SetpointHighLimit = 10.5
                    .DisplayHighLimit = 15
                    .TrendHigh = 15
                    .ABSHigh = 10.5
                ElseIf UnitIni(Unit).VesselSize = 1 Then
                    .SetpointHighLimit = 40
                    .DisplayHighLimit = 40
                    .TrendHigh = 40
                    .ABSHigh = 40
                End If
                .PGain = 1.25
                .IGain = 15
            End With
            LpNum = LpNum + 1
        End If

        ' Add GasFlo loop if only one TMFC
        If UnitIni(Unit).NumTMFCs < 2 Then
            ' Gas flow loops depend on the TMFC count. A count of 0 adds no flow loop here and 1
            ' adds a single GasFlo loop. Two or more, in the Else branch, add an air, N2 or Gs1
            ' loop followed by O2Flo. GasAirLoopNum is recorded only in the one-TMFC case.
            If UnitIni(Unit).NumTMFCs = 1 Then
                ' Save Loop number for later use
                GasAirLoopNum = LpNum
                With LoopConfig(LpNum)
                    .LpName = "GasFlo"
                    .Units = "SLPM"
                    .DispNum = LpNum + 1
                    .Active = 1
                    .DecimalPlaces = 3
                    .OnModeScale = UnitIni(Unit).TMFCRange
                    ' A 20 SLPM range is handled separately: every high limit becomes 37.5 % of
                    ' the range, 20 x 0.375 = 7.5 SLPM, the same as the MixFlow cap. Any other
                    ' range uses the full range, e.g. 5 SLPM for a range of 5. The same rule
                    ' repeats in each TMFC loop below except CO2Flo.
                    If .OnModeScale = 20 Then
                        .SetpointHighLimit = UnitIni(Unit).TMFCRange * 0.375
                        .CascadeHighLimit = UnitIni(Unit).TMFCRange * 0.375
                        .DisplayHighLimit = UnitIni(Unit).TMFCRange * 0.375
                        .ABSHigh = UnitIni(Unit).TMFCRange * 0.375
                        .DEVHigh = UnitIni(Unit).TMFCRange * 0.375
                        .DEVLow = UnitIni(Unit).TMFCRange * 0.375
                        .TrendHigh = UnitIni(Unit).TMFCRange * 0.375
                    Else
                        .SetpointHighLimit = UnitIni(Unit).TMFCRange
                        .CascadeHighLimit = UnitIni(Unit).TMFCRange
                        .DisplayHighLimit = UnitIni(Unit).TMFCRange
                        .ABSHigh = UnitIni(Unit).TMFCRange
                        .DEVHigh = UnitIni(Unit).TMFCRange
                        .DEVLow = UnitIni(Unit).TMFCRange
                        .TrendHigh = UnitIni(Unit).TMFCRange
                    End If
                    ' Values derived from the range: with 20 SLPM, CalFlowRate is 20/60 = 0.333
                    ' and FilterBand is 20/20 = 1. The low setpoint limit set further down reads
                    ' OnModeScale, giving 0.002 x 20 = 0.04, so OnModeScale must be assigned
                    ' before it.
                    .CalFlowRate = UnitIni(Unit).TMFCRange / 60
                    .FilterBand = UnitIni(Unit).TMFCRange / 20
                    .FilterGain = 0.25
                    .EnableCalibration = 1
                    .PGain = 1
                    .IGain = 1
                    ' Uses TMFC calibration index 1 from the header table and reads and drives
                    ' TMFC module 10, device 0.
                    .InputOffset = UnitIni(Unit).TMFCOffset(1)
                    .ZeroStandard = UnitIni(Unit).TMFCZeroStd(1)
                    .InputModule = 10
                    .InputDevice = 0
                    .InputType = 12
                    .ControlMode = 0
                    .LoopType = 6 ' TMFC Gas Flow loop
                    .OutputAction = 0
                    .OutputModuleA = 10
                    .OutputADevice = 0
                    .OutputMult = 100
                    .OutputTypeA = 7 'Auto True PWM
                    .SetpointLowLimit = 0.002 * .OnModeScale
                    .CascadeLowLimit = 0
                    .Setpoint = 0
                    .DisplayLowLimit = 0
                    .TrendLow = 0
                End With
                LpNum = LpNum + 1
            End If
        Else

            ' CO2 is not present. Add air and O2 flow Loops
            If UnitIni(Unit).ControlMode = "Fermentation" Or UnitIni(Unit).GasMixMode <> 3 Then

                ' Add AirFlo Loop
                AirFloLpNum = LpNum
                ' AirFlo is chosen when the mode is Fermentation or GasMixMode is not 3. It uses
                ' TMFC calibration index 1 on module 10, and its slot is kept in AirFloLpNum for
                ' the cascade section.
                With LoopConfig(LpNum)
                    .LpName = "AirFlo (1)"
                    .DispNum = LpNum + 1
                    .Active = 1
                    .Units = "SLPM"
                    .DecimalPlaces = 3
                    .OnModeScale = UnitIni(Unit).TMFCRange
                    If .OnModeScale = 20 Then
                        .SetpointHighLimit = UnitIni(Unit).TMFCRange * 0.375
                        .CascadeHighLimit = UnitIni(Unit).TMFCRange * 0.375
                        .DisplayHighLimit = UnitIni(Unit).TMFCRange * 0.375
                        .ABSHigh = UnitIni(Unit).TMFCRange * 0.375
                        .DEVHigh = UnitIni(Unit).TMFCRange * 0.375
                        .DEVLow = UnitIni(Unit).TMFCRange * 0.375
                        .TrendHigh = UnitIni(Unit).TMFCRange * 0.375
                    Else
                        .SetpointHighLimit = UnitIni(Unit).TMFCRange
                        .CascadeHighLimit = UnitIni(Unit).TMFCRange
                        .DisplayHighLimit = UnitIni(Unit).TMFCRange
                        .ABSHigh = UnitIni(Unit).TMFCRange
                        .DEVHigh = UnitIni(Unit).TMFCRange
                        .DEVLow = UnitIni(Unit).TMFCRange
                        .TrendHigh = UnitIni(Unit).TMFCRange
                    End If
                    .CalFlowRate = UnitIni(Unit).TMFCRange / 60
                    .FilterBand = UnitIni(Unit).TMFCRange / 20
                    .FilterGain = 0.25
                    .EnableCalibration = 1
                    .PGain = 1
                    .IGain = 1
                    .InputOffset = UnitIni(Unit).TMFCOffset(1)
                    .ZeroStandard = UnitIni(Unit).TMFCZeroStd(1)
                    .InputModule = 10
                    .InputDevice = 0
                    .InputType = 12
                    .ControlMode = 0
                    .LoopType = 6
                    .OutputAction = 0
                    .OutputModuleA = 10
                    .OutputADevice = 0
                    .OutputMult = 100
                    .OutputTypeA = 7 'Auto True PWM
                    .SetpointLowLimit = 0.002 * .OnModeScale
                    .CascadeLowLimit = 0
                    .Setpoint = 0
                    .DisplayLowLimit = 0
                    .TrendLow = 0
                End With
                LpNum = LpNum + 1

            Else

                ' Add N2Flo loop if 2 TMFCs are present
                If UnitIni(Unit).NumTMFCs = 2 Then
                    ' Save N2Flo loop number for later use
                    N2FloLpNum = LpNum
                    ' With GasMixMode 3 outside fermentation, exactly two TMFCs give an N2Flo loop
                    ' on module 11, device 1, using calibration index 1. Its slot is stored in
                    ' N2FloLpNum.
                    With LoopConfig(LpNum)
                        .LpName = "N2Flo  (1)"
                        .Units = "SLPM"
                        .DispNum = LpNum + 1
                        .Active = 1
                        .DecimalPlaces = 3
                        .OnModeScale = UnitIni(Unit).TMFCRange
                        If .OnModeScale = 20 Then
                            .SetpointHighLimit = UnitIni(Unit).TMFCRange * 0.375
                            .CascadeHighLimit = UnitIni(Unit).TMFCRange * 0.375
                            .DisplayHighLimit = UnitIni(Unit).TMFCRange * 0.375
                            .ABSHigh = UnitIni(Unit).TMFCRange * 0.375
                            .DEVHigh = UnitIni(Unit).TMFCRange * 0.375
                            .DEVLow = UnitIni(Unit).TMFCRange * 0.375
                            .TrendHigh = UnitIni(Unit).TMFCRange * 0.375
                        Else
                            .SetpointHighLimit = UnitIni(Unit).TMFCRange
                            .CascadeHighLimit = UnitIni(Unit).TMFCRange
                            .DisplayHighLimit = UnitIni(Unit).TMFCRange
                            .ABSHigh = UnitIni(Unit).TMFCRange
                            .DEVHigh = UnitIni(Unit).TMFCRange
                            .DEVLow = UnitIni(Unit).TMFCRange
                            .TrendHigh = UnitIni(Unit).TMFCRange
                        End If
                        .CalFlowRate = UnitIni(Unit).TMFCRange / 60
                        .FilterBand = UnitIni(Unit).TMFCRange / 20
                        .FilterGain = 0.25
                        .EnableCalibration = 1
                        .PGain = 1
                        .IGain = 1
                        .InputOffset = UnitIni(Unit).TMFCOffset(1)
                        .ZeroStandard = UnitIni(Unit).TMFCZeroStd(1)
                        .InputModule = 11
                        .InputDevice = 1
                        .InputType = 12
                        .ControlMode = 0
                        .LoopType = 6
                        .OutputAction = 0
                        .OutputModuleA = 11
                        .OutputADevice = 1
                        .OutputMult = 100
                        .OutputTypeA = 7 'Auto True PWM
                        .SetpointLowLimit = 0.002 * .OnModeScale
                        .CascadeLowLimit = 0
                        .Setpoint = 0
                        .DisplayLowLimit = 0
                        .TrendLow = 0
                    End With
                    LpNum = LpNum + 1
                Else
                    ' Add 6th TMFC loop if present and CO2 is not required
                    With LoopConfig(LpNum)
                        ' With three or more TMFCs in that same mode, a Gs1Flo loop on module 10,
                        ' device 0 takes the first position instead. Its slot is not recorded, so
                        ' no cascade is attached to it below.
                        .LpName = "Gs1Flo (1)"
                        .Units = "SLPM"
                        .DispNum = LpNum + 1
                        .Active = 1
                        .DecimalPlaces = 3
                        .OnModeScale = UnitIni(Unit).TMFCRange
                        If .OnModeScale = 20 Then
                            .SetpointHighLimit = UnitIni(Unit).TMFCRange * 0.375
                            .CascadeHighLimit = UnitIni(Unit).TMFCRange * 0.375
                            .DisplayHighLimit = UnitIni(Unit).TMFCRange * 0.375
                            .ABSHigh = UnitIni(Unit).TMFCRange * 0.375
                            .DEVHigh = UnitIni(Unit).TMFCRange * 0.375
                            .DEVLow = UnitIni(Unit).TMFCRange * 0.375
                            .TrendHigh = UnitIni(Unit).TMFCRange * 0.375
                        Else
                            .SetpointHighLimit = UnitIni(Unit).TMFCRange
                            .CascadeHighLimit = UnitIni(Unit).TMFCRange
                            .DisplayHighLimit = UnitIni(Unit).TMFCRange
                            .ABSHigh = UnitIni(Unit).TMFCRange
                            .DEVHigh = UnitIni(Unit).TMFCRange
                            .DEVLow = UnitIni(Unit).TMFCRange
                            .TrendHigh = UnitIni(Unit).TMFCRange
                        End If
                        .CalFlowRate = UnitIni(Unit).TMFCRange / 60
                        .FilterBand = UnitIni(Unit).TMFCRange / 20
                        .FilterGain = 0.25
                        .EnableCalibration = 1
                        .PGain = 1
                        .IGain = 1
                        .InputOffset = UnitIni(Unit).TMFCOffset(1)
                        .ZeroStandard = UnitIni(Unit).TMFCZeroStd(1)
                        .InputModule = 10
                        .InputDevice = 0
                        .InputType = 12
                        .ControlMode = 0
                        .LoopType = 6
                        .OutputAction = 0
                        .OutputModuleA = 10
                        .OutputADevice = 0
                        .OutputMult = 100
                        .OutputTypeA = 7 'Auto True PWM
                        .SetpointLowLimit = 0.002 * .OnModeScale
                        .CascadeLowLimit = 0
                        .Setpoint = 0
                        .DisplayLowLimit = 0
                        .TrendLow = 0
                    End With
                    LpNum = LpNum + 1
                End If
            End If

            ' Add O2Flo Loop
            O2FloLpNum = LpNum
            ' O2Flo is added in every case with two or more TMFCs, on module 11, device 0, using
            ' TMFC calibration index 2. O2FloLpNum keeps its slot for the cascade sections.
            With LoopConfig(LpNum)
                .LpName = "O2Flo  (2)"
                .DispNum = LpNum + 1
                .Active = 1
                .Units = "SLPM"
                .DecimalPlaces = 3
                .OnModeScale = UnitIni(Unit).TMFCRange
                If .OnModeScale = 20 Then
                    .SetpointHighLimit = UnitIni(Unit).TMFCRange * 0.375
                    .CascadeHighLimit = UnitIni(Unit).TMFCRange * 0.375
                    .DisplayHighLimit = UnitIni(Unit).TMFCRange * 0.375
                    .ABSHigh = UnitIni(Unit).TMFCRange * 0.375
                    .DEVHigh = UnitIni(Unit).TMFCRange * 0.375
                    .DEVLow = UnitIni(Unit).TMFCRange * 0.375
                    .TrendHigh = UnitIni(Unit).TMFCRange * 0.375
                Else
                    .SetpointHighLimit = UnitIni(Unit).TMFCRange
                    .CascadeHighLimit = UnitIni(Unit).TMFCRange
                    .DisplayHighLimit = UnitIni(Unit).TMFCRange
                    .ABSHigh = UnitIni(Unit).TMFCRange
                    .DEVHigh = UnitIni(Unit).TMFCRange
                    .DEVLow = UnitIni(Unit).TMFCRange
                    .TrendHigh = UnitIni(Unit).TMFCRange
                End If
                .CalFlowRate = UnitIni(Unit).TMFCRange / 60
                .FilterBand = UnitIni(Unit).TMFCRange / 20
                .FilterGain = 0.25
                .EnableCalibration = 1
                .PGain = 1
                .IGain = 1
                .InputOffset = UnitIni(Unit).TMFCOffset(2)
                .ZeroStandard = UnitIni(Unit).TMFCZeroStd(2)
                .InputModule = 11
                .InputDevice = 0
                .InputType = 12
                .ControlMode = 0
                .LoopType = 6
                .OutputAction = 0
                .OutputModuleA = 11
                .OutputADevice = 0
                .OutputMult = 100
                .OutputTypeA = 7 'Auto True PWM
                .SetpointLowLimit = 0.002 * .OnModeScale
                .CascadeLowLimit = 0
                .Setpoint = 0
                .DisplayLowLimit = 0
                .TrendLow = 0
            End With
            LpNum = LpNum + 1
        End If

        ' Add N2Flo loop for 5th TMFC if present
        If UnitIni(Unit).NumTMFCs = 3 Then

            ' Add N2Flo loops for 5th TMFC if not used for Gas Mix, or CO2 needed for pH control
            If UnitIni(Unit).SSDOPort = 5 Then
                ' Save N2Flo loop number for later use
                N2FloLpNum = LpNum
                ' With exactly three TMFCs, N2Flo (3) is added only when SSDOPort equals 5. It
                ' uses module 11, device 1 with calibration index 2, the same index as O2Flo. The
                ' two N2 blocks require different TMFC counts, so only one of them can set
                ' N2FloLpNum.
                With LoopConfig(LpNum)
                    .LpName = "N2Flo  (3)"
                    .DispNum = LpNum + 1
                    .Active = 1
                    .Units = "SLPM"
                    .DecimalPlaces = 3
                    .OnModeScale = UnitIni(Unit).TMFCRange
                    If .OnModeScale = 20 Then
                        .SetpointHighLimit = UnitIni(Unit).TMFCRange * 0.375
                        .CascadeHighLimit = UnitIni(Unit).TMFCRange * 0.375
                        .DisplayHighLimit = UnitIni(Unit).TMFCRange * 0.375
                        .ABSHigh = UnitIni(Unit).TMFCRange * 0.375
                        .DEVHigh = UnitIni(Unit).TMFCRange * 0.375
                        .DEVLow = UnitIni(Unit).TMFCRange * 0.375
                        .TrendHigh = UnitIni(Unit).TMFCRange * 0.375
                    Else
                        .SetpointHighLimit = UnitIni(Unit).TMFCRange
                        .CascadeHighLimit = UnitIni(Unit).TMFCRange
                        .DisplayHighLimit = UnitIni(Unit).TMFCRange
                        .ABSHigh = UnitIni(Unit).TMFCRange
                        .DEVHigh = UnitIni(Unit).TMFCRange
                        .DEVLow = UnitIni(Unit).TMFCRange
                        .TrendHigh = UnitIni(Unit).TMFCRange
                    End If
                    .CalFlowRate = UnitIni(Unit).TMFCRange / 60
                    .FilterBand = UnitIni(Unit).TMFCRange / 20
                    .FilterGain = 0.25
                    .EnableCalibration = 1
                    .PGain = 1
                    .IGain = 1
                    .InputOffset = UnitIni(Unit).TMFCOffset(2)
                    .ZeroStandard = UnitIni(Unit).TMFCZeroStd(2)
                    .InputModule = 11
                    .InputDevice = 1
                    .InputType = 12
                    .ControlMode = 0
                    .LoopType = 6
                    .OutputAction = 0
                    .OutputModuleA = 11
                    .OutputADevice = 1
                    .OutputMult = 100
                    .OutputTypeA = 7 'Auto True PWM
                    .SetpointLowLimit = 0.002 * .OnModeScale
                    .CascadeLowLimit = 0
                    .Setpoint = 0
                    .DisplayLowLimit = 0
                    .TrendLow = 0
                End With
                LpNum = LpNum + 1
            End If

            ' Add CO2Flo loop for 5th TMFC if GasMix mode is 1 or 5
            If (UnitIni(Unit).GasMixMode = 1) Or (UnitIni(Unit).GasMixMode = 5) Then
                ' CO2Flo is added for GasMixMode 1 or 5 on TMFC module 12 with calibration index
                ' 3. Its slot is kept in CO2FloLpNum so the pH cascade can find it.
                CO2FloLpNum = LpNum
                With LoopConfig(LpNum)
                    .LpName = "CO2Flo (4)"
                    .DispNum = LpNum + 1
                    .Active = 1
                    .Units = "SLPM"
                    .DecimalPlaces = 3
                    .OnModeScale = UnitIni(Unit).TMFCRange
                    ' CO2 scales differ from the other TMFC loops. A range of 20 gives OnModeScale
                    ' 14.74, with limits and OutputMult of 7.5. Other ranges use 0.737 of the
                    ' range for all of them, e.g. 3.685 for a range of 5. CalFlowRate uses 0.737
                    ' in both cases, so a range of 20 gives 20 x 0.737 / 60 = 0.2457.
                    If .OnModeScale = 20 Then
                        .OnModeScale = 14.74
                        .SetpointHighLimit = UnitIni(Unit).TMFCRange * 0.375
                        .CascadeHighLimit = UnitIni(Unit).TMFCRange * 0.375
                        .DisplayHighLimit = UnitIni(Unit).TMFCRange * 0.375
                        .ABSHigh = UnitIni(Unit).TMFCRange * 0.375
                        .DEVHigh = UnitIni(Unit).TMFCRange * 0.375
                        .DEVLow = UnitIni(Unit).TMFCRange * 0.375
                        .TrendHigh = UnitIni(Unit).TMFCRange * 0.375
                        .OutputMult = UnitIni(Unit).TMFCRange * 0.375
                    Else
                        .OnModeScale = UnitIni(Unit).TMFCRange * 0.737
                        .SetpointHighLimit = UnitIni(Unit).TMFCRange * 0.737
                        .CascadeHighLimit = UnitIni(Unit).TMFCRange * 0.737
                        .DisplayHighLimit = UnitIni(Unit).TMFCRange * 0.737
                        .ABSHigh = UnitIni(Unit).TMFCRange * 0.737
                        .DEVHigh = UnitIni(Unit).TMFCRange * 0.737
                        .DEVLow = UnitIni(Unit).TMFCRange * 0.737
                        .TrendHigh = UnitIni(Unit).TMFCRange * 0.737
                        .OutputMult = UnitIni(Unit).TMFCRange * 0.737
                    End If
                    .CalFlowRate = UnitIni(Unit).TMFCRange * 0.737 / 60
                    .FilterBand = UnitIni(Unit).TMFCRange / 20
                    .FilterGain = 0.25
                    .EnableCalibration = 1
                    .PGain = 1
                    .IGain = 1
                    .InputOffset = UnitIni(Unit).TMFCOffset(3)
                    .ZeroStandard = UnitIni(Unit).TMFCZeroStd(3)
                    .InputModule = 12
                    .InputDevice = 0
                    .InputType = 12
                    .ControlMode = 0
                    .LoopType = 6
                    .OutputAction = 0
                    .OutputModuleA = 12
                    .OutputADevice = 0
                    .OutputTypeA = 7 'Auto True PWM
                    ' Because OnModeScale was reassigned above, the low limit for a range of 20 is
                    ' 0.002 x 14.74 = 0.02948 rather than 0.04.
                    .SetpointLowLimit = 0.002 * .OnModeScale
                    .CascadeLowLimit = 0
                    .Setpoint = 0
                    .DisplayLowLimit = 0
                    .TrendLow = 0
                End With
                LpNum = LpNum + 1
            End If
        End If
        ' The overlay TMFC loop uses a fixed 5 SLPM scale on module 13 and calibration index 0,
        ' the Ovl entry in the header. Its CalFlowRate of 1/12 equals the 5/60 the range-based
        ' loops would compute, and its low setpoint limit is 0.002 x 5 = 0.01.
        If UnitIni(Unit).OvlyTMFC > 0 Then     ' Add overlay TMFC
            With LoopConfig(LpNum)
                .LpName = "OvlFlo"
                .Units = "SLPM"
                .DispNum = LpNum + 1
                .Active = 1
                .DecimalPlaces = 3
                .OnModeScale = 5
                .SetpointHighLimit = 5
                .CascadeHighLimit = 5
                .DisplayHighLimit = 5
                .TrendHigh = 5
                .CalFlowRate = 1 / 12
                .FilterBand = 0.25
                .FilterGain = 0.25
                .ABSHigh = 5
                .DEVHigh = 5
                .DEVLow = 5
                .EnableCalibration = 1
                .PGain = 1
                .IGain = 1
                .InputOffset = UnitIni(Unit).TMFCOffset(0)
                .ZeroStandard = UnitIni(Unit).TMFCZeroStd(0)
                .InputModule = 13
                .InputDevice = 0
                .InputType = 12
                .ControlMode = 0
                .LoopType = 6
                .OutputAction = 0
                .OutputModuleA = 13
                .OutputADevice = 0
                .OutputMult = 100
                .OutputTypeA = 7 'Auto True PWM
                .SetpointLowLimit = 0.002 * .OnModeScale
                .CascadeLowLimit = 0
                .Setpoint = 0
                .DisplayLowLimit = 0
                .TrendLow = 0
            End With
            LpNum = LpNum + 1
        End If

        ' A nonzero OvlyMix adds four overlay percentage loops, in the order Air, O2, N2, CO2.
        ' None of them has an input (module and device -1). Each drives output module 3 on
        ' consecutive devices 4 to 7 with PWM period 2000 and a 0 to 100 setpoint that starts at
        ' 0.
        If UnitIni(Unit).OvlyMix > 0 Then
            ' Overlay gas loops

            With LoopConfig(LpNum)
                .LpName = "OvlAir"
                .Units = "%Air"
                .DispNum = LpNum + 1
                .Active = 1
                .DecimalPlaces = 1
                .EnableCalibration = 0
                .Primary1 = 0
                .ControlMode = 0
                .InputModule = -1     ' B310 module
                .InputDevice = -1    ' Input device
                .InputType = 0
                .LoopType = 13
                .OutputModuleA = 3
                .OutputADevice = 4
                .OutputMult = 100
                .OutputTypeA = 2
                .PWMPeriod = 2000
                .OutputAction = 0
                .NormConst = 100
                .SetpointLowLimit = 0
                .SetpointHighLimit = 100
                .Setpoint = 0
                .DisplayLowLimit = 0
                .DisplayHighLimit = 100
                .TrendLow = 0
                .TrendHigh = 100
            End With
            LpNum = LpNum + 1

            With LoopConfig(LpNum)
                .LpName = "OvlO2"
                .Units = "%"
                .DispNum = LpNum + 1
                .Active = 1
                .DecimalPlaces = 1
                .EnableCalibration = 0
                .Primary1 = 0
                .ControlMode = 0
                .InputModule = -1     ' B310 module
                .InputDevice = -1    ' Input device
                .InputType = 0
                .LoopType = 13
                .OutputModuleA = 3
                .OutputADevice = 5
                .OutputMult = 100
                .OutputTypeA = 2
                .PWMPeriod = 2000
                .OutputAction = 0
                .NormConst = 100
                .SetpointLowLimit = 0
                .SetpointHighLimit = 100
                .Setpoint = 0
                .DisplayLowLimit = 0
                .DisplayHighLimit = 100
                .TrendLow = 0
                .TrendHigh = 100
            End With
            LpNum = LpNum + 1

            With LoopConfig(LpNum)
                .LpName = "OvlN2"
                .Units = "%"
                .DispNum = LpNum + 1
                .Active = 1
                .DecimalPlaces = 1
                .EnableCalibration = 0
                .Primary1 = 0
                .ControlMode = 0
                .InputModule = -1     ' B310 module
                .InputDevice = -1    ' Input device
                .InputType = 0
                .LoopType = 13
                .OutputModuleA = 3
                .OutputADevice = 6
                .OutputMult = 100
                .OutputTypeA = 2
                .PWMPeriod = 2000
                .OutputAction = 0
                .NormConst = 100
                .SetpointLowLimit = 0
                .SetpointHighLimit = 100
                .Setpoint = 0
                .DisplayLowLimit = 0
                .DisplayHighLimit = 100
                .TrendLow = 0
                .TrendHigh = 100
            End With
            LpNum = LpNum + 1

            With LoopConfig(LpNum)
                .LpName = "OvlCO2"
                .Units = "%"
                .DispNum = LpNum + 1
                .Active = 1
                .DecimalPlaces = 1
                .EnableCalibration = 0
                .Primary1 = 0
                .ControlMode = 0
                .InputModule = -1     ' B310 module
                .InputDevice = -1    ' Input device
                .InputType = 0
                .LoopType = 13
                .OutputModuleA = 3
                .OutputADevice = 7
                .OutputMult = 100
                .OutputTypeA = 2
                .PWMPeriod = 2000
                .OutputAction = 0
                .NormConst = 100
                .SetpointLowLimit = 0
                .SetpointHighLimit = 100
                .Setpoint = 0
                .DisplayLowLimit = 0
                .DisplayHighLimit = 100
                .TrendLow = 0
                .TrendHigh = 100
            End With
            LpNum = LpNum + 1
        End If


        ' Add HiFoam loop if Fermentation
        If UnitIni(Unit).ControlMode = "Fermentation" Then
            ' Fermentation adds the HiFoam loop on module 2, input 1. Only a few fields are set;
            ' the rest keep the values the "None" constructor gave the slot.
            With LoopConfig(LpNum)
                .LpName = "HiFoam (Lvl2)"
                .Units = "%"
                .DispNum = LpNum + 1
                .Active = 1
                .InputModule = 2     ' B310 module
                .InputDevice = 1    ' Input device
                .InputType = 3
                .ControlMode = 0
                .LoopType = 9   ' Unit type
                .OutputAction = 0
            End With
            LpNum = LpNum + 1
        End If

        ' Add User defined loops
        If UserLpCount > 0 Then    ' UserLpCount contains the number of user-defined loops

            ' Step through each user-defined loop and place it in the controller configuration
            For UserLoopIdx = 0 To UserLpCount - 1
                ' Verify that we are not attempting to add more loops than the maximum
                If LpNum >= 32 Then Exit For
                ' Once all 32 slots are used the loop exits, so any surplus user loops are left
                ' out of the file without notice. The built-in loop stages above perform no such
                ' bound check.
                With LoopConfig(LpNum)
                    ' Most fields are copied from the stored user loop. Active, DGain, Deadband,
                    ' EnableCalibration, Primary1, ControlMode and OutputMult are forced to fixed
                    ' values regardless of what was stored.
                    .LpName = UserLoops(UserLoopIdx).LpName
                    .Units = UserLoops(UserLoopIdx).Units
                    .DispNum = LpNum + 1
                    .Active = 1
                    .DecimalPlaces = UserLoops(UserLoopIdx).DecimalPlaces
                    .ABSAudible = UserLoops(UserLoopIdx).ABSAudible
                    .ABSEnable = UserLoops(UserLoopIdx).ABSEnable
                    .ABSHigh = UserLoops(UserLoopIdx).ABSHigh
                    .ABSLow = UserLoops(UserLoopIdx).ABSLow
                    .DEVAudible = UserLoops(UserLoopIdx).DEVAudible
                    .DEVEnable = UserLoops(UserLoopIdx).DEVEnable
                    .DEVHigh = UserLoops(UserLoopIdx).DEVHigh
                    .DEVLow = UserLoops(UserLoopIdx).DEVLow
                    .DGain = 0.00

                    .CalSpanGain = UserLoops(UserLoopIdx).CalSpanGain
                    .CascadeEnable = UserLoops(UserLoopIdx).CascadeEnable
                    .CascadeFrom = UserLoops(UserLoopIdx).CascadeFrom
                    .CascadeGain = UserLoops(UserLoopIdx).CascadeGain
                    .CascadeHighLimit = UserLoops(UserLoopIdx).CascadeHighLimit
                    .CascadeLinear = UserLoops(UserLoopIdx).CascadeLinear
                    .CascadeLowLimit = UserLoops(UserLoopIdx).CascadeLowLimit
                    .CascadeOffset = UserLoops(UserLoopIdx).CascadeOffset
                    .Deadband = 0.00
                    .EnableCalibration = 1
                    .FilterBand = UserLoops(UserLoopIdx).FilterBand
                    .FilterGain = UserLoops(UserLoopIdx).FilterGain
                    .IGain = UserLoops(UserLoopIdx).IGain
                    .PGain = UserLoops(UserLoopIdx).PGain
                    .Primary1 = 1
                    .PumpAsgn = UserLoops(UserLoopIdx).PumpAsgn
                    .PumpMode = UserLoops(UserLoopIdx).PumpMode
                    .PWMPeriod = UserLoops(UserLoopIdx).PWMPeriod
                    .InputDevice = UserLoops(UserLoopIdx).InputDevice
                    .InputModule = UserLoops(UserLoopIdx).InputModule
                    .InputOffset = UserLoops(UserLoopIdx).InputOffset
                    .InputType = UserLoops(UserLoopIdx).InputType
                    .mAmp0To20 = UserLoops(UserLoopIdx).mAmp0To20
                    .NormConst = UserLoops(UserLoopIdx).NormConst
                    .AgitBoostInc = UserLoops(UserLoopIdx).AgitBoostInc
                    .AgitBoostStart = UserLoops(UserLoopIdx).AgitBoostStart
                    .CalFlowRate = UserLoops(UserLoopIdx).CalFlowRate
                    .ControlMode = 0
                    .TotalFlowRate = UserLoops(UserLoopIdx).TotalFlowRate
                    .LoopType = UserLoops(UserLoopIdx).LoopType
                    .OutputAction = UserLoops(UserLoopIdx).OutputAction
                    .OutputModuleA = UserLoops(UserLoopIdx).OutputModuleA
                    .OutputADevice = UserLoops(UserLoopIdx).OutputADevice
                    .OutputMult = 100
                    .OutputTypeA = UserLoops(UserLoopIdx).OutputTypeA

                    .SerialConfigFile = UserLoops(UserLoopIdx).SerialConfigFile
                    .SetpointLowLimit = UserLoops(UserLoopIdx).SetpointLowLimit
                    .SetpointHighLimit = UserLoops(UserLoopIdx).SetpointHighLimit
                    .Setpoint = UserLoops(UserLoopIdx).Setpoint
                    .DisplayLowLimit = UserLoops(UserLoopIdx).DisplayLowLimit
                    .DisplayHighLimit = UserLoops(UserLoopIdx).DisplayHighLimit
                    .TrendLow = UserLoops(UserLoopIdx).TrendLow
                    .TrendHigh = UserLoops(UserLoopIdx).TrendHigh
                    .TrendColor = UserLoops(UserLoopIdx).TrendColor
                    .ShutDown = UserLoops(UserLoopIdx).ShutDown


                End With
                ' Advanced per user loop so the 32-slot check at the top of the next pass sees the
                ' true count.
                LpNum = LpNum + 1
            Next UserLoopIdx
        End If

        ' Disable loops not used
        If UnitIni(Unit).NumTMFCs < 2 Then
            ' Each assignment is guarded by a 0 to 31 range test, so an index still at -1 from
            ' initialisation is skipped rather than indexing the array.
            If O2FloLpNum >= 0 And O2FloLpNum < 32 Then LoopConfig(O2FloLpNum).ControlMode = 0
            If N2FloLpNum >= 0 And N2FloLpNum < 32 Then LoopConfig(N2FloLpNum).ControlMode = 0
            If AirFloLpNum >= 0 And AirFloLpNum < 32 Then LoopConfig(AirFloLpNum).ControlMode = 0
            If CO2FloLpNum >= 0 And CO2FloLpNum < 32 Then LoopConfig(CO2FloLpNum).ControlMode = 0
        End If

        ' Cascade GasFlo total Mix loop to DO loop if only one TMFC
        If UnitIni(Unit).NumTMFCs = 1 Then
            ' With one TMFC, GasFlo is set up to follow the DO loop. CascadeFrom is OptDOPumpDev,
            ' which is -1 when no DO loop was built. The cascade is switched on only for
            ' GasMixMode 1; other modes store the same settings but leave CascadeEnable as the
            ' constructor set it.
            With LoopConfig(GasAirLoopNum)
                .CascadeFrom = OptDOPumpDev  ' DO loop
                .CascadeLowLimit = 3
                .CascadeHighLimit = 100
                .CascadeLinear = 1
                .CascadeOffset = -10
                .CascadeGain = 0.9091
                If UnitIni(Unit).GasMixMode = 1 Then
                    .CascadeEnable = 1
                End If
            End With
        End If

        ' Cascade Agit loop to DO loop if fermentation
        If UnitIni(Unit).ControlMode = "Fermentation" Then
            ' Fermentation makes the agitation loop in slot 0 follow DO with gain 1 from a low
            ' limit of 10. With fewer than two TMFCs, the block below rewrites these settings, and
            ' its values are the ones that reach the file.
            With LoopConfig(GasMixLpNum)
                .CascadeFrom = OptDOPumpDev  ' DO loop
                .CascadeOffset = 0
                .CascadeLowLimit = 10
                If UnitIni(Unit).UnitType = 1 Then
                    .CascadeHighLimit = 100
                Else
                    .CascadeHighLimit = 100
                End If
                .CascadeLinear = 0
                .CascadeGain = 1
                .CascadeEnable = 1
            End With
            If UnitIni(Unit).NumTMFCs < 2 Then

                ' GasMixMode 0 raises the agitation gain to 1.4286. If an O2 loop slot was
                ' recorded, it also cascades that loop from DO with offset 70 and gain 3.33. Any
                ' other mode keeps gain 1 and sets the O2 loop's source to -1 when that slot is
                ' valid.
                If UnitIni(Unit).GasMixMode = 0 Then
                    With LoopConfig(GasMixLpNum)
                        .CascadeFrom = OptDOPumpDev  ' DO loop
                        .CascadeOffset = 0
                        .CascadeLowLimit = 10
                        If UnitIni(Unit).UnitType = 1 Then
                            .CascadeHighLimit = 100
                        Else
                            .CascadeHighLimit = 100
                        End If
                        .CascadeLinear = 0
                        .CascadeGain = 1.4286
                        .CascadeEnable = 1
                    End With
                    If O2FloLpNum >= 0 And O2FloLpNum < 32 Then
                        With LoopConfig(O2FloLpNum)
                            .CascadeFrom = OptDOPumpDev  ' DO loop
                            .CascadeOffset = 70
                            .CascadeLowLimit = 0
                            .CascadeHighLimit = 100
                            .CascadeLinear = 1
                            .CascadeGain = 3.33
                            .CascadeEnable = 1
                        End With
                    End If
                Else
                    With LoopConfig(GasMixLpNum)
                        .CascadeFrom = OptDOPumpDev  ' DO loop
                        .CascadeOffset = 0
                        .CascadeLowLimit = 10
                        .CascadeHighLimit = 100
                        .CascadeLinear = 0
                        .CascadeGain = 1
                        .CascadeEnable = 1
                    End With
                    If O2FloLpNum >= 0 And O2FloLpNum < 32 Then LoopConfig(O2FloLpNum).CascadeFrom = -1
                End If
            End If
        End If

        ' if 3 or more TMFCs, set up the cascades of the CO2, Air, O2 and N2 flow loops
        If UnitIni(Unit).NumTMFCs >= 3 Then
            ' With three or more TMFCs, the CO2 loop is tied to the primary pH loop (GasCO2Dev)
            ' and the air, O2 and N2 loops to DO. All of them are stored with CascadeEnable 0 and
            ' cascade limits of 0, so the file carries the links without enabling them.
            If CO2FloLpNum >= 0 And CO2FloLpNum < 32 Then
                With LoopConfig(CO2FloLpNum)
                    .CascadeFrom = GasCO2Dev  ' pH loop
                    .CascadeOffset = 0
                    .CascadeLowLimit = 0
                    .CascadeHighLimit = 0
                    .CascadeLinear = 1
                    .CascadeGain = -2
                    .CascadeEnable = 0
                End With

            End If

            If AirFloLpNum >= 0 And AirFloLpNum < 32 Then
                With LoopConfig(AirFloLpNum)
                    .CascadeFrom = OptDOPumpDev     ' DO loop
                    .CascadeOffset = -20
                    .CascadeLowLimit = 0
                    .CascadeHighLimit = 0
                    .CascadeLinear = 1
                    .CascadeGain = 1.25
                    .CascadeEnable = 0
                End With

            End If

            If O2FloLpNum >= 0 And O2FloLpNum < 32 Then
                With LoopConfig(O2FloLpNum)
                    .CascadeFrom = OptDOPumpDev     ' DO loop
                    .CascadeOffset = 10
                    .CascadeLowLimit = 0
                    .CascadeHighLimit = 0
                    .CascadeLinear = 1
                    .CascadeGain = 1.1111
                    .CascadeEnable = 0
                End With

            End If

            ' The N2 cascade is set only when SSDOPort is 5, the same condition that created N2Flo
            ' (3). AndAlso skips the range test when the port differs. Its gain of -1.25 uses the
            ' air loop's offset of -20 with the opposite sign of the air gain.
            If UnitIni(Unit).SSDOPort = 5 AndAlso (N2FloLpNum >= 0 And N2FloLpNum < 32) Then
                With LoopConfig(N2FloLpNum)
                    .CascadeFrom = OptDOPumpDev     ' DO loop
                    .CascadeOffset = -20
                    .CascadeLowLimit = 0
                    .CascadeHighLimit = 0
                    .CascadeLinear = 1
                    .CascadeGain = -1.25
                    .CascadeEnable = 0
                End With


            End If
        End If

        ' Setup delay time (in seconds) between update from B310 and update to B310 control modes
        ' This is necessary for B310 firmware version less than 01.01.00.52
        MainForm.UpdateDelay = 3

        ' Save the last loop number
        UnitIni(Unit).LastLoopNumber = LpNum - 1
        ' Build the file contents
        FileContentString = FileContentString & "LastLoopNumber=" & (LpNum - 1) & vbCrLf

        ' Build and write the Unit ini file
        For LpNum = 0 To 31
            ' All 32 slots are written, unused "None" slots included, each as a section headed by
            ' its two-digit index ([00] to [31]) followed by the loop's LpCfgString text.
            ' LastLoopNumber, appended just before these sections, is LpNum - 1 and so stays in
            ' the [CONTROLLER] section. The minimum build, five fixed loops and nothing else,
            ' gives 4.
            FileContentString = FileContentString & "[" & Format(LpNum, "00") & "]" & vbCrLf
            FileContentString = FileContentString & LoopConfig(LpNum).LpCfgString()
        Next
        ' The [END] marker follows slot 31 as the last line of the text.
        FileContentString = FileContentString & "[END]" & vbCrLf
        ' The path combines WRITEDRIVE with the unit number, e.g. unit 2 gives WRITEDRIVE &
        ' "Active\CONTROL2.CFG". SaveIniFile receives the whole text in one call, and the backup
        ' copies below run only after it returns.
        tn = WRITEDRIVE & "Active\CONTROL" & Unit & ".CFG"
        SaveIniFile(tn, FileContentString)

        ' Copy control configuration file to backup directory
        CopyBF510ToBackup(Unit)

        ' Copy Loop calibration information to backup directory
        CopyLoopCalToBackup(Unit)

        ' Copy TMFC calibration information to backup file
        CopyTMFCCalToBackup(Unit)

        ' Send parameters to the DLL
        SendUnitIniToDLL(Unit)

        ' After the unit parameters, each of the 32 slots is sent to the DLL, unused slots
        ' included, matching the sections written to the file.
        For LpNum = 0 To 31
            ' Send File DB to DLL
            SendFileDBtoDLL(Unit, LpNum)
        Next
    End Sub


End Module
End Namespace
