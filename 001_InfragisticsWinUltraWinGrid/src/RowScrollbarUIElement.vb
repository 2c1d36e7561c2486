' Represents the scroll bar of one row scroll region. After construction, initialize must be
' called: it stores the region, makes it the element's primary context and resets the bar from new
' scroll info. Until then, RowScrollRegion returns Nothing.
Option Strict On

#Region "Using directives"

Imports Infragistics.Win.UltraWinScrollBar

#End Region

Public Class RowScrollbarUIElement
    Inherits ScrollBarUIElement

    Friend Sub New(ByVal parent As UIElement, ByVal scrollInfo As Infragistics.Win.UltraWinScrollBar.ScrollBarInfo)
        MyBase.New(parent, scrollInfo)
    End Sub

    Friend Sub initialize(ByVal rowScrollRegion As RowScrollRegion, ByVal scrollInfo As Infragistics.Win.UltraWinScrollBar.ScrollBarInfo)
        Me.rowScrollRegionField = rowScrollRegion
        Me.PrimaryContext = rowScrollRegion
        Me.Reset(scrollInfo)
    End Sub

    Private rowScrollRegionField As RowScrollRegion

    Public ReadOnly Property RowScrollRegion() As RowScrollRegion
        Get
            Return rowScrollRegionField
        End Get
    End Property

End Class
