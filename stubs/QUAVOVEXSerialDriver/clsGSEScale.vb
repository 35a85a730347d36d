' Stand-in for the maker's RS-232 weighing scale driver (serial driver library, not available).
' No scale is attached here: the load cell's raw reading is the number in a text file that a
' user edits (environment variable GSESCALE_WEIGHTFILE, default GSEScale.txt beside this
' assembly). Uncalibrated (zero 0, gain 1) the raw reading reads as kilograms. Saved settings
' and calibration live in GSESCALE_SETTINGS (default GSEScale.ini beside the weight file).
Namespace B310CTRL
    Public Class clsGSEScale

        ' Units codes as the scale takes them: 1 lb, 2 kg, 3 g (factor from kilograms)
        Private Shared ReadOnly msUnitNames() As String = {"", "lb", "kg", "g"}
        Private Shared ReadOnly mdUnitFactor() As Double = {1.0, 2.2046226, 1.0, 1000.0}

        ' Scale menu: groups of items, each item with the values Sel steps through
        Private Shared ReadOnly msGroups() As String = {"CONFIG", "OPTIONS"}
        Private Shared ReadOnly msItems()() As String = {New String() {"DEC PL", "FULL SC", "RESOL", "UNITS"}, New String() {"HI RES", "CABLE"}}
        Private Shared ReadOnly miChoices()() As Integer = {New Integer() {0, 1, 2, 3, 4}, New Integer() {5, 10, 25, 50, 100}, New Integer() {1, 2, 5, 10, 20, 50}, New Integer() {1, 2, 3}, New Integer() {0, 1}, New Integer() {0, 1}}

        Private ReadOnly moLock As New Object
        Private msWeightFile As String
        Private msSettingsFile As String
        Private msStatus As String = "Inactive"
        Private mdRaw As Double             ' last raw reading of the load cell
        Private mdCalZeroRaw As Double = 0  ' raw reading of the empty platform
        Private mdCalGain As Double = 1     ' kilograms per raw unit
        Private mdZeroOffset As Double      ' push-button zero (kg)
        Private mdTare As Double            ' tare (kg)
        ' Settings in menu order: decimal places, full scale, resolution, units, hi-res, cable
        Private miSetting() As Integer = {3, 25, 1, 2, 0, 0}
        Private mbMenuMode As Boolean
        Private miGroup As Integer
        Private miItem As Integer
        Private mbEditing As Boolean
        Private miPending As Integer

        ' No port opens here, so the port, baud and mode are not kept.
        Public Sub New(ByVal CommPort As Integer, ByVal Baud As Integer, ByVal Mode As Integer)
            msWeightFile = Environment.GetEnvironmentVariable("GSESCALE_WEIGHTFILE")
            If msWeightFile = "" Then
                msWeightFile = IO.Path.Combine(IO.Path.GetDirectoryName(GetType(clsGSEScale).Assembly.Location), "GSEScale.txt")
            End If
            msSettingsFile = Environment.GetEnvironmentVariable("GSESCALE_SETTINGS")
            If msSettingsFile = "" Then
                msSettingsFile = IO.Path.Combine(IO.Path.GetDirectoryName(msWeightFile), "GSEScale.ini")
            End If
            LoadSettings()
            ReadScale()
        End Sub

        ''' <summary>
        ''' Net weight in the scale's units, rounded to its decimal places and resolution. In menu
        ''' mode the scale sends no weights, so the last one stays.
        ''' </summary>
        Public ReadOnly Property Weight As Single
            Get
                SyncLock moLock
                    ReadScale()
                    Dim iDec As Integer = miSetting(0) + miSetting(4)
                    Dim dStep As Double = Math.Max(miSetting(2), 1) / 10 ^ iDec
                    Dim dNet As Double = (GrossKg() - mdTare) * mdUnitFactor(miSetting(3))
                    Return CSng(Math.Round(Math.Round(dNet / dStep) * dStep, iDec))
                End SyncLock
            End Get
        End Property

        ''' <summary>"Active" while the weight file gives a reading, "MenuMode" in the menu.</summary>
        Public ReadOnly Property Status As String
            Get
                SyncLock moLock
                    ReadScale()
                    Return msStatus
                End SyncLock
            End Get
        End Property

        ''' <summary>The scale's display while in the menu: group, item and value.</summary>
        Public ReadOnly Property RawMenuDisplay As String
            Get
                SyncLock moLock
                    If Not mbMenuMode Then Return ""
                    Dim iIdx As Integer = SettingIndex()
                    Dim sValue As String
                    If mbEditing Then
                        sValue = "[" & ValueText(iIdx, miPending) & "]"
                    Else
                        sValue = ValueText(iIdx, miSetting(iIdx))
                    End If
                    Return msGroups(miGroup) & " " & msItems(miGroup)(miItem) & " " & sValue
                End SyncLock
            End Get
        End Property

        Public Sub Tare()
            SyncLock moLock
                ReadScale()
                mdTare = GrossKg()
            End SyncLock
        End Sub

        ' Zero sets the gross weight to 0 and clears the tare.
        Public Sub Zero()
            SyncLock moLock
                ReadScale()
                mdZeroOffset = (mdRaw - mdCalZeroRaw) * mdCalGain
                mdTare = 0
            End SyncLock
        End Sub

        ' The present raw reading becomes the calibrated zero.
        Public Sub CalZero()
            SyncLock moLock
                ReadScale()
                mdCalZeroRaw = mdRaw
                mdZeroOffset = 0
                mdTare = 0
            End SyncLock
        End Sub

        ' The present load is the given weight (in the scale's units).
        Public Sub CalSpan(ByVal Weight As Single)
            SyncLock moLock
                ReadScale()
                If mdRaw <> mdCalZeroRaw Then
                    mdCalGain = Weight / mdUnitFactor(miSetting(3)) / (mdRaw - mdCalZeroRaw)
                    mdZeroOffset = 0
                    mdTare = 0
                End If
            End SyncLock
        End Sub

        ''' <summary>Enters the menu, or leaves it and saves what was set there.</summary>
        Public Sub Setup()
            SyncLock moLock
                If mbMenuMode Then
                    mbMenuMode = False
                    msStatus = "Inactive"
                    SaveSettings()
                    ReadScale()
                Else
                    mbMenuMode = True
                    msStatus = "MenuMode"
                    miGroup = 0
                    miItem = 0
                    mbEditing = False
                End If
            End SyncLock
        End Sub

        ''' <summary>Menu keys: 2 Group, 3 Item, 4 Sel (next value while editing), 5 Edit, 6 OK.</summary>
        Public Sub MenuKey(ByVal Key As Integer)
            SyncLock moLock
                If Not mbMenuMode Then Exit Sub
                Dim iIdx As Integer = SettingIndex()
                Select Case Key
                    Case 2
                        miGroup = (miGroup + 1) Mod msGroups.Length
                        miItem = 0
                        mbEditing = False
                    Case 3
                        miItem = (miItem + 1) Mod msItems(miGroup).Length
                        mbEditing = False
                    Case 4
                        If mbEditing Then
                            Dim iPos As Integer = Array.IndexOf(miChoices(iIdx), miPending)
                            miPending = miChoices(iIdx)((iPos + 1) Mod miChoices(iIdx).Length)
                        End If
                    Case 5
                        mbEditing = Not mbEditing
                        miPending = miSetting(iIdx)
                    Case 6
                        If mbEditing Then
                            miSetting(iIdx) = miPending
                            mbEditing = False
                        End If
                End Select
            End SyncLock
        End Sub

        Public Sub SetDecimalPlaces(ByVal Value As Integer)
            SetValue(0, Value)
        End Sub

        Public Sub SetFullScale(ByVal Value As Integer)
            SetValue(1, Value)
        End Sub

        Public Sub SetResolution(ByVal Value As Integer)
            SetValue(2, Value)
        End Sub

        Public Sub SetUnits(ByVal Value As Integer)
            SetValue(3, Value)
        End Sub

        Public Sub SetHiResMode(ByVal Value As Integer)
            SetValue(4, Value)
        End Sub

        Public Sub SetCableMode(ByVal Value As Integer)
            SetValue(5, Value)
        End Sub

        ''' <summary>Writes calibration and settings to the settings file.</summary>
        Public Sub SaveSettings()
            SyncLock moLock
                Try
                    Dim inv As Globalization.CultureInfo = Globalization.CultureInfo.InvariantCulture
                    IO.File.WriteAllText(msSettingsFile, _
                        "CalZero=" & mdCalZeroRaw.ToString("R", inv) & vbCrLf & _
                        "CalGain=" & mdCalGain.ToString("R", inv) & vbCrLf & _
                        "DecimalPlaces=" & miSetting(0) & vbCrLf & _
                        "FullScale=" & miSetting(1) & vbCrLf & _
                        "Resolution=" & miSetting(2) & vbCrLf & _
                        "Units=" & miSetting(3) & vbCrLf & _
                        "HiResMode=" & miSetting(4) & vbCrLf & _
                        "CableMode=" & miSetting(5) & vbCrLf)
                Catch ex As Exception
                    msStatus = "Error"
                End Try
            End SyncLock
        End Sub

        Public Sub Dispose()
            SyncLock moLock
                mbMenuMode = False
                msStatus = "Closed"
                msWeightFile = ""
            End SyncLock
        End Sub

        ' Reads the raw reading unless in the menu or closed; the status tells whether it answered.
        Private Sub ReadScale()
            If mbMenuMode Or msWeightFile = "" Then Exit Sub
            Dim dValue As Double
            Try
                If Double.TryParse(IO.File.ReadAllText(msWeightFile).Trim(), Globalization.NumberStyles.Float, _
                    Globalization.CultureInfo.InvariantCulture, dValue) Then
                    mdRaw = dValue
                    msStatus = "Active"
                Else
                    msStatus = "Error"
                End If
            Catch ex As Exception
                msStatus = "No Response"
            End Try
        End Sub

        Private Function GrossKg() As Double
            Return (mdRaw - mdCalZeroRaw) * mdCalGain - mdZeroOffset
        End Function

        Private Function SettingIndex() As Integer
            If miGroup = 0 Then Return miItem
            Return 4 + miItem
        End Function

        Private Function ValueText(ByVal Index As Integer, ByVal Value As Integer) As String
            If Index = 3 Then Return msUnitNames(Value)
            If Index = 4 Then Return IIf(Value = 0, "OFF", "ON")
            If Index = 5 Then Return IIf(Value = 0, "STD", "500FT")
            Return CStr(Value)
        End Function

        ' A value the scale does not offer is refused, as the scale would.
        Private Sub SetValue(ByVal Index As Integer, ByVal Value As Integer)
            SyncLock moLock
                If Array.IndexOf(miChoices(Index), Value) >= 0 Then miSetting(Index) = Value
            End SyncLock
        End Sub

        Private Sub LoadSettings()
            Try
                If Not IO.File.Exists(msSettingsFile) Then Exit Sub
                Dim sKeys() As String = {"DecimalPlaces", "FullScale", "Resolution", "Units", "HiResMode", "CableMode"}
                For Each sLine As String In IO.File.ReadAllLines(msSettingsFile)
                    Dim iEq As Integer = sLine.IndexOf("="c)
                    If iEq > 0 Then
                        Dim sKey As String = sLine.Substring(0, iEq).Trim()
                        Dim dValue As Double = Val(sLine.Substring(iEq + 1))
                        If sKey = "CalZero" Then mdCalZeroRaw = dValue
                        If sKey = "CalGain" Then mdCalGain = dValue
                        Dim iIdx As Integer = Array.IndexOf(sKeys, sKey)
                        If iIdx >= 0 Then SetValue(iIdx, CInt(dValue))
                    End If
                Next
            Catch ex As Exception
                msStatus = "Error"
            End Try
        End Sub

    End Class
End Namespace
