' Handles column width sizing that is kept in step across bands, a column's position, group and
' level, column swapping, the row filtering, summary and group-by settings, the shrinking of cell
' rectangles for borders and spacing, and picking a drop-down item from text. Columns whose widths
' are synchronized form a doubly linked list through prevLinkedColumn and nextLinkedColumn.
' GetSynchronizedCol walks that list after the layout validates it, and Synchronize,
' GetResizeRange and SynchColsOnWidthChange all start from its first item. Synchronize fixes
' origins through AdjustOriginDuringColSynch before measuring right edges, then passes each
' column's distance from a shared target edge to AdjustWidthDuringColSynch. Width changes and
' swaps with events are wrapped in cancelable BeforeColPosChanged and AfterColPosChanged events,
' using clones whose CloneData holds the proposed values.
Imports System.ComponentModel
Imports Infragistics.Shared

Partial Public Class UltraGridColumn
    Inherits Infragistics.Shared.KeyedSubObjectBase
    Implements System.Runtime.Serialization.ISerializable, IValueListsCollectionProvider

#Region "Private Fields"

    ' This field is only here for serialization backwards-compatibility.

    ' appearance holder for Cell appearance

    ' ValueList object attached to this column

    Private _groupId As Integer

#End Region ' Private Fields

#Region "Width"

    ''' <summary>
    ''' Applies a width delta, already applied to this column, to the other columns in its
    ''' synchronized list. Each affected column is clamped at its MinWidthActual but not at its
    ''' maximum, and is then marked as explicitly sized. Example: a delta of +10 takes a 60-pixel
    ''' column to 70; a delta of -50 on a column with minimum 20 gives 20 rather than 10.
    ''' </summary>
    Friend Sub SynchColsOnWidthChange(deltaWidth As Integer, includeSameBandColumns As Boolean)
        ' A zero delta would change nothing, so the walk is skipped.
        If deltaWidth = 0 Then
            Return
        End If

        ' Starting at the head of the list visits every member, wherever this column sits in it;
        ' outside display and print layouts this is Nothing and the loop never runs.
        Dim firstCol As UltraGridColumn = Me.GetSynchronizedCol(NavigateType.First)

        ' walk all the synchronized columns starting with the first one
        Dim col As UltraGridColumn = firstCol
        While col IsNot Nothing
            ' ignore this column since it has already been adjusted
            If Me IsNot col Then
                ' if includeSameBandColumns is true then we want to adjust all cols
                ' including other colums in the same band as this column. If it is
                ' false, then we only want to adjust columns in other bands.
                If includeSameBandColumns OrElse Me.Band IsNot col.Band Then
                    ' The field is written directly rather than through SetWidth, so no events or
                    ' property notifications fire for the partner columns.
                    col._width += deltaWidth

                    ' Make sure the width doesn't go below the minimum column width.
                    col._width = Math.Max(col._width, col.MinWidthActual)

                    ' Marks the partner as explicitly sized, the same as SetWidth does for the
                    ' column the user changed.
                    col._hasWidthSet = True

                    ' A nonzero synchronizedWidth marks a column that takes part in synchronized
                    ' sizing, so it is kept equal to the new width; zero, as set by
                    ' RemoveFromSynchronizedColList, is left alone.
                    If col.synchronizedWidth <> 0 Then
                        col.synchronizedWidth = col._width
                    End If
                End If
            End If

            ' Next returns Nothing past the last item, which ends the walk.
            col = col.GetSynchronizedCol(NavigateType.Next)
        End While
    End Sub

    ' return column's origin accounting for rowselector origin
    Friend ReadOnly Property Origin As Integer
        Get
            ' The row selector extent is subtracted only for the first item, because the row
            ' selector area comes before it. Example: a header origin of 40 with a 15-pixel row
            ' selector returns 25; for any other item it returns 40.
            Dim adjust As Integer = 0

            If Me.Header.FirstItem Then
                adjust = Me.Header.Band.RowSelectorExtent
            End If

            Return Me._header.Origin - adjust
        End Get
    End Property

    ''' <summary>
    ''' Lines up the right edges of all the columns in this column's synchronized list. The
    ''' isSynchronized flag is set by AdjustOriginDuringColSynch, so a second call on an already
    ''' processed column returns at once.
    ''' </summary>
    Friend Sub Synchronize()
        If Me.isSynchronized OrElse Me.Hidden Then
            Return
        End If

        ' Origins must be settled before any right edge is measured, because each right edge is
        ' OverallOrigin plus Extent.
        Me.AdjustOriginDuringColSynch()

        ' A column with no synchronized partners only needs its origin, which has just been set.
        If Me.NextLinkedListItem Is Nothing AndAlso Me.PrevLinkedListItem Is Nothing Then
            Return
        End If

        Dim rightMostCurr As Integer = 0
        Dim rightMostMin As Integer = 0
        Dim leftMostMax As Integer = 0

        Me.GetSynchedColsRightCoordRange(rightMostCurr, rightMostMin, leftMostMax)

        Dim firstCol As UltraGridColumn = Me.GetSynchronizedCol(NavigateType.First)

        ' The target right edge is the largest current right edge, pulled down to the tightest
        ' maximum when any column is capped, then raised to the largest minimum; when the two
        ' conflict the minimum wins. Example: current 200, leftMostMax 180, rightMostMin 190 gives
        ' min(200,180)=180, then max(180,190)=190.
        Dim targetRight As Integer = rightMostCurr
        If leftMostMax > 0 Then
            targetRight = Math.Min(targetRight, leftMostMax)
        End If
        targetRight = Math.Max(targetRight, rightMostMin)

        Dim col As UltraGridColumn = firstCol
        While col IsNot Nothing
            ' A positive difference widens the column and a negative one narrows it; a column
            ' already at the target gets 0.
            Dim colRight As Integer = col.Header.OverallOrigin + col.Extent
            col.AdjustWidthDuringColSynch(targetRight - colRight)

            col = col.GetSynchronizedCol(NavigateType.Next)
        End While
    End Sub

    ''' <summary>
    ''' Places this column's header origin during synchronization, after first synchronizing every
    ''' visible header that comes before it in band order. Setting the flag before the loop means a
    ''' later Synchronize call on this column returns immediately.
    ''' </summary>
    Friend Sub AdjustOriginDuringColSynch()
        Me.isSynchronized = True

        ' Headers are visited in display order and the loop stops at this column's own header, or
        ' at its group's header, so only headers to its left are synchronized first.
        Dim headers As HeadersCollection = Me.Band.OrderedHeaders
        If headers IsNot Nothing Then
            For i As Integer = 0 To headers.Count - 1
                Dim hdr As HeaderBase = headers(i)
                If Not hdr.Hidden Then
                    If hdr.IsGroup Then
                        If hdr Is Me.Group.Header Then
                            Exit For
                        End If
                    ElseIf hdr Is Me.Header Then
                        Exit For
                    End If

                    hdr.Synchronize()
                End If
            Next
        End If

        ' Columns inside a group do not set their own origin here.
        If Me.Group IsNot Nothing Then
            Return
        End If

        ' A column tied to an exclusive column scroll region is skipped here; otherwise the origin
        ' is the relative origin plus the band's synchronization shift. Example: a relative origin
        ' of 100 and a band adjustment of 12 give 112.
        If Me.Header.ExclusiveColScrollRegion Is Nothing Then
            Me._header.SetOrigin(Me._relativeOrigin + Me.Band.OriginAdjustmentDuringColSynch)
        End If
    End Sub

    ''' <summary>
    ''' Retrieves the resize min and max range for the column taking into account all the synched columns.
    ''' </summary>
    Friend Sub GetResizeRange(ByRef minResizeWidth As Integer, ByRef maxResizeWidth As Integer)
        ' A column with no synchronized partners is limited only by its own minimum and maximum.
        minResizeWidth = Me.MinWidthActual
        maxResizeWidth = Me.MaxWidthActual

        ' If there are no synched columns,then use min, max, and width to
        ' calculate the scrollbar's scroll range.
        '
        If Me.NextLinkedListItem Is Nothing AndAlso Me.PrevLinkedListItem Is Nothing Then
            Return
        End If

        Dim rightMostCurr As Integer = 0

        ' Rightmost coordinate of the column when compressed to its minimum 
        ' width among all the synched columns.
        '
        Dim rightMostMin As Integer = 0

        ' Rightmost coordinate of the leftmost maximum width column.
        '
        Dim leftMostMax As Integer = 0

        ' Get min, max and width of the synched columns.
        '
        Me.GetSynchedColsRightCoordRange(rightMostCurr, rightMostMin, leftMostMax)

        ' Uses the header's overall origin and extent so the numbers are in the same coordinates
        ' as those from GetSynchedColsRightCoordRange.
        Dim thisWidth As Integer = Me.Header.OverallExtent
        Dim thisRight As Integer = Me.Header.OverallOrigin + thisWidth

        ' For the first column outside a group the header extent includes the pre-row area, which
        ' is removed so the range applies to the column's own width.
        If Me.FirstItem AndAlso Me.Group Is Nothing Then
            thisWidth -= Me.Band.PreRowAreaExtent
        End If

        ' The minimum is the width that puts this column's right edge at the largest right edge
        ' the synchronized columns reach at their minimums. Example: origin 0, width 100,
        ' rightMostMin 80 gives 100-(100-80)=80; rightMostMin 120 gives 120, which is above the
        ' current width.
        minResizeWidth = thisWidth - (thisRight - rightMostMin)

        If leftMostMax > 0 Then
            ' Max width = (this column's width) + (leftmost max right-most 
            ' coordinate of the resizable  col) - (this column's right).
            '
            maxResizeWidth = thisWidth + leftMostMax - thisRight
            ' The maximum is the width that reaches the tightest capped right edge, but is never
            ' below the current width. Example: width 100, right 100, leftMostMax 150 gives 150;
            ' leftMostMax 90 gives 90, raised to 100.
            maxResizeWidth = Math.Max(thisWidth, maxResizeWidth)
        End If
    End Sub

    ''' <summary>
    ''' Computes three right-edge figures over this column and its synchronized partners:
    ''' rightMostCurr, the largest current right edge; rightMostMin, the largest right edge with
    ''' each column at its minimum; and leftMostMax, the smallest right edge among capped columns,
    ''' or 0 when none is capped.
    ''' </summary>
    Private Sub GetSynchedColsRightCoordRange(ByRef rightMostCurr As Integer, ByRef rightMostMin As Integer, ByRef leftMostMax As Integer)
        Dim firstCol As UltraGridColumn = Me.GetSynchronizedCol(NavigateType.First)
        Dim sPos As Integer = Me.Band.GetSyncPosition(Me)
        Dim hasResizableCol As Boolean
        Dim colOrigin As Integer = Me.Header.OverallOrigin
        rightMostCurr = colOrigin + Me.Extent

        ' Check LockedWidth only if not in design mode.
        ' 
        If Me.LockedWidth AndAlso Not Me.Layout.Grid.DesignMode Then
            rightMostMin = rightMostCurr
            leftMostMax = rightMostCurr
            hasResizableCol = True
        Else
            rightMostMin = colOrigin + Me.MinWidthActual
            leftMostMax = colOrigin + Me.MaxWidthActual
            ' A MaxWidthActual of 0 means the column has no maximum, so it does not count as a
            ' capped column.
            hasResizableCol = 0 <> Me.MaxWidthActual
        End If

        Dim col As UltraGridColumn = firstCol
        While col IsNot Nothing
            If Me IsNot col Then
                ' Each partner's origin is settled before it is read, which also sets its
                ' isSynchronized flag.
                col.AdjustOriginDuringColSynch()

                colOrigin = col.Header.OverallOrigin
                Dim colMinRight As Integer = colOrigin + col.MinWidthActual
                Dim colRight As Integer = colOrigin + col.Extent

                ' A locked partner can neither grow nor shrink, so its current right edge serves
                ' as both its minimum and its maximum edge.
                If col.LockedWidth Then
                    colMinRight = colRight
                    If hasResizableCol Then
                        ' Among the resizable cols find the col whose 'right' is 
                        ' the leftmost.
                        '
                        leftMostMax = Math.Min(leftMostMax, colRight)
                    Else
                        ' If this col is the first resizable col then 
                        ' set its max right as leftmostmax.
                        '
                        leftMostMax = colRight
                        hasResizableCol = True
                    End If
                Else
                    ' A partner with no maximum adds nothing to leftMostMax; it still adds its
                    ' minimum and current edges below.
                    If col.MaxWidthActual <> 0 Then
                        Dim colMaxRight As Integer = colOrigin + col.MaxWidthActual
                        If hasResizableCol Then
                            ' Among the resizable cols find the col whose 'right' is 
                            ' the leftmost.
                            '
                            leftMostMax = Math.Min(leftMostMax, colMaxRight)
                        Else
                            ' If this col is the first resizable col then 
                            ' set its max right as leftmostmax.
                            '
                            leftMostMax = colMaxRight
                            hasResizableCol = True
                        End If
                    End If
                End If

                ' Running maximums over all partners: the widest edge any column needs at its
                ' minimum and the widest edge any column has now.
                rightMostMin = Math.Max(rightMostMin, colMinRight)
                rightMostCurr = Math.Max(rightMostCurr, colRight)
            End If

            col = col.GetSynchronizedCol(NavigateType.Next)
        End While

        ' If no other col in the groups has maximumwidth set then set leftmostmax to 0.
        '
        If Not hasResizableCol Then
            ' 0 tells callers that no column is capped; both Synchronize and GetResizeRange test
            ' for leftMostMax > 0.
            leftMostMax = 0
        End If
    End Sub

    ''' <summary>
    ''' Inserts this column after the column passed to it.
    ''' </summary>
    Friend Sub InsertAfterLinkedList(existing As UltraGridColumn)
        ' just in case, remove this column from the list
        Me.RemoveFromLinkedList()

        ' Splices this column in after existing. Example: with A and B linked, inserting C after A
        ' gives A, C, B, with each link set both ways.
        Me.prevLinkedColumn = existing
        Me.nextLinkedColumn = existing.nextLinkedColumn

        ' existing.nextLinkedColumn is read into this column before it is overwritten here;
        ' reversing the two lines would lose the rest of the list.
        existing.nextLinkedColumn = Me

        If Me.nextLinkedColumn IsNot Nothing Then
            Me.nextLinkedColumn.prevLinkedColumn = Me
        End If
    End Sub

    ''' <summary>
    ''' Removes it from the synchronized column list and resets its synchronized width.
    ''' </summary>
    Friend Sub RemoveFromSynchronizedColList()
        ' Besides unlinking, a zero synchronizedWidth stops SetWidth and SynchColsOnWidthChange
        ' from keeping it in step.
        Me.RemoveFromLinkedList()
        Me.synchronizedWidth = 0
    End Sub

    ''' <summary>
    ''' Removes this item from the linked list of synchronized columns.
    ''' </summary>
    Private Sub RemoveFromLinkedList()
        ' Bridges the two neighbours to each other before clearing this column's own links; for an
        ' unlinked column both checks fail and only the clear runs.
        If Me.nextLinkedColumn IsNot Nothing Then
            Me.nextLinkedColumn.prevLinkedColumn = Me.prevLinkedColumn
        End If

        If Me.prevLinkedColumn IsNot Nothing Then
            Me.prevLinkedColumn.nextLinkedColumn = Me.nextLinkedColumn
        End If

        Me.nextLinkedColumn = Nothing
        Me.prevLinkedColumn = Nothing
    End Sub

    ''' <summary>
    ''' When both this and PrevLinkedListItem are Nothing, the column has no synchronized partners,
    ''' which several methods here test to skip the synchronization work.
    ''' </summary>
    Friend ReadOnly Property NextLinkedListItem As UltraGridColumn
        Get
            Return Me.nextLinkedColumn
        End Get
    End Property

    Friend ReadOnly Property PrevLinkedListItem As UltraGridColumn
        Get
            Return Me.prevLinkedColumn
        End Get
    End Property

    ' this method adjusts the widths of this column, and subsequent
    ' linked columns during column synchronization
    Friend Sub AdjustWidthDuringColSynch(adjustment As Integer)
        ' Records the width this column should take as its actual width plus the adjustment.
        ' Example: an actual width of 80 and an adjustment of 15 store 95. A zero adjustment
        ' leaves synchronizedWidth as it was.
        If adjustment <> 0 Then
            Me.synchronizedWidth = Me.GetActualWidth() + adjustment
        End If

        ' if this column has a colscrollregion then it is handled by that scroll
        ' region. Otherwise the band handles the synchronizing
        If Me.Group IsNot Nothing Then
            ' Grouped columns are not passed on here; otherwise the column's exclusive scroll
            ' region, or failing that its band, receives the adjustment, even when it is 0.
            Return
        ElseIf Me.Header.ExclusiveColScrollRegion IsNot Nothing Then
            Me.Header.ExclusiveColScrollRegion.AdjustWidthDuringColSynch(Me.Header, adjustment)
        Else
            Me.Band.AdjustWidthDuringColSynch(adjustment)
        End If
    End Sub

