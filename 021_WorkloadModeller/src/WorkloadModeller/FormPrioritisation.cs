/*
 * Edits one prioritisation set in a dialog: a name, comment, limit and a grid of (type, value)
 * rows, each tying the set to an incident type, a life risk category or an incident number. On
 * load the two combo boxes are filled from the database; when the constructor got a set name, that
 * set is loaded into the fields and the name box is locked. Each add button checks its input,
 * rejects pairs that ItemExists already finds in the grid, and appends a row. Grid row changes and
 * name or limit edits rerun ValidateFormFields, which enables Save only when the grid has rows and
 * name and limit are filled. Save passes the fields and the grid to ClassPrioritisations, either
 * to insert a new set or to update the loaded one, and the Set* methods swap a control while
 * moving its event handler to the new one.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Data;
using System.Drawing;
using System.Linq;
using System.Text;
using System.Windows.Forms;
using Talbenor.WorkloadModeller.Database;
using DbSelect = Talbenor.WorkloadModeller.Database.Select;

namespace WorkloadModeller
{
    public class FormPrioritisation : Form
    {
        /// <summary>
        /// Holds the loaded set data and performs the save, update and name-existence checks; in
        /// edit mode OnFormLoad reads the comment, limit and elements from the last entry of its
        /// Sets list after LoadSet.
        /// </summary>
        private ClassPrioritisations prioritisations;
        private IContainer components;
        private DataGridView elementsGrid;
        private Button saveButton;
        private Button cancelButton;
        internal Label CommentLabel;
        internal Label NameLabel;
        internal TextBox CommentBox;
        private TextBox nameTextBox;
        internal Label LimitLabel;
        private TextBox limitTextBox;
        internal DataGridViewTextBoxColumn TypeColumn;
        internal DataGridViewTextBoxColumn ValueColumn;
        internal GroupBox RuleGroup;
        internal TextBox IncidentNumberBox;
        internal ComboBox LifeRiskCombo;
        internal ComboBox IncidentTypeCombo;
        private Button addTypeButton;
        internal Label IncidentNumberLabel;
        internal Label LifeRiskLabel;
        internal Label IncidentTypeLabel;
        private Button addNumberButton;
        private Button addRiskButton;
        /// <summary>
        /// Empty means new-set mode, non-empty means edit mode; OnFormLoad and OnSave both branch
        /// on this, so it must not change after construction.
        /// </summary>
        private string editSetName = string.Empty;

        /// <summary>
        /// All new item or edit existing.
        /// </summary>
        /// <param name="setName">If not set, show new item form else show edit item form
        /// with this item.</param>
        public FormPrioritisation(string setName = "")
        {
            // Must run first: the lines below rename controls that InitializeComponent creates,
            // replacing the Name values it assigned.
            InitializeComponent();

            editSetName = setName;
            prioritisations = new ClassPrioritisations();
            ElementsGrid().Name = "dataGrid_data";
            SaveButtonControl().Name = "button_save";
            CancelButtonControl().Name = "button_close";
            NameTextBox().Name = "textBox_name";
            LimitTextBox().Name = "textBox_limit";
            AddNumberButtonControl().Name = "button_incidentNumber_add";
            AddRiskButtonControl().Name = "button_lrc_add";
            AddTypeButtonControl().Name = "button_incidentType_add";
        }

        private void OnFormLoad(object sender, EventArgs e)
        {
            // Without a database neither the combo lists nor a set can be loaded, so the form
            // closes before touching any data.
            if (ModellerUtilities.Database == null)
            {
                Close();
                return;
            }

            // The combos are filled before any set is loaded, so they are populated in both new
            // and edit mode.
            ModellerUtilities.FillComboBox(IncidentTypeCombo, ModellerUtilities.Database.GetData(DbSelect.WorkloadModellerIncidentStandard));
            ModellerUtilities.FillComboBox(LifeRiskCombo, ModellerUtilities.Database.GetData(DbSelect.WorkloadModellerIncidentHighestPriority));

            if (!string.IsNullOrEmpty(editSetName))
            {
                Text = "Edit set";
                prioritisations.LoadSet(editSetName);

                NameTextBox().Text = editSetName;
                // The name identifies the set being updated, so it is locked in edit mode and
                // OnSave's update path always receives the loaded name.
                NameTextBox().Enabled = false;
                CommentBox.Text = prioritisations.Sets[prioritisations.Sets.Count - 1].Comment;
                LimitTextBox().Text = prioritisations.Sets[prioritisations.Sets.Count - 1].Limit.ToString();
                foreach (ClassPrioritisations.prioritisationSetElement item in prioritisations.Sets[prioritisations.Sets.Count - 1].elements)
                {
                    // Each row is added empty and then filled by index; Rows.Add raises RowsAdded,
                    // so ValidateFormFields runs once per row before its cells hold values.
                    DataGridViewRow row = new DataGridViewRow();
                    ElementsGrid().Rows.Add(row);
                    int index = ElementsGrid().RowCount - 1;
                    ElementsGrid().Rows[index].Cells[0].Value = item.AppliesToType;
                    ElementsGrid().Rows[index].Cells[1].Value = item.AppliesToValue;
                }
                SaveButtonControl().Text = "Update";
            }
            else
            {
                Text = "New set";
                NameTextBox().Enabled = true;
            }
            // Runs once after all fields are set, so Save's enabled state reflects the loaded
            // data; in new mode the grid and name are empty, so Save starts disabled.
            ValidateFormFields();
        }

        private void OnFormCancel(object sender, EventArgs e)
        {
            Close();
        }

        /// <summary>
        /// The limit is only checked for being non-blank, not parsed: for example 2 rows, name "A"
        /// and limit "x" enable Save, while 2 rows, limit "10" and a blank name leave it disabled.
        /// </summary>
        private void ValidateFormFields()
        {
            bool canSave = false;

            if (ElementsGrid().RowCount > 0
                & !string.IsNullOrWhiteSpace(LimitTextBox().Text)
                & !string.IsNullOrWhiteSpace(NameTextBox().Text))
            {
                canSave = true;
            }

            SaveButtonControl().Enabled = canSave;
        }

        private void OnAddIncidentType(object sender, EventArgs e)
        {
            // IncidentTypeCombo is not a drop-down list, so its text may be typed freely; only
            // blank input is rejected here.
            if (string.IsNullOrWhiteSpace(IncidentTypeCombo.Text))
            {
                ModellerUtilities.ShowMessage("Please select an incident type.", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Exclamation);
                return;
            }

            //  Check the item doesnt already exist.
            if (ItemExists(ClassPrioritisations.AppliesTo.IncidentType,
                IncidentTypeCombo.Text))
            {
                ModellerUtilities.ShowMessage("The associated property and value must be unique for each item.", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Exclamation);
                return;
            }

            DataGridViewRow row = new DataGridViewRow();
            ElementsGrid().Rows.Add(row);
            int index = ElementsGrid().RowCount - 1;
            // The type cell holds the AppliesString text for the enum value, which is the same
            // text ItemExists compares the type cell against.
            ElementsGrid().Rows[index].Cells[0].Value = ClassPrioritisations.AppliesString(ClassPrioritisations.AppliesTo.IncidentType);
            ElementsGrid().Rows[index].Cells[1].Value = IncidentTypeCombo.Text;
        }

        private void OnAddLifeRiskCategory(object sender, EventArgs e)
        {
            // LifeRiskCombo is a drop-down list, so blank text here means nothing has been
            // selected.
            if (string.IsNullOrWhiteSpace(LifeRiskCombo.Text))
            {
                ModellerUtilities.ShowMessage("Please enter an life risk category.", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Exclamation);
                return;
            }

            //  Check the item doesnt already exist.
            if (ItemExists(ClassPrioritisations.AppliesTo.LifeRiskCategory,
                LifeRiskCombo.Text))
            {
                ModellerUtilities.ShowMessage("The associated property and value must be unique for each item.", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Exclamation);
                return;
            }

            DataGridViewRow row = new DataGridViewRow();
            ElementsGrid().Rows.Add(row);
            int index = ElementsGrid().RowCount - 1;
            ElementsGrid().Rows[index].Cells[0].Value = ClassPrioritisations.AppliesString(ClassPrioritisations.AppliesTo.LifeRiskCategory);
            ElementsGrid().Rows[index].Cells[1].Value = LifeRiskCombo.Text;
        }

        /// <summary>
        /// Accepts several numbers separated by commas or spaces; valid, new, positive numbers are
        /// added as rows straight away, and every other piece is collected and reported together in
        /// one message after the loop.
        /// </summary>
        private void OnAddIncidentNumbers(object sender, EventArgs e)
        {
            if (string.IsNullOrWhiteSpace(IncidentNumberBox.Text))
            {
                ModellerUtilities.ShowMessage("Please enter one or more emergency standards.", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Exclamation);
                return;
            }

            StringBuilder checkStandards = new StringBuilder();

            // Commas become spaces and the text is split on single spaces, so "12, 0, abc, 12"
            // yields "12", "", "0", "", "abc", "", "12"; the empty pieces are skipped below, "12"
            // is added, "0" and "abc" are reported, and the second "12" is reported because the
            // first is already in the grid.
            string[] split = IncidentNumberBox.Text.Replace(',', ' ').Split(' ');
            foreach (string standard in split)
            {
                if (!string.IsNullOrWhiteSpace(standard))
                {
                    long isValid = -1;
                    // TryParse fails on non-numeric text and on values beyond the Int64 range;
                    // both fall through to the else-if branch and are reported.
                    if (Int64.TryParse(standard, out isValid))
                    {
                        if (isValid > 0)
                        {
                            //  Check the item doesnt already exist.
                            if (ItemExists(ClassPrioritisations.AppliesTo.IncidentNumber, isValid.ToString()))
                            {
                                // The newline goes before every entry except the first, so the
                                // message lists one rejected piece per line with no leading blank
                                // line.
                                if (checkStandards.Length > 0)
                                {
                                    checkStandards.Append('\n');
                                }
                                checkStandards.Append(standard);
                            }
                            else
                            {
                                DataGridViewRow row = new DataGridViewRow();
                                ElementsGrid().Rows.Add(row);
                                int index2 = ElementsGrid().RowCount - 1;
                                ElementsGrid().Rows[index2].Cells[0].Value = ClassPrioritisations.AppliesString(ClassPrioritisations.AppliesTo.IncidentNumber);
                                ElementsGrid().Rows[index2].Cells[1].Value = standard;
                            }
                        }
                        else
                        {
                            // Zero and negative numbers are reported as invalid rather than added.
                            if (checkStandards.Length > 0)
                            {
                                checkStandards.Append('\n');
                            }
                            checkStandards.Append(standard);
                        }
                    }
                    else if (!string.IsNullOrWhiteSpace(standard))
                    {
                        if (checkStandards.Length > 0)
                        {
                            checkStandards.Append('\n');
                        }
                        checkStandards.Append(standard);
                    }
                }
            }

            // Nothing is shown when every piece was accepted; rows already added stay in the grid
            // even when some pieces are reported.
            if (checkStandards.Length > 0)
            {
                ModellerUtilities.ShowMessage(string.Format("The following {0} entered invalid:\n{1}",
                    "standards were",
                    checkStandards.ToString()),
                    System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Exclamation);
            }
        }

        /// <summary>
        /// Check given property is associated with the given value.
        /// </summary>
        private bool ItemExists(ClassPrioritisations.AppliesTo appliesToType, string appliesToValue)
        {
            bool foundAssociation = false;
            // Every row is checked and the loop does not stop at a match, so the result is true if
            // any row matches both the type and the value.
            foreach (DataGridViewRow row in ElementsGrid().Rows)
            {
                string appliesProperty = row.Cells[0].Value.ToString();
                string appliesValue = row.Cells[1].Value.ToString();
                // Each case first matches the row's type cell against AppliesString for the
                // requested type, then compares values; rows of other types never match.
                switch (appliesToType)
                {
                    case ClassPrioritisations.AppliesTo.IncidentNumber:
                        if (string.Compare(appliesProperty,
                            ClassPrioritisations.AppliesString(ClassPrioritisations.AppliesTo.IncidentNumber),
                            culture: System.Globalization.CultureInfo.CurrentCulture,
                            options: System.Globalization.CompareOptions.IgnoreCase
                            | System.Globalization.CompareOptions.IgnoreKanaType
                            | System.Globalization.CompareOptions.IgnoreWidth) == 0)
                        {
                            // Both values are upper-cased and then compared under the current
                            // culture, ignoring case, kana type and width, so "fire" and "FIRE"
                            // count as the same value.
                            if (string.Compare(appliesValue.ToUpper(), appliesToValue.ToUpper(),
                                culture: System.Globalization.CultureInfo.CurrentCulture,
                                options: System.Globalization.CompareOptions.IgnoreCase
                                | System.Globalization.CompareOptions.IgnoreKanaType
                                | System.Globalization.CompareOptions.IgnoreWidth) == 0)
                            {
                                foundAssociation = true;
                            }
                        }
                        break;
                    case ClassPrioritisations.AppliesTo.IncidentType:
                        if (string.Compare(appliesProperty,
                            ClassPrioritisations.AppliesString(ClassPrioritisations.AppliesTo.IncidentType),
                            culture: System.Globalization.CultureInfo.CurrentCulture,
                            options: System.Globalization.CompareOptions.IgnoreCase
                            | System.Globalization.CompareOptions.IgnoreKanaType
                            | System.Globalization.CompareOptions.IgnoreWidth) == 0)
                        {
                            if (string.Compare(appliesValue.ToUpper(), appliesToValue.ToUpper(),
                                culture: System.Globalization.CultureInfo.CurrentCulture,
                                options: System.Globalization.CompareOptions.IgnoreCase
                                | System.Globalization.CompareOptions.IgnoreKanaType
                                | System.Globalization.CompareOptions.IgnoreWidth) == 0)
                            {
                                foundAssociation = true;
                            }
                        }
                        break;
                    case ClassPrioritisations.AppliesTo.LifeRiskCategory:
                        if (string.Compare(appliesProperty,
                            ClassPrioritisations.AppliesString(ClassPrioritisations.AppliesTo.LifeRiskCategory),
                            culture: System.Globalization.CultureInfo.CurrentCulture,
                            options: System.Globalization.CompareOptions.IgnoreCase
                            | System.Globalization.CompareOptions.IgnoreKanaType
                            | System.Globalization.CompareOptions.IgnoreWidth) == 0)
                        {
                            if (string.Compare(appliesValue.ToUpper(), appliesToValue.ToUpper(),
                                culture: System.Globalization.CultureInfo.CurrentCulture,
                                options: System.Globalization.CompareOptions.IgnoreCase
                                | System.Globalization.CompareOptions.IgnoreKanaType
                                | System.Globalization.CompareOptions.IgnoreWidth) == 0)
                            {
                                foundAssociation = true;
                            }
                        }
                        break;
                    default:
                        // Only the three handled enum values are accepted; any other value throws.
                        throw new Exception("Check ItemExists in FormAppliesTo.");
                }
            }
            return foundAssociation;
        }

        /// <summary>
        /// Row removal and addition both rerun the Save check, so deleting the last row disables
        /// Save.
        /// </summary>
        private void OnElementsRemoved(object sender, DataGridViewRowsRemovedEventArgs e)
        {
            ValidateFormFields();
        }

        private void OnElementsAdded(object sender, DataGridViewRowsAddedEventArgs e)
        {
            ValidateFormFields();
        }

        /// <summary>
        /// Name and limit edits rerun the Save check as they are typed.
        /// </summary>
        private void OnNameTextChanged(object sender, EventArgs e)
        {
            ValidateFormFields();
        }

        private void OnLimitTextChanged(object sender, EventArgs e)
        {
            ValidateFormFields();
        }

        /// <summary>
        /// The form stays open after saving, updating or rejecting, so the user closes it with the
        /// cancel button.
        /// </summary>
        private void OnSave(object sender, EventArgs e)
        {
            if (string.IsNullOrEmpty(editSetName))
            {
                //  If the item doesn't already exist, save it.
                if (!prioritisations.NameExists(NameTextBox().Text))
                {
                    prioritisations.SaveFromForm(NameTextBox().Text, CommentBox.Text, LimitTextBox().Text, ElementsGrid());
                    ModellerUtilities.ShowMessage(string.Format("Priortisation set '{0}' has been saved.", NameTextBox().Text), System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Exclamation);
                }
                else
                {
                    ModellerUtilities.ShowMessage(string.Format("The prioritisation set '{0}' already exists.", NameTextBox().Text), System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Exclamation);
                }
            }
            else //  Otherwise, update it.
            {
                // Edit mode skips the name check because the name box is locked to the loaded
                // set's name.
                prioritisations.UpdateFromForm(NameTextBox().Text, CommentBox.Text, LimitTextBox().Text, ElementsGrid());
                ModellerUtilities.ShowMessage("Prioritisation set updated.", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Exclamation);
            }
        }

        /// <summary>
        /// Frees the designer component container only on an explicit dispose; base.Dispose runs in
        /// finally so the form is released even if that throws.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            try
            {
                if (disposing && components != null)
                {
                    components.Dispose();
                }
            }
            finally
            {
                base.Dispose(disposing);
            }
        }

        /// <summary>
        /// Builds and places every control and wires its events; the grid sits inside RuleGroup,
        /// user row-adding is off and both columns are read-only, so rows come only from OnFormLoad
        /// and the add handlers, and removal is the only direct grid edit. Control names and texts
        /// come from EmbeddedStringLoader, and the constructor later overwrites several of those
        /// names.
        /// </summary>
        private void InitializeComponent()
        {
            ComponentResourceManager resources = new ComponentResourceManager(typeof(FormPrioritisation));
            elementsGrid = new DataGridView();
            TypeColumn = new DataGridViewTextBoxColumn();
            ValueColumn = new DataGridViewTextBoxColumn();
            saveButton = new Button();
            cancelButton = new Button();
            CommentLabel = new Label();
            NameLabel = new Label();
            CommentBox = new TextBox();
            nameTextBox = new TextBox();
            LimitLabel = new Label();
            limitTextBox = new TextBox();
            RuleGroup = new GroupBox();
            addNumberButton = new Button();
            addRiskButton = new Button();
            addTypeButton = new Button();
            IncidentNumberLabel = new Label();
            LifeRiskLabel = new Label();
            IncidentTypeLabel = new Label();
            IncidentNumberBox = new TextBox();
            LifeRiskCombo = new ComboBox();
            IncidentTypeCombo = new ComboBox();
            ((ISupportInitialize)elementsGrid).BeginInit();
            RuleGroup.SuspendLayout();
            SuspendLayout();
            //
            // elementsGrid
            //
            elementsGrid.AllowUserToAddRows = false;
            elementsGrid.Anchor = AnchorStyles.Top | AnchorStyles.Bottom | AnchorStyles.Left | AnchorStyles.Right;
            elementsGrid.ColumnHeadersHeightSizeMode = DataGridViewColumnHeadersHeightSizeMode.AutoSize;
            elementsGrid.Columns.AddRange(new DataGridViewColumn[] { TypeColumn, ValueColumn });
            elementsGrid.Location = new Point(6, 19);
            elementsGrid.Name = EmbeddedStringLoader.GetString(942364288);
            elementsGrid.Size = new Size(392, 171);
            elementsGrid.TabIndex = 0;
            elementsGrid.RowsAdded += OnElementsAdded;
            elementsGrid.RowsRemoved += OnElementsRemoved;
            //
            // TypeColumn
            //
            TypeColumn.HeaderText = EmbeddedStringLoader.GetString(942343692);
            TypeColumn.Name = EmbeddedStringLoader.GetString(942343696);
            TypeColumn.ReadOnly = true;
            TypeColumn.Width = 120;
            //
            // ValueColumn
            //
            ValueColumn.AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill;
            ValueColumn.HeaderText = EmbeddedStringLoader.GetString(942343714);
            ValueColumn.Name = EmbeddedStringLoader.GetString(942343734);
            ValueColumn.ReadOnly = true;
            //
            // saveButton
            //
            saveButton.Anchor = AnchorStyles.Bottom | AnchorStyles.Right;
            saveButton.Location = new Point(223, 404);
            saveButton.Name = EmbeddedStringLoader.GetString(942371069);
            saveButton.Size = new Size(81, 27);
            saveButton.TabIndex = 15;
            saveButton.Text = EmbeddedStringLoader.GetString(942370953);
            saveButton.UseVisualStyleBackColor = true;
            saveButton.Click += OnSave;
            //
            // cancelButton
            //
            cancelButton.Anchor = AnchorStyles.Bottom | AnchorStyles.Right;
            cancelButton.Location = new Point(335, 404);
            cancelButton.Name = EmbeddedStringLoader.GetString(942364360);
            cancelButton.Size = new Size(81, 26);
            cancelButton.TabIndex = 14;
            cancelButton.Text = EmbeddedStringLoader.GetString(942364379);
            cancelButton.UseVisualStyleBackColor = true;
            cancelButton.Click += OnFormCancel;
            //
            // CommentLabel
            //
            CommentLabel.Anchor = AnchorStyles.Bottom | AnchorStyles.Left | AnchorStyles.Right;
            CommentLabel.AutoSize = true;
            CommentLabel.Location = new Point(11, 381);
            CommentLabel.Name = EmbeddedStringLoader.GetString(942373180);
            CommentLabel.Size = new Size(51, 13);
            CommentLabel.TabIndex = 21;
            CommentLabel.Text = EmbeddedStringLoader.GetString(942371055);
            //
            // NameLabel
            //
            NameLabel.Anchor = AnchorStyles.Bottom | AnchorStyles.Left | AnchorStyles.Right;
            NameLabel.AutoSize = true;
            NameLabel.Location = new Point(11, 352);
            NameLabel.Name = EmbeddedStringLoader.GetString(942367356);
            NameLabel.Size = new Size(35, 13);
            NameLabel.TabIndex = 20;
            NameLabel.Text = EmbeddedStringLoader.GetString(942363460);
            //
            // CommentBox
            //
            CommentBox.Anchor = AnchorStyles.Bottom | AnchorStyles.Left | AnchorStyles.Right;
            CommentBox.Location = new Point(75, 378);
            CommentBox.Name = EmbeddedStringLoader.GetString(942374215);
            CommentBox.Size = new Size(341, 20);
            CommentBox.TabIndex = 19;
            //
            // nameTextBox
            //
            nameTextBox.Anchor = AnchorStyles.Bottom | AnchorStyles.Left | AnchorStyles.Right;
            nameTextBox.Location = new Point(75, 349);
            nameTextBox.Name = EmbeddedStringLoader.GetString(942344128);
            nameTextBox.Size = new Size(184, 20);
            nameTextBox.TabIndex = 18;
            nameTextBox.TextChanged += OnNameTextChanged;
            //
            // LimitLabel
            //
            LimitLabel.Anchor = AnchorStyles.Bottom | AnchorStyles.Left | AnchorStyles.Right;
            LimitLabel.AutoSize = true;
            LimitLabel.Location = new Point(11, 323);
            LimitLabel.Name = EmbeddedStringLoader.GetString(942373510);
            LimitLabel.Size = new Size(58, 13);
            LimitLabel.TabIndex = 23;
            LimitLabel.Text = EmbeddedStringLoader.GetString(942344147);
            //
            // limitTextBox
            //
            limitTextBox.Anchor = AnchorStyles.Bottom | AnchorStyles.Left;
            limitTextBox.Location = new Point(75, 320);
            limitTextBox.Name = EmbeddedStringLoader.GetString(942344174);
            limitTextBox.Size = new Size(49, 20);
            limitTextBox.TabIndex = 22;
            limitTextBox.TextChanged += OnLimitTextChanged;
            //
            // RuleGroup
            //
            RuleGroup.Anchor = AnchorStyles.Top | AnchorStyles.Bottom | AnchorStyles.Left | AnchorStyles.Right;
            RuleGroup.Controls.Add(addNumberButton);
            RuleGroup.Controls.Add(addRiskButton);
            RuleGroup.Controls.Add(addTypeButton);
            RuleGroup.Controls.Add(IncidentNumberLabel);
            RuleGroup.Controls.Add(LifeRiskLabel);
            RuleGroup.Controls.Add(IncidentTypeLabel);
            RuleGroup.Controls.Add(IncidentNumberBox);
            RuleGroup.Controls.Add(LifeRiskCombo);
            RuleGroup.Controls.Add(IncidentTypeCombo);
            RuleGroup.Controls.Add(elementsGrid);
            RuleGroup.Location = new Point(12, 12);
            RuleGroup.Name = EmbeddedStringLoader.GetString(942367808);
            RuleGroup.Size = new Size(404, 297);
            RuleGroup.TabIndex = 24;
            RuleGroup.TabStop = false;
            RuleGroup.Text = EmbeddedStringLoader.GetString(942344186);
            //
            // addNumberButton
            //
            addNumberButton.Anchor = AnchorStyles.Bottom | AnchorStyles.Right;
            addNumberButton.Location = new Point(321, 262);
            addNumberButton.Name = EmbeddedStringLoader.GetString(942344088);
            addNumberButton.Size = new Size(46, 26);
            addNumberButton.TabIndex = 9;
            addNumberButton.Text = EmbeddedStringLoader.GetString(942364317);
            addNumberButton.UseVisualStyleBackColor = true;
            addNumberButton.Click += OnAddIncidentNumbers;
            //
            // addRiskButton
            //
            addRiskButton.Anchor = AnchorStyles.Bottom | AnchorStyles.Right;
            addRiskButton.Location = new Point(321, 233);
            addRiskButton.Name = EmbeddedStringLoader.GetString(942344120);
            addRiskButton.Size = new Size(46, 26);
            addRiskButton.TabIndex = 8;
            addRiskButton.Text = EmbeddedStringLoader.GetString(942364317);
            addRiskButton.UseVisualStyleBackColor = true;
            addRiskButton.Click += OnAddLifeRiskCategory;
            //
            // addTypeButton
            //
            addTypeButton.Anchor = AnchorStyles.Bottom | AnchorStyles.Right;
            addTypeButton.Location = new Point(321, 201);
            addTypeButton.Name = EmbeddedStringLoader.GetString(942344029);
            addTypeButton.Size = new Size(46, 26);
            addTypeButton.TabIndex = 7;
            addTypeButton.Text = EmbeddedStringLoader.GetString(942364317);
            addTypeButton.UseVisualStyleBackColor = true;
            addTypeButton.Click += OnAddIncidentType;
            //
            // IncidentNumberLabel
            //
            IncidentNumberLabel.Anchor = AnchorStyles.Bottom | AnchorStyles.Left;
            IncidentNumberLabel.AutoSize = true;
            IncidentNumberLabel.Location = new Point(6, 267);
            IncidentNumberLabel.Name = EmbeddedStringLoader.GetString(942343293);
            IncidentNumberLabel.Size = new Size(94, 13);
            IncidentNumberLabel.TabIndex = 6;
            IncidentNumberLabel.Text = EmbeddedStringLoader.GetString(942344050);
            //
            // LifeRiskLabel
            //
            LifeRiskLabel.Anchor = AnchorStyles.Bottom | AnchorStyles.Left;
            LifeRiskLabel.AutoSize = true;
            LifeRiskLabel.Location = new Point(6, 237);
            LifeRiskLabel.Name = EmbeddedStringLoader.GetString(942343272);
            LifeRiskLabel.Size = new Size(87, 13);
            LifeRiskLabel.TabIndex = 5;
            LifeRiskLabel.Text = EmbeddedStringLoader.GetString(942359305);
            //
            // IncidentTypeLabel
            //
            IncidentTypeLabel.Anchor = AnchorStyles.Bottom | AnchorStyles.Left;
            IncidentTypeLabel.AutoSize = true;
            IncidentTypeLabel.Location = new Point(6, 207);
            IncidentTypeLabel.Name = EmbeddedStringLoader.GetString(942343245);
            IncidentTypeLabel.Size = new Size(68, 13);
            IncidentTypeLabel.TabIndex = 4;
            IncidentTypeLabel.Text = EmbeddedStringLoader.GetString(942359421);
            //
            // IncidentNumberBox
            //
            IncidentNumberBox.Anchor = AnchorStyles.Bottom | AnchorStyles.Left | AnchorStyles.Right;
            IncidentNumberBox.Location = new Point(109, 264);
            IncidentNumberBox.Name = EmbeddedStringLoader.GetString(942343947);
            IncidentNumberBox.Size = new Size(206, 20);
            IncidentNumberBox.TabIndex = 3;
            //
            // LifeRiskCombo
            //
            LifeRiskCombo.Anchor = AnchorStyles.Bottom | AnchorStyles.Left | AnchorStyles.Right;
            LifeRiskCombo.DropDownStyle = ComboBoxStyle.DropDownList;
            LifeRiskCombo.FormattingEnabled = true;
            LifeRiskCombo.Location = new Point(109, 234);
            LifeRiskCombo.Name = EmbeddedStringLoader.GetString(942343976);
            LifeRiskCombo.Size = new Size(206, 21);
            LifeRiskCombo.TabIndex = 2;
            //
            // IncidentTypeCombo
            //
            IncidentTypeCombo.Anchor = AnchorStyles.Bottom | AnchorStyles.Left | AnchorStyles.Right;
            IncidentTypeCombo.FormattingEnabled = true;
            IncidentTypeCombo.Location = new Point(109, 204);
            IncidentTypeCombo.Name = EmbeddedStringLoader.GetString(942348493);
            IncidentTypeCombo.Size = new Size(206, 21);
            IncidentTypeCombo.TabIndex = 1;
            //
            // FormPrioritisation
            //
            AutoScaleDimensions = new SizeF(6f, 13f);
            AutoScaleMode = AutoScaleMode.Font;
            ClientSize = new Size(428, 442);
            Controls.Add(RuleGroup);
            Controls.Add(LimitLabel);
            Controls.Add(limitTextBox);
            Controls.Add(CommentLabel);
            Controls.Add(NameLabel);
            Controls.Add(CommentBox);
            Controls.Add(nameTextBox);
            Controls.Add(saveButton);
            Controls.Add(cancelButton);
            Icon = (Icon)resources.GetObject(EmbeddedStringLoader.GetString(942368919));
            MaximizeBox = false;
            MinimizeBox = false;
            Name = EmbeddedStringLoader.GetString(942348513);
            Text = EmbeddedStringLoader.GetString(942348513);
            Load += OnFormLoad;
            ((ISupportInitialize)elementsGrid).EndInit();
            RuleGroup.ResumeLayout(false);
            RuleGroup.PerformLayout();
            ResumeLayout(false);
            PerformLayout();
        }

        /// <summary>
        /// The rest of the form reads the grid through this accessor, so a grid swapped in by
        /// SetElementsGrid is the one that is validated, filled and saved.
        /// </summary>
        internal DataGridView ElementsGrid()
        {
            return elementsGrid;
        }

        /// <summary>
        /// Detaches the row handlers from the old grid before attaching them to the new one, so the
        /// old grid no longer triggers validation and handlers are not attached twice; null is
        /// accepted and leaves no grid hooked. Only the field and handlers change, not which
        /// control sits in RuleGroup.
        /// </summary>
        internal void SetElementsGrid(DataGridView grid)
        {
            if (elementsGrid != null)
            {
                elementsGrid.RowsRemoved -= OnElementsRemoved;
                elementsGrid.RowsAdded -= OnElementsAdded;
            }
            elementsGrid = grid;
            if (elementsGrid != null)
            {
                elementsGrid.RowsRemoved += OnElementsRemoved;
                elementsGrid.RowsAdded += OnElementsAdded;
            }
        }

        internal Button SaveButtonControl()
        {
            return saveButton;
        }

        /// <summary>
        /// Moves the OnSave click handler from the current button to the given one;
        /// ValidateFormFields then enables or disables whichever button is stored here.
        /// </summary>
        internal void SetSaveButton(Button button)
        {
            if (saveButton != null)
            {
                saveButton.Click -= OnSave;
            }
            saveButton = button;
            if (saveButton != null)
            {
                saveButton.Click += OnSave;
            }
        }

        internal Button CancelButtonControl()
        {
            return cancelButton;
        }

        /// <summary>
        /// Same swap pattern for the cancel button and its OnFormCancel handler; a null button
        /// leaves no close handler attached.
        /// </summary>
        internal void SetCancelButton(Button button)
        {
            if (cancelButton != null)
            {
                cancelButton.Click -= OnFormCancel;
            }
            cancelButton = button;
            if (cancelButton != null)
            {
                cancelButton.Click += OnFormCancel;
            }
        }

        internal TextBox NameTextBox()
        {
            return nameTextBox;
        }

        /// <summary>
        /// Moves OnNameTextChanged to the new text box, so name edits keep rerunning the Save
        /// check; OnFormLoad and OnSave read the name from whichever box is stored.
        /// </summary>
        internal void SetNameTextBox(TextBox textBox)
        {
            if (nameTextBox != null)
            {
                nameTextBox.TextChanged -= OnNameTextChanged;
            }
            nameTextBox = textBox;
            if (nameTextBox != null)
            {
                nameTextBox.TextChanged += OnNameTextChanged;
            }
        }

        internal TextBox LimitTextBox()
        {
            return limitTextBox;
        }

        /// <summary>
        /// Moves OnLimitTextChanged to the new text box; the limit text passed to save and update
        /// comes from the box stored here.
        /// </summary>
        internal void SetLimitTextBox(TextBox textBox)
        {
            if (limitTextBox != null)
            {
                limitTextBox.TextChanged -= OnLimitTextChanged;
            }
            limitTextBox = textBox;
            if (limitTextBox != null)
            {
                limitTextBox.TextChanged += OnLimitTextChanged;
            }
        }

        internal Button AddTypeButtonControl()
        {
            return addTypeButton;
        }

        /// <summary>
        /// Moves OnAddIncidentType to the new button; the handler still reads IncidentTypeCombo,
        /// not anything tied to the button.
        /// </summary>
        internal void SetAddTypeButton(Button button)
        {
            if (addTypeButton != null)
            {
                addTypeButton.Click -= OnAddIncidentType;
            }
            addTypeButton = button;
            if (addTypeButton != null)
            {
                addTypeButton.Click += OnAddIncidentType;
            }
        }

        internal Button AddNumberButtonControl()
        {
            return addNumberButton;
        }

        /// <summary>
        /// Moves OnAddIncidentNumbers to the new button; parsing still reads IncidentNumberBox.
        /// </summary>
        internal void SetAddNumberButton(Button button)
        {
            if (addNumberButton != null)
            {
                addNumberButton.Click -= OnAddIncidentNumbers;
            }
            addNumberButton = button;
            if (addNumberButton != null)
            {
                addNumberButton.Click += OnAddIncidentNumbers;
            }
        }

        internal Button AddRiskButtonControl()
        {
            return addRiskButton;
        }

        /// <summary>
        /// Moves OnAddLifeRiskCategory to the new button; the handler still reads LifeRiskCombo.
        /// </summary>
        internal void SetAddRiskButton(Button button)
        {
            if (addRiskButton != null)
            {
                addRiskButton.Click -= OnAddLifeRiskCategory;
            }
            addRiskButton = button;
            if (addRiskButton != null)
            {
                addRiskButton.Click += OnAddLifeRiskCategory;
            }
        }
    }
}
