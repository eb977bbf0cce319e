''' <summary>
''' Stateless helpers that format dates and times as fixed-width text, locate the running program's
''' folder, wrap InputBox, build time-stamped IDs and turn full-width numeric input into text that
''' numeric parsing accepts.
''' </summary>
Module ModFunction

    '------------------------------'
    '　日付の取得
    '------------------------------'
    Public Function GetYMD(ByVal Value As Date) As String

        ' The "00" format pads but never truncates, so a four-digit year stays whole while month 3
        ' and day 7 become 03 and 07.
        GetYMD = Format(Value.Year, "00") & "/" & Format(Value.Month, "00") & "/" & Format(Value.Day, "00")

    End Function

    '------------------------------'
    '　時刻の取得
    '------------------------------'
    Public Function GetHMS(ByVal Value As Date) As String

        ' Hour is the 24-hour value, so 3:05:09 pm gives 15:05:09.
        GetHMS = Format(Value.Hour, "00") & ":" & Format(Value.Minute, "00") & ":" & Format(Value.Second, "00")

    End Function

    '------------------------------'
    '　時と分の取得
    '------------------------------'
    Public Function GetHM(ByVal Value As Date) As String

        GetHM = Format(Value.Hour, "00") & ":" & Format(Value.Minute, "00")

    End Function

    '---------------------'
    '　実行パスを返す    　'
    '---------------------'
    Public Function AppPath() As String
        Dim asaName As System.Reflection.AssemblyName
        asaName = System.Reflection.Assembly.GetExecutingAssembly().GetName()
        ' CodeBase is a URI (file:///Apps/EzDB.exe); the folder of its local path is /Apps, with
        ' no trailing separator.
        AppPath = System.IO.Path.GetDirectoryName(New Uri(asaName.CodeBase).LocalPath)
    End Function

    '-------------------------'
    '　曜日を返す    　　    '
    '-------------------------'
    Public Function GetDayOfWeek(ByVal dtValue As System.DateTime) As String

        ' DayOfWeek counts from Sunday as 0 to Saturday as 6, and each of the seven values has a
        ' case, so a bracketed label is always returned.
        Select Case dtValue.DayOfWeek
            Case 0 : GetDayOfWeek = "(日)"
            Case 1 : GetDayOfWeek = "(月)"
            Case 2 : GetDayOfWeek = "(火)"
            Case 3 : GetDayOfWeek = "(水)"
            Case 4 : GetDayOfWeek = "(木)"
            Case 5 : GetDayOfWeek = "(金)"
            Case 6 : GetDayOfWeek = "(土)"
        End Select

    End Function

    '---------------------'
    '　InputBox対策　	　　'
    '---------------------'
    Public Function InputBoxEx(ByRef frm As System.Windows.Forms.Form, _
  ByVal Prompt As String, _
  Optional ByVal Title As String = Nothing, _
  Optional ByVal DefaultResponse As String = Nothing) As String

        'General形式の変数を宣言
        Dim nowTitle As String          'フォーム・タイトルの現在値
        Dim ret As String               'InputBoxの戻り値

        'フォーム・タイトルの現在値を取得
        nowTitle = frm.Text

        'フォーム・タイトルにInputBoxのタイトル
        '（InputBoxではないので、NULLでも構わない仕様）をセット
        frm.Text = Title

        'InputBoxを表示する
        ret = InputBox(Prompt, Title, DefaultResponse)

        'フォーム・タイトルをInputBoxのタイトル表示前の状態に戻す
        frm.Text = nowTitle

        ' InputBox returns an empty string on Cancel, so an empty result cannot be told apart from
        ' an empty answer.
        InputBoxEx = ret
    End Function

    '------------------------------'
    '　UniqueID取得　（YYYYMMDD･･･）
    '------------------------------'
    Public Function UniqueID() As String

        ' Rnd text such as 0.7055475 loses its first three characters, leaving 055475 after the
        ' 14-digit yyyyMMddHHmmss stamp, so IDs made within one second differ only in this tail.
        UniqueID = Format(Now, "yyyyMMddHHmmss") + Rnd.ToString.Substring(3)

    End Function

    '---------------------'
    '　全角→半角変換　　　'
    '---------------------'
    Public Function NarrowNumeric(ByVal stValue As String) As String

        ' Only full-width characters are mapped. Plus, comma, yen and dollar signs are removed, so
        ' １，２３４．５ gives 1234.5. The half-width comma goes too: IsNumeric takes 1,000, SQL does not.
        If stValue.Length <> 0 Then
            stValue = stValue.Replace("０", "0")
            stValue = stValue.Replace("１", "1")
            stValue = stValue.Replace("２", "2")
            stValue = stValue.Replace("３", "3")
            stValue = stValue.Replace("４", "4")
            stValue = stValue.Replace("５", "5")
            stValue = stValue.Replace("６", "6")
            stValue = stValue.Replace("７", "7")
            stValue = stValue.Replace("８", "8")
            stValue = stValue.Replace("９", "9")
            stValue = stValue.Replace("．", ".")
            ' Full-width minus becomes a half-width one; half-width digits, minus and period
            ' already pass through unchanged.
            stValue = stValue.Replace("－", "-")
            stValue = stValue.Replace("＋", "")
            ' The ideographic comma is removed as a thousands separator, like the commas below.
            stValue = stValue.Replace("、", "")
            stValue = stValue.Replace("，", "")
            stValue = stValue.Replace(",", "")
            stValue = stValue.Replace("￥", "")
            stValue = stValue.Replace("＄", "")
        Else
            stValue = "0"
        End If

        NarrowNumeric = stValue

    End Function

End Module
