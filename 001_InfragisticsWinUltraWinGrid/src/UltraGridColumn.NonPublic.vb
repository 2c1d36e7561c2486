Imports System.ComponentModel
Imports System.Security.Permissions
Imports Infragistics.[Shared].Serialization
Imports System.Runtime.Serialization

Imports Infragistics.Win

Imports Infragistics.Win.UltraWinGrid.Design

Imports System.ComponentModel.Design ' For CodeDOM serialization

Imports System.ComponentModel.Design.Serialization ' for codedom serialization

Imports Infragistics.[Shared]
Imports System.Reflection
Imports System.Drawing.Design
Imports System.Globalization

Partial Public Class UltraGridColumn
    Inherits Infragistics.[Shared].KeyedSubObjectBase
    Implements ISerializable

#Region "Non-Public Properties"

#Region "GetMinWidth"

    ''' <summary>
    ''' Returns an explicit minimum width when one is set, otherwise a floor that depends on the
    ''' resolved style.
    ''' </summary>
    Protected Function GetMinWidth() As Integer
        If Me._minWidth > 0 Then
            Return Me._minWidth
        End If

        Dim vertScrollBarWidth As Integer = 0

        ' Styles that draw a button, drop-down or check box in the cell keep at least the
        ' system vertical scroll bar width. All other styles keep 8 pixels.
        Select Case Me.StyleResolved
            Case ColumnStyle.EditButton, ColumnStyle.CheckBox, ColumnStyle.TriStateCheckBox, ColumnStyle.DropDown, ColumnStyle.DropDownList, ColumnStyle.DropDownValidate, ColumnStyle.DropDownCalendar
                vertScrollBarWidth = SystemInformation.VerticalScrollBarWidth
            Case Else
                vertScrollBarWidth = 8
        End Select

        ' _minWidth is zero or negative here, so the style floor is always the result. For
        ' example, a DropDown column with 17 pixel scroll bars gets 17, and a plain edit
        ' column gets 8.
        Return Math.Max(Me._minWidth, vertScrollBarWidth)
    End Function

#End Region ' GetMinWidth

#Region "HasDropDown"

    ''' <summary>
    ''' False when the column has no editor.
    ''' </summary>
    Friend ReadOnly Property HasDropDown As Boolean
        Get
            Dim columnEditor As EmbeddableEditorBase = Me.Editor
            Return columnEditor IsNot Nothing AndAlso columnEditor.SupportsDropDown
        End Get
    End Property

#End Region ' HasDropDown

#Region "PerformAutoResize Methods For Compatibility"

    ''' <summary>
    ''' Column autoresize overload. Based on user specified number of rows.
    ''' </summary>
    ''' <remarks>Autoresizing column width based on two factors: 
    ''' 1. column heading's text width and 
    ''' 2. Width of the longest cell's data amongst the first 'nRows' visible rows.
    ''' </remarks>
    ''' <param name="nRows">Number of rows to examine (Must be greater than zero)</param>
    Public Sub PerformAutoResize(ByVal nRows As Integer)
        ' Zero and negative counts are rejected because PerformAutoResizeHelper reads -1 as
        ' "visible rows" and 0 as "all rows in band". Letting them through would silently
        ' change what gets measured.
        If nRows <= 0 Then
            Throw New ArgumentOutOfRangeException("nRows", nRows, Infragistics.[Shared].SR.GetString("LER_ArgumentException_3"))
        End If

        Me.PerformAutoResizeHelper(Nothing, nRows)
    End Sub

    ''' <summary>
    ''' Column autoresize overload. Based on user specified number of rows.
    ''' </summary>
    ''' <remarks>Autoresizing column width based on two factors: 
    ''' 1. column heading's text width and 
    ''' 2. Width of the longest cell's data amongst the first 'nRows' visible rows.
    ''' </remarks>
    ''' <param name="rows">The collection of rows in which the autosize should occur.</param>
    ''' <param name="nRows">Number of rows to examine (Must be greater than zero)</param>
    Friend Sub PerformAutoResize(ByVal rows As RowsCollection, ByVal nRows As Integer)
        If nRows <= 0 Then
            Throw New ArgumentOutOfRangeException("nRows", nRows, Infragistics.[Shared].SR.GetString("LER_ArgumentException_3"))
        End If

        Me.PerformAutoResizeHelper(rows, nRows)
    End Sub

    ''' <summary>
    ''' Column autoresize overload. Based on user specified choice: 1 - visible rows, 2 - all rows in band.
    ''' </summary>
    ''' <remarks>Autoresizing column width based on two factors: 
    ''' 1. column heading's text width and 
    ''' 2. Width of the longest cell's data amongst the first 'nRows' visible rows or 
    '''    all row depending on the 'rowChoice' choice.
    ''' </remarks>
    ''' <param name="autoSizeType">Value indicates if either visible rows or all rows should be measured.</param>
    Public Sub PerformAutoResize(ByVal autoSizeType As PerformAutoSizeType)
        ' AllRowsInBand maps to the sentinel 0 and every other value maps to -1. These are the
        ' values the count overloads refuse.
        Me.PerformAutoResizeHelper(Nothing, If(PerformAutoSizeType.AllRowsInBand = autoSizeType, 0, -1))
    End Sub

    ''' <summary>
    ''' Column autoresize overload. Based on all visible rows existing in the band.
    ''' </summary>
    ''' <remarks>Autoresizing column width based on two factors: 
    ''' 1. column heading's text width and 
    ''' 2. Width of the longest cell's data amongst all visible rows.
    ''' </remarks>
    Public Sub PerformAutoResize()
        Me.PerformAutoResize(PerformAutoSizeType.VisibleRows)
    End Sub

    ''' <summary>
    ''' Column autoresize overload. Based on user specified choice: -1 - visible rows, 0 - all rows in band.
    ''' </summary>
    ''' <remarks>Autoresizing column width based on two factors: 
    ''' 1. column heading's text width and 
    ''' 2. Width of the longest cell's data amongst the first 'nRows' visible rows or 
    '''    all rows depending on the 'nRows'.
    ''' </remarks>
    ''' <param name="rows">The collection of rows in which the autosize should occur.</param>
    ''' <param name="nRows">Specified choice to determine if either visible rows or all rows in band should be measured.</param>
    Friend Sub PerformAutoResizeHelper(ByVal rows As RowsCollection, ByVal nRows As Integer)
        ' A disposed column, or one detached from its band, layout or grid, keeps its width
        ' unchanged.
        If MyBase.Disposed OrElse
            Me._band Is Nothing OrElse
            Me.Layout Is Nothing OrElse
            Me.Layout.Disposed OrElse
            Me.Layout.Grid Is Nothing Then
            Return
        End If

        ' Cap for measured text: 10000 pixels, or the active column scroll region's clipped
        ' extent if that is larger.
        Dim maxColWidth As Integer = Math.Max(10000, Me.Layout.ActiveColScrollRegion.ClippedExtent)

        Dim headerWidth As Integer = Me.CalculateHeaderTextWidth(maxColWidth)

        Dim cellWidth As Integer = Me.CalculateMaxCellTextWidth(maxColWidth, rows, nRows)

        ' If the style is set to EditButton then reserve space for the
        ' edit button.
        If ColumnStyle.EditButton = Me.Style Then
            ' This tests Style rather than StyleResolved, so only an explicitly set EditButton
            ' style adds room for the button here.
            cellWidth += SystemInformation.VerticalScrollBarWidth
        End If

        ' The column never ends up narrower than its header needs.
        cellWidth = Math.Max(headerWidth, cellWidth)

        Me.Width = cellWidth
    End Sub

