Option Explicit On

''' <summary>
''' Constants shared by the library and the operator program.
''' </summary>
Public Class clsQUAVOVEXConst
    ' Hardware module slots of a unit, as indexes of clsB310Controller.HdwModules
    Public Enum UnitHardware
        AUX_OP_H = 8    ' auxiliary (optical) pH module
    End Enum
End Class
