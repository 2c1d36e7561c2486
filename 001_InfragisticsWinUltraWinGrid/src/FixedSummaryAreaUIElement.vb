' Stacks one FixedSummaryLineUIElement per fixed summary line inside this area, top to bottom, and
' tags each with its zero-based line index. The rows and summary values are not stored here; they
' are looked up through the element context chain. PositionChildElements reads line heights from
' the summary values until it meets a non-positive height. Child elements from the previous layout
' are reused where possible, and leftovers are cleared at the end. The area paints no border and
' no background, so only its line children are visible.
#Region "Imports"
Imports System.Drawing
Imports Infragistics.Win
#End Region ' Imports

#Region "FixedSummaryAreaUIElement class"
''' <summary>
''' UI Element responsible for holding the FixedSummaryLineUIElements.
''' </summary>
Public Class FixedSummaryAreaUIElement
    Inherits UIElement

#Region "Constructor"

    ' ----------------------------------------------------------------------------
    Friend Sub New(ByVal parent As UIElement)
        MyBase.New(parent)
    End Sub

#End Region ' Constructor

#Region "Rows"

    ' ----------------------------------------------------------------------------
    Private ReadOnly Property Rows() As RowsCollection
        Get
            ' The True argument lets the lookup fall back to ancestor elements, which matters
            ' because this element sets no context of its own.
            Return CType(Me.GetContext(GetType(RowsCollection), True), RowsCollection)
        End Get
    End Property

#End Region ' Rows

#Region "SummaryValues"

    ' ----------------------------------------------------------------------------
    Friend ReadOnly Property SummaryValues() As SummaryValuesCollection
        Get
            Return CType(Me.GetContext(GetType(SummaryValuesCollection), True), SummaryValuesCollection)
        End Get
    End Property

#End Region ' SummaryValues

#Region "InitAppearance"

    ' ----------------------------------------------------------------------------
    ''' <summary>
    ''' Called to initialize appearance of the UIElement
    ''' </summary>
    ''' <param name="appearance"></param>
    ''' <param name="requestedProps"></param>
    Protected Overrides Sub InitAppearance(ByRef appearance As AppearanceData, ByRef requestedProps As AppearancePropFlags)
    End Sub
#End Region ' InitAppearance

#Region "BorderStyle"

    ''' <summary>
    ''' Returns the border style of the element, which draws no borders.
    ''' </summary>
    Public Overrides ReadOnly Property BorderStyle() As UIElementBorderStyle
        Get
            Return UIElementBorderStyle.None
        End Get
    End Property

#End Region ' BorderStyle

#Region "DrawBackColor"

    ' ----------------------------------------------------------------------------
    ' Overriding this so we don't draw the background color for the area which houses
    ' the summary value elements
    Protected Overrides Sub DrawBackColor(ByRef drawParams As UIElementDrawParams)
    End Sub

#End Region ' DrawBackColor

#Region "PositionChildElements"

    ' ----------------------------------------------------------------------------
    ''' <summary>
    ''' PositionChildElements
    ''' </summary>
    Protected Overrides Sub PositionChildElements()
        ' The current children are detached so the lines can be rebuilt in order; setting the
        ' field to Nothing makes ChildElements start a fresh collection when the first line is
        ' added.
        Dim oldElements As UIElementsCollection = Me.childElementsCollection
        Me.childElementsCollection = Nothing

        Dim areaRows As RowsCollection = Me.Rows

        ' Without rows, and below without summaries or summary values, the area keeps no children.
        If Nothing Is areaRows Then
            Return
        End If

        Dim band As UltraGridBand = areaRows.Band

        If False = band.HasSummaries Then
            Return
        End If

        Dim summaries As SummarySettingsCollection = band.Summaries
        Dim areaSummaryValues As SummaryValuesCollection = areaRows.SummaryValues

        If Nothing Is areaSummaryValues Then
            Return
        End If

        Dim showCaption As Boolean = band.SummaryFooterCaptionVisibleResolved
        Dim hasFreeForm As Boolean = summaries.HasFreeFormSummaries

        ' remainingRect shrinks from the top as each line takes its slice.
        Dim remainingRect As Rectangle = Me.RectInsideBorders

        Dim fixedFooterIndex As Integer = 0

        While True
            Dim summaryLineHeight As Integer = areaSummaryValues.GetFixedSummaryLineHeight(fixedFooterIndex)

            ' The first index with a non-positive height ends the loop, so the number of lines is
            ' the number of leading positive heights.
            If summaryLineHeight <= 0 Then
                Exit While
            End If

            ' A line element from the previous layout is reused and re-initialized with the
            ' current index; a new one is made only when none is left to reuse.
            Dim fixedSummaryLineElem As FixedSummaryLineUIElement = _
                CType(UIElement.ExtractExistingElement(oldElements, _
                GetType(FixedSummaryLineUIElement), True), FixedSummaryLineUIElement)

            If Nothing Is fixedSummaryLineElem Then
                fixedSummaryLineElem = New FixedSummaryLineUIElement(Me, fixedFooterIndex)
            Else
                fixedSummaryLineElem.Initialize(fixedFooterIndex)
            End If

            Dim summaryLineBounds As Rectangle = remainingRect
            summaryLineBounds.Height = summaryLineHeight

            Dim isTopRow As Boolean = (0 = fixedFooterIndex)

            ' After the first line, when the value border style allows merging, the line is moved
            ' up and grown by one border thickness so its top border overlaps the bottom border of
            ' the line above. Example: thickness 1, a previous line ending at Y 40 and a height of
            ' 15 give bounds at Y 39 with height 16.
            If Not isTopRow AndAlso _
                band.Layout.CanMergeAdjacentBorders(band.BorderStyleSummaryValueResolved) Then
                Dim borderSize As Integer = band.Layout.GetBorderThickness(band.BorderStyleSummaryValueResolved)
                summaryLineBounds.Y -= borderSize
                summaryLineBounds.Height += borderSize
            End If

            ' Looking one index ahead tells whether this is the final line.
            Dim isLastRow As Boolean = (0 >= areaSummaryValues.GetFixedSummaryLineHeight(1 + fixedFooterIndex))

            If isLastRow Then
                ' The final line is stretched to the bottom of the area so no gap is left under
                ' it. Example: a remaining area from Y 60 to Y 80 and a line height of 15 give a
                ' last line of height 20.
                summaryLineBounds.Height = remainingRect.Bottom - summaryLineBounds.Top
            End If

            ' Height is computed before Y changes because Bottom depends on Y.
            remainingRect.Height = remainingRect.Bottom - summaryLineBounds.Bottom
            remainingRect.Y = summaryLineBounds.Bottom

            fixedSummaryLineElem.Rect = summaryLineBounds
            Me.ChildElements.Add(fixedSummaryLineElem)

            fixedFooterIndex += 1
        End While

        ' Elements from the old layout that were not reused are dropped.
        If Not oldElements Is Nothing Then
            oldElements.Clear()
        End If
    End Sub
#End Region ' PositionChildElements
End Class
#End Region ' FixedSummaryAreaUIElement class
