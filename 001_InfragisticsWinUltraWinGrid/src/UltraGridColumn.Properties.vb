#Region " Imports "

Imports System.ComponentModel
Imports System.Globalization
Imports Infragistics.Shared

#End Region ' Imports

''' <summary>
''' Represents a column of a band in the grid.
''' </summary>
Partial Public Class UltraGridColumn
    Inherits Infragistics.Shared.KeyedSubObjectBase
    Implements System.Runtime.Serialization.ISerializable, IValueListsCollectionProvider

#Region "Private Member Variables"

#End Region

#Region "Main Properties"

    ''' <summary>
    ''' Indicates whether the column is read-only.
    ''' </summary>
    <Browsable(False)> _
    Public ReadOnly Property IsReadOnly() As Boolean
        Get
            ' A read-only band makes every column read-only. Otherwise only a bound column
            ' whose descriptor is read-only is, so an unbound column is never read-only here.
            If Me.Band.IsReadOnly Then
                Return True
            End If

            Return Me.IsBound AndAlso Me.PropertyDescriptor.IsReadOnly
        End Get
    End Property

    ''' <summary>
    ''' Returns the <see cref="UltraGridGroup"/> object to which this object belongs.
    ''' </summary>
    <Browsable(False), _
    LocalizedDescription("LD_AppearanceCache_P_Group"), _
    DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    Public Property Group() As UltraGridGroup
        Get
            Return Me._group
        End Get
        Set(ByVal Value As UltraGridGroup)
            ' SetGroup is called only for a different group, and the column's current level is
            ' passed along unchanged.
            If Value IsNot Me.Group Then
                Me.SetGroup(Value, -1, Me._level)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Indicates whether the column is bound to a data source.
    ''' </summary>
    <Browsable(False), _
    DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    Public ReadOnly Property IsBound() As Boolean
        Get
            Return Me.bound
        End Get
    End Property

    ''' <summary>
    ''' The key for this member of the collection
    ''' </summary>
    ''' <remarks>
    ''' <p class="body">For a bound column the key is the name of the underlying property and cannot be changed on the display or print layout.</p>
    ''' </remarks>
    <LocalizedCategory("LC_Default"), _
    LocalizedDescription("LD_AppearanceCache_P_Key"), _
    MergableProperty(False), _
    DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    Public Overrides Property Key() As String
        Get
            ' A bound column reports its property name whenever a descriptor is set;
            ' MyBase.Key is only the fallback.
            If Me.IsBound AndAlso Not Me._propertyDescriptor Is Nothing Then
                Return Me._propertyDescriptor.Name
            End If

            Return MyBase.Key
        End Get
        Set(ByVal Value As String)
            ' Renaming a bound column is refused only on the display and print layouts.
            ' Elsewhere MyBase.Key changes, but the getter keeps returning the property name.
            If Me.IsBound AndAlso _
                Not Me._band Is Nothing AndAlso _
                Not Me._band.Layout Is Nothing Then
                If (Me._band.Layout.IsDisplayLayout OrElse _
                    Me._band.Layout.IsPrintLayout) Then
                    Throw New NotSupportedException(SR.GetString("LE_NotSupportedException_71"))
                End If
            End If

            ' The comparison uses the reported key, so setting a bound column to its own
            ' property name does nothing.
            If Not Me.Key.Equals(Value) Then

                MyBase.Key = Value

                MyBase.NotifyPropChange(PropertyIds.Key, Nothing)
            End If

        End Set
    End Property

    ''' <summary>
    ''' Returns a boolean indicating whether the Key property should be serialized.
    ''' </summary>
    ''' <returns>A boolean indicating whether the Key property should be serialized.</returns>
    Public Overrides Function ShouldSerializeKey() As Boolean

        ' A bound column's key comes from the data source and is never written; an empty key
        ' is not written either.
        If Me.bound Then
            Return False
        End If

        Return Me.Key.Length > 0
    End Function

    ''' <summary>
    ''' Resets the Key to an empty string if the column is not bound.
    ''' </summary>
    <EditorBrowsable(EditorBrowsableState.Advanced)> _
    Public Overrides Sub ResetKey()
        If Not Me.IsBound Then
            MyBase.Key = String.Empty
        End If
    End Sub
#End Region

#Region "Activation"

    ''' <summary>
    ''' Gets/Sets cell activation for all cells in this column.
    ''' </summary>
    <LocalizedCategory("LC_Behavior"), _
    LocalizedDescription("LD_AppearanceCache_P_CellActivation")> _
    Public Property CellActivation() As Activation
        Get
            Return Me.activation
        End Get
        Set(ByVal Value As Activation)
            ' Enum.IsDefined rejects integers cast to the enum that match no named member. The
            ' other enum-typed properties below use the same check.
            If Not System.Enum.IsDefined(GetType(Activation), Value) Then
                Throw New ArgumentException(SR.GetString("LE_ArgumentException_32"))
            End If

            If Me.activation <> Value Then
                Me.activation = Value
                MyBase.NotifyPropChange(PropertyIds.Activation, Nothing)
            End If
        End Set
    End Property

    ''' <summary>
    ''' AllowEdit is the default, matching ResetCellActivation.
    ''' </summary>
    Protected Function ShouldSerializeCellActivation() As Boolean
        Return Me.activation <> Activation.AllowEdit
    End Function

    ''' <summary>
    ''' Resets the CellActivation property to AllowEdit.
    ''' </summary>
    <EditorBrowsable(EditorBrowsableState.Advanced)> _
    Public Sub ResetCellActivation()
        Me.CellActivation = Activation.AllowEdit
    End Sub

#End Region

