Imports System.ComponentModel
Imports System.Drawing
Imports System.Runtime.Serialization
Imports System.Windows.Forms
Imports Infragistics.Shared
Imports Infragistics.Shared.Serialization
Imports Infragistics.Win

#Region "ChildBandsCollection"

''' <summary>
''' The ChildBands collection contains UltraGridChildBand objects. Since UltraGridRow collections
''' are collections of UltraGridRow objects, each UltraGridRow has its own ChildBands collection. 
''' The ChildBands collection is keyed by the child band's relationship name.
''' </summary>
''' <seealso cref="UltraGridChildBand"/>
''' <seealso cref="UltraGridRow"/>
''' <seealso cref="GridRowsCollection"/> 
''' <seealso cref="UltraGridBand.ChildBands"/> 
Public Class ChildBandsCollection
    Inherits KeyedSubObjectsCollectionBase

    Private parentRowValue As UltraGridRow

    ''' <summary>
    ''' Constructor for a ChildBands collection.
    ''' </summary>
    ''' <param name="parentRow">The UltraGridRow whose ChildBands collection this is.</param>
    Friend Sub New(parentRow As UltraGridRow)
        MyBase.New()
        If parentRow Is Nothing Then
            Throw New ArgumentNullException(SR.GetString("LE_ArgumentNullException_45"))
        End If

        Me.parentRowValue = parentRow
    End Sub

    ''' <summary>
    ''' ChildBands collections are read-only.
    ''' </summary>
    Public Overrides ReadOnly Property IsReadOnly As Boolean
        Get
            Return True
        End Get
    End Property

    ''' <summary>
    ''' UltraGridRow this child bands collection belongs to.
    ''' </summary>
    Public ReadOnly Property ParentRow As UltraGridRow
        Get
            Return Me.parentRowValue
        End Get
    End Property

    ''' <summary>
    ''' Returns a UltraGridChildBand object from the collection using its numeric index.
    ''' </summary>
    Default Public ReadOnly Property Item(index As Integer) As UltraGridChildBand
        Get
            Return DirectCast(Me.GetItem(index), UltraGridChildBand)
        End Get
    End Property

    ''' <summary>
    ''' Returns a UltraGridChildBand object from the collection using its relationship name.
    ''' </summary>
    Default Public ReadOnly Property Item(key As String) As UltraGridChildBand
        Get
            Return DirectCast(Me.GetItem(key), UltraGridChildBand)
        End Get
    End Property

    ''' <summary>
    ''' Return a the ChildBand corresponding to the specified band.
    ''' </summary>
    Default Public ReadOnly Property Item(band As UltraGridBand) As UltraGridChildBand
        Get
            For i As Integer = 0 To Me.Count - 1
                If Me(i).Band Is band Then
                    Return Me(i)
                End If
            Next
            Return Nothing
        End Get
    End Property

    Public ReadOnly Property HasChildRows As Boolean
        Get
            For Each band As UltraGridChildBand In Me
                If band.Rows.Count > 0 Then
                    Return True
                End If
            Next
            Return False
        End Get
    End Property

    ''' <summary>
    ''' Refreshes cells in all rows in the collection.
    ''' </summary>
    Friend Sub Refresh(action As RefreshRow, refreshDescendantRows As Boolean)
        For Each band As UltraGridChildBand In Me
            ' evaluate the rows, but don't force it.
            If band.HaveRowsBeenInitialized Then
                band.Rows.Refresh(action, refreshDescendantRows)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Returns the first row from the childbands collection that is not being
    ''' excluded from enumeration. [Read Only]
    ''' </summary>
    ''' <remarks>
    ''' <p class="body">If card view is enabled and <see cref="UltraGridBand.CardSettings"/> has Style of CardAreaAllBands or MultiCardExpansion, the rows in bands whose CardView property is true will be skipped.</p>
    ''' </remarks>
    Public ReadOnly Property FirstRow As UltraGridRow
        Get
            Return Me.GetFirstRow(False)
        End Get
    End Property

    ''' <summary>
    ''' Returns the last row from the childbands collection that is not being
    ''' excluded from enumeration. [Read Only]
    ''' </summary>
    ''' <remarks>
    ''' <p class="body">If card view is enabled and <see cref="UltraGridBand.CardSettings"/> has Style of CardAreaAllBands, the rows in bands whose CardView property is true will be skipped.</p>
    ''' </remarks>
    Public ReadOnly Property LastRow As UltraGridRow
        Get
            Return Me.GetLastRow(False)
        End Get
    End Property

    Friend Function GetFirstRow(excludeCardBands As Boolean) As UltraGridRow
        For i As Integer = 0 To Me.Count - 1
            ' First find a band that is visible.
            If Not excludeCardBands OrElse Not Me(i).Band.CardView Then
                ' then look for a first row for this band.
                If Me(i).Rows.Count > 0 Then
                    Return Me(i).Rows(0)
                End If
            End If
        Next
        Return Nothing
    End Function

    Friend Function GetNextChildBand(band As UltraGridChildBand, excludeCardBands As Boolean) As UltraGridChildBand
        Dim bandIndex As Integer = Me.IndexOf(band) + 1

        ' Find the first non-excluded child band.
        If bandIndex >= 0 AndAlso bandIndex < Me.Count Then
            Do While bandIndex < Me.Count
                If Not excludeCardBands OrElse Not Me(bandIndex).Band.CardView Then
                    Return Me(bandIndex)
                End If
                bandIndex += 1
            Loop
        End If

        Return Nothing
    End Function

    Friend Function GetPreviousChildBand(band As UltraGridChildBand, excludeCardBands As Boolean) As UltraGridChildBand
        Dim bandIndex As Integer = Me.IndexOf(band) - 1

        If bandIndex >= 0 Then
            Do While bandIndex >= 0
                If Not excludeCardBands OrElse Not Me(bandIndex).Band.CardView Then
                    Return Me(bandIndex)
                End If
                bandIndex -= 1
            Loop
        End If

        Return Nothing
    End Function

    Friend Function GetLastRow(excludeCardBands As Boolean) As UltraGridRow
        For i As Integer = Me.Count - 1 To 0 Step -1
            ' First find a band that is visible.
            If Not excludeCardBands OrElse Not Me(i).Band.CardView Then
                ' then look for a last row for this band.
                If Me(i).Rows.Count > 0 Then
                    Return Me(i).Rows(Me(i).Rows.Count - 1)
                End If
            End If
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Property (overridden) return the initial capacity of the collection.
    ''' </summary>
    Protected Overrides ReadOnly Property InitialCapacity As Integer
        Get
            Return 3
        End Get
    End Property

    ''' <summary>
    ''' Returns an array containing the child bands in the collection.
    ''' </summary>
    ''' <remarks>
    ''' <p class="note"><b>Note:</b> This will evaluate the rows in the band if they have
    ''' not yet already been accessed, which could take time.</p>
    ''' </remarks>
    Public Overrides Property All As Object()
        Get
            Return MyBase.All
        End Get
        Set(value As Object())
            Throw New NotSupportedException()
        End Set
    End Property

#Region "Methods"

    Friend Overloads Function InternalAdd(ChildBand As UltraGridChildBand) As Integer
        Return MyBase.InternalAdd(ChildBand)
    End Function

    Friend Shadows Sub InternalClear()
        MyBase.InternalClear()
    End Sub

    Public ReadOnly Property Enumerator As ChildBandEnumerator
        Get
            Return New ChildBandEnumerator(Me)
        End Get
    End Property

#End Region ' Methods

    ''' <summary>
    ''' Returns true since the collection allows duplicate keys.
    ''' </summary>
    Public Overrides ReadOnly Property AllowDuplicateKeys As Boolean
        Get
            Return True
        End Get
    End Property

