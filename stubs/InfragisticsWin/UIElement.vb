' Stand-in for the grid vendor's Infragistics.Win base library: the UI element framework. Every
' visible part of a control is a UIElement with a rectangle and child elements; elements lay out
' their children, draw themselves (back colour, image background, borders, foreground, children,
' focus) with the appearance they resolve, and get the mouse through the control element at the root.
Imports System.Drawing.Drawing2D

Namespace Infragistics.Win

    ''' <summary>
    ''' Elements form a tree in which each one finds its control element by walking up its parents,
    ''' and the mouse notifications, appearance requests and enabled state all pass up that chain
    ''' until a level answers them. Layout is lazy: changing Rect or calling DirtyChildElements sets
    ''' a dirty flag, and the next VerifyChildElements call clears it and runs
    ''' PositionChildElements, so drawing, hit testing and descendant searches always work on
    ''' up-to-date children. Each Draw call makes one DrawCache, and a double-buffered call also
    ''' makes a bitmap the size of the invalid area; both are disposed when the call returns.
    ''' DrawElement skips any element that lies outside the invalid area or has no size. It then
    ''' draws the element's own layers before its children in collection order, and the focus
    ''' rectangle and overlay after them.
    ''' </summary>
    Public Delegate Sub UIElementEventHandler(sender As Object, e As UIElementEventArgs)

    Public Class UIElementEventArgs
        Inherits EventArgs

        ''' <summary>
        ''' The element passed in is dropped in this stub, unlike Infragistics, whose event
        ''' arguments keep it and hand it back through their Element property.
        ''' </summary>
        Public Sub New(element As UIElement)
        End Sub
    End Class

    ' The child elements of an element, in drawing order (later ones are on top).
    Public Class UIElementsCollection
        Implements IEnumerable
        Private ReadOnly items As New List(Of UIElement)

        Public ReadOnly Property Count As Integer
            Get
                Return items.Count
            End Get
        End Property

        Default Public Property Item(index As Integer) As UIElement
            Get
                Return items(index)
            End Get
            Set(value As UIElement)
                items(index) = value
            End Set
        End Property

        Public Sub Add(element As UIElement)
            items.Add(element)
        End Sub

        Public Sub Clear()
            items.Clear()
        End Sub

        Public Sub RemoveAt(index As Integer)
            items.RemoveAt(index)
        End Sub

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return items.GetEnumerator()
        End Function
    End Class

    Public Class UIElementBorderWidths
        Public Property Left As Integer
        Public Property Top As Integer
        Public Property Right As Integer
        Public Property Bottom As Integer
    End Class

    ' How far an adjustable element may be dragged, and the bars shown while it is.
    Public Structure UIElementAdjustmentRangeParams
        Public leftRightAdjustmentBar As Rectangle
        Public upDownAdjustmentBar As Rectangle
        Public maxDeltaLeft As Integer
        Public maxDeltaRight As Integer
        Public maxDeltaUp As Integer
        Public maxDeltaDown As Integer
    End Structure

    Public Structure MouseMessageInfo
        Private ReadOnly _buttons As MouseButtons
        Private ReadOnly _x, _y As Integer

        Public Sub New(e As MouseEventArgs)
            _buttons = e.Button : _x = e.X : _y = e.Y
        End Sub

        Public ReadOnly Property Buttons As MouseButtons
            Get
                Return _buttons
            End Get
        End Property

        Public ReadOnly Property X As Integer
            Get
                Return _x
            End Get
        End Property

        Public ReadOnly Property Y As Integer
            Get
                Return _y
            End Get
        End Property
    End Structure

    ' Pens and brushes made during one drawing pass, disposed when the pass ends.
    Public Class DrawCache
        Implements IDisposable

        Public Enum PenType
            Color
            SolidBrush
            XPMenuBorderShadow
            XPMenuHighlightBorderOuter
            XPToolbarGradientLight
        End Enum

        Private ReadOnly pens As New Dictionary(Of Integer, Pen)
        Private ReadOnly brushes As New Dictionary(Of Integer, SolidBrush)

        ''' <summary>
        ''' The pen type is ignored here and pens are keyed by colour alone, so every type asked for
        ''' with one colour gets the same plain pen; in Infragistics the type decides what kind of
        ''' pen the cache builds.
        ''' </summary>
        Public Function GetPen(type As PenType, color As Color) As Pen
            Dim p As Pen = Nothing
            If Not pens.TryGetValue(color.ToArgb(), p) Then
                p = New Pen(color)
                pens(color.ToArgb()) = p
            End If
            Return p
        End Function

        Public Function GetBrush(color As Color) As Brush
            Dim b As SolidBrush = Nothing
            If Not brushes.TryGetValue(color.ToArgb(), b) Then
                b = New SolidBrush(color)
                brushes(color.ToArgb()) = b
            End If
            Return b
        End Function

        Public Sub Dispose() Implements IDisposable.Dispose
            For Each p As Pen In pens.Values
                p.Dispose()
            Next
            For Each b As SolidBrush In brushes.Values
                b.Dispose()
            Next
            pens.Clear() : brushes.Clear()
        End Sub
    End Class

    ' What an element draws with: the graphics, the area to repaint, its resolved appearance.
    Public Structure UIElementDrawParams
        Private ReadOnly _graphics As Graphics
        Private ReadOnly _invalidRect As Rectangle
        Private ReadOnly _cache As DrawCache
        Private ReadOnly _usesThemes As Boolean
        Private _appearance As AppearanceData

        Friend Sub New(graphics As Graphics, invalidRect As Rectangle, cache As DrawCache, usesThemes As Boolean)
            _graphics = graphics : _invalidRect = invalidRect : _cache = cache : _usesThemes = usesThemes
        End Sub

        Friend Function WithAppearance(appearance As AppearanceData) As UIElementDrawParams
            Dim p As UIElementDrawParams = Me
            p._appearance = appearance
            Return p
        End Function

        Public ReadOnly Property Graphics As Graphics
            Get
                Return _graphics
            End Get
        End Property

        Public ReadOnly Property InvalidRect As Rectangle
            Get
                Return _invalidRect
            End Get
        End Property

        Public ReadOnly Property AppearanceData As AppearanceData
            Get
                Return _appearance
            End Get
        End Property

        Public ReadOnly Property UsesThemes As Boolean
            Get
                Return _usesThemes
            End Get
        End Property

        Friend ReadOnly Property Cache As DrawCache
            Get
                Return _cache
            End Get
        End Property

        Public Function GetPen(type As DrawCache.PenType, color As Color) As Pen
            Return _cache.GetPen(type, color)
        End Function

        Public Function GetBrush(color As Color) As Brush
            Return _cache.GetBrush(color)
        End Function

        Public Sub DrawImage(image As Image, destRect As Rectangle, sourceRect As Rectangle, attributes As Imaging.ImageAttributes)
            If image Is Nothing Then Return
            _graphics.DrawImage(image, destRect, sourceRect.X, sourceRect.Y, sourceRect.Width, sourceRect.Height, GraphicsUnit.Pixel, attributes)
        End Sub

        ' Draws a triangular arrow pointing in direction, centred in rect and at most arrowSize big,
        ' on a button face first when drawButton is set.
        Public Sub DrawArrowIndicator(direction As ScrollButton, rect As Rectangle, arrowSize As Size, state As UIElementButtonState,
                                      style As UIElementButtonStyle, buttonType As UIElementButtonType, enabled As Boolean, drawButton As Boolean)
            Dim pressed As Boolean = (state And UIElementButtonState.Pushed) <> 0
            If drawButton AndAlso rect.Width > 0 AndAlso rect.Height > 0 Then
                Dim bs As ButtonState = If(pressed, ButtonState.Pushed, ButtonState.Normal)
                If style = UIElementButtonStyle.Flat Then bs = bs Or ButtonState.Flat
                If Not enabled Then bs = bs Or ButtonState.Inactive
                ControlPaint.DrawButton(_graphics, rect, bs)
            End If
            Dim w As Integer = Math.Max(3, Math.Min(7, Math.Min(Math.Min(arrowSize.Width, arrowSize.Height * 2), Math.Min(rect.Width - 4, rect.Height))))
            If w Mod 2 = 0 Then w -= 1
            Dim h As Integer = (w + 1) \ 2
            Dim cx As Integer = rect.X + rect.Width \ 2 + If(pressed, 1, 0)
            Dim cy As Integer = rect.Y + rect.Height \ 2 + If(pressed, 1, 0)
            Dim pts As Point()
            Select Case direction
                Case ScrollButton.Up
                    pts = {New Point(cx - w \ 2, cy + h \ 2), New Point(cx + w \ 2 + 1, cy + h \ 2), New Point(cx, cy - h \ 2 - 1)}
                Case ScrollButton.Left
                    pts = {New Point(cx + h \ 2, cy - w \ 2), New Point(cx + h \ 2, cy + w \ 2 + 1), New Point(cx - h \ 2 - 1, cy)}
                Case ScrollButton.Right
                    pts = {New Point(cx - h \ 2, cy - w \ 2), New Point(cx - h \ 2, cy + w \ 2 + 1), New Point(cx + h \ 2 + 1, cy)}
                Case Else
                    pts = {New Point(cx - w \ 2, cy - h \ 2), New Point(cx + w \ 2 + 1, cy - h \ 2), New Point(cx, cy + h \ 2 + 1)}
            End Select
            Dim color As Color = If(enabled, If(drawButton OrElse _appearance.ForeColor.IsEmpty, SystemColors.ControlText, _appearance.ForeColor), SystemColors.GrayText)
            _graphics.FillPolygon(_cache.GetBrush(color), pts)
        End Sub
    End Structure

    Public NotInheritable Class DrawUtility
        Private Sub New()
        End Sub

        ' Moves rect horizontally within container as align says (Default keeps it where it is).
        Public Shared Sub AdjustHAlign(align As HAlign, ByRef rect As Rectangle, container As Rectangle)
            Select Case align
                Case HAlign.Left : rect.X = container.X
                Case HAlign.Center : rect.X = container.X + (container.Width - rect.Width) \ 2
                Case HAlign.Right : rect.X = container.Right - rect.Width
            End Select
        End Sub

        Public Shared Sub AdjustVAlign(align As VAlign, ByRef rect As Rectangle, container As Rectangle)
            Select Case align
                Case VAlign.Top : rect.Y = container.Y
                Case VAlign.Middle : rect.Y = container.Y + (container.Height - rect.Height) \ 2
                Case VAlign.Bottom : rect.Y = container.Bottom - rect.Height
            End Select
        End Sub

        Private Shared referenceBitmap As Bitmap

        ' A graphics to measure with; the caller disposes it.
        Public Shared Function CreateReferenceGraphics(control As Control) As Graphics
            If control IsNot Nothing AndAlso control.IsHandleCreated Then Return control.CreateGraphics()
            If referenceBitmap Is Nothing Then referenceBitmap = New Bitmap(1, 1)
            Return Graphics.FromImage(referenceBitmap)
        End Function

        ' Scrolls part of a control by repainting it: the scrolled area (within clipRect) is
        ' invalidated, and painted at once when updateNow is set.
        Public Shared Sub ScrollControl(control As Control, dx As Integer, dy As Integer, clientRect As Rectangle, scrollRect As Rectangle,
                                        clipRect As Rectangle, eraseBackground As Boolean, invalidate As Boolean, updateNow As Boolean, flags As Short)
            ' Infragistics moves the pixels already painted by dx and dy through the Windows
            ' ScrollWindowEx call, but this stub never moves pixels. It ignores dx, dy, invalidate
            ' and flags and only invalidates the scrolled area, clipped to clipRect and
            ' clientRect, so that area is repainted in full.
            If control Is Nothing OrElse Not control.IsHandleCreated Then Return
            Dim r As Rectangle = scrollRect
            If Not clipRect.IsEmpty Then r.Intersect(clipRect)
            If Not clientRect.IsEmpty Then r.Intersect(clientRect)
            If r.IsEmpty Then Return
            control.Invalidate(r, eraseBackground)
            If updateNow Then control.Update()
        End Sub

        Friend Shared Function BorderThickness(style As UIElementBorderStyle) As Integer
            Select Case style
                Case UIElementBorderStyle.None : Return 0
                Case UIElementBorderStyle.Inset, UIElementBorderStyle.Raised : Return 2
                Case Else : Return 1
            End Select
        End Function

        Friend Shared Sub DrawBorders(g As Graphics, r As Rectangle, style As UIElementBorderStyle, sides As Border3DSide, color As Color, cache As DrawCache)
            If r.Width <= 0 OrElse r.Height <= 0 Then Return
            Select Case style
                Case UIElementBorderStyle.None
                    Return
                Case UIElementBorderStyle.Inset, UIElementBorderStyle.Raised
                    ControlPaint.DrawBorder3D(g, r, If(style = UIElementBorderStyle.Inset, Border3DStyle.Sunken, Border3DStyle.Raised), sides And Not Border3DSide.Middle)
                Case UIElementBorderStyle.InsetSoft, UIElementBorderStyle.RaisedSoft
                    Dim dark As Pen = cache.GetPen(DrawCache.PenType.Color, SystemColors.ControlDark)
                    Dim light As Pen = cache.GetPen(DrawCache.PenType.Color, SystemColors.ControlLightLight)
                    Dim topLeft As Pen = If(style = UIElementBorderStyle.InsetSoft, dark, light)
                    Dim bottomRight As Pen = If(style = UIElementBorderStyle.InsetSoft, light, dark)
                    DrawSides(g, r, sides, topLeft, bottomRight)
                Case Else
                    Dim pen As Pen = cache.GetPen(DrawCache.PenType.Color, If(color.IsEmpty, SystemColors.ControlDark, color))
                    If style = UIElementBorderStyle.Dotted Then
                        Using dotted As New Pen(pen.Color)
                            dotted.DashStyle = DashStyle.Dot
                            DrawSides(g, r, sides, dotted, dotted)
                        End Using
                    Else
                        DrawSides(g, r, sides, pen, pen)
                    End If
            End Select
        End Sub

        Private Shared Sub DrawSides(g As Graphics, r As Rectangle, sides As Border3DSide, topLeft As Pen, bottomRight As Pen)
            If (sides And Border3DSide.Left) <> 0 Then g.DrawLine(topLeft, r.Left, r.Top, r.Left, r.Bottom - 1)
            If (sides And Border3DSide.Top) <> 0 Then g.DrawLine(topLeft, r.Left, r.Top, r.Right - 1, r.Top)
            If (sides And Border3DSide.Right) <> 0 Then g.DrawLine(bottomRight, r.Right - 1, r.Top, r.Right - 1, r.Bottom - 1)
            If (sides And Border3DSide.Bottom) <> 0 Then g.DrawLine(bottomRight, r.Left, r.Bottom - 1, r.Right - 1, r.Bottom - 1)
        End Sub

        ' Draws text in rect with the appearance's colour, alignment and font (made from baseFont).
        Friend Shared Sub DrawText(g As Graphics, text As String, rect As Rectangle, ByRef app As AppearanceData, baseFont As Font, enabled As Boolean,
                                   multiLine As Boolean, wrap As Boolean, vertical As Boolean, prefix As System.Drawing.Text.HotkeyPrefix, cache As DrawCache)
            If String.IsNullOrEmpty(text) OrElse rect.Width <= 0 OrElse rect.Height <= 0 Then Return
            Dim created As Font = app.CreateFont(baseFont)
            Dim font As Font = If(created, If(baseFont, Control.DefaultFont))
            Using format As StringFormat = CreateFormat(app, multiLine, wrap, vertical, prefix)
                Dim color As Color = If(enabled, app.ForeColor, app.ForeColorDisabled)
                If color.IsEmpty Then color = If(enabled, SystemColors.ControlText, SystemColors.GrayText)
                g.DrawString(text, font, cache.GetBrush(color), rect, format)
            End Using
            If created IsNot Nothing Then created.Dispose()
        End Sub

        Friend Shared Function CreateFormat(ByRef app As AppearanceData, multiLine As Boolean, wrap As Boolean, vertical As Boolean, prefix As System.Drawing.Text.HotkeyPrefix) As StringFormat
            Dim format As New StringFormat()
            If Not multiLine OrElse Not wrap Then format.FormatFlags = format.FormatFlags Or StringFormatFlags.NoWrap
            If Not multiLine Then format.Trimming = StringTrimming.EllipsisCharacter
            If vertical Then format.FormatFlags = format.FormatFlags Or StringFormatFlags.DirectionVertical
            format.HotkeyPrefix = prefix
            format.Alignment = If(app.TextHAlign = HAlign.Center, StringAlignment.Center, If(app.TextHAlign = HAlign.Right, StringAlignment.Far, StringAlignment.Near))
            format.LineAlignment = If(app.TextVAlign = VAlign.Top, StringAlignment.Near, If(app.TextVAlign = VAlign.Bottom, StringAlignment.Far, StringAlignment.Center))
            Return format
        End Function
    End Class

    Public NotInheritable Class Utilities
        Private Sub New()
        End Sub

        Public Shared Function CreateTimer() As Timer
            Return New Timer()
        End Function
    End Class

    Public Class UIElement
        Implements IDisposable

        Protected parentElement As UIElement
        Protected rectValue As Rectangle
        Protected childElementsCollection As UIElementsCollection
        Protected childElementsCollectionDirty As Boolean = True
        Private primaryContextValue As Object
        Private enabledValue As Boolean = True
        Private disposedValue As Boolean
        Private drawing As Boolean

        Public Sub New(parent As UIElement)
            parentElement = parent
        End Sub

#Region "Tree"

        Public ReadOnly Property Parent As UIElement
            Get
                Return parentElement
            End Get
        End Property

        Friend Sub SetParent(parent As UIElement)
            parentElement = parent
        End Sub

        ' The element at the root, which belongs to the control.
        Public ReadOnly Property ControlElement As ControlUIElementBase
            Get
                Dim e As UIElement = Me
                While e IsNot Nothing
                    If TypeOf e Is ControlUIElementBase Then Return DirectCast(e, ControlUIElementBase)
                    e = e.parentElement
                End While
                Return Nothing
            End Get
        End Property

        ' The control the element tree belongs to.
        Public ReadOnly Property Control As Control
            Get
                Dim ce As ControlUIElementBase = Me.ControlElement
                Return If(ce Is Nothing, Nothing, ce.OwnerControl)
            End Get
        End Property

        Public Property PrimaryContext As Object
            Get
                Return primaryContextValue
            End Get
            Set(value As Object)
                primaryContextValue = value
            End Set
        End Property

        Public ReadOnly Property ChildElements As UIElementsCollection
            Get
                If childElementsCollection Is Nothing Then childElementsCollection = New UIElementsCollection()
                Return childElementsCollection
            End Get
        End Property

        ' The first element of type (or derived) in the collection, taken out of it when remove is set.
        Public Shared Function ExtractExistingElement(elements As UIElementsCollection, type As Type, remove As Boolean) As UIElement
            If elements Is Nothing Then Return Nothing
            For i As Integer = 0 To elements.Count - 1
                Dim e As UIElement = elements(i)
                If e IsNot Nothing AndAlso type.IsInstanceOfType(e) Then
                    If remove Then elements.RemoveAt(i)
                    Return e
                End If
            Next
            Return Nothing
        End Function

        Public Function GetAncestor(type As Type) As UIElement
            Dim e As UIElement = parentElement
            While e IsNot Nothing
                If type.IsInstanceOfType(e) Then Return e
                e = e.parentElement
            End While
            Return Nothing
        End Function

        Public Function GetContext(type As Type) As Object
            Return Me.GetContext(type, True)
        End Function

        ' The primary context when it is of type, else (if asked) the nearest ancestor's; at the
        ' root the control itself when it is of type.
        Public Overridable Function GetContext(type As Type, checkParentElementContexts As Boolean) As Object
            If type Is Nothing Then Return Nothing
            If primaryContextValue IsNot Nothing AndAlso type.IsInstanceOfType(primaryContextValue) Then Return primaryContextValue
            If parentElement Is Nothing Then
                Dim c As Control = Me.Control
                If c IsNot Nothing AndAlso type.IsInstanceOfType(c) Then Return c
                Return Nothing
            End If
            If checkParentElementContexts Then Return parentElement.GetContext(type, True)
            Return Nothing
        End Function

        ' The first descendant of type whose contexts do not contradict the given ones; a child is
        ' only searched into when its ContinueDescendantSearch agrees.
        Public Function GetDescendant(type As Type, ParamArray contexts As Object()) As UIElement
            Me.VerifyChildElements(False)
            If childElementsCollection Is Nothing Then Return Nothing
            For i As Integer = 0 To childElementsCollection.Count - 1
                Dim child As UIElement = childElementsCollection(i)
                If child Is Nothing Then Continue For
                If type.IsInstanceOfType(child) AndAlso child.MatchesContexts(contexts) Then Return child
                If child.ContinueDescendantSearch(type, contexts) Then
                    Dim found As UIElement = child.GetDescendant(type, contexts)
                    If found IsNot Nothing Then Return found
                End If
            Next
            Return Nothing
        End Function

        Private Function MatchesContexts(contexts As Object()) As Boolean
            If contexts Is Nothing Then Return True
            For Each context As Object In contexts
                If context Is Nothing Then Continue For
                Dim mine As Object = Me.GetContext(context.GetType(), True)
                If mine IsNot Nothing AndAlso mine IsNot context Then Return False
            Next
            Return True
        End Function

        Protected Overridable Function ContinueDescendantSearch(type As Type, contexts As Object()) As Boolean
            Return True
        End Function

#End Region

#Region "Position"

        Public Overridable Property Rect As Rectangle
            Get
                Return rectValue
            End Get
            Set(value As Rectangle)
                If value = rectValue Then Return
                rectValue = value
                childElementsCollectionDirty = True
            End Set
        End Property

        Public Overridable ReadOnly Property BorderStyle As UIElementBorderStyle
            Get
                Return UIElementBorderStyle.None
            End Get
        End Property

        Public Overridable ReadOnly Property BorderSides As Border3DSide
            Get
                Return Border3DSide.All
            End Get
        End Property

        Public Function GetBorderWidths(style As UIElementBorderStyle, sides As Border3DSide) As UIElementBorderWidths
            Dim t As Integer = DrawUtility.BorderThickness(style)
            Dim w As New UIElementBorderWidths()
            If (sides And Border3DSide.Left) <> 0 Then w.Left = t
            If (sides And Border3DSide.Top) <> 0 Then w.Top = t
            If (sides And Border3DSide.Right) <> 0 Then w.Right = t
            If (sides And Border3DSide.Bottom) <> 0 Then w.Bottom = t
            Return w
        End Function

        Public ReadOnly Property RectInsideBorders As Rectangle
            Get
                Dim r As Rectangle = Me.Rect
                Dim w As UIElementBorderWidths = Me.GetBorderWidths(Me.BorderStyle, Me.BorderSides)
                Return New Rectangle(r.X + w.Left, r.Y + w.Top, Math.Max(0, r.Width - w.Left - w.Right), Math.Max(0, r.Height - w.Top - w.Bottom))
            End Get
        End Property

        ' The part of the element its ancestors leave visible.
        Public ReadOnly Property ClipRect As Rectangle
            Get
                Dim r As Rectangle = Me.Rect
                Dim e As UIElement = parentElement
                While e IsNot Nothing
                    r.Intersect(e.Rect)
                    e = e.parentElement
                End While
                Return r
            End Get
        End Property

        Public Function PointInElement(point As Point) As Boolean
            Return Me.Rect.Contains(point) AndAlso Me.ClipRect.Contains(point)
        End Function

        Public Sub Offset(dx As Integer, dy As Integer, recursive As Boolean)
            rectValue.Offset(dx, dy)
            If recursive AndAlso childElementsCollection IsNot Nothing Then
                For Each child As UIElement In childElementsCollection
                    If child IsNot Nothing Then child.Offset(dx, dy, True)
                Next
            End If
        End Sub

        Public Shared Function GetDeskTopWorkArea(rect As Rectangle) As Rectangle
            Return Screen.FromRectangle(rect).WorkingArea
        End Function

        Public Sub DirtyChildElements()
            Me.DirtyChildElements(True)
        End Sub

        ' Children are laid out again before they are next drawn or searched.
        Public Sub DirtyChildElements(invalidate As Boolean)
            childElementsCollectionDirty = True
            If invalidate Then Me.Invalidate()
        End Sub

        Public Sub VerifyChildElements(recursive As Boolean)
            Me.VerifyChildElements(Me.ControlElement, recursive)
        End Sub

        Public Sub VerifyChildElements(controlElement As ControlUIElementBase, recursive As Boolean)
            If childElementsCollectionDirty Then
                childElementsCollectionDirty = False
                Me.PositionChildElements()
            End If
            If recursive AndAlso childElementsCollection IsNot Nothing Then
                For i As Integer = 0 To childElementsCollection.Count - 1
                    Dim child As UIElement = childElementsCollection(i)
                    If child IsNot Nothing Then child.VerifyChildElements(controlElement, True)
                Next
            End If
        End Sub

        ' Creates, reuses and places the child elements.
        Protected Overridable Sub PositionChildElements()
        End Sub

        Public Sub Invalidate()
            Dim ce As ControlUIElementBase = Me.ControlElement
            If ce IsNot Nothing Then ce.InvalidateArea(Me.ClipRect)
        End Sub

        ' The deepest element at point (later children first).
        Public Function ElementFromPoint(point As Point) As UIElement
            If Not Me.Rect.Contains(point) Then Return Nothing
            Me.VerifyChildElements(False)
            If childElementsCollection IsNot Nothing Then
                For i As Integer = childElementsCollection.Count - 1 To 0 Step -1
                    Dim child As UIElement = childElementsCollection(i)
                    If child Is Nothing Then Continue For
                    Dim hit As UIElement = child.ElementFromPoint(point)
                    If hit IsNot Nothing Then Return hit
                Next
            End If
            Return Me
        End Function

#End Region

#Region "State"

        ' Disabled when switched off here, or when the parent (or, at the root, the control) is.
        Public Property Enabled As Boolean
            Get
                Return Me.EnabledResolved
            End Get
            Set(value As Boolean)
                If value = enabledValue Then Return
                enabledValue = value
                Me.Invalidate()
            End Set
        End Property

        ' What Enabled reads; a header, whose Enabled reads only, answers with its own.
        Friend Overridable ReadOnly Property EnabledResolved As Boolean
            Get
                If Not enabledValue Then Return False
                If parentElement IsNot Nothing Then Return parentElement.Enabled
                Dim c As Control = Me.Control
                Return c Is Nothing OrElse c.Enabled
            End Get
        End Property

        Public ReadOnly Property IsDrawing As Boolean
            Get
                Return drawing
            End Get
        End Property

        Public ReadOnly Property HasCapture As Boolean
            Get
                Dim ce As ControlUIElementBase = Me.ControlElement
                Return ce IsNot Nothing AndAlso ce.CaptureElement Is Me
            End Get
        End Property

        Public Overridable ReadOnly Property SelectableItem As ISelectableItem
            Get
                Return TryCast(primaryContextValue, ISelectableItem)
            End Get
        End Property

        ' The cursor of the resolved appearance.
        Public Overridable ReadOnly Property Cursor As Cursor
            Get
                Dim app As New AppearanceData()
                Dim flags As AppearancePropFlags = AppearancePropFlags.Cursor
                Me.InitAppearance(app, flags)
                Return app.Cursor
            End Get
        End Property

        Public ReadOnly Property Disposed As Boolean
            Get
                Return disposedValue
            End Get
        End Property

        Public Sub Dispose() Implements IDisposable.Dispose
            If disposedValue Then Return
            disposedValue = True
            If childElementsCollection IsNot Nothing Then
                For Each child As UIElement In childElementsCollection
                    If child IsNot Nothing AndAlso child.parentElement Is Me Then child.Dispose()
                Next
            End If
            Me.OnDispose()
        End Sub

        Protected Overridable Sub OnDispose()
        End Sub

#End Region

#Region "Drawing"

        ' Resolves the requested appearance properties; the base asks the parent, and at the root
        ' takes the control's colours.
        Protected Overridable Sub InitAppearance(ByRef appearance As AppearanceData, ByRef requestedProps As AppearancePropFlags)
            If parentElement IsNot Nothing Then
                parentElement.InitAppearance(appearance, requestedProps)
                Return
            End If
            Dim c As Control = Me.Control
            If c Is Nothing Then Return
            If (requestedProps And AppearancePropFlags.BackColor) <> 0 AndAlso Not appearance.HasPropertyBeenSet(AppearancePropFlags.BackColor) Then appearance.BackColor = c.BackColor
            If (requestedProps And AppearancePropFlags.ForeColor) <> 0 AndAlso Not appearance.HasPropertyBeenSet(AppearancePropFlags.ForeColor) Then appearance.ForeColor = c.ForeColor
            If (requestedProps And AppearancePropFlags.ForeColorDisabled) <> 0 AndAlso Not appearance.HasPropertyBeenSet(AppearancePropFlags.ForeColorDisabled) Then appearance.ForeColorDisabled = SystemColors.GrayText
            requestedProps = requestedProps And Not (AppearancePropFlags.BackColor Or AppearancePropFlags.ForeColor Or AppearancePropFlags.ForeColorDisabled)
        End Sub

        Friend Sub InternalInitAppearance(ByRef appearance As AppearanceData, ByRef requestedProps As AppearancePropFlags)
            Me.InitAppearance(appearance, requestedProps)
        End Sub

        Protected Overridable ReadOnly Property ClipChildren As Boolean
            Get
                Return False
            End Get
        End Property

        Protected Overridable ReadOnly Property DrawsFocusRect As Boolean
            Get
                Return False
            End Get
        End Property

        Public Overridable Sub Draw(graphics As Graphics, invalidRectangle As Rectangle, doubleBuffer As Boolean, alphaBlendMode As AlphaBlendMode)
            If invalidRectangle.IsEmpty Then invalidRectangle = Me.Rect
            Dim uc As UltraControlBase = TryCast(Me.Control, UltraControlBase)
            Dim usesThemes As Boolean = uc IsNot Nothing AndAlso uc.SupportThemes AndAlso XPThemes.ThemesSupported
            If doubleBuffer AndAlso graphics.Transform.IsIdentity AndAlso invalidRectangle.Width > 0 AndAlso invalidRectangle.Height > 0 Then
                Using bmp As New Bitmap(invalidRectangle.Width, invalidRectangle.Height), g As Graphics = Graphics.FromImage(bmp), cache As New DrawCache()
                    g.TranslateTransform(-invalidRectangle.X, -invalidRectangle.Y)
                    Me.DrawElement(New UIElementDrawParams(g, invalidRectangle, cache, usesThemes))
                    graphics.DrawImageUnscaled(bmp, invalidRectangle.Location)
                End Using
            Else
                Using cache As New DrawCache()
                    Me.DrawElement(New UIElementDrawParams(graphics, invalidRectangle, cache, usesThemes))
                End Using
            End If
        End Sub

        Friend Sub DrawElement(ByVal parentParams As UIElementDrawParams)
            If rectValue.Width <= 0 OrElse rectValue.Height <= 0 OrElse Not rectValue.IntersectsWith(parentParams.InvalidRect) Then Return
            Me.VerifyChildElements(False)
            drawing = True
            Try
                Me.OnBeforeDraw()
                Dim app As New AppearanceData()
                Dim flags As AppearancePropFlags = AppearancePropFlags.AllRender
                Me.InitAppearance(app, flags)
                Dim dp As UIElementDrawParams = parentParams.WithAppearance(app)
                If Not (dp.UsesThemes AndAlso Me.DrawTheme(dp)) Then
                    Me.DrawBackColor(dp)
                    Me.DrawImageBackground(dp)
                    Me.DrawBorders(dp)
                End If
                Me.DrawForeground(dp)
                If childElementsCollection IsNot Nothing AndAlso childElementsCollection.Count > 0 Then
                    Dim g As Graphics = dp.Graphics
                    Dim oldClip As Region = Nothing
                    If Me.ClipChildren Then
                        oldClip = g.Clip
                        g.IntersectClip(Me.RectInsideBorders)
                    End If
                    For i As Integer = 0 To childElementsCollection.Count - 1
                        Dim child As UIElement = childElementsCollection(i)
                        If child IsNot Nothing Then child.DrawElement(dp)
                    Next
                    If oldClip IsNot Nothing Then
                        g.Clip = oldClip
                        oldClip.Dispose()
                    End If
                End If
                If Me.DrawsFocusRect Then
                    Dim c As Control = Me.Control
                    If c IsNot Nothing AndAlso c.ContainsFocus Then Me.DrawFocus(dp)
                End If
                Me.DrawOverlay(dp)
                Me.OnAfterDraw(dp)
            Finally
                drawing = False
            End Try
        End Sub

        Friend Overridable Sub DrawOverlay(ByRef drawParams As UIElementDrawParams)
        End Sub

        Protected Overridable Sub OnBeforeDraw()
        End Sub

        Protected Overridable Sub OnAfterDraw(ByRef drawParams As UIElementDrawParams)
        End Sub

        ' Draws the element in a themed style instead of back colour and borders; False when it did not.
        Protected Overridable Function DrawTheme(ByRef drawParams As UIElementDrawParams) As Boolean
            Return False
        End Function

        Protected Overridable Sub DrawBackColor(ByRef drawParams As UIElementDrawParams)
            Dim app As AppearanceData = drawParams.AppearanceData
            Dim back As Color = app.BackColor
            If Not Me.Enabled AndAlso app.HasPropertyBeenSet(AppearancePropFlags.BackColorDisabled) Then back = app.BackColorDisabled
            If back.IsEmpty OrElse back.A = 0 Then Return
            Dim r As Rectangle = Me.Rect
            If app.BackGradientStyle <> GradientStyle.None AndAlso Not app.BackColor2.IsEmpty Then
                Using br As New LinearGradientBrush(r, back, app.BackColor2, If(app.BackGradientStyle = GradientStyle.Vertical, LinearGradientMode.Vertical, LinearGradientMode.Horizontal))
                    drawParams.Graphics.FillRectangle(br, r)
                End Using
            Else
                drawParams.Graphics.FillRectangle(drawParams.GetBrush(back), r)
            End If
        End Sub

        Protected Overridable Sub DrawImageBackground(ByRef drawParams As UIElementDrawParams)
            Dim image As Image = drawParams.AppearanceData.ImageBackground
            If image Is Nothing Then Return
            Dim r As Rectangle = Me.RectInsideBorders
            If r.Width <= 0 OrElse r.Height <= 0 Then Return
            Dim g As Graphics = drawParams.Graphics
            Select Case drawParams.AppearanceData.ImageBackgroundStyle
                Case ImageBackgroundStyle.Tiled
                    Using br As New TextureBrush(image)
                        br.TranslateTransform(r.X, r.Y)
                        g.FillRectangle(br, r)
                    End Using
                Case ImageBackgroundStyle.Centered
                    Dim target As New Rectangle(0, 0, image.Width, image.Height)
                    DrawUtility.AdjustHAlign(HAlign.Center, target, r)
                    DrawUtility.AdjustVAlign(VAlign.Middle, target, r)
                    Dim oldClip As Region = g.Clip
                    g.IntersectClip(r)
                    g.DrawImage(image, target)
                    g.Clip = oldClip
                Case Else
                    g.DrawImage(image, r)
            End Select
        End Sub

        Protected Overridable Sub DrawBorders(ByRef drawParams As UIElementDrawParams)
            DrawUtility.DrawBorders(drawParams.Graphics, Me.Rect, Me.BorderStyle, Me.BorderSides, drawParams.AppearanceData.BorderColor, drawParams.Cache)
        End Sub

        Protected Overridable Sub DrawForeground(ByRef drawParams As UIElementDrawParams)
        End Sub

        Protected Overridable Sub DrawFocus(ByRef drawParams As UIElementDrawParams)
            Dim r As Rectangle = Me.RectInsideBorders
            r.Inflate(-1, -1)
            If r.Width > 0 AndAlso r.Height > 0 Then ControlPaint.DrawFocusRectangle(drawParams.Graphics, r)
        End Sub

#End Region

#Region "Mouse"

        ' The mouse notifications go to the element under the mouse and, unless an element handles
        ' them, on to its parents.
        Protected Overridable Function OnMouseDown(e As MouseEventArgs, adjustableArea As Boolean, ByRef captureMouseForElement As UIElement) As Boolean
            If parentElement IsNot Nothing Then Return parentElement.OnMouseDown(e, adjustableArea, captureMouseForElement)
            Return False
        End Function

        Protected Overridable Function OnMouseUp(e As MouseEventArgs) As Boolean
            If parentElement IsNot Nothing Then Return parentElement.OnMouseUp(e)
            Return False
        End Function

        Protected Overridable Sub OnMouseMove(e As MouseEventArgs)
            If parentElement IsNot Nothing Then parentElement.OnMouseMove(e)
        End Sub

        Protected Overridable Sub OnClick()
            If parentElement IsNot Nothing Then parentElement.OnClick()
        End Sub

        Protected Overridable Sub OnDoubleClick(adjustableArea As Boolean)
            If parentElement IsNot Nothing Then parentElement.OnDoubleClick(False)
        End Sub

        Protected Overridable Sub OnMouseEnter()
        End Sub

        Protected Overridable Sub OnMouseLeave()
        End Sub

        Protected Overridable ReadOnly Property WantsMouseHoverNotification As Boolean
            Get
                Return False
            End Get
        End Property

        Protected Overridable Sub OnMouseHover()
        End Sub

        ' The element lost the mouse capture before the button came up.
        Protected Overridable Sub OnCaptureAborted()
        End Sub

        Friend Function InternalMouseDown(e As MouseEventArgs, adjustableArea As Boolean, ByRef capture As UIElement) As Boolean
            Return Me.OnMouseDown(e, adjustableArea, capture)
        End Function

        Friend Function InternalMouseUp(e As MouseEventArgs) As Boolean
            Return Me.OnMouseUp(e)
        End Function

        Friend Sub InternalMouseMove(e As MouseEventArgs)
            Me.OnMouseMove(e)
        End Sub

        Friend Sub InternalClick()
            Me.OnClick()
        End Sub

        Friend Sub InternalDoubleClick(adjustableArea As Boolean)
            Me.OnDoubleClick(adjustableArea)
        End Sub

        Friend Sub InternalMouseEnter()
            Me.OnMouseEnter()
        End Sub

        Friend Sub InternalMouseLeave()
            Me.OnMouseLeave()
        End Sub

        Friend Function InternalHover() As Boolean
            If Not Me.WantsMouseHoverNotification Then Return False
            Me.OnMouseHover()
            Return True
        End Function

        Friend Sub InternalCaptureAborted()
            Me.OnCaptureAborted()
        End Sub

#End Region

    End Class

End Namespace
