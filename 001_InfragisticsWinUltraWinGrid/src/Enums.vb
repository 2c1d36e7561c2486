' Enumerations of the grid. Where a field is left uninitialized or compared with a default
' in a ShouldSerialize method, that default is the zero value. Enums the code compares with
' < or >, or combines with Math.Max, keep the order their callers rely on.

#Region "Cells and columns"

' Ordered from least to most restrictive; ActivationResolved takes the larger value.
Public Enum Activation
    ''' <summary>
    ''' AllowEdit (0) is the least restrictive value; for example, the larger of ActivateOnly (1)
    ''' and NoEdit (2) is NoEdit, and Disabled (3) outranks every other member.
    ''' </summary>
    AllowEdit = 0
    ActivateOnly = 1
    NoEdit = 2
    Disabled = 3
End Enum

''' <summary>
''' ButtonDisplayStyle values are set explicitly, so each member keeps its number if lines are
''' reordered, unlike the implicitly numbered PropertyIds and GridEventIds further down.
''' </summary>
Public Enum ButtonDisplayStyle
    OnMouseEnter = 0
    Always = 1
    OnCellActivate = 2
    OnRowActivate = 3
End Enum

''' <summary>
''' Case is bracketed because it is a Visual Basic keyword; the same holds for the [Default],
''' [True], [Nothing], [Next] and [Like] members below, though after a dot, as in
''' CellClickAction.Default, a member needs no brackets.
''' </summary>
Public Enum [Case]
    Unchanged = 0
End Enum

Public Enum CellClickAction
    [Default] = 0
    Edit = 1
    RowSelect = 2
End Enum

Public Enum ColumnAutoSizeMode
    ''' <summary>
    ''' Default and None are separate values, so an unset field (0) reads as Default, not None.
    ''' </summary>
    [Default] = 0
    None = 1
    SiblingRowsOnly = 2
    AllRowsInBand = 3
End Enum

Public Enum ColumnStyle
    [Default] = 0
    Edit = 1
    EditButton = 2
    CheckBox = 3
    TriStateCheckBox = 4
    DropDown = 5
    DropDownList = 6
    DropDownValidate = 7
    DropDownCalendar = 8
    Button = 9
End Enum

Public Enum Nullable
    Automatic = 0
    Null = 1
    EmptyString = 2
    [Nothing] = 3
End Enum

Public Enum PerformAutoSizeType
    VisibleRows = 0
    AllRowsInBand = 1
End Enum

Public Enum PosChanged
    Sized = 0
    Swapped = 1
End Enum

