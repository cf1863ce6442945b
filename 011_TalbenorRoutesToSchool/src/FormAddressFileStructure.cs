/*
 * Previews an Excel worksheet and lets the user map its columns to address, postcode, easting and
 * northing, and pick a gazetteer field. On Load it builds one grid column per used worksheet
 * column, copies up to ten rows, and guesses from row one whether a header row exists. It then
 * fills each column combo box from the grid's first row and preselects the entry saved in the
 * profile. Every combo box change writes its text back to the profile, and the checkbox writes the
 * header flag to addressFile. OK validates the choices, resolves the gazetteer field into
 * Loader.AddressField and stores the chosen indices as column numbers on addressFile.
 */
using System;
using System.Collections.Generic;
using System.Windows.Forms;

using Talbenor.SIS.GisLink.Library;

using Excel = Microsoft.Office.Interop.Excel;

namespace Talbenor.RoutesToSchool
{
    public partial class FormAddressFileStructure : Form
    {
        /// <summary>
        /// Read only in loaded, to build the preview.
        /// </summary>
        private Excel.Worksheet worksheet;
        /// <summary>
        /// Receives the header flag and the chosen column numbers.
        /// </summary>
        private ClassAddressFile addressFile;
        /// <summary>
        /// Profile store for the saved selections and owner of the warning dialogs.
        /// </summary>
        private Desktop mySis;

        public FormAddressFileStructure(
            Excel.Worksheet xlWs, ClassAddressFile parent, Desktop sis)
        {
            // Only references are kept here; the worksheet is read when Load fires.
            InitializeComponent();

            worksheet = xlWs;
            addressFile = parent;
            mySis = sis;
        }

        private void loaded(object sender, EventArgs e)
        {
            Excel.Range range = worksheet.UsedRange;
            int r, c;

            // Caps the preview at ten rows; a sheet with three used rows loads three.
            int numberToLoad = Math.Min(range.Rows.Count, 10);
            int ncol         = range.Columns.Count;
            string columnLabel;
            DataGridViewTextBoxColumn newCol;
            // Assumed true until some first-row cell parses as a number.
            bool hasHeaderRow = true;
            double dummy;

            for (c = 0; c < ncol; c++)
            {
                // Excel columns are 1-based, so grid column 0 is labelled with ExcelColRef(1).
                columnLabel = addressFile.ExcelColRef(c + 1);
                newCol = new DataGridViewTextBoxColumn();
                newCol.SortMode = DataGridViewColumnSortMode.NotSortable;
                newCol.HeaderText = columnLabel;
                newCol.Name = string.Format("col{0}", columnLabel);
                dataGridView.Columns.Add(newCol);
            }

            for (r = 0; r < numberToLoad; r++)
            {
                DataGridViewRow row = new DataGridViewRow();

                dataGridView.Rows.Add(row);

                for (c = 0; c < ncol; c++)
                {
                    // Cells are read from row 1 and column 1 onward; empty cells stay null in the
                    // grid, which fillComboBox relies on.
                    if (worksheet.Cells[r + 1, c + 1].Value != null)
                    {
                        string val = worksheet.Cells[r + 1, c + 1].Value.ToString();

                        dataGridView.Rows[r].Cells[c].Value = val;
                        if (r == 0)
                        {
                            // A first-row value such as "5123" parses as a double, so row one is
                            // treated as data rather than a header.
                            if (double.TryParse(val, out dummy))
                            {
                                hasHeaderRow = false;
                            }
                        }
                    }
                }
            }

            dataGridView.ClearSelection();

            // Setting Checked raises CheckedChanged only when the value changes, so header_clicked
            // updates addressFile here only when a header row is detected.
            checkBoxFirstRowHeader.Checked = hasHeaderRow;

            // Must run after the grid is filled, because fillComboBox reads row 0. Setting each
            // SelectedIndex raises its handler, which writes the profile again and, for the
            // address box, enables OK.
            fillComboBox(comboBoxEasting,
                         mySis.GetProfileStr("RTS-ImportNewAddressesEasting", string.Empty));

            fillComboBox(comboBoxNorthing,
                         mySis.GetProfileStr("RTS-ImportNewAddressesNorthing", string.Empty));

            fillComboBox(comboBoxPostcode,
                         mySis.GetProfileStr("RTS-ImportNewAddressesPostcode", string.Empty));

            fillComboBox(comboBoxAddress,
                         mySis.GetProfileStr("RTS-ImportNewAddressesAddress", string.Empty));

            fillGazs(mySis.GetProfileStr("RTS-ImportNewAddressesAddressField", string.Empty));
        }

