' Keeps this rich text box's own undo and redo history in place of the control's built-in one.
' WndProc looks at mouse and key-down messages before the base control handles them. It records
' each coming change as a RestorableItem through AddRestorableItem into clsUndoRedoClass. A run of
' plain typing opens one Inserted item with empty text and sets IsTyping, and
' UpdateLastRestorableItem later fills that text from the span up to the caret and closes the run.
' Undo and Redo hand off to the handler, whose PerformUndo and PerformRedo events come back to
' UndoRestorableItem and RedoRestorableItem. ReadRTF separately streams the contents out as RTF
' through EM_STREAMOUT and a callback.
Imports LibLorbeto.Globals
Imports System.Reflection
Imports System.Runtime.InteropServices
Imports System.IO
Public Class RichTextBoxUndo
    ''' <summary>
    ''' Sequential layout keeps the field order of the native EDITSTREAM structure. Because it is a
    ''' class, SendMessage passes lParam as a pointer to it.
    ''' </summary>
    <StructLayout(LayoutKind.Sequential)>
    Private Class EDITSTREAM
        Public dwCookie As IntPtr         ' user value passed back to callback function
        Public dwError As Integer         ' error code from last operation
        Public pfnCallback As EditStreamCallback ' pointer to callback function
    End Class

    ''' <summary>
    ''' The control calls this with a native buffer pbBuff of cb bytes; the callback reports through
    ''' pcb how many bytes it took, and a return of 0 lets streaming go on.
    ''' </summary>
    Private Delegate Function EditStreamCallback(ByVal dwCookie As IntPtr, ByVal pbBuff As IntPtr, ByVal cb As Integer, ByRef pcb As Integer) As Integer

    ' Notification messages sent to the RichTextBox control
    Private Enum WindowMessages
        WM_LBUTTONDOWN = 513 '0x201
        WM_RBUTTONDOWN = 516 '0x204
        WM_MBUTTONDOWN = 519 '0x207
        WM_KEYDOWN = 256 '0x100
        WM_KEYUP = 257 '0x101
    End Enum

    <System.Runtime.InteropServices.DllImport("user32.dll", CharSet:=System.Runtime.InteropServices.CharSet.Auto, SetLastError:=True)>
    Private Shared Function SendMessage(ByVal hWnd As IntPtr, ByVal msg As UInt32, ByVal wParam As Integer, ByVal lParam As EDITSTREAM) As IntPtr
    End Function

    Public Const WM_USER As Integer = &H400

    Private Const EM_STREAMIN As Integer = WM_USER + 73 '1097

    Public Const EM_STREAMOUT As Integer = WM_USER + 74 '1098
    Public Const SF_UNICODE As Integer = &H10
    Public Const SF_TEXT As Integer = &H1
    Public Const SF_RTF As Integer = &H2
    Public Const SF_RTFNOOBJS As Integer = &H3%
    Public Const SF_TEXTIZED As Integer = &H4
    Public Const SF_USECODEPAGE As Integer = &H20
    Public Const SF_NCRFORNONASCII As Integer = &H40
    Public Const CP_UTF8 As Integer = 65001
    ''' <summary>
    ''' The code page 65001 shifted into the high word (&amp;HFDE9 = 65001). With SF_USECODEPAGE
    ''' set, it makes the RTF come out in UTF-8.
    ''' </summary>
    Public Const CP_UTF8_HIGH As Integer = &HFDE90000
    Public Const SFF_SELECTION As Integer = &H8000
    Public Const SFF_PLAINRTF As Integer = &H4000

    ''' <summary>
    ''' EM_STREAMOUT is synchronous: the control calls EditStreamProc once per chunk before
    ''' SendMessage returns, and each chunk is appended to ms. The cookie is freed only after that,
    ''' because the callback resolves it on every call.
    ''' </summary>
    Public Function ReadRTF() As String
        Dim result As String = String.Empty
        Using ms As New MemoryStream
            Dim ed As New EDITSTREAM()
            ed.pfnCallback = AddressOf EditStreamProc
            ' The stream reaches the callback through a handle, as a managed object cannot be
            ' passed as the native cookie.
            Dim Cookie As GCHandle = GCHandle.Alloc(ms)
            ed.dwCookie = GCHandle.ToIntPtr(Cookie)
            SendMessage(Handle, EM_STREAMOUT, SF_RTF Or SF_USECODEPAGE Or CP_UTF8_HIGH, ed)
            Cookie.Free()
            ' Writing leaves the position at the end; without the rewind, ReadToEnd would return
            ' an empty string. StreamReader's default UTF-8 decoding matches the code page that
            ' was requested.
            ms.Seek(0, SeekOrigin.Begin)
            Using sr = New StreamReader(ms)
                result = sr.ReadToEnd()
            End Using
        End Using
        Return result
    End Function

    ''' <summary>
    ''' Copies the cb bytes from the native buffer into a managed array and appends them to the
    ''' MemoryStream found through the cookie. It reports every byte as consumed. With cb = 0, the
    ''' array is empty and nothing is written.
    ''' </summary>
    Private Function EditStreamProc(ByVal dwCookie As IntPtr, ByVal pbBuff As IntPtr, ByVal cb As Integer, ByRef pcb As Integer) As Integer
        pcb = cb
        Dim storage As Byte() = New Byte(cb - 1) {}
        Marshal.Copy(pbBuff, storage, 0, cb)
        CType(GCHandle.FromIntPtr(dwCookie).Target, MemoryStream).Write(storage, 0, cb)
        Return 0
    End Function

    ''' <summary>
    ''' Holds the undo and redo lists. WithEvents lets its PerformUndo and PerformRedo events reach
    ''' the handlers at the end of the class.
    ''' </summary>
    Private WithEvents UndoRedoHandler As New clsUndoRedoClass
    ''' <summary>
    ''' True while a typing run is open: the current Inserted item gets its real text only when
    ''' UpdateLastRestorableItem closes the run.
    ''' </summary>
    Private mvarIsTyping As Boolean
    ''' <summary>
    ''' Each SelectionChanged moves the current SelectionStart into mvarPrevCursorLoc and stores the
    ''' new one here, so -1 lasts only until the first change.
    ''' </summary>
    Private mvarPrevCursorLoc As Integer = -1
    Private mvarCurrentCursorLoc As Integer