#Region "Appearance"

    ''' <summary>
    ''' Gets/Sets the appearance of the cells in this column.
    ''' </summary>
    <LocalizedCategory("LC_Appearance"), _
    DesignerSerializationVisibility(DesignerSerializationVisibility.Visible), _
    LocalizedDescription("LD_AppearanceCache_P_CellAppearance")> _
    Public Property CellAppearance() As AppearanceBase
        Get

            ' The holder is created on first read, so reading CellAppearance allocates one;
            ' HasCellAppearance tests without creating it. The handler is attached only at
            ' creation, so it is never hooked twice.
            If Me.cellAppearanceHolder Is Nothing Then
                Me.cellAppearanceHolder = New AppearanceHolder()
                AddHandler Me.cellAppearanceHolder.SubObjectPropChanged, MyBase.SubObjectPropChangeHandler
            End If

            ' The holder is re-pointed at the layout's collection on every access, since
            ' Layout may be Nothing when the holder is first created.
            If Not Me.Layout Is Nothing Then
                Me.cellAppearanceHolder.Collection = Me.Layout.Appearances
            End If

            Return Me.cellAppearanceHolder.Appearance
        End Get

        Set(ByVal Value As AppearanceBase)

            ' While the holder has no appearance yet, any assignment goes through and
            ' notifies.
            If Me.cellAppearanceHolder Is Nothing OrElse _
                Not Me.cellAppearanceHolder.HasAppearance OrElse _
                Value IsNot Me.cellAppearanceHolder.Appearance Then

                If Me.cellAppearanceHolder Is Nothing Then
                    Me.cellAppearanceHolder = New AppearanceHolder()
                    AddHandler Me.cellAppearanceHolder.SubObjectPropChanged, MyBase.SubObjectPropChangeHandler
                End If

                If Not Me.Layout Is Nothing Then
                    Me.cellAppearanceHolder.Collection = Me.Layout.Appearances
                End If

                Me.cellAppearanceHolder.Appearance = Value

                MyBase.NotifyPropChange(PropertyIds.CellAppearance)
            End If

        End Set
    End Property

    ''' <summary>
    ''' Gets/Sets the appearance of the cell buttons in this column.
    ''' </summary>
    <LocalizedDescription("LD_AppearanceCache_P_CellButtonAppearance"), _
    LocalizedCategory("LC_Appearance"), _
    DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)> _
    Public Property CellButtonAppearance() As AppearanceBase
        Get

            ' Uses the same lazy creation and re-pointing as CellAppearance.
            If Me.cellButtonAppearanceHolder Is Nothing Then
                Me.cellButtonAppearanceHolder = New AppearanceHolder()
                AddHandler Me.cellButtonAppearanceHolder.SubObjectPropChanged, MyBase.SubObjectPropChangeHandler
            End If

            If Not Me.Layout Is Nothing Then
                Me.cellButtonAppearanceHolder.Collection = Me.Layout.Appearances
            End If

            Return Me.cellButtonAppearanceHolder.Appearance
        End Get

        Set(ByVal Value As AppearanceBase)

            If Me.cellButtonAppearanceHolder Is Nothing OrElse _
                Not Me.cellButtonAppearanceHolder.HasAppearance OrElse _
                Value IsNot Me.cellButtonAppearanceHolder.Appearance Then

                If Me.cellButtonAppearanceHolder Is Nothing Then
                    Me.cellButtonAppearanceHolder = New AppearanceHolder()
                    AddHandler Me.cellButtonAppearanceHolder.SubObjectPropChanged, MyBase.SubObjectPropChangeHandler
                End If

                If Not Me.Layout Is Nothing Then
                    Me.cellButtonAppearanceHolder.Collection = Me.Layout.Appearances
                End If

                Me.cellButtonAppearanceHolder.Appearance = Value

                MyBase.NotifyPropChange(PropertyIds.CellButtonAppearance)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Returns true/false whether the object has an <see cref="CellButtonAppearance"></see> object allocated to it.
    ''' </summary>
    <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), _
    Browsable(False)> _
    Public ReadOnly Property HasCellButtonAppearance() As Boolean
        Get
            Return (Not Me.cellButtonAppearanceHolder Is Nothing AndAlso Me.cellButtonAppearanceHolder.HasAppearance)
        End Get
    End Property

    Protected Function ShouldSerializeCellButtonAppearance() As Boolean
        Return Me.HasCellButtonAppearance AndAlso Me.cellButtonAppearanceHolder.ShouldSerialize()
    End Function

    ''' <summary>
    ''' Resets the CellButtonAppearance to its default state.
    ''' </summary>
    <EditorBrowsable(EditorBrowsableState.Advanced)> _
    Public Sub ResetCellButtonAppearance()
        If Me.HasCellButtonAppearance Then
            Me.cellButtonAppearanceHolder.Reset()
            MyBase.NotifyPropChange(PropertyIds.CellButtonAppearance)
        End If
    End Sub

    Friend Sub ResolveCellButtonAppearance(ByRef appData As AppearanceData, ByRef flags As AppearancePropFlags)
        ' Merges from the most specific source to the least: column, then band override, then
        ' layout override. Band and Band.Layout must both be set; neither is checked.
        If Me.HasCellButtonAppearance Then
            Me.CellButtonAppearance.MergeData(appData, flags)
        End If

        If Me.Band.HasOverride AndAlso Me.Band.Override.HasCellButtonAppearance Then
            Me.Band.Override.CellButtonAppearance.MergeData(appData, flags)
        End If

        If Me.Band.Layout.HasOverride AndAlso Me.Band.Layout.Override.HasCellButtonAppearance Then
            Me.Band.Layout.Override.CellButtonAppearance.MergeData(appData, flags)
        End If
    End Sub

#End Region

