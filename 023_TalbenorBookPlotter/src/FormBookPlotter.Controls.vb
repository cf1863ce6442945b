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
    Friend WithEvents OutputsPage As AeroWizard.WizardPage
    ''' <summary>
    ''' RefreshPageInfo runs on this page's Initialize event and sets its AllowNext. AllowNext is
    ''' false when zero pages are calculated or no document is open, and true otherwise, so the user
    ''' can move on only after that handler has run.
    ''' </summary>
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
    Friend WithEvents JpegHeightLabel As System.Windows.Forms.Label
    Friend WithEvents JpegWidthLabel As System.Windows.Forms.Label
    ''' <summary>
    ''' The JPEG width and height boxes are also free text, with the same need to parse and reject
    ''' empty or non-numeric input.
    ''' </summary>
    Friend WithEvents JpegHeightBox As System.Windows.Forms.TextBox
    Friend WithEvents JpegWidthBox As System.Windows.Forms.TextBox
    ''' <summary>
    ''' Its CheckedChanged handler writes one of two fixed values to a profile key and, when
    ''' checked, unchecks PdfMergeCheck. That uncheck raises PdfMergeCheck's own handler, which then
    ''' stores its off value under its own key.
    ''' </summary>
    Friend WithEvents PdfPageLabelCheck As System.Windows.Forms.CheckBox
    ''' <summary>
    ''' Works in the same way as PdfPageLabelCheck, with a separate profile key. Checking it clears
    ''' PdfPageLabelCheck, so at most one of the two stays checked after either handler runs.
    ''' </summary>
    Friend WithEvents PdfMergeCheck As System.Windows.Forms.CheckBox
    ' The designer's other controls.
    Friend WithEvents SwdBrowseButton As System.Windows.Forms.Button
    Friend WithEvents JpegBrowseButton As System.Windows.Forms.Button
    Friend WithEvents ProgressStepLabel As System.Windows.Forms.Label
    Friend WithEvents PdfFolderLabel As System.Windows.Forms.Label
    ''' <summary>
    ''' This label is shown and hidden together with BookLabelGrid, depending on whether
    ''' gvars.bookLabels has any entries.
    ''' </summary>
    Friend WithEvents BookLabelGridLabel As System.Windows.Forms.Label
    Friend WithEvents PdfDpiLabel As System.Windows.Forms.Label
    Friend WithEvents JpegFolderBox As System.Windows.Forms.TextBox
    Friend WithEvents SwdFolderLabel As System.Windows.Forms.Label
    Friend WithEvents PdfFolderBox As System.Windows.Forms.TextBox
    Friend WithEvents BookLabelNameColumn As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents PdfCheck As System.Windows.Forms.CheckBox
    Friend WithEvents GetOverlayButton As System.Windows.Forms.Button
    ''' <summary>
    ''' RefreshPageInfo clears the rows and rebuilds them from the sorted gvars.bookLabels. It
    ''' writes each label into column index 0 and selects the cell at column index 1 of row 0, so
    ''' the grid needs at least two columns in that order.
    ''' </summary>
    Friend WithEvents BookLabelGrid As System.Windows.Forms.DataGridView
    Friend WithEvents PageProgressLabel As System.Windows.Forms.Label
    Friend WithEvents SwdCheck As System.Windows.Forms.CheckBox
    Friend WithEvents PdfBrowseButton As System.Windows.Forms.Button
    Friend WithEvents SwdFolderBox As System.Windows.Forms.TextBox
    Friend WithEvents PlotProgressBar As System.Windows.Forms.ProgressBar
    ''' <summary>
    ''' Each SelectedIndexChanged writes the combo's Text to the profile, not its index. The stored
    ''' value is therefore the displayed string.
    ''' </summary>
    Friend WithEvents PdfDpiCombo As System.Windows.Forms.ComboBox
    Friend WithEvents JpegFolderLabel As System.Windows.Forms.Label
    Friend WithEvents JpegCheck As System.Windows.Forms.CheckBox
    ''' <summary>
    ''' RefreshPageInfo rewrites this label's Text from the page count for the current extent
    ''' option. Zero, one and several pages produce different resource messages.
    ''' </summary>
    Friend WithEvents PageCountLabel As System.Windows.Forms.Label
    Friend WithEvents GroupBoxBackground As System.Windows.Forms.GroupBox
    Friend WithEvents PpiLayerList As System.Windows.Forms.ListView
    ''' <summary>
    ''' RefreshPageInfo reads this option. When it is checked and data overlays are selected, an
    ''' extra notice is added ahead of the page count in PageCountLabel.
    ''' </summary>
    Friend WithEvents PagesWithDataOption As System.Windows.Forms.RadioButton
    Friend WithEvents ViewExtentOption As System.Windows.Forms.RadioButton
    Friend WithEvents BookLabelValueColumn As System.Windows.Forms.DataGridViewTextBoxColumn
    ''' <summary>
    ''' For the page-per-item option, RefreshPageInfo calls PreviousPage on this control, not on
    ''' Wizard, when BuildCentreGrid fails. The handler still goes on to set the page text and
    ''' AllowNext afterwards.
    ''' </summary>
    Friend WithEvents WizardControl1 As AeroWizard.WizardControl
    Friend WithEvents ExtentPage As AeroWizard.WizardPage
End Class
