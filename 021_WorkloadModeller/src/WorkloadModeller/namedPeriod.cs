/*
 * Holds a named period, made of a name, a comment, a database key and a list of namedPeriodElement
 * items, and moves it between the database and a DataGridView. Given a non-blank name, the
 * constructor loads the name row, then that key's elements, and writes them to the grid only if
 * loading succeeded and a grid was passed. InsertIntoDatabase stores whatever the element list
 * holds at that moment, so loadFromGrid must run first for grid edits to be saved.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Text;
using System.Windows.Forms;
using Talbenor.SIS.GisLink;
using Talbenor.SIS.GisLink.Library;
using Talbenor.WorkloadModeller.Database;

namespace WorkloadModeller
{
    public class namedPeriod
    {
        List<namedPeriodElement> _Elements;
        /// <summary>
        /// Stays -1 until a name row is loaded or inserted; InsertIntoDatabase treats a -1 from the
        /// insert as failure.
        /// </summary>
        int _Pk = -1;
        string _Name = string.Empty;
        string _Comment = string.Empty;

        public namedPeriod(string name = "", System.Windows.Forms.DataGridView dgv = null)
        {
            this._Elements = new List<namedPeriodElement>();
            this._Name = name;

            // A blank name skips the database entirely and leaves an empty period carrying that
            // name.
            if ((!(string.IsNullOrWhiteSpace(name))) && (LoadFromDatabase(this._Name)))
            {
                if (!(dgv == null))
                {
                    WriteToGrid(dgv);
                }
            }
        }

        private bool LoadFromDatabase(string name)
        {
            if (!(LoadNameFromDatabase(name)))
            {
                return false;
            }
            else
            {
                return LoadElementsFromDatabase();
            }
        }

        private bool LoadNameFromDatabase(string name)
        {
            // The name row is read by position: column 0 is the key, column 1 the name and column
            // 2 the optional comment. Only the first row is used.
            DataTable dtItems = ModellerUtilities.Database.GetData(Select.SELECT_NAMED_PERIOD_NAME, name);
            if (dtItems.Rows.Count > 0)
            {
                this._Pk = Convert.ToInt32(dtItems.Rows[0][0]);
                // The stored name replaces the one that was passed in.
                this._Name = Convert.ToString(dtItems.Rows[0][1]);
                if (dtItems.Rows[0][2] != System.DBNull.Value)
                {
                    this._Comment = Convert.ToString(dtItems.Rows[0][2]);
                }
                return true;
            }
            else
            {
                return false;
            }
        }

        private bool LoadElementsFromDatabase()
        {
            // Elements are appended to the list, not replaced; the method reports success even
            // when there are no element rows.
            foreach (DataRow drItem in ModellerUtilities.Database.GetData(Select.SELECT_NAMED_PERIOD_ELEMENTS, this._Pk.ToString()).Rows)
            {
                namedPeriodElement npe = new namedPeriodElement(drItem);
                this._Elements.Add(npe);
            }
            return true;
        }

        private void WriteToGrid(System.Windows.Forms.DataGridView dgv)
        {
            dgv.Rows.Clear();
            foreach (namedPeriodElement npe in this._Elements)
            {
                DataGridViewRow row = new DataGridViewRow();
                dgv.Rows.Add(row);
                // In a grid that keeps its trailing new row, the added row lands second from the
                // end, hence Count - 2.
                int n = dgv.Rows.Count - 2;
                // Times are stored as OLE Automation date numbers and shown in the grid as
                // DateTime values.
                dgv.Rows[n].Cells[EmbeddedStringLoader.GetString(942302410)].Value = DateTime.FromOADate(npe.startTime);
                dgv.Rows[n].Cells[EmbeddedStringLoader.GetString(942345839)].Value = DateTime.FromOADate(npe.endTime);
                // Day cells are only ever set to true; after the clear above, the cells of the
                // other days stay empty.
                if (npe.monday)
                {
                    dgv.Rows[n].Cells[EmbeddedStringLoader.GetString(942345740)].Value = true;
                }
                if (npe.tuesday)
                {
                    dgv.Rows[n].Cells[EmbeddedStringLoader.GetString(942345756)].Value = true;
                }
                if (npe.wednesday)
                {
                    dgv.Rows[n].Cells[EmbeddedStringLoader.GetString(942345773)].Value = true;
                }
                if (npe.thursday)
                {
                    dgv.Rows[n].Cells[EmbeddedStringLoader.GetString(942345784)].Value = true;
                }
                if (npe.friday)
                {
                    dgv.Rows[n].Cells[EmbeddedStringLoader.GetString(942346186)].Value = true;
                }
                if (npe.saturday)
                {
                    dgv.Rows[n].Cells[EmbeddedStringLoader.GetString(942346202)].Value = true;
                }
                if (npe.sunday)
                {
                    dgv.Rows[n].Cells[EmbeddedStringLoader.GetString(942346228)].Value = true;
                }
                // -1 marks an unset date part and leaves its cell empty; months are shown by name
                // rather than by number.
                if (npe.fromDay != -1)
                {
                    dgv.Rows[n].Cells[EmbeddedStringLoader.GetString(942342154)].Value = npe.fromDay.ToString();
                }
                if (npe.fromMonth != -1)
                {
                    dgv.Rows[n].Cells[EmbeddedStringLoader.GetString(942342500)].Value = ModellerUtilities.GetMonthName(npe.fromMonth);
                }
                if (npe.fromYear != -1)
                {
                    dgv.Rows[n].Cells[EmbeddedStringLoader.GetString(942342428)].Value = npe.fromYear.ToString();
                }
                if (npe.toDay != -1)
                {
                    dgv.Rows[n].Cells[EmbeddedStringLoader.GetString(942342868)].Value = npe.toDay.ToString();
                }
                if (npe.toMonth != -1)
                {
                    dgv.Rows[n].Cells[EmbeddedStringLoader.GetString(942342906)].Value = ModellerUtilities.GetMonthName(npe.toMonth);
                }
                if (npe.toYear != -1)
                {
                    dgv.Rows[n].Cells[EmbeddedStringLoader.GetString(942342836)].Value = npe.toYear.ToString();
                }
            }
        }

        private bool ReadFromGrid(System.Windows.Forms.DataGridView dgv)
        {
            // Rebuilds the list from scratch; rows with no value in the tested cell are skipped.
            this._Elements.Clear();
            foreach (DataGridViewRow row in dgv.Rows)
            {
                if ((row.Cells[EmbeddedStringLoader.GetString(942345800)].Value != null))
                {
                    namedPeriodElement npe = new namedPeriodElement();

                    if (npe.loadFromGridRow(row))
                    {
                        this._Elements.Add(npe);
                    }
                    else
                    {
                        // The first row that loadFromGridRow rejects stops the read and returns
                        // false, leaving the elements read so far in the list.
                        return false;
                    }
                }
            }
            // A grid with no usable rows warns the user and counts as a failure.
            if (this._Elements.Count == 0)
            {
                ModellerUtilities.ShowMessage(EmbeddedStringLoader.GetString(942302426), MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
                return false;
            }
            else
            {
                return true;
            }
        }
        public bool InsertIntoDatabase()
        {
            // A failed name insert returns -1, and then no elements are written. A failed element
            // insert stops the loop, leaving the name and the earlier elements in the database.
            this._Pk = ModellerUtilities.Database.InsertNamedPeriodName(this._Name, this._Comment);
            if ((!(this._Pk == -1)) && (InsertElements()))
            {
                return true;
            }
            else
            {
                return false;
            }
        }


        private bool InsertElements()
        {
            foreach (namedPeriodElement npe in this._Elements)
            {
                if (!(ModellerUtilities.Database.InsertNamedPeriodElement(this._Pk, npe.startTime, npe.endTime, npe.Days, npe.fromDay, npe.fromMonth, npe.fromYear, npe.toDay, npe.toMonth, npe.toYear)))
                {
                    return false;
                }
            }
            return true;
        }

        public bool loadFromGrid(System.Windows.Forms.DataGridView dgv)
        {
            return ReadFromGrid(dgv);
        }

        public string Name
        {
            get
            {
                return this._Name;
            }
            set
            {
                this._Name = value;
            }
        }
        public string Comment
        {
            get
            {
                return this._Comment;
            }
            set
            {
                this._Comment = value;
            }
        }

        /// <summary>
        /// Returns the list itself, so callers' changes affect what InsertIntoDatabase writes.
        /// </summary>
        public List<namedPeriodElement> elements
        {
            get
            {
                return this._Elements;
            }
        }

    }
}
