' Draws a small shaded arrow for a sort direction, centered in the element's rectangle, pointing
' up when ascending and down otherwise. The direction is set in the constructor or later through
' InitAscending, so a reused element can switch direction. Borders, focus, back color and image
' background are all suppressed, leaving only two sets of lines drawn over whatever the parent
' paints. DrawForeground builds fresh point arrays on every paint, picks one pair by direction and
' offsets them into place.
#Region "Imports"
Imports System.Drawing
Imports Infragistics.Win
#End Region ' Imports

#Region "SortIndicatorUIElement class"
''' <summary>
''' The sort indicator UI element class.
''' </summary>
Public Class SortIndicatorUIElement
    Inherits UIElement

#Region "Constants"
    ''' <summary>
    ''' Size of the box the arrow is centered in; every point used lies within 0 to 7 horizontally
    ''' and 0 to 6 vertically, so the shape fits inside it.
    ''' </summary>
    Friend Shared SORTIND_HEIGHT As Integer = 8
    Friend Shared SORTIND_WIDTH As Integer = 8
#End Region ' Constants

#Region "Private Variables"

    ''' <summary>
    ''' Picks which pair of point lists DrawForeground draws.
    ''' </summary>
    Private ascending As Boolean

#End Region ' Private Variables

#Region "Constructor"
    ''' <summary>
    ''' Constructor.
    ''' </summary>
    Public Sub New(ByVal parent As UIElement, ByVal ascending As Boolean)
        MyBase.New(parent)
        Me.ascending = ascending
    End Sub
#End Region ' Constructor

#Region "Ascending"

    ''' <summary>
    ''' Allows an existing element to be reused with a new direction instead of creating another.
    ''' </summary>
    Friend Sub InitAscending(ByVal ascending As Boolean)
        Me.ascending = ascending
    End Sub

#End Region ' Ascending

#Region "DrawBorders"
    Protected Overrides Sub DrawBorders(ByRef drawParams As UIElementDrawParams)
        ' draw no borders
    End Sub
#End Region ' DrawBorders

#Region "DrawFocus"
    ''' <summary>
    ''' Draws no focus rectangle.
    ''' </summary>
    Protected Overrides Sub DrawFocus(ByRef drawParams As UIElementDrawParams)
        ' draw no focus rectangle
    End Sub
#End Region ' DrawFocus

#Region "DrawBackColor"
    Protected Overrides Sub DrawBackColor(ByRef drawParams As UIElementDrawParams)
        ' don't draw a backcolor for sort indicators
        ' so they will be transparent	
    End Sub
#End Region ' DrawBackColor

#Region "DrawImageBackground"
    Protected Overrides Sub DrawImageBackground(ByRef drawParams As UIElementDrawParams)
        ' don't draw an image background for sort indicators
        ' so they will be transparent	
    End Sub
#End Region ' DrawImageBackground

#Region "DrawForeground"
    Protected Overrides Sub DrawForeground(ByRef drawParams As UIElementDrawParams)
        Dim r As Rectangle = Me.rectValue

        ' Integer division centers the 8 by 8 box. Example: a rect with Left 10 and Width 17 gives
        ' hpos = 10 + 9 \ 2 = 14. A rectangle smaller than 8 gives a negative offset, so the arrow
        ' extends past the element's edges.
        Dim vpos As Integer = r.Top + (r.Height - SORTIND_HEIGHT) \ 2
        Dim hpos As Integer = r.Left + (r.Width - SORTIND_WIDTH) \ 2

        Dim sortIndicatorWhitePoints As Point() = Nothing
        Dim sortIndicatorDarkGreyPoints As Point() = Nothing

#Region "Points for the white and grey pen"
        ' Left side of the upward arrow, climbing in steps from (0,5) to the apex at (3,0).
        Dim Points As Point() = New Point() {New Point(0, 5), _
                                             New Point(1, 5), _
                                             New Point(1, 3), _
                                             New Point(2, 3), _
                                             New Point(2, 1), _
                                             New Point(3, 1), _
                                             New Point(3, 0), _
                                             New Point(3, 1)}

        ' Top edge of the downward arrow, then its left side stepping down to the apex at (3,6).
        Dim points2 As Point() = New Point() {New Point(7, 0), _
                                              New Point(0, 0), _
                                              New Point(0, 1), _
                                              New Point(1, 1), _
                                              New Point(1, 3), _
                                              New Point(2, 3), _
                                              New Point(2, 5), _
                                              New Point(3, 5), _
                                              New Point(3, 6), _
                                              New Point(3, 5)}

        ' Bottom edge of the upward arrow, then its right side stepping up to (4,0).
        Dim points3 As Point() = New Point() {New Point(0, 6), _
                                              New Point(7, 6), _
                                              New Point(7, 5), _
                                              New Point(6, 5), _
                                              New Point(6, 3), _
                                              New Point(5, 3), _
                                              New Point(5, 1), _
                                              New Point(4, 1), _
                                              New Point(4, 0), _
                                              New Point(4, 1)}

        ' Right side of the downward arrow, stepping from (4,6) up to (7,1).
        Dim points4 As Point() = New Point() {New Point(4, 6), _
                                              New Point(4, 5), _
                                              New Point(5, 5), _
                                              New Point(5, 3), _
                                              New Point(6, 3), _
                                              New Point(6, 1), _
                                              New Point(7, 1), _
                                              New Point(6, 1)}

#End Region ' Points for the white and grey pen

        ' Ascending pairs the left side with the base and right side of the upward shape;
        ' descending uses the two halves of the downward shape.
        If (Me.ascending) Then
            sortIndicatorWhitePoints = Points
            sortIndicatorDarkGreyPoints = points3
        Else
            sortIndicatorWhitePoints = points2
            sortIndicatorDarkGreyPoints = points4
        End If

        Dim i As Integer

        ' The arrays are changed in place, and because they are rebuilt on each call, the offsets
        ' never accumulate across paints.
        For i = 0 To sortIndicatorWhitePoints.Length - 1
            sortIndicatorWhitePoints(i).X += hpos

            sortIndicatorWhitePoints(i).Y += vpos
        Next

        ' Both lists get the same offset so the two halves stay aligned.
        For i = 0 To sortIndicatorDarkGreyPoints.Length - 1
            sortIndicatorDarkGreyPoints(i).X += hpos

            sortIndicatorDarkGreyPoints(i).Y += vpos
        Next

        ' The first set is drawn with ControlDark and the second with ControlLightLight,
        ' giving the arrow a shaded outline. DrawLines draws each point list as an open
        ' line without joining it back to its first point.
        Dim indicatorPen As Pen = drawParams.GetPen(DrawCache.PenType.Color, SystemColors.ControlDark)
        drawParams.Graphics.DrawLines(indicatorPen, sortIndicatorWhitePoints)

        indicatorPen = drawParams.GetPen(DrawCache.PenType.Color, SystemColors.ControlLightLight)
        drawParams.Graphics.DrawLines(indicatorPen, sortIndicatorDarkGreyPoints)
    End Sub
#End Region ' DrawForeground
End Class
#End Region ' SortIndicatorUIElement class
