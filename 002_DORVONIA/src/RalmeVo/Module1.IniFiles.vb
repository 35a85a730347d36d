' Loads and saves the instrument's settings files and pushes selected values to live controller
' objects. FillMainIni reads the main configuration into MainIni, and FillUnitIni reads each
' unit's control configuration into UnitIni(i). Both recreate missing files from locked defaults
' and cut out a section with the same header-offset arithmetic. SaveIniValue and
' SaveControlIniValue rewrite one key in place by splicing the text around its value. SetBioCmd
' later copies the loaded SCADA settings onto a controller, so it depends on FillMainIni and
' FillUnitIni having run first.
Option Strict Off
Option Explicit On

Imports Microsoft.Win32
Imports System.Runtime.InteropServices
Imports System.IO
Imports System.Data.OleDb
Imports System.Management
Imports B310CTRL

Namespace RalmeVo
Partial Module Module1

#Region "Other Functions"
    ''' <summary>
    ''' Stores 0 as False and every nonzero value as True (5 gives True). Only that flag reaches the
    ''' live loop, while SaveDBValue receives the raw integer.
    ''' </summary>
    Public Sub ChangeCascLinear(ByVal iUnit As Integer, ByVal iLoop As Integer, ByVal iValue As Integer)
        Try
            Dim CascadeLinearity As Boolean = False
            Dim Dbcomp As String = "CascadeLinear"

            If iValue = 0 Then
                CascadeLinearity = False
            Else
                CascadeLinearity = True
            End If

            ' Without hardware only the stored value changes, so the new setting takes effect the
            ' next time loops are built from stored values.
            If bHasHdw Then
                goLoops(iUnit, iLoop).CascLinear = CascadeLinearity
            End If

            ' The database save runs even when no live loop exists, with the flush flag set to
            ' True.
            SaveDBValue(iUnit, iLoop, Dbcomp, iValue, True)

        Catch ex As Exception
            MsgBox(ex.Message & vbCrLf & vbCrLf & ex.StackTrace, MsgBoxStyle.Critical, _
                   "ERROR:Module1-ChgCascLinear")
            If EvLogger IsNot Nothing Then
                EvLogger.LogEvent(clsQUAVOVEXEventLogger.LogType.ERR, clsQUAVOVEXEventLogger.LogTargets.DB, ex.Message & ex.StackTrace)
            End If
        Finally

        End Try
    End Sub

    ''' <summary>
    ''' Builds MainIni from the [NBSMAIN] section of the active main configuration file. If the file
    ''' is missing, it first copies the locked default into place. An exception shows a dialog and
    ''' is logged, and any fields not yet assigned keep their previous values.
    ''' </summary>
    Public Sub FillMainIni()
        'Initalize and fill the mainINI section array objects for loop, scale and controller sections of MAIN.INI
        Dim i, iStart, iLen As Integer
        Dim sBuffer, sFile, sKey, sLine, sIniFile As String

        Dim sMainBuffer As String = ""
        iStart = 0
        sBuffer = ""
        i = 0
        sKey = ""
        sIniFile = ""
        sLine = ""
        sFile = ""

        Try
            sFile = WRITEDRIVE & "Active\DORVONIA.CFG"

            ' Dir returns only the file name when the file exists and an empty string otherwise,
            ' so the upper-cased result matches the expected name only when the file is present.
            If UCase(Dir(sFile, FileAttribute.Normal)) <> "DORVONIA.CFG" Then
                MsgBox("Main INI file Not Found. Defaulting to Original Settings...", MsgBoxStyle.Information, "ERROR-Loading INI File")
                ' The default is flushed right after copying so that the following LoadIniFile
                ' reads a complete file.
                FileCopy(READDRIVE & "DORVONIA\Locked\DORVONIA.DEF", sFile)
                FlushFileToDisk(sFile)
            End If

            sIniFile = LoadIniFile(sFile)

            'Read the Main section
            sKey = "[NBSMAIN]"
            ' InStr is 1-based and returns 0 when the header is absent. In that case the sub exits
            ' with every MainIni field untouched.
            iStart = InStr(sIniFile, sKey)
            If iStart = 0 Then
                MsgBox("Invalid Filename!", MsgBoxStyle.Critical, "ERROR - Main Section Not Found")
                Exit Sub
            End If
            ' The body starts after the header plus its CR LF pair. With the header at position 1
            ' (9 characters), the body starts at 1+9+2=12. The slice runs toward the end of the
            ' loaded text rather than stopping at the next section header.
            iLen = Len(sIniFile) - (iStart + Len(sKey) + 2)
            If iLen > 0 Then
                sLine = Mid(sIniFile, iStart + Len(sKey) + 2, iLen)
            Else
                sLine = ""
            End If
            MainIni.Language = GetString(sLine, "Language")
            MainIni.SCADAMode = GetString(sLine, "SCADAMode")
            ' Any SCADAMode other than 1 (serial) or 2 (socket) is overwritten both in memory and
            ' in the file, so later loads also read 1.
            If MainIni.SCADAMode <> 1 And MainIni.SCADAMode <> 2 Then
                MainIni.SCADAMode = 1
                SaveIniValue("SCADAMode", "1")
            End If
            If gSBCType = "PCM-9562" Then
                'Always set to COM 4 for the 9562 MB!!!
                MainIni.SCADACommPort = 4
            Else
                ' CInt throws on a non-numeric value, which jumps to the Catch and leaves
                ' SCADATCPPort and the Language default unset.
                MainIni.SCADACommPort = CInt(GetString(sLine, "SCADACommPort"))
            End If
            MainIni.SCADATCPPort = CInt(GetString(sLine, "SCADATCPPort"))

            ' A "No match" result for Language is replaced with English, so callers always get a
            ' usable language name when this line is reached.
            If MainIni.Language = "No match" Then
                MainIni.Language = "English"
            End If

        Catch ex As Exception
            MsgBox(ex.Message & vbCrLf & vbCrLf & ex.StackTrace, MsgBoxStyle.Critical, _
                   "ERROR:Module1-FillMainIni")
            If EvLogger IsNot Nothing Then
                EvLogger.LogEvent(clsQUAVOVEXEventLogger.LogType.ERR, clsQUAVOVEXEventLogger.LogTargets.DB, ex.Message & ex.StackTrace)
            End If
        Finally
        End Try

    End Sub

    ''' <summary>
    ''' Loads unit i's control configuration into UnitIni(i), first ensuring that the file and the
    ''' calibration backup exist. Numeric keys fall back to fixed defaults when their value is not
    ''' numeric. Errors are only logged here, with no dialog.
    ''' </summary>
    Public Sub FillUnitIni(ByVal i As Integer)
        'Initalize and fill the UnitINI section array objects for loop, scale and controller sections of UNIT1.INI
        Dim iStart, iLen As Integer
        Dim sBuffer, sFile, sLoopFile, sKey, sLine, sIniFile, sCntl, sTMFC, sBKFile As String

        Dim sLoopBuffer As String = ""
        iStart = 0
        sBuffer = ""
        sLoopFile = ""
        sKey = ""
        sIniFile = ""
        sLine = ""
        sFile = ""
        sCntl = ""
        sTMFC = ""
        sBKFile = ""

        ' MsgFlag is shared across calls, so one warning dialog appears per pass over the units.
        ' Resetting it at unit 0 starts a new pass.
        If i = 0 Then
            MsgFlag = False
        End If

        Try
            If objControlBus IsNot Nothing Then
                Dim hwunit As B310CTRL.clsB310HdwModule
                Dim iVal As Integer
                ' The hardware check always reads module 4 of controller 0, whichever unit index
                ' is being loaded.
                hwunit = objControlBus.Controllers(0).HdwModules(4)
                ' Combines two digital inputs into a value from 0 to 3. For example, DI0=1 and
                ' DI1=0 give 1, while both inputs on give 3, the only value accepted without a
                ' warning.
                iVal = hwunit.DigitalIn(0) + (hwunit.DigitalIn(1) * 2)

                If iVal <> 3 AndAlso Not MsgFlag Then
                    MsgBox("Connected hardware is not configured as Disposable Fermentor", MsgBoxStyle.OkOnly, Nothing)
                    MsgFlag = True
                End If

                ' This always assigns unit 0's type, even when i is another unit.
                UnitIni(0).UnitType = 3 'Temp. set default to Disposable
            Else
                ' This dialog is not gated by MsgFlag, so it appears on every call when no
                ' controller object exists.
                MsgBox("Controller Object Not Found", MsgBoxStyle.OkOnly, Nothing)
            End If

            gsDefFile = READDRIVE & "DORVONIA\Locked\CGDisp50CONTROL.DEF"
            sCntl = "CONTROL" & i & ".CFG"
            sBKFile = "CalibrationBackup" & i & ".dat"

            ' A missing CONTROLi.CFG (for example CONTROL1.CFG for i=1) is copied from the
            ' disposable-fermentor default and sets DefaultStart. An existing file is checked by
            ' ValidateConfigFile instead.
            If UCase(Dir(WRITEDRIVE & "Active\" & sCntl, FileAttribute.Normal)) <> UCase(sCntl) Then
                DefaultStart = True
                If Not MsgFlag Then
                    MsgBox("Unit " & i & " INI file Not Found. Defaulting to Original Settings...", MsgBoxStyle.Information, "ERROR-Loading INI File")
                    MsgFlag = True
                End If
                FileCopy(gsDefFile, WRITEDRIVE & "Active\" & sCntl)
                FlushFileToDisk(WRITEDRIVE & "Active\" & sCntl)
            Else
                'data file not valid
                ValidateConfigFile(i)
            End If

            ' An existing backup is treated as the source of truth and restored into the working
            ' calibration, and CleanStartFlag is cleared. A missing backup means a first start, so
            ' the current calibration is copied out to create the backup.
            If File.Exists(WRITEDRIVE & "Active\" & sBKFile) Then
                RetrieveTMFCCalBackup(i)
                RetrieveBF510Backup(i)
                RetrieveLoopCalBackup(i)
                CleanStartFlag = False
            Else
                CopyTMFCCalToBackup(i)
                CopyBF510ToBackup(i)
                CopyLoopCalToBackup(i)
                CleanStartFlag = True
            End If

            ' By this point the active control file exists, either found or just copied from the
            ' default.
            sIniFile = LoadIniFile(WRITEDRIVE & "Active\" & sCntl)

            'Read the Controller section
            sKey = "[CONTROLLER]"
            iStart = InStr(sIniFile, sKey)
            If iStart = 0 Then
                MsgBox("Config File Error", MsgBoxStyle.Critical, "ERROR - CONTROLLER Section Not Found")
                Exit Sub
            End If

            ' Same header-offset slicing as in FillMainIni: the body starts after "[CONTROLLER]"
            ' and its CR LF pair.
            iLen = Len(sIniFile) - (iStart + Len(sKey) + 2)
            If iLen > 0 Then
                sLine = Mid(sIniFile, iStart + Len(sKey) + 2, iLen)
            Else
                sLine = ""
            End If

            UnitIni(i).UnitName = GetString(sLine, "UnitName")
            UnitIni(i).ControlMode = GetString(sLine, "ControlMode")
            UnitIni(i).CfgFileRev = GetString(sLine, "Revision")
            UnitIni(i).RecipeFile = GetString(sLine, "RecipeFile")
            UnitIni(i).AuxpHMode = GetString(sLine, "AuxpHMode")
            ' Each numeric key uses the same guard: IsNumeric first, then CInt or CSng, with a
            ' fixed default otherwise, so bad text never throws here.
            sBuffer = GetString(sLine, "VesselSize")
            If IsNumeric(sBuffer) Then
                UnitIni(i).VesselSize = CInt(sBuffer)
            Else
                UnitIni(i).VesselSize = 0
            End If
            sBuffer = GetString(sLine, "ScaleOption")
            If IsNumeric(sBuffer) Then
                UnitIni(i).ScaleOption = CInt(sBuffer)
            Else
                UnitIni(i).ScaleOption = 0
            End If
            sBuffer = GetString(sLine, "GasMixMode")
            If IsNumeric(sBuffer) Then
                UnitIni(i).GasMixMode = CInt(sBuffer)
            Else
                UnitIni(i).GasMixMode = 0
            End If
            ' The default of 32 matters to SetBioCmd, which pushes only addresses below 32 to the
            ' controller. An unset address therefore leaves the controller's own address in place.
            sBuffer = GetString(sLine, "ModbusAddress")
            If IsNumeric(sBuffer) Then
                UnitIni(i).ModbusAddress = CInt(sBuffer)
            Else
                UnitIni(i).ModbusAddress = 32
            End If

            sBuffer = GetString(sLine, "LastLoopNumber")
            If IsNumeric(sBuffer) Then
                UnitIni(i).LastLoopNumber = CInt(sBuffer)
            Else
                UnitIni(i).LastLoopNumber = 6
            End If

            sBuffer = GetString(sLine, "MixFlow")
            If IsNumeric(sBuffer) Then
                UnitIni(i).MixFlow = CSng(sBuffer)
            Else
                UnitIni(i).MixFlow = 5.0
            End If
            sBuffer = GetString(sLine, "MixMinFlow")
            If IsNumeric(sBuffer) Then
                UnitIni(i).MixMinFlow = CSng(sBuffer)
            Else
                UnitIni(i).MixMinFlow = 1.0
            End If
            sBuffer = GetString(sLine, "OverlayMix")
            If IsNumeric(sBuffer) Then
                UnitIni(i).OvlyMix = CInt(sBuffer)
            Else
                UnitIni(i).OvlyMix = 0
            End If
            sBuffer = GetString(sLine, "OverlayTMFC")
            If IsNumeric(sBuffer) Then
                UnitIni(i).OvlyTMFC = CInt(sBuffer)
            Else
                UnitIni(i).OvlyTMFC = 0
            End If

            sBuffer = GetString(sLine, "GasMixCycleTime")
            If IsNumeric(sBuffer) Then
                UnitIni(i).GasMixCycleTime = CInt(sBuffer)
            Else
                UnitIni(i).GasMixCycleTime = 120
            End If

            sBuffer = GetString(sLine, "GasMixOffTime")
            If IsNumeric(sBuffer) Then
                UnitIni(i).GasMixOffTime = CInt(sBuffer)
            Else
                UnitIni(i).GasMixOffTime = 0
            End If

            sBuffer = GetString(sLine, "OITLocked")
            If IsNumeric(sBuffer) Then
                UnitIni(i).OITLocked = CInt(sBuffer)
            Else
                UnitIni(i).OITLocked = 0
            End If

            sBuffer = GetString(sLine, "DOAgitCascLinearity")
            If IsNumeric(sBuffer) Then
                UnitIni(i).DOAgitCascLin = CSng(sBuffer)
            Else
                UnitIni(i).DOAgitCascLin = 0.5
            End If

            ' The SSpHPort value also fills TMFCRange. When it is not numeric, the port becomes 0
            ' and the range becomes 1.0.
            sBuffer = GetString(sLine, "SSpHPort")
            If IsNumeric(sBuffer) Then
                UnitIni(i).SSpHPort = CInt(sBuffer)
                UnitIni(i).TMFCRange = CInt(sBuffer)
            Else
                UnitIni(i).SSpHPort = 0
                UnitIni(i).TMFCRange = 1.0
            End If


            sBuffer = GetString(sLine, "SSDOPort")
            If IsNumeric(sBuffer) Then
                UnitIni(i).SSDOPort = CInt(sBuffer)
            Else
                UnitIni(i).SSDOPort = 0
            End If

            sBuffer = GetString(sLine, "ExhaustHtrOn")
            If IsNumeric(sBuffer) Then
                UnitIni(i).ExhaustHtrOn = CInt(sBuffer)
            Else
                UnitIni(i).ExhaustHtrOn = 0
            End If

            ' ReDim(4) gives five slots, 0 to 4, matching the loop below. Slot 0 holds the overlay
            ' controller and slots 1 to 4 hold the numbered ones.
            ReDim UnitIni(i).TMFCOffset(4)
            ReDim UnitIni(i).TMFCCalGain(4)
            ReDim UnitIni(i).TMFCZeroStd(4)

            ' Builds key names from h. For h=0 these are TMFCOvlOffset, TMFCOvlZeroStd and
            ' TMFCOvlCalGain, and for h=2 they are TMFC2Offset and so on.
            For h As Integer = 0 To 4
                If h = 0 Then
                    sTMFC = "Ovl"
                Else
                    sTMFC = h
                End If

                sBuffer = GetString(sLine, "TMFC" & sTMFC & "Offset")
                If IsNumeric(sBuffer) Then
                    UnitIni(i).TMFCOffset(h) = CInt(sBuffer)
                Else
                    UnitIni(i).TMFCOffset(h) = 0
                End If

                sBuffer = GetString(sLine, "TMFC" & sTMFC & "ZeroStd")
                If IsNumeric(sBuffer) Then
                    UnitIni(i).TMFCZeroStd(h) = CSng(sBuffer)
                Else
                    UnitIni(i).TMFCZeroStd(h) = 0.0
                End If
                sBuffer = GetString(sLine, "TMFC" & sTMFC & "CalGain")
                ' The calibration gain is stored as raw text with no numeric check, because its
                ' length is used below.
                UnitIni(i).TMFCCalGain(h) = sBuffer
                ' Only controller 1's gain text decides the type. For example, "1.000000" (8
                ' characters) gives Brooks, while "1.00" gives Burkert.
                If h = 1 Then
                    If Len(UnitIni(i).TMFCCalGain(h)) >= 8 Then
                        UnitIni(i).TMFCType = "Brooks"
                    Else
                        UnitIni(i).TMFCType = "Burkert"
                    End If
                End If
            Next
        Catch ex As Exception
            ' Any exception stops the remaining keys from loading, and it is logged without a
            ' dialog.
            If EvLogger IsNot Nothing Then
                EvLogger.LogEvent(clsQUAVOVEXEventLogger.LogType.ERR, clsQUAVOVEXEventLogger.LogTargets.DB, ex.Message & ex.StackTrace)
            End If
        Finally

        End Try

    End Sub

    ''' <summary>
    ''' Copies the loaded SCADA settings onto controller icont's SCADA port object. It does nothing
    ''' when there is no hardware or when that controller slot is empty.
    ''' </summary>
    Public Sub SetBioCmd(ByVal icont As Integer)
        Try
            Dim SCADAmode, useRTS As String

            If bHasHdw Then
                If objController(icont) Is Nothing = False Then
                    ' Addresses of 32 or more, including FillUnitIni's default, are not applied.
                    If UnitIni(icont).ModbusAddress < 32 Then
                        objController(icont).ModbusAddress = UnitIni(icont).ModbusAddress
                    End If

                    ' The protocol is always Modbus. Only mode 2 selects a socket connection,
                    ' while mode 1 and every other value select serial.
                    Select Case MainIni.SCADAMode
                        Case 1
                            SCADAmode = "Modbus"
                            useRTS = "Serial"
                        Case 2
                            SCADAmode = "Modbus"
                            useRTS = "Socket"
                        Case Else 'default to Serial Modbus
                            SCADAmode = "Modbus"
                            useRTS = "Serial"
                    End Select

                    ' Each property is written only when it differs, so properties that already
                    ' match are left unset.
                    If objController(icont).SCADAPortObj.SCADAMode <> SCADAmode Then
                        objController(icont).SCADAPortObj.SCADAMode = SCADAmode
                    End If

                    If objController(icont).SCADAPortObj.SCADACommPort <> MainIni.SCADACommPort Then
                        objController(icont).SCADAPortObj.SCADACommPort = MainIni.SCADACommPort
                    End If

                    If objController(icont).SCADAPortObj.SCADATCPPort <> MainIni.SCADATCPPort Then
                        objController(icont).SCADAPortObj.SCADATCPPort = MainIni.SCADATCPPort
                    End If

                    If objController(icont).SCADAPortObj.SCADAConnection <> useRTS Then
                        objController(icont).SCADAPortObj.SCADAConnection = useRTS
                    End If


                    ' SoftRTS is forced off on every call, whatever the mode.
                    objController(icont).SCADAPortObj.SoftRTS = False
                End If
            End If

        Catch ex As Exception
            MsgBox(ex.Message & vbCrLf & vbCrLf & ex.StackTrace, MsgBoxStyle.Critical, _
                   "ERROR:Module1-SetBioCmd")
            If EvLogger IsNot Nothing Then
                EvLogger.LogEvent(clsQUAVOVEXEventLogger.LogType.ERR, clsQUAVOVEXEventLogger.LogTargets.DB, ex.Message & ex.StackTrace)
            End If
        Finally

        End Try
    End Sub

    ''' <summary>
    ''' Replaces the value of the first occurrence of Sitem in the main configuration. If the active
    ''' file is missing, it edits the locked default path instead. The match is a plain substring
    ''' search over the whole file, not limited to a key name or section.
    ''' </summary>
    Public Sub SaveIniValue(ByVal Sitem As String, ByVal sNewValue As String)
        'Saves value to the main ini file.
        Dim iStart, iEnd As Integer
        Dim sFile, sKey, sLeft, sRight, sIniFile, sLine, sVal As String

        Dim sLoopBuffer As String = ""
        iStart = 0
        sKey = ""
        sIniFile = ""
        sLine = ""
        sFile = ""
        sLeft = ""
        sRight = ""
        sVal = ""

        Try
            sFile = WRITEDRIVE & "Active\DORVONIA.CFG"

            If UCase(Dir(sFile, FileAttribute.Normal)) <> "DORVONIA.CFG" Then
                sFile = READDRIVE & "DORVONIA\Locked\DORVONIA.DEF"
            End If

            sIniFile = LoadIniFile(sFile)

            sKey = Sitem
            ' The search starts from the key's position, so the first "=" after the key is taken
            ' as the start of its value.
            iStart = InStr(sIniFile, sKey)

            If iStart = 0 Then
                MsgBox(sKey & " not found.", MsgBoxStyle.Information, "ERROR - Loop Section Not Found")
                Exit Sub
            End If

            iStart = InStr(iStart, sIniFile, "=", CompareMethod.Binary)
            If iStart = 0 Then
                MsgBox("= not found", , Nothing)
                Exit Sub
            End If

            sKey = vbCrLf
            ' The value must end with CR LF. A value on a final line with no line break is
            ' reported and not written.
            iEnd = InStr(iStart, sIniFile, sKey, CompareMethod.Binary)
            If iEnd = 0 Then
                MsgBox("Invalid Filename!", MsgBoxStyle.Critical, "ERROR - Loop Section Not Found")
                Exit Sub
            End If

            ' Splices the file in three parts. For "A=5" CR LF "B=7" CR LF with item "B": the key
            ' is at 6, "=" at 7 and CR LF at 9. sLeft is the first 6 characters and sVal is "=7",
            ' so sRight is the last two characters. The result becomes "B=" followed by the new
            ' value.
            sLeft = Mid(sIniFile, 1, iStart - 1)
            sVal = Mid(sIniFile, iStart, iEnd - iStart)
            ' The length passed to Mid equals exactly the number of characters from iEnd to the
            ' end of the text.
            sRight = Mid(sIniFile, iEnd, Len(sIniFile) - (Len(sLeft) + Len(sVal)))
            sVal = "=" + sNewValue
            sLine = sLeft + sVal + sRight

            WriteTextFile(sFile, sLine, True)

        Catch ex As Exception
            MsgBox(ex.Message & vbCrLf & vbCrLf & ex.StackTrace, MsgBoxStyle.Critical, _
                   "ERROR:Module1-SaveINIValue")
            If EvLogger IsNot Nothing Then
                EvLogger.LogEvent(clsQUAVOVEXEventLogger.LogType.ERR, clsQUAVOVEXEventLogger.LogTargets.DB, ex.Message & ex.StackTrace)
            End If
        Finally

        End Try

    End Sub

    ''' <summary>
    ''' Works like SaveIniValue, but on CONTROLn.CFG for the given unit. A missing file is first
    ''' created from CONTROL.DEF and flushed, so the edit always lands in the active folder.
    ''' </summary>
    Public Sub SaveControlIniValue(ByVal Unit As Integer, ByVal Sitem As String, ByVal sNewValue As String)
        'Saves value to the unit's control ini file.
        Dim iStart, iEnd As Integer
        Dim sFile, sKey, sLeft, sRight, sIniFile, sLine, sVal As String

        Dim sLoopBuffer As String = ""
        iStart = 0
        sKey = ""
        sIniFile = ""
        sLine = ""
        sFile = ""
        sLeft = ""
        sRight = ""
        sVal = ""

        Try
            sFile = "CONTROL" & Unit & ".CFG"

            If UCase(Dir(WRITEDRIVE & "Active\" & sFile, FileAttribute.Normal)) <> sFile Then
                FileCopy(READDRIVE & "DORVONIA\Locked\CONTROL.DEF", WRITEDRIVE & "Active\" & sFile)
                FlushFileToDisk(WRITEDRIVE & "Active\" & sFile)
            End If

            sIniFile = LoadIniFile(WRITEDRIVE & "Active\" & sFile)

            sKey = Sitem
            iStart = InStr(sIniFile, sKey)
            If iStart = 0 Then
                MsgBox(sKey & " not found.", MsgBoxStyle.Information, "ERROR - Loop Section Not Found")
                Exit Sub
            End If
            iStart = InStr(iStart, sIniFile, "=", CompareMethod.Binary)
            If iStart = 0 Then
                MsgBox("= not found", , Nothing)
                Exit Sub
            End If

            sKey = vbCrLf
            iEnd = InStr(iStart, sIniFile, sKey, CompareMethod.Binary)
            If iEnd = 0 Then
                MsgBox("Invalid Filename!", MsgBoxStyle.Critical, "ERROR - Loop Section Not Found")
                Exit Sub
            End If

            sLeft = Mid(sIniFile, 1, iStart - 1)
            sVal = Mid(sIniFile, iStart, iEnd - iStart)
            sRight = Mid(sIniFile, iEnd, Len(sIniFile) - (Len(sLeft) + Len(sVal)))
            sVal = "=" + sNewValue
            sLine = sLeft + sVal + sRight

            WriteTextFile(WRITEDRIVE & "Active\" & sFile, sLine, True)

        Catch ex As Exception
            MsgBox(ex.Message & vbCrLf & vbCrLf & ex.StackTrace, MsgBoxStyle.Critical, _
                   "ERROR:Module1-SaveINIValue")
            If EvLogger IsNot Nothing Then
                EvLogger.LogEvent(clsQUAVOVEXEventLogger.LogType.ERR, clsQUAVOVEXEventLogger.LogTargets.DB, ex.Message & ex.StackTrace)
            End If
        Finally

        End Try

    End Sub


    ''' <summary>
    ''' Writes a fresh main configuration with fixed defaults. Any existing file at the same path is
    ''' moved aside to a .BAK copy first.
    ''' </summary>
    Public Sub CreateNewINIFile(ByVal sFile As String)
        'creates a new main ini file
        Dim iPos1, iPos2 As Integer

        Dim sBackfile As String = ""
        iPos1 = 0
        iPos2 = 0

        Dim sInitFile As String = ""
        Dim sNewFile As String = ""
        Dim sLoopFile As String = ""

        ' Default content is SCADA mode 1 (serial), COM 2 and TCP port 2000, closed by an [END]
        ' marker line.
        sInitFile = "[NBSMAIN]" + vbCrLf
        sInitFile += "Language=English" + vbCrLf
        sInitFile += "SCADAMode=1" + vbCrLf
        sInitFile += "SCADACommPort=2" + vbCrLf
        sInitFile += "SCADATCPPort=2000" + vbCrLf

        sNewFile = sInitFile + "[END]" + vbCrLf

        Try
            ' Path.ChangeExtension turns, for example, DORVONIA.CFG into DORVONIA.BAK in the same
            ' folder. The original is deleted only after the copy succeeds.
            If Dir(sFile, FileAttribute.Normal) <> "" Then
                sBackfile = Path.ChangeExtension(sFile, ".BAK")
                FileCopy(sFile, sBackfile)
                Kill(sFile)
            End If

            SaveIniFile(sFile, sNewFile)

        Catch ex As Exception
            MsgBox(ex.Message & vbCrLf & vbCrLf & ex.StackTrace, MsgBoxStyle.Critical, _
                   "ERROR:Module1-CreateNewINIFile")
            If EvLogger IsNot Nothing Then
                EvLogger.LogEvent(clsQUAVOVEXEventLogger.LogType.ERR, clsQUAVOVEXEventLogger.LogTargets.DB, ex.Message & ex.StackTrace)
            End If
        Finally

        End Try

    End Sub

    ''' <summary>
    ''' The value arrives as text and is converted with CInt only for the live loop. A non-numeric
    ''' value therefore throws before the database save when hardware is present, but is saved
    ''' unchanged when it is not.
    ''' </summary>
    Public Sub ChangeLoopOutputAction(ByVal iUnit As Integer, ByVal iLoop As Integer, ByVal iValue As String)
        Dim Dbcomp As String = "OutputAction"

        Try

            If bHasHdw Then
                goLoops(iUnit, iLoop).OutputAction = CInt(iValue)
            End If

            SaveDBValue(iUnit, iLoop, Dbcomp, iValue, True)

        Catch ex As Exception
            MsgBox(ex.Message & vbCrLf & vbCrLf & ex.StackTrace, MsgBoxStyle.Critical, _
                   "ERROR:Module1-ChgLoopOutAction")
            If EvLogger IsNot Nothing Then
                EvLogger.LogEvent(clsQUAVOVEXEventLogger.LogType.ERR, clsQUAVOVEXEventLogger.LogTargets.DB, ex.Message & ex.StackTrace)
            End If
        Finally

        End Try
    End Sub

    ''' <summary>
    ''' Saves only to the database and never touches a live loop. The caller's Flush flag is passed
    ''' straight to SaveDBValue.
    ''' </summary>
    Public Sub ChangeLoopOutputType(ByVal iUnit As Integer, ByVal iLoop As Integer, ByVal idx As Integer, ByVal iValue As String, ByVal Flush As Boolean)
        Try
            Dim Dbcomp, DbcompTot As String
            Dbcomp = "OutputType"

            ' An idx of 0 selects OutputTypeA, and any other index, including negative ones,
            ' selects OutputTypeB.
            If idx = 0 Then
                DbcompTot = Dbcomp & "A"
            Else
                DbcompTot = Dbcomp & "B"
            End If

            SaveDBValue(iUnit, iLoop, DbcompTot, iValue, Flush)

        Catch ex As Exception
            MsgBox(ex.Message & vbCrLf & vbCrLf & ex.StackTrace, MsgBoxStyle.Critical, _
                   "ERROR:Module1-ChgLoopOutType")
            If EvLogger IsNot Nothing Then
                EvLogger.LogEvent(clsQUAVOVEXEventLogger.LogType.ERR, clsQUAVOVEXEventLogger.LogTargets.DB, ex.Message & ex.StackTrace)
            End If
        Finally

        End Try
    End Sub

#End Region

End Module
End Namespace
