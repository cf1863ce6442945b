/*
 * Turns the risk-mapping wizard's choices into formulas, band limits and a range theme on the
 * output overlay. The three formula builders read the wizard controls and return expression
 * strings for life, quantity and attribute risk. The attribute builder uses two value tests to
 * pick a string or numeric comparison for each cell. Band limits come either from the sorted value
 * table, split by equal frequency, or from percentile points in the profile, which
 * SavePercentilesToProfile writes back in the same comma format. createTheme writes percentile
 * values to items, stores the JSON summary, removes range themes on the column's # formula, then
 * builds and attaches the new theme on the overlay that setOutputOverlay chose or created.
 */
using System;
using System.Data;
using System.Windows.Forms;
using GisLinkAddIn;
using System.Runtime.InteropServices;
using System.Collections.Generic;
using System.IO;
using System.Text;
using Talbenor.SIS.GisLink.Library;
using System.Drawing;
using System.Text.RegularExpressions;
using System.Web.Script.Serialization;
using System.Linq;

namespace riskModeller
{
    public partial class FormRiskMapping : System.Windows.Forms.Form
    {
        /// <summary>
        /// Take a sortData datatable and work out integer bands 
        /// </summary>
        /// <param name="sortedDt"></param>
        private void workOutIntegerBands(DataTable sortedDt, int numBands, ref double[] bandVals)
        {

            // Nothing is written when the table is null or empty, so bandVals keeps what the
            // caller put in it. Rows must be sorted ascending on value, because the first and last
            // rows are taken as the minimum and maximum.
            if (sortedDt != null && sortedDt.Rows.Count > 0)
            {
                // Convert.ToInt32 rounds a non-integer value to the nearest integer, with halves
                // going to the even neighbour.
                int minVal = Convert.ToInt32(sortedDt.Rows[0]["value"]);
                int maxVal = Convert.ToInt32(sortedDt.Rows[sortedDt.Rows.Count - 1]["value"]);
                // Row 0 holds each integer from minVal to maxVal and row 1 holds how many table
                // rows have that value. For example, values 1,1,2,3,3,3,5 give columns 1..5 with
                // counts 2,1,3,0,1.
                int[,] valCountArray = new int[2, maxVal - minVal + 1];
                List<int> containsValsList = new List<int>();

                // With a single distinct value the count array is left unfilled and only
                // containsValsList is used afterwards, through the first branch below whenever
                // numBands is at least 1.
                if (maxVal == minVal)
                {
                    // only one value - push into the list
                    containsValsList.Add(minVal);
                }
                else
                {
                    for (int i = 0; i < maxVal - minVal + 1; i++)
                    {

                        valCountArray[0, i] = minVal + i;
                        // Counts the rows for each value with a DataTable filter, so the loop runs
                        // one Select per integer in the range, including values with no rows.
                        DataRow[] loopRows = sortedDt.Select(string.Format("value = {0}", minVal + i));
                        valCountArray[1, i] = loopRows.Length;

                        if (loopRows.Length != 0)
                        {
                            containsValsList.Add(minVal + i);
                        }
                    }
                }

                // When there are no more distinct values than bands, each distinct value starts
                // its own band and the remaining bands count up by one from the largest. For
                // example, values {2,4} with 5 bands give 2,4,5,6,7.
                if (containsValsList.Count <= numBands)
                {
                    // fill in bandVals with rest
                    int k = 1;
                    for (int i = 0; i < numBands; i++)
                    {
                        if (i < containsValsList.Count)
                        {
                            bandVals[i] = containsValsList[i];
                        }
                        else
                        {
                            bandVals[i] = containsValsList[containsValsList.Count - 1] + k++;
                        }
                    }

                }
                else
                {
                    // first band value is always min val
                    bandVals[0] = valCountArray[0, 0];
                    int base_values_done = 0;  // the number of rows accounted for
                    int current_col_index = 0;  // where we are in the counts second dim - range of 0 to maxVal - minVal

                    // Each later band takes an equal share of the rows not yet assigned, then
                    // walks whole value columns until that share is reached, so the rows of one
                    // value are never split across bands.
                    for (int i = 1; i < numBands; i++)
                    {

                        // Divides the unassigned rows by the bands still to fill. Example
                        // 1,1,2,3,3,3,5 with 3 bands: band 1 wants round(7/3)=2, reached after
                        // value 1 (count 2), so it starts at 2. Band 2 wants round(5/2), and 2.5
                        // rounds to 2; that is reached after values 2 and 3, so band 2 starts at
                        // 4.
                        int number_wanted_per_band = Convert.ToInt32((double)(sortedDt.Rows.Count - base_values_done) / (numBands + 1 - i));

                        int band_total_frequency = 0;
                        int j = current_col_index;

                        // If the share is zero the loop does not run, and this band starts at the
                        // same value as the previous one.
                        while (band_total_frequency < number_wanted_per_band)
                        {
                            band_total_frequency += valCountArray[1, j];

                            // Stops on the last column without advancing, so this band and any
                            // later bands start at maxVal and the index never runs past the array.
                            if (j == valCountArray.GetUpperBound(1))
                                break;

                            base_values_done += valCountArray[1, j];

                            ++j;
                        }

                        // The band starts at the first value after those taken in, which can be a
                        // value with no rows, such as 4 in the example above.
                        bandVals[i] = valCountArray[0, j];
                        current_col_index = j;
                    }
                }
            }
        }

