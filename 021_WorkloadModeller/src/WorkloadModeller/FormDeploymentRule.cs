/*
 * Lets the user build a new rule, or edit a stored one, as grid rows; test how well it covers
 * incident data; and save it to the database. The constructor restores window position, size and
 * grid column widths from a comma-separated profile string, and FormClosing writes them back when
 * layoutChanged is set. On load, edit mode copies the stored rule's incident field and key, then
 * FillIncidentCombo selects that field, which raises IncidentCombo_SelectedIndexChanged to fill
 * the Value choices; FillLookupColumns then fills the Target, Result and Scope choices. Save and
 * Test both turn the grid into a DeploymentRule with loadFromGrid, then insert it or check its
 * coverage through a temporary filtered view.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Diagnostics;
using System.Drawing;
using System.Globalization;
using System.Linq;
using System.Runtime.CompilerServices;
using System.Text;
using System.Text.RegularExpressions;
using System.Windows.Forms;
using Talbenor.WorkloadModeller.UserInterface;
using Talbenor.WorkloadModeller.Utilities;
using Talbenor.WorkloadModeller.Database;
using DbSelect = Talbenor.WorkloadModeller.Database.Select;

namespace WorkloadModeller
{
    public class FormDeploymentRule : Form
    {
        // Fields
        private List<string> valueItems;

        /// <summary>
        /// Choices for the Target column: incident field values for one fixed field plus, when
        /// editing, this rule's stored targets. Values returned by the wild-card editor are
        /// appended and the list is re-sorted.
        /// </summary>
        private List<string> targetItems;

        /// <summary>
        /// Site names offered in the Result column, filled once per load by FillLookupColumns.
        /// </summary>
        private List<string> resultItems;

        /// <summary>
        /// Circuit types offered in the Scope column, listed after two fixed leading entries.
        /// </summary>
        private List<string> scopeItems;

        /// <summary>
        /// Set when the form is resized or a grid column width changes. FormClosing saves the
        /// layout only while this is true.
        /// </summary>
        private bool layoutChanged;

        private IContainer components;

        internal Label CommentLabel;

        internal Label NameLabel;

        internal TextBox CommentBox;

        internal TextBox NameBox;

        private Button saveButton;

        private Button cancelButton;

        private ComboBox incidentCombo;

        internal Label IncidentLabel;

        private DataGridView rulesGrid;

        internal DataGridViewComboBoxColumn ValueColumn;

        internal DataGridViewButtonColumn ValueEditColumn;

        internal DataGridViewComboBoxColumn TargetColumn;

        internal DataGridViewButtonColumn TargetEditColumn;

        internal DataGridViewComboBoxColumn ResultColumn;

        internal DataGridViewComboBoxColumn ScopeColumn;

        internal DataGridViewTextBoxColumn NumberColumn;

        private Button testButton;

        internal ToolTip ToolTips;

        /// <summary>
        /// Carries a cell's current text to the wild-card dialog, which is given this form. After
        /// OK, RulesGrid_CellClick reads this field again as the edited value.
        /// </summary>
        public string xferBuffer = string.Empty;

        private string ruleName = string.Empty;

        private string ruleComment = string.Empty;

        /// <summary>
        /// Incident column the rule applies to, and empty while no column is selected. It decides
        /// which lookup feeds the Value column.
        /// </summary>
        private string incidentField = string.Empty;

        /// <summary>
        /// Key of the rule being edited, or -1 for a new rule. When it is not -1, the lookup fills
        /// merge in values already stored for this rule, so existing cells keep a matching item.
        /// </summary>
        private int rulePk = -1;

        /// <summary>
        /// An empty ruleName opens the form for a new rule. A name puts Load into edit mode, and
        /// ruleComment is then shown in the comment box.
        /// </summary>
        public FormDeploymentRule(string ruleName = "", string ruleComment = "")
        {
            this.InitializeComponent();
            this.ruleName = ruleName;
            this.ruleComment = ruleComment;
            this.StartPosition = FormStartPosition.CenterScreen;
            // The saved layout reads X, Y, width, height, then one width per grid column. For
            // example, "10,20,814,376,150,30,150,30,150,150,60" gives location (10,20), size 814
            // by 376 and seven column widths.
            string savedLayout = DesktopBridge.GetProfileString(ClassWorkloadModeller.SisDesktop, EmbeddedStringLoader.GetString(942374178), string.Empty);
            if (!string.IsNullOrEmpty(savedLayout))
            {
                string[] array = savedLayout.Split(new char[]
                {
                    ','
                });
                // At least two entries are needed for a location. A point at or beyond the primary
                // screen's right or bottom edge is replaced by (100,100), so the form is not
                // placed off screen.
                if (array.GetUpperBound(0) >= 1)
                {
                    Point location = default(Point);
                    location.X = Convert.ToInt32(array[0]);
                    location.Y = Convert.ToInt32(array[1]);
                    Rectangle bounds = Screen.PrimaryScreen.Bounds;
                    if (location.X >= bounds.Right | location.Y >= bounds.Bottom)
                    {
                        location.X = 100;
                        location.Y = 100;
                    }
                    this.Location = location;
                    this.StartPosition = FormStartPosition.Manual;
                }
                if (array.GetUpperBound(0) >= 3)
                {
                    this.Width = Convert.ToInt32(array[2]);
                    this.Height = Convert.ToInt32(array[3]);
                }
                // Entries after the fourth map to columns by position. With 11 entries the upper
                // bound is 10, so lastColumn is 6 and columns 0 to 6 get array[4] to array[10].
                // Sizes set here raise SizeChanged or ColumnWidthChanged when they differ from the
                // designer's, which sets layoutChanged.
                if (array.GetUpperBound(0) > 3)
                {
                    int lastColumn = array.GetUpperBound(0) - 4;
                    for (int i = 0; i <= lastColumn; i++)
                    {
                        this.GetRulesGrid().Columns[i].Width = Convert.ToInt32(array[i + 4]);
                    }
                }
            }
            this.saveButton.Name = EmbeddedStringLoader.GetString(942374621);
            this.cancelButton.Name = EmbeddedStringLoader.GetString(942363890);
            this.incidentCombo.Name = EmbeddedStringLoader.GetString(942374632);
            this.rulesGrid.Name = EmbeddedStringLoader.GetString(942374541);
            this.testButton.Name = EmbeddedStringLoader.GetString(942374560);
        }

        /// <summary>
        /// Writes the layout in the form the constructor reads: a formatted string with location
        /// and size, then a comma and a width for each grid column. While layoutChanged is false
        /// nothing is written, and the earlier entry stays as it was.
        /// </summary>
        private void FormDeploymentRule_FormClosing(object sender, FormClosingEventArgs e)
        {
            if (this.layoutChanged)
            {
                StringBuilder stringBuilder = new StringBuilder(string.Format(EmbeddedStringLoader.GetString(942374577), new object[]
                {
                    this.Location.X,
                    this.Location.Y,
                    this.Size.Width,
                    this.Size.Height
                }));
                // Columns are enumerated in index order, which is the order the constructor uses
                // to restore widths.
                foreach (DataGridViewColumn dataGridViewColumn in this.GetRulesGrid().Columns)
                {
                    stringBuilder.Append(',');
                    stringBuilder.Append(dataGridViewColumn.Width.ToString());
                }
                DesktopBridge.SetProfileString(ClassWorkloadModeller.SisDesktop, EmbeddedStringLoader.GetString(942374178), stringBuilder.ToString());
            }
        }

        private void FormDeploymentRule_Load(object sender, EventArgs e)
        {
            // Without a database connection no lookup can be filled, so the form closes before any
            // query.
            if (!ModellerUtilities.EnsureConnected(ClassWorkloadModeller.SisDesktop, true))
            {
                this.Close();
                return;
            }
            if (!string.IsNullOrEmpty(this.ruleName))
            {
                // Edit mode. rulePk must be set before FillIncidentCombo, because selecting the
                // stored field raises IncidentCombo_SelectedIndexChanged, and that merges stored
                // values only when rulePk is not -1. The name box and the incident combo are
                // disabled, so SaveButton_Click keeps the stored rule's name and field.
                DeploymentRule deploymentRule = new DeploymentRule(this.ruleName, this.GetRulesGrid());
                this.incidentField = deploymentRule.incidentField;
                this.rulePk = deploymentRule.pk;
                this.Text = EmbeddedStringLoader.GetString(942374479);
                this.NameBox.Text = this.ruleName;
                this.NameBox.Enabled = false;
                this.CommentBox.Text = this.ruleComment;
                this.GetSaveButton().Text = EmbeddedStringLoader.GetString(942366852);
                this.FillIncidentCombo();
                this.GetIncidentCombo().Enabled = false;
            }
            else
            {
                // New rule: FillIncidentCombo preselects a default column when one matches. The
                // user can pick another until RulesGrid_RowsAdded locks the combo.
                this.Text = EmbeddedStringLoader.GetString(942374504);
                this.NameBox.Enabled = true;
                this.rulePk = -1;
                this.FillIncidentCombo();
                this.GetIncidentCombo().Enabled = true;
            }
            // Runs after rulePk is final, so an edited rule's stored targets are merged into the
            // Target choices.
            this.FillLookupColumns();
        }

        private void CancelButton_Click(object sender, EventArgs e)
        {
            this.Close();
        }

        private void SaveButton_Click(object sender, EventArgs e)
        {
            // Edit path. The new rows are loaded from the grid first, and the stored rule with this
            // name is deleted only once they load, before they are inserted. If loading or
            // inserting fails, the form stays open so the user can correct the grid.
            if (!string.IsNullOrEmpty(this.ruleName))
            {
                DeploymentRule deploymentRule = new DeploymentRule(string.Empty, null);
                deploymentRule.Name = this.NameBox.Text;
                deploymentRule.Comment = this.CommentBox.Text;
                deploymentRule.incidentField = this.incidentField;
                // rulesAreComplete is not consulted when saving; only the result of loadFromGrid
                // decides whether the delete and insert run.
                bool rulesAreComplete = true;
                if (deploymentRule.loadFromGrid(this.GetRulesGrid(), ref rulesAreComplete))
                {
                    ModellerUtilities.Database.Delete(Delete.Table_deployment_rule_deployment_rule, deploymentRule.Name, null);
                    if (deploymentRule.InsertIntoDatabase())
                    {
                        this.Close();
                    }
                }
            }
            else
            {
                // The name must not be blank or whitespace, and must not equal any stored rule
                // name when case is ignored; "Alpha" is refused if "ALPHA" exists. Either failure
                // shows a message and leaves the form open.
                if (string.IsNullOrWhiteSpace(this.NameBox.Text))
                {
                    ModellerUtilities.ShowMessage(EmbeddedStringLoader.GetString(942374411), MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
                    return;
                }
                if (ModellerUtilities.GetColumnValues(DbSelect.Table_deployment_rule_deployment_rule, null, null, false, 1).Contains(this.NameBox.Text, StringComparer.OrdinalIgnoreCase))
                {
                    ModellerUtilities.ShowMessage(this.NameBox.Text + EmbeddedStringLoader.GetString(942373899), MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
                    return;
                }
                DeploymentRule deploymentRule = new DeploymentRule(string.Empty, null);
                deploymentRule.Name = this.NameBox.Text;
                deploymentRule.Comment = this.CommentBox.Text;
                deploymentRule.incidentField = this.incidentField;
                bool rulesAreComplete = true;
                // Short-circuit: nothing is inserted if the grid fails to load, and the form
                // closes only when the insert succeeds.
                if (deploymentRule.loadFromGrid(this.GetRulesGrid(), ref rulesAreComplete) && deploymentRule.InsertIntoDatabase())
                {
                    this.Close();
                }
            }
        }

        /// <summary>
        /// Lists the incident table's text columns and selects the one matching incidentField, or a
        /// loaded default name when incidentField is empty. Matching ignores case, kana type and
        /// width, and if several columns match, the last one wins.
        /// </summary>
        private void FillIncidentCombo()
        {
            this.GetIncidentCombo().Items.Clear();
            List<string> columns = ModellerUtilities.Database.IncidentTableTextColumns();
            int matchIndex = -1;
            string wantedField = this.incidentField;
            if (string.IsNullOrEmpty(wantedField))
            {
                wantedField = EmbeddedStringLoader.GetString(942374433);
            }
            int index = 0;
            foreach (string column in columns)
            {
	            this.GetIncidentCombo().Items.Add(column);
	            if (CultureInfo.CurrentCulture.CompareInfo.Compare(column.ToUpper() ?? string.Empty, wantedField.ToUpper() ?? string.Empty, CompareOptions.IgnoreCase | CompareOptions.IgnoreKanaType | CompareOptions.IgnoreWidth) == 0)
	            {
	                matchIndex = index;
	            }
	            index++;
            }
            if (matchIndex != -1)
            {
                // The combo is sorted, so a position in columns can differ from the combo's own
                // index; IndexOf maps the matched name to the combo index. Setting SelectedIndex
                // raises IncidentCombo_SelectedIndexChanged. With no match, the selection stays at
                // -1 after the clear above.
                this.GetIncidentCombo().SelectedIndex = this.GetIncidentCombo().Items.IndexOf(columns[matchIndex]);
            }
        }

        /// <summary>
        /// Refills the Value choices for the selected incident column and enables the grid. With no
        /// selection it clears incidentField and disables the grid, so rows cannot be edited
        /// without a field.
        /// </summary>
        private void IncidentCombo_SelectedIndexChanged(object sender, EventArgs e)
        {
            if (this.GetIncidentCombo().SelectedIndex == -1)
            {
                this.incidentField = string.Empty;
                this.GetRulesGrid().Enabled = false;
                return;
            }
            this.incidentField = this.GetIncidentCombo().Items[this.GetIncidentCombo().SelectedIndex].ToString();
            string field = this.incidentField.ToUpper() ?? string.Empty;
            // Two column names are served from their own lookup tables. Any other column takes its
            // values from the incident field value lookup, filtered by that column name.
            if (CultureInfo.CurrentCulture.CompareInfo.Compare(field, EmbeddedStringLoader.GetString(942374852), CompareOptions.IgnoreCase | CompareOptions.IgnoreKanaType | CompareOptions.IgnoreWidth) == 0)
            {
                this.valueItems = ModellerUtilities.GetColumnValues(DbSelect.Table_full, null, null, false, 0);
            }
            else if (CultureInfo.CurrentCulture.CompareInfo.Compare(field, EmbeddedStringLoader.GetString(942374879), CompareOptions.IgnoreCase | CompareOptions.IgnoreKanaType | CompareOptions.IgnoreWidth) == 0)
            {
                this.valueItems = ModellerUtilities.GetColumnValues(DbSelect.Table_partial, null, null, false, 0);
            }
            else
            {
                this.valueItems = ModellerUtilities.GetColumnValues(DbSelect.Table_incident_field_value, this.incidentField, null, false, 0);
            }
            if (this.rulePk != -1)
            {
                // For an edited rule, each stored value not already present (ignoring case) is
                // added, so cells loaded from the stored rule still match an item of the combo
                // column.
                foreach (string storedValue in ModellerUtilities.GetColumnValues(DbSelect.Table_filtered_incident_field_value, this.rulePk.ToString(), null, false, 0))
                {
                    if (!this.valueItems.Contains(storedValue, StringComparer.OrdinalIgnoreCase))
                    {
                        this.valueItems.Add(storedValue);
                    }
                }
            }
            // The column's Items are cleared and rebuilt from the sorted list, so they show the
            // merged values in order.
            this.valueItems.Sort();
            this.ValueColumn.Items.Clear();
            foreach (string value in this.valueItems)
            {
	            this.ValueColumn.Items.Add(value);
            }
            this.GetRulesGrid().Enabled = true;
        }

        /// <summary>
        /// Fills the Target, Result and Scope choices, none of which depend on the selected
        /// incident column, so this runs once per load.
        /// </summary>
        private void FillLookupColumns()
        {
            this.targetItems = ModellerUtilities.GetColumnValues(DbSelect.Table_incident_field_value, EmbeddedStringLoader.GetString(942363053), null, false, 0);
            if (this.rulePk != -1)
            {
                foreach (string storedTarget in ModellerUtilities.GetColumnValues(DbSelect.Table_filtered_incident_field_text, this.rulePk.ToString(), null, false, 0))
                {
                    if (!this.targetItems.Contains(storedTarget, StringComparer.OrdinalIgnoreCase))
                    {
                        this.targetItems.Add(storedTarget);
                    }
                }
            }
            this.targetItems.Sort();
            this.TargetColumn.Items.Clear();
            foreach (string target in this.targetItems)
            {
	            this.TargetColumn.Items.Add(target);
            }
            this.resultItems = ModellerUtilities.GetColumnValues(DbSelect.Table_site_names, null, null, false, 1);
            this.ResultColumn.Items.Clear();
            foreach (string result in this.resultItems)
            {
	            this.ResultColumn.Items.Add(result);
            }
            this.scopeItems = ModellerUtilities.GetColumnValues(DbSelect.Table_circuit_types, null, null, false, 1);
            this.ScopeColumn.Items.Clear();
            // The two fixed entries always head the Scope list, ahead of the circuit types in the
            // order returned.
            this.ScopeColumn.Items.Add(EmbeddedStringLoader.GetString(942362911));
            this.ScopeColumn.Items.Add(EmbeddedStringLoader.GetString(942362932));
            foreach (string scope in this.scopeItems)
            {
	            this.ScopeColumn.Items.Add(scope);
            }
        }

        /// <summary>
        /// Column indices 1 and 3 are the edit-button columns beside Value and Target, in the order
        /// they are added in InitializeComponent. Changing that order sends clicks to the wrong
        /// branch. Header clicks, with row index -1, are ignored.
        /// </summary>
        private void RulesGrid_CellClick(object sender, DataGridViewCellEventArgs e)
        {
            if (e.RowIndex != -1)
            {
                if (e.ColumnIndex == 1)
                {
                    this.xferBuffer = Convert.ToString(this.GetRulesGrid().Rows[e.RowIndex].Cells[EmbeddedStringLoader.GetString(942362873)].Value);
                    FormWildCard formWildCard = new FormWildCard(this)
                    {
                        StartPosition = FormStartPosition.CenterParent
                    };
                    if (formWildCard.ShowDialog() == DialogResult.OK)
                    {
                        // On OK, the returned text is added to valueItems and the Items are
                        // rebuilt before the cell is set, so the combo cell holds a value its
                        // column lists.
                        this.valueItems.Add(this.xferBuffer);
                        this.valueItems.Sort();
                        this.ValueColumn.Items.Clear();
                        foreach (string value in this.valueItems)
                        {
	                        this.ValueColumn.Items.Add(value);
                        }
                        this.GetRulesGrid().Rows[e.RowIndex].Cells[EmbeddedStringLoader.GetString(942362873)].Value = this.xferBuffer;
                    }
                }
                else if (e.ColumnIndex == 3)
                {
                    this.xferBuffer = Convert.ToString(this.GetRulesGrid().Rows[e.RowIndex].Cells[EmbeddedStringLoader.GetString(942362774)].Value);
                    FormWildCard formWildCard = new FormWildCard(this)
                    {
                        StartPosition = FormStartPosition.CenterParent
                    };
                    if (formWildCard.ShowDialog() == DialogResult.OK)
                    {
                        // Same sequence for the Target cell, using targetItems and TargetColumn.
                        this.targetItems.Add(this.xferBuffer);
                        this.targetItems.Sort();
                        this.TargetColumn.Items.Clear();
                        foreach (string target in this.targetItems)
                        {
	                        this.TargetColumn.Items.Add(target);
                        }
                        this.GetRulesGrid().Rows[e.RowIndex].Cells[EmbeddedStringLoader.GetString(942362774)].Value = this.xferBuffer;
                    }
                }
            }
        }

        private void RulesGrid_ColumnWidthChanged(object sender, DataGridViewColumnEventArgs e)
        {
            this.layoutChanged = true;
        }

        /// <summary>
        /// Because this handler exists and is empty, the grid does not show its default error
        /// dialog, for example when a combo cell value is not among its column's Items.
        /// </summary>
        private void RulesGrid_DataError(object sender, DataGridViewDataErrorEventArgs e)
        {
        }

        private void RulesGrid_DefaultValuesNeeded(object sender, DataGridViewRowEventArgs e)
        {
            // Gives each new row the loaded default text in the Number column. It is the same text
            // that defaultCellStyle shows for null and that RulesGrid_CellValueChanged falls back
            // to.
            e.Row.Cells[EmbeddedStringLoader.GetString(942362710)].Value = EmbeddedStringLoader.GetString(942361672);
        }

        private void RulesGrid_RowsAdded(object sender, DataGridViewRowsAddedEventArgs e)
        {
            // Rows.Count includes the grid's blank new row, so a count of 2 means an entered row
            // exists. The incident combo is then locked, because the Value choices depend on it.
            if (this.GetRulesGrid().Rows.Count >= 2)
            {
                this.GetIncidentCombo().Enabled = false;
            }
        }

        private void FormDeploymentRule_SizeChanged(object sender, EventArgs e)
        {
            this.layoutChanged = true;
        }

        private void RulesGrid_CellValueChanged(object sender, DataGridViewCellEventArgs e)
        {
            // Column 6 is NumberColumn. Text that does not match a loaded pattern is replaced with
            // the default text, and setting the value raises this event again, this time for the
            // default text.
            if (e.RowIndex != -1 && e.ColumnIndex == 6 && !Regex.IsMatch(Convert.ToString(this.GetRulesGrid().Rows[e.RowIndex].Cells[e.ColumnIndex].Value), EmbeddedStringLoader.GetString(942374896)))
            {
                this.GetRulesGrid().Rows[e.RowIndex].Cells[e.ColumnIndex].Value = EmbeddedStringLoader.GetString(942361672);
            }
        }

        /// <summary>
        /// Builds a rule from the grid without saving it, takes the combo's selected column as its
        /// incident field, and tests it against a filtered view. The view is dropped whether or not
        /// it held any incidents.
        /// </summary>
        private void TestButton_Click(object sender, EventArgs e)
        {
            DeploymentRule deploymentRule = new DeploymentRule(string.Empty, null);
            bool rulesAreComplete = true;
            if (deploymentRule.loadFromGrid(this.GetRulesGrid(), ref rulesAreComplete))
            {
                // A false rulesAreComplete from loadFromGrid leads to a question, and the test
                // proceeds only if the user answers Yes.
                if (!rulesAreComplete && ModellerUtilities.ShowMessage(string.Format(EmbeddedStringLoader.GetString(942374784), EmbeddedStringLoader.GetString(942362984)), MessageBoxButtons.YesNo, MessageBoxIcon.Question) == DialogResult.No)
                {
                    return;
                }
                deploymentRule.incidentField = this.GetIncidentCombo().Items[this.GetIncidentCombo().SelectedIndex].ToString();
                // An empty view name means no view was created, and the test stops there.
                string filteredView = ModellerUtilities.Database.CreateFilteredView(ClassWorkloadModeller.SisDesktop, EmbeddedStringLoader.GetString(942362110), false, string.Empty);
                if (!string.IsNullOrEmpty(filteredView))
                {
                    long incidentCount = ModellerUtilities.Database.Count(Count.Table_filtered_incident_site, filteredView, string.Empty);
                    if (incidentCount > 0L)
                    {
                        // The wait cursor is reset in both branches before a dialog is shown.
                        Cursor.Current = Cursors.WaitCursor;
                        string testReport = null;
                        int testedCount = 0;
                        int matchCount = 0;
                        // True means every incident is covered. Otherwise testReport names the
                        // uncovered results and matchCount, the incidents matched, is shown as a
                        // share of the total. For example, 30 of 120 gives 25.0.
                        if (deploymentRule.TestCoverage(filteredView, ref testReport, ref testedCount, ref matchCount))
                        {
                            Cursor.Current = Cursors.Default;
                            ModellerUtilities.ShowMessage(string.Format(EmbeddedStringLoader.GetString(942374746), incidentCount), MessageBoxButtons.OK, MessageBoxIcon.Asterisk);
                        }
                        else
                        {
	                        ModellerUtilities.SpareCounter = 6;
	                        frmResults frmResults = new frmResults(testReport, string.Format(EmbeddedStringLoader.GetString(942374677), matchCount, incidentCount, (double)matchCount / (double)incidentCount * 100.0))
	                        {
	                            StartPosition = FormStartPosition.CenterParent
	                        };
	                        Cursor.Current = Cursors.Default;
	                        frmResults.ShowDialog();
                        }
                    }
                    else
                    {
                        // The view holds no incidents, so coverage is not tested and a warning is
                        // shown instead.
                        ModellerUtilities.ShowMessage(EmbeddedStringLoader.GetString(942374715), MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
                    }
                    ModellerUtilities.Database.DropView(filteredView);
                }
            }
        }

        /// <summary>
        /// Disposes components, which owns ToolTips, then the base form disposes its controls. The
        /// finally makes the base disposal run even if the first step throws.
        /// </summary>
        [DebuggerNonUserCode]
        protected override void Dispose(bool disposing)
        {
            try
            {
                if (disposing && this.components != null)
                {
                    this.components.Dispose();
                }
            }
            finally
            {
                base.Dispose(disposing);
            }
        }

        /// <summary>
        /// Creates and wires the controls. The AddRange column order fixes the indices used
        /// elsewhere: 1 and 3 for the edit buttons and 6 for NumberColumn. SizeChanged is hooked
        /// after ClientSize is set, so the designer size does not set layoutChanged. BeginInit and
        /// EndInit bracket the grid setup, so its columns are applied together.
        /// </summary>
        [DebuggerStepThrough]
        private void InitializeComponent()
        {
	        this.components = new Container();
            DataGridViewCellStyle defaultCellStyle = new DataGridViewCellStyle();
            ComponentResourceManager componentResourceManager = new ComponentResourceManager(typeof(FormDeploymentRule));
            this.CommentLabel = new Label();
            this.NameLabel = new Label();
            this.CommentBox = new TextBox();
            this.NameBox = new TextBox();
            this.saveButton = new Button();
            this.cancelButton = new Button();
            this.incidentCombo = new ComboBox();
            this.IncidentLabel = new Label();
            this.rulesGrid = new DataGridView();
            this.ValueColumn = new DataGridViewComboBoxColumn();
            this.ValueEditColumn = new DataGridViewButtonColumn();
            this.TargetColumn = new DataGridViewComboBoxColumn();
            this.TargetEditColumn = new DataGridViewButtonColumn();
            this.ResultColumn = new DataGridViewComboBoxColumn();
            this.ScopeColumn = new DataGridViewComboBoxColumn();
            this.NumberColumn = new DataGridViewTextBoxColumn();
            this.testButton = new Button();
            this.ToolTips = new ToolTip(this.components);
            ((ISupportInitialize)this.rulesGrid).BeginInit();
            base.SuspendLayout();
            this.CommentLabel.Anchor = (AnchorStyles.Bottom | AnchorStyles.Left);
            this.CommentLabel.AutoSize = true;
            this.CommentLabel.Location = new Point(30, 265);
            this.CommentLabel.Name = EmbeddedStringLoader.GetString(942373180);
            this.CommentLabel.Size = new Size(51, 13);
            this.CommentLabel.TabIndex = 31;
            this.CommentLabel.Text = EmbeddedStringLoader.GetString(942371055);
            this.NameLabel.Anchor = (AnchorStyles.Bottom | AnchorStyles.Left);
            this.NameLabel.AutoSize = true;
            this.NameLabel.Location = new Point(30, 236);
            this.NameLabel.Name = EmbeddedStringLoader.GetString(942367356);
            this.NameLabel.Size = new Size(35, 13);
            this.NameLabel.TabIndex = 30;
            this.NameLabel.Text = EmbeddedStringLoader.GetString(942363460);
            this.CommentBox.Anchor = (AnchorStyles.Bottom | AnchorStyles.Left | AnchorStyles.Right);
            this.CommentBox.Location = new Point(86, 262);
            this.CommentBox.Name = EmbeddedStringLoader.GetString(942374215);
            this.CommentBox.Size = new Size(716, 20);
            this.CommentBox.TabIndex = 29;
            this.NameBox.Anchor = (AnchorStyles.Bottom | AnchorStyles.Left | AnchorStyles.Right);
            this.NameBox.Location = new Point(86, 233);
            this.NameBox.Name = EmbeddedStringLoader.GetString(942374325);
            this.NameBox.Size = new Size(233, 20);
            this.NameBox.TabIndex = 28;
            this.saveButton.Anchor = (AnchorStyles.Bottom | AnchorStyles.Right);
            this.saveButton.Location = new Point(609, 298);
            this.saveButton.Name = EmbeddedStringLoader.GetString(942371069);
            this.saveButton.Size = new Size(81, 27);
            this.saveButton.TabIndex = 27;
            this.saveButton.Text = EmbeddedStringLoader.GetString(942370953);
            this.saveButton.UseVisualStyleBackColor = true;
            this.saveButton.Click += this.SaveButton_Click;
            this.cancelButton.Anchor = (AnchorStyles.Bottom | AnchorStyles.Right);
            this.cancelButton.Location = new Point(721, 298);
            this.cancelButton.Name = EmbeddedStringLoader.GetString(942364360);
            this.cancelButton.Size = new Size(81, 26);
            this.cancelButton.TabIndex = 26;
            this.cancelButton.Text = EmbeddedStringLoader.GetString(942364379);
            this.cancelButton.UseVisualStyleBackColor = true;
            this.cancelButton.Click += this.CancelButton_Click;
            this.incidentCombo.DropDownStyle = ComboBoxStyle.DropDownList;
            this.incidentCombo.FormattingEnabled = true;
            this.incidentCombo.Location = new Point(130, 12);
            this.incidentCombo.Name = EmbeddedStringLoader.GetString(942370974);
            this.incidentCombo.Size = new Size(200, 21);
            this.incidentCombo.Sorted = true;
            this.incidentCombo.TabIndex = 32;
            this.incidentCombo.SelectedIndexChanged += this.IncidentCombo_SelectedIndexChanged;
            this.IncidentLabel.AutoSize = true;
            this.IncidentLabel.Location = new Point(10, 15);
            this.IncidentLabel.Name = EmbeddedStringLoader.GetString(942373510);
            this.IncidentLabel.Size = new Size(114, 13);
            this.IncidentLabel.TabIndex = 33;
            this.IncidentLabel.Text = EmbeddedStringLoader.GetString(942371004);
            this.rulesGrid.Anchor = (AnchorStyles.Top | AnchorStyles.Bottom | AnchorStyles.Left | AnchorStyles.Right);
            this.rulesGrid.ColumnHeadersHeightSizeMode = DataGridViewColumnHeadersHeightSizeMode.AutoSize;
            this.rulesGrid.Columns.AddRange(new DataGridViewColumn[]
            {
                this.ValueColumn,
                this.ValueEditColumn,
                this.TargetColumn,
                this.TargetEditColumn,
                this.ResultColumn,
                this.ScopeColumn,
                this.NumberColumn
            });
            this.rulesGrid.EditMode = DataGridViewEditMode.EditOnKeystroke;
            this.rulesGrid.Location = new Point(12, 49);
            this.rulesGrid.MultiSelect = false;
            this.rulesGrid.Name = EmbeddedStringLoader.GetString(942370896);
            this.rulesGrid.Size = new Size(790, 168);
            this.rulesGrid.TabIndex = 34;
            this.rulesGrid.CellClick += this.RulesGrid_CellClick;
            this.rulesGrid.CellValueChanged += this.RulesGrid_CellValueChanged;
            this.rulesGrid.ColumnWidthChanged += this.RulesGrid_ColumnWidthChanged;
            this.rulesGrid.DataError += this.RulesGrid_DataError;
            this.rulesGrid.DefaultValuesNeeded += this.RulesGrid_DefaultValuesNeeded;
            this.rulesGrid.RowsAdded += this.RulesGrid_RowsAdded;
            this.ValueColumn.DisplayStyle = DataGridViewComboBoxDisplayStyle.ComboBox;
            this.ValueColumn.HeaderText = EmbeddedStringLoader.GetString(942370932);
            this.ValueColumn.Name = EmbeddedStringLoader.GetString(942362873);
            this.ValueColumn.SortMode = DataGridViewColumnSortMode.Automatic;
            this.ValueColumn.Width = 150;
            this.ValueEditColumn.HeaderText = EmbeddedStringLoader.GetString(942370816);
            this.ValueEditColumn.Name = EmbeddedStringLoader.GetString(942370825);
            this.ValueEditColumn.Text = EmbeddedStringLoader.GetString(942370816);
            this.ValueEditColumn.ToolTipText = EmbeddedStringLoader.GetString(942370862);
            this.ValueEditColumn.UseColumnTextForButtonValue = true;
            this.ValueEditColumn.Width = 30;
            this.TargetColumn.DisplayStyle = DataGridViewComboBoxDisplayStyle.ComboBox;
            this.TargetColumn.HeaderText = EmbeddedStringLoader.GetString(942371279);
            this.TargetColumn.Name = EmbeddedStringLoader.GetString(942362774);
            this.TargetColumn.SortMode = DataGridViewColumnSortMode.Automatic;
            this.TargetColumn.Width = 150;
            this.TargetEditColumn.HeaderText = EmbeddedStringLoader.GetString(942370816);
            this.TargetEditColumn.Name = EmbeddedStringLoader.GetString(942371291);
            this.TargetEditColumn.Text = EmbeddedStringLoader.GetString(942370816);
            this.TargetEditColumn.ToolTipText = EmbeddedStringLoader.GetString(942371320);
            this.TargetEditColumn.UseColumnTextForButtonValue = true;
            this.TargetEditColumn.Width = 30;
            this.ResultColumn.HeaderText = EmbeddedStringLoader.GetString(942371225);
            this.ResultColumn.Name = EmbeddedStringLoader.GetString(942362787);
            this.ResultColumn.SortMode = DataGridViewColumnSortMode.Automatic;
            this.ResultColumn.Width = 150;
            this.ScopeColumn.HeaderText = EmbeddedStringLoader.GetString(942371252);
            this.ScopeColumn.Name = EmbeddedStringLoader.GetString(942362815);
            this.ScopeColumn.SortMode = DataGridViewColumnSortMode.Automatic;
            this.ScopeColumn.Width = 150;
            defaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter;
            defaultCellStyle.NullValue = EmbeddedStringLoader.GetString(942361672);
            this.NumberColumn.DefaultCellStyle = defaultCellStyle;
            this.NumberColumn.HeaderText = EmbeddedStringLoader.GetString(942371138);
            this.NumberColumn.MaxInputLength = 3;
            this.NumberColumn.Name = EmbeddedStringLoader.GetString(942362710);
            this.NumberColumn.Width = 60;
            this.testButton.Anchor = (AnchorStyles.Bottom | AnchorStyles.Left);
            this.testButton.Location = new Point(12, 298);
            this.testButton.Name = EmbeddedStringLoader.GetString(942371158);
            this.testButton.Size = new Size(81, 27);
            this.testButton.TabIndex = 35;
            this.testButton.TabStop = false;
            this.testButton.Text = EmbeddedStringLoader.GetString(942371168);
            this.ToolTips.SetToolTip(this.testButton, EmbeddedStringLoader.GetString(942371179));
            this.testButton.UseVisualStyleBackColor = true;
            this.testButton.Click += this.TestButton_Click;
            base.AutoScaleDimensions = new SizeF(6f, 13f);
            base.AutoScaleMode = AutoScaleMode.Font;
            base.ClientSize = new Size(814, 337);
            base.Controls.Add(this.testButton);
            base.Controls.Add(this.rulesGrid);
            base.Controls.Add(this.IncidentLabel);
            base.Controls.Add(this.incidentCombo);
            base.Controls.Add(this.CommentLabel);
            base.Controls.Add(this.NameLabel);
            base.Controls.Add(this.CommentBox);
            base.Controls.Add(this.NameBox);
            base.Controls.Add(this.saveButton);
            base.Controls.Add(this.cancelButton);
            base.Icon = (Icon)componentResourceManager.GetObject(EmbeddedStringLoader.GetString(942368919));
            base.MaximizeBox = false;
            base.MinimizeBox = false;
            base.Name = EmbeddedStringLoader.GetString(942371549);
            this.Text = EmbeddedStringLoader.GetString(942371549);
            base.FormClosing += this.FormDeploymentRule_FormClosing;
            this.Load += this.FormDeploymentRule_Load;
            base.SizeChanged += this.FormDeploymentRule_SizeChanged;
            ((ISupportInitialize)this.rulesGrid).EndInit();
            base.ResumeLayout(false);
            base.PerformLayout();
        }

        /// <summary>
        /// The accessors are Synchronized, so each call locks this form instance for its duration.
        /// </summary>
        [MethodImpl(MethodImplOptions.Synchronized)]
        internal Button GetSaveButton()
        {
            return this.saveButton;
        }

        /// <summary>
        /// Moves the Click handler from the old button to the new one, so a replaced button is
        /// wired exactly once. A null value only detaches the old button.
        /// </summary>
        [MethodImpl(MethodImplOptions.Synchronized)]
        internal void SetSaveButton(Button value)
        {
            if (this.saveButton != null)
            {
                this.saveButton.Click -= this.SaveButton_Click;
            }
            this.saveButton = value;
            if (this.saveButton != null)
            {
                this.saveButton.Click += this.SaveButton_Click;
            }
        }

        [MethodImpl(MethodImplOptions.Synchronized)]
        internal Button GetCancelButton()
        {
	        return this.cancelButton;
        }

        [MethodImpl(MethodImplOptions.Synchronized)]
        internal void SetCancelButton(Button value)
        {
            if (this.cancelButton != null)
            {
                this.cancelButton.Click -= this.CancelButton_Click;
            }
            this.cancelButton = value;
            if (this.cancelButton != null)
            {
                this.cancelButton.Click += this.CancelButton_Click;
            }
        }

        [MethodImpl(MethodImplOptions.Synchronized)]
        internal ComboBox GetIncidentCombo()
        {
	        return this.incidentCombo;
        }

        /// <summary>
        /// Moves SelectedIndexChanged the same way. A new combo then drives the Value column
        /// refill, and a null value only detaches the old combo.
        /// </summary>
        [MethodImpl(MethodImplOptions.Synchronized)]
        internal void SetIncidentCombo(ComboBox value)
        {
            if (this.incidentCombo != null)
            {
                this.incidentCombo.SelectedIndexChanged -= this.IncidentCombo_SelectedIndexChanged;
            }
            this.incidentCombo = value;
            if (this.incidentCombo != null)
            {
                this.incidentCombo.SelectedIndexChanged += this.IncidentCombo_SelectedIndexChanged;
            }
        }

        [MethodImpl(MethodImplOptions.Synchronized)]
        internal DataGridView GetRulesGrid()
        {
	        return this.rulesGrid;
        }

        /// <summary>
        /// Moves all six grid handlers wired in InitializeComponent to the new grid. A null value
        /// only detaches them from the old grid.
        /// </summary>
        [MethodImpl(MethodImplOptions.Synchronized)]
        internal void SetRulesGrid(DataGridView value)
        {
            if (this.rulesGrid != null)
            {
                this.rulesGrid.CellClick -= this.RulesGrid_CellClick;
                this.rulesGrid.ColumnWidthChanged -= this.RulesGrid_ColumnWidthChanged;
                this.rulesGrid.DataError -= this.RulesGrid_DataError;
                this.rulesGrid.DefaultValuesNeeded -= this.RulesGrid_DefaultValuesNeeded;
                this.rulesGrid.RowsAdded -= this.RulesGrid_RowsAdded;
                this.rulesGrid.CellValueChanged -= this.RulesGrid_CellValueChanged;
            }
            this.rulesGrid = value;
            if (this.rulesGrid != null)
            {
                this.rulesGrid.CellClick += this.RulesGrid_CellClick;
                this.rulesGrid.ColumnWidthChanged += this.RulesGrid_ColumnWidthChanged;
                this.rulesGrid.DataError += this.RulesGrid_DataError;
                this.rulesGrid.DefaultValuesNeeded += this.RulesGrid_DefaultValuesNeeded;
                this.rulesGrid.RowsAdded += this.RulesGrid_RowsAdded;
                this.rulesGrid.CellValueChanged += this.RulesGrid_CellValueChanged;
            }
        }

        [MethodImpl(MethodImplOptions.Synchronized)]
        internal Button GetTestButton()
        {
	        return this.testButton;
        }

        /// <summary>
        /// Moves the Click handler from the old test button to the new one, the same way as the
        /// other setters.
        /// </summary>
        [MethodImpl(MethodImplOptions.Synchronized)]
        internal void SetTestButton(Button value)
        {
            if (this.testButton != null)
            {
                this.testButton.Click -= this.TestButton_Click;
            }
            this.testButton = value;
            if (this.testButton != null)
            {
                this.testButton.Click += this.TestButton_Click;
            }
        }
    }
}