#Region "ValueList"

    ''' <summary>
    ''' Gets/Sets the value list used by this column.
    ''' </summary>
    <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), _
    LocalizedCategory("LC_Behavior"), _
    LocalizedDescription("LD_AppearanceCache_P_ValueList"), _
    Editor(GetType(Infragistics.Win.ValueListEditor), GetType(System.Drawing.Design.UITypeEditor)), _
    TypeConverter(GetType(Infragistics.Win.IValueListTypeConverter))> _
    Public Property ValueList() As IValueList
        Get
            If Not Me._valuelist Is Nothing Then

                Dim control As System.Windows.Forms.Control = TryCast(Me._valuelist, System.Windows.Forms.Control)

                If Not control Is Nothing AndAlso _
                    control.IsDisposed = True Then

                    ' This assignment goes through the setter with all its side effects, so
                    ' merely reading ValueList can end an edit and raise a ValueList change.
                    Me.ValueList = Nothing

                    Return Nothing
                Else

                    Return Me._valuelist

                End If

            ElseIf Me.valueListId <> 0 AndAlso _
                Not Me._band Is Nothing AndAlso Not Me._band.Layout Is Nothing Then
                ' A list known only by internal id or by control name is resolved on the first
                ' read once the band has a layout.
                Me._valuelist = Me._band.Layout.ValueLists.GetValueListFromInternalID(Me.valueListId)
                Me.DirtyDefaultEditor()
            ElseIf Not Me.valueListControlName Is Nothing Then
                Me._valuelist = FindDropDownFromName(Me.valueListControlName)
                Me.DirtyDefaultEditor()
            End If

            ' This is also reached when an id was set but the band had no layout yet; the id
            ' is then discarded unresolved. After any lookup, found or not, nothing is retried
            ' and HasValueList reflects only the field.
            Me.valueListId = 0
            Me.valueListControlName = Nothing
            Return Me._valuelist
        End Get
        Set(ByVal Value As IValueList)
            ' Reassigning the same instance returns early, with no edit-mode exit and no
            ' notification.
            If Me._valuelist Is Value Then
                Return
            End If

            ' verify that the value list's appearances collection is the
            ' same as the one of the layout it is being assigned to
            If Not Value Is Nothing AndAlso TypeOf Value Is ValueList Then

                Dim assignedList As ValueList = DirectCast(Value, ValueList)

                ' A list with no appearances, or with disposed ones, adopts the layout's
                ' collection. A list holding a different collection is rejected. With no
                ' layout yet, no check is made.
                If Not Me.Layout Is Nothing Then
                    If assignedList.Appearances Is Nothing OrElse assignedList.Appearances.Disposed = True Then

                        assignedList.InitAppearances(Me.Band.Layout.Appearances)

                    ElseIf assignedList.Appearances IsNot Me._band.Layout.Appearances Then

                        Throw New ArgumentException(SR.GetString("LE_ArgumentException_72"), SR.GetString("LE_ArgumentException_312"))

                    End If
                End If
            End If

            ' Editing on the active cell of this column ends before its list is replaced.
            If Not Me.Layout Is Nothing AndAlso _
                Not Me.Layout.ActiveCell Is Nothing AndAlso _
                Me.Layout.ActiveCell.IsInEditMode AndAlso _
                Me Is Me.Layout.ActiveCell.Column Then
                Me.Layout.ActiveCell.ExitEditMode(False, True)
            End If

            Dim newValueList As ValueList = TryCast(Value, ValueList)

            ' The old list's handler must be removed before the field is overwritten, because
            ' the reference is gone afterwards.
            If Not Me._valuelist Is Nothing AndAlso TypeOf Me._valuelist Is ValueList Then
                RemoveHandler DirectCast(Me._valuelist, ValueList).SubObjectPropChanged, MyBase.SubObjectPropChangeHandler
            End If

            Me._valuelist = Value

            If Not newValueList Is Nothing Then
                AddHandler newValueList.SubObjectPropChanged, MyBase.SubObjectPropChangeHandler
            End If

            ' The default editor is marked for rebuild, as DataType's setter also does when it
            ' changes.
            Me.DirtyDefaultEditor()

            MyBase.NotifyPropChange(PropertyIds.ValueList, Nothing)

        End Set
    End Property

    Protected Function ShouldSerializeValueList() As Boolean
        Return Me.HasValueList
    End Function

    ''' <summary>
    ''' Resets the valuelist property. (see also ValueList property)
    ''' </summary>
    <EditorBrowsable(EditorBrowsableState.Advanced)> _
    Public Sub ResetValueList()
        If TypeOf Me._valuelist Is ValueList Then
            RemoveHandler DirectCast(Me._valuelist, ValueList).SubObjectPropChanged, MyBase.SubObjectPropChangeHandler
        End If

        Me._valuelist = Nothing
        Me.valueListId = 0
        Me.valueListControlName = Nothing

        Me.DirtyDefaultEditor()
    End Sub

    Friend ReadOnly Property HasValueList() As Boolean
        Get
            ' A pending id or control name counts as having a list, so it is still serialized
            ' before it has been resolved.
            Return Not Me._valuelist Is Nothing OrElse Me.valueListId <> 0 OrElse (Not Nothing Is Me.valueListControlName)
        End Get
    End Property

#End Region

