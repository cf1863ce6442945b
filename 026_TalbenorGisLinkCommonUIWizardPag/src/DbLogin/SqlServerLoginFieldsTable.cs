/*
 * Extends the base login fields table with a database label and a wrapping optional-information
 * label, each given its text, anchoring and automatic sizing. AddRows grows the row count and adds
 * one default RowStyle per new row.
 */
using System.Drawing;
using System.Windows.Forms;

namespace Talbenor.GisLink.Common.UI.WizardPageControls.DbLogin
{
    public class SqlServerLoginFieldsTable : DbLoginFieldsTable
    {
        #region controls
        public Label DatabaseLabel;
        public Label IntegratedAuthLabel;
        public Label SqlServerAuthLabel;
        public Label OptionalInfoLabel;
        #endregion

        public SqlServerLoginFieldsTable(string name, string databaseLabelText, string serverLabelText, string usernameLabelText, string passwordLabelText, string optionalInfoLabel) : base(name, serverLabelText, usernameLabelText, passwordLabelText)
        {
            this.DatabaseLabel = new Label();
            this.DatabaseLabel.Anchor = AnchorStyles.Right;
            this.DatabaseLabel.AutoSize = true;
            this.DatabaseLabel.Name = "DatabaseName_Label";
            this.DatabaseLabel.Text = databaseLabelText;

            this.OptionalInfoLabel = new Label();
            this.OptionalInfoLabel.Anchor = AnchorStyles.Left;
            this.OptionalInfoLabel.AutoSize = true;
            this.OptionalInfoLabel.Name = "OptionalInfoLabel";
            this.OptionalInfoLabel.Text = optionalInfoLabel;
            // A maximum height of 0 means no height limit, so the label wraps at this width and
            // grows downward. The width is read once, at construction time.
            this.OptionalInfoLabel.MaximumSize = new System.Drawing.Size(this.Width + 50, 0);
            this.OptionalInfoLabel.Padding = new Padding(5);
        }

        public void AddRows(int numberOfRows)
        {
            // The rows are added on top of the count the base table already has. For example, a
            // base count of 3 followed by AddRows(5) gives 8 rows and 5 new row styles.
            this.RowCount += numberOfRows;

            for (int i = 0; i < numberOfRows; i++)
            {
                this.RowStyles.Add(new RowStyle());
            }
        }
    }
}
