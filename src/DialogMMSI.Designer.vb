<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class DialogMMSI
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.LabelMMSIWarn = New System.Windows.Forms.Label
        Me.LabelOnce = New System.Windows.Forms.Label
        Me.OK_Button = New System.Windows.Forms.Button
        Me.Cancel_Button = New System.Windows.Forms.Button
        Me.SuspendLayout()
        '
        'LabelMMSIWarn
        '
        Me.LabelMMSIWarn.Location = New System.Drawing.Point(12, 12)
        Me.LabelMMSIWarn.Name = "LabelMMSIWarn"
        Me.LabelMMSIWarn.Size = New System.Drawing.Size(300, 20)
        Me.LabelMMSIWarn.TabIndex = 0
        '
        'LabelOnce
        '
        Me.LabelOnce.Location = New System.Drawing.Point(12, 36)
        Me.LabelOnce.Name = "LabelOnce"
        Me.LabelOnce.Size = New System.Drawing.Size(300, 32)
        Me.LabelOnce.TabIndex = 1
        Me.LabelOnce.Text = "The MMSI can be programmed only once. Press OK to program it."
        '
        'OK_Button
        '
        Me.OK_Button.Location = New System.Drawing.Point(156, 76)
        Me.OK_Button.Name = "OK_Button"
        Me.OK_Button.Size = New System.Drawing.Size(75, 23)
        Me.OK_Button.TabIndex = 2
        Me.OK_Button.Text = "OK"
        '
        'Cancel_Button
        '
        Me.Cancel_Button.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Cancel_Button.Location = New System.Drawing.Point(237, 76)
        Me.Cancel_Button.Name = "Cancel_Button"
        Me.Cancel_Button.Size = New System.Drawing.Size(75, 23)
        Me.Cancel_Button.TabIndex = 3
        Me.Cancel_Button.Text = "Cancel"
        '
        'DialogMMSI
        '
        Me.AcceptButton = Me.OK_Button
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.Cancel_Button
        Me.ClientSize = New System.Drawing.Size(324, 111)
        Me.Controls.Add(Me.LabelMMSIWarn)
        Me.Controls.Add(Me.LabelOnce)
        Me.Controls.Add(Me.OK_Button)
        Me.Controls.Add(Me.Cancel_Button)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "DialogMMSI"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Program MMSI"
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents LabelMMSIWarn As System.Windows.Forms.Label
    Friend WithEvents LabelOnce As System.Windows.Forms.Label
    Friend WithEvents OK_Button As System.Windows.Forms.Button
    Friend WithEvents Cancel_Button As System.Windows.Forms.Button

End Class