#Region "Properties"
    Private Property IsTyping() As Boolean
        Get
            Return mvarIsTyping
        End Get
        Set(ByVal Value As Boolean)
            mvarIsTyping = Value
        End Set
    End Property


    Public ReadOnly Property CanUndo() As Boolean
        Get
            Return UndoRedoHandler.CanUndo
        End Get
    End Property

    Public ReadOnly Property CanRedo() As Boolean
        Get
            Return UndoRedoHandler.CanRedo
        End Get
    End Property

#End Region

#Region "Public Methods"

    ''' <summary>
    ''' Shadows hides the base ClearUndo, so a call made through a base-typed reference clears only
    ''' the base buffer and leaves this history as it is.
    ''' </summary>
    Public Shadows Sub ClearUndo()
        UndoRedoHandler.Clear()
        MyBase.ClearUndo()
    End Sub

    Public Sub Undo()
        Try
            ' Closes an open typing run first so that its item holds the typed text; otherwise the
            ' item would still be empty and undoing it would remove nothing.
            UpdateLastRestorableItem()
            UndoRedoHandler.Undo()
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    Public Sub Redo()
        Try
            UndoRedoHandler.Redo()
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Lets callers record changes made in code, outside the keyboard paths in WndProc.
    ''' </summary>
    Public Sub AddDeletedItem(ByVal Pos As Integer, ByVal Text As String)
        AddRestorableItem(EditType.Deleted, Pos, Text)
    End Sub

    Public Sub AddInsertedItem(ByVal Pos As Integer, ByVal Text As String)
        AddRestorableItem(EditType.Inserted, Pos, Text)
    End Sub
#End Region

    Public Sub DebugList()

        For Each item As RestorableItem In UndoRedoHandler.UndoItems
        Next

        For Each item As RestorableItem In UndoRedoHandler.RedoItems
        Next
    End Sub

#Region "Edit Routines"

    ''' <summary>
    ''' Closes any typing run, then reuses the current item if it is an Inserted item with empty
    ''' text, that is, a run that produced nothing. For example, a key that opened Inserted "" at 5
    ''' without moving the caret leaves that entry to be taken over instead of kept as an empty undo
    ''' step. Otherwise a placeholder with None is added, and its fields are overwritten at once.
    ''' </summary>
    Private Sub AddRestorableItem(ByVal itemEditType As EditType, ByVal Position As Integer, ByVal text As String)
        Try

            UpdateLastRestorableItem()

            'Get reference to the current item
            With UndoRedoHandler

                'Check to see if the last operation stored was an insert
                'and if it was an insert with no text, use the current item.
                'Otherwise, add a new one
                If .CurrentItem.EditType <> EditType.Inserted OrElse _
                    Not String.IsNullOrEmpty(.CurrentItem.Text) Then

                    Dim item As New RestorableItem
                    item.EditType = EditType.None
                    item.Text = "New Blank Item"
                    UndoRedoHandler.AddItem(item)
                End If

                .CurrentItem.EditType = itemEditType
                .CurrentItem.Position = Position
                .CurrentItem.Text = text

            End With

        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    Private mvarLastID As Integer
    ''' <summary>
    ''' Counter that starts at 0, so the first call returns 1.
    ''' </summary>
    Private Function GetID() As Integer
        'Simply returns the next ID number
        mvarLastID += 1
        Return mvarLastID

    End Function

    Private Sub UpdateLastRestorableItem()
        ' Discards the base control's undo buffer on every call, so only this class's history can
        ' be undone.
        MyBase.ClearUndo()
        Try
            If IsTyping Then
                With UndoRedoHandler.CurrentItem
                    If .EditType = EditType.Inserted AndAlso _
                        .Position < SelectionStart Then

                        ' The run's text is everything from its start to the caret. For example,
                        ' Position 4 with the caret at 9 gives Substring(4, 5), the five
                        ' characters typed. If the caret is at or before Position, the recorded
                        ' text is kept. For runs opened by Space or Enter, this replaces the
                        ' single space or line break with the longer span, so " ab" typed at 3
                        ' becomes one item.
                        .Text = Text.Substring(.Position, SelectionStart - .Position)
                    End If


                    IsTyping = False

                End With
            End If
        Catch ex As Exception
            ' Also cleared on failure, so a bad substring cannot leave a run open forever.
            IsTyping = False
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Applies the reverse of an item at its Position. An Inserted item's Text.Length characters
    ''' are selected and replaced with nothing. Backspace and Deleted text is inserted back; for
    ''' example, Deleted at 2 "xyz" puts "xyz" back starting at index 2.
    ''' </summary>
    Private Sub UndoRestorableItem(ByVal RestorableItem As RestorableItem)
        Try

            SelectionStart = RestorableItem.Position
            ' Any selection is dropped, so restored text is inserted and overwrites nothing.
            SelectionLength = 0

            Select Case RestorableItem.EditType
                Case EditType.Inserted
                    SelectionLength = RestorableItem.Text.Length
                    SelectedText = ""

                Case EditType.Backspace
                    SelectedText = RestorableItem.Text

                Case EditType.Deleted
                    SelectedText = RestorableItem.Text
            End Select
        Catch ex As Exception
            Throw ex
        End Try
    End Sub
    ''' <summary>
    ''' Repeats an item's edit at its Position. A Backspace removes exactly one character, since
    ''' Backspace items are only recorded for a single character. A Deleted item removes Text.Length
    ''' characters starting at Position.
    ''' </summary>
    Private Sub RedoRestorableItem(ByVal RestorableItem As RestorableItem)
        Try

            SelectionStart = RestorableItem.Position
            SelectionLength = 0

            Select Case RestorableItem.EditType
                Case EditType.Inserted
                    SelectedText = RestorableItem.Text
                Case EditType.Backspace
                    SelectionLength = 1
                    SelectedText = ""

                Case EditType.Deleted
                    SelectionLength = RestorableItem.Text.Length
                    SelectedText = ""

            End Select
        Catch ex As Exception
            Throw ex
        End Try
    End Sub
