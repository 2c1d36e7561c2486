Imports Infragistics.Shared
Imports Infragistics.Win

''' <summary>
''' A summary of a band: a calculation over the values of a column, shown in the summary
''' footer under its position column (or in the free-form area when it has none).
''' </summary>
Public Class SummarySettings
    Inherits SubObjectBase

    ''' <summary>
    ''' Which calculation Calculate runs: Count, Minimum and Maximum have their own branches,
    ''' Average divides the total, and every other type returns the plain total.
    ''' </summary>
    Private summaryTypeValue As SummaryType
    ''' <summary>
    ''' The column whose cell values are read from each data row by CollectValues.
    ''' </summary>
    Private sourceColumnValue As UltraGridColumn
    Private positionValue As SummaryPosition
    ''' <summary>
    ''' Used only when positionValue is UseSummaryPositionColumn; any other position makes the
    ''' summary free-form even if this is set.
    ''' </summary>
    Private positionColumnValue As UltraGridColumn

    Friend Sub New(ByVal summaryType As SummaryType, ByVal sourceColumn As UltraGridColumn, ByVal position As SummaryPosition, ByVal positionColumn As UltraGridColumn)
        Me.summaryTypeValue = summaryType
        Me.sourceColumnValue = sourceColumn
        Me.positionValue = position
        Me.positionColumnValue = positionColumn
    End Sub

    Public ReadOnly Property SummaryType() As SummaryType
        Get
            Return Me.summaryTypeValue
        End Get
    End Property

    Public ReadOnly Property SourceColumn() As UltraGridColumn
        Get
            Return Me.sourceColumnValue
        End Get
    End Property

    ' The column the value is shown under; Nothing puts it in the free-form area.
    Public ReadOnly Property SummaryPositionColumn() As UltraGridColumn
        Get
            If Me.positionValue = SummaryPosition.UseSummaryPositionColumn Then Return Me.positionColumnValue
            Return Nothing
        End Get
    End Property

    Friend ReadOnly Property IsFreeForm() As Boolean
        Get
            ' Free-form follows from SummaryPositionColumn, so a summary with
            ' UseSummaryPositionColumn but a Nothing column is also free-form.
            Return Me.SummaryPositionColumn Is Nothing
        End Get
    End Property

    ' The summary of the source column's values in the rows (data rows under group-by rows
    ' count; hidden rows don't).
    Friend Function Calculate(ByVal rows As RowsCollection) As Object
        ' Holds only the non-null, non-DBNull values, so Count counts filled cells rather than
        ' rows.
        Dim values As New ArrayList()
        Me.CollectValues(rows, values)

        Select Case Me.summaryTypeValue
            Case SummaryType.Count
                Return values.Count
            Case SummaryType.Minimum, SummaryType.Maximum
                Dim result As Object = Nothing
                ' The first value seeds the result, and only a strictly smaller or larger value
                ' replaces it, so ties keep the earlier row's value; with no values the result
                ' stays Nothing.
                For Each value As Object In values
                    If result Is Nothing Then
                        result = value
                    Else
                        Dim comparison As Integer = RowsCollection.DefaultCompare(value, result)
                        If (Me.summaryTypeValue = SummaryType.Minimum AndAlso comparison < 0) OrElse (Me.summaryTypeValue = SummaryType.Maximum AndAlso comparison > 0) Then result = value
                    End If
                Next
                Return result
            ' Values that Convert.ToDecimal rejects are skipped and also left out of count. For
            ' example, values 10, "x" and 20 give total 30 and count 2, so Average returns 15.
            Case Else
                Dim total As Decimal = 0
                Dim count As Integer = 0
                For Each value As Object In values
                    Try
                        total += Convert.ToDecimal(value)
                        count += 1
                    Catch ex As Exception When TypeOf ex Is InvalidCastException OrElse TypeOf ex Is FormatException OrElse TypeOf ex Is OverflowException
                    End Try
                Next
                ' Decimal division keeps the fraction, for example 74 / 3 = 24.666…; GetText later
                ' rounds this for display.
                If Me.summaryTypeValue = SummaryType.Average Then Return If(count = 0, CObj(Nothing), CObj(total / count))
                Return total
        End Select
    End Function

    ''' <summary>
    ''' Walks rows depth-first in collection order and appends to the shared values list.
    ''' </summary>
    Private Sub CollectValues(ByVal rows As RowsCollection, ByVal values As ArrayList)
        For i As Integer = 0 To rows.Count - 1
            Dim row As UltraGridRow = rows(i)
            ' A hidden group-by row is skipped with all its children, because the recursion below
            ' is never reached.
            If row.HiddenResolved Then Continue For
            Dim groupByRow As UltraGridGroupByRow = TryCast(row, UltraGridGroupByRow)
            If groupByRow IsNot Nothing Then
                ' Group-by rows give no value of their own; only the data rows beneath them count,
                ' at any depth.
                Me.CollectValues(groupByRow.Rows, values)
            Else
                Dim value As Object = row.GetCellValue(Me.sourceColumnValue)
                If value IsNot Nothing AndAlso Not TypeOf value Is DBNull Then values.Add(value)
            End If
        Next
    End Sub

    ' "Sum = 12"; decimal values show with at most two decimals ("Average = 24.67").
    Friend Function GetText(ByVal rows As RowsCollection) As String
        Dim value As Object = Me.Calculate(rows)
        ' The enum name of the summary type is the label. Nothing shows as an empty value
        ' ("Average = "), and the "0.##" format drops trailing zeros, so 12.00 shows as 12.
        Return String.Format("{0} = {1}", Me.summaryTypeValue, If(value Is Nothing, String.Empty, If(TypeOf value Is Decimal, CDec(value).ToString("0.##"), value.ToString())))
    End Function

