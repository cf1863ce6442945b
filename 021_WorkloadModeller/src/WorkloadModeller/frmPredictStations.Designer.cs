using Talbenor.WorkloadModeller.Utilities;
namespace WorkloadModeller
{
    partial class frmPredictStations
    {
        /// <summary>
        /// Required designer variable.
        /// </summary>
        private System.ComponentModel.IContainer components = null;

        /// <summary>
        /// Clean up any resources being used.
        /// </summary>
        /// <param name="disposing">true if managed resources should be disposed; otherwise, false.</param>
        protected override void Dispose(bool disposing)
        {
            try
            {
                if (disposing && (components != null))
                {
                    components.Dispose();
                }
            }
            finally
            {
                base.Dispose(disposing);
            }
        }

        #region Windows Form Designer generated code

        /// <summary>
        /// Required method for Designer support - do not modify
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            this.components = new System.ComponentModel.Container();
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(frmPredictStations));
            this.CancelButton = new System.Windows.Forms.Button();
            this.filterGroup = new System.Windows.Forms.GroupBox();
            this.thirdLabel = new System.Windows.Forms.Label();
            this.thirdCombo = new System.Windows.Forms.ComboBox();
            this.secondLabel = new System.Windows.Forms.Label();
            this.secondCombo = new System.Windows.Forms.ComboBox();
            this.firstLabel = new System.Windows.Forms.Label();
            this.firstCombo = new System.Windows.Forms.ComboBox();
            this.OkButton = new System.Windows.Forms.Button();
            this.OptionsButton = new System.Windows.Forms.Button();
            this.saveDialog = new System.Windows.Forms.SaveFileDialog();
            this.CustomValueCheck = new System.Windows.Forms.CheckBox();
            this.CustomValueBox = new System.Windows.Forms.TextBox();
            this.HideHintCheck = new System.Windows.Forms.CheckBox();
            this.toolTip = new System.Windows.Forms.ToolTip(this.components);
            this.AltCheck = new System.Windows.Forms.CheckBox();
            this.FlagCheck = new System.Windows.Forms.CheckBox();
            this.HelpLink = new System.Windows.Forms.LinkLabel();
            this.warningLabel = new System.Windows.Forms.Label();
            this.ExtraCheck = new System.Windows.Forms.CheckBox();
            this.extraLabel = new System.Windows.Forms.Label();
            this.ExtraBox = new System.Windows.Forms.TextBox();
            this.filterGroup.SuspendLayout();
            this.SuspendLayout();
            // 
            // CancelButton
            // 
            this.CancelButton.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
            this.CancelButton.Location = new System.Drawing.Point(376, 258);
            this.CancelButton.Name = "btnClose";
            this.CancelButton.Size = new System.Drawing.Size(114, 27);
            this.CancelButton.TabIndex = 28;
            this.CancelButton.Text = "&Close";
            this.CancelButton.UseVisualStyleBackColor = true;
            this.CancelButton.Click += new System.EventHandler(this.btnClose_Click);
            // 
            // filterGroup
            // 
            this.filterGroup.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.filterGroup.Controls.Add(this.thirdLabel);
            this.filterGroup.Controls.Add(this.thirdCombo);
            this.filterGroup.Controls.Add(this.secondLabel);
            this.filterGroup.Controls.Add(this.secondCombo);
            this.filterGroup.Controls.Add(this.firstLabel);
            this.filterGroup.Controls.Add(this.firstCombo);
            this.filterGroup.Location = new System.Drawing.Point(12, 12);
            this.filterGroup.Name = "gbDataTables";
            this.filterGroup.Size = new System.Drawing.Size(481, 111);
            this.filterGroup.TabIndex = 4;
            this.filterGroup.TabStop = false;
            this.filterGroup.Text = "Prediction Setup";
            // 
            // thirdLabel
            // 
            this.thirdLabel.AutoSize = true;
            this.thirdLabel.Location = new System.Drawing.Point(7, 82);
            this.thirdLabel.Name = "lblAddDataRecords";
            this.thirdLabel.Size = new System.Drawing.Size(45, 13);
            this.thirdLabel.TabIndex = 18;
            this.thirdLabel.Text = "Data:";
            // 
            // thirdCombo
            // 
            this.thirdCombo.FormattingEnabled = true;
            this.thirdCombo.Location = new System.Drawing.Point(85, 79);
            this.thirdCombo.Name = "cmbData";
            this.thirdCombo.Size = new System.Drawing.Size(385, 21);
            this.thirdCombo.TabIndex = 17;
            this.thirdCombo.Text = "Passenger_Counts";
            // 
            // secondLabel
            // 
            this.secondLabel.AutoSize = true;
            this.secondLabel.Location = new System.Drawing.Point(7, 52);
            this.secondLabel.Name = "lblWeightingMatrix";
            this.secondLabel.Size = new System.Drawing.Size(59, 13);
            this.secondLabel.TabIndex = 13;
            this.secondLabel.Text = "Weighting:";
            // 
            // secondCombo
            // 
            this.secondCombo.FormattingEnabled = true;
            this.secondCombo.Location = new System.Drawing.Point(85, 49);
            this.secondCombo.Name = "cmbWeightingMatrix";
            this.secondCombo.Size = new System.Drawing.Size(385, 21);
            this.secondCombo.TabIndex = 12;
            this.secondCombo.Text = "ProfilePercentages";
            // 
            // firstLabel
            // 
            this.firstLabel.AutoSize = true;
            this.firstLabel.Location = new System.Drawing.Point(7, 22);
            this.firstLabel.Name = "lblStation";
            this.firstLabel.Size = new System.Drawing.Size(44, 13);
            this.firstLabel.TabIndex = 10;
            this.firstLabel.Text = "Station:";
            // 
            // firstCombo
            // 
            this.firstCombo.FormattingEnabled = true;
            this.firstCombo.Location = new System.Drawing.Point(85, 19);
            this.firstCombo.Name = "cmbStation";
            this.firstCombo.Size = new System.Drawing.Size(385, 21);
            this.firstCombo.TabIndex = 0;
            this.firstCombo.Text = "Stations_All_Available";
            // 
            // OkButton
            // 
            this.OkButton.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
            this.OkButton.Location = new System.Drawing.Point(236, 258);
            this.OkButton.Name = "btnOk";
            this.OkButton.Size = new System.Drawing.Size(114, 27);
            this.OkButton.TabIndex = 27;
            this.OkButton.Text = "&OK";
            this.OkButton.UseVisualStyleBackColor = true;
            this.OkButton.Click += new System.EventHandler(this.btnOk_Click);
            // 
            // OptionsButton
            // 
            this.OptionsButton.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left)));
            this.OptionsButton.Location = new System.Drawing.Point(22, 258);
            this.OptionsButton.Name = "btnPredictionOptions";
            this.OptionsButton.Size = new System.Drawing.Size(114, 27);
            this.OptionsButton.TabIndex = 26;
            this.OptionsButton.Text = "Options";
            this.OptionsButton.UseVisualStyleBackColor = true;
            this.OptionsButton.Click += new System.EventHandler(this.btnPredictionOptions_Click);
            // 
            // CustomValueCheck
            // 
            this.CustomValueCheck.AutoSize = true;
            this.CustomValueCheck.Location = new System.Drawing.Point(22, 156);
            this.CustomValueCheck.Name = "chkWriteToDatabase";
            this.CustomValueCheck.Size = new System.Drawing.Size(223, 17);
            this.CustomValueCheck.TabIndex = 20;
            this.CustomValueCheck.Text = "Results into \'Write to Database Table\'";
            this.CustomValueCheck.UseVisualStyleBackColor = true;
            this.CustomValueCheck.CheckedChanged += new System.EventHandler(this.chkWriteToDatabase_CheckedChanged);
            // 
            // CustomValueBox
            // 
            this.CustomValueBox.Enabled = false;
            this.CustomValueBox.Location = new System.Drawing.Point(252, 156);
            this.CustomValueBox.Name = "txtDatabaseTable";
            this.CustomValueBox.Size = new System.Drawing.Size(100, 20);
            this.CustomValueBox.TabIndex = 21;
            this.CustomValueBox.Leave += new System.EventHandler(this.txtDataTable_Enter);
            // 
            // HideHintCheck
            // 
            this.HideHintCheck.AutoSize = true;
            this.HideHintCheck.Location = new System.Drawing.Point(22, 225);
            this.HideHintCheck.Name = "chkBatchMode";
            this.HideHintCheck.Size = new System.Drawing.Size(140, 17);
            this.HideHintCheck.TabIndex = 25;
            this.HideHintCheck.TabStop = false;
            this.HideHintCheck.Text = "Batch Mode (export also to table \'Excel_Records\')";
            this.toolTip.SetToolTip(this.HideHintCheck, EmbeddedStringLoader.GetString(942377012));
            this.HideHintCheck.UseVisualStyleBackColor = true;
            this.HideHintCheck.CheckedChanged += new System.EventHandler(this.chkBatchMode_CheckedChanged);
            // 
            // AltCheck
            // 
            this.AltCheck.AutoSize = true;
            this.AltCheck.Location = new System.Drawing.Point(22, 179);
            this.AltCheck.Name = "chkAddDataRecords";
            this.AltCheck.Size = new System.Drawing.Size(175, 17);
            this.AltCheck.TabIndex = 23;
            this.AltCheck.TabStop = false;
            this.AltCheck.Text = "Add Results into Data Records...";
            this.AltCheck.UseVisualStyleBackColor = true;
            this.AltCheck.CheckedChanged += new System.EventHandler(this.chkAddDataRecords_CheckedChanged);
            // 
            // FlagCheck
            // 
            this.FlagCheck.AutoSize = true;
            this.FlagCheck.Location = new System.Drawing.Point(22, 202);
            this.FlagCheck.Name = "chkUseWarehouse";
            this.FlagCheck.Size = new System.Drawing.Size(231, 17);
            this.FlagCheck.TabIndex = 24;
            this.FlagCheck.TabStop = false;
            this.FlagCheck.Text = "Use Predefined Warehouse Database Fields";
            this.FlagCheck.UseVisualStyleBackColor = true;
            this.FlagCheck.CheckedChanged += new System.EventHandler(this.chkUseWarehouse_CheckedChanged);
            // 
            // HelpLink
            // 
            this.HelpLink.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left)));
            this.HelpLink.AutoSize = true;
            this.HelpLink.LinkBehavior = System.Windows.Forms.LinkBehavior.AlwaysUnderline;
            this.HelpLink.Location = new System.Drawing.Point(148, 265);
            this.HelpLink.Name = "lnkHelp";
            this.HelpLink.Size = new System.Drawing.Size(75, 13);
            this.HelpLink.TabIndex = 25;
            this.HelpLink.TabStop = true;
            this.HelpLink.Text = "Online Help";
            this.HelpLink.LinkClicked += new System.Windows.Forms.LinkLabelLinkClickedEventHandler(this.linkHelp_LinkClicked);
            // 
            // warningLabel
            // 
            this.warningLabel.AutoSize = true;
            this.warningLabel.ForeColor = System.Drawing.Color.Blue;
            this.warningLabel.Location = new System.Drawing.Point(233, 229);
            this.warningLabel.Name = "lblExcelDestination";
            this.warningLabel.Size = new System.Drawing.Size(83, 13);
            this.warningLabel.TabIndex = 26;
            this.warningLabel.Text = "Excel Destination";
            this.warningLabel.Visible = false;
            // 
            // ExtraCheck
            // 
            this.ExtraCheck.AutoSize = true;
            this.ExtraCheck.Location = new System.Drawing.Point(22, 133);
            this.ExtraCheck.Name = "chkApplyRadiusWeight";
            this.ExtraCheck.Size = new System.Drawing.Size(105, 17);
            this.ExtraCheck.TabIndex = 18;
            this.ExtraCheck.Text = "Apply Radius of";
            this.ExtraCheck.UseVisualStyleBackColor = true;
            this.ExtraCheck.CheckedChanged += new System.EventHandler(this.chkApplyRadiusWeight_CheckedChanged);
            // 
            // extraLabel
            // 
            this.extraLabel.AutoSize = true;
            this.extraLabel.Enabled = false;
            this.extraLabel.Location = new System.Drawing.Point(181, 134);
            this.extraLabel.Name = "lblMeters";
            this.extraLabel.Size = new System.Drawing.Size(65, 13);
            this.extraLabel.TabIndex = 29;
            this.extraLabel.Text = "meters";
            // 
            // ExtraBox
            // 
            this.ExtraBox.Enabled = false;
            this.ExtraBox.Location = new System.Drawing.Point(252, 131);
            this.ExtraBox.Name = "txtRadius";
            this.ExtraBox.Size = new System.Drawing.Size(55, 20);
            this.ExtraBox.TabIndex = 19;
            this.ExtraBox.Leave += new System.EventHandler(this.txtRadius_Leave);
            // 
            // frmPredictStations
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(502, 296);
            this.ControlBox = false;
            this.Controls.Add(this.ExtraCheck);
            this.Controls.Add(this.extraLabel);
            this.Controls.Add(this.ExtraBox);
            this.Controls.Add(this.warningLabel);
            this.Controls.Add(this.HelpLink);
            this.Controls.Add(this.FlagCheck);
            this.Controls.Add(this.AltCheck);
            this.Controls.Add(this.HideHintCheck);
            this.Controls.Add(this.CustomValueBox);
            this.Controls.Add(this.CustomValueCheck);
            this.Controls.Add(this.OkButton);
            this.Controls.Add(this.filterGroup);
            this.Controls.Add(this.OptionsButton);
            this.Controls.Add(this.CancelButton);
            this.Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
            this.Name = "frmPredictStations";
            this.Text = "Predict Ridership at Stations";
            this.Load += new System.EventHandler(this.frmRunPrediction_Load);
            this.filterGroup.ResumeLayout(false);
            this.filterGroup.PerformLayout();
            this.ResumeLayout(false);
            this.PerformLayout();
        }

        #endregion

        internal new System.Windows.Forms.Button CancelButton;
        internal System.Windows.Forms.GroupBox filterGroup;
        internal System.Windows.Forms.Label firstLabel;
        internal System.Windows.Forms.ComboBox firstCombo;
        internal System.Windows.Forms.Label secondLabel;
        internal System.Windows.Forms.ComboBox secondCombo;
        internal System.Windows.Forms.Button OptionsButton;
        internal System.Windows.Forms.Button OkButton;
        internal System.Windows.Forms.Label thirdLabel;
        internal System.Windows.Forms.ComboBox thirdCombo;
        internal System.Windows.Forms.SaveFileDialog saveDialog;
        internal System.Windows.Forms.CheckBox CustomValueCheck;
        internal System.Windows.Forms.TextBox CustomValueBox;
        internal System.Windows.Forms.CheckBox HideHintCheck;
        internal System.Windows.Forms.ToolTip toolTip;
        internal System.Windows.Forms.CheckBox AltCheck;
        internal System.Windows.Forms.CheckBox FlagCheck;
        internal System.Windows.Forms.LinkLabel HelpLink;
        internal System.Windows.Forms.Label warningLabel;
        internal System.Windows.Forms.CheckBox ExtraCheck;
        internal System.Windows.Forms.Label extraLabel;
        internal System.Windows.Forms.TextBox ExtraBox;
    }
}
