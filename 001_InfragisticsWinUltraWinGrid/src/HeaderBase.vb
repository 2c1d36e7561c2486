#Region "Imports"

Imports System.ComponentModel
Imports System.Drawing
Imports System.Drawing.Drawing2D
Imports Infragistics.Shared
Imports Infragistics.Win
Imports Infragistics.Win.AppStyling.Runtime

#End Region

#Region "HeaderBase Class"

''' <summary>
''' The base class for ColumnHeader and GroupHeader.
''' </summary>
<TypeConverter(GetType(System.ComponentModel.ExpandableObjectConverter))> _
Public MustInherit Class HeaderBase
    Inherits GridItemBase
    Implements IValueListOwner


    Friend Sub New()
    End Sub

#Region "Private Variables"

    ''' <summary>
    ''' A variable that represents the top location of a band or the left location
    ''' of a column.
    ''' </summary>
    Private originValue As Integer = 0

    ''' <summary>
    ''' A boolean variable that specifies whether the column or group represented
    ''' by this header is the first visible object in its parent band.
    ''' </summary>
    Private firstItemValue As Boolean = False

    ''' <summary>
    ''' A boolean variable used to indicate whether the column or group represented
    ''' by this header is the last visible object in its parent band.
    ''' </summary>
    Private lastItemValue As Boolean = False

#End Region ' Private Variables

#Region "Abstract Members"

    ''' <summary>
    ''' Returns a value indicating whether the header is hidden.
    ''' </summary>
    Friend MustOverride ReadOnly Property Hidden() As Boolean

    ''' <summary>
    ''' Returns a value indicating whether the specified point is a valid drop area.
    ''' </summary>
    Friend MustOverride Function IsValidDropArea(ByVal dropLocationInfo As DropLocationInfo, ByVal point As Point) As Boolean

#End Region ' Abstract Members

#Region "Public Methods"

    <Browsable(False), _
     DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    Public Overrides ReadOnly Property IsTabStop() As Boolean
        Get
            ' Headers never take part in tab navigation.
            Return False
        End Get
    End Property

    Protected Friend Function ShouldSerialize() As Boolean
        ' The header is persisted when any one of its properties differs from its default.
        Return Me.ShouldSerializeAppearance OrElse _
               MyBase.ShouldSerializeTag OrElse _
               Me.ShouldSerializeCaption OrElse _
               Me.ShouldSerializeEnabled OrElse _
               Me.ShouldSerializeVisiblePosition OrElse _
               Me.ShouldSerializeExclusiveColScrollRegion
    End Function

    ''' <summary>
    ''' Resets an item's property to its default value.
    ''' </summary>
    Public Sub Reset()
        ' VisiblePosition and Tag are not reset here.
        Me.ResetAppearance()
        Me.ResetCaption()
        Me.ResetEnabled()
        Me.ResetExclusiveColScrollRegion()
    End Sub

    ''' <summary>
    ''' Gets a value indicating whether the corresponding UltraGridColumn object 
    ''' is the first visible object in its parent band. 
    ''' </summary>
    ''' <remarks>
    ''' <para class="note"><b>Note: </b>This property is not initialized before a layout has been displayed in the GUI.</para>
    ''' </remarks>
    Friend Overridable Property FirstItem() As Boolean
        Get
            Return Me.firstItemValue
        End Get
        Set(ByVal Value As Boolean)
            Me.firstItemValue = Value
        End Set
    End Property

    ''' <summary>
    ''' Copies the state and members of a HeaderBase object with the default properties.
    ''' </summary>
    ''' <param name="source">Object from which the settings will be copied.  The <i>source</i> object will typically 
    ''' be of the same type as the object on which this method is being called.</param>
    ''' <param name="categories">Indicates which categories of properties should be copied.</param>
    Friend Sub InitializeFrom(ByVal source As HeaderBase, ByVal categories As PropertyCategories)

        Dim copyProps As Boolean = ((categories And PropertyCategories.Bands) <> 0)

        ' special case: if this header is actually a group, then 
        ' only copy the heading props when the group categories are requested as well
        If copyProps AndAlso Me.IsGroup Then
            ' A group header needs both bits of the mask 12 in categories, on top of the Bands
            ' bit, before anything is copied. A column header needs only the Bands bit.
            copyProps = (12 = (CInt(categories) And 12))
        End If

        If Not copyProps Then
            Return
        End If

        Me.enabledValue = source.enabledValue

        ' The source holder is cloned so the two headers never share one holder. When the
        ' source has none, this header's appearance is reset instead of kept.
        If Not source.appearanceHolderValue Is Nothing Then
            If Not Me.appearanceHolderValue Is Nothing Then
                RemoveHandler Me.appearanceHolderValue.SubObjectPropChanged, MyBase.SubObjectPropChangeHandler
            End If
            Me.appearanceHolderValue = source.appearanceHolderValue.Clone()
            AddHandler Me.appearanceHolderValue.SubObjectPropChanged, MyBase.SubObjectPropChangeHandler
        Else
            Me.ResetAppearance()
        End If

        ' The raw field is copied, so a source showing only the default caption leaves this
        ' caption null and still following its own default.
        Me.Caption = source.captionValue

        If Not source.exclusiveColScrollRegionValue Is Nothing AndAlso _
                Not Me.Band.Layout.ColScrollRegions Is Nothing Then
            ' The source's region belongs to another layout and the setter rejects those. It
            ' is matched by index in this band's layout instead. An index out of range keeps
            ' the current region.
            Dim index As Integer = source.exclusiveColScrollRegionValue.Index
            If index >= 0 AndAlso _
                    index < Me.Band.Layout.ColScrollRegions.Count Then
                Me.exclusiveColScrollRegionValue = Me.Band.Layout.ColScrollRegions(index)
            End If
        End If

        ' The position is copied only when the source would persist it. Otherwise this header
        ' keeps its own position.
        If source.ShouldSerializeVisiblePosition() Then
            Me.visiblePos = source.visiblePos
        End If

        If source.ShouldSerializeTag() Then
            Me.tagValue = source.Tag
        End If
    End Sub


    ''' <summary>
    ''' Gets a value indicating whether the corresponding UltraGridColumn object 
    ''' is the last visible object in its parent band. 
    ''' </summary>
    ''' <remarks>
    ''' <para class="note"><b>Note: </b>This property is not initialized before a layout has been displayed in the GUI.</para>
    ''' </remarks>
    Friend Overridable Property LastItem() As Boolean
        Get
            Return Me.lastItemValue
        End Get
        Set(ByVal Value As Boolean)
            Me.lastItemValue = Value
        End Set
    End Property

    <Browsable(False), _
     DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    Public ReadOnly Property Column() As UltraGridColumn
        Get
            Return Me.GetColumn()
        End Get
    End Property

    <Browsable(False), _
     DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    Public Overridable ReadOnly Property [Group]() As UltraGridGroup
        Get
            Return Nothing
        End Get
    End Property

    ''' <summary>
    ''' Called when the related column or band has been removed from a synched group.
    ''' </summary>
    Friend Overridable Sub InitSynchronization()
    End Sub

#Region "Caption"

    ''' <summary>
    ''' Returns or sets the text that will appear in the header of the associated column 
    ''' or identifier for the associated group.
    ''' </summary>
    <Localizable(True), _
     LocalizedCategory("LC_Appearance"), _
     LocalizedDescription("LD_HeaderBase_P_Caption")> _
    Public Property [Caption]() As String
        Get
            ' A null caption means the default caption. ResetCaption stores Nothing rather
            ' than the default text, so the displayed text follows DefaultHeaderCaption.
            If Me.captionValue Is Nothing Then
                Return Me.DefaultHeaderCaption
            End If
            Return Me.captionValue
        End Get
        Set(ByVal Value As String)
            ' No equality check is made, so assigning the same text still raises a Caption
            ' change notification.
            Me.captionValue = Value
            Me.NotifyPropChange(PropertyIds.Caption, Nothing)
        End Set
    End Property

    Protected Overridable Function ShouldSerializeCaption() As Boolean
        If Me.captionValue Is Nothing Then
            Return False
        End If

        ' A caption that equals the default text is not persisted, even when it was set
        ' explicitly.
        Return Me.captionValue <> Me.DefaultHeaderCaption
    End Function


    ''' <summary>
    ''' Resets Caption property to its default state
    ''' </summary>
    Public Sub ResetCaption()
        Me.Caption = Nothing
    End Sub

    ''' <summary>
    ''' Returns the text that will be used to describe this header. 
    ''' </summary>
    Friend MustOverride ReadOnly Property [DefaultHeaderCaption]() As String

#End Region ' Caption

#End Region ' Public Methods

#Region "Internal Methods"

    ''' <summary>
    ''' Returns the extent of the column or group represented by this header.
    ''' </summary>
    Friend MustOverride ReadOnly Property [Extent]() As Integer


    ''' <summary>
    ''' Returns the height of the header object. Returns -1 if height is dependent on other factors.
    ''' </summary>
    <Browsable(False), _
     DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    Public MustOverride ReadOnly Property [Height]() As Integer

    ''' <summary>
    ''' Gets the actual width of the header object.
    ''' </summary>
    ''' <param name="ignoreDraggingWidth">Specifies whether the dragging width should be taken into account.</param>
    ''' <returns>The actual width of the header object</returns>
    Friend MustOverride Function GetActualWidth(ByVal ignoreDraggingWidth As Boolean) As Integer


    ''' <summary>
    ''' Returns the value that represents the origin of a band or column.
    ''' </summary>
    Friend ReadOnly Property Origin() As Integer
        Get
            Return Me.originValue
        End Get
    End Property

    Friend Overridable Sub SetOrigin(ByVal origin As Integer)
        Me.originValue = origin
    End Sub

#Region "Selected"

    ''' <summary>
    ''' Gets or sets a value that determines whether the header is selected.
    ''' </summary>
    ''' <remarks>
    ''' <para class="note"><b>Note: </b>This property is not initialized before a layout has been displayed in the GUI.</para>
    ''' </remarks>
    <Browsable(False), _
     DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    Public Overrides Property Selected() As Boolean
        Get
            Return Me.selectedValue
        End Get
        Set(ByVal Value As Boolean)
            If Me.selectedValue <> Value Then
                ' When a grid is present, selection goes through the grid and it sets the
                ' flag. Without a grid only the local flag changes and a notification is
                ' raised.
                Dim grid As UltraGrid = TryCast(Me.Band.Layout.Grid, UltraGrid)

                If Not grid Is Nothing Then
                    Dim singleSelect As Boolean = True
                    ' Only column headers consult the band's column selection strategy. Group
                    ' headers and column headers with no strategy are always selected as
                    ' single selection.
                    If TypeOf Me Is ColumnHeader Then
                        Dim strategy As SelectionStrategyBase = CType(Me.Band, ISelectionStrategyProvider).SelectionStrategyColumn
                        If strategy IsNot Nothing Then singleSelect = strategy.IsSingleSelect
                    End If

                    grid.InternalSelectItem(Me, singleSelect, Value)
                Else
                    Me.selectedValue = Value

                    Me.NotifyPropChange(PropertyIds.Selected, Nothing)
                End If
            End If
        End Set
    End Property

    ''' <summary>
    ''' This sets the flag with no notification and no grid selection logic, and is used when
    ''' the grid updates selection itself.
    ''' </summary>
    Friend Sub SetSelectedFlag(ByVal selected As Boolean)
        Me.selectedValue = selected
    End Sub

#End Region ' Selected

#Region "Appearance Property"

    ''' <summary>
    ''' Called to initialize the appearance holder 'appearance collection'. Need to do 
    ''' this because the appearances holder collection pointer is lost upon a copy of a band 
    ''' or a layout.
    ''' </summary>
    Friend Sub InitAppearanceHolder()
        If Not Me.Band Is Nothing AndAlso Not Me.appearanceHolderValue Is Nothing Then
            Me.appearanceHolderValue.Collection = Me.Band.Layout.Appearances
        End If
    End Sub

    ''' <summary>
    ''' Returns or sets the object that controls the appearance of the caption area or group header.
    ''' </summary>
    <LocalizedCategory("LC_Appearance"), _
     LocalizedDescription("LD_HeaderBase_P_Appearance"), _
     DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)> _
    Public Property Appearance() As AppearanceBase
        Get
            ' Reading Appearance creates the holder and hooks its change event. Merely reading
            ' the property can therefore leave a holder on the header.
            If Me.appearanceHolderValue Is Nothing Then
                Me.appearanceHolderValue = New AppearanceHolder
                AddHandler Me.appearanceHolderValue.SubObjectPropChanged, MyBase.SubObjectPropChangeHandler
            End If

            ' The holder's collection is reassigned on every access because it can be lost
            ' when a band or layout is copied.
            If Not Me.Band Is Nothing AndAlso Not Me.Band.Layout Is Nothing Then
                Me.appearanceHolderValue.Collection = Me.Band.Layout.Appearances
            End If

            Return Me.appearanceHolderValue.Appearance
        End Get
        Set(ByVal value As AppearanceBase)
            ' Assigning the appearance the holder already has does nothing and raises no
            ' notification.
            If Me.appearanceHolderValue Is Nothing OrElse _
                    Not Me.appearanceHolderValue.HasAppearance OrElse _
                    Me.appearanceHolderValue.Appearance IsNot value Then
                If Me.appearanceHolderValue Is Nothing Then
                    Me.appearanceHolderValue = New AppearanceHolder
                    AddHandler Me.appearanceHolderValue.SubObjectPropChanged, MyBase.SubObjectPropChangeHandler
                End If

                If Not Me.Band Is Nothing AndAlso Not Me.Band.Layout Is Nothing Then
                    Me.appearanceHolderValue.Collection = Me.Band.Layout.Appearances
                End If

                Me.appearanceHolderValue.Appearance = value
                Me.NotifyPropChange(PropertyIds.Appearance, Nothing)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Returns true if the header has an appearance object.
    ''' </summary>
    <Browsable(False), _
     DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    Public ReadOnly Property HasAppearance() As Boolean
        Get
            Return Not Me.appearanceHolderValue Is Nothing AndAlso Me.appearanceHolderValue.HasAppearance
        End Get
    End Property

    Protected Function ShouldSerializeAppearance() As Boolean
        Return Me.HasAppearance AndAlso Me.appearanceHolderValue.ShouldSerialize
    End Function

    Public Sub ResetAppearance()
        ' A notification is raised only when an appearance existed, so resetting a header with
        ' none is silent.
        If Me.HasAppearance Then
            Me.appearanceHolderValue.Reset()
            Me.NotifyPropChange(PropertyIds.Appearance)
        End If
    End Sub