''' <summary>
''' DragStrategyColumn.Drop groups descending only when a column's indicator is Descending (2), and
''' GroupByButtonUIElement draws an ascending arrow for every other value, None and Disabled
''' included.
''' </summary>
Public Enum SortIndicator
    None = 0
    Ascending = 1
    Descending = 2
    Disabled = 3
End Enum

Public Enum AllowColMoving
    [Default] = 0
    NotAllowed = 1
    WithinBand = 2
    WithinGroup = 3
End Enum

Public Enum AllowColSizing
    [Default] = 0
    None = 1
    Free = 2
    Synchronized = 3
End Enum

Public Enum AllowColSwapping
    [Default] = 0
    NotAllowed = 1
    WithinGroup = 2
End Enum

''' <summary>
''' [True] and [False] are distinct from Default (0), so this is three-state plus BasedOnDataType
''' rather than a plain Boolean.
''' </summary>
Public Enum AllowRowSummaries
    [Default] = 0
    [True] = 1
    [False] = 2
    BasedOnDataType = 3
End Enum

Public Enum HeaderClickAction
    [Default] = 0
    [Select] = 1
    SortSingle = 2
    SortMulti = 3
End Enum

Public Enum VisibleRelation
    First = 0
    Last = 1
    [Next] = 2
End Enum

#End Region ' Cells and columns

#Region "Rows"

Public Enum AllowAddNew
    [Default] = 0
    Yes = 1
    No = 2
End Enum

''' <summary>
''' AddNewBoxUIElement tests only for Compact, so Full and any other number put the buttons below
''' the prompt.
''' </summary>
Public Enum AddNewBoxStyle
    Full = 0
    Compact = 1
End Enum

Public Enum ChildRow
    First = 0
    Last = 1
End Enum

Public Enum SiblingRow
    First = 0
    Last = 1
    [Next] = 2
    Previous = 3
End Enum

Public Enum NavigateType
    First = 0
    Last = 1
    [Next] = 2
    Prev = 3
    Above = 4
    Below = 5
    Topmost = 6
    Bottommost = 7
End Enum

Public Enum RefreshRow
    RefreshDisplay = 0
    ReloadData = 1
    FireInitializeRow = 2
End Enum

''' <summary>
''' Each member is a single bit, so categories combine with Or and are tested with And; for example,
''' RowAppearance Or CellValue is &amp;H3, and &amp;H3 And IsExpanded is 0.
''' </summary>
<Flags()> _
Public Enum RowPropertyCategories
    RowAppearance = &H1
    CellValue = &H2
    IsExpanded = &H4
    IsHidden = &H8
    RowSpacing = &H10
    RowDescription = &H20
End Enum

Public Enum RowSizing
    [Default] = 0
    Fixed = 1
    Free = 2
    Sychronized = 3
    AutoFixed = 4
    AutoFree = 5
End Enum

Public Enum RowSizingArea
    [Default] = 0
    RowSelectorsOnly = 1
End Enum

' Cancel reverts the row's edits when BeforeRowUpdate is cancelled.
Public Enum RowUpdateCancelAction
    Cancel = 0
End Enum

Public Enum ShowExpansionIndicator
    [Default] = 0
    Always = 1
    Never = 2
    CheckOnExpand = 3
End Enum

Public Enum UpdateMode
    OnCellChange = 0
    OnCellChangeOrLostFocus = 1
End Enum

Public Enum DataErrorSource
    Unspecified = 0
    CellUpdate = 1
    SetCellValue = 2
    EndUpdate = 3
    DeleteRow = 4
End Enum

Public Enum ErrorType
    Generic = 0
    Data = 1
    Mask = 2
End Enum

#End Region ' Rows

#Region "Filters and summaries"

Public Enum FilterComparisionOperator
    Equals = 0
    NotEquals = 1
    LessThan = 2
    LessThanOrEqualTo = 3
    GreaterThan = 4
    GreaterThanOrEqualTo = 5
    [Like] = 6
    Match = 7
End Enum

Public Enum FilterLogicalOperator
    [And] = 0
    [Or] = 1
End Enum

Public Enum RowFilterMode
    [Default] = 0
    SiblingRowsOnly = 1
    AllRowsInBand = 2
End Enum

Public Enum SummaryPosition
    UseSummaryPositionColumn = 0
End Enum

Public Enum SummaryType
    Sum = 0
    Average = 1
    Minimum = 2
    Maximum = 3
    Count = 4
End Enum

#End Region ' Filters and summaries

#Region "Layout, view styles and cards"

Public Enum BandOrigin
    PreRowArea = 0
    RowSelector = 1
    RowCellArea = 2
End Enum

Public Enum CardStyle
    MergedLabels = 0
    StandardLabels = 1
    VariableHeight = 2
    Compressed = 3
End Enum

' RowUIElement compares Hidden with a CardStyle value; it matches none of them.
Public Enum CardLabelStyle
    Hidden = -1
End Enum

''' <summary>
''' GroupByBoxUIElement tests only for Compact; then each group-by button sits half of the previous
''' button's height lower than it, while Full keeps all buttons on one row.
''' </summary>
Public Enum GroupByBoxStyle
    Full = 0
    Compact = 1
End Enum

' Ordered from the outside in; AdjustDimensions applies every step up to the one asked for.
Public Enum PositionDimensions
    ''' <summary>
    ''' For example, asking for CellBorder (6) applies the seven steps from Outside through
    ''' CellBorder, and CellPicture (9) applies all ten.
    ''' </summary>
    Outside = 0
    PreRowAreaExtent = 1
    RowSelector = 2
    InsidePreRowSelectors = 3
    RowBorder = 4
    CellSpacing = 5
    CellBorder = 6
    CellPadding = 7
    CellTextAndPicture = 8
    CellPicture = 9
End Enum

''' <summary>
''' General through ValueLists are the single bits &amp;H1 to &amp;H8; All is -1, which has every
''' bit set in two's complement, so All And any category gives that category back.
''' </summary>
<Flags()> _
Public Enum PropertyCategories
    General = &H1
    Bands = &H2
    ColScrollRegions = &H4
    ValueLists = &H8
    All = -1
End Enum

Public Enum RowConnectorStyle
    Inset = 0
    Raised = 1
End Enum

Public Enum ShowBandLabels
    [Default] = 0
    All = 1
    AllWithGroupByColumnsOnly = 2
    IntermediateBandsOnly = 3
    None = 4
End Enum

Public Enum TabNavigation
    NextCell = 0
    NextControlOnLastCell = 1
End Enum

Public Enum TipStyle
    [Default] = 0
    Hide = 1
End Enum

Public Enum ViewStyle
    SingleBand = 0
    MultiBand = 1
End Enum

Public Enum ViewStyleBand
    Vertical = 0
    OutlookGroupBy = 1
    Horizontal = 2
End Enum

''' <summary>
''' Bits combine freely; for example, DrawShortParentConnector Or HasPrintHeader is &amp;H5.
''' </summary>
<Flags()> _
Public Enum ViewStyleSpecialFlags
    DrawShortParentConnector = &H1
    DrawLongParentConnector = &H2
    HasPrintHeader = &H4
