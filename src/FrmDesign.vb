''' <summary>
''' Field dialog for creating and changing a field: the caller sets the title and the name, reads
''' the name and the type back, and OK returns DialogResult.OK.
''' </summary>
Public Class FrmDesign

#Region " Windows フォーム デザイナで生成されたコード "

    Public Sub New()
        MyBase.New()

        'この呼び出しは、Windows フォーム デザイナで必要です。
        InitializeComponent()

        '初期化の後で初期化を追加
    End Sub

#End Region

End Class
