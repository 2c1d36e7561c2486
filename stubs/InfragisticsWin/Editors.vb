' Stand-in for the grid vendor's Infragistics.Win base library: embeddable editors. An owner (the
' grid column) supplies values for owner contexts (rows); the editor makes the elements that show
' them and edits one of them in place (a text box, a drop-down list, a check box).
Namespace Infragistics.Win

    Public Delegate Sub BeforeExitEditModeEventHandler(sender As Object, e As BeforeExitEditModeEventArgs)

    ' Raised when an editor is about to leave edit mode; cancelling keeps it editing unless ForceExit.
    Public Class BeforeExitEditModeEventArgs
        Inherits CancelEventArgs
        Private ReadOnly _forceExit, _applyChanges As Boolean

        Public Sub New(forceExit As Boolean, applyChanges As Boolean)
            _forceExit = forceExit : _applyChanges = applyChanges
        End Sub

        Public ReadOnly Property ForceExit As Boolean
            Get
                Return _forceExit
            End Get
        End Property

        Public ReadOnly Property ApplyChanges As Boolean
            Get
                Return _applyChanges
            End Get
        End Property
    End Class

    ' A mouse press on an editor's element, handed to the owner first (EatMessage stops it there).
    Public Class EmbeddableMouseDownEventArgs
        Inherits EventArgs
        Private ReadOnly _isButton As Boolean
        Private ReadOnly _mouseArgs As MouseEventArgs

        Public Sub New(element As EmbeddableUIElementBase, isButton As Boolean, mouseArgs As MouseEventArgs)
            _isButton = isButton : _mouseArgs = mouseArgs
        End Sub

        ' Whether the press was on the editor's button part (drop-down button, check box).
        Public ReadOnly Property IsButton As Boolean
            Get
                Return _isButton
            End Get
        End Property

        Public ReadOnly Property MouseArgs As MouseEventArgs
            Get
                Return _mouseArgs
            End Get
        End Property

        Public Property EatMessage As Boolean
    End Class

    Public Interface IProvidesEmbeddableEditor
        ReadOnly Property Editor As EmbeddableEditorBase
    End Interface

    ' What an editor needs from the object whose values it shows and edits.
    Public MustInherit Class EmbeddableEditorOwnerBase

        Public MustOverride Function GetValue(ownerContext As Object) As Object

        ' The text shown for the value when the editor has no text of its own for it.
        Public Overridable Function GetText(ownerContext As Object) As String
            Dim value As Object = Me.GetValue(ownerContext)
            Return If(value Is Nothing OrElse TypeOf value Is DBNull, String.Empty, value.ToString())
        End Function

        Public Overridable Function GetDataType(ownerContext As Object) As Type
            Return Nothing
        End Function

        Public Overridable Function GetValueList(ownerContext As Object) As IValueList
            Return Nothing
        End Function

        Public Overridable Function IsMultiLine(ownerContext As Object) As Boolean
            Return False
        End Function

        ' A press on an editor's element; the owner may start editing and set e.EatMessage.
        Public Overridable Sub OnEditorMouseDown(element As EmbeddableUIElementBase, e As EmbeddableMouseDownEventArgs)
        End Sub
    End Class

    Public MustInherit Class EmbeddableEditorBase
        Implements IDisposable

        Private elementBeingEditedValue As EmbeddableUIElementBase
        Protected valueValue As Object

        Public Event ValueChanged As EventHandler
        Public Event KeyDown As KeyEventHandler
        Public Event KeyPress As KeyPressEventHandler
        Public Event KeyUp As KeyEventHandler
        Public Event BeforeExitEditMode As BeforeExitEditModeEventHandler
        ' Before the editor's list drops down (Cancel keeps it closed), and when an item of it is picked.
        Public Event BeforeDropDown As CancelEventHandler
        Public Event SelectionChangeCommitted As EventHandler

        Public ReadOnly Property ElementBeingEdited As EmbeddableUIElementBase
            Get
                Return elementBeingEditedValue
            End Get
        End Property

        Public ReadOnly Property IsInEditMode As Boolean
            Get
                Return elementBeingEditedValue IsNot Nothing
            End Get
        End Property

        Public Overridable Function CanEditType(type As Type) As Boolean
            Return True
        End Function

        Public Overridable Function CanRenderType(type As Type) As Boolean
            Return True
        End Function

        Public Overridable ReadOnly Property CanFocus As Boolean
            Get
                Return False
            End Get
        End Property

        Public Overridable ReadOnly Property Focused As Boolean
            Get
                Return False
            End Get
        End Property

        Public Overridable Sub Focus()
        End Sub

        Public Overridable ReadOnly Property SupportsDropDown As Boolean
            Get
                Return False
            End Get
        End Property

        Public Overridable ReadOnly Property IsDroppedDown As Boolean
            Get
                Return False
            End Get
        End Property

        Public Overridable Sub DropDown()
        End Sub

        Public Overridable Sub CloseUp()
        End Sub

        Public Overridable ReadOnly Property SupportsSelectableText As Boolean
            Get
                Return False
            End Get
        End Property

        Public Overridable Property SelectionStart As Integer
            Get
                Return 0
            End Get
            Set(value As Integer)
            End Set
        End Property

        Public Overridable Property SelectionLength As Integer
            Get
                Return 0
            End Get
            Set(value As Integer)
            End Set
        End Property

        Public Overridable Property SelectedText As String
            Get
                Return String.Empty
            End Get
            Set(value As String)
            End Set
        End Property

        Public Overridable ReadOnly Property TextLength As Integer
            Get
                Return Me.CurrentEditText.Length
            End Get
        End Property

        Public Overridable ReadOnly Property CurrentEditText As String
            Get
                Return If(valueValue Is Nothing OrElse TypeOf valueValue Is DBNull, String.Empty, valueValue.ToString())
            End Get
        End Property

        Public Overridable ReadOnly Property IsValid As Boolean
            Get
                Return True
            End Get
        End Property

        Public Overridable Property Value As Object
            Get
                Return valueValue
            End Get
            Set(value As Object)
                valueValue = value
                If Me.IsInEditMode Then elementBeingEditedValue.Invalidate()
            End Set
        End Property

        ' Whether the owner's values are compared by their data values (not by their texts).
        Public Overridable Function ComparesByValue(owner As EmbeddableEditorOwnerBase, ownerContext As Object) As Boolean
            Return True
        End Function

        ' The editor's own text for a value, or Nothing when the owner's text is to be used.
        Public Overridable Function DataValueToText(value As Object, owner As EmbeddableEditorOwnerBase, ownerContext As Object) As String
            Return Nothing
        End Function

        Friend Function GetDisplayText(owner As EmbeddableEditorOwnerBase, ownerContext As Object) As String
            If owner Is Nothing Then Return String.Empty
            Return If(Me.DataValueToText(owner.GetValue(ownerContext), owner, ownerContext), owner.GetText(ownerContext))
        End Function

        Protected MustOverride Function CreateElement(parent As UIElement) As EmbeddableUIElementBase

        ' The element that shows the owner's value for ownerContext in parent: previousElement when
        ' it is one of this editor's, else a new one.
        Public Function GetEmbeddableElement(parent As UIElement, owner As EmbeddableEditorOwnerBase, ownerContext As Object, includeEditElements As Boolean,
                                             reserveSpaceForEditElements As Boolean, drawAsActive As Boolean, previousElement As EmbeddableUIElementBase) As EmbeddableUIElementBase
            Dim element As EmbeddableUIElementBase = previousElement
            If element Is Nothing OrElse element.Editor IsNot Me OrElse element.Disposed Then element = Me.CreateElement(parent)
            element.Initialize(parent, owner, ownerContext, includeEditElements, reserveSpaceForEditElements, drawAsActive)
            Return element
        End Function

        Public Function GetSize(owner As EmbeddableEditorOwnerBase, ownerContext As Object, valueOnly As Boolean, includeEditElements As Boolean, includeBorders As Boolean) As Size
            Return Me.GetSize(owner, ownerContext, valueOnly, includeEditElements, includeBorders, Integer.MaxValue)
        End Function

        ' The size that shows the owner's value for ownerContext (text wrapped at maxWidth when multi-line).
        Public Overridable Function GetSize(owner As EmbeddableEditorOwnerBase, ownerContext As Object, valueOnly As Boolean, includeEditElements As Boolean,
                                            includeBorders As Boolean, maxWidth As Integer) As Size
            Dim text As String = Me.GetDisplayText(owner, ownerContext)
            Dim multiLine As Boolean = owner IsNot Nothing AndAlso owner.IsMultiLine(ownerContext)
            Dim flags As TextFormatFlags = If(multiLine, TextFormatFlags.WordBreak, TextFormatFlags.SingleLine)
            Dim s As Size = TextRenderer.MeasureText(If(text.Length = 0, " ", text), Control.DefaultFont, New Size(Math.Max(1, maxWidth), Integer.MaxValue), flags)
            s.Width += 4
            If includeEditElements AndAlso Me.SupportsDropDown Then s.Width += SystemInformation.VerticalScrollBarWidth
            If includeBorders Then s += New Size(2, 2)
            Return New Size(Math.Min(s.Width, maxWidth), s.Height)
        End Function

        ' Starts editing element's value; False when already editing.
        Public Function EnterEditMode(element As EmbeddableUIElementBase) As Boolean
            If element Is Nothing OrElse Me.IsInEditMode Then Return False
            valueValue = If(element.Owner Is Nothing, Nothing, element.Owner.GetValue(element.OwnerContext))
            elementBeingEditedValue = element
            Me.OnEnterEditMode(element)
            element.Invalidate()
            Return True
        End Function

        ' Ends editing: raises BeforeExitEditMode (a cancel keeps editing unless forceExit), then
        ' hides the editing controls.
        Public Function ExitEditMode(forceExit As Boolean, applyChanges As Boolean) As Boolean
            If Not Me.IsInEditMode Then Return True
            Dim args As New BeforeExitEditModeEventArgs(forceExit, applyChanges)
            RaiseEvent BeforeExitEditMode(Me, args)
            If args.Cancel AndAlso Not forceExit Then Return False
            Me.CloseUp()
            Dim element As EmbeddableUIElementBase = elementBeingEditedValue
            Me.OnExitEditMode(element, applyChanges)
            elementBeingEditedValue = Nothing
            element.Invalidate()
            Return True
        End Function

        Protected Overridable Sub OnEnterEditMode(element As EmbeddableUIElementBase)
        End Sub

        Protected Overridable Sub OnExitEditMode(element As EmbeddableUIElementBase, applyChanges As Boolean)
        End Sub

        ' A press on one of this editor's elements that the owner let through or ate.
        Protected Friend Overridable Sub OnElementMouseDown(element As EmbeddableUIElementBase, e As EmbeddableMouseDownEventArgs)
        End Sub

        Protected Sub OnValueChanged()
            RaiseEvent ValueChanged(Me, EventArgs.Empty)
        End Sub

        ' True when a BeforeDropDown handler keeps the list closed.
        Protected Function RaiseBeforeDropDown() As Boolean
            Dim e As New CancelEventArgs()
            RaiseEvent BeforeDropDown(Me, e)
            Return e.Cancel
        End Function

        Protected Sub RaiseSelectionChangeCommitted()
            RaiseEvent SelectionChangeCommitted(Me, EventArgs.Empty)
        End Sub

        Friend Sub RaiseKeyDown(e As KeyEventArgs)
            RaiseEvent KeyDown(Me, e)
        End Sub

        Friend Sub RaiseKeyPress(e As KeyPressEventArgs)
            RaiseEvent KeyPress(Me, e)
        End Sub

        Friend Sub RaiseKeyUp(e As KeyEventArgs)
            RaiseEvent KeyUp(Me, e)
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            If Me.IsInEditMode Then Me.ExitEditMode(True, False)
            Me.OnDispose()
        End Sub

        Protected Overridable Sub OnDispose()
        End Sub
    End Class

    ' The element of an editor showing the owner's value for one owner context.
    Public MustInherit Class EmbeddableUIElementBase
        Inherits UIElement

        Private ReadOnly editorValue As EmbeddableEditorBase
        Private ownerValue As EmbeddableEditorOwnerBase
        Private ownerContextValue As Object
        Protected includeEditElements, reserveSpaceForEditElements As Boolean

        Protected Sub New(parent As UIElement, editor As EmbeddableEditorBase)
            MyBase.New(parent)
            editorValue = editor
        End Sub

        Friend Sub Initialize(parent As UIElement, owner As EmbeddableEditorOwnerBase, ownerContext As Object, includeEditElements As Boolean,
                              reserveSpaceForEditElements As Boolean, drawAsActive As Boolean)
            Me.SetParent(parent)
            ownerValue = owner
            ownerContextValue = ownerContext
            Me.includeEditElements = includeEditElements
            Me.reserveSpaceForEditElements = reserveSpaceForEditElements
            Me.DirtyChildElements(False)
        End Sub

        Public ReadOnly Property Editor As EmbeddableEditorBase
            Get
                Return editorValue
            End Get
        End Property

        Public ReadOnly Property Owner As EmbeddableEditorOwnerBase
            Get
                Return ownerValue
            End Get
        End Property

        Public ReadOnly Property OwnerContext As Object
            Get
                Return ownerContextValue
            End Get
        End Property

        Public Overridable ReadOnly Property IsDataFullyVisible As Boolean
            Get
                Return True
            End Get
        End Property

        ' Whether point is on the editor's button part.
        Protected Overridable Function IsOverButton(point As Point) As Boolean
            Return False
        End Function

        Protected Overrides Function OnMouseDown(e As MouseEventArgs, adjustableArea As Boolean, ByRef captureMouseForElement As UIElement) As Boolean
            If adjustableArea Then Return MyBase.OnMouseDown(e, adjustableArea, captureMouseForElement)
            Dim args As New EmbeddableMouseDownEventArgs(Me, Me.IsOverButton(e.Location), e)
            If ownerValue IsNot Nothing Then ownerValue.OnEditorMouseDown(Me, args)
            If args.EatMessage OrElse editorValue.ElementBeingEdited Is Me Then
                editorValue.OnElementMouseDown(Me, args)
                Return True
            End If
            Return MyBase.OnMouseDown(e, adjustableArea, captureMouseForElement)
        End Function
    End Class

    ' The text box editors use while editing; keys go to the editor's key events first.
    Friend Class EditTextBox
        Inherits TextBox
        Private ReadOnly editor As EmbeddableEditorBase

        Public Sub New(editor As EmbeddableEditorBase)
            Me.editor = editor
            Me.BorderStyle = BorderStyle.None
        End Sub

        Protected Overrides Function IsInputKey(keyData As Keys) As Boolean
            Select Case keyData And Keys.KeyCode
                Case Keys.Tab, Keys.Enter, Keys.Escape, Keys.Up, Keys.Down, Keys.Left, Keys.Right, Keys.PageUp, Keys.PageDown
                    Return True
            End Select
            Return MyBase.IsInputKey(keyData)
        End Function

        Protected Overrides Sub OnKeyDown(e As KeyEventArgs)
            editor.RaiseKeyDown(e)
            If Not e.Handled Then MyBase.OnKeyDown(e)
        End Sub

        Protected Overrides Sub OnKeyPress(e As KeyPressEventArgs)
            editor.RaiseKeyPress(e)
            If Not e.Handled AndAlso (e.KeyChar = ControlChars.Cr AndAlso Not Me.AcceptsReturn OrElse e.KeyChar = ControlChars.Tab OrElse e.KeyChar = ChrW(27)) Then e.Handled = True
            If Not e.Handled Then MyBase.OnKeyPress(e)
        End Sub

        Protected Overrides Sub OnKeyUp(e As KeyEventArgs)
            editor.RaiseKeyUp(e)
            If Not e.Handled Then MyBase.OnKeyUp(e)
        End Sub
    End Class

    ' Shows the value as text and edits it in a text box laid over the element.
    Public Class EditorWithText
        Inherits EmbeddableEditorBase

        Friend textBox As EditTextBox
        Private loadingText As Boolean

        Public Property AcceptsReturn As Boolean

        Protected Overrides Function CreateElement(parent As UIElement) As EmbeddableUIElementBase
            Return New EditorWithTextUIElement(parent, Me)
        End Function

        Public Overrides ReadOnly Property CanFocus As Boolean
            Get
                Return True
            End Get
        End Property

        Public Overrides ReadOnly Property Focused As Boolean
            Get
                Return Me.IsInEditMode AndAlso textBox IsNot Nothing AndAlso textBox.Focused
            End Get
        End Property

        Public Overrides Sub Focus()
            If Me.IsInEditMode AndAlso textBox IsNot Nothing Then textBox.Focus()
        End Sub

        Public Overrides ReadOnly Property SupportsSelectableText As Boolean
            Get
                Return True
            End Get
        End Property

        Private ReadOnly Property EditingBox As TextBox
            Get
                Return If(Me.IsInEditMode, textBox, Nothing)
            End Get
        End Property

        Public Overrides Property SelectionStart As Integer
            Get
                Return If(Me.EditingBox Is Nothing, 0, textBox.SelectionStart)
            End Get
            Set(value As Integer)
                If Me.EditingBox IsNot Nothing Then textBox.SelectionStart = value
            End Set
        End Property

        Public Overrides Property SelectionLength As Integer
            Get
                Return If(Me.EditingBox Is Nothing, 0, textBox.SelectionLength)
            End Get
            Set(value As Integer)
                If Me.EditingBox IsNot Nothing Then textBox.SelectionLength = value
            End Set
        End Property

        Public Overrides Property SelectedText As String
            Get
                Return If(Me.EditingBox Is Nothing, String.Empty, textBox.SelectedText)
            End Get
            Set(value As String)
                If Me.EditingBox IsNot Nothing Then textBox.SelectedText = value
            End Set
        End Property

        Public Overrides ReadOnly Property CurrentEditText As String
            Get
                Return If(Me.EditingBox Is Nothing, MyBase.CurrentEditText, textBox.Text)
            End Get
        End Property

        Public Overrides ReadOnly Property TextLength As Integer
            Get
                Return Me.CurrentEditText.Length
            End Get
        End Property

        ' While editing, the text converted to the owner's data type (throws when it does not convert).
        Public Overrides Property Value As Object
            Get
                If Me.EditingBox Is Nothing Then Return valueValue
                Return Me.TextToValue(textBox.Text)
            End Get
            Set(value As Object)
                valueValue = value
                If Me.EditingBox IsNot Nothing Then Me.LoadText(Me.ValueToEditText(value))
            End Set
        End Property

        Public Overrides ReadOnly Property IsValid As Boolean
            Get
                Try
                    Dim v As Object = Me.Value
                    Return True
                Catch
                    Return False
                End Try
            End Get
        End Property

        Protected Overridable Function TextToValue(text As String) As Object
            Dim element As EmbeddableUIElementBase = Me.ElementBeingEdited
            Dim type As Type = If(element Is Nothing OrElse element.Owner Is Nothing, Nothing, element.Owner.GetDataType(element.OwnerContext))
            If type Is Nothing OrElse type Is GetType(String) OrElse type Is GetType(Object) Then Return text
            If text.Length = 0 Then Return DBNull.Value
            Return TypeDescriptor.GetConverter(type).ConvertFromString(Nothing, Globalization.CultureInfo.CurrentCulture, text)
        End Function

        Protected Function ValueToEditText(value As Object) As String
            Dim element As EmbeddableUIElementBase = Me.ElementBeingEdited
            Dim text As String = If(element Is Nothing, Nothing, Me.DataValueToText(value, element.Owner, element.OwnerContext))
            If text IsNot Nothing Then Return text
            Return If(value Is Nothing OrElse TypeOf value Is DBNull, String.Empty, value.ToString())
        End Function

        Protected Sub LoadText(text As String)
            loadingText = True
            Try
                textBox.Text = text
            Finally
                loadingText = False
            End Try
        End Sub

        Protected Overrides Sub OnEnterEditMode(element As EmbeddableUIElementBase)
            Dim host As Control = element.ControlElement?.DisplayControlOrOwner
            If host Is Nothing Then Return
            If textBox Is Nothing OrElse textBox.IsDisposed Then
                textBox = New EditTextBox(Me)
                AddHandler textBox.TextChanged, Sub(s, e) If Not loadingText Then Me.OnValueChanged()
            End If
            Dim app As New AppearanceData()
            Dim flags As AppearancePropFlags = AppearancePropFlags.BackColor Or AppearancePropFlags.ForeColor Or AppearancePropFlags.FontData Or AppearancePropFlags.TextHAlign
            element.InternalInitAppearance(app, flags)
            textBox.Multiline = Me.AcceptsReturn OrElse (element.Owner IsNot Nothing AndAlso element.Owner.IsMultiLine(element.OwnerContext))
            textBox.AcceptsReturn = Me.AcceptsReturn
            textBox.BackColor = If(app.BackColor.IsEmpty, SystemColors.Window, app.BackColor)
            textBox.ForeColor = If(app.ForeColor.IsEmpty, SystemColors.WindowText, app.ForeColor)
            textBox.Font = If(app.CreateFont(host.Font), host.Font)
            textBox.TextAlign = If(app.TextHAlign = HAlign.Right, HorizontalAlignment.Right, If(app.TextHAlign = HAlign.Center, HorizontalAlignment.Center, HorizontalAlignment.Left))
            Me.LoadText(Me.ValueToEditText(valueValue))
            If textBox.Parent IsNot host Then host.Controls.Add(textBox)
            Me.PlaceTextBox(element)
            textBox.Visible = True
            textBox.BringToFront()
        End Sub

        ' Lays the text box over the element's text area.
        Friend Sub PlaceTextBox(element As EmbeddableUIElementBase)
            If textBox Is Nothing OrElse element IsNot Me.ElementBeingEdited Then Return
            Dim r As Rectangle = DirectCast(element, EditorWithTextUIElement).TextRect
            r.Intersect(element.ClipRect)
            textBox.Bounds = New Rectangle(r.X + 1, r.Y + 1, Math.Max(1, r.Width - 2), Math.Max(1, r.Height - 2))
        End Sub

        Protected Overrides Sub OnExitEditMode(element As EmbeddableUIElementBase, applyChanges As Boolean)
            If applyChanges Then
                Try
                    valueValue = Me.TextToValue(textBox.Text)
                Catch
                End Try
            End If
            Dim hadFocus As Boolean = textBox.Focused
            textBox.Visible = False
            If hadFocus AndAlso textBox.Parent IsNot Nothing Then textBox.Parent.Focus()
        End Sub

        Protected Overrides Sub OnDispose()
            If textBox IsNot Nothing Then textBox.Dispose()
        End Sub
    End Class

    Public Class EditorWithTextUIElement
        Inherits EmbeddableUIElementBase

        Public Sub New(parent As UIElement, editor As EmbeddableEditorBase)
            MyBase.New(parent, editor)
        End Sub

        Protected Overridable ReadOnly Property ButtonRect As Rectangle
            Get
                Return Rectangle.Empty
            End Get
        End Property

        Friend ReadOnly Property TextRect As Rectangle
            Get
                Dim r As Rectangle = Me.RectInsideBorders
                If Not Me.ButtonRect.IsEmpty Then r.Width = Math.Max(0, Me.ButtonRect.Left - r.Left)
                Return r
            End Get
        End Property

        Public Overrides Property Rect As Rectangle
            Get
                Return MyBase.Rect
            End Get
            Set(value As Rectangle)
                MyBase.Rect = value
                Dim editor As EditorWithText = TryCast(Me.Editor, EditorWithText)
                If editor IsNot Nothing Then editor.PlaceTextBox(Me)
            End Set
        End Property

        Public Overrides ReadOnly Property IsDataFullyVisible As Boolean
            Get
                Dim text As String = Me.Editor.GetDisplayText(Me.Owner, Me.OwnerContext)
                If text.Length = 0 Then Return True
                Dim c As Control = Me.Control
                Dim app As New AppearanceData()
                Dim flags As AppearancePropFlags = AppearancePropFlags.FontData
                Me.InitAppearance(app, flags)
                Dim baseFont As Font = If(c Is Nothing, Control.DefaultFont, c.Font)
                Dim font As Font = If(app.CreateFont(baseFont), baseFont)
                Dim multiLine As Boolean = Me.Owner IsNot Nothing AndAlso Me.Owner.IsMultiLine(Me.OwnerContext)
                Dim r As Rectangle = Me.TextRect
                Dim needed As Size = TextRenderer.MeasureText(text, font, New Size(If(multiLine, r.Width, Integer.MaxValue), Integer.MaxValue), If(multiLine, TextFormatFlags.WordBreak, TextFormatFlags.SingleLine))
                If font IsNot baseFont Then font.Dispose()
                Dim visible As Rectangle = r
                visible.Intersect(Me.ClipRect)
                Return needed.Width <= visible.Width AndAlso needed.Height <= visible.Height
            End Get
        End Property

        Protected Overrides Sub DrawImageBackground(ByRef drawParams As UIElementDrawParams)
        End Sub

        Protected Overrides Sub DrawForeground(ByRef drawParams As UIElementDrawParams)
            If Me.Editor.ElementBeingEdited IsNot Me Then
                Dim c As Control = Me.Control
                Dim app As AppearanceData = drawParams.AppearanceData
                Dim multiLine As Boolean = Me.Owner IsNot Nothing AndAlso Me.Owner.IsMultiLine(Me.OwnerContext)
                Dim r As Rectangle = Me.TextRect
                r.Inflate(-1, 0)
                DrawUtility.DrawText(drawParams.Graphics, Me.Editor.GetDisplayText(Me.Owner, Me.OwnerContext), r, app, If(c Is Nothing, Nothing, c.Font),
                                     Me.Enabled, multiLine, multiLine, False, System.Drawing.Text.HotkeyPrefix.None, drawParams.Cache)
            End If
            If Not Me.ButtonRect.IsEmpty AndAlso Me.includeEditElements Then
                drawParams.DrawArrowIndicator(ScrollButton.Down, Me.ButtonRect, New Size(7, 7), If(Me.Editor.IsDroppedDown, UIElementButtonState.Pushed, UIElementButtonState.Normal),
                                              UIElementButtonStyle.ComboBox, UIElementButtonType.DropDown, Me.Enabled, True)
            End If
        End Sub
    End Class

    ' A text editor whose value can be picked from the owner's value list, dropped down under the element.
    Public Class EditorWithCombo
        Inherits EditorWithText
        Implements IValueListOwner

        Private activeList As IValueList

        Protected Overrides Function CreateElement(parent As UIElement) As EmbeddableUIElementBase
            Return New EditorWithComboUIElement(parent, Me)
        End Function

        Public Overrides ReadOnly Property SupportsDropDown As Boolean
            Get
                Return True
            End Get
        End Property

        Public Overrides ReadOnly Property IsDroppedDown As Boolean
            Get
                Return activeList IsNot Nothing AndAlso activeList.IsDroppedDown
            End Get
        End Property

        Private Function ValueListOf(element As EmbeddableUIElementBase) As IValueList
            If element Is Nothing OrElse element.Owner Is Nothing Then Return Nothing
            Return element.Owner.GetValueList(element.OwnerContext)
        End Function

        Public Overrides Function DataValueToText(value As Object, owner As EmbeddableEditorOwnerBase, ownerContext As Object) As String
            Dim list As IValueList = If(owner Is Nothing, Nothing, owner.GetValueList(ownerContext))
            If list Is Nothing Then Return Nothing
            Dim index As Integer = -1
            Dim text As String = list.GetText(value, index)
            Return If(index >= 0, text, Nothing)
        End Function

        Protected Overrides Function TextToValue(text As String) As Object
            Dim list As IValueList = Me.ValueListOf(Me.ElementBeingEdited)
            If list IsNot Nothing Then
                Dim index As Integer = -1
                Dim value As Object = list.GetValue(text, index)
                If index >= 0 Then Return value
            End If
            Return MyBase.TextToValue(text)
        End Function

        Public Overrides Sub DropDown()
            Dim element As EmbeddableUIElementBase = Me.ElementBeingEdited
            Dim list As IValueList = Me.ValueListOf(element)
            Dim host As Control = element?.ControlElement?.DisplayControlOrOwner
            If list Is Nothing OrElse host Is Nothing OrElse Me.RaiseBeforeDropDown() Then Return
            activeList = list
            list.Activate(Me)
            Dim index As Integer = -1
            list.GetText(valueValue, index)
            Dim text As String = Me.CurrentEditText
            If index < 0 Then list.GetValue(text, index)
            list.DropDown(host.RectangleToScreen(element.Rect), index, text)
        End Sub

        Public Overrides Sub CloseUp()
            If activeList IsNot Nothing AndAlso activeList.IsDroppedDown Then activeList.CloseUp()
        End Sub

        Protected Friend Overrides Sub OnElementMouseDown(element As EmbeddableUIElementBase, e As EmbeddableMouseDownEventArgs)
            If Not e.IsButton OrElse element IsNot Me.ElementBeingEdited Then Return
            If Me.IsDroppedDown Then Me.CloseUp() Else Me.DropDown()
        End Sub

        Protected Overrides Sub OnExitEditMode(element As EmbeddableUIElementBase, applyChanges As Boolean)
            MyBase.OnExitEditMode(element, applyChanges)
            If activeList IsNot Nothing Then activeList.DeActivate(Me)
            activeList = Nothing
        End Sub

        Private ReadOnly Property OwnerControl As Control Implements IValueListOwner.Control
            Get
                Return Me.ElementBeingEdited?.ControlElement?.DisplayControlOrOwner
            End Get
        End Property

        Private ReadOnly Property EditControl As Control Implements IValueListOwner.EditControl
            Get
                Return textBox
            End Get
        End Property

        Private ReadOnly Property ImageList As ImageList Implements IValueListOwner.ImageList
            Get
                Return Nothing
            End Get
        End Property

        Private ReadOnly Property IsDropDownList As Boolean Implements IValueListOwner.IsDropDownList
            Get
                Return False
            End Get
        End Property

        Private ReadOnly Property SizeOfImages As Size Implements IValueListOwner.SizeOfImages
            Get
                Return Size.Empty
            End Get
        End Property

        Private ReadOnly Property ValueLists As ValueListsCollection Implements IValueListOwner.ValueLists
            Get
                Return Nothing
            End Get
        End Property

        Private Sub OnCloseUp() Implements IValueListOwner.OnCloseUp
            If Me.IsInEditMode AndAlso textBox IsNot Nothing Then textBox.Focus()
        End Sub

        Private Sub OnListGotFocus() Implements IValueListOwner.OnListGotFocus
        End Sub

        Private Sub OnSelectedItemChanged() Implements IValueListOwner.OnSelectedItemChanged
        End Sub

        ' The picked item's text goes into the text box (which raises ValueChanged).
        Private Sub OnSelectionChangeCommitted() Implements IValueListOwner.OnSelectionChangeCommitted
            If activeList Is Nothing OrElse Not Me.IsInEditMode Then Return
            Dim index As Integer = activeList.SelectedItemIndex
            If index < 0 Then Return
            textBox.Text = activeList.GetText(index)
            textBox.SelectAll()
            Me.RaiseSelectionChangeCommitted()
        End Sub

        Private Sub ResolveValueListAppearance(ByRef appData As AppearanceData, requestedProps As AppearancePropFlags) Implements IValueListOwner.ResolveValueListAppearance
            If Me.ElementBeingEdited IsNot Nothing Then Me.ElementBeingEdited.InternalInitAppearance(appData, requestedProps)
        End Sub
    End Class

    Public Class EditorWithComboUIElement
        Inherits EditorWithTextUIElement

        Public Sub New(parent As UIElement, editor As EmbeddableEditorBase)
            MyBase.New(parent, editor)
        End Sub

        ' The drop-down button at the right, when the element shows or reserves room for it.
        Protected Overrides ReadOnly Property ButtonRect As Rectangle
            Get
                If Not Me.includeEditElements AndAlso Not Me.reserveSpaceForEditElements Then Return Rectangle.Empty
                Dim r As Rectangle = Me.RectInsideBorders
                Dim w As Integer = Math.Min(r.Width, SystemInformation.VerticalScrollBarWidth)
                Return New Rectangle(r.Right - w, r.Y, w, r.Height)
            End Get
        End Property

        Protected Overrides Function IsOverButton(point As Point) As Boolean
            Return Me.includeEditElements AndAlso Me.ButtonRect.Contains(point)
        End Function
    End Class

    ' Shows the value as a check box: True checked, False unchecked, anything else indeterminate.
    Public Class CheckEditor
        Inherits EmbeddableEditorBase

        Protected Overrides Function CreateElement(parent As UIElement) As EmbeddableUIElementBase
            Return New CheckEditorUIElement(parent, Me)
        End Function

        Friend Shared Function ToCheckState(value As Object) As CheckState
            If value Is Nothing OrElse TypeOf value Is DBNull Then Return CheckState.Indeterminate
            If TypeOf value Is CheckState Then Return DirectCast(value, CheckState)
            Try
                Return If(Convert.ToBoolean(value, Globalization.CultureInfo.InvariantCulture), CheckState.Checked, CheckState.Unchecked)
            Catch
                Return CheckState.Indeterminate
            End Try
        End Function

        Public Property CheckState As CheckState
            Get
                Return ToCheckState(valueValue)
            End Get
            Set(value As CheckState)
                If value = Me.CheckState AndAlso valueValue IsNot Nothing Then Return
                valueValue = If(value = CheckState.Indeterminate, CObj(DBNull.Value), CObj(value = CheckState.Checked))
                If Me.IsInEditMode Then Me.ElementBeingEdited.Invalidate()
                Me.OnValueChanged()
            End Set
        End Property

        Public Overrides Function CanEditType(type As Type) As Boolean
            Return type Is Nothing OrElse type Is GetType(Boolean) OrElse type Is GetType(CheckState) OrElse type Is GetType(Object)
        End Function

        Public Overrides Function CanRenderType(type As Type) As Boolean
            Return Me.CanEditType(type)
        End Function

        Public Overrides Function GetSize(owner As EmbeddableEditorOwnerBase, ownerContext As Object, valueOnly As Boolean, includeEditElements As Boolean,
                                          includeBorders As Boolean, maxWidth As Integer) As Size
            Return New Size(Math.Min(17, maxWidth), 17)
        End Function

        ' A press on the box toggles it while editing.
        Protected Friend Overrides Sub OnElementMouseDown(element As EmbeddableUIElementBase, e As EmbeddableMouseDownEventArgs)
            If e.IsButton AndAlso element Is Me.ElementBeingEdited AndAlso e.MouseArgs.Button = MouseButtons.Left Then
                Me.CheckState = If(Me.CheckState = CheckState.Checked, CheckState.Unchecked, CheckState.Checked)
            End If
        End Sub
    End Class

    Public Class CheckEditorUIElement
        Inherits EmbeddableUIElementBase

        Public Sub New(parent As UIElement, editor As EmbeddableEditorBase)
            MyBase.New(parent, editor)
        End Sub

        Private ReadOnly Property CheckRect As Rectangle
            Get
                Dim r As Rectangle = Me.RectInsideBorders
                Dim size As Integer = Math.Min(13, Math.Min(r.Width, r.Height))
                Dim box As New Rectangle(0, 0, size, size)
                Dim app As New AppearanceData()
                Dim flags As AppearancePropFlags = AppearancePropFlags.TextHAlign
                Me.InitAppearance(app, flags)
                DrawUtility.AdjustHAlign(If(app.TextHAlign = HAlign.Default, HAlign.Center, app.TextHAlign), box, r)
                DrawUtility.AdjustVAlign(VAlign.Middle, box, r)
                Return box
            End Get
        End Property

        Protected Overrides Function IsOverButton(point As Point) As Boolean
            Return Me.CheckRect.Contains(point)
        End Function

        Protected Overrides Sub DrawBackColor(ByRef drawParams As UIElementDrawParams)
        End Sub

        Protected Overrides Sub DrawImageBackground(ByRef drawParams As UIElementDrawParams)
        End Sub

        Protected Overrides Sub DrawForeground(ByRef drawParams As UIElementDrawParams)
            Dim r As Rectangle = Me.CheckRect
            If r.Width < 3 Then Return
            Dim state As CheckState = If(Me.Editor.ElementBeingEdited Is Me, DirectCast(Me.Editor, CheckEditor).CheckState,
                                         CheckEditor.ToCheckState(If(Me.Owner Is Nothing, Nothing, Me.Owner.GetValue(Me.OwnerContext))))
            Dim bs As ButtonState = If(state = CheckState.Checked, ButtonState.Checked, If(state = CheckState.Indeterminate, ButtonState.Checked Or ButtonState.Inactive, ButtonState.Normal))
            If Not Me.Enabled Then bs = bs Or ButtonState.Inactive
            ControlPaint.DrawCheckBox(drawParams.Graphics, r, bs Or ButtonState.Flat)
        End Sub
    End Class

End Namespace
