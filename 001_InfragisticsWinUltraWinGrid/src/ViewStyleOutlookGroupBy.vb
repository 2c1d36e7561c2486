''' <summary>
''' Outlook-style group-by on the vertical layout. Child bands sit under their parent band,
''' shifted by the group-by indent, and rows draw long parent connectors.
''' </summary>
Friend Class ViewStyleOutlookGroupBy
    Inherits ViewStyleVertical

    Friend Sub New(ByVal layout As UltraGridLayout)
        MyBase.New(layout)
    End Sub

    Friend Overrides ReadOnly Property IsOutlookGroupBy() As Boolean
        Get
            Return True
        End Get
    End Property

    ''' <summary>
    ''' Example: parent origin 20, parent pre-row 15, group-by indent 30 gives 20 + 15 + 30 =
    ''' 65.
    ''' </summary>
    Friend Overrides Sub AdjustBandOrigin(ByVal band As UltraGridBand, ByVal priorBand As UltraGridBand, ByRef origin As Integer)
        If Nothing IsNot band.ParentBand Then
            ' In outlook group by mode, the origin of a child band is based on the origin
            ' of the parent band. This is so that the child band is placed under the parent band.
            ' 
            origin = CType(band.ParentBand.GetOrigin() + band.ParentBand.PreRowAreaExtent, Integer)
        Else
            origin = 0
        End If

        Dim groupByRowIndent As Int32 = 0
        If band.HasGroupBySortColumns Then
            groupByRowIndent = CalculateGroupByIndent(band)
        End If

        origin += groupByRowIndent
    End Sub

    Friend Overrides Sub AdjustExclusiveMetrics(ByVal csr As ColScrollRegion, ByVal header As HeaderBase, ByVal priorHeader As HeaderBase)
        Dim origin As Int32 = 0

        ' Only the sum of pre-row and row selector width is halved, using integer division;
        ' the parent origin is added in full. Example: indent 30, origin 20, (15 + 10) \ 2 =
        ' 12 gives 62.
        If header.FirstItem Then
            Dim indent As Int32 = CalculateGroupByIndent(header.Band)

            If Nothing IsNot header.Band.ParentBand Then
                indent += header.Band.ParentBand.GetOrigin() + (header.Band.ParentBand.PreRowAreaExtent + header.Band.RowSelectorWidthResolved) \ 2
            End If

            origin += indent
        ElseIf Nothing IsNot priorHeader Then
            origin += priorHeader.Extent + priorHeader.Origin
        End If

        Me.SetExclusiveMetrics(header, origin)
    End Sub

    Protected Overrides Sub OrientVisibleRowForward(ByRef context As VisibleRowFetchRowContext, ByVal visibleRow As VisibleRow)
        ' First row of a forward fill sits at the scroll offset with tier 0; tiers then count
        ' up.
        If context.lastRowInserted Is Nothing Then
            visibleRow.Tier = 0
            visibleRow.SetTop(context.rowScrollRegion.ScrollOffset)
            ' The group by row does not have a header.
            visibleRow.HasHeader = Not (TypeOf visibleRow.Row Is UltraGridGroupByRow)
            visibleRow.PostRowSpacing = 0

            ' The logic in CalculateRowSpecialFlags relies on LastRowInserted. So we should 
            ' pass in lastRowInserted instead of the current visibleRow.
            visibleRow.SpecialFlags = CalculateRowSpecialFlags(visibleRow, context.lastRowInserted)
        Else
            visibleRow.Tier = context.lastRowInserted.Tier + 1

            Dim parentIsSameAsLastInsertedRowParent As Boolean = (visibleRow.Band Is context.lastRowInserted.Band)
            ' A header appears when the band or parent row changes from the previous row.
            ' Group-by rows never get one.
            visibleRow.HasHeader = Not (TypeOf visibleRow.Row Is UltraGridGroupByRow) AndAlso (Not parentIsSameAsLastInsertedRowParent OrElse visibleRow.Row.ParentRow IsNot context.lastRowInserted.Row.ParentRow)

            ' Spacing goes on the previous row. Before a new header, it is skipped only when
            ' the previous row is this row's group-by parent. Without a header, it applies
            ' only when the previous row is this row's non-group-by parent.
            Dim postRowSpacing As Integer = 0
            If visibleRow.HasHeader Then
                If Not TypeOf context.lastRowInserted.Row Is UltraGridGroupByRow OrElse Not context.lastRowInserted.Row Is visibleRow.Row.ParentRow Then
                    postRowSpacing = Me.Layout.InterBandSpacing
                End If
            Else
                If Not TypeOf context.lastRowInserted.Row Is UltraGridGroupByRow AndAlso context.lastRowInserted.Row Is visibleRow.Row.ParentRow Then
                    postRowSpacing = Me.Layout.InterBandSpacing
                End If
            End If

            context.lastRowInserted.PostRowSpacing = postRowSpacing

            ' Requires the previous row's PostRowSpacing to be set first. Example: top 100,
            ' height 40, spacing 5 gives 145.
            visibleRow.SetTop(context.lastRowInserted.GetTop + context.lastRowInserted.GetTotalHeight + context.lastRowInserted.PostRowSpacing)

            ' Set the next or prev sibling for new rows.
            '
            Me.SetNextCrossBandSibling(context, visibleRow)

            ' Orient the special flags member.
            ' The logic in CalculateRowSpecialFlags relies on LastRowInserted.
            ' So we should pass in lastRowInserted instead of the current visibleRow.
            visibleRow.SpecialFlags = CalculateRowSpecialFlags(visibleRow, context.lastRowInserted)
        End If
    End Sub

    Protected Overrides Sub OrientVisibleRowBackward(ByRef context As VisibleRowFetchRowContext, ByVal visibleRow As VisibleRow)
        If context.lastRowInserted Is Nothing Then
            ' Backward fill starts at tier 5000 so tiers can count down while staying ordered.
            visibleRow.Tier = 5000

            ' Bottom-aligned to the region. Header space reaching past the top snaps the row
            ' back to the scroll offset.
            visibleRow.SetTop(context.rowScrollRegion.Extent - visibleRow.GetTotalHeight())

            ' If pushing up the row brings in an additional header, pull the row down
            ' to the scroll offset.
            '
            If visibleRow.Band.GetTotalHeaderHeight >= visibleRow.GetTop + context.rowScrollRegion.ScrollOffset Then
                visibleRow.SetTop(context.rowScrollRegion.ScrollOffset)
            End If

            ' Set this flag to be true if the row aligns with the top of the band header
            ' area. You cannot do this check up in the CalculateRowSpecialFlags function
            ' since lastRowInserted is not available up there.                
            visibleRow.HasHeader = 0 >= visibleRow.GetTop
            visibleRow.PostRowSpacing = 0
        Else
            visibleRow.Tier = context.lastRowInserted.Tier - 1

            Dim parentIsSameAsLastInsertedRowParent As Boolean = (visibleRow.Band Is context.lastRowInserted.Band)
            ' The row below gets its header now that its upper neighbour is known. Its top
            ' moves up by the header height so its body stays in place.
            context.lastRowInserted.HasHeader = Not (TypeOf context.lastRowInserted.Row Is UltraGridGroupByRow) AndAlso (Not parentIsSameAsLastInsertedRowParent OrElse visibleRow.Row.ParentRow IsNot context.lastRowInserted.Row.ParentRow)

            If context.lastRowInserted.HasHeader Then
                context.lastRowInserted.SetTop(context.lastRowInserted.GetTop - context.lastRowInserted.Band.GetTotalHeaderHeight)
            End If

            ' Mirrors the forward rules, but the spacing belongs to this upper row.
            Dim postRowSpacing As Integer = 0
            If context.lastRowInserted.HasHeader Then
                If Not TypeOf visibleRow.Row Is UltraGridGroupByRow OrElse context.lastRowInserted.Row.ParentRow IsNot visibleRow.Row Then
                    postRowSpacing = Me.Layout.InterBandSpacing
                End If
            Else
                If Not TypeOf visibleRow.Row Is UltraGridGroupByRow AndAlso context.lastRowInserted.Row.ParentRow Is visibleRow.Row Then
                    postRowSpacing = Me.Layout.InterBandSpacing
                End If
            End If

            visibleRow.PostRowSpacing = postRowSpacing

            ' Example: row below at 200, this height 40, spacing 5 gives 155.
            visibleRow.SetTop(context.lastRowInserted.GetTop - (visibleRow.GetTotalHeight + visibleRow.PostRowSpacing))

            ' When scrolling backwards you need to check if the additional header gets
            ' pulled in. In that case set this flag to be true if the row aligns with
            ' the top of the band header area.
            '
            If 0 >= (visibleRow.GetTop + context.rowScrollRegion.ScrollOffset) Then
                visibleRow.SetTop(context.rowScrollRegion.ScrollOffset)
                visibleRow.HasHeader = True
            Else
                visibleRow.HasHeader = False
            End If
        End If
    End Sub

    Protected Overrides Function CalculateRowSpecialFlags(ByVal visibleRow As VisibleRow, ByVal lastVisibleRow As VisibleRow) As ViewStyleSpecialFlags
        Dim retFlags As ViewStyleSpecialFlags = MyBase.CalculateRowSpecialFlags(visibleRow, lastVisibleRow)

        ' OutlookGroupBy style does not use the short parent connector under the band
        ' header. It uses a long line throughout the tree.
        '
        retFlags = retFlags And Not CType(ViewStyleSpecialFlags.DrawShortParentConnector, ViewStyleSpecialFlags)
        retFlags = retFlags Or ViewStyleSpecialFlags.DrawLongParentConnector

        Return retFlags
    End Function

    ' Distinguishes between the Excel style group by and the Outlook style group by
    ' in the group by row style.
    ' 
    Friend Overrides ReadOnly Property SupportsGroupByRows() As Boolean
        Get
            Return True
        End Get
    End Property

End Class
