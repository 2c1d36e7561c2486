' Stand-in for the grid vendor's Infragistics.Win base library: the element at the root of a
' control (paints the tree, routes mouse, cursor and key actions to the elements) and the elements
' the user can resize by dragging their right or bottom border.
Imports System.Drawing.Drawing2D

Namespace Infragistics.Win

    Public Class ControlUIElementBase
        Inherits UIElement

        Private ReadOnly displayControl As Control
        Private ReadOnly ownerControlValue As Control
        Private captureElementValue As UIElement
        Private mouseDownElement As UIElement
        Private elementsUnderMouse As New List(Of UIElement)
        Private syncMouseEnterSuspended As Integer
        Private hoverTimer As Timer
        ' Resizing by dragging.
        Private adjusting As AdjustableUIElement
        Private adjustStart As Point
        Private adjustDelta As Point
        Private adjustLeftRight As Boolean
        Private adjustRange As UIElementAdjustmentRangeParams

        Public Sub New(control As Control, owner As Control)
            Me.New(control, owner, True)
        End Sub

        ' control is the window the tree is drawn in; owner the control it belongs to (Control of
        ' every element). An UltraControlBase routes its own events (ControlUIElement); for any
        ' other control the element hooks them when hookEvents is set.
        Public Sub New(control As Control, owner As Control, hookEvents As Boolean)
            MyBase.New(Nothing)
            displayControl = control
            ownerControlValue = If(owner, control)
            If hookEvents AndAlso control IsNot Nothing AndAlso Not TypeOf control Is UltraControlBase Then
                AddHandler control.Paint, Sub(s, e) Me.ProcessPaint(e)
                AddHandler control.Resize, Sub(s, e) Me.Rect = control.ClientRectangle
                AddHandler control.MouseDown, Sub(s, e) Me.ProcessMouseDown(e)
                AddHandler control.MouseUp, Sub(s, e) Me.ProcessMouseUp(e)
                AddHandler control.MouseMove, Sub(s, e) Me.ProcessMouseMove(e)
                AddHandler control.MouseLeave, Sub(s, e) Me.ProcessMouseLeave()
                AddHandler control.DoubleClick, Sub(s, e) Me.ProcessDoubleClick()
                AddHandler control.KeyDown, Sub(s, e) Me.ProcessKeyDown(e)
                AddHandler control.LostFocus, Sub(s, e) Me.ProcessCaptureLost()
            End If
        End Sub

        Friend ReadOnly Property OwnerControl As Control
            Get
                Return ownerControlValue
            End Get
        End Property

        Friend ReadOnly Property DisplayControlOrOwner As Control
            Get
                Return If(displayControl, ownerControlValue)
            End Get
        End Property

        Friend ReadOnly Property InternalKeyActionMappings As KeyActionMappingsBase
            Get
                Return Me.KeyActionMappings
            End Get
        End Property

        Friend ReadOnly Property InternalCurrentState As Long
            Get
                Return Me.CurrentState
            End Get
        End Property

        Friend ReadOnly Property CaptureElement As UIElement
            Get
                Return captureElementValue
            End Get
        End Property

        Public Overridable ReadOnly Property IsPrint As Boolean
            Get
                Return False
            End Get
        End Property

        Protected Overridable ReadOnly Property KeyActionMappings As KeyActionMappingsBase
            Get
                Return Nothing
            End Get
        End Property

        Protected Overridable ReadOnly Property CurrentState As Long
            Get
                Return 0
            End Get
        End Property

        Protected Overridable Function PerformKeyAction(actionCode As [Enum], shiftKeyDown As Boolean, ctlKeyDown As Boolean) As Boolean
            Return False
        End Function

        ' Called before a mouse down is routed; True swallows it.
        Protected Overridable Function OnPreMouseDown(ByRef msgInfo As MouseMessageInfo) As Boolean
            Return False
        End Function

        Protected Sub SuspendSyncMouseEnter()
            syncMouseEnterSuspended += 1
        End Sub

        Protected Sub ResumeSyncMouseEnter()
            If syncMouseEnterSuspended > 0 Then syncMouseEnterSuspended -= 1
        End Sub

        Protected ReadOnly Property IsSyncMouseEnterSuspended As Boolean
            Get
                Return syncMouseEnterSuspended > 0
            End Get
        End Property

        Friend Sub InvalidateArea(r As Rectangle)
            If displayControl IsNot Nothing AndAlso displayControl.IsHandleCreated AndAlso Not Me.IsPrint Then displayControl.Invalidate(r)
        End Sub

