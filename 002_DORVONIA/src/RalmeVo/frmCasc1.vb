' Holds the state and designer-declared controls of a Windows Forms form with a "from" loop combo
' box and rows of loop combo boxes, min/max set and out text boxes, and Active buttons. The
' constructor builds the controls through InitializeComponent, and Dispose tears down their
' container. Arrays of LpItems are sized from MAXSET, and the index fields start at that same
' bound.
Option Strict On
Option Explicit On

Imports CGDispCTRL
Imports QUAVOVEXSerialDriver

Namespace RalmeVo

Partial Public Class frmCasc1
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' The four constants are consecutive values 30 to 33, and MAXSET is the one used as the upper
    ''' bound for the arrays below.
    ''' </summary>
    Private Const MINSET As Integer = 30
    Private Const MINOUT As Integer = 31
    Private Const MAXSET As Integer = 32
    Private Const MAXOUT As Integer = 33

    ''' <summary>
    ''' These colours are copied from Globals when the instance is created, because VB runs field
    ''' initializers after MyBase.New and before InitializeComponent; Color is a structure, so later
    ''' changes to Globals do not reach an existing form.
    ''' </summary>
    Private clrCmdBack As System.Drawing.Color = Globals.clrInnerButtonBack
    Private clrCmdFore As System.Drawing.Color = Globals.clrInnerButtonFore
    Private clrCmdSelBack As System.Drawing.Color = Globals.clrInnerButtonSelBack
    Private clrcmdSelFore As System.Drawing.Color = Globals.clrInnerButtonSelFore
    Private ComboInitFlag As Boolean = False
    ''' <summary>
    ''' An upper bound of MAXSET gives 33 slots, indexed 0 through 32.
    ''' </summary>
    Private AllCasc(MAXSET) As LpItems
    Private WrkgUnit As Integer
    ''' <summary>
    ''' Two-dimensional, with 33 rows (0 to 32) and 5 columns (0 to 4), so it holds 165 LpItems
    ''' references, all Nothing until they are assigned.
    ''' </summary>
    Private casc(MAXSET, 4) As LpItems
    Private objFrom As LpItems = Nothing
    Private objTemp As LpItems = Nothing
    ''' <summary>
    ''' A bound of 4 gives five slots, 0 through 4, the same size as bCascDirty.
    ''' </summary>
    Private objLoops(4) As LpItems
    Private sLabels(6) As String
    ''' <summary>
    ''' Each of these indices starts at MAXSET, 32, which is the last valid first index of AllCasc
    ''' and casc.
    ''' </summary>
    Private iLpFrom As Integer = MAXSET
    Private iLp1 As Integer = MAXSET
    Private ilp2 As Integer = MAXSET
    Private ilp3 As Integer = MAXSET
    Private ilp4 As Integer = MAXSET
    Private ilp5 As Integer = MAXSET
    Private bCascDirty(4) As Boolean

#Region " Windows Form Designer generated code "

    ''' <summary>
    ''' InitializeComponent must run before any control field is used, because every WithEvents
    ''' control field is Nothing until then.
    ''' </summary>
    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        ' The components container is disposed only when disposing is True, and the base Dispose
        ' runs in both cases.
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' WithEvents lets methods with a Handles clause for these controls receive their events, and
    ''' the handlers are rebound whenever a field is reassigned.
    ''' </summary>
    Friend WithEvents lblMaxOut As System.Windows.Forms.Label
    Friend WithEvents lblMaxSet As System.Windows.Forms.Label
    Friend WithEvents lblMinOut As System.Windows.Forms.Label
    Friend WithEvents lblMinSet As System.Windows.Forms.Label
    Friend WithEvents lblLoop As System.Windows.Forms.Label
    Friend WithEvents lblEnable As System.Windows.Forms.Label
    Friend WithEvents cboLpFrom As System.Windows.Forms.ComboBox
    Friend WithEvents lblTo As System.Windows.Forms.Label
    Friend WithEvents lblCascFrom As System.Windows.Forms.Label
    Friend WithEvents cmdActive5 As System.Windows.Forms.Button
    Friend WithEvents txtMaxOut5 As System.Windows.Forms.TextBox
    Friend WithEvents txtMinOut5 As System.Windows.Forms.TextBox
    Friend WithEvents txtMaxSet5 As System.Windows.Forms.TextBox
    Friend WithEvents txtMinSet5 As System.Windows.Forms.TextBox
    Friend WithEvents cboLp5 As System.Windows.Forms.ComboBox
    Friend WithEvents Panel5 As System.Windows.Forms.Panel
    Friend WithEvents Panel3 As System.Windows.Forms.Panel
    Friend WithEvents cmdActive1 As System.Windows.Forms.Button
    Friend WithEvents txtMaxOut1 As System.Windows.Forms.TextBox
    Friend WithEvents txtMinOut1 As System.Windows.Forms.TextBox
    Friend WithEvents txtMaxSet1 As System.Windows.Forms.TextBox
    Friend WithEvents cboLp1 As System.Windows.Forms.ComboBox
    Friend WithEvents txtMinSet1 As System.Windows.Forms.TextBox
    Friend WithEvents Pnlcasc As System.Windows.Forms.Panel
    Friend WithEvents Panel2 As System.Windows.Forms.Panel
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents cmdActive2 As System.Windows.Forms.Button
    Friend WithEvents txtMaxOut2 As System.Windows.Forms.TextBox
    Friend WithEvents txtMinOut2 As System.Windows.Forms.TextBox
    Friend WithEvents txtMaxSet2 As System.Windows.Forms.TextBox
    Friend WithEvents txtMinSet2 As System.Windows.Forms.TextBox
    Friend WithEvents cboLp2 As System.Windows.Forms.ComboBox
    Friend WithEvents cmdActive3 As System.Windows.Forms.Button
    Friend WithEvents txtMaxOut3 As System.Windows.Forms.TextBox
#End Region

End Class

End Namespace
