/*
 * Checks text typed into a form and supplies a time-only editor for DataGridView cells.
 * InputValidator has static tests: culture-aware, case- and width-insensitive membership in a
 * combo box or string list, and regex matching or removal with patterns loaded from
 * EmbeddedStringLoader. Its numeric check returns the input unchanged when accepted and an empty
 * string otherwise. DataGridViewTimeEditor is a DateTimePicker acting as an
 * IDataGridViewEditingControl. Each value change flags the grid's current cell as dirty so the
 * grid picks up the new time.
 */
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Text.RegularExpressions;
using System.Windows.Forms;

internal sealed class ButtonHost
{
    public string Button { get; set; }

    private sealed class HostOptions
    {
        private bool enabled;
    }
}

internal static class InputValidator
{
    /// <summary>
    /// Items must be strings, or the cast in the loop throws. A null on either side is compared as
    /// an empty string, so a null text matches an empty item.
    /// </summary>
    public static bool ComboContainsItem(ComboBox comboBox, string text)
    {
        foreach (string item in comboBox.Items)
        {
            if (CultureInfo.CurrentCulture.CompareInfo.Compare(item ?? string.Empty, text ?? string.Empty, CompareOptions.IgnoreCase | CompareOptions.IgnoreKanaType | CompareOptions.IgnoreWidth) == 0)
            {
                return true;
            }
        }
        return false;
    }

    public static bool MatchesPatternOne(string value)
    {
        // A new Regex is built from the loaded pattern on every call.
        Regex regex = new Regex(EmbeddedStringLoader.GetString(942355963));
        return regex.IsMatch(value);
    }

    public static bool MatchesPatternTwo(string value)
    {
        Regex regex = new Regex(EmbeddedStringLoader.GetString(942355857));
        return regex.IsMatch(value);
    }

    /// <summary>
    /// An empty list gives false without touching value. Otherwise value and each item must be
    /// non-null, since ToUpper is called on them.
    /// </summary>
    public static bool ListContainsIgnoreCase(List<string> items, string value)
    {
        if (items.Count == 0)
        {
            return false;
        }
        string upperValue = value.ToUpper();
        foreach (string item in items)
        {
            if (CultureInfo.CurrentCulture.CompareInfo.Compare(upperValue ?? string.Empty, item.ToUpper() ?? string.Empty, CompareOptions.IgnoreCase | CompareOptions.IgnoreKanaType | CompareOptions.IgnoreWidth) == 0)
            {
                return true;
            }
        }
        return false;
    }

    /// <summary>
    /// Null or empty input returns an empty string; otherwise every match of the loaded pattern is
    /// removed.
    /// </summary>
    public static string StripPatternMatches(string value)
    {
        if (string.IsNullOrEmpty(value))
        {
            return string.Empty;
        }
        return Regex.Replace(value, EmbeddedStringLoader.GetString(942355879), string.Empty);
    }

    /// <summary>
    /// double.TryParse uses the current culture and its default styles, so it accepts exponents and
    /// thousands separators. For example, "-2" with nonNegativeOnly gives an empty string, while
    /// "3.5" with integerOnly false comes back unchanged.
    /// </summary>
    public static string NormalizeNumeric(string value, bool nonNegativeOnly, bool integerOnly)
    {
        if (string.IsNullOrEmpty(value))
        {
            return string.Empty;
        }
        double parsed;
        if (!double.TryParse(value, out parsed))
        {
            return string.Empty;
        }
        if (integerOnly)
        {
            // A value containing the loaded string is rejected before integer conversion is tried.
            if (value.Contains(EmbeddedStringLoader.GetString(942359076)))
            {
                return string.Empty;
            }
            try
            {
                // Convert.ToInt32 throws on text that passed TryParse but is not a plain Int32,
                // such as "1e3" or a value past Int32 range. The catch turns that into an empty
                // string.
                int number = Convert.ToInt32(value);
                if (nonNegativeOnly)
                {
                    return number >= 0 ? value : string.Empty;
                }
                return value;
            }
            catch
            {
                return string.Empty;
            }
        }
        try
        {
            double number = Convert.ToDouble(value);
            if (nonNegativeOnly)
            {
                return number >= 0d ? value : string.Empty;
            }
            return value;
        }
        catch
        {
            return string.Empty;
        }
    }
}

internal sealed class DataGridViewTimeEditor : DateTimePicker, IDataGridViewEditingControl
{
    private DataGridView dataGridView;
    private bool valueChanged;
    private int rowIndex;

    public DataGridViewTimeEditor()
    {
        Format = DateTimePickerFormat.Time;
        ShowUpDown = true;
    }

    public object EditingControlFormattedValue
    {
        get { return Value.ToLongTimeString(); }
        set
        {
            // Only strings are applied; other values leave Value unchanged. DateTime.Parse throws
            // on text it cannot read.
            if (value is string)
            {
                Value = DateTime.Parse(Convert.ToString(value));
            }
        }
    }

    public object GetEditingControlFormattedValue(DataGridViewDataErrorContexts context)
    {
        return Value.ToLongTimeString();
    }

    public void ApplyCellStyleToEditingControl(DataGridViewCellStyle cellStyle)
    {
        this.Font = cellStyle.Font;
        CalendarForeColor = cellStyle.ForeColor;
        CalendarMonthBackground = cellStyle.BackColor;
    }

    public int EditingControlRowIndex
    {
        get { return rowIndex; }
        set { rowIndex = value; }
    }

    public bool EditingControlWantsInputKey(Keys keyData, bool dataGridViewWantsInputKey)
    {
        // Paging, Home, End and arrow keys stay with the picker so they step the time fields
        // instead of moving the grid's current cell. Every other key is left to the grid.
        switch (keyData & Keys.KeyCode)
        {
            case Keys.PageUp:
            case Keys.PageDown:
            case Keys.End:
            case Keys.Home:
            case Keys.Left:
            case Keys.Up:
            case Keys.Right:
            case Keys.Down:
                return true;
            default:
                return false;
        }
    }

    public void PrepareEditingControlForEdit(bool selectAll)
    {
    }

    public bool RepositionEditingControlOnValueChange
    {
        get { return false; }
    }

    public DataGridView EditingControlDataGridView
    {
        get { return dataGridView; }
        set { dataGridView = value; }
    }

    public bool EditingControlValueChanged
    {
        get { return valueChanged; }
        set { valueChanged = value; }
    }

    public Cursor EditingPanelCursor
    {
        get { return base.Cursor; }
    }

    protected override void OnValueChanged(EventArgs eventargs)
    {
        valueChanged = true;
        // EditingControlDataGridView must already be set before any value change, or this call
        // fails.
        EditingControlDataGridView.NotifyCurrentCellDirty(true);
        base.OnValueChanged(eventargs);
    }
}
