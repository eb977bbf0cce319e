Imports System.IO

Public Class StartTests
    Inherits TestBase

    <Test> Public Sub FirstStartCreatesTheDatabaseAndTheNextOpensIt()
        Dim Frm As FrmMain = StartMain()

        ' With nothing stored yet, the program starts without a licence and with a record count of
        ' 100.
        Assert.That(g_bLicenseKey, [Is].False)
        Assert.That(g_iRecordNum, [Is].EqualTo(100))
        ' The path is built with "\" between the folder and the file name.
        Assert.That(g_stDbPath, [Is].EqualTo(AppPath() & "\EzDB.sdf"))
        Assert.That(File.Exists(Path.Combine(AppPath(), "EzDB.sdf")))
        ' The new database has its system table holding one version row, and an empty table list.
        Assert.That(Rows("SELECT * FROM mstシステム"), [Is].EqualTo({"DB_Ver|1.0.0"}))
        Assert.That(Rows("SELECT * FROM mstテーブル"), [Is].Empty)

        CDat.CreateTable("Stock")
        ' The second start opens the existing file and lists the table created in between.
        Frm = StartMain()
        Assert.That(Frm.LstViwTable.Items(0).Text, [Is].EqualTo("Stock"))
    End Sub

    <Test> Public Sub StoredRecordCountAndFolderAreUsed()
        Dim stDir As String = Path.Combine(Environment.GetEnvironmentVariable("HOME"), "データ") & "/"
        Dim cReg As New CRegistry
        ' Writes the record count and the folder under the program's key before the start reads
        ' them.
        cReg.RegCreateKeyEx(CRegistry.HKEY.HKEY_CLASSES_ROOT, CRegistry.cApp_GUID, Nothing, 0, CRegistry.ACCESS.KEY_ALL_ACCESS, 0, 0)
        cReg.RegSetValueEx(CRegistry.cRec_GUID, CRegistry.REGTYPE.REG_SZ, "300")
        cReg.RegSetValueEx(CRegistry.cSdf_GUID, CRegistry.REGTYPE.REG_SZ, stDir)
        cReg.RegCloseKey()

        StartMain()
        Assert.That(g_iRecordNum, [Is].EqualTo(300))
        ' The folder is stored with its trailing "/", and the file name is appended straight after
        ' it.
        Assert.That(g_stDbPath, [Is].EqualTo(stDir & "EzDB.sdf"))
        Assert.That(File.Exists(stDir & "EzDB.sdf"))
    End Sub

    <Test> Public Sub StartShowsTheTableMenusAndLimitsThemWithoutALicence()
        Dim Frm As FrmMain = StartMain()
        Assert.That(Frm.MnuCommand.MenuItems.Cast(Of MenuItem).Select(Function(Itm) Itm.Text), [Is].EqualTo({"ﾃｰﾌﾞﾙ作成", "ﾃｰﾌﾞﾙ削除", "ﾌｧｲﾙ", "-", "終了"}))
        Assert.That(FindMenu(Frm.MnuCommand, "ﾌｧｲﾙ").MenuItems.Cast(Of MenuItem).Select(Function(Itm) Itm.Text), [Is].EqualTo({"ｲﾝﾎﾟｰﾄ", "ｴｸｽﾎﾟｰﾄ"}))
        Assert.That(Frm.CtxMenu.MenuItems.Cast(Of MenuItem).Select(Function(Itm) Itm.Text), [Is].EqualTo({"ﾃｰﾌﾞﾙ名変更", "ﾃｰﾌﾞﾙ削除"}))
        Assert.That(Frm.ToolBar.Visible And Frm.Help.Visible And Not Frm.Setting.Visible)
        Assert.That(Frm.ToolBar.Bottom, [Is].LessThanOrEqualTo(Frm.TabCtl.Top))
        Dim Limited() As MenuItem = {FindMenu(Frm.MnuCommand, "ﾃｰﾌﾞﾙ作成"), FindMenu(Frm.MnuCommand, "ｲﾝﾎﾟｰﾄ"), FindMenu(Frm.MnuCommand, "ｴｸｽﾎﾟｰﾄ")}
        ' With no table yet, the items that the licence limits are all enabled.
        Assert.That(Limited.Select(Function(Itm) Itm.Enabled), [Is].All.True)

        CDat.CreateTable("Stock")
        ' LimitControl(False) is called with one table in place. It disables creating, importing
        ' and exporting tables, but deleting a table stays enabled.
        CallPrivate(Frm, "LimitControl", False)
        Assert.That(Limited.Select(Function(Itm) Itm.Enabled), [Is].All.False)
        Assert.That(FindMenu(Frm.MnuCommand, "ﾃｰﾌﾞﾙ削除").Enabled)
    End Sub

    <Test> Public Sub HelpOpensAndClosesAndKeepsTheLicenceStates()
        Dim Frm As FrmMain = StartMain()
        CDat.CreateTable("Stock")
        CallPrivate(Frm, "ToolBar_ButtonClick", Frm.ToolBar, New ToolBarButtonClickEventArgs(Frm.Help))
        ' Help is opened as a box whose title Messages catches, so no FrmHelp stays open
        ' afterwards.
        Assert.That(Messages, [Is].EqualTo({"EzDB - ﾍﾙﾌﾟ"}))
        Assert.That(Application.OpenForms.Cast(Of Form).OfType(Of FrmHelp), [Is].Empty)
        ' After help closes, the licence limits still apply and Setting stays hidden.
        Assert.That(FindMenu(Frm.MnuCommand, "ﾃｰﾌﾞﾙ作成").Enabled, [Is].False)
        Assert.That(Frm.Setting.Visible, [Is].False)
    End Sub

    <Test> Public Sub InputPanelLaysOutTheTabInsideTheWindow()
        Dim Frm As FrmMain = StartMain()
        Frm.LstViwTable.Size = New Size(10, 10)
        ' Setting Enabled raises EnabledChanged, which lays the tab out again. The table list then
        ' fills the tab's client area.
        Frm.InputPanel.Enabled = True
        Application.DoEvents()
        Assert.That(Frm.LstViwTable.Size, [Is].EqualTo(Frm.TabTable.ClientSize))
        Frm.InputPanel.Enabled = False
        Application.DoEvents()
        ' With the panel off, the tab control has to fit inside the window again.
        Assert.That(Frm.TabCtl.Bottom, [Is].LessThanOrEqualTo(Frm.ClientSize.Height))
        Assert.That(Frm.TabCtl.Right, [Is].LessThanOrEqualTo(Frm.ClientSize.Width))
    End Sub

    <Test> Public Sub ExitOffersToSavePendingRowsThenEnds()
        Dim Frm As FrmMain = StartMain()
        CDat.CreateTable("Stock")
        OpenStock(Frm, 2)
        ClickMenu(Frm.MnuCommand, "行作成")
        Dim stEntity As String = CDat.GetTableInfo("Stock").stTableEntity
        Answer(DialogResult.Yes)
        ' Exit asks whether to save the pending new row, and Yes saves it before the program ends.
        ClickMenu(Frm.MnuCommand, "終了")
        Assert.That(Messages, Has.Member("変更ﾃﾞｰﾀを保存しますか?"))
        Assert.That(Frm.IsDisposed And CDat Is Nothing)
        CDat = New ClsData
        ' The new row was saved with ID 1.
        Assert.That(Rows("SELECT ID FROM " & stEntity), [Is].EqualTo({"1"}))
        ' Application.Exit closed the forms of the earlier tests too, each leaving a quit message
        ' that ends a dialog at once: dialogs are opened until one waits for its answer.
        Messages.Clear()
        Do While Messages.Count = 0
            Call New Form().ShowDialog()
        Loop
    End Sub
End Class
