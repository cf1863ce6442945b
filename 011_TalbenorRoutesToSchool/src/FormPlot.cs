/*
 * Lets the user pick a print template and a scale, then has the desktop place that template on the
 * map. The constructor takes over a Desktop from loader.SIS, fills the template list from its
 * APrintTemplate catalog and preselects the PlotTemplate setting. That desktop is held for the
 * form's life and disposed when the form closes. plotButton_Click checks both inputs, shows a
 * message and keeps the form open on a bad one, and otherwise calls PlacePrintTemplate and closes
 * with OK.
 */
using System;
using System.Drawing;
using System.Globalization;
using System.Windows.Forms;
using System.Xml;
using Talbenor.SIS.GisLink.Library;

namespace Talbenor.RoutesToSchool
{
    /// <summary>
    /// Plots the route: places the chosen print template, at the chosen scale, on the map. The
    /// settings' PlotTemplate and PlotScale are the first choice.
    /// </summary>
    public class FormPlot : Form
    {
        private Desktop desktop;
        private readonly ComboBox templateComboBox;
        private readonly TextBox scaleTextBox;

        public FormPlot(Loader loader, XmlDocument settings)
        {
            this.Text = "Plot";
            this.FormBorderStyle = FormBorderStyle.FixedDialog;
            this.MinimizeBox = false;
            this.MaximizeBox = false;
            this.Controls.Add(new Label { Text = "Print template", Location = new Point(12, 15), Size = new Size(90, 20) });
            this.templateComboBox = new ComboBox { DropDownStyle = ComboBoxStyle.DropDownList, Location = new Point(108, 12), Size = new Size(220, 21) };
            this.Controls.Add(this.templateComboBox);
            this.Controls.Add(new Label { Text = "Scale 1:", Location = new Point(12, 43), Size = new Size(90, 20) });
            // The PlotScale setting fills the box, or 2500 when that lookup returns null.
            this.scaleTextBox = new TextBox { Location = new Point(108, 40), Size = new Size(100, 20), Text = MapUtilities.GetXmlNodeText(settings, "PlotScale") ?? "2500" };
            this.Controls.Add(this.scaleTextBox);
            Button plotButton = new Button { Text = "Plot", Location = new Point(172, 74), Size = new Size(75, 25) };
            plotButton.Click += new EventHandler(this.plotButton_Click);
            Button cancelButton = new Button { Text = "Cancel", Location = new Point(253, 74), Size = new Size(75, 25), DialogResult = DialogResult.Cancel };
            this.Controls.Add(plotButton);
            this.Controls.Add(cancelButton);
            this.AcceptButton = plotButton;
            this.CancelButton = cancelButton;
            this.ClientSize = new Size(340, 111);

            this.desktop = loader.SIS.TakeoverDesktop();
            string chosen = MapUtilities.GetXmlNodeText(settings, "PlotTemplate");
            // The catalog comes back as one tab-separated string, and blank pieces are skipped,
            // such as the empty one after a trailing tab.
            foreach (string template in this.desktop.NolCatalog("APrintTemplate", 0).Split('\t'))
            {
                if (!string.IsNullOrWhiteSpace(template))
                {
                    this.templateComboBox.Items.Add(template);
                    if (template == chosen)
                    {
                        this.templateComboBox.SelectedItem = template;
                    }
                }
            }
            // When PlotTemplate is missing or not in the catalog, the first template is chosen.
            // With an empty catalog nothing is selected, and Plot reports that instead of
            // plotting.
            if (this.templateComboBox.SelectedIndex < 0 && this.templateComboBox.Items.Count > 0)
            {
                this.templateComboBox.SelectedIndex = 0;
            }
            // Disposing on FormClosed releases the taken-over desktop however the form closes,
            // whether by Plot, Cancel or the title bar.
            this.FormClosed += (sender, e) => this.desktop.Dispose();
        }

        private void plotButton_Click(object sender, EventArgs e)
        {
            double scale;
            if (this.templateComboBox.SelectedItem == null)
            {
                MapUtilities.ShowMessageDialog(this.desktop, "There is no print template to plot with.", MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
                return;
            }
            // NumberStyles.Float allows a sign, a decimal point and an exponent but no thousands
            // separators. With a UK culture, "2500" and "2.5e3" both give 2500, while "2,500", "0"
            // and "-10" are refused.
            if (!double.TryParse(this.scaleTextBox.Text, NumberStyles.Float, CultureInfo.CurrentCulture, out scale) || scale <= 0.0)
            {
                MapUtilities.ShowMessageDialog(this.desktop, "Please enter a scale above 0.", MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
                return;
            }
            this.desktop.PlacePrintTemplate(this.templateComboBox.SelectedItem.ToString(), 0.0, scale);
            this.DialogResult = DialogResult.OK;
            this.Close();
        }
    }
}
