Namespace RalmeVo
Partial Class frmTabSetup
    Inherits System.Windows.Forms.Form

    Friend WithEvents GroupBox4 As System.Windows.Forms.GroupBox
    Friend WithEvents cmdSetTime As System.Windows.Forms.Button
    Friend WithEvents txtAMPM As System.Windows.Forms.TextBox
    Friend WithEvents txtMins As System.Windows.Forms.TextBox
    Friend WithEvents Label15 As System.Windows.Forms.Label
    Friend WithEvents txtHours As System.Windows.Forms.TextBox
    Friend WithEvents txtYear As System.Windows.Forms.TextBox
    Friend WithEvents txtDay As System.Windows.Forms.TextBox
    Friend WithEvents txtMonth As System.Windows.Forms.TextBox
    Friend WithEvents GroupBox5 As System.Windows.Forms.GroupBox
    Friend WithEvents optRedox As System.Windows.Forms.RadioButton
    Friend WithEvents optDualpH As System.Windows.Forms.RadioButton
    Friend WithEvents cmbVesselSize As System.Windows.Forms.ComboBox
    Friend WithEvents Label17 As System.Windows.Forms.Label
    Friend WithEvents txtUnitName As System.Windows.Forms.TextBox
    Friend WithEvents GroupBox6 As System.Windows.Forms.GroupBox
    Friend WithEvents optO2Enrh As System.Windows.Forms.RadioButton
    Friend WithEvents cmdDone As System.Windows.Forms.Button
    Friend WithEvents GroupBox3 As System.Windows.Forms.GroupBox
    Friend WithEvents Label13 As System.Windows.Forms.Label
    Friend WithEvents cmbSCADAMode As System.Windows.Forms.ComboBox
    Friend WithEvents txtCompName As System.Windows.Forms.TextBox
    Friend WithEvents Timer1 As System.Windows.Forms.Timer
    Friend WithEvents cmdSetSCADA As System.Windows.Forms.Button
    Friend WithEvents cmdScanX As System.Windows.Forms.Button
    Friend WithEvents cmdSet4X As System.Windows.Forms.Button
    Friend WithEvents cmdSet3X As System.Windows.Forms.Button
    Friend WithEvents cmdReset4X As System.Windows.Forms.Button
    Friend WithEvents cmdReset3X As System.Windows.Forms.Button
    Friend WithEvents cmdReset2X As System.Windows.Forms.Button
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents Label11 As System.Windows.Forms.Label
    Friend WithEvents opt3GasCO2 As System.Windows.Forms.RadioButton
    Friend WithEvents Label12 As System.Windows.Forms.Label
    Friend WithEvents opt3GasNH3 As System.Windows.Forms.RadioButton
    Friend WithEvents GroupBox7 As System.Windows.Forms.GroupBox
    Friend WithEvents cmdLoad As System.Windows.Forms.Button
    Friend WithEvents cmdSave As System.Windows.Forms.Button
    Friend WithEvents cmdDelete As System.Windows.Forms.Button
    Friend WithEvents Label20 As System.Windows.Forms.Label
    Friend WithEvents lstRecipes As System.Windows.Forms.ListBox
    Friend WithEvents Label23 As System.Windows.Forms.Label
    Friend WithEvents cmdSvAs As System.Windows.Forms.Button
    Friend WithEvents GroupBox8 As System.Windows.Forms.GroupBox
    Friend WithEvents cmdUpdate As System.Windows.Forms.Button
    Friend WithEvents lblDLLRev As System.Windows.Forms.Label
    Friend WithEvents lblSoftwareRev As System.Windows.Forms.Label
    Friend WithEvents GroupBox9 As System.Windows.Forms.GroupBox
    Friend WithEvents cmdRefresh As System.Windows.Forms.Button
    Friend WithEvents cmdCal As System.Windows.Forms.Button
    Friend WithEvents cmbMonth As System.Windows.Forms.ComboBox
    Friend WithEvents Label26 As System.Windows.Forms.Label
    Friend WithEvents opt3GasCCpH As System.Windows.Forms.RadioButton
    Friend WithEvents opt2Gas As System.Windows.Forms.RadioButton
    Friend WithEvents opt3GasDO As System.Windows.Forms.RadioButton
    Friend WithEvents opt4Gas As System.Windows.Forms.RadioButton
End Class
End Namespace