#End Region ' PerformAutoResize Methods For Compatibility

#Region "CalculateHeaderTextWidth"

    ''' <summary>
    ''' Header width is the caption measured in the resolved header font, plus a border on each
    ''' side, plus a fixed width for each header button shown. A 60 pixel caption with border 1
    ''' on a sorted column gives 60 + 2 + SORTIND_WIDTH + 2.
    ''' </summary>
    Friend Function CalculateHeaderTextWidth(ByVal maxColWidth As Integer) As Integer
        Dim referenceGraphics As Graphics = DrawUtility.CreateReferenceGraphics(Me.Layout.Grid)
        Dim appDataHeaderFont As New AppearanceData()

        Me.Header.ResolveAppearance(appDataHeaderFont)

        Dim headerFont As Font = Me.Layout.Grid.Font

        Dim tempFont As Font = Nothing

        If appDataHeaderFont.HasFontData Then
            ' CreateFont may return Nothing, in which case the grid font is kept. Only a font
            ' created here is disposed below.
            tempFont = appDataHeaderFont.CreateFont(headerFont)

            If tempFont IsNot Nothing Then
                headerFont = tempFont
            End If
        End If

        Dim borderThickness As Integer = Me.Layout.GetBorderThickness(Me._band.BorderStyleHeaderResolved)

        ' Passing maxColWidth as the layout width keeps a wrapped caption within the cap.
        ' Size.Ceiling rounds fractional widths up.
        Dim cellWidth As Integer = Size.Ceiling(referenceGraphics.MeasureString(
            Me.Header.Caption, headerFont, maxColWidth)).Width _
            + 2 * borderThickness

        ' SortIndicator
        If Me._band.HasSortedColumns AndAlso Me._band.SortedColumns.Exists(Me.Key) Then
            cellWidth += SortIndicatorUIElement.SORTIND_WIDTH + 2
        End If

        ' Allot space for the "Swap Column" button, if it's visible.
        If Me.Header IsNot Nothing AndAlso Me.Header.AllowSwapping Then
            cellWidth += SwapButtonUIElement.SWAP_DROPDOWN_BUTTON_WIDTH
        End If

        ' Add in the filter button size.
        If Me.Header IsNot Nothing AndAlso Me.Header.AllowRowFiltering Then
            cellWidth += FilterDropDownButtonUIElement.FILTER_DROPDOWN_BUTTON_WIDTH
        End If

        ' Add in the row summaries button size.
        If Me.Header IsNot Nothing AndAlso Me.Header.AllowRowSummaries Then
            cellWidth += RowSummariesButtonUIElement.ROW_SUMMARIES_BUTTON_WIDTH
        End If

        If tempFont IsNot Nothing Then tempFont.Dispose()

        referenceGraphics.Dispose()

        Return cellWidth
    End Function

#End Region ' CalculateHeaderTextWidth

#Region "CalculateCellTextWidth"

    ''' <summary>
    ''' Width one row's cell needs. Group-by rows and rows of other bands return 0, so they
    ''' never become the maximum.
    ''' </summary>
    Private Function CalculateCellTextWidth(ByVal row As UltraGridRow,
                                            ByVal gr As Graphics,
                                            ByVal textFormat As StringFormat,
                                            ByVal maxColWidth As Integer) As Integer
        ' Ignore groupby rows
        '
        If TypeOf row Is UltraGridGroupByRow Then
            Return 0
        End If

        ' A column must be considered only if it belongs to that band.
        '
        If row.Band IsNot Me.Band Then
            Return 0
        End If

        ' In case of an editor the size comes from the editor.
        ' 
        Dim cellTextWidth As Integer = 0

        ' Without an editor the width is padding on both sides, plus the drop-down indicator,
        ' plus the measured text. Padding 2, no drop-down and 50 pixel text give 2 * 2 + 0 +
        ' 50 = 54.
        If Me.Editor Is Nothing Then
            Dim indicatorWidth As Integer = If(Me.HasDropDown, SystemInformation.VerticalScrollBarWidth, 0)

            Dim cellHPadding As Integer = Me._band.CellPaddingResolved

            Dim cellFont As Font = Me.Layout.Grid.Font
            Dim tempFont As Font = Nothing
            Dim cellText As String = Me.GetCellText(row)

            Dim cellAppearance As New AppearanceData()
            row.ResolveCellAppearance(Me, cellAppearance)

            If cellAppearance.HasFontData Then
                tempFont = cellAppearance.CreateFont(cellFont)

                If tempFont IsNot Nothing Then
                    cellFont = tempFont
                End If
            End If

            ' calculate the text width
            cellTextWidth = cellHPadding * 2 _
                + indicatorWidth _
                + Size.Ceiling(gr.MeasureString(cellText, cellFont, maxColWidth, textFormat)).Width

            ' A centered image adds no width. Any other image alignment adds the height of the
            ' rect returned by GetCellRect.
            If cellAppearance.Image IsNot Nothing AndAlso
                HAlign.Center <> cellAppearance.ImageHAlign Then
                Dim rectImage As New Rectangle()
                row.GetCellRect(Me, rectImage, cellAppearance)

                cellTextWidth += rectImage.Height
            End If

            ' Only the font created from the appearance is disposed; the grid's font is left
            ' alone.
            If tempFont IsNot Nothing Then tempFont.Dispose()
            tempFont = Nothing
        Else
            ' Calculate the width using the GetSize of the editor.
            ' 
            cellTextWidth = Me.Editor.GetSize(Me.EditorOwnerInfo, row, False, True, False).Width
        End If

        Return cellTextWidth
    End Function

#End Region ' CalculateCellTextWidth

#Region "CalculateMaxCellTextWidth"

    Friend Function CalculateMaxCellTextWidth(ByVal maxColWidth As Integer,
                                              ByVal rows As RowsCollection,
                                              ByVal nRows As Integer) As Integer
        Dim gr As Graphics = DrawUtility.CreateReferenceGraphics(Me.Layout.Grid)

        ' Multi-line cells are measured with no flags, so text wraps at the measuring width.
        ' Single-line cells use NoWrap and measure one line.
        Dim nSFlags As StringFormatFlags = CType(0, StringFormatFlags)

        If Me.IsCellMultiLine = False Then
            nSFlags = StringFormatFlags.NoWrap
        End If

        Dim textFormat As New StringFormat(nSFlags)

        ' Holds the resolved cell spacing. It is taken off the measuring width and added back
        ' as margin once the widest cell is known.
        Dim cellPadding As Integer = Me._band.CellSpacingResolved

        Dim borderThickness As Integer = Me.Layout.GetBorderThickness(Me._band.BorderStyleCellResolved)

        ' This is the width used to measure text: the cap minus the cell spacing plus both
        ' borders. With cap 10000, spacing 2 and border 1: 10000 - 2 + 2 = 10000.
        Dim stringWidth As Integer = maxColWidth - cellPadding _
            + 2 * borderThickness

        Dim valueWidth As Integer = 0

        ' Negative nRows measures the rows visible in every row scroll region. Otherwise the
        ' band's rows are traversed, starting from the given rows or from the layout's root
        ' rows when rows is Nothing.
        If nRows < 0 Then
            For i As Integer = 0 To Me.Layout.RowScrollRegions.Count - 1
                Dim scrollRegion As RowScrollRegion = Me.Layout.RowScrollRegions(i)

                For j As Integer = 0 To scrollRegion.VisibleRows.Count - 1
                    valueWidth = Math.Max(valueWidth, Me.CalculateCellTextWidth(
                        scrollRegion.VisibleRows(j).Row,
                        gr,
                        textFormat,
                        stringWidth))

                    ' Once a cell reaches the measuring width, nothing wider can count, so the
                    ' scan of this region stops. The outer loop still continues with the next
                    ' row scroll region.
                    If valueWidth > stringWidth Then
                        valueWidth = stringWidth
                        Exit For
                    End If
                Next
            Next

            ' Always add in the cell spacing as right and left margin.
            ' 
            valueWidth = Math.Min(maxColWidth,
                valueWidth + cellPadding + 2 * borderThickness)
        Else
            ' The callback receives the row limit and the measuring width. Its width field
            ' holds the widest cell after the traversal. The final width adds spacing and
            ' borders, capped at maxColWidth: widest 120, spacing 2, border 1 gives Min(10000,
            ' 124) = 124.
            Dim callback As New TraverseRowsCallback(
                Me, gr, textFormat, nRows, stringWidth)

            If rows IsNot Nothing Then
                rows.InternalTraverseRowsHelper(Me.Band, callback, True)
            Else
                Me.Layout.Rows.InternalTraverseRowsHelper(Me.Band, callback, True)
            End If

            ' Always add in the cell spacing as right and left margin.
            ' 
            valueWidth = Math.Min(maxColWidth,
                callback.width + cellPadding + 2 * borderThickness)
        End If

        If textFormat IsNot Nothing Then textFormat.Dispose()
        textFormat = Nothing

        If gr IsNot Nothing Then gr.Dispose()
        gr = Nothing

        Return valueWidth
    End Function

#End Region ' CalculateMaxCellTextWidth

#Region "ShouldCellValueBeDisplayedInCard"

    ''' <summary>
    ''' Compressed card rows follow their compression state. Cards that are not variable height
    ''' show every cell. Variable-height cards hide Nothing, DBNull, blank strings, numeric zero
    ''' and the null character.
    ''' </summary>
    Friend Function ShouldCellValueBeDisplayedInCard(ByVal row As UltraGridRow) As Boolean
        If row IsNot Nothing AndAlso row.IsCardStyleCompressed Then
            Return Not row.IsCardCompressed
        End If

        If CardStyle.VariableHeight <> Me.Band.CardSettings.Style Then
            Return True
        End If

        ' In a variable-height card with no row there is nothing to test, so the cell is
        ' hidden.
        If row Is Nothing Then
            Return False
        End If

        Dim value As Object = Me.GetCellValue(row)
        If value Is Nothing _
            OrElse TypeOf value Is DBNull Then
            Return False
        End If

        If TypeOf value Is String Then
            Return DirectCast(value, String).Trim().Length > 0
        End If

        ' A boxed value unboxes only to its exact type, so each numeric type needs its own
        ' test. A boxed Integer never matches the Long branch.
        If TypeOf value Is Integer Then
            Return 0 <> DirectCast(value, Integer)
        End If
        If TypeOf value Is UInteger Then
            Return 0 <> DirectCast(value, UInteger)
        End If

        If TypeOf value Is Short Then
            Return 0 <> DirectCast(value, Short)
        End If
        If TypeOf value Is UShort Then
            Return 0 <> DirectCast(value, UShort)
        End If

        If TypeOf value Is Long Then
            Return 0 <> DirectCast(value, Long)
        End If
        If TypeOf value Is ULong Then
            Return 0 <> DirectCast(value, ULong)
        End If

        If TypeOf value Is Decimal Then
            Return 0D <> DirectCast(value, Decimal)
        End If

        ' NaN is not equal to zero, so NaN values are shown.
        If TypeOf value Is Single Then
            Return 0 <> DirectCast(value, Single)
        End If
        If TypeOf value Is Double Then
            Return 0 <> DirectCast(value, Double)
        End If

        If TypeOf value Is Byte Then
            Return 0 <> DirectCast(value, Byte)
        End If
        If TypeOf value Is SByte Then
            Return 0 <> DirectCast(value, SByte)
        End If

        If TypeOf value Is Char Then
            Return ChrW(0) <> DirectCast(value, Char)
        End If

        ' Other types fall back to ToString. If ToString throws, the cell is hidden rather
        ' than the exception propagating.
        Try
            Return value.ToString().Trim().Length > 0
        Catch
            Return False
        End Try
    End Function

