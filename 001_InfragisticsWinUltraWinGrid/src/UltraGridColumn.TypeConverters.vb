Imports System.ComponentModel
Imports System.ComponentModel.Design.Serialization
Imports System.Drawing.Design
Imports System.Globalization
Imports System.Reflection
Imports System.Windows.Forms.Design
Imports Infragistics.Shared
Imports Infragistics.Win

Partial Public Class UltraGridColumn
	Inherits KeyedSubObjectBase

#Region "Private Constants"

	' Minimum acceptable width for columns not in groups
	'
	Private Shared ReadOnly MinColWidthSetting As Integer = 10

#End Region

#Region "Properties"

	Friend ReadOnly Property AutoSizeModeResolved As ColumnAutoSizeMode
		Get
			' Turning off header sizing overrides any auto-size mode, including one set
			' explicitly on the column.
			If Not Me.Header.AllowSizing Then
				Return ColumnAutoSizeMode.None
			End If

			' An explicitly set mode wins; otherwise the band's resolved mode is inherited.
			If Me.ShouldSerializeAutoSizeMode() Then
				Return Me.AutoSizeMode
			End If

			Return Me.Band.ColumnAutoSizeModeResolved
		End Get
	End Property

#End Region

#Region "AppearanceCache class"

	Private NotInheritable Class AppearanceCache
		Friend data As AppearanceData
	End Class

#End Region