#End Region ' Appearance Property

#End Region ' Internal Methods

#Region "Internal Methods Requiring Further Review"

    Friend Overrides ReadOnly Property IsDisabled() As Boolean
        Get
            Return Not Me.enabledValue
        End Get
    End Property

    ''' <summary>
    ''' Returns or sets a value that indicates if the grid item is enabled.
    ''' </summary>
    <LocalizedCategory("LC_Behavior"), _
     LocalizedDescription("LD_HeaderBase_P_Enabled")> _
    Public Property [Enabled]() As Boolean
        Get
            Return Me.enabledValue
        End Get

        Set(ByVal Value As Boolean)
            ' Only real changes raise an Enabled notification.
            If Me.enabledValue <> Value Then
                Me.enabledValue = Value
                Me.NotifyPropChange(PropertyIds.Enabled, Nothing)
            End If
        End Set
    End Property

    Protected Function ShouldSerializeEnabled() As Boolean
        Dim enableDefaultValue As Boolean = True

        Return (Me.enabledValue <> enableDefaultValue)
    End Function

    ''' <summary>
    ''' Resets the Enabled property
    ''' </summary>
    Public Sub ResetEnabled()
        ' Enabled defaults to True, which matches ShouldSerializeEnabled.
        Me.Enabled = True
    End Sub


    ''' <summary>
    ''' Gets the first visible column.
    ''' </summary>
    ''' <param name="includeNonActivateable">Indicates whether we want to include
    ''' columns that are not activatible by keyboard</param>
    Friend Overridable Function GetFirstVisibleCol(ByVal includeNonActivateable As Boolean) As UltraGridColumn
        Return Nothing
    End Function

    Friend Overridable Function GetNextVisibleCol(ByVal column As UltraGridColumn, _
                                                  ByVal includeNonActivateable As Boolean) As UltraGridColumn
        Return Nothing
    End Function

    Friend Overridable Function GetPrevVisibleCol(ByVal column As UltraGridColumn, _
                                                  ByVal includeNonActivateable As Boolean) As UltraGridColumn
        Return Nothing
    End Function

    Friend Overridable Function GetLastVisibleCol(ByVal includeNonActivateable As Boolean) As UltraGridColumn
        Return Nothing
    End Function

    Friend Overridable Function GetVisibleColAbove(ByVal column As UltraGridColumn, _
                                                   ByVal topMost As Boolean, _
                                                   ByVal includeNonActivateable As Boolean) As UltraGridColumn
        Return Nothing
    End Function

    ''' <summary>
    ''' Gets the column beneath the column in multilayout band
    ''' </summary>
    ''' <param name="column">below which to get</param>
    ''' <param name="bottomMost">true to get the bottommost column</param>
    ''' <param name="includeNonActivateable">Indicates whether columns that are not activateable are included.</param>
    Friend Overridable Function GetVisibleColBelow(ByVal column As UltraGridColumn, _
                                                   ByVal bottomMost As Boolean, _
                                                   ByVal includeNonActivateable As Boolean) As UltraGridColumn
        Return Nothing
    End Function

    ''' <summary>
    ''' Returns a value indicating whether the header object represents a group.
    ''' </summary>
    Friend Overridable ReadOnly Property IsGroup() As Boolean
        Get
            Return False
        End Get
    End Property

    ''' <summary>
    ''' Used to adjust a rectangle to take the row's cell level into account.
    ''' </summary>
    ''' <param name="rect">Rectangle to be adjusted to reflect the level of the cells in the column.</param>
    ''' <param name="row">The row that the rect variable applies to.  May vary from the row associated with this header if data is synchronized.</param>
    Friend Overridable Sub AdjustForCellLevel(ByRef rect As Rectangle, ByVal row As UltraGridRow)
        ' Default implementation does nothing
    End Sub

    ''' <summary>
    ''' Used to adjust a rectangle to take the appearance's picture position and cell content area into account.
    ''' </summary>
    ''' <param name="rect">Rectangle to be adjusted to reflect the cell content area.</param>
    ''' <param name="rcPicture">Rectangle whose X and Y will be populated to represent the upper-left corner 
    ''' of the displayed picture.  If no picture is displayed, this parameter is an empty rectangle.</param>
    ''' <param name="resolvedCellAppearance">AppearanceData that represents the resolved appearance that will 
    ''' be used on a particular cell.</param>
    ''' <returns>Boolean value that represents whether any adjustments were made for the cell picture.</returns>
    Friend Overridable Function AdjustForCellPicture(ByRef rect As Rectangle, ByRef rcPicture As Rectangle, ByRef resolvedCellAppearance As AppearanceData) As Boolean
        ' Default implementation does nothing
        Return False
    End Function

