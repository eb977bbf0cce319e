<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmDesign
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
        Me.LblCaption = New System.Windows.Forms.Label
        Me.TxtInput = New System.Windows.Forms.TextBox
        Me.RdoString = New System.Windows.Forms.RadioButton
        Me.RdoNumeric = New System.Windows.Forms.RadioButton
        Me.BtnOK = New System.Windows.Forms.Button
        Me.BtnCancel = New System.Windows.Forms.Button
        '
        'LblCaption
        '
        Me.LblCaption.Font = New System.Drawing.Font("MS UI Gothic", 9.0!, System.Drawing.FontStyle.Bold)
        Me.LblCaption.Location = New System.Drawing.Point(24, 24)
        Me.LblCaption.Size = New System.Drawing.Size(184, 13)
        Me.LblCaption.Text = "ﾌｨｰﾙﾄﾞ名"
        '
        'TxtInput
        '
        Me.TxtInput.Location = New System.Drawing.Point(24, 40)
        Me.TxtInput.Size = New System.Drawing.Size(184, 19)
        Me.TxtInput.Text = ""
        '
        'RdoString
        '
        Me.RdoString.Checked = True
        Me.RdoString.Location = New System.Drawing.Point(24, 72)
        Me.RdoString.Size = New System.Drawing.Size(80, 20)
        Me.RdoString.Text = "文字"
        '
        'RdoNumeric
        '
        Me.RdoNumeric.Location = New System.Drawing.Point(120, 72)
        Me.RdoNumeric.Size = New System.Drawing.Size(80, 20)
        Me.RdoNumeric.Text = "数値"
        '
        'BtnOK
        '
        Me.BtnOK.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.BtnOK.Location = New System.Drawing.Point(24, 112)
        Me.BtnOK.Text = "OK"
        '
        'BtnCancel
        '
        Me.BtnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.BtnCancel.Location = New System.Drawing.Point(128, 112)
        Me.BtnCancel.Text = "ｷｬﾝｾﾙ"
        '
        'FrmDesign
        '
        Me.AcceptButton = Me.BtnOK
        Me.CancelButton = Me.BtnCancel
        Me.Controls.Add(Me.BtnCancel)
        Me.Controls.Add(Me.BtnOK)
        Me.Controls.Add(Me.RdoNumeric)
        Me.Controls.Add(Me.RdoString)
        Me.Controls.Add(Me.TxtInput)
        Me.Controls.Add(Me.LblCaption)
        Me.Text = "EzDB - ﾌｨｰﾙﾄﾞ"

    End Sub
    Friend WithEvents LblCaption As System.Windows.Forms.Label
    Friend WithEvents TxtInput As System.Windows.Forms.TextBox
    Friend WithEvents RdoString As System.Windows.Forms.RadioButton
    Friend WithEvents RdoNumeric As System.Windows.Forms.RadioButton
    Friend WithEvents BtnOK As System.Windows.Forms.Button
    Friend WithEvents BtnCancel As System.Windows.Forms.Button

End Class
