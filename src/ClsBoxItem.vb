''' <summary>
''' Pairs a stored value with display text and a three-state check code, and ToString renders the
''' text with a marker chosen by that code. Value and Disp are plain passthroughs, and only ToString
''' reads the check code.
''' </summary>
Public Class ClsBoxItem
	Private m_stValue As String		'データバリュー
	Private m_stDisp As String		'データ表示ﾃｷｽﾄ
	Private m_iCheck As Short		'データチェック状態 0：チェック無し, 1：半チェック, 2：チェック有り

	''' --------------------------------------------------------------------------------
	''' <summary>コンストラクタ(チェック無し)</summary>
	''' <param name="stValue">データバリュー</param>
	''' <param name="stDisp">データ表示ﾃｷｽﾄ</param>
	''' --------------------------------------------------------------------------------
	Public Sub New(ByVal stValue As String, ByVal stDisp As String)
		m_stValue = stValue
		m_stDisp = stDisp
		' Items built without a check code start at 0, so ToString puts "[_]：" before the text.
		m_iCheck = 0
	End Sub

	''' --------------------------------------------------------------------------------
	''' <summary>コンストラクタ(チェック有無指定)</summary>
	''' <param name="stValue">データバリュー</param>
	''' <param name="stDisp">データ表示ﾃｷｽﾄ</param>
	''' --------------------------------------------------------------------------------
	Public Sub New(ByVal stValue As String, ByVal stDisp As String, ByVal iCheck As Short)
		m_stValue = stValue
		m_stDisp = stDisp
		' The code is stored without a range check, so a value other than 0, 1 or 2 leaves
		' ToString with no matching case.
		m_iCheck = iCheck
	End Sub

	''' --------------------------------------------------------------------------------
	''' <summary>データバリュープロパティ</summary>
	''' --------------------------------------------------------------------------------
	Public Property Value() As String
		Get
			Value = m_stValue
		End Get
		Set(ByVal Value As String)
			m_stValue = Value
		End Set
	End Property

	''' --------------------------------------------------------------------------------
	''' <summary>データ表示ﾃｷｽﾄプロパティ</summary>
	''' --------------------------------------------------------------------------------
	Public Property Disp() As String
		Get
			Disp = m_stDisp
		End Get
		Set(ByVal Value As String)
			m_stDisp = Value
		End Set
	End Property

	''' --------------------------------------------------------------------------------
	''' <summary>データチェックプロパティ
	''' 0：チェック無し
	''' 1：半チェック
	''' 2：チェック有り
	''' </summary>
	''' --------------------------------------------------------------------------------
	Public Property Check() As Short
		Get
			Check = m_iCheck
		End Get
		Set(ByVal Value As Short)
			' Setting the code here changes the next ToString result without touching Disp.
			m_iCheck = Value
		End Set
	End Property

	''' --------------------------------------------------------------------------------
	''' <summary>オブジェクト文字列変換処理</summary>
	''' --------------------------------------------------------------------------------
	Public Overrides Function ToString() As String
		' For Disp "abc", 0 gives "[_]：abc", 1 gives "[ﾚ]：abc" and 2 gives plain "abc". Any other
		' code matches no case, so the function returns Nothing.
		Select Case m_iCheck
		Case 0
			ToString = "[_]：" & m_stDisp
		Case 1
			ToString = "[ﾚ]：" & m_stDisp
		Case 2
			ToString = m_stDisp
		End Select
	End Function
End Class