        /// <summary>
        /// Take a sortData datatable and work out the double bands 
        /// </summary>
        /// <param name="sortedDt"></param>
        private void workOutDoubleBands(DataTable sortedDt, int numBands, ref double[] bandVals)
        {

            // The table must be sorted ascending, and nothing is written for a null or empty
            // table.
            if (sortedDt != null && sortedDt.Rows.Count > 0)
            {
                // first band value is always min val
                bandVals[0] = (double)sortedDt.Rows[0]["value"];
                int rowIndex = 0;

                for (int i = 1; i < numBands; i++)
                {

                    // Integer division spreads the rows after rowIndex over the bands still to
                    // fill, leaving out the last row. For example, 10 rows and 3 bands give a
                    // first step of 9/3=3.
                    int increment = (sortedDt.Rows.Count - rowIndex - 1) / (numBands + 1 - i);
                    int indexForVal = rowIndex + increment;

                    // Example 1,1,1,1,1,2,3,4,5,6 with 3 bands: row 3 holds 1, which equals band
                    // 0, so the loop below steps to row 5 and band 1 becomes 2. Then (10-5-1)/2=2
                    // picks row 7, so band 2 is 4.
                    double curVal = (double)sortedDt.Rows[indexForVal]["value"];

                    // step past values that would repeat the previous band value
                    for (double startVal = curVal; curVal <= startVal && curVal <= bandVals[i - 1] && indexForVal < sortedDt.Rows.Count - 1; indexForVal++, curVal = (double)sortedDt.Rows[indexForVal]["value"])
                    {
                    }

                    // If stepping reaches the last row, the band keeps that row's value even when
                    // it equals the previous band.
                    bandVals[i] = curVal;

                    // The next split counts from the row actually used, so skipped duplicates
                    // reduce the rows left for later bands.
                    rowIndex = indexForVal;
                }
            }
        }

        /// <summary>
        /// This function constructs the risk formula from the specifications given by the user with the wizard.
        /// </summary>
        /// <returns></returns>
        private string LifeRiskFormula()
        {

            // Life risk is the sum of the chosen fatality, casualty and rescue terms, each
            // optionally multiplied by its text box value. The sum is then optionally divided by
            // area or by an attribute.
            string lifeRiskFormula = "";

            Overlay sisOverlay = (Overlay)this.comboBoxLifeRiskOverlay.SelectedItem;

            StringBuilder valueFormula = new StringBuilder();

            // Index 0 of each of the three column lists means no choice, so only later entries add
            // a term. A fatalities column F on overlay O with weight 2 gives
            // (CalcInterior(Overlay('O') ,'F',1)*2).
            if( this.comboBoxLifeRiskFatalities.SelectedIndex > 0 )
            {
                SchemaColumn sisColumn = (SchemaColumn)this.comboBoxLifeRiskFatalities.SelectedItem;
                valueFormula.AppendFormat( "(CalcInterior(Overlay('{0}') ,'{1}',1)", sisOverlay.Name, sisColumn.Formula );
                if( this.checkBoxLifeRiskFatalities.Checked )
                    valueFormula.AppendFormat( "*{0}", textBoxLifeRiskFatalities.Text );
                valueFormula.AppendFormat( ")", new object[ 0 ] );
            }// if( this.comboBoxLifeRiskFatalities.SelectedIndex > 0 )

            if( this.comboBoxLifeRiskCasualties.SelectedIndex > 0 )
            {
                // A plus joins this term only when an earlier term exists, so the sum never starts
                // with an operator.
                if( valueFormula.Length > 0 )
                    valueFormula.Append( "+" );
                SchemaColumn sisColumn = (SchemaColumn)this.comboBoxLifeRiskCasualties.SelectedItem;
                valueFormula.AppendFormat( "(CalcInterior(Overlay('{0}') ,'{1}',1)", sisOverlay.Name, sisColumn.Formula );
                if( this.checkBoxLifeRiskCasualties.Checked )
                    valueFormula.AppendFormat( "*{0}", textBoxLifeRiskCasualties.Text );
                valueFormula.AppendFormat( ")", new object[ 0 ] );
            }// if( this.comboBoxLifeRiskCasualties.SelectedIndex > 0 )

            if( this.comboBoxLifeRiskRescues.SelectedIndex > 0 )
            {
                if( valueFormula.Length > 0 )
                    valueFormula.Append( "+" );
                SchemaColumn sisColumn = (SchemaColumn)this.comboBoxLifeRiskRescues.SelectedItem;
                valueFormula.AppendFormat( "(CalcInterior(Overlay('{0}') ,'{1}',1)", sisOverlay.Name, sisColumn.Formula );
                if( this.checkBoxLifeRiskRescues.Checked )
                    valueFormula.AppendFormat( "*{0}", textBoxLifeRiskRescues.Text );
                valueFormula.AppendFormat( ")", new object[ 0 ] );
            }// if( this.comboBoxLifeRiskRescues.SelectedIndex > 0 )

            if( this.radioButtonLifeRiskCalculationArea.Checked )
            {
                // _area# is divided by this constant, so the risk is per 1000000 area units, or
                // per about 2589988.11 units when mile is chosen. With one term T the result is
                // ((T))/(_area#/1000000).
                double areaConst = 1e6d; // to convert _area# to square meters
                // The unit test compares the combo text without regard to case, and any text other
                // than mile keeps the default constant.
                if( this.comboBoxLifeRiskCalculationArea.Text.ToLower() == "mile" )
                    areaConst = 1000000.0 * 2.5899881103360000;
                StringBuilder newFormula = new StringBuilder();
                newFormula.Append( "(" );
                newFormula.Append( valueFormula.ToString() );
                newFormula.AppendFormat( ")/(_area#/{0})", areaConst );
                lifeRiskFormula = newFormula.ToString();
            }// if( this.radioButtonLifeRiskCalculationArea.Checked )
            else if( this.radioButtonLifeRiskCalculationAttribute.Checked )
            {
                // Divides by the chosen column's formula; with a column C# the result is ((T))/C#.
                SchemaColumn sisColumn = (SchemaColumn)this.comboBoxLifeRiskCalculationAttribute.SelectedItem;
                StringBuilder newFormula = new StringBuilder();
                newFormula.Append( "(" );
                newFormula.Append( valueFormula.ToString() );
                newFormula.AppendFormat( ")/{0}", sisColumn.Formula );
                lifeRiskFormula = newFormula.ToString();
            }// else if( radioButtonLifeRiskCalculationAttribute.Checked )
            else
            {
                // With neither divisor option checked the plain sum is returned, which is empty
                // when no column was chosen.
                lifeRiskFormula = valueFormula.ToString();
            }// else

            return( lifeRiskFormula );
        }// private string LifeRiskFormula()

