using System.Windows.Forms;

namespace WorkloadModeller
{
    partial class FormShift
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
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        #region Windows Form Designer generated code


        Label CommentLabel;
        Label NameLabel;
        TextBox CommentTextBox;
        TextBox NameTextBox;
        Button ctlOK;
        Button ctlCancel;
        DataGridView gridActivities;
        System.Windows.Forms.GroupBox DayTypeGroupBox;
        Label CategoryLabel;
        Label DayTypeLabel;
        Button ctlDuplicate;
        ComboBox DayTypeComboBox;
        ComboBox cboNaming;
        DataGridViewTextBoxColumn StartTimeColumn;
        DataGridViewTextBoxColumn EndTimeColumn;
        DataGridViewTextBoxColumn PercentColumn;
        private void InitializeComponent()
        {
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(FormShift));
            this.CommentLabel = new System.Windows.Forms.Label();
            this.NameLabel = new System.Windows.Forms.Label();
            this.CommentTextBox = new System.Windows.Forms.TextBox();
            this.NameTextBox = new System.Windows.Forms.TextBox();
            this.ctlOK = new System.Windows.Forms.Button();
            this.ctlCancel = new System.Windows.Forms.Button();
            this.gridActivities = new System.Windows.Forms.DataGridView();
            this.DayTypeGroupBox = new System.Windows.Forms.GroupBox();
            this.CategoryLabel = new System.Windows.Forms.Label();
            this.DayTypeLabel = new System.Windows.Forms.Label();
            this.ctlDuplicate = new System.Windows.Forms.Button();
            this.DayTypeComboBox = new System.Windows.Forms.ComboBox();
            this.cboNaming = new System.Windows.Forms.ComboBox();
            this.StartTimeColumn = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.EndTimeColumn = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.PercentColumn = new System.Windows.Forms.DataGridViewTextBoxColumn();
            ((System.ComponentModel.ISupportInitialize)(this.gridActivities)).BeginInit();
            this.DayTypeGroupBox.SuspendLayout();
            this.SuspendLayout();
            // 
            // CommentLabel
            // 
            this.CommentLabel.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left)
            | System.Windows.Forms.AnchorStyles.Right)));
            this.CommentLabel.AutoSize = true;
            this.CommentLabel.Location = new System.Drawing.Point(30, 500);
            this.CommentLabel.Name = "orgStartTimeLbl";
            this.CommentLabel.Size = new System.Drawing.Size(51, 13);
            this.CommentLabel.TabIndex = 17;
            this.CommentLabel.Text = "Comment";
            // 
            // NameLabel
            // 
            this.NameLabel.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left)
            | System.Windows.Forms.AnchorStyles.Right)));
            this.NameLabel.AutoSize = true;
            this.NameLabel.Location = new System.Drawing.Point(30, 471);
            this.NameLabel.Name = "orgEndTimeLbl";
            this.NameLabel.Size = new System.Drawing.Size(35, 13);
            this.NameLabel.TabIndex = 16;
            this.NameLabel.Text = "Name";
            // 
            // CommentTextBox
            // 
            this.CommentTextBox.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left)
            | System.Windows.Forms.AnchorStyles.Right)));
            this.CommentTextBox.Location = new System.Drawing.Point(86, 497);
            this.CommentTextBox.Name = "ctlComment";
            this.CommentTextBox.Size = new System.Drawing.Size(398, 20);
            this.CommentTextBox.TabIndex = 15;
            // 
            // NameTextBox
            // 
            this.NameTextBox.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left)
            | System.Windows.Forms.AnchorStyles.Right)));
            this.NameTextBox.Location = new System.Drawing.Point(86, 468);
            this.NameTextBox.Name = "ctlName";
            this.NameTextBox.Size = new System.Drawing.Size(192, 20);
            this.NameTextBox.TabIndex = 14;
            // 
            // ctlOK
            // 
            this.ctlOK.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
            this.ctlOK.Location = new System.Drawing.Point(291, 533);
            this.ctlOK.Name = "ctlOK";
            this.ctlOK.Size = new System.Drawing.Size(81, 27);
            this.ctlOK.TabIndex = 13;
            this.ctlOK.Text = "OK";
            this.ctlOK.UseVisualStyleBackColor = true;
            this.ctlOK.Click += new System.EventHandler(this.ctlOK_Click);
            // 
            // ctlCancel
            // 
            this.ctlCancel.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
            this.ctlCancel.Location = new System.Drawing.Point(403, 533);
            this.ctlCancel.Name = "ctlCancel";
            this.ctlCancel.Size = new System.Drawing.Size(81, 26);
            this.ctlCancel.TabIndex = 12;
            this.ctlCancel.Text = "Cancel";
            this.ctlCancel.UseVisualStyleBackColor = true;
            this.ctlCancel.Click += new System.EventHandler(this.ctlCancel_Click);
            // 
            // gridActivities
            // 
            this.gridActivities.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
            | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.gridActivities.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize;
            this.gridActivities.Location = new System.Drawing.Point(12, 12);
            this.gridActivities.Name = "gridActivities";
            this.gridActivities.Size = new System.Drawing.Size(472, 378);
            this.gridActivities.TabIndex = 0;
            this.gridActivities.DefaultValuesNeeded += new System.Windows.Forms.DataGridViewRowEventHandler(this.gridActivities_DefaultValuesNeeded);
            // 
            // DayTypeGroupBox
            // 
            this.DayTypeGroupBox.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left)));
            this.DayTypeGroupBox.Controls.Add(this.CategoryLabel);
            this.DayTypeGroupBox.Controls.Add(this.DayTypeLabel);
            this.DayTypeGroupBox.Controls.Add(this.ctlDuplicate);
            this.DayTypeGroupBox.Controls.Add(this.DayTypeComboBox);
            this.DayTypeGroupBox.Controls.Add(this.cboNaming);
            this.DayTypeGroupBox.Location = new System.Drawing.Point(13, 406);
            this.DayTypeGroupBox.Name = "gbDupShift";
            this.DayTypeGroupBox.Size = new System.Drawing.Size(425, 56);
            this.DayTypeGroupBox.TabIndex = 18;
            this.DayTypeGroupBox.TabStop = false;
            this.DayTypeGroupBox.Text = "Duplicate Shift";
            // 
            // CategoryLabel
            // 
            this.CategoryLabel.AutoSize = true;
            this.CategoryLabel.Location = new System.Drawing.Point(186, 22);
            this.CategoryLabel.Name = "lblFrom";
            this.CategoryLabel.Size = new System.Drawing.Size(33, 13);
            this.CategoryLabel.TabIndex = 4;
            this.CategoryLabel.Text = "From";
            // 
            // DayTypeLabel
            // 
            this.DayTypeLabel.AutoSize = true;
            this.DayTypeLabel.Location = new System.Drawing.Point(41, 22);
            this.DayTypeLabel.Name = "lblTo";
            this.DayTypeLabel.Size = new System.Drawing.Size(26, 13);
            this.DayTypeLabel.TabIndex = 3;
            this.DayTypeLabel.Text = "Day";
            // 
            // ctlDuplicate
            // 
            this.ctlDuplicate.Location = new System.Drawing.Point(328, 16);
            this.ctlDuplicate.Name = "ctlDuplicate";
            this.ctlDuplicate.Size = new System.Drawing.Size(56, 24);
            this.ctlDuplicate.TabIndex = 2;
            this.ctlDuplicate.Text = "GO";
            this.ctlDuplicate.UseVisualStyleBackColor = true;
            this.ctlDuplicate.Click += new System.EventHandler(this.ctlDuplicate_Click);
            // 
            // DayTypeComboBox
            // 
            this.DayTypeComboBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.DayTypeComboBox.FormattingEnabled = true;
            this.DayTypeComboBox.Items.AddRange(new object[] {
            "Sunday",
            "Monday",
            "Tuesday",
            "Wednesday",
            "Thursday",
            "Friday",
            "Saturday",
            "Weekday (Mon-friday)",
            "Weekend (Sat-Sun)",
            "All days"});
            this.DayTypeComboBox.Location = new System.Drawing.Point(73, 19);
            this.DayTypeComboBox.Name = "cboFrom";
            this.DayTypeComboBox.Size = new System.Drawing.Size(87, 21);
            this.DayTypeComboBox.TabIndex = 1;
            // 
            // cboNaming
            // 
            this.cboNaming.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cboNaming.FormattingEnabled = true;
            this.cboNaming.Location = new System.Drawing.Point(226, 19);
            this.cboNaming.Name = "cboNaming";
            this.cboNaming.Size = new System.Drawing.Size(87, 21);
            this.cboNaming.TabIndex = 0;
            this.cboNaming.Click += new System.EventHandler(this.cboNaming_Click);
            // 
            // StartTimeColumn
            // 
            this.StartTimeColumn.HeaderText = "Start Time";
            this.StartTimeColumn.Name = "ClmStTime";
            // 
            // EndTimeColumn
            // 
            this.EndTimeColumn.HeaderText = "End Time";
            this.EndTimeColumn.Name = "ClmEndTime";
            // 
            // PercentColumn
            // 
            this.PercentColumn.HeaderText = "Max Concurrent";
            this.PercentColumn.Name = "ClmMxCncrnt";
            // 
            // FormShift
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(496, 571);
            this.Controls.Add(this.DayTypeGroupBox);
            this.Controls.Add(this.gridActivities);
            this.Controls.Add(this.CommentLabel);
            this.Controls.Add(this.NameLabel);
            this.Controls.Add(this.CommentTextBox);
            this.Controls.Add(this.NameTextBox);
            this.Controls.Add(this.ctlOK);
            this.Controls.Add(this.ctlCancel);
            this.Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "FormShift";
            this.Text = "FormShift";
            this.Load += new System.EventHandler(this.FormShift_Load);
            ((System.ComponentModel.ISupportInitialize)(this.gridActivities)).EndInit();
            this.DayTypeGroupBox.ResumeLayout(false);
            this.DayTypeGroupBox.PerformLayout();
            this.ResumeLayout(false);
            this.PerformLayout();

        }

        #endregion
    }
}