#End Region ' Width

#Region "MaxWidthActual"

    Friend ReadOnly Property MaxWidthActual As Integer
        Get
            ' Returns MaxWidth as it stands; throughout this file a value of 0 is treated as
            ' having no maximum.
            Return Me.MaxWidth
        End Get
    End Property

#End Region ' MaxWidthActual

#Region "MinWidthActual"

    Friend ReadOnly Property MinWidthActual As Integer
        Get
            ' A positive MinWidth set on the column always wins over the style-based floor.
            If Me.MinWidth > 0 Then
                Return Me.MinWidth
            End If

            Dim minWidthConstraint As Integer

            Select Case Me.StyleResolved
                ' Styles that show a button, drop-down or check box get the system vertical scroll
                ' bar width as their floor, so that part of the cell stays visible.
                Case ColumnStyle.EditButton, ColumnStyle.CheckBox, ColumnStyle.TriStateCheckBox, ColumnStyle.DropDown, ColumnStyle.DropDownList, ColumnStyle.DropDownValidate, ColumnStyle.DropDownCalendar
                    ' For Edit and Dropdown cols use the vertical scrollbar's width.
                    '
                    minWidthConstraint = System.Windows.Forms.SystemInformation.VerticalScrollBarWidth
                Case Else
                    minWidthConstraint = UltraGridColumn.MinColWidthSetting
            End Select

            ' MinWidth is 0 or less here, so this returns the style floor.
            Return Math.Max(Me.MinWidth, minWidthConstraint)
        End Get
    End Property

