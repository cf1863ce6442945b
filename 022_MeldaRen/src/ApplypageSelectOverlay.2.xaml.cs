using System;
using System.Text.RegularExpressions;
using System.Windows;
using System.Windows.Controls;
using System.Web.Script.Serialization;
using System.Runtime.InteropServices;
using Talbenor.SIS.GisLink.Library;

namespace MeldaRen
{
    /// <summary>
    /// Implementation of ApplyPageSelectOverlay
    /// </summary>
    public partial class ApplyPageSelectOverlay : System.Windows.Controls.Page
    {
        //SIS object types and overlay status
        private const int ObjTypeOverlay = 5;
        /// <summary>
        /// Object type and status codes passed to the SIS Get and Set calls. A status of 3 means
        /// the overlay is editable.
        /// </summary>
        private const int ObjTypeDataset = 6;
        private const int ObjTypeSchema = 11;
        private const int ObjTypeSchemaColumn = 12;
        private const int OverlayStatusEdit = 3;

        private IntPtr _windowPointer = IntPtr.Zero;
        private Desktop _sis;                        //SIS.GisLink session
        
        private int _overlayNo = -1;
        private string _roadType = "UNKNOWN";
        private string _roadIdAttribute = "";

        //Win32 API - we need this as at the time we run this dialog, the SIS window does not have the focus
        //            this prevents us from closing the dialog after the process has finished
        [DllImport("user32.dll")]
        private static extern IntPtr GetActiveWindow();

