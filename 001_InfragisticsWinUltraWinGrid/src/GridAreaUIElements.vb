Imports System.Drawing
Imports System.Windows.Forms
Imports Infragistics.Win

''' <summary>
''' The grid's caption: the grid's text across the top.
''' </summary>
Public Class CaptionAreaUIElement
    Inherits UIElement

    ''' <summary>
    ''' Taken from the parent once at construction; BorderStyle and InitAppearance both read it, so
    ''' the parent's Layout must already be set when this element is created.
    ''' </summary>
    Private gridLayout As UltraGridLayout

    Friend Sub New(ByVal parent As UltraGridUIElement)
        MyBase.New(parent)
        Me.gridLayout = parent.Layout
    End Sub

    Public Overrides ReadOnly Property BorderStyle() As UIElementBorderStyle
        Get
            Return Me.gridLayout.BorderStyleCaption
        End Get
    End Property

    ''' <summary>
    ''' Order matters: CaptionAppearance is merged first, so SetDefaultColors fills in the
    ''' ControlDark back color and ControlLightLight fore color only where the caption appearance
    ''' set nothing.
    ''' </summary>
    Protected Overrides Sub InitAppearance(ByRef appearance As AppearanceData, ByRef requestedProps As AppearancePropFlags)
        Me.gridLayout.CaptionAppearance.MergeData(appearance, requestedProps)
        SetDefaultColors(appearance, requestedProps, SystemColors.ControlDark, SystemColors.ControlLightLight)
    End Sub

    ' Back and fore colors the appearances left unset.
    Friend Shared Sub SetDefaultColors(ByRef appearance As AppearanceData, ByVal requestedProps As AppearancePropFlags, ByVal backColor As Color, ByVal foreColor As Color)
        ' A color is filled only when it was requested and is still unset; for example, with both
        ' colors requested and BackColor already set by a merged appearance, only ForeColor gets
        ' the default.
        If (requestedProps And AppearancePropFlags.BackColor) <> 0 AndAlso Not appearance.HasPropertyBeenSet(AppearancePropFlags.BackColor) Then appearance.BackColor = backColor
        If (requestedProps And AppearancePropFlags.ForeColor) <> 0 AndAlso Not appearance.HasPropertyBeenSet(AppearancePropFlags.ForeColor) Then appearance.ForeColor = foreColor
    End Sub

    Protected Overrides Sub PositionChildElements()
        ' The old children are held aside and the field is reset, so the elements added below form
        ' a new child list; the old list is passed to AddTextElement.
        Dim oldElements As UIElementsCollection = Me.childElementsCollection
        Me.childElementsCollection = Nothing
        ' The caption text is the grid control's own Text, centered in the area inside the
        ' borders.
        Dim text As TextUIElement = AddTextElement(Me, oldElements, CType(Me.gridLayout.Grid, Control).Text, Me.RectInsideBorders)
        text.TextHAlign = HAlign.Center
        text.TextVAlign = VAlign.Middle
    End Sub

End Class

