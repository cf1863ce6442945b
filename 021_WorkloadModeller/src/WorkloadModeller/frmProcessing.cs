/*
 * Shows a small progress window with a bar, a status label and a cancel button, and records a
 * cancel request in a public flag that the code driving the work can check. The form does not stop
 * any work itself. Clicking cancel, or the user closing the window, sets the flag, and nothing
 * here clears it again.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Runtime.CompilerServices;
using System.Windows.Forms;

namespace WorkloadModeller
{
    public class frmProcessing : Form
    {
        public bool CancelClicked;
        private IContainer components;
        internal ProgressBar Progress;
        private Button cancel;
        internal Label StatusLabel;

        public frmProcessing()
        {
            InitializeComponent();
            // This has to run after InitializeComponent, because it overwrites the name that
            // InitializeComponent loads.
            cancel.Name = "cancel";

        }

        void cancel_Click(object sender, EventArgs e)
        {
            this.CancelClicked = true;
        }

        void frmProcessing_FormClosing(object sender, FormClosingEventArgs e)
        {
          // Only closes started by the user count as a cancel. Closes from code or from the system
          // leave the flag as it is, and the close still goes ahead.
          if (e.CloseReason == CloseReason.UserClosing)
          {
              this.CancelClicked = true;
          }
        }

        [System.Diagnostics.DebuggerNonUserCode]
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

        [System.Diagnostics.DebuggerStepThrough]
        private void InitializeComponent()
        {
            ComponentResourceManager resources = new ComponentResourceManager(typeof(frmProcessing));
            this.Progress = new ProgressBar();
            this.cancel = new Button();
            this.StatusLabel = new Label();
            this.SuspendLayout();
            // 
            // Progress
            // 
            this.Progress.Location = new Point(12, 24);
            this.Progress.Name = EmbeddedStringLoader.GetString(942375211);
            this.Progress.Size = new Size(310, 25);
            this.Progress.TabIndex = 0;
            // 
            // cancel
            // 
            this.cancel.Location = new Point(117, 65);
            this.cancel.Name = EmbeddedStringLoader.GetString(942342986);
            this.cancel.Size = new Size(81, 22);
            this.cancel.TabIndex = 1;
            this.cancel.Text = EmbeddedStringLoader.GetString(942374248);
            this.cancel.UseVisualStyleBackColor = true;
            this.cancel.Click += new EventHandler(this.cancel_Click);
            // 
            // StatusLabel
            // 
            this.StatusLabel.AutoSize = true;
            this.StatusLabel.Location = new Point(13, 4);
            this.StatusLabel.Name = EmbeddedStringLoader.GetString(942375224);
            this.StatusLabel.Size = new Size(48, 13);
            this.StatusLabel.TabIndex = 2;
            this.StatusLabel.Text = EmbeddedStringLoader.GetString(942375630);
            // 
            // frmProcessing
            // 
            this.AutoScaleDimensions = new SizeF(6F, 13F);
            this.AutoScaleMode = AutoScaleMode.Font;
            this.ClientSize = new Size(334, 99);
            this.ControlBox = false;
            this.Controls.Add(this.StatusLabel);
            this.Controls.Add(this.cancel);
            this.Controls.Add(this.Progress);
            this.Icon = (Icon)resources.GetObject(EmbeddedStringLoader.GetString(942368919));
            this.Name = EmbeddedStringLoader.GetString(942375645);
            this.Text = EmbeddedStringLoader.GetString(942375645);
            this.FormClosing += new FormClosingEventHandler(this.frmProcessing_FormClosing);
            this.ResumeLayout(false);
            this.PerformLayout();
        }

        [MethodImpl(MethodImplOptions.Synchronized)]
        internal Button GetCancelButton()
        {
            return cancel;
        }

        [MethodImpl(MethodImplOptions.Synchronized)]
        internal void SetCancelButton(Button value)
        {
            if (cancel != null)
            {
                // Unhooking the old button first stops it from setting the flag once it has been
                // replaced.
                cancel.Click -= new EventHandler(this.cancel_Click);
            }
            cancel = value;
            if (cancel != null)
            {
                cancel.Click += new EventHandler(this.cancel_Click);
            }
        }
    }
}
