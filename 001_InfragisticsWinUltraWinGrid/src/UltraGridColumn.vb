Imports System.ComponentModel
Imports System.Drawing
Imports System.Windows.Forms

Imports Infragistics.Shared
Imports Infragistics.Win
Imports Infragistics.Win.UltraWinMaskedEdit

''' <summary>
''' Represents a column of an <see cref="UltraGridBand"/>.
''' </summary>
''' <remarks>What data is shown in a column and how that column should appear within the grid is set in properties of the UltraGridColumn and in properties of subobjects of the column such as Header and Appearance.</remarks>
''' <seealso cref="UltraGridBand"/>
<Serializable(), DefaultProperty("Key"), TypeConverter(GetType(UltraGridColumn.UltraGridColumnTypeConverter))>
Partial Public Class UltraGridColumn
    Inherits Infragistics.Shared.KeyedSubObjectBase
    Implements System.Runtime.Serialization.ISerializable, IValueListsCollectionProvider

#Region "UltraGridColumn Private Members"

    Friend Const DEFAULT_PROMPT_CHAR As Char = "_"c
    Friend Const DEFAULT_PAD_CHAR As Char = " "c

    Private Const MIN_COL_WIDTH_SETTING As Int32 = 8

    Private _tempSortIndicator As SortIndicator

    Private maskInputString As String

    Private _band As UltraGridBand

    Private _cloneData As ColumnCloneData

    Private _autoSizeMode As ColumnAutoSizeMode

    Private _propertyDescriptor As PropertyDescriptor = Nothing
    Private _index As Int32 = 0

    Friend _width As Int32 = 0
    Friend _hasWidthSet As Boolean = False

    Private _level As Int32 = 0
    Private comparer As System.Collections.IComparer = Nothing

    Private _groupByEvaluator As IGroupByEvaluator = Nothing
    Private _format As String = Nothing
    Private _formatInfo As IFormatProvider = Nothing

    Private activation As Activation = Infragistics.Win.UltraWinGrid.Activation.AllowEdit
    Private _autoSizeEdit As DefaultableBoolean = DefaultableBoolean.Default
    Private _buttonDisplayStyle As ButtonDisplayStyle = Infragistics.Win.UltraWinGrid.ButtonDisplayStyle.OnMouseEnter
    Private textcase As [Case] = Infragistics.Win.UltraWinGrid.[Case].Unchanged
    Private _cellMultiLine As DefaultableBoolean = DefaultableBoolean.Default
    Private _dataType As Type = GetType(System.String)
    Private _maskClipMode As MaskMode = MaskMode.Raw
    Private _maskDataMode As MaskMode = MaskMode.Raw
    Private _maskDisplayMode As MaskMode = MaskMode.Raw
    Private _parsedMask As Infragistics.Win.UltraWinMaskedEdit.ParsedMask = Nothing
    Private _nullable As Infragistics.Win.UltraWinGrid.Nullable = Infragistics.Win.UltraWinGrid.Nullable.Automatic

    Private _hiddenWhenGroupBy As DefaultableBoolean = DefaultableBoolean.Default

    Private _style As ColumnStyle = ColumnStyle.[Default]
    Private _tabStop As Boolean = True
    Private _sortIndicator As SortIndicator = Infragistics.Win.UltraWinGrid.SortIndicator.None
    Private _isGroupByColumn As Boolean = False
    Private _tempIsGroupByColumn As Boolean = False

    Private _groupByHierarchyVersion As Int32 = 0
    Private _allowGroupBy As DefaultableBoolean = DefaultableBoolean.Default
    Private _promptChar As Char = DEFAULT_PROMPT_CHAR
    Private _padChar As Char = DEFAULT_PAD_CHAR
    Private _minWidth As Int32 = 0

    Private _maxWidth As Int32 = 0

    Private _colSpan As Int16 = 1
    Private _fieldLen As Int32 = 0

    ' Fields used to internally keep the width of the column during a drag operation
    '
    Private widthDuringDrag As Int32 = 0

    Private _relativeOrigin As Int32 = 0

    Private _autoEdit As Boolean = False
    Private _proportionalResize As Boolean = False
    Private _lockedWidth As Boolean = False
    Private _vertScrollBar As Boolean = False

    Private bound As Boolean = False

    '  ---- Begin variables for card view
    Private _firstItemInLevel As Boolean = False
    Private _lastItemInLevel As Boolean = False
    ' ---- End variables for card views

    Private cellAppearanceHolder As AppearanceHolder = Nothing

    Private cellButtonAppearanceHolder As AppearanceHolder = Nothing

    Private maskListeralsAppearanceHolder As AppearanceHolder = Nothing

    Private _group As UltraGridGroup = Nothing
    Private _valuelist As IValueList = Nothing

    Private _hidden As Boolean = False

    Private _header As ColumnHeader = Nothing

    Private prevLinkedColumn As UltraGridColumn = Nothing
    Private nextLinkedColumn As UltraGridColumn = Nothing

    Friend isSynchronized As Boolean = False
    ''' <summary>
    ''' A positive value overrides the Width getter entirely. Zero means the width is not
    ''' synchronized.
    ''' </summary>
    Friend synchronizedWidth As Int32 = 0

    Private valueListId As Int32 = 0

    Private valueListControlName As String = Nothing

    Private _unboundRelativePosition As Int32 = 0

    ''' <summary>
    ''' -1 is the value every constructor passes when no sort index is given.
    ''' </summary>
    Private _sortIndex As Int32 = -1

    Private _indexInGroup As Int32 = -1

    Private cachedCardLabelSize As Size = Size.Empty

    Private cachedCellWidthDefault As Int32 = 0

    Private _nullText As String = Nothing

    Private _allowRowFiltering As DefaultableBoolean = DefaultableBoolean.Default

    Private _allowRowSummaries As AllowRowSummaries = Infragistics.Win.UltraWinGrid.AllowRowSummaries.[Default]

    Private _editorOwnerInfo As EmbeddableEditorOwnerInfo = Nothing

    Private embeddableEditor As EmbeddableEditorBase = Nothing

    Private _editorControl As System.Windows.Forms.Control = Nothing

    Private lastEmbeddableEditor As EmbeddableEditorBase = Nothing

    Private defaultEditorWithCombo As EditorWithCombo = Nothing

    Private defaultEditorDirtyFlag As Boolean = True

    Private _minValue As Object = Nothing

    Private _maxValue As Object = Nothing

    ' Associates an editor control to this column, similar to the value list
    '
    Private editorControlName As String = Nothing

    Private _cellChildElementsCacheVersion As Int32 = 0

    ' Fields used to cache the last cell and selected cell appearances on column
    '
    Private cellAppearanceCacheSequence As Int32 = 0
    ''' <summary>
    ''' These hold the Layout.DrawSequence that each cache was filled in. A mismatch makes the
    ''' cache invalid.
    ''' </summary>
    Private selectedCellAppearanceCacheSequence As Int32 = 0
    Private cellAppearanceCache As AppearanceCache = Nothing
    Private selectedCellAppearanceCache As AppearanceCache = Nothing