        /// <summary>
        /// This function builds the quantity risk formula from the selected overlay and calculation option.
        /// </summary>
        /// <returns></returns>
        private string QuantityRiskFormula()
        {

            // Quantity risk counts the items of the chosen overlay with CalcInterior, passing an
            // empty column and 0 where life risk passes a column and 1.
            string quantityRiskFormula = "";

            Overlay sisOverlay = (Overlay)this.comboBoxQuantityRiskOverlay.SelectedItem;
            StringBuilder valueFormula = new StringBuilder();

            valueFormula.AppendFormat("CalcInterior(Overlay('{0}') ,'',0)", sisOverlay.Name);

            // Returns an empty string when none of the three options is checked.
            if (this.radioButtonQuantityRiskCount.Checked)
            {
                quantityRiskFormula = valueFormula.ToString();
            }
            else if (this.radioButtonQuantityRiskArea.Checked)
            {
                // Uses the same divisor as LifeRiskFormula, so the count becomes
                // (CalcInterior(...))/(_area#/1000000).
                double areaConst = 1e6d; // to convert _area# to square meters
                if (comboBoxQuantityRiskArea.Text.ToLower() == "mile")
                    areaConst = 1000000.0 * 2.5899881103360000;
                StringBuilder newFormula = new StringBuilder();
                newFormula.Append("(");
                newFormula.Append(valueFormula.ToString());
                newFormula.AppendFormat(")/(_area#/{0})", areaConst);
                quantityRiskFormula = newFormula.ToString();
            }
            else if (this.radioButtonQuantityRiskAttribute.Checked)
            {
                SchemaColumn sisColumn = (SchemaColumn)this.comboBoxQuantityRiskAttribute.SelectedItem;
                StringBuilder newFormula = new StringBuilder();
                newFormula.Append("(");
                newFormula.Append(valueFormula.ToString());
                newFormula.AppendFormat(")/{0}", sisColumn.Formula);
                quantityRiskFormula = newFormula.ToString();
            }

            return (quantityRiskFormula);
        }

