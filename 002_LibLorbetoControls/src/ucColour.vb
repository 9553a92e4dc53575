''' <summary>
''' A colour-editing user control that holds a default and a current colour, lets the user change
''' the current one with four channel scroll bars, a colour dialog or a reset button, and previews
''' it in two picture boxes. Callers first choose foreground or background mode through a
''' SetForeground or SetBackground overload, which funnels into SetColours to store the sample
''' colours and optional texture, then redraw and sync the bars. Every change to the current colour
''' raises ChangedColour. SuppressUpdates stops the bar handlers from reacting while the code moves
''' the bars itself. Exceptions are caught and stored as text in Errors rather than thrown.
''' </summary>
Public Class ucColour
    Private Enum eScrollbars
        Red
        Green
        Blue
        Alpha
    End Enum
    ''' <summary>
    ''' Stored through Color.FromArgb(ToArgb) elsewhere so the working colour is rebuilt from its
    ''' ARGB value alone, dropping any named-colour identity.
    ''' </summary>
    Private mvarDefaultColour As Color
    Private mvarCurrentColour As Color
    Private mvarSampleBG As Color
    Private mvarSampleFG As Color
    Private mvarSampleTexture As Bitmap
    Private SuppressUpdates As Boolean
    ''' <summary>
    ''' Messages take the form "message in MethodName" and are cleared only when SetColours runs, so
    ''' they build up between calls to a Set overload.
    ''' </summary>
    Private colErrors As New Collection
    Public Event SetToDefaults()
    Public Event ChangedColour(NewColour As Color)
    ''' <summary>
    ''' True in background mode, where DisplaySample uses the current colour as the sample's
    ''' background and mvarSampleFG for the text.
    ''' </summary>
    Private ChangingBG As Boolean
    Public Sub HideAlpha()
        lblAlpha.Visible = False
        HSAlpha.Visible = False
    End Sub
    Public Sub SetForeground(DefaultColour As Color, CurrentColour As Color)
        SetColours(DefaultColour, CurrentColour, SystemColors.Window, SystemColors.WindowText, Nothing, False)
    End Sub
    Public Sub SetForeground(DefaultColour As Color, CurrentColour As Color, BackgroundTexture As Bitmap)
        SetColours(DefaultColour, CurrentColour, SystemColors.Window, SystemColors.WindowText, BackgroundTexture, False)
    End Sub
    Public Sub SetForeground(DefaultColour As Color, CurrentColour As Color, Background As Color)
        SetColours(DefaultColour, CurrentColour, Background, SystemColors.WindowText, Nothing, False)
    End Sub
    Public Sub SetForeground(DefaultColour As Color, CurrentColour As Color, Background As Color, Foreground As Color)
        SetColours(DefaultColour, CurrentColour, Background, Foreground, Nothing, False)
    End Sub
    ''' <summary>
    ''' The current colour is also passed as Background, so mvarSampleBG starts equal to the colour
    ''' being edited.
    ''' </summary>
    Public Sub SetBackground(DefaultColour As Color, CurrentColour As Color, Foreground As Color)
        SetColours(DefaultColour, CurrentColour, CurrentColour, Foreground, Nothing, True)
    End Sub
    Public Sub SetBackground(DefaultColour As Color, CurrentColour As Color, Foreground As Color, BackgroundTexture As Bitmap)
        SetColours(DefaultColour, CurrentColour, CurrentColour, Foreground, BackgroundTexture, True)
    End Sub
    ''' <summary>
    ''' Fields are stored before DisplaySample and SetScrollBars run, because both read them.
    ''' </summary>
    Private Sub SetColours(DefaultColour As Color, CurrentColour As Color, Background As Color, Foreground As Color, Texture As Bitmap, SettingBG As Boolean)
        mvarSampleTexture = Texture
        colErrors.Clear()
        ChangingBG = SettingBG
        mvarSampleBG = Background
        mvarSampleFG = Foreground
        mvarDefaultColour = DefaultColour
        mvarCurrentColour = CurrentColour
        DisplaySample()
        SetScrollBars()

    End Sub

    Private Sub cmdDefaults_Click(sender As Object, e As EventArgs) Handles cmdDefaults.Click
        ' SetScrollBars raises no ChangedColour of its own, so the only events are the two raised
        ' explicitly below: SetToDefaults first, then ChangedColour.
        mvarCurrentColour = Color.FromArgb(mvarDefaultColour.ToArgb)
        DisplaySample()
        SetScrollBars()
        RaiseEvent SetToDefaults()
        RaiseEvent ChangedColour(mvarCurrentColour)

    End Sub

    Private Sub cmdPicker_Click(sender As Object, e As EventArgs) Handles cmdPicker.Click
        Dim cdl As New ColorDialog
        cdl.FullOpen = True
        cdl.Color = Color.FromArgb(mvarCurrentColour.ToArgb)
        cdl.SolidColorOnly = False
        If cdl.ShowDialog = DialogResult.OK Then
            ' Nothing changes if the dialog is cancelled. On OK the event fires before the bars
            ' move, and moving them raises no second event because SetScrollBars sets
            ' SuppressUpdates.
            mvarCurrentColour = Color.FromArgb(cdl.Color.ToArgb)
            RaiseEvent ChangedColour(mvarCurrentColour)
            SetScrollBars()
            DisplaySample()
        End If
        cdl.Dispose()

    End Sub
    Private Sub SetScrollBars()
        Try

            ' While this is True the ValueChanged handlers ignore the assignments below, so
            ' setting the bars does not feed back into ChangeCurrentColour or raise ChangedColour
            ' again.
            SuppressUpdates = True
            Dim xColour As Color = Color.FromArgb(mvarCurrentColour.ToArgb)
            Dim rVal As Integer = xColour.R
            Dim gVal As Integer = xColour.G
            Dim bVal As Integer = xColour.B
            Dim aVal As Integer = xColour.A
            ' Channel values run from 0 to 255, which lies inside the 0 to 264 range set in Load.
            HSRed.Value = rVal
            HSBlue.Value = bVal
            HSGreen.Value = gVal

            HSAlpha.Value = aVal

            SuppressUpdates = False
        Catch ex As Exception
            colErrors.Add(ex.Message & " in " & System.Reflection.MethodBase.GetCurrentMethod().Name)
        End Try
    End Sub
    Private Sub DisplaySample()
        Try
            Dim ClsDraw As New CustomControls.clsDrawSample
            Dim xFont As New Font(Font, FontStyle.Regular)
            PicSample.BackgroundImageLayout = ImageLayout.None
            PicSample.BackgroundImage = mvarSampleTexture
            ' Background mode puts the current colour in the argument slot where foreground mode
            ' puts mvarSampleBG. The texture overload is used only when a bitmap was supplied.
            If ChangingBG Then
                If mvarSampleTexture Is Nothing Then
                    ClsDraw.DrawSample(PicSample, xFont, mvarSampleFG, mvarCurrentColour, "Normal Text")
                Else

                    ClsDraw.DrawSample(PicSample, xFont, mvarSampleFG, mvarCurrentColour, "Normal Text", mvarSampleTexture)

                End If
            Else
                If mvarSampleTexture Is Nothing Then
                    ClsDraw.DrawSample(PicSample, xFont, mvarCurrentColour, mvarSampleBG, "Normal Text")
                Else

                    ClsDraw.DrawSample(PicSample, xFont, mvarCurrentColour, mvarSampleBG, "Normal Text", mvarSampleTexture)

                End If
            End If
            ' The second box is always drawn, whichever mode is active, and receives the current
            ' colour together with mvarSampleFG.
            ClsDraw.DrawSample(picSample2, xFont, mvarCurrentColour, mvarSampleFG, "Reversed Text")
            xFont.Dispose()
        Catch ex As Exception
            colErrors.Add(ex.Message & " in " & System.Reflection.MethodBase.GetCurrentMethod().Name)
        End Try
    End Sub


    Private Sub HSRed_Change(sender As Object, e As EventArgs) Handles HSRed.ValueChanged
        If SuppressUpdates = False Then
            ' The new position is read from the sender, so one handler shape serves every bar.
            Dim xNewValue As Integer = CType(sender, ScrollBar).Value
            ChangeCurrentColour(eScrollbars.Red, xNewValue)
        End If
    End Sub
    Private Sub HSBlue_ValueChanged(sender As Object, e As EventArgs) Handles HSBlue.ValueChanged
        If SuppressUpdates = False Then
            Dim xNewValue As Integer = CType(sender, ScrollBar).Value
            ChangeCurrentColour(eScrollbars.Blue, xNewValue)
        End If
    End Sub

    Private Sub HSGreen_ValueChanged(sender As Object, e As EventArgs) Handles HSGreen.ValueChanged
        If SuppressUpdates = False Then
            Dim xNewValue As Integer = CType(sender, ScrollBar).Value
            ChangeCurrentColour(eScrollbars.Green, xNewValue)
        End If
    End Sub

    Private Sub HSAlpha_ValueChanged(sender As Object, e As EventArgs) Handles HSAlpha.ValueChanged
        If SuppressUpdates = False Then
            Dim xNewValue As Integer = CType(sender, ScrollBar).Value
            ChangeCurrentColour(eScrollbars.Alpha, xNewValue)

        End If
    End Sub
    ''' <summary>
    ''' Starts from the current colour, replaces only the channel of the bar that moved, and
    ''' rebuilds the colour. For example, with A=255, R=10, G=20, B=30, moving the green bar to 100
    ''' gives A=255, R=10, G=100, B=30. Case Else handles Alpha.
    ''' </summary>
    Private Sub ChangeCurrentColour(eSelection As eScrollbars, NewValue As Integer)
        Try
            Dim rVal As Integer, bVal As Integer, gVal As Integer, aVal As Integer
            rVal = NewColour.R
            gVal = NewColour.G
            bVal = NewColour.B
            aVal = NewColour.A
            Select Case eSelection
                Case eScrollbars.Blue
                    bVal = NewValue
                Case eScrollbars.Green
                    gVal = NewValue
                Case eScrollbars.Red
                    rVal = NewValue
                Case Else
                    aVal = NewValue
            End Select
            ' Color.FromArgb throws for values above 255. That exception is caught below and
            ' logged, and the current colour stays unchanged.
            mvarCurrentColour = Color.FromArgb(aVal, rVal, gVal, bVal)

            ' Raised before the redraw, so handlers already see the new colour in NewColour.
            RaiseEvent ChangedColour(mvarCurrentColour)

            DisplaySample()
        Catch ex As Exception
            colErrors.Add(ex.Message & " in " & System.Reflection.MethodBase.GetCurrentMethod().Name)
        End Try
    End Sub

    ''' <summary>
    ''' These ranges replace the designer's 0 to 32767 so each bar maps one to one onto a colour
    ''' channel. A user can move a bar up to Maximum - LargeChange + 1, so 264 reaches 255.
    ''' </summary>
    Private Sub ucColour_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        HSRed.Minimum = 0
        HSRed.Maximum = 264
        HSRed.SmallChange = 1
        HSRed.LargeChange = 10
        HSGreen.Minimum = 0
        HSGreen.Maximum = 264
        HSGreen.SmallChange = 1
        HSGreen.LargeChange = 10
        HSBlue.Minimum = 0
        HSBlue.Maximum = 264
        HSBlue.SmallChange = 1
        HSBlue.LargeChange = 10
        HSAlpha.Minimum = 0
        HSAlpha.Maximum = 264
        HSAlpha.SmallChange = 1
        HSAlpha.LargeChange = 10
    End Sub
    Public ReadOnly Property NewColour As Color
        Get
            Return mvarCurrentColour
        End Get
    End Property
    ''' <summary>
    ''' Returns the control's own collection, not a copy, so a caller can read or clear the logged
    ''' messages.
    ''' </summary>
    Public ReadOnly Property Errors As Collection
        Get
            Return colErrors
        End Get
    End Property

    Private Sub HSGreen_Scroll(sender As Object, e As ScrollEventArgs) Handles HSGreen.Scroll

    End Sub

    Private Sub HSAlpha_Scroll(sender As Object, e As ScrollEventArgs) Handles HSAlpha.Scroll

    End Sub
End Class
