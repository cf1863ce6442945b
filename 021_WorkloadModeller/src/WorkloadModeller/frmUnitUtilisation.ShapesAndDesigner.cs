/*
 * Draws an hourly chart overlay onto an Excel chart through its Shapes collection, and holds the
 * form's control wiring. DrawHourGrid, DrawDashedLine, AddDateLabels, DrawIncidentBars and
 * DrawShiftBars add lines, rectangles and text boxes at positions in points that the caller passes
 * in. Shapes that carry text are styled by FormatShapeText and named through SetShapeName, which
 * ignores naming errors. Three of the drawing methods catch their own exceptions and show them in
 * a message box, so the caller can go on drawing after one part fails. The rest of the file builds
 * the form's controls, saves one checkbox state to the profile, disposes components, and wraps
 * control fields in synchronized getter and setter pairs that move event handlers onto a
 * replacement control.
 */
using System;
using System.Windows.Forms;
using System.Data;
using Talbenor.SIS.GisLink;
using System.Runtime.CompilerServices;
using Talbenor.WorkloadModeller.UserInterface;
using Talbenor.WorkloadModeller.Utilities;
using System.Collections.Generic;
using System.Globalization;

namespace WorkloadModeller
{
	public partial class frmUnitUtilisation : Form
	{

		/// <summary>
		/// The shape is only read through the ref parameter and is styled in place, so the caller's
		/// variable still refers to the same shape afterwards. Callers pass a shape they have just
		/// added, either a text box or a rectangle.
		/// </summary>
		private void FormatShapeText(ref Microsoft.Office.Interop.Excel.Shape st_newShape, LabelPlacement ae_HJust, string s_Text, bool b_ShowAs24h_Italic)
		{
			// Characters() is called again for each setting, so each of these three lines acts on
			// the frame's whole current text.
			st_newShape.TextFrame.Characters().Text = s_Text;
			st_newShape.TextFrame.Characters().Font.Color = 1;
			st_newShape.TextFrame.Characters().Font.Size = 10;
			// Any placement not listed here keeps the shape's existing alignment.
			switch (ae_HJust)
			{
				case LabelPlacement.eLeftJust:
					st_newShape.TextFrame.HorizontalAlignment = Microsoft.Office.Interop.Excel.XlHAlign.xlHAlignLeft;
					st_newShape.TextFrame.VerticalAlignment = Microsoft.Office.Interop.Excel.XlVAlign.xlVAlignCenter;
					break;
				case LabelPlacement.eLeftJustTop:
					st_newShape.TextFrame.HorizontalAlignment = Microsoft.Office.Interop.Excel.XlHAlign.xlHAlignLeft;
					st_newShape.TextFrame.VerticalAlignment = Microsoft.Office.Interop.Excel.XlVAlign.xlVAlignTop;
					break;
				case LabelPlacement.eCenterJustTop:
					st_newShape.TextFrame.HorizontalAlignment = Microsoft.Office.Interop.Excel.XlHAlign.xlHAlignCenter;
					st_newShape.TextFrame.VerticalAlignment = Microsoft.Office.Interop.Excel.XlVAlign.xlVAlignTop;
					break;
			}
			// A white fill at full transparency and a white outline make the text box show only
			// its text over the chart.
			st_newShape.Fill.ForeColor.RGB = System.Drawing.ColorTranslator.ToOle(System.Drawing.Color.FromArgb(255, 255, 255));
			st_newShape.Fill.Transparency = 1;
			st_newShape.Line.ForeColor.RGB = System.Drawing.ColorTranslator.ToOle(System.Drawing.Color.FromArgb(255, 255, 255));
			// Margins are set to zero so the text lines up exactly with the x and y values the
			// caller passes in.
			st_newShape.TextFrame.MarginLeft = 0;
			st_newShape.TextFrame.MarginRight = 0;
			st_newShape.TextFrame.MarginTop = 0;
			st_newShape.TextFrame.MarginBottom = 0;

			// Italic is only ever switched on here. Passing false does not clear italic that a
			// shape already has.
			if (b_ShowAs24h_Italic)
			{
				st_newShape.TextFrame.Characters().Font.Italic = true;
			}

			return;
		} // FormatShapeText


		/// <summary>
		/// Draws a 24-hour ruler. s_Start and s_End are the horizontal extent, and each vertical
		/// line runs from s_Y1 to the baseline at s_Y2. One call adds 51 shapes: the baseline, 25
		/// vertical lines and 25 hour labels.
		/// </summary>
		private void DrawHourGrid(Microsoft.Office.Interop.Excel.Chart st_Chart, float s_Start, float s_Y1, float s_End, float s_Y2)
		{
			try
			{
				Microsoft.Office.Interop.Excel.Shape xluShape;
				float xs_Interval;
				float xs_X;
				int xi_HoursB4;

				// The baseline is drawn once along s_Y2, before the loop, and the hour lines then
				// run from s_Y1 down to it.
				xluShape = st_Chart.Shapes.AddLine(s_Start, s_Y2, s_End, s_Y2);
				// Both the baseline and every vertical line are drawn in black.
				xluShape.Line.ForeColor.RGB = System.Drawing.ColorTranslator.ToOle(System.Drawing.Color.FromArgb(0, 0, 0));
				xluShape.Line.DashStyle = Microsoft.Office.Core.MsoLineDashStyle.msoLineSolid;

				// The span is split into 24 equal hour columns; with s_Start 100 and s_End 580
				// each hour is 20 points wide.
				xs_Interval = (s_End - s_Start) / 24;
				// The loop runs 25 times, from 0 to 24 inclusive, because 24 columns need 25
				// vertical lines, one at each edge.
				for (xi_HoursB4 = 0; xi_HoursB4 <= 24; xi_HoursB4++)
				{
					// With the example above, where s_Start is 100 and the interval is 20, hour 3
					// is drawn at x = 100 + 3 * 20 = 160 and hour 24 at 580, which is s_End.
					xs_X = s_Start + ((xi_HoursB4) * xs_Interval);
					xluShape = st_Chart.Shapes.AddLine(xs_X, s_Y1, xs_X, s_Y2);
					xluShape.Line.ForeColor.RGB = System.Drawing.ColorTranslator.ToOle(System.Drawing.Color.FromArgb(0, 0, 0));
					// Only the two outer lines, at hour 0 and hour 24, are solid so they frame the
					// grid; the inner hour lines are dotted.
					if (xi_HoursB4 == 0 | xi_HoursB4 == 24)
					{
						xluShape.Line.DashStyle = Microsoft.Office.Core.MsoLineDashStyle.msoLineSolid;
					}
					else
					{
						xluShape.Line.DashStyle = Microsoft.Office.Core.MsoLineDashStyle.msoLineRoundDot;
					}

					// The 40-point-wide label box starts 20 points left of the line, so the hour
					// text sits centred under it, 2 points below the baseline.
					Microsoft.Office.Interop.Excel.Shape shp_Shape2 = st_Chart.Shapes.AddTextbox(Microsoft.Office.Core.MsoTextOrientation.msoTextOrientationHorizontal, xs_X - 20, s_Y2 + 2, 40, 22);
					// The label text is formatted from the loop counter, so the last label is for
					// hour 24 and not 0.
					FormatShapeText(ref shp_Shape2, LabelPlacement.eCenterJustTop, string.Format(EmbeddedStringLoader.GetString(942296030), xi_HoursB4), false);
					// The name is built from the hour number, so each label drawn in one call gets
					// a different name.
					SetShapeName(shp_Shape2, string.Format(EmbeddedStringLoader.GetString(942296035), xi_HoursB4));
				}
			}
			catch (Exception ex)
			{
				// Drawing errors are reported to the user and not rethrown, so a failure here does
				// not stop the caller from drawing the rest of the chart.
				ModellerUtilities.ShowMessage(string.Format(EmbeddedStringLoader.GetString(942296057), EmbeddedStringLoader.GetString(942362984), ex.Message), MessageBoxButtons.OK, MessageBoxIcon.Error);
			}
			// Shapes added before an exception stay on the chart, because nothing here removes
			// them.
			return;
		} // DrawHourGrid


