/*
 * A menu entry for the pre-planning constraints tool; the given id and menu labels supply its ID
 * and caption.
 */
using Talbenor.WML.FindIT.Labels.SerializableLabels;
using Talbenor.Web.UI.Controls.Menu;

namespace Talbenor.WML.FindIT.Controls
{
    public class PrePlanningConstraintsMenuItem : MenuItem
    {
        public PrePlanningConstraintsMenuItem()
        {

        }

        public PrePlanningConstraintsMenuItem(string id, MenuItemLabels labels) 
        {
            this.ID = id;
            this.Text = labels.MenuButtonText;
        }
    }
}
