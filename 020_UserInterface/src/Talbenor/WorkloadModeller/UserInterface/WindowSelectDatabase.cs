/*
 * Window that records the requested database action in application properties and takes its title
 * from that action. It then registers itself and shows PageSelectDatabaseType in its frame.
 */
using System.Windows;

namespace Talbenor.WorkloadModeller.UserInterface;

public partial class WindowSelectDatabase : Window
{
		public WindowSelectDatabase(DatabaseAction DatabaseAction)
		{
			InitializeComponent();
			// Stored before the page is created at the end of the constructor.
			Application.Current.Properties[ResourceStrings2.bu(1811818295)] = DatabaseAction;
			if (DatabaseAction == DatabaseAction.New)
			{
				// CREATE_DATABASE also lands here, since it aliases New.
				Title = ResourceStrings2.bu(1811811223);
			}
			else if (DatabaseAction == DatabaseAction.Rcd_OpenExisting || DatabaseAction == DatabaseAction.Rcd_OpenExisting2nd)
			{
				Title = ResourceStrings2.bu(1811817251);
			}
			else
			{
				// Open, SelectNetwork, Csv_AverageSpeeds and None get this title.
				Title = ResourceStrings2.bu(1811817428);
			}
			Application.Current.Properties[ResourceStrings2.bu(1811818015)] = this;
			contentFrame.Navigate(new PageSelectDatabaseType());
		}
}