#Region "Cell Appearance"

    ''' <summary>
    ''' Returns true/false whether the object has an <see cref="CellAppearance"></see> object allocated to it.
    ''' </summary>
    <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), _
    Browsable(False)> _
    Public ReadOnly Property HasCellAppearance() As Boolean
        Get
            Return Not Me.cellAppearanceHolder Is Nothing AndAlso Me.cellAppearanceHolder.HasAppearance

        End Get
    End Property

    Protected Function ShouldSerializeCellAppearance() As Boolean
        Return Me.HasCellAppearance AndAlso Me.cellAppearanceHolder.ShouldSerialize()
    End Function

    ''' <summary>
    ''' Resets the CellAppearance to its default state.
    ''' </summary>
    <EditorBrowsable(EditorBrowsableState.Advanced)> _
    Public Sub ResetCellAppearance()
        If Me.HasCellAppearance Then

            Me.cellAppearanceHolder.Reset()

            MyBase.NotifyPropChange(PropertyIds.CellAppearance)
        End If
    End Sub

#End Region

#Region "Datasource Bound Properties"

#Region "AutoEdit"
    ''' <summary>
    ''' Gets/Sets whether automatic editing is enabled for this column.
    ''' </summary>
    <LocalizedCategory("LC_Behavior"), _
    LocalizedDescription("LD_AppearanceCache_P_AutoEdit")> _
    Public Property AutoEdit() As Boolean
        Get
            Return Me._autoEdit
        End Get
        Set(ByVal Value As Boolean)

            If Me._autoEdit <> Value Then
                Me._autoEdit = Value
                MyBase.NotifyPropChange(PropertyIds.AutoEdit, Nothing)

            End If

        End Set
    End Property

    Protected Function ShouldSerializeAutoEdit() As Boolean
        ' True is the default, so only False is written.
        Dim defaultVal As Boolean = True
        Return Me._autoEdit <> defaultVal
    End Function

    ''' <summary>
    ''' Resets the AutoEdit property
    ''' </summary>
    <EditorBrowsable(EditorBrowsableState.Advanced)> _
    Public Sub ResetAutoEdit()
        ' Writes the field directly, so unlike the other Reset methods it raises no change
        ' notification.
        Me._autoEdit = True
    End Sub

#End Region
#Region "MinDate, MaxDate"

    ''' <summary>
    ''' Resets the MinDate to its default. (see also MinDate property)
    ''' </summary>
    <EditorBrowsable(EditorBrowsableState.Advanced)> _
    Public Sub ResetMinDate()
        ' MinDate and MinValue share one field, so this clears MinValue as well.
        Me.ResetMinValue()
    End Sub

    ''' <summary>
    ''' Resets the MaxDate to its default. (see also MaxDate property)
    ''' </summary>
    <EditorBrowsable(EditorBrowsableState.Advanced)> _
    Public Sub ResetMaxDate()
        Me.ResetMaxValue()
    End Sub

    ' Without a Date in MinValue/MaxValue, MinDate and MaxDate read the range of the current calendar.
    Private Sub SetMinDateMaxDateDefault(ByRef minDateDefault As Date, ByRef maxDateDefault As Date)
        Dim cal As Calendar = CultureInfo.CurrentCulture.Calendar
        minDateDefault = cal.MinSupportedDateTime
        maxDateDefault = cal.MaxSupportedDateTime
    End Sub

    ''' <summary>
    ''' Gets or sets the minimum date for the column. (This is a subset of MinValue, included for compatibility)
    ''' </summary>
    <Obsolete("Use MinValue property instead", False), _
    EditorBrowsable(EditorBrowsableState.Never), _
    DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), _
    Browsable(False)> _
    Public Property MinDate() As Date
        Get

            ' A MinValue that is not a Date, such as Nothing or a number, reads as the
            ' computed default rather than failing.
            Dim minDateDefault, maxDateDefault As Date
            Me.SetMinDateMaxDateDefault(minDateDefault, maxDateDefault)

            If TypeOf Me._minValue Is Date Then
                Return CType(Me._minValue, Date)
            Else
                Return minDateDefault
            End If

        End Get

        Set(ByVal Value As Date)
            ' A Date never equals a non-Date boxed field, so the first assignment over a
            ' non-Date value always goes through.
            If Value.Equals(Me._minValue) = False Then
                ' A minimum later than the current MaxDate, or its default, throws. When
                ' moving both bounds upward, set MaxDate first.
                If Value.CompareTo(Me.MaxDate) > 0 Then
                    Throw New ArgumentOutOfRangeException(SR.GetString("LER_Exception_311"), _
                        Value, _
                        SR.GetString("LER_Exception_331"))

                End If

                Me._minValue = Value
            End If
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the maximum date for the column. (This is a subset of MaxValue, included for compatibility)
    ''' </summary>
    <Browsable(False), _
    EditorBrowsable(EditorBrowsableState.Never), _
    Obsolete("Use MaxValue property instead", False), _
    DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    Public Property MaxDate() As Date
        Get

            Dim minDateDefault, maxDateDefault As Date
            Me.SetMinDateMaxDateDefault(minDateDefault, maxDateDefault)

            If TypeOf Me._maxValue Is Date Then
                Return CType(Me._maxValue, Date)
            Else
                Return maxDateDefault
            End If
        End Get

        Set(ByVal Value As Date)
            If Value.Equals(Me._maxValue) = False Then
                ' A maximum earlier than the current MinDate throws. When moving both bounds
                ' downward, set MinDate first.
                If Value.CompareTo(Me.MinDate) < 0 Then
                    Throw New ArgumentOutOfRangeException(SR.GetString("LER_Exception_311"), _
                        Value, _
                        SR.GetString("LER_Exception_332"))

                End If

                Me._maxValue = Value
            End If
        End Set
    End Property

    ''' <summary>
    ''' Gets/sets the minimum value for the column.
    ''' </summary>
    <LocalizedDescription("LD_AppearanceCache_P_MinValue"), _
    TypeConverter(GetType(Infragistics.Shared.PrimitiveTypeConverter)), _
    LocalizedCategory("LC_Behavior"), _
    Editor(GetType(Infragistics.Shared.PrimitiveTypeUITypeEditor), GetType(System.Drawing.Design.UITypeEditor))> _
    Public Property MinValue() As Object
        Get
            Return Me._minValue
        End Get
        Set(ByVal Value As Object)
            ' Any object is accepted here, with no ordering check against MaxValue and no
            ' change notification.
            Me._minValue = Value
        End Set
    End Property

    Protected Friend Function ShouldSerializeMinValue() As Boolean
        Return Infragistics.Shared.Serialization.Utils.IsSafelySerializable(Me._minValue)
    End Function

    ''' <summary>
    ''' Resets the MinValue property.
    ''' </summary>
    <EditorBrowsable(EditorBrowsableState.Advanced)> _
    Public Sub ResetMinValue()
        Me._minValue = Nothing
    End Sub

    ''' <summary>
    ''' Gets/sets the maximum value for the column.
    ''' </summary>
    <TypeConverter(GetType(Infragistics.Shared.PrimitiveTypeConverter)), _
    LocalizedCategory("LC_Behavior"), _
    Editor(GetType(Infragistics.Shared.PrimitiveTypeUITypeEditor), GetType(System.Drawing.Design.UITypeEditor)), _
    LocalizedDescription("LD_AppearanceCache_P_MaxValue")> _
    Public Property MaxValue() As Object
        Get
            Return Me._maxValue
        End Get
        Set(ByVal Value As Object)
            Me._maxValue = Value
        End Set
    End Property

    ''' <summary>
    ''' Resets the MaxValue property.
    ''' </summary>
    <EditorBrowsable(EditorBrowsableState.Advanced)> _
    Public Sub ResetMaxValue()
        Me._maxValue = Nothing
    End Sub

    Protected Friend Function ShouldSerializeMaxValue() As Boolean
        Return Infragistics.Shared.Serialization.Utils.IsSafelySerializable(Me._maxValue)
    End Function

