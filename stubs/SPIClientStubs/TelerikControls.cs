// Stand-in for the Telerik UI for WPF controls (Telerik.Windows.Controls), which are not available:
// the controls the tray client's XAML uses, under the same XAML namespace, each derived from the
// nearest WPF control and adding only the properties the XAML sets.
using System;
using System.ComponentModel;
using System.Globalization;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Data;
using System.Windows.Input;
using System.Windows.Markup;
using System.Windows.Media;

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
    /// A number box: the text edits Value (on Enter or when focus leaves), the Up and Down keys
    /// and the mouse wheel step it by one; Value stays within Minimum and Maximum and is whole
    /// when IsInteger is set. Value binds two-way by default.
    /// </summary>
    public class RadNumericUpDown : TextBox
    {
        public static readonly DependencyProperty ValueProperty =
            DependencyProperty.Register(nameof(Value), typeof(double), typeof(RadNumericUpDown),
                new FrameworkPropertyMetadata(0.0, FrameworkPropertyMetadataOptions.BindsTwoWayByDefault, OnValueChanged, CoerceValue));

        public static readonly DependencyProperty MinimumProperty =
            DependencyProperty.Register(nameof(Minimum), typeof(double), typeof(RadNumericUpDown),
                new PropertyMetadata(double.MinValue, OnRangeChanged));

        public static readonly DependencyProperty MaximumProperty =
            DependencyProperty.Register(nameof(Maximum), typeof(double), typeof(RadNumericUpDown),
                new PropertyMetadata(double.MaxValue, OnRangeChanged));

        public static readonly DependencyProperty IsIntegerProperty =
            DependencyProperty.Register(nameof(IsInteger), typeof(bool), typeof(RadNumericUpDown),
                new PropertyMetadata(false, OnRangeChanged));

        public RadNumericUpDown()
        {
            Text = FormatValue(Value);
            HorizontalContentAlignment = HorizontalAlignment.Right;
        }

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

        public double Maximum
        {
            get { return (double)GetValue(MaximumProperty); }
            set { SetValue(MaximumProperty, value); }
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
            if (double.IsNaN(v)) v = Math.Max(box.Minimum, Math.Min(0.0, box.Maximum));
            if (box.IsInteger) v = Math.Round(v, MidpointRounding.AwayFromZero);
            if (v < box.Minimum) v = box.Minimum;
            if (v > box.Maximum) v = box.Maximum;
            return v;
        }

        private static void OnValueChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
        {
            var box = (RadNumericUpDown)d;
            box.Text = box.FormatValue((double)e.NewValue);
        }

        private static void OnRangeChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
        {
            var box = (RadNumericUpDown)d;
            box.CoerceValue(ValueProperty);
            box.Text = box.FormatValue(box.Value);
        }

        private string FormatValue(double v)
        {
            return v.ToString(IsInteger ? "0" : "G", CultureInfo.CurrentCulture);
        }

        // Takes the typed text as the value; text that is no number is put back.
        private void CommitText()
        {
            double v;
            if (double.TryParse(Text, NumberStyles.Float, CultureInfo.CurrentCulture, out v))
            {
                SetCurrentValue(ValueProperty, v);
            }
            Text = FormatValue(Value);
        }

        private void Step(double by)
        {
            CommitText();
            SetCurrentValue(ValueProperty, Value + by);
            SelectAll();
        }

        protected override void OnLostKeyboardFocus(KeyboardFocusChangedEventArgs e)
        {
            CommitText();
            base.OnLostKeyboardFocus(e);
        }

        protected override void OnPreviewKeyDown(KeyEventArgs e)
        {
            switch (e.Key)
            {
                case Key.Enter:
                    CommitText();
                    e.Handled = true;
                    break;
                case Key.Up:
                    Step(1);
                    e.Handled = true;
                    break;
                case Key.Down:
                    Step(-1);
                    e.Handled = true;
                    break;
            }
            base.OnPreviewKeyDown(e);
        }

        protected override void OnMouseWheel(MouseWheelEventArgs e)
        {
            if (IsKeyboardFocusWithin)
            {
                Step(e.Delta > 0 ? 1 : -1);
                e.Handled = true;
            }
            base.OnMouseWheel(e);
        }
    }

    /// <summary>
    /// A text box whose Value is its text. A non-empty Mask (MaskedTextProvider syntax) refuses
    /// typed text that does not fit it; the empty mask takes any text. EmptyContent is shown
    /// greyed while the box is empty and not focused.
    /// </summary>
    public class RadMaskedTextInput : TextBox
    {
        public static readonly DependencyProperty MaskProperty =
            DependencyProperty.Register(nameof(Mask), typeof(string), typeof(RadMaskedTextInput), new PropertyMetadata(""));

        public static readonly DependencyProperty ValueProperty =
            DependencyProperty.Register(nameof(Value), typeof(string), typeof(RadMaskedTextInput),
                new FrameworkPropertyMetadata(null, OnValueChanged));

        public static readonly DependencyProperty EmptyContentProperty =
            DependencyProperty.Register(nameof(EmptyContent), typeof(object), typeof(RadMaskedTextInput),
                new PropertyMetadata(null, (d, e) => ((RadMaskedTextInput)d).UpdateEmptyContent(true)));

        private bool _SettingText;
        private bool _ShowingEmptyContent;
        private object _SavedBackground;
        private VisualBrush _EmptyBrush;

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

        private static void OnValueChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
        {
            var box = (RadMaskedTextInput)d;
            if (box._SettingText) return;
            box._SettingText = true;
            try
            {
                box.Text = (string)e.NewValue ?? "";
            }
            finally
            {
                box._SettingText = false;
            }
        }

        protected override void OnTextChanged(TextChangedEventArgs e)
        {
            base.OnTextChanged(e);
            if (!_SettingText)
            {
                _SettingText = true;
                try
                {
                    // SetCurrentValue keeps a (one-way) binding of Value in place.
                    SetCurrentValue(ValueProperty, Text);
                }
                finally
                {
                    _SettingText = false;
                }
            }
            UpdateEmptyContent(false);
        }

        protected override void OnPreviewTextInput(TextCompositionEventArgs e)
        {
            string mask = Mask;
            if (!string.IsNullOrEmpty(mask))
            {
                string proposed = Text.Remove(SelectionStart, SelectionLength).Insert(SelectionStart, e.Text);
                if (!new MaskedTextProvider(mask).VerifyString(proposed))
                {
                    e.Handled = true;
                    return;
                }
            }
            base.OnPreviewTextInput(e);
        }

        protected override void OnGotKeyboardFocus(KeyboardFocusChangedEventArgs e)
        {
            base.OnGotKeyboardFocus(e);
            UpdateEmptyContent(false);
        }

        protected override void OnLostKeyboardFocus(KeyboardFocusChangedEventArgs e)
        {
            base.OnLostKeyboardFocus(e);
            UpdateEmptyContent(false);
        }

        // Shows EmptyContent as a greyed background text while the box is empty and unfocused.
        private void UpdateEmptyContent(bool contentChanged)
        {
            if (contentChanged) _EmptyBrush = null;
            bool show = EmptyContent != null && string.IsNullOrEmpty(Text) && !IsKeyboardFocused;
            if (show)
            {
                if (_EmptyBrush == null)
                {
                    var hint = new TextBlock
                    {
                        Text = Convert.ToString(EmptyContent, CultureInfo.CurrentCulture),
                        Foreground = SystemColors.GrayTextBrush,
                        FontStyle = FontStyles.Italic,
                        Margin = new Thickness(3, 1, 3, 1),
                    };
                    _EmptyBrush = new VisualBrush(hint) { Stretch = Stretch.None, AlignmentX = AlignmentX.Left, AlignmentY = AlignmentY.Center };
                }
                if (!_ShowingEmptyContent)
                {
                    _SavedBackground = ReadLocalValue(BackgroundProperty);
                    _ShowingEmptyContent = true;
                }
                Background = _EmptyBrush;
            }
            else if (_ShowingEmptyContent)
            {
                _ShowingEmptyContent = false;
                if (_SavedBackground == DependencyProperty.UnsetValue)
                {
                    ClearValue(BackgroundProperty);
                }
                else
                {
                    SetValue(BackgroundProperty, _SavedBackground);
                }
            }
        }
    }
}
