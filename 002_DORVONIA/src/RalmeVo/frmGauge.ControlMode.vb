' Switches a gauge's control loop between modes and keeps the form's mode buttons and mix-flow
' fields in step with the new mode. ChangeCtlMode records the loop's current mode, type and output
' action from goLoops. It then adjusts setpoint limits for the transition and sends the mode
' command. That command goes to one loop, to every type-5 loop at once, or through
' ChangeMixLpsMode. Last, it highlights the chosen button and refreshes the panel. IsMixLoop uses
' unit settings and the loop's input module to decide whether the loop is a gas mix channel, which
' changes how modes 0, 11 and 15 are sent. SetGasFlowLabels shows, hides and titles the mix-flow
' boxes, and its call at the end of ChangeCtlMode leaves them in their final state.
Namespace RalmeVo
Partial Public Class frmGauge
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Takes the requested mode number and works from the mode numbers used by the Select Case
    ''' below. Any exception shows a message box and is logged. In that case the refresh calls at
    ''' the end are skipped, so the buttons may be left partly updated.
    ''' </summary>
    Private Sub ChangeCtlMode(ByVal iMode As Integer)

        Try

            'This method accepts the iMode integer value and calls the B310NetAPI 
            'interface with the appropriate ControlMode Command. It also sets up the
            'button display for the change of mode.

            Dim iCurrMode As Integer
            Dim dblVal As Double
            Dim dHi As Double
            Dim dLo As Double
            Dim iLpType As Integer
            ' These three start at 255 and only cases 3, 4 and 5 give them new values and pass
            ' them on. Every other mode leaves them untouched and unused.
            Dim iInpAssn1 As Integer = 255
            Dim iInpAssn2 As Integer = 255
            Dim iInpAssn3 As Integer = 255
            Dim iActn As Integer

            ' These values are read before any command is sent, so iCurrMode is always the mode
            ' the loop had when the method was called. The transition checks below compare against
            ' it.
            iCurrMode = goLoops(0, m_LoopNumber).ControlMode
            iLpType = goLoops(0, m_LoopNumber).LoopType
            iActn = goLoops(0, m_LoopNumber).OutputAction

            ' The database limits come back through GetDBValue and are converted with CDbl. A
            ' value that is not numeric throws here and goes to the Catch block before any command
            ' is sent.
            dHi = CDbl(GetDBValue(m_UnitNumber, m_LoopNumber, "SetpointHighLimit"))
            dLo = CDbl(GetDBValue(m_UnitNumber, m_LoopNumber, "SetpointLowLimit"))

            'Set the setpoint units label depending on the LoopType. Output value (OutPercent) is in %
            lblSetptUnits.Text = "( " & goLoops(0, m_LoopNumber).Units & " )"
            ' All nine mode buttons are first reset to the normal colours, so that after the
            ' Select Case only the button for the new mode stays highlighted.
            cmdOFF.ForeColor = clrCmdFore
            cmdOFF.BackColor = clrCmdBack
            cmdAuto.BackColor = clrCmdBack
            cmdAuto.ForeColor = clrCmdFore
            cmdManual.BackColor = clrCmdBack
            cmdManual.ForeColor = clrCmdFore
            cmdFoam.ForeColor = clrCmdFore
            cmdFoam.BackColor = clrCmdBack
            cmdWetOn.BackColor = clrCmdBack
            cmdWetOn.ForeColor = clrCmdFore
            cmdWetOff.BackColor = clrCmdBack
            cmdWetOff.ForeColor = clrCmdFore
            cmdO2Enrh.ForeColor = clrCmdFore
            cmdO2Enrh.BackColor = clrCmdBack
            cmd4Gas.BackColor = clrCmdBack
            cmd4Gas.ForeColor = clrCmdFore
            cmdSparge.BackColor = clrCmdBack
            cmdSparge.ForeColor = clrCmdFore

            'Make the Mix flow textbox invisible and set label text accordingly
            lblMixFlow.Visible = False
            txtMixFlow.Visible = False
            lblMixMin.Visible = False
            txtMinFlow.Visible = False

            'Initialize the Setpoint limits and values if going from Manual or
            'SP mode to or from Sparge
            If iMode = 1 And iCurrMode = 2 Then
                goLoops(0, m_LoopNumber).SPHighLimit = dHi
                goLoops(0, m_LoopNumber).SPLowLimit = dLo
                dblVal = goLoops(0, m_LoopNumber).CurrValue
                goLoops(0, m_LoopNumber).SetPoint = dblVal
            ElseIf iCurrMode = 1 And iMode = 2 Then 'Was in Sparge, going to Manual or SP
                If goLoops(0, m_LoopNumber).LoopType <> 7 And goLoops(0, m_LoopNumber).LoopType <> 11 And goLoops(0, m_LoopNumber).LoopType <> 12 Then
                    goLoops(0, m_LoopNumber).SPHighLimit = 100
                    goLoops(0, m_LoopNumber).SPLowLimit = 0
                    dblVal = goLoops(0, m_LoopNumber).OutPercent
                    goLoops(0, m_LoopNumber).SetPoint = dblVal
                End If
            ElseIf iCurrMode = 0 And iMode = 2 Then 'Going from OFF to SP mode
                ' Only loop type 1 is reset here when leaving mode 0 for mode 2. It gets limits of
                ' 0 to 100 and a setpoint of 0. Other types keep their stored values.
                If goLoops(0, m_LoopNumber).LoopType = 1 Then
                    goLoops(0, m_LoopNumber).SPHighLimit = 100
                    goLoops(0, m_LoopNumber).SPLowLimit = 0
                    goLoops(0, m_LoopNumber).SetPoint = 0
                End If
            End If

            ' Whenever the loop was in mode 2, the database limits are written back, whatever the
            ' target mode is. If the target is mode 2 again, the Case 2 block below can narrow
            ' these limits further.
            If iCurrMode = 2 Then 'Was in SP mode, going to Manual
                goLoops(0, m_LoopNumber).SPHighLimit = CSng(dHi)
                goLoops(0, m_LoopNumber).SPLowLimit = CSng(dLo)
            End If

            Select Case iMode
                Case 0 'Off
                    If goLoops(0, m_LoopNumber).ControlMode <> 0 Then
                        If goLoops(0, m_LoopNumber).LoopType = 5 Then
                            ' Loop indexes 0 to 31 are scanned here, as in every loop scan in this
                            ' file. When the selected loop is type 5, every type-5 loop and any
                            ' loop named exactly "GasFlo" is switched off together.
                            For i = 0 To 31
                                If goLoops(0, i).LoopType = 5 Then ChangeControlMode(m_UnitNumber, i, 0)
                                If goLoops(0, i).LpName = "GasFlo" Then ChangeControlMode(m_UnitNumber, i, 0)
                            Next
                        Else
                            'Before Turning OFF(AIRMON) a mix loop, set the setpoint back to 0 and Control Mode to OFF
                            If IsMixLoop() And iCurrMode = 15 Then
                                ChangeMixLpsMode(0)
                            Else
                                ChangeControlMode(m_UnitNumber, m_LoopNumber, iMode)
                            End If
                        End If
                    End If
                    cmdOFF.BackColor = System.Drawing.Color.Red
                    ' The mix-flow boxes are shown for the "GasFlo" loop only when the unit's
                    ' GasMixMode is 1. SetGasFlowLabels at the end may change this again.
                    If (goLoops(0, m_LoopNumber).LpName = "GasFlo" And UnitIni(m_UnitNumber).GasMixMode = 1) Then
                        lblMixFlow.Visible = True
                        txtMixFlow.Visible = True
                        lblMixMin.Visible = True
                        txtMinFlow.Visible = True
                    End If
                    Dim iFM, iFC As Integer
                    iFM = -1
                    iFC = -1
                    ' Finds the flow master (type 3 or 15) and flow computer (type 4 or 16) loops.
                    ' If several loops match, the last one wins. If none matches, the index stays
                    ' -1.
                    For i = 0 To 31
                        If goLoops(0, i).LoopType = 3 Or goLoops(0, i).LoopType = 15 Then 'Flow Master
                            iFM = i
                        ElseIf goLoops(0, i).LoopType = 4 Or goLoops(0, i).LoopType = 16 Then 'Flow Computer
                            iFC = i
                        End If
                    Next
                    'Disable Cascade/Feed Forward Flow Control when a Gas Flow loop is turned off
                    If goLoops(0, m_LoopNumber).LoopType = 6 Then
                        If iCurrMode <> 0 Then
                            If Strings.Left(goLoops(0, m_LoopNumber).LpName, 6) = "AirFlo" Then
                                ChangeCascEnable(0, m_LoopNumber, iFC, 0)
                            ElseIf Strings.Left(goLoops(0, m_LoopNumber).LpName, 5) = "O2Flo" Then
                                ChangeCascEnable(m_UnitNumber, m_LoopNumber, iFC, 0)
                            ElseIf Strings.Left(goLoops(0, m_LoopNumber).LpName, 6) = "CO2Flo" Then
                                ChangeCascEnable(m_UnitNumber, m_LoopNumber, iFM, 0)
                            ElseIf Strings.Left(goLoops(0, m_LoopNumber).LpName, 5) = "N2Flo" Then
                                ChangeCascEnable(m_UnitNumber, m_LoopNumber, iFC, 0)
                            End If
                        End If
                    End If
                Case 1, 11 'SP, Auto
                    ' For mode 11, a mix loop that is still in mode 15 first has its whole mix
                    ' group switched off, and then this loop is set to mode 11. Mode 1, or a loop
                    ' already in mode 11, just gets the single command.
                    If iMode = 11 And goLoops(0, m_LoopNumber).ControlMode <> 11 Then
                        If IsMixLoop() And iCurrMode = 15 Then
                            ChangeMixLpsMode(0)
                        End If
                        ChangeControlMode(m_UnitNumber, m_LoopNumber, iMode)
                    Else
                        ChangeControlMode(m_UnitNumber, m_LoopNumber, iMode)
                    End If
                    cmdAuto.BackColor = System.Drawing.Color.LimeGreen
                    cmdAuto.ForeColor = System.Drawing.Color.White
                    'Display Gas Flow Limits if going to SP mode

                    If (goLoops(0, m_LoopNumber).LpName = "GasFlo" And UnitIni(m_UnitNumber).GasMixMode = 1) Then
                        lblMixFlow.Visible = True
                        txtMixFlow.Visible = True
                        lblMixMin.Visible = True
                        txtMinFlow.Visible = True
                    End If
                    Dim iFM, iFC As Integer
                    iFM = -1
                    iFC = -1
                    For i = 0 To 31
                        If goLoops(0, i).LoopType = 3 Or goLoops(0, i).LoopType = 15 Then 'Flow Master
                            iFM = i
                        ElseIf goLoops(0, i).LoopType = 4 Or goLoops(0, i).LoopType = 16 Then 'Flow Computer
                            iFC = i
                        End If
                    Next
                Case 2 'SP
                    If goLoops(0, m_LoopNumber).ControlMode <> 2 Then
                        ' A type-5 loop moves every type-5 loop to mode 2 and switches each
                        ' "GasFlo" loop to mode 11. Any other loop changes by itself.
                        If goLoops(0, m_LoopNumber).LoopType = 5 Then
                            For i = 0 To 31
                                If goLoops(0, i).LoopType = 5 Then ChangeControlMode(m_UnitNumber, i, 2)
                                If goLoops(0, i).LpName = "GasFlo" Then ChangeControlMode(m_UnitNumber, i, 11)
                            Next
                        Else
                            ChangeControlMode(m_UnitNumber, m_LoopNumber, iMode)
                        End If
                    End If
                    ' With hardware present (bHasHdw), types other than 5, 7, 11 and 12 get fresh
                    ' limits from the output action. If iActn is above 1, the range is -100 to
                    ' 100. Otherwise it is 0 to 100.
                    If goLoops(0, m_LoopNumber).LoopType <> 5 And goLoops(0, m_LoopNumber).LoopType <> 7 And goLoops(0, m_LoopNumber).LoopType <> 11 And goLoops(0, m_LoopNumber).LoopType <> 12 Then
                        If bHasHdw = True Then
                            If iActn > 1 Then 'Set -100 to 100 
                                goLoops(0, m_LoopNumber).SPHighLimit = 100
                                goLoops(0, m_LoopNumber).SPLowLimit = -100
                            Else 'Set 0 to 100
                                goLoops(0, m_LoopNumber).SPHighLimit = 100
                                goLoops(0, m_LoopNumber).SPLowLimit = 0
                            End If
                        End If
                    ElseIf goLoops(0, m_LoopNumber).LoopType <> 7 Then 'Temperature loop
                        If bHasHdw = True Then
                            If iActn > 1 Then 'Limit is cooling. Set -100 to 100 Or whatever is saved in the DB as the setpoint limits
                                If goLoops(0, m_LoopNumber).SPHighLimit > 100 Then goLoops(0, m_LoopNumber).SPHighLimit = 100
                                If goLoops(0, m_LoopNumber).SPLowLimit < -100 Then goLoops(0, m_LoopNumber).SPLowLimit = -100
                            Else 'Limit is heating. Set 0 to 100
                                If goLoops(0, m_LoopNumber).SPHighLimit > 100 Then goLoops(0, m_LoopNumber).SPHighLimit = 100
                                If goLoops(0, m_LoopNumber).SPLowLimit < 0 Then goLoops(0, m_LoopNumber).SPLowLimit = 0
                            End If
                        End If
                    End If

                    cmdManual.BackColor = System.Drawing.Color.LimeGreen
                    cmdManual.ForeColor = System.Drawing.Color.White

                    'Make sure the Setpoint units are the same as output units (%)
                    If goLoops(0, m_LoopNumber).LoopType <> 7 Then
                        lblSetptUnits.Text = "( % )"
                    End If

                Case 3 'Foam
                    ' The input assignment is sent before the mode command. Modes 3, 4 and 5
                    ' differ only in the second value passed (0, 1 or 2), while the first and
                    ' third stay at 2 and 3.
                    iInpAssn2 = 2
                    iInpAssn1 = 0
                    iInpAssn3 = 3
                    ChangeLoopInputAssignment(m_UnitNumber, m_LoopNumber, iInpAssn2, iInpAssn1, iInpAssn3, True)
                    ChangeControlMode(m_UnitNumber, m_LoopNumber, iMode)
                    cmdFoam.BackColor = System.Drawing.Color.LimeGreen
                    cmdFoam.ForeColor = System.Drawing.Color.White

                Case 4 'Wet Check, Wet On
                    iInpAssn2 = 2
                    iInpAssn1 = 1
                    iInpAssn3 = 3
                    ChangeLoopInputAssignment(m_UnitNumber, m_LoopNumber, iInpAssn2, iInpAssn1, iInpAssn3, True)
                    ChangeControlMode(m_UnitNumber, m_LoopNumber, iMode)
                    cmdWetOn.BackColor = System.Drawing.Color.LimeGreen
                    cmdWetOn.ForeColor = System.Drawing.Color.White

                Case 5 'Wet Off
                    iInpAssn2 = 2
                    iInpAssn1 = 2
                    iInpAssn3 = 3
                    ChangeLoopInputAssignment(m_UnitNumber, m_LoopNumber, iInpAssn2, iInpAssn1, iInpAssn3, True)
                    ChangeControlMode(m_UnitNumber, m_LoopNumber, iMode)
                    cmdWetOff.BackColor = System.Drawing.Color.LimeGreen
                    cmdWetOff.ForeColor = System.Drawing.Color.White
                Case 6 'O2 Enrichment
                    If goLoops(0, m_LoopNumber).ControlMode <> 6 Then
                        ' As in modes 2, 7, 9, 10, 14 and 16, a type-5 loop changes the whole
                        ' type-5 group to the new mode and moves each "GasFlo" loop to mode 11.
                        If goLoops(0, m_LoopNumber).LoopType = 5 Then
                            For i = 0 To 31
                                If goLoops(0, i).LoopType = 5 Then ChangeControlMode(m_UnitNumber, i, 6)
                                If goLoops(0, i).LpName = "GasFlo" Then ChangeControlMode(m_UnitNumber, i, 11)
                            Next
                        Else
                            ChangeControlMode(m_UnitNumber, m_LoopNumber, iMode)
                        End If
                    End If
                    cmdO2Enrh.BackColor = System.Drawing.Color.LimeGreen
                    cmdO2Enrh.ForeColor = System.Drawing.Color.White

                Case 7 '4-Gas
                    If goLoops(0, m_LoopNumber).ControlMode <> 7 Then
                        If goLoops(0, m_LoopNumber).LoopType = 5 Then
                            For i = 0 To 31
                                ' Modes 7, 9, 10, 14 and 16 also set every type-5 loop's setpoint
                                ' to 0 right after its mode command. Mode 6 does not reset
                                ' setpoints.
                                If goLoops(0, i).LoopType = 5 Then
                                    ChangeControlMode(m_UnitNumber, i, 7)
                                    ChangeSetPoint(m_UnitNumber, i, 0)
                                End If
                                If goLoops(0, i).LpName = "GasFlo" Then ChangeControlMode(m_UnitNumber, i, 11)
                            Next
                        Else
                            ChangeControlMode(m_UnitNumber, m_LoopNumber, iMode)
                        End If
                    End If
                    cmd4Gas.BackColor = System.Drawing.Color.LimeGreen
                    cmd4Gas.ForeColor = System.Drawing.Color.White

                Case 8 '4-Gas Sparge
                    If goLoops(0, m_LoopNumber).ControlMode <> 8 Then
                        If goLoops(0, m_LoopNumber).LoopType = 5 Then
                            For i = 0 To 31
                                If goLoops(0, i).LoopType = 5 Then
                                    ' The mode sent to type-5 loops depends on the unit's
                                    ' GasMixMode: 5 sends 8, 1 sends 18 and 4 sends 17. Any other
                                    ' GasMixMode sends no mode command, but the setpoint is still
                                    ' set to 0.
                                    If (UnitIni(m_UnitNumber).GasMixMode = 5) Then
                                        ChangeControlMode(m_UnitNumber, i, 8)
                                    ElseIf (UnitIni(m_UnitNumber).GasMixMode = 1) Then 'Gas flow cascade mix
                                        ChangeControlMode(m_UnitNumber, i, 18)
                                    ElseIf (UnitIni(m_UnitNumber).GasMixMode = 4) Then ' Combined flow cascade mix
                                        ChangeControlMode(m_UnitNumber, i, 17)
                                    End If
                                    ChangeSetPoint(m_UnitNumber, i, 0)
                                End If
                                If goLoops(0, i).LpName = "GasFlo" Then ChangeControlMode(m_UnitNumber, i, 11)
                            Next
                        Else
                            ' A loop that is not type 5 enters mode 8 through ChangeMixLpsMode,
                            ' which changes its mix loops as a group rather than this loop alone.
                            ChangeMixLpsMode(8)
                        End If
                    End If
                    If goLoops(0, m_LoopNumber).LoopType = 6 Then SetGasFlowLabels()
                    cmdSparge.BackColor = System.Drawing.Color.LimeGreen
                    cmdSparge.ForeColor = System.Drawing.Color.White

                Case 9 '4-Gas Mode Loops
                    If goLoops(0, m_LoopNumber).ControlMode <> 9 Then
                        If goLoops(0, m_LoopNumber).LoopType = 5 Then
                            For i = 0 To 31
                                If goLoops(0, i).LoopType = 5 Then
                                    ChangeControlMode(m_UnitNumber, i, 9)
                                    ChangeSetPoint(m_UnitNumber, i, 0)
                                End If
                                If goLoops(0, i).LpName = "GasFlo" Then ChangeControlMode(m_UnitNumber, i, 11)
                            Next
                        Else
                            ChangeControlMode(m_UnitNumber, m_LoopNumber, iMode)
                        End If
                    End If
                    cmd4Gas.BackColor = System.Drawing.Color.LimeGreen
                    cmd4Gas.ForeColor = System.Drawing.Color.White

                Case 10 '4-Gas Mode Loops
                    If goLoops(0, m_LoopNumber).ControlMode <> 10 Then
                        If goLoops(0, m_LoopNumber).LoopType = 5 Then
                            For i = 0 To 31
                                If goLoops(0, i).LoopType = 5 Then
                                    ChangeControlMode(m_UnitNumber, i, 10)
                                    ChangeSetPoint(m_UnitNumber, i, 0)
                                End If
                                If goLoops(0, i).LpName = "GasFlo" Then ChangeControlMode(m_UnitNumber, i, 11)
                            Next
                        Else
                            ChangeControlMode(m_UnitNumber, m_LoopNumber, iMode)
                        End If
                    End If
                    cmd4Gas.BackColor = System.Drawing.Color.LimeGreen
                    cmd4Gas.ForeColor = System.Drawing.Color.White

                Case 14 'Sparge Filter Vent Mix Loops
                    If goLoops(0, m_LoopNumber).ControlMode <> 14 Then
                        If goLoops(0, m_LoopNumber).LoopType = 5 Then
                            For i = 0 To 31
                                If goLoops(0, i).LoopType = 5 Then
                                    ChangeControlMode(m_UnitNumber, i, 14)
                                    ChangeSetPoint(m_UnitNumber, i, 0)
                                End If
                                If goLoops(0, i).LpName = "GasFlo" Then ChangeControlMode(m_UnitNumber, i, 11)
                            Next
                        Else
                            ChangeControlMode(m_UnitNumber, m_LoopNumber, iMode)
                        End If
                    End If
                    cmd4Gas.BackColor = System.Drawing.Color.LimeGreen
                    cmd4Gas.ForeColor = System.Drawing.Color.White

                Case 16 '4-Gas Enrichment Mode Loops
                    If goLoops(0, m_LoopNumber).ControlMode <> 16 Then
                        If goLoops(0, m_LoopNumber).LoopType = 5 Then
                            For i = 0 To 31
                                If goLoops(0, i).LoopType = 5 Then
                                    ChangeControlMode(m_UnitNumber, i, 16)
                                    ChangeSetPoint(m_UnitNumber, i, 0)
                                End If
                                If goLoops(0, i).LpName = "GasFlo" Then ChangeControlMode(m_UnitNumber, i, 11)
                            Next
                        Else
                            ChangeControlMode(m_UnitNumber, m_LoopNumber, iMode)
                        End If
                    End If
                    cmd4Gas.BackColor = System.Drawing.Color.LimeGreen
                    cmd4Gas.ForeColor = System.Drawing.Color.White

                Case 15
                    ' Mode 15 lights the same Manual button as mode 2. The group command through
                    ' ChangeMixLpsMode is only sent if the loop is not already in mode 15.
                    cmdManual.BackColor = System.Drawing.Color.LimeGreen
                    cmdManual.ForeColor = System.Drawing.Color.White
                    SetGasFlowLabels()

                    If goLoops(0, m_LoopNumber).ControlMode <> 15 Then
                        ChangeMixLpsMode(15)
                    End If
                    'Disable Cascade/Feed Forward Flow Control when a MixFlow loop is changed back to manual
                    Dim iFM, iFC As Integer
                    iFM = -1
                    iFC = -1
                    For i = 0 To 31
                        If goLoops(0, i).LoopType = 3 Or goLoops(0, i).LoopType = 15 Then 'Flow Master
                            iFM = i
                        ElseIf goLoops(0, i).LoopType = 4 Or goLoops(0, i).LoopType = 16 Then 'Flow Computer
                            iFC = i
                        End If
                    Next
                    ' Every type-6 loop whose name starts with AirFlo, O2Flo, CO2Flo or N2Flo has
                    ' cascade disabled, not just the selected loop. CO2Flo uses the flow master
                    ' index and the others use the flow computer index.
                    For i = 0 To 31
                        If goLoops(0, i).LoopType = 6 Then
                            If Strings.Left(goLoops(0, i).LpName, 6) = "AirFlo" Then
                                ChangeCascEnable(m_UnitNumber, i, iFC, 0)
                            ElseIf Strings.Left(goLoops(0, i).LpName, 5) = "O2Flo" Then
                                ChangeCascEnable(0, i, iFC, 0)
                            ElseIf Strings.Left(goLoops(0, i).LpName, 6) = "CO2Flo" Then
                                ChangeCascEnable(0, i, iFM, 0)
                            ElseIf Strings.Left(goLoops(0, i).LpName, 5) = "N2Flo" Then
                                ChangeCascEnable(m_UnitNumber, i, iFC, 0)
                            End If
                        End If
                    Next
            End Select

            ' This runs after every case, so its settings for the mix-flow boxes win. When none of
            ' its branches match, it leaves whatever visibility the case set.
            SetGasFlowLabels()
            ' ShowCtlButtons gets the loop type captured at the start, so any mode command sent
            ' above does not change which buttons it shows.
            ShowCtlButtons(iLpType)

            SetEditEnables()

        Catch ex As Exception

            ' The message box shows both the exception text and its stack trace, and the title
            ' names this method.
            MsgBox(ex.Message & vbNewLine & vbNewLine & ex.StackTrace, MsgBoxStyle.Critical, "ERROR:Gauge-ChangeCtlMode")

            ' The error is logged only when EvLogger has been set up. Otherwise the message box is
            ' the only report.
            If Not EvLogger Is Nothing Then
                EvLogger.LogEvent(B310CTRL.clsQUAVOVEXEventLogger.LogType.LT_ERROR, B310CTRL.clsQUAVOVEXEventLogger.LogTargets.LOGTARGET_GUI, ex.Message & ex.StackTrace)
            End If

        Finally
        End Try

    End Sub
    ''' <summary>
    ''' Returns False for a unit whose ControlMode is "Fermentation", for any loop that is not type
    ''' 6, and for input module 13. Otherwise the unit's GasMixMode, its NumTMFCs and the loop's
    ''' InputModule together decide the result.
    ''' </summary>
    Public Function IsMixLoop() As Boolean
        'This function returns true if the current loop of the current unit
        'is a Mix Channel or false if otherwise
        If UnitIni(m_UnitNumber).ControlMode = "Fermentation" Or goLoops(0, m_LoopNumber).LoopType <> 6 Then 'Gas Flow
            Return False
        Else
            If goLoops(0, m_LoopNumber).InputModule = 13 Then 'This is GasFlow control loop
                Return False

            ElseIf UnitIni(m_UnitNumber).GasMixMode = 5 And UnitIni(m_UnitNumber).NumTMFCs > 1 Then ' GasMix
                Return True

            ElseIf UnitIni(m_UnitNumber).GasMixMode = 3 And UnitIni(m_UnitNumber).NumTMFCs = 2 And _
                (goLoops(0, m_LoopNumber).InputModule = 10 Or goLoops(0, m_LoopNumber).InputModule = 11) Then 'One TMFC, 2 gases, Total Mix (Atmospheric System 2 gases)
                Return True

            ElseIf UnitIni(m_UnitNumber).GasMixMode = 3 And UnitIni(m_UnitNumber).NumTMFCs > 2 And _
                (goLoops(0, m_LoopNumber).InputModule = 11 Or goLoops(0, m_LoopNumber).InputModule = 12) Then 'one TMFC, 3 gases, Total Mix (Atmospheric System 3 gases)
                Return True

            ElseIf UnitIni(m_UnitNumber).GasMixMode = 4 And UnitIni(m_UnitNumber).NumTMFCs > 1 And _
                (goLoops(0, m_LoopNumber).InputModule = 10 Or goLoops(0, m_LoopNumber).InputModule = 11 _
                Or goLoops(0, m_LoopNumber).InputModule = 12) Then 'Multiple TMFCs, 2 or more gases, Combined Flow Cascade Mix

                Return True
            ElseIf UnitIni(m_UnitNumber).GasMixMode = 1 AndAlso
                UnitIni(m_UnitNumber).NumTMFCs = 3 AndAlso (goLoops(0, m_LoopNumber).InputModule = 10 Or goLoops(0, m_LoopNumber).InputModule = 11 _
                    Or goLoops(0, m_LoopNumber).InputModule = 12) Then 'Multiple TMFCs, 2 or more gases, Combined Flow Cascade Mix
                Return True
            Else
                Return False

            End If

        End If

    End Function
    ''' <summary>
    ''' The branches are tested in order, so a type-5 loop never reaches the "GasFlo" or type-6
    ''' checks. If no branch matches, the four controls keep their current visibility and text.
    ''' </summary>
    Private Sub SetGasFlowLabels()


        ' A type-5 loop on a unit with at least one TMFC shows both cascade boxes only in
        ' GasMixMode 1 and hides them in any other mode.
        If goLoops(0, m_LoopNumber).LoopType = 5 And UnitIni(m_UnitNumber).NumTMFCs > 0 Then
            If UnitIni(m_UnitNumber).GasMixMode = 1 Then 'Gas Flow Cascade mix mode, one tmfc only
                lblMixFlow.Text = "GasFlo Cascade Max"
                lblMixFlow.Visible = True
                txtMixFlow.Visible = True
                lblMixMin.Text = "GasFlo Cascade Min"
                lblMixMin.Visible = True
                txtMinFlow.Visible = True

            Else
                lblMixFlow.Visible = False
                txtMixFlow.Visible = False
                lblMixMin.Visible = False
                txtMinFlow.Visible = False
            End If
        ElseIf goLoops(0, m_LoopNumber).LpName = "GasFlo" And UnitIni(m_UnitNumber).NumTMFCs = 1 Then
            If UnitIni(m_UnitNumber).GasMixMode = 1 Then 'Gas Flow Cascade mix mode, one tmfc only
                lblMixFlow.Text = "GasFlo Cascade Max"
                lblMixFlow.Visible = True
                txtMixFlow.Visible = True
                lblMixMin.Text = "GasFlo Cascade Min"
                lblMixMin.Visible = True
                txtMinFlow.Visible = True
            Else
                lblMixFlow.Visible = False
                txtMixFlow.Visible = False
                lblMixMin.Visible = False
                txtMinFlow.Visible = False
            End If

        ElseIf goLoops(0, m_LoopNumber).LoopType = 6 And UnitIni(m_UnitNumber).NumTMFCs >= 3 Then
            If goLoops(0, m_LoopNumber).ControlMode = 15 Then
                If UnitIni(m_UnitNumber).GasMixMode = 1 Then 'Gas Flow Cascade mix mode
                    lblMixFlow.Text = "Max. Combined Flow"
                    lblMixFlow.Visible = True
                    txtMixFlow.Visible = True
                    lblMixMin.Text = "Min. Combined Flow"
                    lblMixMin.Visible = True
                    txtMinFlow.Visible = True
                Else
                    ' Outside GasMixMode 1, only the total combined flow box is shown. The min
                    ' label text is still set, but that label and its box stay hidden.
                    lblMixFlow.Text = "Total Combined Flow"
                    lblMixFlow.Visible = True
                    txtMixFlow.Visible = True
                    lblMixMin.Text = "GasFlo Cascade Min"
                    lblMixMin.Visible = False
                    txtMinFlow.Visible = False
                End If
            Else
                lblMixFlow.Visible = False
                txtMixFlow.Visible = False
                lblMixMin.Visible = False
                txtMinFlow.Visible = False
            End If
        End If

    End Sub
End Class
End Namespace
