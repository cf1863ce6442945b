/*
 * Holder types nested in FormRiskMapping that carry risk-mapping choices and settings; apart from
 * two ToString overrides they have no behaviour of their own. MappingSettings gathers the options
 * for a mapping run and keeps lists of DataOverlayAttribute and ItemTest entries. ChoiceItem pairs
 * a key and value with the text shown for it, and RiskClassSet groups value and code lists under a
 * layer name.
 */
using System;
using System.Collections.Generic;
using System.Windows.Forms;

namespace Talbenor.RiskModeller
{
	#region "Form Definition"
	public partial class FormRiskMapping : System.Windows.Forms.Form
	{
		#region "Internal Structures"

		/// <summary>
		/// Pairs an overlay with one of its properties; instances are collected in
		/// MappingSettings.DataOverlayAttributes. Both strings are null until set.
		/// </summary>
		private sealed class DataOverlayAttribute
		{
			public DataOverlayAttribute() { }
			public string Overlay { get; set; }
			public string Property { get; set; }
		}
		/// <summary>
		/// A list or combo box that shows items through ToString displays only the label, while the
		/// item itself still carries its key and value.
		/// </summary>
		private sealed class ChoiceItem
		{
			private readonly string key;
			private readonly string value;
			private readonly string label;

			public ChoiceItem(string key, string value, string label)
			{
				this.key = key;
				this.value = value;
				this.label = label;
			}
			public override string ToString()
			{
				return this.label;
			}
		}
		/// <summary>
		/// Carries one array of strings; Values stays null until assigned, and
		/// MappingSettings.ItemTests holds a list of these.
		/// </summary>
		private sealed class ItemTest
		{
			public ItemTest() { }
			public string[] Values { get; set; }
		}
		/// <summary>
		/// All five lists are created empty by the constructor, so they are never null, and the
		/// layer name is fixed once the object is built.
		/// </summary>
		private sealed class RiskClassSet
		{
			private readonly string layerName;
			private readonly List<string> stringItems;
			private readonly List<string> stringValues;
			private readonly List<int> intItems;
			private readonly List<int> intValues;
			private readonly List<int> intCodes;

			public RiskClassSet(string layerName)
			{
				this.layerName = layerName;
				this.stringItems = new List<string>();
				this.stringValues = new List<string>();
				this.intItems = new List<int>();
				this.intValues = new List<int>();
				this.intCodes = new List<int>();
			}

			/// <summary>
			/// Fills a resource format string with the layer name as argument 0 and the number of
			/// string items as argument 1; for a layer "Roads" holding 3 string items the arguments
			/// are ("Roads", 3).
			/// </summary>
			public override string ToString()
			{
				return string.Format(StringResources.GetString(1242261999), this.layerName, this.stringItems.Count);
			}
		}

		/// <summary>
		/// Plain settings bag: the constructor sets nothing, so strings and lists start null,
		/// numbers at zero and flags false until a caller assigns them.
		/// </summary>
		private sealed class MappingSettings
		{
			public MappingSettings() { }
			public string RiskType { get; set; }
			public string Property { get; set; }
			public string ReferenceOverlay { get; set; }
			public bool NewOverlay { get; set; }
			public bool PolygonSubstitution { get; set; }
			public string PointOverlayFilter { get; set; }
			public string PointOverlaySpatialFilter { get; set; }
			public string PolygonOverlay { get; set; }
			public string PolygonOverlayFilter { get; set; }
			public bool CreateCircles { get; set; }
			public int CircleRadius { get; set; }
			public List<DataOverlayAttribute> DataOverlayAttributes { get; set; }
			public bool ShowRelativeValuesColumn { get; set; }
			public List<ItemTest> ItemTests { get; set; }
			public string DataOverlay { get; set; }
			public string DataAttribute1 { get; set; }
			public string DataAttribute2 { get; set; }
			public string DataAttribute3 { get; set; }
			public string FatalitiesProperty { get; set; }
			public bool FatalitiesWeighted { get; set; }
			public string FatalitiesWeightBy { get; set; }
			public string CasualtiesProperty { get; set; }
			public bool CasualtiesWeighted { get; set; }
			public string CasualtiesWeightBy { get; set; }
			public string RescuesProperty { get; set; }
			public bool RescuesWeighted { get; set; }
			public string RescuesWeightBy { get; set; }
			public string Calculation { get; set; }
			public string CalculationArea { get; set; }
			public string CalculationProperty { get; set; }
			public string SnapDistance { get; set; }
			public bool DensityReport { get; set; }
			public string DensityUnit { get; set; }
			public string DensityClass { get; set; }
			public string DensitySubClass { get; set; }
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
		#endregion
	}
	#endregion
}
