Imports Infragistics.Win
Imports System.Windows.Forms

Friend Class ViewStyleSingle
    Inherits ViewStyleBase

    Friend Sub New(ByVal layout As UltraGridLayout)
        MyBase.New(layout)
    End Sub

    ''' <summary>
    ''' Only group-by rows get child rows in this view; ordinary rows always return False.
    ''' </summary>
    Protected Overrides Function AddChildRows(ByRef context As VisibleRowFetchRowContext, ByVal parentVisibleRow As VisibleRow, ByVal childBand As UltraGridBand) As Boolean

If Not TypeOf parentVisibleRow.Row Is UltraGridGroupByRow Then Return False

' Pass along Nothing instead of the parameter childBand because if we pass along
' the child band then the child rows are not generated because they are obviously
' not ancestors of the parent group by row. We will just pass along Nothing in
' order to generate all the child rows.
'
Return MyBase.AddChildRows(context, parentVisibleRow, Nothing)
End Function

''' <summary>
''' Headers are cleared first, so a False result leaves the list empty. Only the first
''' non-hidden band gets headers.
''' </summary>
Friend Overrides Function RecreateHeaderList(ByVal csr As ColScrollRegion) As Boolean
' Remove the visible headers.
'
csr.VisibleHeaders.InternalClear()

If csr.Layout.Bands.Count < 1 Then
Return False
End If

Dim bandIndex As Int32

For bandIndex = 0 To csr.Layout.Bands.Count - 1
If Not csr.Layout.Bands(bandIndex).HiddenResolved Then
	Me.AddBandHeaders(csr, csr.Layout.Bands(bandIndex))
	Return True
End If
Next bandIndex

Return False
End Function

End Class