		/// <summary>
		/// Adds one light grey system-dash horizontal line at s_Y. There is no try/catch here, so
		/// unlike DrawHourGrid, an Excel error reaches the caller.
		/// </summary>
		private void DrawDashedLine(Microsoft.Office.Interop.Excel.Chart st_Chart, float s_Start, float s_Y, float s_End)
		{

			Microsoft.Office.Interop.Excel.Shape st_Shape;
			st_Shape = st_Chart.Shapes.AddLine(s_Start, s_Y, s_End, s_Y);
			st_Shape.Line.ForeColor.RGB = System.Drawing.ColorTranslator.ToOle(System.Drawing.Color.FromArgb(225, 225, 225));
			st_Shape.Line.DashStyle = Microsoft.Office.Core.MsoLineDashStyle.msoLineSysDash;
			return;
		} // DrawDashedLine


		/// <summary>
		/// Draws a column of date labels at ai_X. The values in _as_DateTimes are OLE Automation
		/// dates and are turned into DateTime by FromOADate before formatting. There is no
		/// try/catch, so errors reach the caller.
		/// </summary>
		private void AddDateLabels(Microsoft.Office.Interop.Excel.Chart st_Chart, double[] _as_DateTimes, string[] as_TheLabels, int ai_Count, float ai_X, float ai_IntTopMargin, float ai_TextHeight, float ai_Y)
		{

			string xs_DT;
			int xi_Iter, xi_Limit;

			// ai_Count sets how many labels are drawn; both arrays must hold at least that many
			// entries, and a count of zero draws nothing.
			for (xi_Iter = 0, xi_Limit = ai_Count - 1; xi_Iter <= xi_Limit; xi_Iter++)
			{
				// For example, with ai_IntTopMargin 30 and ai_TextHeight 15, the label at index 2
				// is placed with its top at 30 + 15 * 2 = 60. Each box is 40 points wide and ai_Y
				// high.
				xs_DT = string.Format(EmbeddedStringLoader.GetString(942295681), (DateTime.FromOADate(_as_DateTimes[xi_Iter])));
				// Each date label sits one text height lower than the one before, starting at
				// ai_IntTopMargin.
				Microsoft.Office.Interop.Excel.Shape shp_Shape = st_Chart.Shapes.AddTextbox(Microsoft.Office.Core.MsoTextOrientation.msoTextOrientationHorizontal, ai_X, ai_IntTopMargin + (ai_TextHeight * xi_Iter), 40, ai_Y);
				// The label is italic only when the formatted date text matches one fixed string,
				// compared ignoring case, width and kana type in the current culture.
				FormatShapeText(ref shp_Shape, LabelPlacement.eLeftJust, xs_DT, string.Compare(xs_DT, EmbeddedStringLoader.GetString(942345816), CultureInfo.CurrentCulture, CompareOptions.IgnoreWidth | CompareOptions.IgnoreCase | CompareOptions.IgnoreKanaType) == 0);
				// The name joins the matching as_TheLabels entry with the formatted date, so
				// as_TheLabels must also hold at least ai_Count entries.
				SetShapeName(shp_Shape, string.Format(EmbeddedStringLoader.GetString(942295961), as_TheLabels[xi_Iter], xs_DT));
			}

			return;
		} // AddDateLabels


