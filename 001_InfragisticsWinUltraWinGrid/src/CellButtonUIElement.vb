' Defines the two button elements a grid cell element can host: a cell button and an edit button.
' Both read their look from the column's cell button appearance and pass clicks on to the owning
' cell's OnButtonClick. Layout happens in PositionChildElements. It sets the old child collection
' aside, reuses matching image or text elements from it, adds the children it needs and then
' clears whatever was not reused. The cell button shows an image cell value when one fits;
' otherwise it shows an appearance image plus row-provided text.
#Region "Imports"
Option Strict On
Option Explicit On

Imports System.Drawing
Imports System.Windows.Forms
#End Region

Public Class CellButtonUIElement
	Inherits ButtonUIElementBase

	' Constructor that takes in a CellUIElement as a parent.
	'
	Friend Sub New(ByVal parent As CellUIElement)
		MyBase.New(parent)
	End Sub


	<System.ComponentModel.Browsable(False) _
		, System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)> _
	Public ReadOnly Property Column() As UltraGridColumn
		Get
			Return CType(Me.GetContext(GetType(UltraGridColumn), True), UltraGridColumn)
		End Get
	End Property

	' Overrode InitAppearance so that the cell button resolves its appearance
	' through the column's cell button appearance.
	'
	Protected Overrides Sub InitAppearance(ByRef appearance As AppearanceData, ByRef requestedProps As AppearancePropFlags)
		' The column's cell button appearance is resolved before the base class's, so column
		' settings get the first chance to fill each requested property.
		Me.Column.ResolveCellButtonAppearance(appearance, requestedProps)

		MyBase.InitAppearance(appearance, requestedProps)
	End Sub

	Protected Overrides Sub PositionChildElements()
		' The old children are kept in existingElements and the field is reset, so each later
		' ChildElements.Add goes into a fresh collection.
		Me.childElementsCollectionDirty = False

		Dim existingElements As UIElementsCollection = Me.ChildElements
		Me.childElementsCollection = Nothing

		Dim cellElement As CellUIElement = CType(Me.Parent, CellUIElement)
		Dim row As UltraGridRow = cellElement.Row
		Dim cellColumn As UltraGridColumn = cellElement.Column

		' When the cell value is itself an Image, the button shows that picture in place of text,
		' placed by the column's text alignment.
		Dim val As Object = row.GetCellValue(cellColumn)

		If TypeOf val Is Image Then
			Dim imageElement As ImageUIElement = Nothing

			imageElement = CType(UIElement.ExtractExistingElement(existingElements, GetType(ImageUIElement), True), ImageUIElement)
			If imageElement Is Nothing Then imageElement = New ImageUIElement(Me, DirectCast(val, Image))

			Dim cellRect As Rectangle = Me.RectInsideBorders

			' get the appearance for the column
			Dim appData As New AppearanceData()
			Dim flags As AppearancePropFlags = AppearancePropFlags.AllRender
			column_ResolveAppearance(cellColumn, appData, flags)

			' Account for the row height and the extra space from the cell or the column appearance.
			cellColumn.Layout.ResolvedCachedCellAppearance(row, cellColumn, appData, flags)

			' Position based on the alignment specified by the column
			CellUIElement.PositionImageElement(DirectCast(val, Image), imageElement, cellRect, appData.TextHAlign, appData.TextVAlign)

			' Gets set to a 0 size Rect if there is not enough space for the picture.
			If imageElement.Rect.Width > 0 AndAlso imageElement.Rect.Height > 0 Then
				Me.ChildElements.Add(imageElement)
				existingElements.Clear()
				Return
			End If
		End If

		' Resolve the appearance of the button itself.
		Dim cellAppData As New AppearanceData()
		Dim cellFlags As AppearancePropFlags = AppearancePropFlags.AllRender
		Me.InitAppearance(cellAppData, cellFlags)

		Dim elementRect As Rectangle = Me.Rect
		Dim textRect As Rectangle = elementRect
		' textRect starts as the whole element and is shrunk for cell borders;
		' AdjustForCellPicture below then carves imageRect out of it and reports whether the
		' picture had to be scaled.
		cellElement.Column.Header.AdjustForCellBorders(textRect)

		Dim imageRect As Rectangle
		Dim cellImage As Image = cellAppData.GetImage(CType(Me.Control, UltraGridBase).ImageList)
		Dim scaled As Boolean
		Dim cellImageElement As ImageUIElement

		If Not cellImage Is Nothing Then
			imageRect = textRect
			scaled = cellElement.Column.Header.AdjustForCellPicture(textRect, imageRect, cellAppData)

			cellImageElement = CType(UIElement.ExtractExistingElement(existingElements, GetType(ImageUIElement), True), ImageUIElement)
			If cellImageElement Is Nothing Then
				cellImageElement = New ImageUIElement(Me, cellImage)
			Else
				cellImageElement.Image = cellImage
			End If
			cellImageElement.Rect = imageRect
			cellImageElement.Scaled = scaled

			Me.ChildElements.Add(cellImageElement)
		End If

		' Padding is applied after the picture is carved out, so it only narrows the text area.
		cellElement.Column.Header.AdjustForCellPadding(textRect)

		' The text is provided by the row.
		Dim textElement As DependentTextUIElement = CType(UIElement.ExtractExistingElement(existingElements, GetType(DependentTextUIElement), True), DependentTextUIElement)
		If textElement Is Nothing Then
			' The text element reads its text from the row, so a reused element is re-pointed at
			' the current row through InitProvider.
			textElement = New DependentTextUIElement(Me, cellElement.Row)
		Else
			textElement.InitProvider(cellElement.Row)
		End If
		textElement.Rect = textRect

		Me.ChildElements.Add(textElement)

		' Children that were not reused are dropped here rather than kept with stale state.
		existingElements.Clear()
	End Sub

	''' <summary>
	''' Thin wrapper around ResolveCellButtonAppearance, used by the image-value path above.
	''' </summary>
	Private Shared Sub column_ResolveAppearance(ByVal cellColumn As UltraGridColumn, ByRef appData As AppearanceData, ByRef flags As AppearancePropFlags)
		cellColumn.ResolveCellButtonAppearance(appData, flags)
	End Sub

	Protected Overrides Sub DrawImageBackground(ByRef drawParams As UIElementDrawParams)
		' Do nothing because we don't want the button element to draw the cell 
		' picture over here.
	End Sub

	Protected Overrides ReadOnly Property DrawsFocusRect() As Boolean
		Get
			Dim cellUI As CellUIElement = TryCast(Me.GetAncestor(GetType(CellUIElement)), CellUIElement)
			' Only the active cell's button can draw focus, and only in the pane whose row and
			' column scroll regions are both the grid's active ones. With a split grid showing the
			' same cell twice, the copy in the inactive region gets False.
			If Not (Nothing Is cellUI) AndAlso cellUI.HasCell AndAlso (Not cellUI.Cell Is Nothing) AndAlso cellUI.Cell.IsActiveCell Then
				Dim cell As UltraGridCell = cellUI.Cell

				Dim activeRowScrollRegion As Infragistics.Win.UltraWinGrid.RowScrollRegion = TryCast(Me.GetContext(GetType(Infragistics.Win.UltraWinGrid.RowScrollRegion)), RowScrollRegion)
				Dim activeColScrollRegion As Infragistics.Win.UltraWinGrid.ColScrollRegion = TryCast(Me.GetContext(GetType(Infragistics.Win.UltraWinGrid.ColScrollRegion)), ColScrollRegion)

				If (activeRowScrollRegion Is cell.Layout.Grid.ActiveRowScrollRegion) AndAlso (activeColScrollRegion Is cell.Layout.Grid.ActiveColScrollRegion) Then
					Return True
				End If
			End If

			Return False
		End Get
	End Property

	' Read-only IsPressed property so that adornments reflect the same state
	' as their associated button.
	'
	Public ReadOnly Property IsPressed() As Boolean
		Get
			' Requires the button state to equal ActiveAndPressed exactly.
			Return Me.ButtonState = UIElementButtonState.ActiveAndPressed
		End Get
	End Property

	Protected Overrides Sub OnClick()
		Dim cellElement As CellUIElement = TryCast(MyBase.Parent, CellUIElement)
		' Both the parent cell element and this button must be enabled before the cell's button
		' click is raised.
		If (Not cellElement Is Nothing) AndAlso MyBase.Parent.Enabled AndAlso Me.Enabled Then
			cellElement.Cell.OnButtonClick()
		End If
	End Sub
End Class

Public Class EditButtonUIElement
	Inherits ButtonUIElementBase

	Public Sub New(ByVal parent As CellUIElement)
		MyBase.New(parent)
	End Sub


	Public ReadOnly Property Column() As UltraGridColumn
		Get
			Return CType(Me.GetContext(GetType(UltraGridColumn), True), UltraGridColumn)
		End Get
	End Property


	' Added so that the edit button uses the column's button appearance.
	'
	Protected Overrides Sub InitAppearance(ByRef appearance As AppearanceData, ByRef requestedProps As AppearancePropFlags)
		Me.Column.ResolveCellButtonAppearance(appearance, requestedProps)

		MyBase.InitAppearance(appearance, requestedProps)
	End Sub

	Protected Overrides Sub PositionChildElements()
		Me.childElementsCollectionDirty = False

		Dim existingElements As UIElementsCollection = Me.ChildElements
		' The image element is pulled from the old children before the collection is reset, so it
		' can be reused below.
		Dim imageElement As ImageUIElement = CType(UIElement.ExtractExistingElement(existingElements, GetType(ImageUIElement), True), ImageUIElement)
		Me.childElementsCollection = Nothing

		'get the proper image
		Dim img As Image
		Dim appData As New AppearanceData

		Dim flags As AppearancePropFlags = AppearancePropFlags.AllRender
		Me.InitAppearance(appData, flags)

		img = appData.GetImage(CType(Me.Control, UltraGridBase).ImageList)

		If (Not img Is Nothing) Then
			Dim buttonRect As Rectangle = Me.RectInsideBorders

			' now calculate the rect
			Dim imageRect As Rectangle = buttonRect
			Dim imageSize As Size = img.Size
			Dim scaled As Boolean = False
			' Oversized images are shrunk proportionally. For example, a 20x16 button rect and a
			' 32x32 image give ratios 0.625 and 0.5, so the smaller value 0.5 yields a 16x16 rect
			' marked as scaled.
			If (imageSize.Width > imageRect.Width) OrElse (imageSize.Height > imageRect.Height) Then
				Dim widthRatio As Double = CType(buttonRect.Width, Double) / CType(imageSize.Width, Double)
				Dim heightRatio As Double = CType(buttonRect.Height, Double) / CType(imageSize.Height, Double)
				Dim ratio As Double = Math.Min(widthRatio, heightRatio)

				If ratio < 1 Then
					Dim maxWidth As Integer = CInt(Fix(ratio * imageSize.Width))
					Dim maxHeight As Integer = CInt(Fix(ratio * imageSize.Height))

					' Math.Max keeps each side at least one pixel even when the button is very
					' small.
					imageRect.Width = Math.Max(1, maxWidth)
					imageRect.Height = Math.Max(1, maxHeight)

					scaled = True
				End If
			End If

			' adjust for h and v alignment.
			'
			Dim imageHAlign As HAlign = CType(IIf(appData.ImageHAlign <> HAlign.Default, appData.ImageHAlign, HAlign.Center), HAlign)
			Dim imageVAlign As VAlign = CType(IIf(appData.ImageVAlign <> VAlign.Default, appData.ImageVAlign, VAlign.Middle), VAlign)
			DrawUtility.AdjustHAlign(imageHAlign, imageRect, buttonRect)
			DrawUtility.AdjustVAlign(imageVAlign, imageRect, buttonRect)

			If imageElement Is Nothing Then
				imageElement = New ImageUIElement(Me, img)
			Else
				imageElement.Image = img
			End If
			imageElement.Rect = imageRect
			imageElement.Scaled = scaled


			Me.ChildElements.Add(imageElement)
		End If

		' Leftover old children are discarded once the image element has been re-added.
		existingElements.Clear()
	End Sub

	' The click is handled in OnClick rather than in the mouse overrides so that
	' it also works with the keyboard.
	'
	Protected Overrides Sub OnClick()
		Dim cellElement As CellUIElement = TryCast(MyBase.Parent, CellUIElement)
		' Unlike the cell button, only this element's own Enabled state is checked.
		If (Not cellElement Is Nothing) AndAlso Me.Enabled Then
			cellElement.Cell.OnButtonClick()
		End If
	End Sub

	Protected Overrides Sub DrawFocus(ByRef drawParams As UIElementDrawParams)
		' Don't draw the focus around the edit button elements.
	End Sub

	Public ReadOnly Property IsPressed() As Boolean
		Get 
			' Tests the ActiveAndPressed bits as a mask, so any extra state bits do not stop it
			' from reporting pressed.
			Return (MyBase.ButtonState And UIElementButtonState.ActiveAndPressed) = UIElementButtonState.ActiveAndPressed
		End Get
	End Property

End Class