#Region "Routing"

        Friend Sub ProcessPaint(e As PaintEventArgs)
            If displayControl IsNot Nothing AndAlso Me.Rect <> displayControl.ClientRectangle Then Me.Rect = displayControl.ClientRectangle
            Me.Draw(e.Graphics, e.ClipRectangle, False, AlphaBlendMode.Optimized)
        End Sub

        ' The innermost adjustable element (element or an ancestor) whose border is at point.
        Private Shared Function FindAdjustable(element As UIElement, point As Point) As AdjustableUIElement
            While element IsNot Nothing
                Dim adj As AdjustableUIElement = TryCast(element, AdjustableUIElement)
                If adj IsNot Nothing AndAlso (adj.SupportsLeftRightAdjustmentsFromPoint(point) OrElse adj.SupportsUpDownAdjustmentsFromPoint(point)) Then Return adj
                element = element.Parent
            End While
            Return Nothing
        End Function

        Friend Sub ProcessMouseDown(e As MouseEventArgs)
            StopHover()
            Dim info As New MouseMessageInfo(e)
            If Me.OnPreMouseDown(info) Then Return
            Dim element As UIElement = Me.ElementFromPoint(e.Location)
            mouseDownElement = element
            If element Is Nothing Then Return
            Dim adj As AdjustableUIElement = FindAdjustable(element, e.Location)
            Dim capture As UIElement = Nothing
            Dim handled As Boolean = element.InternalMouseDown(e, adj IsNot Nothing, capture)
            If adj IsNot Nothing AndAlso e.Button = MouseButtons.Left AndAlso Not handled Then
                Me.StartAdjustment(adj, e.Location)
            ElseIf capture IsNot Nothing Then
                captureElementValue = capture
            End If
        End Sub

        Friend Sub ProcessMouseMove(e As MouseEventArgs)
            If adjusting IsNot Nothing Then
                Dim d As Point = Point.Empty
                If adjustLeftRight Then
                    d.X = Math.Max(adjustRange.maxDeltaLeft, Math.Min(adjustRange.maxDeltaRight, e.X - adjustStart.X))
                Else
                    d.Y = Math.Max(adjustRange.maxDeltaUp, Math.Min(adjustRange.maxDeltaDown, e.Y - adjustStart.Y))
                End If
                If d <> adjustDelta Then
                    Me.InvalidateArea(Me.AdjustmentBarRect())
                    adjustDelta = d
                    Me.InvalidateArea(Me.AdjustmentBarRect())
                End If
                Return
            End If
            If captureElementValue IsNot Nothing Then
                captureElementValue.InternalMouseMove(e)
                Return
            End If
            Dim element As UIElement = Me.ElementFromPoint(e.Location)
            Me.UpdateElementsUnderMouse(element, e.Location)
            If element IsNot Nothing Then element.InternalMouseMove(e)
            Me.RestartHover()
        End Sub

        Friend Sub ProcessMouseUp(e As MouseEventArgs)
            If adjusting IsNot Nothing Then
                Dim adj As AdjustableUIElement = adjusting
                Me.InvalidateArea(Me.AdjustmentBarRect())
                adjusting = Nothing
                If adjustDelta <> Point.Empty Then adj.ApplyAdjustment(adjustDelta)
                Return
            End If
            If captureElementValue IsNot Nothing Then
                Dim c As UIElement = captureElementValue
                captureElementValue = Nothing
                mouseDownElement = Nothing
                c.InternalMouseUp(e)
                Return
            End If
            Dim element As UIElement = Me.ElementFromPoint(e.Location)
            Dim downElement As UIElement = mouseDownElement
            mouseDownElement = Nothing
            If element Is Nothing Then Return
            element.InternalMouseUp(e)
            If element Is downElement AndAlso e.Button = MouseButtons.Left Then element.InternalClick()
        End Sub

        Friend Sub ProcessDoubleClick()
            If displayControl Is Nothing Then Return
            Dim pt As Point = displayControl.PointToClient(Control.MousePosition)
            Dim element As UIElement = Me.ElementFromPoint(pt)
            If element Is Nothing Then Return
            Dim adj As AdjustableUIElement = FindAdjustable(element, pt)
            If adj IsNot Nothing Then adj.InternalDoubleClick(True) Else element.InternalDoubleClick(False)
        End Sub

        Friend Sub ProcessMouseLeave()
            StopHover()
            If captureElementValue Is Nothing AndAlso adjusting Is Nothing Then Me.UpdateElementsUnderMouse(Nothing, Point.Empty)
        End Sub

        ' The mouse capture was lost (the control lost the focus) while an element had it.
        Friend Sub ProcessCaptureLost()
            If adjusting IsNot Nothing Then
                Me.InvalidateArea(Me.AdjustmentBarRect())
                adjusting = Nothing
            End If
            If captureElementValue IsNot Nothing Then
                Dim c As UIElement = captureElementValue
                captureElementValue = Nothing
                c.InternalCaptureAborted()
            End If
        End Sub

        ' Performs the first key action mapped to the key whose state and modifier conditions hold.
        Friend Sub ProcessKeyDown(e As KeyEventArgs)
            If e.Handled Then Return
            Dim mappings As KeyActionMappingsBase = Me.KeyActionMappings
            If mappings Is Nothing Then Return
            mappings.VerifyMappingsAreLoaded()
            Dim special As SpecialKeys = KeyActionMappingsBase.GetSpecialKeys(e.Modifiers)
            For i As Integer = 0 To mappings.Count - 1
                Dim m As KeyActionMappingBase = TryCast(mappings.GetItem(i), KeyActionMappingBase)
                If m Is Nothing OrElse m.KeyCode <> e.KeyCode OrElse Not m.Matches(Me.CurrentState, special) Then Continue For
                If Me.PerformKeyAction(m.ActionCode, e.Shift, e.Control) Then
                    e.Handled = True
                    Return
                End If
            Next
        End Sub

        ' Sends leave and enter notifications for the elements the mouse left and entered, and
        ' sets the cursor (an adjustable border's, else the innermost element's that has one).
        Private Sub UpdateElementsUnderMouse(element As UIElement, point As Point)
            Dim chain As New List(Of UIElement)
            Dim e As UIElement = element
            While e IsNot Nothing
                chain.Add(e)
                e = e.Parent
            End While
            If Not Me.IsSyncMouseEnterSuspended Then
                Dim uc As UltraControlBase = TryCast(ownerControlValue, UltraControlBase)
                For Each old As UIElement In elementsUnderMouse
                    If Not chain.Contains(old) Then
                        old.InternalMouseLeave()
                        If uc IsNot Nothing Then uc.InternalMouseLeaveElement(New UIElementEventArgs(old))
                    End If
                Next
                For i As Integer = chain.Count - 1 To 0 Step -1
                    If Not elementsUnderMouse.Contains(chain(i)) Then
                        chain(i).InternalMouseEnter()
                        If uc IsNot Nothing Then uc.InternalMouseEnterElement(New UIElementEventArgs(chain(i)))
                    End If
                Next
                elementsUnderMouse = chain
            End If
            If displayControl Is Nothing OrElse element Is Nothing Then Return
            Dim cur As Cursor = Nothing
            Dim adj As AdjustableUIElement = FindAdjustable(element, point)
            If adj IsNot Nothing Then cur = adj.GetAdjustableCursor(point)
            Dim i2 As Integer = 0
            While cur Is Nothing AndAlso i2 < chain.Count
                cur = chain(i2).Cursor
                i2 += 1
            End While
            cur = If(cur, Cursors.Default)
            If displayControl.Cursor IsNot cur Then displayControl.Cursor = cur
        End Sub

        Private Sub RestartHover()
            If hoverTimer Is Nothing Then
                hoverTimer = New Timer()
                hoverTimer.Interval = Math.Max(100, SystemInformation.MouseHoverTime)
                AddHandler hoverTimer.Tick, AddressOf OnHoverTick
            End If
            hoverTimer.Stop()
            hoverTimer.Start()
        End Sub

        Private Sub StopHover()
            If hoverTimer IsNot Nothing Then hoverTimer.Stop()
        End Sub

        Private Sub OnHoverTick(sender As Object, e As EventArgs)
            hoverTimer.Stop()
            For Each element As UIElement In elementsUnderMouse
                If Not element.Disposed AndAlso element.InternalHover() Then Exit For
            Next
        End Sub