#End Region ' ShouldCellValueBeDisplayedInCard

#Region "GetCellValue"

    Friend Function GetCellValue(ByVal row As UltraGridRow) As Object
        Dim val As Object = Nothing

        ' In design mode a placeholder is returned instead of data: the property type name for
        ' a column with a descriptor, or the column's ToString otherwise.
        If Me._band.Layout.Grid.DesignMode Then
            If Me.PropertyDescriptor IsNot Nothing Then
                Return Me.PropertyDescriptor.PropertyType.Name
            Else
                Return Me.ToString()
            End If
        End If

        If Me.IsBound Then
            ' Enclosed the code in a try-catch block.
            ' 
            Try
                ' Any exception while reading the bound value leaves the value Nothing.
                val = Me.PropertyDescriptor.GetValue(row.ListObject)
            Catch ex As Exception
            End Try
        Else
            ' A missing Boolean check-box cell reads as False. Any other missing cell reads as
            ' Nothing.
            If row.Cells.HasCell(Me) Then
                val = row.Cells(Me).Value
            ElseIf GetType(Boolean) Is Me.DataType AndAlso ColumnStyle.CheckBox = Me.StyleResolved Then
                val = False
            End If
        End If

        Return val
    End Function

#End Region ' GetCellValue

#Region "FindFirstPictureInValueList"

    ''' <summary>
    ''' Returns the first value list item whose appearance has an image. Returns Nothing when
    ''' the list is not a ValueList or no item has an image.
    ''' </summary>
    Friend Function FindFirstPictureInValueList() As ValueListItem
        Dim list As ValueList = TryCast(Me.ValueList, ValueList)
        If list IsNot Nothing Then
            Dim item As ValueListItem = Nothing
            Dim iApp As AppearanceBase

            For i As Integer = 0 To list.ValueListItems.Count - 1
                item = list.ValueListItems(i)

                If item Is Nothing Then
                    Continue For
                End If

                ' Items without an appearance are skipped without reading Appearance.
                If item.HasAppearance Then
                    iApp = item.Appearance
                Else
                    iApp = Nothing
                End If

                If iApp Is Nothing Then
                    Continue For
                End If

                If iApp.Image Is Nothing Then
                    Continue For
                End If

                Return item
            Next
        End If

        Return Nothing
    End Function

