/*
 * Shows a checkable list of incident values for one of four filter kinds and saves the user's
 * choice as a profile string through the desktop. On load the mode is read from
 * frmSetFilters.IncidentClass. Each mode sets the title and columns, fills the list from a
 * database query and pre-checks the items named in that mode's saved profile string. The select
 * buttons change check marks in the list only, and nothing is saved until Apply. Apply joins the
 * checked items, writes them back under the same key that load read, then closes the form;
 * mControlCount carries the mode from load to Apply.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel;
using System.Data;
using System.Drawing;
using System.Windows.Forms;
using Talbenor.SIS.GisLink.Library;
using Talbenor.WorkloadModeller.Database;
using DbSelect = Talbenor.WorkloadModeller.Database.Select;

namespace WorkloadModeller
{
    public class frmFilter : Form
    {
        private IContainer components;
        private Button btnClose;
        internal Label TitleLabel;
        internal Label DescriptionLabel;
        internal ListView FilterListView;
        internal ColumnHeader LeftColumn;
        internal GroupBox OptionsGroupBox;
        private ComboBox cmbDistrict;
        private Button btnRegion;
        internal ToolTip ItemToolTip;
        /// <summary>
        /// Desktop passed to every DesktopBridge profile read and write, so load and Apply use the
        /// same profile.
        /// </summary>
        private Desktop sisGIS;
        /// <summary>
        /// Filter mode 1 to 4, set on load and read again in Apply to pick the profile key.
        /// </summary>
        private int mControlCount;
        private Button btnUnSelAll;
        private Button btnSelAll;
        private Button btnSelNone;
        private Button btnSelAllInt;
        internal ColumnHeader RightColumn;
        private Button btnApply;

        public frmFilter(Desktop sisDesktop)
        {
            // Names set below run after InitializeComponent, so they replace the names the
            // designer assigned.
            this.InitializeComponent();
            this.sisGIS = sisDesktop;
            this.btnClose.Name = "btnClose";
            this.btnApply.Name = "btnApply";
            this.btnSelAll.Name = "btnSelAll";
            this.btnUnSelAll.Name = "btnUnSelAll";
            this.btnSelAllInt.Name = "btnSelAllInt";
            this.btnSelNone.Name = "btnSelSpecifiedInt";
            this.cmbDistrict.Name = "btnRegion";
            this.btnRegion.Name = "btnSelNone";
        }

        private void btnClose_Click(object sender, EventArgs e)
        {
            base.Close();
        }

        private void btnApply_Click(object sender, EventArgs e)
        {
            // Collects the text of the checked items, and the joined string is what load later
            // passes to CheckItemsMatching.
            ArrayList tempChanSelectStr = new ArrayList();
            ModellerUtilities.LoadCheckedItems(tempChanSelectStr, this.FilterListView);
            string PropNames = ModellerUtilities.JoinArrayList(tempChanSelectStr);
            // An unknown mode matches no case, so nothing is written, but the form still closes.
            switch (this.mControlCount)
            {
                case 1:
                    DesktopBridge.SetProfileString(this.sisGIS, "INCIDENT-CLASS-FILTER", PropNames);
                    break;
                case 2:
                    DesktopBridge.SetProfileString(this.sisGIS, "INCIDENT-CATEGORY-FILTER", PropNames);
                    break;
                case 3:
                    DesktopBridge.SetProfileString(this.sisGIS, "INCIDENT-TYPE-FILTER", PropNames);
                    break;
                case 4:
                    DesktopBridge.SetProfileString(this.sisGIS, "INCIDENT-WORKTYPE-FILTER", PropNames);
                    break;
            }
            this.Close();
        }

        private void frmResource_Load(object sender, EventArgs e)
        {
            // Both extra buttons start hidden, and only mode 3 shows them again.
            this.btnSelAllInt.Visible = false;
            this.btnSelNone.Visible = false;
            // The mode is taken from a static field at load time rather than in the constructor,
            // so it must be set before the form is shown.
            this.mControlCount = frmSetFilters.IncidentClass;
            switch (this.mControlCount)
            {
                case 1:
                    this.btnSelAllInt.Visible = false;
                    this.btnSelNone.Visible = false;
                    this.Text = "Incident Class Filter";
                    // Clears the designer's two columns before adding this mode's own column.
                    this.FilterListView.Columns.Clear();
                    this.FilterListView.Columns.Add("Class", 290);
                    // Mode 3 passes 0, 1 for its two columns where the single-column modes pass 0,
                    // -1; the empty default makes a missing profile entry pre-check nothing.
                    ModellerUtilities.FillListView(this.FilterListView, ModellerUtilities.Database.GetData(DbSelect.IncidentClass), 0, -1);
                    ModellerUtilities.CheckItemsMatching(this.FilterListView, DesktopBridge.GetProfileString(this.sisGIS, "INCIDENT-CLASS-FILTER", string.Empty));
                    break;
                case 2:
                    this.btnSelAllInt.Visible = false;
                    this.btnSelNone.Visible = false;
                    this.Text = "Incident Category Filter";
                    this.FilterListView.Columns.Clear();
                    this.FilterListView.Columns.Add("Category", 290);
                    ModellerUtilities.FillListView(this.FilterListView, ModellerUtilities.Database.GetData(DbSelect.IncidentCategory), 0, -1);
                    ModellerUtilities.CheckItemsMatching(this.FilterListView, DesktopBridge.GetProfileString(this.sisGIS, "INCIDENT-CATEGORY-FILTER", string.Empty));
                    this.OptionsGroupBox.Visible = true;
                    this.OptionsGroupBox.Enabled = false;
                    this.OptionsGroupBox.Visible = true;
                    this.OptionsGroupBox.Enabled = true;
                    // Only mode 2 fills the district combo used by the group box button.
                    ModellerUtilities.FillComboBox(this.cmbDistrict, ModellerUtilities.Database.GetData(DbSelect.DilNames));
                    break;
                case 3:
                    this.btnSelAllInt.Visible = true;
                    this.btnSelNone.Visible = true;
                    this.Text = "2 Digit Code Filter";
                    this.FilterListView.Columns.Clear();
                    this.FilterListView.Columns.Add("Code", 140);
                    this.FilterListView.Columns.Add("Type", 150);
                    // Mode 3 shows a code column and a type column, and CheckItemsMatching here
                    // matches against this filled list.
                    ModellerUtilities.FillListView(this.FilterListView, ModellerUtilities.Database.GetData(DbSelect.IncidentType), 0, 1);
                    ModellerUtilities.CheckItemsMatching(this.FilterListView, DesktopBridge.GetProfileString(this.sisGIS, "INCIDENT-TYPE-FILTER", string.Empty));
                    break;
                case 4:
                    this.btnSelAllInt.Visible = false;
                    this.btnSelNone.Visible = false;
                    this.Text = "Activation Category Filter";
                    this.FilterListView.Columns.Clear();
                    this.FilterListView.Columns.Add("Activation Category", 290);
                    ModellerUtilities.FillListView(this.FilterListView, ModellerUtilities.Database.GetData(DbSelect.IncidentWorkType), 0, -1);
                    ModellerUtilities.CheckItemsMatching(this.FilterListView, DesktopBridge.GetProfileString(this.sisGIS, "INCIDENT-WORKTYPE-FILTER", string.Empty));
                    break;
                default:
                    // Any mode outside 1 to 4 reports the value and closes without filling the
                    // list.
                    ModellerUtilities.ShowMessage("Incident filter type not intialised : " + this.mControlCount.ToString(), MessageBoxButtons.OK, MessageBoxIcon.Hand);
                    this.Close();
                    break;
            }
        }

        private void btnSelAll_Click(object sender, EventArgs e)
        {
            foreach (object item in this.FilterListView.Items)
            {
                ((ListViewItem)item).Checked = true;
            }
        }

        private void btnUnSelAll_Click(object sender, EventArgs e)
        {
            foreach (object item in this.FilterListView.Items)
            {
                ((ListViewItem)item).Checked = false;
            }
        }

        /// <summary>
        /// Compares upper-cased text, so "ab" matches an item "AB"; every matching item is set, and
        /// items not named keep their current state.
        /// </summary>
        public void SetItemCheckStatus(List<string> items, bool CheckIt)
        {
            foreach (string criteria in items)
            {
                foreach (ListViewItem lv in this.FilterListView.Items)
                {
                    if (lv.Text.ToUpper() == criteria.ToUpper())
                    {
                        lv.Checked = CheckIt;
                    }
                }
            }
        }

        private void btnSelAllInt_Click(object sender, EventArgs e)
        {
            // Checks each list item whose text is among the values returned for ISIncidents, and
            // leaves every other item as it is.
            this.SetItemCheckStatus(ModellerUtilities.GetColumnValues(DbSelect.ISIncidents, null, null, false, 0), true);
        }

        private void btnSelNone_Click(object sender, EventArgs e)
        {
            // Unchecks the same set that btnSelAllInt_Click checks, so the two buttons undo each
            // other.
            this.SetItemCheckStatus(ModellerUtilities.GetColumnValues(DbSelect.ISIncidents, null, null, false, 0), false);
        }

        private void btnSelSpecifiedInt_Click(object sender, EventArgs e)
        {
            string criteria = this.cmbDistrict.Text;
            // With a drop-down list combo, empty text means no district has been chosen.
            if (string.IsNullOrEmpty(criteria))
            {
                ModellerUtilities.ShowMessage("Please select a value from the 'District' list", MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
                return;
            }
            // Column 0 of each row returned for the chosen district is matched case-insensitively
            // against the item text; matches are only ever checked, never cleared.
            foreach (DataRow row in ModellerUtilities.Database.GetData(DbSelect.DilNamesVsISIncidents, criteria).Rows)
            {
                string lIncidentType = row[0].ToString().ToUpper();
                foreach (ListViewItem lv in this.FilterListView.Items)
                {
                    if (lIncidentType == lv.Text.ToUpper())
                    {
                        lv.Checked = true;
                    }
                }
            }
        }

        private void cmbDistrict_SelectedIndexChanged(object sender, EventArgs e)
        {
            // No selection clears the tooltip, because SelectedItem would be null.
            if (this.cmbDistrict.SelectedIndex == -1)
            {
                this.ItemToolTip.SetToolTip(this.cmbDistrict, string.Empty);
                return;
            }
            // The combo is 68 pixels wide, so the tooltip shows the selected text in full.
            this.ItemToolTip.SetToolTip(this.cmbDistrict, Convert.ToString(this.cmbDistrict.SelectedItem));
        }

        protected override void Dispose(bool disposing)
        {
            try
            {
                // The container owns ItemToolTip, so disposing it releases the tooltip too.
                if (disposing && this.components != null)
                {
                    this.components.Dispose();
                }
            }
            finally
            {
                // Runs in finally so the form is still disposed if disposing the container throws.
                base.Dispose(disposing);
            }
        }

        /// <summary>
        /// Builds the controls and wires the handlers. btnRegion's click goes to
        /// btnSelSpecifiedInt_Click, and Load goes to frmResource_Load. The group box starts
        /// hidden, and only mode 2 shows it.
        /// </summary>
        private void InitializeComponent()
        {
            this.components = new Container();
            ComponentResourceManager resources = new ComponentResourceManager(typeof(frmFilter));
            this.btnClose = new Button();
            this.btnApply = new Button();
            this.btnSelAll = new Button();
            this.btnUnSelAll = new Button();
            this.btnSelAllInt = new Button();
            this.btnSelNone = new Button();
            this.TitleLabel = new Label();
            this.DescriptionLabel = new Label();
            this.FilterListView = new ListView();
            this.LeftColumn = new ColumnHeader();
            this.RightColumn = new ColumnHeader();
            this.OptionsGroupBox = new GroupBox();
            this.cmbDistrict = new ComboBox();
            this.btnRegion = new Button();
            this.ItemToolTip = new ToolTip(this.components);
            this.OptionsGroupBox.SuspendLayout();
            this.SuspendLayout();
            this.btnClose.Anchor = AnchorStyles.Bottom | AnchorStyles.Right;
            this.btnClose.Location = new Point(336, 392);
            this.btnClose.Name = EmbeddedStringLoader.GetString(942342986);
            this.btnClose.Size = new Size(72, 26);
            this.btnClose.TabIndex = 0;
            this.btnClose.Text = EmbeddedStringLoader.GetString(942374248);
            this.btnClose.UseVisualStyleBackColor = true;
            this.btnClose.Click += new EventHandler(this.btnClose_Click);
            this.btnApply.Anchor = AnchorStyles.Bottom | AnchorStyles.Right;
            this.btnApply.Location = new Point(258, 392);
            this.btnApply.Name = EmbeddedStringLoader.GetString(942343099);
            this.btnApply.Size = new Size(72, 25);
            this.btnApply.TabIndex = 1;
            this.btnApply.Text = EmbeddedStringLoader.GetString(942366852);
            this.btnApply.UseVisualStyleBackColor = true;
            this.btnApply.Click += new EventHandler(this.btnApply_Click);
            this.btnSelAll.Anchor = AnchorStyles.Top | AnchorStyles.Right;
            this.btnSelAll.Location = new Point(336, 48);
            this.btnSelAll.Name = EmbeddedStringLoader.GetString(942392987);
            this.btnSelAll.Size = new Size(72, 25);
            this.btnSelAll.TabIndex = 3;
            this.btnSelAll.Text = EmbeddedStringLoader.GetString(942393015);
            this.btnSelAll.UseVisualStyleBackColor = true;
            this.btnSelAll.Click += new EventHandler(this.btnSelAll_Click);
            this.btnUnSelAll.Anchor = AnchorStyles.Top | AnchorStyles.Right;
            this.btnUnSelAll.Location = new Point(336, 79);
            this.btnUnSelAll.Name = EmbeddedStringLoader.GetString(942392974);
            this.btnUnSelAll.Size = new Size(72, 25);
            this.btnUnSelAll.TabIndex = 4;
            this.btnUnSelAll.Text = EmbeddedStringLoader.GetString(942368496);
            this.btnUnSelAll.UseVisualStyleBackColor = true;
            this.btnUnSelAll.Click += new EventHandler(this.btnUnSelAll_Click);
            this.btnSelAllInt.Anchor = AnchorStyles.Top | AnchorStyles.Right;
            this.btnSelAllInt.Location = new Point(336, 110);
            this.btnSelAllInt.Name = EmbeddedStringLoader.GetString(942397824);
            this.btnSelAllInt.Size = new Size(72, 25);
            this.btnSelAllInt.TabIndex = 5;
            this.btnSelAllInt.Text = EmbeddedStringLoader.GetString(942397854);
            this.btnSelAllInt.UseVisualStyleBackColor = true;
            this.btnSelAllInt.Click += new EventHandler(this.btnSelAllInt_Click);
            this.btnSelNone.Anchor = AnchorStyles.Top | AnchorStyles.Right;
            this.btnSelNone.Location = new Point(336, 141);
            this.btnSelNone.Name = EmbeddedStringLoader.GetString(942397870);
            this.btnSelNone.Size = new Size(72, 25);
            this.btnSelNone.TabIndex = 6;
            this.btnSelNone.Text = EmbeddedStringLoader.GetString(942397765);
            this.btnSelNone.UseVisualStyleBackColor = true;
            this.btnSelNone.Click += new EventHandler(this.btnSelNone_Click);
            this.TitleLabel.AutoSize = true;
            this.TitleLabel.Location = new Point(10, 9);
            this.TitleLabel.Name = EmbeddedStringLoader.GetString(942367356);
            this.TitleLabel.Size = new Size(199, 13);
            this.TitleLabel.TabIndex = 7;
            this.TitleLabel.Text = EmbeddedStringLoader.GetString(942397780);
            this.DescriptionLabel.AutoSize = true;
            this.DescriptionLabel.Location = new Point(10, 22);
            this.DescriptionLabel.Name = EmbeddedStringLoader.GetString(942373180);
            this.DescriptionLabel.Size = new Size(242, 13);
            this.DescriptionLabel.TabIndex = 8;
            this.DescriptionLabel.Text = EmbeddedStringLoader.GetString(942397702);
            this.FilterListView.Anchor = AnchorStyles.Top | AnchorStyles.Bottom | AnchorStyles.Left | AnchorStyles.Right;
            this.FilterListView.CheckBoxes = true;
            this.FilterListView.Columns.AddRange(new ColumnHeader[] { this.LeftColumn, this.RightColumn });
            this.FilterListView.HeaderStyle = ColumnHeaderStyle.Nonclickable;
            this.FilterListView.HideSelection = false;
            this.FilterListView.Location = new Point(12, 48);
            this.FilterListView.Name = EmbeddedStringLoader.GetString(942397753);
            this.FilterListView.Size = new Size(318, 338);
            this.FilterListView.TabIndex = 9;
            this.FilterListView.UseCompatibleStateImageBehavior = false;
            this.FilterListView.View = View.Details;
            this.LeftColumn.Width = 150;
            this.RightColumn.Width = 120;
            this.OptionsGroupBox.Anchor = AnchorStyles.Top | AnchorStyles.Right;
            this.OptionsGroupBox.Controls.Add(this.cmbDistrict);
            this.OptionsGroupBox.Controls.Add(this.btnRegion);
            this.OptionsGroupBox.Location = new Point(334, 172);
            this.OptionsGroupBox.Name = EmbeddedStringLoader.GetString(942398154);
            this.OptionsGroupBox.Size = new Size(78, 75);
            this.OptionsGroupBox.TabIndex = 10;
            this.OptionsGroupBox.TabStop = false;
            this.OptionsGroupBox.Text = EmbeddedStringLoader.GetString(942351219);
            this.OptionsGroupBox.Visible = false;
            this.cmbDistrict.Anchor = AnchorStyles.Top | AnchorStyles.Right;
            this.cmbDistrict.DropDownStyle = ComboBoxStyle.DropDownList;
            this.cmbDistrict.DropDownWidth = 106;
            this.cmbDistrict.FormattingEnabled = true;
            this.cmbDistrict.Location = new Point(2, 19);
            this.cmbDistrict.Name = EmbeddedStringLoader.GetString(942398179);
            this.cmbDistrict.Size = new Size(68, 21);
            this.cmbDistrict.TabIndex = 8;
            this.cmbDistrict.SelectedIndexChanged += new EventHandler(this.cmbDistrict_SelectedIndexChanged);
            this.btnRegion.Anchor = AnchorStyles.Top | AnchorStyles.Right;
            this.btnRegion.Location = new Point(2, 44);
            this.btnRegion.Name = EmbeddedStringLoader.GetString(942398085);
            this.btnRegion.Size = new Size(72, 25);
            this.btnRegion.TabIndex = 7;
            this.btnRegion.Text = EmbeddedStringLoader.GetString(942364178);
            this.btnRegion.UseVisualStyleBackColor = true;
            this.btnRegion.Click += new EventHandler(this.btnSelSpecifiedInt_Click);
            this.AutoScaleDimensions = new SizeF(6f, 13f);
            this.AutoScaleMode = AutoScaleMode.Font;
            this.ClientSize = new Size(416, 428);
            this.ControlBox = false;
            this.Controls.Add(this.OptionsGroupBox);
            this.Controls.Add(this.FilterListView);
            this.Controls.Add(this.DescriptionLabel);
            this.Controls.Add(this.TitleLabel);
            this.Controls.Add(this.btnSelNone);
            this.Controls.Add(this.btnSelAllInt);
            this.Controls.Add(this.btnUnSelAll);
            this.Controls.Add(this.btnSelAll);
            this.Controls.Add(this.btnApply);
            this.Controls.Add(this.btnClose);
            this.Icon = (Icon)resources.GetObject(EmbeddedStringLoader.GetString(942368919));
            this.Name = EmbeddedStringLoader.GetString(942398118);
            this.Text = EmbeddedStringLoader.GetString(942398118);
            this.Load += new EventHandler(this.frmResource_Load);
            this.OptionsGroupBox.ResumeLayout(false);
            this.ResumeLayout(false);
            this.PerformLayout();
        }
    }
}
