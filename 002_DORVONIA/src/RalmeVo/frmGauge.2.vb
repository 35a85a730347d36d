Option Strict Off
Option Explicit On
Imports System.Windows.Forms

Namespace RalmeVo
Partial Public Class frmGauge
	Inherits System.Windows.Forms.Form
	'###############################################################################
	'# Dialog box for setting up a gauge and the transducers                       #
	'###############################################################################
	
End Class
End Namespace