End Class

#End Region ' ChildBandsCollection

#Region "ChildBandEnumerator"

''' <summary>
''' Enumerator for the ChildBands collection.
''' </summary>
Public Class ChildBandEnumerator
    Inherits DisposableObjectEnumeratorBase

    ''' <summary>
    ''' Constructor for a ChildBandEnumerator.
    ''' </summary>
    ''' <param name="ChildBands">The ChildBands collection to be enumerated.</param>
    Public Sub New(ChildBands As ChildBandsCollection)
        MyBase.New(ChildBands)
    End Sub

    ''' <summary>
    ''' Returns the current ChildBand of the enumerator.
    ''' </summary>
    Public Shadows ReadOnly Property Current As UltraGridChildBand
        Get
            Return DirectCast(DirectCast(Me, System.Collections.IEnumerator).Current, UltraGridChildBand)
        End Get
    End Property
End Class

#End Region ' ChildBandEnumerator

''' <summary>
''' The ColScrollbarUIElement represents the scrollbar used by the ColScrollRegion when the scrollbars
''' are setup for one scrollbar per row.
''' </summary>
Public Class ColScrollbarUIElement
    Inherits Infragistics.Win.UltraWinScrollBar.ScrollBarUIElement

    Private colScrollRegionValue As ColScrollRegion

    ''' <summary>
    ''' Initializes a new <see cref="ColScrollbarUIElement"/>
    ''' </summary>
    ''' <param name="parent">The parent element</param>
    ''' <param name="scrollInfo">The <see cref="Infragistics.Win.UltraWinScrollBar.ScrollBarInfo"/> associated with this element.</param>
    Friend Sub New(parent As UIElement, scrollInfo As Infragistics.Win.UltraWinScrollBar.ScrollBarInfo)
        MyBase.New(parent, scrollInfo)
    End Sub

    ''' <summary>
    ''' Used to initialize this element with its ColScrollRegion and ScrollBarInfo.
    ''' </summary>
    Friend Sub initialize(colScrollRegion As ColScrollRegion, scrollInfo As Infragistics.Win.UltraWinScrollBar.ScrollBarInfo)
        Me.colScrollRegionValue = colScrollRegion
        Me.PrimaryContext = colScrollRegion
        Me.Reset(scrollInfo)
    End Sub

    ''' <summary>
    ''' Returns the associated <see cref="Infragistics.Win.UltraWinGrid.ColScrollRegion"/>.
    ''' </summary>
    Public ReadOnly Property ColScrollRegion As ColScrollRegion
        Get
            Return Me.colScrollRegionValue
        End Get
    End Property
End Class


''' <summary>
''' Base object for a scroll region in the grid. A scroll region can be for the vertical 
''' scrollbar, the horizontal scrollbar, or a specific level in a hierarchical data <see cref="Infragistics.Win.UltraWinGrid.UltraWinGridStyle.CombinedLevelScrollbars"/> style.
''' </summary>
''' <remarks>
''' <p class="body"> Scroll regions provide an inherent organization of the screen, telling the UI designer
''' what area is dedicated to a particular level or data. </p>
''' </remarks>
Public MustInherit Class ScrollRegionBase
    Inherits SubObjectBase

    Friend lastScrollType As ScrollEventType

    Private scrollbarValue As Scrollbar

    Private sizingModeValue As SizingMode

#Region "Constructor"

    Friend Sub New()
        MyBase.New()
    End Sub

    Friend Sub New(collection As ScrollRegionsCollectionBase)
        MyBase.New()
        Me.collectionValue = collection
    End Sub

    ' Reads what GetObjectData writes.
    Friend Sub New(info As SerializationInfo, context As StreamingContext)
        MyBase.New()
        For Each entry As SerializationEntry In info
            Select Case entry.Name
                Case "Hidden"
                    Me.hiddenValue = CType(Utils.DeserializeProperty(entry, GetType(Boolean), Me.hiddenValue), Boolean)
                Case "Scrollbar"
                    Me.scrollbarValue = CType(Utils.DeserializeProperty(entry, GetType(Scrollbar), Me.scrollbarValue), Scrollbar)
                Case "SizingMode"
                    Me.sizingModeValue = CType(Utils.DeserializeProperty(entry, GetType(SizingMode), Me.sizingModeValue), SizingMode)
                Case "Extent"
                    Me.extentValue = CType(Utils.DeserializeProperty(entry, GetType(Integer), Me.extentValue), Integer)
                Case "Tag"
                    MyBase.DeserializeTag(entry)
            End Select
        Next
    End Sub

#End Region ' Constructor

#Region "Layout"

    ''' <summary>
    ''' Returns the 'top level' layout object.
    ''' </summary>
    <Browsable(False)>
    <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>
    Public ReadOnly Property Layout As UltraGridLayout
        Get
            If Me.collectionValue IsNot Nothing Then
                Return Me.collectionValue.Layout
            End If

            Return Nothing
        End Get
    End Property

