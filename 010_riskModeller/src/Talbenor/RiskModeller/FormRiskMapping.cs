/*
 * Drives several pages of the risk-mapping wizard, sharing the host `desktop` profile store, the
 * routing fields and `riskType` across pages. Each page's Init handler reads the last-used values
 * from profile strings into its controls, then calls `RefreshPageControls` and the page's own
 * `Update*PageState` method. Every control-change handler re-runs that `Update*PageState` method,
 * which first clears `AllowNext` and then sets it again only when the page's inputs are complete.
 * Each Confirm handler writes the controls back to the profile, so the next visit starts from
 * them. The risk page runs the analysis when it opens and stores the class-set and default-mapping
 * choices under a separate key for each risk type.
 */
using System;
using System.Text.RegularExpressions;
using System.Windows.Forms;
using System.IO;
using AeroWizard;
using Talbenor.SIS.GisLink.Library;
using Talbenor.Routing;
using GisLinkAddIn;

namespace Talbenor.RiskModeller
{
    public partial class FormRiskMapping : Form
    {
        /// <summary>
        /// The overlay combo is preselected by its stored name. `FindStringExact` returns -1 when
        /// the stored title is not in the list, which leaves the density title with no selection.
        /// The state update runs last so that Next reflects the restored values.
        /// </summary>
        private void OnOverlayPageInit(object sender, WizardPageInitEventArgs e)
        {
            Utils.PopulateOverlaysCombo(desktop, linkOverlayCombo, 0, desktop.GetProfileStr(StringResources.GetString(1242258088), string.Empty), false);

            linkValueTextBox.Text = desktop.GetProfileStr(StringResources.GetString(1242258150), StringResources.GetString(1242256100));

            densityTitleBox.SelectedIndex = densityTitleBox.FindStringExact(desktop.GetProfileStr(StringResources.GetString(1242257976), StringResources.GetString(1242258036)));

            RefreshPageControls();
            UpdateLinkPageState();
        }

        /// <summary>
        /// The three density settings are saved only while the density report box is checked;
        /// otherwise the previously stored values are left as they were.
        /// </summary>
        private void OnOverlayPageConfirm(object sender, WizardPageConfirmEventArgs e)
        {
            desktop.SetProfileStr(StringResources.GetString(1242258088), linkOverlayCombo.Text);
            desktop.SetProfileStr(StringResources.GetString(1242258150), linkValueTextBox.Text);

            if (densityReportCheck.Checked)
            {
                desktop.SetProfileStr(StringResources.GetString(1242263331), linkFirstCombo.Text);
                desktop.SetProfileStr(StringResources.GetString(1242263191), linkSecondCombo.Text);
                desktop.SetProfileStr(StringResources.GetString(1242257976), densityTitleBox.Text);
            }
            // Sets the same flag value that `OnQuantityNoneChecked` sets.
            isBasisNone = true;
        }

        private void UpdateLinkPageState()
        {
            // `AllowNext` starts false, and each branch below that passes sets it back to true.
            linkPage.AllowNext = false;

            // The value must parse as a double in the current culture, for example "12.5"; blank
            // or non-numeric text keeps Next disabled.
            if (linkOverlayCombo.SelectedIndex != -1 && double.TryParse(linkValueTextBox.Text, out double _))
            {
                if (densityReportCheck.Checked)
                {
                    // With the density report on, Next is blocked only when the second combo has
                    // an item past index 0 while the first combo sits on index 0. For example,
                    // first=0 and second=2 blocks Next; first=0 and second=0 allows it; first=1
                    // and second=2 allows it. No selection (-1) counts as index 0 or below.
                    if (linkSecondCombo.SelectedIndex <= 0 || linkFirstCombo.SelectedIndex != 0)
                    {
                        linkPage.AllowNext = true;
                        return;
                    }
                }
                else
                {
                    linkPage.AllowNext = true;
                }
            }
        }

        /// <summary>
        /// Restores both link combos from the profile; a stored name that is missing from a list
        /// clears that combo's selection (-1). The state check then runs on the restored values.
        /// </summary>
        private void RestoreLinkSelections(object sender, EventArgs e)
        {
            linkFirstCombo.SelectedIndex = linkFirstCombo.FindStringExact(desktop.GetProfileStr(StringResources.GetString(1242263331), string.Empty));
            linkSecondCombo.SelectedIndex = linkSecondCombo.FindStringExact(desktop.GetProfileStr(StringResources.GetString(1242263191), string.Empty));
            UpdateLinkPageState();
        }

