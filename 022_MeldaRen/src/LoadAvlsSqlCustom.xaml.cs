/*
 * Lets the user enter a custom AVLS SQL query against the given SQL Server connection. The text
 * box is pre-filled from the profile key "AvlsSqlCustomQuery". Next checks the text with
 * DbSqlServer.CheckCustomSql, shows a warning and stays on the page if the check fails, and
 * otherwise saves the text to the profile and opens LoadAvlsSqlConfigTable4 with the same
 * connection.
 */
using System;
using System.Runtime.InteropServices;
using System.Windows;
using Talbenor.SIS.GisLink.Library;

namespace MeldaRen
{
    /// <summary>
    /// Interaction logic for LoadAvlsSqlCustom.xaml
    /// </summary>
    public partial class LoadAvlsSqlCustom
    {
        private IntPtr _hSis = IntPtr.Zero;

        private DbSqlServer SqlDb;
        private Desktop TheSis;

        public LoadAvlsSqlCustom(DbSqlServer Db)
            {
                InitializeComponent();
                _hSis = GetActiveWindow();

                SqlDb = Db;

                TheSis = (Desktop)Application.Current.Properties["TheSis"];

                string sqlString = TheSis.GetProfileStr("AvlsSqlCustomQuery",
                    string.Empty);
                // Only a non-empty saved query replaces whatever the text box starts with.
                if (sqlString != string.Empty)
                {
                    SqlTextBox.Text = sqlString;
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
                string msg;
                
                if (!DbSqlServer.CheckCustomSql(SqlTextBox.Text, out msg))
                {
                    MessageBox.Show(msg, Loader.AddInName,
                        MessageBoxButton.OK, MessageBoxImage.Warning);
                    return;
                }
                
                // The profile is written only after the check passes, so the value saved there is
                // one that passed the check.
                TheSis.SetProfileStr("AvlsSqlCustomQuery", SqlTextBox.Text);
                
                // The next page runs the query and counts its records.
                NavigationService.Navigate(new LoadAvlsSqlConfigTable4(SqlDb));
            }
        }
    }
