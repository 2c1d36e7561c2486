' Restores, copies and clones grid columns, and picks the embeddable editor each column's cells
' use. The deserialization constructor and InitializeFrom/CopyState fill a column's fields from a
' serialized stream or from another column. The Editor property resolves the editor in a fixed
' order: an editor set directly, then the editor of an assigned EditorControl, then a default
' chosen by style, mask, value list and data type. The result is cached until DirtyDefaultEditor
' or InitializeFrom sets the dirty flag. Editor changes also bump the layout's cell child element
' cache version and dirty the grid element so cells redraw with the new editor.
#Region "Imports"

Imports System.Runtime.Serialization
Imports System.ComponentModel
Imports System.ComponentModel.Design.Serialization

Imports System.Drawing.Imaging

Imports Infragistics.Win

Imports Infragistics.Shared
Imports Infragistics.Shared.Serialization

Imports System.Runtime.InteropServices
Imports System.Text.RegularExpressions

#End Region ' Imports

#Region "UltraGridColumn Class"

' <summary>
' A column in the grid.
' </summary>
Partial Public Class UltraGridColumn
    Inherits KeyedSubObjectBase
    Implements ISerializable, IValueListsCollectionProvider

#Region "Constructors and Destructors"

' <summary>
' Initializes a new instance of the <see cref="UltraGridColumn"/> class.
' </summary>
    Protected Sub New(ByVal info As System.Runtime.Serialization.SerializationInfo, _
        ByVal context As System.Runtime.Serialization.StreamingContext)

' Reset runs first so any property missing from the stream keeps its default, and _band is cleared
' because a deserialized column is not yet attached to a band.
Me.Reset()

Me._band = Nothing