#End Region

#Region "Adjustment"

        Private Sub StartAdjustment(adj As AdjustableUIElement, point As Point)
            adjustLeftRight = adj.SupportsLeftRightAdjustmentsFromPoint(point)
            adj.InternalAdjustmentStart(Not adjustLeftRight, Not adjustLeftRight, adjustLeftRight, adjustLeftRight)
            adjustRange = New UIElementAdjustmentRangeParams()
            adj.GetAdjustmentRange(point, adjustRange)
            adjusting = adj
            adjustStart = point
            adjustDelta = Point.Empty
            Me.InvalidateArea(Me.AdjustmentBarRect())
        End Sub

        Private Function AdjustmentBarRect() As Rectangle
            If adjustLeftRight Then
                Dim r As Rectangle = adjustRange.leftRightAdjustmentBar
                Return New Rectangle(r.X + adjustDelta.X - 1, r.Y, Math.Max(2, r.Width) + 2, r.Height)
            End If
            Dim b As Rectangle = adjustRange.upDownAdjustmentBar
            Return New Rectangle(b.X, b.Y + adjustDelta.Y - 1, b.Width, Math.Max(2, b.Height) + 2)
        End Function

        ' The bar that shows where the dragged border will go.
        Friend Overrides Sub DrawOverlay(ByRef drawParams As UIElementDrawParams)
            If adjusting Is Nothing Then Return
            Dim r As Rectangle = Me.AdjustmentBarRect()
            r.Inflate(If(adjustLeftRight, -1, 0), If(adjustLeftRight, 0, -1))
            Using br As New HatchBrush(HatchStyle.Percent50, SystemColors.ControlText, Color.Transparent)
                drawParams.Graphics.FillRectangle(br, r)
            End Using
        End Sub

