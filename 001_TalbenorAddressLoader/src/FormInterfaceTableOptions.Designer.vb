<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FormInterfaceTableOptions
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FormInterfaceTableOptions))
        Me.ButtonOK = New System.Windows.Forms.Button()
        Me.CheckBoxCreateConcatenatedAddresses = New System.Windows.Forms.CheckBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.ButtonCreateNow = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'ButtonOK
        '
        Me.ButtonOK.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButtonOK.Location = New System.Drawing.Point(167, 95)
        Me.ButtonOK.Name = "ButtonOK"
        Me.ButtonOK.Size = New System.Drawing.Size(54, 24)
        Me.ButtonOK.TabIndex = 0
        Me.ButtonOK.Text = "OK"
        Me.ButtonOK.UseVisualStyleBackColor = True
        '
        'CheckBoxCreateConcatenatedAddresses
        '
        Me.CheckBoxCreateConcatenatedAddresses.AutoSize = True
        Me.CheckBoxCreateConcatenatedAddresses.Location = New System.Drawing.Point(12, 12)
        Me.CheckBoxCreateConcatenatedAddresses.Name = "CheckBoxCreateConcatenatedAddresses"
        Me.CheckBoxCreateConcatenatedAddresses.Size = New System.Drawing.Size(215, 17)
        Me.CheckBoxCreateConcatenatedAddresses.TabIndex = 1
        Me.CheckBoxCreateConcatenatedAddresses.Text = "Create concatenated LPI address fields "
        Me.CheckBoxCreateConcatenatedAddresses.UseVisualStyleBackColor = True
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(12, 52)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(147, 13)
        Me.Label1.TabIndex = 2
        Me.Label1.Text = "Create an Interface table now"
        '
        'ButtonCreateNow
        '
        Me.ButtonCreateNow.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButtonCreateNow.Location = New System.Drawing.Point(167, 46)
        Me.ButtonCreateNow.Name = "ButtonCreateNow"
        Me.ButtonCreateNow.Size = New System.Drawing.Size(54, 24)
        Me.ButtonCreateNow.TabIndex = 3
        Me.ButtonCreateNow.Text = "Create"
        Me.ButtonCreateNow.UseVisualStyleBackColor = True
        '
        'FormInterfaceTableOptions
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(233, 131)
        Me.ControlBox = False
        Me.Controls.Add(Me.ButtonCreateNow)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.CheckBoxCreateConcatenatedAddresses)
        Me.Controls.Add(Me.ButtonOK)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "FormInterfaceTableOptions"
        Me.Text = "Interface Table options"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents ButtonOK As System.Windows.Forms.Button
    Friend WithEvents CheckBoxCreateConcatenatedAddresses As System.Windows.Forms.CheckBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents ButtonCreateNow As System.Windows.Forms.Button
End Class
