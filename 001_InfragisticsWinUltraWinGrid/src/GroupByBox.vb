Imports Infragistics.Win
Imports Infragistics.Shared
Imports System.ComponentModel
Imports System.Drawing

''' <summary>
''' Specifies an container where the user can drag headers for columns to
''' enable sorting of those columns
''' </summary>
<Serializable(), TypeConverter(GetType(System.ComponentModel.ExpandableObjectConverter))> _
Public NotInheritable Class GroupByBox
	Inherits SpecialBoxBase
	Implements System.Runtime.Serialization.ISerializable

	''' <summary>
	''' One button in the group-by box. GetButtons builds two kinds: a column button with column
	''' set and band Nothing, and a band label with band set and column Nothing.
	''' </summary>
	Friend Structure ButtonDefinition
		Friend captionText As String
		Friend column As Infragistics.Win.UltraWinGrid.UltraGridColumn
		' Use GetBand instead of Column.Band to support card view
		Friend band As Infragistics.Win.UltraWinGrid.UltraGridBand

#Region "Constructor"
		Friend Sub New(ByVal band As UltraGridBand, ByVal column As UltraGridColumn, ByVal caption As String)
			Me.band = band
			Me.column = column
			Me.captionText = caption
		End Sub
#End Region ' Constructor

#Region "Property: Caption"
		''' <summary>
		''' Never returns Nothing. It uses the stored caption first, then the column header
		''' caption, then the band's add-button caption, and otherwise an empty string.
		''' GetButtons always supplies a caption, so the fallbacks matter only when Nothing is
		''' passed in.
		''' </summary>
		Friend ReadOnly Property Caption() As String
			Get
				If Me.captionText IsNot Nothing Then
					Return Me.captionText		' Return the saved caption first!
				End If

				If Me.column IsNot Nothing Then
					Return Me.column.Header.Caption
				End If

				If Me.band IsNot Nothing Then
					Return Me.band.AddButtonCaptionResolved
				End If

				Return String.Empty
			End Get
		End Property
#End Region ' Property: Caption
	End Structure

	Friend Shared ReadOnly BTN_CONNECTOR_LEFT_INDENT As Integer = 8
	Friend Shared ReadOnly BTN_CONNECTOR_BOTTOM_INDENT As Integer = 4

	' These are the amounts to offset the first button from 
	' the left and the top edge of the caption area.
	'
	Friend Shared ReadOnly BTN_BAND_HEIGHT_OFFSET As Integer = 6
	Friend Shared ReadOnly BTN_BAND_HEIGHT_OFFSET_COMPACT As Integer = 2

	' These are the min amounts of horizontal and vertical spacing 
	' between buttons.
	'
	Friend Shared ReadOnly BTN_MIN_SPACING_HORZ As Integer = 10
	Friend Shared ReadOnly BTN_MIN_SPACING_HORZ_COMPACT As Integer = 10

	Friend Shared ReadOnly BTN_MIN_SPACING_VERT As Integer = 6
	Friend Shared ReadOnly BTN_MIN_SPACING_VERT_COMPACT As Integer = 3

	' Make sure there is enough height to draw the button border and at
	' least 1 grey pixel below the minimum icon height (35).
	'
	Friend Shared ReadOnly MIN_HEIGHT As Integer = 35

	Private _bandLabelBorderStyle As UIElementBorderStyle

	Private _showBandLabels As ShowBandLabels

	' Appearance used for the band labels.
	' 
	Private bandLabelAppearanceHolder As Infragistics.Win.AppearanceHolder = Nothing

	' Appearance used for the prompt.
	Private promptAppearanceHolder As AppearanceHolder = Nothing

	Private _buttonBorderStyle As Infragistics.Win.UIElementBorderStyle = Infragistics.Win.UIElementBorderStyle.Default

	''' <summary>
	''' Full is the value ShouldSerializeStyle treats as the default.
	''' </summary>
	Private _style As GroupByBoxStyle = GroupByBoxStyle.Full


	''' <summary>
	''' Constructor.
	''' </summary>
	''' <param name="layout"></param>
	Public Sub New(ByVal layout As UltraGridLayout)
		MyBase.New(layout)
		Me.Reset()
		' Set after Reset so this value stands no matter what the reset restores.
		Me.Hidden = False
	End Sub

	''' <summary>
	''' Copies only when the General category is requested. The band label appearance holder is
	''' cloned, so the two boxes never share one. If the source has no holder, this box keeps
	''' its own. Border styles and ShowBandLabels go through their setters, which validate and
	''' notify; Style is assigned directly, with no notification.
	''' </summary>
	Friend Overrides Sub InitializeFrom(ByVal source As SpecialBoxBase, ByVal propertyCategories As PropertyCategories)
		MyBase.InitializeFrom(source, propertyCategories)

		If (propertyCategories And PropertyCategories.General) = 0 Then
			Return
		End If

		Dim other As GroupByBox = TryCast(source, GroupByBox)
		If other IsNot Nothing Then
			If other.bandLabelAppearanceHolder IsNot Nothing Then
				Me.bandLabelAppearanceHolder = other.bandLabelAppearanceHolder.Clone()
			End If

			Me.BandLabelBorderStyle = other.BandLabelBorderStyle
			Me.ShowBandLabels = other.ShowBandLabels

			Me.ButtonBorderStyle = other._buttonBorderStyle

			Me._style = other._style
		End If
	End Sub

#Region "ShouldSerialize(...)"

	''' <summary>
	''' Indicates whether the property values should be serialized
	''' </summary>
	Public Overrides Function ShouldSerialize() As Boolean
		' True when the base or any of this box's own properties differs from its default.
		Return MyBase.ShouldSerialize() _
			OrElse Me.ShouldSerializeBandLabelAppearance() _
			OrElse Me.ShouldSerializeBandLabelBorderStyle() _
			OrElse Me.ShouldSerializeShowBandLabels() _
			OrElse Me.ShouldSerializeButtonBorderStyle() _
			OrElse Me.ShouldSerializePromptAppearance() _
			OrElse Me.ShouldSerializeStyle()
	End Function