		/// <summary>
		/// Draws a key on the chart. It starts with a heading box at ai_IntTopMargin that is six
		/// text widths wide. Below it comes one colour swatch and label per listed category, then
		/// optional uninitialised and off-shift rows. Swatches are 50 wide and ai_RectHeight high.
		/// Label widths are counted in multiples of ai_TextWidth.
		/// </summary>
		private void DrawIncidentBars(Microsoft.Office.Interop.Excel.Chart st_Chart, float ai_X, float ai_IntTopMargin, float ai_Y, float ai_RectHeight, float ai_RectWidth, float ai_TextWidth, bool ab_OffShift, List<string> xao_exclCats, bool ab_UnInitialised)
		{
			try
			{
				float xs_RectTopIter;
				float xs_CatWidth;
				

				// draw the category colours box
				Microsoft.Office.Interop.Excel.Shape shp_S1 = st_Chart.Shapes.AddShape(Microsoft.Office.Core.MsoAutoShapeType.msoShapeRectangle, ai_X, ai_IntTopMargin, ai_TextWidth * 6, ai_Y - 4);
				FormatShapeText(ref shp_S1, LabelPlacement.eLeftJust, EmbeddedStringLoader.GetString(942295992), false);
				SetShapeName(shp_S1, EmbeddedStringLoader.GetString(942295885));

				// Draw the individual colours
				xs_CatWidth = 50;
				xs_RectTopIter = ai_IntTopMargin;
				// Categories are visited in ExcelOptions order, so the key rows follow that order
				// and not the order of xao_exclCats.
				for (int xi_IncidentCategoryIndex = 0, loopTo = ModellerUtilities.ExcelOptions.IncidentCategoryCount - 1; xi_IncidentCategoryIndex <= loopTo; xi_IncidentCategoryIndex++)
				{
					// Only categories found in xao_exclCats get a key row; every other category is
					// skipped and takes up no vertical space.
					if (xao_exclCats.Contains(ModellerUtilities.ExcelOptions.IncidentCategory(xi_IncidentCategoryIndex)))
					{
						// xs_RectTopIter moves down by ai_Y before each row is drawn, so the first
						// row is one row below the heading box at ai_IntTopMargin.
						xs_RectTopIter += ai_Y;

						Microsoft.Office.Interop.Excel.Shape shp_Shape = st_Chart.Shapes.AddShape(Microsoft.Office.Core.MsoAutoShapeType.msoShapeRectangle, ai_X, xs_RectTopIter, xs_CatWidth, ai_RectHeight);
						string str_incidentCategory = ModellerUtilities.ExcelOptions.IncidentCategory(xi_IncidentCategoryIndex);
						// Fill and outline use the same colour, which is looked up from the
						// category name, so the swatch shows no separate border.
						shp_Shape.Fill.ForeColor.RGB = System.Drawing.ColorTranslator.ToOle(System.Drawing.Color.FromArgb(ModellerUtilities.ExcelOptions.IncidentCategoryR(str_incidentCategory), ModellerUtilities.ExcelOptions.IncidentCategoryG(str_incidentCategory), ModellerUtilities.ExcelOptions.IncidentCategoryB(str_incidentCategory)));
						shp_Shape.Line.ForeColor.RGB = System.Drawing.ColorTranslator.ToOle(System.Drawing.Color.FromArgb(ModellerUtilities.ExcelOptions.IncidentCategoryR(str_incidentCategory), ModellerUtilities.ExcelOptions.IncidentCategoryG(str_incidentCategory), ModellerUtilities.ExcelOptions.IncidentCategoryB(str_incidentCategory)));

						SetShapeName(shp_Shape, string.Format(EmbeddedStringLoader.GetString(942295896), str_incidentCategory));

						// The label box starts one text width to the right of the 50-point colour
						// swatch, and its width grows with the category name length.
						Microsoft.Office.Interop.Excel.Shape shp_Cat = st_Chart.Shapes.AddShape(Microsoft.Office.Core.MsoAutoShapeType.msoShapeRectangle, ai_X + xs_CatWidth + ai_TextWidth, xs_RectTopIter - 2f, str_incidentCategory.Length * ai_TextWidth, ai_Y - 4);
						// For example, with ai_X 10, ai_TextWidth 6 and a category name of 8
						// characters, the label starts at 10 + 50 + 6 = 66 and is 48 wide. Its top
						// is 2 points above the swatch, and it is ai_Y - 4 high.
						FormatShapeText(ref shp_Cat, LabelPlacement.eLeftJustTop, str_incidentCategory, false);
						SetShapeName(shp_Cat, string.Format(EmbeddedStringLoader.GetString(942295934), str_incidentCategory));
					}
				}

				// draw uninitialised box
				if (ab_UnInitialised)
				{
					// The uninitialised and off-shift rows follow on from wherever the category
					// rows stopped, so their order on the key matches the order of these blocks.
					xs_RectTopIter += ai_Y;
					// The uninitialised swatch takes its colour from the same category colour
					// lookups, using a fixed category key. It therefore follows the configured
					// colours like any other category.
					Microsoft.Office.Interop.Excel.Shape shp_SUnInit = st_Chart.Shapes.AddShape(Microsoft.Office.Core.MsoAutoShapeType.msoShapeRectangle, ai_X, xs_RectTopIter, xs_CatWidth, ai_RectHeight);
					shp_SUnInit.Fill.ForeColor.RGB = System.Drawing.ColorTranslator.ToOle(System.Drawing.Color.FromArgb(ModellerUtilities.ExcelOptions.IncidentCategoryR(EmbeddedStringLoader.GetString(942390288)), ModellerUtilities.ExcelOptions.IncidentCategoryG(EmbeddedStringLoader.GetString(942390288)), ModellerUtilities.ExcelOptions.IncidentCategoryB(EmbeddedStringLoader.GetString(942390288))));
					shp_SUnInit.Line.ForeColor.RGB = System.Drawing.ColorTranslator.ToOle(System.Drawing.Color.FromArgb(ModellerUtilities.ExcelOptions.IncidentCategoryR(EmbeddedStringLoader.GetString(942390288)), ModellerUtilities.ExcelOptions.IncidentCategoryG(EmbeddedStringLoader.GetString(942390288)), ModellerUtilities.ExcelOptions.IncidentCategoryB(EmbeddedStringLoader.GetString(942390288))));
					SetShapeName(shp_SUnInit, EmbeddedStringLoader.GetString(942295829));

					// This label's width is a fixed 11 text widths and is not derived from its
					// text length, unlike the category labels.
					Microsoft.Office.Interop.Excel.Shape shp_Shape = st_Chart.Shapes.AddShape(Microsoft.Office.Core.MsoAutoShapeType.msoShapeRectangle, ai_X + xs_CatWidth + ai_TextWidth, xs_RectTopIter - 2f, 11 * ai_TextWidth, ai_Y - 4);
					FormatShapeText(ref shp_Shape, LabelPlacement.eLeftJustTop, EmbeddedStringLoader.GetString(942295867), false);
					SetShapeName(shp_Shape, EmbeddedStringLoader.GetString(942296277));
				}

				// draw offshift box
				if (ab_OffShift)
				{
					xs_RectTopIter += ai_Y;
					// The off-shift swatch is the same grey as the shift break bars in
					// DrawShiftBars, so the key matches the chart.
					Microsoft.Office.Interop.Excel.Shape shp_SOffShift = st_Chart.Shapes.AddShape(Microsoft.Office.Core.MsoAutoShapeType.msoShapeRectangle, ai_X, xs_RectTopIter, xs_CatWidth, ai_RectHeight);
					shp_SOffShift.Fill.ForeColor.RGB =System.Drawing.ColorTranslator.ToOle(System.Drawing.Color.FromArgb(192, 192, 192));
					shp_SOffShift.Line.ForeColor.RGB = System.Drawing.ColorTranslator.ToOle(System.Drawing.Color.FromArgb(192, 192, 192));
					SetShapeName(shp_SOffShift, EmbeddedStringLoader.GetString(942296308));

					// The off-shift label is likewise a fixed 6 text widths wide.
					Microsoft.Office.Interop.Excel.Shape shp_Shape = st_Chart.Shapes.AddShape(Microsoft.Office.Core.MsoAutoShapeType.msoShapeRectangle, ai_X + xs_CatWidth + ai_TextWidth, xs_RectTopIter - 2f, 6 * ai_TextWidth, ai_Y - 4);
					FormatShapeText(ref shp_Shape, LabelPlacement.eLeftJustTop, EmbeddedStringLoader.GetString(942296205), false);
					SetShapeName(shp_Shape, EmbeddedStringLoader.GetString(942296220));
				}
			}
			catch (Exception ex)
			{
				// As in DrawHourGrid, key shapes drawn before the failure are left on the chart.
				ModellerUtilities.ShowMessage(string.Format(EmbeddedStringLoader.GetString(942296240), EmbeddedStringLoader.GetString(942362984), ex.Message), MessageBoxButtons.OK, MessageBoxIcon.Error);
			}
			return;
		} // DrawIncidentBars


