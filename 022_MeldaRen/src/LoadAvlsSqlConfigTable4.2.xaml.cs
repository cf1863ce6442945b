/*
 * Last step of the column-based or custom-SQL AVLS path. The constructor asks the DbSqlServer to
 * prepare the query and shows how many records it will read. The query comes either from the
 * custom SQL or from the column names, date bounds and statuses that earlier pages left in static
 * LoadWindow fields. The returned count is kept in LoadWindow.SqlRecordCount, and a count of zero
 * disables Next. Next hands the prepared database object to LoadWindow.AvlsSqlData and goes on to
 * LoadPageSelectOverlay.
 */
using System;
using System.Data.SqlClient;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Documents;
using System.Windows.Navigation;
using Talbenor.SIS.GisLink.Library;

namespace MeldaRen
{
    public partial class LoadAvlsSqlConfigTable4 : Page
    {
        private DbSqlServer _db;
        private Desktop _sis;
        IntPtr _windowPointer = IntPtr.Zero;
        [System.Runtime.InteropServices.DllImport("user32.dll")]
        static extern IntPtr GetActiveWindow();

        public LoadAvlsSqlConfigTable4(DbSqlServer Db)
        {
            InitializeComponent();
            _windowPointer = GetActiveWindow();

            _db = Db;
            _sis = (Desktop)Application.Current.Properties["Desktop"];
            
            // UseCustomSql picks which setup call runs. Both return the record count that is
            // stored in SqlRecordCount.
            if (LoadWindow.UseCustomSql)
            {
                LoadWindow.SqlRecordCount = _db.SetupAvlsCustomSql(LoadWindow.CustomSql);
            }
            else
            {
                // DateOnAFter and DateBefore arrive as null when no bound was set, and otherwise
                // as yyyy-MM-ddT00:00:00 strings.
                LoadWindow.SqlRecordCount = _db.SetupAvlsSql(LoadWindow.CallsignColumn, LoadWindow.XColumn, LoadWindow.YColumn, LoadWindow.SpeedColumn, LoadWindow.DistanceColumn, LoadWindow.DateTime1Column, LoadWindow.DateTime2Column, LoadWindow.BearingColumn, LoadWindow.StatusColumn, LoadWindow.DateOnAFter, LoadWindow.DateBefore, LoadWindow.Statuses);
            }

            // With no records there is nothing to load, so Next is disabled and the user has to go
            // Back and change the conditions.
            if (LoadWindow.SqlRecordCount == 0)
            {
                NextButton.IsEnabled                    = false;
                // Clearing Text first makes the bold message and the hint below replace any
                // earlier summary instead of being appended to it.
                TextBlockSummary.Text                   = null;
                if (LoadWindow.UseCustomSql)
                { 
                    TextBlockSummary.Inlines.Add(new Run("No records will be read using the custom SQL") { FontWeight = FontWeights.Bold });
                }
                else
                { 
                    TextBlockSummary.Inlines.Add(new Run(String.Format("No records will be read from [{0}].{1}", _db.Schema, _db.TableName)) { FontWeight = FontWeights.Bold });
                }
                // Leaves a blank line between the bold message and the hint.
                TextBlockSummary.Inlines.Add("\n\n");
                TextBlockSummary.Inlines.Add("Check SQL conditions");
            }
            else
            {
                if (LoadWindow.UseCustomSql)
                { 
                    TextBlockSummary.Text                = String.Format("Custom SQL will read {0} records", LoadWindow.SqlRecordCount); 
                }
                else
                { 
                    // The count is placeholder {2} although it comes first in the text. For
                    // example, schema dbo, table T and 1200 records give "1200 records will be
                    // read from [dbo].T".
                    TextBlockSummary.Text                = String.Format("{2} records will be read from [{0}].{1}", _db.Schema, _db.TableName, LoadWindow.SqlRecordCount); 
                }
                NextButton.IsEnabled                    = true;
            }
        }

        /// <summary>
        /// Navigate back to the previous page
        /// </summary>
        private void BackButton_Click(object sender, RoutedEventArgs e)
        {
            this.NavigationService.GoBack();
        }


        /// <summary>
        /// Cancel button clicked
        /// </summary>
        private void CancelButton_Click(object sender, RoutedEventArgs e)
        {
            Utils.CloseWindowWithPointer(_windowPointer);
        }


        /// <summary>
        /// Next button clicked
        /// </summary>
        private void NextButton_Click(object sender, RoutedEventArgs e)
        {
            // Stores the same prepared object the count came from, so the later pages read the
            // query set up here.
            LoadWindow.AvlsSqlData = _db;
            this.NavigationService.Navigate(new LoadPageSelectOverlay());
        }

    }
}