#End Region ' Layout

#Region "ClonedFrom"
    ''' <summary>
    ''' Returns the region this one was cloned from.
    ''' </summary>
    Protected ReadOnly Property ClonedFrom As ScrollRegionBase
        Get
            Return Me.clonedFromRegion
        End Get
    End Property

    ''' <summary>
    ''' Returns true if this scroll region belongs to a cloned layout.
    ''' </summary>
    Public ReadOnly Property IsClone As Boolean
        Get
            Return Me.clonedFromRegion IsNot Nothing
        End Get
    End Property
#End Region ' ClonedFrom

#Region "Methods"
    Friend Function OnScroll(scrollBar As Infragistics.Win.UltraWinScrollBar.ScrollBarInfo, scrollType As ScrollEventType, exitEditMode As Boolean) As Boolean
        Return Me.OnScroll(scrollBar, scrollType, exitEditMode, False)
    End Function

    Friend Function OnScroll(scrollBar As Infragistics.Win.UltraWinScrollBar.ScrollBarInfo, scrollType As ScrollEventType) As Boolean
        Return Me.OnScroll(scrollBar, scrollType, True, False)
    End Function

    Friend Sub OnScroll(sender As Object, e As ScrollEventArgs)
        If Me.Layout.ActiveCell IsNot Nothing AndAlso
            Me.Layout.ActiveCell.IsInEditMode Then
            ' BindingManagerBase.EndCurrentEdit will raise value commit events or throw
            ' DataError. If DataError is thrown and cell goes into recently exited mode,
            ' then we should not perform the scrolling operation because we don't want to 
            ' scroll the active cell out of the view when it's in recently exited edit mode.
            '
            Me.Layout.ActiveCell.ExitEditMode()

            If Me.Layout.ActiveCell IsNot Nothing AndAlso
                Me.Layout.ActiveCell.IsInEditMode Then
                If TypeOf sender Is Infragistics.Win.UltraWinScrollBar.ScrollBarInfo Then
                    ' The scrolling was cancelled, so propagate the current value
                    ' back to the scrollbar info that raised the event.
                    '
                    e.NewValue = DirectCast(sender, Infragistics.Win.UltraWinScrollBar.ScrollBarInfo).Value
                    DirectCast(sender, Infragistics.Win.UltraWinScrollBar.ScrollBarInfo).CancelScroll(True)
                End If
                Return
            End If
        End If

        Me.scrollBarInfoValue.Value = e.NewValue
        Me.inOnScrollValue = True
        Try
            Me.OnScroll(DirectCast(sender, Infragistics.Win.UltraWinScrollBar.ScrollBarInfo), e.Type)
        Finally
            Me.inOnScrollValue = False
        End Try

        ' Incase the scrolling got cancelled, propagate the scroll position back to
        ' the initiator of this event. In case of the RowScrollRegion or the
        ' ColScrollRegion, the grid will use the callbacks exposed by the 
        ' ScrollaBarInfo rather than this LFH. In that case, scrollbar info
        ' values are simply synced up with the values in RowScrollRegion and
        ' the ColScrollRegion objects.
        e.NewValue = Me.scrollBarInfoValue.Value
    End Sub

    Friend ReadOnly Property ScrollBarInfo As Infragistics.Win.UltraWinScrollBar.ScrollBarInfo
        Get
            If Me.scrollBarInfoValue Is Nothing Then
                Dim grid As UltraControlBase = If(Me.Layout Is Nothing, Nothing, Me.Layout.Grid)

                If Me.IsVerticalScrollbar Then
                    scrollBarInfoValue = New Infragistics.Win.UltraWinScrollBar.ScrollBarInfo(grid, System.Windows.Forms.Orientation.Vertical, Nothing)
                Else
                    scrollBarInfoValue = New Infragistics.Win.UltraWinScrollBar.ScrollBarInfo(grid, System.Windows.Forms.Orientation.Horizontal, Nothing)
                End If

                If Me.Layout IsNot Nothing Then
                    Me.scrollBarInfoValue.ScrollBarLook = Me.Layout.ScrollBarLook
                End If

                AddHandler Me.scrollBarInfoValue.Scroll, New ScrollEventHandler(AddressOf Me.OnScroll)
                ' Enable AutoDisable.
                '
                Me.scrollBarInfoValue.AutoDisable = True

                ' set the PriorityScrolling property
                If Me.Layout IsNot Nothing Then
                    Me.scrollBarInfoValue.PriorityScrolling = Me.Layout.PriorityScrolling
                End If

            End If

            Return Me.scrollBarInfoValue
        End Get
    End Property

    Friend ReadOnly Property HasScrollBarInfo As Boolean
        Get
            Return (Me.scrollBarInfoValue IsNot Nothing)
        End Get
    End Property

    ''' <summary>
    ''' Returns true if this is the scroll region for the vertical scrollbar.
    ''' </summary>
    Protected MustOverride ReadOnly Property IsVerticalScrollbar As Boolean

#End Region ' Methods

#Region "Overrides"

    ''' <summary>
    ''' Overridden. Called when the object is being disposed of.
    ''' </summary>
    ''' <remarks>
    ''' <seealso cref="DisposableObject.Dispose"/>
    ''' </remarks>
    Protected Overrides Sub OnDispose()
        ' Dispose the scroll bar info object.
        '
        If Me.scrollBarInfoValue IsNot Nothing Then
            RemoveHandler Me.scrollBarInfoValue.Scroll, New ScrollEventHandler(AddressOf Me.OnScroll)
            Me.scrollBarInfoValue.Dispose()
            Me.scrollBarInfoValue = Nothing
        End If
    End Sub

#End Region ' Overrides

#Region "Origins (Public and Internal)"

    ''' <summary>
    ''' Indicates the origin in device units.
    ''' </summary>
    ''' <remarks>
    ''' <p class="body">This is used when the scroll region is scrollable. It is the pixel value AFTER peripheral region is shown.</p>
    ''' </remarks>
    <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>
    Public Property Origin As Integer
        Get
            Return Me.originValue
        End Get
        Set(value As Integer)
            Me.originValue = value
        End Set
    End Property

#End Region ' Origins (Public and Internal)

#Region "Properties and Methods (Public and Internal)"

    Friend Sub GetObjectData(info As SerializationInfo, context As StreamingContext)
        info.AssemblyName = "Infragistics.Win.UltraWinGrid"

        If Me.ShouldSerializeHidden() Then
            Utils.SerializeProperty(info, "Hidden", Me.hiddenValue)
        End If

        If Me.ShouldSerializeScrollbar() Then
            Utils.SerializeProperty(info, "Scrollbar", Me.Scrollbar)
        End If

        If Me.ShouldSerializeSizingMode() Then
            Utils.SerializeProperty(info, "SizingMode", Me.SizingMode)
        End If

        ' Serialize the Extent property as well.
        '
        Utils.SerializeProperty(info, "Extent", Me.extentValue)

        MyBase.SerializeTag(info)
    End Sub

    Friend Sub InitCollection(collection As ScrollRegionsCollectionBase)
        Me.collectionValue = collection
    End Sub

    Friend ReadOnly Property Collection As ScrollRegionsCollectionBase
        Get
            Return Me.collectionValue
        End Get
    End Property


    Friend Property Extent As Integer
        Get
            Return Me.extentValue
        End Get
        Set(value As Integer)
            Me.extentValue = value
        End Set
    End Property

    ''' <summary>
    ''' A reference that indicates if the scroll region is the first scroll region
    ''' to be displayed.
    ''' </summary>
    Public ReadOnly Property IsFirstVisibleRegion As Boolean
        Get
            If Me.clonedFromRegion IsNot Nothing Then
                Return Me.clonedFromRegion.IsFirstVisibleRegion
            End If

            Return Me Is collectionValue.FirstVisibleRegion
        End Get
    End Property

    ''' <summary>
    ''' A reference that indicates if the scroll region is the last scroll region
    ''' to be displayed.
    ''' </summary>
    Public ReadOnly Property IsLastVisibleRegion As Boolean
        Get
            ' Account for clones and use the LastVisibleRegion of the
            ' ScrollRegionsCollection, which takes the actual status of
            ' the scrollbar into account.

            If Me.clonedFromRegion IsNot Nothing Then
                Return Me.clonedFromRegion.IsLastVisibleRegion
            End If

            Return Me Is collectionValue.LastVisibleRegion
        End Get
    End Property

    ''' <summary>
    ''' Returns or sets the rectangle for the scrollbar that is associated
    ''' with this scroll region.
    ''' </summary>
    Friend Property ScrollbarRect As Rectangle
        Get
            Return Me.scrollbarRectValue
        End Get
        Set(value As Rectangle)
            If Me.scrollbarRectSet Then
                If Me.ScrollbarRect.Equals(value) Then
                    Return
                End If
            End If
            Me.scrollbarRectValue = value
            Me.scrollbarRectSet = True
            If Me.scrollbarRectValue.IsEmpty Then
                If Me.scrollBarInfoValue IsNot Nothing AndAlso Me.scrollBarInfoValue.Visible Then
                    Me.scrollBarInfoValue.Hide() ' this way disabled takes priority
                End If
            Else
                Me.PositionScrollbar(True)
            End If
        End Set
    End Property

#End Region ' Properties and Methods (Public and Internal)

#Region "Member Variables"
    Protected collectionValue As ScrollRegionsCollectionBase = Nothing

    Private hiddenValue As Boolean = False

    Private originValue As Integer = 0

    Private extentValue As Integer = 0

    Private exclusiveItemsValue As HeadersCollection = Nothing

    Protected scrollbarRectValue As Rectangle
    Protected cachedScrollOriginValue As Integer
    Protected extentLastResize As Integer

    Protected scrollbarRectSet As Boolean = False

    Protected scrollbarPositionDirty As Boolean = False

    Protected regenerating As Boolean = False

    Protected originCached As Boolean = False

    Protected scrolling As Boolean = False

    Protected regeneratedDuringScrolling As Boolean = False

    Protected eventInterrupted As Boolean = False

    Protected dirtyGridElement As Boolean = False

    Protected scrollBarInfoValue As Infragistics.Win.UltraWinScrollBar.ScrollBarInfo = Nothing

    Protected clonedFromRegion As ScrollRegionBase = Nothing

    Private inOnScrollValue As Boolean = False

    Friend ReadOnly Property InOnScroll As Boolean
        Get
            Return Me.inOnScrollValue
        End Get
    End Property

    Friend Shared ReadOnly SCROLL_ORIGIN_BASE As Integer = 1073741824

#End Region ' Member Variables

#Region "Hidden"

    Private Function AreAnyOtherScrollRegionsVisible() As Boolean
        If Me.clonedFromRegion IsNot Nothing Then
            Return Me.clonedFromRegion.AreAnyOtherScrollRegionsVisible()
        End If

        Dim col As ScrollRegionsCollectionBase = Me.Collection

        If col IsNot Nothing Then
            For i As Integer = 0 To col.Count - 1
                Dim rgn As ScrollRegionBase = TryCast(col.GetItem(i), ScrollRegionBase)

                If rgn IsNot Nothing AndAlso
                    rgn IsNot Me AndAlso
                    Not rgn.Hidden Then
                    Return True
                End If
            Next
        End If

        Return False
    End Function

    ''' <summary>
    ''' Specifies if the scroll region will be visible.
    ''' </summary>
    ''' <remarks>
    ''' <p class="body">If set to true, the UltraGrid will not attempt to display this scroll region.</p>
    ''' </remarks>
    Public Property Hidden As Boolean
        Get
            Return Me.hiddenValue
        End Get
        Set(value As Boolean)
            If value <> Me.hiddenValue Then
                ' Check if there is atleast one scroll region that is visible and
                ' if not don't allow setting Hidden to true.
                '
                If value AndAlso Not AreAnyOtherScrollRegionsVisible() Then
                    Throw New ArgumentException(SR.GetString("LE_ArgumentException_258"))
                End If

                ' Have to check Layout.Disposed and the grid in addition to Disposed.
                '
                If value AndAlso Not Me.Disposed AndAlso Me.Layout IsNot Nothing AndAlso Not Me.Layout.Disposed AndAlso
                    Me.Layout.Grid IsNot Nothing AndAlso Not Me.Layout.Grid.IsDisposed Then
                    If Me Is Me.Layout.ActiveColScrollRegion Then
                        Me.Layout.Grid.InternalResetActiveColScrollRegion()
                    ElseIf Me Is Me.Layout.ActiveRowScrollRegion Then
                        Me.Layout.Grid.InternalResetActiveRowScrollRegion()
                    End If
                End If


                Me.hiddenValue = value

                If Me.Layout IsNot Nothing Then
                    Me.Layout.DirtyGridElement()
                End If
            End If
        End Set
    End Property

    Protected Function ShouldSerializeHidden() As Boolean
        Return Me.hiddenValue
    End Function

    ''' <summary>
    ''' Resets the Hidden property to its default value which is false.
    ''' </summary>
    Public Sub ResetHidden()
        Me.Hidden = False
    End Sub