		/// <summary>
		/// Draws one grey rectangle for each break in the resource's shift pattern on s_DateToShow.
		/// Each rectangle is placed at ai_IntTopMargin and is ai_Y high. ai_Range is the width in
		/// points that stands for one whole day.
		/// </summary>
		private void DrawShiftBars(Microsoft.Office.Interop.Excel.Chart st_Chart, ClassShifts clsShifts, string resource_id, string shift_pattern, string s_DateToShow, float ai_X, float ai_IntTopMargin, float ai_Range, float ai_Y)
		{
			try
			{
				int xi_ShiftPatternID;
				List<double> xla_BrkFrom, xla_BrkTo;
				Microsoft.Office.Interop.Excel.Shape shp_S1;

				// The shift id is looked up from both the resource and the pattern name, so the
				// same pattern name can give different ids for different resources.
				xi_ShiftPatternID = ModellerUtilities.ApplianceShifts.GetApplianceShiftId(resource_id, shift_pattern);
				// A lookup result of -1 means there is no shift pattern for this resource, so no
				// bars are drawn.
				if (xi_ShiftPatternID != -1)
				{
					// New lists are made on each call, so break slots from an earlier call never
					// carry over into this one.
					xla_BrkFrom = new List<double>();
					xla_BrkTo = new List<double>();

					// The two lists are filled in step, so index i of xla_BrkFrom and xla_BrkTo
					// describe the same break.
					clsShifts.getShiftDaySlots(xi_ShiftPatternID, s_DateToShow, xla_BrkFrom, xla_BrkTo);

					for (int xi_Iter = 0, loopTo = xla_BrkFrom.Count - 1; xi_Iter <= loopTo; xi_Iter++)
					{
						// Break start and end are fractions of the day multiplied by ai_Range;
						// with ai_Range 480 a break from 0.5 to 0.5625 starts 240 points after
						// ai_X and is 30 points wide.
						shp_S1 = st_Chart.Shapes.AddShape(Microsoft.Office.Core.MsoAutoShapeType.msoShapeRectangle, (float)(ai_X + xla_BrkFrom[xi_Iter] * ai_Range), ai_IntTopMargin, (float)((ai_Range) * (xla_BrkTo[xi_Iter] - xla_BrkFrom[xi_Iter])), ai_Y);
						// Fill and outline share the grey used for the off-shift key swatch in
						// DrawIncidentBars.
						shp_S1.Fill.ForeColor.RGB = System.Drawing.ColorTranslator.ToOle(System.Drawing.Color.FromArgb(192, 192, 192));
						shp_S1.Line.ForeColor.RGB = System.Drawing.ColorTranslator.ToOle(System.Drawing.Color.FromArgb(192, 192, 192));

						// Shape names are set after the fill, so a naming failure inside
						// SetShapeName leaves the bar already drawn.
						SetShapeName(shp_S1, string.Format(EmbeddedStringLoader.GetString(942296146), shift_pattern, (DateTime.FromOADate(xla_BrkFrom[xi_Iter])).ToString(EmbeddedStringLoader.GetString(942361871)), (DateTime.FromOADate(xla_BrkTo[xi_Iter])).ToString(EmbeddedStringLoader.GetString(942361871))));
					}
				}

			}
			catch (Exception ex)
			{
				// Bars drawn before the failure remain on the chart.
				ModellerUtilities.ShowMessage(string.Format(EmbeddedStringLoader.GetString(942296186), EmbeddedStringLoader.GetString(942362984), ex.Message), MessageBoxButtons.OK, MessageBoxIcon.Error);
			}
			return;
		} // DrawShiftBars


		/// <summary>
		/// Name assignment errors are swallowed, so a name that cannot be set leaves the shape
		/// unnamed but still drawn.
		/// </summary>
		private void SetShapeName(Microsoft.Office.Interop.Excel.Shape shp_Shape, string s_Name)
		{
			// Excel can reject a name, for example one that is too long. That exception is dropped
			// here so that the drawing methods do not fail on it.
			try
			{
				shp_Shape.Name = s_Name;
			}
			catch (Exception)
			{
			}
			return;
		} // SetShapeName
		/// <summary>
		/// The checkbox state is written to the profile each time it changes, so the choice carries
		/// over to later sessions.
		/// </summary>
		private void OnIncludeDatesChanged(object sender, EventArgs e)
		{
			// The two values written here are the same pair that the profile flags in
			// CountIncidentsByWeekday are compared against.
			if (HeaderCheck.Checked)
			{
				DesktopBridge.SetProfileString(gisDesktop, EmbeddedStringLoader.GetString(942355553), EmbeddedStringLoader.GetString(942360601));
			}
			else
			{
				DesktopBridge.SetProfileString(gisDesktop, EmbeddedStringLoader.GetString(942355553), EmbeddedStringLoader.GetString(942360668));
			}
		}

		/// <summary>
		/// Clean up any resources being used.
		/// </summary>
		/// <param name="disposing">true if managed resources should be disposed; otherwise, false.</param>
		[System.Diagnostics.DebuggerNonUserCode]
		protected override void Dispose(bool disposing)
		{
			// base.Dispose runs in the finally block, so the form's own cleanup still happens if
			// disposing the components throws.
			try
			{
				// components is null until InitializeComponent has run, and it is disposed only on
				// the explicit dispose path.
				if (disposing && (components != null))
				{
					components.Dispose();
				}
			}
			finally
			{
				base.Dispose(disposing);
			}
		}

		#region Windows Form Designer generated code