        /// <summary>
        /// Builds the attribute risk formula from the rows of the attribute risk grid.
        /// </summary>
        /// <returns></returns>
        private string attributeRiskFormula()
        {

            // Each usable grid row becomes Iif(condition,relative value, ...) nested inside the
            // previous row's Iif, ending in 0. Two rows give Iif(c1,r1,Iif(c2,r2,0)), so the first
            // matching row sets the value and items that match no row get 0.
            string attributeRiskForm = "";

            // The last grid row is left out of the count.
            int gridRowCount = (this.dataGridViewAttributeRisk.RowCount - 1);

            if (gridRowCount > 0)
            {
                // The last grid column holds the relative value, and the others map one to one
                // onto attribute columns. Indexes 0 to 2 are written here and read below, so the
                // grid needs at least four columns.
                SchemaColumn[] sisOverlayColumn = new SchemaColumn[this.dataGridViewAttributeRisk.ColumnCount - 1];

                // Any selection in the first attribute list counts. In the second and third lists
                // index 0 means none and leaves that slot null.
                if (this.comboBoxAttributeRiskAttribute.SelectedIndex > -1)
                {
                    sisOverlayColumn[0] = (SchemaColumn)this.comboBoxAttributeRiskAttribute.SelectedItem;
                }
                if (this.comboBoxAttributeRiskAttribute2.SelectedIndex > 0)
                {
                    sisOverlayColumn[1] = (SchemaColumn)this.comboBoxAttributeRiskAttribute2.SelectedItem;
                }
                if (this.comboBoxAttributeRiskAttribute3.SelectedIndex > 0)
                {
                    sisOverlayColumn[2] = (SchemaColumn)this.comboBoxAttributeRiskAttribute3.SelectedItem;
                }

                int okRowCount = 0;

                StringBuilder selectFormulaValues = new StringBuilder();

                // Loop over all grid rows - unless there is a reason not to add the row
                for (int k = 0; k < gridRowCount; k++)
                {

                    bool okToAdd = true;
                    // Without relative values every matching row scores 1.
                    double relValue = 1D;

                    // Relative values are optional
                    if (this.checkBoxAttributeRiskRelativeValues.Checked)
                    {
                        // check that the relative value in the last column is set correctly
                        if (this.dataGridViewAttributeRisk.Rows[k].Cells[this.dataGridViewAttributeRisk.ColumnCount - 1].Value != null)
                        {
                            // A missing or unparseable relative value drops the whole row instead
                            // of falling back to a default.
                            if (!double.TryParse(this.dataGridViewAttributeRisk.Rows[k].Cells[this.dataGridViewAttributeRisk.ColumnCount - 1].Value.ToString(), out relValue))
                            {
                                okToAdd = false;
                            }
                        }
                        else
                        {
                            okToAdd = false;
                        }
                    }

                    if (okToAdd)
                    {

                        string[] gridRowtext = new string[this.dataGridViewAttributeRisk.ColumnCount - 1];

                        // first loop to find out whether there is anything to bother adding
                        int totalStringLength = 0;
                        int totalWildCardCount = 0;

                        // Hidden columns are not read and keep a null entry, which the
                        // IsNullOrWhiteSpace test below skips.
                        for (int j = 0; j < this.dataGridViewAttributeRisk.ColumnCount - 1; j++)
                        {
                            // only entered out the grid if the column is visible
                            if (this.dataGridViewAttributeRisk.Columns[j].Visible)
                            {
                                if (this.dataGridViewAttributeRisk.Rows[k].Cells[j].Value != null)
                                {
                                    gridRowtext[j] = this.dataGridViewAttributeRisk.Rows[k].Cells[j].Value.ToString();
                                    totalStringLength += gridRowtext[j].Length;
                                    totalWildCardCount += Regex.Matches(gridRowtext[j], @"[\*%]").Count;
                                }
                                else
                                {
                                    gridRowtext[j] = "";
                                }
                            }
                        }

                        if (gridRowtext[0] != "" || gridRowtext[1] != "" || gridRowtext[2] != "")
                        {
                            // must be at least one attribute in each formula
                            // assume a string or numeric value to compare against an attribute

                            // Now safe to start construction the intermediate formula
                            // of the IIF variety for this row
                            bool stringColumnFormatApplies = false;
                            bool numericColumnFormatApplies = false;
                            bool alreadyWrittenOneNonNullColumn = false;

                            // Conditions from the row's non-blank cells are joined with AND inside
                            // this Iif.
                            StringBuilder singleRowFormulaValue = new StringBuilder("Iif(");
                            for (int j = 0; j < this.dataGridViewAttributeRisk.ColumnCount - 1; j++)
                            {

                                // for just this cell - may not have a value - i.e. ignore it

                                if (!String.IsNullOrWhiteSpace(gridRowtext[j]))
                                {

                                    // got some text to insert into the sql statement - just decide what conjunction is needed
                                    if (alreadyWrittenOneNonNullColumn)
                                    {
                                        singleRowFormulaValue.Append(" AND ");
                                    }

                                    // Picks the clause for each cell. A text column with a numeric
                                    // comparison uses the VAL-based clause, and a text column
                                    // otherwise uses trimmed equality or LIKE. A numeric column
                                    // uses the numeric clause, and a cell that fits none of these
                                    // adds nothing.
                                    stringColumnFormatApplies = looksLikeStringValue(sisOverlayColumn[j].Formula);
                                    string firstClauseBits = null;
                                    numericColumnFormatApplies = looksLikeNumericComparison(sisOverlayColumn[j].Formula, gridRowtext[j], out firstClauseBits);

                                    // adding this section to stop errors when users mixed number and letters. If there are letters and numbers the numeric condition will be used to allow for flexibility
                                    if (stringColumnFormatApplies & numericColumnFormatApplies)
                                    {
                                        // For example, column Type$ with cell >5 gives
                                        // VAL(Type$)>5 instead of a text comparison.
                                        singleRowFormulaValue.Append(firstClauseBits);
                                    }
                                    else if (stringColumnFormatApplies)
                                    {
                                        // assume we have a string field here if it contains $
                                        singleRowFormulaValue.Append("Ltrim(Rtrim(");
                                        singleRowFormulaValue.Append(sisOverlayColumn[j].Formula);
                                        singleRowFormulaValue.Append("))");
                                        // use multiple % and * as the wildcard trigger
                                        if (Regex.Matches(gridRowtext[j], @"[\*%]").Count > 0)
                                            singleRowFormulaValue.Append(" LIKE ");
                                        else
                                            singleRowFormulaValue.Append("=");

                                        // Any * or % in the cell switches to LIKE with the text as
                                        // the pattern. Res* gives Ltrim(Rtrim(Type$)) LIKE 'Res*',
                                        // while Res gives Ltrim(Rtrim(Type$))='Res', with the text
                                        // quoted as entered.
                                        singleRowFormulaValue.Append("'");
                                        singleRowFormulaValue.Append(gridRowtext[j]);
                                        singleRowFormulaValue.Append("'");
                                    }
                                    else if (numericColumnFormatApplies)
                                    {
                                        singleRowFormulaValue.Append(firstClauseBits);
                                    }

                                    // Set after each non-blank cell so the next cell is preceded
                                    // by AND.
                                    alreadyWrittenOneNonNullColumn = true;
                                }
                            }

                            // Closes the condition and adds the row's value, leaving the false
                            // branch open for the next row or the final 0.
                            singleRowFormulaValue.AppendFormat(",{0},", relValue);

                            // And attach the formula for this row to the running commentary
                            selectFormulaValues.Append(singleRowFormulaValue.ToString());
                            okRowCount += 1;
                        }
                    }
                }

                // The final 0 is the false branch of the innermost Iif, and one closing bracket
                // per added row balances the nesting.
                selectFormulaValues.Append("0");

                for (int k = 0; k < okRowCount; k++)
                {
                    selectFormulaValues.Append(")");
                }

                // With no usable rows the result is an empty string rather than a bare 0.
                if (okRowCount > 0)
                    attributeRiskForm = selectFormulaValues.ToString();

            }

            return (attributeRiskForm);
        }

        /// <summary>
        /// Does the passed column name looks like one that holds a string value as opposed to a number?
        /// </summary>
        /// <param name="formula"></param>
        /// <returns></returns>
        private bool looksLikeStringValue(string formula)
        {
            // A formula counts as text when it contains $ and no VAL( in any case. For example,
            // Name$ is text and VAL(Code$) is not.
            bool result = false;
            if (formula.Contains("$") && !formula.ToUpper().Contains("VAL("))
            {
                result = true;
            }
            return result;
        }

