/*
 * Nested helper types for the risk mapping form. RoutingOption pairs a routing mode and expression
 * with a description that is also its display text. The property-only classes under serialisation
 * carry the form's settings, including lists of overlay attributes and item test rows, in a shape
 * a property-based serialiser can write and read. themeDefinition turns comma-separated colour
 * strings into brush and pen JSON fragments and separate red, green and blue lists. Its lists are
 * filled only by addColour, one entry per call, so the same index is valid across all five.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Web.Script.Serialization;
using System.Windows.Forms;

using Talbenor.SIS.GisLink.Library;

namespace riskModeller {
	public partial class FormRiskMapping : Form {

		#region Constants

		static string _GeoValueText = "(geo value)";

		#endregion Constants

		#region Routing Properties

		/// <summary>
		/// ToString returns only the description, so any control that lists objects by their
		/// ToString shows the description while Mode and Expression stay hidden.
		/// </summary>
		private class RoutingOption {
			string _mode;
			string _expression;
			string _description;

			public RoutingOption(string Mode, string Expression, string Description) {
				_mode = Mode;
				_expression = Expression;
				_description = Description;
			}

			public string Mode { get { return _mode; } set { _mode = value; } }
			public string Expression { get { return _expression; } set { _expression = value; } }
			public string Description { get { return _description; } set { _description = value; } }

			public override string ToString() {
				return _description;
			}
		}

		#endregion Routing Properties

		#region Serialisation classes

		/// <summary>
		/// Auto-properties only, so a serialiser that maps public properties by name reads and
		/// writes every field; renaming a property changes its key in the serialised text.
		/// </summary>
		private class riskMapJson {

			//Main sheet
			public string RiskType { get; set; }
			public string Property { get; set; }

			public string ReferenceOverlay { get; set; }

			public bool NewOverlay { get; set; }
			public List<OverlayAttribute> DataOverlayAttributes { get; set; }

			public bool ShowRelativeValuesColumn { get; set; }

			//Item Tests
			public List<RowValues> ItemTests { get; set; }

			//Overlay Mapping
			public string DataOverlay { get; set; }
			public string DataAttribute1 { get; set; }
			public string DataAttribute2 { get; set; }
			public string DataAttribute3 { get; set; }

			//Life Risk
			public string FatalitiesProperty { get; set; }
			public bool FatalitiesWeighted { get; set; }
			public string FatalitiesWeightBy { get; set; }
			public string CasualtiesProperty { get; set; }
			public bool CasualtiesWeighted { get; set; }
			public string CasualtiesWeightBy { get; set; }
			public string RescuesProperty { get; set; }
			public bool RescuesWeighted { get; set; }
			public string RescuesWeightBy { get; set; }

			//Quantity, Route Cost, Attribute, Attribute Plus
			public string Calculation { get; set; }
			public string CalculationArea { get; set; }
			public string CalculationProperty { get; set; }

			//Link Related
			public string SnapDistance { get; set; }

			//Density Report
			public bool DensityReport { get; set; }
			public string DensityUnit { get; set; }
			public string DensityClass { get; set; }
			public string DensitySubClass { get; set; }

			//Outcomes
			public string GeographyUnitId { get; set; }
			public string DataId { get; set; }
			public string PenaltyStart { get; set; }
			public string PenaltyEnd { get; set; }
			public string RoutingType { get; set; }
			public string RoutingExpression { get; set; }
			public bool CsvExport { get; set; }
			public string ExportFile { get; set; }

			public string ThemeName { get; set; }
			public string ThemeDivision { get; set; }
			public bool ThemeIgnoreZeroValues { get; set; }
			public bool ThemeLimitDecimalPlaces { get; set; }
			public int ThemeLimitDecimalPlacesTo { get; set; }
			public bool ThemeBlankZeroValues { get; set; }
			public string ThemePenStyle { get; set; }
			public bool ThemePenFixedWidth { get; set; }
			public double ThemePenWidth { get; set; }
			public bool ThemeLabelRangesWithValues { get; set; }
		}

		private class OverlayAttribute {
			public string Overlay { get; set; }
			public string Property { get; set; }
		}

		/// <summary>
		/// Wraps the row's string array so each item test row serialises as an object holding a
		/// Values array rather than a bare array.
		/// </summary>
		private class RowValues {
			public string[] Values { get; set; }
		}

		private class themeDefinition {
			string _name;
			/// <summary>
			/// Holds one brush entry per added colour, either an RGBA brush JSON fragment or the
			/// named fallback "Grey"; Colours exposes this same list.
			/// </summary>
			List<string> _levels;
			List<string> _pens;
			List<int> _red;
			List<int> _green;
			List<int> _blue;

			public themeDefinition(string name) {
				_name = name;
				_levels = new List<string>();
				_pens = new List<string>();
				_red = new List<int>();
				_green = new List<int>();
				_blue = new List<int>();
			}

			public void addColour(string colourDefinition) {
				string level = null;
				string pen = null;
				// Spaces are removed before splitting, so "255, 0, 0, 255" gives four elements
				// with an upper bound of 3.
				string[] levelElements = colourDefinition.Replace(" ", string.Empty).Split(new char[] { ',' });
				// Four elements make a solid brush and a solid pen of the same RGBA colour.
				if (levelElements.GetUpperBound(0) == 3) {
					level = string.Format("{{\"Brush\":{{\"Style\":\"Solid\",\"Colour\":{{\"RGBA\":[{0},{1},{2},{3}]}}}}}}",
																	levelElements[0], levelElements[1], levelElements[2], levelElements[3]);
					pen = string.Format("{{\"Pen\":{{\"Style\":\"Solid\",\"Colour\":{{\"RGBA\":[{0},{1},{2},{3}]}}}}}}",
																	levelElements[0], levelElements[1], levelElements[2], levelElements[3]);
				} else if (levelElements.GetUpperBound(0) == 7) {
					// Eight elements give the brush a foreground from the first four and a
					// background colour from the last four; the pen uses only the first four.
					level = string.Format("{{\"Brush\":{{\"Style\":\"Solid\",\"Colour\":{{\"RGBA\":[{0},{1},{2},{3}]}},\"BackgroundColour\":{{\"RGBA\":[{4},{5},{6},{7}]}}}}}}",
																	levelElements[0], levelElements[1], levelElements[2], levelElements[3],
																	levelElements[4], levelElements[5], levelElements[6], levelElements[7]);
					pen = string.Format("{{\"Pen\":{{\"Style\":\"Solid\",\"Colour\":{{\"RGBA\":[{0},{1},{2},{3}]}}}}}}",
																	levelElements[0], levelElements[1], levelElements[2], levelElements[3]);
				} else {
					// Any other element count falls back to named styles instead of JSON.
					level = "Grey";
					pen = "Black";
				}
				_levels.Add(level);
				_pens.Add(pen);
				// In every case, including the fallback, red, green and blue come from the first
				// three elements, so the string needs at least three numeric elements or these
				// conversions throw.
				_red.Add(Convert.ToInt32(levelElements[0]));
				_green.Add(Convert.ToInt32(levelElements[1]));
				_blue.Add(Convert.ToInt32(levelElements[2]));
			}

			public List<string> Colours { get { return _levels; } }
			public List<string> Pens { get { return _pens; } }
			public List<int> R { get { return _red; } }
			public List<int> G { get { return _green; } }
			public List<int> B { get { return _blue; } }

			public string PenWithWidth(int index, double mm, bool fixedWidth) {
				string pen = _pens[index];
				// Millimetres are scaled to hundredths and rounded, so 1.5 mm gives 150; with
				// fixedWidth a positive width is negated, giving -150.
				int w = Convert.ToInt32(mm * 100.0);
				if (fixedWidth && w > 0) {
					w = -w;
				}
				// A fallback pen such as "Black" is a named style, not JSON, and is kept as it is.
				if (!pen.StartsWith("{")) {
					return pen;
				}
				// The pen JSON ends in three braces; dropping the last two leaves the Colour
				// object closed, then ,"Width":w and two braces close the Pen and outer objects,
				// giving ...[r,g,b,a]},"Width":-150}}.
				return string.Format("{0},\"Width\":{1}}}}}", pen.Substring(0, pen.Length - 2), w);
			}

			/// <summary>
			/// Titles exist only for three, five or seven levels; any other level count, or an
			/// index outside that range, returns an empty string.
			/// </summary>
			public string ColourTitle(int index) {
				string title = "";
				if (_levels.Count == 3) {
					switch (index) {
						case 0:
							title = "Low";
							break;
						case 1:
							title = "Medium";
							break;
						case 2:
							title = "High";
							break;
					}
				} else if (_levels.Count == 5) {
					switch (index) {
						case 0:
							title = "Very Low";
							break;
						case 1:
							title = "Low";
							break;
						case 2:
							title = "Medium";
							break;
						case 3:
							title = "High";
							break;
						case 4:
							title = "Very High";
							break;
					}
				} else if (_levels.Count == 7) {
					switch (index) {
						case 0:
							title = "Very Low";
							break;
						case 1:
							title = "Low";
							break;
						case 2:
							title = "Low-Medium";
							break;
						case 3:
							title = "Medium";
							break;
						case 4:
							title = "Medium-High";
							break;
						case 5:
							title = "High";
							break;
						case 6:
							title = "Very High";
							break;
					}
				}
				return title;
			}

			/// <summary>
			/// For example a theme named "Heat" with five colours shows as "Heat - 5 levels".
			/// </summary>
			public override string ToString() {
				return string.Format("{0} - {1} levels", _name, _levels.Count);
			}
		}

		#endregion Serialisation classes
	}
}
