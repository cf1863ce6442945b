/*
 * Collects the details of a new station in a modal dialog and inserts it into the database. The
 * constructor stores the coordinates of the chosen location. The Load handler writes them into the
 * X and Y boxes, sets the combo box defaults and lists the network names. The OK handler checks
 * each field in turn and stops at the first one that fails, leaving the dialog open. It closes
 * with DialogResult.OK only when the insert reports success, while Cancel closes it with
 * DialogResult.Cancel.
 */
using System;
using System.Data;
using System.Drawing;
using System.Collections.Generic;
using System.Runtime.CompilerServices;
using System.Windows.Forms;
using Talbenor.WorkloadModeller.Database;
using DbSelect = Talbenor.WorkloadModeller.Database.Select;

namespace WorkloadModeller
{
    public class FormNewStation : System.Windows.Forms.Form
    {
        /// <summary>
        /// Starts as the coordinate passed to the constructor and is only used to prefill the form;
        /// ButtonOK_Click overwrites it with the parsed X box value before inserting.
        /// </summary>
        double xCoordinate;
        double yCoordinate;
        private System.ComponentModel.IContainer components;
        private System.Windows.Forms.Button ButtonOK;
        private System.Windows.Forms.Button ButtonCancel;
        internal System.Windows.Forms.TextBox nameTextBox;
        internal System.Windows.Forms.Label nameLabel;
        internal System.Windows.Forms.Label descriptionLabel;
        internal System.Windows.Forms.TextBox descriptionTextBox;
        internal System.Windows.Forms.Label xLabel;
        internal System.Windows.Forms.TextBox xTextBox;
        internal System.Windows.Forms.Label yLabel;
        internal System.Windows.Forms.TextBox yTextBox;
        internal System.Windows.Forms.Label directionLabel;
        internal System.Windows.Forms.ComboBox directionComboBox;
        internal System.Windows.Forms.Label capacityLabel;
        internal System.Windows.Forms.TextBox capacityTextBox;
        internal System.Windows.Forms.ComboBox typeComboBox;
        internal System.Windows.Forms.Label typeLabel;
        internal System.Windows.Forms.Label nameHelpLabel;
        internal System.Windows.Forms.ToolTip helpToolTip;
        internal System.Windows.Forms.Label xHelpLabel;
        internal System.Windows.Forms.Label yHelpLabel;
        internal System.Windows.Forms.Label directionHelpLabel;
        internal System.Windows.Forms.Label countLabel;
        internal System.Windows.Forms.TextBox countTextBox;
        internal System.Windows.Forms.Label countSuffixLabel;

        /// <summary>
        /// InitializeComponent must run first because it creates the buttons that are renamed
        /// below; the coordinates are only shown later, when the Load event fires.
        /// </summary>
        public FormNewStation(double stationX, double stationY)
        {
            InitializeComponent();
            // store the X and Y from the selected location
            xCoordinate = stationX;
            yCoordinate = stationY;
            // rename the cancel and ok buttons so they can be found by name
            ButtonOK.Name = "ButtonOK";
            ButtonCancel.Name = "ButtonCancel";
        }
        //Form overrides dispose to clean up the component list.
        protected override void Dispose(bool disposing)
        {
            // base.Dispose sits in the finally block so the form is still torn down even if
            // disposing the component container throws.
            try
            {
                if (disposing)
                {
                    if (components != null)
                    {
                        components.Dispose();
                    }
                }
            }
            finally
            {
                base.Dispose(disposing);
            }
        }
        
