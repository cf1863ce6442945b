/*
 * Runs the risk analysis for the form's selected risk type and writes a score attribute onto the
 * items of the target overlay. ExecuteAnalysis scans the overlay into a working list and calls
 * RemoveListAttributes to clear old scores. It then sets the score either with a list formula or,
 * for route cost, by routing between imported overlay items, collecting results in a temporary
 * route database and writing them back item by item. ComputeStandardDeviation and
 * ExportDensityReport are helpers it calls mid-run. They rely on the baseName and progressForm
 * fields that ExecuteAnalysis sets first, and on the desktop's current list and item state.
 */
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.Text;
using System.Text.RegularExpressions;
using System.Windows.Forms;
using Talbenor.SIS.GisLink.Library;

namespace Talbenor.RiskModeller
{
	public partial class FormRiskMapping : Form
	{
		#region Private methods

		/// <summary>
		/// Scan the target overlay and generate the risk data
		/// </summary>
		/// <returns></returns>
		private bool ExecuteAnalysis()
		{
			// Cleanup any previous analysis
			if (clearListOnClose)
			{
				// An earlier run leaves the working list filled and sets clearListOnClose, so it
				// is emptied once here before anything is scanned again.
				desktop.EmptyList(StringResources.GetString(1242262258));
				clearListOnClose = false;
			}

			bool success = true;
			Cursor.Current = Cursors.WaitCursor;
			// baseName is the prefix for every score attribute written below; each name is
			// baseName plus a resource suffix.
			baseName = layerNameBox.Text;
			// When the typed name ends with any of four resource suffixes, one final character is
			// cut off, so a trailing suffix character is not doubled in the attribute names built
			// from baseName.
			if (baseName.EndsWith(StringResources.GetString(1242262249)) || baseName.EndsWith(StringResources.GetString(1242262033)) || baseName.EndsWith(StringResources.GetString(1242262041)) || baseName.EndsWith(StringResources.GetString(1242251692)))
			{
				baseName = baseName.Substring(0, baseName.Length - 1);
			}

			SetButtonStatus();

			// The progress window is created before the mode switch. Every branch,
			// ComputeStandardDeviation and ExportDensityReport write its Message, and it is closed
			// and set to null only after the switch.
			progressForm = new FormProgress(this, StringResources.GetString(1242251732));
			progressForm.Show();
			// The analysis runs on the UI thread, so DoEvents lets the progress window paint
			// before the long work starts.
			Application.DoEvents();

			switch (riskType)
			{
				// In this mode a checked formulaRadio computes the score per item as a standard
				// deviation of overlapping table values; otherwise one list formula from
				// BuildLinkExpression sets it for all items.
				case RiskType.LifeRisk:  // Life risk mode

					// Analyze the node features
					if (desktop.ScanOverlay(StringResources.GetString(1242262258), this.overlayNumber, this.overlayFilter, this.locusName) > 0)
					{
						// Old score attributes are removed only after the scan has found items,
						// because RemoveListAttributes works on the freshly scanned list.
						RemoveListAttributes();
						try
						{
							if (formulaRadio.Checked)
							{
								ComputeStandardDeviation();
							}
							else
							{
								// Set the risk factor value
								desktop.SetListFormula(StringResources.GetString(1242262258), baseName + StringResources.GetString(1242262033), BuildLinkExpression());
							}

							// LoadCursorValues reads the new score column back and fills
							// dataTable, lowerBound and maximumCost for later display.
							dataTable = LoadCursorValues(StringResources.GetString(1242262258), baseName + StringResources.GetString(1242262033), out lowerBound, out maximumCost);
						}
						catch (Exception)
						{
							// Any failure in the score step marks the run as failed, but the
							// finally block still flags the list for cleanup on the next run.
							success = false;
						}
						finally
						{
							clearListOnClose = true;
						}
					}
					break;

				// When the scan finds no items, this mode, like RouteCost, reports failure; the
				// other list-based modes leave success true and dataTable unchanged.
				case RiskType.LinkRelatedRisk:  // Link related risk mode

					progressForm.Message = StringResources.GetString(1242251722);
					AssignLinkRiskClasses();

					// This class tree filter is made from the classes just assigned, and the scan
					// below uses it instead of the form's overlay filter.
					desktop.CreateClassTreeFilter(StringResources.GetString(1242251756), StringResources.GetString(1242251550));

					// Analysis the node features
					if (desktop.ScanOverlay(StringResources.GetString(1242262258), this.overlayNumber, StringResources.GetString(1242251756), this.locusName) > 0)
					{
						try
						{
							dataTable = LoadCursorValues(StringResources.GetString(1242262258), baseName + StringResources.GetString(1242262033), out lowerBound, out maximumCost);
							// The density report reads the list after LoadCursorValues, so it sees
							// the same items the data table was built from.
							ExportDensityReport(StringResources.GetString(1242262258));
						}
						catch (Exception)
						{
							success = false;
						}
						finally
						{
							clearListOnClose = true;
						}
					}
					else
					{
						success = false;
					}
					break;

				case RiskType.QuantityRisk:  // Quantity risk mode

					// Analyze the node features
					if (desktop.ScanOverlay(StringResources.GetString(1242262258), this.overlayNumber, this.overlayFilter, this.locusName) > 0)
					{
						RemoveListAttributes();
						try
						{
							// This mode needs no per-item work: one list formula from
							// BuildAttributeExpression sets the score on every scanned item.
							desktop.SetListFormula(StringResources.GetString(1242262258), baseName + StringResources.GetString(1242262033), BuildAttributeExpression());
							dataTable = LoadCursorValues(StringResources.GetString(1242262258), baseName + StringResources.GetString(1242262033), out lowerBound, out maximumCost);
						}
						catch (Exception)
						{
							success = false;
						}
						finally
						{
							clearListOnClose = true;
						}
					}
					break;

				case RiskType.AttributeRisk:  // Attribute calculation mode

					// Analyze the node features
					if (desktop.ScanOverlay(StringResources.GetString(1242262258), this.overlayNumber, this.overlayFilter, this.locusName) > 0)
					{
						RemoveListAttributes();

						// Check the existence of the attribute table
						string inputListName = ApplyRiskFilter(RiskType.AttributeRisk, (GisLinkAddIn.Overlay)null);
						// A null from ApplyRiskFilter means no usable attribute table, and the run
						// fails without creating any overlay.
						if (inputListName != null)
						{
							// Create the internal overlay for the results
							int tableOverlayNo = desktop.GetInt(4, 0, StringResources.GetString(1242266647));
							string tableOverlayName = string.Format(StringResources.GetString(1242257495), baseName);
							desktop.CreateInternalOverlay(tableOverlayName, tableOverlayNo);
							GisLinkAddIn.Overlay tableOverlay = (GisLinkAddIn.Overlay)this.attributeOverlayCombo2.SelectedItem;

							// The selected attribute overlay's schema is saved under a named
							// object and applied to the new overlay, so joined items keep the
							// source columns. The named object is deleted right after use.
							desktop.GetOverlaySchema(tableOverlay.OverlayNo, StringResources.GetString(1242257479));  // Copy the schema from the attribute data
							desktop.SetOverlaySchema(tableOverlayNo, StringResources.GetString(1242257479));
							desktop.DeleteNolObject(GisLinkAddIn.Utils.NolNumber(desktop, desktop.GetStr(2, 0, StringResources.GetString(1242267422))), StringResources.GetString(1242257535), StringResources.GetString(1242257479));
							// The new overlay number is written to the desktop setting that the
							// RouteCost branch also sets before it works on a temporary overlay.
							desktop.SetInt(4, 0, StringResources.GetString(1242257517), tableOverlayNo);

							desktop.CopyListItems(inputListName);  // Do join table
							try
							{
								// A criteria formula is applied to the joined list only when
								// BuildCriteriaFilter returns text.
								if (BuildCriteriaFilter() != String.Empty)
								{
									desktop.SetListFormula(inputListName, baseName + StringResources.GetString(1242262033), BuildCriteriaFilter());
								}
								// The score on the main list is then set from a formula that names
								// the score attribute and the temporary table overlay.
								desktop.SetListFormula(StringResources.GetString(1242262258), baseName + StringResources.GetString(1242262033), string.Format(StringResources.GetString(1242251528), baseName + StringResources.GetString(1242262033), tableOverlayName));
							}
							catch (Exception)
							{
								success = false;
							}
							finally
							{
								// The joined list is emptied even when a formula fails. The table
								// overlay is kept only while isFilterApplied is set, and removed
								// otherwise.
								desktop.EmptyList(inputListName);

								if (!this.isFilterApplied)
								{
									// Remove the overlay if done
									desktop.RemoveOverlay(tableOverlayNo);
								}
							}

							// The data table is loaded only when both formulas succeeded; a
							// failure leaves dataTable unchanged.
							if (success)
							{
								dataTable = LoadCursorValues(StringResources.GetString(1242262258), baseName + StringResources.GetString(1242262033), out lowerBound, out maximumCost);
							}
						}
						else
						{
							success = false;
						}

						// The cleanup flag is set whether or not the join succeeded, so the
						// scanned list is emptied on the next run.
						clearListOnClose = true;
					}
					break;

				case RiskType.AttributeRiskPlus:

					// Analyze the node features
					if (desktop.ScanOverlay(StringResources.GetString(1242262258), this.overlayNumber, this.overlayFilter, this.locusName) > 0)
					{
						RemoveListAttributes();

						// Check the existence of the attribute table
						List<GisLinkAddIn.Overlay> tableOverlayArray = null;
						List<GisLinkAddIn.Overlay> selectedOverlayArray = null;
						List<int> tmpOverlayArray = null;
						// CollectOverlayRisks fills three lists: the table overlays, the selected
						// overlays fed to BuildCombinedFormula, and the numbers of temporary
						// overlays that must be removed afterwards. A false result fails the run.
						if (CollectOverlayRisks(out tableOverlayArray, out selectedOverlayArray, out tmpOverlayArray))
						{
							try
							{
								desktop.SetListFormula(StringResources.GetString(1242262258), baseName + StringResources.GetString(1242262033), BuildCombinedFormula(selectedOverlayArray));

								if (success)
								{
									dataTable = LoadCursorValues(StringResources.GetString(1242262258), baseName + StringResources.GetString(1242262033), out lowerBound, out maximumCost);
								}
							}
							catch (Exception)
							{
								success = false;
							}
							finally
							{
								if (!this.isFilterApplied)
								{
									// Temporary overlays are removed in reverse order of
									// collection, unless isFilterApplied asks to keep them.
									for (int i = tmpOverlayArray.Count - 1; i >= 0; i--)
									{
										desktop.RemoveOverlay(tmpOverlayArray[i]);
									}
								}
							}
						}
						else
						{
							success = false;
						}

						clearListOnClose = true;
					}
					break;

				case RiskType.RouteCost:  // Route Cost Risk mode

					// Two overlays are imported, an origin set from the target overlay and a
					// candidate set from the overlay chosen in attributeFieldCombo. -1 means an
					// import did not yield an overlay, which skips the routing block and the
					// matching cleanup below.
					int centerlineOverlayNo = ImportOverlayRecords(this.overlayNumber, GetColumnFormula(this.criteriaFirstCombo), string.Empty);
					GisLinkAddIn.Overlay centerlineOverlay = (GisLinkAddIn.Overlay)this.attributeFieldCombo.SelectedItem;
					int candidateOverlayNo = ImportOverlayRecords(centerlineOverlay.OverlayNo, GetColumnFormula(this.routeOverlayCombo), GetColumnFormula(this.costFieldCombo));
					int centerlineTmpOverlayNo = -1;

					// Routing runs only when both imports produced an overlay.
					if (candidateOverlayNo != -1 && centerlineOverlayNo != -1)
					{

						this.progressForm.CancelClicked = false;

						// Generate the SQLITE database instance
						string calcRouteParam = string.Format(StringResources.GetString(1242251613), DateTime.Now.Year, DateTime.Now.Month, DateTime.Now.Day, DateTime.Now.Hour, DateTime.Now.Minute, DateTime.Now.Second);
						// The route database name is formatted from the current date and time, so
						// each run gets its own database, and it is deleted at the end of the
						// block.
						this.riskDatabase = new RouteDatabase(calcRouteParam, this.desktop);

						// A temporary internal overlay is made for route results, and the desktop
						// setting is pointed at it so routing output lands there.
						centerlineTmpOverlayNo = desktop.GetInt(4, 0, StringResources.GetString(1242266647));
						desktop.CreateInternalOverlay(StringResources.GetString(1242251626), centerlineTmpOverlayNo);  // Create temporary overlay
						desktop.SetInt(4, 0, StringResources.GetString(1242257517), centerlineTmpOverlayNo);

						// Setting
						desktop.CreateClassTreeFilter(StringResources.GetString(1242251417), StringResources.GetString(1242251444));
						// The snap radius is passed to each MultiRoute call below.
						double radius = SisRoutingSnapRadius;

						// Create an target temporary list
						desktop.CreateListFromOverlay(candidateOverlayNo, StringResources.GetString(1242251436));
						// centerlineKeyIndex is the primary key column of the candidate overlay;
						// GetListIndex uses it to find each origin inside the combined routing
						// list.
						int centerlineKeyIndex = desktop.GetInt(5, candidateOverlayNo, StringResources.GetString(1242251487));  // Get the primary key index

						// Create a centerline temporary list
						desktop.CreateListFromOverlay(centerlineOverlayNo, StringResources.GetString(1242251470));

						// Cleanup any previous analysis
						RemoveListAttributes();

						// averageCalculationTime holds the elapsed milliseconds of the most recent
						// origin and drives the finish-time estimate in the progress text.
						double averageCalculationTime = 0;
						long numberOfLinks = 0;  // Insert number
						int numberOfConnections = 0;
						int numberOfFail = 0;
						List<string> otherFailIds = new List<string>();

						List<string> failIds = new List<string>();
						// The legacy engine measures one route per origin and destination pair
						// with MeasureRoute. The other engine makes one MultiRoute call per origin
						// covering all destinations.
						bool isLegacy = RoutingEngine == StringResources.GetString(1242251519);

						// Each pass handles one origin from the candidate list; the list size is
						// read again on every pass.
						for (int i = 0; i < desktop.GetListSize(StringResources.GetString(1242251436)); i++)
						{
							if (isLegacy)
							{
								string PROGRESS_TEXT = string.Format(StringResources.GetString(1242251488), i + 1, desktop.GetListSize(StringResources.GetString(1242251436)));

								if (averageCalculationTime > 0)
								{  // Update remaining time
									// The finish estimate is now plus 60000 ms plus the last
									// origin's time times the origins still left plus one.
									// Example: 10 origins, i = 3, last origin 2000 ms gives 60000
									// + 2000 × 8 = 76000 ms ahead.
									PROGRESS_TEXT += string.Format(StringResources.GetString(1242251319), DateTime.Now.AddMilliseconds(60000d + averageCalculationTime * (desktop.GetListSize(StringResources.GetString(1242251436)) - i + 1)));
								}

								this.progressForm.Message = PROGRESS_TEXT;

								desktop.OpenList(StringResources.GetString(1242251436), i);

								int targetId = desktop.GetInt(0, 0, StringResources.GetString(1242251353));
								double oriLon = desktop.GetFlt(0, 0, StringResources.GetString(1242251330));
								double oriLat = desktop.GetFlt(0, 0, StringResources.GetString(1242251383));
								desktop.GetProperty(0, 0, StringResources.GetString(1242251384)).ToString();
								string destPc = desktop.GetProperty(0, 0, StringResources.GetString(1242251370)).ToString();
								// distanceJudgment is read per origin and added to each route time
								// for that origin when it is positive.
								double distanceJudgment = Convert.ToDouble(desktop.GetProperty(0, 0, StringResources.GetString(1242252184)));

								// Start the time counter for this origin
								Stopwatch stopwatch = new Stopwatch();
								stopwatch.Start();
								// Reset current loop number of insert
								int currentCounterLoopInsertNumber = 0;

								// Open a local SQLITE transaction queue
								this.riskDatabase.Open();
								// All inserts for one origin go into one transaction, committed
								// after its destination loop.
								this.riskDatabase.BeginTransaction();

								// Advance to an destination point and calculate the points
								for (int j = 0; j < desktop.GetListSize(StringResources.GetString(1242251470)); j++)
								{
									// Open list
									desktop.OpenList(StringResources.GetString(1242251470), j);
									string id = desktop.GetProperty(0, 0, StringResources.GetString(1242251384)).ToString();
									string id2 = desktop.GetProperty(0, 0, StringResources.GetString(1242251370)).ToString();
									desktop.GetInt(0, 0, StringResources.GetString(1242251353));

									double destLon = desktop.GetFlt(0, 0, StringResources.GetString(1242251330));
									double destLat = desktop.GetFlt(0, 0, StringResources.GetString(1242251383));

									// Route analysis with different mode
									try
									{
										// Evaluate the "MeasureRoute" result
										double meas = desktop.MeasureRoute(oriLon, oriLat, 0, destLon, destLat, 0, this.lengthTextBox.Text, string.Empty, string.Empty, -1);
										// Only a positive measure counts as a found route; the
										// result is then read from the temporary overlay, and
										// exactly one item must be there.
										if (meas > 0)
										{
											if (desktop.ScanOverlay(StringResources.GetString(1242252169), centerlineTmpOverlayNo, string.Empty, string.Empty) == 1)
											{
												try
												{
												// Record the result into SQLITE database
												desktop.OpenList(StringResources.GetString(1242252169), 0);
												desktop.GetFlt(0, 0, StringResources.GetString(1242252210));

												// Convert to minutes
												Match matchResult = Regex.Match(desktop.GetStr(0, 0, StringResources.GetString(1242252195)), StringResources.GetString(1242252230), RegexOptions.IgnoreCase);

												// The route id and the total time come from named
												// groups of a regex match on the route item's text.
												// The time is divided by 60 before distanceJudgment
												// is added, so a captured 900 becomes 15.
												string routeID = matchResult.Groups[StringResources.GetString(1242252040)].Value;
												double totalTime = double.Parse(matchResult.Groups[StringResources.GetString(1242252089)].Value, System.Globalization.CultureInfo.InvariantCulture) / 60d;
												if (distanceJudgment > 0)
												{
													totalTime += distanceJudgment;
												}
												// Each route is stored with origin id and
												// coordinates, destination id and coordinates, time
												// text in invariant culture, route id and
												// distanceJudgment.
												this.riskDatabase.InsertRecord(targetId, destPc, oriLon, oriLat, Convert.ToInt32(id), id2, destLon, destLat, totalTime.ToString(System.Globalization.CultureInfo.InvariantCulture), routeID, distanceJudgment);

												numberOfLinks++;
												}
												finally
												{
												// The scanned route item is deleted even when
												// parsing or inserting throws, so the next pair's
												// scan again finds only one item.
												desktop.Delete(StringResources.GetString(1242252169));
												}
											}
										}
									}
									catch (Exception)
									{
										// Measure error
									}
								}

								// Close local SQLITE transaction queue
								this.riskDatabase.CommitTransaction();
								// The connection is reopened per origin and closed after each
								// commit.
								this.riskDatabase.Close();

								// Stop and update time counter
								stopwatch.Stop();
								// Only time from the legacy loop feeds the next estimate; one slow
								// origin moves the estimate for all remaining ones.
								averageCalculationTime = stopwatch.ElapsedMilliseconds;
								numberOfLinks += currentCounterLoopInsertNumber;
							}
							else
							{
								string PROGRESS_TEXT = string.Format(StringResources.GetString(1242252078), i + 1, desktop.GetListSize(StringResources.GetString(1242251436)));

								if (averageCalculationTime > 0)
								{  // Update remaining time
									PROGRESS_TEXT += string.Format(StringResources.GetString(1242251319), DateTime.Now.AddMilliseconds(60000d + averageCalculationTime * (desktop.GetListSize(StringResources.GetString(1242251436)) - i + 1)));
								}

								// The cancel button is shown only for the multi-route engine;
								// CancelClicked was cleared before the loop.
								this.progressForm.ShowCancel = true;
								this.progressForm.Message = PROGRESS_TEXT;

								// Open list
								desktop.OpenList(StringResources.GetString(1242251436), i);

								int targetId = desktop.GetInt(0, 0, StringResources.GetString(1242251353));
								double oriLon = desktop.GetFlt(0, 0, StringResources.GetString(1242251330));
								double oriLat = desktop.GetFlt(0, 0, StringResources.GetString(1242251383));
								desktop.GetProperty(0, 0, StringResources.GetString(1242251384)).ToString();
								string destPc = desktop.GetProperty(0, 0, StringResources.GetString(1242251370)).ToString();
								double distanceJudgment = Convert.ToDouble(desktop.GetProperty(0, 0, StringResources.GetString(1242252184)));

								// Cancelling leaves the origin loop before the current origin is
								// routed. The remaining origins are skipped, and the run is later
								// marked failed.
								if (this.progressForm.CancelClicked)
								{
									break;
								}

								// The current origin item is added to a per-origin list and merged
								// with the centerline list into the combined list that MultiRoute
								// routes over.
								desktop.AddToList(StringResources.GetString(1242252155));
								desktop.CombineLists(StringResources.GetString(1242252155), StringResources.GetString(1242252155), StringResources.GetString(1242251470), 2);

								desktop.CombineLists(StringResources.GetString(1242252138), StringResources.GetString(1242252155), StringResources.GetString(1242252155), 1);

								// oriIndex is the origin's position in the combined list, found by
								// matching targetId in the key column.
								int oriIndex = GisLinkAddIn.Utils.GetListIndex(desktop, StringResources.GetString(1242252138), targetId, centerlineKeyIndex);

								// Start the time counter for this origin
								Stopwatch stopwatch = new Stopwatch();
								stopwatch.Start();

								// Advance to an destination point and calculate the points
								string multiRouteResult = string.Empty;
								try
								{
									// Calculate for routes
									numberOfConnections++;
									// One call routes from oriIndex over as many destinations as
									// the centerline list holds, with a very large limit and the
									// snap radius. numberOfConnections counts attempts for the
									// failure message.
									multiRouteResult = desktop.MultiRoute(StringResources.GetString(1242252138), oriIndex, desktop.GetListSize(StringResources.GetString(1242251470)), 99999999d, radius, this.lengthTextBox.Text, StringResources.GetString(1242251417), string.Empty);
								}
								catch (Exception)
								{
									// A routing exception counts as a failure and records the
									// origin's id, or a resource label when the id is blank.
									// multiRouteResult then stays empty and the prefix test below
									// skips this origin.
									numberOfFail++;
									if (string.IsNullOrWhiteSpace(destPc))
									{
										otherFailIds.Add(string.Format(StringResources.GetString(1242251955)));
									}
									else
									{
										otherFailIds.Add(destPc);
									}
								}

								// Only a result that starts with the expected prefix is parsed;
								// anything else records nothing for this origin and leaves the
								// time estimate unchanged.
								if (multiRouteResult.StartsWith(StringResources.GetString(1242251946)))
								{
									if (!this.isFilterApplied)
									{
										// Unless isFilterApplied is set, routes left in the
										// temporary overlay are deleted before this origin's
										// results are read.
										desktop.CreateListFromOverlay(centerlineTmpOverlayNo, StringResources.GetString(1242251986));
										if (desktop.GetListSize(StringResources.GetString(1242251986)) > 0)
										{
											desktop.Delete(StringResources.GetString(1242251986));
										}
									}
									// Each regex match is one route, with named groups for the
									// source index, the total time and the route id.
									MatchCollection matches = Regex.Matches(multiRouteResult, StringResources.GetString(1242251977));

									int currSegmentInsertNum = 0;
									this.riskDatabase.Open();

									// Open a local SQLITE transaction queue
									this.riskDatabase.BeginTransaction();
									foreach (Match match in matches)
									{
										string from = match.Groups[StringResources.GetString(1242251787)].Value;
										string totalTime = match.Groups[StringResources.GetString(1242251839)].Value;
										string routeID = match.Groups[StringResources.GetString(1242252040)].Value;
										// With auto snap checked, routes whose time equals a
										// resource value are dropped.
										if (this.autoSnapCheck.Checked && totalTime == StringResources.GetString(1242251808))
										{
											continue;
										}

										// A route whose source index is the origin's own index is
										// skipped.
										if (from == oriIndex.ToString())
										{
											continue;
										}

										// Open result list
										desktop.OpenList(StringResources.GetString(1242252155), Convert.ToInt32(from));

										string id = desktop.GetProperty(0, 0, StringResources.GetString(1242251384)).ToString();
										string id2 = desktop.GetProperty(0, 0, StringResources.GetString(1242251370)).ToString();

										int result = desktop.GetInt(0, 0, StringResources.GetString(1242251353));

										// When origins and candidates come from the same overlay,
										// a route back to an item with the origin's own id is
										// skipped as a self match.
										if (this.overlayNumber == centerlineOverlay.OverlayNo && targetId == result)
										{
											continue;
										}

										double destLon = desktop.GetFlt(0, 0, StringResources.GetString(1242251330));
										double destLat = desktop.GetFlt(0, 0, StringResources.GetString(1242251383));

										if (distanceJudgment > 0)
										{
											// The time text is parsed and written back in
											// invariant culture with distanceJudgment added;
											// "12.5" with 3 becomes "15.5".
											totalTime = Convert.ToString(double.Parse(totalTime, System.Globalization.CultureInfo.InvariantCulture) + distanceJudgment, System.Globalization.CultureInfo.InvariantCulture);
										}

										// Record the route result into the SQLITE database
										this.riskDatabase.InsertRecord(targetId, destPc, oriLon, oriLat, Convert.ToInt32(id), id2, destLon, destLat, totalTime, routeID, distanceJudgment);
										currSegmentInsertNum++;
									}

									// Close local SQLITE transaction queue
									this.riskDatabase.CommitTransaction();
									this.riskDatabase.Close();

									// Stop and update time counter
									stopwatch.Stop();
									averageCalculationTime = stopwatch.ElapsedMilliseconds;
									// numberOfLinks counts inserted routes over all origins; zero
									// fails the run below.
									numberOfLinks += currSegmentInsertNum;
								}
								// The per-origin lists are emptied so the next origin starts from
								// fresh lists.
								desktop.EmptyList(StringResources.GetString(1242252155));
								desktop.EmptyList(StringResources.GetString(1242252138));
							}

						}

						// Close the current list
						desktop.EmptyList(StringResources.GetString(1242251436));
						this.progressForm.ShowCancel = false;

						// Show error prompt
						if (numberOfLinks == 0 || this.progressForm.CancelClicked)
						{
							success = false;
						}

						if (numberOfLinks == 0 && !this.progressForm.CancelClicked)
						{
							MessageBox.Show(new Form { TopMost = true }, StringResources.GetString(1242251816), AppName, MessageBoxButtons.OK, MessageBoxIcon.Warning);
						}

						if (success)
						{
							// Write result back to Data overlay
							this.progressForm.Message = StringResources.GetString(1242251732);

							// The database is reopened to read results back; write-back happens
							// only on success.
							this.riskDatabase.Open();

							// Get field of expression
							string tableName = GetColumnDescription(this.routeOverlayCombo);
							// The desktop setting is pointed back at the target overlay before
							// OpenItem and UpdateItem act on items below.
							desktop.SetInt(4, 0, StringResources.GetString(1242257517), this.overlayNumber);

							for (int i = 0; i < desktop.GetListSize(StringResources.GetString(1242251470)); i++)
							{
								desktop.OpenList(StringResources.GetString(1242251470), i);

								// Get fromPointId from the original result
								int fromPointId = Convert.ToInt32(desktop.GetProperty(0, 0, StringResources.GetString(1242251384)));

								// Minimum distance
								double minDistance = 0;

								// Minimum time
								double minSecond = 0;
								string minLinkMainId = null;
								// When the database has a record for this item's id, the distance
								// and time are written as two baseName attributes; otherwise the
								// item's id, or a resource label when blank, is listed as failed.
								if (this.riskDatabase.TryGetRecord(fromPointId, out minDistance, out minSecond, out minLinkMainId))
								{
									// Set values
									desktop.OpenItem(fromPointId);

									desktop.SetFlt(0, 0, baseName + StringResources.GetString(1242262033), minDistance);
									desktop.SetFlt(0, 0, baseName + StringResources.GetString(1242251853), minSecond);

									// The link id attribute is written only when both the column
									// description and the stored link id are non-blank.
									if (!string.IsNullOrWhiteSpace(tableName) && !string.IsNullOrWhiteSpace(minLinkMainId))
									{
										// Node link
										desktop.SetStr(0, 0, baseName + StringResources.GetString(1242251900) + tableName + StringResources.GetString(1242262249), minLinkMainId);
									}

									// UpdateItem stores the values set on the opened item.
									desktop.UpdateItem();
								}
								else
								{
									string mainNodeId = desktop.GetProperty(0, 0, StringResources.GetString(1242251370)).ToString();

									if (string.IsNullOrWhiteSpace(mainNodeId))
									{
										failIds.Add(StringResources.GetString(1242251876));
									}
									else
									{
										failIds.Add(mainNodeId);
									}
								}
							}
						}

						// The CSV export needs success, an enabled criteria group and the export
						// checkbox.
						if (success && this.criteriaGroup.Enabled && this.csvExportCheck.Checked)
						{
							// Export the results to the chosen file
							this.progressForm.Message = StringResources.GetString(1242252701);
							this.riskDatabase.ExportToFile(this.exportFileTextBox.Text);
						}

						// Close the destination of SQLITE database
						this.riskDatabase.Close();
						// The route database is closed and deleted whether or not the run
						// succeeded.
						this.riskDatabase.DeleteDatabase();  // Delete the database

						// Data for risk
						if (success && desktop.ScanOverlay(StringResources.GetString(1242262258), this.overlayNumber, this.overlayFilter, this.locusName) > 0)
						{
							dataTable = LoadCursorValues(StringResources.GetString(1242262258), baseName + StringResources.GetString(1242262033), out lowerBound, out maximumCost);
							clearListOnClose = true;
						}

						// Both failure messages list at most nine ids, and a resource line is
						// appended when more than nine failed.
						if (numberOfFail > 0)
						{
							StringBuilder builder = new StringBuilder();
							builder.AppendFormat(StringResources.GetString(1242252682), numberOfFail, numberOfConnections);
							for (int i = 0; i < Math.Min(9, otherFailIds.Count); i++)
							{
								builder.AppendFormat(StringResources.GetString(1242252796), otherFailIds[i]);
							}

							if (otherFailIds.Count > 9)
							{
								builder.Append(StringResources.GetString(1242252769));
							}
							MessageBox.Show(new Form { TopMost = true }, builder.ToString(), AppName, MessageBoxButtons.OK, MessageBoxIcon.Warning);
						}

						if (failIds.Count > 0)
						{
							StringBuilder builder = new StringBuilder();
							// The second message reports unrouted items against the size of the
							// centerline list, which is emptied only afterwards.
							builder.AppendFormat(StringResources.GetString(1242252778), failIds.Count, desktop.GetListSize(StringResources.GetString(1242251470)));
							for (int i = 0; i < Math.Min(9, failIds.Count); i++)
							{
								builder.AppendFormat(StringResources.GetString(1242252796), failIds[i]);
							}

							if (failIds.Count > 9)
							{
								builder.Append(StringResources.GetString(1242252769));
							}
							MessageBox.Show(new Form { TopMost = true }, builder.ToString(), AppName, MessageBoxButtons.OK, MessageBoxIcon.Warning);
						}

						// Clear temporary list
						desktop.EmptyList(StringResources.GetString(1242251470));

					}

					// Each imported or temporary overlay is removed when it was created (not -1),
					// unless isFilterApplied keeps it.
					if (centerlineTmpOverlayNo != -1 && !this.isFilterApplied)
					{
						desktop.RemoveOverlay(centerlineTmpOverlayNo);
					}

					if (candidateOverlayNo != -1 && !this.isFilterApplied)
					{
						desktop.RemoveOverlay(candidateOverlayNo);
					}

					if (centerlineOverlayNo != -1 && !this.isFilterApplied)
					{
						desktop.RemoveOverlay(centerlineOverlayNo);
					}

					if (this.progressForm.CancelClicked)
					{
						MessageBox.Show(new Form { TopMost = true }, StringResources.GetString(1242252581), AppName, MessageBoxButtons.OK, MessageBoxIcon.Warning);
					}
					break;

				default:  // Unknown

					// An unknown risk type shows an error, and success stays true.
					MessageBox.Show(new Form { TopMost = true }, StringResources.GetString(1242252633), AppName, MessageBoxButtons.OK, MessageBoxIcon.Error);
					break;
			}

			// The progress window is closed and cleared on every path through the switch.
			progressForm.Close();
			progressForm = null;
			Cursor.Current = Cursors.Default;

			return success;
		}

