namespace Talbenor.WorkloadModeller.UserInterface;

/// <summary>
/// None marks the absence of any database action. The last four are the names the add-in uses.
/// </summary>
public enum DatabaseAction
{
	Open,
	New,
	Rcd_OpenExisting,
	Rcd_OpenExisting2nd,
	Rcd_CreateNew,
	SelectNetwork,
	Csv_AverageSpeeds,
	None,
	CREATE_DATABASE = New,
	UPDATE_DATABASE = Open,
	SelectPrimary = Rcd_OpenExisting,
	SelectSecondary = Rcd_OpenExisting2nd
}
