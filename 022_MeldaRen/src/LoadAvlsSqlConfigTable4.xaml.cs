/*
 * Prepares the AVLS query on the SQL Server source while the page is being built. It uses either
 * the custom SQL or a query built from the column names, date range and statuses held on
 * LoadWindow, and stores the returned record count in LoadWindow.SqlRecordCount. The count sets
 * the page's state: with zero records Next is disabled and a bold message asks for a different
 * table, and with any other count the count is reported and Next is enabled. Next passes the
 * prepared source on to the overlay selection page, and Back and Cancel go back or close the host
 * window.
 */
using System;
using System.Runtime.InteropServices;
using System.Windows;
using System.Windows.Documents;
using  Talbenor.SIS.GisLink.Library;

namespace MeldaRen
{
    /// <summary>
    /// Interaction logic for LoadAvlsSqlConfigTable4.xaml
    /// </summary>
    public partial class LoadAvlsSqlConfigTable4
    {
        private IntPtr _hSis = IntPtr.Zero;

        private DbSqlServer SqlDb;
        private Desktop TheSis;

        public LoadAvlsSqlConfigTable4(DbSqlServer Db)
            {
                InitializeComponent();
                // Captures the window that is active while the page is built, so that Cancel can
                // later close that window by this handle.
                _hSis = GetActiveWindow();

                SqlDb = Db;

                TheSis = (Desktop)Application.Current.Properties["TheSis"];
                
                // The query is prepared in the constructor so the count is known before the page
                // shows. The custom branch passes none of the column, date or status settings.
                if (LoadWindow.UseCustomSql)
                {
                    LoadWindow.SqlRecordCount = 
                        SqlDb.SetupAvlsCustomSql(LoadWindow.CustomSql);
                }
                else
                {
                    LoadWindow.SqlRecordCount =
                        SqlDb.SetupAvlsSql(LoadWindow.CallsignColumn, LoadWindow.XColumn,
                            LoadWindow.YColumn, LoadWindow.SpeedColumn,
                            LoadWindow.DistanceColumn, LoadWindow.DateTime1Column,
                            LoadWindow.DateTime2Column, LoadWindow.BearingColumn,
                            LoadWindow.StatusColumn, LoadWindow.DateOnAFter,
                            LoadWindow.DateBefore, LoadWindow.Statuses);
                }

                if (LoadWindow.SqlRecordCount == 0)
                {
                    NextButton.IsEnabled = false;
                    // Clearing Text removes any earlier content, so the bold Run and the two lines
                    // added after it become the only inlines.
                    StatusText.Text = null;
                    if (LoadWindow.UseCustomSql)
                    {
                        StatusText.Inlines.Add(
                            new Run("SQL query returned no records")
                                {FontWeight = FontWeights.Bold});
                    }
                    else
                    {
                        StatusText.Inlines.Add(
                            new Run(string.Format("Table {0}.{1} has no records",
                                SqlDb.Schema, SqlDb.TableName))
                                {FontWeight = FontWeights.Bold});
                    }

                    StatusText.Inlines.Add("\n");
                    StatusText.Inlines.Add("Please select a different table");
                }
                else
                {
                    if (LoadWindow.UseCustomSql)
                    {
                        StatusText.Text =
                            string.Format("SQL Query will load {0} records",
                                LoadWindow.SqlRecordCount);
                    }
                    else
                    {
                        StatusText.Text = 
                            string.Format("Table {0}.{1} has {2} records",
                            SqlDb.Schema, SqlDb.TableName, LoadWindow.SqlRecordCount);
                    }
                        
                    NextButton.IsEnabled = true;
                }

            }

        [DllImport("user32.dll", CharSet = CharSet.Auto, ExactSpelling = true)]
        static private extern IntPtr GetActiveWindow();

        private void Back_OnClick(object sender, RoutedEventArgs e)
        {
                NavigationService.GoBack();
            }

        private void Cancelclick(object sender, RoutedEventArgs e)
        {
                WindowUtils.CloseWindowByHandle(_hSis);
            }

        private void Next_OnClick(object sender, RoutedEventArgs e)
        {
                // A non-null AvlsSqlData is what later makes LoadPageLoad read from SQL instead of
                // from files.
                LoadWindow.AvlsSqlData = SqlDb;
                NavigationService.Navigate(new LoadPageSelectOverlay());
            }
        }
    }
