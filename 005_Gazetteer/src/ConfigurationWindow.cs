/*
 * Keeps a working copy of the gazetteer definitions that the user edits in the window, and hands
 * it to Loader only when OK is pressed. The constructor copies Loader's definitions through a
 * serialize and deserialize round trip. Add and Edit pass data to the wizard dialogs through
 * Loader.SelectedConfigGazName and Loader.TempGazetteer. Open, Import and Close replace the whole
 * working set. After every change, CalculateButtonStates sets which menus are enabled, based on
 * whether definitions are loaded and whether a definition file path is recorded.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Media.Animation;

namespace Gazetteer
{
    /// <summary>
    /// Interaction logic for ConfigurationWindow.xaml
    /// </summary>
    public partial class ConfigurationWindow : Window
    {
        /// <summary>
        /// Working set shown in gazetteerList; the open and close handlers replace it as a whole
        /// object, and btnOkay hands it to Loader.
        /// </summary>
        private GazetteerDefinitions _gazetteerDefinitions = new GazetteerDefinitions();

        public ConfigurationWindow()
        {
            InitializeComponent();

            // Check if this is an external definition
            if (Loader.GazetteerDefinitions.Gazetteers.Count > 0)
            {
                // Read before the round trip so the path can be reapplied to the copy below.
                string definitionFileName = Loader.GazetteerDefinitions.GetDefinitionFile();

                // If we don't serialize, the open external definition and the Loader.GazetteerDefinitions will contain shared objects/references
                string serialized = Loader.GazetteerDefinitions.Serialize();
                GazetteerDefinitions gazDef = null;

                // deserialize
                gazDef = GazetteerDefinitions.Deserialize(serialized);

                // Get the database objects for each gaz (will be null after deserialization)
                gazDef.ReconstituteDatabaseObjects();

                // copy back
                if (!String.IsNullOrWhiteSpace(definitionFileName))
                {
                    gazDef.SetDefinitionFile(definitionFileName);
                }

                _gazetteerDefinitions = gazDef;
            }

            // Runs before the list has items, so nothing is selected yet and Edit and Delete start
            // disabled.
            CalculateButtonStates();
            // Set the list of gazetteers as the list items source
            this.gazetteerList.ItemsSource = new ConfigListGazetteers(_gazetteerDefinitions);
        }

        /// <summary>
        /// Picks one of three menu layouts. With definitions and no recorded file path, the window
        /// is editing a working set: the File menu is on and Import is off. With definitions and a
        /// recorded file path (after Import or a Loader set that has a file), Import is on and File
        /// is off. With no definitions, File and Import are both available but Save, Edit and
        /// Delete are off.
        /// </summary>
        private void CalculateButtonStates()
        {
            //add/edit/delete...
            if (_gazetteerDefinitions.Gazetteers.Count > 0)
            {                
                // we have gazetteers loaded
                if (String.IsNullOrWhiteSpace(_gazetteerDefinitions.GetDefinitionFile()))
                {
                    // We're working on an open existing LagTag definition
                    this.FileDropDown.IsEnabled = true;
                    this.AddMenuItem.IsEnabled = true;
                    
                    // Edit and Delete cast SelectedItem without a null check, so they must stay
                    // disabled while SelectedIndex is -1 (no selection).
                    if (gazetteerList.SelectedIndex == -1)
                    {
                        this.EditMenuItem.IsEnabled = false;
                        this.DeleteMenuItem.IsEnabled = false;
                    }
                    else
                    {
                        this.EditMenuItem.IsEnabled = true;
                        this.DeleteMenuItem.IsEnabled = true;
                    }

                    this.OpenMenuItem.IsEnabled = true;
                    this.SaveMenuItem.IsEnabled = true;
                    this.ImportDropDown.IsEnabled = false;
                }
                else
                {
                    //user has selected to open a Lag Tag Definition File
                    this.ImportDropDown.IsEnabled = true;
                    this.ImportMenuItem.IsEnabled = false;
                    this.NewMenuItem.IsEnabled = true;
                    this.FileDropDown.IsEnabled = false;
                }
            }
            else
            {
                // no gazetteers loaded
                this.FileDropDown.IsEnabled = true;
                this.AddMenuItem.IsEnabled = true;
                this.EditMenuItem.IsEnabled = false;
                this.DeleteMenuItem.IsEnabled = false;
                this.OpenMenuItem.IsEnabled = true;
                this.SaveMenuItem.IsEnabled = false;
                this.ImportDropDown.IsEnabled = true;
                this.ImportMenuItem.IsEnabled = true;
                this.NewMenuItem.IsEnabled = false;
            }
        }

        /// <summary>
        /// Both Loader values are cleared before the wizard opens, so the wizard starts empty. The
        /// name page's Finish sets TempGazetteer, so a non-null value after ShowDialog means a
        /// definition was completed; Cancel leaves it null.
        /// </summary>
        private void miAdd_Click(object sender, RoutedEventArgs e)
        {
            FileDropDown.IsOpen = false;
            Loader.SelectedConfigGazName = null;
            Loader.TempGazetteer = null;
            ConfigWizard configWizard = new ConfigWizard();
            configWizard.Owner = this;
            configWizard.WindowStartupLocation = WindowStartupLocation.CenterOwner;
            configWizard.ShowDialog();
            // Update if we now have a new definition
            if (Loader.TempGazetteer != null)
            {
                // The lookup is by name; a definition whose name is already in the list replaces
                // that entry, and -1 (not found) appends it.
                int index = _gazetteerDefinitions.GazetteerIndex(Loader.TempGazetteer.Name);
                if (index < _gazetteerDefinitions.Gazetteers.Count)
                {
                    // Ohoh...editing an existing gaz???
                    if (index != -1)
                    {
                        // Replace the existing
                        _gazetteerDefinitions.Gazetteers[index] = Loader.TempGazetteer;
                    }
                    else
                    {
                        _gazetteerDefinitions.Gazetteers.Add(Loader.TempGazetteer);// New def
                    }
                }
                // Clearing the path puts the window into the editing layout on the next
                // CalculateButtonStates.
                _gazetteerDefinitions.SetDefinitionFile(string.Empty);
                // Setting null first makes the list drop its old source before it binds to a new
                // wrapper around the changed definitions.
                gazetteerList.ItemsSource = null;
                gazetteerList.ItemsSource = new ConfigListGazetteers(_gazetteerDefinitions);
            }

            //no selection
            CalculateButtonStates();
        }

        /// <summary>
        /// Edit is only enabled with a selection, so the cast is given an item; the selected name
        /// is passed through Loader so the edit wizard can find the definition.
        /// </summary>
        private void miEdit_Click(object sender, RoutedEventArgs e)
        {
            //gazetteer selected
            Loader.SelectedConfigGazName = ((ConfigListGazetteerItem)gazetteerList.SelectedItem).GazetteerName;
            Loader.TempGazetteer = null;
            EditWizard editWizard = new EditWizard();
            editWizard.Owner = this;
            editWizard.WindowStartupLocation = WindowStartupLocation.CenterOwner;
            editWizard.ShowDialog();
            // Update if we now have a new definition
            if (Loader.TempGazetteer != null)
            {
                int index = _gazetteerDefinitions.GazetteerIndex(Loader.TempGazetteer.Name);
                if (index != -1)
                {
                    // Replace the existing
                    _gazetteerDefinitions.Gazetteers[index] = Loader.TempGazetteer;
                }
                else
                {
                    _gazetteerDefinitions.Gazetteers.Add(Loader.TempGazetteer);// New def
                }
                _gazetteerDefinitions.SetDefinitionFile(string.Empty);
                gazetteerList.ItemsSource = null;
                gazetteerList.ItemsSource = new ConfigListGazetteers(_gazetteerDefinitions);
            }

            // Cleared after the dialog so a later Add does not see a stale selection name.
            Loader.SelectedConfigGazName = null;
            this.FileDropDown.IsOpen = false;
            CalculateButtonStates();            
        }

        private void miDelete_Click(object sender, RoutedEventArgs e)
        {
            this.FileDropDown.IsOpen = false;
            //gazetteer selected
            ConfigListGazetteerItem selectedItem = (ConfigListGazetteerItem)gazetteerList.SelectedItem;
            // Resolves the list item to the definition object by name, then removes that object
            // from the working set.
            Gazetteer gaz = _gazetteerDefinitions.GetGazetteer(selectedItem.GazetteerName);
            _gazetteerDefinitions.Gazetteers.Remove(gaz);
            gazetteerList.ItemsSource = null;
            gazetteerList.ItemsSource = new ConfigListGazetteers(_gazetteerDefinitions);
            CalculateButtonStates();
        }

        /// <summary>
        /// Unlike the Import path, this clears the recorded file after loading, so the opened
        /// definitions are treated as a working set to edit with the File menu.
        /// </summary>
        private void miOpen_Click(object sender, RoutedEventArgs e)
        {
            // Open a definition file and work on its definitions
            this.FileDropDown.IsOpen = false;
            OpenDefinitionFile();
            _gazetteerDefinitions.SetDefinitionFile(string.Empty);
            CalculateButtonStates();
        }

        /// <summary>
        /// Two formats are accepted. Files with the settings extension are deserialized and their
        /// database objects are rebuilt. Any other chosen file is loaded as XML. In both cases the
        /// path is recorded. The working set is replaced only after loading succeeds, so a failure
        /// leaves the current definitions in place and shows a warning.
        /// </summary>
        private void OpenDefinitionFile()
        {
            bool result = true;
            Microsoft.Win32.OpenFileDialog dialog = new Microsoft.Win32.OpenFileDialog();
            // Starts the dialog in the folder of the current file, e.g. C:\data\set.xml gives
            // C:\data.
            if (!String.IsNullOrWhiteSpace(_gazetteerDefinitions.GetDefinitionFile()))
                dialog.InitialDirectory = _gazetteerDefinitions.GetDefinitionFile().Substring(0, _gazetteerDefinitions.GetDefinitionFile().LastIndexOf(@"\"));
            dialog.CheckFileExists = true;
            dialog.CheckPathExists = true;
            dialog.Multiselect = false;            
            dialog.Filter = "Lag Tag Settings File (*" + Loader.GAZ_SETTINGS_DEFINITION_EXT + ")|*" + Loader.GAZ_SETTINGS_DEFINITION_EXT + "|Lag Tag XML File (*.xml)|*.xml";
            dialog.Title = "Open A Single Lag Tag Settings or XML File";
            // ShowDialog returns a nullable bool, so comparing with true treats both false and
            // null as cancelled.
            if (dialog.ShowDialog() == result)
            {
                try
                {
                    GazetteerDefinitions newDefFile = null;
                    // Both sides are lower-cased, so the extension match ignores case.
                    if (dialog.FileName.ToLower().EndsWith(Loader.GAZ_SETTINGS_DEFINITION_EXT.ToLower()))
                    {
                        newDefFile = GazetteerDefinitions.Deserialize(System.IO.File.ReadAllText(dialog.FileName));                        
                        //get the database objects for each gaz (will be null after deserialization)
                        newDefFile.ReconstituteDatabaseObjects();
                        newDefFile.SetDefinitionFile(dialog.FileName);

                    }
                    else
                    {
                        newDefFile = new GazetteerDefinitions();                        
                        newDefFile.LoadFromXmlFile(dialog.FileName);
                        newDefFile.SetDefinitionFile(dialog.FileName);
                    }                    
                    
                    this._gazetteerDefinitions = newDefFile;
                    this.gazetteerList.ItemsSource = new ConfigListGazetteers(_gazetteerDefinitions);                    
                }
                catch (Exception ex)
                {                    
                    MessageBox.Show(string.Format("Cannot open definition file at this time. An error has occurred: {0} \nPlease ensure Lag Tag is installed correctly and you have the relevant administrator privileges.", ex.Message), Loader.AppName, MessageBoxButton.OK, MessageBoxImage.Warning);
                }
            }
           
        }

        /// <summary>
        /// Writes the serialized working set to the chosen file; the recorded definition file path
        /// is not changed, so the menu layout stays the same.
        /// </summary>
        private void miSaveAs_Click(object sender, RoutedEventArgs e)
        {
            bool result = true;
            this.FileDropDown.IsOpen = false;
            Microsoft.Win32.SaveFileDialog dialog = new Microsoft.Win32.SaveFileDialog();
            if (!String.IsNullOrWhiteSpace(_gazetteerDefinitions.GetDefinitionFile()))
                dialog.InitialDirectory = _gazetteerDefinitions.GetDefinitionFile().Substring(0, _gazetteerDefinitions.GetDefinitionFile().LastIndexOf(@"\"));
            dialog.CheckPathExists = true;
            dialog.Filter = "Lag Tag Settings File (*" + Loader.GAZ_SETTINGS_DEFINITION_EXT + ")|*" + Loader.GAZ_SETTINGS_DEFINITION_EXT + "|All Files (*.*)|*.*";
            dialog.Title = "Save As A Lag Tag Settings File";
            // A write failure is reported in a warning box and the dialog result is otherwise
            // ignored.
            if (dialog.ShowDialog() == result)
            {
                try
                {                    
                    System.IO.File.WriteAllText(dialog.FileName, this._gazetteerDefinitions.Serialize());
                }
                catch(Exception ex)
                {                    
                    MessageBox.Show(ex.Message, Loader.AppName, MessageBoxButton.OK, MessageBoxImage.Warning);
                }
            }
        }        

        /// <summary>
        /// Keeps the path that OpenDefinitionFile records, so the window stays in the Import
        /// layout, where File is disabled and New is enabled.
        /// </summary>
        private void miOpenAnotherFile_Click(object sender, RoutedEventArgs e)
        {            
            ImportDropDown.IsOpen = false;
            OpenDefinitionFile();
            CalculateButtonStates();
        }

        /// <summary>
        /// Replaces the working set with an empty one, which moves the menus to the no-definitions
        /// layout.
        /// </summary>
        private void miCloseFile_Click(object sender, RoutedEventArgs e)
        {
            // Start with an empty set of definitions
            _gazetteerDefinitions = new GazetteerDefinitions();
            _gazetteerDefinitions.SetDefinitionFile(string.Empty);
            this.gazetteerList.ItemsSource = new ConfigListGazetteers(_gazetteerDefinitions);
            ImportDropDown.IsOpen = false;
            CalculateButtonStates();
        }

        /// <summary>
        /// The default gazetteer name is taken from Loader's previous definitions and copied onto
        /// the new set, because the working set may be a different object loaded from a file.
        /// </summary>
        private void btnOkay_Click(object sender, RoutedEventArgs e)
        {
            //okay - load the definitions into the loader
            string defaultGazetteer = Loader.GazetteerDefinitions.DefaultGazetteer;
            Loader.GazetteerDefinitions = this._gazetteerDefinitions;
            Loader.GazetteerDefinitions.DefaultGazetteer = defaultGazetteer;
            


            // Setting DialogResult also closes the modal window.
            DialogResult = true;
        }

        /// <summary>
        /// Selection decides whether Edit and Delete are enabled.
        /// </summary>
        private void lstGazetteers_SelectionChanged(object sender, SelectionChangedEventArgs e)
        {
            CalculateButtonStates();
        }

        private void btnCancel_Click(object sender, RoutedEventArgs e)
        {
            // Closes without DialogResult, so the working copy is discarded and Loader keeps its
            // previous definitions.
            this.Close();
        }
    }
}