#Region "TraverseRowsCallback class"

	Private Class TraverseRowsCallback
		Implements RowsCollection.IRowCallback

		Private band As UltraGridBand = Nothing
		Private column As UltraGridColumn = Nothing
		Private nRows As Integer = 0
		Private calculatedRowCount As Integer = 0
		''' <summary>
		''' Read by the caller after traversal as the measured column width.
		''' </summary>
		Friend width As Integer = 0
		Private maxWidth As Integer = 0
		Private gr As Graphics = Nothing
		Private stringFormat As System.Drawing.StringFormat = Nothing

		Friend Sub New(column As UltraGridColumn, gr As Graphics, stringFormat As System.Drawing.StringFormat, nRows As Integer, maxWidth As Integer)
			Me.nRows = nRows
			calculatedRowCount = 0
			band = column.Band
			Me.column = column
			width = 0
			Me.maxWidth = maxWidth
			Me.gr = gr
			Me.stringFormat = stringFormat
		End Sub

		Private Function ProcessRow(row As UltraGridRow) As Boolean Implements RowsCollection.IRowCallback.ProcessRow
			' Group-by rows have no cell for this column. Returning True skips them without
			' counting them toward nRows, so traversal goes on into their child rows.
			If TypeOf row Is UltraGridGroupByRow Then
				Return True
			End If

			calculatedRowCount += 1
			' The result is the widest cell text seen so far. It starts at 0, so zero data
			' rows give a width of 0.
			width = Math.Max(width, column.CalculateCellTextWidth(row, gr, stringFormat, maxWidth))

			' Once any row reaches maxWidth, no wider result is possible, so the width is
			' clamped and False stops the traversal early. A maxWidth of 0 or less disables
			' both the clamp and the early stop.
			If maxWidth > 0 AndAlso width > maxWidth Then
				width = maxWidth
				Return False
			End If

			' An nRows of 0 means no limit, so every row is measured. With nRows = 50,
			' traversal stops after the 50th data row.
			If nRows <> 0 AndAlso calculatedRowCount >= nRows Then
				Return False
			End If

			Return True
		End Function
	End Class

#End Region

#Region "UltraGridColumnTypeConverter class"

	''' <summary>
	''' Used to convert a Columns object.
	''' </summary>
	Public NotInheritable Class UltraGridColumnTypeConverter
		Inherits ExpandableObjectConverter

		''' <summary>
		''' Returns whether this converter can convert an object to the given destination type.
		''' </summary>
		''' <param name="context">An <see cref="ITypeDescriptorContext"/> that provides a format context.</param>
		''' <param name="destinationType">The <see cref="Type"/> to convert to </param>
		''' <returns><b>True</b> if this <see cref="TypeConverter"/> can perform the conversion; otherwise, <b>false</b>.</returns>
		Public Overrides Function CanConvertTo(
			context As ITypeDescriptorContext,
			destinationType As Type) As Boolean
			' Only intresed in this type
			'
			If destinationType Is GetType(InstanceDescriptor) Then
				' InstanceDescriptor is what designer serialization asks for to emit
				' constructor calls for the column.
				Return True
			End If

			Return MyBase.CanConvertTo(context, destinationType)
		End Function

		''' <summary>
		''' Returns a collection of properties for the type of array specified by the value parameter.
		''' </summary>
		''' <param name="context">An <see cref="ITypeDescriptorContext"/> that provides a format context.</param>
		''' <param name="value">An <see cref="Object"/> that specifies the type of array for which to get properties.</param>
		''' <param name="attributes">An array of type <see cref="Attribute"/> that will be used as a filter.</param>
		''' <returns>A <see cref="PropertyDescriptorCollection"/> with the properties that are exposed for this data type, or <b>null</b> if there are no properties.</returns>
		Public Overrides Function GetProperties(context As ITypeDescriptorContext, value As Object, attributes As System.Attribute()) As System.ComponentModel.PropertyDescriptorCollection
			Dim pdc As PropertyDescriptorCollection = MyBase.GetProperties(context, value, attributes)

			Dim column As UltraGridColumn = TryCast(value, UltraGridColumn)

			' Filtering applies only when the column belongs to a drop-down. Columns of a
			' normal grid, or columns not yet attached to a band and layout, get the full
			' property list.
			If pdc IsNot Nothing AndAlso
					column IsNot Nothing AndAlso
					column._band IsNot Nothing AndAlso
					column._band.Layout IsNot Nothing AndAlso
					TypeOf column._band.Layout.Grid Is UltraDropDownBase Then
				Dim legalPropCount As Integer = 0

				Dim i As Integer

				For i = 0 To pdc.Count - 1
					If FilterOutProperty(pdc(i)) Then
						Continue For
					End If

					legalPropCount += 1
				Next

				' Two passes size the array exactly. When every property is filtered out,
				' legalPropCount is 0 and this creates an empty array, not a negative-sized
				' one.
				Dim pds As PropertyDescriptor() = New PropertyDescriptor(legalPropCount - 1) {}

				Dim j As Integer = 0

				For i = 0 To pdc.Count - 1
					If FilterOutProperty(pdc(i)) Then
						Continue For
					End If

					pds(j) = pdc(i)
					j += 1
				Next

				Return New PropertyDescriptorCollection(pds)
			End If
			Return pdc
		End Function

		Private Function FilterOutProperty(pd As PropertyDescriptor) As Boolean
			' Matching is by DisplayName, so a property whose display name is changed or
			' localized is no longer hidden.
			Select Case pd.DisplayName
				Case "AllowGroupBy",
					"AutoEdit",
					"AutoSizeEdit",
					"ButtonDisplayStyle",
					"CellActivation",
					"CellButtonAppearance",
					"HiddenWhenGroupBy",
					"MaskClipMode",
					"MaskDataMode",
					"MaskDisplayMode",
					"MaskInput",
					"MaskLiteralsAppearance",
					"MaxDate",
					"MinDate",
					"MaxValue",
					"MinValue",
					"Nullable",
					"PromptChar",
					"TabStop",
					"ValueList",
					"VertScrollBar"
					Return True
			End Select

			Return False
		End Function

		''' <summary>
		''' Converts the given column to the specified destination type.
		''' </summary>
		''' <param name="context">An <see cref="ITypeDescriptorContext"/> that provides a format context.</param>
		''' <param name="culture">A <see cref="CultureInfo"/> object. If a null reference (<b>Nothing</b> in Visual Basic) is passed, the current culture is assumed.</param>
		''' <param name="value">The <see cref="Object"/> to convert</param>
		''' <param name="destinationType">The <see cref="Type"/> to convert the value parameter to.</param>
		''' <returns>An <see cref="Object"/> that represents the converted value.</returns>
		Public Overrides Function ConvertTo(
			context As ITypeDescriptorContext,
			culture As CultureInfo,
			value As Object,
			destinationType As Type) As Object
			If destinationType Is Nothing Then
				' A null destination type is rejected here instead of being passed to the base
				' converter.
				Throw New ArgumentNullException(SR.GetString("LE_ArgumentNullException_20"))
			End If

			If destinationType Is GetType(InstanceDescriptor) AndAlso
					TypeOf value Is UltraGridColumn Then
				Dim column As UltraGridColumn = DirectCast(value, UltraGridColumn)

				' -1 means not sorted or not yet in a band, and it selects a constructor
				' without sort arguments.
				Dim sortedIndex As Integer = If(column.Band IsNot Nothing, column.Band.SortedColumns.IndexOf(column), -1)

				Dim groupIndex As Integer = If(column.Group IsNot Nothing, column.Group.Columns.IndexOf(column), -1)

				Dim unboundRelativePos As Integer = column.UnboundRelativePosition

				' In IDE, an image button was causing an assert from ValueListCollection class.
				' Here the valueList was of the type ImageButton. It's a hole in the ValueListsCollection
				' class.
				'
				Dim valueListKey As Object = Nothing
				Dim columnValueList As IValueList = column.ValueList
				' Only these two value list types produce a key: a ValueList by its
				' InternalID, a drop-down by its Name. Any other IValueList leaves the key
				' Nothing, so it is not written to designer code.
				If TypeOf columnValueList Is ValueList Then
					valueListKey = DirectCast(columnValueList, ValueList).InternalID
				ElseIf TypeOf columnValueList Is UltraDropDown Then
					valueListKey = DirectCast(columnValueList, UltraDropDown).Name
				End If

				Dim ctor As ConstructorInfo

				' The branch order picks the richest constructor the column needs, and every
				' branch passes key and relative position even when they are -1 or Nothing.
				' Each Type array must match, in count and order, the object array built for
				' the same condition below; otherwise GetConstructor returns Nothing.
				If groupIndex >= 0 AndAlso sortedIndex >= 0 Then
					ctor = GetType(UltraGridColumn).GetConstructor(
						New Type() {GetType(String), GetType(Integer), GetType(Object), GetType(Integer), GetType(Integer), GetType(Integer), GetType(Integer), GetType(SortIndicator), GetType(Boolean)}
						)

				ElseIf groupIndex >= 0 Then
					ctor = GetType(UltraGridColumn).GetConstructor(
						New Type() {GetType(String), GetType(Integer), GetType(Object), GetType(Integer), GetType(Integer), GetType(Integer)}
						)

				ElseIf sortedIndex >= 0 Then
					ctor = GetType(UltraGridColumn).GetConstructor(
						New Type() {GetType(String), GetType(Integer), GetType(Object), GetType(Integer), GetType(SortIndicator), GetType(Boolean)}
						)

					' If valueListKey is not null, then we need to include relative position
					' otherwise the constructor cannot be found.
					'
				ElseIf valueListKey IsNot Nothing Then
					ctor = GetType(UltraGridColumn).GetConstructor(
						New Type() {GetType(String), GetType(Integer), GetType(Object)}
						)

				ElseIf unboundRelativePos >= 0 Then
					ctor = GetType(UltraGridColumn).GetConstructor(
						New Type() {GetType(String), GetType(Integer)}
						)

				Else
					ctor = GetType(UltraGridColumn).GetConstructor(
						New Type() {GetType(String)}
						)

				End If

				' When no matching constructor exists, nothing is returned here and the call
				' falls through to the base converter, so designer code loses the sort, group
				' and value list settings.
				If ctor IsNot Nothing Then
					If groupIndex >= 0 AndAlso sortedIndex >= 0 Then
						Return New InstanceDescriptor(
							ctor,
							New Object() {column.Key, unboundRelativePos, valueListKey, column.Group.InternalID, groupIndex, column.Level, sortedIndex, column.SortIndicator, column.isGroupByColumn},
							False)
					ElseIf groupIndex >= 0 Then
						' If valueListKey is not null, then we need to include relative position
						' otherwise the constructor cannot be found.
						'
						Return New InstanceDescriptor(
							ctor,
							New Object() {column.Key, unboundRelativePos, valueListKey, column.Group.InternalID, groupIndex, column.Level},
							False)

					ElseIf sortedIndex >= 0 Then
						' If valueListKey is not null, then we need to include relative position
						' otherwise the constructor cannot be found.
						'
						Return New InstanceDescriptor(
							ctor,
							New Object() {column.Key, unboundRelativePos, valueListKey, sortedIndex, column.SortIndicator, column.isGroupByColumn},
							False)

						' If valueListKey is not null, then we need to include relative position
						' otherwise the constructor cannot be found.
						'
					ElseIf valueListKey IsNot Nothing Then
						Return New InstanceDescriptor(
							ctor,
							New Object() {column.Key, unboundRelativePos, valueListKey},
							False)

					ElseIf unboundRelativePos >= 0 Then
						Return New InstanceDescriptor(
							ctor,
							New Object() {column.Key, unboundRelativePos},
							False)
					Else
						Return New InstanceDescriptor(
							ctor,
							New Object() {column.Key},
							False)

					End If
				End If
			End If

			Return MyBase.ConvertTo(context, culture, value, destinationType)
		End Function
	End Class

#End Region

End Class

''' <summary>
''' Provides an implementation for a column-setting for a specific band.
''' </summary>
Friend Class ColumnCloneData
	Friend posChanged As PosChanged

	Friend clonedFromCol As UltraGridColumn
	Friend width As Integer
	Friend visiblePosition As Integer
	Friend group As UltraGridGroup
	Friend level As Integer

	Friend Sub New()
		clonedFromCol = Nothing
		group = Nothing
		width = 0
		visiblePosition = 0
		level = 0
	End Sub
