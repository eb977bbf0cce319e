Imports System.IO

''' <summary>The settings form sits behind the licence: its handlers are called directly.</summary>
Public Class SettingTests
    Inherits TestBase

    <Test> Public Sub SettingsAreStoredAndReadAgain()
        Dim Frm As FrmMain = StartMain()
        Dim Setting As New FrmSetting
        Setting.TxtPasswd.Text = "ﾊﾟｽ語"
        CallPrivate(Setting, "BtnPasswd_Click", Setting, EventArgs.Empty)
        ' The password set in FrmSetting is read back through the main form's private
        ' GetPasswdValue.
        Assert.That(CallPrivate(Frm, "GetPasswdValue"), [Is].EqualTo("ﾊﾟｽ語"))

        Setting.CmbRecNum.Text = "300"
        CallPrivate(Setting, "CmbRecNum_SelectedValueChanged", Setting, EventArgs.Empty)
        Assert.That(g_iRecordNum, [Is].EqualTo(300))
        ' Clearing the count and then calling GetRegData shows that 300 was stored, not only set
        ' in memory.
        g_iRecordNum = 0
        CallPrivate(Frm, "GetRegData")
        Assert.That(g_iRecordNum, [Is].EqualTo(300))
    End Sub

    <Test> Public Sub ChosenFolderGetsTheDatabase()
        StartMain()
        CDat.CreateTable("Stock")
        Dim stOld As String = Path.Combine(AppPath(), "EzDB.sdf")
        Dim stDir As String = Path.Combine(Environment.GetEnvironmentVariable("HOME"), "データ")
        Directory.CreateDirectory(stDir)
        Dim Setting As New FrmSetting
        Answer(DialogResult.OK, Path.Combine(stDir, "EzDB.sdf"))
        ' Answer gives the save dialog OK and the path, so the button moves the database there.
        CallPrivate(Setting, "BtnSdfPlace_Click", Setting, EventArgs.Empty)

        Assert.That(File.Exists(Path.Combine(stDir, "EzDB.sdf")) And Not File.Exists(stOld))
        Dim Frm As FrmMain = StartMain()
        ' The stored folder is joined to the file name with "/".
        Assert.That(g_stDbPath, [Is].EqualTo(stDir & "/EzDB.sdf"))
        Assert.That(Frm.LstViwTable.Items(0).Text, [Is].EqualTo("Stock"))

        ' A folder that holds a database already is refused: the folder setting and the data stay.
        Dim stOther As String = Path.Combine(Environment.GetEnvironmentVariable("HOME"), "other")
        Directory.CreateDirectory(stOther)
        ' An empty file is enough to count as a database that already exists there.
        File.WriteAllText(Path.Combine(stOther, "EzDB.sdf"), "")
        ' The dialog's own question whether to overwrite is not a form that the answers reach.
        Setting.SaveDlg.OverwritePrompt = False
        Answer(DialogResult.OK, Path.Combine(stOther, "EzDB.sdf"))
        CallPrivate(Setting, "BtnSdfPlace_Click", Setting, EventArgs.Empty)
        ' The message shows the path joined with "/".
        Assert.That(Messages, Has.Member("[" & stOther & "/EzDB.sdf]は既に存在します。"))
        Frm = StartMain()
        Assert.That(g_stDbPath, [Is].EqualTo(stDir & "/EzDB.sdf"))
        Assert.That(Frm.LstViwTable.Items(0).Text, [Is].EqualTo("Stock"))
    End Sub

    <Test> Public Sub CompactKeepsTheData()
        StartMain()
        CDat.CreateTable("Stock")
        CDat.RemoveTable("Stock")
        CDat.CreateTable("Goods")
        ' Tables are created and removed first so there is something to compact away.
        CallPrivate(New FrmSetting, "BtnCompact_Click", Nothing, EventArgs.Empty)
        Assert.That(Messages, [Is].Empty)
        ' No ".tmp" file is left beside the database, and only the remaining table is listed.
        Assert.That(File.Exists(g_stDbPath & ".tmp"), [Is].False)
        Assert.That(CDat.GetTableNames, [Is].EqualTo({"Goods"}))
    End Sub
End Class
