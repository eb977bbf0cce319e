' Stand-in for the device's SQL Server Compact (System.Data.SqlServerCe), which no registry serves
' for this host. It holds only the members that EzDB calls and hands the work on to SQLite through
' Mono.Data.Sqlite. SQLite has no password: the Password part of a connection string is ignored and
' the file opens without it. A path in the device's form ("\" between folders) opens the same file
' that Mono's managed file calls find under MONO_IOMAP=all.
Imports Mono.Data.Sqlite

Namespace System.Data.SqlServerCe

    Public Class SqlCeConnection
        Friend m_Con As SqliteConnection

        Public Sub New(ByVal stConnection As String)
            m_Con = New SqliteConnection("Data Source=" & GetDataSource(stConnection))
        End Sub

        Public Sub Open()
            m_Con.Open()
        End Sub

        Public Sub Close()
            m_Con.Close()
        End Sub

        Public Sub Dispose()
            m_Con.Dispose()
        End Sub

        ' "Data Source=\Apps\EzDB.sdf;Password=x" gives "/Apps/EzDB.sdf".
        Friend Shared Function GetDataSource(ByVal stConnection As String) As String
            For Each stPart As String In stConnection.Split(";"c)
                If stPart.Trim.StartsWith("Data Source=", StringComparison.OrdinalIgnoreCase) Then
                    Return stPart.Substring(stPart.IndexOf("=") + 1).Trim.Replace("\", "/")
                End If
            Next
            Return Nothing
        End Function
    End Class

    Public Class SqlCeParameter
        Friend m_Param As SqliteParameter

        Public Sub New(ByVal stName As String, ByVal Value As Object)
            m_Param = New SqliteParameter(stName, Value)
        End Sub
    End Class

    Public Class SqlCeParameterCollection
        Private m_Params As SqliteParameterCollection

        Friend Sub New(ByVal Params As SqliteParameterCollection)
            m_Params = Params
        End Sub

        Public Sub Add(ByVal Param As SqlCeParameter)
            m_Params.Add(Param.m_Param)
        End Sub

        Public Sub AddWithValue(ByVal stName As String, ByVal Value As Object)
            m_Params.Add(New SqliteParameter(stName, Value))
        End Sub

        Public Sub Clear()
            m_Params.Clear()
        End Sub
    End Class

    Public Class SqlCeCommand
        Private m_Cmd As New SqliteCommand

        Public WriteOnly Property Connection() As SqlCeConnection
            Set(ByVal Value As SqlCeConnection)
                m_Cmd.Connection = Value.m_Con
            End Set
        End Property

        Public WriteOnly Property CommandText() As String
            Set(ByVal Value As String)
                m_Cmd.CommandText = Value
            End Set
        End Property

        Public ReadOnly Property Parameters() As SqlCeParameterCollection
            Get
                Return New SqlCeParameterCollection(m_Cmd.Parameters)
            End Get
        End Property

        Public Function ExecuteNonQuery() As Integer
            Return m_Cmd.ExecuteNonQuery()
        End Function

        ' The rows are read at once and the statement is closed, so the same command can run
        ' other statements while the caller still reads them.
        Public Function ExecuteReader() As SqlCeDataReader
            Dim Rdr As SqliteDataReader = m_Cmd.ExecuteReader()
            ExecuteReader = New SqlCeDataReader(Rdr)
            Rdr.Close()
        End Function
    End Class

    Public Class SqlCeDataReader
        Private m_stNames() As String
        Private m_Types() As Type
        Private m_Rows As New Collections.Generic.List(Of Object())
        Private m_iRow As Integer = -1

        Friend Sub New(ByVal Rdr As SqliteDataReader)
            ReDim m_stNames(Rdr.FieldCount - 1)
            ReDim m_Types(Rdr.FieldCount - 1)
            For i As Integer = 0 To Rdr.FieldCount - 1
                m_stNames(i) = Rdr.GetName(i)
                m_Types(i) = Rdr.GetFieldType(i)
            Next
            While Rdr.Read()
                Dim Values(Rdr.FieldCount - 1) As Object
                Rdr.GetValues(Values)
                m_Rows.Add(Values)
            End While
        End Sub

        Public Function Read() As Boolean
            m_iRow += 1
            Return m_iRow < m_Rows.Count
        End Function

        Public Sub Close()
        End Sub

        Default Public ReadOnly Property Item(ByVal iIndex As Integer) As Object
            Get
                Return m_Rows(m_iRow)(iIndex)
            End Get
        End Property

        Default Public ReadOnly Property Item(ByVal stName As String) As Object
            Get
                Return m_Rows(m_iRow)(Array.IndexOf(m_stNames, stName))
            End Get
        End Property

        Public ReadOnly Property FieldCount() As Integer
            Get
                Return m_stNames.Length
            End Get
        End Property

        Public Function GetName(ByVal iIndex As Integer) As String
            Return m_stNames(iIndex)
        End Function

        Public Function GetFieldType(ByVal iIndex As Integer) As Type
            Return m_Types(iIndex)
        End Function
    End Class

    Public Class SqlCeEngine
        Private m_stPath As String

        Public Sub New(ByVal stConnection As String)
            m_stPath = SqlCeConnection.GetDataSource(stConnection)
        End Sub

        Public Sub CreateDatabase()
            SqliteConnection.CreateFile(m_stPath)
        End Sub

        ' Writes a compacted copy of the database to the destination's file.
        Public Sub Compact(ByVal stDestConnection As String)
            Dim Con As New SqliteConnection("Data Source=" & m_stPath)
            Dim Cmd As New SqliteCommand("VACUUM INTO @Dest", Con)
            Cmd.Parameters.Add(New SqliteParameter("@Dest", SqlCeConnection.GetDataSource(stDestConnection)))
            Con.Open()
            Cmd.ExecuteNonQuery()
            Con.Close()
        End Sub

        Public Sub Dispose()
        End Sub
    End Class

End Namespace
