/*
 * Shows the rows of Loader.AddressResults in a read-only, single-row-select grid and turns the
 * chosen row into loader.SelectedPoint. A double click on a data row and the OK button both end in
 * okButton_Click, which builds a ClassAddressPoint from the grid's current row, sets DialogResult
 * to OK and closes. Cancel closes with DialogResult.Cancel and leaves SelectedPoint unset by this
 * form. The grid binds to AddressResults once, in the constructor, so the search must fill it
 * before this form is built.
 */
using System;
using System.Drawing;
using System.Windows.Forms;

namespace Talbenor.RoutesToSchool
{
    /// <summary>
    /// Lists the addresses of the last gazetteer search (Loader.AddressResults: easting, northing,
    /// then the result fields). OK, or a double click, makes the chosen one the home point.
    /// </summary>
    public class FormGazetteerResults : Form
    {
        private readonly Loader loader;
        private readonly DataGridView resultsGrid;
        private readonly Button okButton;

        public FormGazetteerResults(Loader loader)
        {
            this.loader = loader;
            this.Text = "Choose the address";
            this.resultsGrid = new DataGridView
            {
                Location = new Point(12, 12),
                Size = new Size(560, 300),
                Anchor = AnchorStyles.Top | AnchorStyles.Bottom | AnchorStyles.Left | AnchorStyles.Right,
                ReadOnly = true,
                AllowUserToAddRows = false,
                AllowUserToDeleteRows = false,
                MultiSelect = false,
                SelectionMode = DataGridViewSelectionMode.FullRowSelect,
                AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.AllCells,
                DataSource = Loader.AddressResults
            };
            this.resultsGrid.CellDoubleClick += new DataGridViewCellEventHandler(this.resultsGrid_CellDoubleClick);
            this.okButton = new Button { Text = "OK", Location = new Point(416, 322), Size = new Size(75, 25), Anchor = AnchorStyles.Bottom | AnchorStyles.Right };
            this.okButton.Click += new EventHandler(this.okButton_Click);
            Button cancelButton = new Button { Text = "Cancel", Location = new Point(497, 322), Size = new Size(75, 25), Anchor = AnchorStyles.Bottom | AnchorStyles.Right, DialogResult = DialogResult.Cancel };
            this.Controls.Add(this.resultsGrid);
            this.Controls.Add(this.okButton);
            this.Controls.Add(cancelButton);
            this.AcceptButton = this.okButton;
            this.CancelButton = cancelButton;
            this.ClientSize = new Size(584, 359);
        }

        private void resultsGrid_CellDoubleClick(object sender, DataGridViewCellEventArgs e)
        {
            // Header cells report RowIndex -1, so a double click on the column headers picks
            // nothing.
            if (e.RowIndex >= 0)
            {
                // Moving the current cell to the first column of the clicked row makes that row
                // CurrentRow, which okButton_Click then reads.
                this.resultsGrid.CurrentCell = this.resultsGrid.Rows[e.RowIndex].Cells[0];
                this.okButton_Click(sender, e);
            }
        }

        private void okButton_Click(object sender, EventArgs e)
        {
            // An empty result grid has no current row, so OK then does nothing and the dialog
            // stays open.
            if (this.resultsGrid.CurrentRow == null)
            {
                return;
            }
            this.loader.SelectedPoint = new ClassAddressPoint(this.resultsGrid.CurrentRow);
            this.DialogResult = DialogResult.OK;
            this.Close();
        }
    }
}
