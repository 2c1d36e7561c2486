Imports Infragistics.Shared
Imports Infragistics.Win

''' <summary>
''' Settings a band or the whole layout can override. A band's setting wins over the layout's;
''' a setting left at its default (Default, -1, Nothing) falls through to the next level.
''' </summary>
Public Class UltraGridOverride
    Inherits SubObjectBase

    ' The appearances an override can hold.
    Friend Enum OverrideAppearanceIndex
        ''' <summary>
        ''' The members take the values 0 through 12 in declaration order and are used directly as
        ''' indexes into the appearances array. Adding a member therefore needs a larger array, and
        ''' reordering the members changes which slot each existing appearance is stored in.
        ''' </summary>
        Cell
        Row
        Header
        RowAlternate
        RowSelector
        SelectedRow
        SelectedCell
        ActiveRow
        ActiveCell
        EditCell
        CellButton
        MaskLiterals
        RowPreview
    End Enum

    ''' <summary>
    ''' In Visual Basic the upper bound of 12 gives 13 slots, one for each OverrideAppearanceIndex
    ''' member. A slot stays Nothing until GetAppearance first fills it, which lets HasAppearance
    ''' tell an appearance that was never touched from one that exists.
    ''' </summary>
    Private appearances(12) As Appearance

    Private _allowAddNew As AllowAddNew = AllowAddNew.Default
    Private _allowUpdate As DefaultableBoolean = DefaultableBoolean.Default
    Private _allowColSizing As AllowColSizing = AllowColSizing.Default
    Private _allowRowFiltering As DefaultableBoolean = DefaultableBoolean.Default
    Private _allowRowSummaries As AllowRowSummaries = AllowRowSummaries.Default
    Private _borderStyleCell As UIElementBorderStyle = UIElementBorderStyle.Default
    Private _borderStyleHeader As UIElementBorderStyle = UIElementBorderStyle.Default
    Private _borderStyleRow As UIElementBorderStyle = UIElementBorderStyle.Default
    Private _cellClickAction As CellClickAction = CellClickAction.Default
    Private _cellPadding As Integer = -1
    Private _cellSpacing As Integer = -1
    Private _defaultRowHeight As Integer = -1
    Private _headerClickAction As HeaderClickAction = HeaderClickAction.Default
    Private _nullText As String = Nothing
    Private _rowSelectors As DefaultableBoolean = DefaultableBoolean.Default
    Private _rowSizing As RowSizing = RowSizing.Default
    Private _rowSizingAutoMaxLines As Integer = 0
    Private _rowSpacingAfter As Integer = -1
    Private _rowSpacingBefore As Integer = -1

    Public Sub New()
    End Sub

    ''' <summary>
    ''' Every stored property's setter goes through here. The field is assigned and NotifyPropChange
    ''' is raised only when the new value differs, so assigning the current value again raises
    ''' nothing. Object.Equals compares boxed enums and integers by value and strings by content,
    ''' and two Nothing values count as equal.
    ''' </summary>
    Private Sub SetValue(Of T)(ByRef field As T, ByVal value As T, ByVal propId As PropertyIds)
        If Not Object.Equals(field, value) Then
            field = value
            Me.NotifyPropChange(propId)
        End If
    End Sub

    Public Property AllowAddNew() As AllowAddNew
        Get
            Return Me._allowAddNew
        End Get
        Set(ByVal value As AllowAddNew)
            Me.SetValue(Me._allowAddNew, value, PropertyIds.Enabled)
        End Set
    End Property

    Public Property AllowUpdate() As DefaultableBoolean
        Get
            Return Me._allowUpdate
        End Get
        Set(ByVal value As DefaultableBoolean)
            Me.SetValue(Me._allowUpdate, value, PropertyIds.Activation)
        End Set
    End Property

    Public Property AllowColSizing() As AllowColSizing
        Get
            Return Me._allowColSizing
        End Get
        Set(ByVal value As AllowColSizing)
            Me.SetValue(Me._allowColSizing, value, PropertyIds.SizingMode)
        End Set
    End Property

    Public Property AllowRowFiltering() As DefaultableBoolean
        Get
            Return Me._allowRowFiltering
        End Get
        Set(ByVal value As DefaultableBoolean)
            Me.SetValue(Me._allowRowFiltering, value, PropertyIds.AllowRowFiltering)
        End Set
    End Property

    Public Property AllowRowSummaries() As AllowRowSummaries
        Get
            Return Me._allowRowSummaries
        End Get
        Set(ByVal value As AllowRowSummaries)
            Me.SetValue(Me._allowRowSummaries, value, PropertyIds.AllowRowSummaries)
        End Set
    End Property

    Public Property BorderStyleCell() As UIElementBorderStyle
        Get
            Return Me._borderStyleCell
        End Get
        Set(ByVal value As UIElementBorderStyle)
            ' BorderStyleHeader and BorderStyleRow send this same BorderStyle id, so a listener
            ' that only receives the id cannot tell which of the three border styles changed.
            Me.SetValue(Me._borderStyleCell, value, PropertyIds.BorderStyle)
        End Set
    End Property

    Public Property BorderStyleHeader() As UIElementBorderStyle
        Get
            Return Me._borderStyleHeader
        End Get
        Set(ByVal value As UIElementBorderStyle)
            Me.SetValue(Me._borderStyleHeader, value, PropertyIds.BorderStyle)
        End Set
    End Property

    Public Property BorderStyleRow() As UIElementBorderStyle
        Get
            Return Me._borderStyleRow
        End Get
        Set(ByVal value As UIElementBorderStyle)
            Me.SetValue(Me._borderStyleRow, value, PropertyIds.BorderStyle)
        End Set
    End Property

    Public Property CellClickAction() As CellClickAction
        Get
            Return Me._cellClickAction
        End Get
        Set(ByVal value As CellClickAction)
            Me.SetValue(Me._cellClickAction, value, PropertyIds.Activation)
        End Set
    End Property

    Public Property CellPadding() As Integer
        Get
            Return Me._cellPadding
        End Get
        Set(ByVal value As Integer)
            ' CellSpacing sends the same Padding id, so both settings arrive under one
            ' notification id.
            Me.SetValue(Me._cellPadding, value, PropertyIds.Padding)
        End Set
    End Property

    Public Property CellSpacing() As Integer
        Get
            Return Me._cellSpacing
        End Get
        Set(ByVal value As Integer)
            Me.SetValue(Me._cellSpacing, value, PropertyIds.Padding)
        End Set
    End Property

    ' The row height asked for; the band never goes below what the font needs.
    Public Property DefaultRowHeight() As Integer
        Get
            Return Me._defaultRowHeight
        End Get
        Set(ByVal value As Integer)
            ' RowSizing and RowSizingAutoMaxLines also send Height, so all three settings reach
            ' listeners under the same id.
            Me.SetValue(Me._defaultRowHeight, value, PropertyIds.Height)
        End Set
    End Property

    Public Property HeaderClickAction() As HeaderClickAction
        Get
            Return Me._headerClickAction
        End Get
        Set(ByVal value As HeaderClickAction)
            Me.SetValue(Me._headerClickAction, value, PropertyIds.SortIndicator)
        End Set
    End Property

    Public Property NullText() As String
        Get
            Return Me._nullText
        End Get
        Set(ByVal value As String)
            ' Nothing is the unset value here. Because Object.Equals compares strings by content,
            ' assigning an equal string held in a different instance raises no notification.
            Me.SetValue(Me._nullText, value, PropertyIds.NullText)
        End Set
    End Property

    Public Property RowSelectors() As DefaultableBoolean
        Get
            Return Me._rowSelectors
        End Get
        Set(ByVal value As DefaultableBoolean)
            Me.SetValue(Me._rowSelectors, value, PropertyIds.Width)
        End Set
    End Property

    Public Property RowSizing() As RowSizing
        Get
            Return Me._rowSizing
        End Get
        Set(ByVal value As RowSizing)
            Me.SetValue(Me._rowSizing, value, PropertyIds.Height)
        End Set
    End Property

    ' Line cap for auto-sized rows; 0 leaves it to the next level.
    Public Property RowSizingAutoMaxLines() As Integer
        Get
            Return Me._rowSizingAutoMaxLines
        End Get
        Set(ByVal value As Integer)
            Me.SetValue(Me._rowSizingAutoMaxLines, value, PropertyIds.Height)
        End Set
    End Property

    Public Property RowSpacingAfter() As Integer
        Get
            Return Me._rowSpacingAfter
        End Get
        Set(ByVal value As Integer)
            Me.SetValue(Me._rowSpacingAfter, value, PropertyIds.RowSpacingAfter)
        End Set
    End Property

    Public Property RowSpacingBefore() As Integer
        Get
            Return Me._rowSpacingBefore
        End Get
        Set(ByVal value As Integer)
            Me.SetValue(Me._rowSpacingBefore, value, PropertyIds.RowSpacingBefore)
        End Set
    End Property

