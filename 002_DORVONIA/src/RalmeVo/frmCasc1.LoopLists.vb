' Builds and maintains the five cascade-target combo boxes for the source loop chosen in
' cboLpFrom. Choosing a source saves any dirty cascade edits, sets iLpFrom and calls FillLp1.
' FillLp1 rebuilds all five lists from AllCasc using type rules that depend on the source's loop
' type, then SetSelIdx preselects the loops that goLoops already records as cascading from that
' source. RemoveItem drops a loop from the other four lists once it is picked in one, CallNumber
' opens a numeric entry popup for one slot's value, and SetButton toggles a YES/NO button and the
' matching LoopActive flags. The slot fields iLp1 to ilp5 and MAXSET, the "none" loop number, are
' shared by all of these.
Namespace RalmeVo
Partial Public Class frmCasc1
    Inherits System.Windows.Forms.Form
    ''' <summary>
    ''' Rebuilds the five slot lists for the current source iLpFrom. Every list starts with a shared
    ''' NONE entry. It then gets every AllCasc loop that passes the type test for the source's
    ''' LoopType, is not the source's own AllCasc entry, and in goLoops either cascades from nothing
    ''' (-1) or already from this source, so a loop tied to another source is not offered. SetSelIdx
    ''' then selects the current cascades.
    ''' </summary>
    Private Sub FillLp1(ByVal lpfrm As Integer)
        Dim lContinue As Boolean
        Dim iMainLoop As Integer
        Dim iMainCombo As Integer
        Dim Lp1Item As LpItems
        Dim ComboItem As SimpleLpItems
        Dim iIdx As Integer
        Lp1Item = New LpItems
        lContinue = False
        Try
            cboLp1.Items.Clear()
            cboLp2.Items.Clear()
            cboLp3.Items.Clear()
            cboLp4.Items.Clear()
            cboLp5.Items.Clear()
            ' All five slots read as empty from here on, and CallNumber exits early for any slot
            ' still at MAXSET.
            iLp1 = MAXSET
            ilp2 = MAXSET
            ilp3 = MAXSET
            ilp4 = MAXSET
            ilp5 = MAXSET
            iIdx = 0
            ' The NONE entry carries MAXSET as its loop number. SetSelIdx matches that value for
            ' an empty slot, and RemoveItem refuses to remove it. It sits at index 0 in every
            ' list.
            ComboItem = New SimpleLpItems
            ComboItem.LoopNumber = MAXSET
            ComboItem.LoopName = RM.Rs("NONE")
            ComboItem.CboIdx = iIdx
            ' The same object instance goes into all five lists, here and for every candidate
            ' below; RemoveItem relies on that when it removes by reference.
            cboLp1.Items.Add(ComboItem)
            cboLp2.Items.Add(ComboItem)
            cboLp3.Items.Add(ComboItem)
            cboLp4.Items.Add(ComboItem)
            cboLp5.Items.Add(ComboItem)
            iIdx += 1
            ' Finds the source's AllCasc entry by loop number, and only that entry's type chooses
            ' which candidate rule below applies.
            For iMainLoop = 0 To MINOUT
                If AllCasc(iMainLoop).LoopNumber = iLpFrom Then
                    Select Case AllCasc(iMainLoop).LoopType
                        ' Gas-type sources, and types 14 and 15, accept the listed types. Type 5
                        ' qualifies unless the unit is in Fermentation mode with OutDevA 1.
                        ' Because of AndAlso, goLoops is indexed only for loops that pass the type
                        ' test. Example: a type 11 loop with OutAType VALVE and CascadeFrom -1 is
                        ' added, but the same loop with CascadeFrom set to another source is
                        ' skipped.
                        Case B310CTRL.clsB310Loop.LpType.LT_GAS, 14, 15
                            For iMainCombo = 0 To MINOUT
                                'Combo List for Gas LoopType is 
                                '   Temp
                                '   pH
                                '   DO
                                '   RPM (non-exclusive)
                                '   Level (exclusive to basic loop)
                                '   Pressure 
                                If (AllCasc(iMainCombo).LoopType = 2 _
                                    Or AllCasc(iMainCombo).LoopType = 10 _
                                    Or AllCasc(iMainCombo).LoopType = 6 _
                                    Or (AllCasc(iMainCombo).LoopType = 11 _
                                        And (AllCasc(iMainCombo).OutAType = OutTypes.VALVE _
                                        Or AllCasc(iMainCombo).OutAType = OutTypes.VFD)) _
                                    Or AllCasc(iMainCombo).LoopType = 12 _
                                    Or (AllCasc(iMainCombo).LoopType = 5 _
                                        And (UnitIni(WrkgUnit).ControlMode <> "Fermentation" _
                                        Or AllCasc(iMainCombo).OutDevA <> 1)) _
                                    Or (AllCasc(iMainCombo).LoopType = 7 _
                                        And AllCasc(iMainCombo).OutAType = OutTypes.PROPVALVE)) _
                                    AndAlso ((goLoops(WrkgUnit, AllCasc(iMainCombo).LoopNumber).CascadeFrom = -1 _
                                        Or goLoops(WrkgUnit, AllCasc(iMainCombo).LoopNumber).CascadeFrom = iLpFrom) _
                                    And iMainLoop <> iMainCombo) Then
                                    ' Each candidate gets a fresh item whose CboIdx is its
                                    ' position at build time, which is the same in all five lists
                                    ' because they receive items in the same order.
                                    ComboItem = New SimpleLpItems
                                    ComboItem.LoopNumber = AllCasc(iMainCombo).LoopNumber
                                    ComboItem.LoopName = AllCasc(iMainCombo).LoopName
                                    ComboItem.CboIdx = iIdx
                                    cboLp1.Items.Add(ComboItem)
                                    cboLp2.Items.Add(ComboItem)
                                    cboLp3.Items.Add(ComboItem)
                                    cboLp4.Items.Add(ComboItem)
                                    cboLp5.Items.Add(ComboItem)
                                    iIdx += 1
                                End If
                            Next iMainCombo
                        ' For these sources type 5 is taken when OutDevA is 2 or the unit is not
                        ' in Fermentation mode, and type 1 is also accepted, unlike for the other
                        ' source types.
                        Case B310CTRL.clsB310Loop.LpType.LT_TEMP, B310CTRL.clsB310Loop.LpType.LT_AGIT
                            For iMainCombo = 0 To MINOUT
                                'Combo List for Heat or Mix Basic LoopType is 
                                '   Temp
                                '   pH
                                '   Agitation (exclusive to Fermentation or HiPres Control Mode)
                                '   Pressure
                                '   RPM (non-exclusive)
                                '   Level (exclusive to basic loop)
                                '   Pumps (Density, Level, etc)
                                '   Valve based Basic Loops with OutAType=Valve
                                '   PID Loops with OutAType= Valve 
                                '   PropValve based Basic Loops whose gas source is N/A or the current loop  
                                If (AllCasc(iMainCombo).LoopType = 1 _
                                    Or (AllCasc(iMainCombo).LoopType = 5 _
                                        And AllCasc(iMainCombo).OutDevA = 2) _
                                    Or (AllCasc(iMainCombo).LoopType = 5 _
                                        And UnitIni(WrkgUnit).ControlMode <> "Fermentation") _
                                    Or AllCasc(iMainCombo).LoopType = 6 _
                                    Or AllCasc(iMainCombo).LoopType = 2 _
                                    Or (AllCasc(iMainCombo).LoopType = 11 _
                                        And (AllCasc(iMainCombo).OutAType = OutTypes.VALVE _
                                        Or AllCasc(iMainCombo).OutAType = OutTypes.VFD)) _
                                    Or AllCasc(iMainCombo).LoopType = 10 _
                                    Or (AllCasc(iMainCombo).LoopType = 7 _
                                        And AllCasc(iMainCombo).OutAType = OutTypes.PROPVALVE)) _
                                    AndAlso ((goLoops(WrkgUnit, AllCasc(iMainCombo).LoopNumber).CascadeFrom = -1 _
                                        Or goLoops(WrkgUnit, AllCasc(iMainCombo).LoopNumber).CascadeFrom = iLpFrom) _
                                    And iMainLoop <> iMainCombo) Then
                                    ComboItem = New SimpleLpItems
                                    ComboItem.LoopNumber = AllCasc(iMainCombo).LoopNumber
                                    ComboItem.LoopName = AllCasc(iMainCombo).LoopName
                                    ComboItem.CboIdx = iIdx
                                    cboLp1.Items.Add(ComboItem)
                                    cboLp2.Items.Add(ComboItem)
                                    cboLp3.Items.Add(ComboItem)
                                    cboLp4.Items.Add(ComboItem)
                                    cboLp5.Items.Add(ComboItem)
                                    iIdx += 1
                                End If
                            Next iMainCombo
                        ' pH sources accept only types 2 and 10, type 11 with a VALVE or VFD
                        ' output, and type 7 with a PROPVALVE output.
                        Case B310CTRL.clsB310Loop.LpType.LT_PH
                            For iMainCombo = 0 To MINOUT
                                'Combo List for pH Basic LoopType is 
                                '   Heat/Cool
                                '   Mix
                                '   Pumps
                                '   pH
                                '   C02 valve based basic loop using the current Loop
                                If (AllCasc(iMainCombo).LoopType = 2 _
                                    Or AllCasc(iMainCombo).LoopType = 10 _
                                    Or (AllCasc(iMainCombo).LoopType = 11 _
                                        And (AllCasc(iMainCombo).OutAType = OutTypes.VALVE _
                                        Or AllCasc(iMainCombo).OutAType = OutTypes.VFD)) _
                                    Or (AllCasc(iMainCombo).LoopType = 7 _
                                        And AllCasc(iMainCombo).OutAType = OutTypes.PROPVALVE)) _
                                    AndAlso ((goLoops(WrkgUnit, AllCasc(iMainCombo).LoopNumber).CascadeFrom = -1 _
                                        Or goLoops(WrkgUnit, AllCasc(iMainCombo).LoopNumber).CascadeFrom = iLpFrom) _
                                    And iMainLoop <> iMainCombo) Then
                                    ComboItem = New SimpleLpItems
                                    ComboItem.LoopNumber = AllCasc(iMainCombo).LoopNumber
                                    ComboItem.LoopName = AllCasc(iMainCombo).LoopName
                                    ComboItem.CboIdx = iIdx
                                    cboLp1.Items.Add(ComboItem)
                                    cboLp2.Items.Add(ComboItem)
                                    cboLp3.Items.Add(ComboItem)
                                    cboLp4.Items.Add(ComboItem)
                                    cboLp5.Items.Add(ComboItem)
                                    iIdx += 1
                                End If
                            Next iMainCombo
                        ' Same set as the gas case, except that type 5 is accepted with no mode or
                        ' device condition.
                        Case B310CTRL.clsB310Loop.LpType.LT_DO, B310CTRL.clsB310Loop.LpType.LT_LEVEL
                            For iMainCombo = 0 To MINOUT
                                'Combo List for DO or Lvl Basic LoopType is 
                                '   Heat/Cool
                                '   Mix
                                '   pH
                                '   Level
                                '   Pumps
                                '   DO
                                '   List any valve based Basic Loop with OutAType=Valve or PID Loop with OutAType=Valve
                                '   List any PropValve based Basic Loop whose gas source is N/A using the current Loop
                                If (AllCasc(iMainCombo).LoopType = 2 _
                                    Or AllCasc(iMainCombo).LoopType = 10 _
                                    Or AllCasc(iMainCombo).LoopType = 6 _
                                    Or (AllCasc(iMainCombo).LoopType = 11 _
                                        And (AllCasc(iMainCombo).OutAType = OutTypes.VALVE _
                                        Or AllCasc(iMainCombo).OutAType = OutTypes.VFD)) _
                                    Or AllCasc(iMainCombo).LoopType = 12 _
                                    Or AllCasc(iMainCombo).LoopType = 5 _
                                    Or (AllCasc(iMainCombo).LoopType = 7 _
                                        And AllCasc(iMainCombo).OutAType = OutTypes.PROPVALVE)) _
                                    AndAlso ((goLoops(WrkgUnit, AllCasc(iMainCombo).LoopNumber).CascadeFrom = -1 _
                                        Or goLoops(WrkgUnit, AllCasc(iMainCombo).LoopNumber).CascadeFrom = iLpFrom) _
                                    And iMainLoop <> iMainCombo) Then
                                    ComboItem = New SimpleLpItems
                                    ComboItem.LoopNumber = AllCasc(iMainCombo).LoopNumber
                                    ComboItem.LoopName = AllCasc(iMainCombo).LoopName
                                    ComboItem.CboIdx = iIdx
                                    cboLp1.Items.Add(ComboItem)
                                    cboLp2.Items.Add(ComboItem)
                                    cboLp3.Items.Add(ComboItem)
                                    cboLp4.Items.Add(ComboItem)
                                    cboLp5.Items.Add(ComboItem)
                                    iIdx += 1
                                End If
                            Next iMainCombo
                        ' No candidates are added for these types, so the lists hold only the NONE
                        ' entry.
                        Case LpTypes.lpCascadePID, LpTypes.lpPIDLoop
                            'Combo list for PID Loops is
                            '   Heat/Cool
                            '   Mix
                            ' Not being used because can't track changes with this loop type
                        Case LpTypes.lpPID
                            ' For lpPID sources any type 11 loop qualifies, whatever its output
                            ' type.
                            For iMainCombo = 0 To MINOUT
                                'Combo list for PID is
                                '   Valves that specify the PID as Gas Source
                                '   List any PropValve based Basic Loop whose gas source is N/A using the current Loop
                                If AllCasc(iMainCombo).LoopType = 11 _
                                    AndAlso ((goLoops(WrkgUnit, AllCasc(iMainCombo).LoopNumber).CascadeFrom = -1 _
                                    Or goLoops(WrkgUnit, AllCasc(iMainCombo).LoopNumber).CascadeFrom = iLpFrom) _
                                    And iMainLoop <> iMainCombo) Then
                                    ComboItem = New SimpleLpItems
                                    ComboItem.LoopNumber = AllCasc(iMainCombo).LoopNumber
                                    ComboItem.LoopName = AllCasc(iMainCombo).LoopName
                                    ComboItem.CboIdx = iIdx
                                    cboLp1.Items.Add(ComboItem)
                                    cboLp2.Items.Add(ComboItem)
                                    cboLp3.Items.Add(ComboItem)
                                    cboLp4.Items.Add(ComboItem)
                                    cboLp5.Items.Add(ComboItem)
                                    iIdx += 1
                                End If
                            Next iMainCombo
                    End Select
                End If
            Next iMainLoop
            ' Runs after the lists are complete so each slot can be matched against the final
            ' items.
            Call SetSelIdx()
            Exit Sub
        Catch ex As Exception
            ' A failure is shown to the user and, when a logger exists, written to the log file;
            ' the lists keep whatever was added before the throw.
            MsgBox(ex.Message & vbCrLf & vbCrLf & ex.StackTrace, MsgBoxStyle.Critical, "ERROR:Cascade-FillLp1")
            If EvLogger Is Nothing = False Then EvLogger.LogEvent(B310CTRL.clsQUAVOVEXEventLogger.LogType.ERR, B310CTRL.clsQUAVOVEXEventLogger.LogTargets.FILE, ex.Message & ex.StackTrace)
            Exit Sub
        Finally
        End Try
    End Sub

    ''' <summary>
    ''' Selects, in each of the five lists, a loop that goLoops records as cascading from iLpFrom,
    ''' in goLoops index order: the first match goes to cboLp1, and so on. Unfilled slots keep
    ''' MAXSET, which matches the NONE item at index 0. Example: if loops 3 and 7 cascade from the
    ''' source, cboLp1 selects loop 3, cboLp2 selects loop 7 and the other three select NONE.
    ''' </summary>
    Public Sub SetSelIdx()
        Dim idx As Integer
        Dim iCascFrom As Integer
        Dim LpIdx(4) As Integer
        Dim SelIdx As Integer
        iCascFrom = 0
        SelIdx = 0
        Try
            ' Raised while the indexes are set here and lowered at the end and in the catch, so
            ' other code can tell these selection changes from the user's.
            ComboInitFlag = True
            For idx = 0 To 4
                LpIdx(idx) = MAXSET
            Next idx
            ' With no source chosen, every list is put on its NONE entry.
            If iLpFrom = MAXSET Then
                cboLp1.SelectedIndex = 0
                cboLp2.SelectedIndex = 0
                cboLp3.SelectedIndex = 0
                cboLp4.SelectedIndex = 0
                cboLp5.SelectedIndex = 0
            Else
                ' goLoops is indexed by loop number, so idx is both the index and the number
                ' compared with each item's LoopNumber below. Any matches beyond five are ignored.
                For idx = 0 To MINOUT
                    iCascFrom = goLoops(WrkgUnit, idx).CascadeFrom
                    If iCascFrom = iLpFrom And SelIdx < 5 Then
                        LpIdx(SelIdx) = idx
                        SelIdx += 1
                    End If
                Next
                Dim newitem As SimpleLpItems
                newitem = New SimpleLpItems
                ' Items are read late-bound as SimpleLpItems. A list with no item for its slot's
                ' loop keeps its current selection, which right after FillLp1's Clear is none.
                For idx = 0 To cboLp1.Items.Count - 1
                    If LpIdx(0) = cboLp1.Items(idx).LoopNumber Then
                        cboLp1.SelectedIndex = idx
                        Exit For
                    End If
                Next idx
                For idx = 0 To cboLp2.Items.Count - 1
                    If LpIdx(1) = cboLp2.Items(idx).LoopNumber Then
                        cboLp2.SelectedIndex = idx
                        Exit For
                    End If
                Next idx
                For idx = 0 To cboLp3.Items.Count - 1
                    If LpIdx(2) = cboLp3.Items(idx).LoopNumber Then
                        cboLp3.SelectedIndex = idx
                        Exit For
                    End If
                Next idx
                For idx = 0 To cboLp4.Items.Count - 1
                    If LpIdx(3) = cboLp4.Items(idx).LoopNumber Then
                        cboLp4.SelectedIndex = idx
                        Exit For
                    End If
                Next idx
                For idx = 0 To cboLp5.Items.Count - 1
                    If LpIdx(4) = cboLp5.Items(idx).LoopNumber Then
                        cboLp5.SelectedIndex = idx
                        Exit For
                    End If
                Next idx
            End If
            ComboInitFlag = False
        Catch e As Exception
            ComboInitFlag = False
            MsgBox(e.Message & vbCrLf & vbCrLf & e.StackTrace, MsgBoxStyle.Critical, "ERROR:Cascade-SetSelIdx")
            If EvLogger Is Nothing = False Then EvLogger.LogEvent(B310CTRL.clsQUAVOVEXEventLogger.LogType.ERR, B310CTRL.clsQUAVOVEXEventLogger.LogTargets.FILE, e.Message & e.StackTrace)
        Finally
        End Try
    End Sub

    ''' <summary>
    ''' Switching the source loop saves pending edits, rebuilds the labels and lists for the new
    ''' source, and then clears the dirty flags.
    ''' </summary>
    Private Sub cboLpFrom_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cboLpFrom.SelectedIndexChanged
        Dim LpName As String
        Dim mcboitem As SimpleLpItems
        Dim idx As Integer
        Dim iDirtyIdx As Integer
        Try
            ' One save covers all slots, so the loop stops at the first dirty flag; it runs before
            ' iLpFrom and the lists change.
            For idx = 0 To 4
                If bCascDirty(idx) = True Then
                    Call SaveAllCascades()
                    Exit For
                End If
            Next idx
            ' With no selection, Items(-1) throws and the catch reports it, leaving iLpFrom
            ' unchanged.
            mcboitem = cboLpFrom.Items(cboLpFrom.SelectedIndex)
            iLpFrom = mcboitem.LoopNumber
            LpName = mcboitem.LoopName
            lblMinOut.Text = "@ " & LpName & " " & RM.Rs("STOU")
            lblMaxOut.Text = "@ " & LpName & " " & RM.Rs("ENDOU")
            Call FillLp1(iLpFrom)
            ' Cleared only after FillLp1 returns; if anything earlier throws, the flags stay set.
            For iDirtyIdx = 0 To 4
                bCascDirty(iDirtyIdx) = False
            Next iDirtyIdx
        Catch ex As Exception
            MsgBox(ex.Message & vbCrLf & vbCrLf & ex.StackTrace, MsgBoxStyle.Critical, "ERROR:Cascade-cboLPFromSelect")
            If EvLogger Is Nothing = False Then EvLogger.LogEvent(B310CTRL.clsQUAVOVEXEventLogger.LogType.ERR, B310CTRL.clsQUAVOVEXEventLogger.LogTargets.FILE, ex.Message & ex.StackTrace)
        Finally
        End Try
    End Sub

    ''' <summary>
    ''' Opens the numeric entry popup for cascade slot idx (1 to 5) and value kind iType, writing
    ''' into text box obj. It exits without a popup when no source is chosen or the slot holds
    ''' MAXSET. The source and target names found in AllCasc form the popup caption.
    ''' </summary>
    Private Sub CallNumber(ByVal obj As System.Windows.Forms.TextBox, ByVal idx As Integer, ByVal iType As Integer)
        Dim idx2 As Integer
        Dim idxFrom As Integer = 0
        Dim idxTo As Integer
        Dim pName As String = ""
        Dim Caption As String
        Dim CascName As String = ""
        Dim PassMin As Double
        Dim PassMax As Double
        Dim frmPop As frmInNumber = Nothing
        idxTo = -1
        Try
            idxFrom = iLpFrom
            If iLpFrom = MAXSET Then
                Exit Sub
            End If
            ' idx must be 1 to 5 here; the flag for that slot is cleared before the popup opens.
            bCascDirty(idx - 1) = False
            ' Each case turns the slot's loop number into a target name and idxTo. If the number
            ' is not in AllCasc, the name stays empty and idxTo stays -1.
            Select Case idx
                Case 1
                    If iLp1 = MAXSET Then
                        Exit Sub
                    Else
                        For idx2 = 0 To MINOUT
                            If AllCasc(idx2).LoopNumber = iLp1 Then
                                CascName = AllCasc(idx2).LoopName
                                idxTo = iLp1
                                Exit For
                            End If
                        Next idx2
                    End If
                Case 2
                    If ilp2 = MAXSET Then
                        Exit Sub
                    Else
                        For idx2 = 0 To MINOUT
                            If AllCasc(idx2).LoopNumber = ilp2 Then
                                CascName = AllCasc(idx2).LoopName
                                idxTo = ilp2
                                Exit For
                            End If
                        Next idx2
                    End If
                Case 3
                    If ilp3 = MAXSET Then
                        Exit Sub
                    Else
                        For idx2 = 0 To MINOUT
                            If AllCasc(idx2).LoopNumber = ilp3 Then
                                CascName = AllCasc(idx2).LoopName
                                idxTo = ilp3
                                Exit For
                            End If
                        Next idx2
                    End If
                Case 4
                    If ilp4 = MAXSET Then
                        Exit Sub
                    Else
                        For idx2 = 0 To MINOUT
                            If AllCasc(idx2).LoopNumber = ilp4 Then
                                CascName = AllCasc(idx2).LoopName
                                idxTo = ilp4
                                Exit For
                            End If
                        Next idx2
                    End If
                Case 5
                    If ilp5 = MAXSET Then
                        Exit Sub
                    Else
                        For idx2 = 0 To MINOUT
                            If AllCasc(idx2).LoopNumber = ilp5 Then
                                CascName = AllCasc(idx2).LoopName
                                idxTo = ilp5
                                Exit For
                            End If
                        Next idx2
                    End If
            End Select
            ' Looks up the source loop's name for the caption; the name is left empty when it is
            ' not found.
            For idx2 = 0 To MINOUT
                If AllCasc(idx2).LoopNumber = iLpFrom Then
                    pName = AllCasc(idx2).LoopName
                    Exit For
                End If
            Next idx2
            Caption = RM.Rs("CASFR") & " " & pName & " " & RM.Rs("CASTO") & " " & CascName
            frmPop = New frmInNumber()
            frmPop.Visible = False
            ' The popup is given the target text box, both loops of the pair (source first, then
            ' target), and the current text shown against label sLabels(iType - MINSET).
            frmPop.SetMasterCtl(obj)
            frmPop.SetUnitLoop(WrkgUnit, idxFrom)
            frmPop.SetUnitLoop(WrkgUnit, idxTo)
            frmPop.IsPump(False)
            frmPop.SetExistingValue(sLabels(iType - MINSET), obj.Text)
            ' Only the MINOUT and MAXOUT kinds get the target's current output range, read from
            ' AllCasc at index idxTo, plus a -100 to 100 limit; other kinds get a zero range.
            If iType = MINOUT Or iType = MAXOUT Then
                PassMin = AllCasc(idxTo).MinOut
                PassMax = AllCasc(idxTo).MaxOut
                frmPop.SetLimits(-100, 100)
                frmPop.SetCascOut(PassMin, PassMax)
            Else
                frmPop.SetCascOut(0, 0)
            End If
            frmPop.SetChangeItem(iType)
            frmPop.Cascade(idx, Caption)
            ' Modal, so the Finally below runs only after the popup closes.
            frmPop.ShowDialog()
            Exit Sub
        Catch e As Exception
            MsgBox(e.Message & vbCrLf & vbCrLf & e.StackTrace, MsgBoxStyle.Critical, "ERROR:Cascade-CallNumber")
            If EvLogger Is Nothing = False Then EvLogger.LogEvent(B310CTRL.clsQUAVOVEXEventLogger.LogType.ERR, B310CTRL.clsQUAVOVEXEventLogger.LogTargets.FILE, e.Message & e.StackTrace)
        Finally
            ' Exit Sub inside Try still reaches Finally, and the Nothing check covers early exits
            ' that happen before the popup is created.
            If frmPop IsNot Nothing Then frmPop.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' Toggles a YES/NO button. A button showing the localized NO becomes YES with the selected
    ''' colors, and any other text becomes NO with the normal colors. The new state is then written
    ''' to LoopActive of every AllCasc entry whose loop number is iLp.
    ''' </summary>
    Private Sub SetButton(ByVal oCmd As System.Windows.Forms.Button, ByVal iLp As Integer)
        Dim iBtnFlag As Boolean = False
        Dim LoopCtr As Integer = 255
        Dim CmdTextNo As String
        Dim CmdTextYes As String
        Try
            CmdTextNo = RM.Rs("NO")
            CmdTextYes = RM.Rs("YES")
            If oCmd.Text = CmdTextNo Then
                oCmd.ForeColor = clrcmdSelFore
                oCmd.BackColor = clrCmdSelBack
                oCmd.Text = CmdTextYes 'text was changed
                iBtnFlag = True
            Else
                oCmd.ForeColor = clrCmdFore
                oCmd.BackColor = clrCmdBack
                oCmd.Text = CmdTextNo 'text was changed
                iBtnFlag = False
            End If
            ' Every matching entry is updated; if none matches, AllCasc is unchanged while the
            ' button still toggles.
            For LoopCtr = 0 To MINOUT
                If AllCasc(LoopCtr).LoopNumber = iLp Then
                    AllCasc(LoopCtr).LoopActive = iBtnFlag
                End If
            Next LoopCtr
            Exit Sub
        Catch e As Exception
            MsgBox(e.Message & vbCrLf & vbCrLf & e.StackTrace, MsgBoxStyle.Critical, "ERROR:Cascade-SetButton")
            If EvLogger Is Nothing = False Then EvLogger.LogEvent(B310CTRL.clsQUAVOVEXEventLogger.LogType.ERR, B310CTRL.clsQUAVOVEXEventLogger.LogTargets.FILE, e.Message & e.StackTrace)
        Finally
        End Try
    End Sub

    ''' <summary>
    ''' Removes loop obj from every slot list except list idx, the one where it was picked, so one
    ''' loop cannot sit in two slots. The NONE entry (MAXSET) is never removed.
    ''' </summary>
    Private Sub RemoveItem(ByVal obj As SimpleLpItems, ByVal idx As Integer)
        Dim item As SimpleLpItems
        Dim nullitem As SimpleLpItems
        nullitem = New SimpleLpItems
        Try
            If obj.LoopNumber = MAXSET Then
                Exit Sub
            End If
            If idx <> 1 Then
                ' If another slot currently holds this loop, that slot is reset to NONE at index
                ' 0. Removing by reference works because FillLp1 put the same instance into all
                ' five lists.
                If iLp1 = obj.LoopNumber Then
                    cboLp1.Items.Remove(obj)
                    cboLp1.SelectedIndex = 0
                    cboLp1.Refresh()
                Else
                    ' Otherwise the first item with the same loop number is removed. The GoTo then
                    ' leaves the For Each at once, so the enumeration does not continue over a
                    ' collection it just changed.
                    For Each item In cboLp1.Items
                        If item.LoopNumber = obj.LoopNumber Then
                            cboLp1.Items.Remove(item)
                            cboLp1.Refresh()
                            GoTo cbo2
                        End If
                    Next
                End If
            End If
' Each label starts the check for the next list, and every list gets the same two-branch
' treatment.
cbo2:
            If idx <> 2 Then
                If ilp2 = obj.LoopNumber Then
                    cboLp2.Items.Remove(obj)
                    cboLp2.SelectedIndex = 0
                    cboLp2.Refresh()
                Else
                    For Each item In cboLp2.Items
                        If item.LoopNumber = obj.LoopNumber Then
                            cboLp2.Items.Remove(item)
                            cboLp2.Refresh()
                            GoTo cbo3
                        End If
                    Next
                End If
            End If
cbo3:
            If idx <> 3 Then
                If ilp3 = obj.LoopNumber Then
                    cboLp3.Items.Remove(obj)
                    cboLp3.SelectedIndex = 0
                    cboLp3.Refresh()
                Else
                    For Each item In cboLp3.Items
                        If item.LoopNumber = obj.LoopNumber Then
                            cboLp3.Items.Remove(item)
                            cboLp3.Refresh()
                            GoTo cbo4
                        End If
                    Next
                End If
            End If
cbo4:
            If idx <> 4 Then
                If ilp4 = obj.LoopNumber Then
                    cboLp4.Items.Remove(obj)
                    cboLp4.SelectedIndex = 0
                    cboLp4.Refresh()
                Else
                    For Each item In cboLp4.Items
                        If item.LoopNumber = obj.LoopNumber Then
                            cboLp4.Items.Remove(item)
                            cboLp4.Refresh()
                            GoTo cbo5
                        End If
                    Next
                End If
            End If
cbo5:
            If idx <> 5 Then
                If ilp5 = obj.LoopNumber Then
                    cboLp5.Items.Remove(obj)
                    cboLp5.SelectedIndex = 0
                    cboLp5.Refresh()
                Else
                    For Each item In cboLp5.Items
                        If item.LoopNumber = obj.LoopNumber Then
                            cboLp5.Items.Remove(item)
                            cboLp5.Refresh()
                            GoTo bye
                        End If
                    Next
                End If
            End If
bye:
            Exit Sub
        Catch ex As Exception
            ' A failure partway leaves the earlier lists already changed and the later ones
            ' untouched.
            MsgBox(ex.Message & vbCrLf & vbCrLf & ex.StackTrace, MsgBoxStyle.Critical, "ERROR:Cascade-RemoveItem")
            If EvLogger Is Nothing = False Then EvLogger.LogEvent(B310CTRL.clsQUAVOVEXEventLogger.LogType.ERR, B310CTRL.clsQUAVOVEXEventLogger.LogTargets.FILE, ex.Message & ex.StackTrace)
        Finally
        End Try
    End Sub

End Class
End Namespace
