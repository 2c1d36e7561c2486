' Summary footer for one rows collection, which is held as the element's primary context.
' PositionChildElements lays out its children from top to bottom: a caption when the band shows
' one, a fixed summary area when fixed summaries exist, and a free-form area when free-form
' summaries exist. Each child takes its slice of a shrinking rectangle and overlaps borders with
' its neighbours and with the footer wherever the layout allows merging. The footer also answers
' context requests for the summary values, resolves its appearance and border style, and stops
' descendant searches aimed at other rows, cells or summary values.
#Region "Imports"
Imports System.Drawing
Imports Infragistics.Win
Imports Infragistics.[Shared]
#End Region ' Imports

#Region "SummaryFooterUIElement class"
''' <summary>
''' UI Element for the summary footers.
''' </summary>
Public Class SummaryFooterUIElement
    Inherits UIElement

#Region "Constructor"

    ' ----------------------------------------------------------------------------
    ''' <summary>
    ''' Creates a new instance of the SummaryFooterUIElement class.
    ''' </summary>
    ''' <param name="parent">Parent UIElement</param>
    ''' <param name="rows">The RowsCollection for the UIElement</param>
    Public Sub New(ByVal parent As UIElement, ByVal rows As RowsCollection)
        MyBase.New(parent)

        ' Nothing rows is rejected because the members here read the rows through PrimaryContext.
        If Nothing Is rows Then
            Throw New ArgumentNullException(SR.GetString("LE_ArgumentNullException_342"), SR.GetString("LE_ArgumentNullException_343"))
        End If

        Me.Initialize(rows)
    End Sub

#End Region ' Constructor

#Region "Initialize"

    ' ----------------------------------------------------------------------------
    Friend Sub Initialize(ByVal rows As RowsCollection)
        ' The rows become the primary context; Initialize also lets an existing footer be pointed
        ' at a different rows collection.
        Me.PrimaryContext = rows
    End Sub

#End Region ' Initialize

#Region "Rows"

    ' ----------------------------------------------------------------------------
    Friend ReadOnly Property Rows() As RowsCollection
        Get
            Return CType(Me.PrimaryContext, RowsCollection)
        End Get
    End Property

#End Region ' Rows

#Region "SummaryValues"

    ' ----------------------------------------------------------------------------
    Friend ReadOnly Property SummaryValues() As SummaryValuesCollection
        Get
            Dim currentRows As RowsCollection = Me.Rows

            ' With no rows there are no summary values to report.
            If Nothing Is currentRows Then
                Return Nothing
            End If

            Return currentRows.SummaryValues
        End Get
    End Property

#End Region ' SummaryValues

#Region "GetContext"

    ' ----------------------------------------------------------------------------
    ''' <summary>
    ''' Returns the contextObject for the type.
    ''' </summary>
    ''' <param name="type">the type of object to return</param>
    ''' <param name="checkParentElementContexts"></param>
    ''' <returns>contextObject</returns>
    Public Overrides Function GetContext(ByVal type As System.Type, ByVal checkParentElementContexts As Boolean) As Object
        ' Requests for summary values are answered from this footer's rows instead of the base
        ' lookup, so elements asking through the context chain get this footer's values.
        If type Is GetType(SummaryValuesCollection) Then
            If Nothing Is Me.Rows Then
                Return Nothing
            End If

            Return Me.Rows.SummaryValues
        End If

        ' Every other type goes through the normal lookup.
        Return MyBase.GetContext(type, checkParentElementContexts)
    End Function

#End Region ' GetContext

#Region "ContinueDescendantSearch"

    ' ----------------------------------------------------------------------------
    ''' <summary>
    ''' Called prior to searching descendants for a particular
    ''' type and a set of context references. This override will return false if the PrimaryContext
    ''' is contained in the contexts and the type has been found. This serves the purpose of 
    ''' continuing a search only if the search type is somewhere closer to the PrimaryContext 
    ''' in the chain of experiences and context references.
    ''' The reason being the elements built off of it inherit from the PrimaryContext.
    ''' </summary>
    ''' <param name="type">The Type of the object being searched for</param>
    ''' <param name="contexts">Array of context references.</param>
    ''' <returns>
    ''' True if the searched type and primary context differ
    ''' or if searched type has not been found
    ''' </returns>
    Protected Overrides Function ContinueDescendantSearch(ByVal type As System.Type, ByVal contexts As Object()) As Boolean

        ' A search continues into this footer only when its contexts do not conflict with it. Rows
        ' and cells are not found under a footer, and a different summary values collection, or a
        ' different object of the primary context's type, points to another footer. Example:
        ' contexts holding a RowsCollection other than this footer's return False; Nothing
        ' contexts return True.
        If Not contexts Is Nothing Then
            Dim context As Object = Me.PrimaryContext
            ' With no primary context the type stays Nothing, and the type test below never
            ' matches.
            Dim primaryContextType As System.Type = If(Not context Is Nothing, context.GetType(), Nothing)

            For i As Integer = 0 To contexts.Length - 1
                Dim testContext As Object = contexts(i)
                If Not testContext Is Nothing Then
                    If TypeOf testContext Is UltraGridRow OrElse TypeOf testContext Is UltraGridCell Then
                        Return False
                    End If

                    Dim testType As System.Type = testContext.GetType()

                    If testType Is GetType(SummaryValuesCollection) AndAlso _
                        Not testContext Is Me.SummaryValues Then
                        Return False
                    End If

                    If testType Is primaryContextType AndAlso _
                        Not testContext Is context Then
                        Return False
                    End If

                End If
            Next
        End If

        Return True
    End Function

