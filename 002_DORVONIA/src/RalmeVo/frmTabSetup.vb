' Declares the class-level state and the control references for a partial Windows Forms setup form
' whose tab control holds four pages. Each control is declared WithEvents, so event handlers
' elsewhere in the class can bind to it with Handles clauses. The plain Dim fields are private to
' the form and keep state between those handlers. Option Strict Off permits late binding and
' implicit narrowing conversions in every part of this partial class.
Option Strict Off
Option Explicit On
Imports System.IO
Imports System.Threading
Imports System.Security.AccessControl
Imports System.Data.SqlClient

Namespace RalmeVo
Partial Public Class frmTabSetup
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Class-level Dim fields are private and start at their type defaults until code assigns them:
    ''' False for Boolean, 0 for Integer and Single, and Nothing for String.
    ''' </summary>
    Dim TimeEditFlag As Boolean
    ''' <summary>
    ''' Declared without a size, so it stays Nothing until a ReDim or an assignment gives it
    ''' storage, and indexing it before then throws a NullReferenceException.
    ''' </summary>
    Dim Hdw() As Byte
    Dim Ferm As Boolean
    Dim NumTMFC As Integer
    ''' <summary>
    ''' Single, unlike the Integer fields around it, so it can hold a fractional value.
    ''' </summary>
    Dim TMFCRange As Single
    Dim GasMixMd As Integer
    Dim VesselSize As Integer
    Dim TempName As String
    Dim TempType As Integer
    Dim DualpH As Boolean
    ''' <summary>
    ''' Like SSDOPort below, this array is unallocated at first and must be sized before any element
    ''' is read or written.
    ''' </summary>
    Dim SSpHPort() As Integer
    Dim SSDOPort() As Integer
    Dim ScanWait As Integer
    Dim MaintModeState As Integer
    Dim ModeTimeout As Integer
    ''' <summary>
    ''' Holds no form until one is created and assigned, so any use of it must follow that
    ''' assignment.
    ''' </summary>
    Dim frmWait As frmProgress
    Dim bChanged As Boolean     'used to see if a property has been changed but not saved.
    Dim bSSFlag As Boolean      'diff 01/13/09 add this flag to differentiate between steam sterilizable controllers 
    ''' <summary>
    ''' Starts as Nothing, like the other arrays declared with empty parentheses, and needs sizing
    ''' before it is indexed.
    ''' </summary>
    Dim bSSPortUsed() As Boolean     'diff 01/13/09 store what ports are used
    Dim bNewLoad As Boolean     'diff 04/19/09 set to true to load the SSDOPorts or the SSpHPorts
    Dim bAddingHdw As Boolean   'diff 04/30/09 true when adding hdw from scan and false when brought in from configuration file
    Dim miUnitNumber As Integer 'diff 12/07/09 store this so we can use it to form the path to the STATUS file.
    ''' <summary>
    ''' These seven values, from 0 to 6, match the return codes of the Win32 GetDriveType function,
    ''' so a drive-type result can be compared against them by name.
    ''' </summary>
    Private Const DRIVE_UNKNOWN As Integer = 0 '  The drive type cannot be determined.
    Private Const DRIVE_NO_ROOT_DIR As Integer = 1 '  The root directory does not exist.
    Private Const DRIVE_REMOVABLE As Integer = 2 '  The drive can be removed from the drive.
    Private Const DRIVE_FIXED As Integer = 3 '  The disk cannot be removed from the drive.
    Private Const DRIVE_REMOTE As Integer = 4 '  The drive is a remote (network) drive.
    Private Const DRIVE_CDROM As Integer = 5 '  The drive is a CD-ROM drive.
    Private Const DRIVE_RAMDISK As Integer = 6 '  The drive is a RAM disk.

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' With WithEvents, assigning a new control to one of these fields detaches the handlers bound
    ''' through Handles from the old instance and attaches them to the new one.
    ''' </summary>
    Friend WithEvents lblStName As System.Windows.Forms.Label
    Friend WithEvents btnSetCompName As System.Windows.Forms.Button
    Friend WithEvents lblUID As System.Windows.Forms.Label
    Friend WithEvents chkGasMix As System.Windows.Forms.CheckBox
    Friend WithEvents chkScale As System.Windows.Forms.CheckBox
    Friend WithEvents chkO2N2 As System.Windows.Forms.CheckBox
    Friend WithEvents cmdTMFCScan As System.Windows.Forms.Button
    Friend WithEvents cmbFlow As System.Windows.Forms.ComboBox
    Friend WithEvents btnTest As System.Windows.Forms.Button
    Friend WithEvents GroupBox11 As System.Windows.Forms.GroupBox
    Friend WithEvents Label27 As System.Windows.Forms.Label
    Friend WithEvents txtDG As System.Windows.Forms.TextBox
    Friend WithEvents Label22 As System.Windows.Forms.Label
    Friend WithEvents txtSN As System.Windows.Forms.TextBox
    Friend WithEvents Label21 As System.Windows.Forms.Label
    Friend WithEvents txtIP As System.Windows.Forms.TextBox
    Friend WithEvents btnChgIp As System.Windows.Forms.Button
    Friend WithEvents chkOptoLog As System.Windows.Forms.CheckBox
    Friend WithEvents optBurk As System.Windows.Forms.RadioButton
    Friend WithEvents lblTMFCType As System.Windows.Forms.Label
    Friend WithEvents optBrooks As System.Windows.Forms.RadioButton
    Friend WithEvents lblTMFCAsgn As System.Windows.Forms.Label
    Friend WithEvents lstTMFCAsgn As System.Windows.Forms.ListBox
    Friend WithEvents txtCharSp As System.Windows.Forms.TextBox
    Friend WithEvents Label24 As System.Windows.Forms.Label
    Friend WithEvents cmdSet2X As System.Windows.Forms.Button
    Friend WithEvents cmdSet1X As System.Windows.Forms.Button
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents cmdReset1X As System.Windows.Forms.Button
    Friend WithEvents NewHardware As System.Windows.Forms.ListBox
    Friend WithEvents lstSSPorts As System.Windows.Forms.ListBox
    Friend WithEvents Label19 As System.Windows.Forms.Label
    Friend WithEvents grpBrooks As System.Windows.Forms.GroupBox
    Friend WithEvents Label36 As System.Windows.Forms.Label
    ''' <summary>
    ''' The four serial-number text boxes, txtTMFCSN1 to txtTMFCSN4, are numbered like the four
    ''' pictures picTMFC1 to picTMFC4 below.
    ''' </summary>
    Friend WithEvents txtTMFCSN4 As System.Windows.Forms.TextBox
    Friend WithEvents Label35 As System.Windows.Forms.Label
    Friend WithEvents txtTMFCSN3 As System.Windows.Forms.TextBox
    Friend WithEvents Label34 As System.Windows.Forms.Label
    Friend WithEvents txtTMFCSN2 As System.Windows.Forms.TextBox
    Friend WithEvents Label33 As System.Windows.Forms.Label
    Friend WithEvents Label32 As System.Windows.Forms.Label
    Friend WithEvents Label28 As System.Windows.Forms.Label
    Friend WithEvents txtTMFCSN1 As System.Windows.Forms.TextBox
    Friend WithEvents btnTMFCDone As System.Windows.Forms.Button
    Friend WithEvents picTMFC1 As System.Windows.Forms.PictureBox
    ''' <summary>
    ''' These two picture boxes have no number, unlike picTMFC1 to picTMFC4.
    ''' </summary>
    Friend WithEvents picTMFCOn As System.Windows.Forms.PictureBox
    Friend WithEvents picTMFCOff As System.Windows.Forms.PictureBox
    Friend WithEvents picTMFC4 As System.Windows.Forms.PictureBox
    Friend WithEvents picTMFC3 As System.Windows.Forms.PictureBox
    Friend WithEvents picTMFC2 As System.Windows.Forms.PictureBox
    ''' <summary>
    ''' The tab control holds the four TabPage fields declared after it. The names of the other
    ''' controls do not show which page each one sits on.
    ''' </summary>
    Friend WithEvents tabSetup As System.Windows.Forms.TabControl
    Friend WithEvents tabController As System.Windows.Forms.TabPage
    Friend WithEvents tabRegional As System.Windows.Forms.TabPage
    Friend WithEvents tabHardware As System.Windows.Forms.TabPage
    Friend WithEvents tabRecipe As System.Windows.Forms.TabPage
    Friend WithEvents cmdScan As System.Windows.Forms.Button
    Friend WithEvents lblHdw As System.Windows.Forms.Label
    ''' <summary>
    ''' The Set and Reset buttons are numbered 1 to 4, as are the module list boxes declared below.
    ''' </summary>
    Friend WithEvents cmdSet4 As System.Windows.Forms.Button
    Friend WithEvents cmdSet3 As System.Windows.Forms.Button
    Friend WithEvents cmdSet2 As System.Windows.Forms.Button
    Friend WithEvents cmdSet1 As System.Windows.Forms.Button
    Friend WithEvents cmdReset4 As System.Windows.Forms.Button
    Friend WithEvents cmdReset3 As System.Windows.Forms.Button
    Friend WithEvents cmdReset2 As System.Windows.Forms.Button
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents cmdReset1 As System.Windows.Forms.Button
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    ''' <summary>
    ''' The four module list boxes use the same 1 to 4 numbering as the Set and Reset buttons above.
    ''' </summary>
    Friend WithEvents Unit4Modules As System.Windows.Forms.ListBox
    Friend WithEvents Unit3Modules As System.Windows.Forms.ListBox
    Friend WithEvents Unit2Modules As System.Windows.Forms.ListBox
    Friend WithEvents Unit1Modules As System.Windows.Forms.ListBox
    Friend WithEvents Label14 As System.Windows.Forms.Label
    ''' <summary>
    ''' Like every other control field here, this combo box is Nothing until the designer's
    ''' initialization code creates it, so handlers must not run before the form is constructed.
    ''' </summary>
    Friend WithEvents cmbLanguage As System.Windows.Forms.ComboBox

End Class
End Namespace