        /// <summary>
        /// Value, combo and text changes all funnel into the same state check.
        /// </summary>
        private void OnLinkValueChanged(object sender, EventArgs e)
        {
            UpdateLinkPageState();
        }

        private void OnLinkComboChanged(object sender, EventArgs e)
        {
            UpdateLinkPageState();
        }

        private void OnLinkTextChanged(object sender, EventArgs e)
        {
            UpdateLinkPageState();
        }

        /// <summary>
        /// The density labels, title box and both link combos are enabled and disabled together
        /// with the checkbox. Toggling the box can change whether Next is allowed.
        /// </summary>
        private void OnLinkCheckChanged(object sender, EventArgs e)
        {
            linkValueLabel.Enabled = densityReportCheck.Checked;
            linkFieldLabel.Enabled = densityReportCheck.Checked;

            densityTitleBox.Enabled = densityReportCheck.Checked;
            linkFirstCombo.Enabled = densityReportCheck.Checked;
            linkSecondCombo.Enabled = densityReportCheck.Checked;

            UpdateLinkPageState();
        }

        private void OnRoutingPageInit(object sender, WizardPageInitEventArgs e)
        {
            // The expression box stays disabled unless a stored routing expression is found below.
            lengthTextBox.Enabled = false;

            RoutingEngine = desktop.GetProfileStr(StringResources.GetString(1242258041), string.Empty);

            // The expression lookup runs only when a routing engine name was stored. A null lookup
            // result leaves `RoutingExpression` unchanged and the box disabled.
            if (RoutingEngine != string.Empty)
            {
                RoutingExpressionName = desktop.GetProfileStr(StringResources.GetString(1242258842), string.Empty);

                RoutingExpression routingExpression = RoutingExpressions.GetRoutingExpressionFromNols(desktop, RoutingExpressionName);
                if (routingExpression != null)
                {
                    RoutingExpression = routingExpression.Expression;
                    lengthTextBox.Text = routingExpression.Expression;
                    lengthTextBox.Enabled = true;
                }
            }

            // The overlay combo must be filled before the field combo, because the next call reads
            // `attributeFieldCombo.SelectedItem`.
            Utils.PopulateOverlaysCombo(desktop, attributeFieldCombo, 0, desktop.GetProfileStr(StringResources.GetString(1242258851), string.Empty), false);

            PopulateFieldCombo((Overlay)attributeFieldCombo.SelectedItem, costFieldCombo, desktop.GetProfileStr(StringResources.GetString(1242258917), string.Empty), false, true);

            // A non-blank stored expression from `PopulateChoiceCombo` overwrites any text the
            // routing expression lookup put in the box above.
            PopulateChoiceCombo(costOverlayCombo, lengthTextBox);

            // The stored value defaults to the same resource string it is compared with, so an
            // unset profile entry leaves the box checked.
            autoSnapCheck.Checked = desktop.GetProfileStr(StringResources.GetString(1242258749), StringResources.GetString(1242262766)) == StringResources.GetString(1242262766);

            RefreshPageControls();
            UpdateRoutingPageState();
        }

        /// <summary>
        /// Writes to the profile as soon as the box changes, not on page confirm. The value is one
        /// of two resource strings.
        /// </summary>
        private void OnUseDefaultRoutingChanged(object sender, EventArgs e)
        {
            if (autoSnapCheck.Checked)
            {
                desktop.SetProfileStr(StringResources.GetString(1242258749), StringResources.GetString(1242262766));
            }
            else
            {
                desktop.SetProfileStr(StringResources.GetString(1242258749), StringResources.GetString(1242262613));
            }
        }

        /// <summary>
        /// Fills the combo with two fixed entries and no selection; `ChooseRoutingExpression` acts
        /// on index 0 and index 1. The expression box is changed only when the profile holds
        /// non-blank text.
        /// </summary>
        private void PopulateChoiceCombo(ComboBox lineSchemeCombo, TextBox expressionTextBox)
        {
            lineSchemeCombo.Items.Clear();
            lineSchemeCombo.Items.Add(StringResources.GetString(1242258805));
            lineSchemeCombo.Items.Add(StringResources.GetString(1242258799));
            lineSchemeCombo.SelectedIndex = -1;

            string storedExpression = desktop.GetProfileStr(StringResources.GetString(1242258575), string.Empty);
            if (!string.IsNullOrWhiteSpace(storedExpression))
            {
                expressionTextBox.Text = storedExpression;
            }
        }

