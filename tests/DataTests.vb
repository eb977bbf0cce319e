''' <summary>
''' Tests the data tab of FrmMain on a table named Stock. Each test starts the program, fills Stock
''' with SQL built from the physical table and column names in CDat.GetTableInfo, and opens the
''' table on tab 2. It then drives the grid, the edit box TxtWide, the command menu and the search
''' controls the way a user would. Results are checked twice: on the grid's DataTable view through
''' Grid, and on the stored rows through Stored. That way a change that is shown but not saved, or
''' saved but not shown, is caught. Message boxes are answered ahead with Answer, and their texts
''' collect in Messages.
''' </summary>
Public Class DataTests
    Inherits TestBase

    ' Table Stock (three text fields and the numeric Price) with rows given as "ID,ﾌｨｰﾙﾄﾞ1,Price".
    Private Shared Sub MakeStock(ByVal ParamArray stRows() As String)
        ' CreateTable gives Stock three text fields, and CreateField adds Price as a fourth. So in
        ' stFieldEntity, split on commas, index 0 is the first field and index 3 is Price.
        CDat.CreateTable("Stock")
        CDat.CreateField("Stock", "Price", ClsData.FIELDTYPE.NUMERIC_TYPE)
        ' The SQL has to use the entity names kept in the table info, not "Stock" or "Price",
        ' because those are only the display names.
        Dim Inf As ClsData.TTableInfo = CDat.GetTableInfo("Stock")
        Dim stFld() As String = Inf.stFieldEntity.Split(","c)
        For Each stRow As String In stRows
            Dim stVal() As String = stRow.Split(","c)
            ' The row "3,c,30" becomes INSERT INTO <entity>(ID,<field 1>,<Price>)
            ' VALUES(3,'c',30). Only the middle value is quoted. Row values must therefore hold no
            ' commas, since the row string is split on them, and no single quotes.
            Rows("INSERT INTO " & Inf.stTableEntity & "(ID," & stFld(0) & "," & stFld(3) & ") VALUES(" & stVal(0) & ",'" & stVal(1) & "'," & stVal(2) & ")")
        Next
    End Sub

    ''' <summary>
    ''' The rows go in after StartMain has opened the database and before OpenStock(Frm, 2), so the
    ''' data tab's first fetch already sees them.
    ''' </summary>
    Private Function OnDataTab(ByVal ParamArray stRows() As String) As FrmMain
        Dim Frm As FrmMain = StartMain()
        MakeStock(stRows)
        OpenStock(Frm, 2)
        Return Frm
    End Function

    Private Shared Function Grid(ByVal Frm As FrmMain) As String()
        ' Reading through DefaultView returns rows in the order the grid shows them, after any
        ' sort or filter. Columns 0, 1 and 4 are ID, the first field and Price. A row made from
        ' "1,a,10" reads "1|a|10", and an empty value leaves nothing between the bars, as in
        ' "2|new1|".
        Return CType(Frm.DGrid.DataSource, DataTable).DefaultView.Cast(Of DataRowView).Select(Function(Row) String.Join("|", Row(0), Row(1), Row(4))).ToArray
    End Function

    Private Shared Function Stored() As List(Of String)
        Dim Inf As ClsData.TTableInfo = CDat.GetTableInfo("Stock")
        Dim stFld() As String = Inf.stFieldEntity.Split(","c)
        ' Gives the same three values as Grid but straight from the table, ordered by ID. As the
        ' expected values show, Rows joins each row's values with "|".
        Return Rows("SELECT ID," & stFld(0) & "," & stFld(3) & " FROM " & Inf.stTableEntity & " ORDER BY ID")
    End Function

    ' Picks a cell, as a tap on the grid does, then types into the edit box and presses Enter.
    Private Shared Sub Type(ByVal Frm As FrmMain, ByVal iRow As Integer, ByVal iCol As Integer, ByVal stText As String)
        ' Setting CurrentCell is what loads the cell's value into TxtWide. Overwriting it after
        ' that replaces the value.
        Frm.DGrid.CurrentCell = New DataGridCell(iRow, iCol)
        Frm.TxtWide.Text = stText
        ' ChrW(13) is the carriage return that Enter sends. Calling the private handler by name
        ' commits the text without the box needing focus.
        CallPrivate(Frm, "TxtWide_KeyPress", Frm.TxtWide, New KeyPressEventArgs(ChrW(13)))
    End Sub

    <Test> Public Sub DataTabShowsTheRowsByIdWithStoredWidths()
        Dim Frm As FrmMain = StartMain()
        MakeStock("3,c,30", "1,a,10", "2,b,20")
        Dim Inf As ClsData.TTableInfo = CDat.GetTableInfo("Stock")
        ' The width list has one entry per field, for grid columns 1 to 4. The ID column takes
        ' none.
        Inf.stFieldWidth = "70,40,30,20"
        CDat.SetTableInfo(Inf)
        OpenStock(Frm, 2)
        ' Rows inserted as IDs 3, 1, 2 come back as 1, 2, 3, so the fetch orders by ID.
        Assert.That(Grid(Frm), [Is].EqualTo({"1|a|10", "2|b|20", "3|c|30"}))
        Dim Cols As GridColumnStylesCollection = Frm.DGrid.TableStyles(0).GridColumnStyles
        Assert.That({Cols(1).Width, Cols(2).Width, Cols(3).Width, Cols(4).Width}, [Is].EqualTo({70, 40, 30, 20}))
        ' The edit box has to sit under the grid and still inside the tab's client area.
        Assert.That(Frm.TxtWide.Top, [Is].GreaterThanOrEqualTo(Frm.DGrid.Bottom))
        Assert.That(Frm.TxtWide.Bottom, [Is].LessThanOrEqualTo(Frm.TabData.ClientSize.Height))
    End Sub

    ''' <summary>
    ''' The starting IDs are 1 and 5, which leaves a gap.
    ''' </summary>
    <Test> Public Sub EditedRowsAreSavedWithNewIds()
        Dim Frm As FrmMain = OnDataTab("1,a,10", "5,b,20")
        Type(Frm, 0, 1, "A")
        ClickMenu(Frm.MnuCommand, "行作成")
        Type(Frm, 2, 1, "new1")
        ClickMenu(Frm.MnuCommand, "行作成")
        Type(Frm, 3, 1, "new2")
        Frm.DGrid.CurrentCell = New DataGridCell(1, 1)
        ' The row command acts on the current row: row 1, which holds ID 5.
        ClickMenu(Frm.MnuCommand, "行削除")
        Frm.DGrid.CurrentCell = New DataGridCell(0, 1)
        ClickMenu(Frm.MnuCommand, "ﾃﾞｰﾀ更新")
        Assert.That(Messages, Has.Member("[Stock]ﾃｰﾌﾞﾙを更新しました。"))
        ' ID 5 is gone and the two new rows are stored as 2 and 3. So new IDs are not max loaded
        ' ID + 1, which would give 6 and 7.
        Assert.That(Stored, [Is].EqualTo({"1|A|10", "2|new1|", "3|new2|"}))
        Assert.That(Grid(Frm), [Is].EqualTo({"1|A|10", "2|new1|", "3|new2|"}))

        ' Answer is queued before the tab change that asks to save the pending edit. DoEvents then
        ' lets the tab change's handlers run, and Yes stores "tab".
        Type(Frm, 0, 1, "tab")
        Answer(DialogResult.Yes)
        Frm.TabCtl.SelectedIndex = 0
        Application.DoEvents()
        Assert.That(Messages, Has.Member("変更ﾃﾞｰﾀを保存しますか?"))
        Assert.That(Stored(0), [Is].EqualTo("1|tab|10"))
    End Sub

    <Test> Public Sub NumericFieldsTakeOnlyNumbers()
        Dim Frm As FrmMain = OnDataTab("1,a,10")
        ' Column 4 is Price. A refused value brings a message and leaves the cell at 10.
        Type(Frm, 0, 4, "abc")
        Assert.That(Messages, Has.Member("数値を入力してください。"))
        Assert.That(Grid(Frm), [Is].EqualTo({"1|a|10"}))

        ' Full-width digits, comma and point are accepted: the comma is dropped and the rest
        ' turned half-width, giving 1234.5 both on screen and when saved.
        Type(Frm, 0, 4, "１，２３４．５")
        Assert.That(Grid(Frm), [Is].EqualTo({"1|a|1234.5"}))
        ClickMenu(Frm.MnuCommand, "ﾃﾞｰﾀ更新")
        Assert.That(Stored, [Is].EqualTo({"1|a|1234.5"}))
    End Sub

    <Test> Public Sub SearchFiltersTheGridAndKeepsTheRecordCount()
        Dim Frm As FrmMain = OnDataTab("1,apple,10", "2,grape,20", "3,lemon,30")
        Frm.CmbItm.SelectedIndex = 1
        ' Item index 1 is the first field. SetFindInput fills CmbInp with that column's values.
        CDat.SetFindInput("Stock", Frm.CmbInp, 1)
        Assert.That(Frm.CmbInp.Items.Cast(Of String), [Is].EqualTo({"apple", "grape", "lemon"}))

        Frm.CmbFnc.Text = "Like"
        Frm.TxtEdit.Text = "pe"
        Frm.BtnWhere.PerformClick()
        ' Like with "pe" keeps only "grape". Neither "apple" nor "lemon" contains "pe".
        Assert.That(Grid(Frm), [Is].EqualTo({"2|grape|20"}))

        Frm.CmbItm.SelectedIndex = 4
        Frm.CmbFnc.Text = ">="
        Frm.TxtEdit.Text = "abc"
        Dim Check As New System.ComponentModel.CancelEventArgs
        CallPrivate(Frm, "TxtEdit_Validating", Frm.TxtEdit, Check)
        ' Validating refuses the text by setting Cancel, and shows the numeric message.
        Assert.That(Check.Cancel And Messages.Contains("数値を入力してください。"))
        Frm.TxtEdit.Text = "２０"
        CallPrivate(Frm, "TxtEdit_Validating", Frm.TxtEdit, New System.ComponentModel.CancelEventArgs)
        ' The full-width "２０" is rewritten as half-width "20" during validation, before the search
        ' uses it.
        Assert.That(Frm.TxtEdit.Text, [Is].EqualTo("20"))
        Frm.BtnWhere.PerformClick()
        ' Price >= 20 keeps the rows with 20 and 30.
        Assert.That(Grid(Frm), [Is].EqualTo({"2|grape|20", "3|lemon|30"}))

        ' Row 0 of the filtered grid is ID 2. The pending edit is answered No, so the new search
        ' drops it and the stored row stays "grape".
        Type(Frm, 0, 1, "pending")
        Answer(DialogResult.No)
        Frm.CmbFnc.Text = "="
        Frm.TxtEdit.Text = "10"
        Frm.BtnWhere.PerformClick()
        Assert.That(Messages, Has.Member("変更ﾃﾞｰﾀを保存しますか?"))
        Assert.That(Grid(Frm), [Is].EqualTo({"1|apple|10"}))
        Assert.That(Stored()(1), [Is].EqualTo("2|grape|20"))

        ' A record count of 2 caps the fetch: All shows only the first two of the three rows.
        g_iRecordNum = 2
        Frm.CmbFnc.Text = "All"
        Frm.BtnWhere.PerformClick()
        Assert.That(Grid(Frm), [Is].EqualTo({"1|apple|10", "2|grape|20"}))

        ' IsNumeric takes a half-width thousands comma, which the SQL value must not keep.
        Frm.CmbFnc.Text = ">="
        Frm.TxtEdit.Text = "1,000"
        CallPrivate(Frm, "TxtEdit_Validating", Frm.TxtEdit, New System.ComponentModel.CancelEventArgs)
        Frm.BtnWhere.PerformClick()
        ' With the comma removed, Price >= 1000 matches none of 10, 20 and 30.
        Assert.That(Grid(Frm), [Is].Empty)
    End Sub

    ' Every box that the grid shows over its cells holds the value of the cell under it.
    Private Shared Sub AssertNoStaleBoxes(ByVal Frm As FrmMain)
        ' DoEvents first lets the grid lay out and place its edit boxes. Each visible TextBox is
        ' then hit-tested one pixel inside its top-left corner, and its text is compared with the
        ' value of the cell found there.
        Application.DoEvents()
        For Each Box As Control In Frm.DGrid.Controls
            If TypeOf Box Is TextBox AndAlso Box.Visible Then
                Dim Hit As DataGrid.HitTestInfo = Frm.DGrid.HitTest(Box.Left + 1, Box.Top + 1)
                Assert.That(Hit.Type = DataGrid.HitTestType.Cell AndAlso Box.Text = Frm.DGrid(Hit.Row, Hit.Column).ToString, "box """ & Box.Text & """")
            End If
        Next
    End Sub

    ' Mono's grid shows the table that DataFetch refills; a save or a tab change while it is scrolled
    ' must leave it showing, and picking, the rows that it holds.
    <Test> Public Sub GridCellsShowTheirOwnRowsAfterSearchSortScrollAndTabChange()
        ' Twenty rows "i,xi,i", more than the grid shows at once, so it can scroll.
        Dim Frm As FrmMain = OnDataTab(Enumerable.Range(1, 20).Select(Function(i) i & ",x" & i & "," & i).ToArray)
        Frm.DGrid.CurrentCell = New DataGridCell(0, 1)
        Frm.CmbItm.SelectedIndex = 1
        Frm.CmbFnc.Text = "Like"
        ' Like "2" matches x2, x12 and x20. The filter is then cleared and the boxes checked
        ' again.
        Frm.TxtEdit.Text = "2"
        Frm.BtnWhere.PerformClick()
        AssertNoStaleBoxes(Frm)
        Frm.TxtEdit.Text = ""
        Frm.BtnWhere.PerformClick()
        AssertNoStaleBoxes(Frm)

        Dim Repainted As Rectangle
        ' Collects the union of every repainted rectangle. After the header click, it has to cover
        ' cell (0,1), which shows the rows were redrawn once sorted.
        AddHandler Frm.DGrid.Invalidated, Sub(s, e) Repainted = Rectangle.Union(Repainted, e.InvalidRect)
        Dim Cell As Rectangle = Frm.DGrid.GetCellBounds(0, 4)
        ' Five pixels above row 0 of column 4 is Price's header, so the click sorts by Price.
        Dim Click As New MouseEventArgs(MouseButtons.Left, 1, Cell.X + 5, Cell.Y - 5, 0)
        CallPrivate(Frm, "DGrid_MouseDown", Frm.DGrid, Click)
        CallPrivate(Frm, "DGrid_MouseUp", Frm.DGrid, Click)
        Assert.That(Repainted.Contains(Frm.DGrid.GetCellBounds(0, 1)), "sorted rows drawn")
        AssertNoStaleBoxes(Frm)

        ' Scrolls to row 15 as a thumb drag would, by calling the grid's own private scroll
        ' handler.
        CallPrivate(Frm.DGrid, "GridVScrolled", Frm.DGrid, New ScrollEventArgs(ScrollEventType.ThumbPosition, 15))
        AssertNoStaleBoxes(Frm)
        ' Sorted up by Price, row 17 holds Price 18 and therefore ID 18. That is why "18|low|18"
        ' is expected once it is saved.
        Type(Frm, 17, 1, "low")
        Answer(DialogResult.Yes)
        Frm.TabCtl.SelectedIndex = 1
        Application.DoEvents()
        ' Coming back refetches the rows in ID order from the top. Picking row 1 must then load
        ' "x2", the value of ID 2, and not a value from the old scrolled view.
        Frm.TabCtl.SelectedIndex = 2
        AssertNoStaleBoxes(Frm)
        Assert.That(Frm.DGrid.ClientRectangle.Contains(Frm.DGrid.GetCellBounds(0, 1)), "first row shown again")
        Assert.That(Stored, Has.Member("18|low|18"))
        Frm.DGrid.CurrentCell = New DataGridCell(1, 1)
        Assert.That(Frm.TxtWide.Text, [Is].EqualTo("x2"))
    End Sub

    <Test> Public Sub HeaderClicksSortUpThenDownKeepingTheRow()
        Dim Frm As FrmMain = OnDataTab("1,b,10", "2,c,20", "3,a,30")
        Frm.DGrid.CurrentCell = New DataGridCell(0, 1)
        Dim Cell As Rectangle = Frm.DGrid.GetCellBounds(0, 1)
        ' A point five pixels above row 0 of column 1 lies in the first field's header.
        Dim Click As New MouseEventArgs(MouseButtons.Left, 1, Cell.X + 5, Cell.Y - 5, 0)
        ' The first click sorts up (a, b, c, giving IDs 3, 1, 2). The second sorts down (c, b, a,
        ' giving IDs 2, 1, 3).
        For Each stOrder As String In {"3|a|30,1|b|10,2|c|20", "2|c|20,1|b|10,3|a|30"}
            CallPrivate(Frm, "DGrid_MouseDown", Frm.DGrid, Click)
            CallPrivate(Frm, "DGrid_MouseUp", Frm.DGrid, Click)
            Assert.That(String.Join(",", Grid(Frm)), [Is].EqualTo(stOrder))
            ' The cursor started on ID 1 and stays on the row with ID 1, wherever the sort moves
            ' it.
            Assert.That(Frm.DGrid(Frm.DGrid.CurrentCell.RowNumber, 0), [Is].EqualTo(1))
        Next

        ' Sorted up again from another row, a new row stands first: typing goes into it, and no
        ' other row changes.
        Frm.DGrid.CurrentCell = New DataGridCell(0, 1)
        CallPrivate(Frm, "DGrid_MouseDown", Frm.DGrid, Click)
        CallPrivate(Frm, "DGrid_MouseUp", Frm.DGrid, Click)
        ClickMenu(Frm.MnuCommand, "行作成")
        Frm.TxtWide.Text = "new"
        CallPrivate(Frm, "TxtWide_KeyPress", Frm.TxtWide, New KeyPressEventArgs(ChrW(13)))
        ' EquivalentTo ignores order. The new row has no ID yet, so it reads "|new|".
        Assert.That(Grid(Frm), [Is].EquivalentTo({"|new|", "3|a|30", "1|b|10", "2|c|20"}))
        ' Sorted again beside the new row, which has no ID yet, then from it: the cursor stays on
        ' its row each time.
        For Each stItem As String In {"a", "new"}
            ' Finds the grid row whose first field is stItem and makes it current before sorting.
            Frm.DGrid.CurrentCell = New DataGridCell(Array.FindIndex(Grid(Frm), Function(stRow) stRow.Split("|"c)(1) = stItem), 1)
            CallPrivate(Frm, "DGrid_MouseDown", Frm.DGrid, Click)
            CallPrivate(Frm, "DGrid_MouseUp", Frm.DGrid, Click)
            Assert.That(Frm.DGrid(Frm.DGrid.CurrentCell.RowNumber, 1), [Is].EqualTo(stItem))
        Next
    End Sub

    <Test> Public Sub ColumnWidthsAreStoredOnLeavingTheTab()
        Dim Frm As FrmMain = OnDataTab()
        Frm.DGrid.TableStyles(0).GridColumnStyles(2).Width = 80
        Frm.TabCtl.SelectedIndex = 1
        Application.DoEvents()
        ' The width list leaves out the ID column. Style 2 is the second field, so 80 lands in the
        ' list's second place, and the others keep the default of 50.
        Assert.That(CDat.GetTableInfo("Stock").stFieldWidth, [Is].EqualTo("50,80,50,50"))
        Frm.TabCtl.SelectedIndex = 2
        Application.DoEvents()
        ' The stored widths are applied again when the tab is shown.
        Assert.That(Frm.DGrid.TableStyles(0).GridColumnStyles(2).Width, [Is].EqualTo(80))
    End Sub

    ' The grid draws the columns of each fetch: a field moved up on the field tab shows in its new
    ' place, and a width set on the style that SetGridColWidth reads is the width drawn.
    <Test> Public Sub DataTabDrawsTheFieldsInTheirNewOrder()
        Dim Frm As FrmMain = OnDataTab("1,a,10")
        Frm.TabCtl.SelectedIndex = 1
        SelectItem(Frm.LstViwField, "Price")
        Frm.BtnUp.PerformClick()
        Frm.TabCtl.SelectedIndex = 2
        Application.DoEvents()
        ' Price moved up one place, from column 4 to column 3, so row 0 shows 10 there.
        Assert.That(Frm.DGrid(0, 3), [Is].EqualTo(10))
        Frm.DGrid.TableStyles(0).GridColumnStyles(1).Width = 80
        Assert.That(Frm.DGrid.GetCellBounds(0, 1).Width, [Is].EqualTo(80))
    End Sub

    <Test> Public Sub ToolbarEditsTheFocusedBox()
        Dim Frm As FrmMain = OnDataTab("1,a,10")
        ' The date is formatted the same way as the Today button's text, so the two can be
        ' compared.
        Dim stToday As String = Format(DateTime.Now, "yyyy/MM/dd")
        Frm.DGrid.CurrentCell = New DataGridCell(0, 1)
        Frm.TxtWide.Focus()
        Application.DoEvents()
        Frm.TxtWide.SelectionStart = 1
        ' Today inserts the date at the caret, which here is after "a". DoEvents beforehand lets
        ' TxtWide take focus, and the toolbar acts on the focused box.
        CallPrivate(Frm, "ToolBar_ButtonClick", Frm.ToolBar, New ToolBarButtonClickEventArgs(Frm.Today))
        Assert.That(Frm.TxtWide.Text, [Is].EqualTo("a" & stToday))
        Frm.TxtWide.Select(0, 1)
        CallPrivate(Frm, "ToolBar_ButtonClick", Frm.ToolBar, New ToolBarButtonClickEventArgs(Frm.Cut))
        Frm.TxtWide.Select(Frm.TxtWide.Text.Length, 0)
        CallPrivate(Frm, "ToolBar_ButtonClick", Frm.ToolBar, New ToolBarButtonClickEventArgs(Frm.Paste))
        Assert.That(Frm.TxtWide.Text, [Is].EqualTo(stToday & "a"))
        ' The date "yyyy/MM/dd" is 10 characters long, so this selection covers exactly the date
        ' that Del removes.
        Frm.TxtWide.Select(0, 10)
        CallPrivate(Frm, "ToolBar_ButtonClick", Frm.ToolBar, New ToolBarButtonClickEventArgs(Frm.Del))
        Assert.That(Frm.TxtWide.Text, [Is].EqualTo("a"))

        Frm.TxtEdit.Focus()
        Application.DoEvents()
        Frm.TxtEdit.Text = "x"
        Frm.TxtEdit.Select(0, 1)
        CallPrivate(Frm, "ToolBar_ButtonClick", Frm.ToolBar, New ToolBarButtonClickEventArgs(Frm.Copy))
        Frm.TxtEdit.Select(1, 0)
        CallPrivate(Frm, "ToolBar_ButtonClick", Frm.ToolBar, New ToolBarButtonClickEventArgs(Frm.Paste))
        ' With TxtEdit focused, Copy and Paste act on it instead, turning "x" into "xx".
        Assert.That(Frm.TxtEdit.Text, [Is].EqualTo("xx"))
    End Sub
End Class
