<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ADPickDate
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.PickDate = New System.Windows.Forms.DateTimePicker()
        Me.cmdOK = New System.Windows.Forms.Button()
        Me.cmdCan = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'PickDate
        '
        Me.PickDate.CustomFormat = "dd/MMM/yyyy"
        Me.PickDate.Format = System.Windows.Forms.DateTimePickerFormat.Custom
        Me.PickDate.Location = New System.Drawing.Point(12, 12)
        Me.PickDate.Name = "PickDate"
        Me.PickDate.Size = New System.Drawing.Size(150, 20)
        Me.PickDate.TabIndex = 0
        '
        'cmdOK
        '
        Me.cmdOK.Location = New System.Drawing.Point(12, 45)
        Me.cmdOK.Name = "cmdOK"
        Me.cmdOK.Size = New System.Drawing.Size(70, 25)
        Me.cmdOK.TabIndex = 1
        Me.cmdOK.Text = "&Ok"
        Me.cmdOK.UseVisualStyleBackColor = True
        '
        'cmdCan
        '
        Me.cmdCan.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdCan.Location = New System.Drawing.Point(92, 45)
        Me.cmdCan.Name = "cmdCan"
        Me.cmdCan.Size = New System.Drawing.Size(70, 25)
        Me.cmdCan.TabIndex = 2
        Me.cmdCan.Text = "&Cancel"
        Me.cmdCan.UseVisualStyleBackColor = True
        '
        'ADPickDate
        '
        Me.AcceptButton = Me.cmdOK
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.cmdCan
        Me.ClientSize = New System.Drawing.Size(176, 82)
        Me.Controls.Add(Me.PickDate)
        Me.Controls.Add(Me.cmdOK)
        Me.Controls.Add(Me.cmdCan)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "ADPickDate"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Pick Date"
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents PickDate As System.Windows.Forms.DateTimePicker
    Friend WithEvents cmdOK As System.Windows.Forms.Button
    Friend WithEvents cmdCan As System.Windows.Forms.Button
End Class