#End Region ' FindFirstPictureInValueList

#Region "GetCellText"

    ''' <summary>
    ''' Text comes from the editor first, then from the formatted value, then NullTextResolved
    ''' when both give Nothing. A Nothing row gives an empty string.
    ''' </summary>
    Friend Function GetCellText(ByVal row As UltraGridRow) As String
        If row Is Nothing Then
            Return String.Empty
        End If

        Dim val As Object = Me.GetCellValue(row)

        ' If there's an editor, then get it to translate data value to display text.
        ' 
        Dim dispTextFromEditor As String = Nothing
        If Me.Editor IsNot Nothing Then
            dispTextFromEditor = Me.Editor.DataValueToText(val, Me.EditorOwnerInfo, row)
        End If

        ' A Nothing value skips formatting and ends up as NullTextResolved.
        Dim dispText As String = If(dispTextFromEditor IsNot Nothing,
            dispTextFromEditor,
            If(val IsNot Nothing, Me.FormatDisplayText(val), Nothing))

        Return If(dispText IsNot Nothing, dispText, Me.NullTextResolved)
    End Function

#End Region ' GetCellText

#Region "IsDataFormattingStipulated"

    Private ReadOnly Property IsDataFormattingStipulated As Boolean
        Get
            ' True when a provider is set or the format string is non-empty.
            Return Me.formatInfo IsNot Nothing _
                OrElse
                (Me._format IsNot Nothing _
                AndAlso Me._format.Length > 0)
        End Get
    End Property

#End Region ' IsDataFormattingStipulated

#Region "FormatDisplayText"

    Private Function FormatDisplayText(ByVal dataValue As Object) As String
        If TypeOf dataValue Is DBNull Then
            ' DBNull returns NullText, not NullTextResolved.
            Return NullText
        End If

        Try
            ' With no format string and no provider, every type except DateTime returns plain
            ' ToString.
            If Me._format Is Nothing OrElse Me._format.Length < 1 Then
                ' DateTime.ToString does not handle custom days of the week, so
                ' a DateTime is formatted with the short date pattern below.
                If Me.formatInfo Is Nothing _
                    AndAlso dataValue.GetType() IsNot GetType(DateTime) Then
                    Return dataValue.ToString()
                End If
            End If

            ' The most likely types are tested first.
            '
            If dataValue.GetType() Is GetType(String) Then
                If Me.formatInfo IsNot Nothing Then
                    Return DirectCast(dataValue, String).ToString(Me.formatInfo)
                Else
                    Return TryCast(dataValue, String)
                End If
            ElseIf dataValue.GetType() Is GetType(Integer) Then
                ' Each numeric branch passes _format and formatInfo. A Nothing format string
                ' produces the general format.
                Return DirectCast(dataValue, Integer).ToString(_format, formatInfo)
            ElseIf dataValue.GetType() Is GetType(DateTime) Then
                ' Without a format use the short date pattern of the culture.
                '
                If Me._format Is Nothing OrElse Me._format.Length < 1 Then
                    ' formatInfo may be a provider other than a CultureInfo. In that case the
                    ' current culture's short date pattern is used, but formatInfo is still
                    ' passed as the provider.
                    Dim culture As CultureInfo = TryCast(Me.formatInfo, CultureInfo)

                    If culture Is Nothing Then
                        culture = CultureInfo.CurrentCulture
                    End If

                    Return DirectCast(dataValue, DateTime).ToString(culture.DateTimeFormat.ShortDatePattern, Me.formatInfo)
                End If

                Return DirectCast(dataValue, DateTime).ToString(_format, formatInfo)
            ElseIf dataValue.GetType() Is GetType(DayOfWeek) Then
                ' A format string that is invalid for enums throws FormatException. The catch
                ' below then returns plain ToString.
                Return DirectCast(dataValue, DayOfWeek).ToString(_format, formatInfo)
            ElseIf dataValue.GetType() Is GetType(UInt32) Then
                Return DirectCast(dataValue, UInt32).ToString(_format, formatInfo)
            ElseIf dataValue.GetType() Is GetType(Int64) Then
                Return DirectCast(dataValue, Int64).ToString(_format, formatInfo)
            ElseIf dataValue.GetType() Is GetType(UInt64) Then
                Return DirectCast(dataValue, UInt64).ToString(_format, formatInfo)
            ElseIf dataValue.GetType() Is GetType(Int16) Then
                Return DirectCast(dataValue, Int16).ToString(_format, formatInfo)
            ElseIf dataValue.GetType() Is GetType(UInt16) Then
                Return DirectCast(dataValue, UInt16).ToString(_format, formatInfo)
            ElseIf dataValue.GetType() Is GetType(Double) Then
                Return DirectCast(dataValue, Double).ToString(_format, formatInfo)
            ElseIf dataValue.GetType() Is GetType(Single) Then
                Return DirectCast(dataValue, Single).ToString(_format, formatInfo)
            ElseIf dataValue.GetType() Is GetType(Decimal) Then
                Return DirectCast(dataValue, Decimal).ToString(_format, formatInfo)
            ElseIf dataValue.GetType() Is GetType(Byte) Then
                Return DirectCast(dataValue, Byte).ToString(_format, formatInfo)
            ElseIf dataValue.GetType() Is GetType(SByte) Then
                Return DirectCast(dataValue, SByte).ToString(_format, formatInfo)
            ElseIf dataValue.GetType() Is GetType(System.Guid) Then
                Return DirectCast(dataValue, System.Guid).ToString(_format, formatInfo)
                ' The conditional statements below are becoming redundant.
                ' We are keeping them to retain compatibility with any
                ' third party classes. They are not tested.
            ElseIf GetType(System.Drawing.Color) Is dataValue.GetType() Then
                ' Color and Boolean ignore _format.
                Return DirectCast(dataValue, System.Drawing.Color).ToString()
            ElseIf GetType(Boolean) Is dataValue.GetType() Then
                Return DirectCast(dataValue, Boolean).ToString(formatInfo)
            End If
        Catch ex As Exception
            ' Any formatting exception, such as one from a bad format string, falls back to
            ' plain ToString.
            Return dataValue.ToString()
        End Try

        ' Types without a branch ignore both the format string and the provider.
        Return dataValue.ToString()
    End Function

