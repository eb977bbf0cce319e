Partial Public Class FrmMain
    Inherits System.Windows.Forms.Form

    'フォームがコンポーネントの一覧をクリーンアップするために dispose をオーバーライドします。
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        MyBase.Dispose(disposing)
    End Sub

    ' メモ: 以下のプロシージャは Windows フォーム デザイナで必要です。
    ' Windows フォーム デザイナを使用して変更できます。  
    ' コード エディタを使って変更しないでください。
    Friend WithEvents MainMenu As System.Windows.Forms.MainMenu
    Friend WithEvents MnuCommand As System.Windows.Forms.MenuItem
    Friend WithEvents TabCtl As System.Windows.Forms.TabControl
    Friend WithEvents TabTable As System.Windows.Forms.TabPage
    Friend WithEvents TabField As System.Windows.Forms.TabPage
    Friend WithEvents TabData As System.Windows.Forms.TabPage
    Friend WithEvents CmbFnc As System.Windows.Forms.ComboBox
    Friend WithEvents CmbItm As System.Windows.Forms.ComboBox
    Friend WithEvents Copy As System.Windows.Forms.ToolBarButton
    Friend WithEvents Paste As System.Windows.Forms.ToolBarButton
    Friend WithEvents Cut As System.Windows.Forms.ToolBarButton
    Friend WithEvents InputPanel As Microsoft.WindowsCE.Forms.InputPanel
    Friend WithEvents DGrid As System.Windows.Forms.DataGrid
    Friend WithEvents TxtWide As System.Windows.Forms.TextBox
    Friend WithEvents Today As System.Windows.Forms.ToolBarButton
    Friend WithEvents ToolBar As System.Windows.Forms.ToolBar
    Friend WithEvents TxtEdit As System.Windows.Forms.TextBox
    Friend WithEvents LstViwTable As System.Windows.Forms.ListView
    Friend WithEvents CmbInp As System.Windows.Forms.ComboBox
    Friend WithEvents SmallImgLst As System.Windows.Forms.ImageList
    Friend WithEvents BigImgLst As System.Windows.Forms.ImageList
    Friend WithEvents LstViwField As System.Windows.Forms.ListView
    Friend WithEvents CtxMenu As System.Windows.Forms.ContextMenu
    Friend WithEvents BtnWhere As System.Windows.Forms.Button
    Friend WithEvents LblMask As System.Windows.Forms.Label
    Friend WithEvents Timer As System.Windows.Forms.Timer
    Friend WithEvents Del As System.Windows.Forms.ToolBarButton
    Friend WithEvents SaveDlg As System.Windows.Forms.SaveFileDialog
    Friend WithEvents Help As System.Windows.Forms.ToolBarButton
    Friend WithEvents OpenDlg As System.Windows.Forms.OpenFileDialog
    Friend WithEvents BtnUp As System.Windows.Forms.Button
    Friend WithEvents BtnDown As System.Windows.Forms.Button
    Friend WithEvents PnlSize As System.Windows.Forms.Panel
    Friend WithEvents ProgBar As System.Windows.Forms.ProgressBar
    Friend WithEvents Setting As System.Windows.Forms.ToolBarButton
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(FrmMain))
        Me.MainMenu = New System.Windows.Forms.MainMenu
        Me.MnuCommand = New System.Windows.Forms.MenuItem
        Me.TabCtl = New System.Windows.Forms.TabControl
        Me.TabTable = New System.Windows.Forms.TabPage
        Me.ProgBar = New System.Windows.Forms.ProgressBar
        Me.LstViwTable = New System.Windows.Forms.ListView
        Me.CtxMenu = New System.Windows.Forms.ContextMenu
        Me.BigImgLst = New System.Windows.Forms.ImageList
        Me.SmallImgLst = New System.Windows.Forms.ImageList
        Me.TabField = New System.Windows.Forms.TabPage
        Me.BtnDown = New System.Windows.Forms.Button
        Me.BtnUp = New System.Windows.Forms.Button
        Me.LstViwField = New System.Windows.Forms.ListView
        Me.TabData = New System.Windows.Forms.TabPage
        Me.PnlSize = New System.Windows.Forms.Panel
        Me.LblMask = New System.Windows.Forms.Label
        Me.TxtEdit = New System.Windows.Forms.TextBox
        Me.BtnWhere = New System.Windows.Forms.Button
        Me.CmbInp = New System.Windows.Forms.ComboBox
        Me.CmbFnc = New System.Windows.Forms.ComboBox
        Me.CmbItm = New System.Windows.Forms.ComboBox
        Me.TxtWide = New System.Windows.Forms.TextBox
        Me.DGrid = New System.Windows.Forms.DataGrid
        Me.ToolBar = New System.Windows.Forms.ToolBar
        Me.Cut = New System.Windows.Forms.ToolBarButton
        Me.Copy = New System.Windows.Forms.ToolBarButton
        Me.Paste = New System.Windows.Forms.ToolBarButton
        Me.Del = New System.Windows.Forms.ToolBarButton
        Me.Today = New System.Windows.Forms.ToolBarButton
        Me.Setting = New System.Windows.Forms.ToolBarButton
        Me.Help = New System.Windows.Forms.ToolBarButton
        Me.InputPanel = New Microsoft.WindowsCE.Forms.InputPanel
        Me.OpenDlg = New System.Windows.Forms.OpenFileDialog
        Me.Timer = New System.Windows.Forms.Timer
        Me.SaveDlg = New System.Windows.Forms.SaveFileDialog
        '
        'MainMenu
        '
        Me.MainMenu.MenuItems.Add(Me.MnuCommand)
        '
        'MnuCommand
        '
        Me.MnuCommand.Text = "ｺﾏﾝﾄﾞ"
        '
        'TabCtl
        '
        Me.TabCtl.Controls.Add(Me.TabTable)
        Me.TabCtl.Controls.Add(Me.TabField)
        Me.TabCtl.Controls.Add(Me.TabData)
        Me.TabCtl.SelectedIndex = 0
        Me.TabCtl.Size = New System.Drawing.Size(240, 250)
        '
        'TabTable
        '
        Me.TabTable.Controls.Add(Me.ProgBar)
        Me.TabTable.Controls.Add(Me.LstViwTable)
        Me.TabTable.Location = New System.Drawing.Point(4, 4)
        Me.TabTable.Size = New System.Drawing.Size(232, 225)
        Me.TabTable.Text = "ﾃｰﾌﾞﾙ"
        '
        'ProgBar
        '
        Me.ProgBar.Location = New System.Drawing.Point(48, 72)
        Me.ProgBar.Size = New System.Drawing.Size(128, 8)
        Me.ProgBar.Visible = False
        '
        'LstViwTable
        '
        Me.LstViwTable.ContextMenu = Me.CtxMenu
        Me.LstViwTable.LargeImageList = Me.BigImgLst
        Me.LstViwTable.Location = New System.Drawing.Point(32, 32)
        Me.LstViwTable.Size = New System.Drawing.Size(160, 128)
        Me.LstViwTable.SmallImageList = Me.SmallImgLst
        '
        'BigImgLst
        '
        Me.BigImgLst.Images.Add(CType(resources.GetObject("resource"), System.Drawing.Image))
        Me.BigImgLst.ImageSize = New System.Drawing.Size(32, 32)
        '
        'SmallImgLst
        '
        Me.SmallImgLst.Images.Add(CType(resources.GetObject("resource1"), System.Drawing.Image))
        Me.SmallImgLst.Images.Add(CType(resources.GetObject("resource2"), System.Drawing.Image))
        Me.SmallImgLst.Images.Add(CType(resources.GetObject("resource3"), System.Drawing.Image))
        Me.SmallImgLst.Images.Add(CType(resources.GetObject("resource4"), System.Drawing.Image))
        Me.SmallImgLst.Images.Add(CType(resources.GetObject("resource5"), System.Drawing.Image))
        Me.SmallImgLst.Images.Add(CType(resources.GetObject("resource6"), System.Drawing.Image))
        Me.SmallImgLst.Images.Add(CType(resources.GetObject("resource7"), System.Drawing.Image))
        Me.SmallImgLst.Images.Add(CType(resources.GetObject("resource8"), System.Drawing.Image))
        Me.SmallImgLst.ImageSize = New System.Drawing.Size(16, 16)
        '
        'TabField
        '
        Me.TabField.Controls.Add(Me.BtnDown)
        Me.TabField.Controls.Add(Me.BtnUp)
        Me.TabField.Controls.Add(Me.LstViwField)
        Me.TabField.Location = New System.Drawing.Point(4, 4)
        Me.TabField.Size = New System.Drawing.Size(232, 225)
        Me.TabField.Text = "ﾌｨｰﾙﾄﾞ"
        '
        'BtnDown
        '
        Me.BtnDown.Font = New System.Drawing.Font("MS UI Gothic", 8.0!, System.Drawing.FontStyle.Regular)
        Me.BtnDown.Location = New System.Drawing.Point(200, 88)
        Me.BtnDown.Size = New System.Drawing.Size(17, 88)
        Me.BtnDown.Text = "▼"
        '
        'BtnUp
        '
        Me.BtnUp.Font = New System.Drawing.Font("MS UI Gothic", 8.0!, System.Drawing.FontStyle.Regular)
        Me.BtnUp.Location = New System.Drawing.Point(200, 8)
        Me.BtnUp.Size = New System.Drawing.Size(17, 88)
        Me.BtnUp.Text = "▲"
        '
        'LstViwField
        '
        Me.LstViwField.ContextMenu = Me.CtxMenu
        Me.LstViwField.Location = New System.Drawing.Point(32, 24)
        Me.LstViwField.Size = New System.Drawing.Size(160, 136)
        Me.LstViwField.SmallImageList = Me.SmallImgLst
        '
        'TabData
        '
        Me.TabData.Controls.Add(Me.PnlSize)
        Me.TabData.Controls.Add(Me.LblMask)
        Me.TabData.Controls.Add(Me.TxtEdit)
        Me.TabData.Controls.Add(Me.BtnWhere)
        Me.TabData.Controls.Add(Me.CmbInp)
        Me.TabData.Controls.Add(Me.CmbFnc)
        Me.TabData.Controls.Add(Me.CmbItm)
        Me.TabData.Controls.Add(Me.TxtWide)
        Me.TabData.Controls.Add(Me.DGrid)
        Me.TabData.Location = New System.Drawing.Point(4, 4)
        Me.TabData.Size = New System.Drawing.Size(232, 225)
        Me.TabData.Text = "ﾃﾞｰﾀ"
        '
        'PnlSize
        '
        Me.PnlSize.BackColor = System.Drawing.Color.Blue
        Me.PnlSize.Location = New System.Drawing.Point(-16, 88)
        Me.PnlSize.Size = New System.Drawing.Size(256, 4)
        '
        'LblMask
        '
        Me.LblMask.Location = New System.Drawing.Point(200, 32)
        Me.LblMask.Size = New System.Drawing.Size(24, 24)
        '
        'TxtEdit
        '
        Me.TxtEdit.BackColor = System.Drawing.SystemColors.Window
        Me.TxtEdit.ForeColor = System.Drawing.SystemColors.WindowText
        Me.TxtEdit.Location = New System.Drawing.Point(160, 32)
        Me.TxtEdit.Size = New System.Drawing.Size(56, 19)
        Me.TxtEdit.Text = ""
        Me.TxtEdit.Visible = False
        '
        'BtnWhere
        '
        Me.BtnWhere.Font = New System.Drawing.Font("MS UI Gothic", 7.0!, System.Drawing.FontStyle.Regular)
        Me.BtnWhere.Location = New System.Drawing.Point(192, 0)
        Me.BtnWhere.Size = New System.Drawing.Size(30, 20)
        Me.BtnWhere.Text = "OK"
        '
        'CmbInp
        '
        Me.CmbInp.Location = New System.Drawing.Point(128, 0)
        Me.CmbInp.Size = New System.Drawing.Size(64, 20)
        '
        'CmbFnc
        '
        Me.CmbFnc.Items.Add("All")
        Me.CmbFnc.Items.Add("Like")
        Me.CmbFnc.Items.Add("Not Like")
        Me.CmbFnc.Items.Add("=")
        Me.CmbFnc.Items.Add("<>")
        Me.CmbFnc.Items.Add(">")
        Me.CmbFnc.Items.Add("<")
        Me.CmbFnc.Items.Add(">=")
        Me.CmbFnc.Items.Add("<=")
        Me.CmbFnc.Location = New System.Drawing.Point(64, 0)
        Me.CmbFnc.Size = New System.Drawing.Size(64, 20)
        '
        'CmbItm
        '
        Me.CmbItm.Size = New System.Drawing.Size(64, 20)
        '
        'TxtWide
        '
        Me.TxtWide.Location = New System.Drawing.Point(24, 168)
        Me.TxtWide.Multiline = True
        Me.TxtWide.ScrollBars = System.Windows.Forms.ScrollBars.Both
        Me.TxtWide.Size = New System.Drawing.Size(176, 48)
        Me.TxtWide.Text = ""
        '
        'DGrid
        '
        Me.DGrid.Location = New System.Drawing.Point(24, 24)
        Me.DGrid.Size = New System.Drawing.Size(176, 144)
        Me.DGrid.AllowSorting = False
        Me.DGrid.Text = "DGrid"
        '
        'ToolBar
        '
        Me.ToolBar.Buttons.Add(Me.Cut)
        Me.ToolBar.Buttons.Add(Me.Copy)
        Me.ToolBar.Buttons.Add(Me.Paste)
        Me.ToolBar.Buttons.Add(Me.Del)
        Me.ToolBar.Buttons.Add(Me.Today)
        Me.ToolBar.Buttons.Add(Me.Setting)
        Me.ToolBar.Buttons.Add(Me.Help)
        Me.ToolBar.ImageList = Me.SmallImgLst
        '
        'Cut
        '
        Me.Cut.ImageIndex = 0
        Me.Cut.Visible = False
        '
        'Copy
        '
        Me.Copy.ImageIndex = 1
        Me.Copy.Visible = False
        '
        'Paste
        '
        Me.Paste.ImageIndex = 2
        Me.Paste.Visible = False
        '
        'Del
        '
        Me.Del.ImageIndex = 6
        Me.Del.Visible = False
        '
        'Today
        '
        Me.Today.ImageIndex = 3
        Me.Today.Visible = False
        '
        'Setting
        '
        Me.Setting.ImageIndex = 7
        '
        'Help
        '
        Me.Help.ImageIndex = 4
        '
        'FrmMain
        '
        Me.Controls.Add(Me.TabCtl)
        Me.Controls.Add(Me.ToolBar)
        Me.Menu = Me.MainMenu
        Me.Text = "EzDB - ﾒｲﾝ"

    End Sub

End Class