        private void OnRoutingPageConfirm(object sender, WizardPageConfirmEventArgs e)
        {
            desktop.SetProfileStr(StringResources.GetString(1242258041), RoutingEngine);
            desktop.SetProfileStr(StringResources.GetString(1242258842), RoutingExpressionName);

            // The engine-specific settings are saved only for one particular engine. The snap
            // radius is saved with `ToString` in the current culture, and the 2D flag as one of
            // two resource strings.
            if (RoutingEngine == StringResources.GetString(1242258629))
            {
                desktop.SetProfileStr(StringResources.GetString(1242258639), SisRoutingNoGoArea);
                desktop.SetProfileStr(StringResources.GetString(1242258664), SisRoutingOverlay);

                desktop.SetProfileStr(StringResources.GetString(1242258483), SisRoutingSnapRadius.ToString());

                desktop.SetProfileStr(StringResources.GetString(1242258503), SisRoutingSnapIn2D ? StringResources.GetString(1242258543) : StringResources.GetString(1242259344));
            }

            // The overlay, route combo and cost field are saved by display text, which Init later
            // matches by name.
            desktop.SetProfileStr(StringResources.GetString(1242258851), attributeFieldCombo.Text);
            desktop.SetProfileStr(StringResources.GetString(1242259332), routeOverlayCombo.Text);
            desktop.SetProfileStr(StringResources.GetString(1242258917), costFieldCombo.Text);
        }

        private void UpdateRoutingPageState()
        {
            // Next needs a selected overlay and a non-blank expression. When CSV export is
            // checked, it also needs a non-blank file path.
            routeCostPage.AllowNext = false;

            if (attributeFieldCombo.SelectedIndex != -1 && !string.IsNullOrWhiteSpace(lengthTextBox.Text))
            {
                if (!csvExportCheck.Checked || csvExportCheck.Checked && !string.IsNullOrWhiteSpace(exportFileTextBox.Text))
                {
                    routeCostPage.AllowNext = true;
                }
            }
        }

        private void OnRoutingExpressionChanged(object sender, EventArgs e)
        {
            UpdateRoutingPageState();
        }

        private void OnRoutingNameChanged(object sender, EventArgs e)
        {
            UpdateRoutingPageState();
        }

        private void OnCriteriaSelectionChanged(object sender, EventArgs e)
        {
            // Index 0 in either combo counts as no choice, so the criteria group is enabled only
            // when both combos are past their first item.
            criteriaGroup.Enabled = routeOverlayCombo.SelectedIndex > 0 && criteriaFirstCombo.SelectedIndex > 0;
        }

        /// <summary>
        /// Both field combos are refilled from the currently selected overlay, with each one
        /// preselecting its stored value.
        /// </summary>
        private void OnRoutingOverlayChanged(object sender, EventArgs e)
        {
            string storedColourScheme = desktop.GetProfileStr(StringResources.GetString(1242259332), string.Empty);

            Overlay overlay = (Overlay)attributeFieldCombo.SelectedItem;

            PopulateFieldCombo(overlay, routeOverlayCombo, storedColourScheme, true, true, false);
            PopulateFieldCombo((Overlay)attributeFieldCombo.SelectedItem, costFieldCombo, desktop.GetProfileStr(StringResources.GetString(1242258917), string.Empty), false, true);

            UpdateRoutingPageState();
        }

        private void OnRoutingFieldChanged(object sender, EventArgs e)
        {
            UpdateRoutingPageState();
        }

        private void OnOutputFileToggled(object sender, EventArgs e)
        {
            // The path box and browse button follow the export checkbox, and the state check
            // re-runs because the path requirement depends on it.
            exportFileTextBox.Enabled = csvExportCheck.Checked;
            browseButton.Enabled = csvExportCheck.Checked;

            UpdateRoutingPageState();
        }

