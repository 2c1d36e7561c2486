' Stand-in for the grid vendor's Infragistics.Win.UltraWinScrollBar: the state of a scroll bar
' (range, position, Scroll event) and the element that draws it and lets the user scroll.
Namespace Infragistics.Win.UltraWinScrollBar

    ' Value runs from Minimum to Maximum; the user can scroll it up to Maximum - LargeChange + 1.
    Public Class ScrollBarInfo
        Implements IDisposable

        Private ReadOnly orientationValue As Orientation
        Private minimumValue, valueValue As Integer
        Private maximumValue As Integer = 100
        Private smallChangeValue As Integer = 1
        Private largeChangeValue As Integer = 10
        Private visibleValue As Boolean = True
        Private thumbDrag As Boolean
        Private valueAtDragStart As Integer
        Private cancelled As Boolean

        Public Event Scroll As ScrollEventHandler
        Friend Event Changed As EventHandler

        Public Sub New(control As Control, orientation As Orientation, scrollBarLook As Object)
            orientationValue = orientation
            Me.ScrollBarLook = scrollBarLook
        End Sub

        Public ReadOnly Property Orientation As Orientation
            Get
                Return orientationValue
            End Get
        End Property

        ' Look settings of the owner, kept with the bar.
        Public Property ScrollBarLook As Object

        ' Whether the owner's scrolling takes priority over painting while the thumb is dragged.
        Public Property PriorityScrolling As Boolean

        ' Draw disabled and ignore the mouse when the whole range fits in one page.
        Public Property AutoDisable As Boolean

        Public Property Minimum As Integer
            Get
                Return minimumValue
            End Get
            Set(value As Integer)
                minimumValue = value
                If maximumValue < value Then maximumValue = value
                Me.Value = valueValue
                RaiseEvent Changed(Me, EventArgs.Empty)
            End Set
        End Property

        Public Property Maximum As Integer
            Get
                Return maximumValue
            End Get
            Set(value As Integer)
                maximumValue = value
                If minimumValue > value Then minimumValue = value
                Me.Value = valueValue
                RaiseEvent Changed(Me, EventArgs.Empty)
            End Set
        End Property

        Public Property SmallChange As Integer
            Get
                Return smallChangeValue
            End Get
            Set(value As Integer)
                smallChangeValue = Math.Max(0, value)
            End Set
        End Property

        Public Property LargeChange As Integer
            Get
                Return largeChangeValue
            End Get
            Set(value As Integer)
                largeChangeValue = Math.Max(0, value)
                RaiseEvent Changed(Me, EventArgs.Empty)
            End Set
        End Property

        Public Property Value As Integer
            Get
                Return valueValue
            End Get
            Set(value As Integer)
                value = Math.Max(minimumValue, Math.Min(maximumValue, value))
                If value = valueValue Then Return
                valueValue = value
                RaiseEvent Changed(Me, EventArgs.Empty)
            End Set
        End Property

        Friend ReadOnly Property MaxScrollValue As Integer
            Get
                Return Math.Max(minimumValue, maximumValue - Math.Max(1, largeChangeValue) + 1)
            End Get
        End Property

        Public ReadOnly Property Enabled As Boolean
            Get
                Return Not Me.AutoDisable OrElse maximumValue - minimumValue + 1 > largeChangeValue
            End Get
        End Property

        Public ReadOnly Property Visible As Boolean
            Get
                Return visibleValue
            End Get
        End Property

        Public Sub Show()
            visibleValue = True
            RaiseEvent Changed(Me, EventArgs.Empty)
        End Sub

        Public Sub Hide()
            visibleValue = False
            Me.CancelScroll(False)
            RaiseEvent Changed(Me, EventArgs.Empty)
        End Sub

        Public ReadOnly Property IsThumbInDrag As Boolean
            Get
                Return thumbDrag
            End Get
        End Property

        ' Stops the scroll operation in progress (thumb drag, repeating button); restoreValue puts
        ' back the value a thumb drag started from.
        Public Sub CancelScroll(restoreValue As Boolean)
            cancelled = True
            If thumbDrag AndAlso restoreValue Then Me.Value = valueAtDragStart
            thumbDrag = False
            RaiseEvent Changed(Me, EventArgs.Empty)
        End Sub

        Friend ReadOnly Property IsCancelled As Boolean
            Get
                Return cancelled
            End Get
        End Property

        Friend Sub BeginOperation(dragThumb As Boolean)
            cancelled = False
            thumbDrag = dragThumb
            valueAtDragStart = valueValue
        End Sub

        Friend Sub EndThumbDrag()
            thumbDrag = False
        End Sub

        ' Raises Scroll with the proposed value (kept within range); the handlers' NewValue is taken.
        Friend Sub PerformScroll(type As ScrollEventType, newValue As Integer)
            newValue = Math.Max(minimumValue, Math.Min(Me.MaxScrollValue, newValue))
            Dim e As New ScrollEventArgs(type, valueValue, newValue, If(orientationValue = Orientation.Vertical, ScrollOrientation.VerticalScroll, ScrollOrientation.HorizontalScroll))
            RaiseEvent Scroll(Me, e)
            Me.Value = e.NewValue
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            Me.CancelScroll(False)
        End Sub
    End Class

    ' Draws a ScrollBarInfo (arrows, track, thumb) and scrolls it with the mouse.
    Public Class ScrollBarUIElement
        Inherits UIElement

        Private Enum Part
            None
            ArrowDecrement
            ArrowIncrement
            TrackDecrement
            TrackIncrement
            Thumb
        End Enum

        Private info As ScrollBarInfo
        Private pressed As Part
        Private dragOffset As Integer
        Private repeatTimer As Timer

        Public Sub New(parent As UIElement, scrollBarInfo As ScrollBarInfo)
            MyBase.New(parent)
            Me.Reset(scrollBarInfo)
        End Sub

        Public Sub Reset(scrollBarInfo As ScrollBarInfo)
            If info IsNot Nothing Then RemoveHandler info.Changed, AddressOf OnInfoChanged
            info = scrollBarInfo
            If info IsNot Nothing Then AddHandler info.Changed, AddressOf OnInfoChanged
            Me.Invalidate()
        End Sub

        Private Sub OnInfoChanged(sender As Object, e As EventArgs)
            If Not Me.Disposed Then Me.Invalidate()
        End Sub

        Private ReadOnly Property Vertical As Boolean
            Get
                Return info Is Nothing OrElse info.Orientation = Orientation.Vertical
            End Get
        End Property

        Private ReadOnly Property Usable As Boolean
            Get
                Return info IsNot Nothing AndAlso info.Enabled AndAlso Me.Enabled AndAlso info.Maximum > info.Minimum
            End Get
        End Property

        ' Bounds of the parts along the bar: arrows, track and thumb.
        Private Sub GetParts(ByRef arrow1 As Rectangle, ByRef arrow2 As Rectangle, ByRef track As Rectangle, ByRef thumb As Rectangle)
            Dim r As Rectangle = Me.Rect
            Dim length As Integer = If(Me.Vertical, r.Height, r.Width)
            Dim arrow As Integer = Math.Min(If(Me.Vertical, SystemInformation.VerticalScrollBarArrowHeight, SystemInformation.HorizontalScrollBarArrowWidth), length \ 2)
            If Me.Vertical Then
                arrow1 = New Rectangle(r.X, r.Y, r.Width, arrow)
                arrow2 = New Rectangle(r.X, r.Bottom - arrow, r.Width, arrow)
                track = New Rectangle(r.X, r.Y + arrow, r.Width, Math.Max(0, r.Height - 2 * arrow))
            Else
                arrow1 = New Rectangle(r.X, r.Y, arrow, r.Height)
                arrow2 = New Rectangle(r.Right - arrow, r.Y, arrow, r.Height)
                track = New Rectangle(r.X + arrow, r.Y, Math.Max(0, r.Width - 2 * arrow), r.Height)
            End If
            thumb = Rectangle.Empty
            If Not Me.Usable Then Return
            Dim trackLength As Integer = If(Me.Vertical, track.Height, track.Width)
            Dim range As Integer = info.Maximum - info.Minimum + 1
            Dim thumbLength As Integer = Math.Max(8, CInt(CLng(trackLength) * Math.Max(1, info.LargeChange) \ Math.Max(1, range)))
            If thumbLength >= trackLength Then Return
            Dim span As Integer = info.MaxScrollValue - info.Minimum
            Dim offset As Integer = If(span <= 0, 0, CInt(CLng(trackLength - thumbLength) * (Math.Min(info.Value, info.MaxScrollValue) - info.Minimum) \ span))
            thumb = If(Me.Vertical, New Rectangle(track.X, track.Y + offset, track.Width, thumbLength), New Rectangle(track.X + offset, track.Y, thumbLength, track.Height))
        End Sub

        Private Function HitTest(point As Point) As Part
            Dim a1, a2, track, thumb As Rectangle
            Me.GetParts(a1, a2, track, thumb)
            If a1.Contains(point) Then Return Part.ArrowDecrement
            If a2.Contains(point) Then Return Part.ArrowIncrement
            If thumb.Contains(point) Then Return Part.Thumb
            If track.Contains(point) AndAlso Not thumb.IsEmpty Then
                Return If(If(Me.Vertical, point.Y < thumb.Top, point.X < thumb.Left), Part.TrackDecrement, Part.TrackIncrement)
            End If
            Return Part.None
        End Function

        Protected Overrides Sub DrawForeground(ByRef drawParams As UIElementDrawParams)
            Dim a1, a2, track, thumb As Rectangle
            Me.GetParts(a1, a2, track, thumb)
            Dim g As Graphics = drawParams.Graphics
            Dim usable As Boolean = Me.Usable
            If track.Width > 0 AndAlso track.Height > 0 Then g.FillRectangle(drawParams.GetBrush(SystemColors.ScrollBar), track)
            Dim state As ButtonState = If(usable, ButtonState.Normal, ButtonState.Inactive)
            If a1.Width > 0 AndAlso a1.Height > 0 Then ControlPaint.DrawScrollButton(g, a1, If(Me.Vertical, ScrollButton.Up, ScrollButton.Left), If(pressed = Part.ArrowDecrement, ButtonState.Pushed, state))
            If a2.Width > 0 AndAlso a2.Height > 0 Then ControlPaint.DrawScrollButton(g, a2, If(Me.Vertical, ScrollButton.Down, ScrollButton.Right), If(pressed = Part.ArrowIncrement, ButtonState.Pushed, state))
            If Not thumb.IsEmpty Then ControlPaint.DrawButton(g, thumb, ButtonState.Normal)
        End Sub

        Private Sub Step1(part As Part)
            If info Is Nothing Then Return
            Select Case part
                Case Part.ArrowDecrement : info.PerformScroll(ScrollEventType.SmallDecrement, info.Value - info.SmallChange)
                Case Part.ArrowIncrement : info.PerformScroll(ScrollEventType.SmallIncrement, info.Value + info.SmallChange)
                Case Part.TrackDecrement : info.PerformScroll(ScrollEventType.LargeDecrement, info.Value - info.LargeChange)
                Case Part.TrackIncrement : info.PerformScroll(ScrollEventType.LargeIncrement, info.Value + info.LargeChange)
            End Select
        End Sub

        Protected Overrides Function OnMouseDown(e As MouseEventArgs, adjustableArea As Boolean, ByRef captureMouseForElement As UIElement) As Boolean
            If e.Button <> MouseButtons.Left OrElse Not Me.Usable Then Return True
            pressed = Me.HitTest(e.Location)
            If pressed = Part.None Then Return True
            captureMouseForElement = Me
            info.BeginOperation(pressed = Part.Thumb)
            If pressed = Part.Thumb Then
                Dim a1, a2, track, thumb As Rectangle
                Me.GetParts(a1, a2, track, thumb)
                dragOffset = If(Me.Vertical, e.Y - thumb.Top, e.X - thumb.Left)
            Else
                Me.Step1(pressed)
                If repeatTimer Is Nothing Then
                    repeatTimer = New Timer()
                    AddHandler repeatTimer.Tick, AddressOf OnRepeat
                End If
                repeatTimer.Interval = 400
                repeatTimer.Start()
            End If
            Me.Invalidate()
            Return True
        End Function

        Private Sub OnRepeat(sender As Object, e As EventArgs)
            repeatTimer.Interval = 50
            If info Is Nothing OrElse info.IsCancelled OrElse pressed = Part.None Then
                repeatTimer.Stop()
                Return
            End If
            ' The track repeats only while the thumb has not reached the mouse.
            Dim c As Control = Me.Control
            If (pressed = Part.TrackDecrement OrElse pressed = Part.TrackIncrement) AndAlso c IsNot Nothing AndAlso
                Me.HitTest(Me.ControlElement.DisplayControlOrOwner.PointToClient(Control.MousePosition)) <> pressed Then Return
            Me.Step1(pressed)
        End Sub

        Protected Overrides Sub OnMouseMove(e As MouseEventArgs)
            If pressed <> Part.Thumb OrElse info Is Nothing OrElse Not info.IsThumbInDrag Then Return
            Dim a1, a2, track, thumb As Rectangle
            Me.GetParts(a1, a2, track, thumb)
            If thumb.IsEmpty Then Return
            Dim trackLength As Integer = If(Me.Vertical, track.Height - thumb.Height, track.Width - thumb.Width)
            Dim pos As Integer = If(Me.Vertical, e.Y - dragOffset - track.Top, e.X - dragOffset - track.Left)
            Dim span As Integer = info.MaxScrollValue - info.Minimum
            Dim newValue As Integer = info.Minimum + If(trackLength <= 0, 0, CInt(CLng(Math.Max(0, Math.Min(trackLength, pos))) * span \ trackLength))
            If newValue <> info.Value Then info.PerformScroll(ScrollEventType.ThumbTrack, newValue)
        End Sub

        Protected Overrides Function OnMouseUp(e As MouseEventArgs) As Boolean
            If repeatTimer IsNot Nothing Then repeatTimer.Stop()
            Dim wasPressed As Part = pressed
            pressed = Part.None
            If info IsNot Nothing AndAlso wasPressed <> Part.None AndAlso Not info.IsCancelled Then
                If wasPressed = Part.Thumb Then
                    info.EndThumbDrag()
                    info.PerformScroll(ScrollEventType.ThumbPosition, info.Value)
                End If
                info.PerformScroll(ScrollEventType.EndScroll, info.Value)
            ElseIf info IsNot Nothing Then
                info.EndThumbDrag()
            End If
            Me.Invalidate()
            Return True
        End Function

        Protected Overrides Sub OnCaptureAborted()
            If repeatTimer IsNot Nothing Then repeatTimer.Stop()
            pressed = Part.None
            If info IsNot Nothing Then info.CancelScroll(True)
        End Sub

        Protected Overrides Sub OnDispose()
            If repeatTimer IsNot Nothing Then repeatTimer.Dispose()
            If info IsNot Nothing Then RemoveHandler info.Changed, AddressOf OnInfoChanged
        End Sub
    End Class

End Namespace