#End Region ' ShouldSerialize(...)

	''' <summary>
	''' Resets properties to their default values
	''' </summary>
	Public Overrides Sub Reset()
		MyBase.Reset()

		Me.ResetBandLabelAppearance()

		Me.ResetBandLabelBorderStyle()
		Me.ResetShowBandLabels()
		Me.ResetButtonBorderStyle()
		Me.ResetStyle()

		' The prompt holder is reset only if it already exists, so Reset never allocates one.
		If promptAppearanceHolder IsNot Nothing Then
			promptAppearanceHolder.Reset()
		End If
	End Sub

	''' <summary>
	''' This method can be used to respond to a property change
	''' notification in an appearance object.
	''' </summary>
	Protected Overrides Sub OnSubObjectPropChanged(ByVal propChange As PropChangeInfo)
		' The helper gets the first chance. If it handles the change, nothing more is raised.
		If OnSubObjectPropChangedHelper(propChange) Then
			Return
		End If

		If Me.HasBandLabelAppearance Then
			' Only a change in the band label's root appearance is reported under its own id.
			' Every other change, prompt appearance included, is reported as a GroupByBox
			' change.
			If Me.bandLabelAppearanceHolder.RootAppearance Is propChange.Source Then
				MyBase.NotifyPropChange(PropertyIds.BandLabelAppearance, propChange)
				Return
			End If
		End If

		Me.NotifyPropChange(PropertyIds.GroupByBox, propChange)
	End Sub

	Friend Overrides ReadOnly Property DefaultPrompt() As String
		Get
			' With no layout or no bands, the generic prompt is returned. A card-view first
			' band takes precedence over everything else.
			If Me.Layout IsNot Nothing AndAlso Me.Layout.Bands.Count > 0 Then
				' Form the caption of the group by box if the user is allowed to group
				' by the first band's headers.
				If Me.Layout.Bands(0).CardView Then
					Return SR.GetString("GroupByBoxDefaultPromptSingleBandCardView")
				End If

				' Otherwise check whether any of the other visible bands is shown
				' in card view and if so form a caption that's suitable for that.
				'
				If Me.Layout.Bands.Count > 1 AndAlso Me.Layout.ViewStyleImpl.IsMultiBandDisplay Then
					' Starts at 1 because band 0 was handled above.
					For i As Integer = 1 To Me.Layout.Bands.Count - 1
						If Not Me.Layout.Bands(i).HiddenResolved _
							AndAlso Me.Layout.Bands(i).CardView Then
							Return SR.GetString("GroupByBoxDefaultPromptMultiBandCardView")
						End If
					Next
				End If
			End If

			Return SR.GetString("GroupByBoxDefaultPrompt")
		End Get
	End Property


	Friend Overrides ReadOnly Property DefaultHidden() As Boolean
		Get
			Return False
		End Get
	End Property

#Region "BandLabelAppearance"

	''' <summary>
	''' Determines the appearance used to render the band label.
	''' </summary>
	<LocalizedDescription("LD_GroupByBox_P_BandLabelAppearance")> _
	<LocalizedCategory("LC_Appearance")> _
	<DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)> _
	Public Property BandLabelAppearance() As Infragistics.Win.AppearanceBase
		Get
			' Reading the property creates the holder on first use. Use HasBandLabelAppearance
			' to test for one without allocating. The handler is attached once, when the
			' holder is created.
			If Me.bandLabelAppearanceHolder Is Nothing Then
				Me.bandLabelAppearanceHolder = New AppearanceHolder()
				AddHandler Me.bandLabelAppearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
			End If

			If Me.Layout IsNot Nothing Then
				' Re-pointed on every access so the holder follows the layout's current
				' appearances collection.
				Me.bandLabelAppearanceHolder.Collection = Me.Layout.Appearances
			End If

			Return Me.bandLabelAppearanceHolder.Appearance
		End Get
		Set(ByVal value As Infragistics.Win.AppearanceBase)
			' Assigning the appearance already held does nothing and raises no notification.
			If Me.bandLabelAppearanceHolder Is Nothing OrElse Not Me.bandLabelAppearanceHolder.HasAppearance OrElse _
				Me.bandLabelAppearanceHolder.Appearance IsNot value Then
				If Me.bandLabelAppearanceHolder Is Nothing Then
					Me.bandLabelAppearanceHolder = New AppearanceHolder()
					AddHandler Me.bandLabelAppearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
				End If

				If Me.Layout IsNot Nothing Then
					Me.bandLabelAppearanceHolder.Collection = Me.Layout.Appearances
				End If

				Me.bandLabelAppearanceHolder.Appearance = value

				Me.NotifyPropChange(PropertyIds.BandLabelAppearance, Nothing)
			End If
		End Set
	End Property

	''' <summary>
	''' Returns true if the BandLabelAppearance holds a reference to an appearance. Otherwise returns false. 
	''' </summary>
	<DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
	<Browsable(False)> _
	Public ReadOnly Property HasBandLabelAppearance() As Boolean
		Get
			' Tests without creating the holder, unlike the property getter.
			Return Me.bandLabelAppearanceHolder IsNot Nothing AndAlso _
				Me.bandLabelAppearanceHolder.HasAppearance
		End Get
	End Property
#End Region ' HasBandLabelAppearance

#Region "PromptAppearance"

	''' <summary>
	''' Determines the appearance used to render the prompt.
	''' </summary>		
	<DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)> _
	<LocalizedDescription("LD_GroupByBox_P_PromptAppearance")> _
	<LocalizedCategory("LC_Appearance")> _
	Public Property PromptAppearance() As Infragistics.Win.AppearanceBase
		Get
			' Same lazy creation and handler hookup as the band label appearance.
			If Me.promptAppearanceHolder Is Nothing Then
				Me.promptAppearanceHolder = New AppearanceHolder()
				AddHandler Me.promptAppearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
			End If

			If Me.Layout IsNot Nothing Then
				Me.promptAppearanceHolder.Collection = Me.Layout.Appearances
			End If

			Return Me.promptAppearanceHolder.Appearance
		End Get
		Set(ByVal value As Infragistics.Win.AppearanceBase)
			If Me.promptAppearanceHolder Is Nothing OrElse Not Me.promptAppearanceHolder.HasAppearance OrElse _
				Me.promptAppearanceHolder.Appearance IsNot value Then
				If Me.promptAppearanceHolder Is Nothing Then
					Me.promptAppearanceHolder = New AppearanceHolder()
					AddHandler Me.promptAppearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
				End If

				If Me.Layout IsNot Nothing Then
					Me.promptAppearanceHolder.Collection = Me.Layout.Appearances
				End If

				Me.promptAppearanceHolder.Appearance = value

				Me.NotifyPropChange(PropertyIds.PromptAppearance, Nothing)
			End If
		End Set
	End Property

	''' <summary>
	''' Returns true if the PromptAppearance holds a reference to an appearance. 
	''' Otherwise returns false.
	''' </summary>		
	<DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
	<Browsable(False)> _
	Public ReadOnly Property HasPromptAppearance() As Boolean
		Get
			Return Me.promptAppearanceHolder IsNot Nothing AndAlso _
				Me.promptAppearanceHolder.HasAppearance
		End Get
	End Property

	''' <summary>
	''' Indicates whether the property values should be serialized
	''' </summary>		
	Public Function ShouldSerializePromptAppearance() As Boolean
		Return Me.HasPromptAppearance AndAlso Me.promptAppearanceHolder.ShouldSerialize()
	End Function

	''' <summary>
	''' Resets the prompt appearance
	''' </summary>		
	Public Sub ResetPromptAppearance()
		If Me.promptAppearanceHolder IsNot Nothing Then
			Me.promptAppearanceHolder.Reset()
		End If
	End Sub

