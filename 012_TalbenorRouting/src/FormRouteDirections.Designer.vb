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
    Me.DirectionsTree = New System.Windows.Forms.TreeView()
    Me.MainTabs = New System.Windows.Forms.TabControl()
    Me.DirectionsTab = New System.Windows.Forms.TabPage()
    Me.OverlayNameBox = New System.Windows.Forms.TextBox()
    Me.PickButton = New System.Windows.Forms.Button()
    Me.OverlayLabel = New System.Windows.Forms.Label()
    Me.ExpressionLabel = New System.Windows.Forms.Label()
    Me.ExpressionCombo = New System.Windows.Forms.ComboBox()
    Me.OptionsTab = New System.Windows.Forms.TabPage()
    Me.OptionList = New System.Windows.Forms.ListBox()
    Me.OverlaysTab = New System.Windows.Forms.TabPage()
    Me.OverlayList = New System.Windows.Forms.ListBox()
    Me.CloseButton = New System.Windows.Forms.Button()
    Me.RouteButton = New System.Windows.Forms.Button()
    Me.MainTabs.SuspendLayout()
    Me.DirectionsTab.SuspendLayout()
    Me.OptionsTab.SuspendLayout()
    Me.OverlaysTab.SuspendLayout()
    Me.SuspendLayout()
    '
    'DirectionsTree
    '
    Me.DirectionsTree.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                Or System.Windows.Forms.AnchorStyles.Left) _
                Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
    Me.DirectionsTree.DrawMode = System.Windows.Forms.TreeViewDrawMode.OwnerDrawAll
    Me.DirectionsTree.HideSelection = False
    Me.DirectionsTree.Location = New System.Drawing.Point(6, 6)
    Me.DirectionsTree.Name = "DirectionsTree"
    Me.DirectionsTree.Size = New System.Drawing.Size(312, 312)
    Me.DirectionsTree.TabIndex = 0
    '
    'MainTabs
    '
    Me.MainTabs.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                Or System.Windows.Forms.AnchorStyles.Left) _
                Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
    Me.MainTabs.Controls.Add(Me.DirectionsTab)
    Me.MainTabs.Controls.Add(Me.OptionsTab)
    Me.MainTabs.Controls.Add(Me.OverlaysTab)
    Me.MainTabs.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.World, CType(0, Byte))
    Me.MainTabs.Location = New System.Drawing.Point(12, 12)
    Me.MainTabs.Name = "MainTabs"
    Me.MainTabs.SelectedIndex = 0
    Me.MainTabs.Size = New System.Drawing.Size(334, 350)
    Me.MainTabs.TabIndex = 2
    '
    'DirectionsTab
    '
    Me.DirectionsTab.Controls.Add(Me.OverlayNameBox)
    Me.DirectionsTab.Controls.Add(Me.PickButton)
    Me.DirectionsTab.Controls.Add(Me.OverlayLabel)
    Me.DirectionsTab.Controls.Add(Me.ExpressionLabel)
    Me.DirectionsTab.Controls.Add(Me.ExpressionCombo)
    Me.DirectionsTab.Controls.Add(Me.DirectionsTree)
    Me.DirectionsTab.Location = New System.Drawing.Point(4, 24)
    Me.DirectionsTab.Name = "DirectionsTab"
    Me.DirectionsTab.Padding = New System.Windows.Forms.Padding(3)
    Me.DirectionsTab.Size = New System.Drawing.Size(326, 322)
    Me.DirectionsTab.TabIndex = 0
    Me.DirectionsTab.Tag = "SIS"
    Me.DirectionsTab.Text = "RouteMode"
    Me.DirectionsTab.UseVisualStyleBackColor = True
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
    'ExpressionLabel
    '
    Me.ExpressionLabel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
    Me.ExpressionLabel.AutoSize = True
    Me.ExpressionLabel.Location = New System.Drawing.Point(6, 327)
    Me.ExpressionLabel.Name = "ExpressionLabel"
    Me.ExpressionLabel.Size = New System.Drawing.Size(67, 15)
    Me.ExpressionLabel.TabIndex = 2
    Me.ExpressionLabel.Text = "Route Via:"
    '
    'ExpressionCombo
    '
    Me.ExpressionCombo.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
    Me.ExpressionCombo.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
    Me.ExpressionCombo.FormattingEnabled = True
    Me.ExpressionCombo.Location = New System.Drawing.Point(79, 324)
    Me.ExpressionCombo.Name = "ExpressionCombo"
    Me.ExpressionCombo.Size = New System.Drawing.Size(206, 23)
    Me.ExpressionCombo.TabIndex = 1
    '
    'OptionsTab
    '
    Me.OptionsTab.Controls.Add(Me.OptionList)
    Me.OptionsTab.Location = New System.Drawing.Point(4, 24)
    Me.OptionsTab.Name = "OptionsTab"
    Me.OptionsTab.Padding = New System.Windows.Forms.Padding(3)
    Me.OptionsTab.Size = New System.Drawing.Size(326, 322)
    Me.OptionsTab.TabIndex = 1
    Me.OptionsTab.Tag = "OSRM"
    Me.OptionsTab.Text = "Items"
    Me.OptionsTab.UseVisualStyleBackColor = True
    '
    'OptionList
    '
    Me.OptionList.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                Or System.Windows.Forms.AnchorStyles.Left) _
                Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
    Me.OptionList.FormattingEnabled = True
    Me.OptionList.ItemHeight = 15
    Me.OptionList.Location = New System.Drawing.Point(6, 11)
    Me.OptionList.Name = "lbOsrmExpression"
    Me.OptionList.Size = New System.Drawing.Size(314, 304)
    Me.OptionList.TabIndex = 0
    '
    'OverlaysTab
    '
    Me.OverlaysTab.Controls.Add(Me.OverlayList)
    Me.OverlaysTab.Location = New System.Drawing.Point(4, 24)
    Me.OverlaysTab.Name = "OverlaysTab"
    Me.OverlaysTab.Padding = New System.Windows.Forms.Padding(3)
    Me.OverlaysTab.Size = New System.Drawing.Size(326, 322)
    Me.OverlaysTab.TabIndex = 2
    Me.OverlaysTab.Tag = "VALHALLA"
    Me.OverlaysTab.Text = "StartPoint"
    Me.OverlaysTab.UseVisualStyleBackColor = True
    '
    'OverlayList
    '
    Me.OverlayList.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                Or System.Windows.Forms.AnchorStyles.Left) _
                Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
    Me.OverlayList.FormattingEnabled = True
    Me.OverlayList.ItemHeight = 15
    Me.OverlayList.Location = New System.Drawing.Point(6, 11)
    Me.OverlayList.Name = "lbValhallaExpression"
    Me.OverlayList.Size = New System.Drawing.Size(314, 304)
    Me.OverlayList.TabIndex = 0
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
    Me.DirectionsTab.ResumeLayout(False)
    Me.DirectionsTab.PerformLayout()
    Me.OptionsTab.ResumeLayout(False)
    Me.OverlaysTab.ResumeLayout(False)
    Me.ResumeLayout(False)

  End Sub
  Friend WithEvents DirectionsTree As System.Windows.Forms.TreeView
  Friend WithEvents MainTabs As System.Windows.Forms.TabControl
  Friend WithEvents DirectionsTab As System.Windows.Forms.TabPage
  Friend WithEvents OptionsTab As System.Windows.Forms.TabPage
  Friend WithEvents OverlaysTab As System.Windows.Forms.TabPage
  Friend WithEvents CloseButton As System.Windows.Forms.Button
  Friend WithEvents RouteButton As System.Windows.Forms.Button
  Friend WithEvents ExpressionLabel As System.Windows.Forms.Label
  Friend WithEvents ExpressionCombo As System.Windows.Forms.ComboBox
  Friend WithEvents OptionList As System.Windows.Forms.ListBox
  Friend WithEvents OverlayList As System.Windows.Forms.ListBox
  Friend WithEvents OverlayNameBox As System.Windows.Forms.TextBox
  Friend WithEvents PickButton As System.Windows.Forms.Button
  Friend WithEvents OverlayLabel As System.Windows.Forms.Label
End Class
