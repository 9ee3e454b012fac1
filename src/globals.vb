''' <summary>
''' Program-wide switches, set at start and by CInterfaces.New.
''' </summary>
Public Module globals

    Public Enum e_BRAND
        TORLATRA
        SAVE_ENERGY
    End Enum

    Public g_MODE_DEBUG As Boolean
    Public g_MODE_SUPERUSER As Boolean
    Public g_USE_SUPERUSER_PASSWORD As Boolean
    Public g_BRAND As e_BRAND
    ''' <summary>While set, the WSL868 port receives wireless M-Bus telegrams instead of API frames.</summary>
    Public READING_MBUS As Boolean

End Module

''' <summary>
''' Texts by id. The program holds no translation table, so each id gives the default text it is passed.
''' </summary>
Public Module MLString

    Public Function ml_string(ByVal id As Integer, ByVal strDefault As String) As String
        Return strDefault
    End Function

End Module

Public Enum E_TCAPPRESPONSE
    TC_RX_TM_SUCCESS = 1
End Enum
