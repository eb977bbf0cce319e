<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmSetting
    Inherits System.Windows.Forms.Form

    'フォームがコンポーネントの一覧をクリーンアップするために dispose をオーバーライドします。
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        MyBase.Dispose(disposing)
    End Sub

    ' Windows フォーム デザイナで必要です。
    'メモ: 以下のプロシージャは Windows フォーム デザイナで必要です。
    'Windows フォーム デザイナを使用して変更できます。  
    'コード エディタを使って変更しないでください。
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.BtnSdfPlace = New System.Windows.Forms.Button
        Me.TxtPasswd = New System.Windows.Forms.TextBox
        Me.LblCaption = New System.Windows.Forms.Label
        Me.BtnPasswd = New System.Windows.Forms.Button
        Me.InputPanel = New Microsoft.WindowsCE.Forms.InputPanel
        Me.MainMenu = New System.Windows.Forms.MainMenu
        Me.SaveDlg = New System.Windows.Forms.SaveFileDialog
        Me.Label1 = New System.Windows.Forms.Label
        Me.CmbRecNum = New System.Windows.Forms.ComboBox
        Me.TxtSdfPlace = New System.Windows.Forms.TextBox
        Me.Label2 = New System.Windows.Forms.Label
        Me.BtnCompact = New System.Windows.Forms.Button
        '
        'BtnSdfPlace
        '
        Me.BtnSdfPlace.Location = New System.Drawing.Point(80, 176)
        Me.BtnSdfPlace.Text = "参照"
        '
        'TxtPasswd
        '
        Me.TxtPasswd.Location = New System.Drawing.Point(24, 40)
        Me.TxtPasswd.Size = New System.Drawing.Size(184, 19)
        Me.TxtPasswd.Text = ""
        '
        'LblCaption
        '
        Me.LblCaption.Font = New System.Drawing.Font("MS UI Gothic", 9.0!, System.Drawing.FontStyle.Bold)
        Me.LblCaption.Location = New System.Drawing.Point(24, 24)
        Me.LblCaption.Size = New System.Drawing.Size(184, 13)
        Me.LblCaption.Text = "パスワードを入力してください"
        Me.LblCaption.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'BtnPasswd
        '
        Me.BtnPasswd.Location = New System.Drawing.Point(80, 64)
        Me.BtnPasswd.Text = "登録"
        '
        'SaveDlg
        '
        Me.SaveDlg.FileName = "doc1"
        '
        'Label1
        '
        Me.Label1.Font = New System.Drawing.Font("MS UI Gothic", 9.0!, System.Drawing.FontStyle.Bold)
        Me.Label1.Location = New System.Drawing.Point(24, 104)
        Me.Label1.Size = New System.Drawing.Size(96, 13)
        Me.Label1.Text = "抽出レコード件数"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'CmbRecNum
        '
        Me.CmbRecNum.Items.Add("100")
        Me.CmbRecNum.Items.Add("200")
        Me.CmbRecNum.Items.Add("300")
        Me.CmbRecNum.Items.Add("400")
        Me.CmbRecNum.Items.Add("500")
        Me.CmbRecNum.Items.Add("600")
        Me.CmbRecNum.Items.Add("700")
        Me.CmbRecNum.Items.Add("800")
        Me.CmbRecNum.Items.Add("900")
        Me.CmbRecNum.Items.Add("1000")
        Me.CmbRecNum.Location = New System.Drawing.Point(136, 104)
        Me.CmbRecNum.Size = New System.Drawing.Size(72, 20)
        '
        'TxtSdfPlace
        '
        Me.TxtSdfPlace.Location = New System.Drawing.Point(28, 152)
        Me.TxtSdfPlace.ReadOnly = True
        Me.TxtSdfPlace.Size = New System.Drawing.Size(184, 19)
        Me.TxtSdfPlace.Text = ""
        '
        'Label2
        '
        Me.Label2.Font = New System.Drawing.Font("MS UI Gothic", 9.0!, System.Drawing.FontStyle.Bold)
        Me.Label2.Location = New System.Drawing.Point(28, 136)
        Me.Label2.Size = New System.Drawing.Size(184, 13)
        Me.Label2.Text = "データ保存場所"
        Me.Label2.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'BtnCompact
        '
        Me.BtnCompact.Location = New System.Drawing.Point(48, 216)
        Me.BtnCompact.Size = New System.Drawing.Size(144, 20)
        Me.BtnCompact.Text = "データベースの最適化"
        '
        'FrmSetting
        '
        Me.Controls.Add(Me.BtnCompact)
        Me.Controls.Add(Me.TxtSdfPlace)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.CmbRecNum)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.BtnSdfPlace)
        Me.Controls.Add(Me.TxtPasswd)
        Me.Controls.Add(Me.LblCaption)
        Me.Controls.Add(Me.BtnPasswd)
        Me.Menu = Me.MainMenu
        Me.Text = "EzDB - ｾｯﾃｨﾝｸﾞ"

    End Sub
    Friend WithEvents LblCaption As System.Windows.Forms.Label
    Friend WithEvents TxtPasswd As System.Windows.Forms.TextBox
    Friend WithEvents BtnPasswd As System.Windows.Forms.Button
    Friend WithEvents BtnSdfPlace As System.Windows.Forms.Button
    Friend WithEvents InputPanel As Microsoft.WindowsCE.Forms.InputPanel
    Friend WithEvents MainMenu As System.Windows.Forms.MainMenu
    Friend WithEvents SaveDlg As System.Windows.Forms.SaveFileDialog
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents CmbRecNum As System.Windows.Forms.ComboBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents TxtSdfPlace As System.Windows.Forms.TextBox
    Friend WithEvents BtnCompact As System.Windows.Forms.Button

End Class
