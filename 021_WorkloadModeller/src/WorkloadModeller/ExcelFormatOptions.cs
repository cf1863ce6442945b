/*
 * Holds the settings used when formatting spreadsheet output: flags for station names and IDs,
 * five chart colour indices, the chart size, and a background colour table per category.
 * LoadIncidentCategoryRGB builds that table from the rows the database query returns. It reads
 * each row's category_colour either as inline R/G/B digits or as a name looked up in a colour text
 * file in the executable's folder. The file is read into a static dictionary shared by every
 * instance, and only while that dictionary is still null. The lookup methods then search three
 * colour lists kept in step, by index, with the category list.
 */
using System;
using System.IO;
using System.Collections.Generic;
using System.Text.RegularExpressions;

namespace WorkloadModeller
{
    public class ExcelFormatOptions
    {
        /// <summary>
        /// Plain option values with defaults; nothing in this class checks the range of the colour
        /// indices or chart sizes.
        /// </summary>
        private bool mbStationNames = false;
        private bool mbRotateIds = false;
        private int mnIndex1 = 17;
        private int mnIndex2 = 18;
        private int mnIndex3 = 21;
        private int mnIndex4 = 3;
        private int mnIndex5 = 6;
        private double mdChartWidth = 800.0;
        private double mdChartHeight = 400.0;

        /// <summary>
        /// Parallel lists: entry i of each of the four belongs to the same category. All four stay
        /// null until LoadIncidentCategoryRGB runs, so IncidentCategoryR, G and B need that call
        /// first, while IncidentCategoryCount, IncidentCategory and IncidentCategoryDefined return
        /// 0, an empty string or false instead.
        /// </summary>
        private List<string> mIncidentCategories;
        private List<int> mBackRed;
        private List<int> mBackGreen;
        private List<int> mBackBlue;

        /// <summary>
        /// Static, so the colour file is loaded once and shared by all instances. It stays null if
        /// the file is absent or cannot be opened, and the next load then tries again.
        /// </summary>
        private static Dictionary<string, Rgbtrio> mCategoryRGB;

        public ExcelFormatOptions()
        {
        }

        public bool OutputStationNames
        {
            get
            {
                return mbStationNames;
            }
            set
            {
                mbStationNames = value;
            }
        }

        public bool RotateStationIds
        {
            get
            {
                return mbRotateIds;
            }
            set
            {
                mbRotateIds = value;
            }
        }

        public int ChartColourIndex1
        {
            get
            {
                return mnIndex1;
            }
            set
            {
                mnIndex1 = value;
            }
        }

        public int ChartColourIndex2
        {
            get
            {
                return mnIndex2;
            }
            set
            {
                mnIndex2 = value;
            }
        }

        public int ChartColourIndex3
        {
            get
            {
                return mnIndex3;
            }
            set
            {
                mnIndex3 = value;
            }
        }

        public int ChartColourIndexHigher
        {
            get
            {
                return mnIndex4;
            }
            set
            {
                mnIndex4 = value;
            }
        }

        public int ChartColourIndexHeading
        {
            get
            {
                return mnIndex5;
            }
            set
            {
                mnIndex5 = value;
            }
        }

        public double ChartWidth
        {
            get
            {
                return mdChartWidth;
            }
            set
            {
                mdChartWidth = value;
            }
        }

        public double ChartHeight
        {
            get
            {
                return mdChartHeight;
            }
            set
            {
                mdChartHeight = value;
            }
        }