#End Region
#Region "AutoSizeEdit"

    ''' <summary>
    ''' Gets/sets automatic sizing of the edit area of a cell.
    ''' </summary>
    <LocalizedCategory("LC_Behavior"), _
    LocalizedDescription("LD_AppearanceCache_P_AutoSizeEdit")> _
    Public Property AutoSizeEdit() As DefaultableBoolean
        Get
            Return Me._autoSizeEdit
        End Get
        Set(ByVal Value As DefaultableBoolean)

            If Not System.Enum.IsDefined(GetType(DefaultableBoolean), Value) Then
                Throw New ArgumentException(SR.GetString("LE_ArgumentException_74"))
            End If

            If Me._autoSizeEdit <> Value Then
                Me._autoSizeEdit = Value
                MyBase.NotifyPropChange(PropertyIds.AutoSizeEdit, Nothing)
            End If
        End Set
    End Property

    Protected Function ShouldSerializeAutoSizeEdit() As Boolean
        Return Me._autoSizeEdit <> DefaultableBoolean.Default
    End Function

    ''' <summary>
    ''' Resets the AutoSizeEdit property to Default.
    ''' </summary>
    <EditorBrowsable(EditorBrowsableState.Advanced)> _
    Public Sub ResetAutoSizeEdit()
        Me.AutoSizeEdit = DefaultableBoolean.Default
    End Sub

#End Region

#Region "ButtonDisplayStyle"

    ''' <summary>
    ''' Gets/sets when the cell buttons of this column are displayed.
    ''' </summary>
    <LocalizedCategory("LC_Appearance"), _
    LocalizedDescription("LD_AppearanceCache_P_ButtonDisplayStyle")> _
    Public Property ButtonDisplayStyle() As ButtonDisplayStyle
        Get
            Return Me._buttonDisplayStyle
        End Get
        Set(ByVal Value As ButtonDisplayStyle)

            If Not System.Enum.IsDefined(GetType(ButtonDisplayStyle), Value) Then
                Throw New ArgumentException(SR.GetString("LE_ArgumentException_75"))
            End If

            If Me._buttonDisplayStyle <> Value Then
                Me._buttonDisplayStyle = Value
                MyBase.NotifyPropChange(PropertyIds.ButtonDisplayStyle, Nothing)
            End If
        End Set
    End Property

    Protected Function ShouldSerializeButtonDisplayStyle() As Boolean
        Return Me._buttonDisplayStyle <> Infragistics.Win.UltraWinGrid.ButtonDisplayStyle.OnMouseEnter
    End Function

    ''' <summary>
    ''' Resets the ButtonDisplayStyle to its default (OnMouseEnter).
    ''' </summary>
    <EditorBrowsable(EditorBrowsableState.Advanced)> _
    Public Sub ResetButtonDisplayStyle()
        Me.ButtonDisplayStyle = Infragistics.Win.UltraWinGrid.ButtonDisplayStyle.OnMouseEnter
    End Sub

#End Region

#Region "Case"

    ''' <summary>
    ''' Gets or sets the case of the text in this column
    ''' </summary>
    <LocalizedCategory("LC_Behavior"), _
    LocalizedDescription("LD_AppearanceCache_P_Case")> _
    Public Property [Case]() As [Case]
        Get
            Return Me.textcase
        End Get
        Set(ByVal Value As [Case])

            If Not System.Enum.IsDefined(GetType([Case]), Value) Then
                Throw New ArgumentException(SR.GetString("LE_ArgumentException_76"))
            End If

            If Value <> Me.textcase Then
                Me.textcase = Value
                MyBase.NotifyPropChange(PropertyIds.Case, Nothing)
            End If
        End Set
    End Property

    Protected Function ShouldSerializeCase() As Boolean
        Return Me.textcase <> Infragistics.Win.UltraWinGrid.Case.Unchanged
    End Function

    ''' <summary>
    ''' Resets the Case property to Unchanged.
    ''' </summary>
    <EditorBrowsable(EditorBrowsableState.Advanced)> _
    Public Sub ResetCase()
        Me.Case = Infragistics.Win.UltraWinGrid.Case.Unchanged
    End Sub