#End Region ' Internal Methods Requiring Further Review

#Region "Private Methods"

#Region "ExclusiveColScrollRegion"

    Friend ReadOnly Property ExclusiveColScrollRegionResolved() As ColScrollRegion
        Get
            Dim scrollRegion As ColScrollRegion = Me.ExclusiveColScrollRegion
            Dim colHeader As ColumnHeader = TryCast(Me, ColumnHeader)

            ' If the group of the column is exclusive to a particular scroll
            ' region make sure to take that into account.
            '
            If Not colHeader Is Nothing AndAlso Not colHeader.Column.Group Is Nothing Then
                ' A grouped column takes its group's region. This applies even when the group
                ' has none, which overrides the column's own setting.
                scrollRegion = colHeader.Column.Group.Header.ExclusiveColScrollRegion
            End If

            Return scrollRegion
        End Get
    End Property

    ''' <summary>
    ''' Gets or sets the horizontally scrolling region with
    ''' which the associated column or group will be confined
    ''' to.
    ''' </summary>
    <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    Public Property ExclusiveColScrollRegion() As ColScrollRegion
        Get
            ' In card view or with AutoFitColumns no exclusive region applies. The stored
            ' region is kept and still persisted, because
            ' ShouldSerializeExclusiveColScrollRegion reads the field.
            If Me.Band.CardView OrElse Me.Band.Layout.AutoFitColumns Then
                Return Nothing
            End If

            ' A disposed region is dropped on the next read, so callers never receive it.
            If Not Me.exclusiveColScrollRegionValue Is Nothing AndAlso _
                Me.exclusiveColScrollRegionValue.Disposed Then
                Me.exclusiveColScrollRegionValue = Nothing
            End If

            Return Me.exclusiveColScrollRegionValue
        End Get
        Set(ByVal value As ColScrollRegion)
            If Me.exclusiveColScrollRegionValue IsNot value Then
                ' A region from another layout raises ArgumentException. Nothing is checked
                ' when the band is not set.
                If Not value Is Nothing AndAlso Not Me.Band Is Nothing AndAlso _
                    Not value.Layout Is Me.Band.Layout Then
                    Throw New ArgumentException(SR.GetString("LE_ArgumentException_160"))
                End If

                Me.exclusiveColScrollRegionValue = value
                Me.NotifyPropChange(PropertyIds.ExclusiveColScrollRegion, Nothing)
            End If
        End Set
    End Property

    Protected Function ShouldSerializeExclusiveColScrollRegion() As Boolean
        ' This reads the field directly, so a region hidden by card view or AutoFitColumns is
        ' still persisted.
        Return Not exclusiveColScrollRegionValue Is Nothing
    End Function

    ''' <summary>
    ''' Resets ExclusiveColScrollRegion property to its default state
    ''' </summary>
    Public Sub ResetExclusiveColScrollRegion()
        Me.ExclusiveColScrollRegion = Nothing
    End Sub

#End Region ' ExclusiveColScrollRegion

#End Region ' Private Methods

#Region "Friend Methods"

    ''' <summary>
    ''' Gets the actual width of the header object.
    ''' </summary>
    ''' <returns>The actual width of the header object</returns>
    Friend Function GetActualWidth() As Integer
        Return Me.GetActualWidth(False)
    End Function

    ''' <summary>
    ''' Used to avoid accidental persistence of value. Only persist value if it is not set.
    ''' </summary>
    Friend ReadOnly Property SerializedVisiblePosition() As Integer
        Get
            ' Reading this property has a side effect. A negative visiblePos is replaced with
            ' DefaultVisiblePosition and kept, so later reads of VisiblePosition also return
            ' the default.
            If Me.visiblePos < 0 Then
                Me.visiblePos = Me.DefaultVisiblePosition
            End If

            Return Me.visiblePos
        End Get
    End Property

#End Region ' Friend Methods

#Region "Public Properties"

    ''' <summary>
    ''' Gets the default visible position of the header.
    ''' </summary>
    Friend Overridable ReadOnly Property DefaultVisiblePosition() As Integer
        Get
            Return 0
        End Get
    End Property

    ''' <summary>
    ''' Returns or sets the visible position of the header.
    ''' </summary>
    <MergableProperty(False), _
    LocalizedDescription("LD_HeaderBase_P_VisiblePosition"), _
    LocalizedCategory("LC_Appearance")> _
    Public Overridable Property [VisiblePosition]() As Integer
        Get
            Return Me.visiblePos
        End Get

        Set(ByVal Value As Integer)
            If Me.visiblePos <> Value Then
                Me.visiblePos = Value
                Me.NotifyPropChange(PropertyIds.VisiblePosition, Nothing)
            End If
        End Set
    End Property

    Protected Overridable Function ShouldSerializeVisiblePosition() As Boolean
        Dim value As Integer = Me.DefaultVisiblePosition

        ' If the default is less than zero, the serialized position
        ' decides whether the value is persisted.
        ' 
        If value < 0 Then
            ' When the default is negative, SerializedVisiblePosition first replaces any
            ' negative position with that default. The position is persisted only if the
            ' result is zero or greater.
            Return Me.SerializedVisiblePosition >= 0
        End If

        ' For non-negative defaults a position equal to the default is never persisted, so a
        ' header at position 0 writes nothing.
        Return Me.VisiblePosition <> value
    End Function

    Public Overrides Function ToString() As String
        ' An empty string is always returned, whatever the caption is.
        Return String.Empty
    End Function

#End Region ' Public Properties

#Region "Private Variables"

    ''' <summary>
    ''' A variable that contains the text displayed in the header or group area.
    ''' </summary>
    Private captionValue As String = Nothing

    ''' <summary>
    ''' A variable that contains the object that determines the appearance of the
    ''' header or group area.
    ''' </summary>
    Private appearanceHolderValue As AppearanceHolder = Nothing

    ''' <summary>
    ''' A variable used to indicate whether the item is enabled or disabled.
    ''' </summary>
    Private enabledValue As Boolean = True

    ''' <summary>
    ''' A variable used to indicate the exclusive horizontal scrolling region to which
    ''' the item is confined.
    ''' </summary>
    Private exclusiveColScrollRegionValue As ColScrollRegion = Nothing

    Private inBeforePosChanged As Boolean = False

    Protected visiblePos As Integer = 0

    Friend proportionalResizeOverride As DefaultableBoolean = DefaultableBoolean.Default

#End Region ' Private Variables

#Region "Friend Methods"

    Friend Sub SetInBeforePosChanged(ByVal newValue As Boolean)
        Me.inBeforePosChanged = newValue
    End Sub

    Protected Overrides Sub OnSubObjectPropChanged(ByVal propChange As PropChangeInfo)
        ' Only changes raised by the header's own root appearance are handled and forwarded.
        ' Other sub-object changes stop here and are not passed to the base class.
        If Me.HasAppearance AndAlso propChange.Source Is Me.appearanceHolderValue.RootAppearance Then
            ' A change to either of these two property ids also makes the band drop its cached
            ' header font heights before listeners are told.
            If Not propChange.FindPropId(AppearancePropIds.FontData) Is Nothing OrElse _
                Not propChange.FindPropId(AppearancePropIds.Image) Is Nothing Then
                Me.Band.ClearCachedHeaderFontHeights()
            End If

            Me.NotifyPropChange(PropertyIds.Appearance, propChange)
            Return
        End If
    End Sub

    ''' <summary>
    ''' Releases the appearance holder when the header is disposed.
    ''' </summary>
    Protected Overrides Sub OnDispose()
        ' Release the appearance holder.
        '
        If Not Me.appearanceHolderValue Is Nothing Then
            ' Unhook from the PropChange event of the property category object.
            '
            RemoveHandler Me.appearanceHolderValue.SubObjectPropChanged, MyBase.SubObjectPropChangeHandler
            ' The handler is removed before Reset, so changes made by the reset are not
            ' forwarded from a header being disposed.
            Me.appearanceHolderValue.Reset()
            Me.appearanceHolderValue = Nothing
        End If

        MyBase.OnDispose()
    End Sub