''' <summary>
''' The add-new box: its prompt and a button per band that can take new rows.
''' </summary>
Public Class AddNewBoxUIElement
    Inherits UIElement

    Friend Sub New(ByVal parent As UltraGridUIElement)
        MyBase.New(parent)
    End Sub

    ''' <summary>
    ''' The box becomes the PrimaryContext that the AddNewBox property casts back; it must be set
    ''' before InitAppearance or PositionChildElements runs, since both read the box through that
    ''' property.
    ''' </summary>
    Friend Sub InitializeAddNewBox(ByVal box As AddNewBox)
        Me.PrimaryContext = box
    End Sub

    Public ReadOnly Property AddNewBox() As AddNewBox
        Get
            Return CType(Me.PrimaryContext, AddNewBox)
        End Get
    End Property

    Public Overrides ReadOnly Property BorderStyle() As UIElementBorderStyle
        Get
            Return UIElementBorderStyle.Solid
        End Get
    End Property

    Protected Overrides Sub InitAppearance(ByRef appearance As AppearanceData, ByRef requestedProps As AppearancePropFlags)
        ' The box's appearance is merged first; Control and ControlText then fill only the colors
        ' it left unset.
        Me.AddNewBox.ResolveAppearance(appearance, requestedProps)
        CaptionAreaUIElement.SetDefaultColors(appearance, requestedProps, SystemColors.Control, SystemColors.ControlText)
    End Sub

    ' Full: the prompt above the buttons; compact: the buttons right of the prompt.
    Protected Overrides Sub PositionChildElements()
        Dim oldElements As UIElementsCollection = Me.childElementsCollection
        Me.childElementsCollection = Nothing

        Dim box As AddNewBox = Me.AddNewBox
        Dim area As Rectangle = Me.RectInsideBorders
        Dim spacing As Integer = box.Spacing
        ' For example, with the area at (10, 10), Spacing 3 and a 40x12 prompt, the prompt gets
        ' (13, 13, 42, 12); Compact then moves x to 13 + 40 + 2 + 3 = 58, while Full moves y to 13
        ' + 12 + 3 = 28.
        Dim x As Integer = area.X + spacing
        Dim y As Integer = area.Y + spacing

        Dim prompt As String = box.Prompt
        ' With an empty prompt, no text element is made and the first button starts at the area's
        ' corner plus Spacing on each axis.
        If prompt.Length > 0 Then
            Dim promptSize As Size = box.PromptSize
            AddTextElement(Me, oldElements, prompt, New Rectangle(x, y, promptSize.Width + 2, promptSize.Height))
            If box.Style = AddNewBoxStyle.Compact Then
                x += promptSize.Width + 2 + spacing
            Else
                y += promptSize.Height + spacing
            End If
        End If

        ' Buttons run left to right in either style; each advances x by its width plus Spacing, so
        ' a 50-wide button at x 58 puts the next one at 111.
        For Each band As UltraGridBand In box.GetBands()
            Dim buttonSize As Size = box.GetButtonSize(band)
            ' An AddRowButtonUIElement found among the old children is reused, otherwise a new one
            ' is made; either way its band, enabled state and rectangle are set afresh.
            Dim button As AddRowButtonUIElement = CType(UIElement.ExtractExistingElement(oldElements, GetType(AddRowButtonUIElement), True), AddRowButtonUIElement)
            If button Is Nothing Then button = New AddRowButtonUIElement(Me)
            button.InitializeBand(band)
            ' OnClick returns at once when Enabled is False, so a band for which CanAddRow fails
            ' shows a button that adds nothing.
            button.Enabled = box.CanAddRow(band)
            button.Rect = New Rectangle(x, y, buttonSize.Width, buttonSize.Height)
            Me.ChildElements.Add(button)
            x += buttonSize.Width + spacing
        Next

        ' Old children that were not reused are dropped from the held-aside list.
        If oldElements IsNot Nothing Then oldElements.Clear()
    End Sub

    ''' <summary>
    ''' A button of the add-new box; a click adds a row to its band.
    ''' </summary>
    Friend Class AddRowButtonUIElement
        Inherits ButtonUIElementBase

        Friend Sub New(ByVal parent As UIElement)
            MyBase.New(parent)
        End Sub

        ''' <summary>
        ''' The band is kept as PrimaryContext and read back by Band, so InitializeBand must run
        ''' before the caption is laid out or a click is handled.
        ''' </summary>
        Friend Sub InitializeBand(ByVal band As UltraGridBand)
            Me.PrimaryContext = band
        End Sub

        Friend ReadOnly Property Band() As UltraGridBand
            Get
                Return CType(Me.PrimaryContext, UltraGridBand)
            End Get
        End Property

        Protected Overrides Sub PositionChildElements()
            Dim oldElements As UIElementsCollection = Me.childElementsCollection
            Me.childElementsCollection = Nothing
            Dim text As TextUIElement = AddTextElement(Me, oldElements, Me.Band.AddButtonCaptionResolved, Me.RectInsideBorders)
            text.TextHAlign = HAlign.Center
            text.TextVAlign = VAlign.Middle
        End Sub

        Protected Overrides Sub OnClick()
            If Not Me.Enabled Then Return
            Dim layout As UltraGridLayout = Me.Band.Layout
            ' A cell in edit mode is asked to leave it first; ActiveCell is read again afterwards,
            ' and if a cell is still in edit mode, no row is added.
            If layout.ActiveCell IsNot Nothing AndAlso layout.ActiveCell.IsInEditMode Then
                layout.ActiveCell.ExitEditMode()
                If layout.ActiveCell IsNot Nothing AndAlso layout.ActiveCell.IsInEditMode Then Return
            End If
            Me.Band.AddNew()
        End Sub

    End Class

End Class

''' <summary>
''' The group-by box: its prompt, then a button per group-by column (and band labels).
''' </summary>
Public Class GroupByBoxUIElement
    Inherits UIElement

    Friend Sub New(ByVal parent As UltraGridUIElement)
        MyBase.New(parent)
    End Sub

    ''' <summary>
    ''' The same PrimaryContext pattern as the add-new box: the GroupByBox property casts this value
    ''' back.
    ''' </summary>
    Friend Sub InitializeGroupByBox(ByVal box As GroupByBox)
        Me.PrimaryContext = box
    End Sub

    Public ReadOnly Property GroupByBox() As GroupByBox
        Get
            Return CType(Me.PrimaryContext, GroupByBox)
        End Get
    End Property

    Public Overrides ReadOnly Property BorderStyle() As UIElementBorderStyle
        Get
            Return UIElementBorderStyle.Solid
        End Get
    End Property

    Protected Overrides Sub InitAppearance(ByRef appearance As AppearanceData, ByRef requestedProps As AppearancePropFlags)
        Me.GroupByBox.ResolveAppearance(appearance, requestedProps)
        ' These are the same defaults as the caption's, ControlDark back and ControlLightLight
        ' fore, applied where the box left them unset.
        CaptionAreaUIElement.SetDefaultColors(appearance, requestedProps, SystemColors.ControlDark, SystemColors.ControlLightLight)
    End Sub

    ' Places the buttons as GroupByBox.CalcRequiredSize measures them; without buttons the box
    ' shows its prompt.
    Protected Overrides Sub PositionChildElements()
        Dim oldElements As UIElementsCollection = Me.childElementsCollection
        Me.childElementsCollection = Nothing

        Dim box As GroupByBox = Me.GroupByBox
        Dim area As Rectangle = Me.RectInsideBorders
        Dim promptSize As Size = box.PromptSize
        ' The anchor sits BTN_BAND_HEIGHT_OFFSET in from the top-left corner and is 2 pixels
        ' larger than the prompt each way; it places the prompt and positions the first button.
        Dim lastRect As New Rectangle(area.Left + GroupByBox.BTN_BAND_HEIGHT_OFFSET, area.Top + GroupByBox.BTN_BAND_HEIGHT_OFFSET, 2 + promptSize.Width, 2 + promptSize.Height)
        Dim buttons As GroupByBox.ButtonDefinition() = box.GetButtons()

        ' The prompt element appears only when GetButtons returns none; its text comes from a
        ' GroupByBoxPromptProvider for this element.
        If buttons.Length = 0 Then
            Dim prompt As DependentTextUIElement = CType(UIElement.ExtractExistingElement(oldElements, GetType(DependentTextUIElement), True), DependentTextUIElement)
            If prompt Is Nothing Then prompt = New DependentTextUIElement(Me, New GroupByBoxPromptProvider(Me))
            prompt.Rect = lastRect
            Me.ChildElements.Add(prompt)
        End If

        Dim compact As Boolean = box.Style = GroupByBoxStyle.Compact
        ' With width zero, the first button's left edge is the anchor's left plus
        ' BTN_MIN_SPACING_HORZ.
        lastRect.Width = 0
        ' Compact lifts the anchor by half its height; since each button's top adds half of
        ' lastRect's height, the first button lands on the original top and each later one drops
        ' by half of the previous button, e.g. 20-high buttons at top 5 put the next at 15.
        If compact Then lastRect.Y -= lastRect.Height \ 2

        For Each buttonDef As GroupByBox.ButtonDefinition In buttons
            Dim buttonSize As Size = box.GetButtonSize(buttonDef)
            ' In Full style every button shares the anchor's top, and each left edge is the
            ' previous right edge plus BTN_MIN_SPACING_HORZ.
            Dim buttonRect As New Rectangle(lastRect.Right + GroupByBox.BTN_MIN_SPACING_HORZ, lastRect.Top + If(compact, lastRect.Height \ 2, 0), buttonSize.Width, buttonSize.Height)

            Dim button As GroupByButtonUIElement = CType(UIElement.ExtractExistingElement(oldElements, GetType(GroupByButtonUIElement), True), GroupByButtonUIElement)
            If button Is Nothing Then button = New GroupByButtonUIElement(Me)
            button.Initialize(buttonDef)
            button.Rect = buttonRect
            Me.ChildElements.Add(button)
            ' Each button becomes the anchor for the next one.
            lastRect = buttonRect
        Next

        If oldElements IsNot Nothing Then oldElements.Clear()
    End Sub

