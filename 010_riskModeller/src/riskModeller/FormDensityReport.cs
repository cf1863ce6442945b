/*
 * Shows the density totals from a DensityReportDatabase in a grid, filled once in the constructor
 * for the given class names and units. It offers CSV export of the same query and deletes the
 * database when the form closes, so the form ends that database's life.
 */
using System;
using System.Windows.Forms;
using System.IO;

namespace riskModeller
{
    public partial class FormDensityReport : Form
    {
        private DensityReportDatabase _denDb;
        private string _mainClass;
        private string _subClass;
        private string _units;

        public FormDensityReport(DensityReportDatabase densityDatabase, string MainClass, string SubClass, string units)
        {
            InitializeComponent();
            _denDb = densityDatabase;
            _mainClass = MainClass;
            _subClass = SubClass;
            _units = units;
            // The grid is filled here, before the form loads, so Load only clears the grid's
            // initial selection.
            _denDb.PopulateDataGridView(dataGridView1, _mainClass, _subClass, _units);
        }

        private void FormDensityReport_Load(object sender, EventArgs e)
        {
            dataGridView1.ClearSelection();
        }

        private void buttonClose_Click(object sender, EventArgs e)
        {
            Close();
        }

        private void buttonExport_Click(object sender, EventArgs e)
        {
            string filename = null;
            SaveFileDialog saveFileDialog = new SaveFileDialog();
            saveFileDialog.CheckFileExists = false;
            saveFileDialog.CheckPathExists = true;
            saveFileDialog.ValidateNames = true;
            saveFileDialog.SupportMultiDottedExtensions = true;
            saveFileDialog.OverwritePrompt = true;
            saveFileDialog.Filter = "CSV (Comma delimited)|*.csv";
            if (saveFileDialog.ShowDialog() == DialogResult.OK)
            {
                // An existing file is deleted first; if that fails, a warning is shown and
                // filename becomes empty, which skips the export.
                if (File.Exists(saveFileDialog.FileName))
                {
                    try
                    {
                        File.Delete(saveFileDialog.FileName);
                        filename = saveFileDialog.FileName;
                    }
                    catch (Exception ex)
                    {
                        MessageBox.Show(new Form { TopMost = true }, ex.Message, GisLinkAddIn.AssemblyInfo.Title, MessageBoxButtons.OK, MessageBoxIcon.Warning);
                        filename = "";
                    }
                }
                else
                {
                    filename = saveFileDialog.FileName;
                }
            }

            // filename stays null when the dialog is cancelled.
            if (!string.IsNullOrWhiteSpace(filename))
            {
                _denDb.ExportCsv(filename, _mainClass, _subClass, _units);
            }
        }

        private void FormDensityReport_FormClosing(object sender, FormClosingEventArgs e)
        {
            // After this, the passed-in database has no connection and cannot be queried again.
            if (_denDb != null) _denDb.DeleteDatabase();
        }
    }
}