        /// <summary>
        /// Rebuilds the category colour table from scratch on each call, and clearing all four
        /// lists together keeps them the same length. A null result from the query leaves the lists
        /// empty. Rows whose colour is null, has a part over 255, or is a name not found in the
        /// file are skipped.
        /// </summary>
        public void LoadIncidentCategoryRGB()
        {
            if (mIncidentCategories == null)
            {
                mIncidentCategories = new List<string>();
                mBackRed = new List<int>();
                mBackGreen = new List<int>();
                mBackBlue = new List<int>();
            }
            else
            {
                mIncidentCategories.Clear();
                mBackRed.Clear();
                mBackGreen.Clear();
                mBackBlue.Clear();
            }

            if (mCategoryRGB == null)
            {
                LoadCategoryColourText();
            }
            int index;
            System.Data.DataTable dt = ModellerUtilities.Database.GetData(Talbenor.WorkloadModeller.Database.Select.col_provenance);

            if (dt != null)
            {
                for (index = 0; index < dt.Rows.Count; index++)
                {
                    if (dt.Rows[index]["category_colour"] != DBNull.Value)
                    {
                        string ou = Convert.ToString(dt.Rows[index]["category_colour"]);
                        // Finds inline colours anywhere in the text, in any case, with an optional
                        // "/W" after the red and the green digits: "R10G20B30" and "r10/wg20/wb30"
                        // both give (10, 20, 30).
                        Regex re = new Regex(@"R(?<red>\d+)(/W)?G(?<green>\d+)(/W)?B(?<blue>\d+)", RegexOptions.IgnoreCase);
                        if (re.IsMatch(ou))
                        {
                            Match result = re.Match(ou);
                            int red = Convert.ToInt32(result.Groups["red"].Value);
                            int green = Convert.ToInt32(result.Groups["green"].Value);
                            int blue = Convert.ToInt32(result.Groups["blue"].Value);

                            // The regex allows digits only, so no part can be negative and only
                            // the upper bound needs checking; a row such as "R300G0B0" is dropped.
                            if ((red < 256) & (green < 256) & (blue < 256))
                            {
                                mIncidentCategories.Add(Convert.ToString(dt.Rows[index]["category_name"]));
                                mBackRed.Add(red);
                                mBackGreen.Add(green);
                                mBackBlue.Add(blue);
                            }
                        }
                        else if (mCategoryRGB != null)
                        {
                            // Any other text is treated as a colour name: it is lowercased and
                            // stripped of "#" to match the keys built by LoadCategoryColourText,
                            // so "#Flood" looks up "flood".
                            string cat = ou.ToLower().Replace(@"#", string.Empty);
                            Rgbtrio rgb = new Rgbtrio();
                            // TryGetValue overwrites rgb, and the category is added only on a hit.
                            if (mCategoryRGB.TryGetValue(cat, out rgb))
                            {
                                mIncidentCategories.Add(Convert.ToString(dt.Rows[index]["category_name"]));
                                mBackRed.Add(rgb.Red);
                                mBackGreen.Add(rgb.Green);
                                mBackBlue.Add(rgb.Blue);
                            }
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Returns 128 for a category that is not in the table. IndexOf is case-sensitive and
        /// returns the first match, so for a repeated category_name the first row's colour wins;
        /// the G and B methods below work the same way.
        /// </summary>
        public int IncidentCategoryR(string incidentCategory)
        {
            int r = 128;
            int index = mIncidentCategories.IndexOf(incidentCategory);
            if (index != -1)
            {
                r = mBackRed[index];
            }
            return r;
        }

        public int IncidentCategoryG(string incidentCategory)
        {
            int r = 128;
            int index = mIncidentCategories.IndexOf(incidentCategory);
            if (index != -1)
            {
                r = mBackGreen[index];
            }
            return r;
        }

        public int IncidentCategoryB(string incidentCategory)
        {
            int r = 128;
            int index = mIncidentCategories.IndexOf(incidentCategory);
            if (index != -1)
            {
                r = mBackBlue[index];
            }
            return r;
        }

        public int IncidentCategoryCount
        {
            get
            {
                if (mIncidentCategories == null)
                {
                    return 0;
                }
                else
                {
                    return mIncidentCategories.Count;
                }
            }
        }

        public string IncidentCategory(int index)
        {
            string ic = string.Empty;
            // A negative or out-of-range index gives an empty string rather than an exception.
            if ((mIncidentCategories != null) && (index >= 0 & index < mIncidentCategories.Count))
            {
                ic = mIncidentCategories[index];
            }
            return ic;
        }

        public bool IncidentCategoryDefined(string incidentCategory)
        {
            bool ok = false;
            if (mIncidentCategories != null)
            {
                ok = mIncidentCategories.IndexOf(incidentCategory) > -1;
            }
            return ok;
        }

        /// <summary>
        /// Reads lines of the form category=#RnGnBn; for example "Flood=#R0G0B255" stores the key
        /// "flood" with (0, 0, 255). ExecutableFolder is joined straight to the file name, so it
        /// has to end with a separator already.
        /// </summary>
        private void LoadCategoryColourText()
        {
            string filename = ModellerUtilities.ExecutableFolder + @"WmCategoryColours.txt";
            if (File.Exists(filename))
            {
                StreamReader sr = null;
                try
                {
                    sr = File.OpenText(filename);
                }
                catch (Exception)
                {
                    // If the file cannot be opened, the dictionary stays null and a later call
                    // tries again.
                    return;
                }

                mCategoryRGB = new Dictionary<string, Rgbtrio>();
                // The greedy category group takes everything before the last "=#R" that is
                // followed by the colour digits, and the line may carry more text after the blue
                // digits.
                Regex re = new Regex(@"(?<category>.*)\=\#R(?<red>\d+)G(?<green>\d+)B(?<blue>\d+)", RegexOptions.IgnoreCase);
                string line = null;
                // The loop runs once more after end of file with line null, and the null check
                // skips that pass.
                do
                {
                    line = sr.ReadLine();
                    if (!string.IsNullOrWhiteSpace(line) && re.IsMatch(line))
                    {
                        Match result = re.Match(line);
                        string cat = result.Groups["category"].Value;
                        int red = Convert.ToInt32(result.Groups["red"].Value);
                        int green = Convert.ToInt32(result.Groups["green"].Value);
                        int blue = Convert.ToInt32(result.Groups["blue"].Value);
                        if ((red < 256) & (green < 256) & (blue < 256))
                        {
                            cat = cat.ToLower().Replace(@"#", string.Empty);
                            // When two lines give the same key after lowercasing, the first line's
                            // colour is kept.
                            if (!mCategoryRGB.ContainsKey(cat))
                            {
                                mCategoryRGB.Add(cat, new Rgbtrio() { Red = red, Green = green, Blue = blue });
                            }
                        }
                    }
                }
                while (line != null);
                sr.Close();
            }
        }

        /// <summary>
        /// Plain holder for one colour's three components; nothing here limits their range.
        /// </summary>
        public class Rgbtrio
        {
            private int mRed;
            private int mGreen;
            private int mBlue;

            public Rgbtrio()
            {
            }

            public int Red
            {
                get
                {
                    return mRed;
                }
                set
                {
                    mRed = value;
                }
            }

            public int Green
            {
                get
                {
                    return mGreen;
                }
                set
                {
                    mGreen = value;
                }
            }

            public int Blue
            {
                get
                {
                    return mBlue;
                }
                set
                {
                    mBlue = value;
                }
            }
        }
    }
}
