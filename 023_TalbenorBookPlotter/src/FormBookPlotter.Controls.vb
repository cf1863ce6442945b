Imports AeroWizard
Imports Talbenor.SIS.GisLink.Library
Imports PdfSharp

Partial Public Class FormBookPlotter
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Each control is declared Friend WithEvents, so any part of this partial class can attach
    ''' handlers with a Handles clause. Assigning a different control to one of these fields moves
    ''' those handlers from the old instance to the new one.
    ''' </summary>
    Friend WithEvents Wizard As AeroWizard.WizardControl
    Friend WithEvents IntroPage As AeroWizard.WizardPage
    Friend WithEvents SheetGroup As System.Windows.Forms.GroupBox
    Friend WithEvents BackgroundColourLabel As System.Windows.Forms.Label
    ''' <summary>
    ''' NumericUpDown.Value is a Decimal held between Minimum and Maximum, so it must be converted
    ''' before it is used as a whole number.
    ''' </summary>
    Friend WithEvents BackgroundColourBox As System.Windows.Forms.NumericUpDown
    Friend WithEvents PpiBackgroundOption As System.Windows.Forms.RadioButton
    Friend WithEvents PpiFilterItemOption As System.Windows.Forms.RadioButton
    Friend WithEvents PpiShowAllOption As System.Windows.Forms.RadioButton
    Friend WithEvents PpiVariableThresholdCheck As System.Windows.Forms.CheckBox
    Friend WithEvents RestrictUserGridCheck As System.Windows.Forms.CheckBox
    Friend WithEvents BrowseButton As System.Windows.Forms.Button
    Friend WithEvents PathBox As System.Windows.Forms.TextBox
    Friend WithEvents PagePerItemOption As System.Windows.Forms.RadioButton
    Friend WithEvents UserGridOption As System.Windows.Forms.RadioButton
    Friend WithEvents SelectedItemsOption As System.Windows.Forms.RadioButton
    Friend WithEvents CustomOption As System.Windows.Forms.RadioButton
    Friend WithEvents PpiLayersPage As AeroWizard.WizardPage
    Friend WithEvents DataLayersPage As AeroWizard.WizardPage
    Friend WithEvents PlotSettingsPage As AeroWizard.WizardPage
    Friend WithEvents ReviewPage As AeroWizard.WizardPage
    Friend WithEvents FinishPage As AeroWizard.WizardPage
    Friend WithEvents LayerItemsRadio As System.Windows.Forms.RadioButton
    Friend WithEvents SelectedItemsRadio As System.Windows.Forms.RadioButton
    Friend WithEvents ItemFilterGroup As System.Windows.Forms.GroupBox
    ''' <summary>
    ''' ItemFilterBox is a free-text box, so its Text may be empty or not a valid expression; any
    ''' code reading it must evaluate it and handle failure.
    ''' </summary>
    Friend WithEvents ItemFilterBox As System.Windows.Forms.TextBox
    Friend WithEvents PpiSchemaColumnGroup As System.Windows.Forms.GroupBox
    Friend WithEvents PpiSchemaColumnCombo As System.Windows.Forms.ComboBox
    Friend WithEvents LayerList As System.Windows.Forms.ListView
    Friend WithEvents LayerNameColumn As System.Windows.Forms.ColumnHeader
    Friend WithEvents LayerLabel As System.Windows.Forms.Label
    Friend WithEvents AllLayersOption As System.Windows.Forms.RadioButton
    Friend WithEvents AllPagesOption As System.Windows.Forms.RadioButton
    Friend WithEvents SelectedLayerList As System.Windows.Forms.ListView
    Friend WithEvents SelectedNameColumn As System.Windows.Forms.ColumnHeader
    Friend WithEvents SelectedLabel As System.Windows.Forms.Label
    Friend WithEvents HeaderLabel As System.Windows.Forms.Label
    Friend WithEvents FooterLabel As System.Windows.Forms.Label
    Friend WithEvents TitleLabel As System.Windows.Forms.Label
    Friend WithEvents IndexGridCheck As System.Windows.Forms.CheckBox
    Friend WithEvents OverlapShadingCheck As System.Windows.Forms.CheckBox
    Friend WithEvents ScaleLabel As System.Windows.Forms.Label
    Friend WithEvents PrintScaleCombo As System.Windows.Forms.ComboBox
    Friend WithEvents OverlapLabel As System.Windows.Forms.Label
    Friend WithEvents PrintOverlapCombo As System.Windows.Forms.ComboBox
    Friend WithEvents TemplateLabel As System.Windows.Forms.Label
    Friend WithEvents PrintTemplateCombo As System.Windows.Forms.ComboBox
    Friend WithEvents GridAlignmentLabel As System.Windows.Forms.Label
    Friend WithEvents GridAlignmentButton As System.Windows.Forms.Button
    Friend WithEvents MonochromeCheck As System.Windows.Forms.CheckBox
    Friend WithEvents NoteLabel As System.Windows.Forms.Label
    Friend WithEvents CaptionLabel As System.Windows.Forms.Label
    ''' <summary>
    ''' The margin boxes are also free text, with the same need to parse and reject empty or
    ''' non-numeric input.
    ''' </summary>
    Friend WithEvents LeftMarginBox As System.Windows.Forms.TextBox
    Friend WithEvents RightMarginBox As System.Windows.Forms.TextBox
    Friend WithEvents CentreCheck As System.Windows.Forms.CheckBox
    Friend WithEvents FitToPageCheck As System.Windows.Forms.CheckBox
    ' The designer's other controls.
    Friend WithEvents GetAlignButton As System.Windows.Forms.Button
    Friend WithEvents GetBrowseButton As System.Windows.Forms.Button
    Friend WithEvents GetDataLabel As System.Windows.Forms.Label
    Friend WithEvents GetExtentLabel As System.Windows.Forms.Label
    Friend WithEvents GetFooterLabel As System.Windows.Forms.Label
    Friend WithEvents GetGridFileLabel As System.Windows.Forms.Label
    Friend WithEvents GetGridFileTextBox As System.Windows.Forms.TextBox
    Friend WithEvents GetKeyMapLabel As System.Windows.Forms.Label
    Friend WithEvents GetKeyMapTextBox As System.Windows.Forms.TextBox
    Friend WithEvents GetNameColumn As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents GetOverlayAllCheck As System.Windows.Forms.CheckBox
    Friend WithEvents GetOverlayButton As System.Windows.Forms.Button
    Friend WithEvents GetOverlayGrid As System.Windows.Forms.DataGridView
    Friend WithEvents GetOverlayLabel As System.Windows.Forms.Label
    Friend WithEvents GetOverlaySelectedCheck As System.Windows.Forms.CheckBox
    Friend WithEvents GetOverlaysButton As System.Windows.Forms.Button
    Friend WithEvents GetPrecisionTextBox As System.Windows.Forms.TextBox
    Friend WithEvents GetProgressBar As System.Windows.Forms.ProgressBar
    Friend WithEvents GetSchemaCombo As System.Windows.Forms.ComboBox
    Friend WithEvents GetSchemaLabel As System.Windows.Forms.Label
    Friend WithEvents GetSphericalCheck As System.Windows.Forms.CheckBox
    Friend WithEvents GetTitleLabel As System.Windows.Forms.Label
    Friend WithEvents GroupBoxBackground As System.Windows.Forms.GroupBox
    Friend WithEvents PpiLayerList As System.Windows.Forms.ListView
    Friend WithEvents PagesWithDataOption As System.Windows.Forms.RadioButton
    Friend WithEvents ViewExtentOption As System.Windows.Forms.RadioButton
    Friend WithEvents SetValueColumn As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents WizardControl1 As AeroWizard.WizardControl
    Friend WithEvents ExtentPage As AeroWizard.WizardPage
End Class
