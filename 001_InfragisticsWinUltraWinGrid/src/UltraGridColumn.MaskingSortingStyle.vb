#Region "Using directives"

Imports System
Imports System.ComponentModel
Imports System.ComponentModel.Design
Imports System.ComponentModel.Design.Serialization
Imports System.Collections
Imports Infragistics.Win
Imports System.Globalization
Imports System.Drawing
Imports Infragistics.Win.UltraWinMaskedEdit
Imports System.Reflection
Imports Infragistics.Shared

#End Region ' Using directives

Partial Public Class UltraGridColumn
    Inherits Infragistics.Shared.KeyedSubObjectBase

#Region "ProportionalResize"

    ''' <summary>
    ''' Resets the ProportionalResize property to its default value.
    ''' </summary>
    <EditorBrowsable(EditorBrowsableState.Advanced)> _
    Public Sub ResetProportionalResize()
        Me.ProportionalResize = False
    End Sub

    Protected Function ShouldSerializeProportionalResize() As Boolean
        Return Me._proportionalResize
    End Function

#End Region ' ProportionalResize

#Region "LockedWidth"
    Protected Function ShouldSerializeLevel() As Boolean
        ' Only levels above 0 are serialized, so 0 is the default.
        Return Me._level > 0
    End Function
    ''' <summary>
    ''' Resets the Level property to its default value.
    ''' </summary>
    <EditorBrowsable(EditorBrowsableState.Advanced)> _
    Public Sub ResetLevel()
        ' This writes the field directly, so resetting Level raises no property change
        ' notification.
        Me._level = 0
    End Sub
    <LocalizedCategory("LC_Behavior"), _
    LocalizedDescription("LD_AppearanceCache_P_LockedWidth")> _
    Public Property LockedWidth() As Boolean
        Get
            Return Me._lockedWidth
        End Get
        Set(ByVal Value As Boolean)
            If Not Me._lockedWidth = Value Then
                Me._lockedWidth = Value
                Me.NotifyPropChange(PropertyIds.LockedWidth, Nothing)
            End If
        End Set
    End Property
    ''' <summary>
    ''' Resets the LockedWidth property to its default value.
    ''' </summary>
    <EditorBrowsable(EditorBrowsableState.Advanced)> _
    Public Sub ResetLockedWidth()
        Me.LockedWidth = False
    End Sub

    Protected Function ShouldSerializeLockedWidth() As Boolean
        Return Me._lockedWidth
    End Function

#End Region ' LockedWidth

#Region "MaskInput"

    ''' <summary>
    ''' Returns or sets the string used to restrict the format of 
    ''' data that can be entered in a cell.
    ''' </summary>
    <LocalizedCategory("LC_Mask"), _
    LocalizedDescription("LD_AppearanceCache_P_MaskInput"), _
    Localizable(True)> _
    Public Property MaskInput() As String
        Get
            Return Me.maskInputString
        End Get
        Set(ByVal Value As String)
            ' A new mask string invalidates the cached ParsedMask and the default editor, so
            ' both are rebuilt from the new value the next time they are used.
            If Not String.Equals(Me.maskInputString, Value) Then
                Me.maskInputString = Value
                Me.ClearCachedParsedMask()
                Me.DirtyDefaultEditor()
                Me.NotifyPropChange(PropertyIds.MaskInput, Nothing)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Sources are merged from most to least specific: the column, then the band override, then
    ''' the layout override. The column must belong to a band.
    ''' </summary>
    Friend Sub ResolveMaskLiteralsAppearance(ByRef appData As AppearanceData, ByRef propFlags As AppearancePropFlags)

        If Me.HasMaskLiteralsAppearance Then
            Me.MaskLiteralsAppearance.MergeData(appData, propFlags)
        End If

        If (Me.Band.HasOverride AndAlso _
            Me.Band.Override.HasMaskLiteralsAppearance) Then
            Me.Band.Override.MaskLiteralsAppearance.MergeData(appData, propFlags)
        End If

        If (Me.Band.Layout.HasOverride AndAlso _
            Me.Band.Layout.Override.HasMaskLiteralsAppearance) Then
            Me.Band.Layout.Override.MaskLiteralsAppearance.MergeData(appData, propFlags)
        End If

    End Sub

    <LocalizedDescription("LD_AppearanceCache_P_MaskLiteralsAppearance"), _
    DesignerSerializationVisibility(DesignerSerializationVisibility.Visible), _
    LocalizedCategory("LC_Appearance")> _
    Public Property MaskLiteralsAppearance() As Infragistics.Win.AppearanceBase
        Get
            ' The holder is created on first access and subscribed to
            ' SubObjectPropChangeHandler, so edits to the returned appearance reach
            ' OnSubObjectPropChanged.
            If (Nothing Is Me.maskListeralsAppearanceHolder) Then
                Me.maskListeralsAppearanceHolder = New AppearanceHolder
                AddHandler Me.maskListeralsAppearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
            End If

            ' The appearances collection is attached on every access because the layout may
            ' not have existed when the holder was created.
            If (Nothing Is Me.Layout = False) Then
                Me.maskListeralsAppearanceHolder.Collection = Me.Layout.Appearances
            End If

            Return Me.maskListeralsAppearanceHolder.Appearance
        End Get
        Set(ByVal Value As Infragistics.Win.AppearanceBase)
            ' The value is assigned when there is no holder yet, when the holder has no
            ' appearance, or when a different appearance object is passed in. The same object
            ' already in place raises no notification.
            If ((Nothing Is Me.maskListeralsAppearanceHolder) OrElse _
                (Me.maskListeralsAppearanceHolder.HasAppearance = False) OrElse _
                (Value IsNot Me.maskListeralsAppearanceHolder.Appearance)) Then

                If (Nothing Is Me.maskListeralsAppearanceHolder) Then
                    Me.maskListeralsAppearanceHolder = New AppearanceHolder
                    AddHandler Me.maskListeralsAppearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
                End If

                If (Nothing Is Me.Layout = False) Then
                    Me.maskListeralsAppearanceHolder.Collection = Me.Layout.Appearances
                End If

                Me.maskListeralsAppearanceHolder.Appearance = Value
                Me.NotifyPropChange(PropertyIds.MaskLiteralsAppearance)
            End If
        End Set
    End Property

    <Browsable(False), _
    DesignerSerializationVisibilityAttribute(DesignerSerializationVisibility.Hidden)> _
    Public ReadOnly Property HasMaskLiteralsAppearance() As Boolean
        Get
            Return ((Nothing Is Me.maskListeralsAppearanceHolder) = False AndAlso Me.maskListeralsAppearanceHolder.HasAppearance)
        End Get
    End Property

    Protected Function ShouldSerializeMaskLiteralsAppearance() As Boolean
        Return (Me.HasMaskLiteralsAppearance AndAlso Me.maskListeralsAppearanceHolder.ShouldSerialize())
    End Function

    <EditorBrowsable(EditorBrowsableState.Advanced)> _
    Public Sub ResetMaskListeralsAppearance()
        If Me.HasMaskLiteralsAppearance Then
            Me.maskListeralsAppearanceHolder.Reset()
            Me.NotifyPropChange(PropertyIds.MaskLiteralsAppearance)
        End If
    End Sub


    Protected Friend Function ShouldSerializeMaskInput() As Boolean
        Return (Nothing Is maskInputString = False)
    End Function

    ''' <summary>
    ''' Resets the MaskInput property to its default value.
    ''' </summary>
    <EditorBrowsable(EditorBrowsableState.Advanced)> _
    Public Sub ResetMaskInput()
        Me.MaskInput = Nothing
    End Sub

