Imports Infragistics.Shared
Imports System.ComponentModel
Imports Infragistics.Win
Imports System.Security
Imports System.Security.Permissions
Imports Infragistics.Win.UltraWinMaskedEdit

#Region "UltraGridCell Class"

'''-----------------------------------------------------------------------------
''' <summary>
'''     The UltraGridCell represents an intersection of a column and
'''     row within an UltraGrid.
''' </summary>
''' <seealso cref="UltraGridRow"></seealso>
''' <seealso cref="UltraGridColumn"></seealso>
''' <seealso cref="UIElement"></seealso>
''' <seealso cref="UltraGridCell"></seealso>
''' 
Public NotInheritable Class UltraGridCell
    Inherits ActivateableGridItemBase
    Implements IKeyedSubObjectEx, IKeyedSubObject

#Region "Constructor"

    ''' <summary>
    ''' Row is read from PrimaryCollection cast to CellsCollection, so PrimaryCollection must
    ''' always be a CellsCollection.
    ''' </summary>
    Friend Sub New(ByVal cells As CellsCollection, ByVal column As UltraGridColumn)
        Me._column = column
        Me.PrimaryCollection = cells
    End Sub 'New

#End Region

#Region "Overridden Methods"

    ''' <summary>
    ''' The cell owns the appearance it is holding at dispose time, so that one is unhooked and
    ''' disposed.
    ''' </summary>
    Protected Overrides Sub OnDispose()
        If Nothing IsNot Me._appearance Then
            RemoveHandler Me._appearance.SubObjectPropChanged, MyBase.SubObjectPropChangeHandler
            Me._appearance.Dispose()
            Me._appearance = Nothing
        End If

        ' Set the unbound data to null again so we don't refer to anything other
        ' than primitive types in the grid.
        '
        Me._unBoundData = Nothing

        MyBase.OnDispose()
    End Sub ' OnDispose

#End Region ' Overridden Methods