#End Region ' FormatDisplayText

#Region "DefaultHorizontalTextAlignment"

    Friend ReadOnly Property DefaultHorizontalTextAlignment As HAlign
        Get
            ' Signed numeric types and Decimal right-align unless the column has a value list.
            ' Byte, the unsigned types and all other types left-align.
            If Me.HasValueList = False AndAlso
                (
                GetType(Decimal) Is Me.DataType OrElse
                GetType(Double) Is Me.DataType OrElse
                GetType(Short) Is Me.DataType OrElse
                GetType(Integer) Is Me.DataType OrElse
                GetType(Long) Is Me.DataType OrElse
                GetType(Single) Is Me.DataType OrElse
                GetType(Single) Is Me.DataType OrElse
                GetType(SByte) Is Me.DataType
                ) Then
                Return HAlign.Right
            Else
                Return HAlign.Left
            End If
        End Get
    End Property

#End Region ' DefaultHorizontalTextAlignment

#Region "ShouldBtnElementSpaceBeReserved"

    ''' <summary>
    ''' Only edit-button columns reserve space. Space is kept while the button is shown, and
    ''' also while it is hidden if the text is centered, right aligned or multi-line.
    ''' </summary>
    Friend Function ShouldBtnElementSpaceBeReserved(ByVal row As UltraGridRow, ByRef appResolved As AppearanceData,
        ByVal rowScrollRegion As RowScrollRegion, ByVal colScrollRegion As ColScrollRegion) As Boolean
        If Not Me.IsColumnStyleEditButton Then
            Return False
        End If

        If Me.ShouldBtnElementBeCreated(row, rowScrollRegion, colScrollRegion) Then
            Return True
        End If

        ' Resolve the horizontal alignment to the DefaultHorizontalTextAlignment if
        ' it's Default.
        ' 
        Dim horzAlign As HAlign = appResolved.TextHAlign
        ' A Default alignment is resolved to the data type's default first, so numeric columns
        ' count as right aligned.
        If HAlign.Default = horzAlign Then
            horzAlign = Me.DefaultHorizontalTextAlignment
        End If

        Select Case horzAlign
            Case HAlign.Center, HAlign.Right
                Return True
            Case Else
        End Select

        Return Me.IsCellMultiLine
    End Function

#End Region ' ShouldBtnElementSpaceBeReserved

#Region "IsCursorOverCell"

    ''' <summary>
    ''' Helper function to determine if the cursor is currently over the specified cell
    ''' in the specified row scrollRegion and colScrollRegion (if specified)
    ''' </summary>		
    Friend Function IsCursorOverCell(ByVal row As UltraGridRow) As Boolean
        Return Me.IsCursorOverCell(row, Nothing, Nothing)
    End Function

    ''' <summary>
    ''' Helper function to determine if the cursor is currently over the specified cell
    ''' in the specified row scrollRegion and colScrollRegion (if specified)
    ''' </summary>		
    ''' <param name="row">UltraGridRow.</param>
    ''' <param name="rowScrollRegion">RowScrollRegion.</param>
    ''' <param name="colScrollRegion">ColScrollRegion.</param>
    Friend Function IsCursorOverCell(ByVal row As UltraGridRow, ByVal rowScrollRegion As RowScrollRegion, ByVal colScrollRegion As ColScrollRegion) As Boolean
        ' Get the mouse position from the Cursor class
        Dim mousePos As Point = Cursor.Position

        ' Cursor.Position is in screen coordinates. It must be converted to grid client
        ' coordinates before hit testing.
        mousePos = Me.Layout.Grid.PointToClient(mousePos)

        ' Use the active scroll regions when none are specified.
        If rowScrollRegion Is Nothing Then
            rowScrollRegion = Me.Layout.ActiveRowScrollRegion
        End If

        If colScrollRegion Is Nothing Then
            colScrollRegion = Me.Layout.ActiveColScrollRegion
        End If

        ' get the grid's UIElement
        Dim gridUIElement As UIElement = Me.Layout.GetUIElement(False, False)

        If gridUIElement Is Nothing Then
            Return False
        End If

        ' Get the cell UIElement
        Dim hitElement As UIElement = gridUIElement.ElementFromPoint(mousePos)

        ' The hit may be a child of a cell, so the search walks up to the containing cell
        ' element.
        If hitElement IsNot Nothing AndAlso Not TypeOf hitElement Is CellUIElement Then
            hitElement = hitElement.GetAncestor(GetType(CellUIElement))
        End If

        Dim elem As CellUIElement = TryCast(hitElement, CellUIElement)

        ' Verify the element is a cell, and not some other type of 
        ' element
        '
        If elem Is Nothing Then
            Return False
        End If

        ' Make sure we are over the correct cell
        '
        If elem.Column IsNot Me OrElse elem.Row IsNot row Then
            Return False
        End If

        ' Find the row col region intersection ui element we are over.
        '
        Dim intersectionElem As RowColRegionIntersectionUIElement = Nothing

        ' Only the clipped, visible part of the cell counts.
        If elem.ClipRect.Contains(mousePos) Then
            intersectionElem = DirectCast(elem.GetAncestor(GetType(RowColRegionIntersectionUIElement)), RowColRegionIntersectionUIElement)

            ' Both scroll regions must match by reference. The same cell shown in a different
            ' split region gives False.
            If intersectionElem IsNot Nothing AndAlso
                colScrollRegion Is intersectionElem.ColScrollRegion AndAlso
                rowScrollRegion Is intersectionElem.RowScrollRegion Then

                ' since the cursor is over a cell that's in the specified row
                ' and col scroll regions we can return true now
                '
                Return True
            End If
        End If

        Return False
    End Function

#End Region ' IsCursorOverCell

#Region "ShouldBtnElementBeCreated"

    ''' <summary>
    ''' Only Button and EditButton styles get a button. The active cell in the active regions
    ''' always shows it, whatever ButtonDisplayStyle or activation says. Otherwise the display
    ''' style decides, and disabled cells get no button on mouse enter or row activation.
    ''' </summary>
    Friend Function ShouldBtnElementBeCreated(ByVal row As UltraGridRow, ByVal rowScrollRegion As RowScrollRegion, ByVal colScrollRegion As ColScrollRegion) As Boolean
        Dim shouldBtnBeVisible As Boolean = False

        ' check button style
        '
        If Not Me.IsColumnStyleButton AndAlso
            Not Me.IsColumnStyleEditButton Then
            Return False
        End If

        ' Check whether the rowScrollRegion is the active rowScrollRegion and the colScrollRegion is the right one
        '
        Dim isActiveRegion As Boolean = rowScrollRegion Is Me.Layout.ActiveRowScrollRegion AndAlso colScrollRegion Is Me.Layout.GetActiveColScrollRegion(False)

        ' always show the in place button if its on the active cell
        If isActiveRegion AndAlso row.Cells.HasCell(Me) AndAlso row.Cells(Me) Is Me.Layout.ActiveCell Then
            Return True
        End If

        ' Any display style not listed leaves the button hidden unless the active-cell rule
        ' above applied.
        Select Case Me.ButtonDisplayStyle
            Case ButtonDisplayStyle.OnMouseEnter
                ' should be active if the cursor is over the cell that contains the ui element
                '
                If Me.IsCursorOverCell(row, rowScrollRegion, colScrollRegion) Then
                    If Activation.Disabled <> row.GetCellActivationResolved(Me) Then
                        shouldBtnBeVisible = True
                    End If
                End If
            Case ButtonDisplayStyle.Always
                ' Always ignores the cell's activation.
                shouldBtnBeVisible = True
            Case ButtonDisplayStyle.OnRowActivate
                ' check if we are in the active region and test if the row's active
                shouldBtnBeVisible = isActiveRegion AndAlso (Me.Layout.ActiveRow Is row)

                ' Only check the cell activation when the row is active.
                If shouldBtnBeVisible Then
                    shouldBtnBeVisible = Activation.Disabled <> row.GetCellActivationResolved(Me)
                End If
        End Select

        Return shouldBtnBeVisible
    End Function