#End Region

    ''' <summary>
    ''' Recording happens before MyBase.WndProc, so SelectionStart, SelectedText and Text still
    ''' describe the text before the key takes effect. Exceptions are logged and swallowed so that
    ''' the message always reaches the base control.
    ''' </summary>
    Protected Overrides Sub WndProc(ByRef m As System.Windows.Forms.Message)
        Try

            Select Case m.Msg

                Case WindowMessages.WM_LBUTTONDOWN,
                    WindowMessages.WM_RBUTTONDOWN,
                    WindowMessages.WM_MBUTTONDOWN

                    ' A click can move the caret, so the open run is closed and the next keystroke
                    ' starts a new item.
                    UpdateLastRestorableItem()

                Case WindowMessages.WM_KEYDOWN

                    ' The virtual-key code is the low 16 bits of wParam.
                    Dim key As Keys = CType(m.WParam.ToInt32 And &HFFFF, Keys)

                    Select Case key

                        Case Keys.Down,
                                Keys.Up,
                                Keys.Left,
                                Keys.Right,
                                Keys.Prior,
                                Keys.Next,
                                Keys.Home,
                                Keys.[End],
                            Keys.F1 To Keys.F12,
                            Keys.Escape,
                            Keys.ControlKey,
                            Keys.ShiftKey,
                            Keys.Alt

                            ' With Shift held, arrow keys extend the selection, so the typing run
                            ' stays open.
                            If MyComputer.Keyboard.ShiftKeyDown Then Exit Select

                            'Reset typing flag so a new entry is
                            UpdateLastRestorableItem()

                        Case Keys.Enter, Keys.Return
                            'Don't set UpdateLastoperation(), or ENTER key will
                            '  not register
                            ' A selection that the key replaces is recorded as Deleted first.
                            If SelectionLength > 0 Then AddRestorableItem(EditType.Deleted, SelectionStart, SelectedText)
                            ' Each line break, and likewise each space below, starts a new item:
                            ' AddRestorableItem closes the previous run first, so words and lines
                            ' undo separately. IsTyping makes the keys that follow extend this
                            ' item.
                            AddRestorableItem(EditType.Inserted, SelectionStart, vbCrLf)
                            IsTyping = True

                        Case Keys.Space
                            If SelectionLength > 0 Then AddRestorableItem(EditType.Deleted, SelectionStart, SelectedText)
                            AddRestorableItem(EditType.Inserted, SelectionStart, Space(1))
                            IsTyping = True

                        Case Keys.Back
                            ' With no selection, the character before the caret is recorded, or
                            ' nothing at the start of the text; with Ctrl, the word before the
                            ' caret and the spaces after it, as one Deleted item. A selection is
                            ' recorded as one Deleted item.
                            If SelectionLength = 0 Then
                                If SelectionStart > 0 And MyComputer.Keyboard.CtrlKeyDown Then
                                    Dim WordStart As Integer = SelectionStart
                                    ' Skips trailing whitespace, then the word before it. For "ab
                                    ' cd  " with the caret at 7, WordStart goes 7→5 and then 5→3,
                                    ' so Deleted at 3 "cd  " is recorded.
                                    Do While WordStart > 0 AndAlso Char.IsWhiteSpace(Text(WordStart - 1))
                                        WordStart -= 1
                                    Loop
                                    Do While WordStart > 0 AndAlso Not Char.IsWhiteSpace(Text(WordStart - 1))
                                        WordStart -= 1
                                    Loop
                                    AddRestorableItem(EditType.Deleted, WordStart, Text.Substring(WordStart, SelectionStart - WordStart))
                                ElseIf SelectionStart > 0 Then
                                    ' The item's position is the index of the removed character,
                                    ' one before the caret.
                                    AddRestorableItem(EditType.Backspace, SelectionStart - 1, Me.Text.Substring(SelectionStart - 1, 1))
                                End If
                            Else
                                AddRestorableItem(EditType.Deleted, SelectionStart, SelectedText)
                            End If

                        Case Keys.Delete
                            If SelectionLength = 0 Then
                                ' At the end of the text, Delete removes nothing, so nothing is
                                ' recorded.
                                If SelectionStart < TextLength Then
                                    AddRestorableItem(EditType.Deleted, SelectionStart, Text.Substring(SelectionStart, 1))
                                End If
                            Else
                                AddRestorableItem(EditType.Deleted, SelectionStart, SelectedText)
                            End If

                        Case Else
                            'If it isn' a "special" key, then we
                            'either reset the typing flag, or ignore it
                            'based on wether it changes the text

                            Dim isNoChangeOperation As Boolean = False

                            If MyComputer.Keyboard.CtrlKeyDown Then
                                'control up(i.e. something which doesn't change the
                                'existing text
                                Select Case key
                                    Case Keys.V, Keys.X
                                        'no-op
                                    Case Else
                                        'assume that a control-something will
                                        'do a change that can't be undone
                                        isNoChangeOperation = True
                                End Select

                            ElseIf MyComputer.Keyboard.ShiftKeyDown Then
                                'a shift command, e.g. select
                                'also, a no-op

                            ElseIf MyComputer.Keyboard.AltKeyDown Then
                                'not sure exactly what to do here
                                'probably nothing...
                            End If

                            ' Only the first key of a run records anything. Any selection it
                            ' replaces is stored as Deleted, then an empty Inserted item is opened
                            ' at the caret. Later keys while IsTyping add no items; the text is
                            ' taken at close. Ctrl+V and Ctrl+X also come through here, so pasted
                            ' text is captured the same way.
                            If Not isNoChangeOperation Then
                                'Otherwise, then check to see if we should
                                'reset the typing flags and treat it as anew
                                'sequence of keystrokes
                                If Not IsTyping Then
                                    If SelectionLength > 0 Then
                                        AddRestorableItem(EditType.Deleted, SelectionStart, SelectedText)
                                    End If
                                    AddRestorableItem(EditType.Inserted, SelectionStart, "")
                                    IsTyping = True
                                End If

                            End If

                    End Select

            End Select
        Catch ex As Exception
            ' Logged rather than rethrown, so a recording failure never blocks the keystroke
            ' itself.
            cLog.AddAction(ex, MethodBase.GetCurrentMethod)
        End Try
        MyBase.WndProc(m)
    End Sub

    Private Sub RichTextBoxUndo_SelectionChanged(sender As Object, e As EventArgs) Handles Me.SelectionChanged
        mvarPrevCursorLoc = mvarCurrentCursorLoc
        mvarCurrentCursorLoc = Me.SelectionStart

    End Sub

    ''' <summary>
    ''' Raised by the handler with the item to reverse. None placeholders carry no edit, so they are
    ''' skipped.
    ''' </summary>
    Private Sub UndoRedoHandler_UndoHappened(ByVal sender As Object, ByVal e As UndoRedoEventArgs) Handles UndoRedoHandler.PerformUndo
        Dim item As RestorableItem = e.CurrentItem
        If item.EditType <> EditType.None Then
            Me.UndoRestorableItem(item)
        End If
    End Sub

    ''' <summary>
    ''' Same filter as for undo; non-None items are applied forward.
    ''' </summary>
    Private Sub UndoRedoHandler_RedoHappened(ByVal sender As Object, ByVal e As UndoRedoEventArgs) Handles UndoRedoHandler.PerformRedo
        Dim item As RestorableItem = e.CurrentItem
        If item.EditType <> EditType.None Then
            Me.RedoRestorableItem(item)
        End If
    End Sub

End Class