#End Region ' UltraGridColumn Private Members

    Friend Function GetCachedCellAppearance(ByVal selected As Boolean, _
        ByRef appData As AppearanceData, ByRef context As ResolveAppearanceContext) As Boolean
        ' The cache answers only during a paint pass, and never when the themed element alpha
        ' is still unresolved, because that value is not taken from the cache. A False result
        ' tells the caller to resolve the appearance in full and then store it with
        ' SetCachedCellAppearance.
        If Not Me.Layout.IsDrawing OrElse 0 <> CLng(AppearancePropFlags.ThemedElementAlpha And context.UnresolvedProps) Then Return False

        If selected Then
            ' If cache sequences are not the same then return false to indicate
            ' that the cache is invalid
            '
            If Me.selectedCellAppearanceCacheSequence <> Me.Layout.DrawSequence OrElse Me.selectedCellAppearanceCache Is Nothing Then Return False

            ' If every render property is still unresolved, the whole cached block is copied
            ' and the context is marked fully resolved. Otherwise only the properties still
            ' unresolved are merged in, so values the caller has already resolved are kept.
            If AppearancePropFlags.AllRender = context.UnresolvedProps Then
                appData = Me.selectedCellAppearanceCache.data
                context.UnresolvedProps = 0
            Else
                AppearanceData.Merge(appData, Me.selectedCellAppearanceCache.data, context.UnresolvedProps)
            End If
        Else
            ' If cache sequences are not the same then return false to indicate
            ' that the cache is invalid
            '
            If Me.cellAppearanceCacheSequence <> Me.Layout.DrawSequence OrElse Me.cellAppearanceCache Is Nothing Then Return False

            If AppearancePropFlags.AllRender = context.UnresolvedProps Then
                appData = Me.cellAppearanceCache.data
                context.UnresolvedProps = 0
            Else
                AppearanceData.Merge(appData, Me.cellAppearanceCache.data, context.UnresolvedProps)
            End If
        End If

        Return True

    End Function

    Friend Sub SetCachedCellAppearance(ByVal selected As Boolean, ByRef appData As AppearanceData)
        ' Values are stored only while the layout is drawing, which matches the read side.
        ' Appearances resolved outside a paint pass are never cached.
        If Not Me.Layout.IsDrawing Then Return

        If selected Then
            If Me.selectedCellAppearanceCache Is Nothing Then
                Me.selectedCellAppearanceCache = New AppearanceCache()
            End If

            Me.selectedCellAppearanceCache.data = appData
            ' This stamps the entry with the current pass so that GetCachedCellAppearance
            ' accepts it only until the next draw sequence begins.
            Me.selectedCellAppearanceCacheSequence = Me.Layout.DrawSequence
        Else
            If Me.cellAppearanceCache Is Nothing Then
                Me.cellAppearanceCache = New AppearanceCache()
            End If

            Me.cellAppearanceCache.data = appData

            Me.cellAppearanceCacheSequence = Me.Layout.DrawSequence
        End If
    End Sub

    Friend Sub ClearDrawCache()
        ' Dropping both caches forces a full resolve on the next read, even within the same
        ' draw sequence.
        Me.cellAppearanceCache = Nothing
        Me.selectedCellAppearanceCache = Nothing
    End Sub

    Friend Sub ClearFontCache()

        ' The empty size and the zero width are the "not computed" markers that
        ' VerifyCardLabelSizeCache and CellWidthDefault check, so both values are measured
        ' again from the current font.
        Me.cachedCardLabelSize = Size.Empty

        Me.cachedCellWidthDefault = 0

        ' During construction or teardown the band, layout or scroll regions may not exist
        ' yet. In that case only the cached values are cleared and nothing is dirtied.
        If (Not Me._band Is Nothing) AndAlso _
            (Not Me._band.Layout Is Nothing) AndAlso _
            (Not Me._band.Layout.ColScrollRegions Is Nothing) Then

            Me.Band.Layout.DirtyGridElement(True)

            ' Default widths come from font metrics, so the column scroll regions must
            ' recompute their metrics after a font change.
            Me._band.Layout.ColScrollRegions.DirtyMetrics()
        End If

    End Sub

