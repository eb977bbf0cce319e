Imports System.Collections.Generic
Imports System.Data.SqlServerCe
Imports System.IO
Imports System.Reflection

''' <summary>
''' What every test shares: a fresh registry ($HOME) and no database beside the program, answers to
''' the dialogs that the program opens, and calls of its private handlers.
''' </summary>
Public MustInherit Class TestBase
    ''' <summary>The text of each dialog that was answered, message boxes by their message.</summary>
    Protected Messages As New List(Of String)
    Private m_Answers As New Queue(Of Action(Of Form))
    Private WithEvents m_Ticker As Timer

    <SetUp> Public Sub FreshState()
        Dim stHome As String = Path.Combine(Path.GetTempPath(), "ezdb-" & Guid.NewGuid.ToString("N"))
        Directory.CreateDirectory(stHome)
        Environment.SetEnvironmentVariable("HOME", stHome)
        File.Delete(Path.Combine(AppPath(), "EzDB.sdf"))
        Messages.Clear()
        m_Answers.Clear()
        m_Ticker = New Timer
        m_Ticker.Interval = 20
        m_Ticker.Start()
    End Sub

    <TearDown> Public Sub CleanUp()
        m_Ticker.Stop()
        Directory.Delete(Environment.GetEnvironmentVariable("HOME"), True)
        For Each Frm As Form In New List(Of Form)(Application.OpenForms.Cast(Of Form))
            If TypeOf Frm Is FrmMain Then CType(Frm, FrmMain).Timer.Enabled = False
            Frm.Hide()
        Next
    End Sub

    ''' <summary>
    ''' Answers the next dialog: its first text box (or file name box) gets stText, when given, and
    ''' OK presses its accept button.
    ''' </summary>
    Protected Sub Answer(ByVal Result As DialogResult, Optional ByVal stText As String = Nothing)
        m_Answers.Enqueue(Sub(Dlg As Form)
                              If stText IsNot Nothing Then FirstInput(Dlg).Text = stText
                              If Result = DialogResult.OK AndAlso Dlg.AcceptButton IsNot Nothing Then
                                  Dlg.AcceptButton.PerformClick()
                              Else
                                  Dlg.DialogResult = Result
                              End If
                          End Sub)
    End Sub

    Protected Sub Answer(ByVal Fill As Action(Of Form))
        m_Answers.Enqueue(Fill)
    End Sub

    ' A dialog with no answer queued is closed with OK, so a message never stops a test.
    Private Sub m_Ticker_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles m_Ticker.Tick
        For Each Dlg As Form In Application.OpenForms
            If Dlg.Modal AndAlso Dlg.Visible Then
                Dim Msg As FieldInfo = Dlg.GetType.GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance)
                Messages.Add(If(Msg Is Nothing, Dlg.Text, CStr(Msg.GetValue(Dlg))))
                If m_Answers.Count = 0 Then
                    Dlg.DialogResult = DialogResult.OK
                Else
                    m_Answers.Dequeue()(Dlg)
                End If
                Exit Sub
            End If
        Next
    End Sub

    Private Shared Function FirstInput(ByVal Parent As Control) As Control
        For Each Ctl As Control In Parent.Controls
            If TypeOf Ctl Is TextBox OrElse (TypeOf Ctl Is ComboBox AndAlso CType(Ctl, ComboBox).DropDownStyle = ComboBoxStyle.DropDown) Then Return Ctl
            Dim Inner As Control = FirstInput(Ctl)
            If Inner IsNot Nothing Then Return Inner
        Next
        Return Nothing
    End Function

    ''' <summary>Calls a private member of the program, a handler for instance.</summary>
    Protected Shared Function CallPrivate(ByVal Target As Object, ByVal stName As String, ByVal ParamArray Args() As Object) As Object
        Return Target.GetType.GetMethod(stName, BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(Target, Args)
    End Function

    Protected Shared Function StartMain() As FrmMain
        Dim Frm As New FrmMain
        Frm.Show()
        Application.DoEvents()
        Return Frm
    End Function

    ''' <summary>Clicks the item of a menu (or of one of its submenus) that has this text.</summary>
    Protected Shared Sub ClickMenu(ByVal Mnu As Menu, ByVal stText As String)
        FindMenu(Mnu, stText).PerformClick()
        Application.DoEvents()
    End Sub

    Protected Shared Function FindMenu(ByVal Mnu As Menu, ByVal stText As String) As MenuItem
        For Each Itm As MenuItem In Mnu.MenuItems
            If Itm.Text = stText Then Return Itm
            Dim Inner As MenuItem = FindMenu(Itm, stText)
            If Inner IsNot Nothing Then Return Inner
        Next
        Return Nothing
    End Function

    ''' <summary>Lists the tables again, selects Stock and opens a tab, as a user does.</summary>
    Protected Shared Sub OpenStock(ByVal Frm As FrmMain, ByVal iTab As Integer)
        CallPrivate(Frm, "CreateTableListView")
        SelectItem(Frm.LstViwTable, "Stock")
        Frm.TabCtl.SelectedIndex = iTab
        Application.DoEvents()
    End Sub

    Protected Shared Sub SelectItem(ByVal Lst As ListView, ByVal stText As String)
        For Each Itm As ListViewItem In Lst.Items
            If Itm.Text = stText Then
                Itm.Focused = True
                Itm.Selected = True
            End If
        Next
        Application.DoEvents()
    End Sub

    ''' <summary>The rows of a query on the program's database, each as its values joined by "|".</summary>
    Protected Shared Function Rows(ByVal stSql As String) As List(Of String)
        Dim Con As New SqlCeConnection(CDat.stCon)
        Dim Cmd As New SqlCeCommand
        Dim Result As New List(Of String)
        Con.Open()
        Cmd.Connection = Con
        Cmd.CommandText = stSql
        Dim Rdr As SqlCeDataReader = Cmd.ExecuteReader
        While Rdr.Read
            Dim stRow As String = ""
            For i As Integer = 0 To Rdr.FieldCount - 1
                stRow &= If(i = 0, "", "|") & Rdr(i).ToString
            Next
            Result.Add(stRow)
        End While
        Con.Close()
        Return Result
    End Function
End Class
