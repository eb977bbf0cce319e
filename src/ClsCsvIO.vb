Imports System.IO
Imports System.Text
Imports System.Data.SqlServerCe


''' <summary>
''' Imports a CSV file into a new SQL Server Compact table registered in mstテーブル, and exports query
''' results as CSV. Each call opens and closes its own connection.
''' </summary>
Public Class ClsCsvIO
	'Private Fields
	Private m_stConnection As String		'コネクション文字列
	''' <summary>
	''' Used by both splits of import lines, where only its first character counts, and as the
	''' separator between exported fields.
	''' </summary>
	Private m_stDelimiter As String 		'デリミタ

	''' --------------------------------------------------------------------------------
	''' <summary>
	''' コンストラクタ
	''' </summary>
	''' <param name="stConnection">コネクション文字列</param>
	''' <param name="stDelimiter">デリミタ</param>
	''' --------------------------------------------------------------------------------
	Public Sub New(ByVal stConnection As String, ByVal stDelimiter As String)
		m_stConnection = stConnection
		m_stDelimiter = stDelimiter
	End Sub

	''' --------------------------------------------------------------------------------
	''' <summary>
	''' テーブルを作成し追加するメソッド
	''' </summary>
	''' <param name="stTableName">表示テーブル名</param>
	''' <param name="stFieldDisp">表示項目名配列</param>
	''' <param name="iIniColWidth">初期列幅</param>
	''' <returns>追加されたテーブル名</returns>
	''' --------------------------------------------------------------------------------
	Private Function CreateTable(ByVal stTableName As String, _
	ByVal stFieldDisp() As String, ByVal iIniColWidth As Integer) As String
		Dim i As Integer
		Dim j As Integer
		Dim stFldName As String
		Dim stFldNames As String
		Dim stColDefines As String
		Dim stTypes As String
		Dim stWidths As String
		Dim cmdSql As SqlCeCommand
		Dim cnnCsv As SqlCeConnection
		Dim rdrCsv As SqlCeDataReader
		Dim stTable As String

		stTable = "tbl" & UniqueID()
		' A repeated header name stops here, before any connection is opened, so nothing is
		' written.
		For i = 0 To stFieldDisp.GetUpperBound(0)
			For j = i + 1 To stFieldDisp.GetUpperBound(0)
				If stFieldDisp(i) = stFieldDisp(j) Then
					MessageBox.Show("項目名[" & stFieldDisp(i) & "]が重複しています。")
					Return Nothing
				End If
			Next

			stFldName = UniqueID()
			' Each list starts with a comma that Mid(...,2) strips later, e.g. ",fldA,fldB"
			' becomes "fldA,fldB".
			stFldNames = stFldNames & "," & "fld" & stFldName
			' Every column is nvarchar(255), which is why the import cuts values to 255
			' characters.
			stColDefines = stColDefines & "," + "fld" & stFldName + " nvarchar(" & CStr(cMaxLength) & ")"
			stTypes = stTypes & "," & CStr(ClsData.FIELDTYPE.STRING_TYPE)
			stWidths = stWidths & "," & CStr(iIniColWidth)
		Next

		cnnCsv = New SqlCeConnection(m_stConnection)
		cnnCsv.Open()

		cmdSql = New SqlCeCommand
		cmdSql.Connection = cnnCsv
		cmdSql.Parameters.AddWithValue("@TableName", stTableName)

		cmdSql.CommandText = "SELECT 表示テーブル FROM mstテーブル " _
			& "WHERE 表示テーブル=@TableName"
		rdrCsv = cmdSql.ExecuteReader()
		' A display name already in mstテーブル stops the import. Only the physical table name is
		' generated anew.
		If rdrCsv.Read Then
			rdrCsv.Close()
			cnnCsv.Close()
			MessageBox.Show("ﾃｰﾌﾞﾙ名[" & stTableName & "]は既に登録されています。")
			CreateTable = Nothing
		Else
			rdrCsv.Close()
			' @TableName stays on the command and is used again by this INSERT.
			cmdSql.Parameters.AddWithValue("@FieldDisp", Join(stFieldDisp, ","))
			' No column list is given, so the values must follow the column order of mstテーブル.
			cmdSql.CommandText = "INSERT INTO mstテーブル " _
				& "VALUES('" & stTable & "',@TableName,'" & Mid(stFldNames, 2) & "'," _
				& "@FieldDisp,'" & Mid(stTypes, 2) & "','" & Mid(stWidths, 2) & "',NULL)"
			cmdSql.ExecuteNonQuery()
			cmdSql.Parameters.Clear()

			' ID comes first. ImportFromCsv fills it with the running line number.
			cmdSql.CommandText = "CREATE TABLE " & stTable & "(ID int PRIMARY KEY," & Mid(stColDefines, 2) & ")"
			cmdSql.ExecuteNonQuery()

			cnnCsv.Close()
			CreateTable = stTable
		End If
	End Function

	''' --------------------------------------------------------------------------------
	''' <summary>
	''' CSVインポートメソッド
	''' </summary>
	''' <param name="PrgBar">プログレスバー</param>
	''' <param name="stFilePaht">csvファイルパス</param>
	''' <param name="iIniColWidth">初期列幅</param>
	''' --------------------------------------------------------------------------------
	Public Sub ImportFromCsv(ByRef PrgBar As ProgressBar, ByVal stFilePaht As String, _
	ByVal iIniColWidth As Integer)
		Dim cnnCsv As SqlCeConnection
		Dim cmdCsv As SqlCeCommand
		Dim srCsvIn As StreamReader
		Dim stHeader() As String
		Dim i As Integer
		Dim stInsert As String
		Dim stTable As String
		Dim stTableName As String

		PrgBar.Minimum = 0
		' Maximum counts the header line too, so Value reaches it after the last row.
		PrgBar.Maximum = GetFileMaxLine(stFilePaht)

		PrgBar.Value = PrgBar.Minimum
		PrgBar.BringToFront()
		PrgBar.Visible = True
		Application.DoEvents()

		' A byte order mark, if present, takes the place of Shift-JIS.
		srCsvIn = New StreamReader(stFilePaht, Encoding.GetEncoding("shift-jis"), True)
		' Mid is 1-based and LastIndexOfAny is 0-based, hence +2. "\Temp\data.csv" or
		' "/tmp/data.csv" gives "data.csv", then "data". The name must contain a dot, or Mid gets a
		' length of -1 and throws.
		stTableName = Mid(stFilePaht, stFilePaht.LastIndexOfAny("\/".ToCharArray) + 2)
		stTableName = Mid(stTableName, 1, stTableName.LastIndexOf("."))
		' The header row supplies the display names of the columns.
		stHeader = GetCsvConv(srCsvIn.ReadLine)
		PrgBar.Value += 1

		stTable = CreateTable(stTableName, stHeader, iIniColWidth)
		If IsNothing(stTable) Then
			srCsvIn.Close()
			PrgBar.Visible = False
			PrgBar.Value = PrgBar.Minimum
			Exit Sub
		End If

		cnnCsv = New SqlCeConnection(m_stConnection)
		cnnCsv.Open()

		cmdCsv = New SqlCeCommand
		cmdCsv.Connection = cnnCsv

		While srCsvIn.Peek() >= 0
			stHeader = GetCsvConv(srCsvIn.ReadLine)
			cmdCsv.Parameters.Clear()
			' ID is the progress value: 1 for the first data row, 2 for the next, so IDs stay
			' unique. With no column list, every row must split into exactly as many fields as the
			' header.
			stInsert = "INSERT INTO " & stTable & " VALUES(" & PrgBar.Value
			For i = 0 To stHeader.GetUpperBound(0)
				stInsert = stInsert & ",@p" & CStr(i)
				cmdCsv.Parameters.AddWithValue("@p" & CStr(i), Left(stHeader(i), cMaxLength))
			Next
			cmdCsv.CommandText = stInsert + ")"
			cmdCsv.ExecuteNonQuery()

			PrgBar.Value += 1
		End While

		cnnCsv.Close()
		srCsvIn.Close()

		MessageBox.Show("[" & stTableName & "]ﾃｰﾌﾞﾙを登録しました。")

		PrgBar.Visible = False
		PrgBar.Value = PrgBar.Minimum
	End Sub

	''' --------------------------------------------------------------------------------
	''' <summary>
	''' CSVエクスポートメソッド
	''' </summary>
	''' <param name="stSql">SQL文</param>
	''' <param name="stFilePaht">csvファイルパス</param>
	''' --------------------------------------------------------------------------------
	Public Sub ExportToCsv(ByVal stSql As String, ByVal stFilePaht As String)
		Dim cnnCsv As New SqlCeConnection(m_stConnection)
		Dim cmdCsv As New SqlCeCommand
		Dim rdrCsv As SqlCeDataReader
		Dim stContents As String
		Dim srCsvOut As New StreamWriter(stFilePaht, False, Encoding.Unicode)
		Dim i As Integer

		cnnCsv.Open()

		cmdCsv.Connection = cnnCsv
		cmdCsv.CommandText = stSql
		rdrCsv = cmdCsv.ExecuteReader()

		' The header line is written before any row, so an empty result still gives a file with
		' column names. GetName(0) needs at least one column. A quote inside a value is doubled.
		stContents = """" & rdrCsv.GetName(0).Replace("""", """""") & """"

		For i = 1 To rdrCsv.FieldCount - 1
			stContents = stContents & m_stDelimiter & """" & rdrCsv.GetName(i).Replace("""", """""") & """"
		Next

		srCsvOut.WriteLine(stContents)

		While rdrCsv.Read
			stContents = """" & (rdrCsv(0) & "").Replace("""", """""") & """"

			For i = 1 To rdrCsv.FieldCount - 1
				stContents = stContents & m_stDelimiter & """" & (rdrCsv(i) & "").Replace("""", """""") & """"
			Next

			srCsvOut.WriteLine(stContents)
		End While

		rdrCsv.Close()
		cnnCsv.Close()
		srCsvOut.Close()

		' stSql now only holds the file name without folder and extension, for the message.
		stSql = Mid(stFilePaht, stFilePaht.LastIndexOfAny("\/".ToCharArray) + 2)
		stSql = Mid(stSql, 1, stSql.LastIndexOf("."))
		MessageBox.Show("[" & stSql & "]ﾌｧｲﾙを作成しました。")
	End Sub

	''' --------------------------------------------------------------------------------
	''' <summary>
	''' csvデータデータ-変換関数
	''' </summary>
	''' <param name="stValue">変換csvデータ</param>
	''' --------------------------------------------------------------------------------
	Private Function GetCsvConv(ByVal stValue As String) As String()
		Dim i As Integer
		Dim stVal As String
		Dim stConv() As String
		Dim bQuoted As Boolean
		Dim iCurrentCol As Integer

		' A line without a quote is split on the delimiter as is. A line with a quote is
		' rescanned: a quote toggles the quoted state and is dropped, and only a delimiter outside
		' quotes ends a field. "a,b",c gives a,b and c.
		stValue = stValue.Trim()
		stConv = stValue.Split(CChar(m_stDelimiter))

		If stValue.IndexOf("""") <> -1 Then
			iCurrentCol = 0
			bQuoted = False
			' Sized from the split count. ReDim also empties the array.
			ReDim stConv(stConv.GetUpperBound(0))

			For i = 0 To stValue.Length - 1
				stVal = stValue.Substring(i, 1)
				Select Case stVal
				Case """"
					bQuoted = Not bQuoted
				Case CStr(CChar(m_stDelimiter))
					If bQuoted Then
						stConv(iCurrentCol) = stConv(iCurrentCol) & stVal
					Else
						' A field is trimmed when a comma closes it. Empty fields stay Nothing.
						If Not IsNothing(stConv(iCurrentCol)) Then
							stConv(iCurrentCol) = stConv(iCurrentCol).Trim
						End If
						iCurrentCol += 1
					End If
				Case Else
					stConv(iCurrentCol) = stConv(iCurrentCol) & stVal
				End Select
			Next

			' Drops the unused slots. The last field sits at iCurrentCol.
			ReDim Preserve stConv(iCurrentCol)
		End If
		GetCsvConv = stConv
	End Function

	''' --------------------------------------------------------------------------------
	''' <summary>
	''' csvファイル行数取得関数
	''' </summary>
	''' <param name="stFilePaht">csvファイルパス</param>
	''' --------------------------------------------------------------------------------
	Private Function GetFileMaxLine(ByVal stFilePaht As String) As Integer
		' Counts every line, the header included. An empty file gives 0.
		Dim i As Integer = 0
		Dim srCsvIn As New StreamReader(stFilePaht, Encoding.GetEncoding("shift-jis"), True)

		Do
			If IsNothing(srCsvIn.ReadLine) Then
				Exit Do
			End If

			i += 1
		Loop While srCsvIn.Peek() >= 0

		srCsvIn.Close()

		GetFileMaxLine = i
	End Function
End Class