        /// <summary>
        /// Does the passed column name with an optional operator prefix parse as number?
        /// </summary>
        /// <param name="formula"></param>
        /// <param name="value"></param>
        /// <param name="clause"></param>
        /// <returns></returns>
        private bool looksLikeNumericComparison(string formula, string value, out string clause)
        {
            bool result = false;
            clause = null;

            // Accepts <, <=, > or >= followed by a number, optionally then and with a second
            // operator and number. Spaces are allowed and case is ignored. Digits must come first,
            // so a sign or a leading point does not match.
            string comparisonPattern = @"^(?<firstOp>[><]=?)\s*(?<firstNum>\d+\.?\d*)\s*(and\s*(?<secondOp>[><]=?)\s*(?<secondNum>\d+\.?\d*))?\s*$";
            Match comparisonMatch = Regex.Match(value, comparisonPattern, RegexOptions.IgnoreCase);
            // On a failed match every group value is an empty string, so both flags below come out
            // false.
            string firstOp = comparisonMatch.Groups["firstOp"].Value;
            string firstNum = comparisonMatch.Groups["firstNum"].Value;
            string secondOp = comparisonMatch.Groups["secondOp"].Value;
            string secondNum = comparisonMatch.Groups["secondNum"].Value;

            bool singleComparison = firstOp != "" && firstNum != "" && secondOp == "" && secondNum == "";
            bool rangeComparison = firstOp != "" && firstNum != "" && secondOp != "" && secondNum != "";

            if (singleComparison | rangeComparison)
            {
                // Text columns are wrapped in VAL() so the comparison is numeric.
                string columnFormula = formula;
                if (looksLikeStringValue(formula))
                {
                    columnFormula = string.Format("VAL({0})", formula);
                }

                StringBuilder clauseBuilder = new StringBuilder();
                // >5 and <=10 on Floors# gives (Floors#>5 AND Floors#<=10), and >= 3 gives
                // Floors#>=3 with the spaces dropped.
                if (rangeComparison)
                {
                    clauseBuilder.Append("(");
                }
                clauseBuilder.Append(columnFormula);
                clauseBuilder.Append(firstOp);
                clauseBuilder.Append(firstNum);
                if (rangeComparison)
                {
                    clauseBuilder.Append(" AND ");
                    clauseBuilder.Append(columnFormula);
                    clauseBuilder.Append(secondOp);
                    clauseBuilder.Append(secondNum);
                    clauseBuilder.Append(")");
                }

                clause = clauseBuilder.ToString();
                result = true;
            }
            else
            {
                // Any value that double.TryParse accepts, such as 3.5 or -2, gives formula=value,
                // using the value as typed and the column without VAL.
                double numericValue = 0D;
                if (double.TryParse(value, out numericValue))
                {
                    clause = string.Format("{0}={1}", formula, value);
                    result = true;
                }
            }

            return result;
        }

        /// <summary>
        /// Saves the band values of the theme grid as the percentile preferences for this number of bands.
        /// </summary>
        private void SavePercentilesToProfile()
        {

            // Writes column 1 of each theme grid row in invariant format, comma-separated, then a
            // closing 100, for example 0,42.5,91.5,100 for three rows. The key ends in the row
            // count, which is the key GetPercentileBands reads for that number of bands.
            StringBuilder savedBandValues = new StringBuilder();

            for( int i = 0; i < this.dataGridViewTheme.RowCount; i++ )
            {
                savedBandValues.Append( Convert.ToString( Convert.ToDouble( this.dataGridViewTheme.Rows[ i ].Cells[ 1 ].Value ), System.Globalization.CultureInfo.InvariantCulture ) );
                savedBandValues.Append( "," );
            }

            savedBandValues.Append( "100" );
            this._sis.SetProfileStr( String.Format( "riskMapping::Theme::Percentiles::{0}$", dataGridViewTheme.RowCount ), savedBandValues.ToString() );
        }

