Imports System.IO
Imports System.Text

''' <summary>
''' Tests for creating, renaming, deleting, importing and exporting tables, driven through FrmMain's
''' menus and handlers and checked against CDat and direct queries on a database that TestBase
''' deletes before each test.
''' </summary>
Public Class TableTests
    Inherits TestBase

    <Test> Public Sub CreateTableListsItWithThreeTextFields()
        Dim Frm As FrmMain = StartMain()

        ' The queued answer closes the next dialog, the table-name prompt, with Cancel, so nothing
        ' is created; an empty registry is reported as Nothing rather than an empty array.
        Answer(DialogResult.Cancel)
        ClickMenu(Frm.MnuCommand, "ﾃｰﾌﾞﾙ作成")
        Assert.That(CDat.GetTableNames, [Is].Null)

        ' Answering OK with a name gives a table whose three fields all have type 0 and width 50.
        Answer(DialogResult.OK, "Stock")
        ClickMenu(Frm.MnuCommand, "ﾃｰﾌﾞﾙ作成")
        Assert.That(Frm.LstViwTable.Items(0).Text, [Is].EqualTo("Stock"))
        Dim Inf As ClsData.TTableInfo = CDat.GetTableInfo("Stock")
        Assert.That(Inf.stFieldDisp, [Is].EqualTo("ﾌｨｰﾙﾄﾞ1,ﾌｨｰﾙﾄﾞ2,ﾌｨｰﾙﾄﾞ3"))
        Assert.That(Inf.stFieldType, [Is].EqualTo("0,0,0"))
        Assert.That(Inf.stFieldWidth, [Is].EqualTo("50,50,50"))

        ' Without a licence the menu item is now off; the gated code is called directly.
        Answer(DialogResult.OK, "Stock")
        ' The handler is invoked with a MenuItem whose text picks the action; the export test uses
        ' the same handler with another text.
        CallPrivate(Frm, "MunTable_Click", New MenuItem("ﾃｰﾌﾞﾙ作成"), EventArgs.Empty)
        Assert.That(Messages, Has.Member("ﾃｰﾌﾞﾙ名[Stock]は既に登録されています。"))
        Assert.That(CDat.GetTableNames, [Is].EqualTo({"Stock"}))
    End Sub

    <Test> Public Sub RenameTableStoresTheNewDisplayName()
        Dim Frm As FrmMain = StartMain()
        ClickMenu(Frm.CtxMenu, "ﾃｰﾌﾞﾙ名変更")
        Assert.That(Messages, Has.Member("ﾃｰﾌﾞﾙ名を選択してください。"))

        CDat.CreateTable("Stock")
        CDat.CreateTable("Other")
        ' Tables made directly through CDat appear in the list only after it is rebuilt, and an
        ' item must be listed before SelectItem can select it.
        CallPrivate(Frm, "CreateTableListView")
        SelectItem(Frm.LstViwTable, "Stock")
        ' Renaming Stock to an existing name is refused with a message and leaves both tables as
        ' they were.
        Answer(DialogResult.OK, "Other")
        ClickMenu(Frm.CtxMenu, "ﾃｰﾌﾞﾙ名変更")
        Assert.That(Messages, Has.Member("ﾃｰﾌﾞﾙ名[Other]は既に登録されています。"))

        Answer(DialogResult.OK, "Goods")
        ClickMenu(Frm.CtxMenu, "ﾃｰﾌﾞﾙ名変更")
        Assert.That(CDat.GetTableNames, [Is].EquivalentTo({"Goods", "Other"}))
        ' After a rename the form shows no selected table, and only one tab remains.
        Assert.That(Frm.Text, [Is].EqualTo("EzDB - 未選択"))
        Assert.That(Frm.TabCtl.TabPages.Count, [Is].EqualTo(1))
        Assert.That(Frm.LstViwTable.Items.Cast(Of ListViewItem).Select(Function(Itm) Itm.Text), Has.Member("Goods"))
    End Sub

    <Test> Public Sub DeleteTableDropsItsRowAndTable()
        Dim Frm As FrmMain = StartMain()
        ClickMenu(Frm.MnuCommand, "ﾃｰﾌﾞﾙ削除")
        Assert.That(Messages, Has.Member("ﾃｰﾌﾞﾙ名を選択してください。"))

        CDat.CreateTable("Stock")
        ' The stored table name is read now, because the registry row is gone after deletion and
        ' the final query needs it.
        Dim stEntity As String = CDat.GetTableInfo("Stock").stTableEntity
        CallPrivate(Frm, "CreateTableListView")
        SelectItem(Frm.LstViwTable, "Stock")
        ' Cancel on the confirmation keeps the table.
        Answer(DialogResult.Cancel)
        ClickMenu(Frm.MnuCommand, "ﾃｰﾌﾞﾙ削除")
        Assert.That(CDat.GetTableNames, [Is].EqualTo({"Stock"}))

        Answer(DialogResult.OK)
        ClickMenu(Frm.MnuCommand, "ﾃｰﾌﾞﾙ削除")
        Assert.That(CDat.GetTableNames, [Is].Null)
        Assert.That(Frm.LstViwTable.Items.Count, [Is].EqualTo(0))
        Assert.That(Rows("SELECT name FROM sqlite_master WHERE name='" & stEntity & "'"), [Is].Empty)
    End Sub

    <Test> Public Sub ImportReadsAShiftJisFileIntoANewTable()
        StartMain()
        ' HOME is the per-test temporary folder made in FreshState and deleted in CleanUp.
        Dim stDir As String = Environment.GetEnvironmentVariable("HOME")
        Dim stFile As String = Path.Combine(stDir, "商品.csv")
        ' The file exercises a quoted header, a quoted value that contains a comma and an empty
        ' quoted value; the table takes the file name without its extension.
        File.WriteAllText(stFile, "品名,""説明"",数量" & vbCrLf & "りんご,""赤い,甘い"",3" & vbCrLf & "みかん,"""",5" & vbCrLf, Encoding.GetEncoding("shift-jis"))
        Dim CIO As New ClsCsvIO(CDat.stCon, ",")

        CIO.ImportFromCsv(New ProgressBar, stFile, 50)
        Assert.That(Messages, Has.Member("[商品]ﾃｰﾌﾞﾙを登録しました。"))
        Dim Inf As ClsData.TTableInfo = CDat.GetTableInfo("商品")
        Assert.That(Inf.stFieldDisp, [Is].EqualTo("品名,説明,数量"))
        Assert.That(Rows("SELECT * FROM " & Inf.stTableEntity & " ORDER BY ID"), [Is].EqualTo({"1|りんご|赤い,甘い|3", "2|みかん||5"}))

        ' Importing the same file again, or a file whose header repeats a name, is refused, and
        ' afterwards the registry still lists only the first import.
        CIO.ImportFromCsv(New ProgressBar, stFile, 50)
        Assert.That(Messages, Has.Member("ﾃｰﾌﾞﾙ名[商品]は既に登録されています。"))
        File.WriteAllText(Path.Combine(stDir, "重複.csv"), "a,b,a" & vbCrLf & "1,2,3" & vbCrLf, Encoding.GetEncoding("shift-jis"))
        CIO.ImportFromCsv(New ProgressBar, Path.Combine(stDir, "重複.csv"), 50)
        Assert.That(Messages, Has.Member("項目名[a]が重複しています。"))
        Assert.That(Rows("SELECT 表示テーブル FROM mstテーブル"), [Is].EqualTo({"商品"}))
        Assert.That(Rows("SELECT name FROM sqlite_master WHERE type='table'").Count, [Is].EqualTo(3))
    End Sub

    <Test> Public Sub ExportWritesTheTableAsUtf16Csv()
        Dim Frm As FrmMain = StartMain()
        CDat.CreateTable("Stock")
        Dim Inf As ClsData.TTableInfo = CDat.GetTableInfo("Stock")
        Inf.stFieldDisp = "ﾌｨｰﾙﾄﾞ1,Unit price,ﾌｨｰﾙﾄﾞ3"
        CDat.SetTableInfo(Inf)
        ' Rows go in with ID 2 first and a NULL third field, so the output shows the ordering by
        ' ID and how NULL is written.
        Rows("INSERT INTO " & Inf.stTableEntity & " VALUES(2,'b','x,y',NULL)")
        Rows("INSERT INTO " & Inf.stTableEntity & " VALUES(1,'a','',NULL)")
        Dim stFile As String = Path.Combine(Environment.GetEnvironmentVariable("HOME"), "Stock.csv")

        ' Behind the licence the export menu is off once a table exists: its code is called directly.
        CallPrivate(Frm, "CreateTableListView")
        SelectItem(Frm.LstViwTable, "Stock")
        Answer(DialogResult.OK, stFile)
        CallPrivate(Frm, "MunTable_Click", New MenuItem("ｴｸｽﾎﾟｰﾄ"), EventArgs.Empty)
        Assert.That(Messages, Has.Member("[Stock]ﾌｧｲﾙを作成しました。"))
        ' Every header and value is quoted, commas stay inside quotes, and both '' and NULL become
        ' "".
        Assert.That(File.ReadAllLines(stFile, Encoding.Unicode), [Is].EqualTo({"""ﾌｨｰﾙﾄﾞ1"",""Unit price"",""ﾌｨｰﾙﾄﾞ3""", """a"","""",""""", """b"",""x,y"","""""}))
        ' FF FE is the byte order mark of little-endian UTF-16.
        Assert.That(File.ReadAllBytes(stFile).Take(2), [Is].EqualTo({&HFF, &HFE}))
    End Sub
End Class