#End Region ' Friend Methods

#Region "Private Variables and Methods"

#Region "Appearance Resolution"

    Public Sub ResolveAppearance(ByRef appData As AppearanceData)
        Me.ResolveAppearance(appData, CType(85899345919L, AppearancePropFlags))
    End Sub

    Public Sub ResolveAppearance(ByRef appData As AppearanceData, ByVal requestedProps As AppearancePropFlags)
        Dim context As New ResolveAppearanceContext( _
            GetType(HeaderBase), requestedProps)

        If Not Column Is Nothing AndAlso Column.IsGroupByColumn AndAlso _
            ViewStyleBand.OutlookGroupBy = Band.Layout.ViewStyleBand Then
            context.IsGroupByColumnHeader = True
        End If

        ' Band headers are never resolved as card labels, even in a card view band.
        If Me.GetType IsNot GetType(BandHeader) AndAlso Not Me.Band Is Nothing AndAlso _
            Me.Band.CardView Then
            context.IsCard = True
        End If

        ' The header's own appearance is merged first and the band then fills only the
        ' properties still unresolved. Header settings therefore take precedence.
        If Me.HasAppearance Then
            Me.appearanceHolderValue.Appearance.MergeData(appData, context.UnresolvedProps)
        End If

        If Not Me.Band Is Nothing Then
            Me.Band.ResolveAppearance(appData, context)
        End If
    End Sub

#End Region ' Appearance Resolution

    Public Overrides Function GetUIElement(ByVal rsr As RowScrollRegion, _
                                           ByVal csr As ColScrollRegion, _
                                           ByVal verifyElements As Boolean) As UIElement
        Dim el As UIElement = Me.Band.Layout.GetUIElement(verifyElements)

        Dim retElement As UIElement

        ' Without a layout element no descendant search is possible, so Nothing is returned.
        If el Is Nothing Then
            retElement = Nothing
        Else
            Dim criteria As Object() = New Object() {Me, rsr, csr}
            ' The header element is matched on this header and both scroll regions. Card bands
            ' have no HeaderUIElement, so the card's caption label is tried next.
            retElement = el.GetDescendant(GetType(HeaderUIElement), criteria)


            If retElement Is Nothing Then
                ' Look for the caption label element of a card
                retElement = el.GetDescendant(GetType(CardLabelUIElement), criteria)
            End If
        End If

        Return retElement
    End Function


    Friend Overridable Function GetRelatedVisibleCol(ByVal column As UltraGridColumn, _
                                                     ByVal navType As NavigateType, _
                                                     ByVal includeNonActivateable As Boolean) As UltraGridColumn
        Dim visCol As UltraGridColumn = Nothing

        ' First and Last ignore column. Above and Below find the adjacent column, and Topmost
        ' and Bottommost pass True to find the extreme one. Any other NavigateType returns
        ' Nothing.
        Select Case navType
            Case NavigateType.First
                visCol = Me.GetFirstVisibleCol(includeNonActivateable)
                Exit Select

            Case NavigateType.Last
                visCol = Me.GetLastVisibleCol(includeNonActivateable)
                Exit Select

            Case NavigateType.Next
                visCol = Me.GetNextVisibleCol(column, includeNonActivateable)
                Exit Select

            Case NavigateType.Prev
                visCol = Me.GetPrevVisibleCol(column, includeNonActivateable)
                Exit Select

            Case NavigateType.Above
                visCol = Me.GetVisibleColAbove(column, False, includeNonActivateable)
                Exit Select

            Case NavigateType.Below
                visCol = Me.GetVisibleColBelow(column, False, includeNonActivateable)
                Exit Select

            Case NavigateType.Topmost
                visCol = Me.GetVisibleColAbove(column, True, includeNonActivateable)
                Exit Select

            Case NavigateType.Bottommost
                visCol = Me.GetVisibleColBelow(column, True, includeNonActivateable)
                Exit Select
        End Select

        Return visCol
    End Function

#Region "GetDimensions"

    ''' <summary>
    ''' Used to adjust a rectangle to take into account different sizing properties.
    ''' </summary>
    ''' <param name="enumDimFrom">Hierarchy specifier to start from</param>
    ''' <param name="enumDimto">Hierarchy specifier to stop at</param>
    ''' <param name="rect">Dimensions of the rect to adjust</param>
    ''' <param name="row">The row from which the rect is derived, if applicable.</param>
    ''' <param name="resolvedCellAppearance">Resolved appearance object to be used for cell content definition.</param>
    ''' <param name="pictureRect">Dimension of the adjacent picture, if applicable.</param>
    Private Sub AdjustDimensions( _
        ByVal enumDimFrom As PositionDimensions, _
        ByVal enumDimto As PositionDimensions, _
        ByRef rect As Rectangle, ByVal row As UltraGridRow _
        , ByRef resolvedCellAppearance As AppearanceData, ByRef pictureRect As Rectangle)

        ' Each adjustment runs only when its level lies in the range from enumDimFrom up to
        ' enumDimto. This relies on the PositionDimensions values increasing outward-in. From
        ' Outside to RowBorder, for example, the pre-row area, row selector and row borders
        ' are removed and no cell steps run.
        If enumDimto >= PositionDimensions.PreRowAreaExtent Then
            If enumDimFrom < PositionDimensions.PreRowAreaExtent Then
                Me.AdjustForPreRowSelectorArea(rect)
            End If

            If enumDimto >= PositionDimensions.RowSelector Then

                If enumDimFrom < PositionDimensions.RowSelector Then
                    Me.AdjustForRowSelector(rect)
                End If


                If enumDimto >= PositionDimensions.RowBorder Then

                    If enumDimFrom < PositionDimensions.RowBorder Then
                        Me.AdjustForRowBorders(rect)
                    End If


                    ' Groups stop at the row border level, so cell spacing, borders, padding
                    ' and picture are never applied to a group header.
                    If enumDimto >= PositionDimensions.CellSpacing AndAlso _
                        Not Me.IsGroup AndAlso enumDimto >= PositionDimensions.CellSpacing Then
                        ' The column content position for a group is the same as that of the
                        ' outside position right side because the cells don't support cell padding,
                        ' borders, etc. Thus, let's avoid the check in this case.
                        ' 
                        If enumDimFrom < PositionDimensions.CellSpacing Then
                            Me.AdjustForCellSpacing(rect)
                        End If

                        If enumDimto >= PositionDimensions.CellBorder Then

                            If enumDimFrom < PositionDimensions.CellBorder Then
                                Me.AdjustForCellBorders(rect)
                            End If

                            If enumDimto >= PositionDimensions.CellPadding Then
                                If enumDimFrom < PositionDimensions.CellPadding Then
                                    Me.AdjustForCellPadding(rect)
                                End If

                                ' Only adjust for picture if the adjacent rect is not empty
                                If enumDimto >= PositionDimensions.CellPicture AndAlso _
                                    enumDimFrom < PositionDimensions.CellPicture AndAlso Not pictureRect.IsEmpty Then
                                    Me.AdjustForCellPicture(rect, pictureRect, resolvedCellAppearance)
                                End If
                            End If
                        End If
                    End If
                End If
            End If
        End If

    End Sub

    Friend Sub GetDimensions(ByVal enumDimensions As PositionDimensions, _
                             ByVal enumOriginBase As DimOriginBase, _
                             ByRef origin As Integer, ByRef extent As Integer)
        Me.GetDimensions(enumDimensions, enumOriginBase, origin, extent, Nothing)
    End Sub


    ''' <summary>
    ''' Returns the right or left origin and the total width of this header given a scroll region.
    ''' </summary>
    ''' <param name="enumDimensions">The hierachy at which you want to find the width.</param>
    ''' <param name="enumOriginBase">Do we consider this origin as being relative to the
    ''' control, the top of the band columns, or the top of the header band.</param>
    ''' <param name="origin">Left of the calculated rectangle.</param>
    ''' <param name="extent">The width of this header at the specified hierarchy.</param>
    ''' <param name="colScrollRegion">The column scroll region.</param>
    Friend Sub GetDimensions(ByVal enumDimensions As PositionDimensions, _
                             ByVal enumOriginBase As DimOriginBase, _
                             ByRef origin As Integer, ByRef extent As Integer, _
                             ByVal colScrollRegion As ColScrollRegion)

        origin = 0
        extent = 0

        ' Headers with no extent report origin 0 and extent 0 instead of a rectangle built
        ' from zero width.
        If Me.Extent < 1 Then
            Return
        End If

        Dim rect As New Rectangle(0, 0, 0, 0)

        Select Case enumOriginBase
            Case DimOriginBase.Normalized
                rect.X = 0

            Case DimOriginBase.OnScreen
                If Not colScrollRegion Is Nothing Then
                    rect.X = Me.GetOnScreenOrigin(colScrollRegion, True)
                End If

            Case DimOriginBase.Absolute
                rect.X = Me.OverallOrigin

            Case DimOriginBase.Relative
                If Not colScrollRegion Is Nothing Then
                    rect.X = Me.OverallOrigin - colScrollRegion.Position
                End If

        End Select

        rect.Width = Me.Extent
        rect.Y = 0
        ' The height is only a tall placeholder. Only X and Width are returned, and with a
        ' height of 1000 the half-height clamps in the border and spacing steps never limit
        ' the vertical inset. For example, with a border of 2 the half height is 500 - 3 =
        ' 497, so the full 2 applies.
        rect.Height = 1000 - rect.Y

        Me.AdjustDimensions(PositionDimensions.Outside, enumDimensions, rect)

        origin = rect.Left
        extent = rect.Width

    End Sub


    Friend Sub GetDimensions(ByVal visibleRow As VisibleRow, _
                                   ByVal dimensions As PositionDimensions, _
                                   ByVal originBase As DimOriginBase, _
                                   ByRef rect As Rectangle, _
                                   ByVal colScrollRegion As ColScrollRegion, _
                                   ByRef resolvedCellAppearance As AppearanceData, _
                                   ByRef pictureRect As Rectangle)

        rect = Rectangle.Empty

        If Me.OverallExtent < 1 Then
            Return
        End If

        Select Case originBase
            Case DimOriginBase.Normalized
                rect.X = 0
                rect.Y = 0

            Case DimOriginBase.OnScreen
                If Not colScrollRegion Is Nothing Then
                    rect.X = Me.GetOnScreenOrigin(colScrollRegion, True)
                End If

                rect.Y = visibleRow.GetTopOfRowInClient()

            Case DimOriginBase.Absolute
                rect.X = Me.OverallOrigin
                rect.Y = visibleRow.GetTopOfRow()

            Case DimOriginBase.Relative
                If Not colScrollRegion Is Nothing Then
                    rect.X = Me.OverallOrigin - colScrollRegion.Position
                End If

                rect.Y = visibleRow.GetTopOfRow()

        End Select

        rect.Width = Me.OverallExtent
        rect.Height = visibleRow.Row.BaseHeight
        Me.AdjustDimensions(PositionDimensions.Outside, dimensions, rect, visibleRow.Row, resolvedCellAppearance, pictureRect)
    End Sub

