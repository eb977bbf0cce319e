' Lets the user change three settings, each kept as a string value under one application key below
' HKEY_CLASSES_ROOT and mirrored into the shared globals of ModInclude. Every handler runs the
' same CRegistry sequence of RegCreateKeyEx, RegSetValueEx and RegCloseKey, and any nonzero return
' shows an error box and ends the handler. The later two calls take no handle, so the opened key
' is held inside the CRegistry instance, and all three calls must go through that one object in
' that order. Moving the database releases the shared ClsData, moves the file, updates g_stDbPath
' and only then builds a new ClsData.
Imports System.Data.SqlServerCe
Imports System.IO

Public Class FrmSetting

#Region " Windows フォーム デザイナで生成されたコード "

    Public Sub New()
        MyBase.New()

        'この呼び出しは、Windows フォーム デザイナで必要です。
        InitializeComponent()

        '初期化の後で初期化を追加
    End Sub

#End Region

    '-------------------------------------------------'
    '　パスワードの設定
    '-------------------------------------------------'
    Private Sub BtnPasswd_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnPasswd.Click
        Dim iRet As Integer
        Dim cReg As New CRegistry
        Dim iHandle As Integer

        With cReg
            '---------------------'
            '　レジストリオープン　'
            '---------------------'
            iRet = .RegCreateKeyEx(CRegistry.HKEY.HKEY_CLASSES_ROOT, CRegistry.cApp_GUID, Nothing, 0, CRegistry.ACCESS.KEY_ALL_ACCESS, 0, iHandle)
            ' Any nonzero code counts as failure; returning here leaves the stored password
            ' unchanged.
            If iRet <> 0 Then
                MessageBox.Show("ﾚｼﾞｽﾄﾘｵｰﾌﾟﾝｴﾗｰ", "ｴﾗｰ", MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1)
                cReg = Nothing
                Exit Sub
            End If

            '-------------------------------------'
            '　パスワードをレジストリに保存   　'
            '-------------------------------------'
            iRet = .RegSetValueEx(CRegistry.cPas_GUID, CRegistry.REGTYPE.REG_SZ, Me.TxtPasswd.Text)
            If iRet <> 0 Then
                MessageBox.Show("ﾚｼﾞｽﾄﾘ保存ｴﾗｰ", "ｴﾗｰ", MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1)
                cReg = Nothing
                Exit Sub
            End If

            '---------------------'
            '　レジストリクローズ    　'
            '---------------------'
            iRet = .RegCloseKey()
            ' By this point the write has succeeded, so a close error is reported although the new
            ' password is already stored.
            If iRet <> 0 Then
                MessageBox.Show("ﾚｼﾞｽﾄﾘｸﾛｰｽﾞｴﾗｰ", "ｴﾗｰ", MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1)
                cReg = Nothing
                Exit Sub
            End If
            cReg = Nothing

        End With
    End Sub

    '-------------------------------------------------'
    '　データベース保存場所の設定
    '   いったんクローズしてから変更する
    '-------------------------------------------------'
    Private Sub BtnSdfPlace_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnSdfPlace.Click
        Dim stPath As String
        Dim cReg As CRegistry
        Dim iRet As Integer
        Dim iHandle As Integer

        '---------------------'
        '　パスの取得　　　　　    　'
        '---------------------'
        Me.SaveDlg.Filter = "EzDBﾌｧｲﾙ|EzDB.sdf"
        Me.SaveDlg.FileName = cDBName

        If Me.SaveDlg.ShowDialog() = DialogResult.OK Then
            Application.DoEvents()

            '-------------------------------------'
            '　データベース保存場所をレジストリに保存    　'
            '-------------------------------------'
            stPath = Me.SaveDlg.FileName.Substring(0, Me.SaveDlg.FileName.LastIndexOfAny("\/".ToCharArray) + 1)
            ' The move below comes after the registry is written and cannot replace a file, so a
            ' folder that already holds a database (this one too) is refused here.
            If File.Exists(stPath & cDBName) Then
                MessageBox.Show("[" & stPath & cDBName & "]は既に存在します。")
                Exit Sub
            End If
            cReg = New CRegistry
            With cReg
                '---------------------'
                '　レジストリオープン　'
                '---------------------'
                iRet = .RegCreateKeyEx(CRegistry.HKEY.HKEY_CLASSES_ROOT, CRegistry.cApp_GUID, Nothing, 0, CRegistry.ACCESS.KEY_ALL_ACCESS, 0, iHandle)
                ' A registry failure returns before the move, so the file stays where it was and
                ' g_stDbPath is unchanged.
                If iRet <> 0 Then
                    MessageBox.Show("ﾚｼﾞｽﾄﾘｵｰﾌﾟﾝｴﾗｰ", "ｴﾗｰ", MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1)
                    cReg = Nothing
                    Exit Sub
                End If
                '-------------------------------------'
                '　データベース保存場所をレジストリに保存   　'
                '-------------------------------------'
                iRet = .RegSetValueEx(CRegistry.cSdf_GUID, CRegistry.REGTYPE.REG_SZ, stPath)
                If iRet <> 0 Then
                    MessageBox.Show("ﾚｼﾞｽﾄﾘ保存ｴﾗｰ", "ｴﾗｰ", MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1)
                    cReg = Nothing
                    Exit Sub
                End If
                '---------------------'
                '　レジストリクローズ    　'
                '---------------------'
                iRet = .RegCloseKey()
                If iRet <> 0 Then
                    MessageBox.Show("ﾚｼﾞｽﾄﾘｸﾛｰｽﾞｴﾗｰ", "ｴﾗｰ", MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1)
                    cReg = Nothing
                    Exit Sub
                End If
                cReg = Nothing

                '後処理
                CDat = Nothing
                ' The source is the current global path; the destination was checked above not to
                ' exist.
                File.Move(g_stDbPath, stPath & cDBName)
                g_stDbPath = stPath & cDBName
                Me.TxtSdfPlace.Text = g_stDbPath

                CDat = New ClsData
            End With

        Else
            Exit Sub
        End If
    End Sub

    '-------------------------------------------------'
    '　抽出レコード件数の設定   　
    '-------------------------------------------------'
    Private Sub CmbRecNum_SelectedValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles CmbRecNum.SelectedValueChanged
        Dim cReg As New CRegistry
        Dim iRet As Int32
        Dim iHandle As Int32

        With cReg
            '---------------------'
            '　レジストリオープン　'
            '---------------------'
            iRet = .RegCreateKeyEx(CRegistry.HKEY.HKEY_CLASSES_ROOT, CRegistry.cApp_GUID, Nothing, 0, CRegistry.ACCESS.KEY_ALL_ACCESS, 0, iHandle)
            If iRet <> 0 Then
                MessageBox.Show("ﾚｼﾞｽﾄﾘｵｰﾌﾟﾝｴﾗｰ", "ｴﾗｰ", MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1)
                cReg = Nothing
                Exit Sub
            End If
            '-------------------------------------'
            '　抽出レコード件数をレジストリに保存　　'
            '-------------------------------------'
            iRet = .RegSetValueEx(CRegistry.cRec_GUID, CRegistry.REGTYPE.REG_SZ, Me.CmbRecNum.Text)
            If iRet <> 0 Then
                MessageBox.Show("ﾚｼﾞｽﾄﾘ保存ｴﾗｰ", "ｴﾗｰ", MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1)
                cReg = Nothing
                Exit Sub
            End If
            '---------------------'
            '　レジストリクローズ    　'
            '---------------------'
            iRet = .RegCloseKey()
            If iRet <> 0 Then
                MessageBox.Show("ﾚｼﾞｽﾄﾘｸﾛｰｽﾞｴﾗｰ", "ｴﾗｰ", MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1)
                cReg = Nothing
                Exit Sub
            End If
            cReg = Nothing

            ' The global changes only after all three registry steps succeed. For example 50 gives
            ' 50, an empty box or abc gives 0, 12.5 passes IsNumeric and CInt rounds it to even,
            ' giving 12, and a number beyond Integer range makes CInt throw an OverflowException.
            If IsNumeric(Me.CmbRecNum.Text) = True Then
                g_iRecordNum = CInt(Me.CmbRecNum.Text)
            Else
                g_iRecordNum = 0
            End If
        End With

    End Sub
    '-------------------------------------------------'
    '　起動直後の処理   　
    '-------------------------------------------------'
    Private Sub FrmSetting_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        '抽出レコード件数初期表示
        Me.CmbRecNum.Text = CStr(g_iRecordNum)

        'データベースパスの設定
        Me.TxtSdfPlace.Text = g_stDbPath

    End Sub

    '-------------------------------------------------'
    '　DBの最適化＆暗号化
    '-------------------------------------------------'
    Private Sub BtnCompact_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnCompact.Click

        ' The wait cursor covers only the blocking CompactDB call and is set back once it returns.
        Cursor.Current = Cursors.WaitCursor
        CDat.CompactDB(g_stDbPath, g_stDbPass, g_stDbPass)
        Cursor.Current = Cursors.Default

    End Sub
End Class