#End Region ' ShouldBtnElementBeCreated

#Region "CanCellEnterEditMode"

    Friend Function CanCellEnterEditMode(ByVal row As UltraGridRow) As Boolean
        ' If the column's editor doesn't support editing the data type of the
        ' column, the cell can't go into edit mode.
        ' 
        If Me.Editor IsNot Nothing AndAlso Not Me.Editor.CanEditType(Me.DataType) Then
            Return False
        End If

        Dim cell As UltraGridCell = If(row.HasCell(Me), row.Cells(Me), Nothing)

        ' An existing cell's resolved activation is used. Otherwise the row resolves
        ' activation for this column without a cell.
        Dim resolvedActivation As Activation = If(cell IsNot Nothing,
            cell.ActivationResolved,
            row.GetResolvedCellActivation(Me))

        ' Don't allow the cell to enter edit mode if the cell's activation is disabled or NoEdit.
        If Activation.Disabled = resolvedActivation OrElse Activation.NoEdit = resolvedActivation Then
            Return False
        End If

        Return True
    End Function

#End Region ' CanCellEnterEditMode

#Region "CanBeModified"

    ''' <summary>
    ''' An existing cell decides for itself. Without a cell, only AllowEdit activation on a
    ''' column that is not read-only can be modified.
    ''' </summary>
    Friend Function CanBeModified(ByVal row As UltraGridRow) As Boolean
        If row.HasCell(Me) Then
            Return row.Cells(Me).CanBeModified
        End If

        ' If the activation is not allowing editing, return false before checking IsReadOnly
        If row.GetResolvedCellActivation(Me) <> Activation.AllowEdit Then
            Return False
        End If

        Return False = Me.IsReadOnly
    End Function

#End Region ' CanBeModified

#Region "GetDisplayTextFromDataValue"

    ''' <summary>
    ''' Maps a value through the column's value list, returning Nothing when there is no list or
    ''' no match. lastValueListIndex is passed by reference to GetText and then used as the
    ''' matched item's index.
    ''' </summary>
    Friend Function GetDisplayTextFromDataValue(ByRef lastValueListIndex As Integer, ByVal dataValue As Object) As String
        If Me._valueList Is Nothing Then
            Return Nothing
        End If

        Dim displayText As String = Me._valueList.GetText(dataValue, lastValueListIndex)

        If displayText Is Nothing Then
            Return Nothing
        End If

        ' Only a ValueList exposes items here. An UltraDropDown keeps the display text from
        ' GetText.
        Dim columnValueList As ValueList = TryCast(Me.ValueList, ValueList)
        If columnValueList IsNot Nothing AndAlso columnValueList.ValueListItems IsNot Nothing Then
            ' When the list displays data values, the matched item's DataValue text replaces
            ' the display text. An out-of-range index or a Nothing DataValue keeps the display
            ' text.
            If ValueListDisplayStyle.DataValue = columnValueList.DisplayStyle _
                OrElse ValueListDisplayStyle.DisplayTextAndDataValue = columnValueList.DisplayStyle Then
                If lastValueListIndex >= 0 _
                    AndAlso lastValueListIndex < columnValueList.ValueListItems.Count Then
                    Dim newDataValue As Object = columnValueList.ValueListItems(lastValueListIndex).DataValue
                    If newDataValue IsNot Nothing Then
                        Return newDataValue.ToString()
                    End If
                End If
            End If
        End If

        Return displayText
    End Function

#End Region ' GetDisplayTextFromDataValue

#Region "GetActiveButtons"

    ''' <summary>
    ''' True only for OnRowActivate columns styled as Button, DropDown or EditButton.
    ''' </summary>
    Friend Function GetActiveButtons() As Boolean
        Return ButtonDisplayStyle.OnRowActivate = Me.ButtonDisplayStyle AndAlso
            (Me.IsColumnStyleButton OrElse
            Me.IsColumnStyleDropDown OrElse
            Me.IsColumnStyleEditButton)
    End Function

#End Region ' GetActiveButtons