        /// <summary>
        /// Create the theme from the grid in the 4th wizard section
        /// 
        /// </summary>
        /// <param name="Percentiles"></param>
        private void createTheme(bool Percentiles)
        {
            // A theme must be chosen; otherwise only a message is shown and the overlay is left
            // unchanged.
            if (this.comboBoxThemes.SelectedIndex != -1)
            {
                if (Percentiles)
                {
                    // Item i of the ReferenceItems list gets row i of _columnValues. The list and
                    // the table must therefore hold the same items in the same order, with at
                    // least as many table rows as list items.
                    for (int i = 0; i < this._sis.GetListSize("ReferenceItems"); i++)
                    {
                        this._sis.OpenList("ReferenceItems", i);
                        this._sis.SetFlt(0, 0, this._columnNameStub + "_percentile#", (double)this._columnValues.Rows[i]["percentile"]);
                        this._sis.SetInt(0, 0, this._columnNameStub + "_lessThanThis&", Convert.ToInt32(this._columnValues.Rows[i]["lessThanThis"]));
                        this._sis.UpdateItem();
                    }

                    Overlay SpatialOverlay = (Overlay)this.comboBoxSpatialReferenceOverlay.SelectedItem;
                    // Schema columns are added only when the overlay status is ADMIN, but the
                    // values are written to the items either way.
                    if (SpatialOverlay.Status == OverlayStatus.ADMIN)
                    {
                        SpatialOverlay.AddSchemaColumn(this._columnNameStub + "_percentile#");
                        SpatialOverlay.AddSchemaColumn(this._columnNameStub + "_lessThanThis&");
                    }

                    // Saved only on the percentile path, so GetPercentileBands next offers the
                    // limits used here.
                    SavePercentilesToProfile();
                }

                // The summary is stored and the older themes are removed before the new theme is
                // built, so the removal cannot pick up the new one.
                this.outputJsonSummary();
                this.deleteExistingTheme();

                // Read from the profile on each call, with yes as the default.
                bool blankZeroValues = this._sis.GetProfileStr("riskMapping::Theme::BlankZeroValues$", "yes") == "yes";
                
                themeDefinition selectedTheme = (themeDefinition)this.comboBoxThemes.SelectedItem;
                int themesCount = selectedTheme.Colours.Count;

                // A leading entry at 0 with blank brush and pen is added only when the check box
                // is ticked and the profile allows it, so themesCount is then one more than the
                // colour count.
                if( this.checkBoxIgnoreZeroValues.Checked && blankZeroValues )
                {
                    themesCount++;
                }

                if( Percentiles )
                {
                    // Percentile themes range on the _percentile# column written above, and the
                    // others range on the risk value column itself. Underscores in the title are
                    // escaped with a backslash.
                    this._sis.CreateRangeTheme( this._columnNameStub + "_percentile#", themesCount );
                    this._sis.SetStr( 13, 0, "_title$", this._columnNameStub.Replace( "_", "\\_" ) + " percentiles" );
                }
                else
                {
                    this._sis.CreateRangeTheme( this._columnNameStub + "#", themesCount );
                    this._sis.SetStr( 13, 0, "_title$", this._columnNameStub.Replace( "_", "\\_" ) );
                }
                this._sis.SetStr( 13, 0, "_pen$", "Black" );

                int themeIndex = 0;
                if( this.checkBoxIgnoreZeroValues.Checked && blankZeroValues )
                {
                    this._sis.SetFlt( 14, themeIndex, "_value#", 0.0 );
                    this._sis.SetStr( 14, themeIndex, "_brush$", "Blank" );
                    this._sis.SetStr( 14, themeIndex, "_pen$", "Blank" );
                    this._sis.SetStr( 14, themeIndex, "_title$", "Zero" );

                    ++themeIndex;
                }// if( this.checkBoxIgnoreZeroValues.Checked && blankZeroValues )

                // Interval titles are used when the profile asks for them, and always for
                // percentile themes.
                bool titleHasIntervalCount = this._sis.GetProfileStr("riskMapping::Theme::LabelRangesWithValues$", "no") == "yes";
                for( int i = 0;i < selectedTheme.Colours.Count;i++ )
                {
                    string themePenColor = selectedTheme.Pens[i];
                    // Risk types not listed keep the pen from the theme definition.
                    switch( this._formMode )
                    {
                        // these risk types need a switch that allows the pen and brush colors to be the same
                        case RiskType.LifeRisk:
                        case RiskType.AttributeRisk:
                        case RiskType.QuantityRisk:
                        case RiskType.RouteCost:
                        case RiskType.AttributeRiskPlus:
                            // Any stored value other than Same colour as brush replaces the
                            // theme's own pen for every band.
                            string samePenBrushColour = this._sis.GetProfileStr("riskMapping::Theme::PenStyle$", "");
                            if( samePenBrushColour != "Same colour as brush" )
                                themePenColor = samePenBrushColour;
                            break;
                        // these risk types need a switch that allows the pen to be reduced
                        case RiskType.LinkRelatedRisk:
                            // Get the two settings options from the preferences
                            double penWidth = double.Parse(this._sis.GetProfileStr("riskMapping::Theme::PenWidth$", "1"));
                            // Link-related risk builds its pen from the theme's pen with the
                            // profile width and fixed-width flag, which default to 1 and yes.
                            bool penFixedWidth = this._sis.GetProfileStr("riskMapping::Theme::PenFixedWidth$", "yes") == "yes";

                            themePenColor = selectedTheme.PenWithWidth(i, penWidth, penFixedWidth);
                            break;
                    }

                    // Set the style for the theme - works for all types
                    this._sis.SetFlt( 14, themeIndex, "_value#", double.Parse(dataGridViewTheme.Rows[i].Cells[1].Value.ToString()));
                    // Band i takes column 1 of grid row i as its value, so the grid needs at least
                    // as many rows as the theme has colours. Its index in the theme is one higher
                    // when the zero entry was added.
                    this._sis.SetStr( 14, themeIndex, "_brush$", selectedTheme.Colours[i] );
                    this._sis.SetStr( 14, themeIndex, "_pen$", themePenColor );

                    // For grid rows 0-5, 5-10 and 10-20 the titles are < 5, >= 5 & < 10 and >= 10,
                    // with column 2 as the upper limit.
                    if (titleHasIntervalCount | Percentiles)
                    {
                        if (i == 0)
                        {
                            this._sis.SetStr(14, themeIndex, "_title$", String.Format("< {0}", this.dataGridViewTheme.Rows[i].Cells[2].Value.ToString()));
                        }
                        else if (i < selectedTheme.Colours.Count - 1)
                        {
                            this._sis.SetStr(14, themeIndex, "_title$", String.Format(">= {0} & < {1}", this.dataGridViewTheme.Rows[i].Cells[1].Value.ToString(), this.dataGridViewTheme.Rows[i].Cells[2].Value.ToString()));
                        }
                        else
                        {
                            this._sis.SetStr(14, themeIndex, "_title$", String.Format(">= {0}", this.dataGridViewTheme.Rows[i].Cells[1].Value.ToString()));
                        }
                    }
                    else
                    {
                        // Otherwise the theme's own title for that colour is used.
                        this._sis.SetStr(14, themeIndex, "_title$", selectedTheme.ColourTitle(i));
                    }

                    ++themeIndex;
                }
                // The theme is stored under the column stub name and attached to the output
                // overlay at the index read from _nTheme&. The stored named copy is then deleted.
                this._sis.StoreTheme(this._columnNameStub);

                this._sis.InsertOverlayTheme(this._outputOverlay, this._columnNameStub, this._sis.GetInt(5, this._outputOverlay, "_nTheme&"));
                this._sis.DeleteNolObject(GisLinkAddIn.Utils.NolNumber(this._sis, this._sis.GetStr(2, 0, "_DefaultNol$")), "ATheme", this._columnNameStub);
            }
            else
            {

                // A new TopMost form as owner keeps the message above other windows.
                MessageBox.Show
                (
                    new Form() { TopMost = true },
                    "No theme selected",
                    AssemblyInfo.Title,
                    MessageBoxButtons.OK,
                    MessageBoxIcon.Exclamation
                );
            }
        }// private void createTheme( bool Percentiles )