End Class

Friend Class ChapteredColumnType
End Class

''' <summary>
''' UI Type Editor for a collection of columns
''' </summary>
Public Class ColumnUITypeEditor
	Inherits UITypeEditor

	''' <summary>
	''' Return the UITypeEditorEditStyle
	''' </summary>
	Public Overrides Function GetEditStyle(context As ITypeDescriptorContext) As UITypeEditorEditStyle
		Return UITypeEditorEditStyle.Modal
	End Function

	''' <summary>
	''' Edit the Value
	''' </summary>
	Public Overrides Function EditValue(context As ITypeDescriptorContext, provider As IServiceProvider, value As Object) As Object
		' Without a context instance, a provider or an editor service, the value is returned
		' untouched.
		If context IsNot Nothing AndAlso context.Instance IsNot Nothing AndAlso provider IsNot Nothing Then
			Dim editorService As IWindowsFormsEditorService = Nothing

			editorService = DirectCast(provider.GetService(GetType(IWindowsFormsEditorService)), IWindowsFormsEditorService)
			If editorService IsNot Nothing AndAlso value IsNot Nothing AndAlso TypeOf value Is ColumnsCollection Then
				Dim sortEditor As ColumnEditorDialog = Nothing
				' Any exception from the dialog is swallowed, and the same collection
				' reference is returned either way.
				Try
					sortEditor = New ColumnEditorDialog(TryCast(value, ColumnsCollection))
					editorService.ShowDialog(sortEditor)
				Catch
				Finally
					If sortEditor IsNot Nothing Then
						sortEditor.Dispose()
					End If
				End Try
			End If
		End If

		Return (value)
	End Function
End Class

''' <summary>
''' UI Type Editor for UltraGridColumn.DataType Property
''' </summary>
Public Class ColumnDataTypeUITypeEditor
	Inherits UITypeEditor

	''' <summary>
	''' Return the UITypeEditorEditStyle
	''' </summary>
	Public Overrides Function GetEditStyle(context As ITypeDescriptorContext) As UITypeEditorEditStyle
		Return UITypeEditorEditStyle.DropDown
	End Function

	''' <summary>
	'''  Preliminary support for the UITypeEditor.
	''' </summary>
	Public Overrides Function EditValue(context As ITypeDescriptorContext, provider As System.IServiceProvider, value As Object) As Object
		If context IsNot Nothing AndAlso context.Instance IsNot Nothing AndAlso provider IsNot Nothing Then
			' Kept in a field so OnListClick can close the drop-down it opened.
			Me.edSvc = DirectCast(provider.GetService(GetType(IWindowsFormsEditorService)), IWindowsFormsEditorService)
			If Me.edSvc IsNot Nothing Then
				Dim column As UltraGridColumn = TryCast(context.Instance, UltraGridColumn)

				If column Is Nothing Then
					Return value
				End If

				' Only unbound columns may have their data type chosen here; bound columns
				' take it from the data source.
				If column.IsBound Then
					Throw New NotSupportedException(SR.GetString("LE_NotSupportedException_102"))
				End If

				' check unbound only
				Dim dropListBox As DropDownListBox = New DropDownListBox(New Object() {GetType(String), GetType(Boolean), GetType(Integer),
																					  GetType(Double), GetType(Single), GetType(DateTime), GetType(UInteger), GetType(Long),
																					  GetType(Short), GetType(ULong), GetType(UShort), GetType(Decimal), GetType(Byte),
																					  GetType(SByte), GetType(Guid), GetType(Color)},
					GetType(String)
					)

				AddHandler dropListBox.Click, AddressOf OnListClick
				' Shrinks the list to fit its items, so a short list shows no empty space
				' below the last type.
				If dropListBox.PreferredHeight < dropListBox.Height Then
					dropListBox.Height = dropListBox.PreferredHeight
				End If

				Me.edSvc.DropDownControl(dropListBox)
				' Closing the drop-down without clicking an item keeps the previous value,
				' even when an item is selected.
				If dropListBox.SelectedItem IsNot Nothing AndAlso dropListBox.WasItemClicked Then
					value = TryCast(dropListBox.SelectedItem, Type)
				End If
			End If

		End If
		Return value
	End Function

	''' <summary>
	''' Closing the drop-down makes DropDownControl return, so a single click commits the
	''' choice.
	''' </summary>
	Private Sub OnListClick(sender As Object, e As EventArgs)
		If Me.edSvc IsNot Nothing Then
			Me.edSvc.CloseDropDown()
		End If
	End Sub

	Private edSvc As IWindowsFormsEditorService = Nothing

