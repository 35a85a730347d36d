Option Explicit On

Namespace RalmeVo
''' <summary>
''' Serial command package of the gas override (OverrideGasLps declares one); it carries no
''' members that the program uses.
''' </summary>
Public Class clsSCPackage
End Class
End Namespace
