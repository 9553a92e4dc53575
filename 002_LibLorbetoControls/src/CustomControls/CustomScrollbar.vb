Imports System.Drawing.Drawing2D
Imports System.ComponentModel

Namespace CustomControls

''' <summary>
''' The vertical twin of CustomScrollbarH, with what ListControl uses of it: the skin images, the
''' range properties, ValueChanged, SendKeyUp and SetBarBG.
''' </summary>
Public Class CustomScrollbar

    Inherits UserControl

    ''' <summary>
    ''' Raised from KeyUp for the Up and Down keys only.
    ''' </summary>
    Event SendKeyUp(sender As Object, e As KeyEventArgs)
    ''' <summary>
    ''' Raised when the user moves the value by arrow, channel or drag; setting Value in code does
    ''' not raise it.
    ''' </summary>
    Public Event ValueChanged As EventHandler

    ''' <summary>
    ''' In pixels; the thumb is never drawn shorter than this, and it is also part of MinimumSize.
    ''' </summary>
    Private Const MinThumbHeight As Integer = 56

    ''' <summary>
    ''' Painted over the clip area as the last step of OnPaint; Color.Empty is fully transparent, so
    ''' nothing shows until SetBarBG replaces the brush.
    ''' </summary>
    Private ThumbBrush As New SolidBrush(Color.Empty)

    Protected moChannelColor As Color = Color.FromArgb(90, 90, 90)
    Protected moUpArrowImage As Image = Nothing
    Protected moDownArrowImage As Image = Nothing

    Protected moThumbTopImage As Image = Nothing
    Protected moThumbTopSpanImage As Image = Nothing
    Protected moThumbBottomImage As Image = Nothing
    Protected moThumbBottomSpanImage As Image = Nothing
    Protected moThumbMiddleImage As Image = Nothing

    ''' <summary>
    ''' LargeChange is both the page step and the thumb's share of the track; together with
    ''' SmallChange it sets the highest reachable Value.
    ''' </summary>
    Protected moLargeChange As Integer = 10
    Protected moSmallChange As Integer = 1
    Protected moMinimum As Integer = 0
    Protected moMaximum As Integer = 100
    Protected moValue As Integer = 0
    ''' <summary>
    ''' The grab offset, in pixels from the top of the thumb, kept so the thumb does not jump to the
    ''' cursor when a drag starts.
    ''' </summary>
    Private nClickPoint As Integer
    ''' <summary>
    ''' The thumb's top in pixels, counted from the bottom edge of the up arrow, from 0 up to
    ''' GetPixelRange.
    ''' </summary>
    Protected moThumbTop As Integer = 0

    ''' <summary>
    ''' True from a press on the thumb until the mouse button is let go; MouseMove drags only while
    ''' it is set.
    ''' </summary>
    Private moThumbHeld As Boolean = False

    Public Sub New()
        ' The track and thumb sizes depend on Height, so the bar repaints on every resize;
        ' AllPaintingInWmPaint and DoubleBuffer keep that from flickering.
        SetStyle(ControlStyles.ResizeRedraw, True)
        SetStyle(ControlStyles.AllPaintingInWmPaint, True)
        SetStyle(ControlStyles.DoubleBuffer, True)

        ' The images must be set before the Width and MinimumSize lines below, which read them.
        UpArrowImage = My.Resources.uparrow
        DownArrowImage = My.Resources.downarrow
        ThumbTopImage = My.Resources.thumbsideT
        ThumbTopSpanImage = My.Resources.thumbspanT
        ThumbMiddleImage = My.Resources.thumbmiddleTB
        ThumbBottomSpanImage = My.Resources.thumbspanB
        ThumbBottomImage = My.Resources.thumbsideB

        ' Room for both arrows and one thumb.
        Width = UpArrowImage.Width
        ' For example, with arrows 16 pixels high the bar cannot be made shorter than 16 + 16 + 56
        ' = 88 pixels.
        MinimumSize = New Size(UpArrowImage.Width, UpArrowImage.Height + DownArrowImage.Height + MinThumbHeight)
    End Sub

    ''' <summary>
    ''' Sets the channel color together with the tint overlay and repaints.
    ''' </summary>
    Public Sub SetBarBG(NewBG As Color)
        moChannelColor = NewBG
        ' The field owns the brush, so the old one is disposed before it is replaced.
        ThumbBrush.Dispose()
        ' An alpha of 120 out of 255 keeps the overlay partly see-through.
        ThumbBrush = New SolidBrush(Color.FromArgb(120, moChannelColor))
        Invalidate()
    End Sub

    <Category("Behavior")>
    Public Property LargeChange() As Integer
        Get
            Return moLargeChange
        End Get
        Set(value As Integer)
            ' These setters only store the value and repaint; the thumb keeps its place until
            ' Value is next set or changed.
            moLargeChange = value
            Invalidate()
        End Set
    End Property

    <Category("Behavior")>
    Public Property SmallChange() As Integer
        Get
            Return moSmallChange
        End Get
        Set(value As Integer)
            moSmallChange = value
            Invalidate()
        End Set
    End Property

    <Category("Behavior")>
    Public Property Minimum() As Integer
        Get
            Return moMinimum
        End Get
        Set(value As Integer)
            moMinimum = value
            Invalidate()
        End Set
    End Property

    <Category("Behavior")>
    Public Property Maximum() As Integer
        Get
            Return moMaximum
        End Get
        Set(value As Integer)
            moMaximum = value
            Invalidate()
        End Set
    End Property

    ''' <summary>
    ''' Clamps to [Minimum, real range] and repositions the thumb without raising ValueChanged, as
    ''' in CustomScrollbarH.
    ''' </summary>
    <Category("Behavior")>
    Public Property Value() As Integer
        Get
            Return moValue
        End Get
        Set(val As Integer)
            ' With the defaults the real range is 91, so a Value of 150 becomes 91 and a Value of
            ' -5 becomes 0.
            moValue = Math.Max(Minimum, Math.Min(val, GetRealRange()))
            ' The thumb is moved to match the new value, but ValueChanged is not raised.
            SetThumbTop()
            Invalidate()
        End Set
    End Property

    <Category("Skin")>
    Public Property ChannelColor() As Color
        Get
            Return moChannelColor
        End Get
        Set
            ' Unlike SetBarBG, this neither rebuilds ThumbBrush nor repaints.
            moChannelColor = Value
        End Set
    End Property

    <Category("Skin")>
    Public Property UpArrowImage() As Image
        Get
            Return moUpArrowImage
        End Get
        Set
            moUpArrowImage = Value
        End Set
    End Property

    <Category("Skin")>
    Public Property DownArrowImage() As Image
        Get
            Return moDownArrowImage
        End Get
        Set
            moDownArrowImage = Value
        End Set
    End Property

    <Category("Skin")>
    Public Property ThumbTopImage() As Image
        Get
            Return moThumbTopImage
        End Get
        Set
            moThumbTopImage = Value
        End Set
    End Property

    <Category("Skin")>
    Public Property ThumbTopSpanImage() As Image
        Get
            Return moThumbTopSpanImage
        End Get
        Set
            moThumbTopSpanImage = Value
        End Set
    End Property

    <Category("Skin")>
    Public Property ThumbBottomImage() As Image
        Get
            Return moThumbBottomImage
        End Get
        Set
            moThumbBottomImage = Value
        End Set
    End Property

    <Category("Skin")>
    Public Property ThumbBottomSpanImage() As Image
        Get
            Return moThumbBottomSpanImage
        End Get
        Set
            moThumbBottomSpanImage = Value
        End Set
    End Property

    <Category("Skin")>
    Public Property ThumbMiddleImage() As Image
        Get
            Return moThumbMiddleImage
        End Get
        Set
            moThumbMiddleImage = Value
        End Set
    End Property

    ''' <summary>
    ''' Thumb height scales as LargeChange / Maximum of the track, at least MinThumbHeight.
    ''' </summary>
    Private Function CalcThumbHeight() As Integer
        ' Returning 0 here avoids a division by zero below; this early return skips the
        ' MinThumbHeight floor.
        If (moMaximum = 0) Then
            Return 0
        End If
        Dim trackHeight As Integer = GetTrackHeight()
        ' For example, LargeChange 10, Maximum 100 and a 200-pixel track give 20 pixels, which is
        ' raised to 56; a ratio above 1 is capped at the track height.
        Dim thumbHeight As Integer = Math.Min(CInt((LargeChange / moMaximum) * trackHeight), trackHeight)
        Return Math.Max(thumbHeight, MinThumbHeight)
    End Function

    ''' <summary>
    ''' Highest reachable Value: Maximum minus (LargeChange - SmallChange), as in CustomScrollbarH.
    ''' </summary>
    Private Function GetRealRange() As Integer
        ' With the defaults this is 100 - (10 - 1) = 91.
        Return moMaximum - (LargeChange - SmallChange)
    End Function

    Private Function GetTrackHeight() As Integer
        ' For example, a height of 300 with two 16-pixel arrows gives 300 - 32 + 1 = 269.
        Return Me.Height - (UpArrowImage.Height + DownArrowImage.Height) + 1
    End Function

    Private Function GetPixelRange() As Integer
        ' The distance the thumb's top can travel.
        Return GetTrackHeight() - CalcThumbHeight()
    End Function

    Private Sub SetThumbTop()
        Dim nThumbRange As Integer = GetRealRange()
        If nThumbRange <> 0 Then
            ' Value maps to pixels in proportion: a Value of 45 out of 91, with a 200-pixel range,
            ' gives 98.9, which is stored as 99.
            moThumbTop = CSng(moValue) / nThumbRange * GetPixelRange()
        Else
            ' With no range the thumb stays at the top, and there is no division by zero.
            moThumbTop = 0
        End If
    End Sub

    Protected Overrides Sub OnPaint(e As PaintEventArgs)
        ' Nearest-neighbour scaling keeps the stretched skin images sharp instead of blurred.
        e.Graphics.InterpolationMode = InterpolationMode.NearestNeighbor
        e.Graphics.DrawImage(UpArrowImage, New Rectangle(0, 0, Me.Width, UpArrowImage.Height))
        Using ChannelBrush As New SolidBrush(moChannelColor)
            ' The down arrow is drawn later, so it covers any part of this fill that reaches into
            ' its area.
            e.Graphics.FillRectangle(ChannelBrush, New Rectangle(0, UpArrowImage.Height, Me.Width, Me.Height - DownArrowImage.Height))
        End Using

        ' The thumb: caps at both ends, the middle piece, and the two spans sharing what is left.
        Dim spanLength As Integer = (CalcThumbHeight() - (ThumbMiddleImage.Height + ThumbTopImage.Height + ThumbBottomImage.Height)) / 2
        ' The thumb's pieces are stacked from this y downward, and each piece pushes it further
        ' down.
        Dim cTotal As Integer = moThumbTop + UpArrowImage.Height
        ' Each span gets half of what the caps and the middle leave: a 56-pixel thumb with a
        ' 10-pixel middle and 6-pixel caps gives spans of (56 - 22) / 2 = 17. Each piece is drawn
        ' one pixel in from both sides.
        For Each Piece As KeyValuePair(Of Image, Integer) In {New KeyValuePair(Of Image, Integer)(ThumbTopImage, ThumbTopImage.Height),
                                                              New KeyValuePair(Of Image, Integer)(ThumbTopSpanImage, spanLength),
                                                              New KeyValuePair(Of Image, Integer)(ThumbMiddleImage, ThumbMiddleImage.Height),
                                                              New KeyValuePair(Of Image, Integer)(ThumbBottomSpanImage, spanLength),
                                                              New KeyValuePair(Of Image, Integer)(ThumbBottomImage, ThumbBottomImage.Height)}
            e.Graphics.DrawImage(Piece.Key, New Rectangle(1, cTotal, Me.Width - 2, Piece.Value))
            cTotal += Piece.Value
        Next

        ' It is drawn after the channel and the thumb, so it stays on top of both.
        e.Graphics.DrawImage(DownArrowImage, New Rectangle(0, Me.Height - DownArrowImage.Height, Me.Width, DownArrowImage.Height))
        ' The tint covers the whole area being repainted, arrows and thumb included.
        e.Graphics.FillRectangle(ThumbBrush, e.ClipRectangle)
    End Sub

    ''' <summary>
    ''' A press on the thumb grabs it; the arrows step by SmallChange and the channel either side of
    ''' the thumb pages by LargeChange.
    ''' </summary>
    Private Sub CustomScrollbar_MouseDown(sender As Object, e As MouseEventArgs) Handles Me.MouseDown
        ' This is the same y at which OnPaint drew the thumb.
        Dim cTotal As Integer = moThumbTop + UpArrowImage.Height
        ' The offset of the press inside the thumb is kept for MouseMove.
        If e.Y >= cTotal AndAlso e.Y < cTotal + CalcThumbHeight() Then
            nClickPoint = e.Y - cTotal
            moThumbHeld = True
        ElseIf GetRealRange() > 0 Then
            If e.Y < UpArrowImage.Height Then
                ' The arrows are tested first; after that, the thumb's top decides whether the
                ' press fell above it (page up) or below it (page down).
                PerformChange(-SmallChange)
            ElseIf e.Y >= Me.Height - DownArrowImage.Height Then
                PerformChange(SmallChange)
            ElseIf e.Y < cTotal Then
                PerformChange(-LargeChange)
            Else
                PerformChange(LargeChange)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Moves Value by Amount, clamped to [0, real range], and raises ValueChanged when it moved.
    ''' </summary>
    Private Sub PerformChange(Amount As Integer)
        Dim oldValue As Integer = moValue
        ' For example, from 88 a LargeChange of 10 gives 98, which is clamped to 91 and raises
        ' ValueChanged; a further click leaves 91 unchanged, so there is no event and no repaint.
        moValue = Math.Max(0, Math.Min(moValue + Amount, GetRealRange()))
        If oldValue <> moValue Then
            SetThumbTop()
            RaiseEvent ValueChanged(Me, New EventArgs())
            Invalidate()
        End If
    End Sub

    Private Sub CustomScrollbar_MouseUp(sender As Object, e As MouseEventArgs) Handles Me.MouseUp
        ' Letting go ends the drag; Value stays where the drag left it.
        moThumbHeld = False
    End Sub

    ''' <summary>
    ''' The thumb follows the cursor minus the grab offset, clamped to the track, and Value is
    ''' derived from where it stands.
    ''' </summary>
    Private Sub CustomScrollbar_MouseMove(sender As Object, e As MouseEventArgs) Handles Me.MouseMove
        ' Taken once, then used for both the clamp and the conversion.
        Dim pixelRange As Integer = GetPixelRange()
        ' The pixelRange test avoids a division by zero when the thumb fills the whole track.
        If moThumbHeld AndAlso GetRealRange() > 0 AndAlso pixelRange > 0 Then
            ' For example, with a 16-pixel up arrow and a grab 10 pixels into the thumb, a cursor
            ' at y 126 puts the top at 126 - 26 = 100.
            moThumbTop = Math.Max(0, Math.Min(e.Y - (UpArrowImage.Height + nClickPoint), pixelRange))
            ' This is the inverse of SetThumbTop: 100 / 200 * 91 = 45.5, which is stored as 46.
            moValue = CSng(moThumbTop) / pixelRange * GetRealRange()
            ' It is raised on every move while the thumb is held, even when Value has not changed.
            RaiseEvent ValueChanged(Me, New EventArgs())
            Invalidate()
        End If
    End Sub

    ''' <summary>
    ''' Up and down keys are handed to the owner, which moves its focused row.
    ''' </summary>
    Private Sub CustomScrollbar_KeyUp(sender As Object, e As KeyEventArgs) Handles Me.KeyUp
        ' Other keys are not passed on.
        If e.KeyCode = Keys.Up Or e.KeyCode = Keys.Down Then RaiseEvent SendKeyUp(Me, e)
    End Sub

End Class

End Namespace