		/// <summary>
		/// Clear Previous score
		/// </summary>
		private void RemoveListAttributes()
		{
			// The score attributes removed depend on the risk type, and errors during removal are
			// ignored.
			switch (riskType)
			{
				case RiskType.LifeRisk:
				case RiskType.AttributeRisk:
				case RiskType.QuantityRisk:
				case RiskType.AttributeRiskPlus:
					// For list-based modes the main list is first scanned for items that carry a
					// score for baseName. With none found, break leaves the switch and nothing is
					// removed.
					try
					{
						// If has no score then skip
						if (desktop.ScanList(StringResources.GetString(1242252641), StringResources.GetString(1242262258), string.Format(StringResources.GetString(1242252432), baseName), string.Empty) == 0)
						{
							break;
						}

						// The probe list is emptied, and three baseName attributes are removed
						// from the main list.
						desktop.EmptyList(StringResources.GetString(1242252641));
						desktop.RemoveListAtt(StringResources.GetString(1242262258), baseName + StringResources.GetString(1242262033));
						desktop.RemoveListAtt(StringResources.GetString(1242262258), baseName + StringResources.GetString(1242252425));
						desktop.RemoveListAtt(StringResources.GetString(1242262258), baseName + StringResources.GetString(1242252474));
					}
					catch (Exception)
					{

					}
					break;
				case RiskType.RouteCost:
					try
					{
						// For RouteCost, attributes are removed from both the centerline list and
						// the main list without the probe scan.
						desktop.RemoveListAtt(StringResources.GetString(1242251470), baseName + StringResources.GetString(1242262033));
						desktop.RemoveListAtt(StringResources.GetString(1242262258), baseName + StringResources.GetString(1242252425));
						desktop.RemoveListAtt(StringResources.GetString(1242262258), baseName + StringResources.GetString(1242252474));
						desktop.RemoveListAtt(StringResources.GetString(1242251470), baseName + StringResources.GetString(1242251853));
					}
					catch (Exception)
					{

					}
					break;
				case RiskType.LinkRelatedRisk:  // Link related risk mode

					// LinkRelatedRisk keeps its attributes; this mode skips removal.
					break;
				default:  // Unknown
					// An unknown risk type shows an error and removes nothing.
					MessageBox.Show(new Form { TopMost = true }, StringResources.GetString(1242252497), AppName, MessageBoxButtons.OK, MessageBoxIcon.Error);
					break;
			}
		}