#End Region ' MaskInput

#Region "Nullable"
    <LocalizedCategory("LC_Data"), _
    LocalizedDescription("LD_AppearanceCache_P_Nullable")> _
    Public Property Nullable() As Nullable
        Get
            Return Me._nullable
        End Get
        Set(ByVal Value As Nullable)
            ' Undefined enum values are rejected before the comparison, so an invalid value
            ' throws even when it would be unchanged.
            If Not System.Enum.IsDefined(GetType(Nullable), Value) Then
                Throw New ArgumentException(SR.GetString("LE_ArgumentException_84"))
            End If
            If Not Me._nullable = Value Then
                Me._nullable = Value
                Me.NotifyPropChange(PropertyIds.Nullable, Nothing)
            End If
        End Set
    End Property
    Protected Function ShouldSerializeNullable() As Boolean

        Return Not Me._nullable = Infragistics.Win.UltraWinGrid.Nullable.Automatic
    End Function

    <EditorBrowsable(EditorBrowsableState.Advanced)> _
    Public Sub ResetNullable()
        Me.Nullable = Infragistics.Win.UltraWinGrid.Nullable.Automatic
    End Sub
    <Browsable(False), _
    DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    Public ReadOnly Property NullTextResolved() As String
        Get
            ' Null text resolves from the column, then the band override, then the layout
            ' override. Nothing means "not set" at each step, and an empty string ends the
            ' search when no source is set.
            If Me._nullText IsNot Nothing Then
                Return Me._nullText
            End If

            ' A column without a band, or a band without a layout, resolves to an empty string
            ' instead of throwing.
            If Me._band Is Nothing Then
                Return String.Empty
            End If

            If (Me._band.HasOverride AndAlso Me._band.Override.NullText IsNot Nothing) Then
                Return Me._band.Override.NullText
            End If


            If Me.Layout Is Nothing Then
                Return String.Empty
            End If

            If (Me.Layout.HasOverride AndAlso Me.Layout.Override.NullText IsNot Nothing) Then
                Return Me.Layout.Override.NullText
            End If

            Return String.Empty
        End Get
    End Property
#End Region ' Nullable

#Region "NullText"
    <LocalizedCategory("LC_Display"), _
    Localizable(True), _
    LocalizedDescription("LD_AppearanceCache_P_NullText")> _
    Public Property NullText() As String
        Get
            Return Me._nullText
        End Get
        Set(ByVal Value As String)
            If Not String.Equals(Me._nullText, Value) Then
                Me._nullText = Value
                Me.NotifyPropChange(PropertyIds.NullText)
            End If
        End Set
    End Property
    Protected Function ShouldSerializeNullText() As Boolean
        Return Not Me._nullText Is Nothing
    End Function

    Public Sub ResetNullText()
        Me.NullText = Nothing
    End Sub

#End Region ' NullText

#Region "Internal Mask Stuff"
    ''' <summary>
    ''' An empty mask string counts as no mask. ShouldSerializeMaskInput, however, still
    ''' serializes it because it is not Nothing.
    ''' </summary>
    Friend ReadOnly Property HasMask() As Boolean
        Get
            Return (Me.MaskInput IsNot Nothing AndAlso Me.MaskInput.Length > 0)
        End Get
    End Property

    ''' <summary>
    ''' The parsed mask is built lazily and cached until ClearCachedParsedMask runs. With no
    ''' mask, Nothing is returned and the cache is left as is.
    ''' </summary>
    Friend ReadOnly Property ParsedMask() As Infragistics.Win.UltraWinMaskedEdit.ParsedMask
        Get
            If Me.HasMask Then
                If Me._parsedMask Is Nothing Then
                    Me._parsedMask = New Infragistics.Win.UltraWinMaskedEdit.ParsedMask(Me.MaskInput)
                End If

                Return Me._parsedMask
            Else
                Return Nothing
            End If
        End Get
    End Property

    Friend Sub ClearCachedParsedMask()
        Me._parsedMask = Nothing
    End Sub

    Friend Function FormatWithMaskMode(ByVal text As String, ByVal maskMode As Infragistics.Win.UltraWinMaskedEdit.MaskMode) As String

        ' The mask is never applied to multi-line cells. Reading ParsedMask builds _parsedMask
        ' when a mask exists, so both null tests pass together.
        If _
            DefaultableBoolean.True <> Me.CellMultiLineResolved AndAlso _
            Me.HasMask AndAlso _
            Me.ParsedMask IsNot Nothing AndAlso _
            Me._parsedMask IsNot Nothing Then
            Dim indexOfFirstInvalidCharacter As Integer = 0

            Dim maskedText As String = Me.ParsedMask.ApplyMask(text, maskMode, Me.PromptChar, Me.PadChar, indexOfFirstInvalidCharacter)
            ' The masked text is used only when every input character was accepted. Otherwise
            ' the input is returned unchanged. When a mask applies, text must not be Nothing,
            ' because its Length is read here.
            If indexOfFirstInvalidCharacter = text.Length Then
                Return maskedText
            End If
        End If

        Return text
    End Function

#End Region ' Internal Mask Stuff