#End Region ' Hidden

#Region "Invalidate"

    ''' <summary>
    ''' Invalidates the Rect for this scroll region. The invalidateRect is intersected with the Rect.
    ''' </summary>
    ''' <param name="intersectRect"></param>
    Friend Sub Invalidate(intersectRect As Rectangle)
        ' we should get the rect from derived elements since things
        ' like col regions can have non-contigous pieces (pat & other cols may
        ' be side by side on left)

        ' Don't invalidate during printing.
        If Not Me.Layout.IsDisplayLayout Then
            Return
        End If

        ' Use IntersectsWith instead of creating new rectangles.
        ' 
        If intersectRect.IntersectsWith(Me.Rect) Then
            intersectRect.Intersect(Me.Rect)
            Me.Layout.Grid.ControlForGridDisplay.Invalidate(intersectRect)
        End If
    End Sub

    ''' <summary>
    ''' Invalidates the Rect for this scroll region.
    ''' </summary>
    Friend Sub Invalidate()
        ' Don't invalidate during printing.
        If Not Me.Layout.IsDisplayLayout Then
            Return
        End If

        Me.Layout.Grid.ControlForGridDisplay.Invalidate(Me.Rect)
    End Sub

#End Region ' Invalidate

#Region "Property Modification Methods"

    ''' <summary>
    ''' Used to determine if a property's value has been changed by the developer.
    ''' </summary>
    ''' <returns></returns>
    Public Overridable Function ShouldSerialize() As Boolean
        Return Me.ShouldSerializeHidden() OrElse
            Me.ShouldSerializeScrollbar() OrElse
            Me.ShouldSerializeSizingMode() OrElse
            MyBase.ShouldSerializeTag()
    End Function

    ''' <summary>
    ''' Resets properties to their default values.
    ''' </summary>
    Public Overridable Sub Reset()
        Me.ResetHidden()
        Me.ResetScrollbar()
        Me.ResetSizingMode()
        MyBase.ResetTag()
    End Sub