		/// <summary>
		/// Set the score to the standard deviation of the overlapping table values
		/// </summary>
		private void ComputeStandardDeviation()
		{
			// Each of three column combos adds one formatted term when an item past index 0 is
			// chosen. Its parameter is a resource default, or the custom box text when that
			// column's custom checkbox is set.
			bool hasMultipleMode = this.firstColumnCombo.SelectedIndex > 0;
			string multipleParam = StringResources.GetString(1242256850);
			string multiParam1 = null;
			if (hasMultipleMode)
			{
				if (this.firstColumnCustomCheck.Checked)
				{
					multipleParam = this.firstColumnCustomBox.Text;
				}

				GisLinkAddIn.SchemaColumn multipleColumn = (GisLinkAddIn.SchemaColumn)this.firstColumnCombo.SelectedItem;
				multiParam1 = string.Format(StringResources.GetString(1242252518), multipleColumn.Formula, multipleParam);
			}

			bool hasSigmaMode = this.secondColumnCombo.SelectedIndex > 0;
			string sigmaParam = StringResources.GetString(1242256850);
			string sigmaParam1 = null;
			if (hasSigmaMode)
			{
				if (this.secondColumnCustomCheck.Checked)
				{
					sigmaParam = this.secondColumnCustomBox.Text;
				}

				GisLinkAddIn.SchemaColumn sigmaColumn = (GisLinkAddIn.SchemaColumn)this.secondColumnCombo.SelectedItem;
				sigmaParam1 = string.Format(StringResources.GetString(1242252518), sigmaColumn.Formula, sigmaParam);
			}

			bool hasConstMode = this.thirdColumnCombo.SelectedIndex > 0;
			string constParam = StringResources.GetString(1242256850);
			string constParam1 = null;
			if (hasConstMode)
			{
				if (this.thirdColumnCustomCheck.Checked)
				{
					constParam = this.thirdColumnCustomBox.Text;
				}

				GisLinkAddIn.SchemaColumn constColumn = (GisLinkAddIn.SchemaColumn)this.thirdColumnCombo.SelectedItem;
				constParam1 = string.Format(StringResources.GetString(1242252518), constColumn.Formula, constParam);
			}

			// Append expression
			StringBuilder globalExpressionBuilder = new StringBuilder();
			// The chosen terms are joined with a resource separator; with no column chosen the
			// cursor expression is empty.
			if (hasMultipleMode)
			{
				globalExpressionBuilder.Append(multiParam1);
			}

			if (hasSigmaMode)
			{
				if (globalExpressionBuilder.Length > 0)
				{
					globalExpressionBuilder.Append(StringResources.GetString(1242258210));
				}
				globalExpressionBuilder.Append(sigmaParam1);
			}

			if (hasConstMode)
			{
				if (globalExpressionBuilder.Length > 0)
				{
					globalExpressionBuilder.Append(StringResources.GetString(1242258210));
				}
				globalExpressionBuilder.Append(constParam1);
			}
			string globalComboText = globalExpressionBuilder.ToString();

			string filter = string.Empty;
			string interval = string.Empty;
			GisLinkAddIn.Overlay tableOverlay = (GisLinkAddIn.Overlay)this.overlayCombo2.SelectedItem;

			// GetOverlayFilter throws when the table overlay has no filter under that name,
			// leaving filter empty so the scan below is unfiltered.
			try
			{
				// Test filter setting
				desktop.GetOverlayFilter(tableOverlay.OverlayNo, StringResources.GetString(1242252300));
				filter = StringResources.GetString(1242252300);
			}
			catch
			{
				// Nothing
			}

			// The interval locus is tested the same way; without it, interval stays empty for
			// CombineLocus.
			try
			{
				// Test locus setting
				desktop.GetOverlayLocus(tableOverlay.OverlayNo, StringResources.GetString(1242252370));
				interval = StringResources.GetString(1242252370);
			}
			catch
			{
				// Nothing
			}

			// The standard deviation is computed separately for each item of the main list.
			for (int i = 0; i < desktop.GetListSize(StringResources.GetString(1242262258)); i++)
			{
				desktop.OpenList(StringResources.GetString(1242262258), i);

				bool success = true;
				// A locus is made from the current item, combined with the interval locus and
				// given a test mode; if any step throws, the item is skipped.
				try
				{
					// Create locus from item
					desktop.CreateLocusFromItem(StringResources.GetString(1242252385), 2, 2);
					desktop.CombineLocus(StringResources.GetString(1242252385), interval, StringResources.GetString(1242252385), 1);
					desktop.ChangeLocusTestMode(StringResources.GetString(1242252385), 2, 2);
				}
				catch (Exception)
				{
					success = false;
				}

				if (success)
				{

					// Locate the right overlay
					int hitCount = desktop.ScanOverlay(StringResources.GetString(1242253213), tableOverlay.OverlayNo, filter, StringResources.GetString(1242252385));

					// At least two overlapping table items are needed, because the deviation
					// divides by hitCount - 1.
					if (hitCount > 1)
					{
						// Start to statistic
						desktop.OpenListCursor(StringResources.GetString(1242257435), StringResources.GetString(1242253213), globalComboText);
						string listValues = desktop.GetCursorValues(StringResources.GetString(1242257435), 0, 0, StringResources.GetString(1242266933), StringResources.GetString(1242257462));
						desktop.CloseCursor(StringResources.GetString(1242257435));

						// The cursor values for all hits come back as one comma separated string.
						// An entry equal to the null marker counts as 0.
						string[] articles = listValues.Split(new char[] { ',' });

						List<double> mArray = new List<double>();

						// Calculate all items sum
						double sum = 0;
						for (int k = 0; k < hitCount; k++)
						{
							double result = 0.0;
							if (articles[k] != StringResources.GetString(1242257462))
							{
								result = double.Parse(articles[k]);
							}
							mArray.Add(result);
							sum += result;
						}

						double average = sum / hitCount;

						double deviance = 0.0;
						foreach (double d in mArray)
						{
							double x = average - d;
							deviance += x * x;
						}

						// This is the sample standard deviation. Values 2, 4 and 6 give a mean of
						// 4, squared deviations summing to 8, 8 / 2 = 4 and a result of 2.
						double stdDeviation = Math.Sqrt(deviance / (hitCount - 1));
						// Write data back to primary result
						desktop.SetFlt(0, 0, baseName + StringResources.GetString(1242262033), stdDeviation);
					}
					else
					{
						// With fewer than two hits, an existing score on the item is removed, so
						// an old value is not kept.
						if (desktop.EvaluateInt(0, 0, string.Format(StringResources.GetString(1242253195), baseName + StringResources.GetString(1242262033))) != 0)
						{
							desktop.RemoveAtt(baseName + StringResources.GetString(1242262033));
						}
					}

					// The hit list is emptied only when the scan found something.
					if (hitCount > 0)
					{
						desktop.EmptyList(StringResources.GetString(1242253213));
					}
				}
			}

			try
			{
				// The shared locus object is deleted after the loop; errors are ignored.
				desktop.DeleteNolObject(GisLinkAddIn.Utils.NolNumber(desktop, desktop.GetStr(2, 0, StringResources.GetString(1242267422))), StringResources.GetString(1242267403), StringResources.GetString(1242252385));
			}
			catch
			{

			}
		}

