Imports System.ComponentModel
Imports Infragistics.Shared
Imports System.Windows.Forms

' View style for Outlook Group By with a single band.
' 
Friend Class ViewStyleOutlookGroupBySingle
    Inherits ViewStyleSingle

    Friend Sub New(ByVal layout As UltraGridLayout)
        MyBase.New(layout)
    End Sub

    Friend Overrides ReadOnly Property IsOutlookGroupBy() As Boolean
        Get
            Return True
        End Get
    End Property

''' <summary>
''' Last only with no later sibling and no expanded children, and no ancestor may have a
''' later sibling.
''' </summary>
Friend Overrides Function IsLastRow(ByVal row As UltraGridRow) As Boolean
If row.HasNextSibling(False, True) Then
Return False
End If

' When groupby is turned on, a row can simultaneously be a sibling and child of itself
' (ancestor) which is the case with group by rows.
'
If row.Expanded AndAlso row.HasChild(True) Then
Return False
End If

Do While Not row.ParentRow Is Nothing
' If the row's parent has a next sibling then the row is not the last row.
'
If row.ParentRow.HasNextSibling(False, True) Then
	Return False
End If

row = row.ParentRow
Loop

Return True
End Function

Friend Overrides Sub AdjustExclusiveMetrics(ByVal csr As ColScrollRegion, ByVal header As HeaderBase, ByVal priorHeader As HeaderBase)
Dim origin As Int32

' Use the prior header to offset this header. Otherwise the rounding errors will
' build up causing the header to start to be drawn wider than necessary.
'
If Not priorHeader Is Nothing Then
origin = priorHeader.Extent + priorHeader.Origin
Else
' The first header starts at the group-by indent instead of 0.
origin = Me.CalculateGroupByIndent(header.Band)
End If

Me.SetExclusiveMetrics(header, origin)
End Sub

Friend Overrides Sub AdjustBandOrigin(ByVal band As UltraGridBand, ByVal priorBand As UltraGridBand, ByRef origin As Integer)
' In outlook group by mode, always set the origin to 0 because we display
' headers under each other.
' 
origin = 0

Dim groupByRowIndent As Int32 = 0
If band.HasGroupBySortColumns Then
groupByRowIndent = CalculateGroupByIndent(band)
End If

origin += groupByRowIndent
End Sub

' Distinguishes between the Excel style group by and the Outlook style group by
' in the group by row style.
' 
Friend Overrides ReadOnly Property SupportsGroupByRows() As Boolean
Get
Return True
End Get
End Property

End Class
