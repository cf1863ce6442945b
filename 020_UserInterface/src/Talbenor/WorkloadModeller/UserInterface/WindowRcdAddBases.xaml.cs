/*
 * Dialog that lets the user tick base names from a list and hands the ticked ones back through
 * application properties. The constructor records the dialog under its own property key and fills
 * the list from the base list property, with every item unchecked. OK replaces that same property
 * with only the checked names. The OK button is enabled only while at least one item is checked.
 */
using System;
using System.Collections.Generic;
using System.Windows;
using System.Windows.Controls;
using Talbenor.WorkloadModeller.Utilities;

namespace Talbenor.WorkloadModeller.UserInterface {
  /// <summary>
  /// Interaction logic for WindowRcdAddBases.xaml
  /// </summary>
  public partial class WindowRcdAddBases : Window {

    /// <summary>
    /// List item that pairs a base name with its checked state.
    /// </summary>
    public class BoolStringClass {

      private string bstring;
      private bool cheked;

      public BoolStringClass() {
      }

      public BoolStringClass(bool isChecked, string text) {
        this.Checked = isChecked;
        this.Text = text;
      }

      public string Text { get => this.bstring; set => this.bstring = value; }
      public bool Checked { get => this.cheked; set => this.cheked = value; }
    }

    public WindowRcdAddBases() {
      this.InitializeComponent();
      Application.Current.Properties[MagicStrings.prop_addBasesDlgOpen] = this;

      // The base list property must hold a List<string>; a missing entry yields null and the
      // foreach throws.
      foreach (string base_type in (List<string>)Application.Current.Properties[MagicStrings.prop_baseList]) {
        _ = this.itemsListBox.Items.Add(new BoolStringClass(false, base_type));
      }
    }

    private void Button_ExecuteQuery_Click(object sender, RoutedEventArgs e) {
      List<String> bases = new List<string>();
      foreach (WindowRcdAddBases.BoolStringClass item in this.itemsListBox.Items) {
        if (item.Checked) {
          bases.Add(item.Text);
        }
      }
      // With nothing ticked, a warning is shown and the dialog stays open with the property
      // unchanged.
      if (bases.Count == 0) {
        AppHelpers.ShowMessage("No bases were selected! No bases have been added."
          , MessageBoxButton.OK, MessageBoxImage.Warning);
        return;
      }
      // Overwrites the input list, so the caller reads the selection from the same key it used to
      // supply the choices.
      Application.Current.Properties[MagicStrings.prop_baseList] = bases;
      this.DialogResult = true;
      this.Close();
    }

    private void Bases_CheckedOrUnchecked(object sender, RoutedEventArgs e) {
      // Starts disabled and is re-enabled by the first checked item found.
      this.okButton.IsEnabled = false;
      _ = (CheckBox)sender;
      foreach (BoolStringClass item in this.itemsListBox.Items) {
        if (item.Checked) {
          this.okButton.IsEnabled = true;
          break;
        }
      }
    }
  }
}