#Region "Mask Prompt and Pad Characters"

    ''' <summary>
    ''' Returns or sets the prompt character used as a placeholder 
    ''' when prompting for data in the active mask.
    ''' </summary>
    ''' <remarks>
    ''' <p class="body">The prompt character default is an underscore (_).</p>
    ''' </remarks>
    <LocalizedDescription("LD_AppearanceCache_P_PromptChar"), _
    LocalizedCategoryAttribute("LC_Mask")> _
    Public Property PromptChar() As Char
        Get
            Return Me._promptChar
        End Get
        Set(ByVal Value As Char)
            If Me._promptChar <> Value Then
                ' A NullChar is stored as a space, so the mask never receives a null prompt.
                ' The default is "_", as ShouldSerializePromptChar and ResetPromptChar show.
                If Value = ControlChars.NullChar Then
                    Value = " "c
                End If
                Me._promptChar = Value
                Me.NotifyPropChange(PropertyIds.PromptChar, Nothing)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Returns or sets the character used for padding when the mask is applied.
    ''' </summary>
    <LocalizedCategoryAttribute("LC_Mask"), _
    LocalizedDescription("LD_AppearanceCache_P_PadChar")> _
    Public Property PadChar() As Char
        Get
            Return Me._padChar
        End Get
        Set(ByVal Value As Char)
            If Me._padChar <> Value Then
                ' A NullChar is stored as a space, which is also the default pad character.
                If Value = ControlChars.NullChar Then
                    Value = " "c
                End If
                Me._padChar = Value
                Me.NotifyPropChange(PropertyIds.PadChar, Nothing)
            End If
        End Set
    End Property

#End Region ' Mask Prompt and Pad Characters

#Region "Serialization"

    Protected Function ShouldSerializePromptChar() As Boolean
        Return Me._promptChar <> "_"c
    End Function

    ''' <summary>
    ''' Resets the PromptChar property to its default value.
    ''' </summary>
    <EditorBrowsable(EditorBrowsableState.Advanced)> _
    Public Sub ResetPromptChar()
        Me.PromptChar = "_"c
    End Sub

    Protected Function ShouldSerializePadChar() As Boolean
        Return Me._padChar <> " "c
    End Function

    ''' <summary>
    ''' Resets the PadChar property to its default value.
    ''' </summary>
    <EditorBrowsable(EditorBrowsableState.Advanced)> _
    Public Sub ResetPadChar()
        Me.PadChar = " "c
    End Sub

#End Region ' Serialization

#Region "GroupByEvaluator"
    ''' <summary>
    ''' The IGroupByEvaluator associated with this column.
    ''' </summary>
    <Browsable(False)> _
    <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    Public Property GroupByEvaluator() As IGroupByEvaluator
        Get
            Return Me._groupByEvaluator
        End Get
        Set(ByVal Value As IGroupByEvaluator)
            ' Both version counters are bumped even when the evaluator is unchanged. The
            ' column must belong to a band when it is a group-by column.
            If Not Me._groupByEvaluator Is Value Then
                Me._groupByEvaluator = Value
            End If

            ' We need these calls to be in a valid hierarchy state,
            ' even if the property value is being set to the same value.
            ' Only increment the versions if this is a group-by column.
            If Me.IsGroupByColumn Then
                Me._band.BumpGroupByHierarchyVersion()
                Me._band.SortedColumns.BumpSortVersion()
            End If
        End Set
    End Property
#End Region ' GroupByEvaluator

#Region "Sorting"
    ''' <summary>
    ''' The Comparer object that will be used to compare values when sorting. If null, the default comparison is used.
    ''' </summary>
    <Browsable(False)> _
    <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    Public Property SortComparer() As IComparer
        Get
            Return Me.comparer
        End Get
        Set(ByVal Value As IComparer)
            ' The sort version is bumped even for the same comparer. Reading
            ' _band.SortedColumns requires the column to belong to a band.
            If Not Me.comparer Is Value Then
                Me.comparer = Value
            End If

            ' We need these calls to be in a valid hierarchy state,
            ' even if the property value is being set to the same value.
            If (Me._band.SortedColumns.Exists(Me.Key)) Then
                Me._band.SortedColumns.BumpSortVersion()
            End If
        End Set
    End Property
#End Region