		/// <summary>
		/// Required method for Designer support - do not modify
		/// the contents of this method with the code editor.
		/// </summary>
		[System.Diagnostics.DebuggerStepThrough]
		private void InitializeComponent()
		{
			this.components = new System.ComponentModel.Container();
			System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(frmUnitUtilisation));
			this.ConfirmButton = new System.Windows.Forms.Button();
			this.ScaleLabel = new System.Windows.Forms.Label();
			this.ValueTextBox = new System.Windows.Forms.TextBox();
			this.OptionOneRadio = new System.Windows.Forms.RadioButton();
			this.OptionTwoRadio = new System.Windows.Forms.RadioButton();
			this.CaptionLabel = new System.Windows.Forms.Label();
			this.PeriodCombo = new System.Windows.Forms.ComboBox();
			this.ModeLabel = new System.Windows.Forms.Label();
			this.IntervalComboBox = new System.Windows.Forms.ComboBox();
			this.SaveDialog = new System.Windows.Forms.SaveFileDialog();
			this.IncludeCheck = new System.Windows.Forms.CheckBox();
			this.CancelButton = new System.Windows.Forms.Button();
			this.ExportRadio = new System.Windows.Forms.RadioButton();
			this.OptionFourRadio = new System.Windows.Forms.RadioButton();
			this.OptionsPanel = new System.Windows.Forms.Panel();
			this.PanelCheckBox = new System.Windows.Forms.CheckBox();
			this.PanelLabel = new System.Windows.Forms.Label();
			this.BrowseButton = new System.Windows.Forms.Button();
			this.FilePathLabel = new System.Windows.Forms.Label();
			this.AllUnitsRadio = new System.Windows.Forms.RadioButton();
			this.DatePicker = new System.Windows.Forms.DateTimePicker();
			this.HeaderCheck = new System.Windows.Forms.CheckBox();
			this.HelpTips = new System.Windows.Forms.ToolTip(this.components);
			this.OptionsPanel.SuspendLayout();
			this.SuspendLayout();
			// 
			// ConfirmButton
			// 
			this.ConfirmButton.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
			this.ConfirmButton.Location = new System.Drawing.Point(239, 344);
			this.ConfirmButton.Name = EmbeddedStringLoader.GetString(942370682);
			this.ConfirmButton.Size = new System.Drawing.Size(81, 26);
			this.ConfirmButton.TabIndex = 0;
			this.ConfirmButton.Text = EmbeddedStringLoader.GetString(942364379);
			this.ConfirmButton.UseVisualStyleBackColor = true;
			this.ConfirmButton.Click += new System.EventHandler(this.OnCancelClick);
			// 
			// ScaleLabel
			// 
			this.ScaleLabel.AutoSize = true;
			this.ScaleLabel.Location = new System.Drawing.Point(86, 95);
			this.ScaleLabel.Name = EmbeddedStringLoader.GetString(942343245);
			this.ScaleLabel.Size = new System.Drawing.Size(93, 13);
			this.ScaleLabel.TabIndex = 9;
			this.ScaleLabel.Text = EmbeddedStringLoader.GetString(942296091);
			// 
			// ValueTextBox
			// 
			this.ValueTextBox.Location = new System.Drawing.Point(185, 92);
			this.ValueTextBox.Name = EmbeddedStringLoader.GetString(942296125);
			this.ValueTextBox.Size = new System.Drawing.Size(32, 20);
			this.ValueTextBox.TabIndex = 8;
			this.ValueTextBox.TabStop = false;
			this.ValueTextBox.Leave += new System.EventHandler(this.OnApplyValue);
			// 
			// OptionOneRadio
			// 
			this.OptionOneRadio.AutoSize = true;
			this.OptionOneRadio.Location = new System.Drawing.Point(64, 66);
			this.OptionOneRadio.Name = EmbeddedStringLoader.GetString(942296532);
			this.OptionOneRadio.Size = new System.Drawing.Size(153, 17);
			this.OptionOneRadio.TabIndex = 5;
			this.OptionOneRadio.TabStop = true;
			this.OptionOneRadio.Text = EmbeddedStringLoader.GetString(942296545);
			this.OptionOneRadio.UseVisualStyleBackColor = true;
			this.OptionOneRadio.CheckedChanged += new System.EventHandler(this.OnExportModeChanged);
			// 
			// OptionTwoRadio
			// 
			this.OptionTwoRadio.AutoSize = true;
			this.OptionTwoRadio.Location = new System.Drawing.Point(64, 42);
			this.OptionTwoRadio.Name = EmbeddedStringLoader.GetString(942296460);
			this.OptionTwoRadio.Size = new System.Drawing.Size(160, 17);
			this.OptionTwoRadio.TabIndex = 4;
			this.OptionTwoRadio.TabStop = true;
			this.OptionTwoRadio.Text = EmbeddedStringLoader.GetString(942296474);
			this.OptionTwoRadio.UseVisualStyleBackColor = true;
			this.OptionTwoRadio.CheckedChanged += new System.EventHandler(this.OnExportModeChanged);
			// 
			// CaptionLabel
			// 
			this.CaptionLabel.AutoSize = true;
			this.CaptionLabel.Location = new System.Drawing.Point(7, 14);
			this.CaptionLabel.Name = EmbeddedStringLoader.GetString(942373180);
			this.CaptionLabel.Size = new System.Drawing.Size(0, 13);
			this.CaptionLabel.TabIndex = 5;
			// 
			// PeriodCombo
			// 
			this.PeriodCombo.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
			this.PeriodCombo.FormattingEnabled = true;
			this.PeriodCombo.Location = new System.Drawing.Point(46, 13);
			this.PeriodCombo.Name = EmbeddedStringLoader.GetString(942344558);
			this.PeriodCombo.Size = new System.Drawing.Size(276, 21);
			this.PeriodCombo.TabIndex = 2;
			this.PeriodCombo.SelectedIndexChanged += new System.EventHandler(this.HandleSelectionChanged);
			// 
			// ModeLabel
			// 
			this.ModeLabel.AutoSize = true;
			this.ModeLabel.Location = new System.Drawing.Point(1, 9);
			this.ModeLabel.Name = EmbeddedStringLoader.GetString(942367356);
			this.ModeLabel.Size = new System.Drawing.Size(60, 13);
			this.ModeLabel.TabIndex = 3;
			this.ModeLabel.Text = EmbeddedStringLoader.GetString(942388347);
			this.ModeLabel.TextAlign = System.Drawing.ContentAlignment.MiddleRight;
			// 
			// IntervalComboBox
			// 
			this.IntervalComboBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
			this.IntervalComboBox.FormattingEnabled = true;
			this.IntervalComboBox.Items.AddRange(new object[] {
            EmbeddedStringLoader.GetString(942296390),
            EmbeddedStringLoader.GetString(942296422),
            EmbeddedStringLoader.GetString(942296325),
            EmbeddedStringLoader.GetString(942296357),
            EmbeddedStringLoader.GetString(942296772),
            EmbeddedStringLoader.GetString(942296795),
            EmbeddedStringLoader.GetString(942296826)});
			this.IntervalComboBox.Location = new System.Drawing.Point(64, 6);
			this.IntervalComboBox.Name = EmbeddedStringLoader.GetString(942296733);
			this.IntervalComboBox.Size = new System.Drawing.Size(153, 21);
			this.IntervalComboBox.TabIndex = 3;
			this.IntervalComboBox.SelectedValueChanged += new System.EventHandler(this.OnUnitSelectionChanged);
			// 
			// IncludeCheck
			// 
			this.IncludeCheck.AutoSize = true;
			this.IncludeCheck.Location = new System.Drawing.Point(73, 228);
			this.IncludeCheck.Name = EmbeddedStringLoader.GetString(942296746);
			this.IncludeCheck.Size = new System.Drawing.Size(152, 17);
			this.IncludeCheck.TabIndex = 6;
			this.IncludeCheck.Text = EmbeddedStringLoader.GetString(942296653);
			this.IncludeCheck.UseVisualStyleBackColor = true;
			this.IncludeCheck.CheckedChanged += new System.EventHandler(this.HandleDetailToggle);
			// 
			// CancelButton
			// 
			this.CancelButton.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left)));
			this.CancelButton.Location = new System.Drawing.Point(16, 344);
			this.CancelButton.Name = EmbeddedStringLoader.GetString(942373289);
			this.CancelButton.Size = new System.Drawing.Size(72, 26);
			this.CancelButton.TabIndex = 32;
			this.CancelButton.Text = EmbeddedStringLoader.GetString(942373190);
			this.CancelButton.UseVisualStyleBackColor = true;
			this.CancelButton.Click += new System.EventHandler(this.OpenCompareWorkbooks);
			// 
			// ExportRadio
			// 
			this.ExportRadio.AutoSize = true;
			this.ExportRadio.Location = new System.Drawing.Point(46, 42);
			this.ExportRadio.Name = EmbeddedStringLoader.GetString(942296687);
			this.ExportRadio.Size = new System.Drawing.Size(108, 17);
			this.ExportRadio.TabIndex = 0;
			this.ExportRadio.TabStop = true;
			this.ExportRadio.Text = EmbeddedStringLoader.GetString(942296591);
			this.ExportRadio.UseVisualStyleBackColor = true;
			this.ExportRadio.CheckedChanged += new System.EventHandler(this.HandleSourceChanged);
			// 
			// OptionFourRadio
			// 
			this.OptionFourRadio.AutoSize = true;
			this.OptionFourRadio.Location = new System.Drawing.Point(46, 205);
			this.OptionFourRadio.Name = EmbeddedStringLoader.GetString(942296612);
			this.OptionFourRadio.Size = new System.Drawing.Size(91, 17);
			this.OptionFourRadio.TabIndex = 34;
			this.OptionFourRadio.TabStop = true;
			this.OptionFourRadio.Text = EmbeddedStringLoader.GetString(942297028);
			this.OptionFourRadio.UseVisualStyleBackColor = true;
			this.OptionFourRadio.CheckedChanged += new System.EventHandler(this.HandleSourceChanged);
			// 
			// OptionsPanel
			// 
			this.OptionsPanel.Controls.Add(this.PanelCheckBox);
			this.OptionsPanel.Controls.Add(this.ScaleLabel);
			this.OptionsPanel.Controls.Add(this.ValueTextBox);
			this.OptionsPanel.Controls.Add(this.IntervalComboBox);
			this.OptionsPanel.Controls.Add(this.OptionOneRadio);
			this.OptionsPanel.Controls.Add(this.ModeLabel);
			this.OptionsPanel.Controls.Add(this.OptionTwoRadio);
			this.OptionsPanel.Controls.Add(this.CaptionLabel);
			this.OptionsPanel.Location = new System.Drawing.Point(69, 62);
			this.OptionsPanel.Name = EmbeddedStringLoader.GetString(942297041);
			this.OptionsPanel.Size = new System.Drawing.Size(235, 140);
			this.OptionsPanel.TabIndex = 35;
			// 
			// PanelCheckBox
			// 
			this.PanelCheckBox.AutoSize = true;
			this.PanelCheckBox.Location = new System.Drawing.Point(64, 115);
			this.PanelCheckBox.Name = EmbeddedStringLoader.GetString(942297068);
			this.PanelCheckBox.Size = new System.Drawing.Size(164, 17);
			this.PanelCheckBox.TabIndex = 10;
			this.PanelCheckBox.Text = EmbeddedStringLoader.GetString(942296965);
			this.PanelCheckBox.UseVisualStyleBackColor = true;
			this.PanelCheckBox.CheckedChanged += new System.EventHandler(this.OnPreviewToggled);
			// 
			// PanelLabel
			// 
			this.PanelLabel.AutoSize = true;
			this.PanelLabel.Location = new System.Drawing.Point(6, 16);
			this.PanelLabel.Name = EmbeddedStringLoader.GetString(942343272);
			this.PanelLabel.Size = new System.Drawing.Size(37, 13);
			this.PanelLabel.TabIndex = 37;
			this.PanelLabel.Text = EmbeddedStringLoader.GetString(942344537);
			// 
			// BrowseButton
			// 
			this.BrowseButton.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
			this.BrowseButton.Location = new System.Drawing.Point(131, 344);
			this.BrowseButton.Name = EmbeddedStringLoader.GetString(942395243);
			this.BrowseButton.Size = new System.Drawing.Size(95, 26);
			this.BrowseButton.TabIndex = 38;
			this.BrowseButton.Text = EmbeddedStringLoader.GetString(942395143);
			this.BrowseButton.UseVisualStyleBackColor = true;
			this.BrowseButton.Click += new System.EventHandler(this.HandleExportClick);
			// 
			// FilePathLabel
			// 
			this.FilePathLabel.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left)));
			this.FilePathLabel.AutoSize = true;
			this.FilePathLabel.ForeColor = System.Drawing.Color.Blue;
			this.FilePathLabel.Location = new System.Drawing.Point(13, 325);
			this.FilePathLabel.Name = EmbeddedStringLoader.GetString(942373751);
			this.FilePathLabel.Size = new System.Drawing.Size(83, 13);
			this.FilePathLabel.TabIndex = 39;
			this.FilePathLabel.Text = EmbeddedStringLoader.GetString(942373640);
			this.FilePathLabel.Visible = false;
			// 
			// AllUnitsRadio
			// 
			this.AllUnitsRadio.AutoSize = true;
			this.AllUnitsRadio.Location = new System.Drawing.Point(46, 252);
			this.AllUnitsRadio.Name = EmbeddedStringLoader.GetString(942296993);
			this.AllUnitsRadio.Size = new System.Drawing.Size(72, 17);
			this.AllUnitsRadio.TabIndex = 40;
			this.AllUnitsRadio.TabStop = true;
			this.AllUnitsRadio.Text = EmbeddedStringLoader.GetString(942296900);
			this.AllUnitsRadio.UseVisualStyleBackColor = true;
			this.AllUnitsRadio.CheckedChanged += new System.EventHandler(this.HandleSourceChanged);
			// 
			// DatePicker
			// 
			this.DatePicker.CustomFormat = string.Empty;
			this.DatePicker.Location = new System.Drawing.Point(69, 276);
			this.DatePicker.Name = EmbeddedStringLoader.GetString(942296916);
			this.DatePicker.Size = new System.Drawing.Size(217, 20);
			this.DatePicker.TabIndex = 41;
			this.DatePicker.Leave += new System.EventHandler(this.UpdateSelectedDateStatus);
			// 
			// HeaderCheck
			// 
			this.HeaderCheck.AutoSize = true;
			this.HeaderCheck.Location = new System.Drawing.Point(69, 302);
			this.HeaderCheck.Name = EmbeddedStringLoader.GetString(942296938);
			this.HeaderCheck.Size = new System.Drawing.Size(244, 17);
			this.HeaderCheck.TabIndex = 42;
			this.HeaderCheck.Text = EmbeddedStringLoader.GetString(942296846);
			this.HeaderCheck.UseVisualStyleBackColor = true;
			this.HeaderCheck.CheckedChanged += new System.EventHandler(this.OnIncludeDatesChanged);
			// 
			// frmUnitUtilisation
			// 
			this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
			this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
			this.ClientSize = new System.Drawing.Size(332, 382);
			this.ControlBox = false;
			this.Controls.Add(this.HeaderCheck);
			this.Controls.Add(this.DatePicker);
			this.Controls.Add(this.AllUnitsRadio);
			this.Controls.Add(this.FilePathLabel);
			this.Controls.Add(this.IncludeCheck);
			this.Controls.Add(this.BrowseButton);
			this.Controls.Add(this.PanelLabel);
			this.Controls.Add(this.PeriodCombo);
			this.Controls.Add(this.OptionsPanel);
			this.Controls.Add(this.OptionFourRadio);
			this.Controls.Add(this.ExportRadio);
			this.Controls.Add(this.CancelButton);
			this.Controls.Add(this.ConfirmButton);
			this.Icon = ((System.Drawing.Icon)(resources.GetObject(EmbeddedStringLoader.GetString(942368919))));
			this.Name = EmbeddedStringLoader.GetString(942296888);
			this.Text = EmbeddedStringLoader.GetString(942293201);
			this.Load += new System.EventHandler(this.frmUnitUtilization_Load);
			this.OptionsPanel.ResumeLayout(false);
			this.OptionsPanel.PerformLayout();
			this.ResumeLayout(false);
			this.PerformLayout();

		}

		#endregion

		/// <summary>
		/// Synchronized locks on the form instance, so these getters and setters never interleave
		/// with one another.
		/// </summary>
		[MethodImpl(MethodImplOptions.Synchronized)]
		internal Button GetConfirmButton()
		{
			// This getter takes the same instance lock as the setter, so it cannot read the field
			// halfway through a swap.
			return ConfirmButton;
		}

		[MethodImpl(MethodImplOptions.Synchronized)]
		internal void SetConfirmButton(Button value)
		{
			// The handler is detached from the old control before the swap, so replacing the
			// control never leaves two subscriptions or one on a control that is no longer in use.
			if (ConfirmButton != null)
			{
				// A new EventHandler for the same method on the same instance counts as equal for
				// removal, so this unsubscribes the handler that was added earlier.
				ConfirmButton.Click -= new EventHandler(OnCancelClick);
			}
			ConfirmButton = value;
			if (ConfirmButton != null)
			{
				ConfirmButton.Click += new EventHandler(OnCancelClick);
			}
		}

		/// <summary>
		/// SetIntervalComboBox below follows the same detach, assign, attach order as
		/// SetConfirmButton, using SelectedValueChanged.
		/// </summary>
		[MethodImpl(MethodImplOptions.Synchronized)]
		internal ComboBox GetIntervalComboBox()
		{
			return IntervalComboBox;
		}

		[MethodImpl(MethodImplOptions.Synchronized)]
		internal void SetIntervalComboBox(ComboBox value)
		{
			if (IntervalComboBox != null)
			{
				IntervalComboBox.SelectedValueChanged -= new EventHandler(OnUnitSelectionChanged);
			}
			// Passing null detaches the handler and leaves the field null, so the matching getter
			// then returns null.
			IntervalComboBox = value;
			if (IntervalComboBox != null)
			{
				IntervalComboBox.SelectedValueChanged += new EventHandler(OnUnitSelectionChanged);
			}
		}

		/// <summary>
		/// The getter and setter names differ from the field they wrap. This pair reads and
		/// replaces PeriodCombo and moves its SelectedIndexChanged handler.
		/// </summary>
		[MethodImpl(MethodImplOptions.Synchronized)]
		internal ComboBox GetUnitComboBox()
		{
			return PeriodCombo;
		}

		[MethodImpl(MethodImplOptions.Synchronized)]
		internal void SetUnitComboBox(ComboBox value)
		{
			if (PeriodCombo != null)
			{
				PeriodCombo.SelectedIndexChanged -= new EventHandler(HandleSelectionChanged);
			}
			PeriodCombo = value;
			if (PeriodCombo != null)
			{
				PeriodCombo.SelectedIndexChanged += new EventHandler(HandleSelectionChanged);
			}
		}

		[MethodImpl(MethodImplOptions.Synchronized)]
		internal RadioButton GetOptionOneRadio()
		{
			return OptionOneRadio;
		}

		/// <summary>
		/// OptionOneRadio and OptionTwoRadio both use OnExportModeChanged. Replacing one radio
		/// button leaves the other's subscription as it was.
		/// </summary>
		[MethodImpl(MethodImplOptions.Synchronized)]
		internal void SetOptionOneRadio(RadioButton value)
		{
			if (OptionOneRadio != null)
			{
				OptionOneRadio.CheckedChanged -= new EventHandler(OnExportModeChanged);
			}
			OptionOneRadio = value;
			if (OptionOneRadio != null)
			{
				OptionOneRadio.CheckedChanged += new EventHandler(OnExportModeChanged);
			}
		}

		[MethodImpl(MethodImplOptions.Synchronized)]
		internal RadioButton GetOptionTwoRadio()
		{
			return OptionTwoRadio;
		}

		[MethodImpl(MethodImplOptions.Synchronized)]
		internal void SetOptionTwoRadio(RadioButton value)
		{
			if (OptionTwoRadio != null)
			{
				OptionTwoRadio.CheckedChanged -= new EventHandler(OnExportModeChanged);
			}
			OptionTwoRadio = value;
			if (OptionTwoRadio != null)
			{
				OptionTwoRadio.CheckedChanged += new EventHandler(OnExportModeChanged);
			}
		}

		[MethodImpl(MethodImplOptions.Synchronized)]
		internal TextBox GetValueTextBox()
		{
			return ValueTextBox;
		}

		/// <summary>
		/// The handler is tied to Leave, so on a replacement text box it runs when focus moves off
		/// the control, not on each keystroke.
		/// </summary>
		[MethodImpl(MethodImplOptions.Synchronized)]
		internal void SetValueTextBox(TextBox value)
		{
			if (ValueTextBox != null)
			{
				ValueTextBox.Leave -= new EventHandler(OnApplyValue);
			}
			ValueTextBox = value;
			if (ValueTextBox != null)
			{
				ValueTextBox.Leave += new EventHandler(OnApplyValue);
			}
		}

		[MethodImpl(MethodImplOptions.Synchronized)]
		internal Button GetCancelButton()
		{
			return CancelButton;
		}

		[MethodImpl(MethodImplOptions.Synchronized)]
		internal void SetCancelButton(Button value)
		{
			if (CancelButton != null)
			{
				CancelButton.Click -= new EventHandler(OpenCompareWorkbooks);
			}
			CancelButton = value;
			if (CancelButton != null)
			{
				CancelButton.Click += new EventHandler(OpenCompareWorkbooks);
			}
		}

		/// <summary>
		/// This pair reads and replaces IncludeCheck, together with its HandleDetailToggle
		/// subscription.
		/// </summary>
		[MethodImpl(MethodImplOptions.Synchronized)]
		internal CheckBox GetShowOptionCheckBox()
		{
			return IncludeCheck;
		}

		[MethodImpl(MethodImplOptions.Synchronized)]
		internal void SetShowOptionCheckBox(CheckBox value)
		{
			if (IncludeCheck != null)
			{
				IncludeCheck.CheckedChanged -= new EventHandler(HandleDetailToggle);
			}
			IncludeCheck = value;
			if (IncludeCheck != null)
			{
				IncludeCheck.CheckedChanged += new EventHandler(HandleDetailToggle);
			}
		}

		/// <summary>
		/// This pair wraps ExportRadio. Its handler, HandleSourceChanged, is shared with
		/// OptionFourRadio and AllUnitsRadio.
		/// </summary>
		[MethodImpl(MethodImplOptions.Synchronized)]
		internal RadioButton GetOptionThreeRadio()
		{
			return ExportRadio;
		}

		[MethodImpl(MethodImplOptions.Synchronized)]
		internal void SetOptionThreeRadio(RadioButton value)
		{
			if (ExportRadio != null)
			{
				ExportRadio.CheckedChanged -= new EventHandler(HandleSourceChanged);
			}
			ExportRadio = value;
			if (ExportRadio != null)
			{
				ExportRadio.CheckedChanged += new EventHandler(HandleSourceChanged);
			}
		}

		[MethodImpl(MethodImplOptions.Synchronized)]
		internal RadioButton GetOptionFourRadio()
		{
			return OptionFourRadio;
		}

		[MethodImpl(MethodImplOptions.Synchronized)]
		internal void SetOptionFourRadio(RadioButton value)
		{
			// Only OptionFourRadio's own subscription moves here. The other radio buttons that use
			// HandleSourceChanged keep theirs.
			if (OptionFourRadio != null)
			{
				OptionFourRadio.CheckedChanged -= new EventHandler(HandleSourceChanged);
			}
			OptionFourRadio = value;
			if (OptionFourRadio != null)
			{
				OptionFourRadio.CheckedChanged += new EventHandler(HandleSourceChanged);
			}
		}

		/// <summary>
		/// This pair wraps BrowseButton, whose Click runs HandleExportClick.
		/// </summary>
		[MethodImpl(MethodImplOptions.Synchronized)]
		internal Button GetExportButton()
		{
			return BrowseButton;
		}

		[MethodImpl(MethodImplOptions.Synchronized)]
		internal void SetExportButton(Button value)
		{
			if (BrowseButton != null)
			{
				BrowseButton.Click -= new EventHandler(HandleExportClick);
			}
			BrowseButton = value;
			if (BrowseButton != null)
			{
				BrowseButton.Click += new EventHandler(HandleExportClick);
			}
		}

		[MethodImpl(MethodImplOptions.Synchronized)]
		internal CheckBox GetPanelCheckBox()
		{
			return PanelCheckBox;
		}

		[MethodImpl(MethodImplOptions.Synchronized)]
		internal void SetPanelCheckBox(CheckBox value)
		{
			// PanelCheckBox sits inside OptionsPanel in InitializeComponent, so a replacement set
			// here gets only the handler and not the panel placement.
			if (PanelCheckBox != null)
			{
				PanelCheckBox.CheckedChanged -= new EventHandler(OnPreviewToggled);
			}
			PanelCheckBox = value;
			if (PanelCheckBox != null)
			{
				PanelCheckBox.CheckedChanged += new EventHandler(OnPreviewToggled);
			}
		}

		/// <summary>
		/// This getter returns AllUnitsRadio under the same instance lock as the other accessors.
		/// </summary>
		[MethodImpl(MethodImplOptions.Synchronized)]
		internal RadioButton GetOptionFiveRadio()
		{
			return AllUnitsRadio;
		}
	}
} // Namespace WorkloadModeller
