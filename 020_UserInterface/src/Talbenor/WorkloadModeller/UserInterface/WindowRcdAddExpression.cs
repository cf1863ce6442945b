/*
 * Dialog that inserts a routing expression, built from its name and expression text boxes, into
 * the shared RcDb. A failed insert shows a warning and leaves the dialog open.
 */
using System.Windows;
using Talbenor.WorkloadModeller.Database;

namespace Talbenor.WorkloadModeller.UserInterface;

public partial class WindowRcdAddExpression : Window
{
		public WindowRcdAddExpression()
		{
			InitializeComponent();
			// Registers this window in shared application properties, replacing any value already
			// stored under that key.
			Application.Current.Properties[ResourceStrings2.bu(1811818015)] = this;
		}
		private void btnOK_Click(object sender, RoutedEventArgs e)
		{
			if (!((RcDb)Application.Current.Properties[ResourceStrings2.bu(1811817805)]).InsertRoutingExpression(RoutingNameTextBox.Text, ExpressionTextBox.Text))
			{
				AppHelpers.ShowMessage(ResourceStrings2.bu(1811811815), MessageBoxButton.OK, MessageBoxImage.Exclamation);
				return;
			}
			DialogResult = true;
			Close();
		}
}
