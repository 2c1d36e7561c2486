' Edits the filter conditions of one grid column in a modal form, through an inner grid bound to
' an ArrayList of FilterConditionRow objects. InitializeDialog binds the list, fills it from a
' ColumnFilter through PopulateGrid and configures the columns and value lists. InternalShowDialog
' then shows the form and, on OK, writes the rows back through GetColumnFilters. Grid events keep
' the condition label, the OK button and the And/Or radios in step through
' UpdateConditionLabelText, and they rebuild the operand dropdown for the chosen operator before
' it opens. Marker objects are translated to DBNull, "" or Nothing on the way out and recognized
' again on the way in. InitializeDialog must run before every InternalShowDialog call, because
' closing the dialog clears the column.
#Region "Using directives"

Imports Infragistics.Shared
Imports Infragistics.Win

#End Region

Public Class CustomRowFiltersDialog

    ''' <summary>
    ''' Built once and reused, so FindValueListItem's reference comparison recognizes the same
    ''' pattern objects on every dropdown.
    ''' </summary>
    Private regexExamples As ArrayList = Nothing
    Private rowSelectorImage As Image = Nothing
    Private ownerGrid As UltraGrid = Nothing
    Private gridControl As UltraGrid = Nothing
    Private operatorsValueList As ValueList = Nothing
    Private operandsValueList As ValueList = Nothing
    ''' <summary>
    ''' Starts True, so closing through Cancel or the window frame skips validation; only
    ''' okButton_Click clears it.
    ''' </summary>
    Private cancellingDialog As Boolean = True
    ''' <summary>
    ''' Set by InitializeDialog and cleared once the dialog closes; while it is Nothing,
    ''' UpdateConditionLabelText builds no condition text.
    ''' </summary>
    Private internalColumn As UltraGridColumn = Nothing

    ''' <summary>
    ''' The filter object that GetColumnFilters overwrites when the user confirms with OK.
    ''' </summary>
    Private targetColumnFilter As ColumnFilter = Nothing

    Public Sub New(ByVal ownerGrid As UltraGrid)
        MyBase.New()

        ' save ref to the owner grid object
        '
        Me.ownerGrid = ownerGrid

        ' initialize form components
        '
        Me.InitializeComponent()

        Me.addConditionButton.Text = SR.GetString("FilterDialogAddConditionButtonText")
        Me.cancelFormButton.Text = SR.GetString("FilterDialogCancelButtonText")
        Me.okButton.Text = SR.GetString("FilterDialogOkButtonText")
        Me.orRadioButton.Text = SR.GetString("FilterDialogOrRadioText")
        Me.andRadioButton.Text = SR.GetString("FilterDialogAndRadioText")

        ' The form stays hidden until InternalShowDialog shows it modally.
        If Not Me.DesignMode Then
            Me.Hide()
        End If

    End Sub

    Private Sub RowFilterCustomDialog_Load(ByVal sender As System.Object, ByVal e As System.EventArgs)
    End Sub

    Public ReadOnly Property Grid() As UltraGrid
        Get
            ' The inner grid is created on first access and its event handlers are attached only
            ' then, so each handler is attached once per dialog.
            If Me.gridControl Is Nothing Then

                Me.gridControl = New UltraGrid()

                Me.gridPanel.Controls.Add(Me.gridControl)

                ' Initialize the grid.
                '
                Me.gridControl.Dock = DockStyle.Fill
                ' A single vertical band shows one FilterConditionRow per grid row, with Operator
                ' and Operand columns.
                Me.gridControl.DisplayLayout.ViewStyleBand = ViewStyleBand.Vertical
                Me.gridControl.DisplayLayout.ViewStyle = ViewStyle.SingleBand

                Me.gridControl.Visible = True
                Me.gridControl.TabIndex = 1

                AddHandler Me.gridControl.AfterRowInsert, AddressOf OnGrid_AfterRowInsert
                AddHandler Me.gridControl.AfterRowsDeleted, AddressOf OnGrid_AfterRowsDeleted
                AddHandler Me.gridControl.BeforeSelectChange, AddressOf OnGrid_BeforeSelectChange
                AddHandler Me.gridControl.BeforeRowsDeleted, AddressOf OnGrid_BeforeRowsDeleted
                AddHandler Me.gridControl.CellListSelect, AddressOf OnGrid_CellListSelect
                AddHandler Me.gridControl.AfterRowUpdate, AddressOf OnGrid_AfterRowUpdate
                AddHandler Me.gridControl.BeforeCellListDropDown, AddressOf OnGrid_BeforeCellDropDownList
                AddHandler Me.gridControl.CellChange, AddressOf OnGrid_OnCellChange
                AddHandler Me.gridControl.BeforeRowUpdate, AddressOf OnGrid_BeforeRowUpdate

            End If

            Return Me.gridControl
        End Get
    End Property

    Private Sub OnGrid_BeforeRowUpdate(ByVal sender As Object, ByVal e As CancelableRowEventArgs)
    End Sub

    ''' <summary>
    ''' Returns the value the user currently sees. For the active cell with unsaved edits, the
    ''' editor's uncommitted value wins, so the label tracks typing; if reading the editor throws,
    ''' the stored value is used instead.
    ''' </summary>
    Private Function GetCellValue(ByVal cell As UltraGridCell) As Object
        Dim val As Object = cell.Value
        If cell Is Me.Grid.ActiveCell AndAlso _
            cell.IsInEditMode AndAlso _
            cell.DataChanged Then

            Try
                Dim eb As EmbeddableEditorBase = cell.Column.Editor
                Dim i As Object = eb.Value

                val = i
            Catch
            End Try
        End If

        ' Text that matches a display entry of the column's value list is mapped to that entry's
        ' data value. For example, the localized Equals text becomes
        ' FilterComparisionOperator.Equals. Text with no match stays a string.
        If TypeOf (val) Is String Then
            If Not Nothing Is cell.Column.ValueList Then
                Dim intIndex As Integer = -1
                Dim o As Object

                o = cell.Column.ValueList.GetValue(CStr(val), intIndex)

                If Not o Is Nothing Then
                    val = o
                End If
            End If
        End If

        Return val

    End Function

    ''' <summary>
    ''' Matches by reference (Is), not by Equals. Column objects and the cached regex examples are
    ''' therefore found again because the same instances are re-added, whereas two separate marker
    ''' instances never match each other. A null or empty list yields Nothing.
    ''' </summary>
    Private Function FindValueListItem(ByVal valueList As ValueList, ByVal dataValue As Object) As ValueListItem
        If (valueList Is Nothing) OrElse (valueList.ValueListItems Is Nothing) OrElse (valueList.ValueListItems.Count <= 0) Then
            Return Nothing
        End If

        Dim index As Integer
        For index = 0 To valueList.ValueListItems.Count - 1
            If dataValue Is valueList.ValueListItems(index).DataValue Then
                Return valueList.ValueListItems(index)
            End If
        Next

        Return Nothing

    End Function

    ' Adds column items to the customer value list so we can compare columns
    '
    Private Sub AddColumnOperands(ByVal valueList As ValueList)

        ' Offers each other visible column of the same band as an operand, displayed as "[Key]",
        ' so a condition can compare against another column. Columns already in the list are
        ' skipped, so opening the dropdown repeatedly adds no duplicates.
        If (Not Nothing Is Me.internalColumn) AndAlso _
            (Not Nothing Is Me.internalColumn.Band) AndAlso _
            (Not Nothing Is Me.internalColumn.Band.Columns) Then
            Dim index As Integer
            For index = 0 To (Me.internalColumn.Band.Columns.Count - 1)
                Dim tempColumn As UltraGridColumn = Me.internalColumn.Band.Columns(index)

                ' We don't want to add the column that we're operating on!!
                '
                If (Not tempColumn Is Me.internalColumn) AndAlso _
                    Not tempColumn.Hidden AndAlso _
                    Me.FindValueListItem(valueList, tempColumn) Is Nothing Then
                    ' Add it to the value list
                    '
                    valueList.ValueListItems.Add(Me.internalColumn.Band.Columns(index), _
                        "[" + Me.internalColumn.Band.Columns(index).Key + "]")

                    ' Increase the contents version so that the ValueItems collection
                    ' resets the cached item index
                    '
                    valueList.BumpContentsVersion()
                End If
            Next index
        End If
    End Sub

    ' Removes column items from the customer value list
    '
    Private Sub RemoveColumnOperands(ByVal valueList As ValueList)
        If (valueList Is Nothing) OrElse (valueList.ValueListItems Is Nothing) Then
            Return
        End If

        Dim index As Integer
        ' Walks backwards so each removal does not shift the indexes still to be visited.
        For index = valueList.ValueListItems.Count - 1 To 0 Step -1
            Dim valueItem As ValueListItem = valueList.ValueListItems(index)

            If Not valueItem.DataValue Is Nothing AndAlso _
                TypeOf (valueItem.DataValue) Is UltraGridColumn Then
                valueList.ValueListItems.Remove(valueItem)

                ' Increase the contents version so that the ValueItems collection
                ' resets the cached item index
                '
                valueList.BumpContentsVersion()
            End If
        Next index
    End Sub

    ' Removes regex example items from the value list
    '
    Private Sub RemoveRegexExamples(ByVal valueList As ValueList)
        If (valueList Is Nothing) OrElse (valueList.ValueListItems Is Nothing) Then
            Return
        End If

        Dim index As Integer
        ' Walks backwards so RemoveAt does not shift unvisited items; only Regex-type special
        ' operands are removed.
        For index = valueList.ValueListItems.Count - 1 To 0 Step -1
            ' Get the data value of the item
            '
            Dim specOperand As SpecialOperandClass = TryCast(valueList.ValueListItems(index).DataValue, SpecialOperandClass)

            If Not specOperand Is Nothing AndAlso specOperand.OperandType = SpecialOperandClass.SpecialOperandType.Regex Then
                ' Remove it from the value list
                '
                valueList.ValueListItems.RemoveAt(index)

                ' Increase the contents version so that the ValueItems collection
                ' resets the cached item index
                '
                valueList.BumpContentsVersion()
            End If
        Next index
    End Sub

    ' Adds regex example items to the value list
    '
    Private Sub AddRegexExamples(ByVal valueList As ValueList)
        ' If the list of regex examples hasn't been initialized then
        ' initialize it.
        '
        Dim index1 As Integer
        ' The seven example patterns are wrapped once as Regex special operands, and each one
        ' displays its pattern text.
        If Me.regexExamples Is Nothing Then
            Me.regexExamples = New ArrayList()

            Dim pattern As String
            For Each pattern In New String() {"^[A-Z]", "^[a-z]", "^[0-9]", _
                         "^[A-Za-z]", "^[^A-Za-z]", "^[^0-9]+$", "^[A-Za-z0-9][A-Za-z0-9_]*$"}
                Me.regexExamples.Add(New SpecialOperandClass(SpecialOperandClass.SpecialOperandType.Regex, pattern))
            Next pattern
        End If

        ' Make sure that all of the list elements are in the value list
        '
        For index1 = 0 To Me.regexExamples.Count - 1
            ' Check if the item has already been added to the value list
            '
            If Me.FindValueListItem(valueList, Me.regexExamples(index1)) Is Nothing Then

                ' Add it to the value list
                '
                valueList.ValueListItems.Add(Me.regexExamples(index1), Me.regexExamples(index1).ToString())

                ' Increase the contents version so that the ValueItems collection
                ' resets the cached item index
                '
                valueList.BumpContentsVersion()
            End If
        Next index1
    End Sub

    ''' <summary>
    ''' Strips every blank, DBNull and empty-text marker, then inserts the requested ones at index
    ''' 0. Because each insert goes to the front, the final order is Blanks, DBNull, then Empty
    ''' text. For example, GreaterThanOrEqualTo asks only for empty text, which ends up alone at the
    ''' top.
    ''' </summary>
    Private Sub AddRemoveBlankItems(ByVal valueList As ValueList, ByVal hasBlank As Boolean, ByVal hasEmptyText As Boolean, ByVal hasDbnull As Boolean)
        Dim index As Integer
        For index = valueList.ValueListItems.Count - 1 To 0 Step -1
            Dim item As ValueListItem = valueList.ValueListItems(index)

            If TypeOf (item.DataValue) Is BlanksClass OrElse TypeOf (item.DataValue) Is DBNullClass OrElse TypeOf (item.DataValue) Is EmptyStringClass Then
                valueList.ValueListItems.Remove(index)
            End If
        Next index

        ' The insert order is the reverse of the order wanted in the list, since every Insert(0,
        ' ...) pushes earlier inserts down.
        If hasEmptyText Then
            valueList.ValueListItems.Insert(0, New EmptyStringClass(), EMPTY_STRING)
        End If

        If hasDbnull Then
            valueList.ValueListItems.Insert(0, New DBNullClass(), DBNULL_STRING)
        End If

        If hasBlank Then
            valueList.ValueListItems.Insert(0, New BlanksClass(), BLANKS_STRING)
        End If
    End Sub


    Private Sub OnGrid_OnCellChange(ByVal sender As Object, ByVal e As CellEventArgs)
        ' Make the condition label reflect the changes while you type.
        '
        If (Not Nothing Is e.Cell) AndAlso "Operand".Equals(e.Cell.Column.Key) AndAlso e.Cell.IsInEditMode Then
            Dim cellGrid As UltraGrid = TryCast(e.Cell.Layout.Grid, UltraGrid)

            If (Not cellGrid Is Nothing) Then
                Dim editor As EmbeddableEditorBase = e.Cell.Column.Editor

                If (Not editor Is Nothing) AndAlso editor.IsInEditMode Then
                    ' Get the current contents of the edit control
                    '
                    Dim editText As String = Nothing
                    ' Reading the editor's text can throw; if it does, editText stays Nothing and
                    ' the button is left as it is.
                    Try
                        editText = editor.CurrentEditText
                    Catch
                    End Try

                    ' Enabled the Add Condition button for text that's not a blank
                    '
                    If (Not editText Is Nothing) AndAlso _
                        editText.Length > 0 AndAlso _
                        Not BLANKS_STRING.Equals(editText) AndAlso _
                        Not Me.addConditionButton.Enabled Then
                        Me.addConditionButton.Enabled = True
                    End If
                End If
            End If
        End If

        Me.UpdateConditionLabelText()
    End Sub

    ' Update dropdown entries
    '
    Private Sub OnGrid_BeforeCellDropDownList(ByVal sender As Object, ByVal e As CancelableCellEventArgs)

        Dim operandColumn As UltraGridColumn = Me.Grid.DisplayLayout.Bands(0).Columns("Operand")
        Dim operatorColumn As UltraGridColumn = Me.Grid.DisplayLayout.Bands(0).Columns("Operator")

        ' Make sure that a dropdown is to be invoked. 
        '
        If Not e Is Nothing AndAlso _
            Not e.Cell Is Nothing AndAlso _
            "Operand".Equals(e.Cell.Column.Key) Then

            ' Get the current value of the operator
            '
            Dim operatorValue As Object = Me.GetCellValue(e.Cell.Row.Cells("Operator"))

            ' Without a ValueList there is nothing to rebuild, so the dropdown opens unchanged.
            Dim ctlAsValueList As ValueList = TryCast(e.Cell.Column.ValueList, ValueList)

            If ctlAsValueList Is Nothing Then
                Debug.Assert(False, "No ValueList!")
                Return
            End If

            ' See which elements need to be appended
            '
            Dim hasColumns As Boolean = False
            Dim hasSpecialRows As Boolean = False
            Dim hasBlanks As Boolean = False
            Dim hasDbnull As Boolean = False
            Dim hasEmptyText As Boolean = False

            ' Picks which extra entries the operand list offers for the current operator. Match
            ' adds only the regex examples. Less-than operators add only column operands.
            ' Greater-than-or-equal adds column operands and empty text. Equals, NotEquals and
            ' GreaterThan add columns and all three blank markers. Like, or an operator that is
            ' not set, adds nothing, so every extra entry is removed.
            If TypeOf (operatorValue) Is FilterComparisionOperator AndAlso [Enum].IsDefined(GetType(FilterComparisionOperator), operatorValue) Then
                Dim filterCompOp As FilterComparisionOperator = CType(operatorValue, FilterComparisionOperator)

                Select Case filterCompOp

                    Case FilterComparisionOperator.Match
                        hasSpecialRows = True
                        Exit Select

                    Case FilterComparisionOperator.NotEquals
                        hasColumns = True
                        hasBlanks = True
                        hasDbnull = True
                        hasEmptyText = True
                        Exit Select

                    Case FilterComparisionOperator.Equals
                        hasColumns = True
                        hasBlanks = True
                        hasDbnull = True
                        hasEmptyText = True
                        Exit Select

                    Case FilterComparisionOperator.LessThan, FilterComparisionOperator.LessThanOrEqualTo
                        hasColumns = True
                        Exit Select

                    Case FilterComparisionOperator.GreaterThan
                        hasBlanks = True
                        hasDbnull = True
                        hasEmptyText = True
                        hasColumns = True
                        Exit Select

                    Case FilterComparisionOperator.GreaterThanOrEqualTo
                        hasEmptyText = True
                        hasColumns = True
                        Exit Select

                End Select
            End If

            ' Blanks may be picked in only one row. If another row already holds it, the entry is
            ' withheld here, because one Blanks row expands into three conditions whose And/Or
            ' combination dictates the radio setting.
            If hasBlanks Then
                Dim currentRowZeroBasedIndex As Integer
                For currentRowZeroBasedIndex = 0 To Me.Grid.Rows.Count - 1
                    If e.Cell.Row Is Me.Grid.Rows(currentRowZeroBasedIndex) Then
                        Continue For
                    End If
                    If TypeOf (Me.Grid.Rows(currentRowZeroBasedIndex).Cells("Operand").Value) Is BlanksClass Then
                        hasBlanks = False
                        Exit For
                    End If
                Next currentRowZeroBasedIndex
            End If
            ' This runs on every dropdown, so the list always matches the operator chosen at that
            ' moment.
            Me.AddRemoveBlankItems(ctlAsValueList, hasBlanks, hasEmptyText, hasDbnull)

            If Not hasColumns Then
                Me.RemoveColumnOperands(ctlAsValueList)
            Else
                Me.AddColumnOperands(ctlAsValueList)
            End If

            If hasSpecialRows Then
                Me.AddRegexExamples(ctlAsValueList)
            Else
                Me.RemoveRegexExamples(ctlAsValueList)
            End If
        End If
    End Sub

    Private Sub OnGrid_BeforeRowsDeleted(ByVal sender As Object, ByVal e As BeforeRowsDeletedEventArgs)
        ' Deleting condition rows happens without the grid's confirmation prompt.
        e.DisplayPromptMsg = False
    End Sub

    Private Sub OnGrid_BeforeSelectChange(ByVal sender As Object, ByVal e As BeforeSelectChangeEventArgs)
        ' Don't allow selecting columns - only rows
        '
        If Not e Is Nothing AndAlso _
            Not e.NewSelections.Columns Is Nothing AndAlso _
            e.NewSelections.Columns.Count > 0 Then
            ' Header clicks are set to select, but only row selections are allowed, so any
            ' selection containing columns is cancelled.
            e.Cancel = True
        End If
    End Sub

    ' Set the conditions text based on what's in the condtitions grid
    '
    Private Sub UpdateConditionLabelText()
        ' First clear the filter text
        '
        Dim filterText As String = ""

        ' If we have an internal column and rows in the grid, build up a string
        ' that represents what the conditions are.
        '
        If Not Nothing Is Me.internalColumn AndAlso Me.Grid.Rows.Count > 0 Then

            ' Builds "caption operator operand" for each row and joins the parts with AND or OR
            ' according to the And radio. Rows whose operator is Nothing, DBNull, an empty string
            ' or not a defined enum member are skipped. For example, caption Price with rows
            ' (GreaterThan, 5) and (LessThan, 10) under And gives "Price > 5 AND Price < 10".
            Dim index As Integer
            For index = 0 To Me.Grid.Rows.Count - 1

                ' For each row in the grid get the operator and operand
                '
                Dim row As UltraGridRow = Me.Grid.Rows(index)
                Dim pendingOperator As Object = Me.GetCellValue(row.Cells("Operator"))
                If (Not pendingOperator Is Nothing) AndAlso Not TypeOf (pendingOperator) Is DBNull Then

                    If Not TypeOf (pendingOperator) Is String OrElse CStr(pendingOperator).Length <> 0 Then
                        ' Get the comparison operator from the column that was clicked in the grid.
                        '
                        Dim pendingOperand As String = row.Cells("Operand").Text
                        Dim expr As Object = Me.GetCellValue(row.Cells("Operand"))
                        If Not Nothing Is expr Then
                            ' DBNull and the DBNull marker both show as the localized DBNull text.
                            ' The empty-text marker becomes "", which is then shown as ''.
                            If TypeOf (expr) Is DBNull OrElse TypeOf (expr) Is DBNullClass Then
                                pendingOperand = CustomRowFiltersDialog.DBNULL_STRING
                            ElseIf TypeOf (expr) Is EmptyStringClass Then
                                pendingOperand = ""
                            Else
                                pendingOperand = expr.ToString()
                            End If
                        End If

                        Dim intIndex As Integer = 0

                        ' Show an empty operand as a pair of quotes
                        '
                        If pendingOperand Is Nothing OrElse pendingOperand.Length = 0 Then
                            pendingOperand = "''"
                        End If

                        Dim pendingOperatorAsString As String = ""
                        ' The localized operator text is fetched first. For the eight members
                        ' listed below it is replaced by a symbol or keyword, so the label reads
                        ' like an expression.
                        If TypeOf (pendingOperator) Is FilterComparisionOperator AndAlso [Enum].IsDefined(GetType(FilterComparisionOperator), pendingOperator) Then
                            pendingOperatorAsString = Me.Grid.DisplayLayout.Bands(0).Columns("Operator").ValueList.GetText(pendingOperator, intIndex)
                            Dim filterCompOp As FilterComparisionOperator = CType(pendingOperator, FilterComparisionOperator)
                            ' Translate the operators into their symbolic representation.
                            '
                            Select Case filterCompOp
                                Case FilterComparisionOperator.Equals
                                    pendingOperatorAsString = "="
                                Case FilterComparisionOperator.GreaterThan
                                    pendingOperatorAsString = ">"
                                Case FilterComparisionOperator.GreaterThanOrEqualTo
                                    pendingOperatorAsString = ">="
                                Case FilterComparisionOperator.LessThan
                                    pendingOperatorAsString = "<"
                                Case FilterComparisionOperator.LessThanOrEqualTo
                                    pendingOperatorAsString = "<="
                                Case FilterComparisionOperator.Like
                                    pendingOperatorAsString = "Like"
                                Case FilterComparisionOperator.Match
                                    pendingOperatorAsString = "Match"
                                Case FilterComparisionOperator.NotEquals
                                    pendingOperatorAsString = "!="
                            End Select

                            ' Append AND if there's more than 1 row
                            '
                            If filterText.Length > 0 Then
                                If andRadioButton.Checked Then
                                    filterText += " AND "
                                Else
                                    filterText += " OR "
                                End If
                            End If

                            ' Add the "column operator value"
                            '
                            filterText += _
                                internalColumn.Header.Caption & " " & _
                                pendingOperatorAsString & _
                                If(Not pendingOperand Is Nothing, " " + pendingOperand, "")
                        End If
                    End If
                End If
            Next index
        End If

        ' Update the condition string
        '
        Me.conditionsLabel.Text = filterText

        ' Only enable ok button if there's condition text - don't
        ' allow blank filters.
        '
        Me.okButton.Enabled = filterText.Length > 0

        ' If there are no rows in the grid, then hitting ok means
        ' clearing the filters, so change the text.
        If Me.Grid.Rows.Count <= 0 Then
            Me.okButton.Text = SR.GetString("FilterDialogOkButtonNoFiltersText")
            Me.okButton.Enabled = True
        Else
            Me.okButton.Text = SR.GetString("FilterDialogOkButtonText")
        End If

        ' With zero or one row the And/Or choice has no effect, so both radios are disabled and
        ' Add Condition stays available.
        If Me.Grid.Rows.Count <= 1 Then
            ' If there's zero or one rows, disable And/Or and enable Add condition button
            '
            andRadioButton.Enabled = False
            Me.orRadioButton.Enabled = False
            Me.addConditionButton.Enabled = True

            ' Semantics magic - is blank == not something OR something . .
            '
            If 1 = Me.Grid.Rows.Count Then
                Dim operandColumn As UltraGridColumn = Me.Grid.DisplayLayout.Bands(0).Columns("Operand")
                Dim operatorColumn As UltraGridColumn = Me.Grid.DisplayLayout.Bands(0).Columns("Operator")
                Dim pendingOperator As Object = Me.GetCellValue(Me.Grid.Rows(0).Cells(operatorColumn))
                Dim pendingOperand As Object = Me.GetCellValue(Me.Grid.Rows(0).Cells(operandColumn))

                If TypeOf (pendingOperator) Is FilterComparisionOperator AndAlso [Enum].IsDefined(GetType(FilterComparisionOperator), pendingOperator) Then
                    Dim filterCompOp As FilterComparisionOperator = CType(pendingOperator, FilterComparisionOperator)
                    If TypeOf pendingOperand Is BlanksClass Then
                        If filterCompOp <> FilterComparisionOperator.Equals AndAlso FilterComparisionOperator.NotEquals <> filterCompOp Then
                            Me.Grid.Rows(0).Cells(operandColumn).Value = New DBNullClass()
                            Return
                        Else
                            'be smart
                            Me.addConditionButton.Enabled = True
                            ' For =, the three conditions must be ORed (blank if any one matches);
                            ' for !=, they must be ANDed (not blank only if none match). The
                            ' radios are forced to match.
                            If filterCompOp = FilterComparisionOperator.Equals Then
                                andRadioButton.Checked = False
                                orRadioButton.Checked = True
                                Return
                            ElseIf FilterComparisionOperator.NotEquals = filterCompOp Then
                                orRadioButton.Checked = False
                                andRadioButton.Checked = True
                                Return
                            End If
                        End If
                    End If
                End If
            End If
        Else
            ' With several rows, the radios are enabled unless a row holds Blanks. The first
            ' Blanks row found disables them and forces Or for = or And for !=; any other operator
            ' leaves the radio as it is.
            Me.addConditionButton.Enabled = True
            andRadioButton.Enabled = True
            Me.orRadioButton.Enabled = True

            Dim index As Integer
            For index = 0 To Me.Grid.Rows.Count - 1
                If TypeOf (Me.Grid.Rows(index).Cells("Operand").Value) Is BlanksClass Then
                    andRadioButton.Enabled = False
                    Me.orRadioButton.Enabled = False
                    ' Read straight from the cell value rather than through GetCellValue, so an
                    ' uncommitted operator is not taken into account here.
                    Dim pendingOperator As Object = Me.Grid.Rows(index).Cells("Operator").Value
                    If Not TypeOf (pendingOperator) Is FilterComparisionOperator Then
                        Exit For
                    End If
                    Dim filterCompOp As FilterComparisionOperator = CType(pendingOperator, FilterComparisionOperator)
                    If filterCompOp = FilterComparisionOperator.Equals Then
                        orRadioButton.Checked = True
                        Return
                    ElseIf FilterComparisionOperator.NotEquals = filterCompOp Then
                        andRadioButton.Checked = True
                        Return
                    Else
                        Exit For
                    End If
                End If
            Next index
        End If
    End Sub


    Private Sub OnGrid_CellListSelect(ByVal sender As Object, ByVal e As CellEventArgs)
        ' The checks here have no effect; the only work this handler does is refreshing the label
        ' after a list pick.
        If e.Cell.DataChanged AndAlso _
            e.Cell.IsActiveCell Then

            ' NOTE: The active cell doesn't seem to be in edit mode at
            '       this time (the editor is probably about to close).

            If e.Cell.IsInEditMode Then
            End If
        End If


        ' Make sure the text in the condition label is up to date
        '
        Me.UpdateConditionLabelText()
    End Sub

    Private Sub OnGrid_AfterRowUpdate(ByVal sender As Object, ByVal e As RowEventArgs)
        ' Runs once a row's edits are committed to its FilterConditionRow, so the label reflects
        ' the stored values.
        UpdateConditionLabelText()
    End Sub

    Private Sub OnGrid_AfterRowInsert(ByVal sender As Object, ByVal e As RowEventArgs)
        ' Make sure the text in the condition label is up to date
        '
        Me.UpdateConditionLabelText()

    End Sub

    Private Sub OnGrid_AfterRowsDeleted(ByVal sender As Object, ByVal e As EventArgs)
        ' Make sure the text in the condition label is up to date
        '
        Me.UpdateConditionLabelText()
    End Sub

    Private Function GetOperatorsValueList() As ValueList
        ' Built once per dialog. Each pair is {localized text, enum member}, so index 1 is the
        ' data value and index 0 the display text, and the items appear in the order listed.
        If Me.operatorsValueList Is Nothing Then
            Me.operatorsValueList = New ValueList()

            ' fill in the operators value list
            '
            Dim itemArray As Object()
            For Each itemArray In New Object()() {New Object() {SR.GetString("RowFilterDropDownEquals"), FilterComparisionOperator.Equals}, New Object() {SR.GetString("RowFilterDropDownNotEquals"), FilterComparisionOperator.NotEquals}, New Object() {SR.GetString("RowFilterDropDownLessThan"), FilterComparisionOperator.LessThan}, New Object() {SR.GetString("RowFilterDropDownLessThanOrEqualTo"), FilterComparisionOperator.LessThanOrEqualTo}, New Object() {SR.GetString("RowFilterDropDownGreaterThan"), FilterComparisionOperator.GreaterThan}, New Object() {SR.GetString("RowFilterDropDownGreaterThanOrEqualTo"), FilterComparisionOperator.GreaterThanOrEqualTo}, New Object() {SR.GetString("RowFilterDropDownLike"), FilterComparisionOperator.Like}, New Object() {SR.GetString("RowFilterDropDownMatch"), FilterComparisionOperator.Match}}
                Me.operatorsValueList.ValueListItems.Add(itemArray(1), itemArray(0).ToString())
            Next itemArray
        End If

        Return Me.operatorsValueList
    End Function

    Private Function GetOperandsValueLists(ByVal columns As ColumnsCollection, ByVal column As UltraGridColumn) As ValueList
        ' The list object is reused across calls but its contents are refilled each time: Blanks,
        ' Empty text, then DBNull. The dropdown handler later reorders and filters these entries
        ' for the chosen operator.
        If Me.operandsValueList Is Nothing Then
            Me.operandsValueList = New ValueList()
        End If

        Me.operandsValueList.ValueListItems.Clear()
        Me.operandsValueList.ValueListItems.Add(New BlanksClass(), CustomRowFiltersDialog.BLANKS_STRING)
        Me.operandsValueList.ValueListItems.Add(New EmptyStringClass(), CustomRowFiltersDialog.EMPTY_STRING)
        Me.operandsValueList.ValueListItems.Add(New DBNullClass(), CustomRowFiltersDialog.DBNULL_STRING)

        Return Me.operandsValueList
    End Function

    Friend Sub PopulateGrid(ByVal columnFilter As ColumnFilter)


        ' The bound list is reused and emptied when one exists, so the grid keeps the same data
        ' source object until it is reassigned below.
        Dim list As ArrayList = TryCast(Me.Grid.DataSource, ArrayList)
        If list Is Nothing Then
            list = New ArrayList()
        End If
        list.Clear()

        ' Set the and/or radio buttons to reflect the defaults.
        ' 
        If columnFilter.LogicalOperator = FilterLogicalOperator.And Then
            orRadioButton.Checked = False
            andRadioButton.Checked = True
        Else
            andRadioButton.Checked = False
            orRadioButton.Checked = True
        End If

        ' Slots 0, 1 and 2 record the condition indexes comparing against Nothing, DBNull and an
        ' empty value, which are the three conditions a Blanks row expands into. If several
        ' conditions fill the same slot, only the last one is absorbed.
        Dim blankIndices As Integer() = New Integer(2) {-1, -1, -1}

        Dim index As Integer
        For index = 0 To columnFilter.FilterConditions.Count - 1
            Dim condition As FilterCondition = columnFilter.FilterConditions(index)

            ' Under And, only != conditions can come from a Blanks row; under Or, only =
            ' conditions. This mirrors how UpdateConditionLabelText forces the radios.
            If columnFilter.LogicalOperator = FilterLogicalOperator.And Then

                If FilterComparisionOperator.NotEquals = condition.ComparisionOperator Then
                    If condition.CompareValue Is Nothing Then
                        blankIndices(0) = index
                        Continue For
                    End If
                    If TypeOf (condition.CompareValue) Is DBNull Then
                        blankIndices(1) = index
                        Continue For
                    End If
                    ' Anything whose text form is empty, not only "", fills the empty slot.
                    If condition.CompareValue.ToString().Length <= 0 Then
                        blankIndices(2) = index
                        Continue For
                    End If
                End If
            Else

                If FilterComparisionOperator.Equals = condition.ComparisionOperator Then
                    If condition.CompareValue Is Nothing Then
                        blankIndices(0) = index
                        Continue For
                    End If
                    If TypeOf (condition.CompareValue) Is DBNull Then
                        blankIndices(1) = index
                        Continue For
                    End If
                    If condition.CompareValue.ToString().Length <= 0 Then
                        blankIndices(2) = index
                        Continue For
                    End If
                End If
            End If
        Next index

        ' Check to see if we've found indices to reconstruct the blank
        If blankIndices(0) >= 0 AndAlso blankIndices(1) >= 0 AndAlso blankIndices(2) >= 0 Then
            Dim blankRow As FilterConditionRow = New FilterConditionRow()

            blankRow.Operator = If(FilterLogicalOperator.Or = columnFilter.LogicalOperator, FilterComparisionOperator.Equals, FilterComparisionOperator.NotEquals)
            blankRow.Operand = New BlanksClass()

            list.Add(blankRow)
        Else
            ' A partial set is not collapsed; resetting to -1 makes every condition get its own
            ' row, because -1 never equals a loop index.
            blankIndices(0) = -1
            blankIndices(1) = -1
            blankIndices(2) = -1
        End If

        ' Add the conditions to the grid
        '
        For index = 0 To columnFilter.FilterConditions.Count - 1
            If Array.IndexOf(Of Integer)(blankIndices, index) < 0 Then
                Dim sourceCondition As FilterCondition = columnFilter.FilterConditions(index)
                Dim condition As FilterConditionRow = New FilterConditionRow()

                condition.Operator = sourceCondition.ComparisionOperator

                Dim compareValue As Object = sourceCondition.CompareValue

                ' Empty strings and DBNull become marker objects, so the operand cell shows the
                ' localized marker text and GetColumnFilters can map them back.
                If Not compareValue Is Nothing AndAlso TypeOf (compareValue) Is String AndAlso CStr(compareValue).Length = 0 Then
                    compareValue = New EmptyStringClass()
                ElseIf Not compareValue Is Nothing AndAlso TypeOf (compareValue) Is DBNull Then
                    compareValue = New DBNullClass()
                End If
                condition.Operand = compareValue

                list.Add(condition)

            End If
        Next index

        ' Add a blank row for columns without any conditions
        '
        If list.Count <= 0 Then
            list.Add(New FilterConditionRow())
        End If

        Me.Grid.DataSource = list

        ' Refresh the rows so the data is displayed without the user
        ' clicking on a cell
        If Not Me.Grid.Rows Is Nothing Then
            Me.Grid.Rows.Refresh(RefreshRow.RefreshDisplay, False)
        End If

    End Sub

    Private Sub GetColumnFilters(ByVal columnFilter As ColumnFilter)
        ' Replaces all of the filter's conditions with one per grid row. Rows whose operator is
        ' unset or not a defined enum member contribute nothing, so an untouched placeholder row
        ' adds no condition.
        Dim list As ArrayList = TryCast(Me.Grid.DataSource, ArrayList)

        columnFilter.ClearFilterConditions()
        If Not list Is Nothing AndAlso list.Count > 0 Then
            Dim index As Integer
            For index = 0 To list.Count - 1
                Dim condition As FilterConditionRow = CType(list(index), FilterConditionRow)
                Dim pendingOperator As Object = condition.Operator

                If TypeOf (pendingOperator) Is FilterComparisionOperator AndAlso [Enum].IsDefined(GetType(FilterComparisionOperator), pendingOperator) Then
                    Dim filterCompOp As FilterComparisionOperator = CType(pendingOperator, FilterComparisionOperator)
                    Dim pendingOperand As Object = condition.Operand

                    ' One Blanks row expands into three conditions with the row's operator,
                    ' comparing against DBNull, "" and Nothing. PopulateGrid collapses that triple
                    ' back into a single Blanks row.
                    If TypeOf pendingOperand Is BlanksClass Then
                        columnFilter.FilterConditions.Add(filterCompOp, DBNull.Value)
                        columnFilter.FilterConditions.Add(filterCompOp, "")
                        columnFilter.FilterConditions.Add(filterCompOp, Nothing)
                    ElseIf TypeOf (pendingOperand) Is SpecialOperandClass Then
                        Dim specialOperand As SpecialOperandClass = DirectCast(pendingOperand, SpecialOperandClass)

                        ' Regex and wildcard operands are both stored as their pattern text.
                        If specialOperand.OperandType = SpecialOperandClass.SpecialOperandType.Regex Then
                            columnFilter.FilterConditions.Add(filterCompOp, specialOperand.ToString())
                        ElseIf SpecialOperandClass.SpecialOperandType.Wildcard = specialOperand.OperandType Then
                            columnFilter.FilterConditions.Add(filterCompOp, specialOperand.ToString())
                        End If
                    Else
                        ' Other operands go in as they are, after the two markers are unwrapped; a
                        ' column picked from the value list is passed as the column object itself.
                        If TypeOf pendingOperand Is EmptyStringClass Then
                            pendingOperand = ""
                        ElseIf TypeOf (pendingOperand) Is DBNullClass Then
                            pendingOperand = DBNull.Value
                        End If

                        columnFilter.FilterConditions.Add(filterCompOp, pendingOperand)
                    End If
                End If
            Next
        End If

        ' The logical operator is saved even when the grid has no rows.
        columnFilter.LogicalOperator = CType(If(andRadioButton.Checked, FilterLogicalOperator.And, FilterLogicalOperator.Or), FilterLogicalOperator)
    End Sub

    ' Creates, caches and returns a new image used as the row selector
    ' for the rows in the grid.
    '
    Private Function GetRowSelectorImage(ByVal width As Integer, ByVal height As Integer) As Image
        ' The first size requested is cached and reused; sizes passed on later calls are ignored.
        If (Not Me.rowSelectorImage Is Nothing) Then
            Return Me.rowSelectorImage
        End If

        ' The reference graphics only supplies the resolution for the new bitmap, so it is
        ' disposed before a second Graphics draws a normal button face over the whole image.
        Dim g As Graphics = DrawUtility.CreateReferenceGraphics(Me.Grid)
        Dim selectorBitmap As Bitmap = New Bitmap(width, height, g)

        g.Dispose()
        g = Graphics.FromImage(selectorBitmap)

        ControlPaint.DrawButton(g, 0, 0, selectorBitmap.Size.Width, _
            selectorBitmap.Size.Height, ButtonState.Normal)

        g.Dispose()

        Me.rowSelectorImage = selectorBitmap

        Return Me.rowSelectorImage
    End Function

    Friend Function InitializeDialog(ByVal column As UltraGridColumn, _
                                     ByVal columnFilter As ColumnFilter) As Boolean
        ' A second initialization before the previous show has cleared the column trips this
        ' assertion.
        Debug.Assert(Nothing Is Me.internalColumn)

        If column Is Nothing Then
            Debug.Assert(False)
            Return False
        End If

        ' The column must belong to its band's Columns, because its sibling columns are later
        ' offered as operands.
        If Nothing Is column.Band OrElse Not column.Band.Columns.Contains(column) Then
            Debug.Assert(False)
            Return False
        End If

        ' set our internal column to the clicked column
        '
        Me.internalColumn = column

        ' set the dialog's caption
        '
        Me.Text = SR.GetString("RowFilterDialogTitlePrefix") + " " + column.Header.Caption

        ' Start with a single empty row in the grid
        '
        Dim itemList As ArrayList = New ArrayList()
        ' The grid is bound first with one placeholder row, so its Operator and Operand columns
        ' exist before PopulateGrid refills the list and the columns are configured by key below.
        itemList.Add(New FilterConditionRow())

        ' Set the grid's data source
        '
        Me.Grid.DataSource = itemList
        Me.PopulateGrid(columnFilter)
        ' OK starts disabled; InternalShowDialog recomputes its state through
        ' UpdateConditionLabelText before the form appears.
        Me.okButton.Enabled = False

        ' Clears the text of the grid so only the cellarea will display
        '
        Me.Grid.Text = ""

        ' Edits are committed on each cell change or focus loss, so AfterRowUpdate keeps the label
        ' in step with the row objects.
        Me.Grid.UpdateMode = UpdateMode.OnCellChangeOrLostFocus
        Me.Grid.DisplayLayout.Override.AllowColSizing = AllowColSizing.None
        Me.Grid.DisplayLayout.Override.HeaderClickAction = HeaderClickAction.Select
        Me.Grid.DisplayLayout.CaptionAppearance.TextHAlign = HAlign.Left
        Me.Grid.DisplayLayout.Override.BorderStyleCell = UIElementBorderStyle.InsetSoft
        Me.Grid.DisplayLayout.Override.RowSpacingAfter = 2

        ' prevent column scroll regions so the horizontal scroll bar
        ' doesn't show
        '
        Me.Grid.DisplayLayout.MaxColScrollRegions = 1
        Me.Grid.DisplayLayout.MaxRowScrollRegions = 1

        ' Set up the captions
        '
        Me.Grid.DisplayLayout.Bands(0).Columns("Operator").Header.Caption = SR.GetString("RowFilterDialogOperatorHeaderCaption")
        Me.Grid.DisplayLayout.Bands(0).Columns("Operand").Header.Caption = SR.GetString("RowFilterDialogOperandHeaderCaption")

        ' Set up the value lists
        '
        Me.Grid.DisplayLayout.Bands(0).Columns("Operator").ValueList = Me.GetOperatorsValueList()
        Me.Grid.DisplayLayout.Bands(0).Columns("Operator").Style = ColumnStyle.DropDownList
        Me.Grid.DisplayLayout.Bands(0).Columns("Operator").ButtonDisplayStyle = ButtonDisplayStyle.Always
        ' The operand list starts with the three blank markers; OnGrid_BeforeCellDropDownList
        ' adjusts it for each operator.
        Me.Grid.DisplayLayout.Bands(0).Columns("Operand").ValueList = Me.GetOperandsValueLists(column.Band.Columns, column)
        Me.Grid.DisplayLayout.Bands(0).Columns("Operand").ButtonDisplayStyle = ButtonDisplayStyle.Always
        ' Because an unset FilterConditionRow operand reads as DBNull.Value, such cells display
        ' this text.
        Me.Grid.DisplayLayout.Bands(0).Columns("Operand").NullText = "(DBNull)"

        Me.Grid.DisplayLayout.AutoFitColumns = True

        ' set the border styles for the grid
        '
        Me.Grid.DisplayLayout.BorderStyle = UIElementBorderStyle.None
        Me.Grid.DisplayLayout.BorderStyleCaption = UIElementBorderStyle.None

        Me.Grid.DisplayLayout.Override.BorderStyleRow = UIElementBorderStyle.None
        Me.Grid.DisplayLayout.Override.BorderStyleCell = UIElementBorderStyle.Dotted
        Me.Grid.DisplayLayout.Override.BorderStyleHeader = UIElementBorderStyle.None

        ' prevent row sizing
        '
        Me.Grid.DisplayLayout.Override.RowSizing = RowSizing.Fixed

        ' Get the image used as the row selector
        '
        Me.Grid.DisplayLayout.Override.RowSelectorAppearance.Image = Me.GetRowSelectorImage( _
            UltraGridBand.PRE_ROW_SELECTOR_WIDTH - 1, Me.Grid.DisplayLayout.Bands(0).RowHeightResolved - 1)

        ' Allow tabbing and arrowkeying into the list, but don't allow tabbing outside
        '
        Me.Grid.DisplayLayout.TabNavigation = TabNavigation.NextControlOnLastCell

        ' store a reference to the column filter object
        '
        Me.targetColumnFilter = columnFilter

        Return True

    End Function

    Friend Function InternalShowDialog() As System.Windows.Forms.DialogResult
        Try
            Dim owner As System.Windows.Forms.IWin32Window = Nothing

            Try
                ' The owner grid's form becomes the dialog owner when it can be found; a failure
                ' here falls back to an unowned dialog.
                If Not Me.ownerGrid Is Nothing Then
                    owner = Me.ownerGrid.FindForm()
                End If
            Catch
                Debug.Assert(False, "Unexpected error.")
            End Try

            ' always update the condition label text
            '
            Me.UpdateConditionLabelText()

            Dim dr As System.Windows.Forms.DialogResult

            If Not owner Is Nothing Then
                dr = MyBase.ShowDialog(owner)
            Else
                dr = MyBase.ShowDialog()
            End If

            ' Clearing the column lets the next InitializeDialog call pass its assertion.
            Me.internalColumn = Nothing

            If dr = System.Windows.Forms.DialogResult.OK Then

                ' if user pressed OK make sure that any open cell is 
                ' closed (gracefully)
                '
                Try

                    If Not Me.Grid Is Nothing Then
                        Dim cell As UltraGridCell = Me.Grid.ActiveCell

                        ' A cell still being edited is closed without cancelling, so its typed
                        ' value reaches the bound row before the rows are read.
                        If (Not cell Is Nothing AndAlso cell.IsInEditMode) Then
                            cell.ExitEditMode(False, False)
                        End If
                    End If
                Catch
                    Debug.Assert(False, "Unexpected error.")
                End Try

                ' Get the column filters
                '
                Me.GetColumnFilters(Me.targetColumnFilter)
            End If

            Return dr

        Catch
            Debug.Assert(False, "Unexpected error.")
        End Try

        Return System.Windows.Forms.DialogResult.None
    End Function

    Private Sub addConditionButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

        ' Add the condition
        '
        Dim list As ArrayList = TryCast(Me.Grid.DataSource, ArrayList)

        ' First add a new row
        '
        If (Not list Is Nothing) Then
            ' An ArrayList sends the grid no change notice, so the rows are refreshed explicitly
            ' to show the new entry.
            list.Add(New FilterConditionRow())
            ' Then do the equivalent of calling refresh
            '
            Me.Grid.Rows.Refresh(RefreshRow.RefreshDisplay, False)
        Else
            ' With no list bound, a new one-row list is created and bound.
            list = New ArrayList()
            list.Add(New FilterConditionRow())
            Me.Grid.DataSource = list
        End If
    End Sub

    Private Sub andRadioButton_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' Switching between And and Or changes only the joiner in the label.
        Me.UpdateConditionLabelText()
    End Sub

    Private Function ValidateInput() As Boolean
        Dim list As ArrayList = TryCast(Me.Grid.DataSource, ArrayList)

        If Not list Is Nothing Then
            Dim index As Integer
            ' Only Match rows are checked, by compiling the operand as a .NET regular expression.
            ' The first invalid pattern selects its operand cell, shows the pattern and the
            ' exception message, and stops validation.
            For index = 0 To list.Count - 1
                Dim condition As FilterConditionRow = TryCast(list(index), FilterConditionRow)
                If (Not condition Is Nothing AndAlso TypeOf (condition.Operator) Is FilterComparisionOperator) Then
                    Dim filterCompOp As FilterComparisionOperator = CType(condition.Operator, FilterComparisionOperator)
                    If FilterComparisionOperator.Match = filterCompOp Then
                        Dim operatorStr As String = If(Not condition.Operand Is Nothing, condition.Operand.ToString(), "")

                        ' try to create a regex filter, and catch the exception if any occurs
                        '
                        Try
                            Dim r As New System.Text.RegularExpressions.Regex(condition.Operand.ToString())
                        Catch e As Exception
                            ' select the faulty cell
                            '
                            Me.Grid.ClearSelectedCells()
                            Me.Grid.Rows(index).Cells("Operand").Selected = True

                            ' show an error message
                            '
                            MessageBox.Show(Me, SR.GetString("RowFilterRegexError", operatorStr) + vbLf + e.Message, SR.GetString("RowFilterRegexErrorCaption"), MessageBoxButtons.OK, MessageBoxIcon.Error)

                            Return False
                        End Try
                    End If
                End If
            Next index
        End If

        Return True
    End Function

    Private Sub CustomRowFiltersDialog_Closing(ByVal sender As System.Object, ByVal e As System.ComponentModel.CancelEventArgs)
        ' Validation runs only after OK was pressed. On failure the close is cancelled and the
        ' flag set back to True, so OK must be pressed again to retry.
        If (Not Me.cancellingDialog) Then
            If (Not Me.ValidateInput()) Then
                Me.cancellingDialog = True
                e.Cancel = True
            End If
        End If
    End Sub

    Private Sub okButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Me.cancellingDialog = False
    End Sub

    Private Sub cancelButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Me.cancellingDialog = True
    End Sub


    ''' <summary>
    ''' These localized texts are shared with the marker classes' ToString and the label builder;
    ''' editing compares typed text against the blanks text.
    ''' </summary>
    Friend Shared BLANKS_STRING As String = SR.GetString("RowFilterDialogBlanksItem")
    Friend Shared DBNULL_STRING As String = SR.GetString("RowFilterDialogDBNullItem")
    Friend Shared EMPTY_STRING As String = SR.GetString("RowFilterDialogEmptyTextItem")

End Class
