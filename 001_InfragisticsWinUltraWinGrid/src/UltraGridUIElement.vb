' The grid's top-level UI element keeps the grid layout and makes it the primary context for
' appearance resolution. It divides the rectangle inside its borders among cached child elements.
' PositionChildElements clears and rebuilds the child list on each pass, reusing any cached
' element that exists and isn't disposed. While printing, it stacks page header, data area and
' page footer. Otherwise, for an UltraGrid, it stacks caption, group-by box, data area and add-new
' box. Mouse down, key actions, key mappings and current state go through the grid, and in print
' layouts a print-origin background image is drawn once across the whole area.
Imports Infragistics.Win

Public Class UltraGridUIElement
	Inherits ControlUIElementBase

	#Region "Private Variables"
	
	''' <summary>
	''' The Grid property reads the grid through this layout, so nearly every member depends on it
	''' being set.
	''' </summary>
	Private gridLayout As UltraGridLayout

	''' <summary>
	''' Child element caches are created lazily in PositionChildElements and reused across passes.
	''' An element is replaced only when it is missing or disposed.
	''' </summary>
	Private captionArea As CaptionAreaUIElement = Nothing
	Private dataArea As DataAreaUIElement = Nothing
	Private addNewBoxArea As AddNewBoxUIElement = Nothing
	Private groupByBoxArea As GroupByBoxUIElement = Nothing
       Private pageFooterArea As PageFooterUIElement = Nothing
       Private pageHeaderArea As PageHeaderUIElement = Nothing

	#End Region ' Private Variables

	#Region "Constructor"

	''' <summary>
	''' The element is built over the grid's display control (ControlForGridDisplay) with the grid
	''' as owner, and hookEvents is passed straight to the base.
	''' </summary>
	Friend Sub New(ByVal grid As UltraGridBase, ByVal layout As UltraGridLayout, ByVal hookEvents As Boolean)

           MyBase.New(grid.ControlForGridDisplay, grid, hookEvents)

		Me.gridLayout = layout
				
		' Make the layout the primary context so layout specific styles resolve.
		' 
		Me.PrimaryContext = layout

	End Sub

	#End Region ' Constructor

	#Region "DataAreaElement"

	''' <summary>
	''' This is Nothing until PositionChildElements has run at least once.
	''' </summary>
	Friend ReadOnly Property DataAreaElement() As DataAreaUIElement
		Get
			Return Me.dataArea
		End Get
	End Property

	#End Region ' DataAreaElement

	#Region "Layout"

	Public ReadOnly Property Layout() As UltraGridLayout
		Get
			Return Me.gridLayout
		End Get
	End Property

	#End Region ' Layout

	#Region "Misc"

	Public Overrides ReadOnly Property IsPrint() As Boolean
		Get
               Return Me.Layout.IsPrintLayout
		End Get
	End Property


	#End Region ' Misc

	#Region "Methods"

	#Region "InitAppearance"

	''' <summary>
	''' The layout resolves first, in a context scoped to UltraGridLayout, and only the properties
	''' it left unresolved go to the base. Values resolved by the layout therefore win over the
	''' base's.
	''' </summary>
	Protected Overrides Sub InitAppearance( ByRef appearance As AppearanceData, ByRef requestedProps As AppearancePropFlags )
           Dim context As New ResolveAppearanceContext(GetType(UltraGridLayout), requestedProps)
           Me.Layout.ResolveAppearance(appearance, context)
           MyBase.InitAppearance( appearance, context.UnresolvedProps )
       End Sub

	#End Region ' InitAppearance

	#Region "BorderStyle"

	Public Overrides ReadOnly Property BorderStyle() As UIElementBorderStyle
		Get
			Return Me.Layout.BorderStyleResolved
		End Get
	End Property

	#End Region ' BorderStyle

	#Region "BorderSides"

	Public Overrides ReadOnly Property BorderSides() As Border3DSide
		Get
			Return Border3DSide.All
		End Get
	End Property

	#End Region ' BorderSides

	#Region "Rect"

	Public Overrides Property Rect() As Rectangle
		Get
			' The getter reads the backing field directly, while the setter goes through the base
			' and then re-verifies the child elements against the control element after each
			' assignment.
			Return Me.rectValue
		End Get
		Set(ByVal value As Rectangle)
			MyBase.Rect = value
			Me.VerifyChildElements(MyBase.ControlElement, False)
		End Set
	End Property

	#End Region ' Rect

	#Region "PositionChildElements"

	''' <summary>
	''' Child order and sizes come only from the current state: the list is emptied first, and the
	''' data area is always added last with whatever rectangle remains.
	''' </summary>
	Protected Overrides Sub PositionChildElements()

		Me.ChildElements.Clear()

		' The data area is the one child created on every path, so it is recreated here if it is
		' missing or disposed.
		If Me.dataArea Is Nothing OrElse Me.dataArea.Disposed Then
			Me.dataArea = New DataAreaUIElement(Me)
		End If
           ' Use RectInsideBorders so subclasses can re-implement.
           ' 
		Dim remainingRect As Rectangle = Me.RectInsideBorders

           Dim captionRect, addNewRect, groupByBoxRect As Rectangle

		' When Grid is not an UltraGrid this is Nothing, neither branch below runs, and the data
		' area fills the whole inner rectangle.
		Dim gridControl As UltraGrid = TryCast(Me.Grid, UltraGrid)

		If Not gridControl Is Nothing AndAlso gridControl.IsPrinting Then
               ' The page info is looked up by the Y coordinate of the page currently being
               ' printed.
               Dim context As LogicalPageInfo = gridControl.PrintManager.GetLogicalPageInfo(gridControl.PrintManager.CurrentPrintingPage.Y)
               Dim pageFooterRect As Rectangle = remainingRect
               Dim pageHeaderRect As Rectangle = remainingRect

               If context Is Nothing Then
                   ' With no page info, each band is only twice the border thickness. For example,
                   ' a thickness of 1 gives a 2-pixel header and a 2-pixel footer, and both are
                   ' still added.
                   pageFooterRect.Height = 0
                   pageHeaderRect.Height = 0

                   ' we always draw regular borders
                   ' so need to take into account the border thickness
                   pageHeaderRect.Height += 2 * gridControl.PrintLayout.GetBorderThickness(Me.BorderStyle)
                   pageFooterRect.Height += 2 * gridControl.PrintLayout.GetBorderThickness(Me.BorderStyle)

               Else
                   ' Each band is its configured height plus two border thicknesses. For example,
                   ' a footer height of 20 with a thickness of 1 gives 22.
                   pageFooterRect.Height = context.LogicalPageLayoutInfo.PageFooterHeight
                   pageHeaderRect.Height = context.LogicalPageLayoutInfo.PageHeaderHeight

                   pageHeaderRect.Height += 2 * gridControl.PrintLayout.GetBorderThickness(context.LogicalPageLayoutInfo.PageHeaderBorderStyle)
                   pageFooterRect.Height += 2 * gridControl.PrintLayout.GetBorderThickness(context.LogicalPageLayoutInfo.PageFooterBorderStyle)
               End If
               ' A total of exactly -1 becomes zero. Any other non-positive height is skipped by
               ' the greater-than-zero checks below.
               If pageFooterRect.Height = -1 Then
                   pageFooterRect.Height = 0
               End If
               If pageHeaderRect.Height = -1 Then
                   pageHeaderRect.Height = 0
               End If

               If pageHeaderRect.Height > 0 Then
                   If Me.pageHeaderArea Is Nothing OrElse Me.pageHeaderArea.Disposed Then
                       Me.pageHeaderArea = New PageHeaderUIElement(Me)
                   End If

                   ' The header takes the top of the area. For example, remaining Y=0, H=500 with
                   ' a 30-pixel header becomes Y=30, H=470.
                   remainingRect.Height -= pageHeaderRect.Height
                   remainingRect.Offset(0, pageHeaderRect.Height)

                   Me.ChildElements.Add(Me.pageHeaderArea)
                   Me.pageHeaderArea.Rect = pageHeaderRect
               End If

               If pageFooterRect.Height > 0 Then
                   If Me.pageFooterArea Is Nothing OrElse Me.pageFooterArea.Disposed Then
                       Me.pageFooterArea = New PageFooterUIElement(Me)
                   End If

                   remainingRect.Height -= pageFooterRect.Height
                   ' The footer copy still has the original top, so it is offset by header height
                   ' plus the shrunken remaining height. Continuing the example with a 22-pixel
                   ' footer: remaining H=448, and the footer starts at 30+448=478 and ends at 500.
                   pageFooterRect.Offset(0, pageHeaderRect.Height + remainingRect.Height)

                   Me.ChildElements.Add(Me.pageFooterArea)
                   Me.pageFooterArea.Rect = pageFooterRect
               End If

		Else

		If Not ( gridControl Is Nothing ) Then

               ' Both rectangles start as copies of the full inner rectangle. The caption takes
               ' its height from the layout's cached value.
               captionRect = remainingRect
               addNewRect = remainingRect

               captionRect.Height = Me.gridLayout.CachedCaptionHeight

			' The caption element is created even when there is no caption. It is only added to
			' the children when HasCaption is true.
			If Me.captionArea Is Nothing OrElse Me.captionArea.Disposed Then
				Me.captionArea = New CaptionAreaUIElement(Me)
			End If

               ' The add-new and group-by elements are created only while they are visible. The
               ' later visibility checks use the same flags, so a hidden box is never positioned
               ' or added.
               If ((Me.addNewBoxArea Is Nothing) OrElse _
                   (Me.addNewBoxArea.Disposed)) Then

                   ' Only create if the add new box is visible
                   If Not Me.Layout.AddNewBox.Hidden Then
                       Me.addNewBoxArea = New AddNewBoxUIElement(Me)
                       'set the strongly typed reference
                       Me.addNewBoxArea.InitializeAddNewBox(Me.Layout.AddNewBox)
                   End If
               End If

               If ((Me.groupByBoxArea Is Nothing) OrElse _
               (Me.groupByBoxArea.Disposed)) Then
                   ' Only create if the group by box is visible
                   If Not Me.Layout.GroupByBox.HiddenResolved Then
                       Me.groupByBoxArea = New GroupByBoxUIElement(Me)
                       'set the strongly typed reference
                       Me.groupByBoxArea.InitializeGroupByBox(Me.Layout.GroupByBox)
                   End If
               End If

			If gridControl.HasCaption Then
				' A shown caption takes the top of the remaining area, before the group-by box is
				' placed.
				remainingRect.Height -= captionRect.Height
                   remainingRect.Offset(0, captionRect.Height)
			End If

			If Not Me.Layout.GroupByBox.HiddenResolved Then

				groupByBoxRect = remainingRect
				' The group-by box never takes more than half the remaining height, using integer
				' division. For example, 300 remaining with IdealHeight 40 gives 40, while 60
				' remaining gives 30.
				groupByBoxRect.Height = Math.Min( remainingRect.Height \ 2, Me.Layout.GroupByBox.IdealHeight )

				Me.groupByBoxArea.Rect = groupByBoxRect

				' adjust the remaining rect
                   remainingRect.Y += groupByBoxRect.Height
                   remainingRect.Height -= groupByBoxRect.Height

				Me.ChildElements.Add(Me.groupByBoxArea)

			End If

			' Set the height of the add new box area to the add new box area height.
			'
			If Not Me.Layout.AddNewBox.Hidden Then
				' The add-new box takes the bottom of the area. For example, remaining H=400 with
				' AddNewBoxMaxHeight 50 leaves 350 for the data area, and the box is offset 350
				' down so it fills the last 50 pixels.
				addNewRect = remainingRect
				addNewRect.Height = Me.gridLayout.AddNewBoxMaxHeight
				remainingRect.Height -= addNewRect.Height
				addNewRect.Offset(0, remainingRect.Height)
			End If
               
			If gridControl.HasCaption Then
				' When adjacent borders can merge and themes are off or this is a print layout,
				' the caption extends one pixel past the top, left and right edges of the inner
				' rectangle.
				If Me.Layout.CanMergeAdjacentBorders( Me.Grid.DisplayLayout.BorderStyleHeaderDefault ) Then
					if (not Me.Layout.Grid.SupportThemes) OrElse Me.Layout.IsPrintLayout Then
						captionRect.Y -= 1
						captionRect.Height += 1
						captionRect.X -= 1
						captionRect.Width = captionRect.Width + 2
					End If
				End If

				Me.ChildElements.Add(Me.captionArea)
                ' Adjust the rects
				captionArea.Rect = captionRect

			End If

			' Add the add new box only if its visible otherwise no need.
			'
			If Not Me.Layout.AddNewBox.Hidden Then
				Me.ChildElements.Add(Me.addNewBoxArea)
				addNewBoxArea.Rect = addNewRect
			End If

		End If

		End If

		' Whatever the branch, the data area gets the rectangle left over after headers, footers,
		' caption and boxes have been carved out.
		Me.ChildElements.Add(Me.dataArea)

		dataArea.Rect = remainingRect

	End Sub

	#End Region ' PositionChildElements

	#Region "Grid"

	Public ReadOnly Property Grid() As UltraGridBase
		Get
			Return Me.Layout.Grid
		End Get
	End Property


	#End Region ' Grid

	#Region "OnPreMouseDown"

	' Activates the scroll regions under the mouse and focuses the grid
	' unless it's the right mouse button that's pressed.
	'
	Protected Overrides Function OnPreMouseDown( ByRef msgInfo As MouseMessageInfo ) As Boolean
		' Only an UltraGrid gets scroll-region activation and focus handling here. For any other
		' grid the event is not cancelled.
		If Not TypeOf Me.Grid Is UltraGrid Then
			Return False
		End If

		Dim gridControl As Control = Me.Grid

		' The hit-tested element, or one of its ancestors, must be a row/column region
		' intersection. Its context then supplies the row and column scroll regions to make
		' active.
		Dim element As UIElement = Me.ElementFromPoint( New System.Drawing.Point( msgInfo.X, msgInfo.Y ) )

		If element IsNot Nothing Then
			If TypeOf element Is RowColRegionIntersectionUIElement OrElse Not element.GetAncestor( GetType( RowColRegionIntersectionUIElement ) ) Is Nothing Then
				Dim rsr As RowScrollRegion = CType( element.GetContext( GetType( RowScrollRegion ) ), RowScrollRegion )
				Dim csr As ColScrollRegion = CType( element.GetContext( GetType( ColScrollRegion ) ), ColScrollRegion )

				If rsr IsNot Nothing Then
					Me.Grid.ActiveRowScrollRegion = rsr
				End If

				If csr IsNot Nothing Then
					Me.Grid.ActiveColScrollRegion = csr
				End If
			End If

			' Don't focus the grid when it's the right mouse button that's
			' pressed so when a context menu pops up it doesn't set focus
			' to the first item.
			'
			If msgInfo.Buttons <> MouseButtons.Right Then

                   ' Focus is attempted only when the grid is enabled, doesn't already contain
                   ' focus and isn't in design mode.
                   If gridControl.Enabled AndAlso Not gridControl.ContainsFocus Then

                       If Not Me.Grid.DesignMode Then
                           ' Any exception from the permission assert or Focus is swallowed.
                           ' Success is judged only by the ContainsFocus check that follows.
                           Try

                               ' If the grid shares the public key, assert the UI permission
                               ' so that focusing the grid doesn't fail on a security demand.
                               ' 
                               If DisposableObject.HasSamePublicKey(Me.Grid.GetType()) Then
                                   Dim uiPermission As New System.Security.Permissions.UIPermission(System.Security.Permissions.UIPermissionWindow.AllWindows)
                                   uiPermission.Assert()
                               End If

                               gridControl.Focus()

                           Catch
                           End Try

                       End If

                       ' If the grid didn't get focus, cancel this mouse event.
                       '
                       If Not gridControl.ContainsFocus AndAlso Not Me.Grid.DesignMode Then
                           Return True
                       End If
                   End If

			End If
		End If

		' Returning False lets normal mouse-down processing continue.
		Return False
	End Function

	#End Region ' OnPreMouseDown

       #Region "Draw"

       Public Overrides Sub Draw(ByVal graphics As System.Drawing.Graphics, ByVal invalidRectangle As System.Drawing.Rectangle, ByVal doubleBuffer As Boolean, ByVal alphaBlendMode As AlphaBlendMode)
           ' Force the scroll regions to resize if the overall size has changed
           ' due to changes in scroll bar visibility etc.
           Me.Layout.ColScrollRegions.CheckIfSizeChanged()
           Me.Layout.RowScrollRegions.CheckIfSizeChanged()

           MyBase.Draw(graphics, invalidRectangle, doubleBuffer, alphaBlendMode)
       End Sub

       #End Region ' Draw

	#Region "KeyActionMappings"

	''' <summary>
	''' Key mappings, current state and key actions all come straight from the grid, so keyboard
	''' behaviour is defined there.
	''' </summary>
	Protected Overrides ReadOnly Property KeyActionMappings() As KeyActionMappingsBase
		Get
			Return Grid.GetKeyActionMappings( )
		End Get
	End Property

	#End Region ' KeyActionMappings

	#Region "CurrentState"

	Protected Overrides ReadOnly Property CurrentState() As Long
		Get
			Return Grid.GetCurrentState( )
		End Get
	End Property

	#End Region ' CurrentState

       #Region "PerformKeyAction"

	Protected Overrides Function PerformKeyAction( ByVal actionCode As [Enum], ByVal shiftKeyDown As Boolean, ByVal ctlKeyDown As Boolean ) As Boolean
		Return Me.Grid.PerformKeyAction( actionCode, shiftKeyDown, ctlKeyDown )
	End Function

	#End Region ' PerformKeyAction

	#Region "DrawImageBackground"

	' In a print layout the image background is drawn once here for the
	' whole area instead of once for each child area.
	' 
	Protected Overrides Sub DrawImageBackground( ByRef drawParams As UIElementDrawParams )
           ' Outside a print layout, or with no layout, drawing falls back entirely to the base.
           If Me.Layout Is Nothing OrElse Me.Layout.IsPrintLayout = False Then
               MyBase.DrawImageBackground(drawParams)
               Return
           End If

		' go with the base implementation if the origin is anything other
		' than the print layout origins.
		'
		Select Case drawParams.AppearanceData.ImageBackgroundOrigin
			Case ImageBackgroundOrigin.PrintLayout, ImageBackgroundOrigin.PrintLayoutPage, ImageBackgroundOrigin.PrintLayoutRow
			Case Else
				MyBase.DrawImageBackground(drawParams)
				Return
		End Select

		' if no image then bail
           If drawParams.AppearanceData.ImageBackground Is Nothing Then
               Exit Sub
           End If

		' determine the area to be drawn
           Dim mainRect As Rectangle = Me.RectInsideBorders

		' Nothing is drawn when the area inside the borders doesn't touch the invalid rectangle.
		If Not mainRect.IntersectsWith( drawParams.InvalidRect ) Then
               Exit Sub
           End If

           Dim clipRect As Rectangle = mainRect
           ' Only print origins reach this point, so relativeRect always ends up equal to
           ' mainRect.
           Dim relativeRect As New Rectangle(0, 0, 0, 0)

		' setup our relative rect
		Select Case drawParams.AppearanceData.ImageBackgroundOrigin
			Case ImageBackgroundOrigin.PrintLayout, ImageBackgroundOrigin.PrintLayoutPage, ImageBackgroundOrigin.PrintLayoutRow
				relativeRect = mainRect
		End Select

           ' The getter returns a copy of the current clip. The clip is narrowed to the inner area
           ' for drawing, and the saved copy is put back and disposed at the end.
           Dim oldRegion As Region = drawParams.Graphics.Clip

		Dim reg As New Region( clipRect )

           drawParams.Graphics.IntersectClip(reg)

           ' The region can be disposed right away because IntersectClip has already applied it to
           ' the graphics clip.
           reg.Dispose()

		Select Case drawParams.AppearanceData.ImageBackgroundStyle
			Case ImageBackgroundStyle.Tiled
				' Tiles are laid out from the top-left of the area in steps of the image size. For
				' example, a 32x32 image over a 100-pixel-wide area is drawn at x=0, 32, 64 and
				' 96, and the clip trims the last tile.
				Dim bounds As New Rectangle(0, 0, drawParams.AppearanceData.ImageBackground.Width, drawParams.AppearanceData.ImageBackground.Height)

                   Dim y As Integer = relativeRect.Top
                   While y < relativeRect.Bottom
                       If y > clipRect.Bottom Then
                           Exit While
                       End If
                       If (y + bounds.Height >= clipRect.Top) Then
                           Dim x As Integer = relativeRect.Left
                           While x < relativeRect.Right
                               If x > clipRect.Right Then
                                   Exit While
                               End If
                               If (x + bounds.Width >= clipRect.Left) Then
                                   drawParams.Graphics.DrawImage(drawParams.AppearanceData.ImageBackground, x, y, bounds.Width, bounds.Height)
                               End If
                               x += bounds.Width
                           End While
                       End If
                       y += bounds.Height
                   End While

			Case ImageBackgroundStyle.Centered

				Dim bounds As Rectangle = New Rectangle(0, 0, drawParams.AppearanceData.ImageBackground.Width, drawParams.AppearanceData.ImageBackground.Height)

				' The image keeps its own size and is aligned to the horizontal center and
				' vertical middle of the area. It is drawn only if it touches the invalid
				' rectangle.
				DrawUtility.AdjustHAlign(HAlign.Center, bounds, relativeRect)
				DrawUtility.AdjustVAlign(VAlign.Middle, bounds, relativeRect)

                   If bounds.IntersectsWith(drawParams.InvalidRect) Then
                       drawParams.Graphics.DrawImage(drawParams.AppearanceData.ImageBackground, bounds)
                   End If
			' Stretched, and any style not handled above, scales the image to fill the whole inner
			' area.
			Case ImageBackgroundStyle.Stretched
                   drawParams.Graphics.DrawImage(drawParams.AppearanceData.ImageBackground, relativeRect)
               Case Else
                   drawParams.Graphics.DrawImage(drawParams.AppearanceData.ImageBackground, relativeRect)
           End Select

           If Not oldRegion Is Nothing Then
               drawParams.Graphics.Clip = oldRegion
               oldRegion.Dispose()
           End If
	End Sub

	#End Region ' DrawImageBackground

	#End Region ' Methods

	#Region "Sync Mouse Enter"

	''' <summary>
	''' These Friend wrappers let other types in the assembly suspend, resume and query the base
	''' class's sync-mouse-enter state.
	''' </summary>
	Friend Sub InternalSuspendSyncMouseEnter()
		MyBase.SuspendSyncMouseEnter()
	End Sub

	Friend Sub InternalResumeSyncMouseEnter()
		MyBase.ResumeSyncMouseEnter()
	End Sub

	Friend ReadOnly Property InternalIsSyncMouseEnterSuspended() As Boolean
		Get
			Return MyBase.IsSyncMouseEnterSuspended
		End Get
	End Property

	#End Region ' Sync Mouse Enter

End Class
