/*
 * Shows, in the order given, each location's school, name and distance as metres, kilometres and
 * miles in a list view that stretches with the form, plus a Close button. Escape also closes it.
 */
using System.Collections.Generic;
using System.Drawing;
using System.Windows.Forms;

namespace Talbenor.RoutesToSchool
{
    /// <summary>
    /// The distance from the home point to every location found, nearest first.
    /// </summary>
    public class FormShowAllDistances : Form
    {
        public FormShowAllDistances(List<ClassLocation> locations, string description)
        {
            // A blank or whitespace-only description leaves the title as plain "All distances".
            this.Text = string.IsNullOrWhiteSpace(description) ? "All distances" : "All distances - " + description;
            ListView list = new ListView
            {
                View = View.Details,
                FullRowSelect = true,
                Location = new Point(12, 12),
                Size = new Size(560, 300),
                Anchor = AnchorStyles.Top | AnchorStyles.Bottom | AnchorStyles.Left | AnchorStyles.Right
            };
            list.Columns.Add("School", 160);
            list.Columns.Add("Location", 160);
            list.Columns.Add("Metres", 75, HorizontalAlignment.Right);
            list.Columns.Add("Km", 75, HorizontalAlignment.Right);
            list.Columns.Add("Miles", 75, HorizontalAlignment.Right);
            foreach (ClassLocation location in locations)
            {
                // Distance is read as metres. For example, 2500 shows as "2500", "2.50" km and
                // "1.55" miles (2500 / 1609.344 ≈ 1.553).
                list.Items.Add(new ListViewItem(new string[]
                {
                    location.OwningSchoolName,
                    location.LocationName,
                    string.Format("{0:0}", location.Distance),
                    string.Format("{0:0.00}", location.Distance / 1000.0),
                    string.Format("{0:0.00}", location.Distance * MapUtilities.MetresToMiles)
                }));
            }
            Button closeButton = new Button { Text = "Close", Location = new Point(497, 322), Size = new Size(75, 25), Anchor = AnchorStyles.Bottom | AnchorStyles.Right, DialogResult = DialogResult.Cancel };
            this.Controls.Add(list);
            this.Controls.Add(closeButton);
            // The button's Cancel result closes the dialog when shown modally, and CancelButton
            // routes Escape to it.
            this.CancelButton = closeButton;
            // 584 by 359 leaves 12-pixel margins: 12 + 560 + 12 across for the list, 497 + 75 + 12
            // for the button, and 322 + 25 + 12 down.
            this.ClientSize = new Size(584, 359);
        }
    }
}
