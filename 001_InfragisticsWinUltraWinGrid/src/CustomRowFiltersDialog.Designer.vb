Partial Class CustomRowFiltersDialog
    Inherits System.Windows.Forms.Form

    Private addConditionButton As System.Windows.Forms.Button
    Private gridPanel As System.Windows.Forms.Panel
    Private cancelFormButton As System.Windows.Forms.Button
    Private okButton As System.Windows.Forms.Button
    Private andRadioButton As System.Windows.Forms.RadioButton
    Private orRadioButton As System.Windows.Forms.RadioButton
    Private conditionsLabel As System.Windows.Forms.Label

    Private components As System.ComponentModel.Container = Nothing

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then

            If Not Me.components Is Nothing Then
                Me.components.Dispose()
            End If

            If Not Me.gridControl Is Nothing Then

                ' Remove events
                '
                RemoveHandler Me.gridControl.AfterRowInsert, AddressOf OnGrid_AfterRowInsert
                RemoveHandler Me.gridControl.AfterRowsDeleted, AddressOf OnGrid_AfterRowsDeleted
                RemoveHandler Me.gridControl.BeforeSelectChange, AddressOf OnGrid_BeforeSelectChange
                RemoveHandler Me.gridControl.BeforeRowsDeleted, AddressOf OnGrid_BeforeRowsDeleted
                RemoveHandler Me.gridControl.CellListSelect, AddressOf OnGrid_CellListSelect
                RemoveHandler Me.gridControl.AfterRowUpdate, AddressOf OnGrid_AfterRowUpdate
                RemoveHandler Me.gridControl.BeforeCellListDropDown, AddressOf OnGrid_BeforeCellDropDownList
                RemoveHandler Me.gridControl.CellChange, AddressOf OnGrid_OnCellChange

                Me.gridControl.Dispose()
                Me.gridControl = Nothing

                Me.rowSelectorImage.Dispose()
                Me.rowSelectorImage = Nothing

            End If

        End If

        MyBase.Dispose(disposing)

    End Sub

    Private Sub InitializeComponent()
        Me.gridPanel = New System.Windows.Forms.Panel()
        Me.addConditionButton = New System.Windows.Forms.Button()
        Me.cancelFormButton = New System.Windows.Forms.Button()
        Me.okButton = New System.Windows.Forms.Button()
        Me.andRadioButton = New System.Windows.Forms.RadioButton()
        Me.orRadioButton = New System.Windows.Forms.RadioButton()
        Me.conditionsLabel = New System.Windows.Forms.Label()
        Me.SuspendLayout()
        '
        'gridPanel
        '
        Me.gridPanel.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.gridPanel.Location = New System.Drawing.Point(144, 8)
        Me.gridPanel.Name = "gridPanel"
        Me.gridPanel.Size = New System.Drawing.Size(400, 288)
        Me.gridPanel.TabIndex = 1
        Me.gridPanel.Tag = ""
        '
        'addConditionButton
        '
        Me.addConditionButton.Location = New System.Drawing.Point(8, 80)
        Me.addConditionButton.Name = "addConditionButton"
        Me.addConditionButton.Size = New System.Drawing.Size(128, 32)
        Me.addConditionButton.TabIndex = 2
        AddHandler Me.addConditionButton.Click, AddressOf Me.addConditionButton_Click
        '
        'cancelButton
        '
        Me.cancelFormButton.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cancelFormButton.Location = New System.Drawing.Point(8, 160)
        Me.cancelFormButton.Name = "cancelButton"
        Me.cancelFormButton.Size = New System.Drawing.Size(128, 32)
        Me.cancelFormButton.TabIndex = 4
        AddHandler Me.cancelFormButton.Click, AddressOf Me.cancelButton_Click
        '
        'okButton
        '
        Me.okButton.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.okButton.Enabled = False
        Me.okButton.Location = New System.Drawing.Point(8, 120)
        Me.okButton.Name = "okButton"
        Me.okButton.Size = New System.Drawing.Size(128, 32)
        Me.okButton.TabIndex = 3
        AddHandler Me.okButton.Click, AddressOf Me.okButton_Click
        '
        'andRadioButton
        '
        Me.andRadioButton.Checked = True
        Me.andRadioButton.Location = New System.Drawing.Point(8, 24)
        Me.andRadioButton.Name = "andRadioButton"
        Me.andRadioButton.Size = New System.Drawing.Size(128, 24)
        Me.andRadioButton.TabIndex = 5
        Me.andRadioButton.TabStop = True
        AddHandler Me.andRadioButton.CheckedChanged, AddressOf Me.andRadioButton_CheckedChanged
        '
        'orRadioButton
        '
        Me.orRadioButton.Location = New System.Drawing.Point(8, 48)
        Me.orRadioButton.Name = "orRadioButton"
        Me.orRadioButton.Size = New System.Drawing.Size(128, 24)
        Me.orRadioButton.TabIndex = 6
        AddHandler Me.orRadioButton.CheckedChanged, AddressOf Me.andRadioButton_CheckedChanged
        '
        'conditionsLabel
        '
        Me.conditionsLabel.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.conditionsLabel.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.conditionsLabel.Location = New System.Drawing.Point(8, 304)
        Me.conditionsLabel.Name = "conditionsLabel"
        Me.conditionsLabel.Size = New System.Drawing.Size(536, 24)
        Me.conditionsLabel.TabIndex = 9
        '
        'CustomRowFiltersDialog
        '
        Me.AcceptButton = Me.okButton
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.CancelButton = Me.cancelFormButton
        Me.ClientSize = New System.Drawing.Size(554, 334)
        Me.Controls.AddRange(New System.Windows.Forms.Control() {Me.conditionsLabel, Me.okButton, Me.cancelFormButton, Me.addConditionButton, Me.gridPanel, Me.andRadioButton, Me.orRadioButton})
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.MinimumSize = New System.Drawing.Size(360, 256)
        Me.Name = "CustomRowFiltersDialog"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        AddHandler Me.Closing, AddressOf Me.CustomRowFiltersDialog_Closing
        AddHandler Me.Load, AddressOf Me.RowFilterCustomDialog_Load
        Me.ResumeLayout(False)

    End Sub

End Class