        private void cancelClicked(object sender, EventArgs e)
        {
            // canceled
            Close();
        }

        private void okClicked(object sender, EventArgs e)
        {
            bool okToClose = true;

            // Fires when exactly one of easting and northing is chosen; SelectedIndex below 1
            // covers both "[none]" and no selection. Easting 2 with northing 0 shows this message.
            if ((comboBoxEasting.SelectedIndex < 1
                 && comboBoxNorthing.SelectedIndex > 0)
                || (comboBoxEasting.SelectedIndex > 0
                    && comboBoxNorthing.SelectedIndex <= 0))
            {
                // Remember to add a northing and an Easting

                MapUtilities.ShowMessageDialog
                    (mySis,
                     "Please choose an Easting and Northing field.",
                     MessageBoxButtons.OK, MessageBoxIcon.Exclamation);

                okToClose = false;
            }

            // Fires when neither a coordinate pair nor a gazetteer field is chosen; both checks
            // can fire, showing two dialogs.
            if (comboBoxEasting.SelectedIndex < 1
                && comboBoxNorthing.SelectedIndex < 1
                && comboBoxAddressFields.SelectedIndex < 1)
            {
                // Remember to add an address

                MapUtilities.ShowMessageDialog
                    (mySis,
                     "Please choose an Easting and Northing field, an Address field, or both.",
                     MessageBoxButtons.OK, MessageBoxIcon.Exclamation);

                okToClose = false;
            }

            if (okToClose)
            {
                // Search fields are tried first, so a name present in both lists resolves to the
                // search field.
                if (comboBoxAddressFields.SelectedIndex > 0)
                {
                    // One of the search fields

                    foreach (Gazetteer.GazetteerField gazField in Loader.AddressGaz.SearchFields)
                    {
                        if (gazField.Name == comboBoxAddressFields.SelectedItem.ToString())
                        {
                            Loader.AddressField = gazField;
                            break;
                        }
                    }
                }

                // Result fields are tried only while Loader.AddressField is still null.
                if (Loader.AddressField == null
                    && comboBoxAddressFields.SelectedIndex > 0)
                {
                    // One of the result fields

                    foreach (Gazetteer.GazetteerField gazField in Loader.AddressGaz.ResultFields)
                    {
                        if (gazField.Name == comboBoxAddressFields.SelectedItem.ToString())
                        {
                            Loader.AddressField = gazField;
                            break;
                        }
                    }
                }

                // Item n of each column box is worksheet column n and item 0 is "[none]", so
                // choosing "C: Postcode" stores 3 and "[none]" stores 0.
                addressFile.AddressColumn  = comboBoxAddress.SelectedIndex;
                addressFile.PostcodeColumn = comboBoxPostcode.SelectedIndex;
                addressFile.Xcolumn        = comboBoxEasting.SelectedIndex;
                addressFile.Ycolumn        = comboBoxNorthing.SelectedIndex;

                // Only this path sets DialogResult.OK; Cancel closes without it.
                DialogResult = DialogResult.OK;
                Close();
            }
        }

