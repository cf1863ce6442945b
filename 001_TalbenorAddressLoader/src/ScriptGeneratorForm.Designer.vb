Partial NotInheritable Class ScriptGeneratorForm
    Inherits System.Windows.Forms.Form

    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        _components = New System.ComponentModel.Container()
        Dim ListViewItem1 As System.Windows.Forms.ListViewItem = New System.Windows.Forms.ListViewItem(ResourceStrings.GetString(1018763229), 1)
        Dim ListViewItem2 As System.Windows.Forms.ListViewItem = New System.Windows.Forms.ListViewItem(ResourceStrings.GetString(1018763214), 0)
        Dim ListViewItem3 As System.Windows.Forms.ListViewItem = New System.Windows.Forms.ListViewItem(ResourceStrings.GetString(1018763256), 2)
        Dim ListViewItem4 As System.Windows.Forms.ListViewItem = New System.Windows.Forms.ListViewItem(ResourceStrings.GetString(1018763167), 3)
        Dim ListViewItem5 As System.Windows.Forms.ListViewItem = New System.Windows.Forms.ListViewItem(ResourceStrings.GetString(1018763187), 4)
        Dim ListViewItem6 As System.Windows.Forms.ListViewItem = New System.Windows.Forms.ListViewItem(ResourceStrings.GetString(1018763173), 5)
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ScriptGeneratorForm))
        WizardControlOne = New AeroWizard.WizardControl()
        PageOne = New AeroWizard.WizardPage()
        GroupBoxOne = New System.Windows.Forms.GroupBox()
        GetButtonOne = New System.Windows.Forms.Button()
        GetTextBoxOne = New System.Windows.Forms.TextBox()
        RadioOne = New System.Windows.Forms.RadioButton()
        GetRadioTwo = New System.Windows.Forms.RadioButton()
        GetTextBoxTwo = New System.Windows.Forms.TextBox()
        LabelOne = New System.Windows.Forms.Label()
        GetButtonTwo = New System.Windows.Forms.Button()
        GetPageTwo = New AeroWizard.WizardPage()
        LabelFifteen = New System.Windows.Forms.Label()
        GetLabelTwo = New System.Windows.Forms.Label()
        CheckedListBoxOne = New System.Windows.Forms.CheckedListBox()
        GetRadioThree = New System.Windows.Forms.RadioButton()
        GetRadioFour = New System.Windows.Forms.RadioButton()
        GetPageThree = New AeroWizard.WizardPage()
        GetGroupBoxTwo = New System.Windows.Forms.GroupBox()
        GetTextBoxThree = New System.Windows.Forms.TextBox()
        GetLabelThree = New System.Windows.Forms.Label()
        GetListViewOne = New System.Windows.Forms.ListView()
        GetImageListOne = New System.Windows.Forms.ImageList(_components)
        PageFour = New AeroWizard.WizardPage()
        GetPanelOne = New System.Windows.Forms.Panel()
        GetLabelEleven = New System.Windows.Forms.Label()
        GetLabelTen = New System.Windows.Forms.Label()
        GetLabelFour = New System.Windows.Forms.Label()
        GetLabelFive = New System.Windows.Forms.Label()
        GetTextBoxFour = New System.Windows.Forms.TextBox()
        ComboBoxOne = New System.Windows.Forms.ComboBox()
        GetTextBoxFive = New System.Windows.Forms.TextBox()
        GetCheckBoxOne = New System.Windows.Forms.CheckBox()
        GetLabelSix = New System.Windows.Forms.Label()
        GetLabelSeven = New System.Windows.Forms.Label()
        GetTextBoxSix = New System.Windows.Forms.TextBox()
        GetTextBoxSeven = New System.Windows.Forms.TextBox()
        GetLabelEight = New System.Windows.Forms.Label()
        GetLabelNine = New System.Windows.Forms.Label()
        GetTextBoxEight = New System.Windows.Forms.TextBox()
        GetPageFive = New AeroWizard.WizardPage()
        CheckBoxSixteen = New System.Windows.Forms.CheckBox()
        ComboBoxEight = New System.Windows.Forms.ComboBox()
        LabelSeventeen = New System.Windows.Forms.Label()
        LabelEighteen = New System.Windows.Forms.Label()
        GetCheckBoxTwo = New System.Windows.Forms.CheckBox()
        GetLabelTwelve = New System.Windows.Forms.Label()
        GetButtonThree = New System.Windows.Forms.Button()
        GetListBoxOne = New System.Windows.Forms.ListBox()
        GetCheckBoxThree = New System.Windows.Forms.CheckBox()
        GetCheckBoxFour = New System.Windows.Forms.CheckBox()
        GetTextBoxNine = New System.Windows.Forms.TextBox()
        CheckBoxFive = New System.Windows.Forms.CheckBox()
        GetCheckBoxSix = New System.Windows.Forms.CheckBox()
        GetTextBoxTen = New System.Windows.Forms.TextBox()
        GetTextBoxEleven = New System.Windows.Forms.TextBox()
        GetCheckBoxSeven = New System.Windows.Forms.CheckBox()
        GetPageSix = New AeroWizard.WizardPage()
        LabelNineteen = New System.Windows.Forms.Label()
        GetPanelTwo = New System.Windows.Forms.Panel()
        GetLabelThirteen = New System.Windows.Forms.Label()
        GetLabelFourteen = New System.Windows.Forms.Label()
        ListBoxTwo = New System.Windows.Forms.ListBox()
        LabelSixteen = New System.Windows.Forms.Label()
        LabelTwenty = New System.Windows.Forms.Label()
        ProgressBarOne = New System.Windows.Forms.ProgressBar()
        GetPageSeven = New AeroWizard.WizardPage()
        PanelThree = New System.Windows.Forms.Panel()
        LabelTwentyOne = New System.Windows.Forms.Label()
        LabelTwentyTwo = New System.Windows.Forms.Label()
        TextBoxTwelve = New System.Windows.Forms.TextBox()
        LabelTwentyThree = New System.Windows.Forms.Label()
        LabelTwentyFour = New System.Windows.Forms.Label()
        ComboBoxTwo = New System.Windows.Forms.ComboBox()
        TextBoxThirteen = New System.Windows.Forms.TextBox()
        CheckBoxEight = New System.Windows.Forms.CheckBox()
        LabelTwentyFive = New System.Windows.Forms.Label()
        LabelTwentySix = New System.Windows.Forms.Label()
        TextBoxFourteen = New System.Windows.Forms.TextBox()
        GetPageEight = New AeroWizard.WizardPage()
        PanelFour = New System.Windows.Forms.Panel()
        LabelTwentySeven = New System.Windows.Forms.Label()
        LabelTwentyEight = New System.Windows.Forms.Label()
        CheckBoxNine = New System.Windows.Forms.CheckBox()
        LabelTwentyNine = New System.Windows.Forms.Label()
        CheckBoxTen = New System.Windows.Forms.CheckBox()
        LabelThirty = New System.Windows.Forms.Label()
        TextBoxSixteen = New System.Windows.Forms.TextBox()
        ComboBoxThree = New System.Windows.Forms.ComboBox()
        TextBoxTwenty = New System.Windows.Forms.TextBox()
        ButtonFour = New System.Windows.Forms.Button()
        LabelThirtyOne = New System.Windows.Forms.Label()
        ComboBoxFour = New System.Windows.Forms.ComboBox()
        LabelThirtyTwo = New System.Windows.Forms.Label()
        LabelThirtyThree = New System.Windows.Forms.Label()
        RadioFive = New System.Windows.Forms.RadioButton()
        ComboBoxFive = New System.Windows.Forms.ComboBox()
        RadioSix = New System.Windows.Forms.RadioButton()
        GetPageNine = New AeroWizard.WizardPage()
        ComboBoxSeven = New System.Windows.Forms.ComboBox()
        LabelThirtyFour = New System.Windows.Forms.Label()
        LabelThirtyFive = New System.Windows.Forms.Label()
        CheckBoxFourteen = New System.Windows.Forms.CheckBox()
        LabelThirtySix = New System.Windows.Forms.Label()
        CheckBoxEleven = New System.Windows.Forms.CheckBox()
        TextBoxTwentyThree = New System.Windows.Forms.TextBox()
        ComboBoxSix = New System.Windows.Forms.ComboBox()
        CheckBoxTwelve = New System.Windows.Forms.CheckBox()
        LabelThirtySeven = New System.Windows.Forms.Label()
        CheckBoxThirteen = New System.Windows.Forms.CheckBox()
        ToolTipOne = New System.Windows.Forms.ToolTip(_components)
        FolderBrowserDialogOne = New System.Windows.Forms.FolderBrowserDialog()
        OpenFileDialogOne = New System.Windows.Forms.OpenFileDialog()
        SaveFileDialogOne = New System.Windows.Forms.SaveFileDialog()
        CType(WizardControlOne, System.ComponentModel.ISupportInitialize).BeginInit
        PageOne.SuspendLayout
        GroupBoxOne.SuspendLayout
        GetPageTwo.SuspendLayout
        GetPageThree.SuspendLayout
        GetGroupBoxTwo.SuspendLayout
        PageFour.SuspendLayout
        GetPanelOne.SuspendLayout
        GetPageFive.SuspendLayout
        GetPageSix.SuspendLayout
        GetPanelTwo.SuspendLayout
        GetPageSeven.SuspendLayout
        PanelThree.SuspendLayout
        GetPageEight.SuspendLayout
        PanelFour.SuspendLayout
        GetPageNine.SuspendLayout
        SuspendLayout
        '
        'WizardControlOne
        '
        WizardControlOne.BackButtonToolTipText = ResourceStrings.GetString(1018761280)
        WizardControlOne.ClassicStyle = AeroWizard.WizardClassicStyle.Automatic
        WizardControlOne.Location = New System.Drawing.Point(0, 0)
        WizardControlOne.Name = ResourceStrings.GetString(1018761332)
        WizardControlOne.Pages.Add(PageOne)
        WizardControlOne.Pages.Add(GetPageTwo)
        WizardControlOne.Pages.Add(GetPageThree)
        WizardControlOne.Pages.Add(PageFour)
        WizardControlOne.Pages.Add(GetPageFive)
        WizardControlOne.Pages.Add(GetPageSix)
        WizardControlOne.Pages.Add(GetPageSeven)
        WizardControlOne.Pages.Add(GetPageEight)
        WizardControlOne.Pages.Add(GetPageNine)
        WizardControlOne.Size = New System.Drawing.Size(475, 482)
        WizardControlOne.TabIndex = 0
        WizardControlOne.TitleIcon = CType(resources.GetObject(ResourceStrings.GetString(1018761318)), System.Drawing.Icon)
        '
        'PageOne
        '
        PageOne.Controls.Add(GroupBoxOne)
        PageOne.Controls.Add(GetTextBoxTwo)
        PageOne.Controls.Add(LabelOne)
        PageOne.Controls.Add(GetButtonTwo)
        PageOne.Name = ResourceStrings.GetString(1018761246)
        PageOne.Size = New System.Drawing.Size(428, 328)
        PageOne.TabIndex = 0
        PageOne.Text = ResourceStrings.GetString(1018761228)
        '
        'GroupBoxOne
        '
        GroupBoxOne.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        GroupBoxOne.Controls.Add(GetButtonOne)
        GroupBoxOne.Controls.Add(GetTextBoxOne)
        GroupBoxOne.Controls.Add(RadioOne)
        GroupBoxOne.Controls.Add(GetRadioTwo)
        GroupBoxOne.Location = New System.Drawing.Point(3, 133)
        GroupBoxOne.Name = ResourceStrings.GetString(1018761425)
        GroupBoxOne.Size = New System.Drawing.Size(397, 125)
        GroupBoxOne.TabIndex = 6
        GroupBoxOne.TabStop = false
        GroupBoxOne.Text = ResourceStrings.GetString(1018761417)
        '
        'GetButtonOne
        '
        GetButtonOne.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        GetButtonOne.Location = New System.Drawing.Point(335, 92)
        GetButtonOne.Name = ResourceStrings.GetString(1018761345)
        GetButtonOne.Size = New System.Drawing.Size(56, 25)
        GetButtonOne.TabIndex = 7
        GetButtonOne.Text = ResourceStrings.GetString(1018761376)
        GetButtonOne.UseVisualStyleBackColor = true
        '
        'GetTextBoxOne
        '
        GetTextBoxOne.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        GetTextBoxOne.Location = New System.Drawing.Point(31, 66)
        GetTextBoxOne.Name = ResourceStrings.GetString(1018761389)
        GetTextBoxOne.ReadOnly = true
        GetTextBoxOne.Size = New System.Drawing.Size(359, 23)
        GetTextBoxOne.TabIndex = 6
        '
        'RadioOne
        '
        RadioOne.AutoSize = true
        RadioOne.Location = New System.Drawing.Point(8, 43)
        RadioOne.Name = ResourceStrings.GetString(1018761550)
        RadioOne.Size = New System.Drawing.Size(121, 19)
        RadioOne.TabIndex = 5
        RadioOne.TabStop = true
        RadioOne.Text = ResourceStrings.GetString(1018761582)
        RadioOne.UseVisualStyleBackColor = true
        '
        'GetRadioTwo
        '
        GetRadioTwo.AutoSize = true
        GetRadioTwo.Location = New System.Drawing.Point(8, 20)
        GetRadioTwo.Name = ResourceStrings.GetString(1018761476)
        GetRadioTwo.Size = New System.Drawing.Size(186, 19)
        GetRadioTwo.TabIndex = 4
        GetRadioTwo.TabStop = true
        GetRadioTwo.Text = ResourceStrings.GetString(1018761514)
        GetRadioTwo.UseVisualStyleBackColor = true
        '
        'GetTextBoxTwo
        '
        GetTextBoxTwo.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        GetTextBoxTwo.Location = New System.Drawing.Point(3, 43)
        GetTextBoxTwo.Name = ResourceStrings.GetString(1018761679)
        GetTextBoxTwo.ReadOnly = true
        GetTextBoxTwo.Size = New System.Drawing.Size(390, 23)
        GetTextBoxTwo.TabIndex = 1
        '
        'LabelOne
        '
        LabelOne.AutoSize = true
        LabelOne.Location = New System.Drawing.Point(0, 0)
        LabelOne.Name = ResourceStrings.GetString(1018761696)
        LabelOne.Size = New System.Drawing.Size(262, 15)
        LabelOne.TabIndex = 3
        LabelOne.Text = ResourceStrings.GetString(1018761709)
        '
        'GetButtonTwo
        '
        GetButtonTwo.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        GetButtonTwo.Location = New System.Drawing.Point(337, 69)
        GetButtonTwo.Name = ResourceStrings.GetString(1018761643)
        GetButtonTwo.Size = New System.Drawing.Size(56, 25)
        GetButtonTwo.TabIndex = 0
        GetButtonTwo.Text = ResourceStrings.GetString(1018761376)
        GetButtonTwo.UseVisualStyleBackColor = true
        '
        'GetPageTwo
        '
        GetPageTwo.Controls.Add(LabelFifteen)
        GetPageTwo.Controls.Add(GetLabelTwo)
        GetPageTwo.Controls.Add(CheckedListBoxOne)
        GetPageTwo.Controls.Add(GetRadioThree)
        GetPageTwo.Controls.Add(GetRadioFour)
        GetPageTwo.HelpText = String.Empty
        GetPageTwo.Name = ResourceStrings.GetString(1018761821)
        GetPageTwo.Size = New System.Drawing.Size(428, 328)
        GetPageTwo.TabIndex = 1
        GetPageTwo.Text = ResourceStrings.GetString(1018761843)
        '
        'LabelFifteen
        '
        LabelFifteen.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        LabelFifteen.AutoSize = true
        LabelFifteen.Location = New System.Drawing.Point(22, 303)
        LabelFifteen.Name = ResourceStrings.GetString(1018761746)
        LabelFifteen.Size = New System.Drawing.Size(68, 15)
        LabelFifteen.TabIndex = 9
        LabelFifteen.Text = ResourceStrings.GetString(1018761735)
        '
        'GetLabelTwo
        '
        GetLabelTwo.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        GetLabelTwo.AutoSize = true
        GetLabelTwo.Location = New System.Drawing.Point(22, 282)
        GetLabelTwo.Name = ResourceStrings.GetString(1018761780)
        GetLabelTwo.Size = New System.Drawing.Size(97, 15)
        GetLabelTwo.TabIndex = 7
        GetLabelTwo.Text = ResourceStrings.GetString(1018761780)
        '
        'CheckedListBoxOne
        '
        CheckedListBoxOne.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        CheckedListBoxOne.CheckOnClick = true
        CheckedListBoxOne.FormattingEnabled = true
        CheckedListBoxOne.Location = New System.Drawing.Point(25, 53)
        CheckedListBoxOne.Name = ResourceStrings.GetString(1018761774)
        CheckedListBoxOne.Size = New System.Drawing.Size(357, 184)
        CheckedListBoxOne.TabIndex = 6
        '
        'GetRadioThree
        '
        GetRadioThree.AutoSize = true
        GetRadioThree.Location = New System.Drawing.Point(11, 26)
        GetRadioThree.Name = ResourceStrings.GetString(1018761931)
        GetRadioThree.Size = New System.Drawing.Size(121, 19)
        GetRadioThree.TabIndex = 1
        GetRadioThree.TabStop = true
        GetRadioThree.Text = ResourceStrings.GetString(1018761957)
        GetRadioThree.UseVisualStyleBackColor = true
        '
        'GetRadioFour
        '
        GetRadioFour.AutoSize = true
        GetRadioFour.Location = New System.Drawing.Point(11, 3)
        GetRadioFour.Name = ResourceStrings.GetString(1018761859)
        GetRadioFour.Size = New System.Drawing.Size(90, 19)
        GetRadioFour.TabIndex = 0
        GetRadioFour.TabStop = true
        GetRadioFour.Text = ResourceStrings.GetString(1018761912)
        GetRadioFour.UseVisualStyleBackColor = true
        '
        'GetPageThree
        '
        GetPageThree.Controls.Add(GetGroupBoxTwo)
        GetPageThree.Controls.Add(GetListViewOne)
        GetPageThree.Name = ResourceStrings.GetString(1018761901)
        GetPageThree.Size = New System.Drawing.Size(428, 328)
        GetPageThree.TabIndex = 2
        GetPageThree.Text = ResourceStrings.GetString(1018762060)
        '
        'GetGroupBoxTwo
        '
        GetGroupBoxTwo.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        GetGroupBoxTwo.Controls.Add(GetTextBoxThree)
        GetGroupBoxTwo.Controls.Add(GetLabelThree)
        GetGroupBoxTwo.Location = New System.Drawing.Point(3, 168)
        GetGroupBoxTwo.Name = ResourceStrings.GetString(1018762086)
        GetGroupBoxTwo.Size = New System.Drawing.Size(409, 117)
        GetGroupBoxTwo.TabIndex = 2
        GetGroupBoxTwo.TabStop = false
        GetGroupBoxTwo.Text = ResourceStrings.GetString(1018761988)
        '
        'GetTextBoxThree
        '
        GetTextBoxThree.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        GetTextBoxThree.BackColor = System.Drawing.SystemColors.Control
        GetTextBoxThree.BorderStyle = System.Windows.Forms.BorderStyle.None
        GetTextBoxThree.Location = New System.Drawing.Point(11, 21)
        GetTextBoxThree.Multiline = true
        GetTextBoxThree.Name = ResourceStrings.GetString(1018762042)
        GetTextBoxThree.ReadOnly = true
        GetTextBoxThree.Size = New System.Drawing.Size(392, 87)
        GetTextBoxThree.TabIndex = 1
        '
        'GetLabelThree
        '
        GetLabelThree.AutoSize = true
        GetLabelThree.Location = New System.Drawing.Point(8, 20)
        GetLabelThree.Name = ResourceStrings.GetString(1018762203)
        GetLabelThree.Size = New System.Drawing.Size(143, 15)
        GetLabelThree.TabIndex = 0
        GetLabelThree.Text = ResourceStrings.GetString(1018762203)
        GetLabelThree.Visible = false
        '
        'GetListViewOne
        '
        GetListViewOne.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        GetListViewOne.HideSelection = false
        ListViewItem1.Tag = ResourceStrings.GetString(1018763229)
        ListViewItem2.Tag = ResourceStrings.GetString(1018763214)
        ListViewItem3.Tag = ResourceStrings.GetString(1018762234)
        ListViewItem4.Tag = ResourceStrings.GetString(1018762219)
        ListViewItem5.Tag = ResourceStrings.GetString(1018762142)
        ListViewItem6.Tag = ResourceStrings.GetString(1018762120)
        GetListViewOne.Items.AddRange(New System.Windows.Forms.ListViewItem() {ListViewItem1, ListViewItem2, ListViewItem3, ListViewItem4, ListViewItem5, ListViewItem6})
        GetListViewOne.LargeImageList = GetImageListOne
        GetListViewOne.Location = New System.Drawing.Point(3, 3)
        GetListViewOne.Name = ResourceStrings.GetString(1018762146)
        GetListViewOne.Size = New System.Drawing.Size(409, 159)
        GetListViewOne.TabIndex = 1
        GetListViewOne.UseCompatibleStateImageBehavior = false
        '
        'GetImageListOne
        '
        GetImageListOne.ImageStream = CType(resources.GetObject(ResourceStrings.GetString(1018764373)), System.Windows.Forms.ImageListStreamer)
        GetImageListOne.TransparentColor = System.Drawing.Color.Transparent
        GetImageListOne.Images.SetKeyName(0, ResourceStrings.GetString(1018764414))
        GetImageListOne.Images.SetKeyName(1, ResourceStrings.GetString(1018764396))
        GetImageListOne.Images.SetKeyName(2, ResourceStrings.GetString(1018764317))
        GetImageListOne.Images.SetKeyName(3, ResourceStrings.GetString(1018764337))
        GetImageListOne.Images.SetKeyName(4, ResourceStrings.GetString(1018764329))
        GetImageListOne.Images.SetKeyName(5, ResourceStrings.GetString(1018764483))
        '
        'PageFour
        '
        PageFour.Controls.Add(GetPanelOne)
        PageFour.Controls.Add(GetLabelFour)
        PageFour.Controls.Add(GetLabelFive)
        PageFour.Controls.Add(GetTextBoxFour)
        PageFour.Controls.Add(ComboBoxOne)
        PageFour.Controls.Add(GetTextBoxFive)
        PageFour.Controls.Add(GetCheckBoxOne)
        PageFour.Controls.Add(GetLabelSix)
        PageFour.Controls.Add(GetLabelSeven)
        PageFour.Controls.Add(GetTextBoxSix)
        PageFour.Controls.Add(GetTextBoxSeven)
        PageFour.Controls.Add(GetLabelEight)
        PageFour.Controls.Add(GetLabelNine)
        PageFour.Controls.Add(GetTextBoxEight)
        PageFour.Name = ResourceStrings.GetString(1018764535)
        PageFour.Size = New System.Drawing.Size(428, 328)
        PageFour.TabIndex = 3
        PageFour.Text = ResourceStrings.GetString(1018764432)
        '
        'GetPanelOne
        '
        GetPanelOne.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        GetPanelOne.Controls.Add(GetLabelEleven)
        GetPanelOne.Controls.Add(GetLabelTen)
        GetPanelOne.Location = New System.Drawing.Point(235, 216)
        GetPanelOne.Name = ResourceStrings.GetString(1018764425)
        GetPanelOne.Size = New System.Drawing.Size(190, 109)
        GetPanelOne.TabIndex = 13
        GetPanelOne.Visible = false
        '
        'GetLabelEleven
        '
        GetLabelEleven.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        GetLabelEleven.Location = New System.Drawing.Point(41, 15)
        GetLabelEleven.Name = ResourceStrings.GetString(1018764463)
        GetLabelEleven.Size = New System.Drawing.Size(146, 83)
        GetLabelEleven.TabIndex = 1
        GetLabelEleven.Text = ResourceStrings.GetString(1018764632)
        '
        'GetLabelTen
        '
        GetLabelTen.Image = CType(ImageResources.Exclamation, System.Drawing.Image)
        GetLabelTen.Location = New System.Drawing.Point(3, 7)
        GetLabelTen.Name = ResourceStrings.GetString(1018764665)
        GetLabelTen.Size = New System.Drawing.Size(32, 32)
        GetLabelTen.TabIndex = 0
        '
        'GetLabelFour
        '
        GetLabelFour.AutoSize = true
        GetLabelFour.Location = New System.Drawing.Point(21, 28)
        GetLabelFour.Name = ResourceStrings.GetString(1018764650)
        GetLabelFour.Size = New System.Drawing.Size(35, 15)
        GetLabelFour.TabIndex = 1
        GetLabelFour.Text = ResourceStrings.GetString(1018764573)
        '
        'GetLabelFive
        '
        GetLabelFive.AutoSize = true
        GetLabelFive.Location = New System.Drawing.Point(21, 231)
        GetLabelFive.Name = ResourceStrings.GetString(1018764553)
        GetLabelFive.Size = New System.Drawing.Size(92, 15)
        GetLabelFive.TabIndex = 12
        GetLabelFive.Text = ResourceStrings.GetString(1018764591)
        '
        'GetTextBoxFour
        '
        GetTextBoxFour.Location = New System.Drawing.Point(121, 25)
        GetTextBoxFour.Name = ResourceStrings.GetString(1018764743)
        GetTextBoxFour.Size = New System.Drawing.Size(109, 23)
        GetTextBoxFour.TabIndex = 0
        '
        'ComboBoxOne
        '
        ComboBoxOne.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        ComboBoxOne.FormattingEnabled = true
        ComboBoxOne.Items.AddRange(New Object() {ResourceStrings.GetString(1018764796), ResourceStrings.GetString(1018764694), ResourceStrings.GetString(1018764679), ResourceStrings.GetString(1018764722), ResourceStrings.GetString(1018764729), ResourceStrings.GetString(1018764709), ResourceStrings.GetString(1018764881), ResourceStrings.GetString(1018764893), ResourceStrings.GetString(1018764873)})
        ComboBoxOne.Location = New System.Drawing.Point(121, 228)
        ComboBoxOne.Name = ResourceStrings.GetString(1018764917)
        ComboBoxOne.Size = New System.Drawing.Size(108, 23)
        ComboBoxOne.TabIndex = 11
        '
        'GetTextBoxFive
        '
        GetTextBoxFive.Location = New System.Drawing.Point(121, 51)
        GetTextBoxFive.Name = ResourceStrings.GetString(1018764830)
        GetTextBoxFive.Size = New System.Drawing.Size(109, 23)
        GetTextBoxFive.TabIndex = 2
        '
        'GetCheckBoxOne
        '
        GetCheckBoxOne.AutoSize = true
        GetCheckBoxOne.Location = New System.Drawing.Point(121, 155)
        GetCheckBoxOne.Name = ResourceStrings.GetString(1018764855)
        GetCheckBoxOne.Size = New System.Drawing.Size(167, 19)
        GetCheckBoxOne.TabIndex = 10
        GetCheckBoxOne.Text = ResourceStrings.GetString(1018765013)
        GetCheckBoxOne.UseVisualStyleBackColor = true
        '
        'GetLabelSix
        '
        GetLabelSix.AutoSize = true
        GetLabelSix.Location = New System.Drawing.Point(21, 54)
        GetLabelSix.Name = ResourceStrings.GetString(1018765045)
        GetLabelSix.Size = New System.Drawing.Size(77, 15)
        GetLabelSix.TabIndex = 3
        GetLabelSix.Text = ResourceStrings.GetString(1018765036)
        '
        'GetLabelSeven
        '
        GetLabelSeven.AutoSize = true
        GetLabelSeven.Location = New System.Drawing.Point(21, 132)
        GetLabelSeven.Name = ResourceStrings.GetString(1018764931)
        GetLabelSeven.Size = New System.Drawing.Size(60, 15)
        GetLabelSeven.TabIndex = 9
        GetLabelSeven.Text = ResourceStrings.GetString(1018764990)
        '
        'GetTextBoxSix
        '
        GetTextBoxSix.Location = New System.Drawing.Point(121, 77)
        GetTextBoxSix.Name = ResourceStrings.GetString(1018764974)
        GetTextBoxSix.Size = New System.Drawing.Size(109, 23)
        GetTextBoxSix.TabIndex = 4
        '
        'GetTextBoxSeven
        '
        GetTextBoxSeven.Location = New System.Drawing.Point(121, 129)
        GetTextBoxSeven.Name = ResourceStrings.GetString(1018765131)
        GetTextBoxSeven.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        GetTextBoxSeven.Size = New System.Drawing.Size(109, 23)
        GetTextBoxSeven.TabIndex = 8
        '
        'GetLabelEight
        '
        GetLabelEight.AutoSize = true
        GetLabelEight.Location = New System.Drawing.Point(21, 80)
        GetLabelEight.Name = ResourceStrings.GetString(1018765156)
        GetLabelEight.Size = New System.Drawing.Size(58, 15)
        GetLabelEight.TabIndex = 5
        GetLabelEight.Text = ResourceStrings.GetString(1018765059)
        '
        'GetLabelNine
        '
        GetLabelNine.AutoSize = true
        GetLabelNine.Location = New System.Drawing.Point(21, 106)
        GetLabelNine.Name = ResourceStrings.GetString(1018765107)
        GetLabelNine.Size = New System.Drawing.Size(66, 15)
        GetLabelNine.TabIndex = 7
        GetLabelNine.Text = ResourceStrings.GetString(1018765102)
        '
        'GetTextBoxEight
        '
        GetTextBoxEight.Location = New System.Drawing.Point(121, 103)
        GetTextBoxEight.Name = ResourceStrings.GetString(1018765279)
        GetTextBoxEight.Size = New System.Drawing.Size(109, 23)
        GetTextBoxEight.TabIndex = 6
        '
        'GetPageFive
        '
        GetPageFive.Controls.Add(CheckBoxSixteen)
        GetPageFive.Controls.Add(ComboBoxEight)
        GetPageFive.Controls.Add(LabelSeventeen)
        GetPageFive.Controls.Add(LabelEighteen)
        GetPageFive.Controls.Add(GetCheckBoxTwo)
        GetPageFive.Controls.Add(GetLabelTwelve)
        GetPageFive.Controls.Add(GetButtonThree)
        GetPageFive.Controls.Add(GetListBoxOne)
        GetPageFive.Controls.Add(GetCheckBoxThree)
        GetPageFive.Controls.Add(GetCheckBoxFour)
        GetPageFive.Controls.Add(GetTextBoxNine)
        GetPageFive.Controls.Add(CheckBoxFive)
        GetPageFive.Controls.Add(GetCheckBoxSix)
        GetPageFive.Controls.Add(GetTextBoxTen)
        GetPageFive.Controls.Add(GetTextBoxEleven)
        GetPageFive.Controls.Add(GetCheckBoxSeven)
        GetPageFive.Name = ResourceStrings.GetString(1018765304)
        GetPageFive.Size = New System.Drawing.Size(428, 328)
        GetPageFive.TabIndex = 4
        GetPageFive.Text = ResourceStrings.GetString(1018765210)
        '
        'CheckBoxSixteen
        '
        CheckBoxSixteen.AutoSize = true
        CheckBoxSixteen.Location = New System.Drawing.Point(35, 301)
        CheckBoxSixteen.Name = ResourceStrings.GetString(1018765243)
        CheckBoxSixteen.Size = New System.Drawing.Size(281, 19)
        CheckBoxSixteen.TabIndex = 11
        CheckBoxSixteen.Text = ResourceStrings.GetString(1018763358)
        CheckBoxSixteen.UseVisualStyleBackColor = true
        '
        'ComboBoxEight
        '
        ComboBoxEight.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        ComboBoxEight.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        ComboBoxEight.FormattingEnabled = true
        ComboBoxEight.Location = New System.Drawing.Point(83, 22)
        ComboBoxEight.Name = ResourceStrings.GetString(1018763280)
        ComboBoxEight.Size = New System.Drawing.Size(322, 23)
        ComboBoxEight.TabIndex = 12
        '
        'LabelSeventeen
        '
        LabelSeventeen.AutoSize = true
        LabelSeventeen.Location = New System.Drawing.Point(28, 25)
        LabelSeventeen.Name = ResourceStrings.GetString(1018763276)
        LabelSeventeen.Size = New System.Drawing.Size(49, 15)
        LabelSeventeen.TabIndex = 13
        LabelSeventeen.Text = ResourceStrings.GetString(1018763301)
        '
        'LabelEighteen
        '
        LabelEighteen.AutoSize = true
        LabelEighteen.ForeColor = System.Drawing.SystemColors.HotTrack
        LabelEighteen.Location = New System.Drawing.Point(32, 175)
        LabelEighteen.Name = ResourceStrings.GetString(1018763478)
        LabelEighteen.Size = New System.Drawing.Size(109, 15)
        LabelEighteen.TabIndex = 11
        LabelEighteen.Text = ResourceStrings.GetString(1018763514)
        '
        'GetCheckBoxTwo
        '
        GetCheckBoxTwo.AutoSize = true
        GetCheckBoxTwo.Location = New System.Drawing.Point(35, 277)
        GetCheckBoxTwo.Name = ResourceStrings.GetString(1018763414)
        GetCheckBoxTwo.Size = New System.Drawing.Size(168, 19)
        GetCheckBoxTwo.TabIndex = 10
        GetCheckBoxTwo.Text = ResourceStrings.GetString(1018763440)
        GetCheckBoxTwo.UseVisualStyleBackColor = true
        GetCheckBoxTwo.Visible = false
        '
        'GetLabelTwelve
        '
        GetLabelTwelve.AutoSize = true
        GetLabelTwelve.Location = New System.Drawing.Point(12, 0)
        GetLabelTwelve.Name = ResourceStrings.GetString(1018763606)
        GetLabelTwelve.Size = New System.Drawing.Size(291, 15)
        GetLabelTwelve.TabIndex = 1
        GetLabelTwelve.Text = ResourceStrings.GetString(1018763594)
        '
        'GetButtonThree
        '
        GetButtonThree.Location = New System.Drawing.Point(343, 192)
        GetButtonThree.Name = ResourceStrings.GetString(1018763527)
        GetButtonThree.Size = New System.Drawing.Size(63, 28)
        GetButtonThree.TabIndex = 9
        GetButtonThree.Text = ResourceStrings.GetString(1018763734)
        GetButtonThree.UseVisualStyleBackColor = true
        '
        'GetListBoxOne
        '
        GetListBoxOne.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        GetListBoxOne.FormattingEnabled = true
        GetListBoxOne.ItemHeight = 15
        GetListBoxOne.Location = New System.Drawing.Point(35, 78)
        GetListBoxOne.Name = ResourceStrings.GetString(1018763712)
        GetListBoxOne.SelectionMode = System.Windows.Forms.SelectionMode.None
        GetListBoxOne.Size = New System.Drawing.Size(370, 94)
        GetListBoxOne.Sorted = true
        GetListBoxOne.TabIndex = 0
        GetListBoxOne.TabStop = false
        '
        'GetCheckBoxThree
        '
        GetCheckBoxThree.AutoSize = true
        GetCheckBoxThree.Location = New System.Drawing.Point(206, 198)
        GetCheckBoxThree.Name = ResourceStrings.GetString(1018763775)
        GetCheckBoxThree.Size = New System.Drawing.Size(131, 19)
        GetCheckBoxThree.TabIndex = 8
        GetCheckBoxThree.Text = ResourceStrings.GetString(1018763653)
        GetCheckBoxThree.UseVisualStyleBackColor = true
        '
        'GetCheckBoxFour
        '
        GetCheckBoxFour.AutoSize = true
        GetCheckBoxFour.Location = New System.Drawing.Point(35, 198)
        GetCheckBoxFour.Name = ResourceStrings.GetString(1018763681)
        GetCheckBoxFour.Size = New System.Drawing.Size(158, 19)
        GetCheckBoxFour.TabIndex = 3
        GetCheckBoxFour.Text = ResourceStrings.GetString(1018763850)
        GetCheckBoxFour.UseVisualStyleBackColor = true
        GetCheckBoxFour.Visible = false
        '
        'GetTextBoxNine
        '
        GetTextBoxNine.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        GetTextBoxNine.Location = New System.Drawing.Point(206, 250)
        GetTextBoxNine.Name = ResourceStrings.GetString(1018763877)
        GetTextBoxNine.Size = New System.Drawing.Size(199, 23)
        GetTextBoxNine.TabIndex = 7
        '
        'CheckBoxFive
        '
        CheckBoxFive.AutoSize = true
        CheckBoxFive.Location = New System.Drawing.Point(35, 225)
        CheckBoxFive.Name = ResourceStrings.GetString(1018763781)
        CheckBoxFive.Size = New System.Drawing.Size(164, 19)
        CheckBoxFive.TabIndex = 4
        CheckBoxFive.Text = ResourceStrings.GetString(1018763816)
        CheckBoxFive.UseVisualStyleBackColor = true
        '
        'GetCheckBoxSix
        '
        GetCheckBoxSix.AutoSize = true
        GetCheckBoxSix.Location = New System.Drawing.Point(35, 252)
        GetCheckBoxSix.Name = ResourceStrings.GetString(1018763977)
        GetCheckBoxSix.Size = New System.Drawing.Size(160, 19)
        GetCheckBoxSix.TabIndex = 6
        GetCheckBoxSix.Text = ResourceStrings.GetString(1018764012)
        GetCheckBoxSix.UseVisualStyleBackColor = true
        '
        'GetTextBoxTen
        '
        GetTextBoxTen.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        GetTextBoxTen.Location = New System.Drawing.Point(206, 223)
        GetTextBoxTen.Name = ResourceStrings.GetString(1018763917)
        GetTextBoxTen.Size = New System.Drawing.Size(199, 23)
        GetTextBoxTen.TabIndex = 5
        '
        'GetTextBoxEleven
        '
        GetTextBoxEleven.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        GetTextBoxEleven.Location = New System.Drawing.Point(190, 50)
        GetTextBoxEleven.MaxLength = 50
        GetTextBoxEleven.Name = ResourceStrings.GetString(1018763949)
        GetTextBoxEleven.Size = New System.Drawing.Size(107, 23)
        GetTextBoxEleven.TabIndex = 2
        '
        'GetCheckBoxSeven
        '
        GetCheckBoxSeven.AutoSize = true
        GetCheckBoxSeven.Location = New System.Drawing.Point(33, 52)
        GetCheckBoxSeven.Name = ResourceStrings.GetString(1018764106)
        GetCheckBoxSeven.Size = New System.Drawing.Size(152, 19)
        GetCheckBoxSeven.TabIndex = 1
        GetCheckBoxSeven.Text = ResourceStrings.GetString(1018764128)
        GetCheckBoxSeven.UseVisualStyleBackColor = true
        '
        'GetPageSix
        '
        GetPageSix.Controls.Add(LabelNineteen)
        GetPageSix.Controls.Add(GetPanelTwo)
        GetPageSix.Controls.Add(ListBoxTwo)
        GetPageSix.Controls.Add(LabelSixteen)
        GetPageSix.Controls.Add(LabelTwenty)
        GetPageSix.Controls.Add(ProgressBarOne)
        GetPageSix.HelpText = String.Empty
        GetPageSix.IsFinishPage = true
        GetPageSix.Name = ResourceStrings.GetString(1018764035)
        GetPageSix.Size = New System.Drawing.Size(428, 328)
        GetPageSix.TabIndex = 5
        GetPageSix.Text = ResourceStrings.GetString(1018764081)
        '
        'LabelNineteen
        '
        LabelNineteen.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        LabelNineteen.AutoSize = true
        LabelNineteen.Location = New System.Drawing.Point(5, 308)
        LabelNineteen.Name = ResourceStrings.GetString(1018764069)
        LabelNineteen.Size = New System.Drawing.Size(217, 15)
        LabelNineteen.TabIndex = 16
        LabelNineteen.Text = ResourceStrings.GetString(1018764227)
        '
        'GetPanelTwo
        '
        GetPanelTwo.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        GetPanelTwo.Controls.Add(GetLabelThirteen)
        GetPanelTwo.Controls.Add(GetLabelFourteen)
        GetPanelTwo.Location = New System.Drawing.Point(30, 145)
        GetPanelTwo.Name = ResourceStrings.GetString(1018764179)
        GetPanelTwo.Size = New System.Drawing.Size(370, 93)
        GetPanelTwo.TabIndex = 14
        GetPanelTwo.Visible = false
        '
        'GetLabelThirteen
        '
        GetLabelThirteen.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        GetLabelThirteen.Location = New System.Drawing.Point(41, 6)
        GetLabelThirteen.Name = ResourceStrings.GetString(1018764169)
        GetLabelThirteen.Size = New System.Drawing.Size(326, 77)
        GetLabelThirteen.TabIndex = 1
        GetLabelThirteen.Text = ResourceStrings.GetString(1018763095)
        '
        'GetLabelFourteen
        '
        GetLabelFourteen.Image = CType(ImageResources.Fail, System.Drawing.Image)
        GetLabelFourteen.Location = New System.Drawing.Point(3, 6)
        GetLabelFourteen.Name = ResourceStrings.GetString(1018764203)
        GetLabelFourteen.Size = New System.Drawing.Size(32, 32)
        GetLabelFourteen.TabIndex = 0
        '
        'ListBoxTwo
        '
        ListBoxTwo.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        ListBoxTwo.FormattingEnabled = true
        ListBoxTwo.ItemHeight = 15
        ListBoxTwo.Location = New System.Drawing.Point(30, 1)
        ListBoxTwo.Name = ResourceStrings.GetString(1018758213)
        ListBoxTwo.SelectionMode = System.Windows.Forms.SelectionMode.None
        ListBoxTwo.Size = New System.Drawing.Size(370, 139)
        ListBoxTwo.TabIndex = 3
        ListBoxTwo.Visible = false
        '
        'LabelSixteen
        '
        LabelSixteen.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        LabelSixteen.AutoSize = true
        LabelSixteen.Location = New System.Drawing.Point(27, 263)
        LabelSixteen.Name = ResourceStrings.GetString(1018758266)
        LabelSixteen.Size = New System.Drawing.Size(52, 15)
        LabelSixteen.TabIndex = 0
        LabelSixteen.Text = ResourceStrings.GetString(1018758254)
        LabelSixteen.Visible = false
        '
        'LabelTwenty
        '
        LabelTwenty.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        LabelTwenty.AutoSize = true
        LabelTwenty.Location = New System.Drawing.Point(27, 241)
        LabelTwenty.Name = ResourceStrings.GetString(1018758169)
        LabelTwenty.Size = New System.Drawing.Size(60, 15)
        LabelTwenty.TabIndex = 2
        LabelTwenty.Text = ResourceStrings.GetString(1018758159)
        LabelTwenty.Visible = false
        '
        'ProgressBarOne
        '
        ProgressBarOne.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        ProgressBarOne.Location = New System.Drawing.Point(30, 284)
        ProgressBarOne.Name = ResourceStrings.GetString(1018758205)
        ProgressBarOne.Size = New System.Drawing.Size(370, 18)
        ProgressBarOne.TabIndex = 1
        ProgressBarOne.Visible = false
        '
        'GetPageSeven
        '
        GetPageSeven.Controls.Add(PanelThree)
        GetPageSeven.Controls.Add(TextBoxTwelve)
        GetPageSeven.Controls.Add(LabelTwentyThree)
        GetPageSeven.Controls.Add(LabelTwentyFour)
        GetPageSeven.Controls.Add(ComboBoxTwo)
        GetPageSeven.Controls.Add(TextBoxThirteen)
        GetPageSeven.Controls.Add(CheckBoxEight)
        GetPageSeven.Controls.Add(LabelTwentyFive)
        GetPageSeven.Controls.Add(LabelTwentySix)
        GetPageSeven.Controls.Add(TextBoxFourteen)
        GetPageSeven.Name = ResourceStrings.GetString(1018758352)
        GetPageSeven.Size = New System.Drawing.Size(428, 328)
        GetPageSeven.TabIndex = 6
        GetPageSeven.Text = ResourceStrings.GetString(1018758348)
        '
        'PanelThree
        '
        PanelThree.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        PanelThree.Controls.Add(LabelTwentyOne)
        PanelThree.Controls.Add(LabelTwentyTwo)
        PanelThree.Location = New System.Drawing.Point(223, 216)
        PanelThree.Name = ResourceStrings.GetString(1018758372)
        PanelThree.Size = New System.Drawing.Size(190, 109)
        PanelThree.TabIndex = 20
        PanelThree.Visible = false
        '
        'LabelTwentyOne
        '
        LabelTwentyOne.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        LabelTwentyOne.Location = New System.Drawing.Point(41, 15)
        LabelTwentyOne.Name = ResourceStrings.GetString(1018758277)
        LabelTwentyOne.Size = New System.Drawing.Size(146, 83)
        LabelTwentyOne.TabIndex = 1
        LabelTwentyOne.Text = ResourceStrings.GetString(1018764632)
        '
        'LabelTwentyTwo
        '
        LabelTwentyTwo.Image = CType(ImageResources.Exclamation, System.Drawing.Image)
        LabelTwentyTwo.Location = New System.Drawing.Point(3, 7)
        LabelTwentyTwo.Name = ResourceStrings.GetString(1018758326)
        LabelTwentyTwo.Size = New System.Drawing.Size(32, 32)
        LabelTwentyTwo.TabIndex = 0
        '
        'TextBoxTwelve
        '
        TextBoxTwelve.Location = New System.Drawing.Point(108, 21)
        TextBoxTwelve.Name = ResourceStrings.GetString(1018758304)
        TextBoxTwelve.Size = New System.Drawing.Size(109, 23)
        TextBoxTwelve.TabIndex = 11
        '
        'LabelTwentyThree
        '
        LabelTwentyThree.AutoSize = true
        LabelTwentyThree.Location = New System.Drawing.Point(8, 227)
        LabelTwentyThree.Name = ResourceStrings.GetString(1018758488)
        LabelTwentyThree.Size = New System.Drawing.Size(92, 15)
        LabelTwentyThree.TabIndex = 19
        LabelTwentyThree.Text = ResourceStrings.GetString(1018764591)
        '
        'LabelTwentyFour
        '
        LabelTwentyFour.AutoSize = true
        LabelTwentyFour.Location = New System.Drawing.Point(8, 24)
        LabelTwentyFour.Name = ResourceStrings.GetString(1018758521)
        LabelTwentyFour.Size = New System.Drawing.Size(33, 15)
        LabelTwentyFour.TabIndex = 12
        LabelTwentyFour.Text = ResourceStrings.GetString(1018758506)
        '
        'ComboBoxTwo
        '
        ComboBoxTwo.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        ComboBoxTwo.FormattingEnabled = true
        ComboBoxTwo.Items.AddRange(New Object() {ResourceStrings.GetString(1018764796), ResourceStrings.GetString(1018764694), ResourceStrings.GetString(1018764679), ResourceStrings.GetString(1018764722), ResourceStrings.GetString(1018764729), ResourceStrings.GetString(1018764709), ResourceStrings.GetString(1018764881), ResourceStrings.GetString(1018764893), ResourceStrings.GetString(1018764873)})
        ComboBoxTwo.Location = New System.Drawing.Point(108, 224)
        ComboBoxTwo.Name = ResourceStrings.GetString(1018758422)
        ComboBoxTwo.Size = New System.Drawing.Size(109, 23)
        ComboBoxTwo.TabIndex = 18
        '
        'TextBoxThirteen
        '
        TextBoxThirteen.Location = New System.Drawing.Point(108, 47)
        TextBoxThirteen.Name = ResourceStrings.GetString(1018758458)
        TextBoxThirteen.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        TextBoxThirteen.Size = New System.Drawing.Size(109, 23)
        TextBoxThirteen.TabIndex = 13
        '
        'CheckBoxEight
        '
        CheckBoxEight.AutoSize = true
        CheckBoxEight.Location = New System.Drawing.Point(108, 99)
        CheckBoxEight.Name = ResourceStrings.GetString(1018758614)
        CheckBoxEight.Size = New System.Drawing.Size(167, 19)
        CheckBoxEight.TabIndex = 17
        CheckBoxEight.Text = ResourceStrings.GetString(1018765013)
        CheckBoxEight.UseVisualStyleBackColor = true
        '
        'LabelTwentyFive
        '
        LabelTwentyFive.AutoSize = true
        LabelTwentyFive.Location = New System.Drawing.Point(8, 50)
        LabelTwentyFive.Name = ResourceStrings.GetString(1018758647)
        LabelTwentyFive.Size = New System.Drawing.Size(60, 15)
        LabelTwentyFive.TabIndex = 14
        LabelTwentyFive.Text = ResourceStrings.GetString(1018764990)
        '
        'LabelTwentySix
        '
        LabelTwentySix.AutoSize = true
        LabelTwentySix.Location = New System.Drawing.Point(8, 76)
        LabelTwentySix.Name = ResourceStrings.GetString(1018758624)
        LabelTwentySix.Size = New System.Drawing.Size(42, 15)
        LabelTwentySix.TabIndex = 16
        LabelTwentySix.Text = ResourceStrings.GetString(1018758637)
        '
        'TextBoxFourteen
        '
        TextBoxFourteen.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        TextBoxFourteen.Location = New System.Drawing.Point(108, 73)
        TextBoxFourteen.Name = ResourceStrings.GetString(1018758559)
        TextBoxFourteen.Size = New System.Drawing.Size(267, 23)
        TextBoxFourteen.TabIndex = 15
        '
        'GetPageEight
        '
        GetPageEight.Controls.Add(PanelFour)
        GetPageEight.Controls.Add(CheckBoxNine)
        GetPageEight.Controls.Add(LabelTwentyNine)
        GetPageEight.Controls.Add(CheckBoxTen)
        GetPageEight.Controls.Add(LabelThirty)
        GetPageEight.Controls.Add(TextBoxSixteen)
        GetPageEight.Controls.Add(ComboBoxThree)
        GetPageEight.Controls.Add(TextBoxTwenty)
        GetPageEight.Controls.Add(ButtonFour)
        GetPageEight.Controls.Add(LabelThirtyOne)
        GetPageEight.Controls.Add(ComboBoxFour)
        GetPageEight.Controls.Add(LabelThirtyTwo)
        GetPageEight.Controls.Add(LabelThirtyThree)
        GetPageEight.Controls.Add(RadioFive)
        GetPageEight.Controls.Add(ComboBoxFive)
        GetPageEight.Controls.Add(RadioSix)
        GetPageEight.Name = ResourceStrings.GetString(1018758581)
        GetPageEight.Size = New System.Drawing.Size(428, 328)
        GetPageEight.TabIndex = 7
        GetPageEight.Text = ResourceStrings.GetString(1018758740)
        '
        'PanelFour
        '
        PanelFour.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        PanelFour.Controls.Add(LabelTwentySeven)
        PanelFour.Controls.Add(LabelTwentyEight)
        PanelFour.Location = New System.Drawing.Point(216, 212)
        PanelFour.Name = ResourceStrings.GetString(1018758768)
        PanelFour.Size = New System.Drawing.Size(190, 73)
        PanelFour.TabIndex = 124
        PanelFour.Visible = false
        '
        'LabelTwentySeven
        '
        LabelTwentySeven.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        LabelTwentySeven.Location = New System.Drawing.Point(41, 15)
        LabelTwentySeven.Name = ResourceStrings.GetString(1018758676)
        LabelTwentySeven.Size = New System.Drawing.Size(146, 47)
        LabelTwentySeven.TabIndex = 1
        LabelTwentySeven.Text = ResourceStrings.GetString(1018758662)
        '
        'LabelTwentyEight
        '
        LabelTwentyEight.Image = CType(ImageResources.Exclamation, System.Drawing.Image)
        LabelTwentyEight.Location = New System.Drawing.Point(3, 7)
        LabelTwentyEight.Name = ResourceStrings.GetString(1018758715)
        LabelTwentyEight.Size = New System.Drawing.Size(32, 32)
        LabelTwentyEight.TabIndex = 0
        '
        'CheckBoxNine
        '
        CheckBoxNine.AutoSize = true
        CheckBoxNine.Location = New System.Drawing.Point(84, 253)
        CheckBoxNine.Name = ResourceStrings.GetString(1018758693)
        CheckBoxNine.Size = New System.Drawing.Size(126, 19)
        CheckBoxNine.TabIndex = 123
        CheckBoxNine.Text = ResourceStrings.GetString(1018758876)
        CheckBoxNine.UseVisualStyleBackColor = true
        CheckBoxNine.Visible = false
        '
        'LabelTwentyNine
        '
        LabelTwentyNine.AutoSize = true
        LabelTwentyNine.Location = New System.Drawing.Point(8, 24)
        LabelTwentyNine.Name = ResourceStrings.GetString(1018758900)
        LabelTwentyNine.Size = New System.Drawing.Size(42, 15)
        LabelTwentyNine.TabIndex = 111
        LabelTwentyNine.Text = ResourceStrings.GetString(1018758637)
        '
        'CheckBoxTen
        '
        CheckBoxTen.AutoSize = true
        CheckBoxTen.Location = New System.Drawing.Point(108, 147)
        CheckBoxTen.Name = ResourceStrings.GetString(1018758886)
        CheckBoxTen.Size = New System.Drawing.Size(167, 19)
        CheckBoxTen.TabIndex = 7
        CheckBoxTen.Text = ResourceStrings.GetString(1018765013)
        CheckBoxTen.UseVisualStyleBackColor = true
        '
        'LabelThirty
        '
        LabelThirty.AutoSize = true
        LabelThirty.Location = New System.Drawing.Point(8, 227)
        LabelThirty.Name = ResourceStrings.GetString(1018758784)
        LabelThirty.Size = New System.Drawing.Size(62, 15)
        LabelThirty.TabIndex = 121
        LabelThirty.Text = ResourceStrings.GetString(1018758820)
        '
        'TextBoxSixteen
        '
        TextBoxSixteen.Location = New System.Drawing.Point(108, 95)
        TextBoxSixteen.Name = ResourceStrings.GetString(1018759002)
        TextBoxSixteen.Size = New System.Drawing.Size(102, 23)
        TextBoxSixteen.TabIndex = 5
        '
        'ComboBoxThree
        '
        ComboBoxThree.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        ComboBoxThree.FormattingEnabled = true
        ComboBoxThree.Items.AddRange(New Object() {ResourceStrings.GetString(1018764796), ResourceStrings.GetString(1018764694), ResourceStrings.GetString(1018764679), ResourceStrings.GetString(1018764722), ResourceStrings.GetString(1018764729), ResourceStrings.GetString(1018764709), ResourceStrings.GetString(1018764881), ResourceStrings.GetString(1018764893), ResourceStrings.GetString(1018764873)})
        ComboBoxThree.Location = New System.Drawing.Point(84, 224)
        ComboBoxThree.Name = ResourceStrings.GetString(1018759027)
        ComboBoxThree.Size = New System.Drawing.Size(108, 23)
        ComboBoxThree.TabIndex = 120
        '
        'TextBoxTwenty
        '
        TextBoxTwenty.Location = New System.Drawing.Point(108, 121)
        TextBoxTwenty.Name = ResourceStrings.GetString(1018758938)
        TextBoxTwenty.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        TextBoxTwenty.Size = New System.Drawing.Size(102, 23)
        TextBoxTwenty.TabIndex = 6
        '
        'ButtonFour
        '
        ButtonFour.Location = New System.Drawing.Point(282, 19)
        ButtonFour.Name = ResourceStrings.GetString(1018758967)
        ButtonFour.Size = New System.Drawing.Size(62, 22)
        ButtonFour.TabIndex = 2
        ButtonFour.Text = ResourceStrings.GetString(1018758955)
        ButtonFour.UseVisualStyleBackColor = true
        '
        'LabelThirtyOne
        '
        LabelThirtyOne.AutoSize = true
        LabelThirtyOne.Location = New System.Drawing.Point(28, 98)
        LabelThirtyOne.Name = ResourceStrings.GetString(1018759125)
        LabelThirtyOne.Size = New System.Drawing.Size(63, 15)
        LabelThirtyOne.TabIndex = 115
        LabelThirtyOne.Text = ResourceStrings.GetString(1018759111)
        '
        'ComboBoxFour
        '
        ComboBoxFour.FormattingEnabled = true
        ComboBoxFour.Location = New System.Drawing.Point(84, 21)
        ComboBoxFour.Name = ResourceStrings.GetString(1018759159)
        ComboBoxFour.Size = New System.Drawing.Size(192, 23)
        ComboBoxFour.Sorted = true
        ComboBoxFour.TabIndex = 0
        '
        'LabelThirtyTwo
        '
        LabelThirtyTwo.AutoSize = true
        LabelThirtyTwo.Location = New System.Drawing.Point(28, 124)
        LabelThirtyTwo.Name = ResourceStrings.GetString(1018759151)
        LabelThirtyTwo.Size = New System.Drawing.Size(60, 15)
        LabelThirtyTwo.TabIndex = 116
        LabelThirtyTwo.Text = ResourceStrings.GetString(1018764990)
        '
        'LabelThirtyThree
        '
        LabelThirtyThree.AutoSize = true
        LabelThirtyThree.Location = New System.Drawing.Point(8, 178)
        LabelThirtyThree.Name = ResourceStrings.GetString(1018759065)
        LabelThirtyThree.Size = New System.Drawing.Size(58, 15)
        LabelThirtyThree.TabIndex = 119
        LabelThirtyThree.Text = ResourceStrings.GetString(1018765059)
        '
        'RadioFive
        '
        RadioFive.AutoSize = true
        RadioFive.Checked = true
        RadioFive.Location = New System.Drawing.Point(11, 47)
        RadioFive.Name = ResourceStrings.GetString(1018759051)
        RadioFive.Size = New System.Drawing.Size(215, 19)
        RadioFive.TabIndex = 3
        RadioFive.TabStop = true
        RadioFive.Text = ResourceStrings.GetString(1018757202)
        RadioFive.UseVisualStyleBackColor = true
        '
        'ComboBoxFive
        '
        ComboBoxFive.FormattingEnabled = true
        ComboBoxFive.Location = New System.Drawing.Point(84, 175)
        ComboBoxFive.Name = ResourceStrings.GetString(1018757243)
        ComboBoxFive.Size = New System.Drawing.Size(192, 23)
        ComboBoxFive.Sorted = true
        ComboBoxFive.TabIndex = 8
        '
        'RadioSix
        '
        RadioSix.AutoSize = true
        RadioSix.Location = New System.Drawing.Point(11, 72)
        RadioSix.Name = ResourceStrings.GetString(1018757136)
        RadioSix.Size = New System.Drawing.Size(233, 19)
        RadioSix.TabIndex = 4
        RadioSix.TabStop = true
        RadioSix.Text = ResourceStrings.GetString(1018757134)
        RadioSix.UseVisualStyleBackColor = true
        '
        'GetPageNine
        '
        GetPageNine.Controls.Add(ComboBoxSeven)
        GetPageNine.Controls.Add(LabelThirtyFour)
        GetPageNine.Controls.Add(LabelThirtyFive)
        GetPageNine.Controls.Add(CheckBoxFourteen)
        GetPageNine.Controls.Add(LabelThirtySix)
        GetPageNine.Controls.Add(CheckBoxEleven)
        GetPageNine.Controls.Add(TextBoxTwentyThree)
        GetPageNine.Controls.Add(ComboBoxSix)
        GetPageNine.Controls.Add(CheckBoxTwelve)
        GetPageNine.Controls.Add(LabelThirtySeven)
        GetPageNine.Controls.Add(CheckBoxThirteen)
        GetPageNine.Name = ResourceStrings.GetString(1018757339)
        GetPageNine.NextPage = GetPageSix
        GetPageNine.Size = New System.Drawing.Size(428, 328)
        GetPageNine.TabIndex = 8
        GetPageNine.Text = ResourceStrings.GetString(1018757374)
        '
        'ComboBoxSeven
        '
        ComboBoxSeven.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        ComboBoxSeven.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        ComboBoxSeven.FormattingEnabled = true
        ComboBoxSeven.Location = New System.Drawing.Point(83, 59)
        ComboBoxSeven.Name = ResourceStrings.GetString(1018757357)
        ComboBoxSeven.Size = New System.Drawing.Size(300, 23)
        ComboBoxSeven.TabIndex = 0
        '
        'LabelThirtyFour
        '
        LabelThirtyFour.AutoSize = true
        LabelThirtyFour.Location = New System.Drawing.Point(28, 91)
        LabelThirtyFour.Name = ResourceStrings.GetString(1018757254)
        LabelThirtyFour.Size = New System.Drawing.Size(34, 15)
        LabelThirtyFour.TabIndex = 10
        LabelThirtyFour.Text = ResourceStrings.GetString(1018757303)
        '
        'LabelThirtyFive
        '
        LabelThirtyFive.AutoSize = true
        LabelThirtyFive.Location = New System.Drawing.Point(28, 62)
        LabelThirtyFive.Name = ResourceStrings.GetString(1018757283)
        LabelThirtyFive.Size = New System.Drawing.Size(49, 15)
        LabelThirtyFive.TabIndex = 1
        LabelThirtyFive.Text = ResourceStrings.GetString(1018763301)
        '
        'CheckBoxFourteen
        '
        CheckBoxFourteen.AutoSize = true
        CheckBoxFourteen.Location = New System.Drawing.Point(31, 194)
        CheckBoxFourteen.Name = ResourceStrings.GetString(1018757457)
        CheckBoxFourteen.Size = New System.Drawing.Size(135, 19)
        CheckBoxFourteen.TabIndex = 8
        CheckBoxFourteen.Text = ResourceStrings.GetString(1018757453)
        CheckBoxFourteen.UseVisualStyleBackColor = true
        CheckBoxFourteen.Visible = false
        '
        'LabelThirtySix
        '
        LabelThirtySix.AutoSize = true
        LabelThirtySix.ForeColor = System.Drawing.SystemColors.HotTrack
        LabelThirtySix.Location = New System.Drawing.Point(80, 115)
        LabelThirtySix.Name = ResourceStrings.GetString(1018757486)
        LabelThirtySix.Size = New System.Drawing.Size(108, 15)
        LabelThirtySix.TabIndex = 9
        LabelThirtySix.Text = ResourceStrings.GetString(1018757386)
        LabelThirtySix.Visible = false
        '
        'CheckBoxEleven
        '
        CheckBoxEleven.AutoSize = true
        CheckBoxEleven.Location = New System.Drawing.Point(31, 222)
        CheckBoxEleven.Name = ResourceStrings.GetString(1018757414)
        CheckBoxEleven.Size = New System.Drawing.Size(163, 19)
        CheckBoxEleven.TabIndex = 9
        CheckBoxEleven.Text = ResourceStrings.GetString(1018757593)
        CheckBoxEleven.UseVisualStyleBackColor = true
        CheckBoxEleven.Visible = false
        '
        'TextBoxTwentyThree
        '
        TextBoxTwentyThree.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        TextBoxTwentyThree.Location = New System.Drawing.Point(178, 164)
        TextBoxTwentyThree.Name = ResourceStrings.GetString(1018757630)
        TextBoxTwentyThree.Size = New System.Drawing.Size(205, 23)
        TextBoxTwentyThree.TabIndex = 7
        '
        'ComboBoxSix
        '
        ComboBoxSix.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        ComboBoxSix.FormattingEnabled = true
        ComboBoxSix.Location = New System.Drawing.Point(83, 88)
        ComboBoxSix.Name = ResourceStrings.GetString(1018757529)
        ComboBoxSix.Size = New System.Drawing.Size(300, 23)
        ComboBoxSix.TabIndex = 2
        '
        'CheckBoxTwelve
        '
        CheckBoxTwelve.AutoSize = true
        CheckBoxTwelve.Location = New System.Drawing.Point(31, 166)
        CheckBoxTwelve.Name = ResourceStrings.GetString(1018757557)
        CheckBoxTwelve.Size = New System.Drawing.Size(141, 19)
        CheckBoxTwelve.TabIndex = 6
        CheckBoxTwelve.Text = ResourceStrings.GetString(1018757713)
        CheckBoxTwelve.UseVisualStyleBackColor = true
        '
        'LabelThirtySeven
        '
        LabelThirtySeven.AutoSize = true
        LabelThirtySeven.Location = New System.Drawing.Point(8, 24)
        LabelThirtySeven.Name = ResourceStrings.GetString(1018757746)
        LabelThirtySeven.Size = New System.Drawing.Size(303, 15)
        LabelThirtySeven.TabIndex = 1
        LabelThirtySeven.Text = ResourceStrings.GetString(1018757739)
        '
        'CheckBoxThirteen
        '
        CheckBoxThirteen.AutoSize = true
        CheckBoxThirteen.Location = New System.Drawing.Point(31, 139)
        CheckBoxThirteen.Name = ResourceStrings.GetString(1018757674)
        CheckBoxThirteen.Size = New System.Drawing.Size(158, 19)
        CheckBoxThirteen.TabIndex = 4
        CheckBoxThirteen.Text = ResourceStrings.GetString(1018763850)
        CheckBoxThirteen.UseVisualStyleBackColor = true
        CheckBoxThirteen.Visible = false
        '
        'OpenFileDialogOne
        '
        OpenFileDialogOne.FileName = ResourceStrings.GetString(1018757828)
        '
        'ScriptGeneratorForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6!, 13!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(475, 482)
        Me.Controls.Add(WizardControlOne)
        Me.Icon = CType(resources.GetObject(ResourceStrings.GetString(1018757886)), System.Drawing.Icon)
        Me.Name = ResourceStrings.GetString(1018757871)
        Me.Text = ResourceStrings.GetString(1018757871)
        CType(WizardControlOne, System.ComponentModel.ISupportInitialize).EndInit
        PageOne.ResumeLayout(false)
        PageOne.PerformLayout
        GroupBoxOne.ResumeLayout(false)
        GroupBoxOne.PerformLayout
        GetPageTwo.ResumeLayout(false)
        GetPageTwo.PerformLayout
        GetPageThree.ResumeLayout(false)
        GetGroupBoxTwo.ResumeLayout(false)
        GetGroupBoxTwo.PerformLayout
        PageFour.ResumeLayout(false)
        PageFour.PerformLayout
        GetPanelOne.ResumeLayout(false)
        GetPageFive.ResumeLayout(false)
        GetPageFive.PerformLayout
        GetPageSix.ResumeLayout(false)
        GetPageSix.PerformLayout
        GetPanelTwo.ResumeLayout(false)
        GetPageSeven.ResumeLayout(false)
        GetPageSeven.PerformLayout
        PanelThree.ResumeLayout(false)
        GetPageEight.ResumeLayout(false)
        GetPageEight.PerformLayout
        PanelFour.ResumeLayout(false)
        GetPageNine.ResumeLayout(false)
        GetPageNine.PerformLayout
        Me.ResumeLayout(false)

    End Sub

End Class
