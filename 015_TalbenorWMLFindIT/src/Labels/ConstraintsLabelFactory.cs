/*
 * Builds the text objects for the search dialog, the menu button, the results dialog and the zoom
 * warning dialog by looking up each string by key through one ILabelFetcher. Each Get method makes
 * a new object on every call and asks the fetcher once per property, so nothing is cached here and
 * a changed resource shows up on the next call. The fetcher comes in through the constructor and
 * can be swapped through Fetcher. Every method reads that property at call time, so it must hold a
 * fetcher before any of them runs.
 */
using Talbenor.WML.FindIT.Labels.Interfaces;
using Talbenor.WML.FindIT.Labels.SerializableLabels;

namespace Talbenor.WML.FindIT.Labels
{
    public class ConstraintsLabelFactory
    {
        /// <summary>
        /// Source of every label string; all four methods call Get on it, so a null value makes
        /// each of them throw a NullReferenceException.
        /// </summary>
        public ILabelFetcher Fetcher { get; set; }

        /// <summary>
        /// Stores the fetcher without checking it, so a null argument only fails later, on the
        /// first label request.
        /// </summary>
        public ConstraintsLabelFactory(ILabelFetcher labelFetcher)
        {
            Fetcher = labelFetcher;
        }

        /// <summary>
        /// Fills the main search dialog's labels, including one nested object per search mode, in a
        /// single initializer. If the fetcher throws on any key, no dialog label set is returned at
        /// all.
        /// </summary>
        public ConstraintsDialogLabels GetConstraintsDialogLabels()
        {
            // The select, buffer and MM objects read the same 'Dialog_Freehand_PressSearch_Text'
            // and 'Dialog_Freehand_PressDiscard_Text' keys as the freehand object, so all four
            // modes show the same search and discard prompts. To change the prompts of only one
            // mode, give that mode its own keys here.
            return new ConstraintsDialogLabels()
            {
                SearchFailedLabel = Fetcher.Get("Dialog_SearchFailedLabel"),
                DiscardButtonLabel = Fetcher.Get("Dialog_DiscardButton_Label"),
                SearchButtonLabel = Fetcher.Get("Dialog_SearchButton_Label"),
                ConstraintsDialogTitle = Fetcher.Get("Dialog_Title"),
                SearchingText = Fetcher.Get("Dialog_SearchingLabel"),
                SnappingEnabledImageText = Fetcher.Get("Dialog_SnappingEnabledImageText"),
                SnappingDisabledImageText = Fetcher.Get("Dialog_SnappingDisabledImageText"),
                DrawText = Fetcher.Get("Dialog_DrawText"),
                BufferText = Fetcher.Get("Dialog_BufferText"),
                SelectMMText = Fetcher.Get("Dialog_SelectMMText"),
                SelectText = Fetcher.Get("Dialog_SelectText"),

                FreeHand = new FreehandLabels()
                {
                    DrawSearchAreaText = Fetcher.Get("Dialog_Freehand_DrawSearchArea_Text"),
                    EnableSnappingLabel = Fetcher.Get("Dialog_Freehand_EnableSnapping_label"),
                    PressSearchText = Fetcher.Get("Dialog_Freehand_PressSearch_Text"),
                    PressDiscardText = Fetcher.Get("Dialog_Freehand_PressDiscard_Text"),
                    Title = Fetcher.Get("Dialog_Freehand_Title_Text")
                },
                SelectFeature = new SelectLabels()
                {
                    PressSearchText = Fetcher.Get("Dialog_Freehand_PressSearch_Text"),
                    PressDiscardText = Fetcher.Get("Dialog_Freehand_PressDiscard_Text"),
                    Title = Fetcher.Get("Dialog_SelectFeature_Title_Text"),
                    SelectFeatureText = Fetcher.Get("Dialog_SelectFeature_Text"),
                    NoFeaturesFoundText = Fetcher.Get("Dialog_SelectFeature_NoFeaturesFound_Text"),
                    FindingFeaturesText = Fetcher.Get("Dialog_SelectFeature_FindingFeature_Text"),
                    LayerColumnText = Fetcher.Get("Dialog_SelectFeature_LayerColumn_Text"),
                    AttributeColumnText = Fetcher.Get("Dialog_SelectFeature_AttributeColumn_Text")
                },
                BufferFeature = new BufferLabels()
                {
                    PressSearchText = Fetcher.Get("Dialog_Freehand_PressSearch_Text"),
                    PressDiscardText = Fetcher.Get("Dialog_Freehand_PressDiscard_Text"),
                    Title = Fetcher.Get("Dialog_Buffer_Title_Text"),
                    BufferText = Fetcher.Get("Dialog_Buffer_Text")
                },
                SelectMMFeature = new SelectMMLabels()
                {
                    PressSearchText = Fetcher.Get("Dialog_Freehand_PressSearch_Text"),
                    PressDiscardText = Fetcher.Get("Dialog_Freehand_PressDiscard_Text"),
                    Title = Fetcher.Get("Dialog_SelectMM_Title_Text"),
                    SelectFeatureText = Fetcher.Get("Dialog_SelectMMFeatures_Text"),
                    ItemIdText = Fetcher.Get("Dialog_SelectMMFeatures_Item_Id_Text")
                }
            };
        }

