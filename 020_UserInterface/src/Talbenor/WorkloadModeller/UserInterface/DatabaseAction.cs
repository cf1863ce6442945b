namespace Talbenor.WorkloadModeller.UserInterface;

/// <summary>
/// None marks the absence of any database action.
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
	None
}