#End Region ' GetDimensions

#Region "GetOnScreenOrigin"

    Friend Function GetOnScreenOrigin(ByVal csr As ColScrollRegion, _
                                      ByVal includeRowSelectors As Boolean) As Integer
        ' Hidden headers report origin 0 and skip all scroll region checks.
        If Me.Hidden Then
            Return 0
        End If

        ' If the column is restricted to a covering scroll region, then its visibility in
        ' the scroll region is based upon whether the column passed in matches the scroll region
        ' of the column object
        Dim scrollRegion As ColScrollRegion = Me.ExclusiveColScrollRegionResolved


        If Not scrollRegion Is Nothing Then
            If scrollRegion IsNot csr Then
                ' This header is confined to a different column scroll region. Callers get the
                ' fixed value -100000 instead of an origin, and it differs from the 0 returned
                ' for hidden headers.
                Return -100000
            End If
        Else
            ' A header with no exclusive region is left out of exclusive regions. BandHeader
            ' is the exception and is placed in every region.
            If csr.IsExclusive AndAlso Not TypeOf Me Is BandHeader Then
                Return -100000
            End If
        End If

        ' Add the scroll offset
        Dim xOrigin As Integer = csr.HorizontalAdjustment

        ' Now add the column's origin. Also take into account if the
        ' header's associated band is exclusive to a column scroll region.
        '
        If TypeOf Me Is BandHeader Then
            If csr.IsExclusive Then
                ' In an exclusive region a band header sits after the band's origin in that
                ' region plus the band's pre-row area. In a shared region it keeps only the
                ' scroll adjustment and the band's row selector origin.
                xOrigin += csr.GetBandOrigin(Me.Band) + Me.Band.PreRowAreaExtent
            End If
        Else
            xOrigin += Me.originValue
        End If

        If Not csr.IsExclusive Then
            ' Only shared regions add the band's row selector origin. An exclusive region
            ' already includes the band offset for band headers, and other headers have none
            ' there.
            xOrigin += Me.Band.GetOrigin(BandOrigin.RowSelector)
        End If

        If Not includeRowSelectors Then
            ' RowSelectorExtent is nonzero only for the first item. With a row selector extent
            ' of 20, the first header's origin moves 20 to the right and every other header
            ' stays put.
            xOrigin += Me.RowSelectorExtent
        End If

        Return xOrigin
    End Function


#End Region ' GetOnScreenOrigin

#Region "Adjust Dimensions Methods"

    Friend Overridable ReadOnly Property RowSelectorExtent() As Integer
        Get
            ' The row selector belongs only to the first visible item in the band.
            Return If(Me.FirstItem, Me.Band.RowSelectorExtent, 0)
        End Get
    End Property

#End Region ' Adjust Dimensions Methods

#End Region ' Private Variables and Methods

#Region "Friend Overloaded Methods"

    ''' <summary>
    ''' Used to adjust a rectangle to take into account different sizing properties.
    ''' </summary>
    ''' <param name="enumDimFrom">Hierarchy specifier to start from</param>
    ''' <param name="enumDimto">Hierarchy specifier to stop at</param>
    ''' <param name="rect">Dimensions of the rect to adjust</param>
    Friend Sub AdjustDimensions(ByVal enumDimFrom As PositionDimensions, _
                                ByVal enumDimto As PositionDimensions, _
                                ByRef rect As Rectangle)
        Dim resolvedCellAppearance As New AppearanceData
        Dim pictureRect As New Rectangle(0, 0, 0, 0)
        Me.AdjustDimensions(enumDimFrom, enumDimto, rect, Nothing, resolvedCellAppearance, pictureRect)
    End Sub

#End Region ' Friend Overloaded Methods

#Region "Protected Overridable Methods"

#Region "AdjustDimensions..."

    ''' <summary>
    ''' Adjusts the supplied rectangle for the area in front of the row selector.
    ''' </summary>
    ''' <param name="rect">Rectangle to be adjusted</param>
    Friend Overridable Sub AdjustForPreRowSelectorArea(ByRef rect As Rectangle)
        If Me.FirstItem Then
            Dim preRowAreaExtent As Integer = Me.Band.PreRowAreaExtent
            ' The pre-row area is removed only from the first item. The others start directly
            ' at their own origin.
            rect.X += preRowAreaExtent
            rect.Width -= preRowAreaExtent
        End If
    End Sub

    Friend Overridable Sub AdjustForRowSelector(ByRef rect As Rectangle)
        If Me.FirstItem Then
            Dim rowSelectorExtent As Integer = Me.Band.RowSelectorExtent
            rect.X += rowSelectorExtent
            rect.Width -= rowSelectorExtent
        End If
    End Sub

    ''' <summary>
    ''' Adjusts the supplied rectangle to account for the band's border thickness.
    ''' </summary>
    ''' <param name="rect">Rectangle to be adjusted</param>
    Friend Overridable Sub AdjustForRowBorders(ByRef rect As Rectangle)
        Dim bandBorderThickness As Integer = Me.Band.Layout.GetBorderThickness(Me.Band.BorderStyleRowResolved)

        If bandBorderThickness < 1 Then
            Return
        End If

        Const borderWidth As Integer = 1

        ' The border inset is clamped so that at least the border width plus the thickness
        ' remains on each side of the centre. For a width of 6 and a thickness of 2: 6 \ 2 - 3
        ' = 0, so the inset is 0. For a width of 20: 10 - 3 = 7, so the inset is the full 2.
        Dim halfOfMyWidth As Integer = rect.Width \ 2 - (borderWidth + bandBorderThickness)
        Dim halfOfMyHeight As Integer = rect.Height \ 2 - (borderWidth + bandBorderThickness)

        ' Math.Max keeps the inset at zero or more when the rectangle is narrower than twice
        ' the border, so rect never grows.
        Dim adjustTop As Integer = Math.Max(0, Math.Min(bandBorderThickness, halfOfMyHeight))
        Dim adjustWidth As Integer = Math.Max(0, Math.Min(bandBorderThickness, halfOfMyWidth))

        rect.Y += adjustTop
        ' The top and bottom borders are both removed, so the height shrinks by twice the
        ' inset.
        rect.Height -= adjustTop + adjustTop

        If Me.FirstItem Then
            ' The first item's left border is skipped only when the layout merges adjacent
            ' borders of this style and a row selector exists. In that case the row selector's
            ' border is shared.
            If Not Me.Band.Layout.CanMergeAdjacentBorders(Me.Band.BorderStyleRowResolved) OrElse _
                Me.Band.RowSelectorExtent < 1 Then
                rect.X += adjustWidth
                rect.Width -= adjustWidth
            End If
        End If

        ' The last item loses only its right border width. Its X stays unchanged.
        If Me.LastItem Then
            rect.Width -= adjustWidth
        End If

    End Sub

