Imports System.Resources

Namespace RalmeVo
''' <summary>
''' Supplies localized strings from a file-based resource set picked by Language. Language must be
''' set before Rs, since rm starts as Nothing.
''' </summary>
Public Class clsResMgr
    Enum Lang
        English
        German
        French
        Spanish
        Italian
    End Enum
    Private rm As ResourceManager
    Private meLang As Lang
    ''' <summary>
    ''' Any exception, including rm not being set yet or the resource files being unreadable, yields
    ''' "". A name missing from the set makes GetString return Nothing instead.
    ''' </summary>
    Public Function Rs(ByVal Name As String) As String
        Try
            Rs = rm.GetString(Name)
        Catch ex As Exception
            Rs = ""
        End Try
    End Function
    ''' <summary>
    ''' Setting the property replaces rm on every set. Italian and any other value use the English
    ''' set, but meLang keeps the value given, so the getter still reports Italian.
    ''' </summary>
    Property Language() As Lang
        Set(ByVal Value As Lang)
            meLang = Value
            rm = Nothing
            If Value = Lang.English Then
                rm = ResourceManager.CreateFileBasedResourceManager(READDRIVE & "DORVONIA\BF310Eng", ".", Nothing)
            ElseIf Value = Lang.French Then
                rm = ResourceManager.CreateFileBasedResourceManager(READDRIVE & "DORVONIA\BF310Fre", ".", Nothing)
            ElseIf Value = Lang.German Then
                rm = ResourceManager.CreateFileBasedResourceManager(READDRIVE & "DORVONIA\BF310Ger", ".", Nothing)
            ElseIf Value = Lang.Spanish Then
                rm = ResourceManager.CreateFileBasedResourceManager(READDRIVE & "DORVONIA\BF310Spa", ".", Nothing)
            Else
                rm = ResourceManager.CreateFileBasedResourceManager(READDRIVE & "DORVONIA\BF310Eng", ".", Nothing)
            End If
        End Set
        Get
            Language = meLang
        End Get
    End Property
End Class
End Namespace
