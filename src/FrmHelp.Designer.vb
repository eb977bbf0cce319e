<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmHelp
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
        Me.TxtHelp = New System.Windows.Forms.TextBox
        Me.BtnClose = New System.Windows.Forms.Button
        '
        'TxtHelp
        '
        Me.TxtHelp.Location = New System.Drawing.Point(8, 8)
        Me.TxtHelp.Multiline = True
        Me.TxtHelp.ReadOnly = True
        Me.TxtHelp.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.TxtHelp.Size = New System.Drawing.Size(224, 200)
        Me.TxtHelp.Text = "【ﾃｰﾌﾞﾙ】ｺﾏﾝﾄﾞﾒﾆｭｰでﾃｰﾌﾞﾙの作成・削除、ﾌｧｲﾙのｲﾝﾎﾟｰﾄ・ｴｸｽﾎﾟｰﾄを行います。" & _
            "一覧のﾒﾆｭｰでﾃｰﾌﾞﾙ名の変更と削除ができます。ﾃｰﾌﾞﾙを選ぶとﾌｨｰﾙﾄﾞとﾃﾞｰﾀのﾀﾌﾞが開きます。" & vbCrLf & _
            "【ﾌｨｰﾙﾄﾞ】ｺﾏﾝﾄﾞﾒﾆｭｰでﾌｨｰﾙﾄﾞの作成・削除、一覧のﾒﾆｭｰで変更を行います。▲▼で順番を変えます。" & vbCrLf & _
            "【ﾃﾞｰﾀ】ｺﾏﾝﾄﾞﾒﾆｭｰで行作成・行削除・ﾃﾞｰﾀ更新を行います。ｾﾙを選び、下の入力欄に値を入れてEnterで確定します。" & _
            "上の欄でﾌｨｰﾙﾄﾞ・条件・値を選びOKで検索、列見出しのｸﾘｯｸで並べ替えます。" & vbCrLf & _
            "【ﾂｰﾙﾊﾞｰ】ﾃﾞｰﾀﾀﾌﾞで切り取り・ｺﾋﾟｰ・貼り付け・削除・今日の日付が使えます。"
        '
        'BtnClose
        '
        Me.BtnClose.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.BtnClose.Location = New System.Drawing.Point(80, 216)
        Me.BtnClose.Text = "閉じる"
        '
        'FrmHelp
        '
        Me.AcceptButton = Me.BtnClose
        Me.Controls.Add(Me.BtnClose)
        Me.Controls.Add(Me.TxtHelp)
        Me.Text = "EzDB - ﾍﾙﾌﾟ"

    End Sub
    Friend WithEvents TxtHelp As System.Windows.Forms.TextBox
    Friend WithEvents BtnClose As System.Windows.Forms.Button

End Class