        private void fillComboBox(ComboBox cb, string profileSetting)
        {
            // Item 0 is "[none]", then one item per grid column, so item indices line up with
            // 1-based column numbers.
            cb.Items.Clear();

            int i  = 0;
            int selectedIndex = 0;

            cb.Items.Add("[none]");

            for (i = 0; i < dataGridView.ColumnCount; i++)
            {
                string s = string.Empty;

                // A null first-row cell still adds an empty item, keeping that alignment.
                if (dataGridView.Rows[0].Cells[i].Value != null)
                {
                    s = string.Format("{0}: {1}",
                                      addressFile.ExcelColRef(i + 1),
                                      dataGridView.Rows[0].Cells[i].Value.ToString());

                    // Case-insensitive match against the saved text, such as "B: Easting".
                    // Items.Count before the add is the new item's index; a later match overrides
                    // an earlier one.
                    if (s.ToUpper() == profileSetting.ToUpper())
                    {
                        selectedIndex = cb.Items.Count;
                    }
                }
                cb.Items.Add(s);
            }

            // With no match, index 0 ("[none]") is selected.
            cb.SelectedIndex = selectedIndex;
        }

        private void fillGazs(string profileSetting)
        {
            // Using the search fields in the gazetteer, add their names
            // to a string list and sort that.

            List<string> fieldNames = new List<string>();
            // Stays 0 when no name matches, selecting "[none]".
            int selectedIndex = 0;

            foreach (Gazetteer.GazetteerField gazField in Loader.AddressGaz.SearchFields)
            {
                fieldNames.Add(gazField.Name);
            }

            // Also add the fields from which we get results.
            foreach (Gazetteer.GazetteerField gazField in Loader.AddressGaz.ResultFields)
            {
                // Names in both lists are added once.
                if (fieldNames.Contains(gazField.Name))
                {
                    // Do not add the field twice
                    continue;
                }

                fieldNames.Add(gazField.Name);
            }

            fieldNames.Sort();

            comboBoxAddressFields.Items.Clear();
            comboBoxAddressFields.Items.Add("[none]");

            selectedIndex = 0;

            foreach (string s in fieldNames)
            {
                // Case-insensitive match against the saved field name.
                if (s.ToUpper() == profileSetting.ToUpper())
                {
                    selectedIndex = comboBoxAddressFields.Items.Count;
                }
                comboBoxAddressFields.Items.Add(s);
            }

            comboBoxAddressFields.SelectedIndex = selectedIndex;
        }

        private void eastingSelected(object sender, EventArgs e)
        {
            string s = string.Empty;

            // "[none]" is stored as an empty string, so the next load selects index 0.
            if (comboBoxEasting.SelectedIndex > 0)
            {
                s = comboBoxEasting.SelectedItem.ToString();
            }

            mySis.SetProfileStr("RTS-ImportNewAddressesEasting", s);
        }

        private void northingSelected(object sender, EventArgs e)
        {
            string s = string.Empty;

            if (comboBoxNorthing.SelectedIndex > 0)
            {
                s = comboBoxNorthing.SelectedItem.ToString();
            }

            mySis.SetProfileStr("RTS-ImportNewAddressesNorthing", s);
        }

        private void postcodeSelected(object sender, EventArgs e)
        {
            string s = string.Empty;

            if (comboBoxPostcode.SelectedIndex > 0)
            {
                s = comboBoxPostcode.SelectedItem.ToString();
            }

            mySis.SetProfileStr("RTS-ImportNewAddressesPostcode", s);
        }

        private void addressSelected(object sender, EventArgs e)
        {
            string s = string.Empty;

            if (comboBoxAddress.SelectedIndex > 0)
            {
                s = comboBoxAddress.SelectedItem.ToString();
            }

            mySis.SetProfileStr("RTS-ImportNewAddressesAddress", s);

            // OK is enabled only while an address column is chosen, on top of the checks in
            // okClicked.
            buttonOK.Enabled = comboBoxAddress.SelectedIndex > 0;
        }

        private void fieldSelected(object sender, EventArgs e)
        {
            string s = string.Empty;

            if (comboBoxAddressFields.SelectedIndex > 0)
            {
                s = comboBoxAddressFields.SelectedItem.ToString();
            }

            mySis.SetProfileStr("RTS-ImportNewAddressesAddressField", s);
        }

        private void header_clicked(object sender, EventArgs e)
        {
            // Also runs from loaded when it sets the checkbox, carrying the detected header flag
            // into addressFile.
            addressFile.HasHeaderRow = checkBoxFirstRowHeader.Checked;
        }
    }
}