        private void deleteExistingTheme()
        {
            // Walks the overlay's themes from last to first, so removing one does not shift the
            // indexes still to visit.
            int themeCount = this._sis.GetInt(5, this._outputOverlay, "_nTheme&");
            if (themeCount > 0)
            {
                for (int themeNumber = themeCount - 1; themeNumber > -1; themeNumber--)
                {
                    this._sis.GetOverlayTheme(this._outputOverlay, "temp", themeNumber);
                    this._sis.LoadTheme("temp");
                    // Each theme is loaded under the temporary name temp. Only Range themes whose
                    // formula is the stub plus # are removed, so a theme on the _percentile#
                    // column does not match.
                    if (this._sis.GetStr(13, 0, "_classTheme$") == "Range" && this._sis.GetStr(13, 0, "_formula$") == this._columnNameStub + "#")
                    {
                        this._sis.RemoveOverlayTheme(this._outputOverlay, themeNumber);
                    }
                }
                // The temp copy is deleted once, after the loop.
                this._sis.DeleteNolObject(Utils.NolNumber(this._sis, this._sis.GetStr(2, 0, "_DefaultNol$")), "ATheme", "temp");
            }
        }

        private void buttonThemeOptions_Click(object sender, System.EventArgs e)
        {
            // Records the two decimal place settings so the grid is rebuilt only when the settings
            // dialog changed one of them.
            string decimalPlaceMode = _sis.GetProfileStr("riskMapping::Theme::LimitDecimalPlaces$", "no");
            string decimalPlaceValue = _sis.GetProfileStr("riskMapping::Theme::LimitDecimalPlacesTo$", "");

            // The third argument is the negation of _integeriseBands.
            FormThemeSettings form = new FormThemeSettings(this._sis, this._formMode, !_integeriseBands);
            form.StartPosition = FormStartPosition.CenterParent;
            form.ShowDialog();

            string decimalPlaceModeAfter = _sis.GetProfileStr("riskMapping::Theme::LimitDecimalPlaces$", "no");
            string decimalPlaceValueAfter = _sis.GetProfileStr("riskMapping::Theme::LimitDecimalPlacesTo$", "");

            if (decimalPlaceMode != decimalPlaceModeAfter || decimalPlaceValue != decimalPlaceValueAfter)
            {
                this.setUpThemeGrid();
            }
        }


        /// <summary>
        /// Stores the JSON summary of the current risk wizard on the output overlay's dataset.
        /// </summary>
        private void outputJsonSummary()
        {
            if (!String.IsNullOrWhiteSpace(_jsonString))
            {
                // Writes the JSON text into a column named after the stub plus $, for the dataset
                // number read with _nDataset&. An empty or whitespace string writes nothing.
                int datasetNo = _sis.GetInt(5, _outputOverlay, "_nDataset&");
                _sis.SetStr(6, datasetNo, _columnNameStub + "$", _jsonString);
            }
        }

        private void buttonSaveQuery_Click(object sender, System.EventArgs e)
        {
            // Only null blocks saving, and the stub is offered as the file name.
            if (this._jsonString != null)
            {

                SaveFileDialog queryDialog = new SaveFileDialog();
                queryDialog.Title = "Save As";
                queryDialog.OverwritePrompt = true;
                queryDialog.Filter = "json file|*.json";
                queryDialog.FileName = string.Format("{0}.json", _columnNameStub);

                if (queryDialog.ShowDialog() == DialogResult.OK)
                {
                    StreamWriter sw = null;
                    try
                    {
                        // File.CreateText replaces an existing file, which the overwrite prompt
                        // has already confirmed.
                        sw = File.CreateText(queryDialog.FileName);
                        sw.Write(_jsonString);
                    }
                    catch (Exception exc)
                    {
                        // Failures are reported, not rethrown, and the finally block closes the
                        // writer either way.
                        MessageBox.Show
                        (
                            new Form() { TopMost = true },
                            string.Format("Unable to create data file {0}\n because\n{1}", queryDialog.FileName, exc.Message),
                            AssemblyInfo.Title,
                            MessageBoxButtons.OK,
                            MessageBoxIcon.Exclamation
                        );
                    }
                    finally
                    {
                        if (sw != null)
                        {
                            sw.Close();
                        }
                    }
                }
            }
            else
            {

                MessageBox.Show
                (
                    new Form() { TopMost = true },
                    "No risk theme has been created",
                    AssemblyInfo.Title,
                    MessageBoxButtons.OK,
                    MessageBoxIcon.Exclamation
                );
            }
        }

        private void CalculatePercentiles()
        {

            // Replaces _columnValues with the table from GetPercentiles, whose percentile and
            // lessThanThis columns createTheme writes to the items. The ignore-zero check box is
            // passed through.
            PercentileCalcDb calculator = new PercentileCalcDb("percentiles");
            calculator.LoadValues(this._columnValues);
            this._columnValues = calculator.GetPercentiles(this.checkBoxIgnoreZeroValues.Checked);

            // The working database is deleted after the results are taken.
            calculator.DeleteDatabase();
        }

