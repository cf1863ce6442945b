/*
 * Runs the last step of the apply wizard, writing speed statistics onto road links in the chosen
 * overlay. Next calls ApplySpeeds, which first scans link items into the named SIS list _listName
 * and indexes their road ids by list position. It then optionally writes default speeds for each
 * road id found through property filters, and writes per-link figures from the speed database onto
 * the matching list items. Options come from static ApplyWindow fields set by the earlier pages,
 * and the Desktop session comes from the application properties. Progress messages go to
 * ListBoxProgress, and the list is emptied at the end.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Input;
using System.Runtime.InteropServices;
using System.Diagnostics;
using System.Data.OleDb;
using Talbenor.SIS.GisLink.Library;
using System.Text;

namespace MeldaRen
{
    /// <summary>
    /// Implementation of ApplyPageApply
    /// </summary>
    public partial class ApplyPageApply : System.Windows.Controls.Page
    {
        //SIS object types and filter operators
        private const int ObjTypeCurrentItem = 0;
        private const int ObjTypeOverlay = 5;
        /// <summary>
        /// Passed to CombineFilter to AND the road id filter with the no-existing-speed filter.
        /// </summary>
        private const int FilterOpAnd = 1;

        /// <summary>
        /// Captured in the constructor and used by Cancel/Close to shut this dialog rather than
        /// whatever window is active later.
        /// </summary>
        private IntPtr _windowPointer = IntPtr.Zero;
        private Desktop _sis;                        //SIS.GisLink session
        
        /// <summary>
        /// Shared by the methods below: GetListOfRoadLinks fills it, the dictionary values are
        /// positions in it, SetDefaultSpeeds scans it and ApplySpeeds empties it.
        /// </summary>
        private string _listName = "linksList";     //name of list that will hold overlay objects for editing
        /// <summary>
        /// Every written speed is multiplied by this; it stays 1.0 when ApplyWindow.UnitsMph is
        /// true.
        /// </summary>
        private double _conversionFactor = 1.0;

        //Win32 API - we need this as at the time we run this dialog, the SIS window does not have the focus
        //            this prevents us from closing the dialog after the process has finished
        [DllImport("user32.dll")]
        private static extern IntPtr GetActiveWindow();

        public ApplyPageApply()
        {
            InitializeComponent();

            _windowPointer = GetActiveWindow();
            _sis = (Desktop)System.Windows.Application.Current.Properties["Desktop"];

            //conversion factor from mph to kph, or vice versa
            if (!ApplyWindow.UnitsMph)
            {
                // Example: a database average of 30.0 is written as about 48.28 when mph is not
                // selected.
                _conversionFactor = 1.609340;
            } 
        }

        //=================================================================
        private void BackButton_Click(object sender, RoutedEventArgs e)
        {
            NavigationService.GoBack();
        }

        //=================================================================
        private void CancelButton_Click(object sender, RoutedEventArgs e)
        {
            Utils.CloseWindowWithPointer(_windowPointer);
        }

        //=================================================================
        private void NextButton_Click(object sender, RoutedEventArgs e)
        {
            // The work runs synchronously on the UI thread; Next and Back are never re-enabled, so
            // the apply step cannot be run twice from this page.
            NextButton.IsEnabled = false;
            BackButton.IsEnabled = false;
            CancelButton.IsEnabled = false;
            
            Mouse.OverrideCursor = Cursors.Wait;
            ApplySpeeds();
            Mouse.OverrideCursor = null;
            
            CancelButton.Content = "Close";
            CancelButton.IsEnabled = true;
        }
        
        //=================================================================
        private void ApplySpeeds()
        {
            //get a list of the roads to be updated
            Dictionary<string, int> RoadIdListIndex;
            // The gate is the number of scanned links, including those without a road id, not the
            // dictionary size.
            if (GetListOfRoadLinks(out RoadIdListIndex) > 0) 
            {
                // Defaults are written first, so database values replace them on any link that has
                // both.
                SetDefaultSpeeds();

                SetIndividualLinkSpeeds(RoadIdListIndex);

                //clear the list so we don't leave trash behind
                _sis.EmptyList(_listName);
                RoadIdListIndex.Clear();
            }
        }

        //=================================================================
        private int GetListOfRoadLinks(out Dictionary<string, int> Dict)
        {
            int RoadLinksFound = 0;
            // With this comparer, T999 and t999 are one key, so the second is counted as a
            // duplicate.
            Dict = new Dictionary<string, int>(StringComparer.OrdinalIgnoreCase);   //ignore case when comparing road ids, could be t999 and T999 in the same dataset...

            //create a list ofItems to be updated with the speed data
            AddToLog(string.Format("Retrieving road ids ({0})", ApplyWindow.RoadIdAttribute));
            // Limits the scan to items of class Link.
            _sis.CreateClassTreeFilter("linksFilter", "-Item +Link");

            //identify all the roads from the chosen overlay
            if (ApplyWindow.WholeDataset)
            {
                // The whole-dataset option scans the overlay's underlying dataset, so the
                // overlay's own filters and locus are not applied.
                int DatasetNo = _sis.GetInt(ObjTypeOverlay, ApplyWindow.RoadOverlayNo, "_nDataset&");
                RoadLinksFound = _sis.ScanDataset(_listName, DatasetNo, "linksFilter", "");
            }
            else 
            {
                // Otherwise the overlay scan is used, which honours its filters or locus.
                RoadLinksFound = _sis.ScanOverlay(_listName, ApplyWindow.RoadOverlayNo, "linksFilter", "");
            }

            int DuplRoadIds = 0;
            
            //open a list cursor containing the road ids
            if (RoadLinksFound > 0)
            {
                // Reads the road id attribute of each list item, in list order.
                _sis.OpenListCursor("linksCursor", _listName, ApplyWindow.RoadIdAttribute);

                //read the list cursor
                string RoadIdList = _sis.GetCursorValues("linksCursor", 0, 0, "\t", "null");
                _sis.CloseCursor("linksCursor");

                //read out returned string into a string array - one entry per tab-delimited string in the return
                string[] LinkList = RoadIdList.Split('\t');

                //add the road ids with the relevant index so we can quickly retrieve the list item number
                for (int i = 0; i <= LinkList.GetUpperBound(0); i++)
                {
                    // "null" is the placeholder requested from GetCursorValues for missing values,
                    // so a road id spelled null is skipped too.
                    if (LinkList[i] != "null")  //ignore items with no road id
                    {
                        try
                        {
                            // Only the first link with an id is kept. For ids T1, t1, T2 the
                            // dictionary holds T1→0 and T2→2 and DuplRoadIds is 1, so the link at
                            // position 1 gets no database speed.
                            if (Dict.ContainsKey(LinkList[i]))
                            {
                                DuplRoadIds++;
                            }
                            else
                            {
                                // The value is the split position, which matches the list position
                                // later passed to OpenList.
                                Dict.Add(LinkList[i], i);
                            }
                        }
                        catch { }
                    }
                }
            }
            //report findings
            StringBuilder result = new StringBuilder(string.Format("{0} road ids found", Dict.Count)); 

            if (DuplRoadIds > 0)
            {
                result.AppendFormat(" ({0} links have duplicate road ids)", DuplRoadIds);
            }

            AddToLog(result.ToString());

            // Returns the scanned link count, not the number of distinct ids.
            return RoadLinksFound;
        }

        //=================================================================
        private void SetIndividualLinkSpeeds(Dictionary<string, int> RoadIdListIndex)
        {
            // Used as the gate and as the progress denominator; rows are not counted directly,
            // hence the 100 cap below.
            int RoadIdsFound = ApplyWindow.SpeedDatabase.CountRoadIds();
            if (RoadIdsFound > 0)
            {
                AddToLog(string.Format("Setting {0} speeds from speed database ", RoadIdsFound));

                ProgressBar.Visibility = Visibility.Visible;
                // Refresh is called because the loop blocks the thread that draws the bar.
                ProgressBar.Refresh();

                int TicksSoFar = 0;

                int LinksUpdated = 0;
                Stopwatch w = new Stopwatch();
                w.Start();

                foreach (DataRow row in ApplyWindow.SpeedDatabase.GetSpeedDataTable().Rows)
                {
                    string RoadId = null;

                    // A null or empty RoadId skips the update but still advances progress.
                    if (Convert.IsDBNull(row["RoadId"]) == false)
                    {
                        RoadId = (string)row["RoadId"];
                    }

                    if (!string.IsNullOrEmpty(RoadId))
                    {
                        int CountOfSpeed = 0;
                        // Count is not converted; the three speeds are, and a null in any of them
                        // is not handled here.
                        double AvgOfSpeed = (double)row["AvgOfSpeed"] * _conversionFactor;
                        double MinOfSpeed = (double)row["MinOfSpeed"] * _conversionFactor;
                        double MaxOfSpeed = (double)row["MaxOfSpeed"] * _conversionFactor;
                        double StDevOfSpeed;

                        if (!Convert.IsDBNull(row["StDevOfSpeed"]))
                        {
                            StDevOfSpeed = (double)row["StDevOfSpeed"] * _conversionFactor;
                        }
                        else
                        {
                            // -1.0 marks a missing standard deviation, tested before writing
                            // below.
                            StDevOfSpeed = -1.0;
                        }

                        CountOfSpeed = (int)row["CountOfSpeed"];
                        // Worked on converted values: min 20 and max 50 give a range of 30.
                        double RangeOfSpeed = MaxOfSpeed - MinOfSpeed;

                        int LinkIdx;
                        //if the road id is in the list of links, then update that link...
                        if (RoadIdListIndex.TryGetValue(RoadId, out LinkIdx) == true)
                        {
                            try
                            {
                                // OpenList makes the item at LinkIdx the current item, which the
                                // ObjTypeCurrentItem setters write to and UpdateItem commits. With
                                // a stub of Speed, the names are Speed#, Speed_NP&, Speed_Min# and
                                // so on.
                                _sis.OpenList(_listName, LinkIdx);
                                _sis.SetFlt(ObjTypeCurrentItem, 0, ApplyWindow.RoadSpeedAttributeStub + "#", AvgOfSpeed);
                                _sis.SetInt(ObjTypeCurrentItem, 0, ApplyWindow.RoadSpeedAttributeStub + "_NP&", CountOfSpeed);

                                if (ApplyWindow.ApplyMin)
                                {
                                    _sis.SetFlt(ObjTypeCurrentItem, 0, ApplyWindow.RoadSpeedAttributeStub + "_Min#", MinOfSpeed);
                                }

                                if (ApplyWindow.ApplyMax)
                                {
                                    _sis.SetFlt(ObjTypeCurrentItem, 0, ApplyWindow.RoadSpeedAttributeStub + "_Max#", MaxOfSpeed);
                                }

                                if (ApplyWindow.ApplyRange)
                                {
                                    _sis.SetFlt(ObjTypeCurrentItem, 0, ApplyWindow.RoadSpeedAttributeStub + "_Range#", RangeOfSpeed);
                                }

                                if (ApplyWindow.ApplyStDev)
                                {
                                    if (StDevOfSpeed >= 0.0)    //-1.0 = NULL StDev value
                                    {
                                        _sis.SetFlt(ObjTypeCurrentItem, 0, ApplyWindow.RoadSpeedAttributeStub + "_StDev#", StDevOfSpeed);
                                    }
                                }

                                _sis.UpdateItem();
                                LinksUpdated++;
                            }
                            catch (Exception e)
                            {
                                // A failing link is logged and skipped, and it is not counted in
                                // LinksUpdated.
                                AddToLog(string.Format("Failure to restore from list ({0})", e.Message));
                            }
                        }
                    }

                    //update progress...
                    TicksSoFar++;

                    // Example: 250 of 1000 gives 25; the bar is only redrawn when the whole
                    // percent changes and stays at or below 100.
                    int ApproxPercentDone = (int)(TicksSoFar / (double)RoadIdsFound * 100.0);
                    if ((ApproxPercentDone != ProgressBar.Value) && (ApproxPercentDone <= 100))
                    {
                        ProgressBar.Value = ApproxPercentDone;
                        ProgressBar.Refresh();
                    }
                }
                w.Stop();

                if (Loader.ShowTimings)
                {
                    AddToLog(string.Format("{0:0.0} seconds", Convert.ToDouble(w.ElapsedMilliseconds) / 1000.0));
                }
                
                AddToLog(string.Format("AVLS speeds written to {0} links", LinksUpdated));
            }
            else
            {
                AddToLog("No records in speed database");
            }
        }
        
        //=================================================================
        private void SetDefaultSpeeds()
        {
            // Returns immediately unless default speeds were chosen on an earlier page.
            if (ApplyWindow.SetDefaultSpeeds == false)
            {
                return;
            }

            //build a list of the road_ids that we need to find
            //loop through list, adding each road_id to the overlay filter
            //run filter, create links list
            //loop through list, use list_set to set speeds for links in filter..
            AddToLog("Setting default speeds");

            // Column 0 gives the property name and the value to match, and column 1 the speed. For
            // a column Class and id A, the filter is Class$="A".
            string RoadColName = ApplyWindow.DefaultSpeeds.Columns[0].ColumnName;

            for (int i = 0; i < ApplyWindow.DefaultSpeeds.Rows.Count; i++)
            {
                //get road id and speed pair;
                string NextRoadId = ApplyWindow.DefaultSpeeds.Rows[i][0].ToString();
                double NextRoadSpeed = Convert.ToDouble(ApplyWindow.DefaultSpeeds.Rows[i][1].ToString());
                //add road id to filter..
                _sis.CreatePropertyFilter("roadFilter", RoadColName + "$=\"" + NextRoadId + "\"");

                // Without overwrite, the filter also requires the speed property to be absent, so
                // links that already hold a value keep it.
                if (ApplyWindow.OverwriteExisting == false)
                {
                    _sis.CreatePropertyFilter("noSpeed", string.Format("Exists(\"{0}#\")=0", ApplyWindow.RoadSpeedAttributeStub));
                    _sis.CombineFilter("roadFilter", "roadFilter", "noSpeed", FilterOpAnd);
                }
                
                // Only items already in _listName are searched, so defaults touch just the links
                // scanned earlier, including those with no road id.
                int RoadsFound = _sis.ScanList("setSpeedList", _listName, "roadFilter", "");

                AddToLog(string.Format("Setting speed {0} on {1} {2} links", NextRoadSpeed, RoadsFound, NextRoadId));
                if(RoadsFound > 0)
                {
                    // The default is converted like database speeds, and its count is set to 0,
                    // unlike observed speeds.
                    _sis.SetListFlt("setSpeedList", ApplyWindow.RoadSpeedAttributeStub + "#", NextRoadSpeed * _conversionFactor);
                    _sis.SetListInt("setSpeedList", ApplyWindow.RoadSpeedAttributeStub + "_NP&", 0);

                    _sis.EmptyList("setSpeedList");
                }
            }
        }
        //=================================================================
        private void AddToLog(string message)
        {
            // Blank messages are ignored; each item is scrolled into view and refreshed so the log
            // updates during the blocking run.
            if (!string.IsNullOrWhiteSpace(message))
            {
                System.Windows.Controls.ListViewItem lvItem = new System.Windows.Controls.ListViewItem { Content = message };
                this.ListBoxProgress.Items.Add(lvItem);
                this.ListBoxProgress.ScrollIntoView(lvItem);
                this.ListBoxProgress.Refresh();
            }
        }


    }
}