#End Region ' MinWidthActual

#Region "Column"

    ''' <summary>
    ''' Gets a related visible column
    ''' </summary>
    ''' <param name="relation">The relation between the related column and the current column</param>
    ''' <returns>The related column</returns>
    Public Function GetRelatedVisibleColumn(relation As VisibleRelation) As UltraGridColumn
        ' A column not yet attached to a band has no related columns.
        If Me._band Is Nothing Then
            Return Nothing
        End If

        ' The public relation value is mapped to a NavigateType, and the band finds the related
        ' visible column.
        Return Me._band.GetRelatedVisibleCol(Me, UltraGridBand.MapToNavigateType(relation), True)
    End Function

    Friend Function GetSynchronizedCol() As UltraGridColumn
        Return Me.GetSynchronizedCol(NavigateType.Next)
    End Function

    Friend Function GetSynchronizedCol(navType As NavigateType) As UltraGridColumn
        ' Only display and print layouts keep synchronized column lists; in any other layout every
        ' walk over the list finds nothing.
        If Not Me.Layout.IsDisplayLayout AndAlso Not Me.Layout.IsPrintLayout Then
            Return Nothing
        End If

        ' The lists are validated before each lookup, so a walk always sees the layout's current
        ' links.
        Me.Layout.ValidateSynchronizedColLists()

        Dim col As UltraGridColumn = Nothing

        Select Case navType
            ' First and Topmost recurse backward until a column with no predecessor returns
            ' itself, so the recursion depth equals the column's place in the list.
            Case NavigateType.First, NavigateType.Topmost
                ' get the synchronized column before this column
                col = Me.PrevLinkedListItem
                If col IsNot Nothing Then
                    ' and then call this on that column
                    col = col.GetSynchronizedCol(navType)
                Else
                    ' if we didn't find an item before us, then we are the first
                    col = Me
                End If
            Case NavigateType.Last, NavigateType.Bottommost
                ' get the synchronized column after this column
                col = Me.NextLinkedListItem
                If col IsNot Nothing Then
                    ' and then call this on that column
                    col = col.GetSynchronizedCol(navType)
                Else
                    ' if we didn't find an item after us, then we are the last
                    col = Me
                End If
            ' Next and Prev return the direct neighbour, or Nothing at either end of the list.
            Case NavigateType.Next, NavigateType.Below
                ' get the synchronized column after this column
                col = Me.NextLinkedListItem
            Case NavigateType.Prev, NavigateType.Above
                ' get the synchronized column before this column
                col = Me.PrevLinkedListItem
        End Select

        Return col
    End Function

    Friend Sub SetWidth(newWidth As Integer, byMouse As Boolean, fireEvents As Boolean, adjustAllColsInGroup As Boolean, adjustGroupWidthAlso As Boolean, syncOtherColumns As Boolean)
        ' This overload does not enforce the column's own range, so the range comes from
        ' GetColumnWidthRange.
        Me.SetWidth(newWidth, byMouse, fireEvents, adjustAllColsInGroup, adjustGroupWidthAlso, syncOtherColumns, False)
    End Sub

    ''' <summary>
    ''' Sets column width
    ''' </summary>
    Friend Sub SetWidth(newWidth As Integer, byMouse As Boolean, fireEvents As Boolean, adjustAllColsInGroup As Boolean, adjustGroupWidthAlso As Boolean, syncOtherColumns As Boolean, enforceColumnMinWidthMaxWidth As Boolean)
        ' Ensure newWidth is between min and max.
        Dim colMinWidth As Integer = 0
        Dim colMaxWidth As Integer = 0

        ' With enforcement, only the column's own minimum and maximum apply; otherwise
        ' GetColumnWidthRange supplies the range, given byMouse and adjustGroupWidthAlso.
        If enforceColumnMinWidthMaxWidth Then
            colMinWidth = Me.MinWidthActual
            colMaxWidth = Me.MaxWidthActual
        Else
            Me.GetColumnWidthRange(byMouse, adjustGroupWidthAlso, colMinWidth, colMaxWidth)
        End If

        newWidth = Math.Max(newWidth, colMinWidth)
        ' The upper clamp applies only when the maximum is above the minimum, so a maximum of 0
        ' leaves only the lower clamp. Example: min 20, max 0 and a request of 500 gives 500; min
        ' 20, max 100 gives 100.
        If colMaxWidth > colMinWidth Then
            newWidth = Math.Min(newWidth, colMaxWidth)
        End If

        ' Return if the width hasn't changed.
        '
        If newWidth = Me.Width Then
            Return
        End If

        ' The width before the change is kept so the delta can be passed to the synchronized
        ' columns.
        Dim prevWidth As Integer = Me.GetActualWidth()

        Dim grid As UltraGridBase = Me.Band.Layout.Grid

        ' With events, the change is proposed on a clone, and handlers may cancel it or change the
        ' width.
        If fireEvents AndAlso grid IsNot Nothing Then
            Dim itemsSized(0) As ColumnHeader
            Dim cloneCol As UltraGridColumn = Nothing

            ' The clone carries the proposed width in CloneData, so handlers see it without the
            ' live column changing.
            cloneCol = Me.Clone(PosChanged.Sized)
            If cloneCol Is Nothing Then
                Throw New OutOfMemoryException(SR.GetString("LE_Exception_91"))
            End If

            If cloneCol.CloneData Is Nothing Then
                Throw New OutOfMemoryException(SR.GetString("LE_Exception_92"))
            End If
            cloneCol.CloneData.width = newWidth
            itemsSized(0) = cloneCol.Header

            ' The header is flagged for the whole BeforeColPosChanged event and cleared again
            ' before Cancel is checked.
            Me.Header.SetInBeforePosChanged(True)

            ' Fire BeforeColPosChanged.
            '
            Dim cancel As Boolean
            Dim e As BeforeColPosChangedEventArgs
            e = New BeforeColPosChangedEventArgs(PosChanged.Sized, itemsSized)
            grid.FireBeforeColPosChanged(e)
            cancel = e.Cancel

            Me.Header.SetInBeforePosChanged(False)

            If cancel Then
                Return
            End If

            ' The width is read back from the clone, so a width changed by a handler is applied,
            ' and it is not clamped again.
            Me._width = cloneCol.CloneData.width
            Me._hasWidthSet = True

            ' If syncOtherColumns is false then don't update any other columns.
            '
            If syncOtherColumns Then
                If Me.NextLinkedListItem IsNot Nothing OrElse Me.PrevLinkedListItem IsNot Nothing Then
                    ' On this path, columns in the same band are also adjusted (True), unlike the
                    ' path without events.
                    Me.SynchColsOnWidthChange(Me._width - prevWidth, True)
                    If Me.synchronizedWidth <> 0 Then
                        Me.synchronizedWidth = Me._width
                    End If
                ElseIf Me.Group IsNot Nothing Then
                    ' Only adjust the column widths if the
                    ' adjustAllColsInGroup flag has been set.
                    '
                    If adjustAllColsInGroup Then
                        ' A column with no synchronized partners that sits in a group can have its
                        ' group's column widths rebalanced around it.
                        Me.Group.AdjustAllColumnWidths(True, False, False, False, False, Me)
                    End If
                End If
            End If

            Me.NotifyPropChange(PropertyIds.Width)

            ' Fire AfterColPosChanged.
            '
            itemsSized(0) = Me.Header
            ' The after event reports the live header, now at its new width, in place of the
            ' clone.
            grid.FireAfterColPosChanged(New AfterColPosChangedEventArgs(PosChanged.Sized, itemsSized))
            Return
        End If

        ' Without events the width is applied at once and cannot be cancelled.
        Me._width = newWidth
        Me._hasWidthSet = True

        If Me.synchronizedWidth <> 0 Then
            Me.synchronizedWidth = Me._width
        End If

        ' Here the group branch runs whenever the synchronized branch does not, including when
        ' syncOtherColumns is False.
        If syncOtherColumns AndAlso (Me.NextLinkedListItem IsNot Nothing OrElse Me.PrevLinkedListItem IsNot Nothing) Then
            Me.SynchColsOnWidthChange(Me._width - prevWidth, False)
        ElseIf Me.Group IsNot Nothing Then
            If adjustAllColsInGroup Then
                Me.Group.AdjustAllColumnWidths(True, False, False, False, False, Me)
            End If
        End If

        Me.NotifyPropChange(PropertyIds.Width)
    End Sub

    ''' <summary>
    ''' Set to True by every width assignment in this file, including those made on synchronized
    ''' partners.
    ''' </summary>
    <Browsable(False)>
    Friend Property HasWidthSet As Boolean
        Get
            Return Me._hasWidthSet
        End Get
        Set(value As Boolean)
            Me._hasWidthSet = value
        End Set
    End Property