#Region "SortIndicator"

    ''' <summary>
    ''' Returns or sets a member of the Infragistics.Win.UltraWinGrid.SortIndicator enumeration that indicates  
    ''' whether the column has a sort indicator appearing in its header and whether the elements in the column can be sorted.
    ''' </summary>
    <LocalizedDescription("LD_AppearanceCache_P_SortIndicator"), _
    LocalizedCategoryAttribute("LC_Behavior")> _
    Public Property SortIndicator() As SortIndicator
        Get
            Return Me._sortIndicator
        End Get
        Set(ByVal Value As SortIndicator)
            If Not System.Enum.IsDefined(GetType(SortIndicator), Value) Then
                Throw New ArgumentOutOfRangeException(SR.GetString("LE_ArgumentOutOfRangeException_85"))
            End If

            Dim owningBand As UltraGridBand = Me.Band

            ' With a band, the change goes through the band's sorted-column handling and
            ' passes whether the header click action resolves to SortSingle.
            If Not owningBand Is Nothing Then
                owningBand.SetSortedColumn(Me, Value, False, HeaderClickAction.SortSingle = owningBand.HeaderClickActionResolved)
            Else
                If (Me._sortIndicator <> Value AndAlso Infragistics.Win.UltraWinGrid.SortIndicator.Disabled = Value) Then
                    Me._sortIndicator = Value
                End If
            End If

        End Set
    End Property

    Friend Sub InternalSetSortIndicator(ByVal sortIdicator As Infragistics.Win.UltraWinGrid.SortIndicator)
        If Not System.Enum.IsDefined(GetType(SortIndicator), sortIdicator) Then
            Throw New ArgumentOutOfRangeException(SR.GetString("LE_ArgumentOutOfRangeException_85"))
        End If

        ' The sort version is bumped only when the band already has sorted columns, so
        ' unsorted bands are not invalidated.
        If Me._sortIndicator <> sortIdicator Then
            Me._sortIndicator = sortIdicator
            If Me.Band.HasSortedColumns Then
                Me.Band.SortedColumns.BumpSortVersion()
            End If
            Me.NotifyPropChange(PropertyIds.SortIndicator)
        End If
    End Sub

    Protected Function ShouldSerializeSortIndicator() As Boolean
        Return Me.SortIndicator = Infragistics.Win.UltraWinGrid.SortIndicator.Disabled
    End Function

    Private Function ShouldSerializeSortIndicatorInternal() As Boolean
        Return Me._sortIndicator <> Infragistics.Win.UltraWinGrid.SortIndicator.None
    End Function

    ''' <summary>
    ''' Resets the SortIndicator property to its default value.
    ''' </summary>
    <EditorBrowsable(EditorBrowsableState.Advanced)> _
    Public Sub ResetSortIndicator()
        ' Reset goes through InternalSetSortIndicator, which sets the field directly instead
        ' of calling the band's SetSortedColumn.
        Me.InternalSetSortIndicator(Infragistics.Win.UltraWinGrid.SortIndicator.None)
    End Sub

#End Region ' SortIndicator

#Region "Style"
    ''' <summary>
    ''' Returns or sets the control type used to create the editor for the cell. 
    ''' </summary>
    <LocalizedDescription("LD_AppearanceCache_P_Style"), _
    LocalizedCategoryAttribute("LC_Behavior")> _
    Public Property Style() As ColumnStyle
        Get
            Return Me._style
        End Get

        Set(ByVal Value As ColumnStyle)
            If Not System.Enum.IsDefined(GetType(ColumnStyle), Value) Then
                Throw New ArgumentException(SR.GetString("LE_ArgumentException_86"))
            End If

            If Me._style <> Value Then
                ' Check box styles are rejected when the layout's check editor cannot render
                ' this column's DataType. The test runs only when the column has a band and a
                ' layout, so a detached column accepts the style unchecked.
                If Infragistics.Win.UltraWinGrid.ColumnStyle.CheckBox = Value OrElse _
                   Infragistics.Win.UltraWinGrid.ColumnStyle.TriStateCheckBox = Value Then

                    If Not Band Is Nothing AndAlso _
                       Not Band.Layout Is Nothing AndAlso _
                       Not Band.Layout.CheckEditor.CanRenderType(DataType) Then
                        Throw New ArgumentException(SR.GetString("LER_ArgumentException_10"))
                    End If

                End If

                Me._style = Value
                ' Reset the default editor if the grid has already created it.
                '
                Me.DirtyDefaultEditor()

                Me.NotifyPropChange(PropertyIds.Style, Nothing)
            End If
        End Set
    End Property


    Protected Function ShouldSerializeStyle() As Boolean
        Return Me._style <> ColumnStyle.Default
    End Function

    ''' <summary>
    ''' Resets the Style property to its default value.
    ''' </summary>
    <EditorBrowsable(EditorBrowsableState.Advanced)> _
    Public Sub ResetStyle()
        Me.Style = ColumnStyle.Default
    End Sub
#End Region

#Region "TabStop"
    ''' <summary>
    ''' Determines whether the Tab key can be used to give focus to the cells in the column. 
    ''' </summary>
    <LocalizedCategory("LC_Behavior"), _
    LocalizedDescription("LD_AppearanceCache_P_TabStop")> _
    Public Property TabStop() As Boolean
        Get
            Return Me._tabStop
        End Get
        Set(ByVal Value As Boolean)

            If Me._tabStop <> Value Then
                Me._tabStop = Value
                Me.NotifyPropChange(PropertyIds.TabStop, Nothing)
            End If
        End Set
    End Property


    Protected Function ShouldSerializeTabStop() As Boolean
        ' TabStop defaults to True, so only False is serialized.
        Dim defaultValue As Boolean = True
        Return Me._tabStop <> defaultValue
    End Function

    ''' <summary>
    ''' Resets the TabStop property to its default value.
    ''' </summary>
    <EditorBrowsable(EditorBrowsableState.Advanced)> _
    Public Sub ResetTabStop()
        Me.TabStop = True
    End Sub
#End Region

#Region "VertScrollBar"
    <LocalizedDescription("LD_AppearanceCache_P_VertScrollBar"), _
    LocalizedCategory("LC_Appearance")> _
    Public Property VertScrollBar() As Boolean
        Get
            Return Me._vertScrollBar
        End Get
        Set(ByVal Value As Boolean)
            If Me._vertScrollBar <> Value Then
                Me._vertScrollBar = Value
                Me.NotifyPropChange(PropertyIds.VertScrollBar, Nothing)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Resets the VertScrollBar property to its default value.
    ''' </summary>
    <EditorBrowsable(EditorBrowsableState.Advanced)> _
    Public Sub ResetVertScrollBar()
        Me.VertScrollBar = False
    End Sub

    Protected Function ShouldSerializeVertScrollBar() As Boolean
        Return Me._vertScrollBar
    End Function
#End Region ' VertScrollBar

