<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FormLineAttributes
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FormLineAttributes))
        Me.gbFromAttributes = New System.Windows.Forms.GroupBox()
        Me.lbFromNodeAttributes = New System.Windows.Forms.CheckedListBox()
        Me.gbToAttributes = New System.Windows.Forms.GroupBox()
        Me.lbToNodeAttributes = New System.Windows.Forms.CheckedListBox()
        Me.btnOk = New System.Windows.Forms.Button()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.gbFromAttributes.SuspendLayout()
        Me.gbToAttributes.SuspendLayout()
        Me.SuspendLayout()
        '
        'gbFromAttributes
        '
        Me.gbFromAttributes.Controls.Add(Me.lbFromNodeAttributes)
        Me.gbFromAttributes.Location = New System.Drawing.Point(12, 10)
        Me.gbFromAttributes.Name = "gbFromAttributes"
        Me.gbFromAttributes.Size = New System.Drawing.Size(245, 148)
        Me.gbFromAttributes.TabIndex = 16
        Me.gbFromAttributes.TabStop = False
        Me.gbFromAttributes.Text = "From Attributes"
        '
        'lbFromNodeAttributes
        '
        Me.lbFromNodeAttributes.CheckOnClick = True
        Me.lbFromNodeAttributes.FormattingEnabled = True
        Me.lbFromNodeAttributes.Location = New System.Drawing.Point(6, 20)
        Me.lbFromNodeAttributes.Name = "lbFromNodeAttributes"
        Me.lbFromNodeAttributes.Size = New System.Drawing.Size(229, 124)
        Me.lbFromNodeAttributes.TabIndex = 0
        '
        'gbToAttributes
        '
        Me.gbToAttributes.Controls.Add(Me.lbToNodeAttributes)
        Me.gbToAttributes.Location = New System.Drawing.Point(12, 164)
        Me.gbToAttributes.Name = "gbToAttributes"
        Me.gbToAttributes.Size = New System.Drawing.Size(245, 148)
        Me.gbToAttributes.TabIndex = 17
        Me.gbToAttributes.TabStop = False
        Me.gbToAttributes.Text = "To Attributes"
        '
        'lbToNodeAttributes
        '
        Me.lbToNodeAttributes.CheckOnClick = True
        Me.lbToNodeAttributes.FormattingEnabled = True
        Me.lbToNodeAttributes.Location = New System.Drawing.Point(6, 20)
        Me.lbToNodeAttributes.Name = "lbToNodeAttributes"
        Me.lbToNodeAttributes.Size = New System.Drawing.Size(229, 124)
        Me.lbToNodeAttributes.TabIndex = 0
        '
        'btnOk
        '
        Me.btnOk.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnOk.Location = New System.Drawing.Point(164, 318)
        Me.btnOk.Name = "btnOk"
        Me.btnOk.Size = New System.Drawing.Size(83, 22)
        Me.btnOk.TabIndex = 19
        Me.btnOk.Text = "&Close"
        Me.btnOk.UseVisualStyleBackColor = True
        '
        'btnCancel
        '
        Me.btnCancel.Location = New System.Drawing.Point(75, 318)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(83, 22)
        Me.btnCancel.TabIndex = 18
        Me.btnCancel.Text = "&OK"
        Me.btnCancel.UseVisualStyleBackColor = True
        '
        'FormLineAttributes
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(268, 351)
        Me.Controls.Add(Me.gbFromAttributes)
        Me.Controls.Add(Me.gbToAttributes)
        Me.Controls.Add(Me.btnOk)
        Me.Controls.Add(Me.btnCancel)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "FormLineAttributes"
        Me.Text = "Line Attributes"
        Me.gbFromAttributes.ResumeLayout(False)
        Me.gbToAttributes.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents gbFromAttributes As GroupBox
    Friend WithEvents lbFromNodeAttributes As CheckedListBox
    Friend WithEvents gbToAttributes As GroupBox
    Friend WithEvents lbToNodeAttributes As CheckedListBox
    Friend WithEvents btnOk As Button
    Friend WithEvents btnCancel As Button
End Class
