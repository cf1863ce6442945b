/*
 * Dialog that maps a vehicle class to a routing expression through the shared RcDb. The
 * constructor fills the routing combo from RcDb's expressions, and the vehicle combo with a
 * sentinel entry followed by the DbGeneric vehicle type names. On OK, the chosen name is resolved
 * back to an id using the cached table, and the pair is inserted. A failed insert shows a warning
 * and keeps the dialog open.
 */
using System;
using System.Data;
using System.Windows;
using Talbenor.WorkloadModeller.Database;

namespace Talbenor.WorkloadModeller.UserInterface;

public partial class WindowRcdAddVehicleClass : Window
{
		private RcDb rcDB;
		private DbGeneric dbGeneric;
		/// <summary>
		/// Kept after construction so the OK handler can turn the selected name back into its id
		/// without querying again.
		/// </summary>
		private DataTable vehicleTypes;
		public WindowRcdAddVehicleClass()
		{
			InitializeComponent();
			Application.Current.Properties[ResourceStrings2.bu(1811818015)] = this;
			rcDB = (RcDb)Application.Current.Properties[ResourceStrings2.bu(1811817805)];
			dbGeneric = (DbGeneric)Application.Current.Properties[ResourceStrings2.bu(1811818441)];
			vehicleTypes = dbGeneric.GetData(Select.ULVehicleTypes);
			routingComboBox.ItemsSource = rcDB.GetRoutingExpressions(true).DefaultView;
			// Sentinel entry placed first; choosing it maps to id -1.
			vehicleClassComboBox.Items.Add(ResourceStrings2.bu(1811811686));
			for (int i = 0; i < vehicleTypes.Rows.Count; i++)
			{
				vehicleClassComboBox.Items.Add(vehicleTypes.Rows[i][ResourceStrings2.bu(1811811694)].ToString());
			}
		}
		private void btnOK_Click(object sender, RoutedEventArgs e)
		{
			string vehicleClassName = vehicleClassComboBox.SelectedValue.ToString();
			// Stays -1 when the sentinel is chosen or when no row's name matches.
			int vehicleClassId = -1;
			if (vehicleClassName != ResourceStrings2.bu(1811811686))
			{
				for (int i = 0; i < vehicleTypes.Rows.Count; i++)
				{
					// With duplicate names, the first matching row supplies the id.
					if (vehicleClassName == vehicleTypes.Rows[i][ResourceStrings2.bu(1811811694)].ToString())
					{
						vehicleClassId = Convert.ToInt32(vehicleTypes.Rows[i][ResourceStrings2.bu(1811811485)]);
						break;
					}
				}
			}
			// Convert.ToInt32 returns 0 for a null selection.
			int expressionID = Convert.ToInt32(routingComboBox.SelectedValue);
			if (!rcDB.InsertRoutingVehicleMapping(vehicleClassId, expressionID))
			{
				AppHelpers.ShowMessage(ResourceStrings2.bu(1811811510), MessageBoxButton.OK, MessageBoxImage.Exclamation);
				return;
			}
			DialogResult = true;
			Close();
		}
}