#End Region

    End Class

    Public Class AdjustableUIElement
        Inherits UIElement

        Private Const BorderZone As Integer = 3
        Private ReadOnly leftRight, upDown As Boolean

        Public Sub New(parent As UIElement, supportsLeftRightAdjustments As Boolean, supportsUpDownAdjustments As Boolean)
            MyBase.New(parent)
            leftRight = supportsLeftRightAdjustments
            upDown = supportsUpDownAdjustments
        End Sub

        Public Overridable ReadOnly Property Adjustable As Boolean
            Get
                Return True
            End Get
        End Property

        Public ReadOnly Property SupportsLeftRightAdjustments As Boolean
            Get
                Return leftRight AndAlso Me.Adjustable
            End Get
        End Property

        Public ReadOnly Property SupportsUpDownAdjustments As Boolean
            Get
                Return upDown AndAlso Me.Adjustable
            End Get
        End Property

        Protected Overridable ReadOnly Property SupportsLeftRightAdjustmentsFromRightBorder As Boolean
            Get
                Return True
            End Get
        End Property

        ' Whether point lies on the right border, from which the width can be dragged.
        Public Overridable Function SupportsLeftRightAdjustmentsFromPoint(point As Point) As Boolean
            Dim r As Rectangle = Me.Rect
            Return Me.SupportsLeftRightAdjustments AndAlso Me.SupportsLeftRightAdjustmentsFromRightBorder AndAlso
                point.Y >= r.Top AndAlso point.Y < r.Bottom AndAlso point.X >= r.Right - BorderZone AndAlso point.X <= r.Right
        End Function

        ' Whether point lies on the bottom border, from which the height can be dragged.
        Public Overridable Function SupportsUpDownAdjustmentsFromPoint(point As Point) As Boolean
            Dim r As Rectangle = Me.Rect
            Return Me.SupportsUpDownAdjustments AndAlso point.X >= r.Left AndAlso point.X < r.Right AndAlso
                point.Y >= r.Bottom - BorderZone AndAlso point.Y <= r.Bottom
        End Function

        Public Overridable Function GetAdjustableCursor(point As Point) As Cursor
            If Me.SupportsLeftRightAdjustmentsFromPoint(point) Then Return Cursors.SizeWE
            If Me.SupportsUpDownAdjustmentsFromPoint(point) Then Return Cursors.SizeNS
            Return Nothing
        End Function

        ' Bars on the right and bottom borders; the border may move in by the element's size and
        ' out without limit.
        Public Overridable Sub GetAdjustmentRange(point As Point, ByRef range As UIElementAdjustmentRangeParams)
            Dim r As Rectangle = Me.Rect
            range.leftRightAdjustmentBar = New Rectangle(r.Right - 1, r.Top, 2, r.Height)
            range.upDownAdjustmentBar = New Rectangle(r.Left, r.Bottom - 1, r.Width, 2)
            range.maxDeltaLeft = -r.Width
            range.maxDeltaUp = -r.Height
            range.maxDeltaRight = Short.MaxValue
            range.maxDeltaDown = Short.MaxValue
        End Sub

        ' Applies the distance the border was dragged.
        Public Overridable Sub ApplyAdjustment(delta As Point)
        End Sub

        Protected Overridable Sub OnElementAdjustmentStart(isUpDownAdjustment As Boolean, initialUpDownAdjustmentPointInBottomBorder As Boolean,
                                                           isLeftRightAdjustment As Boolean, initialLeftRightAdjustmentPointInRightBorder As Boolean)
        End Sub

        Friend Sub InternalAdjustmentStart(isUpDown As Boolean, inBottom As Boolean, isLeftRight As Boolean, inRight As Boolean)
            Me.OnElementAdjustmentStart(isUpDown, inBottom, isLeftRight, inRight)
        End Sub
    End Class

    ' A column or group header: resizable from its right border, drawn pressed while it has the mouse.
    Public Class HeaderUIElementBase
        Inherits AdjustableUIElement

        Public Sub New(parent As UIElement, supportsLeftRightAdjustments As Boolean, supportsUpDownAdjustments As Boolean)
            MyBase.New(parent, supportsLeftRightAdjustments, supportsUpDownAdjustments)
        End Sub

        Protected Overridable ReadOnly Property ActiveThemeMouseTracking As Boolean
            Get
                Return True
            End Get
        End Property

        Protected Overridable ReadOnly Property RequiresSeparator As Boolean
            Get
                Return True
            End Get
        End Property

        Protected Overridable ReadOnly Property HeaderState As UIElementButtonState
            Get
                Return If(Me.HasCapture, UIElementButtonState.ActiveAndPressed, UIElementButtonState.Normal)
            End Get
        End Property

        ' Read only here, so that a header can answer it from its own state; every reader through
        ' UIElement gets that answer too.
        Public Overridable Shadows ReadOnly Property Enabled As Boolean
            Get
                Return MyBase.EnabledResolved
            End Get
        End Property

        Friend Overrides ReadOnly Property EnabledResolved As Boolean
            Get
                Return Me.Enabled
            End Get
        End Property

        Protected Overrides Function OnMouseDown(e As MouseEventArgs, adjustableArea As Boolean, ByRef captureMouseForElement As UIElement) As Boolean
            Dim handled As Boolean = MyBase.OnMouseDown(e, adjustableArea, captureMouseForElement)
            If e.Button <> MouseButtons.Left OrElse adjustableArea Then Return handled
            captureMouseForElement = Me
            Me.Invalidate()
            Return True
        End Function

        Protected Overrides Function OnMouseUp(e As MouseEventArgs) As Boolean
            Me.Invalidate()
            Return MyBase.OnMouseUp(e)
        End Function

        ' Raised borders are drawn sunk while the header is pressed.
        Protected Overrides Sub DrawBorders(ByRef drawParams As UIElementDrawParams)
            Dim style As UIElementBorderStyle = Me.BorderStyle
            If (Me.HeaderState And UIElementButtonState.Pushed) <> 0 Then
                If style = UIElementBorderStyle.Raised Then style = UIElementBorderStyle.Inset
                If style = UIElementBorderStyle.RaisedSoft Then style = UIElementBorderStyle.InsetSoft
            End If
            DrawUtility.DrawBorders(drawParams.Graphics, Me.Rect, style, Me.BorderSides, drawParams.AppearanceData.BorderColor, drawParams.Cache)
        End Sub
    End Class

End Namespace
