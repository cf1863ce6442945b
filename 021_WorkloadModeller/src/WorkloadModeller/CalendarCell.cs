using System;
using System.Windows.Forms;
using System.Globalization;

namespace WorkloadModeller
{
    /// <summary>
    /// Grid cell that edits its value through DataGridViewTimeEditor while displaying it with a
    /// fixed format.
    /// </summary>
    public class CalendarCell : DataGridViewTextBoxCell
    {
        public CalendarCell()
            : base()
        {
            this.Style.Format = EmbeddedStringLoader.GetString(942361871);
        }

        public override void InitializeEditingControl(int rowIndex, object
            initialFormattedValue, DataGridViewCellStyle dataGridViewCellStyle)
        {
            // Set the value of the editing control to the current cell value.
            base.InitializeEditingControl(rowIndex, initialFormattedValue,
                dataGridViewCellStyle);
            DataGridViewTimeEditor ctl = (DataGridViewTimeEditor)DataGridView.EditingControl;

            // Null or DBNull leaves the editor at its own current value rather than failing
            // conversion.
            if (this.Value != DBNull.Value && this.Value != null)
            {
                // An eight-character value is parsed with an exact invariant-culture pattern;
                // anything else goes through Convert.ToDateTime, which uses the current culture
                // and throws on unparseable text.
                if (this.Value.ToString().Length == 8) //assume yyyymmdd
                {
                    ctl.Value = DateTime.ParseExact(this.Value.ToString(), EmbeddedStringLoader.GetString(942361903), CultureInfo.InvariantCulture);
                }
                else
                {
                    ctl.Value = Convert.ToDateTime(this.Value);
                }
            }
        }

        public override Type EditType
        {
            get
            {
                // Return the type of the editing control that CalendarCell uses.
                return typeof(DataGridViewTimeEditor);
            }
        }

        public override Type ValueType
        {
            get
            {
                // Return the type of the value that CalendarCell contains.
                return typeof(DateTime);
            }
        }
    }
}