#End Region ' PromptAppearance

	' Always return a valid enumeration mode
	'
	Friend ReadOnly Property ShowBandLabelsResolved() As Infragistics.Win.UltraWinGrid.ShowBandLabels
		Get
			' Never returns Default. Default resolves to None in a single-band view. Otherwise
			' it resolves to IntermediateBandsOnly, unless the grid's inner width is too
			' narrow for that mode, in which case it resolves to None. Layout must not be
			' Nothing here.
			If Me.ShowBandLabels = Infragistics.Win.UltraWinGrid.ShowBandLabels.Default Then
				If ViewStyle.SingleBand = Me.Layout.ViewStyle Then
					Return Infragistics.Win.UltraWinGrid.ShowBandLabels.None
				End If

				' If we might show the individual band labels then make
				' sure there is enough room, since the band label buttons
				' get squeezed down when the space is cramped. The following
				' code determines which display mode can be accommodated.
				'
				Dim gridElement As UIElement = Me.Layout.GetUIElement(False)

				' With no grid element yet, no measurement is possible and
				' IntermediateBandsOnly is used.
				If gridElement IsNot Nothing Then
					' Get the size required to show the intermediate band labels
					' and show none if the available width is narrower than that.
					' 
					Dim requiredSize As Size = Me.CalcRequiredSize(Infragistics.Win.UltraWinGrid.ShowBandLabels.IntermediateBandsOnly)
					If gridElement.RectInsideBorders.Width < requiredSize.Width Then
						Return Infragistics.Win.UltraWinGrid.ShowBandLabels.None
					End If
				End If

				Return Infragistics.Win.UltraWinGrid.ShowBandLabels.IntermediateBandsOnly
			End If

			Return Me.ShowBandLabels
		End Get
	End Property

	''' <summary>
	''' Scans from the last band. Returns Nothing when no band has group-by columns.
	''' </summary>
	Private ReadOnly Property LastBandWithGroupByColumns() As UltraGridBand
		Get
			Dim bands As BandsCollection = Me.Layout.Bands

			For i As Integer = bands.Count - 1 To 0 Step -1
				If bands(i).HasGroupBySortColumns Then
					Return bands(i)
				End If
			Next

			Return Nothing
		End Get
	End Property

	Private ReadOnly Property FirstBandWithGroupByColumns() As UltraGridBand
		Get
			Dim bands As BandsCollection = Me.Layout.Bands

			For i As Integer = 0 To bands.Count - 1
				If bands(i).HasGroupBySortColumns Then
					Return bands(i)
				End If
			Next

			Return Nothing
		End Get
	End Property

	' Use GetBand instead of Column.Band to support card view
	Friend Function GetButtons(ByVal bandLablesToShow As ShowBandLabels) As ButtonDefinition()
		Dim buttons As System.Collections.ArrayList = New System.Collections.ArrayList()

		Dim i, j As Integer

		For i = 0 To Me.Layout.Bands.Count - 1
			Dim band As UltraGridBand = Me.Layout.Bands(i)

			If band.HiddenResolved Then
				Continue For
			End If

			Dim caption As String

			' add group by columns
			'
			If band.HasGroupBySortColumns Then
				For j = 0 To band.SortedColumns.Count - 1
					If band.SortedColumns(j).IsGroupByColumn Then
						caption = band.SortedColumns(j).Header.Caption

						' For the caption we always want a single line, so replace
						' line breaks with spaces.
						'
						If -1 < caption.IndexOf(ControlChars.Cr) OrElse -1 < caption.IndexOf(ControlChars.Lf) Then
							caption = caption.Replace(vbCrLf, " ")
							caption = caption.Replace(ControlChars.Lf, " "c)
							caption = caption.Replace(ControlChars.Cr, " "c)
						End If

						buttons.Add(New ButtonDefinition(Nothing, band.SortedColumns(j), caption))
					End If
				Next
			End If

			Dim addBand As Boolean = False

			Select Case bandLablesToShow
				Case Infragistics.Win.UltraWinGrid.ShowBandLabels.All
					addBand = True

				Case Infragistics.Win.UltraWinGrid.ShowBandLabels.AllWithGroupByColumnsOnly
					' All or nothing. Every visible band gets a label as soon as any band has
					' group-by columns, including bands that have none themselves.
					addBand = (Me.FirstBandWithGroupByColumns IsNot Nothing)

				Case Infragistics.Win.UltraWinGrid.ShowBandLabels.IntermediateBandsOnly
					' This holds the last band with group-by columns. Only bands with a lower
					' index get a label. Example: group-by columns in bands 0 and 2 give
					' labels for bands 0 and 1 but not band 2.
					Dim firstNonEmptyBand As UltraGridBand = Me.LastBandWithGroupByColumns
					If firstNonEmptyBand IsNot Nothing AndAlso band.Index < firstNonEmptyBand.Index Then
						addBand = True
					End If

				Case Infragistics.Win.UltraWinGrid.ShowBandLabels.None
					addBand = False
			End Select

			If addBand Then
				buttons.Add(New GroupByBox.ButtonDefinition(band, Nothing, band.AddButtonCaptionResolved))
			End If
		Next

		' Returns an empty array, never Nothing, when no buttons apply.
		Return DirectCast(buttons.ToArray(GetType(GroupByBox.ButtonDefinition)), ButtonDefinition())
	End Function

	Friend Function GetButtons() As ButtonDefinition()
		Return Me.GetButtons(Me.ShowBandLabelsResolved)
	End Function

	''' <summary>
	''' Requires a displayed grid element, which is dereferenced without a check. Width comes
	''' from the element's rect; height comes from the grid control's height.
	''' </summary>
	Friend Function CalcRequiredSize(ByVal showBandLabels As ShowBandLabels) As Size
		Dim promptSize As Size = Me.PromptSize

		Dim gridElement As UIElement = Me.Layout.GetUIElement(False)

		Dim borderThickness As Integer = Me.Layout.GetBorderThickness(gridElement.BorderStyle)

		' Make a rect the size of the element inside the border
		Dim emptyRect As Rectangle = New Rectangle(0, 0, _
			gridElement.Rect.Width - (2 * borderThickness), _
			Me.Layout.Grid.Height - (2 * borderThickness))

		Dim buttons As ButtonDefinition() = Me.GetButtons(showBandLabels)

		If buttons Is Nothing OrElse buttons.Length <= 0 Then
			' With no buttons, the box takes the full inner width at the minimum height.
			Return New Size(emptyRect.Width, GroupByBox.MIN_HEIGHT)
		End If

		' Make a starting rect specifying the position of the first button, with one
		' padding pixel on each side of the prompt.
		'
		Dim lastRect As Rectangle = New Rectangle( _
			emptyRect.Left + GroupByBox.BTN_BAND_HEIGHT_OFFSET, _
			emptyRect.Top + GroupByBox.BTN_BAND_HEIGHT_OFFSET, _
			2 + promptSize.Width, 2 + promptSize.Height)

		' Adjust the starting rect as follows:
		'
		' Set the width to 0, because the first button will ALWAYS occur to the right of the
		' prompt. Therefore, both the left and right side only need the one padding pixel.
		'
		' For the compact style, offset the rect up by half its height
		' (ie. top 1/2 in and bottom 1/2 out), because only the top half of the buttons are visible.
		'
		lastRect.Width = 0

		If Me.Style = GroupByBoxStyle.Compact Then
			' Compact example with offset 6 and a prompt 16 high: the rect starts at Y 6 with
			' height 18, and moving it up by 9 gives Y -3.
			lastRect.Y -= lastRect.Height \ 2
		End If

		Dim bandIdx As Integer


		' Calculate the location of each button rect
		'
		If buttons IsNot Nothing AndAlso buttons.Length > 0 Then
			For bandIdx = 0 To buttons.Length - 1
				' Caption is never Nothing, so every definition is placed.
				If buttons(bandIdx).Caption IsNot Nothing Then
					Dim sizeBand As Size = Me.GetButtonSize(buttons(bandIdx))

					' Each button sits BTN_MIN_SPACING_HORZ to the right of the previous one.
					' In Full style each button takes the previous one's top. In Compact style
					' each button sits half the previous height lower. Continuing the example,
					' the first button returns to Y -3 + 9 = 6, and after a 20-high button the
					' next one is at 6 + 10 = 16.
					Dim bandRect As Rectangle = New Rectangle( _
						lastRect.Right + GroupByBox.BTN_MIN_SPACING_HORZ, _
						lastRect.Top + If(Me.Style = GroupByBoxStyle.Compact, lastRect.Height \ 2, 0), _
						sizeBand.Width, _
						sizeBand.Height)

					lastRect = bandRect
				End If
			Next
		End If

		Dim requiredSize As Size = System.Drawing.Size.Empty
		' Adds the offset again as a right and bottom margin. For example, a last button
		' ending at X 200 gives a width of 206. Only the last rect is measured, which in
		' Compact style is also the lowest one.
		requiredSize.Width = lastRect.Right - emptyRect.Left + GroupByBox.BTN_BAND_HEIGHT_OFFSET
		requiredSize.Height = lastRect.Bottom - emptyRect.Top + GroupByBox.BTN_BAND_HEIGHT_OFFSET

		Return requiredSize
	End Function

	' Added IdealHeight property
	'
	Friend ReadOnly Property IdealHeight() As Integer
		Get
			Return Me.CalcRequiredSize(Me.ShowBandLabelsResolved).Height
		End Get
	End Property

	Friend ReadOnly Property HiddenResolved() As Boolean
		Get
			' Whenever the band view style is not OutlookGroupBy, the box counts as hidden
			' regardless of Hidden.
			If ViewStyleBand.OutlookGroupBy <> Me.Layout.ViewStyleBand Then
				Return True
			End If

			Return Hidden
		End Get
	End Property

	Public Sub ResolveBandLabelAppearance(ByRef appData As AppearanceData)
		Me.ResolveBandLabelAppearance(appData, CType(85899345919L, AppearancePropFlags))
	End Sub

	''' <summary>
	''' Example with 40x13 text and a border thickness of 1: the height is 13 + 2 + 2 = 17. A
	''' column button is max(50, 14 + 2 + 40) = 56 wide, and a band label is max(35, 2 + 2 + 40)
	''' = 44 wide. Room for a non-centered image is then added.
	''' </summary>
	Friend Function GetButtonSize(ByVal buttonDef As ButtonDefinition) As Size
		Dim result As Size = System.Drawing.Size.Empty

		Dim appData As AppearanceData = New AppearanceData()

		Me.ResolveGroupByButtonAppearance(appData, AppearancePropFlags.AllRender, buttonDef)

		' Measure the caption as a single line. If there is no caption, measure
		' some sample text instead.
		' 
		Dim caption As String = buttonDef.Caption
		If caption.Length > 0 Then
			result = Me.Layout.CalculateFontSize(appData, caption)
		Else
			' An empty caption is measured with sample text so the button still gets a
			' text-sized height.
			result = Me.Layout.CalculateFontSize(appData, "WWWWy")
		End If

		' Also add in a pixel for the top and bottom border, and a few spaces (2 pixels) for the top and bottom padding.
		Dim borderThickness As Integer = Me.Layout.GetBorderThickness(If(buttonDef.column IsNot Nothing, Me.ButtonBorderStyleResolved, Me.BandLabelBorderStyleResolved))

		result.Height += 2 + (2 * borderThickness)

		' Add in a few spaces (2 pixels) for the left and right borders and padding.
		'
		If buttonDef.column IsNot Nothing Then
			result.Width = Math.Max(50, 14 + (2 * borderThickness) + result.Width)
		Else
			result.Width = Math.Max(35, 2 + (2 * borderThickness) + result.Width)
		End If

		' Get the size of the image we are going to be painting
		'
		Dim imageSize As Size = System.Drawing.Size.Empty

		Dim image As Image = Nothing

		' The finished button height caps the image height, so the image is scaled to fit
		' inside the button.
		Me.CalcDisplayedImageSize(appData, result.Height, image, imageSize)

		' If the image is not centered, then add some room for it.
		If HAlign.Center <> appData.ImageHAlign Then
			result.Width += 2 + imageSize.Width
		End If

		Return result
	End Function

	''' <summary>
	''' Both outputs are cleared first, so when there is no image the size is empty. An image
	''' taller than maxHeight - 2 is scaled down with its aspect ratio kept, and Fix truncates
	''' the width. Example: a 32x16 image with maxHeight 10 becomes 16x8. When maxHeight is 2 or
	''' less, the image is left unscaled.
	''' </summary>
	Friend Sub CalcDisplayedImageSize(ByVal appData As AppearanceData, ByVal maxHeight As Integer, ByRef image As Image, ByRef size As Size)
		image = Nothing

		size = System.Drawing.Size.Empty

		' Adjust the display rect to account for the image, if any			
		If appData.Image IsNot Nothing Then
			' If no image is obtained, the size stays empty.
			image = appData.GetImage(Me.Layout.Grid.ImageList)

			' Get the unscaled image size and remember it
			If image IsNot Nothing Then

				size = image.Size

				' Get the max height
				If maxHeight > 2 Then
					If size.Height > maxHeight - 2 Then
						' Scale the width in proportion to the image's height
						size.Width = CInt(Fix(CDbl(size.Width) * (CDbl(maxHeight - 2) / CDbl(size.Height))))

						' Set the height to just fit in the max height just specified
						size.Height = maxHeight - 2
					End If
				End If
			End If
		End If
	End Sub

	''' <summary>
	''' Column buttons take the column header's appearance; band labels take the band label
	''' appearance.
	''' </summary>
	Friend Sub ResolveGroupByButtonAppearance(ByRef appData As AppearanceData, ByVal requestedProps As AppearancePropFlags, ByVal buttonDef As ButtonDefinition)
		If buttonDef.column IsNot Nothing Then
			buttonDef.column.Header.ResolveAppearance(appData, requestedProps)
		Else
			Me.ResolveBandLabelAppearance(appData, requestedProps)
		End If
	End Sub


	Friend Overrides Sub InternalResolvePromptAppearance(ByRef appData As AppearanceData, ByVal flags As AppearancePropFlags)
		Me.ResolvePromptAppearance(appData, flags)
	End Sub

	''' <summary>
	''' ResolvePromptAppearance
	''' </summary>
	''' <param name="appData">The resolved appearance</param>
	''' <param name="requestedProps">The properties that are to be resolved</param>
	Public Sub ResolvePromptAppearance(ByRef appData As AppearanceData, ByVal requestedProps As AppearancePropFlags)
		' The prompt's own appearance is merged first, ahead of the box-wide resolution below.
		If Me.HasPromptAppearance Then
			Me.PromptAppearance.MergeData(appData, requestedProps)
		End If

		' special case for this special box
		'
		If (AppearancePropFlags.BackColor And requestedProps) <> 0 Then
			appData.BackColor = SystemColors.Control
		End If

		' Resolve the remaining properties, such as the text font.
		'     
		requestedProps = requestedProps And CType(-470810626L, AppearancePropFlags)
		Me.ResolveAppearance(appData, requestedProps)
	End Sub

	''' <summary>
	''' Resolves the band label appearance
	''' </summary>
	''' <param name="appData">The resolved appearance</param>
	''' <param name="requestedProps">The properties that are to be resolved</param>
	Public Sub ResolveBandLabelAppearance(ByRef appData As AppearanceData, ByVal requestedProps As AppearancePropFlags)
		' Defaults below apply only to properties that were requested and that the band label
		' appearance did not set. Merging uses the context's copy of the flags.
		Dim context As ResolveAppearanceContext = New ResolveAppearanceContext(GetType(SpecialBoxBase), requestedProps)

		If Me.bandLabelAppearanceHolder IsNot Nothing Then
			' Checks the field so the getter's lazy creation is not triggered when no holder
			' exists.
			Me.BandLabelAppearance.MergeData(appData, context.UnresolvedProps)
		End If

		' special cases for this special box
		'
		If (AppearancePropFlags.ForeColor And requestedProps) <> 0 AndAlso _
			Not appData.HasPropertyBeenSet(AppearancePropFlags.ForeColor) Then
			appData.ForeColor = SystemColors.Control
		End If

		' If the border color was asked for and it hasn't been set then
		' use the default control border color.
		'
		If (AppearancePropFlags.BorderColor And requestedProps) <> 0 AndAlso _
			Not appData.HasPropertyBeenSet(AppearancePropFlags.BorderColor) Then
			appData.BorderColor = SystemColors.Control
		End If

		If (AppearancePropFlags.ImageHAlign And requestedProps) <> 0 AndAlso _
			Not appData.HasPropertyBeenSet(AppearancePropFlags.ImageHAlign) Then
			appData.ImageHAlign = HAlign.Left
		End If

		' set the default value for TextVAlign
		' for this special case
		If (AppearancePropFlags.TextVAlign And requestedProps) <> 0 AndAlso _
			Not appData.HasPropertyBeenSet(AppearancePropFlags.TextVAlign) Then
			appData.TextVAlign = VAlign.Middle
		End If

		If (AppearancePropFlags.TextVAlign And requestedProps) <> 0 AndAlso _
			Not appData.HasPropertyBeenSet(AppearancePropFlags.TextVAlign) Then
			appData.TextVAlign = VAlign.Middle
		End If

		If (AppearancePropFlags.TextHAlign And requestedProps) <> 0 AndAlso _
			Not appData.HasPropertyBeenSet(AppearancePropFlags.TextHAlign) Then
			appData.TextHAlign = HAlign.Center
		End If

		' Default the Image Background Style
		' for this special case.
		' 
		If (AppearancePropFlags.ImageBackgroundStyle And requestedProps) <> 0 AndAlso _
			Not appData.HasPropertyBeenSet(AppearancePropFlags.ImageBackgroundStyle) Then
			appData.ImageBackgroundStyle = ImageBackgroundStyle.Stretched
		End If

		' Leave caller's copy of unresolved flags intact because it is needed
		' for the caller to do its own defaulting like the image alignment 
		' above. We work on the context's copy of those flags before
		' calling ResolveAppearance
		'
		context.UnresolvedProps = context.UnresolvedProps And CType(65011720L, AppearancePropFlags)

		' The layout resolves whatever the narrowed context still leaves unresolved.
		Me.Layout.ResolveAppearance(appData, context)
	End Sub