#End Region ' Column

#Region "Position"

    ''' <summary>
    ''' PositionInfo object that saves the information about the location
    ''' of the column is a structure that could be used to place the
    ''' column at the same location in a different layout of the same band
    ''' </summary>
    Friend ReadOnly Property PositionInfo As PositionInfo
        Get
            ' A snapshot of level, group and visible position, narrowed to Short, that can be
            ' applied to another column or clone.
            Dim posInfo As New PositionInfo()

            posInfo.Level = CShort(Me.Level)
            posInfo.Group = Me.Group
            posInfo.VisiblePos = CShort(Me.InternalGetVisiblePosition())

            Return posInfo
        End Get
    End Property

    ''' <summary>
    ''' Writes only into clone data, so it affects proposed values shown to event handlers and not
    ''' the live layout; it returns False on a column that is not a clone.
    ''' </summary>
    Friend Function SetPositionInfo(posInfo As PositionInfo) As Boolean
        If Me.CloneData Is Nothing Then
            Return False
        End If

        Me.CloneData.visiblePosition = posInfo.VisiblePos
        Me.CloneData.level = posInfo.Level
        Me._cloneData.group = posInfo.Group

        Return True
    End Function

    Friend Sub SetGroup(targetGroup As UltraGridGroup, visiblePos As Integer, targetLevel As Integer)
        ' A group from another band is rejected with an exception.
        If targetGroup IsNot Nothing AndAlso targetGroup.Band IsNot Me.Band Then
            Throw New Exception(SR.GetString("LE_Exception_93"))
        End If

        ' An out-of-range level is clamped to the band's last level. Example: with 3 levels, a
        ' target of 5 or -1 becomes 2.
        If targetLevel < 0 OrElse targetLevel >= Me.Band.LevelCount Then
            targetLevel = Me.Band.LevelCount - 1
        End If

        ' When the column is already in the target group nothing changes, including its level.
        If Me.Group Is targetGroup Then
            Return
        End If

        ' When the target is Nothing, the current group's collection is used so the column can be
        ' removed from it.
        Dim groupColumns As GroupColumnsCollection = If(targetGroup IsNot Nothing, targetGroup.Columns, Me.Group.Columns)

        If targetGroup IsNot Nothing Then
            ' The column is added to the new group before it is removed from the old one.
            groupColumns.InternalAdd(Me, visiblePos, targetLevel)

            If Me._group IsNot Nothing Then
                Me._group.Columns.InternalRemove(Me)
            End If

            Me._group = targetGroup
        Else
            groupColumns.InternalRemove(Me)
            Me._level = 0
            Me._group = Nothing
        End If

        Me._level = targetLevel

        Me.NotifyPropChange(PropertyIds.Group)
    End Sub

    Friend Sub InitSortIndicator(newSortIndicator As SortIndicator)
        Me._sortIndicator = newSortIndicator
    End Sub

    ''' <summary>
    ''' Two phases: the end-init call resolves the stored _groupId to a group object in the band,
    ''' with 0 meaning no group; the other call attaches the cell appearance holder to the layout's
    ''' appearances and binds the header to this column.
    ''' </summary>
    Friend Sub InitBand(ownerBand As UltraGridBand, calledFromEndInit As Boolean)
        Me._band = ownerBand

        If calledFromEndInit Then
            If Me._band IsNot Nothing AndAlso Me._groupId <> 0 Then
                Me._group = Me._band.Groups.GetGroupFromInternalID(Me._groupId)
            End If
        Else
            If Me._band IsNot Nothing AndAlso Me.cellAppearanceHolder IsNot Nothing Then
                Me.cellAppearanceHolder.Collection = Me._band.Layout.Appearances
            End If

            If Me._header IsNot Nothing Then
                Me._header.InitColumn(Me)
            End If
        End If
    End Sub

    Friend Sub InternalSetVisiblePosition(newVisPos As Integer)
        Dim posChanged As Boolean
        Me.InternalSetVisiblePosition(newVisPos, posChanged)
    End Sub

    ''' <summary>
    ''' Clones are rejected because their positions live in CloneData. Grouped columns are moved
    ''' within their group's collection and other columns within the band, and a notification is
    ''' raised only when a move was reported.
    ''' </summary>
    Friend Sub InternalSetVisiblePosition(newVisPos As Integer, ByRef posChanged As Boolean)
        If Me._cloneData IsNot Nothing Then
            Throw New NotSupportedException(SR.GetString("LE_NotSupportedException_95"))
        End If

        posChanged = False

        If Me.Group IsNot Nothing Then
            Dim groupColumns As GroupColumnsCollection = Me.Group.Columns
            If groupColumns Is Nothing Then
                Throw New OutOfMemoryException()
            End If

            groupColumns.SetVisiblePosition(Me, CShort(newVisPos), posChanged)
        Else
            Me.Band.SetVisiblePosition(Me, newVisPos, posChanged)
        End If

        If posChanged Then
            Me.NotifyPropChange(PropertyIds.VisiblePosition)
        End If
    End Sub

    ''' <summary>
    ''' Without notify the level is just stored. With notify, it is stored only for a column in a
    ''' group with a column collection, after that collection moves it; the notification is raised
    ''' in both cases.
    ''' </summary>
    Friend Sub InternalSetLevel(newLevel As Integer, notify As Boolean)
        If Me._level = newLevel Then
            Return
        End If

        If Not notify Then
            Me._level = newLevel
        Else
            Dim currentGroup As UltraGridGroup = Me.Group
            If currentGroup IsNot Nothing Then
                Dim groupColumns As GroupColumnsCollection = currentGroup.Columns
                If groupColumns IsNot Nothing Then
                    Dim levelChanged As Boolean = True
                    groupColumns.SetLevel(Me, CShort(newLevel), levelChanged)
                    Me._level = newLevel
                End If
            End If
        End If

        Me.NotifyPropChange(PropertyIds.Level)
    End Sub

    Friend Sub InternalSetGroup(newGroup As UltraGridGroup)
        ' Sets the group reference alone, without adding the column to or removing it from any
        ' group's collection.
        Me._group = newGroup
    End Sub

    ''' <summary>
    ''' Three cases: columns in different groups each move into the other's group with the saved
    ''' position and level; columns in the same group are swapped by that group's collection;
    ''' ungrouped columns exchange visible position and level.
    ''' </summary>
    Friend Sub InternalSwapPosition(swapColumn As UltraGridColumn, thisColInfo As PositionInfo, swapColInfo As PositionInfo)
        If thisColInfo.Group IsNot swapColInfo.Group Then
            swapColumn.SetGroup(thisColInfo.Group, thisColInfo.VisiblePos, thisColInfo.Level)
            Me.SetGroup(swapColInfo.Group, swapColInfo.VisiblePos, swapColInfo.Level)
            Return
        End If

        If thisColInfo.Group IsNot Nothing OrElse swapColInfo.Group IsNot Nothing Then
            Dim groupColumns As GroupColumnsCollection = Me.Group.Columns
            If groupColumns IsNot Nothing Then
                groupColumns.Swap(Me, swapColumn)
                Return
            End If
        Else
            ' Each column's update is wrapped on its own, so a failure moving the first column
            ' does not stop the second from being moved.
            Try
                Me.InternalSetVisiblePosition(swapColInfo.VisiblePos)
                Me.InternalSetLevel(swapColInfo.Level, True)
            Catch
            End Try

            Try
                swapColumn.InternalSetVisiblePosition(thisColInfo.VisiblePos)
                swapColumn.InternalSetLevel(thisColInfo.Level, True)
            Catch
            End Try
        End If
    End Sub

    Friend Function InternalGetVisiblePosition() As Integer
        ' A clone reports its proposed position from CloneData instead of a live position.
        If Me._cloneData IsNot Nothing Then
            Return Me._cloneData.visiblePosition
        End If

        If Me._group IsNot Nothing Then
            Dim groupColumns As GroupColumnsCollection = Me._group.Columns
            If groupColumns Is Nothing Then
                Throw New OutOfMemoryException()
            End If

            ' Starts at -1, the value returned if the group's collection leaves it unchanged.
            Dim position As Integer = -1
            groupColumns.GetVisiblePosition(Me, position)
            Return position
        End If

        Return Me.Band.GetVisiblePosition(Me)
    End Function

    Friend Sub Swap(swapColumn As UltraGridColumn)
        ' Only an UltraGrid supports swapping; other grid types get a NotSupportedException.
        Dim grid As UltraGrid = TryCast(Me.Band.Layout.Grid, UltraGrid)
        If grid Is Nothing Then
            Throw New NotSupportedException(SR.GetString("LE_NotSupportedException_96"))
        End If

        If swapColumn IsNot Nothing AndAlso grid IsNot Nothing Then
            Dim list As New ArrayList(2)

            Dim thisClone As UltraGridColumn = Me.Clone(PosChanged.Swapped)
            Dim swapClone As UltraGridColumn = swapColumn.Clone(PosChanged.Swapped)

            ' If either clone cannot be made, the swap is dropped without raising any event.
            If thisClone Is Nothing OrElse swapClone Is Nothing OrElse thisClone.CloneData Is Nothing OrElse swapClone.CloneData Is Nothing Then
                Return
            End If

            ' Both positions are captured before anything moves, so each column goes to the
            ' other's original place.
            Dim thisInfo As PositionInfo = Me.PositionInfo
            Dim swapInfo As PositionInfo = swapColumn.PositionInfo

            ' Each clone is given the other column's position, so BeforeColPosChanged handlers see
            ' the result of the swap before it happens.
            thisClone.SetPositionInfo(swapInfo)
            swapClone.SetPositionInfo(thisInfo)

            list.Insert(0, thisClone)
            ' Inserting at index 0 twice leaves swapColumn's clone first and this column's clone
            ' second; the after event keeps the same order.
            list.Insert(0, swapClone)

            Me.Header.SetInBeforePosChanged(True)
            swapColumn.Header.SetInBeforePosChanged(True)

            Dim e As New BeforeColPosChangedEventArgs(PosChanged.Swapped, DragStrategy.ToColumnHeaderArray(list.ToArray()))
            grid.FireBeforeColPosChanged(e)

            Me.Header.SetInBeforePosChanged(False)
            swapColumn.Header.SetInBeforePosChanged(False)

            If e.Cancel Then
                Return
            End If

            Me.InternalSwapPosition(swapColumn, thisInfo, swapInfo)

            list.Clear()
            list.Insert(0, Me)
            list.Insert(0, swapColumn)

            grid.FireAfterColPosChanged(New AfterColPosChangedEventArgs(PosChanged.Swapped, DragStrategy.ToColumnHeaderArray(list.ToArray())))

            list.Clear()
        End If
    End Sub

#End Region ' Position

#Region "AllowSwapping"

    ''' <summary>
    ''' Determines whether a given column can be swapped.
    ''' </summary>
    Friend ReadOnly Property AllowSwapping As Boolean
        Get
            Dim allowSwapResolved As AllowColSwapping = Me.Band.AllowColSwappingResolved
            ' Any resolved band setting other than NotAllowed permits swapping.
            Return allowSwapResolved <> AllowColSwapping.NotAllowed
        End Get
    End Property

