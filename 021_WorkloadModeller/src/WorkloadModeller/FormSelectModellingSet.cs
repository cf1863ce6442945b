/*
 * A startup dialog with six radio buttons that hands off to the selected follow-on step.
 * OkButtonClick hides this form, opens that step as a modal window or runs a wizard, and closes
 * this form once the step returns. MyLoad runs on the Load event and closes the dialog at once if
 * the connection check on ClassWorkloadModeller.SisDesktop fails. The designer region builds the
 * controls, and accessor pairs let the OK and Cancel buttons be replaced while keeping their Click
 * handlers attached.
 */
using System;
using Talbenor.SIS.GisLink;
using System.Diagnostics;
using System.Runtime.CompilerServices;
using System.Windows.Forms;
using System.Drawing;
using Talbenor.WorkloadModeller.UserInterface;

namespace WorkloadModeller
{
  /// <summary>
  /// Description of FormSelectModellingSet.
  /// </summary>
  public class FormSelectModellingSet : Form
  {
    public FormSelectModellingSet()
    {
        InitializeComponent();
        this.okButton.Name = "btnOK";
        this.cancelButton.Name = "btnCancel";
    }
    /// <summary>
    /// Radios are tested in a fixed order and the first checked one decides the branch. For
    /// example, with "Road Mode" (radioManageSetTwo) checked, the third test matches and
    /// frmManageModellingSet(2) opens.
    /// </summary>
    void OkButtonClick(object sender, EventArgs e)
    {
        if (this.radioManageSetZero.Checked)
        {
            // Hiding first leaves only the next window on screen. ShowDialog blocks until that
            // window closes, so Close runs only afterwards.
            this.Visible = false;
            var nextForm = new frmManageModellingSet(0);
            nextForm.StartPosition = FormStartPosition.CenterScreen;
            nextForm.Owner = this;
            nextForm.ShowDialog();
            this.Close();
        }
        else if (this.radioManageSetOne.Checked)
        {
            this.Visible = false;
            var nextForm = new frmManageModellingSet(1);
            nextForm.StartPosition = FormStartPosition.CenterScreen;
            nextForm.Owner = this;
            nextForm.ShowDialog();
            this.Close();
        }
        else if (this.radioManageSetTwo.Checked)
        {
            this.Visible = false;
            var nextForm = new frmManageModellingSet(2);
            nextForm.StartPosition = FormStartPosition.CenterScreen;
            nextForm.Owner = this;
            nextForm.ShowDialog();
            this.Close();
        }
        else if (this.radioManageSetThree.Checked)
        {
            this.Visible = false;
            var nextForm = new frmManageModellingSet(3);
            nextForm.StartPosition = FormStartPosition.CenterScreen;
            nextForm.Owner = this;
            nextForm.ShowDialog();
            this.Close();
        }
        else if (this.radioRouteCostWizard.Checked)
        {
            this.Visible = false;

                // The wizard runs synchronously inside this handler, so the dialog closes only
                // once RouteCostDatabaseWizard returns.
                var loader = new Loader(ClassWorkloadModeller.SisDesktop, string.Empty, ModellerUtilities.LogWriter);
                loader.RouteCostDatabaseWizard();
                this.Close();
        }
        else if (this.radioBatch.Checked)
        {
            this.Visible = false;
            var nextForm = new FormBatch();
            nextForm.StartPosition = FormStartPosition.CenterScreen;
            nextForm.Owner = this;
            nextForm.ShowDialog();
            this.Close();
        }
        else
        {
            // Reached when no radio is checked. The dialog stays open so the user can pick one and
            // press OK again.
            ModellerUtilities.ShowMessage("Please Select", MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
        }
    }
    /// <summary>
    /// ControlBox is false, so the title bar has no close button. This handler and the OK branches
    /// are the only ways the dialog closes itself.
    /// </summary>
    void CancelButtonClick(object sender, EventArgs e)
    {
        this.Close();
    }
    void MyLoad(object sender, EventArgs e)
    {
        // Closing during Load means the dialog is never shown when the check returns false.
        if (!(ModellerUtilities.EnsureConnected(ClassWorkloadModeller.SisDesktop, true)))
        {
            this.Close();
            return;
        }
    }

        #region "windows form designer generated code"
        //Form overrides dispose to clean up the component list.
        [DebuggerNonUserCode()]
        protected override void Dispose(bool disposing)
        {
            // The finally block makes sure base.Dispose still runs if disposing the component
            // container throws.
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

        //Required by the Windows Form Designer
        private System.ComponentModel.IContainer components;

        //NOTE: The following procedure is required by the Windows Form Designer
        //It can be modified using the Windows Form Designer.  
        //Do not modify it using the code editor.
        [DebuggerStepThrough()]
        private void InitializeComponent()
        {
            var resources = new System.ComponentModel.ComponentResourceManager(typeof(FormSelectModellingSet));
            radioManageSetZero = new RadioButton();
            radioManageSetOne = new RadioButton();
            radioManageSetTwo = new RadioButton();
            radioRouteCostWizard = new RadioButton();
            okButton = new Button();
            cancelButton = new Button();
            radioManageSetThree = new RadioButton();
            radioBatch = new RadioButton();
            SuspendLayout();
            //
            //rbPeopleMode
            //
            radioManageSetZero.AutoSize = true;
            radioManageSetZero.Location = new Point(12, 12);
            radioManageSetZero.Name = "rbPeopleMode";
            radioManageSetZero.Size = new Size(77, 17);
            radioManageSetZero.TabIndex = 0;
            radioManageSetZero.TabStop = true;
            radioManageSetZero.Text = "People Mode";
            radioManageSetZero.UseVisualStyleBackColor = true;
            //
            //rbTrainMode
            //
            radioManageSetOne.AutoSize = true;
            radioManageSetOne.Location = new Point(12, 35);
            radioManageSetOne.Name = "rbTrainMode";
            radioManageSetOne.Size = new Size(62, 17);
            radioManageSetOne.TabIndex = 1;
            radioManageSetOne.TabStop = true;
            radioManageSetOne.Text = "Train Mode";
            radioManageSetOne.UseVisualStyleBackColor = true;
            //
            //rbRoadMode
            //
            radioManageSetTwo.AutoSize = true;
            radioManageSetTwo.Location = new Point(12, 58);
            radioManageSetTwo.Name = "rbRoadMode";
            radioManageSetTwo.Size = new Size(63, 17);
            radioManageSetTwo.TabIndex = 2;
            radioManageSetTwo.TabStop = true;
            radioManageSetTwo.Text = "Road Mode";
            radioManageSetTwo.UseVisualStyleBackColor = true;
            //
            //rbRouteChoice
            //
            radioRouteCostWizard.AutoSize = true;
            radioRouteCostWizard.Location = new Point(12, 81);
            radioRouteCostWizard.Name = "rbRouteChoice";
            radioRouteCostWizard.Size = new Size(82, 17);
            radioRouteCostWizard.TabIndex = 3;
            radioRouteCostWizard.TabStop = true;
            radioRouteCostWizard.Text = "Route Choice";
            radioRouteCostWizard.UseVisualStyleBackColor = true;
            //
            //btnOK
            //
            okButton.Anchor = (AnchorStyles)(AnchorStyles.Bottom | AnchorStyles.Right);
            okButton.Location = new Point(9, 157);
            okButton.Name = "btnOK";
            okButton.Size = new Size(76, 28);
            okButton.TabIndex = 4;
            okButton.Text = "&OK";
            okButton.UseVisualStyleBackColor = true;
            okButton.Click += OkButtonClick;
            //
            //btnCancel
            //
            cancelButton.Anchor = (AnchorStyles)(AnchorStyles.Bottom | AnchorStyles.Right);
            cancelButton.Location = new Point(91, 157);
            cancelButton.Name = "btnCancel";
            cancelButton.Size = new Size(77, 27);
            cancelButton.TabIndex = 5;
            cancelButton.Text = "Cancel";
            cancelButton.UseVisualStyleBackColor = true;
            cancelButton.Click += CancelButtonClick;
            //
            //rbConverter
            //
            radioManageSetThree.AutoSize = true;
            radioManageSetThree.Location = new Point(12, 104);
            radioManageSetThree.Name = "rbConverter";
            radioManageSetThree.Size = new Size(51, 17);
            radioManageSetThree.TabIndex = 6;
            radioManageSetThree.TabStop = true;
            radioManageSetThree.Text = "Utility";
            radioManageSetThree.UseVisualStyleBackColor = true;
            //
            //rbUtilities
            //
            radioBatch.AutoSize = true;
            radioBatch.Location = new Point(12, 127);
            radioBatch.Name = "rbUtilities";
            radioBatch.Size = new Size(53, 17);
            radioBatch.TabIndex = 7;
            radioBatch.TabStop = true;
            radioBatch.Text = "Batch";
            radioBatch.UseVisualStyleBackColor = true;
            //
            //Form1
            //
            AutoScaleDimensions = new SizeF(6.0f, 13.0f);
            AutoScaleMode = AutoScaleMode.Font;
            ClientSize = new Size(180, 196);
            ControlBox = false;
            Controls.Add(radioBatch);
            Controls.Add(radioManageSetThree);
            Controls.Add(cancelButton);
            Controls.Add(okButton);
            Controls.Add(radioRouteCostWizard);
            Controls.Add(radioManageSetTwo);
            Controls.Add(radioManageSetOne);
            Controls.Add(radioManageSetZero);
            Icon = (Icon)resources.GetObject("$this.Icon");
            MaximizeBox = false;
            MinimizeBox = false;
            Name = "Form1";
            Text = "Workload Modeller";
            Load += MyLoad;
            ResumeLayout(false);
            PerformLayout();
        }

        /// <summary>
        /// Synchronized locks on this instance for the call, so the getter and setter for each
        /// button do not interleave.
        /// </summary>
        [MethodImpl(MethodImplOptions.Synchronized)]
        internal Button GetOkButton()
        {
            return okButton;
        }

        /// <summary>
        /// The handler is detached from the old button before the swap, so it no longer triggers
        /// OkButtonClick. A null button is accepted and simply leaves no handler attached.
        /// </summary>
        [MethodImpl(MethodImplOptions.Synchronized)]
        internal void SetOkButton(Button button)
        {
            if (okButton != null)
            {
                okButton.Click -= OkButtonClick;
            }

            okButton = button;
            if (okButton != null)
            {
                okButton.Click += OkButtonClick;
            }
        }

        [MethodImpl(MethodImplOptions.Synchronized)]
        internal Button GetCancelButton()
        {
            return cancelButton;
        }

        /// <summary>
        /// Follows the same detach-then-attach order as SetOkButton, applied to CancelButtonClick.
        /// </summary>
        [MethodImpl(MethodImplOptions.Synchronized)]
        internal void SetCancelButton(Button button)
        {
            if (cancelButton != null)
            {
                cancelButton.Click -= CancelButtonClick;
            }

            cancelButton = button;
            if (cancelButton != null)
            {
                cancelButton.Click += CancelButtonClick;
            }
        }
        #endregion
    /// <summary>
    /// The radio fields are internal, while the two buttons are private and reached through the
    /// accessors above.
    /// </summary>
    internal RadioButton radioManageSetZero;
    internal RadioButton radioManageSetOne;
    internal RadioButton radioManageSetTwo;
    internal RadioButton radioRouteCostWizard;
    private Button okButton;
    private Button cancelButton;
    internal RadioButton radioManageSetThree;
    internal RadioButton radioBatch;
    }
}
