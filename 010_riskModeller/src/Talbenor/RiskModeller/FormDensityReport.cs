using System;
using System.Windows.Forms;

using GisLinkAddIn;

namespace Talbenor.RiskModeller
{
    /// <summary>
    /// Class to show the network density report
    /// </summary>
    public partial class FormDensityReport : Form
    {
        /// <summary>
        /// This form takes ownership of the database: closing the form deletes the file, so the
        /// database must not be reused afterwards.
        /// </summary>
        DensityReportDatabase densityDatabase;
        string attribute_class, attribute_subclass, reportUnits;

        /// <summary>
        /// Constructor
        /// </summary>
        /// <param name="densityDatabase">Density database</param>
        /// <param name="MainClass">Attribute main class</param>
        /// <param name="SubClass">Attribute sub-class</param>
        /// <param name="units">Distance units (metres or miles)</param>
        public FormDensityReport(DensityReportDatabase densityDatabase, string MainClass, string SubClass, string units)
        {
            InitializeComponent();

            this.densityDatabase = densityDatabase;
            attribute_class = MainClass;
            attribute_subclass = SubClass;
            reportUnits = units;

            // The grid is filled in the constructor, before the form is shown.
            densityDatabase.PopulateDataGridView(dataGridView, attribute_class, attribute_subclass, reportUnits);
        }

        /// <summary>
        /// Form "make sure there are nothing focussed" event.
        /// End result - no datagridview scrollbar markers.
        /// </summary>
        /// <param name="sender">Event sender</param>
        /// <param name="e">Event</param>
        private void FormDensityReport_Shown(object sender, EventArgs e)
        {
            // This handler is wired to the Load event. Clearing the selection leaves no row
            // highlighted when the grid first appears.
            dataGridView.ClearSelection();
        }


        /// <summary>
        /// Close button click event
        /// </summary>
        /// <param name="sender">The Close button</param>
        /// <param name="e">No event</param>
        private void btnClose_Click(object sender, EventArgs e)
        {
            this.Close();
        }


        /// <summary>
        /// Export button click event
        /// </summary>
        /// <param name="sender">The Export Button</param>
        /// <param name="e">No event</param>
        private void btnExport_Click(object sender, EventArgs e)
        {
            string csvFilename = null;

            //Save data in a csv
            SaveFileDialog dlg = new SaveFileDialog();
            dlg.CheckFileExists = false;
            dlg.CheckPathExists = true;
            dlg.ValidateNames = true;
            dlg.SupportMultiDottedExtensions = true;
            dlg.OverwritePrompt = true;
            dlg.Filter = Messages.ReportExportFilter;

            // The dialog has already asked about overwriting. The existing file is deleted first,
            // and if that fails the export is abandoned.
            if (dlg.ShowDialog() == DialogResult.OK)
            {
                //Has a file been chosen? Overwriting was already confirmed by the dialog
                if (System.IO.File.Exists(dlg.FileName))
                {
                    try
                    {
                        System.IO.File.Delete(dlg.FileName);
                        csvFilename = dlg.FileName;
                    }
                    catch (Exception ex)
                    {
                        // Show message to user so that active dialogs can be closed to
                        // allow focus to return to Gis.exe main window.
                        MessageBox.Show(new Form() { TopMost = true }, ex.Message, AssemblyInfo.Title, MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
                        csvFilename = string.Empty;
                    }
                }
                else
                    csvFilename = dlg.FileName;
            }

            // csvFilename stays null if the dialog is cancelled, and is empty if deletion failed.
            // Both skip the export.
            if (string.IsNullOrWhiteSpace(csvFilename) == false)
            {
                //Export the data
                densityDatabase.ExportCsv(csvFilename, attribute_class, attribute_subclass, reportUnits);
            }
        }


        /// <summary>
        /// Density report window closed event
        /// </summary>
        /// <param name="sender">Density Report</param>
        /// <param name="e">No arguments</param>
        private void DensityReport_FormClosing(object sender, FormClosingEventArgs e)
        {
            //Delete the database
            if (densityDatabase != null)
                densityDatabase.DeleteDatabase();
        }
    }
}
