/*
 * Small dialog for editing one pattern string that is exchanged through the parent form's
 * xferBuffer. The constructor copies the buffer as the starting value, and load shows it with the
 * caret at the end. OK writes the text back only when it is non-blank and differs from that
 * starting value. Cancel, or a blank or unchanged entry, returns DialogResult.Cancel and leaves
 * the buffer as it was.
 */
using System;
using System.Drawing;
using System.Windows.Forms;
using System.Globalization;
using System.ComponentModel;
using System.Diagnostics;
using System.Runtime.CompilerServices;

namespace WorkloadModeller
{
    public class FormWildCard : Form
    {
        FormDeploymentRule parentForm;
        private IContainer components;
        private Button btnCancel;
        private Button btnOK;
        internal TextBox patternTextBox;
        internal Label patternLabel;
        string oldValue = string.Empty;

        public FormWildCard(FormDeploymentRule parent)
        {
            InitializeComponent();
            parentForm = parent;
            // The starting value is read once here; the OK comparison and the load display both
            // use this copy.
            oldValue = parentForm.xferBuffer;
            btnCancel.Name = EmbeddedStringLoader.GetString(942374115);
            btnOK.Name = EmbeddedStringLoader.GetString(942374142);
        }
        private void frm_load(object sender, EventArgs e)
        {
            if (!string.IsNullOrWhiteSpace(oldValue))
            {
                patternTextBox.Text = oldValue;
                // The caret goes after the last character so that typing extends the pattern.
                patternTextBox.SelectionStart = patternTextBox.Text.Length;
            }
        }
        private void btnCancel_Click(object sender, EventArgs e)
        {
            DialogResult = DialogResult.Cancel;
            Close();
            return;
        }
        private void btnOK_Click(object sender, EventArgs e)
        {
            DialogResult myDialogResult = DialogResult.OK;

            // The comparison ignores case, kana type and width, so changing "ab*" to "AB*" counts
            // as unchanged and returns Cancel without touching the buffer. The ?? operators keep
            // null out of Compare.
            if (string.IsNullOrWhiteSpace(patternTextBox.Text) | CultureInfo.CurrentCulture.CompareInfo.Compare(
                patternTextBox.Text ?? string.Empty,
                oldValue ?? string.Empty,
                CompareOptions.IgnoreCase | CompareOptions.IgnoreKanaType | CompareOptions.IgnoreWidth) == 0
                )
            {
                myDialogResult = DialogResult.Cancel;
            }
            else
            {
                parentForm.xferBuffer = patternTextBox.Text;
            }

            DialogResult = myDialogResult;
            Close();
            return;
        }
        [DebuggerNonUserCode]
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
        [DebuggerStepThrough]
        private void InitializeComponent()
        {
            ComponentResourceManager resources = new ComponentResourceManager(typeof(FormWildCard));
            btnCancel = new Button();
            btnOK = new Button();
            patternTextBox = new TextBox();
            patternLabel = new Label();
            SuspendLayout();
            btnCancel.Anchor = AnchorStyles.Bottom | AnchorStyles.Right;
            btnCancel.Location = new Point(321, 47);
            btnCancel.Name = EmbeddedStringLoader.GetString(942374236);
            btnCancel.Size = new Size(81, 26);
            btnCancel.TabIndex = 2;
            btnCancel.Text = EmbeddedStringLoader.GetString(942374248);
            btnCancel.UseVisualStyleBackColor = true;
            btnCancel.Click += new EventHandler(btnCancel_Click);
            btnOK.Anchor = AnchorStyles.Bottom | AnchorStyles.Right;
            btnOK.Location = new Point(234, 47);
            btnOK.Name = EmbeddedStringLoader.GetString(942374269);
            btnOK.Size = new Size(81, 26);
            btnOK.TabIndex = 1;
            btnOK.Text = EmbeddedStringLoader.GetString(942364415);
            btnOK.UseVisualStyleBackColor = true;
            btnOK.Click += new EventHandler(btnOK_Click);
            patternTextBox.Anchor = AnchorStyles.Top | AnchorStyles.Left | AnchorStyles.Right;
            patternTextBox.Location = new Point(93, 12);
            patternTextBox.Name = EmbeddedStringLoader.GetString(942347940);
            patternTextBox.Size = new Size(309, 20);
            patternTextBox.TabIndex = 0;
            patternLabel.AutoSize = true;
            patternLabel.Location = new Point(1, 15);
            patternLabel.Name = "label1";
            patternLabel.Size = new Size(86, 13);
            patternLabel.TabIndex = 30;
            patternLabel.Text = EmbeddedStringLoader.GetString(942347954);
            AutoScaleDimensions = new SizeF(6f, 13f);
            AutoScaleMode = AutoScaleMode.Font;
            ClientSize = new Size(414, 85);
            ControlBox = false;
            Controls.Add(patternLabel);
            Controls.Add(patternTextBox);
            Controls.Add(btnOK);
            Controls.Add(btnCancel);
            Icon = (Icon)resources.GetObject("$this.Icon");
            Name = EmbeddedStringLoader.GetString(942347851);
            Text = EmbeddedStringLoader.GetString(942347878);
            Load += new EventHandler(frm_load);
            ResumeLayout(false);
            PerformLayout();
        }
        [MethodImpl(MethodImplOptions.Synchronized)]
        internal Button GetCancelButton()
        {
            return btnCancel;
        }
        /// <summary>
        /// Moves the cancel handler from the old button to the new one; a null argument leaves
        /// cancel unwired.
        /// </summary>
        [MethodImpl(MethodImplOptions.Synchronized)]
        internal void SetCancelButton(Button button)
        {
            if (btnCancel != null)
            {
                btnCancel.Click -= new EventHandler(btnCancel_Click);
            }
            btnCancel = button;
            if (btnCancel != null)
            {
                btnCancel.Click += new EventHandler(btnCancel_Click);
            }
        }
        [MethodImpl(MethodImplOptions.Synchronized)]
        internal Button GetOkButton()
        {
            return btnOK;
        }
        /// <summary>
        /// Moves the OK handler to the new button, so only that button writes the buffer.
        /// </summary>
        [MethodImpl(MethodImplOptions.Synchronized)]
        internal void SetOkButton(Button button)
        {
            if (btnOK != null)
            {
                btnOK.Click -= new EventHandler(btnOK_Click);
            }
            btnOK = button;
            if (btnOK != null)
            {
                btnOK.Click += new EventHandler(btnOK_Click);
            }
        }
    }
}