#Region "MinWidth"
    ''' <summary>
    ''' Returns or sets the minimum width of the column.
    ''' </summary>
    ''' <remarks>
    ''' <p class="body">A value of zero means that no minimum width is set.</p>
    ''' </remarks>
    <LocalizedDescription("LD_AppearanceCache_P_MinWidth"), _
    LocalizedCategory("LC_Behavior")> _
    Public Property MinWidth() As Integer
        Get
            Return Me.GetMinWidth()
        End Get
        Set(ByVal Value As Integer)
            If Me._minWidth <> Value Then
                ' A MaxWidth of 0 means "no maximum", so any minimum is allowed then.
                ' Otherwise a minimum above the maximum throws. For example, MaxWidth 100 and
                ' MinWidth 150 throws.
                If Value > Me.MaxWidth AndAlso Me.MaxWidth <> 0 Then
                    Throw New ArgumentOutOfRangeException(SR.GetString("LE_ArgumentOutOfRangeException_86"))
                End If

                If Me.Width < Value Then
                    ' The field is assigned before the adjustment below, so anything reached
                    ' from it reads the new minimum.
                    Me._minWidth = Value

                    ' A stored width of 0 is left alone. Columns in a group are re-adjusted
                    ' through the group instead.
                    If Me._width > 0 AndAlso Me._width < Me._minWidth Then
                        Me.Width = Me._minWidth
                    ElseIf Not Me.Group Is Nothing Then
                        Me.Group.AdjustAllColumnWidths(True, False, False, False, False, Me)
                    End If


                    ' Changing a width limit invalidates the layout's synchronized column
                    ' lists and the grid element.
                    If Me.Band IsNot Nothing AndAlso Me.Band.Layout IsNot Nothing Then
                        Me.Band.Layout.SynchronizedColListsDirty = True
                        Me.Band.Layout.DirtyGridElement()
                    End If
                End If
                Me._minWidth = Value
                Me.NotifyPropChange(PropertyIds.MinWidth, Nothing)
            End If
        End Set
    End Property


    Protected Function ShouldSerializeMinWidth() As Boolean
        Return Me._minWidth <> 0
    End Function

    ''' <summary>
    ''' Resets the MinWidth property to its default value.
    ''' </summary>
    <EditorBrowsable(EditorBrowsableState.Advanced)> _
    Public Sub ResetMinWidth()
        Me.MinWidth = 0
    End Sub

#End Region ' MinWidth

#Region "MaxWidth"
    ''' <summary>
    ''' Returns or sets the maximum width of the column.
    ''' </summary>
    ''' <remarks>
    ''' <p class="body">A value of zero means that no maximum width is set.</p>
    ''' </remarks>
    <LocalizedCategory("LC_Behavior"), _
    LocalizedDescription("LD_AppearanceCache_P_MaxWidth")> _
    Public Property MaxWidth() As Integer
        Get
            Return Me._maxWidth
        End Get
        Set(ByVal Value As Integer)
            If Me._maxWidth <> Value Then
                ' 0 always clears the maximum. Any other value below the current MinWidth
                ' throws.
                If Value <> 0 AndAlso Value < Me.MinWidth Then
                    Throw New ArgumentOutOfRangeException(SR.GetString("LE_ArgumentOutOfRangeException_87"))
                End If

                If Value <> 0 AndAlso Me.Width > Value Then
                    Me._maxWidth = Value

                    If Me._width > 0 AndAlso Me._width > Me._maxWidth Then
                        Me.Width = Me._maxWidth
                    ElseIf Not Me.Group Is Nothing Then
                        Me.Group.AdjustAllColumnWidths(True, False, False, False, False, Me)
                    End If

                    If Me.Band IsNot Nothing AndAlso Me.Band.Layout IsNot Nothing Then
                        Me.Band.Layout.SynchronizedColListsDirty = True
                        Me.Band.Layout.DirtyGridElement()
                    End If
                End If
                Me._maxWidth = Value

                Me.NotifyPropChange(PropertyIds.MaxWidth, Nothing)
            End If
        End Set
    End Property


    Protected Function ShouldSerializeMaxWidth() As Boolean
        Return Me._maxWidth <> 0
    End Function

    ''' <summary>
    ''' Resets the MaxWidth property to its default value.
    ''' </summary>
    <EditorBrowsable(EditorBrowsableState.Advanced)> _
    Public Sub ResetMaxWidth()
        Me.MaxWidth = 0
    End Sub

#End Region ' MaxWidth

