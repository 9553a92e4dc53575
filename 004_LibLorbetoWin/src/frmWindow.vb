Imports LibLorbetoControls.CustomControls
Imports LibLorbetoWin.Globals

''' <summary>
''' The base form of every overlay: a ListControl filling the window, placed where it was last
''' saved under its FormName.
''' </summary>
Public Class frmWindow
    Inherits Form

    Public WithEvents List1 As New ListControl
    Private mvarFormName As String

    Public Sub New(FormName As String)
        mvarFormName = FormName
        Text = FormName
        ClientSize = New Size(500, 200)
        List1.Dock = DockStyle.Fill
        List1.SetFont(cUIFont.UIFont)
        Controls.Add(List1)
    End Sub

    Public Sub New(FormName As String, BGColor As Color)
        Me.New(FormName)
        BackColor = BGColor
        List1.BackColor = BGColor
    End Sub

    Public Sub New(FormName As String, BGColor As Color, HeaderRow() As String)
        Me.New(FormName, BGColor)
        List1.SetHeader(HeaderRow)
    End Sub

    Public ReadOnly Property Header As clsRow
        Get
            Return List1.Header
        End Get
    End Property

    Public Property AllowMoving As Boolean
        Get
            Return List1.AllowMoving
        End Get
        Set(value As Boolean)
            List1.AllowMoving = value
        End Set
    End Property

    Public Property AllowUserSorting As Boolean
        Get
            Return List1.AllowUserSorting
        End Get
        Set(value As Boolean)
            List1.AllowUserSorting = value
        End Set
    End Property

    Public Property AllowMultiSelect As Boolean
        Get
            Return List1.AllowMultiSelect
        End Get
        Set(value As Boolean)
            List1.AllowMultiSelect = value
        End Set
    End Property

    Public Sub SetupSort(ColNum As Integer, Order As SortOrder)
        List1.SetupSort(ColNum, Order)
    End Sub

    Public Sub ClearRows()
        List1.ClearRows()
    End Sub

    Public Sub AddRow(Row As clsRow)
        List1.AddRow(Row)
    End Sub

    Public Sub DrawGrid()
        List1.DrawGrid()
        FitToRows()
    End Sub

    Public Sub SetListFont(NewFont As Font)
        List1.SetFont(NewFont)
    End Sub

    Public Sub HideBorder()
        FormBorderStyle = FormBorderStyle.None
        List1.HideBorder()
    End Sub

    Public Sub MakeTransparent()
        List1.MakeTransparent()
        BackColor = Color.Magenta
        TransparencyKey = Color.Magenta
    End Sub

    Public Sub MakeOnTop(OnTop As Boolean)
        TopMost = OnTop
    End Sub

    ''' <summary>
    ''' Shows the window and, when it was hidden, puts it back where it was saved.
    ''' </summary>
    Public Sub ShowAndRestore()
        If Visible Then Exit Sub
        Visible = True
        If cSettingsW.IsSettingPresent(mvarFormName & "WindowTop") Then cSettingsW.ReadWindowSettings(mvarFormName, Me, True)
    End Sub

    ''' <summary>
    ''' Stores where the window is, while it is shown and in its normal state, and hides it.
    ''' </summary>
    Public Sub SaveAndHide()
        If WindowState = FormWindowState.Normal And Visible Then cSettingsW.StoreWindowSettings(mvarFormName, Me)
        Visible = False
    End Sub

    Public Sub HideIfVisible()
        If Visible Then Visible = False
    End Sub

    ''' <summary>
    ''' Closing an overlay hides it, so that it can be shown again.
    ''' </summary>
    Private Sub frmWindow_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        If e.CloseReason = CloseReason.UserClosing Then
            e.Cancel = True
            SaveAndHide()
        End If
    End Sub

    Private Sub List1_StartMove() Handles List1.StartMove
        cFormSubs.StartMove(Me)
    End Sub

    Private mvarFitWidth As Integer

    ''' <summary>
    ''' The list asks a borderless window for the width its columns need.
    ''' </summary>
    Private Sub List1_FrameFit(Height As Integer, Width As Integer) Handles List1.FrameFit
        mvarFitWidth = Width
        FitToRows()
    End Sub

    ''' <summary>
    ''' A borderless window takes the width its list asked for and the height of its header and
    ''' drawn rows: rows are the font's height apart and their Bounds two pixels taller; the header
    ''' is one row and three pixels.
    ''' </summary>
    Private Sub FitToRows()
        If FormBorderStyle <> FormBorderStyle.None OrElse List1.Count = 0 OrElse List1.Row(0).Bounds.Height = 0 Then Exit Sub
        Dim RowHeight As Integer = List1.Row(0).Bounds.Height - 2
        Dim HeaderHeight As Integer = If(List1.ColCount > 0, RowHeight + 3, 0)
        ClientSize = New Size(If(mvarFitWidth > 0, mvarFitWidth, ClientSize.Width), HeaderHeight + List1.Count * RowHeight + 2)
    End Sub

End Class
