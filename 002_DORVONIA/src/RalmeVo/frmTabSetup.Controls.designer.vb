Namespace RalmeVo
Partial Public Class frmTabSetup
    Inherits System.Windows.Forms.Form

    Friend WithEvents cmbMode As System.Windows.Forms.ComboBox
    Friend WithEvents txtUnitID As System.Windows.Forms.TextBox
    Friend WithEvents cmdFactory As System.Windows.Forms.Button
    Friend WithEvents lblType As System.Windows.Forms.Label
    Friend WithEvents lblSize As System.Windows.Forms.Label
    Friend WithEvents lblName As System.Windows.Forms.Label
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents Label16 As System.Windows.Forms.Label
    Friend WithEvents Label18 As System.Windows.Forms.Label
    Friend WithEvents chkOvlMix As System.Windows.Forms.CheckBox
    Friend WithEvents chkOvlTMFC As System.Windows.Forms.CheckBox
    Friend WithEvents cmdSvDef As System.Windows.Forms.Button
    Friend WithEvents cmdExit As System.Windows.Forms.Button
    Friend WithEvents GroupBox10 As System.Windows.Forms.GroupBox
    Friend WithEvents lblCycle As System.Windows.Forms.Label
    Friend WithEvents lblCyTime As System.Windows.Forms.Label
    Friend WithEvents lblOffTime As System.Windows.Forms.Label
    Friend WithEvents txtCyTime As System.Windows.Forms.TextBox
    Friend WithEvents txtOffTime As System.Windows.Forms.TextBox
    Friend WithEvents cmbLogFilter As System.Windows.Forms.ComboBox
    Friend WithEvents lblErLog As System.Windows.Forms.Label
    Friend WithEvents lblScadaActive As System.Windows.Forms.Label
    Friend WithEvents cmdVol As System.Windows.Forms.Button
    Friend WithEvents cmdBkup As System.Windows.Forms.Button
    Friend WithEvents lblBios As System.Windows.Forms.Label
    Friend WithEvents lblUnitType As System.Windows.Forms.Label
    Friend WithEvents lblNumTMFC As System.Windows.Forms.Label
    Friend WithEvents lblRecipeFile As System.Windows.Forms.Label
    Friend WithEvents cmdMaint As System.Windows.Forms.Button
    Friend WithEvents grpUpdate As System.Windows.Forms.GroupBox
    Friend WithEvents lstUpdateFiles As System.Windows.Forms.ListBox
    Friend WithEvents grpBackup As System.Windows.Forms.GroupBox
    Friend WithEvents cmdBkSav As System.Windows.Forms.Button
    Friend WithEvents chkBkupAll As System.Windows.Forms.CheckBox
    Friend WithEvents chkRecipes As System.Windows.Forms.CheckBox
    Friend WithEvents chkConfig As System.Windows.Forms.CheckBox
    Friend WithEvents Button1 As System.Windows.Forms.Button
    Friend WithEvents tabAdmin As System.Windows.Forms.TabPage
    Friend WithEvents lstAdmins As System.Windows.Forms.ListBox
    Friend WithEvents Label25 As System.Windows.Forms.Label
    Friend WithEvents Label29 As System.Windows.Forms.Label
    Friend WithEvents lstSupv As System.Windows.Forms.ListBox
    Friend WithEvents Label30 As System.Windows.Forms.Label
    Friend WithEvents lstOper As System.Windows.Forms.ListBox
    Friend WithEvents btnAddUsr As System.Windows.Forms.Button
    Friend WithEvents btnRmvUsr As System.Windows.Forms.Button
    Friend WithEvents btnAtoS As System.Windows.Forms.Button
    Friend WithEvents btnStoA As System.Windows.Forms.Button
    Friend WithEvents btnStoO As System.Windows.Forms.Button
    Friend WithEvents btnOtoS As System.Windows.Forms.Button
    Friend WithEvents chkEnSec As System.Windows.Forms.CheckBox
    Friend WithEvents ComboBox1 As System.Windows.Forms.ComboBox
    Friend WithEvents Label31 As System.Windows.Forms.Label
    Friend WithEvents btnStatus As System.Windows.Forms.Button
    Friend WithEvents btnClrErrs As System.Windows.Forms.Button

End Class
End Namespace
