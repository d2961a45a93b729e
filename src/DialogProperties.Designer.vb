<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class DialogProperties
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

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.TextBoxProperties = New System.Windows.Forms.TextBox()
        Me.OK_Button = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'TextBoxProperties
        '
        Me.TextBoxProperties.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TextBoxProperties.BackColor = System.Drawing.SystemColors.Window
        Me.TextBoxProperties.Font = New System.Drawing.Font("Courier New", 8.25!)
        Me.TextBoxProperties.Location = New System.Drawing.Point(12, 12)
        Me.TextBoxProperties.MaxLength = 0
        Me.TextBoxProperties.Multiline = True
        Me.TextBoxProperties.Name = "TextBoxProperties"
        Me.TextBoxProperties.ReadOnly = True
        Me.TextBoxProperties.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.TextBoxProperties.Size = New System.Drawing.Size(600, 388)
        Me.TextBoxProperties.TabIndex = 0
        '
        'OK_Button
        '
        Me.OK_Button.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.OK_Button.Location = New System.Drawing.Point(537, 410)
        Me.OK_Button.Name = "OK_Button"
        Me.OK_Button.Size = New System.Drawing.Size(75, 23)
        Me.OK_Button.TabIndex = 1
        Me.OK_Button.Text = "OK"
        Me.OK_Button.UseVisualStyleBackColor = True
        '
        'DialogProperties
        '
        Me.AcceptButton = Me.OK_Button
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.OK_Button
        Me.ClientSize = New System.Drawing.Size(624, 445)
        Me.Controls.Add(Me.OK_Button)
        Me.Controls.Add(Me.TextBoxProperties)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        'The name is lower case: ModuleMain finds the dialog through OpenForms("dialogproperties"),
        'which Mono matches case-sensitively.
        Me.Name = "dialogproperties"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.Text = "Image Properties"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents TextBoxProperties As System.Windows.Forms.TextBox
    Friend WithEvents OK_Button As System.Windows.Forms.Button
End Class
