''' <summary>
''' Options: the units every weight is shown in. Form1 reads cbUnits when OK is pressed.
''' </summary>
Public Class dlgOptions
    Inherits System.Windows.Forms.Form

    Public Sub New()
        InitializeComponent()
    End Sub

    Private Sub InitializeComponent()
        Me.lblUnits = New System.Windows.Forms.Label()
        Me.cbUnits = New System.Windows.Forms.ComboBox()
        Me.OK_Button = New System.Windows.Forms.Button()
        Me.Cancel_Button = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'lblUnits
        '
        Me.lblUnits.AutoSize = True
        Me.lblUnits.Location = New System.Drawing.Point(12, 15)
        Me.lblUnits.Name = "lblUnits"
        Me.lblUnits.Text = "Units"
        '
        'cbUnits
        '
        Me.cbUnits.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbUnits.Items.AddRange(New Object() {"kg", "lb"})
        Me.cbUnits.Location = New System.Drawing.Point(60, 12)
        Me.cbUnits.Name = "cbUnits"
        Me.cbUnits.Size = New System.Drawing.Size(80, 21)
        Me.cbUnits.TabIndex = 0
        '
        'OK_Button
        '
        Me.OK_Button.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.OK_Button.Location = New System.Drawing.Point(12, 50)
        Me.OK_Button.Name = "OK_Button"
        Me.OK_Button.Size = New System.Drawing.Size(67, 23)
        Me.OK_Button.TabIndex = 1
        Me.OK_Button.Text = "OK"
        '
        'Cancel_Button
        '
        Me.Cancel_Button.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Cancel_Button.Location = New System.Drawing.Point(85, 50)
        Me.Cancel_Button.Name = "Cancel_Button"
        Me.Cancel_Button.Size = New System.Drawing.Size(67, 23)
        Me.Cancel_Button.TabIndex = 2
        Me.Cancel_Button.Text = "Cancel"
        '
        'dlgOptions
        '
        Me.AcceptButton = Me.OK_Button
        Me.CancelButton = Me.Cancel_Button
        Me.ClientSize = New System.Drawing.Size(164, 85)
        Me.Controls.Add(Me.lblUnits)
        Me.Controls.Add(Me.cbUnits)
        Me.Controls.Add(Me.OK_Button)
        Me.Controls.Add(Me.Cancel_Button)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "dlgOptions"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Options"
        Me.ResumeLayout(False)
        Me.PerformLayout()
    End Sub

    Friend WithEvents lblUnits As System.Windows.Forms.Label
    ''' <summary>
    ''' A drop-down list of only "kg" and "lb"; this form selects neither, so SelectedItem stays
    ''' Nothing until set.
    ''' </summary>
    Friend WithEvents cbUnits As System.Windows.Forms.ComboBox
    Friend WithEvents OK_Button As System.Windows.Forms.Button
    Friend WithEvents Cancel_Button As System.Windows.Forms.Button

End Class
