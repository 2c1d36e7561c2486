' Stand-in for the grid vendor's Infragistics.Win base library: the common element kinds
' (buttons, images, text, text supplied by a provider, expansion indicators).
Imports System.Drawing.Text

Namespace Infragistics.Win

    ' Supplies border, cursor and appearance of elements that are drawn for an object.
    Public Interface IUIElementProvider
        Function GetBorderSides(element As UIElement) As Border3DSide
        Function GetBorderStyle(element As UIElement) As UIElementBorderStyle
        Function GetCursor(element As UIElement) As Cursor
        Sub InitElementAppearance(element As UIElement, ByRef appearanceData As AppearanceData, ByRef requestedProps As AppearancePropFlags)
    End Interface

    ' Supplies the text (and how to show it) of a DependentTextUIElement.
    Public Interface IUIElementTextProvider
        Function GetText(element As DependentTextUIElement) As String
        Sub AdjustTextDisplayRect(element As DependentTextUIElement, ByRef displayRect As Rectangle)
        Sub GetTextPadding(element As DependentTextUIElement, ByRef padding As Size)
        Function HotkeyPrefix(element As DependentTextUIElement) As HotkeyPrefix
        Function IsMultiLine(element As DependentTextUIElement) As Boolean
        Function IsVertical(element As DependentTextUIElement) As Boolean
        Function WrapText(element As DependentTextUIElement) As Boolean
    End Interface

    ' A text provider for one element: single-line text without padding unless overridden.
    Public MustInherit Class TextProviderBase
        Implements IUIElementTextProvider

        Protected Sub New(element As UIElement)
        End Sub

        Public Overridable Function GetText(element As DependentTextUIElement) As String Implements IUIElementTextProvider.GetText
            Return String.Empty
        End Function

        Public Overridable Sub AdjustTextDisplayRect(element As DependentTextUIElement, ByRef displayRect As Rectangle) Implements IUIElementTextProvider.AdjustTextDisplayRect
        End Sub

        Public Overridable Sub GetTextPadding(element As DependentTextUIElement, ByRef padding As Size) Implements IUIElementTextProvider.GetTextPadding
        End Sub

        Public Overridable Function HotkeyPrefix(element As DependentTextUIElement) As HotkeyPrefix Implements IUIElementTextProvider.HotkeyPrefix
            Return System.Drawing.Text.HotkeyPrefix.None
        End Function

        Public Overridable Function IsMultiLine(element As DependentTextUIElement) As Boolean Implements IUIElementTextProvider.IsMultiLine
            Return False
        End Function

        Public Overridable Function IsVertical(element As DependentTextUIElement) As Boolean Implements IUIElementTextProvider.IsVertical
            Return False
        End Function

        Public Overridable Function WrapText(element As DependentTextUIElement) As Boolean Implements IUIElementTextProvider.WrapText
            Return False
        End Function
    End Class

    ' Pressed with the left button and clicked when released over it (ElementClick / OnClick).
    Public Class ButtonUIElementBase
        Inherits UIElement

        Private mouseDown As Boolean

        Public Event ElementClick As UIElementEventHandler

        Public Sub New(parent As UIElement)
            MyBase.New(parent)
        End Sub

        Public ReadOnly Property IsMouseDown As Boolean
            Get
                Return mouseDown
            End Get
        End Property

        Public ReadOnly Property ButtonState As UIElementButtonState
            Get
                If Not mouseDown Then Return UIElementButtonState.Normal
                Dim c As Control = Me.ControlElement?.DisplayControlOrOwner
                If c IsNot Nothing AndAlso Me.PointInElement(c.PointToClient(Control.MousePosition)) Then Return UIElementButtonState.ActiveAndPressed
                Return UIElementButtonState.Pushed
            End Get
        End Property

        Public Overridable ReadOnly Property ButtonStyle As UIElementButtonStyle
            Get
                Return UIElementButtonStyle.Button3D
            End Get
        End Property

        Protected Overridable ReadOnly Property CanClickButton As Boolean
            Get
                Return Me.Enabled
            End Get
        End Property

        Public Overrides ReadOnly Property BorderStyle As UIElementBorderStyle
            Get
                If Me.ButtonStyle = UIElementButtonStyle.Flat Then Return UIElementBorderStyle.Solid
                Return If(Me.ButtonState = UIElementButtonState.ActiveAndPressed, UIElementBorderStyle.Inset, UIElementBorderStyle.Raised)
            End Get
        End Property

        ' A button face unless the owner set colours.
        Protected Overrides Sub InitAppearance(ByRef appearance As AppearanceData, ByRef requestedProps As AppearancePropFlags)
            If (requestedProps And AppearancePropFlags.BackColor) <> 0 AndAlso Not appearance.HasPropertyBeenSet(AppearancePropFlags.BackColor) Then appearance.BackColor = SystemColors.Control
            If (requestedProps And AppearancePropFlags.ForeColor) <> 0 AndAlso Not appearance.HasPropertyBeenSet(AppearancePropFlags.ForeColor) Then appearance.ForeColor = SystemColors.ControlText
            requestedProps = requestedProps And Not (AppearancePropFlags.BackColor Or AppearancePropFlags.ForeColor)
        End Sub

        Protected Overrides Function OnMouseDown(e As MouseEventArgs, adjustableArea As Boolean, ByRef captureMouseForElement As UIElement) As Boolean
            If e.Button <> MouseButtons.Left OrElse adjustableArea Then Return MyBase.OnMouseDown(e, adjustableArea, captureMouseForElement)
            mouseDown = True
            captureMouseForElement = Me
            Me.Invalidate()
            Return True
        End Function

        Protected Overrides Function OnMouseUp(e As MouseEventArgs) As Boolean
            If Not mouseDown Then Return MyBase.OnMouseUp(e)
            mouseDown = False
            Me.Invalidate()
            If Me.PointInElement(e.Location) AndAlso Me.CanClickButton Then Me.OnClick()
            Return True
        End Function

        Protected Overrides Sub OnCaptureAborted()
            mouseDown = False
            Me.Invalidate()
        End Sub

        Protected Overrides Sub OnClick()
            RaiseEvent ElementClick(Me, New UIElementEventArgs(Me))
        End Sub
    End Class

    Public Class ButtonUIElement
        Inherits ButtonUIElementBase

        Public Sub New(parent As UIElement)
            MyBase.New(parent)
        End Sub
    End Class

    ' A button showing a down arrow.
    Public Class DropDownButtonUIElement
        Inherits ButtonUIElementBase

        Public Sub New(parent As UIElement)
            MyBase.New(parent)
        End Sub

        Public ReadOnly Property ButtonType As UIElementButtonType
            Get
                Return UIElementButtonType.DropDown
            End Get
        End Property

        Public Overrides ReadOnly Property ButtonStyle As UIElementButtonStyle
            Get
                Return UIElementButtonStyle.ComboBox
            End Get
        End Property

        Protected Overrides Sub DrawForeground(ByRef drawParams As UIElementDrawParams)
            drawParams.DrawArrowIndicator(ScrollButton.Down, Me.RectInsideBorders, New Size(7, 7), Me.ButtonState, Me.ButtonStyle, Me.ButtonType, Me.Enabled, False)
        End Sub
    End Class

    ' An image, drawn at its own size or (Scaled) stretched to the element; greyed when disabled.
    Public Class ImageUIElement
        Inherits UIElement

        Private _image As Image
        Private _scaled As Boolean

        Public Sub New(parent As UIElement, image As Image)
            MyBase.New(parent)
            _image = image
        End Sub

        Public Property Image As Image
            Get
                Return _image
            End Get
            Set(value As Image)
                _image = value
            End Set
        End Property

        Public Property Scaled As Boolean
            Get
                Return _scaled
            End Get
            Set(value As Boolean)
                _scaled = value
            End Set
        End Property

        Protected Overrides Sub DrawBackColor(ByRef drawParams As UIElementDrawParams)
        End Sub

        Protected Overrides Sub DrawImageBackground(ByRef drawParams As UIElementDrawParams)
        End Sub

        Protected Overrides Sub DrawForeground(ByRef drawParams As UIElementDrawParams)
            If _image Is Nothing Then Return
            Dim r As Rectangle = If(_scaled, Me.Rect, New Rectangle(Me.Rect.Location, _image.Size))
            Dim g As Graphics = drawParams.Graphics
            Dim oldClip As Region = g.Clip
            g.IntersectClip(Me.Rect)
            If Me.Enabled Then
                g.DrawImage(_image, r)
            Else
                Using bmp As New Bitmap(_image, r.Size)
                    ControlPaint.DrawImageDisabled(g, bmp, r.X, r.Y, Color.Transparent)
                End Using
            End If
            g.Clip = oldClip
        End Sub
    End Class

    ' Draws its text with the resolved appearance inside its borders and padding.
    Public Class TextUIElementBase
        Inherits UIElement

        Private _text As String = String.Empty
        Private _multiLine, _wrapText, _vertical As Boolean
        Private _padding As Size
        Private _hotkeyPrefix As HotkeyPrefix = System.Drawing.Text.HotkeyPrefix.None

        Public Sub New(parent As UIElement)
            MyBase.New(parent)
        End Sub

        Public Overridable Property Text As String
            Get
                Return _text
            End Get
            Set(value As String)
                _text = value
            End Set
        End Property

        Public Overridable Property MultiLine As Boolean
            Get
                Return _multiLine
            End Get
            Set(value As Boolean)
                _multiLine = value
            End Set
        End Property

        Public Overridable Property WrapText As Boolean
            Get
                Return _wrapText
            End Get
            Set(value As Boolean)
                _wrapText = value
            End Set
        End Property

        Public Overridable Property Vertical As Boolean
            Get
                Return _vertical
            End Get
            Set(value As Boolean)
                _vertical = value
            End Set
        End Property

        Public Overridable Property Padding As Size
            Get
                Return _padding
            End Get
            Set(value As Size)
                _padding = value
            End Set
        End Property

        Public Overridable Property HotkeyPrefix As HotkeyPrefix
            Get
                Return _hotkeyPrefix
            End Get
            Set(value As HotkeyPrefix)
                _hotkeyPrefix = value
            End Set
        End Property

        ' Text elements are transparent unless a derived element says otherwise.
        Protected Overridable ReadOnly Property DrawsBackColor As Boolean
            Get
                Return False
            End Get
        End Property

        Protected Overrides Sub DrawBackColor(ByRef drawParams As UIElementDrawParams)
            If Me.DrawsBackColor Then MyBase.DrawBackColor(drawParams)
        End Sub

        Protected Overrides Sub DrawImageBackground(ByRef drawParams As UIElementDrawParams)
            If Me.DrawsBackColor Then MyBase.DrawImageBackground(drawParams)
        End Sub

        Protected Overridable Function GetTextRect() As Rectangle
            Dim r As Rectangle = Me.RectInsideBorders
            Dim p As Size = Me.Padding
            r.Inflate(-p.Width, -p.Height)
            Return r
        End Function

        Protected Overrides Sub DrawForeground(ByRef drawParams As UIElementDrawParams)
            Dim c As Control = Me.Control
            Dim app As AppearanceData = drawParams.AppearanceData
            DrawUtility.DrawText(drawParams.Graphics, Me.Text, Me.GetTextRect(), app, If(c Is Nothing, Nothing, c.Font), Me.Enabled,
                                 Me.MultiLine, Me.WrapText, Me.Vertical, Me.HotkeyPrefix, drawParams.Cache)
        End Sub
    End Class

    ' A text element with its own alignment (Default leaves the resolved one).
    Public Class TextUIElement
        Inherits TextUIElementBase

        Private _hAlign As HAlign
        Private _vAlign As VAlign

        Public Sub New(parent As UIElement, text As String)
            MyBase.New(parent)
            Me.Text = text
        End Sub

        Public Property TextHAlign As HAlign
            Get
                Return _hAlign
            End Get
            Set(value As HAlign)
                _hAlign = value
            End Set
        End Property

        Public Property TextVAlign As VAlign
            Get
                Return _vAlign
            End Get
            Set(value As VAlign)
                _vAlign = value
            End Set
        End Property

        Protected Overrides Sub InitAppearance(ByRef appearance As AppearanceData, ByRef requestedProps As AppearancePropFlags)
            If _hAlign <> HAlign.Default AndAlso (requestedProps And AppearancePropFlags.TextHAlign) <> 0 Then
                appearance.TextHAlign = _hAlign
                requestedProps = requestedProps And Not AppearancePropFlags.TextHAlign
            End If
            If _vAlign <> VAlign.Default AndAlso (requestedProps And AppearancePropFlags.TextVAlign) <> 0 Then
                appearance.TextVAlign = _vAlign
                requestedProps = requestedProps And Not AppearancePropFlags.TextVAlign
            End If
            MyBase.InitAppearance(appearance, requestedProps)
        End Sub
    End Class

    ' A text element whose text and text settings come from a provider; a provider that is also an
    ' IUIElementProvider gives its borders, cursor and appearance as well.
    Public Class DependentTextUIElement
        Inherits TextUIElementBase

        Private provider As IUIElementTextProvider

        Public Sub New(parent As UIElement, provider As IUIElementTextProvider)
            MyBase.New(parent)
            Me.provider = provider
        End Sub

        Public Sub InitProvider(provider As IUIElementTextProvider)
            Me.provider = provider
            Me.DirtyChildElements(False)
        End Sub

        Private ReadOnly Property ElementProvider As IUIElementProvider
            Get
                Return TryCast(provider, IUIElementProvider)
            End Get
        End Property

        Public Overrides Property Text As String
            Get
                Return If(provider Is Nothing, MyBase.Text, provider.GetText(Me))
            End Get
            Set(value As String)
                MyBase.Text = value
            End Set
        End Property

        Public Overrides Property MultiLine As Boolean
            Get
                Return If(provider Is Nothing, MyBase.MultiLine, provider.IsMultiLine(Me))
            End Get
            Set(value As Boolean)
                MyBase.MultiLine = value
            End Set
        End Property

        Public Overrides Property WrapText As Boolean
            Get
                Return If(provider Is Nothing, MyBase.WrapText, provider.WrapText(Me))
            End Get
            Set(value As Boolean)
                MyBase.WrapText = value
            End Set
        End Property

        Public Overrides Property Vertical As Boolean
            Get
                Return If(provider Is Nothing, MyBase.Vertical, provider.IsVertical(Me))
            End Get
            Set(value As Boolean)
                MyBase.Vertical = value
            End Set
        End Property

        Public Overrides Property HotkeyPrefix As HotkeyPrefix
            Get
                Return If(provider Is Nothing, MyBase.HotkeyPrefix, provider.HotkeyPrefix(Me))
            End Get
            Set(value As HotkeyPrefix)
                MyBase.HotkeyPrefix = value
            End Set
        End Property

        Public Overrides Property Padding As Size
            Get
                Dim p As Size = MyBase.Padding
                If provider IsNot Nothing Then provider.GetTextPadding(Me, p)
                Return p
            End Get
            Set(value As Size)
                MyBase.Padding = value
            End Set
        End Property

        Protected Overrides Function GetTextRect() As Rectangle
            Dim r As Rectangle = MyBase.GetTextRect()
            If provider IsNot Nothing Then provider.AdjustTextDisplayRect(Me, r)
            Return r
        End Function

        Public Overrides ReadOnly Property BorderStyle As UIElementBorderStyle
            Get
                Return If(Me.ElementProvider Is Nothing, MyBase.BorderStyle, Me.ElementProvider.GetBorderStyle(Me))
            End Get
        End Property

        Public Overrides ReadOnly Property BorderSides As Border3DSide
            Get
                Return If(Me.ElementProvider Is Nothing, MyBase.BorderSides, Me.ElementProvider.GetBorderSides(Me))
            End Get
        End Property

        Public Overrides ReadOnly Property Cursor As Cursor
            Get
                Dim c As Cursor = If(Me.ElementProvider Is Nothing, Nothing, Me.ElementProvider.GetCursor(Me))
                Return If(c, MyBase.Cursor)
            End Get
        End Property

        Protected Overrides Sub InitAppearance(ByRef appearance As AppearanceData, ByRef requestedProps As AppearancePropFlags)
            If Me.ElementProvider IsNot Nothing Then Me.ElementProvider.InitElementAppearance(Me, appearance, requestedProps)
            If requestedProps <> AppearancePropFlags.None Then MyBase.InitAppearance(appearance, requestedProps)
        End Sub
    End Class

    ' The plus/minus box that expands or collapses an item when clicked.
    Public Class ExpansionIndicatorUIElement
        Inherits UIElement

        Public Sub New(parent As UIElement)
            MyBase.New(parent)
        End Sub

        Protected Overridable ReadOnly Property CanExpand As Boolean
            Get
                Return True
            End Get
        End Property

        Public Overridable ReadOnly Property IsOpen As Boolean
            Get
                Return False
            End Get
        End Property

        Protected Overridable Sub Toggle()
        End Sub

        Private ReadOnly Property BoxRect As Rectangle
            Get
                Dim size As Integer = Math.Min(9, Math.Min(Me.Rect.Width, Me.Rect.Height))
                Dim r As New Rectangle(0, 0, size, size)
                DrawUtility.AdjustHAlign(HAlign.Center, r, Me.Rect)
                DrawUtility.AdjustVAlign(VAlign.Middle, r, Me.Rect)
                Return r
            End Get
        End Property

        Protected Overrides Sub DrawBackColor(ByRef drawParams As UIElementDrawParams)
            Dim back As Color = drawParams.AppearanceData.BackColor
            If Not back.IsEmpty Then drawParams.Graphics.FillRectangle(drawParams.GetBrush(back), Me.BoxRect)
        End Sub

        Protected Overrides Sub DrawBorders(ByRef drawParams As UIElementDrawParams)
            Dim r As Rectangle = Me.BoxRect
            Dim color As Color = drawParams.AppearanceData.BorderColor
            drawParams.Graphics.DrawRectangle(drawParams.GetPen(DrawCache.PenType.Color, If(color.IsEmpty, SystemColors.ControlDark, color)), r.X, r.Y, r.Width - 1, r.Height - 1)
        End Sub

        Protected Overrides Sub DrawForeground(ByRef drawParams As UIElementDrawParams)
            Dim r As Rectangle = Me.BoxRect
            If r.Width < 5 Then Return
            Dim color As Color = drawParams.AppearanceData.ForeColor
            Dim pen As Pen = drawParams.GetPen(DrawCache.PenType.Color, If(color.IsEmpty, SystemColors.ControlText, color))
            Dim cx As Integer = r.X + r.Width \ 2, cy As Integer = r.Y + r.Height \ 2
            drawParams.Graphics.DrawLine(pen, r.X + 2, cy, r.Right - 3, cy)
            If Not Me.IsOpen Then drawParams.Graphics.DrawLine(pen, cx, r.Y + 2, cx, r.Bottom - 3)
        End Sub

        Protected Overrides Function OnMouseDown(e As MouseEventArgs, adjustableArea As Boolean, ByRef captureMouseForElement As UIElement) As Boolean
            If e.Button <> MouseButtons.Left OrElse Not Me.CanExpand Then Return MyBase.OnMouseDown(e, adjustableArea, captureMouseForElement)
            Me.Toggle()
            Me.Invalidate()
            Return True
        End Function
    End Class

End Namespace
