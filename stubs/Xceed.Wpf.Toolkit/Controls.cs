// Stand-in for the Xceed WPF toolkit (Extended.Wpf.Toolkit, not served): the two controls that
// 005_Gazetteer's XAML uses, with the members it sets and handles. Compile-only: WPF builds here but
// does not run under Mono, so these are plain WPF controls with no template of their own.
using System.Windows;
using System.Windows.Controls;
using System.Windows.Markup;

[assembly: XmlnsDefinition("http://schemas.xceed.com/wpf/xaml/toolkit", "Xceed.Wpf.Toolkit")]

namespace Xceed.Wpf.Toolkit
{
    /// <summary>A button whose DropDownContent opens below it while IsOpen is true.</summary>
    public class DropDownButton : ContentControl
    {
        public object DropDownContent { get; set; }

        public bool IsOpen { get; set; }
    }

    /// <summary>A whole-number box; every change of Value raises ValueChanged.</summary>
    public class IntegerUpDown : Control
    {
        private int? _value;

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
                    ValueChanged?.Invoke(this, new RoutedPropertyChangedEventArgs<object>(old, value));
                }
            }
        }
    }
}
