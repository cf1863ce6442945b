<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FormFindNearest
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FormFindNearest))
        Me.LabelNoteRoute = New System.Windows.Forms.Label()
        Me.LabelNoteSearch = New System.Windows.Forms.Label()
        Me.LabelNoteCost = New System.Windows.Forms.Label()
        Me.LabelRadius = New System.Windows.Forms.Label()
        Me.TextBoxRadius = New System.Windows.Forms.TextBox()
        Me.TabsMain = New System.Windows.Forms.TabControl()
        Me.TabPageExpression = New System.Windows.Forms.TabPage()
        Me.TextBoxNetworkOverlay = New System.Windows.Forms.TextBox()
        Me.ButtonBrowseNetworkOverlay = New System.Windows.Forms.Button()
        Me.LabelNetworkOverlay = New System.Windows.Forms.Label()
        Me.LabelSpatialFilter = New System.Windows.Forms.Label()
        Me.ComboBoxSpatialFilter = New System.Windows.Forms.ComboBox()
        Me.TreeViewExpressions = New System.Windows.Forms.TreeView()
        Me.CheckBoxOneWay = New System.Windows.Forms.CheckBox()
        Me.TextBoxTolerance = New System.Windows.Forms.TextBox()
        Me.LabelTolerance = New System.Windows.Forms.Label()
        Me.TabPageOsrm = New System.Windows.Forms.TabPage()
        Me.ListBoxOsrm = New System.Windows.Forms.ListBox()
        Me.TabPageValhalla = New System.Windows.Forms.TabPage()
        Me.ListBoxValhalla = New System.Windows.Forms.ListBox()
        Me.ButtonCancel = New System.Windows.Forms.Button()
        Me.ButtonRun = New System.Windows.Forms.Button()
        Me.TextBoxName = New System.Windows.Forms.TextBox()
        Me.ButtonPick = New System.Windows.Forms.Button()
        Me.LabelTarget = New System.Windows.Forms.Label()
        Me.CheckBoxKeepResults = New System.Windows.Forms.CheckBox()
        Me.CheckBoxUseSelection = New System.Windows.Forms.CheckBox()
        Me.LabelMaxCount = New System.Windows.Forms.Label()
        Me.NumericUpDownCount = New System.Windows.Forms.NumericUpDown()
        Me.TabsMain.SuspendLayout()
        Me.TabPageExpression.SuspendLayout()
        Me.TabPageOsrm.SuspendLayout()
        Me.TabPageValhalla.SuspendLayout()
        CType(Me.NumericUpDownCount, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'LabelNoteRoute
        '
        Me.LabelNoteRoute.AutoSize = True
        Me.LabelNoteRoute.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LabelNoteRoute.ForeColor = System.Drawing.SystemColors.ActiveCaption
        Me.LabelNoteRoute.Location = New System.Drawing.Point(196, 432)
        Me.LabelNoteRoute.Name = "LabelNoteRoute"
        Me.LabelNoteRoute.Size = New System.Drawing.Size(147, 13)
        Me.LabelNoteRoute.TabIndex = 50
        Me.LabelNoteRoute.Text = "Temporary overlay name"
        '
        'LabelNoteSearch
        '
        Me.LabelNoteSearch.AutoSize = True
        Me.LabelNoteSearch.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LabelNoteSearch.ForeColor = System.Drawing.SystemColors.ActiveCaption
        Me.LabelNoteSearch.Location = New System.Drawing.Point(196, 415)
        Me.LabelNoteSearch.Name = "LabelNoteSearch"
        Me.LabelNoteSearch.Size = New System.Drawing.Size(151, 13)
        Me.LabelNoteSearch.TabIndex = 49
        Me.LabelNoteSearch.Text = "Temporary overlay waypoint"
        '
        'LabelNoteCost
        '
        Me.LabelNoteCost.AutoSize = True
        Me.LabelNoteCost.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LabelNoteCost.ForeColor = System.Drawing.SystemColors.ActiveCaption
        Me.LabelNoteCost.Location = New System.Drawing.Point(196, 399)
        Me.LabelNoteCost.Name = "LabelNoteCost"
        Me.LabelNoteCost.Size = New System.Drawing.Size(141, 13)
        Me.LabelNoteCost.TabIndex = 47
        Me.LabelNoteCost.Text = "Temporary overlay center"
        '
        'LabelRadius
        '
        Me.LabelRadius.AutoSize = True
        Me.LabelRadius.Location = New System.Drawing.Point(14, 400)
        Me.LabelRadius.Name = "LabelRadius"
        Me.LabelRadius.Size = New System.Drawing.Size(64, 13)
        Me.LabelRadius.TabIndex = 41
        Me.LabelRadius.Text = "Route costs"
        '
        'TextBoxRadius
        '
        Me.TextBoxRadius.Location = New System.Drawing.Point(103, 397)
        Me.TextBoxRadius.Name = "TextBoxRadius"
        Me.TextBoxRadius.Size = New System.Drawing.Size(87, 20)
        Me.TextBoxRadius.TabIndex = 6
        '
        'TabsMain
        '
        Me.TabsMain.Controls.Add(Me.TabPageExpression)
        Me.TabsMain.Controls.Add(Me.TabPageOsrm)
        Me.TabsMain.Controls.Add(Me.TabPageValhalla)
        Me.TabsMain.Location = New System.Drawing.Point(12, 12)
        Me.TabsMain.Name = "TabsMain"
        Me.TabsMain.SelectedIndex = 0
        Me.TabsMain.Size = New System.Drawing.Size(366, 350)
        Me.TabsMain.TabIndex = 57
        '
        'TabPageExpression
        '
        Me.TabPageExpression.Controls.Add(Me.TextBoxNetworkOverlay)
        Me.TabPageExpression.Controls.Add(Me.ButtonBrowseNetworkOverlay)
        Me.TabPageExpression.Controls.Add(Me.LabelNetworkOverlay)
        Me.TabPageExpression.Controls.Add(Me.LabelSpatialFilter)
        Me.TabPageExpression.Controls.Add(Me.ComboBoxSpatialFilter)
        Me.TabPageExpression.Controls.Add(Me.TreeViewExpressions)
        Me.TabPageExpression.Controls.Add(Me.CheckBoxOneWay)
        Me.TabPageExpression.Controls.Add(Me.TextBoxTolerance)
        Me.TabPageExpression.Controls.Add(Me.LabelTolerance)
        Me.TabPageExpression.Location = New System.Drawing.Point(4, 22)
        Me.TabPageExpression.Name = "TabPageExpression"
        Me.TabPageExpression.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPageExpression.Size = New System.Drawing.Size(358, 324)
        Me.TabPageExpression.TabIndex = 0
        Me.TabPageExpression.Tag = "SIS"
        Me.TabPageExpression.Text = "Select"
        Me.TabPageExpression.UseVisualStyleBackColor = True
        '
        'TextBoxNetworkOverlay
        '
        Me.TextBoxNetworkOverlay.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TextBoxNetworkOverlay.Font = New System.Drawing.Font("Verdana", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.World, CType(0, Byte))
        Me.TextBoxNetworkOverlay.Location = New System.Drawing.Point(79, 268)
        Me.TextBoxNetworkOverlay.Name = "TextBoxNetworkOverlay"
        Me.TextBoxNetworkOverlay.Size = New System.Drawing.Size(238, 23)
        Me.TextBoxNetworkOverlay.TabIndex = 44
        '
        'ButtonBrowseNetworkOverlay
        '
        Me.ButtonBrowseNetworkOverlay.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButtonBrowseNetworkOverlay.Font = New System.Drawing.Font("Verdana", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.World, CType(0, Byte))
        Me.ButtonBrowseNetworkOverlay.Location = New System.Drawing.Point(323, 267)
        Me.ButtonBrowseNetworkOverlay.Name = "ButtonBrowseNetworkOverlay"
        Me.ButtonBrowseNetworkOverlay.Size = New System.Drawing.Size(27, 24)
        Me.ButtonBrowseNetworkOverlay.TabIndex = 2
        Me.ButtonBrowseNetworkOverlay.Text = "..."
        Me.ButtonBrowseNetworkOverlay.UseVisualStyleBackColor = True
        '
        'LabelNetworkOverlay
        '
        Me.LabelNetworkOverlay.AutoSize = True
        Me.LabelNetworkOverlay.Font = New System.Drawing.Font("Verdana", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.World, CType(0, Byte))
        Me.LabelNetworkOverlay.Location = New System.Drawing.Point(6, 271)
        Me.LabelNetworkOverlay.Name = "LabelNetworkOverlay"
        Me.LabelNetworkOverlay.Size = New System.Drawing.Size(52, 15)
        Me.LabelNetworkOverlay.TabIndex = 42
        Me.LabelNetworkOverlay.Text = "Output"
        '
        'LabelSpatialFilter
        '
        Me.LabelSpatialFilter.AutoSize = True
        Me.LabelSpatialFilter.Font = New System.Drawing.Font("Verdana", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.World, CType(0, Byte))
        Me.LabelSpatialFilter.Location = New System.Drawing.Point(6, 242)
        Me.LabelSpatialFilter.Name = "LabelSpatialFilter"
        Me.LabelSpatialFilter.Size = New System.Drawing.Size(67, 15)
        Me.LabelSpatialFilter.TabIndex = 2
        Me.LabelSpatialFilter.Text = "Start point"
        '
        'ComboBoxSpatialFilter
        '
        Me.ComboBoxSpatialFilter.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ComboBoxSpatialFilter.Font = New System.Drawing.Font("Verdana", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.World, CType(0, Byte))
        Me.ComboBoxSpatialFilter.FormattingEnabled = True
        Me.ComboBoxSpatialFilter.Location = New System.Drawing.Point(79, 239)
        Me.ComboBoxSpatialFilter.Name = "ComboBoxSpatialFilter"
        Me.ComboBoxSpatialFilter.Size = New System.Drawing.Size(237, 23)
        Me.ComboBoxSpatialFilter.TabIndex = 1
        '
        'TreeViewExpressions
        '
        Me.TreeViewExpressions.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TreeViewExpressions.DrawMode = System.Windows.Forms.TreeViewDrawMode.OwnerDrawAll
        Me.TreeViewExpressions.Location = New System.Drawing.Point(6, 6)
        Me.TreeViewExpressions.Name = "TreeViewExpressions"
        Me.TreeViewExpressions.Size = New System.Drawing.Size(344, 227)
        Me.TreeViewExpressions.TabIndex = 0
        '
        'CheckBoxOneWay
        '
        Me.CheckBoxOneWay.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.CheckBoxOneWay.AutoSize = True
        Me.CheckBoxOneWay.Location = New System.Drawing.Point(149, 302)
        Me.CheckBoxOneWay.Name = "CheckBoxOneWay"
        Me.CheckBoxOneWay.Size = New System.Drawing.Size(79, 17)
        Me.CheckBoxOneWay.TabIndex = 4
        Me.CheckBoxOneWay.Text = "Combined"
        Me.CheckBoxOneWay.UseVisualStyleBackColor = True
        '
        'TextBoxTolerance
        '
        Me.TextBoxTolerance.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.TextBoxTolerance.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TextBoxTolerance.Location = New System.Drawing.Point(79, 299)
        Me.TextBoxTolerance.Name = "TextBoxTolerance"
        Me.TextBoxTolerance.Size = New System.Drawing.Size(51, 20)
        Me.TextBoxTolerance.TabIndex = 3
        '
        'LabelTolerance
        '
        Me.LabelTolerance.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.LabelTolerance.AutoSize = True
        Me.LabelTolerance.Font = New System.Drawing.Font("Verdana", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.World, CType(0, Byte))
        Me.LabelTolerance.Location = New System.Drawing.Point(6, 300)
        Me.LabelTolerance.Name = "LabelTolerance"
        Me.LabelTolerance.Size = New System.Drawing.Size(55, 15)
        Me.LabelTolerance.TabIndex = 38
        Me.LabelTolerance.Text = "Cost on"
        '
        'TabPageOsrm
        '
        Me.TabPageOsrm.Controls.Add(Me.ListBoxOsrm)
        Me.TabPageOsrm.Location = New System.Drawing.Point(4, 22)
        Me.TabPageOsrm.Name = "TabPageOsrm"
        Me.TabPageOsrm.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPageOsrm.Size = New System.Drawing.Size(358, 324)
        Me.TabPageOsrm.TabIndex = 1
        Me.TabPageOsrm.Tag = "OSRM"
        Me.TabPageOsrm.Text = "Layer"
        Me.TabPageOsrm.UseVisualStyleBackColor = True
        '
        'ListBoxOsrm
        '
        Me.ListBoxOsrm.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ListBoxOsrm.FormattingEnabled = True
        Me.ListBoxOsrm.Location = New System.Drawing.Point(6, 6)
        Me.ListBoxOsrm.Name = "lbOsrmExpression"
        Me.ListBoxOsrm.Size = New System.Drawing.Size(314, 303)
        Me.ListBoxOsrm.TabIndex = 1
        '
        'TabPageValhalla
        '
        Me.TabPageValhalla.Controls.Add(Me.ListBoxValhalla)
        Me.TabPageValhalla.Location = New System.Drawing.Point(4, 22)
        Me.TabPageValhalla.Name = "TabPageValhalla"
        Me.TabPageValhalla.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPageValhalla.Size = New System.Drawing.Size(358, 324)
        Me.TabPageValhalla.TabIndex = 2
        Me.TabPageValhalla.Tag = "VALHALLA"
        Me.TabPageValhalla.Text = "List"
        Me.TabPageValhalla.UseVisualStyleBackColor = True
        '
        'ListBoxValhalla
        '
        Me.ListBoxValhalla.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ListBoxValhalla.FormattingEnabled = True
        Me.ListBoxValhalla.Location = New System.Drawing.Point(6, 6)
        Me.ListBoxValhalla.Name = "lbValhallaExpression"
        Me.ListBoxValhalla.Size = New System.Drawing.Size(314, 303)
        Me.ListBoxValhalla.TabIndex = 1
        '
        'ButtonCancel
        '
        Me.ButtonCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButtonCancel.Location = New System.Drawing.Point(296, 490)
        Me.ButtonCancel.Name = "ButtonCancel"
        Me.ButtonCancel.Size = New System.Drawing.Size(78, 24)
        Me.ButtonCancel.TabIndex = 11
        Me.ButtonCancel.TabStop = False
        Me.ButtonCancel.Text = "Cancel"
        Me.ButtonCancel.UseVisualStyleBackColor = True
        '
        'ButtonRun
        '
        Me.ButtonRun.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButtonRun.Location = New System.Drawing.Point(214, 490)
        Me.ButtonRun.Name = "ButtonRun"
        Me.ButtonRun.Size = New System.Drawing.Size(78, 24)
        Me.ButtonRun.TabIndex = 10
        Me.ButtonRun.Text = "Find"
        Me.ButtonRun.UseVisualStyleBackColor = True
        '
        'TextBoxName
        '
        Me.TextBoxName.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TextBoxName.Location = New System.Drawing.Point(103, 370)
        Me.TextBoxName.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.TextBoxName.Name = "TextBoxName"
        Me.TextBoxName.Size = New System.Drawing.Size(229, 20)
        Me.TextBoxName.TabIndex = 62
        '
        'ButtonPick
        '
        Me.ButtonPick.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ButtonPick.Location = New System.Drawing.Point(339, 367)
        Me.ButtonPick.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.ButtonPick.Name = "ButtonPick"
        Me.ButtonPick.Size = New System.Drawing.Size(27, 24)
        Me.ButtonPick.TabIndex = 5
        Me.ButtonPick.Text = "..."
        Me.ButtonPick.UseVisualStyleBackColor = True
        '
        'LabelTarget
        '
        Me.LabelTarget.AutoSize = True
        Me.LabelTarget.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LabelTarget.Location = New System.Drawing.Point(14, 373)
        Me.LabelTarget.Name = "LabelTarget"
        Me.LabelTarget.Size = New System.Drawing.Size(83, 13)
        Me.LabelTarget.TabIndex = 60
        Me.LabelTarget.Text = "Output overlay"
        '
        'CheckBoxKeepResults
        '
        Me.CheckBoxKeepResults.AutoSize = True
        Me.CheckBoxKeepResults.Location = New System.Drawing.Point(17, 482)
        Me.CheckBoxKeepResults.Name = "CheckBoxKeepResults"
        Me.CheckBoxKeepResults.Size = New System.Drawing.Size(159, 17)
        Me.CheckBoxKeepResults.TabIndex = 9
        Me.CheckBoxKeepResults.TabStop = False
        Me.CheckBoxKeepResults.Text = "Create point on the network"
        Me.CheckBoxKeepResults.UseVisualStyleBackColor = True
        '
        'CheckBoxUseSelection
        '
        Me.CheckBoxUseSelection.AutoSize = True
        Me.CheckBoxUseSelection.Enabled = False
        Me.CheckBoxUseSelection.Location = New System.Drawing.Point(17, 459)
        Me.CheckBoxUseSelection.Name = "CheckBoxUseSelection"
        Me.CheckBoxUseSelection.Size = New System.Drawing.Size(114, 17)
        Me.CheckBoxUseSelection.TabIndex = 8
        Me.CheckBoxUseSelection.TabStop = False
        Me.CheckBoxUseSelection.Text = "Multiple Solutions"
        Me.CheckBoxUseSelection.UseVisualStyleBackColor = True
        '
        'LabelMaxCount
        '
        Me.LabelMaxCount.AutoSize = True
        Me.LabelMaxCount.Location = New System.Drawing.Point(14, 427)
        Me.LabelMaxCount.Name = "LabelMaxCount"
        Me.LabelMaxCount.Size = New System.Drawing.Size(68, 13)
        Me.LabelMaxCount.TabIndex = 65
        Me.LabelMaxCount.Text = "Max solutions"
        '
        'NumericUpDownCount
        '
        Me.NumericUpDownCount.Location = New System.Drawing.Point(103, 425)
        Me.NumericUpDownCount.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.NumericUpDownCount.Name = "NumericUpDownCount"
        Me.NumericUpDownCount.Size = New System.Drawing.Size(53, 20)
        Me.NumericUpDownCount.TabIndex = 7
        Me.NumericUpDownCount.Value = New Decimal(New Integer() {1, 0, 0, 0})
        '
        'FormFindNearest
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(386, 526)
        Me.Controls.Add(Me.NumericUpDownCount)
        Me.Controls.Add(Me.LabelMaxCount)
        Me.Controls.Add(Me.CheckBoxUseSelection)
        Me.Controls.Add(Me.CheckBoxKeepResults)
        Me.Controls.Add(Me.TextBoxName)
        Me.Controls.Add(Me.ButtonPick)
        Me.Controls.Add(Me.LabelTarget)
        Me.Controls.Add(Me.ButtonCancel)
        Me.Controls.Add(Me.ButtonRun)
        Me.Controls.Add(Me.TabsMain)
        Me.Controls.Add(Me.LabelNoteRoute)
        Me.Controls.Add(Me.LabelNoteSearch)
        Me.Controls.Add(Me.LabelNoteCost)
        Me.Controls.Add(Me.LabelRadius)
        Me.Controls.Add(Me.TextBoxRadius)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "FormFindNearest"
        Me.Text = "Copy route costs from data to location of nearest network item"
        Me.TabsMain.ResumeLayout(False)
        Me.TabPageExpression.ResumeLayout(False)
        Me.TabPageExpression.PerformLayout()
        Me.TabPageOsrm.ResumeLayout(False)
        Me.TabPageValhalla.ResumeLayout(False)
        CType(Me.NumericUpDownCount, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents LabelNoteRoute As System.Windows.Forms.Label
    Friend WithEvents LabelNoteSearch As System.Windows.Forms.Label
    Friend WithEvents LabelNoteCost As System.Windows.Forms.Label
    Friend WithEvents LabelRadius As System.Windows.Forms.Label
    Friend WithEvents TextBoxRadius As System.Windows.Forms.TextBox
    Friend WithEvents TabsMain As System.Windows.Forms.TabControl
    Friend WithEvents TabPageExpression As System.Windows.Forms.TabPage
    Friend WithEvents TextBoxNetworkOverlay As System.Windows.Forms.TextBox
    Friend WithEvents ButtonBrowseNetworkOverlay As System.Windows.Forms.Button
    Friend WithEvents LabelNetworkOverlay As System.Windows.Forms.Label
    Friend WithEvents LabelSpatialFilter As System.Windows.Forms.Label
    Friend WithEvents ComboBoxSpatialFilter As System.Windows.Forms.ComboBox
    Friend WithEvents TreeViewExpressions As System.Windows.Forms.TreeView
    Friend WithEvents CheckBoxOneWay As System.Windows.Forms.CheckBox
    Friend WithEvents TextBoxTolerance As System.Windows.Forms.TextBox
    Friend WithEvents LabelTolerance As System.Windows.Forms.Label
    Friend WithEvents TabPageOsrm As System.Windows.Forms.TabPage
    Friend WithEvents ListBoxOsrm As System.Windows.Forms.ListBox
    Friend WithEvents TabPageValhalla As System.Windows.Forms.TabPage
    Friend WithEvents ListBoxValhalla As System.Windows.Forms.ListBox
    Friend WithEvents ButtonCancel As System.Windows.Forms.Button
    Friend WithEvents ButtonRun As System.Windows.Forms.Button
    Friend WithEvents TextBoxName As System.Windows.Forms.TextBox
    Friend WithEvents ButtonPick As System.Windows.Forms.Button
    Friend WithEvents LabelTarget As System.Windows.Forms.Label
    Friend WithEvents CheckBoxKeepResults As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBoxUseSelection As System.Windows.Forms.CheckBox
    Friend WithEvents LabelMaxCount As System.Windows.Forms.Label
    Friend WithEvents NumericUpDownCount As System.Windows.Forms.NumericUpDown
End Class