#End Region ' Property Modification Methods

#Region "Scrollbar"

    ''' <summary>
    ''' Returns or sets if a scrollbar is displayed for the column or row scrolling region.
    ''' </summary>
    ''' <remarks>
    ''' <p class="body">A value of Scrollbar.Show will result in the scrollbar being displayed regardless of
    ''' whether there is enough room in the grid's size.
    ''' </p>
    ''' <p class="body">A value of Scrollbar.ShowIfNeeded will result in the scrollbar being dynamically 
    ''' displayed or hidden depending on the size of the viewing region. When the viewing region is larger than 
    ''' the region being scrolled, the scrollbar will be hidden.</p>
    ''' </remarks>
    Public Property Scrollbar As Scrollbar
        Get
            Return Me.scrollbarValue
        End Get
        Set(value As Scrollbar)
            If value <> Me.scrollbarValue Then
                If Not System.Enum.IsDefined(GetType(Infragistics.Win.UltraWinGrid.Scrollbar), value) Then
                    Throw New System.ArgumentException(SR.GetString("LE_ArgumentException_259"))
                End If

                Me.scrollbarValue = value

                ' Let the scroll region know.
                Me.NotifyPropChange(PropertyIds.Scrollbar, Nothing)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Used to determine if the user has modified the scrollbar to a 
    ''' desired value.
    ''' </summary>
    ''' <returns></returns>
    Protected Function ShouldSerializeScrollbar() As Boolean
        Return Infragistics.Win.UltraWinGrid.Scrollbar.Default <> Me.scrollbarValue
    End Function

    ''' <summary>
    ''' Resets the scrollbar to its default value.
    ''' </summary>
    Public Sub ResetScrollbar()
        Me.Scrollbar = Infragistics.Win.UltraWinGrid.Scrollbar.Default
    End Sub

#End Region ' Scrollbar

#Region "SizingMode"

    ''' <summary>
    ''' Specifies how a row scroll region will be sized when the number of rows in a 
    ''' band or child band change.
    ''' </summary>
    Public Property SizingMode As SizingMode
        Get
            Return Me.sizingModeValue
        End Get
        Set(value As SizingMode)
            If value <> Me.sizingModeValue Then
                If Not System.Enum.IsDefined(GetType(Infragistics.Win.UltraWinGrid.SizingMode), value) Then
                    Throw New System.ArgumentException(SR.GetString("LE_ArgumentException_260"))
                End If

                Me.sizingModeValue = value

                ' Let the scroll region know.
                Me.NotifyPropChange(PropertyIds.SizingMode, Nothing)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Used to determine if the user has modified the sizingMode to a
    ''' desired value.
    ''' </summary>
    ''' <returns></returns>
    Protected Function ShouldSerializeSizingMode() As Boolean
        Return Infragistics.Win.UltraWinGrid.SizingMode.Free <> Me.sizingModeValue
    End Function

    ''' <summary>
    ''' Resets the Sizing to its default value.
    ''' </summary>
    Public Sub ResetSizingMode()
        Me.SizingMode = Infragistics.Win.UltraWinGrid.SizingMode.Free
    End Sub

#End Region ' SizingMode

#Region "ShowScrollbar"

    ''' <summary>
    ''' Shows/Hides the scrollbar.
    ''' <param name="show">values to show/hide.</param>
    ''' <param name="resetScrollInfo">if true, calls ResetScrollInfo</param>
    ''' </summary>
    Protected Sub ShowScrollbar(show As Boolean, resetScrollInfo As Boolean)
        If show Then
            Me.ScrollBarInfo.Show()
        Else
            Me.ScrollBarInfo.Hide()
        End If

        If resetScrollInfo Then
            Me.ResetScrollInfo()
        End If
    End Sub

