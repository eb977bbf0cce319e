' Wraps the Windows CE registry functions in Coredll so callers can create or open one key, then
' read, write or delete under it and close it. Each private Declare has a public method of the
' same name, told apart only by its parameter list, that forwards to it. RegCreateKeyEx stores the
' handle it gets in m_hResultKey. The query, set, delete and close methods all act on that stored
' handle, so RegCreateKeyEx must run first and RegCloseKey last. RegCloseKey resets the handle to
' 0.
Option Explicit On 
Imports System
Imports System.Runtime.InteropServices
Imports System.Text

Public Class CRegistry
    ''' <summary>
    ''' Predefined root handles passed as hKey to RegCreateKeyEx; with the high bit set, these hex
    ''' literals are negative Integers.
    ''' </summary>
    Public Enum HKEY As Integer
        HKEY_CLASSES_ROOT = &H80000000
        HKEY_CURRENT_USER = &H80000001
        HKEY_LOCAL_MACHINE = &H80000002
        HKEY_USERS = &H80000003
        HKEY_PERFORMANCE_DATA = &H80000004
        HKEY_PERFORMANCE_TEXT = &H80000050
        HKEY_PERFORMANCE_NLSTEXT = &H80000060
        HKEY_CURRENT_CONFIG = &H80000005
    End Enum
    ''' <summary>
    ''' Values for dwOptions in RegCreateKeyEx.
    ''' </summary>
    Public Enum OPTIONS
        REG_OPTION_NON_VOLATILE = 0
        REG_OPTION_VOLATILE = &H1
        REG_OPTION_BACKUP_RESTORE = &H4
    End Enum
    ''' <summary>
    ''' Access flags for samDesired, combined with Or; several names share one value, for example
    ''' READ_CONTROL and the STANDARD_RIGHTS entries are all &amp;H20000.
    ''' </summary>
    Public Enum ACCESS
        READ_CONTROL = &H20000
        STANDARD_RIGHTS_WRITE = &H20000
        STANDARD_RIGHTS_READ = &H20000
        STANDARD_RIGHTS_ALL = &H20000
        SYNCHRONIZE = &H100000
        KEY_CREATE_LINK = &H20
        KEY_CREATE_SUB_KEY = &H4
        KEY_ENUMERATE_SUB_KEYS = &H8
        ''' <summary>
        ''' &amp;H20019 is &amp;H20000 Or KEY_QUERY_VALUE (&amp;H1) Or KEY_ENUMERATE_SUB_KEYS
        ''' (&amp;H8) Or KEY_NOTIFY (&amp;H10), the same as KEY_READ.
        ''' </summary>
        KEY_EXECUTE = &H20019
        KEY_NOTIFY = &H10
        KEY_QUERY_VALUE = &H1
        KEY_SET_VALUE = &H2
        ''' <summary>
        ''' &amp;H2003F is &amp;H20000 plus the six KEY_ flags &amp;H1 through &amp;H20, which sum
        ''' to &amp;H3F.
        ''' </summary>
        KEY_ALL_ACCESS = &H2003F
        KEY_READ = &H20019
        ''' <summary>
        ''' &amp;H20006 is &amp;H20000 Or KEY_SET_VALUE (&amp;H2) Or KEY_CREATE_SUB_KEY (&amp;H4).
        ''' </summary>
        KEY_WRITE = &H20006
    End Enum
    ''' <summary>
    ''' Value types passed as dwType or returned in lpType; REG_DWORD and REG_DWORD_LITTLE_ENDIAN
    ''' share the value 4.
    ''' </summary>
    Public Enum REGTYPE
        REG_NONE = 0
        REG_SZ = 1
        REG_EXPAND_SZ = 2
        REG_BINARY = 3
        REG_DWORD = 4
        REG_DWORD_LITTLE_ENDIAN = 4
        REG_DWORD_BIG_ENDIAN = 5
        REG_LINK = 6
        REG_MULTI_SZ = 7
        REG_RESOURCE_LIST = 8
    End Enum
    ''' <summary>
    ''' Values RegCreateKeyEx writes to lpdwDisposition, telling whether the key was new or already
    ''' existed.
    ''' </summary>
    Public Enum REGDISP
        REG_CREATED_NEW_KEY = 1
        REG_OPENED_EXISTING_KEY = 2
    End Enum
    '=============================================================================================================================================================================================================
    Private Declare Function RegCloseKey Lib "Coredll" (ByVal hKey As Integer) As Integer

    '=============================================================================================================================================================================================================
    Public Function RegCloseKey() As Integer
        If IsNothing(m_hResultKey) Then Return -1

        ' Returns the API result and clears the stored handle so the closed handle is not reused.
        RegCloseKey = RegCloseKey(m_hResultKey)
        m_hResultKey = 0
    End Function

    '=============================================================================================================================================================================================================
    Private Declare Function RegQueryValueEx Lib "Coredll" Alias "RegQueryValueExW" (ByVal hKey As Integer, <MarshalAs(UnmanagedType.LPWStr)> ByVal lpValueName As String, ByVal lpReserved As Integer, ByRef lpType As Integer, ByRef lpData As Byte, ByRef lpcbData As Integer) As Integer
    Public Function RegQueryValueEx(ByVal lpValueName As String, ByRef lpType As Integer, ByRef lpData As String) As Integer
        If IsNothing(m_hResultKey) Then Return -1

        Dim byValue(0) As Byte
        ' A size of 0 with a one-byte buffer makes the first call report the needed size in
        ' m_iBuffLength.
        m_iBuffLength = 0

        ' first call is to retrieve the size of the buffer in bytes
        RegQueryValueEx = RegQueryValueEx(m_hResultKey, lpValueName, 0, lpType, byValue(0), m_iBuffLength)

        ' An empty value returns 0 here and leaves lpData as the caller passed it.
        If (m_iBuffLength = 0) Then Return 0

        ' A nonzero result means the one-byte buffer was too small, so the buffer is resized and
        ' the call repeated. If the first call succeeds, the single byte already read is decoded
        ' below.
        If (RegQueryValueEx <> 0) Then
            ' ReDim takes an upper bound, so a reported size of 6 bytes gives indexes 0 to 5.
            ReDim byValue(m_iBuffLength - 1)

            ' second call is to get the actual value
            RegQueryValueEx = RegQueryValueEx(m_hResultKey, lpValueName, 0, lpType, byValue(0), m_iBuffLength)

            ' A failed second call returns its error code without touching lpData.
            If (RegQueryValueEx <> 0) Then Return RegQueryValueEx
        End If

        Dim EncodedText As Encoding
        ' UTF-16 little-endian with no byte-order mark, matching the wide-character API; a 6-byte
        ' value decodes to 3 characters.
        EncodedText = New UnicodeEncoding(False, False)
        lpData = EncodedText.GetString(byValue, 0, m_iBuffLength)
    End Function

    '=============================================================================================================================================================================================================
    Private Declare Function RegSetValueEx Lib "Coredll" Alias "RegSetValueExW" (ByVal hKey As Integer, <MarshalAs(UnmanagedType.LPWStr)> ByVal lpValueName As String, ByVal Reserved As Integer, ByVal dwType As Integer, <MarshalAs(UnmanagedType.LPWStr)> ByVal lpData As String, ByVal cbData As Integer) As Integer
    Public Function RegSetValueEx(ByVal lpValueName As String, ByVal dwType As Integer, ByVal lpData As String) As Integer
        If IsNothing(m_hResultKey) Then Return -1

        Dim EncodedText As Encoding
        EncodedText = New UnicodeEncoding(False, False)

        ' cbData is the UTF-16 byte count of lpData; "abc" gives 6.
        RegSetValueEx = RegSetValueEx(m_hResultKey, lpValueName, 0, dwType, lpData, EncodedText.GetByteCount(lpData))
    End Function

    '=============================================================================================================================================================================================================
    Private Declare Function RegDeleteKey Lib "Coredll" Alias "RegDeleteKeyW" (ByVal hKey As Integer, <MarshalAs(UnmanagedType.LPWStr)> ByVal lpSubKey As String) As Integer
    Public Function RegDeleteKey(ByVal lpSubKey As String) As Integer
        If IsNothing(m_hResultKey) Then Return -1

        ' Deletes the named subkey under the key opened by RegCreateKeyEx, not under a root key.
        RegDeleteKey = RegDeleteKey(m_hResultKey, lpSubKey)
    End Function

    '=============================================================================================================================================================================================================
    Private Declare Function RegCreateKeyEx Lib "Coredll" Alias "RegCreateKeyExW" (ByVal hKey As Integer, <MarshalAs(UnmanagedType.LPWStr)> ByVal lpSubKey As String, ByVal Reserved As Integer, <MarshalAs(UnmanagedType.LPWStr)> ByVal lpClass As String, ByVal dwOptions As Integer, ByVal samDesired As Integer, ByVal lpSecurityAttributes As Integer, ByRef phkResult As Integer, ByRef lpdwDisposition As Integer) As Integer
    Public Function RegCreateKeyEx(ByVal hKey As Integer, ByVal lpSubKey As String, ByVal lpClass As String, ByVal dwOptions As Integer, ByVal samDesired As Integer, ByVal lpSecurityAttributes As Integer, ByRef lpdwDisposition As Integer) As Integer
        ' Reserved is always passed as 0. The new handle goes into m_hResultKey, which the other
        ' methods use, and the disposition comes back through lpdwDisposition.
        RegCreateKeyEx = RegCreateKeyEx(hKey, lpSubKey, 0, lpClass, dwOptions, samDesired, lpSecurityAttributes, m_hResultKey, lpdwDisposition)
    End Function

    '=============================================================================================================================================================================================================
    Private m_hResultKey As Integer = 0, m_iBuffLength As Integer = 0

    Public Const cApp_GUID As String = "{139349C6-5CF7-4519-A0A7-1821AFB85F94}"
    Public Const cKey_GUID As String = "{013AE5D2-6146-410e-901F-A3674E6CE2EE}"
    Public Const cPas_GUID As String = "{14237EB1-DA2B-413F-BD5E-DBD006F7CFD2}"
    Public Const cSdf_GUID As String = "{EE71AB83-6559-4502-A4D5-7B959BF9C9F7}"
    Public Const cRec_GUID As String = "{84EF5878-3D8E-4bd6-9837-C7CCE7FA9C24}"
    Public Const cRegKey As String = "5597-413F-B038-AA68-4464"
    
End Class