#Region "OverallOrigin"

    Friend ReadOnly Property OverallOrigin As Integer
        Get
            ' No need to calculate overall origin for hidden columns.
            ' 
            If Me.Hidden Then
                Return 0
            End If

            ' Where the scroll region is exclusive the column positions are
            ' relative to the column origin; otherwise the band origin is added.
            '
            Dim origin As Integer = Me._relativeOrigin

            ' relativeOrigin 150 with band origin 20 gives 170. With an exclusive column
            ' scroll region the result stays 150.
            If Me.Header.ExclusiveColScrollRegion Is Nothing Then
                origin += Me._band.GetOrigin()
            End If

            Return origin
        End Get
    End Property

#End Region ' OverallOrigin

#End Region ' Non-Public Properties

#Region "Non-Public Methods"

#Region "ToString"

    ''' <summary>
    ''' Returns the Key or index as a string.
    ''' </summary>
    ''' <returns>Returns the Key or index as a string.</returns>
    Public Overrides Function ToString() As String
        ' Produces the Key, or "Column#" plus Index when Key is empty, for example "Column#3
        ' [hidden]".
        Dim sb As New System.Text.StringBuilder()

        If Me.Key Is Nothing OrElse Me.Key.Length = 0 Then
            sb.Append("Column#")
            sb.Append(Me.Index)
        Else
            sb.Append(Me.Key)
        End If

        If Me.Header.Hidden Then
            sb.Append(" [hidden]")
        End If

        Return sb.ToString()
    End Function

#End Region ' ToString

#Region "TempSortIndicator"

    Friend Property TempSortIndicator As SortIndicator
        Get
            Return Me._tempSortIndicator
        End Get
        Set(ByVal value As SortIndicator)
            Me._tempSortIndicator = value
        End Set
    End Property

#End Region ' TempSortIndicator

#Region "ClickSortIndicator"

    ''' <summary>
    ''' Returns True when the click is handled, including a disabled indicator that changes
    ''' nothing. Returns False when the header click action is not a sort.
    ''' </summary>
    Friend Function ClickSortIndicator() As Boolean
        ' handle the grouping button first
        '
        If Me._sortIndicator <> SortIndicator.None AndAlso
            Me.IsGroupByColumn Then
            Me.ClickGroupByButton()
            Return True
        End If

        Dim add As Boolean = True

        If Me._band.HeaderClickActionResolved = HeaderClickAction.SortMulti Then
            ' In SortMulti, holding Shift passes add as False. SortSingle always passes True.
            If Keys.Shift = (Keys.Shift And Control.ModifierKeys) Then
                add = False
            End If

            ' see if sort indicator is disabled
            '
            If Me.Header.SortIndicator = SortIndicator.Disabled Then
                Return True
            End If
        ElseIf Me._band.HeaderClickActionResolved = HeaderClickAction.SortSingle Then
            ' see if sort indicator is disabled
            '
            If Me.Header.SortIndicator = SortIndicator.Disabled Then
                Return True
            End If
        Else
            Return False
        End If

        ' get the current state of the indicator
        Dim sortState As SortIndicator = SortIndicator.None
        ' At run time a click cycles None to Ascending to Descending and back to Ascending. In
        ' design mode Descending goes back to None, so the sort can be cleared. Any other
        ' value leaves None.
        Select Case Me._header.SortIndicator
            Case SortIndicator.Ascending
                sortState = SortIndicator.Descending

            Case SortIndicator.None
                sortState = SortIndicator.Ascending

            Case SortIndicator.Descending
                ' in designmode, clicking the sort arrows will
                ' flip the arrow back to un-sorted state.
                '
                If Me.Layout.Grid.DesignMode Then
                    sortState = SortIndicator.None
                Else
                    sortState = SortIndicator.Ascending
                End If
        End Select

        Me._band.SetSortedColumn(Me, sortState, add)

        Return True
    End Function

#End Region ' ClickSortIndicator