        private void BrowseOutputFile(object sender, EventArgs e)
        {
            // `OverwritePrompt` makes the dialog ask the user to confirm before an existing file
            // is chosen.
            SaveFileDialog saveFileDialog = new SaveFileDialog()
            {
                CheckFileExists = false,
                CheckPathExists = true,
                ValidateNames = true,
                SupportMultiDottedExtensions = true,
                OverwritePrompt = true,
                Filter = StringResources.GetString(1242266005)
            };

            if (saveFileDialog.ShowDialog() == DialogResult.OK)
            {
                // An existing file the user chose is deleted at once, before any export runs. If
                // the delete throws, the message is shown and the path is cleared, so Next stays
                // blocked while export is checked.
                if (File.Exists(saveFileDialog.FileName))
                {
                    try
                    {
                        File.Delete(saveFileDialog.FileName);
                        exportFileTextBox.Text = saveFileDialog.FileName;
                    }
                    catch (Exception ex)
                    {
                        // The new `TopMost` form is used as the owner so the message box appears
                        // above other windows.
                        MessageBox.Show(new Form() { TopMost = true }, ex.Message, AppName, MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
                        exportFileTextBox.Text = string.Empty;
                    }
                }
                else
                {
                    exportFileTextBox.Text = saveFileDialog.FileName;
                }
            }

            // Runs even when the dialog is cancelled, so the page state always matches the current
            // path text.
            UpdateRoutingPageState();
        }

        private void ChooseRoutingExpression(object sender, EventArgs e)
        {
            // The box starts disabled and read-only, and only a successful branch below unlocks
            // it. With no selection (-1), or after a cancelled dialog, it stays locked with its
            // previous text.
            lengthTextBox.Enabled = false;
            lengthTextBox.ReadOnly = true;

            switch (costOverlayCombo.SelectedIndex)
            {
                // Index 0 clears the box for manual entry.
                case 0:
                    lengthTextBox.Text = string.Empty;
                    lengthTextBox.Enabled = true;
                    lengthTextBox.ReadOnly = false;
                    break;
                // Index 1 opens the routing options dialog. On OK, the box takes the form's
                // `RoutingExpression` field, not a value returned by the dialog.
                case 1:
                    FormRoutingOptions frmRoutingOptions = new FormRoutingOptions(desktop) { StartPosition = FormStartPosition.CenterParent };

                    if (frmRoutingOptions.ShowDialog() == DialogResult.OK)
                    {
                        lengthTextBox.Text = RoutingExpression;
                        lengthTextBox.Enabled = true;
                        lengthTextBox.ReadOnly = false;
                    }
                    break;
            }

            UpdateRoutingPageState();
        }

        /// <summary>
        /// Restores the overlay, unit and column choices by name; a name that is not found clears
        /// that combo (-1).
        /// </summary>
        private void OnQuantityPageInit(object sender, WizardPageInitEventArgs e)
        {
            Utils.PopulateOverlaysCombo(desktop, attributeOverlayCombo, 0, desktop.GetProfileStr(StringResources.GetString(1242259412), string.Empty), false);

            attributeUnitCombo.SelectedIndex = attributeUnitCombo.FindStringExact(desktop.GetProfileStr(StringResources.GetString(1242259425), string.Empty));
            attributeColumnCombo.SelectedIndex = attributeColumnCombo.FindStringExact(desktop.GetProfileStr(StringResources.GetString(1242263531), string.Empty));

            RefreshPageControls();
            UpdateQuantityPageState();
        }

        private void OnQuantityPageConfirm(object sender, WizardPageConfirmEventArgs e)
        {
            desktop.SetProfileStr(StringResources.GetString(1242259412), attributeOverlayCombo.Text);
            desktop.SetProfileStr(StringResources.GetString(1242259425), attributeUnitCombo.Text);
            desktop.SetProfileStr(StringResources.GetString(1242263531), attributeColumnCombo.Text);
        }

        private void OnQuantityOverlayChanged(object sender, EventArgs e)
        {
            UpdateQuantityPageState();
        }

        /// <summary>
        /// Next needs an overlay, plus whatever the checked radio requires. The plain radio needs
        /// nothing more; the unit radio needs a unit selection; the column radio needs a column
        /// selection. For example, column radio checked with the column combo at -1 keeps Next
        /// disabled.
        /// </summary>
        private void UpdateQuantityPageState()
        {
            quantityPage.AllowNext = false;

            if (attributeOverlayCombo.SelectedIndex != -1)
            {
                if (attributePlainRadio.Checked)
                {
                    quantityPage.AllowNext = true;
                    return;
                }

                if (attributeUnitRadio.Checked && attributeUnitCombo.SelectedIndex != -1)
                {
                    quantityPage.AllowNext = true;
                    return;
                }

                if (attributeColumnRadio.Checked && attributeColumnCombo.SelectedIndex != -1)
                {
                    quantityPage.AllowNext = true;
                }
            }
        }

        /// <summary>
        /// Each radio handler sets `isBasisNone`, enables at most the one combo its choice uses,
        /// and re-checks the page.
        /// </summary>
        private void OnQuantityNoneChecked(object sender, EventArgs e)
        {
            isBasisNone = true;
            attributeUnitCombo.Enabled = false;
            attributeColumnCombo.Enabled = false;
            UpdateQuantityPageState();
        }

        private void OnQuantityFieldChecked(object sender, EventArgs e)
        {
            isBasisNone = false;
            attributeUnitCombo.Enabled = true;
            attributeColumnCombo.Enabled = false;
            UpdateQuantityPageState();
        }

        private void OnQuantityValueChecked(object sender, EventArgs e)
        {
            isBasisNone = false;
            attributeUnitCombo.Enabled = false;
            attributeColumnCombo.Enabled = true;
            UpdateQuantityPageState();
        }

        private void OnQuantityFieldSelected(object sender, EventArgs e)
        {
            UpdateQuantityPageState();
        }

        private void OnQuantityValueSelected(object sender, EventArgs e)
        {
            UpdateQuantityPageState();
        }

        private void OnRiskPageInit(object sender, WizardPageInitEventArgs e)
        {
            // A true result means the user chose to skip, so the wizard goes back instead of
            // showing the risk page.
            if (ValidateCursorOverlay())
            {
                riskWizard.PreviousPage();
                return;
            }

            riskGroup.Enabled = true;

            // When `ExecuteAnalysis` returns true, the grid is filled and Next is re-evaluated.
            // Otherwise the group is disabled and Next is blocked. The warning is shown for every
            // risk type except route cost.
            if (ExecuteAnalysis())
            {
                RefreshRiskGrid();
                UpdateRiskPageState();
                return;
            }

            if(riskType != RiskType.RouteCost)
                MessageBox.Show(new Form() { TopMost = true }, StringResources.GetString(1242259250), AppName, MessageBoxButtons.OK, MessageBoxIcon.Warning);

            riskGroup.Enabled = false;
            riskPage.AllowNext = false;
        }

        private void OnRiskPageConfirm(object sender, WizardPageConfirmEventArgs e)
        {
            // Each of the six listed risk types imports the cover overlay. The flag passed in is
            // true when the default mapping selection equals one particular resource string.
            switch (riskType)
            {
                case RiskType.LifeRisk:
                case RiskType.QuantityRisk:
                case RiskType.RouteCost:
                case RiskType.AttributeRisk:
                case RiskType.AttributeRiskPlus:
                case RiskType.LinkRelatedRisk:
                    ImportCoverOverlay(defaultMappingCombo.SelectedItem.ToString() == StringResources.GetString(1242259300));
                    break;
                default: MessageBox.Show(new Form() { TopMost = true }, StringResources.GetString(1242259094), AppName,
                                         MessageBoxButtons.OK, MessageBoxIcon.Error);
                    break;
            }
        }

        /// <summary>
        /// Whether the risk page should be skipped, based on the risk type and the overlay selected by the user
        /// </summary>
        private bool ValidateCursorOverlay()
        {
            bool shouldSkip = false;

            Overlay overlay = null;

            // Only the life-risk and quantity-risk types examine an overlay; every other type
            // returns false without prompting.
            switch (riskType)
            {
                case RiskType.AttributeRisk:
                case RiskType.LinkRelatedRisk:
                case RiskType.RouteCost:
                case RiskType.AttributeRiskPlus:
                    return shouldSkip;
                case RiskType.LifeRisk:
                    overlay = (Overlay)overlayCombo2.SelectedItem;
                    break;
                case RiskType.QuantityRisk:
                    overlay = (Overlay)attributeOverlayCombo.SelectedItem;
                    break;
                default:
                    return shouldSkip;
            }

            // The prompt appears only for a cursor overlay while the profile flag still holds its
            // default value. The response is matched case-insensitively against two patterns: the
            // first decides whether to skip, and the second stores the other value in the flag, so
            // the prompt is not shown on later visits.
            if (overlay.IsCursorOverlay && desktop.GetProfileStr(StringResources.GetString(1242259133), StringResources.GetString(1242262766)) == StringResources.GetString(1242262766))
            {
                string dialogResult = desktop.ShowUI(StringResources.GetString(1242262544), StringResources.GetString(1242259148));
                shouldSkip = Regex.IsMatch(dialogResult, StringResources.GetString(1242262541), RegexOptions.IgnoreCase);

                if (Regex.IsMatch(dialogResult, StringResources.GetString(1242262585), RegexOptions.IgnoreCase))
                {
                    desktop.SetProfileStr(StringResources.GetString(1242259133), StringResources.GetString(1242262613));
                }
            }
            return shouldSkip;
        }

        private void OnRiskFieldChanged(object sender, EventArgs e)
        {
            // An empty string is stored when no class set is selected.
            string classSet = string.Empty;

            if (classSetCombo.SelectedIndex != -1)
            {
                classSet = classSetCombo.SelectedItem.ToString();
            }

            // Each risk type keeps its own class-set key; the two attribute-risk types share one
            // key.
            switch (riskType)
            {
                case RiskType.LifeRisk:
                    desktop.SetProfileStr(StringResources.GetString(1242255765), classSet);
                    break;
                case RiskType.LinkRelatedRisk:
                    desktop.SetProfileStr(StringResources.GetString(1242255857), classSet);
                    break;
                case RiskType.QuantityRisk:
                    desktop.SetProfileStr(StringResources.GetString(1242255697), classSet);
                    break;
                case RiskType.AttributeRisk:
                case RiskType.AttributeRiskPlus:
                    desktop.SetProfileStr(StringResources.GetString(1242255499), classSet);
                    break;
                case RiskType.RouteCost:
                    desktop.SetProfileStr(StringResources.GetString(1242255599), classSet);
                    break;
                default: MessageBox.Show(new Form() { TopMost = true }, StringResources.GetString(1242251666), AppName,
                                         MessageBoxButtons.OK, MessageBoxIcon.Error);
                    break;
            }

            // The grid and Next are refreshed for every risk type, including after the error
            // message.
            RefreshRiskGrid();
            UpdateRiskPageState();
        }

        private void OnRiskSelectionChanged(object sender, EventArgs e)
        {
            RefreshRiskGrid();
            UpdateRiskPageState();
        }

        private void UpdateRiskPageState()
        {
            // Next needs a class set, a default mapping and at least one row in the class grid.
            riskPage.AllowNext = false;

            if (classSetCombo.SelectedIndex != -1 && defaultMappingCombo.SelectedIndex != -1 && classGrid.RowCount > 0)
            {
                riskPage.AllowNext = true;
            }
        }

        private void OnRiskColumnChanged(object sender, EventArgs e)
        {
            // The default mapping is saved under a per-type key only when a mapping is selected;
            // the two attribute-risk types share a key.
            if (defaultMappingCombo.SelectedIndex != -1)
            {
                switch (riskType)
                {
                    case RiskType.LifeRisk:
                        desktop.SetProfileStr(StringResources.GetString(1242255792), defaultMappingCombo.SelectedItem.ToString());
                        break;
                    case RiskType.LinkRelatedRisk:
                        desktop.SetProfileStr(StringResources.GetString(1242255621), defaultMappingCombo.SelectedItem.ToString());
                        break;
                    case RiskType.QuantityRisk:
                        desktop.SetProfileStr(StringResources.GetString(1242255736), defaultMappingCombo.SelectedItem.ToString());
                        break;
                    case RiskType.AttributeRisk:
                    case RiskType.AttributeRiskPlus:
                        desktop.SetProfileStr(StringResources.GetString(1242255581), defaultMappingCombo.SelectedItem.ToString());
                        break;
                    case RiskType.RouteCost:
                        desktop.SetProfileStr(StringResources.GetString(1242255409), defaultMappingCombo.SelectedItem.ToString());
                        break;
                    default:
                        MessageBox.Show(new Form() { TopMost = true }, StringResources.GetString(1242251666), AppName,
                                         MessageBoxButtons.OK, MessageBoxIcon.Error);
                        break;
                }

                // The grid is not refreshed when the selection equals one particular resource
                // string. The page state is still re-evaluated below.
                if (defaultMappingCombo.SelectedItem.ToString() != StringResources.GetString(1242251705))
                {
                    RefreshRiskGrid();
                }
            }

            UpdateRiskPageState();
        }
    }
}