#Region "UltraGridColumn Constructors"

    ''' <summary>
    ''' Constructor
    ''' </summary>
    ''' <param name="key">Key name for
    ''' the new <b>UltraGridColumn</b>.</param>
    <EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)> _
    Public Sub New(ByVal key As String)
        MyBase.New(key)
        ' No sort index (-1), no group (0), no position in a group (-1), level 0 and no value
        ' list link.
        Me.Initialize(-1, 0, -1, 0, -1, Infragistics.Win.UltraWinGrid.SortIndicator.None, False, Nothing)
    End Sub

    ''' <summary>
    ''' Constructor
    ''' </summary>
    ''' <param name="key">Key name for
    ''' the new <b>UltraGridColumn</b>.</param>
    ''' <param name="unboundRelativePosition">Relative position of the New column as related to all other unbound columns.</param>
    <EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)> _
    Public Sub New(ByVal key As String, ByVal unboundRelativePosition As Int32)
        MyBase.New(key)
        Me.Initialize(unboundRelativePosition, 0, -1, 0, -1, Infragistics.Win.UltraWinGrid.SortIndicator.None, False, Nothing)
    End Sub

    ''' <summary>
    ''' Constructor
    ''' </summary>
    ''' <param name="key">Key name for
    ''' the new <b>UltraGridColumn</b>.</param>
    ''' <param name="unboundRelativePosition">Relative position of the New column as related to all other unbound columns.</param>
    ''' <param name="valueListLink">Optional ValueList key for the column.</param>
    <EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)> _
    Public Sub New(ByVal key As String, ByVal unboundRelativePosition As Int32, _
      ByVal valueListLink As Object)
        MyBase.New(key)
        Me.Initialize(unboundRelativePosition, 0, -1, 0, -1, Infragistics.Win.UltraWinGrid.SortIndicator.None, False, valueListLink)
    End Sub

    ''' <summary>
    ''' Constructor
    ''' </summary>
    ''' <param name="key">Key name for
    ''' the new <b>UltraGridColumn</b>.</param>
    ''' <param name="unboundRelativePosition">Relative position of the New column as related to all other unbound columns.</param>
    ''' <param name="valueListLink">Optional ValueList key for the column.</param>
    ''' <param name="groupId">Groupid of the new column.</param>
    ''' <param name="indexInGroup">Index of the New column within its group.</param>
    ''' <param name="level">Level associated with the column.</param>
    <EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)> _
    Public Sub New(ByVal key As String, ByVal unboundRelativePosition As Int32, _
       ByVal valueListLink As Object, ByVal groupId As Int32, ByVal indexInGroup As Int32, _
       ByVal level As Int32)
        MyBase.New(key)
        Me.Initialize(unboundRelativePosition, groupId, indexInGroup, level, -1, Infragistics.Win.UltraWinGrid.SortIndicator.None, False, valueListLink)
    End Sub

    ''' <summary>
    ''' Constructor
    ''' </summary>
    <EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)> _
    Public Sub New(ByVal key As String, ByVal unboundRelativePosition As Int32, _
      ByVal valueListLink As Object, ByVal sortIndex As Int32, _
      ByVal sortIndicator As SortIndicator, ByVal isGroupByColumn As Boolean)
        MyBase.New(key)
        Me.Initialize(unboundRelativePosition, 0, -1, 0, sortIndex, sortIndicator, isGroupByColumn, valueListLink)
    End Sub

    ''' <summary>
    ''' Constructor
    ''' </summary>
    ''' <param name="key">Key name for
    ''' the new <b>UltraGridColumn</b>.</param>
    ''' <param name="unboundRelativePosition">Relative position of the New column as related to all other unbound columns.</param>
    ''' <param name="valueListLink">Optional ValueList key for the column.</param>
    ''' <param name="groupId">Groupid of the new column.</param>
    ''' <param name="indexInGroup">Index of the New column within its group.</param>
    ''' <param name="level">Level associated with the column.</param>
    ''' <param name="sortIndex">Sort index of the new column.</param>
    ''' <param name="sortIndicator">Sort indicator of the new column.</param>
    ''' <param name="isGroupByColumn">Whether the new column is a group-by column.</param>
    <EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)> _
    Public Sub New(ByVal key As String, ByVal unboundRelativePosition As Int32, _
       ByVal valueListLink As Object, ByVal groupId As Int32, ByVal indexInGroup As Int32, _
       ByVal level As Int32, ByVal sortIndex As Int32, ByVal sortIndicator As SortIndicator, _
       ByVal isGroupByColumn As Boolean)
        MyBase.New(key)
        Me.Initialize(unboundRelativePosition, groupId, indexInGroup, level, sortIndex, sortIndicator, isGroupByColumn, valueListLink)
    End Sub

    ''' <summary>
    ''' The Header getter creates the header on first access, so it exists before Reset runs.
    ''' </summary>
    Friend Sub New(ByVal band As UltraGridBand)
        Me._band = band

        ' Reset the insert/resort flag of the header
        Me.Header.SetInBeforePosChanged(False)

        Me.Reset()
    End Sub

    Friend Sub New(ByVal band As UltraGridBand, ByVal key As String)
        MyBase.New(key)

        Me._band = band

        ' Reset the insert/resort flag of the header
        Me.Header.SetInBeforePosChanged(False)

        Me.Reset()
    End Sub

    Private Sub Initialize( _
        ByVal unboundRelativePosition As Int32, _
        ByVal groupId As Int32, _
        ByVal indexInGroup As Int32, _
        ByVal level As Int32, _
        ByVal sortIndex As Int32, _
        ByVal sortIndicator As SortIndicator, _
        ByVal isGroupByColumn As Boolean, _
        ByVal valueListLink As Object)

        ' Reset runs first so that the values passed in below override the defaults instead of
        ' being overwritten by them.
        Reset()

        Me._unboundRelativePosition = unboundRelativePosition
        ' A negative relative position marks a bound column. The key-only constructors pass -1
        ' and therefore create bound columns. Zero or more marks an unbound column at that
        ' position.
        Me.bound = unboundRelativePosition < 0
        Me._sortIndex = sortIndex
        Me._sortIndicator = sortIndicator
        Me._isGroupByColumn = isGroupByColumn
        Me._level = level
        Me._groupId = groupId
        Me._indexInGroup = indexInGroup

        If Not valueListLink Is Nothing Then
            ' A String link is taken as a value list control name. Any other value must be a
            ' boxed Int32 id. Any other type fails the cast, the error is ignored, and
            ' valueListId stays 0.
            If TypeOf valueListLink Is String Then
                Me.valueListControlName = TryCast(valueListLink, String)
            Else
                Try
                    Me.valueListId = DirectCast(valueListLink, Int32)
                Catch
                End Try
            End If
        End If
    End Sub

#End Region ' UltraGridColumn Constructors

    Private ReadOnly Property CloneData() As ColumnCloneData
        Get
            Return Me._cloneData
        End Get
    End Property

    Friend ReadOnly Property SortIndex() As Int32
        Get
            Return Me._sortIndex
        End Get
    End Property

    Friend ReadOnly Property GroupId() As Int32
        Get
            Return Me._groupId
        End Get
    End Property

    Friend ReadOnly Property IndexInGroup() As Int32
        Get
            Return Me._indexInGroup
        End Get
    End Property

    Friend ReadOnly Property ClonedFromColumn() As UltraGridColumn
        Get
            If Nothing Is Me._cloneData Then
                Return Nothing
            End If

            Return Me._cloneData.clonedFromCol
        End Get
    End Property

    Protected Overrides Sub OnDispose()
        ' Handlers are detached before the sub-objects are released, so later property changes
        ' on them cannot call back into a disposed column.
        If (Not Me._header Is Nothing) Then
            RemoveHandler Me._header.SubObjectPropChanged, Me.SubObjectPropChangeHandler
            Me._header.Dispose()
            Me._header = Nothing
        End If

        If (Not Me.cellAppearanceHolder Is Nothing) Then
            RemoveHandler Me.cellAppearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
            Me.cellAppearanceHolder.Reset()
            Me.cellAppearanceHolder = Nothing
        End If

        If (Not Me.maskListeralsAppearanceHolder Is Nothing) Then
            RemoveHandler Me.maskListeralsAppearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
            Me.maskListeralsAppearanceHolder.Reset()
            Me.maskListeralsAppearanceHolder = Nothing
        End If

        If Me.defaultEditorWithCombo IsNot Nothing Then
            Me.defaultEditorWithCombo.Dispose()
            Me.defaultEditorWithCombo = Nothing
        End If

        MyBase.OnDispose()
    End Sub

    Protected Friend Function ShouldSerialize() As Boolean
        ' Unbound columns and columns in a group are always serialized.
        '
        If Me.IsBound = False OrElse Me._group IsNot Nothing OrElse Me._groupId <> 0 Then
            Return True
        End If

        ' Every property that can be serialized needs a term here and a matching Reset call in
        ' Reset. If one is left out, a column whose only non-default setting is that property
        ' is not saved.
        Return Me.ShouldSerializeCellActivation() OrElse _
            Me.ShouldSerializeAutoEdit() OrElse _
            Me.ShouldSerializeAutoSizeEdit() OrElse _
            Me.ShouldSerializeButtonDisplayStyle() OrElse _
            Me.ShouldSerializeCase() OrElse _
            Me.ShouldSerializeCellMultiLine() OrElse _
            Me.ShouldSerializeColSpan() OrElse _
            Me.ShouldSerializeDataType() OrElse _
            Me.ShouldSerializeFieldLen() OrElse _
            Me.ShouldSerializeHeader() OrElse _
            Me.ShouldSerializeHidden() OrElse _
            Me.ShouldSerializeKey() OrElse _
            Me.ShouldSerializeLevel() OrElse _
            Me.ShouldSerializeLockedWidth() OrElse _
            Me.ShouldSerializeMaskClipMode() OrElse _
            Me.ShouldSerializeMaskDataMode() OrElse _
            Me.ShouldSerializeMaskDisplayMode() OrElse _
            Me.ShouldSerializeMaskInput() OrElse _
            Me.ShouldSerializeMinWidth() OrElse _
            Me.ShouldSerializeMaxWidth() OrElse _
            Me.ShouldSerializeNullable() OrElse _
            Me.ShouldSerializePromptChar() OrElse _
            Me.ShouldSerializeProportionalResize() OrElse _
            Me.ShouldSerializeSortIndicatorInternal() OrElse _
            Me.ShouldSerializeStyle() OrElse _
            Me.ShouldSerializeTabStop() OrElse _
            MyBase.ShouldSerializeTag() OrElse _
            Me.ShouldSerializeValueList() OrElse _
            Me.ShouldSerializeVertScrollBar() OrElse _
            Me.ShouldSerializeFormat() OrElse _
            Me.ShouldSerializeWidth() OrElse _
            Me.ShouldSerializeAllowGroupBy() OrElse _
            Me.ShouldSerializeIsGroupByColumn() OrElse _
            Me.ShouldSerializeMaskLiteralsAppearance() OrElse _
            Me.ShouldSerializeCellAppearance() OrElse _
            Me.ShouldSerializeNullText() OrElse _
            Me.ShouldSerializeHiddenWhenGroupBy() OrElse _
            Me.ShouldSerializeMinValue() OrElse _
            Me.ShouldSerializeMaxValue() OrElse _
            Me.ShouldSerializeAllowRowFiltering() OrElse _
            Me.ShouldSerializeAllowRowSummaries() OrElse _
            Me.ShouldSerializeEditorControl() OrElse _
            Me.ShouldSerializeAutoSizeMode()
    End Function

    ''' <summary>
    ''' Resets all properties of the column to their default values.
    ''' </summary>
    <EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)> _
    Public Sub Reset()
        ' Keep this list in step with the ShouldSerialize list, so that a reset column reports
        ' nothing to serialize.
        Me.ResetCellActivation()
        Me.ResetAutoEdit()
        Me.ResetAutoSizeEdit()
        Me.ResetButtonDisplayStyle()
        Me.ResetCase()

        Me.ResetCellAppearance()

        Me.ResetCellMultiLine()
        Me.ResetColSpan()
        Me.ResetDataType()
        Me.ResetFieldLen()
        Me.ResetHeader()
        Me.ResetHidden()
        Me.ResetLevel()
        Me.ResetLockedWidth()
        Me.ResetMaskClipMode()
        Me.ResetMaskDataMode()
        Me.ResetMaskDisplayMode()
        Me.ResetMaskInput()
        Me.ResetMaxWidth()
        Me.ResetMinWidth()
        Me.ResetNullable()
        Me.ResetPromptChar()
        Me.ResetProportionalResize()
        Me.ResetSortIndicator()
        Me.ResetStyle()
        Me.ResetTabStop()
        Me.ResetValueList()
        Me.ResetVertScrollBar()
        Me.ResetWidth()
        Me.ResetFormat()
        Me.ResetAllowGroupBy()
        Me.ResetIsGroupByColumn()
        Me.ResetMaskListeralsAppearance()
        Me.ResetHiddenWhenGroupBy()
        Me.ResetNullText()
        Me.ResetMinValue()
        Me.ResetMaxValue()
        Me.ResetAllowRowFiltering()
        Me.ResetAllowRowSummaries()
        Me.ResetEditor()
        Me.ResetEditorControl()
        Me.ResetAutoSizeMode()
    End Sub

    ''' <summary>
    ''' Returns the <see cref="UltraGridBand"/> that this Column belongs to.
    ''' </summary>
    ''' <remarks>Each <b>UltraGridColumn</b> defines a column that will appear in a specific band.</remarks>
    ''' <value>An <see cref="UltraGridBand"/> object that represents the band containing the object or null if the item is not assigned.</value>
    ''' <seealso cref="UltraGridBand"/>
    <LocalizedCategory("LC_Default"), Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    Public ReadOnly Property Band() As UltraGridBand
        Get
            Return Me._band
        End Get
    End Property

    ''' <summary>
    ''' Gets or sets whether or not the column is Hidden.  If Hidden, the column will not be displayed in the user interface.
    ''' </summary>
    <LocalizedCategory("LC_Appearance"), LocalizedDescription("LD_AppearanceCache_P_Hidden")> _
    Public Property Hidden() As Boolean
        Get

            ' A chaptered column is always hidden, whatever _hidden holds, because its data is
            ' shown as a child band instead.
            If Me.IsChaptered Then
                Return True
            End If

            ' In Outlook group-by view a group-by column can be hidden regardless of _hidden.
            ' An explicit HiddenWhenGroupBy takes precedence over the band's
            ' GroupByColumnsHiddenResolved.
            If Not Nothing Is Me._band AndAlso _
                Me.IsGroupByColumn AndAlso _
                ViewStyleBand.OutlookGroupBy = Me.Band.Layout.ViewStyleBand Then

                Dim isHiddenWhenGroupBy As Boolean = False

                Select Case Me._hiddenWhenGroupBy
                    Case DefaultableBoolean.[True]
                        isHiddenWhenGroupBy = True
                    Case DefaultableBoolean.[False]
                        isHiddenWhenGroupBy = False
                    Case Else
                        isHiddenWhenGroupBy = DefaultableBoolean.[True] = Me.Band.GroupByColumnsHiddenResolved
                End Select

                If isHiddenWhenGroupBy Then
                    ' If hiding would leave the band with no visible column, the last group-by
                    ' column stays visible. It returns False here even when _hidden is True.
                    If Me Is Me._band.SortedColumns.LastGroupByColumn AndAlso False = Me._band.Columns.AreThereAnyOtherVisibleColumns(Me) Then
                        Return False
                    End If

                    Return True
                End If
            End If

            Return Me._hidden
        End Get
        Set(ByVal Value As Boolean)
            ' The comparison is against the stored flag, not the resolved Hidden value, so
            ' setting a value equal to _hidden does nothing even when Hidden currently
            ' resolves differently.
            If Me._hidden <> Value Then
                ' A chaptered column cannot be made visible. Setting it hidden is accepted,
                ' although the getter reports it hidden anyway.
                If Me.IsChaptered AndAlso Value = False Then
                    Throw New NotSupportedException(SR.GetString("LE_NotSupportedException_65"))
                Else
                    Me._hidden = Value
                    Me.NotifyPropChange(PropertyIds.Hidden, Nothing)
                End If
            End If
        End Set
    End Property

    ''' <summary>
    ''' Resets the Hidden property to its default state.
    ''' </summary>
    ''' <seealso cref="Hidden"/>
    <EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)> _
    Public Sub ResetHidden()
        Me._hidden = False

        Me.NotifyPropChange(PropertyIds.Hidden, Nothing)
    End Sub

    Protected Function ShouldSerializeHidden() As Boolean
        Return Me._hidden
    End Function

    ''' <summary>
    ''' Gets or sets a value that determines whether or not the UltraGridColumn is hidden when in GroupBy mode.
    ''' </summary>
    ''' <remarks>
    ''' <p class='body'>The HiddenWhenGroupBy property will override the Hidden property of the UltraGridColumn when in Outlook GroupBy Mode.</p>
    ''' </remarks>
    <LocalizedCategory("LC_Display"), LocalizedDescription("LD_AppearanceCache_P_HiddenWhenGroupBy")> _
    Public Property HiddenWhenGroupBy() As DefaultableBoolean
        Get

            Return Me._hiddenWhenGroupBy

        End Get
        Set(ByVal Value As DefaultableBoolean)

            If Value <> Me._hiddenWhenGroupBy Then
                ' Undefined enum values are rejected, but only after the inequality test.
                ' Assigning the current value is a no-op even if it is invalid.
                If Not System.Enum.IsDefined(GetType(DefaultableBoolean), Value) Then
                    Throw New ArgumentException(SR.GetString("LE_ArgumentException_66"))
                End If

                Me._hiddenWhenGroupBy = Value

                Me.NotifyPropChange(PropertyIds.HiddenWhenGroupBy, Nothing)
            End If
        End Set
    End Property

    Protected Friend Function ShouldSerializeHiddenWhenGroupBy() As Boolean
        Return Not Me._hiddenWhenGroupBy = DefaultableBoolean.Default
    End Function

    Public Sub ResetHiddenWhenGroupBy()
        Me.HiddenWhenGroupBy = DefaultableBoolean.Default
    End Sub

    ''' <summary>
    '''  Returns a <see cref="ColumnHeader"/> object.
    ''' </summary>
    ''' <remarks>Contains the properties related to the ColumnHeader portion of the UltraGridColumn.</remarks>
    ''' <value>A ColumnHeader object</value>
    ''' <seealso cref="ColumnHeader"/>
    <LocalizedDescription("LD_AppearanceCache_P_Header"), DesignerSerializationVisibility(DesignerSerializationVisibility.Content), LocalizedCategory("LC_Default")> _
    Public ReadOnly Property Header() As ColumnHeader
        Get

            If Me._header Is Nothing Then
                Me._header = New ColumnHeader(Me)

                AddHandler Me._header.SubObjectPropChanged, Me.SubObjectPropChangeHandler
            End If

            Return Me._header
        End Get
    End Property

    Protected Function ShouldSerializeHeader() As Boolean
        Return Not Me._header Is Nothing AndAlso Me._header.ShouldSerialize()
    End Function

    ''' <summary>
    ''' Resets all header properties.
    ''' </summary>
    ''' <seealso cref="Header"/>
    <EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)> _
    Public Sub ResetHeader()

        If Not Me._header Is Nothing Then
            Me._header.Reset()
        End If
    End Sub

    Friend ReadOnly Property CellWidthDefault() As Int32
        Get

            ' Cache the default cell width. The cache is cleared along with the font cache.
            '
            Me._band.ValidateColumnCardFontCache()

            If Me.cachedCellWidthDefault > 0 Then
                ' A MinWidth or MaxWidth of zero means no limit on that side.
                If Me._minWidth > 0 AndAlso Me.cachedCellWidthDefault < Me._minWidth Then
                    Return Me._minWidth
                ElseIf Me._maxWidth > 0 AndAlso Me.cachedCellWidthDefault > Me._maxWidth Then
                    Return Me._maxWidth
                Else
                    Return Me.cachedCellWidthDefault
                End If
            Else
                ' Without a grid nothing can be measured. The value 100 is returned but not
                ' cached, so the width is computed once a grid exists.
                If Me.Layout.Grid Is Nothing Then
                    Return 100
                End If

                Dim appData As New AppearanceData
                Dim context As New ResolveAppearanceContext(GetType(UltraGridCell), AppearancePropFlags.FontData)

                context.IsCellOnly = True

                Me.ResolveAppearance(appData, context)

                Dim sampleText As String = Nothing

                ' Each data type is measured with a sample of typical width for that type.
                ' Types not listed fall back to a short generic sample.
                If Me.DataType Is GetType(System.String) Then
                    sampleText = "One sample string"
                ElseIf Me.DataType Is GetType(System.DateTime) Then
                    sampleText = "23_23_2002"
                ElseIf Me.DataType Is GetType(System.Boolean) Then
                    sampleText = "false"
                ElseIf Me.DataType Is GetType(System.Int32) OrElse Me.DataType Is GetType(System.Single) OrElse _
                    Me.DataType Is GetType(UInt32) Then
                    sampleText = "3,456,789"
                ElseIf Me.DataType Is GetType(System.Int64) OrElse Me.DataType Is GetType(System.UInt64) OrElse _
                    Me.DataType Is GetType(System.Double) OrElse Me.DataType Is GetType(System.Decimal) Then
                    sampleText = "1,123,456,789"
                ElseIf Me.DataType Is GetType(System.Int16) OrElse Me.DataType Is GetType(System.UInt16) Then
                    sampleText = "-13,456"
                ElseIf Me.DataType Is GetType(System.Byte) OrElse Me.DataType Is GetType(System.SByte) OrElse _
                    Me.DataType Is GetType(System.Char) Then
                    sampleText = "W"
                ElseIf Me.DataType Is GetType(System.Guid) Then
                    sampleText = "{C0E65F47-F307-41d7-ADB3-04CA00C01F10}"
                ElseIf GetType(System.Drawing.Color) Is Me.DataType Then
                    sampleText = "(255, 255, 255)"
                Else
                    sampleText = "WWWg"
                End If

                Dim borderThickness As Int32 = Me.Layout.GetBorderThickness(Me._band.BorderStyleCellResolved)

                ' The text width gets border, padding and spacing added on both sides. For
                ' example, text 80 wide with border 1, padding 2 and spacing 0 gives 80 + 2 *
                ' (1 + 2 + 0) = 86.
                Me.cachedCellWidthDefault = Me.Layout.CalculateFontSize(appData, sampleText).Width + 2 * (borderThickness + Me._band.CellPaddingResolved + Me._band.CellSpacingResolved)

                ' Add extra space for the dropdown button.
                '
                Select Case Me.StyleResolved
                    Case ColumnStyle.EditButton, ColumnStyle.DropDown, ColumnStyle.DropDownList, ColumnStyle.DropDownValidate, ColumnStyle.DropDownCalendar
                        ' Edit button and dropdown styles reserve room for the button. With a
                        ' 17 pixel scroll bar width this adds 20.
                        Me.cachedCellWidthDefault += SystemInformation.VerticalScrollBarWidth + 3
                End Select

                ' If the grid is an UltraGrid and it has been created we make sure that the
                ' width default does not exceed the clientrect width of the grid and if it
                ' does we set the default width to the width of the grid.
                '
                If Me.Layout.Grid IsNot Nothing AndAlso TypeOf Me.Layout.Grid Is UltraGrid _
                    AndAlso Me.Layout.Grid.ControlForGridDisplay IsNot Nothing _
                    AndAlso Me.Layout.Grid.ControlForGridDisplay.Created _
                    AndAlso Me.Layout.Grid.ControlForGridDisplay.IsHandleCreated Then

                    ' Don't exceed the drawable area since the header cannot be dragged
                    ' beyond the row area borders.
                    '
                    Me.cachedCellWidthDefault = System.Math.Min(Me.cachedCellWidthDefault, Me.Layout.Grid.ControlForGridDisplay.ClientRectangle.Width - 2 * Me.Layout.GetBorderThickness(Me.Layout.BorderStyleResolved))

                End If

                If Me._minWidth > 0 AndAlso Me.cachedCellWidthDefault < Me._minWidth Then
                    Return Me._minWidth
                ElseIf Me._maxWidth > 0 AndAlso Me.cachedCellWidthDefault > Me._maxWidth Then
                    Return Me._maxWidth
                Else
                    Return Me.cachedCellWidthDefault
                End If
            End If
        End Get
    End Property

    ''' <summary>
    ''' Specifies the width of the column.
    ''' </summary>
    ''' <remarks><p class="body">The width of the cell is also affected by other properties such as whether to use headers (which display the column name) in the band.</p></remarks>
    ''' <exception cref="System.ArgumentOutOfRangeException"></exception>
    ''' <value>A positive Integer containing the value in pixels.</value>
    <LocalizedCategory("LC_Appearance"), LocalizedDescription("LD_AppearanceCache_P_Width")> _
    Public Property Width() As Int32
        Get

            ' A positive synchronized width overrides both the set width and every default.
            If Me.synchronizedWidth > 0 Then
                Return Me.synchronizedWidth
            Else
                ' Use the band's column width if the current width is less
                ' than one.
                '
                If Me._width < 1 AndAlso Not Nothing Is Me._band Then
                    ' A width below 1 means the width was never set. A positive band column
                    ' width is used next, otherwise the wider of the header label (plus 4) and
                    ' the font-based cell default. With no band, the stored 0 is returned.
                    If Me.Band.ColWidthResolved > 0 Then
                        Return Me.Band.ColWidthResolved
                    Else
                        ' Take into account the widths of the header buttons such as the filter
                        ' and swap buttons.
                        '
                        Return _
                            System.Math.Max(Me.CardLabelSize.Width + 4, Me.CellWidthDefault)
                    End If
                Else
                    Return Me._width
                End If
            End If
        End Get
        Set(ByVal Value As Int32)
            ' Zero is accepted and means unset, because the getter treats any width below 1 as
            ' a request for the default.
            If Value < 0 Then
                Throw New ArgumentOutOfRangeException(SR.GetString("LE_ArgumentOutOfRangeException_67"), Value, SR.GetString("LE_ArgumentOutOfRangeException_310"))
            Else

                ' Width changes to chaptered columns are ignored without error.
                If Me.IsChaptered Then

                    Return

                ElseIf (Not Me.Band Is Nothing) AndAlso (Not Me.Band.Layout Is Nothing) Then

                    ' With a band and layout attached, SetWidth handles the change. The
                    ' fallback below only stores the value and notifies on an actual change.
                    Me.SetWidth(Value, False, True, True, True, True)

                Else
                    If Me._width <> Value Then
                        Me._width = Value

                        Me.NotifyPropChange(PropertyIds.Width, Nothing)
                    End If
                End If
            End If
        End Set
    End Property

    Protected Function ShouldSerializeWidth() As Boolean
        ' Only an explicitly set positive width is serialized. Widths that come from the band
        ' or the font defaults are not.
        Return Me._width > 0
    End Function

    ''' <summary>
    ''' Resets the Width property to its default value.
    ''' </summary>
    ''' <seealso cref="UltraGridColumn.Width"/>
    <EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)> _
    Public Sub ResetWidth()
        ' Unlike ResetHidden, this raises no property change notification.
        Me._width = 0
    End Sub

    ''' <summary>
    ''' Gets the extent of the column, in pixels. 
    ''' </summary>
    ''' <remarks>The Extent of the column is the distance (in pixels) from the origin of the column to the end of the column.</remarks>
    ''' <value>Returns an Integer which is the Width of the column, in pixels.</value>
    <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), Browsable(False), _
     LocalizedDescription("LD_AppearanceCache_P_Extent")> _
    Public ReadOnly Property Extent() As Int32
        Get
            Return Me.Width
        End Get
    End Property

    ''' <summary>
    ''' An empty cached size means the label has not been measured. When there is no grid it
    ''' stays empty, so a later call retries the measurement.
    ''' </summary>
    Private Sub VerifyCardLabelSizeCache()
        ' If necessary, update the cache before returning the value.
        '
        Me._band.ValidateColumnCardFontCache()

        If (Not Me.cachedCardLabelSize.IsEmpty) Then
            Return
        End If

        If Me.Layout.Grid Is Nothing Then
            Return
        End If

        Dim appData As New AppearanceData
        Dim context As New ResolveAppearanceContext(GetType(UltraGridCell), AppearancePropFlags.FontData)

        context.IsCellOnly = True

        Me.ResolveAppearance(appData, context)

        Dim sampleText As String = Me.Header.Caption

        ' An empty caption is measured as a short sample, so the label still has a non-zero
        ' height and width.
        If sampleText Is Nothing OrElse sampleText.Length < 1 Then
            sampleText = "Wg"
        End If

        cachedCardLabelSize = Me.Layout.CalculateFontSize(appData, sampleText)
    End Sub

    ' Determine size of caption based on grid's font.
    Friend ReadOnly Property CardLabelSize() As Size
        Get
            VerifyCardLabelSizeCache()

            Dim newSize As Size = Me.cachedCardLabelSize

            ' Add in the width of the added buttons, if present.
            '
            If Me.Header IsNot Nothing Then
                ' The button widths are added on every read rather than cached, so toggling
                ' swapping, filtering or summaries needs no cache reset.
                If Me.Header.AllowSwapping Then
                    newSize.Width += SwapButtonUIElement.SWAP_DROPDOWN_BUTTON_WIDTH
                End If
                If Me.Header.AllowRowFiltering Then
                    newSize.Width += FilterDropDownButtonUIElement.FILTER_DROPDOWN_BUTTON_WIDTH
                End If
                If Me.Header.AllowRowSummaries Then
                    newSize.Width += RowSummariesButtonUIElement.ROW_SUMMARIES_BUTTON_WIDTH
                End If
            End If

            Return newSize
        End Get
    End Property

    ' Determine height of a card cell based on grid's font.
    Friend ReadOnly Property CardCellHeight() As Integer
        Get
            VerifyCardLabelSizeCache()

            Dim borderStyle As UIElementBorderStyle = Me.Band.BorderStyleCellResolved
            Dim cellPadding As Integer = Me._band.CellPaddingResolved
            Dim cellSpacing As Integer = Me._band.CellSpacingResolved
            Dim borderThickness As Integer = Me.Band.Layout.GetBorderThickness(borderStyle)

            ' The card cell is at least the band's default label height. For example, text 13
            ' high with border 1, padding 2 and spacing 0 needs 13 + 2 * (1 + 2 + 0) = 19, so
            ' a default of 20 wins.
            Return Math.Max(Me._band.CardLabelHeightDefault, Me.cachedCardLabelSize.Height + 2 * (borderThickness + cellPadding + cellSpacing))
        End Get
    End Property

    ''' <summary>
    ''' Determines whether or not the UltraGridColumn is a chapter.
    ''' </summary>
    ''' <value><b>True</b> if the UltraGridColumn is bound to a property of a list type (System.Collections.IList) that is not an array; otherwise, <b>False</b>.</value>
    ''' <seealso cref="Hidden"/>
    <Browsable(False)> _
    Public ReadOnly Property IsChaptered() As Boolean
        Get
            ' List-typed properties, apart from arrays, are treated as relations. Array-typed
            ' properties stay ordinary value columns.
            Return Not Me._propertyDescriptor Is Nothing AndAlso _
                       GetType(System.Collections.IList).IsAssignableFrom(Me._propertyDescriptor.PropertyType) AndAlso _
                       Not GetType(System.Array).IsAssignableFrom(Me._propertyDescriptor.PropertyType)
        End Get
    End Property

    ''' <summary>
    ''' Initializes the property descriptor.
    ''' </summary>
    ''' <param name="propertyDescriptor">Property descriptor from the underlying list to bind this column to.</param>
    ''' <param name="oldBands">The currently set bands in the grid before this call.</param>
    Friend Sub InitPropertyDescriptor(ByVal propertyDescriptor As PropertyDescriptor, ByVal oldBands() As UltraGridBand)
        ' The descriptor must not be Nothing. A non-chaptered path dereferences it when it
        ' sets the data type below.
        Me._propertyDescriptor = propertyDescriptor

        ' Set the hidden flag on the column if Browsable attribute is set to false.
        '
        If (Not Me._propertyDescriptor Is Nothing) AndAlso _
            (Not Me._propertyDescriptor.Attributes Is Nothing) AndAlso _
            Me._propertyDescriptor.Attributes.Contains(System.ComponentModel.BrowsableAttribute.No) Then

            Me._hidden = True
        End If

        If Not Me._hidden AndAlso (Not Me._propertyDescriptor Is Nothing) AndAlso Not Me._propertyDescriptor.IsBrowsable Then
            Me._hidden = True
        End If

        ' A column is marked bound once it has a descriptor, even one created through an
        ' unbound constructor.
        Me.bound = True

        If Me.IsChaptered Then
            ' When the column represents a nested relation, add a band to the Bands collection
            ' so that it shows up as a nested relation.
            '
            Me._dataType = GetType(ChapteredColumnType)

            ' Limit the band depth so that recursive relations don't exhaust memory.
            '
            Dim maxBandDepth As Integer = If(Me.Band.Layout Is Nothing, UltraGridBand.MAX_BAND_DEPTH, Me.Band.Layout.MaxBandDepthEnforced)

            ' A child band is added only below the depth limit. With a limit of 100, bands at
            ' levels 0 to 98 get children, so the deepest band is at level 99.
            If Me.Band.HierarchicalLevel < maxBandDepth - 1 Then

                Try
                    Dim dataMember As String = Nothing

                    ' Nested relations use a dot-separated data member path. For example, a
                    ' band member of "Customers" and a property named "Orders" give
                    ' "Customers.Orders".
                    If Me.Band.DataMember Is Nothing OrElse Me.Band.DataMember.Length < 1 Then
                        dataMember = Me._propertyDescriptor.Name
                    Else
                        dataMember = Me.Band.DataMember & "." & Me._propertyDescriptor.Name
                    End If

                    Dim lm As BindingManagerBase = Me.Band.Layout.Grid.BindingContext(Me.Band.Layout.Grid.DataSource, dataMember)

                    ' The child band is registered before its list manager is initialized, and
                    ' oldBands is passed so that settings of matching earlier bands can be
                    ' carried over.
                    Dim cb As UltraGridBand = Me.Band.Layout.Bands.InternalAdd(Me.Band, Me, oldBands)

                    cb.InitListManager(lm, dataMember, oldBands)

                Catch
                End Try
            End If

            Return

        End If

        ' Use the property descriptor's type even if the column is bound to a property
        ' of a custom object.
        '
        Me._dataType = Me._propertyDescriptor.PropertyType

    End Sub

    ''' <summary>
    ''' Gets the propertydescriptor of the UltraGridColumn
    ''' </summary>
    <EditorBrowsable(EditorBrowsableState.Advanced), Browsable(False), _
    DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    Public ReadOnly Property PropertyDescriptor() As PropertyDescriptor
        Get
            Return Me._propertyDescriptor
        End Get
    End Property

    ''' <summary>
    ''' Gets or set the level of the UltraGridColumn
    ''' </summary>
    <LocalizedCategory("LC_Appearance"), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), LocalizedDescription("LD_AppearanceCache_P_Level")> _
    Public Property Level() As Int32
        Get
            Return Me._level
        End Get
        Set(ByVal Value As Int32)
            ' Valid levels run from 0 to LevelCount - 1. With a single level a valid value is
            ' accepted but nothing changes.
            If Value < 0 OrElse Value >= Me.Band.LevelCount Then
                Throw New ArgumentOutOfRangeException(SR.GetString("LE_ArgumentOutOfRangeException_69"), Value, SR.GetString("LE_ArgumentOutOfRangeException_311"))
            Else
                If Me._level <> Value AndAlso Me.Band.LevelCount > 1 Then
                    Me.InternalSetLevel(Value, True)
                End If
            End If
        End Set
    End Property

    ''' <summary>
    ''' Returns whether this column is the first visible column on its level.
    ''' </summary>
    <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), Browsable(False)> _
    Public ReadOnly Property IsFirstVisibleColumnOnLevel() As Boolean
        Get
            Return Me Is _band.OrderedColumnHeaders.FirstVisibleHeader.Column
        End Get
    End Property

    ''' <summary>
    ''' Gets the zero-based position index of the column within its column collection
    ''' </summary>
    ''' <value>Integer containing the zero-based position index of the column within its column collection</value>
    <LocalizedDescription("LD_AppearanceCache_P_Index"), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), MergableProperty(False), LocalizedCategory("LC_Default")> _
    Public ReadOnly Property Index() As Int32
        Get
            Try
                ' The remembered index is checked by identity against the collection, because
                ' removals and moves shift positions. A position that is no longer valid
                ' throws, which is caught here.
                If Me Is Me._band.Columns(Me._index) Then
                    Return Me._index
                End If
            Catch
            End Try

            ' The remembered index is searched for again. If the column is no longer in the
            ' collection, IndexOf gives -1, which is returned and stored.
            Me._index = Me._band.Columns.IndexOf(Me)

            Return Me._index
        End Get
    End Property

    ''' <summary>
    ''' Format of date or number values in the column.
    ''' </summary>
    ''' <remarks>
    ''' <p class="body">The Value property of the cell is sent to the String.Format method, along with the current Format setting. So, the Format string must conform to that in the String.Format method.</p>
    ''' </remarks>
    ''' <value>String specifying the formatting rules used in handling the display of the cell value.</value>
    ''' <seealso cref="UltraGridColumn.FormatInfo"/>
    <Localizable(True), LocalizedDescription("LD_AppearanceCache_P_Format"), LocalizedCategory("LC_Appearance")> _
    Public Property Format() As String
        Get
            Return Me._format
        End Get
        Set(ByVal Value As String)
            ' String.Equals treats Nothing as equal only to Nothing, so changing between
            ' Nothing and an empty string still notifies.
            If Not String.Equals(Me._format, Value) Then
                Me._format = Value

                Me.NotifyPropChange(PropertyIds.ColumnFormat)

            End If
        End Set
    End Property

    Protected Friend Function ShouldSerializeFormat() As Boolean
        Return Not Me._format Is Nothing
    End Function

    ''' <summary>
    ''' Resets the Format property to its default state.
    ''' </summary>
    ''' <seealso cref="UltraGridColumn.Format"/>
    <EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)> _
    Public Sub ResetFormat()
        ' This raises no property change notification, unlike setting Format.
        Me._format = Nothing
    End Sub

    ''' <summary>
    ''' Format provider for date or number values in the column.
    ''' </summary>
    ''' <remarks>
    ''' <p class="body">The format provider is used instead of the thread's locale to provide a specific format for the values in the grid.</p>
    ''' </remarks>
    ''' <seealso cref="UltraGridColumn.Format"/>
    <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), Browsable(False)> _
    Public Property FormatInfo() As IFormatProvider
        Get
            Return Me._formatInfo
        End Get
        Set(ByVal Value As IFormatProvider)
            ' The check is by reference, so assigning an equivalent but separate provider
            ' still counts as a change.
            If Not Me._formatInfo Is Value Then
                Me._formatInfo = Value

                ' The cached parsed mask is dropped so it is rebuilt under the new provider.
                Me.ClearCachedParsedMask()

                Me.NotifyPropChange(PropertyIds.ColumnFormat)

            End If
        End Set
    End Property

End Class
