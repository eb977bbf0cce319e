''' <summary>
''' Keeps user-defined tables in a SQL Server CE database. Each table and column is stored under a
''' generated name (tbl/fld plus UniqueID) and mapped to display names through one mstテーブル row,
''' whose field columns hold comma-separated lists that line up by position. The constructor makes
''' sure the folder and database exist, creating mstシステム and mstテーブル on first use, and then loads
''' the system data. GetDataTable fills the shared m_DatTbl; GetModifieRecCount and SetFindInput
''' read that table, and Update writes the grid's added, changed and deleted rows back as generated
''' SQL. The schema methods alter the stored table first and then rewrite its mstテーブル row, each on a
''' connection of its own built from stCon; the overloads that take a connection use the caller's
''' open one and leave it open.
''' </summary>
Public Class ClsData

    ''' <summary>
    ''' With implicit numbering, Id is 0 and LeftCol is 1.
    ''' </summary>
    Public Enum INDEX
        Id
        LeftCol
    End Enum

    ''' <summary>
    ''' With implicit numbering, STRING_TYPE is 0 and NUMERIC_TYPE is 1. These digits are what the
    ''' フィールド型 list stores: CreateTable writes "0,0,0" and CreateField appends the new value. Update
    ''' passes each stored digit to MakeSqlValue's Boolean, where "1" converts to True (value left
    ''' unquoted) and "0" converts to False (value quoted).
    ''' </summary>
    Public Enum FIELDTYPE
        STRING_TYPE
        NUMERIC_TYPE
    End Enum

    ''' <summary>
    ''' One mstテーブル row. The four field members are comma lists kept parallel by position, for
    ''' example entity "fldA,fldB", display "ﾌｨｰﾙﾄﾞ1,ﾌｨｰﾙﾄﾞ2", type "0,1" and a width for each.
    ''' Every method that edits one list must edit the same position in the others.
    ''' </summary>
    Public Structure TTableInfo    ' テーブル情報
        Dim stTableEntity As String
        Dim stTableDisp As String
        Dim stFieldEntity As String
        Dim stFieldDisp As String
        Dim stFieldType As String
        Dim stFieldWidth As String
    End Structure

    ''' <summary>
    ''' Holds the settings kept in mstシステム; DB_Ver is the only key read into it.
    ''' </summary>
    Public Structure TSystemData
        Dim stDB_Ver As String
    End Structure
    ''' <summary>
    ''' Two slots, indexes 0 and 1: slot 0 holds the values as last loaded or saved, and slot 1 is
    ''' the working copy. SaveSystemData writes to the database only when the two differ.
    ''' </summary>
    Private m_TSysDat(1) As TSystemData
    ''' <summary>
    ''' Shared table that GetDataTable rebuilds in place and returns, so callers hold this same
    ''' instance. GetModifieRecCount and SetFindInput read it directly.
    ''' </summary>
    Private m_DatTbl As New DataTable

    ''' <summary>
    ''' The steps run in a fixed order: folder, then database file, then LoadSystemData, which needs
    ''' mstシステム to exist.
    ''' </summary>
    Sub New()
        Dim stDB_Path As String = ""
        Dim stDirectory As String = ""

        '----------------------------------------------------
        '   dbのフルパスを求める
        '----------------------------------------------------
        stDB_Path = ModInclude.g_stDbPath
        ' Cuts Len(cDBName) characters off the end of the full path. g_stDbPath must therefore end
        ' with cDBName: a path ending in a 5-character file name loses those 5 characters and
        ' keeps the folder with its trailing separator.
        stDirectory = stDB_Path.Substring(0, stDB_Path.Length - Len(cDBName))
        '----------------------------------------------------
        '   重複する名称のデータベースが存在するか？
        '   存在する場合はデータベースを新規で作らない
        '----------------------------------------------------
        If System.IO.File.Exists(stDirectory) = False Then  '//このフォルダが存在するか？
            ' File.Exists reports False for a folder, so this branch runs on every construction;
            ' CreateDirectory leaves an existing folder unchanged.
            System.IO.Directory.CreateDirectory(stDirectory) '//このフォルダを作る
        End If

        ' An existing file is used as it is. The schema tables are created only together with a
        ' new database file.
        If System.IO.File.Exists(stDB_Path) = False Then    '//このデータベースが存在するか？
            ' Must finish before LoadSystemData, which reads the mstシステム row seeded here.
            CreateDateBase()
        End If
        '----------------------------------------------------
        '   システムデータ取得
        '----------------------------------------------------
        LoadSystemData()

    End Sub

    ''' <summary>
    ''' 表情報取得
    ''' </summary>
    ''' <param name="stTableDispName">表示ﾃｰﾌﾞﾙ名称</param>
    Public Function GetTableInfo(ByVal stTableDispName As String) As TTableInfo


        ' Opens and closes a connection of its own. The overload below runs the same query on a
        ' connection that the caller has already opened.
        Dim CsceCon As New SqlServerCe.SqlCeConnection(stCon) '================= Conn
        CsceCon.Open()

        Dim CsceCmd As New SqlServerCe.SqlCeCommand '================= Command
        CsceCmd.Connection = CsceCon
        CsceCmd.CommandText = "SELECT * FROM mstテーブル " _
                            & "WHERE 表示テーブル=@TableDisp"
        CsceCmd.Parameters.Add(New SqlServerCe.SqlCeParameter("@TableDisp", stTableDispName & ""))

        Dim CsceDatRdr As SqlServerCe.SqlCeDataReader = CsceCmd.ExecuteReader
        ' The result of Read is not tested, so a row whose 表示テーブル matches the argument must exist.
        ' 表示テーブル is not the key, so if several rows match, the first one read is used.
        CsceDatRdr.Read()

        ' Each reader value is converted implicitly to the String member.
        GetTableInfo.stTableEntity = CsceDatRdr("実体テーブル")
        ' The display name is taken from the argument rather than from the row.
        GetTableInfo.stTableDisp = stTableDispName
        GetTableInfo.stFieldEntity = CsceDatRdr("実体フィールド")
        GetTableInfo.stFieldDisp = CsceDatRdr("表示フィールド")
        GetTableInfo.stFieldType = CsceDatRdr("フィールド型")
        GetTableInfo.stFieldWidth = CsceDatRdr("フィールド幅")

        CsceDatRdr.Close()

        CsceCon.Close()

    End Function

    ''' <summary>
    ''' 表情報取得
    ''' </summary>
    ''' <param name="con">接続済み接続オブジェクト</param>
    ''' <param name="stTableDispName">表示ﾃｰﾌﾞﾙ名称</param>
    Public Function GetTableInfo(ByRef con As SqlServerCe.SqlCeConnection, _
                                 ByVal stTableDispName As String) As TTableInfo

        ' Runs on the caller's open connection and never closes it, so Update can read the
        ' definition on the same connection it then writes through.
        Dim CsceCmd As New SqlServerCe.SqlCeCommand '================= Command
        CsceCmd.Connection = con
        CsceCmd.CommandText = "SELECT * FROM mstテーブル " _
                            & "WHERE 表示テーブル=@TableDisp"
        CsceCmd.Parameters.Add(New SqlServerCe.SqlCeParameter("@TableDisp", stTableDispName & ""))

        Dim CsceDatRdr As SqlServerCe.SqlCeDataReader = CsceCmd.ExecuteReader
        CsceDatRdr.Read()

        GetTableInfo.stTableEntity = CsceDatRdr("実体テーブル")
        GetTableInfo.stTableDisp = stTableDispName
        GetTableInfo.stFieldEntity = CsceDatRdr("実体フィールド")
        GetTableInfo.stFieldDisp = CsceDatRdr("表示フィールド")
        GetTableInfo.stFieldType = CsceDatRdr("フィールド型")
        GetTableInfo.stFieldWidth = CsceDatRdr("フィールド幅")

        ' Only the reader is closed; the connection stays open for the caller.
        CsceDatRdr.Close()

    End Function


    ''' <summary>
    ''' 表情報設定
    ''' </summary>
    ''' <param name="tTblInf">表情報</param>
    Public Sub SetTableInfo(ByVal tTblInf As TTableInfo)

        ' Overwrites every column of the row keyed by 実体テーブル. A caller should start from a
        ' GetTableInfo result and change only the members it means to change. 抽出候補 is left
        ' untouched.
        Dim CsceCon As New SqlServerCe.SqlCeConnection(stCon) '================= Conn
        CsceCon.Open()

        Dim CsceCmd As New SqlServerCe.SqlCeCommand '================= Command
        CsceCmd.Connection = CsceCon

        CsceCmd.CommandText = "UPDATE mstテーブル SET 表示テーブル=@TableDisp" _
                            & ",実体フィールド=@FieldEntity" _
                            & ",表示フィールド=@FieldDisp" _
                            & ",フィールド型=@FieldType" _
                            & ",フィールド幅=@FieldWidth" _
                            & " WHERE 実体テーブル=@TableEntity"
        ' Concatenating with "" turns a Nothing member into an empty string, so no parameter is
        ' ever given Nothing.
        CsceCmd.Parameters.Add(New SqlServerCe.SqlCeParameter("@TableDisp", tTblInf.stTableDisp & ""))
        CsceCmd.Parameters.Add(New SqlServerCe.SqlCeParameter("@FieldEntity", tTblInf.stFieldEntity & ""))
        CsceCmd.Parameters.Add(New SqlServerCe.SqlCeParameter("@FieldDisp", tTblInf.stFieldDisp & ""))
        CsceCmd.Parameters.Add(New SqlServerCe.SqlCeParameter("@FieldType", tTblInf.stFieldType & ""))
        CsceCmd.Parameters.Add(New SqlServerCe.SqlCeParameter("@FieldWidth", tTblInf.stFieldWidth & ""))
        CsceCmd.Parameters.Add(New SqlServerCe.SqlCeParameter("@TableEntity", tTblInf.stTableEntity & ""))
        CsceCmd.ExecuteNonQuery()

        CsceCon.Close()
    End Sub

    ''' <summary>
    ''' DB新規作成
    ''' </summary>
    Private Sub CreateDateBase()

        '----------------------------------------------------
        '   DB作成
        '----------------------------------------------------
        Dim CsceEng As New SqlServerCe.SqlCeEngine(stCon)
        ' Creates the empty database file named in stCon. The engine is disposed before the first
        ' connection opens.
        CsceEng.CreateDatabase()
        CsceEng.Dispose()
        '----------------------------------------------------
        '   dbが新規作成された時点で処理開始
        '----------------------------------------------------
        Dim CsceCon As New SqlServerCe.SqlCeConnection(stCon)
        ' A new database holds no tables yet; the statements that follow build the two schema
        ' tables and seed the version row.
        CsceCon.Open()

        Dim CsceCmd As New SqlServerCe.SqlCeCommand
        CsceCmd.Connection = CsceCon
        ' Key/value table for system settings; 項目名 is the key.
        CsceCmd.CommandText = "CREATE TABLE mstシステム(項目名 nvarchar(10) PRIMARY KEY,設定値 nvarchar(10))"
        CsceCmd.ExecuteNonQuery()
        ' Catalog with one row per user table. The column order here is the order that
        ' CreateTable's INSERT VALUES list relies on.
        CsceCmd.CommandText = "CREATE TABLE mstテーブル(実体テーブル nvarchar(50) PRIMARY KEY,表示テーブル nvarchar(50),実体フィールド ntext,表示フィールド ntext,フィールド型 ntext,フィールド幅 ntext,抽出候補 ntext)"
        CsceCmd.ExecuteNonQuery()
        ' Seeds DB_Ver so that LoadSystemData finds a value on first start.
        CsceCmd.CommandText = "INSERT INTO mstシステム VALUES('DB_Ver','1.0.0')"
        CsceCmd.ExecuteNonQuery()

        CsceCon.Close()
    End Sub

    ''' <summary>
    ''' OldPasswd and NewPasswd are appended directly after the path in the connection strings. Each
    ''' must therefore supply its own separator and keyword, or be empty, as g_stDbPass does in
    ''' stCon.
    ''' </summary>
    Public Sub CompactDB(ByVal FullPath As String, ByVal OldPasswd As String, ByVal NewPasswd As String)
        Dim DbEngine As SqlServerCe.SqlCeEngine

        Try
            DbEngine = New SqlServerCe.SqlCeEngine("Data Source=" & FullPath & OldPasswd)
            ' Compact writes a new file next to the original, named FullPath plus ".tmp": "a.sdf"
            ' becomes "a.sdf.tmp".
            DbEngine.Compact("Data Source=" & FullPath & ".tmp" & NewPasswd)

            DbEngine.Dispose()

            'Compactしたデータベースを元の名前に変更する（元のデータベースを上書きする）
            System.IO.File.Delete(FullPath)
            ' The original is deleted before the compacted copy takes its name. Any failure in the
            ' Try block shows the message and returns; the Finally block still runs.
            System.IO.File.Move(FullPath & ".tmp", FullPath)
        Catch
            MessageBox.Show("DB最適化に失敗しました。")
            Return
        Finally
            DbEngine.Dispose()
        End Try

    End Sub

    ''' <summary>
    ''' The string is rebuilt from the module globals on every read, so a change to g_stDbPath or
    ''' g_stDbPass applies to the next connection opened.
    ''' </summary>
    Public ReadOnly Property stCon() As String
        Get
            stCon = "Data Source=" & ModInclude.g_stDbPath & ModInclude.g_stDbPass
        End Get
    End Property


    ''' <summary>
    ''' 更新レコード数取得
    ''' (dataStateによるレコード数)
    ''' </summary>
    ''' <returns> レコード数 </returns>
    ''' <remarks>dataStateによるレコード数を返す</remarks>
    Public Function GetModifieRecCount() As Integer
        ' Passes a new view rather than the table's DefaultView, so the row-state filters set by
        ' the overload never touch the view that the grid shows.
        GetModifieRecCount = 0
        If IsNothing(m_DatTbl) = True Then
            GetModifieRecCount = 0
        Else
            ' This counts on a view of its own: Mono's grid fails for good when the view that it
            ' shows, scrolled down, is filtered by row state.
            GetModifieRecCount = GetModifieRecCount(New DataView(m_DatTbl))
        End If
    End Function

    ''' <summary>
    ''' 更新レコード数取得
    ''' (dataStateによるレコード数)
    ''' </summary>
    ''' <returns> レコード数 </returns>
    ''' <remarks>dataStateによるレコード数を返す</remarks>
    Private Function GetModifieRecCount(ByRef DataView As DataView) As Integer
        ' Adds up three disjoint row states. With 2 deleted, 1 added and 3 modified rows the
        ' result is 6, the number of statements Update will run.
        DataView.RowStateFilter = DataViewRowState.Deleted
        GetModifieRecCount = DataView.Count

        DataView.RowStateFilter = DataViewRowState.Added
        GetModifieRecCount = GetModifieRecCount + DataView.Count

        DataView.RowStateFilter = DataViewRowState.ModifiedCurrent
        GetModifieRecCount = GetModifieRecCount + DataView.Count

        ' Leaves the view showing all current rows. The view is passed ByRef, so the caller sees
        ' it in that state.
        DataView.RowStateFilter = DataViewRowState.CurrentRows
    End Function
    ''' <summary>
    ''' データベース更新
    ''' </summary>
    ''' <param name="DataView">データビュー</param>
    Public Sub Update(ByRef PrgBar As ProgressBar, ByVal DataView As DataView)

        ' The connection is created here but opened only after the early return for zero changes.
        Dim CsceCon As New SqlServerCe.SqlCeConnection(stCon)
        Dim CsceCmd As New SqlServerCe.SqlCeCommand

        ' The rows are read through a view of their own, in the grid's order, for the reason given
        ' in GetModifieRecCount. It is disposed on the way out: its sort would outlive the columns
        ' that GetDataTable replaces.
        DataView = New DataView(DataView.Table, "", DataView.Sort, DataViewRowState.CurrentRows)

        '--------------------------------------
        '   プログレスバーセットアップ
        '--------------------------------------
        With PrgBar
            ' One progress step per changed row; the three loops below each add 1 per row.
            PrgBar.Minimum = 0
            ' Besides counting, this call leaves the view's filter at CurrentRows.
            PrgBar.Maximum = GetModifieRecCount(DataView)
            PrgBar.Value = PrgBar.Minimum
        End With
        '----------------------------------------
        '   更新データ0はここまで
        '----------------------------------------
        If PrgBar.Maximum = 0 Then
            ' The view is disposed on this early path too; no connection has been opened yet.
            DataView.Dispose()
            Exit Sub
        End If

        '--------------------------------------
        '   プログレスバーの表示
        '--------------------------------------
        PrgBar.BringToFront()
        ' DoEvents lets the bar paint before the long synchronous loops begin.
        PrgBar.Visible = True
        Application.DoEvents()
        '----------------------------------------
        '   インデックス変数定義
        '----------------------------------------
        Dim iIdxRec As Integer
        Dim iIdxFld As Integer
        '----------------------------------------
        '   文字列変数定義
        '----------------------------------------
        Dim stSQL As String
        Dim stSqlFld As String
        Dim stSqlVal As String
        '----------------------------------------
        '   オブジェクト定義
        '----------------------------------------
        Dim DataRowView As DataRowView      '//データ行ビュー

        '----------------------------------------
        '   開く
        '----------------------------------------
        CsceCon.Open()
        ' The DataTable's TableName is looked up next as a display name (表示テーブル), so it must hold
        ' the name that GetDataTable was given.
        CsceCmd.Connection = CsceCon

        '-------------------------------------------------
        '   データ定義取得
        '-------------------------------------------------
        Dim TTblInf As TTableInfo = GetTableInfo(CsceCon, DataView.Table.TableName())  '//データ定義取得
        '----------------------------------------
        '   対象フィールドを配列に格納
        '----------------------------------------
        Dim stFldTp() As String = TTblInf.stFieldType.Split(",")
        Dim stFldEn() As String = TTblInf.stFieldEntity.Split(",")
        '----------------------------------------
        '   削除レコード
        '----------------------------------------
        DataView.RowStateFilter = DataViewRowState.Deleted                      '//削除レコード

        ' Deletes run first, then updates, then inserts. Under the Deleted filter each DataRowView
        ' exposes the row's original values, which is why ID can still be read.
        For iIdxRec = 0 To DataView.Count - 1                                   '//対象レコード数

            DataRowView = DataView.Item(iIdxRec)                                '//データ行を格納

            ' The ID is concatenated as a bare number, for example "DELETE FROM tblX WHERE ID=7".
            stSQL = "DELETE FROM " & TTblInf.stTableEntity _
                  & " WHERE ID=" & DataRowView("ID")                            '//sql文作成

            CsceCmd.CommandText = stSQL                                         '//コマンドテキスト
            CsceCmd.ExecuteNonQuery()                                           '//コマンド実行
            '----------------------------------------
            '   プログレスバー更新
            '----------------------------------------
            PrgBar.Value += 1
        Next
        '----------------------------------------
        '   更新レコード
        '----------------------------------------
        DataView.RowStateFilter = DataViewRowState.ModifiedCurrent                      '//更新レコード

        ' Under ModifiedCurrent each row view gives the edited values.
        For iIdxRec = 0 To DataView.Count - 1                                   '//対象レコード数

            DataRowView = DataView.Item(iIdxRec)                                '//データ行を格納

            ' Every catalog field is written back, not only the ones that changed.
            stSQL = "UPDATE " & TTblInf.stTableEntity & " SET "                 '//対象Table設定
            '----------------------------------------------------------
            '   Setで更新する数値をセット
            '----------------------------------------------------------
            For iIdxFld = 0 To stFldEn.GetUpperBound(0)                         '//全フィールド数だけ

                ' Each column is read from the row by its entity name, so the DataTable's columns
                ' must be named after the entity fields and ID.
                stSqlFld = stFldEn(iIdxFld)                                     '//対象フィールド
                ' The type digit decides quoting: "abc" in a type-0 field gives 'abc', and "12" in
                ' a type-1 field stays 12. An empty value becomes NULL either way.
                stSQL = stSQL & stSqlFld & "=" &
                        MakeSqlValue(DataRowView(stSqlFld) & "", stFldTp(iIdxFld)) & ","

            Next
            '----------------------------------------------------------
            '   最後にWhere句で更新するレコードを指定する
            '----------------------------------------------------------
            stSQL = Strings.Left(stSQL, stSQL.Length - 1) & " WHERE ID=" & DataRowView("ID")

            ' For ID 7 the finished text reads "UPDATE tblX SET fldA='abc',fldB=12 WHERE ID=7",
            ' with the trailing comma already trimmed.
            CsceCmd.CommandText = stSQL                                         '//コマンドテキスト
            CsceCmd.ExecuteNonQuery()                                           '//コマンド実行
            '----------------------------------------
            '   プログレスバー更新
            '----------------------------------------
            PrgBar.Value += 1
        Next

        '----------------------------------------
        '   追加レコード
        '----------------------------------------
        DataView.RowStateFilter = DataViewRowState.Added                        '//追加レコード

        ' Each insert runs before the next GetNewID call on the same connection, so MAX(ID)+1
        ' moves forward: with a highest ID of 4, two added rows get 5 and 6. Any ID the row holds
        ' in the grid is not used.
        For iIdxRec = 0 To DataView.Count - 1                                   '//対象レコード数

            DataRowView = DataView.Item(iIdxRec)                                '//データ行を格納

            ' In this loop stSqlFld collects the column list and stSqlVal the values, while stSQL
            ' briefly holds each field name.
            stSqlFld = "INSERT INTO " & TTblInf.stTableEntity & "(ID,"          '//対象Table設定
            stSqlVal = "VALUES(" & GetNewID(CsceCon, TTblInf.stTableEntity) & ","                 '//値

            '----------------------------------------------------------
            '   フィールド、値を整形
            '----------------------------------------------------------
            For iIdxFld = 0 To stFldEn.GetUpperBound(0)                         '//全フィールド数だけ

                ' Borrows stSQL for the field name; the full statement is assembled into it after
                ' the loop.
                stSQL = stFldEn(iIdxFld)                                        '//対象フィールド
                stSqlFld = stSqlFld & stSQL & ","
                stSqlVal = stSqlVal &
                           MakeSqlValue(DataRowView(stSQL) & "", stFldTp(iIdxFld)) & ","

            Next
            '----------------------------------------------------------
            '   整形文字列組み立て
            '----------------------------------------------------------
            stSqlFld = Strings.Left(stSqlFld, stSqlFld.Length - 1) & ")"        '//以降末尾のカンマを削除
            ' Both lists drop their trailing comma and are closed with ")".
            stSqlVal = Strings.Left(stSqlVal, stSqlVal.Length - 1) & ")"

            ' For example "INSERT INTO tblX(ID,fldA,fldB) VALUES(5,'abc',12)".
            stSQL = stSqlFld & " " & stSqlVal                                   '//SQL文生成

            CsceCmd.CommandText = stSQL                                         '//コマンドテキスト
            CsceCmd.ExecuteNonQuery()                                           '//コマンド実行
            '----------------------------------------
            '   プログレスバー更新
            '----------------------------------------
            PrgBar.Value += 1
        Next

        ' Restores the all-current-rows filter before the view is released.
        DataView.RowStateFilter = DataViewRowState.CurrentRows                  '//更新
        '----------------------------------------
        '   クローズ
        '----------------------------------------
        CsceCon.Close()

        ' Shows the display name held in TableName, not the entity table's name.
        MessageBox.Show("[" & DataView.Table.TableName() & "]ﾃｰﾌﾞﾙを更新しました。")
        '--------------------------------------
        '   プログレスバーの非表示
        '--------------------------------------
        PrgBar.Visible = False
        '--------------------------------------
        '   プログレスバー初期化
        '--------------------------------------
        PrgBar.Value = PrgBar.Minimum
        ' Releases the private view so that its sort does not outlive the columns.
        DataView.Dispose()

    End Sub

    ''' <summary>
    ''' SQL値（長さゼロの場合ヌル）
    ''' </summary>
    ''' <param name="stValue">対象文字列</param>
    ''' <param name="bNumeric">数値か</param>
    ''' <returns>処理後SQL値</returns>
    ''' <remarks>null処理、Sglip処理を行う</remarks>
    Public Function MakeSqlValue(ByVal stValue As String, _
                                 ByVal bNumeric As Boolean) As String
        ' Empty input always becomes NULL, whatever the type, so an empty text value is stored as
        ' NULL rather than ''.
        If stValue.Length = 0 Then
            MakeSqlValue = "NULL"
        ElseIf bNumeric = True Then
            ' A numeric value is inserted verbatim, without quotes.
            MakeSqlValue = stValue
        Else
            ' Embedded quotes are doubled: it's becomes 'it''s'.
            MakeSqlValue = "'" & stValue.Replace("'", "''") & "'"
        End If
    End Function

    ''' <summary>
    ''' システムデータの読み込み
    ''' </summary>
    Private Sub LoadSystemData()
        ' Reads every mstシステム row and picks out the keys it knows.
        Dim CsceCon As New SqlServerCe.SqlCeConnection(stCon)
        Dim CsceCmd As New SqlServerCe.SqlCeCommand

        CsceCon.Open()
        CsceCmd.Connection = CsceCon
        CsceCmd.CommandText = "SELECT * FROM mstシステム"

        Dim CsceDatRdr As SqlServerCe.SqlCeDataReader = CsceCmd.ExecuteReader
        While CsceDatRdr.Read
            ' Only DB_Ver is recognised; other keys are read and ignored.
            Select Case CsceDatRdr("項目名")
                Case "DB_Ver"
                    ' The value is converted implicitly from the reader into the String member.
                    m_TSysDat(0).stDB_Ver = CsceDatRdr("設定値")
            End Select
        End While     '//NEXT
        ' TSystemData is a structure, so this copies the loaded values into the working slot; the
        ' two slots start out equal.
        m_TSysDat(1) = m_TSysDat(0)

        CsceDatRdr.Close()
        CsceCon.Close()
    End Sub

    ''' <summary>
    ''' システムデータオブジェクト変数に保存
    ''' </summary>
    Private Sub SaveSystemData()

        ' Writes to the database only when the working copy has changed since loading, and then
        ' marks both slots equal again.
        Dim CsceCon As New SqlServerCe.SqlCeConnection(stCon)
        Dim CsceCmd As New SqlServerCe.SqlCeCommand

        CsceCon.Open()
        CsceCmd.Connection = CsceCon

        ' DB_Ver is the only setting compared and saved.
        If m_TSysDat(0).stDB_Ver <> m_TSysDat(1).stDB_Ver Then
            CsceCmd.CommandText = "UPDATE mstシステム SET 設定値=@Value WHERE 項目名='DB_Ver'"
            CsceCmd.Parameters.Add(New SqlServerCe.SqlCeParameter("@Value", m_TSysDat(1).stDB_Ver & ""))
            CsceCmd.ExecuteNonQuery()
        End If

        ' After this, a later call writes nothing until slot 1 changes again.
        m_TSysDat(0) = m_TSysDat(1)

        CsceCon.Close()
        CsceCon.Dispose()
    End Sub

    ''' <summary>
    ''' テーブル名称取得
    ''' </summary>
    ''' <returns>テーブル名称</returns>
    Public Function GetTableNames() As String()
        ' Lists every 表示テーブル value in reader order.
        Dim CsceCon As New SqlServerCe.SqlCeConnection(stCon)
        Dim CsceCmd As New SqlServerCe.SqlCeCommand

        CsceCon.Open()
        CsceCmd.Connection = CsceCon
        CsceCmd.CommandText = "SELECT * FROM mstテーブル"

        Dim CsceDatRdr As SqlServerCe.SqlCeDataReader = CsceCmd.ExecuteReader
        ' Starts as Nothing so that an empty catalog can be told apart from a non-empty one.
        Dim stTblNames As String = Nothing
        While CsceDatRdr.Read

            ' Each name is prefixed with a comma. Rows "A" and "B" build ",A,B".
            stTblNames = stTblNames & "," & CsceDatRdr("表示テーブル")
        End While     '//NEXT

        CsceDatRdr.Close()
        CsceCon.Close()
        '----------------------------------------------------
        '   テーブルが一つも存在しないならNOTHING
        '----------------------------------------------------
        If IsNothing(stTblNames) = True Then
            ' With no rows the result is Nothing, not an empty array.
            GetTableNames = Nothing
        Else
            ' Mid from position 2 drops the leading comma: ",A,B" becomes {"A","B"}. A display
            ' name that contains a comma would split into two entries.
            GetTableNames = Mid(stTblNames, 2).Split(",")
        End If

    End Function

    ''' <summary>
    ''' テーブル生成
    ''' </summary>
    ''' <param name="stTableName">テーブル名称</param>
    Public Sub CreateTable(ByVal stTableName As String)
        ' Each UniqueID call must return a different value, or the table and its three columns
        ' would collide.
        Dim stTableEntity As String = "tbl" & UniqueID()                                       '//実体テーブル名（ユニークID）
        Dim stFieldEntity As String = "fld" & UniqueID() & "," _
                                      & "fld" & UniqueID() & "," _
                                      & "fld" & UniqueID()                                  '//実体フィールド名
        ' The three entity names are used both in the catalog row and as column names.
        Dim stFieldEntityArray() As String = stFieldEntity.Split(",")

        Dim CsceCon As New SqlServerCe.SqlCeConnection(stCon)                             ' Connection生成
        CsceCon.Open()                                                                    ' 開く
        Dim CsceCmd As New SqlServerCe.SqlCeCommand                                       ' Command生成
        CsceCmd.Connection = CsceCon                                                      ' Commandにコネクションを登録

        ' Column order follows the mstテーブル definition: entity name, display name (as a parameter),
        ' entity list, display list, type list ("0,0,0", built from STRING_TYPE), width list
        ' (cIniColWidth three times) and NULL for 抽出候補.
        CsceCmd.CommandText = "INSERT INTO mstテーブル VALUES('" & stTableEntity & "',@TableName" _
                            & ",'" & stFieldEntityArray(0) & "," & stFieldEntityArray(1) & "," & stFieldEntityArray(2) _
                            & "','ﾌｨｰﾙﾄﾞ1,ﾌｨｰﾙﾄﾞ2,ﾌｨｰﾙﾄﾞ3','" & FIELDTYPE.STRING_TYPE & "," & FIELDTYPE.STRING_TYPE & "," & FIELDTYPE.STRING_TYPE _
                            & "','" & cIniColWidth & "," & cIniColWidth & "," & cIniColWidth & "',NULL)"
        ' Only the display name, which comes from the caller, is passed as a parameter.
        CsceCmd.Parameters.Add(New SqlServerCe.SqlCeParameter("@TableName", stTableName & ""))

        CsceCmd.ExecuteNonQuery()                                                         ' 実行する
        ' The command is reused for the DDL, which takes no parameters.
        CsceCmd.Parameters.Clear()

        ' Builds the stored table with an int ID key and three nvarchar(cMaxLength) columns. The
        ' catalog row is written first, and the two steps share no transaction.
        CsceCmd.CommandText = "CREATE TABLE " & stTableEntity & "(ID int PRIMARY KEY," & stFieldEntityArray(0) _
                            & " nvarchar(" & cMaxLength & ")," & stFieldEntityArray(1) & " nvarchar(" & cMaxLength & ")," _
                            & stFieldEntityArray(2) & " nvarchar(" & cMaxLength & "))"

        CsceCmd.ExecuteNonQuery()                                                         ' 実行する
        CsceCon.Close()                                                                   ' 閉じる
    End Sub

    ''' <summary>
    ''' テーブル削除
    ''' </summary>
    ''' <param name="stTableDispName">表示テーブル名称</param>
    Public Sub RemoveTable(ByVal stTableDispName As String)
        '-------------------------------------------------
        '   テーブル定義取得
        '-------------------------------------------------
        Dim TTblInf As TTableInfo = GetTableInfo(stTableDispName)       '//テーブル定義取得

        ' The stored table's name comes from the catalog lookup by display name just above.
        Dim CsceCon As New SqlServerCe.SqlCeConnection(stCon)           ' Connection生成
        CsceCon.Open()                                                  ' 開く
        Dim CsceCmd As New SqlServerCe.SqlCeCommand                     ' Command生成
        CsceCmd.Connection = CsceCon                                    ' Commandにコネクションを登録

        '////////////////////////////////////////////////////
        '//  テーブル定義を削除

        CsceCmd.CommandText = "DELETE FROM mstテーブル" _
                            & " WHERE 実体テーブル='" & TTblInf.stTableEntity & "'"
        ' The catalog row goes first, then the table itself.
        CsceCmd.ExecuteNonQuery()                                       ' 実行する

        '////////////////////////////////////////////////////
        '//  実体テーブル削除
        CsceCmd.CommandText = "DROP TABLE " & TTblInf.stTableEntity
        ' The table name is the generated entity name, never the display name.
        CsceCmd.ExecuteNonQuery()                                        ' 実行する

        CsceCon.Close()                                                  ' 閉じる

    End Sub

    ''' <summary>
    ''' フィールドを追加する
    ''' </summary>
    ''' <param name="stTableDispName">表示テーブル名称</param>
    ''' <param name="stFieldName">フィールド名称</param>
    ''' <param name="eFieldType">フィールド型</param>
    Public Sub CreateField(ByVal stTableDispName As String, _
                           ByVal stFieldName As String, _
                           ByVal eFieldType As FIELDTYPE)
        '////////////////////////////////////////////////////
        '//  オブジェクト生成

        Dim stFieldEntity As String = "fld" & UniqueID()

        ' The definition is read on its own connection before this one opens.
        Dim TTblInf As TTableInfo = GetTableInfo(stTableDispName)       '//テーブル定義取得

        Dim CsceCon As New SqlServerCe.SqlCeConnection(stCon)           ' Connection生成
        CsceCon.Open()                                                  ' 開く
        Dim CsceCmd As New SqlServerCe.SqlCeCommand                     ' Command生成
        CsceCmd.Connection = CsceCon                                    ' Commandにコネクションを登録
        '////////////////////////////////////////////////////////////
        '   型に応じて実体フィールドを追加する
        '////////////////////////////////////////////////////////////
        Try
            ' A numeric field becomes a money column; any other type becomes nvarchar(cMaxLength).
            If eFieldType = FIELDTYPE.NUMERIC_TYPE Then
                CsceCmd.CommandText = "ALTER TABLE " & TTblInf.stTableEntity _
                                    & " ADD " & stFieldEntity & " money"
            Else
                CsceCmd.CommandText = "ALTER TABLE " & TTblInf.stTableEntity _
                                    & " ADD " & stFieldEntity & " nvarchar(" & cMaxLength & ")"


            End If

            ' If the ALTER fails, the catch returns before the catalog is touched, so the catalog
            ' and the table stay in step.
            CsceCmd.ExecuteNonQuery()
        Catch
            MessageBox.Show("ﾌｨｰﾙﾄﾞ追加に失敗しました。")
            ' The connection is closed before the early return, since the Try covers only the
            ' ALTER.
            CsceCon.Close()                                                 ' 閉じる
            Return
        End Try

        '////////////////////////////////////////////////////////////
        '   mstTable更新
        '////////////////////////////////////////////////////////////
        CsceCmd.CommandText = "UPDATE mstテーブル SET 実体フィールド='" _
                            & TTblInf.stFieldEntity & "," & stFieldEntity _
                            & "',表示フィールド=@FieldDisp" _
                            & ",フィールド型='" & TTblInf.stFieldType _
                            & "," & eFieldType & "" _
                            & "',フィールド幅='" & TTblInf.stFieldWidth _
                            & "," & cIniColWidth _
                            & "' WHERE 実体テーブル='" & TTblInf.stTableEntity _
                            & "'"
        ' The new field goes to the end of all four lists. Entity "fldA,fldB" gains ",fldC", type
        ' "0,0" gains ",1" for NUMERIC_TYPE, and the width list gains cIniColWidth. Position order
        ' in the catalog, not physical column order, is what Update follows.
        CsceCmd.Parameters.Add(New SqlServerCe.SqlCeParameter("@FieldDisp", TTblInf.stFieldDisp & "," & stFieldName))

        ' Runs only after the column exists.
        CsceCmd.ExecuteNonQuery()

        CsceCon.Close()
    End Sub

    ''' <summary>
    ''' フィールド名称、型の更新
    ''' </summary>
    ''' <param name="PrgBar">プログレスバー</param>
    ''' <param name="stTableDispName">表示テーブル名称</param>
    ''' <param name="stFieldOldDisp">更新前表示フィールド名称</param>
    ''' <param name="stFieldNewDisp">更新後表示フィールド名称</param>
    ''' <param name="eFieldType">更新後フィールド型</param>
    ''' <returns>成功時TRUE、失敗時FALSE</returns>
    ''' <remarks>
    ''' 【処理概要】
    ''' 型に変更がない場合mstTableの書き換えのみで終了
    ''' 以下、フィールドの型に変更がある場合
    ''' ・変換前フィールド型がテキスト→数値＝全てのデータが数値である事を確認する
    '''                     →数値＝常に可能（nullと0は違う）
    ''' ・変換後フィールド型を数値として新規フィールド作成
    ''' ・コピー
    ''' ・旧フィールド削除
    ''' ・mstTable書き換え
    ''' </remarks>
    Public Function ChangeField(ByRef PrgBar As ProgressBar, _
                                ByVal stTableDispName As String, _
                                ByVal stFieldOldDisp As String, _
                                ByVal stFieldNewDisp As String, _
                                ByVal eFieldType As FIELDTYPE) As Boolean

        ' Set by the search below to the field's position in every catalog list.
        Dim iIdxFld As Integer          '//対象フィールドインデックス
        Dim stFieldOldEntity As String     '／／変更元実体フィールド名称
        Dim stFieldNewEntity As String     '／／変更後実体フィールド名称
        Dim stPreVal As String
        '----------------------------------------
        '   テーブル定義取得
        '----------------------------------------
        Dim TTblInf As TTableInfo = GetTableInfo(stTableDispName)

        ' The display list is searched to find the field's position.
        Dim stFieldDispArray() As String = TTblInf.stFieldDisp.Split(",")
        '----------------------------------------
        '   対象フィールドのインデックスを求める
        '----------------------------------------
        For iIdxFld = 0 To stFieldDispArray.GetUpperBound(0)
            ' Exit For leaves iIdxFld at the match. When nothing matches, the loop ends one past
            ' the last index and the Split index below raises an error, so stFieldOldDisp must be
            ' one of the display names.
            If stFieldDispArray(iIdxFld) = stFieldOldDisp Then
                Exit For
            End If
        Next
        ' The same position in the entity list gives the stored column to convert.
        stFieldOldEntity = TTblInf.stFieldEntity.Split(",")(iIdxFld)

        ' Type digits line up with the display names by position.
        Dim stFieldTypeArray() As String = TTblInf.stFieldType.Split(",")
        '----------------------------------------
        '   型の比較
        '----------------------------------------
        If stFieldTypeArray(iIdxFld) = eFieldType Then                                '//同じなら
            ' The stored digit compares numerically with the enum, so "0" equals STRING_TYPE. With
            ' no type change only the display name is rewritten, at its own index, and no data moves.
            stFieldDispArray(iIdxFld) = stFieldNewDisp
            ' Only the display list is rejoined; entity, type and width lists are written back
            ' unchanged.
            TTblInf.stFieldDisp = String.Join(",", stFieldDispArray)
            ' Uses its own connection; nothing else has been opened at this point.
            SetTableInfo(TTblInf)
            Return True
        End If
        '--------------------------------------
        '   プログレスバーセットアップ
        '--------------------------------------
        PrgBar.Minimum = 0
        ' Maximum is set further on, once the direction of the conversion is known.
        PrgBar.Value = PrgBar.Minimum
        '------------------------------------------------------
        '   プログレスバーの表示
        '------------------------------------------------------
        PrgBar.BringToFront()
        PrgBar.Visible = True
        ' DoEvents lets the bar paint before the conversion loops begin.
        Application.DoEvents()
        '////////////////////////////////////////////////////////////
        '   ユニークな実体フィールド名称生成
        '////////////////////////////////////////////////////////////
        stFieldNewEntity = "fld" & UniqueID()


        '////////////////////////////////////////
        '   接続開始
        '////////////////////////////////////////
        Dim CsceCon As New SqlServerCe.SqlCeConnection(stCon)           ' Connection生成
        ' One connection carries every step below, up to the final catalog update.
        CsceCon.Open()                                                  ' 開く
        Dim CsceCmd As New SqlServerCe.SqlCeCommand                     ' Command生成
        CsceCmd.Connection = CsceCon                                    ' Commandにコネクションを登録
        ' Assigned only by the ExecuteReader calls inside the Try.
        Dim CsceDatRdr As SqlServerCe.SqlCeDataReader                   ' CsceDataReader生成
        Try
            '////////////////////////////////////////
            '   数値への変換は入力ﾁｪｯｸ
            '////////////////////////////////////////
            If eFieldType = FIELDTYPE.NUMERIC_TYPE Then
                '------------------------------------------------------
                '   プログレスバー最大値
                '------------------------------------------------------
                PrgBar.Maximum = GetRecordCount(CsceCon, TTblInf.stTableEntity) * 2

                ' A change to numeric makes two passes over all rows, a check and then a copy,
                ' which is why Maximum is twice the row count: 40 rows give 80 steps. This first
                ' pass reads only the old column.
                CsceCmd.CommandText = "SELECT " & stFieldOldEntity & " FROM " & TTblInf.stTableEntity '//データ取得
                CsceDatRdr = CsceCmd.ExecuteReader
                While CsceDatRdr.Read()
                    stPreVal = CsceDatRdr(0) & ""
                    ' A nonzero Integer length counts as True here, so empty and NULL values are
                    ' skipped and never checked.
                    If stPreVal.Length Then                       '//空文字以外
                        ' Each non-empty value must pass IsNumeric after going through
                        ' ModFunction.NarrowNumeric. The first value that fails is shown to the
                        ' user.
                        If IsNumeric(ModFunction.NarrowNumeric(stPreVal)) = False Then  '//数値に変換できない
                            MessageBox.Show("[" & CsceDatRdr(0) & "]は数値に変換できません。")
                            CsceDatRdr.Close()                                      '//閉じる
                            CsceCon.Close()
                            '------------------------------------------------------
                            '   プログレスバー非表示
                            '------------------------------------------------------
                            PrgBar.Visible = False
                            '------------------------------------------------------
                            '   プログレスバー初期化
                            '------------------------------------------------------
                            PrgBar.Value = PrgBar.Minimum
                            ' Returns before any schema change, so the table and the catalog are
                            ' left exactly as they were.
                            Return False
                        End If
                    End If
                    '------------------------------------------------------
                    '   プログレスバー更新
                    '------------------------------------------------------
                    PrgBar.Value += 1
                End While
                ' The check pass is complete; every non-empty value passed.
                CsceDatRdr.Close()                                          '//閉じる
                '////////////////////////////////////////////////////////
                '   数値型の実体フィールドを作成
                '////////////////////////////////////////////////////////
                CsceCmd.CommandText = "ALTER TABLE " & TTblInf.stTableEntity _
                                    & " ADD " & stFieldNewEntity & " money"
                ' The new column is added beside the old one, so the data can be copied across
                ' before the old column is dropped.
                CsceCmd.ExecuteNonQuery()

                '////////////////////////////////////////////////////////
                '   数値型の実体フィールドへコピー
                '////////////////////////////////////////////////////////
                CsceCmd.CommandText = "SELECT ID," & stFieldOldEntity & " FROM " & TTblInf.stTableEntity '//データ取得
                ' The second pass reads ID together with the old value, so each UPDATE can target
                ' its row.
                CsceDatRdr = CsceCmd.ExecuteReader

                While CsceDatRdr.Read()
                    stPreVal = CsceDatRdr(1) & ""
                    ' Empty values are skipped, which leaves the new money column NULL for those
                    ' rows.
                    If stPreVal.Length Then
                        ' The NarrowNumeric result goes in unquoted, for example "UPDATE tblX SET
                        ' fldNew=N WHERE ID=3".
                        CsceCmd.CommandText = "UPDATE " & TTblInf.stTableEntity _
                                & " SET " & stFieldNewEntity _
                                & "=" & ModFunction.NarrowNumeric(stPreVal) _
                                & " WHERE ID=" & CsceDatRdr(0)
                        CsceCmd.ExecuteNonQuery()
                    End If
                    '------------------------------------------------------
                    '   プログレスバー更新
                    '------------------------------------------------------
                    PrgBar.Value += 1
                End While
                ' Both numeric passes are done.
                CsceDatRdr.Close()
            Else
                '------------------------------------------------------
                '   プログレスバー最大値
                '------------------------------------------------------
                PrgBar.Maximum = GetRecordCount(CsceCon, TTblInf.stTableEntity)
                '////////////////////////////////////////////////////////
                '   テキスト型の実体フィールドを作成
                '////////////////////////////////////////////////////////
                CsceCmd.CommandText = "ALTER TABLE " & TTblInf.stTableEntity _
                                    & " ADD " & stFieldNewEntity & " nvarchar(" & cMaxLength & ")"
                ' A change to text needs no check, so this branch makes one pass and Maximum
                ' equals the row count.
                CsceCmd.ExecuteNonQuery()

                '////////////////////////////////////////////////////////
                '   テキスト型の実体フィールドへコピー
                '////////////////////////////////////////////////////////
                CsceCmd.CommandText = "SELECT ID," & stFieldOldEntity & " FROM " & TTblInf.stTableEntity '//データ取得
                ' Reads ID and the old value for every row.
                CsceDatRdr = CsceCmd.ExecuteReader
                While CsceDatRdr.Read()
                    ' Every row is written, including NULL values: concatenating with "" turns
                    ' them into empty strings.
                    CsceCmd.CommandText = "UPDATE " & TTblInf.stTableEntity _
                        & " SET " & stFieldNewEntity _
                        & "=@Value WHERE ID=" & CsceDatRdr(0)
                    ' The command is reused for every row, so the previous @Value must be cleared
                    ' before a new one is added.
                    CsceCmd.Parameters.Clear()
                    ' The old value is passed as a parameter in its string form.
                    CsceCmd.Parameters.Add(New SqlServerCe.SqlCeParameter("@Value", CsceDatRdr(1) & ""))
                    CsceCmd.ExecuteNonQuery()
                    '------------------------------------------------------
                    '   プログレスバー更新
                    '------------------------------------------------------
                    PrgBar.Value += 1
                End While
                CsceDatRdr.Close()
                ' Clears @Value so that the catalog update can add its own parameter.
                CsceCmd.Parameters.Clear()
            End If

            '////////////////////////////////////////////////////////
            '   旧実体フィールドを削除
            '////////////////////////////////////////////////////////
            CsceCmd.CommandText = "ALTER TABLE " & TTblInf.stTableEntity & " DROP COLUMN " & stFieldOldEntity
            ' The old column is dropped only after every row has been copied.
            CsceCmd.ExecuteNonQuery()

            '////////////////////////////////////////////////////////
            '   mstテーブル定義の変更
            '////////////////////////////////////////////////////////
            stFieldTypeArray(iIdxFld) = eFieldType
            ' The new type digit takes the old field's position in the type list.
            TTblInf.stFieldType = String.Join(",", stFieldTypeArray)
            stFieldDispArray(iIdxFld) = stFieldNewDisp
            ' The display list gets the new name at the same position.
            TTblInf.stFieldDisp = String.Join(",", stFieldDispArray)
            ' The new entity name takes the old one's place in the list, keeping its position, so
            ' all four lists stay aligned.
            TTblInf.stFieldEntity = TTblInf.stFieldEntity.Replace(stFieldOldEntity, stFieldNewEntity)

        Catch
            ' Any step that fails inside the Try ends here. Columns already added or dropped
            ' before the failure stay as they are, and the catalog row is not rewritten.
            MessageBox.Show("ﾌｨｰﾙﾄﾞ変更に失敗しました。")
            CsceDatRdr.Close()
            CsceCon.Close()
            '------------------------------------------------------
            '   プログレスバー非表示
            '------------------------------------------------------
            PrgBar.Visible = False
            '------------------------------------------------------
            '   プログレスバー初期化
            '------------------------------------------------------
            PrgBar.Value = PrgBar.Minimum
            ' Reports failure to the caller after the bar has been reset.
            Return False
        End Try

        '----------------------------------------
        '   コミット
        '----------------------------------------
        CsceCmd.CommandText = "UPDATE mstテーブル SET 実体フィールド='" & TTblInf.stFieldEntity _
                            & "',表示フィールド=@FieldDisp" _
                            & ",フィールド型='" & TTblInf.stFieldType _
                            & "',フィールド幅='" & TTblInf.stFieldWidth _
                            & "' WHERE 実体テーブル='" & TTblInf.stTableEntity _
                            & "'"
        ' Clears any parameter left from the branches above, so that only @FieldDisp is bound.
        CsceCmd.Parameters.Clear()
        CsceCmd.Parameters.Add(New SqlServerCe.SqlCeParameter("@FieldDisp", TTblInf.stFieldDisp & ""))
        ' The catalog is rewritten only after the schema change has completed; the width list is
        ' written back unchanged.
        CsceCmd.ExecuteNonQuery()

        ' This single connection was kept open through the whole conversion and the catalog
        ' update.
        CsceCon.Close()
        '------------------------------------------------------
        '   プログレスバー非表示
        '------------------------------------------------------
        PrgBar.Visible = False
        '------------------------------------------------------
        '   プログレスバー初期化
        '------------------------------------------------------
        PrgBar.Value = PrgBar.Minimum
        ' Success is reported only after the catalog update has run.
        Return True
    End Function

    ''' <summary>
    ''' フィールド削除
    ''' </summary>
    ''' <param name="stTableDispName">表示テーブル名称</param>
    ''' <param name="stFieldName">フィールド名称</param>
    ''' <param name="Index">インデックス</param>
    Public Sub RemoveField(ByVal stTableDispName As String, ByVal stFieldName As String, ByVal Index As Integer)
        ' Set by the display-name search below.
        Dim iIdxFld As Integer

        '-------------------------------------------------
        '   テーブル定義取得
        '-------------------------------------------------
        Dim TTblInf As TTableInfo = GetTableInfo(stTableDispName)

        '-------------------------------------------------
        '   フィールドインデックス取得
        '-------------------------------------------------
        Dim stFieldDispArray() As String = TTblInf.stFieldDisp.Split(",")
        ' Finds the position of stFieldName in the display list; that position chooses the column
        ' to drop.
        For iIdxFld = 0 To stFieldDispArray.GetUpperBound(0)
            ' The first matching display name wins.
            If stFieldDispArray(iIdxFld) = stFieldName Then
                Exit For
            End If
        Next

        '-------------------------------------------------
        '   フィールド削除 ☆注意！1999 msdeではサポートされていません
        '-------------------------------------------------
        Dim CsceCon As New SqlServerCe.SqlCeConnection(stCon)           ' Connection生成
        CsceCon.Open()                                                  ' 開く
        Dim CsceCmd As New SqlServerCe.SqlCeCommand                     ' Command生成
        CsceCmd.Connection = CsceCon                                    ' Commandにコネクションを登録
        Try
            ' The column is chosen by the position found from stFieldName, while the catalog lists
            ' below are trimmed at Index, so the caller must pass both for the same field.
            CsceCmd.CommandText = "ALTER TABLE " & TTblInf.stTableEntity & " DROP COLUMN " & TTblInf.stFieldEntity.Split(",")(iIdxFld)
            CsceCmd.ExecuteNonQuery()

        Catch
            MessageBox.Show("ﾌｨｰﾙﾄﾞ削除に失敗しました。")
            CsceCon.Close()
            ' A failed DROP returns before the catalog is changed, so the catalog and the table
            ' stay in step.
            Return
        End Try
        '-------------------------------------------------
        '   mstTable更新
        '-------------------------------------------------
        CsceCmd.CommandText = "UPDATE mstテーブル SET 実体フィールド='" _
                            & DeleteDelimiterAt(TTblInf.stFieldEntity, Index, ",") _
                            & "',表示フィールド=@FieldDisp" _
                            & ",フィールド型='" _
                            & DeleteDelimiterAt(TTblInf.stFieldType, Index, ",") _
                            & "',フィールド幅='" _
                            & DeleteDelimiterAt(TTblInf.stFieldWidth, Index, ",") _
                            & "' WHERE 実体テーブル='" & TTblInf.stTableEntity _
                            & "'"
        ' DeleteDelimiterAt removes the same position from all four lists: "fldA,fldB,fldC" with
        ' Index 1 becomes "fldA,fldC".
        CsceCmd.Parameters.Add(New SqlServerCe.SqlCeParameter("@FieldDisp", DeleteDelimiterAt(TTblInf.stFieldDisp, Index, ",") & ""))

        ' Runs only after the column has been dropped.
        CsceCmd.ExecuteNonQuery()

        CsceCon.Close()

    End Sub

    ''' <summary>
    ''' データテーブル取得
    ''' </summary>
    ''' <param name="stTableName">テーブル名称</param>
    ''' <returns>DataTable</returns>
    Public Function GetDataTable(ByVal stTableName As String, _
                                 ByVal stSqlString As String) As DataTable

        ' Runs stSqlString as given; stTableName only sets TableName, which Update later looks up
        ' as the display name.
        Dim CsceCon As New SqlServerCe.SqlCeConnection(stCon)   ' Connection生成
        Dim CsceCmd As New SqlServerCe.SqlCeCommand             ' Command生成

        CsceCon.Open()                                          ' 開く
        CsceCmd.Connection = CsceCon                            ' Commandにコネクションを登録
        CsceCmd.CommandText = stSqlString                       ' CommandTextにSQL文を設定する

        ' The reader's field names and types shape the DataTable's columns.
        Dim CsceDatRdr As SqlServerCe.SqlCeDataReader = CsceCmd.ExecuteReader
        '-------------------------------------------------
        '   定義入力
        '-------------------------------------------------
        Dim DatRcd As DataRow                   'データ行
        Dim intRecCount As Integer              '//レコードカウント
        Dim iIdxRec As Integer
        '-------------------------------------------------
        '   データテーブルクリーン
        '-------------------------------------------------
        m_DatTbl.Clear()
        ' The default view's sort is reset first, so no sort still names a column that
        ' Columns.Clear is about to remove.
        m_DatTbl.DefaultView.Sort = ""
        ' This name is what Update and its completion message use.
        m_DatTbl.TableName = stTableName                        'テーブル名称設定

        ' Columns are rebuilt from each query's result, so the entity names and ID become column
        ' names, as Update needs.
        m_DatTbl.Columns.Clear()
        ' Each column keeps the reader's name and type.
        For iIdxRec = 0 To CsceDatRdr.FieldCount - 1            'カラムループ
            m_DatTbl.Columns.Add(New DataColumn(CsceDatRdr.GetName(iIdxRec), _
                                                CsceDatRdr.GetFieldType(iIdxRec)))
        Next
        '-------------------------------------------------
        '   データテーブルクリーン
        '-------------------------------------------------
        m_DatTbl.Rows.Clear()

        ' Stops after g_iRecordNum rows: with 100 and a query returning 250 rows, 100 are loaded,
        ' and with 0 the table stays empty.
        While CsceDatRdr.Read
            If intRecCount >= g_iRecordNum Then
                Exit While
            End If
            ' New rows are built against the columns just defined.
            DatRcd = m_DatTbl.NewRow
            For iIdxRec = 0 To CsceDatRdr.FieldCount - 1            'カラムループ
                ' Values are copied by position, which matches the column order created above.
                DatRcd(iIdxRec) = CsceDatRdr(iIdxRec)
            Next

            ' Each row added here is Added until AcceptChanges runs.
            m_DatTbl.Rows.Add(DatRcd)                           'データテーブルに追加
            intRecCount += 1                                    'カウントアップ
        End While     '//NEXT

        ' AcceptChanges then marks every loaded row Unchanged, so GetModifieRecCount starts at 0
        ' and Update sees only edits made after this call.
        CsceCon.Close()
        '-------------------------------------------------
        '   変更を確定
        '-------------------------------------------------
        m_DatTbl.AcceptChanges()
        '-------------------------------------------------
        '   関数リターンへ代入
        '-------------------------------------------------
        GetDataTable = m_DatTbl

    End Function

    ''' <summary>
    ''' 検索項目セット
    ''' </summary>
    ''' <param name="Style">ｽﾀｲﾙオブジェクト群</param>
    ''' <param name="CmbBx">コンボボックス</param>
    Public Sub SetFindItem(ByVal Style() As DataGridTextBoxColumn,
                           ByRef CmbBx As ComboBox)


        ' Fills the search combo with one item per grid column style, after a blank first item.
        With CmbBx
            '-----------------------------------------------------
            '   コンボボックスプロパティ再設定
            '-----------------------------------------------------
            .DisplayMember = "Disp"
            ' Each item pairs a value with the text shown for it.
            .ValueMember = "Value"
            '-----------------------------------------------------
            '   コンボボックスにスタイル情報をセット
            '-----------------------------------------------------
            .Items.Clear()
            ' Index 0 is the blank item, with value "0".
            .Items.Add(New ClsBoxItem("0", ""))                     '//先頭は空白をデフォルトで
            ' The loop starts at 1, so Style(0) never gets an item.
            For iIdxRec As Integer = 1 To Style.GetUpperBound(0)    '//ループ
                ' Each item pairs a column's MappingName, as its value, with its HeaderText, as
                ' its shown text.
                .Items.Add(New ClsBoxItem(Style(iIdxRec).MappingName,
                                          Style(iIdxRec).HeaderText))
            Next

            ' Selects the blank item.
            .SelectedIndex = 0                                      '//ｲﾝﾃﾞｯｸｽ初期化
        End With

    End Sub

    ''' <summary>
    ''' 検索項目セット
    ''' </summary>
    ''' <param name="stTableName">テーブル名称</param>
    ''' <param name="CmbBx">コンボボックス</param>
    ''' <param name="Index">インデックス</param>
    Public Sub SetFindInput(ByVal stTableName As String,
                            ByRef CmbBx As ComboBox,
                            ByVal Index As Integer)
        ' This keeps the last column filled across calls. It starts at 0, so a first call with
        ' Index 0 returns without filling the list. A list emptied since (another table, or the
        ' blank item) is filled again.
        Static iSavIndex As Integer

        ' Both conditions are evaluated, since VB's And does not short-circuit. A non-empty list
        ' for the same column is kept as it is.
        If iSavIndex = Index And CmbBx.Items.Count <> 0 Then
            Exit Sub
        End If

        ' Values come from the shared m_DatTbl; stTableName plays no part in the lookup.
        Dim DatTbl As DataTable = m_DatTbl
        Dim iCntRec As Integer
        Dim stCboVal As String
        Dim iIdxRec As Integer

        '-----------------------------------------------------------
        '   コンボボックスクリーン
        '-----------------------------------------------------------
        CmbBx.Items.Clear()
        '-----------------------------------------------------------
        '   値セット　（重複を避けて）
        '-----------------------------------------------------------
        For iIdxRec = 0 To DatTbl.Rows.Count - 1                    'ループ
            ' Index is a column position in m_DatTbl; DBNull turns into "" through the
            ' concatenation.
            stCboVal = DatTbl.Rows(iIdxRec)(Index) & ""

            ' Only distinct values are added, compared as strings.
            If CmbBx.Items.Contains(stCboVal) = False Then
                CmbBx.Items.Add(stCboVal)

                ' The counter is tested before it is incremented, so the loop stops after the
                ' 102nd distinct value has been added.
                If iCntRec > 100 Then Exit For                      '//100以上超えたら抜け
                iCntRec += 1
            End If
        Next

        DatTbl = Nothing                                            '//objectクリア
        ' Remembers the column so that the next call with the same Index can return early.
        iSavIndex = Index                                           '//インデックス保存

    End Sub

    ''' <summary>
    ''' デリミタ位置の値削除
    ''' </summary>
    ''' <param name="stSrcValue">対象文字列</param>
    ''' <param name="Index">インデックス</param>
    ''' <param name="Delimiter">デリミタ</param>
    ''' <returns>処理後文字列</returns>
    Private Function DeleteDelimiterAt(ByVal stSrcValue As String, _
                                       ByVal Index As Integer, _
                                       Optional ByVal Delimiter As String = ",") As String

        ' Splits the list, then rebuilds it without the element at Index.
        Dim stReturn() As String = stSrcValue.Split(Delimiter)
        Dim stWork As String = Nothing
        Dim iIdxFld As Integer

        ' An Index outside the list's range removes nothing, and the list comes back unchanged.
        For iIdxFld = 0 To stReturn.GetUpperBound(0)
            If iIdxFld <> Index Then
                ' Every kept element gets a leading delimiter: "0,1,0" with Index 1 builds ",0,0".
                stWork = stWork & Delimiter & stReturn(iIdxFld)
            End If
        Next
        ' Mid from position 2 drops the first delimiter: ",0,0" becomes "0,0".
        Return Mid(stWork, 2)

    End Function

    ''' <summary>
    ''' 新規レコードIDを関数リターンに返す
    ''' </summary>
    ''' <param name="con">接続された状態のコネクション</param>
    ''' <param name="stTableEntityName">実体テーブル名</param>
    ''' <returns>新規レコードID</returns>
    Private Overloads Function GetNewID(ByRef con As SqlServerCe.SqlCeConnection, _
                 ByVal stTableEntityName As String) As Integer

        ' Runs on the caller's open connection, which Update is already using for its inserts.
        Dim CsceCmd As New SqlServerCe.SqlCeCommand     ' Command生成

        CsceCmd.Connection = con                            ' Commandにコネクションを登録
        ' The next ID is one more than the current highest: IDs 1, 2 and 7 give 8.
        CsceCmd.CommandText = "SELECT MAX(ID)+1 FROM " & stTableEntityName

        Dim CsceDatRdr As SqlServerCe.SqlCeDataReader = CsceCmd.ExecuteReader
        If CsceDatRdr.Read Then
            ' An empty table makes MAX return NULL, so the first ID is 1.
            If IsDBNull(CsceDatRdr(0)) = True Then
                GetNewID = 1
            Else
                ' The reader value is converted implicitly to Integer.
                GetNewID = CsceDatRdr(0)
            End If

        Else
            GetNewID = 1
        End If      'NEXT

        ' Only the reader is closed; the caller's connection stays open.
        CsceDatRdr.Close()
    End Function

    ''' <summary>
    ''' レコード数を返す
    ''' </summary>
    ''' <param name="con">接続された状態のコネクション</param>
    ''' <param name="stTableEntityName">実体テーブル名</param>
    ''' <returns>レコード数</returns>
    Private Overloads Function GetRecordCount(ByRef con As SqlServerCe.SqlCeConnection, _
                                 ByVal stTableEntityName As String) As Integer

        Dim CsceCmd As New SqlServerCe.SqlCeCommand     ' Command生成

        CsceCmd.Connection = con                            ' Commandにコネクションを登録
        ' COUNT(ID) counts rows with a non-null ID. ID is the primary key in tables made by
        ' CreateTable, so every row is counted.
        CsceCmd.CommandText = "SELECT COUNT(ID) FROM " & stTableEntityName

        Dim CsceDatRdr As SqlServerCe.SqlCeDataReader = CsceCmd.ExecuteReader
        Dim lngRecCount As Long
        If CsceDatRdr.Read Then
            ' Read into a Long; the conversion to Integer happens on return.
            lngRecCount = CsceDatRdr(0)
        Else
            lngRecCount = 0
        End If      'NEXT

        CsceDatRdr.Close()
        GetRecordCount = lngRecCount
    End Function

End Class
