using System.Windows.Forms;
using System.Drawing;

namespace Talbenor.GisLink.Common.UI.WizardPageControls.DbLogin
{
    /// <summary>
    /// Two-column grid: labels in column 0, inputs in column 1; rows are server, user, password,
    /// test button, save option.
    /// </summary>
    public class DbLoginFieldsTable : TableLayoutPanel
    {
        public Label serverLabel;
        public Label userLabel;
        public Label passwordLabel;

        public DbLoginFieldsTable(string name) : base()
        {
            Dock = System.Windows.Forms.DockStyle.Fill;
            Name = name;
            AutoSize = true;
            AutoSizeMode = AutoSizeMode.GrowAndShrink;
            
            // make 2 columns
            ColumnCount = 2;
            // default, wrap content
            ColumnStyles.Add(new ColumnStyle());
            // default, wrap content
            ColumnStyles.Add(new ColumnStyle());
            // Five rows are used but only four styles are added; the last row falls back to the
            // panel's default sizing.
            RowCount = 5;
            // sets the standard row styles
            for (var i = 0; i < RowCount - 1; i++) {
                RowStyles.Add(new RowStyle());            
            }
            serverLabel = new Label();
            serverLabel.Anchor = AnchorStyles.Right;
            serverLabel.AutoSize = true;
            serverLabel.Name = "ServerName_Label";
            // Size values are starting hints only, since AutoSize recomputes them from the text.
            serverLabel.Size = new Size(42, 15);            
            serverLabel.Text = "Server:";
            userLabel = new Label();
            userLabel.Anchor = AnchorStyles.Right;
            userLabel.AutoSize = true;
            userLabel.Name = "UserName_Label";
            userLabel.Size = new Size(60, 15);            
            userLabel.Text = "Username:";
            passwordLabel = new Label();
            passwordLabel.Anchor = AnchorStyles.Right;
            passwordLabel.AutoSize = true;
            passwordLabel.Name = "Password_Label";
            passwordLabel.Size = new Size(63, 15);           
            passwordLabel.Text = "Password:";
            Controls.Add(serverLabel, 0, 0);
            Controls.Add(userLabel, 0, 1);
            Controls.Add(passwordLabel, 0, 2);
        }

        public DbLoginFieldsTable(string name, string serverLabelText, string usernameLabelText, string passwordLabelText) : this(name)
        {
            serverLabel.Text = serverLabelText;
            userLabel.Text = usernameLabelText;
            passwordLabel.Text = passwordLabelText;
        }

        public void AddServerChoiceControl(Control ctl)
        {
            Controls.Add(ctl, 1, 0);
        }

        public void AddUsernameChoiceControl(Control ctl)
        {
            Controls.Add(ctl, 1, 1);
        }

        public void AddPasswordChoiceControl(Control ctl)
        {
            Controls.Add(ctl, 1, 2);
        }

        /// <summary>
        /// The save option goes in row 4, below the test button in row 3, whatever order they are
        /// added in.
        /// </summary>
        public void AddDetailPersistenceControl(Control ctl)
        {
            Controls.Add(ctl, 1, 4);
        }

        public void AddTestControl(Control ctl)
        {
            Controls.Add(ctl, 1, 3);
        }
    }
}
