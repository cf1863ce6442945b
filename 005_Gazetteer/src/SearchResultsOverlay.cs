namespace Gazetteer
{
    using System;
    using System.Collections;
    using System.Data;
    using System.Linq;
    using System.Text;
    using System.Windows;

    /// <summary>
    /// The SIS side of SearchWizardResultsPage: writes the chosen results into the results overlay
    /// as labelled points and keeps this add-in's label theme on that overlay. It holds no control,
    /// so it runs wherever the add-in's desktop does; the page hands it the label settings as its
    /// controls stand.
    /// </summary>
    public class SearchResultsOverlay
    {
        private Gazetteer gaz;
        private string displayProperty;
        private string scaleText;
        private string line1;
        private string line2;
        private string line3;
        private int? labelSize;

        public SearchResultsOverlay(Gazetteer gaz, string displayProperty, string scaleText, string line1, string line2, string line3, int? labelSize)
        {
            this.gaz = gaz;
            this.displayProperty = displayProperty;
            this.scaleText = scaleText;
            this.line1 = line1;
            this.line2 = line2;
            this.line3 = line3;
            this.labelSize = labelSize;
        }

        /// <summary>
        /// Adds each selected row (a DataRowView: X, Y, then the result fields) to the results
        /// overlay, which it creates on first use, then zooms to the overlay and stores the scale.
        /// </summary>
        /// <param name="resetLabelTheme">User option to apply the gazetteer label theme to the overlay.</param>
        /// <param name="resetOverlay">User option to clear the previous results overlay.</param>
        public void WriteResults(IEnumerable selectedRows, bool resetLabelTheme, bool resetOverlay)
        {
            string sDefaultDisplayProp = this.displayProperty;
            double dZoomScale;
            // Any text in the scale box that does not parse as a double falls back to
            // a scale of 1250. That scale is used for the new overlay, the view and
            // the stored preference.
            if (!double.TryParse(this.scaleText, out dZoomScale))
            {
                dZoomScale = 1250;
            }

            // The active overlay is captured first so it can be restored once the
            // points have been added to the results overlay.
            int iDefaultActiveOverlay = Loader.SIS.GetInt(4, 0, StringDecoder.DecodeString(-1315517616));
            int iDesiredOverlay = -1;
            int iNumOverlays = Loader.SIS.GetInt(4, 0, StringDecoder.DecodeString(-1315517624));
            // Only the first overlay whose name matches is reused; later duplicates
            // are ignored.
            for (int iOverlayIndex = 0; iOverlayIndex < iNumOverlays; iOverlayIndex++)
            {
                if (Loader.SIS.GetStr(5, iOverlayIndex, StringDecoder.DecodeString(-1315517575)) == StringDecoder.DecodeString(-1315517590))
                {
                    // Found previously created overlay.
                    if (Loader.SIS.GetInt(5, iOverlayIndex, StringDecoder.DecodeString(-1315517667)) != 3)
                    {
                        // Forces the found overlay's mode to 3, so it is in that state
                        // before points are added to it.
                        Loader.SIS.SetInt(5, iOverlayIndex, StringDecoder.DecodeString(-1315517667), 3);
                    }
                    // Existing items are deleted only when the user chose to replace
                    // results and the scan found at least one item. An empty overlay
                    // is left as it is.
                    if (resetOverlay && Loader.SIS.ScanOverlay(StringDecoder.DecodeString(-1315517684), iOverlayIndex, string.Empty, string.Empty) > 0)
                    {
                        // Reset the overlay
                        Loader.SIS.Delete(StringDecoder.DecodeString(-1315517684));
                    }
                    iDesiredOverlay = iOverlayIndex;
                    break;
                }
            }
            if (iDesiredOverlay == -1)
            {
                // No found overlay, create one.
                iNumOverlays = Loader.SIS.GetInt(4, 0, StringDecoder.DecodeString(-1315517624));
                Loader.SIS.CreateInternalOverlay(StringDecoder.DecodeString(-1315517590), iNumOverlays);
                Loader.SIS.SetInt(5, iNumOverlays, StringDecoder.DecodeString(-1315517633), Convert.ToInt32(true));
                Loader.SIS.SetFlt(5, iNumOverlays, StringDecoder.DecodeString(-1315517226), dZoomScale);
                iDesiredOverlay = iNumOverlays;
            }
            
            // Store this overlay as the active one.
            Loader.SIS.SetInt(4, 0, StringDecoder.DecodeString(-1315517616), iDesiredOverlay);

            // Add each gaz search result.
            foreach (DataRowView oDataGridRowView in selectedRows)
            {
                double dXCoord = double.Parse(oDataGridRowView[0].ToString());
                double dYCoord = double.Parse(oDataGridRowView[1].ToString());
                StringBuilder sbProperties = new StringBuilder();

                // Skip the X,Y columns.
                for (int iColIndex = 2; iColIndex < oDataGridRowView.Row.ItemArray.Count<object>(); iColIndex++)
                {
                    if (iColIndex > 2)
                    {
                        sbProperties.Append(StringDecoder.DecodeString(-1315517248));
                    }
                    sbProperties.Append(oDataGridRowView[iColIndex].ToString());
                }
                // The point is created first and the following SetStr calls on item 0
                // apply to it, so UpdateItem must follow them to commit the values.
                Loader.SIS.CreatePoint(dXCoord, dYCoord, 0, sDefaultDisplayProp, 0, 1);
                Loader.SIS.SetStr(0, 0, StringDecoder.DecodeString(-1315517239), this.gaz.Name);
                Loader.SIS.SetStr(0, 0, StringDecoder.DecodeString(-1315517186), sbProperties.ToString());
                Loader.SIS.UpdateItem();
            }

            Loader.SIS.SetFlt(4, 0, StringDecoder.DecodeString(-1315517293), dZoomScale);
            // Applies the stored scale to the overlay only when that property reads
            // -1.
            if (Loader.SIS.GetInt(5, iDesiredOverlay, StringDecoder.DecodeString(-1315517633)) == -1)
            {
                Loader.SIS.SetFlt(5, iDesiredOverlay, StringDecoder.DecodeString(-1315517226), dZoomScale);
            }
            // Builds a list of everything in the overlay, not only the points just
            // added. With "replace previous results" off, the zoom therefore covers
            // older results too.
            Loader.SIS.CreateListFromOverlay(iDesiredOverlay, StringDecoder.DecodeString(-1315517987));
            int iListSize = Loader.SIS.GetListSize(StringDecoder.DecodeString(-1315517987));
                // One item has no useful extent, so the view is set to a 2×2 box
                // around it and then forced to the chosen scale. A point at (500, 200)
                // gives 499..501 by 199..201 before the scale is applied.
                if (iListSize == 1)
                {
                Loader.SIS.OpenList(StringDecoder.DecodeString(-1315517987), 0);
                double dX1 = Loader.SIS.GetFlt(0, 0, StringDecoder.DecodeString(-1315517308));
                double dY1 = Loader.SIS.GetFlt(0, 0, StringDecoder.DecodeString(-1315517261));
                Loader.SIS.SetViewExtent(dX1 - 1, dY1 - 1, 0, dX1 + 1, dY1 + 1, 0);
                Loader.SIS.SetFlt(4, 0, StringDecoder.DecodeString(-1315517293), dZoomScale);
            }
        else if (iListSize > 1)
            {
            // Best fit zoom to the extent of the results list.
            double dX1, dY1, dZ1, dX2, dY2, dZ2;
            // Several items are fitted to their combined extent. If that fit is closer
            // than the chosen scale, the view is pulled back out to it, so the fit
            // never zooms in further than the preferred scale.
            Loader.SIS.SplitExtent(out dX1, out dY1, out dZ1, out dX2, out dY2, out dZ2, Loader.SIS.GetListExtent(StringDecoder.DecodeString(-1315517987)));
                Loader.SIS.SetViewExtent(dX1, dY1, dZ1, dX2, dY2, dZ2);
            if (Loader.SIS.GetFlt(4, 0, StringDecoder.DecodeString(-1315517293)) < dZoomScale)
            {
                Loader.SIS.SetFlt(4, 0, StringDecoder.DecodeString(-1315517293), dZoomScale);
            }
            }

        // Reset the overlay temporary list.
            Loader.SIS.EmptyList(StringDecoder.DecodeString(-1315517987));

        // Apply the label theme if the user wants.
            if (resetLabelTheme)
            {
            this.updatePreferredLabelTheme(iDesiredOverlay);
            }

        // Restore original values in the Sis.
            Loader.SIS.SetInt(4, 0, StringDecoder.DecodeString(-1315517616), iDefaultActiveOverlay);
            
        // Persist these prefs for future uses
        Loader.SIS.SetProfileStr(StringDecoder.DecodeString(-1315517850), dZoomScale.ToString());
        }

        /// <summary>
        /// True only when the desktop has at least one window and a product property equals the
        /// expected value. The wizard refuses to write into other hosts.
        /// </summary>
        public bool IsSisProductRunningWorkspace(Talbenor.SIS.GisLink.Library.Desktop oDesktop)
        {
            bool fResult = false;
            if (oDesktop.GetNumWnd() > 0 && oDesktop.GetStr(4, 0, StringDecoder.DecodeString(-1315517347)) == StringDecoder.DecodeString(-1315517361))
            {
            fResult = true;
            }
            return fResult;
        }

        /// <summary>
        /// Removes any earlier copy of this page's label theme before inserting a new one, so
        /// repeated saves do not stack themes on the overlay.
        /// </summary>
        public void updatePreferredLabelTheme(int iOverlayIndex)
        {
            // Firstly remove any old ones.
            if (this.findLabelTheme(iOverlayIndex) != -1)
            {
                this.removeLabelTheme(iOverlayIndex);
            }

            // Now create the preferred theme and insert it into the overlay.
            try
            {
                // The label theme is built from the three line fields and the size box, then
                // stored under a fixed name and inserted at position 0 of the overlay's themes.
                Loader.SIS.CreateLabelTheme(StringDecoder.DecodeString(-1315517186));
                Loader.SIS.SetInt(13, 0, StringDecoder.DecodeString(-1315517341), Convert.ToInt32(true));
                Loader.SIS.SetInt(13, 0, StringDecoder.DecodeString(-1315517424), Convert.ToInt32(true));
                Loader.SIS.SetStr(13, 0, StringDecoder.DecodeString(-1315517435), this.line3);
                Loader.SIS.SetStr(13, 0, StringDecoder.DecodeString(-1315517391), this.line2);
                Loader.SIS.SetStr(13, 0, StringDecoder.DecodeString(-1315517405), this.line1);
                Loader.SIS.SetInt(13, 0, StringDecoder.DecodeString(-1315516971), Convert.ToInt32(true));
                Loader.SIS.SetInt(13, 0, StringDecoder.DecodeString(-1315516983), 0);
                Loader.SIS.SetInt(13, 0, StringDecoder.DecodeString(-1315516931), 25);
                // Convert.ToInt32 of a null Value gives 0, so a cleared size box yields size 0.
                Loader.SIS.SetInt(13, 0, StringDecoder.DecodeString(-1315516948), Convert.ToInt32(this.labelSize));
                Loader.SIS.SetInt(13, 0, StringDecoder.DecodeString(-1315517055), Convert.ToInt32(false));
                Loader.SIS.StoreTheme(StringDecoder.DecodeString(-1315517008));
                Loader.SIS.InsertOverlayTheme(iOverlayIndex, StringDecoder.DecodeString(-1315517008), 0);
            }
            catch (Exception ex)
            {
                Utils.Show(() => MessageBox.Show(ex.Message, Loader.AppName, MessageBoxButton.OK, MessageBoxImage.Error));
            }
            // Releases the connection even after a theme error, so callers reach this point with
            // Loader.SIS null.
            Loader.SIS.Dispose();
            Loader.SIS = null;
        }

        /// <summary>
        /// A theme counts as ours when both of its identifying properties match the values used
        /// when it was created. Returns the first match or -1.
        /// </summary>
        public int findLabelTheme(int iOverlayBufferIndex)
        {
            int iNumThemes = Loader.SIS.GetInt(5, iOverlayBufferIndex, StringDecoder.DecodeString(-1315517019));
            for (int iThemeIndex = 0; iThemeIndex < iNumThemes; iThemeIndex++)
            {
                // Each theme is copied out to a named slot and loaded, so the GetStr calls below
                // read that theme's properties.
                Loader.SIS.GetOverlayTheme(iOverlayBufferIndex, StringDecoder.DecodeString(-1315517100), iThemeIndex);
                Loader.SIS.LoadTheme(StringDecoder.DecodeString(-1315517100));
                if (
                    Loader.SIS.GetStr(13, 0, StringDecoder.DecodeString(-1315517112)) == StringDecoder.DecodeString(-1315517057) &&
                    Loader.SIS.GetStr(13, 0, StringDecoder.DecodeString(-1315517077)) == StringDecoder.DecodeString(-1315517186)
                    )
                {
                    // Found.
                    return iThemeIndex;
                }
            }
            return -1;
        }

        public void removeLabelTheme(int iOverlayBufferIndex)
        {
            int iNumThemes = Loader.SIS.GetInt(5, iOverlayBufferIndex, StringDecoder.DecodeString(-1315517019));
            // Walks from the last index down so that removing a theme does not shift the indexes
            // still to be visited. It removes every matching copy, not just the first.
            for (int iThemeIndex = iNumThemes - 1; iThemeIndex >= 0; iThemeIndex--)
            {
                Loader.SIS.GetOverlayTheme(iOverlayBufferIndex, StringDecoder.DecodeString(-1315517100), iThemeIndex);
                Loader.SIS.LoadTheme(StringDecoder.DecodeString(-1315517100));
                if (
                    Loader.SIS.GetStr(13, 0, StringDecoder.DecodeString(-1315517112)) == StringDecoder.DecodeString(-1315517057) &&
                    Loader.SIS.GetStr(13, 0, StringDecoder.DecodeString(-1315517077)) == StringDecoder.DecodeString(-1315517186)
                    )
                {
                    // Found.
                    Loader.SIS.RemoveOverlayTheme(iOverlayBufferIndex, iThemeIndex);
                }
            }
        }

        /// <summary>
        /// Same name match as on save, so both paths agree on which overlay holds the results. It
        /// also sets the mode to 3 as a side effect.
        /// </summary>
        public int findLastGazOverlayUsed()
        {
            int iNumOverlays = Loader.SIS.GetInt(4, 0, StringDecoder.DecodeString(-1315517624));
            for (int iOverlayIndex = 0; iOverlayIndex < iNumOverlays; iOverlayIndex++)
            {
                if (Loader.SIS.GetStr(5, iOverlayIndex, StringDecoder.DecodeString(-1315517575)) == StringDecoder.DecodeString(-1315517590))
                {
                    if (Loader.SIS.GetInt(5, iOverlayIndex, StringDecoder.DecodeString(-1315517667)) != 3)
                    {
                        Loader.SIS.SetInt(5, iOverlayIndex, StringDecoder.DecodeString(-1315517667), 3);
                    }
                    return iOverlayIndex;
                }
            }
            return -1;
        }
    }
}