End Class

Namespace Design

	''' <summary>
	''' Used to restrict the selection in an editor control property to only those 
	''' objects implementing the <see cref="IProvidesEmbeddableEditor"/> interface.
	''' </summary>
	Public Class ColumnEditorControlReferenceConverter
		Inherits ComponentConverter

		''' <summary>
		''' Initializes a new instance of the <see cref="ColumnEditorControlReferenceConverter"/> class
		''' </summary>
		''' <param name="type"></param>
		Public Sub New(type As Type)
			MyBase.New(type)
		End Sub

		''' <summary>
		''' Returns whether the property can be set to the specified value.
		''' </summary>
		''' <param name="context">An <see cref="ITypeDescriptorContext"/> that provides a format context.</param>
		''' <param name="value">An <see cref="Object"/> to examine</param>
		''' <returns>True if the value is permissible.</returns>
		Protected Overrides Function IsValueAllowed(context As ITypeDescriptorContext, value As Object) As Boolean
			' A null context, or an instance that is not a column, rejects every value.
			Dim column As UltraGridColumn = TryCast(context?.Instance, UltraGridColumn)

			If column IsNot Nothing Then
				' Nothing is always allowed, so the editor control can be cleared.
				If value Is Nothing Then
					Return True
				End If

				Dim eb As IProvidesEmbeddableEditor = TryCast(value, IProvidesEmbeddableEditor)

				If eb IsNot Nothing Then
					Dim editor As EmbeddableEditorBase = eb.Editor

					' Accepted only when the control supplies an editor that the column considers
					' appropriate.
					If editor IsNot Nothing AndAlso column.IsEditorAppropriate(editor) Then
						Return True
					End If
				End If
			End If

			Return False
		End Function

		''' <summary>
		''' Indicates whether this object supports properties. By default, this is true.
		''' </summary>
		''' <param name="context">An <see cref="ITypeDescriptorContext"/> that provides a format context.</param>
		''' <returns><b>True</b> if <see cref="ExpandableObjectConverter.GetProperties"/> should be called. Otherwise, <b>false</b>.</returns>
		Public Overrides Function GetPropertiesSupported(context As ITypeDescriptorContext) As Boolean
			' Returning False keeps the selected control from being expanded into its own
			' properties.
			Return False
		End Function

	End Class

End Namespace
