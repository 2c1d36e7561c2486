''' <summary>
''' Design-time dialog of a band's columns: a ticked column is shown, an unticked one hidden.
''' </summary>
Friend Class ColumnEditorDialog
    Inherits Form

    ''' <summary>
    ''' The collection whose columns the dialog lists; OK writes each tick back to the column at the
    ''' same index.
    ''' </summary>
    Private columns As ColumnsCollection
    Private columnList As New CheckedListBox()
    Private WithEvents okButton As New Button()
    Private cancelButtonValue As New Button()

    Friend Sub New(ByVal columns As ColumnsCollection)
        Me.columns = columns

        Me.Text = "Columns"
        Me.FormBorderStyle = FormBorderStyle.FixedDialog
        Me.MinimizeBox = False
        Me.MaximizeBox = False
        Me.StartPosition = FormStartPosition.CenterParent
        Me.ClientSize = New Size(260, 300)

        Me.columnList.SetBounds(8, 8, 244, 248)
        ' With CheckOnClick, one click toggles a tick instead of first selecting the item.
        Me.columnList.CheckOnClick = True
        ' Items are added in the collection's order, so list item i stands for columns(i);
        ' okButton_Click relies on that match and on the count staying the same while the dialog
        ' is open.
        For i As Integer = 0 To columns.Count - 1
            Me.columnList.Items.Add(columns(i).Key, Not columns(i).Hidden)
        Next

        Me.okButton.Text = "OK"
        Me.okButton.DialogResult = DialogResult.OK
        Me.okButton.SetBounds(96, 266, 75, 24)
        Me.cancelButtonValue.Text = "Cancel"
        Me.cancelButtonValue.DialogResult = DialogResult.Cancel
        Me.cancelButtonValue.SetBounds(177, 266, 75, 24)

        Me.Controls.AddRange(New Control() {Me.columnList, Me.okButton, Me.cancelButtonValue})
        Me.AcceptButton = Me.okButton
        Me.CancelButton = Me.cancelButtonValue
    End Sub

    Private Sub okButton_Click(ByVal sender As Object, ByVal e As EventArgs) Handles okButton.Click
        ' This runs only for OK. Every column's Hidden is set again from its tick, even when
        ' unchanged. Closing with Cancel leaves the columns untouched.
        For i As Integer = 0 To Me.columns.Count - 1
            Me.columns(i).Hidden = Not Me.columnList.GetItemChecked(i)
        Next
    End Sub

End Class