#End Region ' AllowSwapping

#Region "Row Filtering and Summaries"

    ''' <summary>
    ''' Specifies whether the column will be considered by the filter row and other areas of the UI which support row filtering. 
    ''' </summary>
    <LocalizedDescription("LDR_Column_AllowRowFiltering")>
    Public Property AllowRowFiltering As DefaultableBoolean
        Get
            Return Me._allowRowFiltering
        End Get
        Set(value As DefaultableBoolean)
            ' The value is checked only when it changes, so setting the current value again never
            ' throws.
            If Me._allowRowFiltering <> value Then
                If Not [Enum].IsDefined(GetType(DefaultableBoolean), value) Then
                    Throw New InvalidEnumArgumentException(SR.GetString("LE_ArgumentException_104"), CInt(value), GetType(DefaultableBoolean))
                End If

                Me._allowRowFiltering = value

                Me.NotifyPropChange(PropertyIds.AllowRowFiltering, Nothing)
            End If
        End Set
    End Property

    Protected Function ShouldSerializeAllowRowFiltering() As Boolean
        ' Only a value other than Default is serialized.
        Return DefaultableBoolean.Default <> Me._allowRowFiltering
    End Function

    <EditorBrowsable(EditorBrowsableState.Advanced)>
    Public Sub ResetAllowRowFiltering()
        Me.AllowRowFiltering = DefaultableBoolean.Default
    End Sub

    Friend ReadOnly Property AllowRowFilteringResolved As DefaultableBoolean
        Get
            ' A non-default value on the column wins; otherwise the band's resolved value is used.
            If Me.ShouldSerializeAllowRowFiltering() Then
                Return Me.AllowRowFiltering
            End If

            Return Me.Band.AllowRowFilteringResolved
        End Get
    End Property

    <LocalizedDescription("LDR_Column_AllowRowSummaries")>
    Public Property AllowRowSummaries As AllowRowSummaries
        Get
            Return Me._allowRowSummaries
        End Get
        Set(value As AllowRowSummaries)
            ' Compares against the property getter, which here returns the stored field.
            If Me.AllowRowSummaries <> value Then
                If Not [Enum].IsDefined(GetType(AllowRowSummaries), value) Then
                    Throw New InvalidEnumArgumentException(SR.GetString("LE_ArgumentException_314"), CInt(value), GetType(AllowRowSummaries))
                End If

                Me._allowRowSummaries = value

                Me.NotifyPropChange(PropertyIds.AllowRowSummaries, Nothing)
            End If
        End Set
    End Property

    Friend ReadOnly Property IsColumnNumeric As Boolean
        Get
            Dim columnDataType As System.Type = Me.DataType

            ' Matches exact types only, so a nullable numeric type or any other type counts as not
            ' numeric.
            Return GetType(Integer) Is columnDataType OrElse
                GetType(UInteger) Is columnDataType OrElse
                GetType(Short) Is columnDataType OrElse
                GetType(UShort) Is columnDataType OrElse
                GetType(Long) Is columnDataType OrElse
                GetType(ULong) Is columnDataType OrElse
                GetType(Single) Is columnDataType OrElse
                GetType(Double) Is columnDataType OrElse
                GetType(Decimal) Is columnDataType OrElse
                GetType(Byte) Is columnDataType OrElse
                GetType(SByte) Is columnDataType
        End Get
    End Property

    Friend ReadOnly Property AllowRowSummariesResolved As Boolean
        Get
            ' True and False are final, BasedOnDataType uses IsColumnNumeric, and any other value
            ' defers to the band; a band value that is not one of those three resolves to False.
            Dim allowRowSumResolved As AllowRowSummaries = Me.AllowRowSummaries

            Select Case allowRowSumResolved
                Case Infragistics.Win.UltraWinGrid.AllowRowSummaries.True
                    Return True

                Case Infragistics.Win.UltraWinGrid.AllowRowSummaries.False
                    Return False

                Case Infragistics.Win.UltraWinGrid.AllowRowSummaries.BasedOnDataType
                    ' Check the column's data type.
                    Return Me.IsColumnNumeric

                Case Else
                    allowRowSumResolved = Me.Band.AllowRowSummariesResolved

                    Select Case allowRowSumResolved
                        Case Infragistics.Win.UltraWinGrid.AllowRowSummaries.True
                            Return True

                        Case Infragistics.Win.UltraWinGrid.AllowRowSummaries.False
                            Return False

                        Case Infragistics.Win.UltraWinGrid.AllowRowSummaries.BasedOnDataType
                            Return Me.IsColumnNumeric

                        Case Else
                            Return False
                    End Select
            End Select
        End Get
    End Property

    Protected Function ShouldSerializeAllowRowSummaries() As Boolean
        Return Infragistics.Win.UltraWinGrid.AllowRowSummaries.Default <> Me._allowRowSummaries
    End Function

    <EditorBrowsable(EditorBrowsableState.Advanced)>
    Public Sub ResetAllowRowSummaries()
        Me.AllowRowSummaries = Infragistics.Win.UltraWinGrid.AllowRowSummaries.Default
    End Sub

#End Region ' Row Filtering and Summaries

#Region "AllowGroupBy"

    ''' <summary>
    ''' Returns the resolved group-by setting. If the column's band doesn't
    ''' support grouping then the column will not.
    ''' </summary>
    Friend ReadOnly Property AllowGroupByResolved As DefaultableBoolean
        Get
            ' An unset column follows the band; a set column applies only if the band does not
            ' resolve to False. Example: column True with band False gives False; column False
            ' with band True gives False.
            If DefaultableBoolean.Default = Me.AllowGroupBy Then
                Return Me.Band.AllowGroupByResolved
            End If

            If Me.Band.AllowGroupByResolved = DefaultableBoolean.False Then
                Return DefaultableBoolean.False
            End If

            Return Me.AllowGroupBy
        End Get
    End Property

    ''' <summary>
    ''' Specifies whether the user can 'groupby' a given column.
    ''' </summary>
    <LocalizedDescription("LD_AppearanceCache_P_AllowGroupBy")>
    <LocalizedCategory("LC_Behavior")>
    Public Property AllowGroupBy As DefaultableBoolean
        Get
            ' An unset column reports the band's resolved value, so reading this yields Default
            ' only if the band resolves to Default.
            If DefaultableBoolean.Default = Me._allowGroupBy Then
                Return Me.Band.AllowGroupByResolved
            End If

            Return Me._allowGroupBy
        End Get
        Set(value As DefaultableBoolean)
            If value <> Me._allowGroupBy Then
                ' Values outside the enumeration are rejected; setting the current value does
                ' nothing.
                If Not [Enum].IsDefined(GetType(DefaultableBoolean), value) Then
                    Throw New ArgumentException(SR.GetString("LE_ArgumentException_98"))
                End If

                Me._allowGroupBy = value

                Me.NotifyPropChange(PropertyIds.AllowGroupBy, Nothing)
            End If
        End Set
    End Property