#Region "BandLabelAppearance"

	''' <summary>
	''' Indicates whether the property values should be serialized
	''' </summary>
	Public Function ShouldSerializeBandLabelAppearance() As Boolean
		Return Me.HasBandLabelAppearance AndAlso Me.bandLabelAppearanceHolder.ShouldSerialize()
	End Function

	''' <summary>
	''' Resets the band label appearance
	''' </summary>
	Public Sub ResetBandLabelAppearance()
		If Me.bandLabelAppearanceHolder IsNot Nothing Then
			Me.bandLabelAppearanceHolder.Reset()
		End If
	End Sub

	''' <summary>
	''' Called when the component is being Disposed. Overridden from ComponentBase
	''' Provides an opportunity for a derived class to cleanup any allocated resources
	''' </summary>
	Protected Overrides Sub OnDispose()
		' The handler is removed before the holder is dropped, so a later change to that
		' appearance cannot call back into a disposed box.
		If Me.bandLabelAppearanceHolder IsNot Nothing Then
			RemoveHandler Me.bandLabelAppearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
			Me.bandLabelAppearanceHolder.Reset()
			Me.bandLabelAppearanceHolder = Nothing
		End If

		If Me.promptAppearanceHolder IsNot Nothing Then
			RemoveHandler Me.promptAppearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
			Me.promptAppearanceHolder.Reset()
			Me.promptAppearanceHolder = Nothing
		End If

		MyBase.OnDispose()
	End Sub

