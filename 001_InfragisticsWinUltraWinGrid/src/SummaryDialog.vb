' Modal dialog that lets the user switch the Average, Sum, Minimum, Maximum and Count summaries of
' one grid column on or off. Show stores the column and opens the dialog over the grid's form.
' Only when the user confirms with OK does it bring the band's summaries in line with each
' checkbox. SummaryDialog_VisibleChanged, when run as the form becomes visible, seeds each
' checkbox from the existing summaries and enables only the types the column's data type supports.
' The column field set by Show is the state both sides rely on.
#Region "Imports"

Imports System.Windows.Forms
Imports Infragistics.[Shared]

#End Region ' Imports

Friend Class SummaryDialog

    ' This is the column that the summary dialog is bound to.
    Private columnValue As UltraGridColumn = Nothing


#Region "Constructor"

    Friend Sub New()
        ' The controls must exist before InitializeDialogStrings sets their text.
        Me.InitializeComponent()
        Me.InitializeDialogStrings()
    End Sub

#End Region ' Constructor

#Region "Dialog strings"

    Private Sub InitializeDialogStrings()
        ' SR.GetString goes through the customizer, so customized captions apply here.
        Me.averageCheckBox.Text = SR.GetString("SummaryDialogAverage")
        Me.countCheckBox.Text = SR.GetString("SummaryDialogCount")
        Me.maximumCheckBox.Text = SR.GetString("SummaryDialogMaximum")
        Me.minimumCheckBox.Text = SR.GetString("SummaryDialogMinimum")
        Me.okButton.Text = SR.GetString("SummaryDialog_Button_OK")
        Me.sumCheckBox.Text = SR.GetString("SummaryDialogSum")
        Me.cancelDialogButton.Text = SR.GetString("SummaryDialog_Button_Cancel")
        Me.Text = SR.GetString("LDR_SelectSummaries")
    End Sub

#End Region ' Dialog strings

#Region "Events"

    ' --------------------------------------------------------------------------------------
    Private Sub checkBoxCheckStateChanged(ByVal sender As Object, ByVal e As EventArgs)
    End Sub


#End Region ' Events

#Region "Column"

    Private ReadOnly Property Column() As UltraGridColumn
        Get
            Return Me.columnValue
        End Get
    End Property

#End Region ' Column

#Region "SyncSummaryWithCheckBox"

    ' ------------------------------------------------------------------------------------------
    Private Sub SyncSummaryWithCheckBox(ByVal checkBoxChecked As Boolean, ByVal summaryType As SummaryType)
        ' Looks up whether the column's band already has a summary of this type for this column.
        Dim summaries As SummarySettingsCollection = Me.Column.Band.Summaries
        Dim summary As SummarySettings = summaries.FindSummary(Me.Column, summaryType, True)

        ' A summary is added only when its box is checked and it is absent, and removed only when
        ' unchecked and present, so repeating the call changes nothing more. A new summary uses
        ' the column as both its source and its position column.
        If (checkBoxChecked) Then
            If (summary Is Nothing) Then
                summaries.Add(summaryType, CType(Nothing, ICustomSummaryCalculator), Me.Column, SummaryPosition.UseSummaryPositionColumn, Me.Column)
            End If
        Else
            If Not (summary Is Nothing) Then
                summaries.Remove(summary)
            End If
        End If
    End Sub

#End Region ' SyncSummaryWithCheckBox