#End Region ' AllowGroupBy

#Region "Group By"

    ''' <summary>
    ''' True, if the column is the group by column.  False, if it is not.
    ''' </summary>
    <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>
    Public ReadOnly Property IsGroupByColumn As Boolean
        Get
            Return Me._isGroupByColumn
        End Get
    End Property

    ''' <summary>
    ''' Moves the column in or out of group-by and keeps its sorting consistent. Example: a column
    ''' sorted Descending keeps Descending when grouped; one with no sort or a Disabled sort is
    ''' sorted Ascending.
    ''' </summary>
    Friend Sub SetGroupByColumnStatus(groupedBy As Boolean)
        If groupedBy <> Me._isGroupByColumn Then
            Dim sortInd As SortIndicator = Infragistics.Win.UltraWinGrid.SortIndicator.Ascending

            If Me.SortIndicator <> Infragistics.Win.UltraWinGrid.SortIndicator.None AndAlso
                Infragistics.Win.UltraWinGrid.SortIndicator.Disabled <> Me.SortIndicator Then
                ' we want to keep the current sort indicator if group by is true 
                sortInd = Me.SortIndicator
            End If

            ' A Disabled indicator is reset to None before the group-by status changes.
            If Infragistics.Win.UltraWinGrid.SortIndicator.Disabled = Me._sortIndicator Then
                Me._sortIndicator = Infragistics.Win.UltraWinGrid.SortIndicator.None
            End If

            Me._isGroupByColumn = groupedBy

            If Not groupedBy Then
                ' When ungrouping, the column is taken out of the band's sorted columns, and any
                ' error during removal is ignored.
                If Me.Band.HasSortedColumns Then
                    If Me.Band.SortedColumns.Count > 0 Then
                        Try
                            Dim colIndex As Integer = Me.Band.SortedColumns.GetColumnIndex(Me)
                            If colIndex >= 0 Then
                                Me.Band.SortedColumns.Remove(colIndex)
                            End If
                        Catch
                        End Try
                    End If
                End If
            Else
                ' Set the sort status to the original (Prior to grouping) 
                Me.Band.SetSortedColumn(Me, sortInd, True, False)
            End If

            Me.NotifyPropChange(PropertyIds.IsGroupByColumn, Nothing)
        End If
    End Sub

    ''' <summary>
    ''' Toggles the column's sort direction from its group-by button. For an UltraGrid,
    ''' _sortIndicator is flipped only while BeforeSortChange fires, so handlers see the proposed
    ''' direction, and is restored before Cancel is checked; other grids fire no events, but the
    ''' toggle still happens.
    ''' </summary>
    Friend Sub ClickGroupByButton()
        Dim grid As UltraGrid = TryCast(Me.Band.Layout.Grid, UltraGrid)

        If grid IsNot Nothing Then
            Dim sIOld As SortIndicator = Me._sortIndicator ' Save to restore the property value

            If Infragistics.Win.UltraWinGrid.SortIndicator.Ascending = Me.SortIndicator Then
                Me._sortIndicator = Infragistics.Win.UltraWinGrid.SortIndicator.Descending
            Else
                Me._sortIndicator = Infragistics.Win.UltraWinGrid.SortIndicator.Ascending
            End If

            ' The event is cancelable.
            '
            Dim beforeSortChangedEvent As New BeforeSortChangeEventArgs(Me.Band, Me.Band.SortedColumns)

            grid.FireEvent(GridEventIds.BeforeSortChange, beforeSortChangedEvent)

            ' Restore the app's value
            Me._sortIndicator = sIOld

            If beforeSortChangedEvent.Cancel Then
                Return
            End If
        End If

        ' Any value other than Ascending, including None, switches to Ascending.
        If Infragistics.Win.UltraWinGrid.SortIndicator.Ascending = Me.SortIndicator Then
            Me.InternalSetSortIndicator(Infragistics.Win.UltraWinGrid.SortIndicator.Descending)
        Else
            Me.InternalSetSortIndicator(Infragistics.Win.UltraWinGrid.SortIndicator.Ascending)
        End If

        ' The band's sort is recomputed and the grid element marked dirty before the after event
        ' fires.
        Me.Band.SortedColumns.OnSortChanged()

        Me._band.Layout.DirtyGridElement()

        If grid IsNot Nothing Then
            grid.FireEvent(GridEventIds.AfterSortChange, New BandEventArgs(Me.Band))
        End If
    End Sub

    Friend Property TempIsGroupByColumn As Boolean
        Get
            Return Me._tempIsGroupByColumn
        End Get
        Set(value As Boolean)
            Me._tempIsGroupByColumn = value
        End Set
    End Property

    Protected Function ShouldSerializeIsGroupByColumn() As Boolean
        ' Only columns that are grouped serialize this setting.
        Return Me.IsGroupByColumn
    End Function

    <EditorBrowsable(EditorBrowsableState.Advanced)>
    Public Sub ResetIsGroupByColumn()
        ' Resetting goes through SetGroupByColumnStatus, so the column also leaves the band's
        ' sorted columns.
        Me.SetGroupByColumnStatus(False)
    End Sub

    ' Setting this flag alone does not move the column into a group-by band.
    Friend Sub InternalSetIsGroupByColumn(val As Boolean)
        ' Changes only the flag: no sort update and no property notification.
        If Me._isGroupByColumn <> val Then
            Me._isGroupByColumn = val
        End If
    End Sub

    Protected Function ShouldSerializeAllowGroupBy() As Boolean
        ' Only a value other than Default is serialized.
        Return Me._allowGroupBy <> DefaultableBoolean.Default
    End Function

    <EditorBrowsable(EditorBrowsableState.Advanced)>
    Public Sub ResetAllowGroupBy()
        Me.AllowGroupBy = DefaultableBoolean.Default
    End Sub

