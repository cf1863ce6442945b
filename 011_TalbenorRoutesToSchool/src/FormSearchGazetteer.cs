/*
 * Builds one labelled text box for each search field of Loader.AddressGaz and, on Search, runs the
 * gazetteer's database query with those values. The results replace Loader.AddressResults, where
 * the results form reads them. The form closes with OK even when no row matched, after telling the
 * user. A failed query shows its message, keeps the earlier AddressResults and leaves this form
 * open. The match mode and upper-casing are read from the desktop profile on each search.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Windows.Forms;
using Gazetteer;
using Talbenor.SIS.GisLink.Library;

namespace Talbenor.RoutesToSchool
{
    /// <summary>
    /// Searches the address gazetteer: one box per search field of Loader.AddressGaz. Search puts
    /// the matching addresses (easting, northing, then the result fields) in Loader.AddressResults
    /// and closes with OK.
    /// </summary>
    public class FormSearchGazetteer : Form
    {
        private readonly Desktop desktop;
        private readonly List<TextBox> searchBoxes = new List<TextBox>();
        private readonly Button searchButton;
        private readonly Button cancelButton;

        public FormSearchGazetteer(Desktop desktop)
        {
            this.desktop = desktop;
            Gazetteer.Gazetteer gazetteer = Loader.AddressGaz;
            this.Text = "Find an address - " + gazetteer.Name;
            this.FormBorderStyle = FormBorderStyle.FixedDialog;
            this.MinimizeBox = false;
            this.MaximizeBox = false;
            // Rows are 28 pixels apart from y = 12. Three search fields put the boxes at 12, 40
            // and 68, the buttons at 104 and the client height at 141.
            int y = 12;
            foreach (GazetteerField field in gazetteer.SearchFields)
            {
                this.Controls.Add(new Label { Text = field.DisplayName, Location = new Point(12, y + 3), Size = new Size(110, 20) });
                TextBox box = new TextBox { Location = new Point(128, y), Size = new Size(220, 20) };
                this.searchBoxes.Add(box);
                this.Controls.Add(box);
                y += 28;
            }
            this.searchButton = new Button { Text = "Search", Location = new Point(192, y + 8), Size = new Size(75, 25) };
            this.searchButton.Click += new EventHandler(this.searchButton_Click);
            this.cancelButton = new Button { Text = "Cancel", Location = new Point(273, y + 8), Size = new Size(75, 25), DialogResult = DialogResult.Cancel };
            this.Controls.Add(this.searchButton);
            this.Controls.Add(this.cancelButton);
            this.AcceptButton = this.searchButton;
            this.CancelButton = this.cancelButton;
            this.ClientSize = new Size(360, y + 45);
        }

        private void searchButton_Click(object sender, EventArgs e)
        {
            Gazetteer.Gazetteer gazetteer = Loader.AddressGaz;
            List<GazetteerSearchField> criteria = new List<GazetteerSearchField>();
            // Box i is paired with SearchFields[i], which holds because the constructor added the
            // boxes in that same order. Blank boxes still send an empty, trimmed SearchFor.
            for (int i = 0; i < gazetteer.SearchFields.Count; i++)
            {
                criteria.Add(new GazetteerSearchField(gazetteer.Name, gazetteer.SearchFields[i]) { SearchFor = this.searchBoxes[i].Text.Trim() });
            }
            try
            {
                // The wait cursor is set back by hand on both the failure and success paths below.
                // The upper-case flag passed to FindAddresses is true only for the exact profile
                // text Yes.
                Cursor.Current = Cursors.WaitCursor;
                // The match option and upper-casing are the Gazetteer add-in's own profile settings.
                Loader.AddressResults = gazetteer.Database.FindAddresses(gazetteer, criteria, null,
                    this.desktop.GetProfileStr("MatchOnMultipleResults", "Starts with"),
                    this.desktop.GetProfileStr("ForceUpperCaseInSQL", "No") == "Yes");
            }
            catch (Exception ex)
            {
                // Resetting the cursor before the message box keeps the wait cursor off it.
                // Returning here skips the OK close, and since the assignment never ran,
                // AddressResults still holds the previous search's rows.
                Cursor.Current = Cursors.Default;
                MapUtilities.ShowMessageDialog(this.desktop, ex.Message, MessageBoxButtons.OK, MessageBoxIcon.Warning);
                return;
            }
            Cursor.Current = Cursors.Default;
            // An empty result still closes with OK after this notice, so the caller gets OK with
            // zero rows.
            if (Loader.AddressResults.Rows.Count == 0)
            {
                MapUtilities.ShowMessageDialog(this.desktop, "No address matches.", MessageBoxButtons.OK, MessageBoxIcon.Information);
            }
            this.DialogResult = DialogResult.OK;
            this.Close();
        }
    }
}