#End Region ' AdjustDimensions...

#End Region ' Protected Overridable Methods

#Region "Friend Overridable Methods"

#Region "AdjustDimensions..."

    Friend Overridable Sub AdjustForCellSpacing(ByRef rect As Rectangle)
        Dim cellSpacing As Integer = Band.CellSpacingResolved

        If cellSpacing < 1 Then
            Return
        End If

        Dim themeLayout As UltraGridLayout = Band.Layout
        Dim borderThickness As Integer = themeLayout.GetBorderThickness(Band.BorderStyleCellResolved)
        Const borderWidth As Integer = 1
        Dim halfOfMyWidth As Integer = rect.Width \ 2 - (borderWidth + borderThickness)
        Dim halfOfMyHeight As Integer = rect.Height \ 2 - (borderWidth + borderThickness)

        Dim adjustTop As Integer = Math.Max(0, Math.Min(cellSpacing, halfOfMyHeight))
        Dim adjustWidth As Integer = Math.Max(0, Math.Min(cellSpacing, halfOfMyWidth))
        ' A negative Inflate shrinks every side. For spacing 3, width 40 and cell border 1: 40
        ' \ 2 - 2 = 18, so the inset is 3 and the width becomes 34.
        rect.Inflate(-adjustWidth, -adjustTop)
    End Sub

    Friend Overridable Sub AdjustForCellBorders(ByRef rect As Rectangle)
        Dim themeLayout As UltraGridLayout = Band.Layout
        Dim bandBorderThickness As Integer = themeLayout.GetBorderThickness(Band.BorderStyleCellResolved)

        If bandBorderThickness < 1 Then
            Return
        End If

        ' The width and height each shrink by twice the cell border thickness.
        rect.Inflate(-bandBorderThickness, -bandBorderThickness)

    End Sub

    Friend Overridable Sub AdjustForCellPadding(ByRef rect As Rectangle)
        Dim bandCellPadding As Integer = Band.CellPaddingResolved

        If bandCellPadding < 1 Then
            Return
        End If


        ' The width and height each shrink by twice the padding. Padding below 1 leaves rect
        ' unchanged.
        rect.Inflate(-bandCellPadding, -bandCellPadding)
    End Sub

#End Region ' AdjustDimensions...

#Region "OverallOrigin"

    Friend Overridable ReadOnly Property OverallOrigin() As Integer
        Get
            If (Me.Hidden) Then
                Return 0
            End If

            Dim xOrig As Integer = Me.originValue

            ' Now add the origin of the rowSelectors if this column is not restricted to a
            ' certain scroll region
            If Me.ExclusiveColScrollRegion Is Nothing Then
                ' A header confined to a scroll region is measured from that region. Only
                ' unconfined headers add the band's row selector origin.
                xOrig += Me.Band.GetOrigin(BandOrigin.RowSelector)
            End If

            Return xOrig
        End Get
    End Property

#End Region ' OverallOrigin

#Region "AllowSizing"

    Friend Overridable ReadOnly Property AllowSizing() As Boolean
        Get
            Return False
        End Get
    End Property

#End Region ' AllowSizing

#Region "OnClickSummaryRowsButton"

    Friend Overridable Sub OnClickSummaryRowsButton(ByVal headerElement As HeaderUIElement)
        ' NOOP
    End Sub

#End Region ' OnClickSummaryRowsButton

#Region "AllowRowSummaries"

    Friend Overridable ReadOnly Property AllowRowSummaries() As Boolean
        Get
            Return False
        End Get
    End Property

#End Region ' AllowRowSummaries

#Region "AllowRowFiltering"

    Friend Overridable ReadOnly Property AllowRowFiltering() As Boolean
        Get
            Return False
        End Get
    End Property

#End Region ' AllowRowFiltering

#Region "OnClickFilterDropDown"

    Friend Overridable Sub OnClickFilterDropDown(ByVal headerElem As HeaderUIElement, _
                                                 ByVal shiftKeyDown As Boolean)
        ' NOOP
    End Sub

#End Region ' OnClickFilterDropDown

#Region "GetResizeRange"

    Friend Overridable Sub GetResizeRange(ByRef minWidth As Integer, ByRef maxWidth As Integer)
        'NOOP
    End Sub

#End Region ' GetResizeRange

#Region "Synchronize"

    Friend Overridable Sub Synchronize()
        ' NOOP
    End Sub

#End Region ' Synchronize

#Region "GetRelativeColSyncPosition"

    Friend Overridable Function GetRelativeColSyncPosition(ByVal column As UltraGridColumn) As Integer
        ' -1 means this header has no synchronized position for the column.
        Return -1
    End Function

    Friend Overridable Function GetTotalColSyncPositions(ByVal exclusiveRegion As ColScrollRegion) As Integer
        Return 0
    End Function

#End Region ' GetRelativeColSyncPosition

#Region "InternalSetWidth"

    Friend Overridable Sub InternalSetWidth(ByVal newWidth As Integer, ByVal autofit As Boolean)
        ' Base does nothing
    End Sub

#End Region ' InternalSetWidth

#Region "OverallExtent"

    Friend ReadOnly Property OverallExtent() As Integer
        Get
            ' Only the first item carries the band's pre-row area. An extent of 100 with a
            ' pre-row area of 15 gives 115 for the first header and 100 for the others.
            Return If(FirstItem, Extent + Band.PreRowAreaExtent, Extent)
        End Get
    End Property


#End Region ' OverallExtent

#Region "AllowSwapping"

    Friend Overridable ReadOnly Property AllowSwapping() As Boolean
        Get
            Return False
        End Get
    End Property

#End Region ' AllowSwapping

#Region "SetupSwapDropDown"

    Friend Sub SetupSwapDropDown(ByVal swapDropDown As ValueList)
        ' The drop-down is activated for this header before its items are cleared, so the
        ' following list is filled on behalf of this owner.
        DirectCast(swapDropDown, IValueList).Activate(Me)
        swapDropDown.ValueListItems.Clear()
    End Sub

#End Region ' SetupSwapDropDown

#Region "ResetSwapButton"

    Friend Sub ResetSwapButton()
        Dim headerElement As UIElement = Me.GetUIElement()

        If Not headerElement Is Nothing Then
            Dim element As UIElement = headerElement.GetDescendant(GetType(SwapButtonUIElement))

            If Not element Is Nothing Then
                element.Invalidate()
            End If
        End If
    End Sub

#End Region ' ResetSwapButton

#Region "OnClickSwapButton"

    Friend Sub OnClickSwapButton(ByVal itemBounds As Rectangle)
        Dim grid As UltraGrid = TryCast(Me.Band.Layout.Grid, UltraGrid)

        ' Swap drop-downs exist only on an UltraGrid with a SwapDropDown. Otherwise the click
        ' is ignored.
        If grid Is Nothing Then
            Return
        End If

        If grid.SwapDropDown Is Nothing Then
            Return
        End If

        ' An active edit is ended first so the drop-down does not open over a cell still in
        ' edit mode.
        If Not Me.Band.Layout.ActiveCell Is Nothing AndAlso Me.Band.Layout.ActiveCell.IsInEditMode Then
            Me.Band.Layout.ActiveCell.ExitEditMode()
        End If

        ' A second click on the swap button while the list is open closes it instead of
        ' reopening it.
        If DirectCast(grid.SwapDropDown, IValueList).IsDroppedDown Then
            DirectCast(grid.SwapDropDown, IValueList).CloseUp()
            Return
        End If

        Dim editRect As Rectangle = itemBounds

        ' if this object is a group, then we have to restrict 
        ' the edit rect to only the width on the group and not 
        ' the entire column span.
        ' 
        If Me.IsGroup Then
            ' A group's header spans its columns, so the drop-down is anchored to a zero-width
            ' rectangle at the right edge of the item bounds.
            editRect.X = editRect.Right
            editRect.Width = 0
        End If

        Me.SetupSwapDropDown(grid.SwapDropDown)

        ' The contents version is bumped before CreateSwapList refills the list, so cached
        ' contents from another header are not reused.
        grid.SwapDropDown.BumpContentsVersion()
        Me.CreateSwapList(grid.SwapDropDown)

        ' The anchor is raised one pixel and then converted from grid client coordinates to
        ' screen coordinates for DropDown.
        editRect.Offset(0, -1)

        editRect = grid.RectangleToScreen(editRect)

        DirectCast(grid.SwapDropDown, IValueList).DropDown(editRect, 0, Nothing)
    End Sub

#End Region ' OnClickSwapButton

#Region "CreateSwapList"

    Friend Overridable Sub CreateSwapList(ByVal swapDropDown As ValueList)
    End Sub

#End Region ' CreateSwapList

#Region "Swap"

    Friend Overridable Sub Swap(ByVal swapItem As HeaderBase)
    End Sub

#End Region ' Swap

