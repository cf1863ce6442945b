/*
 * Shows a small topmost window centred over a FormRiskMapping parent, with a message label and a
 * progress bar that the caller updates as it works. Each setter calls Application.DoEvents so
 * changes repaint while the caller's work continues on the UI thread.
 */
using System;
using System.Drawing;
using System.Windows.Forms;

namespace riskModeller
{
    public class FormProgress : Form
    {
        /// <summary>
        /// Initial message, held until Load copies it into the label.
        /// </summary>
        private string _message;

        private System.ComponentModel.IContainer components;
        private System.Windows.Forms.Label labelProgress;
        private System.Windows.Forms.ProgressBar progressBar1;

        // reduced interface for updating display of current activity

        public FormProgress(FormRiskMapping parent, string message)
        {
            this.InitializeComponent();

            _message = message;
            StartPosition = FormStartPosition.Manual;

            // Centres this form over the parent: a parent at X 100 with width 600 and a 300-wide
            // form give 100 + 300 - 150 = 250.
            int startX = parent.Location.X + (parent.Size.Width / 2) - (this.Size.Width / 2);
            int startY = parent.Location.Y + (parent.Size.Height / 2) - (this.Size.Height / 2);

            this.Location = new Point(startX, startY);
        }

        // update display of "activity"
        public string Message
        {
            get
            {
                return this.labelProgress.Text;
            }
            set
            {
                this.labelProgress.Text = value;
                // Pumps pending messages so the new text paints before the caller continues.
                Application.DoEvents();
            }
        }

        // update progress bar
        public int progress
        {
            get
            {
                return progressBar1.Value;
            }
            set
            {
                // Unchanged values and values outside Minimum to Maximum are ignored. An accepted
                // 0 hides the bar, and any larger value shows it.
                if (progressBar1.Value != value && value >= progressBar1.Minimum && value <= progressBar1.Maximum)
                {
                    progressBar1.Visible = value > 0;
                    progressBar1.Value = value;
                    Application.DoEvents();
                }
            }
        }

        private void FormProgress_Load(object sender, EventArgs e)
        {
            labelProgress.Text = _message;
            Application.DoEvents();
        }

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
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(FormProgress));
            this.labelProgress = new System.Windows.Forms.Label();
            this.progressBar1 = new System.Windows.Forms.ProgressBar();
            this.SuspendLayout();
            //
            // labelProgress
            //
            this.labelProgress.AutoSize = true;
            this.labelProgress.Font = new System.Drawing.Font("Segoe UI", 12F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.World, ((byte)(0)));
            this.labelProgress.Location = new System.Drawing.Point(12, 9);
            this.labelProgress.Name = "labelProgress";
            this.labelProgress.Size = new System.Drawing.Size(86, 15);
            this.labelProgress.TabIndex = 0;
            this.labelProgress.Text = "current activity";
            //
            // progressBar1
            //
            this.progressBar1.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) | System.Windows.Forms.AnchorStyles.Right)));
            this.progressBar1.Location = new System.Drawing.Point(12, 31);
            this.progressBar1.Name = "progressBar1";
            this.progressBar1.Size = new System.Drawing.Size(260, 21);
            this.progressBar1.TabIndex = 1;
            this.progressBar1.Visible = false;
            //
            // FormProgress
            //
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(284, 60);
            this.ControlBox = false;
            this.Controls.Add(this.labelProgress);
            this.Controls.Add(this.progressBar1);
            this.Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
            this.Name = "FormProgress";
            this.StartPosition = System.Windows.Forms.FormStartPosition.Manual;
            this.Text = "Progress...";
            this.TopMost = true;
            this.Load += new System.EventHandler(this.FormProgress_Load);
            this.ResumeLayout(false);
            this.PerformLayout();
        }
    }
}