        public ApplyPageSelectOverlay()
        {
            InitializeComponent();
            _windowPointer = GetActiveWindow();
            _sis = (Desktop)System.Windows.Application.Current.Properties["Desktop"];

            //read stored profile data - AVLS::RoadOverlay$
            string PrefOverlayName = _sis.GetProfileStr("AVLS::RoadOverlay$", "");
            // The overlay is looked up again by its saved name, because overlay numbers can differ
            // from one session to the next.
            int OverlayFound = SisUtils.OverlayInSwd(_sis, PrefOverlayName);
            string RoadType, RoadIdAttribute;

            RoadType = SisUtils.OverlayType(_sis, OverlayFound, out RoadIdAttribute);
            // UNKNOWN means this is not a road dataset, or the saved overlay was not found. The
            // page then keeps _overlayNo at -1, and Next refuses to go on.
            if (RoadType != "UNKNOWN")
            {
                TextBoxOverlay.Text = PrefOverlayName;
                _overlayNo = OverlayFound;
                _roadType = RoadType;
                _roadIdAttribute = RoadIdAttribute;

                //populate schema combo to show float columns from the preferred overlay
                PopulateSchemaCombo(ComboBoxSpeedColumn, _overlayNo);
            }

            // This profile key is spelled with a double "n", and SaveSettings writes the same
            // spelling. Both must change together, or the saved column is lost.
            ComboBoxSpeedColumn.Text = _sis.GetProfileStr("AVLS::SpeedColumnn$","");
            CheckBoxMinValue.IsChecked = (_sis.GetProfileStr("AVLS::applyMin$", "NO").ToUpper() == "YES") ? true : (bool?)false;
            CheckBoxMaxValue.IsChecked = (_sis.GetProfileStr("AVLS::applyMax$", "NO").ToUpper() == "YES") ? true : (bool?)false;
            CheckBoxRange.IsChecked = (_sis.GetProfileStr("AVLS::applyRange$", "NO").ToUpper() == "YES") ? true : (bool?)false;
            CheckBoxStDev.IsChecked = (_sis.GetProfileStr("AVLS::applyStDev$", "NO").ToUpper() == "YES") ? true : (bool?)false;
            if (_sis.GetProfileStr("AVLS::units$", "MPH").ToUpper() == "MPH")
            {
                RadioButtonMph.IsChecked = true;
            }
            else
            {
                RadioButtonKph.IsChecked = true;
            }

            // Only the whole-dataset choice is restored here. A saved "Yes" leaves both options
            // unchecked, so the user has to choose again.
            if (_sis.GetProfileStr("AVLS::useOverlayFilter$","NO").ToUpper() =="NO")
            {
                RadioButtonWholeDataset.IsChecked = true;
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
            if (OkToGo())
            {
                SaveSettings();
                NavigationService.Navigate(new ApplyPageSpeedDefaults());
            }
        }

        //=================================================================
        private void ButtonSelectOverlay_Click(object sender, RoutedEventArgs e)
        {
            try
            {

                //note the MainWindow of the gui in AVLS has Topmost=true, set to false or it will be hidden by the window below
                System.Windows.Application.Current.MainWindow.Topmost = false;

                //call ShowUI function to request user choose the road overlay
                string result = _sis.ShowUI("PickOverlay", "{\"Title\":\"Select the roads overlay\"}");

                JavaScriptSerializer serializer = new JavaScriptSerializer();
                JsonShowUiResponse uir = serializer.Deserialize<JsonShowUiResponse>(result);

                // If the picker is cancelled or fails to parse, the exception is swallowed and the
                // current selection stays as it was.
                int nOverlay = Convert.ToInt32(uir.PickedOverlay);
                string strOverlayName = _sis.GetStr(ObjTypeOverlay, nOverlay, "_name$");

                //check this dataset has a road data
                string RoadType;
                string RoadIdAttribute;

                RoadType = SisUtils.OverlayType(_sis, nOverlay, out RoadIdAttribute);
                if (RoadType == "UNKNOWN")
                {
                    MessageBox.Show(string.Format("Do not recognise '{0}' as a road dataset", strOverlayName), Loader.AddInName, 
                        System.Windows.MessageBoxButton.OK, System.Windows.MessageBoxImage.Exclamation);
                }
                else
                {
                    //overlay needs to be editable, we will be overwriting speeds later
                    if (OverlayEditable(nOverlay))
                    {
                        //save the dataset name in the profile
                        _sis.SetProfileStr("AVLS::RoadOverlay$", strOverlayName);

                        //update the screen
                        TextBoxOverlay.Text = strOverlayName;
                        _overlayNo = nOverlay;
                        _roadType = RoadType;
                        _roadIdAttribute = RoadIdAttribute;

                        //populate schema control
                        PopulateSchemaCombo(ComboBoxSpeedColumn, _overlayNo);
                    }
                    else
                    {
                        MessageBox.Show("Overlay cannot be made editable", Loader.AddInName,
                            System.Windows.MessageBoxButton.OK, System.Windows.MessageBoxImage.Exclamation);
                    }
                }
            }
            catch (Exception)
            { }
            finally 
            {
                //the SIS window takes the focus after a PickOverlay
                //need to bring us back into focus at the end or the finish button will fail to
                //close the app...
                Utils.ActivateWindow(_windowPointer);
                System.Windows.Application.Current.MainWindow.Topmost = true;
            }
        }

        //=================================================================
        private void PopulateSchemaCombo(System.Windows.Controls.ComboBox cb, int overlayNo)
        {
            //clear out old content
            cb.Items.Clear();

            // The filter option is enabled by default. It is turned off below only when a real
            // overlay has neither a filter nor a locus. With no overlay the method returns before
            // that check.
            RadioButtonOverlayFilters.IsEnabled = true;

            if (overlayNo == -1)
            {
                return;
            }

            try
            {
                //pull down schema, which is stored in the ds
                int DatasetNo = _sis.GetInt(ObjTypeOverlay, overlayNo, "_nDataset&");
                string AttributesName = _sis.GetStr(ObjTypeDataset, DatasetNo, "_attributes$");
                
                //GetOverlaySchema fills the local app with the name of the schema that the ds is using
                _sis.GetOverlaySchema(overlayNo, "AVLS");
                
                //LoadSchema actually loads the information contained in the named schema into the current app memory
                _sis.LoadSchema("AVLS");

                int NumColumns = _sis.GetInt(ObjTypeSchema, 0, "_nColumns&");
                for (int i = 0; i < NumColumns; i++)
                {
                    string TheFormula = _sis.GetStr(ObjTypeSchemaColumn, i, "_formula$");
                    // Only plain user float columns are offered. Formulas with expressions and
                    // system columns starting with "_" are left out.
                    if (IsSimpleFloatProperty(TheFormula))
                    {
                        cb.Items.Add(TheFormula);
                    }
                }
            }
            catch
            {
                MessageBox.Show(string.Format("Error getting schema for overlay {0}", overlayNo), Loader.AddInName,
                    MessageBoxButton.OK, MessageBoxImage.Exclamation);

                cb.Items.Clear();
            }

            //if the overlay does not have filters or a locus, then disable use overlay filters radio button
            if (OverlayHasFilterOrLocus(overlayNo))
            {
                RadioButtonOverlayFilters.IsEnabled = true;
            }
            else
            {
                RadioButtonOverlayFilters.IsEnabled = false;
                //and force the selection to whole dataset if we were trying to use filters before
                if (RadioButtonOverlayFilters.IsChecked == true)
                {
                    RadioButtonWholeDataset.IsChecked = true;
                }
            }
        }

        //=================================================================
        private bool IsSimpleFloatProperty(string formula)
        {
            //if its just text + # then its a simple property
            if (Regex.IsMatch(formula, @"^\w+#$") == true)
            {
                if (formula.StartsWith("_") == false)   //but not if its a system column like _length#
                {
                    return true;
                }
                else
                {
                    return false;
                }
            } 
            else 
            {
                return false;
            }
        }

        //=================================================================
        private void ComboBoxSpeedColumn_TextChanged(object sender, System.Windows.Controls.TextChangedEventArgs e)
        {
            string newText = ComboBoxSpeedColumn.Text;
            if (!string.IsNullOrEmpty(newText))
            {
                if (!newText.EndsWith("#"))
                {
                    newText += "#";
                }

                //if they type in one of the option columns, warn them that they might be overwriting them
                if (newText.EndsWith("_Min#") || newText.EndsWith("_Max#") || newText.EndsWith("_Range#") || newText.EndsWith("_StDev#"))
                {
                    MessageBox.Show("Are you sure that is the correct column to receive average speed?", Loader.AddInName,
                        MessageBoxButton.OK, MessageBoxImage.Question);
                }
            }
        }

        //=================================================================
        private bool OverlayHasFilterOrLocus(int overlayNo)
        {
            try
            {
                // Success is decided by whether the call throws. When the overlay has no filter,
                // the call is expected to raise.
                _sis.GetOverlayFilter(overlayNo, "OverlayFilter");
                return true;
            }
            catch { }

            try
            {
                _sis.GetOverlayLocus(overlayNo, "OverlayLocus");
                return true;
            }
            catch { }

            return false;
        }

        //=================================================================
        private bool OkToGo()
        {
            bool AllOk = true;
            string ErrMsg = null;

            if (_overlayNo == -1)
            {
                AllOk = false;
                ErrMsg = "No road overlay selected";
            }
            else if (OverlayEditable(_overlayNo) == false)
            {
                AllOk = false;
                ErrMsg = "Road overlay cannot be made editable";
            }

            if (AllOk)
            {
                string TgtColName = ComboBoxSpeedColumn.Text;
                
                // A name typed without # is checked as if it had one. This matches SaveSettings,
                // which removes the # to form the stub.
                if (!TgtColName.EndsWith("#"))          //attribute must end in #
                {
                    if (!IsSimpleFloatProperty(TgtColName + "#"))
                    {
                        AllOk = false;
                        ErrMsg = "Invalid speed property";
                    }
                }
                else 
                {
                    if (IsSimpleFloatProperty(TgtColName) == false)
                    {
                        AllOk = false;
                        ErrMsg = "Invalid speed property";
                    }
                }
            }

            if (AllOk)
            {
                // IsChecked.Value throws if a radio button is in the indeterminate state. These
                // buttons are two-state, so that never happens here.
                if (RadioButtonMph.IsChecked.Value == false)
                {
                    if (RadioButtonKph.IsChecked.Value == false)
                    {
                        AllOk = false;
                        ErrMsg = "Speed unit not selected";
                    }
                }
            }

            if (AllOk)
            {
                if (RadioButtonWholeDataset.IsChecked.Value == false)
                {
                    if (RadioButtonOverlayFilters.IsChecked.Value == false)
                    {
                        AllOk = false;
                        ErrMsg = "'Apply speeds to' not selected";
                    }
                }
            }

            //show error message if required
            if (ErrMsg != null)
            {
                MessageBox.Show(ErrMsg, Loader.AddInName, MessageBoxButton.OK, MessageBoxImage.Exclamation);
            }

            return AllOk;
        }

        //=================================================================
        private bool OverlayEditable(int OverlayNo)
        {
            bool OverlayOk = true;

            try
            {
                // Editing is tried in steps: set the status, and if that does not hold, mark the
                // dataset as owned and try again. Every step is read back, because a Set call can
                // finish without changing the status.
                if (_sis.GetInt(ObjTypeOverlay, OverlayNo, "_status&") != OverlayStatusEdit)
                {
                    //not available for editing, try to set it to AV_Edit
                    _sis.SetInt(ObjTypeOverlay, OverlayNo, "_status&", OverlayStatusEdit);
                    if (_sis.GetInt(ObjTypeOverlay, OverlayNo, "_status&") != OverlayStatusEdit)
                    {
                        //still could not change status to AV_Edit, try and make it editable by returning view to edit...
                        int DatasetNo = _sis.GetInt(ObjTypeOverlay, OverlayNo, "_nDataset&");
                        _sis.SetInt(ObjTypeDataset, DatasetNo, "_bOwned&", Convert.ToInt32(true));

                        //and now retry setting the status...
                        _sis.SetInt(ObjTypeOverlay, OverlayNo, "_status&", OverlayStatusEdit);
                        if (_sis.GetInt(ObjTypeOverlay, OverlayNo, "_status&") != OverlayStatusEdit)
                        {
                            OverlayOk = false;
                        }
                    }
                }
            }
            catch
            {
                OverlayOk = false;
            }

            return OverlayOk;
        }

        //=================================================================
        private void SaveSettings()
        {
            //save the name of the overlay chosen, we will be picking this up on next load of the tool
            _sis.SetProfileStr("AVLS::RoadOverlay$", TextBoxOverlay.Text);
            _sis.SetProfileStr("AVLS::SpeedColumnn$", ComboBoxSpeedColumn.Text);
            string strUnits = "MPH";
            if (RadioButtonMph.IsChecked == false)
            {
                strUnits = "KPH";
            }

            _sis.SetProfileStr("AVLS::units$", strUnits);
            string strPartial = "No";
            if (RadioButtonOverlayFilters.IsChecked == true)
            {
                strPartial = "Yes";
            }
            _sis.SetProfileStr("AVLS::useOverlayFilter$", strPartial);

            string ApplItem;
            if (CheckBoxMinValue.IsChecked == true)
            {
                ApplItem = "YES";
            }
            else
            {
                ApplItem = "NO";
            }
            _sis.SetProfileStr("AVLS::applyMin$", ApplItem);

            if (CheckBoxMaxValue.IsChecked == true)
            {
                ApplItem = "YES";
            }
            else
            {
                ApplItem = "NO";
            }
            _sis.SetProfileStr("AVLS::applyMax$", ApplItem);

            if (CheckBoxRange.IsChecked == true)
            {
                ApplItem = "YES";
            }
            else
            {
                ApplItem = "NO";
            }
            _sis.SetProfileStr("AVLS::applyRange$", ApplItem);

            if (CheckBoxStDev.IsChecked == true)
            {
                ApplItem = "YES";
            }
            else
            {
                ApplItem = "NO";
            }
            _sis.SetProfileStr("AVLS::applyStDev$", ApplItem);

            //save to global variables also
            ApplyWindow.RoadOverlayNo = _overlayNo;
            ApplyWindow.RoadType = _roadType;
            ApplyWindow.RoadIdAttribute = _roadIdAttribute;
            // The stub keeps the typed text, minus any trailing #. The apply page adds suffixes
            // such as "_Min#" to it.
            ApplyWindow.RoadSpeedAttributeStub = ComboBoxSpeedColumn.Text;

            if (ApplyWindow.RoadSpeedAttributeStub.EndsWith("#"))
            {
                ApplyWindow.RoadSpeedAttributeStub = ApplyWindow.RoadSpeedAttributeStub.Substring(0, ApplyWindow.RoadSpeedAttributeStub.Length - 1);
            }

            ApplyWindow.ApplyMin = (CheckBoxMinValue.IsChecked == true) ? true : false;
            ApplyWindow.ApplyMax = (CheckBoxMaxValue.IsChecked == true) ? true : false;
            ApplyWindow.ApplyRange = (CheckBoxRange.IsChecked == true) ? true : false;
            ApplyWindow.ApplyStDev = (CheckBoxStDev.IsChecked == true) ? true : false;

            ApplyWindow.UnitsMph = (RadioButtonMph.IsChecked == true) ? true : false;
            // The apply page reads these static values. They must be set before navigating, which
            // is why NextButton_Click calls this first.
            ApplyWindow.WholeDataset = (RadioButtonWholeDataset.IsChecked == true) ? true : false;
        }
 
    }
}
