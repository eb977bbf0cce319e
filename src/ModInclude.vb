''' <summary>
''' Holds program-wide constants and the shared globals: the database file name and path, the
''' connection password string, the ClsData instance and the record count.
''' </summary>
Module ModInclude

    Public Const cMaxLength As Integer = 255
    Public Const cIniColWidth As Integer = 50
    Public Const cDelimiter As String = ","
    Public Const cDB_Ver As String = "1.0.0"
    Public Const cDBName As String = "EzDB.sdf"

    Public g_stDbPath As String
    Public g_stDbPass As String = ";Password=YOUR_DB_PASSWORD"
    Public CDat As ClsData
    Public g_bLicenseKey As Boolean

    Public g_iRecordNum As Integer
End Module