#End Region ' Group By

#Region "Swap List"

    Friend ReadOnly Property IsSwappingAllowed As Boolean
        Get
            ' Same rule as AllowSwapping: any resolved setting other than NotAllowed allows
            ' swapping.
            Dim allowSwapResolved As AllowColSwapping = Me.Band.AllowColSwappingResolved
            Return allowSwapResolved <> AllowColSwapping.NotAllowed
        End Get
    End Property

    ''' <summary>
    ''' Fills the drop-down with every other visible, non-chaptered column of the band, using the
    ''' column as the value and its header caption as the text. Under WithinGroup only columns in
    ''' the same group are added, and two ungrouped columns count as the same group.
    ''' </summary>
    Friend Sub CreateSwapList(swapDropDown As ValueList)
        Dim columns As ColumnsCollection = Me.Band.Columns

        If columns IsNot Nothing Then
            For i As Integer = 0 To columns.Count - 1
                Dim column As UltraGridColumn = columns(i)

                If column Is Me Then
                    Continue For
                End If

                ' Cannot swap with chapter columns
                If column.IsChaptered Then
                    Continue For
                End If

                If column.Hidden Then
                    Continue For
                End If

                Select Case Me.Band.AllowColSwappingResolved
                    Case AllowColSwapping.WithinGroup
                        If Me.Group Is column.Group Then
                            ' Add the column to the column swap list
                            swapDropDown.ValueListItems.Add(column, column.Header.Caption)
                        End If
                    Case Else
                        swapDropDown.ValueListItems.Add(column, column.Header.Caption)
                End Select
            Next
        End If
    End Sub

#End Region ' Swap List

#Region "AdjustForBorders"

    Friend Sub AdjustForRowBorders(ByRef rect As System.Drawing.Rectangle)
        ' Shrinks a cell rectangle so it sits inside the row's borders.
        Dim rowBorderStyle As UIElementBorderStyle = Me.Band.BorderStyleRowResolved

        Dim borderThickness As Integer = Me.Layout.GetBorderThickness(rowBorderStyle)

        ' if there's no border, we're done.
        If borderThickness < 1 Then
            Return
        End If

        ' get out at most borderThickness pixels, but don't remove more
        ' than the dimension minus 1 pixel.
        '
        Dim xBorder As Integer = (rect.Width \ 2) - (1 + borderThickness)
        Dim yBorder As Integer = (rect.Height \ 2) - (1 + borderThickness)

        ' the actual border thickness we're going to remove in each direction
        Dim yBT As Integer = Math.Max(0, Math.Min(borderThickness, yBorder))
        Dim xBT As Integer = Math.Max(0, Math.Min(borderThickness, xBorder))

        ' from the top, borders only overlap the top edge.
        '
        rect.Offset(0, yBT)
        rect.Height -= yBT

        ' With no horizontal inset left, the left and right edges stay as they are.
        If xBT < 1 Then
            Return
        End If

        ' if this is the first item, then the left border will overlap
        ' the right border for previous elements if there's no row selector
        ' adjacent.
        '
        If Me.FirstItem Then
            ' The left edge is skipped when adjacent borders can merge and a row selector sits
            ' next to the cell.
            If Not (Me.Layout.CanMergeAdjacentBorders(Me._band.BorderStyleRowResolved) AndAlso Me._band.RowSelectorExtent >= 1) Then
                rect.X += xBT
                rect.Width -= xBT
            End If
        End If

        ' The last item also gives up its right border width.
        If Me.LastItem Then
            rect.Width -= xBT
        End If
    End Sub

    ''' <summary>
    ''' Moves the rectangle to the row's offset for this column's display level and caps its height
    ''' so it never passes the original bottom. Example: top 0, bottom 60, offset 20, level height
    ''' 25 gives top 20 and height min(40,25)=25.
    ''' </summary>
    Friend Sub AdjustForCellLevel(ByRef rect As System.Drawing.Rectangle, Row As UltraGridRow)
        Dim bottom As Integer = rect.Bottom

        Dim displayLevel As Integer = Me.GetDisplayLevel()

        rect.Offset(0, Row.GetLevelOffset(displayLevel, True))
        rect.Height = Math.Min(bottom - rect.Top, Row.GetLevelHeight(displayLevel))
    End Sub

    ''' <summary>
    ''' Insets each side by the resolved cell spacing, capped the same way as for row borders.
    ''' Example: spacing 2, width 10 and border 1 give 5-2=3, so 2 is removed from each side and the
    ''' width drops to 6.
    ''' </summary>
    Friend Sub AdjustForCellSpacing(ByRef rect As System.Drawing.Rectangle)
        ' Use the resolved cell spacing.
        '
        Dim cellSpacingAmount As Integer = Me._band.CellSpacingResolved

        ' if there's no spacing, we're done.
        If cellSpacingAmount < 1 Then
            Return
        End If

        ' The cap uses the thickness of the layout's border style, not the row border style.
        Dim borderThickness As Integer = Me.Layout.GetBorderThickness(Me._band.Layout.BorderStyle)

        Dim xBorder As Integer = (rect.Width \ 2) - (1 + borderThickness)
        Dim yBorder As Integer = (rect.Height \ 2) - (1 + borderThickness)

        Dim yAmount As Integer = Math.Max(0, Math.Min(cellSpacingAmount, yBorder))
        Dim xAmount As Integer = Math.Max(0, Math.Min(cellSpacingAmount, xBorder))
        rect.Inflate(-xAmount, -yAmount)
    End Sub

#End Region ' AdjustForBorders

#Region "DropDown"

    ''' <summary>
    ''' A null text is treated as an empty string before the lookup.
    ''' </summary>
    Friend Function SelectDropDownItemFromText(text As String) As String
        If text Is Nothing Then
            text = String.Empty
        End If

        Dim itemIndex As Integer = -1

        ' The auto-edit case calls the value list's GetValue overload with the extra arguments 0
        ' and True; otherwise the plain overload is used.
        If Me._autoEdit Then
            Me._valueList.GetValue(text, itemIndex, 0, True)
        Else
            Me._valueList.GetValue(text, itemIndex)
        End If

        ' The selection is set even when no item matched, in which case it receives -1.
        Me.ValueList.SelectedItemIndex = itemIndex

        ' The item text is returned only for an index inside the list; otherwise the result is
        ' Nothing.
        If itemIndex >= 0 AndAlso itemIndex < Me._valueList.ItemCount Then
            Return Me._valueList.GetText(itemIndex)
        End If

        Return Nothing
    End Function

#End Region ' DropDown

End Class
