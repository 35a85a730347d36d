Namespace RalmeVo
''' <summary>
''' Manages user accounts in a Collection keyed by upper-cased name and persists them as 64-byte
''' clsUserInfo records in m_File. When security is turned off, that file is moved to m_BkFile and
''' restored when it is turned back on.
''' </summary>
Public Class clsSecurity
    Private m_Users As New Collection
    Private m_CurrentUser As clsUserInfo
    Private m_File As String = WRITEDRIVE & "Active\SecurityInfo.dat"
    Private m_BkFile As String = WRITEDRIVE & "Active\SecurityInfo.bak"
    Private m_Enabled As Boolean

    ''' <summary>
    ''' If a security file exists, security starts enabled and nobody is logged on, so the caller
    ''' must Logon. With no file, the default Admin (level 0, default flag set) is logged on and
    ''' security is off.
    ''' </summary>
    Public Sub New()
        If System.IO.File.Exists(m_File) Then
            m_CurrentUser = Nothing
            m_Enabled = True
            ReadSecurityFile(m_File)
        Else
            Dim defUser As New clsUserInfo("Admin", "ADMIN", 0, True)
            m_Users.Add(defUser, "ADMIN")
            m_CurrentUser = defUser
            m_Enabled = False
        End If

    End Sub
    ''' <summary>
    ''' Reads whole 64-byte records until a read returns fewer bytes, so a trailing partial record
    ''' is ignored. On success the current user and m_Enabled are left as they were.
    ''' </summary>
    Private Sub ReadSecurityFile(ByVal FilePath As String)
        Dim iBytes As Integer
        Dim bBuff(63) As Byte
        Dim oRead As IO.FileStream = Nothing
        Dim bGood As Boolean = False

        Try
            oRead = IO.File.Open(FilePath, IO.FileMode.Open)
            Do
                iBytes = oRead.Read(bBuff, 0, 64)
                If iBytes = 64 Then
                    Dim userItem As New clsUserInfo(bBuff)
                    ' Collection.Add throws on a duplicate key, so two records whose names match
                    ' without regard to case send control to the Catch.
                    m_Users.Add(userItem, UCase(userItem.UserName))
                    bGood = True
                End If

            Loop While iBytes = 64
        Catch ex As Exception
            ' Any read or parse error discards every user loaded so far rather than keeping a
            ' partial list.
            m_Users.Clear()
            bGood = False
        Finally
            If Not oRead Is Nothing Then oRead.Close()
        End Try
        ' Reached with an empty file or after an error: the default Admin is restored, logged on,
        ' and security is disabled.
        If Not bGood Then
            Dim defUser As New clsUserInfo("Admin", "ADMIN", 0, True)
            m_Users.Add(defUser, "ADMIN")
            m_CurrentUser = defUser
            m_Enabled = False
        End If
    End Sub
    ''' <summary>
    ''' Deletes and recreates the file, then writes one FillBuff record per user in collection
    ''' order. It has no Try, so I/O errors reach the caller.
    ''' </summary>
    Public Sub WriteSecurityFile()
        Dim oWrite As IO.FileStream
        Dim userItem As clsUserInfo

        If System.IO.File.Exists(m_File) Then
            System.IO.File.Delete(m_File)
        End If

        oWrite = IO.File.Create(m_File)
        For Each userItem In m_Users
            oWrite.Write(userItem.FillBuff(), 0, 64)
        Next
        oWrite.Close()

    End Sub
    ''' <summary>
    ''' Acts as an add-or-update keyed by UCase(Name), so "bob" and "BOB" are one account. A new
    ''' user is stored under the upper-cased name, while an existing one keeps its stored name.
    ''' Either way the default flag is cleared and the file is rewritten.
    ''' </summary>
    Public Sub AddUser(ByVal Name As String, ByVal PW As String, ByVal PL As Integer)
        Dim userItem As clsUserInfo
        Try
            ' Collection.Item throws for an unknown key; the Catch turns that into Nothing.
            userItem = m_Users.Item(UCase(Name))
        Catch ex As Exception
            userItem = Nothing
        Finally
        End Try
        If userItem Is Nothing Then
            userItem = New clsUserInfo(UCase(Name), PW, PL, False)
            m_Users.Add(userItem, UCase(Name))
        Else
            userItem.Password = PW
            userItem.PrivilegeLevel = PL
            userItem.DefUser = False
        End If
        WriteSecurityFile()
    End Sub
    ''' <summary>
    ''' An unknown name changes nothing and does not rewrite the file.
    ''' </summary>
    Public Sub RemoveUser(ByVal Name As String)
        Dim userItem As clsUserInfo
        Try
            userItem = m_Users.Item(UCase(Name))
        Catch ex As Exception
            userItem = Nothing
        Finally
        End Try
        If Not userItem Is Nothing Then
            m_Users.Remove(UCase(Name))
            WriteSecurityFile()
        End If
    End Sub
    Public ReadOnly Property CurrentUser() As clsUserInfo
        Get
            CurrentUser = m_CurrentUser
        End Get
    End Property
    ''' <summary>
    ''' Clears the current user first, so a failed attempt leaves nobody logged on and returns
    ''' Nothing. The name is matched case-insensitively, but the password must match exactly.
    ''' </summary>
    Public Function Logon(ByVal User As String, ByVal PW As String) As clsUserInfo
        Dim userItem As clsUserInfo
        m_CurrentUser = Nothing

        ' The service reset (user "security") takes its code from the setting DORVONIA_SECURITYRESET;
        ' without it no code resets security.
        Dim sReset As String = Environment.GetEnvironmentVariable("DORVONIA_SECURITYRESET")
        ' The reset works only when the variable is set to a non-empty value and the user name is
        ' exactly lowercase "security". It deletes both files, replaces all users with the default
        ' Admin, logs that user on and turns security off.
        If User = "security" And sReset <> "" And PW = sReset Then
            If System.IO.File.Exists(m_File) Then
                System.IO.File.Delete(m_File)
            End If
            If System.IO.File.Exists(m_BkFile) Then
                System.IO.File.Delete(m_BkFile)
            End If
            userItem = New clsUserInfo("Admin", "ADMIN", 0, True)
            m_Users.Clear()
            m_Users.Add(userItem, "ADMIN")
            m_CurrentUser = userItem
            m_Enabled = False
        Else
            Try
                userItem = m_Users.Item(UCase(User))
                If Not userItem Is Nothing Then
                    If PW = userItem.Password Then
                        m_CurrentUser = userItem
                    End If
                End If
            Catch ex As Exception
            End Try
        End If
        Return m_CurrentUser
    End Function
    Public Sub LogOff()
        m_CurrentUser = Nothing
    End Sub
    ''' <summary>
    ''' Sets the level and saves the file; an unknown user is ignored.
    ''' </summary>
    Public Sub ChangePermissionLevel(ByVal User As String, ByVal PL As Integer)
        Dim userItem As clsUserInfo
        Try
            userItem = m_Users.Item(UCase(User))
        Catch ex As Exception
            userItem = Nothing
        End Try
        If Not userItem Is Nothing Then
            userItem.PrivilegeLevel = PL
            WriteSecurityFile()
        End If
    End Sub
    ''' <summary>
    ''' Returns Nothing for an unknown name instead of throwing.
    ''' </summary>
    Public Function GetUserByName(ByVal Name As String) As clsUserInfo
        Dim userItem As clsUserInfo = Nothing
        Try
            userItem = m_Users.Item(UCase(Name))
        Catch ex As Exception
            Return (Nothing)
        End Try
        Return (userItem)
    End Function
    ''' <summary>
    ''' Requires someone to be logged on, since m_CurrentUser is read without a check. Only a
    ''' level-0 user can change the setting; for anyone else the set is silently ignored.
    ''' </summary>
    Public Property Enabled() As Boolean
        Set(ByVal Value As Boolean)
            If m_CurrentUser.PrivilegeLevel <> 0 Then Exit Property
            ' Turning security on restores the backup over the main file, deletes the backup and
            ' reloads the users. With no backup, the users stay as they are and only the flag
            ' changes.
            If Value And Not m_Enabled Then
                If System.IO.File.Exists(m_BkFile) Then
                    System.IO.File.Copy(m_BkFile, m_File, True)
                    System.IO.File.Delete(m_BkFile)
                    m_Users = Nothing
                    m_Users = New Collection
                    ReadSecurityFile(m_File)
                End If
            ElseIf m_Enabled And Not Value Then
                If System.IO.File.Exists(m_File) Then
                    System.IO.File.Copy(m_File, m_BkFile)
                    System.IO.File.Delete(m_File)
                End If
            End If
            m_Enabled = Value
        End Set
        Get
            Enabled = m_Enabled
        End Get
    End Property
    ''' <summary>
    ''' Exposes the live collection, not a copy; changes made through it reach the file only on the
    ''' next WriteSecurityFile.
    ''' </summary>
    Public ReadOnly Property Users() As Collection
        Get
            Users = m_Users
        End Get
    End Property

End Class
End Namespace