        #region Windows Form Designer generated code
        private void InitializeComponent()
        {
            this.components = new System.ComponentModel.Container();
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(FormNewStation));
            ButtonOK = new System.Windows.Forms.Button();
            ButtonCancel = new System.Windows.Forms.Button();
            nameTextBox = new System.Windows.Forms.TextBox();
            nameLabel = new System.Windows.Forms.Label();
            descriptionLabel = new System.Windows.Forms.Label();
            descriptionTextBox = new System.Windows.Forms.TextBox();
            xLabel = new System.Windows.Forms.Label();
            xTextBox = new System.Windows.Forms.TextBox();
            yLabel = new System.Windows.Forms.Label();
            yTextBox = new System.Windows.Forms.TextBox();
            directionLabel = new System.Windows.Forms.Label();
            directionComboBox = new System.Windows.Forms.ComboBox();
            capacityLabel = new System.Windows.Forms.Label();
            capacityTextBox = new System.Windows.Forms.TextBox();
            typeComboBox = new System.Windows.Forms.ComboBox();
            typeLabel = new System.Windows.Forms.Label();
            nameHelpLabel = new System.Windows.Forms.Label();
            helpToolTip = new System.Windows.Forms.ToolTip(components);
            xHelpLabel = new System.Windows.Forms.Label();
            yHelpLabel = new System.Windows.Forms.Label();
            directionHelpLabel = new System.Windows.Forms.Label();
            countLabel = new System.Windows.Forms.Label();
            countTextBox = new System.Windows.Forms.TextBox();
            countSuffixLabel = new System.Windows.Forms.Label();
            this.SuspendLayout();
            // 
            // ButtonOK
            // 
            this.ButtonOK.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
            this.ButtonOK.Location = new System.Drawing.Point(172, 235);
            this.ButtonOK.Name = "ButtonOK";
            this.ButtonOK.Size = new System.Drawing.Size(72, 25);
            this.ButtonOK.TabIndex = 3;
            this.ButtonOK.Text = "&OK";
            this.ButtonOK.UseVisualStyleBackColor = true;
            this.ButtonOK.Click += new System.EventHandler(ButtonOK_Click);
            // 
            // ButtonCancel
            // 
            this.ButtonCancel.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
            this.ButtonCancel.Location = new System.Drawing.Point(250, 235);
            this.ButtonCancel.Name = "ButtonCancel";
            this.ButtonCancel.Size = new System.Drawing.Size(72, 26);
            this.ButtonCancel.TabIndex = 2;
            this.ButtonCancel.Text = "&Cancel";
            this.ButtonCancel.UseVisualStyleBackColor = true;
            this.ButtonCancel.Click += new System.EventHandler(ButtonCancel_Click);
            // 
            // nameTextBox
            // 
            this.nameTextBox.Location = new System.Drawing.Point(100, 12);
            this.nameTextBox.Name = "TextBoxName";
            this.nameTextBox.Size = new System.Drawing.Size(200, 20);
            this.nameTextBox.TabIndex = 4;
            // 
            // nameLabel
            // 
            this.nameLabel.AutoSize = true;
            this.nameLabel.Location = new System.Drawing.Point(12, 15);
            this.nameLabel.Name = "Label_Name";
            this.nameLabel.Size = new System.Drawing.Size(18, 13);
            this.nameLabel.TabIndex = 5;
            this.nameLabel.Text = "Name";
            // 
            // descriptionLabel
            // 
            this.descriptionLabel.AutoSize = true;
            this.descriptionLabel.Location = new System.Drawing.Point(12, 41);
            this.descriptionLabel.Name = "Label_Description";
            this.descriptionLabel.Size = new System.Drawing.Size(35, 13);
            this.descriptionLabel.TabIndex = 7;
            this.descriptionLabel.Text = "Description";
            // 
            // descriptionTextBox
            // 
            this.descriptionTextBox.Location = new System.Drawing.Point(100, 38);
            this.descriptionTextBox.Name = "TextBoxDescription";
            this.descriptionTextBox.Size = new System.Drawing.Size(200, 20);
            this.descriptionTextBox.TabIndex = 6;
            // 
            // xLabel
            // 
            this.xLabel.AutoSize = true;
            this.xLabel.Location = new System.Drawing.Point(12, 67);
            this.xLabel.Name = "Label_X";
            this.xLabel.Size = new System.Drawing.Size(42, 13);
            this.xLabel.TabIndex = 9;
            this.xLabel.Text = "X=";
            // 
            // xTextBox
            // 
            this.xTextBox.Location = new System.Drawing.Point(100, 64);
            this.xTextBox.Name = "TextBoxX";
            this.xTextBox.Size = new System.Drawing.Size(200, 20);
            this.xTextBox.TabIndex = 8;
            // 
            // yLabel
            // 
            this.yLabel.AutoSize = true;
            this.yLabel.Location = new System.Drawing.Point(12, 93);
            this.yLabel.Name = "Label_Y";
            this.yLabel.Size = new System.Drawing.Size(47, 13);
            this.yLabel.TabIndex = 11;
            this.yLabel.Text = "Y=";
            // 
            // yTextBox
            // 
            this.yTextBox.Location = new System.Drawing.Point(100, 90);
            this.yTextBox.Name = "TextBoxY";
            this.yTextBox.Size = new System.Drawing.Size(200, 20);
            this.yTextBox.TabIndex = 10;
            // 
            // directionLabel
            // 
            this.directionLabel.AutoSize = true;
            this.directionLabel.Location = new System.Drawing.Point(12, 120);
            this.directionLabel.Name = "Label_Capacity";
            this.directionLabel.Size = new System.Drawing.Size(64, 13);
            this.directionLabel.TabIndex = 12;
            this.directionLabel.Text = "Capacity";
            // 
            // directionComboBox
            // 
            this.directionComboBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.directionComboBox.FormattingEnabled = true;
            this.directionComboBox.Items.AddRange(new object[] {
            "Infinite",
            "Finite"});
            this.directionComboBox.Location = new System.Drawing.Point(100, 116);
            this.directionComboBox.Name = "ComboBoxCapacity";
            this.directionComboBox.Size = new System.Drawing.Size(73, 21);
            this.directionComboBox.TabIndex = 13;
            // 
            // capacityLabel
            // 
            this.capacityLabel.AutoSize = true;
            this.capacityLabel.Location = new System.Drawing.Point(12, 146);
            this.capacityLabel.Name = "Label_ParentStation";
            this.capacityLabel.Size = new System.Drawing.Size(82, 13);
            this.capacityLabel.TabIndex = 15;
            this.capacityLabel.Text = "Parent Station ID";
            // 
            // capacityTextBox
            // 
            this.capacityTextBox.Location = new System.Drawing.Point(100, 143);
            this.capacityTextBox.Name = "TextBoxParentStation";
            this.capacityTextBox.Size = new System.Drawing.Size(34, 20);
            this.capacityTextBox.TabIndex = 14;
            // 
            // typeComboBox
            // 
            this.typeComboBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.typeComboBox.FormattingEnabled = true;
            this.typeComboBox.Location = new System.Drawing.Point(100, 169);
            this.typeComboBox.Name = "ComboBoxFromNetwork";
            this.typeComboBox.Size = new System.Drawing.Size(200, 21);
            this.typeComboBox.TabIndex = 17;
            // 
            // typeLabel
            // 
            this.typeLabel.AutoSize = true;
            this.typeLabel.Location = new System.Drawing.Point(12, 173);
            this.typeLabel.Name = "Label_FromNetwork";
            this.typeLabel.Size = new System.Drawing.Size(80, 13);
            this.typeLabel.TabIndex = 16;
            this.typeLabel.Text = "From Network";
            // 
            // nameHelpLabel
            // 
            this.nameHelpLabel.AutoSize = true;
            this.nameHelpLabel.Location = new System.Drawing.Point(306, 15);
            this.nameHelpLabel.Name = "Label_Time";
            this.nameHelpLabel.Size = new System.Drawing.Size(11, 13);
            this.nameHelpLabel.TabIndex = 18;
            this.nameHelpLabel.Text = "?";
            this.helpToolTip.SetToolTip(this.nameHelpLabel, "The time taken to move through the station (HH:MM:SS.SSS|)");
            // 
            // xHelpLabel
            // 
            this.xHelpLabel.AutoSize = true;
            this.xHelpLabel.Location = new System.Drawing.Point(306, 67);
            this.xHelpLabel.Name = "Label7";
            this.xHelpLabel.Size = new System.Drawing.Size(11, 13);
            this.xHelpLabel.TabIndex = 19;
            this.xHelpLabel.Text = "?";
            this.helpToolTip.SetToolTip(this.xHelpLabel, "The time taken to move through the station (HH:MM:SS.SSS|)");
            // 
            // yHelpLabel
            // 
            this.yHelpLabel.AutoSize = true;
            this.yHelpLabel.Location = new System.Drawing.Point(306, 93);
            this.yHelpLabel.Name = "Label8";
            this.yHelpLabel.Size = new System.Drawing.Size(11, 13);
            this.yHelpLabel.TabIndex = 20;
            this.yHelpLabel.Text = "?";
            this.helpToolTip.SetToolTip(this.yHelpLabel, "The time taken to move through the station (HH:MM:SS.SSS|)");
            // 
            // directionHelpLabel
            // 
            this.directionHelpLabel.AutoSize = true;
            this.directionHelpLabel.Location = new System.Drawing.Point(179, 120);
            this.directionHelpLabel.Name = "Label9";
            this.directionHelpLabel.Size = new System.Drawing.Size(11, 13);
            this.directionHelpLabel.TabIndex = 21;
            this.directionHelpLabel.Text = "?";
            this.helpToolTip.SetToolTip(this.directionHelpLabel, "The time taken to move through the station (HH:MM:SS.SSS|)");
            // 
            // countLabel
            // 
            this.countLabel.AutoSize = true;
            this.countLabel.Location = new System.Drawing.Point(12, 199);
            this.countLabel.Name = "Label10";
            this.countLabel.Size = new System.Drawing.Size(59, 13);
            this.countLabel.TabIndex = 23;
            this.countLabel.Text = "Trans. Time";
            // 
            // countTextBox
            // 
            this.countTextBox.Location = new System.Drawing.Point(100, 196);
            this.countTextBox.Name = "TextBoxTime";
            this.countTextBox.Size = new System.Drawing.Size(34, 20);
            this.countTextBox.TabIndex = 22;
            // 
            // countSuffixLabel
            // 
            this.countSuffixLabel.AutoSize = true;
            this.countSuffixLabel.Location = new System.Drawing.Point(140, 199);
            this.countSuffixLabel.Name = "Label11";
            this.countSuffixLabel.Size = new System.Drawing.Size(43, 13);
            this.countSuffixLabel.TabIndex = 24;
            this.countSuffixLabel.Text = "seconds";
            // 
            // FormNewStation
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(334, 273);
            this.ControlBox = false;
            this.Controls.Add(this.countSuffixLabel);
            this.Controls.Add(this.countLabel);
            this.Controls.Add(this.countTextBox);
            this.Controls.Add(this.directionHelpLabel);
            this.Controls.Add(this.yHelpLabel);
            this.Controls.Add(this.xHelpLabel);
            this.Controls.Add(this.nameHelpLabel);
            this.Controls.Add(this.typeComboBox);
            this.Controls.Add(this.typeLabel);
            this.Controls.Add(this.capacityLabel);
            this.Controls.Add(this.capacityTextBox);
            this.Controls.Add(this.directionComboBox);
            this.Controls.Add(this.directionLabel);
            this.Controls.Add(this.yLabel);
            this.Controls.Add(this.yTextBox);
            this.Controls.Add(this.xLabel);
            this.Controls.Add(this.xTextBox);
            this.Controls.Add(this.descriptionLabel);
            this.Controls.Add(this.descriptionTextBox);
            this.Controls.Add(this.nameLabel);
            this.Controls.Add(this.nameTextBox);
            this.Controls.Add(this.ButtonOK);
            this.Controls.Add(this.ButtonCancel);
            this.Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
            this.Name = "FormNewStation";
            this.Text = "Add new station";
            this.Load += new System.EventHandler(FormNewStation_Load);
            this.ResumeLayout(false);
            this.PerformLayout();
        }

