/*
 * Wizard handlers for the route-cost and theme pages of the risk-mapping form. Each choice the
 * user makes is saved to the profile through _sis under a key for the current _formMode, and Next
 * is enabled only once the needed selections exist. When the theme page opens, setUpColumnData
 * fills the result column of the reference items for the current risk type and caches its values
 * and range in _columnValues, _minValue and _maxValue. Only if that succeeds are setUpThemeGrid
 * and enablePageThemeMoveNext run. _haveReferenceItemList records that the "ReferenceItems" list
 * is still filled, so the next run empties it first.
 */
using Talbenor.SIS.GisLink;
using riskModeller.Properties;
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.Globalization;
using System.IO;
using System.Text;
using System.Text.RegularExpressions;
using System.Windows.Forms;

namespace riskModeller
{
	/// <summary>
	/// Allows configuration of risk values for the RiskModeller.
	/// </summary>
	public partial class FormRiskMapping : Form
	{
		#region RouteCost event handlers
		/// <summary>
		/// Chooses the CSV file to which the route costs are exported.
		/// </summary>
		void buttonRoutecostBrowseCsv_Click(object sender, EventArgs e)
		{
			// CheckFileExists is false so a new file name can be typed; OverwritePrompt makes the
			// user confirm before an existing file is chosen.
			SaveFileDialog saveFileDialog = new SaveFileDialog();
			saveFileDialog.CheckFileExists = false;
			saveFileDialog.CheckPathExists = true;
			saveFileDialog.ValidateNames = true;
			saveFileDialog.SupportMultiDottedExtensions = true;
			saveFileDialog.OverwritePrompt = true;
			saveFileDialog.Filter = "CSV (Comma delimited)|*.csv";

			if (saveFileDialog.ShowDialog() == DialogResult.OK)
			{
				// An existing file is deleted at once, so the path is only accepted once the old
				// file is gone; if deletion throws, the error is shown and the path is cleared
				// rather than kept.
				if (File.Exists(saveFileDialog.FileName))
				{
					try
					{
						File.Delete(saveFileDialog.FileName);
						this.textBoxRouteCostCsvFile.Text = saveFileDialog.FileName;
					}
					catch (Exception ex)
					{
						System.Windows.Forms.MessageBox.Show(new Form() { TopMost = true }, 
						                                     ex.Message,
						                                     GisLinkAddIn.AssemblyInfo.Title,
						                                     MessageBoxButtons.OK,
						                                     MessageBoxIcon.Exclamation);
						this.textBoxRouteCostCsvFile.Text = "";
					}
				}
				else
				{
					this.textBoxRouteCostCsvFile.Text = saveFileDialog.FileName;
				}
			}
			// Runs even when the dialog is cancelled, so the Next state always matches the current
			// text box contents.
			enablePageRoutecostMoveNext();
		}

		/// <summary>
		/// Sets the RoutingOption.
		/// </summary>
		void comboBoxRoutingExpressionSelection_SelectedIndexChanged(object sender, EventArgs e)
		{
			// Stays empty when nothing is selected, so an empty routing type is written to the
			// profile below.
			string mode = "";
			// The expression box starts disabled and read-only each time; only the PASTE mode
			// makes it editable, so preset expressions can be viewed but not changed.
			this.textBoxRoutingExpression.Enabled = false;
			this.textBoxRoutingExpression.ReadOnly = true;
			if (this.comboBoxRoutingExpressionSelection.SelectedIndex != -1)
			{
				RoutingOption option = (RoutingOption)this.comboBoxRoutingExpressionSelection.SelectedItem;
				mode = option.Mode;
				switch (option.Mode)
				{
					// Preset modes show the expression carried by the selected RoutingOption.
					case "SHORTEST_SIS":
					case "SPEED_HIGHWAYS":
					case "SPEED_OPENROADS":
					case "SPEED_ITN":
					case "OWN_EXPRESSION":
					case "OSRM":
						this.textBoxRoutingExpression.Enabled = true;
						this.textBoxRoutingExpression.Text = option.Expression;
						break;
					case "PASTE":
						// PASTE restores the last expression saved under the profile key, and the
						// user may edit it.
						this.textBoxRoutingExpression.Enabled = true;
						this.textBoxRoutingExpression.ReadOnly = false;
						this.textBoxRoutingExpression.Text = this._sis.GetProfileStr("riskMapping::RouteCostRisk::RoutingExpression$", "");
						break;
					default:
						System.Windows.Forms.MessageBox.Show(new Form() { TopMost = true }, 
						                                     "Routing selection not set up",
						                                     GisLinkAddIn.AssemblyInfo.Title,
						                                     MessageBoxButtons.OK,
						                                     MessageBoxIcon.Error);
						break;
				}
				// The snap distance is hidden for OSRM; the OSRM branch of setUpColumnData passes
				// no snap radius to MeasureRoute.
				this.labelSnapRadius.Visible = option.Mode != "OSRM";
				this.textBoxRouteCostSnapDistance.Visible = option.Mode != "OSRM";
			}
			// Saved on every change, including an empty string when the selection is cleared.
			this._sis.SetProfileStr("riskMapping::RouteCostRisk::RoutingExpressionType$", mode);
			enablePageRoutecostMoveNext();
		}
		#endregion

