' A table editor's main window: it reads startup settings from the registry, then shows three tabs
' for the table list, the fields of the selected table and that table's rows, all backed by the
' shared CDat object. Each tab change rebuilds the command and context menus, and their click
' handlers pick an action by the item's text, so menu texts and Case labels must match. On the
' data tab the user types in TxtWide: DataEntry writes its text back into the cell held in
' m_CurCell, then reloads TxtWide from the new current cell. ClearInput, DoCellChenge and the
' disabled-grid check keep those writes on the intended row. Unsaved rows are offered for saving
' when the data tab is left, when a search runs and on exit.
Partial Public Class FrmMain

    Public Shared Sub Main()
        ' Runs the message loop on a new main window.
        Application.Run(New FrmMain)
    End Sub

    Public Sub New()
        MyBase.New()

        ' This runs before CDat is created so the globals it fills are already set. A failed read
        ' ends the program here: Application.Exit does nothing before the message loop runs.
        If GetRegData() = False Then
            End
        End If
        CDat = New ClsData

        'この呼び出しは、Windows フォーム デザイナで必要です。
        InitializeComponent()

    End Sub

#Region " "
    ''' <summary>
    ''' Text of the focused item in the table list, or Nothing when no item is focused. It is the
    ''' table name for field and data work and the default export file name.
    ''' </summary>
    Private m_stSelectTable As String
    ''' <summary>
    ''' Set when the left button goes down on a column header and cleared on a left release. A sort
    ''' therefore happens only when both the press and the release are on a header.
    ''' </summary>
    Private m_BtnPress As Boolean
    ''' <summary>
    ''' Cell whose value TxtWide shows; DataEntry writes TxtWide back into this cell. Column 0 (ID)
    ''' means there is nothing to write back, and that is what ClearInput sets.
    ''' </summary>
    Private m_CurCell As DataGridCell
    ''' <summary>
    ''' Bounds of the current cell at the moment the grid last lost focus; Timer_Tick compares
    ''' against it.
    ''' </summary>
    Private m_CurCellRect As Rectangle
    ''' <summary>
    ''' Settings of the selected table: display names, entity names, types and widths as parallel
    ''' comma-separated lists, where position i in each list is the same field. Nothing when no
    ''' table is focused.
    ''' </summary>
    Private m_tTblInf As ClsData.TTableInfo
    ''' <summary>
    ''' Default view of the grid's table. Grid row numbers index this view, not the table's Rows, so
    ''' they still point at the shown row after a sort.
    ''' </summary>
    Private m_DataView As DataView
    ''' <summary>
    ''' Internal clipboard for the toolbar's cut, copy and paste; the system clipboard is not used.
    ''' </summary>
    Private m_stClipboard As String

    Private Sub FrmMain_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Activated
        ' Layout is redone so the tabs fit whether or not the input panel is shown.
        InputPanel_EnabledChanged(sender, e)
    End Sub

    Private Sub FrmMain_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' The tabs fill the client area below the toolbar.
        TabCtl.Dock = DockStyle.Fill
        ' Mono's toolbar takes the focus when clicked and the device's does not; its buttons act on
        ' the focused box.
        GetType(Control).GetMethod("SetStyle", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(ToolBar, New Object() {ControlStyles.Selectable, False})
        ' Each list or grid sits at the top left of its page; on the data page the grid starts
        ' below the search row. Later sizing is done by InputPanel_EnabledChanged.
        LstViwTable.Location = New Point(0, 0)
        LstViwField.Location = New Point(0, 0)
        CmbItm.Location = New Point(0, 0)
        DGrid.Location = New Point(0, CmbItm.Height)
        InputPanel_EnabledChanged(sender, e)
        ' The designer's SelectedIndex raises no SelectedIndexChanged here, so the table tab's
        ' menus are built now.
        TabCtl_SelectedIndexChanged(sender, e)

        ' Nothing is focused yet, so this clears m_stSelectTable and removes the field and data
        ' tabs until a table is chosen.
        LstViwTable_SelectedIndexChanged(sender, e)

        'メニューの設定ボタンの表示
        ToolBar.Buttons(5).Visible = g_bLicenseKey

        ' With a license key, a stored password, if there is one, must be typed in. A mismatch
        ' runs the exit path, which on the table tab disposes the form without a save prompt.
        If g_bLicenseKey = True Then
            Dim stPass, stVal As String
            stPass = GetPasswdValue()
            If IsNothing(stPass) = False Then
                stVal = InputBox("パスワードを入力してください")

                If String.Compare(stPass, stVal) <> 0 Then
                    MessageBox.Show("パスワードが違うため終了します")
                    MnuExit_Click(sender, e)
                End If
            End If
        End If

    End Sub

    ''' <summary>
    ''' The timer is stopped first so Timer_Tick cannot touch the grid during teardown. No DoEvents
    ''' here: under Mono it would take the quit message that ends Application.Run.
    ''' </summary>
    Private Sub FrmMain_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Disposed
        Timer.Enabled = False
        CDat = Nothing
        System.Windows.Forms.Application.Exit()
    End Sub

    Private Sub TabCtl_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles TabCtl.SelectedIndexChanged
        ' Keeps the previous tab between calls; it starts at 0, the tab shown at load.
        Static iPreIdx As Integer

        Dim MnuItm2 As MenuItem
        Dim MnuItm3 As MenuItem
        Dim MnuItm4 As MenuItem
        Dim MnuItm5 As MenuItem
        Dim MnuItm0, MnuItm1 As MenuItem
        Dim MnuItm6, MnuItm7, MnuItm10 As MenuItem
        Dim MnuItm8, MnuItm9, MnuItm11 As MenuItem

        ' Leaving the data tab stores the column widths first, then offers to save pending row
        ' changes, because the grid is queried afresh when the tab is shown again.
        If TabCtl.SelectedIndex <> 2 And iPreIdx = 2 Then
            SetGridColWidth()
            If CDat.GetModifieRecCount <> 0 Then
                If MessageBox.Show("変更ﾃﾞｰﾀを保存しますか?", "確認", MessageBoxButtons.YesNo, _
                                MessageBoxIcon.Question, MessageBoxDefaultButton.Button1) = DialogResult.Yes Then
                    ProgBar.Parent = DGrid
                    CDat.Update(ProgBar, m_DataView)
                End If
            End If
        End If

        ' From here on iPreIdx holds the tab now shown.
        iPreIdx = TabCtl.SelectedIndex
        ' The timer only serves focus tracking on the data tab, and DGrid_LostFocus turns it on
        ' again there.
        Timer.Enabled = False

        TabTable.Visible = False
        TabField.Visible = False
        TabData.Visible = False
        ' Both menus are rebuilt from scratch, so items and handlers do not pile up across tab
        ' changes.
        MnuCommand.MenuItems.Clear()
        CtxMenu.MenuItems.Clear()
        Select Case iPreIdx
            ' Order matters here. LimitControl, reached through CreateTableListView, finds the
            ' create item as MnuCommand item 0 and import and export as items 0 and 1 under item
            ' 2.
            Case 0  'ﾃｰﾌﾞﾙ
                MnuItm3 = New MenuItem
                MnuItm3.Text = "ﾃｰﾌﾞﾙ作成"
                MnuCommand.MenuItems.Add(MnuItm3)
                AddHandler MnuItm3.Click, AddressOf MunTable_Click

                MnuItm4 = New MenuItem
                MnuItm4.Text = "ﾃｰﾌﾞﾙ削除"
                MnuCommand.MenuItems.Add(MnuItm4)
                AddHandler MnuItm4.Click, AddressOf MunTable_Click

                MnuItm2 = New MenuItem
                MnuItm2.Text = "ﾌｧｲﾙ"
                MnuCommand.MenuItems.Add(MnuItm2)
                MnuItm6 = New MenuItem
                MnuItm6.Text = "ｲﾝﾎﾟｰﾄ"
                MnuItm2.MenuItems.Add(MnuItm6)
                AddHandler MnuItm6.Click, AddressOf MunTable_Click
                MnuItm7 = New MenuItem
                MnuItm7.Text = "ｴｸｽﾎﾟｰﾄ"
                MnuItm2.MenuItems.Add(MnuItm7)
                AddHandler MnuItm7.Click, AddressOf MunTable_Click


                MnuItm0 = New MenuItem
                MnuItm0.Text = "ﾃｰﾌﾞﾙ名変更"
                CtxMenu.MenuItems.Add(MnuItm0)
                AddHandler MnuItm0.Click, AddressOf MunTable_Click

                MnuItm1 = New MenuItem
                MnuItm1.Text = "ﾃｰﾌﾞﾙ削除"
                CtxMenu.MenuItems.Add(MnuItm1)
                AddHandler MnuItm1.Click, AddressOf MunTable_Click

                ' Called after the menus exist, because it calls LimitControl on them.
                CreateTableListView()

                ' The edit buttons act only on the data tab, so they are hidden on the other two.
                ToolBtnEnabled = False
                TabTable.Visible = True

            Case 1
                MnuItm8 = New MenuItem
                MnuItm8.Text = "ﾌｨｰﾙﾄﾞ作成"
                MnuCommand.MenuItems.Add(MnuItm8)
                AddHandler MnuItm8.Click, AddressOf MunField_Click

                MnuItm9 = New MenuItem
                MnuItm9.Text = "ﾌｨｰﾙﾄﾞ削除"
                MnuCommand.MenuItems.Add(MnuItm9)
                AddHandler MnuItm9.Click, AddressOf MunField_Click

                MnuItm0 = New MenuItem
                MnuItm0.Text = "ﾌｨｰﾙﾄﾞ変更"
                CtxMenu.MenuItems.Add(MnuItm0)
                AddHandler MnuItm0.Click, AddressOf MunField_Click

                MnuItm1 = New MenuItem
                MnuItm1.Text = "ﾌｨｰﾙﾄﾞ削除"
                CtxMenu.MenuItems.Add(MnuItm1)
                AddHandler MnuItm1.Click, AddressOf MunField_Click

                CreateFieldListView()
                ToolBtnEnabled = False
                TabField.Visible = True

            ' The data tab adds nothing to CtxMenu, so its context menu stays empty.
            Case 2
                MnuItm5 = New MenuItem
                MnuItm5.Text = "行作成"
                MnuCommand.MenuItems.Add(MnuItm5)
                AddHandler MnuItm5.Click, AddressOf MunData_Click

                MnuItm10 = New MenuItem
                MnuItm10.Text = "行削除"
                MnuCommand.MenuItems.Add(MnuItm10)
                AddHandler MnuItm10.Click, AddressOf MunData_Click

                MnuItm11 = New MenuItem
                MnuItm11.Text = "ﾃﾞｰﾀ更新"
                MnuCommand.MenuItems.Add(MnuItm11)
                AddHandler MnuItm11.Click, AddressOf MunData_Click

                ' Lays out the search bar and fetches every row of the selected table.
                CreateDataGrid()
                ToolBtnEnabled = True
                TabData.Visible = True

        End Select

        ' Every tab ends with a separator and the exit item, added after the tab's own items so
        ' the positions LimitControl uses do not move.
        MnuItm4 = New MenuItem
        MnuItm4.Text = "-"
        MnuCommand.MenuItems.Add(MnuItm4)
        MnuItm3 = New MenuItem
        MnuItm3.Text = "終了"
        MnuCommand.MenuItems.Add(MnuItm3)
        AddHandler MnuItm3.Click, AddressOf MnuExit_Click

        ' Layout is redone for the page now shown.
        InputPanel_EnabledChanged(sender, e)
    End Sub

    Private Sub MnuExit_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        ' The same save prompt as when leaving the data tab. Dispose then raises FrmMain_Disposed,
        ' which stops the timer and ends the application.
        If TabCtl.SelectedIndex = 2 Then
            SetGridColWidth()
            If CDat.GetModifieRecCount <> 0 Then
                If MessageBox.Show("変更ﾃﾞｰﾀを保存しますか?", "確認", MessageBoxButtons.YesNo, _
                                MessageBoxIcon.Question, MessageBoxDefaultButton.Button1) = DialogResult.Yes Then
                    ProgBar.Parent = DGrid
                    CDat.Update(ProgBar, m_DataView)
                End If
            End If
        End If
        Me.Dispose()
    End Sub

    Private Sub MunTable_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        ' Handles every table-tab menu item, picking the action by the clicked item's text.
        Dim MnuItm As MenuItem = CType(sender, MenuItem)
        ' FocusedItem can be set while nothing is selected, so the remove and rename cases check
        ' both.
        Dim LstView As ListViewItem = LstViwTable.FocusedItem
        Dim i As Integer
        Dim fNewName As String
        Dim CIO As ClsCsvIO
        Dim iPos As Integer
        Dim stFieldDisp(), stFieldEntity() As String
        Dim stSql As String


        Select Case MnuItm.Text
            Case "ﾃｰﾌﾞﾙ作成"
                fNewName = InputBoxEx(Me, "新しいﾃｰﾌﾞﾙ名を入力してください。", "ﾃｰﾌﾞﾙ作成", Nothing)

                ' An empty entry cancels. The name is trimmed after that check and must not equal
                ' any name already in the list.
                If fNewName.Length = 0 Then Exit Sub
                fNewName = fNewName.Trim
                For i = 0 To LstViwTable.Items.Count - 1
                    If fNewName = LstViwTable.Items(i).Text Then
                        MessageBox.Show("ﾃｰﾌﾞﾙ名[" & fNewName & "]は既に登録されています。", "ﾃｰﾌﾞﾙ作成")
                        Exit Sub
                    End If
                Next

                CDat.CreateTable(fNewName)
            Case "ﾃｰﾌﾞﾙ削除"
                If IsNothing(LstView) = True Then
                    MessageBox.Show("ﾃｰﾌﾞﾙ名を選択してください。", "ﾃｰﾌﾞﾙ削除")
                    Exit Sub
                End If
                If LstView.Selected = False Then
                    MessageBox.Show("ﾃｰﾌﾞﾙ名を選択してください。", "ﾃｰﾌﾞﾙ削除")
                    Exit Sub
                End If

                ' The confirm text and RemoveTable both use m_stSelectTable, the focused item's
                ' text.
                If MessageBox.Show("本当に[" & m_stSelectTable & "]ﾃｰﾌﾞﾙを削除しても良いですか？", "ﾃｰﾌﾞﾙ削除", _
                             MessageBoxButtons.OKCancel, MessageBoxIcon.Question, MessageBoxDefaultButton.Button1) = DialogResult.Cancel Then
                    Exit Sub
                End If

                CDat.RemoveTable(m_stSelectTable)

            Case "ﾃｰﾌﾞﾙ名変更"

                If IsNothing(LstView) = True Then
                    MessageBox.Show("ﾃｰﾌﾞﾙ名を選択してください。", "ﾃｰﾌﾞﾙ名変更")
                    Exit Sub
                End If
                If LstView.Selected = False Then
                    MessageBox.Show("ﾃｰﾌﾞﾙ名を選択してください。", "ﾃｰﾌﾞﾙ名変更")
                    Exit Sub
                End If

                fNewName = InputBoxEx(Me, "新しいﾃｰﾌﾞﾙ名を入力してください。", "ﾃｰﾌﾞﾙ名変更", m_stSelectTable)

                If fNewName.Length = 0 Then Exit Sub
                fNewName = fNewName.Trim

                For i = 0 To LstViwTable.Items.Count - 1
                    ' The selected item's own position is skipped, so keeping the same name passes
                    ' the check.
                    If i <> LstViwTable.SelectedIndices(0) Then
                        If fNewName = LstViwTable.Items(i).Text Then
                            MessageBox.Show("ﾃｰﾌﾞﾙ名[" & fNewName & "]は既に登録されています。", "ﾃｰﾌﾞﾙ作成")
                            Exit Sub
                        End If
                    End If
                Next
                ' Only stTableDisp changes in the current settings before they are stored through
                ' CDat.
                m_tTblInf.stTableDisp = fNewName
                CDat.SetTableInfo(m_tTblInf)

            Case "ｲﾝﾎﾟｰﾄ"
                OpenDlg.Filter = "TXTﾌｧｲﾙ|*.txt|CSVﾌｧｲﾙ|*.csv"
                If OpenDlg.ShowDialog = DialogResult.OK Then
                    Cursor.Current = Cursors.WaitCursor
                    ' The progress bar is moved onto the list's page so it shows during the
                    ' import.
                    ProgBar.Parent = LstViwTable.Parent
                    CIO = New ClsCsvIO(CDat.stCon, cDelimiter)
                    CIO.ImportFromCsv(ProgBar, OpenDlg.FileName, cIniColWidth)

                    Cursor.Current = Cursors.Default
                Else
                    Exit Sub
                End If

            Case "ｴｸｽﾎﾟｰﾄ"
                SaveDlg.Filter = "TXTﾌｧｲﾙ|*.txt|CSVﾌｧｲﾙ|*.csv"
                ' The save dialog starts in the documents folder (\My Documents on the device) with the
                ' table name as the file name.
                SaveDlg.FileName = Environment.GetFolderPath(Environment.SpecialFolder.Personal) & System.IO.Path.DirectorySeparatorChar & m_stSelectTable
                If SaveDlg.ShowDialog = DialogResult.OK Then
                    Cursor.Current = Cursors.WaitCursor
                    ' Both lists come from the selected table's settings, and position i in each
                    ' is the same field.
                    stFieldDisp = m_tTblInf.stFieldDisp.Split(",")
                    stFieldEntity = m_tTblInf.stFieldEntity.Split(",")
                    ' Builds one "entity as display" pair per field; the two lists must have the
                    ' same count. The display name is quoted, as it may hold spaces or brackets. For
                    ' example, entities F1,F2 with display names Name,Unit price give
                    ' "SELECT F1 as "Name",F2 as "Unit price" FROM T ORDER BY ID".
                    For iPos = 0 To stFieldEntity.GetUpperBound(0)
                        stSql = stSql & "," & stFieldEntity(iPos) & " as """ & _
                                    stFieldDisp(iPos).Replace("""", """""") & """"
                    Next
                    stSql = "SELECT " & Mid(stSql, 2)
                    stSql = stSql & " FROM " + m_tTblInf.stTableEntity
                    stSql = stSql + " ORDER BY ID"


                    ' The built query and the chosen path are handed to ClsCsvIO, which is created
                    ' from CDat.stCon and cDelimiter.
                    CIO = New ClsCsvIO(CDat.stCon, cDelimiter)
                    CIO.ExportToCsv(stSql, SaveDlg.FileName)
                    Cursor.Current = Cursors.Default
                Else
                    Exit Sub
                End If

        End Select
        ' Each action that did not return early ends by reloading the list from CDat. That also
        ' clears the focus and removes the field and data tabs.
        CreateTableListView()

    End Sub

    Private Sub MunField_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        ' Handles the field-tab menu items by their text. Each path that opens FrmDesign disposes
        ' it before leaving.
        Dim MnuItm As MenuItem = CType(sender, MenuItem)
        Dim LstView As ListViewItem = LstViwField.FocusedItem
        Dim i As Integer
        Dim fDesign As FrmDesign
        Dim FieldType As EzDB.ClsData.FIELDTYPE
        Dim fNewName As String
        Dim bRst As Boolean

        Select Case MnuItm.Text
            Case "ﾌｨｰﾙﾄﾞ作成"
                fDesign = New FrmDesign
                fDesign.Text = MnuItm.Text
                ' An empty name box starts a new field; the radio button left checked decides its
                ' type.
                fDesign.TxtInput.Text = ""

                If fDesign.ShowDialog = DialogResult.OK Then
                    fNewName = fDesign.TxtInput.Text
                    If fNewName.Length = 0 Then fDesign.Dispose() : Exit Sub
                    fNewName = fNewName.Trim

                    For i = 0 To LstViwField.Items.Count - 1
                        If fNewName = LstViwField.Items(i).Text Then
                            MessageBox.Show("ﾌｨｰﾙﾄﾞ名[" & fNewName & "]は既に登録されています。", "ﾌｨｰﾙﾄﾞ作成")
                            fDesign.Dispose()
                            Exit Sub
                        End If
                    Next

                    ' Anything other than RdoString being checked gives a numeric field.
                    If fDesign.RdoString.Checked = True Then
                        FieldType = ClsData.FIELDTYPE.STRING_TYPE
                    Else
                        FieldType = ClsData.FIELDTYPE.NUMERIC_TYPE
                    End If
                    CDat.CreateField(m_stSelectTable, fNewName, FieldType)
                    ' m_tTblInf is reloaded so the list rebuilt at the end shows the new field.
                    m_tTblInf = CDat.GetTableInfo(m_stSelectTable)

                End If
                fDesign.Dispose()

            Case "ﾌｨｰﾙﾄﾞ削除"
                If IsNothing(LstView) = True Then
                    MessageBox.Show("ﾌｨｰﾙﾄﾞ名を選択してください。", "ﾌｨｰﾙﾄﾞ削除")
                    Exit Sub
                End If
                If LstView.Selected = False Then
                    MessageBox.Show("ﾌｨｰﾙﾄﾞ名を選択してください。", "ﾌｨｰﾙﾄﾞ削除")
                    Exit Sub
                End If

                If MessageBox.Show("本当に[" & LstView.Text & "]ﾌｨｰﾙﾄﾞを削除しても良いですか？", "ﾌｨｰﾙﾄﾞ削除", _
                             MessageBoxButtons.OKCancel, MessageBoxIcon.Question, MessageBoxDefaultButton.Button1) = DialogResult.Cancel Then
                    Exit Sub
                End If

                ' The field is passed by its display text and by its list index. The index equals
                ' its position in the parallel lists because the list is built in that order.
                CDat.RemoveField(m_stSelectTable, LstView.Text, LstView.Index)
                m_tTblInf = CDat.GetTableInfo(m_stSelectTable)


            Case "ﾌｨｰﾙﾄﾞ変更"
                If IsNothing(LstView) = True Then
                    MessageBox.Show("ﾌｨｰﾙﾄﾞ名を選択してください。", "ﾌｨｰﾙﾄﾞ変更")
                    Exit Sub
                End If
                If LstView.Selected = False Then
                    MessageBox.Show("ﾌｨｰﾙﾄﾞ名を選択してください。", "ﾌｨｰﾙﾄﾞ変更")
                    Exit Sub
                End If
                fDesign = New FrmDesign

                fDesign.Text = MnuItm.Text
                fDesign.TxtInput.Text = LstView.Text
                ' "数値" is the type text CreateFieldListView writes for non-string fields, so the
                ' dialog opens with the field's current type.
                If LstView.SubItems(1).Text = "数値" Then
                    fDesign.RdoNumeric.Checked = True
                End If

                If fDesign.ShowDialog = DialogResult.OK Then
                    fNewName = fDesign.TxtInput.Text
                    If fNewName.Length = 0 Then fDesign.Dispose() : Exit Sub
                    fNewName = fNewName.Trim

                    For i = 0 To LstViwField.Items.Count - 1
                        ' Skips the field being edited, so keeping its own name passes.
                        If i <> LstView.Index Then
                            If fNewName = LstViwField.Items(i).Text Then
                                MessageBox.Show("ﾌｨｰﾙﾄﾞ名[" & fNewName & "]は既に登録されています。", "ﾌｨｰﾙﾄﾞ変更")
                                fDesign.Dispose()
                                Exit Sub
                            End If
                        End If
                    Next

                    If fDesign.RdoString.Checked = True Then
                        FieldType = ClsData.FIELDTYPE.STRING_TYPE
                    Else
                        FieldType = ClsData.FIELDTYPE.NUMERIC_TYPE
                    End If

                    Cursor.Current = Cursors.WaitCursor
                    ProgBar.Parent = LstViwField.Parent
                    ' ChangeField gets the old display name, the new name and the type. On False
                    ' nothing is reloaded and the list is not rebuilt.
                    bRst = CDat.ChangeField(ProgBar, m_stSelectTable, LstView.Text, fNewName, FieldType)
                    Cursor.Current = Cursors.Default

                    If bRst = False Then
                        fDesign.Dispose()
                        Exit Sub
                    End If

                    m_tTblInf = CDat.GetTableInfo(m_stSelectTable)
                End If
                fDesign.Dispose()
        End Select

        ' The list is rebuilt from m_tTblInf after a create, remove or change, so it matches the
        ' stored field order.
        CreateFieldListView()
    End Sub

    Private Sub MunData_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        ' Handles the data-tab menu items by their text.
        Dim MnuItm As MenuItem = CType(sender, MenuItem)
        Dim DataRow As System.Data.DataRow
        Dim dt As System.Data.DataTable
        Dim CtlCell As DataGridCell

        Select Case MnuItm.Text
            Case "行作成"
                ' A sorted view puts the new row among the others and moves them down, so the
                ' pending edit is written first and no cell is left for DataEntry to write back.
                If DataEntry() = False Then Exit Sub
                ClearInput()
                ' DataSource is the DataTable that DataFetch bound.
                dt = DGrid.DataSource
                DataRow = dt.NewRow
                dt.Rows.Add(DataRow)

                ' The new row is last in the default view unless it is sorted. Column 1 is the first
                ' data column because column 0 is ID.
                Dim Idx As Integer = CType(DGrid.DataSource, DataTable).DefaultView.Count - 1
                ' Scans back from the end of the view until it reaches the row that wraps the new
                ' DataRow. With no sort it stops at once; if a sort puts the new row first among
                ' six, Idx runs from 5 down to 0.
                Do While m_DataView(Idx).Row IsNot DataRow
                    Idx -= 1
                Loop
                DGrid.CurrentCell = New DataGridCell(Idx, 1)
                DGrid.Select(Idx)
            Case "行削除"
                ' An empty view has nothing to remove.
                If m_DataView.Count = 0 Then Exit Sub
                ' ClearInput comes first so DataEntry cannot write TxtWide's text into the row
                ' that moves up into the deleted row's place.
                ClearInput()
                CtlCell = DGrid.CurrentCell
                ' The row number is a view index, so the row removed is the one shown, even in a
                ' sorted view.
                m_DataView.Delete(CtlCell.RowNumber)
            Case "ﾃﾞｰﾀ更新"
                ' The pending edit and the column widths are stored before CDat.Update saves the
                ' modified rows.
                DataEntry()
                SetGridColWidth()
                ProgBar.Parent = DGrid
                CDat.Update(ProgBar, m_DataView)
                ' No argument is passed, so any condition set by BtnWhere_Click is dropped and
                ' every row is shown again.
                DataFetch()
        End Select

    End Sub

    Private Sub LstViwTable_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles LstViwTable.SelectedIndexChanged
        ' Driven by the focused item, not the selection. The field and data tabs exist only while
        ' a table is focused, and the page count check keeps them from being removed or added
        ' twice.
        If IsNothing(LstViwTable.FocusedItem) = True Then
            m_stSelectTable = Nothing
            Me.Text = "EzDB - 未選択"
            If TabCtl.TabPages.Count = 3 Then
                TabCtl.Controls.Remove(TabField)
                TabCtl.Controls.Remove(TabData)
            End If
            m_tTblInf = Nothing
        Else
            m_stSelectTable = LstViwTable.FocusedItem.Text
            Me.Text = "EzDB - " & m_stSelectTable
            If TabCtl.TabPages.Count <> 3 Then
                TabCtl.Controls.Add(TabField)
                TabCtl.Controls.Add(TabData)
            End If
            ' Settings are reloaded from CDat on each change, so m_tTblInf follows the focused
            ' table.
            m_tTblInf = CDat.GetTableInfo(m_stSelectTable)
        End If
    End Sub

    Private Sub BtnUp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnUp.Click
        ' Moves the focused field up one place in the list and swaps it with the field above in
        ' all four parallel lists, then stores the settings. The top item stays where it is.
        Dim Idx As Integer
        If IsNothing(LstViwField.FocusedItem) = True Then
            Exit Sub
        End If

        Idx = LstViwField.FocusedItem.Index

        If Idx = 0 Then
            Exit Sub
        End If

        ' The item is taken out and put back one place higher, then focused and selected so
        ' another press moves it again.
        Dim OneLstVieItm As ListViewItem = LstViwField.FocusedItem
        LstViwField.Items.Remove(LstViwField.FocusedItem)
        LstViwField.Items.Insert(Idx - 1, OneLstVieItm)
        LstViwField.Items.Item(Idx - 1).Focused = True
        LstViwField.Items.Item(Idx - 1).Selected = True

        Dim stFieldDisp() As String
        ' m_tTblInf.stFieldDisp briefly holds the single moved name as the swap slot before the
        ' joined list is written back. For example, "Name,Price,Qty" with Idx 2 becomes
        ' "Name,Qty,Price".
        stFieldDisp = m_tTblInf.stFieldDisp.Split(",")
        m_tTblInf.stFieldDisp = stFieldDisp(Idx)
        stFieldDisp(Idx) = stFieldDisp(Idx - 1)
        stFieldDisp(Idx - 1) = m_tTblInf.stFieldDisp
        m_tTblInf.stFieldDisp = String.Join(",", stFieldDisp)

        Dim stFieldentity() As String
        stFieldentity = m_tTblInf.stFieldEntity.Split(",")
        m_tTblInf.stFieldEntity = stFieldentity(Idx)
        stFieldentity(Idx) = stFieldentity(Idx - 1)
        stFieldentity(Idx - 1) = m_tTblInf.stFieldEntity
        m_tTblInf.stFieldEntity = String.Join(",", stFieldentity)

        Dim stFieldType() As String
        ' Types and widths are swapped the same way, so each field keeps its own type and width.
        stFieldType = m_tTblInf.stFieldType.Split(",")
        m_tTblInf.stFieldType = stFieldType(Idx)
        stFieldType(Idx) = stFieldType(Idx - 1)
        stFieldType(Idx - 1) = m_tTblInf.stFieldType
        m_tTblInf.stFieldType = String.Join(",", stFieldType)

        Dim stFieldWidth() As String
        stFieldWidth = m_tTblInf.stFieldWidth.Split(",")
        m_tTblInf.stFieldWidth = stFieldWidth(Idx)
        stFieldWidth(Idx) = stFieldWidth(Idx - 1)
        stFieldWidth(Idx - 1) = m_tTblInf.stFieldWidth
        m_tTblInf.stFieldWidth = String.Join(",", stFieldWidth)

        ' Stored at once; the grid takes the new column order at its next fetch.
        CDat.SetTableInfo(m_tTblInf)

    End Sub

    Private Sub BtnDown_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles BtnDown.Click
        ' Mirror of BtnUp_Click: the field is swapped with the one below it, and the last item
        ' stays where it is.
        Dim Idx As Integer
        If IsNothing(LstViwField.FocusedItem) = True Then
            Exit Sub
        End If
        Idx = LstViwField.FocusedItem.Index
        If Idx = LstViwField.Items.Count - 1 Then
            Exit Sub
        End If

        Dim OneLstVieItm As ListViewItem = LstViwField.FocusedItem
        LstViwField.Items.Remove(LstViwField.FocusedItem)
        LstViwField.Items.Insert(Idx + 1, OneLstVieItm)
        LstViwField.Items.Item(Idx + 1).Focused = True
        LstViwField.Items.Item(Idx + 1).Selected = True

        Dim stFieldDisp() As String
        stFieldDisp = m_tTblInf.stFieldDisp.Split(",")
        ' For example, "Name,Price,Qty" with Idx 0 becomes "Price,Name,Qty".
        m_tTblInf.stFieldDisp = stFieldDisp(Idx)
        stFieldDisp(Idx) = stFieldDisp(Idx + 1)
        stFieldDisp(Idx + 1) = m_tTblInf.stFieldDisp
        m_tTblInf.stFieldDisp = String.Join(",", stFieldDisp)

        Dim stFieldentity() As String
        stFieldentity = m_tTblInf.stFieldEntity.Split(",")
        m_tTblInf.stFieldEntity = stFieldentity(Idx)
        stFieldentity(Idx) = stFieldentity(Idx + 1)
        stFieldentity(Idx + 1) = m_tTblInf.stFieldEntity
        m_tTblInf.stFieldEntity = String.Join(",", stFieldentity)

        Dim stFieldType() As String
        stFieldType = m_tTblInf.stFieldType.Split(",")
        m_tTblInf.stFieldType = stFieldType(Idx)
        stFieldType(Idx) = stFieldType(Idx + 1)
        stFieldType(Idx + 1) = m_tTblInf.stFieldType
        m_tTblInf.stFieldType = String.Join(",", stFieldType)

        Dim stFieldWidth() As String
        stFieldWidth = m_tTblInf.stFieldWidth.Split(",")
        m_tTblInf.stFieldWidth = stFieldWidth(Idx)
        stFieldWidth(Idx) = stFieldWidth(Idx + 1)
        stFieldWidth(Idx + 1) = m_tTblInf.stFieldWidth
        m_tTblInf.stFieldWidth = String.Join(",", stFieldWidth)

        CDat.SetTableInfo(m_tTblInf)

    End Sub

    Private Sub CmbItm_SelectedValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles CmbItm.SelectedValueChanged
        If IsNothing(CmbItm.SelectedItem) = True Then
            Exit Sub
        End If
        ' An entry with empty Disp text resets the operator combo to its first entry and empties
        ' the value list. For any other entry, CDat fills CmbInp for that entry's index.
        If CType(CmbItm.SelectedItem, ClsBoxItem).Disp.Length = 0 Then
            CmbFnc.SelectedIndex = 0
            CmbInp.Items.Clear()
        Else
            CDat.SetFindInput(m_tTblInf.stTableDisp, CmbInp, CmbItm.SelectedIndex)
        End If
    End Sub

    Private Sub CmbInp_SelectedValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles CmbInp.SelectedValueChanged
        ' A value picked from the list is copied into TxtEdit, which lies over the combo's text
        ' area, and selected for editing.
        DGrid.Focus()
        TxtEdit.Text = CmbInp.Text
        TxtEdit.SelectAll()
        TxtEdit.Focus()
    End Sub

    Private Sub TxtEdit_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles TxtEdit.Validating
        Dim stFieldType() As String
        Dim fWrk As String

        ' CmbItm entry i stands for field i - 1, so entry 0 skips the type check; so does an empty
        ' box.
        If CmbItm.SelectedIndex < 1 Then
            Exit Sub
        End If

        If TxtEdit.Text.Length = 0 Then
            Exit Sub
        End If

        stFieldType = m_tTblInf.stFieldType.Split(",")
        ' A type entry that converts to True marks a numeric field. Its text goes through
        ' NarrowNumeric and must then pass IsNumeric. Cancelling keeps the focus in TxtEdit; on
        ' success the converted text replaces what was typed.
        If CBool(stFieldType(CmbItm.SelectedIndex - 1)) = True Then

            fWrk = NarrowNumeric(TxtEdit.Text)
            If IsNumeric(fWrk) = False Then
                e.Cancel = True
                MessageBox.Show("数値を入力してください。")
                TxtEdit.SelectAll()
                TxtEdit.Focus()
            Else
                TxtEdit.Text = fWrk
            End If

        End If
    End Sub

    Private Sub BtnWhere_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles BtnWhere.Click
        Dim stWhere, stWrkEdit As String

        ' With no column, the "All" operator or no value there is no condition, and every row is
        ' fetched.
        If CmbItm.Text.Length = 0 Or CmbFnc.Text = "All" Or TxtEdit.Text.Length = 0 Then
            stWhere = Nothing
        Else
            If CmbFnc.Text = "Like" Then
                ' For "Like" the value is wrapped in % on both sides, so abc becomes %abc%.
                stWrkEdit = "%" & TxtEdit.Text & "%"
            Else
                stWrkEdit = TxtEdit.Text
            End If

            ' The condition is the entry's Value, a space, the operator text, then the value as
            ' MakeSqlValue formats it for the column's type, again found at SelectedIndex - 1.
            stWhere = CType(CmbItm.SelectedItem, ClsBoxItem).Value & " " & _
                     CmbFnc.Text & CDat.MakeSqlValue(stWrkEdit, CBool(m_tTblInf.stFieldType.Split(",")(CmbItm.SelectedIndex - 1)))
        End If

        ' A simulated Enter in TxtWide writes any pending cell edit before the fetch replaces the
        ' rows.
        TxtWide_KeyPress(sender, New System.Windows.Forms.KeyPressEventArgs(ChrW(13)))
        SetGridColWidth()

        If CDat.GetModifieRecCount <> 0 Then
            If MessageBox.Show("変更ﾃﾞｰﾀを保存しますか?", "確認", MessageBoxButtons.YesNo, _
                            MessageBoxIcon.Question, MessageBoxDefaultButton.Button1) = DialogResult.Yes Then
                ProgBar.Parent = DGrid
                CDat.Update(ProgBar, m_DataView)
            End If
        End If

        ' CmbItm keeps its entries, because DataFetch refills it only when it is empty.
        DataFetch(stWhere)
    End Sub

    Private Sub DGrid_CurrentCellChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles DGrid.CurrentCellChanged
        ' CurrentCellChanged also fires when the code moves the cell itself. DataEntry and
        ' DoCellChenge disable the grid around those moves, and this check keeps them from
        ' re-entering DataEntry. After a user move, DataEntry writes the old cell and loads the
        ' new one.
        If DGrid.Enabled = False Then
            Exit Sub
        End If

        DataEntry()
    End Sub

    Private Sub DGrid_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles DGrid.MouseDown

        ' Only a left press on a column header arms the sort done in DGrid_MouseUp.
        If e.Button = MouseButtons.Left Then
            DGrid = CType(sender, DataGrid)
            Dim htInfo As DataGrid.HitTestInfo = DGrid.HitTest(e.X, e.Y)
            If htInfo.Type = DataGrid.HitTestType.ColumnHeader Then
                m_BtnPress = True
            End If
        End If

    End Sub

    Private Sub DGrid_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles DGrid.MouseUp
        Dim i As Integer
        Dim stSortKey As String
        Dim dHit As DataGrid.HitTestInfo
        ' An empty view has no current row to keep, so no sort is done.
        If m_DataView.Count = 0 Then
            Exit Sub
        End If

        If e.Button = MouseButtons.Left And m_BtnPress = True Then
            ' Cleared at a left release whatever was hit, so a later release on a header alone
            ' does not sort.
            m_BtnPress = False
            Dim SenderGrid As DataGrid = CType(sender, DataGrid)
            dHit = SenderGrid.HitTest(e.X, e.Y)
            If dHit.Type = DataGrid.HitTestType.ColumnHeader Then
                Dim CurCell As DataGridCell = DGrid.CurrentCell
                ' The current row is taken before sorting and found again afterwards. A new row
                ' has no ID yet, so the row itself is kept, not its ID.
                Dim CurRow As DataRow = m_DataView(CurCell.RowNumber).Row
                Dim dt As System.Data.DataTable = CType(DGrid.DataSource, DataTable)
                ' dHit.Column also indexes the table's columns, since DataFetch builds one column
                ' style per table column in the same order.
                stSortKey = dt.Columns(dHit.Column).ColumnName
                ' ClearInput stops the pending TxtWide text from being written into whichever row
                ' ends up at the old row number.
                ClearInput()

                ' Clicking the same header toggles the order. The first click sets "X", the next
                ' sets "X DESC", and a third finds "X DESC" unequal to "X" and sorts ascending
                ' again. A different header starts ascending.
                If m_DataView.Sort = stSortKey Then
                    m_DataView.Sort = stSortKey & " DESC"
                Else
                    m_DataView.Sort = stSortKey
                End If
                ' Mono's grid does not draw its rows again when the view is sorted.
                DGrid.Invalidate()

                'ｶﾚﾝﾄｾﾙ置き換え
                For i = 0 To CType(DGrid.DataSource, DataTable).Rows.Count - 1
                    ' Finds the kept row's new view index and puts the current cell there, in the
                    ' same column.
                    If m_DataView(i).Row Is CurRow Then
                        Me.DGrid.CurrentCell = New DataGridCell(i, CurCell.ColumnNumber)
                        Exit For
                    End If
                Next
            End If
            ' After a column is resized, column 0 (ID) is set back to width -1, the width
            ' DataFetch gives it.
            If dHit.Type = DataGrid.HitTestType.ColumnResize Then
                For i = 0 To 0
                    DGrid.TableStyles.Item(m_tTblInf.stTableDisp).GridColumnStyles(i).Width = -1
                Next
            End If
        End If

    End Sub

    Private Sub TxtWide_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles TxtWide.KeyPress
        ' Enter writes TxtWide into its cell and refreshes the grid; Handled keeps the key out of
        ' the box.
        If CStr(e.KeyChar) = vbCr Then
            e.Handled = True
            DataEntry()
            DoCellChenge()
        End If
    End Sub

    Private Sub DGrid_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles DGrid.GotFocus
        ' The grid does not keep the focus: it passes it on to TxtWide with all text selected,
        ' where typing for the current cell happens. The timer stops because the grid is in use
        ' again.
        Timer.Enabled = False
        ' A click on Mono's append row starts a row there; it is kept as a new row, as 行作成 does.
        DGrid.BindingContext(DGrid.DataSource).EndCurrentEdit()
        TxtWide.SelectAll()
        TxtWide.Focus()
    End Sub

    Private Sub DGrid_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles DGrid.LostFocus
        Dim Ctl As DataGridCell
        If m_DataView.Count = 0 Then
            Exit Sub
        End If

        'ｶﾚﾝﾄｾﾙの位置と幅の保存
        PaintCurrentCell()
        Ctl = DGrid.CurrentCell
        m_CurCellRect = DGrid.GetCellBounds(Ctl.RowNumber, Ctl.ColumnNumber)
        Timer.Enabled = True
    End Sub

    Private Sub InputPanel_EnabledChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles InputPanel.EnabledChanged

        ' With the input panel shown the tabs take VisibleDesktop's height; otherwise they take
        ' the form's height. Only the page now shown is sized.
        If InputPanel.Enabled = True Then
            TabCtl.Height = InputPanel.VisibleDesktop.Height
        Else
            TabCtl.Height = Me.Height
        End If

        Select Case TabCtl.SelectedIndex
            Case 0
                LstViwTable.Size = TabTable.ClientSize
                ' Centres the progress bar on the list. For example, a 240 by 200 list and a 100
                ' by 10 bar place it at (70, 95).
                ProgBar.Location = New Point(LstViwTable.Width / 2 - ProgBar.Width / 2, LstViwTable.Height / 2 - ProgBar.Height / 2)
            Case 1
                ' The field list leaves room on the right for BtnUp and BtnDown, each half the
                ' page height, one above the other.
                LstViwField.Size = New System.Drawing.Size(TabField.ClientSize.Width - BtnUp.Width, TabField.ClientSize.Height)
                BtnUp.Location = New Point(TabField.Width - BtnUp.Width, 0)
                BtnUp.Size = New System.Drawing.Size(BtnUp.Width, TabField.Height / 2)
                BtnDown.Location = New Point(TabField.Width - BtnDown.Width, BtnUp.Height)
                BtnDown.Size = BtnUp.Size
            Case 2
                ' The grid gets the height left after the search row, the splitter panel and
                ' TxtWide, and the panel and TxtWide stack right below it. For example, page 260,
                ' combo 22, panel 8 and TxtWide 35 give the grid 195.
                DGrid.Size = New System.Drawing.Size(TabData.Width, TabData.Height - (CmbItm.Height + PnlSize.Height + TxtWide.Height))
                PnlSize.Location = New Point(0, DGrid.Top + DGrid.Height)
                TxtWide.Location = New Point(0, DGrid.Top + DGrid.Height + PnlSize.Height)
        End Select
    End Sub


    Private Sub ToolBar_ButtonClick(ByVal sender As Object, ByVal e As System.Windows.Forms.ToolBarButtonClickEventArgs) Handles ToolBar.ButtonClick
        Dim fData As String
        Dim iPos As Integer

        ' iPos is the caret of whichever text box has the focus, read before any change; it stays
        ' 0 when the grid has the focus.
        If TxtWide.Focused = True Then
            iPos = TxtWide.SelectionStart
        ElseIf TxtEdit.Focused = True Then
            iPos = TxtEdit.SelectionStart
        End If

        ' Dispatches on the button's ImageIndex, not its position on the toolbar.
        Select Case e.Button.ImageIndex
            Case 0  '切り取り
                If TxtWide.Focused = True Then
                    If TxtWide.SelectionLength <> 0 Then
                        m_stClipboard = TxtWide.SelectedText
                        TxtWide.Text = TxtWide.Text.Remove(iPos, TxtWide.SelectionLength)
                        TxtWide.SelectionStart = iPos
                    End If
                ElseIf DGrid.Focused = True Then
                    Dim CtlCell As DataGridCell = DGrid.CurrentCell
                    ' Grid cells change only when the view has rows and the column is not 0 (ID).
                    If m_DataView.Count And CtlCell.ColumnNumber >= 1 Then
                        m_stClipboard = DGrid(CtlCell.RowNumber, CtlCell.ColumnNumber) & ""
                        ' TxtWide is set to match the cell, so DataEntry sees no difference and
                        ' does not write the old text back.
                        DGrid(CtlCell.RowNumber, CtlCell.ColumnNumber) = Nothing
                        TxtWide.Text = Nothing
                    End If
                ElseIf TxtEdit.Focused = True Then
                    If TxtEdit.SelectionLength <> 0 Then
                        m_stClipboard = TxtEdit.SelectedText
                        TxtEdit.Text = TxtEdit.Text.Remove(iPos, TxtEdit.SelectionLength)
                        TxtEdit.SelectionStart = iPos
                    End If
                End If
            Case 1  '複写
                If TxtWide.Focused = True Then
                    m_stClipboard = TxtWide.SelectedText
                ElseIf DGrid.Focused = True Then
                    Dim CtlCell As DataGridCell = DGrid.CurrentCell
                    If m_DataView.Count And CtlCell.ColumnNumber >= 1 Then
                        m_stClipboard = DGrid(CtlCell.RowNumber, CtlCell.ColumnNumber) & ""
                    End If
                ElseIf TxtEdit.Focused = True Then
                    m_stClipboard = TxtEdit.SelectedText
                End If

            Case 2  '貼付
                ' Paste needs a non-empty clipboard. A selection in a text box is replaced,
                ' otherwise the text goes in at the caret, and the caret then sits after the
                ' pasted text.
                If IsNothing(m_stClipboard) = False AndAlso m_stClipboard.Length <> 0 Then
                    If TxtWide.Focused = True Then
                        If TxtWide.SelectionLength <> 0 Then
                            TxtWide.Text = TxtWide.Text.Remove(iPos, TxtWide.SelectionLength).Insert(iPos, m_stClipboard)
                        Else
                            TxtWide.Text = TxtWide.Text.Insert(iPos, m_stClipboard)
                        End If
                        TxtWide.SelectionStart = iPos + m_stClipboard.Length
                        TxtWide.SelectionLength = 0
                    ElseIf DGrid.Focused = True Then
                        Dim CtlCell As DataGridCell = DGrid.CurrentCell
                        ' The cell and TxtWide both get the text, for the same reason as in cut.
                        DGrid(CtlCell.RowNumber, CtlCell.ColumnNumber) = m_stClipboard
                        TxtWide.Text = m_stClipboard
                    ElseIf TxtEdit.Focused = True Then
                        If TxtEdit.SelectionLength <> 0 Then
                            TxtEdit.Text = TxtEdit.Text.Remove(iPos, TxtEdit.SelectionLength).Insert(iPos, m_stClipboard)
                        Else
                            TxtEdit.Text = TxtEdit.Text.Insert(iPos, m_stClipboard)
                        End If
                        TxtEdit.SelectionStart = iPos + m_stClipboard.Length
                        TxtEdit.SelectionLength = 0
                    End If
                End If

            Case 3  '今日
                ' Today's date in the yyyy/MM/dd pattern, inserted at the caret or written into
                ' the current cell.
                fData = Format(DateTime.Now, "yyyy/MM/dd")
                If TxtWide.Focused = True Then
                    TxtWide.Text = TxtWide.Text.Insert(iPos, fData)
                    TxtWide.SelectionStart = iPos + fData.Length
                ElseIf DGrid.Focused = True Then
                    Dim CtlCell As DataGridCell = DGrid.CurrentCell
                    If m_DataView.Count And CtlCell.ColumnNumber >= 1 Then
                        DGrid(CtlCell.RowNumber, CtlCell.ColumnNumber) = fData
                        TxtWide.Text = fData
                    End If
                ElseIf TxtEdit.Focused = True Then
                    TxtEdit.Text = TxtEdit.Text.Insert(iPos, fData)
                    TxtEdit.SelectionStart = iPos + fData.Length
                End If

            Case 4  'ヘルプ
                Dim pFrmHelp As FrmHelp
                pFrmHelp = New FrmHelp()
                pFrmHelp.ShowDialog()
                pFrmHelp.Dispose()

                ' After the help dialog, the table tab's create and import limits and button 5's
                ' visibility are applied again from g_bLicenseKey.
                If TabCtl.SelectedIndex = 0 Then
                    LimitControl(g_bLicenseKey)
                End If

                'ﾆﾒﾆｳﾑコードが取れない場合、ボタンを消す
                ToolBar.Buttons(5).Visible = g_bLicenseKey

            Case 6  '削除
                ' Delete removes the selection in a text box, or empties the current cell and
                ' TxtWide.
                If TxtWide.Focused = True Then
                    If TxtWide.SelectionLength <> 0 Then
                        TxtWide.Text = TxtWide.Text.Remove(iPos, TxtWide.SelectionLength)
                        TxtWide.SelectionStart = iPos
                    End If
                ElseIf DGrid.Focused = True Then
                    Dim CtlCell As DataGridCell = DGrid.CurrentCell
                    If m_DataView.Count And CtlCell.ColumnNumber >= 1 Then
                        DGrid(CtlCell.RowNumber, CtlCell.ColumnNumber) = Nothing
                        TxtWide.Text = Nothing
                    End If
                ElseIf TxtEdit.Focused = True Then
                    If TxtEdit.SelectionLength <> 0 Then
                        TxtEdit.Text = TxtEdit.Text.Remove(iPos, TxtEdit.SelectionLength)
                        TxtEdit.SelectionStart = iPos
                    End If
                End If

            Case 7  '設定
                Dim pFrmSetting As FrmSetting
                pFrmSetting = New FrmSetting()
                pFrmSetting.ShowDialog()
                pFrmSetting.Dispose()

        End Select
    End Sub

    Private Sub Timer_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles Timer.Tick
        ' Runs only while the grid lacks focus. If the current cell's bounds differ from those
        ' saved in DGrid_LostFocus, for example after scrolling, the grid takes the focus, passes
        ' it on to TxtWide and stops the timer.
        Dim rect As Rectangle

        If m_DataView.Count = 0 Then
            Exit Sub
        End If

        rect = DGrid.GetCellBounds(DGrid.CurrentCell.RowNumber, DGrid.CurrentCell.ColumnNumber)
        If rect.Equals(m_CurCellRect) = False Then
            DGrid.Focus()
        End If

    End Sub

    Private Sub DGrid_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles DGrid.Paint
        ' The frame PaintCurrentCell draws is lost whenever the grid repaints, so it is drawn
        ' again after each paint.
        PaintCurrentCell()
    End Sub
#End Region

#Region " 下請け "
    Private Sub CreateTableListView()
        ' Rebuilds the table list as large icons from CDat.GetTableNames and applies the license
        ' limits again.
        Dim Strings() As String
        Dim i As Integer
        Dim OnLstVie As ListViewItem

        LstViwTable.Clear()
        ' Clearing the list drops its selection; Mono raises no SelectedIndexChanged for that.
        LstViwTable_SelectedIndexChanged(Me, EventArgs.Empty)
        LstViwTable.View = View.LargeIcon

        Strings = CDat.GetTableNames

        ' Called before the empty check, so the limits are set even when there are no tables.
        Me.LimitControl(g_bLicenseKey)

        ' Nothing from CDat leaves the list empty.
        If IsNothing(Strings) = True Then
            Exit Sub
        End If

        For i = 0 To Strings.GetUpperBound(0)
            OnLstVie = New ListViewItem
            OnLstVie.Text = Strings(i)
            OnLstVie.ImageIndex = 0
            LstViwTable.Items.Add(OnLstVie)
            OnLstVie = Nothing
        Next

    End Sub

    Private Sub CreateFieldListView()
        ' Rebuilds the field list in details view from m_tTblInf, with one row per display name
        ' and its type text.
        Dim stStrings(), stType() As String
        Dim i As Integer
        Dim OnLstVie As ListViewItem

        stStrings = m_tTblInf.stFieldDisp.Split(",")
        stType = m_tTblInf.stFieldType.Split(",")
        ' Clear removes the columns as well as the items, so they are added again below.
        LstViwField.Clear()
        LstViwField.View = View.Details

        For i = 0 To stStrings.GetUpperBound(0)
            OnLstVie = New ListViewItem
            OnLstVie.Text = stStrings(i)
            OnLstVie.ImageIndex = 5

            ' The stored type is text, compared with the string form of STRING_TYPE; anything else
            ' is listed as "数値".
            Select Case stType(i)
                Case CStr(ClsData.FIELDTYPE.STRING_TYPE)
                    OnLstVie.SubItems.Add("文字")
                Case Else
                    OnLstVie.SubItems.Add("数値")
            End Select

            LstViwField.Items.Add(OnLstVie)
            OnLstVie = Nothing
        Next
        LstViwField.Columns.Add("ﾌｨｰﾙﾄﾞ名", CInt((LstViwField.Width / 3) * 2), HorizontalAlignment.Left)
        LstViwField.Columns.Add("ﾌｨｰﾙﾄﾞ型", CInt((LstViwField.Width / 3) * 2), HorizontalAlignment.Left)

    End Sub

    Private Sub CreateDataGrid(Optional ByVal stWhere As String = Nothing)
        ' With no table focused there is nothing to show.
        If IsNothing(m_stSelectTable) = True Then
            Exit Sub
        End If

        ' Search bar layout: for example, a 240-wide page and a 30-wide BtnWhere give CmbItm 80,
        ' CmbFnc at 80 with width 50, CmbInp at 130 with width 80, and BtnWhere at 210.
        CmbItm.Width = CInt(TabData.Width / 3)
        CmbFnc.Location = New Point(CmbItm.Width, 0)
        CmbFnc.Width = 50
        CmbInp.Location = New Point(CmbItm.Width + CmbFnc.Width, 0)
        CmbInp.Width = TabData.Width - (CmbInp.Left + BtnWhere.Width)
        BtnWhere.Location = New Point(TabData.Width - BtnWhere.Width, 0)

        ' TxtEdit covers CmbInp's text area but stops 13 pixels short so the drop-down arrow still
        ' shows. LblMask, 2 pixels wide, sits across TxtEdit's right edge.
        TxtEdit.Size = New System.Drawing.Size(CmbInp.Size.Width - 13, CmbInp.Size.Height)
        TxtEdit.Location = CmbInp.Location
        TxtEdit.Visible = True
        TxtEdit.BringToFront()
        Dim iPos As Integer = TxtEdit.Left + TxtEdit.Width
        LblMask.Location = New Point(iPos - 1, TxtEdit.Top + 1)
        LblMask.Size = New System.Drawing.Size(2, TxtEdit.Height - 2)
        LblMask.BringToFront()

        TxtWide.Text = Nothing
        TxtWide.Size = New System.Drawing.Size(TabData.Width, 35)
        ' CmbItm is emptied so DataFetch refills it with this table's columns.
        CmbItm.Items.Clear()

        CmbInp.Items.Clear()

        TxtEdit.Text = ""

        DataFetch()

    End Sub

    Private Sub DataFetch(Optional ByVal stWhere As String = Nothing)
        ' Queries the selected table and binds the result to the grid with one text column style
        ' per column. ID always comes first, then the entity columns in stored order. For example,
        ' entities F1,F2 on table T with condition c give "SELECT ID,F1,F2 FROM T WHERE c ORDER BY
        ' ID".
        Dim i As Integer
        Dim stDispField() As String
        Dim stEntityField() As String
        Dim stSql As String
        Dim dt As System.Data.DataTable
        Dim Tbs As DataGridTableStyle
        Dim myCol() As DataGridTextBoxColumn
        Dim stWideField() As String

        Cursor.Current = Cursors.WaitCursor
        ' Resets m_CurCell so no pending text is written into the new rows.
        ClearInput()

        ' "ID," is put in front of the display names and "-1," in front of the widths, so index i
        ' of each lines up with table column i, and ID gets width -1.
        stDispField = ("ID," & m_tTblInf.stFieldDisp).Split(",")
        stEntityField = m_tTblInf.stFieldEntity.Split(",")
        stSql = "SELECT ID"
        For i = 0 To stEntityField.GetUpperBound(0)
            stSql = stSql & "," & stEntityField(i)
        Next

        stSql = stSql & " FROM " & m_tTblInf.stTableEntity

        'Where句の追加
        If IsNothing(stWhere) = False Then
            stSql = stSql & " WHERE " & stWhere
        End If

        'ソートの追加
        stSql = stSql + " ORDER BY ID"

        ' Hidden while the data source and styles are replaced, and shown again once they are in
        ' place.
        DGrid.Visible = False
        ' GetDataTable refills the same table each time; Mono's grid keeps the scroll position and
        ' rows of a source that it already shows, so it lets the table go first.
        DGrid.DataSource = Nothing

        ' GetDataTable gets stTableDisp as the table name. SetGridColWidth later looks up the
        ' style by the bound table's name.
        dt = CDat.GetDataTable(m_tTblInf.stTableDisp, stSql)
        DGrid.TableStyles.Clear()
        Tbs = New DataGridTableStyle
        Tbs.MappingName = dt.TableName
        ReDim myCol(dt.Columns.Count - 1)
        stWideField = ("-1," & m_tTblInf.stFieldWidth).Split(",")

        For i = 0 To dt.Columns.Count - 1
            myCol(i) = New DataGridTextBoxColumn
            myCol(i).MappingName = dt.Columns(i).ColumnName
            myCol(i).HeaderText = stDispField(i)
            myCol(i).NullText = Nothing
            ' CInt on the stored width, so each entry in the width list must convert to a whole
            ' number.
            myCol(i).Width = CInt(stWideField(i))
            ' Typing goes through TxtWide, as on the device: Mono's grid would edit in the cell.
            myCol(i).TextBox.Enabled = False
            Tbs.GridColumnStyles.Add(myCol(i))
        Next
        DGrid.TableStyles.Add(Tbs)

        '検索項目のセットをする
        If CmbItm.Items.Count = 0 Then
            ' Search items come from the column styles only on the first fetch for a table, so
            ' later fetches keep the user's choice.
            CDat.SetFindItem(myCol, CmbItm)
        End If

        ' m_DataView is set before binding, so handlers that run during binding already see the
        ' new view.
        m_DataView = dt.DefaultView
        DGrid.DataSource = dt
        ' Given back a table of the same name, Mono's grid goes on drawing the style that it drew
        ' before; it takes up the new one only when that is added while it holds the table. The
        ' style added above is still needed: bound to a table with no style, the grid makes columns.
        DGrid.TableStyles.Clear()
        DGrid.TableStyles.Add(Tbs)
        ' Nor does the grid show those boxes: one left on it covers another row's cell once the view
        ' changes.
        For i = 0 To dt.Columns.Count - 1
            DGrid.Controls.Remove(myCol(i).TextBox)
        Next

        DGrid.Visible = True
        Cursor.Current = Cursors.Default
    End Sub

    Private Sub PaintCurrentCell()
        ' Draws a two-pixel dark gray frame around the current cell straight onto the grid.
        ' Nothing is drawn for column 0 (ID) or for an empty view.
        If DGrid.CurrentCell.ColumnNumber < 1 Then
            Exit Sub
        End If

        If CType(DGrid.DataSource, DataTable).DefaultView.Count = 0 Then
            Exit Sub
        End If

        Dim Ctl As DataGridCell = DGrid.CurrentCell
        Dim rect As Rectangle = DGrid.GetCellBounds(DGrid.CurrentCell.RowNumber, Ctl.ColumnNumber)
        Dim graphic As Graphics = DGrid.CreateGraphics()
        Dim grayPen As Pen = New Pen(Color.DarkGray)
        graphic.DrawRectangle(grayPen, rect)
        graphic.DrawRectangle(grayPen, rect.X + 1, rect.Y + 1, rect.Width - 2, rect.Height - 2)
        grayPen.Dispose()
        graphic.Dispose()
    End Sub

    Private Sub ClearInput()
        ' Pointing m_CurCell at column 0 makes the next DataEntry write nothing back.
        m_CurCell = New DataGridCell(0, 0)
        TxtWide.Text = ""

    End Sub

    Private Function DataCheck(ByVal iColPos As Integer, ByRef stValue As String) As Boolean
        Dim stFieldType() As String

        ' Returns False when the column is numeric and the value is still not numeric after
        ' NarrowNumeric. Column numbers count ID as 0, so the type sits at iColPos - 1, and the
        ' converted value goes back through stValue.
        stFieldType = m_tTblInf.stFieldType.Split(",")
        If CBool(stFieldType(iColPos - 1)) = True Then
            stValue = NarrowNumeric(stValue)
            If IsNumeric(stValue) = False Then
                Return False
            End If
        End If
        Return True
    End Function

    Private Sub DoCellChenge()
        Dim bVisible As Boolean

        ' Moves the current cell to (0,0) and back while the grid is hidden and disabled, so the
        ' grid sets the cell afresh without DGrid_CurrentCellChanged running DataEntry. m_CurCell
        ' is set to that cell first, so TxtWide still targets it.
        bVisible = DGrid.Visible
        DGrid.Visible = False
        DGrid.Enabled = False
        m_CurCell = DGrid.CurrentCell
        Dim Cell As DataGridCell = DGrid.CurrentCell
        DGrid.CurrentCell = New DataGridCell(0, 0)
        DGrid.CurrentCell = Cell
        DGrid.Enabled = True
        DGrid.Visible = bVisible

    End Sub

    Private Function DataEntry() As Boolean
        ' Writes TxtWide into m_CurCell when the texts differ, then loads TxtWide from the current
        ' cell and makes that cell the new m_CurCell. Returns True for an empty view or after a
        ' write, and False after a rejected numeric value.
        If m_DataView.Count = 0 Then
            Return True
        End If

        Dim Ctl As DataGridCell = DGrid.CurrentCell

        If m_CurCell.ColumnNumber >= 1 Then
            Dim stDGrid As String = DGrid(m_CurCell.RowNumber, m_CurCell.ColumnNumber) & ""
            ' Compared as text; a null cell reads as empty, so an empty TxtWide on a null cell
            ' writes nothing.
            If stDGrid <> TxtWide.Text Then
                ' TxtWide.Text is passed ByRef, so Visual Basic copies the converted value back
                ' into the box, and that converted text is what goes into the cell.
                If DataCheck(m_CurCell.ColumnNumber, TxtWide.Text) = True Then
                    ' Disabled while the cell is written and the current cell restored, so
                    ' DGrid_CurrentCellChanged does not call DataEntry again.
                    DGrid.Enabled = False
                    DGrid(m_CurCell.RowNumber, m_CurCell.ColumnNumber) = TxtWide.Text
                    ' Mono's grid leaves the row in edit after the write; ending it makes the change count.
                    m_DataView(m_CurCell.RowNumber).EndEdit()
                    DGrid.CurrentCell = Ctl
                    DGrid.Enabled = True
                Else
                    ' On a bad number the grid is shown for the message and the current cell goes
                    ' back to the edited cell, with focus in TxtWide. For example, "abc" in a
                    ' numeric column keeps the user on that cell.
                    DGrid.Enabled = False
                    Dim bVi As Boolean
                    bVi = DGrid.Visible
                    DGrid.Visible = True
                    MessageBox.Show("数値を入力してください。")
                    DGrid.CurrentCell = m_CurCell
                    DGrid.Visible = bVi
                    DGrid.Enabled = True
                    TxtWide.Focus()
                    Return False
                End If
            End If
        End If

        ' ID column text is never loaded into TxtWide, so that column cannot be edited from here.
        If Ctl.ColumnNumber >= 1 Then
            TxtWide.Text = DGrid(Ctl.RowNumber, Ctl.ColumnNumber) & ""
        Else
            TxtWide.Text = ""
        End If

        m_CurCell = Ctl
        Return True
    End Function

    Private Property ToolBtnEnabled() As Boolean
        Get
            ' Reading returns button 0's visibility; setting shows or hides every button except
            ' the last two.
            Return ToolBar.Buttons(0).Visible
        End Get
        Set(ByVal Value As Boolean)
            ' For n buttons the loop covers 0 to n - 3.
            For i As Integer = 0 To ToolBar.Buttons.Count - 3
                ToolBar.Buttons(i).Visible = Value
            Next
        End Set
    End Property

    'ライセンスキーが無い場合　2つ限定にする
    Private Sub LimitControl(ByVal bLicenseKey As Boolean)
        Dim bEnabled As Boolean

        ' Table creation, import and export stay enabled with a license key, or while CDat reports
        ' no tables. Items are reached by position, so this fits only the table tab's menu layout.
        If bLicenseKey = True Then
            bEnabled = True
        ElseIf IsNothing(CDat.GetTableNames) = True Then
            bEnabled = True
        Else
            bEnabled = False
        End If

        MnuCommand.MenuItems.Item(0).Enabled = bEnabled
        MnuCommand.MenuItems.Item(2).MenuItems.Item(0).Enabled = bEnabled
        MnuCommand.MenuItems.Item(2).MenuItems.Item(1).Enabled = bEnabled

    End Sub

    Private Sub PnlSize_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles PnlSize.MouseMove
        ' Dragging the splitter panel: it follows the mouse vertically, TxtWide fills the page
        ' below it, and the grid takes the height left above.
        Dim ps As Point = Control.MousePosition

        PnlSize.Location = Me.PointToClient(New Point(0, ps.Y - PnlSize.Height / 2))
        TxtWide.Location = New Point(0, PnlSize.Top + PnlSize.Height)
        TxtWide.Size = New Size(Me.TabData.Width, TabData.Height - (PnlSize.Top + PnlSize.Height))
        DGrid.Size = New Size(Me.TabData.Width, TabData.Height - (CmbItm.Height + PnlSize.Height + TxtWide.Height))

    End Sub

    Private Sub SetGridColWidth()
        Dim dt As System.Data.DataTable
        Dim GridColStyle As GridColumnStylesCollection
        Dim i As Integer
        Dim stWrk As String

        ' Stores the bound grid's column widths as the table's width list, both through CDat and
        ' in m_tTblInf. It returns at once when nothing is bound.
        dt = CType(DGrid.DataSource, DataTable)
        If IsNothing(dt) = True Then
            Exit Sub
        End If

        GridColStyle = DGrid.TableStyles(dt.TableName).GridColumnStyles
        ' Column 0 (ID) is skipped. For example, widths -1, 60 and 90 give ",60,90", stored as
        ' "60,90".
        For i = 1 To GridColStyle.Count - 1
            stWrk = stWrk & "," & CStr(GridColStyle(i).Width)
        Next

        Dim Tbl As ClsData.TTableInfo
        ' Looked up by the bound table's name, the name DataFetch passes to GetDataTable.
        Tbl = CDat.GetTableInfo(dt.TableName)
        Tbl.stFieldWidth = stWrk.Substring(1)
        CDat.SetTableInfo(Tbl)
        ' The grid is built from m_tTblInf, so it takes the stored widths too.
        m_tTblInf.stFieldWidth = Tbl.stFieldWidth

    End Sub

    Private Function GetPasswdValue() As String

        ' Reads the stored password from the registry key named by CRegistry's constants and shows
        ' a message on each failing step. FrmMain_Load treats a Nothing result as no password set.
        Dim cplReg As CRegistry = New CRegistry
        Dim phkResult As Integer
        Dim iRet As Integer
        Dim dwType As Integer
        Dim stWrkKey As String

        iRet = cplReg.RegCreateKeyEx(CRegistry.HKEY.HKEY_CLASSES_ROOT, _
                                    CRegistry.cApp_GUID, _
                                    Nothing, _
                                    0, _
                                    CRegistry.ACCESS.KEY_ALL_ACCESS, _
                                    0, _
                                    phkResult)

        If iRet <> 0 Then
            MessageBox.Show("ﾚｼﾞｽﾄﾘｵｰﾌﾟﾝｴﾗｰ", "ｴﾗｰ", MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1)
            cplReg = Nothing
            Return False
        End If

        dwType = CRegistry.REGTYPE.REG_SZ
        iRet = cplReg.RegQueryValueEx(CRegistry.cPas_GUID, dwType, stWrkKey)
        If iRet <> 0 Then
            MessageBox.Show("ﾚｼﾞｽﾄﾘ取得ｴﾗｰ", "ｴﾗｰ", MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1)
            cplReg = Nothing
            Return False
        End If

        iRet = cplReg.RegCloseKey()
        If iRet <> 0 Then
            MessageBox.Show("ﾚｼﾞｽﾄﾘｸﾛｰｽﾞｴﾗｰ", "ｴﾗｰ", MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1)
            cplReg = Nothing
            Return False
        End If
        GetPasswdValue = stWrkKey

    End Function

    Private Function GetRegData() As Boolean
        ' Reads the startup settings from one registry key into globals: the license flag,
        ' g_iRecordNum and g_stDbPath. A failing open, read or close shows a message and returns
        ' False, which ends the program in New.
        Dim cplReg As CRegistry = New CRegistry
        Dim phkResult As Integer
        Dim iRet As Integer
        Dim dwType As Integer
        Dim stWrk As String

        dwType = 1  '文字列

        iRet = cplReg.RegCreateKeyEx(&H80000000, _
                                    "{139349C6-5CF7-4519-A0A7-1821AFB85F94}", _
                                    Nothing, _
                                    0, _
                                    131135, _
                                    0, _
                                    phkResult)

        If iRet <> 0 Then
            MessageBox.Show("ﾚｼﾞｽﾄﾘｵｰﾌﾟﾝｴﾗｰ", "ｴﾗｰ", MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1)
            cplReg = Nothing
            Return False
        End If

        stWrk = Nothing
        iRet = cplReg.RegQueryValueEx("{013AE5D2-6146-410e-901F-A3674E6CE2EE}", dwType, stWrk)
        If iRet <> 0 Then
            MessageBox.Show("ﾚｼﾞｽﾄﾘ取得ｴﾗｰ", "ｴﾗｰ", MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1)
            cplReg = Nothing
            Return False
        End If


        ' The license value is compared without regard to case.
        If StrComp(stWrk, "XXXX-XXXX-XXXX-XXXX-XXXX", CompareMethod.Text) <> 0 Then
            g_bLicenseKey = False
        Else
            g_bLicenseKey = True
        End If

        stWrk = Nothing
        iRet = cplReg.RegQueryValueEx("{84EF5878-3D8E-4bd6-9837-C7CCE7FA9C24}", dwType, stWrk)
        If iRet <> 0 Then
            MessageBox.Show("ﾚｼﾞｽﾄﾘ取得ｴﾗｰ", "ｴﾗｰ", MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1)
            cplReg = Nothing
            Return False
        End If

        ' A missing value gives 100; a present one must convert with CInt.
        If IsNothing(stWrk) = True Then
            g_iRecordNum = 100
        Else
            g_iRecordNum = CInt(stWrk)
        End If

        stWrk = Nothing
        iRet = cplReg.RegQueryValueEx("{EE71AB83-6559-4502-A4D5-7B959BF9C9F7}", dwType, stWrk)
        If iRet <> 0 Then
            MessageBox.Show("ﾚｼﾞｽﾄﾘ取得ｴﾗｰ", "ｴﾗｰ", MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1)
            cplReg = Nothing
            Return False
        End If

        ' Without a value the database sits in the application folder. A stored value is joined
        ' straight to the file name, so it must end with a path separator.
        If IsNothing(stWrk) = True Then
            g_stDbPath = ModFunction.AppPath & "\EzDB.sdf"
        Else
            g_stDbPath = stWrk & "EzDB.sdf"
        End If

        iRet = cplReg.RegCloseKey()

        If iRet <> 0 Then
            MessageBox.Show("ﾚｼﾞｽﾄﾘｸﾛｰｽﾞｴﾗｰ", "ｴﾗｰ", MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1)
            cplReg = Nothing
            Return False
        End If
        cplReg = Nothing
        Return True
    End Function

#End Region

End Class
