' Stand-in for the grid vendor's Infragistics.Win base library: the control base class of the
' grid controls, the tool tip window, the drag image, the type list box and the theme colours.
Imports System.Windows.Forms.VisualStyles

Namespace Infragistics.Win

    ' A control drawn and operated through an element tree (ControlUIElement): it paints the tree
    ' and passes mouse and keyboard input to it.
    Public Class UltraControlBase
        Inherits Control

        Private supportThemesValue As Boolean = True

        Public Sub New()
            Me.SetStyle(ControlStyles.UserPaint Or ControlStyles.AllPaintingInWmPaint Or ControlStyles.OptimizedDoubleBuffer Or ControlStyles.ResizeRedraw, True)
        End Sub

        Protected Overridable ReadOnly Property ControlUIElement As ControlUIElementBase
            Get
                Return Nothing
            End Get
        End Property

        ' Themed drawing is used where this is set and the platform supports it.
        Public Property SupportThemes As Boolean
            Get
                Return supportThemesValue
            End Get
            Set(value As Boolean)
                If value = supportThemesValue Then Return
                supportThemesValue = value
                Me.Invalidate()
            End Set
        End Property

        Protected Overridable Sub OnMouseEnterElement(e As UIElementEventArgs)
        End Sub

        Protected Overridable Sub OnMouseLeaveElement(e As UIElementEventArgs)
        End Sub

        Friend Sub InternalMouseEnterElement(e As UIElementEventArgs)
            Me.OnMouseEnterElement(e)
        End Sub

        Friend Sub InternalMouseLeaveElement(e As UIElementEventArgs)
            Me.OnMouseLeaveElement(e)
        End Sub

        Protected Overrides Sub OnPaint(e As PaintEventArgs)
            MyBase.OnPaint(e)
            Dim element As ControlUIElementBase = Me.ControlUIElement
            If element IsNot Nothing Then element.ProcessPaint(e)
        End Sub

        Protected Overrides Sub OnResize(e As EventArgs)
            MyBase.OnResize(e)
            Dim element As ControlUIElementBase = Me.ControlUIElement
            If element IsNot Nothing Then element.Rect = Me.ClientRectangle
        End Sub

        Protected Overrides Sub OnMouseDown(e As MouseEventArgs)
            Dim element As ControlUIElementBase = Me.ControlUIElement
            If element IsNot Nothing Then element.ProcessMouseDown(e)
            MyBase.OnMouseDown(e)
        End Sub

        Protected Overrides Sub OnMouseUp(e As MouseEventArgs)
            Dim element As ControlUIElementBase = Me.ControlUIElement
            If element IsNot Nothing Then element.ProcessMouseUp(e)
            MyBase.OnMouseUp(e)
        End Sub

        Protected Overrides Sub OnMouseMove(e As MouseEventArgs)
            Dim element As ControlUIElementBase = Me.ControlUIElement
            If element IsNot Nothing Then element.ProcessMouseMove(e)
            MyBase.OnMouseMove(e)
        End Sub

        Protected Overrides Sub OnMouseLeave(e As EventArgs)
            Dim element As ControlUIElementBase = Me.ControlUIElement
            If element IsNot Nothing Then element.ProcessMouseLeave()
            MyBase.OnMouseLeave(e)
        End Sub

        Protected Overrides Sub OnDoubleClick(e As EventArgs)
            Dim element As ControlUIElementBase = Me.ControlUIElement
            If element IsNot Nothing Then element.ProcessDoubleClick()
            MyBase.OnDoubleClick(e)
        End Sub

        Protected Overrides Sub OnLostFocus(e As EventArgs)
            Dim element As ControlUIElementBase = Me.ControlUIElement
            If element IsNot Nothing Then element.ProcessCaptureLost()
            MyBase.OnLostFocus(e)
        End Sub

        ' Key actions run after the KeyDown event, unless a handler handled the key.
        Protected Overrides Sub OnKeyDown(e As KeyEventArgs)
            MyBase.OnKeyDown(e)
            Dim element As ControlUIElementBase = Me.ControlUIElement
            If element IsNot Nothing Then element.ProcessKeyDown(e)
        End Sub

        ' Keys with a key action in the current state reach OnKeyDown.
        Protected Overrides Function IsInputKey(keyData As Keys) As Boolean
            If MyBase.IsInputKey(keyData) Then Return True
            Dim element As ControlUIElementBase = Me.ControlUIElement
            If element Is Nothing Then Return False
            Dim mappings As KeyActionMappingsBase = element.InternalKeyActionMappings
            Return mappings IsNot Nothing AndAlso mappings.IsKeyMapped(keyData, element.InternalCurrentState)
        End Function
    End Class

    ' A small top-level window that shows a text (or an editor's text for a value) over an area.
    Public Class ToolTip
        Implements IDisposable

        Private ReadOnly owner As Control
        Private window As TipWindow
        Private textValue As String = String.Empty
        Private fontValue As Font
        Private marginValue As New Padding(1)
        Private autoPopDelayValue As Integer
        Private popTimer, delayTimer As Timer
        Private pendingBounds As Rectangle

        Public Sub New(owner As Control)
            Me.owner = owner
        End Sub

        Public Property ToolTipText As String
            Get
                Return textValue
            End Get
            Set(value As String)
                textValue = If(value, String.Empty)
                If window IsNot Nothing Then window.Invalidate()
            End Set
        End Property

        Public Property Font As Font
            Get
                Return If(fontValue, If(owner IsNot Nothing, owner.Font, Control.DefaultFont))
            End Get
            Set(value As Font)
                fontValue = value
            End Set
        End Property

        ' Milliseconds the tip stays up; 0 keeps it until hidden.
        Public Property AutoPopDelay As Integer
            Get
                Return autoPopDelayValue
            End Get
            Set(value As Integer)
                autoPopDelayValue = Math.Max(0, value)
            End Set
        End Property

        Public ReadOnly Property Control As Control
            Get
                Return Me.TipForm
            End Get
        End Property

        Private ReadOnly Property TipForm As TipWindow
            Get
                If window Is Nothing OrElse window.IsDisposed Then window = New TipWindow(Me)
                Return window
            End Get
        End Property

        Public Sub SetMargin(left As Integer, top As Integer, right As Integer, bottom As Integer)
            marginValue = New Padding(left, top, right, bottom)
        End Sub

        Friend ReadOnly Property Margin As Padding
            Get
                Return marginValue
            End Get
        End Property

        ' The size that shows the whole text with the margins and a one pixel border.
        Public Function CalcRequiredSize() As Size
            Dim text As Size = TextRenderer.MeasureText(If(textValue.Length = 0, " ", textValue), Me.Font)
            Return New Size(text.Width + marginValue.Horizontal + 2, text.Height + marginValue.Vertical + 2)
        End Function

        ' Shows the tip over rect (screen coordinates) after initialDelay ms: grown to fit the text
        ' if sizeToText, kept on the screen as asked, and moved off exclusionRect when avoidExclusion.
        Public Sub Show(rect As Rectangle, initialDelay As Integer, keepOnScreenHorizontally As Boolean, keepOnScreenVertically As Boolean,
                        sizeToText As Boolean, exclusionRect As Rectangle, avoidExclusion As Boolean, activate As Boolean)
            Dim r As Rectangle = rect
            If sizeToText Then
                Dim req As Size = Me.CalcRequiredSize()
                r.Width = Math.Max(r.Width, req.Width)
                r.Height = Math.Max(r.Height, req.Height)
            End If
            Dim area As Rectangle = Screen.FromRectangle(r).WorkingArea
            If avoidExclusion AndAlso Not exclusionRect.IsEmpty AndAlso r.IntersectsWith(exclusionRect) Then
                r.X = exclusionRect.Left - r.Width
                If r.X < area.Left Then r.X = exclusionRect.Right
            End If
            If keepOnScreenHorizontally Then r.X = Math.Max(area.Left, Math.Min(r.X, area.Right - r.Width))
            If keepOnScreenVertically Then r.Y = Math.Max(area.Top, Math.Min(r.Y, area.Bottom - r.Height))
            pendingBounds = r
            StopTimers()
            If initialDelay > 0 Then
                delayTimer = New Timer() With {.Interval = initialDelay}
                AddHandler delayTimer.Tick, Sub(s, e)
                                                StopTimers()
                                                ShowNow(activate)
                                            End Sub
                delayTimer.Start()
            Else
                ShowNow(activate)
            End If
        End Sub

        ' Shows the text the editor gives for the owner's value.
        Public Sub Show(rect As Rectangle, keepOnScreenHorizontally As Boolean, keepOnScreenVertically As Boolean, sizeToText As Boolean,
                        exclusionRect As Rectangle, avoidExclusion As Boolean, activate As Boolean,
                        editor As EmbeddableEditorBase, owner As EmbeddableEditorOwnerBase, ownerContext As Object)
            If editor IsNot Nothing AndAlso owner IsNot Nothing Then
                Dim text As String = editor.DataValueToText(owner.GetValue(ownerContext), owner, ownerContext)
                Me.ToolTipText = If(text, owner.GetText(ownerContext))
            End If
            Me.Show(rect, 0, keepOnScreenHorizontally, keepOnScreenVertically, sizeToText, exclusionRect, avoidExclusion, activate)
        End Sub

        Private Sub ShowNow(activate As Boolean)
            Dim w As TipWindow = Me.TipForm
            w.Font = Me.Font
            w.Bounds = pendingBounds
            If Not w.Visible Then w.Show()
            w.Invalidate()
            If activate Then w.Activate()
            If autoPopDelayValue > 0 Then
                popTimer = New Timer() With {.Interval = autoPopDelayValue}
                AddHandler popTimer.Tick, Sub(s, e) Me.Hide()
                popTimer.Start()
            End If
        End Sub

        Private Sub StopTimers()
            If delayTimer IsNot Nothing Then delayTimer.Dispose() : delayTimer = Nothing
            If popTimer IsNot Nothing Then popTimer.Dispose() : popTimer = Nothing
        End Sub

        Public Sub Hide()
            StopTimers()
            If window IsNot Nothing AndAlso Not window.IsDisposed Then window.Hide()
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            StopTimers()
            If window IsNot Nothing Then window.Dispose()
        End Sub

        Private Class TipWindow
            Inherits Form
            Private ReadOnly tip As ToolTip

            Public Sub New(tip As ToolTip)
                Me.tip = tip
                Me.FormBorderStyle = FormBorderStyle.None
                Me.ShowInTaskbar = False
                Me.StartPosition = FormStartPosition.Manual
                Me.TopMost = True
                Me.BackColor = SystemColors.Info
                Me.ForeColor = SystemColors.InfoText
                Me.SetStyle(ControlStyles.AllPaintingInWmPaint Or ControlStyles.OptimizedDoubleBuffer Or ControlStyles.UserPaint, True)
            End Sub

            Protected Overrides ReadOnly Property ShowWithoutActivation As Boolean
                Get
                    Return True
                End Get
            End Property

            Protected Overrides Sub OnPaint(e As PaintEventArgs)
                Dim r As Rectangle = Me.ClientRectangle
                e.Graphics.DrawRectangle(SystemPens.InfoText, r.X, r.Y, r.Width - 1, r.Height - 1)
                Dim m As Padding = tip.Margin
                Dim textRect As New Rectangle(r.X + 1 + m.Left, r.Y + 1 + m.Top, r.Width - 2 - m.Horizontal, r.Height - 2 - m.Vertical)
                TextRenderer.DrawText(e.Graphics, tip.ToolTipText, Me.Font, textRect, Me.ForeColor, TextFormatFlags.Left Or TextFormatFlags.Top)
            End Sub
        End Class
    End Class

    ' The half transparent image of what is being dragged, following the mouse.
    Public Class DragEffect
        Implements IDisposable

        Private ReadOnly owner As Control
        Private strategy As Object
        Private image As Bitmap
        Private shape As Region
        Private window As Form

        Public Sub New(control As Control)
            owner = control
        End Sub

        Public ReadOnly Property DragStrategy As Object
            Get
                Return strategy
            End Get
        End Property

        Public Sub Setup(dragStrategy As Object, dragType As [Enum])
            strategy = dragStrategy
        End Sub

        ' The image to show (width x height), limited to region when one is given.
        Public Sub SetBitmap(bitmap As Bitmap, width As Integer, height As Integer, region As Region)
            If image IsNot Nothing AndAlso image IsNot bitmap Then image.Dispose()
            image = bitmap
            shape = region
            If window IsNot Nothing Then window.Size = New Size(width, height)
        End Sub

        Public Sub Display()
            If image Is Nothing Then Return
            If window Is Nothing OrElse window.IsDisposed Then
                window = New DragWindow()
            End If
            window.BackgroundImage = image
            window.Size = image.Size
            window.Region = If(shape Is Nothing, Nothing, shape.Clone())
            Me.MoveTo(If(owner Is Nothing, Control.MousePosition, owner.PointToClient(Control.MousePosition)))
            If Not window.Visible Then window.Show()
        End Sub

        ' point is in the control's client coordinates.
        Public Sub OnDragMove(point As Point)
            If window Is Nothing OrElse Not window.Visible Then Return
            Me.MoveTo(point)
        End Sub

        Private Sub MoveTo(point As Point)
            Dim screen As Point = If(owner Is Nothing, point, owner.PointToScreen(point))
            window.Location = New Point(screen.X - window.Width \ 2, screen.Y - window.Height \ 2)
        End Sub

        Public Sub Hide()
            If window IsNot Nothing AndAlso Not window.IsDisposed Then window.Hide()
            strategy = Nothing
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            If window IsNot Nothing Then window.Dispose()
            If image IsNot Nothing Then image.Dispose()
        End Sub

        Private Class DragWindow
            Inherits Form

            Public Sub New()
                Me.FormBorderStyle = FormBorderStyle.None
                Me.ShowInTaskbar = False
                Me.StartPosition = FormStartPosition.Manual
                Me.TopMost = True
                Me.Opacity = 0.6
                Me.BackgroundImageLayout = ImageLayout.None
            End Sub

            Protected Overrides ReadOnly Property ShowWithoutActivation As Boolean
                Get
                    Return True
                End Get
            End Property
        End Class
    End Class

    ' A list of items to pick one from (in a drop-down editor); remembers whether an item was clicked.
    Public Class DropDownListBox
        Inherits ListBox

        Private itemClicked As Boolean

        Public Sub New(items As Object(), selectedItem As Object)
            Me.BorderStyle = BorderStyle.None
            Me.Items.AddRange(items)
            Me.SelectedItem = selectedItem
        End Sub

        Public ReadOnly Property WasItemClicked As Boolean
            Get
                Return itemClicked
            End Get
        End Property

        Protected Overrides Sub OnMouseUp(e As MouseEventArgs)
            itemClicked = Me.IndexFromPoint(e.Location) >= 0
            MyBase.OnMouseUp(e)
        End Sub

        Protected Overrides Sub OnClick(e As EventArgs)
            itemClicked = itemClicked OrElse Me.SelectedIndex >= 0
            MyBase.OnClick(e)
        End Sub
    End Class

    ' Office 2003 style colours, derived from the system colours.
    Public NotInheritable Class Office2003Colors
        Private Sub New()
        End Sub

        Friend Shared Function Blend(a As Color, b As Color, amountOfA As Double) As Color
            Return Color.FromArgb(CInt(a.R * amountOfA + b.R * (1 - amountOfA)), CInt(a.G * amountOfA + b.G * (1 - amountOfA)), CInt(a.B * amountOfA + b.B * (1 - amountOfA)))
        End Function

        Public Shared ReadOnly Property ToolBorder As Color
            Get
                Return Blend(SystemColors.Highlight, SystemColors.ControlDark, 0.5)
            End Get
        End Property

        Public Shared ReadOnly Property ToolbarGradientLight As Color
            Get
                Return Blend(SystemColors.Window, SystemColors.Control, 0.7)
            End Get
        End Property

        Public Shared ReadOnly Property ToolbarGradientDark As Color
            Get
                Return SystemColors.Control
            End Get
        End Property

        Public Shared ReadOnly Property HighlightNotPressedGradientLight As Color
            Get
                Return Blend(SystemColors.Highlight, SystemColors.Window, 0.2)
            End Get
        End Property

        Public Shared ReadOnly Property HighlightNotPressedGradientDark As Color
            Get
                Return Blend(SystemColors.Highlight, SystemColors.Window, 0.4)
            End Get
        End Property

        Public Shared ReadOnly Property HighlightMouseDownGradientLight As Color
            Get
                Return Blend(SystemColors.Highlight, SystemColors.Window, 0.45)
            End Get
        End Property

        Public Shared ReadOnly Property HighlightMouseDownGradientDark As Color
            Get
                Return Blend(SystemColors.Highlight, SystemColors.Window, 0.65)
            End Get
        End Property
    End Class

    ' Office XP style item highlight colours, derived from the system colours.
    Public NotInheritable Class XPItemColor
        Private Sub New()
        End Sub

        Public Shared ReadOnly Property HighlightMouseOver As Color
            Get
                Return Office2003Colors.Blend(SystemColors.Highlight, SystemColors.Window, 0.3)
            End Get
        End Property

        Public Shared ReadOnly Property HighlightMouseDown As Color
            Get
                Return Office2003Colors.Blend(SystemColors.Highlight, SystemColors.Window, 0.5)
            End Get
        End Property
    End Class

    Public NotInheritable Class ThemedEdit
        Private Sub New()
        End Sub

        Public Enum EditState
            Normal
            [ReadOnly]
            Disabled
        End Enum
    End Class

    ' Draws the edit field of the current visual style.
    Public Class XPEditTheme
        Friend Sub New()
        End Sub

        Public Function DrawEditArea(state As ThemedEdit.EditState, ByRef drawParams As UIElementDrawParams, rect As Rectangle, invalidRect As Rectangle) As Boolean
            If Not XPThemes.ThemesSupported OrElse Not TextBoxRenderer.IsSupported OrElse Not rect.IntersectsWith(invalidRect) Then Return False
            Dim s As TextBoxState = If(state = ThemedEdit.EditState.Disabled, TextBoxState.Disabled, If(state = ThemedEdit.EditState.ReadOnly, TextBoxState.Readonly, TextBoxState.Normal))
            TextBoxRenderer.DrawTextBox(drawParams.Graphics, rect, s)
            Return True
        End Function
    End Class

    Public NotInheritable Class XPThemes
        Private Shared ReadOnly editTheme As New XPEditTheme()

        Private Sub New()
        End Sub

        Public Shared ReadOnly Property ThemesSupported As Boolean
            Get
                Return Application.RenderWithVisualStyles
            End Get
        End Property

        Public Shared ReadOnly Property Edit As XPEditTheme
            Get
                Return editTheme
            End Get
        End Property
    End Class

End Namespace
