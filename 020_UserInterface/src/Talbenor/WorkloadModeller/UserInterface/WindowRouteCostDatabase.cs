/*
 * Host window that registers itself in application properties and shows PageRcdAction in its
 * content frame.
 */
using System.Windows;

namespace Talbenor.WorkloadModeller.UserInterface;

public partial class WindowRouteCostDatabase : Window
{
		public WindowRouteCostDatabase()
		{
			InitializeComponent();
			Application.Current.Properties[ResourceStrings2.bu(1811818015)] = this;
			contentFrame.Navigate(new PageRcdAction());
		}
}