End Class

''' <summary>
''' A button of the group-by box: a group-by column (click flips its sort, drag out ungroups)
''' or a band label.
''' </summary>
Public Class GroupByButtonUIElement
    Inherits UIElement

    Private buttonDef As GroupByBox.ButtonDefinition
    ''' <summary>
    ''' The press point, the pressed flag and the drag flag carry state from OnMouseDown through
    ''' OnMouseMove to OnMouseUp.
    ''' </summary>
    Private mouseDownPoint As Point = Point.Empty
    Private mouseIsDown As Boolean = False
    Private dragging As Boolean = False

    Friend Sub New(ByVal parent As GroupByBoxUIElement)
        MyBase.New(parent)
    End Sub

    Friend Sub Initialize(ByVal buttonDef As GroupByBox.ButtonDefinition)
        Me.buttonDef = buttonDef
        ' A column button's context is the column's header; a band label's context is its band.
        If buttonDef.column IsNot Nothing Then
            Me.PrimaryContext = buttonDef.column.Header
        Else
            Me.PrimaryContext = buttonDef.band
        End If
    End Sub

    Friend ReadOnly Property Column() As UltraGridColumn
        Get
            Return Me.buttonDef.column
        End Get
    End Property

    Private ReadOnly Property GroupByBox() As GroupByBox
        Get
            Return CType(Me.Parent, GroupByBoxUIElement).GroupByBox
        End Get
    End Property

    Public Overrides ReadOnly Property BorderStyle() As UIElementBorderStyle
        Get
            ' Column buttons and band labels take separate resolved border styles from the box.
            If Me.Column IsNot Nothing Then Return Me.GroupByBox.ButtonBorderStyleResolved
            Return Me.GroupByBox.BandLabelBorderStyleResolved
        End Get
    End Property

    Protected Overrides Sub InitAppearance(ByRef appearance As AppearanceData, ByRef requestedProps As AppearancePropFlags)
        Me.GroupByBox.ResolveGroupByButtonAppearance(appearance, requestedProps, Me.buttonDef)
    End Sub

    Protected Overrides Sub PositionChildElements()
        Dim oldElements As UIElementsCollection = Me.childElementsCollection
        Me.childElementsCollection = Nothing

        Dim area As Rectangle = Me.RectInsideBorders
        If Me.Column IsNot Nothing Then
            ' The sort indicator box is SORTIND_WIDTH + 2 wide and ends 2 pixels short of the
            ' right edge, since its left is Right - SORTIND_WIDTH - 4; the caption area is then
            ' cut off at its left edge.
            Dim sortRect As New Rectangle(area.Right - SortIndicatorUIElement.SORTIND_WIDTH - 4, area.Top, SortIndicatorUIElement.SORTIND_WIDTH + 2, area.Height)
            ' Only Descending gives a descending arrow; None, Ascending and Disabled all draw
            ' ascending.
            Dim ascending As Boolean = Me.Column.SortIndicator <> SortIndicator.Descending
            Dim sortElement As SortIndicatorUIElement = CType(UIElement.ExtractExistingElement(oldElements, GetType(SortIndicatorUIElement), True), SortIndicatorUIElement)
            ' A reused indicator has its direction updated through InitAscending; a new one takes
            ' the direction in its constructor.
            If sortElement Is Nothing Then sortElement = New SortIndicatorUIElement(Me, ascending) Else sortElement.InitAscending(ascending)
            sortElement.Rect = sortRect
            Me.ChildElements.Add(sortElement)
            area.Width = sortRect.Left - area.Left
        End If

        Dim text As TextUIElement = AddTextElement(Me, oldElements, Me.buttonDef.Caption, area)
        text.TextHAlign = HAlign.Center
        text.TextVAlign = VAlign.Middle

        If oldElements IsNot Nothing Then oldElements.Clear()
    End Sub

    Protected Overrides Function OnMouseDown(ByVal e As MouseEventArgs, ByVal adjustableArea As Boolean, ByRef captureMouseForElement As UIElement) As Boolean
        ' Band labels and non-left buttons return False; a left press on a column button records
        ' the point, clears any earlier drag flag and names this element for mouse capture.
        If Me.Column Is Nothing OrElse e.Button <> MouseButtons.Left Then Return False
        Me.mouseDownPoint = New Point(e.X, e.Y)
        Me.mouseIsDown = True
        Me.dragging = False
        captureMouseForElement = Me
        Return True
    End Function

    ' Moving more than 4 pixels with the button down drags the column out of the box.
    Protected Overrides Sub OnMouseMove(ByVal e As MouseEventArgs)
        ' Without a recorded press on a column button, the move goes to the base handler.
        If Not Me.mouseIsDown OrElse Me.Column Is Nothing Then
            MyBase.OnMouseMove(e)
            Return
        End If

        Dim grid As UltraGrid = TryCast(Me.Column.Layout.Grid, UltraGrid)
        ' If the layout's Grid is not an UltraGrid, the move is dropped.
        If grid Is Nothing Then Return
        Dim point As New Point(e.X, e.Y)

        If Me.dragging Then
            grid.DragEffect.OnDragMove(point)
        ElseIf Math.Abs(point.X - Me.mouseDownPoint.X) > 4 OrElse Math.Abs(point.Y - Me.mouseDownPoint.Y) > 4 Then
            Me.dragging = Me.Column.Header.StartDragNoSelection(True)
            If Me.dragging Then grid.DragEffect.OnDragMove(point)
        End If
    End Sub

    Protected Overrides Function OnMouseUp(ByVal e As MouseEventArgs) As Boolean
        ' Only a release that follows a press handled here counts; the flag is cleared first, so a
        ' second release returns False.
        If Not Me.mouseIsDown OrElse Me.Column Is Nothing Then Return False
        Me.mouseIsDown = False

        Dim grid As UltraGrid = TryCast(Me.Column.Layout.Grid, UltraGrid)
        If Me.dragging Then
            Me.dragging = False
            ' An active drag ends through the grid's ISelectionManager.OnDragEnd with False, and
            ' no click follows.
            If grid IsNot Nothing Then CType(grid, ISelectionManager).OnDragEnd(False)
        ElseIf Me.PointInElement(New Point(e.X, e.Y)) Then
            Me.Column.ClickGroupByButton()
        End If
        ' True is returned for every release handled here, whether it clicked, ended a drag or did
        ' neither.
        Return True
    End Function

End Class

''' <summary>
''' The page header area of a printed page.
''' </summary>
Public Class PageHeaderUIElement
    Inherits UIElement

    ''' <summary>
    ''' Taken from the parent at construction; only BorderStyle reads it.
    ''' </summary>
    Private gridLayout As UltraGridLayout

    Friend Sub New(ByVal parent As UltraGridUIElement)
        MyBase.New(parent)
        Me.gridLayout = parent.Layout
    End Sub

    Public Overrides ReadOnly Property BorderStyle() As UIElementBorderStyle
        Get
            ' The header's border follows the layout's BorderStyleResolved.
            Return Me.gridLayout.BorderStyleResolved
        End Get
    End Property

End Class

''' <summary>
''' The page footer area of a printed page.
''' </summary>
Public Class PageFooterUIElement
    Inherits UIElement

    Private gridLayout As UltraGridLayout

    Friend Sub New(ByVal parent As UltraGridUIElement)
        MyBase.New(parent)
        Me.gridLayout = parent.Layout
    End Sub

    Public Overrides ReadOnly Property BorderStyle() As UIElementBorderStyle
        Get
            ' The footer uses the same resolved border as the page header.
            Return Me.gridLayout.BorderStyleResolved
        End Get
    End Property

End Class
