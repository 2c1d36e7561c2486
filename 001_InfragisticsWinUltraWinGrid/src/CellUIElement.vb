#Region "Imports"

Imports System
Imports System.Drawing
Imports System.Windows.Forms
Imports System.Drawing.Drawing2D
Imports Infragistics.Win
Imports System.Runtime.InteropServices
Imports System.Security
Imports System.Security.Permissions

#End Region ' Imports

#Region "UltraGridCellUIElement Class"

' <summary>
' Represents the cell in each row.
' </summary>
Public Class CellUIElement
    Inherits UIElement

#Region "Private Vars"

    ''' <summary>
    ''' Set once text is found cut off and reset in OnMouseEnter, so each entry into the cell
    ''' checks and shows the tip at most once.
    ''' </summary>
    Private hasAlreadyShownTheToolTipSinceMouseHover As Boolean = False

    ''' <summary>
    ''' Read by PositionChildElements for the OnMouseEnter button style. Enter and leave both
    ''' dirty the child elements so the button follows it.
    ''' </summary>
    Private isMouseOverCell As Boolean = False
    ''' <summary>
    ''' Lets OnMouseLeave hide only a tooltip that this element showed.
    ''' </summary>
    Private showingToolTip As Boolean = False

    ' The child elements cache version is based on both the layout and the column.
    '
    Private cellChildElementsCacheVersion As Integer = 0

#End Region ' Private Vars

#Region "Constructors"

    ' <summary>
    ' Constructor.
    ' </summary>
    Friend Sub New(ByVal parent As UIElement)
        MyBase.New(parent)
    End Sub

    ' <summary>
    ' Constructor.
    ' </summary>
    ' <param name="parent">Parent UIElement. Must be a RowCellAreaUIElement.</param>
    ' <param name="column">Column whose cell the element represents.</param>
    Public Sub New(ByVal parent As UIElement, ByVal column As UltraGridColumn)
        Me.New(parent)
        Me.InitializeCell(column)
    End Sub

    ' <summary>
    ' Initializes a cell element.
    ' </summary>
    Friend Sub InitializeCell(ByVal cellColumn As UltraGridColumn)
        ' Column reads this back with TryCast, so any other context makes Column Nothing.
        Me.PrimaryContext = cellColumn
    End Sub

#End Region 'Constructors

#Region "VerifiedCellChildElementsCacheVersion"

    ' The cached version is updated by the PositionChildElements method.
    '
    Friend ReadOnly Property VerifiedCellChildElementsCacheVersion() As Integer
        Get
            ' The layout and column versions as of the last PositionChildElements, summed.
            Return Me.cellChildElementsCacheVersion
        End Get
    End Property

#End Region 'VerifiedCellChildElementsCacheVersion

#Region "Properties"

    ' <summary>
    ' Returns the grid row associated with this cell element.
    ' </summary>
    Public ReadOnly Property Row() As UltraGridRow
        Get
            ' The parent is expected to be a RowCellAreaUIElement inside a RowUIElement.
            ' Otherwise the row comes from the parent's context and may be Nothing.
            Dim rowElement As RowUIElement = TryCast(Me.Parent.Parent, RowUIElement)

            ' Use the RowUIElement to get the row whenever possible.
            '
            If rowElement IsNot Nothing Then
                Return rowElement.Row
            End If

            Return DirectCast(Me.Parent.GetContext(GetType(UltraGridRow)), UltraGridRow)

        End Get
    End Property

    ' <summary>
    ' Returns the column of the cell associated with this cell element.
    ' </summary>
    Public ReadOnly Property Column() As UltraGridColumn
        Get
            Return TryCast(Me.PrimaryContext, UltraGridColumn)
        End Get
    End Property

    Protected Overrides ReadOnly Property DrawsFocusRect() As Boolean
        Get
            ' Only draw a focus rect on the active cell.
            ' If the cell's column has a style of ColumnStyleButton,
            ' then do not draw a focus rect.
            If Not Me.HasCell OrElse Me.Cell Is Nothing OrElse Not Me.Cell.IsActiveCell OrElse
               Me.Column.IsColumnStyleButton Then
                Return False
            End If

            ' If the cell is in edit mode...
            If Me.Cell.IsInEditMode Then
                ' If the edit type does not use an embeddable element...
                If Me.Column.StyleResolved <> ColumnStyle.DropDownList OrElse Me.Column.ValueList Is Nothing OrElse _
                   Me.Column.ValueList.IsDroppedDown Then
                    ' Then we do not draw a focus rect (the focus is with the edit control).
                    Return False
                End If
            End If
            ' Only draw it when the cell is in the active row and column scroll regions.
            Dim focusCell As UltraGridCell = Me.Cell
            ' The regions come from this element's own context chain. A cell shown in several
            ' scroll regions draws the focus rect only where both regions are the active ones.
            Dim rowRegion As RowScrollRegion = TryCast(Me.GetContext(GetType(RowScrollRegion)), RowScrollRegion)
            Dim colRegion As ColScrollRegion = TryCast(Me.GetContext(GetType(ColScrollRegion)), ColScrollRegion)
            Return rowRegion Is focusCell.Layout.Grid.ActiveRowScrollRegion AndAlso colRegion Is focusCell.Layout.Grid.ActiveColScrollRegion

        End Get
    End Property

    Protected Overrides Sub DrawImageBackground(ByRef drawParams As UIElementDrawParams)

        ' The image background is only drawn for button cells, and only
        ' when themes are not used. In that case the button element
        ' behind this cell in the zorder handles it.
        '
        If Not Me.Column.IsColumnStyleButton Then
            Return
        End If

        If Me.Column.IsColumnStyleButton AndAlso drawParams.UsesThemes Then
            ' do nothing since the cellbuttonui will be behind the cell
            Return
        End If

        MyBase.DrawImageBackground(drawParams)
    End Sub

    ' The back color is not drawn by the cell element so that it does not cover up
    ' the selection shading. The selection shading is drawn in the CellButtonUIElement,
    ' which uses GDI+ alpha blending over the background. If it draws into a transparent
    ' buffer, the background for the cell will not show through.
    '
    Protected Overrides Sub DrawBackColor(ByRef drawParams As UIElementDrawParams)
    End Sub

    ' <summary>
    ' Indicates whether the row has a cell in the column represented by this element.
    ' </summary>
    Public ReadOnly Property HasCell() As Boolean
        Get
            Return Me.Row.HasCell(Me.Column)
        End Get
    End Property
    ' <summary>
    ' Returns the cell represented by this cell element, or Nothing if the row
    ' does not have a cell in the column.
    ' </summary>
    Public ReadOnly Property Cell() As UltraGridCell
        Get
            ' Any exception from the lookup yields Nothing, so callers test Cell for Nothing
            ' even after HasCell.
            Try
                Return Me.Row.Cells(Me.Column)
            Catch
                Return Nothing
            End Try
        End Get
    End Property

#End Region ' Properties

#Region "Methods & Functions"

    ' <summary>
    ' Return the context given a type, and possibly ask our parent.
    ' </summary>
    ' <param name="type">The type of the context we wish to find.</param>
    ' <param name="checkParentElementContexts">Whether to query our parent for our ancester's context (TRUE), or rely soley on our own context.</param>
    ' <returns>Null if there is no context available, and object reference if one is found.</returns>
    Public Overrides Function GetContext(ByVal type As Type, ByVal checkParentElementContexts As Boolean) As Object
        ' ok, request from specialized sub-class value first in case that's what we need
        If GetType(UltraGridCell) Is type Then
            ' The cell is resolved from this element's row and column, not from a stored
            ' context, and can be Nothing.
            Return Me.Cell

        End If

        Return MyBase.GetContext(type, checkParentElementContexts)
    End Function

    Protected Overrides Function ContinueDescendantSearch(ByVal type As Type, ByVal contexts() As Object) As Boolean
        ' The contexts may need to be qualified to be compatible with our parent. For example
        ' a GroupByRowCellAreaUIElement ui contains many RowCellAreaUIElements, each of which
        ' contains a cell element for each column. So when searching for a cell element for a
        ' specific column the context must match both the row and the column of the cell.
        ' The purpose of this function is to determine if we should bother continuing
        ' the search, i.e. are we the element that's compatible with the primary context.
        '
        If contexts Is Nothing Then
            ' With no contexts there is nothing to reject, so the search goes on.
            Return True
        End If

        ' we're going to loop through all the contexts
        ' even though there should only be no more than 2
        ' (one primary and one secondary).
        Dim thisRow As UltraGridRow = Me.Row
        Dim thisColumn As UltraGridColumn = Me.Column
        Dim i As Integer = 0

        ' Only the first non-null cell or column context decides. Row and other contexts are
        ' skipped.
        Do While i < contexts.Length
            Dim context As Object = contexts(i)

            If Not (context Is Nothing) Then
                If TypeOf context Is UltraGridCell Then
                    Dim contextCell As UltraGridCell = DirectCast(context, UltraGridCell)

                    ' return a boolean - we don't want to look any
                    ' further if we have a classic row-col relationship
                    Return contextCell.Row Is thisRow AndAlso contextCell.Column Is thisColumn

                ElseIf TypeOf context Is UltraGridColumn Then
                    ' return a boolean - we don't want to look any
                    ' further if we have a column-cell relationship
                    Return thisColumn Is context
                End If
            End If

            i += 1
        Loop

        ' We get here if none of the contexts tell us anything
        ' about the row or the column associated with this object.
        '
        Return True
    End Function

    Friend Function FindEmbeddableUIElement() As EmbeddableUIElementBase
        Return FindEmbeddableUIElement(False)
    End Function
    ''' <summary>
    ''' Returns the first embeddable child, or Nothing. With extract set, its slot is emptied so
    ''' the caller can reuse it elsewhere.
    ''' </summary>
    Friend Function FindEmbeddableUIElement(ByVal extract As Boolean) As EmbeddableUIElementBase
        If Me.childElementsCollection Is Nothing Then
            Return Nothing
        End If

        For i As Integer = 0 To Me.childElementsCollection.Count - 1
            Dim element As UIElement = CType(Me.childElementsCollection(i), UIElement)

            If TypeOf element Is EmbeddableUIElementBase Then
                If extract Then
                    ' We need to remove the element from the collection because
                    ' the element has been (re)used.
                    '
                    Me.childElementsCollection(i) = Nothing
                    ' Only a one-slot collection is cleared here. With more slots the Nothing
                    ' entry stays until the caller clears the collection, as
                    ' PositionChildElements does right after extracting.
                    If Me.childElementsCollection.Count = 1 Then
                        Me.childElementsCollection.Clear()
                    End If
                End If

                ' The TypeOf test above makes this cast always succeed.
                Return TryCast(element, EmbeddableUIElementBase)
            End If
        Next

        Return Nothing

    End Function

    Friend Sub OnEmbeddableElementMouseDown(ByVal sender As Object, ByVal e As EmbeddableMouseDownEventArgs)
        Dim thisCell As UltraGridCell = Me.Cell

        Dim thisColumn As UltraGridColumn = Me.Column
        Dim thisRow As UltraGridRow = Me.Row

        ' Without a row, column and cell there is nothing to activate or edit.
        If thisRow Is Nothing OrElse thisColumn Is Nothing OrElse thisCell Is Nothing Then
            Return
        End If

        If e.MouseArgs.Button = MouseButtons.Left Then
            ' A Ctrl+left press is left unmarked and never starts editing.
            If (System.Windows.Forms.Control.ModifierKeys And Keys.Control) = Keys.Control Then
                Return
            End If

            ' Handle the bubbled mouse down from a button element like the CheckEditor.
            ' The edit button is only considered if the editor supports a drop down.
            '
            If e.IsButton AndAlso thisColumn.Editor IsNot Nothing AndAlso thisColumn.Editor.SupportsDropDown OrElse _
                CellClickAction.Edit = thisColumn.Band.CellClickActionResolved Then
                ' AndAlso binds tighter than OrElse, so this is reached for a press on a
                ' drop-down editor button, or for any unmodified left press when the band's
                ' click action is Edit.
                If Not thisCell.IsInEditMode Then
                    ' If the cell cannot enter edit mode, EatMessage stays unset and the event
                    ' is processed further.
                    If thisCell.CanEnterEditMode Then
                        thisCell.SetFocusAndActivate(True, True)
                        'The above cell call will put the grid in edit mode - however, it will not 
                        'necessarily focus the embeddable editor owner. We don't want to wait for the
                        'mouseup since the mouseclick may have been bubbled from a child control - and
                        'bubbled events don't come as a mouseup. Therefore set the focus ourselves.
                        EnsureEditControlFocused()
                        e.EatMessage = True
                    End If
                Else
                    ' Mark the event as handled so that when the control gets it as a 
                    ' bubbled event, it will not take any further processing.
                    '
                    e.EatMessage = True
                End If
            End If
        Else
            ' A non-left press keeps focus in this cell's editor if it is being edited.
            ' Otherwise the active cell, wherever it is, leaves edit mode.
            Dim tempCell As UltraGridCell = Me.Column.Layout.ActiveCell

            If tempCell Is thisCell AndAlso thisCell.IsInEditMode Then
                EnsureEditControlFocused()

                ' Mark the event as handled so that when the control gets it as a 
                ' bubbled event, it will not take any further processing.
                '
                e.EatMessage = True
            ElseIf tempCell IsNot Nothing Then
                tempCell.ExitEditMode()
            End If
        End If

    End Sub

    ''' <summary>
    ''' Fits the image inside workRect with a 1-pixel margin and aligns it, with center and
    ''' middle as the defaults.
    ''' </summary>
    Friend Shared Sub PositionImageElement(ByVal sourceImage As Image, ByVal imageElem As ImageUIElement, _
        ByVal workRect As Rectangle, ByVal horzAlign As HAlign, ByVal vertAlign As VAlign)

        Dim imageSize As Size = sourceImage.Size

        ' A zero-sized image or area leaves imageElem unchanged.
        If imageSize.Height > 0 AndAlso imageSize.Width > 0 AndAlso workRect.Height > 0 AndAlso workRect.Width > 0 Then

            ' Don't bother inflating the rect if it is too small.
            '
            If workRect.Height > 4 AndAlso workRect.Width > 4 Then
                ' Areas 4 pixels or smaller keep their full size, so the margin never takes a
                ' side below 3.
                workRect.Inflate(-1, -1)
            End If

            ' see if the image is too big to fit in the element. 
            ' if so, we need to resize it proportionately
            Dim xScale As Double = CDbl(workRect.Width) / CDbl(imageSize.Width)
            Dim yScale As Double = CDbl(workRect.Height) / CDbl(imageSize.Height)
            Dim scale As Double = Math.Min(xScale, yScale)

            ' Images are only scaled down, never up, and proportionally. For example, 200x10
            ' into a 20x20 area gives scale 0.1 and 20x1. Max(1, ...) keeps a side from
            ' rounding to 0.
            If scale < 1 Then
                ' because we don't want the image to dissapper whan scaled
                ' to less than 1, we should scale it to 1 if below 1
                '
                imageSize.Width = Math.Max(1, CInt(Fix(scale * imageSize.Width)))
                imageSize.Height = Math.Max(1, CInt(Fix(scale * imageSize.Height)))
            End If

            Dim rectImg As New Rectangle(workRect.Location, imageSize)

            ' if we do not have an alignment specified, then use center/middle
            If horzAlign = HAlign.Default Then
                horzAlign = HAlign.Center
            End If
            If vertAlign = VAlign.Default Then
                vertAlign = VAlign.Middle
            End If

            DrawUtility.AdjustHAlign(horzAlign, rectImg, workRect)
            DrawUtility.AdjustVAlign(vertAlign, rectImg, workRect)

            imageElem.Image = sourceImage
            imageElem.Scaled = True
            imageElem.Rect = rectImg
        End If
    End Sub

    Protected Overrides Sub PositionChildElements()

#Region "Setup"

        ' The version is the sum of the layout's and the column's versions. For example,
        ' layout 3 and column 5 record 8. It stays 0 until the first positioning.
        cellChildElementsCacheVersion = Me.Row.Band.Layout.CellChildElementsCacheVersion + Me.Column.CellChildElementsCacheVersion

        ' We want to reuse the existing elements. Cache any existing elements and
        ' clear the child element list. We want to ensure we do not add the same
        ' element more than once to our child element list. Otherwise we get into
        ' big trouble with our element hit detection code.
        '
        Dim existingCachedEmbeddableElement As EmbeddableUIElementBase = Nothing
        Dim existingCachedCellButtonElement As CellButtonUIElement = Nothing
        Dim existingCachedEditButtonElement As EditButtonUIElement = Nothing
        Dim existingCachedImageElement As ImageUIElement = Nothing

        If Not Nothing Is Me.childElementsCollection Then
            ' Reusable children are pulled out before the Clear below so they survive it. At
            ' most one of each kind is kept, which keeps any element from being added twice.
            existingCachedEmbeddableElement = Me.FindEmbeddableUIElement(True)

            existingCachedCellButtonElement = DirectCast(UIElement.ExtractExistingElement(Me.childElementsCollection, GetType(CellButtonUIElement), True), CellButtonUIElement)
            existingCachedEditButtonElement = DirectCast(UIElement.ExtractExistingElement(Me.childElementsCollection, GetType(EditButtonUIElement), True), EditButtonUIElement)
            existingCachedImageElement = DirectCast(UIElement.ExtractExistingElement(Me.childElementsCollection, GetType(ImageUIElement), True), ImageUIElement)

            ' Get rid of all other elements.
            '
            Me.childElementsCollection.Clear()
        End If

        Dim sr As RowScrollRegion = Nothing
        Dim sc As ColScrollRegion = Nothing

        ' CellUIElements may be reused by different RowColRegionIntersectionUIElements (and 
        ' therefore, ColScrollRegions), so get the scroll regions from the intersection
        ' element the cell currently belongs to.
        '
        Dim rowColRegion As RowColRegionIntersectionUIElement = _
            DirectCast(Me.Parent.GetAncestor(GetType(RowColRegionIntersectionUIElement)), RowColRegionIntersectionUIElement)

        ' Regions come from the intersection element when there is one, because the parent's
        ' context can belong to a different region.
        If rowColRegion IsNot Nothing Then
            sr = rowColRegion.RowScrollRegion
            sc = rowColRegion.ColScrollRegion
        Else
            sr = DirectCast(Me.Parent.GetContext(GetType(RowScrollRegion)), RowScrollRegion)
            sc = DirectCast(Me.Parent.GetContext(GetType(ColScrollRegion)), ColScrollRegion)
        End If

        ' Cell and edit buttons are only created when the host is an UltraGrid, and so is any
        ' editor button or editing beyond the defaults.
        Dim isUltraGrid As Boolean = TypeOf Me.Column.Layout.Grid Is UltraGrid
        Dim clientRect As Rectangle = Me.RectInsideBorders

        ' Is our column style cell buttons?
        '
        If isUltraGrid AndAlso Me.Column.IsColumnStyleButton AndAlso Me.Column.ShouldBtnElementBeCreated(Me.Row, sr, sc) Then

            ' If we already have an element from the reuse list then just reuse it.
            If existingCachedCellButtonElement Is Nothing Then

                ' Create the button element
                existingCachedCellButtonElement = New CellButtonUIElement(Me)
            End If

            existingCachedCellButtonElement.Rect = clientRect

            ' Now add the button ui element to the child elements collection.
            Me.ChildElements.Add(existingCachedCellButtonElement)

            ' A button-style cell shows only its button. The cached editor, edit button and
            ' image elements extracted above are not re-added.
            Return
        End If

#End Region

        Dim appearance As New AppearanceData
        Dim requestedProps As AppearancePropFlags = AppearancePropFlags.AllRender

        ' Initialize the appearance here so that we can use the FontData
        ' of the Appearance as well if necessary
        Me.InitAppearance(appearance, requestedProps)

        ' Check to see if we should have an edit button
        '
        If isUltraGrid AndAlso Me.Column.IsColumnStyleEditButton AndAlso Me.Column.ShouldBtnElementSpaceBeReserved(Me.Row, appearance, sr, sc) AndAlso Not Me.Column.Layout.Grid.IsPrinting Then

            ' Use a separate rectangle for the button.
            '
            Dim rect As Rectangle = clientRect
            ' The edit button takes a strip as wide as a vertical scroll bar from the right of
            ' the cell, and Math.Max keeps it from starting left of the cell. For example,
            ' with X 10, width 100 and a bar width of 17, i is 93, the button is 17 wide and
            ' the content is left 83 wide. With a cell only 10 wide, i is 10 and the button
            ' takes the whole cell.
            Dim i As Integer = Math.Max(clientRect.Left, rect.Right - SystemInformation.VerticalScrollBarWidth)

            rect.Width -= i - rect.X
            rect.X = i
            ' The client area shrinks even when the button itself is not created below, so the
            ' editor or image keeps the same width whether or not the button is showing.
            clientRect.Width = rect.Left - clientRect.Left

            If Me.Column.ShouldBtnElementBeCreated(Me.Row, sr, sc) Then
                ' Is there an existing button element in the collection?
                '
                If existingCachedEditButtonElement Is Nothing Then

                    ' Create a new cell button element
                    '
                    existingCachedEditButtonElement = New EditButtonUIElement(Me)
                End If

                existingCachedEditButtonElement.Rect = rect

                ' Now add the button ui element to the child elements collection.
                Me.ChildElements.Add(existingCachedEditButtonElement)
            End If
        End If

        ' Check to see if we have an image value
        '
        Dim img As Object = Me.Row.GetCellValue(Me.Column)

        If img IsNot Nothing AndAlso TypeOf img Is Image Then

            ' Is there an existing image element in the collection?
            '
            If existingCachedImageElement Is Nothing Then
                existingCachedImageElement = New ImageUIElement(Me, DirectCast(img, Image))
            End If

            ' Set the rect and add to the collection if successful
            PositionImageElement(DirectCast(img, Image), existingCachedImageElement, clientRect, appearance.TextHAlign, appearance.TextVAlign)

            ' If positioning left the rect empty, the image is not added and the code falls
            ' through to the editor.
            If existingCachedImageElement.Rect.Width > 0 AndAlso existingCachedImageElement.Rect.Height > 0 Then
                ' Now add the image ui element to the child elements collection.
                '
                Me.ChildElements.Add(existingCachedImageElement)

                ' When an image is shown, the edit button may still be present, but no editor
                ' element is added.
                Return

            End If
        End If

        ' get a reference to the editor control
        Dim editor As EmbeddableEditorBase = Me.Column.Editor

        If editor Is Nothing Then
            ' No Embeddable editor
        Else

            ' init the showButton and canEdit to false
            Dim showButtonElement As Boolean = False
            Dim canEdit As Boolean = False

            ' For other hosts, canEdit and showButtonElement stay False.
            If isUltraGrid Then
                ' is the cell we are positioning the active cell?
                '
                If Me.Column.Layout.ActiveColScrollRegion Is sc AndAlso Me.Column.Layout.ActiveRowScrollRegion Is sr AndAlso _
                    Me.Row.HasCell(Me.Column) AndAlso Me.Row.Cells(Me.Column).IsActiveCell Then

                    Dim cellActive As UltraGridCell = Me.Row.Cells(Me.Column)

                    ' With Always, the active cell shows the button and allows editing without
                    ' checking CanBeModified.
                    If ButtonDisplayStyle.Always = Me.Column.ButtonDisplayStyle Then

                        showButtonElement = True
                        canEdit = showButtonElement
                    Else

                        ' if the cell is in edit mode or we can enter edit mode
                        ' then check to see if the cell can be modified
                        If cellActive.IsInEditMode OrElse cellActive.CanEnterEditMode Then
                            canEdit = cellActive.CanBeModified
                            showButtonElement = canEdit
                        End If

                    End If
                Else
                    ' because we are not the active cell, we need to determine
                    ' whether we are to show the down arrow button based
                    ' on the column's button display style
                    Select Case Me.Column.ButtonDisplayStyle
                        ' Each case below only switches the flags on. Afterwards canEdit is
                        ' narrowed to cells that can enter edit mode and be modified, unless
                        ' the style is Always, and showButtonElement then follows canEdit.
                        Case ButtonDisplayStyle.Always
                            ' if the button display is set to always then we need to make
                            ' the element always visible
                            canEdit = True
                            showButtonElement = True

                        Case ButtonDisplayStyle.OnRowActivate
                            ' work out whether the row is active
                            If Me.Row.IsActiveRow Then
                                canEdit = True
                                showButtonElement = True
                            End If

                        Case ButtonDisplayStyle.OnCellActivate
                            ' work out whether the cell is active
                            If Me.Row.HasCell(Me.Column) AndAlso Me.Row.Cells(Me.Column).IsActiveCell Then
                                canEdit = True
                                showButtonElement = True
                            End If

                        Case ButtonDisplayStyle.OnMouseEnter
                            ' Determine whether the mouse is over this cell
                            ' to determine whether to draw the element
                            If isMouseOverCell Then
                                canEdit = True
                                showButtonElement = True
                            End If

                    End Select
                    ' Can it be entered and edited - so the enter edit button
                    canEdit = canEdit AndAlso (ButtonDisplayStyle.Always = Me.Column.ButtonDisplayStyle OrElse (Me.Column.CanCellEnterEditMode(Me.Row) AndAlso Me.Column.CanBeModified(Me.Row)))
                    'Should the button be visible
                    showButtonElement = canEdit
                End If
            End If

            ' If this cell is in the scroll regions of the element being edited,
            ' check to see if it is the item being edited.
            '
            If Me.Column.Layout.EmbeddableElementBeingEdited_ColScrollRegion Is sc AndAlso Me.Column.Layout.EmbeddableElementBeingEdited_RowScrollRegion Is sr AndAlso _
                Me.Row.HasCell(Me.Column) Then
                ' Find the cell being edited
                Dim editCell As UltraGridCell = Me.Row.Cells(Me.Column)

                ' If this is the active cell  / being edited cell... 
                Dim activeCell As UltraGridCell = Me.Column.Layout.ActiveCell

                ' If this IS the active cell then reuse the element being edited.
                If activeCell Is editCell AndAlso editCell.IsInEditMode Then
                    ' While the active cell is being edited, the layout's live editor element
                    ' is reused, so the element under edit is not replaced in the middle of
                    ' editing.
                    If Me.Column.Layout.EmbeddableElementBeingEdited IsNot Nothing Then

                        existingCachedEmbeddableElement = Me.Column.Layout.EmbeddableElementBeingEdited

                    End If
                    ' If it is not the active cell then we know something has to change
                Else

                    ' Any other cell must not take over the element being edited, even if it
                    ' was cached in this element from earlier.
                    If Me.Column.Layout.EmbeddableElementBeingEdited IsNot Nothing AndAlso _
                        existingCachedEmbeddableElement Is Me.Column.Layout.EmbeddableElementBeingEdited Then

                        ' The embeddable element no longer belongs to the about to be reused cell (its a new cell).
                        '
                        existingCachedEmbeddableElement = Nothing
                    End If
                End If
            End If

            ' Is there an existing editor ui element that was cached away
            ' that matches the editor for this cell?
            If existingCachedEmbeddableElement IsNot Nothing AndAlso existingCachedEmbeddableElement.Editor IsNot editor Then
                ' An element from another editor cannot be recycled, so a new one is
                ' requested.
                existingCachedEmbeddableElement = Nothing
            End If

            ' If an existing element was cached away then the editor will attempt to
            ' recycle it. If no element was cached away then the editor will create
            ' a new one. 
            '
            existingCachedEmbeddableElement = editor.GetEmbeddableElement(Me, Me.Column.EditorOwnerInfo, EmbeddableEditorOwnerInfo.GetOwnerContext(Me), canEdit, _
                If(canEdit, True, showButtonElement), False, existingCachedEmbeddableElement)

            ' The If(...) above passes canEdit OrElse showButtonElement. The editor returns
            ' either the cached element or a new one, and it fills whatever client area the
            ' edit button left.
            existingCachedEmbeddableElement.Rect = clientRect

            ' Now add the embeddable ui element to the child elements collection.
            '
            Me.ChildElements.Add(existingCachedEmbeddableElement)
        End If
    End Sub

    ' <summary>
    ' Initializes the cell's UIElement's Appearance object.
    ' </summary>
    ' <param name="appearance">Appearance to initialize.</param>
    ' <param name="requestedProps">Properties of the Appearance for which values are requested.</param>
    Protected Overrides Sub InitAppearance(ByRef appearance As AppearanceData, ByRef requestedProps As AppearancePropFlags)
        Me.Column.Layout.ResolvedCachedCellAppearance(Me.Row, Me.Column, appearance, requestedProps)
    End Sub

    ''' <summary>
    ''' Appearance is resolved through the layout's shared cache, which is dirtied before and
    ''' after drawing each cell.
    ''' </summary>
    Protected Overrides Sub OnBeforeDraw()
        ' We should dirty the cached cell appearance data before and after drawing
        ' the cell, otherwise it can arbitrarily get the appearance values of
        ' another cell and we will end up drawing the cell with wrong values.
        '
        MyBase.OnBeforeDraw()

        ' Column is Nothing when the primary context is not a column.
        If Not Me.Column Is Nothing Then
            Me.Column.Layout.DirtyCachedCellAppearanceData()
        End If
    End Sub

    Protected Overrides Sub OnAfterDraw(ByRef drawParams As UIElementDrawParams)
        MyBase.OnAfterDraw(drawParams)

        ' See the comments in OnBeforeDraw.
        '
        If Not Me.Column Is Nothing Then
            Me.Column.Layout.DirtyCachedCellAppearanceData()
        End If
    End Sub

    ' <summary>
    ' This read only property allows you to choose a UIElementBorderStyle that the
    ' base class will use to draw our border.
    ' </summary>
    Public Overrides ReadOnly Property BorderStyle() As UIElementBorderStyle
        Get
            ' Use the band's resolved border style. If the band was split
            ' and the style was set the column's resolved value could be 
            ' invalid
            Return Me.Column.Band.BorderStyleCellResolved
        End Get
    End Property


    ' <summary>
    ' Gets the BorderSides property.
    ' </summary>
    Public Overrides ReadOnly Property BorderSides() As Border3DSide
        Get
            ' When the cellspacing is 0 and the borders can be merged, the cell
            ' does not draw the sides that the row cell area draws. The right
            ' side is only drawn by the last column.
            '
            Dim sides As Border3DSide = Border3DSide.All

            Dim cellBorderStyle As UIElementBorderStyle = Me.BorderStyle

            If Me.Column.Band.CellSpacingResolved = 0 AndAlso Me.Column.Layout.CanMergeAdjacentBorders(cellBorderStyle) Then
                ' Get the RowCellAreaUIElement to check for the presence or absence of any of the borders drawn by the cell 
                ' ui element. If the area elements didn't draw a border, we need to draw that border here.
                '
                Dim cellAreaElement As UIElement = Me.GetAncestor(GetType(RowCellAreaUIElement))

                ' Check the border style of the row cell area element.
                If Me.Column.Layout.CanMergeAdjacentBorders(cellAreaElement.BorderStyle) Then
                    ' Leave out each side that lies next to the matching side of the area element.
                    '
                    Dim areaRect As Rectangle = cellAreaElement.Rect

                    Dim cellRect As Rectangle = Me.Rect

                    ' The cell sits 1 pixel inside the area's border. For example, area Top 20
                    ' and cell Top 21 share the top edge. Each Xor in this block clears a bit
                    ' that is still set from Border3DSide.All.
                    If 1 + areaRect.Top = cellRect.Top Then
                        sides = sides Xor Border3DSide.Top
                    End If

                    If areaRect.Bottom - 1 = cellRect.Bottom Then
                        sides = sides Xor Border3DSide.Bottom
                    End If

                    If 1 + areaRect.Left = cellRect.Left Then
                        sides = sides Xor Border3DSide.Left
                    End If
                    If areaRect.Right - 1 = cellRect.Right Then
                        sides = sides Xor Border3DSide.Right
                    End If

                End If

                If Not Me.Column.LastItem Then
                    sides = sides Xor Border3DSide.Right
                End If
            End If

            Return sides
        End Get
    End Property


    Protected Overrides Function OnMouseUp(ByVal e As System.Windows.Forms.MouseEventArgs) As Boolean
        Return MyBase.OnMouseUp(e)
    End Function

    Private Sub EnsureEditControlFocused()

        ' Make sure our control or one of its children currently 
        ' has the focus. We only need to do this for the special
        ' case of an embeddable editor in a grid.
        '
        Dim grid As UltraGrid = TryCast(Me.Column.Layout.Grid, UltraGrid)

        If grid Is Nothing Then
            Return
        End If

        ' Focus is moved to the editor only while the grid already has focus, so this never
        ' takes focus from another control.
        If grid.ActiveCell Is Me.Cell AndAlso Me.Cell.IsInEditMode AndAlso grid.Focused Then

            Dim editor As EmbeddableEditorBase = Me.Column.Editor

            ' If the editor can not be focused then don't attempt to focus it.
            '
            If Not editor Is Nothing AndAlso editor.CanFocus AndAlso editor.IsInEditMode Then
                Try
                    ' Focusing requires the UI permission, so assert it for editors
                    ' that have the same public key.
                    If Infragistics.Shared.DisposableObject.HasSamePublicKey(editor.GetType()) Then
                        Dim perm As New UIPermission(UIPermissionWindow.AllWindows)
                        ' The assert covers only the rest of this method. Any failure to focus
                        ' is swallowed, and the cell stays in edit mode.
                        perm.Assert()
                    End If

                    editor.Focus()
                Catch
                End Try
            End If
        End If
    End Sub

    ''' <summary>
    ''' Clicks are acted on in OnMouseDown and OnEmbeddableElementMouseDown, so nothing is done
    ''' here.
    ''' </summary>
    Protected Overrides Sub OnClick()
    End Sub

    Protected Overrides Function OnMouseDown(ByVal e As System.Windows.Forms.MouseEventArgs, ByVal adjustableArea As Boolean, ByRef captureMouseForElement As UIElement) As Boolean

        Dim result As Boolean = MyBase.OnMouseDown(e, adjustableArea, captureMouseForElement)

        Dim clickedCell As UltraGridCell = Me.Cell

        ' If the adjustableArea is true, we are in resize mode, so the
        ' click is not used to edit the cell.
        If Not adjustableArea AndAlso e.Button = MouseButtons.Left Then

            ' Presses inside the embedded editor return the base result unchanged and are left
            ' to the editor element.
            Dim embeddableElem2 As EmbeddableUIElementBase = Me.GetDescendant(GetType(EmbeddableUIElementBase))

            If embeddableElem2 IsNot Nothing AndAlso embeddableElem2.Rect.Contains(e.X, e.Y) Then

                Return result

            End If

            If (System.Windows.Forms.Control.ModifierKeys And Keys.Control) = Keys.Control Then
                Return False
            End If

            If Me.Column.Band.CellClickActionResolved = CellClickAction.Edit AndAlso clickedCell IsNot Nothing Then
                clickedCell.SetFocusAndActivate(True, True)
                'The above cell call will put the grid in edit mode - however, it will not 
                'necessarily focus the embeddable editor owner. Therefore set the focus ourselves.
                EnsureEditControlFocused()
                Return True
            End If

            ' Other left presses report False instead of the base result.
            Return False
        End If

        ' Right and middle presses, and presses in the resize area, follow the same rule as in
        ' OnEmbeddableElementMouseDown.
        Dim tempCell As UltraGridCell = Me.Column.Layout.ActiveCell

        If tempCell Is clickedCell AndAlso clickedCell.IsInEditMode Then
            EnsureEditControlFocused()

        ElseIf tempCell IsNot Nothing Then

            tempCell.ExitEditMode()
        End If

        Return result

    End Function

    ''' <summary>
    ''' Returns the measured text rect positioned as it is drawn, or Rectangle.Empty when there
    ''' is no column, no text, or an empty text element. OnMouseHover reads Empty as "nothing
    ''' cut off".
    ''' </summary>
    Private Function GetTextSize(ByVal textElement As DependentTextUIElement) As Rectangle
        Dim textColumn As UltraGridColumn = Me.Column

        If Not textColumn Is Nothing Then
            Dim text As String = textColumn.GetCellText(Me.Row)

            ' Nothing and an empty string are both treated as "no text".
            If text Is Nothing Then
                text = String.Empty
            End If

            If text.Length < 1 Then
                Return Rectangle.Empty
            End If

            Dim appearance As New AppearanceData
            Dim rect As Rectangle = Rectangle.Empty

            ' get the cell's appearance
            Me.Row.GetCellRect(Me.Column, rect, appearance)

            ' use the rect inside the text element's borders
            Dim textR As Rectangle = textElement.RectInsideBorders

            If textR.IsEmpty Then
                Return Rectangle.Empty
            End If

            Dim textFont As Font = Me.Column.Layout.Grid.Font
            Dim fontNew As Font = Nothing

            ' now get the font object (potentially we used our
            ' own appearance to get a font object, so we would need
            ' to release it later
            '
            If appearance.HasFontData Then
                ' A font created from the appearance is disposed after measuring. The grid's
                ' font is used when none is created.
                fontNew = appearance.CreateFont(textFont)

                If Not fontNew Is Nothing Then
                    textFont = fontNew
                End If
            End If

            Dim flags As StringFormatFlags = 0
            Dim format As StringFormat

            ' setup font format flags
            '
            If Not textElement.MultiLine Then
                ' Single-line text is measured without wrapping, so overflow shows up as extra
                ' width.
                flags = flags Or StringFormatFlags.NoWrap
            End If

            If textElement.Vertical Then
                flags = flags Or StringFormatFlags.DirectionVertical
            End If

            format = New StringFormat(flags)

            ' HAlign.Default leaves the StringFormat at its default, Near.
            Select Case appearance.TextHAlign
                Case HAlign.Left
                    format.Alignment = StringAlignment.Near

                Case HAlign.Right
                    format.Alignment = StringAlignment.Far

                Case HAlign.Center
                    format.Alignment = StringAlignment.Center
            End Select

            Select Case appearance.TextVAlign
                Case VAlign.Top
                    format.LineAlignment = StringAlignment.Near

                Case VAlign.Bottom
                    format.LineAlignment = StringAlignment.Far

                Case VAlign.Middle
                    format.LineAlignment = StringAlignment.Center
            End Select

            ' create a graphic object
            Dim graphic As Graphics = Nothing
            Dim textSize As Size

            Try
                graphic = textColumn.Layout.Grid.CreateGraphics

                ' calculate the rectangle that will be needed to fit the entire string
                textSize = graphic.MeasureString(text, textFont, textR.Location, format).ToSize
            Finally
                ' free the graphic object
                If graphic IsNot Nothing Then
                    graphic.Dispose()
                End If

                format.Dispose()

                ' free the temporary font if one was created
                If Not fontNew Is Nothing Then
                    fontNew.Dispose()
                End If
            End Try

            ' size the rectangle according to the measured size
            textR.Size = textSize

            ' adjust for the horizontal alignment
            Select Case appearance.TextHAlign
                Case HAlign.Left
                    textR.Offset(2, 0)
                Case HAlign.Right
                    ' Right-aligned text is placed 2 pixels in from the cell's right edge,
                    ' mirroring the 2-pixel left offset.
                    textR.X = Me.Rect.Right - textR.Width - 2
                Case HAlign.Center
                    Dim textWidth As Integer = textR.Width
                    Dim rectWidth As Integer = Me.Rect.Width

                    ' Centering uses integer division. For example, a cell 100 wide and text
                    ' 40 wide move X by 30.
                    textR.X += (rectWidth - textWidth) \ 2

            End Select

            Return textR
        End If

        Return Rectangle.Empty
    End Function

    Protected Overrides ReadOnly Property WantsMouseHoverNotification() As Boolean
        Get

            Return True
        End Get
    End Property

    Protected Overrides Sub OnMouseHover()

        If Me.hasAlreadyShownTheToolTipSinceMouseHover Then
            Return
        End If

        Dim grid As UltraGrid = TryCast(Me.Column.Layout.Grid, UltraGrid)

        If grid Is Nothing Then
            Return
        End If

        grid.PointToClient(System.Windows.Forms.Control.MousePosition)

        ' Positions the children again so an OnMouseEnter button reflects the mouse being over
        ' the cell.
        If Me.Column.ButtonDisplayStyle = Infragistics.Win.UltraWinGrid.ButtonDisplayStyle.OnMouseEnter Then
            Me.DirtyChildElements()
        End If

        Dim isTipTextCutOff As Boolean = False

        ' Determine if the text is cut off or not. If so, we will show the tooltip, if configured to.
        If Not TipStyle.Hide = Me.Column.Band.TipStyleCellResolved Then
            ' Only show the tooltip when the cell is not in edit mode.
            ' 
            If Not Me.HasCell OrElse Me.Cell Is Nothing OrElse Not Me.Cell.IsInEditMode Then

                Dim embeddableElem As EmbeddableUIElementBase = Me.GetDescendant(GetType(EmbeddableUIElementBase))

                If embeddableElem IsNot Nothing Then

                    ' An embedded editor reports its own clipping, so no text measuring is
                    ' needed.
                    isTipTextCutOff = Not embeddableElem.IsDataFullyVisible

                Else

                    ' Check the text element for clipped text.
                    Dim dependentTextElement As DependentTextUIElement = _
                        DirectCast(Me.GetDescendant(GetType(DependentTextUIElement)), DependentTextUIElement)
                    Dim band As UltraGridBand = Me.Column.Band

                    If dependentTextElement IsNot Nothing AndAlso band IsNot Nothing Then

                        Dim cellAppearance As New AppearanceData
                        Dim cellRect As Rectangle = Rectangle.Empty

                        Me.Row.GetCellRect(Me.Column, cellRect, cellAppearance)

                        Dim iRect As Rectangle = Me.ClipRect


                        Dim textElementRect As Rectangle

                        ' Clipping is judged against the part of the text element that is
                        ' actually visible.
                        iRect.Intersect(dependentTextElement.Rect)

                        ' Use the clip rect's width and height in the comparisons.
                        '
                        Dim clipWidth As Integer = iRect.Width
                        Dim clipHeight As Integer = iRect.Height


                        textElementRect = GetTextSize(dependentTextElement)

                        ' An empty rect means that no text is drawn.

                        ' See if the text is cut-off
                        If textElementRect.IsEmpty Then
                            isTipTextCutOff = False
                        Else
                            ' Inflate(-1, -2) shrinks width by 2 and height by 4, and the +1
                            ' gives a net width loss of 1. For example, 60x17 at X 12 becomes
                            ' 59x13 at X 13. Width counts as cut off at equal to the clip
                            ' width, but height only when it is greater.
                            textElementRect.Inflate(-1, -2)
                            textElementRect.Width += 1

                            ' The text counts as cut off if it sticks out past either
                            ' horizontal edge of the visible text area, or is at least as wide
                            ' or taller than it.
                            If textElementRect.Left < iRect.Left OrElse textElementRect.Right > iRect.Right OrElse textElementRect.Width >= clipWidth OrElse textElementRect.Height > clipHeight Then
                                isTipTextCutOff = True
                            Else
                                isTipTextCutOff = False
                            End If
                        End If

                    End If
                End If
            End If
        End If

        ' The clipping result is computed again per hover, because the text or cell size may
        ' have changed since the last one.
        If isTipTextCutOff Then

            Dim tooltipManager As ToolTip = grid.TooltipTool

            If Not tooltipManager Is Nothing Then
                Dim embeddableElem As EmbeddableUIElementBase = Me.GetDescendant(GetType(EmbeddableUIElementBase))

                If embeddableElem IsNot Nothing Then
                    Dim rect As Rectangle = Me.Rect

                    ' Pass in an empty rect as the exclusion rect. Otherwise the rectangle
                    ' gets deflated too much.
                    '
                    tooltipManager.Show(grid.RectangleToScreen(rect), True, True, True, Rectangle.Empty, False, False, embeddableElem.Editor, embeddableElem.Owner, embeddableElem.OwnerContext)

                    showingToolTip = True

                Else
                    ' If the text is clipped then let the tooltip manager do its thing.
                    Dim dependentTextElement As DependentTextUIElement = _
                        DirectCast(Me.GetDescendant(GetType(DependentTextUIElement)), DependentTextUIElement)

                    If dependentTextElement IsNot Nothing Then

                        Dim cellAppearance As New AppearanceData
                        Dim rect As Rectangle = Rectangle.Empty

                        Me.Row.GetCellRect(Me.Column, rect, cellAppearance)

                        Dim tipFont As Font = Me.Column.Layout.Grid.Font
                        Dim fontNew As Font = cellAppearance.CreateFont(tipFont)

                        If fontNew IsNot Nothing Then
                            tipFont = fontNew
                        End If

                        Dim textRect As Rectangle = Me.GetTextSize(dependentTextElement)

                        Dim clipRect As Rectangle = Me.ClipRect

                        ' we want to position the tooltip over the text.
                        '
                        textRect.X = clipRect.X
                        textRect.Y = clipRect.Y - 1

                        ' Make sure the height is at least that of our cell.
                        '
                        If textRect.Height < clipRect.Height Then
                            textRect.Height = clipRect.Height
                        End If

                        ' convert the location of the tooltip to the screen 
                        rect = Me.Column.Layout.Grid.RectangleToScreen(textRect)

                        Dim text As String = Me.Column.GetCellText(Me.Row)

                        tooltipManager.SetMargin(1, 1, 1, 1)
                        tooltipManager.ToolTipText = text
                        tooltipManager.Font = tipFont

                        tooltipManager.Show(rect, 0, False, False, True, Rectangle.Empty, False, False)

                        showingToolTip = True

                        If fontNew IsNot Nothing Then
                            fontNew.Dispose()
                        End If
                    End If
                End If
            End If

            ' This is set only when text was found cut off, even if no tooltip manager exists.
            ' An unclipped hover checks again next time.
            Me.hasAlreadyShownTheToolTipSinceMouseHover = True
        End If
    End Sub

    Protected Overrides Sub OnMouseEnter()

        ' Set private variable - on mouse enter, determine whether element should be redrawn
        isMouseOverCell = True

        ' Force the child elements to be reevaluated.
        ' 
        DirtyChildElements()

        ' Reset the value that indicates the tooltip has been shown since the
        ' last time the mouse moved into the element.
        '
        hasAlreadyShownTheToolTipSinceMouseHover = False
    End Sub

    Protected Overrides Sub OnMouseLeave()

        ' Set private variable - on mouse exit, determine whether element should be redrawn
        '
        isMouseOverCell = False
        ' For hosts other than UltraGrid, this returns before DirtyChildElements.
        Dim grid As UltraGrid = TryCast(Me.Column.Layout.Grid, UltraGrid)

        If grid Is Nothing Then
            Return
        End If

        If showingToolTip AndAlso grid.HasTooltipTool Then
            showingToolTip = False
            Dim manager As ToolTip = grid.TooltipTool

            If Not manager Is Nothing Then
                manager.Hide()
            End If
        End If

        DirtyChildElements()

    End Sub

#End Region ' Methods & Functions

#Region "Overrides"

    ' Implementing the SelectableItem property on the Cell UIElement.
    '
    Public Overrides ReadOnly Property SelectableItem() As Infragistics.Shared.ISelectableItem
        Get
            ' When the band's CellClickAction is RowSelect, the row is
            ' selected instead of the cell.
            '
            If Me.Column.Band.CellClickActionResolved = CellClickAction.RowSelect Then
                ' With RowSelect, the whole row is the selectable item.
                Return Me.Row
            Else
                Return Me.Cell
            End If
        End Get
    End Property

#End Region ' Overrides

End Class

#End Region 'UltraGridCellUIElement Class
