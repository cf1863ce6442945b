using System;
using System.IO;
using System.Windows.Forms;

namespace WorkloadModeller
{
    /// <summary>
    /// The names the other pieces give the designer's controls, and the Load handler the designer
    /// wires. The query-mode controls are the time picker and the detail check box under the third
    /// source option.
    /// </summary>
    public partial class frmUnitUtilisation : Form
    {
        internal DateTimePicker GetTimePicker()
        {
            return DatePicker;
        }

        internal CheckBox GetHeaderCheck()
        {
            return HeaderCheck;
        }

        internal Control GetQueryOptionControl()
        {
            return DatePicker;
        }

        internal CheckBox GetQueryDetailOption()
        {
            return HeaderCheck;
        }

        /// <summary>
        /// The file name of the output path without its folder and extension.
        /// </summary>
        private static string GetTableNameFromPath(string path)
        {
            return Path.GetFileNameWithoutExtension(path);
        }

        private void frmUnitUtilization_Load(object sender, EventArgs e)
        {
            fmrUnitUtilisation_OnOpen(sender, e);
        }
    }
}