        #endregion Windows Form Designer generated code

        /// <summary>
        /// Synchronized makes each accessor lock on the form instance, so a get cannot overlap a
        /// set on another thread.
        /// </summary>
        [MethodImpl(MethodImplOptions.Synchronized)]
        internal System.Windows.Forms.Button GetOkButton()
        {
            return ButtonOK;
        }

        [MethodImpl(MethodImplOptions.Synchronized)]
        internal void SetOkButton(System.Windows.Forms.Button button)
        {
            // Removes the handler from the outgoing button before the swap, so that button no
            // longer runs ButtonOK_Click. Passing null clears the field and attaches nothing.
            if (ButtonOK != null)
            {
                ButtonOK.Click -= new System.EventHandler(ButtonOK_Click);
            }
            ButtonOK = button;
            if (ButtonOK != null)
            {
                ButtonOK.Click += new System.EventHandler(ButtonOK_Click);
            }
        }

        [MethodImpl(MethodImplOptions.Synchronized)]
        internal System.Windows.Forms.Button GetCancelButton()
        {
            return ButtonCancel;
        }

        /// <summary>
        /// Uses the same unhook, swap and rehook steps as SetOkButton, applied to the Cancel button
        /// and its handler.
        /// </summary>
        [MethodImpl(MethodImplOptions.Synchronized)]
        internal void SetCancelButton(System.Windows.Forms.Button button)
        {
            if (ButtonCancel != null)
            {
                ButtonCancel.Click -= new System.EventHandler(ButtonCancel_Click);
            }
            ButtonCancel = button;
            if (ButtonCancel != null)
            {
                ButtonCancel.Click += new System.EventHandler(ButtonCancel_Click);
            }
        }