#End Region

#Region "ColSpan"
    ''' <summary>
    ''' Gets or sets the number of columns one cell spans.
    ''' </summary>
    <LocalizedDescription("LD_AppearanceCache_P_ColSpan"), _
    LocalizedCategory("LC_Behavior")> _
    Public Property ColSpan() As Short
        Get
            Return Me._colSpan
        End Get
        Set(ByVal Value As Short)
            ' Any Short is accepted, including zero and negatives. The value 1 is treated as
            ' the default only by serialization and reset.
            If Me._colSpan <> Value Then
                Me._colSpan = Value
                MyBase.NotifyPropChange(PropertyIds.ColSpan, Nothing)
            End If
        End Set
    End Property

    Protected Function ShouldSerializeColSpan() As Boolean
        Return Me._colSpan <> 1
    End Function

    ''' <summary>
    ''' Resets the ColSpan property to 1.
    ''' </summary>
    <EditorBrowsable(EditorBrowsableState.Advanced)> _
    Public Sub ResetColSpan()
        Me.ColSpan = 1
    End Sub
#End Region

#Region "Masking"

    ''' <summary>
    ''' Gets/sets the way literals and prompt characters are treated when copying to the clipboard.
    ''' </summary>
    <LocalizedDescription("LD_AppearanceCache_P_MaskClipMode"), _
    LocalizedCategory("LC_Mask")> _
    Public Property MaskClipMode() As Infragistics.Win.UltraWinMaskedEdit.MaskMode
        Get
            Return Me._maskClipMode
        End Get
        Set(ByVal Value As Infragistics.Win.UltraWinMaskedEdit.MaskMode)

            If Not System.Enum.IsDefined(GetType(Infragistics.Win.UltraWinMaskedEdit.MaskMode), Value) Then
                Throw New ArgumentException(SR.GetString("LE_ArgumentException_77"))
            End If

            If Me._maskClipMode <> Value Then
                Me._maskClipMode = Value
                MyBase.NotifyPropChange(PropertyIds.MaskClipMode, Nothing)
            End If
        End Set
    End Property

    Protected Function ShouldSerializeMaskClipMode() As Boolean
        Return Me._maskClipMode <> Infragistics.Win.UltraWinMaskedEdit.MaskMode.Raw
    End Function

    ''' <summary>
    ''' Resets <see cref="MaskClipMode"/> property to its default value
    ''' </summary>
    <EditorBrowsable(EditorBrowsableState.Advanced)> _
    Public Sub ResetMaskClipMode()
        Me.MaskClipMode = Infragistics.Win.UltraWinMaskedEdit.MaskMode.Raw
    End Sub

    ''' <summary>
    ''' Gets/sets the masking mode for data
    ''' </summary>
    <LocalizedCategory("LC_Mask"), _
    LocalizedDescription("LD_AppearanceCache_P_MaskDataMode")> _
    Public Property MaskDataMode() As Infragistics.Win.UltraWinMaskedEdit.MaskMode
        Get
            Return Me._maskDataMode
        End Get
        Set(ByVal Value As Infragistics.Win.UltraWinMaskedEdit.MaskMode)

            If Not System.Enum.IsDefined(GetType(Infragistics.Win.UltraWinMaskedEdit.MaskMode), Value) Then
                Throw New ArgumentException(SR.GetString("LE_ArgumentException_78"))
            End If

            If Me._maskDataMode <> Value Then
                Me._maskDataMode = Value
                MyBase.NotifyPropChange(PropertyIds.MaskDataMode, Nothing)
            End If
        End Set
    End Property

    Protected Function ShouldSerializeMaskDataMode() As Boolean
        Return Me._maskDataMode <> Infragistics.Win.UltraWinMaskedEdit.MaskMode.Raw
    End Function

    ''' <summary>
    ''' Resets <see cref="MaskDataMode"/> property to its default value
    ''' </summary>
    <EditorBrowsable(EditorBrowsableState.Advanced)> _
    Public Sub ResetMaskDataMode()
        Me.MaskDataMode = Infragistics.Win.UltraWinMaskedEdit.MaskMode.Raw
    End Sub

    ''' <summary>
    ''' Gets/sets the masking mode for display
    ''' </summary>
    <LocalizedDescription("LD_AppearanceCache_P_MaskDisplayMode"), _
    LocalizedCategory("LC_Mask")> _
    Public Property MaskDisplayMode() As Infragistics.Win.UltraWinMaskedEdit.MaskMode
        Get
            Return Me._maskDisplayMode
        End Get
        Set(ByVal Value As Infragistics.Win.UltraWinMaskedEdit.MaskMode)

            If Not System.Enum.IsDefined(GetType(Infragistics.Win.UltraWinMaskedEdit.MaskMode), Value) Then
                Throw New ArgumentException(SR.GetString("LE_ArgumentException_79"))
            End If

            If Me._maskDisplayMode <> Value Then
                Me._maskDisplayMode = Value
                MyBase.NotifyPropChange(PropertyIds.MaskDisplayMode, Nothing)
            End If
        End Set
    End Property

    Protected Function ShouldSerializeMaskDisplayMode() As Boolean
        Return Me._maskDisplayMode <> Infragistics.Win.UltraWinMaskedEdit.MaskMode.Raw
    End Function

    ''' <summary>
    ''' Resets <see cref="MaskDisplayMode"/>  property to its default value
    ''' </summary>
    <EditorBrowsable(EditorBrowsableState.Advanced)> _
    Public Sub ResetMaskDisplayMode()
        Me.MaskDisplayMode = Infragistics.Win.UltraWinMaskedEdit.MaskMode.Raw
    End Sub

