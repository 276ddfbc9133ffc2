// Stand-in for the Telerik UI for WPF controls (Telerik.Windows.Controls), which are not available:
// the controls the tray client's XAML uses, under the same XAML namespace, each derived from the
// nearest WPF control and adding only the properties the XAML sets.
using System;
using System.Globalization;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Data;
using System.Windows.Input;
using System.Windows.Markup;

[assembly: XmlnsDefinition("http://schemas.telerik.com/2008/xaml/presentation", "Telerik.Windows.Controls")]

namespace Telerik.Windows.Controls
{
    public class RadTabControl : TabControl
    {
    }

    public class RadTabItem : TabItem
    {
    }

    public class RadButton : Button
    {
    }

    /// <summary>A data grid; the group panel is a grid feature this stand-in does not show.</summary>
    public class RadGridView : DataGrid
    {
        public static readonly DependencyProperty ShowGroupPanelProperty =
            DependencyProperty.Register(nameof(ShowGroupPanel), typeof(bool), typeof(RadGridView), new PropertyMetadata(true));

        public bool ShowGroupPanel
        {
            get { return (bool)GetValue(ShowGroupPanelProperty); }
            set { SetValue(ShowGroupPanelProperty, value); }
        }
    }

    /// <summary>A text column whose cell binding is given as DataMemberBinding.</summary>
    public class GridViewDataColumn : DataGridTextColumn
    {
        public BindingBase DataMemberBinding
        {
            get { return Binding; }
            set { Binding = value; }
        }
    }

    /// <summary>
    /// A number box: the text edits Value when focus leaves; Value (two-way by default) stays at
    /// or above Minimum and is whole when IsInteger is set.
    /// </summary>
    public class RadNumericUpDown : TextBox
    {
        public static readonly DependencyProperty ValueProperty =
            DependencyProperty.Register(nameof(Value), typeof(double), typeof(RadNumericUpDown),
                new FrameworkPropertyMetadata(0.0, FrameworkPropertyMetadataOptions.BindsTwoWayByDefault,
                    (d, e) => ((RadNumericUpDown)d).Text = e.NewValue.ToString(), CoerceValue));

        public static readonly DependencyProperty MinimumProperty =
            DependencyProperty.Register(nameof(Minimum), typeof(double), typeof(RadNumericUpDown),
                new PropertyMetadata(double.MinValue, (d, e) => d.CoerceValue(ValueProperty)));

        public static readonly DependencyProperty IsIntegerProperty =
            DependencyProperty.Register(nameof(IsInteger), typeof(bool), typeof(RadNumericUpDown),
                new PropertyMetadata(false, (d, e) => d.CoerceValue(ValueProperty)));

        public double Value
        {
            get { return (double)GetValue(ValueProperty); }
            set { SetValue(ValueProperty, value); }
        }

        public double Minimum
        {
            get { return (double)GetValue(MinimumProperty); }
            set { SetValue(MinimumProperty, value); }
        }

        public bool IsInteger
        {
            get { return (bool)GetValue(IsIntegerProperty); }
            set { SetValue(IsIntegerProperty, value); }
        }

        private static object CoerceValue(DependencyObject d, object baseValue)
        {
            var box = (RadNumericUpDown)d;
            double v = (double)baseValue;
            if (box.IsInteger) v = Math.Round(v, MidpointRounding.AwayFromZero);
            return Math.Max(v, box.Minimum);
        }

        // The typed text becomes the value; text that is no number is put back.
        protected override void OnLostKeyboardFocus(KeyboardFocusChangedEventArgs e)
        {
            double v;
            if (double.TryParse(Text, NumberStyles.Float, CultureInfo.CurrentCulture, out v)) SetCurrentValue(ValueProperty, v);
            Text = Value.ToString();
            base.OnLostKeyboardFocus(e);
        }
    }

    /// <summary>
    /// A text box whose Value is shown as its text. Mask and EmptyContent (the text meant for an
    /// empty box) are kept as set; the client's XAML gives no mask.
    /// </summary>
    public class RadMaskedTextInput : TextBox
    {
        public static readonly DependencyProperty MaskProperty =
            DependencyProperty.Register(nameof(Mask), typeof(string), typeof(RadMaskedTextInput), new PropertyMetadata(""));

        public static readonly DependencyProperty ValueProperty =
            DependencyProperty.Register(nameof(Value), typeof(string), typeof(RadMaskedTextInput),
                new PropertyMetadata(null, (d, e) => ((RadMaskedTextInput)d).Text = (string)e.NewValue ?? ""));

        public static readonly DependencyProperty EmptyContentProperty =
            DependencyProperty.Register(nameof(EmptyContent), typeof(object), typeof(RadMaskedTextInput));

        public string Mask
        {
            get { return (string)GetValue(MaskProperty); }
            set { SetValue(MaskProperty, value); }
        }

        public string Value
        {
            get { return (string)GetValue(ValueProperty); }
            set { SetValue(ValueProperty, value); }
        }

        public object EmptyContent
        {
            get { return GetValue(EmptyContentProperty); }
            set { SetValue(EmptyContentProperty, value); }
        }
    }
}