#End Region ' ShowScrollbar

#Region "ScrollbarResolved"

    ''' <summary>
    ''' Returns a scroll bar behavior that has been resolved from the default value.
    ''' Takes the Layout's setting into account.
    ''' </summary>
    Protected ReadOnly Property ScrollbarResolved As Scrollbar
        Get
            If Me.IsClone Then
                Return Me.ClonedFrom.ScrollbarResolved
            End If

            If Infragistics.Win.UltraWinGrid.Scrollbar.Default = Me.Scrollbar Then
                Select Case Me.Layout.ScrollbarsResolved
                    Case Scrollbars.None
                        Return Infragistics.Win.UltraWinGrid.Scrollbar.Hide
                    Case Scrollbars.Vertical
                        If Me.IsVerticalScrollbar Then
                            Return Infragistics.Win.UltraWinGrid.Scrollbar.Show
                        Else
                            Return Infragistics.Win.UltraWinGrid.Scrollbar.Hide
                        End If
                    Case Scrollbars.Horizontal
                        If Me.IsVerticalScrollbar Then
                            Return Infragistics.Win.UltraWinGrid.Scrollbar.Hide
                        Else
                            Return Infragistics.Win.UltraWinGrid.Scrollbar.Show
                        End If
                    Case Scrollbars.Both
                        Return Infragistics.Win.UltraWinGrid.Scrollbar.Show
                    Case Scrollbars.Automatic
                        Return Infragistics.Win.UltraWinGrid.Scrollbar.ShowIfNeeded
                    Case Else
                        Return Infragistics.Win.UltraWinGrid.Scrollbar.Show
                End Select
            End If
            Return Me.Scrollbar
        End Get
    End Property