        #region Event Handlers
        /// <summary>
        /// Fills the dialog with the default values for the new station
        /// </summary>
        private void FormNewStation_Load(object sender, System.EventArgs e)
        {
            // insert the default X and Y into the form
            xTextBox.Text = String.Format("{0:f}", xCoordinate);
            yTextBox.Text = String.Format("{0:f}", yCoordinate);
            // select second item in the combo box
            directionComboBox.SelectedIndex = 1;
            // set the list
            List<string> names = ModellerUtilities.GetColumnValues(DbSelect.NetworksTable, null, null, false, 0);
            // insert null value
            typeComboBox.Items.Add(ModellerUtilities.DefaultCaption);
            // Network names are added after the default caption, so index 0 is always the caption
            // and index k holds names[k-1]. The combo box text, caption included, is what gets
            // passed to the insert.
            foreach (string name in names)
            {
                typeComboBox.Items.Add(name);
            }
            // select default option
            typeComboBox.SelectedIndex = 0;
        }
        /// <summary>
        /// No station is added to the matrix because the user clicked cancel
        /// </summary>
        private void ButtonCancel_Click(object sender, System.EventArgs e)
        {
            //Just close the dialog
            this.DialogResult = DialogResult.Cancel;
            // DialogResult is set before Close so that the code that showed the dialog reads
            // Cancel.
            this.Close();
        }
        /// <summary>
        /// Validates the entered values, ensuring the station name exists and is unique, and inserts the station
        /// </summary>
        private void ButtonOK_Click(object sender, System.EventArgs e)
        {
            //Exit test if station name is empty
            if (string.IsNullOrWhiteSpace(nameTextBox.Text))
            {
                // Whitespace-only names are rejected too. The return keeps the dialog open so the
                // user can correct the entry.
                MessageBox.Show(
                    "Station necessitates a name.",
                    ModellerUtilities.AppTitle,
                    MessageBoxButtons.OK,
                    MessageBoxIcon.Warning);
                return;
            }
            //Exit test if station name already exists
            DataTable dataTable = ModellerUtilities.Database.GetData(DbSelect.StationsTable);
            // Compares column 0 of each station row with the typed name, ignoring case, so "Depot"
            // clashes with "DEPOT". The text is not trimmed, so " Depot" counts as a different
            // name.
            for (int i = 0, loopTo = dataTable.Rows.Count - 1; i <= loopTo; i++)
            {
                if (string.Equals(Convert.ToString(dataTable.Rows[i][0]), nameTextBox.Text, StringComparison.OrdinalIgnoreCase))
                {
                    MessageBox.Show(
                        "Failed: Station name must be unique.",
                        ModellerUtilities.AppTitle,
                        MessageBoxButtons.OK,
                        MessageBoxIcon.Warning);
                    return;
                }
            }
            // check coordinates restraints
            try
            {
                // Parsing follows the current culture. The bare catch turns any failure, including
                // an empty box or a value outside the double range, into the warning below.
                xCoordinate = Convert.ToDouble(xTextBox.Text);
            }
            catch
            {
                MessageBox.Show(
                    "X coordinate for station must be numerical.",
                    ModellerUtilities.AppTitle,
                    MessageBoxButtons.OK,
                    MessageBoxIcon.Warning);
                return;
            }
            try
            {
                yCoordinate = Convert.ToDouble(yTextBox.Text);
            }
            catch
            {
                MessageBox.Show(
                    "Y coordinate for station must be numerical.",
                    ModellerUtilities.AppTitle,
                    MessageBoxButtons.OK,
                    MessageBoxIcon.Warning);
                return;
            }
            // check station id restraints
            int stationId = -1;
            // A blank box leaves stationId at -1, which is what gets inserted. "0" is accepted,
            // "-3" hits the explicit check, and "abc" or a value beyond Int32 is caught below;
            // both paths show the same message.
            if (!string.IsNullOrWhiteSpace(capacityTextBox.Text))
            {
                try
                {
                    stationId = Convert.ToInt32(capacityTextBox.Text);
                    if (stationId < 0)
                    {
                        MessageBox.Show(
                            "Station ID must be numerical and positive.",
                            ModellerUtilities.AppTitle,
                            MessageBoxButtons.OK,
                            MessageBoxIcon.Warning);
                        return;
                    }
                }
                catch
                {
                    MessageBox.Show(
                        "Station ID must be numerical and positive.",
                        ModellerUtilities.AppTitle,
                        MessageBoxButtons.OK,
                        MessageBoxIcon.Warning);
                    return;
                }
            }
            //transition time number or nothing
            int transitionTimeSeconds = -1;
            // A blank box leaves transitionTimeSeconds at -1. A failed TryParse sets it to 0, but
            // the return that follows means that value is never used.
            if (!string.IsNullOrWhiteSpace(countTextBox.Text))
            {
                if (int.TryParse(countTextBox.Text, out transitionTimeSeconds) == false)
                {
                    MessageBox.Show(
                        "Transition delay must be numerical and positive.",
                        ModellerUtilities.AppTitle,
                        MessageBoxButtons.OK,
                        MessageBoxIcon.Warning);
                    return;
                }
            }
            // insert the new station
            if (ModellerUtilities.Database.InsertBaseRecord(
                nameTextBox.Text,
                descriptionTextBox.Text,
                directionComboBox.SelectedIndex == 0,
                stationId,
                typeComboBox.Text,
                transitionTimeSeconds,
                xCoordinate,
                yCoordinate))
            {
                // The combo box holding "Infinite" and "Finite" is sent as true only for index 0,
                // "Infinite". If InsertBaseRecord returns false, this handler shows nothing and
                // the dialog stays open.
                this.DialogResult = DialogResult.OK;
                this.Close();
            }
        }
        #endregion Event Handlers
    }
}
