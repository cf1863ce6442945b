/*
 * Window that shows the supplied text in a text box under the supplied title.
 */
using System.Windows;

namespace Talbenor.WorkloadModeller.UserInterface;

public partial class WindowTextBox : Window
{
		public WindowTextBox(string Title, string Text)
		{
			InitializeComponent();
			base.Title = Title;
			ContentTextBox.Text = Text;
			// A null, empty or whitespace title centres the text both ways; otherwise alignment is
			// left as set.
			if (string.IsNullOrWhiteSpace(Title))
			{
				ContentTextBox.HorizontalContentAlignment = HorizontalAlignment.Center;
				ContentTextBox.VerticalContentAlignment = VerticalAlignment.Center;
			}
		}
}
