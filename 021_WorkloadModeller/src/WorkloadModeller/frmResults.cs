/*
 * Shows the result of one analysis in a list, chosen by the shared ModellerUtilities.SpareCounter
 * value, and can copy that list into an Excel workbook with an information sheet and charts. On
 * Load, the chosen display method reads shared state (ScratchText, SpareFlag, profile strings read
 * through DesktopBridge, and the shared Database object). It builds temporary views or tables,
 * fills resultsList from queries and counts on them, and drops them again. Some paths also draw on
 * the map through _desktop, adding route lines, compliance or coalesced overlays, and result,
 * density and hot-spot themes. Export reads only what is already in resultsList, so a display
 * method must run before exportToExcel. In ExportAndClose mode the Load handler exports to a file
 * name stored in the profile and then closes the form itself.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Data;
using System.Diagnostics;
using System.Drawing;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Runtime.InteropServices;
using System.Text;
using System.Text.RegularExpressions;
using System.Windows.Forms;

using Excel = Microsoft.Office.Interop.Excel;

using Talbenor.SIS.GisLink.Library;
using Talbenor.WorkloadModeller.Database;
using Talbenor.WorkloadModeller.UserInterface;

using DbSelect = Talbenor.WorkloadModeller.Database.Select;
using DbUpdate = Talbenor.WorkloadModeller.Database.Update;

namespace WorkloadModeller
{
	public partial class frmResults: Form
    {
        #region Declaration
        /// <summary>
        /// Desktop handle used for every map, list, theme and profile call in this form. It is
        /// taken from ClassWorkloadModeller.SisDesktop at construction. The route-drawing path in
        /// frmResults_Load replaces it: the old one is disposed and a new one is taken over, and
        /// the field is reassigned so that later profile reads and exports use the live desktop.
        /// </summary>
        private Desktop  _desktop;
        /// <summary>
        /// Raw text for the content view (SpareCounter 6). Lines are separated by '\n' and fields
        /// by tabs. It stays null when the parameterless constructor is used, and
        /// displayContentResults splits it without a null check.
        /// </summary>
        private String _content;
        /// <summary>
        /// Optional caption for the content view. Only a value that is neither null nor whitespace
        /// is copied into messageLabel and made visible; otherwise the designer's hidden label
        /// stays hidden.
        /// </summary>
        private String _title;
        #endregion Declaration

        #region Constructor
        /// <summary>
        /// Constructor for the content view. It only stores the text and caption that
        /// frmResults_Load reads when SpareCounter is 6. Every query and every piece of list
        /// building is deferred to the Load event.
        /// </summary>
        public frmResults(String content, String title)
        {
            // InitializeComponent has to run first. It creates btnOk and btnPrint, and the Name
            // assignments below then overwrite the names it gave them.
            InitializeComponent();

            // The desktop is captured once here. Every later DesktopBridge call in this instance
            // goes through _desktop, until the route path in Load swaps it.
            _desktop = ClassWorkloadModeller.SisDesktop;
            _content = content;
            _title = title;

            // Only the Name properties change here. The Click handlers the designer attached to
            // each button stay as they were, so renaming does not change which button exports and
            // which one closes.
            this.btnOk.Name = EmbeddedStringLoader.GetString( 942381501 );
            this.btnPrint.Name = EmbeddedStringLoader.GetString( 942369683 );

        }

        /// <summary>
        /// Constructor for the analyses that take all their input from shared ModellerUtilities
        /// state. _content and _title stay null, so a form built this way needs SpareCounter to be
        /// something other than 6: displayContentResults calls Split on _content.
        /// </summary>
        public frmResults()
        {
            // Same ordering rule as the other constructor: the designer setup must run before the
            // button names are overwritten.
            InitializeComponent();

            _desktop = ClassWorkloadModeller.SisDesktop;

            // Same renaming as in the content constructor, so both construction paths end with
            // identical button names.
            this.btnOk.Name = EmbeddedStringLoader.GetString( 942381501 );
            this.btnPrint.Name = EmbeddedStringLoader.GetString( 942369683 );

        }
        #endregion Constructor


        #region Events

        /// <summary>
        /// Closes the form and does not export. The designer attaches this handler to btnPrint's
        /// Click event, and SetCloseButton re-attaches the same handler when that button is
        /// replaced.
        /// </summary>
        private void btnOk_Click( object sender, EventArgs e )
        {
            // Close() also ends the Load handler's work when it is called from inside a display
            // method (for example in displayExceedanceResults), because those methods return right
            // after calling it.
            this.Close();
        }

		/// <summary>
		/// Load handler and the form's only entry point for computing results. It dispatches on
		/// SpareCounter to fill resultsList, restores the default cursor, and in ExportAndClose
		/// mode exports and closes at once. The default branch and the null-route-table branch
		/// return before the cursor reset and before any export.
		/// </summary>
		private void frmResults_Load( Object sender, EventArgs e )
        {
            // selectFields starts out as ScratchText. In cases 1 and 2 it is replaced by the name
            // of the filtered view whenever one is created, so the later GetData and Count calls
            // read the view rather than the raw selection text.
            String selectFields = ModellerUtilities.ScratchText;
            String filterSortedView;

            // The wait cursor covers all of the query and drawing work below. It is reset only
            // after the switch completes normally.
            Cursor.Current = Cursors.WaitCursor;

            // SpareCounter picks the analysis. Values 1 and 2 list a workload query over a
            // filtered view, and 2 can also draw routes. Value 3 builds one-minute histograms.
            // Values 4 and 5 run the compliance or response-target pipelines, or their coalesced
            // forms when SpareFlag is set. Value 6 lists the constructor's text. Any other value
            // shows an error that includes the number.
            switch ( ModellerUtilities.SpareCounter )
            {
                case 1:
                    this.Text = EmbeddedStringLoader.GetString( 942381389 );
                    // The designer's columns are replaced with three new ones. The middle column
                    // is added at width 0 and resized to its content after filling, so its final
                    // width depends on the data.
                    resultsList.Columns.Clear();
                    resultsList.Columns.Add( EmbeddedStringLoader.GetString( 942393085 ), 80 );
                    resultsList.Columns.Add( EmbeddedStringLoader.GetString( 942345625 ), 0 );
                    resultsList.Columns.Add( EmbeddedStringLoader.GetString( 942366272 ), 80 );

                    // Case 1 filters with an empty selection and the sort flag off. An empty
                    // return means no view was made, and the query then runs against ScratchText
                    // exactly as it was given.
                    filterSortedView = ModellerUtilities.Database.CreateFilteredView( _desktop, string.Empty, false, string.Empty );
                    if ( !String.IsNullOrEmpty( filterSortedView ) )
                    {
                        selectFields = filterSortedView;
                    }

                    // Fills the list from the TableByApplyWorkloadFactor query. The source is the
                    // view when one exists, otherwise ScratchText.
                    ModellerUtilities.FillListView( resultsList, ModellerUtilities.Database.GetData( DbSelect.TableByApplyWorkloadFactor, selectFields ), 0, -1 );
                    // The temporary view is dropped only when a view was actually created and
                    // ShowProgress is true. With ShowProgress false, the view remains in the
                    // database after Load.
                    if ( !string.IsNullOrEmpty( filterSortedView ) && ModellerUtilities.ShowProgress )
                        ModellerUtilities.Database.DropView( filterSortedView );

                    // Sizes the zero-width middle column to its longest entry, now that
                    // FillListView has added the rows.
                    resultsList.AutoResizeColumn( 1, ColumnHeaderAutoResizeStyle.ColumnContent );
                    break;

                case 2:
                    // Default sort for case 2. When the first six characters of ScratchText match
                    // a given prefix, the sort is rebuilt as another prefix plus everything after
                    // character six. For example, a 10-character ScratchText contributes its last
                    // 4 characters. ScratchText must be at least six characters long, or
                    // Substring(0, 6) throws.
                    String filterSortBy = EmbeddedStringLoader.GetString( 942399957 );
                    // ToUpper followed by an IgnoreCase comparison means letter case never affects
                    // this prefix test. The same test appears in displayExceedanceResults,
                    // displayComplianceResults and displayResponseTargetResults.
                    if ( CultureInfo.CurrentCulture.CompareInfo.Compare( selectFields.Substring( 0, 6 ).ToUpper(), EmbeddedStringLoader.GetString( 942372264 ), CompareOptions.IgnoreCase | CompareOptions.IgnoreKanaType | CompareOptions.IgnoreWidth ) == 0 )
                    {
                        filterSortBy = EmbeddedStringLoader.GetString( 942381412 ) + ModellerUtilities.ScratchText.Substring( 6 );
                    }

                    this.Text = EmbeddedStringLoader.GetString( 942381417 );
                    resultsList.Columns.Clear();
                    resultsList.Columns.Add( EmbeddedStringLoader.GetString( 942393085 ), 80 );
                    resultsList.Columns.Add( EmbeddedStringLoader.GetString( 942345625 ), 0 );
                    resultsList.Columns.Add( EmbeddedStringLoader.GetString( 942366260 ), 80 );
                    // Unlike case 1, the view is built from the current selection with the sort
                    // flag on, so the timeline rows come back in the view's order.
                    filterSortedView = ModellerUtilities.Database.CreateFilteredView( _desktop, selectFields, true, string.Empty );
                    if ( !String.IsNullOrEmpty( filterSortedView ) )
                    {
                        selectFields = filterSortedView;
                    }
                    // The timeline query gets both the view (or raw selection) and the sort string
                    // from above, so the prefix rule decides how the rows are ordered.
                    ModellerUtilities.FillListView( resultsList, ModellerUtilities.Database.GetData( DbSelect.TimelineByApplyWorkloadFactor, selectFields, filterSortBy ), 0, -1 );
                    resultsList.AutoResizeColumn( 1, ColumnHeaderAutoResizeStyle.ColumnContent );

                    // Draw the routes on the map
                    if ( CultureInfo.CurrentCulture.CompareInfo.Compare( DesktopBridge.GetProfileString( _desktop, EmbeddedStringLoader.GetString( 942357529 ), EmbeddedStringLoader.GetString( 942360668 ) ), EmbeddedStringLoader.GetString( 942360601 ), CompareOptions.IgnoreCase | CompareOptions.IgnoreKanaType | CompareOptions.IgnoreWidth ) == 0 )
                    {
                        // Route drawing runs only when the profile flag equals the compared value;
                        // its default is a different value, so it is off unless set. totalRecords
                        // counts the view's rows, and it is used only as the denominator of the
                        // progress percentage.
                        long totalRecords = ModellerUtilities.Database.Count( Count.RowsEx, selectFields, string.Empty );

                        // A modeless progress window is used so the loop can keep working. It has
                        // a 0–100 bar and a cancel flag that the loop reads on every row.
                        frmProcessing processing = new frmProcessing();
                        processing.StartPosition = FormStartPosition.CenterScreen;
                        processing.Text = EmbeddedStringLoader.GetString( 942381328 );
                        processing.Show();
                        processing.Progress.Minimum = 0;
                        processing.Progress.Maximum = 100;
                        processing.Progress.Value = 0;

                        // A route name is added each time the route name changes between
                        // consecutive drawn rows (compared case-insensitively). Whether a name can
                        // appear twice therefore depends on the row order, which routeSortBy sets.
                        List<string> routeNames = new List<string>();
                        string overlayName = string.Empty;
                        string routeSortBy = ModellerUtilities.ScratchText;
                        // When ScratchText equals a particular value, a fixed overlay name and
                        // sort are used. Otherwise the overlay is named after ScratchText minus
                        // its first six characters, and the sort uses that same suffix behind a
                        // prefix. For example, a 9-character ScratchText gives an overlay named by
                        // its last 3 characters.
                        if ( CultureInfo.CurrentCulture.CompareInfo.Compare( ModellerUtilities.ScratchText, EmbeddedStringLoader.GetString( 942362110 ), CompareOptions.IgnoreCase | CompareOptions.IgnoreKanaType | CompareOptions.IgnoreWidth ) == 0 )
                        {
                            overlayName = EmbeddedStringLoader.GetString( 942353991 );
                            routeSortBy = EmbeddedStringLoader.GetString( 942381375 );
                        }
                        else
                        {
                            // Substring(6, Length - 6) yields the same text as Substring(6). It
                            // requires at least six characters.
                            overlayName = ModellerUtilities.ScratchText.Substring( 6, ModellerUtilities.ScratchText.Length - 6 );
                            routeSortBy = EmbeddedStringLoader.GetString( 942381412 ) + ModellerUtilities.ScratchText.Substring( 6 );
                        }

                        // The route query reuses the view or selection used for the list, so the
                        // lines drawn match the filtered rows. A null table means the query
                        // failed: the database's message is shown and Load stops here.
                        DataTable routeTable = ModellerUtilities.Database.GetData( DbSelect.TimelineRoutes, selectFields, routeSortBy );
                        if ( routeTable == null )
                        {
                            ModellerUtilities.ShowMessage( ModellerUtilities.Database.ExceptionMessage, MessageBoxButtons.OK, MessageBoxIcon.Hand );
                            return;
                        }

                        DesktopBridge.SafeSetInt( _desktop, 4, 0, EmbeddedStringLoader.GetString( 942407635 ), Convert.ToInt32( false ) );
                        // The new internal overlay receives every stored line. Its handle is later
                        // used for the overlay colour setting, the route theme and the density
                        // theme.
                        int overlay = DesktopBridge.AddInternalOverlay( _desktop, overlayName );
                        // Names the list attribute that each batch of lines is stamped with (the
                        // route name). createRouteTheme themes on this same field, so the two must
                        // agree.
                        string themeField = EmbeddedStringLoader.GetString( 942381785 );
                        string currentRoute = string.Empty;
                        long processed = 0L;
                        // Holds distinct messages for rows that could not be drawn. Contains()
                        // keeps each message only once, even when many rows of one route lack
                        // coordinates.
                        List<string> missingLocations = new List<string>();

                        // Rows are handled in query order. Drawn lines collect in a named desktop
                        // list. When the route name changes, the collected lines are stamped with
                        // the previous route's name and the list is emptied, so each stored line
                        // carries the route it was drawn for.
                        for ( int rowNo = 0; rowNo <= routeTable.Rows.Count - 1; rowNo++ )
                        {
                            // A row with no route name or no start or end coordinate is not drawn;
                            // it is only reported when the route name is present, and each message
                            // is logged once.
                            if ( routeTable.Rows[rowNo][EmbeddedStringLoader.GetString( 942364032 )] == DBNull.Value ||
                                routeTable.Rows[rowNo][EmbeddedStringLoader.GetString( 942381706 )] == DBNull.Value ||
                                routeTable.Rows[rowNo][EmbeddedStringLoader.GetString( 942381726 )] == DBNull.Value ||
                                routeTable.Rows[rowNo][EmbeddedStringLoader.GetString( 942381802 )] == DBNull.Value ||
                                routeTable.Rows[rowNo][EmbeddedStringLoader.GetString( 942381818 )] == DBNull.Value )
                            {
                                if ( routeTable.Rows[rowNo][EmbeddedStringLoader.GetString( 942364032 )] != DBNull.Value )
                                {
                                    string message = string.Format( EmbeddedStringLoader.GetString( 942381730 ), routeTable.Rows[rowNo][EmbeddedStringLoader.GetString( 942364032 )] );
                                    if ( !missingLocations.Contains( message ) )
                                    {
                                        missingLocations.Add( message );
                                    }
                                }
                            }
                            else
                            {
                                // All five fields are known to be non-null here because of the
                                // DBNull checks above. The converts only change their types.
                                string routeName = Convert.ToString( routeTable.Rows[rowNo][EmbeddedStringLoader.GetString( 942364032 )] );
                                double fromX = Convert.ToDouble( routeTable.Rows[rowNo][EmbeddedStringLoader.GetString( 942381706 )] );
                                double fromY = Convert.ToDouble( routeTable.Rows[rowNo][EmbeddedStringLoader.GetString( 942381726 )] );
                                double toX = Convert.ToDouble( routeTable.Rows[rowNo][EmbeddedStringLoader.GetString( 942381802 )] );
                                double toY = Convert.ToDouble( routeTable.Rows[rowNo][EmbeddedStringLoader.GetString( 942381818 )] );

                                // The first drawn row always differs from the empty currentRoute.
                                // On that row the list is still empty, so the size check below
                                // skips stamping and only records the name.
                                if ( CultureInfo.CurrentCulture.CompareInfo.Compare( routeName ?? string.Empty, currentRoute ?? string.Empty, CompareOptions.IgnoreCase | CompareOptions.IgnoreKanaType | CompareOptions.IgnoreWidth ) != 0 )
                                {
                                    // The size check stops an empty list from being stamped. It
                                    // matters on the first route change and after a run of skipped
                                    // rows.
                                    if ( DesktopBridge.GetListSize( _desktop, EmbeddedStringLoader.GetString( 942381649 ) ) > 0 )
                                    {
                                        // Writes the previous route's name into themeField on
                                        // every line collected since the last change, then empties
                                        // the list for the next route.
                                        _desktop.SetListStr( EmbeddedStringLoader.GetString( 942381649 ), themeField, currentRoute );
                                        _desktop.EmptyList( EmbeddedStringLoader.GetString( 942381649 ) );
                                    }
                                    currentRoute = routeName;
                                    routeNames.Add( currentRoute );
                                }

                                // MoveTo, LineTo and StoreAsLine draw one straight segment from
                                // the row's start point to its end point, with both z values 0.
                                // AddToList then puts it into the same list that is stamped on the
                                // next route change.
                                DesktopBridge.MoveTo( _desktop, fromX, fromY, 0d );
                                DesktopBridge.LineTo( _desktop, toX, toY, 0d );
                                DesktopBridge.StoreAsLine( _desktop );
                                _desktop.AddToList( EmbeddedStringLoader.GetString( 942381649 ) );
                            }

                            // processed counts every row, skipped or drawn, so the bar follows
                            // rows read rather than lines drawn.
                            processed++;
                            // Percent is processed / totalRecords × 100, rounded. For example, 7
                            // of 40 gives 17.5, which Math.Round takes to 18. The bar only moves
                            // forward and only for values up to 100, so rows beyond totalRecords
                            // leave it where it was.
                            int percent = (int)Math.Round( (double)processed / (double)totalRecords * 100d );
                            // Application.DoEvents runs only when the percentage rises, so window
                            // messages (including the cancel click) are handled at most about a
                            // hundred times over the whole loop.
                            if ( percent > processing.Progress.Value && percent <= 100 )
                            {
                                processing.Progress.Value = percent;
                                Application.DoEvents();
                            }
                            // Cancelling stops drawing. The lines already collected are still
                            // stamped below, and themes are built from the routes drawn so far.
                            if ( processing.CancelClicked )
                            {
                                break;
                            }
                        }

                        // Stamps the last route's lines. No later name change exists to trigger
                        // this for the final route.
                        if ( DesktopBridge.GetListSize( _desktop, EmbeddedStringLoader.GetString( 942381649 ) ) > 0 )
                        {
                            _desktop.SetListStr( EmbeddedStringLoader.GetString( 942381649 ), themeField, currentRoute );
                            _desktop.EmptyList( EmbeddedStringLoader.GetString( 942381649 ) );
                        }

                        // Applies the same overlay-level string setting that createHotSpotTheme
                        // gives its hot-spot overlay, here for the new route overlay.
                        _desktop.SetStr( 5, overlay, EmbeddedStringLoader.GetString( 942356857 ), EmbeddedStringLoader.GetString( 942356749 ) );
                        // The route theme goes into slot 0 before the density theme goes into slot
                        // 1. createDensityTheme then disables its own slot, so the route colours
                        // are what is shown.
                        createRouteTheme( routeNames, overlay, themeField );
                        createDensityTheme( overlay );

                        // The progress window closes only after both themes exist, so it stays up
                        // through theme creation.
                        processing.Close();
                        processing = null;

                        // Restores the property switched off before drawing, redraws, then
                        // disposes the desktop and takes over a fresh one. The new desktop is
                        // stored both in the shared ClassWorkloadModeller.SisDesktop and in
                        // _desktop, so the profile reads in export code below use the live object.
                        DesktopBridge.SafeSetInt( _desktop, 4, 0, EmbeddedStringLoader.GetString( 942407635 ), Convert.ToInt32( true ) );
                        _desktop.Redraw( 1 );
                        _desktop.Dispose();
                        ClassWorkloadModeller.SisDesktop = ClassWorkloadModeller.SisApplication.TakeoverDesktop();
                        _desktop = ClassWorkloadModeller.SisDesktop;

                        // Each skipped-row message is written to the log. A single dialog then
                        // points the user to the log file instead of listing the rows.
                        if ( missingLocations.Count > 0 )
                        {
                            foreach ( string message in missingLocations )
                            {
                                ModellerUtilities.WriteLogLine( message, false );
                            }
                            // The dialog text is two loaded strings followed by
                            // ModellerUtilities.LogFilePath, so the path shown is the same file
                            // the log lines went to.
                            StringBuilder builder = new StringBuilder( EmbeddedStringLoader.GetString( 942381666 ) );
                            builder.Append( EmbeddedStringLoader.GetString( 942381599 ) + ModellerUtilities.LogFilePath );
                            ModellerUtilities.ShowMessage( builder.ToString(), MessageBoxButtons.OK, MessageBoxIcon.Exclamation );
                        }
                    }

                    // Same drop rule as in case 1. It also runs when route drawing is off, because
                    // it sits outside the route block.
                    if ( !string.IsNullOrEmpty( filterSortedView ) && ModellerUtilities.ShowProgress )
                        ModellerUtilities.Database.DropView( filterSortedView );

                    break;

                case 3:
                    this.Text = EmbeddedStringLoader.GetString( 942381625 );
                    // Exceedance results. displayExceedanceResults may close the form itself on
                    // empty data or when the user declines; it then returns, and the rest of Load
                    // still runs.
                    displayExceedanceResults();
                    break;

                case 4:
                    this.Text = EmbeddedStringLoader.GetString( 942382048 );
                    // SpareFlag selects the coalesced form, which keeps one record per incident,
                    // over the per-attendance compliance table. The string passed here also picks
                    // the rule set inside displayCoalescedResults.
                    if ( ModellerUtilities.SpareFlag )
                    {
                        // This is the same result-type string that displayComplianceResults passes
                        // to LoadResponseRules, so both branches of case 4 use one rule set.
                        displayCoalescedResults( EmbeddedStringLoader.GetString( 942372177 ) );
                    }
                    else
                    {
                        displayComplianceResults();
                    }
                    break;

                case 5:
                    this.Text = EmbeddedStringLoader.GetString( 942382075 );
                    if ( ModellerUtilities.SpareFlag )
                    {
                        // Case 5's string matches the one displayResponseTargetResults loads rules
                        // with. displayCoalescedResults also uses it to switch on the
                        // response-category lookup.
                        displayCoalescedResults( EmbeddedStringLoader.GetString( 942372162 ) );
                    }
                    else
                    {
                        displayResponseTargetResults();
                    }
                    break;

                case 6:
                    this.Text = EmbeddedStringLoader.GetString( 942381990 );
                    // The caption label appears only for a non-blank title; otherwise the
                    // designer's hidden state is kept.
                    if ( !string.IsNullOrWhiteSpace( _title ) )
                    {
                        messageLabel.Text = _title;
                        messageLabel.Visible = true;
                    }
                    // Content rows come from _content, which only the two-argument constructor
                    // sets.
                    displayContentResults();
                    break;

                default:
                    // An unknown SpareCounter is reported with its value. The return skips the
                    // cursor reset and the export step.
                    ModellerUtilities.ShowMessage( EmbeddedStringLoader.GetString( 942381900 ) + ModellerUtilities.SpareCounter.ToString(), MessageBoxButtons.OK, MessageBoxIcon.Hand );
                    return;
            }

            Cursor.Current = Cursors.Default;

            // In ExportAndClose mode the target file name comes from the profile. A blank name
            // shows an alert and leaves the form open. Otherwise the form exports and closes
            // whether or not exportToExcel returned warnings.
            if ( ModellerUtilities.ExportMode == ModellerUtilities.ExportKind.ExportAndClose )
            {
               string exportFileName;
               string exportMessage;

               exportFileName = DesktopBridge.GetProfileString( _desktop, EmbeddedStringLoader.GetString( 942361639 ), string.Empty );
               if ( String.IsNullOrEmpty( exportFileName ) )
               {
                  AppUtilities.ShowAlert( EmbeddedStringLoader.GetString( 942381933 ), MessageBoxIcon.Exclamation );
                  return;
               }
               // exportToExcel deletes an existing file at this path itself in this mode, because
               // no save dialog asked first.
               exportMessage = exportToExcel( exportFileName );
               if ( !String.IsNullOrWhiteSpace( exportMessage ) )
               {
                  AppUtilities.ShowAlert( exportMessage, MessageBoxIcon.Exclamation );
               }
               this.Close();
            }
        }

        /// <summary>
        /// Export handler. The designer wires it to btnOk's Click. It pre-selects the dialog filter
        /// from the last saved format, suggests a file name for SpareCounter 3–5, deletes any
        /// existing file at the chosen path, and then calls exportToExcel.
        /// </summary>
        private void btnPrint_Click( object sender, EventArgs e )
        {
            string fileName;
            // filterIndex defaults to 2. It becomes 1 when the stored last-format value, or the
            // default returned when none is stored, equals the compared string. exportToExcel
            // writes this profile value after every save, so the dialog reopens on the format used
            // last time.
            int filterIndex = 2;
            string exportMessage;

            string lastFormat = DesktopBridge.GetProfileString( _desktop, EmbeddedStringLoader.GetString( 942357127 ), EmbeddedStringLoader.GetString( 942357161 ) );
            if ( CultureInfo.CurrentCulture.CompareInfo.Compare( lastFormat.ToLower(), EmbeddedStringLoader.GetString( 942357161 ), CompareOptions.IgnoreCase | CompareOptions.IgnoreKanaType | CompareOptions.IgnoreWidth ) == 0 )
            {
                filterIndex = 1;
            }

            // fileName stays empty unless the dialog is confirmed. A cancelled dialog returns
            // before it is used.
            fileName = string.Empty;
            saveFileDialog.Title = EmbeddedStringLoader.GetString( 942382595 );
            // For SpareCounter 3, 4 and 5, the suggested name follows the overlay naming rule: one
            // special value maps to a fixed name, and a value with the prefix loses its first six
            // characters. For the other values the dialog keeps whatever FileName it already held.
            if ( ModellerUtilities.SpareCounter == 3 || ModellerUtilities.SpareCounter == 5 || ModellerUtilities.SpareCounter == 4 )
            {
                saveFileDialog.Title = EmbeddedStringLoader.GetString( 942382634 );
                string defaultName = ModellerUtilities.ScratchText;
                // Case-insensitive equality picks the fixed name. StartsWith below is a
                // case-sensitive, culture-sensitive test.
                if ( CultureInfo.CurrentCulture.CompareInfo.Compare( defaultName, EmbeddedStringLoader.GetString( 942362110 ), CompareOptions.IgnoreCase | CompareOptions.IgnoreKanaType | CompareOptions.IgnoreWidth ) == 0 )
                {
                    defaultName = EmbeddedStringLoader.GetString( 942353991 );
                }
                else if ( defaultName.StartsWith( EmbeddedStringLoader.GetString( 942362020 ) ) )
                {
                    // Strips the six-character prefix. For example, a 14-character value becomes
                    // its last 8 characters.
                    defaultName = defaultName.Substring( 6, defaultName.Length - 6 );
                }
                saveFileDialog.FileName = defaultName;
            }
            // The overwrite prompt is the user's confirmation. After it, the old file is deleted
            // before Excel saves, so SaveAs writes a new file.
            saveFileDialog.OverwritePrompt = true;
            // The filter string comes from the loader, and filterIndex is 1-based into its
            // entries.
            saveFileDialog.Filter = EmbeddedStringLoader.GetString( 942357078 );
            saveFileDialog.FilterIndex = filterIndex;

            if ( saveFileDialog.ShowDialog() == DialogResult.OK )
            {
                fileName = saveFileDialog.FileName;
                // If the old file cannot be deleted, the reason is shown and the export is
                // abandoned, leaving the existing file in place.
                if ( File.Exists( fileName ) )
                {
                    try
                    {
                        File.Delete( fileName );
                    }
                    catch ( Exception ex )
                    {
                        ModellerUtilities.ShowMessage( string.Format( EmbeddedStringLoader.GetString( 942383049 ), ex.Message ), MessageBoxButtons.OK, MessageBoxIcon.Asterisk );
                        return;
                    }
                }
            }
            else
            {
                return;
            }

            // exportToExcel also sets and resets the cursor. Resetting it here covers the time
            // between its return and the alert.
            Cursor.Current = Cursors.WaitCursor;
            exportMessage = exportToExcel( fileName );
            Cursor.Current = Cursors.Default;
            // The returned text is non-empty only when histogram charts were cut to 1000 rows.
            if ( !string.IsNullOrEmpty( exportMessage ) )
            {
                AppUtilities.ShowAlert( exportMessage, MessageBoxIcon.Exclamation );
            }
        }
        #endregion

        #region Exceedance
        /// <summary>
        /// Builds three one-minute histograms from attendance rows grouped by incident. assigned is
        /// the floored response minutes of each incident's first row. elapsed is the floored
        /// response minutes of its second row. allocation is the floored minutes between the first
        /// and second rows' status times. The list then shows per-bin counts, proportions and
        /// running totals.
        /// </summary>
        private void displayExceedanceResults()
        {
            String selectBy = ModellerUtilities.ScratchText;
            // Same default sort and prefix rule as case 2 of frmResults_Load, including the need
            // for at least six characters in ScratchText.
            String filterSortBy = EmbeddedStringLoader.GetString( 942399957 );
            if ( CultureInfo.CurrentCulture.CompareInfo.Compare( selectBy.Substring( 0, 6 ).ToUpper(), EmbeddedStringLoader.GetString( 942372264 ), CompareOptions.IgnoreCase | CompareOptions.IgnoreKanaType | CompareOptions.IgnoreWidth ) == 0 )
            {
                filterSortBy = EmbeddedStringLoader.GetString( 942381412 ) + ModellerUtilities.ScratchText.Substring( 6 );
            }

            // An empty view name means the view was not created. The method returns with the list
            // empty and the form open.
            String filterSortedView = ModellerUtilities.Database.CreateFilteredView( _desktop, selectBy, true, string.Empty );
            if ( String.IsNullOrEmpty( filterSortedView ) )
            {
                return;
            }
            // With no rows, the view is dropped, a warning is shown and the form closes.
            if ( ModellerUtilities.Database.Count( Count.RowsEx, filterSortedView, string.Empty ) == 0L )
            {
                ModellerUtilities.Database.DropView( filterSortedView );
                ModellerUtilities.ShowMessage( EmbeddedStringLoader.GetString( 942381836 ), MessageBoxButtons.OK, MessageBoxIcon.Exclamation );
                this.Close();
                return;
            }
            // More than one counted incident brings up a yes/no question, and "No" drops the view
            // and closes. Exactly one proceeds without asking. Zero is handled just below.
            int countOfIncidents = ModellerUtilities.Database.Count( Count.RowsByAttendanceIncidentClearanceEx, filterSortBy, filterSortedView );
            if ( countOfIncidents > 1 && ModellerUtilities.ShowMessage( EmbeddedStringLoader.GetString( 942382292 ), MessageBoxButtons.YesNo, MessageBoxIcon.Question ) == DialogResult.No )
            {
                ModellerUtilities.Database.DropView( filterSortedView );
                this.Close();
                return;
            }
            // Zero counted incidents: drop the view, warn and close, because there is nothing to
            // bin.
            if ( countOfIncidents == 0 )
            {
                ModellerUtilities.Database.DropView( filterSortedView );
                ModellerUtilities.ShowMessage( EmbeddedStringLoader.GetString( 942382263 ), MessageBoxButtons.OK, MessageBoxIcon.Exclamation );
                this.Close();
                return;
            }

            // excludeLate reads a profile flag that is off by default. lateHours is parsed with
            // the current culture, so a non-numeric profile value makes double.Parse throw.
            bool excludeLate = CultureInfo.CurrentCulture.CompareInfo.Compare( DesktopBridge.GetProfileString( _desktop, EmbeddedStringLoader.GetString( 942361190 ), EmbeddedStringLoader.GetString( 942360668 ) ), EmbeddedStringLoader.GetString( 942360601 ), CompareOptions.IgnoreCase | CompareOptions.IgnoreKanaType | CompareOptions.IgnoreWidth ) == 0;
            double lateHours = double.Parse( DesktopBridge.GetProfileString( _desktop, EmbeddedStringLoader.GetString( 942361099 ), EmbeddedStringLoader.GetString( 942361541 ) ) );
            int skipped = 0;
            int maxAssigned = 0;
            int maxElapsed = 0;
            int maxAllocation = 0;

            // The largest response in the view sets the size of the bins. A maximum above
            // Int32.MaxValue aborts, because bin indexes are ints.
            double maxResponse = ModellerUtilities.Database.GetMaxResponseMinutes( filterSortedView );
            if ( maxResponse > Int32.MaxValue )
            {
                ModellerUtilities.ShowMessage( EmbeddedStringLoader.GetString( 942382083 ), MessageBoxButtons.OK, MessageBoxIcon.Exclamation );
                this.Close();
                return;
            }
            // Arrays get upperBin + 1 slots so that the floored maximum itself is a valid index.
            // For example, a maximum of 37.8 gives bins 0–37.
            int upperBin = (int)Math.Floor( maxResponse );
            var assignedBins = new int[upperBin + 1];
            var elapsedBins = new int[upperBin + 1];
            var allocationBins = new int[upperBin + 1];

            for ( var idx = 0; idx <= ( upperBin - 1 ); idx++ )
            {
                assignedBins[idx] = 0;
                elapsedBins[idx] = 0;
                allocationBins[idx] = 0;
            }

            // The grouping loop needs each incident's rows to be consecutive and in attendance
            // order. The query is given filterSortBy for that.
            DataTable table = ModellerUtilities.Database.GetData( DbSelect.TableByTmpAttendStats, filterSortedView, filterSortBy );
            // lastId −1 matches no incident, so the first row always starts a new one. A value of
            // −1 in assigned, elapsed or allocation means "not seen yet".
            var lastId = -1L;
            var assigned = -1;
            var elapsed = -1;
            var allocation = -1;
            var lastDispatchTime = 0.0;
            var firstCategory = string.Empty;
            var secondCategory = string.Empty;

            // Each incident is counted when the next incident begins. The block after the loop
            // counts the last one.
            for ( int rowNo = 0; rowNo <= table.Rows.Count - 1; rowNo++ )
            {
                // Status times are turned into OLE Automation dates, which count in days. Their
                // differences are multiplied by 24 × 60 below to get minutes.
                long incidentId = Convert.ToInt32( table.Rows[rowNo][EmbeddedStringLoader.GetString( 942363009 )] );
                double responseMinutes = Convert.ToDouble( table.Rows[rowNo][EmbeddedStringLoader.GetString( 942382531 )] );
                double statusTime = Convert.ToDateTime( table.Rows[rowNo][EmbeddedStringLoader.GetString( 942372217 )] ).ToOADate();
                string category = Convert.ToString( table.Rows[rowNo][EmbeddedStringLoader.GetString( 942382545 )] );

                // Within one incident, only the second row is used (while elapsed is still −1).
                // Third and later rows do not change anything.
                if ( incidentId == lastId )
                {
                    if ( elapsed < 0 )
                    {
                        // Allocation is the gap between the second and first rows' status times,
                        // in minutes. For example, a gap of 0.01 days is 14.4 minutes, which goes
                        // into bin 14.
                        double allocationMinutes = ( statusTime - lastDispatchTime ) * 24d * 60d;
                        // elapsed uses the second row's own response minutes, not a difference
                        // from the first row.
                        elapsed = (int)Math.Floor( responseMinutes );
                        allocation = (int)Math.Floor( allocationMinutes );
                        // The second row's category is compared with the first row's when the
                        // incident is counted.
                        secondCategory = category;
                    }
                }
                else
                {
                    // new incident
                    if ( assigned >= 0 )
                    {
                        // Every incident adds its first row's bin, whether or not it had a second
                        // row.
                        assignedBins[assigned] += 1;
                        maxAssigned = Math.Max( assigned, maxAssigned );
                    }
                    // A second row is counted only if it existed and was not excluded as late. A
                    // row is late when allocation in hours is above lateHours and excludeLate is
                    // on. For example, with lateHours 2, an allocation of 150 minutes is 2.5 hours
                    // and is excluded.
                    if ( elapsed >= 0 && !( allocation / 60d > lateHours && excludeLate ) )
                    {
                        // Elapsed and allocation are binned only when the two rows' categories
                        // differ (ignoring case). Incidents with matching categories are counted
                        // in skipped and reported at the end.
                        if ( CultureInfo.CurrentCulture.CompareInfo.Compare( firstCategory ?? string.Empty, secondCategory ?? string.Empty, CompareOptions.IgnoreCase | CompareOptions.IgnoreKanaType | CompareOptions.IgnoreWidth ) != 0 )
                        {
                            // elapsedBins is indexed without a size check, so elapsed must not be
                            // above upperBin. This depends on the view's maximum covering
                            // second-row response minutes too.
                            elapsedBins[elapsed] += 1;
                            // Allocation is not bounded by the response maximum, so the array
                            // grows to allocation + 1 when needed. New slots start at zero.
                            if ( allocation > allocationBins.GetUpperBound( 0 ) )
                            {
                                Array.Resize( ref allocationBins, allocation + 1 );
                            }
                            allocationBins[allocation] += 1;
                            maxElapsed = Math.Max( elapsed, maxElapsed );
                            maxAllocation = Math.Max( allocation, maxAllocation );
                        }
                        else
                        {
                            // Skipped incidents drop out of the elapsed and allocation histograms
                            // only. Their assigned bin was still counted above.
                            skipped++;
                        }
                    }
                    // Starts the new incident from its first row and resets the second-row values.
                    // It also remembers the dispatch time and category for the later comparison.
                    assigned = Convert.ToInt32( Math.Floor( responseMinutes ) );
                    elapsed = -1;
                    allocation = -1;
                    lastId = incidentId;
                    // The first row's status time is the base that the second row's allocation gap
                    // is measured from.
                    lastDispatchTime = statusTime;
                    firstCategory = category;
                }
            }

            // Counts the last incident, which no following row could trigger. The rules are the
            // same as in the loop.
            if ( assigned >= 0 )
            {
                assignedBins[assigned] += 1;
                maxAssigned = Math.Max( assigned, maxAssigned );
            }
            if ( elapsed >= 0 && !( allocation / 60d > lateHours && excludeLate ) )
            {
                if ( CultureInfo.CurrentCulture.CompareInfo.Compare( firstCategory ?? string.Empty, secondCategory ?? string.Empty, CompareOptions.IgnoreCase | CompareOptions.IgnoreKanaType | CompareOptions.IgnoreWidth ) != 0 )
                {
                    elapsedBins[elapsed] += 1;
                    if ( allocation > allocationBins.GetUpperBound( 0 ) )
                    {
                        Array.Resize( ref allocationBins, allocation + 1 );
                    }
                    allocationBins[allocation] += 1;
                    maxElapsed = Math.Max( elapsed, maxElapsed );
                    maxAllocation = Math.Max( allocation, maxAllocation );
                }
                else
                {
                    skipped++;
                }
            }

            // All data has been read into memory, so the view is no longer needed.
            ModellerUtilities.Database.DropView( filterSortedView );

            // Twelve columns: six histogram columns, a blank 20-pixel spacer, then the bin's upper
            // edge and four running-total columns. exportToExcel depends on this layout: it charts
            // sheet columns 2, 4, 6, 9 and 11, and countChartRows reads subitems 1, 3 and 5.
            resultsList.Columns.Clear();
            resultsList.Columns.Add( EmbeddedStringLoader.GetString( 942382566 ), 60, HorizontalAlignment.Right );
            resultsList.Columns.Add( EmbeddedStringLoader.GetString( 942382580 ), 80, HorizontalAlignment.Right );
            resultsList.Columns.Add( EmbeddedStringLoader.GetString( 942382464 ), 80, HorizontalAlignment.Right );
            resultsList.Columns.Add( EmbeddedStringLoader.GetString( 942382494 ), 80, HorizontalAlignment.Right );
            resultsList.Columns.Add( EmbeddedStringLoader.GetString( 942382506 ), 80, HorizontalAlignment.Right );
            resultsList.Columns.Add( EmbeddedStringLoader.GetString( 942382400 ), 60, HorizontalAlignment.Right );
            // The spacer column has no caption. Each row gives it an empty subitem to keep the
            // layout aligned.
            resultsList.Columns.Add( string.Empty, 20, HorizontalAlignment.Right );
            resultsList.Columns.Add( EmbeddedStringLoader.GetString( 942382566 ), 60, HorizontalAlignment.Right );
            resultsList.Columns.Add( EmbeddedStringLoader.GetString( 942382410 ), 80, HorizontalAlignment.Right );
            resultsList.Columns.Add( EmbeddedStringLoader.GetString( 942382455 ), 80, HorizontalAlignment.Right );
            resultsList.Columns.Add( EmbeddedStringLoader.GetString( 942382360 ), 80, HorizontalAlignment.Right );
            resultsList.Columns.Add( EmbeddedStringLoader.GetString( 942382789 ), 80, HorizontalAlignment.Right );

            // Rows run from bin 0 to the largest bin used by any series. Each series leaves its
            // cells blank past its own maximum, and countChartRows relies on those blanks to find
            // each series' length.
            int maxBin = Math.Max( maxAssigned, maxElapsed );
            maxBin = Math.Max( maxBin, maxAllocation );
            int cumulativeAssigned = 0;
            int cumulativeElapsed = 0;
            // Totals for the proportions. When no elapsed values were counted, totalElapsed is 0
            // and the bin-0 elapsed proportion is 0/0, which shows as NaN.
            int totalAssigned = assignedBins.Sum();
            int totalElapsed = elapsedBins.Sum();

            for ( int bin = 0; bin <= maxBin; bin++ )
            {
                ListViewItem lstvItem = new ListViewItem();
                // The row label joins the bin with bin + 1 through a loaded separator. For
                // example, bin 4 is labelled with 4 and 5.
                lstvItem.Text = bin.ToString() + EmbeddedStringLoader.GetString( 942382830 ) + ( bin + 1 ).ToString();

                if ( bin <= maxAssigned )
                {
                    lstvItem.SubItems.Add( assignedBins[bin].ToString() );
                    // Proportion of incidents in this bin. For example, 3 out of 12 is written as
                    // 0.25, using the current culture's formatting.
                    lstvItem.SubItems.Add( ( (double)assignedBins[bin] / (double)totalAssigned ).ToString() );
                }
                else
                {
                    lstvItem.SubItems.Add( string.Empty );
                    lstvItem.SubItems.Add( string.Empty );
                }

                if ( bin <= maxElapsed )
                {
                    lstvItem.SubItems.Add( elapsedBins[bin].ToString() );
                    lstvItem.SubItems.Add( ( (double)elapsedBins[bin] / (double)totalElapsed ).ToString() );
                }
                else
                {
                    lstvItem.SubItems.Add( string.Empty );
                    lstvItem.SubItems.Add( string.Empty );
                }

                // Allocation has a count column only, with no proportion or running total.
                if ( bin <= maxAllocation )
                {
                    lstvItem.SubItems.Add( allocationBins[bin].ToString() );
                }
                else
                {
                    lstvItem.SubItems.Add( string.Empty );
                }

                // After the spacer, the bin's upper edge is written on its own so it can serve as
                // the x value for the cumulative series.
                lstvItem.SubItems.Add( string.Empty );
                lstvItem.SubItems.Add( ( bin + 1 ).ToString() );

                // Running totals go only up to each series' own maximum bin. Each series' final
                // cumulative proportion is therefore 1 on its last filled row.
                if ( bin <= maxAssigned )
                {
                    cumulativeAssigned += assignedBins[bin];
                    lstvItem.SubItems.Add( cumulativeAssigned.ToString() );
                    lstvItem.SubItems.Add( ( (double)cumulativeAssigned / (double)totalAssigned ).ToString() );
                }
                else
                {
                    lstvItem.SubItems.Add( string.Empty );
                    lstvItem.SubItems.Add( string.Empty );
                }

                // Same rule for elapsed. Its running total stops at maxElapsed even when the
                // assigned series continues further.
                if ( bin <= maxElapsed )
                {
                    cumulativeElapsed += elapsedBins[bin];
                    lstvItem.SubItems.Add( cumulativeElapsed.ToString() );
                    lstvItem.SubItems.Add( ( (double)cumulativeElapsed / (double)totalElapsed ).ToString() );
                }
                else
                {
                    lstvItem.SubItems.Add( string.Empty );
                    lstvItem.SubItems.Add( string.Empty );
                }

                resultsList.Items.Add( lstvItem );
            }

            // Skipped incidents are reported only after the list is filled, so the dialog does not
            // interrupt the binning.
            if ( skipped > 0 )
            {
                AppUtilities.ShowAlert( string.Format( EmbeddedStringLoader.GetString( 942382839 ), skipped ), MessageBoxIcon.Asterisk );
            }
        }
        #endregion Exceedance

        #region Export

        /// <summary>
        /// Builds an Excel workbook through COM interop. An information sheet is added first, then
        /// a results sheet, then chart sheets depending on SpareCounter. Helper sheets are hidden,
        /// the file is saved in a format chosen by its extension, that format is recorded in the
        /// profile, the workbook is closed and Excel is quit. Returns warning text, which is empty
        /// unless histogram charts were truncated.
        /// </summary>
        private string exportToExcel( String fileName )
        {
            Excel.Workbook workbook;
            string message = string.Empty;

            // The cursor is set here as well, because the ExportAndClose path in Load calls this
            // method without setting it.
            Cursor.Current = Cursors.WaitCursor;

            // The Excel application instance is quit and released after the workbook is closed at
            // the end.
            Excel.Application excelApp = new Excel.Application();
            // Type.Missing passes COM's "not supplied" for the optional template argument, giving
            // a default new workbook.
            workbook = excelApp.Workbooks.Add( Type.Missing );
            // With Before and After both missing, Excel inserts the new sheet before the active
            // sheet. The information sheet is created first so later sheets can be placed after
            // it.
            Excel.Worksheet informationSheet = (Excel.Worksheet)workbook.Worksheets.Add( Type.Missing, Type.Missing, Type.Missing, Type.Missing );
            // information stays null because formatInformation assigns its text only when the
            // argument is not null. Only the sheet cells are wanted here.
            string information = null;
            formatInformation( informationSheet, ref information );

            // Passing informationSheet as After puts the results sheet directly after it.
            Excel.Worksheet resultsSheet = (Excel.Worksheet)workbook.Worksheets.Add( Type.Missing, informationSheet, Type.Missing, Type.Missing );

            // SpareCounter 4 and 5 get a results table with no chart. SpareCounter 6 gets a
            // content sheet. All other values (1, 2, 3) get a results sheet plus at least one
            // chart sheet.
            switch ( ModellerUtilities.SpareCounter )
            {
                case 4:
                    formatResultsHeader( resultsSheet );
                    break;

                case 5:
                    formatResultsHeader( resultsSheet );
                    break;

                // The content sheet copies display colours as well as text, which
                // formatResultsHeader does not.
                case 6:
                    formatContentSheet( resultsSheet );
                    break;

                default:
                    StringBuilder warnings = new StringBuilder();
                    // The first chart sheet goes after the results sheet. Each later chart sheet
                    // is chained after the one before it.
                    Excel.Worksheet chartSheet = (Excel.Worksheet)workbook.Worksheets.Add( Type.Missing, resultsSheet, Type.Missing, Type.Missing );
                    formatResultsHeader( resultsSheet );

                    if ( ModellerUtilities.SpareCounter == 3 )
                    {
                        // Columns 1, 3 and 5 of the list hold the assigned, elapsed and allocation
                        // counts. Their non-blank cell counts give each series' length, which is
                        // its maximum bin plus one.
                        int assignedRows = countChartRows( 1 );
                        int elapsedRows = countChartRows( 3 );
                        int allocationRows = countChartRows( 5 );

                        // Each series is capped at 1000 rows for its chart, with one warning line
                        // per capped series joined by '\n'. For example, 1500 assigned bins chart
                        // only rows 2–1001.
                        if ( assignedRows > 1000 )
                        {
                            assignedRows = 1000;
                            warnings.Append( EmbeddedStringLoader.GetString( 942383095 ) );
                        }
                        if ( elapsedRows > 1000 )
                        {
                            elapsedRows = 1000;
                            if ( !string.IsNullOrEmpty( warnings.ToString() ) )
                            {
                                warnings.Append( '\n' );
                            }
                            warnings.Append( EmbeddedStringLoader.GetString( 942383019 ) );
                        }
                        if ( allocationRows > 1000 )
                        {
                            allocationRows = 1000;
                            if ( !string.IsNullOrEmpty( warnings.ToString() ) )
                            {
                                warnings.Append( '\n' );
                            }
                            warnings.Append( EmbeddedStringLoader.GetString( 942382959 ) );
                        }

                        // The range runs to assignedRows + 1 because sheet row 1 holds the headers
                        // from formatResultsHeader. Columns 1 and 2 give the bin labels and the
                        // assigned counts.
                        formatBarChart( resultsSheet, chartSheet, true, true, EmbeddedStringLoader.GetString( 942382580 ), EmbeddedStringLoader.GetString( 942382875 ), 1, 1, assignedRows + 1, 2 );

                        // Each new sheet is added after the previous chart sheet, so the workbook
                        // tabs follow the order the charts are made in.
                        Excel.Worksheet elapsedSheet = (Excel.Worksheet)workbook.Worksheets.Add( Type.Missing, chartSheet, Type.Missing, Type.Missing );
                        formatBarChart( resultsSheet, elapsedSheet, true, true, EmbeddedStringLoader.GetString( 942382494 ), EmbeddedStringLoader.GetString( 942379222 ), 1, 1, elapsedRows + 1, 4 );

                        Excel.Worksheet allocationSheet = (Excel.Worksheet)workbook.Worksheets.Add( Type.Missing, elapsedSheet, Type.Missing, Type.Missing );
                        formatBarChart( resultsSheet, allocationSheet, true, true, EmbeddedStringLoader.GetString( 942382400 ), EmbeddedStringLoader.GetString( 942379137 ), 1, 1, allocationRows + 1, 6 );

                        Excel.Worksheet cumulativeAssignedSheet = (Excel.Worksheet)workbook.Worksheets.Add( Type.Missing, allocationSheet, Type.Missing, Type.Missing );
                        // producePercentage is false, so only the last column is charted (9, the
                        // cumulative assigned count). The chart is a line chart with no data
                        // labels, and firstCol 8 is not used.
                        formatBarChart( resultsSheet, cumulativeAssignedSheet, false, false, EmbeddedStringLoader.GetString( 942382410 ), EmbeddedStringLoader.GetString( 942379074 ), 1, 8, assignedRows + 1, 9 );

                        Excel.Worksheet cumulativeElapsedSheet = (Excel.Worksheet)workbook.Worksheets.Add( Type.Missing, cumulativeAssignedSheet, Type.Missing, Type.Missing );
                        formatBarChart( resultsSheet, cumulativeElapsedSheet, false, false, EmbeddedStringLoader.GetString( 942382360 ), EmbeddedStringLoader.GetString( 942379053 ), 1, 8, elapsedRows + 1, 11 );

                        // Activates the second sheet in the workbook's collection before saving.
                        workbook.Worksheets[2].Activate();
                    }
                    else
                    {
                        // Cases 1 and 2 chart column 3 against column 1's labels. Row count is
                        // every list item, because countChartRows returns Items.Count when
                        // SpareCounter is not 3.
                        formatBarChart( resultsSheet, chartSheet, true, true, EmbeddedStringLoader.GetString( 942379423 ), string.Empty, 1, 1, countChartRows( 2 ) + 1, 3 );
                    }

                    // Only the histogram branch ever appends warnings, so the other branches
                    // return an empty message.
                    if ( warnings.Length > 0 )
                    {
                        message = warnings.ToString();
                    }
                    break;
            }

            Cursor.Current = Cursors.Default;
            // Helper sheets are hidden before saving, so the file is stored with them hidden.
            ModellerUtilities.HideHelperSheets( workbook );

            bool canSave = true;
            // In ExportAndClose there was no dialog, so an existing file is deleted here. If
            // deletion fails, an alert is shown and the save is skipped, but the workbook is still
            // closed and Excel quit below.
            if ( ModellerUtilities.ExportMode == ModellerUtilities.ExportKind.ExportAndClose && File.Exists( fileName ) )
            {
                try
                {
                    File.Delete( fileName );
                }
                catch ( Exception ex )
                {
                    AppUtilities.ShowAlert( ex.Message, MessageBoxIcon.Exclamation );
                    canSave = false;
                }
            }

            if ( canSave )
            {
                // The extension test is case-sensitive. A match saves as an Open XML workbook;
                // anything else saves in the Excel 5 format. The matching format name goes into
                // the profile, and btnPrint_Click reads it back to choose the dialog filter.
                if ( fileName.EndsWith( EmbeddedStringLoader.GetString( 942357279 ) ) )
                {
                    workbook.SaveAs( fileName, Excel.XlFileFormat.xlOpenXMLWorkbook, Type.Missing, Type.Missing, Type.Missing, Type.Missing, Excel.XlSaveAsAccessMode.xlNoChange, Type.Missing, Type.Missing, Type.Missing, Type.Missing, Type.Missing );
                    DesktopBridge.SetProfileString( _desktop, EmbeddedStringLoader.GetString( 942357127 ), EmbeddedStringLoader.GetString( 942357161 ) );
                }
                else
                {
                    workbook.SaveAs( fileName, Excel.XlFileFormat.xlExcel5, Type.Missing, Type.Missing, Type.Missing, Type.Missing, Excel.XlSaveAsAccessMode.xlNoChange, Type.Missing, Type.Missing, Type.Missing, Type.Missing, Type.Missing );
                    DesktopBridge.SetProfileString( _desktop, EmbeddedStringLoader.GetString( 942357127 ), EmbeddedStringLoader.GetString( 942357283 ) );
                }
            }

            ( (Excel._Workbook)workbook ).Close( Type.Missing, Type.Missing, Type.Missing );
            // The workbook reference is cleared before Quit so that no Workbook wrapper is kept in
            // this method.
            workbook = null;
            // Quit ends the Excel instance started at the top, whether or not the file was saved.
            excelApp.Quit();
            // ReleaseComObject frees the runtime callable wrapper of the Application object
            // straight away instead of waiting for garbage collection.
            if ( Marshal.IsComObject( excelApp ) )
            {
                Marshal.ReleaseComObject( excelApp );
            }
            excelApp = null;

            // Empty unless the histogram branch capped a series.
            return message;
        }

        /// <summary>
        /// Gives the number of data rows to chart. For SpareCounter 3 it counts rows whose given
        /// subitem is non-empty, which equals that series' maximum bin plus one; for example,
        /// maxAssigned 12 gives 13. For other values it is every list row.
        /// </summary>
        private int countChartRows( int column )
        {
            if ( ModellerUtilities.SpareCounter != 3 )
            {
                return resultsList.Items.Count;
            }

            int count = 0;
            foreach ( ListViewItem lstvItem in resultsList.Items )
            {
                // displayExceedanceResults writes string.Empty past a series' maximum, which is
                // what ends the count.
                if ( !string.IsNullOrEmpty( lstvItem.SubItems[column].Text ) )
                {
                    count++;
                }
            }
            return count;
        }

        /// <summary>
        /// Writes the column captions to row 1 and one sheet row per list item from row 2 down,
        /// copying subitems left to right. For SpareCounter 4 and 5 it also aligns column 4 and
        /// formats the statistics columns. For SpareCounter 3 it applies number formats to four
        /// fixed ranges.
        /// </summary>
        private void formatResultsHeader( Excel.Worksheet worksheet )
        {
            // Names the sheet with a fixed loaded string. Only one results sheet exists per
            // workbook, so the name cannot clash with another.
            worksheet.Name = EmbeddedStringLoader.GetString( 942379427 );

            // Format the column headings

            int headerRowNo = 1;

            int columnNo;
            // Sheet columns are 1-based while ListView columns are 0-based, hence columnNo − 1.
            for ( columnNo = 1; columnNo <= resultsList.Columns.Count; columnNo++ )
            {
                worksheet.Cells[headerRowNo, columnNo] = resultsList.Columns[columnNo - 1].Text;
            }

            // For SpareCounter 1 and 2, item text matching a regex gets a loaded prefix. The
            // change is made on the ListView items themselves, so the prefix stays visible in the
            // form after the export.
            if ( ModellerUtilities.SpareCounter == 1 || ModellerUtilities.SpareCounter == 2 )
            {
                foreach ( ListViewItem lstvItem in resultsList.Items )
                {
                    if ( Regex.IsMatch( lstvItem.Text, EmbeddedStringLoader.GetString( 942345698 ) ) )
                    {
                        lstvItem.Text = EmbeddedStringLoader.GetString( 942360100 ) + lstvItem.Text;
                    }
                }
            }

            // headerRowNo continues from the header row, so the first item lands in row 2.
            foreach ( ListViewItem lstvItem1 in resultsList.Items )
            {
                headerRowNo++; //next line for rows
                // Writes every subitem, so a short row (for example a blank separator) leaves the
                // rest of its sheet row empty.
                for ( columnNo = 1; columnNo <= lstvItem1.SubItems.Count; columnNo++ )
                {
                    // Each cell has its own empty catch, so a cell that fails stays blank and the
                    // remaining cells are still written.
                    try
                    {
                        worksheet.Cells[headerRowNo, columnNo] = lstvItem1.SubItems[columnNo - 1].Text;
                        // Column 4 holds the weight or category description in the compliance and
                        // response-target layouts. It is forced right-aligned there.
                        if ( columnNo == 4 && ( ModellerUtilities.SpareCounter == 5 || ModellerUtilities.SpareCounter == 4 ) )
                        {
                            worksheet.Cells[headerRowNo, columnNo].HorizontalAlignment = Excel.XlHAlign.xlHAlignRight;
                        }

                        // Sheet columns 8 and up hold formatMinutes values (average through
                        // median). A five-character value gets a loaded prefix and one number
                        // format; any other length is written unchanged with a second format. This
                        // lets Excel treat formatMinutes' two shapes separately.
                        if ( columnNo >= 8 && ( ModellerUtilities.SpareCounter == 5 || ModellerUtilities.SpareCounter == 4 ) )
                        {
                            string cellValue = lstvItem1.SubItems[columnNo - 1].Text;
                            if ( cellValue.Length == 5 )
                            {
                                worksheet.Cells[headerRowNo, columnNo] = EmbeddedStringLoader.GetString( 942379339 ) + cellValue;
                                worksheet.Cells[headerRowNo, columnNo].NumberFormat = EmbeddedStringLoader.GetString( 942379368 );
                            }
                            else
                            {
                                worksheet.Cells[headerRowNo, columnNo] = cellValue;
                                worksheet.Cells[headerRowNo, columnNo].NumberFormat = EmbeddedStringLoader.GetString( 942379388 );
                            }
                        }
                    }
                    catch
                    {
                    }
                }
            }

            // For SpareCounter 3, four fixed ranges get the same number format. The list stores
            // these values as plain strings.
            if ( ModellerUtilities.SpareCounter == 3 )
            {
                worksheet.Range[EmbeddedStringLoader.GetString( 942379267 ), Type.Missing].NumberFormat = EmbeddedStringLoader.GetString( 942379285 );
                worksheet.Range[EmbeddedStringLoader.GetString( 942379289 ), Type.Missing].NumberFormat = EmbeddedStringLoader.GetString( 942379285 );
                worksheet.Range[EmbeddedStringLoader.GetString( 942379299 ), Type.Missing].NumberFormat = EmbeddedStringLoader.GetString( 942379285 );
                worksheet.Range[EmbeddedStringLoader.GetString( 942379317 ), Type.Missing].NumberFormat = EmbeddedStringLoader.GetString( 942379285 );
            }
        }

        /// <summary>
        /// Adds a chart to worksheetWithChart that draws from a range on worksheet. Columns are
        /// turned into letters as (char)(column + 64), so 1 is A and 2 is B, and only columns 1–26
        /// can be addressed. With producePercentage set, the range covers the first column and then
        /// the last column, separated by a comma; otherwise it covers the last column only.
        /// </summary>
        private void formatBarChart( Excel.Worksheet worksheet, Excel.Worksheet worksheetWithChart,
            bool producePercentage, bool producePercentageDataLabels, String title, String axis, int firstRow, int firstCol, int lastRow, int lastCol )
        {
            // Excel rejects sheet names that clash or break its naming rules. The failure is
            // shown, but the chart is still built on the unrenamed sheet.
            try
            {
                worksheetWithChart.Name = title;
            }
            catch ( Exception ex )
            {
                ModellerUtilities.ShowMessage( ex.Message, MessageBoxButtons.OK, MessageBoxIcon.Hand );
            }

            // Create chart based on the resultant resource
            var chartObject = ( (Excel.ChartObjects)worksheetWithChart.ChartObjects( Type.Missing ) ).
                Add( 50,
                50,
                ModellerUtilities.ExcelOptions.ChartWidth,
                ModellerUtilities.ExcelOptions.ChartHeight );
            // The chart object sits 50 points from the top-left corner, with width and height
            // taken from ExcelOptions.
            var chart = chartObject.Chart;

            var builder = new StringBuilder();

            if ( producePercentage )
            {
                builder.Append( '$' );
                // Example: firstCol 1, firstRow 1, lastRow 14 gives a range from $A$1 to row 14 of
                // column A, with a loaded string between the two ends.
                builder.Append( (char)( firstCol + 64 ) );
                builder.Append( '$' );
                builder.Append( firstRow.ToString() );
                builder.Append( EmbeddedStringLoader.GetString( 942379327 ) );
                builder.Append( (char)( firstCol + 64 ) );
                builder.Append( '$' );
                builder.Append( lastRow.ToString() );
                builder.Append( ',' );
            }
            // The value column's range is always written. With producePercentage it follows the
            // label column after the comma, and Excel takes the first column as categories.
            builder.Append( '$' );
            builder.Append( (char)( lastCol + 64 ) );
            builder.Append( '$' );
            builder.Append( firstRow.ToString() );
            builder.Append( EmbeddedStringLoader.GetString( 942379327 ) );
            builder.Append( (char)( lastCol + 64 ) );
            builder.Append( '$' );
            builder.Append( lastRow.ToString() );

            string assign = builder.ToString();
            try
            {
                // An invalid address throws here, and the outer catch reports it.
                var sourceData = worksheet.Range[assign, Type.Missing];

                chart.SetSourceData( sourceData, Type.Missing );
                // Data labels are cleared first and may be added back below. Percentage charts
                // become clustered columns; the others become line charts.
                chart.PlotBy = Excel.XlRowCol.xlColumns;
                chart.ApplyDataLabels( Excel.XlDataLabelsType.xlDataLabelsShowNone, Type.Missing, Type.Missing, Type.Missing,
                    Type.Missing, Type.Missing, Type.Missing, Type.Missing, Type.Missing, Type.Missing );
                if ( producePercentage )
                {
                    chart.ChartType = Excel.XlChartType.xlColumnClustered;
                }
                else
                {
                    chart.ChartType = Excel.XlChartType.xlLine;
                }

                chart.HasTitle = true;

                // Titles depend on SpareCounter. Case 3 uses the axis argument as the chart title.
                // Only the default branch leaves the legend on.
                switch ( ModellerUtilities.SpareCounter )
                {
                    case 1:
                        chart.ChartTitle.Text = EmbeddedStringLoader.GetString( 942379712 );
                        ModellerUtilities.SetChartAxisTitles( chart, EmbeddedStringLoader.GetString( 942366267 ), EmbeddedStringLoader.GetString( 942366272 ) );
                        chart.HasLegend = false;
                        break;

                    case 2:
                        chart.ChartTitle.Text = EmbeddedStringLoader.GetString( 942379757 );
                        ModellerUtilities.SetChartAxisTitles( chart, EmbeddedStringLoader.GetString( 942366267 ), EmbeddedStringLoader.GetString( 942366260 ) );
                        chart.HasLegend = false;
                        break;

                    case 3:
                        chart.ChartTitle.Text = axis;
                        ModellerUtilities.SetChartAxisTitles( chart, EmbeddedStringLoader.GetString( 942382566 ), EmbeddedStringLoader.GetString( 942366260 ) );
                        chart.HasLegend = false;
                        break;

                    default:
                        chart.ChartTitle.Text = EmbeddedStringLoader.GetString( 942379648 );
                        break;
                }

                // Failure to add value labels is ignored, so the chart is kept without them.
                try
                {
                    if ( producePercentageDataLabels )
                    {
                        chart.ApplyDataLabels( Excel.XlDataLabelsType.xlDataLabelsShowValue, Type.Missing, Type.Missing, Type.Missing,
                            Type.Missing, Type.Missing, Type.Missing, Type.Missing, Type.Missing, Type.Missing );
                    }
                }
                catch ( Exception )
                {
                }

                // Activation comes before deleting the category axis, which is the last formatting
                // step.
                chartObject.Activate();

                chart.Axes( Excel.XlAxisType.xlCategory, Excel.XlAxisGroup.xlPrimary ).Delete();
            }
            catch ( Exception exSource )
            {
                // Any failure from setting the source data onward is reported with its message.
                // The partly formatted chart stays on the sheet.
                ModellerUtilities.ShowMessage( string.Format( EmbeddedStringLoader.GetString( 942379687 ), exSource.Message ), MessageBoxButtons.OK, MessageBoxIcon.Hand );
            }
        }

        /// <summary>
        /// Writes an information block into worksheet when one is given, and builds the same
        /// details as text in a StringBuilder. With a null worksheet (from createHotSpotTheme) only
        /// the text is built. results receives the text only when the caller passes a non-null
        /// string: exportToExcel passes null, createHotSpotTheme passes string.Empty.
        /// </summary>
        private void formatInformation( Excel.Worksheet worksheet, ref String results )
        {
            StringBuilder builder = new StringBuilder();
            string timeBasisText;
            // Set only for SpareCounter 4 and 5, from a profile flag that is off by default. It
            // adds the limit row near the end.
            bool limitResults = false;

            if ( worksheet != null )
            {
                worksheet.Name = EmbeddedStringLoader.GetString( 942379591 );
            }

            // headerRowNo is the next sheet row to write. Sections move it on by 1 for the next
            // line or by 2 to leave a blank row.
            int headerRowNo = 1;

            // Title

            switch ( ModellerUtilities.SpareCounter )
            {
                // The title row depends on SpareCounter. For 4 and 5, SpareFlag also chooses
                // between the coalesced and the per-attendance title.
                case 1:
                    if ( worksheet != null )
                    {
                        worksheet.Cells[headerRowNo, 1] = EmbeddedStringLoader.GetString( 942379595 );
                    }
                    builder.Append( EmbeddedStringLoader.GetString( 942379595 ) );
                    break;

                case 2:
                    if ( worksheet != null )
                    {
                        worksheet.Cells[headerRowNo, 1] = EmbeddedStringLoader.GetString( 942379540 );
                    }
                    builder.Append( EmbeddedStringLoader.GetString( 942379540 ) );
                    break;

                case 3:
                    if ( worksheet != null )
                    {
                        worksheet.Cells[headerRowNo, 1] = EmbeddedStringLoader.GetString( 942379979 );
                    }
                    builder.Append( EmbeddedStringLoader.GetString( 942379979 ) );
                    break;

                case 5:
                    // Reads the same limit flag the display methods used, so the sheet states the
                    // limit the results were produced with.
                    limitResults = CultureInfo.CurrentCulture.CompareInfo.Compare( DesktopBridge.GetProfileString( _desktop, EmbeddedStringLoader.GetString( 942361349 ), EmbeddedStringLoader.GetString( 942360668 ) ), EmbeddedStringLoader.GetString( 942360601 ), CompareOptions.IgnoreCase | CompareOptions.IgnoreKanaType | CompareOptions.IgnoreWidth ) == 0;
                    if ( ModellerUtilities.SpareFlag )
                    {
                        if ( worksheet != null )
                        {
                            worksheet.Cells[headerRowNo, 1] = EmbeddedStringLoader.GetString( 942379916 );
                        }
                        builder.Append( EmbeddedStringLoader.GetString( 942379916 ) );
                    }
                    else
                    {
                        if ( worksheet != null )
                        {
                            worksheet.Cells[headerRowNo, 1] = EmbeddedStringLoader.GetString( 942379848 );
                        }
                        builder.Append( EmbeddedStringLoader.GetString( 942379848 ) );
                    }
                    break;

                case 4:
                    limitResults = CultureInfo.CurrentCulture.CompareInfo.Compare( DesktopBridge.GetProfileString( _desktop, EmbeddedStringLoader.GetString( 942361349 ), EmbeddedStringLoader.GetString( 942360668 ) ), EmbeddedStringLoader.GetString( 942360601 ), CompareOptions.IgnoreCase | CompareOptions.IgnoreKanaType | CompareOptions.IgnoreWidth ) == 0;
                    if ( ModellerUtilities.SpareFlag )
                    {
                        if ( worksheet != null )
                        {
                            worksheet.Cells[headerRowNo, 1] = EmbeddedStringLoader.GetString( 942379778 );
                        }
                        builder.Append( EmbeddedStringLoader.GetString( 942379778 ) );
                    }
                    else
                    {
                        if ( worksheet != null )
                        {
                            worksheet.Cells[headerRowNo, 1] = EmbeddedStringLoader.GetString( 942380230 );
                        }
                        builder.Append( EmbeddedStringLoader.GetString( 942380230 ) );
                    }
                    break;

                case 6:
                    if ( worksheet != null )
                    {
                        worksheet.Cells[headerRowNo, 1] = EmbeddedStringLoader.GetString( 942380272 );
                    }
                    builder.Append( EmbeddedStringLoader.GetString( 942380272 ) );
                    break;

                default:
                    if ( worksheet != null )
                    {
                        worksheet.Cells[headerRowNo, 1] = EmbeddedStringLoader.GetString( 942380189 );
                    }
                    builder.Append( EmbeddedStringLoader.GetString( 942380189 ) );
                    break;
            }

            // Date and time each get their own row, below the title.
            headerRowNo++;
            // Both strings are formatted from DateTime.Now with loaded format patterns, at the
            // moment of export or theme creation.
            string dateText = DateTime.Now.ToString( EmbeddedStringLoader.GetString( 942354283 ) );
            string timeText = DateTime.Now.ToString( EmbeddedStringLoader.GetString( 942346171 ) );

            if ( worksheet != null )
            {
                worksheet.Cells[headerRowNo, 1] = EmbeddedStringLoader.GetString( 942380215 );
            }
            if ( worksheet != null )
            {
                worksheet.Cells[headerRowNo, 2] = dateText;
            }
            builder.Append( EmbeddedStringLoader.GetString( 942380219 ) );
            builder.Append( dateText );

            headerRowNo++;
            if ( worksheet != null )
            {
                worksheet.Cells[headerRowNo, 1] = EmbeddedStringLoader.GetString( 942380106 );
            }
            builder.Append( EmbeddedStringLoader.GetString( 942380126 ) );
            if ( worksheet != null )
            {
                worksheet.Cells[headerRowNo, 2] = timeText;
            }
            builder.Append( EmbeddedStringLoader.GetString( 942380141 ) );
            builder.Append( timeText );

            // Title for filtered input view

            if ( !string.IsNullOrEmpty( ModellerUtilities.ScratchText ) )
            {
                // The selection row appears only when ScratchText is non-empty, after a blank row.
                // One special value is replaced by fixed text; any other value is shown as is.
                headerRowNo = headerRowNo + 2;
                if ( worksheet != null )
                {
                    worksheet.Cells[headerRowNo, 1] = EmbeddedStringLoader.GetString( 942344537 );
                }
                builder.Append( EmbeddedStringLoader.GetString( 942380150 ) );
                if ( CultureInfo.CurrentCulture.CompareInfo.Compare( ModellerUtilities.ScratchText, EmbeddedStringLoader.GetString( 942362110 ), CompareOptions.IgnoreCase | CompareOptions.IgnoreKanaType | CompareOptions.IgnoreWidth ) == 0 )
                {
                    if ( worksheet != null )
                    {
                        worksheet.Cells[headerRowNo, 2] = EmbeddedStringLoader.GetString( 942380038 );
                    }
                    builder.Append( EmbeddedStringLoader.GetString( 942380038 ) );
                }
                else
                {
                    if ( worksheet != null )
                    {
                        worksheet.Cells[headerRowNo, 2] = ModellerUtilities.ScratchText;
                    }
                    builder.Append( ModellerUtilities.ScratchText );
                }
                // The database description goes in columns 4 and 5 of the selection row, so it
                // sits beside the selection.
                if ( worksheet != null )
                {
                    worksheet.Cells[headerRowNo, 4] = EmbeddedStringLoader.GetString( 942405919 );
                    worksheet.Cells[headerRowNo, 5] = ModellerUtilities.Database.Description;
                }
                builder.AppendFormat( EmbeddedStringLoader.GetString( 942380050 ), ModellerUtilities.Database.Description );
            }
            // This loaded separator is appended whether or not the selection section was written.
            builder.Append( EmbeddedStringLoader.GetString( 942380141 ) );

            // The time-basis row appears only in the coalesced modes (SpareCounter 4 or 5 with
            // SpareFlag set), the same combination that routes Load to displayCoalescedResults.
            if ( ( ModellerUtilities.SpareCounter == 5 && ModellerUtilities.SpareFlag ) || ( ModellerUtilities.SpareCounter == 4 && ModellerUtilities.SpareFlag ) )
            {
                headerRowNo++;
                if ( worksheet != null )
                {
                    worksheet.Cells[headerRowNo, 1] = EmbeddedStringLoader.GetString( 942380072 );
                }
                string timeBasis = DesktopBridge.GetProfileString( _desktop, EmbeddedStringLoader.GetString( 942361244 ), string.Empty );
                timeBasisText = string.Empty;
                // The basis is lowercased and then checked against three names. These are the same
                // names displayCoalescedResults accepts, so any other value would already have
                // thrown there.
                string timeBasisLower = timeBasis.ToLower();
                if ( CultureInfo.CurrentCulture.CompareInfo.Compare( timeBasisLower, EmbeddedStringLoader.GetString( 942395126 ), CompareOptions.IgnoreCase | CompareOptions.IgnoreKanaType | CompareOptions.IgnoreWidth ) == 0 )
                {
                    timeBasisText = EmbeddedStringLoader.GetString( 942380093 );
                }
                else if ( CultureInfo.CurrentCulture.CompareInfo.Compare( timeBasisLower, EmbeddedStringLoader.GetString( 942361175 ), CompareOptions.IgnoreCase | CompareOptions.IgnoreKanaType | CompareOptions.IgnoreWidth ) == 0 )
                {
                    timeBasisText = EmbeddedStringLoader.GetString( 942380492 );
                }
                else if ( CultureInfo.CurrentCulture.CompareInfo.Compare( timeBasisLower, EmbeddedStringLoader.GetString( 942395013 ), CompareOptions.IgnoreCase | CompareOptions.IgnoreKanaType | CompareOptions.IgnoreWidth ) == 0 )
                {
                    timeBasisText = EmbeddedStringLoader.GetString( 942363509 );
                }
                else
                {
                    // An unknown basis throws. This ends the export (or hot-spot theme build) that
                    // called this method.
                    throw new Exception( string.Format( EmbeddedStringLoader.GetString( 942380499 ), timeBasis ) );
                }
                if ( worksheet != null )
                {
                    worksheet.Cells[headerRowNo, 2] = timeBasisText;
                }
                builder.AppendFormat( EmbeddedStringLoader.GetString( 942380433 ), timeBasisText );
            }

            // Title for important input fields

            if ( !string.IsNullOrWhiteSpace( ModellerUtilities.ScratchText ) && worksheet != null &&
                CultureInfo.CurrentCulture.CompareInfo.Compare( ModellerUtilities.ScratchText, EmbeddedStringLoader.GetString( 942362110 ), CompareOptions.IgnoreCase | CompareOptions.IgnoreKanaType | CompareOptions.IgnoreWidth ) != 0 )
            {
                // The five fields start as null and are filled through ref by LoadIncidentFields.
                // Only extraField is checked for null before it is written.
                string typeField = null;
                string groupField = null;
                string categoryField = null;
                string priorityField = null;
                string extraField = null;
                // This section needs a real worksheet, a non-blank ScratchText other than the
                // special value, and a successful field load.
                if ( ModellerUtilities.LoadIncidentFields( ModellerUtilities.ScratchText, ref typeField, ref groupField, ref categoryField, ref priorityField, ref extraField ) )
                {
                    headerRowNo = headerRowNo + 2;
                    worksheet.Cells[headerRowNo, 1] = EmbeddedStringLoader.GetString( 942380460 );
                    headerRowNo++;
                    worksheet.Cells[headerRowNo, 1] = EmbeddedStringLoader.GetString( 942405969 );
                    worksheet.Cells[headerRowNo, 2] = typeField;
                    headerRowNo++;
                    worksheet.Cells[headerRowNo, 1] = EmbeddedStringLoader.GetString( 942380479 );
                    worksheet.Cells[headerRowNo, 2] = groupField;
                    headerRowNo++;
                    worksheet.Cells[headerRowNo, 1] = EmbeddedStringLoader.GetString( 942350656 );
                    worksheet.Cells[headerRowNo, 2] = categoryField;
                    headerRowNo++;
                    worksheet.Cells[headerRowNo, 1] = EmbeddedStringLoader.GetString( 942380361 );
                    worksheet.Cells[headerRowNo, 2] = priorityField;
                    // The extra field shares the priority row, in columns 3 and 4.
                    if ( extraField != null )
                    {
                        worksheet.Cells[headerRowNo, 3] = EmbeddedStringLoader.GetString( 942380376 );
                        worksheet.Cells[headerRowNo, 4] = extraField;
                    }
                }
            }

            string filterSummary = string.Empty;
            // The filter summary starts after a blank row. WriteFilterSummary writes its own rows
            // and returns the next free row, and it also hands back the summary text for results.
            headerRowNo = headerRowNo + 2;
            headerRowNo = ModellerUtilities.WriteFilterSummary( _desktop, worksheet, headerRowNo, ref filterSummary, default( DateTime ) );

            if ( limitResults )
            {
                headerRowNo++;
                // olderThanEnabled is true when the stored integer is 0. Both values go through
                // Convert.ToInt32, so non-numeric profile text throws.
                bool olderThanEnabled = Convert.ToInt32( DesktopBridge.GetProfileString( _desktop, EmbeddedStringLoader.GetString( 942361401 ), EmbeddedStringLoader.GetString( 942361735 ) ) ) == 0;
                int olderThan = Convert.ToInt32( DesktopBridge.GetProfileString( _desktop, EmbeddedStringLoader.GetString( 942361743 ), EmbeddedStringLoader.GetString( 942361672 ) ) );
                string limitText = EmbeddedStringLoader.GetString( 942380392 );
                if ( olderThanEnabled )
                {
                    limitText = EmbeddedStringLoader.GetString( 942380400 );
                }
                if ( worksheet != null )
                {
                    worksheet.Cells[headerRowNo, 1] = EmbeddedStringLoader.GetString( 942380408 );
                    worksheet.Cells[headerRowNo, 2] = string.Format( EmbeddedStringLoader.GetString( 942380301 ), limitText, olderThan );
                }
            }

            // Only callers that pass a non-null string get the text back. The text is the
            // builder's content followed by the filter summary.
            if ( results != null )
            {
                results = builder.ToString() + filterSummary;
            }

            // Column widths of 22 and 12 are set on two loaded column ranges. Failures are
            // ignored.
            try
            {
                if ( worksheet != null )
                {
                    worksheet.Columns[EmbeddedStringLoader.GetString( 942380736 ), Type.Missing].ColumnWidth = 22;
                }
                if ( worksheet != null )
                {
                    worksheet.Columns[EmbeddedStringLoader.GetString( 942380746 ), Type.Missing].ColumnWidth = 12;
                }
            }
            catch ( Exception )
            {
            }
        }

        /// <summary>
        /// Copies the content view's captions and rows onto a sheet. A cell whose list colour name
        /// matches a given name gets a grey font, so the colours from displayContentResults carry
        /// over into Excel. Columns are autofitted at the end.
        /// </summary>
        private void formatContentSheet( Excel.Worksheet worksheet )
        {
            worksheet.Name = EmbeddedStringLoader.GetString( 942383251 );

            int headerRowNo = 1;
            int columnNo;
            // Captions go in row 1, and items start at row 2.
            for ( columnNo = 1; columnNo <= resultsList.Columns.Count; columnNo++ )
            {
                worksheet.Cells[headerRowNo, columnNo] = resultsList.Columns[columnNo - 1].Text;
            }

            foreach ( ListViewItem lstvItem in resultsList.Items )
            {
                headerRowNo++;
                for ( columnNo = 1; columnNo <= lstvItem.SubItems.Count; columnNo++ )
                {
                    try
                    {
                        worksheet.Cells[headerRowNo, columnNo] = lstvItem.SubItems[columnNo - 1].Text;
                        // displayContentResults sets subitem colours through Color.Black or
                        // Color.Gray. Here the colour's Name is compared, ignoring case, with a
                        // loaded name, and only on a match is the cell font set to Color.Gray
                        // through ColorTranslator.ToOle.
                        if ( CultureInfo.CurrentCulture.CompareInfo.Compare( lstvItem.SubItems[columnNo - 1].ForeColor.Name, EmbeddedStringLoader.GetString( 942383278 ), CompareOptions.IgnoreCase | CompareOptions.IgnoreKanaType | CompareOptions.IgnoreWidth ) == 0 )
                        {
                            worksheet.Range[worksheet.Cells[headerRowNo, columnNo], worksheet.Cells[headerRowNo, columnNo]].Font.Color = ColorTranslator.ToOle( Color.Gray );
                        }
                    }
                    catch ( Exception )
                    {
                    }
                }
            }

            // AutoFit runs after every row is written, so widths fit the longest values.
            worksheet.Columns.AutoFit();
        }

        #endregion Export

        #region Compliance

        /// <summary>
        /// Numbers each attendance within its incident, finds the response rule for the row's
        /// category and position, works out response minutes, and saves one record per row into a
        /// new attendance table inside a transaction. It then optionally limits, enriches and maps
        /// that table. The list receives per-rule statistics in blocks (all, by type, by group, by
        /// life-risk category, by container), each switched by a profile flag, and the table is
        /// dropped at the end.
        /// </summary>
        private void displayComplianceResults()
        {
            // Profile settings are read before any work. limitResults is off by default.
            // olderThanEnabled is true when the stored integer is 0.
            bool limitResults = CultureInfo.CurrentCulture.CompareInfo.Compare( DesktopBridge.GetProfileString( _desktop, EmbeddedStringLoader.GetString( 942361349 ), EmbeddedStringLoader.GetString( 942360668 ) ), EmbeddedStringLoader.GetString( 942360601 ), CompareOptions.IgnoreCase | CompareOptions.IgnoreKanaType | CompareOptions.IgnoreWidth ) == 0;
            bool olderThanEnabled = Convert.ToInt32( DesktopBridge.GetProfileString( _desktop, EmbeddedStringLoader.GetString( 942361401 ), EmbeddedStringLoader.GetString( 942361735 ) ) ) == 0;
            int olderThan = Convert.ToInt32( DesktopBridge.GetProfileString( _desktop, EmbeddedStringLoader.GetString( 942361743 ), EmbeddedStringLoader.GetString( 942361672 ) ) );
            bool updateCategories = false;

            String selectBy = ModellerUtilities.ScratchText;
            // updateCategories is set when ScratchText starts with the same prefix used for the
            // sort elsewhere. It later triggers updateLifeRiskCategories before life-risk
            // grouping. ScratchText must have at least six characters.
            if ( CultureInfo.CurrentCulture.CompareInfo.Compare( selectBy.Substring( 0, 6 ).ToUpper(), EmbeddedStringLoader.GetString( 942372264 ), CompareOptions.IgnoreCase | CompareOptions.IgnoreKanaType | CompareOptions.IgnoreWidth ) == 0 )
            {
                updateCategories = true;
            }

            List<ModellerUtilities.ResponseRule> rules = new List<ModellerUtilities.ResponseRule>();
            // Rules are loaded for the fixed result type shared with case 4's coalesced branch. If
            // loading fails, the method returns with the list empty.
            if ( !ModellerUtilities.LoadResponseRules( rules, EmbeddedStringLoader.GetString( 942372177 ) ) )
            {
                return;
            }

            // With the sort flag on, the view keeps each incident's rows consecutive and in order,
            // which the position numbering below depends on.
            String filterSortedView = ModellerUtilities.Database.CreateFilteredView( _desktop, selectBy, true, string.Empty );
            if ( String.IsNullOrEmpty( filterSortedView ) )
            {
                return;
            }

            // CreatedTableOrView is shared state, so it is read right after CreateTable.
            // createComplianceOverlay later calls CreateView and reads the same property for its
            // own view.
            if ( !ModellerUtilities.Database.CreateTable( null, TableType.Attendance, string.Empty, string.Empty ) )
            {
                return;
            }
            String attendanceTable = ModellerUtilities.Database.CreatedTableOrView;

            Cursor.Current = Cursors.WaitCursor;

            // position restarts at 1 when the incident changes. For example, rows for incidents 7,
            // 7, 7, 9 get positions 1, 2, 3, 1.
            long lastId = -1L;
            int position = 0;
            bool saved = true;
            // Every save in the loop shares one transaction. The first failure stops the loop, and
            // the whole batch is rolled back.
            ModellerUtilities.Database.TransactionStart();
            DataTable table = ModellerUtilities.Database.GetData( DbSelect.AttendanceTimes, filterSortedView );
            for ( int rowNo = 0; rowNo <= table.Rows.Count - 1; rowNo++ )
            {
                long incidentNo = Convert.ToInt32( table.Rows[rowNo][EmbeddedStringLoader.GetString( 942363009 )] );
                // Only changes between consecutive rows are detected, so an incident whose rows
                // were not adjacent would restart its numbering.
                if ( incidentNo != lastId )
                {
                    position = 0;
                    lastId = incidentNo;
                }
                position++;

                // Default response minutes are the difference of two row times, in days × 1440.
                // For example, 0.0125 days is 18 minutes. A relative target may replace this value
                // below.
                double responseMinutes = ( Convert.ToDateTime( table.Rows[rowNo][EmbeddedStringLoader.GetString( 942372217 )] ).ToOADate() -
                    Convert.ToDateTime( table.Rows[rowNo][EmbeddedStringLoader.GetString( 942372116 )] ).ToOADate() ) * 24d * 60d;
                // A null category becomes empty, and an empty category skips the rule lookup.
                string category = string.Empty;
                if ( table.Rows[rowNo][EmbeddedStringLoader.GetString( 942372569 )] != DBNull.Value )
                {
                    category = Convert.ToString( table.Rows[rowNo][EmbeddedStringLoader.GetString( 942372569 )] );
                }
                string vehicle = Convert.ToString( table.Rows[rowNo][EmbeddedStringLoader.GetString( 942364133 )] );
                bool stored = false;

                // Each row is saved exactly once: with its matched target if a rule is found,
                // otherwise below with a default ResponseTarget. The table therefore holds every
                // attendance row of the view.
                if ( !string.IsNullOrEmpty( category ) )
                {
                    DbGeneric.ResponseTarget target = null;
                    // The rule is chosen by category and by the attendance's position within its
                    // incident. The second, third and later attendances can therefore have
                    // different targets.
                    if ( ModellerUtilities.FindResponseTarget( rules, category, position, ref target ) )
                    {
                        // Relative targets measure from the time of the attendance at
                        // PrecedingAbsolutePosition in the same incident. If that attendance is
                        // not found, the absolute minutes computed above are kept.
                        if ( target.IsRelative )
                        {
                            DateTime precedingTime = DateTime.MinValue;
                            if ( ModellerUtilities.Database.GetInAttendanceDateTime( filterSortedView, (int)incidentNo, target.PrecedingAbsolutePosition, out precedingTime ) )
                            {
                                responseMinutes = ( Convert.ToDateTime( table.Rows[rowNo][EmbeddedStringLoader.GetString( 942372217 )] ).ToOADate() - precedingTime.ToOADate() ) * 24d * 60d;
                            }
                        }
                        // A failed save marks the batch unsaved and leaves the loop. stored stays
                        // false, but the break skips the fallback save below.
                        if ( !ModellerUtilities.SaveAttendanceResponse( attendanceTable, incidentNo, position, target, responseMinutes, vehicle,
                            Convert.ToDateTime( table.Rows[rowNo][EmbeddedStringLoader.GetString( 942372116 )] ),
                            Convert.ToDateTime( table.Rows[rowNo][EmbeddedStringLoader.GetString( 942372123 )] ),
                            Convert.ToDateTime( table.Rows[rowNo][EmbeddedStringLoader.GetString( 942372150 )] ),
                            Convert.ToString( table.Rows[rowNo][EmbeddedStringLoader.GetString( 942372545 )] ),
                            Convert.ToDateTime( table.Rows[rowNo][EmbeddedStringLoader.GetString( 942372217 )] ) ) )
                        {
                            saved = false;
                            break;
                        }
                        stored = true;
                    }
                }

                // Fallback save with a default target for rows without a category or without a
                // matching rule. A failure here also ends the loop.
                if ( !stored && !ModellerUtilities.SaveAttendanceResponse( attendanceTable, incidentNo, position, new DbGeneric.ResponseTarget(), responseMinutes, vehicle,
                    Convert.ToDateTime( table.Rows[rowNo][EmbeddedStringLoader.GetString( 942372116 )] ),
                    Convert.ToDateTime( table.Rows[rowNo][EmbeddedStringLoader.GetString( 942372123 )] ),
                    Convert.ToDateTime( table.Rows[rowNo][EmbeddedStringLoader.GetString( 942372150 )] ),
                    Convert.ToString( table.Rows[rowNo][EmbeddedStringLoader.GetString( 942372545 )] ),
                    Convert.ToDateTime( table.Rows[rowNo][EmbeddedStringLoader.GetString( 942372217 )] ) ) )
                {
                    saved = false;
                    break;
                }
            }

            // The rest of the method runs whether the batch committed or rolled back. After a
            // rollback, the statistics below read whatever the table then holds.
            if ( saved )
            {
                ModellerUtilities.Database.TransactionCommit();
            }
            else
            {
                ModellerUtilities.ShowMessage( ModellerUtilities.Database.ExceptionMessage, MessageBoxButtons.OK, MessageBoxIcon.Exclamation );
                ModellerUtilities.Database.TransactionRollBack();
            }

            // The limit is applied after commit, so it works on saved rows.
            if ( limitResults )
            {
                ModellerUtilities.Database.LimitAttendanceResults( attendanceTable, olderThanEnabled, olderThan );
            }

            // Vehicle and base details are added to the table after saving. The grouping queries
            // below then run against the enriched rows.
            ModellerUtilities.Database.AddVehicleAndBaseInfo( ModellerUtilities.ScratchText, attendanceTable );

            // Container grouping is off by default. When it is on, the container list and field
            // names come from the profile.
            bool groupByContainer = CultureInfo.CurrentCulture.CompareInfo.Compare( DesktopBridge.GetProfileString( _desktop, EmbeddedStringLoader.GetString( 942361549 ), EmbeddedStringLoader.GetString( 942360668 ) ), EmbeddedStringLoader.GetString( 942360601 ), CompareOptions.IgnoreCase | CompareOptions.IgnoreKanaType | CompareOptions.IgnoreWidth ) == 0;
            string containerList = string.Empty;
            string containerField = string.Empty;
            if ( groupByContainer )
            {
                containerList = DesktopBridge.GetProfileString( _desktop, EmbeddedStringLoader.GetString( 942361474 ), string.Empty );
                containerField = DesktopBridge.GetProfileString( _desktop, EmbeddedStringLoader.GetString( 942361415 ), string.Empty );
                // The join runs only when both names are set and the desktop has a list by that
                // name. The container block further down runs whenever the flag is on, whether or
                // not the join happened.
                if ( !string.IsNullOrEmpty( containerField ) && !string.IsNullOrEmpty( containerList ) && DesktopBridge.FindListItemIndex( _desktop, containerList, false ) != -1 )
                {
                    ModellerUtilities.Database.AddContainerByJoinInfo( _desktop, attendanceTable, EmbeddedStringLoader.GetString( 942380764 ), EmbeddedStringLoader.GetString( 942391567 ), containerList, containerField );
                }
            }

            // The overlay reads attendanceTable, so it has to be built before the table is dropped
            // at the end.
            if ( CultureInfo.CurrentCulture.CompareInfo.Compare( DesktopBridge.GetProfileString( _desktop, EmbeddedStringLoader.GetString( 942360729 ), EmbeddedStringLoader.GetString( 942360668 ) ), EmbeddedStringLoader.GetString( 942360601 ), CompareOptions.IgnoreCase | CompareOptions.IgnoreKanaType | CompareOptions.IgnoreWidth ) == 0 )
            {
                createComplianceOverlay( attendanceTable );
            }

            // The view was needed only by the loop and by GetInAttendanceDateTime. The list
            // statistics read attendanceTable.
            ModellerUtilities.Database.DropView( filterSortedView );

            // Setup the listview
            setupComplianceColumns( resultsList, EmbeddedStringLoader.GetString( 942363840 ) );

            // These receive the out values of XCountRecordsEx for each row in turn. median is
            // computed separately from the row's count.
            double average = 0d;
            double deviation = 0d;
            double minimum = 0d;
            double maximum = 0d;
            double median = 0d;

            // <All>
            if ( CultureInfo.CurrentCulture.CompareInfo.Compare( DesktopBridge.GetProfileString( _desktop, EmbeddedStringLoader.GetString( 942360677 ), EmbeddedStringLoader.GetString( 942360601 ) ), EmbeddedStringLoader.GetString( 942360601 ), CompareOptions.IgnoreCase | CompareOptions.IgnoreKanaType | CompareOptions.IgnoreWidth ) == 0 )
            {
                // One row per rule: label, category, position, weight (prefixed when relative),
                // count, met count, and then the statistics added by addStatistics.
                foreach ( ModellerUtilities.ResponseRule rule in rules )
                {
                    ListViewItem lstvItem = new ListViewItem();
                    lstvItem.Text = EmbeddedStringLoader.GetString( 942392560 );
                    lstvItem.SubItems.Add( rule.Category );
                    lstvItem.SubItems.Add( rule.Position.ToString() );
                    // A relative rule's weight is shown behind a loaded prefix, so relative and
                    // absolute targets can be told apart in the list.
                    if ( rule.IsRelative )
                    {
                        lstvItem.SubItems.Add( EmbeddedStringLoader.GetString( 942363166 ) + rule.Weight.ToString() );
                    }
                    else
                    {
                        lstvItem.SubItems.Add( rule.Weight.ToString() );
                    }

                    // The filter is the rule's category and position placed between loaded
                    // fragments. XCountRecordsEx returns the row count and fills the average,
                    // deviation, minimum and maximum.
                    string filter = EmbeddedStringLoader.GetString( 942380776 ) + rule.Category + EmbeddedStringLoader.GetString( 942380673 ) + rule.Position.ToString();
                    int count = ModellerUtilities.Database.XCountRecordsEx( attendanceTable, EmbeddedStringLoader.GetString( 942380709 ), filter, out average, out deviation, out minimum, out maximum );
                    // XGetMedian takes the count already obtained, so it does not recount the
                    // rows.
                    median = ModellerUtilities.Database.XGetMedian( attendanceTable, EmbeddedStringLoader.GetString( 942380709 ), filter, count );
                    lstvItem.SubItems.Add( count.ToString() );

                    // The met count comes from a full query string: the table name followed by the
                    // rule's criteria and a loaded fragment for met rows.
                    int metCount = ModellerUtilities.Database.XCountRecords( attendanceTable + EmbeddedStringLoader.GetString( 942380722 ) + rule.Category + EmbeddedStringLoader.GetString( 942380673 ) + rule.Position.ToString() + EmbeddedStringLoader.GetString( 942380626 ) );
                    lstvItem.SubItems.Add( metCount.ToString() );

                    // Percent met. For example, 45 met out of 60 gives 75. A zero count leaves
                    // percent at 0 and avoids dividing by zero.
                    double percent = 0d;
                    if ( count != 0 )
                    {
                        percent = (double)metCount / (double)count * 100d;
                    }
                    // addStatistics adds nothing when the count is 0, so such rows end at the met
                    // column.
                    addStatistics( lstvItem, count, percent, average, deviation, minimum, maximum, median );
                    resultsList.Items.Add( lstvItem );
                }

                // The total row gives the table's count under a loaded filter and only fills
                // columns up to the count.
                int totalCount = ModellerUtilities.Database.XCountRecords( attendanceTable + EmbeddedStringLoader.GetString( 942380548 ) );
                ListViewItem totalItem = new ListViewItem();
                totalItem.Text = EmbeddedStringLoader.GetString( 942392560 );
                totalItem.SubItems.Add( ModellerUtilities.ChartCaption );
                totalItem.SubItems.Add( string.Empty );
                totalItem.SubItems.Add( string.Empty );
                totalItem.SubItems.Add( totalCount.ToString() );
                resultsList.Items.Add( totalItem );
            }

            // Group by incident type
            if ( CultureInfo.CurrentCulture.CompareInfo.Compare( DesktopBridge.GetProfileString( _desktop, EmbeddedStringLoader.GetString( 942360611 ), EmbeddedStringLoader.GetString( 942360668 ) ), EmbeddedStringLoader.GetString( 942360601 ), CompareOptions.IgnoreCase | CompareOptions.IgnoreKanaType | CompareOptions.IgnoreWidth ) == 0 )
            {
                // Each incident type gets a blank separator row, then one row per rule, then a
                // type total row.
                List<string> incidentTypeList = new List<string>();
                fillIncidentTypeList( attendanceTable, incidentTypeList );
                foreach ( string incidentType in incidentTypeList )
                {
                    ListViewItem blankItem = new ListViewItem();
                    blankItem.Text = string.Empty;
                    resultsList.Items.Add( blankItem );

                    // Before the value is embedded in a filter, each occurrence of one loaded
                    // string is replaced with another. The filter then closes with that first
                    // string. Group, life-risk and container values are treated the same way.
                    string quotedType = incidentType.Replace( EmbeddedStringLoader.GetString( 942360100 ), EmbeddedStringLoader.GetString( 942360108 ) );
                    foreach ( ModellerUtilities.ResponseRule rule in rules )
                    {
                        ListViewItem lstvItem = new ListViewItem();
                        lstvItem.Text = incidentType;
                        lstvItem.SubItems.Add( rule.Category );
                        lstvItem.SubItems.Add( rule.Position.ToString() );
                        if ( rule.IsRelative )
                        {
                            lstvItem.SubItems.Add( EmbeddedStringLoader.GetString( 942363166 ) + rule.Weight.ToString() );
                        }
                        else
                        {
                            lstvItem.SubItems.Add( rule.Weight.ToString() );
                        }

                        // The type filter adds the escaped type behind a loaded fragment to the
                        // rule's category-and-position filter.
                        string filter = EmbeddedStringLoader.GetString( 942380776 ) + rule.Category + EmbeddedStringLoader.GetString( 942380673 ) + rule.Position.ToString() + EmbeddedStringLoader.GetString( 942380578 ) + quotedType + EmbeddedStringLoader.GetString( 942360100 );
                        int count = ModellerUtilities.Database.XCountRecordsEx( attendanceTable, EmbeddedStringLoader.GetString( 942380709 ), filter, out average, out deviation, out minimum, out maximum );
                        median = ModellerUtilities.Database.XGetMedian( attendanceTable, EmbeddedStringLoader.GetString( 942380709 ), filter, count );
                        lstvItem.SubItems.Add( count.ToString() );

                        int metCount = ModellerUtilities.Database.XCountRecords( attendanceTable + EmbeddedStringLoader.GetString( 942380722 ) + rule.Category + EmbeddedStringLoader.GetString( 942380673 ) + rule.Position.ToString() + EmbeddedStringLoader.GetString( 942380607 ) + quotedType + EmbeddedStringLoader.GetString( 942360100 ) );
                        lstvItem.SubItems.Add( metCount.ToString() );

                        double percent = 0d;
                        if ( count != 0 )
                        {
                            percent = (double)metCount / (double)count * 100d;
                        }
                        addStatistics( lstvItem, count, percent, average, deviation, minimum, maximum, median );
                        resultsList.Items.Add( lstvItem );
                    }

                    // The type total counts all rows of that type, whatever the rule.
                    int typeTotal = ModellerUtilities.Database.XCountRecords( attendanceTable + EmbeddedStringLoader.GetString( 942381047 ) + quotedType + EmbeddedStringLoader.GetString( 942360100 ) );
                    ListViewItem totalItem = new ListViewItem();
                    totalItem.Text = incidentType;
                    totalItem.SubItems.Add( ModellerUtilities.ChartCaption );
                    totalItem.SubItems.Add( string.Empty );
                    totalItem.SubItems.Add( string.Empty );
                    totalItem.SubItems.Add( typeTotal.ToString() );
                    resultsList.Items.Add( totalItem );
                }
            }

            // Group by incident group
            if ( CultureInfo.CurrentCulture.CompareInfo.Compare( DesktopBridge.GetProfileString( _desktop, EmbeddedStringLoader.GetString( 942361063 ), EmbeddedStringLoader.GetString( 942360668 ) ), EmbeddedStringLoader.GetString( 942360601 ), CompareOptions.IgnoreCase | CompareOptions.IgnoreKanaType | CompareOptions.IgnoreWidth ) == 0 )
            {
                List<string> incidentGroupList = new List<string>();
                fillIncidentGroupList( attendanceTable, incidentGroupList );
                foreach ( string incidentGroup in incidentGroupList )
                {
                    ListViewItem blankItem = new ListViewItem();
                    blankItem.Text = string.Empty;
                    resultsList.Items.Add( blankItem );

                    string quotedGroup = incidentGroup.Replace( EmbeddedStringLoader.GetString( 942360100 ), EmbeddedStringLoader.GetString( 942360108 ) );
                    foreach ( ModellerUtilities.ResponseRule rule in rules )
                    {
                        ListViewItem lstvItem = new ListViewItem();
                        lstvItem.Text = incidentGroup;
                        lstvItem.SubItems.Add( rule.Category );
                        lstvItem.SubItems.Add( rule.Position.ToString() );
                        if ( rule.IsRelative )
                        {
                            lstvItem.SubItems.Add( EmbeddedStringLoader.GetString( 942363166 ) + rule.Weight.ToString() );
                        }
                        else
                        {
                            lstvItem.SubItems.Add( rule.Weight.ToString() );
                        }

                        string filter = EmbeddedStringLoader.GetString( 942380776 ) + rule.Category + EmbeddedStringLoader.GetString( 942380673 ) + rule.Position.ToString() + EmbeddedStringLoader.GetString( 942380963 ) + quotedGroup + EmbeddedStringLoader.GetString( 942360100 );
                        int count = ModellerUtilities.Database.XCountRecordsEx( attendanceTable, EmbeddedStringLoader.GetString( 942380709 ), filter, out average, out deviation, out minimum, out maximum );
                        median = ModellerUtilities.Database.XGetMedian( attendanceTable, EmbeddedStringLoader.GetString( 942380709 ), filter, count );
                        lstvItem.SubItems.Add( count.ToString() );

                        int metCount = ModellerUtilities.Database.XCountRecords( attendanceTable + EmbeddedStringLoader.GetString( 942380722 ) + rule.Category + EmbeddedStringLoader.GetString( 942380673 ) + rule.Position.ToString() + EmbeddedStringLoader.GetString( 942380870 ) + quotedGroup + EmbeddedStringLoader.GetString( 942360100 ) );
                        lstvItem.SubItems.Add( metCount.ToString() );

                        double percent = 0d;
                        if ( count != 0 )
                        {
                            percent = (double)metCount / (double)count * 100d;
                        }
                        addStatistics( lstvItem, count, percent, average, deviation, minimum, maximum, median );
                        resultsList.Items.Add( lstvItem );
                    }

                    int groupTotal = ModellerUtilities.Database.XCountRecords( attendanceTable + EmbeddedStringLoader.GetString( 942380804 ) + quotedGroup + EmbeddedStringLoader.GetString( 942360100 ) );
                    ListViewItem totalItem = new ListViewItem();
                    totalItem.Text = incidentGroup;
                    totalItem.SubItems.Add( ModellerUtilities.ChartCaption );
                    totalItem.SubItems.Add( string.Empty );
                    totalItem.SubItems.Add( string.Empty );
                    totalItem.SubItems.Add( groupTotal.ToString() );
                    resultsList.Items.Add( totalItem );
                }
            }

            // Group by life risk category
            if ( CultureInfo.CurrentCulture.CompareInfo.Compare( DesktopBridge.GetProfileString( _desktop, EmbeddedStringLoader.GetString( 942360992 ), EmbeddedStringLoader.GetString( 942360668 ) ), EmbeddedStringLoader.GetString( 942360601 ), CompareOptions.IgnoreCase | CompareOptions.IgnoreKanaType | CompareOptions.IgnoreWidth ) == 0 )
            {
                // Life-risk categories are rewritten in the table before the grouping values are
                // read, but only when ScratchText had the prefix.
                if ( updateCategories )
                {
                    updateLifeRiskCategories( attendanceTable );
                }
                List<string> lifeRiskCategoryList = new List<string>();
                fillLifeRiskCategoryList( attendanceTable, lifeRiskCategoryList );
                foreach ( string lifeRiskCategory in lifeRiskCategoryList )
                {
                    ListViewItem blankItem = new ListViewItem();
                    blankItem.Text = string.Empty;
                    resultsList.Items.Add( blankItem );

                    // These add up the per-rule counts and met counts for this category, for the
                    // summary row after the total row.
                    int totalCount = 0;
                    int totalMet = 0;
                    string quotedCategory = lifeRiskCategory.Replace( EmbeddedStringLoader.GetString( 942360100 ), EmbeddedStringLoader.GetString( 942360108 ) );
                    foreach ( ModellerUtilities.ResponseRule rule in rules )
                    {
                        ListViewItem lstvItem = new ListViewItem();
                        lstvItem.Text = lifeRiskCategory;
                        lstvItem.SubItems.Add( rule.Category );
                        lstvItem.SubItems.Add( rule.Position.ToString() );
                        if ( rule.IsRelative )
                        {
                            lstvItem.SubItems.Add( EmbeddedStringLoader.GetString( 942363166 ) + rule.Weight.ToString() );
                        }
                        else
                        {
                            lstvItem.SubItems.Add( rule.Weight.ToString() );
                        }

                        string filter = EmbeddedStringLoader.GetString( 942380776 ) + rule.Category + EmbeddedStringLoader.GetString( 942380673 ) + rule.Position.ToString() + EmbeddedStringLoader.GetString( 942380862 ) + quotedCategory + EmbeddedStringLoader.GetString( 942360100 );
                        int count = ModellerUtilities.Database.XCountRecordsEx( attendanceTable, EmbeddedStringLoader.GetString( 942380709 ), filter, out average, out deviation, out minimum, out maximum );
                        median = ModellerUtilities.Database.XGetMedian( attendanceTable, EmbeddedStringLoader.GetString( 942380709 ), filter, count );
                        totalCount += count;
                        lstvItem.SubItems.Add( count.ToString() );

                        int metCount = ModellerUtilities.Database.XCountRecords( attendanceTable + EmbeddedStringLoader.GetString( 942380722 ) + rule.Category + EmbeddedStringLoader.GetString( 942380673 ) + rule.Position.ToString() + EmbeddedStringLoader.GetString( 942385366 ) + quotedCategory + EmbeddedStringLoader.GetString( 942360100 ) );
                        totalMet += metCount;
                        lstvItem.SubItems.Add( metCount.ToString() );

                        double percent = 0d;
                        if ( count != 0 )
                        {
                            percent = (double)metCount / (double)count * 100d;
                        }
                        addStatistics( lstvItem, count, percent, average, deviation, minimum, maximum, median );
                        resultsList.Items.Add( lstvItem );
                    }

                    // The total row's count comes from a direct query on the category alone,
                    // separate from the summed per-rule counts.
                    int categoryTotal = ModellerUtilities.Database.XCountRecords( attendanceTable + EmbeddedStringLoader.GetString( 942385289 ) + quotedCategory + EmbeddedStringLoader.GetString( 942360100 ) );
                    // The summary row's total is the sum of the per-rule counts from the loop.
                    ListViewItem totalItem = new ListViewItem();
                    totalItem.Text = lifeRiskCategory;
                    totalItem.SubItems.Add( ModellerUtilities.ChartCaption );
                    totalItem.SubItems.Add( string.Empty );
                    totalItem.SubItems.Add( string.Empty );
                    totalItem.SubItems.Add( categoryTotal.ToString() );
                    resultsList.Items.Add( totalItem );

                    // The summary row carries the summed counts and met counts and a final empty
                    // cell, with no statistics.
                    ListViewItem summaryItem = new ListViewItem();
                    summaryItem.Text = lifeRiskCategory;
                    summaryItem.SubItems.Add( EmbeddedStringLoader.GetString( 942385216 ) );
                    summaryItem.SubItems.Add( string.Empty );
                    summaryItem.SubItems.Add( string.Empty );
                    summaryItem.SubItems.Add( totalCount.ToString() );
                    summaryItem.SubItems.Add( totalMet.ToString() );
                    summaryItem.SubItems.Add( string.Empty );
                    resultsList.Items.Add( summaryItem );
                }
            }

            // Group by container
            if ( groupByContainer )
            {
                // The empty string appended at the end adds a block for rows without a container.
                // That block uses its own label and filter fragment.
                List<string> containers = ModellerUtilities.GetColumnValues( DbSelect.ContainerNames, attendanceTable, null, false, 0 );
                containers.Add( string.Empty );
                foreach ( string container in containers )
                {
                    ListViewItem blankItem = new ListViewItem();
                    blankItem.Text = string.Empty;
                    resultsList.Items.Add( blankItem );

                    string quotedContainer = container.Replace( EmbeddedStringLoader.GetString( 942360100 ), EmbeddedStringLoader.GetString( 942360108 ) );
                    foreach ( ModellerUtilities.ResponseRule rule in rules )
                    {
                        ListViewItem lstvItem = new ListViewItem();
                        // The label is a loaded prefix plus the container name. The empty entry
                        // uses a fixed loaded label instead.
                        lstvItem.Text = EmbeddedStringLoader.GetString( 942385238 ) + container;
                        if ( string.IsNullOrEmpty( container ) )
                        {
                            lstvItem.Text = EmbeddedStringLoader.GetString( 942385254 );
                        }
                        lstvItem.SubItems.Add( rule.Category );
                        lstvItem.SubItems.Add( rule.Position.ToString() );
                        if ( rule.IsRelative )
                        {
                            lstvItem.SubItems.Add( EmbeddedStringLoader.GetString( 942363166 ) + rule.Weight.ToString() );
                        }
                        else
                        {
                            lstvItem.SubItems.Add( rule.Weight.ToString() );
                        }

                        string filter = EmbeddedStringLoader.GetString( 942380776 ) + rule.Category + EmbeddedStringLoader.GetString( 942380673 ) + rule.Position.ToString() + EmbeddedStringLoader.GetString( 942385159 ) + quotedContainer + EmbeddedStringLoader.GetString( 942360100 );
                        // For the empty entry, the filter swaps the container comparison for a
                        // loaded fragment.
                        if ( string.IsNullOrEmpty( container ) )
                        {
                            filter = EmbeddedStringLoader.GetString( 942380776 ) + rule.Category + EmbeddedStringLoader.GetString( 942380673 ) + rule.Position.ToString() + EmbeddedStringLoader.GetString( 942385182 );
                        }
                        int count = ModellerUtilities.Database.XCountRecordsEx( attendanceTable, EmbeddedStringLoader.GetString( 942380709 ), filter, out average, out deviation, out minimum, out maximum );
                        median = ModellerUtilities.Database.XGetMedian( attendanceTable, EmbeddedStringLoader.GetString( 942380709 ), filter, count );
                        lstvItem.SubItems.Add( count.ToString() );

                        int metCount = ModellerUtilities.Database.XCountRecords( attendanceTable + EmbeddedStringLoader.GetString( 942380722 ) + rule.Category + EmbeddedStringLoader.GetString( 942380673 ) + rule.Position.ToString() + EmbeddedStringLoader.GetString( 942385202 ) + quotedContainer + EmbeddedStringLoader.GetString( 942360100 ) );
                        lstvItem.SubItems.Add( metCount.ToString() );

                        double percent = 0d;
                        if ( count != 0 )
                        {
                            percent = (double)metCount / (double)count * 100d;
                        }
                        addStatistics( lstvItem, count, percent, average, deviation, minimum, maximum, median );
                        resultsList.Items.Add( lstvItem );
                    }

                    ListViewItem totalItem = new ListViewItem();
                    int containerTotal = 0;
                    // The empty container's total uses its own query fragment and the same fixed
                    // label.
                    if ( string.IsNullOrEmpty( container ) )
                    {
                        containerTotal = ModellerUtilities.Database.XCountRecords( attendanceTable + EmbeddedStringLoader.GetString( 942385652 ) );
                        totalItem.Text = EmbeddedStringLoader.GetString( 942385254 );
                    }
                    else
                    {
                        containerTotal = ModellerUtilities.Database.XCountRecords( attendanceTable + EmbeddedStringLoader.GetString( 942385583 ) + quotedContainer + EmbeddedStringLoader.GetString( 942360100 ) );
                        totalItem.Text = EmbeddedStringLoader.GetString( 942385238 ) + container;
                    }
                    totalItem.SubItems.Add( ModellerUtilities.ChartCaption );
                    totalItem.SubItems.Add( string.Empty );
                    totalItem.SubItems.Add( string.Empty );
                    totalItem.SubItems.Add( containerTotal.ToString() );
                    resultsList.Items.Add( totalItem );
                }
            }

            // The table is dropped only after every block has queried it. The list keeps the
            // computed text.
            ModellerUtilities.Database.DropTable( attendanceTable );
            Cursor.Current = Cursors.Default;
        }

        /// <summary>
        /// Builds a map overlay from a view over the attendance table. Two property-filter scans
        /// stamp a result value on the matching items; the second scan also sets an integer to 1.
        /// After that, an attribute is stripped, a schema column removed, the result theme created
        /// and inserted, a scale set, and optional hot-spot themes added.
        /// </summary>
        private void createComplianceOverlay( String attendanceTable )
        {
            // The view's name is read from CreatedTableOrView right after CreateView, before any
            // other call can overwrite that shared property.
            ModellerUtilities.Database.CreateView( ViewType.ComplianceOverlay, string.Empty, attendanceTable );
            string overlayView = ModellerUtilities.Database.CreatedTableOrView;
            // The last argument passes ChartScale through to AddOverlay. The scale is set again
            // explicitly further down.
            int overlay = ModellerUtilities.Database.AddOverlay( _desktop, overlayView, EmbeddedStringLoader.GetString( 942385509 ), ModellerUtilities.DefaultSheetName, ModellerUtilities.ChartScale, true );
            ModellerUtilities.SetupOverlayFormula( _desktop, overlay, EmbeddedStringLoader.GetString( 942385509 ) );
            // List formulas are cleared after the overlay formula is set up, so only the overlay
            // formula stays.
            ModellerUtilities.ClearListFormulas( _desktop, overlay, ModellerUtilities.Database );

            // First pass: items that match the first filter get a loaded result value in a list
            // attribute. The list is cleared after stamping so the second pass starts empty.
            DesktopBridge.TryCreatePropertyFilter( _desktop, EmbeddedStringLoader.GetString( 942385415 ), EmbeddedStringLoader.GetString( 942385432 ) );
            // ScanOverlay returns how many items matched. Stamping happens only when it is above
            // 0.
            if ( DesktopBridge.ScanOverlay( _desktop, EmbeddedStringLoader.GetString( 942385455 ), overlay, EmbeddedStringLoader.GetString( 942385415 ), string.Empty ) > 0 )
            {
                DesktopBridge.SetListString( _desktop, EmbeddedStringLoader.GetString( 942385455 ), EmbeddedStringLoader.GetString( 942372658 ), EmbeddedStringLoader.GetString( 942385470 ) );
                DesktopBridge.ClearList( _desktop, EmbeddedStringLoader.GetString( 942385455 ) );
            }

            // Second pass with a different filter. It stamps the other result value and sets a
            // second attribute to 1.
            DesktopBridge.TryCreatePropertyFilter( _desktop, EmbeddedStringLoader.GetString( 942385415 ), EmbeddedStringLoader.GetString( 942385857 ) );
            if ( DesktopBridge.ScanOverlay( _desktop, EmbeddedStringLoader.GetString( 942385455 ), overlay, EmbeddedStringLoader.GetString( 942385415 ), string.Empty ) > 0 )
            {
                DesktopBridge.SetListString( _desktop, EmbeddedStringLoader.GetString( 942385455 ), EmbeddedStringLoader.GetString( 942372658 ), EmbeddedStringLoader.GetString( 942385879 ) );
                DesktopBridge.SetListInt( _desktop, EmbeddedStringLoader.GetString( 942385455 ), EmbeddedStringLoader.GetString( 942385882 ), 1 );
                DesktopBridge.ClearList( _desktop, EmbeddedStringLoader.GetString( 942385455 ) );
            }

            // The overlay already holds its data, so the view can be dropped here.
            ModellerUtilities.Database.DropView( overlayView );

            // A scan with no filter puts every item in the list so one attribute can be removed
            // from all of them.
            DesktopBridge.ScanOverlay( _desktop, EmbeddedStringLoader.GetString( 942385455 ), overlay, string.Empty, string.Empty );
            DesktopBridge.RemoveListAttribute( _desktop, EmbeddedStringLoader.GetString( 942385455 ), EmbeddedStringLoader.GetString( 942385896 ) );
            DesktopBridge.ClearList( _desktop, EmbeddedStringLoader.GetString( 942385455 ) );

            // Removes the schema column whose name equals the value stamped in the first pass.
            removeSchemaColumn( overlay, EmbeddedStringLoader.GetString( 942385470 ) );
            // createResultTheme keys its two entries on the two stamped values. It must be stored
            // before InsertOverlayTheme names it.
            createResultTheme();

            // A ChartScale of 0.001 or less in magnitude counts as unset, and −0.5 is used
            // instead.
            if ( Math.Abs( ModellerUtilities.ChartScale ) > 0.001 )
            {
                DesktopBridge.SafeSetFloat( _desktop, 5, overlay, EmbeddedStringLoader.GetString( 942407677 ), ModellerUtilities.ChartScale );
            }
            else
            {
                DesktopBridge.SafeSetFloat( _desktop, 5, overlay, EmbeddedStringLoader.GetString( 942407677 ), -0.5 );
            }
            // The result theme goes into slot 0 of the overlay.
            DesktopBridge.InsertOverlayTheme( _desktop, overlay, EmbeddedStringLoader.GetString( 942385916 ), 0 );

            // Hot-spot themes for each result are each behind their own profile flag, off by
            // default. The missed flag decides which filter createHotSpotTheme uses.
            if ( CultureInfo.CurrentCulture.CompareInfo.Compare( DesktopBridge.GetProfileString( _desktop, EmbeddedStringLoader.GetString( 942360934 ), EmbeddedStringLoader.GetString( 942360668 ) ), EmbeddedStringLoader.GetString( 942360601 ), CompareOptions.IgnoreCase | CompareOptions.IgnoreKanaType | CompareOptions.IgnoreWidth ) == 0 )
            {
                createHotSpotTheme( overlay, false );
            }
            if ( CultureInfo.CurrentCulture.CompareInfo.Compare( DesktopBridge.GetProfileString( _desktop, EmbeddedStringLoader.GetString( 942360868 ), EmbeddedStringLoader.GetString( 942360668 ) ), EmbeddedStringLoader.GetString( 942360601 ), CompareOptions.IgnoreCase | CompareOptions.IgnoreKanaType | CompareOptions.IgnoreWidth ) == 0 )
            {
                createHotSpotTheme( overlay, true );
            }
        }

        #endregion Compliance

        #region Response Target

        /// <summary>
        /// Same pipeline as displayComplianceResults, with three differences: rules and their
        /// lookup are keyed on the row's incident-type column, list rows come from the
        /// ResponseCategories table rather than the rule list, and elapsed time can be shown at the
        /// end.
        /// </summary>
        private void displayResponseTargetResults()
        {
            bool limitResults = CultureInfo.CurrentCulture.CompareInfo.Compare( DesktopBridge.GetProfileString( _desktop, EmbeddedStringLoader.GetString( 942361349 ), EmbeddedStringLoader.GetString( 942360668 ) ), EmbeddedStringLoader.GetString( 942360601 ), CompareOptions.IgnoreCase | CompareOptions.IgnoreKanaType | CompareOptions.IgnoreWidth ) == 0;
            bool olderThanEnabled = Convert.ToInt32( DesktopBridge.GetProfileString( _desktop, EmbeddedStringLoader.GetString( 942361401 ), EmbeddedStringLoader.GetString( 942361735 ) ) ) == 0;
            int olderThan = Convert.ToInt32( DesktopBridge.GetProfileString( _desktop, EmbeddedStringLoader.GetString( 942361743 ), EmbeddedStringLoader.GetString( 942361672 ) ) );
            bool updateCategories = false;

            String selectBy = ModellerUtilities.ScratchText;
            if ( CultureInfo.CurrentCulture.CompareInfo.Compare( selectBy.Substring( 0, 6 ).ToUpper(), EmbeddedStringLoader.GetString( 942372264 ), CompareOptions.IgnoreCase | CompareOptions.IgnoreKanaType | CompareOptions.IgnoreWidth ) == 0 )
            {
                updateCategories = true;
            }

            List<ModellerUtilities.ResponseRule> rules = new List<ModellerUtilities.ResponseRule>();
            if ( !ModellerUtilities.LoadResponseRules( rules, EmbeddedStringLoader.GetString( 942372162 ) ) )
            {
                return;
            }

            // The category lookup table maps incident types to response categories. It is used
            // only to decide whether a row gets a rule lookup.
            ArrayList responseCategories = new ArrayList();
            ModellerUtilities.LoadResponseCategories( responseCategories );

            String filterSortedView = ModellerUtilities.Database.CreateFilteredView( _desktop, selectBy, true, string.Empty );
            if ( String.IsNullOrEmpty( filterSortedView ) )
            {
                return;
            }

            if ( !ModellerUtilities.Database.CreateTable( null, TableType.Attendance, string.Empty, string.Empty ) )
            {
                return;
            }
            String attendanceTable = ModellerUtilities.Database.CreatedTableOrView;

            // The stopwatch times the whole pipeline from table creation to list completion, and
            // the time is reported only when UseDateLabels is set.
            Stopwatch sw = Stopwatch.StartNew();

            Cursor.Current = Cursors.WaitCursor;

            long lastId = -1L;
            int position = 0;
            bool saved = true;
            ModellerUtilities.Database.TransactionStart();
            DataTable table = ModellerUtilities.Database.GetData( DbSelect.AttendanceTimes, filterSortedView );
            for ( int rowNo = 0; rowNo <= table.Rows.Count - 1; rowNo++ )
            {
                long incidentNo = Convert.ToInt32( table.Rows[rowNo][EmbeddedStringLoader.GetString( 942363009 )] );
                if ( incidentNo != lastId )
                {
                    position = 0;
                    lastId = incidentNo;
                }
                position++;

                double responseMinutes = ( Convert.ToDateTime( table.Rows[rowNo][EmbeddedStringLoader.GetString( 942372217 )] ).ToOADate() -
                    Convert.ToDateTime( table.Rows[rowNo][EmbeddedStringLoader.GetString( 942372116 )] ).ToOADate() ) * 24d * 60d;
                // An empty mapped category sends the row straight to the default-target save.
                string responseCategory = ModellerUtilities.LookupResponseValue( responseCategories, Convert.ToString( table.Rows[rowNo][EmbeddedStringLoader.GetString( 942374433 )] ) );
                string vehicle = Convert.ToString( table.Rows[rowNo][EmbeddedStringLoader.GetString( 942364133 )] );
                bool stored = false;

                if ( !string.IsNullOrEmpty( responseCategory ) )
                {
                    DbGeneric.ResponseTarget target = null;
                    // FindResponseTarget receives the raw incident-type value, not the mapped
                    // category. Rules must therefore be keyed by incident type.
                    if ( ModellerUtilities.FindResponseTarget( rules, Convert.ToString( table.Rows[rowNo][EmbeddedStringLoader.GetString( 942374433 )] ), position, ref target ) )
                    {
                        if ( target.IsRelative )
                        {
                            DateTime precedingTime = DateTime.MinValue;
                            if ( ModellerUtilities.Database.GetInAttendanceDateTime( filterSortedView, (int)incidentNo, target.PrecedingAbsolutePosition, out precedingTime ) )
                            {
                                responseMinutes = ( Convert.ToDateTime( table.Rows[rowNo][EmbeddedStringLoader.GetString( 942372217 )] ).ToOADate() - precedingTime.ToOADate() ) * 24d * 60d;
                            }
                        }
                        if ( !ModellerUtilities.SaveAttendanceResponse( attendanceTable, incidentNo, position, target, responseMinutes, vehicle,
                            Convert.ToDateTime( table.Rows[rowNo][EmbeddedStringLoader.GetString( 942372116 )] ),
                            Convert.ToDateTime( table.Rows[rowNo][EmbeddedStringLoader.GetString( 942372123 )] ),
                            Convert.ToDateTime( table.Rows[rowNo][EmbeddedStringLoader.GetString( 942372150 )] ),
                            Convert.ToString( table.Rows[rowNo][EmbeddedStringLoader.GetString( 942372545 )] ),
                            Convert.ToDateTime( table.Rows[rowNo][EmbeddedStringLoader.GetString( 942372217 )] ) ) )
                        {
                            saved = false;
                            break;
                        }
                        stored = true;
                    }
                }

                if ( !stored && !ModellerUtilities.SaveAttendanceResponse( attendanceTable, incidentNo, position, new DbGeneric.ResponseTarget(), responseMinutes, vehicle,
                    Convert.ToDateTime( table.Rows[rowNo][EmbeddedStringLoader.GetString( 942372116 )] ),
                    Convert.ToDateTime( table.Rows[rowNo][EmbeddedStringLoader.GetString( 942372123 )] ),
                    Convert.ToDateTime( table.Rows[rowNo][EmbeddedStringLoader.GetString( 942372150 )] ),
                    Convert.ToString( table.Rows[rowNo][EmbeddedStringLoader.GetString( 942372545 )] ),
                    Convert.ToDateTime( table.Rows[rowNo][EmbeddedStringLoader.GetString( 942372217 )] ) ) )
                {
                    saved = false;
                    break;
                }
            }

            if ( saved )
            {
                ModellerUtilities.Database.TransactionCommit();
            }
            else
            {
                ModellerUtilities.ShowMessage( ModellerUtilities.Database.ExceptionMessage, MessageBoxButtons.OK, MessageBoxIcon.Exclamation );
                ModellerUtilities.Database.TransactionRollBack();
            }

            if ( limitResults )
            {
                ModellerUtilities.Database.LimitAttendanceResults( attendanceTable, olderThanEnabled, olderThan );
            }

            ModellerUtilities.Database.AddVehicleAndBaseInfo( ModellerUtilities.ScratchText, attendanceTable );

            bool groupByContainer = CultureInfo.CurrentCulture.CompareInfo.Compare( DesktopBridge.GetProfileString( _desktop, EmbeddedStringLoader.GetString( 942361549 ), EmbeddedStringLoader.GetString( 942360668 ) ), EmbeddedStringLoader.GetString( 942360601 ), CompareOptions.IgnoreCase | CompareOptions.IgnoreKanaType | CompareOptions.IgnoreWidth ) == 0;
            string containerList = string.Empty;
            string containerField = string.Empty;
            if ( groupByContainer )
            {
                containerList = DesktopBridge.GetProfileString( _desktop, EmbeddedStringLoader.GetString( 942361474 ), string.Empty );
                containerField = DesktopBridge.GetProfileString( _desktop, EmbeddedStringLoader.GetString( 942361415 ), string.Empty );
                if ( !string.IsNullOrEmpty( containerField ) && !string.IsNullOrEmpty( containerList ) && DesktopBridge.FindListItemIndex( _desktop, containerList, false ) != -1 )
                {
                    ModellerUtilities.Database.AddContainerByJoinInfo( _desktop, attendanceTable, EmbeddedStringLoader.GetString( 942380764 ), EmbeddedStringLoader.GetString( 942391567 ), containerList, containerField );
                }
            }

            if ( CultureInfo.CurrentCulture.CompareInfo.Compare( DesktopBridge.GetProfileString( _desktop, EmbeddedStringLoader.GetString( 942360729 ), EmbeddedStringLoader.GetString( 942360668 ) ), EmbeddedStringLoader.GetString( 942360601 ), CompareOptions.IgnoreCase | CompareOptions.IgnoreKanaType | CompareOptions.IgnoreWidth ) == 0 )
            {
                createComplianceOverlay( attendanceTable );
            }

            ModellerUtilities.Database.DropView( filterSortedView );

            // Setup the listview
            setupComplianceColumns( resultsList, EmbeddedStringLoader.GetString( 942385823 ) );

            // Each block lists one row per category record. describeCategory builds the target
            // text from the record's columns.
            DataTable categories = ModellerUtilities.Database.GetData( DbSelect.ResponseCategories );
            double average = 0d;
            double deviation = 0d;
            double minimum = 0d;
            double maximum = 0d;
            double median = 0d;

            // <All>
            if ( CultureInfo.CurrentCulture.CompareInfo.Compare( DesktopBridge.GetProfileString( _desktop, EmbeddedStringLoader.GetString( 942360677 ), EmbeddedStringLoader.GetString( 942360601 ) ), EmbeddedStringLoader.GetString( 942360601 ), CompareOptions.IgnoreCase | CompareOptions.IgnoreKanaType | CompareOptions.IgnoreWidth ) == 0 )
            {
                // Same row layout as the compliance view, but category and position come from
                // columns of the category record.
                for ( int categoryNo = 0; categoryNo <= categories.Rows.Count - 1; categoryNo++ )
                {
                    DataRow categoryRow = categories.Rows[categoryNo];
                    ListViewItem lstvItem = new ListViewItem();
                    lstvItem.Text = EmbeddedStringLoader.GetString( 942392560 );
                    lstvItem.SubItems.Add( categoryRow[EmbeddedStringLoader.GetString( 942363190 )].ToString() );
                    lstvItem.SubItems.Add( categoryRow[EmbeddedStringLoader.GetString( 942351106 )].ToString() );
                    // The weight cell is described from the record and gets an 'R' prefix when the
                    // record marks it relative.
                    lstvItem.SubItems.Add( describeCategory( categoryRow ) );

                    string filter = EmbeddedStringLoader.GetString( 942380776 ) + categoryRow[EmbeddedStringLoader.GetString( 942363190 )].ToString() + EmbeddedStringLoader.GetString( 942380673 ) + Convert.ToString( categoryRow[EmbeddedStringLoader.GetString( 942351106 )] );
                    int count = ModellerUtilities.Database.XCountRecordsEx( attendanceTable, EmbeddedStringLoader.GetString( 942380709 ), filter, out average, out deviation, out minimum, out maximum );
                    median = ModellerUtilities.Database.XGetMedian( attendanceTable, EmbeddedStringLoader.GetString( 942380709 ), filter, count );
                    lstvItem.SubItems.Add( count.ToString() );

                    int metCount = ModellerUtilities.Database.XCountRecords( attendanceTable + EmbeddedStringLoader.GetString( 942380722 ) + categoryRow[EmbeddedStringLoader.GetString( 942363190 )].ToString() + EmbeddedStringLoader.GetString( 942380673 ) + categoryRow[EmbeddedStringLoader.GetString( 942351106 )].ToString() + EmbeddedStringLoader.GetString( 942380626 ) );
                    lstvItem.SubItems.Add( metCount.ToString() );

                    double percent = 0d;
                    if ( count != 0 )
                    {
                        percent = (double)metCount / (double)count * 100d;
                    }
                    addStatistics( lstvItem, count, percent, average, deviation, minimum, maximum, median );
                    resultsList.Items.Add( lstvItem );
                }

                // The total row uses a fixed loaded caption here, where the compliance view uses
                // ChartCaption.
                int totalCount = ModellerUtilities.Database.XCountRecords( attendanceTable + EmbeddedStringLoader.GetString( 942380548 ) );
                ListViewItem totalItem = new ListViewItem();
                totalItem.Text = EmbeddedStringLoader.GetString( 942392560 );
                // This fixed caption is repeated on every total row of this view.
                totalItem.SubItems.Add( EmbeddedStringLoader.GetString( 942385847 ) );
                totalItem.SubItems.Add( string.Empty );
                totalItem.SubItems.Add( string.Empty );
                totalItem.SubItems.Add( totalCount.ToString() );
                resultsList.Items.Add( totalItem );
            }

            // Group by incident type
            if ( CultureInfo.CurrentCulture.CompareInfo.Compare( DesktopBridge.GetProfileString( _desktop, EmbeddedStringLoader.GetString( 942360611 ), EmbeddedStringLoader.GetString( 942360668 ) ), EmbeddedStringLoader.GetString( 942360601 ), CompareOptions.IgnoreCase | CompareOptions.IgnoreKanaType | CompareOptions.IgnoreWidth ) == 0 )
            {
                List<string> incidentTypeList = new List<string>();
                fillIncidentTypeList( attendanceTable, incidentTypeList );
                foreach ( string incidentType in incidentTypeList )
                {
                    ListViewItem blankItem = new ListViewItem();
                    blankItem.Text = string.Empty;
                    resultsList.Items.Add( blankItem );

                    string quotedType = incidentType.Replace( EmbeddedStringLoader.GetString( 942360100 ), EmbeddedStringLoader.GetString( 942360108 ) );
                    // Inside each type block the same category records are listed again, filtered
                    // to that type.
                    for ( int categoryNo = 0; categoryNo <= categories.Rows.Count - 1; categoryNo++ )
                    {
                        DataRow categoryRow = categories.Rows[categoryNo];
                        ListViewItem lstvItem = new ListViewItem();
                        lstvItem.Text = incidentType;
                        lstvItem.SubItems.Add( categoryRow[EmbeddedStringLoader.GetString( 942363190 )].ToString() );
                        lstvItem.SubItems.Add( categoryRow[EmbeddedStringLoader.GetString( 942351106 )].ToString() );
                        lstvItem.SubItems.Add( describeCategory( categoryRow ) );

                        string filter = EmbeddedStringLoader.GetString( 942380776 ) + Convert.ToString( categoryRow[EmbeddedStringLoader.GetString( 942363190 )] ) + EmbeddedStringLoader.GetString( 942380673 ) + categoryRow[EmbeddedStringLoader.GetString( 942351106 )].ToString() + EmbeddedStringLoader.GetString( 942380578 ) + quotedType + EmbeddedStringLoader.GetString( 942360100 );
                        int count = ModellerUtilities.Database.XCountRecordsEx( attendanceTable, EmbeddedStringLoader.GetString( 942380709 ), filter, out average, out deviation, out minimum, out maximum );
                        median = ModellerUtilities.Database.XGetMedian( attendanceTable, EmbeddedStringLoader.GetString( 942380709 ), filter, count );
                        lstvItem.SubItems.Add( count.ToString() );

                        int metCount = ModellerUtilities.Database.XCountRecords( attendanceTable + EmbeddedStringLoader.GetString( 942380722 ) + Convert.ToString( categoryRow[EmbeddedStringLoader.GetString( 942363190 )] ) + EmbeddedStringLoader.GetString( 942380673 ) + categoryRow[EmbeddedStringLoader.GetString( 942351106 )].ToString() + EmbeddedStringLoader.GetString( 942380607 ) + quotedType + EmbeddedStringLoader.GetString( 942360100 ) );
                        lstvItem.SubItems.Add( metCount.ToString() );

                        double percent = 0d;
                        if ( count != 0 )
                        {
                            percent = (double)metCount / (double)count * 100d;
                        }
                        addStatistics( lstvItem, count, percent, average, deviation, minimum, maximum, median );
                        resultsList.Items.Add( lstvItem );
                    }

                    int typeTotal = ModellerUtilities.Database.XCountRecords( attendanceTable + EmbeddedStringLoader.GetString( 942381047 ) + quotedType + EmbeddedStringLoader.GetString( 942360100 ) );
                    ListViewItem totalItem = new ListViewItem();
                    totalItem.Text = incidentType;
                    totalItem.SubItems.Add( EmbeddedStringLoader.GetString( 942385847 ) );
                    totalItem.SubItems.Add( string.Empty );
                    totalItem.SubItems.Add( string.Empty );
                    totalItem.SubItems.Add( typeTotal.ToString() );
                    resultsList.Items.Add( totalItem );
                }
            }

            // Group by incident group
            if ( CultureInfo.CurrentCulture.CompareInfo.Compare( DesktopBridge.GetProfileString( _desktop, EmbeddedStringLoader.GetString( 942361063 ), EmbeddedStringLoader.GetString( 942360668 ) ), EmbeddedStringLoader.GetString( 942360601 ), CompareOptions.IgnoreCase | CompareOptions.IgnoreKanaType | CompareOptions.IgnoreWidth ) == 0 )
            {
                List<string> incidentGroupList = new List<string>();
                fillIncidentGroupList( attendanceTable, incidentGroupList );
                foreach ( string incidentGroup in incidentGroupList )
                {
                    ListViewItem blankItem = new ListViewItem();
                    blankItem.Text = string.Empty;
                    resultsList.Items.Add( blankItem );

                    string quotedGroup = incidentGroup.Replace( EmbeddedStringLoader.GetString( 942360100 ), EmbeddedStringLoader.GetString( 942360108 ) );
                    for ( int categoryNo = 0; categoryNo <= categories.Rows.Count - 1; categoryNo++ )
                    {
                        DataRow categoryRow = categories.Rows[categoryNo];
                        ListViewItem lstvItem = new ListViewItem();
                        lstvItem.Text = incidentGroup;
                        lstvItem.SubItems.Add( categoryRow[EmbeddedStringLoader.GetString( 942363190 )].ToString() );
                        lstvItem.SubItems.Add( categoryRow[EmbeddedStringLoader.GetString( 942351106 )].ToString() );
                        lstvItem.SubItems.Add( describeCategory( categoryRow ) );

                        string filter = EmbeddedStringLoader.GetString( 942380776 ) + categoryRow[EmbeddedStringLoader.GetString( 942363190 )].ToString() + EmbeddedStringLoader.GetString( 942380673 ) + categoryRow[EmbeddedStringLoader.GetString( 942351106 )].ToString() + EmbeddedStringLoader.GetString( 942380963 ) + quotedGroup + EmbeddedStringLoader.GetString( 942360100 );
                        int count = ModellerUtilities.Database.XCountRecordsEx( attendanceTable, EmbeddedStringLoader.GetString( 942380709 ), filter, out average, out deviation, out minimum, out maximum );
                        median = ModellerUtilities.Database.XGetMedian( attendanceTable, EmbeddedStringLoader.GetString( 942380709 ), filter, count );
                        lstvItem.SubItems.Add( count.ToString() );

                        int metCount = ModellerUtilities.Database.XCountRecords( attendanceTable + EmbeddedStringLoader.GetString( 942380722 ) + categoryRow[EmbeddedStringLoader.GetString( 942363190 )].ToString() + EmbeddedStringLoader.GetString( 942380673 ) + categoryRow[EmbeddedStringLoader.GetString( 942351106 )].ToString() + EmbeddedStringLoader.GetString( 942380870 ) + quotedGroup + EmbeddedStringLoader.GetString( 942360100 ) );
                        lstvItem.SubItems.Add( metCount.ToString() );

                        double percent = 0d;
                        if ( count != 0 )
                        {
                            percent = (double)metCount / (double)count * 100d;
                        }
                        addStatistics( lstvItem, count, percent, average, deviation, minimum, maximum, median );
                        resultsList.Items.Add( lstvItem );
                    }

                    int groupTotal = ModellerUtilities.Database.XCountRecords( attendanceTable + EmbeddedStringLoader.GetString( 942380804 ) + quotedGroup + EmbeddedStringLoader.GetString( 942360100 ) );
                    ListViewItem totalItem = new ListViewItem();
                    totalItem.Text = incidentGroup;
                    totalItem.SubItems.Add( EmbeddedStringLoader.GetString( 942385847 ) );
                    totalItem.SubItems.Add( string.Empty );
                    totalItem.SubItems.Add( string.Empty );
                    totalItem.SubItems.Add( groupTotal.ToString() );
                    resultsList.Items.Add( totalItem );
                }
            }

            // Group by life risk category
            if ( CultureInfo.CurrentCulture.CompareInfo.Compare( DesktopBridge.GetProfileString( _desktop, EmbeddedStringLoader.GetString( 942360992 ), EmbeddedStringLoader.GetString( 942360668 ) ), EmbeddedStringLoader.GetString( 942360601 ), CompareOptions.IgnoreCase | CompareOptions.IgnoreKanaType | CompareOptions.IgnoreWidth ) == 0 )
            {
                if ( updateCategories )
                {
                    updateLifeRiskCategories( attendanceTable );
                }
                List<string> lifeRiskCategoryList = new List<string>();
                fillLifeRiskCategoryList( attendanceTable, lifeRiskCategoryList );
                foreach ( string lifeRiskCategory in lifeRiskCategoryList )
                {
                    ListViewItem blankItem = new ListViewItem();
                    blankItem.Text = string.Empty;
                    resultsList.Items.Add( blankItem );

                    int totalCount = 0;
                    int totalMet = 0;
                    string quotedCategory = lifeRiskCategory.Replace( EmbeddedStringLoader.GetString( 942360100 ), EmbeddedStringLoader.GetString( 942360108 ) );
                    for ( int categoryNo = 0; categoryNo <= categories.Rows.Count - 1; categoryNo++ )
                    {
                        DataRow categoryRow = categories.Rows[categoryNo];
                        ListViewItem lstvItem = new ListViewItem();
                        lstvItem.Text = lifeRiskCategory;
                        lstvItem.SubItems.Add( categoryRow[EmbeddedStringLoader.GetString( 942363190 )].ToString() );
                        lstvItem.SubItems.Add( categoryRow[EmbeddedStringLoader.GetString( 942351106 )].ToString() );
                        lstvItem.SubItems.Add( describeCategory( categoryRow ) );

                        string filter = EmbeddedStringLoader.GetString( 942380776 ) + categoryRow[EmbeddedStringLoader.GetString( 942363190 )].ToString() + EmbeddedStringLoader.GetString( 942380673 ) + categoryRow[EmbeddedStringLoader.GetString( 942351106 )].ToString() + EmbeddedStringLoader.GetString( 942380862 ) + quotedCategory + EmbeddedStringLoader.GetString( 942360100 );
                        int count = ModellerUtilities.Database.XCountRecordsEx( attendanceTable, EmbeddedStringLoader.GetString( 942380709 ), filter, out average, out deviation, out minimum, out maximum );
                        median = ModellerUtilities.Database.XGetMedian( attendanceTable, EmbeddedStringLoader.GetString( 942380709 ), filter, count );
                        totalCount += count;
                        lstvItem.SubItems.Add( count.ToString() );

                        int metCount = ModellerUtilities.Database.XCountRecords( attendanceTable + EmbeddedStringLoader.GetString( 942380722 ) + categoryRow[EmbeddedStringLoader.GetString( 942363190 )].ToString() + EmbeddedStringLoader.GetString( 942380673 ) + categoryRow[EmbeddedStringLoader.GetString( 942351106 )].ToString() + EmbeddedStringLoader.GetString( 942385366 ) + quotedCategory + EmbeddedStringLoader.GetString( 942360100 ) );
                        totalMet += metCount;
                        lstvItem.SubItems.Add( metCount.ToString() );

                        double percent = 0d;
                        if ( count != 0 )
                        {
                            percent = (double)metCount / (double)count * 100d;
                        }
                        addStatistics( lstvItem, count, percent, average, deviation, minimum, maximum, median );
                        resultsList.Items.Add( lstvItem );
                    }

                    int categoryTotal = ModellerUtilities.Database.XCountRecords( attendanceTable + EmbeddedStringLoader.GetString( 942385289 ) + quotedCategory + EmbeddedStringLoader.GetString( 942360100 ) );
                    ListViewItem totalItem = new ListViewItem();
                    totalItem.Text = lifeRiskCategory;
                    totalItem.SubItems.Add( EmbeddedStringLoader.GetString( 942385847 ) );
                    totalItem.SubItems.Add( string.Empty );
                    totalItem.SubItems.Add( string.Empty );
                    totalItem.SubItems.Add( categoryTotal.ToString() );
                    resultsList.Items.Add( totalItem );

                    ListViewItem summaryItem = new ListViewItem();
                    summaryItem.Text = lifeRiskCategory;
                    summaryItem.SubItems.Add( EmbeddedStringLoader.GetString( 942385216 ) );
                    summaryItem.SubItems.Add( string.Empty );
                    summaryItem.SubItems.Add( string.Empty );
                    summaryItem.SubItems.Add( totalCount.ToString() );
                    summaryItem.SubItems.Add( totalMet.ToString() );
                    summaryItem.SubItems.Add( string.Empty );
                    resultsList.Items.Add( summaryItem );
                }
            }

            // Group by container
            if ( groupByContainer )
            {
                List<string> containers = ModellerUtilities.GetColumnValues( DbSelect.ContainerNames, attendanceTable, null, false, 0 );
                containers.Add( string.Empty );
                foreach ( string container in containers )
                {
                    ListViewItem blankItem = new ListViewItem();
                    blankItem.Text = string.Empty;
                    resultsList.Items.Add( blankItem );

                    string quotedContainer = container.Replace( EmbeddedStringLoader.GetString( 942360100 ), EmbeddedStringLoader.GetString( 942360108 ) );
                    for ( int categoryNo = 0; categoryNo <= categories.Rows.Count - 1; categoryNo++ )
                    {
                        DataRow categoryRow = categories.Rows[categoryNo];
                        ListViewItem lstvItem = new ListViewItem();
                        lstvItem.Text = EmbeddedStringLoader.GetString( 942385238 ) + container;
                        if ( string.IsNullOrEmpty( container ) )
                        {
                            lstvItem.Text = EmbeddedStringLoader.GetString( 942385254 );
                        }
                        lstvItem.SubItems.Add( categoryRow[EmbeddedStringLoader.GetString( 942363190 )].ToString() );
                        lstvItem.SubItems.Add( categoryRow[EmbeddedStringLoader.GetString( 942351106 )].ToString() );
                        lstvItem.SubItems.Add( describeCategory( categoryRow ) );

                        string filter = EmbeddedStringLoader.GetString( 942380776 ) + Convert.ToString( categoryRow[EmbeddedStringLoader.GetString( 942363190 )] ) + EmbeddedStringLoader.GetString( 942380673 ) + categoryRow[EmbeddedStringLoader.GetString( 942351106 )].ToString() + EmbeddedStringLoader.GetString( 942385159 ) + quotedContainer + EmbeddedStringLoader.GetString( 942360100 );
                        if ( string.IsNullOrEmpty( container ) )
                        {
                            filter = EmbeddedStringLoader.GetString( 942380776 ) + Convert.ToString( categoryRow[EmbeddedStringLoader.GetString( 942363190 )] ) + EmbeddedStringLoader.GetString( 942380673 ) + categoryRow[EmbeddedStringLoader.GetString( 942351106 )].ToString() + EmbeddedStringLoader.GetString( 942385182 );
                        }
                        int count = ModellerUtilities.Database.XCountRecordsEx( attendanceTable, EmbeddedStringLoader.GetString( 942380709 ), filter, out average, out deviation, out minimum, out maximum );
                        median = ModellerUtilities.Database.XGetMedian( attendanceTable, EmbeddedStringLoader.GetString( 942380709 ), filter, count );
                        lstvItem.SubItems.Add( count.ToString() );

                        int metCount = ModellerUtilities.Database.XCountRecords( attendanceTable + EmbeddedStringLoader.GetString( 942380722 ) + Convert.ToString( categoryRow[EmbeddedStringLoader.GetString( 942363190 )] ) + EmbeddedStringLoader.GetString( 942380673 ) + categoryRow[EmbeddedStringLoader.GetString( 942351106 )].ToString() + EmbeddedStringLoader.GetString( 942385202 ) + quotedContainer + EmbeddedStringLoader.GetString( 942360100 ) );
                        lstvItem.SubItems.Add( metCount.ToString() );

                        double percent = 0d;
                        if ( count != 0 )
                        {
                            percent = (double)metCount / (double)count * 100d;
                        }
                        addStatistics( lstvItem, count, percent, average, deviation, minimum, maximum, median );
                        resultsList.Items.Add( lstvItem );
                    }

                    ListViewItem totalItem = new ListViewItem();
                    int containerTotal = 0;
                    if ( string.IsNullOrEmpty( container ) )
                    {
                        containerTotal = ModellerUtilities.Database.XCountRecords( attendanceTable + EmbeddedStringLoader.GetString( 942385652 ) );
                        totalItem.Text = EmbeddedStringLoader.GetString( 942385254 );
                    }
                    else
                    {
                        containerTotal = ModellerUtilities.Database.XCountRecords( attendanceTable + EmbeddedStringLoader.GetString( 942385583 ) + quotedContainer + EmbeddedStringLoader.GetString( 942360100 ) );
                        totalItem.Text = EmbeddedStringLoader.GetString( 942385238 ) + container;
                    }
                    totalItem.SubItems.Add( EmbeddedStringLoader.GetString( 942385847 ) );
                    totalItem.SubItems.Add( string.Empty );
                    totalItem.SubItems.Add( string.Empty );
                    totalItem.SubItems.Add( containerTotal.ToString() );
                    resultsList.Items.Add( totalItem );
                }
            }

            // The table is dropped after all blocks. Per-row work is done, so the timer can stop.
            ModellerUtilities.Database.DropTable( attendanceTable );

            Cursor.Current = Cursors.Default;
            sw.Stop();
            // The elapsed time is shown in a formatted dialog only when UseDateLabels is set.
            if ( ModellerUtilities.UseDateLabels )
            {
                ModellerUtilities.ShowMessage( ModellerUtilities.FormatElapsed( sw.ElapsedMilliseconds ), MessageBoxButtons.OK, MessageBoxIcon.Asterisk );
            }
        }

        #endregion Response Target

        #region Themes

        /// <summary>
        /// Defines an individual-value theme with two entries and stores it under a name. Entry 0
        /// uses the same string that displayCoalescedResults stores for a missed target, and entry
        /// 1 the string stored for a met target. Both overlay builders insert the theme afterwards.
        /// </summary>
        private void createResultTheme()
        {
            // Creates an individual theme with 2 entries. The scope-13 call sets the theme-level
            // property, and the scope-14 calls with index 0 or 1 set each entry's properties.
            DesktopBridge.CreateIndividualTheme( _desktop, EmbeddedStringLoader.GetString( 942372658 ), 2 );
            DesktopBridge.SafeSetString( _desktop, 13, 0, EmbeddedStringLoader.GetString( 942385851 ), EmbeddedStringLoader.GetString( 942385737 ) );
            DesktopBridge.SafeSetString( _desktop, 14, 0, EmbeddedStringLoader.GetString( 942385775 ), EmbeddedStringLoader.GetString( 942385879 ) );
            DesktopBridge.SafeSetString( _desktop, 14, 0, EmbeddedStringLoader.GetString( 942407588 ), EmbeddedStringLoader.GetString( 942407594 ) );
            DesktopBridge.SafeSetString( _desktop, 14, 0, EmbeddedStringLoader.GetString( 942356857 ), EmbeddedStringLoader.GetString( 942407594 ) );
            DesktopBridge.SafeSetString( _desktop, 14, 0, EmbeddedStringLoader.GetString( 942385784 ), EmbeddedStringLoader.GetString( 942407612 ) );
            DesktopBridge.SafeSetString( _desktop, 14, 0, EmbeddedStringLoader.GetString( 942385851 ), EmbeddedStringLoader.GetString( 942385879 ) );
            // Entry 1 mirrors entry 0's five properties but keys on the met value.
            DesktopBridge.SafeSetString( _desktop, 14, 1, EmbeddedStringLoader.GetString( 942385775 ), EmbeddedStringLoader.GetString( 942385470 ) );
            DesktopBridge.SafeSetString( _desktop, 14, 1, EmbeddedStringLoader.GetString( 942407588 ), EmbeddedStringLoader.GetString( 942385678 ) );
            DesktopBridge.SafeSetString( _desktop, 14, 1, EmbeddedStringLoader.GetString( 942356857 ), EmbeddedStringLoader.GetString( 942385678 ) );
            DesktopBridge.SafeSetString( _desktop, 14, 1, EmbeddedStringLoader.GetString( 942385784 ), EmbeddedStringLoader.GetString( 942407612 ) );
            DesktopBridge.SafeSetString( _desktop, 14, 1, EmbeddedStringLoader.GetString( 942385851 ), EmbeddedStringLoader.GetString( 942385470 ) );
            // The theme has to be stored under this name before InsertOverlayTheme can add it to
            // an overlay.
            DesktopBridge.StoreTheme( _desktop, EmbeddedStringLoader.GetString( 942385916 ) );
        }

        /// <summary>
        /// Copies the overlay's schema into a named schema and looks for the first column whose
        /// name equals columnName, ignoring case. It removes that column if found and writes the
        /// schema back to the overlay. The schema is stored and set back even when no column
        /// matched.
        /// </summary>
        private void removeSchemaColumn( int overlay, String columnName )
        {
            DesktopBridge.GetOverlaySchema( _desktop, overlay, EmbeddedStringLoader.GetString( 942372503 ) );
            DesktopBridge.LoadSchema( _desktop, EmbeddedStringLoader.GetString( 942372503 ) );
            // The column count is read from the schema just loaded, so the loop covers exactly its
            // columns.
            int columnCount = DesktopBridge.SafeGetInt( _desktop, 11, 0, EmbeddedStringLoader.GetString( 942372512 ) );
            int columnIndex = -1;
            for ( int columnNo = 0; columnNo <= columnCount - 1; columnNo++ )
            {
                string schemaColumn = DesktopBridge.SafeGetString( _desktop, 12, columnNo, EmbeddedStringLoader.GetString( 942372529 ) );
                // Null names compare as empty, so a null columnName matches only a column with an
                // empty name.
                if ( CultureInfo.CurrentCulture.CompareInfo.Compare( schemaColumn ?? string.Empty, columnName ?? string.Empty, CompareOptions.IgnoreCase | CompareOptions.IgnoreKanaType | CompareOptions.IgnoreWidth ) == 0 )
                {
                    columnIndex = columnNo;
                    break;
                }
            }
            if ( columnIndex != -1 )
            {
                DesktopBridge.RemoveSchemaColumn( _desktop, columnIndex );
            }
            // Store and set are unconditional, so the overlay gets its schema back even when
            // nothing was removed.
            DesktopBridge.StoreSchema( _desktop, EmbeddedStringLoader.GetString( 942372503 ) );
            DesktopBridge.SetOverlaySchema( _desktop, overlay, EmbeddedStringLoader.GetString( 942372503 ) );
        }

        /// <summary>
        /// Builds a hot-spot grid from the overlay's items that match the met or missed filter.
        /// Grid cell size and search radius come from the overlay's extent. A relief theme is then
        /// built from a template file with levels spread between the grid's minimum and maximum. If
        /// nothing matches, it returns without any changes.
        /// </summary>
        private void createHotSpotTheme( int overlay, bool missed )
        {
            double cellSize = 0d;
            double searchRadius = 0d;
            string overlayName = string.Empty;
            string filterName = string.Empty;

            // missed selects the filter and overlay name for missed targets; otherwise those for
            // met targets. Each filter has its own loaded expression.
            if ( missed )
            {
                filterName = EmbeddedStringLoader.GetString( 942386169 );
                overlayName = EmbeddedStringLoader.GetString( 942386065 );
                _desktop.CreatePropertyFilter( filterName, EmbeddedStringLoader.GetString( 942385990 ) );
            }
            else
            {
                filterName = EmbeddedStringLoader.GetString( 942386014 );
                overlayName = EmbeddedStringLoader.GetString( 942386036 );
                _desktop.CreatePropertyFilter( filterName, EmbeddedStringLoader.GetString( 942385951 ) );
            }

            // When no items match the filter, there is nothing to grid and the method returns.
            if ( DesktopBridge.ScanOverlay( _desktop, EmbeddedStringLoader.GetString( 942356571 ), overlay, filterName, string.Empty ) <= 0 )
            {
                return;
            }

            // A second, unfiltered scan measures the extent of the whole overlay, so the grid size
            // does not depend on the filtered subset.
            _desktop.ScanOverlay( EmbeddedStringLoader.GetString( 942356587 ), overlay, string.Empty, string.Empty );
            string extent = _desktop.GetListExtent( EmbeddedStringLoader.GetString( 942356587 ) );
            _desktop.EmptyList( EmbeddedStringLoader.GetString( 942356587 ) );

            double x1, y1, z1, x2, y2, z2;
            _desktop.SplitExtent( out x1, out y1, out z1, out x2, out y2, out z2, extent );
            // The longer side of the extent sets the scale: cell size is side / 5000 with a floor
            // of 10, and search radius is side / 50. For example, a 40,000 by 25,000 extent gives
            // cell size 8 (raised to 10) and radius 800.
            if ( y2 - y1 > x2 - x1 )
            {
                cellSize = ( y2 - y1 ) / 5000d;
                searchRadius = ( y2 - y1 ) / 50d;
            }
            else
            {
                cellSize = ( x2 - x1 ) / 5000d;
                searchRadius = ( x2 - x1 ) / 50d;
            }
            if ( cellSize < 10d )
            {
                cellSize = 10d;
            }

            // The new overlay's number comes from a desktop integer property. After the overlay is
            // created, the same number is written to a second property before the grid is built.
            int hotSpotOverlay = _desktop.GetInt( 4, 0, EmbeddedStringLoader.GetString( 942372033 ) );
            _desktop.CreateInternalOverlay( overlayName, hotSpotOverlay );
            DesktopBridge.SafeSetInt( _desktop, 4, 0, EmbeddedStringLoader.GetString( 942351373 ), hotSpotOverlay );
            try
            {
                // The grid reads the filtered list that is still in place from the first scan. A
                // failure is shown as an alert, and the list is emptied either way.
                _desktop.CreateHotSpotGrid( EmbeddedStringLoader.GetString( 942356571 ), string.Empty, 6, 2, 0, 0, searchRadius, x1, y1, z1, cellSize, cellSize, 1 );
            }
            catch ( Exception ex )
            {
                AppUtilities.ShowAlert( string.Format( EmbeddedStringLoader.GetString( 942385975 ), ex.Message ), MessageBoxIcon.Exclamation );
            }
            _desktop.EmptyList( EmbeddedStringLoader.GetString( 942356571 ) );

            // The relief theme is built only when a desktop string property equals a given value.
            // The range limits are then read from two desktop float properties.
            if ( CultureInfo.CurrentCulture.CompareInfo.Compare( _desktop.GetStr( 0, 0, EmbeddedStringLoader.GetString( 942356518 ) ), EmbeddedStringLoader.GetString( 942356532 ), CompareOptions.IgnoreCase | CompareOptions.IgnoreKanaType | CompareOptions.IgnoreWidth ) == 0 )
            {
                double minimum = _desktop.GetFlt( 0, 0, EmbeddedStringLoader.GetString( 942356543 ) );
                double maximum = _desktop.GetFlt( 0, 0, EmbeddedStringLoader.GetString( 942356938 ) );
                // The theme template is read from a file next to the executable. If it is missing,
                // a message with the path is shown after this block.
                string themePath = ModellerUtilities.ExecutableFolder + EmbeddedStringLoader.GetString( 942356965 );
                if ( File.Exists( themePath ) )
                {
                    StreamReader reader = File.OpenText( themePath );
                    string themeText = reader.ReadToEnd();
                    reader.Close();

                    // Each match of a loaded pattern in the template becomes one level. A template
                    // with no matches is reported and nothing is applied.
                    MatchCollection matches = Regex.Matches( themeText, EmbeddedStringLoader.GetString( 942356986 ) );
                    if ( matches.Count == 0 )
                    {
                        ModellerUtilities.ShowMessage( string.Format( EmbeddedStringLoader.GetString( 942386387 ), themePath ), MessageBoxButtons.OK, MessageBoxIcon.Exclamation );
                        return;
                    }

                    // Levels start at the minimum and go up in equal steps of (max − min) /
                    // matches. For example, a minimum of 0, a maximum of 50 and 5 matches give 0,
                    // 10, 20, 30 and 40.
                    double step = ( maximum - minimum ) / matches.Count;
                    for ( int matchNo = 0; matchNo <= matches.Count - 1; matchNo++ )
                    {
                        double level = minimum + matchNo * step;
                        string replacement = EmbeddedStringLoader.GetString( 942356808 ) + level.ToString() + EmbeddedStringLoader.GetString( 942356831 );
                        // string.Replace changes every occurrence of the matched text. If two
                        // matches have identical text, both get the level of the first.
                        themeText = themeText.Replace( matches[matchNo].Value, replacement );
                    }

                    // The edited template text defines the theme. It is stored, inserted into slot
                    // 0 of the hot-spot overlay, and given the overlay-level string and integer
                    // settings.
                    _desktop.CreateReliefTheme( themeText );
                    _desktop.StoreTheme( EmbeddedStringLoader.GetString( 942386426 ) );
                    _desktop.InsertOverlayTheme( hotSpotOverlay, EmbeddedStringLoader.GetString( 942386426 ), 0 );
                    _desktop.SetStr( 5, hotSpotOverlay, EmbeddedStringLoader.GetString( 942356857 ), EmbeddedStringLoader.GetString( 942356749 ) );
                    _desktop.SetInt( 5, hotSpotOverlay, EmbeddedStringLoader.GetString( 942356753 ), 100 );

                    string information = string.Empty;
                    // A null worksheet makes formatInformation build text only. Passing
                    // string.Empty rather than null is what makes it return that text.
                    formatInformation( null, ref information );
                    if ( !string.IsNullOrEmpty( information ) )
                    {
                        _desktop.SetStr( 0, 0, EmbeddedStringLoader.GetString( 942386341 ), information );
                    }

                    // Every schema column of the hot-spot overlay gets the same integer property
                    // set to 0, and the schema is written back.
                    DesktopBridge.GetOverlaySchema( _desktop, hotSpotOverlay, EmbeddedStringLoader.GetString( 942372503 ) );
                    DesktopBridge.LoadSchema( _desktop, EmbeddedStringLoader.GetString( 942372503 ) );
                    int columnCount = DesktopBridge.SafeGetInt( _desktop, 11, 0, EmbeddedStringLoader.GetString( 942372512 ) );
                    for ( int columnNo = 0; columnNo <= columnCount - 1; columnNo++ )
                    {
                        DesktopBridge.SafeSetInt( _desktop, 12, columnNo, EmbeddedStringLoader.GetString( 942356785 ), Convert.ToInt32( false ) );
                    }
                    DesktopBridge.StoreSchema( _desktop, EmbeddedStringLoader.GetString( 942372503 ) );
                    DesktopBridge.SetOverlaySchema( _desktop, hotSpotOverlay, EmbeddedStringLoader.GetString( 942372503 ) );
                    // The return after success keeps the missing-file message below for the case
                    // where the file does not exist.
                    return;
                }

                ModellerUtilities.ShowMessage( string.Format( EmbeddedStringLoader.GetString( 942386353 ), themePath ), MessageBoxButtons.OK, MessageBoxIcon.Exclamation );
            }
        }

        /// <summary>
        /// Builds an individual theme with one entry per route, each with its own colour, and
        /// inserts it into slot 0 of the route overlay. With no routes, nothing is created.
        /// </summary>
        private void createRouteTheme( List<string> routeNames, int overlay, String themeField )
        {
            if ( routeNames.Count > 0 )
            {
                // Colours come in route order, so the colour of a route depends on where it first
                // appears in routeNames.
                List<string> colours = createColourList( routeNames.Count );
                // Each entry is keyed on themeField, the attribute the drawing loop stamped with
                // route names, so entries match lines by route name.
                _desktop.CreateIndividualTheme( themeField, routeNames.Count );
                DesktopBridge.SafeSetString( _desktop, 13, 0, EmbeddedStringLoader.GetString( 942385851 ), EmbeddedStringLoader.GetString( 942393085 ) );
                // Entry routeNo's key and label are both the route name, and its colour is
                // colours[routeNo].
                for ( int routeNo = 0; routeNo <= routeNames.Count - 1; routeNo++ )
                {
                    DesktopBridge.SafeSetString( _desktop, 14, routeNo, EmbeddedStringLoader.GetString( 942385775 ), routeNames[routeNo] );
                    DesktopBridge.SafeSetString( _desktop, 14, routeNo, EmbeddedStringLoader.GetString( 942407588 ), EmbeddedStringLoader.GetString( 942356749 ) );
                    DesktopBridge.SafeSetString( _desktop, 14, routeNo, EmbeddedStringLoader.GetString( 942356857 ), colours[routeNo] );
                    DesktopBridge.SafeSetString( _desktop, 14, routeNo, EmbeddedStringLoader.GetString( 942385784 ), string.Empty );
                    DesktopBridge.SafeSetString( _desktop, 14, routeNo, EmbeddedStringLoader.GetString( 942385851 ), routeNames[routeNo] );
                }
                // The theme is stored under a fixed name and inserted at slot 0. Building routes a
                // second time overwrites that stored theme.
                _desktop.StoreTheme( EmbeddedStringLoader.GetString( 942386555 ) );
                _desktop.InsertOverlayTheme( overlay, EmbeddedStringLoader.GetString( 942386555 ), 0 );
            }
        }

        /// <summary>
        /// Produces colourCount colour strings. It cycles through six loaded format patterns and
        /// moves to the next of 15 intensities after each full cycle of six. For example, colour 7
        /// uses pattern 1 with intensity 128. Past 90 colours the last intensity (3) repeats, so
        /// later colours repeat earlier ones.
        /// </summary>
        private List<string> createColourList( int colourCount )
        {
            List<string> colours = new List<string>();
            // Intensities alternate between high and low values instead of simply descending, so
            // colours next to each other in the list differ.
            int[] intensities = new int[] { 255, 128, 192, 64, 96, 32, 48, 16, 24, 8, 12, 4, 6, 2, 3 };
            int intensityNo = 0;
            int intensity = intensities[intensityNo];
            int count = 0;
            int pattern = 1;

            while ( count < colourCount )
            {
                switch ( pattern )
                {
                    case 1:
                        colours.Add( string.Format( EmbeddedStringLoader.GetString( 942386465 ), intensity ) );
                        break;
                    case 2:
                        colours.Add( string.Format( EmbeddedStringLoader.GetString( 942386909 ), intensity ) );
                        break;
                    case 3:
                        colours.Add( string.Format( EmbeddedStringLoader.GetString( 942386825 ), intensity ) );
                        break;
                    case 4:
                        colours.Add( string.Format( EmbeddedStringLoader.GetString( 942386757 ), intensity ) );
                        break;
                    case 5:
                        colours.Add( string.Format( EmbeddedStringLoader.GetString( 942386803 ), intensity ) );
                        break;
                    case 6:
                        colours.Add( string.Format( EmbeddedStringLoader.GetString( 942386729 ), intensity ) );
                        break;
                }

                // The intensity changes only after pattern 6 has been used, so all six patterns of
                // a cycle share one intensity.
                if ( pattern == 6 )
                {
                    intensityNo++;
                    // Once the list is exhausted the intensity stays at the last value, and the
                    // patterns then keep repeating with it.
                    if ( intensityNo < intensities.Length )
                    {
                        intensity = intensities[intensityNo];
                    }
                }

                count++;
                // pattern runs from 1 to 6 and wraps back to 1.
                pattern++;
                if ( pattern > 6 )
                {
                    pattern = 1;
                }
            }

            return colours;
        }

        /// <summary>
        /// Reads one numeric field for all items of the overlay through a cursor, sorts the values,
        /// and builds a six-range theme. The thresholds come from fixed positions in the sorted
        /// list, with the top one percent (at least one value) left out. The theme is inserted into
        /// slot 1 and disabled. Items within the middle range span get an integer property set to
        /// 5.
        /// </summary>
        private void createDensityTheme( int overlay )
        {
            _desktop.OpenOverlayCursor( EmbeddedStringLoader.GetString( 942387175 ), overlay, EmbeddedStringLoader.GetString( 942387189 ), Convert.ToInt32( true ) );
            string[] values = _desktop.GetCursorValues( EmbeddedStringLoader.GetString( 942387175 ), 0, 0, EmbeddedStringLoader.GetString( 942400888 ), string.Empty ).Split( new char[] { ',' } );
            List<double> numbers = new List<double>();

            foreach ( string value in values )
            {
                try
                {
                    numbers.Add( Convert.ToDouble( value ) );
                }
                catch ( Exception )
                {
                }
            }

            // With no numeric values, no theme is made.
            if ( numbers.Count > 0 )
            {
                numbers.Sort();
                // outliers is one percent of the values, with a minimum of 1. step divides what is
                // left into five parts. For example, 1000 values give outliers 10, step 198, and
                // thresholds at indexes 198, 396, 594, 792 and 990. With fewer than six values
                // step is 0, and every threshold is the smallest value.
                int outliers = Math.Max( 1, numbers.Count / 100 );
                int step = ( numbers.Count - outliers ) / 5;

                try
                {
                    // Six ranges. Range 0 starts at 0, and ranges 1–5 start at the sorted values
                    // picked above.
                    _desktop.CreateRangeTheme( EmbeddedStringLoader.GetString( 942387189 ), 6 );
                    DesktopBridge.SafeSetString( _desktop, 13, 0, EmbeddedStringLoader.GetString( 942385851 ), EmbeddedStringLoader.GetString( 942387076 ) );
                    _desktop.SetFlt( 14, 0, EmbeddedStringLoader.GetString( 942387081 ), 0d );
                    _desktop.SetFlt( 14, 1, EmbeddedStringLoader.GetString( 942387081 ), numbers[step] );
                    _desktop.SetFlt( 14, 2, EmbeddedStringLoader.GetString( 942387081 ), numbers[step * 2] );
                    _desktop.SetFlt( 14, 3, EmbeddedStringLoader.GetString( 942387081 ), numbers[step * 3] );
                    _desktop.SetFlt( 14, 4, EmbeddedStringLoader.GetString( 942387081 ), numbers[step * 4] );
                    _desktop.SetFlt( 14, 5, EmbeddedStringLoader.GetString( 942387081 ), numbers[step * 5] );

                    // Each range gets a fixed RGB triple through one loaded format. Ranges 0–4 are
                    // a fixed sequence of five colours, and the top range is pure red (255, 0, 0).
                    DesktopBridge.SafeSetString( _desktop, 14, 0, EmbeddedStringLoader.GetString( 942356857 ), string.Format( EmbeddedStringLoader.GetString( 942387103 ), 239, 248, 231 ) );
                    DesktopBridge.SafeSetString( _desktop, 14, 1, EmbeddedStringLoader.GetString( 942356857 ), string.Format( EmbeddedStringLoader.GetString( 942387103 ), 186, 228, 186 ) );
                    DesktopBridge.SafeSetString( _desktop, 14, 2, EmbeddedStringLoader.GetString( 942356857 ), string.Format( EmbeddedStringLoader.GetString( 942387103 ), 123, 203, 195 ) );
                    DesktopBridge.SafeSetString( _desktop, 14, 3, EmbeddedStringLoader.GetString( 942356857 ), string.Format( EmbeddedStringLoader.GetString( 942387103 ), 67, 166, 201 ) );
                    DesktopBridge.SafeSetString( _desktop, 14, 4, EmbeddedStringLoader.GetString( 942356857 ), string.Format( EmbeddedStringLoader.GetString( 942387103 ), 7, 106, 172 ) );
                    DesktopBridge.SafeSetString( _desktop, 14, 5, EmbeddedStringLoader.GetString( 942356857 ), string.Format( EmbeddedStringLoader.GetString( 942387103 ), 255, 0, 0 ) );

                    DesktopBridge.SafeSetString( _desktop, 14, 0, EmbeddedStringLoader.GetString( 942407588 ), EmbeddedStringLoader.GetString( 942356749 ) );
                    DesktopBridge.SafeSetString( _desktop, 14, 0, EmbeddedStringLoader.GetString( 942385784 ), string.Empty );
                    // Range labels are formatted from the same threshold values. The first range's
                    // label has only its upper bound and the last only its lower bound.
                    DesktopBridge.SafeSetString( _desktop, 14, 0, EmbeddedStringLoader.GetString( 942385851 ), string.Format( EmbeddedStringLoader.GetString( 942387031 ), numbers[step] ) );
                    DesktopBridge.SafeSetString( _desktop, 14, 1, EmbeddedStringLoader.GetString( 942407588 ), EmbeddedStringLoader.GetString( 942356749 ) );
                    DesktopBridge.SafeSetString( _desktop, 14, 1, EmbeddedStringLoader.GetString( 942385784 ), string.Empty );
                    DesktopBridge.SafeSetString( _desktop, 14, 1, EmbeddedStringLoader.GetString( 942385851 ), string.Format( EmbeddedStringLoader.GetString( 942387040 ), numbers[step], numbers[step * 2] ) );
                    DesktopBridge.SafeSetString( _desktop, 14, 2, EmbeddedStringLoader.GetString( 942407588 ), EmbeddedStringLoader.GetString( 942356749 ) );
                    DesktopBridge.SafeSetString( _desktop, 14, 2, EmbeddedStringLoader.GetString( 942385784 ), string.Empty );
                    DesktopBridge.SafeSetString( _desktop, 14, 2, EmbeddedStringLoader.GetString( 942385851 ), string.Format( EmbeddedStringLoader.GetString( 942387040 ), numbers[step * 2], numbers[step * 3] ) );
                    DesktopBridge.SafeSetString( _desktop, 14, 3, EmbeddedStringLoader.GetString( 942407588 ), EmbeddedStringLoader.GetString( 942356749 ) );
                    DesktopBridge.SafeSetString( _desktop, 14, 3, EmbeddedStringLoader.GetString( 942385784 ), string.Empty );
                    DesktopBridge.SafeSetString( _desktop, 14, 3, EmbeddedStringLoader.GetString( 942385851 ), string.Format( EmbeddedStringLoader.GetString( 942387040 ), numbers[step * 3], numbers[step * 4] ) );
                    DesktopBridge.SafeSetString( _desktop, 14, 4, EmbeddedStringLoader.GetString( 942407588 ), EmbeddedStringLoader.GetString( 942356749 ) );
                    DesktopBridge.SafeSetString( _desktop, 14, 4, EmbeddedStringLoader.GetString( 942385784 ), string.Empty );
                    DesktopBridge.SafeSetString( _desktop, 14, 4, EmbeddedStringLoader.GetString( 942385851 ), string.Format( EmbeddedStringLoader.GetString( 942387040 ), numbers[step * 4], numbers[step * 5] ) );
                    DesktopBridge.SafeSetString( _desktop, 14, 5, EmbeddedStringLoader.GetString( 942407588 ), EmbeddedStringLoader.GetString( 942356749 ) );
                    DesktopBridge.SafeSetString( _desktop, 14, 5, EmbeddedStringLoader.GetString( 942385784 ), string.Empty );
                    DesktopBridge.SafeSetString( _desktop, 14, 5, EmbeddedStringLoader.GetString( 942385851 ), string.Format( EmbeddedStringLoader.GetString( 942387070 ), numbers[step * 5] ) );

                    // Stored and inserted at slot 1, then disabled. It stays available on the
                    // overlay while the route theme in slot 0 is the one shown.
                    _desktop.StoreTheme( EmbeddedStringLoader.GetString( 942386962 ) );
                    _desktop.InsertOverlayTheme( overlay, EmbeddedStringLoader.GetString( 942386962 ), 1 );
                    _desktop.EnableOverlayTheme( overlay, 1, Convert.ToInt32( false ) );

                    // A property filter between the first and fifth thresholds picks out the items
                    // inside that span. The matching items get an integer attribute of 5.
                    _desktop.CreatePropertyFilter( EmbeddedStringLoader.GetString( 942387007 ), string.Format( EmbeddedStringLoader.GetString( 942383306 ), numbers[step], numbers[step * 5] ) );
                    _desktop.ScanOverlay( EmbeddedStringLoader.GetString( 942383334 ), overlay, EmbeddedStringLoader.GetString( 942387007 ), string.Empty );
                    if ( DesktopBridge.GetListSize( _desktop, EmbeddedStringLoader.GetString( 942383334 ) ) > 0 )
                    {
                        _desktop.SetListInt( EmbeddedStringLoader.GetString( 942383334 ), EmbeddedStringLoader.GetString( 942385882 ), 5 );
                        _desktop.EmptyList( EmbeddedStringLoader.GetString( 942383334 ) );
                    }
                }
                catch ( Exception ex )
                {
                    // Any desktop failure while building the theme is shown, and the rest of the
                    // route processing goes on.
                    ModellerUtilities.ShowMessage( ex.Message, MessageBoxButtons.OK, MessageBoxIcon.Exclamation );
                }
            }
        }

        #endregion Themes

        #region AttendanceCoalesced

        /// <summary>
        /// Keeps one result per incident. The first attendance's met, missed or untested result is
        /// inserted, and it is updated when a later attendance gives a different tested result, but
        /// only while the stored result is not "missed". For example, met, missed, met is stored as
        /// missed; untested, met is stored as met. The list then shows met and missed counts per
        /// category, plus an untested total.
        /// </summary>
        private void displayCoalescedResults( String resultType )
        {
            // Only the two known result types are accepted, compared after ToUpper. Anything else
            // throws with the value in the message.
            if ( CultureInfo.CurrentCulture.CompareInfo.Compare( resultType.ToUpper(), EmbeddedStringLoader.GetString( 942372177 ), CompareOptions.IgnoreCase | CompareOptions.IgnoreKanaType | CompareOptions.IgnoreWidth ) != 0 &&
                CultureInfo.CurrentCulture.CompareInfo.Compare( resultType.ToUpper(), EmbeddedStringLoader.GetString( 942372162 ), CompareOptions.IgnoreCase | CompareOptions.IgnoreKanaType | CompareOptions.IgnoreWidth ) != 0 )
            {
                throw new Exception( string.Format( EmbeddedStringLoader.GetString( 942386265 ), resultType ) );
            }

            // The time basis picks which of three time columns is the start of each response. It
            // is checked against the same three names formatInformation uses.
            string timeBasis = DesktopBridge.GetProfileString( _desktop, EmbeddedStringLoader.GetString( 942361244 ), string.Empty );
            int timeBasisIndex = 0;
            string timeBasisLower = timeBasis.ToLower();
            if ( CultureInfo.CurrentCulture.CompareInfo.Compare( timeBasisLower, EmbeddedStringLoader.GetString( 942395126 ), CompareOptions.IgnoreCase | CompareOptions.IgnoreKanaType | CompareOptions.IgnoreWidth ) == 0 )
            {
                timeBasisIndex = 0;
            }
            else if ( CultureInfo.CurrentCulture.CompareInfo.Compare( timeBasisLower, EmbeddedStringLoader.GetString( 942361175 ), CompareOptions.IgnoreCase | CompareOptions.IgnoreKanaType | CompareOptions.IgnoreWidth ) == 0 )
            {
                timeBasisIndex = 1;
            }
            else if ( CultureInfo.CurrentCulture.CompareInfo.Compare( timeBasisLower, EmbeddedStringLoader.GetString( 942395013 ), CompareOptions.IgnoreCase | CompareOptions.IgnoreKanaType | CompareOptions.IgnoreWidth ) == 0 )
            {
                timeBasisIndex = 2;
            }
            else
            {
                throw new Exception( string.Format( EmbeddedStringLoader.GetString( 942386210 ), timeBasis ) );
            }

            // Same limit settings as the other pipelines. Here the limit is applied to the
            // materialised table before coalescing.
            bool limitResults = CultureInfo.CurrentCulture.CompareInfo.Compare( DesktopBridge.GetProfileString( _desktop, EmbeddedStringLoader.GetString( 942361349 ), EmbeddedStringLoader.GetString( 942360668 ) ), EmbeddedStringLoader.GetString( 942360601 ), CompareOptions.IgnoreCase | CompareOptions.IgnoreKanaType | CompareOptions.IgnoreWidth ) == 0;
            bool olderThanEnabled = Convert.ToInt32( DesktopBridge.GetProfileString( _desktop, EmbeddedStringLoader.GetString( 942361401 ), EmbeddedStringLoader.GetString( 942361735 ) ) ) == 0;
            int olderThan = Convert.ToInt32( DesktopBridge.GetProfileString( _desktop, EmbeddedStringLoader.GetString( 942361743 ), EmbeddedStringLoader.GetString( 942361672 ) ) );
            // The rule lookup does not use ScratchText. ScratchText only scopes the filtered view.
            String selectBy = ModellerUtilities.ScratchText;

            List<ModellerUtilities.ResponseRule> rules = new List<ModellerUtilities.ResponseRule>();
            // The result type, upper-cased, selects the rule set. The same strings were passed
            // from cases 4 and 5 in Load.
            if ( !ModellerUtilities.LoadResponseRules( rules, resultType.ToUpper() ) )
            {
                return;
            }

            // Response-target mode matches rules on the raw incident type and maps it to a
            // response category. Compliance mode uses the life-risk category for both.
            bool isResponseTarget = CultureInfo.CurrentCulture.CompareInfo.Compare( resultType.ToUpper(), EmbeddedStringLoader.GetString( 942372162 ), CompareOptions.IgnoreCase | CompareOptions.IgnoreKanaType | CompareOptions.IgnoreWidth ) == 0;
            ArrayList responseCategories = new ArrayList();
            if ( isResponseTarget )
            {
                ModellerUtilities.LoadResponseCategories( responseCategories );
            }

            // The sort flag keeps each incident's rows consecutive, which the position numbering
            // and the per-incident result below depend on.
            String filterSortedView = ModellerUtilities.Database.CreateFilteredView( _desktop, selectBy, true, string.Empty );
            if ( String.IsNullOrEmpty( filterSortedView ) )
            {
                return;
            }
            // The view is materialised into a table and then dropped. Limiting and the
            // preceding-time lookups then work on the table.
            String materialisedTable = ModellerUtilities.Database.MaterialiseView( filterSortedView, string.Empty );
            ModellerUtilities.Database.DropView( filterSortedView );

            if ( limitResults )
            {
                ModellerUtilities.Database.LimitAttendanceResults( materialisedTable, olderThanEnabled, olderThan );
            }

            // The coalesced table's name is read from the shared CreatedTableOrView straight after
            // creation.
            if ( !ModellerUtilities.Database.CreateTable( null, TableType.AttendanceCoalesced, string.Empty, string.Empty ) )
            {
                return;
            }
            String coalescedTable = ModellerUtilities.Database.CreatedTableOrView;

            Cursor.Current = Cursors.WaitCursor;

            // One transaction covers all inserts and updates. Any failure rolls back the whole
            // batch.
            bool saved = true;
            ModellerUtilities.Database.TransactionStart();
            DataTable table = ModellerUtilities.Database.GetData( DbSelect.AttendanceCoalesced, materialisedTable );

            // storedResult holds the current incident's saved result. It is reset to empty at each
            // new incident and set again by the position-1 insert.
            long lastId = -1L;
            string storedResult = string.Empty;
            int position = 0;

            for ( int rowNo = 0; rowNo <= table.Rows.Count - 1; rowNo++ )
            {
                // Position restarts at each new incident id, as in the other pipelines. For
                // example, ids 4, 4, 5 become positions 1, 2, 1.
                long incidentNo = Convert.ToInt32( table.Rows[rowNo][EmbeddedStringLoader.GetString( 942363009 )] );
                if ( incidentNo != lastId )
                {
                    position = 0;
                    lastId = incidentNo;
                    storedResult = string.Empty;
                }
                position++;

                // All four times are in OLE Automation days. Differences times 1440 give minutes.
                double firstTime = Convert.ToDateTime( table.Rows[rowNo][EmbeddedStringLoader.GetString( 942395126 )] ).ToOADate();
                double secondTime = Convert.ToDateTime( table.Rows[rowNo][EmbeddedStringLoader.GetString( 942361175 )] ).ToOADate();
                double thirdTime = Convert.ToDateTime( table.Rows[rowNo][EmbeddedStringLoader.GetString( 942395013 )] ).ToOADate();
                double arrivalTime = Convert.ToDateTime( table.Rows[rowNo][EmbeddedStringLoader.GetString( 942386679 )] ).ToOADate();

                string incidentTypeOriginal = string.Empty;
                string lifeRiskCategory = string.Empty;
                string responseCategory = string.Empty;
                bool found = false;

                // Null columns become empty strings. An empty category then finds no rule and the
                // row stays untested.
                if ( table.Rows[rowNo][EmbeddedStringLoader.GetString( 942374433 )] != DBNull.Value )
                {
                    incidentTypeOriginal = Convert.ToString( table.Rows[rowNo][EmbeddedStringLoader.GetString( 942374433 )] );
                }
                if ( table.Rows[rowNo][EmbeddedStringLoader.GetString( 942372569 )] != DBNull.Value )
                {
                    lifeRiskCategory = Convert.ToString( table.Rows[rowNo][EmbeddedStringLoader.GetString( 942372569 )] );
                }

                DbGeneric.ResponseTarget target = null;
                // target stays null unless FindResponseTarget succeeds, and it is used only when
                // found is true.
                if ( isResponseTarget )
                {
                    responseCategory = ModellerUtilities.LookupResponseValue( responseCategories, incidentTypeOriginal );
                    if ( ModellerUtilities.FindResponseTarget( rules, incidentTypeOriginal, position, ref target ) )
                    {
                        found = true;
                    }
                }
                else
                {
                    responseCategory = lifeRiskCategory;
                    if ( ModellerUtilities.FindResponseTarget( rules, responseCategory, position, ref target ) )
                    {
                        found = true;
                    }
                }

                // testResult starts as the untested value and changes only when a rule was found.
                string testResult = EmbeddedStringLoader.GetString( 942353008 );
                double startTime = 0d;
                // timeBasisIndex 0, 1 and 2 choose the first, second and third time column. The
                // chosen start is also stored as Assigned.
                if ( timeBasisIndex == 0 )
                {
                    startTime = firstTime;
                }
                else if ( timeBasisIndex == 1 )
                {
                    startTime = secondTime;
                }
                else
                {
                    startTime = thirdTime;
                }

                if ( found )
                {
                    double responseMinutes = 0d;
                    // For a relative target, if the preceding attendance is not found,
                    // responseMinutes stays 0, which meets any target of 0 or more.
                    if ( target.IsRelative )
                    {
                        DateTime precedingTime = DateTime.MinValue;
                        if ( ModellerUtilities.Database.GetInAttendanceDateTime( materialisedTable, (int)incidentNo, target.PrecedingAbsolutePosition, out precedingTime ) )
                        {
                            responseMinutes = ( Convert.ToDateTime( table.Rows[rowNo][EmbeddedStringLoader.GetString( 942372217 )] ).ToOADate() - precedingTime.ToOADate() ) * 24d * 60d;
                        }
                    }
                    else
                    {
                        // Absolute targets measure from the chosen start time to arrival. For
                        // example, 0.005 days is 7.2 minutes.
                        responseMinutes = ( arrivalTime - startTime ) * 24d * 60d;
                    }

                    // The comparison is inclusive. With a target of 8, a response of exactly 8.0
                    // minutes is met.
                    if ( responseMinutes <= target.Target )
                    {
                        testResult = EmbeddedStringLoader.GetString( 942385470 );
                    }
                    else
                    {
                        testResult = EmbeddedStringLoader.GetString( 942385879 );
                    }
                }

                // The parameters carry this row's values. For an update, the incident number
                // identifies the record and the test result is the new value.
                var parameters = new DbGeneric.AttendanceCoalesced_Parameters()
                {
                    IncidentNo = (int)incidentNo,
                    ResponseCategory = responseCategory,
                    Assigned = startTime,
                    TestResult = testResult,
                    IncidentTypeOriginal = incidentTypeOriginal,
                    LifeRiskCategory = lifeRiskCategory
                };

                // The first attendance inserts the incident's record. continue skips the update
                // logic for that row.
                if ( position == 1 )
                {
                    storedResult = testResult;
                    if ( ModellerUtilities.Database.TransactionUpdate( DbUpdate.AttendanceCoalescedInsert, coalescedTable, parameters ) )
                    {
                        continue;
                    }
                    saved = false;
                    break;
                }

                // Later rows can change the record only while the stored result is not missed and
                // the new result is tested. Once missed, an incident stays missed, and untested
                // rows never overwrite anything.
                if ( CultureInfo.CurrentCulture.CompareInfo.Compare( storedResult, EmbeddedStringLoader.GetString( 942385879 ), CompareOptions.IgnoreCase | CompareOptions.IgnoreKanaType | CompareOptions.IgnoreWidth ) != 0 &&
                    CultureInfo.CurrentCulture.CompareInfo.Compare( testResult, EmbeddedStringLoader.GetString( 942353008 ), CompareOptions.IgnoreCase | CompareOptions.IgnoreKanaType | CompareOptions.IgnoreWidth ) != 0 )
                {
                    // Updates only when the result actually changes, which avoids redundant writes
                    // for repeated met results.
                    if ( CultureInfo.CurrentCulture.CompareInfo.Compare( testResult ?? string.Empty, storedResult ?? string.Empty, CompareOptions.IgnoreCase | CompareOptions.IgnoreKanaType | CompareOptions.IgnoreWidth ) != 0 )
                    {
                        if ( !ModellerUtilities.Database.TransactionUpdate( DbUpdate.AttendanceCoalescedResult, coalescedTable, parameters ) )
                        {
                            saved = false;
                            break;
                        }
                        // storedResult follows the database. This matters when a later missed
                        // result has to lock the record.
                        storedResult = testResult;
                    }
                }
            }

            if ( saved )
            {
                ModellerUtilities.Database.TransactionCommit();
            }
            else
            {
                ModellerUtilities.ShowMessage( ModellerUtilities.Database.ExceptionMessage, MessageBoxButtons.OK, MessageBoxIcon.Exclamation );
                ModellerUtilities.Database.TransactionRollBack();
            }

            // The overlay reads coalescedTable, so it is built before the list queries. Without an
            // overlay, the connection is closed and reopened instead.
            if ( CultureInfo.CurrentCulture.CompareInfo.Compare( DesktopBridge.GetProfileString( _desktop, EmbeddedStringLoader.GetString( 942360729 ), EmbeddedStringLoader.GetString( 942360668 ) ), EmbeddedStringLoader.GetString( 942360601 ), CompareOptions.IgnoreCase | CompareOptions.IgnoreKanaType | CompareOptions.IgnoreWidth ) == 0 )
            {
                createCoalescedOverlay( coalescedTable );
            }
            else
            {
                ModellerUtilities.Database.CloseAndOpenConnection();
            }

            // The materialised table was needed only for the loop and the preceding-time lookups.
            ModellerUtilities.Database.DropTable( materialisedTable );

            // Setup the listview
            setupCoalescedColumns( resultsList, EmbeddedStringLoader.GetString( 942351219 ) );
            // The in-memory rows are released now that everything is saved in coalescedTable.
            table.Clear();

            List<string> categories = null;
            // The category list depends on the mode, so the rows follow that mode's categories.
            if ( CultureInfo.CurrentCulture.CompareInfo.Compare( resultType.ToUpper(), EmbeddedStringLoader.GetString( 942372177 ), CompareOptions.IgnoreCase | CompareOptions.IgnoreKanaType | CompareOptions.IgnoreWidth ) == 0 )
            {
                categories = ModellerUtilities.GetColumnValues( DbSelect.ComplianceCategories, null, null, false, 0 );
            }
            else
            {
                categories = ModellerUtilities.GetColumnValues( DbSelect.ResponseTargetCategories, null, null, false, 0 );
            }

            foreach ( string category in categories )
            {
                // A loaded query template is filled with table, category and result, once with the
                // met value and once with the missed value. Untested rows are in neither count.
                int metCount = ModellerUtilities.Database.XCountRecords( string.Format( EmbeddedStringLoader.GetString( 942386562 ), coalescedTable, category, EmbeddedStringLoader.GetString( 942385470 ) ) );
                int missedCount = ModellerUtilities.Database.XCountRecords( string.Format( EmbeddedStringLoader.GetString( 942386562 ), coalescedTable, category, EmbeddedStringLoader.GetString( 942385879 ) ) );

                ListViewItem lstvItem = new ListViewItem();
                lstvItem.Text = EmbeddedStringLoader.GetString( 942392560 );
                lstvItem.SubItems.Add( category );
                // Total tested is met plus missed. For example, 18 met and 6 missed gives a total
                // of 24 and 75 percent.
                lstvItem.SubItems.Add( ( metCount + missedCount ).ToString() );
                lstvItem.SubItems.Add( metCount.ToString() );

                double percent = 0d;
                // Categories with no tested rows show 0 percent instead of dividing by zero.
                if ( metCount + missedCount > 0 )
                {
                    percent = (double)metCount / (double)( metCount + missedCount ) * 100d;
                }
                lstvItem.SubItems.Add( string.Format( EmbeddedStringLoader.GetString( 942386501 ), percent ) );
                resultsList.Items.Add( lstvItem );
            }

            // <All>
            int untestedCount = ModellerUtilities.Database.XCountRecords( string.Format( EmbeddedStringLoader.GetString( 942386507 ), coalescedTable, EmbeddedStringLoader.GetString( 942353008 ) ) );
            // The final row carries the untested count in the third column. Its caption depends on
            // the mode.
            ListViewItem totalItem = new ListViewItem();
            totalItem.Text = EmbeddedStringLoader.GetString( 942392560 );
            if ( CultureInfo.CurrentCulture.CompareInfo.Compare( resultType.ToUpper(), EmbeddedStringLoader.GetString( 942372177 ), CompareOptions.IgnoreCase | CompareOptions.IgnoreKanaType | CompareOptions.IgnoreWidth ) == 0 )
            {
                totalItem.SubItems.Add( ModellerUtilities.ChartCaption );
            }
            else
            {
                totalItem.SubItems.Add( EmbeddedStringLoader.GetString( 942386539 ) );
            }
            totalItem.SubItems.Add( untestedCount.ToString() );
            resultsList.Items.Add( totalItem );

            // The coalesced table is dropped after every count. The overlay, if one was built, was
            // created from a view that has already been dropped.
            ModellerUtilities.Database.DropTable( coalescedTable );
            Cursor.Current = Cursors.Default;
        }

        /// <summary>
        /// Overlay for the coalesced table. It uses the same result theme, scale fallback and
        /// optional hot-spot themes as createComplianceOverlay, but has no property-filter stamping
        /// or schema-column removal.
        /// </summary>
        private void createCoalescedOverlay( String coalescedTable )
        {
            ModellerUtilities.Database.CreateView( ViewType.CoalescedOverlay, string.Empty, coalescedTable );
            string overlayView = ModellerUtilities.Database.CreatedTableOrView;
            int overlay = ModellerUtilities.Database.AddOverlay( _desktop, overlayView, EmbeddedStringLoader.GetString( 942385509 ), ModellerUtilities.DefaultSheetName, ModellerUtilities.ChartScale, true );
            ModellerUtilities.SetupOverlayFormula( _desktop, overlay, EmbeddedStringLoader.GetString( 942385509 ) );
            // The view is dropped once the overlay and its formula are set up.
            ModellerUtilities.Database.DropView( overlayView );

            // The coalesced view presumably already carries the result values the theme keys on,
            // since no stamping pass runs here.
            createResultTheme();

            if ( Math.Abs( ModellerUtilities.ChartScale ) > 0.001 )
            {
                DesktopBridge.SafeSetFloat( _desktop, 5, overlay, EmbeddedStringLoader.GetString( 942407677 ), ModellerUtilities.ChartScale );
            }
            else
            {
                DesktopBridge.SafeSetFloat( _desktop, 5, overlay, EmbeddedStringLoader.GetString( 942407677 ), -0.5 );
            }
            DesktopBridge.InsertOverlayTheme( _desktop, overlay, EmbeddedStringLoader.GetString( 942385916 ), 0 );

            if ( CultureInfo.CurrentCulture.CompareInfo.Compare( DesktopBridge.GetProfileString( _desktop, EmbeddedStringLoader.GetString( 942360934 ), EmbeddedStringLoader.GetString( 942360668 ) ), EmbeddedStringLoader.GetString( 942360601 ), CompareOptions.IgnoreCase | CompareOptions.IgnoreKanaType | CompareOptions.IgnoreWidth ) == 0 )
            {
                createHotSpotTheme( overlay, false );
            }
            if ( CultureInfo.CurrentCulture.CompareInfo.Compare( DesktopBridge.GetProfileString( _desktop, EmbeddedStringLoader.GetString( 942360868 ), EmbeddedStringLoader.GetString( 942360668 ) ), EmbeddedStringLoader.GetString( 942360601 ), CompareOptions.IgnoreCase | CompareOptions.IgnoreKanaType | CompareOptions.IgnoreWidth ) == 0 )
            {
                createHotSpotTheme( overlay, true );
            }
        }

        #endregion AttendanceCoalesced

        #region Content

        /// <summary>
        /// Shows _content as a four-column table. Each non-blank line is split on tabs and needs at
        /// least four fields, or indexing the parts throws. A cell is grey when the field after it
        /// is non-blank, otherwise black. Columns are then auto-sized and narrowed when they do not
        /// fit.
        /// </summary>
        private void displayContentResults()
        {
            resultsList.Columns.Clear();
            resultsList.Columns.Add( EmbeddedStringLoader.GetString( 942380093 ), 60, HorizontalAlignment.Left );
            resultsList.Columns.Add( EmbeddedStringLoader.GetString( 942383349 ), 60, HorizontalAlignment.Left );
            resultsList.Columns.Add( EmbeddedStringLoader.GetString( 942383236 ), 60, HorizontalAlignment.Left );
            resultsList.Columns.Add( EmbeddedStringLoader.GetString( 942383247 ), 60, HorizontalAlignment.Right );

            // Lines are split on '\n'. The Replace removes Environment.NewLine sequences that may
            // remain in a line.
            foreach ( string line in _content.Split( new char[] { '\n' } ) )
            {
                string text = line.Replace( Environment.NewLine, string.Empty );
                if ( !string.IsNullOrWhiteSpace( text ) )
                {
                    ListViewItem lstvItem = new ListViewItem();
                    // Without this, the ListView would paint every subitem in the item's colour
                    // and ignore the per-cell colours below.
                    lstvItem.UseItemStyleForSubItems = false;
                    // Fields 0–3 are used. Anything after the fourth tab is ignored.
                    string[] parts = text.Split( new char[] { '\t' } );
                    lstvItem.Text = parts[0];
                    // The first cell is grey when field 1 is non-blank. formatContentSheet later
                    // copies the grey into Excel by colour name.
                    if ( string.IsNullOrWhiteSpace( parts[1] ) )
                    {
                        lstvItem.ForeColor = Color.Black;
                    }
                    else
                    {
                        lstvItem.ForeColor = Color.Gray;
                    }
                    lstvItem.SubItems.Add( parts[1] );
                    // The second cell's colour depends on field 2 in the same way.
                    if ( string.IsNullOrWhiteSpace( parts[2] ) )
                    {
                        lstvItem.SubItems[1].ForeColor = Color.Black;
                    }
                    else
                    {
                        lstvItem.SubItems[1].ForeColor = Color.Gray;
                    }
                    lstvItem.SubItems.Add( parts[2] );
                    lstvItem.SubItems.Add( parts[3] );
                    resultsList.Items.Add( lstvItem );
                }
            }

            // A width of −1 sizes a column to its longest item. −2 on the last column sizes it to
            // its header or to fill the remaining space.
            resultsList.Columns[0].Width = -1;
            resultsList.Columns[1].Width = -1;
            resultsList.Columns[2].Width = -1;
            resultsList.Columns[3].Width = -2;

            // Available width is the list's width minus a vertical scroll bar, so the columns
            // still fit when a scroll bar appears.
            int availableWidth = resultsList.Width - SystemInformation.VerticalScrollBarWidth;
            // When the auto-sized columns are too wide, the first two are each cut to available /
            // 3.3. For example, 430 available pixels gives 130 each.
            if ( resultsList.Columns[0].Width + resultsList.Columns[1].Width + resultsList.Columns[2].Width + resultsList.Columns[3].Width > availableWidth )
            {
                resultsList.Columns[0].Width = Convert.ToInt32( Math.Floor( availableWidth / 3.3 ) );
                resultsList.Columns[1].Width = Convert.ToInt32( Math.Floor( availableWidth / 3.3 ) );
            }
        }

        #endregion Content

        #region Helpers

        /// <summary>
        /// Replaces the list's contents with the distinct incident types from the table. Clear
        /// comes first so the caller's list never keeps stale entries.
        /// </summary>
        private void fillIncidentTypeList( String tableName, List<string> incidentTypeList )
        {
            incidentTypeList.Clear();
            foreach ( string incidentType in ModellerUtilities.GetColumnValues( DbSelect.IncidentType, tableName, null, false, 0 ) )
            {
                incidentTypeList.Add( incidentType );
            }
        }

        /// <summary>
        /// Same pattern for life-risk categories, using the overlay-load query for them.
        /// </summary>
        private void fillLifeRiskCategoryList( String tableName, List<string> lifeRiskCategoryList )
        {
            lifeRiskCategoryList.Clear();
            foreach ( string lifeRiskCategory in ModellerUtilities.GetColumnValues( DbSelect.GroupByLifeRiskCategoryOverlayLoad, tableName, null, false, 0 ) )
            {
                lifeRiskCategoryList.Add( lifeRiskCategory );
            }
        }

        /// <summary>
        /// Same pattern for incident groups.
        /// </summary>
        private void fillIncidentGroupList( String tableName, List<string> incidentGroupList )
        {
            incidentGroupList.Clear();
            foreach ( string incidentGroup in ModellerUtilities.GetColumnValues( DbSelect.IncidentGroupByOverlayLoad, tableName, null, false, 0 ) )
            {
                incidentGroupList.Add( incidentGroup );
            }
        }

        /// <summary>
        /// A single update rewrites the life-risk categories in the table. Callers run it before
        /// fillLifeRiskCategoryList so the grouping sees the new values.
        /// </summary>
        private void updateLifeRiskCategories( String tableName )
        {
            ModellerUtilities.Database.UpdateData( DbUpdate.LifeRiskCategory, tableName );
        }

        /// <summary>
        /// Twelve right-aligned columns matching the subitem order of the compliance and
        /// response-target rows: label, category (caption from the caller), position, weight,
        /// count, met, percent, then average, deviation, minimum, maximum and median from
        /// addStatistics.
        /// </summary>
        private void setupComplianceColumns( ListView listView, String categoryCaption )
        {
            listView.Columns.Clear();
            listView.Columns.Add( EmbeddedStringLoader.GetString( 942385682 ), 60, HorizontalAlignment.Right );
            listView.Columns.Add( categoryCaption, 60, HorizontalAlignment.Right );
            listView.Columns.Add( EmbeddedStringLoader.GetString( 942385702 ), 60, HorizontalAlignment.Right );
            listView.Columns.Add( EmbeddedStringLoader.GetString( 942385717 ), 60, HorizontalAlignment.Right );
            listView.Columns.Add( EmbeddedStringLoader.GetString( 942366260 ), 60, HorizontalAlignment.Right );
            listView.Columns.Add( EmbeddedStringLoader.GetString( 942385722 ), 60, HorizontalAlignment.Right );
            listView.Columns.Add( EmbeddedStringLoader.GetString( 942359391 ), 50, HorizontalAlignment.Right );
            listView.Columns.Add( EmbeddedStringLoader.GetString( 942386122 ), 60, HorizontalAlignment.Right );
            listView.Columns.Add( EmbeddedStringLoader.GetString( 942386141 ), 60, HorizontalAlignment.Right );
            listView.Columns.Add( EmbeddedStringLoader.GetString( 942346795 ), 60, HorizontalAlignment.Right );
            listView.Columns.Add( EmbeddedStringLoader.GetString( 942386146 ), 60, HorizontalAlignment.Right );
            listView.Columns.Add( EmbeddedStringLoader.GetString( 942386164 ), 60, HorizontalAlignment.Right );
        }

        /// <summary>
        /// Five columns matching the coalesced rows: label, category, tested total, met and
        /// percent.
        /// </summary>
        private void setupCoalescedColumns( ListView listView, String categoryCaption )
        {
            listView.Columns.Clear();
            listView.Columns.Add( EmbeddedStringLoader.GetString( 942385682 ), 60, HorizontalAlignment.Right );
            listView.Columns.Add( categoryCaption, 60, HorizontalAlignment.Right );
            listView.Columns.Add( EmbeddedStringLoader.GetString( 942366272 ), 60, HorizontalAlignment.Right );
            listView.Columns.Add( EmbeddedStringLoader.GetString( 942385722 ), 60, HorizontalAlignment.Right );
            listView.Columns.Add( EmbeddedStringLoader.GetString( 942359391 ), 50, HorizontalAlignment.Right );
        }

        /// <summary>
        /// Builds the weight text for a category record. It appends 'R' when the record's relative
        /// column, upper-cased, equals a loaded value, then appends the weight column. A DBNull
        /// relative column gives no prefix.
        /// </summary>
        private string describeCategory( DataRow categoryRow )
        {
            StringBuilder builder = new StringBuilder();
            if ( categoryRow[EmbeddedStringLoader.GetString( 942351154 )] != DBNull.Value )
            {
                string relative = Convert.ToString( categoryRow[EmbeddedStringLoader.GetString( 942351154 )] );
                if ( CultureInfo.CurrentCulture.CompareInfo.Compare( relative.ToUpper(), EmbeddedStringLoader.GetString( 942347889 ), CompareOptions.IgnoreCase | CompareOptions.IgnoreKanaType | CompareOptions.IgnoreWidth ) == 0 )
                {
                    // This is the same 'R' marker position the rule-based views put in front of
                    // relative weights, here as a literal character.
                    builder.Append( 'R' );
                }
            }
            // Appending a DBNull value adds nothing, because DBNull converts to an empty string.
            builder.Append( categoryRow[EmbeddedStringLoader.GetString( 942351143 )] );
            return builder.ToString();
        }

        /// <summary>
        /// Appends percent and the five time statistics. Nothing is added when count is 0, and
        /// deviation is left blank when count is 1, since one value has no spread.
        /// </summary>
        private void addStatistics( ListViewItem lstvItem, int count, double percent, double average, double deviation, double minimum, double maximum, double median )
        {
            if ( count > 0 )
            {
                lstvItem.SubItems.Add( string.Format( EmbeddedStringLoader.GetString( 942383196 ), percent ) );
                lstvItem.SubItems.Add( formatMinutes( average ) );
                // The blank keeps the minimum, maximum and median in their columns when deviation
                // is missing.
                if ( count > 1 )
                {
                    lstvItem.SubItems.Add( formatMinutes( deviation ) );
                }
                else
                {
                    lstvItem.SubItems.Add( string.Empty );
                }
                lstvItem.SubItems.Add( formatMinutes( minimum ) );
                lstvItem.SubItems.Add( formatMinutes( maximum ) );
                lstvItem.SubItems.Add( formatMinutes( median ) );
            }
        }

        /// <summary>
        /// Formats minutes from TimeSpan parts, using the hours format when the Hours component is
        /// above zero. Hours excludes whole days, so 1500 minutes (1 day and 1 hour) shows with 1
        /// hour. For example, 75.5 minutes uses 1, 15 and 30; 45.25 minutes uses 45 and 15 in the
        /// two-part format.
        /// </summary>
        private string formatMinutes( double minutes )
        {
            TimeSpan span = TimeSpan.FromMinutes( minutes );
            // Values under an hour use the two-part minutes-and-seconds format. Negative values
            // also land there, because their Hours is not above zero.
            if ( span.Hours > 0 )
            {
                return string.Format( EmbeddedStringLoader.GetString( 942383203 ), span.Hours, span.Minutes, span.Seconds );
            }
            return string.Format( EmbeddedStringLoader.GetString( 942383110 ), span.Minutes, span.Seconds );
        }

        #endregion Helpers
    }
}
