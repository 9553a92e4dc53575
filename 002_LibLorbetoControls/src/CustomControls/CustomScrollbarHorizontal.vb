' Draws a horizontal scrollbar from bitmap pieces: an arrow image at each end, a colored channel
' between them, and a thumb built from five images, with a translucent tint laid over the result.
' The integer value and the thumb's pixel offset are kept in step both ways: SetThumbLeft maps a
' value to pixels, and MoveThumb maps a drag back to a value. Pressing an arrow or the channel
' calls PerformChange once, then a timer repeats the same step until the value stops moving, the
' mouse is released or focus is lost. A designer class limits resize handles when AutoSize is on.
Imports System.Drawing.Drawing2D
Imports System.ComponentModel
Imports System.ComponentModel.Design

Namespace CustomControls

<Designer(GetType(ScrollbarControlDesignerH))>
Public Class CustomScrollbarH

    Inherits UserControl
    Private Shadows DebugOutput As Boolean = False

    Event SendKeyUp(sender As Object, e As KeyEventArgs)

    ''' <summary>
    ''' After the immediate step on mouse down, the repeat timer waits this many milliseconds for
    ''' its first tick. TimerRepeat_Tick then switches to SubsequentRepeatInterval for the rest of
    ''' the press.
    ''' </summary>
    Private Const FirstRepeatInterval As Integer = 120
    Private Const SubsequentRepeatInterval As Integer = 40
    ''' <summary>
    ''' Applied after the track-width cap in CalcThumbWidth, so the thumb is never narrower than
    ''' this, even on a track shorter than it.
    ''' </summary>
    Private Const MinThumbWidth As Integer = 56

    Private DefaultChannelColor As Color = Color.FromArgb(90, 90, 90)
    ''' <summary>
    ''' Overlay painted across the clip rectangle at the end of OnPaint. It starts as Color.Empty,
    ''' which has zero alpha, so nothing shows until SetBarBG builds a tinted brush through
    ''' SetupBrushTint.
    ''' </summary>
    Private ThumbBrush As New SolidBrush(Color.Empty)

    Protected moChannelColor As Color = Color.Empty
    Protected moRightArrowImage As Image = Nothing
    Protected moLeftArrowImage As Image = Nothing

    Protected moThumbLeftImage As Image = Nothing
    Protected moThumbLeftSpanImage As Image = Nothing
    Protected moThumbRightImage As Image = Nothing
    Protected moThumbRightSpanImage As Image = Nothing
    Protected moThumbMiddleImage As Image = Nothing

    Protected moLargeChange As Integer = 10
    Protected moSmallChange As Integer = 1
    Protected moMinimum As Integer = 0
    Protected moMaximum As Integer = 100
    Private UserMin As Integer = moMinimum
    Private UserMax As Integer = moMaximum
    Protected moValue As Integer = 0
    ''' <summary>
    ''' Pixel distance from the thumb's left edge to the point where it was grabbed. MoveThumb
    ''' subtracts it, so the thumb keeps that offset under the cursor instead of jumping its left
    ''' edge to the pointer.
    ''' </summary>
    Private nClickPoint As Integer
    ''' <summary>
    ''' Thumb offset in pixels from the right edge of the left arrow, kept between 0 and
    ''' GetPixelRange().
    ''' </summary>
    Protected moThumbLeft As Integer = 0

    Protected moAutoSize As Boolean = False

    ''' <summary>
    ''' Set only when a mouse press lands on the thumb; while it is true, MouseMove drags the thumb.
    ''' </summary>
    Private moThumbHeld As Boolean = False
    Private moThumbDragging As Boolean = False

    Public Event Scroll As EventHandler
    Public Event ValueChanged As EventHandler

    Private WithEvents TimerRepeat As New Timer
    ''' <summary>
    ''' Step size and direction saved by StartRepeatTimer, so each timer tick repeats the step that
    ''' started the press.
    ''' </summary>
    Private RepeatAmount As Integer
    Private RepeatDirection As ArrowDirection

    ''' <summary>
    ''' Thumb width is LargeChange as a fraction of Maximum, applied to the track width; VB's /
    ''' gives a floating result that is rounded to Integer. With arrows 20 px wide each and Width
    ''' 300, the track is 261 px, and 10/100 of that is 26.1, so 26, which the floor raises to 56. A
    ''' Maximum of 0 returns 0 before any division.
    ''' </summary>
    Private Function CalcThumbWidth() As Integer
        If (moMaximum = 0) Then
            Return 0
        End If

        Dim trackWidth As Integer = GetTrackWidth()
        Dim thumbWidth As Integer = (LargeChange / moMaximum) * trackWidth
        If (thumbWidth > trackWidth) Then
            thumbWidth = trackWidth
        End If
        If (thumbWidth < MinThumbWidth) Then
            thumbWidth = MinThumbWidth
        End If
        Return thumbWidth
    End Function

    ''' <summary>
    ''' Unlike the ChannelColor setter, this also rebuilds the tint brush from the new color and
    ''' repaints.
    ''' </summary>
    Public Sub SetBarBG(NewBG As Color)
        moChannelColor = NewBG
        SetupBrushTint()
        Invalidate()
    End Sub

    Public Sub New()
        InitializeComponent()

        ' ResizeRedraw repaints on every size change, and the two buffering styles draw off-screen
        ' to avoid flicker.
        SetStyle(ControlStyles.ResizeRedraw, True)
        SetStyle(ControlStyles.AllPaintingInWmPaint, True)
        SetStyle(ControlStyles.DoubleBuffer, True)

        moChannelColor = DefaultChannelColor
        LeftArrowImage = My.Resources.leftarrow
        RightArrowImage = My.Resources.rightarrow
        ThumbRightImage = My.Resources.thumbsideR
        ThumbRightSpanImage = My.Resources.thumbspanR
        ThumbLeftImage = My.Resources.thumbsideL
        ThumbLeftSpanImage = My.Resources.thumbspanL
        ThumbMiddleImage = My.Resources.thumbmiddleLR

        ' Height follows the left arrow image. The minimum size fits both arrows plus one thumb,
        ' with CalcThumbWidth evaluated against the width at construction time.
        Height = LeftArrowImage.Height

        MinimumSize = New Size(LeftArrowImage.Width + RightArrowImage.Width + CalcThumbWidth, LeftArrowImage.Height)

        TimerRepeat.Interval = FirstRepeatInterval
    End Sub

    ''' <summary>
    ''' LargeChange sets the thumb width in CalcThumbWidth and how far below Maximum the value stops
    ''' in GetRealRange. It is also the step for presses in the channel.
    ''' </summary>
    <Browsable(True)>
    <EditorBrowsable(EditorBrowsableState.Always)>
    <DefaultValue(False)>
    <Category("Behavior")>
    <Description("LargeChange")>
    Public Property LargeChange() As Integer
        Get
            Return moLargeChange
        End Get
        Set(value As Integer)
            moLargeChange = value
            Invalidate()
        End Set
    End Property

    ''' <summary>
    ''' SmallChange is the step for arrow presses and is added back in GetRealRange.
    ''' </summary>
    <Browsable(True)>
    <EditorBrowsable(EditorBrowsableState.Always)>
    <DefaultValue(False)>
    <Category("Behavior")>
    <Description("SmallChange")>
    Public Property SmallChange() As Integer
        Get
            Return moSmallChange
        End Get
        Set(value As Integer)
            moSmallChange = value
            Invalidate()
        End Set
    End Property

    <Browsable(True)>
    <EditorBrowsable(EditorBrowsableState.Always)>
    <DefaultValue(False)>
    <Category("Behavior")>
    <Description("Minimum")>
    Public Property Minimum() As Integer
        Get
            Return moMinimum
        End Get
        Set(value As Integer)
            moMinimum = value
            UserMin = value
            Invalidate()
        End Set
    End Property

    <Browsable(True)>
    <EditorBrowsable(EditorBrowsableState.Always)>
    <DefaultValue(False)>
    <Category("Behavior")>
    <Description("Maximum")>
    Public Property Maximum() As Integer
        Get
            Return moMaximum
        End Get
        Set(value As Integer)
            moMaximum = value
            UserMax = value
            Invalidate()
        End Set
    End Property

    <Browsable(True)>
    <EditorBrowsable(EditorBrowsableState.Always)>
    <DefaultValue(False)>
    <Category("Behavior")>
    <Description("Value")>
    Public Property Value() As Integer
        Get
            Return moValue
        End Get
        Set(val As Integer)

            ' The value is clamped to Minimum below and to GetRealRange() above, not to Maximum.
            ' With Maximum 100, LargeChange 10 and SmallChange 1, setting 95 stores 91. This
            ' setter raises neither ValueChanged nor Scroll.
            If val < Minimum Then
                val = Minimum
            ElseIf val > GetRealRange() Then
                val = GetRealRange()
            End If

            moValue = val
            SetThumbLeft()

            Invalidate()

        End Set
    End Property

    <Browsable(True)>
    <EditorBrowsable(EditorBrowsableState.Always)>
    <DefaultValue(False)>
    <Category("Skin")>
    <Description("Channel Color")>
    Public Property ChannelColor() As Color
        Get
            Return moChannelColor
        End Get
        Set
            ' Stores the color without repainting or rebuilding the tint brush; SetBarBG does
            ' both.
            moChannelColor = Value
        End Set
    End Property

    <Browsable(True)>
    <EditorBrowsable(EditorBrowsableState.Always)>
    <DefaultValue(False)>
    <Category("Skin")>
    <Description("Left Arrow Graphic")>
    Public Property LeftArrowImage() As Image
        Get
            Return moLeftArrowImage
        End Get
        Set
            moLeftArrowImage = Value
        End Set
    End Property

    <Browsable(True)>
    <EditorBrowsable(EditorBrowsableState.Always)>
    <DefaultValue(False)>
    <Category("Skin")>
    <Description("Left Arrow Graphic")>
    Public Property RightArrowImage() As Image
        Get
            Return moRightArrowImage
        End Get
        Set
            moRightArrowImage = Value
        End Set
    End Property


    <Browsable(True)>
    <EditorBrowsable(EditorBrowsableState.Always)>
    <DefaultValue(False)>
    <Category("Skin")>
    <Description("Up Arrow Graphic")>
    Public Property ThumbLeftImage() As Image
        Get
            Return moThumbLeftImage
        End Get
        Set
            moThumbLeftImage = Value
        End Set
    End Property

    <Browsable(True)>
    <EditorBrowsable(EditorBrowsableState.Always)>
    <DefaultValue(False)>
    <Category("Skin")>
    <Description("Up Arrow Graphic")>
    Public Property ThumbLeftSpanImage() As Image
        Get
            Return moThumbLeftSpanImage
        End Get
        Set
            moThumbLeftSpanImage = Value
        End Set
    End Property

    <Browsable(True)>
    <EditorBrowsable(EditorBrowsableState.Always)>
    <DefaultValue(False)>
    <Category("Skin")>
    <Description("Up Arrow Graphic")>
    Public Property ThumbRightImage() As Image
        Get
            Return moThumbRightImage
        End Get
        Set
            moThumbRightImage = Value
        End Set
    End Property

    <Browsable(True)>
    <EditorBrowsable(EditorBrowsableState.Always)>
    <DefaultValue(False)>
    <Category("Skin")>
    <Description("Up Arrow Graphic")>
    Public Property ThumbRightSpanImage() As Image
        Get
            Return moThumbRightSpanImage
        End Get
        Set
            moThumbRightSpanImage = Value
        End Set
    End Property


    <Browsable(True)>
    <EditorBrowsable(EditorBrowsableState.Always)>
    <DefaultValue(False)>
    <Category("Skin")>
    <Description("Up Arrow Graphic")>
    Public Property ThumbMiddleImage() As Image
        Get
            Return moThumbMiddleImage
        End Get
        Set
            moThumbMiddleImage = Value
        End Set
    End Property

    ''' <summary>
    ''' Maps the value onto the thumb's travel: the value divided by the real range, times the pixel
    ''' range. With value 45, real range 91 and pixel range 205, the factor is about 0.4945 and the
    ''' thumb sits 101 px in. The ratio is taken from zero, not from Minimum, and a zero real range
    ''' leaves the thumb at 0.
    ''' </summary>
    Private Sub SetThumbLeft()
        Dim nRange As Integer = GetPixelRange()
        Dim nThumbRange As Integer = GetRealRange()

        Dim nFactor As Single = 0
        If (nThumbRange <> 0) Then
            nFactor = moValue / nThumbRange
        End If

        Dim nThumbLeft As Single = nFactor * nRange
        moThumbLeft = nThumbLeft
    End Sub


    ''' <summary>
    ''' Highest value the scrollbar reaches: Maximum minus LargeChange plus SmallChange, which is
    ''' 100 - 10 + 1 = 91 with the defaults. At that value SetThumbLeft puts the thumb's right edge
    ''' at the end of the track.
    ''' </summary>
    Private Function GetRealRange() As Integer
        Return moMaximum - (LargeChange - SmallChange)
    End Function

    ''' <summary>
    ''' Width between the two arrow images, plus one pixel.
    ''' </summary>
    Private Function GetTrackWidth() As Integer
        Return Me.Width - (LeftArrowImage.Width + RightArrowImage.Width) + 1
    End Function

    ''' <summary>
    ''' Distance the thumb's left edge can travel. Zero or less means the thumb fills or exceeds the
    ''' track.
    ''' </summary>
    Private Function GetPixelRange() As Integer
        Return GetTrackWidth() - CalcThumbWidth()
    End Function

    Protected Overrides Sub OnPaint(e As PaintEventArgs)
        ' Nearest-neighbor keeps the skin bitmaps sharp when they are stretched to the control's
        ' height.
        e.Graphics.InterpolationMode = InterpolationMode.NearestNeighbor
        If LeftArrowImage IsNot Nothing Then e.Graphics.DrawImage(LeftArrowImage, New Rectangle(New Point(0, 0), New Size(LeftArrowImage.Width, Me.Height)))

        Dim hBrush As Brush = New SolidBrush(moChannelColor)
        Dim topLineBrush As Brush = New SolidBrush(Color.FromArgb(255, 255, 255))

        ' The lines and the fill start after the left arrow and run Width minus the right arrow's
        ' width, which reaches under the right arrow. Drawing that arrow after the thumb covers
        ' the overrun.
        e.Graphics.FillRectangle(topLineBrush, New Rectangle(LeftArrowImage.Width, 0, Me.Width - RightArrowImage.Width, 1))
        e.Graphics.FillRectangle(topLineBrush, New Rectangle(LeftArrowImage.Width, Me.Height - 1, Me.Width - RightArrowImage.Width, 1))
        e.Graphics.FillRectangle(hBrush, New Rectangle(LeftArrowImage.Width, 1, Me.Width - RightArrowImage.Width, Me.Height - 2))


        DrawThumb(e)

        If RightArrowImage IsNot Nothing Then e.Graphics.DrawImage(RightArrowImage, New Rectangle(
                                         New Point(Me.Width - RightArrowImage.Width, 0),
                                         New Size(RightArrowImage.Width, Me.Height)))

        ' The tint covers the whole clip rectangle, arrows and thumb included, so it must be drawn
        ' last.
        e.Graphics.FillRectangle(ThumbBrush, e.ClipRectangle)
        ' The per-paint brushes are disposed here; ThumbBrush is a field and is kept for later
        ' paints.
        hBrush.Dispose()
        topLineBrush.Dispose()
    End Sub

    Public Overrides Property AutoSize As Boolean
        Get
            Return MyBase.AutoSize
        End Get
        Set
            ' Turning AutoSize on snaps Height back to the left arrow image's height. The designer
            ' class reads the same property to choose resize handles.
            MyBase.AutoSize = Value
            If MyBase.AutoSize Then
                Height = moLeftArrowImage.Height
            End If
        End Set
    End Property

    ''' <summary>
    ''' From left to right the thumb is a left cap, left span, middle, right span and right cap,
    ''' each stretched to Height - 2 from y 1. portionLength splits what the three fixed images
    ''' leave of the thumb width into two equal spans. With a 56 px thumb, 4 px caps and an 8 px
    ''' middle, each span is 20 px.
    ''' </summary>
    Private Sub DrawThumb(e As PaintEventArgs)

        Dim portionLength As Integer = ((CalcThumbWidth()) - (ThumbMiddleImage.Width + ThumbLeftImage.Width + ThumbRightImage.Width)) / 2

        Dim cTotal As Integer = moThumbLeft + LeftArrowImage.Width
        e.Graphics.DrawImage(ThumbLeftImage, New Rectangle(cTotal, 1, ThumbLeftImage.Width, Me.Height - 2))
        cTotal += ThumbLeftImage.Width

        Dim rchunk As Rectangle = New Rectangle(cTotal, 1, portionLength, Me.Height - 2)
        ' The left span is drawn twice as wide as its slot; the middle image drawn next covers the
        ' overlap.
        e.Graphics.DrawImage(ThumbLeftSpanImage, cTotal, 1, portionLength * 2, Me.Height - 2)
        cTotal += portionLength

        e.Graphics.DrawImage(ThumbMiddleImage, New Rectangle(cTotal, 1, ThumbMiddleImage.Width, Me.Height - 2))
        cTotal += ThumbMiddleImage.Width

        rchunk = New Rectangle(cTotal, 1, portionLength, Me.Height - 2)
        e.Graphics.DrawImage(ThumbRightSpanImage, rchunk)

        cTotal += portionLength

        e.Graphics.DrawImage(ThumbRightImage, New Rectangle(cTotal, 1, ThumbRightImage.Width, Me.Height - 2))
    End Sub

    ''' <summary>
    ''' Uses the cursor position converted to client coordinates rather than e.Location.
    ''' </summary>
    Private Sub CustomScrollbar_MouseDown(sender As Object, e As MouseEventArgs) Handles Me.MouseDown
        Dim mpos As Point = PointToClient(Cursor.Position)
        Dim trackWidth As Integer = GetTrackWidth()
        Dim thumbWidth As Integer = CalcThumbWidth()
        Dim realRange As Integer = GetRealRange()

        Dim cTotal As Integer = moThumbLeft + LeftArrowImage.Width
        Dim itemBounds As Rectangle = New Rectangle(New Point(cTotal, 1), New Size(thumbWidth, ThumbMiddleImage.Height))
        ' A press on the thumb records the grab offset and starts a drag. The channel rectangles
        ' below end at the thumb and begin after it, so the same press does not also step the
        ' value.
        If (itemBounds.Contains(mpos)) Then
            nClickPoint = mpos.X - cTotal
            moThumbHeld = True
        End If

        If (realRange > 0) Then
            Dim leftArrowRect As Rectangle = New Rectangle(New Point(0, 1), New Size(LeftArrowImage.Width, LeftArrowImage.Height))
            Dim rightArrowRect As Rectangle = New Rectangle(New Point(LeftArrowImage.Width + trackWidth, 1), New Size(LeftArrowImage.Width, LeftArrowImage.Height))
            Dim leftChannelRect As Rectangle = New Rectangle(New Point(LeftArrowImage.Width, 1), New Size(moThumbLeft, LeftArrowImage.Height))
            ' The right channel rectangle reaches past the right arrow, so the arrows are tested
            ' first and win any overlap.
            Dim rightChannelRect As Rectangle = New Rectangle(New Point(LeftArrowImage.Width + moThumbLeft + CalcThumbWidth, 1), New Size(rightArrowRect.Left, LeftArrowImage.Height))
            ' Arrows step by SmallChange and the channel by LargeChange. The repeat timer starts
            ' only if the first step changed the value, so a press at either end does nothing
            ' further.
            If (leftArrowRect.Contains(mpos)) Then
                If PerformChange(ArrowDirection.Left, SmallChange) Then
                    StartRepeatTimer(ArrowDirection.Left, SmallChange)
                    Return
                End If
            ElseIf (rightArrowRect.Contains(mpos)) Then
                If PerformChange(ArrowDirection.Right, SmallChange) Then
                    StartRepeatTimer(ArrowDirection.Right, SmallChange)
                    Return
                End If
            ElseIf (leftChannelRect.Contains(mpos)) Then
                If PerformChange(ArrowDirection.Left, LargeChange) Then
                    StartRepeatTimer(ArrowDirection.Left, LargeChange)
                    Return
                End If
            ElseIf (rightChannelRect.Contains(mpos)) Then
                If PerformChange(ArrowDirection.Right, LargeChange) Then
                    StartRepeatTimer(ArrowDirection.Right, LargeChange)
                    Return
                End If
            End If
        End If


    End Sub

    ''' <summary>
    ''' Resets to the longer first interval, so every new press gets the same initial delay.
    ''' </summary>
    Private Sub StartRepeatTimer(Dir As ArrowDirection, ScrollAmount As Integer)
        TimerRepeat.Interval = FirstRepeatInterval
        RepeatAmount = ScrollAmount
        RepeatDirection = Dir
        TimerRepeat.Start()
    End Sub

    ''' <summary>
    ''' Moves the value one step, clamped to 0 below and GetRealRange() above, and returns True only
    ''' if the value changed. From 88, a right step of 10 with a real range of 91 stops at 91 and
    ''' returns True; the next step leaves 91 and returns False, which stops the repeat timer. On a
    ''' change it repositions the thumb, raises ValueChanged then Scroll, and repaints.
    ''' </summary>
    Private Function PerformChange(Dir As ArrowDirection, ScrollAmount As Integer) As Boolean
        Dim oldValue As Integer = moValue
        If Dir = ArrowDirection.Left Then
            If (moValue - ScrollAmount < 0) Then
                moValue = 0
            Else
                moValue -= ScrollAmount
            End If
        ElseIf Dir = ArrowDirection.Right Then
            If (moValue + ScrollAmount > GetRealRange()) Then
                moValue = GetRealRange()
            Else
                moValue += ScrollAmount
            End If
        End If

        If oldValue <> moValue Then
            SetThumbLeft()

            DebugPrint()

            RaiseEvent ValueChanged(Me, New EventArgs())
            RaiseEvent Scroll(Me, New EventArgs())

            Invalidate()

            Return True
        End If

        Return False
    End Function

    ''' <summary>
    ''' Releasing the mouse ends both a drag and any repeat stepping.
    ''' </summary>
    Private Sub CustomScrollbar_MouseUp(sender As Object, e As MouseEventArgs) Handles Me.MouseUp
        moThumbHeld = False
        moThumbDragging = False

        TimerRepeat.Stop()
    End Sub

    ''' <summary>
    ''' X is the mouse's client x. The thumb's new left is X minus the left arrow's width and the
    ''' grab offset, clamped to 0..pixel range. The value is then the thumb's fraction of the pixel
    ''' range times the real range: 101 of 205 px with a real range of 91 gives 44.8, rounded to 45.
    ''' The pixelRange &gt; 0 guard avoids dividing by zero when the thumb fills the track.
    ''' </summary>
    Private Sub MoveThumb(X As Integer)
        Dim nRealRange As Integer = GetRealRange()
        Dim TrackLen As Integer = GetTrackWidth()
        Dim nThumbLen As Integer = CalcThumbWidth()
        Dim mpos As Integer = nClickPoint
        Dim pixelRange = GetPixelRange()


        If (moThumbHeld AndAlso nRealRange > 0 AndAlso pixelRange > 0) Then
            Dim newThumbLeft As Integer = X - (LeftArrowImage.Width + mpos)

            If newThumbLeft < 0 Then
                newThumbLeft = 0
            ElseIf newThumbLeft > pixelRange Then
                newThumbLeft = pixelRange
            Else
                newThumbLeft = X - (LeftArrowImage.Width + mpos)
            End If

            ' If the thumb position did not change, there is no value update or repaint.
            If newThumbLeft = moThumbLeft Then
                Return
            End If

            moThumbLeft = newThumbLeft
            DebugPrint()

            Dim nThumbPct As Single = CSng(moThumbLeft) / CSng(pixelRange)
            Dim NewValue As Single = nThumbPct * nRealRange
            moValue = NewValue
            ' Processes pending window messages mid-drag, so other events can run before this
            ' method returns.
            Application.DoEvents()
            Invalidate()
        End If
    End Sub

    Private Sub DebugPrint()
    End Sub

    ''' <summary>
    ''' While the thumb is held, every mouse move raises ValueChanged and Scroll, even when
    ''' MoveThumb returned early because the thumb did not move.
    ''' </summary>
    Private Sub CustomScrollbar_MouseMove(sender As Object, e As MouseEventArgs) Handles Me.MouseMove
        If (moThumbHeld) Then
            moThumbDragging = True
            MoveThumb(e.X)

            RaiseEvent ValueChanged(Me, New EventArgs())
            RaiseEvent Scroll(Me, New EventArgs())
        End If
    End Sub

    Private Sub CustomScrollbar_LostFocus(sender As Object, e As EventArgs) Handles Me.LostFocus
        moThumbDragging = False
        TimerRepeat.Stop()
    End Sub

    ''' <summary>
    ''' A successful tick switches to the faster interval; the first step that leaves the value
    ''' unchanged stops the timer.
    ''' </summary>
    Private Sub TimerRepeat_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles TimerRepeat.Tick
        If Not PerformChange(RepeatDirection, RepeatAmount) Then
            TimerRepeat.Stop()
        Else
            TimerRepeat.Interval = SubsequentRepeatInterval
        End If
    End Sub

    Private Sub CustomScrollbar_Load(sender As Object, e As EventArgs) Handles MyBase.Load
    End Sub

    ''' <summary>
    ''' The tint is the channel color at alpha 120 of 255; the old brush is disposed before it is
    ''' replaced.
    ''' </summary>
    Private Sub SetupBrushTint()
        Dim newColor As Color = Color.FromArgb(120, moChannelColor)
        ThumbBrush.Dispose()
        ThumbBrush = New SolidBrush(newColor)
    End Sub

    Private Sub CustomScrollbar_KeyUp(sender As Object, e As KeyEventArgs) Handles Me.KeyUp
    End Sub

    ''' <summary>
    ''' Goes through the Value setter, so its clamping and thumb repositioning apply.
    ''' </summary>
    Private Sub Decrement(Amount As Integer)
        Value -= Amount

        If Value < Minimum Then
            Value = Minimum
        End If
    End Sub

    Private Sub Increment(Amount As Integer)
        Value += Amount

        If Value > Maximum Then
            Value = Maximum
        End If
    End Sub

    Private Sub CustomScrollbar_Resize(sender As Object, e As EventArgs) Handles Me.Resize
        Invalidate()
    End Sub

    Private Sub CustomScrollbarH_Load(sender As Object, e As EventArgs) Handles MyBase.Load

    End Sub
End Class

''' <summary>
''' Design-time behavior for CustomScrollbarH, attached through its Designer attribute.
''' </summary>
Friend Class ScrollbarControlDesignerH

    Inherits Windows.Forms.Design.ControlDesigner

    Public Sub New()
        MyBase.New()
    End Sub

    Public Overrides ReadOnly Property SelectionRules() As Windows.Forms.Design.SelectionRules
        Get
            ' With AutoSize on, the left and right resize handles are removed, leaving move plus
            ' top and bottom sizing. With it off, all four sides can be resized. If no AutoSize
            ' property is found, the base rules are returned unchanged.
            Dim rules As Windows.Forms.Design.SelectionRules = MyBase.SelectionRules

            'adjust resizing ability based on AutoSize setting
            Dim prop As PropertyDescriptor = TypeDescriptor.GetProperties(Component)("AutoSize")
            If prop IsNot Nothing Then
                If CBool(prop.GetValue(Component)) Then
                    rules = Windows.Forms.Design.SelectionRules.Visible Or
                        Windows.Forms.Design.SelectionRules.Moveable Or
                        Windows.Forms.Design.SelectionRules.BottomSizeable Or
                        Windows.Forms.Design.SelectionRules.TopSizeable
                Else
                    rules = Windows.Forms.Design.SelectionRules.Visible Or
                        Windows.Forms.Design.SelectionRules.Moveable Or
                        Windows.Forms.Design.SelectionRules.BottomSizeable Or
                        Windows.Forms.Design.SelectionRules.TopSizeable Or
                        Windows.Forms.Design.SelectionRules.LeftSizeable Or
                        Windows.Forms.Design.SelectionRules.RightSizeable
                End If
            End If

            Return rules
        End Get

    End Property

End Class

End Namespace
