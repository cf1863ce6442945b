// Stand-in for the Xceed WPF toolkit (Extended.Wpf.Toolkit, not served): the two controls that
// 005_Gazetteer's XAML uses, with the members it sets and handles, in plain WPF built in code:
// a toggle button that opens its DropDownContent in a popup, and a text box whose number is Value.
// WPF builds here but does not run under Mono.
using System.Windows;
using System.Windows.Controls;
using System.Windows.Controls.Primitives;
using System.Windows.Markup;

[assembly: XmlnsDefinition("http://schemas.xceed.com/wpf/xaml/toolkit", "Xceed.Wpf.Toolkit")]

namespace Xceed.Wpf.Toolkit
{
    /// <summary>A button whose DropDownContent opens below it while IsOpen is true.</summary>
    public class DropDownButton : ToggleButton
    {
        private readonly Popup _popup = new Popup { StaysOpen = false, Placement = PlacementMode.Bottom };

        public DropDownButton()
        {
            _popup.PlacementTarget = this;
            // A click outside closes the popup; the button takes no clicks while it is open, so
            // that click does not open it again.
            _popup.Closed += (s, e) => { IsChecked = false; IsHitTestVisible = true; };
        }

        public object DropDownContent
        {
            get { return _popup.Child; }
            set { _popup.Child = value as UIElement; }
        }

        public bool IsOpen
        {
            get { return IsChecked == true; }
            set { IsChecked = value; }
        }

        protected override void OnChecked(RoutedEventArgs e)
        {
            base.OnChecked(e);
            IsHitTestVisible = false;
            _popup.IsOpen = true;
        }

        protected override void OnUnchecked(RoutedEventArgs e)
        {
            base.OnUnchecked(e);
            _popup.IsOpen = false;
        }
    }

    /// <summary>A whole-number box; every change of Value raises ValueChanged.</summary>
    public class IntegerUpDown : ContentControl
    {
        private readonly TextBox _box = new TextBox();
        private int? _value;

        public IntegerUpDown()
        {
            Content = _box;
            _box.TextChanged += (s, e) =>
            {
                int typed;
                if (int.TryParse(_box.Text, out typed))
                {
                    Value = typed;
                }
            };
        }

        public event RoutedPropertyChangedEventHandler<object> ValueChanged;

        public int? Value
        {
            get { return _value; }
            set
            {
                int? old = _value;
                _value = value;
                if (old != value)
                {
                    int shown;
                    if (!int.TryParse(_box.Text, out shown) || shown != value)
                    {
                        _box.Text = value?.ToString();
                    }
                    ValueChanged?.Invoke(this, new RoutedPropertyChangedEventArgs<object>(old, value));
                }
            }
        }
    }
}
