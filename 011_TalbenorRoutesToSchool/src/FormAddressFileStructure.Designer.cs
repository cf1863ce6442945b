namespace Talbenor.RoutesToSchool
{
    partial class FormAddressFileStructure
    {
        private System.ComponentModel.IContainer components = null;

        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        private void InitializeComponent()
        {
            System.Windows.Forms.DataGridViewCellStyle headerStyle = new System.Windows.Forms.DataGridViewCellStyle();
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(FormAddressFileStructure));
            this.buttonCancel = new System.Windows.Forms.Button();
            this.buttonOK = new System.Windows.Forms.Button();
            this.groupBoxPreview = new System.Windows.Forms.GroupBox();
            this.dataGridView = new System.Windows.Forms.DataGridView();
            this.groupBoxColumns = new System.Windows.Forms.GroupBox();
            this.comboBoxPostcode = new System.Windows.Forms.ComboBox();
            this.labelPostcode = new System.Windows.Forms.Label();
            this.labelNorthing = new System.Windows.Forms.Label();
            this.labelAddress = new System.Windows.Forms.Label();
            this.comboBoxNorthing = new System.Windows.Forms.ComboBox();
            this.comboBoxAddress = new System.Windows.Forms.ComboBox();
            this.labelEasting = new System.Windows.Forms.Label();
            this.comboBoxEasting = new System.Windows.Forms.ComboBox();
            this.groupBoxGazetteer = new System.Windows.Forms.GroupBox();
            this.labelAddressField = new System.Windows.Forms.Label();
            this.comboBoxAddressFields = new System.Windows.Forms.ComboBox();
            this.checkBoxFirstRowHeader = new System.Windows.Forms.CheckBox();
            this.groupBoxPreview.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.dataGridView)).BeginInit();
            this.groupBoxColumns.SuspendLayout();
            this.groupBoxGazetteer.SuspendLayout();
            this.SuspendLayout();
            // 
            // buttonCancel
            // 
            this.buttonCancel.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
            this.buttonCancel.Location = new System.Drawing.Point(379, 365);
            this.buttonCancel.Name = StringTable.GetString(931812899);
            this.buttonCancel.Size = new System.Drawing.Size(70, 25);
            this.buttonCancel.TabIndex = 7;
            this.buttonCancel.Text = StringTable.GetString(931812877);
            this.buttonCancel.UseVisualStyleBackColor = true;
            this.buttonCancel.Click += new System.EventHandler(this.cancelClicked);
            // 
            // buttonOK
            // 
            this.buttonOK.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
            this.buttonOK.Enabled = false;
            this.buttonOK.Location = new System.Drawing.Point(303, 365);
            this.buttonOK.Name = StringTable.GetString(931812865);
            this.buttonOK.Size = new System.Drawing.Size(70, 25);
            this.buttonOK.TabIndex = 6;
            this.buttonOK.Text = StringTable.GetString(931812880);
            this.buttonOK.UseVisualStyleBackColor = true;
            this.buttonOK.Click += new System.EventHandler(this.okClicked);
            // 
            // groupBoxPreview
            // 
            this.groupBoxPreview.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom)
            | System.Windows.Forms.AnchorStyles.Left)
            | System.Windows.Forms.AnchorStyles.Right)));
            this.groupBoxPreview.Controls.Add(this.dataGridView);
            this.groupBoxPreview.Location = new System.Drawing.Point(12, 2);
            this.groupBoxPreview.Name = StringTable.GetString(931812969);
            this.groupBoxPreview.Size = new System.Drawing.Size(437, 171);
            this.groupBoxPreview.TabIndex = 17;
            this.groupBoxPreview.TabStop = false;
            this.groupBoxPreview.Text = StringTable.GetString(931812983);
            // 
            // dataGridView
            // 
            this.dataGridView.AllowUserToAddRows = false;
            this.dataGridView.AllowUserToDeleteRows = false;
            headerStyle.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter;
            headerStyle.BackColor = System.Drawing.SystemColors.Control;
            headerStyle.Font = new System.Drawing.Font(StringTable.GetString(931812930), 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            headerStyle.ForeColor = System.Drawing.SystemColors.WindowText;
            headerStyle.SelectionBackColor = System.Drawing.SystemColors.Highlight;
            headerStyle.SelectionForeColor = System.Drawing.SystemColors.HighlightText;
            headerStyle.WrapMode = System.Windows.Forms.DataGridViewTriState.True;
            this.dataGridView.ColumnHeadersDefaultCellStyle = headerStyle;
            this.dataGridView.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize;
            this.dataGridView.Dock = System.Windows.Forms.DockStyle.Fill;
            this.dataGridView.Location = new System.Drawing.Point(3, 16);
            this.dataGridView.Name = StringTable.GetString(931813029);
            this.dataGridView.RowHeadersVisible = false;
            this.dataGridView.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.ColumnHeaderSelect;
            this.dataGridView.Size = new System.Drawing.Size(431, 152);
            this.dataGridView.TabIndex = 0;
            this.dataGridView.TabStop = false;
            // 
            // groupBoxColumns
            // 
            this.groupBoxColumns.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left)));
            this.groupBoxColumns.Controls.Add(this.comboBoxPostcode);
            this.groupBoxColumns.Controls.Add(this.labelPostcode);
            this.groupBoxColumns.Controls.Add(this.labelNorthing);
            this.groupBoxColumns.Controls.Add(this.labelAddress);
            this.groupBoxColumns.Controls.Add(this.comboBoxNorthing);
            this.groupBoxColumns.Controls.Add(this.comboBoxAddress);
            this.groupBoxColumns.Controls.Add(this.labelEasting);
            this.groupBoxColumns.Controls.Add(this.comboBoxEasting);
            this.groupBoxColumns.Location = new System.Drawing.Point(12, 203);
            this.groupBoxColumns.Name = StringTable.GetString(931813007);
            this.groupBoxColumns.Size = new System.Drawing.Size(254, 132);
            this.groupBoxColumns.TabIndex = 18;
            this.groupBoxColumns.TabStop = false;
            this.groupBoxColumns.Text = StringTable.GetString(931813100);
            // 
            // comboBoxPostcode
            // 
            this.comboBoxPostcode.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.comboBoxPostcode.FormattingEnabled = true;
            this.comboBoxPostcode.Location = new System.Drawing.Point(65, 100);
            this.comboBoxPostcode.Name = StringTable.GetString(931813104);
            this.comboBoxPostcode.Size = new System.Drawing.Size(160, 21);
            this.comboBoxPostcode.TabIndex = 3;
            this.comboBoxPostcode.SelectedIndexChanged += new System.EventHandler(this.postcodeSelected);
            // 
            // labelPostcode
            // 
            this.labelPostcode.AutoSize = true;
            this.labelPostcode.Location = new System.Drawing.Point(12, 103);
            this.labelPostcode.Name = StringTable.GetString(931813076);
            this.labelPostcode.Size = new System.Drawing.Size(52, 13);
            this.labelPostcode.TabIndex = 1;
            this.labelPostcode.Text = StringTable.GetString(931811625);
            // 
            // labelNorthing
            // 
            this.labelNorthing.AutoSize = true;
            this.labelNorthing.Location = new System.Drawing.Point(12, 76);
            this.labelNorthing.Name = StringTable.GetString(931811640);
            this.labelNorthing.Size = new System.Drawing.Size(47, 13);
            this.labelNorthing.TabIndex = 3;
            this.labelNorthing.Text = StringTable.GetString(931811597);
            // 
            // labelAddress
            // 
            this.labelAddress.AutoSize = true;
            this.labelAddress.Location = new System.Drawing.Point(12, 22);
            this.labelAddress.Name = StringTable.GetString(931811612);
            this.labelAddress.Size = new System.Drawing.Size(45, 13);
            this.labelAddress.TabIndex = 3;
            this.labelAddress.Text = StringTable.GetString(931811601);
            // 
            // comboBoxNorthing
            // 
            this.comboBoxNorthing.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.comboBoxNorthing.FormattingEnabled = true;
            this.comboBoxNorthing.Location = new System.Drawing.Point(65, 73);
            this.comboBoxNorthing.Name = StringTable.GetString(931811687);
            this.comboBoxNorthing.Size = new System.Drawing.Size(160, 21);
            this.comboBoxNorthing.TabIndex = 2;
            this.comboBoxNorthing.SelectedIndexChanged += new System.EventHandler(this.northingSelected);
            // 
            // comboBoxAddress
            // 
            this.comboBoxAddress.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.comboBoxAddress.FormattingEnabled = true;
            this.comboBoxAddress.Location = new System.Drawing.Point(65, 19);
            this.comboBoxAddress.Name = StringTable.GetString(931811659);
            this.comboBoxAddress.Size = new System.Drawing.Size(160, 21);
            this.comboBoxAddress.TabIndex = 0;
            this.comboBoxAddress.SelectedIndexChanged += new System.EventHandler(this.addressSelected);
            // 
            // labelEasting
            // 
            this.labelEasting.AutoSize = true;
            this.labelEasting.Location = new System.Drawing.Point(12, 49);
            this.labelEasting.Name = StringTable.GetString(931811758);
            this.labelEasting.Size = new System.Drawing.Size(42, 13);
            this.labelEasting.TabIndex = 1;
            this.labelEasting.Text = StringTable.GetString(931811747);
            // 
            // comboBoxEasting
            // 
            this.comboBoxEasting.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.comboBoxEasting.FormattingEnabled = true;
            this.comboBoxEasting.Location = new System.Drawing.Point(65, 46);
            this.comboBoxEasting.Name = StringTable.GetString(931811761);
            this.comboBoxEasting.Size = new System.Drawing.Size(160, 21);
            this.comboBoxEasting.TabIndex = 1;
            this.comboBoxEasting.SelectedIndexChanged += new System.EventHandler(this.eastingSelected);
            // 
            // groupBoxGazetteer
            // 
            this.groupBoxGazetteer.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left)));
            this.groupBoxGazetteer.Controls.Add(this.labelAddressField);
            this.groupBoxGazetteer.Controls.Add(this.comboBoxAddressFields);
            this.groupBoxGazetteer.Location = new System.Drawing.Point(12, 341);
            this.groupBoxGazetteer.Name = StringTable.GetString(931811732);
            this.groupBoxGazetteer.Size = new System.Drawing.Size(254, 51);
            this.groupBoxGazetteer.TabIndex = 19;
            this.groupBoxGazetteer.TabStop = false;
            this.groupBoxGazetteer.Text = StringTable.GetString(931811812);
            // 
            // labelAddressField
            // 
            this.labelAddressField.AutoSize = true;
            this.labelAddressField.Location = new System.Drawing.Point(12, 22);
            this.labelAddressField.Name = StringTable.GetString(931811827);
            this.labelAddressField.Size = new System.Drawing.Size(45, 13);
            this.labelAddressField.TabIndex = 5;
            this.labelAddressField.Text = StringTable.GetString(931811601);
            // 
            // comboBoxAddressFields
            // 
            this.comboBoxAddressFields.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.comboBoxAddressFields.FormattingEnabled = true;
            this.comboBoxAddressFields.Location = new System.Drawing.Point(65, 19);
            this.comboBoxAddressFields.Name = StringTable.GetString(931811776);
            this.comboBoxAddressFields.Size = new System.Drawing.Size(160, 21);
            this.comboBoxAddressFields.Sorted = true;
            this.comboBoxAddressFields.TabIndex = 4;
            this.comboBoxAddressFields.SelectedIndexChanged += new System.EventHandler(this.fieldSelected);
            // 
            // checkBoxFirstRowHeader
            // 
            this.checkBoxFirstRowHeader.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left)));
            this.checkBoxFirstRowHeader.AutoSize = true;
            this.checkBoxFirstRowHeader.Location = new System.Drawing.Point(15, 179);
            this.checkBoxFirstRowHeader.Name = StringTable.GetString(931811367);
            this.checkBoxFirstRowHeader.Size = new System.Drawing.Size(191, 17);
            this.checkBoxFirstRowHeader.TabIndex = 20;
            this.checkBoxFirstRowHeader.Text = StringTable.GetString(931811343);
            this.checkBoxFirstRowHeader.UseVisualStyleBackColor = true;
            this.checkBoxFirstRowHeader.CheckedChanged += new System.EventHandler(this.header_clicked);
            // 
            // FormAddressFileStructure
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(461, 402);
            this.Controls.Add(this.checkBoxFirstRowHeader);
            this.Controls.Add(this.groupBoxGazetteer);
            this.Controls.Add(this.groupBoxColumns);
            this.Controls.Add(this.groupBoxPreview);
            this.Controls.Add(this.buttonOK);
            this.Controls.Add(this.buttonCancel);
            this.Icon = ((System.Drawing.Icon)(resources.GetObject(StringTable.GetString(931811424))));
            this.Name = StringTable.GetString(931811441);
            this.Text = StringTable.GetString(931811408);
            this.Load += new System.EventHandler(this.loaded);
            this.groupBoxPreview.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.dataGridView)).EndInit();
            this.groupBoxColumns.ResumeLayout(false);
            this.groupBoxColumns.PerformLayout();
            this.groupBoxGazetteer.ResumeLayout(false);
            this.groupBoxGazetteer.PerformLayout();
            this.ResumeLayout(false);
            this.PerformLayout();
        }

        private System.Windows.Forms.Button buttonCancel;
        private System.Windows.Forms.Button buttonOK;
        private System.Windows.Forms.GroupBox groupBoxPreview;
        private System.Windows.Forms.DataGridView dataGridView;
        private System.Windows.Forms.GroupBox groupBoxColumns;
        private System.Windows.Forms.Label labelAddress;
        private System.Windows.Forms.ComboBox comboBoxAddress;
        private System.Windows.Forms.Label labelPostcode;
        private System.Windows.Forms.ComboBox comboBoxPostcode;
        private System.Windows.Forms.Label labelNorthing;
        private System.Windows.Forms.ComboBox comboBoxNorthing;
        private System.Windows.Forms.Label labelEasting;
        private System.Windows.Forms.ComboBox comboBoxEasting;
        private System.Windows.Forms.GroupBox groupBoxGazetteer;
        private System.Windows.Forms.Label labelAddressField;
        private System.Windows.Forms.ComboBox comboBoxAddressFields;
        private System.Windows.Forms.CheckBox checkBoxFirstRowHeader;
    }
}