#Region "CellMultiLine"

    <LocalizedCategory("LC_Behavior"), _
    LocalizedDescription("LD_AppearanceCache_P_CellMultiLine")> _
    Public Property CellMultiLine() As DefaultableBoolean
        Get
            Return Me._cellMultiLine
        End Get
        Set(ByVal Value As DefaultableBoolean)
            If Not System.Enum.IsDefined(GetType(DefaultableBoolean), Value) Then
                Throw New ArgumentException(SR.GetString("LE_ArgumentException_88"))

            End If
            If Me._cellMultiLine <> Value Then
                Me._cellMultiLine = Value
                Me.NotifyPropChange(PropertyIds.CellMultiLine, Nothing)
            End If
        End Set
    End Property

    Friend ReadOnly Property CellMultiLineResolved() As DefaultableBoolean
        Get
            ' Default defers to the band's resolved setting. True or False set on the column
            ' always wins.
            If Me._cellMultiLine = DefaultableBoolean.Default Then
                Return Me._band.CellMultiLineResolved
            End If
            Return Me._cellMultiLine
        End Get
    End Property

    Protected Function ShouldSerializeCellMultiLine() As Boolean
        Return Me._cellMultiLine <> DefaultableBoolean.Default
    End Function

    ''' <summary>
    ''' Resets the CellMultiLine property to its default value.
    ''' </summary>
    <EditorBrowsable(EditorBrowsableState.Advanced)> _
    Public Sub ResetCellMultiLine()
        Me.CellMultiLine = DefaultableBoolean.Default
    End Sub

#End Region ' CellMultiLine

#Region "OnSubObjectPropChanged"
    Protected Overrides Sub OnSubObjectPropChanged(ByVal propChange As PropChangeInfo)
        ' Header changes are tested first. A font change clears the band's cached header font
        ' heights and this column's font cache, because both depend on font size.
        If (propChange.Source Is Me.Header) Then
            ' We need to reset the font heights so they can be recalculated later.
            If (Not propChange.FindPropId(AppearancePropIds.FontData) Is Nothing) Then
                Me._band.ClearCachedHeaderFontHeights()
                Me.ClearFontCache()
            ElseIf (TypeOf propChange.PropId Is PropertyIds) Then
                Select Case CType(propChange.PropId, PropertyIds)
                    Case PropertyIds.Caption
                        Me.ClearFontCache()
                    Case PropertyIds.ExclusiveColScrollRegion
                        Me.Band.Layout.SynchronizedColListsDirty = True

                        ' We have to call DirtyMetrics on all col scroll regions, not 
                        ' just the active one, because the column may have been exclusive 
                        ' and now not exclusive, or vice versa. If it was exclusive
                        ' in one of the col scroll regions, it could be intersecting 
                        ' with the active one.
                        Me._band.Layout.GetColScrollRegions(False).DirtyMetrics()
                End Select
            End If

            Me.NotifyPropChange(PropertyIds.Header, propChange)
        ElseIf (propChange.Source Is Me._valuelist) Then
            Me.NotifyPropChange(PropertyIds.ValueList, propChange)
        ElseIf (Me.HasCellAppearance AndAlso propChange.Source Is Me.cellAppearanceHolder.RootAppearance) Then
            Me.Layout.BumpCellChildElementsCacheVersion()

            ' We need to reset the font heights so they can be recalculated later.
            Me._band.ClearCachedHeaderFontHeights()
            Me.ClearFontCache()

            Me.NotifyPropChange(PropertyIds.CellAppearance, propChange)
        ElseIf (Me.HasCellButtonAppearance AndAlso propChange.Source Is Me.cellButtonAppearanceHolder.RootAppearance) Then
            Me.Layout.BumpCellChildElementsCacheVersion()
            Me.NotifyPropChange(PropertyIds.CellButtonAppearance, propChange)
        ElseIf (Me.HasMaskLiteralsAppearance AndAlso propChange.Source Is Me.maskListeralsAppearanceHolder.RootAppearance) Then
            Me.NotifyPropChange(PropertyIds.MaskLiteralsAppearance, propChange)
        End If
    End Sub
#End Region ' OnSubObjectPropChanged

#Region "ResolveAppearance"
    Friend Sub ResolveAppearance(ByRef appData As AppearanceData, ByRef context As ResolveAppearanceContext)

        ' Headers take the header appearance and cells take the cell appearance. Once every
        ' property is resolved, the fallbacks below are skipped.
        If (context.ObjectType Is GetType(HeaderBase)) Then
            If (Nothing Is Me.Header = False) Then
                Me._header.Appearance.MergeData(appData, context.UnresolvedProps)
            End If
        ElseIf (Me.HasCellAppearance = True) Then
            Me.cellAppearanceHolder.Appearance.MergeData(appData, context.UnresolvedProps)
        End If

        If (context.UnresolvedProps = AppearancePropFlags.None) Then
            Return
        End If

        ' Header properties still unresolved fall back to the band and then to system colors:
        ' Control, WindowFrame and WindowText.
        If (context.ObjectType Is GetType(HeaderBase)) Then
            Me.Band.ResolveAppearance(appData, context)

            Me.Band.Layout.ResolveColors(appData, context, _
                SystemColors.Control, _
                SystemColors.WindowFrame, _
                SystemColors.WindowText, _
                False)
        Else
            ' is it contained in a group
            If Not (Me.Group Is Nothing) Then
                Me.Group.ResolveAppearance(appData, context)
            ElseIf (Not context.ObjectType Is Nothing AndAlso _
            context.ObjectType Is GetType(UltraGridCell) AndAlso _
            context.UnresolvedProps <> AppearancePropFlags.None AndAlso _
            context.IsCellOnly) Then

                Me.Band.ResolveAppearance(appData, context)
            End If

        End If

    End Sub
#End Region ' ResolveAppearance

#Region "Layout"

    <Browsable(False)> _
    Public ReadOnly Property Layout() As UltraGridLayout
        Get
            If Me._band IsNot Nothing Then
                Return Me._band.Layout
            Else
                Return Nothing
            End If
        End Get
    End Property

#End Region ' Layout

#Region "StyleResolved"

    Friend ReadOnly Property StyleResolved() As ColumnStyle
        Get
            ' A positive stored style is returned as set. Otherwise the style is inferred:
            ' first from the value list, then from the data type, and Edit is the final
            ' fallback.
            If Me._style > 0 Then
                Return Me._style
            End If

            ' Any value list makes the column a drop-down. Only a ValueList instance with the
            ' display style tested here becomes DropDownList.
            If Not Me.ValueList Is Nothing Then
                Dim list As ValueList = TryCast(Me.ValueList, ValueList)
                If Not list Is Nothing AndAlso CType(5, ValueListDisplayStyle) = list.DisplayStyle Then
                    Return ColumnStyle.DropDownList
                Else
                    Return ColumnStyle.DropDown
                End If
            End If

            If GetType(DateTime).Equals(Me.DataType) Then
                Return ColumnStyle.DropDownCalendar
            ElseIf GetType(Boolean).Equals(Me.DataType) Then
                Return ColumnStyle.CheckBox
            End If

            Return ColumnStyle.Edit
        End Get
    End Property

#End Region ' StyleResolved

#Region "GroupHeirarchyVersion"
    Friend Sub BumpGroupByHierarchyVersion()
        Me.GroupByHierarchyVersion += 1
    End Sub

    Friend Property GroupByHierarchyVersion() As Integer
        Get
            Return Me._groupByHierarchyVersion
        End Get
        Set(ByVal Value As Integer)
            ' Any change to the column's version also increments the band's version, so the
            ' band's counter never lags behind its columns. The column must belong to a band.
            If Value <> Me._groupByHierarchyVersion Then
                Me.Band.GroupByHierarchyVersion += 1
                Me._groupByHierarchyVersion = Value
            End If
        End Set
    End Property

#End Region ' GroupHeirarchyVersion

#Region "GetDisplayLevel"

    Friend Function GetDisplayLevel() As Integer
        ' The level is clamped to the band's displayed levels. For example, with 2 display
        ' levels a column at Level 3 shows on level 1. With 1 level or fewer, every column is
        ' on level 0.
        If Me._band.ActualColDisplayLevels > 1 Then
            Return Math.Min(CType(Me.Level, Integer), Me._band.ActualColDisplayLevels - 1)
        Else
            Return 0
        End If
    End Function

#End Region ' GetDisplayLevel

#Region "Properties"

    ' Property used for positions of header on the screen. A column header can
    ' be both FirstItem and LastItem if it is a child of a group. In which
    ' case it is both the LastItem in the previous level and the FirstItem
    ' in the next level.
    '
    Friend Property FirstItem() As Boolean
        Get
            Return Me.Header.FirstItem
        End Get
        Set(ByVal Value As Boolean)
            Me.Header.FirstItem = Value
        End Set
    End Property

    Friend Property LastItem() As Boolean
        Get
            Return Me.Header.LastItem
        End Get
        Set(ByVal Value As Boolean)
            Me.Header.LastItem = Value
        End Set
    End Property

    Friend Property FirstItemInLevel() As Boolean
        Get
            Return Me._firstItemInLevel
        End Get
        Set(ByVal Value As Boolean)
            Me._firstItemInLevel = Value
        End Set
    End Property

    Friend Property LastItemInLevel() As Boolean
        Get
            Return Me._lastItemInLevel
        End Get
        Set(ByVal Value As Boolean)
            Me._lastItemInLevel = Value
        End Set
    End Property

    Friend Property RelativeOrigin() As Integer
        Get
            Return Me._relativeOrigin
        End Get
        Set(ByVal Value As Integer)
            Me._relativeOrigin = Value
        End Set
    End Property

    Friend Sub SetWidthDuringDrag(ByVal nNewWidth As Integer)
        widthDuringDrag = nNewWidth
    End Sub

    Friend Function GetActualWidth() As Integer
        Return Me.GetActualWidth(False)
    End Function

    ''' <summary>
    ''' Returns the actual width in pixels, taking the Hidden property and 
    ''' a width set while the user drags into account.
    ''' </summary>
    ''' <param name="ignoreDraggingWidth">If True, a temporary width set while the user 
    ''' drags is disregarded.</param>
    Friend Function GetActualWidth(ByVal ignoreDraggingWidth As Boolean) As Integer
        ' Hidden is tested before the drag width, so a hidden column is always 0 wide, even in
        ' the middle of a drag.
        If (Me.Hidden) Then
            Return 0
        End If

        If (Me.widthDuringDrag > 0 AndAlso Not ignoreDraggingWidth) Then
            Return Me.widthDuringDrag
        End If

        Return Me.Width
    End Function

    ''' <summary>
    ''' The width of the column, including its band's row selector (if present).
    ''' </summary>
    Friend ReadOnly Property OverallWidth() As Integer
        Get
            Dim totalWidth As Integer = Me.GetActualWidth(False)

            ' The first item also carries the band's row selector, so its width includes that
            ' extent even when the column itself reports 0.
            If (Me.FirstItem) Then
                totalWidth += Me._band.RowSelectorExtent
            End If

            ' No point in expanding this beyond its parent group's limit
            '
            If (totalWidth < 1) Then
                Return 0
            End If

            ' The last item of a group in a multi-level band takes the rest of the group's
            ' width instead of its own. For example, a group OverallWidth of 300 with
            ' RelativeOrigin 120 gives 180.
            If Not Me._group Is Nothing AndAlso Me.LastItem AndAlso _
                Me._band.LevelCount > 1 Then
                ' limit width when in a child of a group
                totalWidth = Me._group.OverallWidth - Me.RelativeOrigin
            End If

            Return totalWidth
        End Get
    End Property