#End Region ' BandLabelAppearance

	''' <summary>
	''' Default resolves to Solid. This feeds the border thickness of band labels in
	''' GetButtonSize.
	''' </summary>
	Friend ReadOnly Property BandLabelBorderStyleResolved() As UIElementBorderStyle
		Get
			If Me.BandLabelBorderStyle = UIElementBorderStyle.Default Then
				Return UIElementBorderStyle.Solid
			Else
				Return Me.BandLabelBorderStyle
			End If
		End Get
	End Property

	''' <summary>
	''' Specifies the border style for the BandLabel area of the group by box.
	''' </summary>		
	<LocalizedDescription("LD_ButtonDefinition_P_BandLabelBorderStyle")> _
	<LocalizedCategory("LC_Display")> _
	Public Property BandLabelBorderStyle() As UIElementBorderStyle
		Get
			Return Me._bandLabelBorderStyle
		End Get
		Set(ByVal value As UIElementBorderStyle)
			' Validation runs only on a change, so assigning the current value never throws
			' and never notifies. Enum.IsDefined rejects any value that is not a declared
			' member.
			If Me._bandLabelBorderStyle <> value Then
				' Added enum validation
				'
				If Not System.Enum.IsDefined(GetType(Infragistics.Win.UIElementBorderStyle), value) Then
					Throw New ArgumentException(SR.GetString("LE_ArgumentException_143"))
				End If

				Me._bandLabelBorderStyle = value
				Me.NotifyPropChange(PropertyIds.BandLabelBorderStyle, Nothing)
			End If
		End Set
	End Property

	''' <summary>
	''' Indicates whether the property values should be serialized
	''' </summary>
	Public Function ShouldSerializeBandLabelBorderStyle() As Boolean
		Return (Infragistics.Win.UIElementBorderStyle.Default <> Me.BandLabelBorderStyle)
	End Function

	''' <summary>
	''' Resets the BandLabelBorderStyle
	''' </summary>
	Public Sub ResetBandLabelBorderStyle()
		Me.BandLabelBorderStyle = Infragistics.Win.UIElementBorderStyle.Default
	End Sub

	''' <summary>
	''' Serializes the Style property
	''' </summary>
	''' <returns></returns>
	Public Function ShouldSerializeStyle() As Boolean
		Return GroupByBoxStyle.Full <> Me.Style
	End Function

	''' <summary>
	''' Resets the Style property
	''' </summary>
	Public Sub ResetStyle()
		Me.Style = GroupByBoxStyle.Full
	End Sub

	''' <summary>
	''' Specifies the display style for the group-by box band label buttons.
	''' </summary>        
	<LocalizedDescription("LD_ButtonDefinition_P_ShowBandLabels")> _
	<LocalizedCategory("LC_Display")> _
	Public Property ShowBandLabels() As ShowBandLabels
		Get
			Return Me._showBandLabels
		End Get
		Set(ByVal value As ShowBandLabels)
			If Me._showBandLabels <> value Then
				' Added enum validation
				'
				If Not System.Enum.IsDefined(GetType(Infragistics.Win.UltraWinGrid.ShowBandLabels), value) Then
					Throw New ArgumentException(SR.GetString("LE_ArgumentException_144"))
				End If

				Me._showBandLabels = value
				' The set of band label buttons, and so the required size, depends on this
				' property, so the grid element is dirtied before notifying.
				Me.Layout.DirtyGridElement()
				Me.NotifyPropChange(PropertyIds.ShowBandLabels, Nothing)
			End If
		End Set
	End Property

	''' <summary>
	''' Specifies the display style for the GroupByBox.
	''' </summary>        
	<LocalizedDescription("LD_ButtonDefinition_P_Style")> _
	<LocalizedCategory("LC_Display")> _
	Public Property Style() As GroupByBoxStyle
		Get
			Return Me._style
		End Get

		Set(ByVal value As GroupByBoxStyle)
			If Me._style <> value Then
				' Unlike the other setters, this one throws InvalidEnumArgumentException.
				If Not [Enum].IsDefined(GetType(Infragistics.Win.UltraWinGrid.GroupByBoxStyle), value) Then
					Throw New InvalidEnumArgumentException(SR.GetString("LE_ArgumentException_330"), CInt(value), GetType(GroupByBoxStyle))
				End If

				Me._style = value

				Me.NotifyPropChange(PropertyIds.GroupByBoxStyle, Nothing)
			End If

			_style = value
		End Set
	End Property


	' Added UIElement property
	'
	Friend ReadOnly Property UIElement() As UIElement
		Get
			' Search for the GroupByBoxUIElement on the displayed elements.
			'
			Dim gridElement As UIElement = Me.Layout.GetUIElement(False)
			' Requires a displayed grid element. Returns Nothing when no GroupByBoxUIElement
			' for this box is on display.
			Dim groupByBoxElement As UIElement = gridElement.GetDescendant(GetType(GroupByBoxUIElement), Me)

			Return groupByBoxElement
		End Get
	End Property

	''' <summary>
	''' Indicates whether the property values should be serialized
	''' </summary>
	Public Function ShouldSerializeShowBandLabels() As Boolean
		Return Infragistics.Win.UltraWinGrid.ShowBandLabels.Default <> Me._showBandLabels
	End Function

	''' <summary>
	''' Resets the ShowBandLabels
	''' </summary>
	Public Sub ResetShowBandLabels()
		Me.ShowBandLabels = Infragistics.Win.UltraWinGrid.ShowBandLabels.Default
	End Sub

	''' <summary>
	''' Specifies the border style around each band label button
	''' </summary>
	<LocalizedDescription("LD_ButtonDefinition_P_ButtonBorderStyle")> _
	<LocalizedCategory("LC_Display")> _
	Public Property ButtonBorderStyle() As UIElementBorderStyle
		Get
			Return Me._buttonBorderStyle
		End Get

		Set(ByVal value As UIElementBorderStyle)
			' Assigning the current value returns early, without validating or notifying.
			If Me._buttonBorderStyle = value Then
				Return
			End If

			If Not [Enum].IsDefined(GetType(Infragistics.Win.UIElementBorderStyle), value) Then
				Throw New ArgumentException(SR.GetString("LE_ArgumentException_163"))
			End If

			Me._buttonBorderStyle = value

			Me.NotifyPropChange(PropertyIds.BorderStyle, Nothing)
		End Set
	End Property

	''' <summary>
	''' Indicates whether the property values should be serialized
	''' </summary>
	Public Function ShouldSerializeButtonBorderStyle() As Boolean
		Return Me._buttonBorderStyle <> UIElementBorderStyle.Default
	End Function

	''' <summary>
	''' Resets the ButtonBorderStyle
	''' </summary>
	Public Sub ResetButtonBorderStyle()
		Me.ButtonBorderStyle = UIElementBorderStyle.Default
	End Sub

	''' <summary>
	''' Default resolves to Raised. This feeds the border thickness of column buttons in
	''' GetButtonSize.
	''' </summary>
	Friend ReadOnly Property ButtonBorderStyleResolved() As UIElementBorderStyle
		Get
			If Me.ButtonBorderStyle = UIElementBorderStyle.Default Then
				Return UIElementBorderStyle.Raised
			Else
				Return Me.ButtonBorderStyle
			End If
		End Get
	End Property

#Region "ISerializable implementation"

	''' <summary>
	''' MarshalByValueComponent objects may implement this method to gain control of the process of serializing objects.
	''' </summary>
	Private Sub ISerializable_GetObjectData(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext) Implements System.Runtime.Serialization.ISerializable.GetObjectData
		' Stamps the assembly name into the stream so the type is looked up in that assembly
		' when read back.
		info.AssemblyName = "Infragistics.Win.UltraWinGrid"