End Class

''' <summary>
''' The summaries of a band.
''' </summary>
Public Class SummarySettingsCollection
    Inherits SubObjectsCollectionBase

    ''' <summary>
    ''' The owning band, whose layout is dirtied whenever the summaries change.
    ''' </summary>
    Private bandValue As UltraGridBand

    Friend Sub New(ByVal band As UltraGridBand)
        Me.bandValue = band
    End Sub

    Protected Overrides ReadOnly Property InitialCapacity() As Integer
        Get
            Return 4
        End Get
    End Property

    Public Overrides ReadOnly Property IsReadOnly() As Boolean
        Get
            Return False
        End Get
    End Property

    Default Public ReadOnly Property Item(ByVal index As Integer) As SummarySettings
        Get
            Return CType(Me.GetItem(index), SummarySettings)
        End Get
    End Property

    ''' <summary>
    ''' The new summary goes at the end, so it comes after existing summaries of the same position
    ''' column when the footer lines are assigned.
    ''' </summary>
    Public Function Add(ByVal summaryType As SummaryType, ByVal calculator As ICustomSummaryCalculator, ByVal sourceColumn As UltraGridColumn, ByVal position As SummaryPosition, ByVal positionColumn As UltraGridColumn) As SummarySettings
        Dim summary As New SummarySettings(summaryType, sourceColumn, position, positionColumn)
        MyBase.InternalAdd(summary)
        Me.OnSummariesChanged()
        Return summary
    End Function

    Public Sub Remove(ByVal summary As SummarySettings)
        ' An unknown summary is ignored, so no change notification or repaint happens for it.
        If Not Me.List.Contains(summary) Then Return
        MyBase.InternalRemove(summary)
        Me.OnSummariesChanged()
    End Sub

    ' The summary of the type on the column (on its source column, or on its position
    ' column when not bySourceColumn).
    Friend Function FindSummary(ByVal column As UltraGridColumn, ByVal summaryType As SummaryType, ByVal bySourceColumn As Boolean) As SummarySettings
        For i As Integer = 0 To Me.Count - 1
            Dim summary As SummarySettings = Me(i)
            Dim summaryColumn As UltraGridColumn = If(bySourceColumn, summary.SourceColumn, summary.SummaryPositionColumn)
            ' Columns are compared by reference, and the first match in collection order wins.
            ' With bySourceColumn False, passing Nothing finds a free-form summary of that type.
            If summaryColumn Is column AndAlso summary.SummaryType = summaryType Then Return summary
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' True as soon as one summary has a position column.
    ''' </summary>
    Friend ReadOnly Property HasFixedSummaries() As Boolean
        Get
            For i As Integer = 0 To Me.Count - 1
                If Not Me(i).IsFreeForm Then Return True
            Next
            Return False
        End Get
    End Property

    Friend ReadOnly Property HasFreeFormSummaries() As Boolean
        Get
            For i As Integer = 0 To Me.Count - 1
                If Me(i).IsFreeForm Then Return True
            Next
            Return False
        End Get
    End Property

    ' True when a summary's position column is shown, so the footer has something to show.
    Friend ReadOnly Property HasSummaryVisibleInFooter() As Boolean
        Get
            For i As Integer = 0 To Me.Count - 1
                Dim column As UltraGridColumn = Me(i).SummaryPositionColumn
                ' A free-form summary has no position column and also returns True here. A column
                ' summary counts only when its column is not hidden.
                If column Is Nothing OrElse Not column.Hidden Then Return True
            Next
            Return False
        End Get
    End Property

    Private Sub OnSummariesChanged()
        ' Listeners are notified first. The visible rows and the grid element are then dirtied so
        ' footer heights and texts are measured again. When the band has no layout yet, only the
        ' notification is sent.
        Me.NotifyPropChange(PropertyIds.Value)
        Dim layout As UltraGridLayout = Me.bandValue.Layout
        If layout Is Nothing Then Return
        layout.RowScrollRegions.DirtyAllVisibleRows()
        layout.DirtyGridElement()
    End Sub

End Class

''' <summary>
''' The summary values of one rows collection, and the metrics of its summary footer: an
''' optional caption, one line per summary of a column (in the fixed area, under the columns)
''' and one line per free-form summary.
''' </summary>
Public Class SummaryValuesCollection
    Inherits SubObjectsCollectionBase

    Private rowsValue As RowsCollection
    ''' <summary>
    ''' Summary texts keyed by SummarySettings. It is created on first use, and Nothing means
    ''' nothing has been calculated since the last dirtying.
    ''' </summary>
    Private cachedTexts As Hashtable = Nothing

    Friend Sub New(ByVal rows As RowsCollection)
        Me.rowsValue = rows
    End Sub

    Protected Overrides ReadOnly Property InitialCapacity() As Integer
        Get
            Return 4
        End Get
    End Property

    Public Overrides ReadOnly Property IsReadOnly() As Boolean
        Get
            ' Items are never added here; they are the band's own SummarySettings objects, read
            ' through GetItem.
            Return True
        End Get
    End Property

    Public ReadOnly Property Rows() As RowsCollection
        Get
            Return Me.rowsValue
        End Get
    End Property

    Public ReadOnly Property Band() As UltraGridBand
        Get
            Return Me.rowsValue.Band
        End Get
    End Property

    ' One value per summary of the band.
    Public Overrides ReadOnly Property Count() As Integer
        Get
            If Me.Band Is Nothing OrElse Not Me.Band.HasSummaries Then Return 0
            Return Me.Band.Summaries.Count
        End Get
    End Property

    Public Overrides Function GetItem(ByVal index As Integer) As Object
        Return Me.Band.Summaries(index)
    End Function

    ' Drops the calculated values (the rows of the band changed); True when there were any.
    Friend Function DirtySummaryValues(ByVal band As UltraGridBand) As Boolean
        ' Returns True only when cached texts for this band were actually dropped. Another band,
        ' or an empty cache, leaves everything unchanged.
        If band IsNot Me.Band OrElse Me.cachedTexts Is Nothing Then Return False
        Me.cachedTexts = Nothing
        Return True
    End Function

    ' The text of a summary over these rows.
    Friend Function GetSummaryText(ByVal summary As SummarySettings) As String
        If Me.cachedTexts Is Nothing Then Me.cachedTexts = New Hashtable()
        ' A missing key gives Nothing. GetText always returns a string, so a cached entry is never
        ' recalculated until DirtySummaryValues clears the table.
        Dim text As String = TryCast(Me.cachedTexts(summary), String)
        If text Is Nothing Then
            text = summary.GetText(Me.rowsValue)
            Me.cachedTexts(summary) = text
        End If
        Return text
    End Function

    ' The summaries shown in the given fixed line: the index-th summary of each position
    ' column.
    Friend Function GetFixedLineSummaries(ByVal lineIndex As Integer) As SummarySettings()
        ' Counts, per position column, how many of its summaries have been seen so far; a missing
        ' key reads as 0.
        Dim perColumn As New Hashtable()
        Dim result As New ArrayList()
        For i As Integer = 0 To Me.Count - 1
            Dim summary As SummarySettings = Me.Band.Summaries(i)
            If summary.IsFreeForm Then Continue For
            Dim position As Integer = CInt(If(perColumn(summary.SummaryPositionColumn), 0))
            If position = lineIndex Then result.Add(summary)
            perColumn(summary.SummaryPositionColumn) = position + 1
        Next
        Return CType(result.ToArray(GetType(SummarySettings)), SummarySettings())
    End Function

    Friend Function GetFreeFormSummaries() As SummarySettings()
        Dim result As New ArrayList()
        For i As Integer = 0 To Me.Count - 1
            If Me.Band.Summaries(i).IsFreeForm Then result.Add(Me.Band.Summaries(i))
        Next
        Return CType(result.ToArray(GetType(SummarySettings)), SummarySettings())
    End Function

    ' Height of one line of summary text.
    Friend ReadOnly Property LineHeight() As Integer
        Get
            Dim appData As New AppearanceData()
            Me.ResolveSummaryFooterAppearance(appData, AppearancePropFlags.FontData)
            ' Font height plus 2 pixels of padding plus the value border on top and bottom. For
            ' example, a 13-pixel font and 1-pixel borders give 13 + 2 + 2 = 17.
            Return Me.Band.Layout.CalculateFontHeight(appData) + 2 + 2 * Me.Band.Layout.GetBorderThickness(Me.Band.BorderStyleSummaryValueResolved)
        End Get
    End Property

    Friend Function GetCaptionAreaHeight() As Integer
        ' The caption takes one line, and only when the band has summaries and the caption is
        ' visible.
        If Me.Count = 0 OrElse Not Me.Band.SummaryFooterCaptionVisibleResolved Then Return 0
        Return Me.LineHeight
    End Function

    Friend Function GetFixedSummaryLineHeight(ByVal lineIndex As Integer) As Integer
        If lineIndex < 0 OrElse Me.GetFixedLineSummaries(lineIndex).Length = 0 Then Return 0
        Return Me.LineHeight
    End Function

    Friend Function GetFixedFooterAreaHeight() As Integer
        Dim height As Integer = 0
        Dim lineIndex As Integer = 0
        ' Adds lines until the first empty one, so the number of lines equals the most summaries
        ' sharing one position column. Three summaries on X and one on Y give three lines.
        Do
            Dim lineHeight As Integer = Me.GetFixedSummaryLineHeight(lineIndex)
            If lineHeight <= 0 Then Exit Do
            height += lineHeight
            lineIndex += 1
        Loop
        Return height
    End Function

    Friend Function GetFreeFormAreaHeight() As Integer
        ' Each free-form summary takes a line of its own.
        Return Me.GetFreeFormSummaries().Length * Me.LineHeight
    End Function

    ' Height of the whole footer; 0 when the band shows no summaries.
    Friend Function GetSummaryFooterHeight() As Integer
        If Me.Count = 0 OrElse Not Me.Band.Summaries.HasSummaryVisibleInFooter Then Return 0
        ' With LineHeight 17, a visible caption, two fixed lines, one free-form summary and a
        ' 1-pixel footer border, the height is 17 + 34 + 17 + 2 = 70.
        Return Me.GetCaptionAreaHeight() + Me.GetFixedFooterAreaHeight() + Me.GetFreeFormAreaHeight() + 2 * Me.Band.Layout.GetBorderThickness(Me.Band.BorderStyleSummaryFooterResolved)
    End Function

    Friend Sub ResolveSummaryFooterAppearance(ByRef appData As AppearanceData, ByVal requestedProps As AppearancePropFlags)
        ' The context names this type as the element being resolved and limits resolution to
        ' requestedProps; LineHeight asks only for font data.
        Dim context As New ResolveAppearanceContext(GetType(SummaryValuesCollection), requestedProps)
        Me.Band.ResolveAppearance(appData, context)
    End Sub

End Class
