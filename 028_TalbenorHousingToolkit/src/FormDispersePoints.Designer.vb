<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class FormDispersePoints
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()>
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
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FormDispersePoints))
        Me.Wizard = New AeroWizard.WizardControl()
        Me.SelectionPage = New AeroWizard.WizardPage()
        Me.SelectionGroup = New System.Windows.Forms.GroupBox()
        Me.SelectionPanel = New System.Windows.Forms.Panel()
        Me.SelectionMessageLabel = New System.Windows.Forms.Label()
        Me.SelectionIconLabel = New System.Windows.Forms.Label()
        Me.SelectionPathBox = New System.Windows.Forms.TextBox()
        Me.SelectionBrowseButton = New System.Windows.Forms.Button()
        Me.SelectionPromptLabel = New System.Windows.Forms.Label()
        Me.OverlayPage = New AeroWizard.WizardPage()
        Me.OverlayGroup = New System.Windows.Forms.GroupBox()
        Me.OverlayPanel = New System.Windows.Forms.Panel()
        Me.OverlayMessageLabel = New System.Windows.Forms.Label()
        Me.OverlayIconLabel = New System.Windows.Forms.Label()
        Me.OverlayPathBox = New System.Windows.Forms.TextBox()
        Me.OverlayBrowseButton = New System.Windows.Forms.Button()
        Me.OverlayPromptLabel = New System.Windows.Forms.Label()
        Me.SpacingPage = New AeroWizard.WizardPage()
        Me.SpacingOptionCheck = New System.Windows.Forms.CheckBox()
        Me.SpacingUnitLabelX = New System.Windows.Forms.Label()
        Me.SpacingUnitLabelY = New System.Windows.Forms.Label()
        Me.SpacingMinimumLabel = New System.Windows.Forms.Label()
        Me.DeclutterDistanceBox = New System.Windows.Forms.NumericUpDown()
        Me.SpacingStepLabel = New System.Windows.Forms.Label()
        Me.SpacingModeLabel = New System.Windows.Forms.Label()
        Me.KeepSpacingRadio = New System.Windows.Forms.RadioButton()
        Me.ApplySpacingRadio = New System.Windows.Forms.RadioButton()
        Me.SpacingRangeLabel = New System.Windows.Forms.Label()
        Me.GridSpacingBox = New System.Windows.Forms.NumericUpDown()
        Me.RingSpacingBox = New System.Windows.Forms.NumericUpDown()
        Me.SpacingMaximumLabel = New System.Windows.Forms.Label()
        Me.SpacingHeadingLabel = New System.Windows.Forms.Label()
        Me.FinishPage = New AeroWizard.WizardPage()
        Me.UseOverlayRadio = New System.Windows.Forms.RadioButton()
        Me.OverlayLayerLabel = New System.Windows.Forms.Label()
        Me.OverlayFieldLabel = New System.Windows.Forms.Label()
        Me.YFieldBox = New System.Windows.Forms.ComboBox()
        Me.XFieldBox = New System.Windows.Forms.ComboBox()
        Me.UseLayerRadio = New System.Windows.Forms.RadioButton()
        Me.CreateNewRadio = New System.Windows.Forms.RadioButton()
        CType(Me.Wizard, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SelectionPage.SuspendLayout()
        Me.SelectionGroup.SuspendLayout()
        Me.SelectionPanel.SuspendLayout()
        Me.OverlayPage.SuspendLayout()
        Me.OverlayGroup.SuspendLayout()
        Me.OverlayPanel.SuspendLayout()
        Me.SpacingPage.SuspendLayout()
        CType(Me.DeclutterDistanceBox, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GridSpacingBox, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.RingSpacingBox, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.FinishPage.SuspendLayout()
        Me.SuspendLayout()
        '
        'Wizard
        '
        Me.Wizard.FinishButtonText = "OK"
        Me.Wizard.Location = New System.Drawing.Point(0, 0)
        Me.Wizard.Name = "Wizard"
        Me.Wizard.Pages.Add(Me.SelectionPage)
        Me.Wizard.Pages.Add(Me.OverlayPage)
        Me.Wizard.Pages.Add(Me.SpacingPage)
        Me.Wizard.Pages.Add(Me.FinishPage)
        Me.Wizard.Size = New System.Drawing.Size(357, 339)
        Me.Wizard.TabIndex = 0
        Me.Wizard.TitleIcon = CType(resources.GetObject("WizardControl1.TitleIcon"), System.Drawing.Icon)
        '
        'SelectionPage
        '
        Me.SelectionPage.Controls.Add(Me.SelectionGroup)
        Me.SelectionPage.Name = "SelectionPage"
        Me.SelectionPage.Size = New System.Drawing.Size(310, 185)
        Me.SelectionPage.TabIndex = 0
        Me.SelectionPage.Text = "WizardPage1"
        '
        'SelectionGroup
        '
        Me.SelectionGroup.Controls.Add(Me.SelectionPanel)
        Me.SelectionGroup.Controls.Add(Me.SelectionPathBox)
        Me.SelectionGroup.Controls.Add(Me.SelectionBrowseButton)
        Me.SelectionGroup.Controls.Add(Me.SelectionPromptLabel)
        Me.SelectionGroup.Location = New System.Drawing.Point(3, 3)
        Me.SelectionGroup.Name = "SelectionGroup"
        Me.SelectionGroup.Size = New System.Drawing.Size(304, 135)
        Me.SelectionGroup.TabIndex = 1
        Me.SelectionGroup.TabStop = False
        Me.SelectionGroup.Text = "Disperse All Points In Overlay"
        '
        'SelectionPanel
        '
        Me.SelectionPanel.Controls.Add(Me.SelectionMessageLabel)
        Me.SelectionPanel.Controls.Add(Me.SelectionIconLabel)
        Me.SelectionPanel.Location = New System.Drawing.Point(13, 57)
        Me.SelectionPanel.Name = "SelectionPanel"
        Me.SelectionPanel.Size = New System.Drawing.Size(281, 64)
        Me.SelectionPanel.TabIndex = 55
        Me.SelectionPanel.Visible = False
        '
        'SelectionMessageLabel
        '
        Me.SelectionMessageLabel.AutoSize = True
        Me.SelectionMessageLabel.Location = New System.Drawing.Point(40, 4)
        Me.SelectionMessageLabel.MaximumSize = New System.Drawing.Size(220, 0)
        Me.SelectionMessageLabel.Name = "SelectionMessageLabel"
        Me.SelectionMessageLabel.Size = New System.Drawing.Size(211, 45)
        Me.SelectionMessageLabel.TabIndex = 1
        Me.SelectionMessageLabel.Text = "Click 'Disperse All' to disperse all points everywhere in the active overlay to a" &
    "n even distribution."
        '
        'SelectionIconLabel
        '
        Me.SelectionIconLabel.Image = CType(ResourceHelper.GetBitmap01(), System.Drawing.Image)
        Me.SelectionIconLabel.Location = New System.Drawing.Point(3, 4)
        Me.SelectionIconLabel.Name = "SelectionIconLabel"
        Me.SelectionIconLabel.Size = New System.Drawing.Size(36, 36)
        Me.SelectionIconLabel.TabIndex = 0
        '
        'SelectionPathBox
        '
        Me.SelectionPathBox.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.SelectionPathBox.Location = New System.Drawing.Point(56, 23)
        Me.SelectionPathBox.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.SelectionPathBox.Name = "SelectionPathBox"
        Me.SelectionPathBox.Size = New System.Drawing.Size(206, 20)
        Me.SelectionPathBox.TabIndex = 54
        '
        'SelectionBrowseButton
        '
        Me.SelectionBrowseButton.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.SelectionBrowseButton.Location = New System.Drawing.Point(268, 20)
        Me.SelectionBrowseButton.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.SelectionBrowseButton.Name = "SelectionBrowseButton"
        Me.SelectionBrowseButton.Size = New System.Drawing.Size(27, 24)
        Me.SelectionBrowseButton.TabIndex = 53
        Me.SelectionBrowseButton.Text = "…"
        Me.SelectionBrowseButton.UseVisualStyleBackColor = True
        '
        'SelectionPromptLabel
        '
        Me.SelectionPromptLabel.AutoSize = True
        Me.SelectionPromptLabel.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.SelectionPromptLabel.Location = New System.Drawing.Point(4, 26)
        Me.SelectionPromptLabel.Name = "SelectionPromptLabel"
        Me.SelectionPromptLabel.Size = New System.Drawing.Size(46, 13)
        Me.SelectionPromptLabel.TabIndex = 52
        Me.SelectionPromptLabel.Text = "Disperse"
        '
        'OverlayPage
        '
        Me.OverlayPage.Controls.Add(Me.OverlayGroup)
        Me.OverlayPage.Name = "OverlayPage"
        Me.OverlayPage.Size = New System.Drawing.Size(310, 185)
        Me.OverlayPage.TabIndex = 1
        Me.OverlayPage.Text = "WizardPage2"
        '
        'OverlayGroup
        '
        Me.OverlayGroup.Controls.Add(Me.OverlayPanel)
        Me.OverlayGroup.Controls.Add(Me.OverlayPathBox)
        Me.OverlayGroup.Controls.Add(Me.OverlayBrowseButton)
        Me.OverlayGroup.Controls.Add(Me.OverlayPromptLabel)
        Me.OverlayGroup.Location = New System.Drawing.Point(3, 3)
        Me.OverlayGroup.Name = "OverlayGroup"
        Me.OverlayGroup.Size = New System.Drawing.Size(304, 135)
        Me.OverlayGroup.TabIndex = 2
        Me.OverlayGroup.TabStop = False
        Me.OverlayGroup.Text = "Point Grid Selection"
        '
        'OverlayPanel
        '
        Me.OverlayPanel.Controls.Add(Me.OverlayMessageLabel)
        Me.OverlayPanel.Controls.Add(Me.OverlayIconLabel)
        Me.OverlayPanel.Location = New System.Drawing.Point(13, 57)
        Me.OverlayPanel.Name = "OverlayPanel"
        Me.OverlayPanel.Size = New System.Drawing.Size(281, 64)
        Me.OverlayPanel.TabIndex = 55
        Me.OverlayPanel.Visible = False
        '
        'OverlayMessageLabel
        '
        Me.OverlayMessageLabel.AutoSize = True
        Me.OverlayMessageLabel.Location = New System.Drawing.Point(40, 4)
        Me.OverlayMessageLabel.MaximumSize = New System.Drawing.Size(220, 0)
        Me.OverlayMessageLabel.Name = "OverlayMessageLabel"
        Me.OverlayMessageLabel.Size = New System.Drawing.Size(211, 45)
        Me.OverlayMessageLabel.TabIndex = 1
        Me.OverlayMessageLabel.Text = "Click 'Input Overlay' to select the overlay containing the point grid."
        '
        'OverlayIconLabel
        '
        Me.OverlayIconLabel.Image = CType(ResourceHelper.GetBitmap01(), System.Drawing.Image)
        Me.OverlayIconLabel.Location = New System.Drawing.Point(3, 4)
        Me.OverlayIconLabel.Name = "OverlayIconLabel"
        Me.OverlayIconLabel.Size = New System.Drawing.Size(36, 36)
        Me.OverlayIconLabel.TabIndex = 0
        '
        'OverlayPathBox
        '
        Me.OverlayPathBox.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.OverlayPathBox.Location = New System.Drawing.Point(56, 23)
        Me.OverlayPathBox.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.OverlayPathBox.Name = "OverlayPathBox"
        Me.OverlayPathBox.Size = New System.Drawing.Size(206, 20)
        Me.OverlayPathBox.TabIndex = 54
        '
        'OverlayBrowseButton
        '
        Me.OverlayBrowseButton.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.OverlayBrowseButton.Location = New System.Drawing.Point(268, 20)
        Me.OverlayBrowseButton.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.OverlayBrowseButton.Name = "OverlayBrowseButton"
        Me.OverlayBrowseButton.Size = New System.Drawing.Size(27, 24)
        Me.OverlayBrowseButton.TabIndex = 53
        Me.OverlayBrowseButton.Text = "…"
        Me.OverlayBrowseButton.UseVisualStyleBackColor = True
        '
        'OverlayPromptLabel
        '
        Me.OverlayPromptLabel.AutoSize = True
        Me.OverlayPromptLabel.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.OverlayPromptLabel.Location = New System.Drawing.Point(4, 26)
        Me.OverlayPromptLabel.Name = "OverlayPromptLabel"
        Me.OverlayPromptLabel.Size = New System.Drawing.Size(46, 13)
        Me.OverlayPromptLabel.TabIndex = 52
        Me.OverlayPromptLabel.Text = "Disperse"
        '
        'SpacingPage
        '
        Me.SpacingPage.Controls.Add(Me.SpacingOptionCheck)
        Me.SpacingPage.Controls.Add(Me.SpacingUnitLabelX)
        Me.SpacingPage.Controls.Add(Me.SpacingUnitLabelY)
        Me.SpacingPage.Controls.Add(Me.SpacingMinimumLabel)
        Me.SpacingPage.Controls.Add(Me.DeclutterDistanceBox)
        Me.SpacingPage.Controls.Add(Me.SpacingStepLabel)
        Me.SpacingPage.Controls.Add(Me.SpacingModeLabel)
        Me.SpacingPage.Controls.Add(Me.KeepSpacingRadio)
        Me.SpacingPage.Controls.Add(Me.ApplySpacingRadio)
        Me.SpacingPage.Controls.Add(Me.SpacingRangeLabel)
        Me.SpacingPage.Controls.Add(Me.GridSpacingBox)
        Me.SpacingPage.Controls.Add(Me.RingSpacingBox)
        Me.SpacingPage.Controls.Add(Me.SpacingMaximumLabel)
        Me.SpacingPage.Controls.Add(Me.SpacingHeadingLabel)
        Me.SpacingPage.Name = "SpacingPage"
        Me.SpacingPage.Size = New System.Drawing.Size(310, 185)
        Me.SpacingPage.TabIndex = 2
        Me.SpacingPage.Text = "WizardPage3"
        '
        'SpacingOptionCheck
        '
        Me.SpacingOptionCheck.AutoSize = True
        Me.SpacingOptionCheck.Location = New System.Drawing.Point(40, 157)
        Me.SpacingOptionCheck.Name = "SpacingOptionCheck"
        Me.SpacingOptionCheck.Size = New System.Drawing.Size(259, 19)
        Me.SpacingOptionCheck.TabIndex = 29
        Me.SpacingOptionCheck.Text = "Threshold Locus going from 1-Nth item radius"
        Me.SpacingOptionCheck.UseVisualStyleBackColor = True
        '
        'SpacingUnitLabelX
        '
        Me.SpacingUnitLabelX.AutoSize = True
        Me.SpacingUnitLabelX.Location = New System.Drawing.Point(156, 127)
        Me.SpacingUnitLabelX.Name = "SpacingUnitLabelX"
        Me.SpacingUnitLabelX.Size = New System.Drawing.Size(43, 15)
        Me.SpacingUnitLabelX.TabIndex = 28
        Me.SpacingUnitLabelX.Text = "Label1"
        Me.SpacingUnitLabelX.Visible = False
        '
        'SpacingUnitLabelY
        '
        Me.SpacingUnitLabelY.AutoSize = True
        Me.SpacingUnitLabelY.Location = New System.Drawing.Point(156, 101)
        Me.SpacingUnitLabelY.Name = "SpacingUnitLabelY"
        Me.SpacingUnitLabelY.Size = New System.Drawing.Size(43, 15)
        Me.SpacingUnitLabelY.TabIndex = 27
        Me.SpacingUnitLabelY.Text = "Label1"
        Me.SpacingUnitLabelY.Visible = False
        '
        'SpacingMinimumLabel
        '
        Me.SpacingMinimumLabel.AutoSize = True
        Me.SpacingMinimumLabel.Location = New System.Drawing.Point(37, 127)
        Me.SpacingMinimumLabel.Name = "SpacingMinimumLabel"
        Me.SpacingMinimumLabel.Size = New System.Drawing.Size(45, 15)
        Me.SpacingMinimumLabel.TabIndex = 26
        Me.SpacingMinimumLabel.Text = "Layer 1"
        Me.SpacingMinimumLabel.Visible = False
        '
        'DeclutterDistanceBox
        '
        Me.DeclutterDistanceBox.DecimalPlaces = 1
        Me.DeclutterDistanceBox.Increment = New Decimal(New Integer() {1, 0, 0, 65536})
        Me.DeclutterDistanceBox.Location = New System.Drawing.Point(89, 125)
        Me.DeclutterDistanceBox.Maximum = New Decimal(New Integer() {50, 0, 0, 0})
        Me.DeclutterDistanceBox.Name = "SpacingStepBox"
        Me.DeclutterDistanceBox.Size = New System.Drawing.Size(61, 23)
        Me.DeclutterDistanceBox.TabIndex = 25
        Me.DeclutterDistanceBox.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.DeclutterDistanceBox.Value = New Decimal(New Integer() {1, 0, 0, 0})
        Me.DeclutterDistanceBox.Visible = False
        '
        'SpacingStepLabel
        '
        Me.SpacingStepLabel.AutoSize = True
        Me.SpacingStepLabel.Location = New System.Drawing.Point(37, 101)
        Me.SpacingStepLabel.Name = "SpacingStepLabel"
        Me.SpacingStepLabel.Size = New System.Drawing.Size(49, 15)
        Me.SpacingStepLabel.TabIndex = 24
        Me.SpacingStepLabel.Text = "Grain (m)"
        Me.SpacingStepLabel.Visible = False
        '
        'SpacingModeLabel
        '
        Me.SpacingModeLabel.AutoSize = True
        Me.SpacingModeLabel.Location = New System.Drawing.Point(34, 33)
        Me.SpacingModeLabel.Name = "SpacingModeLabel"
        Me.SpacingModeLabel.Size = New System.Drawing.Size(42, 15)
        Me.SpacingModeLabel.TabIndex = 23
        Me.SpacingModeLabel.Text = "Spacing"
        '
        'KeepSpacingRadio
        '
        Me.KeepSpacingRadio.AutoSize = True
        Me.KeepSpacingRadio.Location = New System.Drawing.Point(11, 6)
        Me.KeepSpacingRadio.Name = "KeepSpacingRadio"
        Me.KeepSpacingRadio.Size = New System.Drawing.Size(103, 19)
        Me.KeepSpacingRadio.TabIndex = 22
        Me.KeepSpacingRadio.TabStop = True
        Me.KeepSpacingRadio.Text = "Scatter Points"
        Me.KeepSpacingRadio.UseVisualStyleBackColor = True
        Me.KeepSpacingRadio.Visible = False
        '
        'ApplySpacingRadio
        '
        Me.ApplySpacingRadio.AutoSize = True
        Me.ApplySpacingRadio.Location = New System.Drawing.Point(11, 72)
        Me.ApplySpacingRadio.Name = "ApplySpacingRadio"
        Me.ApplySpacingRadio.Size = New System.Drawing.Size(96, 19)
        Me.ApplySpacingRadio.TabIndex = 21
        Me.ApplySpacingRadio.TabStop = True
        Me.ApplySpacingRadio.Text = "Locus Points"
        Me.ApplySpacingRadio.UseVisualStyleBackColor = True
        Me.ApplySpacingRadio.Visible = False
        '
        'SpacingRangeLabel
        '
        Me.SpacingRangeLabel.AutoSize = True
        Me.SpacingRangeLabel.Location = New System.Drawing.Point(31, 72)
        Me.SpacingRangeLabel.Name = "SpacingRangeLabel"
        Me.SpacingRangeLabel.Size = New System.Drawing.Size(78, 15)
        Me.SpacingRangeLabel.TabIndex = 20
        Me.SpacingRangeLabel.Text = "Locus Points"
        Me.SpacingRangeLabel.Visible = False
        '
        'GridSpacingBox
        '
        Me.GridSpacingBox.DecimalPlaces = 1
        Me.GridSpacingBox.Increment = New Decimal(New Integer() {1, 0, 0, 65536})
        Me.GridSpacingBox.Location = New System.Drawing.Point(89, 99)
        Me.GridSpacingBox.Minimum = New Decimal(New Integer() {5, 0, 0, 65536})
        Me.GridSpacingBox.Name = "SpacingMinimumBox"
        Me.GridSpacingBox.Size = New System.Drawing.Size(61, 23)
        Me.GridSpacingBox.TabIndex = 19
        Me.GridSpacingBox.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.GridSpacingBox.Value = New Decimal(New Integer() {3, 0, 0, 0})
        Me.GridSpacingBox.Visible = False
        '
        'RingSpacingBox
        '
        Me.RingSpacingBox.Location = New System.Drawing.Point(89, 31)
        Me.RingSpacingBox.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.RingSpacingBox.Name = "SpacingMaximumBox"
        Me.RingSpacingBox.Size = New System.Drawing.Size(61, 23)
        Me.RingSpacingBox.TabIndex = 18
        Me.RingSpacingBox.TabStop = False
        Me.RingSpacingBox.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.RingSpacingBox.Value = New Decimal(New Integer() {3, 0, 0, 0})
        '
        'SpacingMaximumLabel
        '
        Me.SpacingMaximumLabel.AutoSize = True
        Me.SpacingMaximumLabel.Location = New System.Drawing.Point(156, 33)
        Me.SpacingMaximumLabel.Name = "SpacingMaximumLabel"
        Me.SpacingMaximumLabel.Size = New System.Drawing.Size(43, 15)
        Me.SpacingMaximumLabel.TabIndex = 17
        Me.SpacingMaximumLabel.Text = "Label1"
        '
        'SpacingHeadingLabel
        '
        Me.SpacingHeadingLabel.AutoSize = True
        Me.SpacingHeadingLabel.Location = New System.Drawing.Point(31, 6)
        Me.SpacingHeadingLabel.Name = "SpacingHeadingLabel"
        Me.SpacingHeadingLabel.Size = New System.Drawing.Size(85, 15)
        Me.SpacingHeadingLabel.TabIndex = 16
        Me.SpacingHeadingLabel.Text = "Scatter Points"
        '
        'FinishPage
        '
        Me.FinishPage.Controls.Add(Me.UseOverlayRadio)
        Me.FinishPage.Controls.Add(Me.OverlayLayerLabel)
        Me.FinishPage.Controls.Add(Me.OverlayFieldLabel)
        Me.FinishPage.Controls.Add(Me.YFieldBox)
        Me.FinishPage.Controls.Add(Me.XFieldBox)
        Me.FinishPage.Controls.Add(Me.UseLayerRadio)
        Me.FinishPage.Controls.Add(Me.CreateNewRadio)
        Me.FinishPage.IsFinishPage = True
        Me.FinishPage.Name = "FinishPage"
        Me.FinishPage.Size = New System.Drawing.Size(310, 185)
        Me.FinishPage.TabIndex = 3
        Me.FinishPage.Text = "WizardPage4"
        '
        'UseOverlayRadio
        '
        Me.UseOverlayRadio.AutoSize = True
        Me.UseOverlayRadio.Location = New System.Drawing.Point(34, 56)
        Me.UseOverlayRadio.Name = "UseOverlayRadio"
        Me.UseOverlayRadio.Size = New System.Drawing.Size(242, 19)
        Me.UseOverlayRadio.TabIndex = 7
        Me.UseOverlayRadio.TabStop = True
        Me.UseOverlayRadio.Text = "Growing grid pattern from centroid of overlay"
        Me.UseOverlayRadio.UseVisualStyleBackColor = True
        '
        'OverlayLayerLabel
        '
        Me.OverlayLayerLabel.AutoSize = True
        Me.OverlayLayerLabel.Enabled = False
        Me.OverlayLayerLabel.Location = New System.Drawing.Point(57, 144)
        Me.OverlayLayerLabel.Name = "OverlayLayerLabel"
        Me.OverlayLayerLabel.Size = New System.Drawing.Size(58, 15)
        Me.OverlayLayerLabel.TabIndex = 11
        Me.OverlayLayerLabel.Text = "Schema:"
        '
        'OverlayFieldLabel
        '
        Me.OverlayFieldLabel.AutoSize = True
        Me.OverlayFieldLabel.Enabled = False
        Me.OverlayFieldLabel.Location = New System.Drawing.Point(57, 115)
        Me.OverlayFieldLabel.Name = "OverlayFieldLabel"
        Me.OverlayFieldLabel.Size = New System.Drawing.Size(58, 15)
        Me.OverlayFieldLabel.TabIndex = 9
        Me.OverlayFieldLabel.Text = "Overlay: "
        '
        'YFieldBox
        '
        Me.YFieldBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.YFieldBox.Enabled = False
        Me.YFieldBox.FormattingEnabled = True
        Me.YFieldBox.Location = New System.Drawing.Point(121, 141)
        Me.YFieldBox.Name = "YFieldBox"
        Me.YFieldBox.Size = New System.Drawing.Size(121, 23)
        Me.YFieldBox.TabIndex = 12
        '
        'XFieldBox
        '
        Me.XFieldBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.XFieldBox.Enabled = False
        Me.XFieldBox.FormattingEnabled = True
        Me.XFieldBox.Location = New System.Drawing.Point(121, 112)
        Me.XFieldBox.Name = "XFieldBox"
        Me.XFieldBox.Size = New System.Drawing.Size(121, 23)
        Me.XFieldBox.TabIndex = 10
        '
        'UseLayerRadio
        '
        Me.UseLayerRadio.AutoSize = True
        Me.UseLayerRadio.Location = New System.Drawing.Point(34, 89)
        Me.UseLayerRadio.Name = "UseLayerRadio"
        Me.UseLayerRadio.Size = New System.Drawing.Size(243, 19)
        Me.UseLayerRadio.TabIndex = 8
        Me.UseLayerRadio.TabStop = True
        Me.UseLayerRadio.Text = "Populate an overlay/schema in this toolbar"
        Me.UseLayerRadio.UseVisualStyleBackColor = True
        '
        'CreateNewRadio
        '
        Me.CreateNewRadio.AutoSize = True
        Me.CreateNewRadio.Location = New System.Drawing.Point(34, 23)
        Me.CreateNewRadio.Name = "CreateNewRadio"
        Me.CreateNewRadio.Size = New System.Drawing.Size(228, 19)
        Me.CreateNewRadio.TabIndex = 6
        Me.CreateNewRadio.TabStop = True
        Me.CreateNewRadio.Text = "Create a new overlay in this drawing"
        Me.CreateNewRadio.UseVisualStyleBackColor = True
        '
        'FormDispersePoints
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(357, 339)
        Me.Controls.Add(Me.Wizard)
        Me.Name = "FormDispersePoints"
        Me.Text = "FormDispersePoints"
        CType(Me.Wizard, System.ComponentModel.ISupportInitialize).EndInit()
        Me.SelectionPage.ResumeLayout(False)
        Me.SelectionGroup.ResumeLayout(False)
        Me.SelectionGroup.PerformLayout()
        Me.SelectionPanel.ResumeLayout(False)
        Me.SelectionPanel.PerformLayout()
        Me.OverlayPage.ResumeLayout(False)
        Me.OverlayGroup.ResumeLayout(False)
        Me.OverlayGroup.PerformLayout()
        Me.OverlayPanel.ResumeLayout(False)
        Me.OverlayPanel.PerformLayout()
        Me.SpacingPage.ResumeLayout(False)
        Me.SpacingPage.PerformLayout()
        CType(Me.DeclutterDistanceBox, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GridSpacingBox, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.RingSpacingBox, System.ComponentModel.ISupportInitialize).EndInit()
        Me.FinishPage.ResumeLayout(False)
        Me.FinishPage.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents Wizard As AeroWizard.WizardControl
    Friend WithEvents SelectionPage As AeroWizard.WizardPage
    Friend WithEvents OverlayPage As AeroWizard.WizardPage
    Friend WithEvents SpacingPage As AeroWizard.WizardPage
    Friend WithEvents FinishPage As AeroWizard.WizardPage
    Friend WithEvents SelectionGroup As System.Windows.Forms.GroupBox
    Friend WithEvents SelectionPanel As System.Windows.Forms.Panel
    Friend WithEvents SelectionPathBox As System.Windows.Forms.TextBox
    Friend WithEvents SelectionBrowseButton As System.Windows.Forms.Button
    Friend WithEvents SelectionPromptLabel As System.Windows.Forms.Label
    Friend WithEvents SelectionMessageLabel As System.Windows.Forms.Label
    Friend WithEvents SelectionIconLabel As System.Windows.Forms.Label
    Friend WithEvents OverlayGroup As System.Windows.Forms.GroupBox
    Friend WithEvents OverlayPanel As System.Windows.Forms.Panel
    Friend WithEvents OverlayMessageLabel As System.Windows.Forms.Label
    Friend WithEvents OverlayIconLabel As System.Windows.Forms.Label
    Friend WithEvents OverlayPathBox As System.Windows.Forms.TextBox
    Friend WithEvents OverlayBrowseButton As System.Windows.Forms.Button
    Friend WithEvents OverlayPromptLabel As System.Windows.Forms.Label
    Friend WithEvents SpacingOptionCheck As System.Windows.Forms.CheckBox
    Friend WithEvents SpacingUnitLabelX As System.Windows.Forms.Label
    Friend WithEvents SpacingUnitLabelY As System.Windows.Forms.Label
    Friend WithEvents SpacingMinimumLabel As System.Windows.Forms.Label
    Friend WithEvents DeclutterDistanceBox As System.Windows.Forms.NumericUpDown
    Friend WithEvents SpacingStepLabel As System.Windows.Forms.Label
    Friend WithEvents SpacingModeLabel As System.Windows.Forms.Label
    Friend WithEvents KeepSpacingRadio As System.Windows.Forms.RadioButton
    Friend WithEvents ApplySpacingRadio As System.Windows.Forms.RadioButton
    Friend WithEvents SpacingRangeLabel As System.Windows.Forms.Label
    Friend WithEvents GridSpacingBox As System.Windows.Forms.NumericUpDown
    Friend WithEvents RingSpacingBox As System.Windows.Forms.NumericUpDown
    Friend WithEvents SpacingMaximumLabel As System.Windows.Forms.Label
    Friend WithEvents SpacingHeadingLabel As System.Windows.Forms.Label
    Friend WithEvents UseOverlayRadio As System.Windows.Forms.RadioButton
    Friend WithEvents OverlayLayerLabel As System.Windows.Forms.Label
    Friend WithEvents OverlayFieldLabel As System.Windows.Forms.Label
    Friend WithEvents YFieldBox As System.Windows.Forms.ComboBox
    Friend WithEvents XFieldBox As System.Windows.Forms.ComboBox
    Friend WithEvents UseLayerRadio As System.Windows.Forms.RadioButton
    Friend WithEvents CreateNewRadio As System.Windows.Forms.RadioButton
End Class