		#region Theme wizard page variable and event handlers
		/// <summary>
		/// The theme selection.
		/// </summary>
		void wizardPageTheme_Initialize(object sender, AeroWizard.WizardPageInitEventArgs e)
		{
			wizardControl1.Title = "Specify theme style";
			groupBoxTheme.Enabled = true;
			// Column values must exist before the theme grid can be built from them; on failure
			// the group is disabled and Next is blocked so the wizard cannot move on with no data.
			if (setUpColumnData())
			{
				setUpThemeGrid();
				enablePageThemeMoveNext();
			}
			else
			{
				string message = "Unable to set up theme data\nCheck the attribute values are suitable";
				// For route costs a failure is more likely to come from the routing expression, so
				// the message points there instead.
				if (_formMode == RiskType.RouteCost)
				{
					message = "Unable to set up theme data\nCheck the routing expression";
				}
				System.Windows.Forms.MessageBox.Show(new Form() { TopMost = true }, 
				                                     message,
				                                     GisLinkAddIn.AssemblyInfo.Title,
				                                     MessageBoxButtons.OK,
				                                     MessageBoxIcon.Exclamation);
				groupBoxTheme.Enabled = false;
				this.wizardPageTheme.AllowNext = false;
			}
		}

		void wizardPageTheme_Commit(object sender, AeroWizard.WizardPageConfirmEventArgs e)
		{
			switch (this._formMode)
			{
				case RiskType.LifeRisk:
				case RiskType.LinkRelatedRisk:
				case RiskType.QuantityRisk:
				case RiskType.AttributeRisk:
				case RiskType.AttributeRiskPlus:
				case RiskType.RouteCost:
					// The argument is true only when the division text is exactly "Percentiles";
					// every other division builds the theme the other way.
					createTheme(this.comboBoxDivisions.SelectedItem.ToString() == "Percentiles");
					break;
				default:
					System.Windows.Forms.MessageBox.Show(new Form() { TopMost = true }, 
					                                     "Theme creation not implemented",
					                                     GisLinkAddIn.AssemblyInfo.Title,
					                                     MessageBoxButtons.OK,
					                                     MessageBoxIcon.Error);
					break;
			}
		}
		
		/// <summary>
		/// Save the selection of the ComboBox.
		/// </summary>
		void comboBoxThemes_SelectedIndexChanged(object sender, EventArgs e)
		{
			// An empty theme name is saved when the selection is cleared.
			string theme = "";
			if (comboBoxThemes.SelectedIndex != -1)
			{
				theme = this.comboBoxThemes.SelectedItem.ToString();
			}
			switch (_formMode)
			{
				case RiskType.LifeRisk:
					_sis.SetProfileStr("riskMapping::LifeRisk::Theme$", theme);
					break;
				case RiskType.LinkRelatedRisk:
					_sis.SetProfileStr("riskMapping::LinkRelatedRisk::Theme$", theme);
					break;
				case RiskType.QuantityRisk:
					_sis.SetProfileStr("riskMapping::QuantityRisk::Theme$", theme);
					break;
				// Both attribute risk types share one profile key, so a theme chosen under one is
				// also restored under the other.
				case RiskType.AttributeRisk:
				case RiskType.AttributeRiskPlus:
					_sis.SetProfileStr("riskMapping::AttributeRisk::Theme$", theme);
					break;
				case RiskType.RouteCost:
					_sis.SetProfileStr("riskMapping::RouteCostRisk::Theme$", theme);
					break;
				default:
					System.Windows.Forms.MessageBox.Show(new Form() { TopMost = true }, 
					                                     "Theme option saving not set up",
					                                     GisLinkAddIn.AssemblyInfo.Title,
					                                     MessageBoxButtons.OK,
					                                     MessageBoxIcon.Error);
					break;
			}
			// The grid is rebuilt on every theme change so its rows always match the chosen theme.
			setUpThemeGrid();
			enablePageThemeMoveNext();
		}

		/// <summary>
		/// Re-presents the data with the zero values included or not depending on the checkbox.
		/// </summary>
		void checkBoxIgnoreZeroValues_CheckedChanged(object sender, EventArgs e)
		{
			setUpThemeGrid();
			enablePageThemeMoveNext();
		}
		/// <summary>
		/// Enables the forward navigation if the themeInfos are defined.
		/// </summary>
		void enablePageThemeMoveNext()
		{
			// Reset to false first so Next is allowed only while a theme and a division are both
			// selected and the grid has at least one row.
			this.wizardPageTheme.AllowNext = false;
			if (this.comboBoxThemes.SelectedIndex != -1 &&
			    this.comboBoxDivisions.SelectedIndex != -1 &&
			    this.dataGridViewTheme.RowCount > 0)
			{
				this.wizardPageTheme.AllowNext = true;
			}
		}