' Entries are matched by name and applied in stream order; names not listed in the Select are
' ignored. Most calls pass the property's current (just reset) value as the third argument, and
' holders and the header pass Nothing.
For Each e As System.Runtime.Serialization.SerializationEntry In info
            Dim propertyName = e.Name
            Select Case propertyName
                Case "CellAppearanceHolder"
                    ' Holder, header and value list entries go straight into their fields or
                    ' setters; no other field depends on them here.
                    Me.cellAppearanceHolder = DirectCast(Utils.DeserializeProperty(e, GetType(AppearanceHolder), Nothing), AppearanceHolder)
                Case "CellButtonAppearanceHolder"
                    Me.cellButtonAppearanceHolder = DirectCast(Utils.DeserializeProperty(e, GetType(AppearanceHolder), Nothing), AppearanceHolder)
                Case "Format"
                    Me._format = DirectCast(Utils.DeserializeProperty(e, GetType(String), Me._format), String)
                Case "CellActivation"
                    Me.CellActivation = DirectCast(Utils.DeserializeProperty(e, GetType(Activation), Me.CellActivation), Activation)
                Case "AutoEdit"
                    Me.AutoEdit = DirectCast(Utils.DeserializeProperty(e, GetType(Boolean), Me.AutoEdit), Boolean)
                Case "AutoSizeEdit"
                    Me.AutoSizeEdit = DirectCast(Utils.DeserializeProperty(e, GetType(DefaultableBoolean), Me.AutoSizeEdit), DefaultableBoolean)
                Case "ButtonDisplayStyle"
                    Me.ButtonDisplayStyle = DirectCast(Utils.DeserializeProperty(e, GetType(Infragistics.Win.UltraWinGrid.ButtonDisplayStyle), Me.ButtonDisplayStyle), Infragistics.Win.UltraWinGrid.ButtonDisplayStyle)
                Case "Case"
                    Me.[Case] = DirectCast(Utils.DeserializeProperty(e, GetType(Infragistics.Win.UltraWinGrid.[Case]), Me.[Case]), Infragistics.Win.UltraWinGrid.[Case])
                Case "CellMultiLine"
                    Me.CellMultiLine = DirectCast(Utils.DeserializeProperty(e, GetType(DefaultableBoolean), Me.CellMultiLine), DefaultableBoolean)
                Case "ColSpan"
                    Me.ColSpan = DirectCast(Utils.DeserializeProperty(e, GetType(Short), Me.ColSpan), Short)
                Case "DataType"
                    ' The type name is resolved only for unbound columns. The IsBound check runs
                    ' at the moment this entry is read, so its result can depend on whether an
                    ' IsBound entry came earlier in the stream.
                    Dim str As String = DirectCast(Utils.DeserializeProperty(e, GetType(String), Nothing), String)
                    If Not (str Is Nothing) Then
                        If Not Me.IsBound Then
                            Me._dataType = Type.GetType(str)
                        End If
                    End If

                Case "FieldLen"
                    Me.FieldLen = DirectCast(Utils.DeserializeProperty(e, GetType(Integer), Me.FieldLen), Integer)
                Case "Header"
                    Me._header = DirectCast(Utils.DeserializeProperty(e, GetType(ColumnHeader), Nothing), ColumnHeader)
                Case "Hidden"
                    Me.Hidden = DirectCast(Utils.DeserializeProperty(e, GetType(Boolean), Me.Hidden), Boolean)
                Case "HiddenWhenGroupBy"
                    Me.HiddenWhenGroupBy = DirectCast(Utils.DeserializeProperty(e, GetType(DefaultableBoolean), Me.HiddenWhenGroupBy), DefaultableBoolean)
                Case "Key"
                    Me.Key = DirectCast(Utils.DeserializeProperty(e, GetType(String), Me.Key), String)
                Case "Level"
                    Me._level = DirectCast(Utils.DeserializeProperty(e, GetType(Integer), Me._level), Integer)
                Case "LockedWidth"
                    Me.LockedWidth = DirectCast(Utils.DeserializeProperty(e, GetType(Boolean), Me.LockedWidth), Boolean)
                Case "MaskClipMode"
                    Me.MaskClipMode = DirectCast(Utils.DeserializeProperty(e, GetType(Infragistics.Win.UltraWinMaskedEdit.MaskMode), Me.MaskClipMode), Infragistics.Win.UltraWinMaskedEdit.MaskMode)
                Case "MaskDataMode"
                    Me.MaskDataMode = DirectCast(Utils.DeserializeProperty(e, GetType(Infragistics.Win.UltraWinMaskedEdit.MaskMode), Me.MaskDataMode), Infragistics.Win.UltraWinMaskedEdit.MaskMode)
                Case "MaskDisplayMode"
                    Me.MaskDisplayMode = DirectCast(Utils.DeserializeProperty(e, GetType(Infragistics.Win.UltraWinMaskedEdit.MaskMode), Me.MaskDisplayMode), Infragistics.Win.UltraWinMaskedEdit.MaskMode)
                Case "MaskInput"
                    Me.MaskInput = DirectCast(Utils.DeserializeProperty(e, GetType(String), Me.MaskInput), String)
                ' MaxDate/MinDate and MaxValue/MinValue write the same two fields, so whichever
                ' entry appears later in the stream wins.
                Case "MaxDate"
                    Me._maxValue = Utils.DeserializeObjectProperty(e)
                Case "MinWidth"
                    Me.MinWidth = DirectCast(Utils.DeserializeProperty(e, GetType(Integer), Me.MinWidth), Integer)
                Case "MaxWidth"
                    Me.MaxWidth = DirectCast(Utils.DeserializeProperty(e, GetType(Integer), Me.MaxWidth), Integer)
                Case "MinDate"
                    Me._minValue = Utils.DeserializeObjectProperty(e)
                Case "Nullable"
                    Me.Nullable = DirectCast(Utils.DeserializeProperty(e, GetType(Nullable), Me.Nullable), Nullable)
                Case "PromptChar"
                    Me.PromptChar = DirectCast(Utils.DeserializeProperty(e, GetType(Char), Me.PromptChar), Char)
                Case "ProportionalResize"
                    Me.ProportionalResize = DirectCast(Utils.DeserializeProperty(e, GetType(Boolean), Me.ProportionalResize), Boolean)
                Case "Style"
                    Me.Style = DirectCast(Utils.DeserializeProperty(e, GetType(ColumnStyle), Me.Style), ColumnStyle)
                Case "TabStop"
                    Me._tabStop = DirectCast(Utils.DeserializeProperty(e, GetType(Boolean), Me._tabStop), Boolean)
                Case "Tag"
                    ' Initialize Tag Propery
                    MyBase.DeserializeTag(e)
                Case "ValueList"
                    Me.ValueList = DirectCast(Utils.DeserializeProperty(e, GetType(ValueList), Nothing), ValueList)
                Case "ValueListControl"
                    ' Only the control's name and the list id are stored here. The control itself
                    ' cannot be looked up until the column has a band on a form.
                    Me.valueListControlName = DirectCast(Utils.DeserializeProperty(e, GetType(String), Me.valueListControlName), String)
                Case "ValueListId"
                    Me.valueListId = DirectCast(Utils.DeserializeProperty(e, GetType(Integer), Me.valueListId), Integer)
                Case "VertScrollBar"
                    Me.VertScrollBar = DirectCast(Utils.DeserializeProperty(e, GetType(Boolean), Me.VertScrollBar), Boolean)
                Case "Width"
                    Me.Width = CType(Utils.DeserializeProperty(e, GetType(Integer), Me.Width), Integer)
                Case "AllowGroupBy"
                    Me._allowGroupBy = DirectCast(Utils.DeserializeProperty(e, GetType(DefaultableBoolean), Me._allowGroupBy), DefaultableBoolean)
                Case "UnboundRelativePosition"
                    Me._unboundRelativePosition = DirectCast(Utils.DeserializeProperty(e, GetType(Integer), Me._unboundRelativePosition), Integer)
                Case "IsBound"
                    ' This entry writes the bound field directly and bypasses any setter logic.
                    Me.bound = DirectCast(Utils.DeserializeProperty(e, GetType(Boolean), Me.bound), Boolean)
                Case "MaskListeralsAppearanceHolder"
                    Me.maskListeralsAppearanceHolder = DirectCast(Utils.DeserializeProperty(e, GetType(Infragistics.Win.AppearanceHolder), Nothing), Infragistics.Win.AppearanceHolder)
                Case "MinValue"
                    Me._minValue = Utils.DeserializeObjectProperty(e)
                Case "MaxValue"
                    Me._maxValue = Utils.DeserializeObjectProperty(e)
                Case "AllowRowFiltering"
                    Me._allowRowFiltering = DirectCast(Utils.DeserializeProperty(e, GetType(DefaultableBoolean), Me._allowRowFiltering), DefaultableBoolean)
                Case "AllowRowSummaries"
                    Me._allowRowSummaries = DirectCast(Utils.DeserializeProperty(e, GetType(AllowRowSummaries), Me._allowRowSummaries), AllowRowSummaries)
                Case "EditorControlName"
                    Me.editorControlName = DirectCast(Utils.DeserializeProperty(e, GetType(String), Me.editorControlName), String)
                Case "AutoSizeMode"
                    Me._autoSizeMode = DirectCast(Utils.DeserializeProperty(e, GetType(ColumnAutoSizeMode), Me._autoSizeMode), ColumnAutoSizeMode)
                Case "NullText"
                    Me._nullText = DirectCast(Utils.DeserializeProperty(e, GetType(String), Me._nullText), String)
            End Select
        Next e