End Enum

' Ordered; each value after HeaderOnly also applies the adjustments of the ones before it.
Public Enum VisibleRowDimensions
    ''' <summary>
    ''' IncludeRowBorders (2) therefore applies the adjustments of all three values.
    ''' </summary>
    HeaderOnly = 0
    IncludeRowSelectorArea = 1
    IncludeRowBorders = 2
End Enum

#End Region ' Layout, view styles and cards

#Region "Scrolling and selection"

Public Enum ColScrollAction
    LineLeft = 0
    LineRight = 1
    PageLeft = 2
    PageRight = 3
    Left = 4
    Right = 5
End Enum

Public Enum RowScrollAction
    LineUp = 0
    LineDown = 1
    PageUp = 2
    PageDown = 3
    Top = 4
    Bottom = 5
End Enum

Public Enum Scrollbar
    [Default] = 0
    Show = 1
    ShowIfNeeded = 2
    Hide = 3
End Enum

Public Enum Scrollbars
    Automatic = 0
    None = 1
    Horizontal = 2
    Vertical = 3
    Both = 4
End Enum

Public Enum ScrollStyle
    Deferred = 0
    Immediate = 1
End Enum

Public Enum SizingMode
    Free = 0
    Fixed = 1
End Enum

Public Enum SelectChange
    Row = 0
    Cell = 1
    Col = 2
    Band = 3
End Enum

Public Enum SelectType
    [Default] = 0
    None = 1
End Enum

Public Enum DragType
    Bitmap = 0
End Enum

#End Region ' Scrolling and selection

#Region "Properties and events"

''' <summary>
''' No values are given, so members count up from 0 in declaration order: Activation is 0,
''' AllowGroupBy is 1, and the last, Width, is 87. Inserting a member shifts every number after it.
''' </summary>
Public Enum PropertyIds
    Activation
    AllowGroupBy
    AllowRowFiltering
    AllowRowSummaries
    AlphaBlendEnabled
    Appearance
    AutoEdit
    AutoPreviewHidden
    AutoSize
    AutoSizeEdit
    BandLabelAppearance
    BandLabelBorderStyle
    BorderStyle
    ButtonDisplayStyle
    Caption
    CaptionAppearance
    CardCaption
    [Case]
    Cell
    CellAppearance
    CellButtonAppearance
    CellMultiLine
    Cells
    ColScrollRegions
    ColSpan
    ColumnAutoSizeMode
    ColumnFormat
    Columns
    CompareValue
    ComparisionOperator
    DataChanged
    DataType
    Delete
    Description
    DropDownStyle
    Enabled
    ExclusiveColScrollRegion
    Expanded
    ExpansionIndicator
    FixedHeight
    Group
    GroupByBox
    GroupByBoxStyle
    Header
    Height
    Hidden
    HiddenWhenGroupBy
    IsCardCompressed
    IsGroupByColumn
    Key
    Level
    LockedWidth
    MaskClipMode
    MaskDataMode
    MaskDisplayMode
    MaskInput
    MaskLiteralsAppearance
    MaxWidth
    MinWidth
    Nullable
    NullText
    PadChar
    Padding
    Position
    PromptAppearance
    PromptChar
    ProportionalResize
    Remove
    RowConnectorColor
    RowConnectorStyle
    RowPreviewAppearance
    RowScrollRegions
    RowSelectorAppearance
    RowSpacingAfter
    RowSpacingBefore
    Scrollbar
    Scrollbars
    Selected
    ShowBandLabels
    SizingMode
    SortIndicator
    Style
    TabStop
    Value
    ValueList
    VertScrollBar
    VisiblePosition
    Width
End Enum

''' <summary>
''' These are numbered from 0 in declaration order as well: AfterCellCancelUpdate is 0 and
''' InitializeRow is 30.
''' </summary>
Public Enum GridEventIds
    AfterCellCancelUpdate
    AfterCellUpdate
    AfterColRegionScroll
    AfterColRegionSize
    AfterRowCancelUpdate
    AfterRowCollapsed
    AfterRowExpanded
    AfterRowRegionSize
    AfterRowsDeleted
    AfterRowUpdate
    AfterSortChange
    BeforeCellCancelUpdate
    BeforeCellUpdate
    BeforeColRegionScroll
    BeforeColRegionSplit
    BeforeCustomRowFilterDialog
    BeforeExitEditMode
    BeforeRowCancelUpdate
    BeforeRowCollapsed
    BeforeRowExpanded
    BeforeRowFilterDropDown
    BeforeRowRegionSplit
    BeforeRowsDeleted
    BeforeRowUpdate
    BeforeSortChange
    BeforeSummaryDialog
    CellChange
    CellDataError
    ClickCellButton
    FilterRow
    InitializeRow
End Enum

''' <summary>
''' The implicit numbering runs from AfterCloseUp at 0 to ValueChanged at 8.
''' </summary>
Public Enum ComboEventIds
    AfterCloseUp
    AfterDropDown
    BeforeDropDown
    InitializeLayout
    InitializeRow
    MouseEnterElement
    MouseLeaveElement
    RowSelected
    ValueChanged