#Region "ISerializable Implementation"

    ''' <summary>
    ''' ISerializable.GetObjectData implementation
    ''' </summary>
    ''' <param name="info">SerializationInfo object</param>
    ''' <param name="context">StreamingContext object</param>
    Private Sub GetObjectData(ByVal info As SerializationInfo, ByVal context As StreamingContext) Implements ISerializable.GetObjectData
        'Persist the AssemblyName
        '
        info.AssemblyName = "Infragistics.Win.UltraWinGrid"

        ' Serialize only those properties that have been customized.
        ' 
        If Me.ShouldSerializeCellActivation() Then
            Utils.SerializeProperty(info, "CellActivation", Me.CellActivation)
        End If

        If Me.ShouldSerializeAutoEdit() Then
            Utils.SerializeProperty(info, "AutoEdit", Me.AutoEdit)
        End If

        If Me.ShouldSerializeAutoSizeEdit() Then
            Utils.SerializeProperty(info, "AutoSizeEdit", Me.AutoSizeEdit)
        End If

        If Me.ShouldSerializeButtonDisplayStyle() Then
            Utils.SerializeProperty(info, "ButtonDisplayStyle", Me.ButtonDisplayStyle)
        End If

        If Me.ShouldSerializeCase() Then
            Utils.SerializeProperty(info, "Case", Me.[Case])
        End If

        If Me.ShouldSerializeCellAppearance() Then
            Utils.SerializeProperty(info, "CellAppearanceHolder", Me.cellAppearanceHolder)
        End If

        If Me.ShouldSerializeCellMultiLine() Then
            Utils.SerializeProperty(info, "CellMultiLine", Me.CellMultiLine)
        End If

        If Me.ShouldSerializeColSpan() Then
            Utils.SerializeProperty(info, "ColSpan", Me.ColSpan)
        End If

        If Me.ShouldSerializeDataType() Then
            ' DataType is stored as its full name string, not as a Type.
            Utils.SerializeProperty(info, "DataType", Me.DataType.FullName)
        End If

        If Me.ShouldSerializeFieldLen() Then
            Utils.SerializeProperty(info, "FieldLen", Me.FieldLen)
        End If

        If Me.ShouldSerializeHeader() Then
            Utils.SerializeProperty(info, "Header", Me.Header)
        End If

        If Me.ShouldSerializeHidden() Then
            ' Hidden of a virtual unbound column should not come
            ' from Band.HiddenResolved, so the field is serialized.
            ' 
            Utils.SerializeProperty(info, "Hidden", Me._hidden)
        End If

        If Me.ShouldSerializeHiddenWhenGroupBy() Then
            Utils.SerializeProperty(info, "HiddenWhenGroupBy", Me.HiddenWhenGroupBy)
        End If

        ' Bound columns always write Key, whatever ShouldSerializeKey says.
        If Me.IsBound OrElse Me.ShouldSerializeKey() Then
            Utils.SerializeProperty(info, "Key", Me.Key)
        End If

        ' SerializationInfo is keyed by name, so writing the tag between other properties does
        ' not affect reading.
        MyBase.SerializeTag(info)

        If Me.ShouldSerializeLevel() Then
            Utils.SerializeProperty(info, "Level", Me.Level)
        End If

        If Me.ShouldSerializeLockedWidth() Then
            Utils.SerializeProperty(info, "LockedWidth", Me.LockedWidth)
        End If

        If Me.ShouldSerializeMaskClipMode() Then
            Utils.SerializeProperty(info, "MaskClipMode", Me.MaskClipMode)
        End If

        If Me.ShouldSerializeMaskDataMode() Then
            Utils.SerializeProperty(info, "MaskDataMode", Me.MaskDataMode)
        End If

        If Me.ShouldSerializeMaskDisplayMode() Then
            Utils.SerializeProperty(info, "MaskDisplayMode", Me.MaskDisplayMode)
        End If

        If Me.ShouldSerializeMaskInput() Then
            Utils.SerializeProperty(info, "MaskInput", Me.MaskInput)
        End If

        If Me.ShouldSerializeMinWidth() Then
            Utils.SerializeProperty(info, "MinWidth", Me.MinWidth)
        End If

        If Me.ShouldSerializeMaxWidth() Then
            Utils.SerializeProperty(info, "MaxWidth", Me.MaxWidth)
        End If

        If Me.ShouldSerializeNullable() Then
            Utils.SerializeProperty(info, "Nullable", Me.Nullable)
        End If

        If Me.ShouldSerializePromptChar() Then
            Utils.SerializeProperty(info, "PromptChar", Me.PromptChar)
        End If

        If Me.ShouldSerializeProportionalResize() Then
            Utils.SerializeProperty(info, "ProportionalResize", Me.ProportionalResize)
        End If

        If Me.ShouldSerializeStyle() Then
            Utils.SerializeProperty(info, "Style", Me.Style)
        End If

        If Me.ShouldSerializeTabStop() Then
            Utils.SerializeProperty(info, "TabStop", Me.TabStop)
        End If

        If Me.ShouldSerializeAllowRowFiltering() Then
            Utils.SerializeProperty(info, "AllowRowFiltering", Me.AllowRowFiltering)
        End If

        If Me.ShouldSerializeAllowRowSummaries() Then
            Utils.SerializeProperty(info, "AllowRowSummaries", Me.AllowRowSummaries)
        End If

        If Me.ShouldSerializeAutoSizeMode() Then
            Utils.SerializeProperty(info, "AutoSizeMode", Me.AutoSizeMode)
        End If

        If Me.ShouldSerializeNullText() Then
            Utils.SerializeProperty(info, "NullText", Me.NullText)
        End If

        If Me.ShouldSerializeValueList() Then
            ' A drop-down control is stored by Name. A ValueList is stored by id or inline.
            ' With no list object, the stored id or control name is written instead.
            If TypeOf Me._valueList Is UltraDropDown Then
                Dim dropDown As UltraDropDown = TryCast(Me._valueList, UltraDropDown)
                Utils.SerializeProperty(info, "ValueListControl", dropDown.Name)
            ElseIf TypeOf Me._valueList Is ValueList Then
                Dim columnValueList As ValueList = TryCast(Me._valueList, ValueList)

                ' The list is written inline when it has no id or the layout's ValueLists does
                ' not hold it. An id alone is written only for a list that collection holds.
                If 0 = columnValueList.InternalID OrElse
                    Me._band Is Nothing OrElse
                    Me._band.Layout Is Nothing OrElse
                    Not Me._band.Layout.ValueLists.Contains(columnValueList) Then
                    Utils.SerializeProperty(info, "ValueList", columnValueList)
                Else
                    Utils.SerializeProperty(info, "ValueListId", columnValueList.InternalID)
                End If
            ElseIf Me._valueList Is Nothing Then
                ' If there is no valuelist then persist the value list id (if any)
                ' or control name (if any).
                ' 
                If 0 <> Me.valueListId Then
                    Utils.SerializeProperty(info, "ValueListId", Me.valueListId)
                ElseIf Me.valueListControlName IsNot Nothing Then
                    Utils.SerializeProperty(info, "ValueListControl", Me.valueListControlName)
                End If
            End If
        End If

        If Me.ShouldSerializeVertScrollBar() Then
            Utils.SerializeProperty(info, "VertScrollBar", Me.VertScrollBar)
        End If

        If Me.ShouldSerializeWidth() Then
            Utils.SerializeProperty(info, "Width", Me.Width)
        End If

        If Me.ShouldSerializeFormat() Then
            Utils.SerializeProperty(info, "Format", Me._format)
        End If

        If Me.ShouldSerializeAllowGroupBy() Then
            Utils.SerializeProperty(info, "AllowGroupBy", Me._allowGroupBy)
        End If

        ' UnboundRelativePosition is written for every unbound column, with no ShouldSerialize
        ' check.
        If Not Me.IsBound Then
            Utils.SerializeProperty(info, "UnboundRelativePosition", Me.UnboundRelativePosition)
        End If

        ' IsBound depends on the PropertyDescriptor passed into 
        ' UltraGrid.Initialize method, so the IsBound property is
        ' serialized too.
        ' 
        Utils.SerializeProperty(info, "IsBound", Me.IsBound)

        If Me.ShouldSerializeMaskLiteralsAppearance() Then
            ' These key strings are the stored names, spelling included. Changing any of them
            ' stops previously saved data from matching.
            Utils.SerializeProperty(info, "MaskListeralsAppearanceHolder", Me.maskListeralsAppearanceHolder)
        End If

        If Me.ShouldSerializeCellButtonAppearance() Then
            Utils.SerializeProperty(info, "CellButtonAppearanceHolder", Me.cellButtonAppearanceHolder)
        End If

        If Me.ShouldSerializeMinValue() Then
            ' MinValue and MaxValue are typed Object, so they go through
            ' SerializeObjectProperty.
            Utils.SerializeObjectProperty(info, "MinValue", Me._minValue)
        End If

        If Me.ShouldSerializeMaxValue() Then
            Utils.SerializeObjectProperty(info, "MaxValue", Me._maxValue)
        End If

        If Me.ShouldSerializeEditorControl() Then
            Dim ec As Control = Me.EditorControl
            ' The editor control is stored by Name, or Nothing when there is none.
            Utils.SerializeProperty(info, "EditorControlName", If(ec IsNot Nothing, ec.Name, Nothing))
        End If
    End Sub

#End Region ' ISerializable Implementation

#End Region ' Non-Public Methods

End Class