#Region "Serialize GroupByBox"

		' Serialize the base class
		'
		Me.GetObjectData(info, context)

#Region "Subobjects"

		' Serialize the appearance holders if they are not default.
		' 
		If Me.ShouldSerializeBandLabelAppearance() Then
			' Only non-default values are written. On load, a missing entry leaves the field
			' at its default.
			info.AddValue("BandLabelAppearance", Me.bandLabelAppearanceHolder)
		End If

		If Me.ShouldSerializePromptAppearance() Then
			info.AddValue("PromptAppearance", Me.promptAppearanceHolder)
		End If

#End Region ' Subobjects

#Region "Own Properties"

		' Serialize the bandLabelBorderStyle property
		'
		If Me.ShouldSerializeBandLabelBorderStyle() Then
			info.AddValue("BandLabelBorderStyle", CObj(Me._bandLabelBorderStyle))
		End If

		' Serialize the showBandLabels property
		'
		If Me.ShouldSerializeShowBandLabels() Then
			info.AddValue("ShowBandLabels", CObj(Me._showBandLabels))
		End If

		If Me.ShouldSerializeButtonBorderStyle() Then
			info.AddValue("ButtonBorderStyle", CObj(Me.ButtonBorderStyle))
		End If

		If Me.ShouldSerializeStyle() Then
			info.AddValue("Style", CObj(Me.Style))
		End If