        /// <summary>
        /// Supplies only the menu button caption, taken from 'MenuItem_Text'.
        /// </summary>
        public MenuItemLabels GetMenuItemLabels()
        {
            return new MenuItemLabels()
            {
                MenuButtonText = Fetcher.Get("MenuItem_Text")
            };
        }

        /// <summary>
        /// Collects the results dialog strings, from column titles to error messages and the file
        /// prefix. Each property maps to one resource key with the 'ResultsDialog_' prefix, and all
        /// fifteen properties of ResultsDialogLabels are set.
        /// </summary>
        public ResultsDialogLabels GetResultsDialogLabels()
        {
            return new ResultsDialogLabels()
            {
                NoResults = Fetcher.Get("ResultsDialog_NoResults"),
                CopyrightStatement = Fetcher.Get("ResultsDialog_CopyrightStatement_Text"),
                DownloadPdfLink = Fetcher.Get("ResultsDialog_DownloadPdfLink_Text"),
                EndOfResultsNotice = Fetcher.Get("ResultsDialog_EndOfResults_Text"),
                LayerNameTitle = Fetcher.Get("ResultsDialog_LayerName_Text"),
                PolygonIdTitle = Fetcher.Get("ResultsDialog_PolygonID_Text"),
                SearchDateTimeTitle = Fetcher.Get("ResultsDialog_SearchDateTime_Text"),
                ResultsDialogTitle = Fetcher.Get("ResultsDialog_Title"),

                ErrorDownloadingPdf = Fetcher.Get("ResultsDialog_ErrorDownloadingPdf"),
                ErrorSavingResultsDb = Fetcher.Get("ResultsDialog_ErrorSavingResultsDb"),
                FilePrefix = Fetcher.Get("ResultsDialog_FilePrefix"),
                NoSearchId = Fetcher.Get("ResultsDialog_NoSearchID_Text"),
                ResultCountText = Fetcher.Get("ResultsDialog_ResultCount_Text"),
                ShowButtonText = Fetcher.Get("ResultsDialog_ShowButtonText_Text"),
                CreatingPdfText = Fetcher.Get("ResultsDialog_CreatingPdfText_Text"),
            };
        }

        /// <summary>
        /// Gathers the four strings of the zoom warning dialog, all keyed with the
        /// 'ZoomWarningDialog_' prefix.
        /// </summary>
        public ZoomWarningDialogLabels GetZoomWarningDialogLabels()
        {
            return new ZoomWarningDialogLabels()
            {
                WarningExplanationText = Fetcher.Get("ZoomWarningDialog_Explanation_Text"),
                ZoomButtonExplanationText = Fetcher.Get("ZoomWarningDialog_PressButton_Text"),
                ZoomWarningTitle = Fetcher.Get("ZoomWarningDialog_Title"),
                ZoomButtonLabel = Fetcher.Get("ZoomWarningDialog_ZoomButton_Label")
            };
        }
    }
}