#Region "Appearances"

    Friend Function HasAppearance(ByVal index As OverrideAppearanceIndex) As Boolean
        ' The enum value is used directly as the array index, so a value cast from an integer
        ' outside 0 to 12 throws IndexOutOfRangeException. The slot is read without being created,
        ' so asking whether an appearance exists costs no allocation or handler hookup.
        Return Me.appearances(index) IsNot Nothing
    End Function

    ' Created on first use and hooked so that its changes reach the band and layout.
    Friend Function GetAppearance(ByVal index As OverrideAppearanceIndex) As Appearance
        If Me.appearances(index) Is Nothing Then
            ' The handler is added only in this branch, which runs once per slot. Each appearance
            ' is therefore hooked exactly once, no matter how often GetAppearance is called.
            Me.appearances(index) = New Appearance()
            AddHandler Me.appearances(index).SubObjectPropChanged, Me.SubObjectPropChangeHandler
        End If
        Return Me.appearances(index)
    End Function

    ''' <summary>
    ''' Both arguments are passed ByRef, so whatever MergeData writes reaches the caller. An empty
    ''' slot leaves appData and flags exactly as they were, so this level contributes nothing for
    ''' that appearance.
    ''' </summary>
    Friend Sub MergeAppearance(ByVal index As OverrideAppearanceIndex, ByRef appData As AppearanceData, ByRef flags As AppearancePropFlags)
        If Me.appearances(index) IsNot Nothing Then
            Me.appearances(index).MergeData(appData, flags)
        End If
    End Sub

    ''' <summary>
    ''' Reading this property creates and hooks the appearance if it does not exist yet. Code that
    ''' only needs to test whether an appearance is set should use the Has properties further down,
    ''' which never create one.
    ''' </summary>
    Public ReadOnly Property CellButtonAppearance() As AppearanceBase
        Get
            Return Me.GetAppearance(OverrideAppearanceIndex.CellButton)
        End Get
    End Property

    Public ReadOnly Property MaskLiteralsAppearance() As AppearanceBase
        Get
            Return Me.GetAppearance(OverrideAppearanceIndex.MaskLiterals)
        End Get
    End Property

    Public ReadOnly Property RowSelectorAppearance() As AppearanceBase
        Get
            Return Me.GetAppearance(OverrideAppearanceIndex.RowSelector)
        End Get
    End Property

    ''' <summary>
    ''' This never creates the appearance. It returns True once the matching appearance property or
    ''' GetAppearance has been read, even if none of that appearance's values were ever changed.
    ''' </summary>
    Public ReadOnly Property HasCellButtonAppearance() As Boolean
        Get
            Return Me.HasAppearance(OverrideAppearanceIndex.CellButton)
        End Get
    End Property

    Public ReadOnly Property HasMaskLiteralsAppearance() As Boolean
        Get
            Return Me.HasAppearance(OverrideAppearanceIndex.MaskLiterals)
        End Get
    End Property

    Public ReadOnly Property HasRowAlternateAppearance() As Boolean
        Get
            Return Me.HasAppearance(OverrideAppearanceIndex.RowAlternate)
        End Get
    End Property

    Public ReadOnly Property HasSelectedRowAppearance() As Boolean
        Get
            Return Me.HasAppearance(OverrideAppearanceIndex.SelectedRow)
        End Get
    End Property

    ''' <summary>
    ''' Every change coming from a hooked sub-object is reported under the single Appearance id. The
    ''' inner change is passed along as propChange, so listeners receive both the outer id and the
    ''' original change.
    ''' </summary>
    Protected Overrides Sub OnSubObjectPropChanged(ByVal propChange As PropChangeInfo)
        Me.NotifyPropChange(PropertyIds.Appearance, propChange)
    End Sub

#End Region ' Appearances

End Class

''' <summary>
''' Card view settings of a band.
''' </summary>
Public Class UltraGridCardSettings
    Inherits SubObjectBase

    ''' <summary>
    ''' This is the class's only stored setting. Its starting value of 0 is a plain integer default,
    ''' not the -1 unset marker used by UltraGridOverride.
    ''' </summary>
    Private _width As Integer = 0

    Public Sub New()
    End Sub

    ''' <summary>
    ''' This property and the next five return fixed values and have no setters. As a result, Width
    ''' is the only card setting that can be changed or that raises a notification through this
    ''' class.
    ''' </summary>
    Public ReadOnly Property AllowSizing() As Boolean
        Get
            Return True
        End Get
    End Property

    Public ReadOnly Property AutoFit() As Boolean
        Get
            Return False
        End Get
    End Property

    Public ReadOnly Property CaptionField() As String
        Get
            Return Nothing
        End Get
    End Property

    Public ReadOnly Property MaxCardAreaRows() As Integer
        Get
            Return 0
        End Get
    End Property

    Public ReadOnly Property ShowCaption() As Boolean
        Get
            Return True
        End Get
    End Property

    Public ReadOnly Property Style() As CardStyle
        Get
            Return CardStyle.MergedLabels
        End Get
    End Property

    Public Property Width() As Integer
        Get
            Return Me._width
        End Get
        Set(ByVal value As Integer)
            ' This follows the same compare-then-notify rule as UltraGridOverride.SetValue,
            ' written inline. Assigning the width the card settings already have raises no Width
            ' notification.
            If Me._width <> value Then
                Me._width = value
                Me.NotifyPropChange(PropertyIds.Width)
            End If
        End Set
    End Property

End Class

''' <summary>
''' What an appearance is being resolved for, and which properties are still to resolve.
''' </summary>
Public Structure ResolveAppearanceContext

    ''' <summary>
    ''' This is assigned only by the constructor and exposed as read-only. A context made with the
    ''' structure's default constructor has ObjectType Nothing and no bits set in UnresolvedProps.
    ''' </summary>
    Private _objectType As Type
    ''' <summary>
    ''' This starts as requestedProps. Because the context is a structure, passing it ByVal hands
    ''' over a copy, so code that clears bits as properties resolve must receive it ByRef for the
    ''' caller to see the change.
    ''' </summary>
    Public UnresolvedProps As AppearancePropFlags
    ''' <summary>
    ''' The constructor assigns none of the Is flags, so they all start False. The ones that
    ''' describe the object being resolved must be set after construction.
    ''' </summary>
    Public IsActiveCell As Boolean
    Public IsActiveRow As Boolean
    Public IsAlternate As Boolean
    Public IsCard As Boolean
    Public IsCellOnly As Boolean
    Public IsGroupByColumn As Boolean
    Public IsGroupByColumnHeader As Boolean
    Public IsInEdit As Boolean
    Public IsRowPreview As Boolean
    Public IsRowSelector As Boolean
    Public IsSelected As Boolean

    Public Sub New(ByVal objectType As Type, ByVal requestedProps As AppearancePropFlags)
        Me._objectType = objectType
        Me.UnresolvedProps = requestedProps
    End Sub

    Public ReadOnly Property ObjectType() As Type
        Get
            Return Me._objectType
        End Get
    End Property

End Structure