End Enum

#End Region ' Properties and events

#Region "Key actions and states"

''' <summary>
''' The implicit numbering runs from NextCell at 0 to PrevRegion at 44, so the position of each line
''' fixes its value.
''' </summary>
Public Enum UltraGridAction
    NextCell
    PrevCell
    NextCellByTab
    PrevCellByTab
    AboveCell
    BelowCell
    NextCellInBand
    PrevCellInBand
    FirstCellInRow
    LastCellInRow
    FirstCellInBand
    LastCellInBand
    FirstCellInGrid
    LastCellInGrid
    PageUpCell
    PageDownCell
    NextRow
    PrevRow
    NextRowByTab
    PrevRowByTab
    AboveRow
    BelowRow
    FirstRowInBand
    LastRowInBand
    FirstRowInGrid
    LastRowInGrid
    PageUpRow
    PageDownRow
    ExpandRow
    CollapseRow
    ActivateCell
    DeactivateCell
    ToggleCellSel
    ToggleRowSel
    ToggleCheckbox
    ToggleDropdown
    ToggleEditMode
    EnterEditMode
    EnterEditModeAndDropdown
    ExitEditMode
    UndoCell
    UndoRow
    DeleteRows
    NextRegion
    PrevRegion
End Enum

''' <summary>
''' The fifteen members, &amp;H1 through &amp;H4000, are distinct bits; a combined state such as
''' Cell Or InEdit Or RowDirty is &amp;H212, and each bit can be tested alone with And.
''' </summary>
<Flags()> _
Public Enum UltraGridState
    Row = &H1
    Cell = &H2
    CellFirst = &H4
    CellLast = &H8
    InEdit = &H10
    IsCheckbox = &H20
    HasDropdown = &H40
    IsDroppedDown = &H80
    SwapDroppedDown = &H100
    RowDirty = &H200
    RowExpandable = &H400
    RowExpanded = &H800
    GroupByRow = &H1000
    FirstRowInGrid = &H2000
    LastRowInGrid = &H4000
End Enum

''' <summary>
''' The implicit numbering runs from Dropdown at 0 to PageUp at 8.
''' </summary>
Public Enum UltraComboAction
    Dropdown
    CloseDropdown
    ToggleDropdown
    NextRow
    PrevRow
    FirstRow
    LastRow
    PageDown
    PageUp
End Enum

''' <summary>
''' HasActiveRow Or DroppedDown is &amp;H3, and adding EditMode makes &amp;H7.
''' </summary>
<Flags()> _
Public Enum UltraComboState
    HasActiveRow = &H1
    DroppedDown = &H2
    EditMode = &H4
End Enum

Public Enum UltraComboStyle
    DropDown = 0
    DropDownList = 1
End Enum

#End Region ' Key actions and states
