/*
 * Holds one point's easting, northing and address lines, built from a grid row whose first two
 * cells are the coordinates and whose other cells are the address.
 */
using System;
using System.Collections.Generic;
using System.Windows.Forms;
using System.Text;

namespace Talbenor.RoutesToSchool
{
    public class ClassAddressPoint
    {
        private double xpos;
        public double Easting
        {
            get { return xpos; }
            set { xpos = value; }
        }
        private double ypos;
        public double Northing
        {
            get { return ypos; }
            set { ypos = value; }
        }
        private List<string> address = new List<string>();
        public List<string> AddressLines
        {
            get { return address; }
            set { address = value; }
        }

        /// <summary>
        /// A line break is added only once the builder has text, so leading empty lines vanish:
        /// ["", "1 High St"] gives "1 High St", and an empty list gives an empty string.
        /// </summary>
        public string Address
        {
            get {
                StringBuilder sbAddress = new StringBuilder();
                foreach (string adline in address)
                {
                    if (sbAddress.Length > 0)
                    {
                        sbAddress.Append(Environment.NewLine);
                    }
                    sbAddress.Append(adline);
                }

                return sbAddress.ToString();

            }
        }
        public ClassAddressPoint()
        {
        }

        public ClassAddressPoint(DataGridViewRow dgvr)
        {
            // A null cell converts to 0, while non-numeric text throws.
            xpos = Convert.ToDouble(dgvr.Cells[0].Value);
            ypos = Convert.ToDouble(dgvr.Cells[1].Value);
            for (int i = 2; i < dgvr.Cells.Count; i++)
            {
                // Every cell from index 2 on must hold a value, since ToString is called on it
                // directly.
                this.address.Add(dgvr.Cells[i].Value.ToString());
            }
        }
    }
}
