/*
 * A finish page that runs a progress task as soon as the wizard initializes it, showing the task's
 * output lines in a list and its advance on a progress bar. The controller attaches itself through
 * AttachController, and the page then observes the model. For each output line it appends the line
 * and ticks the bar; on a finishing status it sets the finished title and enables Next. Output and
 * finish updates are marshalled to the UI thread with Invoke.
 */
using System;
using System.ComponentModel;
using System.Windows.Forms;

namespace Talbenor.GisLink.Common.UI.WizardPageControls.GenericProgress
{
    /// <summary>
    /// Wizard page specific to the export progress module.
    /// 
    /// </summary>
    [DesignerCategory("Code")]
    public class GenericProgressWizardPage : GisLinkWizardPage, IGenericProgressView, IGenericProgressModelObserver, IWizardControlRegisterable
    {

        #region -Properties-

        /// <summary>
        /// Title shown once the model reports Failed or Succeeded; the page uses the same text for
        /// both.
        /// </summary>
        private string _FinishedText;

        public IGenericProgressController Controller
        {
            get;
            set;
        }

        private ListBox LogListBox
        {
            get;
            set;
        }

        private ProgressBar ProgressBar
        {
            get;
            set;
        }
        #endregion

        #region -Constructors-

        /// <summary>
        /// Cancel is hidden and Back and Next are disabled, so the user can't leave until the
        /// finish event enables Next.
        /// </summary>
        public GenericProgressWizardPage(string title, string updateFinishedText)
            : base(title)
        {
            _FinishedText = updateFinishedText; 
            IsFinishPage = true;
            this.Name = "GenericProgressWizardPage";
            this.Initialize += GenericProgressWizardPage_Initialize;
            ShowCancel = false;
            AllowNext = false;
            AllowBack = false;
        }

        /// <summary>
        /// As above, but rollback lets the user go back from the page.
        /// </summary>
        public GenericProgressWizardPage(string title, string updateFinishedText, bool rollback)
            : this(title, updateFinishedText)
        {
            AllowBack = rollback;
        }

        #endregion

        /// <summary>
        /// The initial state is set before the work starts; Controller must already be attached, or
        /// the null reference throws here.
        /// </summary>
        private void GenericProgressWizardPage_Initialize(object sender, AeroWizard.WizardPageInitEventArgs e)
        {
            Controller.SetInitialState();
            Controller.BeginProgress();
        }

        protected override void InitControls()
        {
            LogListBox = new ListBox();
            LogListBox.Name = "ProgressListBox";
            // With no selection mode, log lines can't be selected by the user.
            LogListBox.SelectionMode = SelectionMode.None;
            LogListBox.Dock = DockStyle.Fill;

            ProgressBar = new ProgressBar();
            ProgressBar.Dock = DockStyle.Bottom;
            ProgressBar.Visible = true;
            // The bar runs from 1 to the step count the model sets, and each output line advances
            // it by one. Increment stops at Maximum, so more lines than steps leave the bar full.
            ProgressBar.Minimum = 1;
            ProgressBar.Step = 1;

            TableLayoutPanel MainTable = new TableLayoutPanel();
            MainTable.Dock = DockStyle.Fill; // Ensure table dominates the whole page.
            MainTable.Padding = new Padding(3, 3, 25, 3);
            // The log takes 90 percent of the height and the bar the remaining 10.
            MainTable.RowStyles.Add(new RowStyle(SizeType.Percent, 90));
            MainTable.RowStyles.Add(new RowStyle(SizeType.Percent, 10));
            MainTable.Controls.Add(LogListBox, 0, 0);
            MainTable.Controls.Add(ProgressBar, 0, 1);
            this.Controls.Add(MainTable);
        }

        #region IGenericProgressView Members

        public void AttachController(IGenericProgressController controller)
        {
            Controller = controller;
        }

        public void OnProgressOutputAdded(object sender, GenericProgressModelChangeEventArgs e)
        {
            // Invoke runs the block on the UI thread and blocks the caller until it completes,
            // which requires the page's handle to exist.
            Invoke(new MethodInvoker(
                
                delegate
                {
                    this.LogListBox.Items.Add(e.Output);
                    // Scrolls so the newest line is visible.
                    this.LogListBox.TopIndex = LogListBox.Items.Count - 1;
                    this.ProgressBar.Increment(1);
                }
                
                ));
        }

        public void OnProgressStatusBegin(object sender, EventArgs e)
        {
        }

        public void OnProgressStatusFinish(object sender, EventArgs e)
        {
            Invoke(new MethodInvoker(
                delegate
                {
                    // Next is enabled after both Failed and Succeeded.
                    this.SetTitle(_FinishedText);
                    this.AllowNext = true;
                }
                ));
        }

        #endregion

        #region IGenericProgressModelObserver Members

        public void OnStepsChanged(object sender, GenericProgressModelChangeEventArgs e)
        {
            // Maximum is set directly without Invoke, so the model's Steps must be set on the UI
            // thread, and before output starts so that Increment works in the right range.
            ProgressBar.Maximum = e.Steps;
        }

        #endregion
    }
}