#End Region ' ContinueDescendantSearch

#Region "InitAppearance"

    ' ----------------------------------------------------------------------------
    ''' <summary>
    ''' Called to initialize appearance of the UIElement
    ''' </summary>
    ''' <param name="appearance"></param>
    ''' <param name="requestedProps"></param>
    Protected Overrides Sub InitAppearance(ByRef appearance As AppearanceData, ByRef requestedProps As AppearancePropFlags)
        If Not Me.SummaryValues Is Nothing Then
            ' Appearance comes from the summary values; without them nothing is resolved.
            Me.SummaryValues.ResolveSummaryFooterAppearance(appearance, requestedProps)
        End If
    End Sub
#End Region ' InitAppearance

#Region "BorderStyle"

    ' ----------------------------------------------------------------------------
    ''' <summary>
    ''' Returns the UIElementBorderStyle for the UIElement
    ''' </summary>
    Public Overrides ReadOnly Property BorderStyle() As UIElementBorderStyle
        Get
            ' The border style comes from the band's resolved summary footer setting.
            Return Me.Rows.Band.BorderStyleSummaryFooterResolved
        End Get
    End Property

#End Region ' BorderStyle

#Region "PositionChildElements"

    ' ----------------------------------------------------------------------------
    ''' <summary>
    ''' PositionChildElements
    ''' </summary>
    Protected Overrides Sub PositionChildElements()
        ' Children are detached so the layout can be rebuilt, and old children that are not reused
        ' are cleared at the end.
        Dim oldElements As UIElementsCollection = Me.childElementsCollection
        Me.childElementsCollection = Nothing

        Dim footerRows As RowsCollection = Me.Rows

        If Nothing Is footerRows Then
            Return
        End If

        Dim band As UltraGridBand = footerRows.Band

        ' Missing summaries or summary values leave the footer with no children.
        If False = band.HasSummaries Then
            Return
        End If

        Dim footerSummaryValues As SummaryValuesCollection = footerRows.SummaryValues

        If Nothing Is footerSummaryValues Then
            Return
        End If

        Dim summaries As SummarySettingsCollection = band.Summaries

        Dim showCaption As Boolean = band.SummaryFooterCaptionVisibleResolved
        ' These flags decide which children are created and how borders are shared between them.
        Dim hasFixedRows As Boolean = summaries.HasFixedSummaries
        Dim hasFreeForm As Boolean = summaries.HasFreeFormSummaries

        ' remainingRect shrinks from the top as each child takes its slice.
        Dim remainingRect As Rectangle = Me.RectInsideBorders

        ' Position the summary footer caption (if necessary)
        If showCaption Then
            Dim captionAreaHeight As Integer = footerSummaryValues.GetCaptionAreaHeight()

            Dim captionElem As SummaryFooterCaptionUIElement = _
                CType(UIElement.ExtractExistingElement(oldElements, GetType(SummaryFooterCaptionUIElement), True), SummaryFooterCaptionUIElement)

            If Nothing Is captionElem Then
                captionElem = New SummaryFooterCaptionUIElement(Me)
            End If

            Dim captionElemBounds As Rectangle = remainingRect
            captionElemBounds.Height = captionAreaHeight

            ' When footer and caption borders can merge, the caption is moved up and widened by
            ' one border on each side so its borders overlap the footer's. Its height grows by one
            ' border to cover the shift, and by one more when no summary area follows, so its
            ' bottom border overlaps too. Example: thickness 1, an inner top of 100 and a caption
            ' height of 18 give the caption Y 99 and height 19, or 20 with nothing below.
            If band.Layout.CanMergeAdjacentBorders(band.BorderStyleSummaryFooterResolved) AndAlso _
                band.Layout.CanMergeAdjacentBorders(band.BorderStyleSummaryFooterCaptionResolved) Then
                Dim borderSize As Integer = band.Layout.GetBorderThickness(band.BorderStyleSummaryFooterResolved)

                remainingRect.Y -= borderSize
                remainingRect.Height += borderSize

                captionAreaHeight += borderSize

                If Not hasFixedRows AndAlso Not hasFreeForm Then
                    captionAreaHeight += borderSize
                End If

                captionElemBounds.Y = remainingRect.Y
                captionElemBounds.Height = captionAreaHeight
                captionElemBounds.X -= borderSize
                captionElemBounds.Width += (2 * borderSize)
            End If

            ' Height is computed before Y changes because Bottom depends on Y.
            remainingRect.Height = remainingRect.Bottom - captionElemBounds.Bottom
            remainingRect.Y = captionElemBounds.Bottom

            captionElem.Rect = captionElemBounds
            Me.ChildElements.Add(captionElem)
        End If

        ' The summary areas are widened by one value border on each side and grown at the bottom
        ' so their outer borders overlap the footer's; without a caption, their top also moves up
        ' into the footer border.
        If band.Layout.CanMergeAdjacentBorders(band.BorderStyleSummaryFooterResolved, band.BorderStyleSummaryValueResolved) Then
            Dim borderSize As Integer = band.Layout.GetBorderThickness(band.BorderStyleSummaryValueResolved)

            remainingRect.X -= borderSize
            remainingRect.Width += (2 * borderSize)

            If Not showCaption Then
                remainingRect.Y -= borderSize
                remainingRect.Height += borderSize
            End If

            remainingRect.Height += borderSize
        End If

        ' If both the caption and the summaries are visible and consecutive then
        ' let their adjacent borders overlap
        If showCaption AndAlso _
            band.Layout.CanMergeAdjacentBorders(band.BorderStyleSummaryFooterCaptionResolved, band.BorderStyleSummaryValueResolved) Then
            ' Example: a value border thickness of 1 moves the summaries up one pixel onto the
            ' caption's bottom border.
            Dim borderSize As Integer = band.Layout.GetBorderThickness(band.BorderStyleSummaryValueResolved)
            remainingRect.Y -= borderSize
            remainingRect.Height += borderSize
        End If

        If hasFixedRows Then
            ' This height is used for the fixed area only when free-form summaries follow it.
            Dim fixedAreaHeight As Integer = footerSummaryValues.GetFixedFooterAreaHeight()

            Dim fixedSummaryAreaElem As FixedSummaryAreaUIElement = _
                CType(UIElement.ExtractExistingElement(oldElements, GetType(FixedSummaryAreaUIElement), True), FixedSummaryAreaUIElement)

            If Nothing Is fixedSummaryAreaElem Then
                fixedSummaryAreaElem = New FixedSummaryAreaUIElement(Me)
            End If

            Dim fixedAreaRect As Rectangle = remainingRect

            ' With no free-form area, the fixed area takes all the remaining height.
            If Not hasFreeForm Then
                fixedAreaHeight = remainingRect.Height
            End If

            fixedAreaRect.Height = fixedAreaHeight
            ' The remaining space starts under the fixed area.
            remainingRect.Height = remainingRect.Bottom - fixedAreaRect.Bottom
            remainingRect.Y = fixedAreaRect.Bottom
            fixedSummaryAreaElem.Rect = fixedAreaRect

            Me.ChildElements.Add(fixedSummaryAreaElem)
        End If

        If hasFreeForm Then
            Dim freeFormAreaElem As FreeFormSummaryAreaUIElement = _
                CType(UIElement.ExtractExistingElement(oldElements, GetType(FreeFormSummaryAreaUIElement), True), FreeFormSummaryAreaUIElement)

            If Nothing Is freeFormAreaElem Then
                freeFormAreaElem = New FreeFormSummaryAreaUIElement(Me)
            End If

            ' The free-form area moves up one value border to overlap the fixed area's bottom
            ' border.
            If hasFixedRows AndAlso _
                band.Layout.CanMergeAdjacentBorders(band.BorderStyleSummaryValueResolved) Then
                Dim borderSize As Integer = band.Layout.GetBorderThickness(band.BorderStyleSummaryValueResolved)
                remainingRect.Y -= borderSize
                remainingRect.Height += borderSize
            End If

            ' The free-form area takes whatever height is left.
            freeFormAreaElem.Rect = remainingRect

            Me.ChildElements.Add(freeFormAreaElem)
        End If

        ' Old children that were not reused are dropped.
        If Not oldElements Is Nothing Then
            oldElements.Clear()
        End If
    End Sub

#End Region ' PositionChildElements
End Class
#End Region ' SummaryFooterUIElement class
