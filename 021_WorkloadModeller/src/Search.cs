/*
 * Chooses which vehicle answers an incident in a workload model. AssignRoutes builds a candidate
 * list of locations for one vehicle class, using BuildCandidateRanking or BuildRouteCandidates
 * according to RouteMode. In one mode it re-prices the candidates through the route database, then
 * it drops failed routes, sorts the list and may empty it against a shift-length limit.
 * TryAssignVehicle works out the classes to search and tries, in turn, a prioritised vehicle, the
 * best candidate or a per-class pick, standby cover, a read-only fallback and finally
 * FindNearestUnit, logging the incident when all of these fail. TryGetBestCandidate is the shared
 * way to pick the cheapest candidate, and FindNextVehicle finds the soonest vehicle of one class.
 * All of these read static settings such as RouteMode, UseFixedCount, LimitEnabled, LimitFactor
 * and UseCostWithLoad, and every name and mode match uses SearchTextCompare.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Globalization;
using System.Linq;
using System.Text;
using System.Windows.Forms;
using System.Drawing;
using Talbenor.SIS.GisLink.Library;

using Talbenor.WorkloadModeller.Database;
using Talbenor.WorkloadModeller.UserInterface;
using WorkloadModeller;

static partial class AppUtilities
{
	/// <summary>
	/// Every name and mode comparison in the class uses these options, so two strings that differ
	/// only in case, kana type or character width count as equal under the current culture.
	/// </summary>
	private const CompareOptions SearchTextCompare = CompareOptions.IgnoreCase | CompareOptions.IgnoreKanaType | CompareOptions.IgnoreWidth;

	/// <summary>
	/// Builds the candidate list for an incident and prices each candidate according to the route mode.
	/// </summary>
	private static void AssignRoutes(
	System.Collections.Generic.List<Allocation> clAvailableResources,
	List<Incident> clResources,
	int incidentId,
	double incidentEasting,
	double incidentNorthing,
	int numberOfVehicles,
	int vehicleClass,
	double incidentTime,
	List<Candidate> resultsList)
	{
		// With UseFixedCount the search stops after numberOfVehicles candidates; otherwise the
		// limit is the number of available allocations, e.g. 12 allocations allow up to 12
		// candidates whatever numberOfVehicles says.
		int iAvailableResourcesCount = numberOfVehicles; //Number of vehicles to find

		if (!UseFixedCount)
		{
			iAvailableResourcesCount = clAvailableResources.Count;
		}

		// The caller's list is emptied first, so nothing left over from an earlier search can
		// reach the result.
		resultsList.Clear();
		// A null RouteMode becomes empty, which matches none of the stored mode strings and leads
		// to the error message.
		string searchType = RouteMode ?? string.Empty;
		// Two of the mode strings share the ranking builder and the third uses the distance-table
		// builder; any other value shows an error and leaves the list empty, so every later step
		// is skipped.
		if (string.Compare(searchType, EmbeddedStringLoader.GetString(942377532), CultureInfo.CurrentCulture, SearchTextCompare) == 0 ||
			string.Compare(searchType, EmbeddedStringLoader.GetString(942362173), CultureInfo.CurrentCulture, SearchTextCompare) == 0)
		{
			BuildCandidateRanking(clAvailableResources, clResources, incidentEasting, incidentNorthing, iAvailableResourcesCount, vehicleClass, incidentTime, resultsList);
		}
		else if (string.Compare(searchType, EmbeddedStringLoader.GetString(942362294), CultureInfo.CurrentCulture, SearchTextCompare) == 0)
		{
			BuildRouteCandidates(clAvailableResources, clResources, incidentEasting, incidentNorthing, iAvailableResourcesCount, vehicleClass, incidentTime, resultsList);
		}
		else
		{
			ModellerUtilities.ShowMessage(EmbeddedStringLoader.GetString(942297479), MessageBoxButtons.OK, MessageBoxIcon.Hand);
		}

		string shiftVehicleId = string.Empty;
		if (resultsList.Count > 0)
		{
			List<string> failedRoutes = new List<string>();
			int resultCount = resultsList.Count;
			// Only one of the three modes is re-priced here: its cost from the route database
			// replaces MinimumValue. The builders' own costs stand for the other two modes.
			for (int iResult = 0; iResult < resultCount; iResult++)
			{
				Candidate cResults = resultsList[iResult];
				searchType = RouteMode ?? string.Empty;
				if (string.Compare(searchType, EmbeddedStringLoader.GetString(942377532), CultureInfo.CurrentCulture, SearchTextCompare) != 0 &&
					string.Compare(searchType, EmbeddedStringLoader.GetString(942362294), CultureInfo.CurrentCulture, SearchTextCompare) != 0)
				{
					if (string.Compare(searchType, EmbeddedStringLoader.GetString(942362173), CultureInfo.CurrentCulture, SearchTextCompare) == 0)
					{
						// GetRouteCost writes the route distance straight into StepValue through
						// the out parameter; a negative cost marks a route that could not be
						// found, and its id is kept for removal.
						cResults.MinimumValue = primaryDatabase.GetRouteCost(cResults.TitleText, incidentId.ToString(), GetIncidentCount(vehicleClass), incidentTime, out cResults.StepValue);
						if (cResults.MinimumValue < 0)
						{
							failedRoutes.Add(cResults.TitleText);
						}
						// Storing the local back at its index keeps the new cost in the list even
						// when Candidate is a value type whose local is a copy.
						resultsList[iResult] = cResults;
					}
					else
					{
						ModellerUtilities.ShowMessage(EmbeddedStringLoader.GetString(942297479), MessageBoxButtons.OK, MessageBoxIcon.Hand);
					}
				}
			}

			// Removal waits until the pricing loop is done so the indexed loop's count stays
			// valid; the break ends the inner foreach before the changed list is enumerated again,
			// and each failed id removes only its first match.
			foreach (string failedId in failedRoutes)
			{
				foreach (Candidate candidate in resultsList)
				{
					if (string.Compare(candidate.TitleText ?? string.Empty, failedId ?? string.Empty, CultureInfo.CurrentCulture, SearchTextCompare) == 0)
					{
						resultsList.Remove(candidate);
						break;
					}
				}
			}

			// Callers that read the list in order see it ranked by CompareCandidates.
			resultsList.Sort(CompareCandidates);

			// For a positive class, if FindResourceForShiftTime returns a vehicle and that
			// vehicle's shift has a positive duration, the whole list is dropped when the best
			// cost exceeds LimitFactor times that duration. For example, a factor of 0.5 and a
			// duration of 8 clear the list at a best cost of 5 but keep it at 3.9. If no candidate
			// has a non-negative cost, bestCost stays 0 and the list is kept.
			if (vehicleClass > 0)
			{
				double shiftValue = 0;
				shiftVehicleId = FindResourceForShiftTime(clResources, vehicleClass, incidentTime, ref shiftValue);
				if (!string.IsNullOrEmpty(shiftVehicleId))
				{
					double shiftDuration = GetShiftDuration(clResources, shiftVehicleId);
					if (shiftDuration > 0)
					{
						string bestId = string.Empty;
						string bestText = string.Empty;
						double bestCost = 0;
						double bestStep = 0;
						TryGetBestCandidate(resultsList, ref bestId, ref bestCost, ref bestText, ref bestStep);
						if (LimitEnabled && shiftDuration > 0 && bestCost > LimitFactor * shiftDuration)
						{
							resultsList.Clear();
						}
					}
				}
			}
		}

		if (resultsList.Count > 0)
		{
			// Walking backwards lets Remove drop entries without skipping the next one; this pass
			// removes any negative-cost candidate still present, including ones that came from the
			// builders with negative costs.
			for (int iResult = resultsList.Count - 1; iResult >= 0; iResult--)
			{
				Candidate result = resultsList[iResult];
				if (result.MinimumValue < 0)
				{
					resultsList.Remove(result);
				}
			}
		}
	}


	/// <summary>
	/// Builds candidates from the distance table, sorted by the stored sort expression.
	/// </summary>
	private static void BuildRouteCandidates(
		System.Collections.Generic.List<Allocation> clAvailableResources,
		List<Incident> clResources,
		double incidentEasting,
		double incidentNorthing,
		int numberOfVehicles,
		int vehicleClass,
		double incidentTime,
		List<Candidate> resultsList)
	{
		// The count limit follows the same rule as in AssignRoutes: fixed numberOfVehicles, or the
		// number of available allocations.
		int searchCount = numberOfVehicles;
		if (!UseFixedCount)
		{
			searchCount = clAvailableResources.Count;
		}
		int counter = 0;

		// Column 0 of each row is read as the resource id and column 1 as the route time; the view
		// orders the rows by the stored sort expression before they are walked, so the first
		// accepted rows are the ones that come first in that order.
		DataTable results = BuildDistanceTable(LayerId, incidentEasting, incidentNorthing, string.Empty, vehicleClass);
		int rows = results.Rows.Count;
		if (rows > 0)
		{
			DataView dView = new DataView(results);
			dView.Sort = EmbeddedStringLoader.GetString(942297529);
			// counter counts candidates added, not rows read, so rows rejected by the class checks
			// do not use up the search count; the loop ends at searchCount or when the rows run
			// out.
			for (int counter1 = 0; counter1 < rows; counter1++)
			{
				if (counter == searchCount)
				{
					break;
				}

				string resourceId = Convert.ToString(dView[counter1].Row[0]);
				double routeTime = System.Convert.ToDouble(dView[counter1].Row[1]);
				double easting = 0, northing = 0, avlUpdateBuffer = 0;
				TryGetPosition(resourceId, ref easting, ref northing, ref avlUpdateBuffer);

				string teamEngine = string.Empty;
				double returnTime = 0;
				bool addCandidate = false;
				// Class zero accepts every row with the table's route time. A positive class needs
				// TryAssignResource to find a vehicle of that class here, and then uses the scaled
				// straight-line time with that class's turnout time. A negative class uses its
				// absolute value and accepts while the unit count is under the slot value, e.g. 2
				// units against 3 slots is accepted and 3 against 3 is not.
				if (vehicleClass == 0)
				{
					addCandidate = true;
				}
				if (vehicleClass > 0 && TryAssignResource(clResources, vehicleClass, resourceId, incidentTime, ref teamEngine, ref returnTime))
				{
					routeTime = ModellerUtilities.DistanceScaled(incidentEasting, incidentNorthing, easting, northing, GetTurnoutTime(clResources, vehicleClass));
					addCandidate = true;
				}
				if (vehicleClass < 0 && CountUnitsInState(clResources, resourceId, vehicleClass * -1, false) < LookupSlotValue(resourceId, vehicleClass * -1))
				{
					routeTime = ModellerUtilities.DistanceScaled(incidentEasting, incidentNorthing, easting, northing, GetTurnoutTime(clResources, vehicleClass * -1));
					addCandidate = true;
				}
				if (addCandidate)
				{
					Candidate candidate = new Candidate();
					candidate.TitleText = resourceId;
					candidate.MinimumValue = routeTime;
					// UnitText is only filled in the positive-class case, where TryAssignResource
					// supplies the vehicle; otherwise it stays empty.
					candidate.UnitText = teamEngine;
					// StepValue holds the unscaled 2D distance from incident to resource, while
					// MinimumValue holds the time used as the cost.
					candidate.StepValue = ModellerUtilities.Distance2D(incidentEasting, incidentNorthing, easting, northing);
					resultsList.Add(candidate);
					counter++;
				}
			}
		}
	}


	/// <summary>
	/// Copies Amount and Weight from the first entry whose Caption matches name; when nothing
	/// matches, the ref arguments keep the values the caller passed in.
	/// </summary>
	private static void GetZoneCoordinates(string name, ref double amount, ref double weight)
	{
		foreach (Allocation allocation in Entries)
		{
			if (string.Compare(allocation.Caption ?? string.Empty, name ?? string.Empty, CultureInfo.CurrentCulture, SearchTextCompare) == 0)
			{
				amount = allocation.Amount;
				weight = allocation.Weight;
				return;
			}
		}
	}

	/// <summary>
	/// Returns the first entry whose Caption matches name, or default(Allocation) when none does,
	/// so a missing name is not reported here.
	/// </summary>
	private static Allocation FindZone(string name)
	{
		foreach (Allocation allocation in Entries)
		{
			if (string.Compare(allocation.Caption ?? string.Empty, name ?? string.Empty, CultureInfo.CurrentCulture, SearchTextCompare) == 0)
			{
				return allocation;
			}
		}
		return default(Allocation);
	}

	/// <summary>
	/// Finds the cheapest candidate with a non-negative cost
	/// </summary>
	private static bool TryGetBestCandidate(List<Candidate> candidates, ref string bestId, ref double bestCost, ref string bestText, ref double bestStep)
	{
		bool found = false;
		// Starting at 1,000,000 means a candidate whose compared value is at or above that bound
		// is never chosen.
		double lowest = 1000000;
		bool hasBest = false;
		string id = string.Empty;
		double cost = 0;
		string text = string.Empty;
		double step = 0;
		foreach (Candidate candidate in candidates)
		{
			double value = candidate.MinimumValue;
			// With UseCostWithLoad the comparison adds MaximumValue, but the cost handed back is
			// still MinimumValue alone; e.g. candidates 5+4 and 7+0 pick the second and return a
			// cost of 7.
			if (UseCostWithLoad)
			{
				value = candidate.MinimumValue + candidate.MaximumValue;
			}
			// Negative costs are skipped whatever the load, and the strict comparison makes a tie
			// keep the earlier candidate.
			if (value < lowest && candidate.MinimumValue >= 0)
			{
				lowest = value;
				cost = candidate.MinimumValue;
				id = candidate.TitleText;
				text = candidate.UnitText;
				step = candidate.StepValue;
				hasBest = true;
			}
		}
		// When nothing qualifies the ref arguments are left as the caller set them and false is
		// returned.
		if (hasBest)
		{
			found = true;
			bestId = id;
			bestCost = cost;
			bestText = text;
			bestStep = step;
		}
		return found;
	}

	/// <summary>
	/// Writes the vehicle class, shift and base of every record to the parameters table
	/// </summary>
	private static void SaveShiftParameters(string tableName)
	{
		// Writes one parameter row for each entry in Records inside a single transaction; every
		// update is attempted even after one fails, and the batch is committed only if all
		// succeed, otherwise rolled back.
		string prefixedName = ModellerUtilities.Database.PrefixedTableName(TableType.MR_Parameters, tableName);
		ModellerUtilities.WriteLogRaw(EmbeddedStringLoader.GetString(942297416) + prefixedName);
		bool success = true;
		ModellerUtilities.Database.TransactionStart();
		foreach (Incident record in Records)
		{
			DbGeneric.MR_Parameters parameters = new DbGeneric.MR_Parameters { VehicleId = record.Name };
			parameters.VehicleClass = record.Id.ToString();
			// The cast truncates Size, e.g. 3.7 is stored as shift 3.
			parameters.ShiftId = (int)record.Size;
			// An empty Description leaves BaseId at the parameter object's default instead of
			// writing an empty value.
			if (!string.IsNullOrEmpty(record.Description))
			{
				parameters.BaseId = record.Description;
			}
			if (!ModellerUtilities.Database.TransactionUpdate(Update.MR_Parameters, prefixedName, parameters))
			{
				success = false;
			}
		}
		if (success)
		{
			ModellerUtilities.Database.TransactionCommit();
			return;
		}
		ModellerUtilities.Database.TransactionRollBack();
	}

	/// <summary>
	/// Prefixes id with one of two stored strings, chosen by the negative flag.
	/// </summary>
	private static string FormatSignedId(string id, bool negative)
	{
		if (negative)
		{
			return EmbeddedStringLoader.GetString(942362020) + id;
		}
		return EmbeddedStringLoader.GetString(942387381) + id;
	}

	/// <summary>
	/// Tries to dispatch a vehicle to the incident: prioritised vehicles first, then the best candidate,
	/// then standby cover, then the nearest unit. Logs the incident when nothing is found.
	/// </summary>
	private static bool TryAssignVehicle(
		List<Allocation> allocations,
		List<Incident> resources,
		long incidentId,
		double incidentEasting,
		double incidentNorthing,
		string incidentType,
		double incidentTime,
		double duration,
		int vehicleClass,
		string category,
		string responseCode,
		ModellerUtilities.ResponseRule firstRule,
		ModellerUtilities.ResponseRule secondRule,
		string priority,
		bool searchAllClasses)
	{
		// Records the last class tried in the per-class loop; at the end it decides whether the
		// nearest-unit search re-resolves its class list.
		int lastClass = vehicleClass;
		List<int> resourceShifts = new List<int>();
		// In IncidentMode the classes come from vehicleClass: a positive class is used alone, -1
		// expands the classes resolved for the incident type and category, and -2 takes every
		// IncidentClasses entry. Any other value leaves the list empty.
		if (IncidentMode)
		{
			if (vehicleClass > 0)
			{
				resourceShifts.Add(vehicleClass);
			}
			if (vehicleClass == -1)
			{
				foreach (int classId in ResolveResourceIds(incidentType, category))
				{
					if (!resourceShifts.Contains(classId))
					{
						// A resolved class is kept if it is one of IncidentClasses or if there is
						// no DeploymentRule; otherwise the rule must accept the incident and list
						// either this class or -1 among its response classes.
						if (IncidentClasses.Contains(classId))
						{
							resourceShifts.Add(classId);
						}
						else if (DeploymentRule == null)
						{
							resourceShifts.Add(classId);
						}
						else
						{
							List<int> responseClasses = new List<int>();
							// The rule reads the first row's first two field values, with the
							// incident time converted from an OLE automation date.
							DataTable incidentData = ModellerUtilities.Database.GetData(Select.IncidentFieldValues, DeploymentRule.incidentField, incidentId.ToString());
							if (DeploymentRule.incidentResponse(Convert.ToString(incidentData.Rows[0][0]), Convert.ToString(incidentData.Rows[0][1]), DateTime.FromOADate(incidentTime), responseClasses, string.Empty, incidentId)
								&& (responseClasses.Contains(classId) | responseClasses.Contains(-1)))
							{
								resourceShifts.Add(classId);
							}
						}
					}
				}
			}
			else if (vehicleClass == -2)
			{
				foreach (int classId in IncidentClasses)
				{
					if (!resourceShifts.Contains(classId))
					{
						resourceShifts.Add(classId);
					}
				}
			}
		}
		else if (GetResourceStatus(resources, vehicleClass) == 1)
		{
			resourceShifts.Add(vehicleClass);
		}
		else
		{
			resourceShifts = ResolveResourceIds(incidentType, category);
			if (resourceShifts.Count == 0)
			{
				ShowAlert(EmbeddedStringLoader.GetString(942297449) + incidentType, MessageBoxIcon.Hand);
				return false;
			}
		}

		string searchType;
		// Collects vehicles with a positive Total in the searched classes for which prioritisation
		// applies, prices each one TryAssignOotResource accepts, and dispatches the cheapest
		// within its Total's limit. Any exception in this block drops through to the normal
		// search.
		if (UsePrioritisation)
		{
			try
			{
				List<string> prioritised = new List<string>();
				foreach (Incident resource in resources)
				{
					if (resource.Total > 0 && resourceShifts.Contains(resource.Id) && Prioritisations.PrioritisationApplicable((int)resource.Total, incidentType, priority, incidentId))
					{
						prioritised.Add(resource.Name);
					}
				}
				string prioritisedId = string.Empty;
				double prioritisedValue = 1000000;
				double prioritisedCost = 0;
				double prioritisedShiftValue = 0;
				double prioritisedDistance = 0;
				foreach (string vehicleId in prioritised)
				{
					Incident vehicle = resources[FindLayerIndex(resources, vehicleId)];
					if (Prioritisations.PrioritisationApplicable((int)vehicle.Total, incidentType, priority, incidentId))
					{
						double shiftValue = 0;
						if (TryAssignOotResource(resources, vehicle.Name, incidentTime, ref shiftValue))
						{
							double routeCost = -1;
							double routeDistance = 0;
							searchType = RouteMode ?? string.Empty;
							if (string.Compare(searchType, EmbeddedStringLoader.GetString(942377532), CultureInfo.CurrentCulture, SearchTextCompare) == 0 ||
								string.Compare(searchType, EmbeddedStringLoader.GetString(942362294), CultureInfo.CurrentCulture, SearchTextCompare) == 0)
							{
								// In the two distance modes the vehicle's Length and Width serve
								// as its easting and northing and Load as the turnout argument.
								routeCost = ModellerUtilities.DistanceScaled(incidentEasting, incidentNorthing, vehicle.Length, vehicle.Width, vehicle.Load);
							}
							else if (string.Compare(searchType, EmbeddedStringLoader.GetString(942362173), CultureInfo.CurrentCulture, SearchTextCompare) == 0)
							{
								routeCost = primaryDatabase.GetRouteCost(vehicle.Description, incidentId.ToString(), GetIncidentCount(vehicle.Id), incidentTime, out routeDistance);
							}
							else
							{
								ShowAlert(EmbeddedStringLoader.GetString(942297390), MessageBoxIcon.Hand);
							}
							Allocation allocation = FindLinkByName(allocations, vehicle.Description);
							// The total adds the allocation's Score and the shift value; for
							// example route 6, score 2 and shift 1 compare as 9 with
							// UseCostWithLoad and as 6 without it. Either way the route cost alone
							// is what gets dispatched.
							double totalCost = routeCost + allocation.Score + shiftValue;
							double compareCost = routeCost;
							if (UseCostWithLoad)
							{
								compareCost = totalCost;
							}
							// A vehicle must be within the limit for its Total and strictly
							// cheaper than the best so far, which starts at 1,000,000.
							if (compareCost <= Prioritisations.PrioritisationLimit((int)vehicle.Total) && compareCost < prioritisedValue)
							{
								prioritisedValue = compareCost;
								prioritisedCost = routeCost;
								prioritisedId = vehicleId;
								prioritisedShiftValue = shiftValue;
								prioritisedDistance = routeDistance;
							}
						}
					}
				}
				if (!string.IsNullOrEmpty(prioritisedId))
				{
					Incident prioritisedVehicle = resources[FindLayerIndex(resources, prioritisedId)];
					DispatchIncident(resources, allocations, prioritisedVehicle.Name, prioritisedVehicle.Description, prioritisedCost, incidentId, incidentTime, duration, responseCode, 0, priority, incidentType, prioritisedShiftValue, incidentEasting, incidentNorthing, prioritisedVehicle.Id, prioritisedDistance);
					return true;
				}
			}
			catch (Exception)
			{
			}
		}

		// Best and fallback trackers start at 1,000,000; the fallback only ever takes vehicles
		// whose resource IsReadOnly, so it can win later when the best fails the window checks.
		string bestVehicleId = string.Empty;
		double bestCost = 1000000;
		double bestShiftValue = 0;
		string bestCandidateId = string.Empty;
		int bestClass = 0;
		double bestDelay = 0;
		double bestDistance = 0;
		int fallbackIndex = -1;
		string fallbackVehicleId = string.Empty;
		double fallbackCost = 1000000;
		string fallbackCandidateId = string.Empty;
		double fallbackShiftValue = 0;
		int fallbackClass = 0;
		double fallbackDistance = 0;
		double bestCompare = 1000000;
		double fallbackCompare = 1000000;
		double compareValue = 0;

		if (searchAllClasses)
		{
			List<Candidate> candidates = new List<Candidate>();
			// Builds candidates with class 0, so every distance row is accepted, and passes the
			// static VehicleClass as the candidate count.
			AssignRoutes(allocations, resources, (int)incidentId, incidentEasting, incidentNorthing, VehicleClass, 0, incidentTime, candidates);
			double limitMultiplier = 0;
			if (LimitEnabled)
			{
				limitMultiplier = Convert.ToDouble(DesktopBridge.GetProfileString(desktop, EmbeddedStringLoader.GetString(942359035), EmbeddedStringLoader.GetString(942358967)));
			}
			foreach (Candidate candidate in candidates)
			{
				// A candidate that is no cheaper than the best compared value so far is skipped
				// before any per-class work, and each remaining candidate with a known position is
				// tried against every searched class.
				if (candidate.MinimumValue < bestCompare)
				{
					double easting = 0;
					double northing = 0;
					double delay = 0;
					if (TryGetPosition(candidate.TitleText, ref easting, ref northing, ref delay))
					{
						foreach (int classId in resourceShifts)
						{
							string vehicleId = string.Empty;
							double shiftValue = -1;
							if (TryAssignResource(resources, classId, candidate.TitleText, incidentTime, ref vehicleId, ref shiftValue))
							{
								bool accept = true;
								double turnoutTime = GetTurnoutTime(Records, classId);
								double shiftDuration = GetDurationByShiftId(Records, Math.Abs(classId));
								double routeCost = -1;
								double routeDistance = 0;
								searchType = RouteMode ?? string.Empty;
								if (string.Compare(searchType, EmbeddedStringLoader.GetString(942377532), CultureInfo.CurrentCulture, SearchTextCompare) == 0 ||
									string.Compare(searchType, EmbeddedStringLoader.GetString(942362294), CultureInfo.CurrentCulture, SearchTextCompare) == 0)
								{
									routeCost = ModellerUtilities.DistanceScaled(incidentEasting, incidentNorthing, easting, northing, turnoutTime);
								}
								else if (string.Compare(searchType, EmbeddedStringLoader.GetString(942362173), CultureInfo.CurrentCulture, SearchTextCompare) == 0)
								{
									routeCost = primaryDatabase.GetRouteCost(candidate.TitleText, incidentId.ToString(), GetIncidentCount(classId), incidentTime, out routeDistance);
								}
								else
								{
									ShowAlert(EmbeddedStringLoader.GetString(942297390), MessageBoxIcon.Hand);
								}
								// The total adds the position delay and the shift value to the
								// route cost, e.g. 10+2+1 gives 13, which a first-rule weight of
								// 12 rejects. The shift limit uses the profile multiplier, not
								// LimitFactor.
								double totalCost = routeCost + delay + shiftValue;
								if (UseFirstLimit && totalCost > firstRule.Weight)
								{
									accept = false;
								}
								if (UseSecondLimit && totalCost > secondRule.Weight)
								{
									accept = false;
								}
								if (LimitEnabled && shiftDuration > 0 && totalCost > shiftDuration * limitMultiplier)
								{
									accept = false;
								}
								if (accept)
								{
									int resourceIndex = FindLayerIndex(resources, vehicleId);
									if (UseCostWithLoad)
									{
										compareValue = totalCost;
									}
									else
									{
										compareValue = routeCost;
									}
									// The best tracker takes any accepted vehicle, while the
									// fallback tracker, with its own compare value, takes only
									// read-only resources.
									if (compareValue < bestCompare)
									{
										bestCost = routeCost;
										bestVehicleId = vehicleId;
										bestShiftValue = shiftValue;
										bestCandidateId = candidate.TitleText;
										bestClass = classId;
										bestDelay = delay;
										bestCompare = compareValue;
										bestDistance = routeDistance;
									}
									if (compareValue < fallbackCompare && resources[resourceIndex].IsReadOnly)
									{
										fallbackVehicleId = vehicleId;
										fallbackCost = routeCost;
										fallbackShiftValue = shiftValue;
										fallbackCandidateId = candidate.TitleText;
										fallbackClass = classId;
										fallbackCompare = compareValue;
										fallbackDistance = routeDistance;
									}
								}
							}
						}
					}
				}
			}

			if (!string.IsNullOrEmpty(bestVehicleId))
			{
				// The window check uses LimitFactor times the winning class's shift duration, and
				// the vehicle must also pass CanAccompanyAllocate before it is dispatched.
				double shiftLimit = GetDurationByShiftId(Records, bestClass) * LimitFactor;
				if (IsWithinShiftWindow(incidentId, incidentTime, bestCost, bestDelay, bestShiftValue, LimitEnabled, shiftLimit, UseFirstLimit, firstRule, UseSecondLimit, secondRule, responseCode)
					&& CanAccompanyAllocate(bestVehicleId, resources, incidentId, incidentType, incidentTime, allocations, incidentEasting, incidentNorthing))
				{
					DispatchIncident(resources, allocations, bestVehicleId, bestCandidateId, bestCost, incidentId, incidentTime, duration, responseCode, 0, priority, incidentType, bestShiftValue, incidentEasting, incidentNorthing, bestClass, bestDistance);
					return true;
				}
			}

			double standbyCost = 1000000;
			string standbyCandidateId = string.Empty;
			string standbyVehicleId = string.Empty;
			double standbyShiftValue = 0;
			int standbyClass = 0;
			double standbyDistance = 0;
			// For each class, candidates are rebuilt under the negated class, which applies the
			// slot rule; if a vehicle of the class is on shift, its best candidate becomes the
			// standby when it passes both checks and is cheaper than the current standby.
			foreach (int classId in resourceShifts)
			{
				candidates.Clear();
				AssignRoutes(allocations, resources, (int)incidentId, incidentEasting, incidentNorthing, VehicleClass, -classId, incidentTime, candidates);
				if (candidates.Count > 0)
				{
					double shiftValue = 0;
					string vehicleId = FindResourceForShiftTime(resources, classId, incidentTime, ref shiftValue);
					if (!string.IsNullOrEmpty(vehicleId))
					{
						double shiftLimit = GetDurationByShiftId(Records, classId) * LimitFactor;
						string candidateId = string.Empty;
						double candidateCost = 0;
						string candidateText = string.Empty;
						double candidateDistance = 0;
						double candidateEasting = 0;
						double candidateNorthing = 0;
						double candidateDelay = 0;
						TryGetBestCandidate(candidates, ref candidateId, ref candidateCost, ref candidateText, ref candidateDistance);
						TryGetPosition(candidateId, ref candidateEasting, ref candidateNorthing, ref candidateDelay);
						if (IsWithinShiftWindow(incidentId, incidentTime, candidateCost, candidateDelay, shiftValue, LimitEnabled, shiftLimit, UseFirstLimit, firstRule, UseSecondLimit, secondRule, responseCode)
							&& CanAccompanyAllocate(vehicleId, resources, incidentId, incidentType, incidentTime, allocations, incidentEasting, incidentNorthing)
							&& candidateCost < standbyCost)
						{
							standbyCandidateId = candidateId;
							standbyCost = candidateCost;
							standbyVehicleId = vehicleId;
							standbyShiftValue = shiftValue;
							standbyClass = classId;
							standbyDistance = candidateDistance;
						}
					}
				}
			}

			if (!string.IsNullOrEmpty(standbyVehicleId))
			{
				bool useStandby = true;
				// A fallback that is cheaper beats the standby, e.g. a fallback of 7 wins over a
				// standby of 8; the standby base is relabelled before it is dispatched.
				if (!string.IsNullOrEmpty(fallbackVehicleId) && fallbackCost < standbyCost)
				{
					useStandby = false;
				}
				if (useStandby)
				{
					SetShiftLabel(ref resources, standbyVehicleId, standbyCandidateId);
					DispatchIncident(resources, allocations, standbyVehicleId, standbyCandidateId, standbyCost, incidentId, incidentTime, duration, responseCode, 0, priority, incidentType, standbyShiftValue, incidentEasting, incidentNorthing, standbyClass, standbyDistance);
					return true;
				}
			}

			if (!string.IsNullOrEmpty(fallbackVehicleId))
			{
				DispatchIncident(resources, allocations, fallbackVehicleId, fallbackCandidateId, fallbackCost, incidentId, incidentTime, duration, responseCode, 0, priority, incidentType, fallbackShiftValue, incidentEasting, incidentNorthing, fallbackClass, fallbackDistance);
				return true;
			}
			// fallbackIndex is -1 here, so the fallback dispatch after this block only applies to
			// the per-class path, and this path goes on to the nearest-unit search.
			fallbackIndex = -1;
		}
		else
		{
			// Classes are tried in list order and the first whose best candidate passes the window
			// and accompany checks is dispatched, so the order of resourceShifts sets which class
			// is preferred.
			foreach (int classId in resourceShifts)
			{
				lastClass = classId;
				GetTurnoutTime(Records, classId);
				double shiftDuration = GetDurationByShiftId(Records, Math.Abs(classId));
				List<Candidate> classCandidates = new List<Candidate>();
				AssignRoutes(allocations, resources, (int)incidentId, incidentEasting, incidentNorthing, VehicleClass, classId, incidentTime, classCandidates);
				// When no candidate of the class is within the limits, PassesLimits has emptied the
				// list and standby bases fill it. The chosen base is then relabelled with the
				// standby vehicle so it wins under that id.
				if (!PassesLimits(classCandidates, firstRule.Weight, secondRule.Weight, shiftDuration))
				{
					double standbyShiftValue = 0;
					string standbyVehicleId = FindResourceForShiftTime(resources, classId, incidentTime, ref standbyShiftValue);
					if (!string.IsNullOrEmpty(standbyVehicleId))
					{
						AssignRoutes(allocations, resources, (int)incidentId, incidentEasting, incidentNorthing, VehicleClass, -classId, incidentTime, classCandidates);
						if (PassesLimits(classCandidates, firstRule.Weight, secondRule.Weight, shiftDuration))
						{
							double candidateCost = 0;
							string candidateId = string.Empty;
							string candidateText = string.Empty;
							TryGetBestCandidate(classCandidates, ref candidateId, ref candidateCost, ref candidateText, ref candidateCost);
							SetShiftLabel(ref resources, standbyVehicleId, candidateId);
							for (int index = 0; index < classCandidates.Count; index++)
							{
								Candidate candidate = classCandidates[index];
								if (string.Compare(candidate.TitleText ?? string.Empty, candidateId ?? string.Empty, CultureInfo.CurrentCulture, SearchTextCompare) == 0)
								{
									candidate.UnitText = standbyVehicleId;
									classCandidates[index] = candidate;
									break;
								}
							}
						}
					}
				}

				if (classCandidates.Count > 0)
				{
					string candidateId = string.Empty;
					double routeCost = 0;
					string vehicleId = string.Empty;
					double routeDistance = 0;
					if (!TryGetBestCandidate(classCandidates, ref candidateId, ref routeCost, ref vehicleId, ref routeDistance))
					{
						ShowAlert(EmbeddedStringLoader.GetString(942297830), MessageBoxIcon.Hand);
					}
					double shiftLimit = GetDurationByShiftId(Records, Math.Abs(classId)) * LimitFactor;
					// The shift offset from GetShiftOffset, not the value from TryGetShiftValue,
					// is the shift value passed to DispatchIncident.
					double shiftOffset = GetShiftOffset(vehicleId, incidentTime);
					double shiftValue = 0;
					TryGetShiftValue(resources, vehicleId, ref shiftValue);
					if (IsWithinShiftWindow(incidentId, incidentTime, routeCost, shiftValue, shiftOffset, LimitEnabled, shiftLimit, UseFirstLimit, firstRule, UseSecondLimit, secondRule, responseCode))
					{
						if (!CanAccompanyAllocate(vehicleId, resources, incidentId, incidentType, incidentTime, allocations, incidentEasting, incidentNorthing))
						{
							// A failed accompany check moves on to the next class without
							// recording this vehicle as a fallback.
							continue;
						}
						DispatchIncident(resources, allocations, vehicleId, candidateId, routeCost, incidentId, incidentTime, duration, responseCode, 0, priority, incidentType, shiftOffset, incidentEasting, incidentNorthing, classId, routeDistance);
						return true;
					}
					int resourceIndex = FindLayerIndex(resources, vehicleId);
					// A read-only resource that missed the window becomes the fallback when its
					// route cost plus shift offset beats the current fallback's, e.g. 9+1 beats
					// the initial 1,000,000+0.
					if (resources[resourceIndex].IsReadOnly && routeCost + shiftOffset < fallbackCost + fallbackShiftValue)
					{
						fallbackVehicleId = vehicleId;
						fallbackIndex = resourceIndex;
						fallbackCost = routeCost;
						fallbackCandidateId = candidateId;
						fallbackShiftValue = shiftOffset;
						fallbackClass = classId;
						fallbackDistance = routeDistance;
					}
				}
			}
		}

		if (fallbackIndex != -1)
		{
			DispatchIncident(resources, allocations, fallbackVehicleId, fallbackCandidateId, fallbackCost, incidentId, incidentTime, duration, responseCode, 0, priority, incidentType, fallbackShiftValue, incidentEasting, incidentNorthing, fallbackClass, fallbackDistance);
			return true;
		}

		// Unless the last class tried has status 1, the nearest-unit search uses classes resolved
		// from a stored incident type with the same category.
		if (GetResourceStatus(resources, lastClass) != 1)
		{
			resourceShifts = ResolveResourceIds(EmbeddedStringLoader.GetString(942359374), category);
		}

		double nearestEasting = 0;
		double nearestNorthing = 0;
		double timeUntilAvailable = 0;
		double nearestLoad = 0;
		string nearestBaseId = string.Empty;
		double withinShiftGap = 0;
		// FindNearestUnit searches Records and returns, through the ref arguments, the base,
		// position, time until available, load and shift gap.
		string nearestId = FindNearestUnit(Records, incidentTime, resourceShifts, incidentEasting, incidentNorthing, ref nearestBaseId, ref nearestEasting, ref nearestNorthing, ref timeUntilAvailable, ref nearestLoad, ref withinShiftGap);
		if (!string.IsNullOrEmpty(nearestId))
		{
			Incident nearest = resources[FindLayerIndex(resources, nearestId)];
			string nearestClass = nearest.Id.ToString();
			double routeCost = -1;
			double routeDistance = 0;
			searchType = RouteMode ?? string.Empty;
			if (string.Compare(searchType, EmbeddedStringLoader.GetString(942377532), CultureInfo.CurrentCulture, SearchTextCompare) == 0 ||
				string.Compare(searchType, EmbeddedStringLoader.GetString(942362294), CultureInfo.CurrentCulture, SearchTextCompare) == 0)
			{
				routeCost = ModellerUtilities.DistanceScaled(incidentEasting, incidentNorthing, nearestEasting, nearestNorthing, nearestLoad);
			}
			else if (string.Compare(searchType, EmbeddedStringLoader.GetString(942362173), CultureInfo.CurrentCulture, SearchTextCompare) == 0)
			{
				routeCost = primaryDatabase.GetRouteCost(nearestBaseId, incidentId.ToString(), GetIncidentCount(Convert.ToInt32(nearestClass)), incidentTime, out routeDistance);
			}
			else
			{
				ShowAlert(EmbeddedStringLoader.GetString(942297390), MessageBoxIcon.Hand);
			}
			// A negative cost, meaning no route or an unknown mode, skips the dispatch and falls
			// through to the failure log.
			if (routeCost >= 0)
			{
				DispatchIncident(Records, allocations, nearestId, nearestBaseId, routeCost, incidentId, incidentTime, duration, responseCode, timeUntilAvailable, priority, incidentType, withinShiftGap, incidentEasting, incidentNorthing, Convert.ToInt32(nearestClass), routeDistance);
				return true;
			}
		}

		// Counts the failure and logs the incident id, the formatted incident time and both
		// coordinates.
		FailureCount++;
		StringBuilder message = new StringBuilder(EmbeddedStringLoader.GetString(942297728));
		message.Append(incidentId.ToString());
		message.Append(EmbeddedStringLoader.GetString(942297780));
		message.Append(DateTime.FromOADate(incidentTime).ToString(EmbeddedStringLoader.GetString(942346171)));
		message.Append('.');
		message.Append(EmbeddedStringLoader.GetString(942297791));
		message.Append(string.Format(EmbeddedStringLoader.GetString(942388105), incidentEasting));
		message.Append(EmbeddedStringLoader.GetString(942297687));
		message.Append(string.Format(EmbeddedStringLoader.GetString(942388105), incidentNorthing));
		message.Append(EmbeddedStringLoader.GetString(942297688));
		ModellerUtilities.WriteLogLine(message.ToString(), false);
		return false;
	}

	/// <summary>
	/// Finds the vehicle of the given class that can reach the incident soonest,
	/// first among those already available, then among those becoming available later.
	/// </summary>
	/// <returns>the vehicle id, or an empty string when none is in shift</returns>
	private static string FindNextVehicle(
		List<Incident> resources,
		double incidentTime,
		int vehicleClass,
		double incidentEasting,
		double incidentNorthing,
		ref string baseId,
		ref double easting,
		ref double northing,
		ref double timeUntilAvailable,
		ref double load,
		ref double withinShiftGap)
	{
		string result = null;
		// Travel times start at large bounds so any vehicle that is in shift beats them.
		double TotalTravelTime = 10000000;
		double travelTime = 10000000;
		string teamId = string.Empty;
		double bestEasting = 0;
		double bestNorthing = 0;
		string bestBaseId = string.Empty;
		// withinShiftGap is reset even when no vehicle is found, whereas the other ref outputs are
		// written only on success.
		withinShiftGap = 0;
		double bestGap = 9.999999999999e+11;

		// First pass: only vehicles of the class that are already free at the incident time and in
		// shift, picking the lowest scaled travel time plus shift gap.
		foreach (Incident resource in resources)
		{
			if (resource.Id == vehicleClass)
			{
				// Rate minus incident time is at or below zero for a vehicle that is already free,
				// and positive for one that frees up later.
				double timeDifference = resource.Rate - incidentTime;
				if (timeDifference <= 0)
				{
					double shiftGap = -1;
					if (shifts.timeInShift((int)resource.Size, incidentTime, ref shiftGap))
					{
						ModellerUtilities.Distance2D(incidentEasting, incidentNorthing, resource.Length, resource.Width);
						double time = ModellerUtilities.DistanceScaled(incidentEasting, incidentNorthing, resource.Length, resource.Width, resource.Load) + shiftGap;
						if (time < travelTime)
						{
							travelTime = time;
							bestGap = shiftGap;
							TotalTravelTime = timeDifference;
							teamId = resource.Name;
							bestEasting = resource.Length;
							bestNorthing = resource.Width;
							bestBaseId = resource.Description;
							// load is written through its ref as soon as a better vehicle is
							// found, so it ends up holding the final pick's load.
							load = resource.Load;
						}
					}
				}
			}
		}

		// Second pass, only when no free vehicle was found: a later vehicle is considered only if
		// it frees up no later than the current pick and replaces it only with a lower time, so
		// the result depends on list order.
		if (string.IsNullOrEmpty(teamId))
		{
			TotalTravelTime = 10000000;
			travelTime = 10000000;
			foreach (Incident resource in resources)
			{
				if (resource.Id == vehicleClass)
				{
					double timeDifference = resource.Rate - incidentTime;
					if (timeDifference > 0 && timeDifference <= TotalTravelTime)
					{
						double shiftGap = -1;
						if (shifts.timeInShift((int)resource.Size, incidentTime, ref shiftGap))
						{
							ModellerUtilities.Distance2D(incidentEasting, incidentNorthing, resource.Length, resource.Width);
							double time = ModellerUtilities.DistanceScaled(incidentEasting, incidentNorthing, resource.Length, resource.Width, resource.Load) + shiftGap;
							if (time < travelTime)
							{
								travelTime = time;
								bestGap = shiftGap;
								TotalTravelTime = timeDifference;
								teamId = resource.Name;
								bestEasting = resource.Length;
								bestNorthing = resource.Width;
								bestBaseId = resource.Description;
								load = resource.Load;
							}
						}
					}
				}
			}
		}

		result = teamId;
		if (!string.IsNullOrEmpty(teamId))
		{
			// A negative wait is clamped to zero, e.g. Rate 0.9 against an incident time of 1.0
			// gives -0.1, which is reported as 0.
			if (TotalTravelTime < 0)
			{
				TotalTravelTime = 0;
			}
			timeUntilAvailable = TotalTravelTime;
			baseId = bestBaseId;
			easting = bestEasting;
			northing = bestNorthing;
			withinShiftGap = bestGap;
		}
		// An empty string, not null, is returned when no vehicle qualifies, because teamId starts
		// empty.
		return result;
	}
}
