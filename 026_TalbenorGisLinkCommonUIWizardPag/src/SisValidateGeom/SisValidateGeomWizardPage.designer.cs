using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

namespace Talbenor.GisLink.Common.UI.WizardPageControls.SisValidateGeom
{
    [DesignerCategory("Code")]
    public partial class SisValidateGeomWizardPage : GisLinkWizardPage, ISisValidateGeomView
    {
        public ISisValidateGeomController Controller;

        private ListBox OverlaysListBox;

        private Button ValidateButton;

        private Label InstructionsLabel;

        public SisValidateGeomWizardPage(string Title) : base(Title)
        {
            Initialize += SisValidateView_Initialize;

            ShowCancel = false;
            IsFinishPage = true;
            AllowNext = true;
        }

        private void SisValidateView_Initialize(object sender, AeroWizard.WizardPageInitEventArgs e)
        {
            Controller.GetOverlayList();
            ValidateButton.Enabled = false;
        }

        protected override void InitControls()
        {
            InstructionsLabel = new Label();
            InstructionsLabel.AutoSize = false;
            InstructionsLabel.Dock = DockStyle.Fill;
            InstructionsLabel.Padding = new Padding(5, 0, 0, 0);
            InstructionsLabel.Text = "Select the overlay that contains the data you wish to validate and click on the 'Validate' button.\r\n\r\n"
                + "This will scan the overlay for invalid geometries and attempt to fix them.";

            this.OverlaysListBox = new ListBox();
            this.OverlaysListBox.SelectedIndexChanged += (OverlaysListBox_SelectedIndexChanged);
            this.OverlaysListBox.Dock = DockStyle.Fill;

            this.ValidateButton = new Button();
            this.ValidateButton.Text = "Validate";
            this.ValidateButton.AutoSize = true;
            this.ValidateButton.Click += ValidateButton_Click;
            this.ValidateButton.Anchor = AnchorStyles.Bottom | AnchorStyles.Left;
            this.ValidateButton.Enabled = false;
            this.ValidateButton.Size = new Size(75, 23);
            this.ValidateButton.Margin = new Padding(5, 0, 0, 9);

            TableLayoutPanel t = new TableLayoutPanel();
            t.Dock = DockStyle.Fill;
            t.Padding = new Padding(3, 3, 25, 3);
            t.RowStyles.Add(new RowStyle(SizeType.Percent, 90F));
            t.RowStyles.Add(new RowStyle(SizeType.Percent, 15F));
            t.ColumnStyles.Add(new ColumnStyle(SizeType.Percent, 50F));
            t.ColumnStyles.Add(new ColumnStyle(SizeType.Percent, 50f));

            t.Controls.Add(this.OverlaysListBox, 0, 0);
            t.SetRowSpan(this.OverlaysListBox, 2);

            t.Controls.Add(this.InstructionsLabel, 1, 0);
            t.Controls.Add(this.ValidateButton, 1, 1);

            this.Controls.Add(t);
        }

        private void OverlaysListBox_SelectedIndexChanged(object sender, EventArgs e)
        {
            if (this.OverlaysListBox.SelectedIndex > -1)
            {
                this.ValidateButton.Enabled = true;
                return;
            }
            this.ValidateButton.Enabled = false;
        }

        private void ValidateButton_Click(object sender, EventArgs e)
        {
            Controller.SetSelectedOverlayIndex(this.OverlaysListBox.SelectedIndex);
            Controller.Validate();
        }
    }
}