		/// <summary>
		/// Collect the scores of the list and show the density report
		/// </summary>
		private void ExportDensityReport(string listName)
		{
			// Nothing happens unless the density report checkbox is set.
			if (this.densityReportCheck.Checked)
			{
				// Choosing the second column without the first is refused with a warning, because
				// the report's density column is read before the cost column.
				if (this.linkFirstCombo.SelectedIndex <= 0 && this.linkSecondCombo.SelectedIndex > 0)
				{
					MessageBox.Show(new Form { TopMost = true }, StringResources.GetString(1242253223), AppName, MessageBoxButtons.OK, MessageBoxIcon.Warning);
					return;
				}

				DensityReportDatabase database;

				string densityDescription = null;
				string totalCostDescription = null;
				// The cursor expression lists columns in a fixed order: the leading part, then
				// baseName, then the optional relation formula and the optional expense formula.
				// Columns 2 and 3 are read only when their combo was chosen.
				StringBuilder stringBuilder = new StringBuilder(StringResources.GetString(1242252210));
				stringBuilder.AppendFormat(StringResources.GetString(1242253302), baseName);

				if (this.linkFirstCombo.SelectedIndex > 0)
				{
					GisLinkAddIn.SchemaColumn relationColumn = (GisLinkAddIn.SchemaColumn)this.linkFirstCombo.SelectedItem;
					stringBuilder.AppendFormat(StringResources.GetString(1242253306), relationColumn.Formula);
					densityDescription = relationColumn.Description;
				}

				if (this.linkSecondCombo.SelectedIndex > 0)
				{
					GisLinkAddIn.SchemaColumn expenseColumn = (GisLinkAddIn.SchemaColumn)this.linkSecondCombo.SelectedItem;
					stringBuilder.AppendFormat(StringResources.GetString(1242253306), expenseColumn.Formula);
					totalCostDescription = expenseColumn.Description;
				}

				progressForm.Message = StringResources.GetString(1242253295);
				// Initialize
				int progress = 0;
				progressForm.progress = progress;

				desktop.OpenListCursor(StringResources.GetString(1242253058), listName, stringBuilder.ToString());
				// The report database name is formatted from the current date and time, so each
				// report uses a new database.
				string fileName = string.Format(StringResources.GetString(1242253118), DateTime.Now.Year, DateTime.Now.Month, DateTime.Now.Day, DateTime.Now.Hour, DateTime.Now.Minute, DateTime.Now.Second);

				database = new DensityReportDatabase(fileName, this.desktop);

				database.Open();
				database.BeginTransaction();
				try
				{
					// Each column is read as tab separated text, and the cursor is moved back to
					// the start before each further column is read.
					string idString = desktop.GetCursorValues(StringResources.GetString(1242253058), 0, 0, StringResources.GetString(1242257422), StringResources.GetString(1242257462));
					desktop.MoveCursorToBegin(StringResources.GetString(1242253058));
					string valueString = desktop.GetCursorValues(StringResources.GetString(1242253058), 1, 0, StringResources.GetString(1242257422), StringResources.GetString(1242257462));
					string densityString = string.Empty;

					if (densityDescription != null)
					{
						desktop.MoveCursorToBegin(StringResources.GetString(1242253058));
						densityString = desktop.GetCursorValues(StringResources.GetString(1242253058), 2, 0, StringResources.GetString(1242257422), StringResources.GetString(1242257462));
					}

					string totalCostString = string.Empty;
					if (totalCostDescription != null)
					{
						desktop.MoveCursorToBegin(StringResources.GetString(1242253058));
						totalCostString = desktop.GetCursorValues(StringResources.GetString(1242253058), 3, 0, StringResources.GetString(1242257422), StringResources.GetString(1242257462));
					}

					string[] idArray = idString.Split(new char[] { '\t' });
					string[] valueArray = valueString.Split(new char[] { '\t' });

					string[] densityArray = densityString.Split(new char[] { '\t' });
					string[] totalCostArray = totalCostString.Split(new char[] { '\t' });

					string currentDensity = string.Empty;
					string currentTotalCost = string.Empty;
					// The loop runs over the list size, so every split column must have at least
					// that many entries.
					int hitCount = desktop.GetListSize(listName);

					for (int i = 0; i < hitCount; i++)
					{
						if (densityDescription != null)
						{
							currentDensity = densityArray[i];
						}

						if (totalCostDescription != null)
						{
							currentTotalCost = totalCostArray[i];
						}
						// Column 1 is parsed as an int and column 0 as a double for each record.
						database.InsertLinkSnapRecord(currentDensity, currentTotalCost, int.Parse(valueArray[i]), double.Parse(idArray[i]));

						// progress rises by at most one per item and the form gets its value
						// before the increment. Example with 200 items: i = 1 gives 0.5 > 0, so
						// the form shows 0 and progress becomes 1; i = 3 gives 1.5 > 1, so the
						// form shows 1.
						double newProcess = i / (double)hitCount * 100;
						if (newProcess > progress)
						{
							progressForm.progress = progress++;
						}
					}

					database.CommitTransaction();
				}
				catch (Exception ex)
				{
					MessageBox.Show(new Form { TopMost = true }, string.Format(StringResources.GetString(1242253173), ex.Message), AppName, MessageBoxButtons.OK, MessageBoxIcon.Error);
					// Any parse or insert error shows the message and rolls back the whole report.
					// The cursor is still closed, and the report window still opens on the
					// rolled-back database.
					database.RollbackTransaction();
				}
				finally
				{
					desktop.CloseCursor(StringResources.GetString(1242253058));
				}

				database.Close();

				// The report form gets the closed database, the two column descriptions (null when
				// unused) and the title text, and is shown without blocking.
				FormDensityReport formDensityReport = new FormDensityReport(database, densityDescription, totalCostDescription, this.densityTitleBox.Text)
				{
					TopMost = true,
					StartPosition = FormStartPosition.CenterParent
				};
				formDensityReport.Show();
			}
		}
		#endregion Private methods
	}
}