#End Region ' ScrollbarResolved

#Region "ExclusiveItems"

    Friend ReadOnly Property ExclusiveItems As HeadersCollection
        Get
            If Me.exclusiveItemsValue Is Nothing Then
                Me.exclusiveItemsValue = New HeadersCollection(0)
            End If

            Return Me.exclusiveItemsValue
        End Get
    End Property

    Friend ReadOnly Property HasExclusiveItems As Boolean
        Get
            Return Me.exclusiveItemsValue IsNot Nothing AndAlso Me.exclusiveItemsValue.Count > 0
        End Get
    End Property

#End Region ' ExclusiveItems

#Region "Abstract Methods"

    ''' <summary>
    ''' Handles scrolling.
    ''' </summary>
    Friend MustOverride Function OnScroll(scrollBar As Infragistics.Win.UltraWinScrollBar.ScrollBarInfo, scrollType As ScrollEventType, exitEditMode As Boolean, invalidateRegion As Boolean) As Boolean

    ''' <summary>
    ''' Returns the rectangle for the ScrollRegionBase.
    ''' </summary>
    Public MustOverride ReadOnly Property Rect As Rectangle

    ''' <summary>
    ''' An abstract method for resetting the scrollinfo for the scroll region.
    ''' </summary>
    Protected MustOverride Sub ResetScrollInfo()

#End Region ' Abstract Methods

    ' Added CheckIfSizeChanged method to the scroll region classes.
    '
    Friend MustOverride Sub CheckIfSizeChanged()

#Region "WillScrollbarBeShown"

    ''' <summary>
    ''' Returns true if a scrollbar will be shown for the provided extent
    ''' </summary>
    ''' <param name="assumeRowScrollbarsVisible">When provided as true, the current check assumes that any
    ''' row scrollbars are shown!</param>
    ''' <returns>True if the scrollbar will be shown. False is the scrollbar will not be shown.</returns>
    Friend MustOverride Function WillScrollbarBeShown(assumeRowScrollbarsVisible As Boolean) As Boolean

    ''' <summary>
    ''' Calls WillScrollBarBeShown with the assumeRowScrollbarsVisible parameter set to false.
    ''' </summary>
    ''' <returns>The result of the WillScrollBarBeShow return.</returns>
    Friend Function WillScrollbarBeShown() As Boolean
        Return Me.WillScrollbarBeShown(False)
    End Function

#End Region ' WillScrollbarBeShown

#Region "CanScrollbarBeShown"

    Friend ReadOnly Property CanScrollbarBeShown As Boolean
        Get
            Select Case Me.ScrollbarResolved
                Case Infragistics.Win.UltraWinGrid.Scrollbar.ShowIfNeeded, Infragistics.Win.UltraWinGrid.Scrollbar.Show
                    Return True
                Case Infragistics.Win.UltraWinGrid.Scrollbar.Hide
                    Return False
                Case Else
                    Return True
            End Select
        End Get
    End Property

#End Region ' CanScrollbarBeShown

#Region "PositionScrollbar"

    ''' <summary>
    ''' Abstract method that is called to position the scrollbar.
    ''' </summary>
    ''' <param name="resetScrollInfo"></param>
    Friend MustOverride Sub PositionScrollbar(resetScrollInfo As Boolean)

#End Region ' PositionScrollbar

#Region "SetOriginAndExtent"

    Friend Overridable Sub SetOriginAndExtent(origin As Integer, extent As Integer)
        If Me.originValue = origin AndAlso
            Me.extentValue = extent Then
            Me.PositionScrollbar(False)
            Return
        End If


        Me.originValue = origin
        Me.extentValue = extent

        Me.PositionScrollbar(True)
    End Sub

#End Region ' SetOriginAndExtent

#Region "CachedScrollOrigin"

    Friend ReadOnly Property CachedScrollOrigin As Integer
        Get
            Return Me.cachedScrollOriginValue - SCROLL_ORIGIN_BASE
        End Get
    End Property

#End Region ' CachedScrollOrigin

#Region "BrushOrigin"

    Friend ReadOnly Property BrushOrigin As Integer
        Get
            Return Me.cachedScrollOriginValue Mod 8
        End Get
    End Property

#End Region ' BrushOrigin

#Region "PenOrigin"

    Friend ReadOnly Property PenOrigin As Integer
        Get
            Return Me.cachedScrollOriginValue Mod 2
        End Get
    End Property

#End Region ' PenOrigin

End Class
