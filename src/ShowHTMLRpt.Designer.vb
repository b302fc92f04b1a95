<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ShowHTMLRpt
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
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.brancode = New System.Windows.Forms.TextBox()
        Me.doctype = New System.Windows.Forms.TextBox()
        Me.docno = New System.Windows.Forms.TextBox()
        Me.WebBrowser1 = New System.Windows.Forms.WebBrowser()
        Me.Panel1.SuspendLayout()
        Me.SuspendLayout()
        '
        'Panel1
        '
        Me.Panel1.BackColor = System.Drawing.Color.Lavender
        Me.Panel1.Controls.Add(Me.brancode)
        Me.Panel1.Controls.Add(Me.doctype)
        Me.Panel1.Controls.Add(Me.docno)
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Top
        Me.Panel1.Location = New System.Drawing.Point(0, 0)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(900, 36)
        Me.Panel1.TabIndex = 0
        '
        'brancode
        '
        Me.brancode.Location = New System.Drawing.Point(8, 8)
        Me.brancode.Name = "brancode"
        Me.brancode.ReadOnly = True
        Me.brancode.Size = New System.Drawing.Size(60, 20)
        Me.brancode.TabIndex = 1
        '
        'doctype
        '
        Me.doctype.Location = New System.Drawing.Point(74, 8)
        Me.doctype.Name = "doctype"
        Me.doctype.ReadOnly = True
        Me.doctype.Size = New System.Drawing.Size(60, 20)
        Me.doctype.TabIndex = 2
        '
        'docno
        '
        Me.docno.Location = New System.Drawing.Point(140, 8)
        Me.docno.Name = "docno"
        Me.docno.ReadOnly = True
        Me.docno.Size = New System.Drawing.Size(120, 20)
        Me.docno.TabIndex = 3
        '
        'WebBrowser1
        '
        Me.WebBrowser1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.WebBrowser1.Location = New System.Drawing.Point(0, 36)
        Me.WebBrowser1.Name = "WebBrowser1"
        Me.WebBrowser1.Size = New System.Drawing.Size(900, 614)
        Me.WebBrowser1.TabIndex = 4
        '
        'ShowHTMLRpt
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(900, 650)
        Me.Controls.Add(Me.WebBrowser1)
        Me.Controls.Add(Me.Panel1)
        Me.Name = "ShowHTMLRpt"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Print Preview"
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents brancode As System.Windows.Forms.TextBox
    Friend WithEvents doctype As System.Windows.Forms.TextBox
    Friend WithEvents docno As System.Windows.Forms.TextBox
    Friend WithEvents WebBrowser1 As System.Windows.Forms.WebBrowser
End Class