#End Region ' Own Properties

#End Region ' Serialize GroupByBox

	End Sub


	''' <summary>
	''' Special constructor used to deserialize the object's data.
	''' </summary>
	Private Sub New(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)
		' Entries are assigned to fields, not properties, so no validation runs and no
		' notifications fire. Names not listed are ignored. Holders loaded here get no
		' SubObjectPropChanged handler in this constructor, and OnInitLayout attaches the band
		' label holder to the layout's appearances.
		MyBase.New(info, context)

#Region "Deserialize GroupByBox"

		' Walk thru the serialization info data loading into fields (and not
		' properties)
		'
		For Each entry As System.Runtime.Serialization.SerializationEntry In info
			Select Case entry.Name

				Case "BandLabelAppearance"
					Me.bandLabelAppearanceHolder = DirectCast(Infragistics.Shared.Serialization.Utils.DeserializeProperty(entry, GetType(Infragistics.Win.AppearanceHolder), Nothing), Infragistics.Win.AppearanceHolder)

				Case "PromptAppearance"
					Me.promptAppearanceHolder = DirectCast(Infragistics.Shared.Serialization.Utils.DeserializeProperty(entry, GetType(Infragistics.Win.AppearanceHolder), Nothing), Infragistics.Win.AppearanceHolder)

				Case "BandLabelBorderStyle"
					Me._bandLabelBorderStyle = DirectCast(Infragistics.Shared.Serialization.Utils.DeserializeProperty(entry, GetType(UIElementBorderStyle), Me._bandLabelBorderStyle), UIElementBorderStyle)

				Case "ShowBandLabels"
					Me._showBandLabels = DirectCast(Infragistics.Shared.Serialization.Utils.DeserializeProperty(entry, GetType(Infragistics.Win.UltraWinGrid.ShowBandLabels), Me._showBandLabels), ShowBandLabels)

				Case "ButtonBorderStyle"
					Me._buttonBorderStyle = DirectCast(Infragistics.Shared.Serialization.Utils.DeserializeProperty( _
						entry, GetType(UIElementBorderStyle), Me._buttonBorderStyle), UIElementBorderStyle)

				Case "Style"
					Me._style = DirectCast(Infragistics.Shared.Serialization.Utils.DeserializeProperty( _
						entry, GetType(GroupByBoxStyle), Me._style), GroupByBoxStyle)

			End Select
		Next

#End Region ' Deserialize GroupByBox

	End Sub
#End Region

	Friend Overrides Sub OnInitLayout()
		If Me.Layout Is Nothing Then
			Return
		End If

		' Attaches an existing band label holder to the layout's appearances, as happens after
		' deserialization. The prompt holder is attached lazily by its property getter.
		If Me.bandLabelAppearanceHolder IsNot Nothing Then
			Me.bandLabelAppearanceHolder.Collection = Me.Layout.Appearances
		End If

		MyBase.OnInitLayout()
	End Sub

End Class