End Sub 'New

#End Region	'Constructors and Destructors

    ''' <summary>
    ''' Copies the settings in propCat from source onto this column, keeping this column's own
    ''' binding facts where the layout requires it. The data type and bound flag are captured before
    ''' CopyState overwrites them.
    ''' </summary>
    Friend Sub InitializeFrom(ByVal source As UltraGridColumn, ByVal propCat As PropertyCategories)

        Dim origDataType As Type = Me._dataType
        Dim origBound As Boolean = Me.bound

        ' Use new copystate method.
        '
        Me.CopyState(source)

        ' Don't set the bound flag if this is for a printlayout. band initializefrom will 
        ' take care of binding stuff anyways.
        '
        If (Not Me.Band Is Nothing) AndAlso (Not Me.Band.Layout Is Nothing) Then
            ' Display and print layouts keep their own bound flag because band-level
            ' initialization handles binding for them.
            If Me.Band.Layout.IsDisplayLayout OrElse Me.Band.Layout.IsPrintLayout Then
                Me.bound = origBound
            End If
        End If

        ' A column that was bound keeps its data source's type, whatever the source column says.
        If (origBound) Then
            Me._dataType = origDataType
        End If


        ' The width field is written directly so the width setter does not mark the width as
        ' explicitly set. The explicit-set flag comes from source instead.
        Me._hasWidthSet = source.HasWidthSet

        ' Set this directly so we don't set hasWidthSet to true.
        ' 
        Me._width = source._width

        Me._relativeOrigin = source.RelativeOrigin

        ' Use the set accessor of Format property as opposed to directly setting it.
        ' 
        Me.Format = source._format

        ' Set the synchronized column width to 0 so the synchronization logic can kick-in.
        ' 
        Me.synchronizedWidth = 0

        ' Each appearance holder follows the same rule. If source has an appearance, copy it.
        ' Otherwise, if this column has one, reset it. If neither has one, nothing happens.
        If Not source.cellAppearanceHolder Is Nothing AndAlso source.cellAppearanceHolder.HasAppearance Then
            Dim tmpAppearance As Infragistics.Win.AppearanceBase = Me.CellAppearance
            Me.cellAppearanceHolder.InitializeFrom(source.cellAppearanceHolder)
        ElseIf Not Me.cellAppearanceHolder Is Nothing AndAlso Me.cellAppearanceHolder.HasAppearance Then
            Me.cellAppearanceHolder.Reset()
        End If

        If Not source.cellButtonAppearanceHolder Is Nothing AndAlso source.cellButtonAppearanceHolder.HasAppearance Then
            Dim tmpAppearance As Infragistics.Win.AppearanceBase = Me.CellButtonAppearance
            Me.cellButtonAppearanceHolder.InitializeFrom(source.cellButtonAppearanceHolder)
        ElseIf Not Me.cellButtonAppearanceHolder Is Nothing AndAlso Me.cellButtonAppearanceHolder.HasAppearance Then
            Me.cellButtonAppearanceHolder.Reset()
        End If

        If Not source.maskListeralsAppearanceHolder Is Nothing AndAlso source.maskListeralsAppearanceHolder.HasAppearance Then
            Dim tmp As Infragistics.Win.AppearanceBase = Me.MaskLiteralsAppearance
            Me.maskListeralsAppearanceHolder.InitializeFrom(source.maskListeralsAppearanceHolder)
        ElseIf Not Me.maskListeralsAppearanceHolder Is Nothing AndAlso Me.maskListeralsAppearanceHolder.HasAppearance Then
            Me.maskListeralsAppearanceHolder.Reset()
        End If

        ' The header copies its own settings, filtered by the same property categories.
        Me.Header.InitializeFrom(source.Header, propCat)

        ' applies value list properties
        ' 
        If 0 <> (propCat And PropertyCategories.ValueLists) Then
            ' With no list object on source, only the id and control name are copied, and this
            ' column's list is cleared. This keeps the reference unresolved, as it is after
            ' deserialization.
            If source._valuelist Is Nothing Then
                Me.valueListId = source.valueListId
                Me.valueListControlName = source.valueListControlName
                Me._valuelist = Nothing
            ElseIf TypeOf source._valuelist Is Infragistics.Win.UltraWinGrid.UltraDropDown Then
                Me._valuelist = source._valuelist
            ElseIf TypeOf source._valuelist Is Infragistics.Win.UltraWinGrid.UltraCombo Then
                Me._valuelist = source._valuelist
            ElseIf TypeOf source._valuelist Is Infragistics.Win.ValueList Then

                Dim sourceValueList As Infragistics.Win.ValueList = CType(source._valuelist, Infragistics.Win.ValueList)
                ' A ValueList is shared only when it already belongs to this column's layout. If
                ' its InternalID is 0, if there is no band or layout, or if the layout's
                ' ValueLists does not contain it, it is cloned by serialization. If the clone
                ' throws, the original is shared anyway.
                If sourceValueList.InternalID = 0 OrElse Me._band Is Nothing OrElse _
                    Me._band.Layout Is Nothing OrElse Not Me._band.Layout.ValueLists.Contains(sourceValueList) Then
                    Try
                        Me.ValueList = CType(DisposableObject.CloneSerializableObject(sourceValueList, New Serialization.Binder), Infragistics.Win.ValueList)
                    Catch
                        Me.ValueList = sourceValueList
                    End Try
                Else
                    Me.ValueList = sourceValueList
                End If
            End If
        End If

        ' The mask string is written to the field and the parsed mask cache is cleared, so the
        ' next use parses the new mask.
        Me.maskInputString = source.MaskInput
        Me.ClearCachedParsedMask()

        ' Tag is copied only when source would serialize it, so a default tag on source does not
        ' overwrite this column's tag.
        If source.ShouldSerializeTag() Then
            Me.tagValue = source.Tag
        End If

        ' Migrate over the overiden editor component property. Since we are migrating
        ' y/c/d setting, we have to migrade this property too. Otherwise otherwise if you
        ' assign your own custom ec to the 'Editor' property of a column without associating
        ' it with a band, then subsequently call a y/c/d method and the grid will copy back
        ' the y/c/d stuff, it will reset the ec you just assigned to a band.
        '
        Me.embeddableEditor = source.embeddableEditor
        ' The editor control reference and its pending name are both copied, so a name not yet
        ' resolved can still be resolved later on this column.
        Me._editorControl = source._editorControl
        Me.editorControlName = source.editorControlName

        Me._minValue = source._minValue
        Me._maxValue = source._maxValue

        ' Forces the Editor getter to pick its editor again, because the style, mask, value list
        ' and editor control may all have changed.
        Me.defaultEditorDirtyFlag = True
    End Sub

    ''' <summary>
    ''' Makes a shallow copy of this column for temporary use. Calling it on a column that is itself
    ''' a clone, recognized by its non-null _cloneData, throws.
    ''' </summary>
    Friend Function Clone() As Object
        If Not (Me._cloneData Is Nothing) Then
            Throw New InvalidOperationException(Infragistics.Shared.SR.GetString("LE_InvalidOperationException_101"))
        End If

        ' DO A SHALLOW COPY.
        '
        Dim clonedColumn As UltraGridColumn = DirectCast(Me.MemberwiseClone, UltraGridColumn)

        ' When cloning a column, make sure we set the cloned column's editor owner info 
        ' to null so it doesn't share the editor owner info with the original column (this
        ' one).
        ' 
        clonedColumn._editorOwnerInfo = Nothing

        ' The header is deep-cloned and bound to the clone so that header changes do not reach the
        ' original column.
        clonedColumn._header = Me.Header.Clone()
        clonedColumn._header.InitColumn(clonedColumn)

        ' set up column clone state data that
        ' only the clone is interested in
        '
        clonedColumn._cloneData = New ColumnCloneData()
        ' Records the original column and its width, visible position, group and level at cloning
        ' time, for use only by the clone.
        clonedColumn.CloneData.clonedFromCol = Me
        clonedColumn.CloneData.width = Me.Width
        clonedColumn.CloneData.visiblePosition = Me.Header.VisiblePosition
        clonedColumn.CloneData.group = Me.Group
        clonedColumn.CloneData.level = Me.Level
        Return clonedColumn

    End Function ' Clone

    ''' <summary>
    ''' Copies scalar column settings from source, mostly by writing fields directly so that setters
    ''' do not raise change notifications. LockedWidth and Case go through their property setters.
    ''' </summary>
    Private Sub CopyState(ByVal source As UltraGridColumn)

        ' Some properties are not in here because they're handled directly
        ' in the InitializeFrom method.
        '
        Me._fieldLen = source._fieldLen
        Me._minWidth = source._minWidth
        Me._maxWidth = source._maxWidth
        ' If we don't put the if block then the property changed events will
        ' get raised everytime the band gets initialized which we don't want.
        '
        If Me._level <> source.Level Then
            ' Level change is announced only when the value differs. InitializeFrom runs each time
            ' a band is initialized, so this avoids a notification on every pass.
            Me._level = source.Level

            MyBase.NotifyPropChange(PropertyIds.Level)
        End If
        Me._colSpan = source.ColSpan
        Me._promptChar = source.PromptChar
        Me._dataType = source.DataType
        Me._style = source.Style
        Me._autoSizeEdit = source.AutoSizeEdit
        Me.activation = source.CellActivation

        Me.[Case] = source.[Case]
        Me._maskClipMode = source.MaskClipMode
        Me._maskDataMode = source.MaskDataMode
        Me._maskDisplayMode = source.MaskDisplayMode

        Me._nullable = source.Nullable

        ' The sort indicator and group-by flag go through internal setters instead of plain field
        ' writes.
        InternalSetSortIndicator(source.SortIndicator)
        Me._tabStop = source.TabStop
        Me._cellMultiLine = source.CellMultiLine
        Me._buttonDisplayStyle = source.ButtonDisplayStyle
        Me._autoEdit = source.AutoEdit
        Me._proportionalResize = source.ProportionalResize
        ' Copy the hidden member directly so as to not reset the position
        Me._hidden = source._hidden

        Me._hiddenWhenGroupBy = source.HiddenWhenGroupBy
        Me.LockedWidth = source.LockedWidth
        Me._vertScrollBar = source.VertScrollBar
        ' Overwrites the bound flag; InitializeFrom restores the old value for display and print
        ' layouts.
        Me.bound = source.IsBound
        Me.InternalSetIsGroupByColumn(source._isGroupByColumn)

        Me._allowGroupBy = source._allowGroupBy

        Me._groupByEvaluator = source._groupByEvaluator
        Me._nullText = source._nullText
        ' Added filtering feature.
        ' 
        Me._allowRowFiltering = source._allowRowFiltering
        ' Added AllowRowSummaries property.
        '
        Me._allowRowSummaries = source._allowRowSummaries

        ' Copy the AutoSizeMode property.
        '
        Me._autoSizeMode = source._autoSizeMode

    End Sub

' <summary> Finds a dropdown with the given name on the grid's form.
' </summary>
' ----------------------------------------------------------------------------------
    Private Function FindDropDownFromName(ByVal ctrlName As String) As UltraDropDown
        ' Returns Nothing when any link from band to layout to grid to form is missing, because
        ' the resulting exception is caught and ignored.
        Dim myDropDown As UltraDropDown = Nothing
        Try
            Dim myForm As System.Windows.Forms.Form

            myForm = Me._band.Layout.Grid.FindForm()

            myDropDown = Me.SearchForDropDownWithName(myForm.Controls, ctrlName)
        Catch
        End Try
        Return myDropDown

    End Function

' ----------------------------------------------------------------------------------
    Private Function SearchForDropDownWithName(ByVal controls As Control.ControlCollection, ByVal name As String) As UltraDropDown
        If controls Is Nothing Then
            Return Nothing
        End If

        Dim myDropDown As UltraDropDown = Nothing

        For Each ctl As Control In controls

            If TypeOf ctl Is UltraDropDown AndAlso (ctl.Name.Equals(name)) Then
                myDropDown = DirectCast(ctl, UltraDropDown)
                Exit For
            ElseIf ctl.Controls.Count > 0 Then
                myDropDown = Me.SearchForDropDownWithName(ctl.Controls, name)
                If Not myDropDown Is Nothing Then
                    Exit For
                End If
            End If
        Next
        Return myDropDown

    End Function

' ----------------------------------------------------------------------------------
    Private ReadOnly Property UnboundRelativePosition() As Integer
        Get
            ' Bound columns have no unbound position, so -1 is returned.
            If Me.IsBound Then
                Return -1
            End If

            ' if the column is not in a band then just return the
            ' value that was set.
            '
            If Me._band Is Nothing Then
                Return Me._unboundRelativePosition
            End If

            ' Gives the position among unbound columns when bound columns hold the lower indices.
            ' Example: with 3 bound columns, an unbound column at index 4 gives 4 - 3 = 1. The
            ' result is also cached, so it is still there after the column leaves its band.
            Me._unboundRelativePosition = Me.Index - Me._band.Columns.BoundColumnsCount
            Return Me._unboundRelativePosition
        End Get
    End Property


    ''' <summary>
    ''' Created on first access with this column as owner, so each column, including a fresh clone,
    ''' gets its own instance.
    ''' </summary>
    Friend ReadOnly Property EditorOwnerInfo() As EmbeddableEditorOwnerInfo
        Get
            If Nothing Is Me._editorOwnerInfo Then
                Me._editorOwnerInfo = New EmbeddableEditorOwnerInfo(Me)
            End If

            Return Me._editorOwnerInfo
        End Get
    End Property

    ''' <summary>
    ''' Unlike the editors shared through Layout, each column gets its own combo editor, created on
    ''' first use and then reused.
    ''' </summary>
    Friend Function GetDefaultEditorWithCombo() As EditorWithCombo
        If Nothing Is Me.defaultEditorWithCombo Then
            Me.defaultEditorWithCombo = New EditorWithCombo()
        End If

        Return Me.defaultEditorWithCombo
    End Function

    ''' <summary>
    ''' Picks the editor from the resolved style first, then from value list, mask and data type.
    ''' The branches read editors from Layout, so a layout must be present.
    ''' </summary>
    Private Function GetDefaultEditor() As EmbeddableEditorBase
        Dim colDataType As Type = Me.DataType
        Dim resolvedStyle As ColumnStyle = Me.StyleResolved

        ' If no style was set and the resolved style is Edit, pick the editor
        ' by the column's data type instead.
        '
        If ColumnStyle.Default = Me._style AndAlso ColumnStyle.Edit = resolvedStyle Then
            resolvedStyle = ColumnStyle.Default
        End If

        Dim defaultEditor As EmbeddableEditorBase = Nothing

        Select Case resolvedStyle
            Case ColumnStyle.EditButton, ColumnStyle.Edit
                ' Take into account cell multi-line flag
                defaultEditor = If(Not Me.HasMask OrElse Me.IsCellMultiLine, Me.Layout.EditorWithText, Me.Layout.EditorWithMask)
                Exit Select
            Case ColumnStyle.TriStateCheckBox
                defaultEditor = Me.Layout.CheckEditorTriState
                Exit Select
            Case ColumnStyle.CheckBox
                defaultEditor = Me.Layout.CheckEditor
                Exit Select
            Case ColumnStyle.DropDownCalendar
                defaultEditor = Me.Layout.DateTimeEditor
                Exit Select
            Case ColumnStyle.Default

                ' Select the appropraite editor based on the column's value type 
                ' and the presence of a ValueList on the column					
        End Select


        ' Resolved styles not listed above, and Default, leave the result Nothing and go on to the
        ' data-type choice below.
        If defaultEditor IsNot Nothing Then
            Return defaultEditor
        End If

        ' Precedence: a value list beats a single-line mask, which beats the data type. Types not
        ' listed, such as Integer, get the text editor.
        If Not (Me.ValueList) Is Nothing Then
            defaultEditor = Me.GetDefaultEditorWithCombo()
        ElseIf Me.HasMask AndAlso (Not Me.IsCellMultiLine) Then
            ' Take into account cell multi-line flag				
            defaultEditor = Me.Layout.EditorWithMask

        ElseIf GetType(String) Is colDataType Then
            defaultEditor = Me.Layout.EditorWithText

        ElseIf GetType(Boolean) Is colDataType Then
            defaultEditor = Me.Layout.CheckEditor

        ElseIf GetType(System.DateTime) Is colDataType Then
            defaultEditor = Me.Layout.DateTimeEditor

        ElseIf GetType(System.Drawing.Color) Is colDataType Then
            defaultEditor = Me.Layout.ColorPickerEditor

        Else

            defaultEditor = Me.Layout.EditorWithText
        End If

        Return defaultEditor
    End Function

    ''' <summary>
    ''' Marks the cached editor stale. With a layout present, it also invalidates cached cell child
    ''' elements and repaints the grid.
    ''' </summary>
    Friend Sub DirtyDefaultEditor()
        Me.defaultEditorDirtyFlag = True
        If Not Me.Layout Is Nothing Then
            Me.Layout.BumpCellChildElementsCacheVersion()
            Me.Layout.DirtyGridElement()
        End If
    End Sub

    ''' <summary>
    ''' Without a band or layout there is no data type to check against, so any editor, even
    ''' Nothing, is accepted. Otherwise the editor must be non-null and able to render DataType.
    ''' </summary>
    Friend Function IsEditorAppropriate(ByVal editor As Infragistics.Win.EmbeddableEditorBase) As Boolean
        If Me.Band Is Nothing OrElse Me.Band.Layout Is Nothing Then
            Return True
        End If

        If Not (editor Is Nothing) AndAlso editor.CanRenderType(Me.DataType) Then
            Return True
        End If

        Return False

    End Function

    <Browsable(False), _
    DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
    Public Property Editor() As Infragistics.Win.EmbeddableEditorBase
        Get
            ' An editor set explicitly always wins, and the cache is not consulted.
            Dim ret As Infragistics.Win.EmbeddableEditorBase = Me.embeddableEditor

            If Not Nothing Is ret Then
                Return ret
            End If

            ' The cached editor is rebuilt only when it is missing or dirty. Reading EditorControl
            ' here may also resolve a pending control name.
            If Nothing Is Me.lastEmbeddableEditor OrElse Me.defaultEditorDirtyFlag Then
                Dim editorProvider As Infragistics.Win.IProvidesEmbeddableEditor = TryCast(Me.EditorControl, Infragistics.Win.IProvidesEmbeddableEditor)

                ' The control's editor is used only while it can still render the column's data
                ' type; otherwise the default is used.
                If editorProvider IsNot Nothing AndAlso Me.IsEditorAppropriate(editorProvider.Editor) Then
                    Me.lastEmbeddableEditor = editorProvider.Editor
                Else
                    Me.lastEmbeddableEditor = Me.GetDefaultEditor()
                End If

                Me.defaultEditorDirtyFlag = False
            End If

            Return Me.lastEmbeddableEditor
        End Get

        Set(ByVal value As Infragistics.Win.EmbeddableEditorBase)
            ' Assigning the current explicit editor again does nothing.
            If Me.embeddableEditor Is value Then
                Return
            End If

            If Not Nothing Is value Then
                If Not Me.IsEditorAppropriate(value) Then
                    Throw New ArgumentException(Infragistics.Shared.SR.GetString("LER_Exception_336", value.GetType().Name), Infragistics.Shared.SR.GetString("LER_Exception_337"))
                End If
            End If

            Dim setDefaultEditor As Boolean

            ' Reads the effective editor before the change to decide whether the cell in edit mode
            ' must be closed.
            Dim oldActiveEditor As Infragistics.Win.EmbeddableEditorBase = Me.Editor
            setDefaultEditor = True

            ' No edit-mode exit is needed when the new editor is already the effective one, or
            ' when clearing while the effective editor is already the default.
            If Nothing IsNot value AndAlso Object.ReferenceEquals(oldActiveEditor, value) Then
                setDefaultEditor = False
            End If

            If Nothing Is value AndAlso Object.ReferenceEquals(oldActiveEditor, Me.GetDefaultEditor()) Then
                setDefaultEditor = False
            End If

            Dim grid As UltraGrid = If(Me.Layout Is Nothing, Nothing, TryCast(Me.Layout.Grid, UltraGrid))
            If setDefaultEditor AndAlso Not grid Is Nothing Then
                Dim activeCell As UltraGridCell = grid.ActiveCell
                ' An active cell of this column that is in edit mode is taken out of edit mode
                ' before its editor is replaced.
                If Not activeCell Is Nothing AndAlso activeCell.IsInEditMode AndAlso (Object.ReferenceEquals(activeCell.Column, Me)) Then
                    activeCell.ExitEditMode(False, True)
                End If
            End If

            Me.embeddableEditor = value
            ' Cells cache child elements built by the old editor, so the cache version is bumped
            ' and the grid repainted.
            If Not Me.Layout Is Nothing Then
                Me.Layout.BumpCellChildElementsCacheVersion()
                Me.Layout.DirtyGridElement()
            End If
        End Set
    End Property

    ''' <summary>
    ''' Clears the explicit editor through the setter, so the edit-mode check and repaint still run.
    ''' </summary>
    Friend Sub ResetEditor()
        Me.Editor = Nothing
    End Sub

    <Infragistics.Shared.LocalizedDescription("LD_UltraGridColumnTypeConverter_P_EditorControl"), _
    TypeConverter(GetType(Design.ColumnEditorControlReferenceConverter))> _
    Public Property EditorControl() As System.Windows.Forms.Control
        Get
            ' A pending control name is resolved on first read. The name is then cleared whether
            ' or not a suitable control was found, so the lookup runs only once.
            If Me._editorControl Is Nothing AndAlso Not (editorControlName Is Nothing) Then
                Dim ctrl As Control

                ctrl = Me.FindEditorControlOnForm(editorControlName, Nothing)

                ' A control found by name is kept only if it supplies an editor that can render
                ' the column's data type.
                If TypeOf ctrl Is Infragistics.Win.IProvidesEmbeddableEditor AndAlso _
                    Me.IsEditorAppropriate((CType(ctrl, IProvidesEmbeddableEditor)).Editor) Then
                    Me._editorControl = ctrl
                End If

                Me.editorControlName = Nothing

            End If
            Return Me._editorControl
        End Get

        Set(ByVal value As System.Windows.Forms.Control)
            If Me._editorControl Is value Then
                Return
            End If

            ' A non-null control must implement IProvidesEmbeddableEditor, and its editor must
            ' pass IsEditorAppropriate; otherwise ArgumentException is thrown.
            If Not Nothing Is value Then
                If Not (TypeOf value Is Infragistics.Win.IProvidesEmbeddableEditor) Then
                    Throw New ArgumentException(Infragistics.Shared.SR.GetString("LE_ArgumentException_316"), Infragistics.Shared.SR.GetString("LE_ArgumentException_317"))
                End If
            End If

            Dim provider As Infragistics.Win.IProvidesEmbeddableEditor = TryCast(value, Infragistics.Win.IProvidesEmbeddableEditor)

            If Nothing IsNot provider Then
                Dim providerEditor As Infragistics.Win.EmbeddableEditorBase = provider.Editor

                If Not Me.IsEditorAppropriate(providerEditor) Then
                    Throw New ArgumentException(Infragistics.Shared.SR.GetString("LER_Exception_338", provider.GetType().Name), Infragistics.Shared.SR.GetString("LER_ArguementException_317"))
                End If
            End If

            Me._editorControl = value
            ' The effective editor may now come from this control, so the cached default is marked
            ' stale.
            Me.DirtyDefaultEditor()
        End Set
    End Property

    ''' <summary>
    ''' With controls Nothing, the search starts at the grid's form. It goes depth-first, testing
    ''' each control and then its children before moving on. Any exception, including a missing
    ''' band, layout or form, gives Nothing.
    ''' </summary>
    Private Function FindEditorControlOnForm(ByVal name As String, ByVal controls As Control.ControlCollection) As Control
        Try
            If controls Is Nothing Then
                Dim parentForm As Form = If((Not Me._band Is Nothing AndAlso Not Me._band.Layout Is Nothing AndAlso Not Me._band.Layout.Grid Is Nothing), _
                    Me._band.Layout.Grid.FindForm(), _
                    Nothing)

                If Not parentForm Is Nothing Then
                    controls = parentForm.Controls
                End If
            End If

            If Not controls Is Nothing Then
                Dim myControl As Control
                For Each ctrl As Control In controls
                    If TypeOf ctrl Is Infragistics.Win.IProvidesEmbeddableEditor AndAlso ctrl.Name.Equals(name) Then
                        Return ctrl
                    End If

                    myControl = Me.FindEditorControlOnForm(name, ctrl.Controls)
                    If Not myControl Is Nothing Then
                        Return myControl
                    End If
                Next
            End If
        Catch
        End Try

        Return Nothing
    End Function

    ''' <summary>
    ''' Only an actual control reference is serialized; a name that has not been resolved yet is not
    ''' counted.
    ''' </summary>
    Protected Function ShouldSerializeEditorControl() As Boolean
        Return Not (Nothing Is _editorControl)
    End Function

    Protected Sub ResetEditorControl()
        Me._editorControl = Nothing
    End Sub

    Private ReadOnly Property IValueListsCollectionProvider_Control() As System.Windows.Forms.Control Implements IValueListsCollectionProvider.Control
        Get
            ' Value lists are offered from the grid hosting this column's layout, or from nothing
            ' when the column is detached.
            If Me.Band Is Nothing OrElse Me.Band.Layout Is Nothing Then
                Return Nothing
            End If

            Return Me.Band.Layout.Grid
        End Get
    End Property

    Private ReadOnly Property IValueListsCollectionProvider_ValueLists() As ValueListsCollection Implements IValueListsCollectionProvider.ValueLists
        Get
            ' Returns Nothing, not an empty collection, when the layout has no value lists yet, so
            ' reading this never creates one.
            If Me.Band Is Nothing OrElse Me.Band.Layout Is Nothing OrElse _
                Not Me.Band.Layout.HasValueLists Then

                Return Nothing
            End If

            Return Me.Band.Layout.ValueLists
        End Get
    End Property

    ''' <summary>
    ''' A counter that cached cell elements compare against; bumping it makes them out of date.
    ''' </summary>
    Friend ReadOnly Property CellChildElementsCacheVersion() As Integer
        Get
            Return Me._cellChildElementsCacheVersion
        End Get
    End Property
    Friend Sub BumpCellChildElementsCacheVersion()
        Me._cellChildElementsCacheVersion += 1
    End Sub

    ' Added AutoSizeMode property to UltraGridColumn.
    '
    Public Property AutoSizeMode() As ColumnAutoSizeMode
        Get
            Return Me._autoSizeMode
        End Get
        Set(ByVal value As ColumnAutoSizeMode)
            ' Setting the same value does nothing. Values outside ColumnAutoSizeMode throw
            ' InvalidEnumArgumentException before any change is made.
            If Me._autoSizeMode <> value Then
                If Not [Enum].IsDefined(GetType(ColumnAutoSizeMode), value) Then
                    Throw New InvalidEnumArgumentException("AutoSizeMode", CInt(value), GetType(ColumnAutoSizeMode))
                End If

                Me._autoSizeMode = value

                MyBase.NotifyPropChange(PropertyIds.ColumnAutoSizeMode)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Goes through the setter, so the change notification fires when the value actually changes.
    ''' </summary>
    Public Sub ResetAutoSizeMode()
        Me.AutoSizeMode = ColumnAutoSizeMode.Default
    End Sub

    ''' <summary>
    ''' Only a non-default mode is written out by the designer.
    ''' </summary>
    Protected Function ShouldSerializeAutoSizeMode() As Boolean
        Return ColumnAutoSizeMode.Default <> Me.AutoSizeMode
    End Function

End Class

#End Region	' UltraGridColumn Class