#Region "KeyedSubObject Implementation"

    Friend Property PrimaryCollection() As KeyedSubObjectsCollectionBase
        Get
            Return Me._primaryCollection
        End Get
        Set(ByVal Value As KeyedSubObjectsCollectionBase)
            Me._primaryCollection = Value
        End Set
    End Property ' PrimaryCollection


    Private _primaryCollection As KeyedSubObjectsCollectionBase = Nothing

    ''' <summary>
    ''' The band to which this object belongs
    ''' </summary>
    Public Overrides ReadOnly Property Band() As UltraGridBand
        Get
            Return Me.Row.Band
        End Get
    End Property

    ''' <summary>
    ''' The selection pivot for cells is kept per row scroll region, which is where
    ''' CalcSelectionRange reads it.
    ''' </summary>
    Friend Overrides ReadOnly Property PivotOnRowScrollRegion() As Boolean
        Get
            Return True
        End Get
    End Property

    Friend Overrides ReadOnly Property PivotOnColScrollRegion() As Boolean
        Get
            Return False
        End Get
    End Property

    ''' <summary>
    ''' Called when an item is removed from a collection.
    ''' </summary>
    ''' <param name="primaryCollection">Primary collection that the object was removed from.</param>
    Private Sub IKeyedSubObject_OnRemovedFromCollection(ByVal primaryCollection As KeyedSubObjectsCollectionBase) Implements IKeyedSubObject.OnRemovedFromCollection

    End Sub ' OnRemovedFromCollection

    ''' <summary>
    ''' Called when an item is added to a collection.
    ''' </summary>
    ''' <param name="primaryCollection">Primary collection that the object is being added to.</param>
    Private Sub IKeyedSubObject_OnAddedToCollection(ByVal primaryCollection As KeyedSubObjectsCollectionBase) Implements IKeyedSubObject.OnAddedToCollection

    End Sub ' OnAddedToCollection


    ''' <summary>
    ''' The column key.
    ''' </summary>
    Private Property IKeyedSubObject_Key() As String Implements IKeyedSubObject.Key
        Get
            ' The cell's key is its column's key, so keyed lookups within the row find a cell
            ' by column key. Changing it through this interface throws.
            Return Me._column.Key
        End Get
        Set(ByVal Value As String)
            Throw New NotSupportedException(SR.GetString("LE_NotSupportedException_31"))
        End Set
    End Property


    ''' <summary>
    ''' Returns lowercase and interned key of the object. Used for sorting keyed objects by key.
    ''' </summary>
    Private ReadOnly Property IKeyedSubObjectEx_KeyLowercaseInterned() As String Implements IKeyedSubObjectEx.KeyLowercaseInterned
        Get
            Return CType(_column, IKeyedSubObjectEx).KeyLowercaseInterned
        End Get
    End Property

#End Region

#Region "Appearance property"

    Private _appearance As Appearance = Nothing

    <Browsable(False), _
    DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    Public Property Appearance() As Appearance
        Set(ByVal Value As Appearance)
            If Me._appearance IsNot Value Then
                ' The handler is removed from the outgoing appearance so its later changes no
                ' longer repaint this cell. The replaced object is not disposed here.
                If Nothing IsNot Me._appearance Then
                    RemoveHandler Me._appearance.SubObjectPropChanged, MyBase.SubObjectPropChangeHandler
                End If

                Me._appearance = Value

                If Nothing IsNot Me._appearance Then
                    AddHandler Me._appearance.SubObjectPropChanged, MyBase.SubObjectPropChangeHandler
                End If
                Me.NotifyPropChange(PropertyIds.Appearance, Nothing)
            End If
        End Set

        Get
            ' Reading Appearance allocates and hooks a new object. Use HasAppearance to test
            ' for one without creating it.
            If Nothing Is Me._appearance Then
                Me._appearance = New Appearance()
                AddHandler Me._appearance.SubObjectPropChanged, MyBase.SubObjectPropChangeHandler
            End If

            Return Me._appearance
        End Get
    End Property

    Public ReadOnly Property HasAppearance() As Boolean
        Get
            Return Not (Nothing Is Me._appearance)
        End Get
    End Property


#End Region

#Region "MinimalDataChanged Property (Infragistics internal use only)"

    Private _dataChanged As Boolean = False

    <Browsable(False), _
    DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    Public ReadOnly Property DataChanged() As Boolean
        Get
            ' Includes an uncommitted edit, so it turns True as soon as the editor reports a
            ' change, before any commit.
            Return Me._dataChanged OrElse Me._editValueChanged
        End Get
    End Property

#End Region

#Region "Infragistics internal use only data members"

    Friend valueListDataValue As Object = Nothing

    Private isExitingEditMode As Boolean = False

    Private embaddableEditorContext As Object = Nothing

#End Region

#Region "Infragistics internal use only properties"

    '
    ' UltraGridCell.DroppedDown
    ' reading this property returns true if cell is
    ' in edit mode, has a combo editor and the combo
    ' is Dropped Down
    ' setting this property has the same effect as
    ' selecting the cell AND THEN either pressing ALT-UP(true) or ALT-DOWN(false) 
    ' on the keyboard
    '
    <Browsable(False), _
     DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    Public Property DroppedDown() As Boolean
        Get
            If Me.IsInEditMode Then
                Dim editor As EmbeddableEditorBase = Me.Column.Editor

                If Not editor Is Nothing AndAlso editor.SupportsDropDown AndAlso editor.IsInEditMode AndAlso editor.IsDroppedDown Then
                    Return True
                End If
            End If

            ' if we get here return false
            Return False
        End Get
        Set(ByVal Value As Boolean)
            If Value <> Me.DroppedDown Then

                ' Activate the cell and enter edit mode first
                '
                If Me IsNot Me.Layout.ActiveCell OrElse Not IsInEditMode Then
                    Me.SetFocusAndActivate(False, True)
                    If Me IsNot Me.Layout.ActiveCell OrElse Not IsInEditMode Then Return
                End If

                If Value Then
                    Me.ShowDropDown()
                Else
                    Me.HideDropDown()
                End If
            End If

        End Set
    End Property


    ''' <summary>
    ''' Editing requires a resolved activation of exactly AllowEdit and a column that is not
    ''' read-only.
    ''' </summary>
    Friend ReadOnly Property CanBeModified() As Boolean
        Get
            If Me.ActivationResolved <> Infragistics.Win.UltraWinGrid.Activation.AllowEdit Then
                Return False
            End If

            Return Not Me.Column.IsReadOnly
        End Get
    End Property
    '
    ' ResolveAppearance - resolve the cell's appearance and store the
    ' results in appData passed in by reference.
    '
    Public Sub ResolveAppearance( _
        ByRef appData As AppearanceData _
        )

        Me.ResolveAppearance(appData, AppearancePropFlags.AllRenderingRelated)
    End Sub

    Public Sub ResolveAppearance( _
        ByRef appData As AppearanceData, _
        ByVal requestedProps As AppearancePropFlags _
        )

        ' The row resolves the cell's appearance first. The layout then fills still-unset
        ' colors with the given system colors.
        Me.Row.ResolveCellAppearance(Me._column, appData, requestedProps)

        Dim context As New ResolveAppearanceContext(GetType(UltraGridCell), requestedProps)
        Me.Layout.ResolveColors(appData, context, SystemColors.Control, SystemColors.WindowFrame, SystemColors.WindowText, False)
    End Sub

    '
    ' ShowDropDownHelper
    '
    Friend Sub ShowDropDownHelper(ByVal hide As Boolean)

        ' since the drop down and cell activation events are hooked up to 
        ' SPLIT setting - we should check for a null grid
        Dim grid As UltraGrid = TryCast(Me.Column.Layout.Grid, UltraGrid)
        If grid Is Nothing Then
            Return
        End If

        '  check ActivationAllowEdit here
        '
        If Not Me.CanBeModified Then
            Return
        End If

        ' only the cell in edit mode can show its drop down
        Dim cellInEdit As UltraGridCell = Me.Layout.CellInEditMode
        If cellInEdit Is Nothing Then
            Return
        End If

        If Me IsNot cellInEdit Then
            Return
        End If

        Dim column As UltraGridColumn = Me.Column
        Dim cellElem As CellUIElement = DirectCast(Me.GetUIElement(), CellUIElement)
        If cellElem Is Nothing Then
            Return
        End If

        Dim embeddableElem As EmbeddableUIElementBase = _
        cellElem.FindEmbeddableUIElement()

        ' The editor comes from the column, not the cell, so its edit state alone does not tie
        ' it to this cell. The element checks that follow do.
        Dim editor As EmbeddableEditorBase = column.Editor

        If editor Is Nothing Then
            Return
        End If

        If Not editor.IsInEditMode Then
            Return
        End If

        If editor IsNot embeddableElem.Editor Then
            Return
        End If

        If editor.ElementBeingEdited IsNot embeddableElem Then
            Return
        End If

        If editor.SupportsDropDown Then

            If Not hide Then
                editor.DropDown()
            Else
                editor.CloseUp()
            End If

        End If
    End Sub
    '
    ' ShowDropDown
    '
    Friend Sub ShowDropDown()

        ' since the drop down and cell activation events are hooked up to 
        ' SPLIT setting - we should check for a null grid
        If TypeOf Me.Column.Layout.Grid Is UltraGrid Then
            ' check enabled etc ..
            If Me.CanBeModified Then
                Me.ShowDropDownHelper(False)
            End If
        End If
    End Sub

    '
    ' HideDropDown
    '
    Friend Sub HideDropDown()

        ' since the drop down and cell activation events are hooked up to 
        ' SPLIT setting - we should check for a null grid
        If TypeOf Me.Column.Layout.Grid Is UltraGrid Then
            ' check enabled etc ..
            If Me.CanBeModified Then
                Me.ShowDropDownHelper(True)
            End If
        End If
    End Sub

    '
    ' UltraGridCell.Activation
    '
    ' assigning cells Activation
    ' note: assigning 'Disabled' does not disable the cell
    ' All methods to access cells should check for this value 
    ' If the user can 'tab to' a cell and modify its value 
    '
    <Browsable(False), _
     DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    Public Property Activation() As Activation
        Get
            Return Me._activation
        End Get
        Set(ByVal Value As Activation)

            If Not System.Enum.IsDefined(GetType(Activation), Value) Then
                Throw New System.ArgumentException(SR.GetString("LE_ArgumentException_32"))
            End If

            If Me._activation <> Value Then
                Me._activation = Value

                ' update page with the value
                If Nothing IsNot Me.Row Then
                    Me.Row.InvalidateItemAllRegions(True)
                End If

                Me.NotifyPropChange(PropertyIds.Activation, Nothing)
            End If
        End Set
    End Property

    Public Property IgnoreRowColActivation() As Boolean
        Get
            Return Me._ignoreRowColActivation
        End Get
        Set(ByVal value As Boolean)
            If value <> Me._ignoreRowColActivation Then
                Me._ignoreRowColActivation = value

                Me.Layout.DirtyGridElement(False, True)
            End If
        End Set
    End Property


    Private _activation As Activation = Infragistics.Win.UltraWinGrid.Activation.AllowEdit

    Private _ignoreRowColActivation As Boolean = False


    ' Resolved cell height.
    '
    Public ReadOnly Property Height() As Int32
        Get
            Return Me.Row.Height
        End Get
    End Property

    <Browsable(False), _
     DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    Public Overrides Property Selected() As Boolean
        Get
            Return Me.selectedValue
        End Get
        Set(ByVal Value As Boolean)
            If Me.selectedValue <> Value Then
                Dim grid As UltraGrid = TryCast(Me.Layout.Grid, UltraGrid)
                If grid IsNot Nothing Then
                    Dim singleSelect As Boolean = True

                    Dim selectionStrategy As SelectionStrategyBase = CType(Me.Band, ISelectionStrategyProvider).SelectionStrategyCell

                    If Not selectionStrategy Is Nothing Then
                        singleSelect = selectionStrategy.IsSingleSelect
                    End If

                    ' A True return from clearing the selected rows stops here without
                    ' selecting the cell.
                    If grid.ClearSelectedRows() Then
                        Return
                    End If

                    ' Selection goes through the grid so the band's cell selection strategy
                    ' decides whether other cells are deselected.
                    grid.InternalSelectItem(Me, singleSelect, Value)
                End If
            End If
        End Set
    End Property


    ' UltraGridCell.TabStop
    '
    Public Property TabStop() As DefaultableBoolean
        Get
            Return Me._tabStop
        End Get
        Set(ByVal Value As DefaultableBoolean)

            If Not System.Enum.IsDefined(GetType(DefaultableBoolean), Value) Then
                Throw New System.ArgumentException(SR.GetString("LE_ArgumentException_33"))
            End If

            If Me._tabStop <> Value Then
                Me._tabStop = Value

                Me.NotifyPropChange(PropertyIds.TabStop, Nothing)
            End If
        End Set
    End Property

    Private _tabStop As DefaultableBoolean = DefaultableBoolean.Default

    ' It is possible to turn off the TabStop independently of lower levels, 
    ' so we need to look at this value first. 
    '
    <Browsable(False), _
     DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    Public Overrides ReadOnly Property IsTabStop() As Boolean
        Get
            ' An explicit cell setting wins. Only Default falls back to the column's TabStop.
            Select Case Me._tabStop

                Case DefaultableBoolean.True
                    Return True

                Case DefaultableBoolean.False
                    Return False

                Case Else  ' i.e DefaultableBoolean.Default

                    Return Me.Column.TabStop

            End Select
        End Get
    End Property


    ' ... the cell's text
    '
    <Browsable(False), _
     DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    Public ReadOnly Property Text() As String
        Get
            ' While the editor is editing this returns the live edit text, which may not yet
            ' be committed. Otherwise it returns the column's formatted text for the row.
            If Me.IsInEditMode AndAlso Nothing IsNot Me.Column.Editor AndAlso Me.Column.Editor.IsInEditMode Then
                Return Me.Column.Editor.CurrentEditText
            Else
                Return _column.GetCellText(Me.Row)
            End If
        End Get
    End Property

    Friend ReadOnly Property DisplayText() As String
        Get
            Return _displayText
        End Get
    End Property 'DisplayText
    Private _displayText As String = Nothing

    Friend Sub ResetOriginalValue()
        Me._originalValue = Nothing
    End Sub ' ResetOriginalValue

    ' Returns the original value from the original data or the original value 
    ' last set directly on the cell.
    '
    Private _originalValue As Object = Nothing
    <Browsable(False), _
     DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    Public ReadOnly Property OriginalValue() As Object
        Get
            ' For bound cells the first read is cached. A cached Nothing counts as "not
            ' cached", so a null original is re-read from the row on every call.
            If Not _column.IsBound Then

                If Not Me._unBoundData Is Nothing Then
                    Return Me._unBoundData.Original
                End If

                Return Nothing
            Else
                If Me._originalValue Is Nothing Then
                    Me._originalValue = Me.Row.GetCellValue(_column)
                End If

                Return Me._originalValue
            End If
        End Get
    End Property

    '
    ' UltraGridCell.Value
    '
    ' setting a value has the same effect as if the editor in the cell 
    ' set its value programmatically
    ' this is how the application can cause data to be saved on a row/cell
    ' that is not visible
    '
    <Browsable(False), _
     DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    Public Property Value() As Object

        '
        ' get
        '
        Get
            ' if this object is in design mode return the design time value
            '
            If Me.Band.Layout.Grid.DesignMode Then
                Return Me.Row.GetSampleDataForType(Me.Column.DataType)
            End If

            If Not Me._column.IsBound Then

                Dim unBoundData As UnBoundData = Me.UnboundData

                If Not unBoundData Is Nothing Then
                    Dim currentValue As Object = unBoundData.Current

                    ' Otherwise bool values show up blank for unbound columns.
                    '
                    If currentValue Is Nothing OrElse _
                        TypeOf currentValue Is DBNull Then

                        ' If the column's data type is bool and it's style is checkbox then
                        ' show unchecked checkbox.
                        '
                        If Not Me.Column Is Nothing AndAlso _
                            GetType(Boolean) Is Me.Column.DataType AndAlso _
                            Infragistics.Win.UltraWinGrid.ColumnStyle.CheckBox = Me.Column.StyleResolved Then

                            currentValue = False

                        End If
                    End If

                    Return currentValue
                Else
                    Return Nothing
                End If

            Else
                Return Me.Row.GetCellValue(_column)
            End If
        End Get

        '
        ' set 
        '
        Set(ByVal Value As Object)

            ' get a ref to grid
            '
            Dim grid As UltraGrid = TryCast(Me.Layout.Grid, UltraGrid)
            If grid Is Nothing AndAlso Me.Column.IsBound Then
                Throw New NotSupportedException(SR.GetString("LE_NotSupportedException_34"))
            End If

            If Me.Column Is Nothing OrElse Me.Layout Is Nothing OrElse _
                Me.Layout.Grid Is Nothing Then Return

            If Me.Column.IsChaptered Then
                Return
            End If

            ' Setting a cell value while BeforeCellUpdate is being fired is not allowed.
            '
            If Not grid Is Nothing AndAlso _
                grid.EventManager.InProgress(GridEventIds.BeforeCellUpdate) Then

                Throw New InvalidOperationException(SR.GetString("LE_InvalidOperationException_35"))

            End If

            ' Check to see if the new value is the same as the old one.
            '
            Dim oldValue As Object = Me.Row.GetCellValue(Me._column)

            ' The no-change shortcut only applies outside edit mode. In edit mode the set
            ' always proceeds so the editor is resynced below, even for an equal value.
            If Not Me.IsInEditMode Then
                If oldValue Is Nothing AndAlso Value Is Nothing Then
                    Return
                End If

                If Not oldValue Is Nothing AndAlso _
                    Not Value Is Nothing AndAlso _
                    oldValue.Equals(Value) Then

                    Return
                End If
            End If

            ' Fire BeforeCellUpdate event but only if the grid exists.
            '
            If Not grid Is Nothing Then
                Dim eventArgs As BeforeCellUpdateEventArgs = New BeforeCellUpdateEventArgs(Me, Value)
                grid.FireEvent(GridEventIds.BeforeCellUpdate, eventArgs)

                If eventArgs.Cancel Then
                    Return
                End If
            End If

            If Me._column.IsBound Then

                ' Save the original value, so applications can retrieve it before the cell
                ' really gets set.
                ' 
                Me._originalValue = oldValue

                ' Now set the cell's value through the row class'
                ' SetCellValue method.
                '
                Me.Row.SetCellValue(_column, Value)

                ' make sure the unbound data is allocated
                Dim ensureUnboundData As UnBoundData = Me.UnboundData

                ' Values set while InitializeRow is running do not mark the cell or row as
                ' changed. Without an event manager they always do.
                If Not grid Is Nothing AndAlso Not grid.EventManager Is Nothing Then
                    If Not grid.EventManager.InProgress(GridEventIds.InitializeRow) Then
                        Me.SetDataChanged(True)
                    End If
                Else
                    Me.SetDataChanged(True)
                End If

            Else
                Dim unBoundData As UnBoundData = Me.UnboundData

                If Not unBoundData Is Nothing Then

                    ' set the current value
                    '
                    If Value Is Nothing OrElse TypeOf Value Is DBNull Then
                        unBoundData.Current = Value
                    Else
                        ' Convert.ChangeType coerces to the column's type and throws if the
                        ' value cannot be converted. For example, "12" becomes 12 for an Int32
                        ' column.
                        unBoundData.Current = Convert.ChangeType(Value, Me._column.DataType)
                    End If

                    If Not grid Is Nothing AndAlso Not grid.EventManager Is Nothing Then
                        If Not grid.EventManager.InProgress(GridEventIds.InitializeRow) Then
                            Me.SetDataChanged(True)
                        End If
                    Else
                        Me.SetDataChanged(True)
                    End If
                End If
            End If

            Me.NotifyPropChange(PropertyIds.Value, Nothing)

            ' If this is a card cell, and we're using Variable Height cards, 
            ' force recalc the height of the card.
            If Me.Band IsNot Nothing AndAlso Me.Band.CardView AndAlso Me.Band.HasCardSettings AndAlso _
            CardStyle.VariableHeight = Me.Band.CardSettings.Style Then
                If Me.Band.Layout IsNot Nothing Then
                    Me.Band.Layout.UIElement.GetDescendant(GetType(DataAreaUIElement)).DirtyChildElements()
                End If
            End If

            ' follow up with repaint ..
            Me.InvalidateItemAllRegions(True)

            If grid IsNot Nothing Then
                ' If the cell we are setting is active and in edit mode
                ' than we should set the editors value so it could reflect the change
                If Me Is Me.Column.Layout.ActiveCell AndAlso Me.IsInEditMode Then

                    Dim editor As EmbeddableEditorBase = Me.Column?.Editor
                    If editor.IsInEditMode Then
                        ' CellChange is suppressed while the editor is resynced.
                        ' CellChangeHelper still sets _editValueChanged if the editor raises
                        ' ValueChanged.
                        Dim oldDontFireCellChangeEvent As Boolean = Me.Layout.DontFireCellChangeEvent
                        Me.Layout.DontFireCellChangeEvent = True
                        Try
                            editor.Value = Me.Value
                        Finally
                            Me.Layout.DontFireCellChangeEvent = oldDontFireCellChangeEvent
                        End Try
                    End If
                End If

                Dim eventArgs As CellEventArgs = New CellEventArgs(Me)
                grid.FireEvent(GridEventIds.AfterCellUpdate, eventArgs)
            End If
        End Set
    End Property

    '
    ' UltraGridCell.Width
    '
    ' returns the width in pixels of the cell
    '
    <Browsable(False), _
     DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    Public ReadOnly Property Width() As Int32
        Get
            Return _column.Width
        End Get
    End Property

    ' UltraGridCell.SelStart
    '
    <Browsable(False), _
     DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    Public Property SelStart() As Int32
        Get

            ' Selection properties are only available in edit mode with an editor that
            ' supports selectable text. Otherwise they throw.
            If Not Me.IsInEditMode Then
                Throw New NotSupportedException(SR.GetString("LER_NotSupportedException_343"))
            End If

            Dim editor As EmbeddableEditorBase = Me.Layout.EditorInEditMode

            If Not editor.SupportsSelectableText Then
                Throw New NotSupportedException(SR.GetString("LER_NotSupportedException_344"))
            End If

            Return editor.SelectionStart
        End Get
        Set(ByVal Value As Int32)

            If Not Me.IsInEditMode Then
                Throw New NotSupportedException(SR.GetString("LER_NotSupportedException_343"))
            End If

            Dim editor As EmbeddableEditorBase = Me.Layout.EditorInEditMode

            If Not editor.SupportsSelectableText Then
                Throw New NotSupportedException(SR.GetString("LER_NotSupportedException_344"))
            End If

            editor.SelectionStart = Value
        End Set
    End Property

    ' UltraGridCell.Activated
    '
    Public Overrides Property Activated() As Boolean
        Get
            Return Object.ReferenceEquals(Me, Me.Column.Band.Layout.ActiveCell())
        End Get
        Set(ByVal Value As Boolean)

            Dim grid As UltraGrid = TryCast(Me._column.Band.Layout.Grid, UltraGrid)

            If grid Is Nothing Then
                Throw New NotSupportedException(SR.GetString("LE_NotSupportedException_37"))
            End If

            'if disabled throw an exception
            If Me.IsDisabled Then
                If Value Then
                    Throw New NotSupportedException(SR.GetString("LE_NotSupportedException_38"))
                End If
            End If

            If Value Then
                grid.ActiveCell = Me
            Else
                ' Deactivating only clears the grid's active cell when this cell is the one
                ' active.
                If Me.Activated Then
                    grid.ActiveCell = Nothing
                End If
            End If
        End Set
    End Property

    ' UltraGridCell.SelLength
    '
    <Browsable(False), _
     DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    Public Property SelLength() As Int32
        Get

            If Not Me.IsInEditMode Then
                Throw New NotSupportedException(SR.GetString("LER_NotSupportedException_343"))
            End If

            Dim editor As EmbeddableEditorBase = Me.Layout.EditorInEditMode

            If Not editor.SupportsSelectableText Then
                Throw New NotSupportedException(SR.GetString("LER_NotSupportedException_344"))
            End If

            Return editor.SelectionLength
        End Get
        Set(ByVal Value As Int32)

            If Not Me.IsInEditMode Then
                Throw New NotSupportedException(SR.GetString("LER_NotSupportedException_343"))
            End If

            Dim editor As EmbeddableEditorBase = Me.Layout.EditorInEditMode

            If Not editor.SupportsSelectableText Then
                Throw New NotSupportedException(SR.GetString("LER_NotSupportedException_344"))
            End If

            editor.SelectionLength = Value
        End Set
    End Property

    ' UltraGridCell.SelText
    '
    <Browsable(False), _
     DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    Public Property SelText() As String
        Get

            If Not Me.IsInEditMode Then
                Throw New NotSupportedException(SR.GetString("LER_NotSupportedException_343"))
            End If

            Dim editor As EmbeddableEditorBase = Me.Layout.EditorInEditMode

            If Not editor.SupportsSelectableText Then
                Throw New NotSupportedException(SR.GetString("LER_NotSupportedException_344"))
            End If

            Return editor.SelectedText
        End Get
        Set(ByVal Value As String)

            If Not Me.IsInEditMode Then
                Throw New NotSupportedException(SR.GetString("LER_NotSupportedException_343"))
            End If

            Dim editor As EmbeddableEditorBase = Me.Layout.EditorInEditMode

            If Not editor.SupportsSelectableText Then
                Throw New NotSupportedException(SR.GetString("LER_NotSupportedException_344"))
            End If

            editor.SelectedText = Value
        End Set
    End Property

    Friend Overrides ReadOnly Property SelectChangeType() As SelectChange
        Get
            Return SelectChange.Cell
        End Get
    End Property

#End Region ' Infragistics internal use only properties

#Region "UIElement based methods"

    '
    ' UltraGridCell.Refresh()
    '
    ' causes the cell to be repainted
    '
    Public Sub Refresh()
        Me.InvalidateItemAllRegions()
    End Sub

#End Region

#Region "Infragistics internal use only methods"

    '
    ' UltraGridCell GetText
    ' pass in a MaskMode and get the text back that matches
    ' that maskmode
    Public Function GetText(ByVal maskMode As MaskMode) As String
        Return Me.Column.FormatWithMaskMode(Me.Text, maskMode)
    End Function 'GetText


    ' ---------------------------------------------------------------------------------
    '
    ' cancel update 
    '
    Public Sub CancelUpdate()

        ' get a ref to the grid
        Dim grid As UltraGrid = TryCast(Me.Layout.Grid, UltraGrid)

        If grid Is Nothing Then
            Throw New NotSupportedException(SR.GetString("LE_NotSupportedException_39"))
        End If

        Dim eventArgs As CancelableCellEventArgs = New CancelableCellEventArgs(Me)
        ' BeforeCellCancelUpdate can veto the cancel. The editor is then left as it is and no
        ' After event fires.
        grid.FireEvent(GridEventIds.BeforeCellCancelUpdate, eventArgs)

        If eventArgs.Cancel Then
            Return
        End If

        ' Passing True marks the exit as a cancel, so the editor is asked to leave without
        ' applying its value.
        Me.ExitEditMode(True)

        ' Trap errors when attempting to set focus.
        '
        Dim permissionSet As UIPermission
        If ColumnStyle.DropDownList = Me.Column.StyleResolved Then

            Try
                permissionSet = Nothing

                If DisposableObject.HasSamePublicKey(Me.Layout.Grid.GetType()) Then
                    permissionSet = New UIPermission(UIPermissionWindow.AllWindows)
                    permissionSet.Assert()
                End If

                CType(Me.Layout.Grid, Control).Focus()
            Catch
            End Try
        End If

        Dim eventArgsCancelUpdate As CellEventArgs = New CellEventArgs(Me)
        grid.FireEvent(GridEventIds.AfterCellCancelUpdate, eventArgsCancelUpdate)

    End Sub 'CancelUpdate


    Protected Overrides Sub OnSubObjectPropChanged(ByVal propChange As Infragistics.Shared.PropChangeInfo)

        ' if the row is in InitializeRow event then don't redraw
        '
        If Me.Row.InInitializeRowEvent Then
            Return
        End If

        ' determine if the appearance sent the property change and invalidate
        '
        If propChange.Source Is Me._appearance Then
            Me.InvalidateItemAllRegions(True)

            Me.NotifyPropChange(PropertyIds.Appearance, propChange)

            Return
        End If

    End Sub


    ' ---------------------------------------------------------------------------------
    '
    ' toggle the drop down state of cell
    ' this is called by the grid, when user presses ALT+UP or ALT+DOWN
    '
    Friend Sub ToggleDropDown()

        If Me.CanBeModified Then
            If Me.DroppedDown Then
                Me.HideDropDown()
            Else
                Me.ShowDropDown()
            End If
        End If
    End Sub 'ToggleDropDown

    '
    ' called when user clicks on the button - 
    ' 
    Friend Sub Click()
        Dim grid As UltraGrid = TryCast(Me.Layout.Grid, UltraGrid)

        If grid Is Nothing Then
            Throw New NotSupportedException(SR.GetString("LE_NotSupportedException_40"))
        End If

        ' Exceptions from the grid's click handling are swallowed, so the ClickCellButton
        ' event below still fires.
        Try
            grid.ClickCell(Me)
        Catch ex As Exception
        End Try

    End Sub


    ' ---------------------------------------------------------------------------------
    '
    ' OnButtonClick
    '
    Friend Sub OnButtonClick()
        ' Raise the click event on the cell if the column style is
        ' set to Button or EditButton
        Dim grid As UltraGrid = TryCast(Me.Layout.Grid, UltraGrid)

        If grid Is Nothing Then
            Return
        End If

        ' Click only runs for Button and EditButton styles, but ClickCellButton is fired for
        ' every style.
        If ColumnStyle.Button = Me.Column.StyleResolved OrElse _
            ColumnStyle.EditButton = Me.Column.StyleResolved Then

            Me.Click()

            If Me IsNot Me.Column.Layout.ActiveCell Then
                ' Update the grid before dirtying the cell ui element.
                CType(Me.Column.Layout.Grid, Control).Update()

                ' Dirty the cell's UIElements instead of invalidating it because
                ' we may be in the BeforeCellActivate or mousedown events.
                '
                Dim cellElem As UIElement = Me.GetUIElement()
                cellElem.DirtyChildElements()

            End If
        End If

        Dim eventArgs As CellEventArgs = New CellEventArgs(Me)
        grid.FireEvent(GridEventIds.ClickCellButton, eventArgs)

    End Sub

    ''' <summary>
    ''' The cycle is Unchecked → Checked → Indeterminate (tri-state style only) → Unchecked. Any
    ''' other input gives Unchecked.
    ''' </summary>
    Private Function ToggleCheckBoxState(ByVal state As System.Windows.Forms.CheckState) As System.Windows.Forms.CheckState

        Select Case state

            Case System.Windows.Forms.CheckState.Unchecked
                Return System.Windows.Forms.CheckState.Checked

            Case System.Windows.Forms.CheckState.Checked

                If Infragistics.Win.UltraWinGrid.ColumnStyle.TriStateCheckBox = Me.Column.StyleResolved Then
                    Return System.Windows.Forms.CheckState.Indeterminate
                Else
                    Return System.Windows.Forms.CheckState.Unchecked
                End If

            Case System.Windows.Forms.CheckState.Indeterminate
                Return System.Windows.Forms.CheckState.Unchecked
        End Select

        Return System.Windows.Forms.CheckState.Unchecked
    End Function

    '
    ' this method causes the check box to be 'toggled' - the state of the 
    ' checkbox is advanced to the next state - either Checked, Unchecked
    ' or Indeterminate
    '
    Friend Sub ToggleCheckBox()

        ' get a ref to the grid
        Dim grid As UltraGrid = TryCast(Me.Layout.Grid, UltraGrid)
        If grid Is Nothing Then
            Return
        End If

        Dim cellElem As CellUIElement = DirectCast(Me.GetUIElement(Me.Layout.Grid.ActiveRowScrollRegion, Me.Layout.Grid.ActiveColScrollRegion, False), CellUIElement)

        If cellElem Is Nothing Then
            Return
        End If

        Dim column As UltraGridColumn = Me.Column
        If column Is Nothing Then
            Return
        End If

        Dim editor As EmbeddableEditorBase = column.Editor
        If editor Is Nothing Then
            Return
        End If

        ' Only proceed if the cell's editor is a check editor
        '
        If Not TypeOf editor Is CheckEditor Then
            Return
        End If

        ' The cell is activated and put in edit mode first, so the toggle goes through the
        ' editor and its ValueChanged reaches CellChangeHelper. If activation or edit mode was
        ' refused, nothing changes.
        If Me IsNot Me.Layout.ActiveCell OrElse Not IsInEditMode Then
            Me.SetFocusAndActivate(False, True)
            If Me IsNot Me.Layout.ActiveCell OrElse Not IsInEditMode Then Return
        End If

        Dim chkEditor As CheckEditor = DirectCast(editor, CheckEditor)

        ' advance check state
        '
        chkEditor.CheckState = Me.ToggleCheckBoxState(chkEditor.CheckState)
    End Sub 'ToggleCheckBox

    Private _isInEditMode As Boolean

    ''' <summary>
    ''' The setter only flips the flag. It neither enters nor leaves the editor, so use
    ''' EnterEditMode or ExitEditMode to change the real edit state.
    ''' </summary>
    Public Property IsInEditMode() As Boolean
        Get
            Return _isInEditMode
        End Get
        Set(ByVal Value As Boolean)

            If Me._isInEditMode <> Value Then
                Me._isInEditMode = Value
            End If

        End Set
    End Property


    Public ReadOnly Property IsActiveCell() As Boolean
        Get
            Return Object.ReferenceEquals(Me.Row.Band.Layout.ActiveCell(), Me)
        End Get
    End Property



    Friend ReadOnly Property Hidden() As Boolean
        Get
            Return Me.Column.Hidden OrElse Me.Row.Hidden
        End Get
    End Property

    Friend ReadOnly Property Layout() As UltraGridLayout
        Get
            Return Me.Row.Band.Layout
        End Get
    End Property


    ' GetUIElement
    '
    Public Overrides Overloads Function GetUIElement(ByVal rsr As RowScrollRegion, ByVal csr As ColScrollRegion, ByVal verifyElements As Boolean) As UIElement

        ' The top-level grid element is replaced by its data area element before searching for
        ' the cell element within the given scroll regions.
        Dim layoutElem As UIElement = Me.Row.Band.Layout.GetUIElement(verifyElements)

        If TypeOf layoutElem Is UltraGridUIElement Then
            layoutElem = DirectCast(layoutElem, UltraGridUIElement).DataAreaElement
        End If

        If layoutElem Is Nothing Then
            Return Nothing
        End If

        ' get the cell elem using the passed in scroll regions
        '

        Return layoutElem.GetDescendant(GetType(CellUIElement), _
            Me.Row, Me._column, rsr, csr)
    End Function

    Friend Sub RepositionTextBoxCtl()

        ' Dirtying the cell's children makes the embedded editor element be laid out again at
        ' the cell's current position.
        If Not Me.IsInEditMode Then
            Return
        End If

        Dim cellEl As CellUIElement = CType(Me.GetUIElement(), CellUIElement)
        If cellEl IsNot Nothing Then
            cellEl.DirtyChildElements()
        End If

    End Sub ' RepositionTextBoxCtl

    '
    ' exit edit mode for this embeddableEditor
    '
    ' Returns true if exit edit mode failed.
    '
    Friend Function ExitEditMode() As Boolean
        Return Me.ExitEditMode(False, False)
    End Function 'ExitEditMode

    ' ---------------------------------------------------------------------------------
    '
    ' exit edit mode for this embeddableEditor
    '
    Friend Function ExitEditMode(ByVal cancellingEditOperation As Boolean) As Boolean
        Return Me.ExitEditMode(cancellingEditOperation, False)
    End Function 'ExitEditMode

    ' Keep track of last hooked editor.
    Private lastHookedEditor As EmbeddableEditorBase = Nothing

    '
    ' Hook the cell change handler into the editor's ValueChanged event
    ' so that we can provide a CellChange event to the user.
    ' 
    Friend Sub HookValueChangedIntoEditor(ByVal editor As EmbeddableEditorBase)
        ' Unhooking first ensures at most one editor is hooked at a time. The cached handler
        ' gives hook and unhook the same delegate.
        Me.UnhookValueChangedFromEditor()
        Me.lastHookedEditor = editor
        AddHandler Me.lastHookedEditor.ValueChanged, Me.CellChangeEventHandler

    End Sub

    '
    ' UnhookValueChangedFromEditor
    '
    ' Unhook from value changed event 
    '
    Friend Sub UnhookValueChangedFromEditor()
        If (Not Me.lastHookedEditor Is Nothing) Then
            RemoveHandler Me.lastHookedEditor.ValueChanged, Me.CellChangeEventHandler
            Me.lastHookedEditor = Nothing
        End If
    End Sub

    '
    ' InCommitEditValue
    '
    Friend ReadOnly Property InCommitEditValue() As Boolean
        Get
            Return Me._inCommitEditValue
        End Get
    End Property

    Friend Property EmbeddableEditorContext() As Object
        Get
            Return Me.embaddableEditorContext
        End Get
        Set(value As Object)
            Me.embaddableEditorContext = value
        End Set
    End Property


    '
    ' CommitEditValue
    '
    ' attempt to update the data to data source with the value from the editor
    '
    Private _inCommitEditValue As Boolean = False

    ''' <summary>
    ''' Returns True when the value was committed or nothing needed committing, and False when
    ''' the commit failed. The data error, if any, has then been raised or thrown.
    ''' </summary>
    Friend Function CommitEditValue( _
        ByRef stayInEdit As Boolean, _
        ByVal fireDataError As Boolean _
        ) As Boolean

        ' Save and restore inCommitEditValue.
        '
        Dim oldInCommitEditValue As Boolean = Me._inCommitEditValue
        Me._inCommitEditValue = True
        Try

            Dim grid As UltraGrid = TryCast(Me.Layout.Grid, UltraGrid)
            Dim editor As EmbeddableEditorBase = Me.Column.Editor

            If editor Is Nothing Then
                Return False
            End If

            Dim errorString As String = Nothing
            Dim validValue As Boolean = True

            Dim oldCellValue As Object = Me.Value
            Dim valueInEditor As Object = Nothing

            Dim ex As Exception = Nothing

            Try
                valueInEditor = editor.Value
                ' Nothing is folded into DBNull.Value so the comparisons and the null-mapping
                ' block below only have one null form from the editor to handle.
                If valueInEditor Is Nothing Then
                    ' assign DBNull.Value
                    valueInEditor = DBNull.Value
                End If

            Catch ex2 As Exception
                ' The editor could not produce a typed value. The raw edit text is kept so the
                ' data error can report what was typed, and validValue = False keeps it from
                ' being written to the cell.
                ex = ex2

                validValue = False
                errorString = "Value in editor is not valid." + ControlChars.Lf + ex2.Message
                valueInEditor = editor.CurrentEditText
            End Try

            ' This is a reference comparison, not value equality. It matches when the editor
            ' returned the very object the cell holds. It also matches when both sides are
            ' null: editor Nothing was already turned into DBNull.Value above, a null cell
            ' value is mapped to DBNull.Value here, and DBNull.Value is a single shared
            ' instance.
            If valueInEditor Is (If(oldCellValue IsNot Nothing, oldCellValue, DBNull.Value)) Then
                ' if there are no changes, then return true, otherwise if we return
                ' false then the caller will not exit edit mode.
                '
                Return True
            End If

            If Not valueInEditor Is Nothing AndAlso Not oldCellValue Is Nothing Then

                ' The value in the editor being the null text and the old value being
                ' a DBNull.Value means no change.
                '
                If valueInEditor.Equals(Me.Column.NullTextResolved) AndAlso TypeOf oldCellValue Is DBNull Then
                    Return True
                End If

                ' Values of the same type are compared directly. Otherwise the editor value is
                ' converted to the column's type first, and failing that both are compared as
                ' strings. For example, editor text "5" against a stored Int32 5 gives "5" =
                ' "5", so nothing is written.
                If valueInEditor.GetType() Is oldCellValue.GetType() Then
                    If valueInEditor.Equals(oldCellValue) Then
                        Return True
                    End If
                Else
                    Dim convertedOldCellValue As Object = Me.Column.ConvertValueToDataType(valueInEditor)
                    If Not convertedOldCellValue Is Nothing AndAlso convertedOldCellValue.Equals(oldCellValue) Then
                        Return True
                    End If

                    ' Also check using string if all else fails - both flavors of 'null'
                    ' return empty strings when converted to a string
                    '
                    If valueInEditor.ToString().Equals(oldCellValue.ToString()) Then
                        Return True
                    End If
                End If

            End If

            ' if the cell is modified ( editValueChanged set in CellChangeHelper() )
            ' then try updating the cell with the value in the editor .. otherwise 
            ' just exit editmode without making any updates.
            '
            If Not Me._editValueChanged Then
                Return True
            End If

            ' An editor that reports itself invalid is treated like a value that failed to
            ' read, with a generic error text replacing the exception message.
            If Not validValue OrElse Not editor.IsValid Then
                validValue = False

                errorString = SR.GetString("ErrMSgEditorValNotValid")
            End If

            ' handle datachange on cells of type date
            '
            If validValue AndAlso Me._column.DataType Is GetType(DateTime) AndAlso _
                Not (TypeOf (valueInEditor) Is DateTime) Then

                Dim editorValue As Object = Me.Column.ConvertValueToDataType(valueInEditor)

                ' if valid result of conversion proceed
                '
                If TypeOf editorValue Is DateTime Then

                    valueInEditor = editorValue
                End If
            End If

            ' update the cell value with the value in the editor
            '

            If validValue Then

                Dim success As Boolean = False

                Try
                    ' Empty input covers Nothing, a zero-length string and DBNull. The
                    ' column's Nullable setting picks the stored empty value. An unbound
                    ' column with Nullable.Automatic matches no branch and keeps the value as
                    ' it is.
                    If valueInEditor Is Nothing _
                        OrElse (TypeOf (valueInEditor) Is String AndAlso CType(valueInEditor, String).Length = 0) _
                        OrElse TypeOf (valueInEditor) Is DBNull Then

                        If Nullable.Automatic = Me._column.Nullable AndAlso Me._column.IsBound Then

                            ' Under Automatic on a bound column, String.Empty is only kept
                            ' when the column is not nullable and its type is String. Every
                            ' other type gets DBNull.Value from the check below. For example,
                            ' a non-nullable Int32 column still receives DBNull.Value.
                            Dim nullValue As Object = If(Not Me._column.IsNullable, String.Empty, DBNull.Value)
                            valueInEditor = nullValue
                            ' The data type of the column tells us which 
                            ' null value to use.
                            Dim valueType As Type = Nothing
                            valueType = Me._column.DataType

                            ' the value must be db null if value type is not string.
                            If Not GetType(String) Is valueType Then
                                valueInEditor = DBNull.Value
                            End If

                        ElseIf Nullable.EmptyString = Me._column.Nullable Then
                            valueInEditor = String.Empty
                        ElseIf Nullable.Null = Me._column.Nullable Then
                            valueInEditor = DBNull.Value
                        ElseIf Nullable.Nothing = Me._column.Nullable Then
                            valueInEditor = Nothing
                        End If
                    End If

                    ' Set the cell's value. This will also set the appropriate
                    ' data members and notifications for the Value property.
                    '
                    Me.Value = valueInEditor
                    success = True

                Catch ex2 As Exception
                    success = False

                    ex = ex2
                    validValue = False
                End Try

                If success Then

                    ' we have had a successful 'commit' to the cell's value
                    '
                    _editValueChanged = False

                    Dim rowAlreadyUpdated As Boolean = False
                    ' With OnCellChange or OnCellChangeOrLostFocus update modes, the row is
                    ' written to the source at once, except for the add row. Any other case
                    ' fires InitializeRow instead and marks it done, so the unbound block
                    ' below only runs after a Row.Update.
                    If Not grid Is Nothing AndAlso _
                        (grid.UpdateMode = UpdateMode.OnCellChange OrElse grid.UpdateMode = UpdateMode.OnCellChangeOrLostFocus) AndAlso _
                        Not Me.Row Is Nothing AndAlso Not Me.Row.IsAddRow Then

                        Me.Row.Update()
                    Else
                        ' If update mode is not set to OnCellChange, then
                        ' fire InitializeRow so the cell value in the UI is updated.
                        '
                        Me.Row.FireInitializeRow()

                        ' Don't call FireInitializeRow() again later in this method
                        '
                        rowAlreadyUpdated = True
                    End If

                    ' For unbound cells, call FireInitializeRow() to cause cell's
                    ' value format to be recalculated.
                    '
                    If Not Me.Column.IsBound AndAlso Not rowAlreadyUpdated Then

                        Me.Row.FireInitializeRow()
                    End If

                    ' Recalculate variable height cards.
                    '
                    If Me.Band.CardView AndAlso Me.Band.CardSettings.Style = CardStyle.VariableHeight Then
                        Me.Band.Layout.UIElement.GetDescendant(GetType(DataAreaUIElement)).DirtyChildElements()
                    End If

                    Me.InvalidateItemAllRegions(True)

                    Return True
                End If
            End If

            ' Without an UltraGrid there is no data-error handling. The method falls through
            ' to return False and leaves stayInEdit as the caller set it.
            If Not grid Is Nothing Then
                ' When the caller does not want the CellDataError event, the failure is thrown
                ' instead: the captured exception if there was one, otherwise a new exception
                ' carrying errorString.
                If Not fireDataError Then

                    If Not ex Is Nothing Then
                        Throw ex
                    Else
                        Throw New Exception(errorString)
                    End If

                End If

                ' The event args start from the layout's force-exit flag, which ExitEditMode
                ' sets before the editor calls back into this method.
                Dim dataErrorEventArgs As CellDataErrorEventArgs = New CellDataErrorEventArgs(Me.Layout.ForceExitEditOperationFlag)

                grid.FireEvent(GridEventIds.CellDataError, dataErrorEventArgs)

                If dataErrorEventArgs.RaiseErrorEvent Then
                    Dim dataErrorInfo As DataErrorInfo = New DataErrorInfo(ex, valueInEditor, Me.Row, Me, DataErrorSource.CellUpdate, SR.GetString("DataErrorCellUpdateUnableToUpdateValue", If((Not errorString Is Nothing AndAlso errorString.Length > 0), errorString, If(Not ex Is Nothing, ex.Message, ""))))
                    grid.InternalHandleDataError(dataErrorInfo)
                End If


                ' RestoreOriginalValue pushes the cell's current value back into the editor
                ' and clears the cell's data-changed flag, discarding the typed value.
                If dataErrorEventArgs.RestoreOriginalValue Then
                    editor.Value = Me.Value

                    Me.SetDataChanged(False)

                End If

                ' The handler's choice is passed back through the ByRef argument so the caller
                ' can decide whether to leave edit mode.
                stayInEdit = dataErrorEventArgs.StayInEditMode
            End If
        Finally
            Me._inCommitEditValue = oldInCommitEditValue
        End Try

        ' Every failure path ends here with False. The Returns inside the Try still run the
        ' Finally that restores _inCommitEditValue.
        Return False
    End Function ' CommitEditValue

    '
    ' exit edit mode for this embeddableEditor
    '
    ' Returns true if exit edit mode failed.
    '
    ' If true is passed in for forceExit then verification will be 'skipped'. 
    '
    Friend Function ExitEditMode(ByVal cancellingEditOperation As Boolean, ByVal forceExit As Boolean) As Boolean
        ' Guard against re-entry. The editor's ExitEditMode can call back into the grid, which
        ' can ask this cell to exit again.
        If Me.isExitingEditMode Then
            Return False
        End If

        If Not Me.IsInEditMode Then
            Return False
        End If

        Dim grid As UltraGrid = TryCast(Me.Layout.Grid, UltraGrid)
        If grid Is Nothing Then
            Return False
        End If

        Dim editor As EmbeddableEditorBase = Me.Column.Editor
        If editor Is Nothing Then
            ' With no editor there is nothing to commit, so the edit state is simply cleared.
            Me.Layout.EmbeddableElementBeingEdited = Nothing
            Me.IsInEditMode = False
            Return False
        End If

        ' Set the forceExitEditOperationFlag so the CommitEditValue() called by editor
        ' doesn't stop exiting edit mode for invalid values.
        '
        Me.Layout.ForceExitEditOperationFlag = forceExit
        Me.Layout.CancellingEditOperationFlag = cancellingEditOperation

        Dim success As Boolean = False
        ' Captured before the editor exits, so the grid only takes focus back at the end if
        ' the editor held it when the exit began.
        Dim editorFocused As Boolean = editor.Focused

        ' Set the flag so we don't enter this method recursively.
        '
        Try

            Me.isExitingEditMode = True
            ' The second argument is true only when not cancelling, and forceExit is passed
            ' straight through.
            success = editor.ExitEditMode(forceExit, Not cancellingEditOperation)

        Finally
            Me.isExitingEditMode = False
        End Try

        If success Then
            Me.Layout.EmbeddableElementBeingEdited = Nothing
        End If

        ' If exit edit mode failed then set focus to editor.
        '
        If Not success Then

            ' On failure focus goes back to the editor so the user can correct the value.
            ' Focus errors are swallowed.
            If editor.CanFocus Then
                Try
                    If DisposableObject.HasSamePublicKey(editor.GetType()) Then
                        Dim permission As UIPermission = New UIPermission(UIPermissionWindow.AllWindows)
                        permission.Assert()
                    End If

                    editor.Focus()
                Catch
                End Try
            End If

            Return True

        End If

        Me.IsInEditMode = False

        ' reset for next time
        '
        If Me._editValueChanged Then
            Me._editValueChanged = False

            ' _editValueChanged was just cleared, so DataChanged now reflects only committed
            ' changes. Listeners are told only when neither the cell nor the row remains
            ' changed.
            If Not Me.DataChanged AndAlso Not Me.Row.DataChanged Then

                Me.NotifyPropChange(PropertyIds.DataChanged)

                Me.Row.NotifyPropChange(PropertyIds.DataChanged)
            End If
        End If

        ' Unhook from the editor's events.
        Me.Layout.UnHookFromEditor()
        ' Both the layout's editor hooks and this cell's ValueChanged hook are removed, so
        ' later editor changes raise no CellChange for this cell.
        Me.UnhookValueChangedFromEditor()

        ' Make the grid focused if the editor was focused, but not while
        ' we are inside OnLeave.
        '
        If Not grid.inOnLeave Then

            If editorFocused Then
                Try
                    If DisposableObject.HasSamePublicKey(Me.Layout.Grid.GetType()) Then
                        Dim permission As UIPermission = New UIPermission(UIPermissionWindow.AllWindows)
                        permission.Assert()
                    End If

                    DirectCast(Me.Layout.Grid, Control).Focus()
                Catch
                    ' We can get unauthorized access exception if running in partial trust.
                    '
                End Try


            End If
        End If

        Me.InvalidateItemAllRegions(True)

        Return False
    End Function 'ExitEditMode

    '
    ' Activate - called to 'Activate' this cell - repaints both old and 
    ' new cells as well as potentially exiting the edit mode of a cell that
    ' was active.
    '
    ' returns true if activate failed for any of the following reasons:
    '
    ' 1. Old active cell failed exit edit mode
    ' 2. New cell's row could not be activated
    ' 3. New cell is disabled
    '
    Public Function Activate() As Boolean
        Dim grid As UltraGrid = TryCast(Me.Layout.Grid, UltraGrid)

        If grid Is Nothing Then
            Throw New NotSupportedException(SR.GetString("LE_NotSupportedException_37"))
        End If

        'If this cell is already active than no need to activate it again.
        If Object.ReferenceEquals(Me.Layout.ActiveCell(), Me) Then
            Return False
        End If

        ' return true if only disabled
        If Me.IsDisabled Then
            Return True
        End If

        ' Captured before the row change so the OnCellChange update below applies to the row
        ' being left, not the new one.
        Dim row As UltraGridRow = Me.Layout.Grid.ActiveRow

        ' activate the row if not active
        If Not Me.Row Is Me.Layout.Grid.ActiveRow Then
            ' The row is activated first. Its activation can be cancelled by handlers, which
            ' the check below detects.
            Me.Layout.Grid.SetActiveRow(Me.Row, False)

            ' check if the row activation was successful
            If Me.Layout.Grid.ActiveRow IsNot Me.Row Then

                ' the row change might have been cancelled. So, return true.
                ' 
                Return True
            End If

            grid.ActiveCell = Nothing
        End If

        ' If there is an existing active cell, exit its edit mode. Exit of edit mode could fail.
        If Not Me.Layout.ActiveCell Is Nothing Then

            ' failure is treated as if exit edit mode failed ( i.e. invalid value )
            If Me.Layout.ActiveCell.ExitEditMode() Then
                Return True
            End If
        End If

        grid.ActiveCell = Nothing

        If Me.Layout.Grid Is Nothing Then
            Return True
        End If

        ' Event handlers run while leaving edit mode or clearing the active cell may have set
        ' another active cell. In that case this activation gives way.
        If Not Me.Layout.ActiveCell Is Nothing Then
            Return True
        End If

        If Me.Layout.Grid Is Nothing Then
            Return True
        End If

        ' Autoupdate the previous row if there is dirty data,
        ' but don't update the Add row
        '
        If UpdateMode.OnCellChange = grid.UpdateMode AndAlso Not row Is Nothing AndAlso Not row.IsAddRow Then
            row.Update()
        End If

        ' Setting ActiveCell can itself be cancelled or redirected by handlers, hence the
        ' identity check that follows.
        grid.ActiveCell = Me

        If Me IsNot grid.ActiveCell Then
            Return True
        End If

        Me.Layout.Grid.ActiveRowScrollRegion.ScrollRowIntoView(Me.Row)
        Me.Layout.Grid.ActiveColScrollRegion.ScrollColIntoView(Me._column)

        ' repaint 
        Dim cellUIElem As UIElement = Me.GetUIElement()
        If Not cellUIElem Is Nothing Then
            cellUIElem.DirtyChildElements(True)
        End If


        ' return false for success
        Return False
    End Function 'Activate

    '
    ' SetFocusAndActivate
    '
    ' Set focus and activate this cell
    '
    Friend Overrides Function SetFocusAndActivate() As Boolean
        ' The parameterless overload treats the activation as coming from the mouse, without
        ' entering edit mode.
        Return Me.SetFocusAndActivate(True, False, False)
    End Function

    Friend Overrides Function SetFocusAndActivate(ByVal byMouse As Boolean) As Boolean

        Return Me.SetFocusAndActivate(byMouse, False, False)

    End Function ' SetFocusAndActivate

    Friend Overrides Function SetFocusAndActivate(ByVal byMouse As Boolean, ByVal enterEditMode As Boolean) As Boolean
        Return Me.SetFocusAndActivate(byMouse, enterEditMode, False)

    End Function ' SetFocusAndActivate

    ''' <summary>
    ''' Returns True on failure. A cell already in edit mode also returns True without
    ''' re-entering edit mode.
    ''' </summary>
    Friend Overrides Function SetFocusAndActivate(ByVal byMouse As Boolean, ByVal enterEditMode As Boolean, ByVal byTabKey As Boolean) As Boolean

        Dim grid As UltraGrid = TryCast(Me.Layout.Grid, UltraGrid)
        If grid Is Nothing Then
            Throw New NotSupportedException(SR.GetString("LE_NotSupportedException_37"))
        End If

        ' always activate the new cell first
        '
        If Me.Activate() Then
            Return True
        End If

        ' If the cell is already in edit mode then don't try to
        ' enter edit mode again
        '
        If Me.IsInEditMode Then
            Return True
        End If

        If enterEditMode OrElse byTabKey Then

            ' The EnterEditMode result is not checked. The pivot is set for range selection
            ' whether or not edit mode was entered.
            Me.EnterEditMode(byMouse)

            ' Set the pivot item.
            '
            grid.SetPivotItem(Me, False)
        End If

        Return False

    End Function ' SetFocusAndActivate


    ''' <summary>
    ''' The element is matched only when it is a drop-down button belonging to this cell and the
    ''' point lies within its visible (clipped) area.
    ''' </summary>
    Friend Function IsPointOverDropDownArrow(ByVal location As Point) As Boolean
        If Me.Column.IsColumnStyleDropDown Then

            Dim cellElem As UIElement = Me.Layout.GetUIElement(True)
            If cellElem IsNot Nothing Then

                Dim elem As UIElement = cellElem.ElementFromPoint(location)

                If Not (elem Is Nothing) AndAlso TypeOf elem Is DropDownButtonUIElement Then

                    If Object.ReferenceEquals(elem.GetContext(GetType(UltraGridCell), True), Me) Then

                        If elem.ClipRect.Contains(location) Then
                            Return True
                        End If
                    End If
                End If
            End If
        End If


        Return False

    End Function
    '
    ' EnterEditMode - 
    '
    ' EnterEditMode returns true if it failed, for example:
    '
    '  1. column style is button
    '  2. the cell cannot enter edit mode
    '  3. the grid could not be focused
    '  4. the editor did not enter edit mode
    '
    Friend Function EnterEditMode() As Boolean
        Return Me.EnterEditMode(True, False)
    End Function 'EnterEditMode

    Friend Function EnterEditMode(ByVal byMouse As Boolean) As Boolean
        Return Me.EnterEditMode(byMouse, False)
    End Function

    ''' <summary>
    ''' Sets the flag without touching the editor or raising anything.
    ''' </summary>
    Friend Sub InternalSetInEditModeFlag(ByVal val As Boolean)
        Me._isInEditMode = val
    End Sub

    ''' <summary>
    ''' Returns False when a prerequisite is missing and True otherwise, including when the
    ''' editor failed to enter. Callers must check editor.IsInEditMode.
    ''' </summary>
    Friend Function EnterEditorIntoEditMode(ByVal byMouse As Boolean) As Boolean
        Me.InvalidateItem(Me.Band.Layout.ActiveRowScrollRegion, Me.Band.Layout.GetActiveColScrollRegion(False), True)

        Dim grid As UltraGrid = TryCast(Me.Layout.Grid, UltraGrid)
        If grid Is Nothing Then
            Return False
        End If

        Dim editor As EmbeddableEditorBase = Me.Column.Editor
        If editor Is Nothing Then
            Return False
        End If

        Me.Layout.EnsureUIElementRectInitialized()

        ' Resolve the cell ui element using GetUIElement so that the cached element
        ' may be used if available.
        '
        Dim layoutElem As UIElement = Me.Layout.GetUIElement(True)
        If layoutElem Is Nothing Then
            Return False
        End If

        Dim cellElem As CellUIElement = _
            DirectCast(layoutElem.GetDescendant( _
            GetType(CellUIElement), _
            Me.Layout.Grid.ActiveRowScrollRegion, _
            Me.Layout.Grid.ActiveColScrollRegion, _
            Me.Row, _
            Me), CellUIElement)

        If cellElem Is Nothing Then
            Return False
        End If

        Dim embeddableElem As EmbeddableUIElementBase = _
            DirectCast(cellElem.GetDescendant( _
            GetType(EmbeddableUIElementBase) _
            ), EmbeddableUIElementBase)

        If embeddableElem Is Nothing Then
            Return False
        End If

        ' The column's editor is used for the element found in this cell. If they differ, the
        ' element belongs to another editor and edit mode is not entered.
        If editor IsNot embeddableElem.Editor Then
            Return False
        End If

        ' This hooks itself into the editor's events
        Me.Layout.HookIntoEditor(editor)

        ' If the cell's column is multiline then set AcceptsReturn to true.
        '
        If DefaultableBoolean.True = Me._column.CellMultiLineResolved Then
            Dim elb As EditorWithText = TryCast(editor, EditorWithText)
            If elb IsNot Nothing Then
                elb.AcceptsReturn = True
            End If
        End If

        ' The saved auto-size arguments are only cleared for a fresh edit session, not when
        ' the editor is already editing.
        If Not editor.IsInEditMode Then
            Me.Layout.LastAutoSizeEditEventArgs = Nothing
        End If

        Dim entered As Boolean = editor.EnterEditMode(embeddableElem)

        ' Check for editor being in edit mode after calling EnterEditMode
        ' because the above call can fail to do so under some conditions.
        '
        If entered AndAlso editor.IsInEditMode Then
            Me._isInEditMode = True

            ' Set ElementBeingEdited before setting focus to the editor.
            ' 
            Me.Layout.EmbeddableElementBeingEdited = embeddableElem
            Me.Layout.EmbeddableElementBeingEdited_ColScrollRegion = Me.Layout.ActiveColScrollRegion
            Me.Layout.EmbeddableElementBeingEdited_RowScrollRegion = Me.Layout.ActiveRowScrollRegion

            ' Hook CellChangeEventHandler to value changed.
            '
            Me.HookValueChangedIntoEditor(editor)

            Me.InvalidateItem()

            If editor.CanFocus Then

                Try
                    If DisposableObject.HasSamePublicKey(editor.GetType()) Then
                        Dim permission As UIPermission = New UIPermission(UIPermissionWindow.AllWindows)
                        permission.Assert()
                    End If

                    editor.Focus()
                Catch
                End Try
            End If

            ' Keyboard entry selects all text, so typing replaces the value. Mouse entry keeps
            ' the caret where the editor puts it.
            If Not byMouse AndAlso editor.SupportsSelectableText Then
                ' Select all the text if we are entering edit mode from keyboard.
                editor.SelectionStart = 0
                editor.SelectionLength = editor.TextLength
            End If

            grid.Update()

            ' BeginEdit on the row comes last, only after the editor is confirmed in edit
            ' mode.
            Me.Row.BeginEdit()
        End If

        Return True

    End Function 'EnterEditorIntoEditMode

    '
    ' Private method to handle entering into edit mode 
    '
    Friend Function EnterEditMode(ByVal byMouse As Boolean, ByVal showingDropDown As Boolean) As Boolean

        Dim grid As UltraGrid = TryCast(Me.Layout.Grid, UltraGrid)
        If grid Is Nothing Then
            Throw New NotSupportedException(SR.GetString("LE_V2_NotSupportedException_309"))
        End If

        ' Cells never enter edit mode at design time.
        If grid.DesignMode Then
            Return True
        End If

        ' If the column style is set to Button then return.
        '
        If ColumnStyle.Button = Me.Column.StyleResolved Then
            Return True
        End If

        Dim editor As EmbeddableEditorBase = Me.Column.Editor

        ' return false if there is no editor
        '
        If editor Is Nothing Then
            Return False
        End If

        ' return false if we are already in edit mode
        '
        If Me.IsInEditMode Then
            Return False
        End If

        If Not Me.CanEnterEditMode Then
            Return True
        End If

        ' Set focus to the grid. This is done in a try catch block to swallow
        ' the exception thrown if the focus could not be set.
        '
        Dim permission As UIPermission
        If Not CType(Me.Layout.Grid, Control).Focused Then
            Try
                If DisposableObject.HasSamePublicKey(Me.Layout.Grid.GetType()) Then
                    permission = New UIPermission(UIPermissionWindow.AllWindows)
                    permission.Assert()
                End If

                CType(Me.Layout.Grid, Control).Focus()
            Catch
                ' Swallow the exception thrown because we are unable to set focus.
                '
            End Try
        End If

        ' If after our attempts to set focus to the grid, the grid is still not focused
        ' then we are not going to enter edit mode.
        '
        If Not CType(Me.Layout.Grid, Control).Focused Then
            Return True
        End If

        If Me._column.StyleResolved = ColumnStyle.EditButton Then
            If byMouse Then
                ' Don't enter edit mode when the edit button is clicked.
                If Me.IsCursorOverEditButton Then
                    Return True
                End If
            End If
        End If

        ' Selection is cleared before editing. If that fails, edit mode is not entered.
        Dim failed As Boolean = grid.ClearAllSelected()

        If failed Then
            Return True
        End If

        ' Reset so a change from an earlier edit session is not committed by this one.
        Me._editValueChanged = False

        ' The return value is ignored. Success is judged by the editor's own IsInEditMode,
        ' because EnterEditorIntoEditMode returns True even when the editor did not enter.
        Me.EnterEditorIntoEditMode(byMouse)

        If Not editor.IsInEditMode Then
            ' Set the IsInEditMode of this cell to false.
            Me._isInEditMode = False
            Return True
        End If

        Me._isInEditMode = True

        ' if cell is not visible, make it so
        '
        Me.Layout.Grid.ActiveRowScrollRegion.ScrollRowIntoView(Me.Row, False)
        Me.Layout.Grid.ActiveColScrollRegion.ScrollColIntoView(Me._column)

        Me.InvalidateItem(Me.Band.Layout.ActiveRowScrollRegion, Me.Band.Layout.GetActiveColScrollRegion(False), True)
        Me.Row.InvalidateItem()

        Return False
    End Function 'EnterEditMode

    '
    ' CanEnterEditMode
    '
    ' Returns a boolean indicating whether the cell could enter edit mode or not.
    '
    ' ------------------------------------------------------------------------------
    Public ReadOnly Property CanEnterEditMode() As Boolean
        Get
            ' Don't try to go into edit mode if disabled or read-only with AllowAccess.
            '
            Return Me.Column.CanCellEnterEditMode(Me.Row)
        End Get
    End Property ' CanEnterEditMode

    '
    ' UltraGridCell.ActivationResolved
    '
    ' Combination of the cell's activation AND the enclosing row's as well
    ' as the band's
    '
    Friend Overrides ReadOnly Property ActivationResolved() As Activation
        Get
            ' With IgnoreRowColActivation set, the row and column constraints are skipped and
            ' the cell's own Activation is the whole answer.
            If Me.IgnoreRowColActivation Then
                Return Me.Activation
            Else
                Dim constraint As Activation = Me.Row.GetResolvedCellActivation(Me._column)
                ' Math.Max keeps whichever of the cell's own activation and the row's resolved
                ' constraint has the larger underlying enum value. The cell setting can
                ' therefore only move the result to a larger value than the row allows, never
                ' to a smaller one.
                Return CType(Math.Max(CInt(Me._activation), CInt(constraint)), Activation)
            End If
        End Get
    End Property


    Friend ReadOnly Property IsCursorOverEditButton() As Boolean
        Get
            Return Me.IsPointOverEditButton(CType(Me.Layout.Grid, Control).PointToClient(Cursor.Position))
        End Get

    End Property

    Friend Function IsPointOverEditButton(ByVal point As Point) As Boolean
        Dim cellElem As UIElement = Me.Layout.GetUIElement(False)

        If Not cellElem Is Nothing Then

            Dim elem As UIElement = cellElem.ElementFromPoint(point)
            ' Only an element of exactly type ButtonUIElement counts, and only when it belongs
            ' to this cell and the point is within its clipped area.
            If Not elem Is Nothing AndAlso _
               Object.ReferenceEquals(Me, elem.GetContext(GetType(UltraGridCell))) AndAlso _
               Object.ReferenceEquals(elem.GetType(), GetType(ButtonUIElement)) Then

                If elem.ClipRect.Contains(point) Then
                    Return True
                End If

            End If

        End If
        Return False
    End Function

    '
    ' LastValueListIndex
    '
    Friend Property LastValueListIndex() As Int32
        Get
            Return Me._lastValueListIndex
        End Get
        Set(ByVal Value As Int32)
            Me._lastValueListIndex = Value
        End Set
    End Property
    Private _lastValueListIndex As Int32 = -1

    ''' <summary>
    ''' Returns the column's field length only for String columns, and −1 for any other type.
    ''' </summary>
    Friend ReadOnly Property FieldLenResolved() As Int32
        Get
            Dim FieldLen As Int32 = -1

            Dim dataType As Type = _column.DataType

            If Object.ReferenceEquals(dataType, GetType(String)) Then
                FieldLen = _column.FieldLen
            End If

            Return FieldLen
        End Get
    End Property

    '
    ' read only property. Should return a non null value
    '
    Friend ReadOnly Property CellChangeEventHandler() As EventHandler
        Get
            If Me._cellChangeEventHandler Is Nothing Then
                Me._cellChangeEventHandler = New EventHandler(AddressOf Me.CellChangeHelper)
            End If

            Return Me._cellChangeEventHandler
        End Get
    End Property

    Private _cellChangeEventHandler As EventHandler = Nothing

    Private _editValueChanged As Boolean = False

    Friend ReadOnly Property EditValueChanged() As Boolean
        Get
            Return Me._editValueChanged
        End Get
    End Property ' EditValueChanged

    '
    ' CellChangeHelper
    '
    Friend Sub CellChangeHelper(ByVal sender As Object, ByVal ev As EventArgs)
        ' Cell and row notifications go out once per edit session, on the first change. The
        ' CellChange event is raised on every change unless the layout suppresses it.
        If Not Me._editValueChanged Then
            Me._editValueChanged = True

            ' Notify that this cell as well as its row is data changed
            '
            Me.NotifyPropChange(PropertyIds.DataChanged)
            Me.Row.NotifyPropChange(PropertyIds.DataChanged)

        End If

        ' Fire the CellChange event unless the layout says not to.
        '
        If Not Me.Layout.Grid Is Nothing AndAlso TypeOf Me.Layout.Grid Is UltraGrid AndAlso _
            Not Me.Layout.DontFireCellChangeEvent Then

            Dim eventArgs As CellEventArgs = New CellEventArgs(Me)
            CType(Me.Layout.Grid, UltraGrid).FireEvent(GridEventIds.CellChange, eventArgs)
        End If
    End Sub


    '
    ' ToggleEditMode
    '
    Friend Sub ToggleEditMode()
        Dim grid As UltraGrid = TryCast(Me.Layout.Grid, UltraGrid)

        If grid Is Nothing Then
            Return
        End If

        '
        ' switch the edit state
        '
        If Me._isInEditMode Then
            Me.ExitEditMode()
        Else
            Me.EnterEditMode(False)
        End If

        ' repaint to show the change
        Me.InvalidateItem()

    End Sub 'ToggleEditMode


    ''' <summary>
    ''' Outside edit mode the value is ignored.
    ''' </summary>
    Friend Sub SetValueListDataValue(ByVal dataValue As Object)

        ' used by Value List to update text when Value List is active
        If Me._isInEditMode Then
            Me.valueListDataValue = dataValue

            ' paint the new text
            Me.Refresh()
        End If
    End Sub


    ''' <summary>
    ''' Always raises the notification, even when the value does not change. Only True is passed
    ''' on to the row, so clearing the cell never clears the row.
    ''' </summary>
    Friend Sub SetDataChanged(ByVal newValue As Boolean)
        Me.NotifyPropChange(PropertyIds.DataChanged)

        If newValue <> Me._dataChanged Then
            _dataChanged = newValue

            If newValue Then
                Dim row As UltraGridRow = Me.Row

                If Not row Is Nothing Then
                    row.SetDataChanged(newValue)
                End If
            End If
        End If

    End Sub

    Friend Sub SetDisplayText(ByVal text As String)
        Me._displayText = text
        Me.InvalidateItemAllRegions()
    End Sub ' SetDisplayText

    ' Overload that doesn't return the matched text.
    '
    ' ----------------------------------------------------------------------
    Friend Function SelectTextInDropdown(ByVal text As String) As Boolean
        Dim matchedText As String = Nothing
        Return Me.SelectTextInDropdown(text, matchedText)
    End Function 'SelectTextInDropdown

    ''' <summary>
    ''' If a list index was remembered and the requested text is Nothing or equals the current
    ''' text, that index is reselected without a search. Success otherwise needs a non-empty
    ''' match.
    ''' </summary>
    Friend Function SelectTextInDropdown(ByVal text As String, ByRef matchedText As String) As Boolean
        ' optimization to simply look at the last index assuming
        ' the user didn't change the text to match another item.
        matchedText = Nothing

        Dim currentText As String = Me.Text

        If currentText IsNot Nothing Then
            If Me.LastValueListIndex >= 0 Then
                If text Is Nothing OrElse currentText.Equals(text) Then
                    Me.Column.ValueList.SelectedItemIndex = Me.LastValueListIndex
                    matchedText = currentText
                    Return True

                Else
                    matchedText = Me.Column.SelectDropDownItemFromText(text)
                End If
            Else
                matchedText = Me.Column.SelectDropDownItemFromText(text)
            End If
        Else
            matchedText = Me.Column.SelectDropDownItemFromText(text)
        End If

        ' We found the matching text.
        '
        Return (Not matchedText Is Nothing AndAlso 0 < matchedText.Length)
        ' ------------------------------------------------------------------------
    End Function 'SelectTextInDropdown


    ' ------------------------------------------------------------------------------
    Friend ReadOnly Property UnboundData() As UnBoundData
        Get
            If Not Me._unBoundData Is Nothing Then
                Return Me._unBoundData
            End If

            Me._unBoundData = New UnBoundData()

            Return Me._unBoundData
        End Get
    End Property ' UnboundData

    ''' <summary>
    ''' Only unbound columns restore; bound cells keep their current value here.
    ''' </summary>
    Friend Sub RestoreUnboundData()
        If Not Me._column.IsBound AndAlso Not Me._unBoundData Is Nothing Then
            Me._unBoundData.RestoreOriginal()
        End If
    End Sub ' RestoreUnboundData

    Friend Sub SaveOriginalVal()
        If Not Me._unBoundData Is Nothing Then
            Me._unBoundData.SaveOriginal()
        End If
    End Sub ' SaveOriginalVal

    Private _unBoundData As UnBoundData = Nothing

    Friend Overrides ReadOnly Property SelectionStrategyDefault() As ISelectionStrategy
        Get
            Return CType(Me.Band, ISelectionStrategyProvider).SelectionStrategyCell
        End Get
    End Property


    Friend Overrides Sub AddToCollection(ByVal selected As Selected)
        selected.Cells.InternalAdd(Me)
    End Sub

    Friend Overrides Sub RemoveFromCollection(ByVal selected As Selected)
        selected.Cells.Remove(Me)
    End Sub

    Friend Overrides Sub SetInitialSelection(ByVal currentSelection As Selected, ByVal initialSelection As Selected)
        If Not currentSelection.Cells Is Nothing Then
            Dim enumerator As CellEnumerator = currentSelection.Cells.GetEnumerator()
            Do While enumerator.MoveNext
                Dim cell As UltraGridCell = enumerator.Current
                initialSelection.Cells.InternalAdd(cell)
            Loop
        End If
    End Sub

    ''' <summary>
    ''' Selection is the rectangle between the pivot cell and this cell. Without a cell pivot in
    ''' the active row scroll region, nothing is added.
    ''' </summary>
    Friend Overrides Sub CalcSelectionRange(ByRef newSelection As Selected, ByVal clearExistingSelection As Boolean, ByVal [select] As Boolean, ByVal initialSelection As Selected)

        ' Get the pivot item of the active row scroll region.
        '
        Dim pivotItem As GridItemBase = Me.Layout.Grid.ActiveRowScrollRegion.GetPivotItem()

        Dim pivotCell As UltraGridCell = TryCast(pivotItem, UltraGridCell)
        If pivotCell Is Nothing Then
            Return
        End If

        ' ----------------------------------------------------------------------------------------
        Dim rows As SelectedRowsCollection = Me.Row.GetRowsForSelection([select])
        Dim headers As HeadersCollection = Me.Column.Header.GetHeadersForSelection([select], pivotCell.Column.Header)

        If Me.Layout.Snaking Then
            Me.AddSnakingCells(rows, headers, pivotCell, newSelection)
        Else
            Dim k As Integer, j As Integer
            For j = 0 To rows.Count - 1
                For k = 0 To headers.Count - 1
                    Dim cell As UltraGridCell = rows(j).Cells(headers(k).Column)
                    ' Cells that resolve to Disabled are left out of the rectangle.
                    If Not cell Is Nothing AndAlso Infragistics.Win.UltraWinGrid.Activation.Disabled <> cell.ActivationResolved Then
                        newSelection.Cells.InternalAdd(cell)
                    End If
                Next
            Next
        End If
        headers = Nothing
        rows = Nothing
        ' ----------------------------------------------------------------------------------------

        If Not clearExistingSelection Then

            ' Keep the cells of the initial selection that don't overlap the new selection.
            '
            Dim rowPosition As Integer
            Dim currentRowPosition As Integer = Me.Row.ScrollPosition
            Dim pivotRowPosition As Integer = pivotCell.Row.ScrollPosition
            Dim columnpos As Integer
            Dim currentColPos As Integer = Me.Column.Header.VisiblePosition
            Dim pivotColPos As Integer = pivotCell.Column.Header.VisiblePosition

            Dim cell As UltraGridCell
            Dim enumerator As CellEnumerator = initialSelection.Cells.GetEnumerator()
            Do While enumerator.MoveNext
                cell = enumerator.Current

                ' Compare the scroll positions to see if a row is 
                ' overlapping in the selection area
                '
                rowPosition = cell.Row.ScrollPosition

                If currentRowPosition > pivotRowPosition Then

                    ' If our ending selection is higher than the pivot row, keep the
                    ' initial selected cells outside the pivot row and the new selection.
                    '
                    If rowPosition < pivotRowPosition OrElse _
                        rowPosition > currentRowPosition Then

                        newSelection.Cells.InternalAdd(cell)
                        Continue Do
                    End If
                Else
                    ' If our ending selection is lower than the pivot row, keep the
                    ' initial selected cells outside the new selection and pivot row.
                    '
                    If rowPosition < currentRowPosition OrElse _
                        rowPosition > pivotRowPosition Then

                        newSelection.Cells.InternalAdd(cell)
                        Continue Do
                    End If
                End If

                ' The row overlaps, so check the column.
                '
                columnpos = cell.Column.Header.VisiblePosition

                If currentColPos > pivotColPos Then
                    If columnpos < pivotColPos OrElse _
                        columnpos > currentColPos Then

                        newSelection.Cells.InternalAdd(cell)
                    End If
                Else
                    If columnpos < currentColPos OrElse _
                        columnpos > pivotColPos Then

                        newSelection.Cells.InternalAdd(cell)
                    End If
                End If
            Loop

            ' Keep the selected columns.
            '
            Dim grid As UltraGrid = TryCast(Me.Layout.Grid, UltraGrid)

            If grid IsNot Nothing Then
                Dim emColumn As ColumnHeader
                Dim columnEnum As ColumnHeaderEnumerator = grid.Selected.Columns.GetEnumerator()
                Do While columnEnum.MoveNext
                    emColumn = columnEnum.Current
                    newSelection.Columns.InternalAdd(emColumn)
                Loop
            End If
        End If
    End Sub

    ' ------------------------------------------------------------------------------------------
    Friend Sub AddSnakingCells(ByVal rows As SelectedRowsCollection, ByVal headers As HeadersCollection, ByVal pivotCell As UltraGridCell, ByRef newSelection As Selected)
        ' if the cell is on the same row as the pivotCell then
        ' add the cells
        '
        Dim currentRowIndex As Integer = Me.Row.Index, pivotRowIndex As Integer = pivotCell.Row.Index

        If Me.Row Is pivotCell.Row Then
            Dim j As Integer
            For j = 0 To headers.Count - 1
                newSelection.Cells.InternalAdd(Me.Row.Cells(headers(j).Column))
            Next
        Else

            ' Snaking does not cross bands, so nothing is added when the two cells are in
            ' different bands.
            If Not Me.Band Is pivotCell.Band Then Return

            Dim down As Boolean = False
            ' Within one parent collection the row indexes give the direction. Across
            ' collections the parent rows' indexes are compared instead.
            If Me.Row.ParentCollection Is pivotCell.Row.ParentCollection Then
                down = If(currentRowIndex > pivotRowIndex, True, False)
            Else
                down = If(Me.Row.ParentRow.Index > pivotCell.Row.ParentRow.Index, True, False)
            End If

            Dim cellList As UltraGridCell() = Me.GetAllCellsFromPosition(down, pivotCell)
            Dim otherCellList As UltraGridCell() = Me.GetAllCellsFromPosition(Not down, Me)
            newSelection.Cells.InternalAdd(cellList)
            newSelection.Cells.InternalAdd(otherCellList)

            ' Include all the rows between the two rows in the snaking selection.
            ' Exclude rows containing the current cell and the pivot cell.
            '
            Dim j As Integer
            For j = 0 To rows.Count - 1
                If Not rows(j) Is Me.Row AndAlso Not rows(j) Is pivotCell.Row Then
                    newSelection.Cells.InternalAdd(rows(j).Cells.All)
                End If
            Next
        End If
    End Sub

    '
    ' returns an array of cells either from this cell to the end
    ' of the row or from the beginning of the row to this cell, depending on
    ' whether or not the Right parameter is true or false

    Friend Function GetAllCellsFromPosition(ByVal Right As Boolean, ByVal cell As UltraGridCell) As UltraGridCell()

        If cell Is Nothing Then
            cell = Me
        End If

        Dim cellHeaderPos As Integer = cell.Column.Header.VisiblePosition

        Dim i As Integer
        Dim numColumns As Integer

        If Right Then

            numColumns = cell.Band.OrderedColumnHeaders.Count

            ' VB declares arrays by upper bound. For example, with 5 columns and position 3,
            ' result(1) holds the 2 cells at positions 3 and 4.
            Dim result(numColumns - cellHeaderPos - 1) As UltraGridCell
            Dim resultIndex As Integer = 0

            For i = cellHeaderPos To numColumns - 1

                Dim column As UltraGridColumn = cell.Band.OrderedColumnHeaders(i).Column

                result(resultIndex) = cell.Row.Cells(column)
                resultIndex += 1

            Next

            Return result
        Else
            Dim result(cellHeaderPos) As UltraGridCell

            For i = 0 To cellHeaderPos

                Dim column As UltraGridColumn = cell.Band.OrderedColumnHeaders(i).Column

                result(i) = cell.Row.Cells(column)
            Next

            Return result
        End If

    End Function