        /// <summary>
        /// Get the BandVals for the percentile values.
        /// Values are read from the profile where they are
        /// stored as keys
        /// riskMapping::Theme::Percentiles::3$
        /// riskMapping::Theme::Percentiles::5$
        /// riskMapping::Theme::Percentiles::7$
        /// </summary>
        /// <param name="numBands"></param>
        /// <param name="BandVals"></param>
        private void GetPercentileBands( int numBands, ref double[] BandVals )
        {

            // Only 3, 5 and 7 bands are supported, and other counts throw ArgumentException. Each
            // default holds numBands+1 points from 0 to 100, for example 0,42.5,91.5,100 for 3
            // bands.
            string percentilePoints = "";
            switch( numBands )
            {
                case 3:
                    percentilePoints = this._sis.GetProfileStr("riskMapping::Theme::Percentiles::3$", "0,42.5,91.5,100");
                    break;
                case 5:
                    percentilePoints = this._sis.GetProfileStr("riskMapping::Theme::Percentiles::5$", "0,42.5,67,91.5,95,100");
                    break;
                case 7:
                    percentilePoints = this._sis.GetProfileStr("riskMapping::Theme::Percentiles::7$", "0,42.5,50,70,80,91.5,95,100");
                    break;
                default:
                    throw new System.ArgumentException("Number of bands invalid");
            }// switch( numBands )

            string[] percentilePointsSplit = percentilePoints.Split(',');
            // Every entry is parsed with invariant culture, so BandVals must be at least as long
            // as the stored list. A list with more entries than the array throws
            // IndexOutOfRangeException.
            for( int k = 0; k <= percentilePointsSplit.GetUpperBound(0); k++ )
            {
                BandVals[ k ] = Double.Parse( percentilePointsSplit[ k ], System.Globalization.CultureInfo.InvariantCulture );
            }
        }// private void GetPercentileBands( int numBands, ref double[] BandVals )

        /// <summary>
        /// Wizard finished
        /// </summary>
        private void wizardControl1_Finished( object sender, System.EventArgs e )
        {
        }

        private void wizardControl1_Cancelling( object sender, System.ComponentModel.CancelEventArgs e )
        {
            // Unless the debug flag keeps overlays, cancelling removes an overlay created for new
            // results.
            if (!this._debugRetainOverlays)
                DeleteNewOutputOverlay();
        }

        private void DeleteNewOutputOverlay()
        {
            // You can't delete reference overlay
            // or delete the result overlay if you're just writing back
            if( this.radioButtonResultsNewOverlay.Checked )
            {
                // Resetting to -1 marks that no overlay is held, so a second call does nothing.
                if( this._outputOverlay != -1 )
                {
                    this._sis.RemoveOverlay(this._outputOverlay);
                    this._outputOverlay = -1;
                }
            }
        }

        /// <summary>
        /// Sets the output overlay: the reference overlay when writing a new column,
        /// otherwise a new internal overlay holding a copy of the reference items.
        /// </summary>
        private void setOutputOverlay()
        {
            // Cleared first, so a throw below leaves no overlay number from an earlier run.
            this._outputOverlay = -1;

            Overlay referenceOverlay = (Overlay)this.comboBoxSpatialReferenceOverlay.SelectedItem;

            // The filter and locus names stay empty unless the overlay has them. A failed
            // GetOverlayFilter or GetOverlayLocus call is swallowed, and the scan below then runs
            // without it.
            this._overlayFilter = "";
            this._overlayLocus = "";
            try
            {
                this._sis.GetOverlayFilter(referenceOverlay.OverlayNo, "OverlayFilter");
                this._overlayFilter = "OverlayFilter";
            }
            catch
            {
            }
            try
            {
                this._sis.GetOverlayLocus(referenceOverlay.OverlayNo, "OverlayLocus");
                this._overlayLocus = "OverlayLocus";
            }
            catch
            {
            }

            // Writing to a new column needs an ADMIN overlay; otherwise this throws and
            // _outputOverlay stays -1.
            if( this.radioButtonResultsNewColumn.Checked )
            {
                if( referenceOverlay.Status != OverlayStatus.ADMIN )
                {
                    throw new Exception( "Selected overlay is not editable" );
                }

                // The column is added only while the warning label is hidden.
                if( ! this.labelResultsColumnWarning.Visible )
                    referenceOverlay.AddSchemaColumn( this._columnNameStub + "#" );

                this._outputOverlay = referenceOverlay.OverlayNo;
            }
            else
            {
                // The value read from _nOverlay& is both the number passed to
                // CreateInternalOverlay and the output overlay. It is set as the default overlay
                // before any items are copied.
                this._outputOverlay = this._sis.GetInt(4, 0, "_nOverlay&");
                this._sis.CreateInternalOverlay( loader.RiskTypeName(this._formMode), (short)this._outputOverlay );
                this._sis.SetInt( 4, 0, "_nDefaultOverlay&", this._outputOverlay );
                this._formProgress = new FormProgress( this, "Making copy of the reference overlay" );
                this._formProgress.Show();
                // DoEvents lets the progress form paint before the scan and copy, which run on
                // this thread.
                Application.DoEvents();

                // Items of the reference overlay, limited by any filter and locus found above, are
                // gathered into ItemsToCopy. Copying and emptying the list happen only when the
                // scan finds items.
                if( this._sis.ScanOverlay( "ItemsToCopy", referenceOverlay.OverlayNo, this._overlayFilter, this._overlayLocus ) > 0 )
                {
                    this._sis.CopyListItems( "ItemsToCopy" );
                    this._sis.EmptyList( "ItemsToCopy" );
                }

                // The progress form is closed and released whether or not anything was copied.
                this._formProgress.Close();
                this._formProgress = null;
            }
        }// private void setOutputOverlay()
    }// public partial class FormRiskMapping : System.Windows.Forms.Form
}// namespace riskModeller