#End Region

#Region "FieldLen"
    ''' <summary>
    ''' Gets/Sets the length of the Column
    ''' </summary>
    ''' <remarks>
    ''' <p class="body">If the column is bound and the property has not been set, the MaxLength value of the underlying data column is returned. If the property has been set on the column object, then that value is used as the FieldLen.</p>
    ''' </remarks>
    <LocalizedDescription("LD_AppearanceCache_P_FieldLen"), _
    LocalizedCategory("LC_Behavior")> _
    Public Property FieldLen() As Integer
        Get
            ' Unbound: the stored value, 0 when never set.
            If Not Me.bound Then
                Return Me._fieldLen
            End If

            ' On a bound column, a length above zero set on the column wins; 0 means not set.
            If Me.ShouldSerializeFieldLen Then
                Return Me._fieldLen
            End If

            'Else look for the underlying dataColumn and get the Max Length for the column
            Dim c As DataColumn = Me.GetDataColumn()

            ' DataColumn.MaxLength is -1 for a column without a limit, so a bound column can
            ' report -1. With no DataTable behind the band, it reports 0.
            If Not c Is Nothing Then
                Return c.MaxLength
            Else
                Return 0
            End If

        End Get

        Set(ByVal Value As Integer)
            If (Value < 0) Then
                Throw New ArgumentOutOfRangeException("FieldLen", Value, SR.GetString("LER_ArgumentException_15"))
            End If

            ' No change notification is raised. Setting 0 on a bound column reverts to the
            ' data column's length.
            Me._fieldLen = Value
        End Set

    End Property

    Protected Friend Function ShouldSerializeFieldLen() As Boolean
        Return Me._fieldLen > 0
    End Function

    ''' <summary>
    ''' ResetFieldLen method, resets the FieldLen property to it's default. (see also FieldLen property)
    ''' </summary>
    <EditorBrowsable(EditorBrowsableState.Advanced)> _
    Public Sub ResetFieldLen()
        ' On a bound column an explicit length stays in place.
        If Not Me.IsBound Then
            Me.FieldLen = 0
        End If
    End Sub

    ''' <summary>
    ''' A column is found only when the band's list is a DataView whose table has a column named
    ''' after the bound property. Any other source, or any exception during the lookup, yields
    ''' Nothing.
    ''' </summary>
    Private Function GetDataColumn() As DataColumn
        If Not Me.Band Is Nothing AndAlso Not Me._propertyDescriptor Is Nothing Then
            Try

                Dim dataView As DataView = TryCast(Me.Band.BindingList, DataView)

                If Not dataView Is Nothing Then
                    Dim table As DataTable = dataView.Table
                    If Not table Is Nothing AndAlso Not table.Columns Is Nothing AndAlso _
                            table.Columns.Contains(Me._propertyDescriptor.Name) Then

                        Dim c As DataColumn = table.Columns(Me._propertyDescriptor.Name)

                        Return c
                    End If
                End If

            Catch
                ' ignore exception
            End Try
        End If

        Return Nothing
    End Function

    Friend ReadOnly Property IsNullable() As Boolean
        Get
            ' Without a descriptor the column counts as nullable. Otherwise only a property
            ' type that DBNull is assignable to, such as Object, counts; an Integer property
            ' gives False.
            Dim isNull As Boolean = If(Me.PropertyDescriptor Is Nothing, True, _
                Me.PropertyDescriptor.PropertyType.IsAssignableFrom(GetType(DBNull)))

            'Look for the underlying data column and get the Nullable state
            Dim c As DataColumn = Me.GetDataColumn()

            ' A found DataColumn's AllowDBNull replaces the type-based answer.
            If Not c Is Nothing Then
                isNull = c.AllowDBNull
            End If

            Return isNull
        End Get
    End Property

    ' Converts the specified value to the column's value type.
    '
    ' ---------------------------------------------------------------------------
    Friend Function ConvertValueToDataType(ByVal valueToConvert As Object) As Object
        ' Nothing is the only failure signal here. Every attempt swallows its own exception,
        ' and a value that no attempt accepts comes back as Nothing.
        Dim returnValue As Object = Nothing

        ' DBNull passes through untouched on both paths, so a database null never reaches a
        ' converter.
        If TypeOf valueToConvert Is DBNull Then
            returnValue = valueToConvert
        ElseIf Me.PropertyDescriptor Is Nothing Then
            If Not valueToConvert Is Nothing AndAlso valueToConvert.GetType() Is Me.DataType Then
                returnValue = valueToConvert
            End If

            If (returnValue Is Nothing) Then
                Try
                    ' The first attempt uses the column's FormatInfo, so culture-specific text
                    ' such as decimal separators can parse. The plain retry below falls back
                    ' to the current culture.
                    returnValue = System.Convert.ChangeType(valueToConvert, Me.DataType, Me.FormatInfo)
                Catch
                End Try
            End If

            If (returnValue Is Nothing) Then
                Try
                    returnValue = System.Convert.ChangeType(valueToConvert, Me.DataType)
                Catch
                End Try
            End If
        Else

            ' For a bound column the target is the descriptor's PropertyType. An exact match,
            ' or any instance of that type (a derived class or an implementer of an
            ' interface), is kept without conversion.
            If Not valueToConvert Is Nothing AndAlso valueToConvert.GetType() Is Me.PropertyDescriptor.PropertyType Then
                returnValue = valueToConvert
            ElseIf Not valueToConvert Is Nothing AndAlso _
                    Not Me.PropertyDescriptor.PropertyType Is Nothing AndAlso _
                    Me.PropertyDescriptor.PropertyType.IsInstanceOfType(valueToConvert) Then
                returnValue = valueToConvert
            Else
                Try
                    ' FormatInfo is passed as the culture only when it is a CultureInfo. Any
                    ' other IFormatProvider reaches the converter as no culture here, while
                    ' the ChangeType attempt that follows still receives it.
                    returnValue = Me.PropertyDescriptor.Converter.ConvertFrom( _
                        Nothing, TryCast(Me.FormatInfo, CultureInfo), valueToConvert)
                Catch
                End Try
            End If

            If (returnValue Is Nothing) Then
                Try
                    ' Falls back to Convert.ChangeType against DataType, which handles only
                    ' IConvertible sources.
                    returnValue = System.Convert.ChangeType(valueToConvert, Me.DataType, Me.FormatInfo)
                Catch
                End Try
            End If

            If (returnValue Is Nothing) Then
                Try
                    returnValue = Me.PropertyDescriptor.Converter.ConvertFrom(valueToConvert)
                Catch
                End Try
            End If

            If (returnValue Is Nothing) Then
                Try
                    ' This is the last resort, using the current culture. Reordering these
                    ' attempts changes which culture wins when more than one of them would
                    ' succeed.
                    returnValue = System.Convert.ChangeType(valueToConvert, Me.DataType)
                Catch
                End Try
            End If
        End If

        Return returnValue
    End Function
    ' ---------------------------------------------------------------------------

