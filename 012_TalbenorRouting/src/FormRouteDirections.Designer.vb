<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FormRouteDirections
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
    Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FormRouteDirections))
    Me.ExpressionTree = New System.Windows.Forms.TreeView()
    Me.MainTabs = New System.Windows.Forms.TabControl()
    Me.ExpressionTab = New System.Windows.Forms.TabPage()
    Me.OverlayNameBox = New System.Windows.Forms.TextBox()
    Me.PickButton = New System.Windows.Forms.Button()
    Me.OverlayLabel = New System.Windows.Forms.Label()
    Me.SpatialFilterLabel = New System.Windows.Forms.Label()
    Me.SpatialFilterCombo = New System.Windows.Forms.ComboBox()
    Me.OsrmTab = New System.Windows.Forms.TabPage()
    Me.OsrmList = New System.Windows.Forms.ListBox()
    Me.ValhallaTab = New System.Windows.Forms.TabPage()
    Me.ValhallaList = New System.Windows.Forms.ListBox()
    Me.CloseButton = New System.Windows.Forms.Button()
    Me.RouteButton = New System.Windows.Forms.Button()
    Me.MainTabs.SuspendLayout()
    Me.ExpressionTab.SuspendLayout()
    Me.OsrmTab.SuspendLayout()
    Me.ValhallaTab.SuspendLayout()
    Me.SuspendLayout()
    '
    'ExpressionTree
    '
    Me.ExpressionTree.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                Or System.Windows.Forms.AnchorStyles.Left) _
                Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
    Me.ExpressionTree.DrawMode = System.Windows.Forms.TreeViewDrawMode.OwnerDrawAll
    Me.ExpressionTree.HideSelection = False
    Me.ExpressionTree.Location = New System.Drawing.Point(6, 6)
    Me.ExpressionTree.Name = "ExpressionTree"
    Me.ExpressionTree.Size = New System.Drawing.Size(312, 312)
    Me.ExpressionTree.TabIndex = 0
    '
    'MainTabs
    '
    Me.MainTabs.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                Or System.Windows.Forms.AnchorStyles.Left) _
                Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
    Me.MainTabs.Controls.Add(Me.ExpressionTab)
    Me.MainTabs.Controls.Add(Me.OsrmTab)
    Me.MainTabs.Controls.Add(Me.ValhallaTab)
    Me.MainTabs.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.World, CType(0, Byte))
    Me.MainTabs.Location = New System.Drawing.Point(12, 12)
    Me.MainTabs.Name = "MainTabs"
    Me.MainTabs.SelectedIndex = 0
    Me.MainTabs.Size = New System.Drawing.Size(334, 350)
    Me.MainTabs.TabIndex = 2
    '
    'ExpressionTab
    '
    Me.ExpressionTab.Controls.Add(Me.OverlayNameBox)
    Me.ExpressionTab.Controls.Add(Me.PickButton)
    Me.ExpressionTab.Controls.Add(Me.OverlayLabel)
    Me.ExpressionTab.Controls.Add(Me.SpatialFilterLabel)
    Me.ExpressionTab.Controls.Add(Me.SpatialFilterCombo)
    Me.ExpressionTab.Controls.Add(Me.ExpressionTree)
    Me.ExpressionTab.Location = New System.Drawing.Point(4, 24)
    Me.ExpressionTab.Name = "ExpressionTab"
    Me.ExpressionTab.Padding = New System.Windows.Forms.Padding(3)
    Me.ExpressionTab.Size = New System.Drawing.Size(326, 322)
    Me.ExpressionTab.TabIndex = 0
    Me.ExpressionTab.Tag = "SIS"
    Me.ExpressionTab.Text = "RouteMode"
    Me.ExpressionTab.UseVisualStyleBackColor = True
    '
    'OverlayNameBox
    '
    Me.OverlayNameBox.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
    Me.OverlayNameBox.Location = New System.Drawing.Point(79, 353)
    Me.OverlayNameBox.Name = "OverlayNameBox"
    Me.OverlayNameBox.Size = New System.Drawing.Size(206, 23)
    Me.OverlayNameBox.TabIndex = 50
    '
    'PickButton
    '
    Me.PickButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
    Me.PickButton.Location = New System.Drawing.Point(291, 352)
    Me.PickButton.Name = "PickButton"
    Me.PickButton.Size = New System.Drawing.Size(27, 24)
    Me.PickButton.TabIndex = 49
    Me.PickButton.Text = "..."
    Me.PickButton.UseVisualStyleBackColor = True
    '
    'OverlayLabel
    '
    Me.OverlayLabel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
    Me.OverlayLabel.AutoSize = True
    Me.OverlayLabel.Location = New System.Drawing.Point(6, 356)
    Me.OverlayLabel.Name = "OverlayLabel"
    Me.OverlayLabel.Size = New System.Drawing.Size(52, 15)
    Me.OverlayLabel.TabIndex = 48
    Me.OverlayLabel.Text = "Overlap:"
    '
    'SpatialFilterLabel
    '
    Me.SpatialFilterLabel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
    Me.SpatialFilterLabel.AutoSize = True
    Me.SpatialFilterLabel.Location = New System.Drawing.Point(6, 327)
    Me.SpatialFilterLabel.Name = "SpatialFilterLabel"
    Me.SpatialFilterLabel.Size = New System.Drawing.Size(67, 15)
    Me.SpatialFilterLabel.TabIndex = 2
    Me.SpatialFilterLabel.Text = "Route Via:"
    '
    'SpatialFilterCombo
    '
    Me.SpatialFilterCombo.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
    Me.SpatialFilterCombo.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
    Me.SpatialFilterCombo.FormattingEnabled = True
    Me.SpatialFilterCombo.Location = New System.Drawing.Point(79, 324)
    Me.SpatialFilterCombo.Name = "SpatialFilterCombo"
    Me.SpatialFilterCombo.Size = New System.Drawing.Size(206, 23)
    Me.SpatialFilterCombo.TabIndex = 1
    '
    'OsrmTab
    '
    Me.OsrmTab.Controls.Add(Me.OsrmList)
    Me.OsrmTab.Location = New System.Drawing.Point(4, 24)
    Me.OsrmTab.Name = "OsrmTab"
    Me.OsrmTab.Padding = New System.Windows.Forms.Padding(3)
    Me.OsrmTab.Size = New System.Drawing.Size(326, 322)
    Me.OsrmTab.TabIndex = 1
    Me.OsrmTab.Tag = "OSRM"
    Me.OsrmTab.Text = "Items"
    Me.OsrmTab.UseVisualStyleBackColor = True
    '
    'OsrmList
    '
    Me.OsrmList.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                Or System.Windows.Forms.AnchorStyles.Left) _
                Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
    Me.OsrmList.FormattingEnabled = True
    Me.OsrmList.ItemHeight = 15
    Me.OsrmList.Location = New System.Drawing.Point(6, 11)
    Me.OsrmList.Name = "lbOsrmExpression"
    Me.OsrmList.Size = New System.Drawing.Size(314, 304)
    Me.OsrmList.TabIndex = 0
    '
    'ValhallaTab
    '
    Me.ValhallaTab.Controls.Add(Me.ValhallaList)
    Me.ValhallaTab.Location = New System.Drawing.Point(4, 24)
    Me.ValhallaTab.Name = "ValhallaTab"
    Me.ValhallaTab.Padding = New System.Windows.Forms.Padding(3)
    Me.ValhallaTab.Size = New System.Drawing.Size(326, 322)
    Me.ValhallaTab.TabIndex = 2
    Me.ValhallaTab.Tag = "VALHALLA"
    Me.ValhallaTab.Text = "StartPoint"
    Me.ValhallaTab.UseVisualStyleBackColor = True
    '
    'ValhallaList
    '
    Me.ValhallaList.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                Or System.Windows.Forms.AnchorStyles.Left) _
                Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
    Me.ValhallaList.FormattingEnabled = True
    Me.ValhallaList.ItemHeight = 15
    Me.ValhallaList.Location = New System.Drawing.Point(6, 11)
    Me.ValhallaList.Name = "lbValhallaExpression"
    Me.ValhallaList.Size = New System.Drawing.Size(314, 304)
    Me.ValhallaList.TabIndex = 0
    '
    'CloseButton
    '
    Me.CloseButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
    Me.CloseButton.Location = New System.Drawing.Point(268, 368)
    Me.CloseButton.Name = "CloseButton"
    Me.CloseButton.Size = New System.Drawing.Size(78, 24)
    Me.CloseButton.TabIndex = 11
    Me.CloseButton.TabStop = False
    Me.CloseButton.Text = "Close"
    Me.CloseButton.UseVisualStyleBackColor = True
    '
    'RouteButton
    '
    Me.RouteButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
    Me.RouteButton.Location = New System.Drawing.Point(186, 368)
    Me.RouteButton.Name = "RouteButton"
    Me.RouteButton.Size = New System.Drawing.Size(78, 24)
    Me.RouteButton.TabIndex = 10
    Me.RouteButton.Text = "OK"
    Me.RouteButton.UseVisualStyleBackColor = True
    '
    'FormRouteDirections
    '
    Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
    Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
    Me.ClientSize = New System.Drawing.Size(356, 404)
    Me.Controls.Add(Me.CloseButton)
    Me.Controls.Add(Me.RouteButton)
    Me.Controls.Add(Me.MainTabs)
    Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
    Me.Name = "FormRouteDirections"
    Me.Text = "Route Directions"
    Me.MainTabs.ResumeLayout(False)
    Me.ExpressionTab.ResumeLayout(False)
    Me.ExpressionTab.PerformLayout()
    Me.OsrmTab.ResumeLayout(False)
    Me.ValhallaTab.ResumeLayout(False)
    Me.ResumeLayout(False)

  End Sub
  Friend WithEvents ExpressionTree As System.Windows.Forms.TreeView
  Friend WithEvents MainTabs As System.Windows.Forms.TabControl
  Friend WithEvents ExpressionTab As System.Windows.Forms.TabPage
  Friend WithEvents OsrmTab As System.Windows.Forms.TabPage
  Friend WithEvents ValhallaTab As System.Windows.Forms.TabPage
  Friend WithEvents CloseButton As System.Windows.Forms.Button
  Friend WithEvents RouteButton As System.Windows.Forms.Button
  Friend WithEvents SpatialFilterLabel As System.Windows.Forms.Label
  Friend WithEvents SpatialFilterCombo As System.Windows.Forms.ComboBox
  Friend WithEvents OsrmList As System.Windows.Forms.ListBox
  Friend WithEvents ValhallaList As System.Windows.Forms.ListBox
  Friend WithEvents OverlayNameBox As System.Windows.Forms.TextBox
  Friend WithEvents PickButton As System.Windows.Forms.Button
  Friend WithEvents OverlayLabel As System.Windows.Forms.Label
End Class