#End Region ' Properties

#Region "Methods"

    Friend Sub InternalAdjustLevel(ByVal nLevel As Short)
        Me.Level = nLevel
    End Sub

    Friend Function CanInitializeFrom(ByVal source As UltraGridColumn) As Boolean
        If source Is Nothing Then
            Return False
        End If

        ' Unbound columns without keys are matched by their relative position.
        '
        If (Not Me.IsBound) Then
            ' Unbound columns whose keys are both null or empty cannot be told apart by key,
            ' so they match only when their UnboundRelativePosition values are equal.
            If (Me.Key Is Nothing OrElse Me.Key.Length = 0) _
                AndAlso (source.Key Is Nothing OrElse source.Key.Length = 0) Then
                Return source.UnboundRelativePosition = Me.UnboundRelativePosition
            End If
        End If

        ' Otherwise keys match case-insensitively under the current culture, so "Name" and
        ' "NAME" initialize from each other.
        If (String.Compare(Me.Key, source.Key, True, CultureInfo.CurrentCulture) = 0) Then
            Return True
        End If

        Return False
    End Function

    Friend Function Clone(ByVal posChanged As PosChanged) As UltraGridColumn
        ' A column that already carries clone data is itself a clone, and cloning it again
        ' throws.
        If (Nothing Is Me._cloneData = False) Then
            Throw New InvalidOperationException(SR.GetString("LE_InvalidOperationException_89"))
        End If

        ' MemberwiseClone copies references only. The header is therefore cloned separately
        ' and bound to the new column, so the two columns never share one header.
        Dim column As UltraGridColumn = CType(Me.MemberwiseClone, UltraGridColumn)

        ' Editors cached for the original column do not belong to the clone
        column._editorOwnerInfo = Nothing

        column._header = Me.Header.Clone()
        column._header.InitColumn(column)

        ' The clone records its source and the source's width, visible position, group and
        ' level at the time of cloning, together with the caller's posChanged value.
        column._cloneData = New ColumnCloneData()
        column.CloneData.posChanged = posChanged
        column.CloneData.clonedFromCol = Me
        column.CloneData.width = Me.Width
        column.CloneData.visiblePosition = Me.Header.VisiblePosition
        column.CloneData.group = Me.Group
        column.CloneData.level = Me.Level

        Return column
    End Function

    Friend ReadOnly Property IsColumnStyleDropDown() As Boolean
        Get
            Dim resolvedStyle As ColumnStyle = Me.StyleResolved
            Return resolvedStyle = ColumnStyle.DropDown OrElse _
                resolvedStyle = ColumnStyle.DropDownList OrElse _
                resolvedStyle = ColumnStyle.DropDownValidate OrElse _
                resolvedStyle = ColumnStyle.DropDownCalendar
        End Get
    End Property

    Friend ReadOnly Property IsColumnStyleEditButton() As Boolean
        Get
            Return ColumnStyle.EditButton = Me.StyleResolved
        End Get
    End Property

    Friend ReadOnly Property IsColumnStyleCheckBox() As Boolean
        Get
            Return ColumnStyle.CheckBox = Me.StyleResolved OrElse ColumnStyle.TriStateCheckBox = Me.StyleResolved
        End Get
    End Property

    Friend ReadOnly Property IsColumnStyleButton() As Boolean
        Get
            Return ColumnStyle.Button = Me.StyleResolved
        End Get
    End Property

    Friend ReadOnly Property IsCellMultiLine() As Boolean
        Get
            ' This is the same resolution as CellMultiLineResolved, reduced to a Boolean that
            ' is true only for True.
            If Me._cellMultiLine <> DefaultableBoolean.Default Then
                Return Me._cellMultiLine = DefaultableBoolean.True
            End If
            Return Me._band.CellMultiLineResolved = DefaultableBoolean.True
        End Get
    End Property

#End Region ' Methods