#End Region

#Region "DataType"

    ''' <summary>
    ''' Gets or sets the data type of the column.
    ''' </summary>
    ''' <remarks>
    ''' <p class="body">The data type cannot be set on a bound column and cannot be set to Nothing.</p>
    ''' </remarks>
    <LocalizedCategory("LC_Data"), _
    Editor(GetType(ColumnDataTypeUITypeEditor), GetType(System.Drawing.Design.UITypeEditor)), _
    MergableProperty(False), _
    LocalizedDescription("LD_AppearanceCache_P_DataType")> _
    Public Property DataType() As System.Type
        Get
            Return Me._dataType
        End Get
        Set(ByVal Value As System.Type)

            ' A bound column's type comes from its property, so any assignment throws, even of
            ' the same type. Nothing is rejected next.
            If Me.IsBound Then
                Throw New ArgumentException(SR.GetString("LE_ArgumentException_81"))
            End If

            If Value Is Nothing Then
                Throw New ArgumentNullException(SR.GetString("LE_ArgumentNullException_82"), SR.GetString("LE_ArgumentNullException_313"))
            End If

            If Not Me._dataType Is Value Then
                Me._dataType = Value

                Me.DirtyDefaultEditor()

                MyBase.NotifyPropChange(PropertyIds.DataType, Nothing)
            End If
        End Set
    End Property

    Protected Function ShouldSerializeDataType() As Boolean
        ' Bound types are never written; String is the default for unbound columns.
        If Me.IsBound Then
            Return False
        Else
            'Our default is string
            Return Not Me._dataType Is GetType(String)

        End If
    End Function

    ''' <summary>
    ''' Resets the DataType to its default (String) if the column is not bound.
    ''' </summary>
    <EditorBrowsable(EditorBrowsableState.Advanced)> _
    Public Sub ResetDataType()
        If Not Me.IsBound Then
            Me.DataType = GetType(String)
        End If
    End Sub

#End Region

#End Region

#Region "Proportional Resize"

    ''' <summary>
    ''' Resolves whether the column is resized proportionally.
    ''' </summary>
    Friend ReadOnly Property ProportionalResizeResolved() As Boolean
        Get
            ' An explicit True or False on the header overrides both the layout's auto-fit and
            ' this column's own setting.
            If Not Me._header Is Nothing AndAlso Me._header.proportionalResizeOverride <> DefaultableBoolean.Default Then
                Return DefaultableBoolean.True = Me._header.proportionalResizeOverride
            ElseIf Not Me.Layout Is Nothing AndAlso Me.Layout.AutoFitColumns AndAlso Not Me.ProportionalResize Then
                For i As Integer = 0 To Me.Band.Columns.Count - 1

                    Dim col As UltraGridColumn = Me.Band.Columns(i)

                    ' ignore columns that are hidden as well as those contained in hidden groups
                    '
                    If col.Hidden Then Continue For
                    If Not col.Group Is Nothing AndAlso col.Group.Hidden Then Continue For

                    ' When the band has groups, only columns that belong to a group are
                    ' counted.
                    If Not Me.Band.HasGroups OrElse Not col.Group Is Nothing Then
                        If col.ProportionalResize Then
                            Return False
                        End If
                    End If
                Next

                Return True
            Else

                ' With no layout or no auto-fit, the column's own setting applies.
                Return Me.ProportionalResize
            End If
        End Get
    End Property

    ''' <summary>
    ''' Gets or sets a value that determines if a column is proportionally sized 
    ''' (as opposed to fixed) when columns are auto-fitted.
    ''' </summary>
    <LocalizedCategory("LC_Behavior"), _
    LocalizedDescription("LD_AppearanceCache_P_ProportionalResize")> _
    Public Property ProportionalResize() As Boolean
        Get
            Return Me._proportionalResize
        End Get
        Set(ByVal Value As Boolean)
            If Me._proportionalResize <> Value Then
                Me._proportionalResize = Value
                MyBase.NotifyPropChange(PropertyIds.ProportionalResize, Nothing)
            End If
        End Set
    End Property

#End Region

End Class
