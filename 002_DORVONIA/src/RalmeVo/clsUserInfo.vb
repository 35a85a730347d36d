Option Explicit On

Namespace RalmeVo
''' <summary>
''' One user account: name, password, privilege level and default flag. It converts to and from the
''' 64-byte record layout clsSecurity stores on disk.
''' </summary>
Public Class clsUserInfo
    ''' <summary>
    ''' Privilege levels as clsSecurity stores them (the PL_* values of Globals).
    ''' </summary>
    Public Enum gePermissionLevel
        ePLAdministrator = PL_ADMIN
        ePLSupervisor = PL_SUPV
        ePLOperator = PL_OPER
    End Enum
    Private m_Name As String
    Private m_PW As String
    Private m_PL As Integer
    Private m_Def As Boolean

    Public Sub New(ByVal Name As String, ByVal PW As String, ByVal PL As Integer, ByVal Def As Boolean)
        m_Name = Name
        m_PW = PW
        m_PL = PL
        m_Def = Def
    End Sub
    ''' <summary>
    ''' Layout: bytes 0 to 31 hold the name, 32 to 47 the password and 48 the level, each byte being
    ''' the value plus &amp;H80. Example: "A" (65) is stored as 193. A byte of &amp;H80 (an encoded
    ''' 0) ends a text field early. The default flag is not stored, so accounts read back always
    ''' have it False.
    ''' </summary>
    Public Sub New(ByVal bBuff As Byte())
        Dim i As Integer = 0
        Dim s As String = ""
        While (i < 32) And bBuff(i) <> &H80
            s += Chr(bBuff(i) - &H80)
            i += 1
        End While
        m_Name = s
        i = 32
        s = ""
        While (i < 48) And bBuff(i) <> &H80
            s += Chr(bBuff(i) - &H80)
            i += 1
        End While
        m_PW = s
        m_PL = bBuff(48) - &H80
        m_Def = False
    End Sub
    ''' <summary>
    ''' Fills every byte with &amp;H80 first so unused name and password bytes decode as field ends.
    ''' Names longer than 32 and passwords longer than 16 characters are cut off. A character code
    ''' above 127, or a level outside -128 to 127, pushes a byte past 255 and throws an
    ''' OverflowException.
    ''' </summary>
    Public Function FillBuff() As Byte()
        Dim bBuff(63) As Byte
        Dim i As Integer

        For i = 0 To 63
            bBuff(i) = &H80
        Next
        For i = 0 To Math.Min(Len(m_Name), 32) - 1
            bBuff(i) = Asc(Mid$(m_Name, i + 1, 1)) + &H80
        Next
        For i = 0 To Math.Min(Len(m_PW), 16) - 1
            bBuff(i + 32) = Asc(Mid$(m_PW, i + 1, 1)) + &H80
        Next
        bBuff(48) = m_PL + &H80
        Return (bBuff)
    End Function
    Property UserName() As String
        Set(ByVal Value As String)
            m_Name = Value
        End Set
        Get
            UserName = m_Name
        End Get
    End Property
    Property Password() As String
        Set(ByVal Value As String)
            m_PW = Value
        End Set
        Get
            Password = m_PW
        End Get
    End Property
    Property PrivilegeLevel() As Integer
        Set(ByVal Value As Integer)
            m_PL = Value
        End Set
        Get
            PrivilegeLevel = m_PL
        End Get
    End Property
    Property DefUser() As Boolean
        Set(ByVal Value As Boolean)
            m_Def = Value
        End Set
        Get
            DefUser = m_Def
        End Get
    End Property
End Class
End Namespace
