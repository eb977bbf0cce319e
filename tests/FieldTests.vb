Public Class FieldTests
    Inherits TestBase

    ' The program with table Stock selected on the field tab, its rows given as values of ﾌｨｰﾙﾄﾞ1.
    Private Function OnFieldTab(ByVal ParamArray stValues() As String) As FrmMain
        Dim Frm As FrmMain = StartMain()
        CDat.CreateTable("Stock")
        Dim Inf As ClsData.TTableInfo = CDat.GetTableInfo("Stock")
        For i As Integer = 0 To stValues.GetUpperBound(0)
            ' Values are stored in the first field with IDs 1, 2, 3 by position. Because each
            ' value is quoted in the SQL, values must not hold single quotes.
            Rows("INSERT INTO " & Inf.stTableEntity & "(ID," & Inf.stFieldEntity.Split(","c)(0) & ") VALUES(" & (i + 1) & ",'" & stValues(i) & "')")
        Next
        OpenStock(Frm, 1)
        Return Frm
    End Function

    Private Shared Function FieldList(ByVal Frm As FrmMain) As String()
        ' Each entry reads "name:type", for example "ﾌｨｰﾙﾄﾞ1:文字". 文字 marks a text field and 数値 a
        ' numeric one.
        Return Frm.LstViwField.Items.Cast(Of ListViewItem).Select(Function(Itm) Itm.Text & ":" & Itm.SubItems(1).Text).ToArray
    End Function

    ' Answers FrmDesign with a name and a type.
    Private Sub AnswerDesign(ByVal stName As String, ByVal bNumeric As Boolean)
        ' The Sub runs on the dialog once it opens. It has to be queued before the menu click that
        ' opens FrmDesign.
        Answer(Sub(Dlg As Form)
                   Dim Design As FrmDesign = CType(Dlg, FrmDesign)
                   Design.TxtInput.Text = stName
                   If bNumeric Then Design.RdoNumeric.Checked = True Else Design.RdoString.Checked = True
                   Design.BtnOK.PerformClick()
               End Sub)
    End Sub

    <Test> Public Sub FieldTabListsNamesAndTypes()
        Dim Frm As FrmMain = OnFieldTab()
        Assert.That(FieldList(Frm), [Is].EqualTo({"ﾌｨｰﾙﾄﾞ1:文字", "ﾌｨｰﾙﾄﾞ2:文字", "ﾌｨｰﾙﾄﾞ3:文字"}))
        ' The field tab swaps in its own command menu.
        Assert.That(Frm.MnuCommand.MenuItems.Cast(Of MenuItem).Select(Function(Itm) Itm.Text), [Is].EqualTo({"ﾌｨｰﾙﾄﾞ作成", "ﾌｨｰﾙﾄﾞ削除", "-", "終了"}))
    End Sub

    <Test> Public Sub CreateFieldAddsAColumnOfItsType()
        Dim Frm As FrmMain = OnFieldTab()
        AnswerDesign("Price", True)
        ClickMenu(Frm.MnuCommand, "ﾌｨｰﾙﾄﾞ作成")
        Assert.That(FieldList(Frm).Last, [Is].EqualTo("Price:数値"))
        Dim Inf As ClsData.TTableInfo = CDat.GetTableInfo("Stock")
        ' Price is index 3 of the entity list. A numeric field becomes a column of type money in
        ' the schema.
        Assert.That(Rows("SELECT type FROM pragma_table_info('" & Inf.stTableEntity & "') WHERE name='" & Inf.stFieldEntity.Split(","c)(3) & "'"), [Is].EqualTo({"money"}))

        ' The same name is refused even with another type, and the list stays at four fields.
        AnswerDesign("Price", False)
        ClickMenu(Frm.MnuCommand, "ﾌｨｰﾙﾄﾞ作成")
        Assert.That(Messages, Has.Member("ﾌｨｰﾙﾄﾞ名[Price]は既に登録されています。"))
        Assert.That(FieldList(Frm).Length, [Is].EqualTo(4))
    End Sub

    <Test> Public Sub CreateFieldOnAMissingTableLeavesTheListsAlone()
        OnFieldTab()
        Dim Inf As ClsData.TTableInfo = CDat.GetTableInfo("Stock")
        ' Dropping the physical table makes the ALTER behind CreateField fail.
        Rows("DROP TABLE " & Inf.stTableEntity)
        CDat.CreateField("Stock", "Price", ClsData.FIELDTYPE.NUMERIC_TYPE)
        Assert.That(Messages, Has.Member("ﾌｨｰﾙﾄﾞ追加に失敗しました。"))
        ' When the column cannot be added, the display list is left as it was.
        Assert.That(CDat.GetTableInfo("Stock").stFieldDisp, [Is].EqualTo(Inf.stFieldDisp))
    End Sub

    <Test> Public Sub ChangeFieldRenamesAndConvertsItsValues()
        ' The three values test the conversion: full-width "１，２３４", an empty value, and "7".
        Dim Frm As FrmMain = OnFieldTab("１，２３４", "", "7")
        AnswerDesign("ﾌｨｰﾙﾄﾞ10", False)
        ClickMenu(Frm.MnuCommand, "ﾌｨｰﾙﾄﾞ作成")
        ' Each old name stands inside others (ﾌｨｰﾙﾄﾞ1 in ﾌｨｰﾙﾄﾞ10, ﾌｨｰﾙﾄﾞ in all): only its own entry changes.
        SelectItem(Frm.LstViwField, "ﾌｨｰﾙﾄﾞ1")
        AnswerDesign("ﾌｨｰﾙﾄﾞ", False)
        ClickMenu(Frm.CtxMenu, "ﾌｨｰﾙﾄﾞ変更")
        Assert.That(FieldList(Frm), [Is].EqualTo({"ﾌｨｰﾙﾄﾞ:文字", "ﾌｨｰﾙﾄﾞ2:文字", "ﾌｨｰﾙﾄﾞ3:文字", "ﾌｨｰﾙﾄﾞ10:文字"}))

        SelectItem(Frm.LstViwField, "ﾌｨｰﾙﾄﾞ")
        AnswerDesign("Qty", True)
        ClickMenu(Frm.CtxMenu, "ﾌｨｰﾙﾄﾞ変更")
        Assert.That(FieldList(Frm), [Is].EqualTo({"Qty:数値", "ﾌｨｰﾙﾄﾞ2:文字", "ﾌｨｰﾙﾄﾞ3:文字", "ﾌｨｰﾙﾄﾞ10:文字"}))
        Dim Inf As ClsData.TTableInfo = CDat.GetTableInfo("Stock")
        ' The renamed field keeps its place at index 0. Its values became 1234, empty and 7: the
        ' full-width comma is dropped and the empty value stays empty.
        Assert.That(Rows("SELECT ID," & Inf.stFieldEntity.Split(","c)(0) & " FROM " & Inf.stTableEntity & " ORDER BY ID"), [Is].EqualTo({"1|1234", "2|", "3|7"}))

        SelectItem(Frm.LstViwField, "Qty")
        AnswerDesign("Qty", False)
        ClickMenu(Frm.CtxMenu, "ﾌｨｰﾙﾄﾞ変更")
        Inf = CDat.GetTableInfo("Stock")
        ' stFieldType keeps one code per field, and 0 marks text. All four fields are text again.
        Assert.That(Inf.stFieldType, [Is].EqualTo("0,0,0,0"))
        ' Turning the numbers back into text gives "1234" and "7", with no decimal part added.
        Assert.That(Rows("SELECT " & Inf.stFieldEntity.Split(","c)(0) & " FROM " & Inf.stTableEntity & " ORDER BY ID"), [Is].EqualTo({"1234", "", "7"}))
    End Sub

    <Test> Public Sub ChangeToNumericRefusesAValueThatIsNotNumeric()
        Dim Frm As FrmMain = OnFieldTab("12", "abc")
        Dim Before As ClsData.TTableInfo = CDat.GetTableInfo("Stock")
        SelectItem(Frm.LstViwField, "ﾌｨｰﾙﾄﾞ1")
        AnswerDesign("ﾌｨｰﾙﾄﾞ1", True)
        ClickMenu(Frm.CtxMenu, "ﾌｨｰﾙﾄﾞ変更")
        ' "abc" cannot become a number, so the whole change is refused.
        Assert.That(Messages, Has.Member("[abc]は数値に変換できません。"))
        Assert.That(CDat.GetTableInfo("Stock").stFieldEntity, [Is].EqualTo(Before.stFieldEntity))
        Assert.That(CDat.GetTableInfo("Stock").stFieldType, [Is].EqualTo("0,0,0"))
        ' Four columns means ID plus the three fields, so no extra column is left behind by the
        ' refused change.
        Assert.That(Rows("SELECT COUNT(*) FROM pragma_table_info('" & Before.stTableEntity & "')"), [Is].EqualTo({"4"}))
    End Sub

    <Test> Public Sub DeleteFieldDropsItsColumnAndTrimsTheLists()
        Dim Frm As FrmMain = OnFieldTab()
        ClickMenu(Frm.MnuCommand, "ﾌｨｰﾙﾄﾞ削除")
        ' Deleting with nothing selected only asks for a field name.
        Assert.That(Messages, Has.Member("ﾌｨｰﾙﾄﾞ名を選択してください。"))

        Dim stDropped As String = CDat.GetTableInfo("Stock").stFieldEntity.Split(","c)(1)
        SelectItem(Frm.LstViwField, "ﾌｨｰﾙﾄﾞ2")
        ' OK answers the confirmation box before the delete goes ahead.
        Answer(DialogResult.OK)
        ClickMenu(Frm.MnuCommand, "ﾌｨｰﾙﾄﾞ削除")
        Dim Inf As ClsData.TTableInfo = CDat.GetTableInfo("Stock")
        Assert.That(FieldList(Frm), [Is].EqualTo({"ﾌｨｰﾙﾄﾞ1:文字", "ﾌｨｰﾙﾄﾞ3:文字"}))
        Assert.That(Inf.stFieldEntity.Split(","c), Has.No.Member(stDropped))
        ' Each parallel list loses the same entry, which leaves two types and two widths.
        Assert.That(Inf.stFieldType & "/" & Inf.stFieldWidth, [Is].EqualTo("0,0/50,50"))
        Assert.That(Rows("SELECT name FROM pragma_table_info('" & Inf.stTableEntity & "')"), Has.No.Member(stDropped))
    End Sub

    <Test> Public Sub MovingAFieldStoresTheNewOrderAtOnce()
        Dim Frm As FrmMain = OnFieldTab()
        Dim stEntity() As String = CDat.GetTableInfo("Stock").stFieldEntity.Split(","c)
        SelectItem(Frm.LstViwField, "ﾌｨｰﾙﾄﾞ1")
        Frm.BtnDown.PerformClick()
        SelectItem(Frm.LstViwField, "ﾌｨｰﾙﾄﾞ3")
        Frm.BtnUp.PerformClick()
        Dim Inf As ClsData.TTableInfo = CDat.GetTableInfo("Stock")
        Assert.That(Inf.stFieldDisp, [Is].EqualTo("ﾌｨｰﾙﾄﾞ2,ﾌｨｰﾙﾄﾞ3,ﾌｨｰﾙﾄﾞ1"))
        ' Moving ﾌｨｰﾙﾄﾞ1 down gives the order 2,1,3, and moving ﾌｨｰﾙﾄﾞ3 up gives 2,3,1. The entity
        ' list follows the same order, stored with no separate save.
        Assert.That(Inf.stFieldEntity, [Is].EqualTo(stEntity(1) & "," & stEntity(2) & "," & stEntity(0)))
    End Sub
End Class
