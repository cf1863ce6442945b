/*
 * Lets the user choose a routing expression whose quoted default speed the apply page uses, and
 * whether default speeds are set and existing values overwritten. The tree is filled according to
 * the road type chosen on the overlay page. Next saves the choices to the profile and to
 * ApplyWindow, then opens the apply page, which starts applying as soon as it loads.
 */
using System;
using System.Linq;
using System.Runtime.InteropServices;
using System.Windows;
using System.Windows.Controls;
using Talbenor.Routing;
using Talbenor.SIS.GisLink.Library;

namespace MeldaRen
{
    public partial class ApplyPageSpeedDefaults : Page
    {
        #region Dll imports

        [DllImport("user32.dll", EntryPoint = "GetActiveWindow")]
        private static extern IntPtr GetActiveWindow();

        #endregion

        #region Private fields

        private Desktop _desktop = null;

        /// <summary>
        /// Window that was active when the page was created; Cancel closes it.
        /// </summary>
        private IntPtr _activeHandle = IntPtr.Zero;

        #endregion

        #region Constructor

        public ApplyPageSpeedDefaults()
        {
            this.InitializeComponent();

            // This will get the window that this main dialog has been opened from
            // i.e. the SIS application.
            this._activeHandle = GetActiveWindow();

            // Get the host application.
            this._desktop = (Desktop)Application.Current.Properties[Loader.HostAppPropert];

            // Get the last selected routing expression.
            string lastSelectedExpression = this._desktop.GetProfileStr(Loader.RoutingExpressionPropertyText,
                string.Empty);

            this.nextButton.IsEnabled = true;
            // Link and arc overlays each list the expressions for their default id, then the
            // wildcard set, with the last chosen expression passed along. Any other road type
            // leaves the tree unfilled and disables Next.
            switch (ApplyWindow.RoadType)
            {
                case Loader.RoadLinkType:
                    SisUtils.PopulateTree(this._desktop,
                        this.routingTree,
                        Loader.DefaultRoadLinkId,
                        lastSelectedExpression);
                    SisUtils.PopulateTree(this._desktop,
                        this.routingTree,
                        Loader.LinkWildCard,
                        lastSelectedExpression);
                    break;

                case Loader.RoadArcType:
                    SisUtils.PopulateTree(this._desktop,
                        this.routingTree,
                        Loader.DefaultRoadArcId,
                        lastSelectedExpression);
                    SisUtils.PopulateTree(this._desktop,
                        this.routingTree,
                        Loader.LinkWildCard,
                        lastSelectedExpression);
                    break;
                default:
                    this.statusLabel.Content = Loader.SavedExpressionExpectations;
                    this.nextButton.IsEnabled = false;
                    break;
            }

            this.setDefaultSpeedsCheck.IsChecked = (this._desktop.GetProfileStr(Loader.ExistingValuesPropertyText,
                Loader.DefaultFalseStub).ToUpper() == Loader.DefaultTrueStub) ? true : false;
            this.overwriteExistingCheck.IsChecked = (this._desktop.GetProfileStr(Loader.OverwritePropertyText,
                Loader.DefaultFalseStub).ToUpper() == Loader.DefaultTrueStub) ? true : false;

        }

        #endregion

        #region Event handlers

        private void OnBackClick(object sender,
            RoutedEventArgs e)
        {
            this.NavigationService.GoBack();
        }

        private void OnCancelClick(object sender,
            RoutedEventArgs e)
        {
            WindowUtils.CloseWindowByHandle(this._activeHandle);
        }

        /// <summary>
        /// DefaultRoutingExpression is cleared first, so with no selection, or an item whose tag is
        /// null, it stays null and the apply page logs that no expression was chosen. The profile
        /// stores the expression's FullName, which the constructor passes back to PopulateTree,
        /// while ApplyWindow gets the expression text itself.
        /// </summary>
        private void OnNextClick(object sender,
            RoutedEventArgs e)
        {
            // Check for a selection.
            ApplyWindow.DefaultRoutingExpression = null;
            TreeViewItem selectedItem = (TreeViewItem)this.routingTree.SelectedItem;
            if (selectedItem != null)
            {
                // Set the path property.
                RoutingExpression tempExpression = (RoutingExpression)selectedItem.Tag;
                if (tempExpression != null)
                {
                    this._desktop.SetProfileStr(Loader.RoutingExpressionPropertyText,
                        tempExpression.FullName);

                    // Tell the other pages.
                    ApplyWindow.DefaultRoutingExpression = tempExpression.Expression;
                }
            }

            string propertyValue = Loader.DefaultFalseStub;
            if (this.setDefaultSpeedsCheck.IsChecked == true)
            {
                propertyValue = Loader.DefaultTrueStub;
            }
            this._desktop.SetProfileStr(Loader.ExistingValuesPropertyText,
                propertyValue);
            // The two options are saved independently; overwrite only has an effect on the apply
            // page when default speeds are set.
            ApplyWindow.SetDefaultSpeeds = this.setDefaultSpeedsCheck.IsChecked == true ? true : false;

            propertyValue = Loader.DefaultFalseStub;
            if (this.overwriteExistingCheck.IsChecked == true)
            {
                propertyValue = Loader.DefaultTrueStub;
            }
            this._desktop.SetProfileStr(Loader.OverwritePropertyText,
                propertyValue);
            ApplyWindow.OverwriteExisting = this.overwriteExistingCheck.IsChecked == true ? true : false;

            // Navigate to next page
            this.NavigationService.Navigate(new ApplyPageApply());
        }

        #endregion
    }
}