#End Region

#Region "Infragistics internal use only properties"

    Public ReadOnly Property Row() As UltraGridRow
        Get
            Return CType(Me.PrimaryCollection, CellsCollection).Row
        End Get
    End Property

    Public ReadOnly Property Column() As UltraGridColumn
        Get
            Return Me._column
        End Get
    End Property

#End Region

#Region "Infragistics internal use only methods"

    Friend Overrides Function GetRow() As UltraGridRow
        Return Me.Row
    End Function

    Friend Overrides Function GetColumn() As UltraGridColumn
        Return Me._column
    End Function

    '
    ' Set the selected property using property change mechanism rather than
    ' a simple bool so that the UI element will get repainted.
    '
    Friend Overrides Sub InternalSelect(ByVal value As Boolean)
        ' Unlike Selected, this does not go through the grid's selection logic. It only stores
        ' the flag, notifies, and repaints.
        If Me.selectedValue <> value Then
            Me.selectedValue = value

            ' Invalidate the cell uielem to cause it to 'pick up'
            ' the selected appearance.
            '
            Me.NotifyPropChange(PropertyIds.Selected, Nothing)
            Me.InvalidateItemAllRegions(True)
        End If
    End Sub
#End Region ' Infragistics internal use only methods


    Private _column As UltraGridColumn
End Class 'UltraGridCell

#End Region 'UltraGridCell Class 
