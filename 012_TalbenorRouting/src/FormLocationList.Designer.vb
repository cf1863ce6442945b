<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FormLocationList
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FormLocationList))
        Me.m_listBoxLoc = New System.Windows.Forms.CheckedListBox()
        Me.m_label1 = New System.Windows.Forms.Label()
        Me.m_cancelButton = New System.Windows.Forms.Button()
        Me.m_okButton = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'm_listBoxLoc
        '
        Me.m_listBoxLoc.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.m_listBoxLoc.CheckOnClick = True
        Me.m_listBoxLoc.FormattingEnabled = True
        Me.m_listBoxLoc.Location = New System.Drawing.Point(12, 29)
        Me.m_listBoxLoc.Name = "m_listBoxLoc"
        Me.m_listBoxLoc.Size = New System.Drawing.Size(260, 169)
        Me.m_listBoxLoc.Sorted = True
        Me.m_listBoxLoc.TabIndex = 0
        '
        'm_label1
        '
        Me.m_label1.AutoSize = True
        Me.m_label1.Location = New System.Drawing.Point(12, 9)
        Me.m_label1.Name = "m_label1"
        Me.m_label1.Size = New System.Drawing.Size(27, 13)
        Me.m_label1.TabIndex = 1
        Me.m_label1.Text = "List:"
        '
        'm_cancelButton
        '
        Me.m_cancelButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.m_cancelButton.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.m_cancelButton.Location = New System.Drawing.Point(197, 206)
        Me.m_cancelButton.Name = "m_cancelButton"
        Me.m_cancelButton.Size = New System.Drawing.Size(75, 23)
        Me.m_cancelButton.TabIndex = 2
        Me.m_cancelButton.Text = "Cancel"
        Me.m_cancelButton.UseVisualStyleBackColor = True
        '
        'm_okButton
        '
        Me.m_okButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.m_okButton.Location = New System.Drawing.Point(116, 206)
        Me.m_okButton.Name = "m_okButton"
        Me.m_okButton.Size = New System.Drawing.Size(75, 23)
        Me.m_okButton.TabIndex = 3
        Me.m_okButton.Text = "OK"
        Me.m_okButton.UseVisualStyleBackColor = True
        '
        'FormLocationList
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.m_cancelButton
        Me.ClientSize = New System.Drawing.Size(284, 241)
        Me.ControlBox = False
        Me.Controls.Add(Me.m_okButton)
        Me.Controls.Add(Me.m_cancelButton)
        Me.Controls.Add(Me.m_label1)
        Me.Controls.Add(Me.m_listBoxLoc)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "FormLocationList"
        Me.Text = "Location List"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents m_listBoxLoc As System.Windows.Forms.CheckedListBox
    Friend WithEvents m_label1 As System.Windows.Forms.Label
    Friend WithEvents m_cancelButton As System.Windows.Forms.Button
    Friend WithEvents m_okButton As System.Windows.Forms.Button
End Class