		/// <summary>
		/// Re-sets up the grid with values according to the division and count.
		/// </summary>
		void comboBoxDivisions_SelectedIndexChanged(object sender, EventArgs e)
		{
			if (this.comboBoxDivisions.SelectedIndex != -1)
			{
				switch (_formMode)
				{
					case RiskType.LifeRisk:
						_sis.SetProfileStr("riskMapping::LifeRisk::ThemeDivision$", this.comboBoxDivisions.SelectedItem.ToString());
						break;
					case RiskType.LinkRelatedRisk:
						_sis.SetProfileStr("riskMapping::LinkRelatedRisk::ThemeDivision$", this.comboBoxDivisions.SelectedItem.ToString());
						break;
					case RiskType.QuantityRisk:
						_sis.SetProfileStr("riskMapping::QuantityRisk::ThemeDivision$", this.comboBoxDivisions.SelectedItem.ToString());
						break;
					case RiskType.AttributeRisk:
					case RiskType.AttributeRiskPlus:
						_sis.SetProfileStr("riskMapping::AttributeRisk::ThemeDivision$", this.comboBoxDivisions.SelectedItem.ToString());
						break;
					case RiskType.RouteCost:
						_sis.SetProfileStr("riskMapping::RouteCostRisk::ThemeDivision$", this.comboBoxDivisions.SelectedItem.ToString());
						break;
					default:
						System.Windows.Forms.MessageBox.Show(new Form() { TopMost = true }, 
						                                     "Theme option saving not set up",
						                                     GisLinkAddIn.AssemblyInfo.Title,
						                                     MessageBoxButtons.OK,
						                                     MessageBoxIcon.Error);
						break;
				}
				// For "Custom" the grid is not rebuilt, so the rows it already holds are kept;
				// every other division regenerates them.
				if (this.comboBoxDivisions.SelectedItem.ToString() != "Custom")
				{
					setUpThemeGrid();
				}
			}
			enablePageThemeMoveNext();
		}
		/// <summary>
		/// Empties any earlier reference item list, then calculates the risk values for the reference items.
		/// </summary>
		private bool setUpColumnData()
		{
			// Empties the list left by an earlier run so the scans below start from an empty
			// "ReferenceItems" list.
			if (_haveReferenceItemList)
			{
				_sis.EmptyList("ReferenceItems");
				_haveReferenceItemList = false;
			}
			bool columnCreated = true;
			System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor;
			// The stub is the column name with no type suffix; "#" is added back below, so the
			// risk column is always written as a float column.
			_columnNameStub = this.textBoxResultsColumn.Text;
			// it is normally necessary to lop off the suffix that defines the type of the Result column
			if (_columnNameStub.EndsWith("$") || _columnNameStub.EndsWith("#") || 
			    _columnNameStub.EndsWith("&") || _columnNameStub.EndsWith("@"))
			{
				_columnNameStub = _columnNameStub.Substring(0, _columnNameStub.Length - 1);
			}
			setOutputOverlay();
			// DoEvents lets the progress form paint before the long calculation blocks the UI
			// thread.
			_formProgress = new FormProgress(this, "Calculating risk values");
			_formProgress.Show();
			Application.DoEvents();
			GisLinkAddIn.Overlay overlay = null;
			// Any exception thrown in any branch makes the method return false and closes an open
			// route-cost database; the finally block always closes the progress form and restores
			// the cursor.
			try
			{
			switch (this._formMode)
			{
				case RiskType.LifeRisk:
					// Only when the scan finds items; with no items nothing is calculated and
					// columnCreated keeps its starting value of true.
					if (_sis.ScanOverlay("ReferenceItems", _outputOverlay, _overlayFilter, _overlayLocus) > 0)
					{
						// Old result, percentile and less-than columns are removed first so no
						// stale values survive a recalculation.
						clearAnyExistingValues();
						try
						{
							if (this.radioButtonLifeRiskCalculationStandardDeviation.Checked)
							{
								calculateLifeRiskStandardDeviations();
							}
							else
							{
								_sis.SetListFormula("ReferenceItems", _columnNameStub + "#", LifeRiskFormula());
							}
							_columnValues = getColumnValues("ReferenceItems", _columnNameStub + "#", out _minValue, out _maxValue);
						}
						catch (Exception)
						{
							columnCreated = false;
						}
						finally
						{
							// Set even when the calculation throws, so the next call still empties
							// the list.
							_haveReferenceItemList = true;
						}
					}
					break;
				case RiskType.LinkRelatedRisk:
					// No formula is set for link risk; after snapping, the column is read as it
					// stands on the link items matched by the "-Item +Link" filter.
					_formProgress.Message = "Snapping to network";
					snapDataToLinks();
					_sis.CreateClassTreeFilter("linksFilter", "-Item +Link");
					if (_sis.ScanOverlay("ReferenceItems", _outputOverlay, "linksFilter", _overlayLocus) > 0)
					{
						try
						{
							_columnValues = getColumnValues("ReferenceItems", _columnNameStub + "#", out _minValue, out _maxValue);
							createDensityReport("ReferenceItems");
						}
						catch (Exception)
						{
							columnCreated = false;
						}
						finally
						{
							_haveReferenceItemList = true;
						}
					}
					else
					{
						// Finding no links counts as a failure.
						columnCreated = false;
					}
					break;
				case RiskType.QuantityRisk:
					if (_sis.ScanOverlay("ReferenceItems", _outputOverlay, _overlayFilter, _overlayLocus) > 0)
					{
						clearAnyExistingValues();
						try
						{
							_sis.SetListFormula("ReferenceItems", _columnNameStub + "#", QuantityRiskFormula());
							_columnValues = getColumnValues("ReferenceItems", _columnNameStub + "#", out _minValue, out _maxValue);
						}
						catch (Exception)
						{
							columnCreated = false;
						}
						finally
						{
							_haveReferenceItemList = true;
						}
					}
					break;
				case RiskType.AttributeRisk:
					if (_sis.ScanOverlay("ReferenceItems", _outputOverlay, _overlayFilter, _overlayLocus) > 0)
					{
						clearAnyExistingValues();
						// The data-overlay items are copied into a temporary overlay that has the
						// data overlay's schema, the risk formula is set on the copies, and each
						// reference item then collects the copies' values through CalcInterior.
						string attributeRiskListName = getListOfItemsInDataOverlay(RiskType.AttributeRisk, null);
						if (attributeRiskListName != null)
						{
							// The new overlay number is read from _nOverlay& and becomes the
							// default overlay before CopyListItems runs, so the copies are made
							// after it is in place.
							int temporaryRiskOverlay = _sis.GetInt(4, 0, "_nOverlay&");
							_sis.CreateInternalOverlay(string.Format(CultureInfo.CurrentCulture, "Temp: {0}", _columnNameStub), temporaryRiskOverlay);
							overlay = (GisLinkAddIn.Overlay)this.comboBoxAttributeRiskOverlay.SelectedItem;
							this._sis.GetOverlaySchema(overlay.OverlayNo, "DataOverlaySchema");
							this._sis.SetOverlaySchema(temporaryRiskOverlay, "DataOverlaySchema");
							// The schema object is only a carrier between GetOverlaySchema and
							// SetOverlaySchema, so it is deleted once applied.
							_sis.DeleteNolObject(
								GisLinkAddIn.Utils.NolNumber(_sis, this._sis.GetStr(2, 0, "_DefaultNol$")), 
								"ASchema", "DataOverlaySchema");
							this._sis.SetInt(4, 0, "_nDefaultOverlay&", temporaryRiskOverlay);
							_sis.CopyListItems(attributeRiskListName);
							try
							{
								string attributeRisk = attributeRiskFormula();
								// When the formula text is empty no formula is set on the copies,
								// but the reference column is still filled by the CalcInterior
								// step below.
								if (attributeRisk != "")
								{
									_sis.SetListFormula(attributeRiskListName, _columnNameStub + "#", attributeRisk);
								}
								// With stub "Risk" the formula is CalcInterior(Overlay('Temp:
								// Risk'),'Risk#',1), which matches the name of the temporary
								// overlay created above.
								_sis.SetListFormula("ReferenceItems", _columnNameStub + "#",
								                    string.Format(CultureInfo.CurrentCulture, "CalcInterior(Overlay('{1}'),'{0}',1)", _columnNameStub + "#", "Temp: " + _columnNameStub));
							}
							catch (Exception)
							{
								columnCreated = false;
							}
							finally
							{
								// In the finally block, so the copied list is emptied and the
								// temporary overlay removed, unless _debugRetainOverlays is set,
								// even when setting a formula throws.
								_sis.EmptyList(attributeRiskListName);
								if (!_debugRetainOverlays)
								{
									_sis.RemoveOverlay(temporaryRiskOverlay);
								}
							}
							// Values are read only after a successful calculation, because the
							// temporary overlay they came from has already been removed.
							if (columnCreated)
							{
								_columnValues = getColumnValues("ReferenceItems", _columnNameStub + "#", out _minValue, out _maxValue);
							}
						}
						else
						{
							columnCreated = false;
						}
						_haveReferenceItemList = true;
					}
					break;
				case RiskType.AttributeRiskPlus:
					if (_sis.ScanOverlay("ReferenceItems", _outputOverlay, _overlayFilter, _overlayLocus) > 0)
					{
						clearAnyExistingValues();
						List<GisLinkAddIn.Overlay> dataOverlayHierarchy;
						List<GisLinkAddIn.Overlay> filteredHierarchy;
						List<int> temporaryOverlayHierarchy;
						// replicateDataOverlays returns false when the temporary overlays cannot
						// be built, and that is treated as a failure.
						if (replicateDataOverlays(out dataOverlayHierarchy, out filteredHierarchy, out temporaryOverlayHierarchy))
						{
							try
							{
								_sis.SetListFormula("ReferenceItems", _columnNameStub + "#", attributeRiskPlusCollationFormula(filteredHierarchy));
								if (columnCreated)
								{
									_columnValues = getColumnValues("ReferenceItems", _columnNameStub + "#", out _minValue, out _maxValue);
								}
							}
							catch (Exception)
							{
								columnCreated = false;
							}
							finally
							{
								if (!_debugRetainOverlays)
								{
									// The temporary overlays are removed in reverse order of the
									// list, last first.
									for (int overlayIndex = temporaryOverlayHierarchy.Count - 1; overlayIndex >= 0; overlayIndex--)
									{
										_sis.RemoveOverlay(temporaryOverlayHierarchy[overlayIndex]);
									}
								}
							}
						}
						else
						{
							columnCreated = false;
						}
						_haveReferenceItemList = true;
					}
					break;
				case RiskType.RouteCost:
					// The to-points overlay is built from the output overlay keyed by the
					// geography unit identifier with an empty penalty; the from-points overlay
					// carries the point identifier and the journey start penalty; -1 means that
					// overlay was not created.
					int toPointsOverlayNo = createOverlayForMultiroute(_outputOverlay,
					                                                   propertyFormula(this.comboBoxGeographyUnitIdentifier),
					                                                   "");
					overlay = (GisLinkAddIn.Overlay)this.comboBoxRouteCostFromPointsOverlay.SelectedItem;
					int fromPointsOverlayNo = createOverlayForMultiroute(overlay.OverlayNo,
					                                                     propertyFormula(this.comboBoxRouteCostFromPointId),
					                                                     propertyFormula(this.comboBoxJourneyPenaltyStart));
					int temporaryOverlayNo = -1;
					// If either overlay is missing nothing is measured, but the cleanup at the end
					// still removes the one that was created.
					if (fromPointsOverlayNo != -1 && toPointsOverlayNo != -1)
					{
						// The name is "Routecost_" followed by the year, then the month, day,
						// hour, minute and second, each two digits.
						string dbfileName = string.Format(CultureInfo.CurrentCulture, "Routecost_{0}_{1:00}_{2:00}_{3:00}_{4:00}_{5:00}",
						                                  DateTime.Now.Year, DateTime.Now.Month, DateTime.Now.Day, 
						                                  DateTime.Now.Hour, DateTime.Now.Minute, DateTime.Now.Second);
						_sqlRcDb = new RoutecostDatabase(dbfileName);
						// The "Routes" overlay becomes the default overlay; later steps scan route
						// items from it and delete them.
						temporaryOverlayNo = _sis.GetInt(4, 0, "_nOverlay&");
						_sis.CreateInternalOverlay("Routes", temporaryOverlayNo);
						_sis.SetInt(4, 0, "_nDefaultOverlay&", temporaryOverlayNo);

						_sis.CreateClassTreeFilter("TopologyFilter", "-Item +Link +Node");
						// Parsed with the current culture; text that does not parse throws, and
						// the outer catch turns that into a false result.
						double snapRadius = double.Parse(this.textBoxRouteCostSnapDistance.Text);
						_sis.CreateListFromOverlay(fromPointsOverlayNo, "FromPoints");
						// The dataset number of the from-points overlay lets GetListIndex find a
						// from-point by id inside the combined list.
						int fromPointsSetValueName = _sis.GetInt(5, fromPointsOverlayNo, "_nDataset&");
						_sis.CreateListFromOverlay(toPointsOverlayNo, "ToPoints");
						// Called only after "ToPoints" exists, because for route costs the old
						// value and distance columns are removed from that list.
						clearAnyExistingValues();
						double stepMilliseconds = 0;
						long insertedRecordCount = 0;
						int multirouteOperationCount = 0;
						int runtimeExceptionCount = 0;
						List<string> runtimeExceptions = new List<string>();
						List<string> noRouteCosts = new List<string>();
						// The test compares the upper-cased expression text against the prefix
						// {"OSRM":{"FILE":, so any capitalisation of that prefix matches; it
						// depends on the expression text, not on the selected combo mode.
						var isOsrm = this.textBoxRoutingExpression.Text.ToUpper().StartsWith(@"{""OSRM"":{""FILE"":");
						// Each from-point is handled either by one MeasureRoute call per to-point
						// (OSRM) or by a single MultiRoute call covering every to-point.
						for (int fromPointIndex = 0; fromPointIndex < _sis.GetListSize("FromPoints"); fromPointIndex++)
						{
							if (isOsrm)
							{
								string activity = string.Format(CultureInfo.CurrentCulture, "Measuring routes from point {0} of {1}", fromPointIndex + 1, _sis.GetListSize("FromPoints"));
								if (stepMilliseconds > 0)
								{
									// The estimate is now plus 60,000 ms plus the last step time
									// multiplied by the remaining count; for example 10
									// from-points at index 3 with a 2,000 ms step give 76,000 ms
									// ahead.
									activity += string.Format(CultureInfo.CurrentCulture, "\nEstimated to complete at {0:HH:mm}", DateTime.Now.AddMilliseconds(6 * 10000 + stepMilliseconds * (_sis.GetListSize("FromPoints") - fromPointIndex + 1)));
								}
								_formProgress.Message = activity;
								// Opening the list entry makes it the current item, so the 0,0
								// reads below come from this from-point.
								this._sis.OpenList("FromPoints", fromPointIndex);
								int fromId = this._sis.GetInt(0, 0, "_id&");
								double fromX = this._sis.GetFlt(0, 0, "_ox#");
								double fromY = this._sis.GetFlt(0, 0, "_oy#");
								string fromOriginal = _sis.GetProperty(0, 0, "OriginalId@").ToString();
								string fromGeogId = _sis.GetProperty(0, 0, "GeogId@").ToString();
								// Penalty is converted with the invariant culture, so a decimal
								// point is always expected.
								double fromPenalty = Convert.ToDouble(_sis.GetProperty(0, 0, "Penalty@"), CultureInfo.InvariantCulture);
								Stopwatch stopwatch = new System.Diagnostics.Stopwatch();
								stopwatch.Start();
								int runtimeExceptionCountLocal = 0;
								// One transaction covers all inserts for this from-point and is
								// committed after the inner loop.
								_sqlRcDb.Open();
								_sqlRcDb.BeginTransaction();
								for (int toPointIndex = 0; toPointIndex < _sis.GetListSize("ToPoints"); toPointIndex++)
								{
									// get the coordinates of the ToPoints point
									_sis.OpenList("ToPoints", toPointIndex);
									string toOriginal = _sis.GetProperty(0, 0, "OriginalId@").ToString();
									string toGeogId = _sis.GetProperty(0, 0, "GeogId@").ToString();
									int toId = this._sis.GetInt(0, 0, "_id&");
									double toX = this._sis.GetFlt(0, 0, "_ox#");
									double toY = this._sis.GetFlt(0, 0, "_oy#");
									// Any exception for a single pair, such as a failed
									// measurement or a non-numeric OriginalId, skips only that
									// pair.
									try
									{
										// get the route cost in time using the routing expression selected
										double result = _sis.MeasureRoute(fromX, fromY, 0, toX, toY, 0, textBoxRoutingExpression.Text, "", "", -1);

										// insert this value into the record of routes using the database
										if (result > 0)
										{
											// A record is written only when exactly one route item
											// is found in the temporary overlay; any other count
											// inserts nothing for this pair.
											if (_sis.ScanOverlay("item", (short)temporaryOverlayNo, "", "") == 1)
											{
												// The finally block deletes the route item even when
												// parsing or the insert throws, so route items do
												// not pile up across pairs.
												try
												{
												_sis.OpenList("item", 0);
												double fromDist = this._sis.GetFlt(0, 0, "_length#");
												Match match = Regex.Match(_sis.GetStr(0, 0, "OSRM::Route::Response$"), "\"distance\":(?<distance>\\d+\\.?\\d*),\"duration\":(?<duration>\\d+\\.?\\d*)", RegexOptions.IgnoreCase);
												string distance = match.Groups["distance"].Value;
												// The duration is divided by 60; for a response
												// containing "distance":1523.4,"duration":240 the
												// cost is 4 and the distance string is "1523.4".
												double cost = double.Parse(match.Groups["duration"].Value, CultureInfo.InvariantCulture) / 60;
												if (fromPenalty > 0)
												{
													// A positive start penalty is added to the route
													// cost; zero and negative penalties are ignored.
													cost += fromPenalty;
												}
												_sqlRcDb.InsertRoutecostRecord(fromId, fromGeogId, fromX, fromY, Convert.ToInt32(toOriginal), toGeogId, toX, toY, cost.ToString(CultureInfo.InvariantCulture), distance, fromPenalty);
												insertedRecordCount++;
												}
												finally
												{
												// clean up to avoid growing memory consumption
												_sis.Delete("item");
												}
											}
										}
									}
									catch (Exception)
									{
										// a route that cannot be measured is skipped
									}
								}
								// Committed after every to-point has been tried, including pairs
								// that were skipped.
								_sqlRcDb.CommitTransaction();
								_sqlRcDb.Close();
								stopwatch.Stop();
								stepMilliseconds = stopwatch.ElapsedMilliseconds;
								insertedRecordCount = insertedRecordCount + runtimeExceptionCountLocal;
							}
							else
							{
								string activity = string.Format(CultureInfo.CurrentCulture, "Performing multiroute calculation {0} of {1}", fromPointIndex + 1, _sis.GetListSize("FromPoints"));
								if (stepMilliseconds > 0)
								{
									activity += string.Format(CultureInfo.CurrentCulture, "\nEstimated to complete at {0:HH:mm}", DateTime.Now.AddMilliseconds(6*10000 + stepMilliseconds * (_sis.GetListSize("FromPoints") - fromPointIndex + 1)));
								}
								_formProgress.Message = activity;
								this._sis.OpenList("FromPoints", fromPointIndex);
								int fromId = this._sis.GetInt(0, 0, "_id&");
								double fromX = this._sis.GetFlt(0, 0, "_ox#");
								double fromY = this._sis.GetFlt(0, 0, "_oy#");
								string fromOriginal = _sis.GetProperty(0, 0, "OriginalId@").ToString();
								string fromGeogId = _sis.GetProperty(0, 0, "GeogId@").ToString();
								double fromPenalty = Convert.ToDouble(_sis.GetProperty(0, 0, "Penalty@"), CultureInfo.InvariantCulture);

								// The from-point and all to-points are gathered into "multiRoute",
								// from which the list passed to MultiRoute is built.
								_sis.AddToList("multiRoute");
								_sis.CombineLists("multiRoute", "multiRoute", "ToPoints", (int)Talbenor.SIS.GisLink.Library.SetCombination.Add);
								_sis.CombineLists("multiRoute_ReturnAdvancedResults", "multiRoute", "multiRoute", 1);

								// Finds the from-point's position in the combined list; MultiRoute
								// uses it as the start, and result tuples with that same index are
								// skipped below.
								int index = GisLinkAddIn.Utils.GetListIndex(_sis, "multiRoute_ReturnAdvancedResults", fromId, fromPointsSetValueName);
								Stopwatch stopwatch = new System.Diagnostics.Stopwatch();
								stopwatch.Start();

								string results = "";
								try
								{
									multirouteOperationCount++;
									results = _sis.MultiRoute("multiRoute_ReturnAdvancedResults", index, _sis.GetListSize("ToPoints"), 99999999, snapRadius, textBoxRoutingExpression.Text, "TopologyFilter", "");
								}
								catch (Exception)
								{
									// A failed MultiRoute leaves results empty, so no records are
									// parsed for this from-point; its GeogId, or a placeholder
									// when that is blank, is kept for the summary message.
									runtimeExceptionCount++;
									if (string.IsNullOrWhiteSpace(fromGeogId))
									{
										runtimeExceptions.Add(string.Format(CultureInfo.CurrentCulture, "No From identifier"));
									}
									else
									{
										runtimeExceptions.Add(fromGeogId);
									}
								}
								// Only a result starting with "(" is parsed; anything else inserts
								// no records for this from-point.
								if (results.StartsWith("("))
								{
									if (!_debugRetainOverlays)
									{
										// Route items drawn into the temporary overlay are deleted
										// first, unless _debugRetainOverlays is set.
										_sis.CreateListFromOverlay(temporaryOverlayNo, "UnwantedRoutes");
										if (_sis.GetListSize("UnwantedRoutes") > 0)
										{
											_sis.Delete("UnwantedRoutes");
										}
									}
									// Each tuple is (index,cost,distance) with unsigned plain
									// decimals; for example "(0,12.5,830)(3,7,410.2)" yields two
									// matches.
									string pattern = @"\((?<index>\d+),(?<cost>\d+\.?\d*),(?<distance>\d+\.?\d*)\)";
									MatchCollection matches = Regex.Matches(results, pattern);
									int localCount = 0;
									_sqlRcDb.Open();
									_sqlRcDb.BeginTransaction();
									foreach (Match match in matches)
									{
										string toPointIndexString = match.Groups["index"].Value;
										string costString = match.Groups["cost"].Value;
										string distanceString = match.Groups["distance"].Value;
										// A tuple whose index equals the from-point's own index is
										// the route to itself and is not stored.
										if (toPointIndexString != index.ToString())
										{
											localCount++;
											_sis.OpenList("multiRoute", Convert.ToInt32(toPointIndexString));
											string toOriginal = _sis.GetProperty(0, 0, "OriginalId@").ToString();
											string toGeogId = _sis.GetProperty(0, 0, "GeogId@").ToString();
											int toId = this._sis.GetInt(0, 0, "_id&");
											double toX = this._sis.GetFlt(0, 0, "_ox#");
											double toY = this._sis.GetFlt(0, 0, "_oy#");
											if (fromPenalty > 0)
											{
												// The penalty is added using invariant formatting; a
												// cost of "12.5" with a penalty of 3 becomes "15.5".
												costString = Convert.ToString(double.Parse(costString, CultureInfo.InvariantCulture) + fromPenalty, CultureInfo.InvariantCulture);
											}
											_sqlRcDb.InsertRoutecostRecord(fromId, fromGeogId, fromX, fromY, Convert.ToInt32(toOriginal), toGeogId, toX, toY, costString, distanceString, fromPenalty);
										}
									}
									_sqlRcDb.CommitTransaction();
									_sqlRcDb.Close();
									stopwatch.Stop();
									stepMilliseconds = stopwatch.ElapsedMilliseconds;
									insertedRecordCount = insertedRecordCount + localCount;
								}
								// Both lists are emptied after each from-point so the next
								// iteration starts from clean lists.
								_sis.EmptyList("multiRoute");
								_sis.EmptyList("multiRoute_ReturnAdvancedResults");
							}
						}
						_sis.EmptyList("FromPoints");
						// If no pair produced a record, the whole calculation counts as failed.
						if (insertedRecordCount == 0)
						{
							columnCreated = false;
						}
						if (columnCreated)
						{
							_formProgress.Message = "Calculating risk values";
							_sqlRcDb.Open();
							string descriptionString = propertyDescriptionString(this.comboBoxRouteCostFromPointId);

							// make the output overlay the default overlay
							_sis.SetInt(4, 0, "_nDefaultOverlay&", _outputOverlay);

							// For each to-point the lowest stored cost is looked up by its
							// OriginalId; with stub "Risk" and description name "Name" the columns
							// written are Risk#, Risk_Distance# and Risk_Name$.
							for (int index = 0; index < _sis.GetListSize("ToPoints"); index++)
							{
								_sis.OpenList("ToPoints", index);
								int toId = Convert.ToInt32(_sis.GetProperty(0, 0, "OriginalId@"));
								double minimumCost = 0.0, minimumDistance = 0;
								string description = null;
								if (_sqlRcDb.GetLowestRouteCost(toId, out minimumCost, out minimumDistance, out description))
								{
									_sis.OpenItem(toId);
									_sis.SetFlt(0, 0, _columnNameStub + "#", minimumCost);
									_sis.SetFlt(0, 0, _columnNameStub + "_Distance#", minimumDistance);
									// The description column is written only when both the column
									// name and the stored description are non-blank.
									if (!string.IsNullOrWhiteSpace(descriptionString) && !string.IsNullOrWhiteSpace(description))
									{
										_sis.SetStr(0, 0, _columnNameStub + "_" + descriptionString + "$", description);
									}
									_sis.UpdateItem();
								}
								else
								{
									// record items in a list to list them later
									string geogId = _sis.GetProperty(0, 0, "GeogId@").ToString();
									// To-points with no stored cost are listed by GeogId, or by a
									// placeholder when that is blank, for the message below.
									if (string.IsNullOrWhiteSpace(geogId))
									{
										noRouteCosts.Add("No To identifier");
									}
									else
									{
										noRouteCosts.Add(geogId);
									}
								}
							}
						}
						if (columnCreated)
						{
							// Export runs only when the CSV group is enabled and the export box is
							// checked, using the path chosen in the browse handler.
							if (this.groupBoxCsvExport.Enabled && this.checkBoxRoutecostCsvExport.Checked)
							{
								_formProgress.Message = "Exporting to CSV";
								_sqlRcDb.ExportCsv(this.textBoxRouteCostCsvFile.Text);
							}
						}
						// The database is closed and deleted whether or not the calculation
						// succeeded.
						_sqlRcDb.Close();
						_sqlRcDb.DeleteDatabase();
						if (columnCreated)
						{
							// The reference items are rescanned so the values just written to the
							// output overlay can be read back into the cache.
							if (_sis.ScanOverlay("ReferenceItems", _outputOverlay, _overlayFilter, _overlayLocus) > 0)
							{
								_columnValues = getColumnValues("ReferenceItems", _columnNameStub + "#", out _minValue, out _maxValue);
								_haveReferenceItemList = true;
							}
						}

						// reporting exceptions and NULL results are left 'til last so that a reference item list can be re-scanned
						if (runtimeExceptionCount > 0)
						{
							StringBuilder sb = new StringBuilder();
							sb.AppendFormat(CultureInfo.CurrentCulture, "{0} of {1} MultiRoute calculations returned no results.\n\nFailures:\n", runtimeExceptionCount, multirouteOperationCount);
							// At most 9 identifiers are listed, with "..." added after them; 12
							// failures show 9 names followed by "...".
							int displayMax = Math.Min(9, runtimeExceptions.Count);
							for (int j = 0; j < displayMax; j++)
							{
								sb.AppendFormat(CultureInfo.CurrentCulture, "\n{0}", runtimeExceptions[j]);
							}
							if (runtimeExceptions.Count > 9)
							{
								sb.Append("\n...");
							}
							System.Windows.Forms.MessageBox.Show(new Form() { TopMost = true }, 
							                                     sb.ToString(),
							                                     GisLinkAddIn.AssemblyInfo.Title,
							                                     MessageBoxButtons.OK,
							                                     MessageBoxIcon.Exclamation);
						}
						if (noRouteCosts.Count > 0)
						{
							StringBuilder sb = new StringBuilder();
							// The to-point count is read here, before "ToPoints" is emptied below.
							sb.AppendFormat(CultureInfo.CurrentCulture, "{0} of {1} To points have no route costs.\n", noRouteCosts.Count, _sis.GetListSize("ToPoints"));
							int displayMax = Math.Min(9, noRouteCosts.Count);
							for (int j = 0; j < displayMax; j++)
							{
								sb.AppendFormat(CultureInfo.CurrentCulture, "\n{0}", noRouteCosts[j]);
							}
							if (noRouteCosts.Count > 9)
							{
								sb.Append("\n...");
							}
							System.Windows.Forms.MessageBox.Show(new Form() { TopMost = true }, 
							                                     sb.ToString(),
							                                     GisLinkAddIn.AssemblyInfo.Title,
							                                     MessageBoxButtons.OK,
							                                     MessageBoxIcon.Exclamation);
						}
						_sis.EmptyList("ToPoints");
					}
					// Each temporary overlay that was created is removed unless
					// _debugRetainOverlays is set; this also runs when only one of the point
					// overlays was created.
					if (temporaryOverlayNo != -1 && !_debugRetainOverlays)
					{
						_sis.RemoveOverlay(temporaryOverlayNo);
					}
					if (fromPointsOverlayNo != -1 && !_debugRetainOverlays)
					{
						_sis.RemoveOverlay(fromPointsOverlayNo);
					}
					if (toPointsOverlayNo != -1 && !_debugRetainOverlays)
					{
						_sis.RemoveOverlay(toPointsOverlayNo);
					}
					break;
				default:
					System.Windows.Forms.MessageBox.Show(new Form() { TopMost = true }, 
					                                     "setUpColumnData() not implemented",
					                                     GisLinkAddIn.AssemblyInfo.Title,
					                                     MessageBoxButtons.OK,
					                                     MessageBoxIcon.Error);
					break;
			}
			}
			catch (Exception)
			{
				// Any exception from any branch lands here; an open route-cost connection is
				// closed so the database file is not left held open.
				columnCreated = false;
				if (_sqlRcDb != null && _sqlRcDb.Connection != null)
				{
					_sqlRcDb.Close();
				}
			}
			finally
			{
			// Runs on success and failure alike, so the progress form never outlives the
			// calculation and the wait cursor is always reset.
			_formProgress.Close();
			_formProgress = null;
			System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default;
			}
			return columnCreated;
		}
		/// <summary>
		/// Clears any existing output from any earlier operation.
		/// </summary>
		private void clearAnyExistingValues()
		{
			// Removes the result column together with the _percentile# and _lessThanThis& columns
			// derived from it; link risk clears nothing.
			switch (this._formMode)
			{
				case RiskType.LifeRisk:
				case RiskType.AttributeRisk:
				case RiskType.QuantityRisk:
				case RiskType.AttributeRiskPlus:
					// One try covers all three removals, so if one throws, the ones after it are
					// not attempted.
					try
					{
						_sis.RemoveListAtt("ReferenceItems", _columnNameStub + "#");
						_sis.RemoveListAtt("ReferenceItems", _columnNameStub + "_percentile#");
						_sis.RemoveListAtt("ReferenceItems", _columnNameStub + "_lessThanThis&");
					}
					catch (Exception)
					{
						// do nothing, as this code just removes extraneous attributes that may not be present
					}
					break;
				case RiskType.RouteCost:
					// For route costs the value and distance columns are removed from "ToPoints",
					// while the percentile and less-than columns are removed from
					// "ReferenceItems".
					try
					{
						_sis.RemoveListAtt("ToPoints", _columnNameStub + "#");
						_sis.RemoveListAtt("ReferenceItems", _columnNameStub + "_percentile#");
						_sis.RemoveListAtt("ReferenceItems", _columnNameStub + "_lessThanThis&");
						_sis.RemoveListAtt("ToPoints", _columnNameStub + "_Distance#");
					}
					catch (Exception)
					{
						// do nothing, as this code just removes extraneous attributes that may not be present
					}
					break;
				case RiskType.LinkRelatedRisk:
					break;
				default:
					System.Windows.Forms.MessageBox.Show(new Form() { TopMost = true }, 
					                                     "clearAnyExistingValues() not implemented",
					                                     GisLinkAddIn.AssemblyInfo.Title,
					                                     MessageBoxButtons.OK,
					                                     MessageBoxIcon.Error);
					break;
			}
		}
		#endregion
	}
}
