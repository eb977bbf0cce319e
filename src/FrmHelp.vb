''' <summary>
''' Help dialog: how the three tabs, the command menu and the toolbar are used.
''' </summary>
Public Class FrmHelp

#Region " Windows フォーム デザイナで生成されたコード "

    Public Sub New()
        MyBase.New()

        'この呼び出しは、Windows フォーム デザイナで必要です。
        InitializeComponent()

        '初期化の後で初期化を追加
    End Sub

#End Region

End Class