#Region "AddColsToSyncColsList"

    Friend Overridable Sub AddColsToSyncColsList(ByVal pSynchedBandAbove As SynchedBandAbove)
    End Sub

#End Region ' AddColsToSyncColsList

#Region "GetColAtRelativeSyncPosition"

    Friend Overridable Function GetColAtRelativeSyncPosition(ByVal nRelativeSyncPosition As Integer, _
                                                             ByVal nLevel As Integer, _
                                                             ByVal nTotalSyncPositions As Integer, _
                                                             ByVal exclusiveRegion As ColScrollRegion) As UltraGridColumn
        Return Nothing
    End Function

#End Region ' GetColAtRelativeSyncPosition

#End Region ' Friend Overridable Methods

#Region "Friend ReadOnly Properties"

#Region "SortIndicator"

    ''' <summary>
    ''' Determines the sorting state of the column.
    ''' </summary>
    Friend Overridable ReadOnly Property SortIndicator() As SortIndicator
        Get
            Return Global.Infragistics.Win.UltraWinGrid.SortIndicator.Disabled
        End Get
    End Property

#End Region ' SortIndicator

#End Region ' Friend ReadOnly Properties

#Region "Friend Methods"

#Region "SetDragBitmap"

    Friend Function SetDragBitmap(ByVal dragEffect As DragEffect, ByVal multipleItems As Boolean) As Boolean
        Dim grid As UltraGrid = TryCast(Me.Band.Layout.Grid, UltraGrid)

        If grid Is Nothing Then
            ' Drag images are built only for an UltraGrid.
            Return False
        End If

        Dim myElement As UIElement = Nothing

        ' use the group-by button element when a group-by button is being dragged.
        '
        If Not dragEffect.DragStrategy Is Nothing AndAlso TypeOf dragEffect.DragStrategy Is DragStrategyColumn AndAlso DirectCast(dragEffect.DragStrategy, DragStrategyColumn).IsDraggingGroupByButton AndAlso Me.Column.Layout.HasGroupByBox Then
            myElement = Me.Column.Layout.GetUIElement(False)
            myElement = myElement.GetDescendant(GetType(GroupByBoxUIElement), Me.Column.Layout.GroupByBox)

            If Not myElement Is Nothing Then
                myElement = myElement.GetDescendant(GetType(GroupByButtonUIElement), Me)
            End If
        End If

        ' Without a group-by button element the header's own element is used.
        If myElement Is Nothing Then
            myElement = GetUIElement()
        End If

        ' set the default bitmap size.
        Dim item_width As Integer = Me.GetActualWidth()
        Dim item_height As Integer = Me.Height

        ' Try to obtain the element from a selected column.
        '
        If myElement Is Nothing Then
            ' When the header has no element, for instance when scrolled out, the first
            ' selected column header that has an element supplies the image. This applies only
            ' to multi-item drags.
            If multipleItems AndAlso Not grid Is Nothing AndAlso Not grid.Selected Is Nothing AndAlso Not grid.Selected.Columns Is Nothing AndAlso grid.Selected.Columns.Count > 0 Then
                ' Try to extract the element from the first selected column that we find.
                '
                Dim cols As SelectedColsCollection = grid.Selected.Columns

                Dim selectedCol As UltraGridColumn = Nothing
                Dim colHeader As ColumnHeader = Nothing

                Dim index As Integer = 0

                While index < cols.Count AndAlso myElement Is Nothing
                    selectedCol = Nothing

                    ' Get the native selected column object.
                    '
                    Dim temp As ColumnHeader = TryCast(cols.GetItem(index), ColumnHeader)

                    If Not temp Is Nothing Then
                        selectedCol = temp.Column
                    End If

                    ' Try to get the element from that selected column object.
                    '
                    If Not selectedCol Is Nothing Then
                        colHeader = Nothing

                        ' Get the column header from the column.
                        '
                        colHeader = selectedCol.Header

                        ' Get the headers ui element.
                        '
                        If Not colHeader Is Nothing Then
                            myElement = colHeader.GetUIElement()
                        End If
                    End If
                    index += 1
                End While
            End If
        End If

        ' Make sure we have an element, otherwise return.
        '
        If myElement Is Nothing Then
            ' Without any element no bitmap is set and False tells the caller the drag image
            ' was not prepared.
            Return False
        End If

        ' The bitmap size comes from the element's rectangle, replacing the width and height
        ' computed above.
        item_width = myElement.Rect.Width
        item_height = myElement.Rect.Height

        Dim myRect As New Rectangle(0, 0, item_width, item_height)
        Dim newRect As Rectangle = myElement.Rect
        newRect.Width = item_width
        newRect.Height = item_height

        Dim bmp As Bitmap = Nothing
        Dim multiItemRegion As Region = Nothing

        '
        ' Create the bitmap and graphics.
        Dim grapics As Graphics = Me.Band.Layout.Grid.CreateGraphics()
        ' The bitmap is created from the grid's graphics and takes its resolution from them.
        bmp = New Bitmap(item_width, item_height, grapics)

        Dim bmpgrfx As Graphics = Graphics.FromImage(bmp)

        Dim m As Matrix = Nothing
        ' The translation by minus the element's location draws the element at the bitmap's
        ' top-left corner.
        m = New Matrix(1, 0, 0, 1, -newRect.X, -newRect.Y)
        bmpgrfx.Transform = m

        ' Draw the element to the bitmap.
        myElement.Draw(bmpgrfx, newRect, False, AlphaBlendMode.Optimized)

        ' Dispose all writing/drawing elements, otherwise, we'll have a mem leak.
        '
        If Not bmpgrfx Is Nothing Then
            bmpgrfx.Dispose()
        End If
        bmpgrfx = Nothing

        If Not m Is Nothing Then
            m.Dispose()
        End If
        m = Nothing

        If multipleItems AndAlso Not bmp Is Nothing Then
            ' Draw the bitmap three times with an offset to show that
            ' multiple items are being dragged.
            '
            item_width += 4
            item_height += 4

            Dim bmpDisplay As New Bitmap(item_width, item_height, grapics)
            Dim bmpDisplayGfx As Graphics = Graphics.FromImage(bmpDisplay)

            bmpDisplayGfx.DrawImageUnscaled(bmp, myRect)
            ' The region is the union of the three copies' rectangles and is passed with the
            ' bitmap so the drag image keeps the stepped outline.
            multiItemRegion = New Region(myRect)

            myRect.Offset(2, 2)
            bmpDisplayGfx.DrawImageUnscaled(bmp, myRect)
            multiItemRegion.Union(myRect)

            myRect.Offset(2, 2)
            bmpDisplayGfx.DrawImageUnscaled(bmp, myRect)
            multiItemRegion.Union(myRect)

            bmpDisplayGfx.Dispose()
            bmpDisplayGfx = Nothing

            ' The single-copy bitmap is released once composited, and only the composite is
            ' handed on.
            bmp.Dispose()
            bmp = bmpDisplay
        End If

        ' The grid graphics are disposed only after both bitmaps have been created from them.
        If Not grapics Is Nothing Then
            grapics.Dispose()
        End If
        grapics = Nothing

        ' Set the bitmap.
        dragEffect.SetBitmap(bmp, item_width, item_height, multiItemRegion)

        Return True
    End Function

#End Region ' SetDragBitmap

#End Region ' Friend Methods

#Region "Serialization"

    ' ****************************************************************************************************
    ' IMPORTANT:  If the Serialization order is changed, the ISerialize.DeserializeObjectValue() method,
    '             in each object that overrides it, should be reviewed.
    ' ****************************************************************************************************

    Protected Sub GetObjectData(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)

        ' Add version info for deserialization backwards compatibility issues.
        info.AssemblyName = "Infragistics.Win.UltraWinGrid"

        ' Only non-default values are written. The entry names written here must match the
        ' names read in DeserializeHelper.
        If Me.ShouldSerializeAppearance Then
            Infragistics.Shared.Serialization.Utils.SerializeProperty(info, "AppearanceHolder", Me.appearanceHolderValue)
        End If

        If Me.ShouldSerializeCaption Then
            Infragistics.Shared.Serialization.Utils.SerializeProperty(info, "Caption", Me.Caption)
        End If

        If Me.ShouldSerializeEnabled Then
            Infragistics.Shared.Serialization.Utils.SerializeProperty(info, "Enabled", Me.Enabled)
        End If

        If Me.ShouldSerializeExclusiveColScrollRegion Then
            Infragistics.Shared.Serialization.Utils.SerializeProperty(info, "ExclusiveColScrollRegion", Me.ExclusiveColScrollRegion)
        End If

        ' Serialize tag property
        MyBase.SerializeTag(info)

        If Me.ShouldSerializeVisiblePosition Then
            Infragistics.Shared.Serialization.Utils.SerializeProperty(info, "VisiblePosition", Me.VisiblePosition)
        End If
    End Sub

    Protected Sub DeserializeHelper(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)
        For Each entry As System.Runtime.Serialization.SerializationEntry In info

            Select Case entry.Name

                Case "AppearanceHolder"
                    ' The holder is assigned straight to the field. InitAppearanceHolder later
                    ' attaches it to the layout's appearance collection.
                    Me.appearanceHolderValue = CType(Infragistics.Shared.Serialization.Utils.DeserializeProperty(entry, GetType(AppearanceHolder), Nothing), AppearanceHolder)
                    Exit Select

                Case "Caption"
                    ' Caption, Enabled and ExclusiveColScrollRegion go through their setters,
                    ' so they raise change notifications. The region also gets the setter's
                    ' same-layout check.
                    Me.Caption = CType(Infragistics.Shared.Serialization.Utils.DeserializeProperty(entry, GetType(System.String), Me.captionValue), System.String)
                    Exit Select

                Case "Enabled"
                    Me.Enabled = CType(Infragistics.Shared.Serialization.Utils.DeserializeProperty(entry, GetType(Boolean), Me.Enabled), Boolean)
                    Exit Select

                Case "ExclusiveColScrollRegion"
                    Me.ExclusiveColScrollRegion = CType(Infragistics.Shared.Serialization.Utils.DeserializeProperty(entry, GetType(ColScrollRegion), Nothing), ColScrollRegion)
                    Exit Select

                Case "Tag"
                    MyBase.DeserializeTag(entry)
                    Exit Select

                Case "VisiblePosition"
                    ' The position is written to the field, so no VisiblePosition notification
                    ' is raised while loading.
                    Me.visiblePos = CType(Infragistics.Shared.Serialization.Utils.DeserializeProperty(entry, GetType(System.Int32), Me.visiblePos), System.Int32)
                    Exit Select
            End Select
        Next entry
    End Sub

#End Region ' Serialization

#Region "Methods to set/clear Headers 'TabStop' infor into HeadersCollection parameter"

    ''' <summary>
    ''' Because the sorting is by default synchronized with multiple
    ''' selection, we only want to select the headers that are
    ''' actually in view.  This is because selected columns are
    ''' also highlighted when the runtime sort is synchronized
    ''' with multiple selection.
    ''' </summary>
    ''' <param name="select">Are we adding or removing from select list?</param>
    ''' <param name="pivotHeader">header used as a starting point</param>
    ''' <returns>the list of headers that are in view</returns>
    Friend Function GetHeadersForSelection(ByVal [select] As Boolean, ByVal pivotHeader As HeaderBase) As HeadersCollection
        Dim list As New HeadersCollection(10)

        If pivotHeader Is Nothing Then
            Return list
        End If

        Dim thisPosition As Integer
        Dim otherPosition As Integer

        If TypeOf pivotHeader Is ColumnHeader Then
            ' A column pivot with a non-column header gives an empty list.
            If Not TypeOf Me Is ColumnHeader Then Return list
            thisPosition = CType(Me, ColumnHeader).VisiblePositionWithinBand
            otherPosition = CType(pivotHeader, ColumnHeader).VisiblePositionWithinBand
        Else
            ' Group headers compare VisiblePosition. Column headers compare their position
            ' within the band.
            thisPosition = Me.VisiblePosition
            otherPosition = pivotHeader.VisiblePosition
        End If

        ' Deselecting always returns an empty list.
        If [select] Then
            If thisPosition <> otherPosition Then
                Dim startingPosition As Integer = Math.Min(otherPosition, thisPosition)
                Dim endingPosition As Integer = Math.Max(otherPosition, thisPosition)
                Dim header As HeaderBase = Nothing
                Dim i As Integer

                ' The range includes both ends. Positions 5 and 2 cover 2 through 5, so up to
                ' four headers.
                For i = startingPosition To endingPosition
                    ' This is an exact type comparison. Any pivot that is not exactly
                    ' ColumnHeader reads from the band's ordered group headers.
                    If pivotHeader.GetType Is GetType(ColumnHeader) Then
                        Dim column As UltraGridColumn = Me.Band.GetColumnAtOverallPosition(i)

                        If Not column Is Nothing Then
                            header = column.Header
                        End If
                    Else
                        header = Me.Band.OrderedGroupHeaders(i)
                    End If

                    ' Header has to be visible and contained along the specified header
                    '
                    If Not header Is Nothing AndAlso Not header.Hidden AndAlso Not header.IsDisabled AndAlso header.ExclusiveColScrollRegion Is Me.ExclusiveColScrollRegion Then
                        list.InternalAdd(header)
                    End If
                Next i
            Else
                ' When the header is its own pivot, only the pivot is returned and none of the
                ' visibility or region checks apply.
                list.InternalAdd(pivotHeader)
            End If
        End If

        Return list
    End Function

#End Region ' Methods to set/clear Headers 'TabStop' infor into HeadersCollection parameter

#Region "IValueListOwner Private Implementation"

    Private ReadOnly Property IValueListOwner_Control() As System.Windows.Forms.Control Implements IValueListOwner.Control
        Get
            Return Me.Band.Layout.Grid
        End Get
    End Property

    Private ReadOnly Property IValueListOwner_EditControl() As System.Windows.Forms.Control Implements IValueListOwner.EditControl
        Get
            Return Nothing
        End Get
    End Property

    Private ReadOnly Property IValueListOwner_ImageList() As System.Windows.Forms.ImageList Implements IValueListOwner.ImageList
        Get
            Return Nothing
        End Get
    End Property

    Private ReadOnly Property IValueListOwner_ValueLists() As Infragistics.Win.ValueListsCollection Implements IValueListOwner.ValueLists
        Get
            Return Nothing
        End Get
    End Property

    Private Sub IValueListOwner_OnListGotFocus() Implements IValueListOwner.OnListGotFocus
    End Sub

    Private Sub IValueListOwner_ResolveValueListAppearance(ByRef appData As Infragistics.Win.AppearanceData, ByVal requestedProps As AppearancePropFlags) Implements IValueListOwner.ResolveValueListAppearance
        ' Strip off the border related flags
        '
        requestedProps = requestedProps And Not CType(4352L, AppearancePropFlags)

        Dim context As New ResolveAppearanceContext( _
            GetType(UltraGridLayout), requestedProps)

        ' List colors default to the system window colors first, and the layout appearance
        ' then resolves the remaining properties.
        Me.Band.Layout.ResolveColors(appData, context, _
                              SystemColors.Window, SystemColors.WindowFrame, _
                              SystemColors.WindowText, False)

        Me.Band.Layout.ResolveAppearance(appData, context)
    End Sub

    Private ReadOnly Property IValueListOwner_SizeOfImages() As System.Drawing.Size Implements IValueListOwner.SizeOfImages
        Get
            Return New Size(0, 0)
        End Get
    End Property

    Private ReadOnly Property IValueListOwner_IsDropDownList() As Boolean Implements IValueListOwner.IsDropDownList
        Get
            Return True
        End Get
    End Property

    Private Sub IValueListOwner_OnCloseUp() Implements IValueListOwner.OnCloseUp
        Dim grid As UltraGrid = TryCast(DirectCast(Me, IValueListOwner).Control, UltraGrid)

        If Not grid Is Nothing Then
            Try
                ' The UI permission is asserted only when the grid's type shares this
                ' assembly's public key. Any failure to focus is swallowed so the header is
                ' still invalidated.
                If DisposableObject.HasSamePublicKey(grid.GetType()) Then
                    Dim secPermission As New System.Security.Permissions.UIPermission( _
                    System.Security.Permissions.UIPermissionWindow.AllWindows)
                    secPermission.Assert()
                End If
                grid.Focus()
            Catch
            End Try
        End If

        ' The header is repainted after every close-up, whether or not a swap happened.
        Me.InvalidateItem()
    End Sub

    Private Sub IValueListOwner_OnSelectedItemChanged() Implements IValueListOwner.OnSelectedItemChanged
    End Sub

    Private Sub IValueListOwner_OnSelectionChangeCommitted() Implements IValueListOwner.OnSelectionChangeCommitted
        Dim grid As UltraGrid = TryCast(DirectCast(Me, IValueListOwner).Control, UltraGrid)

        If grid Is Nothing Then
            Return
        End If

        Dim newIndex As Integer = DirectCast(grid.SwapDropDown, IValueList).SelectedItemIndex
        Dim item As Object = DirectCast(grid.SwapDropDown, IValueList).GetValue(newIndex)

        ' No selected value means no swap. The drop-down is still deactivated below.
        If Not item Is Nothing Then
            If Me.IsGroup Then
                ' The list holds groups for group headers and columns otherwise. DirectCast
                ' throws InvalidCastException if CreateSwapList filled it with another type.
                Dim newGroup As UltraGridGroup = DirectCast(item, UltraGridGroup)
                Me.Swap(newGroup.Header)
            Else
                Dim newCol As UltraGridColumn = DirectCast(item, UltraGridColumn)
                Me.Swap(newCol.Header)
            End If
        End If

        ' The header is deactivated as owner of the shared drop-down after every commit.
        DirectCast(grid.SwapDropDown, IValueList).DeActivate(Me)
    End Sub

#End Region

End Class ' HeaderBase

#End Region ' HeaderBase Class 