#Region "Show"

    Friend Overloads Sub Show(ByVal column As UltraGridColumn)

        ' Band and DataType are needed later by the checkbox seeding and the summary changes.
        If column Is Nothing OrElse _
            column.Band Is Nothing OrElse _
            column.DataType Is Nothing Then
            Throw New ArgumentNullException(SR.GetString("LE_ArgumentNullException_149"), SR.GetString("LE_ArgumentNullException_103"))
        End If

        ' Stored before ShowDialog so the visibility handler can read it.
        Me.columnValue = column

        Dim ownerForm As IWin32Window = Nothing

        ' A failure to find the grid's form is ignored, and the dialog is then shown with no
        ' explicit owner.
        Try
            ownerForm = Me.Column.Layout.Grid.FindForm()
        Catch
        End Try

        Dim returnValue As DialogResult = Me.ShowDialog(ownerForm)
        Const OK As DialogResult = DialogResult.OK

        ' Any result other than OK leaves the summaries untouched. Disabled checkboxes keep the
        ' state seeded from existing summaries, so syncing them leaves their summaries as they
        ' were.
        If OK = returnValue Then
            Me.SyncSummaryWithCheckBox(Me.averageCheckBox.Checked, SummaryType.Average)
            Me.SyncSummaryWithCheckBox(Me.sumCheckBox.Checked, SummaryType.Sum)
            Me.SyncSummaryWithCheckBox(Me.minimumCheckBox.Checked, SummaryType.Minimum)
            Me.SyncSummaryWithCheckBox(Me.maximumCheckBox.Checked, SummaryType.Maximum)
            Me.SyncSummaryWithCheckBox(Me.countCheckBox.Checked, SummaryType.Count)
        End If
    End Sub

#End Region ' Show

#Region "SummaryDialog_VisibleChanged"

    ' --------------------------------------------------------------------------------------
    '
    Private Sub SummaryDialog_VisibleChanged(ByVal sender As Object, ByVal e As System.EventArgs)

        ' Handle the VisibleChanged event of the form here.
        '
        ' When the form is visible then make sure the corresponding checkboxes are set
        ' for the appropriate summaries
        '
        If (True = Me.Visible) Then

            Dim gridColumn As UltraGridColumn = Me.Column
            Dim dataType As Type = If(Not gridColumn Is Nothing, gridColumn.DataType, Nothing)

            If Not gridColumn Is Nothing AndAlso Not dataType Is Nothing Then

                ' Every box starts disabled, and then the data type decides which ones come back
                ' on.
                Me.averageCheckBox.Enabled = False
                Me.countCheckBox.Enabled = False
                Me.minimumCheckBox.Enabled = False
                Me.maximumCheckBox.Enabled = False
                Me.sumCheckBox.Enabled = False

                Dim summaries As SummarySettingsCollection = Me.Column.Band.Summaries

                If Not summaries Is Nothing Then
                    ' A box is checked when its summary type already exists for this column.
                    Me.averageCheckBox.Checked = Not (Nothing Is summaries.FindSummary(Me.Column, SummaryType.Average, True))
                    Me.countCheckBox.Checked = Not (Nothing Is summaries.FindSummary(Me.Column, SummaryType.Count, True))
                    Me.minimumCheckBox.Checked = Not (Nothing Is summaries.FindSummary(Me.Column, SummaryType.Minimum, True))
                    Me.maximumCheckBox.Checked = Not (Nothing Is summaries.FindSummary(Me.Column, SummaryType.Maximum, True))
                    Me.sumCheckBox.Checked = Not (Nothing Is summaries.FindSummary(Me.Column, SummaryType.Sum, True))
                End If

                ' Numeric columns support all five summaries.
                If gridColumn.IsColumnNumeric Then
                    Me.averageCheckBox.Enabled = True
                    Me.countCheckBox.Enabled = True
                    Me.minimumCheckBox.Enabled = True
                    Me.maximumCheckBox.Enabled = True
                    Me.sumCheckBox.Enabled = True
                Else
                    ' DateTime and other IComparable types allow count, minimum and maximum but
                    ' not sum or average. Example: a String column enables three boxes.
                    If GetType(DateTime) Is dataType Then
                        Me.countCheckBox.Enabled = True
                        Me.minimumCheckBox.Enabled = True
                        Me.maximumCheckBox.Enabled = True

                    ElseIf GetType(System.IComparable).IsAssignableFrom(dataType) Then
                        Me.countCheckBox.Enabled = True
                        Me.minimumCheckBox.Enabled = True
                        Me.maximumCheckBox.Enabled = True

                    Else
                        ' Types that are neither numeric nor IComparable allow only Count.
                        Me.countCheckBox.Enabled = True
                    End If
                End If
            End If
        End If
    End Sub

#End Region ' SummaryDialog_VisibleChanged
End Class