#Region "CalculateHeaderRect"

    ''' <summary>
    ''' Returns the rectangle in the header that is used for painting.
    ''' This isn't neccessarily the entire header since there can be
    ''' overlapping areas.
    ''' </summary>
    Friend Sub CalculateHeaderRect(ByRef rcHeader As Rectangle, ByRef prcFixedHeaders As Rectangle)

        rcHeader.X = 0
        rcHeader.Y = 0

        rcHeader.Height = Me.Band.GetColumnHeaderHeight()

        If (Me.Group IsNot Nothing AndAlso Me.LastItemInLevel) Then
            ' We are the last item in a group, so adjust our 
            ' width to include collapsed columns
            '
            Dim rectGroupHeader As Rectangle = New Rectangle(0, 0, 0, 0)

            Me.Group.CalculateHeaderRect(rectGroupHeader, prcFixedHeaders)

            ' Grab the amount by which we are offset so we won't include overlap.
            ' 
            Dim nRelativeOrigin As Integer = Me.RelativeOrigin

            ' The last item in a group level stretches to the group's right edge. For example,
            ' a group header 300 wide and a RelativeOrigin of 120 give 180, whatever this
            ' column's own width is.
            rcHeader.Width = rectGroupHeader.Width - nRelativeOrigin

        Else

            ' We are not a part of a group or not the last item, so the width
            ' of our header is simply our OverallWidth
            '
            rcHeader.Width = Me.OverallWidth

        End If

        Dim nLevel As Short = CType(Me.Band.LevelCount, Short)

        If nLevel > 1 AndAlso (Me.Band.GroupsDisplayed AndAlso Me.Band.ColHeadersVisibleResolved) Then
            ' Groups are displayed for this band, so our height and vertical 
            ' position depend on our level.  
            '
            Dim nHeaderLevel As Integer = Me.Level

            ' Rows are split evenly by level, using rcHeader.Bottom (which equals Height here
            ' because Y was set to 0). For example, a height of 62 with 3 levels gives 62 \ 3
            ' = 20 per level. Level 1 gets Y = 20 and Height = 20. The last level, 2, gets Y =
            ' 40 and Height = 62 - 40 = 22, so it absorbs the remainder of the integer
            ' division.
            Dim headerLevelHeight As Integer = rcHeader.Bottom \ nLevel

            ' We'll layout the headers for a group starting at the top and 
            ' working our way down. 
            '
            rcHeader.Y = headerLevelHeight * nHeaderLevel

            rcHeader.Height -= headerLevelHeight * nHeaderLevel

            ' Only levels above the last are trimmed to one level's height. The last level
            ' keeps everything below its Y.
            If (nHeaderLevel < nLevel - 1) Then
                rcHeader.Height = headerLevelHeight
            End If

        End If

        Me.AlignHeaderInFixedHeaderArea(rcHeader, prcFixedHeaders)
    End Sub


    Private Sub AlignHeaderInFixedHeaderArea(ByRef headerRect As Rectangle, ByRef fixedHeaders As Rectangle)
        Dim totalHeaderHeight As Integer = Me.Band.GetTotalHeaderHeight()

        ' Example: a fixed header area 50 high and a total header height of 40 move this
        ' header down by 10, so the child headers line up with the bottom of the taller area.
        If (fixedHeaders.Height > totalHeaderHeight) Then
            'Since we are the first header, our y origin should be adjusted in
            'the case where the band header is taller than the level count *
            'the header height. Otherwise, the child headers may be shorter than
            'the parent header.
            '
            headerRect.Offset(0, fixedHeaders.Height - totalHeaderHeight)

        End If
    End Sub

#End Region ' CalculateHeaderRect

#Region "ActivationResolved"
    Friend ReadOnly Property ActivationResolved() As Activation
        Get
            ' the activation of the column cannot be more strict than the 
            ' activation of the grid
            Dim gridActivation As Activation
            ' A disabled grid still resolves to an editable or activate-only state at design
            ' time, so the designer can work with its cells.
            If (Me.Band.Layout.Grid.Enabled OrElse Me.Band.Layout.Grid.DesignMode) Then

                If (DefaultableBoolean.True = Me.Band.AllowUpdateResolved) Then
                    gridActivation = Activation.AllowEdit
                Else
                    gridActivation = Activation.ActivateOnly
                End If
            Else
                gridActivation = Activation.Disabled
            End If

            ' The larger underlying value wins. This relies on the Activation members being
            ' ordered from least to most restrictive, so the grid's setting acts as a floor on
            ' the column's.
            Return CType(Math.Max(CInt(Me.CellActivation), CInt(gridActivation)), Activation)
        End Get
    End Property

#End Region ' ActivationResolved

    ' Used by the row resizer routine to determine whether or not
    ' this column should be sized as part of the row resizing
    ' operation.
    '
    Friend Function IsWidthFixed( _
        ByVal byMouse As Boolean, _
        ByVal duringGroupResize As Boolean, _
        ByVal fixedColumn As UltraGridColumn) As Boolean

        ' In design mode a column is never treated as fixed. This test comes first, so it
        ' overrides Hidden and fixedColumn.
        If (Not Me.Band.Layout.Grid Is Nothing) Then
            If (Me.Band.Layout.Grid.DesignMode) Then
                Return False
            End If
        End If

        If (Me.Hidden) Then
            Return True
        End If

        If (Me Is fixedColumn) Then
            Return True
        End If

        ' For mouse sizing, a column is fixed when the band forbids column sizing or
        ' LockedWidth is set. For other resizing, only hidden columns and fixedColumn are
        ' fixed.
        If (byMouse AndAlso Me.Band.AllowColSizingResolved = AllowColSizing.None) Then
            Return True
        End If

        If (byMouse) Then
            ' A column sized by the mouse is fixed only when LockedWidth is set.
            If (Not Me.LockedWidth) Then
                Return False
            End If

            Return True

        End If

        Return False
    End Function

    ' This method should just call the column's or the group's GetWidth
    ' method
    '		
    Friend Sub GetColumnWidthRange( _
        ByVal byMouse As Boolean, _
        ByVal adjustGroupWidthAlso As Boolean, _
        ByRef minimumWidth As Integer, _
        ByRef maximumWidth As Integer)

        ' A fixed column reports a zero-width range: its minimum and maximum both equal its
        ' current actual width.
        If Me.IsWidthFixed(byMouse, False, Nothing) Then
            maximumWidth = Me.GetActualWidth()
            minimumWidth = maximumWidth
            Return
        End If

        ' Columns in a group take their range from the group. Only columns outside a group use
        ' their own MinWidthActual and MaxWidthActual.
        If Not Me.Group Is Nothing Then
            Me.Group.GetColumnWidthRange(byMouse, adjustGroupWidthAlso, _
                Me, minimumWidth, maximumWidth)
            Return
        End If

        minimumWidth = Me.MinWidthActual
        maximumWidth = Me.MaxWidthActual
        Return

    End Sub

End Class ' UltraGridColumn
