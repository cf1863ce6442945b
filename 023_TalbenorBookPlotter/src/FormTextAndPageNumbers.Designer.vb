<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FormTextAndPageNumbers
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FormTextAndPageNumbers))
        Me.MainSplit = New System.Windows.Forms.SplitContainer()
        Me.TopMostCheckBox = New System.Windows.Forms.CheckBox()
        Me.ToolList = New System.Windows.Forms.ListBox()
        Me.OptionTabs = New System.Windows.Forms.TabControl()
        Me.BookLabelTab = New System.Windows.Forms.TabPage()
        Me.BookLabelButton = New System.Windows.Forms.Button()
        Me.BookLabelCaption = New System.Windows.Forms.Label()
        Me.BookLabelBox = New System.Windows.Forms.TextBox()
        Me.ContinuationTab = New System.Windows.Forms.TabPage()
        Me.AllMarkersButton = New System.Windows.Forms.Button()
        Me.EastMarkerButton = New System.Windows.Forms.Button()
        Me.WestMarkerButton = New System.Windows.Forms.Button()
        Me.SouthMarkerButton = New System.Windows.Forms.Button()
        Me.NorthMarkerButton = New System.Windows.Forms.Button()
        Me.AllMarkersLabel = New System.Windows.Forms.Label()
        Me.AllMarkersBox = New System.Windows.Forms.TextBox()
        Me.EastLabel = New System.Windows.Forms.Label()
        Me.EastBox = New System.Windows.Forms.TextBox()
        Me.WestLabel = New System.Windows.Forms.Label()
        Me.WestBox = New System.Windows.Forms.TextBox()
        Me.SouthLabel = New System.Windows.Forms.Label()
        Me.SouthBox = New System.Windows.Forms.TextBox()
        Me.NorthLabel = New System.Windows.Forms.Label()
        Me.NorthBox = New System.Windows.Forms.TextBox()
        Me.PageNumberTab = New System.Windows.Forms.TabPage()
        Me.PerItemLabel = New System.Windows.Forms.Label()
        Me.PageNofNButton = New System.Windows.Forms.Button()
        Me.PageNumberButton = New System.Windows.Forms.Button()
        Me.PerItemButton = New System.Windows.Forms.Button()
        Me.PerItemBox = New System.Windows.Forms.TextBox()
        Me.PageNofNLabel = New System.Windows.Forms.Label()
        Me.PageNofNBox = New System.Windows.Forms.TextBox()
        Me.PageNumberLabel = New System.Windows.Forms.Label()
        Me.PageNumberBox = New System.Windows.Forms.TextBox()
        CType(Me.MainSplit, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.MainSplit.Panel1.SuspendLayout()
        Me.MainSplit.Panel2.SuspendLayout()
        Me.MainSplit.SuspendLayout()
        Me.OptionTabs.SuspendLayout()
        Me.BookLabelTab.SuspendLayout()
        Me.ContinuationTab.SuspendLayout()
        Me.PageNumberTab.SuspendLayout()
        Me.SuspendLayout()
        '
        'MainSplit
        '
        Me.MainSplit.Dock = System.Windows.Forms.DockStyle.Fill
        Me.MainSplit.Location = New System.Drawing.Point(0, 0)
        Me.MainSplit.Name = "MainSplit"
        '
        'MainSplit.Panel1
        '
        Me.MainSplit.Panel1.BackColor = System.Drawing.SystemColors.Window
        Me.MainSplit.Panel1.Controls.Add(Me.TopMostCheckBox)
        Me.MainSplit.Panel1.Controls.Add(Me.ToolList)
        '
        'MainSplit.Panel2
        '
        Me.MainSplit.Panel2.BackColor = System.Drawing.SystemColors.Window
        Me.MainSplit.Panel2.Controls.Add(Me.OptionTabs)
        Me.MainSplit.Size = New System.Drawing.Size(570, 342)
        Me.MainSplit.SplitterDistance = 151
        Me.MainSplit.TabIndex = 0
        '
        'TopMostCheckBox
        '
        Me.TopMostCheckBox.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.TopMostCheckBox.AutoSize = True
        Me.TopMostCheckBox.Location = New System.Drawing.Point(12, 313)
        Me.TopMostCheckBox.Name = "TopMostCheckBox"
        Me.TopMostCheckBox.Size = New System.Drawing.Size(84, 17)
        Me.TopMostCheckBox.TabIndex = 1
        Me.TopMostCheckBox.Text = "Always on top"
        Me.TopMostCheckBox.UseVisualStyleBackColor = True
        '
        'ToolList
        '
        Me.ToolList.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ToolList.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.ToolList.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ToolList.FormattingEnabled = True
        Me.ToolList.IntegralHeight = False
        Me.ToolList.ItemHeight = 20
        Me.ToolList.Items.AddRange(New Object() {"Continuation Markers", "Page Border Names", "Page Numbers"})
        Me.ToolList.Location = New System.Drawing.Point(7, 12)
        Me.ToolList.Name = "ToolList"
        Me.ToolList.Size = New System.Drawing.Size(141, 286)
        Me.ToolList.TabIndex = 0
        '
        'OptionTabs
        '
        Me.OptionTabs.Controls.Add(Me.BookLabelTab)
        Me.OptionTabs.Controls.Add(Me.ContinuationTab)
        Me.OptionTabs.Controls.Add(Me.PageNumberTab)
        Me.OptionTabs.Dock = System.Windows.Forms.DockStyle.Fill
        Me.OptionTabs.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.OptionTabs.Location = New System.Drawing.Point(0, 0)
        Me.OptionTabs.Name = "OptionTabs"
        Me.OptionTabs.SelectedIndex = 0
        Me.OptionTabs.Size = New System.Drawing.Size(415, 342)
        Me.OptionTabs.TabIndex = 19
        '
        'BookLabelTab
        '
        Me.BookLabelTab.Controls.Add(Me.BookLabelButton)
        Me.BookLabelTab.Controls.Add(Me.BookLabelCaption)
        Me.BookLabelTab.Controls.Add(Me.BookLabelBox)
        Me.BookLabelTab.Location = New System.Drawing.Point(4, 24)
        Me.BookLabelTab.Name = "BookLabelTab"
        Me.BookLabelTab.Padding = New System.Windows.Forms.Padding(3)
        Me.BookLabelTab.Size = New System.Drawing.Size(407, 314)
        Me.BookLabelTab.TabIndex = 0
        Me.BookLabelTab.Tag = "ContinuationMarkers"
        Me.BookLabelTab.Text = "Continuation Markers"
        Me.BookLabelTab.UseVisualStyleBackColor = True
        '
        'BookLabelButton
        '
        Me.BookLabelButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.BookLabelButton.Location = New System.Drawing.Point(337, 40)
        Me.BookLabelButton.Name = "BookLabelButton"
        Me.BookLabelButton.Size = New System.Drawing.Size(62, 24)
        Me.BookLabelButton.TabIndex = 3
        Me.BookLabelButton.Text = "Place..."
        Me.BookLabelButton.UseVisualStyleBackColor = True
        '
        'BookLabelCaption
        '
        Me.BookLabelCaption.AutoSize = True
        Me.BookLabelCaption.Location = New System.Drawing.Point(20, 20)
        Me.BookLabelCaption.Name = "BookLabelCaption"
        Me.BookLabelCaption.Size = New System.Drawing.Size(29, 15)
        Me.BookLabelCaption.TabIndex = 2
        Me.BookLabelCaption.Text = "Text"
        '
        'BookLabelBox
        '
        Me.BookLabelBox.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.BookLabelBox.Location = New System.Drawing.Point(23, 41)
        Me.BookLabelBox.Name = "BookLabelBox"
        Me.BookLabelBox.Size = New System.Drawing.Size(308, 23)
        Me.BookLabelBox.TabIndex = 1
        '
        'ContinuationTab
        '
        Me.ContinuationTab.Controls.Add(Me.AllMarkersButton)
        Me.ContinuationTab.Controls.Add(Me.EastMarkerButton)
        Me.ContinuationTab.Controls.Add(Me.WestMarkerButton)
        Me.ContinuationTab.Controls.Add(Me.SouthMarkerButton)
        Me.ContinuationTab.Controls.Add(Me.NorthMarkerButton)
        Me.ContinuationTab.Controls.Add(Me.AllMarkersLabel)
        Me.ContinuationTab.Controls.Add(Me.AllMarkersBox)
        Me.ContinuationTab.Controls.Add(Me.EastLabel)
        Me.ContinuationTab.Controls.Add(Me.EastBox)
        Me.ContinuationTab.Controls.Add(Me.WestLabel)
        Me.ContinuationTab.Controls.Add(Me.WestBox)
        Me.ContinuationTab.Controls.Add(Me.SouthLabel)
        Me.ContinuationTab.Controls.Add(Me.SouthBox)
        Me.ContinuationTab.Controls.Add(Me.NorthLabel)
        Me.ContinuationTab.Controls.Add(Me.NorthBox)
        Me.ContinuationTab.Location = New System.Drawing.Point(4, 24)
        Me.ContinuationTab.Name = "ContinuationTab"
        Me.ContinuationTab.Padding = New System.Windows.Forms.Padding(3)
        Me.ContinuationTab.Size = New System.Drawing.Size(407, 314)
        Me.ContinuationTab.TabIndex = 1
        Me.ContinuationTab.Tag = "PageBorderNames"
        Me.ContinuationTab.Text = "Page Border Names"
        Me.ContinuationTab.UseVisualStyleBackColor = True
        '
        'AllMarkersButton
        '
        Me.AllMarkersButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.AllMarkersButton.Location = New System.Drawing.Point(337, 257)
        Me.AllMarkersButton.Name = "AllMarkersButton"
        Me.AllMarkersButton.Size = New System.Drawing.Size(62, 24)
        Me.AllMarkersButton.TabIndex = 31
        Me.AllMarkersButton.Text = "Place..."
        Me.AllMarkersButton.UseVisualStyleBackColor = True
        '
        'EastMarkerButton
        '
        Me.EastMarkerButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.EastMarkerButton.Location = New System.Drawing.Point(337, 203)
        Me.EastMarkerButton.Name = "EastMarkerButton"
        Me.EastMarkerButton.Size = New System.Drawing.Size(62, 24)
        Me.EastMarkerButton.TabIndex = 30
        Me.EastMarkerButton.Text = "Place..."
        Me.EastMarkerButton.UseVisualStyleBackColor = True
        '
        'WestMarkerButton
        '
        Me.WestMarkerButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.WestMarkerButton.Location = New System.Drawing.Point(337, 149)
        Me.WestMarkerButton.Name = "WestMarkerButton"
        Me.WestMarkerButton.Size = New System.Drawing.Size(62, 24)
        Me.WestMarkerButton.TabIndex = 29
        Me.WestMarkerButton.Text = "Place..."
        Me.WestMarkerButton.UseVisualStyleBackColor = True
        '
        'SouthMarkerButton
        '
        Me.SouthMarkerButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.SouthMarkerButton.Location = New System.Drawing.Point(337, 95)
        Me.SouthMarkerButton.Name = "SouthMarkerButton"
        Me.SouthMarkerButton.Size = New System.Drawing.Size(62, 24)
        Me.SouthMarkerButton.TabIndex = 28
        Me.SouthMarkerButton.Text = "Place..."
        Me.SouthMarkerButton.UseVisualStyleBackColor = True
        '
        'NorthMarkerButton
        '
        Me.NorthMarkerButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.NorthMarkerButton.Location = New System.Drawing.Point(337, 42)
        Me.NorthMarkerButton.Name = "NorthMarkerButton"
        Me.NorthMarkerButton.Size = New System.Drawing.Size(62, 24)
        Me.NorthMarkerButton.TabIndex = 27
        Me.NorthMarkerButton.Text = "Place..."
        Me.NorthMarkerButton.UseVisualStyleBackColor = True
        '
        'AllMarkersLabel
        '
        Me.AllMarkersLabel.AutoSize = True
        Me.AllMarkersLabel.Location = New System.Drawing.Point(20, 236)
        Me.AllMarkersLabel.Name = "AllMarkersLabel"
        Me.AllMarkersLabel.Size = New System.Drawing.Size(115, 15)
        Me.AllMarkersLabel.TabIndex = 26
        Me.AllMarkersLabel.Text = "All page borders text"
        '
        'AllMarkersBox
        '
        Me.AllMarkersBox.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.AllMarkersBox.Location = New System.Drawing.Point(23, 258)
        Me.AllMarkersBox.Name = "AllMarkersBox"
        Me.AllMarkersBox.Size = New System.Drawing.Size(308, 23)
        Me.AllMarkersBox.TabIndex = 25
        '
        'EastLabel
        '
        Me.EastLabel.AutoSize = True
        Me.EastLabel.Location = New System.Drawing.Point(20, 182)
        Me.EastLabel.Name = "EastLabel"
        Me.EastLabel.Size = New System.Drawing.Size(122, 15)
        Me.EastLabel.TabIndex = 24
        Me.EastLabel.Text = "West Page Border Text"
        '
        'EastBox
        '
        Me.EastBox.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.EastBox.Location = New System.Drawing.Point(23, 204)
        Me.EastBox.Name = "EastBox"
        Me.EastBox.Size = New System.Drawing.Size(308, 23)
        Me.EastBox.TabIndex = 23
        '
        'WestLabel
        '
        Me.WestLabel.AutoSize = True
        Me.WestLabel.Location = New System.Drawing.Point(20, 128)
        Me.WestLabel.Name = "WestLabel"
        Me.WestLabel.Size = New System.Drawing.Size(127, 15)
        Me.WestLabel.TabIndex = 22
        Me.WestLabel.Text = "South Page Border Text"
        '
        'WestBox
        '
        Me.WestBox.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.WestBox.Location = New System.Drawing.Point(23, 150)
        Me.WestBox.Name = "WestBox"
        Me.WestBox.Size = New System.Drawing.Size(308, 23)
        Me.WestBox.TabIndex = 21
        '
        'SouthLabel
        '
        Me.SouthLabel.AutoSize = True
        Me.SouthLabel.Location = New System.Drawing.Point(20, 74)
        Me.SouthLabel.Name = "SouthLabel"
        Me.SouthLabel.Size = New System.Drawing.Size(132, 15)
        Me.SouthLabel.TabIndex = 20
        Me.SouthLabel.Text = "East Page Border Text"
        '
        'SouthBox
        '
        Me.SouthBox.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.SouthBox.Location = New System.Drawing.Point(23, 96)
        Me.SouthBox.Name = "SouthBox"
        Me.SouthBox.Size = New System.Drawing.Size(308, 23)
        Me.SouthBox.TabIndex = 19
        '
        'NorthLabel
        '
        Me.NorthLabel.AutoSize = True
        Me.NorthLabel.Location = New System.Drawing.Point(20, 20)
        Me.NorthLabel.Name = "NorthLabel"
        Me.NorthLabel.Size = New System.Drawing.Size(132, 15)
        Me.NorthLabel.TabIndex = 18
        Me.NorthLabel.Text = ResourceStrings.GetString(-268134391)
        '
        'NorthBox
        '
        Me.NorthBox.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.NorthBox.Location = New System.Drawing.Point(23, 42)
        Me.NorthBox.Name = "NorthBox"
        Me.NorthBox.Size = New System.Drawing.Size(308, 23)
        Me.NorthBox.TabIndex = 17
        '
        'PageNumberTab
        '
        Me.PageNumberTab.Controls.Add(Me.PerItemLabel)
        Me.PageNumberTab.Controls.Add(Me.PageNofNButton)
        Me.PageNumberTab.Controls.Add(Me.PageNumberButton)
        Me.PageNumberTab.Controls.Add(Me.PerItemButton)
        Me.PageNumberTab.Controls.Add(Me.PerItemBox)
        Me.PageNumberTab.Controls.Add(Me.PageNofNLabel)
        Me.PageNumberTab.Controls.Add(Me.PageNofNBox)
        Me.PageNumberTab.Controls.Add(Me.PageNumberLabel)
        Me.PageNumberTab.Controls.Add(Me.PageNumberBox)
        Me.PageNumberTab.Location = New System.Drawing.Point(4, 24)
        Me.PageNumberTab.Name = "PageNumberTab"
        Me.PageNumberTab.Padding = New System.Windows.Forms.Padding(3)
        Me.PageNumberTab.Size = New System.Drawing.Size(407, 314)
        Me.PageNumberTab.TabIndex = 2
        Me.PageNumberTab.Tag = "PageNumbers"
        Me.PageNumberTab.Text = "Page Numbers"
        Me.PageNumberTab.UseVisualStyleBackColor = True
        '
        'PerItemLabel
        '
        Me.PerItemLabel.AutoSize = True
        Me.PerItemLabel.Location = New System.Drawing.Point(20, 130)
        Me.PerItemLabel.Name = "PerItemLabel"
        Me.PerItemLabel.Size = New System.Drawing.Size(139, 15)
        Me.PerItemLabel.TabIndex = 27
        Me.PerItemLabel.Text = "Page Name Item Value"
        '
        'PageNofNButton
        '
        Me.PageNofNButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.PageNofNButton.Location = New System.Drawing.Point(337, 95)
        Me.PageNofNButton.Name = "PageNofNButton"
        Me.PageNofNButton.Size = New System.Drawing.Size(62, 24)
        Me.PageNofNButton.TabIndex = 25
        Me.PageNofNButton.Text = "Place..."
        Me.PageNofNButton.UseVisualStyleBackColor = True
        '
        'PageNumberButton
        '
        Me.PageNumberButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.PageNumberButton.Location = New System.Drawing.Point(337, 42)
        Me.PageNumberButton.Name = "PageNumberButton"
        Me.PageNumberButton.Size = New System.Drawing.Size(62, 24)
        Me.PageNumberButton.TabIndex = 24
        Me.PageNumberButton.Text = "Place..."
        Me.PageNumberButton.UseVisualStyleBackColor = True
        '
        'PerItemButton
        '
        Me.PerItemButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.PerItemButton.Location = New System.Drawing.Point(337, 150)
        Me.PerItemButton.Name = "PerItemButton"
        Me.PerItemButton.Size = New System.Drawing.Size(62, 24)
        Me.PerItemButton.TabIndex = 26
        Me.PerItemButton.Text = "Place..."
        Me.PerItemButton.UseVisualStyleBackColor = True
        '
        'PerItemBox
        '
        Me.PerItemBox.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.PerItemBox.Location = New System.Drawing.Point(23, 151)
        Me.PerItemBox.Name = "PerItemBox"
        Me.PerItemBox.Size = New System.Drawing.Size(308, 23)
        Me.PerItemBox.TabIndex = 23
        '
        'PageNofNLabel
        '
        Me.PageNofNLabel.AutoSize = True
        Me.PageNofNLabel.Location = New System.Drawing.Point(20, 74)
        Me.PageNofNLabel.Name = "PageNofNLabel"
        Me.PageNofNLabel.Size = New System.Drawing.Size(119, 15)
        Me.PageNofNLabel.TabIndex = 22
        Me.PageNofNLabel.Text = "Page N of N Format"
        '
        'PageNofNBox
        '
        Me.PageNofNBox.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.PageNofNBox.Location = New System.Drawing.Point(23, 96)
        Me.PageNofNBox.Name = "PageNofNBox"
        Me.PageNofNBox.Size = New System.Drawing.Size(308, 23)
        Me.PageNofNBox.TabIndex = 21
        '
        'PageNumberLabel
        '
        Me.PageNumberLabel.AutoSize = True
        Me.PageNumberLabel.Location = New System.Drawing.Point(20, 20)
        Me.PageNumberLabel.Name = "PageNumberLabel"
        Me.PageNumberLabel.Size = New System.Drawing.Size(111, 15)
        Me.PageNumberLabel.TabIndex = 20
        Me.PageNumberLabel.Text = "Page Number text"
        '
        'PageNumberBox
        '
        Me.PageNumberBox.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.PageNumberBox.Location = New System.Drawing.Point(23, 42)
        Me.PageNumberBox.Name = "PageNumberBox"
        Me.PageNumberBox.Size = New System.Drawing.Size(308, 23)
        Me.PageNumberBox.TabIndex = 19
        '
        'FormTextAndPageNumbers
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(570, 342)
        Me.Controls.Add(Me.MainSplit)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "FormTextAndPageNumbers"
        Me.Text = "Text, Page Numbers and Markers"
        Me.MainSplit.Panel1.ResumeLayout(False)
        Me.MainSplit.Panel1.PerformLayout()
        Me.MainSplit.Panel2.ResumeLayout(False)
        CType(Me.MainSplit, System.ComponentModel.ISupportInitialize).EndInit()
        Me.MainSplit.ResumeLayout(False)
        Me.OptionTabs.ResumeLayout(False)
        Me.BookLabelTab.ResumeLayout(False)
        Me.BookLabelTab.PerformLayout()
        Me.ContinuationTab.ResumeLayout(False)
        Me.ContinuationTab.PerformLayout()
        Me.PageNumberTab.ResumeLayout(False)
        Me.PageNumberTab.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents MainSplit As System.Windows.Forms.SplitContainer
    Friend WithEvents ToolList As System.Windows.Forms.ListBox
    Friend WithEvents BookLabelBox As System.Windows.Forms.TextBox
    Friend WithEvents OptionTabs As System.Windows.Forms.TabControl
    Friend WithEvents BookLabelTab As System.Windows.Forms.TabPage
    Friend WithEvents ContinuationTab As System.Windows.Forms.TabPage
    Friend WithEvents PageNumberTab As System.Windows.Forms.TabPage
    Friend WithEvents BookLabelButton As System.Windows.Forms.Button
    Friend WithEvents BookLabelCaption As System.Windows.Forms.Label
    Friend WithEvents AllMarkersButton As System.Windows.Forms.Button
    Friend WithEvents EastMarkerButton As System.Windows.Forms.Button
    Friend WithEvents WestMarkerButton As System.Windows.Forms.Button
    Friend WithEvents SouthMarkerButton As System.Windows.Forms.Button
    Friend WithEvents NorthMarkerButton As System.Windows.Forms.Button
    Friend WithEvents AllMarkersLabel As System.Windows.Forms.Label
    Friend WithEvents AllMarkersBox As System.Windows.Forms.TextBox
    Friend WithEvents EastLabel As System.Windows.Forms.Label
    Friend WithEvents EastBox As System.Windows.Forms.TextBox
    Friend WithEvents WestLabel As System.Windows.Forms.Label
    Friend WithEvents WestBox As System.Windows.Forms.TextBox
    Friend WithEvents SouthLabel As System.Windows.Forms.Label
    Friend WithEvents SouthBox As System.Windows.Forms.TextBox
    Friend WithEvents NorthLabel As System.Windows.Forms.Label
    Friend WithEvents NorthBox As System.Windows.Forms.TextBox
    Friend WithEvents PerItemLabel As System.Windows.Forms.Label
    Friend WithEvents PageNofNButton As System.Windows.Forms.Button
    Friend WithEvents PageNumberButton As System.Windows.Forms.Button
    Friend WithEvents PerItemButton As System.Windows.Forms.Button
    Friend WithEvents PerItemBox As System.Windows.Forms.TextBox
    Friend WithEvents PageNofNLabel As System.Windows.Forms.Label
    Friend WithEvents PageNofNBox As System.Windows.Forms.TextBox
    Friend WithEvents PageNumberLabel As System.Windows.Forms.Label
    Friend WithEvents PageNumberBox As System.Windows.Forms.TextBox
    Friend WithEvents TopMostCheckBox As System.Windows.Forms.CheckBox
End Class
