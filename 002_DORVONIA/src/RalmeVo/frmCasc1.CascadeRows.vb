' Sets up and saves the cascade links on a form with five rows, where each row pairs a target loop
' with the source loop chosen in cboLpFrom. FillAllcasc1 copies the working unit's loops from
' goLoops into AllCasc and turns each stored gain and offset into an output range. FillLpFrom and
' FillRow then read only that copy to fill the source combo and the row boxes. SaveCasc goes the
' other way: it turns a row's output range back into a gain and offset and writes them through the
' ChangeCasc calls. WrkgUnit, the row loop fields iLp1 to ilp5 and iLpFrom are shared by these
' methods, so AllCasc has to be filled before the fill and save methods can show or save anything
' meaningful.
Imports B310CTRL

Namespace RalmeVo
Partial Public Class frmCasc1
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Selects the cboLpFrom entry whose LoopName equals the name of loop FromLp on the working
    ''' unit. An index outside 0 to MAXSET-1 looks for the localized NONE text instead. The scan
    ''' does not stop at a match, so with duplicate names the last one wins, and when nothing
    ''' matches the current selection stays as it was.
    ''' </summary>
    Public Sub SetFromLp(ByVal FromLp As Integer)
        Dim i As Integer
        Dim strItem As String
        'From combo box

        If FromLp >= 0 And FromLp < MAXSET Then
            strItem = goLoops(WrkgUnit, FromLp).LpName
        Else
            strItem = RM.Rs("NONE")
        End If
        ' Matching is by name, not by position, because the combo holds only the loops that
        ' FillLpFrom accepted, so a combo index is not a loop number.
        For i = 0 To cboLpFrom.Items.Count - 1
            If cboLpFrom.Items.Item(i).LoopName = strItem Then
                cboLpFrom.SelectedIndex = i
            End If
        Next i
    End Sub

    Private Sub frmCasc1_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load

        Try

            ' When a logger exists, every load of the form is written to the file log.
            If Not EvLogger Is Nothing Then EvLogger.LogEvent(clsQUAVOVEXEventLogger.LogType.TrackCalled, clsQUAVOVEXEventLogger.LogTargets.File, "frmCasc1 Load")

            Me.BackColor = clrFormBack
            ' SetFromLp, SaveCasc, FillAllcasc1 and FillRow all read WrkgUnit for their goLoops
            ' lookups, ChangeCasc writes or FormatDecimal calls, so it has to be set here before
            ' any of them run.
            WrkgUnit = UnitNumber
            PositionScreen(Me)
            ' The panel sits 5 pixels in from the top-left corner and is 20 pixels smaller than
            ' the form in each direction.
            Pnlcasc.Width = Width - 20
            Pnlcasc.Height = Height - 20
            Pnlcasc.Top = 5
            Pnlcasc.Left = 5
            Panel1.Visible = True
            Panel2.Visible = True
            Panel3.Visible = True
            Panel4.Visible = True
            Panel5.Visible = True
            Pnlcasc.Visible = True


        Catch excep As System.Exception
            ' The exception is caught, so loading goes on after the message box. The same text and
            ' stack trace are also logged when a logger exists.
            MsgBox(excep.Message & vbCrLf & vbCrLf & excep.StackTrace, MsgBoxStyle.Critical, "ERROR:Cascade-Load")
            If Not EvLogger Is Nothing Then EvLogger.LogEvent(clsQUAVOVEXEventLogger.LogType.ErrorsAndWarnings, clsQUAVOVEXEventLogger.LogTargets.File, excep.Message & excep.StackTrace)
        Finally
        End Try

    End Sub


    ''' <summary>
    ''' Writes the cascade settings of row idx (1 to 5) for its target loop. It takes the row's
    ''' values from AllCasc and turns the output range into a gain and offset. It writes nothing if
    ''' the O2/N2 pairing checks fail.
    ''' </summary>
    Private Sub SaveCasc(ByVal idx As Integer)
        Dim LpAct As Boolean
        Dim MaxOutput As Double
        Dim MinOutput As Double
        Dim MaxSetpt As Double
        Dim MinSetpt As Double

        Dim Gain As Double
        Dim Offset As Double
        Dim i As Integer
        Dim iLpLin As Integer
        Dim iEn As Integer
        Dim iLp As Integer
        Dim LpCasc As LpItems = New LpItems

        LpAct = False
        iLpLin = 0
        iEn = 0

        Try
            Select Case idx
                Case 1
                    iLp = iLp1
                Case 2
                    iLp = ilp2
                Case 3
                    iLp = ilp3
                Case 4
                    iLp = ilp4
                Case 5
                    iLp = ilp5
            End Select

            If iLp > MINOUT Then Exit Sub 'no loop selected, so do nothing


            ' The values saved are the ones AllCasc holds for the loop, not the text shown in the
            ' row's boxes.
            For i = 0 To MINOUT
                If iLp = AllCasc(i).LoopNumber Then
                    LpAct = AllCasc(i).LoopActive
                    ' The Boolean LoopActive becomes the 0/1 value that ChangeCascEnable receives
                    ' at the end.
                    If LpAct Then iEn = 1 Else iEn = 0
                    MinSetpt = AllCasc(i).MinSet
                    MaxSetpt = AllCasc(i).MaxSet
                    MinOutput = AllCasc(i).MinOut
                    MaxOutput = AllCasc(i).MaxOut
                    Dim OutSpan As Single
                    ' OutSpan is the width of the output range without its sign. The order of Min
                    ' and Max is kept, so a reversed range (Min above Max) gives a negative gain
                    ' below.
                    If MaxOutput > MinOutput Then
                        OutSpan = MaxOutput - MinOutput
                    Else
                        OutSpan = MinOutput - MaxOutput
                    End If
                    ' A span under 1 would give a very large gain or divide by zero, so Max is set
                    ' to Min + 1. If that goes past 100 the range becomes 99 to 100. Example: Min
                    ' 40, Max 40.5 becomes 40 to 41 with gain 100.
                    If OutSpan < 1 Then
                        MaxOutput = MinOutput + 1
                        If MaxOutput > 100 Then
                            MaxOutput = 100
                            MinOutput = 99
                        End If
                    End If

                    ' Gain stretches the output range onto 0 to 100. Min 20, Max 70 gives Gain 2
                    ' and Offset 20, and Min 80, Max 30 gives Gain -2 and Offset 80. FillAllcasc1
                    ' reverses this (100 / 2 + 20 = 70).
                    Gain = 100 / (MaxOutput - MinOutput)
                    Offset = MinOutput
                    Exit For
                End If

            Next i

            'check for an O2 or N2 loop.
            If UnitIni(0).NumTMFCs = 3 Then
                ' This check runs only when UnitIni(0).NumTMFCs is 3, and it looks up loops on
                ' unit 0. When the target is the O2 flow loop, the N2 loop must have the same
                ' source, and the two cascaded setpoints must never both be above zero.
                If goLoops(0, iLp).LpName = "O2Flo  (2)" Then
                    For i = 0 To MINOUT
                        If goLoops(0, i).LpName = "N2Flo  (3)" Then
                            ' The partner counts as cascaded from another loop only when its
                            ' CascadeFrom is 0 or more and differs from iLpFrom. A negative
                            ' CascadeFrom means it has no source, so any source passes. On failure
                            ' the target's limits, offset and gain are reset to 0, 5, 0 and 1, and
                            ' nothing else is written.
                            If goLoops(0, i).CascadeFrom <> iLpFrom And goLoops(0, i).CascadeFrom >= 0 Then
                                MsgBox("O2 and N2 must be cascaded from the same loop.", MsgBoxStyle.OkOnly, "CG BLU")
                                ChangeCascMinSet(WrkgUnit, iLp, 0)
                                ChangeCascMaxSet(WrkgUnit, iLp, 5)
                                ChangeCascOffset(WrkgUnit, iLp, 0)
                                ChangeCascGain(WrkgUnit, iLp, 1)
                                Exit Sub
                            End If
                            Dim loCasc2 As Double
                            Dim hiCasc2 As Double
                            Dim gainCasc2 As Double
                            Dim offCasc2 As Double
                            loCasc2 = goLoops(0, i).CascadeLoLim
                            hiCasc2 = goLoops(0, i).CascadeHiLim
                            offCasc2 = goLoops(0, i).CascadeOffset
                            gainCasc2 = goLoops(0, i).CascadeGain
                            ' Compares this row's new limits, offset and gain with the partner's
                            ' stored ones. On overlap, the target is also detached (CascadeFrom
                            ' set to -1) before the same reset.
                            If TestForCascOverlap(MinSetpt, MaxSetpt, Offset, Gain, loCasc2, hiCasc2, offCasc2, gainCasc2) Then
                                MsgBox("O2 and N2 setpoints cannot be non-zero at the same time.", MsgBoxStyle.OkOnly, "CGBLU")
                                ChangeCascFrom(WrkgUnit, iLp, -1)
                                ChangeCascMinSet(WrkgUnit, iLp, 0)
                                ChangeCascMaxSet(WrkgUnit, iLp, 5)
                                ChangeCascOffset(WrkgUnit, iLp, 0)
                                ChangeCascGain(WrkgUnit, iLp, 1)
                                Exit Sub
                            End If
                            ' Only the first loop with the partner's name is checked.
                            Exit For
                        End If
                    Next i
                ElseIf goLoops(0, iLp).LpName = "N2Flo  (3)" Then
                    For i = 0 To MINOUT
                        If goLoops(0, i).LpName = "O2Flo  (2)" Then
                            If goLoops(0, i).CascadeFrom <> iLpFrom And goLoops(0, i).CascadeFrom >= 0 Then
                                MsgBox("O2 and N2 must be cascaded from the same loop.", MsgBoxStyle.OkOnly, "CG BLU")
                                ChangeCascMinSet(WrkgUnit, iLp, 0)
                                ChangeCascMaxSet(WrkgUnit, iLp, 5)
                                ChangeCascOffset(WrkgUnit, iLp, 0)
                                ChangeCascGain(WrkgUnit, iLp, -1)
                                Exit Sub
                            End If
                            Dim loCasc2 As Double
                            Dim hiCasc2 As Double
                            Dim gainCasc2 As Double
                            Dim offCasc2 As Double
                            loCasc2 = goLoops(0, i).CascadeLoLim
                            hiCasc2 = goLoops(0, i).CascadeHiLim
                            offCasc2 = goLoops(0, i).CascadeOffset
                            gainCasc2 = goLoops(0, i).CascadeGain
                            If TestForCascOverlap(MinSetpt, MaxSetpt, Offset, Gain, loCasc2, hiCasc2, offCasc2, gainCasc2) Then
                                MsgBox("O2 and N2 setpoints cannot be non-zero at the same time.", MsgBoxStyle.OkOnly, "CGBLU")
                                ChangeCascFrom(WrkgUnit, iLp, -1)
                                ChangeCascMinSet(WrkgUnit, iLp, 0)
                                ChangeCascMaxSet(WrkgUnit, iLp, 5)
                                ChangeCascOffset(WrkgUnit, iLp, 0)
                                ChangeCascGain(WrkgUnit, iLp, -1)
                                Exit Sub
                            End If
                            Exit For
                        End If
                    Next i
                End If
            End If

            ' The linear flag is 0 only when both the source and the target are analog loops. Any
            ' other pair gets 1.
            If goLoops(WrkgUnit, iLpFrom).LoopType = clsB310Loop.LpType.LT_ANALOG And goLoops(WrkgUnit, iLp).LoopType = clsB310Loop.LpType.LT_ANALOG Then
                iLpLin = 0
            Else
                iLpLin = 1
            End If

            ' The writes go to the target loop iLp on the working unit. ChangeCascEnable also
            ' receives the source loop along with the 0/1 enable flag.
            ChangeCascFrom(WrkgUnit, iLp, iLpFrom)
            ChangeCascMinSet(WrkgUnit, iLp, MinSetpt)
            ChangeCascMaxSet(WrkgUnit, iLp, MaxSetpt)
            ChangeCascOffset(WrkgUnit, iLp, Offset)
            ChangeCascGain(WrkgUnit, iLp, Gain)
            ChangeCascLinear(WrkgUnit, iLp, iLpLin)
            ChangeCascEnable(WrkgUnit, iLp, iLpFrom, iEn)

        Catch excep As System.Exception
            ' An exception partway through leaves the ChangeCasc writes already made in place.
            MsgBox(excep.Message & vbCrLf & vbCrLf & excep.StackTrace, MsgBoxStyle.Critical, "ERROR:Cascade-SaveCasc")
            If Not EvLogger Is Nothing Then EvLogger.LogEvent(clsQUAVOVEXEventLogger.LogType.ErrorsAndWarnings, clsQUAVOVEXEventLogger.LogTargets.File, excep.Message & excep.StackTrace)
        Finally
        End Try
    End Sub

    ''' <summary>
    ''' Returns True if two cascaded loops can both have a setpoint above zero for the same driving
    ''' value. It steps i from -100 to 100 by 1 and computes each setpoint as Min + (Max - Min) * (i
    ''' - Off) * 0.01 * Gain, without clamping it to its limits. Example: both Min 0, Max 10, Offset
    ''' 0, gains 1 and -1. Loop 1 is positive only for i above 0 and loop 2 only below 0, and both
    ''' are 0 at i = 0, so the result is False. With loop 2's offset at 10, i = 5 gives 0.5 and 0.5,
    ''' so the result is True.
    ''' </summary>
    Private Function TestForCascOverlap(ByVal Lp1Min As Double, ByVal Lp1Max As Double, ByVal Lp1Off As Double, ByVal Lp1Gain As Double, ByVal Lp2Min As Double, ByVal Lp2Max As Double, ByVal Lp2Off As Double, ByVal Lp2Gain As Double) As Boolean
        'test from -100 output to 100 output.
        Dim i As Integer
        Dim Lp1SetPoint As Double
        Dim Lp2SetPoint As Double

        For i = -100 To 100
            ' A zero gain keeps a setpoint fixed at its Min, so a Min above zero counts as
            ' positive at every i.
            Lp1SetPoint = Lp1Min + (Lp1Max - Lp1Min) * (i - Lp1Off) * 0.01 * Lp1Gain
            Lp2SetPoint = Lp2Min + (Lp2Max - Lp2Min) * (i - Lp2Off) * 0.01 * Lp2Gain
            If Lp1SetPoint > 0 And Lp2SetPoint > 0 Then Return True
        Next
        Return False

    End Function

    ''' <summary>
    ''' Sets the row headers from localized strings and draws the five enable buttons in unselected
    ''' colors. FillRow recolors each button later according to its loop.
    ''' </summary>
    Private Sub FillControls()
        Try
            sLabels(0) = RM.Rs("STSP")
            sLabels(2) = RM.Rs("ENDSP")
            ' The output headers get an "@ " prefix, so each one reads as the output value at
            ' which the setpoint header before it applies.
            sLabels(1) = "@ " & RM.Rs("STOU")
            sLabels(3) = "@ " & RM.Rs("ENDOU")
            sLabels(4) = RM.Rs("EN") 'Enable
            sLabels(5) = RM.Rs("LPS") 'Loop
            lblMinSet.Text = sLabels(0)
            lblMinOut.Text = sLabels(1)
            lblMaxSet.Text = sLabels(2)
            lblMaxOut.Text = sLabels(3)
            lblLoop.Text = sLabels(5)
            lblEnable.Text = sLabels(4)

            cmdActive1.BackColor = clrCmdBack
            cmdActive1.ForeColor = clrCmdFore

            cmdActive2.BackColor = clrCmdBack
            cmdActive2.ForeColor = clrCmdFore

            cmdActive3.BackColor = clrCmdBack
            cmdActive3.ForeColor = clrCmdFore

            cmdActive4.BackColor = clrCmdBack
            cmdActive4.ForeColor = clrCmdFore

            cmdActive5.BackColor = clrCmdBack
            cmdActive5.ForeColor = clrCmdFore

            lblCascFrom.Text = RM.Rs("CASFR")
            lblTo.Text = RM.Rs("CASTO")
        Catch excep As System.Exception
            MsgBox(excep.Message & vbCrLf & vbCrLf & excep.StackTrace, MsgBoxStyle.Critical, "ERROR:Cascade-FillControls")
            If Not EvLogger Is Nothing Then EvLogger.LogEvent(clsQUAVOVEXEventLogger.LogType.ErrorsAndWarnings, clsQUAVOVEXEventLogger.LogTargets.File, excep.Message & excep.StackTrace)
        Finally
        End Try
    End Sub
    ''' <summary>
    ''' Rebuilds AllCasc from goLoops for the working unit, one LpItems per loop from 0 to MINOUT,
    ''' and adds the NONE entry at index MAXSET. Each entry's LoopNumber and CboIdx equal its index.
    ''' </summary>
    Private Sub FillAllcasc1()
        Dim i As Integer
        Dim tempMax As Double
        Dim tempMin As Double
        Dim Lp1 As LpItems
        Dim Lp2 As LpItems

        Try
            i = 0

            For i = 0 To MINOUT
                Lp1 = New LpItems
                Lp1.LoopNumber = i
                Lp1.LoopName = goLoops(WrkgUnit, i).LpName
                Lp1.LoopType = goLoops(WrkgUnit, i).LoopType  'loop Type
                Lp1.MinSet = goLoops(WrkgUnit, i).CascadeLoLim
                Lp1.MaxSet = goLoops(WrkgUnit, i).CascadeHiLim
                Lp1.CascGain = goLoops(WrkgUnit, i).CascadeGain
                Lp1.casclinear = goLoops(WrkgUnit, i).CascLinear
                Lp1.CascOffset = goLoops(WrkgUnit, i).CascadeOffset
                Lp1.OutDevA = goLoops(WrkgUnit, i).OutputADevice
                Lp1.InpDev = goLoops(WrkgUnit, i).InputDevice 'input Device
                Lp1.InpType = goLoops(WrkgUnit, i).InputType 'input Type //INPT
                Lp1.OutAType = goLoops(WrkgUnit, i).OutputTypeA 'output Type A //OUTT
                ' LoopActive follows CascadeEnable. SaveCasc turns it back into the 0/1 enable
                ' flag.
                If goLoops(WrkgUnit, i).CascadeEnable = False Then
                    Lp1.LoopActive = False
                Else
                    Lp1.LoopActive = True
                End If
                Lp1.CboIdx = i
                If goLoops(WrkgUnit, i).Primary Then
                    Lp1.Primary = 1
                Else
                    Lp1.Primary = 0
                End If
                ' This reverses SaveCasc: MinOut is the offset and MaxOut is 100 / gain + offset.
                ' Gain 2, offset 20 gives 20 to 70, and gain -2, offset 80 gives 80 to 30. A zero
                ' gain cannot be reversed, so MaxOut is set to 100.
                tempMin = Lp1.CascOffset
                If Lp1.CascGain = 0 Then
                    tempMax = 100
                Else
                    tempMax = (100 / Lp1.CascGain) + Lp1.CascOffset
                End If
                Lp1.MaxOut = tempMax
                Lp1.MinOut = tempMin
                AllCasc(i) = Lp1
            Next

            ' The NONE entry's LoopNumber and CboIdx are both MAXSET, the value FillRow treats as
            ' a row with no loop. Its output range, LoopActive and device fields are not set here.
            Lp2 = New LpItems        'MUST add in NONE w/ #32 as index
            Lp2.LoopNumber = MAXSET
            Lp2.LoopName = RM.Rs("NONE")
            Lp2.LoopType = -1
            Lp2.MinSet = 0
            Lp2.MaxSet = 0
            Lp2.CascGain = 0
            Lp2.casclinear = 0
            Lp2.CascOffset = 0
            Lp2.Primary = 0
            Lp2.CboIdx = MAXSET
            AllCasc(MAXSET) = Lp2


        Catch excep As System.Exception
            MsgBox(excep.Message & vbCrLf & vbCrLf & excep.StackTrace, MsgBoxStyle.Critical, "ERROR:Cascade-FillAllCasc1")
            If Not EvLogger Is Nothing Then EvLogger.LogEvent(clsQUAVOVEXEventLogger.LogType.ErrorsAndWarnings, clsQUAVOVEXEventLogger.LogTargets.File, excep.Message & excep.StackTrace)
        Finally
        End Try
    End Sub
    ''' <summary>
    ''' Rebuilds the source combo from AllCasc, so FillAllcasc1 has to run first or the list
    ''' reflects stale or empty entries.
    ''' </summary>
    Private Sub FillLpFrom()

        Dim i As Integer
        Dim Lp As SimpleLpItems

        Try
            ' Clearing first means calling this again does not add the entries a second time.
            cboLpFrom.Items.Clear() 'to clear out before adding to it.


            For i = 0 To MINOUT
                ' Only these types can drive a cascade. A basic loop (the source types FillLp1 has
                ' follower lists for) named "ExhstHtr" is left
                ' out, and a pressure loop qualifies only when its input is a flow-cascade input.
                ' Only entries 0 to 31 are scanned, so NONE is not added here.
                If AllCasc(i).LoopType = clsB310Loop.LpType.LT_ANALOG _
                 Or AllCasc(i).LoopType = clsB310Loop.LpType.LT_ANALOG _
                 Or AllCasc(i).LoopType = clsB310Loop.LpType.LT_ANALOG _
                 Or AllCasc(i).LoopType = clsB310Loop.LpType.LT_ANALOG _
                 Or AllCasc(i).LoopType = clsB310Loop.LpType.LT_ANALOG _
                 Or ((AllCasc(i).LoopType = clsB310Loop.LpType.LT_TEMP Or AllCasc(i).LoopType = clsB310Loop.LpType.LT_AGIT _
                     Or AllCasc(i).LoopType = clsB310Loop.LpType.LT_PH Or AllCasc(i).LoopType = clsB310Loop.LpType.LT_DO _
                     Or AllCasc(i).LoopType = clsB310Loop.LpType.LT_GAS Or AllCasc(i).LoopType = clsB310Loop.LpType.LT_LEVEL) _
                     And AllCasc(i).LoopName <> "ExhstHtr") _
                 Or (AllCasc(i).LoopType = LpTypes.PressLoop And AllCasc(i).InpType = InTypes.FlowCascInput) Then

                    ' CboIdx stores the AllCasc index. It differs from the item's position in the
                    ' combo whenever a lower loop was filtered out.
                    Lp = New SimpleLpItems
                    Lp.LoopNumber = AllCasc(i).LoopNumber
                    Lp.LoopName = AllCasc(i).LoopName
                    Lp.CboIdx = i
                    cboLpFrom.Items.Add(Lp)

                End If
            Next

        Catch excep As System.Exception
            MsgBox(excep.Message & vbCrLf & vbCrLf & excep.StackTrace, MsgBoxStyle.Critical, "ERROR:Cascade-FillLpFrom")
            If Not EvLogger Is Nothing Then EvLogger.LogEvent(clsQUAVOVEXEventLogger.LogType.ErrorsAndWarnings, clsQUAVOVEXEventLogger.LogTargets.File, excep.Message & excep.StackTrace)
        Finally
        End Try
    End Sub

    ''' <summary>
    ''' Shows row idx (1 to 5) from AllCasc. Setpoints go through FormatDecimal and output limits
    ''' use one decimal. Any other idx changes nothing.
    ''' </summary>
    Private Sub FillRow(ByVal idx As Integer)
        Dim i As Integer
        Dim iLp As Integer
        'MAXSET = No Loop =  NO VALUE
        ' minset=no loop N/a
        iLp = MAXSET
        i = MAXSET

        Try
            Select Case idx
                Case 1
                    ' A row set to MAXSET has no loop. Its boxes are blanked, its button shows NO
                    ' in unselected colors, and Exit Sub leaves the whole method.
                    If iLp1 = MAXSET Then
                        'there is no loop
                        txtMinSet1.Text = ""
                        txtMaxSet1.Text = ""
                        txtMinOut1.Text = ""
                        txtMaxOut1.Text = ""
                        cmdActive1.ForeColor = clrCmdFore
                        cmdActive1.BackColor = clrCmdBack
                        cmdActive1.Text = RM.Rs("NO")
                        Exit Sub
                    End If

                    ' The scan does not stop at a match. If no entry has the row's loop number,
                    ' the boxes keep what they showed before.
                    For i = 0 To MINOUT
                        If AllCasc(i).LoopNumber = iLp1 Then
                            ' Setpoints are formatted per unit and loop, while outputs always use
                            ' "##0.0", so 70 shows as "70.0" and 0 as "0.0".
                            txtMinSet1.Text = FormatDecimal(WrkgUnit, iLp1, (AllCasc(i).MinSet))
                            txtMaxSet1.Text = FormatDecimal(WrkgUnit, iLp1, (AllCasc(i).MaxSet))
                            txtMinOut1.Text = Format(AllCasc(i).MinOut, "##0.0")
                            txtMaxOut1.Text = Format(AllCasc(i).MaxOut, "##0.0")
                            ' An active cascade shows YES in the selected colors. An inactive one
                            ' shows NO in the normal button colors.
                            If AllCasc(i).LoopActive = True Then
                                cmdActive1.ForeColor = clrcmdSelFore
                                cmdActive1.BackColor = clrCmdSelBack
                                cmdActive1.Text = RM.Rs("YES")
                            Else
                                cmdActive1.ForeColor = clrCmdFore
                                cmdActive1.BackColor = clrCmdBack
                                cmdActive1.Text = RM.Rs("NO")
                            End If

                        End If
                    Next

                ' Cases 2 to 5 repeat case 1 with that row's loop field and controls.
                Case 2
                    If (ilp2) = MAXSET Then 'if no loop clear setpts
                        txtMinSet2.Text = ""
                        txtMaxSet2.Text = ""
                        txtMinOut2.Text = ""
                        txtMaxOut2.Text = ""
                        cmdActive2.ForeColor = clrCmdFore
                        cmdActive2.BackColor = clrCmdBack
                        cmdActive2.Text = RM.Rs("NO")
                        Exit Sub
                    End If

                    For i = 0 To MINOUT
                        If AllCasc(i).LoopNumber = ilp2 Then
                            txtMinSet2.Text = FormatDecimal(WrkgUnit, ilp2, (AllCasc(i).MinSet))
                            txtMaxSet2.Text = FormatDecimal(WrkgUnit, ilp2, (AllCasc(i).MaxSet))
                            txtMinOut2.Text = Format(AllCasc(i).MinOut, "##0.0")
                            txtMaxOut2.Text = Format(AllCasc(i).MaxOut, "##0.0")
                            If AllCasc(i).LoopActive = True Then
                                cmdActive2.ForeColor = clrcmdSelFore
                                cmdActive2.BackColor = clrCmdSelBack
                                cmdActive2.Text = RM.Rs("YES")
                            Else
                                cmdActive2.ForeColor = clrCmdFore
                                cmdActive2.BackColor = clrCmdBack
                                cmdActive2.Text = RM.Rs("NO")
                            End If

                        End If
                    Next

                Case 3
                    If ilp3 = MAXSET Then 'if no loop clear setpts
                        txtMinSet3.Text = ""
                        txtMaxSet3.Text = ""
                        txtMinOut3.Text = ""
                        txtMaxOut3.Text = ""
                        cmdActive3.ForeColor = clrCmdFore
                        cmdActive3.BackColor = clrCmdBack
                        cmdActive3.Text = RM.Rs("NO")

                        Exit Sub
                    End If

                    For i = 0 To MINOUT
                        If AllCasc(i).LoopNumber = ilp3 Then
                            txtMinSet3.Text = FormatDecimal(WrkgUnit, ilp3, (AllCasc(i).MinSet))
                            txtMaxSet3.Text = FormatDecimal(WrkgUnit, ilp3, (AllCasc(i).MaxSet))
                            txtMinOut3.Text = Format(AllCasc(i).MinOut, "##0.0")
                            txtMaxOut3.Text = Format(AllCasc(i).MaxOut, "##0.0")
                            If AllCasc(i).LoopActive = True Then
                                cmdActive3.ForeColor = clrcmdSelFore
                                cmdActive3.BackColor = clrCmdSelBack
                                cmdActive3.Text = RM.Rs("YES")
                            Else
                                cmdActive3.ForeColor = clrCmdFore
                                cmdActive3.BackColor = clrCmdBack
                                cmdActive3.Text = RM.Rs("NO")
                            End If

                        End If
                    Next


                Case 4
                    If ilp4 = MAXSET Then 'if no loop clear setpts
                        txtMinSet4.Text = ""
                        txtMaxSet4.Text = ""
                        txtMinOut4.Text = ""
                        txtMaxOut4.Text = ""
                        cmdActive4.ForeColor = clrCmdFore
                        cmdActive4.BackColor = clrCmdBack
                        cmdActive4.Text = RM.Rs("NO")
                        Exit Sub
                    End If

                    For i = 0 To MINOUT
                        If AllCasc(i).LoopNumber = ilp4 Then
                            txtMinSet4.Text = FormatDecimal(WrkgUnit, ilp4, (AllCasc(i).MinSet))
                            txtMaxSet4.Text = FormatDecimal(WrkgUnit, ilp4, (AllCasc(i).MaxSet))
                            txtMinOut4.Text = Format(AllCasc(i).MinOut, "##0.0")
                            txtMaxOut4.Text = Format(AllCasc(i).MaxOut, "##0.0")
                            If AllCasc(i).LoopActive = True Then
                                cmdActive4.ForeColor = clrcmdSelFore
                                cmdActive4.BackColor = clrCmdSelBack
                                cmdActive4.Text = RM.Rs("YES")
                            Else
                                cmdActive4.ForeColor = clrCmdFore
                                cmdActive4.BackColor = clrCmdBack
                                cmdActive4.Text = RM.Rs("NO")
                            End If

                        End If
                    Next

                Case 5
                    If (ilp5) = MAXSET Then 'if no loop clear setpts
                        txtMinSet5.Text = ""
                        txtMaxSet5.Text = ""
                        txtMinOut5.Text = ""
                        txtMaxOut5.Text = ""
                        cmdActive5.ForeColor = clrCmdFore
                        cmdActive5.BackColor = clrCmdBack
                        cmdActive5.Text = RM.Rs("NO")
                        Exit Sub
                    End If

                    For i = 0 To MINOUT
                        If AllCasc(i).LoopNumber = ilp5 Then
                            txtMinSet5.Text = FormatDecimal(WrkgUnit, ilp5, (AllCasc(i).MinSet))
                            txtMaxSet5.Text = FormatDecimal(WrkgUnit, ilp5, (AllCasc(i).MaxSet))
                            txtMinOut5.Text = Format(AllCasc(i).MinOut, "##0.0")
                            txtMaxOut5.Text = Format(AllCasc(i).MaxOut, "##0.0")
                            If AllCasc(i).LoopActive = True Then
                                cmdActive5.ForeColor = clrcmdSelFore
                                cmdActive5.BackColor = clrCmdSelBack
                                cmdActive5.Text = RM.Rs("YES")
                            Else
                                cmdActive5.ForeColor = clrCmdFore
                                cmdActive5.BackColor = clrCmdBack
                                cmdActive5.Text = RM.Rs("NO")
                            End If

                        End If
                    Next

            End Select

        Catch excep As System.Exception
            ' An error is reported and logged like in the other methods, and the row keeps
            ' whatever it already showed.
            MsgBox(excep.Message & vbCrLf & vbCrLf & excep.StackTrace, MsgBoxStyle.Critical, "ERROR:Cascade-FillRow")
            If Not EvLogger Is Nothing Then EvLogger.LogEvent(clsQUAVOVEXEventLogger.LogType.ErrorsAndWarnings, clsQUAVOVEXEventLogger.LogTargets.File, excep.Message & excep.StackTrace)
        Finally
        End Try
    End Sub


End Class
End Namespace
